' Writes and deletes single records in SQL Server tables through a shared connection, building SQL
' text from name/value filter pairs. EscribirRegistroNuevo reads the rows that match the filters
' and decides between INSERT and UPDATE, optionally generating the next numeric code as MAX+1. It
' then copies the Registro values into a DataRow to check them and runs one parameterized command.
' BorrarRegistroNuevo issues a DELETE built with the same filter rules. Both raise
' MantenerConexion for the call, reuse Conexion when it is already open on the requested database,
' join an active transaction through EnTransaccion/ActualTransaccion, and end with
' fnc_CierraConexion(False).
Imports C1.Win.C1FlexGrid
Imports System.Data.SqlTypes
Imports System.IO
Imports System.Drawing.Printing
Imports alnoMex_NetTxt2012.clsDataProtection
Imports System.Runtime.CompilerServices

Partial Public Class MantenimientoSQLServer

#Region "Manipulación de Datos"

#Region "Subs para manipular registros"

    ''' <summary>
    ''' Returns True when the command ran without error, or when nothing changed and no command ran.
    ''' Returns False on an invalid filter set, a connection failure, a repeated read failure, a
    ''' duplicate in add mode or a write error, and leaves the cause in v_UltimoErrorGrabar. The
    ''' ByRef ValCampo..ValCampo6 arguments are written back only when an automatic code is
    ''' generated.
    ''' </summary>
    Public Shared Function EscribirRegistroNuevo(ByVal Tabla As String, ByVal Registro As Collection, ByVal Accion As Integer, ByVal Ubicacion As String, ByVal CodAut As Boolean, ByVal NomCampo As String, ByRef ValCampo As Object, ByVal NomCampo2 As String, ByRef ValCampo2 As Object, ByVal NomCampo3 As String, ByRef ValCampo3 As Object, ByVal NomCampo4 As String, ByRef ValCampo4 As Object, ByVal NomCampo5 As String, ByRef ValCampo5 As Object, ByVal NomCampo6 As String, ByRef ValCampo6 As Object) As Boolean
        '---------------------------------------------------------------------
        ' Función que se comporta de 2 formas distintas dependiendo de Accion:
        '   1- Agregar.   Accion = 1.  Recibe el nombre de la "Tabla" a la que se va a añadir el
        '                             registro y una "Colección" con el nombre y el valor de 
        '                             cada campo a grabar.
        '                             Devuelve si se ha podido grabar (True) o no (False).
        '   2- Modificar. Accion = 2 (o 3).
        '                             Recibe el nombre de la "Tabla" en la que se va a modificar el
        '                             registro y una "Colección" con el nombre y el valor de 
        '                             cada campo a grabar.
        '                             Devuelve si se ha podido grabar (True) o no (False).
        '---------------------------------------------------------------------
        ' "Ubicación" es el nombre de la base de datos.
        ' "Tabla" es el nombre de la "Tabla" en la que se va a grabar el registro.
        ' "Registro" es una "Colección" en la que cada elemento tiene el nombre del campo al
        ' que se le va a asignar el valor especificado.
        '     Agregar sólo agrega un nuevo registro con aquellos valores cargados en 
        ' "Registro".
        '---------------------------------------------------------------------

        If Accion = 3 Then
            ' Mode 3 is treated exactly as mode 2, so the rest of the function only tests for 1
            ' and 2.
            Accion = 2
        End If

        ' Raised before any query and lowered right after each fnc_CierraConexion call below.
        MantenerConexion = True

        Dim rst As System.Data.SqlClient.SqlDataAdapter
        Dim CommandB As System.Data.SqlClient.SqlCommand
        Dim DS_Txt As DataSet
        Dim ColName As DataColumn
        Dim campo As String
        Dim Fila As DataRow
        Dim QueryStr As String
        Dim QueryWhere As String = ""
        Dim QueryWhereB As String = ""
        Dim NombresFiltro As New List(Of String)
        Dim ValoresFiltro As New List(Of Object)
        Dim SqlInto As String = ""
        Dim SqlValues As String = ""
        Dim SqlSet As String = ""
        Dim Lista As New List(Of String)
        Dim Valores As New List(Of Object)
        Dim PosReg As Integer
        Dim NumCamposEnRegistro As Integer = 0
        Dim NumErrObject As Integer = 0
        Dim GrabadoOK As Boolean
        ' Declared Static in a Shared function, so all calls share one flag; it marks that the
        ' single retry of the first read is in progress.
        Static ReintentoEscritura As Boolean

        Dim vFiltro(0) As Object
        Dim vValor(0) As Object
        ' Starts as Indeterminado and becomes Ninguno only when the write succeeds, so a caller
        ' that gets False can read why.
        v_UltimoErrorGrabar = eErroresGrabar.Indeterminado

        ' Packs the name/value pairs into vFiltro as alternating name, value entries; the code
        ' below walks it in steps of 2 and treats the last pair as the key that may be generated
        ' automatically.
        If Not Mantenimiento.fnc_CamposEscribirRegistroNuevo(NomCampo, ValCampo, NomCampo2, ValCampo2, NomCampo3, ValCampo3, NomCampo4, ValCampo4, NomCampo5, ValCampo5, NomCampo6, ValCampo6, vFiltro, vValor) Then
            Return False
        End If

        ' From here on, runtime errors don't throw: execution goes on with the next statement and
        ' Err.Number records the failure, which is why Err.Number is reset before each step whose
        ' outcome is tested later.
        On Error Resume Next

        DS_Txt = New DataSet
        CommandB = New System.Data.SqlClient.SqlCommand

        ' Si ya tengo la conexion abierta no es necesario abrirla de nuevo

        Dim AbrirConexion As Boolean = True

        ' The open connection is reused only when it is not closed and is already on the requested
        ' database, compared case-insensitively; otherwise a new one is opened, and a failure ends
        ' the call.
        If Conexion IsNot Nothing Then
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

        ' Each pair becomes "name=value AND ". Numbers use the invariant culture so decimals keep
        ' a dot, enums are written as their integer and dates go through FormatoSQL; any other
        ' value becomes a parameter @pFiltroN with N = i \ 2 and its ToString text. QueryWhereB
        ' takes every pair except the last: with three pairs (length 6), i = 0 and 2 pass i - 5 +
        ' 1 < 0, but i = 4 does not.
        For i As Integer = 0 To vFiltro.Length - 1 Step 2

            If TypeOf vFiltro(i + 1) Is Integer Or TypeOf vFiltro(i + 1) Is Long Or TypeOf vFiltro(i + 1) Is Short Or TypeOf vFiltro(i + 1) Is UInteger Or TypeOf vFiltro(i + 1) Is ULong Or TypeOf vFiltro(i + 1) Is UShort Or TypeOf vFiltro(i + 1) Is Double Then
                QueryWhere = QueryWhere & vFiltro(i).ToString & "=" & Convert.ToString(vFiltro(i + 1), System.Globalization.CultureInfo.InvariantCulture) & " AND "
                If (i - (vFiltro.Length - 1) + 1) < 0 Then
                    QueryWhereB = QueryWhereB & vFiltro(i).ToString & "=" & Convert.ToString(vFiltro(i + 1), System.Globalization.CultureInfo.InvariantCulture) & " AND "
                End If
            Else
                If TypeOf vFiltro(i + 1) Is [Enum] Then
                    QueryWhere = QueryWhere & vFiltro(i).ToString & "=" & CInt(vFiltro(i + 1)).ToString & " AND "
                    If (i - (vFiltro.Length - 1) + 1) < 0 Then
                        QueryWhereB = QueryWhereB & vFiltro(i).ToString & "=" & CInt(vFiltro(i + 1)).ToString & " AND "
                    End If
                Else
                    If TypeOf vFiltro(i + 1) Is Date Or TypeOf vFiltro(i + 1) Is DateTime Then
                        QueryWhere = QueryWhere & vFiltro(i).ToString & "=" & StringExtensions.FormatoSQL(CDate(vFiltro(i + 1)), True) & " AND "
                        If (i - (vFiltro.Length - 1) + 1) < 0 Then
                            QueryWhereB = QueryWhereB & vFiltro(i).ToString & "=" & StringExtensions.FormatoSQL(CDate(vFiltro(i + 1)), True) & " AND "
                        End If
                    Else
                        Dim NombreParametro As String = "@pFiltro" & (i \ 2).ToString
                        NombresFiltro.Add(NombreParametro)
                        ValoresFiltro.Add(vFiltro(i + 1).ToString)
                        QueryWhere = QueryWhere & vFiltro(i).ToString & "=" & NombreParametro & " AND "
                        If (i - (vFiltro.Length - 1) + 1) < 0 Then
                            QueryWhereB = QueryWhereB & vFiltro(i).ToString & "=" & NombreParametro & " AND "
                        End If
                    End If
                End If
            End If
        Next

        ' Left(..., Len - 4) cuts the trailing "AND " and leaves one space before the semicolon.
        QueryStr = "SELECT * FROM " & Tabla & " WHERE " & Left(QueryWhere, Len(QueryWhere) - 4) & ";"

        Err.Number = 0
        rst = New System.Data.SqlClient.SqlDataAdapter(QueryStr, Conexion)
        ' Every adapter and command built from QueryWhere needs the same @pFiltroN parameters, so
        ' this call is repeated for each of them.
        sub_AgregaParametrosFiltro(rst.SelectCommand, NombresFiltro, ValoresFiltro)

        If EnTransaccion Then
            rst.SelectCommand.Transaction = ActualTransaccion
        End If

        rst.Fill(DS_Txt, Tabla)

        ' A failed read repeats the whole call once with the same arguments. A second failure
        ' ends it without writing.
        If Err.Number <> 0 Then
            If Not ReintentoEscritura Then
                ReintentoEscritura = True
                ' The flag is reset after the nested call whatever its result, so the next
                ' top-level call can retry once again.
                EscribirRegistroNuevo = EscribirRegistroNuevo(Tabla, Registro, Accion, Ubicacion, CodAut, NomCampo, ValCampo, NomCampo2, ValCampo2, NomCampo3, ValCampo3, NomCampo4, ValCampo4, NomCampo5, ValCampo5, NomCampo6, ValCampo6)
                ReintentoEscritura = False
                Return EscribirRegistroNuevo
            End If
            DS_Txt.Dispose()
            fnc_CierraConexion(False)
            MantenerConexion = False
            Return False
        End If

        If Accion = 1 Then
            GrabadoOK = True
            ' The duplicate check is skipped when an automatic code is requested (CodAut with last
            ' filter value 0), because that key is about to be replaced.
            If Not (CodAut AndAlso (vFiltro(vFiltro.Length() - 1) = 0)) Then
                If DS_Txt.Tables.Count > 0 Then
                    If DS_Txt.Tables(0).Rows.Count > 0 Then
                        v_UltimoErrorGrabar = eErroresGrabar.YaExisteElRegistro

                        If v_PermiteMsgAlEscribirRegistroNuevo Then
                            Mensajes.msgTexto("Ya existe un registro con ese código", 0, "Atención", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
                        End If

                        DS_Txt.Dispose()

                        fnc_CierraConexion(False)

                        MantenerConexion = False

                        Return False

                    End If
                End If
            End If

            QueryStr = "SELECT * FROM " & Tabla & " WHERE " & Left(QueryWhere, Len(QueryWhere) - 4) & ";"

            ' For an automatic code, the MAX of the last filter column is taken, limited by the
            ' other filters through QueryWhereB, or over the whole table when there is only one
            ' pair. Example: if the first filter is "A", the last is 0 and rows in "A" go up to 7,
            ' the new code is 8.
            If CodAut AndAlso vFiltro(vFiltro.Length() - 1) = 0 Then
                If QueryWhereB <> "" Then
                    QueryStr = "SELECT MAX(" & vFiltro(vFiltro.Length() - 2) & ") AS AUT FROM " & Tabla & " WHERE " & Left(QueryWhereB, Len(QueryWhereB) - 4) & ";"
                Else
                    QueryStr = "SELECT MAX(" & vFiltro(vFiltro.Length() - 2) & ") AS AUT FROM " & Tabla & ";"
                End If

                rst = New System.Data.SqlClient.SqlDataAdapter(QueryStr, Conexion)
                sub_AgregaParametrosFiltro(rst.SelectCommand, NombresFiltro, ValoresFiltro)

                If EnTransaccion Then
                    rst.SelectCommand.Transaction = ActualTransaccion
                End If

                rst.Fill(DS_Txt, "Count")

                If DS_Txt.Tables.Contains("Count") Then
                    If DS_Txt.Tables("Count").Rows.Count > 0 Then
                        Registro.Remove(vFiltro(vFiltro.Length() - 2))
                        ' Val of the AUT text turns a NULL maximum (an empty table or group) into
                        ' 0, so the first code is 1. The Collection key is the column name, so the
                        ' old entry is removed before the new value is added under the same key.
                        Registro.Add(CInt(Val(DS_Txt.Tables("Count").Rows(0).Item("AUT").ToString)) + 1, vFiltro(vFiltro.Length() - 2))
                        vFiltro(vFiltro.Length() - 1) = CInt(Val(DS_Txt.Tables("Count").Rows(0).Item("AUT").ToString)) + 1
                    Else
                        ' Reached only if the aggregate returned no row; the code then falls back
                        ' to 1 when it is still 0.
                        Registro.Remove(vFiltro(vFiltro.Length() - 2))
                        If Accion = 1 And CodAut And vFiltro(vFiltro.Length() - 1) = 0 Then
                            vFiltro(vFiltro.Length() - 1) = 1
                        End If
                        Registro.Add(vFiltro(vFiltro.Length() - 1), vFiltro(vFiltro.Length() - 2))
                    End If

                    ' The generated code goes back to the highest-numbered parameter that has a
                    ' name, checked from NomCampo6 down to NomCampo.
                    If NomCampo6 <> "" Then
                        ValCampo6 = vFiltro(vFiltro.Length() - 1)
                    Else
                        If NomCampo5 <> "" Then
                            ValCampo5 = vFiltro(vFiltro.Length() - 1)
                        Else
                            If NomCampo4 <> "" Then
                                ValCampo4 = vFiltro(vFiltro.Length() - 1)
                            Else
                                If NomCampo3 <> "" Then
                                    ValCampo3 = vFiltro(vFiltro.Length() - 1)
                                Else

                                    If NomCampo2 <> "" Then
                                        ValCampo2 = vFiltro(vFiltro.Length() - 1)
                                    Else
                                        If NomCampo <> "" Then
                                            ValCampo = vFiltro(vFiltro.Length() - 1)
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' Removed so that Tables(0) and the column loop below keep pointing at the
                    ' table read for Tabla.
                    DS_Txt.Tables.Remove("Count")

                End If
                QueryStr = "SELECT * FROM " & Tabla & " WHERE " & Left(QueryWhere, Len(QueryWhere) - 4) & ";"
            End If

            ' Reads Tabla again and adds an empty DataRow; PosReg points at that row, so the
            ' values below go into a new row, which leads to an INSERT.
            rst = New System.Data.SqlClient.SqlDataAdapter(QueryStr, Conexion)
            sub_AgregaParametrosFiltro(rst.SelectCommand, NombresFiltro, ValoresFiltro)

            If EnTransaccion Then
                rst.SelectCommand.Transaction = ActualTransaccion
            End If

            rst.Fill(DS_Txt, Tabla)


            Fila = DS_Txt.Tables(0).NewRow

            DS_Txt.Tables(0).Rows.Add(Fila)
            PosReg = DS_Txt.Tables(0).Rows.Count - 1

        End If

        ' Update or insert: when the filters match, the first row (PosReg 0) is edited and
        ' GrabadoOK stays False, which means UPDATE; when nothing matches, a new row is added and
        ' GrabadoOK = True selects INSERT.
        If Accion = 2 Then

            If DS_Txt.Tables.Count > 0 Then

                GrabadoOK = False

                If DS_Txt.Tables(0).Rows.Count > 0 Then
                    PosReg = 0
                Else

                    GrabadoOK = True

                    Fila = DS_Txt.Tables(0).NewRow

                    DS_Txt.Tables(0).Rows.Add(Fila)
                    PosReg = DS_Txt.Tables(0).Rows.Count - 1

                End If


            Else
                GrabadoOK = True

                Fila = DS_Txt.Tables(0).NewRow

                DS_Txt.Tables(0).Rows.Add(Fila)
                PosReg = DS_Txt.Tables(0).Rows.Count - 1
            End If

        End If

        campo = ""

        ' Obtiene nombres de los campos del registro
        '---------------------------------------------------------------------

        Lista.Clear()
        Valores.Clear()

        ' Each table column found as a key in Registro is first assigned into the DataRow, which
        ' checks the value against the column's type. Only accepted values become [column] and
        ' @column entries, with "-" removed from parameter names. Rejected values are counted and
        ' listed in campo, and columns missing from Registro are counted in NumCamposEnRegistro.
        For Each ColName In DS_Txt.Tables(0).Columns


            If Registro.Contains(ColName.ColumnName) Then


                Err.Number = 0

                DS_Txt.Tables(0).Rows(PosReg)(ColName.ColumnName) = Registro.Item(ColName.ColumnName)

                If Err.Number = 0 Then
                    SqlInto = SqlInto & "[" & ColName.ColumnName & "], "
                    SqlValues = SqlValues & " @" & ColName.ColumnName.Replace("-", "") & ", "
                    SqlSet = SqlSet & "[" & ColName.ColumnName & "] = @" & ColName.ColumnName.Replace("-", "") & ", "

                    Lista.Add(ColName.ColumnName.Replace("-", ""))
                    Valores.Add(Registro.Item(ColName.ColumnName))

                Else
                    NumErrObject += 1
                    campo = campo & "Error (" & NumErrObject.ToString & ") al grabar campo: " & ColName.ColumnName & vbCrLf
                End If

            Else
                NumCamposEnRegistro += 1
            End If

        Next


        ' Columns.Count equals accepted + rejected + missing, so this test fails exactly when the
        ' number of accepted values differs from Registro.Count, for example because of a rejected
        ' value or a Registro key with no column. The list is shown only if at least one value was
        ' rejected.
        If DS_Txt.Tables(0).Columns.Count <> NumErrObject + Registro.Count + NumCamposEnRegistro Then
            If campo <> "" Then
                Mensajes.msgTexto(campo, 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
            End If
        End If

        ' Eliminar los últimos caracteres de los campos y los valores,
        ' que eran una coma y un espacio (", ")
        If SqlInto.Length > 2 Then
            ' Each list ended in ", "; the length test keeps Left from getting a negative length
            ' when nothing was collected.
            SqlInto = Left(SqlInto, Len(SqlInto) - 2)
        End If

        If SqlValues.Length > 2 Then
            SqlValues = Left(SqlValues, Len(SqlValues) - 2)
        End If

        If SqlSet.Length > 2 Then
            SqlSet = Left(SqlSet, Len(SqlSet) - 2)
        End If

        '---------------------------------------------------------------------
        ' Bucle de grabación
        '---------------------------------------------------------------------
        Dim SqlSet2 As String = ""

        Err.Number = 0
        ' HasChanges is True after any value was assigned or a row was added; if nothing changed,
        ' no command runs and the call still returns True.
        If DS_Txt.HasChanges Then
            For I As Integer = 0 To Lista.Count - 1
                SqlSet2 = SqlSet2 & "[" & Lista(I) & "] = @" & Lista(I) & ", "

                ' Values are passed by value. Byte arrays, decimals and dates get an explicit
                ' SqlDbType, and DateTime values are sent as Date, dropping the time, unless
                ' fnc_EsTipoHora lists the column.
                Dim Parametro As SqlClient.SqlParameter = CommandB.Parameters.AddWithValue("@" & Lista(I), Valores(I))

                If Valores(I).GetType().FullName = "System.Byte[]" Then
                    Parametro.SqlDbType = SqlDbType.Binary
                ElseIf Valores(I).GetType().FullName = "System.Decimal" Then
                    Parametro.SqlDbType = SqlDbType.Decimal
                ElseIf Valores(I).GetType().FullName = "System.DateTime" Then
                    If fnc_EsTipoHora(Lista(I)) Then
                        Parametro.SqlDbType = SqlDbType.DateTime
                    Else
                        Parametro.SqlDbType = SqlDbType.Date
                    End If
                End If
            Next

            ' One SqlCommand serves both statements: it starts as the UPDATE filtered by
            ' QueryWhere, and its text is replaced by the INSERT when GrabadoOK marks a new row.
            ' The adapter properties are only assigned here; the write itself happens through
            ' ExecuteNonQuery below.
            CommandB.CommandText = "UPDATE " & Tabla & " SET " & Left(SqlSet2, SqlSet2.Length - 2) & " WHERE " & Left(QueryWhere, Len(QueryWhere) - 4) & ";"
            CommandB.Connection = Conexion

            If EnTransaccion Then
                CommandB.Transaction = ActualTransaccion
            End If

            rst.UpdateCommand = CommandB
            rst.InsertCommand = CommandB

            If GrabadoOK Then
                CommandB.CommandText = "INSERT INTO " & Tabla & " (" & SqlInto & ") VALUES (" & SqlValues & ")"
                CommandB.Connection = Conexion

                If EnTransaccion Then
                    CommandB.Transaction = ActualTransaccion
                End If

                rst.InsertCommand = CommandB
            End If

            If EnTransaccion Then
                rst.InsertCommand.Transaction = ActualTransaccion
                rst.UpdateCommand.Transaction = ActualTransaccion
            End If

            ' Filter parameters are added after the column parameters; only the UPDATE's WHERE
            ' refers to them.
            sub_AgregaParametrosFiltro(CommandB, NombresFiltro, ValoresFiltro)

            Dim Ejecutado As Integer = CommandB.ExecuteNonQuery()

        End If

        ' From here on GrabadoOK no longer means insert versus update; it means no error occurred
        ' since the reset before the write loop.
        GrabadoOK = (Err.Number = 0)

        If Err.Number <> 0 Then
            ' Error 5 with messages turned off is reported to the caller as an existing record;
            ' any other error is shown only when Programando.ini exists in the application folder.
            If Err.Number = 5 And Not v_PermiteMsgAlEscribirRegistroNuevo Then
                v_UltimoErrorGrabar = eErroresGrabar.YaExisteElRegistro
            Else
                If IO.File.Exists(appPath(False) & "\Programando.ini") Then
                    Mensajes.msgTexto("Error al grabar:" & vbCrLf & vbCrLf & Err.Description, 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
                End If
            End If
        End If
        ' Resources are released and the shared connection is closed on both success and failure.
        rst.Dispose()
        CommandB.Dispose()
        DS_Txt.Dispose()

        fnc_CierraConexion(False)

        MantenerConexion = False

        '---------------------------------------------------------------------

        If GrabadoOK Then v_UltimoErrorGrabar = eErroresGrabar.Ninguno

        Return GrabadoOK

    End Function

    ' Indica si la columna de fecha guarda también la hora
    Private Shared Function fnc_EsTipoHora(ByVal Columna As String) As Boolean
        ' Only these column names keep their time part; any other DateTime column is written as
        ' SqlDbType.Date.
        Select Case Columna

            Case "HORFAC", "HORFAB", "HORALB", "HORPCL", "HORPRE", "HORFRD", "HORENT", "HORFRE", "HORACL"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ' Añade al comando los parámetros de los filtros
    Private Shared Sub sub_AgregaParametrosFiltro(ByVal Comando As SqlClient.SqlCommand, ByVal Nombres As List(Of String), ByVal ValoresFiltro As List(Of Object))
        ' Names already on the command are skipped, so a command that already holds them can be
        ' passed again without a duplicate-parameter error. The values are strings, built by the
        ' callers with ToString.
        For i As Integer = 0 To Nombres.Count - 1
            If Not Comando.Parameters.Contains(Nombres(i)) Then
                Comando.Parameters.AddWithValue(Nombres(i), ValoresFiltro(i))
            End If
        Next
    End Sub

    ' Función que borra los registros de una "Tabla" que cumplen los filtros.
    ' Devuelve si se ha podido realizar (True) o no (False)
    ' Si la operación no es válida, devuelve False.
    Public Shared Function BorrarRegistroNuevo(ByVal Tabla As String, ByVal Ubicacion As String, ParamArray Campos() As Object) As Boolean
        ' Same flag handling as EscribirRegistroNuevo: raised here and cleared in Finally.
        MantenerConexion = True

        Dim QueryStr As String
        Dim command As SqlClient.SqlCommand

        QueryStr = ""
        Dim FullConexion As Boolean = True


        ' With no pairs there would be no WHERE clause, so the call returns False and deletes
        ' nothing.
        If Campos.Length = 0 Then
            Return False
        Else

            command = New SqlClient.SqlCommand

            Dim QueryWhere As String = ""
            Dim NombresFiltro As New List(Of String)
            Dim ValoresFiltro As New List(Of Object)

            ' Si ya tengo la conexion abierta no es necesario abrirla de nuevo

            If Conexion IsNot Nothing Then
                ' Uses the same reuse rule as the write: the connection must be open and already
                ' on Ubicacion.
                If V_EstadoConexion <> ConnectionState.Closed Then
                    If Conexion.Database.ToUpper = Ubicacion.ToUpper Then
                        FullConexion = False
                    End If
                End If
            End If


            If FullConexion Then

                If Not fnc_AbreConexionBBDD(Ubicacion, 1) Then
                    Return False
                End If
            End If

            Try
                ' Campos holds name, value, name, value…, and values are rendered with the same
                ' rules as the write filters. An odd count sends Campos(i + 1) out of range, and
                ' the general Catch turns that into False.
                For i As Integer = 0 To Campos.Length - 1 Step 2

                    If TypeOf Campos(i + 1) Is Integer Or TypeOf Campos(i + 1) Is Long Or TypeOf Campos(i + 1) Is Short Or TypeOf Campos(i + 1) Is UInteger Or TypeOf Campos(i + 1) Is ULong Or TypeOf Campos(i + 1) Is UShort Or TypeOf Campos(i + 1) Is Double Then
                        QueryWhere = QueryWhere & Campos(i).ToString & " = " & Convert.ToString(Campos(i + 1), System.Globalization.CultureInfo.InvariantCulture) & " AND "
                    Else

                        If TypeOf Campos(i + 1) Is [Enum] Then
                            QueryWhere = QueryWhere & Campos(i).ToString & " = " & CInt(Campos(i + 1)).ToString & " AND "
                        Else
                            If TypeOf Campos(i + 1) Is Date Or TypeOf Campos(i + 1) Is DateTime Then
                                QueryWhere = QueryWhere & Campos(i).ToString & " = " & StringExtensions.FormatoSQL(CDate(Campos(i + 1)), True) & " AND "
                            Else
                                Dim NombreParametro As String = "@pFiltro" & (i \ 2).ToString
                                NombresFiltro.Add(NombreParametro)
                                ValoresFiltro.Add(Campos(i + 1).ToString)
                                QueryWhere = QueryWhere & Campos(i).ToString & " = " & NombreParametro & " AND "
                            End If
                        End If
                    End If


                Next


                ' All filters are joined with AND, so only rows that match every pair are deleted.
                QueryStr = "DELETE FROM " & Tabla & " WHERE " & Left(QueryWhere, Len(QueryWhere) - 4) & ";"

                Dim Ejecutado As Integer

                command = Conexion.CreateCommand()
                command.CommandText = QueryStr
                sub_AgregaParametrosFiltro(command, NombresFiltro, ValoresFiltro)

                If EnTransaccion Then
                    command.Transaction = ActualTransaccion
                End If

                Ejecutado = command.ExecuteNonQuery()

                ' Returns True whenever the statement runs, even if no row matched.
                Return True

            Catch ex As System.InvalidOperationException
                ' An invalid operation ends the call; Finally closes the connection.
                Return False
            Catch ex2 As System.Exception
                Return False
            Finally
                ' Runs on every exit from the Try, including Return True, so the command is
                ' disposed and the connection closed each time.
                command.Dispose()

                fnc_CierraConexion(False)
                MantenerConexion = False
            End Try
        End If
    End Function

#End Region


#End Region

End Class
