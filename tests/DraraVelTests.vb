Imports C1.Win.C1Ribbon
Imports DraraVel

''' <summary>
''' cl_Ribbon built on a shown form from Menu.xml and Iconos\IconosRibbon.zip beside the tests (data
''' in tests\DraraVel), for special customer "A".
''' </summary>
Public Class DraraVelTests
    Implements IDisposable

    Private ReadOnly Ventana As New System.Windows.Forms.Form
    Private ReadOnly MiRibbon As New C1Ribbon
    Private WithEvents Ribbon As cl_Ribbon
    ''' <summary>
    ''' These are filled by the three handlers below. EnSplit stays Nothing until Ribbon_EnSplit is
    ''' raised, and the pointer sweep uses that as its stop signal.
    ''' </summary>
    Private Pulsada As OpcionesMenu, Consulta As String, EnSplit As Boolean?

    Public Sub New()
        Ventana.Controls.Add(MiRibbon)
        Ribbon = New cl_Ribbon(MiRibbon, "", "", False, "A", "255;255;255")
        ' Showing the form and refreshing the ribbon gives its items a layout to work with before
        ' any test moves the pointer over them or draws them.
        Ventana.Show()
        MiRibbon.Refresh()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposing the form also disposes the ribbon it holds.
        Ventana.Dispose()
    End Sub

    Private Sub Ribbon_Ribbon_Click(ByVal Indice As OpcionesMenu) Handles Ribbon.Ribbon_Click
        Pulsada = Indice
    End Sub

    Private Sub Ribbon_Ribbon_Consulta(ByVal Indice As OpcionesMenu, ByVal TextoBusqueda As String) Handles Ribbon.Ribbon_Consulta
        ' A search raises Ribbon_Consulta instead of Ribbon_Click, so this sets both the option
        ' and the typed text.
        Pulsada = Indice : Consulta = TextoBusqueda
    End Sub

    Private Sub Ribbon_Ribbon_EnSplit(ByVal Estado As Boolean) Handles Ribbon.Ribbon_EnSplit
        EnSplit = Estado
    End Sub

    ''' <summary>Calls a control's protected On... method, as a key or click on it does.</summary>
    Private Shared Sub Lanza(ByVal Control As Control, ByVal Metodo As String, ByVal e As EventArgs)
        ' GetType(Control) looks the method up on Control itself, so one lookup serves TextBox,
        ' Label and C1Ribbon alike, and Invoke still reaches each control's own override.
        GetType(Control).GetMethod(Metodo, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Control, {e})
    End Sub

    <Fact>
    Public Sub Ribbon_TomaTabsGruposYBotonesDelXML()
        Assert.Equal({"Inicio"}, MiRibbon.Tabs.Select(Function(t) t.Text))
        Dim Grupo = MiRibbon.Tabs(0).Groups.Single
        Assert.Equal("Ficheros", Grupo.Text)
        ' Items come in XML order at group level, and one of them has no text.
        Assert.Equal({"Clientes", "De A", "De B", "Buscar", "", "Listados", "Informes"}, Grupo.Items.Select(Function(i) i.Text))
        ' The child names its split by IDPadre, though another split came after.
        Assert.Equal({"Listados", "Listado de clientes"}, CType(Grupo.Items("s130"), RibbonSplitButton).Items.Select(Function(i) i.Text))
    End Sub

    <Fact>
    Public Sub ClickEnBoton_LanzaRibbon_ClickConSuOpcion()
        ' Objeto is the live ribbon button, so PerformClick goes through its own click and the
        ' handler receives the option with ID 111.
        Ribbon.OpcionMenu(111).Objeto.PerformClick()
        Assert.Equal(111, Pulsada.ID)
        Assert.Equal("Clientes", Pulsada.Descripcion)
    End Sub

    <Fact>
    Public Sub Atajo_JuntaVariosModificadores()
        ' 'Mayus' is read as Shift, and each modifier is ORed into the result together with the
        ' key.
        Assert.Equal(Keys.Control Or Keys.Shift Or Keys.N, Ribbon.fnc_ShortCutKeys("Ctrl+Mayus+N"))
    End Sub

    <Fact>
    Public Sub ActivoTextoYVisiblePorID_CambianElItemVivo()
        Dim Boton As RibbonButton = Ribbon.OpcionMenu(111).Objeto
        ' The setters are indexed by option ID and must act on the same button object taken above.
        Ribbon.Activo(111) = False
        Ribbon.Texto(111) = "Clientes y más"
        Ribbon.Visible(111) = False
        Assert.False(Boton.Enabled)
        Assert.Equal("Clientes y más", Boton.Text)
        Assert.False(Boton.Visible)
    End Sub

    <Fact>
    Public Sub IntroEnLaConsulta_LanzaRibbon_ConsultaConElTexto()
        ' The ribbon holds exactly one TextBox as a child. Char 13 on it raises Ribbon_Consulta
        ' with option 121 and the box's text.
        Dim Caja = MiRibbon.Controls.OfType(Of TextBox).Single
        Caja.Text = "perez"
        Lanza(Caja, "OnKeyPress", New KeyPressEventArgs(ChrW(13)))
        Assert.Equal(121, Pulsada.ID)
        Assert.Equal("perez", Consulta)
    End Sub

    <Fact>
    Public Sub TextoEnElBuscador_ListaLaOpcionYSuClickLanzaRibbon_Click()
        Ribbon.txtBUS.Text = "client"
        ' The key-up starts the search, and the list is filled later. The loop pumps messages for
        ' up to two seconds until a row appears.
        Lanza(Ribbon.txtBUS, "OnKeyUp", New KeyEventArgs(Keys.T))
        Dim Hasta = Now.AddSeconds(2)
        While Ribbon.cmbBUS.mItemsCombo.Controls.Count = 0 AndAlso Now < Hasta
            Application.DoEvents()
        End While
        ' Rows are Labels. Clicking the one reading 'Clientes' raises Ribbon_Click with 111, the
        ' same option as its button.
        Lanza(Ribbon.cmbBUS.mItemsCombo.Controls.OfType(Of Label).Single(Function(l) l.Text = "Clientes"), "OnClick", EventArgs.Empty)
        Assert.Equal(111, Pulsada.ID)
    End Sub

    <Fact>
    Public Sub TabContextual_SeActivaYSeQuitaPorSuID()
        Dim Grupo = MiRibbon.ContextualTabGroups.Single
        ' Activation must show the contextual group and select its first tab, and removal by the
        ' same ID hides the group.
        Ribbon.prc_ActivaTabContext(cl_Ribbon.ContextTabs.GestionArticulos)
        Assert.True(Grupo.Visible And Grupo.Tabs(0).Selected)
        Ribbon.prc_QuitaTabContext(cl_Ribbon.ContextTabs.GestionArticulos)
        Assert.False(Grupo.Visible)
    End Sub

    <Fact>
    Public Sub BorrarBotonesDelToggleGroupPorPrefijo_DejaLosDeOtrosPadres()
        ' The first button goes into toggle group 15020 and the second under 15010, both with a
        ' third argument starting 'Ver'. Deleting by 15020 and 'Ver' must remove only the first
        ' and return True.
        Ribbon.fnc_NuevoBotonDinamicoToggleGroupEnPopUp(15021, 15020, "Ver1", "Uno")
        Ribbon.fnc_NuevoBotonDinamicoEnGroup(15031, 15010, "Ver2", "Dos", "")
        Assert.True(Ribbon.fnc_EliminarBotonesDinamicoToggleGroup(15020, "Ver"))
        Assert.Null(Ribbon.OpcionMenu(15021).Objeto)
        Assert.NotNull(Ribbon.OpcionMenu(15031).Objeto)
    End Sub

    <Fact>
    Public Sub OpcionDeOtroClienteEspecial_QuedaOculta()
        ' 112 stays visible for customer 'A', while 113 belongs to another special customer and is
        ' hidden.
        Assert.True(Ribbon.OpcionMenu(112).Objeto.Visible)
        Assert.False(Ribbon.OpcionMenu(113).Objeto.Visible)
    End Sub

    <Fact>
    Public Sub PunteroSobreElSplit_LanzaRibbon_EnSplitAlEntrarYAlSalir()
        ' The pointer sweeps the groups' rows until it comes over the split button.
        For Y = 30 To MiRibbon.Height Step 5
            For X = 0 To MiRibbon.Width Step 5
                ' Once EnSplit has a value, further moves are skipped, so the pointer is still
                ' over the split when OnMouseLeave is raised.
                If EnSplit Is Nothing Then Lanza(MiRibbon, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, X, Y, 0))
            Next
        Next
        ' Assert.True on a Nullable(Of Boolean) fails if the sweep never reached the split and
        ' EnSplit is still Nothing.
        Assert.True(EnSplit)
        Lanza(MiRibbon, "OnMouseLeave", EventArgs.Empty)
        Assert.False(EnSplit)
    End Sub

    <Fact>
    Public Sub SegundoRibbon_DejaPintarAlPrimero()
        Using Otra As New System.Windows.Forms.Form, OtroRibbon As New C1Ribbon, Imagen As New Bitmap(MiRibbon.Width, MiRibbon.Height)
            Otra.Controls.Add(OtroRibbon)
            ' A second cl_Ribbon built on another form must not stop the first one drawing: the
            ' pass condition is that DrawToBitmap throws nothing.
            Dim Segundo As New cl_Ribbon(OtroRibbon, "", "", False, "A", "255;255;255")
            MiRibbon.DrawToBitmap(Imagen, New Rectangle(Point.Empty, Imagen.Size))
        End Using
    End Sub

End Class
