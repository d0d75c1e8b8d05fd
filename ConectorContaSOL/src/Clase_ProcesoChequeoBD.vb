''' <summary>
''' Runs a pass that initialises null columns in every table of an Access file and reports Hecho or
''' NoHecho. Online sessions change nothing and report Hecho.
''' </summary>
Public Class Clase_ProcesoChequeoBD

    Public Enum eResultado
        NoHecho = 0
        Hecho = 1
    End Enum

    Public Function fnc_ChequeoBD() As eResultado
        Dim resultado As eResultado

        Dim sErrores As String = ""

        ' bError holds success: True gives Hecho. Because it starts as True, the And passes the
        ' local check's result through unchanged.
        Dim bError As Boolean = True
        Try
            If Sesion.Online Then
                bError = fnc_ChequearNulosBDOnline()
            Else
                bError = bError And fnc_ChequearNulosBDLocal()
            End If
            If bError Then
                resultado = eResultado.Hecho
            Else
                resultado = eResultado.NoHecho
            End If
        Catch ex As Exception
            resultado = eResultado.NoHecho
        End Try
        Return resultado
    End Function

#Region "Chequeo Registros Nulos"

    Private Function fnc_ChequearNulosBDLocal() As Boolean
        Dim resultado As Boolean
        Try
            ' With a blank CodEmpresa, the E_Gene file is checked; otherwise the E_Fich file is
            ' checked.
            If Trim(Sesion.CodEmpresa) = "" Then
                prc_ChequeoNulosAccess(E_Gene)
            Else
                prc_ChequeoNulosAccess(E_Fich)
            End If
            resultado = True
        Catch ex As Exception
            resultado = False
        End Try
        Return resultado
    End Function

    Private Sub prc_ChequeoNulosAccess(ByVal Fichero As String)
        Dim Tablas As Collection
        Tablas = MantenimientoAccess.fnc_ObtenerNombreTablas(Fichero)
        ' An exception in any table stops the pass there, and fnc_ChequearNulosBDLocal then
        ' reports False.
        For Each Tabla As String In Tablas
            MantenimientoAccess.prc_InicializarColumnasNulas(Fichero, Tabla)
        Next
    End Sub

    Private Function fnc_ChequearNulosBDOnline() As Boolean
        Dim resultado As Boolean = True
        Try
            If Trim(Sesion.CodEmpresa) = "" Then

            Else

            End If
            resultado = True
        Catch ex As Exception
            resultado = False
        End Try
        Return resultado
    End Function
#End Region

End Class
