Option Explicit On
Option Strict Off
Imports System.Data.SqlClient
Imports System.Timers

Partial Public Class MantenimientoSQLServer
    '============================================================================================
    ' Modulo de mantenimiento de sql server nativo, leer o grabar.
    ' es necesario que tenga las siguientes sentencias:
    ' Imports System.Data.SqlServer
    ' Public Conexion As New SqlClient.SqlConnection y que esté cerrada
    '
    ' Por lo demás, no depende de ningún elemento con respecto a la parte pública relacionada con
    ' el mantenimiento, salvo Err.Description
    ' y aunque se ha intentado dejar idioma-independiente, puede quedar alguna referencia por ahí
    '============================================================================================

    '================================================================
    ' Gestion de conexion:
    '================================================================
    ' Para activar el Logging. Pensada para usarla despues de haber establecido sesion
    Public Shared V_ActivarLOG As Boolean = False
    ' Si se activa el Keep Alive, para cerrar manualmente cuando se
    ' se haya acabado el pase periodico (de momento afecta a grabar y leer y a leer estructuras)
    Private Shared MantenerConexion As Boolean = False

    ' Conexion actual. Si está Nothing no hay conexión activa (puede ser por error
    ' en la llamada y falte Set Conexion = New SqlConnection)
    Public Shared WithEvents Conexion As SqlConnection

    ' Estamos en medio de una transaccion
    Public Shared ActualTransaccion As SqlTransaction = Nothing

    ' Las escrituras concurrentes no estan bien soportadas por la consola de sql, aunque si se puede dar el caso.
    ' para evitar problemas revisaré las colisiones y trataré las aperturas de conexión de forma simultánea
    ' dando tiempo a que termine la que ya ha comenzado
    Private Shared TiempoConcesion As New Stopwatch
    ' El cambio de esatdo afecta cuando la conexion la lleva a nivel de conexion
    ' (y no de sentencia, que es como está ahora)
    Private Shared Property V_EstadoConexion As ConnectionState = ConnectionState.Closed
    Public Shared ReadOnly Property EnTransaccion() As Boolean
        Get
            ' This is True whenever a transaction object is held, whether or not it has been
            ' committed.
            Return ActualTransaccion IsNot Nothing
        End Get
    End Property
    Private Shared Sub Conexion_StateChange(sender As Object, e As System.Data.StateChangeEventArgs) Handles Conexion.StateChange
        Dim X As Integer
        ' Other methods test this field rather than Conexion.State.
        V_EstadoConexion = e.CurrentState

        If V_EstadoConexion = ConnectionState.Closed Then
            Debug.Print("Evento. He cerrado la conexión")
        End If
    End Sub


    Public Shared Function fnc_ExisteBaseDatos(Ubicacion As String, ByRef MensajeError As String, _
                           CrearSiNoExiste As Boolean, _
                           Optional ByVal NumeroDeIntentos As Integer = 1) As Boolean
        Return False
    End Function

    Private Shared Sub prc_Fin()
        ' no se si este fin hace falta, pero no molestará
    End Sub

    Public Shared Function fnc_ConexionAbierta(Ubicacion As String) As Boolean
        ' Database names are compared ignoring case. The result is True only if the connection is
        ' open on that database.
        If Conexion IsNot Nothing AndAlso V_EstadoConexion = ConnectionState.Open AndAlso Conexion.Database.ToUpper = Ubicacion.ToUpper Then
            Return True
        Else
            Return False
        End If

    End Function

    ' Abre la conexion contra una base de datos
    Public Shared Function fnc_AbreConexionBBDD(Ubicacion As String, _
                           Optional ByVal NumeroDeIntentos As Integer = 1) As Boolean
        Dim X As Integer
        Dim PudoConectar As Boolean = False
        Dim TiempoAperturas As New Stopwatch
        ' Lo primero, comprobar si está abierta o hay que cambiarla. Pero con parche gordo.
        On Error Resume Next
        V_AperturasBBDD += 1

        TiempoAperturas.Reset()
        TiempoAperturas.Start()
        If Conexion IsNot Nothing AndAlso V_EstadoConexion <> ConnectionState.Closed Then
            Err.Number = 0
            'ESTO (Conexion.State <> ConnectionState.Closed)SE HA PUESTO POREQUE NO SE HACE EL EVENTO, igual porque se cierra a todas o porque se ha lidiado con ella.
            If Ubicacion <> "alnoMex360" AndAlso Ubicacion <> "" Then
                Dim CR1 As New SqlClient.SqlCommand
                CR1.Connection = Conexion
                ' A "]" is doubled so the name stays one bracketed identifier: A]B becomes [A]]B].
                CR1.CommandText = "USE [" & Ubicacion.Replace("]", "]]") & "]"
                CR1.ExecuteNonQuery()
                CR1.Dispose()

                ' A successful USE keeps the open connection and only changes its database. If it
                ' fails, the connection is force-closed and a new one is opened below.
                If Err.Number = 0 Then
                    Debug.Print("Base de datos cambiada a: " & Ubicacion & " en " & TiempoAperturas.ElapsedMilliseconds)
                    Return True
                End If
                fnc_CierraConexion(True)
            Else
                fnc_CierraConexion(True)
            End If
        End If

        Do
            Dim Cs As New SqlClient.SqlConnectionStringBuilder

            With Cs
                .InitialCatalog = Ubicacion
                .DataSource = Sesion.UsuarioRegistrado.cIPServidor
                .UserID = Sesion.UsuarioRegistrado.cUsuarioLetra
                .Password = Sesion.UsuarioRegistrado.cPasswordNube
            End With

            Err.Number = 0
            ' Assigning a new object to a WithEvents field moves the StateChange handler onto it,
            ' so V_EstadoConexion keeps following whichever connection is current.
            Conexion = New SqlConnection(Cs.ConnectionString)
            Conexion.Open()
            If Err.Number = 0 Then
                Debug.Print("Abriendo base de datos (" & V_AperturasBBDD & "): " & Ubicacion & " en " & TiempoAperturas.ElapsedMilliseconds)
                PudoConectar = True
            End If
            X += 1
        Loop Until X >= NumeroDeIntentos Or PudoConectar = True

        ' The result reflects only the last attempt's Err.Number.
        If Err.Number <> 0 Then
            Return False
        End If

        Return True
    End Function

    ' Cierre normal, cuando ya no se utilice conexion
    ' (aunque todavia permanece abierta, para ahorar tiempo
    '  en la siguiente sentencia)
    Public Shared Function fnc_CierraConexion(Optional ByVal Forzar As Boolean = False) As Boolean

        ' NO INTENTO LA APERTURA SI ESTÁ CONCURRENTE PORQUE UNA APLICACION ASI NO PERMITE
        ' ABRIR OTRA INSTACIA Y SI SE DA EL CASO EN MULTIUSUARIO, QUE CERRANDO SE SOLVENTARÁ,
        ' SE HARÁ DE FORMA DIECTA.
        If Forzar = False Then
            Return True
        End If

        If Conexion Is Nothing OrElse V_EstadoConexion = ConnectionState.Closed Then
            Return True
        End If

        Try
            ' Prevenir errores en la revision - posterior a la refactorizacion
            If EnTransaccion Then
                Try
                    'Bug de vb, tambien cuando son subfunciones y llaman al inferior
                    ActualTransaccion.Rollback()
                Catch ex As Exception

                Finally
                End Try

                ActualTransaccion.Dispose()
                ActualTransaccion = Nothing
            End If

            ' Close raises StateChange, which sets V_EstadoConexion to Closed.
            Conexion.Close()
            Conexion.Dispose()

            Return True
        Catch ex As Exception
            Return False
        Finally
            Debug.Print("Cerrando forzando")
            ' This runs on every forced close, whether it succeeded or failed.
            GC.Collect()
        End Try

    End Function

    Private Shared Sub prc_CierraConexionTick(sender As Object, e As ElapsedEventArgs)
    End Sub

    ' Valor a devolver cuando un valor sql no tiene salida real
    Public Shared Function fnc_ValorNuloDB(TipoDato As String) As Object
        ' TipoDato is a Type.ToString() name such as "System.Int32". Integers give an Integer 0
        ' and Double gives a Decimal 0D, not the column's own type. Any unlisted type, such as
        ' Boolean, gives "".
        Select Case TipoDato
            '// hay que sustituir con proposito el numero, para que no se machaquen a 0
            Case "System.Int64", "System.Int32", "System.Int16", "System.Integer", "System.Long", "System.Byte" ' long o integer
                Return 0
            Case "System.Decimal", "System.Double"
                Return 0D
            Case "System.Single"
                Return 0.0F
            Case "System.DateTime"
                Return #1/1/1900#
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Repeats a failed call once: Reintentando stays True while Llamada runs, so the method's
    ''' own guard lets a second failure through to its other error handling.
    ''' </summary>
    Private Shared Function fnc_Reintento(Of T)(ByRef Reintentando As Boolean, ByVal Llamada As Func(Of T)) As T
        Reintentando = True
        Try
            Return Llamada()
        Finally
            Reintentando = False
        End Try
    End Function

#Region "config"

    ' Lo uso en varios repositorios. Imparcial.

    ' Esto es necesario porque a veces puede ocurrir que se grabe dos veces simultaneamente con la misma clave falsamente
    Public Shared Function prc_LeerConfiguraciones(Campos As String, Ubicacion As String) As Collection
        ' Unused prefixes are passed as "", and empty prefixes add no OR clause.
        Return prc_LeerConfiguraciones(Campos, "", "", "", "", "", Ubicacion)
    End Function
    Public Shared Function prc_LeerConfiguraciones(Campos As String, Campos2 As String, Ubicacion As String) As Collection
        Return prc_LeerConfiguraciones(Campos, Campos2, "", "", "", "", Ubicacion)
    End Function
    Public Shared Function prc_LeerConfiguraciones(Campos As String, Campos2 As String, Campos3 As String, Ubicacion As String) As Collection
        Return prc_LeerConfiguraciones(Campos, Campos2, Campos3, "", "", "", Ubicacion)
    End Function
    Public Shared Function prc_LeerConfiguraciones(Campos As String, Campos2 As String, Campos3 As String, Campos4 As String, Ubicacion As String) As Collection
        Return prc_LeerConfiguraciones(Campos, Campos2, Campos3, Campos4, "", "", Ubicacion)
    End Function
    Public Shared Function prc_LeerConfiguraciones(Campos As String, Campos2 As String, Campos3 As String, Campos4 As String, Campos5 As String, Ubicacion As String) As Collection
        Return prc_LeerConfiguraciones(Campos, Campos2, Campos3, Campos4, Campos5, "", Ubicacion)
    End Function
    Public Shared Function prc_LeerConfiguraciones(Campos As String, Campos2 As String, Campos3 As String, Campos4 As String, Campos5 As String, Campos6 As String, Ubicacion As String) As Collection
        MantenerConexion = True
        Dim TR As Collection
        Dim SC As String
        Dim T As New Collection
        Dim Valor
        Dim Clave As String
        Dim RS As SqlDataReader
        Dim CR As SqlCommand
        Dim NoCerrar As Boolean = True
        Static Reintentando As Boolean
        ' Each prefix matches codes that start with it. Any % or _ inside a prefix still works as
        ' a LIKE wildcard.
        SC = "CODCFG LIKE @Campos + '%'"
        If Campos2 <> "" Then SC = SC & " OR CODCFG LIKE @Campos2 + '%'"
        If Campos3 <> "" Then SC = SC & " OR CODCFG LIKE @Campos3 + '%'"
        If Campos4 <> "" Then SC = SC & " OR CODCFG LIKE @Campos4 + '%'"
        If Campos5 <> "" Then SC = SC & " OR CODCFG LIKE @Campos5 + '%'"
        If Campos6 <> "" Then SC = SC & " OR CODCFG LIKE @Campos6 + '%'"

        ' The current connection is reused only when it is open on this same database. Otherwise
        ' fnc_AbreConexionBBDD switches to it or reopens.
        If Not (Conexion IsNot Nothing AndAlso
                V_EstadoConexion <> ConnectionState.Closed AndAlso
                Conexion.Database.ToUpper = Ubicacion.ToUpper) Then

            ' A failed open returns an empty collection, the same as a query with no rows.
            If Not fnc_AbreConexionBBDD(Ubicacion) Then
                Return New Collection ' 'error
            End If
        Else
            NoCerrar = False
        End If

        If V_ActivarLOG Then Debug.Print("LeerConfiguraciones " & Campos)

        Try
            TR = New Collection()

            CR = New SqlClient.SqlCommand("SELECT * FROM F_CFG WHERE " & SC & " ORDER BY CODCFG;", Conexion)
            If EnTransaccion Then
                CR.Transaction = ActualTransaccion
            End If
            ' @Campos is always added. A Nothing prefix becomes "", which matches every code.
            CR.Parameters.AddWithValue("@Campos", If(Campos, ""))
            If Campos2 <> "" Then CR.Parameters.AddWithValue("@Campos2", Campos2)
            If Campos3 <> "" Then CR.Parameters.AddWithValue("@Campos3", Campos3)
            If Campos4 <> "" Then CR.Parameters.AddWithValue("@Campos4", Campos4)
            If Campos5 <> "" Then CR.Parameters.AddWithValue("@Campos5", Campos5)
            If Campos6 <> "" Then CR.Parameters.AddWithValue("@Campos6", Campos6)
            RS = CR.ExecuteReader
            If RS.HasRows Then
                ' Mientras haya resultado
                While RS.Read
                    ' TIPCFG 0 takes the numeric column. Any other type takes the text column.
                    If RS("TIPCFG") = 0 Then
                        Valor = RS("NUMCFG")
                    Else
                        Valor = RS("TEXCFG")
                    End If

                    Clave = RS("CODCFG")
                    ' Keys are the config codes compared without case. A repeated key makes Add
                    ' throw, and the whole result becomes an empty collection.
                    TR.Add(Valor, Clave)
                End While
            End If
            CR.Dispose()
            RS.Close()
            RS.Dispose()
        Catch ex As InvalidOperationException When Not Reintentando
            '////No hay resultados que leer. error del porveedor es que un reader no puede ejecutar el close si no ha terminado
            Return fnc_Reintento(Reintentando, Function() prc_LeerConfiguraciones(Campos, Campos2, Campos3, Campos4, Campos5, Campos6, Ubicacion))
        Catch ex As Exception
            If RS IsNot Nothing AndAlso Not RS.IsClosed Then RS.Close()
            TR = New Collection()
        Finally
            fnc_CierraConexion()
            MantenerConexion = False
        End Try

        Return TR
    End Function

    Public Shared Function prc_GrabarConfiguraciones(Tabla As Collection, Ubicacion As String) As Boolean
        MantenerConexion = True
        Dim NoCerrar As Boolean = True
        Static Reintentando As Boolean

        If Not (Conexion IsNot Nothing AndAlso
                V_EstadoConexion <> ConnectionState.Closed AndAlso
                Conexion.Database.ToUpper = Ubicacion.ToUpper) Then

            ' Failing to open returns False before anything is written.
            If Not fnc_AbreConexionBBDD(Ubicacion) Then
                Return False ' 'error
            End If
        Else
            NoCerrar = False
        End If

        Try

            Return EscribirRegistrosNuevosSobreescribiendo(
                "F_CFG",
                Tabla,
                Ubicacion,
                Nothing,
                Nothing,
                Nothing,
                fnc_ObtenerClaves("F_CFG", Ubicacion)
            )
        Catch ex As InvalidOperationException When Not Reintentando
            '////No hay resultados que leer. error del porveedor es que un reader no puede ejecutar el close si no ha terminado
            Return fnc_Reintento(Reintentando, Function() prc_GrabarConfiguraciones(Tabla, Ubicacion))
        Catch ex As Exception
            ' Any error other than a first InvalidOperationException is reported as False.
            Return False
        Finally
            fnc_CierraConexion()
            MantenerConexion = False
        End Try
    End Function

#End Region

    Public Shared Function CargaTabla(Seleccion As String, Ubicacion As String, Optional IndiceTabla As String = "", Optional DevolverNulos As Boolean = True) As Collection
        MantenerConexion = True
        Dim TR, RTR As Collection
        Dim RS As SqlDataReader
        Dim CR As SqlCommand
        Dim Indice As String = ""
        Dim Valor
        Dim NoCerrar As Boolean = True
        Static Reintentando As Boolean

        If Not (Conexion IsNot Nothing AndAlso
                V_EstadoConexion <> ConnectionState.Closed AndAlso
                Conexion.Database.ToUpper = Ubicacion.ToUpper) Then

            If Not fnc_AbreConexionBBDD(Ubicacion) Then
                Return New Collection 'error. Abortamos.
            End If
        Else
            NoCerrar = False
        End If

        If V_ActivarLOG Then Debug.Print("Carga tabla " & Seleccion)
        Try
            TR = New Collection

            CR = New SqlCommand(Seleccion, Conexion)

            ' y este parche que hay que hacer todas las veces. menos mal que esta programado en 
            ' una msgbox del vamos a quitarlo, como siempre.
            If EnTransaccion Then
                ' A command on a connection with a pending local transaction must be given that
                ' transaction, or ExecuteReader throws InvalidOperationException.
                CR.Transaction = ActualTransaccion
            End If
            RS = CR.ExecuteReader

            If RS.HasRows Then
                ' Mientras haya resultado
                While RS.Read
                    RTR = New Collection()
                    For X As Integer = 0 To RS.FieldCount - 1
                        ' With DevolverNulos False, DBNull becomes the type default from
                        ' fnc_ValorNuloDB. The default True keeps DBNull.
                        If Not DevolverNulos AndAlso TypeOf (RS(X)) Is System.DBNull Then
                            Valor = fnc_ValorNuloDB(RS.GetFieldType(X).ToString)
                        Else
                            Valor = RS(X)
                        End If

                        If IndiceTabla <> "" Then
                            ' The column name must equal IndiceTabla exactly, including case.
                            If RS.GetName(X) = IndiceTabla Then
                                Indice = Valor
                            End If
                        End If

                        ' Values dated 1899 are kept as time of day only. For example, 30/12/1899
                        ' 14:05:00 becomes 14:05:00 with no meaningful date part.
                        If RS.GetFieldType(X) = GetType(Date) AndAlso IsDate(Valor) AndAlso CDate(Valor).Year = 1899 Then
                            Valor = CDate(Format(Valor, "HH:mm:ss"))
                        End If
                        ' A repeated column name keeps only its first value. Collection keys
                        ' ignore case, so "Codigo" and "CODIGO" also collide.
                        If Not RTR.Contains(RS.GetName(X)) Then
                            RTR.Add(Valor, RS.GetName(X))
                        End If
                    Next
                    If IndiceTabla = "" Then
                        TR.Add(RTR)
                    Else
                        ' Rows with an empty index value are added without a key. A repeated key
                        ' raises an ArgumentException, and the method then returns an empty
                        ' collection.
                        If Indice <> "" Then
                            TR.Add(RTR, Indice)
                        Else
                            TR.Add(RTR)
                        End If
                    End If
                End While
            End If
            CR.Dispose()
            RS.Close()
            RS.Dispose()
        Catch ex As InvalidOperationException When Not Reintentando
            '////No hay resultados que leer. error del porveedor es que un reader no puede ejecutar el close si no ha terminado
            Debug.Print("CargaTabla -> " & ex.Message)
            Return fnc_Reintento(Reintentando, Function() CargaTabla(Seleccion, Ubicacion, IndiceTabla, DevolverNulos))
        Catch ex As SqlException
            Debug.Print("CargaTabla -> " & ex.Message)
            Return New Collection
        Catch ex As Exception
            If RS IsNot Nothing AndAlso Not RS.IsClosed Then RS.Close()
            Debug.Print("CargaTabla -> " & ex.Message)
            Return New Collection
        Finally
            fnc_CierraConexion()
            MantenerConexion = False
        End Try
        Return TR
    End Function


    ' Carga tabla para Tipos de materias, que lee con diferentes ids
    ' de ubicacion
    Public Shared Function CargaTablaMI1(Seleccion As String, Ubicacion As String, Optional IndiceTabla As String = "") As Collection
        MantenerConexion = True
        Dim TR, RTR As Collection
        Dim NoCerrar As Boolean = True
        Static Reintentando As Boolean

        If Not (Conexion IsNot Nothing AndAlso
                V_EstadoConexion <> ConnectionState.Closed AndAlso
                Conexion.Database.ToUpper = Ubicacion.ToUpper) Then

            If Not fnc_AbreConexionBBDD(Ubicacion) Then
                Return New Collection ' abortar por error
            End If
        Else
            NoCerrar = False
        End If

        If V_ActivarLOG Then Debug.Print("CargaTablaMI1 " & Seleccion)
        Try
            RTR = New Collection

            '/// Ubicacion y seleccion se ha de grabar primero.
            '////Cuando la seleccion tiene orden no es un caracter no es muy util
            TR = CargaTabla(Seleccion, Ubicacion, IndiceTabla)
            For Each S As Collection In TR
                If IndiceTabla <> "" Then
                    ' When IndiceTabla is given, rows are keyed by CODMI1 whatever column
                    ' IndiceTabla names, so the result must contain CODMI1. A code present in both
                    ' databases makes Add fail and an empty collection is returned.
                    RTR.Add(S, CStr(S("CODMI1")))
                Else
                    RTR.Add(S)
                End If
            Next S

            ' Habrá que hacer un parche para bbdd localizadas de manera no habitual
            Dim Partes As String() = Ubicacion.Split(CChar("-"))
            ' Template rows come from the database named by the text before the first "-" plus
            ' "-MODELOS". For example, ABC-XYZ reads ABC-MODELOS. This call also leaves the shared
            ' connection on that database.
            TR = CargaTabla(Seleccion, Partes(0) & "-MODELOS", IndiceTabla)
            For Each S As Collection In TR
                If IndiceTabla <> "" Then
                    RTR.Add(S, CStr(S("CODMI1")))
                Else
                    RTR.Add(S)
                End If
            Next S
            ' Ahora el resultado pasará ordenadamente.
            Return RTR

        Catch ex As InvalidOperationException When Not Reintentando
            '////No hay resultados que leer. error del porveedor es que un reader no puede ejecutar el close si no ha terminado
            Return fnc_Reintento(Reintentando, Function() CargaTablaMI1(Seleccion, Ubicacion, IndiceTabla))
        Catch ex As SqlException
            Return New Collection
        Catch ex As Exception
            Return New Collection
        Finally
            fnc_CierraConexion()
            MantenerConexion = False
        End Try
    End Function

    ''' <summary>
    ''' Devuelve los valores por defecto de una tabla
    ''' </summary>
    ''' <param name="Tabla"></param>
    ''' <param name="Ubicacion"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function LeerDatosDefectoTabla(Tabla As String, Ubicacion As String) As Collection
        MantenerConexion = True
        Dim NoCerrar As Boolean = True
        LeerDatosDefectoTabla = New Collection
        If Not (Conexion IsNot Nothing AndAlso
                V_EstadoConexion <> ConnectionState.Closed AndAlso
                Conexion.Database.ToUpper = Ubicacion.ToUpper) Then
            ' I DON'T WANT TO SEE ALL THIS CAUSE I HAVE TO CLOSE SOMETIMES

            If Not fnc_AbreConexionBBDD(Ubicacion) Then
                Return New Collection ' error
            End If
        Else
            NoCerrar = False
        End If

        Try
            ' The restrictions are catalog, owner, table and column, and null means no filter. A
            ' table name present in several schemas returns all their columns, and the repeated
            ' names then fail on Add.
            Dim Filtro As String() = {vbNullString, vbNullString, Tabla, vbNullString}
            Dim Schema As DataTable = Conexion.GetSchema("Columns", Filtro)
            Dim TipificadoEnSQL As SqlDbType

            For Each Row As DataRow In Schema.Rows
                Dim Campo As String = CStr(Row("COLUMN_NAME"))
                ' COLUMN_DEFAULT holds the default's text. A column without a default gives "".
                Dim valorstr As String = Row("COLUMN_DEFAULT").ToString
                Dim ValorReal
                ' Non-character columns have a null maximum length, which is passed as 0.
                TipificadoEnSQL = fnc_SqlDBType(CStr(Row("DATA_TYPE")), CInt(IIf(IsDBNull(Row("character_maximum_length")), 0, Row("character_maximum_length"))))

                Select Case TipificadoEnSQL
                    Case SqlDbType.Int, SqlDbType.SmallInt, SqlDbType.BigInt
                        If IsNumeric(valorstr) Then
                            ' Defaults outside the Int32 range overflow CInt, and the method then
                            ' returns an empty collection.
                            ValorReal = CInt(valorstr)
                        Else
                            ValorReal = 0
                        End If
                    Case SqlDbType.Float, SqlDbType.Decimal, SqlDbType.Real
                        If IsNumeric(valorstr) Then
                            ValorReal = CDec(valorstr)
                        Else
                            ValorReal = 0D
                        End If
                    Case SqlDbType.Bit
                        ' True only when the text equals "YES", ignoring case. Every other text
                        ' gives False.
                        ValorReal = (valorstr.ToUpper = "YES")
                    Case SqlDbType.Binary
                        If IsNumeric(valorstr) Then
                            ValorReal = CByte(valorstr)
                        Else
                            ValorReal = CByte(0)
                        End If
                    Case SqlDbType.DateTime, SqlDbType.Date, SqlDbType.DateTime2, SqlDbType.DateTimeOffset, SqlDbType.Time
                        If IsDate(valorstr) Then
                            ValorReal = CDate(valorstr)
                        Else
                            ' A default that is not a date gets the same 1/1/1900 as
                            ' fnc_ValorNuloDB.
                            ValorReal = #1/1/1900#
                        End If
                    Case Else
                        Do While valorstr.StartsWith("(") AndAlso valorstr.EndsWith(")")
                            valorstr = Mid(valorstr, 2, valorstr.Length - 2)
                        Loop
                        If valorstr.StartsWith("N'") Then valorstr = Mid(valorstr, 2)
                        If valorstr.Length >= 2 AndAlso valorstr.StartsWith("'") AndAlso valorstr.EndsWith("'") Then
                            valorstr = Mid(valorstr, 2, valorstr.Length - 2).Replace("''", "'")
                        End If
                        ValorReal = valorstr
                        ' limpiando de valores con prefijo n
                        If ValorReal.ToString.StartsWith("""") Then
                            ValorReal = Mid(ValorReal.ToString, 2)
                        End If
                        If ValorReal.ToString.EndsWith("""") Then
                            ValorReal = Left(ValorReal.ToString, ValorReal.ToString.Length - 1)
                        End If
                End Select

                ' Keys are column names, compared without case.
                LeerDatosDefectoTabla.Add(ValorReal, Campo)
            Next Row

        Catch ex As InvalidOperationException
            '////No hay resultados que leer. error del porveedor es que un reader no puede ejecutar el close si no ha terminado
            Return LeerRegSel(Tabla, Ubicacion, False)
        Catch ex As Exception
            Return New Collection
        Finally
            fnc_CierraConexion()
            MantenerConexion = False
        End Try
    End Function

End Class
