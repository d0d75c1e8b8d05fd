''' <summary>
''' String helpers called with extension syntax. A Nothing Texto throws at the first use of Length
''' or ToUpper.
''' </summary>
Public Module StringExtensions
    <System.Runtime.CompilerServices.Extension()>
    Public Function Right(Texto As String, NumeroCaracteres As Integer) As String
        'Devuelve los últimos "NumeroCaracteres" de Texto. De la forma Texto.Right(NumeroCaracteres)
        If Texto.Length < NumeroCaracteres Then Return Texto
        ' Counts from the end: "ABCDE".Right(2) gives Substring(3, 2) = "DE". A text shorter than
        ' the count comes back whole.
        Return Texto.Substring(Texto.Length - NumeroCaracteres, NumeroCaracteres)
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function Left(Texto As String, NumeroCaracteres As Integer) As String 'obtiene los primeros caracteres de una cadena
        'Devuelve los primeros "NumeroCaracteres" de texto. De la forma Texto.Left(NumeroCaracteres)
        If Texto.Length < NumeroCaracteres Then Return Texto
        ' "ABCDE".Left(2) = "AB". A count longer than the text returns the whole text instead of
        ' throwing.
        Return Texto.Substring(0, NumeroCaracteres)
    End Function
    Friend Function ToUpperSinTilde(Texto As String) As String
        'Devuelve Texto en mayúsculas eliminando las tildes. 
        'De la forma TextoSinTilde = ToUpperSinTilde(Texto)
        Dim ResTexto As String = Texto.ToUpper
        ' Runs after ToUpper, so lower-case accents are already upper-case and only these five
        ' need mapping. Ü and Ñ are kept.
        ResTexto = ResTexto.Replace("Á", "A")
        ResTexto = ResTexto.Replace("É", "E")
        ResTexto = ResTexto.Replace("Í", "I")
        ResTexto = ResTexto.Replace("Ó", "O")
        ResTexto = ResTexto.Replace("Ú", "U")
        Return ResTexto
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function Mid(Texto As String, CaracterInicial As Integer, Optional NumeroCaracteres As Integer = -1) As String
        ' CaracterInicial is 1-based, as in VB Mid: "ABCDE".Mid(2, 3) = "BCD". A start past the
        ' end gives "", and a count running past the end gives the rest of the text.
        If NumeroCaracteres = -1 Then
            If CaracterInicial - 1 > Texto.Length Then Return ""
            Return Texto.Substring(CaracterInicial - 1)
        Else
            If CaracterInicial - 1 > Texto.Length - 1 Then
                Return ""
            ElseIf CaracterInicial - 1 + NumeroCaracteres > Texto.Length - 1 Then
                Return Texto.Substring(CaracterInicial - 1)
            Else
                Return Texto.Substring(CaracterInicial - 1, NumeroCaracteres)
            End If
        End If
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function ReplaceFirst(Texto As String, oldValue As String, newValue As String) As String
        'Reemplaza la primera instancia de oldValue por newValue en la cadena Texto
        If oldValue = "" Then Return Texto
        Dim Pos As Integer = Texto.IndexOf(oldValue)
        If Pos < 0 Then Return Texto

        ' Only the first match is replaced: "a-b-c".ReplaceFirst("-", "+") = "a+b-c".
        Return Texto.Substring(0, Pos) + newValue + Texto.Substring(Pos + oldValue.Length)
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function FormatoSQL(Fecha As Date, Optional QuitarHora00 As Boolean = True) As String
        'Formatea el texto para que pueda utilizarse en una orden SQL, son dos formatos diferentes para ACCESS o para SQL SERVER
        'En el caso de Access utiliza las almohadillas #texto# en el caso de SQL Server utiliza las comillas 'texto'
        Dim Res As String = ""
        ' Online means SQL Server: 'yyyyMMdd HH:mm' in quotes, with seconds dropped. Otherwise it
        ' is an Access literal between # with the time dropped.
        If Sesion.Online Then
            Res = "'" + Format(Fecha, "yyyyMMdd HH:mm") + "'"
            If QuitarHora00 AndAlso Res.EndsWith(" 00:00'") Then
                ' A midnight value becomes a date-only literal such as 'yyyyMMdd'.
                Res = Res.Substring(0, Res.LastIndexOf(" 00:00'")) + "'"
            End If
        Else
            Res = "#" + Format(Fecha, "MM/dd/yyyy") + "#"
        End If
        Return Res
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToCapital(Texto As String) As String
        'Pone en mayúscula la primera letra del texto y el resto en minúsculas
        If Texto.Length = 0 Then Return ""
        If Texto.Length = 1 Then Return Texto.ToUpper
        Return Texto.Substring(0, 1).ToUpper + Texto.Substring(1).ToLower
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToInteger(Texto As String) As Integer
        'Devuelve el valor numérico de Texto. Equivale a CInt(Texto) 
        'A diferencia del método de conversión estándar, este no lanza ninguna excepción 
        'si Texto no es un número, Texto.ToInteger devuelve 0 en este caso.
        ToInteger = 0
        ' A value can pass IsNumeric and still overflow CInt, for example "3000000000". The error
        ' is skipped and 0 is kept.
        On Error Resume Next
        If IsNumeric(Texto) Then ToInteger = CInt(Texto)
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToDecimal(Texto As String) As Decimal
        'Devuelve el valor decimal de una cadena. A diferencia de Val() solo funciona con números, si Texto no es un número devuelve 0
        ToDecimal = 0
        ' An overflow in CDec is skipped the same way, and the result stays 0.
        On Error Resume Next
        If IsNumeric(Texto) Then ToDecimal = CDec(Texto)
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function PadRightLeft(Texto As String, Tamaño As Integer, Optional Car As String = " ") As String
        'Devuelve la cadena ajustada a la izquierda a "tamaño" de longitud, rellenando a la derecha con Car o cortándola
        'La longitud de Car solo puede ser de 1 caracter
        Return Left(Texto.PadRight(Tamaño, CChar(Car)), Tamaño)
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function PadLeftRight(Texto As String, Tamaño As Integer, Optional Car As String = " ") As String
        'Devuelve la cadena ajustada a la derecha a "tamaño" de longitud, rellenando a la izquierda con Car o cortándola
        'La longitud de Car solo puede ser de 1 caracter
        Return Right(Texto.PadLeft(Tamaño, CChar(Car)), Tamaño)
    End Function

End Module
