' Adds cleanup and lookup members to the ribbon wrapper, working over the list of menu options in
' ListaID whose Objeto holds the live C1 ribbon item. Lookups by numeric ID or by name go through
' the two MiOpcion overloads, and the indexers and the Activo, Texto, Presionado and Visible
' properties build on them. These properties read or write the item's members late-bound and turn
' a missing option or any error into a default value or a silent no-op. Dispose must run last: it
' unhooks every handler, disposes images, items and the ribbon, then sets the collections to
' Nothing.
Imports System.ComponentModel
Imports C1.Win.C1Ribbon

Partial Public Class cl_Ribbon
    Implements IDisposable

#Region " Declaracion de Variables "

#End Region

#Region " Destructores "

    ' Public implementation of Dispose pattern callable by consumers. 
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs the managed cleanup, then suppresses finalization because nothing is left for a
        ' finalizer to do.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' With Disposing False the managed cleanup is skipped, but the flag is still set.
    ''' </summary>
    Public Sub Dispose(ByVal Disposing As Boolean)
        ' A repeated call returns here, so collections already set to Nothing below are never
        ' cleared twice.
        If Me.Disposed Then
            Return
        End If
        If Disposing Then
            ' Free any other managed objects here. 
            handle.Dispose()

            'Descarga los Controles de la Vista
            Dim Vista As C1.Win.C1Ribbon.RibbonGroup
            ' Walks tabs, then groups, then items, removing each handler by the same delegate
            ' target it was attached with, so the form no longer keeps the handler objects alive.
            Dim Control As C1.Win.C1Ribbon.RibbonItem

            For Each Pestania As C1.Win.C1Ribbon.RibbonTab In MiRibbon.Tabs
                RemoveHandler Pestania.Select, AddressOf prc_TabSeleccionada
                For Each Vista In Pestania.Groups
                    RemoveHandler Vista.DialogLauncherClick, AddressOf prc_BotonClick
                    For Each Control In Vista.Items
                        ' Color pickers have no handlers or images to release here, so they are
                        ' passed over.
                        If TypeOf Control Is RibbonColorPicker Then
                            Continue For
                        ElseIf TypeOf Control Is RibbonEditBox Then
                            RemoveHandler CType(Control, RibbonEditBox).KeyPress, AddressOf prc_MiTipoConsulta_KeyPress
                        ElseIf TypeOf Control Is RibbonButton Then
                            RemoveHandler CType(Control, RibbonButton).Click, AddressOf prc_BotonClick
                            ' Small and large images are disposed per item; both are checked,
                            ' since either may be unset.
                            If Control.SmallImage IsNot Nothing Then Control.SmallImage.Dispose()
                            If Control.LargeImage IsNot Nothing Then Control.LargeImage.Dispose()
                        ElseIf TypeOf Control Is RibbonToggleButton Then
                            RemoveHandler CType(Control, RibbonButton).Click, AddressOf prc_BotonClick
                            If Control.SmallImage IsNot Nothing Then Control.SmallImage.Dispose()
                            If Control.LargeImage IsNot Nothing Then Control.LargeImage.Dispose()
                        ElseIf TypeOf Control Is RibbonSplitButton Then
                            RemoveHandler Control.MouseEnter, AddressOf prc_MouseEnterSplit
                            RemoveHandler Control.MouseLeave, AddressOf prc_MouseLeaveSplit
                            RemoveHandler CType(Control, RibbonSplitButton).Click, AddressOf prc_BotonClick
                            RemoveHandler CType(Control, RibbonSplitButton).DropDown, AddressOf prc_DropDownSplit
                            If Control.SmallImage IsNot Nothing Then Control.SmallImage.Dispose()
                            If Control.LargeImage IsNot Nothing Then Control.LargeImage.Dispose()
                            ' Buttons inside a split button carry their own click, draw and
                            ' measure handlers and images, so they are released one level deeper.
                            For Each ItemSplit In CType(Control, RibbonSplitButton).Items
                                If TypeOf ItemSplit Is RibbonButton Then
                                    RemoveHandler CType(ItemSplit, RibbonButton).Click, AddressOf prc_BotonClick
                                    RemoveHandler CType(ItemSplit, RibbonButton).DrawItem, AddressOf prc_DibujaBotonEnSplit
                                    RemoveHandler CType(ItemSplit, RibbonButton).MeasureItem, AddressOf prc_DibujaBotonEnSplit
                                    If CType(ItemSplit, RibbonButton).SmallImage IsNot Nothing Then CType(ItemSplit, RibbonButton).SmallImage.Dispose()
                                    If CType(ItemSplit, RibbonButton).LargeImage IsNot Nothing Then CType(ItemSplit, RibbonButton).LargeImage.Dispose()
                                End If
                            Next
                        ElseIf TypeOf Control Is RibbonMenu Then
                            RemoveHandler CType(Control, RibbonMenu).DropDown, AddressOf prc_DropDownMenu
                            RemoveHandler CType(Control, RibbonMenu).MouseEnter, AddressOf prc_MouseEnterSplit
                            RemoveHandler CType(Control, RibbonMenu).MouseLeave, AddressOf prc_MouseLeaveSplit
                            If CType(Control, RibbonMenu).SmallImage IsNot Nothing Then CType(Control, RibbonMenu).SmallImage.Dispose()
                            If CType(Control, RibbonMenu).LargeImage IsNot Nothing Then CType(Control, RibbonMenu).LargeImage.Dispose()
                            ' Menus are released the same way as split buttons, including the
                            ' buttons they contain.
                            For Each ItemSplit In CType(Control, RibbonMenu).Items
                                If TypeOf ItemSplit Is RibbonButton Then
                                    RemoveHandler CType(ItemSplit, RibbonButton).Click, AddressOf prc_BotonClick
                                    RemoveHandler CType(ItemSplit, RibbonButton).DrawItem, AddressOf prc_DibujaBotonEnSplit
                                    RemoveHandler CType(ItemSplit, RibbonButton).MeasureItem, AddressOf prc_DibujaBotonEnSplit
                                    If CType(ItemSplit, RibbonButton).SmallImage IsNot Nothing Then CType(ItemSplit, RibbonButton).SmallImage.Dispose()
                                    If CType(ItemSplit, RibbonButton).LargeImage IsNot Nothing Then CType(ItemSplit, RibbonButton).LargeImage.Dispose()
                                End If
                            Next
                        End If
                    Next
                Next
            Next

            'Descarga los datos del menu
            For Each Dato In ListaID
                ' Each option is handled in its own Try, so a failing Dispose on one item does not
                ' stop the rest of the list.
                Try

                    If Dato.Objeto IsNot Nothing Then
                        ' Tabs and groups are skipped here and left to the ClearAndDisposeTabs
                        ' call on the ribbon below.
                        If Not TypeOf Dato.Objeto Is RibbonTab AndAlso Not TypeOf Dato.Objeto Is RibbonGroup Then Dato.Objeto.dispose()
                    End If

                Catch ex As Exception
                End Try
            Next

            'Descarga el Ribbon del Formulario
            MiRibbon.Tabs.ClearAndDisposeTabs()
            ' The ribbon is disposed only after its tabs have been cleared and disposed.
            MiRibbon.Dispose()

            'Descarga la Colección de ID
            F_IDAux.Clear()
            ' Once the collections are Nothing, MiOpcion can no longer search, so lookups must not
            ' be made after Dispose.
            F_IDAux = Nothing
            F_ID.Clear()
            F_ID = Nothing

            ListaID.Clear()
            ListaID = Nothing

        End If
        ' Set the Disposed flag to True. 
        Disposed = True
    End Sub

#End Region

#Region " Metodos de Busqueda "

    ''' <summary>
    ''' Returns the first option in list order whose ID matches, or Nothing when none does; if IDs
    ''' repeat, later entries are never reached.
    ''' </summary>
    Private Function MiOpcion(ByVal ID As Integer) As OpcionesMenu

        Return ListaID.Where(Function(x) x.ID = ID).Take(1).ElementAtOrDefault(0)

    End Function

    ''' <summary>
    ''' Same search by name, with an exact, case-sensitive string comparison.
    ''' </summary>
    Private Function MiOpcion(ByVal Nombre As String) As OpcionesMenu

        Return ListaID.Where(Function(x) x.Nombre = Nombre).Take(1).ElementAtOrDefault(0)

    End Function

#End Region

#Region " Control Ribbon Indice "

    ''' <summary>
    ''' Default property, so instance(12) yields the option record or Nothing; unlike the properties
    ''' below, it catches no error.
    ''' </summary>
    Default Public ReadOnly Property OpcionMenu(ByVal ID As Integer) As OpcionesMenu
        Get
            Return MiOpcion(ID)
        End Get
    End Property

    Default Public ReadOnly Property OpcionMenu(ByVal Nombre As String) As OpcionesMenu
        Get
            Return MiOpcion(Nombre)
        End Get
    End Property

#End Region

#Region " Control Ribbon por ID "

    ''' <summary>
    ''' Wraps the found option in a new Clase_BotonRibbon on every read, and passes Nothing to it
    ''' when the ID is absent.
    ''' </summary>
    Public ReadOnly Property Control(ByVal ID As Integer) As Clase_BotonRibbon
        Get
            Return New Clase_BotonRibbon(MiOpcion(ID))
        End Get
    End Property

    Public ReadOnly Property Control(ByVal Nombre As String) As Clase_BotonRibbon
        Get
            Return New Clase_BotonRibbon(MiOpcion(Nombre))
        End Get
    End Property


    ''' <summary>
    ''' An ID of 0 is treated as no option at all.
    ''' </summary>
    Public Property Activo(ByVal ID As Integer) As Boolean
        Get

            If ID = 0 Then Return False

            Try

                ' The Count check comes before MiOpcion, so an unknown ID yields False and the
                ' code never reads Objeto from Nothing.
                If ListaID.Where((Function(s) s.Id = ID)).Count = 0 Then Return False

                Return MiOpcion(ID).Objeto.enabled

            Catch ex As Exception
                ' Nothing converts to False for a Boolean, so any late-bound failure reads as
                ' disabled.
                Return Nothing
            End Try

        End Get

        Set(ByVal value As Boolean)

            If ID = 0 Then Exit Property

            Try

                ' Writes are ignored for unknown IDs and for any late-bound error.
                If ListaID.Where((Function(s) s.Id = ID)).Count > 0 Then MiOpcion(ID).Objeto.enabled = value

            Catch ex As Exception
            End Try

        End Set
    End Property

    Public Property Texto(ByVal ID As Integer) As String
        Get

            If ID = 0 Then Return ""

            Try

                ' Missing options and errors both read as an empty string.
                If ListaID.Where((Function(s) s.Id = ID)).Count = 0 Then Return ""

                Return MiOpcion(ID).Objeto.text

            Catch ex As Exception
                Return ""
            End Try

        End Get

        Set(ByVal value As String)

            If ID = 0 Then Exit Property

            Try

                If ListaID.Where((Function(s) s.Id = ID)).Count > 0 Then

                    Dim Opcion = MiOpcion(ID).Objeto

                    ' Skipped when Text is empty, because String.Replace throws when the old value
                    ' is empty.
                    If Opcion.Text <> "" Then
                        ' Must run before Text changes, since it searches for the old caption:
                        ' with Text "Guardar", Tooltip "Guardar (Ctrl+G)" and value "Grabar", the
                        ' tooltip becomes "Grabar (Ctrl+G)".
                        Opcion.Tooltip = Opcion.Tooltip.ToString.Replace(Opcion.Text, value)
                    End If

                    Opcion.Text = value
                    Opcion.description = value

                    'Para remplazar elementos de la versión Lite
                    If MiOpcion(ID).RepetirEnSplit Then
                        If TypeOf Opcion Is RibbonSplitButton Then
                            With DirectCast(Opcion, RibbonSplitButton)
                                If .Items.Contains("s" & ID) Then
                                    If TypeOf (.Items.Item("s" & ID)) Is RibbonButton Then
                                        ' For ID 12, the item "s12" gets the text value + " (12)"
                                        ' when MostrarID is set, or just value otherwise; its
                                        ' description stays the bare value.
                                        DirectCast(.Items.Item("s" & ID), RibbonButton).Text = value & IIf(MostrarID, " (" & ID & ")", "")
                                        DirectCast(.Items.Item("s" & ID), RibbonButton).Description = value
                                    End If
                                End If
                            End With
                        End If
                    End If

                End If

            Catch ex As Exception

            End Try

        End Set
    End Property

#End Region

#Region " Control Ribbon por Nombre "

    ''' <summary>
    ''' The name-based setter changes only Text; the tooltip, the description and the split copy are
    ''' not updated as they are in the ID-based setter.
    ''' </summary>
    Public Property Texto(ByVal Nombre As String) As String
        Get

            If Nombre = "" Then Return ""

            Try

                If ListaID.Where((Function(s) s.Nombre = Nombre)).Count = 0 Then Return ""

                Return MiOpcion(Nombre).Objeto.text

            Catch ex As Exception
                Return ""
            End Try

        End Get

        Set(ByVal value As String)

            If Nombre = "" Then Exit Property

            Try

                If ListaID.Where((Function(s) s.Nombre = Nombre)).Count > 0 Then MiOpcion(Nombre).Objeto.Text = value

            Catch ex As Exception
            End Try

        End Set
    End Property

    Public Property Activo(ByVal Nombre As String) As Boolean
        Get

            ' An empty name is treated as no option.
            If Nombre = "" Then Return False

            Try
                If ListaID.Where((Function(s) s.Nombre = Nombre)).Count = 0 Then Return False

                Return MiOpcion(Nombre).Objeto.enabled

            Catch ex As Exception
                ' Clears only the local reference, and the getter then returns False.
                ex = Nothing
                Return Nothing
            End Try

        End Get

        Set(ByVal value As Boolean)

            If Nombre = "" Then Exit Property

            Try

                If ListaID.Where((Function(s) s.Nombre = Nombre)).Count > 0 Then MiOpcion(Nombre).Objeto.enabled = value

            Catch ex As Exception
            End Try

        End Set
    End Property

    ''' <summary>
    ''' Only toggle buttons, standalone or inside a popup, report a pressed state; every other type
    ''' reads False.
    ''' </summary>
    Public Property Presionado(ByVal Nombre As String) As Boolean
        Get

            If Nombre = "" Then Return False

            Try
                ' An unknown name makes MiOpcion return Nothing, so reading Tipo throws and the
                ' Catch returns False.
                With MiOpcion(Nombre)
                    If .Tipo = OpcionesMenu.TipoControl.tToggleButton Or .Tipo = OpcionesMenu.TipoControl.tToggleButtonEnPopUp Then
                        If Not .Objeto Is Nothing Then

                            ' The property is read only after fnc_TienePropiedad is given
                            ' "Pressed", and an item with no Parent is reported as not pressed.
                            If fnc_TienePropiedad(.Objeto, "Pressed") Then
                                If .Objeto.parent Is Nothing Then Return False
                                Return .Objeto.Pressed
                            Else
                                Return False
                            End If

                        Else
                            Return False
                        End If

                    Else
                        Return False
                    End If
                End With

            Catch ex As Exception
                Return False
            End Try

        End Get

        Set(ByVal value As Boolean)

            If Nombre = "" Then Exit Property

            Try
                With MiOpcion(Nombre)
                    ' The setter checks neither Objeto for Nothing nor the property's presence;
                    ' such failures are swallowed by the Catch.
                    If .Tipo = OpcionesMenu.TipoControl.tToggleButton Or .Tipo = OpcionesMenu.TipoControl.tToggleButtonEnPopUp Then
                        ' Items with no Parent are left unchanged.
                        If .Objeto.parent Is Nothing Then Exit Property
                        .Objeto.Pressed = value
                    End If
                End With

            Catch ex As Exception
            End Try

        End Set
    End Property

    Public Property Visible(ByVal ID As Integer) As Boolean
        Get

            If ID = 0 Then Return False

            Try

                ' Same pattern as Activo: ID 0, unknown IDs and errors all read False.
                If ListaID.Where((Function(s) s.Id = ID)).Count = 0 Then Return False

                Return MiOpcion(ID).Objeto.visible

            Catch ex As Exception
                Return Nothing
            End Try

        End Get

        Set(ByVal value As Boolean)

            If ID = 0 Then Exit Property

            Try

                ' Hides or shows the item late-bound; unknown IDs and errors leave it unchanged.
                If ListaID.Where((Function(s) s.Id = ID)).Count > 0 Then MiOpcion(ID).Objeto.visible = value

            Catch ex As Exception
            End Try

        End Set
    End Property

    Public Property Visible(ByVal Nombre As String) As Boolean
        Get

            If Nombre = "" Then Return False

            Try

                ' An empty name, an unknown name and any late-bound error all read False.
                If ListaID.Where((Function(s) s.Nombre = Nombre)).Count = 0 Then Return False

                Return MiOpcion(Nombre).Objeto.visible

            Catch ex As Exception
                Return Nothing
            End Try

        End Get
		Set(ByVal value As Boolean)
			' Same guard as the other name-based setters, written here as a positive If instead of
			' an early exit.
			If Nombre <> "" Then
				Try
					' The query form matches the same names as the Where calls used elsewhere.
					If (From id In ListaID Where id.Nombre = Nombre).Count > 0 Then
						' The property is set late-bound, so this line compiles only with
						' Option Strict Off. A failure is ignored.
						MiOpcion(Nombre).Objeto.visible = value
					End If
				Catch ex As Exception
					' SI HA DADO ERROR PASO AL SIGUIENTE
				End Try
			End If
		End Set
    End Property

#End Region

End Class
