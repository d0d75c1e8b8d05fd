' Manages the ribbon's contextual tabs and the search box colour, all through state held elsewhere
' in the class: ListaID, UltimoTabVisible, MiRibbon, MostrarID, panBUS and txtBUS. Each ribbon
' item is matched to its menu option through MiOpcion. A name such as "s42" looks up option 42 by
' number, and any other name is looked up as text. prc_QuitaTabContext clears the shortcut keys of
' a contextual tab and then restores them on the tab shown before it. Tab captions are written and
' read back by "s"+ID, and the optional " (ID)" suffix is stripped before writing so it never
' doubles.
Partial Public Class cl_Ribbon : Implements IDisposable

    ''' <summary>
    ''' Hides the contextual tab group named by IDTab and clears the shortcut keys of its commands.
    ''' It then reselects the tab stored in UltimoTabVisible and puts that tab's shortcuts back.
    ''' Only the first group whose ID matches is used, and only the first tab of each group is
    ''' scanned.
    ''' </summary>
    Public Sub prc_QuitaTabContext(ByVal IDTab As ContextTabs)
        ' Take 1 with ElementAtOrDefault(0) yields the first ListaID entry whose ID equals IDTab,
        ' or the type's default when none matches.
        Dim MiTabContext As OpcionesMenu = (From id As OpcionesMenu In ListaID Where id.ID = IDTab Take 1).ElementAtOrDefault(0)
        Dim MiTab As OpcionesMenu
        If MiTabContext.Objeto IsNot Nothing Then
            ' Objeto is reached late-bound here and at Tabs(0) below, so these calls resolve at
            ' run time against whatever object the entry holds.
            MiTabContext.Objeto.visible = False
            If TypeOf (MiTabContext.Objeto) Is C1.Win.C1Ribbon.RibbonContextualTabGroup Then
                If CType(MiTabContext.Objeto, C1.Win.C1Ribbon.RibbonContextualTabGroup).Tabs.Count > 0 Then
                    For Each MiGroup As C1.Win.C1Ribbon.RibbonGroup In MiTabContext.Objeto.Tabs(0).Groups
                        For Each MiItem As C1.Win.C1Ribbon.RibbonItem In MiGroup.Items
                            If Microsoft.VisualBasic.Left(MiItem.Name, 1) = "s" Then
                                ' CInt of the text after the "s" must succeed. A name like "sAB"
                                ' throws, and this first pass sits outside the Try, so the
                                ' exception reaches the caller.
                                MiTab = MiOpcion(CInt(Microsoft.VisualBasic.Right(MiItem.Name, MiItem.Name.Length - 1)))
                            Else
                                MiTab = MiOpcion(MiItem.Name)
                            End If
                            If MiTab.Objeto IsNot Nothing Then
                                ' Only items whose option has a non-empty ShortCut are cleared,
                                ' which matches the items the restore pass below gives keys to.
                                If MiTab.ShortCut <> "" Then
                                    If TypeOf (MiItem) Is C1.Win.C1Ribbon.RibbonButton Then
                                        CType(MiItem, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = Keys.None
                                    ElseIf TypeOf (MiItem) Is C1.Win.C1Ribbon.RibbonToggleButton Then
                                        CType(MiItem, C1.Win.C1Ribbon.RibbonToggleButton).ShortcutKeys = Keys.None
                                    ElseIf TypeOf (MiItem) Is C1.Win.C1Ribbon.RibbonSplitButton Then
                                        CType(MiItem, C1.Win.C1Ribbon.RibbonSplitButton).ShortcutKeys = Keys.None
                                    End If
                                End If
                                ' Split buttons and menus hold their own child buttons, each with
                                ' its own option and shortcut. Only RibbonButton children are
                                ' handled, and other child types are skipped.
                                If TypeOf (MiItem) Is C1.Win.C1Ribbon.RibbonSplitButton Then
                                    For Each MiBoton In CType(MiItem, C1.Win.C1Ribbon.RibbonSplitButton).Items
                                        If TypeOf (MiBoton) Is C1.Win.C1Ribbon.RibbonButton Then
                                            If Microsoft.VisualBasic.Left(MiBoton.Name, 1) = "s" Then
                                                MiTab = MiOpcion(CInt(Microsoft.VisualBasic.Right(MiBoton.Name, MiBoton.Name.Length - 1)))
                                            Else
                                                MiTab = MiOpcion(MiBoton.Name)
                                            End If
                                            If MiTab.Objeto IsNot Nothing Then
                                                If MiTab.ShortCut <> "" Then
                                                    CType(MiBoton, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = Keys.None
                                                End If
                                            End If
                                        End If
                                    Next
                                ElseIf TypeOf (MiItem) Is C1.Win.C1Ribbon.RibbonMenu Then
                                    For Each MiBoton In CType(MiItem, C1.Win.C1Ribbon.RibbonMenu).Items
                                        If TypeOf (MiBoton) Is C1.Win.C1Ribbon.RibbonButton Then
                                            If Microsoft.VisualBasic.Left(MiBoton.Name, 1) = "s" Then
                                                MiTab = MiOpcion(CInt(Microsoft.VisualBasic.Right(MiBoton.Name, MiBoton.Name.Length - 1)))
                                            Else
                                                MiTab = MiOpcion(MiBoton.Name)
                                            End If
                                            If MiTab.Objeto IsNot Nothing Then
                                                If MiTab.ShortCut <> "" Then
                                                    CType(MiBoton, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = Keys.None
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    Next
                End If
            End If
        End If

        ' Every failure from here on, including a bad "s" name or a missing tab, is swallowed, so
        ' the hide above still stands even when restoring fails.
        Try
            Dim MiPestaña As OpcionesMenu
            ' UltimoTabVisible holds an option Nombre, not an ID, so the previous tab is found by
            ' name.
            MiPestaña = (From id As OpcionesMenu In ListaID Where id.Nombre = UltimoTabVisible Take 1).ElementAtOrDefault(0)
            Dim MiRibbonTab As C1.Win.C1Ribbon.RibbonTab = Nothing
            ' The stored entry may be a plain tab or a contextual group. For a group, its first
            ' tab is used, and a group with no tabs leaves MiRibbonTab as Nothing and nothing is
            ' restored.
            If TypeOf (MiPestaña.Objeto) Is C1.Win.C1Ribbon.RibbonTab Then
                MiRibbonTab = CType(MiPestaña.Objeto, C1.Win.C1Ribbon.RibbonTab)
            ElseIf TypeOf (MiPestaña.Objeto) Is C1.Win.C1Ribbon.RibbonContextualTabGroup Then
                If CType(MiPestaña.Objeto, C1.Win.C1Ribbon.RibbonContextualTabGroup).Tabs.Count > 0 Then
                    MiRibbonTab = CType(MiPestaña.Objeto, C1.Win.C1Ribbon.RibbonContextualTabGroup).Tabs(0)
                End If
            End If
            ' The tab is selected before its shortcuts are reassigned.
            If MiRibbonTab IsNot Nothing Then MiRibbonTab.Selected = True
            ' The restore pass runs only when Err.Number is 0 at this point.
            If Err.Number = 0 Then
                If MiRibbonTab IsNot Nothing Then
                        For Each MiGroup As C1.Win.C1Ribbon.RibbonGroup In MiRibbonTab.Groups
                            For Each MiItem As C1.Win.C1Ribbon.RibbonItem In MiGroup.Items
                                If Microsoft.VisualBasic.Left(MiItem.Name, 1) = "s" Then
                                    MiTab = MiOpcion(CInt(Microsoft.VisualBasic.Right(MiItem.Name, MiItem.Name.Length - 1)))
                                Else
                                    MiTab = MiOpcion(MiItem.Name)
                                End If
                                If MiTab.Objeto IsNot Nothing Then
                                    If MiTab.ShortCut <> "" Then
                                        If TypeOf (MiItem) Is C1.Win.C1Ribbon.RibbonButton Then
                                            ' The option's ShortCut text is turned into a key
                                            ' value by fnc_ShortCutKeys. Only the three button
                                            ' types that expose ShortcutKeys get one.
                                            CType(MiItem, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = fnc_ShortCutKeys(MiTab.ShortCut)
                                        ElseIf TypeOf (MiItem) Is C1.Win.C1Ribbon.RibbonToggleButton Then
                                            CType(MiItem, C1.Win.C1Ribbon.RibbonToggleButton).ShortcutKeys = fnc_ShortCutKeys(MiTab.ShortCut)
                                        ElseIf TypeOf (MiItem) Is C1.Win.C1Ribbon.RibbonSplitButton Then
                                            CType(MiItem, C1.Win.C1Ribbon.RibbonSplitButton).ShortcutKeys = fnc_ShortCutKeys(MiTab.ShortCut)
                                        End If
                                    End If
                                    ' The children of split buttons and menus get their shortcuts
                                    ' back in the same way they were cleared in the hide pass.
                                    If TypeOf (MiItem) Is C1.Win.C1Ribbon.RibbonSplitButton Then
                                        For Each MiBoton As C1.Win.C1Ribbon.RibbonItem In CType(MiItem, C1.Win.C1Ribbon.RibbonSplitButton).Items
                                            If TypeOf (MiBoton) Is C1.Win.C1Ribbon.RibbonButton Then
                                                If Microsoft.VisualBasic.Left(MiBoton.Name, 1) = "s" Then
                                                    MiTab = MiOpcion(CInt(Microsoft.VisualBasic.Right(MiBoton.Name, MiBoton.Name.Length - 1)))
                                                Else
                                                    MiTab = MiOpcion(MiBoton.Name)
                                                End If
                                                If MiTab.Objeto IsNot Nothing Then
                                                    If MiTab.ShortCut <> "" Then
                                                        CType(MiBoton, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = fnc_ShortCutKeys(MiTab.ShortCut)
                                                    End If
                                                End If
                                            End If
                                        Next
                                    ElseIf TypeOf (MiItem) Is C1.Win.C1Ribbon.RibbonMenu Then
                                        For Each MiBoton In CType(MiItem, C1.Win.C1Ribbon.RibbonMenu).Items
                                            If TypeOf (MiBoton) Is C1.Win.C1Ribbon.RibbonButton Then
                                                If Microsoft.VisualBasic.Left(MiBoton.Name, 1) = "s" Then
                                                    MiTab = MiOpcion(CInt(Microsoft.VisualBasic.Right(MiBoton.Name, MiBoton.Name.Length - 1)))
                                                Else
                                                    MiTab = MiOpcion(MiBoton.Name)
                                                End If
                                                If MiTab.Objeto IsNot Nothing Then
                                                    If MiTab.ShortCut <> "" Then
                                                        CType(MiBoton, C1.Win.C1Ribbon.RibbonButton).ShortcutKeys = fnc_ShortCutKeys(MiTab.ShortCut)
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                            Next
                        Next
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets the caption of the contextual tab whose Name or ID is "s" followed by ID; for example,
    ''' ID 42 matches "s42". Only the first match is changed.
    ''' </summary>
    ''' <summary>
    ''' Texto without the " (ID)" suffix that MostrarID adds to captions, so a caption read back and
    ''' written again gets the suffix only once.
    ''' </summary>
    Friend Shared Function fnc_SinSufijoID(ByVal Texto As String, ByVal ID As Integer) As String
        ' For ID 7 the suffix is " (7)", so "Ventas (7)" becomes "Ventas". When MostrarID is off
        ' or Texto is Nothing, the text comes back unchanged.
        Dim Sufijo As String = " (" & ID & ")"
        If MostrarID AndAlso Texto IsNot Nothing AndAlso Texto.EndsWith(Sufijo) Then Return Texto.Substring(0, Texto.Length - Sufijo.Length)
        Return Texto
    End Function

    ''' <summary>
    ''' An ID of 0 is ignored. All contextual groups are searched in order, and a tab matches when
    ''' its Name or its ID equals "s"&amp;ID. The first match ends the search, and when nothing
    ''' matches, nothing changes.
    ''' </summary>
    Public Sub prc_PonerTextoTabContext(ByVal ID As Integer, ByVal Texto As String)
        Dim MiTab As C1.Win.C1Ribbon.RibbonContextualTabGroup
        If ID = 0 Then Exit Sub
        ' Text read back through prc_LeerTextoTabContext carries the suffix. Without this strip,
        ' writing it again would give "Ventas (7) (7)".
        Texto = fnc_SinSufijoID(Texto, ID)
        For K As Integer = 0 To MiRibbon.ContextualTabGroups.Count - 1
            MiTab = MiRibbon.ContextualTabGroups(K)
            For Each FilaTab In MiTab.Tabs
                If FilaTab.Name = "s" & ID.ToString OrElse FilaTab.ID = "s" & ID.ToString Then
                    ' Only the tab caption gets the suffix, and the group caption keeps the plain
                    ' text. For ID 7, "Ventas" and MostrarID on, the tab reads "Ventas (7)" and
                    ' the group reads "Ventas".
                    FilaTab.Text = Texto & IIf(MostrarID, " (" & ID.ToString & ")", "")
                    MiTab.Text = Texto
                    Exit Sub
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Texto is ByRef and keeps its incoming value when ID is 0 or no tab matches. When the caption
    ''' is found, it is returned as shown, suffix included.
    ''' </summary>
    Public Sub prc_LeerTextoTabContext(ByVal ID As Integer, ByRef Texto As String)
        Dim MiTab As C1.Win.C1Ribbon.RibbonContextualTabGroup
        If ID = 0 Then Exit Sub
        For K As Integer = 0 To MiRibbon.ContextualTabGroups.Count - 1
            MiTab = MiRibbon.ContextualTabGroups(K)
            For Each FilaTab In MiTab.Tabs
                If FilaTab.Name = "s" & ID.ToString OrElse FilaTab.ID = "s" & ID.ToString Then
                    Texto = FilaTab.Text
                    Exit Sub
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' ColorText is expected as "R;G;B", for example "255;240;200", which gives an opaque colour
    ''' with those three channels.
    ''' </summary>
    Public Sub prc_FondotxtBUS(ByVal ColorText As String)
        Try
            ' Fewer than three parts makes the indexing below throw, and the Catch swallows it,
            ' leaving all colours as they were.
            Dim colores As String() = ColorText.Split(New Char() {";"})
            ' The parts are strings and are converted to integers when passed to FromArgb. A
            ' non-numeric part, or a value outside 0 to 255, throws and is swallowed in the same
            ' way. The colours are reassigned only when the panel's colour actually differs.
            If panBUS.BackColor <> System.Drawing.Color.FromArgb(colores(0).ToString, colores(1).ToString, colores(2).ToString) Then
                panBUS.BackColor = System.Drawing.Color.FromArgb(colores(0).ToString, colores(1).ToString, colores(2).ToString)
                Me.txtBUS.BackColor = System.Drawing.Color.FromArgb(colores(0).ToString, colores(1).ToString, colores(2).ToString)
                ' The Tag keeps the colour as its ARGB integer, alongside the panel and text box
                ' backgrounds set just above.
                Me.txtBUS.Tag = System.Drawing.Color.FromArgb(colores(0).ToString, colores(1).ToString, colores(2).ToString).ToArgb
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
