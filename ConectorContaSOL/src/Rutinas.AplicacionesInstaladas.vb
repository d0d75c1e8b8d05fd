' Gathers helpers that share module state: a barcode-scanner timer that empties the buffered
' keyboard string once per interval and restarts itself, a search of the system drive for folders
' whose names contain one of five application names, and a reader that turns the "Datos=" lines of
' each found folder's Ubicaciones.ini into "Application|path" entries. It also loads an entry's
' lines from F_APU through Mantenimiento.CargaTabla and flattens DataTables into nested
' Collections with nulls replaced by defaults. fnc_ObtenerRutasAplicacionesInstaladas is meant to
' feed fnc_ObtenerUbicacionesDatos. Both folder routines filter by the module value
' V_AplicacionLanzada.
Option Strict Off
Option Explicit On

Imports alnoMex_NetTxt2012
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports DraraVel
Imports System.IO
Imports System.Text
Imports System.Reflection


Partial Public Module Rutinas
    Public Enum eFormCargado
        Suite_Form_Menu = 0
        Suite_Form_MenuSuspension = 1
    End Enum

    ''' <summary>
    ''' The Integer fields run in Left, Top, Right, Bottom order, and a structure handed to native
    ''' calls depends on that sequence, so keep it.
    ''' </summary>
    Private Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    ''' <summary>
    ''' The timer is disabled first so it cannot tick again while the buffered string is cleared. It
    ''' is then re-enabled, so any scanner input not consumed within one interval is discarded.
    ''' </summary>
    Private Sub v_TimerScanerCodBarrasTPV_Tick(sender As Object, e As EventArgs) Handles v_TimerScanerCodBarrasTPV.Tick
        v_TimerScanerCodBarrasTPV.Enabled = False
        If v_CadenaLeidaTecladoParaTpv <> "" Then
            v_CadenaLeidaTecladoParaTpv = ""
            Debug.Print("borra cadena codigo barras")
        End If
        Rutinas.prc_ReiniciaTimerScanerCodBarrasTPV()
    End Sub
    ''' <summary>
    ''' The Tick handler has just disabled the timer, so setting Enabled to True here starts a fresh
    ''' countdown of the same length.
    ''' </summary>
    Public Sub prc_ReiniciaTimerScanerCodBarrasTPV()
        v_TimerScanerCodBarrasTPV.Interval = v_TimerScanerCodBarrasTPV.Interval
        v_TimerScanerCodBarrasTPV.Enabled = True
    End Sub

    ''' <summary>
    ''' Finds the system drive root, then scans the root and four program folders (Spanish and
    ''' English names, plain and x86) in a fixed order. For example, with FactuSOL launched,
    ''' "C:\Program Files (x86)\FactuSOL" is added because its upper-cased path contains "FACTUSOL".
    ''' Suite accepts all five names. Only direct subfolders of each location are checked.
    ''' </summary>
    Public Function fnc_ObtenerRutasAplicacionesInstaladas() As List(Of String)
        Dim sRetorno As New List(Of String)
        Dim sDisco As String
        sDisco = Environment.SystemDirectory
        ' Remove(3) keeps the first three characters of the system directory, so
        ' "C:\Windows\system32" becomes "C:\". This assumes a drive-letter path.
        sDisco = sDisco.Remove(3)
        Try
            If Directory.Exists(sDisco) Then
                For Each sDirectorio In Directory.GetDirectories(sDisco)
                    ' A launched value other than Suite and the five listed cases matches no
                    ' Select branch, so no folder is added for it.
                    If V_AplicacionLanzada <> eAplicacionLanzada.Suite Then
                        Select Case V_AplicacionLanzada
                            Case eAplicacionLanzada.ContaSOL
                                ' The check is "> 0" rather than ">= 0", but a full path starts
                                ' with the drive letter, so any occurrence of the name qualifies.
                                ' That includes folder names that only contain it, such as
                                ' "ContaSOL2".
                                If sDirectorio.ToUpper.IndexOf("CONTASOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.EstimaSOL
                                If sDirectorio.ToUpper.IndexOf("ESTIMASOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.FactuSOL
                                If sDirectorio.ToUpper.IndexOf("FACTUSOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.GestorSOL
                                If sDirectorio.ToUpper.IndexOf("GESTORSOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.NominaSOL
                                If sDirectorio.ToUpper.IndexOf("NOMINASOL") > 0 Then sRetorno.Add(sDirectorio)
                        End Select
                    Else
                        If sDirectorio.ToUpper.IndexOf("CONTASOL") > 0 Or sDirectorio.ToUpper.IndexOf("ESTIMASOL") > 0 Or sDirectorio.ToUpper.IndexOf("FACTUSOL") > 0 Or sDirectorio.ToUpper.IndexOf("GESTORSOL") > 0 Or sDirectorio.ToUpper.IndexOf("NOMINASOL") > 0 Then sRetorno.Add(sDirectorio)
                    End If
                Next
            Else
            End If
        Catch ex As Exception
            Debug.Print("fnc_ObtenerRutasAplicacionesInstaladas -> " & ex.Message.ToString)
            ' An exception returns at once with the folders found so far, so later locations are
            ' never scanned.
            Return sRetorno
        End Try
        Try
            ' The second location is checked only if the root scan succeeded, and the rule for
            ' matching and for returning early is the same as above.
            If Directory.Exists(sDisco & "Archivos de Programa\") Then
                For Each sDirectorio In Directory.GetDirectories(sDisco & "Archivos de Programa\")
                    If V_AplicacionLanzada <> eAplicacionLanzada.Suite Then
                        Select Case V_AplicacionLanzada
                            Case eAplicacionLanzada.ContaSOL
                                If sDirectorio.ToUpper.IndexOf("CONTASOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.EstimaSOL
                                If sDirectorio.ToUpper.IndexOf("ESTIMASOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.FactuSOL
                                If sDirectorio.ToUpper.IndexOf("FACTUSOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.GestorSOL
                                If sDirectorio.ToUpper.IndexOf("GESTORSOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.NominaSOL
                                If sDirectorio.ToUpper.IndexOf("NOMINASOL") > 0 Then sRetorno.Add(sDirectorio)
                        End Select
                    Else
                        If sDirectorio.ToUpper.IndexOf("CONTASOL") > 0 Or sDirectorio.ToUpper.IndexOf("ESTIMASOL") > 0 Or sDirectorio.ToUpper.IndexOf("FACTUSOL") > 0 Or sDirectorio.ToUpper.IndexOf("GESTORSOL") > 0 Or sDirectorio.ToUpper.IndexOf("NOMINASOL") > 0 Then sRetorno.Add(sDirectorio)
                    End If
                Next
            Else
            End If
        Catch ex As Exception
            Debug.Print("fnc_ObtenerRutasAplicacionesInstaladas -> " & ex.Message.ToString)
            Return sRetorno
        End Try
        Try
            ' The English "Program Files" is scanned as a separate location, so the folders of
            ' both language variants are collected.
            If Directory.Exists(sDisco & "Program Files\") Then
                For Each sDirectorio In Directory.GetDirectories(sDisco & "Program Files\")
                    If V_AplicacionLanzada <> eAplicacionLanzada.Suite Then
                        Select Case V_AplicacionLanzada
                            Case eAplicacionLanzada.ContaSOL
                                If sDirectorio.ToUpper.IndexOf("CONTASOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.EstimaSOL
                                If sDirectorio.ToUpper.IndexOf("ESTIMASOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.FactuSOL
                                If sDirectorio.ToUpper.IndexOf("FACTUSOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.GestorSOL
                                If sDirectorio.ToUpper.IndexOf("GESTORSOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.NominaSOL
                                If sDirectorio.ToUpper.IndexOf("NOMINASOL") > 0 Then sRetorno.Add(sDirectorio)
                        End Select
                    Else
                        If sDirectorio.ToUpper.IndexOf("CONTASOL") > 0 Or sDirectorio.ToUpper.IndexOf("ESTIMASOL") > 0 Or sDirectorio.ToUpper.IndexOf("FACTUSOL") > 0 Or sDirectorio.ToUpper.IndexOf("GESTORSOL") > 0 Or sDirectorio.ToUpper.IndexOf("NOMINASOL") > 0 Then sRetorno.Add(sDirectorio)
                    End If
                Next
            Else
            End If
        Catch ex As Exception
            Debug.Print("fnc_ObtenerRutasAplicacionesInstaladas -> " & ex.Message.ToString)
            Return sRetorno
        End Try
        Try
            ' The x86 Spanish folder is handled the same way, and any failure still ends the whole
            ' search.
            If Directory.Exists(sDisco & "Archivos de Programa (x86)\") Then
                For Each sDirectorio In Directory.GetDirectories(sDisco & "Archivos de Programa (x86)\")
                    If V_AplicacionLanzada <> eAplicacionLanzada.Suite Then
                        Select Case V_AplicacionLanzada
                            Case eAplicacionLanzada.ContaSOL
                                If sDirectorio.ToUpper.IndexOf("CONTASOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.EstimaSOL
                                If sDirectorio.ToUpper.IndexOf("ESTIMASOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.FactuSOL
                                If sDirectorio.ToUpper.IndexOf("FACTUSOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.GestorSOL
                                If sDirectorio.ToUpper.IndexOf("GESTORSOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.NominaSOL
                                If sDirectorio.ToUpper.IndexOf("NOMINASOL") > 0 Then sRetorno.Add(sDirectorio)
                        End Select
                    Else
                        If sDirectorio.ToUpper.IndexOf("CONTASOL") > 0 Or sDirectorio.ToUpper.IndexOf("ESTIMASOL") > 0 Or sDirectorio.ToUpper.IndexOf("FACTUSOL") > 0 Or sDirectorio.ToUpper.IndexOf("GESTORSOL") > 0 Or sDirectorio.ToUpper.IndexOf("NOMINASOL") > 0 Then sRetorno.Add(sDirectorio)
                    End If
                Next
            Else
            End If
        Catch ex As Exception
            Debug.Print("fnc_ObtenerRutasAplicacionesInstaladas -> " & ex.Message.ToString)
            Return sRetorno
        End Try

        Try
            ' The last location is the English x86 folder, and its matches are appended after all
            ' earlier results.
            If Directory.Exists(sDisco & "Program Files (x86)\") Then
                For Each sDirectorio In Directory.GetDirectories(sDisco & "Program Files (x86)\")
                    If V_AplicacionLanzada <> eAplicacionLanzada.Suite Then
                        Select Case V_AplicacionLanzada
                            Case eAplicacionLanzada.ContaSOL
                                If sDirectorio.ToUpper.IndexOf("CONTASOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.EstimaSOL
                                If sDirectorio.ToUpper.IndexOf("ESTIMASOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.FactuSOL
                                If sDirectorio.ToUpper.IndexOf("FACTUSOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.GestorSOL
                                If sDirectorio.ToUpper.IndexOf("GESTORSOL") > 0 Then sRetorno.Add(sDirectorio)
                            Case eAplicacionLanzada.NominaSOL
                                If sDirectorio.ToUpper.IndexOf("NOMINASOL") > 0 Then sRetorno.Add(sDirectorio)
                        End Select
                    Else
                        If sDirectorio.ToUpper.IndexOf("CONTASOL") > 0 Or sDirectorio.ToUpper.IndexOf("ESTIMASOL") > 0 Or sDirectorio.ToUpper.IndexOf("FACTUSOL") > 0 Or sDirectorio.ToUpper.IndexOf("GESTORSOL") > 0 Or sDirectorio.ToUpper.IndexOf("NOMINASOL") > 0 Then sRetorno.Add(sDirectorio)
                    End If
                Next
            Else
            End If
        Catch ex As Exception
            Debug.Print("fnc_ObtenerRutasAplicacionesInstaladas -> " & ex.Message.ToString)
            Return sRetorno
        End Try

        ' Reached only when no location threw. An empty list means nothing matched.
        Return sRetorno
    End Function
    ''' <summary>
    ''' Each folder that holds Ubicaciones.ini adds one entry per line containing "Datos=". The file
    ''' is read with the system default encoding unless a byte-order mark says otherwise. For
    ''' example, "Datos=D:\Datos" in a FactuSOL folder yields "FactuSOL|D:\Datos". Folders without
    ''' the file add nothing.
    ''' </summary>
    Public Function fnc_ObtenerUbicacionesDatos(ByVal Carpetas As List(Of String)) As List(Of String)
        Dim sRetorno As New List(Of String)
        Dim sTempo As String
        For Each sDir As String In Carpetas
            If File.Exists(sDir & "\Ubicaciones.ini") Then
                Using SR As New StreamReader(sDir & "\Ubicaciones.ini", Encoding.Default, True)
                    Do Until SR.EndOfStream
                        sTempo = SR.ReadLine
                        ' Contains is case-sensitive and matches anywhere in the line, so "datos="
                        ' is skipped but a key like "XDatos=" is taken.
                        If sTempo.Contains("Datos=") Then
                            ' Pos is the first '=' on the line, so a value that itself contains
                            ' '=' is kept whole.
                            Dim Pos As Integer = sTempo.IndexOf("="c)
                            Dim Aplica As String = ""
                            ' The first matching name wins, in this order. A folder matching none
                            ' gives an empty prefix, producing "|path".
                            If sDir.ToUpper.IndexOf("CONTASOL") > 0 Then
                                Aplica = "ContaSOL"
                            ElseIf sDir.ToUpper.IndexOf("ESTIMASOL") > 0 Then
                                Aplica = "EstimaSOL"
                            ElseIf sDir.ToUpper.IndexOf("FACTUSOL") > 0 Then
                                Aplica = "FactuSOL"
                            ElseIf sDir.ToUpper.IndexOf("GESTORSOL") > 0 Then
                                Aplica = "GestorSOL"
                            ElseIf sDir.ToUpper.IndexOf("NOMINASOL") > 0 Then
                                Aplica = "NominaSOL"
                            End If

                            ' The Substring takes everything after the first '=': with Pos = 5 on
                            ' "Datos=D:\X", length 10 - 5 - 1 = 4 gives "D:\X". A line ending in
                            ' '=' yields an empty path.
                            sRetorno.Add(Aplica & "|" & sTempo.Substring(Pos + 1, sTempo.Length - Pos - 1))
                        End If
                    Loop
                End Using
            End If
        Next
        Return sRetorno
    End Function
    ''' <summary>
    ''' Loads the lines of one entry from F_APU by day, date and entry number, ordered by ORDAPU,
    ''' from the location Ubic. The values are concatenated into the SQL text, with the date
    ''' formatted by FormatoSQL(True).
    ''' </summary>
    Public Function LeerAsiento(ByVal v_Dia As Integer, ByVal V_Fec As Date, ByVal V_Asi As Long, ByVal Ubic As String) As Microsoft.VisualBasic.Collection
        LeerAsiento = New Microsoft.VisualBasic.Collection
        Dim CL As Microsoft.VisualBasic.Collection
        CL = Mantenimiento.CargaTabla("SELECT * FROM F_APU WHERE DIAAPU=" & v_Dia & " AND FECAPU=" & V_Fec.FormatoSQL(True) & "  AND ASIAPU=" & V_Asi & " ORDER BY ORDAPU;", Ubic, "", True)
        ' When the query returns no rows, the fresh empty Collection is kept instead of the
        ' result, so callers can always test Count.
        If CL.Count > 0 Then LeerAsiento = CL
    End Function

    ''' <summary>
    ''' Builds one inner Collection per row, in row order. The outer Collection is 1-based like any
    ''' VB Collection, and an empty table yields an empty one.
    ''' </summary>
    Public Function fnc_DatatableAColeccion(Tabla As DataTable) As Microsoft.VisualBasic.Collection
        Dim ColLineas As New Microsoft.VisualBasic.Collection
        For Each dr As DataRow In Tabla.Rows
            ColLineas.Add(fnc_DataRowAColeccion(Tabla, dr))
        Next
        Return ColLineas
    End Function
    ''' <summary>
    ''' Each value is stored under its column name, so callers can read it by key or by 1-based
    ''' position.
    ''' </summary>
    Private Function fnc_DataRowAColeccion(Tabla As DataTable, Fila As DataRow) As Microsoft.VisualBasic.Collection
        Dim ColLinea As New Microsoft.VisualBasic.Collection
        ColLinea = New Microsoft.VisualBasic.Collection
        For i As Integer = 0 To Tabla.Columns.Count - 1
            Dim value As Object = Fila(i)
            Select Case Tabla.Columns(i).DataType
                ' Byte, SByte and Boolean are not listed here, so nulls in such columns stay as
                ' DBNull.
                Case GetType(UInt16), GetType(UInt32), GetType(UInt64), _
                        GetType(Int16), GetType(Int32), GetType(Int64), _
                        GetType(Decimal), GetType(Double), GetType(System.Single)
                    ' The replacement is a boxed Integer 0, whatever the column type, so a null
                    ' Decimal column comes back as Integer 0.
                    If IsNothing(value) OrElse IsDBNull(value) Then value = 0
                Case GetType(Date), GetType(DateTime)
                    ' A null date becomes 1 January 1900, which callers can test in place of a
                    ' null.
                    If IsNothing(value) OrElse IsDBNull(value) Then value = New Date(1900, 1, 1)
                Case GetType(String)
                    If IsNothing(value) OrElse IsDBNull(value) Then value = ""
            End Select
            ' Column names are unique within a DataTable, so Add does not hit a duplicate key
            ' here.
            ColLinea.Add(value, Tabla.Columns(i).ColumnName)
        Next
        Return ColLinea
    End Function

End Module
