' Copies rows held in memory into Access tables over OleDb and applies small schema upgrades to
' those databases. fnc_MezclarRegistrosNuevos and fnc_SobreescribirRegistrosNuevos decide which
' rows to write by comparing primary keys with what the table already holds. They then hand the
' chosen rows to fnc_InsertarRegistrosNuevos, which does the actual inserts through an
' OleDbDataAdapter. The methods share the per-location connection slots found with fnc_NumeroConn
' (Conexion and V_EstadoConexion), the MantenerConexion flag, which they raise while they work,
' and the transaction held in EnTransaccion and ActualTransaccion. fnc_ActualizarBBDDGeneral adds
' missing columns inside a transaction, and fnc_ActualizarEmpresaVersion routes a version number
' to its upgrade routine.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Data.OleDb
Partial Public Class MantenimientoAccess

#Region "Declaracion Variables"

#End Region

    ''' <summary>
    ''' Escribe los Registros en la Tabla en Cuestión
    ''' </summary>
    ''' <param name="Tabla">Tabla donde hay que insertar los datos</param>
    ''' <param name="Registros">Colección de Colecciones con los campos y los valores</param>
    ''' <param name="Seleccion">El SELECT para que se coja todo</param>
    ''' <param name="SelInsert">El SELECT que se utiliza para el INSERT (obligatorio)</param>
    ''' <param name="SelUpdate">El SELECT que se utiliza para el UPDATE (si no se utiliza se deja como cadena vacía)</param>
    ''' <param name="Claves">Las claves por las que se hace el update y el insert</param>
    ''' <returns>1 si ha ejecutado bien las sentencias y 0 si hay problema</returns>
    Private Shared Function fnc_EscribeRegistros(ByVal Tabla As String, _
                                                 ByVal Registros As Collection, _
                                                 ByVal Conexion As OleDb.OleDbConnection, _
                                                 ByVal Seleccion As String, _
                                                 ByVal LimInferior As Integer, _
                                                 ByVal LimSuperior As Integer, _
                                                 ByVal SelInsert As String, _
                                                 ByVal SelUpdate As String, _
                                                 ByVal Claves() As String, _
                                                 ByVal barAUX As ProgressBar, _
                                                 ByVal EtiquetaInformativa As String, _
                                                 ByVal InsertarTextoLblFIC As Mantenimiento.Set_lblFICTextCallback, _
                                                 ByRef RegistroActual As Integer, _
                                                 ByVal TotalRegistros As Integer) _
                                                 As Boolean
        ' Loads the rows selected by Seleccion into a DataSet, then edits or adds one DataRow for
        ' each entry of Registros from LimInferior to LimSuperior. All the changes are sent back
        ' with a single DA.Update at the end, and any exception on the way returns False.
        ' Registros is a VB Collection, which is 1-based, so the limits are 1-based positions. If
        ' LimInferior is greater than LimSuperior, the loop does not run and the update has
        ' nothing to send.
        Try

            Dim DS As DataSet
            Dim DA As OleDbDataAdapter
            Dim CB As OleDbCommandBuilder
            Dim Seleccion_Claves As String
            Dim Q_ACTUALIZAR As Boolean
            Dim ACTUALIZO As Boolean

            DS = New DataSet
            DA = New OleDbDataAdapter
            Seleccion_Claves = ""
            'En el momento en que el SelUpdate está relleno, quererá decir que es un Update
            Q_ACTUALIZAR = (SelUpdate <> "")
            ACTUALIZO = False
            DS = New DataSet

            'Cargamos los DS con los datos originales
            DA = New OleDbDataAdapter(Seleccion, Conexion)
            ' While a transaction is open on this connection, OleDb refuses to run a command that
            ' does not carry it, so the select, insert and update commands are each attached to
            ' ActualTransaccion.
            If EnTransaccion Then DA.SelectCommand.Transaction = ActualTransaccion
            ' AddWithKey also loads the table's primary key and column constraints into the filled
            ' table.
            DA.MissingSchemaAction = MissingSchemaAction.AddWithKey
            DA.Fill(DS, Tabla)

            ' The builder only supplies commands already bound to the adapter's connection; their
            ' SQL text and parameters are replaced just below with SelInsert and SelUpdate. The
            ' square brackets quote the names it generates.
            CB = New OleDbCommandBuilder(DA)
            CB.QuotePrefix = "["
            CB.QuoteSuffix = "]"

            DA.InsertCommand = CB.GetInsertCommand
            If EnTransaccion Then DA.InsertCommand.Transaction = ActualTransaccion
            DA.UpdateCommand = CB.GetUpdateCommand
            If EnTransaccion Then DA.UpdateCommand.Transaction = ActualTransaccion
            'Me traigo los datos de DB.

            'Definir las cadenas para el Moddify y el Append.
            DA.InsertCommand.CommandText = SelInsert
            ' Without SelUpdate the generated update text is kept, but in that mode every entry is
            ' a new row, so no UPDATE is issued.
            If Q_ACTUALIZAR Then
                DA.UpdateCommand.CommandText = SelUpdate
            End If

            'hay que limpiar, supongo.
            DA.InsertCommand.Parameters.Clear()
            If Q_ACTUALIZAR Then
                DA.UpdateCommand.Parameters.Clear()
            End If

            'con esto les indicamos qué datos coge
            'para saber cuantos parámetros son

            For iContador As Integer = LimInferior To LimSuperior

                ' The label shows RegistroActual before it is increased for this entry, so with a
                ' starting count of 0 and 120 records the first entry reads "Etiqueta (0/120)".
                If InsertarTextoLblFIC IsNot Nothing Then InsertarTextoLblFIC(String.Format("{0} ({1}/{2})", EtiquetaInformativa, RegistroActual, TotalRegistros))

                '' Cogemos un registro (comprobando si es el primero) en el caso de ser el primero guardamos los datos que siempre guardaremos en la cadena del WHERE
                Dim valores_comparar As Collection
                Dim drAux() As DataRow
                Dim drSegui As DataRow
                ' Each entry is itself a Collection keyed by field name, and it is read only
                ' through Contains and Item with column names.
                valores_comparar = Registros.Item(iContador)

                ACTUALIZO = False
                If Q_ACTUALIZAR Then
                    Dim contclaves As Integer

                    ' The filter is rebuilt for each entry from the Claves fields, with single
                    ' quotes doubled so that values stay inside the quoted literal. For Claves
                    ' {"COD","SERIE"} and an entry with COD 7 and SERIE O'B, the text is "COD =
                    ' '7' AND SERIE = 'O''B' AND ", and Left drops the last four characters, "AND
                    ' ". Every key is compared as text, and a Nothing value becomes '' through the
                    ' & "" concatenation.
                    Seleccion_Claves = ""
                    For contclaves = 0 To Claves.Length - 1
                        Seleccion_Claves &= Claves(contclaves) & " = '" & Replace(valores_comparar.Item(Claves(contclaves)) & "", "'", "''") & "' AND "
                    Next
                    Seleccion_Claves = Left(Seleccion_Claves, Seleccion_Claves.Length - 4)
                    ' Only the first matching row is used. With no match, a fresh row is built and
                    ' ACTUALIZO stays False, so the row is added after it is filled. With a match,
                    ' the stored row is edited in place and DA.Update later sends it as an UPDATE.
                    drAux = DS.Tables.Item(0).Select(Seleccion_Claves)

                    If drAux.Length = 0 Then
                        drSegui = DS.Tables.Item(0).NewRow
                    Else
                        drSegui = drAux(0)
                        ACTUALIZO = True
                    End If
                Else
                    drSegui = DS.Tables.Item(0).NewRow
                End If

                ' Tratamiento para poder hacer Insert y Update. Necesito  guardar los nombres de los campos de la tabla y luego con el name del parámetro setear su valor.
                For Each columna As DataColumn In DS.Tables.Item(0).Columns
                    ' Every column gets a value. A field present in the entry is copied unless the
                    ' column is Short, Integer, Decimal or Double and the value fails IsNumeric,
                    ' or the column is Date and the value fails IsDate. In those cases, and when
                    ' the field is missing, the column gets what fnc_ValorNuloDB returns for its
                    ' type name. In update mode this also overwrites stored values of fields
                    ' absent from the entry. Columns of other types, such as Long or String, are
                    ' copied as they come.
                    If valores_comparar.Contains(columna.ColumnName) Then
                        If (columna.DataType Is GetType(Short) OrElse _
                            columna.DataType Is GetType(Integer) OrElse _
                            columna.DataType Is GetType(Decimal) OrElse _
                            columna.DataType Is GetType(Double)) AndAlso _
                                Not IsNumeric(valores_comparar.Item(columna.ColumnName)) Then
                            drSegui(columna.ColumnName) = fnc_ValorNuloDB(columna.DataType.ToString)
                        ElseIf columna.DataType Is GetType(Date) AndAlso _
                            Not IsDate(valores_comparar.Item(columna.ColumnName)) Then
                            drSegui(columna.ColumnName) = fnc_ValorNuloDB(columna.DataType.ToString)
                        Else
                            drSegui(columna.ColumnName) = valores_comparar.Item(columna.ColumnName)
                        End If

                    Else
                        drSegui(columna.ColumnName) = fnc_ValorNuloDB(columna.DataType.ToString)
                    End If

                    ' Parameters are added only on the first entry, in the DataSet's column order,
                    ' with SourceColumn set so that DA.Update reads each value from the row. OleDb
                    ' binds parameters by position, not by the @ name, so the ? placeholders in
                    ' SelInsert and SelUpdate must follow this same column order.
                    If iContador = LimInferior Then
                        Dim TipoCampo As System.Data.OleDb.OleDbType = fnc_OleDBType(columna)
                        DA.InsertCommand.Parameters.Add("@" & columna.ColumnName, TipoCampo, 0, columna.ColumnName)
                        If Q_ACTUALIZAR Then
                            DA.UpdateCommand.Parameters.Add("@" & columna.ColumnName, TipoCampo, 0, columna.ColumnName)
                        End If

                    End If
                Next


                '' Una vez rellenado el DataSet con los datos que queremos insertar comprobamos si lo hemos actualizado o si lo hemos de insertar.
                If ACTUALIZO = False Then
                    ' Only new rows are added here; an edited stored row is already in the table
                    ' and is tracked as Modified.
                    DS.Tables.Item(0).Rows.Add(drSegui)
                End If
                If barAUX IsNot Nothing Then barAUX.Value += 1
                ' RegistroActual is ByRef, so the caller sees the running count after the call.
                ' The count only advances when a label text is given.
                If Not IsNothing(EtiquetaInformativa) Then RegistroActual += 1
            Next iContador

            ' Una vez terminado lanzamos el update de la tabla.
            DA.Update(DS, Tabla)
            Return True

        Catch ex As Exception
            ' When Programando.ini exists in the application folder, the error is shown through
            ' Mensajes.msgTexto. Otherwise it is written with TextoLOG, but only if
            ' V_ActivarLOGFichero is set or ActivarLOG.ini exists there. Either way the method
            ' returns False.
            If System.IO.File.Exists(Rutinas.appPath(False) & "\Programando.ini") Then
                Mensajes.msgTexto("Error en Escribir Registros: " & ChrW(13) + ChrW(10) + ChrW(13) + ChrW(10) & ex.Message, 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
            Else
                If V_ActivarLOGFichero OrElse System.IO.File.Exists(Rutinas.appPath(False) & "\ActivarLOG.ini") Then TextoLOG("Problema en Escribir Registros: " & ChrW(13) + ChrW(10) + ChrW(13) + ChrW(10) & ex.Message)
            End If
            Debug.Print(ex.Message.ToString)
            Return False
        End Try
    End Function

#Region "fnc_InsertarRegistros"

    ''' <summary>
    ''' Insertamos los nuevos registros en la tabla. Comparamos los Criterios de Selección que nos han devuelto en Registros
    ''' con los que hay configurados en el Fichero de Configuración. En el que determinamos que datos serán los que crearán
    ''' el registro o lo actualizarán. Con lo que desde ese fichero obtenemos dichos datos
    ''' </summary>
    ''' <param name="DatosInsertar">Los registros a insertar</param>
    ''' <returns>1 si ha ejecutado bien las sentencias y 0 si hay problema</returns>
    Public Shared Function fnc_InsertarRegistrosNuevos(ByVal Tabla As String, _
                                                        ByVal DatosInsertar As DataTable, _
                                                        ByVal UbicacionDestino As String, _
                                                        ByVal UtilizarDAO As Boolean, _
                                                        ByVal EtiquetaInformativa As String, _
                                                        ByVal InsertarTextoLblFIC As Mantenimiento.Set_lblFICTextCallback, _
                                                        Optional ByVal InsertarTextoTxtFIC As Mantenimiento.Set_txtFICTextCallback = Nothing) _
                                                        As Boolean

        ' On the OleDb path, the connection slot for UbicacionDestino is reused when it exists, is
        ' not Closed and points at the same data source, compared without regard to case.
        ' Otherwise a new connection is opened, and a failure to open returns False at once.
        If Not UtilizarDAO Then
            Dim Resultado As Boolean
            MantenerConexion = True
            Dim Q_AbreConexion As Boolean = True
            prc_CompruebaEjecucionTimer(fnc_NumeroConn(UbicacionDestino))
            If Conexion(fnc_NumeroConn(UbicacionDestino)) IsNot Nothing AndAlso _
                V_EstadoConexion(fnc_NumeroConn(UbicacionDestino)) <> ConnectionState.Closed AndAlso _
                Conexion(fnc_NumeroConn(UbicacionDestino)).DataSource.ToUpper = _
                UbicacionDestino.ToUpper Then
                Q_AbreConexion = False
            Else
                If Not fnc_AbreConexionBBDD(UbicacionDestino) Then
                    Return False
                End If
            End If

            Try
                ' An empty DatosInsertar writes nothing and still counts as success.
                If DatosInsertar.Rows.Count > 0 Then
                    Dim DS As DataSet
                    Dim DA As OleDbDataAdapter
                    Dim CB As OleDbCommandBuilder
                    Dim Datos As String
                    Dim dt As DataTable
                    Dim sw As New Stopwatch

                    DS = New DataSet
                    ' 0=NULL is never true in SQL, so the query returns no rows but still gives
                    ' the adapter the table's columns.
                    Datos = "SELECT * FROM " & Tabla & " WHERE 0=NULL;"
                    DA = New OleDbDataAdapter(Datos, Conexion(fnc_NumeroConn(UbicacionDestino)))
                    DA.MissingSchemaAction = MissingSchemaAction.Add

                    'Cargamos los DS con los datos originales
                    DA.Fill(DS, Tabla)
                    If InsertarTextoLblFIC IsNot Nothing Then
                        InsertarTextoLblFIC(String.Format("{0} (escribiendo {1} registro/s)", EtiquetaInformativa, DatosInsertar.Rows.Count))
                    End If
                    If InsertarTextoTxtFIC IsNot Nothing Then
                        InsertarTextoTxtFIC(String.Format("    {0} Registro/s", DatosInsertar.Rows.Count))
                    End If
                    ' Merge copies the incoming rows into the empty table shaped like the
                    ' destination. MissingSchemaAction.Ignore drops columns the destination lacks,
                    ' and destination columns the input lacks are left as DBNull in the merged
                    ' rows.
                    DS.Tables(0).Merge(DatosInsertar, False, MissingSchemaAction.Ignore)
                    CB = New OleDbCommandBuilder(DA)
                    CB.QuotePrefix = "["
                    CB.QuoteSuffix = "]"
                    'a continuación, genero los comandos para insertar registros y modificarlos
                    DA.InsertCommand = CB.GetInsertCommand
                    DA.UpdateCommand = CB.GetUpdateCommand
                    dt = DS.Tables(0).Copy
                    dt.TableName = Tabla
                    ' Merged rows keep the RowState they had in DatosInsertar, which is Unchanged
                    ' for rows read with Fill or imported from such rows. AcceptChanges sets every
                    ' row to Unchanged, the state SetAdded requires, and SetAdded then marks each
                    ' one as Added. As a result, DA.Update issues one INSERT per row wherever the
                    ' data came from.
                    dt.AcceptChanges()
                    'Voy a grabar los datos en el origen de datos
                    'con esto "engaño" a .Net, haciéndole creer que los datos que le estoy dando han sido cargados desde él mismo en el objeto tabla,
                    'con lo que si le doy datos nuevos para que actualice la tabla, los tomará como tales y me generará las sentencias sql necesarias para actualizar los datos en la tabla

                    ' A todos los registros les indico que han sido Insertados
                    For Each Registro As DataRow In dt.Rows
                        Registro.SetAdded()
                    Next
                    sw.Start()
                    prc_EscribirTraza(" Antes de insertar los datos: " & Tabla & " - " & DatosInsertar.Rows.Count)
                    ' With every row marked Added, only the insert command is used; the generated
                    ' update command is never reached here.
                    DA.Update(dt)
                    prc_EscribirTraza(" Despues de insertar los datos: " & Tabla & " - " & DatosInsertar.Rows.Count)
                    sw.Stop()
                    DS.Dispose()
                    DA.Dispose()
                End If
                Resultado = True
            Catch ex As Exception
                Debug.Print("fnc_InsertarRegistrosNuevos " & Tabla & " " & ex.ToString)
                prc_EscribirTraza(" Error fnc_InsertarRegistrosNuevos: " & Tabla & " " & ex.ToString)
                Resultado = False
            End Try

            ' The connection is handed to fnc_CierraConexion(False) whether it was opened here or
            ' reused, and MantenerConexion is lowered after both success and failure.
            fnc_CierraConexion(False)
            MantenerConexion = False
            Return Resultado
        Else ' la tabla se ha abierto con DAO
            ' The DAO path delegates to fnc_ImportarTablaDAO with BorrarTabla False, so the table
            ' is not emptied first.
            Return fnc_ImportarTablaDAO(Tabla, DatosInsertar, UbicacionDestino, False)
        End If
    End Function

    Public Shared Function fnc_ImportarTablaDAO(ByVal Tabla As String, _
                                                       ByVal DatosInsertar As DataTable, _
                                                       ByVal Ubicacion As String, _
                                                       Optional ByVal BorrarTabla As Boolean = False) As Boolean

        ' An empty DatosInsertar returns False before the database is touched, whereas the OleDb
        ' path treats the same input as success.
        If DatosInsertar.Rows.Count = 0 Then Return False

        Dim TodoOK As Boolean = False
        Dim bDestino As Boolean = True

        Dim Col As Integer
        Dim ContReg, ContRegMostrar As Integer
        Dim lngTotal, TotalRegistros As Long

        Dim curValor As Decimal = 0
        Dim fechValor As DateTime = #1/1/1900#
        Dim txtValor As String = ""
        Dim bytValor(0) As Byte

        ' With BorrarTabla, every row of the table is deleted through Ejecuta before
        ' fnc_CierraConexion(True) is called.
        If BorrarTabla Then
            Ejecuta("DELETE * FROM " & Tabla, Ubicacion)
        End If
        fnc_CierraConexion(True)

        Return TodoOK
    End Function
#End Region


#Region "Mezclar Registros"

    Public Shared Function fnc_MezclarRegistrosNuevos(ByVal Tabla As String, _
                                                        ByVal DatosInsertar As DataTable, _
                                                        ByVal UbicacionDestino As String, _
                                                        ByVal UtilizarDAO As Boolean, _
                                                        ByVal EtiquetaInformativa As String, _
                                                        ByVal InsertarTextoLblFIC As Mantenimiento.Set_lblFICTextCallback, _
                                                        Optional ByVal InsertarTextoTxtFIC As Mantenimiento.Set_txtFICTextCallback = Nothing) _
                                                        As Boolean
        ' The connection check works as in fnc_InsertarRegistrosNuevos: reuse the open slot for
        ' the same data source, otherwise open a connection and return False if that fails.
        MantenerConexion = True
        Dim Q_AbreConexion As Boolean = True
        Dim Accion As Boolean
        prc_CompruebaEjecucionTimer(fnc_NumeroConn(UbicacionDestino))
        If Conexion(fnc_NumeroConn(UbicacionDestino)) IsNot Nothing AndAlso _
            V_EstadoConexion(fnc_NumeroConn(UbicacionDestino)) <> ConnectionState.Closed AndAlso _
            Conexion(fnc_NumeroConn(UbicacionDestino)).DataSource.ToUpper = _
            UbicacionDestino.ToUpper Then
            Q_AbreConexion = False
        Else
            If Not fnc_AbreConexionBBDD(UbicacionDestino) Then
                Return False
            End If
        End If

        Try
            Dim Datos As String
            Dim DS As DataSet
            Dim DT As DataTable
            Dim DAUX As DataTable
            Dim DR As DataRow
            Dim DA As OleDbDataAdapter
            Dim Claves As String

            DS = New DataSet
            DT = New DataTable
            DAUX = New DataTable

            ' This schema-only fill with AddWithKey serves only to learn the table's primary key
            ' columns. The second fill below loads every stored row into DT so the incoming keys
            ' can be searched against it.
            Datos = "SELECT * FROM " & Tabla & " WHERE 0=NULL;"
            DA = New OleDbDataAdapter(Datos, Conexion(fnc_NumeroConn(UbicacionDestino)))
            DA.MissingSchemaAction = MissingSchemaAction.AddWithKey
            DA.Fill(DS, Tabla)

            Datos = "SELECT * FROM " & Tabla
            DA = New OleDbDataAdapter(Datos, Conexion(fnc_NumeroConn(UbicacionDestino)))
            DA.Fill(DT)

            If InsertarTextoLblFIC IsNot Nothing Then
                InsertarTextoLblFIC(String.Format("{0} (revisando)", EtiquetaInformativa, DatosInsertar.Rows.Count))
            End If
            If InsertarTextoTxtFIC IsNot Nothing Then
                InsertarTextoTxtFIC(String.Format("    {0} Registro/s", DatosInsertar.Rows.Count))
            End If
            ' Inserta los Datos que no existen

            DAUX.TableName = Tabla
            ' Clone copies only the structure of DatosInsertar, so DAUX starts empty with the
            ' incoming columns and receives only the rows chosen below.
            DAUX = DatosInsertar.Clone


            ' An empty destination needs no key search, so every incoming row is copied.
            If DT.Rows.Count > 0 Then
                '' Si hay registros rellenos - Buscamos los que hay que insertar
                For Each DR In DatosInsertar.Rows
                    Claves = ""
                    ' The key columns come from DS, which was filled with AddWithKey. A table
                    ' without a primary key leaves Claves empty, and every row is inserted.
                    For Each dc As DataColumn In DS.Tables(0).PrimaryKey
                        Claves &= "[" & dc.ColumnName & "] = "

                        ' Numeric keys are written bare and formatted with the invariant culture,
                        ' so a key of 2.5 stays "2.5" rather than the Spanish "2,5", which the
                        ' filter expression would not read as one number. Any other type is
                        ' quoted, with single quotes doubled. For a key of COD (Int32) and SERIE
                        ' (String) and a row with 12 and A, the text becomes "[COD] = 12 AND
                        ' [SERIE] = 'A' AND ".
                        Select Case dc.DataType.FullName
                            Case "System.Int64", "System.Int32", "System.Integer", "System.Int16", "System.Long", "System.Byte", "System.Decimal", "System.Double", "System.Single"
                                Claves &= Convert.ToString(DR.Item(dc.ColumnName), Globalization.CultureInfo.InvariantCulture)
                            Case Else
                                Claves &= "'" & DR.Item(dc.ColumnName).ToString.Replace("'", "''") & "'"
                        End Select
                        Claves &= " AND "
                    Next
                    ' Left removes the final "AND " before DT.Select looks for a stored row with
                    ' the same key, and only rows with no match are imported. For example, with
                    ' COD 1 and 2 stored and COD 2 and 3 incoming, only COD 3 is passed on.
                    If Claves = "" OrElse DT.Select(Left(Claves, Len(Claves) - 4)).Count = 0 Then
                        ' En caso de que no le preguntamos si quiere Insertar o Actualizar.
                        DAUX.ImportRow(DR)
                    End If
                Next
            Else
                '' Si no hay registros rellenos los insertamos todos
                DAUX = DatosInsertar.Copy
            End If

            ' fnc_InsertarRegistrosNuevos checks and opens the connection again on its own and
            ' calls fnc_CierraConexion(False) before returning. Its result becomes this method's
            ' result, and the text-box callback is not passed on.
            Accion = fnc_InsertarRegistrosNuevos(Tabla, _
                                                 DAUX, _
                                                 UbicacionDestino, _
                                                 UtilizarDAO, _
                                                 EtiquetaInformativa, _
                                                 InsertarTextoLblFIC)

            DS.Dispose()
            DAUX.Dispose()

            DA.Dispose()

            DT.Dispose()

        Catch ex As Exception
            ' On any exception the connection is closed and the flag lowered here, then False is
            ' returned without reaching the common exit below.
            Debug.Print("fnc_MezclarRegistrosNuevos " & ex.ToString)
            prc_EscribirTraza(" Error fnc_MezclarRegistrosNuevos: " & Tabla & " " & ex.ToString)
            fnc_CierraConexion(False)
            MantenerConexion = False
            Return False
        End Try
        fnc_CierraConexion(False)
        MantenerConexion = False
        Return Accion
    End Function

    Public Shared Function fnc_SobreescribirRegistrosNuevos(ByVal Tabla As String, _
                                                        ByVal DatosInsertar As DataTable, _
                                                        ByVal UbicacionDestino As String, _
                                                        ByVal UtilizarDAO As Boolean, _
                                                        ByVal EtiquetaInformativa As String, _
                                                        ByVal InsertarTextoLblFIC As Mantenimiento.Set_lblFICTextCallback, _
                                                        Optional ByVal InsertarTextoTxtFIC As Mantenimiento.Set_txtFICTextCallback = Nothing) _
                                                        As Boolean
        ' Replaces stored rows that share a primary key with incoming ones and keeps the rest. It
        ' snapshots the table, deletes every row, inserts DatosInsertar, and then re-inserts the
        ' old rows whose key is absent from DatosInsertar. With COD 1 (A) and 2 (B) stored and COD
        ' 2 (B2) and 3 (C) incoming, the table ends with 1 A, 2 B2 and 3 C.
        MantenerConexion = True
        Dim Q_AbreConexion As Boolean = True
        Dim Accion As Boolean
        Dim DAUX As DataTable = New DataTable
        prc_CompruebaEjecucionTimer(fnc_NumeroConn(UbicacionDestino))
        If Conexion(fnc_NumeroConn(UbicacionDestino)) IsNot Nothing AndAlso _
            V_EstadoConexion(fnc_NumeroConn(UbicacionDestino)) <> ConnectionState.Closed AndAlso _
            Conexion(fnc_NumeroConn(UbicacionDestino)).DataSource.ToUpper = _
            UbicacionDestino.ToUpper Then
            Q_AbreConexion = False
        Else
            If Not fnc_AbreConexionBBDD(UbicacionDestino) Then
                Return False
            End If
        End If
        Try
            ' When DatosInsertar is empty, nothing is deleted and Accion keeps its default False,
            ' so False is returned.
            If DatosInsertar.Rows.Count > 0 Then
                Dim Datos As String
                Dim DS As DataSet
                Dim DT As DataTable
                Dim DR As DataRow
                Dim DA As OleDbDataAdapter
                Dim Claves As String

                DS = New DataSet
                DT = New DataTable

                Datos = "SELECT * FROM " & Tabla & " WHERE 0=NULL;"
                DA = New OleDbDataAdapter(Datos, Conexion(fnc_NumeroConn(UbicacionDestino)))
                DA.MissingSchemaAction = MissingSchemaAction.AddWithKey
                DA.Fill(DS, Tabla)

                ' DT must be filled before the DELETE below, because it is the only copy of the
                ' old rows that are put back afterwards.
                Datos = "SELECT * FROM " & Tabla
                DA = New OleDbDataAdapter(Datos, Conexion(fnc_NumeroConn(UbicacionDestino)))
                DA.Fill(DT)

                If InsertarTextoLblFIC IsNot Nothing Then
                    InsertarTextoLblFIC(String.Format("{0} (revisando)", EtiquetaInformativa, DatosInsertar.Rows.Count))
                End If
                If InsertarTextoTxtFIC IsNot Nothing Then
                    InsertarTextoTxtFIC(String.Format("    {0} Registro/s", DatosInsertar.Rows.Count))
                End If

                ' Elimino los Datos de Esa Tabla
                Using comando As New OleDb.OleDbCommand
                    comando.Connection = Conexion(fnc_NumeroConn(UbicacionDestino))
                    comando.CommandText = "DELETE FROM " & Tabla
                    comando.ExecuteNonQuery()
                End Using

                ' Each call to fnc_InsertarRegistrosNuevos checks and, when needed, reopens the
                ' connection itself and closes it at its end. The second call below therefore does
                ' not depend on the first leaving the connection open.
                Accion = fnc_InsertarRegistrosNuevos(Tabla, _
                                                     DatosInsertar, _
                                                     UbicacionDestino, _
                                                     UtilizarDAO, _
                                                     EtiquetaInformativa, _
                                                     InsertarTextoLblFIC)

                DAUX.TableName = Tabla
                ' DAUX takes the structure of DatosInsertar, and ImportRow copies the old rows by
                ' column name, so old columns that DatosInsertar lacks are not written back.
                DAUX = DatosInsertar.Clone
                If DT.Rows.Count > 0 Then
                    For Each DR In DT.Rows
                        Claves = ""
                        ' The key filter is built from each old row just as in
                        ' fnc_MezclarRegistrosNuevos, but it is searched in DatosInsertar, so an
                        ' old row is kept only when no incoming row has the same key. With no
                        ' primary key the filter stays empty and every old row is re-inserted
                        ' alongside the incoming ones.
                        For Each dc As DataColumn In DS.Tables(0).PrimaryKey
                            Claves &= "[" & dc.ColumnName & "] = "
                            Select Case dc.DataType.FullName
                                Case "System.Int64", "System.Int32", "System.Integer", "System.Int16", "System.Long", "System.Byte", "System.Decimal", "System.Double", "System.Single"
                                    Claves &= Convert.ToString(DR.Item(dc.ColumnName), Globalization.CultureInfo.InvariantCulture)
                                Case Else
                                    Claves &= "'" & DR.Item(dc.ColumnName).ToString.Replace("'", "''") & "'"
                            End Select
                            Claves &= " AND "
                        Next
                        If Claves = "" OrElse DatosInsertar.Select(Left(Claves, Len(Claves) - 4)).Count = 0 Then
                            ' Rows imported from DT keep their Unchanged state, and
                            ' fnc_InsertarRegistrosNuevos marks them as Added before writing.
                            DAUX.ImportRow(DR)
                        End If
                    Next
                End If

                ' And, unlike AndAlso, evaluates both sides, so the old rows are written back even
                ' when the first insert reported failure. The result is True only if both inserts
                ' succeeded.
                Accion = Accion And fnc_InsertarRegistrosNuevos(Tabla, _
                                                     DAUX, _
                                                     UbicacionDestino, _
                                                     UtilizarDAO, _
                                                     EtiquetaInformativa, _
                                                     InsertarTextoLblFIC)

                DS.Dispose()
                DAUX.Dispose()

                DA.Dispose()

                DT.Dispose()

            End If

        Catch ex As Exception
            Debug.Print("fnc_SobreescribirRegistrosNuevos " & ex.ToString)
            prc_EscribirTraza(" Error fnc_SobreescribirRegistrosNuevos: " & Tabla & " " & ex.ToString)
            fnc_CierraConexion(False)
            MantenerConexion = False
            Return False
        End Try
        fnc_CierraConexion(False)
        MantenerConexion = False
        Return Accion
    End Function

#End Region

#Region "Alta Columna"
    Public Shared Function fnc_AñadirColumna(ByVal Tabla As String, ByVal Columna As String, ByVal TipoDato As String, ByVal ValorDefecto As String, ByVal UbicacionDestino As String) As Boolean
        ' The command joins ActualTransaccion, which is how fnc_ActualizarBBDDGeneral makes it
        ' part of its transaction. The text is built raw, so ("F_USU", "VREUSU", "INTEGER", "0")
        ' becomes "ALTER TABLE F_USU ADD VREUSU INTEGER DEFAULT 0". Any exception gives False with
        ' no detail.
        Dim Comando As OleDbCommand = Conexion(fnc_NumeroConn(UbicacionDestino)).CreateCommand
        Comando.Connection = Conexion(fnc_NumeroConn(UbicacionDestino))
        Comando.Transaction = ActualTransaccion

        Try
            Comando.CommandText = "ALTER TABLE " & Tabla & " ADD " & Columna & " " & TipoDato & " DEFAULT " & ValorDefecto
            Comando.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function fnc_ValorDefectoColumna(ByVal Tabla As String, ByVal Columna As String, ByVal ValorDefecto As String, ByVal UbicacionDestino As String) As Boolean
        ' There is no WHERE, so every row gets ValorDefecto, as in "UPDATE F_USU SET VREUSU = 0".
        ' The value is inserted as raw SQL, so a text value must already carry its quotes. The
        ' command also joins ActualTransaccion, and any exception gives False.
        Dim Comando As OleDbCommand = Conexion(fnc_NumeroConn(UbicacionDestino)).CreateCommand
        Comando.Connection = Conexion(fnc_NumeroConn(UbicacionDestino))
        Comando.Transaction = ActualTransaccion

        Try
            Comando.CommandText = "UPDATE " & Tabla & " SET " & Columna & " = " & ValorDefecto
            Comando.ExecuteNonQuery()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

    Public Shared Sub prc_EscribirTraza(ByVal Traza As String)

    End Sub

    Public Shared Function fnc_CopiaBD(ByVal E_FichOrigen As String, ByVal E_FichDestino As String) As Boolean
        ' Any exception from FileCopy, such as a missing source, is turned into False.
        Try
            FileCopy(E_FichOrigen, E_FichDestino)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Shared Sub prc_CompruebaEjecucionDataReader()
        ' Waits in a busy loop while EstoyEnEjecucionDataReader stays True, for at most about one
        ' second by the Stopwatch, and then returns whether or not the flag has cleared.
        If EstoyEnEjecucionDataReader Then
            Dim sw As Stopwatch
            sw = New Stopwatch
            sw.Start()
            While EstoyEnEjecucionDataReader And sw.ElapsedMilliseconds < 1000
                Debug.Print("Estoy ejecución data reader")
            End While
        End If
    End Sub

    Public Shared Function fnc_ActualizarBBDDGeneral(ByVal Ubicacion As String) As Boolean
        Dim Hecho As Boolean = True
        Dim ColumnasTablas As Collection

        ' The existing columns of F_USU are read from E_Gene before the transaction starts. Each
        ' column is added only when missing, so running this again skips columns already present.
        ColumnasTablas = Mantenimiento.LeerDatosDefectoTabla("F_USU", E_Gene)
        Try
            IniciaTransaccion(Ubicacion)
            ' Añadimos Columnas a la Tabla
            '   1. Código de alta Sincronos
            '   2. código de modificación Sincronos
            If Not ColumnasTablas.Contains("VREUSU") Then
                ' Each step runs only while Hecho is still True, so the first failure skips every
                ' later step.
                If Hecho Then Hecho = Hecho And fnc_AñadirColumna("F_USU", "VREUSU", "INTEGER", "0", E_Gene)
                If Hecho Then Hecho = Hecho And fnc_ValorDefectoColumna("F_USU", "VREUSU", "0", E_Gene)
            End If
            If Not ColumnasTablas.Contains("MCOUSU") Then
                If Hecho Then Hecho = Hecho And fnc_AñadirColumna("F_USU", "MCOUSU", "INTEGER", "0", E_Gene)
                If Hecho Then Hecho = Hecho And fnc_ValorDefectoColumna("F_USU", "MCOUSU", "0", E_Gene)
            End If

        Catch ex As Exception
            ' An exception, including one from IniciaTransaccion, counts as failure, and the
            ' Finally block still calls FinTransaccion.
            Hecho = False
        Finally
            ' FinTransaccion receives Hecho, so the outcome of the steps decides how the
            ' transaction is ended.
            FinTransaccion(Hecho, True)
        End Try

        Return Hecho
    End Function

    Public Shared Function fnc_ActualizarEmpresaVersion(ByVal Ubicacion As String, ByVal Version As Integer) As Boolean
        Dim Hecho As Boolean = True
        ' Versions 2 to 6 each run their own upgrade; any other number does nothing and returns
        ' True.
        Select Case Version
            Case 2
                Hecho = fnc_ActualizarEmpresaVersion2(Ubicacion)
            Case 3
                Hecho = fnc_ActualizarEmpresaVersion3(Ubicacion)
            Case 4
                Hecho = fnc_ActualizarEmpresaVersion4(Ubicacion)
            Case 5
                Hecho = fnc_ActualizarEmpresaVersion5(Ubicacion)
            Case 6
                Hecho = fnc_ActualizarEmpresaVersion6(Ubicacion)
        End Select
        Return Hecho
    End Function

End Class
