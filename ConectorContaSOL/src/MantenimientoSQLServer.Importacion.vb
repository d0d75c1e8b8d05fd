' Loads rows from an in-memory DataTable into a SQL Server table through SqlBulkCopy, in three
' modes: plain insert, insert of only the rows whose primary key is not yet in the table, and
' overwrite, where incoming rows replace existing rows with the same key. All three work on the
' class-level connection. Each one sets MantenerConexion, reuses Conexion when it is already open
' on the database named by UbicacionDestino and otherwise opens it, and ends with
' fnc_CierraConexion(False). The merge and overwrite modes read the table's key schema and its
' current rows, compare keys in memory with DataTable.Select filters, and then pass the chosen
' rows to fnc_InsertarRegistrosNuevos, which does the actual write. Errors are printed to the
' debug output and reported only as a False result.
Imports System.Data.SqlClient
Imports C1.Win.C1FlexGrid
Imports alnoMex_NetTxt2012
Partial Public Class MantenimientoSQLServer
    ''' <summary>
    ''' Returns True when DatosInsertar is empty (nothing is written) or when the bulk copy
    ''' finishes. Returns False when the connection cannot be opened or any step throws.
    ''' </summary>
    Public Shared Function fnc_InsertarRegistrosNuevos(Tabla As String, DatosInsertar As DataTable, UbicacionDestino As String, EtiquetaInformativa As String, ByVal InsertarTextoLblFIC As Mantenimiento.Set_lblFICTextCallback, Optional ByVal InsertarTextoTxtFIC As Mantenimiento.Set_txtFICTextCallback = Nothing) As Boolean

        Dim bolRet As Boolean
        Dim bolAbrioConexion As Boolean = True
        MantenerConexion = True
        '---------------------------
        'ABRO CONEXION A LA BASE DE DATOS
        '---------------------------
        If Conexion Is Nothing = False AndAlso V_EstadoConexion <> ConnectionState.Closed AndAlso Conexion.Database.ToUpper = UbicacionDestino.ToUpper Then
            bolAbrioConexion = False
        Else
            If fnc_AbreConexionBBDD(UbicacionDestino, 1) = False Then
                Return False
            End If
        End If
        '---------------------------
        'INSERTO DATOS EN LA BBDD
        '---------------------------
        Try
            '---------------------------
            'COMPRUEBO QUE EXISTE ALGUN REGISTRO QUE IMPORTAR
            '---------------------------
            If DatosInsertar.Rows.Count > 0 Then
                Dim dstDatosDestino As New DataSet, strSQL As String, AdaptadorDestino As SqlDataAdapter
                Dim SBC As SqlBulkCopy, DC As DataColumn
                '---------------------------
                'PRIMERO HAGO UNA CONSULTA DE LOS DATOS ACTUALES DE LA BASE DE DATOS (IMPORTANTE NO REFRESCAR DATOS SI REGISTROS ARRASTRADOS FICHEROS)
                '---------------------------
                strSQL = "SELECT * FROM " & Tabla & " WHERE 0=NULL;"
                ' The WHERE 0=NULL condition is never true, so the fill returns no rows, only the
                ' column layout; AddWithKey also loads the primary key that Merge uses below.
                AdaptadorDestino = New SqlDataAdapter(strSQL, Conexion)
                AdaptadorDestino.MissingSchemaAction = MissingSchemaAction.AddWithKey
                AdaptadorDestino.Fill(dstDatosDestino, Tabla)
                '---------------------------
                'METO LOS DATOS QUE QUIERO IMPORTAR
                '---------------------------
                If InsertarTextoLblFIC Is Nothing = False Then
                    InsertarTextoLblFIC.Invoke(String.Format("{0} (escribiendo {1} registro/s)", EtiquetaInformativa, DatosInsertar.Rows.Count))
                End If
                If InsertarTextoTxtFIC Is Nothing = False Then
                    InsertarTextoTxtFIC.Invoke(String.Format("    {0} Registro/s", DatosInsertar.Rows.Count))
                End If
                ' Merge copies the incoming rows into the empty destination-shaped table.
                ' MissingSchemaAction.Ignore drops incoming columns the table lacks, and because
                ' the target carries the primary key, incoming rows that share a key end up as one
                ' row.
                dstDatosDestino.Tables(0).Merge(DatosInsertar, False, MissingSchemaAction.Ignore)
                dstDatosDestino.Tables(0).TableName = Tabla
                ' When EnTransaccion is set, the bulk copy joins ActualTransaccion, so its rows
                ' commit or roll back with that transaction.
                SBC = New SqlClient.SqlBulkCopy(Conexion, SqlClient.SqlBulkCopyOptions.Default, If(EnTransaccion, ActualTransaccion, Nothing))
                Try
                    SBC.DestinationTableName = Tabla
                    ' A value of 0 removes the time limit, so large imports are not cut off by the
                    ' default 30-second bulk copy timeout.
                    SBC.BulkCopyTimeout = 0
                    ' Every column of the destination schema is mapped by name, so the column
                    ' order in DatosInsertar does not matter.
                    For Each DC In dstDatosDestino.Tables(0).Columns
                        SBC.ColumnMappings.Add(DC.ColumnName, DC.ColumnName)
                    Next

                    SBC.WriteToServer(dstDatosDestino.Tables(0))
                Finally
                    SBC.Close()

                    dstDatosDestino.Dispose()
                    AdaptadorDestino.Dispose()
                End Try
            End If
            bolRet = True

        Catch ex As Exception
            Debug.Print("fnc_InsertarRegistrosNuevos " & ex.ToString)
            bolRet = False
        End Try
        fnc_CierraConexion(False)
        MantenerConexion = False
        Return bolRet
    End Function

    ''' <summary>
    ''' Inserts only the incoming rows whose primary key is not yet in the table; rows with an
    ''' existing key are skipped, not updated. Returns the result of fnc_InsertarRegistrosNuevos, or
    ''' False if an earlier step throws.
    ''' </summary>
    Public Shared Function fnc_MezclarRegistrosNuevos(Tabla As String, DatosInsertar As DataTable, UbicacionDestino As String, EtiquetaInformativa As String, ByVal InsertarTextoLblFIC As Mantenimiento.Set_lblFICTextCallback, Optional ByVal InsertarTextoTxtFIC As Mantenimiento.Set_txtFICTextCallback = Nothing) As Boolean
        Dim bolRet As Boolean
        Dim bolAbrioConexion As Boolean = True
        MantenerConexion = True
        '---------------------------
        'ABRO CONEXION A LA BASE DE DATOS
        '---------------------------
        If Conexion Is Nothing = False AndAlso V_EstadoConexion <> ConnectionState.Closed AndAlso Conexion.Database.ToUpper = UbicacionDestino.ToUpper Then
            bolAbrioConexion = False
        Else
            If fnc_AbreConexionBBDD(UbicacionDestino, 1) = False Then
                Return False
            End If
        End If
        '---------------------------
        'MEZCLO DATOS EN LA BBDD
        '---------------------------
        Try
            Dim dstDatosDestino As New DataSet, dstDatosExistentes As New DataTable, dstDatosFuturos As New DataTable, strSQL As String, AdaptadorDestino As SqlDataAdapter
            ' This schema-only fill, with keys, supplies the PrimaryKey columns that drive the key
            ' comparison below.
            strSQL = "SELECT * FROM " & Tabla & " WHERE 0=NULL;"
            AdaptadorDestino = New SqlDataAdapter(strSQL, Conexion)
            AdaptadorDestino.MissingSchemaAction = MissingSchemaAction.AddWithKey
            AdaptadorDestino.Fill(dstDatosDestino, Tabla)

            ' Every current row of the table is loaded into memory so that each incoming row can
            ' be checked against it.
            strSQL = "SELECT * FROM " & Tabla
            AdaptadorDestino = New SqlDataAdapter(strSQL, Conexion)
            AdaptadorDestino.Fill(dstDatosExistentes)

            If InsertarTextoLblFIC Is Nothing = False Then
                InsertarTextoLblFIC.Invoke(String.Format("{0} (revisando)", EtiquetaInformativa, DatosInsertar.Rows.Count))
            End If
            If InsertarTextoTxtFIC Is Nothing = False Then
                InsertarTextoTxtFIC.Invoke(String.Format("    {0} Registro/s", DatosInsertar.Rows.Count))
            End If
            dstDatosFuturos.TableName = Tabla
            ' Clone copies the columns of DatosInsertar but none of its rows; rows are added only
            ' by the ImportRow below.
            dstDatosFuturos = DatosInsertar.Clone()

            If dstDatosExistentes.Rows.Count > 0 Then
                Dim DR2 As DataRow
                For Each DR2 In DatosInsertar.Rows
                    Dim strFiltro As String = ""
                    ' Builds one equality term per primary key column, each followed by " AND ".
                    ' Numeric keys are written unquoted in invariant culture; any other type is
                    ' quoted, with single quotes doubled. Example: Id (Int32) = 5 and Codigo
                    ' (String) = O'Neil give "[Id] = 5 AND [Codigo] = 'O''Neil' AND ", and cutting
                    ' the last four characters leaves "[Id] = 5 AND [Codigo] = 'O''Neil' ".
                    For Each PK In dstDatosDestino.Tables(0).PrimaryKey
                        strFiltro &= "[" & PK.ColumnName & "] = "
                        Select Case PK.DataType.FullName
                            Case "System.Int16", "System.Integer", "System.Int64", "System.Int32", "System.Long", "System.Byte", "System.Decimal", "System.Double", "System.Single"
                                strFiltro &= Convert.ToString(DR2(PK.ColumnName), Globalization.CultureInfo.InvariantCulture)
                            Case Else
                                strFiltro &= "'" & DR2(PK.ColumnName).ToString().Replace("'", "''") & "'"
                        End Select
                        strFiltro &= " AND "
                    Next
                    ' A row is kept when no existing row matches its full key. If the table has no
                    ' primary key, the filter stays empty and every incoming row is kept.
                    If strFiltro = "" OrElse dstDatosExistentes.Select(Left(strFiltro, Len(strFiltro) - 4)).Count = 0 Then
                        dstDatosFuturos.ImportRow(DR2)
                    End If
                Next
            Else
                ' With an empty table there is nothing to compare against, so all incoming rows go
                ' on to the insert.
                dstDatosFuturos = DatosInsertar.Copy()
            End If

            ' The insert runs even when no row survived the filter; it then writes nothing and
            ' returns True. Only the label callback is passed on.
            bolRet = fnc_InsertarRegistrosNuevos(Tabla, dstDatosFuturos, UbicacionDestino, EtiquetaInformativa, InsertarTextoLblFIC)

            dstDatosDestino.Dispose()
            dstDatosFuturos.Dispose()
            AdaptadorDestino.Dispose()
            dstDatosExistentes.Dispose()
        Catch ex As Exception
            Debug.Print("fnc_MezclarRegistrosNuevos " & ex.ToString)
            bolRet = False
        End Try
        fnc_CierraConexion(False)
        MantenerConexion = False
        Return bolRet
    End Function

    ''' <summary>
    ''' Leaves the table holding every incoming row plus each earlier row whose primary key is not
    ''' among the incoming rows. When DatosInsertar is empty, nothing is touched and the function
    ''' returns False, because bolRet is set only inside the row-count check.
    ''' </summary>
    Public Shared Function fnc_SobreescribirRegistrosNuevos(Tabla As String, DatosInsertar As DataTable, UbicacionDestino As String, EtiquetaInformativa As String, ByVal InsertarTextoLblFIC As Mantenimiento.Set_lblFICTextCallback, Optional ByVal InsertarTextoTxtFIC As Mantenimiento.Set_txtFICTextCallback = Nothing) As Boolean
        Dim bolRet As Boolean
        Dim bolAbrioConexion As Boolean = True
        MantenerConexion = True
        Dim dstDatosDestinoSinFiltroRepetidos As New DataTable
        '---------------------------
        'ABRO CONEXION A LA BASE DE DATOS
        '---------------------------
        If Conexion Is Nothing = False AndAlso V_EstadoConexion <> ConnectionState.Closed AndAlso Conexion.Database.ToUpper = UbicacionDestino.ToUpper Then
            bolAbrioConexion = False
        Else
            If fnc_AbreConexionBBDD(UbicacionDestino, 1) = False Then
                Return False
            End If
        End If
        '---------------------------
        'SOBREESCRIBO DATOS EN LA BBDD
        '---------------------------
        Try
            '---------------------------
            'COMPRUEBO QUE EXISTE ALGUN REGISTRO QUE IMPORTAR
            '---------------------------
            If DatosInsertar.Rows.Count > 0 Then
                Dim dstDatosDestino As New DataSet, dstDatosExistentes As New DataTable, strSQL As String, AdaptadorDestino As SqlDataAdapter
                '---------------------------
                'PRIMERO BORRO LOS DATOS LA BASE DE DATOS
                '---------------------------
                strSQL = "SELECT * FROM " & Tabla & " WHERE 0=NULL;"
                AdaptadorDestino = New SqlDataAdapter(strSQL, Conexion)
                AdaptadorDestino.MissingSchemaAction = MissingSchemaAction.AddWithKey
                AdaptadorDestino.Fill(dstDatosDestino, Tabla)
                strSQL = "SELECT * FROM " & Tabla
                AdaptadorDestino = New SqlDataAdapter(strSQL, Conexion)
                ' The current rows are read before the DELETE below, so after the delete this
                ' snapshot is the only source for the rows that are written back.
                AdaptadorDestino.Fill(dstDatosExistentes)
                If InsertarTextoLblFIC Is Nothing = False Then
                    InsertarTextoLblFIC.Invoke(String.Format("{0} (revisando)", EtiquetaInformativa, DatosInsertar.Rows.Count))
                End If
                If InsertarTextoTxtFIC Is Nothing = False Then
                    InsertarTextoTxtFIC.Invoke(String.Format("    {0} Registro/s", DatosInsertar.Rows.Count))
                End If
                Using DC2 As New SqlCommand
                    DC2.Connection = Conexion
                    DC2.CommandText = "DELETE FROM " & Tabla
                    DC2.ExecuteNonQuery()
                End Using
                ' The incoming rows are written first. Its result is later combined with the
                ' second insert using And, which evaluates both sides, so the second insert runs
                ' even when this one fails.
                bolRet = fnc_InsertarRegistrosNuevos(Tabla, DatosInsertar, UbicacionDestino, EtiquetaInformativa, InsertarTextoLblFIC)
                dstDatosDestinoSinFiltroRepetidos.TableName = Tabla
                dstDatosDestinoSinFiltroRepetidos = DatosInsertar.Clone()
                Dim DR2 As DataRow
                If dstDatosExistentes.Rows.Count > 0 Then
                    ' The roles are reversed from fnc_MezclarRegistrosNuevos: each earlier row is
                    ' looked up among the incoming rows, with the same filter format. A key column
                    ' that is missing from DatosInsertar makes Select throw, which ends in the
                    ' Catch with False.
                    For Each DR2 In dstDatosExistentes.Rows
                        Dim strFiltro As String = ""
                        For Each PK In dstDatosDestino.Tables(0).PrimaryKey
                            strFiltro &= "[" & PK.ColumnName & "] = "
                            Select Case PK.DataType.FullName
                                Case "System.Int16", "System.Integer", "System.Int64", "System.Int32", "System.Long", "System.Byte", "System.Decimal", "System.Double", "System.Single"
                                    strFiltro &= Convert.ToString(DR2(PK.ColumnName), Globalization.CultureInfo.InvariantCulture)
                                Case Else
                                    strFiltro &= "'" & DR2(PK.ColumnName).ToString().Replace("'", "''") & "'"
                            End Select
                            strFiltro &= " AND "
                        Next
                        ' An earlier row is kept only if no incoming row has its key. With no
                        ' primary key the filter is empty, so every earlier row is written back
                        ' alongside the incoming rows.
                        If strFiltro = "" OrElse DatosInsertar.Select(Left(strFiltro, Len(strFiltro) - 4)).Count = 0 Then
                            dstDatosDestinoSinFiltroRepetidos.ImportRow(DR2)
                        End If
                    Next
                End If

                ' The method succeeds only when both inserts succeed.
                bolRet = bolRet And fnc_InsertarRegistrosNuevos(Tabla, dstDatosDestinoSinFiltroRepetidos, UbicacionDestino, EtiquetaInformativa, InsertarTextoLblFIC)

                dstDatosDestino.Dispose()
                dstDatosDestinoSinFiltroRepetidos.Dispose()
                AdaptadorDestino.Dispose()
                dstDatosExistentes.Dispose()
            End If

        Catch ex As Exception
            Debug.Print("fnc_SobreescribirRegistrosNuevos " & ex.ToString)
            bolRet = False
        End Try
        fnc_CierraConexion(False)
        MantenerConexion = False
        Return bolRet
    End Function
End Class
