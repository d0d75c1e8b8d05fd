''' <summary>
''' Shows user messages for the launched application and supplies the texts for numbered messages.
''' The main msgTexto takes a literal text, fills in a default title and an optional beep, and then
''' either returns the stored result VariablesGenerales.V_Msg or shows a standard MsgBox, depending
''' on the button code. The two numbered overloads turn an enumeration value into text through
''' MsgTexto_Mensajes.fnc_TipoDeMensaje and forward to the literal-text version.
''' fnc_PosicionadoFormOrg centres a message form over a focus form. MsgTexto_Mensajes maps
''' enumeration values to fixed Spanish texts for general messages and for mail configuration
''' errors.
''' </summary>
Public Class Mensajes


#Region "Comunes"

    Public Const c_Atencion As String = "Atención"

#End Region

#Region "Textos"

    Public Shared Function msgTexto(ByVal Texto As String, Optional ByVal TipoBotones As Integer = 0, Optional ByVal Titulo As String = "", Optional ByVal Pitido As Boolean = False, Optional ByVal OpcionANoMostrarMas As String = "", Optional ByVal Desdecopia As Boolean = False, Optional ByVal ObjetoDePosicionamiento As Control = Nothing, Optional ByVal PedirConfirmacion As Boolean = False, Optional ByVal ConCopiaSeguridad As Boolean = False, Optional ByVal Formu As Form = Nothing, Optional ByVal MostrarFecha As Boolean = False, Optional ByVal CheckNoMostrar As Boolean = False, Optional ByVal Variables() As Object = Nothing, Optional ByVal DesdeCobros As Boolean = False, Optional ByVal DesdeCodBarrasTPV As Boolean = False, Optional ByVal FormPadre As Form = Nothing, Optional ByVal FuerzaNoMostrar As Boolean = False) As MsgBoxResult

        If OpcionANoMostrarMas <> "" Then
        End If


        Dim FormMenu As Form = Nothing
        If Rutinas.Cargado(Rutinas.eFormCargado.Suite_Form_Menu) Then
            FormMenu = My.Application.OpenForms("Form_Menu")
        End If


        Dim FormActivo As Form = Rutinas.fnc_ActiveForm()

        ' While the suspension menu form is loaded, the method returns 0 before the title is set,
        ' the beep sounds or any box appears.
        If Rutinas.Cargado(Rutinas.eFormCargado.Suite_Form_MenuSuspension) Then
            Return 0
        End If


        ' Variables que configuran el mensaje
        If TipoBotones = 0 Then TipoBotones = 0

        ' A title left empty is replaced by the name of whichever application
        ' VariablesGenerales.V_AplicacionLanzada reports. If that value matches none of the cases,
        ' the title stays empty.
        If Titulo = "" Then
            Select Case VariablesGenerales.V_AplicacionLanzada
                Case VariablesGenerales.eAplicacionLanzada.ContaSOL
                    Titulo = VariablesGenerales.App.ContaSOL.Nombre
                Case VariablesGenerales.eAplicacionLanzada.EstimaSOL
                    Titulo = VariablesGenerales.App.EstimaSOL.Nombre
                Case VariablesGenerales.eAplicacionLanzada.FactuSOL
                    Titulo = VariablesGenerales.App.FactuSOL.Nombre
                Case VariablesGenerales.eAplicacionLanzada.GestorSOL
                    Titulo = VariablesGenerales.App.GestorSOL.Nombre
                Case VariablesGenerales.eAplicacionLanzada.NominaSOL
                    Titulo = VariablesGenerales.App.NominaSOL.Nombre
                Case VariablesGenerales.eAplicacionLanzada.TpvSOL
                    Titulo = VariablesGenerales.App.TpvSOL.Nombre
                Case VariablesGenerales.eAplicacionLanzada.Suite
                    Titulo = VariablesGenerales.App.Suite.Nombre
            End Select
        End If

        ' The beep runs before the button code is checked, so it sounds whether or not a box is
        ' then shown.
        If Pitido = True Then Beep()

        ' Button codes 0, 1, 3, 4, 998 and 999 show no box and hand back the result already held
        ' in V_Msg. Any other code is passed to MsgBox as its style. For example, 16 shows the
        ' text with the critical icon and an OK button and returns the button pressed.
        Select Case TipoBotones
            Case 0, 4, 3, 1, 999, 998

            If TipoBotones <> 0 And Desdecopia = False Then

            End If

            If (Desdecopia = False) And _
               CheckNoMostrar = True Then
            End If

            Dim Cursor_ As Cursor = Cursor.Current
            Cursor.Current = Cursors.Default
            Cursor.Current = Cursor_

            Return VariablesGenerales.V_Msg

        Case Else
            Return MsgBox(Texto, TipoBotones, Titulo)
        End Select

    End Function


    ''' <summary>
    ''' Centres FormMsg over FormFoco and returns True when it moved the form. It returns False when
    ''' FormFoco is Nothing, when FormFoco has no parent, or when the parent is a Panel other than
    ''' one named "panFIC". Any exception, such as a "panFIC" parent that has no parent of its own,
    ''' also gives False.
    ''' </summary>
    Private Shared Function fnc_PosicionadoFormOrg(ByVal FormMsg As Form, ByVal FormFoco As Form) As Boolean

        Try

            If FormFoco IsNot Nothing Then
                If FormFoco.Parent IsNot Nothing Then
                    ' Inside a "panFIC" panel, centring uses the panel's parent size. The parent's
                    ' and the panel's Left and Top are added so the result lands in the same
                    ' coordinate space as the panel's parent.
                    If FormFoco.Parent.Name = "panFIC" Then

                        FormMsg.Location = New Point((FormFoco.Parent.Parent.Width / 2) - (FormMsg.Width / 2) + (FormFoco.Parent.Parent.Left + FormFoco.Parent.Left), _
                                            (FormFoco.Parent.Parent.Height / 2) - (FormMsg.Height / 2) + (FormFoco.Parent.Parent.Top + FormFoco.Parent.Top))

                    Else
                        If TypeOf FormFoco.Parent Is Panel Then
                            Return False
                        End If

                        ' Example: FormFoco is 800x600 at Left 100, Top 50 and FormMsg is 400x200.
                        ' Top = 300 - 100 + 50 = 250 and Left = 400 - 200 + 100 = 300. The "/"
                        ' operator gives Doubles, so halves are rounded when stored back into the
                        ' Integer properties.
                        FormMsg.Top = (FormFoco.Height / 2) - (FormMsg.Height / 2) + FormFoco.Top
                        FormMsg.Left = (FormFoco.Width / 2) - (FormMsg.Width / 2) + FormFoco.Left

                    End If

                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region


#Region "Mensajes por número"

    ''' <summary>
    ''' Looks up the text for NumeroMensaje and shows it through the literal-text msgTexto. Options
    ''' after Formu are not forwarded and keep their defaults there.
    ''' </summary>
    Public Shared Function msgTexto(ByVal NumeroMensaje As MsgTexto_Enumeraciones.TipoDeMensaje, Optional ByVal TipoBotones As Integer = 0, Optional ByVal Titulo As String = "", Optional ByVal Pitido As Boolean = False, Optional ByVal OpcionANoMostrarMas As String = "", Optional ByVal DesdeCopia As Boolean = False, Optional ByVal ObjetoDePosicionamiento As Control = Nothing, Optional ByVal PedirConfirmacion As Boolean = False, Optional ByVal ConCopiaSeguridad As Boolean = False, Optional ByVal Formu As Form = Nothing) As MsgBoxResult
        Return msgTexto(MsgTexto_Mensajes.fnc_TipoDeMensaje(NumeroMensaje), TipoBotones, Titulo, Pitido, OpcionANoMostrarMas, DesdeCopia, ObjetoDePosicionamiento, PedirConfirmacion, ConCopiaSeguridad, Formu)
    End Function

    ''' <summary>
    ''' The extra text is appended straight after the looked-up text with no separator. This suits
    ''' entries that end in line breaks: ErrorEnvioEmail ends with two, so the appended detail
    ''' appears below a blank line.
    ''' </summary>
    Public Shared Function msgTexto(ByVal NumeroMensaje As MsgTexto_Enumeraciones.TipoDeMensaje, ByVal TextoAdicionalMensaje As String, Optional ByVal TipoBotones As Integer = 0, Optional ByVal Titulo As String = "", Optional ByVal Pitido As Boolean = False, Optional ByVal OpcionANoMostrarMas As String = "", Optional ByVal DesdeCopia As Boolean = False, Optional ByVal ObjetoDePosicionamiento As Control = Nothing, Optional ByVal PedirConfirmacion As Boolean = False, Optional ByVal ConCopiaSeguridad As Boolean = False, Optional ByVal Formu As Form = Nothing) As MsgBoxResult
        Return msgTexto(MsgTexto_Mensajes.fnc_TipoDeMensaje(NumeroMensaje) & TextoAdicionalMensaje, TipoBotones, Titulo, Pitido, OpcionANoMostrarMas, DesdeCopia, ObjetoDePosicionamiento, PedirConfirmacion, ConCopiaSeguridad, Formu)
    End Function
#End Region




End Class

''' <summary>
''' Maps message and mail-error enumeration values to fixed Spanish texts. Both lookups return an
''' empty string for any value they do not list.
''' </summary>
Public Class MsgTexto_Mensajes

    Public Shared Function fnc_TipoDeMensaje(ByVal NumeroMensaje As MsgTexto_Enumeraciones.TipoDeMensaje) As String
        Dim Contenido As String = ""

        Select Case NumeroMensaje
            Case MsgTexto_Enumeraciones.TipoDeMensaje.DeseaGuardarCambios
                Contenido = "¿Deseas guardar los cambios?"

            Case MsgTexto_Enumeraciones.TipoDeMensaje.CarpetaNoExiste
                Contenido = "La carpeta seleccionada no existe"

            Case MsgTexto_Enumeraciones.TipoDeMensaje.AvisoPaginasImpresion
                ' The {0} placeholder is not filled by either numbered msgTexto overload. A caller
                ' wanting the page count must format the text returned here before showing it.
                Contenido = "El número de páginas es superior a {0}, ¿Deseas continuar con la impresión del listado?"

            Case MsgTexto_Enumeraciones.TipoDeMensaje.DeseaEliminarLinea
                Contenido = "¿Deseas eliminar la línea?"

            Case MsgTexto_Enumeraciones.TipoDeMensaje.ErrorEnvioEmail
                Contenido = "Se han producido errores al envíar el/los correo/s electrónico/s:" & vbCrLf & vbCrLf

            Case MsgTexto_Enumeraciones.TipoDeMensaje.ProcesoRealizado
                Contenido = "Proceso realizado"

            Case MsgTexto_Enumeraciones.TipoDeMensaje.ProcesoNoRealizado
                Contenido = "El proceso no se ha realizado"

            Case MsgTexto_Enumeraciones.TipoDeMensaje.EliminarFichaAbierta
                Contenido = "La ficha seleccionada está abierta y no se puede eliminar en este momento." & vbCrLf & vbCrLf & "Cierra la ficha y vuelve a intentarlo."

            Case MsgTexto_Enumeraciones.TipoDeMensaje.EliminarConFichasAbiertas
                Contenido = "Tienes fichas abiertas y no es posible acceder a la ventana de anulación en este momento." & vbCrLf & vbCrLf & "Cierra todas las fichas abiertas y vuelve a intentarlo."

            Case MsgTexto_Enumeraciones.TipoDeMensaje.DeseaCancelarCambios
                Contenido = "¿Deseas cancelar los cambios?"
        End Select
        Return Contenido

    End Function

    ''' <summary>
    ''' Returns the text describing a mail setting problem, or an empty string for an unlisted
    ''' value.
    ''' </summary>
    Public Shared Function fnc_ErroresCorreo(ByVal NumeroError As MsgTexto_Enumeraciones.eErroresCorreo) As String
        Dim Contenido As String = ""

        Select Case NumeroError
            Case MsgTexto_Enumeraciones.eErroresCorreo.ServidorVacio
                Contenido = "El campo servidor no puede estar vacio"

            Case MsgTexto_Enumeraciones.eErroresCorreo.DireccionVacia
                Contenido = "El campo direccion de correo no puede estar vacio"

            Case MsgTexto_Enumeraciones.eErroresCorreo.ContraseñaVacia
                Contenido = "El campo contraseña de correo no puede estar vacio"

            Case MsgTexto_Enumeraciones.eErroresCorreo.PuertoCero
                Contenido = "El puerto del servidor de correo no está bien configurado"

            Case MsgTexto_Enumeraciones.eErroresCorreo.FirmaNoEncontrada
                Contenido = "El archivo de firma de correo no se encuentra o no se tiene acceso a él"

            Case MsgTexto_Enumeraciones.eErroresCorreo.RutaThunderbirdVacia
                Contenido = "La ruta donde se encuentra Mozilla Thunderbird no puede estar vacia"

            Case MsgTexto_Enumeraciones.eErroresCorreo.RutaThunderbirdNoAccesible
                ' This text ends with a colon so that a caller can append the configured folder
                ' after it.
                Contenido = "No se ha localizado la instalación de Mozilla Thunderbird en la carpeta configurada:"
        End Select

        Return Contenido

    End Function

End Class
