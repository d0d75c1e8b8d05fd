' Builds ribbon controls (buttons, combo boxes, edit boxes, numeric boxes, color pickers, labels)
' from OpcionesMenu records found by key in F_IDAux, and parses shortcut text into a Keys value.
' The fnc_Nuevo* builders read the record and copy its fields onto a new control. They also store
' the key in Tag, point the record's Objeto at the control and register the record in F_ID under
' that same key. The fnc_Crea* wrappers call a builder, add the result to a RibbonGroup and turn
' any exception into Nothing. F_IDAux must already hold the key, and MostrarID decides whether the
' record ID is appended to visible text.
Partial Public Class cl_Ribbon
    Implements IDisposable


    ''' <summary>
    ''' Parses a "+"-separated shortcut into Keys. The local Shift collects every modifier under
    ''' English and Spanish spellings, Ctrl holds an F1–F12 key and Extra holds any other key. A
    ''' later token overwrites an earlier one in Ctrl or Extra. Example: "Ctrl+Mayus+S" puts Control
    ''' Or Shift in Shift and Asc("S") = 83 = Keys.S in Extra, giving Control Or Shift Or S.
    ''' </summary>
    Public Function fnc_ShortCutKeys(ByVal ShortCut As String) As Keys
        ' In VB, Nothing compares equal to "", so a null argument also returns Keys.None here.
        If ShortCut = "" Then
            Return Keys.None
        End If
        ' Tokens are not trimmed. For "Ctrl + S" the tokens "Ctrl " and " S" both fall to Case
        ' Else, where Extra ends as Asc(" ") = 32. No modifier is recorded, so the result is
        ' Keys.None.
        Dim F() As String = ShortCut.Split(CChar("+"))
        Dim Tmp As Keys = Keys.None
        Dim Alt As Keys = Keys.None
        Dim Ctrl As Keys = Keys.None
        Dim Shift As Keys = Keys.None
        Dim Extra As Keys = Keys.None

        For X As Integer = 0 To F.Length - 1
            Select Case F(X)
                Case "Ctrl" : Shift = Shift Or Keys.Control
                Case "Control" : Shift = Shift Or Keys.Control
                Case "Alt" : Shift = Shift Or Keys.Alt
                Case "Mayus" : Shift = Shift Or Keys.Shift
                Case "Mayusculas" : Shift = Shift Or Keys.Shift
                Case "Mayuscula" : Shift = Shift Or Keys.Shift
                Case "Mayús" : Shift = Shift Or Keys.Shift
                Case "F1" : Ctrl = Keys.F1
                Case "F2" : Ctrl = Keys.F2
                Case "F3" : Ctrl = Keys.F3
                Case "F4" : Ctrl = Keys.F4
                Case "F5" : Ctrl = Keys.F5
                Case "F6" : Ctrl = Keys.F6
                Case "F7" : Ctrl = Keys.F7
                Case "F8" : Ctrl = Keys.F8
                Case "F9" : Ctrl = Keys.F9
                Case "F10" : Ctrl = Keys.F10
                Case "F11" : Ctrl = Keys.F11
                Case "F12" : Ctrl = Keys.F12
                Case "Insert" : Extra = Keys.Insert
                Case "Ins" : Extra = Keys.Insert
                Case "Insertar" : Extra = Keys.Insert
                Case "Supr" : Extra = Keys.Delete
                Case "Sup" : Extra = Keys.Delete
                Case "Enter" : Extra = Keys.Enter
                Case "Intro" : Extra = Keys.Return
            Case Else
                ' Asc takes the code of the token's first character, so an uppercase letter lines
                ' up with its Keys member. An empty token, as from "Ctrl+" or "++", makes Asc
                ' raise an error. Extra is then reset to Keys.None rather than keeping an earlier
                ' key.
                On Error Resume Next
                Extra = Asc(F(X))
            If Err.Number <> 0 Then
                Extra = Keys.None
            End If
        End Select
        Next

        ' Only these combinations produce a key: a modifier with a function key and/or another
        ' key, or a function key alone. "Alt+F4" gives Alt Or F4 and "F5" gives Keys.F5. "S" alone
        ' or "Ctrl" alone gives Keys.None. In "F5+S" the S is dropped and Keys.F5 is returned.
        If Shift <> Keys.None And Ctrl <> Keys.None And Extra <> Keys.None Then
            Tmp = Shift Or Ctrl Or Extra
        ElseIf Shift <> Keys.None And Ctrl <> Keys.None Then
            Tmp = Shift Or Ctrl
        ElseIf Shift <> Keys.None And Extra <> Keys.None Then
            Tmp = Shift Or Extra
        ElseIf Ctrl <> Keys.None Then
            Tmp = Ctrl
        End If

        Return Tmp

    End Function

    ''' <summary>
    ''' Returns the very reference it receives and makes no copy, so a record's Objeto and the
    ''' control returned by the builder are one instance.
    ''' </summary>
    Private Function fnc_Clonar(ByVal obj As Object) As Object
        fnc_Clonar = obj
    End Function

    ''' <summary>
    ''' Builds a button for the record under Clave and wires its Click to prc_BotonClick. TimBotones
    ''' is reset and started so the ticks spent here are added to TimBotonesSuma at the end. If an
    ''' exception leaves early, those ticks are not added.
    ''' </summary>
    Private Function fnc_NuevoBoton(ByVal Clave As String) As C1.Win.C1Ribbon.RibbonButton
        TimBotones.Reset()
        TimBotones.Start()

        Dim Tmp As New C1.Win.C1Ribbon.RibbonButton
        ' There is no guard around this lookup. Any exception from F_IDAux.Item leaves this
        ' function, and fnc_CreaBoton turns it into Nothing.
        Dim Db As OpcionesMenu = F_IDAux.Item(Clave)

        ' A numeric name gets an "s" prefix, so Nombre "105" becomes "s105". Any other name is
        ' used as it stands.
        If IsNumeric(Db.Nombre) Then
            Tmp.Name = "s" & Db.Nombre
        Else
            Tmp.Name = Db.Nombre
        End If

        ' The shortcut is only shown as text beside the button. No key binding is set here.
        If Db.ShortCut <> "" Then
            Tmp.ShortcutKeyDisplayString = Db.ShortCut
        End If

        ' With MostrarID on, description "Abrir" and ID 7 show as "Abrir (7)". IIf evaluates both
        ' branches, so Db.ID.ToString runs even when MostrarID is off.
        Tmp.Text = Db.Descripcion & IIf(MostrarID, " (" & Db.ID.ToString & ")", "")
        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).Description = Db.Descripcion
        ' The tooltip title is built from Db.Descripcion plus the shortcut in parentheses, not
        ' from Tmp.Text. Clearing the text for SoloIcono below therefore leaves it intact.
        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).ToolTip = fnc_ToolTip(Db.Descripcion & IIf(Db.ShortCut <> "", "  (" & Db.ShortCut & ") ", ""), Db.ToolTip)
        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).Visible = Db.Visible

        If Db.SoloIcono Then
            Tmp.Text = ""
        End If

        ' Each loaded image is cloned into the control and then disposed at once, so the control
        ' holds its own copy. The large image is loaded only when TamaIco is 1. Any failure is
        ' swallowed and the button keeps what was assigned before it, e.g. a small image without a
        ' large one.
        If Db.Icono <> "" Then
            Try
                Dim Ico As System.Drawing.Image = fnc_Imagen(Db.Icono, 0, True, True)
                CType(Tmp, C1.Win.C1Ribbon.RibbonItem).SmallImage = CType(Ico.Clone, System.Drawing.Image)
                Ico.Dispose()
                If Db.TamaIco = 1 Then
                    Ico = fnc_Imagen(Db.Icono, 1, True, False)
                    CType(Tmp, C1.Win.C1Ribbon.RibbonItem).LargeImage = CType(Ico.Clone, System.Drawing.Image)
                    Ico.Dispose()
                End If
            Catch ex As Exception
            End Try
        End If

        ' Tag carries Clave, the same key used for F_IDAux and F_ID.
        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).Tag = Clave

        AddHandler Tmp.Click, AddressOf prc_BotonClick
        Db.Objeto = fnc_Clonar(Tmp)

        ' F_ID keeps the first record added under a key. Building the same key again does not
        ' replace that entry.
        If Not F_ID.Contains(Clave) Then
            F_ID.Add(Db, Clave)
        End If

        TimBotonesSuma += TimBotones.ElapsedTicks
        Return Tmp
    End Function

    ''' <summary>
    ''' Returns the new button after adding it to Grupo, or Nothing on any exception, so callers
    ''' must check for Nothing. The button is registered in F_ID and wired before Add runs. If Add
    ''' throws, the record stays registered although the button is in no group.
    ''' </summary>
    Private Function fnc_CreaBoton(ByVal Grupo As C1.Win.C1Ribbon.RibbonGroup, ByVal Clave As String) As C1.Win.C1Ribbon.RibbonButton
        Try
            Dim Elemento As C1.Win.C1Ribbon.RibbonButton = fnc_NuevoBoton(Clave)
            Grupo.Items.Add(Elemento)
            fnc_CreaBoton = Elemento
        Catch ex As Exception
            fnc_CreaBoton = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as fnc_CreaBoton, for combo boxes.
    ''' </summary>
    Private Function fnc_CreaCombo(ByVal Grupo As C1.Win.C1Ribbon.RibbonGroup, ByVal Clave As String) As C1.Win.C1Ribbon.RibbonComboBox
        Try
            Dim Elemento As C1.Win.C1Ribbon.RibbonComboBox = fnc_NuevoCombo(Clave)
            Grupo.Items.Add(Elemento)
            fnc_CreaCombo = Elemento
        Catch ex As Exception
            fnc_CreaCombo = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as fnc_CreaBoton, for edit boxes.
    ''' </summary>
    Private Function fnc_CreaEditBox(ByVal Grupo As C1.Win.C1Ribbon.RibbonGroup, ByVal Clave As String) As C1.Win.C1Ribbon.RibbonEditBox
        Try
            Dim Elemento As C1.Win.C1Ribbon.RibbonEditBox = fnc_NuevoEditBox(Clave)
            Grupo.Items.Add(Elemento)
            fnc_CreaEditBox = Elemento
        Catch ex As Exception
            fnc_CreaEditBox = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as fnc_CreaBoton, for numeric boxes.
    ''' </summary>
    Private Function fnc_CreaNumBox(ByVal Grupo As C1.Win.C1Ribbon.RibbonGroup, ByVal Clave As String) As C1.Win.C1Ribbon.RibbonNumericBox
        Try
            Dim Elemento As C1.Win.C1Ribbon.RibbonNumericBox = fnc_NuevoNumBox(Clave)
            Grupo.Items.Add(Elemento)
            fnc_CreaNumBox = Elemento
        Catch ex As Exception
            fnc_CreaNumBox = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as fnc_CreaBoton, for color pickers.
    ''' </summary>
    Private Function fnc_CreaColorPicker(ByVal Grupo As C1.Win.C1Ribbon.RibbonGroup, ByVal Clave As String) As C1.Win.C1Ribbon.RibbonColorPicker
        Try
            Dim Elemento As C1.Win.C1Ribbon.RibbonColorPicker = fnc_NuevoColorPicker(Clave)
            Grupo.Items.Add(Elemento)
            fnc_CreaColorPicker = Elemento
        Catch ex As Exception
            fnc_CreaColorPicker = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds a caption label made from the record, then the edit box from fnc_NuevoTipoConsulta. The
    ''' label goes in first, so if the edit box fails the label stays in Grupo while Nothing is
    ''' returned. The label itself is neither stored in Objeto nor registered in F_ID.
    ''' </summary>
    Private Function fnc_CreaTipoConsulta(ByVal Grupo As C1.Win.C1Ribbon.RibbonGroup, ByVal Clave As String) As C1.Win.C1Ribbon.RibbonEditBox
        Try
            Dim Titulo As New C1.Win.C1Ribbon.RibbonLabel
            Dim Db As OpcionesMenu = F_IDAux.Item(Clave)

            If IsNumeric(Db.Nombre) Then Titulo.Name = "s" & Db.Nombre Else Titulo.Name = Db.Nombre
            Titulo.Text = Db.Descripcion & IIf(MostrarID, " (" & Db.ID.ToString & ")", "")
            Titulo.Visible = Db.Visible
            Titulo.Tag = Clave
            Grupo.Items.Add(Titulo)

            Dim Elemento As C1.Win.C1Ribbon.RibbonEditBox = fnc_NuevoTipoConsulta(Clave)
            Grupo.Items.Add(Elemento)
            Return Elemento
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the control the same way as fnc_NuevoBoton but without the timer, the Click handler
    ''' or a shortcut display string. The shortcut still appears in the tooltip title.
    ''' </summary>
    Private Function fnc_NuevoCombo(ByVal Clave As String) As C1.Win.C1Ribbon.RibbonComboBox
        Dim Tmp As New C1.Win.C1Ribbon.RibbonComboBox
        Dim Db As OpcionesMenu = F_IDAux.Item(Clave)
        If IsNumeric(Db.Nombre) Then
            Tmp.Name = "s" & Db.Nombre
        Else
            Tmp.Name = Db.Nombre
        End If
        Tmp.Text = Db.Descripcion & IIf(MostrarID, " (" & Db.ID.ToString & ")", "")
        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).Description = Db.Descripcion
        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).ToolTip = fnc_ToolTip(Db.Descripcion & IIf(Db.ShortCut <> "", "  (" & Db.ShortCut & ") ", ""), Db.ToolTip)
        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).Visible = Db.Visible
        If Db.SoloIcono Then
            Tmp.Text = ""
        End If

        If Db.Icono <> "" Then
            Try
                Dim Ico As System.Drawing.Image = fnc_Imagen(Db.Icono, 0, True, True)
                CType(Tmp, C1.Win.C1Ribbon.RibbonItem).SmallImage = CType(Ico.Clone, System.Drawing.Image)
                Ico.Dispose()
                If Db.TamaIco = 1 Then
                    Ico = fnc_Imagen(Db.Icono, 1, True, False)
                    Tmp.LargeImage = CType(Ico.Clone, System.Drawing.Image)
                    Ico.Dispose()
                End If
            Catch ex As Exception
            End Try
        End If

        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).Tag = Clave
        Db.Objeto = fnc_Clonar(Tmp)

        If Not F_ID.Contains(Clave) Then
            F_ID.Add(Db, Clave)
        End If

        Return Tmp
    End Function

    ''' <summary>
    ''' Text and LargeImage are set through RibbonTextBox. The edit box therefore starts holding the
    ''' description, plus the ID when MostrarID is on, as its text. SoloIcono empties that text.
    ''' </summary>
    Private Function fnc_NuevoEditBox(ByVal Clave As String) As C1.Win.C1Ribbon.RibbonEditBox
        Dim Tmp As New C1.Win.C1Ribbon.RibbonEditBox
        Dim Db As OpcionesMenu = F_IDAux.Item(Clave)
        If IsNumeric(Db.Nombre) Then
            Tmp.Name = "s" & Db.Nombre
        Else
            Tmp.Name = Db.Nombre
        End If
        CType(Tmp, C1.Win.C1Ribbon.RibbonTextBox).Text = Db.Descripcion & IIf(MostrarID, " (" & Db.ID.ToString & ")", "")
        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).Description = Db.Descripcion
        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).ToolTip = fnc_ToolTip(Db.Descripcion & IIf(Db.ShortCut <> "", "  (" & Db.ShortCut & ") ", ""), Db.ToolTip)
        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).Visible = Db.Visible
        If Db.SoloIcono Then
            CType(Tmp, C1.Win.C1Ribbon.RibbonTextBox).Text = ""
        End If

        If Db.Icono <> "" Then
            Try
                Dim Ico As System.Drawing.Image = fnc_Imagen(Db.Icono, 0, True, True)
                CType(Tmp, C1.Win.C1Ribbon.RibbonItem).SmallImage = CType(Ico.Clone, System.Drawing.Image)
                Ico.Dispose()
                If Db.TamaIco = 1 Then
                    Ico = fnc_Imagen(Db.Icono, 1, True, False)
                    CType(Tmp, C1.Win.C1Ribbon.RibbonTextBox).LargeImage = CType(Ico.Clone, System.Drawing.Image)
                    Ico.Dispose()
                End If
            Catch ex As Exception
            End Try
        End If

        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).Tag = Clave
        Db.Objeto = fnc_Clonar(Tmp)

        If Not F_ID.Contains(Clave) Then
            F_ID.Add(Db, Clave)
        End If

        Return Tmp
    End Function

    ''' <summary>
    ''' Unlike the other builders, this one puts the description in Label rather than Text and never
    ''' appends the ID. It also uses Db.ToolTip as it stands rather than passing it through
    ''' fnc_ToolTip.
    ''' </summary>
    Private Function fnc_NuevoNumBox(ByVal Clave As String) As C1.Win.C1Ribbon.RibbonNumericBox
        Dim Tmp As New C1.Win.C1Ribbon.RibbonNumericBox
        Dim Db As OpcionesMenu = F_IDAux.Item(Clave)
        If IsNumeric(Db.Nombre) Then
            Tmp.Name = "s" & Db.Nombre
        Else
            Tmp.Name = Db.Nombre
        End If
        Tmp.Label = Db.Descripcion
        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).ToolTip = Db.ToolTip
        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).Visible = Db.Visible
        ' Only Text is cleared here. The Label set above keeps the description.
        If Db.SoloIcono Then
            Tmp.Text = ""
        End If

        If Db.Icono <> "" Then
            Try
                Dim Ico As System.Drawing.Image = fnc_Imagen(Db.Icono, 0, True, True)
                CType(Tmp, C1.Win.C1Ribbon.RibbonItem).SmallImage = CType(Ico.Clone, System.Drawing.Image)
                Ico.Dispose()
                If Db.TamaIco = 1 Then
                    Ico = fnc_Imagen(Db.Icono, 1, True, False)
                    Tmp.LargeImage = CType(Ico.Clone, System.Drawing.Image)
                    Ico.Dispose()
                End If
            Catch ex As Exception
            End Try
        End If

        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).Tag = Clave
        Db.Objeto = fnc_Clonar(Tmp)

        If Not F_ID.Contains(Clave) Then
            F_ID.Add(Db, Clave)
        End If

        Return Tmp
    End Function

    ''' <summary>
    ''' No text or description is taken from the record. SoloIcono clears Text through the
    ''' RibbonSplitButton cast, and the tooltip is Db.ToolTip unchanged.
    ''' </summary>
    Private Function fnc_NuevoColorPicker(ByVal Clave As String) As C1.Win.C1Ribbon.RibbonColorPicker
        Dim Tmp As New C1.Win.C1Ribbon.RibbonColorPicker
        Dim Db As OpcionesMenu = F_IDAux.Item(Clave)
        If IsNumeric(Db.Nombre) Then
            Tmp.Name = "s" & Db.Nombre
        Else
            Tmp.Name = Db.Nombre
        End If
        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).ToolTip = Db.ToolTip
        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).Visible = Db.Visible
        If Db.SoloIcono Then
            CType(Tmp, C1.Win.C1Ribbon.RibbonSplitButton).Text = ""
        End If

        If Db.Icono <> "" Then
            Try
                Dim Ico As System.Drawing.Image = fnc_Imagen(Db.Icono, 0, True, True)
                CType(Tmp, C1.Win.C1Ribbon.RibbonItem).SmallImage = CType(Ico.Clone, System.Drawing.Image)
                Ico.Dispose()
                If Db.TamaIco = 1 Then
                    Ico = fnc_Imagen(Db.Icono, 1, True, False)
                    Tmp.LargeImage = CType(Ico.Clone, System.Drawing.Image)
                    Ico.Dispose()
                End If
            Catch ex As Exception
            End Try
        End If

        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).Tag = Clave
        Db.Objeto = fnc_Clonar(Tmp)

        If Not F_ID.Contains(Clave) Then
            F_ID.Add(Db, Clave)
        End If

        Return Tmp
    End Function

    ''' <summary>
    ''' Sets only the name, the description as text without the ID, visibility and Tag. It has no
    ''' tooltip, icon or SoloIcono handling, but it is still registered in F_ID like the other
    ''' builders.
    ''' </summary>
    Private Function fnc_NuevoLabel(ByVal Clave As String) As C1.Win.C1Ribbon.RibbonLabel

        Dim Tmp As New C1.Win.C1Ribbon.RibbonLabel
        Dim Db As OpcionesMenu = F_IDAux.Item(Clave)

        If IsNumeric(Db.Nombre) Then
            Tmp.Name = "s" & Db.Nombre
        Else
            Tmp.Name = Db.Nombre
        End If
        Tmp.Text = Db.Descripcion
        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).Visible = Db.Visible
        CType(Tmp, C1.Win.C1Ribbon.RibbonItem).Tag = Clave
        Db.Objeto = fnc_Clonar(Tmp)

        If Not F_ID.Contains(Clave) Then
            F_ID.Add(Db, Clave)
        End If

        Return Tmp
    End Function

End Class
