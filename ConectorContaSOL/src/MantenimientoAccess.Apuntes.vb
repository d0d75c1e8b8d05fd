' Shared data-access routines that work against OleDb connections chosen by a location string:
' deleting rows by field/value pairs or by the rows a SELECT returns, running raw statements,
' inserting or updating a line in F_APU, bracketing work in a transaction, and checking whether a
' matching row exists. Each routine sets MantenerConexion and restarts timCierraConexion, calls
' prc_CompruebaEjecucionTimer, then reuses the connection at Conexion(fnc_NumeroConn(location))
' when it is not closed and its DataSource matches the location ignoring case, and otherwise opens
' one with fnc_AbreConexionBBDD. Every command joins ActualTransaccion while EnTransaccion is set,
' so IniciaTransaccion and FinTransaccion wrap a sequence of these calls on one shared
' transaction. Most routines catch exceptions, print them with Debug.Print and report failure by
' returning False.
Imports C1.Win.C1FlexGrid
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO

Partial Public Class MantenimientoAccess


    ''' <summary>
    ''' Builds a DELETE whose WHERE clause comes from alternating name/value pairs in Campos. For
    ''' example, ("CODCLI", 5, "NOMCLI", "Ana") gives "DELETE FROM T WHERE CODCLI = 5 AND NOMCLI = ?
    ''' ;" with "Ana" bound to the placeholder. It returns True once the statement runs, even if no
    ''' row matched. An odd number of elements makes Campos(x + 1) go out of range inside the Try,
    ''' so the call returns False.
    ''' </summary>
    Public Shared Function BorrarRegistroNuevo(ByVal Tabla As String, ByVal Ubicacion As String, ByVal ParamArray Campos() As Object) As Boolean
        MantenerConexion = True
        If timCierraConexion IsNot Nothing Then
            'Para evitar que se ejecute el evento del timer
            timCierraConexion.Stop()
            ' Stopping and starting again leaves the timer running but restarts its interval from
            ' zero.
            timCierraConexion.Start()
        End If

        Dim CrearConexion As Boolean
        Dim cmOrdenSQL As OleDbCommand
        Dim ConsultaSQL As String = ""
        Dim Campo As String
        Dim Valor As String
        Dim Parametros As New List(Of Object)

        CrearConexion = True
        ' An empty Campos returns here, before the Try, so MantenerConexion keeps the value set
        ' above.
        If Campos.Length = 0 Then Return False
        cmOrdenSQL = New OleDbCommand
        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))
        ' Reuse needs three things: a connection object in the slot, a state other than Closed,
        ' and a DataSource equal to Ubicacion ignoring case. Any other case opens a new
        ' connection.
        If Conexion(fnc_NumeroConn(Ubicacion)) IsNot Nothing AndAlso V_EstadoConexion(fnc_NumeroConn(Ubicacion)) <> ConnectionState.Closed AndAlso Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper Then
            CrearConexion = False
        Else
            ' If opening fails, the call returns before the Try block, so the Finally cleanup
            ' below does not run.
            If fnc_AbreConexionBBDD(Ubicacion) = False Then Return False
        End If

        TextoLOG("BorrarRegistroNuevo " & Tabla)

        Try
            Dim x As Integer

            For x = 0 To Campos.Length - 1 Step 2
                ' Numeric values are written straight into the SQL text using the invariant
                ' culture, so a Double 2.5 becomes "2.5" whatever the regional decimal separator
                ' is. Decimal and Single are not in this list, so they fall through to the
                ' parameter branch.
                If TypeOf Campos(x + 1) Is Integer _
                Or TypeOf Campos(x + 1) Is Long _
                Or TypeOf Campos(x + 1) Is Short _
                Or TypeOf Campos(x + 1) Is UInteger _
                Or TypeOf Campos(x + 1) Is ULong _
                Or TypeOf Campos(x + 1) Is UShort _
                Or TypeOf Campos(x + 1) Is Double Then
                    ConsultaSQL &= Campos(x).ToString & " = " & Convert.ToString(Campos(x + 1), System.Globalization.CultureInfo.InvariantCulture) & " AND "
                ElseIf TypeOf Campos(x + 1) Is System.Enum Then
                    ' Enum values are written as their Integer value.
                    ConsultaSQL &= Campos(x).ToString & " = " & CInt(Campos(x + 1)).ToString & " AND "
                ElseIf TypeOf Campos(x + 1) Is DateTime _
                Or TypeOf Campos(x + 1) Is Date Then
                    ' Date values are written as literals produced by the FormatoSQL extension.
                    ConsultaSQL &= Campos(x).ToString & " = " & CDate(Campos(x + 1)).FormatoSQL(True) & " AND "
                Else
                    ' Strings and any other types are bound as positional "?" parameters using
                    ' their ToString text. OleDb matches parameters by position, so Parametros
                    ' must keep the order of the placeholders. A Nothing value throws here and the
                    ' call returns False.
                    ConsultaSQL &= Campos(x).ToString & " = ? AND "
                    Parametros.Add(Campos(x + 1).ToString)
                End If
            Next

            ' Removes the trailing "AND " (four characters). This leaves a space before the
            ' semicolon, which is harmless.
            ConsultaSQL = "DELETE FROM " & Tabla & " WHERE " & Left(ConsultaSQL, Len(ConsultaSQL) - 4) & ";"

            cmOrdenSQL = Conexion(fnc_NumeroConn(Ubicacion)).CreateCommand
            cmOrdenSQL.CommandText = ConsultaSQL
            For Each Parametro As Object In Parametros
                cmOrdenSQL.Parameters.AddWithValue("?", Parametro)
            Next
            ' On an OleDb connection that has a pending local transaction, a command must carry
            ' that transaction or it cannot execute.
            If EnTransaccion Then cmOrdenSQL.Transaction = ActualTransaccion
            Dim DatosNum As Integer = cmOrdenSQL.ExecuteNonQuery

            Return True

        Catch ex As Exception
            Dim FinBucle As Boolean = True

            Debug.Print("BorrarRegistroNuevo(" & Tabla & ")" & vbCrLf & ex.Message)
            Return False
        Finally
            cmOrdenSQL.Dispose()
            ' Runs on both success and failure, along with clearing MantenerConexion.
            fnc_CierraConexion(False)
            MantenerConexion = False
        End Try

    End Function

    ''' <summary>
    ''' Runs Seleccion as a SELECT, loads the matching rows with their key schema, marks every row
    ''' deleted, and lets the adapter send one key-based DELETE per row through
    ''' fnc_CreaDeleteCommand. Deleting by primary key removes exactly the selected rows, and the
    ''' table name is taken from the SELECT text by fnc_ExtraeNombreTabla.
    ''' </summary>
    Public Shared Function BorrarRegSel(ByVal Seleccion As String, ByVal Ubicacion As String) As Boolean
        MantenerConexion = True
        If timCierraConexion IsNot Nothing Then
            'Para evitar que se ejecute el evento del timer
            timCierraConexion.Stop()
            timCierraConexion.Start()
        End If

        Dim CrearConexion As Boolean
        Dim NombreTabla As String = ""
        Dim DaOrden As OleDbDataAdapter
        Dim DsDatos As DataSet

        CrearConexion = True
        DsDatos = New DataSet
        DaOrden = New OleDbDataAdapter
        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))
        If Conexion(fnc_NumeroConn(Ubicacion)) IsNot Nothing AndAlso V_EstadoConexion(fnc_NumeroConn(Ubicacion)) <> ConnectionState.Closed AndAlso Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper Then
            CrearConexion = False
        Else
            If fnc_AbreConexionBBDD(Ubicacion) = False Then Return False
        End If

        TextoLOG("BorrarRegSel " & Seleccion)

        Try

            NombreTabla = Mantenimiento.fnc_ExtraeNombreTabla(Seleccion)

            DaOrden = New OleDbDataAdapter(Seleccion, Conexion(fnc_NumeroConn(Ubicacion)))
            If EnTransaccion Then DaOrden.SelectCommand.Transaction = ActualTransaccion
            ' FillSchema has to run before Fill so the DataTable receives the source primary key.
            ' Without it, the key check below would always fail.
            DaOrden.FillSchema(DsDatos, SchemaType.Source, NombreTabla)
            DaOrden.MissingSchemaAction = MissingSchemaAction.AddWithKey
            DaOrden.Fill(DsDatos, NombreTabla)
            ' A SELECT that returns no rows deletes nothing and still returns True.
            If DsDatos.Tables.Count > 0 AndAlso DsDatos.Tables(0).Rows.Count > 0 Then
                'Para evitar que se activen todos los triggers del evento borrar
                If DsDatos.Tables(NombreTabla).PrimaryKey.Count = 0 Then
                    ' Without a primary key no DELETE command can be built, so the call stops with
                    ' a message before any row is touched.
                    Mensajes.msgTexto("No se puede ejecutar el procedimiento BorrarRegSel si la tabla no contiene claves principales", 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
                    Return False
                End If

                DaOrden.DeleteCommand = fnc_CreaDeleteCommand(NombreTabla, DsDatos.Tables(NombreTabla), Ubicacion)
                If EnTransaccion Then DaOrden.DeleteCommand.Transaction = ActualTransaccion
                Dim x As Integer
                ' Rows loaded by Fill are Unchanged. Delete marks them Deleted but keeps them in
                ' Rows, so the count and the indexes stay valid throughout the loop.
                For x = 0 To DsDatos.Tables(0).Rows.Count - 1
                    Dim Fila As DataRow = DsDatos.Tables(0).Rows(x)

                    Fila.Delete()
                Next
                ' Update sends the DeleteCommand once for each row marked Deleted, filling the key
                ' parameters from that row.
                DaOrden.Update(DsDatos, NombreTabla)
            End If
            Return True
        Catch ex As Exception
            Dim FinBucle As Boolean = True

            Debug.Print("BorrarRegSel(" & Left(Seleccion, 30) & ")" & vbCrLf & ex.Message)
            Return False
        Finally
            DaOrden.Dispose()
            DsDatos.Dispose()
            fnc_CierraConexion(False)
            MantenerConexion = False
        End Try

    End Function

    Public Shared Function fnc_CreaDeleteCommand(ByVal Tabla As String, ByVal DbTabla As DataTable, ByVal Ubicacion As String) As OleDbCommand
        Dim Contador As Integer
        Dim SqlTexto As String = ""
        Dim ComandoBorrado As OleDbCommand

        For Contador = 0 To DbTabla.PrimaryKey.Count - 1
            SqlTexto &= "([" & DbTabla.PrimaryKey(Contador).ColumnName & "] = @" & DbTabla.PrimaryKey(Contador).ColumnName & ") AND "

        Next Contador
        ComandoBorrado = New OleDbCommand("DELETE FROM " & Tabla & " WHERE " & Left(SqlTexto, SqlTexto.Length - 4) & ";", Conexion(fnc_NumeroConn(Ubicacion)))

        For Contador2 As Integer = 0 To DbTabla.PrimaryKey.Count - 1
            ' Parameters are added in the same key order as the placeholders, because OleDb binds
            ' them by position rather than by name. Setting SourceColumn to the column name lets
            ' DataAdapter.Update fill each parameter from the row being deleted.
            ComandoBorrado.Parameters.Add("@" & DbTabla.PrimaryKey(Contador2).ColumnName, fnc_OleDBType(DbTabla.PrimaryKey(Contador2)), 0, DbTabla.PrimaryKey(Contador2).ColumnName)
        Next

        Return ComandoBorrado
    End Function

    ''' <summary>
    ''' Chooses the OleDb parameter type from the full name of the column's .NET type. For example,
    ''' Decimal maps to Currency. Any type not listed, such as String, Boolean or Guid, is sent as
    ''' LongVarChar.
    ''' </summary>
    Public Shared Function fnc_OleDBType(ByVal columna As DataColumn) As OleDbType

        Select Case columna.DataType.FullName
            Case "System.Int32", "System.Integer"
                Return OleDbType.Integer

            Case "System.Int16"
                Return OleDbType.SmallInt

            Case "System.Int64", "System.Long"
                Return OleDbType.BigInt

            Case "System.Byte"
                Return OleDbType.TinyInt

            Case "System.Decimal"
                Return OleDbType.Currency

            Case "System.Double"
                Return OleDbType.Double

            Case "System.Single"
                Return OleDbType.Single

            Case "System.DateTime"
                Return OleDbType.Date

            Case Else
                Return OleDbType.LongVarChar

        End Select

    End Function

    ''' <summary>
    ''' Executes Seleccion exactly as given with ExecuteNonQuery and no parameters, so the caller
    ''' must supply a complete statement. Returns True if it runs without an exception.
    ''' </summary>
    Public Shared Function Ejecuta(ByVal Seleccion As String, ByVal Ubicacion As String) As Boolean
        MantenerConexion = True
        If timCierraConexion IsNot Nothing Then
            'Para evitar que se ejecute el evento del timer
            timCierraConexion.Stop()
            timCierraConexion.Start()
        End If

        Dim CrearConexion As Boolean
        Dim cmOrdenSQL As OleDbCommand

        CrearConexion = True
        cmOrdenSQL = New OleDbCommand
        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))
        If Conexion(fnc_NumeroConn(Ubicacion)) IsNot Nothing AndAlso V_EstadoConexion(fnc_NumeroConn(Ubicacion)) <> ConnectionState.Closed AndAlso Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper Then
            CrearConexion = False
        Else
            If fnc_AbreConexionBBDD(Ubicacion) = False Then Return False
        End If

        TextoLOG("Ejecuta " & Seleccion)

        Try

            cmOrdenSQL = Conexion(fnc_NumeroConn(Ubicacion)).CreateCommand
            cmOrdenSQL.CommandText = Seleccion
            If EnTransaccion Then cmOrdenSQL.Transaction = ActualTransaccion
            cmOrdenSQL.ExecuteNonQuery()

            Return True
        Catch ex As Exception
            Dim FinBucle As Boolean = True
            Debug.Print("Ejecuta(" & Left(Seleccion, 30) & ")" & vbCrLf & ex.Message)
            ' Inside a Catch, VB also fills the Err object from the caught exception, so
            ' Err.Number and Err.Description describe that same failure.
            If Err.Number <> 0 Then
                ' If a Programando.ini file exists in the application folder, the error is shown
                ' as a message and not logged. Otherwise it is written to the log only when
                ' V_ActivarLOGFichero is set or ActivarLOG.ini exists.
                If File.Exists(Rutinas.appPath(False) & "\Programando.ini") Then
                    Mensajes.msgTexto("Error: " & Err.Description, 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
                ElseIf V_ActivarLOGFichero OrElse File.Exists(Rutinas.appPath(False) & "\ActivarLOG.ini") Then
                    TextoLOG("Error:" & Err.Description)
                End If
            End If
            Return False
        Finally
            cmOrdenSQL.Dispose()
            fnc_CierraConexion(False)
            MantenerConexion = False
        End Try

    End Function

    ''' <summary>
    ''' Writes one line to F_APU from Registro, a Collection keyed by column name. Crear always adds
    ''' a new row. Modificar updates the row matching DIAAPU, FECAPU, ASIAPU and ORDAPU, or inserts
    ''' it if that row is not found. The INSERT and UPDATE commands come from an OleDbCommandBuilder
    ''' based on the SELECT. Errors go to PeASac, which prints them and resumes at the next
    ''' statement, so later steps still run after a failure.
    ''' </summary>
    Public Shared Function EscribirApunte(ByVal Registro As Collection, ByVal Accion As VariablesGenerales.eAcciones, ByVal Ubic As String, Optional ByVal Orden As Long = 0) As Boolean
        MantenerConexion = True
        If timCierraConexion IsNot Nothing Then
            'Para evitar que se ejecute el evento del timer
            timCierraConexion.Stop()
            timCierraConexion.Start()
        End If

        Dim Dat_Mod As OleDbDataAdapter = Nothing
        Dim Builder As OleDbCommandBuilder = Nothing
        Dim Tabla As DataTable = Nothing
        Dim FilaApunte As DataRow = Nothing
        Dim Nuevo As Boolean = True
        Dim SQL As String
        Dim Abrir As Boolean = True

        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubic))
        If Conexion(fnc_NumeroConn(Ubic)) IsNot Nothing AndAlso V_EstadoConexion(fnc_NumeroConn(Ubic)) <> ConnectionState.Closed AndAlso Conexion(fnc_NumeroConn(Ubic)).DataSource.ToUpper = Ubic.ToUpper Then
            Abrir = False
        Else
            If fnc_AbreConexionBBDD(Ubic) = False Then Return False
        End If
        On Error GoTo PeASac
        ' Collection items cannot be reassigned, so a DBNull in DEPAPU or SUBAPU is replaced by
        ' removing the item and adding 0 under the same key.
        If IsDBNull(Registro("DEPAPU")) Then
            Registro.Remove("DEPAPU")
            Registro.Add(0, "DEPAPU")
        End If
        If IsDBNull(Registro("SUBAPU")) Then
            Registro.Remove("SUBAPU")
            Registro.Add(0, "SUBAPU")
        End If

        Tabla = New DataTable
        Select Case Accion
            Case VariablesGenerales.eAcciones.Crear

                ' Loads every existing line of the same entry (same DIAAPU, FECAPU and ASIAPU) in
                ' ORDAPU order, so the last row holds the highest order number.
                SQL = "SELECT * FROM F_APU WHERE DIAAPU=" & Registro("DIAAPU") & " AND FECAPU = " & CDate(Registro("FECAPU")).FormatoSQL(True) & " AND ASIAPU = " & Registro("ASIAPU") & " ORDER BY ORDAPU;"

                Dat_Mod = New OleDbDataAdapter(SQL, Conexion(fnc_NumeroConn(Ubic)))
                If EnTransaccion Then Dat_Mod.SelectCommand.Transaction = ActualTransaccion
                Builder = New OleDbCommandBuilder(Dat_Mod)
                ' Bracket quoting makes the generated INSERT and UPDATE work with column names
                ' that are reserved words or contain spaces.
                Builder.QuotePrefix = "["
                Builder.QuoteSuffix = "]"

                Dat_Mod.Fill(Tabla)

                ' When Orden is 0, ORDAPU is numbered automatically: existing orders 1, 2, 3 give
                ' 4, and an empty entry gives 1. A non-zero Orden only skips this step; the ORDAPU
                ' already in Registro is kept, and the value of Orden itself is never written.
                If Orden = 0 Then
                    If Tabla.Rows.Count > 0 Then
                        ' If Registro has no ORDAPU, Remove raises an error. The handler resumes
                        ' at the next line, so the Add still takes place.
                        Registro.Remove("ORDAPU")
                        Registro.Add(Tabla.Rows(Tabla.Rows.Count - 1).Item("ORDAPU") + 1, "ORDAPU")
                    Else
                        If Registro.Contains("ORDAPU") Then Registro.Remove("ORDAPU")
                        Registro.Add(1, "ORDAPU")
                    End If
                End If
                FilaApunte = Tabla.NewRow()

            Case VariablesGenerales.eAcciones.Modificar

                SQL = "SELECT * FROM F_APU WHERE DIAAPU=" & Registro("DIAAPU") & " AND FECAPU = " & CDate(Registro("FECAPU")).FormatoSQL(True) & " AND ASIAPU = " & Registro("ASIAPU") & " AND ORDAPU = " & Registro("ORDAPU") & " ORDER BY ORDAPU;"

                Dat_Mod = New OleDbDataAdapter(SQL, Conexion(fnc_NumeroConn(Ubic)))
                If EnTransaccion Then Dat_Mod.SelectCommand.Transaction = ActualTransaccion
                Builder = New OleDbCommandBuilder(Dat_Mod)
                Builder.QuotePrefix = "["
                Builder.QuoteSuffix = "]"

                Dat_Mod.Fill(Tabla)

                ' When no row matches, the same code path falls through to an insert.
                If Tabla.Rows.Count > 0 Then
                    FilaApunte = Tabla.Rows(0)
                    Nuevo = False
                Else
                    FilaApunte = Tabla.NewRow()
                End If
        End Select

        ' Every column of F_APU is filled. Columns present in Registro take its value, and the
        ' others get fnc_ValorNuloDB for their type name, so an updated row has its missing
        ' columns reset as well.
        For NumColup As Integer = 0 To Tabla.Columns.Count - 1

            If Registro.Contains(Tabla.Columns.Item(NumColup).ColumnName) Then
                FilaApunte(Tabla.Columns.Item(NumColup).ColumnName) = Registro(Tabla.Columns.Item(NumColup).ColumnName)
            Else
                FilaApunte(Tabla.Columns.Item(NumColup).ColumnName) = fnc_ValorNuloDB(Tabla.Columns.Item(NumColup).DataType.ToString)
            End If
        Next

        ' Only a new row is added to the table. Assigning values to a loaded row already marks it
        ' Modified, so Update issues an UPDATE for it.
        If Nuevo Then Tabla.Rows.Add(FilaApunte)

        Dat_Mod.Update(Tabla)
        EscribirApunte = True
        fnc_CierraConexion(False)
        MantenerConexion = False
        Tabla.Dispose()
        Builder.Dispose()
        Dat_Mod.Dispose()
        Exit Function

PeASac:
        Debug.Print(Err.Description)
        Resume Next

    End Function

    ''' <summary>
    ''' Starts a ReadCommitted transaction on the connection for Ubicacion. Any transaction that is
    ''' already active is rolled back (rollback errors are ignored) and discarded first, so
    ''' transactions never nest. The return value is EnTransaccion, read after ActualTransaccion has
    ''' been assigned.
    ''' </summary>
    Public Shared Function IniciaTransaccion(ByVal Ubicacion) As Boolean
        MantenerConexion = True
        If EnTransaccion Then
            Try
                ActualTransaccion.Rollback()
            Catch ex As Exception

            End Try
            ActualTransaccion.Dispose()
            ActualTransaccion = Nothing
        End If
        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))
        ' Unlike the other routines, this one requires the connection to be Open, not just not
        ' Closed, and reopens it when its DataSource points to another location.
        If Not (Conexion(fnc_NumeroConn(Ubicacion)) IsNot Nothing AndAlso V_EstadoConexion(fnc_NumeroConn(Ubicacion)) = ConnectionState.Open) OrElse Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper <> Ubicacion.ToUpper Then
            If fnc_AbreConexionBBDD(Ubicacion) = False Then
                MantenerConexion = True
                Return False
            End If
        End If

        ActualTransaccion = Conexion(fnc_NumeroConn(Ubicacion)).BeginTransaction(IsolationLevel.ReadCommitted)
        Return EnTransaccion
    End Function
    ''' <summary>
    ''' Commits when ConfirmaTransaccion is True and rolls back otherwise, then clears
    ''' ActualTransaccion. Because of On Error Resume Next, the result is True only if no error was
    ''' raised, so calling this with no active transaction returns False. Passing CierraConexion
    ''' False skips the fnc_CierraConexion call at the end.
    ''' </summary>
    Public Shared Function FinTransaccion(ByVal ConfirmaTransaccion As Boolean, Optional ByVal CierraConexion As Boolean = True) As Boolean
        On Error Resume Next
        If ConfirmaTransaccion Then ActualTransaccion.Commit() Else ActualTransaccion.Rollback()
        ActualTransaccion = Nothing
        FinTransaccion = Err.Number = 0
        If CierraConexion Then fnc_CierraConexion(False)
        MantenerConexion = False
    End Function

    ''' <summary>
    ''' Returns True when Tabla has at least one row matching up to six field/value pairs. The first
    ''' pair is always used. Each later pair is included only when its name is non-empty, and the
    ''' pairs must be filled in order from the first.
    ''' </summary>
    Public Shared Function ExisteCodigo(ByVal Tabla As String,
                                        ByVal Ubicacion As String,
                                        ByVal NomCampo As String, ByRef ValCampo As Object,
                                        ByVal NomCampo2 As String, ByRef ValCampo2 As Object,
                                        ByVal NomCampo3 As String, ByRef ValCampo3 As Object,
                                        ByVal NomCampo4 As String, ByRef ValCampo4 As Object,
                                        ByVal NomCampo5 As String, ByRef ValCampo5 As Object,
                                        ByVal NomCampo6 As String, ByRef ValCampo6 As Object) As Boolean

        Dim VarCampos(0) As String
        Dim VarValores(0) As Object
        Dim Contador As Integer
        Dim SQL As String
        Dim cmOrdenSQL As OleDbCommand
        Dim Parametros As New List(Of Object)

        VarCampos(0) = NomCampo
        VarValores(0) = ValCampo

        If NomCampo2 <> "" Then
            ReDim Preserve VarCampos(1)
            ReDim Preserve VarValores(1)
            VarCampos(1) = NomCampo2
            VarValores(1) = ValCampo2
        End If
        If NomCampo3 <> "" Then
            ReDim Preserve VarCampos(2)
            ReDim Preserve VarValores(2)
            VarCampos(2) = NomCampo3
            VarValores(2) = ValCampo3
        End If
        If NomCampo4 <> "" Then
            ReDim Preserve VarCampos(3)
            ReDim Preserve VarValores(3)
            VarCampos(3) = NomCampo4
            VarValores(3) = ValCampo4
        End If
        If NomCampo5 <> "" Then
            ReDim Preserve VarCampos(4)
            ReDim Preserve VarValores(4)
            VarCampos(4) = NomCampo5
            VarValores(4) = ValCampo5
        End If
        If NomCampo6 <> "" Then
            ReDim Preserve VarCampos(5)
            ReDim Preserve VarValores(5)
            VarCampos(5) = NomCampo6
            VarValores(5) = ValCampo6
        End If

        MantenerConexion = True
        If timCierraConexion IsNot Nothing Then
            'Para evitar que se ejecute el evento del timer
            timCierraConexion.Stop()
            timCierraConexion.Start()
        End If
        Dim CrearConexion As Boolean = True

        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))
        If Conexion(fnc_NumeroConn(Ubicacion)) IsNot Nothing AndAlso V_EstadoConexion(fnc_NumeroConn(Ubicacion)) <> ConnectionState.Closed AndAlso Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper Then
            CrearConexion = False
        Else
            If fnc_AbreConexionBBDD(Ubicacion) = False Then Return False
        End If


        'Creo el objeto Command
        SQL = "SELECT * FROM  " & Tabla & "   WHERE  "
        ' Uses the same value rules as BorrarRegistroNuevo. For example, CODCLI = 12 and NOMCLI =
        ' "Ana" produce "... WHERE   CODCLI = 12 AND NOMCLI = ?" with "Ana" bound. The Left call
        ' then removes the final " AND".
        For Contador = 0 To VarCampos.Length - 1
            SQL &= " " & VarCampos(Contador) & " = "
            If TypeOf VarValores(Contador) Is Integer _
            Or TypeOf VarValores(Contador) Is Long _
            Or TypeOf VarValores(Contador) Is Short _
            Or TypeOf VarValores(Contador) Is UInteger _
            Or TypeOf VarValores(Contador) Is ULong _
            Or TypeOf VarValores(Contador) Is UShort _
            Or TypeOf VarValores(Contador) Is Double Then
                SQL &= Convert.ToString(VarValores(Contador), System.Globalization.CultureInfo.InvariantCulture)
            ElseIf TypeOf VarValores(Contador) Is System.Enum Then
                SQL &= CInt(VarValores(Contador)).ToString
                'En muchas tables se utilizaba el tipo CDate (que si coincide con el tipo SQL Date), en otras el Single y por ultimo DateTime
            ElseIf TypeOf VarValores(Contador) Is DateTime _
            Or TypeOf VarValores(Contador) Is Date Then
                SQL &= CDate(VarValores(Contador)).FormatoSQL(True)
            Else
                SQL &= "?"
                Parametros.Add(VarValores(Contador).ToString)
            End If
            SQL &= " AND"
        Next
        SQL = Left(SQL, SQL.Length - 4)

        ' The command is built before the Try block, so an exception while building it reaches the
        ' caller and skips the Finally cleanup.
        cmOrdenSQL = New OleDbCommand(SQL, Conexion(fnc_NumeroConn(Ubicacion)))
        If EnTransaccion Then cmOrdenSQL.Transaction = ActualTransaccion
        For Each Parametro As Object In Parametros
            cmOrdenSQL.Parameters.AddWithValue("?", Parametro)
        Next

        ExisteCodigo = False

        TextoLOG("ExisteCodigo " & Tabla)

        Dim Registro As OleDbDataReader = Nothing
        Try

            Registro = cmOrdenSQL.ExecuteReader()
            ' Every row is read, and finding at least one sets the result to True.
            Do While Registro.Read
                ExisteCodigo = True
            Loop
        Catch ex As Exception
            Dim FinBucle As Boolean = True

            Debug.Print("ExisteCodigo(" & Tabla & ")" & vbCrLf & ex.Message)
            ExisteCodigo = False
            ' Exit Function inside a Catch still runs the Finally block, so the reader and
            ' connection are released on failure as well.
            Exit Function
        Finally
            If Registro IsNot Nothing Then Registro.Close()
            cmOrdenSQL.Dispose()
            fnc_CierraConexion(False)
            MantenerConexion = False
        End Try

    End Function


End Class
