' Shared Windows Forms helpers for flashing a window through the user32 FlashWindowEx call,
' gathering controls named as a prefix plus a number into arrays sorted by that number, handling
' keys, laying out forms that carry a title label, and filling date and series ranges from helper
' combos. prc_ConfiguraFormulario prepares a form and attaches prc_FormKeyDown, which passes every
' key to prc_Utilidades before it handles Enter and Alt+Enter. fnc_MatrizControles does the
' recursive collection and sorting that each typed fnc_MatrizControlesXXX wrapper builds on.
' Abbreviation expansion reads the module-wide c_Abreviaturas collection, which is loaded from
' table F_CPR on first use. Each helper combo is filled by a prc_CargaCombo routine and read by a
' matching prc_Selecciona routine, and the two must agree on the same codes.
Imports System.Runtime.InteropServices

Public Module RutinasControlFormularios

#Region "Enumeraciones..."

    ''' <summary>
    ''' Names the caller that is passed to prc_EnProceso as its Origen argument.
    ''' </summary>
    Public Enum eOrigenVentanaProceso
        Generico
        CargaInforme
        CrearEmpresa
        ComprobarBBDDOnlineSelUsu
        DescargaImagenes
    End Enum
#End Region

#Region "Estructuras..."
    ''' <summary>Provide central access to register ranges of memory and subsequently access them via Pinvoke. A way to communicate with unmanaged code using so called Structs/Unions.</summary>

    Public Structure FLASHWINFO
        ''' <summary>
        ''' VB structures use sequential layout by default, so these fields reach FlashWindowEx in
        ''' exactly this order; keep their order and types unchanged. fnc_FlashWindow fills cbSize
        ''' last with the marshalled size of the whole structure.
        ''' </summary>
        Public cbSize As UInteger
        Public hwnd As IntPtr
        ''' <summary>
        ''' A combination of FlashWindowFlags bits; fnc_FlashWindow builds it with Or, starting from
        ''' zero.
        ''' </summary>
        Public dwFlags As FlashWindowFlags
        ''' <summary>
        ''' Number of flashes; fnc_FlashWindow copies FlashCount here, and for a count of zero it
        ''' relies on the timer flag instead.
        ''' </summary>
        Public uCount As UInteger
        ''' <summary>
        ''' Flash rate in milliseconds; fnc_FlashWindow always sends 0, which makes the system use
        ''' its default cursor blink rate.
        ''' </summary>
        Public dwTimeout As UInteger
    End Structure

    ''' <summary>This enumeration provides the available flash options to be used with various program ( p/invoke ) calls to user32.dll version of FlashWindowEx.Could be used as a singular flag or see it as a container that can hold multiple values.</summary>
    <Flags>
    Public Enum FlashWindowFlags As UInteger
        ''<remarks>Stop flashing. The system restores the window to its original state.</remarks>
        FLASHW_STOP = 0
        ''<remarks>Flash the window caption.</remarks>
        FLASHW_CAPTION = 1
        ''<remarks>Flash the taskbar button.</remarks>
        FLASHW_TRAY = 2
        ''' <summary>
        ''' FLASHW_ALL is CAPTION Or TRAY (1 + 2). FLASHW_TIMERNOFG carries the TIMER bit 4 plus bit
        ''' 8 (4 + 8 = 12), so testing a value with And against FLASHW_TIMER also matches TIMERNOFG.
        ''' </summary>
        FLASHW_ALL = 3
        ' <summary><remarks>Flash continuously, until the FLASHW_STOP flag is set.</remarks></summary>
        FLASHW_TIMER = 4
        ''<remarks>Flash continuously until the window comes to the foreground.</remarks>
        FLASHW_TIMERNOFG = 12
    End Enum
#End Region

#Region "Público"
    Public Form_MenuHandle As IntPtr
    ''' <summary>
    ''' The structure goes ByRef so the native side receives a pointer to it, as the Win32 signature
    ''' takes; the Boolean that comes back is handed straight to the caller of fnc_FlashWindow.
    ''' </summary>
    Private Declare Function FlashWindowEx Lib "User32" (ByRef fwInfo As FLASHWINFO) As Boolean
    Public CargadoMenu As Boolean = False
    ''' <summary>
    ''' Turns three plain arguments into a FLASHWINFO and flashes the window. Example: title bar and
    ''' tray with FlashCount 3 gives dwFlags 1 Or 2 = 3 and uCount 3. The same call with FlashCount
    ''' 0 gives 3 Or 12 = 15, which flashes until the window comes to the foreground. With both
    ''' Booleans False, only the timer bits are sent, or none at all. handle is only read, even
    ''' though it is ByRef.
    ''' </summary>
    Public Function fnc_FlashWindow(ByRef handle As IntPtr, FlashTitleBar As Boolean, FlashTray As Boolean, FlashCount As Integer) As Boolean
        ' Nothing for an IntPtr means IntPtr.Zero, so a zero handle returns False before any
        ' native call is made.
        If handle = Nothing Then
            Return False
        End If
        Try
            Dim f As New FLASHWINFO
            f.hwnd = handle
            If FlashTitleBar Then
                f.dwFlags = f.dwFlags Or FlashWindowFlags.FLASHW_CAPTION
            End If
            If FlashTray Then
                f.dwFlags = f.dwFlags Or FlashWindowFlags.FLASHW_TRAY
            End If
            ' CUInt throws OverflowException for a negative FlashCount; the Catch below turns that
            ' into a False result.
            f.uCount = CUInt(FlashCount)
            ' A count of zero switches to flashing until the window reaches the foreground,
            ' instead of a fixed number of flashes.
            If FlashCount = 0 Then
                f.dwFlags = f.dwFlags Or FlashWindowFlags.FLASHW_TIMERNOFG
            End If
            f.dwTimeout = 0
            ' FlashWindowEx expects cbSize to hold the structure size in bytes. Marshal.SizeOf
            ' gives the unmanaged size, which depends only on the layout and not on the field
            ' values.
            f.cbSize = CUInt(Marshal.SizeOf(f))
            Return FlashWindowEx(f)
        Catch
            Return False
        End Try
    End Function



    'Datos rutinas reajuste formularios.

    Private Sub prc_MatrizControles(ByVal Contenedor As Control, ByVal Nombre As String, ByRef Controles() As Control)

        ' Appends to Controles each direct child of Contenedor whose name is Nombre followed by
        ' text that IsNumeric accepts, then repeats for every child that has children of its own.
        ' Controles is ByRef, so every recursion level adds to the same array. Example with Nombre
        ' "txtA": "txtA3" and "txtA12" match, but "txtAB" does not, and neither does "txtA" alone,
        ' since IsNumeric("") is False. Like treats *, ?, # and [ in Nombre as wildcards, and
        ' Replace strips every occurrence of Nombre, not only the prefix. The query element is
        ' late-bound Object, so c.name resolves at run time.
        For Each ctrl In (From c In Contenedor.Controls Where (c.name Like Nombre & "*") AndAlso (IsNumeric(c.name.ToString.Replace(Nombre, ""))))
            ' The array starts as Nothing and grows by one slot per match: ReDim Preserve with the
            ' old Count as the new upper bound keeps all earlier entries.
            If Controles Is Nothing Then
                ReDim Controles(0)
            Else
                ReDim Preserve Controles(Controles.Count)
            End If

            Controles(Controles.Count - 1) = ctrl
        Next
        ' In this second pass, a nested container's matches land after all matches at its parent
        ' level. The final order therefore comes from the sort in the callers, not from this walk.
        For Each ctrl As Control In Contenedor.Controls
            If ctrl.Controls.Count > 0 Then
                Call prc_MatrizControles(ctrl, Nombre, Controles)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the controls named Nombre plus a number anywhere under Contenedor, sorted by that
    ''' number. At least one control must match: with none, Controles is still Nothing and building
    ''' the query over it throws. With DimensionarIndiceMayor False the array is packed; with True
    ''' each control sits at the index equal to its number.
    ''' </summary>
    Public Function fnc_MatrizControles(ByVal Contenedor As Control, ByVal Nombre As String, Optional ByVal DimensionarIndiceMayor As Boolean = False) As Control()
        Dim Controles() As Control = Nothing

        Call prc_MatrizControles(Contenedor, Nombre, Controles)

        ' Sorts numerically, not as text, so suffixes 10, 2 and 1 come out as 1, 2, 10. The query
        ' holds the original array object, so the ReDim below, which creates a new array, does not
        ' change what it reads. Each Count and each indexed access runs the sort again.
        Dim ctrlOrd = From c In Controles Order By CInt(c.Name.Substring(Nombre.Length, c.Name.Length - Nombre.Length))

        If Not DimensionarIndiceMayor Then
            ' Packed mode: the length equals the number of matches and the order follows the
            ' suffix. Two names with the same number, such as "txtA01" and "txtA1", both stay.
            ReDim Controles(ctrlOrd.Count - 1)
            For ii As Integer = 0 To ctrlOrd.Count - 1
                Controles(ii) = ctrlOrd(ii)
            Next
        Else
            ' The upper bound is the highest suffix, which belongs to the last element after
            ' sorting. Example: "txtA1" and "txtA3" give four slots, 0 to 3, with slots 0 and 2
            ' left as Nothing. Names that share a number share a slot, and the later one in sort
            ' order overwrites the earlier one.
            ReDim Controles(CInt(ctrlOrd(ctrlOrd.Count - 1).Name.Substring(Nombre.Length)))
            For ii As Integer = 0 To ctrlOrd.Count - 1
                Controles(CInt(ctrlOrd(ii).Name.Substring(Nombre.Length))) = ctrlOrd(ii)
            Next
        End If

        Return Controles
    End Function

    ''' <summary>
    ''' Uses the same collection rule as fnc_MatrizControles, but orders by Val of each control's
    ''' Tag instead of the name suffix, and always packs the array. Val reads only leading digits,
    ''' so a tag "3b" sorts as 3 and a tag without a leading number sorts as 0. Order By is stable,
    ''' so ties keep the walk order. At least one control must still match.
    ''' </summary>
    Public Function fnc_MatrizControlesTAG(ByVal Contenedor As Control, ByVal Nombre As String) As Control()

        Dim Controles() As Control = Nothing
        Call prc_MatrizControles(Contenedor, Nombre, Controles)


        Dim ctrlOrd = From c In Controles Order By Val(c.Tag)
        ReDim Controles(ctrlOrd.Count - 1)
        For ii As Integer = 0 To ctrlOrd.Count - 1
            Controles(ii) = ctrlOrd(ii)
        Next


        Return Controles
    End Function


    ''' <summary>
    ''' Each fnc_MatrizControlesXXX wrapper follows this pattern: it gets the Control array from
    ''' fnc_MatrizControles and copies it into an array of one control type. Each copy is an
    ''' implicit cast, so a control with a matching name but another type throws
    ''' InvalidCastException. Nothing slots left by DimensionarIndiceMayor copy across as Nothing.
    ''' </summary>
    Public Function fnc_MatrizControlesLIN(ByVal Contenedor As Control, ByVal Nombre As String, Optional ByVal DimensionarIndiceMayor As Boolean = False) As alnoMex.sLine()
        Dim Ctrls() As Control = fnc_MatrizControles(Contenedor, Nombre, DimensionarIndiceMayor)
        Dim RES(Ctrls.Length - 1) As alnoMex.sLine
        For ii As Integer = 0 To Ctrls.Length - 1
            RES(ii) = Ctrls(ii)
        Next
        Return RES
    End Function

    ''' <summary>
    ''' Label version of the wrapper; its copy loop follows the same cast rules as
    ''' fnc_MatrizControlesLIN.
    ''' </summary>
    Public Function fnc_MatrizControlesLAB(ByVal Contenedor As Control, ByVal Nombre As String, Optional ByVal DimensionarIndiceMayor As Boolean = False) As Label()
        Dim Ctrls() As Control = fnc_MatrizControles(Contenedor, Nombre, DimensionarIndiceMayor)
        Dim RES(Ctrls.Length - 1) As Label
        For ii As Integer = 0 To Ctrls.Length - 1
            RES(ii) = Ctrls(ii)
        Next
        Return RES
    End Function

    Public Function fnc_MatrizControlesGRD(ByVal Contenedor As Control, ByVal Nombre As String, Optional ByVal DimensionarIndiceMayor As Boolean = False) As C1.Win.C1FlexGrid.C1FlexGrid()
        Dim Ctrls() As Control = fnc_MatrizControles(Contenedor, Nombre, DimensionarIndiceMayor)
        Dim RES(Ctrls.Length - 1) As C1.Win.C1FlexGrid.C1FlexGrid
        For ii As Integer = 0 To Ctrls.Length - 1
            RES(ii) = Ctrls(ii)
        Next
        Return RES
    End Function

    Public Function fnc_MatrizControlesPAN(ByVal Contenedor As Control, ByVal Nombre As String, Optional ByVal DimensionarIndiceMayor As Boolean = False) As Panel()
        Dim Ctrls() As Control = fnc_MatrizControles(Contenedor, Nombre, DimensionarIndiceMayor)
        Dim RES(Ctrls.Length - 1) As Panel
        For ii As Integer = 0 To Ctrls.Length - 1
            RES(ii) = Ctrls(ii)
        Next
        Return RES
    End Function

    Public Function fnc_MatrizControlesPIC(ByVal Contenedor As Control, ByVal Nombre As String, Optional ByVal DimensionarIndiceMayor As Boolean = False) As PictureBox()
        Dim Ctrls() As Control = fnc_MatrizControles(Contenedor, Nombre, DimensionarIndiceMayor)
        Dim RES(Ctrls.Length - 1) As PictureBox
        For ii As Integer = 0 To Ctrls.Length - 1
            RES(ii) = Ctrls(ii)
        Next
        Return RES
    End Function
    Public Function fnc_MatrizControlesMON(ByVal Contenedor As Control, ByVal Nombre As String, Optional ByVal DimensionarIndiceMayor As Boolean = False) As alnoMex.txtMON()
        Dim Ctrls() As Control = fnc_MatrizControles(Contenedor, Nombre, DimensionarIndiceMayor)
        Dim RES(Ctrls.Length - 1) As alnoMex.txtMON
        For ii As Integer = 0 To Ctrls.Length - 1
            RES(ii) = Ctrls(ii)
        Next
        Return RES
    End Function
    Public Function fnc_MatrizControlesFEC(ByVal Contenedor As Control, ByVal Nombre As String, Optional ByVal DimensionarIndiceMayor As Boolean = False) As alnoMex.txtFEC()
        Dim Ctrls() As Control = fnc_MatrizControles(Contenedor, Nombre, DimensionarIndiceMayor)
        Dim RES(Ctrls.Length - 1) As alnoMex.txtFEC
        For ii As Integer = 0 To Ctrls.Length - 1
            RES(ii) = Ctrls(ii)
        Next
        Return RES
    End Function
    Public Function fnc_MatrizControlesHOR(ByVal Contenedor As Control, ByVal Nombre As String, Optional ByVal DimensionarIndiceMayor As Boolean = False) As alnoMex.txtHOR()
        Dim Ctrls() As Control = fnc_MatrizControles(Contenedor, Nombre, DimensionarIndiceMayor)
        Dim RES(Ctrls.Length - 1) As alnoMex.txtHOR
        For ii As Integer = 0 To Ctrls.Length - 1
            RES(ii) = Ctrls(ii)
        Next
        Return RES
    End Function
    Public Function fnc_MatrizControlesTEX(ByVal Contenedor As Control, ByVal Nombre As String, Optional ByVal DimensionarIndiceMayor As Boolean = False) As alnoMex.txtTEX()
        Dim Ctrls() As Control = fnc_MatrizControles(Contenedor, Nombre, DimensionarIndiceMayor)
        Dim RES(Ctrls.Length - 1) As alnoMex.txtTEX
        For ii As Integer = 0 To Ctrls.Length - 1
            RES(ii) = Ctrls(ii)
        Next
        Return RES
    End Function
    Public Function fnc_MatrizControlesBOT(ByVal Contenedor As Control, ByVal Nombre As String, Optional ByVal DimensionarIndiceMayor As Boolean = False) As Button()
        Dim Ctrls() As Control = fnc_MatrizControles(Contenedor, Nombre, DimensionarIndiceMayor)
        Dim RES(Ctrls.Length - 1) As Button
        For ii As Integer = 0 To Ctrls.Length - 1
            RES(ii) = Ctrls(ii)
        Next
        Return RES
    End Function
    Public Function fnc_MatrizControlesNUM(ByVal Contenedor As Control, ByVal Nombre As String, Optional ByVal DimensionarIndiceMayor As Boolean = False) As alnoMex.txtNUM()
        Dim Ctrls() As Control = fnc_MatrizControles(Contenedor, Nombre, DimensionarIndiceMayor)
        Dim RES(Ctrls.Length - 1) As alnoMex.txtNUM
        For ii As Integer = 0 To Ctrls.Length - 1
            RES(ii) = Ctrls(ii)
        Next
        Return RES
    End Function
    Public Function fnc_MatrizControlesCOM(ByVal Contenedor As Control, ByVal Nombre As String, Optional ByVal DimensionarIndiceMayor As Boolean = False) As alnoMex.cmbCOM()
        Dim Ctrls() As Control = fnc_MatrizControles(Contenedor, Nombre, DimensionarIndiceMayor)
        Dim RES(Ctrls.Length - 1) As alnoMex.cmbCOM
        For ii As Integer = 0 To Ctrls.Length - 1
            RES(ii) = Ctrls(ii)
        Next
        Return RES
    End Function
    Public Function fnc_MatrizControlesCUE(ByVal Contenedor As Control, ByVal Nombre As String, Optional ByVal DimensionarIndiceMayor As Boolean = False) As alnoMex.txtCUE()
        Dim Ctrls() As Control = fnc_MatrizControles(Contenedor, Nombre, DimensionarIndiceMayor)
        Dim RES(Ctrls.Length - 1) As alnoMex.txtCUE
        For ii As Integer = 0 To Ctrls.Length - 1
            RES(ii) = Ctrls(ii)
        Next
        Return RES
    End Function
    ''' <summary>
    ''' Through array covariance, the CheckBox array returned here can be passed as the Control
    ''' array that prc_SeleccionaAyuTipoDoc takes; that routine needs at least nine elements.
    ''' </summary>
    Public Function fnc_MatrizControlesCBX(ByVal Contenedor As Control, ByVal Nombre As String, Optional ByVal DimensionarIndiceMayor As Boolean = False) As CheckBox()
        Dim Ctrls() As Control = fnc_MatrizControles(Contenedor, Nombre, DimensionarIndiceMayor)
        Dim RES(Ctrls.Length - 1) As CheckBox
        For ii As Integer = 0 To Ctrls.Length - 1
            RES(ii) = Ctrls(ii)
        Next
        Return RES
    End Function
    Public Function fnc_MatrizControlesLST(ByVal Contenedor As Control, ByVal Nombre As String, Optional ByVal DimensionarIndiceMayor As Boolean = False) As ListBox()
        Dim Ctrls() As Control = fnc_MatrizControles(Contenedor, Nombre, DimensionarIndiceMayor)
        Dim RES(Ctrls.Length - 1) As ListBox
        For ii As Integer = 0 To Ctrls.Length - 1
            RES(ii) = Ctrls(ii)
        Next
        Return RES
    End Function

    ''' <summary>
    ''' Función para controlar si ha pulsado una tecla o combinación de teclas 
    ''' </summary>
    ''' <param name="e">Parámetro e del KeyDown</param>
    ''' <param name="Tecla">Tecla que quieres ver si se ha pulsado</param>
    ''' <param name="Modificadores">Indica las teclas modificadoras si fuera el caso, ejemplo Keys.Controls, Keys.Alt</param>
    Public Function fnc_TeclaPulsada(ByRef e As KeyEventArgs, Tecla As Keys, Optional Modificadores As Keys = Keys.None) As Boolean
        ' Matches only the exact set of modifiers: with Tecla Keys.S and Modificadores
        ' Keys.Control, Ctrl+S returns True but Ctrl+Shift+S does not. On a match the key is
        ' marked handled and SuppressKeyPress stops the KeyPress that would follow, so the caller
        ' must act on the True result itself.
        If e.KeyCode = Tecla And e.Modifiers = Modificadores Then
            e.SuppressKeyPress = True
            e.Handled = True
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Validating handler for a NIF text box. When the text is shorter than nine characters and
    ''' made only of digits, it appends "-" and the letter that fnc_LetraNIF returns for that
    ''' number. Example: "12345678" becomes "12345678-" followed by that letter. Empty text, text of
    ''' nine or more characters, and text with any non-digit are left as they are, so a second
    ''' validation never appends a second letter.
    ''' </summary>
    Public Sub prc_txtNIF_Validating(sender As Object, e As EventArgs)
        Dim txt As alnoMex.txtTEX = CType(sender, alnoMex.txtTEX)
        If txt.Text.Length < 9 Then
            Dim NumZ As String = ""
            For ii As Integer = 1 To txt.Text.Length
                ' Like "#" matches exactly one digit, so NumZ keeps only the digits; it equals the
                ' whole text only when nothing else was there.
                If Mid(txt.Text, ii, 1) Like "#" Then
                    NumZ = NumZ & Mid(txt.Text, ii, 1)
                End If
            Next
            If NumZ = txt.Text And NumZ <> "" Then
                txt.Text &= "-" & fnc_LetraNIF(CLng(txt.Text))
            End If

        End If

    End Sub

    ''' <summary> Ajusta los controles del formulario dependiendo si tiene o no el lblTFI.
    ''' <br /> Sirve para adecuar los controles de los formularios en Página / Ventana.
    '''</summary>
    Public Sub prc_ConfiguraFormulario(ByVal Formu As Form)
        ' lblTFI is looked up only among the form's direct children. Its bottom edge, Top +
        ' Height, is the height removed from the top of the form. Example: a label at Top 0 with
        ' Height 30 gives Superior 30, so a control at Top 50 moves to 20.
        If Formu.Controls.ContainsKey("lblTFI") Then
            Dim Superior As Integer = 0
            Superior = Formu.Controls("lblTFI").Top + Formu.Controls("lblTFI").Height
            ' From here on the form caption follows the label text. The direct call copies the
            ' current text once, because TextChanged fires only on later changes. The label is
            ' then hidden.
            AddHandler Formu.Controls("lblTFI").TextChanged, AddressOf TituloFicha_TextChanged
            Call TituloFicha_TextChanged(Formu.Controls("lblTFI"), New System.EventArgs())
            Formu.Controls("lblTFI").Visible = False

            ' An upper bound of Controls.Count leaves one spare slot. Both loops walk
            ' Formu.Controls in the same order, so index Ii pairs each control with its saved Top
            ' and Anchor.
            Dim Anchors(Formu.Controls.Count) As AnchorStyles
            Dim Tops(Formu.Controls.Count) As Integer
            Dim Ii As Integer = 0

            For Each ctrl As Control In Formu.Controls
                Tops(Ii) = ctrl.Top
                Anchors(Ii) = ctrl.Anchor
                ' Undocked controls lose their anchors while sAlto changes, so any resize that
                ' change triggers cannot shift them before their Top is set below. The saved
                ' anchors are restored afterwards.
                If ctrl.Dock = DockStyle.None Then
                    ctrl.Anchor = AnchorStyles.None
                End If
                Ii += 1
            Next

            ' Runs only for a form without a parent. The cast requires the form to be a
            ' DraraVel.Form and throws InvalidCastException otherwise.
            If Formu.Parent Is Nothing Then
                CType(Formu, DraraVel.Form).sAlto = CType(Formu, DraraVel.Form).sAlto - Superior
            End If

            Ii = 0
            For Each ctrl As Control In Formu.Controls
                If ctrl.Dock = DockStyle.None Then
                    ctrl.Top = Tops(Ii) - Superior
                    ctrl.Anchor = Anchors(Ii)
                Else
                    ' Docked controls are placed against their dock edge by hand, using the form's
                    ' full Height and Width; for Top and Bottom docking only Top changes.
                    Select Case ctrl.Dock
                        Case DockStyle.Bottom
                            ctrl.Top = Formu.Height - ctrl.Height
                        Case DockStyle.Top
                            ctrl.Top = 0
                        Case DockStyle.Left

                            ctrl.Top = 0
                            ctrl.Left = 0
                            ctrl.Height = Formu.Height
                        Case DockStyle.Right
                            ctrl.Top = 0
                            ctrl.Left = Formu.Width - ctrl.Width
                            ctrl.Height = Formu.Height
                        Case DockStyle.Fill
                            ctrl.Top = 0
                            ctrl.Left = 0
                            ctrl.Height = Formu.Height
                            ctrl.Width = Formu.Width
                    End Select
                End If
                Ii += 1
            Next
        End If

        ' Each call adds another subscription, so a form configured twice runs prc_FormKeyDown
        ' twice per key. The form receives keys typed into its child controls only when its
        ' KeyPreview property is on.
        AddHandler Formu.KeyDown, AddressOf prc_FormKeyDown


        'Para activar el repintado del radioButton que esté marcado
        Call prc_ActivaRadioButton(Formu.Controls)

    End Sub

    Public Sub TituloFicha_TextChanged(sender As Object, e As EventArgs)
        ' The sender must be a Label placed on a form; for a detached label FindForm returns
        ' Nothing and this line throws NullReferenceException.
        CType(sender, Label).FindForm.Text = CType(sender, Label).Text
    End Sub

    '''<summary>Interceptamos el evento SelectedIndexChanged en el tab para que el foco vaya al primer control del Tab
    '''</summary>
    Public Sub prc_FocoPrimerControlTab(ByVal Formu As Form, ByVal Tab As TabControl)
        ' Each call adds one more SelectedIndexChanged handler to the tab control.
        AddHandler Tab.SelectedIndexChanged, AddressOf prc_TabSelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Moves focus to the first tab-stop control of the newly selected page. SelectNextControl
    ''' starts from the page itself, searches forward and into nested containers, and does not wrap.
    ''' </summary>
    Public Sub prc_TabSelectedIndexChanged(ByVal sender As Object, Optional e As System.EventArgs = Nothing)
        Dim Tab As TabControl
        Tab = CType(sender, TabControl)
        Dim Salir As Boolean = False

        If Not Salir Then
            'Este proceso se ejecuta siempre que cambio de Pestaña
            If Tab.SelectedTab.Name = "TabODA" AndAlso Tab.FindForm.Name = "Form_FichaDocumento2" Then
                ' On Form_FichaDocumento2, the TabODA page passes focus to that form's
                ' TabControlODA instead. The call is late-bound, so that form must expose a member
                ' with exactly that name.
                Tab = sender.FindForm.TabControlODA
            End If

            Tab.SelectedTab.SelectNextControl(Tab.SelectedTab, True, True, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Toggles every RadioButton under Controles so that each one repaints, working in TabIndex
    ''' order and recursing into containers. A checked button goes off and back on; an unchecked one
    ''' goes on and back off. With AutoCheck on, checking a button unchecks its siblings in the same
    ''' container, so RadioActivado remembers the last checked button found at this level and
    ''' restores it at the end. Each toggle raises CheckedChanged, so handlers attached to these
    ''' buttons run during the pass.
    ''' </summary>
    Private Sub prc_ActivaRadioButton(ByVal Controles As Control.ControlCollection)
        Dim RadioActivado As RadioButton = Nothing
        ' OfType gives a typed sequence so Order By can read TabIndex. A control with children is
        ' recursed into and is not itself tested as a radio button.
        For Each controlRadio As Control In From b In Controles.OfType(Of Control)() Order By b.TabIndex
            If controlRadio.HasChildren Then
                prc_ActivaRadioButton(controlRadio.Controls)
            Else
                If TypeOf (controlRadio) Is RadioButton Then
                    If CType(controlRadio, RadioButton).Checked Then
                        RadioActivado = controlRadio
                        CType(controlRadio, RadioButton).Checked = False
                        CType(controlRadio, RadioButton).Checked = True
                    Else
                        CType(controlRadio, RadioButton).Checked = True
                        CType(controlRadio, RadioButton).Checked = False
                    End If
                End If
            End If
        Next
        ' Puts back the button that was checked before the toggles, since toggling the buttons
        ' that follow it has cleared it.
        If Not IsNothing(RadioActivado) Then
            RadioActivado.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' KeyDown handler attached by prc_ConfiguraFormulario. prc_Utilidades runs first for every
    ''' key. Enter with no modifiers then moves focus to the next tab stop unless the active control
    ''' keeps Enter for itself, and Alt+Enter clicks the form's botVER button. An event already
    ''' marked Handled by an earlier handler is ignored entirely.
    ''' </summary>
    Public Sub prc_FormKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.Handled Then Exit Sub

        Call prc_Utilidades(e, sender)


        If e.Modifiers = Keys.None Then
#Region "Intro"
            If e.KeyCode = Keys.Enter Then
                Dim Formu As Form = CType(sender, Form)
                ' TypeName gives the class name without its namespace, so alnoMex.txtTEX shows as
                ' "txtTEX", and a subclass with another name is not matched by the list below.
                ' With no active control TypeName returns "Nothing", no case matches, and Enter
                ' still moves focus.
                Dim NombreTypo As String = TypeName(Formu.ActiveControl)

                ' An editable FlexGrid, or an editor hosted inside one, keeps Enter for its own
                ' editing, and the key is left untouched.
                If TypeOf Formu.ActiveControl Is C1.Win.C1FlexGrid.C1FlexGrid AndAlso CType(Formu.ActiveControl, C1.Win.C1FlexGrid.C1FlexGrid).AllowEditing Then
                    ''Dejamos que el grid trabaje

                ElseIf Formu.ActiveControl IsNot Nothing AndAlso TypeOf Formu.ActiveControl.Parent Is C1.Win.C1FlexGrid.C1FlexGrid AndAlso CType(Formu.ActiveControl.Parent, C1.Win.C1FlexGrid.C1FlexGrid).AllowEditing Then
                    ''Dejamos que el grid trabaje

                Else
                    Dim SeguirProcesando As Boolean = True
                    If NombreTypo.StartsWith("Form_") Then
                        'No controlamos Form_...
                        SeguirProcesando = False
                    End If
                    If SeguirProcesando Then
                        Select Case NombreTypo
                            ' The controls listed here keep Enter, as do multiline text boxes,
                            ' buttons, split containers, grids and rich text boxes.
                            Case "txtCUE", "txtMON", "txtNUM", "cmbCOM", "txtFEC", "txtHOR", "txtTEX"
                                SeguirProcesando = False
                            Case "TextBox"
                                If CType(Formu.ActiveControl, TextBox).Multiline Then
                                    SeguirProcesando = False
                                End If
                            ' Empty on purpose: these types fall through with SeguirProcesando
                            ' still True, so Enter moves focus away from them, just as it does for
                            ' any type not listed.
                            Case "ComboBox", "RadioButton", "CheckBox", "ListBox"
                            Case "SplitContainer", "Button"
                                SeguirProcesando = False
                            Case "C1FlexGrid", "RichTextBox"
                                SeguirProcesando = False
                        End Select
                    End If
                    If SeguirProcesando Then
                        If Not e.Handled Then
                            e.SuppressKeyPress = True
                            e.Handled = True
                            ' Moves forward through tab stops only, including nested containers,
                            ' and wraps from the last control back to the first.
                            CType(sender, Form).SelectNextControl(CType(sender, Form).ActiveControl, True, True, True, True)
                        End If
                    End If
                End If


            End If
#End Region
        ElseIf e.Modifiers = Keys.Alt Then
#Region "Alt"
            If e.KeyCode = Keys.Enter Then
                ' Searches every descendant, not only direct children, and uses the first control
                ' named botVER; that control must be a Button or the cast throws.
                Dim ctrlsBBot() As Control = CType(sender, Form).Controls.Find("botVER", True)
                If ctrlsBBot.Length > 0 Then
                    Dim botVER As Button = CType(ctrlsBBot(0), Button)

                    If botVER IsNot Nothing Then
                        ' Focus is set before PerformClick so the current control's Leave and
                        ' validation run first, as they would for a mouse click.
                        If botVER.Visible And botVER.Enabled Then
                            botVER.Focus()
                            botVER.PerformClick()
                        End If
                    End If
                End If
                ' The key press is suppressed even when no usable botVER exists.
                e.SuppressKeyPress = True
            End If
#End Region
        End If

    End Sub

    ''' <summary>
    ''' KeyDown handler for record forms: F11 with no modifiers calls the form's botINT_Click by
    ''' name with no arguments. Any failure is swallowed without a message, including a form that
    ''' has no such public method or one that needs arguments.
    ''' </summary>
    Public Sub Form_KeyDown_Ficha(ByVal sender As Object, ByVal e As KeyEventArgs)
        Dim Ctrl As Form = CType(sender, Form)

        Select Case e.Modifiers
            Case Keys.None
                If e.KeyCode = Keys.F11 Then
                    Try
                        CallByName(Ctrl, "botINT_Click", CallType.Method)
                    Catch ex As Exception
                        'No hace falta msgBox
                    End Try
                End If
            Case Keys.Shift

            Case Keys.Control
                'CONTROL + ....
            Case Keys.Alt

            Case Else
                Select Case e.KeyCode
                    Case Keys.F2
                    Case Keys.PageDown
                    Case Keys.PageUp
                    Case Keys.End
                    Case Keys.Home
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Runs the key shortcuts shared by configured forms. When the key and its Shift, Alt and
    ''' Control flags all equal the abbreviation hotkey held in the V_Abreviaturas variables, the
    ''' whole text of the active txtTEX is looked up as an abbreviation code and replaced by its
    ''' expansion. Otherwise Shift+F1 to F6 start utilities, and while v_Programando is set Ctrl+F
    ''' shows a focus report. The active control comes from fnc_ActiveForm, not from Formu.
    ''' </summary>
    Public Sub prc_Utilidades(ByVal e As KeyEventArgs, Optional Formu As Form = Nothing)

        If e.KeyCode = V_AbreviaturasTecla And e.Shift = V_AbreviaturasShift And e.Alt = V_AbreviaturasAlt And e.Control = V_AbreviaturasControl Then
            Dim Ctrl As Control = fnc_ActiveForm.ActiveControl
            If Ctrl IsNot Nothing Then

                If TypeOf Ctrl Is alnoMex.txtTEX Then
                    ' txtCOD boxes and boxes with MaxLength under 5 are never expanded.
                    If Ctrl.Name <> "txtCOD" AndAlso (CType(Ctrl, TextBoxBase).MaxLength >= 5) Then

                        Dim txtAbr As String = fnc_abrevia(Ctrl)

                        If txtAbr <> "" Then
                            If TypeOf Ctrl Is alnoMex.txtTEX Then
                                ' The expansion is cut to MaxLength and the caret is placed after
                                ' it. Example: with MaxLength 10, a 14-character expansion keeps
                                ' only its first 10 characters.
                                CType(Ctrl, alnoMex.txtTEX).Text = Left(txtAbr, CType(Ctrl, TextBoxBase).MaxLength)
                                CType(Ctrl, alnoMex.txtTEX).SelectionStart = txtAbr.Length
                            ElseIf TypeOf Ctrl Is TextBox Then
                                CType(Ctrl, TextBox).Text = Left(txtAbr, CType(Ctrl, TextBoxBase).MaxLength)
                                CType(Ctrl, TextBox).SelectionStart = txtAbr.Length
                            End If
                            ' Only a successful expansion suppresses the key press; an unknown
                            ' code lets the key through.
                            e.SuppressKeyPress = True
                        End If
                    End If
                End If
            End If
        Else

            If e.Shift = True Then
                Select Case e.KeyCode
                    Case Keys.F1  'Calculadora
                        Call prc_UtiCalcula()
                        e.SuppressKeyPress = True
                    Case Keys.F2  'Tareas SOL
                        Call prc_UtiTareas()
                        e.SuppressKeyPress = True
                    Case Keys.F3  'Calendario
                        Call prc_UtiCalenda()
                        e.SuppressKeyPress = True
                    Case Keys.F4  'Agenda
                        Call prc_UtiAgenda()
                        e.SuppressKeyPress = True
                    Case Keys.F5  'Agenda Direcciones
                        Call prc_UtiAgeDir()
                        e.SuppressKeyPress = True
                    Case Keys.F6  'Caracteres especiales
                        Dim Ctrl As Control = fnc_ActiveForm.ActiveControl
                        If Ctrl IsNot Nothing Then
                            If TypeOf (Ctrl) Is alnoMex.txtTEX Then
                                If Ctrl.Enabled And Not (CType(Ctrl, alnoMex.txtTEX).ReadOnly) Then
                                    V_SimboloEspecial = ""
                                    V_SimboloPosCursor = CType(Ctrl, alnoMex.txtTEX).SelectionStart

                                    If V_SimboloEspecial <> "" Then
                                        Ctrl.Text = Left((Left(Ctrl.Text, V_SimboloPosCursor) & V_SimboloEspecial & Right(Ctrl.Text, Ctrl.Text.Length - V_SimboloPosCursor)).ToString, CType(Ctrl, alnoMex.txtTEX).MaxLength)
                                        CType(Ctrl, alnoMex.txtTEX).SelectionStart = V_SimboloPosCursor + 1
                                    End If
                                End If
                            End If
                        End If
                End Select
            End If

            'CONTROL + ....
            If v_Programando And e.Control And e.KeyCode = Keys.F Then

                ' This point is reached only when the key is not the abbreviation hotkey, so a
                ' hotkey set to Ctrl+F would never show this report. The key is marked handled
                ' before the report is built.
                e.SuppressKeyPress = True
                e.Handled = True
                Dim sError As String
                If fnc_ActiveForm() Is Nothing OrElse fnc_ActiveForm().ActiveControl Is Nothing Then
                    sError = "No hay foco en ningún formulario ni control"
                Else
                    ' Lists the focused control and up to seven enclosing containers, one per
                    ' nested If, each indented two spaces further than the one before.
                    sError = "Foco en: " & fnc_ActiveForm().Name & "." & fnc_ActiveForm().ActiveControl.Name
                    If fnc_ActiveForm().ActiveControl.Parent IsNot Nothing Then
                        sError &= vbNewLine & vbNewLine & "(Contenedor: " & fnc_ActiveForm().ActiveControl.Parent.Name & ")"
                        If fnc_ActiveForm().ActiveControl.Parent.Parent IsNot Nothing Then
                            sError &= vbNewLine & "  (Contenedor: " & fnc_ActiveForm().ActiveControl.Parent.Parent.Name & ")"
                            If fnc_ActiveForm().ActiveControl.Parent.Parent.Parent IsNot Nothing Then
                                sError &= vbNewLine & "    (Contenedor: " & fnc_ActiveForm().ActiveControl.Parent.Parent.Parent.Name & ")"
                                If fnc_ActiveForm().ActiveControl.Parent.Parent.Parent.Parent IsNot Nothing Then
                                    sError &= vbNewLine & "      (Contenedor: " & fnc_ActiveForm().ActiveControl.Parent.Parent.Parent.Parent.Name & ")"
                                    If fnc_ActiveForm().ActiveControl.Parent.Parent.Parent.Parent.Parent IsNot Nothing Then
                                        sError &= vbNewLine & "        (Contenedor: " & fnc_ActiveForm().ActiveControl.Parent.Parent.Parent.Parent.Parent.Name & ")"
                                        If fnc_ActiveForm().ActiveControl.Parent.Parent.Parent.Parent.Parent.Parent IsNot Nothing Then
                                            sError &= vbNewLine & "          (Contenedor: " & fnc_ActiveForm().ActiveControl.Parent.Parent.Parent.Parent.Parent.Parent.Name & ")"
                                            If fnc_ActiveForm().ActiveControl.Parent.Parent.Parent.Parent.Parent.Parent.Parent IsNot Nothing Then
                                                sError &= vbNewLine & "            (Contenedor: " & fnc_ActiveForm().ActiveControl.Parent.Parent.Parent.Parent.Parent.Parent.Parent.Name & ")"
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    sError &= vbNewLine & vbNewLine & vbNewLine & "----------------------------------------" & vbNewLine
                    sError &= vbNewLine & "Formularios actualmente en memoria: " & vbNewLine
                    ' The empty cases leave out Form_Menu, Form_Ficheros and Form_FicherosMDI;
                    ' Form_FichaDocumento2 adds its caption after its name.
                    For ii As Integer = 0 To Application.OpenForms.Count - 1
                        Select Case Application.OpenForms(ii).Name
                            Case "Form_Menu"
                            Case "Form_Ficheros"
                            Case "Form_FicherosMDI"
                            Case "Form_FichaDocumento2"
                                sError &= vbNewLine & Application.OpenForms(ii).Name & "." & Application.OpenForms(ii).Text
                            Case Else
                                sError &= vbNewLine & Application.OpenForms(ii).Name
                        End Select

                    Next
                End If
                MsgBox(sError, MsgBoxStyle.OkOnly, "Control de formularios")
            Else

            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns the expansion for the control's whole text, or "" when there is none. The table is
    ''' loaded on first use. VB Collection keys compare without regard to case, so "ABC" and "abc"
    ''' find the same entry.
    ''' </summary>
    Public Function fnc_abrevia(ByVal Ctrl As Control) As String
        If c_Abreviaturas Is Nothing Then
            Call prc_CargarAbreviaturas()
        End If
        Dim Abreviatura As String = ""
        If c_Abreviaturas.Count > 0 Then
            If c_Abreviaturas.Contains(Ctrl.Text) Then
                Abreviatura = c_Abreviaturas.Item(Ctrl.Text).ToString
            End If
        End If
        Return Abreviatura
    End Function

    ''' <summary>
    ''' The keys are the codes prc_SeleccionaAyuFechas reads from Seleccionado: 0 to 4 are relative
    ''' periods, 5 to 16 the months, 17 to 20 the quarters and 21 the whole year. SoloMesesYTrimes
    ''' drops 0 to 4 but does not renumber, so each month keeps the same code in both lists, such as
    ''' 5 for Enero.
    ''' </summary>
    Public Sub prc_CargaComboAyuFechas(ByVal Combo As alnoMex.cmbCOM, Optional ByVal SoloMesesYTrimes As Boolean = False)
        Dim Vals As New Dictionary(Of Integer, String)
        If Not SoloMesesYTrimes Then
            Vals.Add(0, "Hoy")
            Vals.Add(1, "Esta semana")
            Vals.Add(2, "Este mes")
            Vals.Add(3, "Últimos 10 días")
            Vals.Add(4, "Últimos 30 días")
        End If
        Vals.Add(5, "Enero")
        Vals.Add(6, "Febrero")
        Vals.Add(7, "Marzo")
        Vals.Add(8, "Abril")
        Vals.Add(9, "Mayo")
        Vals.Add(10, "Junio")
        Vals.Add(11, "Julio")
        Vals.Add(12, "Agosto")
        Vals.Add(13, "Septiembre")
        Vals.Add(14, "Octubre")
        Vals.Add(15, "Noviembre")
        Vals.Add(16, "Diciembre")

        Vals.Add(17, "Primer trimestre")
        Vals.Add(18, "Segundo trimestre")
        Vals.Add(19, "Tercer trimestre")
        Vals.Add(20, "Cuarto trimestre")
        Vals.Add(21, "Todo el año")

        Combo.Valores = Vals

        CType(Combo, ComboBox).DropDownWidth = 120
    End Sub

    ''' <summary>
    ''' Turns the combo's selected code into a range written back through fec1 and fec2. The value
    ''' type depends on the code: Date values for 0 to 4, "dd/MM/yyyy" strings in the current year
    ''' for 5 to 21, or month names when Meses is True. Nothing happens while the form is hidden;
    ''' otherwise focus moves to the next control afterwards, even for a code outside the list.
    ''' </summary>
    Public Sub prc_SeleccionaAyuFechas(ByVal Formu As Form, ByVal Combo As alnoMex.cmbCOM, ByRef fec1 As Object, ByRef fec2 As Object, Optional ByVal Meses As Boolean = False)

        If Formu.Visible = False Then Exit Sub

        Dim dFechaSol As Date = Now.Date
        Dim AnyoActual As String = Format(dFechaSol, "yyyy")
        Select Case Combo.Seleccionado
            Case 0
                fec1 = dFechaSol
                fec2 = dFechaSol
            Case 1
                ' The week runs from Monday to Sunday, because with Monday as the first day
                ' Weekday gives 1 to 7. Example: on a Wednesday Weekday is 3, so fec1 is two days
                ' back and fec2 four days ahead.
                fec1 = CDate(Format(DateAdd("d", -(Weekday(dFechaSol, FirstDayOfWeek.Monday) - 1), dFechaSol), "dd/MM/yyyy"))
                fec2 = CDate(Format(DateAdd("d", 7 - Weekday(dFechaSol, FirstDayOfWeek.Monday), dFechaSol), "dd/MM/yyyy"))

            Case 2
                ' The first day comes from text and the last day from DateSerial with day 0 of the
                ' next month, which is the last day of this month; in December month 13 rolls
                ' over, so day 0 gives the last day of December. CDate reads these texts under the
                ' current culture, so they give the intended day where dates are written day
                ' first.
                fec1 = CDate("01/" & Format(Month(dFechaSol), "00") & "/" & AnyoActual)
                fec2 = DateSerial(Year(dFechaSol), Month(dFechaSol) + 1, 0)

            Case 3
                ' Ten days back through today, so the range covers eleven calendar days.
                fec1 = CDate(Format(DateAdd("d", -10, dFechaSol), "dd/MM/yyyy"))
                fec2 = dFechaSol
            Case 4
                fec1 = CDate(Format(DateAdd("d", -30, dFechaSol), "dd/MM/yyyy"))
                fec2 = dFechaSol

            Case 5
                If Meses Then
                    fec1 = "Enero"
                    fec2 = "Enero"
                Else
                    ' From here on, without Meses, the limits are strings and not Date values.
                    fec1 = "01/01/" & AnyoActual
                    fec2 = "31/01/" & AnyoActual
                End If
            Case 6
                If Meses Then
                    fec1 = "Febrero"
                    fec2 = "Febrero"
                Else
                    fec1 = "01/02/" & AnyoActual
                    ' DateSerial with day 0 of March is the last day of February: 28, or 29 in a
                    ' leap year.
                    fec2 = DateAndTime.Day(DateSerial(CInt(AnyoActual), 3, 0)) & "/02/" & AnyoActual
                End If
            Case 7
                If Meses Then
                    fec1 = "Marzo"
                    fec2 = "Marzo"
                Else
                    fec1 = "01/03/" & AnyoActual
                    fec2 = "31/03/" & AnyoActual
                End If
            Case 8
                If Meses Then
                    fec1 = "Abril"
                    fec2 = "Abril"
                Else
                    fec1 = "01/04/" & AnyoActual
                    fec2 = "30/04/" & AnyoActual
                End If
            Case 9
                If Meses Then
                    fec1 = "Mayo"
                    fec2 = "Mayo"
                Else
                    fec1 = "01/05/" & AnyoActual
                    fec2 = "31/05/" & AnyoActual
                End If
            Case 10
                If Meses Then
                    fec1 = "Junio"
                    fec2 = "Junio"
                Else
                    fec1 = "01/06/" & AnyoActual
                    fec2 = "30/06/" & AnyoActual
                End If
            Case 11
                If Meses Then
                    fec1 = "Julio"
                    fec2 = "Julio"
                Else
                    fec1 = "01/07/" & AnyoActual
                    fec2 = "31/07/" & AnyoActual
                End If
            Case 12
                If Meses Then
                    fec1 = "Agosto"
                    fec2 = "Agosto"
                Else
                    fec1 = "01/08/" & AnyoActual
                    fec2 = "31/08/" & AnyoActual
                End If
            Case 13
                If Meses Then
                    fec1 = "Septiembre"
                    fec2 = "Septiembre"
                Else
                    fec1 = "01/09/" & AnyoActual
                    fec2 = "30/09/" & AnyoActual
                End If
            Case 14
                If Meses Then
                    fec1 = "Octubre"
                    fec2 = "Octubre"
                Else
                    fec1 = "01/10/" & AnyoActual
                    fec2 = "31/10/" & AnyoActual
                End If
            Case 15
                If Meses Then
                    fec1 = "Noviembre"
                    fec2 = "Noviembre"
                Else
                    fec1 = "01/11/" & AnyoActual
                    fec2 = "30/11/" & AnyoActual
                End If
            Case 16
                If Meses Then
                    fec1 = "Diciembre"
                    fec2 = "Diciembre"
                Else
                    fec1 = "01/12/" & AnyoActual
                    fec2 = "31/12/" & AnyoActual

                End If
            Case 17
                If Meses Then
                    fec1 = "Enero"
                    fec2 = "Marzo"
                Else
                    ' Each quarter spans three months: code 17 covers January to March, and each
                    ' later code moves three months on.
                    fec1 = "01/01/" & AnyoActual
                    fec2 = "31/03/" & AnyoActual
                End If
            Case 18
                If Meses Then
                    fec1 = "Abril"
                    fec2 = "Junio"
                Else
                    fec1 = "01/04/" & AnyoActual
                    fec2 = "30/06/" & AnyoActual
                End If
            Case 19
                If Meses Then
                    fec1 = "Julio"
                    fec2 = "Septiembre"
                Else
                    fec1 = "01/07/" & AnyoActual
                    fec2 = "30/09/" & AnyoActual
                End If
            Case 20
                If Meses Then
                    fec1 = "Octubre"
                    fec2 = "Diciembre"
                Else
                    fec1 = "01/10/" & AnyoActual
                    fec2 = "31/12/" & AnyoActual
                End If
            Case 21
                If Meses Then
                    fec1 = "Enero"
                    fec2 = "Diciembre"
                Else
                    fec1 = "01/01/" & AnyoActual
                    fec2 = "31/12/" & AnyoActual
                End If

        End Select

        ' Moves forward from the active control, wrapping at the end of the tab order.
        Call Formu.SelectNextControl(Formu.ActiveControl, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Code 0 stands for all series and codes 1 to 9 for a single series; prc_SeleccionaAyuTipoDoc
    ''' maps these same codes onto check boxes.
    ''' </summary>
    Public Sub prc_CargaComboAyuSerieDoc(ByVal Combo As alnoMex.cmbCOM)
        Dim Vals As New Dictionary(Of Integer, String)
        Vals.Add(0, "Todos")
        For ii As Byte = 1 To 9
            Vals.Add(ii, ii.ToString)
        Next
        Combo.Valores = Vals

        CType(Combo, ComboBox).DropDownWidth = 120
    End Sub

    ''' <summary>
    ''' Code 0 checks all nine boxes; code n checks only chk(n - 1). Example: Seleccionado 3 leaves
    ''' chk(2) as the only checked box. chk needs at least nine elements, all of them CheckBoxes,
    ''' and nothing happens while the form is hidden.
    ''' </summary>
    Public Sub prc_SeleccionaAyuTipoDoc(ByVal Formu As Form, ByVal Combo As alnoMex.cmbCOM, ByVal chk() As Control)
        If Formu.Visible = False Then Exit Sub

        Dim Ii As Integer
        Select Case Combo.Seleccionado
            Case 0
                For Ii = 0 To 8
                    CType(chk(Ii), CheckBox).Checked = True
                Next
            Case Else
                For Ii = 0 To 8
                    CType(chk(Ii), CheckBox).Checked = False
                Next
                CType(chk(CInt(Combo.Seleccionado - 1)), CheckBox).Checked = True
        End Select

        Call Formu.SelectNextControl(Formu.ActiveControl, True, True, True, True)
    End Sub

    Public Sub prc_CargaComboAlmacenes(ByVal Combo As alnoMex.cmbCOM, Optional ByVal AñadirTextoTodos As Boolean = False)

        CType(Combo, ComboBox).DropDownWidth = 120
    End Sub

    Public Sub prc_CargaComboTarifas(ByVal Combo As alnoMex.cmbCOM)

        CType(Combo, ComboBox).DropDownWidth = 120
    End Sub

#End Region

#Region "Friend"
#End Region

    ''' <summary>
    ''' With no origin, the search starts from Nothing on the active form, which selects its first
    ''' tab stop. With an origin, that control is focused first and focus then moves to the control
    ''' after it, wrapping at the end.
    ''' </summary>
    Public Sub prc_SiguienteControl(Optional ControlOrigen As Control = Nothing)
        Dim Formu As Form
        If ControlOrigen Is Nothing Then
            Formu = fnc_ActiveForm()
        Else
            Formu = ControlOrigen.FindForm
            ControlOrigen.Focus()
        End If
        Call Formu.SelectNextControl(ControlOrigen, True, True, True, True)
    End Sub

    ''' <summary>
    ''' Looks up a control by name anywhere under Formulario without regard to case, and returns
    ''' Nothing when no control has that name.
    ''' </summary>
    Public Function fnc_ControlForm(ByVal Formulario As Object, ByVal NombreControl As String) As Control
        Dim Control As Control = Nothing
        Dim NombreCtrlABuscar As String = NombreControl.ToLower
        Call prc_BuscaControl(Formulario, NombreCtrlABuscar, Control)
        If Control IsNot Nothing Then
            Return Control
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Depth-first search that stops at the first hit: each child is compared, and its own children
    ''' are searched before the next sibling. All three parameters are ByRef, and CtrlEncontrado is
    ''' shared across the recursion, which is how one hit ends every level. Contenedor is
    ''' late-bound, so any object with Name, HasChildren and Controls works. The container's own
    ''' name is trimmed before the comparison; child names are not.
    ''' </summary>
    Public Sub prc_BuscaControl(ByRef Contenedor As Object, ByRef NombreCtrlABuscar As String, ByRef CtrlEncontrado As Control)

        If CtrlEncontrado IsNot Nothing Then Exit Sub
        If Contenedor.Name.Trim.ToLower = NombreCtrlABuscar Then

            CtrlEncontrado = Contenedor

        Else
            If Contenedor.HasChildren Then
                For Each c As Control In Contenedor.Controls
                    If c.Name.ToLower = NombreCtrlABuscar Then
                        CtrlEncontrado = c
                        Exit Sub
                    Else
                        If c.HasChildren Then
                            prc_BuscaControl(c, NombreCtrlABuscar, CtrlEncontrado)
                        End If
                    End If
                    If CtrlEncontrado IsNot Nothing Then Exit For
                Next
            End If
        End If

    End Sub

    ''' <summary>Lee la configuración anterior de los formularios</summary>
    ''' <param name="PorDefecto">No coge parámetros de la tabla FMD, valor por defecto</param>
    Public Sub prc_PosicionProgramaLeer(ByVal Formu As Form, Optional ByVal PorDefecto As Boolean = False, Optional ByVal ConMaximizar As Boolean = True)
    End Sub

    Public Sub prc_PosicionProgramaGuardar(ByVal Formu As Form)


    End Sub

    Public Sub prc_PosicionFormularioLeer(ByVal Formu As Form, Nombre As String, AltoDefecto As Integer)

    End Sub

    Public Sub prc_PosicionFormularioGuardar(ByVal Formu As Form, Nombre As String)
        Dim Psb As Integer = 0

    End Sub

    Public Sub prc_PonEntidad(txtENT As alnoMex.txtTEX, txtNOM As alnoMex.txtTEX, txtBIC As alnoMex.txtTEX)
        Dim bic As String = ""
        Dim S_SQL As String = ""

        If txtENT.Text <> "" Then


            If bic <> "" And txtBIC.Text = "" Then
                txtBIC.Text = bic
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds c_Abreviaturas from table F_CPR. Each row is a Collection, and its DESCPR is added
    ''' as the item under key CODCPR. The collection is assigned before the rows are read, so if a
    ''' key repeats, including a key that differs only in case, Add throws and the partly filled
    ''' collection remains.
    ''' </summary>
    Public Sub prc_CargarAbreviaturas()
        c_Abreviaturas = New Collection

        Dim Col As Collection = Mantenimiento.CargaTabla("SELECT * FROM F_CPR", E_Gene, "", True)
        If Col.Count > 0 Then
            For Each Tabla As Collection In Col
                c_Abreviaturas.Add(Tabla("DESCPR"), Tabla("CODCPR"))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Visits only the direct children of Contenedor. Each txtCUE gets the new digit count, and its
    ''' value is padded with zeros or cut to that length. Example: with NumDig 4, "43" becomes
    ''' "4300" and "430000" also becomes "4300"; at most ten zeros are added.
    ''' </summary>
    Public Sub prc_CambiarNumeroDigitosContables(Contenedor As Control, NumDig As Integer)
        For Each c As Control In Contenedor.Controls
            If TypeOf (c) Is alnoMex.txtCUE Then
                With CType(c, alnoMex.txtCUE)
                    .DigAgr1 = NumDig
                    .Valor = Left(.Valor.Trim & "0000000000", NumDig)
                End With
            End If
        Next
    End Sub

    Public Sub prc_AbrirCopiaSeguridad()
        Cursor.Current = Cursors.WaitCursor
    End Sub


    Public Sub prc_UtiCalcula()
    End Sub

    Private Sub prc_UtiTareas()

    End Sub

    Private Sub prc_UtiCalenda()
    End Sub

    Private Sub prc_UtiAgenda()
    End Sub

    Private Sub prc_UtiAgeDir()
    End Sub

    ''' <summary>
    ''' Checks that exactly one row is selected in a grid that uses ListBox selection, and returns
    ''' False with a message through msgTexto when none or several are selected. Rows are counted
    ''' from index 1, so row 0 never counts, and counting stops at two. Any other selection mode
    ''' returns True without checking.
    ''' </summary>
    Public Function prc_Seguir(ByVal grdAUX As C1.Win.C1FlexGrid.C1FlexGrid, ByVal Formu As Form) As Boolean
        Dim cuantos As Integer = 0
        Select Case grdAUX.SelectionMode
            Case C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
                For ii As Integer = 1 To grdAUX.Rows.Count - 1
                    If grdAUX.Rows(ii).Selected Then
                        cuantos += 1
                        If cuantos > 1 Then Exit For
                    End If
                Next

            Case Else
                Return True
        End Select

        If cuantos > 1 Then
            Call msgTexto("No puedes realizar la operación solicitada si tienes varias líneas seleccionadas", 0, "", False, "", False, Nothing, False, False, Formu, False, False, Nothing, False, False, Nothing, False)
            Return False
        ElseIf cuantos = 0 Then
            Call msgTexto("Debes seleccionar alguna línea de documento para continuar", 0, "", False, "", False, Nothing, False, False, Formu, False, False, Nothing, False, False, Nothing, False)
            Return False
        Else
            Return True
        End If
    End Function

    Public Function fnc_CierraFormularios() As Boolean

        Dim II As Integer = 0

        'Se supone que la APP sólo tendrá un formulario el resto se cerrarán solos
        While My.Application.OpenForms.Count > 0 And II < My.Application.OpenForms.Count
            Dim FormuBorra As Form = My.Application.OpenForms(II)
            II += 1
        End While



        Return True
    End Function

    ''' <summary>
    ''' Waits Tiempo milliseconds while pumping messages with Application.DoEvents, so the UI keeps
    ''' painting and input events run during the wait. It resets the shared TiemposDeCarga
    ''' stopwatch, so timing done with it elsewhere restarts, and a handler run by DoEvents that
    ''' calls this again resets it for both calls. The test is strictly greater, so a Tiempo of 0
    ''' still waits until the first whole millisecond has passed.
    ''' </summary>
    Public Sub prc_DuermeAplicacion(Tiempo As Long)

        TiemposDeCarga.Reset()
        TiemposDeCarga.Start()
        While True
            If TiemposDeCarga.ElapsedMilliseconds > Tiempo Then
                Exit While
            Else
                Application.DoEvents()
            End If
        End While
        TiemposDeCarga.Stop()

    End Sub

    Public Event prc_MensajeEnProceso(Texto As String)
    Public Sub prc_EnProceso(Texto As String, Origen As eOrigenVentanaProceso, Optional CancelaCargaBack As VariablesGenerales.CancelaCargaBack = Nothing)

    End Sub

    '''<summary>El valor para sacar el progreso</summary>
    Public Event Event_ProgressBarMax(ByVal Valor As Long)
    ''' <summary>El Proceso de sumar al progreso</summary>
    Public Sub prc_ProgressBarMax(ByVal Valor As Long)
        ' Module events are shared: handlers subscribe through AddHandler on the module's event
        ' and run synchronously on the thread that calls this method.
        RaiseEvent Event_ProgressBarMax(Valor)
    End Sub

    '''<summary>El valor para sacar el progreso</summary>
    Public Event Event_ProgressBarAdd()
    ''' <summary>El Proceso de sumar al progreso</summary>
    Public Sub prc_ProgressBarAdd()
        ' The event carries no value, so each call stands for one step of progress.
        RaiseEvent Event_ProgressBarAdd()
    End Sub


    ''' <summary>
    ''' Returns True only when the whole form rectangle fits inside a single screen's working area;
    ''' a form that straddles two monitors or sits partly off-screen gives False.
    ''' </summary>
    Public Function fnc_EstoyEnPantalla(Formu As Form) As Boolean
        For Each s As Screen In Screen.AllScreens
            Dim s2 As New Rectangle(Formu.Left + 100, Formu.Top, 100, 30)
            s2 = Formu.Bounds
            If s.WorkingArea.Contains(s2) Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function fnc_ImagenesPanel(Indice As Integer) As Image
        Dim iNum As Integer = Indice


        Return Nothing
    End Function

#Region "Clases de controles"

#Region "Email"
    ''' <summary>
    ''' Pairs a label with an e-mail text box. The constructor subscribes to the box's TextChanged
    ''' and the label's Click, then runs prc_ControlCambio once so the pair reflects the text
    ''' present at creation. The subscriptions hold this instance, so it lives as long as the
    ''' controls do, and building a second instance for the same pair adds a second set of handlers.
    ''' </summary>
    Public Class Clase_ControlTxtEMAIL
        Private V_lblControl As Label
        Private V_txtControl As alnoMex.txtTEX

        Public Sub New(lblControl As Label, txtControl As alnoMex.txtTEX)
            V_lblControl = lblControl
            V_txtControl = txtControl
            AddHandler txtControl.TextChanged, AddressOf prc_ControlEmail_TextChanged


            AddHandler lblControl.Click, AddressOf prc_ControlEmail_Click

            Call prc_ControlCambio(V_txtControl)
        End Sub

        Private Sub prc_ControlEmail_TextChanged(sender As Object, e As EventArgs)
            ' The sender is cast back to txtTEX; this handler is attached only to V_txtControl.
            Call prc_ControlCambio(CType(sender, alnoMex.txtTEX))
        End Sub
        Private Sub prc_ControlCambio(txt As alnoMex.txtTEX)
            If txt.Name <> "" Then
                With V_lblControl

                End With
            End If
        End Sub

        Private Sub prc_ControlEmail_Click(sender As Object, e As EventArgs)

        End Sub
    End Class
#End Region

#Region "Web"
    ''' <summary>
    ''' Wired the same way as Clase_ControlTxtEMAIL, for a web address box: TextChanged and label
    ''' Click handlers plus one initial prc_ControlCambio call.
    ''' </summary>
    Public Class Clase_ControlTxtWEB
        Private V_lblControl As Label
        Private V_txtControl As alnoMex.txtTEX

        Public Sub New(lblControl As Label, txtControl As alnoMex.txtTEX)
            V_lblControl = lblControl
            V_txtControl = txtControl
            AddHandler txtControl.TextChanged, AddressOf prc_ControlWeb_TextChanged


            AddHandler lblControl.Click, AddressOf prc_ControlWeb_Click

            Call prc_ControlCambio(V_txtControl)
        End Sub

        Private Sub prc_ControlWeb_TextChanged(sender As Object, e As EventArgs)
            Call prc_ControlCambio(CType(sender, alnoMex.txtTEX))
        End Sub

        Private Sub prc_ControlCambio(txt As alnoMex.txtTEX)

        End Sub

        Private Sub prc_ControlWeb_Click(sender As Object, e As EventArgs)


        End Sub

    End Class
#End Region


#End Region


End Module
