Imports System.Diagnostics

''' <summary>
''' Variables de uso general en todos los formularios de la Aplicación
''' </summary>
''' <remarks></remarks>
Public Module VariablesGenerales

    ''' <summary>
    ''' Libreria
    ''' </summary>
    ''' <remarks>Con: Ubicaciones, Empresa</remarks>
    Public V_CfgGlobal As New Collection
    ''' <summary>
    ''' Set by the sAplicaciones.AplicacionActiva setter below, which copies the active application
    ''' except that TpvSOL is stored as FactuSOL. Holds an eAplicacionActual value as a plain
    ''' Integer, and is 0 until the first assignment.
    ''' </summary>
    Public mAplicacionActivaModelos As Integer 'Las cargas de Modelos las coge de aqui, de forma que si estoy en el TPV y cargo modelos, si accedo a ello desde Factu cargo los 
    '                                               predefinidos tambien. Activar la apl aqui, lo que hace que se cambie el ribbon del fomulario de TpvSOL en el ribbon

    Public Const V_ClaveValidacion = "CLAVE_VALIDACION_PLACEHOLDER"
    Public Const PuertaTrasera = "PUERTA_TRASERA_PLACEHOLDER"
    Public Const V_UrlBaseNoticias = "http://noticias.example/software/html/ultimasnoticias/noticias-suite.php"

    ''' <summary>
    ''' Ruta Virtual para saber la ruta de origen cuando venimos despues de pasar por especiales (rebirth)
    ''' </summary>
    ''' <remarks></remarks>
    Public v_RutaDesdeEspeciales As String = ""
    Public V_MensajeBETA As String = "Esta opción se encuentra aún en fase de validación / verificación por parte de nuestro Departamento de Desarrollo." _
                                & vbCrLf & vbCrLf & "En breve estará disponible para su testeo."

    ''' <summary>
    ''' S generado por claves de activacion de menu (vía alt+x) de los modulos para coger la primera tecla que salte en el form actual .. ""
    ''' </summary>
    ''' <remarks></remarks>
    Public V_CierreMenuCancelado As Boolean = False
    Public V_CursorDedo As Cursor = Nothing

    'Variables Form-Padre
    Public Form_Inicio As Form = Nothing  'Porque en el form Inicio se carga el Form_Padre
    Public Form_Padre As Form = Nothing   'Form_Padre Cargado en Form_Inicio

    Public HiloCreacionRibbon As System.Threading.Thread

#Region "Control Tiempos de las Cargas"
    ''' <summary>
    ''' Cronometro que controla los tiempos de carga
    ''' </summary>
    ''' <remarks>Esta variable se carga en VariablesGenerales. El Inicio se carga en el Sub Main del Modulo. El Fin aí mismo de interesar el tiempo, .Stop. Y más tarde .Start
    ''' para seguir cogiendo tiempos</remarks>
    Public TiemposDeCarga As New Stopwatch
    Public V_AperturasBBDD As Long = 0
#End Region

    Public Property V_MensajeOutOfMemoryForms As Object = "Se ha alcanzado el límite máximo de fichas abiertas. Cierra las que no necesites."

    Public v_ColorLabelErrorCampo As Color = Color.Red
    Public v_ColorLabelNormalCampo As Color = SystemColors.WindowText


    ''' <summary>
    ''' Created when the module is first used. UbiArch and V_CarEsp read through it, so replacing
    ''' Sesion changes what both return.
    ''' </summary>
    Public Sesion As New Clase_Sesion

    Public v_Programando As Boolean = False
    ''' <summary>Test runs: Mantenimiento and MantenimientoAccess print the SQL they send.</summary>
    Public v_PruebaDalmero As Boolean = False

    ''' <summary>
    ''' Diseño Definido para Imprimir Tickets
    ''' </summary>
    ''' <remarks></remarks>
    Public v_DiseñosTicketsTpv As Collection

    ''' <summary>
    ''' Modelos Definidos para Predifinir desde ellos los nuevos modelos a crear
    ''' </summary>
    ''' <remarks></remarks>
    Public v_ModelosPredefinidosTpv As Collection

    ''' <summary>
    ''' Datos del Documento Origen de donde se va a crear una Remesa
    ''' </summary>
    ''' <remarks></remarks>
    Public V_DatosConceptoRemesa As Collection

    ''' <summary>
    ''' Importes totales de Presupuesto
    ''' </summary>
    ''' <remarks></remarks>
    Public V_DatosPresupuesto As Collection
    ''' <summary>
    ''' Importes totales de Pedido Cliente
    ''' </summary>
    ''' <remarks></remarks>
    Public V_DatosPedidoClientes As Collection
    ''' <summary>
    ''' Importes totales de Albaran
    ''' </summary>
    ''' <remarks></remarks>
    Public V_DatosAlbaran As Collection
    ''' <summary>
    ''' Importes totales de Factura
    ''' </summary>
    ''' <remarks></remarks>
    Public V_DatosFactura As Collection
    ''' <summary>
    ''' Importes totales de Abono
    ''' </summary>
    ''' <remarks></remarks>
    Public V_DatosAbono As Collection
    Public v_FormularioOrigenAlbFac As String

    ''' <summary>
    ''' Carga en la calculadora
    ''' </summary>
    ''' <remarks></remarks>
    Public V_ValorCalculadora As Decimal

    ''' <summary>
    ''' Colección de keydown que hay que eliminar por la derecha en determinados formularios
    ''' Para que no dispare los mensajes de consistencia de datos al Pulsar las F's
    ''' </summary>
    ''' <remarks>Linea 59 eliminada en la colección</remarks>
    Public V_DesactivarShortCuts As New List(Of Integer)

    Public v_PermiteMsgAlEscribirRegistroNuevo As Boolean = True

''' <summary>
''' Each member has an explicit number, so reordering them does not change the codes. Ninguno = 0 is
''' also the value a new field of this type starts with.
''' </summary>
Public Enum eErroresGrabar
    Ninguno = 0
    Indeterminado = 1                       'MsgErrorGuardarRegistroIndeterminado
    YaExisteElRegistro = 2
    ErrorEnLineasDoc = 3
    ErrorEnLineasNSE = 4
    ErrorEnLineasDirEntrega = 5
    ErrorEnLineasRDO = 6
    DesbordadoCodigoAuto = 7

End Enum
    ''' <summary>
    ''' Starts as Ninguno because enum fields default to 0.
    ''' </summary>
    Public v_UltimoErrorGrabar As VariablesGenerales.eErroresGrabar


    ''' <summary>
    ''' Until assigned this holds 0, which matches no member, since eAplicacionLanzada starts at
    ''' Suite = 1.
    ''' </summary>
    Public V_AplicacionLanzada As eAplicacionLanzada

#Region "Especiales para clientes Usan1kB"
    Public v_Usa1kB As Boolean
    Public Const V_ColorEsperando1KB = &H40B4F9
    Public Const V_ColorRecibiendo1KB = &H74C978
    Public Const V_ColorLecturaRealizada1KB = -2147483643
#End Region

    Public V_CodigoEmpresaCreada As String = "" 'para recibir el codigo después de la creación de la empresa



#Region "INTEGRACÓN OUTLOOK"
    ''' <summary>
    ''' Named after Outlook object model constants, so the numbers must stay equal to Outlook's
    ''' values of the same names. Friend keeps them inside this assembly.
    ''' </summary>
    Friend Const olFormatHTML = 2
    Friend Const olFolderContacts = 10
    Friend Const olContactItem = 2
    Friend Const olFolderCalendar = 9
    Friend Const olAppointmentItem = 1
#End Region

    ''' <summary>
    ''' Starts at 1, so a field of this type that was never assigned holds 0, and every
    ''' sAplicaciones property then falls into its Case Else.
    ''' </summary>
    Public Enum eAplicacionActual
        Suite = 1
        FactuSOL = 2
        ContaSOL = 3
        NominaSOL = 4
        GestorSOL = 5
        EstimaSOL = 6
        TpvSOL = 7
        Verificacion = 8
    End Enum

    ''' <summary>
    ''' Same names and numbers as eAplicacionActual. A member added to one and not the other breaks
    ''' any conversion by number between the two.
    ''' </summary>
    Public Enum eAplicacionLanzada
        Suite = 1
        FactuSOL = 2
        ContaSOL = 3
        NominaSOL = 4
        GestorSOL = 5
        EstimaSOL = 6
        TpvSOL = 7
        Verificacion = 8
    End Enum

    ''' <summary>
    ''' Details of one application. sAplicaciones keeps one of these for each eAplicacionActual
    ''' member.
    ''' </summary>
    Public Structure sAplicacion
        Public Nombre As String
        Public Version As String
        Public Revision As String
        Public Fecha As Date
        Public Icono As String
        Public CaptionEdicionVerano As String
        Public EsEdiciónVerano As Boolean
        Public CarpetaBase As String
    End Structure

    ''' <summary>
    ''' This is a value type. App is a module field, so App.AplicacionActiva = x changes it in
    ''' place, but a copy of App in a local variable has its own AplicacionActiva. The setter still
    ''' writes the module-wide mAplicacionActivaModelos even when called on such a copy.
    ''' </summary>
    Public Structure sAplicaciones
        Private mAplicacionActiva As eAplicacionActual
        Public Suite As sAplicacion
        Public ContaSOL As sAplicacion
        Public EstimaSOL As sAplicacion
        Public FactuSOL As sAplicacion
        Public NominaSOL As sAplicacion
        Public GestorSOL As sAplicacion
        Public TpvSOL As sAplicacion
        Public Verificacion As sAplicacion
        Public EnMenuArchivo As Boolean

        ''' <summary>
        ''' Every assignment also rewrites mAplicacionActivaModelos, even when the same value is
        ''' assigned again.
        ''' </summary>
        Public Property AplicacionActiva As eAplicacionActual
            Get
                Return mAplicacionActiva
            End Get
            Set(value As eAplicacionActual)
                mAplicacionActiva = value
                ' TpvSOL shares FactuSOL's predefined models. For example, setting TpvSOL leaves
                ' AplicacionActiva = 7 but mAplicacionActivaModelos = 2.
                If mAplicacionActiva = eAplicacionActual.TpvSOL Then
                    mAplicacionActivaModelos = eAplicacionActual.FactuSOL
                Else
                    mAplicacionActivaModelos = mAplicacionActiva
                End If
            End Set
        End Property

        ''' <summary>
        ''' Each read-only property below returns the field of the sAplicacion that matches
        ''' AplicacionActiva. With no active application (0) they return "", False or 1/1/1900. A
        ''' new eAplicacionActual member needs a Case in every one of them, or it falls into Case
        ''' Else.
        ''' </summary>
        Public ReadOnly Property Nombre As String
            Get
                Select Case AplicacionActiva
                    Case eAplicacionActual.Suite
                        Return Suite.Nombre
                    Case eAplicacionActual.ContaSOL
                        Return ContaSOL.Nombre
                    Case eAplicacionActual.EstimaSOL
                        Return EstimaSOL.Nombre
                    Case eAplicacionActual.FactuSOL
                        Return FactuSOL.Nombre
                    Case eAplicacionActual.NominaSOL
                        Return NominaSOL.Nombre
                    Case eAplicacionActual.GestorSOL
                        Return GestorSOL.Nombre
                    Case eAplicacionActual.TpvSOL
                        Return TpvSOL.Nombre
                    Case eAplicacionActual.Verificacion
                        Return Verificacion.Nombre
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

        Public ReadOnly Property Version As String
            Get
                Select Case AplicacionActiva
                    Case eAplicacionActual.Suite
                        Return Suite.Version
                    Case eAplicacionActual.ContaSOL
                        Return ContaSOL.Version
                    Case eAplicacionActual.EstimaSOL
                        Return EstimaSOL.Version
                    Case eAplicacionActual.FactuSOL
                        Return FactuSOL.Version
                    Case eAplicacionActual.NominaSOL
                        Return NominaSOL.Version
                    Case eAplicacionActual.GestorSOL
                        Return GestorSOL.Version
                    Case eAplicacionActual.TpvSOL
                        Return TpvSOL.Version
                    Case eAplicacionActual.Verificacion
                        Return Verificacion.Version
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

        Public ReadOnly Property Revision As String
            Get
                Select Case AplicacionActiva
                    Case eAplicacionActual.Suite
                        Return Suite.Revision
                    Case eAplicacionActual.ContaSOL
                        Return ContaSOL.Revision
                    Case eAplicacionActual.EstimaSOL
                        Return EstimaSOL.Revision
                    Case eAplicacionActual.FactuSOL
                        Return FactuSOL.Revision
                    Case eAplicacionActual.NominaSOL
                        Return NominaSOL.Revision
                    Case eAplicacionActual.GestorSOL
                        Return GestorSOL.Revision
                    Case eAplicacionActual.TpvSOL
                        Return TpvSOL.Revision
                    Case eAplicacionActual.Verificacion
                        Return Verificacion.Revision
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Uses the property name as its return variable instead of Return. The Case Else date
        ''' 1/1/1900 is the same as the V_FecIva default.
        ''' </summary>
        Public ReadOnly Property Fecha As Date
            Get
                Select Case AplicacionActiva
                    Case eAplicacionActual.Suite
                        Fecha = Suite.Fecha
                    Case eAplicacionActual.ContaSOL
                        Fecha = ContaSOL.Fecha
                    Case eAplicacionActual.EstimaSOL
                        Fecha = EstimaSOL.Fecha
                    Case eAplicacionActual.FactuSOL
                        Fecha = FactuSOL.Fecha
                    Case eAplicacionActual.NominaSOL
                        Fecha = NominaSOL.Fecha
                    Case eAplicacionActual.GestorSOL
                        Fecha = GestorSOL.Fecha
                    Case eAplicacionActual.TpvSOL
                        Fecha = TpvSOL.Fecha
                    Case eAplicacionActual.Verificacion
                        Fecha = Verificacion.Fecha
                    Case Else
                        Fecha = #1/1/1900#
                End Select
                Return Fecha
            End Get
        End Property

        Public ReadOnly Property Icono As String
            Get
                Select Case AplicacionActiva
                    Case eAplicacionActual.Suite
                        Return Suite.Icono
                    Case eAplicacionActual.ContaSOL
                        Return ContaSOL.Icono
                    Case eAplicacionActual.EstimaSOL
                        Return EstimaSOL.Icono
                    Case eAplicacionActual.FactuSOL
                        Return FactuSOL.Icono
                    Case eAplicacionActual.NominaSOL
                        Return NominaSOL.Icono
                    Case eAplicacionActual.GestorSOL
                        Return GestorSOL.Icono
                    Case eAplicacionActual.TpvSOL
                        Return TpvSOL.Icono
                    Case eAplicacionActual.Verificacion
                        Return Verificacion.Icono
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

        Public ReadOnly Property CaptionEdicionVerano As String
            Get
                Select Case AplicacionActiva
                    Case eAplicacionActual.Suite
                        Return Suite.CaptionEdicionVerano
                    Case eAplicacionActual.ContaSOL
                        Return ContaSOL.CaptionEdicionVerano
                    Case eAplicacionActual.EstimaSOL
                        Return EstimaSOL.CaptionEdicionVerano
                    Case eAplicacionActual.FactuSOL
                        Return FactuSOL.CaptionEdicionVerano
                    Case eAplicacionActual.NominaSOL
                        Return NominaSOL.CaptionEdicionVerano
                    Case eAplicacionActual.GestorSOL
                        Return GestorSOL.CaptionEdicionVerano
                    Case eAplicacionActual.TpvSOL
                        Return TpvSOL.CaptionEdicionVerano
                    Case eAplicacionActual.Verificacion
                        Return Verificacion.CaptionEdicionVerano
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

        Public ReadOnly Property EsEdiciónVerano As Boolean
            Get
                Select Case AplicacionActiva
                    Case eAplicacionActual.Suite
                        Return Suite.EsEdiciónVerano
                    Case eAplicacionActual.ContaSOL
                        Return ContaSOL.EsEdiciónVerano
                    Case eAplicacionActual.EstimaSOL
                        Return EstimaSOL.EsEdiciónVerano
                    Case eAplicacionActual.FactuSOL
                        Return FactuSOL.EsEdiciónVerano
                    Case eAplicacionActual.NominaSOL
                        Return NominaSOL.EsEdiciónVerano
                    Case eAplicacionActual.GestorSOL
                        Return GestorSOL.EsEdiciónVerano
                    Case eAplicacionActual.TpvSOL
                        Return TpvSOL.EsEdiciónVerano
                    Case eAplicacionActual.Verificacion
                        Return Verificacion.EsEdiciónVerano
                    Case Else
                        Return False
                End Select
            End Get
        End Property

        Public ReadOnly Property CarpetaBase As String
            Get
                Select Case AplicacionActiva
                    Case eAplicacionActual.Suite
                        Return Suite.CarpetaBase
                    Case eAplicacionActual.ContaSOL
                        Return ContaSOL.CarpetaBase
                    Case eAplicacionActual.EstimaSOL
                        Return EstimaSOL.CarpetaBase
                    Case eAplicacionActual.FactuSOL
                        Return FactuSOL.CarpetaBase
                    Case eAplicacionActual.NominaSOL
                        Return NominaSOL.CarpetaBase
                    Case eAplicacionActual.GestorSOL
                        Return GestorSOL.CarpetaBase
                    Case eAplicacionActual.TpvSOL
                        Return TpvSOL.CarpetaBase
                    Case eAplicacionActual.Verificacion
                        Return Verificacion.CarpetaBase
                    Case Else
                        Return ""
                End Select
            End Get
        End Property
    End Structure


    ''' <summary>
    ''' Every sAplicacion field starts as Nothing, False or the zero Date until filled, and
    ''' AplicacionActiva starts at 0.
    ''' </summary>
    Public App As New sAplicaciones
    Public v_Excepcion As Exception

    Public V_UltimoErrorDB As String = ""
    Public V_alnoMexEsAC As Boolean = False
    Public v_ModoConsultaFicheros As Boolean = False
    Public Ayuda As Boolean = False
    Public E_GeneFichInm As String = ""
    Public E_GeneFichTip As String = ""
    Public E_GeneFichCon As String = ""
    Public E_GeneFichPla As String = ""
    Public E_Fich As String = ""                     'Clave lanzar Factusol con una ficha especifica
    Public E_Gene As String = ""                     'Clave lanzar Factusol con una ficha especifica
    Public E_Modelos As String = ""

    ''' <summary>
    ''' Together these give F3 with no modifier; Keys.None means Shift is not needed.
    ''' </summary>
    Public c_AbreTecla As Keys = Keys.F3            'Tecla para llamar a F.....
    Public c_AbreShift As Keys = Keys.None           'SHIFT para llmarl a F....shiftF.....
    Public v_PrimerAvisoEliminar As Boolean = False
    Public v_RespuestaEliminar As MsgBoxResult
    Public v_FilaEliminar As Integer
    Public v_CantRegsEliminados As Integer               'Variable para contar los registros borrados mediante el asistente
    Public v_CantRegsAEliminar As Integer                       'Variable que nos servirá para saber el número de reg a borrar.

    Public Enum ePaisPrograma
        ESPAÑA = 1
        CHILE = 2
    End Enum

    ''' <summary>
    ''' Holds 0, which is neither ESPAÑA nor CHILE, until assigned.
    ''' </summary>
    Public v_PaisPrograma As VariablesGenerales.ePaisPrograma 'PAIS= ESPAÑA v.ChileSOL

    ''' <summary>
    ''' Runs when the module is first used. If fnc_CursorDedo throws, the whole module fails to
    ''' initialize and every later access to it raises TypeInitializationException.
    ''' </summary>
    Public CursorDedo As Cursor = Rutinas.fnc_CursorDedo()
    Public c_Abreviaturas As Collection
    Public c_Divisas As Collection

    'Variables tiempo de recuperación de datos
    Public TiempoInicio1 As DateTime
    Public TiempoFin1 As DateTime
    Public TiempoInicio2 As DateTime
    Public TiempoFin2 As DateTime

    ' ---------------------------------------------------------------

    Public V_ACOAux As Collection  ' Coleccion Codigo Abre Otras Ventanas desde Movi en Axismr23



    ''' <summary>
    ''' Kept as Integer, not Keys. Modifiers are the three Booleans below rather than flag bits in
    ''' this value, so plain F3 is 114 with all three False.
    ''' </summary>
    Public V_AbreviaturasTecla As Integer = Keys.F3             'F3 ppior defecto
    Public V_AbreviaturasShift As Boolean = False
    Public V_AbreviaturasControl As Boolean = False
    Public V_AbreviaturasAlt As Boolean = False

    Public Const FuenteNegrita As String = "FuenteNegrita"
    Public Const FuenteRegular As String = "FuenteRegular"
    Public V_FormCargado As Integer


    ' Para activar los privilegios de los clientes especiales que no pagan.

    Public V_ClienteEspecial As eClienteEspecial = eClienteEspecial.NINGUNO

    Public V_Msg As MsgBoxResult 'Almacena temporalmente el valor devuelto por un MsgBox()


    'Matriz IVAS

    Public V_FecIva As Date = #1/1/1900#
    ''' <summary>
    ''' Upper bound 6, so each of these arrays has 7 elements, indices 0 to 6, all starting at 0.
    ''' </summary>
    Public V_IvaAut(6) As Decimal
    Public V_IvaAut2(6) As Decimal

    'Matriz RE

    Public V_ReqAut(6) As Decimal
    Public V_ReqAut2(6) As Decimal

    'Iva UE

    Public V_IvaAutEUNormal() As Decimal = {19, 20, 21, 20, 19, 25, 25, 20, 22, 20, 24, 20, 23, 27, 23, 22, 21, 21, 15, 18, 21, 23, 23, 20, 20, 24, 25}
    Public V_IvaAutEUReducido() As Decimal = {7, 10, 6, 0, 5, 10, 0, 10, 9.5, 9, 14, 10, 13, 18, 13.5, 10, 12, 9, 6, 5, 6, 8, 13, 5, 14, 9, 12}

    Public V_IvaNombre(6) As Integer

    Public V_ActivadoMsgErrorCampos As Boolean = True

    'Controlar Registros PagINAs
    Public V_RegsPorPagEnFicheros As Integer = 500

    Public V_SwAplicar As Boolean
    Public V_CodErrAux As Boolean
    ''' <summary>
    ''' In a VB declaration the As clause applies to every name in the list, so all three are
    ''' Object; likewise, both names on the next line are String.
    ''' </summary>
    Public V_CodAplicar, V_CodAplicar2, V_CodAplicar3 As Object
    Public V_DesAplicar, V_DesAplicar2 As String
    Public V_ColAplicar As Collection

    ''' <summary>
    ''' Upper bound 20, so there are 21 elements, indices 0 to 20.
    ''' </summary>
    Public TamaExt(20) As Single 'TamaExt(7)

    Public V_SimboloEspecial As String
    Public V_SimboloPosCursor As Integer
    Public V_SimboloTextoSel As String
    Public V_SimboloLongTSel As Integer
    ' -------------------------------------
    ' Control de error en el manaje de Intentos en los campos bloqueados
    Public Const c_AnchoMinBuscar = 715
    Public Const c_AltoMinBuscar = 575
    ' -------------------------------------

    Public Const c_NoExiste = "No existe..."

    Public V_ConInternet As Boolean = True

    Public V_ContinuarCierreAplicacion As Boolean = False

    '--------------------------------------------------------------------------------------------------------
    ' Para los tooltip en los campos de texto
    '--------------------------------------------------------------------------------------------------------
    Public Const V_MensajeCodAut = "Este campo es automático. " &
                            vbCrLf & vbCrLf & "Si no se introduce ningún valor en el mismo, el programa lo generará de forma automática."

    Public Const V_MensajeCalculoIBAN = "El código IBAN puede ser calculado automáticamente siempre que se haya introducido un C.C.C. del sistema bancario español." & vbCrLf & vbCrLf &
                                        "En caso contrario debe introducirse el código IBAN manualmente."

    ''' <summary>
    ''' Starts as the c_NoExiste text but, unlike that constant, can be reassigned.
    ''' </summary>
    Public V_TextoNoExiste As String = c_NoExiste

    'Colecciones que utilizaremos para los DesclickComboBox()
    Public c_Pais As Collection
    Public C_PaisC As Collection
    Public c_TipoVia As Collection
    Public c_TipoViaC As Collection
    Public c_DelegHacienda As Collection
    Public c_DelegHaciendaC As Collection
    Public c_AdminHacienda As Collection
    Public c_AdminHaciendaC As Collection

    ''' <summary>
    ''' Separate from RutaDeclTel below, which repeats these fields and adds more.
    ''' V_RutaDeclaracionesTelematicas and V_Telema are independent values, so a path stored in one
    ''' is not seen through the other.
    ''' </summary>
    Structure sRutaDeclaracionesTelematicas
        Dim V_300 As String
        Dim V_303 As String
        Dim V_340 As String
        Dim V_390 As String
        Dim V_347 As String
        Dim V_349 As String
        Dim V_110 As String
        Dim V_111 As String
        Dim V_115 As String
        Dim V_130 As String
        Dim V_180 As String
        Dim V_190 As String
        Dim V_202 As String
        Dim V_420 As String
        Dim V_415 As String
    End Structure

    Public V_RutaDeclaracionesTelematicas As sRutaDeclaracionesTelematicas
    '------------------------------------------------------------------------

    'Conversion dpi
    'De 72 a 96   Facts
    'De 600 a 300 Cheques

    Public Const V_MilPix = CSng(0.2646)

    ' ---------------------------------------------------------------------------------------------------------------
    ' Colleccion de las Busquedas para enviar a la collection del formulario y recuperarla
    ' 06/2008
    ' ---------------------------------------------------------------------------------------------------------------
    Public V_HisBusquedas As New Collection

    '----------------------
    ' Acumular en Ventas los descuentos de Clientes
    ' 19/02/2015
    '----------------------
    Public V_AcumularDescuentos As Boolean = False

    Public v_ValidarTxtNif As Boolean = True


    ' ---------------------------------------------------------------------------------------------------------------
    ' Variable para un mensaje de texto de aviso. Puede ser cualquier variable y Data
    ' Utilizada en ReciboPagoD.vb y probablemente mas
    ' 05/09/2013
    ' ---------------------------------------------------------------------------------------------------------------
    Public V_txtFECMsgTexto As Date
    Public V_lblFECMsgTexto As String

    ' Control de los Cancel del formulario cuantdo los lanzo desde Sage, como Estimación. 20/03/2018

    Public V_CancelarButtonClick As Boolean = False

    '-------------------------------------
    ' Declaraciones Telematicas. 06/2018
    '------------------------------------

#Region " Declaraciones_Telematicas. 06/2018"
    Public UbiDecl As String

    ''' <summary>
    ''' VB names are case-insensitive, so v_303 here and V_303 in sRutaDeclaracionesTelematicas are
    ''' the same field name written differently.
    ''' </summary>
    Structure RutaDeclTel
        Dim V_300 As String 'Fich720
        Dim v_303 As String ' Fich Modelo 303
        Dim v_310 As String 'Fich Modelo 310
        Dim v_311 As String 'Fich Modelo 311
        Dim v_340 As String 'Fich Sabra
        Dim v_370 As String 'Fich Modelo 303
        Dim v_371 As String 'Fich Modelo 311
        Dim V_390 As String 'Fich Anual
        Dim V_347 As String
        Dim V_349 As String
        Dim V_110 As String
        Dim V_111 As String
        Dim V_115 As String
        Dim V_130 As String
        Dim V_131 As String
        Dim V_180 As String
        Dim V_190 As String
        Dim V_202 As String
        Dim V_420 As String
        Dim V_415 As String
        Dim V_140 As String
    End Structure

    Public V_Telema As RutaDeclTel

#End Region

    'Modulo de enumeraciones de campos 12/03/2019
    'Las voy a apilar segun la pantallla y a continuacion el nombre del campo. Ej: AcCuenta_Codigo_
    'Pantalla Plan Contable
    Public V_PlanContableNombre As String
    Public V_PlanContableCodigo As Integer
    Public V_PlanContableEmpresa As String
    Public V_PlanContableEjercicio As Integer
    Public V_PlanContableDigitos As Integer

    Public v_PruebaPepe As Boolean = False

    ''' <summary>
    ''' Has no storage of its own. Reads and writes go straight to Sesion.Ubicaciones.cUbiDatos, so
    ''' it reflects whichever Sesion is current.
    ''' </summary>
    Public Property UbiArch As String
        Get
            Return Sesion.Ubicaciones.cUbiDatos
        End Get
        Set(value As String)
            Sesion.Ubicaciones.cUbiDatos = value
        End Set
    End Property

    ''' <summary>
    ''' False when there is no company or no FactuSOL configuration. True only when
    ''' cUtilizarTallasyColores is exactly 1, so 2 or any other value also gives False.
    ''' </summary>
    Public ReadOnly Property V_CarEsp As Boolean
        Get
            If Sesion.Empresa IsNot Nothing AndAlso Sesion.Empresa.cConfigFactuSOL IsNot Nothing Then
                Return Sesion.Empresa.cConfigFactuSOL.cUtilizarTallasyColores = 1
            Else
                Return False
            End If
        End Get
    End Property

    Public Delegate Sub CancelaCargaBack()

    ''' <summary>
    ''' Numbers 4 to 6 have no member. Keep the explicit values when adding members so that 7, 8 and
    ''' 9 stay where they are.
    ''' </summary>
    Public Enum eAcciones
        Ninguna = 0
        Crear = 1
        Modificar = 2
        Ver = 3
        Duplicar = 7
        AutoAbonar = 8
        DuplicarInicializando = 9
    End Enum

    Public Enum eAccionesBar
        Inicio = 0
        Progreso = 1
        Fin = 2
    End Enum

    ''' <summary>
    ''' Ninguna is -1, and 0 has no member, yet 0 is what an unassigned field of this type holds.
    ''' </summary>
    Public Enum eAlinaciones
        Ninguna = -1
        Izquierda = 1
        Centro = 2
        Derecha = 3
        PorColumnas = 4
    End Enum

    Public Enum eComisionAplicarA
        Articulo = 0
        Familia = 1
    End Enum

    Public Enum eCondicionesFiltrar
        Igual = 1
        Contiene = 2
        EmpiezaPor = 3
        TerminaPor = 4
        Mayor = 5
        IgualMayor = 6
        Menor = 7
        IgualMenor = 8
        DesdeHasta = 9
        Lista = 10
    End Enum

    Public Enum eConfigurado
        SinDeterminar = 0
        Configurado = 1
        NoConfigurado = 2
    End Enum

    Public Enum eDiccionariosPersonalizados
        Ninguno = 0
        Catalan = 1
        Euskera = 2
        Gallego = 3
        Valenciano = 4
        Aragones = 5
    End Enum

    Public Enum eLlamadasCompartido
        GenerarTransferenciasTrabajadores = 0
        ImportarATransferenciaProveedorGestion = 1
        ImportarATransferenciaProveedorContabilidad = 2
        ImportarATransferenciaPersonalGestion = 3
        ImportarATransferenciaPersonalContabilidad = 4
        ImportarATransferenciaTrabajadorLaboral = 5
        ImportarATransferenciaClienteContabilidad = 6
        ImportarATransferenciaFacturaEmitidaGestion = 7
        ImportarATransferenciaFacturaRecibidaGestion = 8
        ImportarATransferenciaFacturaEmitidaContabilidad = 9
        AbrirEmpresaExistente = 10
        MostrarNotificaciones = 11
    End Enum

    ''' <summary>
    ''' Ninguno is 1, so an unassigned field of this type holds 0, not Ninguno.
    ''' </summary>
    Public Enum eOrdenes
        Ninguno = 1
        Ascendente = 2
        Descendente = 3
    End Enum

    Public Enum ePosicionFormulario
        DebajoAlineadoIzquierda = 0
        DebajoAlineadoDerecha = 1
        EncimaAlineadoIzquierda = 2
        EncimaAlineadoDerecha = 3
    End Enum

    Public Enum eTipoContabilidad
        ContaSOL = 0
        EstimaSOL = 1
    End Enum

    Public Enum eTipoGestion
        FactuSOL = 0
        GestorSOL = 1
    End Enum

    Public Enum eTiposDatos
        Cadena = 1
        Moneda = 2
        Entero = 3
        Booleano = 4
        Fecha = 5
        Unidades = 6
        Precio = 7
        EnumEnteros = 8
        EnumCadenas = 9
        Porcentaje = 10
        Margen = 11
        CuentaContable = 12
        LinkEmail = 13
        LinkWeb = 14
        FechaCorta = 15
        FechaMixta = 16
        Hora = 17
        ''' <summary>
        ''' BotonGrid stands apart at 50, leaving 18 to 49 free for new data types.
        ''' </summary>
        BotonGrid = 50
    End Enum

    ''' <summary>
    ''' Presupuesto = 0 is also the value of any unassigned field of this type.
    ''' </summary>
    Public Enum eTiposDocumentos
        Presupuesto = 0
        PedidoCliente = 1
        Albaran = 2
        Factura = 3
        Abono = 4
        PedidoProveedor = 5
        Entrada = 6
        FacturaRecibida = 7
        Devolucion = 8
        Recibo = 9
    End Enum

    Public Enum eTiposIndiceUnico
        Cadena = 1
        Numero = 2
        CadMasNum = 3
        CadMasNumMasNum = 4
        NumMasNum = 5
        CadMasCad = 6
    End Enum


End Module
