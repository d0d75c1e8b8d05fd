' Writes one record, held in a keyed collection, into an Access table over OleDb. It inserts or
' updates depending on the requested action and on whether a row matching up to six key
' field/value pairs already exists. EscribirRegistroNuevo builds a WHERE clause from the key pairs
' and reads the matching rows into a DataSet. It can compute the next automatic code for the last
' key, then copies the collection values into a DataRow to find which columns accept them before
' sending a parameterised INSERT or UPDATE. fnc_ContarDecimales decides whether a Decimal goes as
' Currency or Double, prc_ParametrosWhere binds the key values not written inline, and the outcome
' is left in V_UltimoErrorGrabar and V_UltimoErrorDB.
#Region " Imports "

Imports System.Data.OleDb
Imports System.IO

#End Region

Partial Public Class MantenimientoAccess

#Region " EscribirRegistroNuevo "

    ''' <summary>
    ''' Arraque los datos de la colección en la tabla especificada
    ''' </summary>
    ''' 
    ''' <param name="Tabla">Nombre de la tabla a alctualizar</param>
    ''' <param name="Registro">Colección con los campos de la tabla</param>
    ''' <param name="Accion">Indica a que colección apuntamos para guardar el nuevo valor.
    '''     1: Insert
    '''     2: Update
    '''     3: Indeterminada (Se evaluará si existe o no el código donde hay que grabar)</param>
    ''' <param name="Ubicacion">Path a la BBDD</param>
    ''' <param name="CodAut">Si es True, la rutina calcular´ra el siguiente valor del código</param>
    ''' <param name="NomCampo">Nombre del campo a devolver el valor pa  los siguientes parámetros 
    '''                        que llevan el mismo nombre. En el momento que se encuentra un valor de estos
    '''                        parámetros valido, se interrumpe la función.</param>
    ''' <param name="ValCampo">Valor con el que se leerá el nombre de campo para dejar el valor</param>
    ''' <param name="NomCampo2">NomCampo</param>
    ''' <param name="ValCampo2">ValCampo</param>
    ''' <param name="NomCampo3">NomCampo</param>
    ''' <param name="ValCampo3">ValCampo</param>
    ''' <param name="NomCampo4">NomCampo</param>
    ''' <param name="ValCampo4">ValCampo</param>
    ''' <param name="NomCampo5">NomCampo</param>
    ''' <param name="ValCampo5">ValCampo</param>
    ''' <param name="NomCampo6">NomCampo</param>
    ''' <param name="ValCampo6">Valor con el que se leerá el nombre de campo para dejar el valor</param>
    ''' <param name="MaxCodigoAuto">Valor máximo que pueden tener los codigos automáticos.
    '''                             Si se encuentra un codigo mayor se cancela el proceso de grabación.</param>
    Public Shared Function EscribirRegistroNuevo(ByVal Tabla As String, _
                                                ByVal Registro As Collection, _
                                                ByVal Accion As Integer, _
                                                ByVal Ubicacion As String, _
                                                ByVal CodAut As Boolean, _
                                                ByVal NomCampo As String, ByRef ValCampo As Object, _
                                                ByVal NomCampo2 As String, ByRef ValCampo2 As Object, _
                                                ByVal NomCampo3 As String, ByRef ValCampo3 As Object, _
                                                ByVal NomCampo4 As String, ByRef ValCampo4 As Object, _
                                                ByVal NomCampo5 As String, ByRef ValCampo5 As Object, _
                                                ByVal NomCampo6 As String, ByRef ValCampo6 As Object, _
                                                Optional ByVal MaxCodigoAuto As Integer = -1 _
                                                ) As Boolean

        ' A Static local, shared by every call of this shared method, that lets a failed first
        ' read be retried once through the recursive call below; a successful read resets it to 0.
        Static Reintento As Integer = 0

        ' Action 3 is handled as an update, because the update branch itself adds a new row when
        ' nothing matches, so "insert if missing" needs no separate path.
        If Accion = 3 Then Accion = 2

        ' Keeps the shared connection open during the write; the exits after the first read set it
        ' back to False and call fnc_CierraConexion(False).
        MantenerConexion = True
        ' Stop followed by Start restarts the interval of timCierraConexion from zero.
        If timCierraConexion IsNot Nothing Then
            timCierraConexion.Stop()
            timCierraConexion.Start()
        End If

        Dim Adaptador As OleDbDataAdapter
        Dim ComandoOLEDB As OleDbCommand
        Dim DatosSET As DataSet
        Dim IndiceFilaActualizar As Integer
        Dim ColumnaDS As DataColumn
        Dim FilaActualizar As DataRow
        Dim WhereSQL As String = "", WhereSQLAUTO As String = "", ConsultaSQL As String, NomCampos As String = "", ValCampos As String = "", UpdateSQL1 As String, UpdateSQL2 As String = "", sqlUpdate As String, sqlInsert As String, sqlValores As String, UpdateSQLok As String
        Dim NombreCampo As New List(Of String)
        Dim ValorCampo As New List(Of Object)
        Dim NumColumnas As Integer = 0
        Dim Deshacer As Boolean
        Dim NuevoRegistro As Boolean
        Dim GrabarSinConsultar As Boolean = True
        ' ParamCampos receives the key pairs flattened as name, value, name, value; the loops read
        ' the name at even index i and its value at i+1, and the last pair is the one an automatic
        ' code is computed for.
        Dim ParamCampos() As Object, ParamValCampos() As Object, MsgErrorCampos As String, NumColumnasMalas As Integer = 0
        ' ParamWhere holds the values bound to the @pWhereN placeholders of WhereSQL, and
        ' ParamWhereAuto those of WhereSQLAUTO.
        Dim ParamWhere As New List(Of Object), ParamWhereAuto As New List(Of Object)

        ReDim ParamCampos(0)
        ReDim ParamValCampos(0)

        ' Starts as Indeterminado; only the explicit outcomes below (record already exists,
        ' auto-code overflow, success) overwrite it.
        V_UltimoErrorGrabar = eErroresGrabar.Indeterminado

        ' That helper checks and flattens the NomCampo/ValCampo pairs; no connection has been
        ' opened yet when it fails, so the method simply returns False.
        If Not Mantenimiento.fnc_CamposEscribirRegistroNuevo(NomCampo, ValCampo, NomCampo2, ValCampo2,
                                               NomCampo3, ValCampo3, NomCampo4, ValCampo4,
                                               NomCampo5, ValCampo5, NomCampo6, ValCampo6,
                                               ParamCampos, ParamValCampos) Then
            Return False
        End If

        ' From here errors do not throw; the steps that matter clear Err.Number, run, then test
        ' it, so that order must be kept when changing them.
        On Error Resume Next

        DatosSET = New DataSet
        ComandoOLEDB = New OleDbCommand

        Call prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))

        ' An open connection whose DataSource matches the path, compared case-insensitively, is
        ' reused; otherwise fnc_AbreConexionBBDD opens one, and if that fails the write ends with
        ' False.
        If Conexion(fnc_NumeroConn(Ubicacion)) IsNot Nothing AndAlso _
           V_EstadoConexion(fnc_NumeroConn(Ubicacion)) <> ConnectionState.Closed AndAlso _
           Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper Then

            GrabarSinConsultar = False

        Else

            If Not fnc_AbreConexionBBDD(Ubicacion) Then
                Return False
            End If

        End If

        'Proceso para WHERE
        For i As Integer = 0 To ParamCampos.Length - 1 Step 2

            ' Numeric keys are written literally with the invariant culture, so the decimal
            ' separator is always '.', e.g. 3.5 gives "X=3.5 AND " whatever the regional settings.
            If TypeOf ParamCampos(i + 1) Is Integer Or
               TypeOf ParamCampos(i + 1) Is Long Or
               TypeOf ParamCampos(i + 1) Is Short Or
               TypeOf ParamCampos(i + 1) Is UInteger Or
               TypeOf ParamCampos(i + 1) Is ULong Or
               TypeOf ParamCampos(i + 1) Is UShort Or
               TypeOf ParamCampos(i + 1) Is Double Or
               TypeOf ParamCampos(i + 1) Is Single Then

                WhereSQL += ParamCampos(i).ToString & "=" & Convert.ToString(ParamCampos(i + 1), System.Globalization.CultureInfo.InvariantCulture) & " AND "
                ' i - Length + 2 < 0 holds for every pair but the last, so WhereSQLAUTO filters on
                ' all keys except the one being auto-numbered; with three pairs (Length 6), i = 0
                ' and 2 qualify and i = 4 does not.
                If i - ParamCampos.Length + 2 < 0 Then WhereSQLAUTO += ParamCampos(i).ToString & "=" & Convert.ToString(ParamCampos(i + 1), System.Globalization.CultureInfo.InvariantCulture) & " AND "

            ElseIf TypeOf ParamCampos(i + 1) Is System.Enum Then
                ' Enum keys are compared by their underlying integer value.
                WhereSQL += ParamCampos(i).ToString & "=" & CInt(ParamCampos(i + 1)).ToString & " AND "
                If i - ParamCampos.Length + 2 < 0 Then WhereSQLAUTO += ParamCampos(i).ToString & "=" & CInt(ParamCampos(i + 1)).ToString & " AND "

            ElseIf TypeOf ParamCampos(i + 1) Is Date Or TypeOf ParamCampos(i + 1) Is DateTime Then
                ' Dates are written as literals through the FormatoSQL extension with True.
                WhereSQL += ParamCampos(i).ToString & "=" & CDate(ParamCampos(i + 1)).FormatoSQL(True) & " AND "
                If i - ParamCampos.Length + 2 < 0 Then WhereSQLAUTO += ParamCampos(i).ToString & "=" & CDate(ParamCampos(i + 1)).FormatoSQL(True) & " AND "

            Else
                ' Any other value, strings included, becomes a parameter named @pWhere plus its
                ' position in ParamWhere (the first is @pWhere0, the next @pWhere1) and is stored
                ' as text.
                Dim NombreParamWhere As String = "@pWhere" & ParamWhere.Count.ToString
                ParamWhere.Add(ParamCampos(i + 1).ToString)
                WhereSQL += ParamCampos(i).ToString & "=" & NombreParamWhere & " AND "
                ' The auto list keeps the same values in the same order, less a possible last
                ' pair, so index k in both lists names the same placeholder and binding stays
                ' aligned.
                If i - ParamCampos.Length + 2 < 0 Then
                    WhereSQLAUTO += ParamCampos(i).ToString & "=" & NombreParamWhere & " AND "
                    ParamWhereAuto.Add(ParamCampos(i + 1).ToString)
                End If

            End If

        Next

        TextoLOG("EscribirRegistroNuevo " & Tabla)

        ' Left(..., Len - 4) removes "AND " from the trailing " AND " and leaves one harmless
        ' space, e.g. "A=1 AND B=@pWhere0 AND " becomes "A=1 AND B=@pWhere0 ".
        ConsultaSQL = "SELECT * FROM " & Tabla & " WHERE " & Left(WhereSQL, Len(WhereSQL) - 4) & ";"

        Err.Number = 0

        Adaptador = New OleDbDataAdapter(ConsultaSQL, Conexion(fnc_NumeroConn(Ubicacion)))
        ' The OleDb provider binds parameters by position, so the where values are added in the
        ' order their placeholders appear.
        prc_ParametrosWhere(Adaptador.SelectCommand, ParamWhere)

        ' While a transaction is pending on the connection, every command must be enlisted in
        ' ActualTransaccion or the provider refuses to run it.
        If EnTransaccion Then Adaptador.SelectCommand.Transaction = ActualTransaccion

        Adaptador.Fill(DatosSET, Tabla)

        ' On a first failure the error goes to the debug output and the whole method runs again
        ' with the same arguments, ByRef values included; a second failure in a row releases the
        ' objects, closes the connection and returns False.
        If Err.Number <> 0 And Reintento = 0 Then
            System.Diagnostics.Debug.Print("EscribeRegistroNuevo(" & Tabla & ")" & vbCrLf & vbCrLf & Err.Description)
            Reintento += 1
            Return EscribirRegistroNuevo(Tabla, Registro, Accion, Ubicacion, CodAut, NomCampo, ValCampo, NomCampo2, ValCampo2, NomCampo3, ValCampo3, NomCampo4, ValCampo4, NomCampo5, ValCampo5, NomCampo6, ValCampo6, MaxCodigoAuto)
        ElseIf Err.Number <> 0 And Reintento > 0 Then
            Adaptador.Dispose()
            ComandoOLEDB.Dispose()
            DatosSET.Dispose()
            fnc_CierraConexion(False)
            MantenerConexion = False
            Return False
        Else
            Reintento = 0
        End If

        'Hay que generar un INSERT para un Nuevo Registro
        If Accion = 1 Then

            NuevoRegistro = True

            ' The existence check is skipped only when an automatic code is requested and the last
            ' key is still 0, because the key is not yet known and matching rows do not mean a
            ' duplicate.
            If Not (CodAut AndAlso ParamCampos(ParamCampos.Length - 1) = 0) Then

                'Si el registro existe, lo visualizo para modificarlo
                If DatosSET.Tables.Count > 0 Then
                    If DatosSET.Tables.Item(0).Rows.Count > 0 Then

                        ' An existing row on insert is refused: the error code is set, an optional
                        ' warning is shown, and the connection is released before returning False.
                        V_UltimoErrorGrabar = eErroresGrabar.YaExisteElRegistro
                        If V_PermiteMsgAlEscribirRegistroNuevo Then
                            msgTexto("Ya existe un registro con ese código", 0, "Atención", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
                        End If

                        DatosSET.Dispose()

                        fnc_CierraConexion(False)

                        MantenerConexion = False

                        Return False
                    End If
                End If

            End If

            ConsultaSQL = "SELECT * FROM " & Tabla & " WHERE " & Left(WhereSQL, Len(WhereSQL) - 4) & ";"
            If CodAut AndAlso ParamCampos(ParamCampos.Length - 1) = 0 Then

                'No hay código y se calculara uno automático
                If WhereSQLAUTO <> "" Then
                    ' The new code is the MAX of the last key field among rows that share the
                    ' other key values, so codes run per parent key; with a single pair the
                    ' maximum covers the whole table.
                    ConsultaSQL = "SELECT MAX(" & ParamCampos(ParamCampos.Length - 2) & ") AS AUT FROM " & Tabla & " WHERE " & Left(WhereSQLAUTO, Len(WhereSQLAUTO) - 4) & ";"
                Else
                    ConsultaSQL = "SELECT MAX(" & ParamCampos(ParamCampos.Length - 2) & ") AS AUT FROM " & Tabla & ";"
                End If
                Adaptador = New OleDbDataAdapter(ConsultaSQL, Conexion(fnc_NumeroConn(Ubicacion)))
                prc_ParametrosWhere(Adaptador.SelectCommand, ParamWhereAuto)
                If EnTransaccion Then Adaptador.SelectCommand.Transaction = ActualTransaccion
                Err.Number = 0
                ' The aggregate goes into a separate "Count" table so that DatosSET.Tables(0)
                ' stays the table read above; it is removed once the code has been taken.
                Adaptador.Fill(DatosSET, "Count")
                If Err.Number <> 0 Then
                    V_UltimoErrorDB = Err.Description
                    Adaptador.Dispose()
                    ComandoOLEDB.Dispose()
                    DatosSET.Dispose()
                    fnc_CierraConexion(False)
                    MantenerConexion = False
                    Return False
                End If

                If DatosSET.Tables.Contains("Count") Then

                    Dim NuevoValorCodAuto As Integer

                    If DatosSET.Tables("Count").Rows.Count > 0 Then
                        Registro.Remove(ParamCampos(ParamCampos.Length - 2))
                        ' Val of the AUT text turns a missing maximum into 0, so numbering starts
                        ' at 1; if the highest code is 41 the new one is 42, which replaces both
                        ' the collection entry under the same key (Remove then Add) and the last
                        ' key value.
                        NuevoValorCodAuto = CInt(Val(DatosSET.Tables("Count").Rows(0)("AUT").ToString)) + 1
                        Registro.Add(NuevoValorCodAuto, CStr(ParamCampos(ParamCampos.Length - 2)))
                        ParamCampos(ParamCampos.Length - 1) = CInt(Val(DatosSET.Tables("Count").Rows(0)("AUT").ToString)) + 1

                    Else
                        Registro.Remove(ParamCampos(ParamCampos.Length - 2))
                        ' With no result row, a requested automatic code that is still 0 starts at
                        ' 1.
                        If Accion = 1 And CodAut And ParamCampos(ParamCampos.Length - 1) = 0 Then
                            ParamCampos(ParamCampos.Length - 1) = 1
                        End If
                        NuevoValorCodAuto = ParamCampos(ParamCampos.Length - 1)
                        Registro.Add(NuevoValorCodAuto, CStr(ParamCampos(ParamCampos.Length - 2)))
                    End If

                    ' MaxCodigoAuto = -1 means no limit; otherwise a computed code above it (10000
                    ' against a limit of 9999) aborts with DesbordadoCodigoAuto, and the message
                    ' shows the formatted limit.
                    If Accion = 1 AndAlso MaxCodigoAuto <> -1 AndAlso NuevoValorCodAuto > MaxCodigoAuto Then

                        If V_PermiteMsgAlEscribirRegistroNuevo Then
                            msgTexto("El código automático no puede ser calculado al existir un registro con código {0}." & vbCrLf & vbCrLf &
                                     "Debes indicar manualmente el código con el que se debe guardar el registro.", 0, "Atención", False, "", False, Nothing, False, False, Nothing, False, False, New Object() {Format(MaxCodigoAuto, "###,##0")}, False, False, Nothing, False)
                        End If

                        V_UltimoErrorGrabar = eErroresGrabar.DesbordadoCodigoAuto
                        DatosSET.Dispose()

                        fnc_CierraConexion(False)

                        MantenerConexion = False

                        Return False
                    End If

                    ' The computed code is handed back through the ByRef value of the last
                    ' non-empty name, searching from the sixth pair down to the first.
                    If NomCampo6 <> "" Then
                        ValCampo6 = ParamCampos(ParamCampos.Length - 1)

                    ElseIf NomCampo5 <> "" Then
                        ValCampo5 = ParamCampos(ParamCampos.Length - 1)

                    ElseIf NomCampo4 <> "" Then
                        ValCampo4 = ParamCampos(ParamCampos.Length - 1)

                    ElseIf NomCampo3 <> "" Then
                        ValCampo3 = ParamCampos(ParamCampos.Length - 1)

                    ElseIf NomCampo2 <> "" Then
                        ValCampo2 = ParamCampos(ParamCampos.Length - 1)

                    ElseIf NomCampo <> "" Then
                        ValCampo = ParamCampos(ParamCampos.Length - 1)

                    End If

                    DatosSET.Tables.Remove("Count")

                End If

                ' Restores the row query after the MAX query had replaced ConsultaSQL.
                ConsultaSQL = "SELECT * FROM " & Tabla & " WHERE " & Left(WhereSQL, Len(WhereSQL) - 4) & ";"

            End If

            ' Reading into the same table supplies the columns and their types for the new row
            ' appended below, and IndiceFilaActualizar points at that row.
            Adaptador = New OleDbDataAdapter(ConsultaSQL, Conexion(fnc_NumeroConn(Ubicacion)))
            prc_ParametrosWhere(Adaptador.SelectCommand, ParamWhere)
            If EnTransaccion Then Adaptador.SelectCommand.Transaction = ActualTransaccion
            Adaptador.Fill(DatosSET, Tabla)

            FilaActualizar = DatosSET.Tables(0).NewRow
            DatosSET.Tables(0).Rows.Add(FilaActualizar)
            IndiceFilaActualizar = DatosSET.Tables(0).Rows.Count - 1

        End If

        ' ** Hay que generar un UPDATE
        If Accion = 2 Then
            ' For an update, the first matching row (index 0) takes the new values; with no match
            ' a row is added, and NuevoRegistro turns the final command into an INSERT.
            If DatosSET.Tables.Count > 0 Then
                NuevoRegistro = False

                If DatosSET.Tables(0).Rows.Count > 0 Then

                    'Si existe el registro, cargo la fila para modificarla
                    IndiceFilaActualizar = 0
                Else
                    NuevoRegistro = True
                    FilaActualizar = DatosSET.Tables(0).NewRow
                    DatosSET.Tables(0).Rows.Add(FilaActualizar)
                    IndiceFilaActualizar = DatosSET.Tables(0).Rows.Count - 1
                End If
            Else
                NuevoRegistro = True
                FilaActualizar = DatosSET.Tables(0).NewRow
                DatosSET.Tables(0).Rows.Add(FilaActualizar)
                IndiceFilaActualizar = DatosSET.Tables(0).Rows.Count - 1
            End If
        End If

        MsgErrorCampos = ""
        NombreCampo.Clear()
        ValorCampo.Clear()

        ' Assigning each collection value to the DataRow lets the column's type check it; a
        ' rejected value sets Err.Number, stays out of the SQL and is listed in MsgErrorCampos,
        ' while columns with no key in Registro are only counted in NumColumnas.
        For Each ColumnaDS In DatosSET.Tables(0).Columns

            If Registro.Contains(ColumnaDS.ColumnName) Then

                Err.Number = 0

                DatosSET.Tables(0).Rows(IndiceFilaActualizar)(ColumnaDS.ColumnName) = Registro(ColumnaDS.ColumnName)

                If Err.Number = 0 Then 'No había problemas con el campo

                    NomCampos += "[" & ColumnaDS.ColumnName & "], "
                    ' Placeholder names drop hyphens; NombreCampo and ValorCampo keep the field
                    ' order that the parameters are later added in.
                    ValCampos += " @" & Replace(ColumnaDS.ColumnName, "-", "") & ", "
                    UpdateSQL2 += "[" & ColumnaDS.ColumnName & "] = @" & Replace(ColumnaDS.ColumnName, "-", "") & ", "
                    NombreCampo.Add(ColumnaDS.ColumnName)
                    ValorCampo.Add(Registro(ColumnaDS.ColumnName))

                Else

                    'Error con el campo (por ejemplo el TIME1 en PLU)
                    NumColumnasMalas += 1
                    MsgErrorCampos += "Error (" & NumColumnasMalas.ToString & ") al grabar campo: " & ColumnaDS.ColumnName & vbCrLf

                End If

            Else
                NumColumnas += 1
            End If

        Next

        UpdateSQL1 = "UPDATE " & Tabla & " SET "
        sqlInsert = ""
        sqlUpdate = ""
        sqlValores = ""

        For i As Integer = 0 To NombreCampo.Count - 1

            UpdateSQL1 += NombreCampo(i) & " = "
            sqlUpdate += NombreCampo(i) & ","

            ' A Nothing value is replaced in ValorCampo itself, so the parameter loop binds "" for
            ' it and its GetType checks never meet a null.
            If ValorCampo(i) Is Nothing Then

                ValorCampo(i) = ""
                UpdateSQL1 += "'" & ValorCampo(i).ToString & "', "
                sqlValores += "'" & ValorCampo(i).ToString & "',"

            ElseIf ValorCampo(i).GetType.FullName = "System.DateTime" Then

                UpdateSQL1 += CDate(ValorCampo(i)).FormatoSQL(True) & ", "
                sqlValores += CDate(ValorCampo(i)).FormatoSQL(True) & ","

            ElseIf ValorCampo(i).GetType.FullName = "System.String" Then

                UpdateSQL1 += "'" & ValorCampo(i).ToString & "', "
                sqlValores += "'" & ValorCampo(i).ToString & "',"

            ElseIf ValorCampo(i).GetType.FullName <> "System.Byte[]" Then
                UpdateSQL1 += ValorCampo(i).ToString & ", "
                sqlValores += ValorCampo(i).ToString & ","
            End If

        Next

        'Tengo que hacer un UPDATE del (o los) registor(es) y veo si entran los parámetros

        UpdateSQL1 = Left(UpdateSQL1, UpdateSQL1.Length - 2) & " WHERE " & Left(WhereSQL, Len(WhereSQL) - 4) & ";"
        sqlInsert = "INSERT INTO " & Tabla & " (" & Left(sqlUpdate, sqlUpdate.Length - 1) & ") VALUES (" & Left(sqlValores, sqlValores.Length - 1) & ")"

        ' The columns equal good + bad + NumColumnas, while the right side counts every key of
        ' Registro, so the totals differ whenever a field failed or a key has no column; 10
        ' columns, 8 matched keys, 1 extra key "Foo" and no failures give 10 against 0 + 9 + 2 =
        ' 11, and the loop below names "Foo".
        If DatosSET.Tables(0).Columns.Count <> (NumColumnasMalas + Registro.Count + NumColumnas) Then

            If NumColumnasMalas = 0 And DatosSET.Tables(0).Columns.Count < Registro.Count + NumColumnas Then
                Dim strClave As String

                For i As Integer = 1 To Registro.Count
                    ' The collection is read by 1-based position, as VB Collection indexing
                    ' requires.
                    strClave = fnc_LeeItemColeccion(Registro, i).Key
                    If Not DatosSET.Tables(0).Columns.Contains(strClave) Then
                        NumColumnasMalas += 1
                        MsgErrorCampos += "{MSG}Error (" & NumColumnasMalas.ToString & ") Sobra el valor en la colección para el campo: " & strClave & vbCrLf
                    End If
                Next
            End If

            ' The list of rejected or surplus fields is shown only when both flags are on;
            ' otherwise the write goes on silently with the accepted fields.
            If V_Programando And V_ActivadoMsgErrorCampos Then
                msgTexto(MsgErrorCampos, 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
            End If

        End If

        'Grabo el registro
        If NomCampos.Length > 2 Then NomCampos = Left(NomCampos, Len(NomCampos) - 2)
        ' The lists built in the column loop end in ", ", which is removed here when the list is
        ' not empty.
        If ValCampos.Length > 2 Then ValCampos = Left(ValCampos, Len(ValCampos) - 2)
        If UpdateSQL2.Length > 2 Then UpdateSQL2 = Left(UpdateSQL2, Len(UpdateSQL2) - 2)
        UpdateSQLok = ""

        Dim Registros As Integer

        Err.Number = 0

        ' Nothing is sent when the DataSet holds no pending changes, and the method still reports
        ' success.
        If DatosSET.HasChanges Then

            For IndCampo As Integer = 0 To NombreCampo.Count - 1

                ' The SET text strips hyphens and spaces from the placeholder, while the parameter
                ' takes the raw column name; binding is by position, so what must agree is the
                ' field order of the text and of Parameters.
                UpdateSQLok += "[" & NombreCampo(IndCampo) & "] = " & "@" & Replace(Replace(NombreCampo(IndCampo), "-", ""), " ", "") & ", "

                Dim param As OleDbParameter = ComandoOLEDB.Parameters.AddWithValue("@" & NombreCampo(IndCampo), ValorCampo(IndCampo))

                ' Byte arrays go as Binary, Int64 as Integer and dates as Date; a Decimal goes as
                ' Currency, which keeps four decimals, unless it has more, e.g. 1.23456 (5
                ' decimals) is sent as Double while 1.2345 stays Currency.
                If ValorCampo(IndCampo).GetType.FullName = "System.Byte[]" Then
                    param.OleDbType = Data.OleDb.OleDbType.Binary

                ElseIf ValorCampo(IndCampo).GetType.FullName = "System.Decimal" Then
                    If fnc_ContarDecimales(ValorCampo(IndCampo)) > 4 Then
                        param.OleDbType = Data.OleDb.OleDbType.Double
                    Else
                        param.OleDbType = Data.OleDb.OleDbType.Currency
                    End If

                ElseIf ValorCampo(IndCampo).GetType.FullName = "System.Int64" Then
                    param.OleDbType = Data.OleDb.OleDbType.Integer

                ElseIf ValorCampo(IndCampo).GetType.FullName = "System.DateTime" Or ValorCampo(IndCampo).GetType.FullName = "System.Date" Then
                    param.OleDbType = Data.OleDb.OleDbType.Date

                End If

                ' For an existing row, every 100 fields the SET list so far is sent as its own
                ' UPDATE with the where values last; the next batch restarts by assigning the key
                ' fields to themselves, so with 250 fields batches go at indices 100 and 200 and
                ' the rest in the final command.
                If (IndCampo > 0 And IndCampo Mod 100 = 0) And Not NuevoRegistro Then
                    ComandoOLEDB.CommandText = "UPDATE (SELECT * FROM " & Tabla & ") AS N SET " & Left(UpdateSQLok, UpdateSQLok.Length - 2) & " WHERE " & Left(WhereSQL, Len(WhereSQL) - 4) & ";"
                    ComandoOLEDB.Connection = Conexion(fnc_NumeroConn(Ubicacion))

                    If EnTransaccion Then
                        ComandoOLEDB.Transaction = ActualTransaccion
                    End If

                    Adaptador.UpdateCommand = ComandoOLEDB
                    Adaptador.InsertCommand = ComandoOLEDB

                    prc_ParametrosWhere(ComandoOLEDB, ParamWhere)

                    prc_CompruebaEjecucionDataReader()

                    ComandoOLEDB.ExecuteNonQuery()

                    UpdateSQLok = ""   'Empieza un nuevo comando

                    ComandoOLEDB.Parameters.Clear()
                    For i As Integer = 0 To ParamCampos.Length - 1 Step 2
                        UpdateSQLok += ParamCampos(i) & " = " & "@" & ParamCampos(i) & ", "
                        ComandoOLEDB.Parameters.AddWithValue("@" & ParamCampos(i), ParamCampos(i + 1))
                    Next

                End If

            Next

            ' For an update, the final command carries the remaining SET fields; for a new row the
            ' INSERT below replaces it, and its parameters are complete because batching happens
            ' only for existing rows.
            ComandoOLEDB.CommandText = "UPDATE (SELECT * FROM " & Tabla & ") AS N SET " & Left(UpdateSQLok, UpdateSQLok.Length - 2) & " WHERE " & Left(WhereSQL, Len(WhereSQL) - 4) & ";"
            ComandoOLEDB.Connection = Conexion(fnc_NumeroConn(Ubicacion))

            If EnTransaccion Then
                ComandoOLEDB.Transaction = ActualTransaccion
            End If

            Adaptador.UpdateCommand = ComandoOLEDB
            Adaptador.InsertCommand = ComandoOLEDB

            If NuevoRegistro Then
                ComandoOLEDB.CommandText = "INSERT INTO " & Tabla & " (" & NomCampos & ") VALUES (" & ValCampos & ")"
                ComandoOLEDB.Connection = Conexion(fnc_NumeroConn(Ubicacion))

                If EnTransaccion Then
                    ComandoOLEDB.Transaction = ActualTransaccion
                End If

                Adaptador.InsertCommand = ComandoOLEDB
            Else
                ' Where values are added only for the UPDATE, after all SET parameters, in the
                ' order of the placeholders in its text.
                prc_ParametrosWhere(ComandoOLEDB, ParamWhere)
            End If

            If EnTransaccion Then
                Adaptador.InsertCommand.Transaction = ActualTransaccion
                Adaptador.UpdateCommand.Transaction = ActualTransaccion
            End If

            prc_CompruebaEjecucionDataReader()

            Registros = ComandoOLEDB.ExecuteNonQuery()

        End If

        ' Deshacer is True when no error was raised since Err.Number was cleared before the write,
        ' and it is the value returned.
        Deshacer = (Err.Number = 0)

        If Err.Number <> 0 Then

            V_UltimoErrorDB = Err.Description

            ' Error 5 with messages turned off is recorded as YaExisteElRegistro; other errors are
            ' shown when Programando.ini exists in the application folder, otherwise logged if
            ' file logging is on, and V_UltimoErrorGrabar stays Indeterminado for them.
            If Err.Number = 5 And Not V_PermiteMsgAlEscribirRegistroNuevo Then
                ' Puede ser por que ya exista el registro
                V_UltimoErrorGrabar = eErroresGrabar.YaExisteElRegistro
            Else
                If IO.File.Exists(appPath(False) & "\Programando.ini") Then
                    msgTexto("Error al grabar:" & vbCrLf & vbCrLf & Err.Description, 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
                ElseIf V_ActivarLOGFichero OrElse IO.File.Exists(appPath(False) & "\ActivarLOG.ini") Then
                    ' Si V_ActivarLOGFichero = True No importa, se “hará igual“
                    TextoLOG("Error al grabar:" & vbCrLf & vbCrLf & Err.Description)
                End If
            End If
        End If

        ' The objects are released and the connection handed to fnc_CierraConexion on both success
        ' and failure before the result is returned.
        Adaptador.Dispose()
        ComandoOLEDB.Dispose()
        DatosSET.Dispose()

        fnc_CierraConexion(False)

        MantenerConexion = False

        If Deshacer Then
            V_UltimoErrorGrabar = eErroresGrabar.Ninguno
        End If

        Return Deshacer

    End Function

#End Region

#Region " fnc_ContarDecimales "

    ''' <summary>
    ''' Counts the digits after the decimal point of a Decimal, used to choose between Currency and
    ''' Double for a parameter.
    ''' </summary>
    Public Shared Function fnc_ContarDecimales(ByVal Numero As Decimal) As Integer

        ' Ejemplo: fnc_ContarDecimales(0.15)  Retorna 2

        Dim NumCad As String
        Dim PosP As Integer

        ' Trailing zeros are removed so that only significant decimals are counted. Example:
        ' 12.50 counts 1.
        NumCad = Str(Numero).TrimEnd("0"c)

        ' Str always formats with '.', so LastIndexOf finds the separator; 1.23456 gives "
        ' 1.23456", the point is at 2, ".23456" has length 6, and the result is 5.
        PosP = NumCad.LastIndexOf(".")

        If PosP >= 0 Then
            Return NumCad.Substring(PosP).Length - 1  ' ASI EVITO EL .PUNTO
        Else
            ' No point left means a whole number, counted as 0 decimals.
            Return 0
        End If

    End Function

#End Region

#Region " prc_ParametrosWhere "

    Private Shared Sub prc_ParametrosWhere(ByVal Comando As OleDbCommand, ByVal Valores As List(Of Object))

        For i As Integer = 0 To Valores.Count - 1
            Comando.Parameters.AddWithValue("@pWhere" & i.ToString, Valores(i))
        Next

    End Sub

#End Region


End Class
