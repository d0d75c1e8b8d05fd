Imports System.Runtime.CompilerServices

Public Module DictionaryExtensions
    <Extension()>
    Public Sub InsertarPrimerElemento(ByRef Diccionario As Dictionary(Of String, String), ByRef Clave As Object, ByRef Valor As Object)
        'Inserta en el primer lugar de la colección el elemento pasado
        Dim Temp As New Dictionary(Of String, String)
        Temp.Add(CStr(Clave), CStr(Valor))
        ' A new dictionary replaces the one passed ByRef, so other references keep the old
        ' contents. A key that is already present throws in ToDictionary.
        Diccionario = Temp.Concat(Diccionario).ToDictionary(Function(x) x.Key, Function(x) x.Value)
    End Sub
End Module
