' Builds C1Ribbon controls (query edit boxes, buttons, toggle buttons, split buttons, popup menus,
' groups and toggle groups) from OpcionesMenu nodes looked up by key in F_IDAux. Each fnc_Nuevo*
' or single-step builder copies the node's name, text, tooltip, visibility and icons onto a fresh
' control, tags it with the key, wires its event handlers, stores fnc_Clonar of the control in
' Nodo.Objeto and registers the node in F_ID under the key. The fnc_Crea* overloads pair a builder
' with a parent container and add the result to its Items, returning Nothing if anything throws.
' The dynamic entry points put a node into F_IDAux before building, so the key lookups in the
' builders find it, and append the node to ListaID afterwards.
Imports C1.Win.C1Ribbon

Partial Public Class cl_Ribbon
    Implements IDisposable

#Region "TipoConsulta"
    ''' <summary>
    ''' Creates a 200-wide edit box for a query option; pressing Enter in it runs prc_OpcionConsulta
    ''' with the typed text. A numeric Nombre gets an "s" prefix, so "105" becomes the control name
    ''' "s105", while "Buscar" is used unchanged.
    ''' </summary>
    Private Function fnc_NuevoTipoConsulta(ByVal Clave As String) As RibbonEditBox
        Dim NuevoBoton As New RibbonEditBox
        Dim Nodo As OpcionesMenu = F_IDAux(Clave)
        If IsNumeric(Nodo.Nombre) Then
            NuevoBoton.Name = "s" & Nodo.Nombre
        Else
            NuevoBoton.Name = Nodo.Nombre
        End If
        NuevoBoton.Description = Nodo.ToolTip
        NuevoBoton.Visible = Nodo.Visible
        NuevoBoton.TextAreaWidth = 200

        NuevoBoton.Tag = Clave
        ' The key is kept in Tag, and the KeyPress handler finds the node by the control
        ' reference, not by this tag.
        AddHandler NuevoBoton.KeyPress, AddressOf prc_MiTipoConsulta_KeyPress

        Nodo.Objeto = fnc_Clonar(NuevoBoton)
        ' Collection.Add throws on a repeated key, so only the first node registered under a key
        ' stays in F_ID, with its Objeto.
        If Not F_ID.Contains(Clave) Then
            F_ID.Add(Nodo, Clave)
        End If
        Return NuevoBoton
    End Function

    Private Sub prc_MiTipoConsulta_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)
        ' Only Enter (character 13) triggers the query; every other key passes through untouched.
        If e.KeyChar = ChrW(13) Then
            Try
                Dim Boton As Object = New Object
                Boton = CType(sender, RibbonEditBox)
                ' Takes the first ListaID entry whose Objeto is the same reference as the sender;
                ' with no match, indexing the empty result throws and the message box below shows
                ' the error instead of running a query.
                Dim mitem As OpcionesMenu = (From Registro As OpcionesMenu In ListaID Where Registro.Objeto Is Boton).Take(1)(0)
                Call prc_OpcionConsulta(mitem, Boton.Text.ToString)
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
    End Sub
#End Region

#Region "BotonesSimples"
    ''' <summary>
    ''' Appends a plain button to a split button's dropdown and switches it to owner drawing, with
    ''' one handler serving both drawing and measuring. Any exception, including a failed key lookup
    ''' inside fnc_NuevoBoton, yields Nothing, so callers must check the result.
    ''' </summary>
    Private Function fnc_CreaBoton(ByVal Boton As RibbonSplitButton, ByVal Clave As String) As RibbonButton
        Try
            Dim NuevoBoton As RibbonButton = fnc_NuevoBoton(Clave)

            Boton.Items.Add(NuevoBoton)

            NuevoBoton.OwnerDraw = True
            AddHandler NuevoBoton.DrawItem, AddressOf Me.prc_DibujaBotonEnSplit
            AddHandler NuevoBoton.MeasureItem, AddressOf Me.prc_DibujaBotonEnSplit

            Return NuevoBoton

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same as the split-button overload but adds the button to a popup menu's Items.
    ''' </summary>
    Private Function fnc_CreaBoton(ByVal Menu As RibbonMenu, ByVal Clave As String) As RibbonButton
        Try
            Dim NuevoBoton As RibbonButton = fnc_NuevoBoton(Clave)

            Menu.Items.Add(NuevoBoton)

            NuevoBoton.OwnerDraw = True
            AddHandler NuevoBoton.DrawItem, AddressOf Me.prc_DibujaBotonEnSplit
            AddHandler NuevoBoton.MeasureItem, AddressOf Me.prc_DibujaBotonEnSplit

            Return NuevoBoton

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds a toggle button from the node registered under Clave, with Pressed as its starting
    ''' state.
    ''' </summary>
    Private Function fnc_NuevoToggleBoton(ByVal Clave As String, ByVal Pressed As Boolean) As RibbonToggleButton
        Dim NuevoBoton As New RibbonToggleButton
        Dim Nodo As OpcionesMenu = F_IDAux(Clave)

        If IsNumeric(Nodo.Nombre) Then
            NuevoBoton.Name = "s" & Nodo.Nombre
        Else
            NuevoBoton.Name = Nodo.Nombre
        End If
        ' The shortcut text is only displayed when the node has one; an empty ShortCut leaves the
        ' property at its default.
        If Nodo.ShortCut <> "" Then
            NuevoBoton.ShortcutKeyDisplayString = Nodo.ShortCut
        End If
        ' With MostrarID on, the node's ID is appended, so Descripcion "Guardar" with ID 12 shows
        ' as "Guardar (12)".
        NuevoBoton.Text = Nodo.Descripcion & IIf(MostrarID, " (" & Nodo.ID.ToString & ")", "")
        NuevoBoton.Description = Nodo.Descripcion
        ' The tooltip heading carries the shortcut when present, e.g. "Guardar  (Ctrl+G) ",
        ' followed by the node's own tooltip text.
        NuevoBoton.ToolTip = fnc_ToolTip(Nodo.Descripcion & IIf(Nodo.ShortCut <> "", "  (" & Nodo.ShortCut & ") ", ""), Nodo.ToolTip)
        NuevoBoton.Visible = Nodo.Visible

        ' SoloIcono overrides the text set above, leaving an icon-only button.
        If Nodo.SoloIcono Then
            NuevoBoton.Text = ""
        End If
        ' The small image is always size 0; a large image is added only when TamaIco is 1. Each
        ' image is cloned onto the control and the loaded one disposed, so the control holds its
        ' own copy. A failed load is swallowed and the button simply keeps whatever images were
        ' already set.
        If Nodo.Icono <> "" Then
            Try
                Dim img As Image = fnc_Imagen(Nodo.Icono, 0, True, True)
                NuevoBoton.SmallImage = img.Clone
                img.Dispose()
                If Nodo.TamaIco = 1 Then
                    img = fnc_Imagen(Nodo.Icono, 1, True, False)
                    NuevoBoton.LargeImage = img.Clone
                    img.Dispose()
                End If
            Catch ex As Exception
            End Try
        End If

        NuevoBoton.Tag = Clave
        NuevoBoton.Pressed = Pressed
        AddHandler NuevoBoton.Click, AddressOf Me.prc_BotonClick

        ' Nodo.Objeto receives the fnc_Clonar result, while the caller gets NuevoBoton itself.
        Nodo.Objeto = fnc_Clonar(NuevoBoton)
        If Not F_ID.Contains(Clave) Then
            F_ID.Add(Nodo, Clave)
        End If
        Return NuevoBoton
    End Function

    ''' <summary>
    ''' Each fnc_CreaToggleBoton overload differs only in the container type the new toggle button
    ''' is added to; all return Nothing on any exception.
    ''' </summary>
    Private Function fnc_CreaToggleBoton(ByVal Grupo As RibbonToggleGroup, ByVal Clave As String, ByVal Pressed As Boolean) As RibbonToggleButton
        Try
            Dim NuevoBoton As RibbonToggleButton = fnc_NuevoToggleBoton(Clave, Pressed)
            Grupo.Items.Add(NuevoBoton)

            Return NuevoBoton
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function fnc_CreaToggleBoton(ByVal Grupo As RibbonGroup, ByVal Clave As String, ByVal Pressed As Boolean) As RibbonToggleButton
        Try
            Dim NuevoBoton As RibbonToggleButton = fnc_NuevoToggleBoton(Clave, Pressed)
            Grupo.Items.Add(NuevoBoton)

            Return NuevoBoton
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function fnc_CreaToggleBoton(ByVal PopupMenu As RibbonMenu, ByVal Clave As String, ByVal Pressed As Boolean) As RibbonToggleButton
        Try
            Dim NuevoBoton As RibbonToggleButton = fnc_NuevoToggleBoton(Clave, Pressed)
            PopupMenu.Items.Add(NuevoBoton)

            Return NuevoBoton
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function fnc_CreaToggleBoton(ByVal PopupMenu As RibbonSplitButton, ByVal Clave As String, ByVal Pressed As Boolean) As RibbonToggleButton
        Try
            Dim NuevoBoton As RibbonToggleButton = fnc_NuevoToggleBoton(Clave, Pressed)
            PopupMenu.Items.Add(NuevoBoton)

            Return NuevoBoton
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region

#Region "BotonesSplit"
    ''' <summary>
    ''' Builds a split button; apart from the shortcut display string and Pressed state, its setup
    ''' mirrors fnc_NuevoToggleBoton, plus hover and dropdown handlers.
    ''' </summary>
    Private Function fnc_NuevoSplitBoton(ByVal Clave As String) As RibbonSplitButton
        Dim NuevoBoton As New RibbonSplitButton
        Dim Nodo As OpcionesMenu = F_IDAux(Clave)

        If IsNumeric(Nodo.Nombre) Then
            NuevoBoton.Name = "s" & Nodo.Nombre
        Else
            NuevoBoton.Name = Nodo.Nombre
        End If
        If Nodo.ShortCut <> "" Then
        End If
        NuevoBoton.Text = Nodo.Descripcion & IIf(MostrarID, " (" & Nodo.ID.ToString & ")", "")
        NuevoBoton.Description = Nodo.Descripcion
        NuevoBoton.ToolTip = fnc_ToolTip(Nodo.Descripcion & IIf(Nodo.ShortCut <> "", "  (" & Nodo.ShortCut & ") ", ""), Nodo.ToolTip)
        NuevoBoton.Visible = Nodo.Visible

        If Nodo.SoloIcono Then
            NuevoBoton.Text = ""
        End If
        If Nodo.Icono <> "" Then
            Try
                Dim img As Image = fnc_Imagen(Nodo.Icono, 0, True, True)
                NuevoBoton.SmallImage = img.Clone
                img.Dispose()
                If Nodo.TamaIco = 1 Then
                    img = fnc_Imagen(Nodo.Icono, 1, True, False)
                    NuevoBoton.LargeImage = img.Clone
                    img.Dispose()
                End If
            Catch ex As Exception
            End Try
        End If
        NuevoBoton.Tag = Clave
        ' Hovering raises Ribbon_EnSplit(True) and leaving raises Ribbon_EnSplit(False), letting
        ' listeners know the pointer is over a split button or menu.
        AddHandler NuevoBoton.MouseEnter, AddressOf prc_MouseEnterSplit
        AddHandler NuevoBoton.MouseLeave, AddressOf prc_MouseLeaveSplit
        ' Click on the main part goes to the shared prc_BotonClick, while opening the dropdown
        ' goes to prc_DropDownSplit.
        AddHandler NuevoBoton.Click, AddressOf Me.prc_BotonClick
        AddHandler NuevoBoton.DropDown, AddressOf Me.prc_DropDownSplit
        Nodo.Objeto = fnc_Clonar(NuevoBoton)
        If Not F_ID.Contains(Clave) Then
            F_ID.Add(Nodo, Clave)
        End If
        Return NuevoBoton
    End Function

    Private Sub prc_MouseEnterSplit(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RaiseEvent Ribbon_EnSplit(True)
    End Sub
    Private Sub prc_MouseLeaveSplit(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RaiseEvent Ribbon_EnSplit(False)
    End Sub

    ''' <summary>
    ''' Split buttons can be placed in a group or nested inside another split button's dropdown.
    ''' </summary>
    Private Function fnc_CreaSplitBoton(ByVal Grupo As RibbonGroup, ByVal Clave As String) As RibbonSplitButton
        Try
            Dim NuevoBoton As RibbonSplitButton = fnc_NuevoSplitBoton(Clave)
            Grupo.Items.Add(NuevoBoton)

            Return NuevoBoton
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function fnc_CreaSplitBoton(ByVal Grupo As RibbonSplitButton, ByVal Clave As String) As RibbonSplitButton
        Try
            Dim NuevoBoton As RibbonSplitButton = fnc_NuevoSplitBoton(Clave)
            Grupo.Items.Add(NuevoBoton)

            Return NuevoBoton
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region

#Region "PopUpBotones"
    ''' <summary>
    ''' Builds a popup menu; its tooltip heading uses Descripcion only, without the shortcut text
    ''' the buttons add.
    ''' </summary>
    Private Function fnc_NuevoRibbonMenu(ByVal Clave As String) As RibbonMenu
        Dim NuevoBoton As New RibbonMenu
        Dim Nodo As OpcionesMenu = F_IDAux(Clave)
        If IsNumeric(Nodo.Nombre) Then
            NuevoBoton.Name = "s" & Nodo.Nombre
        Else
            NuevoBoton.Name = Nodo.Nombre
        End If
        NuevoBoton.Text = Nodo.Descripcion & IIf(MostrarID, " (" & Nodo.ID.ToString & ")", "")
        NuevoBoton.Description = Nodo.Descripcion
        NuevoBoton.ToolTip = fnc_ToolTip(Nodo.Descripcion, Nodo.ToolTip)
        NuevoBoton.Visible = Nodo.Visible
        If Nodo.SoloIcono Then
            NuevoBoton.Text = ""
        End If
        If Nodo.Icono <> "" Then
            Try
                Dim img As Image = fnc_Imagen(Nodo.Icono, 0, True, True)
                NuevoBoton.SmallImage = img.Clone
                img.Dispose()
                If Nodo.TamaIco = 1 Then
                    img = fnc_Imagen(Nodo.Icono, 1, True, False)
                    NuevoBoton.LargeImage = img.Clone
                    img.Dispose()
                End If
            Catch ex As Exception
            End Try
        End If
        NuevoBoton.Tag = Clave
        ' Opening the menu is handled by prc_DropDownMenu, and hovering raises the same
        ' Ribbon_EnSplit events as split buttons.
        AddHandler NuevoBoton.DropDown, AddressOf Me.prc_DropDownMenu
        AddHandler NuevoBoton.MouseEnter, AddressOf prc_MouseEnterSplit
        AddHandler NuevoBoton.MouseLeave, AddressOf prc_MouseLeaveSplit
        Nodo.Objeto = fnc_Clonar(NuevoBoton)
        If Not F_ID.Contains(Clave) Then
            F_ID.Add(Nodo, Clave)
        End If
        Return NuevoBoton
    End Function

    ''' <summary>
    ''' The three fnc_CreaPopUpBoton overloads nest a new menu in a menu, a split button or a group,
    ''' returning Nothing on any exception.
    ''' </summary>
    Private Function fnc_CreaPopUpBoton(ByVal Boton As RibbonMenu, ByVal Clave As String) As RibbonMenu
        Try
            Dim NuevoBoton As RibbonMenu = fnc_NuevoRibbonMenu(Clave)
            Boton.Items.Add(NuevoBoton)
            Return NuevoBoton

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Private Function fnc_CreaPopUpBoton(ByVal Boton As RibbonSplitButton, ByVal Clave As String) As RibbonMenu
        Try
            Dim NuevoBoton As RibbonMenu = fnc_NuevoRibbonMenu(Clave)

            Boton.Items.Add(NuevoBoton)

            Return NuevoBoton

        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    Private Function fnc_CreaPopUpBoton(ByVal Grupo As RibbonGroup, ByVal Clave As String) As RibbonMenu
        Try
            Dim NuevoBoton As RibbonMenu = fnc_NuevoRibbonMenu(Clave)

            Grupo.Items.Add(NuevoBoton)

            Return NuevoBoton

        Catch ex As Exception
            Return Nothing
        End Try

    End Function
#End Region

#Region "Grupo"
    ''' <summary>
    ''' Turns on an existing group's dialog launcher and routes its click to prc_BotonClick. Unlike
    ''' the other builders it does not set Nodo.Objeto, so the node stays registered in F_ID only by
    ''' key.
    ''' </summary>
    Private Sub prc_CreaGrupoBotonCFG(ByVal Grupo As RibbonGroup, ByVal clave As String)

        Dim Nodo As OpcionesMenu = F_IDAux(clave)

        Grupo.HasLauncherButton = True
        Grupo.LauncherToolTip = fnc_ToolTip(Nodo.Descripcion, Nodo.ToolTip)
        If Not F_ID.Contains(clave) Then
            F_ID.Add(Nodo, clave)
        End If
        AddHandler Grupo.DialogLauncherClick, AddressOf Me.prc_BotonClick
    End Sub

    ''' <summary>
    ''' Creates a group in the given tab, naming and captioning it from the node the same way the
    ''' buttons are; it is registered in F_ID before it is added to Tab.Groups.
    ''' </summary>
    Private Function fnc_CreaGrupo(ByVal Tab As RibbonTab, ByVal Clave As String) As RibbonGroup
        Dim NuevoGrupo As New RibbonGroup
        Dim Nodo As OpcionesMenu = F_IDAux(Clave)
        With NuevoGrupo
            If IsNumeric(Nodo.Nombre) Then
                .Name = "s" & Nodo.Nombre
            Else
                .Name = Nodo.Nombre
            End If
            .Text = Nodo.Descripcion & IIf(MostrarID, " (" & Nodo.ID.ToString & ")", "")
            .Visible = Nodo.Visible

        End With
        NuevoGrupo.Tag = Clave
        Nodo.Objeto = fnc_Clonar(NuevoGrupo)
        If Not F_ID.Contains(Clave) Then
            F_ID.Add(Nodo, Clave)
        End If
        Tab.Groups.Add(NuevoGrupo)

        Return NuevoGrupo
    End Function

    ''' <summary>
    ''' Toggle groups are named with the raw key rather than Nodo.Nombre, so no "s" prefix is
    ''' applied, and are always visible whatever the node says.
    ''' </summary>
    Private Function fnc_CreaToggleGroup(ByVal Gru As RibbonGroup, ByVal Clave As String) As RibbonToggleGroup

        Dim NuevoGrupo As New RibbonToggleGroup
        Dim Nodo As OpcionesMenu = F_IDAux(Clave)

        With NuevoGrupo
            .Name = Clave
            .Visible = True
            ' With AllowAllButtonsUp off, the group does not let every button be released, so one
            ' of its toggle buttons stays pressed.
            .AllowAllButtonsUp = False
        End With
        NuevoGrupo.Tag = Clave
        Nodo.Objeto = fnc_Clonar(NuevoGrupo)
        If Not F_ID.Contains(Clave) Then
            F_ID.Add(Nodo, Clave)
        End If
        Gru.Items.Add(NuevoGrupo)

        Return NuevoGrupo
    End Function
    ''' <summary>
    ''' Same toggle group setup, added to a popup menu instead of a group.
    ''' </summary>
    Private Function fnc_CreaToggleGroup(ByVal PopUpMenu As RibbonMenu, ByVal Clave As String) As RibbonToggleGroup

        Dim NuevoGrupo As New RibbonToggleGroup
        Dim Nodo As OpcionesMenu = F_IDAux(Clave)

        With NuevoGrupo
            .Name = Clave
            .Visible = True
            .AllowAllButtonsUp = False
        End With
        NuevoGrupo.Tag = Clave
        Nodo.Objeto = fnc_Clonar(NuevoGrupo)
        If Not F_ID.Contains(Clave) Then
            F_ID.Add(Nodo, Clave)
        End If
        PopUpMenu.Items.Add(NuevoGrupo)

        Return NuevoGrupo
    End Function

    ''' <summary>
    ''' Same toggle group setup, added to a split button's dropdown.
    ''' </summary>
    Private Function fnc_CreaToggleGroup(ByVal SplitButton As RibbonSplitButton, ByVal Clave As String) As RibbonToggleGroup

        Dim NuevoGrupo As New RibbonToggleGroup
        Dim Nodo As OpcionesMenu = F_IDAux(Clave)

        With NuevoGrupo
            .Name = Clave
            .Visible = True
            .AllowAllButtonsUp = False
        End With
        NuevoGrupo.Tag = Clave
        Nodo.Objeto = fnc_Clonar(NuevoGrupo)
        If Not F_ID.Contains(Clave) Then
            F_ID.Add(Nodo, Clave)
        End If
        SplitButton.Items.Add(NuevoGrupo)

        Return NuevoGrupo
    End Function
#End Region

    ''' <summary>
    ''' Adds a button at run time under an existing group, using OpcionMenu.Nombre as the key for
    ''' both the F_IDAux entry and the later lookup inside fnc_CreaBoton.
    ''' </summary>
    Public Function fnc_NuevoBotonDinamicoEnGroup(ByVal ObjetoPadre As RibbonGroup, ByVal OpcionMenu As OpcionesMenu) As RibbonButton
        Dim m_objControl As RibbonButton = Nothing
        ' There is no Contains guard here, unlike the F_ID registrations, so a Nombre already used
        ' as a key reaches Add directly.
        F_IDAux.Add(OpcionMenu, OpcionMenu.Nombre)
        ' TypeOf is False for Nothing, so with no parent the button is not built, Objeto becomes
        ' Nothing, and the node is still appended to ListaID.
        If TypeOf ObjetoPadre Is RibbonGroup Then
            m_objControl = fnc_CreaBoton(ObjetoPadre, OpcionMenu.Nombre)
        End If
        OpcionMenu.Objeto = m_objControl
        ListaID.Add(OpcionMenu)
        Return m_objControl
    End Function


    ''' <summary>
    ''' Builds a plain button node from loose values, with no icon, not pressed and not icon-only,
    ''' then delegates to the overload above.
    ''' </summary>
    Public Function fnc_NuevoBotonDinamicoEnGroup(ByVal ID As Integer, ByVal IDPadre As Integer, ByVal Nombre As String, ByVal Descripcion As String, ByVal ToolTip As String, Optional ByVal Visible As Boolean = True) As RibbonButton
        Dim nodo As New OpcionesMenu
        With nodo
            .ID = ID
            .IDPadre = IDPadre
            .Nombre = Nombre
            .Tipo = OpcionesMenu.TipoControl.tBoton
            .ToolTip = ToolTip
            .Descripcion = Descripcion
            .Presionado = False
            .Icono = ""
            .TamaIco = 0
            .SoloIcono = False
            .Visible = Visible
        End With
        ' The parent is found through Control by IDPadre, and its Objeto is passed where a
        ' RibbonGroup is expected; a parent whose Objeto is some other control type fails at this
        ' conversion.
        Return fnc_NuevoBotonDinamicoEnGroup(Control(nodo.IDPadre).Objeto, nodo)

    End Function


End Class
