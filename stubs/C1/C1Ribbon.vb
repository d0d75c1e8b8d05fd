' Stand-in for ComponentOne's C1Ribbon (C1.Win.C1Ribbon), which can't be had here: only the members
' that DraraVel calls, written from its callers. It is plain: it paints its tabs, the selected tab's
' groups and their items, hosts the controls put in it, and raises Click (items, launchers),
' DropDown (split buttons and menus, which then list their items) and Select (tabs) when one is
' clicked, MouseEnter and MouseLeave as the pointer comes over an item and leaves it, and
' MeasureItem and DrawItem for the owner-drawn items of a drop-down list, and no more.
Namespace C1.Win.C1Ribbon

    Public Enum ContextualTabColor
        Green
    End Enum

    Public Enum StyleBrush
        ApplicationMenuBackground
        ApplicationMenuMainPaneBackground
        ContentBackground
        DropDownCheckBackground
        DropDownMouseOverItemBackground
        DropDownPressedItemBackground
        GroupBackground
        MouseOverBackground
        PressedBackground
        TabBackground
        ToggledBackground
    End Enum

    Public Enum StyleColor
        ActiveText
        DarkBorder
        DropDownArrow
        DropDownArrowDisabled
        DropDownArrowShadow
        DropDownArrowShadowDisabled
        InactiveText
        ItemSeparator
        ItemText
        ItemTopOuterBorder
        MenuItemCheckBoxDarkBorder
        MouseOverText
        PressedText
        SelectedBorder
        SelectedText
        ToggleGroupText
        ToggledText
        ToggledToPressedText
    End Enum

    ''' <summary>The brushes the ribbon paints with, by their use: its own copy of each one given.</summary>
    Public Class BrushSet
        Friend ReadOnly Brochas As New Dictionary(Of StyleBrush, Brush)

        ''' <summary>
        ''' Only the TabBackground, GroupBackground, ContentBackground and ToggledBackground brushes
        ''' are ever painted with in this stub; the others given here are kept and ignored, where
        ''' the real ribbon paints its parts with them.
        ''' </summary>
        Public Sub SetBrush(ByVal style As StyleBrush, ByVal brush As Brush)
            If Brochas.ContainsKey(style) Then Brochas(style).Dispose()
            Brochas(style) = CType(brush.Clone, Brush)
        End Sub

        Friend Function Brocha(ByVal style As StyleBrush, ByVal Defecto As Brush) As Brush
            Return If(Brochas.ContainsKey(style), Brochas(style), Defecto)
        End Function
    End Class

    ''' <summary>The ribbon's brushes and colours.</summary>
    Public Class RibbonStyle
        Private ReadOnly Colores As New Dictionary(Of StyleColor, Color)

        Public ReadOnly Property BrushSet As New BrushSet

        ''' <summary>
        ''' Only ItemText and ActiveText are read when painting here, and a colour never set reads
        ''' as Color.Empty, which OnPaint replaces with ForeColor; the other colours have no effect
        ''' in this stub.
        ''' </summary>
        Public Property ColorSet(ByVal style As StyleColor) As Color
            Get
                Return If(Colores.ContainsKey(style), Colores(style), Color.Empty)
            End Get
            Set(ByVal value As Color)
                Colores(style) = value
            End Set
        End Property
    End Class

    Public Class DrawItemEventArgs
        Inherits EventArgs
        Public ReadOnly Property Graphics As Graphics
        Public ReadOnly Property Bounds As Rectangle

        Public Sub New(ByVal graphics As Graphics, ByVal bounds As Rectangle)
            _Graphics = graphics : _Bounds = bounds
        End Sub

        Public Sub DrawBackground()
            Graphics.FillRectangle(SystemBrushes.Menu, Bounds)
        End Sub
    End Class

    Public Class MeasureItemEventArgs
        Inherits EventArgs
        Public Property ItemHeight As Integer
        Public Property ItemWidth As Integer
    End Class

    ''' <summary>A list of the ribbon's parts; adding one makes the owner its Parent.</summary>
    Public Class RibbonCollection(Of T As RibbonItem)
        Inherits System.Collections.ObjectModel.Collection(Of T)
        Private ReadOnly Owner As Object

        Friend Sub New(ByVal Owner As Object)
            Me.Owner = Owner
        End Sub

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As T
            Get
                Return Me.FirstOrDefault(Function(i) i.Name = name)
            End Get
        End Property

        Public Overloads Function Contains(ByVal name As String) As Boolean
            Return Item(name) IsNot Nothing
        End Function

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As T)
            item.Parent = Owner
            MyBase.InsertItem(index, item)
            item.Cambia()
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            Me(index).Cambia()
            Me(index).Parent = Nothing
            MyBase.RemoveItem(index)
        End Sub

        Protected Overrides Sub ClearItems()
            While Count > 0
                RemoveItem(Count - 1)
            End While
        End Sub
    End Class

    Public Class RibbonTabCollection
        Inherits RibbonCollection(Of RibbonTab)

        Friend Sub New(ByVal Owner As Object)
            MyBase.New(Owner)
        End Sub

        Public Sub ClearAndDisposeTabs()
            Dim Lista = ToList()
            Clear()
            For Each Pestaña In Lista
                Pestaña.Dispose()
            Next
        End Sub
    End Class

    ''' <summary>Any part of the ribbon: tabs, groups and the items in them.</summary>
    Public Class RibbonItem
        Inherits System.ComponentModel.Component
        Private mText As String = ""
        Private mVisible As Boolean = True
        Private mEnabled As Boolean = True

        Public Property Name As String = ""
        Public Property ID As String = ""
        Public Property Tag As Object
        ''' <summary>
        ''' ToolTip is only stored: this stub shows no tooltip when the pointer rests on an item, as
        ''' the real ribbon does.
        ''' </summary>
        Public Property ToolTip As String = ""
        Public Property Description As String = ""
        Public Property SmallImage As Image
        ''' <summary>
        ''' LargeImage is never drawn here; items are painted only small, with SmallImage at 16 by
        ''' 16 pixels.
        ''' </summary>
        Public Property LargeImage As Image
        Public Property Font As Font
        ''' <summary>The item, tab, group or C1Ribbon that holds it.</summary>
        Public Property Parent As Object

        Public Event Click As EventHandler
        Public Event MouseEnter As EventHandler
        Public Event MouseLeave As EventHandler

        Public Overridable Property Text As String
            Get
                Return mText
            End Get
            Set(ByVal value As String)
                mText = value : Cambia()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return mVisible
            End Get
            Set(ByVal value As Boolean)
                mVisible = value : Cambia()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return mEnabled
            End Get
            Set(ByVal value As Boolean)
                mEnabled = value : Cambia()
            End Set
        End Property

        Public ReadOnly Property Group As RibbonGroup
            Get
                Return Antecesor(Of RibbonGroup)()
            End Get
        End Property

        Public ReadOnly Property Tab As RibbonTab
            Get
                Return Antecesor(Of RibbonTab)()
            End Get
        End Property

        ''' <summary>Raises MouseEnter when the pointer comes over the item, MouseLeave when it leaves.</summary>
        Friend Sub Encima(ByVal Entra As Boolean)
            If Entra Then RaiseEvent MouseEnter(Me, EventArgs.Empty) Else RaiseEvent MouseLeave(Me, EventArgs.Empty)
        End Sub

        ''' <summary>What a click on the item does: it raises Click.</summary>
        Public Overridable Sub PerformClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub

        Friend ReadOnly Property Ribbon As C1Ribbon
            Get
                Return Antecesor(Of C1Ribbon)()
            End Get
        End Property

        Private Function Antecesor(Of A As Class)() As A
            Dim P As Object = Parent
            While P IsNot Nothing AndAlso Not TypeOf P Is A
                P = If(TypeOf P Is RibbonItem, CType(P, RibbonItem).Parent, Nothing)
            End While
            Return CType(P, A)
        End Function

        ''' <summary>Repaints the ribbon that shows the item.</summary>
        Friend Sub Cambia()
            If Ribbon IsNot Nothing Then Ribbon.Invalidate()
        End Sub

        ''' <summary>The control that the item puts on the ribbon, if any.</summary>
        Friend Overridable ReadOnly Property Hospedado As Control
            Get
                Return Nothing
            End Get
        End Property
    End Class

    Public Class RibbonTab
        Inherits RibbonItem
        Public ReadOnly Property Groups As New RibbonCollection(Of RibbonGroup)(Me)
        Public Event [Select] As EventHandler

        Public Property Selected As Boolean
            Get
                Return Ribbon IsNot Nothing AndAlso Ribbon.TabSeleccionada Is Me
            End Get
            Set(ByVal value As Boolean)
                If value AndAlso Ribbon IsNot Nothing Then
                    Ribbon.TabSeleccionada = Me
                    RaiseEvent [Select](Me, EventArgs.Empty)
                End If
            End Set
        End Property
    End Class

    Public Class RibbonContextualTabGroup
        Inherits RibbonItem
        Public ReadOnly Property Tabs As New RibbonCollection(Of RibbonTab)(Me)
        ''' <summary>
        ''' The colour is stored but not used: contextual tabs are painted like the others here,
        ''' where the real ribbon tints them by their group's colour.
        ''' </summary>
        Public Property Color As ContextualTabColor
    End Class

    Public Class RibbonGroup
        Inherits RibbonItem
        Public ReadOnly Property Items As New RibbonCollection(Of RibbonItem)(Me)
        Public Property HasLauncherButton As Boolean
        ''' <summary>
        ''' LauncherToolTip is only stored; the launcher here draws an arrow and shows no tooltip.
        ''' </summary>
        Public Property LauncherToolTip As String = ""
        Public Event DialogLauncherClick As EventHandler

        Friend Sub OnDialogLauncherClick()
            RaiseEvent DialogLauncherClick(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class RibbonButton
        Inherits RibbonItem
        ''' <summary>
        ''' ShortcutKeys and ShortcutKeyDisplayString are only stored: pressing the keys does not
        ''' click the button here and the string is not drawn, unlike the real ribbon, which clicks
        ''' the button for its keys.
        ''' </summary>
        Public Property ShortcutKeys As Keys
        Public Property ShortcutKeyDisplayString As String = ""
        Public Property OwnerDraw As Boolean
        Public Event DrawItem As EventHandler(Of DrawItemEventArgs)
        Public Event MeasureItem As EventHandler(Of MeasureItemEventArgs)

        Friend Function Mide() As Size
            Dim e As New MeasureItemEventArgs
            RaiseEvent MeasureItem(Me, e)
            Return New Size(e.ItemWidth, e.ItemHeight)
        End Function

        Friend Sub Dibuja(ByVal Graphics As Graphics, ByVal Bounds As Rectangle)
            RaiseEvent DrawItem(Me, New DrawItemEventArgs(Graphics, Bounds))
        End Sub
    End Class

    ''' <summary>A row of a drop-down list that its OwnerDraw button measures and paints.</summary>
    Friend Class FilaDibujada
        Inherits ToolStripMenuItem
        Private ReadOnly Boton As RibbonButton

        Public Sub New(ByVal Boton As RibbonButton)
            MyBase.New(Boton.Text)
            Me.Boton = Boton
        End Sub

        Public Overrides Function GetPreferredSize(ByVal constrainingSize As Size) As Size
            Return Boton.Mide()
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Boton.Dibuja(e.Graphics, New Rectangle(Point.Empty, Size))
        End Sub
    End Class

    Public Class RibbonToggleButton
        Inherits RibbonButton
        Private mPressed As Boolean

        Public Property Pressed As Boolean
            Get
                Return mPressed
            End Get
            Set(ByVal value As Boolean)
                mPressed = value
                ' In a toggle group, pressing one button releases the others.
                If value AndAlso TypeOf Parent Is RibbonToggleGroup Then
                    For Each Otro In CType(Parent, RibbonToggleGroup).Items.OfType(Of RibbonToggleButton).Where(Function(b) b IsNot Me)
                        Otro.Pressed = False
                    Next
                End If
                Cambia()
            End Set
        End Property

        ''' <summary>Toggles the button, but leaves it pressed in a group that can't have all its buttons up.</summary>
        Public Overrides Sub PerformClick()
            If Not (Pressed AndAlso TypeOf Parent Is RibbonToggleGroup AndAlso Not CType(Parent, RibbonToggleGroup).AllowAllButtonsUp) Then Pressed = Not Pressed
            MyBase.PerformClick()
        End Sub
    End Class

    ''' <summary>An item that drops down a list of items.</summary>
    Public Class RibbonDropDownBase
        Inherits RibbonItem
        Public ReadOnly Property Items As New RibbonCollection(Of RibbonItem)(Me)
        Public Event DropDown As EventHandler

        Friend Sub OnDropDown()
            RaiseEvent DropDown(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class RibbonSplitButton
        Inherits RibbonDropDownBase
        Public Property ShortcutKeys As Keys
    End Class

    Public Class RibbonMenu
        Inherits RibbonDropDownBase
    End Class

    Public Class RibbonColorPicker
        Inherits RibbonSplitButton
    End Class

    Public Class RibbonToggleGroup
        Inherits RibbonItem
        Public ReadOnly Property Items As New RibbonCollection(Of RibbonItem)(Me)
        Public Property AllowAllButtonsUp As Boolean
    End Class

    Public Class RibbonSeparator
        Inherits RibbonItem
    End Class

    Public Class RibbonLabel
        Inherits RibbonItem
    End Class

    ''' <summary>
    ''' This stub hosts no combo box: the item is drawn as its Text and a click on it raises Click,
    ''' where the real RibbonComboBox shows an editable box with a drop-down list.
    ''' </summary>
    Public Class RibbonComboBox
        Inherits RibbonItem
    End Class

    Public Class RibbonNumericBox
        Inherits RibbonItem
        ''' <summary>
        ''' The numeric box is drawn as its Label alone, with no box or spin buttons to type or step
        ''' a value, unlike the real RibbonNumericBox.
        ''' </summary>
        Public Property Label As String = ""
    End Class

    ''' <summary>A text box on the ribbon; its Text is what is typed in it.</summary>
    Public Class RibbonTextBox
        Inherits RibbonItem
        Private ReadOnly Caja As New TextBox With {.Width = 80}
        Public Event KeyPress As KeyPressEventHandler

        Public Sub New()
            AddHandler Caja.KeyPress, Sub(sender, e) RaiseEvent KeyPress(Me, e)
        End Sub

        Public Overrides Property Text As String
            Get
                Return Caja.Text
            End Get
            Set(ByVal value As String)
                Caja.Text = value
            End Set
        End Property

        Public Property TextAreaWidth As Integer
            Get
                Return Caja.Width
            End Get
            Set(ByVal value As Integer)
                Caja.Width = value
            End Set
        End Property

        Friend Overrides ReadOnly Property Hospedado As Control
            Get
                Return Caja
            End Get
        End Property
    End Class

    Public Class RibbonEditBox
        Inherits RibbonTextBox
    End Class

    ''' <summary>Puts any WinForms control on the ribbon.</summary>
    Public Class RibbonControlHost
        Inherits RibbonItem
        Private ReadOnly Hosted As Control

        Public Sub New(ByVal control As Control)
            Hosted = control
        End Sub

        Friend Overrides ReadOnly Property Hospedado As Control
            Get
                Return Hosted
            End Get
        End Property
    End Class

    ''' <summary>The strip at the right of the tab row.</summary>
    Public Class RibbonConfigToolBar
        Inherits RibbonItem
        Public ReadOnly Property Items As New RibbonCollection(Of RibbonItem)(Me)
    End Class

    ''' <summary>
    ''' The ribbon control: a row of tabs (the contextual groups' tabs after the others, the tool
    ''' bar at its right) over the selected tab's groups, each a few columns of three items.
    ''' </summary>
    Public Class C1Ribbon
        Inherits Control
        Private Const AltoFila As Integer = 22, AltoTabs As Integer = 26
        Private Seleccionada As RibbonTab
        Private Apuntado As RibbonItem
        Private ReadOnly Zonas As New List(Of KeyValuePair(Of Rectangle, Object))

        Public ReadOnly Property Tabs As RibbonTabCollection
        Public ReadOnly Property ContextualTabGroups As RibbonCollection(Of RibbonContextualTabGroup)
        Public ReadOnly Property ConfigToolBar As New RibbonConfigToolBar
        Public ReadOnly Property RibbonStyle As New RibbonStyle

        Public Sub New()
            _Tabs = New RibbonTabCollection(Me)
            _ContextualTabGroups = New RibbonCollection(Of RibbonContextualTabGroup)(Me)
            ConfigToolBar.Parent = Me
            Dock = DockStyle.Top
            Height = AltoTabs + 3 * AltoFila + 24
            DoubleBuffered = True
        End Sub

        ''' <summary>The selected tab, or the first visible one when that is hidden.</summary>
        Friend Property TabSeleccionada As RibbonTab
            Get
                Dim Visibles = TabsVisibles()
                Return If(Visibles.Contains(Seleccionada), Seleccionada, Visibles.FirstOrDefault)
            End Get
            Set(ByVal value As RibbonTab)
                Seleccionada = value : Invalidate()
            End Set
        End Property

        Private Function TabsVisibles() As List(Of RibbonTab)
            Dim Lista = Tabs.Where(Function(t) t.Visible).ToList
            For Each Grupo In ContextualTabGroups.Where(Function(v) v.Visible)
                Lista.AddRange(Grupo.Tabs.Where(Function(t) t.Visible))
            Next
            Return Lista
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim Gr = e.Graphics, Estilo = RibbonStyle.BrushSet
            Dim Texto As New SolidBrush(If(RibbonStyle.ColorSet(StyleColor.ItemText).IsEmpty, ForeColor, RibbonStyle.ColorSet(StyleColor.ItemText)))
            Dim Activo As New SolidBrush(If(RibbonStyle.ColorSet(StyleColor.ActiveText).IsEmpty, ForeColor, RibbonStyle.ColorSet(StyleColor.ActiveText)))
            Dim Colocados As New List(Of Control)
            Zonas.Clear()
            Gr.FillRectangle(Estilo.Brocha(StyleBrush.TabBackground, SystemBrushes.Control), 0, 0, Width, AltoTabs)
            Gr.FillRectangle(Estilo.Brocha(StyleBrush.GroupBackground, SystemBrushes.ControlLight), 0, AltoTabs, Width, Height - AltoTabs)
            Dim X As Integer = 4
            For Each Pestaña In TabsVisibles()
                Dim R As New Rectangle(X, 3, CInt(Gr.MeasureString(Pestaña.Text, Font).Width) + 16, AltoTabs - 3)
                If Pestaña Is TabSeleccionada Then Gr.FillRectangle(Estilo.Brocha(StyleBrush.ContentBackground, SystemBrushes.Window), R)
                Gr.DrawString(Pestaña.Text, Font, If(Pestaña Is TabSeleccionada, Activo, Texto), R.X + 8, R.Y + 4)
                Zonas.Add(New KeyValuePair(Of Rectangle, Object)(R, Pestaña))
                X += R.Width
            Next
            X = Width - 4
            For Each Item In ConfigToolBar.Items.Where(Function(i) i.Visible AndAlso i.Hospedado IsNot Nothing)
                X -= Item.Hospedado.Width
                Coloca(Item.Hospedado, New Rectangle(X, 3, Item.Hospedado.Width, AltoTabs - 5), Colocados)
            Next
            X = 4
            If TabSeleccionada IsNot Nothing Then
                For Each Grupo In TabSeleccionada.Groups.Where(Function(v) v.Visible)
                    Dim X0 As Integer = X, Fila As Integer = 0, Ancho As Integer = 0
                    For Each Item In Grupo.Items.Where(Function(i) i.Visible).SelectMany(Function(i) If(TypeOf i Is RibbonToggleGroup, CType(i, RibbonToggleGroup).Items.Where(Function(t) t.Visible), {i}))
                        If Fila = 3 OrElse (TypeOf Item Is RibbonSeparator AndAlso Fila > 0) Then X += Ancho + 6 : Fila = 0 : Ancho = 0
                        If TypeOf Item Is RibbonSeparator Then Continue For
                        Dim R As New Rectangle(X, AltoTabs + 4 + Fila * AltoFila, 0, AltoFila - 2)
                        If Item.Hospedado IsNot Nothing Then
                            R.Width = Item.Hospedado.Width
                            Coloca(Item.Hospedado, R, Colocados)
                        Else
                            Dim Rotulo As String = If(TypeOf Item Is RibbonNumericBox, CType(Item, RibbonNumericBox).Label, Item.Text) & If(TypeOf Item Is RibbonDropDownBase, " ▾", "")
                            R.Width = CInt(Gr.MeasureString(Rotulo, Font).Width) + 24
                            If TypeOf Item Is RibbonToggleButton AndAlso CType(Item, RibbonToggleButton).Pressed Then Gr.FillRectangle(Estilo.Brocha(StyleBrush.ToggledBackground, SystemBrushes.ControlDark), R)
                            If Item.SmallImage IsNot Nothing Then Gr.DrawImage(Item.SmallImage, R.X + 2, R.Y + 2, 16, 16)
                            Gr.DrawString(Rotulo, Font, If(Item.Enabled, Texto, SystemBrushes.GrayText), R.X + 20, R.Y + 3)
                            Zonas.Add(New KeyValuePair(Of Rectangle, Object)(R, Item))
                        End If
                        Ancho = Math.Max(Ancho, R.Width) : Fila += 1
                    Next
                    X += Ancho
                    Dim Pie As New Rectangle(X0, Height - 20, Math.Max(X - X0, CInt(Gr.MeasureString(Grupo.Text, Font).Width) + 20), 18)
                    Gr.DrawString(Grupo.Text, Font, Texto, Pie.X, Pie.Y + 2)
                    If Grupo.HasLauncherButton Then
                        Gr.DrawString("↘", Font, Texto, Pie.Right - 14, Pie.Y + 2)
                        Zonas.Add(New KeyValuePair(Of Rectangle, Object)(New Rectangle(Pie.Right - 16, Pie.Y, 16, 18), Grupo))
                    End If
                    X = Pie.Right + 8
                    Gr.DrawLine(SystemPens.ControlDark, X - 4, AltoTabs + 4, X - 4, Height - 4)
                Next
            End If
            For Each Hijo As Control In Controls
                If Hijo.Visible <> Colocados.Contains(Hijo) Then Hijo.Visible = Colocados.Contains(Hijo)
            Next
        End Sub

        Private Sub Coloca(ByVal Hijo As Control, ByVal R As Rectangle, ByVal Colocados As List(Of Control))
            If Hijo.Parent IsNot Me Then Controls.Add(Hijo)
            If Hijo.Bounds <> R Then Hijo.Bounds = R
            Colocados.Add(Hijo)
        End Sub

        Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            Dim Zona = Zonas.FirstOrDefault(Function(z) z.Key.Contains(e.Location))
            Select Case True
                Case TypeOf Zona.Value Is RibbonTab
                    CType(Zona.Value, RibbonTab).Selected = True
                Case TypeOf Zona.Value Is RibbonGroup
                    CType(Zona.Value, RibbonGroup).OnDialogLauncherClick()
                Case TypeOf Zona.Value Is RibbonItem AndAlso CType(Zona.Value, RibbonItem).Enabled
                    Pulsa(CType(Zona.Value, RibbonItem), Zona.Key)
            End Select
            Invalidate()
        End Sub

        ''' <summary>Raises MouseLeave on the item the pointer leaves and MouseEnter on the one it comes over.</summary>
        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            Apunta(TryCast(Zonas.FirstOrDefault(Function(z) z.Key.Contains(e.Location)).Value, RibbonItem))
        End Sub

        Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
            MyBase.OnMouseLeave(e)
            Apunta(Nothing)
        End Sub

        Private Sub Apunta(ByVal Item As RibbonItem)
            If Item Is Apuntado Then Return
            If Apuntado IsNot Nothing Then Apuntado.Encima(False)
            Apuntado = Item
            If Item IsNot Nothing Then Item.Encima(True)
        End Sub

        ''' <summary>Clicks an item; split buttons and menus then list their items below it.</summary>
        Private Sub Pulsa(ByVal Item As RibbonItem, ByVal R As Rectangle)
            ' Any click on a split button here both raises Click and drops its list, where the
            ' real split button raises Click from its main part and drops the list only from its
            ' arrow; a menu skips Click and only drops its list.
            If Not TypeOf Item Is RibbonMenu Then Item.PerformClick()
            If Not TypeOf Item Is RibbonDropDownBase Then Return
            CType(Item, RibbonDropDownBase).OnDropDown()
            Dim Lista As New ContextMenuStrip
            Lista.Items.AddRange(Desplegable(CType(Item, RibbonDropDownBase).Items))
            Lista.Show(Me, R.Left, R.Bottom)
        End Sub

        Private Function Desplegable(ByVal Items As IEnumerable(Of RibbonItem)) As ToolStripItem()
            Dim Lista As New List(Of ToolStripItem)
            For Each Item In Items.Where(Function(i) i.Visible)
                If TypeOf Item Is RibbonToggleGroup Then
                    Lista.AddRange(Desplegable(CType(Item, RibbonToggleGroup).Items))
                ElseIf TypeOf Item Is RibbonSeparator Then
                    Lista.Add(New ToolStripSeparator)
                Else
                    Dim Opcion As ToolStripMenuItem = If(TypeOf Item Is RibbonButton AndAlso CType(Item, RibbonButton).OwnerDraw, New FilaDibujada(CType(Item, RibbonButton)), New ToolStripMenuItem(Item.Text, Item.SmallImage))
                    Opcion.Enabled = Item.Enabled
                    Dim Pulsado = Item
                    If TypeOf Item Is RibbonDropDownBase Then
                        Opcion.DropDownItems.AddRange(Desplegable(CType(Item, RibbonDropDownBase).Items))
                    Else
                        AddHandler Opcion.Click, Sub() Pulsado.PerformClick()
                    End If
                    If TypeOf Item Is RibbonSplitButton Then AddHandler Opcion.Click, Sub() Pulsado.PerformClick()
                    Lista.Add(Opcion)
                End If
            Next
            Return Lista.ToArray
        End Function

    End Class

End Namespace
