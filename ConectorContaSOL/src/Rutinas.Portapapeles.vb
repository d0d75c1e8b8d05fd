Imports DraraVel
Imports alnoMex_NetTxt2012

Imports SclsUtilidades
Imports C1.Win.C1FlexGrid
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.Application

Partial Public Module Rutinas

    ''' <summary>
    ''' Copies either the visible grid cells as tab-separated text (Opcion 0) or a screenshot of
    ''' part of a form (Opcion 1) to the clipboard. For Opcion 0, row 0 is treated as the header, so
    ''' a grid with fewer than two rows has nothing to copy. For Opcion 1, grdAUX must really be a
    ''' Form that contains labels named lblCPP and lblVVP.
    ''' </summary>
    Public Sub prc_CopiarAlPortapapeles(grdAUX As Object, labelaux As Label, Optional Opcion As Integer = 0, Optional MostrarMensaje As Boolean = True, Optional CopiarTodo As Boolean = True)

        Select Case Opcion
            Case 0
                If grdAUX.rows.count < 2 Then
                    Call Mensajes.msgTexto("No hay información para copiar", 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
                    Exit Sub
                End If

                Cursor.Current = Cursors.WaitCursor

                Dim strCopiar As String
                Dim strLinea As String
                Dim i As Integer
                Dim j As Integer
                Dim V_Cont As Integer
                Dim valor As String
                Dim intFilas As Integer
                Dim colCampos As Collection

                Dim lbltexto As String
                Dim lblcolor As System.Drawing.Color
                Dim lblletra As System.Drawing.Font

                ' The label's text, colour and font are saved here so they can be restored after
                ' the copy. In the meantime the label shows a progress counter.
                lbltexto = labelaux.Text
                lblcolor = labelaux.ForeColor
                lblletra = labelaux.Font

                labelaux.Text = "Copiando 0/" & grdAUX.Rows.count
                labelaux.ForeColor = SystemColors.InactiveCaption

                strLinea = ""
                V_Cont = 0

                ' The progress total counts every visible row, including the header.
                For j = 0 To (grdAUX.Rows.count - 1)
                    If grdAUX.Rows(j).Visible Then
                        V_Cont += 1
                    End If
                Next

                ' In cell-range mode with CopiarTodo False only part of the grid is copied, so the
                ' total is forced to 1. The label then reads "Copiando i/1".
                If grdAUX.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.CellRange And CopiarTodo = False Then
                    V_Cont = 1
                End If

                colCampos = New Collection
                i = 1
                For j = 0 To (grdAUX.Rows.Count - 1)
                    If grdAUX.Rows(j).Visible Then
                        Dim VerLinea As Boolean = True
                        If grdAUX.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.CellRange And CopiarTodo = False Then

                            ' In partial mode a row is kept only if it is the header, the cursor
                            ' row or a row inside the selection.
                            VerLinea = j = 0 Or (grdAUX.row = j) Or grdAUX.Selection.ContainsRow(j)
                        End If
                        If VerLinea Then
                            strCopiar = ""
                            labelaux.Text = "Copiando " & i & "/" & V_Cont
                            ' Each row's text is rebuilt from scratch in strCopiar. A cell counts
                            ' only if its column is visible and has a display width above zero.
                            colCampos = New Collection

                            Dim n As Integer
                            n = 0
                            For intFilas = 0 To (grdAUX.Cols.Count - 1)
                                If grdAUX.Cols(intFilas).Visible And grdAUX.Cols(intFilas).WidthDisplay > 0 Then
                                    Dim VerColumna As Boolean = True
                                    If grdAUX.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.CellRange Then

                                        ' In the header row, a column is copied if it falls
                                        ' between the selection's left and right columns. In other
                                        ' rows, the cell itself must be selected. In cell-range
                                        ' mode this filter applies even when CopiarTodo is True.
                                        If j = 0 Then
                                            VerColumna = intFilas >= grdAUX.Selection.LeftCol And intFilas <= grdAUX.Selection.RightCol
                                        Else
                                            VerColumna = grdAUX.IsCellSelected(j, intFilas)

                                        End If
                                    End If

                                    If VerColumna Then

                                        Dim arr_strValor As String
                                        arr_strValor = grdAUX.GetDataDisplay(j, intFilas).ToString.Replace(Chr(13) & Chr(10), Chr(10))
                                        n = n + 1
                                        ' Each cell adds its displayed text and a tab. CR+LF
                                        ' inside a cell becomes a bare LF, so a line break in a
                                        ' cell is not mistaken for the CR that ends a row.
                                        strCopiar = strCopiar & grdAUX.GetDataDisplay(j, intFilas).ToString.Replace(Chr(13) & Chr(10), Chr(10)) & Chr(9)

                                    End If
                                End If
                            Next


                            ' The trailing tab is trimmed from each row. Rows are joined with a
                            ' lone Chr(13), and rows with no copied cells are skipped. For
                            ' example, cells "A" and "B" in the header and "1" and "2" in the next
                            ' row give "A\tB\r1\t2".
                            If strLinea = "" And strCopiar <> "" Then
                                If strCopiar <> "" Then strLinea = Left(strCopiar, strCopiar.Length - 1)
                            Else
                                If strCopiar <> "" Then strLinea = strLinea & Chr(13) & Left(strCopiar, Len(strCopiar) - 1)
                            End If

                            i = i + 1
                        End If
                    End If
                Next
                ' The clipboard is cleared and then filled with the whole text in a single call.
                Clipboard.Clear()
                Clipboard.SetText(strLinea)

                Cursor.Current = Cursors.Default
                labelaux.Text = lbltexto
                labelaux.ForeColor = lblcolor
                labelaux.Font = lblletra
            Case 1
                ' In this branch the first argument is cast to Form, and labelaux is not used.
                Dim frm As Form = CType(grdAUX, Form)

                Dim Alto As Integer
                Dim AltoBarra As Integer

                Alto = frm.ClientSize.Height
                AltoBarra = SystemInformation.CaptionHeight

                Dim ctr As Control = frm.Controls.Find("lblCPP", True)(0)
                Dim CoorY As Integer

                ' CoorY is the bottom edge of lblCPP in client coordinates, and it sets how tall
                ' the captured area is.
                CoorY = (CType(frm.Controls.Find("lblCPP", True)(0), Label).Location.Y) + (CType(frm.Controls.Find("lblCPP", True)(0), Label).Height)


                Dim r As New RECT

                'Para que no se vea
                CType(frm.Controls.Find("lblCPP", True)(0), Label).Visible = False
                ' Both labels are hidden so that they do not appear in the captured image.
                CType(frm.Controls.Find("lblVVP", True)(0), Label).Visible = False

                ' Messages are pumped for about 300 ms, measured with GetTickCount. This lets the
                ' form repaint without the hidden labels before the screen is read.
                Dim inicio As Integer = 300 + GetTickCount()
                Do While inicio >= GetTickCount()
                    System.Windows.Forms.Application.DoEvents()
                Loop

                ' The capture uses the rectangle of the window that is active at this moment, not
                ' the bounds of frm.
                GetWindowRect(GetActiveWindow(), r)

                ' The width is the window width less 2 pixels. The height reduces to CoorY - 30;
                ' for example, CoorY = 500 gives a 470-pixel tall image. The copy starts 1 pixel
                ' in from the left and 30 pixels below the caption bar.
                Using bmp As New Bitmap((r.Right - r.Left) - 2, Alto - (Alto - CoorY) - 30)
                    Using gr As Graphics = Graphics.FromImage(bmp)
                        gr.CopyFromScreen(New Point(r.Left + 1, r.Top + AltoBarra + 30), Point.Empty, bmp.Size)
                        Clipboard.Clear()
                        Clipboard.SetImage(bmp) 'Copio la imagen al portapapeles
                    End Using
                End Using

                ' The labels are shown again once the image is on the clipboard.
                CType(frm.Controls.Find("lblCPP", True)(0), Label).Visible = True
                CType(frm.Controls.Find("lblVVP", True)(0), Label).Visible = True

        End Select
    End Sub

    ''' <summary>
    ''' Reverses prc_EncriptarClave. Runs of characters with code 57 or lower are collected as a
    ''' number, and each character above 57 ends the run and decodes one character.
    ''' </summary>
    Public Function prc_DesEncriptarClave(ClaveEncriptada As String) As String
        Dim I As Byte
        Dim Contador As Integer
        Dim NumString As String
        Dim NumChr As Integer
        Dim strDesEncriptada As String
        Dim intPosDES As Integer
        Dim Resultado As String

        strDesEncriptada = ""
        prc_DesEncriptarClave = ""
        Resultado = ""
        NumString = ""
        intPosDES = 1
        NumChr = Len(ClaveEncriptada)

        For I = 1 To NumChr
            ' Both digits and any character with a code at or below 57 are counted as part of the
            ' number.
            If Asc(Mid(ClaveEncriptada, I, 1)) <= 57 Then
                NumString = NumString & Mid(ClaveEncriptada, I, 1)
            Else
                'determinar si es numero
                If Val(NumString) > 349 Then GoTo FINAL
                'determinar si es numero

                On Error GoTo ERRPRC_DesEncriptarClave:

                ' The position offset is undone: code = number - 9*position + 3. For example, "71"
                ' at position 1 gives 71 - 9 + 3 = 65.
                prc_DesEncriptarClave = prc_DesEncriptarClave & Chr(Val(NumString) - (9 * intPosDES) + 3)

                NumString = ""
                intPosDES = intPosDES + 1
            End If
        Next
FINAL:
        Exit Function
' If an error occurs, its description is shown in a message. The characters decoded up to that
' point are still returned.
ERRPRC_DesEncriptarClave:
        Call Mensajes.msgTexto(Err.Description, 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
    End Function
    ''' <summary>
    ''' Encodes each character as its code plus 9*I - 3, written in decimal and followed by a random
    ''' uppercase letter as a separator. For example, "A" at position 1 becomes "71" plus a letter.
    ''' Because of Rnd, the output differs on each call, but it decodes back to the same text.
    ''' </summary>
    Public Function prc_EncriptarClave(Clave As String) As String
        Dim I As Byte
        Dim Largo As Byte

        prc_EncriptarClave = ""
        Largo = Len(Clave)
        For I = 1 To Largo
            'tratando de confundir un poco
            prc_EncriptarClave = prc_EncriptarClave & Trim(Str(Asc(Mid(Clave, I, 1)) + ((9 * I) - 3)))
            prc_EncriptarClave = prc_EncriptarClave & (Chr(Int((Asc("Z") - Asc("A") + 1) * Rnd + Asc("A"))))
        Next
        'esto es para evitar un error que sucedia al registrar las
        ' claves muy grandes por ejemplo
        If Len(prc_EncriptarClave) < 40 Then
            ' Results shorter than 40 characters are padded. The padding is a number from 350 to
            ' 390, which tells the decoder to stop, followed by random letters and numbers from 48
            ' to 122. The whole string is then cut to exactly 40 characters.
            prc_EncriptarClave = Left(prc_EncriptarClave & Trim(Str(Int((391 - 350) * Rnd + 350))) & Chr(Int((Asc("Z") - Asc("A") + 1) * Rnd + Asc("A"))) & Trim(Str(Int((123 - 48) * Rnd + 48))) & Chr(Int((Asc("Z") - Asc("A") + 1) * Rnd + Asc("A"))) & Trim(Str(Int((123 - 48) * Rnd + 48))) & Chr(Int((Asc("Z") - Asc("A") + 1) * Rnd + Asc("A"))) & Trim(Str(Int((123 - 48) * Rnd + 48))) & Chr(Int((Asc("Z") - Asc("A") + 1) * Rnd + Asc("A"))) & Trim(Str(Int((123 - 48) * Rnd + 48))) & Chr(Int((Asc("Z") - Asc("A") + 1) * Rnd + Asc("A"))) & Trim(Str(Int((123 - 48) * Rnd + 48))) & Chr(Int((Asc("Z") - Asc("A") + 1) * Rnd + Asc("A"))) & Trim(Str(Int((123 - 48) * Rnd + 48))) & Chr(Int((Asc("Z") - Asc("A") + 1) * Rnd + Asc("A"))) & Trim(Str(Int((123 - 48) * Rnd + 48))) & Chr(Int((Asc("Z") - Asc("A") + 1) * Rnd + Asc("A"))) & Trim(Str(Int((123 - 48) * Rnd + 48))) & Chr(Int((Asc("Z") - Asc("A") + 1) * Rnd + Asc("A"))) & Trim(Str(Int((123 - 48) * Rnd + 48))) & Chr(Int((Asc("Z") - Asc("A") + 1) * Rnd + Asc("A"))), 40)
        End If
    End Function
    ''' <summary>
    ''' Removes the characters that Windows does not allow in file names, and also commas and
    ''' semicolons. Nothing is put in their place; "a/b:c" becomes "abc".
    ''' </summary>
    Public Function prc_NombreFichero(Nombre As String) As String
        'Corrige los caracteres no válidos para archivos
        prc_NombreFichero = Replace$(Nombre, "/", "")
        prc_NombreFichero = Replace$(prc_NombreFichero, "\", "")
        prc_NombreFichero = Replace$(prc_NombreFichero, ":", "")
        prc_NombreFichero = Replace$(prc_NombreFichero, "*", "")
        prc_NombreFichero = Replace$(prc_NombreFichero, "?", "")
        prc_NombreFichero = Replace$(prc_NombreFichero, "<", "")
        prc_NombreFichero = Replace$(prc_NombreFichero, ">", "")
        prc_NombreFichero = Replace$(prc_NombreFichero, "|", "")
        prc_NombreFichero = Replace$(prc_NombreFichero, ",", "")
        prc_NombreFichero = Replace$(prc_NombreFichero, ";", "")
        prc_NombreFichero = Replace$(prc_NombreFichero, Chr(34), "")
    End Function

    Public Function fnc_MilimetrosToCentesimaPulgada(mm As Single) As Single

        ' One millimetre is taken as 0.03937 inches, so 10 mm gives 39.37 hundredths of an inch.
        fnc_MilimetrosToCentesimaPulgada = CSng(mm * 0.03937 * 100)
    End Function
    Public Function fnc_CentesimaPulgadaToMilimetros(cp As Single) As Single

        ' This is the exact inverse of fnc_MilimetrosToCentesimaPulgada, so 39.37 gives 10 mm.
        fnc_CentesimaPulgadaToMilimetros = CSng(cp / 0.03937 / 100)
    End Function

    Public Sub prc_CargarComboImpresoras(cmb As ComboBox)
        Dim PrinterName As String

        cmb.Items.Clear()

        ' Fills the combo with the installed printer names, in the order the system reports them.
        For Each PrinterName In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            cmb.Items.Add(PrinterName)
        Next PrinterName
    End Sub
    ''' <summary>
    ''' The sentinel "-.primero.-" means no leading entry. Otherwise PrimerIndice is added as the
    ''' key and PrimerElemento as the value, before the printers. Each printer uses its name as both
    ''' key and value, and Dictionary.Add throws if a key is added twice.
    ''' </summary>
    Public Function fnc_ObtenerImpresoras(Optional PrimerElemento As String = "-.primero.-", Optional PrimerIndice As String = "-.primero.-") As Dictionary(Of String, String)
        Dim PrinterName As String
        Dim cmb As New Dictionary(Of String, String)
        'Obtiene un conjunto con las impresoras

        If PrimerElemento <> "-.primero.-" Then
            cmb.Add(PrimerIndice, PrimerElemento)
        End If


        For Each PrinterName In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            cmb.Add(PrinterName, PrinterName)

        Next PrinterName

        fnc_ObtenerImpresoras = cmb
    End Function
    Public Sub prc_CargarComboImpresorasConDiccionario(cmb As Dictionary(Of String, String), Optional PrimerElemento As String = "-a")
        Dim PrinterName As String

        'Carga el combo de impresoras con los nombres de la impresoras instaladas
        On Error Resume Next

        cmb.Clear()

        'Agregando al comboBox un item como predeterminado
        If PrimerElemento <> "-a" Then
            cmb.Add(PrimerElemento, PrimerElemento)
        Else
            cmb.Add("Impresora predeterminada del sistema", "Impresora predeterminada del sistema")
        End If

        For Each PrinterName In System.Drawing.Printing.PrinterSettings.InstalledPrinters
            cmb.Add(PrinterName, PrinterName)
        Next PrinterName
    End Sub

    Public Function fnc_ImpresoraPredeterminadaDelSistema() As String
        'REVISO cual es la impresora predeterminada del sistema
        Try
            ' A new PrinterSettings object points at the system default printer, so its
            ' PrinterName is that printer's name. If reading it throws, an empty string is
            ' returned.
            Dim settings As System.Drawing.Printing.PrinterSettings = New System.Drawing.Printing.PrinterSettings
            fnc_ImpresoraPredeterminadaDelSistema = settings.PrinterName
        Catch ex As Exception
            fnc_ImpresoraPredeterminadaDelSistema = String.Empty
        End Try
    End Function

    Public Sub prc_ErrorLecturaTimer()
        Mensajes.msgTexto("El registro seleccionado ha sido eliminado. Actualice la información de la ventana", 0, "Error", True, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
    End Sub

    Public Function Cargado(Tipo As Type) As Boolean
        Dim I As Integer

        Cargado = False

        For I = 0 To Application.OpenForms.Count - 1
        Next I
    End Function

    ''' <summary>
    ''' Maps the enum to a menu form name and searches the open forms for it. If a match is found,
    ''' it returns True and stores the form's index in V_FormCargado. For any other enum value the
    ''' name stays empty, so only a form with an empty Name would match.
    ''' </summary>
    Public Function Cargado(TipoEspecial As eFormCargado) As Boolean
        Dim I As Integer
        Dim Form_Menu As String

        Form_Menu = ""
        Cargado = False

        Select Case TipoEspecial
            Case eFormCargado.Suite_Form_Menu
                Form_Menu = "Form_Menu"
            Case eFormCargado.Suite_Form_MenuSuspension
                Form_Menu = "Form_MenuSuspension"
        End Select

        For I = 0 To Application.OpenForms.Count - 1
            If My.Application.OpenForms(I).Name = Form_Menu Then
                Cargado = True
                V_FormCargado = I
                Exit For
            End If
        Next I
    End Function


End Module
