' Reads and writes SQL Server data through the shared connection of MantenimientoSQLServer: it
' inserts or updates lines of F_APU, tests whether a row matches given field values, describes a
' table's columns and primary keys, fills a DataTable from any query, and builds UPDATE text
' without running it. The querying methods reuse Conexion when it is open on the requested
' database and otherwise open it with fnc_AbreConexionBBDD. They attach their commands to
' ActualTransaccion while EnTransaccion holds, and they finish by calling
' fnc_CierraConexion(False) and clearing MantenerConexion. IniciaTransaccion has to run first for
' later writes to share one transaction, and FinTransaccion commits or rolls it back.
Imports System.Data.SqlClient
Partial Public Class MantenimientoSQLServer


    ''' <summary>
    ''' Componemos la order UPDATE de SQL Server
    ''' LA ComponerupdateDB
    ''' </summary>
    ''' <param name="TablaUpdate">Tabla donde se actualizarán los registros</param>
    ''' <param name="ParteSET">set de datos a actualizar</param>
    ''' <param name="ParteJOIN">Join de tablas utilizado pora establecer las condiciones</param>
    ''' <param name="ParteWHERE">La claúsula de filtro</param>
    ''' <remarks>Atención, los campos se deben separar por ! y no por .</remarks>
    Public Shared Function fnc_ComponerUpdateDB(TablaUpdate As String, ParteSET As String, ParteJOIN As String, ParteWHERE As String) As String
        Dim Resultado As String = ""

        ' The '!' separators in the SET, JOIN and WHERE parts become '.', and '(' is stripped from
        ' the table name only after UPDATE. The FROM clause repeats TablaUpdate unchanged, so SQL
        ' Server's UPDATE ... FROM form applies the join and the filter.
        Resultado = "UPDATE " & TablaUpdate.Replace("(", "") & " " & ParteSET.Replace("!", ".") & " FROM " & TablaUpdate & " "
        ' An empty JOIN or WHERE part adds nothing, so with both empty the statement updates every
        ' row of the table.
        If ParteJOIN <> "" Then
            Resultado = Resultado & ParteJOIN.Replace("!", ".") & " "
        End If
        If ParteWHERE <> "" Then
            Resultado = Resultado & ParteWHERE.Replace("!", ".") & " "
        End If

        Dim i As Integer
        Dim LongMax As Integer

        ' Brackets the first column qualified by the table name after SET. Example: TablaUpdate
        ' "F_APU" and ParteSET "SET F_APU!CAMPO = 1" give "UPDATE F_APU SET F_APU.CAMPO = 1 FROM
        ' F_APU ", with "SET" found at 14 and "F_APU." at 18.
        i = InStr(Resultado, "SET")
        If i > 0 Then
            i = InStr(i, Resultado, TablaUpdate & ".")
            If i > 0 Then

                Dim a1 As Integer = InStr(i, Resultado, " ")
                Dim a2 As Integer = InStr(i, Resultado, "=")
                ' The fixed offsets 5 and 6 take the column as starting just after a
                ' five-character table name and its dot. In the example the space after CAMPO is
                ' at 29 and the '=' is at 30, so LongMax is 29 - 18 - 5 = 6, and Mid takes the
                ' five characters of CAMPO from position 24.
                LongMax = Math.Min(a1, a2) - i - 5

                If Mid(Resultado, i + 6, 1) <> "[" Then
                    ' In the example this gives "UPDATE F_APU SET [F_APU].[CAMPO]= 1 FROM F_APU ".
                    ' The kept right part starts at the '=', so the space before it is dropped.
                    Resultado = Left(Resultado, i - 1) & "[" & TablaUpdate & "].[" & Mid(Resultado, i + 6, LongMax - 1) & "]" & Right(Resultado, Resultado.Length - i - 6 - LongMax + 1)
                Else
                    Resultado = Left(Resultado, i - 1) & "[" & TablaUpdate & "]." & Mid(Resultado, i + 6, LongMax - 1) & "]" & Right(Resultado, Resultado.Length - i - 6 - LongMax + 1)
                End If

                i = InStr(i + 1, Resultado, TablaUpdate & ".")

            End If
        End If

        Return Resultado

    End Function


    ''' <summary>
    ''' Writes one row of F_APU from Registro, a Collection keyed by column name, and returns True
    ''' only if no step after On Error raised an error. Crear inserts a new line. Modificar updates
    ''' the line matched by DIAAPU, FECAPU, ASIAPU and ORDAPU. Orden is only compared with 0, and
    ''' its value is never written.
    ''' </summary>
    Public Shared Function EscribirApunte(Registro As Collection, Accion As VariablesGenerales.eAcciones, Ubic As String, Optional Orden As Long = 0) As Boolean
        Dim Resultado As Boolean
        Dim Adaptador As SqlClient.SqlDataAdapter = Nothing
        Dim Comando As SqlClient.SqlCommandBuilder = Nothing

        Dim Tabla As DataTable = Nothing


        Dim Reg As System.Data.DataRow = Nothing

        Dim NuevoReg As Boolean = True
        Dim SQL As String
        Dim DebeCerrarConexion As Boolean = True
        Dim Fallo As Boolean = False

        MantenerConexion = True

        ' The open connection is reused only when it is not Closed and its database name equals
        ' Ubic, ignoring case. Otherwise the connection is reopened, and a failure to open returns
        ' False before any error handling is set up.
        If Not (Conexion Is Nothing) AndAlso Not V_EstadoConexion = ConnectionState.Closed AndAlso Conexion.Database.ToUpper = Ubic.ToUpper Then
            DebeCerrarConexion = False
        Else
            If Not fnc_AbreConexionBBDD(Ubic, 1) Then
                Return False
            End If
        End If

        ' From here on an error is printed and execution resumes at the next statement, and
        ' the function returns False when a step before it failed.
        On Error GoTo Err_Rtn

        ' A DBNull DEPAPU or SUBAPU becomes 0. Collection items cannot be assigned in place, so
        ' the key is removed and added again with the new value.
        If Registro.Contains("DEPAPU") AndAlso IsDBNull(Registro.Item("DEPAPU")) Then
            Registro.Remove("DEPAPU")
            Registro.Add(0, "DEPAPU")
        End If
        If Registro.Contains("SUBAPU") AndAlso IsDBNull(Registro.Item("SUBAPU")) Then
            Registro.Remove("SUBAPU")
            Registro.Add(0, "SUBAPU")
        End If


        Tabla = New DataTable

        ' Any other Accion leaves Adaptador and Reg unset, so the following steps raise errors and
        ' the function returns False.
        Select Case Accion
            Case VariablesGenerales.eAcciones.Crear

                ' FECAPU is written into the SQL text through FormatoSQL, while DIAAPU and ASIAPU
                ' are passed as parameters. ORDER BY ORDAPU puts the highest line number last for
                ' the numbering below.
                SQL = "SELECT * FROM F_APU WHERE DIAAPU=@DIAAPU AND FECAPU = " & CDate(Registro.Item("FECAPU")).FormatoSQL(True) & " AND ASIAPU = @ASIAPU ORDER BY ORDAPU;"

                Adaptador = New SqlClient.SqlDataAdapter(SQL, Conexion)
                If EnTransaccion Then Adaptador.SelectCommand.Transaction = ActualTransaccion
                Adaptador.SelectCommand.Parameters.AddWithValue("@DIAAPU", Registro.Item("DIAAPU"))
                Adaptador.SelectCommand.Parameters.AddWithValue("@ASIAPU", Registro.Item("ASIAPU"))
                ' The command builder derives the INSERT and UPDATE that Adaptador.Update sends
                ' from this SELECT, and quotes column names with square brackets.
                Comando = New SqlCommandBuilder(Adaptador)
                Comando.QuotePrefix = "["
                Comando.QuoteSuffix = "]"

                Adaptador.Fill(Tabla)

                If Orden = 0 Then
                    If Tabla.Rows.Count > 0 Then
                        If Registro.Contains("ORDAPU") Then Registro.Remove("ORDAPU")
                        Registro.Add(Tabla.Rows(Tabla.Rows.Count - 1).Item("ORDAPU") + 1, "ORDAPU")
                    Else
                        If Registro.Contains("ORDAPU") Then Registro.Remove("ORDAPU")
                        Registro.Add(1, "ORDAPU")
                    End If
                End If

                Reg = Tabla.NewRow()


            Case VariablesGenerales.eAcciones.Modificar
                SQL = "SELECT * FROM F_APU WHERE DIAAPU=@DIAAPU AND FECAPU = " & CDate(Registro.Item("FECAPU")).FormatoSQL(True) & " AND ASIAPU = @ASIAPU AND ORDAPU = @ORDAPU ORDER BY ORDAPU;"
                Adaptador = New SqlClient.SqlDataAdapter(SQL, Conexion)
                If EnTransaccion Then Adaptador.SelectCommand.Transaction = ActualTransaccion
                Adaptador.SelectCommand.Parameters.AddWithValue("@DIAAPU", Registro.Item("DIAAPU"))
                Adaptador.SelectCommand.Parameters.AddWithValue("@ASIAPU", Registro.Item("ASIAPU"))
                Adaptador.SelectCommand.Parameters.AddWithValue("@ORDAPU", Registro.Item("ORDAPU"))
                Comando = New SqlCommandBuilder(Adaptador)

                Adaptador.Fill(Tabla)

                ' When no line matches, a new row is created instead, so Modificar also inserts.
                If Tabla.Rows.Count > 0 Then
                    Reg = Tabla.Rows(0)
                    NuevoReg = False
                Else
                    Reg = Tabla.NewRow()
                End If
        End Select

        ' Each column of F_APU takes the Registro item of the same name, matched ignoring case as
        ' Collection keys are. A column that Registro lacks gets fnc_ValorNuloDB's value for its
        ' type, and on Modificar this overwrites the stored value rather than keeping it.
        For i As Integer = 0 To Tabla.Columns.Count - 1
            If Registro.Contains(Tabla.Columns(i).ColumnName) Then
                Reg(Tabla.Columns(i).ColumnName) = Registro.Item(Tabla.Columns(i).ColumnName)
            Else
                Reg(Tabla.Columns(i).ColumnName) = fnc_ValorNuloDB(Tabla.Columns(i).DataType.ToString)
            End If

        Next
        If NuevoReg Then
            Tabla.Rows.Add(Reg)
        End If
        ' Update sends an INSERT for the added row or an UPDATE for the changed one, using the
        ' builder's generated commands.
        Adaptador.Update(Tabla)


        ' Fallo is set by Err_Rtn for every error after On Error, including failures in Fill or
        ' Update.
        Resultado = Not Fallo

        ' The connection is closed through fnc_CierraConexion(False) whether it was reused or
        ' opened here.
        fnc_CierraConexion(False)
        MantenerConexion = False

        Tabla.Dispose()
        Comando.Dispose()
        Adaptador.Dispose()
        Return Resultado

Err_Rtn:
        ' Debug.Print writes only in debug builds. In every build the failure is kept in Fallo and
        ' execution continues after the failing statement.
        Debug.Print(Err.Description)
        Fallo = True
        Resume Next
    End Function

    ''' <summary>
    ''' Inicia una transacción a nivel de todos los UPDATE, INSERT y DELETE.
    ''' Si no se confirma de forma manual será automáticamente revertida
    ''' </summary>
    ''' <param name="Ubicacion">Nombre de la base de datos y SErvidor de SQL</param>
    Public Shared Function IniciaTransaccion(Ubicacion) As Boolean

        ' A transaction still pending is rolled back and dropped first, so a new one never stacks
        ' on an old one. A rollback that fails, for example because the transaction already ended,
        ' is ignored.
        If EnTransaccion Then
            Try
                ActualTransaccion.Rollback()
            Catch ex As Exception
                'Alguna transacción sin confirmar
            End Try

            ActualTransaccion.Dispose()
            ActualTransaccion = Nothing
        End If

        ' Unlike the other methods, this one reopens the connection unless it is exactly Open on
        ' Ubicacion. MantenerConexion is set before the connection is opened.
        If Conexion Is Nothing OrElse V_EstadoConexion <> ConnectionState.Open OrElse Conexion.Database.ToUpper <> Ubicacion.ToUpper Then
            MantenerConexion = True
            If Not fnc_AbreConexionBBDD(Ubicacion, 1) Then
                Return False
            End If
        End If

        ' ReadCommitted lets the transaction read only data that other sessions have committed.
        ' Commands that later attach ActualTransaccion have to use this same connection.
        ActualTransaccion = Conexion.BeginTransaction(IsolationLevel.ReadCommitted)

        Return EnTransaccion

    End Function
    ''' <summary>
    ''' Confirma o revierte la transacción en curso
    ''' y, si se indica, cierra la conexión
    ''' </summary>
    Public Shared Function FinTransaccion(ConfirmaTransaccion As Boolean, Optional CierraConexion As Boolean = True) As Boolean
        ' No error propagates. If ActualTransaccion is Nothing, the Commit or Rollback call fails,
        ' and the only effect is that the function returns False.
        On Error Resume Next

        If ConfirmaTransaccion Then
            ActualTransaccion.Commit()
        Else
            ActualTransaccion.Rollback()
        End If
        ' The reference is cleared whether or not Commit or Rollback succeeded.
        ActualTransaccion = Nothing

        ' Err.Number is still 0 only if neither call raised an error.
        FinTransaccion = (Err.Number = 0)

        ' Pass CierraConexion as False to keep working on the same connection after the
        ' transaction ends.
        If CierraConexion Then
            fnc_CierraConexion(False)
            MantenerConexion = False
        End If

    End Function
    ''' <summary>
    ''' Returns True when Tabla has at least one row whose fields equal all the given values,
    ''' combined with AND. The first pair is always used, and each later pair is added only when its
    ''' field name is not empty. The ByRef values are only read.
    ''' </summary>
    Public Shared Function ExisteCodigo(Tabla As String, Ubicacion As String, NomCampo As String, ByRef ValCampo As Object, NomCampo2 As String, ByRef ValCampo2 As Object, NomCampo3 As String, ByRef ValCampo3 As Object, NomCampo4 As String, ByRef ValCampo4 As Object, NomCampo5 As String, ByRef ValCampo5 As Object, NomCampo6 As String, ByRef ValCampo6 As Object) As Boolean
        Dim NomCampos(0) As String
        Dim ValCampos(0) As Object

        NomCampos(0) = NomCampo
        ValCampos(0) = ValCampo

        If NomCampo2 <> "" Then
            ReDim Preserve NomCampos(1)
            ReDim Preserve ValCampos(1)

            NomCampos(1) = NomCampo2
            ValCampos(1) = ValCampo2
        End If
        If NomCampo3 <> "" Then
            ReDim Preserve NomCampos(2)
            ReDim Preserve ValCampos(2)

            NomCampos(2) = NomCampo3
            ValCampos(2) = ValCampo3
        End If
        If NomCampo4 <> "" Then
            ReDim Preserve NomCampos(3)
            ReDim Preserve ValCampos(3)

            NomCampos(3) = NomCampo4
            ValCampos(3) = ValCampo4
        End If


        If NomCampo5 <> "" Then
            ReDim Preserve NomCampos(4)
            ReDim Preserve ValCampos(4)

            NomCampos(4) = NomCampo5
            ValCampos(4) = ValCampo5
        End If


        If NomCampo6 <> "" Then
            ReDim Preserve NomCampos(5)
            ReDim Preserve ValCampos(5)

            NomCampos(5) = NomCampo6
            ValCampos(5) = ValCampo6
        End If

        Dim AbrioConexion As Boolean

        MantenerConexion = True

        AbrioConexion = True
        If Not (Conexion Is Nothing) AndAlso Not V_EstadoConexion = ConnectionState.Closed AndAlso Conexion.Database.ToUpper = Ubicacion.ToUpper Then
            AbrioConexion = False
        Else
            If Not fnc_AbreConexionBBDD(Ubicacion, 1) Then
                Return False
            End If
        End If

        Dim Comando As SqlCommand


        Dim Sql As String = "SELECT * FROM  " & Tabla & "   WHERE  "
        Dim Reader As SqlDataReader
        Dim Parametros As New List(Of SqlParameter)


        ' Integer types and Double are written as literals in the invariant culture, so 2.5 stays
        ' 2.5 whatever the local decimal separator. Enums are written as their integer, and dates
        ' go through FormatoSQL. Anything else, Decimal and Boolean included, becomes a string
        ' parameter named @p plus its index. A Nothing value reaches ToString in that last branch
        ' and throws out of the method before the query runs.
        For i As Integer = 0 To NomCampos.Length - 1
            Sql += " " & NomCampos(i) & " = "
            If TypeOf ValCampos(i) Is Integer Or
                TypeOf ValCampos(i) Is Long Or
                TypeOf ValCampos(i) Is Short Or
                TypeOf ValCampos(i) Is UInteger Or
                TypeOf ValCampos(i) Is ULong Or
                TypeOf ValCampos(i) Is UShort Or
                TypeOf ValCampos(i) Is Double Then
                Sql += Convert.ToString(ValCampos(i), System.Globalization.CultureInfo.InvariantCulture)

            ElseIf TypeOf ValCampos(i) Is System.Enum Then
                Sql += CInt(ValCampos(i)).ToString
            ElseIf TypeOf ValCampos(i) Is Date Or
                TypeOf ValCampos(i) Is DateTime Then

                Sql += CDate(ValCampos(i)).FormatoSQL(True)
            Else
                Sql += "@p" & i
                Parametros.Add(New SqlParameter("@p" & i, ValCampos(i).ToString))
            End If
            Sql += " AND"
        Next
        ' Removes the final " AND". Example: CODIGO = 25 and NOMBRE = "X" give SELECT * FROM T
        ' WHERE CODIGO = 25 AND NOMBRE = @p1 (with extra spaces), where @p1 holds "X".
        Sql = Left(Sql, Sql.Length - 4)

        Comando = New SqlCommand(Sql, Conexion)
        If EnTransaccion Then Comando.Transaction = ActualTransaccion
        Comando.Parameters.AddRange(Parametros.ToArray)

        Dim CadenaLog As String
        ' Reintentando is Static, so one flag is shared by all calls to this method and limits it
        ' to a single retry at a time.
        Static Reintentando As Boolean

        ExisteCodigo = False

        CadenaLog = "Existe código " & Tabla


        If V_ActivarLOG Then
            Debug.Print(CadenaLog)
        End If

        Try

            Reader = Comando.ExecuteReader
            ' Any returned row makes the result True; the row values themselves are not read.
            While Reader.Read
                ExisteCodigo = True
            End While

            Reader.Close()
            Reader.Dispose()

        Catch ex As System.InvalidOperationException
            ' An InvalidOperationException, such as one from a closed connection, is retried once
            ' by calling the method again with the same arguments, and that call reopens the
            ' connection if needed. The same exception during the retry leaves the inner result
            ' False.
            If Not Reintentando Then
                Reintentando = True
                ExisteCodigo = ExisteCodigo(Tabla, Ubicacion, NomCampo, ValCampo, NomCampo2, ValCampo2, NomCampo3, ValCampo3, NomCampo4, ValCampo4, NomCampo5, ValCampo5, NomCampo6, ValCampo6)
                Reintentando = False
            End If
            Exit Function
        Catch ex As Exception
            'error
            ExisteCodigo = False
        Finally
            ' The Finally block runs even after Exit Function, so the connection is closed again
            ' after a retry.
            fnc_CierraConexion(False)
            MantenerConexion = False
        End Try



    End Function


    ''' <summary>
    ''' Nos da las propiedades de los campos de SQL. La colección que devuelve tiene los
    ''' campos cargados 
    ''' </summary>
    Public Shared Function fnc_PropiedadesCampos(Tabla As String, Ubicacion As String, Campos() As String) As Collection

        ' Returns a Collection keyed by field name. Each item is a Collection holding ESCLAVE,
        ' NOMBRE, VALORDEFECTO, TIPODATO (a TypeCode) and LONGITUDMAX. If the connection cannot be
        ' opened, the result is an empty Collection.
        Dim AbrioConexion As Boolean
        Static Reintentando As Boolean

        MantenerConexion = True

        AbrioConexion = True
        If Not (Conexion Is Nothing) AndAlso Not V_EstadoConexion = ConnectionState.Closed AndAlso Conexion.Database.ToUpper = Ubicacion.ToUpper Then
            AbrioConexion = False
        Else
            If Not fnc_AbreConexionBBDD(Ubicacion, 1) Then
                Return New Collection
            End If
        End If

        Try
            fnc_PropiedadesCampos = New Collection

            Dim Proyeccion As DataTable
            Dim PropiedadesCampo As Collection
            Dim Campo As String
            Dim ListaCampos() As String
            Dim CamposClaves() As String = fnc_ObtenerClaves(Tabla, Ubicacion)

            ' The primary key columns come first, followed by each requested field that is not
            ' already listed, so duplicates are dropped. Example: keys ID and LIN with requested
            ' NOMBRE and ID give ID, LIN, NOMBRE. Array.Resize allocates a new array, so
            ' CamposClaves keeps only the keys for the ESCLAVE step.
            If Not CamposClaves Is Nothing Then
                ListaCampos = CamposClaves
                For Each Cl In Campos
                    If Not ListaCampos.Contains(Cl) Then
                        Array.Resize(ListaCampos, ListaCampos.Length + 1)
                        ListaCampos(ListaCampos.Length - 1) = Cl
                    End If
                Next
                ' Campos now holds the merged list. The retry lambda below captures this variable,
                ' so a retry after this point starts from the merged list, and because repeated
                ' names are skipped the result is the same.
                Campos = ListaCampos
            End If

            'Los cargamos
            Dim DatosInicial As Collection

            DatosInicial = LeerDatosDefectoTabla(Tabla, Ubicacion)

            ' The restrictions are catalog, owner, table and column, so this lists the columns of
            ' every table named Tabla in any schema.
            Proyeccion = Conexion.GetSchema("Columns", New String() {Nothing, Nothing, Tabla, Nothing})
            For Each Campo1 In Campos
                Campo = Campo1
                ' A requested field with no column of that name is left out of the result, and the
                ' first matching column is the one used.
                For j As Integer = 0 To Proyeccion.Rows.Count - 1
                    If Campo = Proyeccion.Rows(j)("COLUMN_NAME") Then
                        'Si el campo está entre las claves primarias lo marcamos como esclavo

                        PropiedadesCampo = New Collection
                        PropiedadesCampo.Add(False, "ESCLAVE")

                        PropiedadesCampo.Add(Proyeccion.Rows(j)("COLUMN_NAME"), "NOMBRE")
                        PropiedadesCampo.Add(Proyeccion.Rows(j)("COLUMN_DEFAULT"), "VALORDEFECTO")

                        ' DATA_TYPE is compared with lowercased SqlDbType names. Examples:
                        ' nvarchar gives String, tinyint is grouped with the binary types as Byte,
                        ' float gives Double and real gives Single. Any type not listed, such as
                        ' uniqueidentifier or xml, gives Object.
                        Select Case Proyeccion.Rows(j)("DATA_TYPE").ToString.ToLower
                            Case SqlDbType.BigInt.ToString.ToLower
                                PropiedadesCampo.Add(TypeCode.Int64, "TIPODATO")
                            Case SqlDbType.Int.ToString.ToLower
                                PropiedadesCampo.Add(TypeCode.Int32, "TIPODATO")
                            Case SqlDbType.SmallInt.ToString.ToLower
                                PropiedadesCampo.Add(TypeCode.Int16, "TIPODATO")

                            Case SqlDbType.Binary.ToString.ToLower,
                                SqlDbType.TinyInt.ToString.ToLower,
                                SqlDbType.VarBinary.ToString.ToLower,
                                SqlDbType.Image.ToString.ToLower,
                                SqlDbType.Timestamp.ToString.ToLower

                                PropiedadesCampo.Add(TypeCode.Byte, "TIPODATO")

                            Case SqlDbType.Bit.ToString.ToLower
                                PropiedadesCampo.Add(TypeCode.Boolean, "TIPODATO")

                            Case SqlDbType.Char.ToString.ToLower,
                                SqlDbType.NChar.ToString.ToLower,
                                SqlDbType.NText.ToString.ToLower,
                                SqlDbType.NVarChar.ToString.ToLower,
                                SqlDbType.Text.ToString.ToLower,
                                SqlDbType.VarChar.ToString.ToLower

                                PropiedadesCampo.Add(TypeCode.String, "TIPODATO")

                            Case SqlDbType.Decimal.ToString.ToLower,
                                SqlDbType.Money.ToString.ToLower,
                                SqlDbType.SmallMoney.ToString.ToLower

                                PropiedadesCampo.Add(TypeCode.Decimal, "TIPODATO")

                            Case SqlDbType.Float.ToString.ToLower
                                PropiedadesCampo.Add(TypeCode.Double, "TIPODATO")

                            Case SqlDbType.Real.ToString.ToLower
                                PropiedadesCampo.Add(TypeCode.Single, "TIPODATO")

                            Case SqlDbType.Date.ToString.ToLower,
                                SqlDbType.DateTime.ToString.ToLower,
                                SqlDbType.DateTime2.ToString.ToLower,
                                SqlDbType.DateTimeOffset.ToString.ToLower,
                                SqlDbType.SmallDateTime.ToString.ToLower,
                                SqlDbType.Time.ToString.ToLower
                                PropiedadesCampo.Add(TypeCode.DateTime, "TIPODATO")
                            Case Else
                                PropiedadesCampo.Add(TypeCode.Object, "TIPODATO")
                        End Select

                        ' Only string columns take CHARACTER_MAXIMUM_LENGTH as LONGITUDMAX; all
                        ' other types get 0.
                        Select Case CType(PropiedadesCampo("TIPODATO"), TypeCode)

                            Case TypeCode.String
                                PropiedadesCampo.Add(Proyeccion.Rows(j)("CHARACTER_MAXIMUM_LENGTH"), "LONGITUDMAX")
                            Case Else
                                PropiedadesCampo.Add(0, "LONGITUDMAX")
                        End Select

                        fnc_PropiedadesCampos.Add(PropiedadesCampo, Campo)
                        Exit For
                    End If
                Next
            Next

            'Ahora damos el campo ESCLAVE a True
            If Not CamposClaves Is Nothing Then
                ' PropiedadesCampo is the same object stored in the result, so replacing its ESCLAVE marks the
                ' key there too.
                For Each Campo In CamposClaves

                    If fnc_PropiedadesCampos.Contains(Campo) Then
                        PropiedadesCampo = fnc_PropiedadesCampos.Item(Campo)
                        PropiedadesCampo.Remove("ESCLAVE")
                        PropiedadesCampo.Add(True, "ESCLAVE")
                    End If

                Next
            End If

            Proyeccion.Dispose()

        Catch ex As System.InvalidOperationException When Not Reintentando
            ' The call is retried once through fnc_Reintento, which receives the static flag and a
            ' lambda repeating the call with the same table and location and the current Campos.
            fnc_PropiedadesCampos = fnc_Reintento(Reintentando, Function() fnc_PropiedadesCampos(Tabla, Ubicacion, Campos))
            Exit Function
        Catch ex As Exception
            'error
            fnc_PropiedadesCampos = New Collection
        Finally
            fnc_CierraConexion(False)
            MantenerConexion = False
        End Try

    End Function

    ''' <summary>
    ''' Devolvemos la lista de claves primarias ordenadas
    ''' </summary>
    ''' <param name="Tabla">Tabla con las claves</param>
    ''' <param name="Ubicacion">Ubcación</param>
    Public Shared Function fnc_ObtenerClaves(Tabla As String, Ubicacion As String) As String()

        ' Returns the primary key column names sorted by their position in the table. The array is
        ' empty when the connection cannot be opened, when the table has no key, or when an error
        ' other than a retried InvalidOperationException occurs.
        Dim AbrioConexion As Boolean
        Dim Result(-1) As String
        Dim I As Integer
        Dim Lista As String
        Dim Primarias As Generic.Dictionary(Of String, Long)
        Static Reintentando As Boolean

        AbrioConexion = True
        If Not (Conexion Is Nothing) AndAlso Not V_EstadoConexion = ConnectionState.Closed AndAlso Conexion.Database.ToUpper = Ubicacion.ToUpper Then
            AbrioConexion = False
        Else
            If Not fnc_AbreConexionBBDD(Ubicacion, 1) Then
                Return New String() {}
            End If
        End If

        Try
            Dim Proyeccion As DataTable
            Dim Comando As SqlCommand
            Dim Reader As SqlDataReader

            'Cargamos la proyección de la tabla


            Comando = New SqlCommand("SELECT TOP 1 * FROM " & Tabla & ";", Conexion)
            If EnTransaccion Then Comando.Transaction = ActualTransaccion

            ' KeyInfo makes the schema table include IsKey and ColumnOrdinal. The schema does not
            ' depend on data rows, so an empty table still yields its keys.
            Reader = Comando.ExecuteReader(CommandBehavior.KeyInfo)

            Proyeccion = Reader.GetSchemaTable()

            If Proyeccion.Rows.Count > 0 Then
                Primarias = New Dictionary(Of String, Long)
                For I = 0 To Proyeccion.Rows.Count - 1
                    If CBool(Proyeccion.Rows(I)("IsKey")) Then
                        Lista = Proyeccion.Rows(I)("ColumnName").ToString
                        Primarias.Add(Lista, CLng(Proyeccion.Rows(I)("ColumnOrdinal")))
                    End If
                Next

                ' Sorting is by ColumnOrdinal, the column's position in the table, not by its
                ' place within the key. Example: key columns at ordinals 3 and 0 come back as the
                ' column at 0, then the column at 3.
                Dim Resultado = From p In Primarias Order By p.Value

                Array.Resize(Result, Resultado.Count)
                I = 0
                For Each col In Resultado
                    Result(I) = col.Key
                    I += 1
                Next

            End If
            fnc_ObtenerClaves = Result

            Proyeccion.Dispose()
            Comando.Dispose()
            Reader.Close()
            Reader.Dispose()

        Catch ex As System.InvalidOperationException When Not Reintentando
            ' A first InvalidOperationException is repeated once through fnc_Reintento with the
            ' same arguments, guarded by the static Reintentando flag.
            fnc_ObtenerClaves = fnc_Reintento(Reintentando, Function() fnc_ObtenerClaves(Tabla, Ubicacion))
            Exit Function
        Catch ex As Exception
            fnc_ObtenerClaves = New String() {}
        Finally
            fnc_CierraConexion(False)
            MantenerConexion = False
        End Try

    End Function

    ''' <summary>
    ''' Nos carga una consulta SQL
    ''' </summary>
    ''' <param name="SentenciaSql">Ceunta SQL</param>
    Public Shared Function fnc_CargarDatos(SentenciaSql As String, Ubicacion As String) As DataTable

        ' Runs SentenciaSql as given and returns its rows. If the connection cannot be opened, the
        ' empty table is returned.
        Dim Resultado As New DataTable
        Dim AbrioConexion As Boolean
        Static Reintentando As Boolean

        AbrioConexion = True
        If Not (Conexion Is Nothing) AndAlso Not V_EstadoConexion = ConnectionState.Closed AndAlso Conexion.Database.ToUpper = Ubicacion.ToUpper Then
            AbrioConexion = False
        Else
            If Not fnc_AbreConexionBBDD(Ubicacion, 1) Then
                Return Resultado
            End If
        End If

        Try
            Dim Comando As SqlClient.SqlCommand
            Dim Adaptador As SqlClient.SqlDataAdapter
            Comando = New SqlClient.SqlCommand(SentenciaSql, Conexion)
            If EnTransaccion Then Comando.Transaction = ActualTransaccion
            Adaptador = New SqlClient.SqlDataAdapter(Comando)

            ' Any error other than a first InvalidOperationException goes to the caller, so a
            ' failed query is not taken for one with no rows.
            Adaptador.Fill(Resultado)

            fnc_CargarDatos = Resultado

        Catch ex As System.InvalidOperationException When Not Reintentando
            ' The exception is caught only while Reintentando is False, and then the same
            ' statement is run again through fnc_Reintento, which receives the static flag.
            fnc_CargarDatos = fnc_Reintento(Reintentando, Function() fnc_CargarDatos(SentenciaSql, Ubicacion))
            Exit Function
        Finally
            fnc_CierraConexion(False)
            MantenerConexion = False
        End Try

    End Function

End Class
