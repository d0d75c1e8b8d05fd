Imports System.Runtime.CompilerServices

Public Module DecimalExtensions
    <Extension()>
    Public Function FormatoSQL(Valor As Decimal) As String
        'Da formato para que los números puedan pasarse a consultas SQL, basicamente las comas las transforma a puntos
        'Solo es necesario hacer esta conversión cuando se pasan por parámetro, en la asignación de variables los pone automáticamente
        Dim Res As String = CStr(Valor)
        'Las comas de los decimales deben ser puntos
        Res = Res.Replace(",", ".")

        Return Res
    End Function
End Module
