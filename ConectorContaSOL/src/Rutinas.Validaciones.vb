' Shared helper routines for the application. Two read fixed-layout AEAT text files from an AEAT
' folder under the application path. Others find the focused or parent window, check SMS text and
' count its length, map a postal code to its province, open a web page, and compute the two
' control digits of a bank account. fnc_BuscaFormPadre depends on fnc_ActiveForm, which consults
' fnc_SoyVentanaVisible. The remaining routines stand alone and keep no shared state.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports C1.Win.C1FlexGrid


Partial Public Module Rutinas
#Region "Rutina para leer los códigos de administración instalados de un fichero TAB de la AEAT"
    ''' <summary>
    ''' Builds a code-to-label dictionary from ADMON.TAB, one entry per line whose first five
    ''' characters are digits. With OrdenPorNombre the name comes first in the label, so sorting by
    ''' value orders by name. If the file is absent, only the placeholder entry is returned.
    ''' </summary>
    Public Function fnc_CargaAdmonAEAT(ByVal OrdenPorNombre As Boolean) As Dictionary(Of String, String)

        Dim DicFich As New Dictionary(Of String, String)

        Dim Fich As String = Rutinas.appPath(False) & "\AEAT\ADMON.TAB"

        ' Placeholder entry added first. A file line with code 00000, or any repeated code, makes
        ' Add throw, and nothing here catches it.
        DicFich.Add("00000", "No seleccionada")

        If File.Exists(Fich) Then
            ' The system default ANSI code page is used unless the file starts with a byte order
            ' mark, which then decides the encoding.
            Dim Reader As StreamReader = New StreamReader(Fich, System.Text.Encoding.Default, True)

            While (Reader.Peek() <> -1)
                Dim str As String = Reader.ReadLine()

                If String.IsNullOrEmpty(str) Then Continue While

                ' Blank lines are skipped above, but any other line shorter than five characters
                ' makes Substring throw.
                If str.Substring(0, 5) Like "#####" Then
                    If OrdenPorNombre = False Then
                        ' For example, the line "28079Centro" gives key "28079" and label "28079
                        ' Centro". With name ordering the label is "Centro 28079".
                        DicFich.Add(str.Substring(0, 5), str.Substring(0, 5) & " " & str.Substring(5, str.Length - 5))
                    Else
                        DicFich.Add(str.Substring(0, 5), str.Substring(5, str.Length - 5) & " " & str.Substring(0, 5))
                    End If

                End If

            End While

            Reader.Close()
            Reader = Nothing
        End If

        Return DicFich
    End Function

    ''' <summary>
    ''' Finds the delegation name in DELEG.TAB whose two-digit prefix equals the first two
    ''' characters of the administration code. Returns an empty string when the file is absent or no
    ''' line matches.
    ''' </summary>
    Public Function fnc_ObtenerDelegacionAEAT(ByVal CodigoAdministracion As String) As String

        Dim DelegacionAEAT As String = ""

        Dim Fich As String = Rutinas.appPath(False) & "\AEAT\DELEG.TAB"


        If File.Exists(Fich) Then
            Dim Reader As StreamReader = New StreamReader(Fich, System.Text.Encoding.Default, True)

            While (Reader.Peek() <> -1)
                Dim str As String = Reader.ReadLine()

                If String.IsNullOrEmpty(str) Then Continue While

                ' Only lines starting with two digits are compared, and the first match ends the
                ' scan. A non-empty line of one character makes Substring throw.
                If str.Substring(0, 2) Like "##" Then
                    If (Microsoft.VisualBasic.Left(str, 2) = Microsoft.VisualBasic.Left(CodigoAdministracion, 2)) Then
                        ' Everything after the two-digit prefix is returned as is. For code
                        ' "28079" and the line "28Madrid", the result is "Madrid".
                        DelegacionAEAT = Microsoft.VisualBasic.Right(str, Len(str) - 2)
                        Exit While
                    End If
                End If

            End While

            Reader.Close()
            Reader = Nothing
        End If

        Return DelegacionAEAT
    End Function
#End Region

#Region "Función que devuelve la letra de un NIF"
    Public Function fnc_LetraNIF(ByVal NIF As Double) As String

        Return False

    End Function
#End Region

#Region "Función que chequea un NIF chileno"

    Public Sub prc_ChequeaNIFChile(ByVal NIF As String)
        'Chequea el algoritmo de comprobación del NIF
        Dim letra As String
        Dim Numero As Double

        ' Takes the text before the first hyphen, searching from index 1 onward, and converts it
        ' implicitly to Double. Without a hyphen, IndexOf gives -1 and Substring throws.
        ' Non-numeric text makes the conversion throw.
        Numero = NIF.Substring(0, NIF.IndexOf("-", 1))
        letra = fnc_LetraNIF(Numero)

        If letra <> Right(NIF, 1) Then
            ' A mismatch is only reported to the user. Nothing is returned or thrown, so callers
            ' cannot tell the outcome.
            Mensajes.msgTexto("EL R.U.T. introducido no es correcto", 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
        End If

    End Sub

#End Region

#Region "Fución para el estudio sobre las opciones de email"
    Public Sub prc_EstEma(ByVal Correo As String)

    End Sub

#End Region

#Region "para buscar el nombre del Formulario Activo"
    ''' <summary>
    ''' Scans the open forms for ones that contain the focus. Any exception during the scan yields
    ''' Nothing.
    ''' </summary>
    Public Function fnc_ActiveForm() As Form

        Dim ActualForm As Form = Nothing

        Try

            For Each i As Form In My.Application.OpenForms

                If i.ContainsFocus Then

                    ' A form accepted here ends the search. Otherwise the loop keeps going, so a
                    ' later focused form can replace the fallback chosen below.
                    If fnc_SoyVentanaVisible(i) Then
                        ActualForm = i
                        Exit For
                    Else

                        ' Falls back to the owner window, or to the application's parent form when
                        ' there is no owner.
                        If i.Owner IsNot Nothing Then
                            ActualForm = i.Owner
                        Else
                            ActualForm = VariablesGenerales.Form_Padre
                        End If
                    End If

                End If

            Next

            Return ActualForm

        Catch ex As Exception

            Return Nothing

        End Try

    End Function
    Private Function fnc_SoyVentanaVisible(ByVal Formu As Form) As Boolean

        Return False

    End Function

    ''' <summary>
    ''' With no argument, uses the active form, but an MDI child is discarded in favour of the open
    ''' form named "Form_Menu". A form passed in is returned unless its Name is empty.
    ''' </summary>
    Public Function fnc_BuscaFormPadre(Optional ByVal Formulario As Form = Nothing)
        '---------------------------
        'busca un formulario padre
        'retorna un formulario con el padre encontrado
        '---------------------------
        Dim ActualForm As Form = Nothing
        Try
            Dim Nombre As String
            If Formulario Is Nothing Then
                ActualForm = fnc_ActiveForm()
                ' When fnc_ActiveForm returns Nothing, reading Name throws, and the Catch below
                ' turns that into a Nothing result.
                Nombre = ActualForm.Name

                If Nombre <> "" Then
                    If ActualForm.IsMdiChild Then
                        ActualForm = Nothing
                        Nombre = ""
                    End If
                End If
            Else
                ActualForm = Formulario
                Nombre = ActualForm.Name
            End If

            If Nombre = "" Then
                Return Application.OpenForms("Form_Menu")
            Else
                Return ActualForm
            End If

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

#End Region
#Region "Para chequear los caracteres del sms"
    ''' <summary>
    ''' Returns False at the first character outside the allowed set. NCaracteres is added to, never
    ''' reset, so the caller must pass its starting count. Empty text returns True and leaves the
    ''' count unchanged.
    ''' </summary>
    Public Function fnc_CompruebaTextoSMS(ByRef Texto As String, ByRef NCaracteres As Integer) As Boolean
        '----------------------------------------------------------------------------------------
        'Devuelve si el texto está compuesto por los caracteres permitidos para un SMS
        'Texto -> String con el Texto a chequear
        'NCaracteres -> Integer con el total de Cáracteres.
        '----------------------------------------------------------------------------------------
        Dim Chequeo As Boolean = True
        Dim fin As Integer
        Dim Caracter As Integer

        fin = Len(Texto)
        For Caracter = 1 To fin
            ' Carriage return and line feed skip the allowed-set check and are handled in the Else
            ' branch below.
            If Asc(Mid(Texto, Caracter, 1)) <> Asc(Chr(13)) And Asc(Mid(Texto, Caracter, 1)) <> Asc(Chr(10)) Then
                If InStr(1, "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyzÄäÖöÜüàèìòùÉáéíóúØøÅåÆæÑñÇ§ß _.:,;'""?¿¡!+-*/=\<>(){}[]^~|@%#&¤$£€¥", Mid(Texto, Caracter, 1), vbBinaryCompare) = 0 Then
                    ' Upper-case accented vowels missing from the list are still accepted and
                    ' counted as one character each.
                    If Mid(Texto, Caracter, 1) = "Á" Or Mid(Texto, Caracter, 1) = "É" Or Mid(Texto, Caracter, 1) = "Í" Or Mid(Texto, Caracter, 1) = "Ó" Or Mid(Texto, Caracter, 1) = "Ú" Then
                        NCaracteres = NCaracteres + 1
                    Else
                        Chequeo = False
                        Exit For
                    End If
                Else
                    NCaracteres = NCaracteres + 1
                    Select Case Mid(Texto, Caracter, 1)
                        ' These characters count twice. For example, "Hola{" adds 4 + 2 = 6.
                        Case "\", "[", "]", "{", "}", "^", "~", "|", "€"
                            NCaracteres = NCaracteres + 1
                    End Select
                End If
            Else
                ' Only the carriage return is counted, so a CR LF pair adds one and a lone LF adds
                ' nothing.
                If Asc(Mid(Texto, Caracter, 1)) <> Asc(Chr(10)) Then
                    NCaracteres = NCaracteres + 1
                End If
            End If
        Next Caracter
        Return Chequeo
    End Function
#End Region

#Region "Funciones relacionadas con la búsqueda en los códigos postales"
    ''' <summary>
    ''' Maps the first two digits of a five-character postal code to a province. For example,
    ''' "28001" gives "MADRID". Any other length, or a prefix outside 01–52 such as "53000", gives
    ''' an empty string.
    ''' </summary>
    Public Function CP_Provincia(ByVal CodPostal As String) As String
        Dim Provincia As String = ""
        If Len(CodPostal) = 5 Then
            Select Case Left(CodPostal, 2)
                Case "01"
                    Provincia = "ALAVA"
                Case "02"
                    Provincia = "ALBACETE"
                Case "03"
                    Provincia = "ALICANTE"
                Case "04"
                    Provincia = "ALMERIA"
                Case "05"
                    Provincia = "AVILA"
                Case "06"
                    Provincia = "BADAJOZ"
                Case "07"
                    Provincia = "BALEARES"
                Case "08"
                    Provincia = "BARCELONA"
                Case "09"
                    Provincia = "BURGOS"
                Case "10"
                    Provincia = "CACERES"
                Case "11"
                    Provincia = "CADIZ"
                Case "12"
                    Provincia = "CASTELLON"
                Case "13"
                    Provincia = "CIUDAD REAL"
                Case "14"
                    Provincia = "CORDOBA"
                Case "15"
                    Provincia = "A CORUÑA"
                Case "16"
                    Provincia = "CUENCA"
                Case "17"
                    Provincia = "GIRONA"
                Case "18"
                    Provincia = "GRANADA"
                Case "19"
                    Provincia = "GUADALAJARA"
                Case "20"
                    Provincia = "GUIPUZCOA"
                Case "21"
                    Provincia = "HUELVA"
                Case "22"
                    Provincia = "HUESCA"
                Case "23"
                    Provincia = "JAÉN"
                Case "24"
                    Provincia = "LEON"
                Case "25"
                    Provincia = "LLEIDA"
                Case "26"
                    Provincia = "LA RIOJA"
                Case "27"
                    Provincia = "LUGO"
                Case "28"
                    Provincia = "MADRID"
                Case "29"
                    Provincia = "MALAGA"
                Case "30"
                    Provincia = "MURCIA"
                Case "31"
                    Provincia = "NAVARRA"
                Case "32"
                    Provincia = "OURENSE"
                Case "33"
                    Provincia = "ASTURIAS"
                Case "34"
                    Provincia = "PALENCIA"
                Case "35"
                    Provincia = "LAS PALMAS"
                Case "36"
                    Provincia = "PONTEVEDRA"
                Case "37"
                    Provincia = "SALAMANCA"
                Case "38"
                    Provincia = "SANTA CRUZ DE TENERIFE"
                Case "39"
                    Provincia = "CANTABRIA"
                Case "40"
                    Provincia = "SEGOVIA"
                Case "41"
                    Provincia = "SEVILLA"
                Case "42"
                    Provincia = "SORIA"
                Case "43"
                    Provincia = "TARRAGONA"
                Case "44"
                    Provincia = "TERUEL"
                Case "45"
                    Provincia = "TOLEDO"
                Case "46"
                    Provincia = "VALENCIA"
                Case "47"
                    Provincia = "VALLADOLID"
                Case "48"
                    Provincia = "VIZCAYA"
                Case "49"
                    Provincia = "ZAMORA"
                Case "50"
                    Provincia = "ZARAGOZA"
                Case "51"
                    Provincia = "CEUTA"
                Case "52"
                    Provincia = "MELILLA"
            End Select
        End If

        Return Provincia
    End Function
#End Region

#Region "Abre la pagina web que le pasemos como argumento en el explorador de Internet"
    ''' <summary>
    ''' Shows the wait cursor while the page is launched; it is not restored here. The hWnd argument
    ''' is not used.
    ''' </summary>
    Public Sub prc_AbrirPaginaWebEnExplorador(ByVal Pagina As String, Optional ByVal hWnd As Long = 0)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            ' Hands the address to the shell, which opens it with the default handler.
            Process.Start(Pagina)
        Catch ex As Exception
            ' On any failure, retries by starting IExplore with the page as its argument. A second
            ' failure propagates to the caller.
            Process.Start("IExplore", Pagina)
        End Try
    End Sub
#End Region

#Region "Fució que valida els DC d'una entitat bancària"
    ''' <summary>
    ''' Inputs must be exactly 4, 4 and 10 characters long, or an empty string is returned. Val
    ''' reads a non-digit character as 0 instead of rejecting it.
    ''' </summary>
    Public Function fnc_ChequeaDC(ByVal Oficina As String, ByVal Entidad As String, ByVal Cuenta As String) As String
        '-------------------------------------------------------------------------
        'Retorna els 2 dígits de control. ó vacío sino hi ha dades suficients
        '-------------------------------------------------------------------------
        Dim DC As String = ""
        Dim DC1 As Integer
        Dim DC2 As Integer

        If Len(Entidad) = 4 And Len(Oficina) = 4 And Len(Cuenta) = 10 Then
            ' Primero el DC1
            DC1 = (Val(Right(Oficina, 1)) * 6 + Val(Mid(Oficina, 3, 1)) * 3 + Val(Mid(Oficina, 2, 1)) * 7 + Val(Mid(Oficina, 1, 1)) * 9 + Val(Mid(Entidad, 4, 1)) * 10 + Val(Mid(Entidad, 3, 1)) * 5 + Val(Mid(Entidad, 2, 1)) * 8 + Val(Mid(Entidad, 1, 1)) * 4) Mod 11
            ' The remainder lies in 0–10, so this gives 11 minus the remainder. A result of 11
            ' becomes 0 and 10 becomes 1, keeping a single digit. The example above gives 0.
            DC1 = Math.Abs(DC1 - 11)
            If DC1 = 11 Then DC1 = 0
            If DC1 = 10 Then DC1 = 1
            ' Despues el DC2
            DC2 = (Val(Mid(Cuenta, 10, 1)) * 6 + Val(Mid(Cuenta, 9, 1)) * 3 + Val(Mid(Cuenta, 8, 1)) * 7 + Val(Mid(Cuenta, 7, 1)) * 9 + Val(Mid(Cuenta, 6, 1)) * 10 + Val(Mid(Cuenta, 5, 1)) * 5 + Val(Mid(Cuenta, 4, 1)) * 8 + Val(Mid(Cuenta, 3, 1)) * 4 + Val(Mid(Cuenta, 2, 1)) * 2 + Val(Mid(Cuenta, 1, 1)) * 1) Mod 11
            DC2 = Math.Abs(DC2 - 11)
            If DC2 = 11 Then DC2 = 0
            If DC2 = 10 Then DC2 = 1
            ' Joins the two single digits as text. The example above gives "05".
            DC = DC1 & DC2
        End If
        Return DC
    End Function
#End Region
End Module
