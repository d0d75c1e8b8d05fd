' Looks up a control by name anywhere inside a form, returning the first match, or Nothing when
' the form or name is missing or nothing matches.
Imports System.Runtime.CompilerServices

Public Module FormExtensions
    <Extension()>
    Public Function Control(Formulario As Form, NombreControl As String) As Control
        'Devuelve el control del formulario
        Dim res As Control = Nothing
        If Formulario IsNot Nothing AndAlso Not String.IsNullOrEmpty(NombreControl) Then
            ' Passing True searches nested containers as well, so controls inside panels are
            ' found; if several share the name, the first is returned.
            Dim Encontrados As Control() = Formulario.Controls.Find(NombreControl, True)
            If Encontrados.Length > 0 Then res = Encontrados(0)
        End If
        If res IsNot Nothing Then Return res
        Return Nothing
    End Function
End Module
