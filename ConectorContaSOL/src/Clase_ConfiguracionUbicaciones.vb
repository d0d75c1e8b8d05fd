' Holds the data, copies and downloads folder paths plus a lock-file path, and checks whether
' candidate folders are usable. The constructor fills the three folders only when
' V_ClienteEspecial selects local data, leaving them otherwise to the caller or to
' prc_UbicacionesPorDefecto. fnc_VerificarRutas runs its checks in a fixed order and reports the
' first failure as an eErrorUbicacion.
Imports System.IO

Public Class Clase_ConfiguracionUbicaciones
    Public cDescripcion As String
    Public cUbiDatos As String
    Public cUbiCopias As String
    Public cUbiDescargas As String
    Public cBloquearRuta As Boolean
    Public cUbiFicheroBloqueo As String

    ''' <summary>
    ''' The values follow the order in which fnc_VerificarRutas runs its checks; Ninguno means every
    ''' check that applies passed.
    ''' </summary>
    Public Enum eErrorUbicacion
        Ninguno = 0
        UbiDatosNoAcceso = 1
        UbiCopiasNoAcceso = 2
        UbiDescargasNoAcceso = 3
        InfoInesperada = 4
        CarpetaDatosSinPermisos = 5
        CarpetaCopiasSinPermisos = 6
        CarpetaDescargasSinPermisos = 7
    End Enum

    Private v_ErrorLectura As Boolean = False
    Public ReadOnly Property ErrorLectura As Boolean
        Get
            Return v_ErrorLectura
        End Get
    End Property

    Public Sub New()
        prc_Leer()
    End Sub

    Private Sub prc_Leer()
        If V_ClienteEspecial = eClienteEspecial.UTILIZAR_RUTA_DATOS_LOCAL Then
            Dim Carpeta As String = "\_Compilado\"
            Dim Ruta As String = ""
            ' A trailing backslash is ensured so the subfolders join directly: "D:\Datos" becomes
            ' "D:\Datos\", and copies go to "D:\Datos\Copias\".
            If v_RutaDesdeEspeciales <> "" Then
                Ruta = v_RutaDesdeEspeciales
                If Ruta.Right(1) <> "\" Then
                    Ruta = Ruta & "\"
                End If
            Else
                Ruta = "C:\alnoMex\Proyectos\En curso\_Compilado\"
            End If

            cDescripcion = "Ruta especial"
            cUbiDatos = Ruta
            cUbiCopias = Ruta & "Copias\"
            cUbiDescargas = Ruta & "Descargas\"
        End If

        ' Set on every load, whichever branch ran above.
        cUbiFicheroBloqueo = Rutinas.appPath(False) & "\UbicBloq"
    End Sub

    Function fnc_Grabar() As Boolean
        Try
            Return True
        Catch ex As Exception
            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' These paths end in a backslash, matching how fnc_VerificarRutas joins file names onto them.
    ''' </summary>
    Public Sub prc_UbicacionesPorDefecto()
        cUbiDatos = Rutinas.appPath(False) & "\Datos\"
        cUbiCopias = Rutinas.appPath(False) & "\Datos\Copias\"
        cUbiDescargas = Rutinas.appPath(False) & "\Descargas\"
    End Sub

    ''' <summary>
    ''' Each path is joined directly to file names, so it must end in a backslash. For TpvSOL, the
    ''' copies and downloads folders are skipped. The checks run in this order: folders exist,
    ''' General.accdb is present under "Datos generales", then each folder is writable.
    ''' </summary>
    Public Function fnc_VerificarRutas(ByVal NuevaUbiDatos As String, ByVal NuevaUbiCopias As String, ByVal NuevaUbiDescargas As String) As eErrorUbicacion
        Dim resultado As eErrorUbicacion

        Dim SinCarpetasExportacion As Boolean = V_AplicacionLanzada = eAplicacionLanzada.TpvSOL

        If Not Directory.Exists(NuevaUbiDatos) Then
            resultado = eErrorUbicacion.UbiDatosNoAcceso
            GoTo Salir
        Else
            If Not SinCarpetasExportacion Then
                If Not Directory.Exists(NuevaUbiCopias) Then
                    resultado = eErrorUbicacion.UbiCopiasNoAcceso
                    GoTo Salir
                End If
            End If
            If Not SinCarpetasExportacion Then
                If Not Directory.Exists(NuevaUbiDescargas) Then
                    resultado = eErrorUbicacion.UbiDescargasNoAcceso
                    GoTo Salir
                End If
            End If
            If Not File.Exists(NuevaUbiDatos & "Datos generales\" & "General.accdb") Then
                resultado = eErrorUbicacion.InfoInesperada
                GoTo Salir
            Else
                Try

                    ' Write permission is proven by creating and deleting a probe file; an error
                    ' in either step counts as lacking permission.
                    Dim fd As New StreamWriter(NuevaUbiDatos & "PruebaConexion.ini", False)
                    fd.WriteLine("")
                    fd.Close()
                    Kill(NuevaUbiDatos & "PruebaConexion.ini")

                Catch ex As Exception
                    resultado = eErrorUbicacion.CarpetaDatosSinPermisos
                    GoTo Salir
                End Try
                If Not SinCarpetasExportacion Then
                    Try

                        Dim fc As New StreamWriter(NuevaUbiCopias & "PruebaConexion.ini", False)
                        fc.WriteLine("")
                        fc.Close()
                        Kill(NuevaUbiCopias & "PruebaConexion.ini")
                    Catch ex As Exception
                        resultado = eErrorUbicacion.CarpetaCopiasSinPermisos
                        GoTo Salir
                    End Try
                    Try
                        Dim fdes As New StreamWriter(NuevaUbiDescargas & "PruebaConexion.ini", False)
                        fdes.WriteLine("")
                        fdes.Close()
                        Kill(NuevaUbiDescargas & "PruebaConexion.ini")


                    Catch ex As Exception
                        resultado = eErrorUbicacion.CarpetaDescargasSinPermisos
                        GoTo Salir
                    End Try
                End If

                resultado = eErrorUbicacion.Ninguno
            End If
        End If
Salir:
        Return resultado
    End Function

End Class
