' Builds the ribbon control's tabs, groups, buttons and menus from an ordered list of menu
' options, then applies the shared colour scheme. The main loop keeps one "current" container of
' each kind (tab, group, split button, menu, nested menu, toggle group), so each option attaches
' to the latest container of the kind its type asks for. An option with a known parent first
' reloads that container from F_ID. The steps run in a fixed order: the option list and the icon
' archive are loaded, then controls are created, styled and indexed, and only then is
' CargaFinalizada set. Each stage's ticks are stored in TimPruebasSuma.
Imports C1.Win.C1Ribbon

Partial Public Class cl_Ribbon

#Region "Propiedades"

#End Region


#Region "Métodos Públicos"

    ''' <summary>
    ''' Builds the whole ribbon in one pass. ColorText is a "R;G;B" string that colours the search
    ''' box text, used only when OpcionRibbon is empty. MostrarID is copied to the shared field of
    ''' the same name.
    ''' </summary>
    Private Sub prc_InicializaRibbon(RibbonAsociado As C1Ribbon, _
                               Optional ByVal Programa As String = "", _
                               Optional ByVal OpcionRibbon As String = "", _
                               Optional ByVal ColorText As String = "0;116;200", _
                               Optional ByVal MostrarID As Boolean = False)

        If ArchivoLOG <> "" Then TextoLOG("Iniciando Ribbon")
        prc_InicializaGDI()
        ' The class qualifier is needed because the parameter hides the shared field; without it
        ' the parameter would be assigned to itself.
        cl_Ribbon.MostrarID = MostrarID

        Dim MiRibbonTabContextual As New RibbonContextualTabGroup()
        Dim MiTabPestaña As New RibbonTab()
        Dim MiRibbonGroup As New RibbonGroup()
        Dim MiSplitButton As New RibbonSplitButton()
        Dim MiSplitButtonAux As New RibbonSplitButton()
        Dim MiRibbonMenu As New RibbonMenu()
        Dim MiRibbonMenuAux As New RibbonMenu()
        Dim MiToggleGroup As RibbonToggleGroup = Nothing
        Dim MiToggleGroupAux As RibbonToggleGroup = Nothing

        Dim ColeccionAux As New Microsoft.VisualBasic.Collection
        Dim Opc As OpcionesMenu
        Dim Opc_Padre As OpcionesMenu
        Dim NombreControlPadre As String = ""

        Me.m_OpcionRibbon = OpcionRibbon

        ' Stopped while the ribbon is being built, with its interval reset to 300 ms.
        Temporizador.Enabled = False
        Temporizador.Interval = 300

        '== Crear Ribbon (análisis de tiempos) =======================================
        TimPruebas(0).Reset() : TimPruebas(0).Start()
        ' MiRibbon must be set before the loop and before styling, since both work on it.
        MiRibbon = fnc_AsignarRibbon(RibbonAsociado)
        TimPruebasSuma(0) = TimPruebas(0).ElapsedTicks : TimPruebas(0).Stop()
        '=============================================================================

        If Ibmp Is Nothing Then Ibmp = New Bitmap(500, 500)
        ' Created only when missing, so later calls reuse the same 500x500 bitmap and its
        ' Graphics.
        If GraficoFuentes Is Nothing Then GraficoFuentes = Graphics.FromImage(Ibmp)

        ' Starts as tSplitBoton, so a tBotonEnPopUp that comes before any container goes into
        ' MiSplitButton.
        Dim Opc_Padre_Tipo As OpcionesMenu.TipoControl = OpcionesMenu.TipoControl.tSplitBoton

        '== Crear lista de imágenes (análisis de tiempos) ============================
        TimPruebas(1).Reset() : TimPruebas(1).Start()
        If ArchivoLOG <> "" Then TextoLOG("Leyendo menú")

        ' Keyed by the option ID as a string, like F_ID, where the parent lookup below looks;
        ' enumeration follows insertion order.
        F_IDAux = CrearOpcionesMenu.fnc_OpcionesMenu(Programa, OpcionRibbon)
        If ArchivoLOG <> "" Then TextoLOG("Abriendo archivo de imágenes")
        ' Opened before the option loop, which creates all the controls.
        prc_AbrirZIP(Paths.AppPath & "\Iconos\IconosRibbon.zip")
        TimPruebasSuma(1) = TimPruebas(1).ElapsedTicks : TimPruebas(1).Stop()
        '=============================================================================


        '== Crear opciones (análisis de tiempos) =====================================
        TimPruebas(2).Reset() : TimPruebas(2).Start()
        If ArchivoLOG <> "" Then TextoLOG("Creando opciones")
        For Each Opc In F_IDAux

            ' Counts every option read, whatever its type.
            Contador += 1

            ' Only options with a parent change the current containers here. If the parent is not
            ' in F_ID, the containers left by earlier options stay in use.
            If Opc.IDPadre <> 0 Then
                If F_ID.Contains(Opc.IDPadre.ToString) Then
                    Opc_Padre = F_ID.Item(Opc.IDPadre.ToString)
                    ' Numeric names get an "s" prefix, matching how the control is looked up: a
                    ' parent named "12" is found as "s12".
                    If IsNumeric(Opc_Padre.Nombre) Then
                        NombreControlPadre = "s" & Opc_Padre.Nombre
                    Else
                        NombreControlPadre = Opc_Padre.Nombre
                    End If
                    Select Case Opc_Padre.Tipo
                        Case OpcionesMenu.TipoControl.tPopUpEnGrupo
                            ' A group-level menu is found by name inside the current group only,
                            ' so its parent must belong to MiRibbonGroup.
                            MiRibbonMenu = DirectCast(MiRibbonGroup.Items.Item(NombreControlPadre), RibbonMenu)
                            Opc_Padre_Tipo = OpcionesMenu.TipoControl.tPopUpEnGrupo

                        Case OpcionesMenu.TipoControl.tSplitBoton
                            MiSplitButton = DirectCast(Opc_Padre.Objeto, RibbonSplitButton)
                            Opc_Padre_Tipo = OpcionesMenu.TipoControl.tSplitBoton

                        Case OpcionesMenu.TipoControl.tPopUpEnSplit
                            MiRibbonMenu = DirectCast(Opc_Padre.Objeto, RibbonMenu)
                            Opc_Padre_Tipo = OpcionesMenu.TipoControl.tPopUpEnSplit

                        Case OpcionesMenu.TipoControl.tPopUpEnPopUp
                            MiRibbonMenuAux = DirectCast(Opc_Padre.Objeto, RibbonMenu)
                            Opc_Padre_Tipo = OpcionesMenu.TipoControl.tPopUpEnPopUp
                    End Select

                End If
            End If

            ' Any option that is not a toggle button ends the current toggle group. A later toggle
            ' button then goes straight into the group instead of an earlier toggle group.
            If Opc.Tipo <> OpcionesMenu.TipoControl.tToggleButton Then MiToggleGroup = Nothing
            If Opc.Tipo <> OpcionesMenu.TipoControl.tToggleButtonEnPopUp Then MiToggleGroupAux = Nothing

            ' Creates the control for this option and, for container types, makes it the current
            ' container of its kind for the options that follow.
            Select Case Opc.Tipo
                Case OpcionesMenu.TipoControl.tTab
                    MiTabPestaña = fnc_CreaTab(Opc.Nombre, Nothing)

                Case OpcionesMenu.TipoControl.tTabContext

                    MiRibbonTabContextual = fnc_CreaTabContextual(Opc.Nombre)
                    ' A contextual tab is built as a contextual group holding a normal tab of the
                    ' same name.
                    MiTabPestaña = fnc_CreaTab(Opc.Nombre, MiRibbonTabContextual)

                Case OpcionesMenu.TipoControl.tGroup
                    MiRibbonGroup = fnc_CreaGrupo(MiTabPestaña, Opc.Nombre)

                Case OpcionesMenu.TipoControl.tConfiguracionGrupo
                    prc_CreaGrupoBotonCFG(MiRibbonGroup, Opc.Nombre)

                Case OpcionesMenu.TipoControl.tBoton
                    ' Each item option adds its own separator first when Separador is set.
                    If Opc.Separador Then prc_CreaSeparador(MiRibbonGroup)
                    fnc_CreaBoton(MiRibbonGroup, Opc.Nombre)

                Case OpcionesMenu.TipoControl.tCombo
                    If Opc.Separador Then prc_CreaSeparador(MiRibbonGroup)
                    fnc_CreaCombo(MiRibbonGroup, Opc.Nombre)

                Case OpcionesMenu.TipoControl.tEditBox
                    If Opc.Separador Then prc_CreaSeparador(MiRibbonGroup)
                    fnc_CreaEditBox(MiRibbonGroup, Opc.Nombre)

                Case OpcionesMenu.TipoControl.tNumBox
                    If Opc.Separador Then prc_CreaSeparador(MiRibbonGroup)
                    fnc_CreaNumBox(MiRibbonGroup, Opc.Nombre)

                Case OpcionesMenu.TipoControl.tColorPicker
                    If Opc.Separador Then prc_CreaSeparador(MiRibbonGroup)
                    fnc_CreaColorPicker(MiRibbonGroup, Opc.Nombre)

                Case OpcionesMenu.TipoControl.tConsulta
                    If Opc.Separador Then prc_CreaSeparador(MiRibbonGroup)
                    fnc_CreaTipoConsulta(MiRibbonGroup, Opc.Nombre)

                Case OpcionesMenu.TipoControl.tPopUpEnGrupo
                    If Opc.Separador Then prc_CreaSeparador(MiRibbonGroup)
                    MiRibbonMenu = fnc_CreaPopUpBoton(MiRibbonGroup, Opc.Nombre)
                    Opc_Padre_Tipo = OpcionesMenu.TipoControl.tPopUpEnGrupo

                Case OpcionesMenu.TipoControl.tSplitBoton
                    If Opc.Separador Then prc_CreaSeparador(MiRibbonGroup)
                    MiSplitButton = fnc_CreaSplitBoton(MiRibbonGroup, Opc.Nombre)
                    ' With RepetirEnSplit set, the split button's own option is also added as the
                    ' first entry of its drop-down.
                    If Opc.RepetirEnSplit Then fnc_CreaBoton(MiSplitButton, Opc.Nombre)
                    Opc_Padre_Tipo = OpcionesMenu.TipoControl.tSplitBoton

                Case OpcionesMenu.TipoControl.tPopUpEnSplit
                    If Opc.Separador Then prc_CreaSeparador(MiSplitButton)
                    MiRibbonMenu = fnc_CreaPopUpBoton(MiSplitButton, Opc.Nombre)
                    Opc_Padre_Tipo = OpcionesMenu.TipoControl.tPopUpEnSplit

                Case OpcionesMenu.TipoControl.tPopUpEnPopUp
                    If Opc.Separador Then prc_CreaSeparador(MiRibbonMenu)
                    MiRibbonMenuAux = fnc_CreaPopUpBoton(MiRibbonMenu, Opc.Nombre)
                    Opc_Padre_Tipo = OpcionesMenu.TipoControl.tPopUpEnPopUp

                Case OpcionesMenu.TipoControl.tSplitEnSplit
                    If Opc.Separador Then prc_CreaSeparador(MiSplitButton)
                    MiSplitButtonAux = fnc_CreaSplitBoton(MiSplitButton, Opc.Nombre)
                    Opc_Padre_Tipo = OpcionesMenu.TipoControl.tSplitEnSplit

                Case OpcionesMenu.TipoControl.tBotonEnPopUp
                    ' Goes to the nested split button only if the last container was a
                    ' split-in-split and this option has a parent. Otherwise the button falls back
                    ' to the outer split button or the current menu.
                    If Opc_Padre_Tipo = OpcionesMenu.TipoControl.tSplitEnSplit And Opc.IDPadre <> 0 Then
                        If Opc.Separador Then prc_CreaSeparador(MiSplitButtonAux)
                        fnc_CreaBoton(MiSplitButtonAux, Opc.Nombre)

                    Else
                        ' VB's And binds tighter than Or, so this reads tSplitBoton Or
                        ' (tSplitEnSplit And IDPadre = 0).
                        If Opc_Padre_Tipo = OpcionesMenu.TipoControl.tSplitBoton Or
                           Opc_Padre_Tipo = OpcionesMenu.TipoControl.tSplitEnSplit And Opc.IDPadre = 0 Then

                            ' Resetting to tSplitBoton keeps the next parentless buttons in the
                            ' outer split button once a nested split has ended.
                            Opc_Padre_Tipo = OpcionesMenu.TipoControl.tSplitBoton

                            If Opc.Separador Then prc_CreaSeparador(MiSplitButton)
                            fnc_CreaBoton(MiSplitButton, Opc.Nombre)

                        ElseIf Opc_Padre_Tipo = OpcionesMenu.TipoControl.tPopUpEnPopUp Then
                            If Opc.Separador Then prc_CreaSeparador(MiRibbonMenuAux)
                            fnc_CreaBoton(MiRibbonMenuAux, Opc.Nombre)

                        Else
                            If Opc.Separador Then prc_CreaSeparador(MiRibbonMenu)
                            fnc_CreaBoton(MiRibbonMenu, Opc.Nombre)

                        End If

                    End If

                Case OpcionesMenu.TipoControl.tToggleGroup
                    ' Starts a toggle group that the following tToggleButton options fill until
                    ' another type appears.
                    MiToggleGroup = fnc_CreaToggleGroup(MiRibbonGroup, Opc.Nombre)

                Case OpcionesMenu.TipoControl.tToggleButton
                    If MiToggleGroup IsNot Nothing Then
                        fnc_CreaToggleBoton(MiToggleGroup, Opc.Nombre, Opc.Presionado)
                    Else
                        fnc_CreaToggleBoton(MiRibbonGroup, Opc.Nombre, Opc.Presionado)
                    End If

                Case OpcionesMenu.TipoControl.tToggleGroupEnPopUp

                    ' A toggle group in a drop-down goes under the split button when the last
                    ' container was a split button, and under the current menu otherwise. If that
                    ' container is Nothing, none is created.
                    If Opc_Padre_Tipo = OpcionesMenu.TipoControl.tSplitBoton Then
                        If MiSplitButton IsNot Nothing Then
                            MiToggleGroupAux = fnc_CreaToggleGroup(MiSplitButton, Opc.Nombre)
                        End If
                    Else
                        If MiRibbonMenu IsNot Nothing Then
                            MiToggleGroupAux = fnc_CreaToggleGroup(MiRibbonMenu, Opc.Nombre)
                        End If
                    End If


                Case OpcionesMenu.TipoControl.tToggleButtonEnPopUp

                    ' If no drop-down toggle group is open, the button is placed by the same
                    ' parent-type rules as tBotonEnPopUp.
                    If MiToggleGroupAux IsNot Nothing Then
                        fnc_CreaToggleBoton(MiToggleGroupAux, Opc.Nombre, Opc.Presionado)
                    Else
                        If Opc_Padre_Tipo = OpcionesMenu.TipoControl.tSplitBoton Or
                           Opc_Padre_Tipo = OpcionesMenu.TipoControl.tSplitEnSplit And Opc.IDPadre = 0 Then

                            Opc_Padre_Tipo = OpcionesMenu.TipoControl.tSplitBoton

                            If Opc.Separador Then prc_CreaSeparador(MiSplitButton)
                            fnc_CreaToggleBoton(MiSplitButton, Opc.Nombre, Opc.Presionado)


                        ElseIf Opc_Padre_Tipo = OpcionesMenu.TipoControl.tPopUpEnPopUp Then
                            If Opc.Separador Then prc_CreaSeparador(MiRibbonMenuAux)
                            fnc_CreaToggleBoton(MiRibbonMenuAux, Opc.Nombre, Opc.Presionado)

                        Else
                            ' In this fallback, Separador is not checked.
                            fnc_CreaToggleBoton(MiRibbonMenu, Opc.Nombre, Opc.Presionado)

                        End If


                    End If

            End Select

        Next
        If ArchivoLOG <> "" Then TextoLOG("Fin crear opciones")
        TimPruebasSuma(2) = TimPruebas(2).ElapsedTicks : TimPruebas(2).Stop()
        '=============================================================================

        '== Aspecto visual (análisis de tiempo) ======================================
        TimPruebas(3).Reset() : TimPruebas(3).Start()
        Try
            ' Only the main ribbon, with an empty OpcionRibbon, gets the search box. The default
            ' "0;116;200" gives Color.FromArgb(0, 116, 200). Fewer than three parts or a
            ' non-numeric part throws, and the rest of this block is skipped.
            If OpcionRibbon = "" Then
                Dim Colores() As String = ColorText.Split(";"c)
                Dim ColorTextoEscritura As Color = Color.FromArgb(CInt(Colores(0)), CInt(Colores(1)), CInt(Colores(2)))
                Dim MiClaseRibbonTextBusqueda As New Clase_RibbonTextBusqueda(Me, ColorTextoEscritura)
                MiRibbon.ConfigToolBar.Items.Add(MiClaseRibbonTextBusqueda)
            End If

            ' Styling runs after all controls exist.
            prc_AspectoVisualRibbon()
            TimPruebasSuma(3) = TimPruebas(3).ElapsedTicks : TimPruebas(3).Stop()
            '=============================================================================

            '== fnc_OpcionesMenuALista (análisis de tiempo) ==============================
            TimPruebas(4).Reset() : TimPruebas(4).Start()
            ' ListaID is built from F_ID after the loop.
            ListaID = CrearOpcionesMenu.fnc_OpcionesMenuALista(F_ID)

            ' Applies the Suite tab visibility once the ribbon is complete.
            prc_TabsVisibles(TabsVisibles.Suite)
            ' Reached only if every earlier step in the Try succeeded, so a failure above leaves
            ' CargaFinalizada unchanged.
            CargaFinalizada = True
            TimPruebasSuma(4) = TimPruebas(4).ElapsedTicks : TimPruebas(4).Stop()
            '=============================================================================

        Catch ex As Exception

        End Try
        ' Logged even when the Try block stopped early.
        If ArchivoLOG <> "" Then TextoLOG("Fin creación ribbon")

    End Sub

#End Region


#Region "Métodos Privados"

    ''' <summary>
    ''' Replaces the ribbon's default brushes and colours. Hover, pressed and toggled backgrounds
    ''' use the shared Brocha* brushes, and their texts use greys of 162 and 125. The tab, group and
    ''' menu backgrounds come from ColorBaseRibbon and ColorLightRibbon.
    ''' </summary>
    Private Sub prc_AspectoVisualRibbon()

        MiRibbon.RibbonStyle.BrushSet.SetBrush(StyleBrush.MouseOverBackground, BrochaHot)
        MiRibbon.RibbonStyle.BrushSet.SetBrush(StyleBrush.PressedBackground, BrochaPressed)
        MiRibbon.RibbonStyle.BrushSet.SetBrush(StyleBrush.ToggledBackground, BrochaToggled)

        MiRibbon.RibbonStyle.BrushSet.SetBrush(StyleBrush.DropDownMouseOverItemBackground, BrochaDropDownHotItem)
        MiRibbon.RibbonStyle.BrushSet.SetBrush(StyleBrush.DropDownPressedItemBackground, BrochaDropDownPressedItem)


        ' The toggled, pressed and hover text colours are set together so a button keeps the same
        ' grey through each state.
        MiRibbon.RibbonStyle.ColorSet(StyleColor.ToggledText) = Color.FromArgb(162, 162, 162)
        MiRibbon.RibbonStyle.ColorSet(StyleColor.ToggledToPressedText) = Color.FromArgb(162, 162, 162)
        MiRibbon.RibbonStyle.ColorSet(StyleColor.MouseOverText) = Color.FromArgb(162, 162, 162)
        MiRibbon.RibbonStyle.ColorSet(StyleColor.SelectedText) = Color.FromArgb(125, 125, 125)
        MiRibbon.RibbonStyle.ColorSet(StyleColor.PressedText) = Color.FromArgb(125, 125, 125)
        MiRibbon.RibbonStyle.ColorSet(StyleColor.ItemTopOuterBorder) = Color.FromArgb(162, 162, 162)
        MiRibbon.RibbonStyle.ColorSet(StyleColor.ItemSeparator) = Color.FromArgb(162, 162, 162)
        MiRibbon.RibbonStyle.ColorSet(StyleColor.DropDownArrow) = Color.FromArgb(125, 125, 125)
        MiRibbon.RibbonStyle.ColorSet(StyleColor.DropDownArrowShadow) = Color.FromArgb(188, 188, 188)
        ' The disabled arrow is set to 57,60,65 with a black shadow, set apart from the enabled
        ' greys above.
        MiRibbon.RibbonStyle.ColorSet(StyleColor.DropDownArrowDisabled) = Color.FromArgb(57, 60, 65)
        MiRibbon.RibbonStyle.ColorSet(StyleColor.DropDownArrowShadowDisabled) = Color.Black

        ' CheckBox
        MiRibbon.RibbonStyle.BrushSet.SetBrush(StyleBrush.DropDownCheckBackground, BrochaMenuCheckBox)
        MiRibbon.RibbonStyle.ColorSet(StyleColor.MenuItemCheckBoxDarkBorder) = Color.Black


        ' Read into locals once; ColorSuave is assigned but not used below.
        Dim ColorFuerte As Color = ColorBaseRibbon
        Dim ColorFondoForm As Color = ColorLightRibbon
        Dim ColorSuave As Color = ColorHotRibbon

        MiRibbon.RibbonStyle.ColorSet(StyleColor.DarkBorder) = ColorFuerte
        MiRibbon.RibbonStyle.ColorSet(StyleColor.SelectedBorder) = ColorFuerte

        ' Tab captions are black in both the active and inactive states, while item and
        ' toggle-group texts are white over the base colour.
        MiRibbon.RibbonStyle.ColorSet(StyleColor.ActiveText) = Color.Black
        MiRibbon.RibbonStyle.ColorSet(StyleColor.InactiveText) = Color.Black
        MiRibbon.RibbonStyle.ColorSet(StyleColor.ToggleGroupText) = Color.White
        MiRibbon.RibbonStyle.ColorSet(StyleColor.ItemText) = Color.White

        ' BrochaApp and BrochaForm are shared, so a new brush here changes what every instance
        ' paints with. An existing brush is recoloured in place so repeated calls do not pile up
        ' GDI handles.
        If BrochaApp IsNot Nothing Then
            BrochaApp.Color = ColorFuerte
        Else
            BrochaApp = New SolidBrush(ColorFuerte)
        End If

        If BrochaForm IsNot Nothing Then
            BrochaForm.Color = ColorFondoForm
        Else
            BrochaForm = New SolidBrush(ColorFondoForm)
        End If

        ' The application menu pane, the groups and the tabs all share the base-colour brush.
        MiRibbon.RibbonStyle.BrushSet.SetBrush(StyleBrush.ApplicationMenuMainPaneBackground, BrochaApp)
        MiRibbon.RibbonStyle.BrushSet.SetBrush(StyleBrush.GroupBackground, BrochaApp)
        MiRibbon.RibbonStyle.BrushSet.SetBrush(StyleBrush.TabBackground, BrochaApp)

        ' The application menu and the content area share the lighter background brush.
        MiRibbon.RibbonStyle.BrushSet.SetBrush(StyleBrush.ApplicationMenuBackground, BrochaForm)
        MiRibbon.RibbonStyle.BrushSet.SetBrush(StyleBrush.ContentBackground, BrochaForm)

    End Sub
#End Region

End Class
