' Checks a registered user's credentials against an online account service and decides whether
' that user may keep data in the cloud. Clase_UsuarioRegistrado holds the credentials and profile
' fields, and reading its EsUsuarioRegistrado property builds the login request and fills those
' fields from the reply. Clase_UsuarioalnoMexOnline takes such an object and runs that
' registration check again. For an active account it then checks the cloud password and the user's
' GENERAL and MODELOS databases. Both classes return False in verification mode and report
' failures through their cMensajeError fields.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports System.Text
Imports System
Imports System.Xml
Imports System.Xml.Linq
Imports System.Text.RegularExpressions

#End Region

Public Class Clase_UsuarioRegistrado

    ''' <summary>
    ''' Derived from cUsuario by its setter, so assigning cUsuario keeps the two in step.
    ''' </summary>
    Public cUsuarioLetra As String
    ''' <summary>
    ''' Filled and cleared by Clase_UsuarioalnoMexOnline; an empty value means no cloud password is
    ''' held.
    ''' </summary>
    Public cPasswordNube As String = ""
    Public cContraseña As String
    Public cMensajeError As String
    Public cNombreUsuario As String
    Public cDireccion As String
    Public cTelefono As String
    Public cMovil As String
    Public cEmail As String
    Public cNIF As String
    Public cProvincia As String
    Public cTipoRegistro As String
    Public cIPPublica As String
    ''' <summary>
    ''' Set from the account entry's IPSUAC value by the online checks.
    ''' </summary>
    Public cIPServidor As String = ""

    '<PARÁMETROS DLL>________________________________________________
    Private Declare Auto Function GetPrivateProfileString Lib "kernel32" _
    (ByVal lpAppName As String, _
    ByVal lpKeyName As String, _
    ByVal lpDefault As String, _
    ByVal lpReturnedString As StringBuilder, _
    ByVal nSize As Int32, _
    ByVal lpFileName As String) _
    As Int32

    ''' <summary>
    ''' Spells out each digit 0-9 as its Spanish word and copies non-numeric characters unchanged,
    ''' e.g. "A12" becomes "Aunodos".
    ''' </summary>
    Private Function fnc_CodigoUsuarioALetra(ByVal Codigo As String) As String

        Dim xUsuarioLetra As String = ""

        For Each Car As Char In Codigo
            If IsNumeric(Car) Then
                Select Case Car
                    Case "0" : xUsuarioLetra = xUsuarioLetra + "cero"
                    Case "1" : xUsuarioLetra = xUsuarioLetra + "uno"
                    Case "2" : xUsuarioLetra = xUsuarioLetra + "dos"
                    Case "3" : xUsuarioLetra = xUsuarioLetra + "tres"
                    Case "4" : xUsuarioLetra = xUsuarioLetra + "cuatro"
                    Case "5" : xUsuarioLetra = xUsuarioLetra + "cinco"
                    Case "6" : xUsuarioLetra = xUsuarioLetra + "seis"
                    Case "7" : xUsuarioLetra = xUsuarioLetra + "siete"
                    Case "8" : xUsuarioLetra = xUsuarioLetra + "ocho"
                    Case "9" : xUsuarioLetra = xUsuarioLetra + "nueve"
                End Select
            Else
                xUsuarioLetra = xUsuarioLetra + Car
            End If
        Next

        Return xUsuarioLetra

    End Function

    Private mUsuario As String = ""
    ''' <summary>
    ''' Writing the code also rebuilds cUsuarioLetra, so the spelled-out form always matches the
    ''' last value set.
    ''' </summary>
    Public Property cUsuario As String
        Get
            Return mUsuario
        End Get
        Set(ByVal value As String)
            mUsuario = value
            cUsuarioLetra = fnc_CodigoUsuarioALetra(mUsuario)
        End Set
    End Property

    Public cEsUsuarioRegistrado As Boolean
    ''' <summary>
    ''' Each read runs a new lookup and caches its outcome in cEsUsuarioRegistrado. In verification
    ''' mode it returns False and leaves the cached field as it was.
    ''' </summary>
    Public ReadOnly Property EsUsuarioRegistrado As Boolean
        Get
            If V_AplicacionLanzada = eAplicacionLanzada.Verificacion Then Return False
            cEsUsuarioRegistrado = fnc_UsuarioRegistrado()
            Return cEsUsuarioRegistrado
        End Get
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns True only when the reply has no Error element and the profile fields were read. Any
    ''' failure leaves a reason in cMensajeError, except for the early exit on empty credentials.
    ''' </summary>
    Private Function fnc_UsuarioRegistrado() As Boolean

        ' In VB a Nothing string equals "", so an unset user or password also ends here.
        If mUsuario = "" Or cContraseña = "" Then Return False

        ' Profile fields are blanked first, so that a failed lookup never leaves data from an
        ' earlier user behind.
        cNombreUsuario = ""
        cDireccion = ""
        cTelefono = ""
        cMovil = ""
        cEmail = ""
        cNIF = ""
        cTipoRegistro = ""
        cProvincia = ""
        cIPPublica = ""

        Try

            Dim vXmlDoc As New Xml.XmlDocument
            Dim vXmlnode As Xml.XmlNode
            vXmlnode = vXmlDoc.CreateNode(XmlNodeType.XmlDeclaration, "", "")
            vXmlDoc.AppendChild(vXmlnode)

            Dim root As XmlElement = vXmlDoc.CreateElement("sONLINEConexion")
            root.SetAttribute("xmlns", "http://www.servicio.example/sONLINEConsulta.xsd")

            With root
                .AppendChild(vXmlDoc.CreateElement("Usuario")).InnerText = mUsuario
                .AppendChild(vXmlDoc.CreateElement("Contrasena")).InnerText = cContraseña
                ' The Programa element holds one letter for the launched application; any other
                ' application sends no Programa element.
                Select Case V_AplicacionLanzada
                    Case eAplicacionLanzada.ContaSOL : .AppendChild(vXmlDoc.CreateElement("Programa")).InnerText = "C"
                    Case eAplicacionLanzada.EstimaSOL : .AppendChild(vXmlDoc.CreateElement("Programa")).InnerText = "E"
                    Case eAplicacionLanzada.FactuSOL : .AppendChild(vXmlDoc.CreateElement("Programa")).InnerText = "F"
                    Case eAplicacionLanzada.GestorSOL : .AppendChild(vXmlDoc.CreateElement("Programa")).InnerText = "G"
                    Case eAplicacionLanzada.NominaSOL : .AppendChild(vXmlDoc.CreateElement("Programa")).InnerText = "N"
                    Case eAplicacionLanzada.TpvSOL : .AppendChild(vXmlDoc.CreateElement("Programa")).InnerText = "T"
                    Case eAplicacionLanzada.Suite : .AppendChild(vXmlDoc.CreateElement("Programa")).InnerText = "S"
                End Select
                .AppendChild(vXmlDoc.CreateElement("Version")).InnerText = "2017"
            End With

            vXmlDoc.AppendChild(root)

            '<CONSULTA>________________________________________________

            Dim xXDocSolicitud As New XDocument

            '<RESPUESTA>________________________________________________

            If xXDocSolicitud...<Error>.Value IsNot Nothing Then

                '<NO EXISTE EL USUARIO ONLINE>________________________________________________

                cMensajeError = fnc_FormateaRespuesta(xXDocSolicitud...<Error>.Value)

                ' An Error element anywhere in the reply ends the lookup. Its text, with accents
                ' restored, becomes cMensajeError, and the profile stays blank.
                Return False

            End If

            ' The ... axis matches an element at any depth, and .Value takes the text of the first
            ' match.
            cNombreUsuario = fnc_FormateaRespuesta(xXDocSolicitud...<NombreUsuario>.Value)
            cDireccion = fnc_FormateaRespuesta(xXDocSolicitud...<Direccion>.Value)
            cTelefono = fnc_FormateaRespuesta(xXDocSolicitud...<Telefono>.Value)
            cMovil = fnc_FormateaRespuesta(xXDocSolicitud...<Movil>.Value)
            cEmail = fnc_FormateaRespuesta(xXDocSolicitud...<Email>.Value)
            cNIF = fnc_FormateaRespuesta(xXDocSolicitud...<NIF>.Value)
            cProvincia = fnc_FormateaRespuesta(xXDocSolicitud...<Provincia>.Value)
            cTipoRegistro = fnc_FormateaRespuesta(xXDocSolicitud...<TipoRegistro>.Value)
            cIPPublica = fnc_FormateaRespuesta(xXDocSolicitud...<IPPublica>.Value)

            ' Leaves every profile field non-Nothing, so callers can compare with "" directly.
            If cNombreUsuario Is Nothing Then cNombreUsuario = ""
            If cDireccion Is Nothing Then cDireccion = ""
            If cTelefono Is Nothing Then cTelefono = ""
            If cMovil Is Nothing Then cMovil = ""
            If cEmail Is Nothing Then cEmail = ""
            If cNIF Is Nothing Then cNIF = ""
            If cProvincia Is Nothing Then cProvincia = ""
            If cTipoRegistro Is Nothing Then cTipoRegistro = ""
            If cIPPublica Is Nothing Then cIPPublica = ""

            Return True

        Catch ex As Exception

            ' Any failure while building or reading the XML is reported through cMensajeError
            ' instead of being thrown.
            cMensajeError = ex.Message
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Restores only the acute-accented vowels written as HTML entities, e.g. "Le&amp;oacute;n"
    ''' becomes "León". Other entities stay as they are. Texto must not be Nothing, because Replace
    ''' is called on it.
    ''' </summary>
    Public Function fnc_FormateaRespuesta(ByVal Texto As String) As String

        Texto = Texto.Replace("&aacute;", "á")
        Texto = Texto.Replace("&Aacute;", "Á")
        Texto = Texto.Replace("&eacute;", "é")
        Texto = Texto.Replace("&Eacute;", "É")
        Texto = Texto.Replace("&iacute;", "í")
        Texto = Texto.Replace("&Iacute;", "Í")
        Texto = Texto.Replace("&oacute;", "ó")
        Texto = Texto.Replace("&Oacute;", "Ó")
        Texto = Texto.Replace("&uacute;", "ú")
        Texto = Texto.Replace("&Uacute;", "Ú")

        Return Texto

    End Function

End Class
Public Class Clase_UsuarioalnoMexOnline

    Public cMensajeError As String
    ''' <summary>
    ''' Default property. Verification mode, or an application other than Suite or TpvSOL with no
    ''' Programando.ini file, gives False without any lookup. The result is always copied into
    ''' Sesion.Online.
    ''' </summary>
    Default Public ReadOnly Property EsUsuarioOnline(ByVal UsuarioRegistrado As Clase_UsuarioRegistrado) As Boolean
        Get
            If V_AplicacionLanzada = eAplicacionLanzada.Verificacion Then
                mUsuarioOnline = False
            ElseIf Not IO.File.Exists(Rutinas.appPath(False) + "\Programando.ini") And V_AplicacionLanzada <> eAplicacionLanzada.Suite And V_AplicacionLanzada <> eAplicacionLanzada.TpvSOL Then
                mUsuarioOnline = False
            Else
                mUsuarioOnline = fnc_EsUsuarioOnline(UsuarioRegistrado)
            End If
            Sesion.Online = mUsuarioOnline
            Return mUsuarioOnline
        End Get
    End Property

    Private mUsuarioOnline As Boolean = False
    Private mFueUsuarioOnline As Boolean = False
    ''' <summary>
    ''' Like EsUsuarioOnline but without the ini file check, and it does not touch Sesion.Online.
    ''' </summary>
    Public ReadOnly Property FueUsuarioOnline(ByVal UsuarioRegistrado As Clase_UsuarioRegistrado) As Boolean
        Get
            If V_AplicacionLanzada = eAplicacionLanzada.Verificacion Then
                mFueUsuarioOnline = False
            Else
                mFueUsuarioOnline = fnc_FueUsuarioOnline(UsuarioRegistrado)
            End If
            Return mFueUsuarioOnline
        End Get
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' A key containing "|" is rejected before the pattern is tried.
    ''' </summary>
    Public Function fnc_ClaveValida(ByVal Clave As String) As Boolean

        If Clave.IndexOf("|") >= 0 Then Return False

        Dim cExpresionRegular As String
        ' Requires at least 8 characters, at least one digit or non-word character, one uppercase
        ' and one lowercase letter, and a first character that is not "." or a newline. For
        ' example, "Abcdefg1" passes and "abcdefg1" fails.
        cExpresionRegular = "(?=^.{8,}$)((?=.*\d)|(?=.*\W+))(?![.\n])(?=.*[A-Z])(?=.*[a-z]).*$"

        Try
            ' A match timeout counts as an invalid key instead of raising an exception.
            Return Regex.IsMatch(Clave, cExpresionRegular)
        Catch ex As RegexMatchTimeoutException
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns True only for a registered user whose account state is 1, whose cloud password reads
    ''' back as 0, and whose GENERAL and MODELOS databases both pass the check. Each failing path
    ''' sets cMensajeError, clears the cloud password, or resets Sesion.Online.
    ''' </summary>
    Public Function fnc_EsUsuarioOnline(ByVal UsuarioRegistrado As Clase_UsuarioRegistrado)

        ' This read starts a new registration lookup, which refreshes the user's profile fields.
        If UsuarioRegistrado.EsUsuarioRegistrado = True Then

            Dim xAplicacionOnline As Boolean = Sesion.Online
            Sesion.Online = True

            Dim xDatosUsuario As Collection = Nothing

            If xDatosUsuario IsNot Nothing AndAlso xDatosUsuario.Count > 0 Then

                ' IPSUAC, ESTUAC and CLAUAC are keys of the account entry: the server address, the
                ' state and the encrypted cloud password.
                UsuarioRegistrado.cIPServidor = xDatosUsuario.Item("IPSUAC")

                ' State 1 is the only state that reaches the database check; fnc_FueUsuarioOnline
                ' looks for state 2 instead.
                If xDatosUsuario.Item("ESTUAC") = 1 Then

                    UsuarioRegistrado.cPasswordNube = prc_DesEncriptarClave(xDatosUsuario.Item("CLAUAC"))

                    Dim xEntradaErronea As Boolean = False
                    Dim xCreadaBBDD As Boolean = False

                    ' An empty password counts as code 1. Codes 1 and 2 mark the credentials as
                    ' wrong, and 0 goes on to the database check. Any other code returns False
                    ' without a message.
                    Select Case If(UsuarioRegistrado.cPasswordNube = "", 1, fnc_PasswordNubeLeer(UsuarioRegistrado.cPasswordNube))
                        Case 1, 2
                            xEntradaErronea = True
                        Case 0
                            xCreadaBBDD = True
                    End Select

                    If xCreadaBBDD Then

                        ' The progress window is opened with a message here and cleared with an
                        ' empty text before the result is returned.
                        prc_EnProceso("Estamos configurando tu nube WELTEVAN 360, esto puede tardar unos minutos...", eOrigenVentanaProceso.ComprobarBBDDOnlineSelUsu, Nothing)

                        MantenimientoSQLServer.V_ActivarLOG = True

                        Dim xResultado As Boolean

                        ' Database names are the user code plus a suffix, e.g. "A12-GENERAL" and
                        ' then "A12-MODELOS".
                        xResultado = MantenimientoSQLServer.fnc_ExisteBaseDatos(UsuarioRegistrado.cUsuario + "-GENERAL", cMensajeError, True, 1)

                        If xResultado Then
                            ' MODELOS is checked only after GENERAL succeeded, so its result
                            ' becomes the final answer.
                            xResultado = MantenimientoSQLServer.fnc_ExisteBaseDatos(UsuarioRegistrado.cUsuario + "-MODELOS", cMensajeError, True, 1)
                        Else
                            cMensajeError = "En este momento no hemos podido configurar el alojamiento de tus datos en la nube WELTEVAN 360." + vbCrLf + vbCrLf + "Inténtalo de nuevo un poco más tarde y si el error persiste ponte en contacto con nuestro Departamento de Atención al Cliente para más información."
                        End If

                        prc_EnProceso("", eOrigenVentanaProceso.ComprobarBBDDOnlineSelUsu, Nothing)

                        Return xResultado

                    Else

                        ' Clears the cloud password so that credentials that did not validate are
                        ' not kept on the user object.
                        UsuarioRegistrado.cPasswordNube = ""

                        If xEntradaErronea Then
                            cMensajeError = "Los datos de acceso a la nube WELTEVAN 360 no son correctos."
                        End If

                        Return False
                    End If

                Else
                    'NO ESTA ACTIVADO
                    Sesion.Online = False
                    Return False
                End If

            Else

                ' Reached when no account entry comes back for the user.
                cMensajeError = "El Usuario Registrado seleccionado no tiene acceso a alojar sus datos en la nube WELTEVAN 360." + vbCrLf + vbCrLf + "Visita nuestra página web, www.ejemplo.example, o ponte en contacto con nuestro Departamento de Atención al Cliente para más información."

                Return False

            End If

        Else

            ' On a failed registration the user's own error text is passed on as this class's
            ' message.
            UsuarioRegistrado.cPasswordNube = ""

            cMensajeError = UsuarioRegistrado.cMensajeError

            Return False

        End If

    End Function
    ''' <summary>
    ''' Returns True only when the account state is 2 and the cloud password reads back as 0. Every
    ''' other path returns False without setting a message, and the password is cleared when it
    ''' fails to read.
    ''' </summary>
    Public Function fnc_FueUsuarioOnline(ByVal UsuarioRegistrado As Clase_UsuarioRegistrado)

        If UsuarioRegistrado.EsUsuarioRegistrado Then

            Dim xDatosUsuario As Collection = Nothing

            If xDatosUsuario IsNot Nothing AndAlso xDatosUsuario.Count > 0 Then

                UsuarioRegistrado.cIPServidor = xDatosUsuario.Item("IPSUAC")

                If xDatosUsuario.Item("ESTUAC") = 2 Then

                    UsuarioRegistrado.cPasswordNube = prc_DesEncriptarClave(xDatosUsuario.Item("CLAUAC"))

                    Dim xEntradaErronea As Boolean = False
                    Dim Correcto As Boolean = False

                    ' Codes 1 and 2 fall through with Correcto still False, so they are treated
                    ' like any other nonzero code.
                    Select Case If(UsuarioRegistrado.cPasswordNube = "", 1, fnc_PasswordNubeLeer(UsuarioRegistrado.cPasswordNube))
                        Case 1, 2
                        Case 0
                            Correcto = True
                    End Select

                    If Correcto Then
                        Return True
                    Else
                        UsuarioRegistrado.cPasswordNube = ""
                        Return False
                    End If

                End If

            End If

            Return False

        Else

            Return False

        End If

    End Function

    Public Function fnc_PasswordNubeGuardar(ByVal Clave As String) As Boolean

        Return False

    End Function

    ''' <summary>
    ''' Returns 0 for every key, which both online checks treat as a readable password.
    ''' </summary>
    Public Function fnc_PasswordNubeLeer(ByVal Clave As String) As Integer

        Return 0

    End Function
    ''' <summary>
    ''' Removes every "20" from the text. A remainder made only of hex digits is decoded two digits
    ''' per character, and then each pair of characters is swapped, e.g. "41424344" becomes "ABCD"
    ''' and then "BADC". Any other remainder is returned trimmed.
    ''' </summary>
    Private Function fnc_TraducirClaveDisco(ByVal ClaveDisco As String) As String

        ' This removes every occurrence of "20", including ones inside the hex digits, not only at
        ' the ends.
        Dim xResultado As String = ClaveDisco.Replace("20", "")

        If Regex.IsMatch(xResultado, "^[a-fA-F0-9]+$") Then

            xResultado = HexDecode(xResultado)
            Dim xResultadoBis As String = ""

            ' The swap expects an even number of decoded characters. An odd hex digit count makes
            ' HexDecode return "", so the loop adds nothing.
            For i As Integer = 0 To xResultado.Length - 1 Step 2
                xResultadoBis += xResultado(i + 1)
                xResultadoBis += xResultado(i)
            Next

            Return xResultadoBis

        Else

            ' An empty input fails the hex pattern, because the pattern needs at least one digit,
            ' and so it ends up here as "".
            Return xResultado.Trim

        End If

    End Function
    ''' <summary>
    ''' Any parse or range error is printed to the debug output and turns the whole result into "".
    ''' </summary>
    Private Function HexDecode(ByVal strHEX As String) As String

        Try

            Dim strASCII As StringBuilder = New StringBuilder()
            For X = 0 To strHEX.Length - 1 Step 2
                ' Two hex digits are read as a base-16 number and taken as one character code,
                ' e.g. "41" becomes "A".
                strASCII.Append(Convert.ToChar(Convert.ToUInt32(strHEX.Substring(X, 2), 16)).ToString())
            Next X

            Return strASCII.ToString

        Catch ex As Exception
            Debug.Print("HexDecode --> " + ex.Message)
            Return ""
        End Try

    End Function

End Class
