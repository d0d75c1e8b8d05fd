' Adds to the ribbon wrapper a type-ahead search box, shortcut-key dispatch, separator visibility
' control and enumerations of tabs. Keystrokes in txtBUS restart the Temporizador timer. Its
' single tick passes the text to cmbBUS, which lists the matches. Picking a match clears the box
' and then either clicks the matching ribbon item through prc_BotonClick or passes a bare ID to
' prc_OpcionPulsada. The flags mPerderFoco, V_ComboCerrado and V_EnCmbBUS_SelectedIndexChanged
' coordinate focus, closing and reentry between these handlers. Options are found through ListaID
' and MiOpcion, and shortcuts act only when key events are passed to Ribbon_KeyDown.
Imports System.Windows.Forms
Imports C1.Win.C1Ribbon
Imports alnoMex

Partial Public Class cl_Ribbon
    Implements IDisposable

#Region "Control AutoCompleteTextBox"
    Public Delegate Sub Ribbon_ConsultaEventHandler(ByVal Indice As OpcionesMenu, ByVal TextoBusqueda As String)
    Public Delegate Sub Ribbon_ClickEventHandler(ByVal Indice As OpcionesMenu)
    Public Delegate Sub Ribbon_ProgresoCreacionEventHandler()
    Public Delegate Sub Ribbon_EnSplitEventHandler(ByVal Estado As Boolean)
    Public Delegate Sub AsignarRibbonDelegado(ByVal RibbonAsociado As C1Ribbon)
#End Region

#Region "Visible"
    ''' <summary>
    ''' Shows or hides the separator just before the option with this ID. Zero and unknown IDs are
    ''' ignored, and any error is swallowed so the caller carries on.
    ''' </summary>
    WriteOnly Property VisibleSeparador(ByVal ID As Integer) As Boolean
        Set(ByVal value As Boolean)
            If ID <> 0 Then
                Try
                    If (From opc In ListaID Where opc.ID = ID).Count > 0 Then
                        prc_VisibleSeparador(MiOpcion(ID).Objeto, value)
                    End If
                Catch ex As Exception
                    ' SI HA DADO ERROR PASO AL SIGUIENTE
                End Try
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same as the ID overload, but finds the option by name; an empty name does nothing.
    ''' </summary>
    WriteOnly Property VisibleSeparador(ByVal Nombre As String) As Boolean
        Set(ByVal value As Boolean)
            If Nombre <> "" Then
                Try
                    If (From opc In ListaID Where opc.Nombre = Nombre).Count > 0 Then
                        prc_VisibleSeparador(MiOpcion(Nombre).Objeto, value)
                    End If
                Catch ex As Exception
                    ' SI HA DADO ERROR PASO AL SIGUIENTE
                End Try
            End If
        End Set
    End Property
    Private Sub prc_VisibleSeparador(ByVal Opcion As Object, ByVal value As Boolean)
        Dim tGRU As RibbonGroup = CType(Opcion, RibbonItem).Group
        ' II trails the loop by one, so when the matching item is reached it holds the index of
        ' the item before it. Example: with items A, separator, B and option B, II is 1 at B,
        ' Items(1) is the separator, and its visibility is set. An option that is first in its
        ' group has no item before it and is left alone.
        Dim II As Integer = -1
        For Each _RI As RibbonItem In tGRU.Items
            If CType(Opcion, RibbonItem).Name = _RI.Name And II >= 0 Then
                If TypeOf tGRU.Items.Item(II) Is RibbonSeparator Then
                    tGRU.Items.Item(II).Visible = value
                    Exit For
                End If
            End If
            II += 1
        Next
    End Sub
    ''' <summary>
    ''' Uses reflection to report whether the object's runtime type has a public property with this
    ''' name.
    ''' </summary>
    Private Function fnc_TienePropiedad(ByVal c As Object, ByVal Propiedad As String) As Boolean
        Dim ts As Type = c.GetType
        Return ts.GetProperty(Propiedad) IsNot Nothing
    End Function
#End Region

#Region "Control AutoCompleteTextBox"
    ''' <summary>
    ''' mPerderFoco is false while prc_AplicaBusqueda moves focus, so that focus change does not
    ''' close the list being shown. Otherwise the list closes unless focus went to the combo or to
    ''' its item list.
    ''' </summary>
    Private Sub txtBUS_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBUS.LostFocus
        If mPerderFoco Then
            If cmbBUS.ContainsFocus = False Then
                If cmbBUS.mItemsCombo IsNot Nothing Then
                    If cmbBUS.mItemsCombo.ContainsFocus = False Then
                        cmbBUS.prc_CierraItems()
                    End If
                End If
            End If
        End If

        ' Tag holds the box colour as an ARGB integer, and both focus handlers restore it.
        Dim iv As Color = Color.FromArgb(CInt(txtBUS.Tag))
        txtBUS.BackColor = iv
        cmbBUS.Visible = False
    End Sub
    Private Sub txtBUS_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBUS.GotFocus
        Dim iv As Color = Color.FromArgb(CInt(txtBUS.Tag))
        txtBUS.BackColor = iv
        cmbBUS.Visible = True
    End Sub
    Private Sub txtBUS_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBUS.KeyDown
        ' The timer is stopped here and restarted on KeyUp, so the search runs only once the
        ' interval passes with no new key. Any load still running for the old text is cancelled.
        Temporizador.Enabled = False
        V_ComboCerrado = False

        cmbBUS.prc_CancelarCarga()

        ' Escape clears the box and closes the list. SuppressKeyPress keeps the key from reaching
        ' the text box, and V_ComboCerrado stops KeyUp from restarting the timer.
        If e.KeyCode = Keys.Escape Then
            V_ComboCerrado = True
            e.SuppressKeyPress = True
            txtBUS.Text = ""
            cmbBUS.prc_CierraItems()
        End If
    End Sub
    Private Sub txtBUS_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBUS.KeyUp
        ' An empty box closes the list and leaves the timer off, so no search runs for empty text.
        If txtBUS.Text = "" Then
            V_ComboCerrado = True
            cmbBUS.prc_CierraItems()
        End If

        If V_ComboCerrado = False Then
            Temporizador.Enabled = True
        End If
    End Sub
    Private Sub Temporizador_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Temporizador.Tick
        ' The timer is disabled first, so it fires once per pause in typing.
        Temporizador.Enabled = False
        prc_AplicaBusqueda()
    End Sub
    ''' <summary>
    ''' Fills cmbBUS with matches for the current text, then returns focus to the box so typing can
    ''' continue. mPerderFoco is cleared meanwhile so the LostFocus handler keeps the list open.
    ''' </summary>
    Public Sub prc_AplicaBusqueda()
        mPerderFoco = False
        cmbBUS.prc_MostrarItems(txtBUS.Text)
        txtBUS.Focus()
        mPerderFoco = True
    End Sub
    Private Sub cmbBUS_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbBUS.GotFocus
        ' Focus given to the combo is sent back to the text box, which stays the only input point.
        txtBUS.Focus()
    End Sub
    Private Sub cmbBUS_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbBUS.SelectedIndexChanged
        Try
            ' The flag blocks reentry, since clearing the text, closing the list and resetting
            ' SelectedIndex can raise this event again. Changes that arrive while the box is empty
            ' are ignored.
            If Not V_EnCmbBUS_SelectedIndexChanged AndAlso txtBUS.Text <> "" Then
                V_EnCmbBUS_SelectedIndexChanged = True
                Try
                txtBUS.Text = ""
                cmbBUS.prc_CierraItems()
                ' DoEvents lets the closed list and cleared box repaint before the chosen action
                ' runs.
                Application.DoEvents()
                Dim id As Integer = CInt(cmbBUS.Seleccionado)
                If id > 0 Then
                    ' IDs from 1000000 up are passed on as a new OpcionesMenu holding only the ID,
                    ' and smaller IDs are looked up and clicked as their ribbon item. Example:
                    ' 1000005 goes to prc_OpcionPulsada, while 42 clicks MiOpcion(42).Objeto. Zero
                    ' or negative IDs do nothing.
                    If id >= 1000000 Then
                        prc_OpcionPulsada(New OpcionesMenu With {.ID = id})
                    Else
                        Dim Opc As OpcionesMenu = MiOpcion(id)
                        prc_BotonClick(Opc.Objeto, New System.EventArgs)
                    End If
                End If
                Finally
                    V_EnCmbBUS_SelectedIndexChanged = False
                End Try
            End If
            ' Clearing the selection lets the same entry be picked again. Any error, such as a
            ' non-numeric Seleccionado, is swallowed.
            cmbBUS.SelectedIndex = -1
        Catch ex As Exception
        End Try
    End Sub
#End Region
#Region "Eventos del Ribbon"
    ''' <summary>
    ''' The ShortCut text only filters the options. The match is made against the control's own
    ''' ShortcutKeys, compared with KeyData, so modifiers must match too. The first match is clicked
    ''' and the key is marked handled, and item types other than these three buttons are skipped.
    ''' </summary>
    Public Sub Ribbon_KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        If ListaID IsNot Nothing Then
            Try
                For Each Opc As OpcionesMenu In From Opc1 In ListaID Where Opc1.ShortCut <> ""
                    If TypeOf Opc.Objeto Is RibbonButton Then
                        ' A Nothing Keys value is Keys.None, so buttons without a shortcut never
                        ' match.
                        If CType(Opc.Objeto, RibbonButton).ShortcutKeys <> Nothing Then
                            If CType(Opc.Objeto, RibbonButton).ShortcutKeys = e.KeyData Then
                                prc_BotonClick(Opc.Objeto, New System.EventArgs)
                                e.Handled = True
                                Exit For
                            End If
                        End If
                    ElseIf TypeOf Opc.Objeto Is RibbonToggleButton Then
                        If CType(Opc.Objeto, RibbonToggleButton).ShortcutKeys <> Nothing Then
                            If CType(Opc.Objeto, RibbonToggleButton).ShortcutKeys = e.KeyData Then
                                prc_BotonClick(Opc.Objeto, New System.EventArgs)
                                e.Handled = True
                                Exit For
                            End If
                        End If
                    ElseIf TypeOf Opc.Objeto Is RibbonSplitButton Then
                        If CType(Opc.Objeto, RibbonSplitButton).ShortcutKeys <> Nothing Then
                            If CType(Opc.Objeto, RibbonSplitButton).ShortcutKeys = e.KeyData Then
                                prc_BotonClick(Opc.Objeto, New System.EventArgs)
                                e.Handled = True
                                Exit For
                            End If
                        End If
                    End If
                Next
            Catch ex As Exception
            End Try
        End If
    End Sub
#End Region
#Region "Metodos usados desde el Formulario Padre"
#End Region

#Region "Enumerados para el desarrollo"
	''' <summary>
	''' Members have no explicit values, so they number from 0 in declared order and reordering them
	''' changes their values.
	''' </summary>
	Public Enum TabsVisibles
		Suite
		Contabilidad
		Gestion
		Laboral
		TPV
		GestorSOL
		EstimaSOL
		TictacFichaje
	End Enum
	''' <summary>
	''' Each member has an explicit, non-contiguous value, so declaration order doesn't affect the
	''' values and they can't be stepped through by adding one.
	''' </summary>
	Public Enum ContextTabs
		GestionArticulos = 15000
		GestionClientes = 15200
		GestionProveedores = 15400

		GestionPresupuestos = 15700
		GestionPedidosClientes = 15900
		GestionAlbaranes = 16100
		GestionFacturas = 16300
		GestionAbonos = 16500

		GestionPedidosProveedores = 16700
		GestionEntradas = 16900
		GestionFacturasRecibidas = 17100
		GestionDevoluciones = 17300

		GestionBienesInversion = 17500
		GestionLibroFacturasEmitidas = 17700
		GestionLibroFacturasRecibidas = 17900

        EstimaSOLFacturas = 18100

		GestionSII = 18300
		GestionTicketBAI = 18500

		ContabilidadEfectosCobrar = 35000
		ContabilidadEfectosPagar = 35200

		ContabilidadPresupuestosCuentasAsignacion = 37500

		LaboralTrabajadores = 43500
		LaboralTrabajadoresContratos = 44000
		LaboralNominas = 44500
		LaboralIncapacidadesTemporales = 45000
		LaboralAcumulados = 45500
		LaboralRetribucionesEspeciales = 46000
		LaboralAusencias = 46500

		GestionServicios = 53000

		GestionGastos = 55000

		GestionExpedientes = 55700

		Veriricacion = 71000
	End Enum
#End Region
End Class
