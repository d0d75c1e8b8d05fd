' Builds and removes ribbon controls at run time and handles their drop-down, drawing, selection
' and click events. Each dynamic button or toggle is described by an OpcionesMenu that is added to
' F_IDAux under its Nombre and to ListaID, with the created control stored in its Objeto. Tabs
' read their option from F_IDAux and register it in F_ID under the same key. The key is stored in
' each tab's Tag, and the select and click handlers take the first ListaID option whose Nombre
' matches the sender's Tag. The drop-down handlers compute the shared AnchoSplit width, which the
' measure handler then applies to every popup item.
Imports C1.Win.C1Ribbon

Partial Public Class cl_Ribbon
    Implements IDisposable

    ''OJO

    ''Todas estas collecciones con objetos Clave + Nombre_ID (ej. CONS_TABPR)
    'Todos los nombres que no tengan numeros por delante.
    '#Caso contrario le ponemos un "s" delante del nombre, y a la Key le quitamos el "m"

    Public Function fnc_NuevoBotonDinamicoEnMenu(ObjetoPadre As RibbonMenu, OpcionMenu As OpcionesMenu) As RibbonButton
        Dim BotonBase As RibbonButton = Nothing

        ' The option is registered before the parent is checked. If the parent is Nothing, the
        ' option still ends up in F_IDAux and ListaID, and both Objeto and the return value are
        ' Nothing.
        F_IDAux.Add(OpcionMenu, OpcionMenu.Nombre)
        If TypeOf ObjetoPadre Is RibbonMenu Then
            If OpcionMenu.Separador = True Then
                prc_CreaSeparador(ObjetoPadre)
            End If
            BotonBase = fnc_CreaBoton(ObjetoPadre, OpcionMenu.Nombre)
        End If

        OpcionMenu.Objeto = BotonBase
        ListaID.Add(OpcionMenu)

        Return BotonBase
    End Function

    Public Function fnc_NuevoBotonDinamicoEnMenu(ID As Integer, IDPadre As Integer, Nombre As String,
                                                 Descripcion As String,
                                                 ToolTip As String,
                                                 Optional Visible As Boolean = True,
                                                 Optional DescripcionTra() As String = Nothing,
                                                 Optional ToolTipTra() As String = Nothing) As RibbonButton
        ' Builds a plain popup-button option (tBotonEnPopUp, not pressed, no icon, text only). The
        ' parent is found by IDPadre through Control(...).Objeto and handed on where a RibbonMenu
        ' is expected.
        Dim Miop As OpcionesMenu = New OpcionesMenu()
        With Miop
            .ID = ID
            .IDPadre = IDPadre
            .Nombre = Nombre
            .Tipo = OpcionesMenu.TipoControl.tBotonEnPopUp
            .ToolTip = ToolTip
            .Descripcion = Descripcion
            .Presionado = False
            .Icono = ""
            .TamaIco = 0
            .SoloIcono = False
            .Visible = Visible
        End With
        Return fnc_NuevoBotonDinamicoEnMenu(Control(Miop.IDPadre).Objeto, Miop)
    End Function

    Public Function fnc_NuevoBotonDinamicoToggleGroup(ObjetoPadre As RibbonToggleGroup, OpcionMenu As OpcionesMenu) As RibbonToggleButton
        Dim BotonBase As RibbonToggleButton = Nothing

        ' Registration follows the same order as the menu variant, and Presionado is passed on to
        ' fnc_CreaToggleBoton.
        F_IDAux.Add(OpcionMenu, OpcionMenu.Nombre)
        If TypeOf ObjetoPadre Is RibbonToggleGroup Then
            BotonBase = fnc_CreaToggleBoton(ObjetoPadre, OpcionMenu.Nombre, OpcionMenu.Presionado)
        End If

        OpcionMenu.Objeto = BotonBase
        ListaID.Add(OpcionMenu)

        Return BotonBase
    End Function

    Public Function fnc_NuevoBotonDinamicoToggleGroupEnPopUp(
                     ID As Integer, IDPadre As Integer, Nombre As String,
                     Descripcion As String,
                     Optional Presionado As Boolean = False,
                     Optional Visible As Boolean = True) As RibbonToggleButton
        Dim Miop As OpcionesMenu = New OpcionesMenu()

        With Miop
            .ID = ID
            .IDPadre = IDPadre
            .Nombre = Nombre
            .Tipo = OpcionesMenu.TipoControl.tToggleButtonEnPopUp
            .Descripcion = Descripcion
            .Presionado = Presionado
            .Icono = ""
            .TamaIco = 0
            .SoloIcono = False
            .Visible = Visible
        End With

        Return fnc_NuevoBotonDinamicoToggleGroup(Control(Miop.IDPadre).Objeto, Miop)
    End Function

    Public Function fnc_EliminarBotonesDinamicoToggleGroup(IDPadre As Integer, ComienzoNombre As String) As Boolean
        Dim ToggleGr As RibbonToggleGroup
        Dim Miop As OpcionesMenu = MiOpcion(IDPadre)

        ' Returns True whenever IDPadre's Objeto is a toggle group, even if no option matched the
        ' prefix. Returns False only when it is not a RibbonToggleGroup.
        If TypeOf Miop.Objeto Is RibbonToggleGroup Then
            ' ToArray takes a snapshot so ListaID can be changed inside the loop. The prefix is
            ' matched against the options of this group only, and an empty prefix matches all of
            ' them.
            Dim Lista() = ListaID.FindAll(Function(o) o.IDPadre = IDPadre AndAlso o.Nombre.StartsWith(ComienzoNombre)).ToArray
            If Lista.Length > 0 Then
                ToggleGr = Miop.Objeto
                For Each opMenu In Lista
                    F_IDAux.Remove(opMenu.Nombre)
                    ListaID.Remove(opMenu)
                    ToggleGr.Items.Remove(opMenu.Objeto)
                Next
            End If
            Return True
        End If

        Return False
    End Function

    Public Function fnc_EliminarBotonesDinamicoToggleGroup(IDPadre As Integer) As Boolean
        Dim ToggleGr As RibbonToggleGroup
        Dim Miop As OpcionesMenu = MiOpcion(IDPadre)

        If TypeOf Miop.Objeto Is RibbonToggleGroup Then
            ToggleGr = Miop.Objeto
            ' Options are found by each item's Name, not by IDPadre. Items is cleared only after
            ' the loop, so the indexes stay valid while it reads them.
            For I = 0 To ToggleGr.Items.Count - 1
                F_IDAux.Remove(ToggleGr.Items.Item(I).Name)
                ListaID.Remove(MiOpcion(ToggleGr.Items.Item(I).Name))
            Next
            ToggleGr.Items.Clear()
            Return True
        End If

        Return False
    End Function

    Private Function fnc_CreaTabContextual(Clave As String) As RibbonContextualTabGroup
        Dim Miop As OpcionesMenu
        Dim Tab As New RibbonContextualTabGroup()

        ' Clave must already be a key of F_IDAux. The option found there supplies the color, name,
        ' text and visibility.
        Miop = F_IDAux(Clave)
        With Tab
            .Color = Miop.Color
            If IsNumeric(Miop.Nombre) = True Then
                ' A numeric name gets the prefix, so Nombre "120" gives the control name "s120".
                .Name = "s" & Miop.Nombre
            Else
                .Name = Miop.Nombre
            End If
            ' With MostrarID on, Descripcion "Ventas" and ID 12 give "Ventas (12)"; with it off,
            ' the text is the description only.
            .Text = Miop.Descripcion & IIf(MostrarID = True, " (" & Miop.ID.ToString & ")", "")
            .Font = New System.Drawing.Font("Segoe UI", 11)
            .Visible = Miop.Visible
        End With
        ' Tag keeps Clave so that handlers can find the option again by matching its Nombre
        ' against this Tag.
        Tab.Tag = Clave

        ' Objeto receives the result of fnc_Clonar(Tab), while Tab itself is added to the ribbon
        ' and returned. F_ID is only added to when Clave is absent, so a repeated call with the
        ' same key does not add it again.
        Miop.Objeto = fnc_Clonar(Tab)
        If F_ID.Contains(Clave) = False Then F_ID.Add(Miop, Clave)

        MiRibbon.ContextualTabGroups.Add(Tab)
        Return Tab
    End Function

    Private Function fnc_CreaTab(Clave As String, Optional TabContextual As RibbonContextualTabGroup = Nothing) As RibbonTab
        Dim Miop As OpcionesMenu
        Dim Tab As New RibbonTab()

        Miop = F_IDAux(Clave)
        With Tab
            If IsNumeric(Miop.Nombre) = True Then
                .Name = "s" & Miop.Nombre
            Else
                .Name = Miop.Nombre
            End If
            .Text = Miop.Descripcion & IIf(MostrarID = True, " (" & Miop.ID.ToString & ")", "")
            .Font = New System.Drawing.Font("Segoe UI", 11)
            .Visible = Miop.Visible
        End With

        ' With no contextual group, the tab goes on the main ribbon; otherwise it goes inside that
        ' group.
        If TabContextual Is Nothing Then
            MiRibbon.Tabs.Add(Tab)
        Else
            TabContextual.Tabs.Add(Tab)
        End If

        Tab.Tag = Clave

        Miop.Objeto = fnc_Clonar(Tab)
        If F_ID.Contains(Clave) = False Then F_ID.Add(Miop, Clave)

        ' Selecting this tab lets prc_TabSeleccionada record its key in UltimoTabVisible.
        AddHandler Tab.Select, AddressOf prc_TabSeleccionada

        Return Tab
    End Function

    Public Function fnc_ToolTip(Descripcion As String, ToolTip As String) As String

        ' An empty ToolTip gives an empty string instead of the template. Otherwise every [NAME]
        ' is replaced first, so a Descripcion that itself contains [TOOLTIP] is also filled in by
        ' the second Replace.
        If ToolTip = "" Then Return ""

        Return Replace(Replace(ToolTipBase, "[NAME]", Descripcion), "[TOOLTIP]", ToolTip)

    End Function

    ''' <summary>
    ''' When a split button drops down, each button's text width plus TextoAnchoExtra is measured.
    ''' When shortcuts are shown and the button has one, the shortcut width plus 10 px is added. The
    ''' largest total becomes AnchoSplit, capped at TextoAnchoMax, and items that are not buttons
    ''' count as empty text. For example, text 90, extra 20 and shortcut 40 give 90 + 20 + 50 = 160.
    ''' </summary>
    Private Sub prc_DropDownSplit(sender As Object, e As EventArgs)

        Dim mySplit As RibbonSplitButton = sender

        Dim A As String
        Dim B As String
        Dim C As String
        Dim Tam As Integer = 0
        AnchoSplit = 0

        For I = 0 To CType(mySplit, RibbonDropDownBase).Items.Count - 1
            If TypeOf CType(mySplit, RibbonDropDownBase).Items(I) Is RibbonButton Then
                A = CType(CType(mySplit, RibbonDropDownBase).Items(I), RibbonButton).Text
                B = fnc_DescripcionParaSplit(CType(CType(mySplit, RibbonDropDownBase).Items(I), RibbonButton))
                C = CType(CType(mySplit, RibbonDropDownBase).Items(I), RibbonButton).ShortcutKeyDisplayString
            Else
                A = ""
                B = ""
                C = ""
            End If

            If MostrarShortCut = True And C <> "" Then
                Tam = GraficoFuentes.MeasureString(C, FuenteRibbon).Width + 10
            End If

            If GraficoFuentes.MeasureString(A, FuenteRibbon).Width + TextoAnchoExtra + Tam > AnchoSplit Then
                AnchoSplit = GraficoFuentes.MeasureString(A, FuenteRibbon).Width + TextoAnchoExtra + Tam
            End If
        Next

        If AnchoSplit > TextoAnchoMax Then AnchoSplit = TextoAnchoMax

    End Sub

    ''' <summary>
    ''' Works like prc_DropDownSplit, but with MostrarShortCut on the shortcut is measured for every
    ''' item, even an empty one. So each item reserves at least the extra 10 px.
    ''' </summary>
    Private Sub prc_DropDownMenu(sender As Object, e As EventArgs)

        Dim Menu As RibbonMenu = sender

        Dim A As String
        Dim B As String
        Dim C As String
        Dim Tam As Integer = 0
        AnchoSplit = 0

        For I = 0 To CType(Menu, RibbonDropDownBase).Items.Count - 1
            If TypeOf CType(Menu, RibbonDropDownBase).Items(I) Is RibbonButton Then
                A = CType(CType(Menu, RibbonDropDownBase).Items(I), RibbonButton).Text
                B = fnc_DescripcionParaSplit(CType(CType(Menu, RibbonDropDownBase).Items(I), RibbonButton))
                C = CType(CType(Menu, RibbonDropDownBase).Items(I), RibbonButton).ShortcutKeyDisplayString
            Else
                A = ""
                B = ""
                C = ""
            End If

            If MostrarShortCut = True Then
                Tam = GraficoFuentes.MeasureString(C, FuenteRibbon).Width + 10
            End If

            If GraficoFuentes.MeasureString(A, FuenteRibbon).Width + TextoAnchoExtra + Tam > AnchoSplit Then
                AnchoSplit = GraficoFuentes.MeasureString(A, FuenteRibbon).Width + TextoAnchoExtra + Tam
            End If
        Next

        If AnchoSplit > TextoAnchoMax Then AnchoSplit = TextoAnchoMax
    End Sub

    Private Sub prc_DibujaBotonEnSplit(sender As Object, e As C1.Win.C1Ribbon.DrawItemEventArgs)
        Dim Miop As OpcionesMenu = F_IDAux(CType(sender, RibbonButton).Tag)
        Dim R As Rectangle

        Try

            ' The icon occupies a 16x16 box at x 5, 2 px below the item's top.
            R = New Rectangle(5, e.Bounds.Top + 2, 16, 16)
            e.DrawBackground()

            If Miop.Icono <> "" Then
                ' Icon names without ".png" are drawn through fnc_Icono. PNG names go through
                ' fnc_Imagen, and that image is disposed right after drawing.
                If Not Miop.Icono.Contains(".png") Then
                    Dim Icono As Icon = fnc_Icono(Miop.Icono, 0, Activo(Miop.Nombre), True)
                    If Icono IsNot Nothing Then e.Graphics.DrawIcon(Icono, R)
                Else
                    Dim Icono = fnc_Imagen(Miop.Icono, 0, Activo(Miop.Nombre), True)
                    e.Graphics.DrawImage(Icono, R)
                    Icono.Dispose()
                End If
            End If

            ' The disabled brush is used when the button is not enabled. The text starts at
            ' TextoPosX, on the same baseline as the icon.
            e.Graphics.DrawString(sender.Text, FuenteRibbon, IIf(sender.enabled = False, FuenteBrochaPopupDisabled, FuenteBrochaPopup), New PointF(TextoPosX, e.Bounds.Top + 2))
            If MostrarShortCut And sender.ShortcutKeyDisplayString <> "" Then
                ' The shortcut is right-aligned so that it ends 5 px before the item's right edge.
                e.Graphics.DrawString(sender.ShortcutKeyDisplayString, FuenteRibbon, IIf(sender.enabled = False, FuenteBrochaPopupDisabled, FuenteBrochaPopup), New PointF(e.Bounds.Right - (GraficoFuentes.MeasureString(sender.ShortcutKeyDisplayString, FuenteRibbon).Width + 5), e.Bounds.Top + 2))
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Takes the text that starts 31 characters after the last "&lt;div" in the tooltip and runs up
    ''' to the next "&lt;/parm&gt;". If "&lt;div" is missing, InStrRev gives 0 and the search starts
    ''' at 31. If "&lt;/parm&gt;" is not found, or is found right at the start, B is not positive
    ''' and the button's Description is used instead.
    ''' </summary>
    Private Function fnc_DescripcionParaSplit(sender As Object) As String
        Dim A As String = sender.tooltip

        Dim Pos = InStrRev(A, "<div", -1) + 31
        Dim B = InStr(Pos, A, "</parm>") - Pos

        If B > 0 Then
            A = Mid(A, Pos, B)
        Else
            A = sender.Description
        End If
        Return A.Trim
    End Function

    ''' <summary>
    ''' Collects characters until the next one would push the width plus TextoAnchoExtra past
    ''' TextoAnchoMax, then cuts back to the last space. Without Cortar, Descripcion is shortened to
    ''' what follows that space, so the next call yields the next line. For example, "Abrir fichero
    ''' nuevo" overflowing at the "n" returns "Abrir fichero" and leaves "nuevo". With Cortar, "..."
    ''' is appended. If the whole text fits, it is returned and Descripcion is unchanged.
    ''' </summary>
    Public Function fnc_LineaDescripcion(ByRef Descripcion As String, Cortar As Boolean) As String
        Dim Linea As String = ""
        For Each Caracter In Descripcion
            If GraficoFuentes.MeasureString(Linea & Caracter, FuenteRibbon).Width + TextoAnchoExtra > TextoAnchoMax Then
                'Busco en Linea un espacio. Lo Cuento desde atras, al principio (ahora al final).
                For I = Linea.Length - 1 To 0 Step -1
                    If Linea.Substring(I, 1) = " " Then
                        If Cortar = False Then
                            Descripcion = Descripcion.Substring(I + 1, Descripcion.Length - I - 1)
                        End If
                        'y devuelvo el texto
                        Return Linea.Substring(0, I) & IIf(Cortar = True, "...", "")
                    End If
                Next
            Else
                Linea = Linea & Caracter
            End If
        Next
        Return Linea
    End Function

    ''' <summary>
    ''' Measure handler for the popup items. It gives a fixed 26 px height and a width of the last
    ''' AnchoSplit set by either drop-down handler plus 34 px.
    ''' </summary>
    Private Sub prc_DibujaBotonEnSplit(sender As Object, e As C1.Win.C1Ribbon.MeasureItemEventArgs)
        e.ItemHeight = 26
        e.ItemWidth = AnchoSplit + 34

    End Sub

    Private Sub prc_TabSeleccionada(sender As Object, e As EventArgs)
        Try
            Dim Tab As RibbonTab = CType(sender, RibbonTab)
            ' Only an option of type tTab updates UltimoTabVisible, so selecting a contextual tab
            ' leaves it as it was.
            Dim TabPrincipal As OpcionesMenu = (From opMenu In ListaID Where opMenu.Nombre = Tab.Tag Take 1)(0)
            If TabPrincipal.Tipo = OpcionesMenu.TipoControl.tTab Then
                UltimoTabVisible = CType(Tab, RibbonTab).Tag
            End If
        Catch ex As Exception
            'En el caso de que al Iniciar el procedimiento, este no este cargado, y tambien TabPrincipal funciona. No hagas nada y muevete callado.
        End Try
    End Sub

    ''ClICK
    Public Sub prc_BotonClick(sender As Object, e As EventArgs)
        Dim Obj As Object = New Object
        ' Only buttons, groups and split buttons are handled; any other sender returns without
        ' raising an event.
        If TypeOf (sender) Is RibbonButton Then
            Obj = CType(sender, RibbonButton)
        ElseIf TypeOf (sender) Is RibbonGroup Then
            Obj = CType(sender, RibbonGroup)
        ElseIf TypeOf (sender) Is RibbonSplitButton Then
            Obj = CType(sender, RibbonSplitButton)
        Else
            Exit Sub
        End If

        ' Clicks are ignored while the owning tab is hidden. Obj is late-bound, so .Tab and .Tag
        ' are resolved at run time.
        If Obj.Tab.Visible = False Then Exit Sub

        'Busco el que ha sido pulsado
        Dim Mi_OpMenu As OpcionesMenu = (From opMenu In ListaID Where opMenu.Tipo <> OpcionesMenu.TipoControl.tNinguno And opMenu.Nombre = Obj.Tag Take 1)(0)

        'Solo los RibbonTabContext tienen Tabs con Select
        If Mi_OpMenu.Tipo = OpcionesMenu.TipoControl.tTabContext Then
            ' For a contextual-tab option, the click counts only while the first tab of its Objeto
            ' is selected.
            If Mi_OpMenu.Objeto.Tabs(0).selected = False Then
                Exit Sub
            End If
        End If

        Try
            ' IDs below 10000 go to prc_OpcionSuite and the rest go to prc_OpcionPulsada, so 9999
            ' and 10000 take different routes. Both routes raise Ribbon_Click with the same
            ' option.
            Select Case Mi_OpMenu.ID
                Case Is < 10000
                    prc_OpcionSuite(Mi_OpMenu)
                Case Else
                    prc_OpcionPulsada(Mi_OpMenu)
            End Select
        Catch ex As Exception
        End Try
    End Sub

    Private Sub prc_OpcionSuite(Opcion As OpcionesMenu)
        RaiseEvent Ribbon_Click(Opcion)
    End Sub

    Private Sub prc_OpcionPulsada(Opcion As OpcionesMenu)
        RaiseEvent Ribbon_Click(Opcion)
    End Sub

    ''' <summary>
    ''' Hands the option and the search text unchanged to the Ribbon_Consulta subscribers.
    ''' </summary>
    Private Sub prc_OpcionConsulta(Opcion As OpcionesMenu, TextoBusqueda As String)
        RaiseEvent Ribbon_Consulta(Opcion, TextoBusqueda)
    End Sub

End Class
