Imports System.Runtime.CompilerServices

Public Module CollectionExtensions
    <Extension()>
    Public Function ItemDef(Reg As Collection, Clave As String, PorDefecto As Object) As Object
        'Resuelve un problema al leer collecciones procedentes de archivos binarios o bases de datos
        'Reg.ItemDef("",0)
        If Reg.Contains(Clave) AndAlso Not IsDBNull(Reg.Item(Clave)) Then Return Reg.Item(Clave)
        Return PorDefecto
    End Function
    <Extension()>
    Public Function ItemNull(Reg As Collection, Clave As String, PorDefecto As Object) As Object
        'Resuelve un problema al leer collecciones procedentes de archivos binarios o bases de datos
        'Reg.ItemNull("",0)
        If Reg.Contains(Clave) AndAlso Not IsDBNull(Reg.Item(Clave)) Then Return Reg.Item(Clave)
        Return PorDefecto
    End Function
End Module
