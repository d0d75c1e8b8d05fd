' Reads column metadata and primary keys from OleDb databases, loads query results into memory,
' and writes batches of records into tables. Every routine first reuses the shared connection slot
' for Ubicacion if it is open and its DataSource matches, and otherwise opens it through
' fnc_AbreConexionBBDD. Each routine calls fnc_CierraConexion(False) and clears MantenerConexion
' when it finishes. The two writers take their column list from an empty schema query, build
' parameterised INSERT (and UPDATE) text from it, and pass the actual row handling to
' fnc_EscribeRegistros. A current transaction (EnTransaccion/ActualTransaccion) is attached to
' their commands when one is active.
Option Explicit On
Imports ConectorContaSOL.StringExtensions

Partial Public Class MantenimientoAccess


    ''' <summary>
    ''' Returns one inner Collection per requested field, keyed by field name, with the items
    ''' ESCLAVE, NOMBRE, VALORDEFECTO, DESCRIPCION, TIPODATO (a TypeCode) and LONGITUDMAX. An empty
    ''' Collection is returned when the connection cannot be opened or any step throws.
    ''' </summary>
    Public Shared Function fnc_PropiedadesCampos(ByVal Tabla As String, ByVal Ubicacion As String, ByVal Campos As String()) As Collection
        Dim NuevaColeccion As Collection
        Dim drFila As Collection
        Dim AbreConn As Boolean
        Dim strCampo As String
        Dim strClavesPri() As String
        Dim strCamposConClaves() As String

        ' MantenerConexion is raised and the close timer restarted before any work; both the
        ' Finally block here and fnc_ObtenerClaves, called below, set MantenerConexion back to
        ' False.
        MantenerConexion = True
        If Not timCierraConexion Is Nothing Then
            timCierraConexion.Stop()
            timCierraConexion.Start()
        End If

        AbreConn = True

        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))
        ' The open connection in the slot for Ubicacion is reused only when it exists, is not
        ' Closed and points at the same data source, compared case-insensitively; in every other
        ' case a new one is opened.
        If Not (Not Conexion(fnc_NumeroConn(Ubicacion)) Is Nothing AndAlso V_EstadoConexion(fnc_NumeroConn(Ubicacion)) <> ConnectionState.Closed AndAlso Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper) Then
            If fnc_AbreConexionBBDD(Ubicacion) = False Then
                Return New Collection
            End If
        Else
            AbreConn = False
        End If
        Try
            NuevaColeccion = New Collection

            ' The restrictions (catalog, schema, table, column) limit the schema rows to the
            ' columns of Tabla.
            Dim TablaEsquema As DataTable = Conexion(fnc_NumeroConn(Ubicacion)).GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, Tabla, Nothing})
            ' Si no especificó los campos, los carga todos
            If Campos Is Nothing OrElse Campos.Length = 0 Then
                ' With no field list given, every column of the table is requested, in schema row
                ' order.
                ReDim Campos(TablaEsquema.Rows.Count - 1)
                For i As Integer = 0 To TablaEsquema.Rows.Count - 1
                    Campos(i) = CStr(TablaEsquema.Rows(i)("COLUMN_NAME"))
                Next
            End If

            strClavesPri = fnc_ObtenerClaves(Tabla, Ubicacion)
            ' Añade las claves principales de la tabla
            If Not strClavesPri Is Nothing Then
                ' Array.Resize allocates a new array, so strClavesPri keeps only the keys and is
                ' reused below to mark them. Example: keys {"Id"} and Campos {"Nombre","Id"} give
                ' {"Id","Nombre"}, so keys come first and names already present are not added
                ' twice.
                strCamposConClaves = strClavesPri
                For i As Integer = 0 To Campos.Length - 1
                    If Not strCamposConClaves.Contains(Campos(i)) Then
                        Array.Resize(strCamposConClaves, strCamposConClaves.Length + 1)
                        strCamposConClaves(strCamposConClaves.Length - 1) = Campos(i)
                    End If
                Next
                Campos = strCamposConClaves
            End If

            ' A requested name with no matching schema row gets no entry, so the result can hold
            ' fewer items than Campos.
            For i As Integer = 0 To Campos.Length - 1
                strCampo = Campos(i)
                For j As Integer = 0 To TablaEsquema.Rows.Count - 1
                    If strCampo = TablaEsquema.Rows(j)("COLUMN_NAME") Then
                        drFila = New Collection
                        ' Every field starts as a non-key; the key flag is set after the loop,
                        ' once all entries exist.
                        drFila.Add(False, "ESCLAVE")
                        drFila.Add(TablaEsquema.Rows(j)("COLUMN_NAME"), "NOMBRE")
                        drFila.Add(TablaEsquema.Rows(j)("COLUMN_DEFAULT"), "VALORDEFECTO")
                        drFila.Add(TablaEsquema.Rows(j)("DESCRIPTION"), "DESCRIPCION")
                        'Tipo de sistema
                        Select Case CType(TablaEsquema.Rows(j)("DATA_TYPE"), OleDb.OleDbType)
                            Case OleDb.OleDbType.BigInt
                                drFila.Add(TypeCode.Int64, "TIPODATO")
                            Case OleDb.OleDbType.Integer
                                drFila.Add(TypeCode.Int32, "TIPODATO")
                            Case OleDb.OleDbType.SmallInt
                                drFila.Add(TypeCode.Int16, "TIPODATO")
                            Case OleDb.OleDbType.UnsignedBigInt
                                drFila.Add(TypeCode.UInt64, "TIPODATO")
                            Case OleDb.OleDbType.UnsignedInt
                                drFila.Add(TypeCode.UInt32, "TIPODATO")
                            Case OleDb.OleDbType.UnsignedSmallInt
                                drFila.Add(TypeCode.UInt16, "TIPODATO")
                            Case OleDb.OleDbType.Single
                                drFila.Add(TypeCode.Single, "TIPODATO")
                            Case OleDb.OleDbType.TinyInt, OleDb.OleDbType.UnsignedTinyInt, OleDb.OleDbType.Binary
                                drFila.Add(TypeCode.Byte, "TIPODATO")
                            Case OleDb.OleDbType.Boolean
                                drFila.Add(TypeCode.Boolean, "TIPODATO")
                            Case OleDb.OleDbType.BSTR, OleDb.OleDbType.Char, OleDb.OleDbType.WChar
                                drFila.Add(TypeCode.String, "TIPODATO")
                            Case OleDb.OleDbType.Currency, OleDb.OleDbType.Decimal, OleDb.OleDbType.Numeric
                                drFila.Add(TypeCode.Decimal, "TIPODATO")
                            Case OleDb.OleDbType.Date, OleDb.OleDbType.Filetime, OleDb.OleDbType.DBDate, OleDb.OleDbType.DBTime, OleDb.OleDbType.DBTimeStamp
                                drFila.Add(TypeCode.DateTime, "TIPODATO")
                            Case OleDb.OleDbType.Double
                                drFila.Add(TypeCode.Double, "TIPODATO")
                            Case OleDb.OleDbType.IDispatch, OleDb.OleDbType.Error, OleDb.OleDbType.Variant, OleDb.OleDbType.IUnknown, OleDb.OleDbType.Guid, OleDb.OleDbType.PropVariant
                                drFila.Add(TypeCode.Object, "TIPODATO")
                            Case Else
                                drFila.Add(TypeCode.Object, "TIPODATO")
                        End Select
                        'Longitud máxima
                        Select Case CType(drFila("TIPODATO"), TypeCode)
                            Case TypeCode.String
                                drFila.Add(TablaEsquema.Rows(j)("CHARACTER_MAXIMUM_LENGTH"), "LONGITUDMAX")
                            Case Else
                                drFila.Add(0, "LONGITUDMAX")
                        End Select

                        ' The entry is keyed by the requested name, and Exit For stops at the
                        ' first schema row that matches.
                        NuevaColeccion.Add(drFila, strCampo)
                        Exit For
                    End If
                Next
            Next
            If Not strClavesPri Is Nothing Then
                For i As Integer = 0 To strClavesPri.Length - 1
                    strCampo = strClavesPri(i)
                    If NuevaColeccion.Contains(strCampo) Then
                        drFila = CType(NuevaColeccion(strCampo), Collection)
                        ' Items in a VB Collection cannot be overwritten in place, so the flag is
                        ' removed and added again under the same key.
                        drFila.Remove("ESCLAVE")
                        drFila.Add(True, "ESCLAVE")
                    End If
                Next
            End If
            TablaEsquema.Dispose()
        Catch ex As Exception
            Dim BUCLEERRORES As Boolean = True
            Debug.Print("fnc_PropiedadesCampos(" & Tabla & ")" & vbNewLine & ex.Message)
            ' Errors are written only to debug output, and the caller receives an empty
            ' Collection, the same as for a table with no matching fields.
            Return New Collection
        Finally
            fnc_CierraConexion(False)
            MantenerConexion = False
        End Try
        Return NuevaColeccion
    End Function

    ''' <summary>
    ''' Devuelve las claves principales de una tabla
    ''' </summary>
    ''' <param name="Tabla">Tabla que se desean obtener las claves
    ''' </param>
    ''' <returns>Array con las claves primarias</returns>
    Public Shared Function fnc_ObtenerClaves(ByVal Tabla As String, ByVal Ubicacion As String) As String()
        ' Uses the same reuse-or-open connection check as the other routines, then sorts the key
        ' columns by their position in the key.
        Dim AbreConn As Boolean
        Dim strCampo As String
        Dim NombresClave() As String = New String() {}

        AbreConn = True

        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))
        If Not Conexion Is Nothing AndAlso V_EstadoConexion(fnc_NumeroConn(Ubicacion)) <> ConnectionState.Closed AndAlso Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper Then
            AbreConn = False
        Else
            If fnc_AbreConexionBBDD(Ubicacion) = False Then
                Return New String() {}
            End If
        End If
        Try
            Dim esquemaTablaClaves As DataTable
            ' The restrictions (catalog, schema, table) return one row per column of Tabla's
            ' primary key, each with its ORDINAL position.
            esquemaTablaClaves = Conexion(fnc_NumeroConn(Ubicacion)).GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Primary_Keys, New Object() {Nothing, Nothing, Tabla})
            If esquemaTablaClaves.Rows.Count > 0 Then
                ' Schema rows are not assumed to be in key order, so each column name is stored
                ' with its ordinal and sorted afterwards; a repeated column name makes Add throw,
                ' which leads to the empty-array return.
                Dim DictDesordenada As New Dictionary(Of String, Long)
                Dim i As Integer
                For i = 0 To esquemaTablaClaves.Rows.Count - 1
                    strCampo = esquemaTablaClaves.Rows(i)("COLUMN_NAME").ToString
                    Dim dblOrden As Long = CLng(esquemaTablaClaves.Rows(i)("ORDINAL"))
                    DictDesordenada.Add(strCampo, dblOrden)
                Next
                ' Example: rows (Linea, 2) and (Serie, 1) give {"Serie","Linea"}.
                Dim DictOrdenada = From par As KeyValuePair(Of String, Long) In DictDesordenada Order By par.Value
                Array.Resize(NombresClave, DictOrdenada.Count)
                i = 0
                For Each fila In DictOrdenada
                    NombresClave(i) = fila.Key
                    i += 1
                Next
            End If
            ' A table without a primary key yields an empty array rather than Nothing, so callers
            ' can read Length without a null check.
            fnc_ObtenerClaves = NombresClave
            esquemaTablaClaves.Dispose()
            esquemaTablaClaves = Nothing
            GC.Collect()
        Catch ex As Exception
            Dim BUCLEERRORES As Boolean = True
            Debug.Print("fnc_ObtenerClaves(" & Tabla & ")" & vbNewLine & ex.Message)
            Return New String() {}
        Finally
            fnc_CierraConexion(False)
            MantenerConexion = False
        End Try
    End Function

    ''' <summary>
    ''' Devuelve a memoria completa una tabla de datos
    ''' </summary>
    Public Shared Function fnc_CargarDatos(ByVal SentenciaSql As String, ByVal Ubicacion As String) As DataTable
        ' Fills a new DataTable with the whole result of SentenciaSql on the connection for
        ' Ubicacion.
        Dim MiTabla As New DataTable
        Dim AbreConn As Boolean = True

        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))
        If Not (Conexion(fnc_NumeroConn(Ubicacion)) IsNot Nothing AndAlso
            V_EstadoConexion(fnc_NumeroConn(Ubicacion)) <> ConnectionState.Closed AndAlso
            Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper) Then
            If fnc_AbreConexionBBDD(Ubicacion) = False Then
                ' When the connection cannot be opened, an empty table is returned instead of an
                ' exception.
                Return MiTabla
            End If
        Else
            AbreConn = False
        End If
        Try
            Dim Comando As New OleDb.OleDbCommand(SentenciaSql, Conexion(fnc_NumeroConn(Ubicacion)))
            Dim Da As New OleDb.OleDbDataAdapter(Comando)

            Da.Fill(MiTabla)

            Return MiTabla
        Catch ex As Exception
            Dim BUCLEERRORES As Boolean = True
            Debug.Print("fnc_CargarDatos" & vbNewLine & ex.Message)
            ' The error goes to the caller, so a failed query is not taken for one with no rows.
            Throw
        Finally
            fnc_CierraConexion(False)
            MantenerConexion = False
        End Try

    End Function

    ''' <summary>
    ''' Runs the optional Delete statement, then inserts every item of Registro through
    ''' fnc_EscribeRegistros using an INSERT that lists every table column. It returns False if the
    ''' delete fails or the connection cannot be opened.
    ''' </summary>
    Public Shared Function EscribirRegistrosNuevos(ByVal Delete As String, ByVal Tabla As String, ByVal Registro As Collection, ByVal Ubicacion As String, ByVal EtiquetaInformativa As String, ByVal InsertarTextoLblFIC As Mantenimiento.Set_lblFICTextCallback) As Boolean
        Dim daEscritura As OleDb.OleDbDataAdapter
        Dim dsConsulta As DataSet
        Dim I As Integer, J As Integer
        Dim strColumnas As String = "", strTodosSignosInt As String = ""
        Dim strCadenaUpdate As String = ""
        Dim strCadenaInsert As String = ""
        Dim num As Integer = 0, NumLecturas As Object
        Dim AbreConn As Boolean = True

        MantenerConexion = True
        If Not timCierraConexion Is Nothing Then
            timCierraConexion.Stop()
            timCierraConexion.Start()
        End If

        ' From here on, a runtime error does not throw; execution continues at the next line, and
        ' only Err().Number shows that something failed.
        On Error Resume Next
        dsConsulta = New DataSet

        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))
        If Not (Conexion(fnc_NumeroConn(Ubicacion)) IsNot Nothing AndAlso V_EstadoConexion(fnc_NumeroConn(Ubicacion)) <> ConnectionState.Closed AndAlso Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper) Then
            If fnc_AbreConexionBBDD(Ubicacion) = False Then
                Return False
            End If
            AbreConn = True
        Else
            AbreConn = False
        End If

        TextoLOG("EscribirRegistrosNuevos " & Tabla)

        If Delete <> "" Then
            ' Err is cleared just before the DELETE, so the check below reflects that statement
            ' and the lines after it.
            Err().Number = 0
            Dim cmd As New OleDb.OleDbCommand
            cmd.Connection = Conexion(fnc_NumeroConn(Ubicacion))
            ' The DELETE joins the current transaction so that it and the inserts can succeed or
            ' be rolled back together.
            If EnTransaccion = True Then cmd.Transaction = ActualTransaccion
            cmd.CommandText = Delete
            cmd.ExecuteNonQuery()
        End If
        ' When the DELETE raised an error, nothing is inserted and the method returns False after
        ' closing.
        If Err().Number = 0 Then
            ' 0=NULL is never true, so the query returns no rows but still gives the adapter the
            ' table's full column list.
            strCadenaInsert = "SELECT * FROM " & Tabla & " WHERE 0=NULL;"
            dsConsulta = New DataSet
            daEscritura = New OleDb.OleDbDataAdapter(strCadenaInsert, Conexion(fnc_NumeroConn(Ubicacion)))
            With daEscritura
                ' AddWithKey also loads key and constraint information into the empty table's
                ' schema.
                .MissingSchemaAction = MissingSchemaAction.AddWithKey
                If EnTransaccion = True Then .SelectCommand.Transaction = ActualTransaccion
                .Fill(dsConsulta, Tabla)
            End With
            For Each A In dsConsulta.Tables(0).Columns
                strColumnas = strColumnas & "[" & A.ColumnName & "], "
                strTodosSignosInt = strTodosSignosInt & " ?, "
            Next
            ' The last two characters, the trailing ", ", are removed from each list.
            strColumnas = Left(strColumnas, Len(strColumnas) - 2)
            strTodosSignosInt = Left(strTodosSignosInt, Len(strTodosSignosInt) - 2)

            ' Example: columns Id and Nombre give INSERT INTO T ([Id], [Nombre]) VALUES ( ?,  ?),
            ' with one positional parameter per column in schema order.
            strCadenaUpdate = "INSERT INTO " & Tabla & " (" & strColumnas & ") VALUES (" & strTodosSignosInt & ")"
            NumLecturas = Registro.Count
            num = 1
            I = 1
            ' The range I..J spans every record (1 to Count). No UPDATE text and a single empty
            ' key are passed, so each record is handled only as an insert.
            J = Registro.Count
            'Graba
            EscribirRegistrosNuevos = fnc_EscribeRegistros(Tabla, Registro, Conexion(fnc_NumeroConn(Ubicacion)), strCadenaInsert, I, J, strCadenaUpdate, "", {""}, Nothing, EtiquetaInformativa, InsertarTextoLblFIC, num, NumLecturas)

            dsConsulta.Dispose()
            daEscritura.Dispose()

            fnc_CierraConexion(False)
            MantenerConexion = False

            Return EscribirRegistrosNuevos
        Else
            fnc_CierraConexion(False)
            MantenerConexion = False
            Return False
        End If
    End Function

    ''' <summary>
    ''' Inserts or overwrites records by primary key. Records are grouped into batches; for each
    ''' batch, a SELECT matching the batch's key values is built and passed with INSERT and UPDATE
    ''' text to fnc_EscribeRegistros. The method returns True only if every batch succeeds.
    ''' </summary>
    Public Shared Function EscribirRegistrosNuevosSobreescribiendo(ByVal Tabla As String, ByVal Registros As Collection, ByVal Ubicacion As String, ByVal barAUX As ProgressBar, ByVal EtiquetaInformativa As String, ByVal InsertarTextoLblFIC As Mantenimiento.Set_lblFICTextCallback, ByVal ParamArray Campos As String()) As Boolean
        Dim NumLecturas As Integer, NumLeidos As Integer
        Dim dsConsulta As DataSet
        Dim daEscritura As OleDb.OleDbDataAdapter
        Dim I As Integer, J As Integer
        Dim strColumnasIns As String = "", strTodosSignosInt As String = ""
        Dim strTodosCamposUpd As String = "", strWhere As String = ""
        Dim astrClaves(0) As String
        Dim strCadenaInsert As String = ""
        Dim strConsulta As String
        Dim strCadenaUpdate As String
        Dim num As Integer = 0
        Dim AbreConn As Boolean = True

        MantenerConexion = True
        If Not timCierraConexion Is Nothing Then
            timCierraConexion.Stop()
            timCierraConexion.Start()
        End If

        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))
        If Not (Conexion(fnc_NumeroConn(Ubicacion)) IsNot Nothing AndAlso V_EstadoConexion(fnc_NumeroConn(Ubicacion)) <> ConnectionState.Closed AndAlso Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper) Then
            If fnc_AbreConexionBBDD(Ubicacion) = False Then
                Return False
            End If
        Else
            AbreConn = False
        End If

        TextoLOG("EscribirRegistrosNuevosSobreescribiendo " & Tabla)

        Try
            ' The same no-row query as in EscribirRegistrosNuevos, used here to learn the columns
            ' and the primary key.
            strConsulta = "SELECT * FROM " & Tabla & " WHERE 0=NULL;"
            dsConsulta = New DataSet
            daEscritura = New OleDb.OleDbDataAdapter(strConsulta, Conexion(fnc_NumeroConn(Ubicacion)))
            daEscritura.MissingSchemaAction = MissingSchemaAction.AddWithKey
            If EnTransaccion = True Then daEscritura.SelectCommand.Transaction = ActualTransaccion
            daEscritura.Fill(dsConsulta, Tabla)
            Dim blnResultado As Boolean
            Dim blnLotesOk As Boolean = True
            For Each A In dsConsulta.Tables(0).Columns
                strColumnasIns = strColumnasIns & "[" & A.ColumnName & "], "
                strTodosSignosInt = strTodosSignosInt & " ?, "
                ' Each column also gets a named SET assignment such as [Nombre] = @Nombre for the
                ' UPDATE statement.
                strTodosCamposUpd = strTodosCamposUpd & "[" & A.ColumnName & "] = @" & A.ColumnName & ", "
            Next
            strColumnasIns = Left(strColumnasIns, strColumnasIns.Length - 2)
            strTodosSignosInt = Left(strTodosSignosInt, strTodosSignosInt.Length - 2)
            strTodosCamposUpd = Left(strTodosCamposUpd, strTodosCamposUpd.Length - 2)
            strWhere = ""
            num = 0
            ' The WHERE clause and astrClaves are both built from the key columns, in the order of
            ' the table's PrimaryKey.
            For Each A In dsConsulta.Tables(0).PrimaryKey
                strWhere = strWhere & "[" & A.ColumnName & "] = @" & A.ColumnName & " AND "
                ReDim Preserve astrClaves(num)
                astrClaves(num) = A.ColumnName
                num += 1
            Next
            ' Overwriting needs a key to find existing rows, so a table without one is rejected
            ' with a message and False.
            If strWhere = "" Then
                Mensajes.msgTexto("No se puede ejecutar el procedimiento EscribirRegistrosNuevosSobreescribiendo si la tabla no contiene claves principales", 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
                Return False
            Else
                ' Left(strWhere, Len - 4) removes the trailing "AND ", giving for example UPDATE T
                ' SET [Id] = @Id, [Nombre] = @Nombre WHERE [Id] = @Id ;
                strCadenaUpdate = "UPDATE " & Tabla & " SET " & Left(strTodosCamposUpd, strTodosCamposUpd.Length) & " WHERE " & Left(strWhere, Len(strWhere) - 4) & ";"
                strCadenaInsert = "INSERT INTO " & Tabla & " (" & strColumnasIns & ") VALUES (" & strTodosSignosInt & ")"
                ' Without EtiquetaInformativa, NumLecturas and NumLeidos keep their default of 0
                ' when passed on.
                If Not IsNothing(EtiquetaInformativa) Then
                    NumLecturas = Registros.Count
                    NumLeidos = 1
                End If
                I = 1
                J = 1
                strConsulta = ""

                ' Each record adds one parenthesised condition on all of its key values, joined to
                ' the others with OR.
                For Each A As Collection In Registros
                    strConsulta = strConsulta & "("
                    For Each B As DataColumn In dsConsulta.Tables(0).PrimaryKey
                        If A.Contains(B.ColumnName) Then

                            Select Case B.DataType.FullName
                                'si es número no pone comillas
                                Case "System.Int32", "System.Integer", "System.Int16", "System.Int64", "System.Long", "System.Byte", "System.Decimal", "System.Double", "System.Single"
                                    ' The listed numeric types are written without quotes,
                                    ' converted to the column's type with the invariant culture,
                                    ' so the decimal value 1,5 is written as 1.5.
                                    strConsulta = strConsulta & "[" & B.ColumnName & "] = " & Convert.ToString(Convert.ChangeType(A(B.ColumnName), B.DataType), Globalization.CultureInfo.InvariantCulture) & " AND "
                                Case "System.DateTime"
                                    ' Dates are written through the FormatoSQL extension on
                                    ' DateTime.
                                    strConsulta = strConsulta & "[" & B.ColumnName & "] = " & CDate(A(B.ColumnName)).FormatoSQL(True) & " AND "
                                Case Else
                                    ' All other types are quoted, with embedded quotes doubled and
                                    ' Nothing turned into an empty string: O'Brien becomes
                                    ' 'O''Brien'.
                                    strConsulta = strConsulta & "[" & B.ColumnName & "] = '" & Replace(A(B.ColumnName) & "", "'", "''") & "' AND "
                            End Select
                        Else
                            ' A record that lacks a key field stops the method. Batches already
                            ' handed to fnc_EscribeRegistros are not undone here.
                            Mensajes.msgTexto("No se puede ejecutar el procedimiento EscribirRegistrosNuevosSobreescribiendo si los registros no contienen las claves definidas en la tabla", 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
                            Return False
                        End If
                    Next
                    ' The final "AND " is cut off. Example: ([Id] = 5 AND [Serie] = 'A') OR
                    strConsulta = Left(strConsulta, strConsulta.Length - 4) & ") OR "
                    J = J + 1

                    ' The first flush happens when J reaches 100, after 99 records (I=1 to 99).
                    ' Each later flush covers 100 records: 100 to 199, 200 to 299, and so on.
                    If J Mod 100 = 0 Then
                        strConsulta = "SELECT * FROM " & Tabla & " WHERE " & Left(strConsulta, strConsulta.Length - 3)
                        If Not fnc_EscribeRegistros(Tabla, Registros, Conexion(fnc_NumeroConn(Ubicacion)), strConsulta, I, J - 1, strCadenaInsert, strCadenaUpdate, astrClaves, barAUX, EtiquetaInformativa, InsertarTextoLblFIC, NumLeidos, NumLecturas) Then blnLotesOk = False
                        ' The next batch starts at the record after the last one flushed.
                        I = J
                        strConsulta = ""
                    End If
                Next

                If strConsulta <> "" Then
                    ' Left(..., Length - 3) removes the trailing "OR " from the last condition.
                    strConsulta = "SELECT * FROM " & Tabla & " WHERE " & Left(strConsulta, strConsulta.Length - 3)
                    ' The result of this final call is combined with the results of the flushes
                    ' inside the loop. With no records left over, or an empty Registros, this
                    ' part counts as True.
                    blnResultado = fnc_EscribeRegistros(Tabla, Registros, Conexion(fnc_NumeroConn(Ubicacion)), strConsulta, I, J - 1, strCadenaInsert, strCadenaUpdate, astrClaves, barAUX, EtiquetaInformativa, InsertarTextoLblFIC, NumLeidos, NumLecturas)
                Else
                    blnResultado = True
                End If

                dsConsulta.Dispose()
                daEscritura.Dispose()

                ' The method succeeds only if the final batch and every batch flushed inside the
                ' loop returned True.
                Return blnResultado AndAlso blnLotesOk
            End If
        Catch ex As Exception
            Dim BUCLEERRORES As Boolean = True
            Debug.Print("EscribirRegistrosNuevosSobreescribiendo(" & Tabla & ")" & vbNewLine & ex.Message)
            ' The error text is shown to the user only when Programando.ini exists in the
            ' application folder; otherwise it goes only to debug output.
            If IO.File.Exists(appPath(False) & "\Programando.ini") Then
                Mensajes.msgTexto("Error al grabar:" & vbNewLine & vbNewLine & ex.Message, 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
            End If
            Return False
        Finally
            ' This also runs after every Return inside the Try, so the connection handling is the
            ' same on the success, validation-failure and error paths.
            fnc_CierraConexion(False)
            MantenerConexion = False
        End Try

    End Function

End Class
