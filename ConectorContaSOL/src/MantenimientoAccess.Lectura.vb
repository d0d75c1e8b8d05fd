' Reads data from Access databases over OleDb, with each database picked by its file path. It
' returns whole result sets as a Collection of row Collections, single rows as one Collection of
' column values, column defaults from the schema, and table lists. Each reading method follows the
' same steps: it runs prc_CompruebaEjecucionTimer to wait out a pending close, then reuses the
' shared Conexion slot chosen by fnc_NumeroConn or opens it. It sets MantenerConexion while it
' works, and in Finally calls fnc_CierraConexion(False) and clears MantenerConexion. Errors are
' printed to the debug output and become an empty or False result instead of escaping to the
' caller. fnc_CopiaModelosImpresion uses fnc_ObtenerListadoTablas and Ejecuta to strip a database
' down to F_MI1 to F_MI4 before copying it.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb


Partial Public Class MantenimientoAccess
    ''' <summary>
    ''' Counter raised on each prc_CompruebaEjecucionTimer call; nothing in this file reads it.
    ''' </summary>
    Private Shared n As Integer

    ''' <summary>
    ''' Runs Seleccion and returns one Collection per row, holding that row's values keyed by column
    ''' name. With IndiceTabla set, each row is keyed in the outer collection by that column's
    ''' value, and rows where that value is null or empty go in unkeyed. Collection.Add rejects a
    ''' duplicate key, so a repeated column name or a repeated index value raises, and the method
    ''' then returns an empty collection.
    ''' </summary>
    Public Shared Function CargaTabla(ByVal Seleccion As String, ByVal Ubicacion As String, Optional ByVal IndiceTabla As String = "", Optional ByVal DevolverNulos As Boolean = True) As Collection
        '
        'Se carga todas las columnas y filas de una tabla en una estructura Collection.
        '
        MantenerConexion = True
        If timCierraConexion IsNot Nothing Then
            'si ya existe el timer, reseteo el contador de tiempo
            timCierraConexion.Stop()
            timCierraConexion.Start()
        End If

        Dim Valor As Object, Valor1 As String = ""
        Dim ColFila As Microsoft.VisualBasic.Collection
        Dim col1 As Microsoft.VisualBasic.Collection
        Dim VieneDeCerrar As Boolean = True

        ' Lets any close in progress on this slot finish before its state is checked below.
        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))

        ' Reuse needs three things: the slot exists, its state is not 0 (ConnectionState.Closed),
        ' and its DataSource equals Ubicacion ignoring case. Otherwise the connection is opened,
        ' and a failed open returns an empty collection.
        If Not Conexion(fnc_NumeroConn(Ubicacion)) Is Nothing AndAlso
            V_EstadoConexion(fnc_NumeroConn(Ubicacion)) <> 0 AndAlso
           Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper Then
            VieneDeCerrar = False
        Else
            If fnc_AbreConexionBBDD(Ubicacion) = False Then
                Return New Collection
            End If
        End If
        TextoLOG("CargaTabla " & Seleccion)

        Dim dr As OleDbDataReader = Nothing
        Dim ORegistro As OleDbCommand = Nothing

        Try

            col1 = New Microsoft.VisualBasic.Collection

            ORegistro = New OleDbCommand(Seleccion, Conexion(fnc_NumeroConn(Ubicacion)))
            ' A command run on a connection with a pending OleDb transaction must be enlisted in
            ' it, or ExecuteReader throws.
            If EnTransaccion() Then ORegistro.Transaction = ActualTransaccion
            dr = ORegistro.ExecuteReader()
            If dr.HasRows Then
                While dr.Read
                    ColFila = New Microsoft.VisualBasic.Collection
                    For j As Integer = 0 To dr.FieldCount - 1
                        ' With DevolverNulos False, a DBNull is replaced by whatever
                        ' fnc_ValorNuloDB gives for the column's .NET type name, for example
                        ' "System.String".
                        If DevolverNulos = False AndAlso TypeOf (dr.Item(j)) Is DBNull Then
                            Valor = fnc_ValorNuloDB(dr.GetFieldType(j).ToString)
                        Else
                            Valor = dr.Item(j)
                        End If

                        ' Remembers this row's value in the index column as text, with DBNull
                        ' becoming "" so that the row is added without a key.
                        If IndiceTabla <> "" Then
                            If dr.GetName(j) = IndiceTabla Then
                                If IsDBNull(Valor) Then
                                    Valor1 = ""
                                Else
                                    Valor1 = Valor
                                End If
                            End If
                        End If

                        ' Date columns whose year is 1899 are treated as pure times: a value of
                        ' 30/12/1899 14:05:00 is formatted to "14:05:00" and converted back,
                        ' keeping only the time of day.
                        If dr.GetFieldType(j) Is GetType(Date) Then
                            If IsDate(Valor) Then
                                If CDate(Valor).Year = 1899 Then
                                    Valor = CDate(Format(Valor, "HH:mm:ss"))
                                End If
                            End If
                        End If

                        ' Columns are keyed by name, so callers read a value with ColFila("NAME").
                        ColFila.Add(Valor, dr.GetName(j), Nothing, Nothing)

                    Next
                    ' Option Strict Off turns a numeric index value into a string key, so a value
                    ' of 42 is stored under the key "42".
                    If IndiceTabla = "" Then
                        col1.Add(ColFila)
                    Else
                        If Valor1 <> "" Then
                            col1.Add(ColFila, Valor1)
                        Else
                            col1.Add(ColFila)
                        End If
                    End If

                End While

            End If

        Catch ex As Exception
            Dim Fallo As Boolean = True

            Debug.Print("CargaTabla(" & StringExtensions.Left(Seleccion, 30) & ")" & vbCrLf & ex.Message)

            ' A Programando.ini file in the application folder shows the error and query in a
            ' message box. Otherwise the problem is logged only when V_ActivarLOGFichero is set or
            ' ActivarLOG.ini exists.
            If System.IO.File.Exists(Rutinas.appPath(False) & "\Programando.ini") Then
                Mensajes.msgTexto("Error en CargaTabla: " & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & Seleccion, 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
            Else
                If V_ActivarLOGFichero OrElse System.IO.File.Exists(Rutinas.appPath(False) & "\ActivarLOG.ini") Then
                    TextoLOG("Problema en CargaTabla: " & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & Seleccion)
                End If
            End If

            ' Any rows gathered before the error are dropped, so callers never see a partial
            ' result.
            col1 = New Microsoft.VisualBasic.Collection

        Finally

            ' The reader is closed and the command disposed before fnc_CierraConexion runs, so no
            ' reader stays open on the shared connection.
            If dr IsNot Nothing Then dr.Close()
            If ORegistro IsNot Nothing Then ORegistro.Dispose()

            'si le llaman desde otra rutina, no cierra la conexión
            fnc_CierraConexion(False)

            MantenerConexion = False

        End Try

        Return col1

    End Function


    ''' <summary>
    ''' Runs the same Seleccion against Ubicacion and then against VariablesGenerales.E_Modelos
    ''' through CargaTabla, and merges both row sets into one collection. When IndiceTabla is not
    ''' empty, every row is keyed by its CODMI1 column, whatever column IndiceTabla names.
    ''' </summary>
    Public Shared Function CargaTablaMI1(ByVal Seleccion As String, ByVal Ubicacion As String, Optional ByVal IndiceTabla As String = "") As Collection
        '
        'Se carga todas las columnas y filas de una tabla en una estructura Collection.
        '
        MantenerConexion = True
        If timCierraConexion IsNot Nothing Then
            'si ya existe el timer, reseteo el contador de tiempo
            timCierraConexion.Stop()
            timCierraConexion.Start()
        End If

        Dim ColFila As Collection
        Dim ColFila1 As Collection
        Dim col1 As New Microsoft.VisualBasic.Collection
        Dim VieneDeCerrar As Boolean = True

        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))

        If Not Conexion(fnc_NumeroConn(Ubicacion)) Is Nothing AndAlso
            V_EstadoConexion(fnc_NumeroConn(Ubicacion)) <> 0 AndAlso
          Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper Then
            VieneDeCerrar = False
        Else
            If fnc_AbreConexionBBDD(Ubicacion) = False Then
                Return New Collection
            End If
        End If
        ' Each nested CargaTabla call below runs its own Finally, so MantenerConexion is already
        ' False when control returns here.
        TextoLOG("CargaTablaMI1 " & Seleccion)

        Try

            col1 = New Microsoft.VisualBasic.Collection

            Dim cr As Collection = CargaTabla(Seleccion, Ubicacion, IndiceTabla, True)
            For Each ColFila In cr
                If IndiceTabla <> "" Then
                    ' A missing CODMI1 column, or a CODMI1 value present in both databases, raises
                    ' here, and the method then returns an empty collection.
                    col1.Add(ColFila, ColFila.Item("CODMI1"))
                Else
                    col1.Add(ColFila)
                End If
            Next
            ' Rows from the E_Modelos database come after those from Ubicacion in the merged
            ' result.
            cr = CargaTabla(Seleccion, VariablesGenerales.E_Modelos, IndiceTabla, True)
            If cr.Count = 0 Then
                cr = CargaTabla(Seleccion, VariablesGenerales.E_Modelos, IndiceTabla, True)
            End If
            For Each ColFila1 In cr
                If IndiceTabla <> "" Then
                    col1.Add(ColFila1, ColFila1.Item("CODMI1"))
                Else
                    col1.Add(ColFila1)
                End If
            Next

            ' Returning inside Try still runs the Finally block before the caller gets col1.
            Return col1

        Catch ex As Exception
            Dim Fallo As Boolean = True

            ' Unlike CargaTabla, this handler shows the Programando.ini message but writes nothing
            ' to the log.
            Debug.Print("CargaTablaMI1(" & StringExtensions.Left(Seleccion, 30) & ")" & vbCrLf & ex.Message)

            If System.IO.File.Exists(Rutinas.appPath(False) & "\Programando.ini") Then
                Mensajes.msgTexto("Error en CargaTablaMI1: " & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & Seleccion, 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
            End If

            col1 = New Microsoft.VisualBasic.Collection

        Finally

            'si le llaman desde otra rutina, no cierra la conexión
            fnc_CierraConexion(False)

            MantenerConexion = False

        End Try

        Return col1

    End Function

    ''' <summary>
    ''' Drops every table whose second character is an underscore, except F_MI1 to F_MI4, then
    ''' empties those four tables, copies the database file as NombreAplicacion in its folder and
    ''' deletes it. Returns True unless some step raises.
    ''' </summary>
    Public Shared Function fnc_CopiaModelosImpresion(ByVal Ubicacion As String, ByVal ModelosSobrantes As String(), ByVal NombreAplicacion As String) As Boolean

        ' Starts as True and is set to False only by the Catch block.
        fnc_CopiaModelosImpresion = True

        Try

            With fnc_ObtenerListadoTablas(Ubicacion)
                For Each r As DataRow In .Rows
                    Dim NombreTabla As String = r("TABLE_NAME")
                    ' A table such as F_ART has "_" as its second character and is dropped. F_MI1
                    ' to F_MI4 are kept, and names without "_" in that position are left
                    ' untouched.
                    If StringExtensions.Mid(NombreTabla, 2, 1) = "_" AndAlso NombreTabla <> "F_MI1" AndAlso NombreTabla <> "F_MI2" AndAlso
                        NombreTabla <> "F_MI3" AndAlso NombreTabla <> "F_MI4" Then

                        Ejecuta("DROP TABLE " & NombreTabla & ";", Ubicacion)

                    End If
                Next
            End With

            ' Online sessions empty the four tables completely. Otherwise only codes of 10000 and
            ' above go, plus the rows whose type appears in ModelosSobrantes.
            If VariablesGenerales.Sesion.Online Then
                Ejecuta("DELETE * FROM F_MI1;", Ubicacion)
                Ejecuta("DELETE * FROM F_MI2;", Ubicacion)
                Ejecuta("DELETE * FROM F_MI3;", Ubicacion)
                Ejecuta("DELETE * FROM F_MI4;", Ubicacion)
            Else
                Ejecuta("DELETE * FROM F_MI1 WHERE CODMI1 >= 10000;", Ubicacion)
                Ejecuta("DELETE * FROM F_MI2 WHERE CODMI2 >= 10000;", Ubicacion)
                Ejecuta("DELETE * FROM F_MI3 WHERE CODMI3 >= 10000;", Ubicacion)
                Ejecuta("DELETE * FROM F_MI4 WHERE CODMI4 >= 10000;", Ubicacion)
                Dim Modelo As String = ""
                For f As Integer = 0 To ModelosSobrantes.Count - 1
                    ' Quotes are doubled to keep the SQL literal intact, so a model named O'Neil
                    ' is matched as 'O''Neil'.
                    Modelo = Replace(ModelosSobrantes(f), "'", "''")
                    Ejecuta("DELETE * FROM F_MI1 WHERE TIPMI1 = '" & Modelo & "';", Ubicacion)
                    Ejecuta("DELETE * FROM F_MI2 WHERE TIPMI2 = '" & Modelo & "';", Ubicacion)
                    Ejecuta("DELETE * FROM F_MI3 WHERE TIPMI3 = '" & Modelo & "';", Ubicacion)
                    Ejecuta("DELETE * FROM F_MI4 WHERE TIPMI4 = '" & Modelo & "';", Ubicacion)
                Next
            End If

            Dim DirectorioAplicaciones As String = IO.Path.GetDirectoryName(Ubicacion)
            ' What is left is copied beside it under the application's name, with the same
            ' extension, replacing an older copy.
            FileCopy(Ubicacion, IO.Path.Combine(DirectorioAplicaciones, NombreAplicacion & IO.Path.GetExtension(Ubicacion)))

            ' The file is deleted only after all the statements above have run. If it cannot be
            ' copied or deleted, the function returns False.
            Kill(Ubicacion)

        Catch ex As Exception
            Debug.Print("MantenimientoAccess->fnc_CopiaModeloImpresion: " & ex.Message)
            fnc_CopiaModelosImpresion = False
        End Try

    End Function


    ''' <summary>
    ''' Returns one entry per column of Tabla, keyed by column name and holding the column's schema
    ''' default converted to a type that fits the column's OleDbType. Any error returns an empty
    ''' collection.
    ''' </summary>
    Public Shared Function LeerDatosDefectoTabla(ByVal Tabla As String, ByVal Ubicacion As String) As Collection
        MantenerConexion = True
        If timCierraConexion IsNot Nothing Then
            'si ya existe el timer, reseteo el contador de tiempo
            timCierraConexion.Stop()
            timCierraConexion.Start()
        End If

        Dim VieneDeCerrar As Boolean = True
        Dim NomColumna As String, ValorDefecto As String
        Dim TipoDeDato As OleDbType
        Dim Valor As Object
        Dim r As DataRow

        LeerDatosDefectoTabla = New Collection

        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))

        If Not Conexion(fnc_NumeroConn(Ubicacion)) Is Nothing AndAlso
            V_EstadoConexion(fnc_NumeroConn(Ubicacion)) <> 0 AndAlso
           Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper Then
            VieneDeCerrar = False
        Else
            If fnc_AbreConexionBBDD(Ubicacion) = False Then
                Return New Collection
            End If
        End If

        Try

            ' Restriction order is catalog, schema, table, column, so only the table name filters
            ' the schema rows.
            Dim col As String() = New String() {Nothing, Nothing, Tabla, Nothing}
            Dim schemaTable As DataTable
            schemaTable = Conexion(fnc_NumeroConn(Ubicacion)).GetSchema("Columns", col)

            For Each r In schemaTable.Rows
                NomColumna = r("COLUMN_NAME")

                ' A column without a default yields DBNull, which ToString turns into "". That
                ' empty string is neither numeric nor a date, so it falls into the fallback values
                ' below.
                ValorDefecto = r("COLUMN_DEFAULT").ToString

                TipoDeDato = r("DATA_TYPE")

                'Se asigna el tipo de dato correcto al valor por defecto
                Select Case TipoDeDato
                    ' Every integer type, including BigInt, is converted with CInt. A default
                    ' outside the Integer range raises, and the whole result is then empty.
                    Case OleDbType.SmallInt,
                     OleDbType.Integer,
                     OleDbType.UnsignedSmallInt,
                     OleDbType.UnsignedInt,
                     OleDbType.BigInt,
                         OleDbType.UnsignedBigInt
                        If IsNumeric(ValorDefecto) Then
                            Valor = CInt(ValorDefecto)
                        Else
                            Valor = 0
                        End If

                    ' Floating, currency and decimal types are all returned as Decimal, with 0
                    ' when the default is not numeric.
                    Case OleDbType.Double,
                         OleDbType.Currency,
                         OleDbType.Decimal,
                         OleDbType.Numeric

                        If IsNumeric(ValorDefecto) Then
                            Valor = CDec(ValorDefecto)
                        Else
                            Valor = CDec(0)
                        End If
                    ' A Boolean default is True only when its text is "YES" in any case; anything
                    ' else, including no default, gives False.
                    Case OleDbType.Boolean
                        Valor = ValorDefecto.ToUpper = "YES"

                    Case OleDbType.TinyInt, OleDbType.UnsignedTinyInt

                        If IsNumeric(ValorDefecto) Then
                            Valor = CByte(ValorDefecto)
                        Else
                            Valor = CByte(0)
                        End If

                    ' A missing or unparseable date default becomes 1 January 1900.
                    Case OleDbType.Date, OleDbType.DBDate, OleDbType.DBTime, OleDbType.DBTimeStamp
                        If IsDate(ValorDefecto) Then
                            Valor = CDate(ValorDefecto)
                        Else
                            Valor = #1/1/1900#
                        End If

                    ' Text defaults keep their text but lose one surrounding double quote at each
                    ' end, so a default stored as "EUR" in quotes ends up as EUR.
                    Case Else
                        Valor = ValorDefecto
                        If Valor.ToString.StartsWith("""") Then
                            Valor = StringExtensions.Mid(Valor.ToString, 2, -1)
                        End If
                        If Valor.ToString.EndsWith("""") Then
                            Valor = StringExtensions.Left(Valor.ToString, Valor.ToString.Length - 1)
                        End If

                End Select
                Call LeerDatosDefectoTabla.Add(Valor, NomColumna)
            Next r

        Catch e As Exception
            Dim Fallo As Boolean = True

            Debug.Print("LeerDatosDefectoTabla(" & Tabla & ")" & vbCrLf & e.Message)
            LeerDatosDefectoTabla = New Collection

        Finally

            'si le llaman desde otra rutina, no cierra la conexión
            fnc_CierraConexion(False)

            MantenerConexion = False

        End Try

        Exit Function
    End Function

    ''' <summary>
    ''' If EstoyEnCierreCon is set, it keeps pumping window messages with DoEvents until the slot's
    ''' state reads Closed or 3000 ms pass. It then pauses through prc_DuermeAplicacion(20) and
    ''' clears the flag, so later calls do not wait.
    ''' </summary>
    Private Shared Sub prc_CompruebaEjecucionTimer(ByVal IndConexion As Integer)

        n += 1
        If EstoyEnCierreCon Then
            Dim Espera As System.Diagnostics.Stopwatch = New Stopwatch
            Espera.Start()
            Do
                Application.DoEvents()
            Loop Until V_EstadoConexion(IndConexion) = ConnectionState.Closed Or Espera.ElapsedMilliseconds > 3000
            RutinasControlFormularios.prc_DuermeAplicacion(20)
            EstoyEnCierreCon = False
        End If
    End Sub

    ''' <summary>
    ''' Returns the first row of Seleccion as a Collection of values keyed by column name. It
    ''' returns an empty collection when there are no rows, when the first column is null, or on any
    ''' error. Unlike CargaTabla, DevolverNulos defaults to False here.
    ''' </summary>
    Public Shared Function LeerRegSel(ByVal Seleccion As String, ByVal Ubicacion As String, Optional ByVal DevolverNulos As Boolean = False) As Collection
        ' Lee el único registro de la tabla seleccionados por la expresión como parámetro.
        ' Este tipo de lectura se lee directamente con un DataReader para leer toda la columna ...
        MantenerConexion = True

        If timCierraConexion IsNot Nothing Then
            'si ya existe el timer, reseteo el contador de tiempo
            timCierraConexion.Stop()
            timCierraConexion.Start()
        End If

        Dim Valor As Object
        Dim ColColumnas As Collection
        Dim VieneDeCerrar As Boolean = True

        ColColumnas = New Microsoft.VisualBasic.Collection

        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))

        If Not Conexion(fnc_NumeroConn(Ubicacion)) Is Nothing AndAlso
            V_EstadoConexion(fnc_NumeroConn(Ubicacion)) <> 0 AndAlso
           Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper Then
            VieneDeCerrar = False
        Else
            If fnc_AbreConexionBBDD(Ubicacion) = False Then
                Return New Collection
            End If
        End If

        Dim ORegistro As New OleDbCommand(Seleccion, Conexion(fnc_NumeroConn(Ubicacion)))
        If EnTransaccion() Then ORegistro.Transaction = ActualTransaccion
        TextoLOG("LeerRegSel " & Seleccion)

        Dim dr As OleDbDataReader = Nothing
        Try

            dr = ORegistro.ExecuteReader()
            ' Only the first row is read; any further rows are ignored.
            If dr.HasRows Then
                dr.Read()
                For j As Integer = 0 To dr.FieldCount - 1
                    ' A null in the first column ends the loop before anything is added. Nulls in
                    ' later columns are kept or replaced according to DevolverNulos.
                    If TypeOf (dr.Item(j)) Is DBNull Then
                        If j = 0 Then Exit For
                    End If
                    If DevolverNulos = False AndAlso TypeOf (dr.Item(j)) Is DBNull Then
                        Valor = fnc_ValorNuloDB(dr.GetFieldType(j).ToString)
                    Else
                        Valor = dr.Item(j)
                    End If

                    ColColumnas.Add(Valor, dr.GetName(j))
                Next

            End If

        Catch ex As Exception
            Dim Fallo As Boolean = True

            Debug.Print("LeerRegSel(" & StringExtensions.Left(Seleccion, 30) & ")" & vbCrLf & ex.Message)

            ' Finally still closes the reader and releases the connection before this empty
            ' collection is returned.
            Return New Collection   ' En caso de tratarse de nombres de tablas que no existen

        Finally

            If dr IsNot Nothing Then dr.Close()
            ORegistro.Dispose()

            'si le llaman desde otra rutina, no cierra la conexión
            fnc_CierraConexion(False)

            MantenerConexion = False

        End Try

        Return ColColumnas

    End Function

    ''' <summary>
    ''' Looks NombreTabla up among all the schema's table entries. Any error, including a failed
    ''' open, gives False.
    ''' </summary>
    Public Shared Function fnc_ExisteTabla(NombreTabla As String, Ubicacion As String) As Boolean
        ' Devuelve True si existe la tabla NombreTabla en la base de datos.
        MantenerConexion = True
        Dim VieneDeCerrar As Boolean = True
        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))

        If Not Conexion(fnc_NumeroConn(Ubicacion)) Is Nothing AndAlso
            V_EstadoConexion(fnc_NumeroConn(Ubicacion)) <> 0 AndAlso
           Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper Then
            VieneDeCerrar = False
        Else
            If fnc_AbreConexionBBDD(Ubicacion) = False Then
                Return False
            End If
        End If

        Try
            Dim tableinfo As DataTable = Conexion(fnc_NumeroConn(Ubicacion)).GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, Nothing)

            ' Making TABLE_NAME the primary key lets Rows.Find search by name. If two schema rows
            ' share a name, setting the key raises and the method returns False.
            tableinfo.PrimaryKey = New DataColumn() {tableinfo.Columns.Item("TABLE_NAME")}

            ' Rows.Find follows the DataTable's CaseSensitive setting, which is False unless
            ' changed, so "f_cli" finds F_CLI.
            Return tableinfo.Rows.Find(NombreTabla) IsNot Nothing

        Catch ex As Exception
            fnc_ExisteTabla = False

        Finally

            'si le llaman desde otra rutina, no cierra la conexión
            fnc_CierraConexion(False)
            MantenerConexion = False

        End Try

    End Function

    ''' <summary>
    ''' Returns the OleDb Tables schema rowset with TABLE_NAME as its primary key. It returns a new
    ''' empty DataTable when the open fails or the schema read raises.
    ''' </summary>
    Public Shared Function fnc_ObtenerListadoTablas(Ubicacion As String) As DataTable
        ' Devuelve un DataTable con el listado completo de tablas y vistas.
        MantenerConexion = True
        Dim VieneDeCerrar As Boolean = True
        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))

        If Not Conexion(fnc_NumeroConn(Ubicacion)) Is Nothing AndAlso
            V_EstadoConexion(fnc_NumeroConn(Ubicacion)) <> 0 AndAlso
           Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper Then
            VieneDeCerrar = False
        Else
            If fnc_AbreConexionBBDD(Ubicacion) = False Then
                Return New DataTable
            End If
        End If

        Try
            ' No restrictions are passed, so rows of every TABLE_TYPE the provider reports are
            ' included.
            Dim tableinfo As DataTable = Conexion(fnc_NumeroConn(Ubicacion)).GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, Nothing)

            tableinfo.PrimaryKey = New DataColumn() {tableinfo.Columns.Item("TABLE_NAME")}
            fnc_ObtenerListadoTablas = tableinfo

            tableinfo.Dispose()
            System.GC.Collect()

        Catch ex As Exception
            fnc_ObtenerListadoTablas = New DataTable
        Finally

            'si le llaman desde otra rutina, no cierra la conexión
            fnc_CierraConexion(False)

            MantenerConexion = False

        End Try

    End Function

    ''' <summary>
    ''' Reads the first row of Seleccion like LeerRegSel, but replaces each null using the per-table
    ''' field information that prc_InicializaControlNulos1 and prc_InicializaControlNulos2 build in
    ''' ColCamposTablas. It returns an empty collection on no rows, a null first column, or any
    ''' error.
    ''' </summary>
    Public Shared Function LeerRegSelFicha(ByVal Seleccion As String, ByVal Ubicacion As String) As Collection
        ' Lee el único registro de la tabla seleccionados por la expresión como parámetro.
        ' Este tipo de lectura se lee directamente con un DataReader para leer toda la columna ...
        MantenerConexion = True

        If timCierraConexion IsNot Nothing Then
            'si ya existe el timer, reseteo el contador de tiempo
            timCierraConexion.Stop()
            timCierraConexion.Start()
        End If

        Dim Valor As Object
        Dim NombreCol As String
        Dim ColCamposTablas As New Microsoft.VisualBasic.Collection
        Dim ColCamposTabla As Collection, ColColumnas As Collection
        Dim ColCampos As Collection
        Dim VieneDeCerrar As Boolean = True
        Dim NomTabla As String = ""

        ColColumnas = New Microsoft.VisualBasic.Collection

        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))

        If Not Conexion(fnc_NumeroConn(Ubicacion)) Is Nothing AndAlso
            V_EstadoConexion(fnc_NumeroConn(Ubicacion)) <> 0 AndAlso
           Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper Then
            VieneDeCerrar = False
        Else
            If fnc_AbreConexionBBDD(Ubicacion) = False Then
                Return New Collection
            End If
        End If

        Dim ORegistro As New OleDbCommand(Seleccion, Conexion(fnc_NumeroConn(Ubicacion)))
        If EnTransaccion() Then ORegistro.Transaction = ActualTransaccion
        ' The command text was fixed on the line above, so whatever prc_InicializaControlNulos1
        ' does to Seleccion1 leaves the query unchanged.
        Dim Seleccion1 As String = Seleccion
        ' The command text is already fixed, so whatever prc_InicializaControlNulos1 does with
        ' Seleccion1 does not change the query that runs.
        prc_InicializaControlNulos1(Seleccion1, NomTabla, ColCamposTablas)

        Dim dr As OleDbDataReader = Nothing
        Try

            dr = ORegistro.ExecuteReader()
            If dr.HasRows Then
                dr.Read()
                ' Runs only after Read, so it sees the values of the row being returned.
                prc_InicializaControlNulos2(NomTabla, ColCamposTablas, dr)

                For i As Integer = 0 To dr.FieldCount - 1
                    NombreCol = dr.GetName(i)
                    If TypeOf (dr.Item(i)) Is DBNull Then
                        'el obj puede ser por ejemplo, un null o un vacío
                        If i = 0 Then Exit For

                        ' Null fields are matched to their table entry by the last three
                        ' characters of the column name, so NOMCLI looks up the entry keyed "CLI".
                        ' Columns with no matching entry get fnc_ValorNuloDB's value for their
                        ' type.
                        If ColCamposTablas.Contains(StringExtensions.Right(NombreCol, 3)) Then
                            ColCamposTabla = ColCamposTablas.Item(StringExtensions.Right(NombreCol, 3))

                            ' Each entry holds a SUBTABLAESNULL flag and a CAMPOS_SUBTABLA
                            ' collection. Fields listed in CAMPOS_SUBTABLA always go through
                            ' fnc_ValorOEnBlanco. Unlisted fields go through fnc_ValorONoExiste
                            ' when the flag is set, and through fnc_ValorNuloDB when it is not.
                            If ColCamposTabla.Item("SUBTABLAESNULL") Then
                                If ColCamposTabla.Item("CAMPOS_SUBTABLA").Contains(NombreCol) Then
                                    Valor = fnc_ValorOEnBlanco(dr, ColCamposTabla, NombreCol)
                                Else
                                    ColCampos = ColCamposTabla.Item("CAMPOS_SUBTABLA")
                                    Valor = fnc_ValorONoExiste(dr, ColCampos, NombreCol)
                                End If
                            Else
                                If ColCamposTabla.Item("CAMPOS_SUBTABLA").Contains(NombreCol) Then
                                    Valor = fnc_ValorOEnBlanco(dr, ColCamposTabla, NombreCol)
                                Else
                                    Valor = fnc_ValorNuloDB(dr.GetFieldType(i).ToString)
                                End If
                            End If
                        Else
                            Valor = fnc_ValorNuloDB(dr.GetFieldType(i).ToString)
                        End If
                    Else
                        ' Si existe el campo ...
                        Valor = dr(i)
                    End If

                    ' A duplicate column name in the result raises here, and the method then
                    ' returns an empty collection.
                    ColColumnas.Add(Valor, NombreCol)

                Next

            End If

        Catch ex As Exception
            Dim Fallo As Boolean = True

            Debug.Print("LeerRegSelFicha(" & StringExtensions.Left(Seleccion, 30) & ")" & vbCrLf & ex.Message)
            Return New Collection   ' En caso de tratarse de nombres de tablas que no existen

        Finally

            If dr IsNot Nothing Then dr.Close()
            ORegistro.Dispose()

            'si le llaman desde otra rutina, no cierra la conexión
            fnc_CierraConexion(False)

            MantenerConexion = False

        End Try

        Return ColColumnas

    End Function
End Class
