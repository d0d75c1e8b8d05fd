' Extends a text box with a gray placeholder label, self-drawn borders, Word-like caps-lock
' correction, Alt+Up/Down case changes and Enter-to-next-control, and it can be embedded as a
' C1FlexGrid cell editor. In the CuentaCotizacion and NumeroSeguridadSocial modes the visible text
' keeps a "/" after the first two digits, while the Text property hands callers the digits without
' it. Enter appends a two-digit mod-97 check pair to a number that has none yet. Validated
' reformats the text, recomputes that pair, and on a mismatch raises ErrorFormato and turns the
' linked label red. The flags m_Formatear, CambiandoValor and InsertandoSimbolo are shared between
' handlers to stop them reformatting, re-raising or reselecting while another step is rewriting
' the text.
Imports C1.Win.C1FlexGrid

<System.ComponentModel.DefaultProperty("Valor")> _
<System.Diagnostics.DebuggerNonUserCode()> _
Partial Public Class txtTEX
    Implements IC1EmbeddedEditor

#Region "Declaraciones Privadas"
    'DECLARACIONES NECESARIAS PARA GENERAR EL DOBLE QUE OFRECE EN WORD
    Private Declare Sub keybd_event Lib "user32" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)
    ''' <summary>
    ''' Virtual-key code passed to keybd_event to send a synthetic Caps Lock press and release.
    ''' </summary>
    Private Const VK_CAPITAL = &H14
    Private Const KEYEVENTF_EXTENDEDKEY = &H1
    ''' <summary>
    ''' Combined with KEYEVENTF_EXTENDEDKEY for the second keybd_event call, so the synthetic key is
    ''' released again.
    ''' </summary>
    Private Const KEYEVENTF_KEYUP = &H2
    Private ParaNada As String
    ''' <summary>
    ''' Raised from OnValidated with a Spanish message when a number of the selected format fails
    ''' the check-digit test; the linked label is also turned red.
    ''' </summary>
    Public Event ErrorFormato(ByVal sender As Object, ByVal Mensaje As String)
    ''' <summary>
    ''' Gates the slash insertion in the Text setter. It starts False and is set True only at the
    ''' end of OnValidated's reformatting, so the setter inserts no slash until a first validation
    ''' has run.
    ''' </summary>
    Private m_Formatear As Boolean
    Private m_Formato As eTiposFormato
    ''' <summary>
    ''' Set by Simbolo around its Focus call so that OnGotFocus does not select the whole text while
    ''' a symbol is being inserted.
    ''' </summary>
    Private InsertandoSimbolo As Boolean
    Private m_def_Descripcion As String
    Private m_Descripcion As String
    Private NoEsCaracterValido As Boolean
    Private m_def_FocoConEnter As Boolean = True
    ''' <summary>
    ''' Enter moves focus to the next control unless this is cleared; inside a C1FlexGrid the Enter
    ''' key is only swallowed instead.
    ''' </summary>
    Private m_FocoConEnter As Boolean = m_def_FocoConEnter
    Private PosicionCursor As Integer
    Private V_Saliendo As Boolean                'Para controlar que el LostFocus no se active muchas veces al salir del control
    ''' <summary>
    ''' While True, an empty text makes OnTextChanged return at once. Descripcion sets it around its
    ''' own OnTextChanged call.
    ''' </summary>
    Private CambiandoValor As Boolean
    Private Foco As Boolean                     'Para controlar que estamos en el foco
    ''' <summary>
    ''' Optional caption whose ForeColor shows the validation state: red on an error, WindowText
    ''' otherwise.
    ''' </summary>
    Private m_Label As Label
    ''' <summary>
    ''' Placeholder overlay, created lazily by prc_CrealblDES and disposed as soon as the text is no
    ''' longer empty; WithEvents lets clicks and hovers on it be forwarded to the box.
    ''' </summary>
    Private WithEvents lblDES As Label
    ''' <summary>
    ''' Scaling factor received in ScaleControl, starting at 1,1. Every pixel offset used for the
    ''' border and the placeholder is multiplied by it, so at 1.25 the 18-pixel scrollbar gap
    ''' becomes 22.5.
    ''' </summary>
    Private VFactorPantalla As SizeF = New SizeF(1, 1)
    ''' <summary>
    ''' Custom border painting in WndProc runs only after prc_WndProc(True) has been called; the
    ''' default is off.
    ''' </summary>
    Private ManejarWndProc As Boolean

#End Region

#Region "Propiedades ocultas"
    ''' <summary>
    ''' Each Shadows property below is an auto-property of type Object that hides the base member
    ''' from the property grid. Code going through a txtTEX reference reads and writes only this
    ''' stored Object, so the base behaviour is left at its default.
    ''' </summary>
    <ComponentModel.Browsable(False)> _
    Public Shadows Property AcceptsTab As Object

    <ComponentModel.Browsable(False)> _
    Public Shadows Property AllowDrop As Object

    <ComponentModel.Browsable(False)> _
    Public Shadows Property CharacterCasing As Object

    <ComponentModel.Browsable(False)> _
    Public Shadows Property ImeMode As Object

    <ComponentModel.Browsable(False)> _
    Public Shadows Property UseSystemPasswordChar As Object

    <ComponentModel.Browsable(False)> _
    Public Shadows Property AutoCompleteCustomSource As Object

    <ComponentModel.Browsable(False)> _
    Public Shadows Property AutoCompleteMode As Object

    <ComponentModel.Browsable(False)> _
    Public Shadows Property AutoCompleteSource As Object

    ''' <summary>
    ''' AutoSize is overridden only so the designer shows and serializes it with a default of False,
    ''' matching the constructor.
    ''' </summary>
    <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)> _
    <ComponentModel.DefaultValue(False)> _
    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Visible)> _
    <ComponentModel.Browsable(True)> _
    Public Overrides Property AutoSize() As Boolean
        Get
            Return MyBase.AutoSize
        End Get
        Set(ByVal value As Boolean)
            MyBase.AutoSize = value
        End Set
    End Property
#End Region

    Public Sub New()
        InitializeComponent()
        ' Turning AutoSize off lets the control take any height instead of one fixed by its font.
        AutoSize = False
    End Sub

    '============================== OPCIONES DE FORMATO ===========================================================
    '--------------------------------------------------------------------------------------------------------------
#Region "Opciones de formato"
    ''' <summary>
    ''' Texto is free text. The other two members switch on slash formatting, Enter completion and
    ''' check-digit validation. A company account has 2 + 9 digits and a person number 2 + 10
    ''' digits.
    ''' </summary>
    Public Enum eTiposFormato
        Texto
        CuentaCotizacion
        NumeroSeguridadSocial
    End Enum


    ''' <summary>
    ''' The control only stores this reference and never creates or places the label itself.
    ''' </summary>
    <ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.All)> _
    <ComponentModel.Description("Label enlazado")> _
    <ComponentModel.Category("Apariencia")> _
    Public Property LabelEnlazado() As Label
        Get
            If m_Label Is Nothing Then
                Return Nothing
            Else
                Return m_Label
            End If
        End Get
        Set(ByVal value As Label)
            m_Label = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only switch for the linked label colour; when no label is linked it does nothing.
    ''' </summary>
    Public WriteOnly Property ErrorValidacion() As Boolean
        Set(ByVal value As Boolean)
            If m_Label Is Nothing = False Then
                If value = True Then
                    m_Label.ForeColor = Color.Red
                Else
                    m_Label.ForeColor = System.Drawing.SystemColors.WindowText
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changing the format only stores it; existing text is reformatted at the next Validated event
    ''' or on the next Text assignment made while m_Formatear is True.
    ''' </summary>
    <ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.All)> _
    <ComponentModel.Description("Formato de la caja de texto")> <ComponentModel.Category("Apariencia")> <ComponentModel.DefaultValue(txtTEX.eTiposFormato.Texto)> _
    Public Property Formato() As eTiposFormato
        Get
            Return m_Formato
        End Get
        Set(ByVal value As eTiposFormato)
            m_Formato = value
        End Set
    End Property

    <ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.All)> _
    <ComponentModel.Description("Descripción a mostrar en el control")> <ComponentModel.Category("Apariencia")> <ComponentModel.DefaultValue("")> _
    Public Property Descripcion() As String
        Get
            Return m_Descripcion
        End Get
        Set(ByVal value As String)

            ' With empty text the placeholder is shown. Otherwise it is hidden and OnTextChanged
            ' is raised under CambiandoValor, so listeners see the change without the empty-text
            ' handling running.
            m_Descripcion = value
            If m_Descripcion <> "" And Text = "" Then
                prc_MuestraDescripcion(True)
            Else
                prc_MuestraDescripcion(False)
                CambiandoValor = True
                OnTextChanged(System.EventArgs.Empty)
                CambiandoValor = False
            End If
        End Set
    End Property
    ''' <summary>
    ''' Builds the overlay with an inset of 3 scaled pixels on the left and 2 on top, shrunk by 6
    ''' and 3, so the drawn border stays visible. It starts hidden and is shown by
    ''' prc_MuestraDescripcion.
    ''' </summary>
    Private Sub prc_CrealblDES()
        lblDES = New Label
        Controls.Add(lblDES)
        lblDES.BorderStyle = BorderStyle.None
        lblDES.Text = m_def_Descripcion
        lblDES.Left = 3 * VFactorPantalla.Width
        lblDES.Top = 2 * VFactorPantalla.Height
        lblDES.AutoSize = False
        lblDES.Width = Me.Width - 6 * VFactorPantalla.Width
        lblDES.Height = Me.Height - 3 * VFactorPantalla.Height
        lblDES.BringToFront()
        lblDES.BackColor = Color.Transparent
        lblDES.BorderStyle = BorderStyle.None
        lblDES.Font = Font
        lblDES.ForeColor = SystemColors.GrayText
        lblDES.AutoEllipsis = True
        lblDES.Visible = False
    End Sub
    ''' <summary>
    ''' Shows the placeholder only if Mostrar is True and Descripcion is not empty; every other call
    ''' disposes the overlay if one exists.
    ''' </summary>
    Public Sub prc_MuestraDescripcion(ByVal Mostrar As Boolean)

        If Mostrar = True And m_Descripcion <> "" Then
            If lblDES Is Nothing Then prc_CrealblDES()
            lblDES.ForeColor = SystemColors.GrayText
            lblDES.Text = m_Descripcion
            ' Maps the box's horizontal alignment onto the label, so the placeholder sits where
            ' typed text would appear.
            Select Case MyBase.TextAlign
                Case System.Windows.Forms.HorizontalAlignment.Right
                    lblDES.TextAlign = ContentAlignment.TopRight
                Case System.Windows.Forms.HorizontalAlignment.Left
                    lblDES.TextAlign = ContentAlignment.TopLeft
                Case System.Windows.Forms.HorizontalAlignment.Center
                    lblDES.TextAlign = ContentAlignment.MiddleCenter
            End Select
            lblDES.Visible = True
            ' Clears the underlying text so the gray label is the only visible content.
            MyBase.Text = ""
        Else
            If lblDES Is Nothing = False Then
                lblDES.Dispose()
                lblDES = Nothing
                ' The label is released immediately after hiding, so the next show call rebuilds
                ' it through prc_CrealblDES.
                System.GC.Collect()
            End If
        End If
    End Sub

    <ComponentModel.Description("Al pulsar enter, el foco pasará al siguiente control activo del formulario")> _
    <ComponentModel.Category("Apariencia")> <ComponentModel.DefaultValue(True)> _
    Public Property FocoConEnter() As Boolean
        Get
            Return m_FocoConEnter
        End Get
        Set(ByVal value As Boolean)
            m_FocoConEnter = value
        End Set
    End Property
#End Region
    '-------------------------------------------------------------------------------------------------
    '==================================== FIN OPCIONES DE FORMATO ====================================
    '==================================================================================================

#Region "Eventos de foco, Size y Text"
    '=================================================================================================>
    '====================================== EVENTOS DE FOCO, Size y TEXT=============================> 
    '=================================================================================================>
    'GOTFOCUS-------------------------------------------------------------------------------------
    '---------------------------------------------------------------------------------------------
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)

        'Para el Lostfocus
        V_Saliendo = False
        ' The two formatted modes clear a previous red error colour on entry, since the value is
        ' checked again on Validated.
        Foco = True
        If m_Formato = eTiposFormato.CuentaCotizacion Or m_Formato = eTiposFormato.NumeroSeguridadSocial Then
            If Not m_Label Is Nothing Then
                If m_Label.ForeColor = Color.Red Then
                    m_Label.ForeColor = SystemColors.WindowText
                End If
            End If
        End If

        'DIBUJAR BORDE FOCO---------------
        If Not Me.DesignMode Then
            Try
                Using G As Graphics = Me.CreateGraphics
                    If MyBase.Multiline And (MyBase.ScrollBars = ScrollBars.Both Or MyBase.ScrollBars = ScrollBars.Vertical) Then
                        ' Leaves 18 scaled pixels on the right free when a vertical scrollbar is
                        ' present, so the rectangle does not overlap it.
                        G.DrawRectangle(m_PenBordeHover, New Rectangle(0, 0, Me.Width - 18 * VFactorPantalla.Width, Me.Height - 1 * VFactorPantalla.Height))
                    Else
                        G.DrawRectangle(m_PenBordeHover, New Rectangle(0, 0, Me.Width - 1 * VFactorPantalla.Width, Me.Height - 1 * VFactorPantalla.Height))
                    End If
                End Using
            Catch ex As Exception

            End Try
        End If
        'Fin dibujar borde foco----------------------------------

        'Para que cuando el foco esta en la Descripcion no muestre un texto seleccionado-------
        If lblDES Is Nothing = False AndAlso (Text = "" And lblDES.Visible = True _
            Or MyBase.Multiline) Then
            ' When the placeholder is showing, or the box is multiline, nothing is preselected and
            ' the base handler runs alone.
            MyBase.OnGotFocus(e)
            Exit Sub
        End If

        If InsertandoSimbolo = False Then
            ' Selects everything on entry unless Simbolo triggered the focus.
            MyBase.SelectionStart = 0
            If (m_Formato = eTiposFormato.CuentaCotizacion Or m_Formato = eTiposFormato.NumeroSeguridadSocial) And InStr(MyBase.Text, "/") > 0 Then
                ' Text omits the "/" shown on screen, so one more character is needed to cover the
                ' visible text; for "28/1234567" Text.Length is 9 and the selection length becomes
                ' 10.
                MyBase.SelectionLength = Text.Length + 1
            Else
                MyBase.SelectionLength = Text.Length
            End If
        End If

        MyBase.OnGotFocus(e)
    End Sub

    Protected Overrides Sub OnTextAlignChanged(ByVal e As System.EventArgs)
        MyBase.OnTextAlignChanged(e)
        ' Re-shows the placeholder so the new alignment is applied to it.
        If Text = "" Then prc_MuestraDescripcion(True)
    End Sub

    'VALIDATED-----------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub OnValidated(ByVal e As System.EventArgs)

        If m_Label Is Nothing = False Then
            If m_Label.ForeColor = Color.Red Then
                m_Label.ForeColor = System.Drawing.SystemColors.WindowText
            End If
        End If
        ' Foco stays True from OnGotFocus until validation.
        Foco = False

        'Controla que el numero de seg social o la cuenta de cotizacion sea correcta
        If m_Formato = eTiposFormato.CuentaCotizacion Then
            If Me.Text.Length > 2 Then
                ' Formatting is switched off while the text is rebuilt, so the setter stores these
                ' exact strings. First every slash is removed, then a single one is placed after
                ' two characters, keeping at most 9 further characters here and 10 in the
                ' person-number branch.
                m_Formatear = False
                Me.Text = Text.Replace("/", "")
                Me.Text = StringExtensions.Left(Me.Text, 2) & "/" & Mid(Me.Text, 3, 9)
                m_Formatear = True
            End If
            Dim VSeg = Replace(MyBase.Text, "/", "")
            If Len(VSeg) = 11 Then
                ' Confirms that the stripped text is only digits: the value from Val is turned
                ' back into a string and padded with zeros to the original length. "28123456742"
                ' survives the round trip, while a letter stops Val early, the strings differ, and
                ' no error is raised. Empty text gives "0" against "", so it raises nothing.
                If Trim(Val(fnc_QuitaSimbolos(MyBase.Text))).PadLeft(Len(VSeg), "0") = VSeg Then
                    ' The True argument selects the company rules in the check-digit routines.
                    If fnc_ValidaNumSegSocial(VSeg, True) = False Then
                        If m_Label Is Nothing = False Then
                            m_Label.ForeColor = System.Drawing.Color.Red
                        End If
                        RaiseEvent ErrorFormato(Me, "La cuenta de cotización no es correcta")
                    End If
                End If
            End If
        ElseIf m_Formato = eTiposFormato.NumeroSeguridadSocial Then
            If Me.Text.Length > 2 Then
                m_Formatear = False
                Me.Text = Text.Replace("/", "")
                Me.Text = StringExtensions.Left(Me.Text, 2) & "/" & Mid(Me.Text, 3, 10)
                m_Formatear = True
            End If
            Dim VSeg = Replace(MyBase.Text, "/", "")
            ' A person number is checked only at 12 digits. A numeric value of any other length is
            ' reported as an error at once, while non-numeric text is left without a message.
            If Len(VSeg) = 12 Then
                If Trim(Val(fnc_QuitaSimbolos(MyBase.Text))).PadLeft(Len(VSeg), "0") = VSeg Then
                    If fnc_ValidaNumSegSocial(VSeg, False) = False Then
                        If m_Label Is Nothing = False Then
                            m_Label.ForeColor = System.Drawing.Color.Red
                        End If
                        RaiseEvent ErrorFormato(Me, "El número de la Seguridad Social no es correcto")
                    End If
                End If
            Else
                If Trim(Val(fnc_QuitaSimbolos(MyBase.Text))).PadLeft(Len(VSeg), "0") = VSeg Then
                    If m_Label Is Nothing = False Then
                        m_Label.ForeColor = System.Drawing.Color.Red
                    End If
                    RaiseEvent ErrorFormato(Me, "El número de la Seguridad Social no es correcto")
                End If
            End If
        End If
        If Not Me.DesignMode Then
            ' Repaints so that a focus border drawn directly on the surface is replaced by the
            ' normal one.
            Me.Invalidate()
        End If
        MyBase.OnValidated(e)
    End Sub


    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        MyBase.OnLostFocus(e)

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Overrides Property Text() As String
        Get
            ' Callers of the formatted modes always get the digits without separators, including
            ' C1EditorGetValue.
            If m_Formato = eTiposFormato.CuentaCotizacion Or m_Formato = eTiposFormato.NumeroSeguridadSocial Then
                Return MyBase.Text.Replace("/", "")
            Else
                Return MyBase.Text
            End If
        End Get
        Set(ByVal value As String)
            If Not value Is Nothing Then
                ' When formatting is on and the value has more than two characters, a slash is
                ' inserted after the first two and the remainder is cut to 9 or 10 characters.
                ' "281234567" becomes "28/1234567". The IIf false branch is never reached because
                ' the same length test guards it.
                If m_Formato = eTiposFormato.CuentaCotizacion And m_Formatear = True And value.Length > 2 Then
                    MyBase.Text = IIf(value.Length > 2, value.Substring(0, 2) & "/" & Mid(value, 3, 9), Text)
                ElseIf m_Formato = eTiposFormato.NumeroSeguridadSocial And m_Formatear = True And value.Length > 2 Then
                    MyBase.Text = IIf(value.Length > 2, value.Substring(0, 2) & "/" & Mid(value, 3, 10), Text)
                Else
                    MyBase.Text = value
                End If
            Else
                MyBase.Text = value
            End If

        End Set
    End Property

    'TEXTCHANGED---------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        ' Tabs are stripped before anything else. Assigning Text raises this handler again on the
        ' cleaned value.
        If Text <> Replace(Text, vbTab, "") Then
            Text = Replace(Text, vbTab, "")
        End If
        If Text = "" And CambiandoValor = True Then
            Exit Sub
        End If
        ' In both branches below the placeholder is shown for empty text when a description exists
        ' and hidden otherwise. At design time the handle is recreated to refresh the display.
        If Text = "" Then
            MyBase.OnTextChanged(e)
            MyBase.ResizeRedraw = True
            Me.Invalidate()
            If m_Descripcion <> "" And Text = "" Then
                prc_MuestraDescripcion(True)
            Else
                prc_MuestraDescripcion(False)
            End If
            If Me.DesignMode Then
                MyBase.RecreateHandle()
            End If
        Else
            MyBase.OnTextChanged(e)
            MyBase.ResizeRedraw = True


            If m_Descripcion <> "" And Text = "" Then
                prc_MuestraDescripcion(True)
            Else
                prc_MuestraDescripcion(False)
            End If

            If Me.DesignMode Then
                MyBase.RecreateHandle()
            End If
        End If
    End Sub

#End Region

#Region "Evento WndProc (oculto)"

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Base processing comes first, so the custom border is drawn over the system one. Nothing
        ' is drawn while the box has focus, is hidden, or painting has not been enabled.
        MyBase.WndProc(m)
        If MyBase.Focused Then Exit Sub
        If Not Me.Visible Then Exit Sub

        If Not ManejarWndProc Then Exit Sub

        Try
            If Me.BorderStyle = Windows.Forms.BorderStyle.FixedSingle Or Me.BorderStyle = Windows.Forms.BorderStyle.Fixed3D Then
                If m.Msg = 15 Then 'WM_PAINT

                    If Not DesignMode Then
                        ' At run time a 3D border is replaced by a flat one, so the rectangle
                        ' drawn next becomes the whole frame.
                        If Me.BorderStyle = Windows.Forms.BorderStyle.Fixed3D Then Me.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
                    End If

                    Using G As Graphics = Me.CreateGraphics
                        If MyBase.Multiline And (MyBase.ScrollBars = ScrollBars.Both Or MyBase.ScrollBars = ScrollBars.Vertical) Then
                            ' WM_PAINT draws the normal border with m_PenBorde, hover messages
                            ' draw m_PenBordeHover, and leaving invalidates so the next paint
                            ' restores the normal colour.
                            G.DrawRectangle(m_PenBorde, New Rectangle(0, 0, Me.Width - 18 * VFactorPantalla.Width, Me.Height - 1 * VFactorPantalla.Height))
                        Else
                            G.DrawRectangle(m_PenBorde, New Rectangle(0, 0, Me.Width - 1 * VFactorPantalla.Width, Me.Height - 1 * VFactorPantalla.Height))
                        End If

                    End Using
                ElseIf (m.Msg = 673 Or m.Msg = 512 Or m.Msg = 672 Or m.Msg = 160) And Not Me.DesignMode Then 'WM_MOUSEHOVER, WM_MOUSEMOVE, WM_NCMOUSEHOVER, WM_NCMOUSEMOVE
                    Using G As Graphics = Me.CreateGraphics
                        If MyBase.Multiline And (MyBase.ScrollBars = ScrollBars.Both Or MyBase.ScrollBars = ScrollBars.Vertical) Then
                            G.DrawRectangle(m_PenBordeHover, New Rectangle(0, 0, Me.Width - 18 * VFactorPantalla.Width, Me.Height - 1 * VFactorPantalla.Height))
                        Else
                            G.DrawRectangle(m_PenBordeHover, New Rectangle(0, 0, Me.Width - 1 * VFactorPantalla.Width, Me.Height - 1 * VFactorPantalla.Height))
                        End If
                    End Using
                ElseIf m.Msg = 675 And Not Me.DesignMode Then 'WM_MOUSELEAVE
                    Me.Invalidate()
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Turns the custom border painting in WndProc on or off; it is off until this is called with
    ''' True.
    ''' </summary>
    Public Sub prc_WndProc(ByVal estado As Boolean)
        ManejarWndProc = estado
    End Sub

#End Region

    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        ' The form's scaling factor, 1,1 until the form scales.
        VFactorPantalla = factor
        MyBase.ScaleControl(factor, specified)
    End Sub
    'SIZECHANGED---------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------
    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)
        If Not lblDES Is Nothing Then
            ' Keeps the placeholder sized to the box when the box is resized.
            lblDES.Left = 3
            lblDES.Width = Me.Width - 6 * VFactorPantalla.Width
            lblDES.Height = Me.Height - 3 * VFactorPantalla.Height
        End If
        Try

        Catch ex As Exception
            Application.DoEvents()
        End Try

        Me.Invalidate()
    End Sub


    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Inside a C1FlexGrid, Tab and Escape are not consumed as dialog navigation, so the
        ' keystroke goes on to the control as an ordinary key.
        If (keyData = Keys.Tab Or keyData = Keys.Escape) AndAlso TypeOf Parent Is C1.Win.C1FlexGrid.C1FlexGrid Then
            Return False
        Else
            Return MyBase.ProcessDialogKey(keyData)
        End If
    End Function

    '============================================================================================
    '================ EVENTO KEYDOWN Y DECLARACIONES RELACIONADAS CON ESTE =======================
    '******************************************************************************************->
    '============================================================================================

#Region "Evento KeyDown"
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Alt+Up uppercases and Alt+Down lowercases. In a grid the rest of the handling, including
        ' the Enter logic, is skipped.
        If e.Modifiers = Keys.Alt Then
            If e.KeyCode = Keys.Up Then
                prc_CambiaEstiloTexto(1)
            ElseIf e.KeyCode = Keys.Down Then
                prc_CambiaEstiloTexto(2)
            End If
            If TypeOf Parent Is C1.Win.C1FlexGrid.C1FlexGrid Then
                MyBase.OnKeyDown(e)
                Exit Sub
            End If
        End If
        ' Space, Enter, the decimal key, comma and period end a word, so caps-lock correction is
        ' tried before the key is processed. Ctrl combinations are excluded.
        If e.Modifiers <> Keys.Control Then
            If e.KeyCode = Keys.Space Or e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Decimal Or e.KeyCode = Keys.Oemcomma Or e.KeyCode = Keys.OemPeriod Then
                prc_CorreccionAutomaticaMayusculas()
            End If
        End If

        MyBase.OnKeyDown(e)
        ' A handler attached to KeyDown can cancel the Enter logic below by setting Handled or
        ' SuppressKeyPress.
        If e.SuppressKeyPress = True Or e.Handled = True Then Exit Sub
        Select Case e.KeyCode
            Case Keys.Enter

                'Continuamos generando la cuenta de cotizacion o el numero de seg social

                If m_Formato = eTiposFormato.CuentaCotizacion Then
                    ' With exactly 9 digits and no check pair, the pair is computed and appended;
                    ' "281234567" becomes "28123456742". A person number needs 10 digits.
                    If Text.ToString.Replace("/", "").Length = 9 Then
                        Text = Text & fnc_DCSegSocial(Text.ToString.Replace("/", ""), True)
                    End If
                ElseIf m_Formato = eTiposFormato.NumeroSeguridadSocial Then
                    If Text.ToString.Replace("/", "").Length = 10 Then
                        Text = Text & fnc_DCSegSocial(Text.ToString.Replace("/", ""), False)
                    End If
                End If

                ' Inside a grid, Enter is only swallowed, so the grid decides how editing ends.
                If m_FocoConEnter = True And TypeOf Me.Parent Is C1.Win.C1FlexGrid.C1FlexGrid Then
                    e.SuppressKeyPress = True
                    e.Handled = True

                ElseIf m_FocoConEnter = True Then
                    If Me.Multiline = False Then
                        Dim vFormulario As System.Windows.Forms.Form = Me.FindForm
                        If vFormulario Is Nothing = False Then
                            ' Multiline boxes keep Enter for new lines. Single-line boxes move to
                            ' the next tab stop, wrapping around, and suppress the key so no beep
                            ' or character follows.
                            vFormulario.SelectNextControl(Me, True, True, True, True)
                        End If
                        e.SuppressKeyPress = True
                    End If
                End If

        End Select


    End Sub
#End Region



#Region "ESTILO DEL TEXTO EN MAYUSCULAS Y MINUSCULAS"
    'CAMBIAR ESTILO TEXTO------------------------------------
    '--------------------------------------------------------
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub prc_CambiaEstiloTexto(ByVal V_Accion As Integer)
        ' The selection is saved first because assigning Text resets it. Action 1 uppercases,
        ' action 2 lowercases, and any other value does nothing.
        Dim VPosicionCursor As Integer
        Dim VLongSeleccion As Integer
        VPosicionCursor = SelectionStart
        VLongSeleccion = SelectionLength
        Select Case V_Accion
            Case 1
                If VLongSeleccion > 0 Then
                    If VPosicionCursor = 0 Then
                        ' Only the selected span is converted. With "hola mundo", start 5 and
                        ' length 5, this gives "hola MUNDO" and the selection is restored
                        ' afterwards.
                        Text = UCase(Mid(Text, 1, MyBase.SelectionLength)) & Strings.Right(Text, Len(Text) - MyBase.SelectionLength)
                    Else
                        Text = Strings.Left(Text, VPosicionCursor) & UCase(Mid(Text, VPosicionCursor + 1, MyBase.SelectionLength)) & Strings.Right(Text, Len(Text) - (VPosicionCursor + MyBase.SelectionLength))
                    End If
                    SelectionStart = VPosicionCursor
                    MyBase.SelectionLength = VLongSeleccion
                Else
                    ' With no selection the whole text is converted and the caret returns to its
                    ' old position.
                    Text = UCase(Text)
                    SelectionStart = VPosicionCursor
                End If
            Case 2
                If VLongSeleccion > 0 Then
                    If VPosicionCursor = 0 Then
                        Text = LCase(Mid(Text, 1, MyBase.SelectionLength)) & Strings.Right(Text, Len(Text) - MyBase.SelectionLength)
                    Else
                        Text = Strings.Left(Text, VPosicionCursor) & LCase(Mid(Text, VPosicionCursor + 1, MyBase.SelectionLength)) & Strings.Right(Text, Len(Text) - (VPosicionCursor + MyBase.SelectionLength))
                    End If
                    SelectionStart = VPosicionCursor
                    MyBase.SelectionLength = VLongSeleccion
                Else
                    Text = LCase(Text)
                    SelectionStart = VPosicionCursor
                End If
        End Select
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub prc_CorreccionAutomaticaMayusculas()
        Dim VInicio As Boolean, VContadorPalabras As Long, VPalabraCorregir As Long, I As Long, J As Long

        ' Only the text before the caret is examined, since this runs on KeyDown before the
        ' separator key is inserted.
        Dim textoPrevio As String = Strings.Left(Text, Me.SelectionStart)
        If Len(textoPrevio) > 0 Then
            VPalabraCorregir = 1
            VContadorPalabras = 0
            For I = 1 To Len(textoPrevio)
                ' A carriage return starts a new line: the separator count is reset and the word
                ' start moves to I+2, past the line feed that follows it.
                If Asc(Mid(textoPrevio, I, 1)) = 13 Then
                    VContadorPalabras = 0
                    VPalabraCorregir = I + 2
                ElseIf Mid(textoPrevio, I, 1) = " " Or Mid(textoPrevio, I, 1) = "." Or Mid(textoPrevio, I, 1) = "," Then
                    VContadorPalabras = VContadorPalabras + 1
                End If
            Next I
            ' Acts only on the first word of a line: either one separator has been seen, or none
            ' and the word start lies before the caret.
            If VContadorPalabras = 1 Or (VContadorPalabras = 0 And VPalabraCorregir < Len(textoPrevio)) Then
                If (Asc(Mid(textoPrevio, VPalabraCorregir, 1)) >= 97 And Asc(Mid(textoPrevio, VPalabraCorregir, 1)) <= 122) Or _
               Mid(textoPrevio, VPalabraCorregir, 1) = "á" Or _
               Mid(textoPrevio, VPalabraCorregir, 1) = "é" Or _
               Mid(textoPrevio, VPalabraCorregir, 1) = "í" Or _
               Mid(textoPrevio, VPalabraCorregir, 1) = "ó" Or _
               Mid(textoPrevio, VPalabraCorregir, 1) = "ú" Then

                    VInicio = True
                    For J = VPalabraCorregir + 1 To Len(textoPrevio)
                        ' The fix applies only if the first letter is lowercase and everything
                        ' after it is uppercase, a space, a period or a comma, which is the
                        ' pattern left by typing with Caps Lock on after an unshifted first key.
                        If (Not ((Asc(Mid(textoPrevio, J, 1)) >= 65 And Asc(Mid(textoPrevio, J, 1)) <= 90))) And _
                           Not (Mid(textoPrevio, J, 1) = " ") And _
                           Not (Mid(textoPrevio, J, 1) = ".") And _
                           Not (Mid(textoPrevio, J, 1) = ",") And _
                           Not (Mid(textoPrevio, J, 1) = "Á") And _
                           Not (Mid(textoPrevio, J, 1) = "É") And _
                           Not (Mid(textoPrevio, J, 1) = "Í") And _
                           Not (Mid(textoPrevio, J, 1) = "Ó") And _
                           Not (Mid(textoPrevio, J, 1) = "Ú") Then
                            VInicio = False
                            Exit For
                        End If
                    Next J
                    If VInicio And My.Computer.Keyboard.CapsLock Then
                        If VPalabraCorregir > 1 Then
                            ' Rebuilds the word with an uppercase first letter and the rest
                            ' lowercase, keeping any text after the caret. For example, "hOLA"
                            ' becomes "Hola" and "hOLA MUNDO" becomes "Hola mundo".
                            Text = Strings.Left(textoPrevio, VPalabraCorregir - 1) & UCase(Mid(textoPrevio, VPalabraCorregir, 1)) & LCase(Microsoft.VisualBasic.Right(textoPrevio, Len(textoPrevio) - VPalabraCorregir)) & Microsoft.VisualBasic.Right(Text, Len(Text) - Len(textoPrevio))
                        Else
                            Text = UCase(Mid(textoPrevio, VPalabraCorregir, 1)) & LCase(Microsoft.VisualBasic.Right(textoPrevio, Len(textoPrevio) - VPalabraCorregir)) & Microsoft.VisualBasic.Right(Text, Len(Text) - Len(textoPrevio))
                        End If
                        Me.SelectionStart = Len(textoPrevio)
                        ' A synthetic press and release of Caps Lock turns it off once the word
                        ' has been corrected.
                        keybd_event(VK_CAPITAL, &H45, KEYEVENTF_EXTENDEDKEY, 0)
                        keybd_event(VK_CAPITAL, &H45, KEYEVENTF_EXTENDEDKEY Or KEYEVENTF_KEYUP, 0)
                    End If
                End If
            End If
        End If
    End Sub

#End Region

    '============================================================================================
    '==================== FUNCION INSERCION DE SIMBOLOS =========================================
    '******************************************************************************************->
    '============================================================================================

    'Inserta un simbolo, pudiendo reemplazar el texto que esta en la posición de insercion.
    ' SI NO DESEAMOS QUE EL TEXTO SEA SUSTITUIDO, NO LE PASAMOS => LongSel, TexSel Y PosInsercion.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub Simbolo(ByVal Simbolo As String, Optional ByVal PosInsercion As Integer = 0, Optional ByVal TextoSel As String = "", Optional ByVal LongSel As Integer = 0)
        ' The flag stops OnGotFocus from selecting everything. DoEvents lets the focus change
        ' finish before the caret is moved.
        InsertandoSimbolo = True
        Me.Focus()
        Application.DoEvents()
        Me.SelectionStart = PosInsercion
        If TextoSel <> "" Then
            ' When replaced text is given, LongSel characters at PosInsercion are removed first.
            ' With "abc", Simbolo("€", 1, "b", 1) yields "ac" and then "a€c", with the caret at 2.
            Me.Text = Strings.Left(Me.Text, PosInsercion) & Strings.Right(Me.Text, Len(Me.Text) - (PosInsercion + LongSel))
        End If
        Me.Text = Strings.Left(Me.Text, PosInsercion) & Simbolo & Strings.Right(Me.Text, Len(Me.Text) - PosInsercion)
        Me.SelectionStart = PosInsercion + Len(Simbolo)
        InsertandoSimbolo = False
    End Sub
    '--------------------------------------------------------
    Private Sub lblDES_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDES.Click
        ' The placeholder covers the text area, so a click on it is forwarded as focus to the box.
        Me.Focus()
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Return MyBase.CreateParams
        End Get
    End Property

    Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
        MyBase.OnFontChanged(e)
        If lblDES Is Nothing = False Then
            ' Keeps the placeholder font in step with the box.
            lblDES.Font = Me.Font
        End If
    End Sub

    Private Sub lblDES_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblDES.MouseHover
        ' The label receives the mouse events over the placeholder, so the hover border that
        ' WndProc would draw is drawn here instead.
        If (Me.BorderStyle = Windows.Forms.BorderStyle.FixedSingle Or Me.BorderStyle = Windows.Forms.BorderStyle.Fixed3D) And Not DesignMode Then
            Using G As Graphics = Me.CreateGraphics
                If MyBase.Multiline And (MyBase.ScrollBars = ScrollBars.Both Or MyBase.ScrollBars = ScrollBars.Vertical) Then
                    G.DrawRectangle(m_PenBordeHover, New Rectangle(0, 0, Me.Width - 18 * VFactorPantalla.Width, Me.Height - 1 * VFactorPantalla.Height))
                Else
                    G.DrawRectangle(m_PenBordeHover, New Rectangle(0, 0, Me.Width - 1 * VFactorPantalla.Width, Me.Height - 1 * VFactorPantalla.Height))
                End If
            End Using
        End If
    End Sub

    Private Sub lblDES_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblDES.MouseLeave
        If Not DesignMode Then
            Me.Invalidate()
        End If
    End Sub

    Protected Overrides Sub OnBorderStyleChanged(ByVal e As System.EventArgs)
        MyBase.OnBorderStyleChanged(e)

        ' Fixed3D is always coerced to FixedSingle. The nested event that follows finds
        ' FixedSingle and stops, so it does not recurse further.
        If Me.BorderStyle = Windows.Forms.BorderStyle.Fixed3D Then Me.BorderStyle = Windows.Forms.BorderStyle.FixedSingle

    End Sub


    'FUNCIONES NECESARIAS PARA VALIDAR LAS CUENTAS DE COTIZACION

#Region "Funciones para validar Cta Cotizacion. / Nºmero Seguridad social / Codigos CSR"

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Function fnc_DCSegSocial(ByVal numSegSocial As String, ByVal esNumEmpresa As Boolean) As String
        Dim digitosControl As String = ""
        Dim codProvincia As String
        Dim num As String, I As Integer

        ' Characters are checked only for lengths 1 to 10; a non-digit jumps to the exit with an
        ' empty result.
        If numSegSocial.Length > 0 And numSegSocial.Length <= 10 Then
            For I = 1 To numSegSocial.Length
                If Not IsNumeric(numSegSocial.Substring(I - 1, 1)) Then GoTo Salir
            Next I
        End If

        codProvincia = StringExtensions.Left(numSegSocial, 2)
        num = StringExtensions.Right(numSegSocial, numSegSocial.Length - 2)
        ' The body after the first two digits is normalised: company bodies to 6 digits (7 with a
        ' leading zero dropped), person bodies to 7 (8 with a leading zero dropped). Shorter
        ' bodies are zero-padded and longer ones keep their rightmost digits.
        Select Case num.Length
            Case 8  'Para SIN 7-8 suprimir izquierda el digito de más a la izda.
                If esNumEmpresa = True Then
                    digitosControl = ""
                    GoTo Salir
                Else
                    If StringExtensions.Left(num, 1) = "0" Then
                        num = num.Substring(1, num.Length - 1)
                    End If
                End If
            Case 7   'Para NAF 6-7 suprimir izquierda el digito de más a la izda.
                If esNumEmpresa = True Then
                    If StringExtensions.Left(num, 1) = "0" Then
                        num = num.Substring(1, num.Length - 1)
                    End If
                End If
            Case 6  'pone 0 al principio en NAF si faltase
                If esNumEmpresa = False Then 'es un numero NAF
                    num = StringExtensions.Right(num.PadLeft(7, "0"), 7)
                End If
            Case Else
                If esNumEmpresa = True Then
                    num = StringExtensions.Right(num.PadLeft(6, "0"), 6)
                Else
                    num = StringExtensions.Right(num.PadLeft(7, "0"), 7)
                End If

        End Select
        numSegSocial = codProvincia & num
        ' The remainder is taken with doubles to avoid integer overflow. "2812345" gives the
        ' company body "012345", then 28012345 mod 97 = 6 and the result is "06".
        num = CDbl(numSegSocial) - Int(CDbl(numSegSocial) / 97) * 97
        digitosControl = num.PadLeft(2, "0")
Salir:
        fnc_DCSegSocial = digitosControl
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Function fnc_ValidaNumSegSocial(ByVal numSegSocial As String, ByVal esNumEmpresa As Boolean) As Boolean
        Dim codProvincia As String, DosFinales As String, num As String, digitosControl As String, I As Integer
        Dim EsCorrecto As Boolean = False

        If Len(numSegSocial) > 0 And Len(numSegSocial) <= 12 Then
            For I = 1 To Len(numSegSocial)
                If Not IsNumeric(Mid(numSegSocial, I, 1)) Then GoTo sino
            Next I
        End If

        codProvincia = Mid(numSegSocial, 1, 2)
        codProvincia = codProvincia.PadLeft(2, "0")

        DosFinales = StringExtensions.Right(numSegSocial, 2)
        DosFinales = DosFinales.PadLeft(2, "0")
        ' The middle part excludes the province and the final pair, and is padded to 7 or 8
        ' digits. For "28123456742" it is "1234567", giving "281234567" and the pair "42", which
        ' matches.
        num = Mid(numSegSocial, 3, Len(numSegSocial) - 4)
        If esNumEmpresa = True Then
            num = num.PadLeft(7, "0")
        Else
            num = num.PadLeft(8, "0")
        End If
        num = codProvincia & num
        digitosControl = fnc_DCSegSocial(num, esNumEmpresa)
        If digitosControl = DosFinales Then
            EsCorrecto = True
        Else
            EsCorrecto = False
        End If
sino:
        fnc_ValidaNumSegSocial = EsCorrecto
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Function fnc_QuitaSimbolos(ByVal Texto As String) As String
        Dim SimbolosOrigen, SimbolosDeSustitucion As String, I As Integer, SimbolosAEliminar As String

        Dim VSimbolosOrigen1 As String = "ãåáàäâéèëêíìïîõóòöôúùüûýÿÝÃÁÀÄÂÉÈËÊÍÌÏÎÕÓÒÖÔÚÙÜÛçÇ"
        Dim VSimbolosDeSustitucion1 As String = "aaaaaaeeeeiiiiooooouuuuyyYAAAAAEEEEIIIIOOOOOUUUUcC"

        SimbolosOrigen = VSimbolosOrigen1
        SimbolosDeSustitucion = VSimbolosDeSustitucion1
        SimbolosAEliminar = "ºª\!|""@·#$~%€&¬/()=?'¡¿`^[*+]}{´¨<>_-.:,;¦•¤¶§ø£Ø×ƒæÆ®¬½«»©¢¥ðÐ¯ßµþÞ±¾÷¸°¹³²"

        If Len(Texto) > 0 Then
            For I = 1 To Len(SimbolosOrigen)
                Texto = Replace(Texto, Mid(SimbolosOrigen, I, 1), Mid(SimbolosDeSustitucion, I, 1))
            Next

            'Elimina los caracteres del String de símbolos incompatibles
            For I = 1 To Len(SimbolosAEliminar)
                Texto = Replace(Texto, Mid(SimbolosAEliminar, I, 1), "")
            Next
        End If
        fnc_QuitaSimbolos = Trim(Texto)
    End Function

#End Region


    Public Function C1EditorFormat(ByVal value As Object, ByVal mask As String) As String Implements C1.Win.C1FlexGrid.IC1EmbeddedEditor.C1EditorFormat
        ' String.Concat turns a Nothing cell value into an empty string.
        Return String.Concat(value)
    End Function

    Public Function C1EditorGetStyle() As System.Drawing.Design.UITypeEditorEditStyle Implements C1.Win.C1FlexGrid.IC1EmbeddedEditor.C1EditorGetStyle
        Return Drawing.Design.UITypeEditorEditStyle.None
    End Function

    Public Function C1EditorGetValue() As Object Implements C1.Win.C1FlexGrid.IC1EmbeddedEditor.C1EditorGetValue
        ' In the formatted modes the grid receives the digits without the slash.
        Return Text
    End Function

    Public Sub C1EditorInitialize(ByVal value As Object, ByVal editorAttributes As System.Collections.IDictionary) Implements C1.Win.C1FlexGrid.IC1EmbeddedEditor.C1EditorInitialize
        ' The cell value is assigned through the Text setter, so slash formatting applies when
        ' m_Formatear is True.
        Text = value
    End Sub

    Public Function C1EditorKeyDownFinishEdit(ByVal e As System.Windows.Forms.KeyEventArgs) As Boolean Implements C1.Win.C1FlexGrid.IC1EmbeddedEditor.C1EditorKeyDownFinishEdit
        ' The editor never ends a grid edit on its own from a key press.
        Return False
    End Function

    Public Sub C1EditorUpdateBounds(ByVal rc As System.Drawing.Rectangle) Implements C1.Win.C1FlexGrid.IC1EmbeddedEditor.C1EditorUpdateBounds
        ' Places the editor exactly over the cell rectangle the grid supplies.
        Location = rc.Location
        Size = rc.Size
    End Sub

    Public Function C1EditorValueIsValid() As Boolean Implements C1.Win.C1FlexGrid.IC1EmbeddedEditor.C1EditorValueIsValid
        ' Every value is accepted here; format errors are reported only through ErrorFormato and
        ' the label colour.
        Return True
    End Function

    Friend Sub prc_EliminaSuscripciones(ByVal C As System.Windows.Forms.Control, ByVal NombreEvento As String)

    End Sub

End Class
