' Imports delimited text exports into a ContaSOL company database, one table after another. The
' constructor reads an eight-line settings file, normalises the folders, deletes old result files,
' builds the data source name in E_Fich and stops the application if it is missing.
' prc_RealizarProceso then calls the importers in a fixed order. Each importer loads its table,
' matches every text line to a row by key, fills columns through prc_Campo and prc_Campo2 (which
' eat the line from the left) and writes back only rows that changed. Problems pile up in
' TextoErrores, and prc_Final writes them to disk before ending the process.
Imports System.IO
Imports System.Text
Public Class Clase_ConectorContaSOL
    ''' <summary>
    ''' Full path of the settings file, built in the constructor from appPath(False) plus the fixed
    ''' name Conector ContaSOL.ini.
    ''' </summary>
    Private FicheroIni As String = ""
    ''' <summary>
    ''' Folder of the ContaSOL databases, taken from the second settings line and forced to end in a
    ''' backslash; offline, the database file name is appended to it.
    ''' </summary>
    Private CarpetaContaSol As String = ""
    ''' <summary>
    ''' Company code and year, both trimmed; together they name the database, and the code is also
    ''' the CODEMP key used to read R_EMP.
    ''' </summary>
    Private CodigoEmp As String = ""
    Private EjercicioEmp As String = ""
    ''' <summary>
    ''' Folder that holds the input text files (MAE.TXT, CLI.TXT and the rest) and receives
    ''' ERRORES.TXT and FINAL.TXT; after the constructor it always ends in a backslash.
    ''' </summary>
    Private CarpetaTxt As String = ""
    Private Intentos As Byte
    ''' <summary>
    ''' Error log for the whole run. Importers only append to it, one line per problem, and nothing
    ''' clears it; prc_Final writes it to ERRORES.TXT, and when it is still empty no error file is
    ''' written.
    ''' </summary>
    Private TextoErrores As String = ""
    ''' <summary>
    ''' Field separator from the fifth settings line. The parsers compare it against one character
    ''' of the line at a time, so it works as a single character, and every read line gets a
    ''' trailing copy so that its last field is terminated.
    ''' </summary>
    Private CaracterSeparador As String = ""
    ''' <summary>
    ''' Texts shown on the two form labels, read from the seventh and eighth settings lines.
    ''' </summary>
    Private Linea1 As String = ""
    Private Linea2 As String = ""
    Private Seguir As Boolean = False
    ''' <summary>
    ''' Window caption, read from the sixth settings line and applied after the settings are loaded.
    ''' </summary>
    Private TituloVentana As String = ""
    Private AsientoEnCurso As Long
    ''' <summary>
    ''' Set by prc_APU from the entry configuration. They decide how an entry number of 0 in APU.TXT
    ''' is replaced: with automatic numbering at all, and if so from the diary's running counter or
    ''' per diary and date.
    ''' </summary>
    Private V_AsiAut As Boolean
    Private V_AsiAutGeneral As Boolean
    ''' <summary>
    ''' Shared row flags. Each importer resets NuevaFila at the start of every record and sets it
    ''' when Rows.Find found nothing, so the new row is added to the table once all its fields are
    ''' filled. NuevaFila2 does the same for the VAT breakdown rows. Because both flags are class
    ''' fields, only one importer may run at a time.
    ''' </summary>
    Private NuevaFila, NuevaFila2 As Boolean
    ''' <summary>
    ''' Company record from F_EMP for CodigoEmp, read as the last step of the constructor.
    ''' </summary>
    Private R_EMP As New Collection
    Public V_Formulario As Form_ConectorContaSOL
    ''' <summary>
    ''' The steps below run in a fixed order. Settings are read first, then the folders get their
    ''' trailing backslash, then the old result files in CarpetaTxt are deleted, and finally E_Fich
    ''' is built and checked. Every importer later depends on CarpetaTxt, CaracterSeparador and
    ''' E_Fich being ready.
    ''' </summary>
    Public Sub New(ByRef Formulario As Form_ConectorContaSOL)
        V_Formulario = Formulario
        V_Formulario.Text = "ContaSOL"
        Sesion.Usuario = New Clase_Usuario
        Sesion.Usuario.cCodigo = 5

        ' The settings file sits in the folder returned by appPath(False), under a fixed name.
        FicheroIni = appPath(False) & "\" & "Conector ContaSOL.ini"
        If FicheroIni = "" Then
            TextoErrores = "Debe indicar el parametro con el nombre del archivo de conexión."
            prc_Final()
        End If
        ' Dir$ returns an empty string when the file does not exist. prc_Final then logs the
        ' message and ends the application through its End statement, so the reading below never
        ' runs in that case.
        If Dir$(FicheroIni) = "" Then
            TextoErrores = "No es posible abrir el archivo: " & FicheroIni
            prc_Final()
        End If

        If System.IO.File.Exists(FicheroIni) = True Then
            ' Code page 28591 is ISO-8859-1, so each accented Spanish character is one byte. The
            ' lines must appear in this order: text folder, ContaSOL folder, company code, year,
            ' separator, window title, label 1, label 2.
            Using objStreamReader As New System.IO.StreamReader(FicheroIni, Encoding.GetEncoding(28591))
                ' Each pass reads eight lines. If the file has more, the next group of eight
                ' overwrites the values, so the last group wins; missing lines leave the variables
                ' as Nothing.
                While objStreamReader.EndOfStream = False
                    CarpetaTxt = objStreamReader.ReadLine
                    CarpetaContaSol = objStreamReader.ReadLine
                    CodigoEmp = objStreamReader.ReadLine
                    EjercicioEmp = objStreamReader.ReadLine
                    CaracterSeparador = objStreamReader.ReadLine
                    TituloVentana = objStreamReader.ReadLine
                    Linea1 = objStreamReader.ReadLine
                    Linea2 = objStreamReader.ReadLine
                End While
            End Using
        End If
        ' IIf evaluates both branches, but only the chosen one is kept. For example, a text folder
        ' given without a final backslash gets one appended, while a folder already ending in one
        ' is kept and only trimmed.
        CarpetaTxt = IIf(Right(CarpetaTxt, 1) <> "\", Trim(CarpetaTxt & "\"), Trim(CarpetaTxt))
        ' Both result files are deleted on every start, so after a run they hold only this run's
        ' output even though prc_Final opens them in append mode.
        If System.IO.File.Exists(CarpetaTxt & "ERRORES.TXT") = True Then Kill(CarpetaTxt & "ERRORES.TXT")
        If System.IO.File.Exists(CarpetaTxt & "FINAL.TXT") = True Then Kill(CarpetaTxt & "FINAL.TXT")
        CarpetaContaSol = IIf(Right(CarpetaContaSol, 1) <> "\", Trim(CarpetaContaSol & "\"), Trim(CarpetaContaSol))
        CodigoEmp = Trim(CodigoEmp)
        EjercicioEmp = Trim(EjercicioEmp)

        ' The window shows the caption and both labels from the settings, and DoEvents lets it
        ' repaint before the long work starts on the same thread.
        V_Formulario.Text = TituloVentana
        V_Formulario.Label1.Text = Linea1
        V_Formulario.label2.Text = Linea2
        Application.DoEvents()

        ' Online, E_Fich is built from the registered user, a CS sub-path and company code plus
        ' year. Offline, it is the ContaSOL folder plus code, year and .accdb; for example, code
        ' ABC and year 24 give ABC24.accdb inside that folder.
        If Sesion.Online = True Then
            E_Fich = Sesion.UsuarioRegistrado.cUsuario & "-" & "\CS\" & CodigoEmp & EjercicioEmp
            ' The list of existing years is loaded only when it is still empty, so a list already
            ' filled in the session is reused.
            If Sesion.Empresa.lEjerciciosExistentes.Count = 0 Then
                Sesion.Empresa.prc_EjerciciosExistentes(App.CarpetaBase)
            End If
            Dim Dato As Boolean = Sesion.Empresa.lEjerciciosExistentes.ContainsValue(EjercicioEmp) 'Existe el ejercicio de trabajo?
        Else
            E_Fich = CarpetaContaSol & CodigoEmp & EjercicioEmp & ".accdb"
        End If

        ' Both modes run the same existence check on E_Fich. On failure, prc_Final writes the
        ' message and ends the application.
        If Sesion.Online = True Then
            If fnc_ExisteOrigenDeDatos(E_Fich) = False Then
                TextoErrores = "No existe la base de datos: " & E_Fich
                prc_Final()
                Exit Sub
            End If
        Else
            If fnc_ExisteOrigenDeDatos(E_Fich) = False Then
                TextoErrores = "No existe la base de datos: " & E_Fich
                prc_Final()
                Exit Sub
            End If
        End If

        ' Reads the company row whose CODEMP equals the trimmed company code, from the data source
        ' just validated.
        R_EMP = LeerRegistroNuevo("F_EMP", E_Fich, {"CODEMP", CodigoEmp})
    End Sub
    ''' <summary>
    ''' Runs every importer in a fixed order: accounts, customers, suppliers, entries, output VAT,
    ''' input VAT, collection and payment lines, receivables, payables. Each importer catches its
    ''' own exceptions and only appends to TextoErrores, so a failing file does not stop the later
    ''' ones. Each Refresh and DoEvents pair repaints the status label, because the work runs on the
    ''' form's thread.
    ''' </summary>
    Public Sub prc_RealizarProceso(ByRef Formulario As Form_ConectorContaSOL)
        V_Formulario.Cursor = Cursors.WaitCursor

        V_Formulario.Label3.Text = "Importando cuentas..."
        V_Formulario.Label3.Refresh()
        Application.DoEvents()
        ' Each importer opens its own text file inside CarpetaTxt; a missing file raises inside
        ' that importer's Try and is logged as one error line for that step.
        prc_MAE(Formulario)

        V_Formulario.Label3.Text = "Importando clientes..."
        V_Formulario.Label3.Refresh()
        Application.DoEvents()
        prc_CLI(Formulario)

        V_Formulario.Label3.Text = "Importando proveedores..."
        V_Formulario.Label3.Refresh()
        Application.DoEvents()
        prc_PRO(Formulario)

        V_Formulario.Label3.Text = "Importando apuntes..."
        V_Formulario.Label3.Refresh()
        Application.DoEvents()
        ' Entries are imported after the account, customer and supplier steps. Each entry line can
        ' also trigger balance updates in F_SAL through prc_SaldarApunte.
        prc_APU(Formulario)

        V_Formulario.Label3.Text = "Importando IVA/IGIC repercutido..."
        V_Formulario.Label3.Refresh()
        Application.DoEvents()
        prc_IVR(Formulario)

        V_Formulario.Label3.Text = "Importando IVA/IGIC soportado..."
        V_Formulario.Label3.Refresh()
        Application.DoEvents()
        prc_IVS(Formulario)

        V_Formulario.Label3.Text = "Importando cobros y pagos de los registros de IVA..."
        V_Formulario.Label3.Refresh()
        Application.DoEvents()
        prc_LCP(Formulario)

        V_Formulario.Label3.Text = "Importando Efectos a Cobrar..."
        V_Formulario.Label3.Refresh()
        Application.DoEvents()
        prc_EFC(Formulario)

        V_Formulario.Label3.Text = "Importando Efectos a Pagar..."
        V_Formulario.Label3.Refresh()
        Application.DoEvents()
        prc_EFP(Formulario)

        V_Formulario.Label3.Text = "Proceso concluido"
        V_Formulario.Label3.Refresh()
        Application.DoEvents()

        ' prc_Final writes the result files and then ends the whole application with End.
        prc_Final()

        V_Formulario.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Returns the next field and removes it, together with its separator, from the caller's string
    ''' through ByRef. With separator ";" and Registro "M001;430 ;X;", the call returns "M001" and
    ''' leaves "430 ;X;". The next call returns "430", because only trailing spaces are trimmed.
    ''' </summary>
    Public Function prc_Campo(ByRef Registro As String) As String
        Dim Car As String = "", R As Long
        ' An empty string returns "" and stays unchanged. A string with no separator returns its
        ' whole text right-trimmed, and the caller's variable is left as it was.
        For R = 1 To Len(Registro)
            If Mid(Registro, R, 1) = CaracterSeparador Then
                ' Keeps only the text after the separator at position R. With "AB;C;", R is 3 and
                ' the remainder is the last 2 characters, "C;".
                Registro = Right(Registro, Len(Registro) - R)
                Exit For
            End If
            Car = Car & Mid(Registro, R, 1)
        Next
        prc_Campo = RTrim(Car)
    End Function
    ''' <summary>
    ''' Reads the next field from Registro into column Columna of Fila and consumes it from the
    ''' line, like prc_Campo. The value is converted with Val when UsarVal is set, with CDec when
    ''' UsarDec is set, and otherwise stored as trimmed text. Importers call it once per column, in
    ''' the column order of the text file.
    ''' </summary>
    Public Sub prc_Campo2(ByRef Fila As DataRow, ByVal Columna As String, ByRef Registro As String, Optional ByVal UsarVal As Boolean = False, Optional ByVal UsarDec As Boolean = False)
        ' Any conversion or column error is swallowed here, so the caller's Error_Pos and its own
        ' Catch never see it and the column keeps its previous value.
        Try
            Dim Car As String = "", R As Long
            For R = 1 To Len(Registro)
                If Mid(Registro, R, 1) = CaracterSeparador Then
                    ' An empty field leaves the column as it is, so an import never blanks a value
                    ' that is already stored.
                    If Car <> "" Then
                        ' The value is written only when the column is null or differs from the
                        ' text. An existing row that receives identical data therefore stays
                        ' Unchanged and is left out of GetChanges.
                        If IsDBNull(Fila(Columna)) = True OrElse Fila(Columna) <> Car Then
                            If UsarVal = True Then
                                ' Val reads digits up to the first character it cannot use.
                                ' "12abc" gives 12, and "21,50" gives 21, because Val stops at the
                                ' comma.
                                Fila(Columna) = Val(RTrim(Car))
                            ElseIf UsarDec = True Then
                                ' CDec parses with the current culture, so "1.234,56" reads as one
                                ' thousand two hundred thirty-four point fifty-six only where the
                                ' comma is the decimal separator.
                                Fila(Columna) = CDec(RTrim(Car))
                            Else
                                If Columna = "TELCLI" Then
                                    ' The customer phone column is cut to its first 12 characters,
                                    ' e.g. "0034 912 345 678" becomes "0034 912 345".
                                    Fila(Columna) = Left(RTrim(Car), 12)
                                Else
                                    Fila(Columna) = RTrim(Car)
                                End If
                            End If
                        End If
                    End If
                    ' The field and its separator are removed even when nothing was written, so
                    ' the following columns stay aligned with the following fields.
                    Registro = Right(Registro, Len(Registro) - R)
                    Exit For
                End If
                Car = Car & Mid(Registro, R, 1)
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Reads up to ten fields from the caller's string and returns True at the first one whose text
    ''' is not exactly "0,00". With separator ";" and "0,00;0,00;21,00;...", it returns True on the
    ''' third field. It consumes the string through ByRef, which is why callers pass a copy.
    ''' </summary>
    Public Function fnc_ComprobarDecimalACero(ByRef Registro As String) As Boolean
        Try
            Dim Car As String = "", R As Long
            ' The outer loop counts the ten fields; each inner pass finds one separator, checks
            ' the text before it and then cuts it off.
            For Rp As Integer = 0 To 9
                For R = 1 To Len(Registro)
                    If Mid(Registro, R, 1) = CaracterSeparador Then
                        ' The comparison is on raw text with no trimming, so "0", "0,0", "0,00 "
                        ' or an empty field all count as non-zero and give True.
                        If Car <> "0,00" Then
                            Return True
                        End If
                        Registro = Right(Registro, Len(Registro) - R)
                        Car = ""
                        Exit For
                    End If
                    Car = Car & Mid(Registro, R, 1)
                Next
            Next
            ' Reached when all ten fields were "0,00" or the string ran out of separators first;
            ' an empty string also gives False.
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Picks the numbering rule from the F_AUT row with CODAUT 1. When both NAAAUT and NAMAUT equal
    ''' 1, the number is counted per diary and date; otherwise it comes from the diary's running
    ''' counter.
    ''' </summary>
    Public Function prc_BuscarAsiento(ByVal FechaABuscar As Date, ByVal Diario As Integer) As Long
        Dim R_Aut As New Collection
        R_Aut = LeerRegistroNuevo("F_AUT", E_Fich, {"CODAUT", 1})
        ' And evaluates both comparisons, so both fields must be present in R_Aut for this test to
        ' run.
        If R_Aut("NAAAUT") = 1 And R_Aut("NAMAUT") = 1 Then
            Return LeerAsiAutDiario(Diario, FechaABuscar)
        Else
            Return LeerAsiAutGeneral(Diario)
        End If
    End Function
    ''' <summary>
    ''' Returns the highest ASIAPU stored for this diary on this date plus one, or 1 when that date
    ''' has no entries yet. For example, entries 1 to 3 on the date give 4.
    ''' </summary>
    Public Function LeerAsiAutDiario(ByVal Diario As Integer, ByVal Fecha As Date) As Long
        Dim R_Dia As Collection
        ' Grouping by diary and date and then filtering with HAVING leaves at most one group,
        ' whose MAX is the highest entry number for that pair; the date is formatted through
        ' FormatoSQL(True).
        R_Dia = LeerRegSel("SELECT MAX(F_APU.ASIAPU) AS MAX FROM F_APU GROUP BY DIAAPU, FECAPU HAVING (DIAAPU=" & Diario & ") AND (FECAPU=" & Fecha.FormatoSQL(True) & ");", E_Fich, False)
        If R_Dia.Count > 0 Then
            Return R_Dia("MAX") + 1
        Else
            Return 1
        End If
    End Function
    ''' <summary>
    ''' Takes the next number from the diary's ASIDIA counter in F_DIA and moves the counter
    ''' forward. For example, if ASIDIA holds 57, the method returns 57 and stores 58.
    ''' </summary>
    Public Function LeerAsiAutGeneral(ByVal Diario As Integer) As Long
        Dim Asi As Long = 0
        Dim R_Dia As Collection
        R_Dia = LeerRegistroNuevo("F_DIA", E_Fich, {"CODDIA", Diario})
        If R_Dia.Count > 0 Then
            Dim AsientoEnt As Long = R_Dia("ASIDIA")
            R_Dia = New Collection
            ' The collection holds only ASIDIA, so only that column is passed to the write, which
            ' uses mode 2 and the key CODDIA = Diario.
            R_Dia.Add(AsientoEnt + 1, "ASIDIA")

            EscribirRegistroNuevo("F_DIA", R_Dia, 2, E_Fich, False, "CODDIA", Diario)
            Asi = AsientoEnt
        Else
            ' An unknown diary shows a message box and leaves Asi at 0, which is what the caller
            ' receives.
            MsgBox("El diario no existe", MsgBoxStyle.OkOnly, "Atención")
        End If
        Return Asi
    End Function
    ''' <summary>
    ''' Ends a run. It appends TextoErrores to ERRORES.TXT when there is any text, appends a closing
    ''' banner with the application title, file version and version comments to FINAL.TXT, and then
    ''' ends the whole application with End. Errors while writing either file are swallowed, so the
    ''' process ends in every case.
    ''' </summary>
    Public Sub prc_Final()
        Try
            ' With no logged errors, no ERRORES.TXT is created; the constructor has already
            ' deleted any older one.
            If TextoErrores <> "" Then
                ' The second constructor argument True opens the file for appending, and the error
                ' text is written exactly as gathered, one line per logged problem.
                Using objStreamWriter As New StreamWriter(CarpetaTxt & "ERRORES.TXT", True)
                    objStreamWriter.Write(TextoErrores)
                End Using
            End If
        Catch ex As Exception
        End Try

        Try
            ' FINAL.TXT is written whether or not errors occurred, so its presence alone does not
            ' mean the import succeeded.
            Using objStreamWriter As New StreamWriter(CarpetaTxt & "FINAL.TXT", True)
                objStreamWriter.WriteLine("                        ")
                objStreamWriter.WriteLine(" -----------------------")
                objStreamWriter.WriteLine("    Proceso terminado   ")
                objStreamWriter.WriteLine(" -----------------------")
                objStreamWriter.WriteLine("                        ")
                objStreamWriter.WriteLine("  " & My.Application.Info.Title)
                ' The major and minor file version numbers are separated by a single space, e.g.
                ' "Versión: 3 2".
                objStreamWriter.WriteLine("  Versión: " & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart _
                                          & " " & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart)
                objStreamWriter.WriteLine("  " & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).Comments)
            End Using
        Catch ex As Exception
        End Try


        End
    End Sub
    ''' <summary>
    ''' Imports MAE.TXT into F_MAE. The other importers repeat its pattern. The table is loaded
    ''' whole and keyed on CODMAE, and each line whose first field is M001 updates the row with its
    ''' code or creates one. At the end only changed rows go to the database in one call, keyed on
    ''' CODMAE.
    ''' </summary>
    Public Sub prc_MAE(ByRef Formulario As Form_ConectorContaSOL)
        Dim Reg As Long
        Dim Linea As String
        Dim Error_Pos As String = ""
        Dim CodigoMaestro As String

        Try
            Formulario.Refresh()
            Dim R_MAE As DataRow
            Dim LinFich As String = CarpetaTxt & "MAE.TXT"
            ' Every existing account is loaded in memory first, so Rows.Find can tell whether a
            ' code in the text already exists without a query per line.
            Dim TablaMaestros As DataTable = fnc_CargarDatos("SELECT * FROM F_MAE;", E_Fich)

            With TablaMaestros
                ' The primary key is what lets Rows.Find work by CODMAE.
                Dim PrimaryKeys(1) As DataColumn
                PrimaryKeys(0) = TablaMaestros.Columns.Item("CODMAE")
                TablaMaestros.PrimaryKey = PrimaryKeys
                ' AcceptChanges marks all loaded rows Unchanged, so that afterwards GetChanges
                ' returns only rows this import added or modified.
                TablaMaestros.AcceptChanges()
            End With

            ' Opened as ISO-8859-1 (code page 28591), the same encoding used for the settings
            ' file.
            Using objStreamReader As New StreamReader(LinFich, Encoding.GetEncoding(28591))
                While objStreamReader.EndOfStream = False
                    ' NuevaFila is reset for each record, so a new row from the previous line
                    ' cannot be added twice.
                    NuevaFila = False

                    Reg += 1
                    Linea = objStreamReader.ReadLine
                    ' The field readers only recognise a field when a separator follows it, so
                    ' without this step the last field of a line would never be read.
                    If Right(Linea, 1) <> CaracterSeparador Then Linea = Linea & CaracterSeparador
                    ' A line starting with an apostrophe is a comment and is replaced by the next
                    ' line. Only one comment line is skipped per pass, and Reg counts passes, so
                    ' error positions refer to data records.
                    If Left(Linea, 1) = "'" Then
                        Linea = objStreamReader.ReadLine
                        If Right(Linea, 1) <> CaracterSeparador Then Linea = Linea & CaracterSeparador
                    End If
                    Error_Pos = "00"
                    ' The first field must be the record marker M001. Any other value logs an
                    ' error and stops reading the file, but rows gathered so far are still
                    ' written, because the write comes after the loop.
                    If prc_Campo(Linea) <> "M001" Then
                        Me.TextoErrores = Me.TextoErrores & "Maestro: (" & Reg & "/" & Error_Pos & ") Identificador de registro no válido." & vbCrLf
                        Exit While
                    End If


                    CodigoMaestro = prc_Campo(Linea)
                    ' A line with an empty account code is skipped entirely; it is neither looked
                    ' up nor added.
                    If CodigoMaestro <> "" Then
                        ' If the same code appears twice in the text, the second line finds the
                        ' row made by the first, so non-empty fields of the later line win.
                        R_MAE = TablaMaestros.Rows.Find(CodigoMaestro)
                        If IsNothing(R_MAE) Then
                            R_MAE = TablaMaestros.NewRow
                            NuevaFila = True
                        End If

                        Error_Pos = "01"
                        ' As in prc_Campo2, the key is assigned only when it differs, so an
                        ' existing row does not change state just because it was matched.
                        If IsDBNull(R_MAE.Item("CODMAE")) = True OrElse R_MAE.Item("CODMAE") <> CodigoMaestro Then
                            R_MAE.Item("CODMAE") = CodigoMaestro
                        End If
                        Error_Pos = "02"
                        ' The fields are consumed left to right, so these calls must follow the
                        ' column order of MAE.TXT. Error_Pos records the field in progress so that
                        ' a failure is logged as (record/field), e.g. "Maestro: (5/04) ...".
                        prc_Campo2(R_MAE, "NOMMAE", Linea)
                        Error_Pos = "03"
                        prc_Campo2(R_MAE, "NEXMAE", Linea)
                        Error_Pos = "04"
                        ' Numeric columns go through Val, so a non-numeric field stores 0 instead
                        ' of failing.
                        prc_Campo2(R_MAE, "NATMAE", Linea, True)
                        Error_Pos = "05"
                        prc_Campo2(R_MAE, "RACMAE", Linea, True)
                        Error_Pos = "06"
                        prc_Campo2(R_MAE, "RSCMAE", Linea, True)
                        Error_Pos = "07"
                        prc_Campo2(R_MAE, "MEMMAE", Linea)
                        Error_Pos = ""
                        ' Shows the code and name of the record being converted.
                        Formulario.Label3.Text = "Convirtiendo cuentas: " & R_MAE.Item("CODMAE") & " - " & R_MAE.Item("NOMMAE")
                        Formulario.Label3.Refresh()
                        ' A new row joins the table only after all its fields are set, which also
                        ' makes a duplicate key fail here and not halfway through the fields.
                        If NuevaFila = True Then
                            TablaMaestros.Rows.Add(R_MAE)
                        End If
                    End If
                End While
            End Using

            Formulario.Label3.Text = "Insertando cuentas en la base de datos..."
            ' GetChanges returns Nothing when no row changed, so it is tested before its
            ' Rows.Count is read; AndAlso stops at the first false test.
            If TablaMaestros.Rows.Count > 0 AndAlso IsNothing(TablaMaestros.GetChanges()) = False AndAlso TablaMaestros.GetChanges.Rows.Count > 0 Then
                ' Only the added and modified rows are converted to a collection and written, with
                ' CODMAE given as the key column.
                EscribirRegistrosNuevosSobreescribiendo("F_MAE", fnc_DatatableAColeccion(TablaMaestros.GetChanges), E_Fich, Nothing, {"CODMAE"})
            End If
        Catch ex As Exception
            ' An exception stops the rest of this file, and none of its rows are written, because
            ' the write step is skipped. Reg and Error_Pos locate the record and the field that
            ' failed.
            Me.TextoErrores = Me.TextoErrores & "Maestro: (" & Reg & "/" & Error_Pos & ") " & ex.Message & vbCrLf
        End Try
    End Sub
    ''' <summary>
    ''' Imports CLI.TXT into F_CLI, keyed on CODCLI, with records marked C001. It follows the same
    ''' read, match, fill and write-changes pattern as prc_MAE, without the empty-code check.
    ''' </summary>
    Public Sub prc_CLI(ByRef Formulario As Form_ConectorContaSOL)
        Dim Linea As String
        Dim Reg As Long
        Dim Error_Pos As String = ""
        Dim CodigoMaestro As String

        Try
            Formulario.Refresh()
            Dim R_CLI As DataRow
            Dim LinFich As String = CarpetaTxt & "CLI.TXT"
            Dim Tabla As DataTable = fnc_CargarDatos("SELECT * FROM F_CLI;", E_Fich)

            With Tabla
                Dim PrimaryKeys(1) As DataColumn
                PrimaryKeys(0) = Tabla.Columns.Item("CODCLI")
                Tabla.PrimaryKey = PrimaryKeys
                Tabla.AcceptChanges()
            End With

            Using objStreamReader As New StreamReader(LinFich, Encoding.GetEncoding(28591))
                While objStreamReader.EndOfStream = False
                    NuevaFila = False

                    Reg += 1
                    Linea = objStreamReader.ReadLine
                    If Right(Linea, 1) <> CaracterSeparador Then Linea = Linea & CaracterSeparador
                    If Left(Linea, 1) = "'" Then
                        Linea = objStreamReader.ReadLine
                        If Right(Linea, 1) <> CaracterSeparador Then Linea = Linea & CaracterSeparador
                    End If
                    Error_Pos = "00"
                    ' A wrong marker stops the customer file; customers already read are still
                    ' written after the loop.
                    If prc_Campo(Linea) <> "C001" Then
                        Me.TextoErrores = Me.TextoErrores & "Clientes: (" & Reg & "/" & Error_Pos & ") Identificador de registro no válido." & vbCrLf
                        Exit While
                    End If

                    CodigoMaestro = prc_Campo(Linea)
                    ' An empty code is looked up like any other, so a line with no code updates or
                    ' creates the row whose key is "".
                    R_CLI = Tabla.Rows.Find(CodigoMaestro)
                    If IsNothing(R_CLI) Then
                        R_CLI = Tabla.NewRow
                        NuevaFila = True
                    End If

                    Error_Pos = "01"
                    If IsDBNull(R_CLI.Item("CODCLI")) = True OrElse R_CLI.Item("CODCLI") <> CodigoMaestro Then
                        R_CLI.Item("CODCLI") = CodigoMaestro
                    End If
                    Error_Pos = "02"
                    ' Coded columns such as the fiscal entity type are read with Val, and text
                    ' columns keep their trimmed text.
                    prc_Campo2(R_CLI, "TFCCLI", Linea, True)           'Tipo de Entidad Fiscal(1=persona física 2=persona jurídica/entidad 3=administración
                    Error_Pos = "03"
                    prc_Campo2(R_CLI, "NOMCLI", Linea)           'Nombre del Cliente
                    Error_Pos = "04"
                    prc_Campo2(R_CLI, "IFICLI", Linea, True)           'Clasificación Fiscal TIPO DE IDENTIFICACIÓN FISCAL (1=NIF,2=NIF-IVA,3=PASAPORTE,4=DOCUMENTO OFICIAL:,5=CIF,6=CERTIFICADO DE RESIDENCIA)
                    Error_Pos = "05"
                    prc_Campo2(R_CLI, "CIFCLI", Linea)
                    Error_Pos = "06"
                    prc_Campo2(R_CLI, "IMPCLI", Linea, True)           'Poner en impresos (0=NO,-1=SI)
                    Error_Pos = "07"
                    prc_Campo2(R_CLI, "CONCLI", Linea)           'Contacto Principal
                    Error_Pos = "08"
                    prc_Campo2(R_CLI, "CHACLI", Linea)
                    Error_Pos = "09"
                    prc_Campo2(R_CLI, "CCOCLI", Linea)           'Cuenta de Crédito
                    Error_Pos = "10"
                    prc_Campo2(R_CLI, "CC2CLI", Linea)           'Cuenta de Crédito
                    Error_Pos = "11"
                    prc_Campo2(R_CLI, "CC3CLI", Linea)           'Cuenta de Crédito
                    Error_Pos = "12"
                    prc_Campo2(R_CLI, "CBACLI", Linea)
                    Error_Pos = "13"
                    prc_Campo2(R_CLI, "CARCLI", Linea)
                    Error_Pos = "14"
                    prc_Campo2(R_CLI, "TIPCLI", Linea)           'Tipo
                    Error_Pos = "15"
                    prc_Campo2(R_CLI, "TRECLI", Linea, True)           'Tipo de Recargo(0=No aplica, 1=Línea)
                    Error_Pos = "16"
                    ' Percentages and rates go through CDec, so they keep their decimals, unlike
                    ' the Val columns that stop at the comma.
                    prc_Campo2(R_CLI, "RETCLI", Linea, , True)           'Porcentaje de Retención
                    Error_Pos = "17"
                    prc_Campo2(R_CLI, "COPCLI", Linea, True)           'Cuenta de Composiciones y ventas Erróneas
                    Error_Pos = "18"
                    prc_Campo2(R_CLI, "ACPCLI", Linea, True)           'Añadir Concepto de Explicación a Apunte del Proveedor
                    Error_Pos = "19"
                    prc_Campo2(R_CLI, "TPICLI", Linea, True)           'Tipo de Impuesto a Aplicar(1=IVA, 2=IGIC)
                    Error_Pos = "20"
                    prc_Campo2(R_CLI, "IVACLI", Linea, , True)           'Tipo de IVA
                    Error_Pos = "21"
                    prc_Campo2(R_CLI, "RECCLI", Linea, , True)           'Tipo de Recargo
                    Error_Pos = "22"
                    prc_Campo2(R_CLI, "NCOCLI", Linea)           'Cuenta Contable por Defecto
                    Error_Pos = "23"
                    prc_Campo2(R_CLI, "SIGCLI", Linea)           'Sigla del domicilio
                    Error_Pos = "24"
                    prc_Campo2(R_CLI, "DOMCLI", Linea)           'Nombre del domicilio
                    Error_Pos = "25"
                    prc_Campo2(R_CLI, "NUMCLI", Linea)
                    Error_Pos = "26"
                    prc_Campo2(R_CLI, "CPOCLI", Linea)           'Código Postal
                    Error_Pos = "27"
                    prc_Campo2(R_CLI, "POBCLI", Linea)           'Nombre de la Población
                    Error_Pos = "28"
                    prc_Campo2(R_CLI, "POVCLI", Linea)           'Nombre de la Provincia
                    Error_Pos = "29"
                    prc_Campo2(R_CLI, "PAICLI", Linea)           'Nombre del País
                    Error_Pos = "30"
                    ' prc_Campo2 cuts this column to 12 characters.
                    prc_Campo2(R_CLI, "TELCLI", Linea)           'Teléfono
                    Error_Pos = "31"
                    prc_Campo2(R_CLI, "MOVCLI", Linea)
                    Error_Pos = "32"
                    prc_Campo2(R_CLI, "FAXCLI", Linea)           'Fax
                    Error_Pos = "33"
                    prc_Campo2(R_CLI, "BANCLI", Linea)           'Banco del Cliente
                    Error_Pos = "34"
                    prc_Campo2(R_CLI, "ENTCLI", Linea)           'Código Entidad Dcº Bancario
                    Error_Pos = "35"
                    prc_Campo2(R_CLI, "OFICLI", Linea)           'Código Oficina de Bco. Dcº Bancario
                    Error_Pos = "36"
                    prc_Campo2(R_CLI, "DCOCLI", Linea)           'DC del Banco Dcº Bancario
                    Error_Pos = "37"
                    prc_Campo2(R_CLI, "CTACLI", Linea)           'Número de Cuenta dcº Bancario
                    Error_Pos = "38"
                    prc_Campo2(R_CLI, "IBACLI", Linea)           'Número de Cuenta dcº Bancario
                    Error_Pos = "39"
                    prc_Campo2(R_CLI, "FPACLI", Linea)
                    Error_Pos = "40"
                    prc_Campo2(R_CLI, "PCOCLI", Linea)
                    Error_Pos = "41"
                    prc_Campo2(R_CLI, "EMACLI", Linea)           'Dirección de Correo Electrónico
                    Error_Pos = "42"
                    prc_Campo2(R_CLI, "WEBCLI", Linea)           'Página WEB
                    Error_Pos = "43"
                    prc_Campo2(R_CLI, "MEMCLI", Linea)           'Comentario
                    Error_Pos = "44"
                    ' The registration date is read with Val, so only the leading digits of the
                    ' field are kept.
                    prc_Campo2(R_CLI, "FELCLI", Linea, True)           'Fecha de Alta
                    Error_Pos = "45"
                    prc_Campo2(R_CLI, "DEPCLI", Linea, True)           'Departamento
                    Error_Pos = "46"
                    prc_Campo2(R_CLI, "SUBCLI", Linea, True)           'Subcentro
                    Error_Pos = "47"
                    prc_Campo2(R_CLI, "CPA1CLI", Linea)           'Comunidad Autónoma
                    Error_Pos = "48"
                    prc_Campo2(R_CLI, "CPA2CLI", Linea)           'Provincia
                    Error_Pos = "49"
                    prc_Campo2(R_CLI, "CPA3CLI", Linea)
                    Error_Pos = "50"
                    prc_Campo2(R_CLI, "CPA4CLI", Linea)
                    Error_Pos = "51"
                    prc_Campo2(R_CLI, "CPA5CLI", Linea)
                    Error_Pos = ""
                    Formulario.Label3.Text = "Convirtiendo Clientes: " & R_CLI.Item("CODCLI") & " - " & R_CLI.Item("NOMCLI")
                    Formulario.Label3.Refresh()
                    If NuevaFila = True Then
                        Tabla.Rows.Add(R_CLI)
                    End If
                End While
            End Using

            Formulario.Label3.Text = "Insertando clientes en la base de datos..."
            If Tabla.Rows.Count > 0 AndAlso IsNothing(Tabla.GetChanges()) = False AndAlso Tabla.GetChanges.Rows.Count > 0 Then
                ' Only new or modified customers are written, keyed on CODCLI.
                EscribirRegistrosNuevosSobreescribiendo("F_CLI", fnc_DatatableAColeccion(Tabla.GetChanges), E_Fich, Nothing, {"CODCLI"})
            End If
        Catch ex As Exception
            ' One failure ends the customer import for this run and is logged with its record and
            ' field positions.
            Me.TextoErrores = Me.TextoErrores & "Clientes: (" & Reg & "/" & Error_Pos & ") " & ex.Message & vbCrLf
        End Try
    End Sub
    ''' <summary>
    ''' Imports PRO.TXT into F_PRO, keyed on CODPRO, with records marked P001. It uses the same
    ''' pattern as the customer import, but with its own field list, including the special discount
    ''' type (TDEPRO).
    ''' </summary>
    Public Sub prc_PRO(ByRef Formulario As Form_ConectorContaSOL)
        Dim Reg As Long
        Dim Linea As String
        Dim Error_Pos As String = ""
        Dim CodigoMaestro As String

        Try
            Formulario.Refresh()
            Dim R_PRO As DataRow
            Dim LinFich As String = CarpetaTxt & "PRO.TXT"
            Dim Tabla As DataTable = fnc_CargarDatos("SELECT * FROM F_PRO;", E_Fich)

            With Tabla
                Dim PrimaryKeys(1) As DataColumn
                PrimaryKeys(0) = Tabla.Columns.Item("CODPRO")
                Tabla.PrimaryKey = PrimaryKeys
                Tabla.AcceptChanges()
            End With

            Using objStreamReader As New StreamReader(LinFich, Encoding.GetEncoding(28591))
                While objStreamReader.EndOfStream = False
                    NuevaFila = False

                    Reg += 1
                    Linea = objStreamReader.ReadLine
                    If Right(Linea, 1) <> CaracterSeparador Then Linea = Linea & CaracterSeparador
                    If Left(Linea, 1) = "'" Then
                        Linea = objStreamReader.ReadLine
                        If Right(Linea, 1) <> CaracterSeparador Then Linea = Linea & CaracterSeparador
                    End If
                    Error_Pos = "00"
                    ' A wrong marker logs an error and stops the supplier file, keeping the rows
                    ' already read for the final write.
                    If prc_Campo(Linea) <> "P001" Then
                        Me.TextoErrores = Me.TextoErrores & "Proveedores: (" & Reg & "/" & Error_Pos & ") Identificador de registro no válido." & vbCrLf
                        Exit While
                    End If

                    CodigoMaestro = prc_Campo(Linea)
                    R_PRO = Tabla.Rows.Find(CodigoMaestro)
                    If IsNothing(R_PRO) Then
                        R_PRO = Tabla.NewRow
                        NuevaFila = True
                    End If

                    Error_Pos = "01"
                    If IsDBNull(R_PRO.Item("CODPRO")) = True OrElse R_PRO.Item("CODPRO") <> CodigoMaestro Then
                        R_PRO.Item("CODPRO") = CodigoMaestro
                    End If
                    Error_Pos = "02"
                    prc_Campo2(R_PRO, "NOMPRO", Linea)
                    Error_Pos = "03"
                    prc_Campo2(R_PRO, "IFIPRO", Linea, True)           'Clasificación Fiscal TIPO DE IDENTIFICACIÓN FISCAL (1=NIF,2=NIF-IVA,3=PASAPORTE,4=DOCUMENTO OFICIAL:,5=CIF,6=CERTIFICADO DE RESIDENCIA)
                    Error_Pos = "04"
                    prc_Campo2(R_PRO, "CIFPRO", Linea)
                    Error_Pos = "05"
                    prc_Campo2(R_PRO, "IMPPRO", Linea, True)           'Poner en impresos (0=NO,-1=SI)
                    Error_Pos = "06"
                    prc_Campo2(R_PRO, "CONPRO", Linea)           'Contacto Principal
                    Error_Pos = "07"
                    prc_Campo2(R_PRO, "CHAPRO", Linea)
                    Error_Pos = "08"
                    prc_Campo2(R_PRO, "CCOPRO", Linea)           'Cuenta de Crédito
                    Error_Pos = "09"
                    prc_Campo2(R_PRO, "CC2PRO", Linea)           'Cuenta de Crédito
                    Error_Pos = "00"
                    prc_Campo2(R_PRO, "CC3PRO", Linea)           'Cuenta de Crédito
                    Error_Pos = "11"
                    prc_Campo2(R_PRO, "CBAPRO", Linea)
                    Error_Pos = "12"
                    prc_Campo2(R_PRO, "CARPRO", Linea)
                    Error_Pos = "13"
                    prc_Campo2(R_PRO, "TIPPRO", Linea, True)           'Tipo
                    Error_Pos = "14"
                    prc_Campo2(R_PRO, "TREPRO", Linea, True)           'Tipo de Recargo(0=No aplica, 1=Línea)
                    Error_Pos = "15"
                    prc_Campo2(R_PRO, "RETPRO", Linea, , True)           'Porcentaje de Retención
                    Error_Pos = "16"
                    prc_Campo2(R_PRO, "TDEPRO", Linea, True)           'Tipo de Descuento Especial
                    Error_Pos = "17"
                    prc_Campo2(R_PRO, "COPPRO", Linea, True)           'Cuenta de Compras y Gastos Erróneos
                    Error_Pos = "18"
                    prc_Campo2(R_PRO, "ACPPRO", Linea, True)           'Añadir Concepto de Explicación a Apunte del Proveedor
                    Error_Pos = "19"
                    prc_Campo2(R_PRO, "TPIPRO", Linea, True)           'Tipo de Impuesto a Aplicar(1=IVA, 2=IGIC)
                    Error_Pos = "20"
                    prc_Campo2(R_PRO, "IVAPRO", Linea, , True)           'Tipo de IVA
                    Error_Pos = "21"
                    prc_Campo2(R_PRO, "RECPRO", Linea, , True)           'Tipo de Recargo
                    Error_Pos = "22"
                    prc_Campo2(R_PRO, "NCOPRO", Linea)           'Número de Cuenta Contable por Defecto
                    Error_Pos = "23"
                    prc_Campo2(R_PRO, "SIGPRO", Linea)           'Sigla del domicilio
                    Error_Pos = "24"
                    prc_Campo2(R_PRO, "DOMPRO", Linea)           'Nombre del domicilio
                    Error_Pos = "25"
                    prc_Campo2(R_PRO, "NUMPRO", Linea)
                    Error_Pos = "26"
                    ' The postcode is read with Val, so it is stored as a number made of the
                    ' field's leading digits.
                    prc_Campo2(R_PRO, "CPOPRO", Linea, True)           'Código Postal
                    Error_Pos = "27"
                    prc_Campo2(R_PRO, "POBPRO", Linea)           'Nombre de la Población
                    Error_Pos = "28"
                    prc_Campo2(R_PRO, "POVPRO", Linea)           'Nombre de la Provincia
                    Error_Pos = "29"
                    prc_Campo2(R_PRO, "PAIPRO", Linea)           'Nombre del País
                    Error_Pos = "30"
                    prc_Campo2(R_PRO, "TELPRO", Linea)           'Teléfono
                    Error_Pos = "31"
                    prc_Campo2(R_PRO, "MOVPRO", Linea)
                    Error_Pos = "32"
                    prc_Campo2(R_PRO, "FAXPRO", Linea)           'Fax
                    Error_Pos = "33"
                    prc_Campo2(R_PRO, "BANPRO", Linea)
                    Error_Pos = "34"
                    prc_Campo2(R_PRO, "ENTPRO", Linea)           'Código Entidad Dcº Bancario
                    Error_Pos = "35"
                    prc_Campo2(R_PRO, "OFIPRO", Linea)           'Código Oficina de Bco. Dcº Bancario
                    Error_Pos = "36"
                    prc_Campo2(R_PRO, "DCOPRO", Linea)           'DC del Banco Dcº Bancario
                    Error_Pos = "37"
                    prc_Campo2(R_PRO, "CTAPRO", Linea)           'Número de Cuenta dcº Bancario
                    Error_Pos = "38"
                    prc_Campo2(R_PRO, "IBAPRO", Linea)           'Número de Cuenta dcº Bancario
                    Error_Pos = "39"
                    prc_Campo2(R_PRO, "FPAPRO", Linea)           'Forma de Pago
                    Error_Pos = "40"
                    prc_Campo2(R_PRO, "PCOPRO", Linea)           'Plantilla de Cálculo
                    Error_Pos = "41"
                    prc_Campo2(R_PRO, "EMAPRO", Linea)           'Dirección de Correo Electrónico
                    Error_Pos = "42"
                    prc_Campo2(R_PRO, "WEBPRO", Linea)           'Página WEB
                    Error_Pos = "43"
                    prc_Campo2(R_PRO, "MEMPRO", Linea)           'Comentario
                    Error_Pos = "44"
                    prc_Campo2(R_PRO, "DEPPRO", Linea, True)           'Departamento
                    Error_Pos = "45"
                    prc_Campo2(R_PRO, "SUBPRO", Linea, True)           'Subcentro
                    Error_Pos = "46"
                    prc_Campo2(R_PRO, "CPA1PRO", Linea)           'CCAA
                    Error_Pos = "47"
                    prc_Campo2(R_PRO, "CPA2PRO", Linea)           'Provincia
                    Error_Pos = "48"
                    prc_Campo2(R_PRO, "CPA3PRO", Linea)
                    Error_Pos = "59"
                    prc_Campo2(R_PRO, "CPA4PRO", Linea)
                    Error_Pos = "50"
                    prc_Campo2(R_PRO, "CPA5PRO", Linea)
                    Error_Pos = ""
                    Formulario.Label3.Text = "Convirtiendo proveedores: " & R_PRO.Item("CODPRO") & " - " & R_PRO.Item("NOMPRO")
                    Formulario.Label3.Refresh()
                    If NuevaFila = True Then
                        Tabla.Rows.Add(R_PRO)
                    End If
                End While
            End Using
            Formulario.Label3.Text = "Insertando proveedores en la base de datos..."
            If Tabla.Rows.Count > 0 AndAlso IsNothing(Tabla.GetChanges()) = False AndAlso Tabla.GetChanges.Rows.Count > 0 Then
                ' Changed supplier rows are written in one call, keyed on CODPRO.
                EscribirRegistrosNuevosSobreescribiendo("F_PRO", fnc_DatatableAColeccion(Tabla.GetChanges), E_Fich, Nothing, {"CODPRO"})
            End If
        Catch ex As Exception
            ' Any exception ends the supplier step; the entry import still runs afterwards.
            Me.TextoErrores = Me.TextoErrores & "Proveedores: (" & Reg & "/" & Error_Pos & ") " & ex.Message & vbCrLf
        End Try
    End Sub
    ''' <summary>
    ''' Imports APU.TXT into F_APU. Each line is one entry line, keyed by diary, date, entry number
    ''' and order. An entry number of 0 is replaced according to the configured numbering. Each line
    ''' also calls prc_SaldarApunte to add its amounts to the account balances, and changed rows are
    ''' written at the end.
    ''' </summary>
    Public Sub prc_APU(ByRef Formulario As Form_ConectorContaSOL)
        Dim Linea As String
        Dim R_Dia As Collection
        Dim Error_Pos As String = ""
        Dim Diario As Integer
        Dim FechaAp As Date
        Dim AsientoAp As Long
        Dim OrdenAp As Long
        Dim Reg As Long
        Dim Dato As String
        Dim Asi As Long
        Try
            Formulario.Refresh()
            Dim R_APU As DataRow
            Dim LinFich As String = CarpetaTxt & "APU.TXT"
            Dim Tabla As DataTable = fnc_CargarDatos("SELECT * FROM F_APU;", E_Fich)

            With Tabla
                ' The four key columns identify one line of one entry: diary, date, entry number
                ' and line order.
                Dim PrimaryKeys(4) As DataColumn
                PrimaryKeys(0) = Tabla.Columns.Item("DIAAPU")
                PrimaryKeys(1) = Tabla.Columns.Item("FECAPU")
                PrimaryKeys(2) = Tabla.Columns.Item("ASIAPU")
                PrimaryKeys(3) = Tabla.Columns.Item("ORDAPU")
                Tabla.PrimaryKey = PrimaryKeys
            End With

            ' Reads the entry-input settings. V_AsiAut becomes true when automatic numbering is on
            ' (value 1), and V_AsiAutGeneral becomes true when the numbers run as a single
            ' sequence per diary.
            Dim Configuracion As New Clase_ConfiguracionEntradaApuntes(Clase_ConfiguracionEntradaApuntes.eConfiguracionALeer.Todo)
            V_AsiAut = (Configuracion.cIntrAsiNumAsiAuto = 1)
            V_AsiAutGeneral = (Configuracion.cIntrAsiNumAsiAutoCorrelativos = Clase_ConfiguracionEntradaApuntes.eUtilizarNumAsiAutomaticos.NumCorrelativoGeneral)

            Using objStreamReader As New StreamReader(LinFich, Encoding.GetEncoding(28591))
                While objStreamReader.EndOfStream = False
                    NuevaFila = False

                    Reg += 1
                    Linea = objStreamReader.ReadLine
                    If Right(Linea, 1) <> CaracterSeparador Then Linea = Linea & CaracterSeparador
                    If Left(Linea, 1) = "'" Then
                        Linea = objStreamReader.ReadLine
                        If Right(Linea, 1) <> CaracterSeparador Then Linea = Linea & CaracterSeparador
                    End If

                    Error_Pos = "00"
                    ' Every line must start with A001; otherwise reading stops and the lines
                    ' already read are still written.
                    If prc_Campo(Linea) <> "A001" Then
                        Me.TextoErrores = Me.TextoErrores & "Apuntes: (" & Reg & "/" & Error_Pos & ") Identificador de registro no válido." & vbCrLf
                        Exit While
                    End If

                    Error_Pos = "01"
                    ' The diary is read with Val, so a non-numeric field gives 0.
                    Diario = Val(prc_Campo(Linea))
                    Error_Pos = "02"
                    ' CDate throws on a date it cannot parse, which ends the whole entry import
                    ' through the Catch.
                    FechaAp = CDate(prc_Campo(Linea))
                    Error_Pos = "03"
                    AsientoAp = CLng(Val(prc_Campo(Linea)))
                    Error_Pos = "04"
                    OrdenAp = CLng(Val(prc_Campo(Linea)))

                    ' Numbering only happens for lines whose entry number is 0; lines with a
                    ' number keep it.
                    If AsientoAp = 0 Then
                        ' A new number is computed only on line order 1. Later lines of the same
                        ' entry also read 0 and reuse Asi, which keeps its value across loop
                        ' passes; lines (0,1), (0,2) and (0,3) therefore all share one number.
                        If OrdenAp = 1 Then
                            If V_AsiAut Then
                                If V_AsiAutGeneral Then
                                    ' Single sequence per diary: start from the stored counter
                                    ' ASIDIA.
                                    R_Dia = LeerRegSel("SELECT ASIDIA FROM F_DIA WHERE CODDIA=" & Diario & ";", E_Fich, False)
                                    Asi = R_Dia("ASIDIA")
                                    ' Skips numbers that are taken. For example, if ASIDIA is 10
                                    ' and LeerAsiento finds lines for 10 and 11 on that diary and
                                    ' date, Asi ends at 12.
                                    Do While LeerAsiento(Diario, FechaAp, Asi, E_Fich).Count > 0
                                        Asi += 1
                                    Loop
                                    R_Dia = New Collection
                                    ' The counter is saved as the next free number, 13 in that
                                    ' example, writing only ASIDIA through the key CODDIA.
                                    R_Dia.Add(Asi + 1, "ASIDIA")

                                    EscribirRegistroNuevo("F_DIA", R_Dia, 2, E_Fich, False, "CODDIA", Diario)
                                Else
                                    ' Numbering per diary and date: the highest number already
                                    ' stored for that pair, plus one.
                                    R_Dia = LeerRegSel("SELECT MAX(F_APU.ASIAPU) AS MAXI, DIAAPU, FECAPU FROM F_APU GROUP BY DIAAPU, FECAPU HAVING (DIAAPU=" & Diario & ") AND (FECAPU=" & FechaAp.FormatoSQL(True) & ");", E_Fich, False)
                                    If R_Dia.Count > 0 Then
                                        Asi = R_Dia("MAXI") + 1
                                    Else
                                        ' When the database has nothing for that diary and date,
                                        ' the first lines of entries read earlier in this run,
                                        ' which exist only in Tabla, are searched. The highest
                                        ' number plus one is used, or 1 if there are none.
                                        Dim DatosFiltrados() As DataRow = Tabla.Select("DIAAPU='" & Diario & "' AND FECAPU=" & FechaAp.FormatoSQL(True) & " AND ORDAPU = 1", "ASIAPU DESC")
                                        If DatosFiltrados.Length > 0 Then
                                            Asi = DatosFiltrados(0).Item("ASIAPU") + 1
                                        Else
                                            Asi = 1
                                        End If
                                    End If
                                End If
                            Else
                                ' Without automatic numbering, the number is the highest one
                                ' stored for the diary across all dates, plus one.
                                R_Dia = LeerRegSel("SELECT Max(F_APU.ASIAPU) AS MAXI, F_APU.DIAAPU From F_APU GROUP BY F_APU.DIAAPU  HAVING (((F_APU.DIAAPU)=" & Diario & "));", E_Fich, False)
                                Asi = R_Dia("MAXI") + 1
                            End If
                        End If
                        AsientoAp = Asi
                    End If

                    ' Find takes the four key values in the order the key columns were declared.
                    R_APU = Tabla.Rows.Find({Diario, FechaAp, AsientoAp, OrdenAp})
                    If IsNothing(R_APU) Then
                        R_APU = Tabla.NewRow
                        NuevaFila = True
                    End If

                    ' The key columns are written only when they differ, so a matched existing row
                    ' stays Unchanged unless a data field changes.
                    If IsDBNull(R_APU.Item("DIAAPU")) = True OrElse R_APU.Item("DIAAPU") <> Diario Then
                        R_APU.Item("DIAAPU") = Diario
                    End If
                    If IsDBNull(R_APU.Item("FECAPU")) = True OrElse R_APU.Item("FECAPU") <> FechaAp Then
                        R_APU.Item("FECAPU") = FechaAp
                    End If
                    If IsDBNull(R_APU.Item("ASIAPU")) = True OrElse R_APU.Item("ASIAPU") <> AsientoAp Then
                        R_APU.Item("ASIAPU") = AsientoAp
                    End If
                    If IsDBNull(R_APU.Item("ORDAPU")) = True OrElse R_APU.Item("ORDAPU") <> OrdenAp Then
                        R_APU.Item("ORDAPU") = OrdenAp
                    End If

                    Error_Pos = "05"
                    ' Account, concept, document, debit or credit side (D-HAPU), both amounts and
                    ' the remaining columns follow in the file's field order; text columns stay
                    ' text.
                    prc_Campo2(R_APU, "CUEAPU", Linea)
                    Error_Pos = "06"
                    prc_Campo2(R_APU, "CONAPU", Linea)
                    Error_Pos = "07"
                    prc_Campo2(R_APU, "DOCAPU", Linea)
                    Error_Pos = "08"
                    prc_Campo2(R_APU, "D-HAPU", Linea)
                    Error_Pos = "09"
                    prc_Campo2(R_APU, "IMEAPU", Linea)
                    Error_Pos = "10"
                    prc_Campo2(R_APU, "IMPAPU", Linea)
                    Error_Pos = "11"
                    prc_Campo2(R_APU, "MONAPU", Linea)
                    Error_Pos = "12"
                    prc_Campo2(R_APU, "PUNAPU", Linea)
                    Error_Pos = "13"
                    prc_Campo2(R_APU, "TIVAPU", Linea)
                    Error_Pos = "14"
                    prc_Campo2(R_APU, "CIVAPU", Linea, True)
                    Error_Pos = "15"
                    prc_Campo2(R_APU, "DEPAPU", Linea, True)
                    Error_Pos = "16"
                    prc_Campo2(R_APU, "SUBAPU", Linea, True)
                    Error_Pos = "17"
                    prc_Campo2(R_APU, "IMAAPU", Linea)
                    Error_Pos = "18"
                    prc_Campo2(R_APU, "UCRAPU", Linea, True)
                    Error_Pos = "19"
                    ' Date fields are assigned as read, and only when non-empty; the table's
                    ' column type does the conversion.
                    Dato = prc_Campo(Linea)
                    If Dato <> "" Then
                        If IsDBNull(R_APU.Item("FCRAPU")) = True OrElse R_APU.Item("FCRAPU") <> Dato Then
                            R_APU.Item("FCRAPU") = Dato
                        End If
                    End If
                    Error_Pos = "20"
                    prc_Campo2(R_APU, "UUMAPU", Linea, True)
                    Error_Pos = "21"
                    Dato = prc_Campo(Linea)
                    If Dato <> "" Then
                        If IsDBNull(R_APU.Item("FUMAPU")) = True OrElse R_APU.Item("FUMAPU") <> Dato Then
                            R_APU.Item("FUMAPU") = Dato
                        End If
                    End If
                    Error_Pos = "22"
                    prc_Campo2(R_APU, "GUIDAPU", Linea)
                    Error_Pos = ""
                    Formulario.Label3.Text = "Convirtiendo apuntes: " & R_APU.Item("DIAAPU") & " - " & R_APU.Item("FECAPU")
                    Formulario.Label3.Refresh()
                    ' Adds the line's amounts to the balances (True means add). The line is read
                    ' back from F_APU in the database, not from Tabla, so only lines already
                    ' stored under this key are counted; this run's rows are written only after
                    ' the loop.
                    prc_SaldarApunte(Diario, FechaAp, AsientoAp, OrdenAp, True, E_Fich, "")
                    ' New rows are added after the balance call, so they are part of the final
                    ' write.
                    If NuevaFila = True Then
                        Tabla.Rows.Add(R_APU)
                    End If
                End While
            End Using

            Formulario.Label3.Text = "Insertando apuntes en la base de datos..."
            If Tabla.Rows.Count > 0 AndAlso IsNothing(Tabla.GetChanges()) = False AndAlso Tabla.GetChanges.Rows.Count > 0 Then
                ' All changed entry lines are written in one call, keyed on the four key columns.
                EscribirRegistrosNuevosSobreescribiendo("F_APU", fnc_DatatableAColeccion(Tabla.GetChanges), E_Fich, Nothing, {"DIAAPU", "FECAPU", "ASIAPU", "ORDAPU"})
            End If

        Catch ex As Exception
            Me.TextoErrores = Me.TextoErrores & "Apuntes: (" & Reg & "/" & Error_Pos & ") " & ex.Message & vbCrLf
        End Try
    End Sub
    ''' <summary>
    ''' Finds one stored entry line by diary, date, entry number and order, optionally limited to
    ''' one account, and passes it to prc_SaldarApunte2. V_Accion True adds its amounts to the
    ''' balances and False subtracts them. When no line matches, nothing changes.
    ''' </summary>
    Public Sub prc_SaldarApunte(ByVal v_Dia As Integer, ByVal V_Fec1 As Date, ByVal V_Asi1 As Long, ByVal V_Ord As Long, _
                                ByVal V_Accion As Boolean, ByVal Ubic As String, Optional ByVal V_Cue As String = "")
        'V_Accion = True;  Sumar el importe del apunte
        'V_Accion = False; Restar el importe del apunte
        Dim R_Apu As New Collection
        Dim V_CondDiario As String = " (DIAAPU=" & v_Dia & ") AND "
        Dim Fecha As Object = Format(V_Fec1, "mm/dd/yyyy")
        Dim SQLText As String
        Dim V_CondCuenta As String = ""
        ' Single quotes in the account are doubled so that the value stays inside the SQL string
        ' literal, e.g. O'B becomes O''B.
        If V_Cue = "" Then V_CondCuenta = "" Else V_CondCuenta = " (CUEAPU='" & Replace(V_Cue, "'", "''") & "') AND "

        '---------//Leer Apunte en Curso//---------
        SQLText = "SELECT * FROM F_APU WHERE " & V_CondDiario & V_CondCuenta & " FECAPU=" & V_Fec1.FormatoSQL(True) _
            & " AND ASIAPU=" & V_Asi1 & " AND ORDAPU=" & V_Ord & " ORDER BY DIAAPU, FECAPU, ASIAPU, ORDAPU ASC;"

        ' Ubic names the data source to read, so the same routine can work on a data source other
        ' than E_Fich.
        R_Apu = LeerRegSel(SQLText, Ubic, False)

        If R_Apu.Count > 0 Then
            '----------//Actualizar Saldo del Apunte//---------
            prc_SaldarApunte2(R_Apu, V_Accion, Ubic, V_Cue)
        End If
    End Sub
    ''' <summary>
    ''' Adds or subtracts one entry line's amounts in F_SAL for its diary. The line's account and
    ''' every parent level marked in Sesion.FormatoCuenta are updated. The amount goes into the
    ''' period column for the line's side (D or H). Missing balance rows are created, and all
    ''' touched rows are written in one call keyed on CUESAL and DIASAL.
    ''' </summary>
    Public Sub prc_SaldarApunte2(ByVal R_Apu As Collection, ByVal V_Accion As Boolean, ByVal Ubic As String, Optional ByVal V_Cue As String = "")
        Dim V_CondSaldos As String
        Dim V_Pos As Integer
        Dim V_Pos0 As Integer
        Dim V_Periodo As Integer
        Dim V_Signo As Integer
        If V_Accion = True Then V_Signo = 1 Else V_Signo = -1
        Dim R_FilaSaldo As DataRow
        Dim R_TablaSaldos As DataTable
        Dim V_SALISN As Boolean

        ' Period 0 is the opening entry, 13 the regularisation entry and 14 the closing entry;
        ' each needs both the session's date and its number to match. Any other line uses its
        ' month, 1 to 12.
        Dim FechaApunte As Date = R_Apu("FECAPU")
        Dim AsientoApunte As Integer = R_Apu("ASIAPU")
        If FechaApunte = Sesion.FechaAsientoApertura And AsientoApunte = Sesion.NumAsientoApertura Then
            V_Periodo = 0
        ElseIf FechaApunte = Sesion.FechaAsientoRegularizacion And AsientoApunte = Sesion.NumAsientoRegularizacion Then
            V_Periodo = 13
        ElseIf FechaApunte = Sesion.FechaAsientoCierre And AsientoApunte = Sesion.NumAsientoCierre Then
            V_Periodo = 14
        Else
            ' For example, a normal line dated in March goes to period 3.
            V_Periodo = Month(FechaApunte)
        End If

        '---------//Meter el saldo en el diario en curso//---------
        Dim V_Fich1(4) As Byte

        ' A line without an account touches no balance.
        If R_Apu.Item("CUEAPU") <> "" Then
            V_CondSaldos = "DIASAL=" & R_Apu.Item("DIAAPU") & " AND ("
            ' Walks from the full account length down to 1 and keeps a prefix when FormatoCuenta
            ' has 1 at that position, plus the full account itself. With account 4300001 and 1 at
            ' positions 1 to 3, the condition becomes CUESAL='4300001' OR '430' OR '43' OR '4' for
            ' this diary.
            For V_Pos = R_Apu.Item("CUEAPU").ToString.Length To 1 Step -1
                If Mid(Sesion.FormatoCuenta, V_Pos, 1) = "1" Or V_Pos = R_Apu.Item("CUEAPU").ToString.Length Then
                    ' OR is added before every prefix except the first, which directly follows the
                    ' opening parenthesis.
                    If Right(V_CondSaldos, 1) <> "(" Then V_CondSaldos = V_CondSaldos & " OR "
                    V_CondSaldos = V_CondSaldos & "CUESAL='" & Replace(Left(R_Apu.Item("CUEAPU").ToString, V_Pos), "'", "''") & "' "
                End If
            Next
            R_TablaSaldos = New DataTable
            ' All balance rows that could be touched are loaded in one query, and the condition's
            ' opening parenthesis is closed here.
            R_TablaSaldos = fnc_CargarDatos("SELECT * FROM F_SAL WHERE " & V_CondSaldos & ");", Ubic)

            ' Gathers one collection per touched balance row, so they can all be written together
            ' after the loop.
            Dim ColSaldos As New Collection

            ' This loop picks exactly the same prefixes as the condition loop above, so each one
            ' finds its row in R_TablaSaldos or gets a new one.
            For V_Pos = R_Apu.Item("CUEAPU").ToString.Length To 1 Step -1
                If Mid(Sesion.FormatoCuenta, V_Pos, 1) = "1" Or V_Pos = R_Apu.Item("CUEAPU").ToString.Length Then
                    R_FilaSaldo = Nothing
                    V_SALISN = False

                    If R_TablaSaldos.Rows.Count > 0 Then
                        ' Picks the loaded row for this prefix; the quote doubling matches the one
                        ' in the SQL condition.
                        R_FilaSaldo = R_TablaSaldos.Select("CUESAL = '" & Replace(Left(R_Apu.Item("CUEAPU").ToString, V_Pos), "'", "''") & "'").FirstOrDefault
                    End If
                    ' A missing balance row is created for this prefix and diary.
                    If IsNothing(R_FilaSaldo) = True Then
                        R_FilaSaldo = R_TablaSaldos.NewRow
                        R_FilaSaldo.Item("CUESAL") = Left(R_Apu.Item("CUEAPU").ToString, V_Pos)
                        R_FilaSaldo.Item("DIASAL") = R_Apu.Item("DIAAPU")
                        ' Only the 15 period columns of this line's side (P and E, periods 0 to
                        ' 14) are zeroed; the other side stays null until prc_ComprobarSaldosNulos
                        ' runs.
                        For V_Pos0 = 0 To 14
                            R_FilaSaldo.Item("P" & R_Apu("D-HAPU") & V_Pos0 & "SAL") = 0
                            R_FilaSaldo.Item("E" & R_Apu("D-HAPU") & V_Pos0 & "SAL") = 0
                        Next
                        V_SALISN = True
                    End If
                    Dim V_ColumnaP, V_SaldoP, V_ColumnaE, V_SaldoE As Object
                    ' The column name joins P, the side and the period; a debit line (D) in period
                    ' 3 updates PD3SAL with IMPAPU.
                    V_ColumnaP = R_TablaSaldos.Columns.IndexOf("P" & R_Apu("D-HAPU") & V_Periodo & "SAL")
                    V_SaldoP = IIf(IsDBNull(R_FilaSaldo.Item(V_ColumnaP)), 0, R_FilaSaldo.Item(V_ColumnaP))
                    ' V_Signo is 1 or -1, so the same code adds or removes the line. A null
                    ' period value counts as 0.
                    R_FilaSaldo.Item(V_ColumnaP) = V_SaldoP + (R_Apu("IMPAPU") * V_Signo)
                    ' The E columns hold the second amount, IMEAPU, under the same side and
                    ' period, e.g. ED3SAL.
                    V_ColumnaE = R_TablaSaldos.Columns.IndexOf("E" & R_Apu("D-HAPU") & V_Periodo & "SAL")
                    V_SaldoE = IIf(IsDBNull(R_FilaSaldo.Item(V_ColumnaE)), 0, R_FilaSaldo.Item(V_ColumnaE))
                    R_FilaSaldo.Item(V_ColumnaE) = V_SaldoE + (R_Apu("IMEAPU") * V_Signo)
                    ' A new row is added only after its amounts are set, so its values are
                    ' complete when it joins the table.
                    If V_SALISN = True Then R_TablaSaldos.Rows.Add(R_FilaSaldo)


                    ' Replaces every remaining null period value with 0, for all rows of the
                    ' table, before the row is converted.
                    prc_ComprobarSaldosNulos(R_TablaSaldos)
                    ' The row is copied into a collection keyed by column name, in the table's
                    ' column order.
                    ColSaldos.Add(fnc_DataRowAColeccion(R_TablaSaldos, R_FilaSaldo))
                End If
            Next
            ' Nothing is written when no prefix was selected.
            If ColSaldos.Count > 0 Then
                EscribirRegistrosNuevosSobreescribiendo("F_SAL", ColSaldos, Ubic, Nothing, {"CUESAL", "DIASAL"})
            End If
        End If
    End Sub
    ''' <summary>
    ''' For each row, sets any null value among the 60 balance columns to 0: PD, PH, ED and EH for
    ''' periods 0 to 14. Written balance rows therefore carry numbers in every period, not nulls.
    ''' Rows already holding values keep them.
    ''' </summary>
    Public Sub prc_ComprobarSaldosNulos(ByRef TablaSaldos As DataTable)
        For Each RowSaldo As DataRow In TablaSaldos.Rows
            For Pos As Integer = 0 To 14
                If IsDBNull(RowSaldo("PD" & Pos & "SAL")) = True Then RowSaldo("PD" & Pos & "SAL") = 0
                If IsDBNull(RowSaldo("PH" & Pos & "SAL")) = True Then RowSaldo("PH" & Pos & "SAL") = 0
                If IsDBNull(RowSaldo("ED" & Pos & "SAL")) = True Then RowSaldo("ED" & Pos & "SAL") = 0
                If IsDBNull(RowSaldo("EH" & Pos & "SAL")) = True Then RowSaldo("EH" & Pos & "SAL") = 0
            Next
        Next
    End Sub
    ''' <summary>
    ''' Copies one row into a Collection with one item per column, keyed by column name, in the
    ''' table's column order. This is the shape the balance write receives.
    ''' </summary>
    Private Function fnc_DataRowAColeccion(ByVal Tabla As DataTable, ByVal Fila As DataRow) As Collection
        Dim ColOrdenada As New Collection
        ColOrdenada = New Collection
        For i As Integer = 0 To Tabla.Columns.Count - 1
            ColOrdenada.Add(Fila.Item(i), Tabla.Columns(i).ColumnName)
        Next
        Return ColOrdenada
    End Function
    ''' <summary>
    ''' Imports IVR.TXT (output VAT or IGIC registers) into F_IVR, keyed on CODIVR. Each record's
    ''' optional fourth and fifth breakdown blocks go into F_PIR, keyed on CODPIR and POSPIR. Both
    ''' tables are loaded, matched and written back as changes, with F_IVR first.
    ''' </summary>
    Public Sub prc_IVR(ByRef Formulario As Form_ConectorContaSOL)
        Dim Reg As Long
        Dim Linea As String
        Dim Error_Pos As String = ""
        Dim CodigoMaestro As Long
        Dim Dato As String

        Try
            Formulario.Refresh()
            Dim R_IVR As DataRow
            Dim LinFich As String = CarpetaTxt & "IVR.TXT"
            Dim Tabla, Tabla2 As DataTable
            Tabla = fnc_CargarDatos("SELECT * FROM F_IVR;", E_Fich)
            ' F_PIR holds the breakdown positions of each register, keyed by register code and
            ' position; only positions 4 and 5 are filled here.
            Tabla2 = fnc_CargarDatos("SELECT * FROM F_PIR;", E_Fich)

            With Tabla
                Dim PrimaryKeys(1) As DataColumn
                PrimaryKeys(0) = Tabla.Columns.Item("CODIVR")
                Tabla.PrimaryKey = PrimaryKeys
                Tabla.AcceptChanges()
            End With

            With Tabla2
                ' Two-column key, so that Rows.Find can look up {code, position}.
                Dim PrimaryKeys(2) As DataColumn
                PrimaryKeys(0) = Tabla2.Columns.Item("CODPIR")
                PrimaryKeys(1) = Tabla2.Columns.Item("POSPIR")
                Tabla2.PrimaryKey = PrimaryKeys
                Tabla2.AcceptChanges()
            End With

            Using objStreamReader As New StreamReader(LinFich, Encoding.GetEncoding(28591))
                While objStreamReader.EndOfStream = False
                    NuevaFila = False

                    Reg += 1
                    Linea = objStreamReader.ReadLine
                    If Right(Linea, 1) <> CaracterSeparador Then Linea = Linea & CaracterSeparador
                    If Left(Linea, 1) = "'" Then
                        Linea = objStreamReader.ReadLine
                        If Right(Linea, 1) <> CaracterSeparador Then Linea = Linea & CaracterSeparador
                    End If

                    Error_Pos = "00"
                    ' Records must start with R001; a wrong marker stops the file and keeps the
                    ' rows read so far.
                    If prc_Campo(Linea) <> "R001" Then
                        Me.TextoErrores = Me.TextoErrores & "IVA/IGIC repercutido: (" & Reg & "/" & Error_Pos & ") Identificador de registro no válido." & vbCrLf
                        Exit While
                    End If

                    ' The register code is numeric and read with Val; a non-numeric code becomes
                    ' 0.
                    CodigoMaestro = Val(prc_Campo(Linea))
                    R_IVR = Tabla.Rows.Find(CodigoMaestro)
                    If IsNothing(R_IVR) Then
                        R_IVR = Tabla.NewRow
                        NuevaFila = True
                    End If

                    Error_Pos = "01"
                    If IsDBNull(R_IVR.Item("CODIVR")) = True OrElse R_IVR.Item("CODIVR") <> CodigoMaestro Then
                        R_IVR.Item("CODIVR") = CodigoMaestro
                    End If
                    Error_Pos = "02"
                    prc_Campo2(R_IVR, "LIBIVR", Linea)
                    Error_Pos = "03"
                    prc_Campo2(R_IVR, "COPIVR", Linea, True)
                    Error_Pos = "04"
                    prc_Campo2(R_IVR, "FACIVR", Linea)
                    Error_Pos = "05"
                    prc_Campo2(R_IVR, "NFAIVR", Linea, True)
                    Error_Pos = "06"
                    prc_Campo2(R_IVR, "PNUIVR", Linea)
                    Error_Pos = "07"
                    prc_Campo2(R_IVR, "UNUIVR", Linea)
                    Error_Pos = "08"
                    prc_Campo2(R_IVR, "NFRIVR", Linea)
                    Error_Pos = "09"
                    prc_Campo2(R_IVR, "BICIVR", Linea, , True)
                    Error_Pos = "10"
                    ' The invoice date (FFAIVR) is stored only when present.
                    Dato = prc_Campo(Linea)
                    If Dato <> "" Then
                        If IsDBNull(R_IVR.Item("FFAIVR")) = True OrElse R_IVR.Item("FFAIVR") <> Dato Then
                            R_IVR.Item("FFAIVR") = Dato
                        End If
                    End If
                    ' When the invoice date is a valid date, it is also copied to FROIVR as a
                    ' default; field 65 below replaces it when that field is not empty.
                    If Dato <> "" AndAlso IsDate(Dato) = True Then R_IVR.Item("FROIVR") = Dato
                    Error_Pos = "11"
                    Dato = prc_Campo(Linea)
                    If Dato <> "" Then
                        If IsDBNull(R_IVR.Item("FECIVR")) = True OrElse R_IVR.Item("FECIVR") <> Dato Then
                            R_IVR.Item("FECIVR") = Dato
                        End If
                    End If
                    Error_Pos = "12"
                    prc_Campo2(R_IVR, "TIPIVR", Linea)
                    Error_Pos = "13"
                    prc_Campo2(R_IVR, "TOIIVR", Linea, True)
                    Error_Pos = "14"
                    prc_Campo2(R_IVR, "PLAIVR", Linea, True)
                    Error_Pos = "15"
                    prc_Campo2(R_IVR, "EMIIVR", Linea)
                    Error_Pos = "16"
                    prc_Campo2(R_IVR, "DBIIVR", Linea)
                    Error_Pos = "17"
                    prc_Campo2(R_IVR, "OFDIVR", Linea)
                    Error_Pos = "18"
                    prc_Campo2(R_IVR, "IELIVR", Linea, True)
                    Error_Pos = "19"
                    prc_Campo2(R_IVR, "347IVR", Linea, True)
                    Error_Pos = "20"
                    prc_Campo2(R_IVR, "CUEIVR", Linea)
                    Error_Pos = "21"
                    prc_Campo2(R_IVR, "NOMIVR", Linea)
                    Error_Pos = "22"
                    prc_Campo2(R_IVR, "IFIIVR", Linea, True)
                    Error_Pos = "23"
                    prc_Campo2(R_IVR, "CIFIVR", Linea)
                    Error_Pos = "24"
                    prc_Campo2(R_IVR, "IMPIVR", Linea, True)
                    Error_Pos = "25"
                    prc_Campo2(R_IVR, "TOTIVR", Linea, , True)
                    Error_Pos = "26"
                    prc_Campo2(R_IVR, "SUPIVR", Linea, , True)
                    Error_Pos = "27"
                    prc_Campo2(R_IVR, "TRETIVR", Linea, , True)
                    Error_Pos = "28"
                    prc_Campo2(R_IVR, "PRETIVR", Linea, , True)
                    Error_Pos = "29"
                    prc_Campo2(R_IVR, "IRETIVR", Linea, , True)
                    Error_Pos = "30"
                    prc_Campo2(R_IVR, "PI1IVR", Linea, , True)
                    Error_Pos = "31"
                    prc_Campo2(R_IVR, "PI2IVR", Linea, , True)
                    Error_Pos = "32"
                    prc_Campo2(R_IVR, "PI3IVR", Linea, , True)
                    Error_Pos = "33"
                    prc_Campo2(R_IVR, "PR1IVR", Linea, , True)
                    Error_Pos = "34"
                    prc_Campo2(R_IVR, "PR2IVR", Linea, , True)
                    Error_Pos = "35"
                    prc_Campo2(R_IVR, "PR3IVR", Linea, , True)
                    Error_Pos = "36"
                    prc_Campo2(R_IVR, "BA0IVR", Linea, , True)
                    Error_Pos = "37"
                    prc_Campo2(R_IVR, "BA1IVR", Linea, , True)
                    Error_Pos = "38"
                    prc_Campo2(R_IVR, "BA2IVR", Linea, , True)
                    Error_Pos = "39"
                    prc_Campo2(R_IVR, "BA3IVR", Linea, , True)
                    Error_Pos = "40"
                    prc_Campo2(R_IVR, "CI1IVR", Linea, , True)
                    Error_Pos = "41"
                    prc_Campo2(R_IVR, "CI2IVR", Linea, , True)
                    Error_Pos = "42"
                    prc_Campo2(R_IVR, "CI3IVR", Linea, , True)
                    Error_Pos = "43"
                    prc_Campo2(R_IVR, "CR1IVR", Linea, , True)
                    Error_Pos = "44"
                    prc_Campo2(R_IVR, "CR2IVR", Linea, , True)
                    Error_Pos = "45"
                    prc_Campo2(R_IVR, "CR3IVR", Linea, , True)
                    Error_Pos = "46"
                    Dato = prc_Campo(Linea)
                    If Dato <> "" Then
                        If IsDBNull(R_IVR.Item("FFRIVR")) = True OrElse R_IVR.Item("FFRIVR") <> Dato Then
                            R_IVR.Item("FFRIVR") = Dato
                        End If
                    End If
                    Error_Pos = "47"
                    prc_Campo2(R_IVR, "TFRIVR", Linea, , True)
                    Error_Pos = "48"
                    prc_Campo2(R_IVR, "IRFRIVR", Linea, , True)
                    Error_Pos = "49"
                    prc_Campo2(R_IVR, "PIFR1IVR", Linea, , True)
                    Error_Pos = "50"
                    prc_Campo2(R_IVR, "PIFR2IVR", Linea, , True)
                    Error_Pos = "51"
                    prc_Campo2(R_IVR, "PIFR3IVR", Linea, , True)
                    Error_Pos = "52"
                    prc_Campo2(R_IVR, "PRFR1IVR", Linea, , True)
                    Error_Pos = "53"
                    prc_Campo2(R_IVR, "PRFR2IVR", Linea, , True)
                    Error_Pos = "54"
                    prc_Campo2(R_IVR, "PRFR3IVR", Linea, , True)
                    Error_Pos = "55"
                    prc_Campo2(R_IVR, "BFR0IVR", Linea, , True)
                    Error_Pos = "56"
                    prc_Campo2(R_IVR, "BFR1IVR", Linea, , True)
                    Error_Pos = "57"
                    prc_Campo2(R_IVR, "BFR2IVR", Linea, , True)
                    Error_Pos = "58"
                    prc_Campo2(R_IVR, "BFR3IVR", Linea, , True)
                    Error_Pos = "59"
                    prc_Campo2(R_IVR, "CFR1IVR", Linea, , True)
                    Error_Pos = "60"
                    prc_Campo2(R_IVR, "CFR2IVR", Linea, , True)
                    Error_Pos = "61"
                    prc_Campo2(R_IVR, "CFR3IVR", Linea, , True)
                    Error_Pos = "62"
                    prc_Campo2(R_IVR, "RFR1IVR", Linea, , True)
                    Error_Pos = "63"
                    prc_Campo2(R_IVR, "RFR2IVR", Linea, , True)
                    Error_Pos = "64"
                    prc_Campo2(R_IVR, "RFR3IVR", Linea, , True)
                    Error_Pos = "65"
                    ' A non-empty value here overrides the FROIVR default set from the invoice
                    ' date.
                    Dato = prc_Campo(Linea)
                    If Dato <> "" Then
                        If IsDBNull(R_IVR.Item("FROIVR")) = True OrElse R_IVR.Item("FROIVR") <> Dato Then
                            R_IVR.Item("FROIVR") = Dato
                        End If
                    End If
                    Error_Pos = "66"
                    prc_Campo2(R_IVR, "OBSIVR", Linea)
                    Error_Pos = "67"
                    prc_Campo2(R_IVR, "CVIIVR", Linea)
                    Error_Pos = "68"
                    prc_Campo2(R_IVR, "TOIIVR", Linea)
                    Error_Pos = "69"
                    prc_Campo2(R_IVR, "RCCIVR", Linea, True)
                    Error_Pos = "70"
                    prc_Campo2(R_IVR, "TIRIVR", Linea, True)
                    ' NSUIVR is read only when the table has that column. When it is absent, no
                    ' field is consumed here, so the text must also lack that field for the
                    ' breakdown fields below to line up.
                    If R_IVR.Table.Columns.Contains("NSUIVR") Then
                        Error_Pos = "71"
                        prc_Campo2(R_IVR, "NSUIVR", Linea, True)
                    End If

                    ' LineaPosicion4 goes to the ten-field check, so Linea itself still starts at the
                    ' first breakdown field when the values are read below.
                    Dim LineaPosicion4 As String = Linea.Clone
                    ' Position 4 is read only when one of the next ten fields is not "0,00";
                    ' otherwise those fields stay in Linea unread.
                    If fnc_ComprobarDecimalACero(LineaPosicion4) = True Then
                        NuevaFila2 = False
                        ' The existing breakdown row for this register and position 4 is updated
                        ' if found; otherwise a new row is made.
                        Dim R_PIR2 As DataRow = Tabla2.Rows.Find({CodigoMaestro, 4})
                        If IsNothing(R_PIR2) Then
                            R_PIR2 = Tabla2.NewRow
                            NuevaFila2 = True
                        End If
                        R_PIR2.Item("CODPIR") = CodigoMaestro
                        R_PIR2.Item("POSPIR") = 4

                        Error_Pos = "72"
                        ' The ten breakdown fields, in this order: base, VAT percent, VAT quota,
                        ' surcharge percent, surcharge quota, then the same five for the second
                        ' rate set (BAR to CRR).
                        prc_Campo2(R_PIR2, "BAIPIR", Linea, , True) 'BASE IMPONIBLE A
                        Error_Pos = "73"
                        prc_Campo2(R_PIR2, "PIVPIR", Linea, , True) 'PORCENTAJE IVA
                        Error_Pos = "74"
                        prc_Campo2(R_PIR2, "CIVPIR", Linea, , True) 'CUOTA IVA
                        Error_Pos = "75"
                        prc_Campo2(R_PIR2, "PREPIR", Linea, , True) '% R.E.
                        Error_Pos = "76"
                        prc_Campo2(R_PIR2, "CREPIR", Linea, , True)

                        Error_Pos = "77"
                        prc_Campo2(R_PIR2, "BARPIR", Linea, , True)
                        Error_Pos = "78"
                        prc_Campo2(R_PIR2, "PIRPIR", Linea, , True)
                        Error_Pos = "79"
                        prc_Campo2(R_PIR2, "CIRPIR", Linea, , True)
                        Error_Pos = "80"
                        prc_Campo2(R_PIR2, "PRRPIR", Linea, , True)
                        Error_Pos = "81"
                        prc_Campo2(R_PIR2, "CRRPIR", Linea, , True)

                        ' A new breakdown row is kept only when its base is non-zero. For example,
                        ' a block starting "100,00;21,00;21,00;..." is added, while one whose base
                        ' reads as 0 is dropped. Rows that already exist are updated whatever
                        ' their base.
                        If NuevaFila2 = True Then
                            If IsNothing(R_PIR2.Item("BAIPIR")) = False AndAlso IsDBNull(R_PIR2.Item("BAIPIR")) = False AndAlso CDec(R_PIR2.Item("BAIPIR")) <> 0 Then
                                Tabla2.Rows.Add(R_PIR2)
                            End If
                        End If

                        ' Position 5 is checked only after position 4 was read, on the ten fields
                        ' that now start Linea.
                        Dim LineaPosicion5 As String = Linea.Clone
                        If fnc_ComprobarDecimalACero(LineaPosicion5) = True Then
                            NuevaFila2 = False
                            R_PIR2 = Tabla2.Rows.Find({CodigoMaestro, 5})
                            If IsNothing(R_PIR2) Then
                                R_PIR2 = Tabla2.NewRow
                                NuevaFila2 = True
                            End If
                            R_PIR2.Item("CODPIR") = CodigoMaestro
                            R_PIR2.Item("POSPIR") = 5

                            Error_Pos = "82"
                            prc_Campo2(R_PIR2, "BAIPIR", Linea, , True) 'BASE IMPONIBLE A
                            Error_Pos = "83"
                            prc_Campo2(R_PIR2, "PIVPIR", Linea, , True) 'PORCENTAJE IVA
                            Error_Pos = "84"
                            prc_Campo2(R_PIR2, "CIVPIR", Linea, , True) 'CUOTA IVA
                            Error_Pos = "85"
                            prc_Campo2(R_PIR2, "PREPIR", Linea, , True) '% R.E.
                            Error_Pos = "86"
                            prc_Campo2(R_PIR2, "CREPIR", Linea, , True)

                            Error_Pos = "84"
                            prc_Campo2(R_PIR2, "BARPIR", Linea, , True)
                            Error_Pos = "88"
                            prc_Campo2(R_PIR2, "PIRPIR", Linea, , True)
                            Error_Pos = "89"
                            prc_Campo2(R_PIR2, "CIRPIR", Linea, , True)
                            Error_Pos = "90"
                            prc_Campo2(R_PIR2, "PRRPIR", Linea, , True)
                            Error_Pos = "91"
                            prc_Campo2(R_PIR2, "CRRPIR", Linea, , True)

                            If NuevaFila2 = True Then
                                If IsNothing(R_PIR2.Item("BAIPIR")) = False AndAlso IsDBNull(R_PIR2.Item("BAIPIR")) = False AndAlso CDec(R_PIR2.Item("BAIPIR")) <> 0 Then
                                    Tabla2.Rows.Add(R_PIR2)
                                End If
                            End If
                        End If
                    End If
                    Error_Pos = ""
                    Formulario.Label3.Text = "Convirtiendo registros de IVA/IGIC repercutido: " & R_IVR.Item("CODIVR") & " - " & R_IVR.Item("FECIVR")
                    Formulario.Label3.Refresh()
                    If NuevaFila = True Then
                        ' CFGIVR is set to -1 only on newly created registers; existing registers
                        ' keep their stored value.
                        R_IVR.Item("CFGIVR") = -1
                        Tabla.Rows.Add(R_IVR)
                    End If
                End While
            End Using

            Formulario.Label3.Text = "Insertando registros de IVA Repercutido en la base de datos..."
            If Tabla.Rows.Count > 0 AndAlso IsNothing(Tabla.GetChanges()) = False AndAlso Tabla.GetChanges.Rows.Count > 0 Then
                ' Registers are written first, keyed on CODIVR.
                EscribirRegistrosNuevosSobreescribiendo("F_IVR", fnc_DatatableAColeccion(Tabla.GetChanges), E_Fich, Nothing, {"CODIVR"})
            End If

            If Tabla2.Rows.Count > 0 AndAlso IsNothing(Tabla2.GetChanges()) = False AndAlso Tabla2.GetChanges.Rows.Count > 0 Then
                ' The breakdown rows follow, keyed on code and position.
                EscribirRegistrosNuevosSobreescribiendo("F_PIR", fnc_DatatableAColeccion(Tabla2.GetChanges), E_Fich, Nothing, {"CODPIR", "POSPIR"})
            End If
        Catch ex As Exception
            ' Any exception ends the output VAT step, and neither table is written for this run.
            Me.TextoErrores = Me.TextoErrores & "IVA/IGIC repercutido: (" & Reg & "/" & Error_Pos & ") " & ex.Message & vbCrLf
        End Try
    End Sub
    ''' <summary>
    ''' Imports IVS.TXT (input VAT or IGIC registers) into F_IVS, keyed on CODIVS, and its breakdown
    ''' positions 4 and 5 into F_PIS. It follows the same scheme as prc_IVR, adding the deduction,
    ''' investment and prorata fields that only input registers carry.
    ''' </summary>
    Public Sub prc_IVS(ByRef Formulario As Form_ConectorContaSOL)
        Dim Reg As Long
        Dim Linea As String
        Dim Error_Pos As String = ""
        Dim CodigoMaestro As Long
        Dim Dato As String

        Try
            Formulario.Refresh()
            Dim R_IVS As DataRow
            Dim LinFich As String = CarpetaTxt & "IVS.TXT"
            Dim Tabla, Tabla2 As DataTable
            Tabla = fnc_CargarDatos("SELECT * FROM F_IVS;", E_Fich)
            Tabla2 = fnc_CargarDatos("SELECT * FROM F_PIS;", E_Fich)

            With Tabla
                Dim PrimaryKeys(1) As DataColumn
                PrimaryKeys(0) = Tabla.Columns.Item("CODIVS")
                Tabla.PrimaryKey = PrimaryKeys
                Tabla.AcceptChanges()
            End With

            With Tabla2
                Dim PrimaryKeys(2) As DataColumn
                PrimaryKeys(0) = Tabla2.Columns.Item("CODPIS")
                PrimaryKeys(1) = Tabla2.Columns.Item("POSPIS")
                Tabla2.PrimaryKey = PrimaryKeys
                Tabla2.AcceptChanges()
            End With

            Using objStreamReader As New StreamReader(LinFich, Encoding.GetEncoding(28591))
                While objStreamReader.EndOfStream = False
                    NuevaFila = False

                    Reg += 1
                    Linea = objStreamReader.ReadLine
                    If Right(Linea, 1) <> CaracterSeparador Then Linea = Linea & CaracterSeparador
                    If Left(Linea, 1) = "'" Then
                        Linea = objStreamReader.ReadLine
                        If Right(Linea, 1) <> CaracterSeparador Then Linea = Linea & CaracterSeparador
                    End If

                    Error_Pos = "00"
                    ' Records must start with S001; otherwise reading stops and the rows gathered
                    ' so far are still written.
                    If prc_Campo(Linea) <> "S001" Then
                        Me.TextoErrores = Me.TextoErrores & "IVA/IGIC soportado: (" & Reg & "/" & Error_Pos & ") Identificador de registro no válido." & vbCrLf
                        Exit While
                    End If

                    CodigoMaestro = Val(prc_Campo(Linea))
                    R_IVS = Tabla.Rows.Find(CodigoMaestro)
                    If IsNothing(R_IVS) Then
                        R_IVS = Tabla.NewRow
                        NuevaFila = True
                    End If

                    Error_Pos = "01"
                    If IsDBNull(R_IVS.Item("CODIVS")) = True OrElse R_IVS.Item("CODIVS") <> CodigoMaestro Then
                        R_IVS.Item("CODIVS") = CodigoMaestro
                    End If
                    Error_Pos = "02"
                    prc_Campo2(R_IVS, "LIBIVS", Linea)
                    Error_Pos = "03"
                    prc_Campo2(R_IVS, "COPIVS", Linea, True)
                    Error_Pos = "04"
                    prc_Campo2(R_IVS, "FACIVS", Linea)
                    Error_Pos = "05"
                    prc_Campo2(R_IVS, "NFAIVS", Linea, True)
                    Error_Pos = "06"
                    prc_Campo2(R_IVS, "PNUIVS", Linea)
                    Error_Pos = "07"
                    prc_Campo2(R_IVS, "UNUIVS", Linea)
                    Error_Pos = "08"
                    prc_Campo2(R_IVS, "NFRIVS", Linea)
                    Error_Pos = "09"
                    prc_Campo2(R_IVS, "BICIVS", Linea, , True)
                    Error_Pos = "10"
                    Dato = prc_Campo(Linea)
                    If Dato <> "" Then
                        If IsDBNull(R_IVS.Item("FFAIVS")) = True OrElse R_IVS.Item("FFAIVS") <> Dato Then
                            R_IVS.Item("FFAIVS") = Dato
                        End If
                    End If
                    ' As in prc_IVR, a valid invoice date also fills FROIVS, unless a later
                    ' non-empty field replaces it.
                    If Dato <> "" AndAlso IsDate(Dato) = True Then R_IVS.Item("FROIVS") = Dato
                    Error_Pos = "11"
                    Dato = prc_Campo(Linea)
                    If Dato <> "" Then
                        If IsDBNull(R_IVS.Item("FECIVS")) = True OrElse R_IVS.Item("FECIVS") <> Dato Then
                            R_IVS.Item("FECIVS") = Dato
                        End If
                    End If
                    Error_Pos = "12"
                    prc_Campo2(R_IVS, "TIPIVS", Linea)
                    Error_Pos = "13"
                    prc_Campo2(R_IVS, "TOIIVS", Linea, True)
                    Error_Pos = "14"
                    prc_Campo2(R_IVS, "PLAIVS", Linea, True)
                    Error_Pos = "15"
                    prc_Campo2(R_IVS, "EMIIVS", Linea)
                    Error_Pos = "16"
                    prc_Campo2(R_IVS, "DBIIVS", Linea)
                    Error_Pos = "17"
                    prc_Campo2(R_IVS, "OFDIVS", Linea)
                    Error_Pos = "18"
                    prc_Campo2(R_IVS, "DEDIVS", Linea)
                    Error_Pos = "19"
                    prc_Campo2(R_IVS, "PDEIVS", Linea, , True)
                    Error_Pos = "20"
                    prc_Campo2(R_IVS, "INVIVS", Linea)
                    Error_Pos = "21"
                    prc_Campo2(R_IVS, "IIDEIVS", Linea)
                    Error_Pos = "22"
                    prc_Campo2(R_IVS, "IPROIVS", Linea, , True)
                    Error_Pos = "23"
                    ' IFINIVS is stored only when the field is non-empty, and without conversion.
                    Dato = prc_Campo(Linea)
                    If Dato <> "" Then
                        If IsDBNull(R_IVS.Item("IFINIVS")) = True OrElse R_IVS.Item("IFINIVS") <> Dato Then
                            R_IVS.Item("IFINIVS") = Dato
                        End If
                    End If
                    Error_Pos = "24"
                    prc_Campo2(R_IVS, "IRAIIVS", Linea, , True)
                    Error_Pos = "25"
                    prc_Campo2(R_IVS, "IIENIVS", Linea)
                    Error_Pos = "26"
                    prc_Campo2(R_IVS, "IRDEIVS", Linea, , True)
                    Error_Pos = "27"
                    prc_Campo2(R_IVS, "347IVS", Linea, True)
                    Error_Pos = "28"
                    prc_Campo2(R_IVS, "CUEIVS", Linea)
                    Error_Pos = "29"
                    prc_Campo2(R_IVS, "NOMIVS", Linea)
                    Error_Pos = "30"
                    prc_Campo2(R_IVS, "IFIIVS", Linea, True)
                    Error_Pos = "31"
                    prc_Campo2(R_IVS, "CIFIVS", Linea)
                    Error_Pos = "32"
                    prc_Campo2(R_IVS, "IMPIVS", Linea, True)
                    Error_Pos = "33"
                    prc_Campo2(R_IVS, "TOTIVS", Linea, , True)
                    Error_Pos = "34"
                    prc_Campo2(R_IVS, "SUPIVS", Linea, , True)
                    Error_Pos = "35"
                    prc_Campo2(R_IVS, "TRETIVS", Linea, , True)
                    Error_Pos = "36"
                    prc_Campo2(R_IVS, "PRETIVS", Linea, , True)
                    Error_Pos = "37"
                    prc_Campo2(R_IVS, "IRETIVS", Linea, , True)
                    Error_Pos = "38"
                    prc_Campo2(R_IVS, "PI1IVS", Linea, , True)
                    Error_Pos = "39"
                    prc_Campo2(R_IVS, "PI2IVS", Linea, , True)
                    Error_Pos = "40"
                    prc_Campo2(R_IVS, "PI3IVS", Linea, , True)
                    Error_Pos = "41"
                    prc_Campo2(R_IVS, "PR1IVS", Linea, , True)
                    Error_Pos = "42"
                    prc_Campo2(R_IVS, "PR2IVS", Linea, , True)
                    Error_Pos = "43"
                    prc_Campo2(R_IVS, "PR3IVS", Linea, , True)
                    Error_Pos = "44"
                    prc_Campo2(R_IVS, "BA0IVS", Linea, , True)
                    Error_Pos = "45"
                    prc_Campo2(R_IVS, "BA1IVS", Linea, , True)
                    Error_Pos = "46"
                    prc_Campo2(R_IVS, "BA2IVS", Linea, , True)
                    Error_Pos = "47"
                    prc_Campo2(R_IVS, "BA3IVS", Linea, , True)
                    Error_Pos = "48"
                    prc_Campo2(R_IVS, "CI1IVS", Linea, , True)
                    Error_Pos = "49"
                    prc_Campo2(R_IVS, "CI2IVS", Linea, , True)
                    Error_Pos = "50"
                    prc_Campo2(R_IVS, "CI3IVS", Linea, , True)
                    Error_Pos = "51"
                    prc_Campo2(R_IVS, "CR1IVS", Linea, , True)
                    Error_Pos = "52"
                    prc_Campo2(R_IVS, "CR2IVS", Linea, , True)
                    Error_Pos = "53"
                    prc_Campo2(R_IVS, "CR3IVS", Linea, , True)
                    Error_Pos = "54"
                    Dato = prc_Campo(Linea)
                    If Dato <> "" Then
                        If IsDBNull(R_IVS.Item("FFRIVS")) = True OrElse R_IVS.Item("FFRIVS") <> Dato Then
                            R_IVS.Item("FFRIVS") = Dato
                        End If
                    End If
                    Error_Pos = "55"
                    prc_Campo2(R_IVS, "TFRIVS", Linea, , True)
                    Error_Pos = "56"
                    prc_Campo2(R_IVS, "IRFRIVS", Linea, , True)
                    Error_Pos = "57"
                    prc_Campo2(R_IVS, "PIFR1IVS", Linea, , True)
                    Error_Pos = "58"
                    prc_Campo2(R_IVS, "PIFR2IVS", Linea, , True)
                    Error_Pos = "59"
                    prc_Campo2(R_IVS, "PIFR3IVS", Linea, , True)
                    Error_Pos = "60"
                    prc_Campo2(R_IVS, "PRFR1IVS", Linea, , True)
                    Error_Pos = "61"
                    prc_Campo2(R_IVS, "PRFR2IVS", Linea, , True)
                    Error_Pos = "62"
                    prc_Campo2(R_IVS, "PRFR3IVS", Linea, , True)
                    Error_Pos = "63"
                    prc_Campo2(R_IVS, "BFR0IVS", Linea, , True)
                    Error_Pos = "64"
                    prc_Campo2(R_IVS, "BFR1IVS", Linea, , True)
                    Error_Pos = "65"
                    prc_Campo2(R_IVS, "BFR2IVS", Linea, , True)
                    Error_Pos = "66"
                    prc_Campo2(R_IVS, "BFR3IVS", Linea, , True)
                    Error_Pos = "67"
                    prc_Campo2(R_IVS, "CFR1IVS", Linea, , True)
                    Error_Pos = "68"
                    prc_Campo2(R_IVS, "CFR2IVS", Linea, , True)
                    Error_Pos = "69"
                    prc_Campo2(R_IVS, "CFR3IVS", Linea, , True)
                    Error_Pos = "70"
                    prc_Campo2(R_IVS, "RFR1IVS", Linea, , True)
                    Error_Pos = "71"
                    prc_Campo2(R_IVS, "RFR2IVS", Linea, , True)
                    Error_Pos = "72"
                    prc_Campo2(R_IVS, "RFR3IVS", Linea, , True)
                    Error_Pos = "73"
                    Dato = prc_Campo(Linea)
                    If Dato <> "" Then
                        If IsDBNull(R_IVS.Item("FROIVS")) = True OrElse R_IVS.Item("FROIVS") <> Dato Then
                            R_IVS.Item("FROIVS") = Dato
                        End If
                    End If
                    Error_Pos = "74"
                    prc_Campo2(R_IVS, "OBSIVS", Linea)
                    Error_Pos = "75"
                    prc_Campo2(R_IVS, "CVIIVS", Linea)
                    Error_Pos = "76"
                    prc_Campo2(R_IVS, "TOIIVS", Linea)
                    Error_Pos = "77"
                    prc_Campo2(R_IVS, "RCCIVS", Linea, True)
                    Error_Pos = "78"
                    prc_Campo2(R_IVS, "TIRIVS", Linea, True)
                    ' IBASIVS is read only when the table has that column; when it is absent, its
                    ' field must also be absent from the text to keep the breakdown aligned.
                    If R_IVS.Table.Columns.Contains("IBASIVS") Then
                        Error_Pos = "79"
                        prc_Campo2(R_IVS, "IBASIVS", Linea, , True)
                    End If


                    ' LineaPosicion4 goes to the ten-field check, so Linea still starts at the first
                    ' breakdown field. F_PIS position 4 is read only when one of the ten is not
                    ' "0,00", and position 5 only after that.
                    Dim LineaPosicion4 As String = Linea.Clone
                    If fnc_ComprobarDecimalACero(LineaPosicion4) = True Then
                        NuevaFila2 = False
                        Dim R_PIS2 As DataRow = Tabla2.Rows.Find({CodigoMaestro, 4})
                        If IsNothing(R_PIS2) Then
                            R_PIS2 = Tabla2.NewRow
                            NuevaFila2 = True
                        End If
                        R_PIS2.Item("CODPIS") = CodigoMaestro
                        R_PIS2.Item("POSPIS") = 4

                        Error_Pos = "80"
                        prc_Campo2(R_PIS2, "BAIPIS", Linea, , True) 'BASE IMPONIBLE A
                        Error_Pos = "81"
                        prc_Campo2(R_PIS2, "PIVPIS", Linea, , True) 'PORCENTAJE IVA
                        Error_Pos = "82"
                        prc_Campo2(R_PIS2, "CIVPIS", Linea, , True) 'CUOTA IVA
                        Error_Pos = "83"
                        prc_Campo2(R_PIS2, "PREPIS", Linea, , True) '% R.E.
                        Error_Pos = "84"
                        prc_Campo2(R_PIS2, "CREPIS", Linea, , True)

                        Error_Pos = "85"
                        prc_Campo2(R_PIS2, "BARPIS", Linea, , True)
                        Error_Pos = "86"
                        prc_Campo2(R_PIS2, "PIRPIS", Linea, , True)
                        Error_Pos = "87"
                        prc_Campo2(R_PIS2, "CIRPIS", Linea, , True)
                        Error_Pos = "88"
                        prc_Campo2(R_PIS2, "PRRPIS", Linea, , True)
                        Error_Pos = "89"
                        prc_Campo2(R_PIS2, "CRRPIS", Linea, , True)

                        ' As for output VAT, a new breakdown row needs a non-zero base to be
                        ' added, and existing rows are always updated.
                        If NuevaFila2 = True Then
                            If IsNothing(R_PIS2.Item("BAIPIS")) = False AndAlso IsDBNull(R_PIS2.Item("BAIPIS")) = False AndAlso CDec(R_PIS2.Item("BAIPIS")) <> 0 Then
                                Tabla2.Rows.Add(R_PIS2)
                            End If
                        End If

                        Dim LineaPosicion5 As String = Linea.Clone
                        If fnc_ComprobarDecimalACero(LineaPosicion5) = True Then
                            NuevaFila2 = False
                            R_PIS2 = Tabla2.Rows.Find({CodigoMaestro, 5})
                            If IsNothing(R_PIS2) Then
                                R_PIS2 = Tabla2.NewRow
                                NuevaFila2 = True
                            End If
                            R_PIS2.Item("CODPIS") = CodigoMaestro
                            R_PIS2.Item("POSPIS") = 5

                            Error_Pos = "90"
                            prc_Campo2(R_PIS2, "BAIPIS", Linea, , True) 'BASE IMPONIBLE A
                            Error_Pos = "91"
                            prc_Campo2(R_PIS2, "PIVPIS", Linea, , True) 'PORCENTAJE IVA
                            Error_Pos = "92"
                            prc_Campo2(R_PIS2, "CIVPIS", Linea, , True) 'CUOTA IVA
                            Error_Pos = "93"
                            prc_Campo2(R_PIS2, "PREPIS", Linea, , True) '% R.E.
                            Error_Pos = "94"
                            prc_Campo2(R_PIS2, "CREPIS", Linea, , True)

                            Error_Pos = "95"
                            prc_Campo2(R_PIS2, "BARPIS", Linea, , True)
                            Error_Pos = "96"
                            prc_Campo2(R_PIS2, "PIRPIS", Linea, , True)
                            Error_Pos = "97"
                            prc_Campo2(R_PIS2, "CIRPIS", Linea, , True)
                            Error_Pos = "98"
                            prc_Campo2(R_PIS2, "PRRPIS", Linea, , True)
                            Error_Pos = "99"
                            prc_Campo2(R_PIS2, "CRRPIS", Linea, , True)

                            If NuevaFila2 = True Then
                                If IsNothing(R_PIS2.Item("BAIPIS")) = False AndAlso IsDBNull(R_PIS2.Item("BAIPIS")) = False AndAlso CDec(R_PIS2.Item("BAIPIS")) <> 0 Then
                                    Tabla2.Rows.Add(R_PIS2)
                                End If
                            End If
                        End If
                    End If
                    Error_Pos = ""
                    Formulario.Label3.Text = "Convirtiendo registros de IVA/IGIC soportado: " & R_IVS.Item("CODIVS") & " - " & R_IVS.Item("FECIVS")
                    Formulario.Label3.Refresh()
                    If NuevaFila = True Then
                        ' CFGIVS is set to -1 only on new registers.
                        R_IVS.Item("CFGIVS") = -1
                        Tabla.Rows.Add(R_IVS)
                    End If
                End While
            End Using

            Formulario.Label3.Text = "Insertando registros de IVA Soportado en la base de datos..."
            If Tabla.Rows.Count > 0 AndAlso IsNothing(Tabla.GetChanges()) = False AndAlso Tabla.GetChanges.Rows.Count > 0 Then
                ' Registers are written before their breakdown rows, each set keyed on its own key
                ' columns.
                EscribirRegistrosNuevosSobreescribiendo("F_IVS", fnc_DatatableAColeccion(Tabla.GetChanges), E_Fich, Nothing, {"CODIVS"})
            End If

            If Tabla2.Rows.Count > 0 AndAlso IsNothing(Tabla2.GetChanges()) = False AndAlso Tabla2.GetChanges.Rows.Count > 0 Then
                EscribirRegistrosNuevosSobreescribiendo("F_PIS", fnc_DatatableAColeccion(Tabla2.GetChanges), E_Fich, Nothing, {"CODPIS", "POSPIS"})
            End If
        Catch ex As Exception
            Me.TextoErrores = Me.TextoErrores & "IVS: (" & Reg & "/" & Error_Pos & ") " & ex.Message & vbCrLf
        End Try
    End Sub
    ''' <summary>
    ''' Imports LCP.TXT into F_LCP: collection and payment lines of the VAT registers. Each line is
    ''' keyed by a source text, a record number and a line number. Records marked CP001 update or
    ''' create rows, and changed rows are written at the end.
    ''' </summary>
    Public Sub prc_LCP(ByRef Formulario As Form_ConectorContaSOL)
        Dim LinFichero As String = ""
        ' Here Linea is the integer line number; the text being parsed is Linea0.
        Dim Ficha, Linea As Integer
        Dim Reg As Long
        Dim Linea0 As String
        Dim Error_Pos As String = ""
        Dim Dato As String

        Try
            Formulario.Refresh()
            Dim R_LCP As DataRow
            Dim LinFich As String = CarpetaTxt & "LCP.TXT"
            Dim Tabla As DataTable
            Tabla = fnc_CargarDatos("SELECT * FROM F_LCP;", E_Fich)

            With Tabla
                ' Three-column key: source (FICLCP), record (CODLCP) and line (LINLCP).
                Dim PrimaryKeys(3) As DataColumn
                PrimaryKeys(0) = Tabla.Columns.Item("FICLCP")
                PrimaryKeys(1) = Tabla.Columns.Item("CODLCP")
                PrimaryKeys(2) = Tabla.Columns.Item("LINLCP")
                Tabla.PrimaryKey = PrimaryKeys
                Tabla.AcceptChanges()
            End With

            Using objStreamReader As New StreamReader(LinFich, Encoding.GetEncoding(28591))
                While objStreamReader.EndOfStream = False
                    NuevaFila = False

                    Reg += 1
                    Linea0 = objStreamReader.ReadLine
                    If Right(Linea0, 1) <> CaracterSeparador Then Linea0 = Linea0 & CaracterSeparador
                    If Left(Linea0, 1) = "'" Then
                        Linea0 = objStreamReader.ReadLine
                        If Right(Linea0, 1) <> CaracterSeparador Then Linea0 = Linea0 & CaracterSeparador
                    End If

                    Error_Pos = "00"
                    ' The marker here is CP001; any other value stops reading this file.
                    If prc_Campo(Linea0) <> "CP001" Then
                        Me.TextoErrores = Me.TextoErrores & "Linea de cobro/pago: (" & Reg & "/" & Error_Pos & ") Identificador de registro no válido." & vbCrLf
                        Exit While
                    End If

                    Error_Pos = "01"
                    ' FICLCP is kept as text, while the record and line numbers are read with Val,
                    ' so an empty field gives 0.
                    LinFichero = prc_Campo(Linea0)
                    Error_Pos = "02"
                    Ficha = Val(prc_Campo(Linea0))
                    Error_Pos = "03"
                    Linea = Val(prc_Campo(Linea0))


                    ' The lookup values follow the declared key order: text, record, line.
                    R_LCP = Tabla.Rows.Find({LinFichero, Ficha, Linea})
                    If IsNothing(R_LCP) Then
                        R_LCP = Tabla.NewRow
                        NuevaFila = True
                    End If
                    If IsDBNull(R_LCP.Item("FICLCP")) = True OrElse R_LCP.Item("FICLCP") <> LinFichero Then
                        R_LCP.Item("FICLCP") = LinFichero
                    End If
                    If IsDBNull(R_LCP.Item("CODLCP")) = True OrElse R_LCP.Item("CODLCP") <> Ficha Then
                        R_LCP.Item("CODLCP") = Ficha
                    End If
                    If IsDBNull(R_LCP.Item("LINLCP")) = True OrElse R_LCP.Item("LINLCP") <> Linea Then
                        R_LCP.Item("LINLCP") = Linea
                    End If

                    Error_Pos = "04"
                    ' The date is stored only when present.
                    Dato = prc_Campo(Linea0)
                    If Dato <> "" Then
                        If IsDBNull(R_LCP.Item("FECLCP")) = True OrElse R_LCP.Item("FECLCP") <> Dato Then
                            R_LCP.Item("FECLCP") = Dato
                        End If
                    End If
                    Error_Pos = "05"
                    ' Amount, effect and concept are stored as trimmed text; the column types do
                    ' any conversion.
                    prc_Campo2(R_LCP, "IMPLCP", Linea0)
                    Error_Pos = "06"
                    prc_Campo2(R_LCP, "EFELCP", Linea0)
                    Error_Pos = "07"
                    prc_Campo2(R_LCP, "CPTLCP", Linea0)
                    Error_Pos = ""
                    Formulario.Label3.Text = "Convirtiendo lineas de cobro/pago: " & R_LCP.Item("CODLCP") & " - " & R_LCP.Item("FECLCP")
                    Formulario.Label3.Refresh()
                    If NuevaFila = True Then
                        Tabla.Rows.Add(R_LCP)
                    End If

                End While
            End Using

            Formulario.Label3.Text = "Insertando lineas de cobro/pago en la base de datos..."
            If Tabla.Rows.Count > 0 AndAlso IsNothing(Tabla.GetChanges()) = False AndAlso Tabla.GetChanges.Rows.Count > 0 Then
                ' Changed lines are written in one call, keyed on all three key columns.
                EscribirRegistrosNuevosSobreescribiendo("F_LCP", fnc_DatatableAColeccion(Tabla.GetChanges), E_Fich, Nothing, {"FICLCP", "CODLCP", "LINLCP"})
            End If
        Catch ex As Exception
            Me.TextoErrores = Me.TextoErrores & "Lineas de Cobro/Pago: (" & Reg & "/" & Error_Pos & ") " & ex.Message & vbCrLf
        End Try
    End Sub
    ''' <summary>
    ''' Imports EFC.TXT into F_EFC (receivable bills), keyed on the text code CODEFC, with records
    ''' marked EC001. Dates are stored only when present, the amount is decimal and the counters are
    ''' read with Val.
    ''' </summary>
    Public Sub prc_EFC(ByRef Formulario As Form_ConectorContaSOL)
        Dim Reg As Long
        Dim Linea As String
        Dim Error_Pos As String = ""
        Dim CodigoMaestro As String
        Dim Dato As String

        Try
            Formulario.Refresh()
            Dim R_EFC As DataRow
            Dim LinFich As String = CarpetaTxt & "EFC.TXT"
            Dim Tabla As DataTable
            Tabla = fnc_CargarDatos("SELECT * FROM F_EFC;", E_Fich)

            With Tabla
                Dim PrimaryKeys(1) As DataColumn
                PrimaryKeys(0) = Tabla.Columns.Item("CODEFC")
                Tabla.PrimaryKey = PrimaryKeys
                Tabla.AcceptChanges()
            End With

            Using objStreamReader As New StreamReader(LinFich, Encoding.GetEncoding(28591))
                While objStreamReader.EndOfStream = False
                    NuevaFila = False

                    Reg += 1
                    Linea = objStreamReader.ReadLine
                    If Right(Linea, 1) <> CaracterSeparador Then Linea = Linea & CaracterSeparador
                    If Left(Linea, 1) = "'" Then
                        Linea = objStreamReader.ReadLine
                        If Right(Linea, 1) <> CaracterSeparador Then Linea = Linea & CaracterSeparador
                    End If

                    Error_Pos = "00"
                    ' A wrong marker stops the receivables file; rows read so far are still
                    ' written.
                    If prc_Campo(Linea) <> "EC001" Then
                        Me.TextoErrores = Me.TextoErrores & "Efectos de Cobro: (" & Reg & "/" & Error_Pos & ") Identificador de registro no válido." & vbCrLf
                        Exit While
                    End If

                    CodigoMaestro = prc_Campo(Linea)
                    R_EFC = Tabla.Rows.Find(CodigoMaestro)
                    If IsNothing(R_EFC) Then
                        R_EFC = Tabla.NewRow
                        NuevaFila = True
                    End If

                    Error_Pos = "01"
                    If IsDBNull(R_EFC.Item("CODEFC")) = True OrElse R_EFC.Item("CODEFC") <> CodigoMaestro Then
                        R_EFC.Item("CODEFC") = CodigoMaestro
                    End If
                    Error_Pos = "02"
                    ' The issue date FECEFC, and later the due date and the other date field, are
                    ' stored only when non-empty.
                    Dato = prc_Campo(Linea)
                    If Dato <> "" Then
                        If IsDBNull(R_EFC.Item("FECEFC")) = True OrElse R_EFC.Item("FECEFC") <> Dato Then
                            R_EFC.Item("FECEFC") = Dato
                        End If
                    End If
                    Error_Pos = "03"
                    prc_Campo2(R_EFC, "CUEEFC", Linea)
                    Error_Pos = "04"
                    prc_Campo2(R_EFC, "NOMEFC", Linea)
                    Error_Pos = "05"
                    prc_Campo2(R_EFC, "CONEFC", Linea)
                    Error_Pos = "06"
                    prc_Campo2(R_EFC, "CCAEFC", Linea)
                    Error_Pos = "07"
                    prc_Campo2(R_EFC, "FACEFC", Linea)
                    Error_Pos = "08"
                    prc_Campo2(R_EFC, "TCAEFC", Linea)
                    Error_Pos = "09"
                    Dato = prc_Campo(Linea)
                    If Dato <> "" Then
                        If IsDBNull(R_EFC.Item("VENEFC")) = True OrElse R_EFC.Item("VENEFC") <> Dato Then
                            R_EFC.Item("VENEFC") = Dato
                        End If
                    End If
                    Error_Pos = "10"
                    ' The bill amount goes through CDec, so its decimals follow the current
                    ' culture.
                    prc_Campo2(R_EFC, "IMPEFC", Linea, , True)
                    Error_Pos = "11"
                    prc_Campo2(R_EFC, "ESTEFC", Linea)
                    Error_Pos = "12"
                    prc_Campo2(R_EFC, "DIAEFC", Linea, True)
                    Error_Pos = "13"
                    Dato = prc_Campo(Linea)
                    If Dato <> "" Then
                        If IsDBNull(R_EFC.Item("FEAEFC")) = True OrElse R_EFC.Item("FEAEFC") <> Dato Then
                            R_EFC.Item("FEAEFC") = Dato
                        End If
                    End If
                    Error_Pos = "14"
                    prc_Campo2(R_EFC, "NASEFC", Linea, True)
                    Error_Pos = "15"
                    prc_Campo2(R_EFC, "ORDEFC", Linea, True)
                    Error_Pos = "16"
                    prc_Campo2(R_EFC, "CDEEFC", Linea)
                    Error_Pos = "17"
                    prc_Campo2(R_EFC, "NEFEFC", Linea, True)
                    Error_Pos = "18"
                    prc_Campo2(R_EFC, "OEFEFC", Linea, True)
                    Error_Pos = "19"
                    prc_Campo2(R_EFC, "CNTEFC", Linea, True)
                    Error_Pos = "20"
                    prc_Campo2(R_EFC, "OBSEFC", Linea)
                    Error_Pos = ""
                    Formulario.Label3.Text = "Convirtiendo Efectos de Cobro: " & R_EFC.Item("CODEFC") & " - " & R_EFC.Item("FECEFC")
                    Formulario.Label3.Refresh()
                    If NuevaFila = True Then
                        Tabla.Rows.Add(R_EFC)
                    End If
                End While
            End Using

            Formulario.Label3.Text = "Insertando Efectos de Cobro en la base de datos..."
            If Tabla.Rows.Count > 0 AndAlso IsNothing(Tabla.GetChanges()) = False AndAlso Tabla.GetChanges.Rows.Count > 0 Then
                ' Changed receivable rows are written, keyed on CODEFC.
                EscribirRegistrosNuevosSobreescribiendo("F_EFC", fnc_DatatableAColeccion(Tabla.GetChanges), E_Fich, Nothing, {"CODEFC"})
            End If
        Catch ex As Exception
            Me.TextoErrores = Me.TextoErrores & "Efectos de Cobro: (" & Reg & "/" & Error_Pos & ") " & ex.Message & vbCrLf
        End Try
    End Sub
    ''' <summary>
    ''' Imports EFP.TXT into F_EFP (payable bills), keyed on CODEFP, with records marked EP001. It
    ''' uses the same field layout and rules as prc_EFC. It is the last importer before prc_Final.
    ''' </summary>
    Public Sub prc_EFP(ByRef Formulario As Form_ConectorContaSOL)
        Dim Reg As Long
        Dim Linea As String
        Dim Error_Pos As String = ""
        Dim CodigoMaestro As String
        Dim Dato As String

        Try
            Formulario.Refresh()
            Dim R_EFP As DataRow
            Dim LinFich As String = CarpetaTxt & "EFP.TXT"
            Dim Tabla As DataTable
            Tabla = fnc_CargarDatos("SELECT * FROM F_EFP;", E_Fich)

            With Tabla
                Dim PrimaryKeys(1) As DataColumn
                PrimaryKeys(0) = Tabla.Columns.Item("CODEFP")
                Tabla.PrimaryKey = PrimaryKeys
                Tabla.AcceptChanges()
            End With

            Using objStreamReader As New StreamReader(LinFich, Encoding.GetEncoding(28591))
                While objStreamReader.EndOfStream = False
                    NuevaFila = False

                    Reg += 1
                    Linea = objStreamReader.ReadLine
                    If Right(Linea, 1) <> CaracterSeparador Then Linea = Linea & CaracterSeparador
                    If Left(Linea, 1) = "'" Then
                        Linea = objStreamReader.ReadLine
                        If Right(Linea, 1) <> CaracterSeparador Then Linea = Linea & CaracterSeparador
                    End If

                    Error_Pos = "00"
                    ' Records must start with EP001; any other marker stops this file.
                    If prc_Campo(Linea) <> "EP001" Then
                        Me.TextoErrores = Me.TextoErrores & "Efectos de Pago: (" & Reg & "/" & Error_Pos & ") Identificador de registro no válido." & vbCrLf
                        Exit While
                    End If

                    CodigoMaestro = prc_Campo(Linea)
                    R_EFP = Tabla.Rows.Find(CodigoMaestro)
                    If IsNothing(R_EFP) Then
                        R_EFP = Tabla.NewRow
                        NuevaFila = True
                    End If

                    Error_Pos = "01"
                    If IsDBNull(R_EFP.Item("CODEFP")) = True OrElse R_EFP.Item("CODEFP") <> CodigoMaestro Then
                        R_EFP.Item("CODEFP") = CodigoMaestro
                    End If
                    Error_Pos = "02"
                    ' Empty date fields leave the stored date unchanged.
                    Dato = prc_Campo(Linea)
                    If Dato <> "" Then
                        If IsDBNull(R_EFP.Item("FECEFP")) = True OrElse R_EFP.Item("FECEFP") <> Dato Then
                            R_EFP.Item("FECEFP") = Dato
                        End If
                    End If
                    Error_Pos = "03"
                    prc_Campo2(R_EFP, "CUEEFP", Linea)
                    Error_Pos = "04"
                    prc_Campo2(R_EFP, "NOMEFP", Linea)
                    Error_Pos = "05"
                    prc_Campo2(R_EFP, "CONEFP", Linea)
                    Error_Pos = "06"
                    prc_Campo2(R_EFP, "CCAEFP", Linea)
                    Error_Pos = "07"
                    prc_Campo2(R_EFP, "FACEFP", Linea)
                    Error_Pos = "08"
                    prc_Campo2(R_EFP, "TCAEFP", Linea)
                    Error_Pos = "09"
                    Dato = prc_Campo(Linea)
                    If Dato <> "" Then
                        If IsDBNull(R_EFP.Item("VENEFP")) = True OrElse R_EFP.Item("VENEFP") <> Dato Then
                            R_EFP.Item("VENEFP") = Dato
                        End If
                    End If
                    Error_Pos = "10"
                    ' The amount is read as a decimal with CDec.
                    prc_Campo2(R_EFP, "IMPEFP", Linea, , True)
                    Error_Pos = "11"
                    prc_Campo2(R_EFP, "ESTEFP", Linea)
                    Error_Pos = "12"
                    prc_Campo2(R_EFP, "DIAEFP", Linea, True)
                    Error_Pos = "13"
                    Dato = prc_Campo(Linea)
                    If Dato <> "" Then
                        If IsDBNull(R_EFP.Item("FEAEFP")) = True OrElse R_EFP.Item("FEAEFP") <> Dato Then
                            R_EFP.Item("FEAEFP") = Dato
                        End If
                    End If
                    Error_Pos = "14"
                    prc_Campo2(R_EFP, "NASEFP", Linea, True)
                    Error_Pos = "15"
                    prc_Campo2(R_EFP, "ORDEFP", Linea, True)
                    Error_Pos = "16"
                    prc_Campo2(R_EFP, "CDEEFP", Linea)
                    Error_Pos = "17"
                    prc_Campo2(R_EFP, "NEFEFP", Linea, True)
                    Error_Pos = "18"
                    prc_Campo2(R_EFP, "OEFEFP", Linea, True)
                    Error_Pos = "19"
                    prc_Campo2(R_EFP, "CNTEFP", Linea, True)
                    Error_Pos = "20"
                    prc_Campo2(R_EFP, "OBSEFP", Linea)
                    Error_Pos = ""
                    Formulario.Label3.Text = "Convirtiendo Efectos de Pago: " & R_EFP.Item("CODEFP") & " - " & R_EFP.Item("FECEFP")
                    Formulario.Label3.Refresh()
                    If NuevaFila = True Then
                        Tabla.Rows.Add(R_EFP)
                    End If
                End While
            End Using

            Formulario.Label3.Text = "Insertando Efectos de Pago en la base de datos..."
            If Tabla.Rows.Count > 0 AndAlso IsNothing(Tabla.GetChanges()) = False AndAlso Tabla.GetChanges.Rows.Count > 0 Then
                ' Changed payable rows are written, keyed on CODEFP.
                EscribirRegistrosNuevosSobreescribiendo("F_EFP", fnc_DatatableAColeccion(Tabla.GetChanges), E_Fich, Nothing, {"CODEFP"})
            End If
        Catch ex As Exception
            ' Failures are logged with their record and field positions; prc_RealizarProceso then
            ' calls prc_Final.
            Me.TextoErrores = Me.TextoErrores & "Efectos de Pago: (" & Reg & "/" & Error_Pos & ") " & ex.Message & vbCrLf
        End Try
    End Sub
End Class
