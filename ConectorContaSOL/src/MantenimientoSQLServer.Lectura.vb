' Reads data from SQL Server over a connection held in shared class state. Each public reader sets
' MantenerConexion and reuses the open connection only when it exists, is not flagged closed and
' already points at the database named by Ubicacion; otherwise it reopens it. Queries join any
' transaction in progress, read only the first row and turn it into a Collection keyed by column
' name, while the schema calls report table names. Failures inside the Try blocks do not
' propagate: readers return an empty Collection, False or an empty DataTable. Once the connection
' is open, their Finally blocks close it and clear MantenerConexion. LeerRegSelFicha also maps
' null joined columns through fnc_ValorOEnBlanco and fnc_ValorONoExiste.
Imports alnoMex_NetTxt2012

Imports System.Data.SqlClient
Imports System.IO

Partial Public Class MantenimientoSQLServer

#Region "Funciones"

#Region "Lectura De Datos"

#Region "Lectura Avanzada"

    ''' <summary>
    ''' Realiza el Select campos from tabla where indice:=valor and condicionDeseada 
    ''' </summary>
    ''' <param name="Seleccion"></param>
    ''' <param name="Ubicacion"></param>
    ''' <param name="DevolverNulos"></param>
    ''' <returns></returns>
    Public Shared Function LeerRegSel(ByVal Seleccion As String, ByVal Ubicacion As String, Optional ByVal DevolverNulos As Boolean = False) As Collection

        MantenerConexion = True
        Dim Col As New Collection, ValorCampo As Object, EspereReconexion As Boolean = True
        ' The result starts as the empty Col, which the loop fills in place, so a query with no
        ' rows returns an empty collection rather than Nothing.
        LeerRegSel = Col

        ' The database comparison ignores case, so Ubicacion "ventas" reuses a connection whose
        ' Database is "VENTAS"; any other mismatch makes fnc_AbreConexionBBDD open the requested
        ' database.
        If Conexion Is Nothing OrElse V_EstadoConexion = ConnectionState.Closed OrElse Conexion.Database.ToUpper <> Ubicacion.ToUpper Then
            If fnc_AbreConexionBBDD(Ubicacion, 1) = False Then
                LeerRegSel = New Collection
                Exit Function
            End If
        Else
            EspereReconexion = False
        End If

        Dim Comando As New SqlClient.SqlCommand(Seleccion, Conexion)

        ' Inside a transaction the command must carry ActualTransaccion, because SqlClient refuses
        ' to execute a command on a connection with a pending local transaction unless the command
        ' is enlisted in it.
        If EnTransaccion Then
            Comando.Transaction = ActualTransaccion
        End If

        If V_ActivarLOG Then Debug.Print("LeerRegSel " & Seleccion)

        Try
            Dim Registro As SqlClient.SqlDataReader = Comando.ExecuteReader

            With Registro

                ' Only the first row is read; any further rows the query returns are ignored.
                If .HasRows Then
                    .Read()

                    For Ind As Integer = 0 To .FieldCount - 1

                        ' A null in the first column ends the loop before anything is added, so
                        ' the row is treated as absent and the result is empty; nulls in later
                        ' columns fall through to the handling below.
                        If TypeOf .Item(Ind) Is DBNull Then
                            If Ind = 0 Then Exit For
                        End If

                        ' With DevolverNulos False, a null becomes whatever fnc_ValorNuloDB gives
                        ' for the column's .NET type name, such as "System.Int32"; with True,
                        ' DBNull.Value is stored as is.
                        If Not DevolverNulos AndAlso TypeOf Registro.Item(Ind) Is DBNull Then
                            ValorCampo = fnc_ValorNuloDB(Registro.GetFieldType(Ind).ToString)
                        Else
                            ValorCampo = Registro.Item(Ind)
                        End If
                        ' When the query repeats a column name, only the first value is kept;
                        ' Collection keys ignore case, so "Codigo" and "CODIGO" also count as one.
                        If Not Col.Contains(Registro.GetName(Ind)) Then
                            Col.Add(ValorCampo, Registro.GetName(Ind))
                        End If
                    Next
                End If

                .Close()
                .Dispose()
            End With

        Catch ex As Exception
            ' Any failure during the read discards partial results and returns an empty
            ' collection.
            LeerRegSel = New Collection
        Finally
            fnc_CierraConexion(False)
            MantenerConexion = False
        End Try
    End Function


#Region "Tablas"

    ''' <summary>
    ''' Returns False both when the table is absent and when the connection cannot be opened or the
    ''' schema query fails, so callers cannot tell these cases apart.
    ''' </summary>
    Public Shared Function fnc_ExisteTabla(NombreTabla As String, Ubicacion As String) As Boolean

        MantenerConexion = True
        Dim EspereReconexion As Boolean = True

        If Conexion Is Nothing OrElse V_EstadoConexion = ConnectionState.Closed OrElse Conexion.Database.ToUpper <> Ubicacion.ToUpper Then
            If fnc_AbreConexionBBDD(Ubicacion, 1) = False Then
                Return False
            End If
        Else
            EspereReconexion = False
        End If

        Try

            ' TABLE_TYPE is not checked, so any entry the Tables schema collection lists, in any
            ' schema, counts as a match.
            Dim lista As DataTable = Conexion.GetSchema("tables")

            ' The TABLE_NAME comparison ignores case, as the DataTable default does.
            For Each fila As DataRow In lista.Rows
                If String.Compare(CStr(fila("TABLE_NAME")), NombreTabla, True) = 0 Then Return True
            Next
            Return False

        Catch ex As Exception
            Return False
        Finally
            fnc_CierraConexion(False)
            MantenerConexion = False
        End Try


    End Function
    ''' <summary>
    ''' Devuelve listado de tablas existentes en BBDD
    ''' </summary>
    ''' <param name="Ubicacion">
    ''' </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function fnc_ObtenerListadoTablas(Ubicacion As String) As DataTable

        MantenerConexion = True
        Dim EspereReconexion As Boolean = True

        If Conexion Is Nothing OrElse V_EstadoConexion = ConnectionState.Closed OrElse Conexion.Database.ToUpper <> Ubicacion.ToUpper Then
            If fnc_AbreConexionBBDD(Ubicacion, 1) = False Then
                Return New DataTable
            End If
        Else
            EspereReconexion = False
        End If

        Try

            Dim lista As DataTable = Conexion.GetSchema("tables")

            'PK de la tabla, para mejorar la busqueda  
            Try
                ' Setting the key fails when the same name exists in two schemas, for example
                ' dbo.Clientes and ventas.Clientes; if the two-column fallback also fails, the
                ' outer catch returns an empty table.
                lista.PrimaryKey = New DataColumn() {lista.Columns("TABLE_NAME")}
            Catch exClave As Exception
                lista.PrimaryKey = New DataColumn() {lista.Columns("TABLE_SCHEMA"), lista.Columns("TABLE_NAME")}
            End Try
            ' The table is returned with TABLE_NAME as its key, so callers can use Rows.Find on
            ' it. When a name repeats across schemas the key is TABLE_SCHEMA plus TABLE_NAME.
            Return (lista)

        Catch ex As Exception
            ' A schema error returns an empty table, not Nothing.
            Return New DataTable
        Finally
            fnc_CierraConexion(False)
            MantenerConexion = False
        End Try

    End Function

#End Region

#Region "Consultar"

    ''' <summary>
    ''' Shared guard read by the When filter below, so an InvalidOperationException reaches the
    ''' retry branch only while it is False; it is handed to fnc_Reintento together with the nested
    ''' call.
    ''' </summary>
    Private Shared ReintentandoLeerRegSelFicha As Boolean

    Public Shared Function LeerRegSelFicha(ByVal Seleccion As String, ByVal Ubicacion As String) As Collection

        MantenerConexion = True
        Dim ValorCampo As Object, EspereReconexion As Boolean = True, ValorCampoCte As String = ""
        Dim ColNulos As New Collection, ColCampo As Collection, ColCampoSubTabla As Collection, ValorCampoTabla As String = ""

        ' The result is built in the function's own return variable, so each Add below updates
        ' what is returned.
        LeerRegSelFicha = New Collection

        If Conexion Is Nothing OrElse V_EstadoConexion = ConnectionState.Closed OrElse Conexion.Database.ToUpper <> Ubicacion.ToUpper Then
            If fnc_AbreConexionBBDD(Ubicacion, 1) = False Then
                LeerRegSelFicha = New Collection
                Exit Function
            End If
        Else
            EspereReconexion = False
        End If

        Dim Comando As New SqlClient.SqlCommand(Seleccion, Conexion)

        If EnTransaccion Then
            Comando.Transaction = ActualTransaccion
        End If

        ' The parentheses around Seleccion pass it as a value copy, so this call cannot change the
        ' query text held by the caller.
        prc_InicializaControlNulos1((Seleccion), ValorCampoCte, ColNulos)

        If V_ActivarLOG Then Debug.Print("LeerRegSelFicha " & Seleccion)

        Dim Registro As SqlClient.SqlDataReader = Nothing
        Try
            Registro = Comando.ExecuteReader

            With Registro

                If .HasRows Then
                    .Read()

                    ' Runs after Read, so the current row's values are available to it together
                    ' with ValorCampoCte and ColNulos.
                    prc_InicializaControlNulos2(ValorCampoCte, ColNulos, Registro)

                    For Ind As Integer = 0 To .FieldCount - 1
                        ValorCampoTabla = Registro.GetName(Ind)
                        ' As in LeerRegSel, a null first column stops the loop before any Add,
                        ' giving an empty collection.
                        If TypeOf Registro.Item(Ind) Is DBNull Then
                            If Ind = 0 Then Exit For
                            ' ColNulos is keyed by the last three characters of the column name,
                            ' so a null column "NombreCLI" is looked up under "CLI"; null columns
                            ' with no entry get the type default from fnc_ValorNuloDB.
                            If ColNulos.Contains(ValorCampoTabla.Right(3)) Then
                                ColCampo = ColNulos(ValorCampoTabla.Right(3))
                                ' Each entry holds SUBTABLAESNULL, CAMPOS_SUBTABLA and
                                ' CAMPOTABLAPPAL. A column listed in CAMPOS_SUBTABLA is resolved
                                ' through fnc_ValorOEnBlanco whether or not the flag is set; an
                                ' unlisted column goes to fnc_ValorONoExiste only when it is set.
                                If ColCampo("SUBTABLAESNULL") Then            'Si esta subtabla esta nula
                                    If ColCampo("CAMPOS_SUBTABLA").Contains(ValorCampoTabla) Then

                                        ValorCampo = fnc_ValorOEnBlanco(Registro, ColCampo, ValorCampoTabla)

                                    Else 'configuro el null por defecto
                                        ' Here the CAMPOS_SUBTABLA collection itself is passed as
                                        ' Campo, so it must also carry a CAMPOTABLAPPAL key for
                                        ' fnc_ValorONoExiste to find the main-table field.
                                        ColCampoSubTabla = ColCampo("CAMPOS_SUBTABLA")
                                        ValorCampo = fnc_ValorONoExiste(Registro, ColCampoSubTabla, ValorCampoTabla)
                                    End If

                                Else
                                    If ColCampo("CAMPOS_SUBTABLA").Contains(ValorCampoTabla) Then

                                        ValorCampo = fnc_ValorOEnBlanco(Registro, ColCampo, ValorCampoTabla)
                                    Else
                                        ValorCampo = fnc_ValorNuloDB(Registro.GetFieldType(Ind).ToString)
                                    End If
                                End If

                            Else
                                ValorCampo = fnc_ValorNuloDB(Registro.GetFieldType(Ind).ToString)
                            End If

                        Else
                            ValorCampo = Registro.Item(Ind)
                        End If
                        ' There is no duplicate check here: a repeated column name makes Add throw
                        ' an ArgumentException, which the general catch turns into an empty
                        ' collection.
                        LeerRegSelFicha.Add(ValorCampo, ValorCampoTabla)

                    Next
                End If

                .Close()
                .Dispose()
            End With

        Catch ex As InvalidOperationException When Not ReintentandoLeerRegSelFicha
            ' An InvalidOperationException re-runs the whole read once with the same arguments;
            ' a second one returns an empty collection. The nested call opens and closes its own
            ' connection, and then this call's Finally still runs.
            If Registro IsNot Nothing AndAlso Not Registro.IsClosed Then Registro.Close()
            LeerRegSelFicha = fnc_Reintento(ReintentandoLeerRegSelFicha, Function() LeerRegSelFicha(Seleccion, Ubicacion))
        Catch ex As Exception
            If Registro IsNot Nothing AndAlso Not Registro.IsClosed Then Registro.Close()
            LeerRegSelFicha = New Collection
        Finally
            fnc_CierraConexion(False)
            MantenerConexion = False
        End Try
    End Function

    ''' <summary>
    ''' Gives a value for a null joined column, based on the main-table field named by
    ''' CAMPOTABLAPPAL: when that field is empty the result is blank, and when it holds a value the
    ''' result is the text "No existe...".
    ''' </summary>
    Public Shared Function fnc_ValorONoExiste(ByRef Registro As SqlClient.SqlDataReader, ByRef Campo As Collection, ByRef CampoSubTablaLeftJoin As String) As Object
        Dim Ncampo As String = Campo.Item("CAMPOTABLAPPAL"), valor As Object
        On Error Resume Next
        ' TipoCampo comes from the runtime type of the field's value, so a null main field reads
        ' as "System.DBNull", lands in Case Else and returns an empty string.
        Dim IndiceCampoEnTabla As Integer = Registro.GetOrdinal(Ncampo), TipoCampo As String = Registro(Ncampo).GetType.ToString

        ' Under Resume Next, a field missing from the query leaves TipoCampo empty. Case Else then
        ' fails on the same field, so the error handler runs and the function returns Nothing; the
        ' message appears only when Programando.ini exists in the application folder.
        If Err.Number <> 0 AndAlso IO.File.Exists(Rutinas.appPath(False) & "\Programando.ini") Then
            msgTexto("Falta campo " & Ncampo & " en la consulta", 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
        End If

        On Error GoTo fnc_ValorCampoTabla_Error

        Select Case TipoCampo
            Case "System.Decimal", "System.Double", "System.Single", "System.Int64", "System.Int32", "System.Int16", "System.Integer", "System.Long", "System.Byte"
                If IsDBNull(Registro.Item(Ncampo)) Then
                    valor = 0
                Else
                    valor = Registro.Item(Ncampo)
                End If
                ' Worked example: a main field of 0 returns an empty string, while 17 returns "No
                ' existe...".
                If valor = 0 Then
                    Return ""
                Else
                    Return "No existe..."
                End If

            Case "System.DateTime"
                If IsDBNull(Registro.Item(Ncampo)) Then
                    valor = #1/1/1900#
                Else
                    valor = Registro.Item(Ncampo)
                End If
                If valor = #1/1/1900# Then
                    Return #1/1/1900#
                Else
                    Return "No existe..."
                End If

            Case "System.String"
                If IsDBNull(Registro.Item(Ncampo)) Then
                    valor = ""
                Else
                    valor = Registro.Item(Ncampo)
                End If
                ' Whitespace-only text counts as empty, so "  " returns an empty string.
                If valor.Trim = "" Then
                    Return ""
                Else
                    Return "No existe..."
                End If

            Case Else
                If IsDBNull(Registro.Item(Ncampo)) Then
                    valor = ""
                Else
                    valor = Registro.Item(Ncampo)
                End If
                Return valor

        End Select

fnc_ValorCampoTabla_Exit:
        Exit Function

fnc_ValorCampoTabla_Error:

        ' Without Programando.ini the error is silent, and Resume leaves the function with no
        ' value assigned.
        If IO.File.Exists(Rutinas.appPath(False) & "\Programando.ini") Then
            msgTexto("Error en campo " & Ncampo & vbNewLine & vbNewLine & Err.Description, 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
        End If

        Resume fnc_ValorCampoTabla_Exit

    End Function

    ''' <summary>
    ''' Works like fnc_ValorONoExiste, but when the main-table field holds a value it returns the
    ''' joined column CampoSubTablaLeftJoin itself instead of a text marker.
    ''' </summary>
    Public Shared Function fnc_ValorOEnBlanco(ByRef Registro As SqlClient.SqlDataReader, ByRef Campo As Collection, ByRef CampoSubTablaLeftJoin As String) As Object
        Dim Ncampo As String = Campo.Item("CAMPOTABLAPPAL")
        On Error Resume Next
        ' A missing main field leaves TipoCampo empty; the Case Else read of that field then
        ' raises the error that sends control to the handler, which returns Nothing.
        Dim TipoCampo As String = Registro(Ncampo).GetType.ToString

        If Err.Number <> 0 AndAlso IO.File.Exists(Rutinas.appPath(False) & "\Programando.ini") Then
            msgTexto("Falta campo " & Ncampo & " en la consulta", 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
        End If

        On Error GoTo fnc_ValorCampoTabla_Error

        Select Case TipoCampo
            Case "System.Decimal", "System.Double", "System.Single", "System.Int64", "System.Int32", "System.Int16", "System.Integer", "System.Long", "System.Byte"
                ' Worked example: a main field of 0 returns an empty string, while 17 returns
                ' CampoSubTablaLeftJoin; from LeerRegSelFicha that column is the null one, so
                ' DBNull.Value comes back.
                If Registro.Item(Ncampo) = 0 Then
                    Return ""
                Else
                    Return Registro.Item(CampoSubTablaLeftJoin)
                End If

            Case "System.DateTime"
                If Registro.Item(Ncampo) = #1/1/1900# Then
                    Return #1/1/1900#
                Else
                    Return Registro.Item(CampoSubTablaLeftJoin)
                End If

            Case "System.String"
                If Registro.Item(Ncampo).Trim = "" Then
                    Return ""
                Else
                    Return Registro.Item(CampoSubTablaLeftJoin)
                End If

            Case Else
                ' A null main field has runtime type System.DBNull, so it reaches this branch and
                ' returns an empty string.
                If IsDBNull(Registro.Item(Ncampo)) Then Return ""
                Return Registro.Item(CampoSubTablaLeftJoin)
        End Select

fnc_ValorCampoTabla_Exit:
        Exit Function

fnc_ValorCampoTabla_Error:

        If IO.File.Exists(Rutinas.appPath(False) & "\Programando.ini") Then
            msgTexto("Error en campo " & Ncampo & vbNewLine & vbNewLine & Err.Description, 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
        End If

        Resume fnc_ValorCampoTabla_Exit

    End Function

#End Region
#End Region
#End Region
#End Region
End Class
