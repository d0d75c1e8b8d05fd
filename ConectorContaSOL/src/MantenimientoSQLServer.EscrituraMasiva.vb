' Inserts batches of records, given as collections keyed by column name, into a SQL Server table.
' One routine can run an optional delete first and then bulk-copies the new rows. The other builds
' key-based UPDATE, INSERT and SELECT statements and hands them, about 100 records at a time, to
' fnc_EscribeRegistros. Both reuse the shared connection when it is already open on the requested
' database, join the current transaction when EnTransaccion is set, and close the connection with
' fnc_CierraConexion(False) at the end, with MantenerConexion held True in between.
Imports System.Data.SqlClient
Imports System.IO

Partial Public Class MantenimientoSQLServer

    ''' <summary>
    ''' Shared by every caller: the InvalidOperationException filter below only catches while this
    ''' is False, and the flag is handed to fnc_Reintento together with the repeated call.
    ''' </summary>
    Private Shared ReintentandoSobreescritura As Boolean

    Public Shared Function EscribirRegistrosNuevos(ByVal Delete As String, ByVal Tabla As String, ByVal Registro As Collection, ByVal Ubicacion As String, ByVal EtiquetaInformativa As String, ByVal InsertarTextoLblFIC As Mantenimiento.Set_lblFICTextCallback) As Boolean
        Dim Adaptador As SqlDataAdapter
        Dim Registros As DataSet
        Dim Registrado As DataRow
        Dim Contador As Integer
        Dim AbrirConexion As Boolean
        Dim Comm As SqlCommand
        Dim SQL As String

        ' Raised for the whole write and lowered only after fnc_CierraConexion at the end.
        MantenerConexion = True

        ' Errors do not throw from here on; each step checks or clears Err.Number itself, so a
        ' failed step is skipped and the code goes on.
        On Error Resume Next

        Contador = 0
        AbrirConexion = True

        Registros = New DataSet
        Comm = New SqlCommand

        ' The open connection is reused only if it is not closed and is on the same database,
        ' compared without regard to case; otherwise fnc_AbreConexionBBDD opens it.
        If Not Conexion Is Nothing Then
            If V_EstadoConexion <> ConnectionState.Closed Then
                If Conexion.Database.ToUpper = Ubicacion.ToUpper Then
                    AbrirConexion = False
                End If
            End If
        End If

        If AbrirConexion Then
            If Not fnc_AbreConexionBBDD(Ubicacion, 1) Then
                Return False
            End If
        End If
        Comm.Connection = Conexion
        ' The delete, the schema read and the bulk copy below all run inside the current
        ' transaction when there is one.
        If EnTransaccion Then
            Comm.Transaction = ActualTransaccion
        End If
        ' An empty Delete skips the delete. If the delete fails, nothing is inserted and the
        ' function returns its default False.
        If Delete <> "" Then
            Err.Number = 0
            Comm.CommandText = Mantenimiento.fnc_NormalizarSQL(Delete)
            Comm.ExecuteNonQuery()
        End If

        If Err.Number = 0 Then
            ' The condition 0=NULL is never true, so Fill returns no rows, only the table's
            ' columns.
            SQL = "SELECT * FROM " & Tabla & " WHERE 0=NULL;"
            Err.Number = 0
            Comm.CommandText = SQL
            Adaptador = New SqlDataAdapter(Comm)
            Adaptador.Fill(Registros, Tabla)
            If Err.Number = 0 Then

                Dim nTotal As Integer = Registro.Count
                Dim Progresivo As Integer = 1

                For Each Fila As Collection In Registro

                    ' The progress text is the label plus a 1-based position, so the third of ten
                    ' rows shows "label (3/10)".
                    If Not InsertarTextoLblFIC Is Nothing Then InsertarTextoLblFIC(String.Format("{0} ({1}/{2})", EtiquetaInformativa, Progresivo, nTotal))

                    Registrado = Registros.Tables(0).NewRow
                    Err.Clear()
                    ' Contador counts the table columns that this record lacks or whose value
                    ' could not be assigned. Those columns stay at the new row's defaults.
                    Contador = 0
                    For Each Columna In Registros.Tables(0).Columns
                        If Fila.Contains(Columna.ColumnName) Then
                            Err.Number = 0
                            ' For time columns, only the time of day is kept, on 1 January 1900. A
                            ' value already in year 1900 is copied as it stands. A value that
                            ' CDate cannot read raises an error, which is counted below.
                            If fnc_EsTipoHora(Columna.columnName) Then
                                If Year(CDate(Fila.Item(Columna.ColumnName))) <> 1900 Then
                                    Registrado.Item(Columna.ColumnName) = New Date(1900, 1, 1, Hour(CDate(Fila.Item(Columna.ColumnName))), Minute(CDate(Fila.Item(Columna.ColumnName))), Second(CDate(Fila.Item(Columna.ColumnName))))
                                Else
                                    Registrado.Item(Columna.ColumnName) = Fila.Item(Columna.ColumnName)
                                End If
                            Else
                                Registrado.Item(Columna.ColumnName) = Fila.Item(Columna.ColumnName)
                            End If
                            If Err.Number <> 0 Then Contador = Contador + 1
                        Else
                            Contador = Contador + 1
                        End If
                    Next
                    Registros.Tables(0).Rows.Add(Registrado)
                    ' The counts agree when every record key names a column. For example, with 5
                    ' columns and 4 matching keys, Contador is 1 and 1+4=5, so no warning is
                    ' shown. With one of the 4 keys unknown, Contador is 2 and 2+4=6, so the
                    ' warning is shown. A record that fills every column gives Contador 0 and is
                    ' never reported.
                    If Not (Registros.Tables(0).Columns.Count = Contador + Fila.Count) And Contador <> 0 Then
                        msgTexto("Hay errores en escribir registros nuevos (" & Tabla & ")", MsgBoxStyle.Critical, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
                        Debug.Print("")
                        Debug.Print("")
                        Dim Nombre As String
                        ' This prints each record key that is not a column. The column lookup
                        ' raises an error for an unknown name, and Err.Clear keeps earlier errors
                        ' from being reported here.
                        For i = 1 To Fila.Count
                            Nombre = Rutinas.fnc_LeeItemColeccion(Fila, i).Key
                            Err.Clear()
                            Nombre = Registros.Tables(0).Columns.Item(Nombre).ColumnName
                            If Err.Number <> 0 Then Console.WriteLine("Campo no existente en la base de datos: " & Nombre)
                        Next
                        Debug.Print("")
                        Debug.Print("")
                    End If
                    Progresivo = Progresivo + 1
                Next

                ' Errors from building the rows are cleared, so only the bulk copy decides the
                ' result.
                Err.Clear()
                Dim Copia As New DataTable
                Copia = Registros.Tables(0).Copy
                Copia.TableName = Tabla

                Dim oCBulk As SqlBulkCopy
                If EnTransaccion Then
                    oCBulk = New SqlBulkCopy(Conexion, SqlBulkCopyOptions.Default, ActualTransaccion)
                Else
                    oCBulk = New SqlBulkCopy(Conexion)
                End If
                oCBulk.DestinationTableName = Tabla
                ' A timeout of 0 lets the bulk copy run without a time limit.
                oCBulk.BulkCopyTimeout = 0
                ' Columns are mapped by name rather than by position.
                For Each Campo As DataColumn In Registros.Tables(0).Columns
                    oCBulk.ColumnMappings.Add(Campo.ColumnName, Campo.ColumnName)
                Next
                oCBulk.WriteToServer(Copia)

                ' The result is True only if the bulk copy raised no error.
                EscribirRegistrosNuevos = (Err.Number = 0)

                ' The error text is shown only when the Programando.ini file is in the application
                ' folder.
                If Err.Number <> 0 And File.Exists(appPath(False) & "\Programando.ini") Then msgTexto("Error al grabar:" & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.OkOnly, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)

                Copia.Dispose()

                oCBulk.Close()

                Adaptador.Dispose()
                Comm.Dispose()
                Registros.Dispose()
            End If
        End If

        ' This runs whether or not the delete or the insert failed.
        fnc_CierraConexion(False)

        MantenerConexion = False

    End Function

    Public Shared Function EscribirRegistrosNuevosSobreescribiendo(ByVal Tabla As String, ByVal Registros As Collection,
                                                                   ByVal Ubicacion As String, ByVal barAUX As ProgressBar,
                                                                   ByVal EtiquetaInformativa As String,
                                                                   ByVal InsertarTextoLblFIC As Mantenimiento.Set_lblFICTextCallback,
                                                                   ByVal ParamArray Campos() As String) As Boolean

        Dim Datos As DataSet, Adaptador As SqlDataAdapter
        Dim RegistroInicial As Integer, RegistroActual As Integer
        Dim NombresCampos As String
        Dim ListaValores As String
        Dim UpDatos As String
        Dim WHER As String
        Dim INV As Collection
        Dim SQL As String
        Dim SQLINS As String
        Dim FilasTotales As Integer, FilasActuales As Integer
        Dim NombresClaves() As String
        Dim TiposCampos() As Integer
        Dim SQLUPD As String
        Dim SQLSEL As String
        Dim Cnt As Integer
        Dim Cambiar As Boolean

        MantenerConexion = True

        Cambiar = True
        If Not Conexion Is Nothing Then
            If V_EstadoConexion <> ConnectionState.Closed Then
                If Conexion.Database.ToUpper = Ubicacion.ToUpper Then
                    Cambiar = False
                End If
            End If
        End If

        If Cambiar Then
            If Not fnc_AbreConexionBBDD(Ubicacion, 1) Then Return False
        End If

        Try

            ' NombresClaves and TiposCampos start with one slot and grow in step with the primary
            ' key columns, counted by Cnt.
            NombresCampos = "" : ListaValores = "" : UpDatos = "" : WHER = "" : ReDim NombresClaves(0) : ReDim TiposCampos(0) : SQLUPD = "" : Cnt = 0

            SQL = "SELECT * FROM " & Tabla & " WHERE 0=NULL;"
            Datos = New DataSet
            Adaptador = New SqlDataAdapter(SQL, Conexion)
            If EnTransaccion Then Adaptador.SelectCommand.Transaction = ActualTransaccion
            ' AddWithKey loads the table's primary key. Without it, PrimaryKey would be empty and
            ' the routine would stop at the no-key check.
            Adaptador.MissingSchemaAction = MissingSchemaAction.AddWithKey

            Adaptador.Fill(Datos, Tabla)
            ' Each column adds "[name], " to the INSERT list, " ?, " to its placeholders and
            ' "[name] = @name, " to the SET list. Hyphens are removed from parameter names only.
            For Each Columna In Datos.Tables(0).Columns
                NombresCampos = NombresCampos & "[" & Columna.ColumnName & "], "
                ListaValores = ListaValores & " ?, "
                UpDatos = UpDatos & "[" & Columna.ColumnName & "] = @" & Replace(Columna.ColumnName, "-", "") & ", "
            Next

            ' This removes the trailing ", " from each list.
            NombresCampos = Left(NombresCampos, NombresCampos.Length - 2)
            ListaValores = Left(ListaValores, ListaValores.Length - 2)
            UpDatos = Left(UpDatos, UpDatos.Length - 2)

            SQLSEL = ""
            Dim TipoX As String
            For Each Columna As DataColumn In Datos.Tables(0).PrimaryKey
                SQLSEL = SQLSEL & "[" & Columna.ColumnName & "] = @" & Replace(Columna.ColumnName, "-", "") & " AND "

                ReDim Preserve NombresClaves(Cnt)
                NombresClaves(Cnt) = Columna.ColumnName
                ReDim Preserve TiposCampos(Cnt)
                TipoX = Columna.DataType.FullName
                ' Type codes passed to fnc_EscribeRegistros are 1 for numeric types, 2 for
                ' DateTime and 0 for everything else.
                Select Case TipoX
                    Case "System.Int32", "System.Integer", "System.Int16", "System.Int64", "System.Long", "System.Byte", "System.Decimal", "System.Double", "System.Single"
                        TiposCampos(Cnt) = 1
                    Case "System.DateTime"
                        TiposCampos(Cnt) = 2
                    Case Else
                        TiposCampos(Cnt) = 0
                End Select
                Cnt = Cnt + 1
            Next

            If SQLSEL = "" Then
                msgTexto("No se puede ejecutar el procedimiento EscribirRegistrosNuevosSobreescribiendo si la tabla no contiene claves principales", MsgBoxStyle.OkOnly, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
                Return False
            End If

            ' Cutting 4 characters removes the final "AND " from the key condition, so keys a and
            ' b give "WHERE [a] = @a AND [b] = @b ;".
            UpDatos = "UPDATE " & Tabla & " SET " & Left(UpDatos, UpDatos.Length) & " WHERE " & Left(SQLSEL, Len(SQLSEL) - 4) & ";"
            SQLINS = "INSERT INTO " & Tabla & " (" & NombresCampos & ") VALUES (" & ListaValores & ")"

            ' FilasTotales stays 0 when no label is given.
            If IsNothing(EtiquetaInformativa) = False Then
                FilasTotales = Registros.Count
                FilasActuales = 1
            End If

            RegistroInicial = 1
            RegistroActual = 1

            Dim bRes As Boolean
            Dim bLotes As Boolean = True

            SQLUPD = ""
            ' Each record adds "(key = literal AND ...) OR " to a WHERE clause used to find which
            ' records already exist. A record missing any key column ends the whole call with
            ' False, even if earlier batches have already been written.
            For Each INV In Registros
                SQLUPD = SQLUPD & "("
                For Each Columna As DataColumn In Datos.Tables(0).PrimaryKey
                    If CType(INV, Collection).Contains(Columna.ColumnName) Then
                        Select Case Columna.DataType.FullName
                            Case "System.Int32", "System.Integer", "System.Int16", "System.Int64", "System.Long", "System.Byte", "System.Decimal", "System.Double", "System.Single"
                                ' Numbers are written with invariant formatting, so a decimal
                                ' prints with a point whatever the current culture is.
                                SQLUPD = SQLUPD & "[" & Columna.ColumnName & "] = " & fnc_LiteralNumericoSQL(DirectCast(INV, Collection).Item(Columna.ColumnName), Columna.DataType) & " AND "
                            Case "System.DateTime"
                                SQLUPD = SQLUPD & "[" & Columna.ColumnName & "] = " & StringExtensions.FormatoSQL(CDate(DirectCast(INV, Collection).Item(Columna.ColumnName)), True) & " AND "
                            Case Else
                                ' Text keys are quoted, with each single quote doubled.
                                SQLUPD = SQLUPD & "[" & Columna.ColumnName & "] = '" & Replace(DirectCast(INV, Collection).Item(Columna.ColumnName) & "", "'", "''") & "' AND "
                        End Select
                    Else
                        msgTexto("No se puede ejecutar el procedimiento EscribirRegistrosNuevosSobreescribiendo si los registros no contienen las claves definidas en la tabla", MsgBoxStyle.OkOnly, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
                        Return False
                    End If
                Next
                ' Cutting 4 characters drops the final "AND " before the group is closed.
                SQLUPD = Left(SQLUPD, SQLUPD.Length - 4) & ") OR "
                RegistroActual = RegistroActual + 1

                ' RegistroActual runs one ahead of the records read. The first batch is sent when
                ' it reaches 100 and covers records 1 to 99. Each later batch covers 100 records,
                ' for example 100 to 199.
                If RegistroActual Mod 100 = 0 Then
                    SQLUPD = "SELECT * FROM " & Tabla & " WHERE " & Left(SQLUPD, SQLUPD.Length - 3)
                    ' The batch is written first, and its result is combined with the earlier
                    ' ones, so one failed batch makes the final result False while later batches
                    ' are still sent.
                    bLotes = fnc_EscribeRegistros(Tabla, Registros, Conexion, SQLUPD, RegistroInicial, RegistroActual - 1, SQLINS, UpDatos, NombresClaves,
                                         TiposCampos, barAUX, EtiquetaInformativa, InsertarTextoLblFIC, FilasActuales, FilasTotales) And bLotes
                    RegistroInicial = RegistroActual
                    SQLUPD = ""
                End If
            Next

            ' This sends the last partial batch. The return value is False if any batch failed.
            If SQLUPD <> "" Then
                SQLUPD = "SELECT * FROM " & Tabla & " WHERE " & Left(SQLUPD, SQLUPD.Length - 3)
                bRes = fnc_EscribeRegistros(Tabla, Registros, Conexion, SQLUPD, RegistroInicial, RegistroActual - 1, SQLINS, UpDatos, NombresClaves,
                                            TiposCampos, barAUX, EtiquetaInformativa, InsertarTextoLblFIC, FilasActuales, FilasTotales)
            Else
                bRes = True
            End If
            bRes = bRes And bLotes

            Datos.Dispose()
            Adaptador.Dispose()

            Return bRes
        Catch ex As InvalidOperationException When Not ReintentandoSobreescritura
            ' This repeats the whole call once with the same arguments. This call's Finally runs after
            ' the repeated call returns.
            Return fnc_Reintento(ReintentandoSobreescritura, Function() EscribirRegistrosNuevosSobreescribiendo(Tabla, Registros, Ubicacion, barAUX, EtiquetaInformativa, InsertarTextoLblFIC, Campos))
        Catch ex As Exception
            ' As in the bulk path, the error text is shown only when Programando.ini exists. The
            ' connection is still closed in Finally.
            If File.Exists(appPath(False) & "\Programando.ini") Then msgTexto("Error al grabar:" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
            Return False
        Finally
            ' This runs on every exit from the Try, including the early Return False paths and the
            ' retry path.
            fnc_CierraConexion(False)

            MantenerConexion = False
        End Try

    End Function

    ''' <summary>
    ''' Converts a key value to the column's .NET type and prints it in invariant culture, so it can
    ''' be placed directly in SQL. For example, a Decimal 1.5 becomes "1.5". A value that cannot be
    ''' converted makes ChangeType throw, and that exception goes to the caller's handlers.
    ''' </summary>
    Private Shared Function fnc_LiteralNumericoSQL(ByVal Valor As Object, ByVal Tipo As Type) As String
        Dim Numero As Object = Convert.ChangeType(Valor, Tipo)
        Return DirectCast(Numero, IFormattable).ToString(Nothing, System.Globalization.CultureInfo.InvariantCulture)
    End Function


End Class
