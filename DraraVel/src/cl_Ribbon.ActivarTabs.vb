' Switches the ribbon to one contextual tab group and moves keyboard shortcuts to it. The method
' works in two passes over the entries in ListaID. The first pass hides every contextual group
' except the requested one and clears shortcut keys on all items in each group's first tab. The
' second pass shows and selects the requested group, then restores shortcuts from the options that
' MiOpcion finds. Clearing everything first means that afterwards only items of the shown group
' carry shortcut keys.
Imports System.Windows.Forms
Partial Public Class cl_Ribbon
    Implements IDisposable

    ''' -----------------------------------------------------------------------------
    ''' <param name="IDTab"> Nombre del TabConlText a activar</param>
    ''' <remarks>
    ''' Activar un "RibbonTabContext"
    ''' </remarks>
    Public Sub prc_ActivaTabContext(ByVal IDTab As ContextTabs)
        ' A zero tab ID returns at once and leaves every group's visibility and shortcuts as they
        ' were.
        If IDTab = 0 Then Exit Sub 'Nothing
        ' Holds the option record for whichever ribbon item or sub-item is being matched. The same
        ' variable is overwritten on each lookup.
        Dim opc As OpcionesMenu
        ' Only entries typed as contextual tabs take part in this pass. The requested group is not
        ' skipped, so its own shortcuts are cleared here too and are set again below.
        For Each ID As OpcionesMenu In ListaID.Where(Function(x As OpcionesMenu) x.Tipo = OpcionesMenu.TipoControl.tTabContext)
            If ID.ID <> CInt(IDTab) Then ID.Objeto.visible = False
            If TypeOf ID.Objeto Is C1.Win.C1Ribbon.RibbonContextualTabGroup Then
                With CType(ID.Objeto, C1.Win.C1Ribbon.RibbonContextualTabGroup)
                    If .Tabs.Count > 0 Then
                        For Each grp As C1.Win.C1Ribbon.RibbonGroup In .Tabs.Item(0).Groups
                            For Each itm As C1.Win.C1Ribbon.RibbonItem In grp.Items
                                If TypeOf itm Is C1.Win.C1Ribbon.RibbonButton Then
                                    ' Continue For moves straight on to the next item in the group
                                    ' once a plain or toggle button has been cleared.
                                    CType(itm, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = Keys.None : Continue For
                                ElseIf TypeOf itm Is C1.Win.C1Ribbon.RibbonToggleButton Then
                                    CType(itm, C1.Win.C1Ribbon.RibbonToggleButton).ShortcutKeys = Keys.None : Continue For
                                ElseIf TypeOf itm Is C1.Win.C1Ribbon.RibbonSplitButton Then
                                    ' A split button loses both its own shortcut and the shortcuts
                                    ' of its child buttons. A menu, handled next, only has its
                                    ' child buttons cleared.
                                    DirectCast(itm, C1.Win.C1Ribbon.RibbonSplitButton).ShortcutKeys = Keys.None
                                    For Each item As Object In CType(itm, C1.Win.C1Ribbon.RibbonSplitButton).Items
                                        If TypeOf item Is C1.Win.C1Ribbon.RibbonButton Then
                                            CType(item, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = Keys.None
                                        End If
                                    Next
                                ElseIf TypeOf itm Is C1.Win.C1Ribbon.RibbonMenu Then
                                    For Each item As Object In CType(itm, C1.Win.C1Ribbon.RibbonMenu).Items
                                        If TypeOf item Is C1.Win.C1Ribbon.RibbonButton Then
                                            CType(item, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = Keys.None
                                        End If
                                    Next
                                End If
                            Next
                        Next
                    End If
                End With
            End If
        Next
        ' ListaID must contain an entry whose ID equals IDTab. Otherwise there is no element to
        ' read and the next line cannot run.
        Dim op As OpcionesMenu = ListaID.Where(Function(ID As OpcionesMenu) ID.ID = CInt(IDTab)).Take(1)(0)
        op.Objeto.visible = True
        ' Objeto is late-bound here, so the group needs at least one tab for Tabs(0) to resolve.
        op.Objeto.Tabs(0).Selected = True
        If TypeOf op.Objeto Is C1.Win.C1Ribbon.RibbonContextualTabGroup Then
            With CType(op.Objeto, C1.Win.C1Ribbon.RibbonContextualTabGroup)
                If .Tabs.Count > 0 Then
                    For Each grp As C1.Win.C1Ribbon.RibbonGroup In .Tabs.Item(0).Groups
                        For Each itm As C1.Win.C1Ribbon.RibbonItem In grp.Items
                            ' An item name starting with "s" is looked up by the number that
                            ' follows it. For example, "s25" becomes MiOpcion(25). Any other name
                            ' is looked up as a string. After the "s", the name must convert with
                            ' CInt.
                            If Left(itm.Name, 1) = "s" Then
                                opc = MiOpcion(CInt(Right(itm.Name, itm.Name.Length - 1)))
                            Else
                                opc = MiOpcion(itm.Name)
                            End If

                            ' Items with no matching option keep the Keys.None set in the first
                            ' pass. Child items of split buttons and menus are only visited when
                            ' their parent item has a matching option.
                            If opc.Objeto IsNot Nothing Then
                                ' An empty ShortCut leaves the item with no shortcut.
                                If opc.ShortCut <> "" Then
                                    If TypeOf itm Is C1.Win.C1Ribbon.RibbonButton Then
                                        CType(itm, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = fnc_ShortCutKeys(opc.ShortCut)
                                    ElseIf TypeOf itm Is C1.Win.C1Ribbon.RibbonToggleButton Then
                                        CType(itm, C1.Win.C1Ribbon.RibbonToggleButton).ShortcutKeys = fnc_ShortCutKeys(opc.ShortCut)
                                    ElseIf TypeOf itm Is C1.Win.C1Ribbon.RibbonSplitButton Then
                                        CType(itm, C1.Win.C1Ribbon.RibbonSplitButton).ShortcutKeys = fnc_ShortCutKeys(opc.ShortCut)
                                    End If
                                End If
                                ' Child buttons get their own lookup, even when the parent split
                                ' button or menu has no shortcut of its own.
                                If TypeOf itm Is C1.Win.C1Ribbon.RibbonSplitButton Then
                                    For Each item As Object In CType(itm, C1.Win.C1Ribbon.RibbonSplitButton).Items
                                        If TypeOf item Is C1.Win.C1Ribbon.RibbonButton Then
                                            ' Uses the same "s"-prefix rule as the parent items,
                                            ' so "s7" is looked up as option 7.
                                            If Left(item.Name, 1) = "s" Then
                                                opc = MiOpcion(CInt(Right(item.Name, item.Name.Length - 1)))
                                            Else
                                                opc = MiOpcion(item.Name)
                                            End If

                                            If opc.Objeto IsNot Nothing Then
                                                If opc.ShortCut <> "" Then
                                                    CType(item, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = fnc_ShortCutKeys(opc.ShortCut)
                                                End If
                                            End If
                                        End If
                                    Next
                                ElseIf TypeOf itm Is C1.Win.C1Ribbon.RibbonMenu Then
                                    For Each item As Object In CType(itm, C1.Win.C1Ribbon.RibbonMenu).Items
                                        If TypeOf item Is C1.Win.C1Ribbon.RibbonButton Then
                                            ' Menu child buttons follow the same lookup and
                                            ' assignment as split button children, but the menu
                                            ' item itself is never given a shortcut.
                                            If Left(item.Name, 1) = "s" Then
                                                opc = MiOpcion(CInt(Right(item.Name, item.Name.Length - 1)))
                                            Else
                                                opc = MiOpcion(item.Name)
                                            End If
                                            If opc.Objeto IsNot Nothing Then
                                                If opc.ShortCut <> "" Then
                                                    CType(item, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = fnc_ShortCutKeys(opc.ShortCut)
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    Next
                End If
            End With
        End If
    End Sub
End Class
