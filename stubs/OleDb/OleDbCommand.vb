' Stand-in for the Access engine behind System.Data.OleDb (see OleDbConnection.vb): a command
' translates the Access SQL that the program sends into SQLite's and runs it there.
Imports System.Text
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' Runs the command on the SQLite connection its OleDbConnection holds, after rewriting the
    ''' Access SQL with Traducir and binding each parameter's Value by position, where System.Data's
    ''' OleDbCommand would hand the text and parameters to the OLE DB provider.
    ''' </summary>
    Public NotInheritable Class OleDbCommand
        Inherits Common.DbCommand

        Private Conexion As OleDbConnection
        Private Transaccion As OleDbTransaction
        Private ReadOnly Parametros As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal Sql As String, ByVal Conexion As OleDbConnection)
            CommandText = Sql
            Me.Conexion = Conexion
        End Sub

        Public Overrides Property CommandText As String = ""
        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource = UpdateRowSource.Both

        Public Shadows Property Connection As OleDbConnection
            Get
                Return Conexion
            End Get
            Set(ByVal value As OleDbConnection)
                Conexion = value
            End Set
        End Property

        Protected Overrides Property DbConnection As Common.DbConnection
            Get
                Return Conexion
            End Get
            Set(ByVal value As Common.DbConnection)
                Conexion = CType(value, OleDbConnection)
            End Set
        End Property

        Public Shadows Property Transaction As OleDbTransaction
            Get
                Return Transaccion
            End Get
            Set(ByVal value As OleDbTransaction)
                Transaccion = value
            End Set
        End Property

        Protected Overrides Property DbTransaction As Common.DbTransaction
            Get
                Return Transaccion
            End Get
            Set(ByVal value As Common.DbTransaction)
                Transaccion = CType(value, OleDbTransaction)
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return Parametros
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As Common.DbParameterCollection
            Get
                Return Parametros
            End Get
        End Property

        Protected Overrides Function CreateDbParameter() As Common.DbParameter
            Return New OleDbParameter
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(ByVal behavior As CommandBehavior) As OleDbDataReader
            Return New OleDbDataReader(ComandoSQLite().ExecuteReader(behavior))
        End Function

        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As Common.DbDataReader
            Return ExecuteReader(behavior)
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Using Comando = ComandoSQLite()
                Return Comando.ExecuteNonQuery()
            End Using
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using Comando = ComandoSQLite()
                Return Comando.ExecuteScalar()
            End Using
        End Function

        ''' <summary>
        ''' Does nothing here, unlike System.Data's OleDbCommand, which prepares the statement on
        ''' the provider.
        ''' </summary>
        Public Overrides Sub Prepare()
        End Sub

        ''' <summary>
        ''' Does nothing here, so a running command is never stopped, unlike System.Data's
        ''' OleDbCommand, which asks the provider to cancel it.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

        ''' <summary>
        ''' The SQLite command for this one: the text translated and the parameters bound as Access
        ''' binds them, by position. Each "?" takes the next parameter; each "@name" takes the next
        ''' one the first time it appears and the same one when it appears again.
        ''' </summary>
        Private Function ComandoSQLite() As SqliteCommand
            If Conexion Is Nothing OrElse Conexion.State <> ConnectionState.Open Then Throw New InvalidOperationException("La conexión no está abierta.")
            Dim Nombres As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            Dim Posiciones As Integer = 0
            Dim Comando As New SqliteCommand(Traducir(CommandText, Nombres, Posiciones), Conexion.Motor)
            If Transaccion IsNot Nothing Then Comando.Transaction = Transaccion.Motor
            ' Parameters beyond the number of placeholders found are not bound. For "A = ? AND B =
            ' @x OR C = @x", Posiciones ends at 2, so Parametros(0) binds @p1, Parametros(1) binds
            ' @p2, and any third parameter is dropped.
            For Posicion As Integer = 1 To Math.Min(Posiciones, Parametros.Count)
                Dim Valor = Parametros(Posicion - 1).Value
                Comando.Parameters.Add(New SqliteParameter("@p" & Posicion, If(Valor, DBNull.Value)))
            Next
            Return Comando
        End Function

        ''' <summary>
        ''' Access SQL into SQLite's: "UPDATE (SELECT * FROM T) AS N SET" updates T, #MM/dd/yyyy#
        ''' dates become the text SQLite keeps ('yyyy-MM-dd HH:mm:ss') and parameters become @pN.
        ''' Quoted text and [names] pass as they are.
        ''' </summary>
        Friend Shared Function Traducir(ByVal Sql As String, ByVal Nombres As Dictionary(Of String, Integer), ByRef Posiciones As Integer) As String
            Sql = RegularExpressions.Regex.Replace(Sql, "^\s*UPDATE\s*\(\s*SELECT\s+\*\s+FROM\s+([^\s)]+)\s*\)\s*AS\s+\w+\s+SET\b", "UPDATE $1 SET", RegularExpressions.RegexOptions.IgnoreCase)
            Dim Salida As New StringBuilder
            Dim I As Integer = 0
            While I < Sql.Length
                Dim C = Sql(I)
                Dim Fin As Integer
                Select Case C
                    Case "'"c, "["c
                        Fin = Sql.IndexOf(If(C = "["c, "]"c, "'"c), I + 1)
                        While C = "'"c AndAlso Fin >= 0 AndAlso Fin + 1 < Sql.Length AndAlso Sql(Fin + 1) = "'"c
                            Fin = Sql.IndexOf("'"c, Fin + 2)
                        End While
                        If Fin < 0 Then Fin = Sql.Length - 1
                        Salida.Append(Sql, I, Fin - I + 1)
                        I = Fin + 1
                    Case "#"c
                        Fin = Sql.IndexOf("#"c, I + 1)
                        Dim Fecha As Date = Date.ParseExact(Sql.Substring(I + 1, Fin - I - 1), {"M/d/yyyy", "M/d/yyyy H:mm:ss", "M/d/yyyy H:mm"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None)
                        Salida.Append("'").Append(Fecha.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)).Append("'")
                        I = Fin + 1
                    Case "?"c
                        Posiciones += 1
                        Salida.Append("@p").Append(Posiciones)
                        I += 1
                    Case "@"c
                        Fin = I + 1
                        While Fin < Sql.Length AndAlso (Char.IsLetterOrDigit(Sql(Fin)) OrElse Sql(Fin) = "_"c OrElse Sql(Fin) = "-"c)
                            Fin += 1
                        End While
                        Dim Nombre = Sql.Substring(I, Fin - I)
                        If Not Nombres.ContainsKey(Nombre) Then
                            Posiciones += 1
                            Nombres(Nombre) = Posiciones
                        End If
                        Salida.Append("@p").Append(Nombres(Nombre))
                        I = Fin
                    Case Else
                        Salida.Append(C)
                        I += 1
                End Select
            End While
            Return Salida.ToString
        End Function

    End Class

End Namespace
