' Keeps one shared OLE DB connection to an Access database file and runs reads, schema lookups and
' commands through it. Each public operation sets MantenerConexion, waits out any close started by
' the timer through prc_CompruebaEjecucionTimer, and then reuses the connection if it is not
' closed and its data source matches the requested path ignoring case. Otherwise it opens the
' connection through fnc_AbreConexionBBDD. In Finally it calls fnc_CierraConexion without forcing
' and clears MantenerConexion. A non-forced close returns at once while the 4-second timer is
' enabled, so the connection is normally closed by prc_CierraConexionTick after the timer elapses
' with no operation in progress. All state is Shared, so every caller uses the same connection and
' flags.
Imports ConectorContaSOL.Extensiones.StringExtensions
Imports System.IO
Imports System.Data.SqlClient
Imports System.Timers

Public Class MantenimientoAccessMDB
  Const MOSTRARDEBUG As Boolean = False
  ''' <summary>
  ''' Created on the first open with a 4000 ms interval. While it is enabled, a non-forced
  ''' fnc_CierraConexion leaves the connection open, so the timer sets how long an idle connection
  ''' stays available for reuse.
  ''' </summary>
  Private Shared timCierraConexion As Timer
  ''' <summary>
  ''' Declared WithEvents so that the StateChange and InfoMessage handlers below follow whatever
  ''' instance is assigned here.
  ''' </summary>
  Public Shared WithEvents Conexion As OleDb.OleDbConnection
  Private Shared EstoyEnApertura As Boolean = False
  ''' <summary>
  ''' Set by the timer tick just before its forced close and cleared when fnc_CierraConexion
  ''' succeeds. prc_CompruebaEjecucionTimer waits while it is still set.
  ''' </summary>
  Private Shared EstoyEnCierreCon As Boolean = False
  ''' <summary>
  ''' True while a public operation is using the connection. The timer tick then re-arms itself
  ''' instead of closing the connection.
  ''' </summary>
  Private Shared MantenerConexion As Boolean = False
  ''' <summary>
  ''' Held by the timer tick for the whole forced close. prc_CompruebaEjecucionTimer takes it empty
  ''' only to wait for that close to finish.
  ''' </summary>
  Private Shared ReadOnly BloqueoCierre As New Object
  ''' <summary>
  ''' Limits the retry in CargaTabla to one nested call.
  ''' </summary>
  Private Shared ReintentandoCarga As Boolean = False
  ''' <summary>
  ''' Connection state cached from the StateChange event. Every open or closed test in this class
  ''' reads this value, not Conexion.State.
  ''' </summary>
  Private Shared V_EstadoConexion As ConnectionState
  ''' <summary>
  ''' Ejecuta attaches commands to this transaction when it is set. Closing the connection rolls it
  ''' back, disposes it and sets it to Nothing.
  ''' </summary>
  Public Shared ActualTransaccion As OleDb.OleDbTransaction = Nothing
  Public Shared ReadOnly Property EnTransaccion() As Boolean
    Get
      If ActualTransaccion IsNot Nothing Then
        Return True
      Else
        Return False
      End If
    End Get
  End Property

  Private Shared Sub Conexion_StateChange(sender As Object, e As StateChangeEventArgs) Handles Conexion.StateChange
    V_EstadoConexion = e.CurrentState
    If V_EstadoConexion = ConnectionState.Closed Then
      Debug.Print("Evento. He cerrado la conexión MDB")
    End If
  End Sub

  ''' <summary>
  ''' True only when the cached state is exactly Open and the data source equals Ubicacion ignoring
  ''' case, e.g. "C:\Datos\a.mdb" matches "c:\datos\A.MDB". The other methods accept any state that
  ''' is not Closed.
  ''' </summary>
  Public Shared Function fnc_ConexionAbierta(ByVal Ubicacion As String) As Boolean
    If Not Conexion Is Nothing AndAlso V_EstadoConexion = ConnectionState.Open AndAlso Conexion.DataSource.ToUpper = Ubicacion.ToUpper Then
      Return True
    Else
      Return False
    End If
  End Function

  Public Shared Function fnc_AbreConexionBBDD(Ubicacion As String) As Boolean
    ' If another open is already under way, busy-waits 150 ms. It returns True if the connection
    ' became open during that wait; otherwise it carries on and opens the connection itself.
    If EstoyEnApertura Then
      Dim Espera As New Stopwatch
      Espera.Start()
      Do While Espera.ElapsedMilliseconds < 150
      Loop
      If V_EstadoConexion = ConnectionState.Open Then
        EstoyEnApertura = False
        Return True
      End If
    End If
    EstoyEnApertura = True

    Dim Valor As Integer = 0
    Dim Abierta As Boolean = False
    ' Errors from Open do not throw from here on. Success is judged by Err.Number instead.
    On Error Resume Next

    VariablesGenerales.V_AperturasBBDD += 1
    If timCierraConexion Is Nothing Then
      timCierraConexion = New Timer(4000)
      AddHandler timCierraConexion.Elapsed, AddressOf prc_CierraConexionTick
    End If

    ' Any connection that is not closed is force-closed first, even one that points at the same
    ' file, so a new instance is always built.
    If Conexion IsNot Nothing AndAlso V_EstadoConexion <> ConnectionState.Closed Then
      fnc_CierraConexion(True)
    End If
    ' Turning the timer off and on again restarts the 4-second idle countdown from now.
    timCierraConexion.Enabled = False
    timCierraConexion.Enabled = True

    Debug.Print("Abriendo base de datos MDB (" & VariablesGenerales.V_AperturasBBDD & "): " & Ubicacion)

    ' Allows up to 100 open attempts, or 5 when the application was launched in Verificacion mode.
    Dim MaxIntentos As Integer = 100
        If VariablesGenerales.V_AplicacionLanzada = VariablesGenerales.eAplicacionLanzada.Verificacion Then
            MaxIntentos = 5
        End If

    ' A missing file fails at once, with no attempts made.
    If Not System.IO.File.Exists(Ubicacion) Then
      EstoyEnApertura = False
      Return False
    End If

    Do
      ' Clearing Err.Number before each attempt makes only that attempt's outcome count.
      Err.Number = 0
          ' Uses the ACE 12.0 provider when both the OS and the process are 64-bit, because Jet
          ' 4.0 exists only as a 32-bit provider.
          If Environment.Is64BitOperatingSystem And Environment.Is64BitProcess Then
              Conexion = New OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Ubicacion & ";Persist Security Info=False;")
          Else
              Conexion = New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Ubicacion & ";Persist Security Info=False;")
          End If

      AddHandler Conexion.StateChange, AddressOf Conexion_StateChange
      Conexion.Open()
      If Err.Number = 0 Then Abierta = True
      ' Attempts follow each other with no delay. The loop stops at the first success or after
      ' MaxIntentos attempts.
      Valor += 1
    Loop While Valor < MaxIntentos And Not Abierta

    EstoyEnApertura = False

    ' The result reflects only the last attempt. For example, three failures followed by a
    ' successful open leave Err.Number at 0 and return True.
    If Err.Number <> 0 Then
      Return False
    Else
      Return True
    End If
  End Function
  Public Shared Function fnc_CierraConexion(Optional ByVal Forzar As Boolean = False) As Boolean
    ' A non-forced call returns True without closing while the idle timer runs, so the connection
    ' stays open for the next operation. The timer tick passes Forzar = True.
    If Not Forzar And timCierraConexion.Enabled Then Return True
    ' Stops the timer so that no further tick fires for a connection that is being closed.
    timCierraConexion.Enabled = False
    Try
      If Conexion IsNot Nothing Then
        If V_EstadoConexion <> ConnectionState.Closed Then

          ' A pending transaction is rolled back, ignoring errors, and disposed before Close, so
          ' no transaction survives the connection.
          If EnTransaccion Then
            Try
              ActualTransaccion.Rollback()
            Catch ex As Exception

            End Try

            ActualTransaccion.Dispose()
            ActualTransaccion = Nothing
          End If

          Conexion.Close()
          Conexion.Dispose()

          RemoveHandler Conexion.StateChange, AddressOf Conexion_StateChange


          'Esto es para eliminar el fichero LDB 
          Dim Espera As New Stopwatch
          Espera.Start()
          Do
            Application.DoEvents()
          Loop Until Espera.ElapsedMilliseconds > 30
        End If
      End If
      ' Clearing the flag releases any caller waiting in prc_CompruebaEjecucionTimer. If an
      ' exception occurs, the method returns False and the flag stays set.
      EstoyEnCierreCon = False
      Return True
    Catch ex As Exception
      Return False
    Finally
      If Not MantenerConexion Then Debug.Print("Cerrando forzando MDB")
      GC.Collect()
    End Try
  End Function

  ''' <summary>
  ''' Raised by System.Timers.Timer on a thread-pool thread. Disabling the timer first stops it
  ''' firing again during the close. If an operation is active, the timer is re-armed for another 4
  ''' s; otherwise the close runs under BloqueoCierre.
  ''' </summary>
  Private Shared Sub prc_CierraConexionTick(sender As Object, e As ElapsedEventArgs)
    timCierraConexion.Enabled = False
    SyncLock BloqueoCierre
      If MantenerConexion Then
        timCierraConexion.Enabled = True
        Exit Sub
      End If
      Debug.Print("Cerrando con timer MDB")
      EstoyEnCierreCon = True
      fnc_CierraConexion(True)
    End SyncLock
  End Sub

  ''' <summary>
  ''' Maps a field type's full name to a zero-like replacement for DBNull. For example,
  ''' "System.Int32" gives Integer 0, and both Decimal and Double give a Decimal 0. DateTime gives
  ''' 1/1/1900. Any other name, including System.String and System.Boolean, gives "".
  ''' </summary>
  Public Shared Function fnc_ValorNuloDB(ByVal TipoDato As String) As Object
    Select Case TipoDato
      Case "System.Int32", "System.Int16", "System.Int64", "System.Integer", "System.Long", "System.Byte"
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
  ''' Returns each row as a Collection of values keyed by column name, inside an outer Collection.
  ''' When IndiceTabla names a column, each row is keyed by that column's text value.
  ''' </summary>
  Public Shared Function CargaTabla(ByVal Seleccion As String, ByVal Ubicacion As String, Optional ByVal IndiceTabla As String = "", Optional ByVal DevolverNulos As Boolean = True) As Collection
    ' Marks the connection as in use and restarts the idle timer so the timer does not close it
    ' mid-read.
    MantenerConexion = True
    If timCierraConexion IsNot Nothing Then
      timCierraConexion.Stop()
      timCierraConexion.Start()
    End If

    Dim Ok As Boolean

    Dim TablaDev As Collection
    Dim Tabla As Collection
    Dim VarIndice As String = ""
    Dim Valor As Object
    Dim Devolver As Boolean = True
    prc_CompruebaEjecucionTimer()
    If Not Conexion Is Nothing AndAlso V_EstadoConexion <> ConnectionState.Closed AndAlso Conexion.DataSource.ToUpper = Ubicacion.ToUpper Then
      Devolver = False
    Else
      Ok = fnc_AbreConexionBBDD(Ubicacion)
      ' If the open fails, the caller gets an empty Collection rather than an error.
      If Not Ok Then
        TablaDev = New Collection
        Return TablaDev
      End If
    End If
    Dim Leer As OleDb.OleDbDataReader = Nothing
    Dim Command As OleDb.OleDbCommand = Nothing
    Try
      TablaDev = New Collection
      Command = New OleDb.OleDbCommand(Seleccion, Conexion)
      Leer = Command.ExecuteReader()
      If Leer.HasRows Then
        Do While Leer.Read = True
          Tabla = New Collection
          For i As Integer = 0 To Leer.FieldCount - 1
            ' DBNull is replaced only when DevolverNulos is False; otherwise it is stored as
            ' DBNull.
            If Not DevolverNulos AndAlso TypeOf Leer(i) Is DBNull Then
              Valor = fnc_ValorNuloDB(Leer.GetFieldType(i).ToString)
            Else
              Valor = Leer(i)
            End If

            If IndiceTabla <> "" Then
              If Leer.GetName(i) = IndiceTabla Then
                VarIndice = Leer(i).ToString
              End If
            End If

            ' Access keeps time-only values on a date in 1899. Any value in that year is rebuilt
            ' from its "HH:mm:ss" text, so only the time of day is kept.
            If IsDate(Valor) Then
              If CDate(Valor).Year = 1899 Then
                Valor = CDate(Format(Valor, "HH:mm:ss"))
              End If
            End If
            ' Collection.Add throws on a duplicate key. A query that returns two columns with the
            ' same name therefore ends in the general Catch and returns an empty result.
            Tabla.Add(Valor, Leer.GetName(i))

          Next

          If IndiceTabla = "" Then
            TablaDev.Add(Tabla)
          Else
            ' A repeated index value also throws and empties the whole result. A row whose index
            ' text is empty is added without a key.
            If VarIndice <> "" Then
              TablaDev.Add(Tabla, VarIndice)
            Else
              TablaDev.Add(Tabla)
            End If
          End If

        Loop
      End If
      GC.Collect()
    Catch ex As InvalidOperationException When Not ReintentandoCarga
      ' Retries the whole call once, reopening if needed, and returns that result.
      If Leer IsNot Nothing Then Leer.Close()
      ' With the flag set, an InvalidOperationException in the nested call falls to the general
      ' Catch and yields an empty Collection. This call's own Finally still runs after the nested
      ' call returns.
      ReintentandoCarga = True
      Try
        TablaDev = CargaTabla(Seleccion, Ubicacion, IndiceTabla, DevolverNulos)
      Finally
        ReintentandoCarga = False
      End Try
      Return TablaDev
    Catch ex As Exception
      TablaDev = New Collection
    Finally
      ' Runs on every path, including after a retry. The non-forced close usually returns at once,
      ' because the timer was restarted at entry.
      If Leer IsNot Nothing Then Leer.Close()
      If Command IsNot Nothing Then Command.Dispose()
      fnc_CierraConexion()
      MantenerConexion = False
    End Try

    Return TablaDev
  End Function

  Public Shared Function fnc_ExisteTabla(ByVal NombreTabla As String, ByVal Ubicacion As String) As Boolean
    '    @Return: boolean
    '' QUE: Controla si existe o no una tabla en la DB. 
    MantenerConexion = True
    Dim Ok As Boolean
    Dim Devolver As Boolean = True
    prc_CompruebaEjecucionTimer()
    If Not Conexion Is Nothing AndAlso V_EstadoConexion <> ConnectionState.Closed AndAlso Conexion.DataSource.ToUpper = Ubicacion.ToUpper Then
      Devolver = False
    Else
      Ok = fnc_AbreConexionBBDD(Ubicacion)
      If Not Ok Then Return False
    End If

    Try

        ' The schema table lists every table. Making TABLE_NAME its primary key lets Rows.Find
        ' look up NombreTabla, and that lookup ignores case because DataTable.CaseSensitive
        ' defaults to False.
        Dim tb As DataTable = Conexion.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, Nothing)
        tb.PrimaryKey = New DataColumn() {tb.Columns("TABLE_NAME")}

    fnc_ExisteTabla = tb.Rows.Find(NombreTabla) IsNot Nothing
    tb.Dispose()
    GC.Collect()

    Catch ex As Exception
      Return False
    Finally
      fnc_CierraConexion()
      MantenerConexion = False
    End Try
  End Function

  ''' <summary>
  ''' Returns the primary-key column names of Tabla in the order the provider lists them. The
  ''' restriction array is {catalog, schema, table}.
  ''' </summary>
  Public Shared Function fnc_ObtenerClaves(ByVal Tabla As String, ByVal Ubicacion As String) As String()
    MantenerConexion = True
    Dim Ok As Boolean
    Dim tb As DataTable
    Dim NombreClave As String
    Dim Devolver As Boolean

    Devolver = True
    Dim Claves(-1) As String

    prc_CompruebaEjecucionTimer()
    If Not Conexion Is Nothing AndAlso V_EstadoConexion <> ConnectionState.Closed AndAlso Conexion.DataSource.ToUpper = Ubicacion.ToUpper Then
      Devolver = False
    Else
      Ok = fnc_AbreConexionBBDD(Ubicacion)
      If Not Ok Then Return New String() {}
    End If

    Try

        tb = Conexion.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Primary_Keys, New Object() {Nothing, Nothing, Tabla})
        ' With no primary key, this becomes Claves(0 To -1), an empty array.
        ReDim Preserve Claves(0 To tb.Rows.Count - 1)
        For i As Integer = 0 To tb.Rows.Count - 1
            NombreClave = tb.Rows(i).Item("COLUMN_NAME").ToString()
            Claves(i) = NombreClave
        Next
        fnc_ObtenerClaves = Claves
        tb.Dispose()
        GC.Collect()

    Catch ex As InvalidOperationException
      ' An InvalidOperationException is handled by calling the whole method again.
      Return fnc_ObtenerClaves(Tabla, Ubicacion)
    Catch ex As Exception
      Return New String() {}
    Finally
      fnc_CierraConexion()
      MantenerConexion = False
    End Try
  End Function

  ''' <summary>
  ''' Fills a DataTable through an OleDbDataAdapter. An InvalidOperationException re-runs the
  ''' method; any other exception propagates to the caller after Finally.
  ''' </summary>
  Public Shared Function fnc_CargarDatos(ByVal SentenciaSql As String, ByVal Ubicacion As String) As DataTable
    MantenerConexion = True
    Dim TablaDev As New DataTable
    Dim Devolver As Boolean
    Devolver = True

    prc_CompruebaEjecucionTimer()
    If Not Conexion Is Nothing AndAlso V_EstadoConexion <> ConnectionState.Closed AndAlso Conexion.DataSource.ToUpper = Ubicacion.ToUpper Then
      Devolver = False
    Else
      Dim Ok = fnc_AbreConexionBBDD(Ubicacion)
      If Not Ok Then Return TablaDev
    End If

    Try
      Dim com As New OleDb.OleDbCommand(SentenciaSql, Conexion)
      Dim da As OleDb.OleDbDataAdapter
      da = New OleDb.OleDbDataAdapter(com)
      da.Fill(TablaDev)
      TablaDev.Dispose()
      com.Dispose()
      da.Dispose()
      GC.Collect()
      Return TablaDev
    Catch ex As InvalidOperationException
      Return fnc_CargarDatos(SentenciaSql, Ubicacion)
    Finally
      fnc_CierraConexion()
      MantenerConexion = False
    End Try
  End Function

  ''' <summary>
  ''' Campos holds name and value pairs, joined with AND into a WHERE clause. Only the first
  ''' matching row is returned, as values keyed by column name, with DBNull always replaced. For
  ''' example, ("Codigo", 5, "Nombre", "O'Neil") builds "SELECT * FROM T WHERE Codigo=5 AND
  ''' Nombre='O''Neil' ;". An odd count makes Campos(i + 1) fail, and the method returns an empty
  ''' Collection.
  ''' </summary>
  Public Shared Function LeerRegistroNuevo(ByVal Tabla As String, ByVal Ubicacion As String, ByVal ParamArray Campos() As Object) As Collection
    MantenerConexion = True
    If timCierraConexion IsNot Nothing Then
      timCierraConexion.Stop()
      timCierraConexion.Start()
    End If

    Dim Ok As Boolean
    Dim TablaDev As Collection
    Dim leer As OleDb.OleDbDataReader
    Dim Sql As String = ""
    Dim ValorCampo As Object
    Dim Command As OleDb.OleDbCommand
    Dim Devolver As Boolean = True
    Dim ContadorFilas As Integer = 0

    TablaDev = New Collection
    If Campos.Length = 0 Then
      Return TablaDev
    End If

    prc_CompruebaEjecucionTimer()
    If Not Conexion Is Nothing AndAlso V_EstadoConexion <> ConnectionState.Closed AndAlso Conexion.DataSource.ToUpper = Ubicacion.ToUpper Then
      Devolver = False
    Else
      Ok = fnc_AbreConexionBBDD(Ubicacion)
      If Not Ok Then
        TablaDev = New Collection
        Return TablaDev
      End If
    End If
    Try
      For i As Integer = 0 To Campos.Length - 1 Step 2
        ' These types are written unquoted in invariant culture, so Double 1.5 becomes "1.5" and
        ' not "1,5". Decimal, Single and Byte are not in this list and are quoted as text.
        If TypeOf Campos(i + 1) Is Integer Or TypeOf Campos(i + 1) Is Long Or TypeOf Campos(i + 1) Is Short Or TypeOf Campos(i + 1) Is UInteger Or TypeOf Campos(i + 1) Is ULong Or TypeOf Campos(i + 1) Is UShort Or TypeOf Campos(i + 1) Is Double Then
          Sql = Sql & Campos(i).ToString & "=" & Convert.ToString(Campos(i + 1), System.Globalization.CultureInfo.InvariantCulture) & " AND "
        ElseIf TypeOf Campos(i + 1) Is [Enum] Then
          ' Enum values are written as their integer value.
          Sql = Sql & Campos(i).ToString & "=" & CInt(Campos(i + 1)).ToString & " AND "
        ElseIf TypeOf Campos(i + 1) Is DateTime Or TypeOf Campos(i + 1) Is Date Then
          ' Dates are written through the FormatoSQL extension.
          Sql = Sql & Campos(i).ToString & "=" & CDate(Campos(i + 1)).FormatoSQL(True) & " AND "
        Else
          ' All other values are quoted, with embedded single quotes doubled.
          Sql = Sql & Campos(i).ToString & "='" & Replace(Campos(i + 1).ToString, "'", "''") & "' AND "
        End If
      Next i
      ' Left(..., Len - 4) drops the final "AND " and leaves one trailing space before the
      ' semicolon.
      Sql = "SELECT * FROM " & Tabla & " WHERE " & Left(Sql, Len(Sql) - 4) & ";"

      Command = New OleDb.OleDbCommand(Sql, Conexion)
      leer = Command.ExecuteReader()

      If leer.HasRows Then
        Do While leer.Read = True
          ' Rows after the first are skipped.
          If ContadorFilas > 0 Then
            Exit Do
          End If
          For i As Integer = 0 To leer.FieldCount - 1
            If TypeOf leer(i) Is DBNull Then
              ValorCampo = fnc_ValorNuloDB(leer.GetFieldType(i).ToString)
            Else
              ValorCampo = leer(i)
            End If
            TablaDev.Add(ValorCampo, leer.GetName(i))
          Next
          ContadorFilas += 1
        Loop
      End If
      Command.Dispose()
      leer.Close()
      leer.Dispose()
    Catch ex As Exception
      ' Logs the inner exception when there is one, otherwise the exception itself.
      MantenimientoAccess.prc_EscribirTraza("Error:" + If(ex.InnerException, ex).ToString)
      TablaDev = New Collection
    Finally
      fnc_CierraConexion()
      MantenerConexion = False
    End Try
    Return TablaDev
  End Function

  ''' <summary>
  ''' Reads each column's default value from the "Columns" schema and converts it according to the
  ''' column's OleDbType. The result is keyed by column name. Any error returns an empty Collection.
  ''' </summary>
  Public Shared Function LeerDatosDefectoTabla(ByVal Tabla As String, ByVal Ubicacion As String) As Collection
    MantenerConexion = True
    If timCierraConexion IsNot Nothing Then
      timCierraConexion.Stop()
      timCierraConexion.Start()
    End If

    Dim Ok As Boolean
    Dim TablaDev As Collection
    Dim Devolver As Boolean = True

    TablaDev = New Collection
    prc_CompruebaEjecucionTimer()
    If Not Conexion Is Nothing AndAlso V_EstadoConexion <> ConnectionState.Closed AndAlso Conexion.DataSource.ToUpper = Ubicacion.ToUpper Then
      Devolver = False
    Else
      Ok = fnc_AbreConexionBBDD(Ubicacion)
      If Not Ok Then
        TablaDev = New Collection
        Return TablaDev
      End If
    End If
    Try
      'Por defecto, el esquema de la tabla 'Columns' tiene 4 restricciones
      Dim RestrictionArray() As String = {Nothing, Nothing, Tabla, Nothing}
      Dim schemaTable As DataTable
      schemaTable = Conexion.GetSchema("Columns", RestrictionArray)

      For Each Columna As DataRow In schemaTable.Rows
        Dim NombreColumna As String = Columna.Item("COLUMN_NAME")
        Dim ValorDefecto As String = Columna("COLUMN_DEFAULT").ToString
        Dim ValorDev As Object
        Select Case CInt(Columna("DATA_TYPE"))
          Case OleDb.OleDbType.SmallInt, OleDb.OleDbType.Integer, OleDb.OleDbType.UnsignedSmallInt, OleDb.OleDbType.UnsignedInt, _
                OleDb.OleDbType.BigInt, OleDb.OleDbType.UnsignedBigInt
            If IsNumeric(ValorDefecto) Then
              ' Every integer type, including BigInt, is converted with CInt. A non-numeric
              ' default such as "" gives 0.
              ValorDev = CInt(ValorDefecto)
            Else
              ValorDev = 0
            End If
          Case OleDb.OleDbType.Double, OleDb.OleDbType.Currency, OleDb.OleDbType.Decimal, OleDb.OleDbType.Numeric
            If IsNumeric(ValorDefecto) Then
              ValorDev = CDec(ValorDefecto)
            Else
              ValorDev = 0D
            End If
          Case OleDb.OleDbType.Boolean
            ValorDev = (ValorDefecto.ToUpper = "YES")
          Case OleDb.OleDbType.Date, OleDb.OleDbType.DBDate, OleDb.OleDbType.DBTime, OleDb.OleDbType.DBTimeStamp
            If IsDate(ValorDefecto) Then
              ValorDev = CDate(ValorDefecto)
            Else
              ' A default that is not a date falls back to 1/1/1900, the same value
              ' fnc_ValorNuloDB uses.
              ValorDev = #1/1/1900#
            End If
          Case OleDb.OleDbType.TinyInt, OleDb.OleDbType.UnsignedTinyInt
            If IsNumeric(ValorDefecto) Then
              ValorDev = CByte(ValorDefecto)
            Else
              ValorDev = CByte(0)
            End If
          ' Text defaults are stored quoted. One leading and one trailing double quote are
          ' stripped, so the default "abc" with its quotes becomes abc.
          Case Else
            ValorDev = ValorDefecto
            If ValorDev.ToString.StartsWith(Chr(34)) Then
              ValorDev = Mid(ValorDev.ToString, 2)
            End If
            If ValorDev.ToString.EndsWith(Chr(34)) Then
              ValorDev = Left(ValorDev.ToString, ValorDev.ToString.Length - 1)
            End If
        End Select
        TablaDev.Add(ValorDev, NombreColumna)
      Next

    Catch ex As Exception
      TablaDev = New Collection
    Finally
      fnc_CierraConexion()
      MantenerConexion = False
    End Try

    Return TablaDev

  End Function

  Private Shared Sub prc_Fin()

  End Sub

  ''' <summary>
  ''' Prints informational messages from the provider.
  ''' </summary>
  Private Shared Sub Conexion_InfoMessage(ByVal sender As Object, ByVal e As System.Data.OleDb.OleDbInfoMessageEventArgs) Handles Conexion.InfoMessage
    Debug.Print(e.Message)
  End Sub

  Private Shared Sub prc_CompruebaEjecucionTimer()
    Static V_CompruebaEjecucionTimer As Integer
    V_CompruebaEjecucionTimer += 1
    ' Waits for a close that the timer tick is running.
    SyncLock BloqueoCierre
    End SyncLock
    ' When the closing flag is still set after the lock, pumps messages until the cached state is
    ' Closed or 3 s have passed. It then sleeps 20 ms and clears the flag.
    If EstoyEnCierreCon Then
      Dim Espera As New Stopwatch
      Espera.Start()
      Do
        Application.DoEvents()
      Loop Until V_EstadoConexion = ConnectionState.Closed Or Espera.ElapsedMilliseconds > 3000
      RutinasControlFormularios.prc_DuermeAplicacion(20)
      EstoyEnCierreCon = False
    End If

  End Sub

  ''' <summary>
  ''' Runs a non-query command, attached to the current transaction if there is one. It returns True
  ''' if no exception was thrown and does not report how many rows were affected.
  ''' </summary>
  Public Shared Function Ejecuta(ByVal Seleccion As String, ByVal Ubicacion As String) As Boolean
    MantenerConexion = True
    If timCierraConexion IsNot Nothing Then
      timCierraConexion.Stop()
      timCierraConexion.Start()
    End If

    Dim Ok As Boolean
    Dim Devolver As Boolean
    Dim Comando As New OleDb.OleDbCommand
    Devolver = True

    prc_CompruebaEjecucionTimer()
    If Not Conexion Is Nothing AndAlso V_EstadoConexion <> ConnectionState.Closed AndAlso Conexion.DataSource.ToUpper = Ubicacion.ToUpper Then
      Devolver = False
    Else
      Ok = fnc_AbreConexionBBDD(Ubicacion)
      If Not Ok Then Return False
    End If

    Try
      Comando = Conexion.CreateCommand
      Comando.CommandText = Seleccion
      If EnTransaccion Then
        Comando.Transaction = ActualTransaccion
      End If

      Comando.ExecuteNonQuery()
      Return True
    Catch ex As Exception
      Return False
    Finally
      Comando.Dispose()
      fnc_CierraConexion()
      MantenerConexion = False
    End Try
  End Function

  ''' <summary>
  ''' Returns the provider's table-schema table keyed on TABLE_NAME. If the open fails or an error
  ''' occurs, it returns a new empty DataTable.
  ''' </summary>
  Public Shared Function fnc_ObtenerListadoTablas(ByVal Ubicacion As String) As DataTable
    MantenerConexion = True
    Dim Ok As Boolean
    Dim Devolver As Boolean = True

    prc_CompruebaEjecucionTimer()
    If Not Conexion Is Nothing AndAlso V_EstadoConexion <> ConnectionState.Closed AndAlso Conexion.DataSource.ToUpper = Ubicacion.ToUpper Then
      Devolver = False
    Else
      Ok = fnc_AbreConexionBBDD(Ubicacion)
      If Not Ok Then Return New DataTable
    End If

    Try

        Dim tb As DataTable = Conexion.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, Nothing)
        tb.PrimaryKey = New DataColumn() {tb.Columns("TABLE_NAME")}

        fnc_ObtenerListadoTablas = tb
        tb.Dispose()
        GC.Collect()

    Catch ex As Exception
      Return New DataTable
    Finally
      fnc_CierraConexion()
      MantenerConexion = False
    End Try
  End Function

End Class
