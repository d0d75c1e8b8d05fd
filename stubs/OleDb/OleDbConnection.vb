' Stand-in for the Access engine behind System.Data.OleDb, which Mono lacks: compiled into
' ConectorContaSOL in place of System.Data's OleDb classes, it hands the SQL to SQLite through
' Mono.Data.Sqlite. The .accdb file named by "Data Source" is the SQLite database file.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' Opens the file named by "Data Source" as a SQLite database and runs commands, transactions
    ''' and schema queries on that SqliteConnection, where System.Data's OleDbConnection would load
    ''' the OLE DB provider that the connection string names.
    ''' </summary>
    Public NotInheritable Class OleDbConnection
        Inherits Common.DbConnection

        Private Texto As String = ""
        Private Fichero As String = ""
        Private Estado As ConnectionState = ConnectionState.Closed
        Friend ReadOnly Motor As New SqliteConnection

        ''' <summary>Access's engine has no informational messages to give; this is never raised.</summary>
        Public Event InfoMessage As OleDbInfoMessageEventHandler

        Public Sub New(ByVal CadenaConexion As String)
            ConnectionString = CadenaConexion
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return Texto
            End Get
            Set(ByVal value As String)
                Texto = value
                Dim Partes As New Common.DbConnectionStringBuilder With {.ConnectionString = value}
                Fichero = If(Partes.ContainsKey("Data Source"), CStr(Partes("Data Source")), "")
            End Set
        End Property

        ''' <summary>The file as the connection string gave it.</summary>
        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Fichero
            End Get
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Motor.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return Estado
            End Get
        End Property

        ''' <summary>Opens the file itself: SQLite does not see MONO_IOMAP, so "\" becomes "/".</summary>
        Public Overrides Sub Open()
            SyncLock Motor
                ' A missing file gives FileNotFoundException here, where System.Data's
                ' OleDbConnection raises an OleDbException from the provider.
                If Not IO.File.Exists(Fichero) Then Throw New IO.FileNotFoundException("No se encuentra el archivo", Fichero)
                Motor.ConnectionString = "Data Source=" & Fichero.Replace("\", "/")
                Motor.Open()
                Estado = ConnectionState.Open
            End SyncLock
            OnStateChange(New StateChangeEventArgs(ConnectionState.Closed, ConnectionState.Open))
        End Sub

        ''' <summary>May come from a timer thread while the program waits: the lock keeps it whole.</summary>
        Public Overrides Sub Close()
            SyncLock Motor
                If Estado = ConnectionState.Closed Then Return
                Motor.Close()
                Estado = ConnectionState.Closed
            End SyncLock
            OnStateChange(New StateChangeEventArgs(ConnectionState.Open, ConnectionState.Closed))
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                Close()
                Motor.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            Throw New NotSupportedException()
        End Sub

        Public Shadows Function BeginTransaction(ByVal isolationLevel As IsolationLevel) As OleDbTransaction
            Return New OleDbTransaction(Me, Motor.BeginTransaction(isolationLevel))
        End Function

        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As Common.DbTransaction
            Return BeginTransaction(isolationLevel)
        End Function

        Protected Overrides Function CreateDbCommand() As Common.DbCommand
            Return New OleDbCommand("", Me)
        End Function

        ''' <summary>
        ''' Tables (TABLE_NAME, TABLE_TYPE), Columns (TABLE_NAME, COLUMN_NAME, ORDINAL_POSITION,
        ''' COLUMN_DEFAULT, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH, DESCRIPTION) and Primary_Keys
        ''' (TABLE_NAME, COLUMN_NAME, ORDINAL), read from SQLite's catalogue. Restrictions are
        ''' catalog, schema, table and, for Tables, the type.
        ''' </summary>
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            Dim Restriccion = Function(I As Integer) If(restrictions IsNot Nothing AndAlso restrictions.Length > I, restrictions(I), Nothing)
            Dim Resultado As New DataTable
            Dim Tablas As New List(Of String)
            ' Only tables whose names do not start with "sqlite" are listed, so no views or system
            ' tables appear, unlike the catalogue Access gives.
            Using Lista As New SqliteCommand("SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite%' ORDER BY name", Motor)
                Using Lector = Lista.ExecuteReader()
                    While Lector.Read()
                        If Restriccion(2) Is Nothing OrElse String.Equals(Lector.GetString(0), CStr(Restriccion(2)), StringComparison.OrdinalIgnoreCase) Then Tablas.Add(Lector.GetString(0))
                    End While
                End Using
            End Using
            If schema = OleDbSchemaGuid.Tables Then
                Resultado.Columns.Add("TABLE_NAME", GetType(String))
                Resultado.Columns.Add("TABLE_TYPE", GetType(String))
                If Restriccion(3) Is Nothing OrElse CStr(Restriccion(3)) = "TABLE" Then
                    For Each Tabla In Tablas
                        Resultado.Rows.Add(Tabla, "TABLE")
                    Next
                End If
                Return Resultado
            End If
            Resultado.Columns.Add("TABLE_NAME", GetType(String))
            Resultado.Columns.Add("COLUMN_NAME", GetType(String))
            If schema = OleDbSchemaGuid.Primary_Keys Then
                Resultado.Columns.Add("ORDINAL", GetType(Long))
            ElseIf schema = OleDbSchemaGuid.Columns Then
                Resultado.Columns.Add("ORDINAL_POSITION", GetType(Long))
                Resultado.Columns.Add("COLUMN_DEFAULT", GetType(String))
                Resultado.Columns.Add("DATA_TYPE", GetType(Integer))
                Resultado.Columns.Add("CHARACTER_MAXIMUM_LENGTH", GetType(Long))
                Resultado.Columns.Add("DESCRIPTION", GetType(String))
            Else
                ' Only Tables, Columns and Primary_Keys are answered, and any other schema throws,
                ' where System.Data's OleDbConnection asks the provider for it.
                Throw New NotSupportedException("GetOleDbSchemaTable " & schema.ToString)
            End If
            For Each Tabla In Tablas
                Using Columnas As New SqliteCommand("PRAGMA table_info([" & Tabla & "])", Motor)
                    Using Lector = Columnas.ExecuteReader()
                        While Lector.Read()
                            ' table_info: cid, name, type, notnull, dflt_value, pk (position in the key, 0 when none)
                            Dim Nombre = CStr(Lector("name")), Tipo = CStr(Lector("type")).ToUpper, PosicionClave = CLng(Lector("pk"))
                            If Restriccion(3) IsNot Nothing AndAlso Not String.Equals(Nombre, CStr(Restriccion(3)), StringComparison.OrdinalIgnoreCase) Then Continue While
                            If schema = OleDbSchemaGuid.Primary_Keys Then
                                If PosicionClave > 0 Then Resultado.Rows.Add(Tabla, Nombre, PosicionClave)
                            Else
                                Dim Longitud As Object = DBNull.Value
                                If Tipo.StartsWith("VARCHAR(") Then Longitud = CLng(Tipo.Substring(8).TrimEnd(")"c))
                                ' DESCRIPTION is always null here, and CHARACTER_MAXIMUM_LENGTH
                                ' comes only from a VARCHAR(n) declaration: VARCHAR(50) gives 50,
                                ' and other types give null.
                                Resultado.Rows.Add(Tabla, Nombre, CLng(Lector("cid")) + 1, Lector("dflt_value"), TipoOleDb(Tipo), Longitud, DBNull.Value)
                            End If
                        End While
                    End Using
                End Using
            Next
            Return Resultado
        End Function

        ''' <summary>The OleDbType of a column declared as the company schema declares it.</summary>
        Private Shared Function TipoOleDb(ByVal Tipo As String) As OleDbType
            If Tipo.StartsWith("VARCHAR") Then Return OleDbType.VarWChar
            Select Case Tipo
                Case "INT" : Return OleDbType.Integer
                Case "SMALLINT" : Return OleDbType.SmallInt
                Case "TINYINT" : Return OleDbType.UnsignedTinyInt
                Case "INTEGER" : Return OleDbType.BigInt
                Case "DOUBLE" : Return OleDbType.Double
                Case "DATETIME" : Return OleDbType.Date
                Case "BIT" : Return OleDbType.Boolean
                Case "CURRENCY" : Return OleDbType.Currency
                Case "BLOB" : Return OleDbType.Binary
                Case Else : Return If(Tipo.StartsWith("DECIMAL"), OleDbType.Numeric, OleDbType.LongVarWChar)
            End Select
        End Function

    End Class

    ''' <summary>The schema sets GetOleDbSchemaTable can give.</summary>
    Public NotInheritable Class OleDbSchemaGuid
        ''' <summary>
        ''' These are new values on each run, unlike System.Data's fixed GUIDs, so a schema only
        ''' matches when a caller passes these fields and not a stored Guid.
        ''' </summary>
        Public Shared ReadOnly Tables As Guid = Guid.NewGuid()
        Public Shared ReadOnly Columns As Guid = Guid.NewGuid()
        Public Shared ReadOnly Primary_Keys As Guid = Guid.NewGuid()
    End Class

    Public NotInheritable Class OleDbTransaction
        Inherits Common.DbTransaction

        Private ReadOnly Conexion As OleDbConnection
        Friend ReadOnly Motor As SqliteTransaction

        Friend Sub New(ByVal Propietaria As OleDbConnection, ByVal Transaccion As SqliteTransaction)
            Conexion = Propietaria
            Motor = Transaccion
        End Sub

        Public Shadows ReadOnly Property Connection As OleDbConnection
            Get
                Return Conexion
            End Get
        End Property

        Protected Overrides ReadOnly Property DbConnection As Common.DbConnection
            Get
                Return Conexion
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return Motor.IsolationLevel
            End Get
        End Property

        Public Overrides Sub Commit()
            Motor.Commit()
        End Sub

        Public Overrides Sub Rollback()
            Motor.Rollback()
        End Sub

    End Class

End Namespace
