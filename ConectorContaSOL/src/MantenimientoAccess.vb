' Manages two shared OLE DB connections to Access database files. Slot 1 holds files whose path
' contains \GENERAL.ACCDB or \MODELOS.ACCDB, and slot 0 holds every other file, as chosen by
' fnc_NumeroConn. Each public routine checks whether the matching slot is open on the requested
' file, reopens it through fnc_AbreConexionBBDD if not, runs its schema query, reader or adapter
' update, and then calls fnc_CierraConexion. Closing is normally deferred: while the 4-second
' timer is enabled an unforced close returns at once, and the timer tick performs the real close
' unless MantenerConexion is set. Open state is read from V_EstadoConexion, which the StateChange
' handler keeps, rather than from the connections themselves.
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.IO
Imports System.Threading

Partial Public Class MantenimientoAccess
    Const MOSTRARDEBUG As Boolean = True

    Public Shared V_barAUX As ProgressBar

    ''' <summary>
    ''' V_ActivarLOG sends TextoLOG output to Trace. V_ActivarLOGFichero, or an ActivarLOG.ini file
    ''' in the application folder, sends it to LOG.txt instead, and file logging wins when both are
    ''' set.
    ''' </summary>
    Public Shared V_ActivarLOG As Boolean = False
    Public Shared V_ActivarLOGFichero As Boolean = False

    ''' <summary>
    ''' Set while fnc_AbreConexionBBDD is running. A second call that arrives meanwhile waits 150 ms
    ''' and returns True early if its slot already reports Open.
    ''' </summary>
    Private Shared EstoyEnApertura As Boolean = False
    Private Shared EstoyEnCierreCon As Boolean = False
    ''' <summary>
    ''' Set by the configuration routines for the length of their work, so that the timer tick
    ''' re-arms itself instead of closing the connection under them.
    ''' </summary>
    Private Shared MantenerConexion As Boolean = False
    Private Shared HePasadoControlConexion As Boolean = False
    Private Shared EstoyEnEjecucionDataReader As Boolean = False
    ''' <summary>
    ''' Created on the first open with a 4000 ms interval. While it is enabled, unforced calls to
    ''' fnc_CierraConexion do nothing, so its Enabled flag also means "close deferred".
    ''' </summary>
    Private Shared timCierraConexion As Timers.Timer
    ''' <summary>
    ''' "16" selects the ACE 16.0 provider and any other value selects 12.0. fnc_AbreConexionBBDD
    ''' may rewrite it between retries after error 5.
    ''' </summary>
    Public Shared Proveedor As String = ""
    ''' <summary>
    ''' When True, every fnc_CierraConexion call acts as forced and closes both slots immediately.
    ''' </summary>
    Public Shared ForzarCierre As Boolean = False
    ''' <summary>
    ''' Two slots, indexed 0 and 1 as returned by fnc_NumeroConn.
    ''' </summary>
    Public Shared Conexion(1) As OleDbConnection
    ''' <summary>
    ''' True whenever ActualTransaccion is set. fnc_CierraConexion rolls back and clears the
    ''' transaction when it closes the connection that owns it.
    ''' </summary>
    Public Shared ReadOnly Property EnTransaccion() As Boolean
        Get
            EnTransaccion = Not (ActualTransaccion Is Nothing)
        End Get
    End Property

    Public Shared ActualTransaccion As OleDbTransaction = Nothing
    ''' <summary>
    ''' The last state reported by StateChange for each slot. Every open check reads this array, and
    ''' its default value is Closed, so a slot counts as open only after the handler has seen it
    ''' open.
    ''' </summary>
    Private Shared V_EstadoConexion(1) As Data.ConnectionState

    ''' <summary>
    ''' Appends the time without zero padding, for example 9:5:3:7. In file mode each call opens
    ''' LOG.txt for append and closes it again.
    ''' </summary>
    Public Shared Sub TextoLOG(ByVal Texto As String)
        Texto = Texto & " " & Now.Hour & ":" & Now.Minute & ":" & Now.Second & ":" & Now.Millisecond
        If V_ActivarLOGFichero OrElse IO.File.Exists(Rutinas.appPath(False) & "\ActivarLOG.ini") Then
            Using sw As New IO.StreamWriter(Rutinas.appPath(False) & "\LOG.txt", True)
                sw.WriteLine(Texto)
            End Using
        Else
            If V_ActivarLOG Then Trace.WriteLine(Texto)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same case-insensitive path test as fnc_NumeroConn, so each reported state lands in
    ''' the slot that holds the sender.
    ''' </summary>
    Private Shared Sub Conexion_StateChange(ByVal sender As Object, ByVal e As Data.StateChangeEventArgs)
        If CType(sender, OleDb.OleDbConnection).DataSource.ToUpper.Contains("\GENERAL.ACCDB") Or CType(sender, OleDb.OleDbConnection).DataSource.ToUpper.Contains("\MODELOS.ACCDB") Then
            V_EstadoConexion(1) = e.CurrentState
            If V_EstadoConexion(1) = System.Data.ConnectionState.Closed Then
                Debug.Print("Evento. He cerrado la conexión General")
            End If
        Else
            V_EstadoConexion(0) = e.CurrentState
            If V_EstadoConexion(0) = System.Data.ConnectionState.Closed Then
                Debug.Print("Evento. He cerrado la conexión Empresa")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Case-insensitive substring test that includes the backslash. "X:\Data\General.accdb" gives
    ''' 1, "X:\Data\Emp01.accdb" gives 0, and a bare "General.accdb" with no folder also gives 0.
    ''' </summary>
    Private Shared Function fnc_NumeroConn(ByVal Ubicacion As String) As Integer
        If Ubicacion.ToUpper.Contains("\GENERAL.ACCDB") Or Ubicacion.ToUpper.Contains("\MODELOS.ACCDB") Then
            Return 1
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Lists tables of type TABLE whose names pass the Mid(2, 1) = "_" test, adding them to the
    ''' collection without keys. If the file cannot be opened, it returns an empty collection.
    ''' </summary>
    Public Shared Function fnc_ObtenerNombreTablas(ByVal Fichero As String) As Collection
        Dim col As New Collection
        Dim CadenaTabla As String

        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Fichero))
        ' The slot is reused only if it is tracked as Open and its DataSource equals Fichero
        ' ignoring case. Otherwise it is reopened on Fichero, which replaces whatever file the
        ' slot held before.
        If Conexion(fnc_NumeroConn(Fichero)) Is Nothing OrElse Not (V_EstadoConexion(fnc_NumeroConn(Fichero)) = ConnectionState.Open AndAlso Conexion(fnc_NumeroConn(Fichero)).DataSource.ToUpper = Fichero.ToUpper) Then
            If Not fnc_AbreConexionBBDD(Fichero) Then
                Return New Collection
            End If
        End If
        Dim lsttables As DataTable = Conexion(fnc_NumeroConn(Fichero)).GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
        For Each dr As DataRow In lsttables.Rows
            CadenaTabla = dr("TABLE_NAME").ToString()

            If CadenaTabla.Mid(2, 1) = "_" Then
                col.Add(dr("TABLE_NAME").ToString)
            End If
        Next dr
        ' The open just re-enabled the timer, so this unforced close normally returns at once and
        ' the connection stays open until the tick.
        fnc_CierraConexion()
        Return col
    End Function

    ''' <summary>
    ''' Replaces NULLs in every column of Tabla with a value chosen from its OLE DB type. For an
    ''' integer column IMPORTE it runs "UPDATE T SET [IMPORTE] = 0 WHERE ISNULL([IMPORTE]);". Tabla
    ''' is concatenated as given, without brackets.
    ''' </summary>
    Public Shared Sub prc_InicializarColumnasNulas(ByVal Fichero As String, ByVal Tabla As String)
        Dim col As New Collection

        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Fichero))
        If Conexion(fnc_NumeroConn(Fichero)) Is Nothing OrElse Not (V_EstadoConexion(fnc_NumeroConn(Fichero)) = ConnectionState.Open AndAlso Conexion(fnc_NumeroConn(Fichero)).DataSource.ToUpper = Fichero.ToUpper) Then
            If Not fnc_AbreConexionBBDD(Fichero) Then
                Exit Sub
            End If
        End If
        ' In the Columns restriction array, the third position is the table name, so only that
        ' table's columns come back.
        Dim lstColumnas As DataTable = Conexion(fnc_NumeroConn(Fichero)).GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, Tabla, Nothing})
        For Each dr As DataRow In lstColumnas.Rows
            Dim NombreColumna As String = CStr(dr("COLUMN_NAME"))
            Dim ValorPorDefecto As Object
            Dim tipoColumna As OleDbType = CType(dr("DATA_TYPE"), OleDbType)
            ' The chosen value is concatenated into SQL text, so 0D renders as 0 and the date and
            ' text cases carry their own quotes. Booleans get 0, and any type not listed falls to
            ' the empty text literal.
            Select Case tipoColumna
                Case OleDbType.SmallInt, OleDbType.Integer, OleDbType.UnsignedSmallInt, OleDbType.UnsignedInt, OleDbType.BigInt, OleDbType.UnsignedBigInt
                    ValorPorDefecto = 0
                Case OleDbType.Currency, OleDbType.Decimal, OleDbType.Numeric, OleDbType.Double, OleDbType.Single
                    ValorPorDefecto = 0D
                Case OleDbType.Boolean
                    ValorPorDefecto = 0
                Case OleDbType.Date, OleDbType.DBDate, OleDbType.DBTime, OleDbType.DBTimeStamp
                    ValorPorDefecto = "'01/01/1900'"
                Case OleDbType.TinyInt, OleDbType.UnsignedTinyInt
                    ValorPorDefecto = CByte(0)
                Case Else
                    ValorPorDefecto = "''"
            End Select

            Ejecuta("UPDATE " & Tabla & " SET [" & NombreColumna & "] = " & ValorPorDefecto & " WHERE ISNULL([" & NombreColumna & "]);", Fichero)
        Next dr
        fnc_CierraConexion()
    End Sub


    Private Shared Sub prc_Fin()

    End Sub
    ''' <summary>
    ''' Applies the same reuse test as the callers (slot set, tracked Open, same file ignoring case)
    ''' but never opens anything.
    ''' </summary>
    Public Shared Function fnc_ConexionAbierta(Ubicacion As String) As Boolean
        If Not Conexion(fnc_NumeroConn(Ubicacion)) Is Nothing AndAlso V_EstadoConexion(fnc_NumeroConn(Ubicacion)) = ConnectionState.Open AndAlso Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper Then
            fnc_ConexionAbierta = True
        Else
            fnc_ConexionAbierta = False
        End If

    End Function

    ''' <summary>
    ''' Opens Ubicacion in its slot and returns True on success. It first force-closes the slot if
    ''' it is not tracked Closed, restarts the deferred-close timer, returns False for a missing
    ''' file, and then retries Open up to 100 times.
    ''' </summary>
    Public Shared Function fnc_AbreConexionBBDD(ByVal Ubicacion As String) As Boolean

        If EstoyEnApertura Then
            Dim timeout As Stopwatch = New Stopwatch
            timeout.Start()
            Do While timeout.ElapsedMilliseconds < 150

            Loop
            If V_EstadoConexion(fnc_NumeroConn(Ubicacion)) = ConnectionState.Open Then
                EstoyEnApertura = False
                Return True
            End If
        End If
        EstoyEnApertura = True

        Dim UltimoTiempo As Stopwatch = New Stopwatch
        Dim I As Integer = 0
        Dim abierto As Boolean = False
        ' With this in force, a failing Open sets Err.Number instead of throwing, and the retry
        ' loop and the final result both depend on that.
        On Error Resume Next

        V_AperturasBBDD += 1

        Dim ConexionBEsNula As Boolean = Conexion(fnc_NumeroConn(Ubicacion)) Is Nothing

        If timCierraConexion Is Nothing Then
            timCierraConexion = New System.Timers.Timer(4000)
            AddHandler timCierraConexion.Elapsed, AddressOf prc_CierraConexionTick
        End If

        UltimoTiempo.Reset()
        UltimoTiempo.Start()
        ' A forced close loops over both slots, so reopening one file also closes the other slot's
        ' connection and rolls back any transaction on it.
        If Not Conexion(fnc_NumeroConn(Ubicacion)) Is Nothing AndAlso V_EstadoConexion(fnc_NumeroConn(Ubicacion)) <> ConnectionState.Closed Then
            fnc_CierraConexion(True)
        End If

        ' Turning the timer off and on restarts its countdown, so the real close comes 4 s after
        ' this open, and unforced closes in between do nothing.
        timCierraConexion.Enabled = False
        timCierraConexion.Enabled = True

        If Proveedor = "" Then
        End If
        Dim ProveedorTMP As String = Proveedor
        ' Checked before any connection is built, and EstoyEnApertura is cleared so later calls do
        ' not wait on it.
        If Not System.IO.File.Exists(Ubicacion) Then
            EstoyEnApertura = False
            Return False
        End If
        Do
            ' Cleared at the start of each attempt, so the tests below see only this attempt's
            ' failure.
            Err.Number = 0
            If Proveedor = "16" Then
                Conexion(fnc_NumeroConn(Ubicacion)) = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.16.0;Data Source=" & Ubicacion & ";Persist Security Info=False")
            Else
                Conexion(fnc_NumeroConn(Ubicacion)) = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Ubicacion & ";Persist Security Info=False;")
            End If

            ' The handler is attached before Open so the Open transition is recorded in
            ' V_EstadoConexion.
            AddHandler Conexion(fnc_NumeroConn(Ubicacion)).StateChange, AddressOf Conexion_StateChange

            Conexion(fnc_NumeroConn(Ubicacion)).Open()
            If Err.Number = 0 Then
                If Ubicacion.ToUpper.Contains("\GENERAL.ACCDB") Or Ubicacion.ToUpper.Contains("\MODELOS.ACCDB") Then
                    Debug.Print("Abriendo base de datos (" & V_AperturasBBDD & "): " & Ubicacion.Substring(Ubicacion.LastIndexOf("\"), Ubicacion.Length - Ubicacion.LastIndexOf("\")) & " en " & UltimoTiempo.ElapsedMilliseconds)
                Else
                    Debug.Print("Abriendo base de datos (" & V_AperturasBBDD & "): " & Ubicacion.Substring(Ubicacion.LastIndexOf("\") - 2, Ubicacion.Length - Ubicacion.LastIndexOf("\") + 2) & " en " & UltimoTiempo.ElapsedMilliseconds)
                End If

                abierto = True
            Else
                ' Error 5 toggles the provider. Starting at "12": attempt 0 fails and switches to
                ' "16", attempt 1 fails and switches back to "12", and from then on it stays at
                ' "12". A start value of "16" or "" is never changed.
                If Err.Number = 5 Then
                    If Proveedor = "12" And I = 0 Then
                        Proveedor = "16"
                    End If
                    If I > 0 And ProveedorTMP = "12" And Proveedor = "16" Then
                        Proveedor = "12"
                    End If

                End If
            End If
            If Err.Number Then
                TextoLOG("Error abriendo base de datos (" & I & "): " & Ubicacion)
            End If
            I += 1
        Loop While I < 100 And Not abierto
        EstoyEnApertura = False
        ' Err.Number still holds the result of the last attempt, so 100 failures return False.
        If Err.Number Then
            prc_Fin()
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Closes both slots unless the close is deferred. Forzar is also forced by an Access16.ini
    ''' file in the application folder or by ForzarCierre. With no timer, or when the close is
    ''' unforced while the timer is enabled, it returns True without closing anything.
    ''' </summary>
    Public Shared Function fnc_CierraConexion(Optional ByVal Forzar As Boolean = False) As Boolean
        If IO.File.Exists(Rutinas.appPath(False) & "\Access16.ini") Or ForzarCierre Then
            Forzar = True
        End If
        If timCierraConexion Is Nothing OrElse (Not Forzar And timCierraConexion.Enabled) Then
            Return True
        Else
            timCierraConexion.Enabled = False
            Try
                For i As Integer = 0 To 1
                    If Not Conexion(i) Is Nothing AndAlso V_EstadoConexion(i) <> ConnectionState.Closed Then
                        ' A transaction is rolled back only on the connection that owns it, and
                        ' rollback errors are ignored. It is then disposed and cleared, so
                        ' EnTransaccion turns False.
                        If EnTransaccion Then
                            If ActualTransaccion.Connection.Equals(Conexion(i)) Then
                                Try
                                    ActualTransaccion.Rollback()
                                Catch ex As Exception

                                End Try
                                ActualTransaccion.Dispose()
                                ActualTransaccion = Nothing
                            End If
                        End If
                        Conexion(i).Close()
                        Conexion(i).Dispose()
                        ' The handler is removed only after Close, so the Closed state has already
                        ' been written to V_EstadoConexion.
                        RemoveHandler Conexion(i).StateChange, AddressOf Conexion_StateChange

                        Dim timeout As Stopwatch = New Stopwatch
                        timeout.Start()
                        ' Pumps window messages for about 30 ms after each connection is closed.
                        Do
                            Application.DoEvents()
                        Loop Until timeout.ElapsedMilliseconds > 30

                    End If
                Next
                EstoyEnCierreCon = False
                Return True
            Catch ex As Exception
                Return False
            Finally

                Debug.Print("Cerrando forzando")
                ' Runs on every real close, whether it succeeded or threw.
                System.GC.Collect()
            End Try
        End If
    End Function

    ''' <summary>
    ''' The timer is disabled first, so the call below is not deferred by its own Enabled flag.
    ''' While MantenerConexion is set, the tick only re-arms for another 4 s.
    ''' </summary>
    Private Shared Sub prc_CierraConexionTick(ByVal sender As Object, e As Timers.ElapsedEventArgs)
        timCierraConexion.Enabled = False
        If MantenerConexion Then
            timCierraConexion.Enabled = True
            Return
        End If
        Debug.Print("Cerrando con timer")
        EstoyEnCierreCon = True
        fnc_CierraConexion()
    End Sub

    ''' <summary>
    ''' Maps a type-name string to a placeholder value. Every integer name, including Byte, gets a
    ''' boxed Integer 0, and unknown names get an empty string.
    ''' </summary>
    Public Shared Function fnc_ValorNuloDB(ByVal TipoDato As String) As Object
        Select Case TipoDato
            Case "System.Int64", "System.Int32", "System.Int16", "System.Integer", "System.Long", "System.Byte"
                Return 0
            Case "System.Decimal", "System.Double"
                Return 0D
            Case "System.Single"
                Return 0.0F
            Case "System.DateTime"
                Return #1/1/1900#
            Case Else
                Return ""
        End Select


    End Function

    ''' <summary>
    ''' The shorter overloads pass "" for the missing prefixes, and the full overload skips empty
    ''' ones.
    ''' </summary>
    Public Shared Function prc_LeerConfiguraciones(Campos As String, Ubicacion As String) As Collection
        Return prc_LeerConfiguraciones(Campos, "", "", "", "", "", Ubicacion)
    End Function

    Public Shared Function prc_LeerConfiguraciones(Campos As String, Campos2 As String, Ubicacion As String) As Collection
        Return prc_LeerConfiguraciones(Campos, Campos2, "", "", "", "", Ubicacion)
    End Function

    Public Shared Function prc_LeerConfiguraciones(Campos As String, Campos2 As String, Campos3 As String, Ubicacion As String) As Collection
        Return prc_LeerConfiguraciones(Campos, Campos2, Campos3, "", "", "", Ubicacion)
    End Function

    Public Shared Function prc_LeerConfiguraciones(Campos As String, Campos2 As String, Campos3 As String, Campos4 As String, Ubicacion As String) As Collection
        Return prc_LeerConfiguraciones(Campos, Campos2, Campos3, Campos4, "", "", Ubicacion)
    End Function

    Public Shared Function prc_LeerConfiguraciones(Campos As String, Campos2 As String, Campos3 As String, Campos4 As String, Campos5 As String, Ubicacion As String) As Collection
        Return prc_LeerConfiguraciones(Campos, Campos2, Campos3, Campos4, Campos5, "", Ubicacion)
    End Function

    ''' <summary>
    ''' Returns F_CFG values whose CODCFG starts with any of the given prefixes, keyed by CODCFG.
    ''' Campos is always included, so an empty Campos gives LIKE '%' and matches every row.
    ''' </summary>
    Public Shared Function prc_LeerConfiguraciones(Campos As String, Campos2 As String, Campos3 As String, Campos4 As String, Campos5 As String, Campos6 As String, Ubicacion As String) As Collection
        ' Restarting the timer and setting MantenerConexion keep the tick from closing the
        ' connection while the reader is in use.
        MantenerConexion = True
        If Not (timCierraConexion Is Nothing) Then
            timCierraConexion.Stop()
            timCierraConexion.Start()
        End If

        Dim col As New Collection
        Dim str As String

        Dim Valor As Object
        Dim CODIGO As String
        Dim CierraConexion As Boolean = True
        ' Single quotes are doubled. Prefixes "IVA" and "O'X" give "CODCFG LIKE 'IVA%' OR CODCFG
        ' LIKE 'O''X%'".
        str = "CODCFG LIKE '" & Replace(Campos, "'", "''") & "%'"
        If Campos2 <> "" Then
            str = str & " OR CODCFG LIKE '" & Replace(Campos2, "'", "''") & "%'"
        End If
        If Campos3 <> "" Then
            str = str & " OR CODCFG LIKE '" & Replace(Campos3, "'", "''") & "%'"
        End If
        If Campos4 <> "" Then
            str = str & " OR CODCFG LIKE '" & Replace(Campos4, "'", "''") & "%'"
        End If
        If Campos5 <> "" Then
            str = str & " OR CODCFG LIKE '" & Replace(Campos5, "'", "''") & "%'"
        End If
        If Campos6 <> "" Then
            str = str & " OR CODCFG LIKE '" & Replace(Campos6, "'", "''") & "%'"
        End If
        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))
        If Conexion(fnc_NumeroConn(Ubicacion)) Is Nothing OrElse V_EstadoConexion(fnc_NumeroConn(Ubicacion)) = ConnectionState.Closed OrElse Not Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper Then
            If Not fnc_AbreConexionBBDD(Ubicacion) Then
                MantenerConexion = False
                Return New Collection
            End If
        Else
            CierraConexion = False
        End If
        TextoLOG("prc_LeerConfiguraciones " & str)
        Dim MiComando As OleDbCommand
        Dim DR As OleDbDataReader = Nothing
        Try
            col = New Collection
            MiComando = New OleDbCommand("SELECT * FROM F_CFG WHERE " & str & " ORDER BY CODCFG;", Conexion(fnc_NumeroConn(Ubicacion)))
            DR = MiComando.ExecuteReader()
            If DR.HasRows Then
                While DR.Read
                    ' TIPCFG 0 selects the numeric column NUMCFG, and any other value selects
                    ' TEXCFG.
                    If DR("TIPCFG") = 0 Then
                        Valor = DR("NUMCFG")
                    Else
                        Valor = DR("TEXCFG")
                    End If
                    CODIGO = DR("CODCFG")
                    ' Collection keys ignore case, so two codes that differ only in case throw
                    ' here, and the Catch then returns an empty collection.
                    col.Add(Valor, CODIGO)
                End While
            End If
            MiComando.Dispose()
            DR.Close()
            DR.Dispose()
        Catch ex As Exception

            Dim B As Boolean = True
            Debug.Print("prc_LeerConfiguraciones(" & str.Left(30) & ")" & vbCrLf & ex.Message)
            col = New Collection
        Finally
            If DR IsNot Nothing AndAlso Not DR.IsClosed Then DR.Close()
            fnc_CierraConexion()
            MantenerConexion = False
        End Try

        If v_PruebaDalmero Then Debug.Print("SELECT * FROM F_CFG WHERE " & str & " ORDER BY CODCFG = " & col.Count.ToString & " general.mdb")
        Return col
    End Function

    ''' <summary>
    ''' Tabla holds one Collection per row, keyed by column name. Rows are matched on CODCFG: a
    ''' match is updated and no match is appended. Only the changed rows are written back through
    ''' the adapter.
    ''' </summary>
    Public Shared Function prc_GrabarConfiguraciones(ByVal Tabla As Collection, ByVal Ubicacion As String) As Boolean
        MantenerConexion = True
        If Not (timCierraConexion Is Nothing) Then
            timCierraConexion.Stop()
            timCierraConexion.Start()
        End If
        Dim CierraConexion As Boolean = True
        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))
        If Conexion(fnc_NumeroConn(Ubicacion)) Is Nothing OrElse V_EstadoConexion(fnc_NumeroConn(Ubicacion)) = ConnectionState.Closed OrElse Not Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper Then
            If Not fnc_AbreConexionBBDD(Ubicacion) Then
                MantenerConexion = False
                Return False
            End If
        Else
            CierraConexion = False
        End If
        Dim DA As OleDbDataAdapter
        Dim ds As DataSet
        Dim str As String
        Dim Col As DataColumn
        Dim dr As DataRow
        Dim CB As OleDb.OleDbCommandBuilder 'Command Builder
        Try
            ds = New DataSet
            str = "SELECT * FROM F_CFG;"

            DA = New OleDbDataAdapter(str, Conexion(fnc_NumeroConn(Ubicacion)))
            ' AddWithKey loads the primary key, which Rows.Find needs. Without a key on F_CFG,
            ' Find throws and the method returns False.
            DA.MissingSchemaAction = MissingSchemaAction.AddWithKey
            DA.Fill(ds, "F_CFG")
            'Crear el command builder
            CB = New OleDbCommandBuilder(DA)


            Dim RegistroNuevo As Boolean
            For Each Reg As Collection In Tabla
                RegistroNuevo = False
                dr = ds.Tables("F_CFG").Rows.Find(Reg.Item("CODCFG"))
                If dr Is Nothing Then
                    RegistroNuevo = True
                    dr = ds.Tables(0).NewRow
                Else
                    RegistroNuevo = False
                End If
                ' Columns absent from Reg are set to their DefaultValue, so an updated row also
                ' has every omitted column reset.
                For Each Col In ds.Tables(0).Columns
                    If Reg.Contains(Col.ColumnName) Then
                        Err.Number = 0

                        dr(Col.ColumnName) = Reg.Item(Col.ColumnName)

                    Else
                        dr(Col.ColumnName) = Col.DefaultValue
                    End If
                Next
                If RegistroNuevo Then
                    ds.Tables(0).Rows.Add(dr)
                End If
            Next

            ' The quote characters are set before the commands are generated, so column names are
            ' wrapped in brackets in the generated SQL.
            CB.QuotePrefix = "["
            CB.QuoteSuffix = "]"
            DA.DeleteCommand = CB.GetDeleteCommand
            DA.InsertCommand = CB.GetInsertCommand
            DA.UpdateCommand = CB.GetUpdateCommand

            ' GetChanges returns Nothing when no row was added or modified, and the update is
            ' skipped in that case.
            Dim cambios As DataSet = ds.GetChanges()
            If Not IsNothing(cambios) Then
                DA.Update(cambios, "F_CFG")
            End If
            DA.Dispose()
            ds.Dispose()
            If Not IsNothing(cambios) Then
                cambios.Dispose()
            End If
            Return True
        Catch ex As Exception
            Dim B As Boolean = True
            Debug.Print("prc_GrabarConfiguraciones" & vbCrLf & ex.Message)
            Return False
        Finally
            fnc_CierraConexion()
            MantenerConexion = False
        End Try
    End Function

End Class
