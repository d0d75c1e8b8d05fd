Imports System.Data.SqlClient
Imports A2ComunesReporting

Partial Public Class MantenimientoSQLServer


#Region "BorrarRegSel  ******************************************************"

    ''' <summary>
    ''' Borra los registros que cumplan las condiciones de una sentencia select. 
    ''' Dicha sentencia debe de tener WHERE y puede contener uniones.
    ''' </summary>
    ''' <param name="Seleccion">Sentencia select a ejecutar. Si no se desea borrar todos los registros debe contener la cláusula where.</param>
    ''' <param name="Ubicacion">Ubicación de la base de datos</param>
    ''' <returns>Devuelve True si se ha ejecutado correctamente</returns>
    ''' <remarks></remarks>
    Public Shared Function BorrarRegSel(ByVal Seleccion As String, ByVal Ubicacion As String) As Boolean

        MantenerConexion = True

        Dim NombreTabla As String = ""
        Dim daTabla As New SqlDataAdapter
        Dim dsTabla As New DataSet
        Dim AbrioConexion As Boolean = True
        Static ReintentoBorrado As Boolean

        'Si hay alguna conexión abierta y es la misma de la que se desea comprobar su tabla no la abro y cierro 
        If Conexion IsNot Nothing AndAlso V_EstadoConexion <> ConnectionState.Closed AndAlso
            Conexion.Database.ToUpper = Ubicacion.ToUpper() Then
            AbrioConexion = False
        Else
            If fnc_AbreConexionBBDD(Ubicacion, 1) = False Then Return False
        End If

        Try
            NombreTabla = Mantenimiento.fnc_ExtraeNombreTabla(Seleccion)
            daTabla = New SqlDataAdapter(Seleccion, Conexion)
            If EnTransaccion Then daTabla.SelectCommand.Transaction = ActualTransaccion
            daTabla.FillSchema(dsTabla, SchemaType.Source, NombreTabla)
            daTabla.MissingSchemaAction = MissingSchemaAction.AddWithKey
            daTabla.Fill(dsTabla, NombreTabla)
            If dsTabla.Tables.Count > 0 AndAlso dsTabla.Tables(0).Rows.Count > 0 Then
                If dsTabla.Tables(NombreTabla).PrimaryKey.Count() = 0 Then
                    Mensajes.msgTexto("No se puede ejecutar el procedimiento BorrarRegSel si la tabla no contiene claves principales", 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
                    Return False
                End If
                'Aquí se crea el comando de borrado. 
                daTabla.DeleteCommand = fnc_CreaDeleteCommand(NombreTabla, dsTabla.Tables(NombreTabla), Ubicacion)
                If EnTransaccion Then daTabla.DeleteCommand.Transaction = ActualTransaccion
                'Se marcan para borrar todos los registros leídos
                For i = 0 To dsTabla.Tables(0).Rows.Count - 1
                    Dim CambiosDataRow As DataRow = dsTabla.Tables(0).Rows(i)
                    CambiosDataRow.Delete()
                Next i
                daTabla.Update(dsTabla, NombreTabla)
            End If
            Return True
        Catch ex0 As InvalidOperationException
            'A veces da el siguiente error, pero es correcto, no se borra (pq no existen los registros), y va bien al intentarlo de nuevo
            'ERROR: No se pudieron actualizar todos o parte de los registros, o se estaba utilizando una función de fila en lugar de una función de tabla. 
            'Comunique el problema al soporte técnico con toda la información que tenga sobre la situación.
            If ReintentoBorrado Then Return False
            Return fnc_Reintento(ReintentoBorrado, Function() BorrarRegSel(Seleccion, Ubicacion))
        Catch ex As Exception
            Return False
        Finally
            daTabla.Dispose()
            dsTabla.Dispose()
            fnc_CierraConexion(False)
            MantenerConexion = False
        End Try
    End Function

    ''' <summary>
    ''' Crea el comando de borrado de una tabla a partir de sus claves principales
    ''' </summary>
    ''' <param name="Tabla">Nombre de la tabla</param>
    ''' <param name="DbTabla">Tabla con las claves principales</param>
    ''' <param name="Ubicacion">Ubicación de la base de datos</param>
    ''' <returns>Devuelve el comando de borrado</returns>
    ''' <remarks></remarks>
    Public Shared Function fnc_CreaDeleteCommand(ByVal Tabla As String, ByVal DbTabla As DataTable, ByVal Ubicacion As String) As SqlCommand
        Dim WhereSQL As String = ""
        Dim ComandoBorrado As SqlCommand
        Dim i As Integer

        For i = 0 To DbTabla.PrimaryKey.Count() - 1
            WhereSQL &= "([" & DbTabla.PrimaryKey(i).ColumnName & "] = @" & DbTabla.PrimaryKey(i).ColumnName & ") AND "
        Next
        ComandoBorrado = New SqlCommand("DELETE FROM " & Tabla & " WHERE " & Left(WhereSQL, WhereSQL.Length - 4) & ";", Conexion)
        For cont As Integer = 0 To DbTabla.PrimaryKey.Count() - 1
            ComandoBorrado.Parameters.Add("@" & DbTabla.PrimaryKey(cont).ColumnName, fnc_SqlDBType(DbTabla.PrimaryKey(cont)), 0, DbTabla.PrimaryKey(cont).ColumnName)
        Next
        Return ComandoBorrado
    End Function


#End Region

#Region "EscribeRegistro  ***************************************************"

    ''' <summary>
    ''' Construye en memoria un dataset de la tabla indicada, con las columnas y restricciones
    ''' y llena con la colección de registros la tabla del dataset.
    ''' </summary>
    ''' <param name="Tabla">Nombre de la tabla.</param>
    ''' <param name="Registros">Colección de registros a guardar.</param>
    ''' <param name="Conexion">Conexión a la BBDD destino</param>
    ''' <param name="Seleccion">Sentencia de selección de los registros de la tabla.</param>
    ''' <param name="LimInferior">Límite inferior de la colección a considerar.</param>
    ''' <param name="LimSuperior">Límite superior de la colección a considerar.</param>
    ''' <param name="SelInsert">Fuerza el comando insert cuando se inserta un nuevo registro.</param>
    ''' <param name="SelUpdate">Fuerza el comando update cuando actualizar registros.</param>
    ''' <param name="Claves">Nombres de las columnas claves con las que se busca el registro a actualizar.</param>
    ''' <param name="TiposClave">Tipos de los datos de las distintas claves 0-Alfanumérico; 1-Numérico; 2-Fecha.</param>
    ''' <param name="barAUX">Barra de progreso que se actualiza en su propiedad .value. Es opcional.</param>
    ''' <param name="EtiquetaInformativa">Es el texto que se mostrará informativo de que tabla se está actualizando.</param>
    ''' <param name="InsertarTextoLblFIC">Función que se usa para escribir el texto informativo.</param>
    ''' <param name="RegistroActual">Indica el registro que se está actualizando.</param>
    ''' <param name="TotalRegistros">Indica el número de registros que se van a actualizar.</param>
    ''' <returns>Devuelve True si se ha ejecutado correctamente</returns>
    ''' <remarks>Se usa el comando bulkcopy para actualizar la base de datos destino.</remarks>
    Private Shared Function fnc_EscribeRegistros(ByVal Tabla As String, ByVal Registros As Collection,
     ByVal Conexion As SqlConnection, ByVal Seleccion As String,
     ByVal LimInferior As Integer, ByVal LimSuperior As Integer,
     ByVal SelInsert As String, ByVal SelUpdate As String,
     ByVal Claves() As String, ByVal TiposClave() As Integer,
     ByVal barAUX As ProgressBar, ByVal EtiquetaInformativa As String,
     ByVal InsertarTextoLblFIC As Mantenimiento.Set_lblFICTextCallback,
     ByRef RegistroActual As Integer, ByVal TotalRegistros As Integer) As Boolean

        Try
            'Si no se utiliza BulkCopy para escribir los registros la carga de los datos tarda mucho en la primera carga. 
            Dim Selupd As Boolean = (SelUpdate <> ""), IsUpdateRegistro As Boolean = False
            Dim daTabla As New SqlDataAdapter
            Dim daCommandBuilder As SqlCommandBuilder
            Dim dsTabla As New DataSet
            Dim auxStr As String = ""
            Dim TBD As New SqlCommand
            Dim borrados As Integer

            'Se borran los registros de la selección antes de escribirlos de nuevo.
            TBD = Conexion.CreateCommand()
            TBD.CommandText = Replace(Seleccion, "SELECT *", "DELETE", 1)
            If EnTransaccion Then TBD.Transaction = ActualTransaccion
            borrados = TBD.ExecuteNonQuery()

            dsTabla = New DataSet
            daTabla = New SqlDataAdapter(Seleccion, Conexion)
            If EnTransaccion Then daTabla.SelectCommand.Transaction = ActualTransaccion
            daTabla.MissingSchemaAction = MissingSchemaAction.AddWithKey
            daTabla.Fill(dsTabla, Tabla)
            daCommandBuilder = New SqlCommandBuilder(daTabla)

            daTabla.InsertCommand = daCommandBuilder.GetInsertCommand()
            If EnTransaccion Then daTabla.InsertCommand.Transaction = ActualTransaccion

            daTabla.UpdateCommand = daCommandBuilder.GetUpdateCommand()
            If EnTransaccion Then daTabla.UpdateCommand.Transaction = ActualTransaccion

            daTabla.InsertCommand.CommandText = SelInsert
            If Selupd Then daTabla.UpdateCommand.CommandText = SelUpdate

            daTabla.InsertCommand.Parameters.Clear()
            If Selupd Then daTabla.UpdateCommand.Parameters.Clear()

            For i As Integer = LimInferior To LimSuperior
                If InsertarTextoLblFIC IsNot Nothing Then InsertarTextoLblFIC(String.Format("{0} ({1}/{2})", EtiquetaInformativa, RegistroActual, TotalRegistros))
                Dim Reg As Collection = CType(Registros.Item(i), Collection)
                Dim drNew As DataRow

                IsUpdateRegistro = False

                If Selupd Then
                    auxStr = ""
                    For cont As Integer = 0 To Claves.Length - 1
                        Select Case TiposClave(cont)
                            Case 0 'Para alfanumericos
                                auxStr &= Claves(cont) & " = '" & Replace(Reg.Item(Claves(cont)) & "", "'", "''") & "' AND "
                            Case 1 'Para Numericos 
                                auxStr &= Claves(cont) & " = " & Convert.ToString(Reg.Item(Claves(cont)), System.Globalization.CultureInfo.InvariantCulture) & " AND "
                            Case 2 'Para fechas. 
                                auxStr &= Claves(cont) & " = " & StringExtensions.FormatoSQL(CDate(Reg.Item(Claves(cont))), True) & " AND "
                        End Select
                    Next 'cont
                    auxStr = Left(auxStr, auxStr.Length - 4)
                    Dim rowsChecks() As DataRow = dsTabla.Tables(0).Select(auxStr)

                    If rowsChecks.Length > 0 Then
                        Dim DR As DataRow = rowsChecks(0)
                        dsTabla.Tables(0).Rows.Remove(DR)
                    End If
                    drNew = dsTabla.Tables(0).NewRow

                Else
                    drNew = dsTabla.Tables(0).NewRow
                End If
                For Each columnOperar As DataColumn In dsTabla.Tables(0).Columns
                    If Reg.Contains(columnOperar.ColumnName) Then drNew.Item(columnOperar.ColumnName) = Reg.Item(columnOperar.ColumnName)
                    If i = LimInferior Then
                        Dim tpDatCol As SqlDbType = fnc_SqlDBType(columnOperar)
                        daTabla.InsertCommand.Parameters.Add("@" & columnOperar.ColumnName, tpDatCol, 0, columnOperar.ColumnName)
                        If Selupd Then daTabla.UpdateCommand.Parameters.Add("@" & columnOperar.ColumnName, tpDatCol, 0, columnOperar.ColumnName)
                    End If
                Next
                If Not IsUpdateRegistro Then dsTabla.Tables(0).Rows.Add(drNew)
                If barAUX IsNot Nothing Then barAUX.Value += 1
                If Not IsNothing(EtiquetaInformativa) Then
                    RegistroActual += 1
                End If
            Next

            Dim tabTrabajo As New DataTable
            tabTrabajo = dsTabla.Tables(0).Copy
            tabTrabajo.TableName = Tabla
            Dim CopiaMasiva As SqlBulkCopy = New SqlBulkCopy(Conexion, SqlBulkCopyOptions.Default, If(EnTransaccion, ActualTransaccion, Nothing))
            CopiaMasiva.DestinationTableName = Tabla
            CopiaMasiva.BulkCopyTimeout = 0
            For Each columnTrabajo As DataColumn In dsTabla.Tables(0).Columns
                CopiaMasiva.ColumnMappings.Add(columnTrabajo.ColumnName, columnTrabajo.ColumnName)
            Next
            CopiaMasiva.WriteToServer(tabTrabajo)
            tabTrabajo.Dispose()


            daTabla.Dispose()
            TBD.Dispose()
            dsTabla.Dispose()

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

#Region "Funciones auxiliares   *********************************************"
    'Esta función se usa para filtrar registros, por ejemplo para borrar. 
    'Se recibe el registro y los campos con los que se monta la condición del filtro.
    Public Shared Function fnc_SelRegistros(ByVal Reg As Collection, ByVal ParamArray Campos() As String) As String
        'Reg es un Collection. Los campos pueden ser numéricos, enumerados, fechas o alfanuméricos. Con eso se monta el Where

        Dim WhereSQL = ""
        For i As Integer = 0 To Campos.Length - 1

            If TypeOf Reg(Campos(i)) Is Integer Or TypeOf Reg(Campos(i)) Is Long Or
               TypeOf Reg(Campos(i)) Is Short Or TypeOf Reg(Campos(i)) Is UInteger Or
               TypeOf Reg(Campos(i)) Is ULong Or TypeOf Reg(Campos(i)) Is UShort Or
               TypeOf Reg(Campos(i)) Is Double Then
                WhereSQL &= Campos(i).ToString & "=" & Convert.ToString(Reg(Campos(i)), System.Globalization.CultureInfo.InvariantCulture) & " AND "
            ElseIf TypeOf Reg(Campos(i)) Is [Enum] Then
                WhereSQL &= Campos(i).ToString & "=" & CType(Reg(Campos(i)), Integer).ToString & " AND "
            ElseIf TypeOf Reg(Campos(i)) Is DateTime Or TypeOf Reg(Campos(i)) Is Date Then
                WhereSQL &= Campos(i).ToString & "=" & StringExtensions.FormatoSQL(CType(Reg(Campos(i)), Date), True) & " AND "
            Else 'alfanumérico. 
                WhereSQL &= Campos(i).ToString & "='" & Reg(Campos(i)).ToString.Replace("'", "''") & "' AND "
            End If
        Next
        Return WhereSQL
    End Function

    ''' <summary>
    ''' Determina el tipo de datos SQLDBType a partir de la columna de una tabla
    ''' </summary>
    ''' <param name="columna">Columna a extraer el Tipo de datos</param>
    ''' <returns>Devuelve el tipo de datos SQLDBType</returns>
    ''' <remarks></remarks>
    Public Shared Function fnc_SqlDBType(ByVal columna As DataColumn) As System.Data.SqlDbType

        'Paso parámetros sólo el nombre y la longitud máxima
        Dim SqlType As SqlDbType = fnc_SqlDBType(columna.DataType.FullName, columna.MaxLength)
        Return SqlType

    End Function

    ''' <summary>
    ''' Determina el tipo de datos SQLDBType a partir de un tipo
    ''' </summary>
    ''' <param name="NombreType">Nombre Namespace de Sistema del tipo de datos.</param>
    ''' <param name="MaxLength">Longitud máxima del dato.</param>
    ''' <returns>Devuelve el tipo de datos SQLDBType</returns>
    ''' <remarks></remarks>
    Public Shared Function fnc_SqlDBType(ByVal NombreType As String, ByVal MaxLength As Integer) As System.Data.SqlDbType

        Select Case NombreType.ToLower
            Case "system.int32", "system.integer", "int32", "integer", "int"
                Return SqlDbType.Int
            Case "system.int16", "int16", "smallint"
                Return SqlDbType.SmallInt
            Case "system.int64", "system.long", "system.bigint", "int64", "long", "bigint"
                Return SqlDbType.BigInt
            Case "system.byte", "byte"
                Return SqlDbType.TinyInt
            Case "binary"
                Return SqlDbType.Binary
            Case "system.decimal", "decimal"
                Return SqlDbType.Decimal
            Case "system.double", "double", "float"
                Return SqlDbType.Float
            Case "system.single", "single", "real"
                Return SqlDbType.Real
            Case "system.datetime", "datetime", "smalldatetime"
                Return SqlDbType.DateTime
            Case "date"
                Return SqlDbType.Date
            Case "system.string", "string", "varchar", "text"
                If MaxLength = 0 Then Return SqlDbType.Text
                Return SqlDbType.VarChar
            Case Else
                If MaxLength = 0 Then Return SqlDbType.Text
                Return SqlDbType.VarChar
        End Select

    End Function
#End Region

#Region "Ejecuta        *************************************************************"
    'El update con join se hace así para SQLServer:
    'UPDATE tabla1 SET ... FROM tabla1 LEFT JOIN tabla2 ON ...
    Public Shared Function Ejecuta(ByVal Seleccion As String, ByVal Ubicacion As String) As Boolean
        Ejecuta = False
        MantenerConexion = True

        Dim TBD As New SqlCommand
        Dim AbrioConexion As Boolean = True
        Static ReintentoEjecuta As Boolean
        'Si hay alguna conexión abierta y es la misma de la que se desea comprobar su tabla no la abro y cierro 
        If Conexion IsNot Nothing AndAlso V_EstadoConexion <> ConnectionState.Closed AndAlso
            Conexion.Database.ToUpper = Ubicacion.ToUpper() Then
            AbrioConexion = False
        Else
            If fnc_AbreConexionBBDD(Ubicacion, 1) = False Then Return False
        End If

        If Seleccion.Trim.ToUpper.StartsWith("UPDATE ") Then
            Dim Tabla As String = ""
            Dim ParteSet As String = ""
            Dim ParteJoin As String = ""
            Dim ParteWhere As String = ""

            fnc_ExtraerUpdateSQL(Seleccion, Tabla, ParteSet, ParteJoin, ParteWhere)

            'Si tiene la parte del join se llama a la función que compone el update del SQL Server. 
            If ParteJoin <> "" Then Seleccion = fnc_ComponerUpdateDB(Tabla, ParteSet, ParteJoin, ParteWhere)

        End If

        Try
            Dim codigoBorrado As Integer
            TBD = Conexion.CreateCommand()
            TBD.CommandText = Seleccion
            If EnTransaccion Then TBD.Transaction = ActualTransaccion
            codigoBorrado = TBD.ExecuteNonQuery()

            Ejecuta = True
        Catch ex0 As InvalidOperationException
            'A veces da el siguiente error, pero es correcto, no se borra (prq no existe los registros), y va bien al intentarlo de nuevo
            'ERROR: No se pudieron actualizar todos o parte de los registros, o se estaba utilizando una función de fila en lugar de una función de tabla. 
            'Comunique el problema al soporte técnico con toda la información que tenga sobre la situación.
            If Not ReintentoEjecuta Then
                Ejecuta = fnc_Reintento(ReintentoEjecuta, Function() Ejecuta(Seleccion, Ubicacion))
            End If
        Catch ex As Exception

            If System.IO.File.Exists(appPath(False) & "\Programando.ini") Then
                Dim sMsg As String = Err.Description & vbNewLine & vbNewLine
                sMsg &= "Notas para SQLServer:" & vbNewLine & vbNewLine
                sMsg &= "Los UPDATE con LEFT JOIN son con el formato UPDATE tabla1 SET tabla1.campo1 = valor, ... FROM tabla1 LEFT JOIN tabla2 ON ..." & vbNewLine & vbNewLine
                sMsg &= "Los HAVING sin GROUP BY no funcionan. O se añade el GROUP BY o se cambia por un WHERE." & vbNewLine & vbNewLine
                Mensajes.msgTexto(sMsg, 0, "Función Ejecuta", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
            End If
        Finally
            TBD.Dispose()
            fnc_CierraConexion(False)
            MantenerConexion = False
        End Try

    End Function

    Public Shared Sub fnc_ExtraerUpdateSQL(ByVal SentenciaSQL As String, ByRef Tabla As String, ByRef ParteSET As String, ByRef ParteJOIN As String, ByRef ParteWHERE As String)
        Dim aSentencia() As String = SentenciaSQL.Split(" ")
        Dim LinL As Integer = -1
        For x As Integer = 0 To aSentencia.Length - 1
            If aSentencia(x).Trim <> "" Then
                LinL += 1
                aSentencia(LinL) = aSentencia(x)
            End If
        Next
        If (LinL + 1) <> aSentencia.Length Then ReDim Preserve aSentencia(LinL)

        Dim i As Integer = 0
        While i <= aSentencia.Length - 1
            Select Case aSentencia(i).ToUpper
                Case "UPDATE"
                    i += 1
                    Tabla = aSentencia(i)
                    i += 1
                Case "SET"
                    ParteSET = aSentencia(i) & " " 'Es un update
                    i += 1
                    While i < aSentencia.Length
                        Select Case aSentencia(i).ToUpper
                            Case "LEFT", "RIGHT", "INNER", "CROSS", "JOIN", "FROM", "WHERE", "ORDER"
                                i -= 1
                                Exit While
                            Case Else
                                ParteSET &= aSentencia(i) & " "
                        End Select
                        i += 1
                    End While

                Case "LEFT", "RIGHT", "INNER", "CROSS", "JOIN"
                    ParteJOIN = aSentencia(i) & " "
                    i += 1
                    While i < aSentencia.Length
                        Select Case aSentencia(i).ToUpper
                            Case "WHERE", "ORDER", "SET"
                                i -= 1
                                Exit While
                            Case Else
                                ParteJOIN &= aSentencia(i) & " "
                        End Select
                        i += 1
                    End While

                Case "WHERE"
                    ParteWHERE = aSentencia(i) & " "
                    i += 1
                    While i < aSentencia.Length
                        Select Case aSentencia(i).ToUpper
                            Case "ORDER"
                                i -= 1
                                Exit While
                            Case Else
                                ParteWHERE &= aSentencia(i) & " "
                        End Select
                        i += 1
                    End While

                Case Else
                    i += 1
            End Select
        End While
        ParteSET = Replace(ParteSET, ";", "")
    End Sub

#End Region

End Class
