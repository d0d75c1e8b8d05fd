Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Security.Cryptography
Imports C1.Win.C1FlexGrid
Imports System.Linq


Partial Public Module Rutinas

    Public Function fnc_ConSinTilde(ByVal Cadena As String) As String

        'Descripción:   Función que cambia cada vocal de la cadena pasada, con tilde o sin ella,
        '                       por la vocal sin tilde y la tildada entre corchetes.
        '                       Ejemplo: Si Cadena= VARÓN, entonces la función devuelve: V[A,Á]R[O,Ó]N
        '                       Si Cadena= MARÍA, entonces la función devuelve: M[A,Á]R[I,Í][A,Á]
        'Entradas:      Texto, Cadena: de Cadena de Caracteres a aplicarle la función.
        'Salida:        Texto: Cadena de Caracteres con las vocales cambiadas.
        'Fecha:         20-11-1998

        Dim Texto As String
        Dim Car As String
        Dim CharAdd As Integer
        Dim NumCharCambiados As Integer
        Dim Longitud As Integer
        Dim NumChar As Integer

        Texto = Cadena              'de entrada
        Car = ""
        CharAdd = 0
        NumCharCambiados = 0
        Longitud = Len(Cadena)

        For NumChar = 1 To Longitud
            ' Car is read from the untouched Cadena, so inserted brackets are never re-scanned.
            ' Only one of the five checks can match per character, and the output vowels are
            ' always uppercase, whatever the input case.
            Car = Mid(Cadena, NumChar, 1)

            'Comprobar si es A o tildada
            If UCase(Car) = "A" Or UCase(Car) = "Á" Then
                ' Each vowel replaced so far has grown Texto by 4 characters (CharAdd minus
                ' NumCharCambiados), so the cut points are shifted by that amount. Example for
                ' VARÓN: at the Ó, NumChar=4 with one prior change gives Left(Texto,7)="V[A,Á]R"
                ' and Right(Texto,1)="N".
                Texto = Left(Texto, NumChar + CharAdd - (NumCharCambiados + 1)) & "[A,Á]" & Right(Texto, Len(Texto) - NumChar - CharAdd + NumCharCambiados)
                CharAdd = CharAdd + 5
                NumCharCambiados = NumCharCambiados + 1
            End If

            'Comprobar si es E o tildada
            If UCase(Car) = "E" Or UCase(Car) = "É" Then
                Texto = Left(Texto, NumChar + CharAdd - (NumCharCambiados + 1)) & "[E,É]" & Right(Texto, Len(Texto) - NumChar - CharAdd + NumCharCambiados)
                CharAdd = CharAdd + 5
                NumCharCambiados = NumCharCambiados + 1
            End If

            'Comprobar si es I o tildada
            If UCase(Car) = "I" Or UCase(Car) = "Í" Then
                Texto = Left(Texto, NumChar + CharAdd - (NumCharCambiados + 1)) & "[I,Í]" & Right(Texto, Len(Texto) - NumChar - CharAdd + NumCharCambiados)
                CharAdd = CharAdd + 5
                NumCharCambiados = NumCharCambiados + 1
            End If

            'Comprobar si es O o tildada
            If UCase(Car) = "O" Or UCase(Car) = "Ó" Then
                Texto = Left(Texto, NumChar + CharAdd - (NumCharCambiados + 1)) & "[O,Ó]" & Right(Texto, Len(Texto) - NumChar - CharAdd + NumCharCambiados)
                CharAdd = CharAdd + 5
                NumCharCambiados = NumCharCambiados + 1
            End If

            'Comprobar si es U o tildada
            If UCase(Car) = "U" Or UCase(Car) = "Ú" Then
                Texto = Left(Texto, NumChar + CharAdd - (NumCharCambiados + 1)) & "[U,Ú]" & Right(Texto, Len(Texto) - NumChar - CharAdd + NumCharCambiados)
                CharAdd = CharAdd + 5
                NumCharCambiados = NumCharCambiados + 1
            End If

        Next NumChar

        fnc_ConSinTilde = Texto

    End Function



    'PARA EL CALCULO DE LAS CUENTAS DE CONTABILIDAD
    ' ( A PARTIR DE: DC+ENTIDAD+OFICINA+CTA)
    Public Function fnc_CalculaIBAN(ByVal Pais As String, ByVal Entidad As String, ByVal Oficina As String, ByVal dc As String, ByVal Cuenta As String) As String

        ' PARAMETROS DE ENTRADA:
        ' - DC+ENTIDAD+OFICINA+CTA
        ' Obtiene el IBAN a partir del codigo DC,CODIGO OFICINA y CUENTA
        ' (Se paso de DC+OFICINA+CUENTA A ENTIDAD+OFICINA+DC+CUENTA el 21-4-93)

        Dim Iban As String, Digitos As Integer

        Try

            If Pais = "" Then Pais = "ESPAÑA"

            'Si falta algun dato
            If Entidad = "" Or Oficina = "" Or dc = "" Or Cuenta = "" Then fnc_CalculaIBAN = "" : Exit Function

            'Si la longitud no es correcta
            If Len(Entidad + Oficina + dc + Cuenta) <> 20 Then fnc_CalculaIBAN = "" : Exit Function

            ' From here the country is always ESPAÑA, so the prefix is always ES whatever Pais was
            ' passed.
            Pais = "ESPAÑA"
            Iban = fnc_PaisISO3166(Pais) + "00" + Format(Val(Entidad), "0000") & Format(Val(Oficina), "0000") & Format(Val(dc), "00") & Format(Val(Cuenta), "0000000000")  'Deja la cadena en orden
            Iban = Right(Iban, Len(Iban) - 4) + Left(Iban, 4)                      'Traslada los 4 primeros caracteres al final
            ' After the rotation the string ends in "ES00". E and S become 14 and 28, giving 20
            ' account digits followed by "142800", which is 26 digits in total.
            Iban = Left(Iban, Len(Iban) - 4) & fnc_LetraANumeroIBAN(Mid(Iban, Len(Iban) - 3, 1)) & fnc_LetraANumeroIBAN(Mid(Iban, Len(Iban) - 2, 1)) & Right(Iban, 2) 'Convierte las dos letras del país.

            ' 26 digits still fit in a Decimal, so the modulo is exact. The check digits are 98
            ' minus the remainder.
            Digitos = RestoDivision(CDec(Iban), 97)
            Digitos = 98 - Digitos

            Iban = fnc_PaisISO3166(Pais) & Format(Digitos, "00") & Format(Val(Entidad), "0000") & Format(Val(Oficina), "0000") & Format(Val(dc), "00") & Format(Val(Cuenta), "0000000000") 'Deja la cadena en orden
            ' The built IBAN is checked again, and any failure turns the result into "".
            Iban = fnc_ValidaIBAN(Iban)

        Catch ex As Exception

            Iban = ""

        End Try

        fnc_CalculaIBAN = Iban

    End Function

    Public Function fnc_ValidaIBAN(ByVal Iban As String) As String

        'Descripcion:   Funcion para comprobar la Validez del Iban
        'Entradas:      Iban = Código IBAN  (Es suficiente justo a partir del digito de control, él ya los calcula, pero se exige 24)
        'Salidas:       = "" Error, Iban = Valor devuelto Ok
        'Fecha:         23-11-2008

        Dim Resultado As Integer
        Dim Cadena As String

        fnc_ValidaIBAN = ""
        On Error GoTo fError

        ' A Spanish IBAN has 24 characters. After the rotation and letter conversion, a valid code
        ' leaves a remainder of exactly 1 modulo 97.
        If Len(Iban) >= 24 Then

            'Deja la cadena en orden
            Cadena = Iban

            'Traslada los 4 primeros caracteres al final
            Cadena = Right(Cadena, Len(Cadena) - 4) & Left(Cadena, 4)

            'Convierte las dos letras del país.
            Cadena = Left(Cadena, Len(Cadena) - 4) & fnc_LetraANumeroIBAN(Mid(Cadena, Len(Cadena) - 3, 1)) & fnc_LetraANumeroIBAN(Mid(Cadena, Len(Cadena) - 2, 1)) & Right(Cadena, 2)

            Resultado = RestoDivision(CDec(Cadena), 97)

            If Resultado <> 1 Then
                fnc_ValidaIBAN = ""
            Else
                fnc_ValidaIBAN = Iban
            End If

        Else
            fnc_ValidaIBAN = ""
        End If

        Exit Function

fError:
        fnc_ValidaIBAN = ""

    End Function

    Private Function RestoDivision(ByVal Dividendo As Object, ByVal Divisor As Object) As Object
        ' This works on Decimal when called with CDec values, so 26-digit dividends keep every
        ' digit.
        RestoDivision = Dividendo - (Int(Dividendo / Divisor) * Divisor)
    End Function

    Public Function fnc_PaisISO3166(ByVal Pais As String) As String

        'Descripcion:   Funcion para obtener el código ISO3166 del país.
        'Entradas:      Pais = Deberia ser el nombre del país
        'Salidas:       = "  " País desconocido, = Valor devuelto Ok
        'Fecha:         21-4-1993

        Dim Iban As String, Caso As String

        ' An unknown country gives two spaces. fnc_LetraANumeroIBAN maps each space to 0.
        Iban = "  "
        Caso = UCase(Pais)
        Select Case Caso
            Case "ESPAÑA"
                Iban = "ES"
        End Select

        fnc_PaisISO3166 = Iban

    End Function

    Public Function fnc_LetraANumeroIBAN(ByVal Letra As String) As Integer

        'Descripcion:   Funcion para la conversion de codigos de letras para el calculo del iban
        'Entradas:      Letra = Caracter a convertir
        'Salidas:       = 0 No es una letra, = Valor devuelto Ok
        'Fecha:         21-4-1993

        Dim Iban As Integer

        Iban = 0

        ' Letters map to 10 through 35 as the IBAN check requires. Anything else, including
        ' accented letters, gives 0.
        Select Case UCase(Letra)
            Case "A" : Iban = 10
            Case "B" : Iban = 11
            Case "C" : Iban = 12
            Case "D" : Iban = 13
            Case "E" : Iban = 14
            Case "F" : Iban = 15
            Case "G" : Iban = 16
            Case "H" : Iban = 17
            Case "I" : Iban = 18
            Case "J" : Iban = 19
            Case "K" : Iban = 20
            Case "L" : Iban = 21
            Case "M" : Iban = 22
            Case "N" : Iban = 23
            Case "O" : Iban = 24
            Case "P" : Iban = 25
            Case "Q" : Iban = 26
            Case "R" : Iban = 27
            Case "S" : Iban = 28
            Case "T" : Iban = 29
            Case "U" : Iban = 30
            Case "V" : Iban = 31
            Case "W" : Iban = 32
            Case "X" : Iban = 33
            Case "Y" : Iban = 34
            Case "Z" : Iban = 35
        End Select

        fnc_LetraANumeroIBAN = Iban

    End Function


    Public Function FormatNum(ByVal Seleccion) As String
        ' CStr follows the current culture. Under a comma-decimal culture, 1234,5 becomes
        ' "1234.5". No thousands separator is produced.
        Return Replace(CStr(Seleccion), ",", ".")
        ' Devuelve un Double en formato Base de Datos. (Con punto).
    End Function

    ' Quita las Tildes (sustituyendo las Vocales tildadas por Vocales sin tildar) de una Cadena de Caracteres
    Public Function fnc_QuitaTildes(ByVal Cadena As String) As String
        Dim Car As String, CarStr As String, Cont As Integer
        Car = ""
        For Cont = 1 To Cadena.Length
            CarStr = Cadena.Substring(Cont - 1, 1)
            ' The comparison uses ToUpper, so lowercase accented vowels are also replaced. The
            ' whole result is returned in uppercase.
            If CarStr.ToUpper = "Á" Then : Car = Car + "A"
            ElseIf CarStr.ToUpper = "É" Then : Car = Car + "E"
            ElseIf CarStr.ToUpper = "Í" Then : Car = Car + "I"
            ElseIf CarStr.ToUpper = "Ó" Then : Car = Car + "O"
            ElseIf CarStr.ToUpper = "Ú" Then : Car = Car + "U"
            Else : Car = Car + CarStr
            End If
        Next Cont
        Return Car.ToUpper
    End Function

    ' Quita las Tildes (sustituyendo las Vocales tildadas por Vocales sin tildar) de una Cadena de Caracteres
    ' Respeta las mayúsculas y minúsculas de los caracteres de entrada
    Public Function fnc_QuitaTildesRespetandoMayusculasMinusculas(ByVal Cadena As String) As String
        Dim Car As String, CarStr As String, Cont As Integer
        Car = ""
        For Cont = 1 To Cadena.Length
            CarStr = Cadena.Substring(Cont - 1, 1)
            ' Only acute-accented vowels are changed. Ü and Ñ are left as they are.
            If CarStr = "Á" Then : Car += "A"
            ElseIf CarStr = "É" Then : Car += "E"
            ElseIf CarStr = "Í" Then : Car += "I"
            ElseIf CarStr = "Ó" Then : Car += "O"
            ElseIf CarStr = "Ú" Then : Car += "U"
            ElseIf CarStr = "á" Then : Car += "a"
            ElseIf CarStr = "é" Then : Car += "e"
            ElseIf CarStr = "í" Then : Car += "i"
            ElseIf CarStr = "ó" Then : Car += "o"
            ElseIf CarStr = "ú" Then : Car += "u"
            Else : Car = Car + CarStr
            End If
        Next Cont
        Return Car
    End Function

    Public Function SRound(ByVal Valor As Object, Optional ByVal NumDecimales As Integer = 0)

        'Fecha 04/09/2002

        'Descripcion:
        'Funcion de redondeo de uso universal.

        'Parametros:
        'Valor: Valor analizar (numerico o no numerico)
        'NumDecimales: Numero de decimales de la funcion (opcional)


        'Si es un número, lo redondeamos
        If IsNumeric(Valor) Then

            'Si imponemos un determinado número de decimales lo redondeamos correctamente,
            '  sin depender del valor final que sea 5 o 15, etc...
            If NumDecimales > 0 Then

                Dim ValorString As String
                Dim Reducida As String, I As Integer

                'Pasamos a String el valor
                ValorString = CStr(Valor)

                'Obtenemos la cadena de entrada sin los 0 de la derecha
                Reducida = ValorString
                ' Trailing zeros are dropped so that the last significant digit is tested. For
                ' example, "2,350" is reduced to "2,35".
                For I = ValorString.Length To 1 Step -1
                    If Mid(ValorString, I, 1) = "0" Then
                        Reducida = Left(ValorString, I - 1)
                    Else
                        Exit For
                    End If
                Next I

                'Vamos haciendo ajustes en el redondeo impuesto en la función Round de VB
                '  para que funcione redondeando igual en positivos que negativos
                'Si es negativo
                If CDbl(Valor) < 0 Then
                    If Right(Reducida, 1) = "5" Then
                        Return Decimal.Round(CDec(Valor) - 0.00000025D, NumDecimales)
                    Else
                        Return Decimal.Round(CDec(Valor), NumDecimales)
                    End If
                Else
                    If Right(Reducida, 1) = "5" Then
                        ' Decimal.Round rounds a midpoint to even. The small nudge away from zero
                        ' makes 2,345 round to 2,35 and -2,345 round to -2,35.
                        Return Decimal.Round(CDec(Valor) + 0.00000025D, NumDecimales)
                    Else
                        Return Decimal.Round(CDec(Valor), NumDecimales)
                    End If
                End If
            Else
                ' With no decimals requested there is no nudge, so 2,5 rounds to 2 and 3,5 rounds
                ' to 4.
                Return Decimal.Round(CDec(Valor))
            End If
        Else
            ' Non-numeric input returns the Integer 0, not a Decimal.
            Return 0
        End If

    End Function


    Public Function InternetCheckConnection(ByVal strURL As String) As Boolean
        Dim WebReq As System.Net.WebRequest = Nothing
        Dim WebResp As System.Net.WebResponse = Nothing
        ' An invalid URL makes the Uri constructor throw before the Try block, so that exception
        ' reaches the caller.
        Dim uri As New System.Uri(strURL)

        WebReq = System.Net.WebRequest.Create(uri)

        Try
            'add time-out value (optional)
            WebReq.Timeout = 1500
            ' Any failure within the 1500 ms timeout returns False, including an HTTP error
            ' status, which GetResponse raises as an exception.
            WebResp = WebReq.GetResponse()
            WebResp.Close()
            WebResp = Nothing
            Return True
        Catch ex As Exception
            Dim WebEx As System.Net.WebException = TryCast(ex, System.Net.WebException)
            If WebEx IsNot Nothing AndAlso WebEx.Response IsNot Nothing Then WebEx.Response.Close()
            WebResp = Nothing
            WebReq = Nothing
            Return False
        End Try
    End Function


    ' FUNCION PARA CONTROLAR SI EL CODIGO DE UNA EMPRESA QUE VAMOS A UTILIZAR
    ' SOLO TIENE LETRAS Y NÚMEROS
    Public Function fnc_ComprobarCodEmpresa(ByVal CodEmp As String, ByRef MensajeError As String) As Boolean
        Dim I As Byte, Longitud As Byte
        CodEmp = UCase(CodEmp)
        Longitud = Len(CodEmp)
        For I = 1 To Longitud
            ' Accepted characters are 0-9, A-Z and underscore. Ñ and accented letters are
            ' rejected. An empty code returns True, and MensajeError is set only on failure.
            If (Mid(CodEmp, I, 1) < "0" Or Mid(CodEmp, I, 1) > "9") And (Mid(CodEmp, I, 1) < "A" Or Mid(CodEmp, I, 1) > "Z") And Mid(CodEmp, I, 1) <> "_" Then

                MensajeError = "El código de la empresa solo puede contener letras y números."
                Return False

            End If
        Next I

        CodEmp = Left(CodEmp + "___", 3)

        Return True

    End Function


    ' FUNCION PARA COMPROBAR SI EXISTE UN FICHERO EN CONCRETO EN UN DIRECTORIO
    Public Function ExisteFicheroEnDirectorio(ByVal Directorio As String, ByVal Fichero As String, ByVal SoloInicioNombre As Boolean) As Boolean
        If SoloInicioNombre Then
            ' The match is a case-sensitive test on the file name, using the searched name
            ' with its accents removed. Only the top level of the folder is searched.
            Return Directory.EnumerateFiles(Directorio).Where(Function(x) Path.GetFileName(x).StartsWith(fnc_QuitaTildesRespetandoMayusculasMinusculas(Fichero), StringComparison.Ordinal)).Count > 0
        Else
            Return Directory.EnumerateFiles(Directorio).Where(Function(x) String.Equals(Path.GetFileName(x), fnc_QuitaTildesRespetandoMayusculasMinusculas(Fichero), StringComparison.Ordinal)).Count > 0
        End If
    End Function

    ' FUNCION RECURSIVA PARA CALCULAR LA COORDENADA LEFT ABSOLUTA DE UN CONTROL
    Public Function fnc_LeftAbsoluto(ByVal Control As Object, ByRef Left As Long) As Long
        On Error Resume Next
        ' Left is a ByRef accumulator, so callers should start it at 0. The recursion adds each
        ' control's Left and stops at a parent with an empty Name; that parent's own Left is not
        ' added.
        If Control.parent IsNot Nothing Then

            If Not Control.Parent.Name = "" Then
                Left = Left + Control.Left
                fnc_LeftAbsoluto(Control.Parent, Left)
            Else
                Left = Left + Control.Left
            End If

        Else

            Left = Left + Control.Left

        End If

        If Err.Number <> 0 Then
            Left = Left + Control.Left
        End If

        Return Left
    End Function

    ' FUNCION RECURSIVA PARA CALCULAR LA COORDENADA TOP ABSOLUTA DE UN CONTROL
    Public Function fnc_TopAbsoluto(ByVal Control As Object, ByRef Top As Long) As Long
        On Error Resume Next
        ' This follows the same accumulation rules as fnc_LeftAbsoluto, using Top instead of Left.
        If Control.parent IsNot Nothing Then

            If Not Control.Parent.Name = "" Then
                Top = Top + Control.Top
                fnc_TopAbsoluto(Control.Parent, Top)
            Else
                Top = Top + Control.Top
            End If

        Else

            Top = Top + Control.Top

        End If

        If Err.Number <> 0 Then
            Top = Top + Control.Top
        End If

        Return Top
    End Function

    ' PROCEDIMIENTO PARA CUANDO SE ACTIVE UN FORMULARIO DE NUESTRO PROYECTO
    Public Sub prc_FormActivate(ByVal Formu As Form)

    End Sub

    ' PROCEDIMIENTO PARA CUANDO SE DESACTIVE UN FORMULARIO DE NUESTRO PROYECTO
    Public Sub prc_FormDeactivate(ByVal Formu As Form)

    End Sub

    ' PROCEDIMIENTO RESERVADO PARA LA AYUDA DE UNA PANTALLA
    '(SI SE LLAMA DESDE DENTRO DE UNA PANTALLA, ENTONCES ParaNada debe ser Me)
    Public Sub prc_Ayuda(ByVal NumTema As Integer, ByVal ParaNada As Object)

    End Sub

End Module
