' Wraps one OpcionesMenu entry and reads or writes the caption, description and tooltip of
' whichever C1 ribbon element its Objeto holds. Text, Description and ToolTip each test the
' element's runtime type in a fixed order. Each falls back to treating the element as a
' RibbonButton inside a Try, so types that don't match read as "" and writes to them are dropped.
' For split buttons marked RepetirEnSplit, the setters also update the dropdown item keyed "s" &
' ID. The ToolTip setter reads Description, so set Description first if the tooltip header should
' show the new value.
Imports alnoMex
Imports C1.Win.C1Ribbon

Public Class Clase_BotonRibbon
    ''' <summary>
    ''' Every property goes through this option: its Objeto picks the branch, and its ID supplies
    ''' the caption suffix and the split-item key.
    ''' </summary>
    Private MiOpcion As OpcionesMenu

    ''' <summary>
    ''' Stores the option as given, with no checks.
    ''' </summary>
    Public Sub New(ByRef Opcion As OpcionesMenu)
        MiOpcion = Opcion
    End Sub

    ''' <summary>
    ''' The getter returns the stored caption, including any " (ID)" suffix the setter added; the
    ''' setter drops that suffix from an incoming value before adding it, so reading and writing
    ''' back keeps a single suffix, e.g. "Ventas (12)" stays "Ventas (12)".
    ''' </summary>
    Public Property Text As String
        Get
            ' The first matching type wins, so order matters only where one ribbon class could
            ' satisfy two tests.
            If TypeOf (MiOpcion.Objeto) Is RibbonMenu Then
                Return CType(MiOpcion.Objeto, RibbonMenu).Text
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonSplitButton Then
                Return CType(MiOpcion.Objeto, RibbonSplitButton).Text
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonTab Then
                Return CType(MiOpcion.Objeto, RibbonTab).Text
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonGroup Then
                Return CType(MiOpcion.Objeto, RibbonGroup).Text
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonGroup Then 'Grupo
                Return CType(MiOpcion.Objeto, RibbonGroup).Text
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonEditBox Then
                Return CType(MiOpcion.Objeto, RibbonEditBox).Text
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonContextualTabGroup Then
                Return CType(MiOpcion.Objeto, RibbonContextualTabGroup).Text
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonToggleGroup Then
                ' Toggle groups have no caption here: the getter returns "" and the setter ignores
                ' the value.
                Return ""
            Else
                ' Any other element, including Nothing, is tried as a RibbonButton; a failed cast
                ' or null access is caught and yields "".
                Try
                    Return CType(MiOpcion.Objeto, RibbonButton).Text
                Catch ex As Exception
                    Return ""
                End Try
            End If

        End Get
        Set(value As String)
            ' With MostrarID off, "Ventas (12)" for ID 12 is stored as "Ventas", because the
            ' suffix is stripped and not added again.
            value = cl_Ribbon.fnc_SinSufijoID(value, MiOpcion.ID)
            If TypeOf (MiOpcion.Objeto) Is RibbonMenu Then
                ' IIf evaluates both arms, but the " (ID)" text is appended only when MostrarID is
                ' True; "Ventas" with ID 12 becomes "Ventas (12)".
                CType(MiOpcion.Objeto, RibbonMenu).Text = value & IIf(cl_Ribbon.MostrarID = True, " (" & MiOpcion.ID & ")", "")
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonSplitButton Then
                CType(MiOpcion.Objeto, RibbonSplitButton).Text = value & IIf(cl_Ribbon.MostrarID = True, " (" & MiOpcion.ID & ")", "")
                ' The split button's dropdown may hold a copy of the option as an item keyed "s" &
                ' ID. Its caption is kept equal to the button's.
                If MiOpcion.RepetirEnSplit Then
                    If CType(Objeto, RibbonSplitButton).Items.Contains("s" & CStr(MiOpcion.ID)) Then
                        ' The copy is updated only if that key exists and the item is a
                        ' RibbonButton; otherwise nothing happens.
                        If TypeOf (CType(Objeto, RibbonSplitButton).Items.Item("s" & CStr(MiOpcion.ID))) Is RibbonButton Then
                            CType(CType(Objeto, RibbonSplitButton).Items.Item("s" & CStr(MiOpcion.ID)), RibbonButton).Text = value & IIf(cl_Ribbon.MostrarID = True, " (" & MiOpcion.ID & ")", "")
                        End If
                    End If
                End If

            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonTab Then
                CType(MiOpcion.Objeto, RibbonTab).Text = value & IIf(cl_Ribbon.MostrarID = True, " (" & MiOpcion.ID & ")", "")
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonGroup Then
                CType(MiOpcion.Objeto, RibbonGroup).Text = value & IIf(cl_Ribbon.MostrarID = True, " (" & MiOpcion.ID & ")", "")
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonEditBox Then
                CType(MiOpcion.Objeto, RibbonEditBox).Text = value & IIf(cl_Ribbon.MostrarID = True, " (" & MiOpcion.ID & ")", "")
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonContextualTabGroup Then
                CType(MiOpcion.Objeto, RibbonContextualTabGroup).Text = value & IIf(cl_Ribbon.MostrarID = True, " (" & MiOpcion.ID & ")", "")
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonToggleGroup Then
                Return
            Else
                ' Fallback for other element types: any exception is swallowed, so the caption is
                ' left unchanged.
                Try
                    CType(MiOpcion.Objeto, RibbonButton).Text = value & IIf(cl_Ribbon.MostrarID = True, " (" & MiOpcion.ID & ")", "")
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property
    Public Property Description As String
        Get
            If TypeOf (MiOpcion.Objeto) Is RibbonMenu Then
                Return CType(MiOpcion.Objeto, RibbonMenu).Description
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonSplitButton Then
                Return CType(MiOpcion.Objeto, RibbonSplitButton).Description
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonTab Or TypeOf (MiOpcion.Objeto) Is RibbonGroup Or TypeOf (MiOpcion.Objeto) Is RibbonContextualTabGroup Then
                Return ""
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonEditBox Then
                Return CType(MiOpcion.Objeto, RibbonEditBox).Description
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonToggleGroup Then
                Return CType(MiOpcion.Objeto, RibbonToggleGroup).Description
            Else
                Try
                    Return CType(MiOpcion.Objeto, RibbonButton).Description
                Catch ex As Exception
                    Return ""
                End Try
            End If
        End Get
        Set(value As String)
            If TypeOf (MiOpcion.Objeto) Is RibbonMenu Then
                CType(MiOpcion.Objeto, RibbonMenu).Description = value
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonSplitButton Then
                CType(MiOpcion.Objeto, RibbonSplitButton).Description = value
                ' Same mirroring as in Text: the "s" & ID RibbonButton copy inside the split
                ' button gets the same description.
                If MiOpcion.RepetirEnSplit Then
                    If CType(Objeto, RibbonSplitButton).Items.Contains("s" & CStr(MiOpcion.ID)) Then
                        If TypeOf (CType(Objeto, RibbonSplitButton).Items.Item("s" & CStr(MiOpcion.ID))) Is RibbonButton Then
                            CType(CType(Objeto, RibbonSplitButton).Items.Item("s" & CStr(MiOpcion.ID)), RibbonButton).Description = value
                        End If
                    End If
                End If
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonTab Or TypeOf (MiOpcion.Objeto) Is RibbonGroup Or TypeOf (MiOpcion.Objeto) Is RibbonContextualTabGroup Then
                Return
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonEditBox Then
                CType(MiOpcion.Objeto, RibbonEditBox).Description = value
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonToggleGroup Then
                CType(MiOpcion.Objeto, RibbonToggleGroup).Description = value
            Else
                ' Unknown types are tried as RibbonButton; failures are ignored and no description
                ' is stored.
                Try
                    CType(MiOpcion.Objeto, RibbonButton).Description = value
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike Text, the getter returns the whole markup built by the setter. Writing a read value
    ''' back wraps it in a second layout.
    ''' </summary>
    Public Property ToolTip As String
        Get
            If TypeOf (MiOpcion.Objeto) Is RibbonMenu Then
                Return CType(MiOpcion.Objeto, RibbonMenu).ToolTip
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonSplitButton Then
                Return CType(MiOpcion.Objeto, RibbonSplitButton).ToolTip
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonTab Then
                Return CType(MiOpcion.Objeto, RibbonTab).ToolTip
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonGroup Then
                Return CType(MiOpcion.Objeto, RibbonGroup).ToolTip
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonEditBox Then
                Return CType(MiOpcion.Objeto, RibbonEditBox).ToolTip
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonContextualTabGroup Then
                Return CType(MiOpcion.Objeto, RibbonContextualTabGroup).ToolTip
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonToggleGroup Then
                Return CType(MiOpcion.Objeto, RibbonToggleGroup).ToolTip
            Else
                Try
                    Return CType(MiOpcion.Objeto, RibbonButton).ToolTip
                Catch ex As Exception
                    Return ""
                End Try
            End If
        End Get
        Set(value As String)
            ' Builds the tooltip: a bold header holding the current Description (taken from this
            ' class's getter, so "" for tabs and groups), then the value in an indented div, then
            ' an empty trailing table.
            Dim sValor As String = "<table><tr>" & _
                "    <td><parm></parm></td>" & _
                "    <td><b><parm>" & Description & "</parm></b></td>" & _
                "  </tr></table>" & _
                "  <parm></parm>" & _
                "  <div style='margin:1 12'><parm>" & _
                "    " & value & _
                "  </parm></div>" & _
                "  <parm></parm><table><tr>" & _
                "    <td><parm></parm></td>" & _
                "    <td><b><parm></parm></b></td>" & _
                "  </tr></table>"
            If TypeOf (MiOpcion.Objeto) Is RibbonMenu Then
                CType(MiOpcion.Objeto, RibbonMenu).ToolTip = sValor
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonSplitButton Then

                CType(MiOpcion.Objeto, RibbonSplitButton).ToolTip = sValor
                ' The generated markup, not the plain value, is copied to the split button's "s" &
                ' ID item, so both show the same tooltip.
                If MiOpcion.RepetirEnSplit Then
                    If TypeOf (Objeto) Is RibbonSplitButton Then
                        If CType(Objeto, RibbonSplitButton).Items.Contains("s" & CStr(MiOpcion.ID)) Then
                            If TypeOf (CType(Objeto, RibbonSplitButton).Items.Item("s" & CStr(MiOpcion.ID))) Is RibbonButton Then
                                CType(CType(Objeto, RibbonSplitButton).Items.Item("s" & CStr(MiOpcion.ID)), RibbonButton).ToolTip = sValor
                            End If
                        End If
                    End If
                End If
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonTab Then
                CType(MiOpcion.Objeto, RibbonTab).ToolTip = sValor
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonGroup Then
                CType(MiOpcion.Objeto, RibbonGroup).ToolTip = sValor
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonEditBox Then
                CType(MiOpcion.Objeto, RibbonEditBox).ToolTip = sValor
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonContextualTabGroup Then
                CType(MiOpcion.Objeto, RibbonContextualTabGroup).ToolTip = sValor
            ElseIf TypeOf (MiOpcion.Objeto) Is RibbonToggleGroup Then
                CType(MiOpcion.Objeto, RibbonToggleGroup).ToolTip = sValor
            Else
                ' Fallback as in the other setters: a failed cast leaves the tooltip unchanged
                ' with no error.
                Try
                    CType(MiOpcion.Objeto, RibbonButton).ToolTip = sValor
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property
    ''' <summary>
    ''' Plain pass-through to the option. Assigning another element changes which branch every other
    ''' property takes; nothing is copied over from the old element.
    ''' </summary>
    Public Property Objeto As Object
        Get
            Return MiOpcion.Objeto
        End Get
        Set(value As Object)
            MiOpcion.Objeto = value
        End Set
    End Property

End Class
