' Reads and writes user records in the F_USU table over the E_Gene connection. Shared functions on
' Clase_FicheroUsuarios query the table for a user list, a single name or the supervisor row, or
' look a name up in the session's loaded Sesion.lUsuarios dictionary. Clase_FichaUsuario2 holds
' one user as public fields. prc_Limpiar resets those fields, and prc_Leer fills them from the row
' whose CODUSU equals cCodigo. fnc_Grabar turns the fields back into a keyed Collection and writes
' it for that same code.
Imports C1.Win.C1FlexGrid
Imports sD_GuardarLeer_ODBC

Public Class Clase_FicheroUsuariosOpciones

    Public Config_Usuario As Clase_Usuario

    Public Sub New(ByVal Grid As C1FlexGrid,
                   Optional ByVal lblCAR As Label = Nothing, Optional ByVal barAUX As ProgressBar = Nothing)

    End Sub

End Class
Public Class Clase_FicheroUsuarios
    Public Usuarios() As Clase_Usuario
    ''' <summary>
    ''' Each row comes back as a Collection read by column name, ordered by CODUSU.
    ''' </summary>
    Public Shared Function fnc_LeeUsuarios() As Collection
        Return CargaTabla("SELECT CODUSU,NOMUSU FROM F_USU ORDER BY CODUSU;", E_Gene, "", True)
    End Function
    ''' <summary>
    ''' Builds a code-to-name map for selection lists. An empty ElementoTodos leaves out the
    ''' placeholder entry under key 0. Dictionary.Add throws on a repeated key, so a stored user
    ''' with CODUSU 0 would collide with that placeholder.
    ''' </summary>
    Public Shared Function fnc_ListaUsuarios(Optional ByVal ElementoTodos As String = "Todos los usuarios") As Dictionary(Of Integer, String)
        Dim F_Usuarios As New Dictionary(Of Integer, String)
        With F_Usuarios
            If ElementoTodos <> "" Then
                .Add(0, ElementoTodos)
            End If
            For Each Lineas As Collection In fnc_LeeUsuarios()
                .Add(Lineas("CODUSU"), Lineas("NOMUSU"))
            Next Lineas
        End With
        Return F_Usuarios
    End Function
    Public Shared Function fnc_LeeContraseñaSupervisor() As Collection
        Dim r As New Collection
        Dim CTAsBD As Collection =
            LeerRegSel("SELECT * FROM F_USU" & _
                       " WHERE NOMUSU = '[Supervisor]'", E_Gene, False)
        ' With no matching row the returned Collection stays empty, so callers must check Count
        ' before reading its keys.
        If CTAsBD.Count > 0 Then
            With r
                .Add(CTAsBD("CODUSU"), "CODUSU")
                .Add(prc_DesEncriptarClave(CTAsBD("CLAUSU")), "CLAUSU")
            End With
        End If
        Return r
    End Function
    Public Shared Function fnc_LeeNombreUsuario(ByVal Codigo As Integer, Optional ByVal CodigoSiNoexiste As Boolean = False) As String
        Dim CDBusu As Collection = LeerRegSel("SELECT NOMUSU FROM F_USU WHERE CODUSU = " & Codigo, E_Gene, False)
        If CDBusu.Count > 0 Then
            ' Appending "" turns a null NOMUSU into an empty string. When no row exists, code 5
            ' with CodigoSiNoexiste set returns "5", while code 0 or a negative code returns "".
            fnc_LeeNombreUsuario = CDBusu("NOMUSU") & ""
        ElseIf Codigo > 0 And CodigoSiNoexiste Then
            Return Codigo.ToString
        Else
            Return ""
        End If
    End Function

    Public Shared Function fnc_LeeNombreUsuarioCargado(ByVal Codigo As Integer, Optional ByVal CodigoSiNoexiste As Boolean = False) As String
        ' Reads only the session's preloaded list and runs no database query. Found names come
        ' back upper-cased.
        If Sesion.lUsuarios.ContainsKey(Codigo) Then
            fnc_LeeNombreUsuarioCargado = Sesion.lUsuarios(Codigo).ToUpper
        ElseIf CodigoSiNoexiste And Codigo <> 0 Then
            Return Codigo.ToString
        Else
            Return ""
        End If
    End Function

    Public UsuariosDic As Dictionary(Of Integer, String)

    Private VerActual As Integer
    Private VerRegistros() As String

    Public Sub New()
        UsuariosDic = New Dictionary(Of Integer, String)
    End Sub

End Class
Public Class Clase_FichaUsuario2
    Public cCodigo As Integer
    Public cNombre As String
    Public cImagen As Image

    Public cAccGES As Integer
    Public cAccCON As Integer
    Public cAccLAB As Integer

    Public cAppDefecto As Integer

    Private v_Accion As eAcciones
    Public Cambios As Boolean = False
    Private IndiceLinea As Integer = -1
    Private v_ErrorLectura As Boolean
    Public ReadOnly Property ErrorLectura As Boolean
        Get
            Return v_ErrorLectura
        End Get
    End Property
    ''' <summary>
    ''' Resets the record to defaults. The three access fields start at 1, not 0.
    ''' </summary>
    Public Sub prc_Limpiar()
        v_ErrorLectura = False

        cCodigo = 0
        cNombre = ""
        cImagen = Nothing

        cAccGES = 1
        cAccCON = 1
        cAccLAB = 1

        cAppDefecto = 0
    End Sub
    ''' <summary>
    ''' cCodigo must be set before calling. When no row matches, every field keeps its value and
    ''' ErrorLectura becomes True.
    ''' </summary>
    Public Sub prc_Leer()
        v_ErrorLectura = False
        Dim DBs As Collection = LeerRegistroNuevo("F_USU", E_Gene,
                                                  New Object() {"CODUSU", cCodigo})
        If DBs.Count > 0 Then
            cCodigo = DBs("CODUSU")
            cNombre = DBs("NOMUSU")

            ' From here on, any error moves on to the next statement. A bad image or field leaves
            ' that field unchanged and reading continues.
            On Error Resume Next
            If TypeOf DBs("IMAUSU") Is String Then
                cImagen = Nothing
            Else
                If CType(DBs("IMAUSU"), Byte()).Length > 0 Then
                    Dim ms As New IO.MemoryStream(CType(DBs("IMAUSU"), Byte()))
                    Dim imgOrigen As Image = Image.FromStream(ms)
                    ' Copying into a new Bitmap lets the source image and the stream be released,
                    ' because an image made by Image.FromStream needs its stream to stay open.
                    cImagen = New Bitmap(imgOrigen)
                    imgOrigen.Dispose()
                    ms.Close()
                End If
            End If

            cAccGES = DBs("GESUSU")
            cAccCON = DBs("CONUSU")
            cAccLAB = DBs("LABUSU")

            cAppDefecto = DBs("APPUSU")
        Else
            v_ErrorLectura = True
        End If
    End Sub
    Public Function fnc_GrabarColeccion() As Collection
        Dim cColG As New Collection
        With cColG
            .Add(cCodigo, "CODUSU")
            .Add(cNombre, "NOMUSU")

            On Error GoTo 0
            ' Without an image, no IMAUSU entry is added to the collection.
            If Not cImagen Is Nothing Then
                .Add(fnc_ImagenPNG(cImagen), "IMAUSU")
            End If
            .Add(cAccGES, "GESUSU")
            .Add(cAccCON, "CONUSU")
            .Add(cAccLAB, "LABUSU")

            .Add(cAppDefecto, "APPUSU")
        End With
        Return cColG
    End Function
    Public Function fnc_Grabar() As Boolean
        fnc_Grabar = False
        Dim ValoresGra As Collection = fnc_GrabarColeccion()
        ' The record is located by CODUSU equal to cCodigo.
        fnc_Grabar = EscribirRegistroNuevo("F_USU", ValoresGra,
                                           v_Accion, E_Gene, True, "CODUSU", cCodigo)
    End Function
End Class
