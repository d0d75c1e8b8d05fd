' Holds the state of the running session: user, Online or local mode, folder locations, the
' selected company with its entry dates and numbers, and display options. It only stores values
' that other code sets; its one derived member, FormatoCuenta, reads the account format from the
' company object.
Option Explicit On

Imports System.Xml.Serialization


Public Class Clase_Sesion

    Public IdentificarColorAplicacion As Boolean = True

    Public Usuario As Clase_Usuario

    Public UsuarioRegistrado As Clase_UsuarioRegistrado

    ' Indica si la aplicación se ha abierto en modo Online o en modo Local
    Public Online As Boolean = False

    Public CerrarForzado As Boolean = False

    Public Ubicaciones As Clase_ConfiguracionUbicaciones

    ' Cargado con la lista de usuarios activos en cada interfaz
    Public lUsuarios As New Dictionary(Of Int32, String)

    Public Property Empresa As Object
    Public Gestion As Boolean = False : Public Tpv As Boolean : Public Contabilidad As Boolean : Public Laboral As Boolean


    Public CodEmpresa As String = ""
    Public Ejercicio As Integer
    Public FechaInicioEmpresa As Date
    Public FechaFinEmpresa As Date
    Public FechaAsientoApertura As Date
    Public NumAsientoApertura As Integer
    Public FechaAsientoRegularizacion As Date
    Public NumAsientoRegularizacion As Integer
    Public FechaAsientoCierre As Date
    Public NumAsientoCierre As Integer

    Public FechaModificaciones As Date = #1/1/1900#

    Public BibliotecaTerceros As Boolean = True

    Public Moneda As String = "E"

    Public ReadOnly Property FormatoCuenta As String
        Get
            ' This fallback is returned when Empresa is Nothing or has no cConfigContaSOL.
            Dim resultado As String = "001110000" ' Por defecto (por si acaso)
            If Empresa IsNot Nothing Then
                ' Empresa is typed Object, so cConfigContaSOL and cFormatoCuenta are resolved at
                ' run time. A company object without them raises MissingMemberException here
                ' rather than failing to compile.
                If Empresa.cConfigContaSOL IsNot Nothing Then
                    resultado = Empresa.cConfigContaSOL.cFormatoCuenta
                End If
            End If
            Return resultado
        End Get
    End Property

    Private mvarACCUSU As String = ""

    Public Property ACCUSU() As String
        Get
            Return mvarACCUSU
        End Get
        Set(ByVal value As String)
            mvarACCUSU = value
        End Set
    End Property

    Private mvarCODEMP As String

    Public Sub prc_CargaDatosUsuarioRegistrado()

    End Sub

    Public Enum eControlModificaciones
        PermitirModificaciones = 0
        NoPermitirModificaciones = 1
        ImpedirModificarHastaLaFecha = 2
    End Enum

    Public Enum eTipoImpuesto
        IVA = 0
        IGIC = 1
    End Enum

End Class
