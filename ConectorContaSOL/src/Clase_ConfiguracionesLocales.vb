''' <summary>
''' Every Const below holds the exact section or key name as it is written in the XML settings file.
''' The identifier is only what code calls it. Renaming an identifier changes nothing on disk.
''' Changing a string value makes the reader look for a different name, so values already saved
''' under the old name are no longer found. These are constants, so their values are compiled into
''' every caller, and a changed string reaches other assemblies only once they are rebuilt.
''' </summary>
Public Class Clase_ConfiguracionesLocales
    Inherits Clase_ConfigXML

    ''' <summary>
    ''' Public and writable. Reassigning it later does not affect the reader, which received its own
    ''' copy of the path through MyBase.New.
    ''' </summary>
    Public RutaFichero As String
    ''' <summary>
    ''' Nothing in this class assigns it, so it reads False until a caller sets it.
    ''' </summary>
    Public v_Existe As Boolean

    ''' <summary>
    ''' VB requires MyBase.New to be the first statement of a constructor. The base reader is
    ''' therefore set up for Fichero before the path is copied into RutaFichero.
    ''' </summary>
    Sub New(ByVal Fichero As String)
        ' Fichero goes to the base constructor with no check for Nothing, an empty string or a
        ' missing file, so whatever Clase_ConfigXML does with such a path happens here. If that
        ' constructor throws, the exception leaves New, no instance is returned and RutaFichero is
        ' never assigned.
        MyBase.New(Fichero)
        ' Stored exactly as passed, with no existence check and no change to the path, so callers
        ' read back the same string they gave.
        RutaFichero = Fichero
    End Sub

    ''' <summary>
    ''' Entidad, Oficina, DC and Cuenta are stored as four separate keys next to IBAN. This class
    ''' does not derive any one of them from the others.
    ''' </summary>
    Structure AEAT
        ''' <summary>
        ''' Here the stored section string matches the structure name, which is not true of
        ''' AccesoDatos, Cierre2222 or Código1kB. Several key names below recur under NominaSOLAEAT:
        ''' NIF, Nombre, PersonaContacto, PersonaContactoTelefono and NombreImpresora. A read that
        ''' takes its key from this structure must also take NombreSeccion from it to get the AEAT
        ''' value and not the NominaSOLAEAT one.
        ''' </summary>
        Const NombreSeccion As String = "AEAT"
        Const NIF As String = "NIF"
        Const ApellidosRazonSocial As String = "ApellidosRazonSocial"
        Const Nombre As String = "Nombre"
        ''' <summary>
        ''' Sigla through Provincia are nine separate address keys: Sigla, Calle, Numero, Escalera,
        ''' Piso, Planta, CodigoPostal, Municipio and Provincia. This class never joins them into
        ''' one address string, so each part is read and saved on its own.
        ''' </summary>
        Const Sigla As String = "Sigla"
        Const Calle As String = "Calle"
        Const Numero As String = "Numero"
        Const Escalera As String = "Escalera"
        Const Piso As String = "Piso"
        Const Planta As String = "Planta"
        Const CodigoPostal As String = "CodigoPostal"
        Const Municipio As String = "Municipio"
        Const Provincia As String = "Provincia"
        ''' <summary>
        ''' Telefono is stored apart from PersonaContactoTelefono, three keys below. The same word
        ''' also names keys in NominaSOLValoresPorDefectoModelo111 and
        ''' RegistroMercantilLegaliaPresentante, and each section keeps its own value under it.
        ''' </summary>
        Const Telefono As String = "Telefono"
        Const Etiqueta As String = "Etiqueta"
        Const PersonaContacto As String = "PersonaContacto"
        Const PersonaContactoTelefono As String = "PersonaContactoTelefono"
        Const Entidad As String = "Entidad"
        Const Oficina As String = "Oficina"
        Const DC As String = "DC"
        Const Cuenta As String = "Cuenta"
        Const IBAN As String = "IBAN"
        Const Administracion As String = "Administracion"
        Const NombreImpresora As String = "NombreImpresora"
        ''' <summary>
        ''' The stored key ends in upper-case JAVA. DepositoDigital declares CarpetaJava with a
        ''' lower-case ava, and NominaSOLAEAT uses MaquinaVirtualJava. These are three distinct
        ''' strings, so a folder saved under one of them is not found by reading another.
        ''' </summary>
        Const CarpetaJAVA As String = "CarpetaJAVA"
        ''' <summary>
        ''' CarpetaGrabacionPresentaciones has no same-named key in NominaSOLAEAT, which stores
        ''' PresentacionesTelematicas instead, so the two sections never share this setting by key
        ''' name.
        ''' </summary>
        Const CarpetaGrabacionPresentaciones As String = "CarpetaGrabacionPresentaciones"
    End Structure


    ''' <summary>
    ''' The section is stored as AccesoADatos, not under the structure's name.
    ''' </summary>
    Structure AccesoDatos
        Const NombreSeccion As String = "AccesoADatos"
        ''' <summary>
        ''' Proveedor is also a key name in ContaSOLColumnasInmovilizado. Only the section string,
        ''' AccesoADatos here, decides which of the two values a read returns.
        ''' </summary>
        Const Proveedor As String = "Proveedor"
        Const ForzarCierre As String = "ForzarCierre"
    End Structure

    ''' <summary>
    ''' Section string and structure name are spelled the same here, so the identifier can be used
    ''' to find the section in the file. That does not hold for every structure in this class;
    ''' AccesoDatos, ConsultaCRMEstadisticas and NomninaSOLVentanaCalculo are stored under other
    ''' strings.
    ''' </summary>
    Structure ActualizacionesAutomaticas
        Const NombreSeccion As String = "ActualizacionesAutomaticas"
        Const Activar As String = "Activar"
    End Structure


    ''' <summary>
    ''' Each MantenerFiltros section picks its own word forms. This one has Facturados and Cobrados,
    ''' EntradasMantenerFiltros has Facturadas, FacturasMantenerFiltros has Cobradas and Anuladas,
    ''' and PedProveedorMantenerFiltros has Anulados. Because the endings differ, code that handles
    ''' several filter sections must take each key from its own structure and cannot build one
    ''' shared name.
    ''' </summary>
    Structure AlbaranesMantenerFiltros
        Const NombreSeccion As String = "AlbaranesMantenerFiltros"
        Const PendientesFacturar As String = "PendientesFacturar"
        Const Facturados As String = "Facturados"
        Const PendientesCobro As String = "PendientesCobro"
        Const Cobrados As String = "Cobrados"
    End Structure


    ''' <summary>
    ''' DetallarEfectivo is also a key in CierreTerminalTpv and CierreTicketTpv. Only the section
    ''' name tells the three values apart, so each read must use the NombreSeccion of the same
    ''' structure.
    ''' </summary>
    Structure AperturaTerminalTpv
        Const NombreSeccion As String = "AperturaTerminalTpv"
        ''' <summary>
        ''' Terminal and Turno are two independent keys. This section declares no key that pairs a
        ''' turno with a terminal, so nothing stored here ties one to the other.
        ''' </summary>
        Const Terminal As String = "Terminal"
        Const Turno As String = "Turno"
        Const DetallarEfectivo As String = "DetallarEfectivo"
    End Structure

    ''' <summary>
    ''' The five path keys differ only in the letter before the final S: C, E, F, G or N. Each
    ''' letter gives a separate key, so setting one path leaves the other four as they were. There
    ''' is no shared path key in this section.
    ''' </summary>
    Structure AsistenteImportacion
        Const NombreSeccion As String = "AsistenteImportacion"
        Const RutaImportacionCS As String = "RutaImportacionCS"
        Const RutaImportacionES As String = "RutaImportacionES"
        Const RutaImportacionFS As String = "RutaImportacionFS"
        Const RutaImportacionGS As String = "RutaImportacionGS"
        Const RutaImportacionNS As String = "RutaImportacionNS"
    End Structure

    ''' <summary>
    ''' Window position, size and state are stored as five separate keys. This class keeps no rule
    ''' tying them together.
    ''' </summary>
    Structure Aspecto
        Const NombreSeccion As String = "Aspecto"
        ''' <summary>
        ''' Left, Top, Height and Width are String constants inside Aspecto, so they must be written
        ''' as Aspecto.Left and so on. An unqualified Left inside a form still means the control's
        ''' own property. EstadoVentana is stored next to them as a fifth key.
        ''' </summary>
        Const Left As String = "Left"
        Const Top As String = "Top"
        Const Height As String = "Height"
        Const Width As String = "Width"
        Const EstadoVentana As String = "EstadoVentana"
    End Structure

    ''' <summary>
    ''' Carpeta is a key name in many sections of this class: Brirezo, Lapiz and all five
    ''' ImportarExcelCalc sections. Brirezo's NombreSeccion is what selects this one. CuentasSGV is
    ''' stored beside it as a second, independent key.
    ''' </summary>
    Structure Brirezo
        Const NombreSeccion As String = "Brirezo"
        Const Carpeta As String = "Carpeta"
        Const CuentasSGV As String = "CuentasSGV"
    End Structure

    ''' <summary>
    ''' Orden is the only key. It is a different string from ColumnaOrden in
    ''' ContaSOLMaestroDeCuentas and from COLUMNA_ORDENACION in GridFicherosMDI, so changing one of
    ''' these names does not affect the others.
    ''' </summary>
    Structure BusquedaArticulos
        Const NombreSeccion As String = "BusquedaArticulos"
        Const Orden As String = "Orden"
    End Structure

    ''' <summary>
    ''' The section is stored as "Cierre". The digits in the structure name never reach the file.
    ''' </summary>
    Structure Cierre2222
        Const NombreSeccion As String = "Cierre"
        ''' <summary>
        ''' Eleven flags, all starting with Imprimir or Incluir. IncluirIvaDesgloseDepartamentos
        ''' follows ImprimirDesgloseDepartamentos, and IncluirIvaDesgloseFormasPago follows
        ''' ImprimirDesgloseFormasPago, but each is a separate key. Nothing in this class stops an
        ''' Incluir flag being saved while its Imprimir partner is off.
        ''' </summary>
        Const ImprimirCabeceraEmpresa As String = "ImprimirCabeceraEmpresa"
        Const ImprimirDesgloseDepartamentos As String = "ImprimirDesgloseDepartamentos"
        Const IncluirIvaDesgloseDepartamentos As String = "IncluirIvaDesgloseDepartamentos"
        Const ImprimirDesgloseFormasPago As String = "ImprimirDesgloseFormasPago"
        Const IncluirIvaDesgloseFormasPago As String = "IncluirIvaDesgloseFormasPago"
        Const ImprimirPrimerUltimoCodigoTipoDocumento As String = "ImprimirPrimerUltimoCodigoTipoDocumento"
        Const ImprimirResumenDocumento As String = "ImprimirResumenDocumento"
        Const ImprimirResumenIngresosEfectivo As String = "ImprimirResumenIngresosEfectivo"
        Const ImprimirResumenRetiradasEfectivo As String = "ImprimirResumenRetiradasEfectivo"
        Const ImprimirSumatoriosBasesImpuestos As String = "ImprimirSumatoriosBasesImpuestos"
        Const ImprimirNombreCajaResumen As String = "ImprimirNombreCajaResumen"
    End Structure

    Structure CierreTerminalTpv
        Const NombreSeccion As String = "CierreTerminalTpv"
        Const DetallarEfectivo As String = "DetallarEfectivo"
    End Structure

    Structure CierreTicketTpv
        Const NombreSeccion As String = "CierreTicketTpv"
        Const DetallarEfectivo As String = "DetallarEfectivo"
    End Structure

    ''' <summary>
    ''' The emitted list has 18 keys and the received list 19. They share names except that this one
    ''' has TipoIngreso, ClienteDeudor and NombreClienteDeudor where the other has TipoGasto,
    ''' ProveedorAcreedor and NombreProveedorAcreedor, plus an extra Deduccion key.
    ''' </summary>
    Structure ColumnasFacturasEmitidas
        Const NombreSeccion As String = "ColumnasFacturasEmitidas"
        Const TipoRegistro As String = "TipoRegistro"
        Const Codigo As String = "Codigo"
        Const Actividad As String = "Actividad"
        Const TipoIngreso As String = "TipoIngreso"
        Const FechaRegistro As String = "FechaRegistro"
        Const FechaExpedicion As String = "FechaExpedicion"
        Const ClienteDeudor As String = "ClienteDeudor"
        Const NombreClienteDeudor As String = "NombreClienteDeudor"
        Const Factura As String = "Factura"
        Const TipoOperacion As String = "TipoOperacion"
        Const ClaveOperacion As String = "ClaveOperacion"
        ''' <summary>
        ''' This layout stores the base as Base. ContaSOLColumnasIvaRepercutido and
        ''' ContaSOLColumnasIvaSoportado use BaseImponible and add BaseExenta, so column keys cannot
        ''' be carried between these invoice layouts and the IVA book layouts.
        ''' </summary>
        Const Base As String = "Base"
        ''' <summary>
        ''' The key IVA is stored in upper case, while Detalle222 and the LineaDetalle blocks use
        ''' Iva in mixed case. VB treats IVA and Iva as the same identifier, but as stored names
        ''' they are different strings, so a key taken from one of these sections does not match the
        ''' other.
        ''' </summary>
        Const IVA As String = "IVA"
        Const RecargoEquivalencia As String = "RecargoEquivalencia"
        Const Retencion As String = "Retencion"
        Const Suplidos As String = "Suplidos"
        Const Total As String = "Total"
        Const FacturaAcogidaCriterioCaja As String = "FacturaAcogidaCriterioCaja"
    End Structure

    ''' <summary>
    ''' Deduccion sits between TipoOperacion and ClaveOperacion in this list. Constants carry no
    ''' position, so this class neither stores nor exposes the order in which the columns are
    ''' declared.
    ''' </summary>
    Structure ColumnasFacturasRecibidas
        Const NombreSeccion As String = "ColumnasFacturasRecibidas"
        Const TipoRegistro As String = "TipoRegistro"
        Const Codigo As String = "Codigo"
        Const Actividad As String = "Actividad"
        Const TipoGasto As String = "TipoGasto"
        Const FechaRegistro As String = "FechaRegistro"
        Const FechaExpedicion As String = "FechaExpedicion"
        ''' <summary>
        ''' ProveedorAcreedor and NombreProveedorAcreedor are two separate keys. The emitted layout
        ''' has ClienteDeudor and NombreClienteDeudor in the same places, and neither pair shares a
        ''' stored string with the other.
        ''' </summary>
        Const ProveedorAcreedor As String = "ProveedorAcreedor"
        Const NombreProveedorAcreedor As String = "NombreProveedorAcreedor"
        Const Factura As String = "Factura"
        Const TipoOperacion As String = "TipoOperacion"
        Const Deduccion As String = "Deduccion"
        Const ClaveOperacion As String = "ClaveOperacion"
        Const Base As String = "Base"
        Const IVA As String = "IVA"
        Const RecargoEquivalencia As String = "RecargoEquivalencia"
        Const Retencion As String = "Retencion"
        Const Suplidos As String = "Suplidos"
        Const Total As String = "Total"
        Const FacturaAcogidaCriterioCaja As String = "FacturaAcogidaCriterioCaja"
    End Structure

    ''' <summary>
    ''' Ubicacion, Empresa and Ejercicio are three independent keys under one section.
    ''' </summary>
    Structure ConfiguracionTpvSOL
        Const NombreSeccion As String = "ConfiguracionTpvSOL"
        Const Ubicacion As String = "Ubicacion"
        Const Empresa As String = "Empresa"
        Const Ejercicio As String = "Ejercicio"
    End Structure

    ''' <summary>
    ''' Three keys. CodigosApertura is a single key, with no numbered key per code as in
    ''' PartesReparacion or RutasCopiaSeguridadBD. MomentoAbrir and PermiteAbrirDesdeTeclado are
    ''' stored beside it independently.
    ''' </summary>
    Structure ConfiguracionTpvSOLCajonPortamonedas
        Const NombreSeccion As String = "ConfiguracionTpvSOLCajonPortamonedas"
        Const CodigosApertura As String = "CodigosApertura"
        Const MomentoAbrir As String = "MomentoAbrir"
        Const PermiteAbrirDesdeTeclado As String = "PermiteAbrirDesdeTeclado"
    End Structure

    ''' <summary>
    ''' This section and Código1kB share most lector key names but not all of them. Here the keys
    ''' are LectorUso and EscanerUso, while Código1kB uses LectorUsar and EscanerUsar. Code moved
    ''' from one section to the other must switch to that section's constants.
    ''' </summary>
    Structure ConfiguracionTpvSOLCodigos1kB
        Const NombreSeccion As String = "ConfiguracionTpvSOLCodigos1kB"
        ''' <summary>
        ''' There are nine Lector keys: Uso, Puerto, Velocidad, Paridad, BitsDatos, BitsParada,
        ''' UsaDTR, UsaRTS and ControlFlujo. Eight of them have the same string in Código1kB; only
        ''' LectorUso differs. A helper that reads serial settings for either section can share
        ''' those eight names but must switch the first.
        ''' </summary>
        Const LectorUso As String = "LectorUso"
        Const LectorPuerto As String = "LectorPuerto"
        Const LectorVelocidad As String = "LectorVelocidad"
        Const LectorParidad As String = "LectorParidad"
        Const LectorBitsDatos As String = "LectorBitsDatos"
        Const LectorBitsParada As String = "LectorBitsParada"
        Const LectorUsaDTR As String = "LectorUsaDTR"
        Const LectorUsaRTS As String = "LectorUsaRTS"
        Const LectorControlFlujo As String = "LectorControlFlujo"
        ''' <summary>
        ''' Five Escaner keys. Código1kB has only EscanerUsar, so EscanerSeleccionado,
        ''' EscanerMostrarUI, EscanerResolucion and EscanerTipoImagen exist only in this section.
        ''' The Escaner section stores comparable settings under Dispositivo, MostrarUI, DPI and
        ''' TipoImagen, which are different strings from these.
        ''' </summary>
        Const EscanerUso As String = "EscanerUso"
        Const EscanerSeleccionado As String = "EscanerSeleccionado"
        Const EscanerMostrarUI As String = "EscanerMostrarUI"
        Const EscanerResolucion As String = "EscanerResolucion"
        Const EscanerTipoImagen As String = "EscanerTipoImagen"
    End Structure

    Structure ConfiguracionTpvSOLImpresion
        ''' <summary>
        ''' Nine keys. CodigoCorteAutomatico, CortarPapelAlFinalizar and NumeroLineasCortarPapel are
        ''' three independent keys, and this class does not make one depend on another.
        ''' ImpresoraModelos, ImpresoraTickets and PuertoImpresion are likewise stored separately.
        ''' </summary>
        Const NombreSeccion As String = "ConfiguracionTpvSOLImpresion"
        Const ImpresoraModelos As String = "ImpresoraModelos"
        Const ImpresoraTickets As String = "ImpresoraTickets"
        Const PuertoImpresion As String = "PuertoImpresion"
        Const PaginaCodigos As String = "PaginaCodigos"
        Const CodigoRojo As String = "CodigoRojo"
        Const CodigoNegro As String = "CodigoNegro"
        Const CodigoCorteAutomatico As String = "CodigoCorteAutomatico"
        Const CortarPapelAlFinalizar As String = "CortarPapelAlFinalizar"
        Const NumeroLineasCortarPapel As String = "NumeroLineasCortarPapel"
    End Structure

    ''' <summary>
    ''' After MonitorAuxiliarUso and MonitorAuxiliarFondo come three option groups. Detalle and
    ''' Total each have six keys: the option itself plus Imagen, Ancho, Alto, EjeX and EjeY.
    ''' NoMostrar adds Tipo, Carrusel and TiempoCarrusel for nine keys. The total is 2 + 6 + 6 + 9 =
    ''' 23.
    ''' </summary>
    Structure ConfiguracionTpvSOLMonitor
        Const NombreSeccion As String = "ConfiguracionTpvSOLMonitor"
        Const MonitorAuxiliarUso As String = "MonitorAuxiliarUso"
        Const MonitorAuxiliarFondo As String = "MonitorAuxiliarFondo"
        ''' <summary>
        ''' Within Detalle and Total the suffixes follow the option key in the order Imagen, Ancho,
        ''' Alto, EjeX, EjeY. For example, MonitorAuxiliarOpcionTotal &amp; "Alto" gives
        ''' MonitorAuxiliarOpcionTotalAlto, which is declared below. The same join with Detalle
        ''' gives MonitorAuxiliarOpcionDetalleAlto.
        ''' </summary>
        Const MonitorAuxiliarOpcionDetalle As String = "MonitorAuxiliarOpcionDetalle"
        Const MonitorAuxiliarOpcionDetalleImagen As String = "MonitorAuxiliarOpcionDetalleImagen"
        Const MonitorAuxiliarOpcionDetalleAncho As String = "MonitorAuxiliarOpcionDetalleAncho"
        Const MonitorAuxiliarOpcionDetalleAlto As String = "MonitorAuxiliarOpcionDetalleAlto"
        Const MonitorAuxiliarOpcionDetalleEjeX As String = "MonitorAuxiliarOpcionDetalleEjeX"
        Const MonitorAuxiliarOpcionDetalleEjeY As String = "MonitorAuxiliarOpcionDetalleEjeY"
        Const MonitorAuxiliarOpcionTotal As String = "MonitorAuxiliarOpcionTotal"
        Const MonitorAuxiliarOpcionTotalImagen As String = "MonitorAuxiliarOpcionTotalImagen"
        Const MonitorAuxiliarOpcionTotalAncho As String = "MonitorAuxiliarOpcionTotalAncho"
        Const MonitorAuxiliarOpcionTotalAlto As String = "MonitorAuxiliarOpcionTotalAlto"
        Const MonitorAuxiliarOpcionTotalEjeX As String = "MonitorAuxiliarOpcionTotalEjeX"
        Const MonitorAuxiliarOpcionTotalEjeY As String = "MonitorAuxiliarOpcionTotalEjeY"
        Const MonitorAuxiliarOpcionNoMostrar As String = "MonitorAuxiliarOpcionNoMostrar"
        ''' <summary>
        ''' NoMostrar puts Tipo straight after the option key, before the five shared suffixes, and
        ''' ends with Carrusel and TiempoCarrusel. A loop over the five shared suffixes plus the
        ''' option key reaches six of the nine NoMostrar keys and misses Tipo, Carrusel and
        ''' TiempoCarrusel.
        ''' </summary>
        Const MonitorAuxiliarOpcionNoMostrarTipo As String = "MonitorAuxiliarOpcionNoMostrarTipo"
        Const MonitorAuxiliarOpcionNoMostrarImagen As String = "MonitorAuxiliarOpcionNoMostrarImagen"
        Const MonitorAuxiliarOpcionNoMostrarAncho As String = "MonitorAuxiliarOpcionNoMostrarAncho"
        Const MonitorAuxiliarOpcionNoMostrarAlto As String = "MonitorAuxiliarOpcionNoMostrarAlto"
        Const MonitorAuxiliarOpcionNoMostrarEjeX As String = "MonitorAuxiliarOpcionNoMostrarEjeX"
        Const MonitorAuxiliarOpcionNoMostrarEjeY As String = "MonitorAuxiliarOpcionNoMostrarEjeY"
        Const MonitorAuxiliarOpcionNoMostrarCarrusel As String = "MonitorAuxiliarOpcionNoMostrarCarrusel"
        Const MonitorAuxiliarOpcionNoMostrarTiempoCarrusel As String = "MonitorAuxiliarOpcionNoMostrarTiempoCarrusel"
    End Structure

    ''' <summary>
    ''' These serial keys are BitDatos and BitParada, singular and unprefixed. The lector sections
    ''' use LectorBitsDatos and LectorBitsParada, so the names cannot be shared between them.
    ''' </summary>
    Structure ConfiguracionTpvSOLVisorPrecios
        Const NombreSeccion As String = "ConfiguracionTpvSOLVisorPrecios"
        Const ActivarVisorPrecios As String = "ActivarVisorPrecios"
        ''' <summary>
        ''' Puerto, Velocidad and Paridad carry no prefix here, while the lector sections prefix
        ''' them with Lector. Email also has a Puerto key, and only the section string separates it
        ''' from this one.
        ''' </summary>
        Const Puerto As String = "Puerto"
        Const Velocidad As String = "Velocidad"
        Const Paridad As String = "Paridad"
        Const BitDatos As String = "BitDatos"
        Const BitParada As String = "BitParada"
        ''' <summary>
        ''' Four control-code keys: CodigoPrimeraLinea, CodigoSegundaLinea, CodigoFinLinea and
        ''' CodigoLimpiarPantalla. This class stores only their names; it neither holds nor checks
        ''' the codes.
        ''' </summary>
        Const CodigoPrimeraLinea As String = "CodigoPrimeraLinea"
        Const CodigoSegundaLinea As String = "CodigoSegundaLinea"
        Const CodigoFinLinea As String = "CodigoFinLinea"
        Const CodigoLimpiarPantalla As String = "CodigoLimpiarPantalla"
    End Structure

    ''' <summary>
    ''' The section is stored as CRMEstadisticas, without the Consulta prefix the structure name
    ''' carries.
    ''' </summary>
    Structure ConsultaCRMEstadisticas
        Const NombreSeccion As String = "CRMEstadisticas"
        Const ArticulosAMostrar As String = "ArticulosAMostrar"
    End Structure

    ''' <summary>
    ''' FiltroFechas and FiltroFechasPro are separate keys, so saving one leaves the other
    ''' unchanged. UltimaVenta and UltimaCompra are likewise stored independently of each other and
    ''' of the two filter keys.
    ''' </summary>
    Structure ConsultaConsumo

        Const NombreSeccion As String = "ConsultaConsumo"
        Const UltimaVenta As String = "UltimaVenta"
        Const FiltroFechas As String = "FiltroFechas"
        Const UltimaCompra As String = "UltimaCompra"
        Const FiltroFechasPro As String = "FiltroFechasPro"
    End Structure

    ''' <summary>
    ''' Three search options stored independently. BuscarEn, CoincidirCon and CoincidirMayusMinus
    ''' can each be saved without the others, and this class keeps no rule linking them.
    ''' </summary>
    Structure ConsultaInicio
        Const NombreSeccion As String = "ConsultaInicio"
        Const BuscarEn As String = "BuscarEn"
        Const CoincidirCon As String = "CoincidirCon"
        Const CoincidirMayusMinus As String = "CoincidirMayusMinus"
    End Structure

    ''' <summary>
    ''' EfectosACobrar and EfectosAPagar declare the same twelve key names, ClienteDeudor included.
    ''' Only the section name separates the two column layouts.
    ''' </summary>
    Structure ContaSOLColumnasEfectosACobrar
        Const NombreSeccion As String = "ContaSOLColumnasEfectosACobrar"
        Const Codigo As String = "Codigo"
        Const Fecha As String = "Fecha"
        Const ClienteDeudor As String = "ClienteDeudor"
        Const Nombre As String = "Nombre"
        Const Factura As String = "Factura"
        Const CuentaAbono As String = "CuentaAbono"
        Const Vencimiento As String = "Vencimiento"
        Const Cartera As String = "Cartera"
        Const Estado As String = "Estado"
        Const Importe As String = "Importe"
        Const Concepto As String = "Concepto"
        Const AsientoEnlazado As String = "AsientoEnlazado"
    End Structure

    ''' <summary>
    ''' Same twelve key names as EfectosACobrar, including ClienteDeudor and CuentaAbono. This
    ''' layout does not switch to supplier names the way ContaSOLColumnasIvaSoportado does. Each
    ''' constant is declared separately, so a rename in one of the two Efectos structures leaves the
    ''' other unchanged.
    ''' </summary>
    Structure ContaSOLColumnasEfectosAPagar
        Const NombreSeccion As String = "ContaSOLColumnasEfectosAPagar"
        Const Codigo As String = "Codigo"
        Const Fecha As String = "Fecha"
        Const ClienteDeudor As String = "ClienteDeudor"
        Const Nombre As String = "Nombre"
        Const Factura As String = "Factura"
        Const CuentaAbono As String = "CuentaAbono"
        Const Vencimiento As String = "Vencimiento"
        Const Cartera As String = "Cartera"
        Const Estado As String = "Estado"
        Const Importe As String = "Importe"
        Const Concepto As String = "Concepto"
        Const AsientoEnlazado As String = "AsientoEnlazado"
    End Structure

    ''' <summary>
    ''' Seventeen column keys. Estado also appears in both Efectos layouts and in Radio, and
    ''' Proveedor appears in AccesoDatos, so only this section's NombreSeccion picks the
    ''' Inmovilizado value.
    ''' </summary>
    Structure ContaSOLColumnasInmovilizado
        Const NombreSeccion As String = "ContaSOLColumnasInmovilizado"
        Const Codigo As String = "Codigo"
        Const Descripcion As String = "Descripcion"
        Const NumeroSerie1 As String = "NumeroSerie1"
        Const NumeroSerie2 As String = "NumeroSereie2"
        Const PrecioCompra As String = "PrecioCompra"
        ''' <summary>
        ''' FechaInicioAmortizacion and FechaFinalAmortizacion are stored independently, and nothing
        ''' in this class keeps the start before the end. The same holds for AmortizacionEjercicio,
        ''' AmortizacionAcumulada and AmortizadoSiNo: none is derived from another here.
        ''' </summary>
        Const FechaInicioAmortizacion As String = "FechaInicioAmortizacion"
        Const FechaFinalAmortizacion As String = "FechaFinalAmortizacion"
        Const AmortizacionEjercicio As String = "AmortizacionEjercicio"
        Const AmortizacionAcumulada As String = "AmortizacionAcumulada"
        Const AmortizadoSiNo As String = "AmortizadoSiNo"
        Const FechaCompra As String = "FechaCompra"
        Const NumeroFactura As String = "NumeroFactura"
        Const Proveedor As String = "Proveedor"
        Const Contabilizado As String = "Contabilizado"
        Const CuentaInmovilizado As String = "CuentaInmovilizado"
        Const CuentaAmortizacionAcumulada As String = "CuentaAmortizacionAcumulada"
        Const Estado As String = "Estado"
    End Structure

    ''' <summary>
    ''' IvaSoportado mirrors this list but uses ProveedorAcreedor and EstadoPago in place of
    ''' ClienteDeudor and EstadoCobro. It also adds Deducible and BienInversion, giving 17 keys here
    ''' and 19 there.
    ''' </summary>
    Structure ContaSOLColumnasIvaRepercutido
        ''' <summary>
        ''' Counting the constants gives 18 keys in this layout and 20 in
        ''' ContaSOLColumnasIvaSoportado. The two extra keys there are Deducible and BienInversion.
        ''' The other 18 names match one for one once ClienteDeudor and EstadoCobro are swapped for
        ''' ProveedorAcreedor and EstadoPago.
        ''' </summary>
        Const NombreSeccion As String = "ContaSOLColumnasIvaRepercutido"
        Const Codigo As String = "Codigo"
        Const Libro As String = "Libro"
        Const FechaRegistro As String = "FechaRegistro"
        Const Cuenta As String = "Cuenta"
        Const ClienteDeudor As String = "ClienteDeudor"
        Const Factura As String = "Factura"
        Const TipoOperacion As String = "TipoOperacion"
        Const ClaveOperacion As String = "ClaveOperacion"
        Const BaseImponible As String = "BaseImponible"
        Const Cuota As String = "Cuota"
        Const RecargoEquivalencia As String = "RecargoEquivalencia"
        Const BaseExenta As String = "BaseExenta"
        Const Retencion As String = "Retencion"
        Const Total As String = "Total"
        Const Suplidos As String = "Suplidos"
        Const EstadoCobro As String = "EstadoCobro"
        Const AsientoEnlazado As String = "AsientoEnlazado"
        Const FacturaAcogidaCriterioCaja As String = "FacturaAcogidaCriterioCaja"
    End Structure

    Structure ContaSOLColumnasIvaSoportado
        Const NombreSeccion As String = "ContaSOLColumnasIvaSoportado"
        Const Codigo As String = "Codigo"
        Const Libro As String = "Libro"
        Const FechaRegistro As String = "FechaRegistro"
        Const Cuenta As String = "Cuenta"
        Const ProveedorAcreedor As String = "ProveedorAcreedor"
        Const Factura As String = "Factura"
        Const TipoOperacion As String = "TipoOperacion"
        Const Deducible As String = "Deducible"
        Const ClaveOperacion As String = "ClaveOperacion"
        Const BaseImponible As String = "BaseImponible"
        Const Cuota As String = "Cuota"
        Const RecargoEquivalencia As String = "RecargoEquivalencia"
        Const BaseExenta As String = "BaseExenta"
        Const Retencion As String = "Retencion"
        Const Total As String = "Total"
        Const Suplidos As String = "Suplidos"
        Const EstadoPago As String = "EstadoPago"
        Const AsientoEnlazado As String = "AsientoEnlazado"
        Const BienInversion As String = "BienInversion"
        Const FacturaAcogidaCriterioCaja As String = "FacturaAcogidaCriterioCaja"
    End Structure

    Structure ContaSOLCuentasAnuales
        ''' <summary>
        ''' Eleven keys. The three Ultimo keys repeat with a _Soc suffix, as in UltimoPyG and
        ''' UltimoPyG_Soc. The underscore is part of the stored name, so the second set is built as
        ''' name &amp; "_Soc". The three Documento keys have no _Soc form.
        ''' </summary>
        Const NombreSeccion As String = "ContaSOLCuentasAnuales"
        Const Procesador As String = "Procesador"
        Const InvertirSignoContable As String = "InvertirSignoContable"
        Const UltimoPyG As String = "UltimoPyG"
        Const UltimoSituacion As String = "UltimoSituacion"
        Const UltimoEstado As String = "UltimoEstado"
        Const UltimoPyG_Soc As String = "UltimoPyG_Soc"
        Const UltimoSituacion_Soc As String = "UltimoSituacion_Soc"
        Const UltimoEstado_Soc As String = "UltimoEstado_Soc"
        Const DocumentoMemoria As String = "DocumentoMemoria"
        Const DocumentoCuadroFinanciacion As String = "DocumentoCuadroFinanciacion"
        Const DocumentoEstadoFlujosEfectivo As String = "DocumentoEstadoFlujosEfectivo"
    End Structure

    ''' <summary>
    ''' Carpeta, FilaInicial and Chequeo open all five ImportarExcelCalc sections: ContaSOL,
    ''' EstimaSOL, FactuSOL, GestorSOL and NominaSOL. The short codes that follow are stored exactly
    ''' as written, and codes such as CLI or FAC recur across those sections, so each read must pair
    ''' the code with this section's NombreSeccion.
    ''' </summary>
    Structure ContaSOLImportarExcelCalc
        Const NombreSeccion As String = "ContaSOLImportarExcelCalc"
        Const Carpeta As String = "Carpeta"
        Const FilaInicial As String = "FilaInicial"
        Const Chequeo As String = "Chequeo"
        ''' <summary>
        ''' Twenty-five codes follow, all three letters except the four-letter REME, so this section
        ''' holds 28 keys counting Carpeta, FilaInicial and Chequeo. Eight of these codes also
        ''' appear in EstimaSOLImportarExcelCalc: INM, CLI, PRO, PER, GIN, FAC, REME and BAN.
        ''' </summary>
        Const MAE As String = "MAE"
        Const DIA As String = "DIA"
        Const APU As String = "APU"
        Const SAL As String = "SAL"
        Const IVS As String = "IVS"
        Const IVR As String = "IVR"
        Const EFC As String = "EFC"
        Const EFP As String = "EFP"
        Const PRE As String = "PRE"
        Const INM As String = "INM"
        Const CLI As String = "CLI"
        Const PRO As String = "PRO"
        Const PER As String = "PER"
        Const PLA As String = "PLA"
        Const GIN As String = "GIN"
        Const CPR As String = "CPR"
        Const CON As String = "CON"
        Const CAR As String = "CAR"
        Const DEP As String = "DEP"
        Const SDE As String = "SDE"
        Const SAN As String = "SAN"
        Const FAC As String = "FAC"
        Const REME As String = "REME"
        Const BAN As String = "BAN"
        Const PAG As String = "PAG"


    End Structure

    ''' <summary>
    ''' A single key, ColumnaOrden. It is a different string from Orden in BusquedaArticulos and
    ''' from COLUMNA_ORDENACION in GridFicherosMDI.
    ''' </summary>
    Structure ContaSOLMaestroDeCuentas
        Const NombreSeccion As String = "ContaSOLMaestroDeCuentas"
        Const ColumnaOrden As String = "ColumnaOrden"
    End Structure


    Structure ContaSOLPlugins
        ''' <summary>
        ''' Lapiz, Navegadoc and Ecoescan are key names in this section. Lapiz is also the name of a
        ''' whole section, whose keys carry an AccesoDirecto prefix. A value saved here is therefore
        ''' not read back through the Lapiz section, and the reverse also holds.
        ''' </summary>
        Const NombreSeccion As String = "ContaSOLPlugins"
        Const Lapiz As String = "Lapiz"
        Const Navegadoc As String = "Navegadoc"
        Const Ecoescan As String = "Ecoescan"
    End Structure

    ''' <summary>
    ''' The structure name has an accented ó, but the stored section is the unaccented Codigo1kB.
    ''' </summary>
    Structure Código1kB
        Const NombreSeccion As String = "Codigo1kB"
        Const LectorUsar As String = "LectorUsar"
        Const LectorPuerto As String = "LectorPuerto"
        Const LectorVelocidad As String = "LectorVelocidad"
        Const LectorParidad As String = "LectorParidad"
        Const LectorBitsDatos As String = "LectorBitsDatos"
        Const LectorBitsParada As String = "LectorBitsParada"
        Const LectorUsaDTR As String = "LectorUsaDTR"
        Const LectorUsaRTS As String = "LectorUsaRTS"
        Const LectorControlFlujo As String = "LectorControlFlujo"
        Const EscanerUsar As String = "EscanerUsar"
    End Structure


    ''' <summary>
    ''' Eight backup-assistant keys. DatosCopiaSeguridadBD and RutasCopiaSeguridadBD are separate
    ''' sections with their own key names.
    ''' </summary>
    Structure DatosAsistenteCopiaSeguridad
        Const NombreSeccion As String = "DatosAsistenteCopiaSeguridad"
        Const Habilitar As String = "Habilitar"
        Const Ruta As String = "Ruta"
        Const Avisar As String = "Avisar"
        ''' <summary>
        ''' Dias is also a key in DatosInformacionMeteorologica, and Fecha below appears in both
        ''' Efectos column layouts. Only this section's NombreSeccion keeps the backup values apart
        ''' from those.
        ''' </summary>
        Const Dias As String = "Dias"
        Const Sustituir As String = "Sustituir"
        Const Momento As String = "Momento"
        ''' <summary>
        ''' Comprimir here and ComprimirZIP in DatosCopiaSeguridadBD are different strings in
        ''' different sections, and each keeps its own value.
        ''' </summary>
        Const Comprimir As String = "Comprimir"
        Const Fecha As String = "Fecha"
    End Structure

    ''' <summary>
    ''' Four keys. Email is both a key here and the name of the Email section, which has its own
    ''' twelve keys; the two are unrelated in storage. NoSobreescribir and IdentificarCopias are
    ''' stored independently.
    ''' </summary>
    Structure DatosCopiaSeguridadBD
        Const NombreSeccion As String = "DatosCopiaSeguridadBD"
        Const NoSobreescribir As String = "NoSobreescribir"
        Const IdentificarCopias As String = "IdentificarCopias"
        Const ComprimirZIP As String = "ComprimirZIP"
        Const Email As String = "Email"
    End Structure

    ''' <summary>
    ''' There are three charts, numbered 0 to 2, with six keys each, 18 in all. The digit comes
    ''' after "Grafica" in five of the keys but at the very end in TipoGraficaN. For chart 1 that
    ''' gives Grafica1Color next to TipoGrafica1, so names built from an index need both forms.
    ''' </summary>
    Structure DatosEscritorioEstadisticasFactusol
        Const NombreSeccion As String = "DatosEscritorioEstadisticasFactusol"
        ''' <summary>
        ''' For chart index i the six names are "Grafica" &amp; i &amp; "Seleccion", "Grafica" &amp;
        ''' i &amp; "Color", "TipoGrafica" &amp; i, "Grafica" &amp; i &amp; "Profundidad", "Grafica"
        ''' &amp; i &amp; "Elevacion" and "Grafica" &amp; i &amp; "Rotacion". With i = 2 the third
        ''' gives TipoGrafica2. An index of 3 builds names that no constant here declares.
        ''' </summary>
        Const Grafica0Seleccion As String = "Grafica0Seleccion"
        Const Grafica0Color As String = "Grafica0Color"
        Const TipoGrafica0 As String = "TipoGrafica0"
        Const Grafica0Profundidad As String = "Grafica0Profundidad"
        Const Grafica0Elevacion As String = "Grafica0Elevacion"
        Const Grafica0Rotacion As String = "Grafica0Rotacion"
        Const Grafica1Seleccion As String = "Grafica1Seleccion"
        Const Grafica1Color As String = "Grafica1Color"
        Const TipoGrafica1 As String = "TipoGrafica1"
        Const Grafica1Profundidad As String = "Grafica1Profundidad"
        Const Grafica1Elevacion As String = "Grafica1Elevacion"
        Const Grafica1Rotacion As String = "Grafica1Rotacion"
        Const Grafica2Seleccion As String = "Grafica2Seleccion"
        Const Grafica2Color As String = "Grafica2Color"
        Const TipoGrafica2 As String = "TipoGrafica2"
        Const Grafica2Profundidad As String = "Grafica2Profundidad"
        Const Grafica2Elevacion As String = "Grafica2Elevacion"
        Const Grafica2Rotacion As String = "Grafica2Rotacion"
    End Structure

    ''' <summary>
    ''' Only the section name is declared, so no key under this section can be reached through this
    ''' structure.
    ''' </summary>
    Structure DatosEscritorioEstadisticasGestorsol
        Const NombreSeccion As String = "DatosEscritorioEstadisticasGestorsol"
    End Structure

    ''' <summary>
    ''' Three numbered sets, 0 to 2, of Inicio, Noticias and Seccion keys, nine in all, with the
    ''' digit always last.
    ''' </summary>
    Structure DatosEscritorioUltimasNoticias
        Const NombreSeccion As String = "DatosEscritorioUltimasNoticias"
        ''' <summary>
        ''' With index 1 the three names are Inicio1, Noticias1 and Seccion1, each the bare word
        ''' followed by the digit. An index of 3 or more builds names that no constant in this
        ''' structure declares.
        ''' </summary>
        Const Inicio0 As String = "Inicio0"
        Const Noticias0 As String = "Noticias0"
        Const Seccion0 As String = "Seccion0"
        Const Inicio1 As String = "Inicio1"
        Const Noticias1 As String = "Noticias1"
        Const Seccion1 As String = "Seccion1"
        Const Inicio2 As String = "Inicio2"
        Const Noticias2 As String = "Noticias2"
        Const Seccion2 As String = "Seccion2"
    End Structure

    Structure DatosInformacionMeteorologica
        ''' <summary>
        ''' Four keys. Localidad, WOEID and TipoLocalizacion are stored separately, and this class
        ''' does not keep them consistent with each other. Dias also names a key in
        ''' DatosAsistenteCopiaSeguridad.
        ''' </summary>
        Const NombreSeccion As String = "DatosInformacionMeteorologica"
        Const Localidad As String = "Localidad"
        Const WOEID As String = "WOEID"
        Const TipoLocalizacion As String = "TipoLocalizacion"
        Const Dias As String = "Dias"
    End Structure

    Structure DatosUsuarioRegistrado
        ''' <summary>
        ''' Contraseña contains ñ. The same string is a key in Email, FactuSOLSMS and NominaSOLSMS,
        ''' and NPFTPPropioContraseña and MSFTPExternoContraseña end with it. The file must keep
        ''' that character exactly for any of these lookups to match.
        ''' </summary>
        Const NombreSeccion As String = "DatosUsuarioRegistrado"
        Const Codigo As String = "Codigo"
        Const Contraseña As String = "Contraseña"
    End Structure

    Structure Dependiente
        ''' <summary>
        ''' UltimoDependiente and RecordarDependiente are two independent keys. This class does not
        ''' clear the stored name when the remember flag changes.
        ''' </summary>
        Const NombreSeccion As String = "Dependiente"
        Const UltimoDependiente As String = "UltimoDependiente"
        Const RecordarDependiente As String = "RecordarDependiente"
    End Structure

    Structure DepositoDigital
        ''' <summary>
        ''' CarpetaJava here has a lower-case ava, unlike CarpetaJAVA in AEAT. CarpetaPresentacion
        ''' is also a different string from CarpetaGrabacionPresentaciones in AEAT and
        ''' PresentacionesTelematicas in NominaSOLAEAT, so the three sections do not share these
        ''' folders.
        ''' </summary>
        Const NombreSeccion As String = "DepositoDigital"
        Const CarpetaJava As String = "CarpetaJava"
        Const CarpetaPresentacion As String = "CarpetaPresentacion"
    End Structure

    Structure DestinoPDF
        ''' <summary>
        ''' The underscores are part of the stored names Abrir_Carpeta_Destino and Visualizar_PDF.
        ''' The same style appears in UltimoPyG_Soc and its siblings in ContaSOLCuentasAnuales. Most
        ''' other keys in this class join words without separators.
        ''' </summary>
        Const NombreSeccion As String = "DestinoPDF"
        Const Abrir_Carpeta_Destino As String = "Abrir_Carpeta_Destino"
        Const Visualizar_PDF As String = "Visualizar_PDF"
    End Structure

    ''' <summary>
    ''' The section is stored as "Detalle". The digits in the structure name never reach the file.
    ''' </summary>
    Structure Detalle222
        Const NombreSeccion As String = "Detalle"
        ''' <summary>
        ''' Eighteen keys. The names here are bare, such as Precio, Comision and Iva. The
        ''' LineaDetalle blocks prefix Solicitar and use ComisionAgente, and their TrazaSerie family
        ''' differs from SerieCantidad, SerieFabricacion and SerieConsumo here. Keys from one
        ''' section therefore do not resolve in the other.
        ''' </summary>
        Const CambiarTotalLinea As String = "CambiarTotalLinea"
        Const OfrecerSerieFechaAntigua As String = "OfrecerSerieFechaAntigua"
        ''' <summary>
        ''' CantidadDefecto and CantidadOmision are two separate keys and Cantidad is a third; this
        ''' class computes none of them from another.
        ''' </summary>
        Const CantidadDefecto As String = "CantidadDefecto"
        Const CodigoArticulo As String = "CodigoArticulo"
        Const Descripcion As String = "Descripcion"
        Const Cantidad As String = "Cantidad"
        Const Precio As String = "Precio"
        Const Descuento1 As String = "Descuento1"
        Const Descuento2 As String = "Descuento2"
        Const Descuento3 As String = "Descuento3"
        Const Total As String = "Total"
        Const Comision As String = "Comision"
        Const Bultos As String = "Bultos"
        Const Iva As String = "Iva"
        Const SerieCantidad As String = "SerieCantidad"
        Const SerieFabricacion As String = "SerieFabricacion"
        Const SerieConsumo As String = "SerieConsumo"
        Const CantidadOmision As String = "CantidadOmision"
    End Structure

    Structure DiseñadorInformes
        ''' <summary>
        ''' The section string keeps the ñ of Diseñador, so the file must store that character
        ''' exactly for the section to be found.
        ''' </summary>
        Const NombreSeccion As String = "DiseñadorInformes"
        Const CarpetaImportacion As String = "CarpetaImportacion"
    End Structure

    Structure EDI
        ''' <summary>
        ''' Five keys. Almacen also appears in Inventario and Ralrobex, so this section's
        ''' NombreSeccion is needed to get the EDI value. Serie and CodigoEAN are stored beside it
        ''' independently.
        ''' </summary>
        Const NombreSeccion As String = "EDI"
        Const CarpetaSinc As String = "CarpetaSinc"
        Const CodigoEAN As String = "CodigoEAN"
        Const Serie As String = "Serie"
        Const Almacen As String = "Almacen"
        Const RutaCOACSU As String = "RutaCOACSU"
    End Structure

    Structure Efectos
        Const NombreSeccion As String = "Efectos"
        Const ModoVariosEfectos As String = "Modo varios efectos"
    End Structure

    Structure Email
        ''' <summary>
        ''' Twelve keys. Puerto and Contraseña repeat names used elsewhere: Puerto in
        ''' ConfiguracionTpvSOLVisorPrecios, and Contraseña in DatosUsuarioRegistrado and both SMS
        ''' sections. Each read therefore needs Email's NombreSeccion. The path key after
        ''' GestorCorreo keeps its underscore in the stored name.
        ''' </summary>
        Const NombreSeccion As String = "Email"
        Const GestorCorreo As String = "GestorCorreo"
        Const Thunderbird_Ruta As String = "Thunderbird_Ruta"
        Const Servidor As String = "Servidor"
        Const Puerto As String = "Puerto"
        ''' <summary>
        ''' Servidor, Puerto, Autentificacion and UsarSSL are four independent keys, and this class
        ''' does not check them against each other.
        ''' </summary>
        Const Autentificacion As String = "Autentificacion"
        Const UsarSSL As String = "UsarSSL"
        Const NombreCuenta As String = "NombreCuenta"
        Const Direccion As String = "Direccion"
        Const Contraseña As String = "Contraseña"
        ''' <summary>
        ''' AdjuntarFirma, RutaHTMLFirma and TextoFirma are three keys. This class does not choose
        ''' between the HTML path and the text, so both can be stored at the same time.
        ''' </summary>
        Const AdjuntarFirma As String = "AdjuntarFirma"
        Const RutaHTMLFirma As String = "RutaHTMLFirma"
        Const TextoFirma As String = "TextoFirma"
    End Structure

    Structure EmpresasCertificado
        ''' <summary>
        ''' Three keys. NominaSOLCertifica2 stores similar settings with a Certificados prefix, as
        ''' CertificadosEnviados and CertificadosRespuestas. Pagares has its own Enviados key. These
        ''' values are shared with neither.
        ''' </summary>
        Const NombreSeccion As String = "EmpresasCertificado"
        Const Certificados As String = "Certificados"
        Const Enviados As String = "Enviados"
        Const Respuestas As String = "Respuestas"
    End Structure

    Structure EmpresasCertificadoRED
        Const NombreSeccion As String = "EmpresasCertificadoRED"
        ''' <summary>
        ''' ClaveAutorizacion and FechaAutorizacion here are different strings from
        ''' RedClaveAutorizacion and RedFechaAutorizacion in NominaSOLRed. As in Impresora, the last
        ''' identifier differs from its stored string: HaCogidoSistemaRed against AcogidoSistemaRed.
        ''' Search the file for the string.
        ''' </summary>
        Const ClaveAutorizacion As String = "ClaveAutorizacion"
        Const FechaAutorizacion As String = "FechaAutorizacion"
        Const HaCogidoSistemaRed As String = "AcogidoSistemaRed"
    End Structure

    Structure EntradasMantenerFiltros
        ''' <summary>
        ''' Two keys, PendientesFacturar and Facturadas. AlbaranesMantenerFiltros also has
        ''' PendientesFacturar but pairs it with Facturados, so only the first name is the same in
        ''' both sections.
        ''' </summary>
        Const NombreSeccion As String = "EntradasMantenerFiltros"
        Const PendientesFacturar As String = "PendientesFacturar"
        Const Facturadas As String = "Facturadas"
    End Structure

    Structure Escaner
        ''' <summary>
        ''' Six keys. Dispositivo and IdDispositivo are stored separately, and nothing here keeps
        ''' them pointing at the same device. FormatoImagen has no counterpart among the Escaner
        ''' keys of ConfiguracionTpvSOLCodigos1kB.
        ''' </summary>
        Const NombreSeccion As String = "Escaner"
        Const Dispositivo As String = "Dispositivo"
        Const IdDispositivo As String = "IdDispositivo"
        Const MostrarUI As String = "MostrarUI"
        Const DPI As String = "DPI"
        Const TipoImagen As String = "TipoImagen"
        Const FormatoImagen As String = "FormatoImagen"
    End Structure

    Structure EstimaSOLImportarExcelCalc
        ''' <summary>
        ''' Twelve codes plus the three fixed keys, 15 in all. FEM, FRE, PRV and SUP are the codes
        ''' that do not appear in ContaSOLImportarExcelCalc. FRE does appear in the FactuSOL and
        ''' GestorSOL sections.
        ''' </summary>
        Const NombreSeccion As String = "EstimaSOLImportarExcelCalc"
        Const Carpeta As String = "Carpeta"
        Const FilaInicial As String = "FilaInicial"
        Const Chequeo As String = "Chequeo"
        Const FEM As String = "FEM"
        Const FRE As String = "FRE"
        Const INM As String = "INM"
        Const PRV As String = "PRV"
        Const SUP As String = "SUP"
        Const CLI As String = "CLI"
        Const PRO As String = "PRO"
        Const PER As String = "PER"
        Const GIN As String = "GIN"
        Const FAC As String = "FAC"
        Const REME As String = "REME"
        Const BAN As String = "BAN"
    End Structure
    ''' <summary>
    ''' FactuSOLAgujas and GestorSOLAgujas declare identical key names, so only the section name
    ''' separates the two sets. Each of the eight document types has five keys: Puerto,
    ''' LineasCabecera, LineasPie, ImprimirPreimpreso and ImprimirEquivMoneda. FacturasEmi adds
    ''' Idioma, giving 8 × 5 + 1 = 41 keys.
    ''' </summary>
    Structure FactuSOLAgujas
        Const NombreSeccion As String = "FactuSOLAgujas"
        ''' <summary>
        ''' Each name is document type &amp; suffix, so "Recibos" &amp; "LineasPie" gives
        ''' RecibosLineasPie. The type prefixes are Presupuestos, Pedidos, Albaranes, FacturasEmi,
        ''' Recibos, PedidosPro, Entradas and FacturasRec. Pedidos is a prefix of PedidosPro, so a
        ''' test such as StartsWith("Pedidos") matches keys of both types; compare whole names
        ''' instead.
        ''' </summary>
        Const PresupuestosPuerto As String = "PresupuestosPuerto"
        Const PresupuestosLineasCabecera As String = "PresupuestosLineasCabecera"
        Const PresupuestosLineasPie As String = "PresupuestosLineasPie"
        Const PresupuestosImprimirPreimpreso As String = "PresupuestosImprimirPreimpreso"
        Const PresupuestosImprimirEquivMoneda As String = "PresupuestosImprimirEquivMoneda"
        Const PedidosPuerto As String = "PedidosPuerto"
        Const PedidosLineasCabecera As String = "PedidosLineasCabecera"
        Const PedidosLineasPie As String = "PedidosLineasPie"
        Const PedidosImprimirPreimpreso As String = "PedidosImprimirPreimpreso"
        Const PedidosImprimirEquivMoneda As String = "PedidosImprimirEquivMoneda"
        Const AlbaranesPuerto As String = "AlbaranesPuerto"
        Const AlbaranesLineasCabecera As String = "AlbaranesLineasCabecera"
        Const AlbaranesLineasPie As String = "AlbaranesLineasPie"
        Const AlbaranesImprimirPreimpreso As String = "AlbaranesImprimirPreimpreso"
        Const AlbaranesImprimirEquivMoneda As String = "AlbaranesImprimirEquivMoneda"
        Const FacturasEmiPuerto As String = "FacturasEmiPuerto"
        Const FacturasEmiLineasCabecera As String = "FacturasEmiLineasCabecera"
        Const FacturasEmiLineasPie As String = "FacturasEmiLineasPie"
        Const FacturasEmiImprimirPreimpreso As String = "FacturasEmiImprimirPreimpreso"
        Const FacturasEmiImprimirEquivMoneda As String = "FacturasEmiImprimirEquivMoneda"
        ''' <summary>
        ''' FacturasEmi is the only document type with an Idioma key. Code that loops over the
        ''' document types and builds names from the five shared suffixes will not reach this key.
        ''' </summary>
        Const FacturasEmiIdioma As String = "FacturasEmiIdioma"
        Const RecibosPuerto As String = "RecibosPuerto"
        Const RecibosLineasCabecera As String = "RecibosLineasCabecera"
        Const RecibosLineasPie As String = "RecibosLineasPie"
        Const RecibosImprimirPreimpreso As String = "RecibosImprimirPreimpreso"
        Const RecibosImprimirEquivMoneda As String = "RecibosImprimirEquivMoneda"
        Const PedidosProPuerto As String = "PedidosProPuerto"
        Const PedidosProLineasCabecera As String = "PedidosProLineasCabecera"
        Const PedidosProLineasPie As String = "PedidosProLineasPie"
        Const PedidosProImprimirPreimpreso As String = "PedidosProImprimirPreimpreso"
        Const PedidosProImprimirEquivMoneda As String = "PedidosProImprimirEquivMoneda"
        Const EntradasPuerto As String = "EntradasPuerto"
        Const EntradasLineasCabecera As String = "EntradasLineasCabecera"
        Const EntradasLineasPie As String = "EntradasLineasPie"
        Const EntradasImprimirPreimpreso As String = "EntradasImprimirPreimpreso"
        Const EntradasImprimirEquivMoneda As String = "EntradasImprimirEquivMoneda"
        Const FacturasRecPuerto As String = "FacturasRecPuerto"
        Const FacturasRecLineasCabecera As String = "FacturasRecLineasCabecera"
        Const FacturasRecLineasPie As String = "FacturasRecLineasPie"
        Const FacturasRecImprimirPreimpreso As String = "FacturasRecImprimirPreimpreso"
        Const FacturasRecImprimirEquivMoneda As String = "FacturasRecImprimirEquivMoneda"

    End Structure


    ''' <summary>
    ''' Three independent flags under one section, one for each state.
    ''' </summary>
    Structure FactuSOLCRM
        Const NombreSeccion As String = "FactuSOLCRM"
        Const VerPendientes As String = "VerPendientes"
        Const VerEnCurso As String = "VerEnCurso"
        Const VerFinalizadas As String = "VerFinalizadas"
    End Structure

    Structure FactuSOLImportarExcelCalc
        Const NombreSeccion As String = "FactuSOLImportarExcelCalc"
        ''' <summary>
        ''' Forty codes plus the three fixed keys, 43 in all. Six codes contain a digit: CIN0, FCI0,
        ''' CE1, CE2, CIN1 and FCI1. Code that assumes three letters per code does not fit this
        ''' section.
        ''' </summary>
        Const Carpeta As String = "Carpeta"
        Const FilaInicial As String = "FilaInicial"
        Const Chequeo As String = "Chequeo"
        Const PPR As String = "PPR"
        Const ENT As String = "ENT"
        Const FRE As String = "FRE"
        Const PRO As String = "PRO"
        Const REP As String = "REP"
        Const PRE As String = "PRE"
        Const PCL As String = "PCL"
        Const ALB As String = "ALB"
        Const FAC As String = "FAC"
        Const CLI As String = "CLI"
        Const ACT As String = "ACT"
        Const AGE As String = "AGE"
        Const FPA As String = "FPA"
        Const SEC As String = "SEC"
        Const FAM As String = "FAM"
        Const ART As String = "ART"
        Const ALM As String = "ALM"
        Const STO As String = "STO"
        ''' <summary>
        ''' CIN0 and FCI0 have counterparts CIN1 and FCI1 further down. Within each pair the names
        ''' differ only in the trailing digit.
        ''' </summary>
        Const CIN0 As String = "CIN0"
        Const FCI0 As String = "FCI0"
        Const COM As String = "COM"
        Const TRA As String = "TRA"
        Const FAB As String = "FAB"
        Const TAR As String = "TAR"
        Const DES As String = "DES"
        Const UME As String = "UME"
        Const PPP As String = "PPP"
        Const REC As String = "REC"
        Const CAL As String = "CAL"
        Const CFA As String = "CFA"
        Const CRE As String = "CRE"
        Const PFA As String = "PFA"
        ''' <summary>
        ''' CE1 and CE2 are numbered from 1, while the CIN and FCI pairs start at 0, so no single
        ''' rule maps an index to these codes.
        ''' </summary>
        Const CE1 As String = "CE1"
        Const CE2 As String = "CE2"
        Const ARC As String = "ARC"
        Const STC As String = "STC"
        Const CIN1 As String = "CIN1"
        Const FCI1 As String = "FCI1"
        Const LTC As String = "LTC"
        Const EAC As String = "EAC"
    End Structure

    ''' <summary>
    ''' A single key, Origen, under its own section. No other structure in this class uses that word
    ''' as a key.
    ''' </summary>
    Structure FactuSOLProcesoImportarTarifas
        Const NombreSeccion As String = "FactuSOLProcesoImportarTarifas"
        Const Origen As String = "Origen"
    End Structure

    Structure FactuSOLProgramas
        ''' <summary>
        ''' Ejecutable, Icono and Descripcion are each declared once, with no index, unlike the
        ''' numbered keys of PartesReparacion or Ralrobex. Descripcion is also a key in Detalle222,
        ''' ContaSOLColumnasInmovilizado and Ubicacion.
        ''' </summary>
        Const NombreSeccion As String = "FactuSOLProgramas"
        Const Ejecutable As String = "Ejecutable"
        Const Icono As String = "Icono"
        Const Descripcion As String = "Descripcion"
    End Structure

    Structure FactuSOLSMS
        ''' <summary>
        ''' Five keys. Usuario is a key name here and also a whole section with its own last-user
        ''' keys, and the two are separate in storage.
        ''' </summary>
        Const NombreSeccion As String = "FactuSOLSMS"
        Const Usuario As String = "Usuario"
        Const Contraseña As String = "Contraseña"
        Const Licencia As String = "Licencia"
        Const Remitente As String = "Remitente"
        Const AlmacenarMensajes As String = "AlmacenarMensajes"
    End Structure

    Structure FacturasMantenerFiltros
        ''' <summary>
        ''' Three keys with feminine endings, Cobradas and Anuladas. PendientesCobro also appears in
        ''' AlbaranesMantenerFiltros, where it sits with Cobrados, so the second key of each pair is
        ''' not shared.
        ''' </summary>
        Const NombreSeccion As String = "FacturasMantenerFiltros"
        Const PendientesCobro As String = "PendientesCobro"
        Const Cobradas As String = "Cobradas"
        Const Anuladas As String = "Anuladas"
    End Structure

    Structure FacturasRecibidasMantenerFiltros
        ''' <summary>
        ''' Two keys, Pendientes and Pagadas. PedProveedorMantenerFiltros also has a Pendientes key,
        ''' kept apart from this one only by its section string.
        ''' </summary>
        Const NombreSeccion As String = "FacturasRecibidasMantenerFiltros"
        Const Pendientes As String = "Pendientes"
        Const Pagadas As String = "Pagadas"
    End Structure

    Structure FichaDocumentos
        Const NombreSeccion As String = "FichaDocumentos"
        Const VentanaInformacionVisible As String = "VentanaInformacionVisible"
        Const BotonesVerDetalleYVerTotales As String = "BotonesVerDetalleYVerTotales"
        Const MotrarTotalesAlEntrar As String = "MotrarTotalesAlEntra"
    End Structure


    ''' <summary>
    ''' Same 41 key names as FactuSOLAgujas, stored under their own section.
    ''' </summary>
    Structure GestorSOLAgujas
        Const NombreSeccion As String = "GestorSOLAgujas"
        Const PresupuestosPuerto As String = "PresupuestosPuerto"
        Const PresupuestosLineasCabecera As String = "PresupuestosLineasCabecera"
        Const PresupuestosLineasPie As String = "PresupuestosLineasPie"
        Const PresupuestosImprimirPreimpreso As String = "PresupuestosImprimirPreimpreso"
        Const PresupuestosImprimirEquivMoneda As String = "PresupuestosImprimirEquivMoneda"
        Const PedidosPuerto As String = "PedidosPuerto"
        Const PedidosLineasCabecera As String = "PedidosLineasCabecera"
        Const PedidosLineasPie As String = "PedidosLineasPie"
        Const PedidosImprimirPreimpreso As String = "PedidosImprimirPreimpreso"
        Const PedidosImprimirEquivMoneda As String = "PedidosImprimirEquivMoneda"
        Const AlbaranesPuerto As String = "AlbaranesPuerto"
        Const AlbaranesLineasCabecera As String = "AlbaranesLineasCabecera"
        Const AlbaranesLineasPie As String = "AlbaranesLineasPie"
        Const AlbaranesImprimirPreimpreso As String = "AlbaranesImprimirPreimpreso"
        Const AlbaranesImprimirEquivMoneda As String = "AlbaranesImprimirEquivMoneda"
        Const FacturasEmiPuerto As String = "FacturasEmiPuerto"
        Const FacturasEmiLineasCabecera As String = "FacturasEmiLineasCabecera"
        Const FacturasEmiLineasPie As String = "FacturasEmiLineasPie"
        Const FacturasEmiImprimirPreimpreso As String = "FacturasEmiImprimirPreimpreso"
        Const FacturasEmiImprimirEquivMoneda As String = "FacturasEmiImprimirEquivMoneda"
        Const FacturasEmiIdioma As String = "FacturasEmiIdioma"
        Const RecibosPuerto As String = "RecibosPuerto"
        Const RecibosLineasCabecera As String = "RecibosLineasCabecera"
        Const RecibosLineasPie As String = "RecibosLineasPie"
        Const RecibosImprimirPreimpreso As String = "RecibosImprimirPreimpreso"
        Const RecibosImprimirEquivMoneda As String = "RecibosImprimirEquivMoneda"
        Const PedidosProPuerto As String = "PedidosProPuerto"
        Const PedidosProLineasCabecera As String = "PedidosProLineasCabecera"
        Const PedidosProLineasPie As String = "PedidosProLineasPie"
        Const PedidosProImprimirPreimpreso As String = "PedidosProImprimirPreimpreso"
        Const PedidosProImprimirEquivMoneda As String = "PedidosProImprimirEquivMoneda"
        Const EntradasPuerto As String = "EntradasPuerto"
        Const EntradasLineasCabecera As String = "EntradasLineasCabecera"
        Const EntradasLineasPie As String = "EntradasLineasPie"
        Const EntradasImprimirPreimpreso As String = "EntradasImprimirPreimpreso"
        Const EntradasImprimirEquivMoneda As String = "EntradasImprimirEquivMoneda"
        Const FacturasRecPuerto As String = "FacturasRecPuerto"
        Const FacturasRecLineasCabecera As String = "FacturasRecLineasCabecera"
        Const FacturasRecLineasPie As String = "FacturasRecLineasPie"
        Const FacturasRecImprimirPreimpreso As String = "FacturasRecImprimirPreimpreso"
        Const FacturasRecImprimirEquivMoneda As String = "FacturasRecImprimirEquivMoneda"
    End Structure


     Structure GestorSOLImportarExcelCalc
        ''' <summary>
        ''' Seventeen codes plus the three fixed keys, 20 in all. Among the five ImportarExcelCalc
        ''' sections, DIR and SER occur only here. Every other code in this section also appears in
        ''' FactuSOLImportarExcelCalc.
        ''' </summary>
        Const NombreSeccion As String = "GestorSOLImportarExcelCalc"
        Const Carpeta As String = "Carpeta"
        Const FilaInicial As String = "FilaInicial"
        Const Chequeo As String = "Chequeo"

        Const PRE As String = "PRE"
        Const PCL As String = "PCL"
        Const FAC As String = "FAC"
        Const CLI As String = "CLI"
        Const DIR As String = "DIR"
        Const ACT As String = "ACT"
        Const AGE As String = "AGE"
        Const FPA As String = "FPA"
        Const FRE As String = "FRE"
        Const PRO As String = "PRO"
        Const FAM As String = "FAM"
        Const ART As String = "ART"
        Const PPP As String = "PPP"
        Const SER As String = "SER"
        Const REC As String = "REC"
        Const CFA As String = "CFA"
        Const PFA As String = "PFA"

     End Structure

     ''' <summary>
     ''' XML names are case-sensitive, so the stored key is the upper-case COLUMNA_ORDENACION and
     ''' not the identifier's mixed-case spelling.
     ''' </summary>
     Structure GridFicherosMDI
        Const NombreSeccion As String = "GridFicherosMDI"
        Const Columna_Ordenacion As String = "COLUMNA_ORDENACION"
    End Structure


    Structure ImpresionDocumentos
        ''' <summary>
        ''' MostrarAlImprimirCodigo1kB ends with the unaccented Codigo1kB, the same spelling as the
        ''' Código1kB section string. Here it is only a key name, and it reads nothing from that
        ''' section.
        ''' </summary>
        Const NombreSeccion As String = "ImpresionDocumentos"
        Const MostrarAlImprimirCodigo1kB As String = "MostrarAlImprimirCodigo1kB"

    End Structure

    ''' <summary>
    ''' Here the identifiers differ from the stored strings: Codigo is saved as CODIMP and
    ''' Descripcion as DESIMP. Look up the string value, not the identifier, when checking a file by
    ''' hand.
    ''' </summary>
    Structure Impresora
        Const NombreSeccion As String = "Impresora"
        Const Codigo As String = "CODIMP"
        Const u As String = "IMPIMP"
        Const Descripcion As String = "DESIMP"
        ''' <summary>
        ''' The font settings come in five groups of five: PU, C, RC, PN and PC. Each group's stored
        ''' keys share a three-letter stem and end in IMP. The letter D, T, N, C or S before IMP
        ''' selects Letra, Tamaño, Negrita, Cursiva or Subrayada. For example, the CEM stem gives
        ''' CEMDIMP through CEMSIMP. Together with the three keys above that is 25 + 3 = 28 keys.
        ''' </summary>
        Const cPULetra As String = "PUSDIMP"
        Const cPUTamaño As String = "PUSTIMP"
        Const cPUNegrita As String = "PUSNIMP"
        Const cPUCursiva As String = "PUSCIMP"
        Const cPUSubrayada As String = "PUSSIMP"
        ''' <summary>
        ''' The group name in each identifier does not match the stored stem: PU uses PUS, C uses
        ''' CEM, RC uses CRE, PN uses DPN and PC uses DPC. The Tamaño identifiers also carry ñ,
        ''' while every stored key in this structure is plain upper-case letters.
        ''' </summary>
        Const cCLetra As String = "CEMDIMP"
        Const cCTamaño As String = "CEMTIMP"
        Const cCNegrita As String = "CEMNIMP"
        Const cCCursiva As String = "CEMCIMP"
        Const cCSubrayada As String = "CEMSIMP"
        Const cRCLetra As String = "CREDIMP"
        Const cRCTamaño As String = "CRETIMP"
        Const cRCNegrita As String = "CRENIMP"
        Const cRCCursiva As String = "CRECIMP"
        Const cRCSubrayada As String = "CRESIMP"
        Const cPNLetra As String = "DPNDIMP"
        Const cPNTamaño As String = "DPNTIMP"
        Const cPNNegrita As String = "DPNNIMP"
        Const cPNCursiva As String = "DPNCIMP"
        Const cPNSubrayada As String = "DPNSIMP"
        Const cPCLetra As String = "DPCDIMP"
        Const cPCTamaño As String = "DPCTIMP"
        Const cPCNegrita As String = "DPCNIMP"
        Const cPCCursiva As String = "DPCCIMP"
        Const cPCSubrayada As String = "DPCSIMP"
    End Structure

    ''' <summary>
    ''' The leading underscore is part of the section name and has to be kept when this section is
    ''' read or written.
    ''' </summary>
    Structure ImpresoraSeleccionada
        Const NombreSeccion As String = "_ImpresoraSeleccionada"
        ''' <summary>
        ''' Codigo here is stored as plain Codigo, while Impresora.Codigo is stored as CODIMP. The
        ''' identifiers are the same but the strings are not, so each must be used with its own
        ''' section.
        ''' </summary>
        Const Codigo As String = "Codigo"
    End Structure

    Structure InformesModoImpresionColor
        ''' <summary>
        ''' A single key, ModoImpresionColor, whose name is the section name without the Informes
        ''' prefix. Section and key are two distinct strings.
        ''' </summary>
        Const NombreSeccion As String = "InformesModoImpresionColor"
        Const ModoImpresionColor As String = "ModoImpresionColor"
    End Structure

    Structure IntroduccionDeAsientos
        ''' <summary>
        ''' A single key, PanelDeConsultas, stored under its own section.
        ''' </summary>
        Const NombreSeccion As String = "IntroduccionDeAsientos"
        Const PanelDeConsultas As String = "PanelDeConsultas"
    End Structure

    ''' <summary>
    ''' The seven ComunicacionNPreventa and NPFTPPropio keys here have the same names as in PDACom.
    ''' Each section keeps its own values, so a setting saved in one is not seen when reading the
    ''' other.
    ''' </summary>
    Structure Inventario
        Const NombreSeccion As String = "Inventario"
        ''' <summary>
        ''' Aplicacion and Almacen come first, and Almacen also appears in EDI and Ralrobex. The
        ''' three PDA keys after them exist only in this section. PDACom keeps its own device paths
        ''' under MS-prefixed names.
        ''' </summary>
        Const Aplicacion As String = "Aplicacion"
        Const Almacen As String = "Almacen"
        Const PDAUtilizarActiveSync As String = "PDAUtilizarActiveSync"
        Const PDARutaExportacion As String = "PDARutaExportacion"
        Const PDARutaInventario As String = "PDARutaInventario"
        Const ComunicacionNPreventa As String = "ComunicacionNPreventa"
        ''' <summary>
        ''' The six NPFTPPropio keys hold server, port, protocol, user, password and folder as
        ''' separate values, and this class does not combine them into one address.
        ''' </summary>
        Const NPFTPPropioServidor As String = "NPFTPPropioServidor"
        Const NPFTPPropioPuerto As String = "NPFTPPropioPuerto"
        Const NPFTPPropioProtocolo As String = "NPFTPPropioProtocolo"
        Const NPFTPPropioUsuario As String = "NPFTPPropioUsuario"
        Const NPFTPPropioContraseña As String = "NPFTPPropioContraseña"
        Const NPFTPPropioCarpeta As String = "NPFTPPropioCarpeta"
    End Structure


    Structure Lapiz
        ''' <summary>
        ''' Lapiz is both this section's name and a key in ContaSOLPlugins. Ubicacion is a key here
        ''' and also a separate section, and Carpeta recurs in many sections, so each read needs
        ''' this NombreSeccion.
        ''' </summary>
        Const NombreSeccion As String = "Lapiz"
        Const AccesoDirectoLapiz As String = "AccesoDirectoLapiz"
        Const Ubicacion As String = "Ubicacion"
        Const Carpeta As String = "Carpeta"
        Const AccesoDirectoNavegadoc As String = "AccesoDirectoNavegadoc"
        Const AccesoDirectoEcoscan As String = "AccesoDirectoEcoscan"
    End Structure

    ''' <summary>
    ''' Apart from the eight GEN keys, this section holds nine blocks of 17 keys. Each key name is a
    ''' three-letter prefix followed by a shared suffix, for example "ALB" &amp; "SolicitarPrecio"
    ''' gives ALBSolicitarPrecio. The prefixes are PRE, PCL, ALB, FAC, ABO, PPR, ENT, FRE and DEV.
    ''' That is 9 × 17 = 153 block keys plus 8 GEN keys, 161 in all.
    ''' </summary>
    Structure LineaDetalle
        Const NombreSeccion As String = "LineaDetalle"




        ''' <summary>
        ''' The GEN keys form a Salida group of four, an Entrada group of three, and
        ''' GENActivarUsoDimensionesAux. Only the Salida group has an OfrecerNumerosSerie key, so
        ''' the two groups are not parallel in the way the nine blocks below are.
        ''' </summary>
        Const GENSalidaMostrarDtosEnLineaDetalle As String = "GENSalidaMostrarDtosEnLineaDetalle"
        Const GENSalidasAlCambiarTotalLinea As String = "GENSalidasAlCambiarTotalLinea "
        Const GENSalidaOfrecerNumerosSerie As String = "GENSalidaOfrecerNumerosSerie"
        Const GENSalidaCantidadDefecto As String = "GENSalidaCantidadDefecto"

        Const GENEntradaMostrarDtosEnLineaDetalle As String = "GENEntradaMostrarDtosEnLineaDetalle"
        Const GENEntradaAlCambiarTotalLinea As String = "GENEntradaAlCambiarTotalLinea"
        Const GENEntradaCantidadDefecto As String = "GENEntradaCantidadDefecto"
        Const GENActivarUsoDimensionesAux As String = "GENActivarUsoDimensionesAux"


        ''' <summary>
        ''' Each block has sixteen Solicitar keys and one UnidadesDefecto key, in the same order.
        ''' Any block added here should keep all 17 suffixes so the blocks stay parallel.
        ''' </summary>
        Const PRESolicitarCodigoArticulo As String = "PRESolicitarCodigoArticulo"
        Const PRESolicitarDescripcion As String = "PRESolicitarDescripcion"
        Const PRESolicitarCantidad As String = "PRESolicitarCantidad"
        Const PRESolicitarPrecio As String = "PRESolicitarPrecio"
        Const PRESolicitarDescuento1 As String = "PRESolicitarDescuento1"
        Const PRESolicitarDescuento2 As String = "PRESolicitarDescuento2"
        Const PRESolicitarDescuento3 As String = "PRESolicitarDescuento3"
        Const PRESolicitarTotal As String = "PRESolicitarTotal"
        Const PRESolicitarComisionAgente As String = "PRESolicitarComisionAgente"
        Const PRESolicitarIva As String = "PRESolicitarIva"
        Const PRESolicitarBultos As String = "PRESolicitarBultos"
        Const PRESolicitarAcumulado As String = "PRESolicitarAcumulado"
        Const PRESolicitarTrazaSerie As String = "PRESolicitarTrazaSerie"
        Const PRESolicitarTrazaCantidad As String = "PRESolicitarTrazaCantidad"
        Const PRESolicitarTrazaFechaFabricacion As String = "PRESolicitarTrazaFechaFabricacion"
        Const PRESolicitarTrazaFechaConsumo As String = "PRESolicitarTrazaFechaConsumo"
        ''' <summary>
        ''' UnidadesDefecto is the only block suffix without Solicitar. It is a different string
        ''' from GENSalidaCantidadDefecto, GENEntradaCantidadDefecto and CantidadDefecto in
        ''' Detalle222.
        ''' </summary>
        Const PREUnidadesDefecto As String = "PREUnidadesDefecto"

        Const PCLSolicitarCodigoArticulo As String = "PCLSolicitarCodigoArticulo"
        Const PCLSolicitarDescripcion As String = "PCLSolicitarDescripcion"
        Const PCLSolicitarCantidad As String = "PCLSolicitarCantidad"
        Const PCLSolicitarPrecio As String = "PCLSolicitarPrecio"
        Const PCLSolicitarDescuento1 As String = "PCLSolicitarDescuento1"
        Const PCLSolicitarDescuento2 As String = "PCLSolicitarDescuento2"
        Const PCLSolicitarDescuento3 As String = "PCLSolicitarDescuento3"
        Const PCLSolicitarTotal As String = "PCLSolicitarTotal"
        Const PCLSolicitarComisionAgente As String = "PCLSolicitarComisionAgente"
        Const PCLSolicitarIva As String = "PCLSolicitarIva"
        Const PCLSolicitarBultos As String = "PCLSolicitarBultos"
        Const PCLSolicitarAcumulado As String = "PCLSolicitarAcumulado"
        Const PCLSolicitarTrazaSerie As String = "PCLSolicitarTrazaSerie"
        Const PCLSolicitarTrazaCantidad As String = "PCLSolicitarTrazaCantidad"
        Const PCLSolicitarTrazaFechaFabricacion As String = "PCLSolicitarTrazaFechaFabricacion"
        Const PCLSolicitarTrazaFechaConsumo As String = "PCLSolicitarTrazaFechaConsumo"
        Const PCLUnidadesDefecto As String = "PCLUnidadesDefecto"

        ''' <summary>
        ''' For example, "ALB" &amp; "SolicitarTrazaCantidad" gives ALBSolicitarTrazaCantidad,
        ''' declared below. The same suffix with FAC gives FACSolicitarTrazaCantidad in the next
        ''' block.
        ''' </summary>
        Const ALBSolicitarCodigoArticulo As String = "ALBSolicitarCodigoArticulo"
        Const ALBSolicitarDescripcion As String = "ALBSolicitarDescripcion"
        Const ALBSolicitarCantidad As String = "ALBSolicitarCantidad"
        Const ALBSolicitarPrecio As String = "ALBSolicitarPrecio"
        Const ALBSolicitarDescuento1 As String = "ALBSolicitarDescuento1"
        Const ALBSolicitarDescuento2 As String = "ALBSolicitarDescuento2"
        Const ALBSolicitarDescuento3 As String = "ALBSolicitarDescuento3"
        Const ALBSolicitarTotal As String = "ALBSolicitarTotal"
        Const ALBSolicitarComisionAgente As String = "ALBSolicitarComisionAgente"
        Const ALBSolicitarIva As String = "ALBSolicitarIva"
        Const ALBSolicitarBultos As String = "ALBSolicitarBultos"
        Const ALBSolicitarAcumulado As String = "ALBSolicitarAcumulado"
        Const ALBSolicitarTrazaSerie As String = "ALBSolicitarTrazaSerie"
        Const ALBSolicitarTrazaCantidad As String = "ALBSolicitarTrazaCantidad"
        Const ALBSolicitarTrazaFechaFabricacion As String = "ALBSolicitarTrazaFechaFabricacion"
        Const ALBSolicitarTrazaFechaConsumo As String = "ALBSolicitarTrazaFechaConsumo"
        Const ALBUnidadesDefecto As String = "ALBUnidadesDefecto"

        Const FACSolicitarCodigoArticulo As String = "FACSolicitarCodigoArticulo"
        Const FACSolicitarDescripcion As String = "FACSolicitarDescripcion"
        Const FACSolicitarCantidad As String = "FACSolicitarCantidad"
        Const FACSolicitarPrecio As String = "FACSolicitarPrecio"
        Const FACSolicitarDescuento1 As String = "FACSolicitarDescuento1"
        Const FACSolicitarDescuento2 As String = "FACSolicitarDescuento2"
        Const FACSolicitarDescuento3 As String = "FACSolicitarDescuento3"
        Const FACSolicitarTotal As String = "FACSolicitarTotal"
        Const FACSolicitarComisionAgente As String = "FACSolicitarComisionAgente"
        Const FACSolicitarIva As String = "FACSolicitarIva"
        Const FACSolicitarBultos As String = "FACSolicitarBultos"
        Const FACSolicitarAcumulado As String = "FACSolicitarAcumulado"
        Const FACSolicitarTrazaSerie As String = "FACSolicitarTrazaSerie"
        Const FACSolicitarTrazaCantidad As String = "FACSolicitarTrazaCantidad"
        Const FACSolicitarTrazaFechaFabricacion As String = "FACSolicitarTrazaFechaFabricacion"
        Const FACSolicitarTrazaFechaConsumo As String = "FACSolicitarTrazaFechaConsumo"
        Const FACUnidadesDefecto As String = "FACUnidadesDefecto"

        Const ABOSolicitarCodigoArticulo As String = "ABOSolicitarCodigoArticulo"
        Const ABOSolicitarDescripcion As String = "ABOSolicitarDescripcion"
        Const ABOSolicitarCantidad As String = "ABOSolicitarCantidad"
        Const ABOSolicitarPrecio As String = "ABOSolicitarPrecio"
        Const ABOSolicitarDescuento1 As String = "ABOSolicitarDescuento1"
        Const ABOSolicitarDescuento2 As String = "ABOSolicitarDescuento2"
        Const ABOSolicitarDescuento3 As String = "ABOSolicitarDescuento3"
        Const ABOSolicitarTotal As String = "ABOSolicitarTotal"
        Const ABOSolicitarComisionAgente As String = "ABOSolicitarComisionAgente"
        Const ABOSolicitarIva As String = "ABOSolicitarIva"
        Const ABOSolicitarBultos As String = "ABOSolicitarBultos"
        Const ABOSolicitarAcumulado As String = "ABOSolicitarAcumulado"
        Const ABOSolicitarTrazaSerie As String = "ABOSolicitarTrazaSerie"
        Const ABOSolicitarTrazaCantidad As String = "ABOSolicitarTrazaCantidad"
        Const ABOSolicitarTrazaFechaFabricacion As String = "ABOSolicitarTrazaFechaFabricacion"
        Const ABOSolicitarTrazaFechaConsumo As String = "ABOSolicitarTrazaFechaConsumo"
        Const ABOUnidadesDefecto As String = "ABOUnidadesDefecto"

        ''' <summary>
        ''' PRE, PCL, ALB, FAC, PPR, ENT and FRE also occur as codes in FactuSOLImportarExcelCalc;
        ''' ABO and DEV do not. The match is only in spelling, and the two sections store unrelated
        ''' keys.
        ''' </summary>
        Const PPRSolicitarCodigoArticulo As String = "PPRSolicitarCodigoArticulo"
        Const PPRSolicitarDescripcion As String = "PPRSolicitarDescripcion"
        Const PPRSolicitarCantidad As String = "PPRSolicitarCantidad"
        Const PPRSolicitarPrecio As String = "PPRSolicitarPrecio"
        Const PPRSolicitarDescuento1 As String = "PPRSolicitarDescuento1"
        Const PPRSolicitarDescuento2 As String = "PPRSolicitarDescuento2"
        Const PPRSolicitarDescuento3 As String = "PPRSolicitarDescuento3"

        Const PPRSolicitarTotal As String = "PPRSolicitarTotal"
        Const PPRSolicitarComisionAgente As String = "PPRSolicitarComisionAgente"
        Const PPRSolicitarIva As String = "PPRSolicitarIva"
        Const PPRSolicitarBultos As String = "PPRSolicitarBultos"
        Const PPRSolicitarAcumulado As String = "PPRSolicitarAcumulado"
        Const PPRSolicitarTrazaSerie As String = "PPRSolicitarTrazaSerie"
        Const PPRSolicitarTrazaCantidad As String = "PPRSolicitarTrazaCantidad"
        Const PPRSolicitarTrazaFechaFabricacion As String = "PPRSolicitarTrazaFechaFabricacion"
        Const PPRSolicitarTrazaFechaConsumo As String = "PPRSolicitarTrazaFechaConsumo"
        Const PPRUnidadesDefecto As String = "PPRUnidadesDefecto"

        Const ENTSolicitarCodigoArticulo As String = "ENTSolicitarCodigoArticulo"
        Const ENTSolicitarDescripcion As String = "ENTSolicitarDescripcion"
        Const ENTSolicitarCantidad As String = "ENTSolicitarCantidad"
        Const ENTSolicitarPrecio As String = "ENTSolicitarPrecio"
        Const ENTSolicitarDescuento1 As String = "ENTSolicitarDescuento1"
        Const ENTSolicitarDescuento2 As String = "ENTSolicitarDescuento2"
        Const ENTSolicitarDescuento3 As String = "ENTSolicitarDescuento3"
        Const ENTSolicitarTotal As String = "ENTSolicitarTotal"
        Const ENTSolicitarComisionAgente As String = "ENTSolicitarComisionAgente"
        Const ENTSolicitarIva As String = "ENTSolicitarIva"
        Const ENTSolicitarBultos As String = "ENTSolicitarBultos"
        Const ENTSolicitarAcumulado As String = "ENTSolicitarAcumulado"
        Const ENTSolicitarTrazaSerie As String = "ENTSolicitarTrazaSerie"
        Const ENTSolicitarTrazaCantidad As String = "ENTSolicitarTrazaCantidad"
        Const ENTSolicitarTrazaFechaFabricacion As String = "ENTSolicitarTrazaFechaFabricacion"
        Const ENTSolicitarTrazaFechaConsumo As String = "ENTSolicitarTrazaFechaConsumo"
        Const ENTUnidadesDefecto As String = "ENTUnidadesDefecto"

        Const FRESolicitarCodigoArticulo As String = "FRESolicitarCodigoArticulo"
        Const FRESolicitarDescripcion As String = "FRESolicitarDescripcion"
        Const FRESolicitarCantidad As String = "FRESolicitarCantidad"
        Const FRESolicitarPrecio As String = "FRESolicitarPrecio"
        Const FRESolicitarDescuento1 As String = "FRESolicitarDescuento1"
        Const FRESolicitarDescuento2 As String = "FRESolicitarDescuento2"
        Const FRESolicitarDescuento3 As String = "FRESolicitarDescuento3"
        Const FRESolicitarTotal As String = "FRESolicitarTotal"
        Const FRESolicitarComisionAgente As String = "FRESolicitarComisionAgente"
        Const FRESolicitarIva As String = "FRESolicitarIva"
        Const FRESolicitarBultos As String = "FRESolicitarBultos"
        Const FRESolicitarAcumulado As String = "FRESolicitarAcumulado"
        Const FRESolicitarTrazaSerie As String = "FRESolicitarTrazaSerie"
        Const FRESolicitarTrazaCantidad As String = "FRESolicitarTrazaCantidad"
        Const FRESolicitarTrazaFechaFabricacion As String = "FRESolicitarTrazaFechaFabricacion"
        Const FRESolicitarTrazaFechaConsumo As String = "FRESolicitarTrazaFechaConsumo"
        Const FREUnidadesDefecto As String = "FREUnidadesDefecto"

        ''' <summary>
        ''' DEV is the ninth and last block. A block added after it with all 17 suffixes would raise
        ''' the total to 10 × 17 + 8 = 178 keys.
        ''' </summary>
        Const DEVSolicitarCodigoArticulo As String = "DEVSolicitarCodigoArticulo"
        Const DEVSolicitarDescripcion As String = "DEVSolicitarDescripcion"
        Const DEVSolicitarCantidad As String = "DEVSolicitarCantidad"
        Const DEVSolicitarPrecio As String = "DEVSolicitarPrecio"
        Const DEVSolicitarDescuento1 As String = "DEVSolicitarDescuento1"
        Const DEVSolicitarDescuento2 As String = "DEVSolicitarDescuento2"
        Const DEVSolicitarDescuento3 As String = "DEVSolicitarDescuento3"
        Const DEVSolicitarTotal As String = "DEVSolicitarTotal"
        Const DEVSolicitarComisionAgente As String = "DEVSolicitarComisionAgente"
        Const DEVSolicitarIva As String = "DEVSolicitarIva"
        Const DEVSolicitarBultos As String = "DEVSolicitarBultos"
        Const DEVSolicitarAcumulado As String = "DEVSolicitarAcumulado"
        Const DEVSolicitarTrazaSerie As String = "DEVSolicitarTrazaSerie"
        Const DEVSolicitarTrazaCantidad As String = "DEVSolicitarTrazaCantidad"
        Const DEVSolicitarTrazaFechaFabricacion As String = "DEVSolicitarTrazaFechaFabricacion"
        Const DEVSolicitarTrazaFechaConsumo As String = "DEVSolicitarTrazaFechaConsumo"
        Const DEVUnidadesDefecto As String = "DEVUnidadesDefecto"
    End Structure


    Structure ListadoArticulosFichas
        ''' <summary>
        ''' Four upper-case three-letter keys: DBS, DBI, ANC and ALT. The upper case is part of the
        ''' stored names, so a lower-case spelling would be a different key.
        ''' </summary>
        Const NombreSeccion As String = "ListadoArticulosFichas"
        Const DBS As String = "DBS"
        Const DBI As String = "DBI"
        Const ANC As String = "ANC"
        Const ALT As String = "ALT"
    End Structure

    ''' <summary>
    ''' The Inicial and Final keys are saved independently. Nothing here keeps the first below the
    ''' second.
    ''' </summary>
    Structure ListadoGraficas
        Const NombreSeccion As String = "ListadoGraficas"
        Const GraficaVentasPorHoraInicial As String = "GraficaVentasPorHoraInicial"
        Const GraficaVentasPorHoraFinal As String = "GraficaVentasPorHoraFinal"
    End Structure

    Structure ListadoNominasResumenHoras
        Const NombreSeccion As String = "ListadoNominasResumenHoras"
        Const Formato As String = "Formato"
    End Structure

    Structure ListadoTrabajadores
        ''' <summary>
        ''' AltoFoto and AnchoFoto are two independent keys, and this class keeps no ratio between
        ''' them.
        ''' </summary>
        Const NombreSeccion As String = "ListadoTrabajadores"
        Const AltoFoto As String = "AltoFoto"
        Const AnchoFoto As String = "AnchoFoto"
    End Structure

    ''' <summary>
    ''' Serie1 through Serie9 start at 1, unlike the zero-based numbered keys elsewhere in this
    ''' file.
    ''' </summary>
    Structure Ralrobex
        Const NombreSeccion As String = "Ralrobex"
        Const Serie1 As String = "Serie1"
        Const Serie2 As String = "Serie2"
        Const Serie3 As String = "Serie3"
        Const Serie4 As String = "Serie4"
        Const Serie5 As String = "Serie5"
        Const Serie6 As String = "Serie6"
        Const Serie7 As String = "Serie7"
        Const Serie8 As String = "Serie8"
        Const Serie9 As String = "Serie9"
        Const Almacen As String = "Almacen"
        ''' <summary>
        ''' Impresora is a key here and also the name of the Impresora section. ImpresoraTpvSOL is a
        ''' second, separate key. Almacen also recurs in EDI and Inventario.
        ''' </summary>
        Const Impresora As String = "Impresora"
        Const ImpresoraTpvSOL As String = "ImpresoraTpvSOL"
    End Structure
    Structure MensajesDesactivados
        ''' <summary>
        ''' Ten independent keys. This section has no key that covers all the others, so each
        ''' message setting is saved and read on its own.
        ''' </summary>
        Const NombreSeccion As String = "MensajesDesactivados"
        Const MensajeFormulacionPNeto As String = "MensajeFormulacionPNeto"
        Const NoAvisoEmpresaDemostracion As String = "NoAvisoEmpresaDemostracion"
        Const AyudaSociedades As String = "AyudaSociedades"
        Const AyudaDepositoCuentas As String = "AyudaDepositoCuentas"
        Const FechaFueraEjercicio As String = "FechaFueraEjercicio"
        Const ValidacionDarPorServido As String = "ValidacionDarPorServido"
        Const AvisoModificarNomina As String = "AvisoModificarNomina"
        Const AvisoMarcarJornadasReales As String = "AvisoMarcarJornadasReales"
        Const PagasDias As String = "PagasDias"
        Const AvisoCertificadoRetenciones As String = "AvisoCertificadoRetenciones"
    End Structure

    ''' <summary>
    ''' NominaSOLAEAT is a separate section from AEAT. Its surname key is ApellidosRS, not
    ''' ApellidosRazonSocial, so values do not carry over between the two sections by key name.
    ''' </summary>
    Structure NominaSOLAEAT
        Const NombreSeccion As String = "NominaSOLAEAT"
        Const NIF As String = "NIF"
        Const ApellidosRS As String = "ApellidosRS"
        Const Nombre As String = "Nombre"
        Const PersonaContacto As String = "PersonaContacto"
        Const PersonaContactoTelefono As String = "PersonaContactoTelefono"
        Const NombreImpresora As String = "NombreImpresora"
        Const MaquinaVirtualJava As String = "MaquinaVirtualJava"
        ''' <summary>
        ''' MaquinaVirtualJava and PresentacionesTelematicas differ from AEAT's CarpetaJAVA and
        ''' CarpetaGrabacionPresentaciones, so these NominaSOL paths are never read from the AEAT
        ''' section by key name.
        ''' </summary>
        Const PresentacionesTelematicas As String = "PresentacionesTelematicas"
    End Structure

    ''' <summary>
    ''' NominaSOLAfi, NominaSOLCra, NominaSOLFan and NominaSOLFdi share the same two key names, and
    ''' only the section name tells them apart.
    ''' </summary>
    Structure NominaSOLAfi
        Const NombreSeccion As String = "NominaSOLAfi"
        Const AbrirUbicacion As String = "AbrirUbicacion"
        Const EjecutarWinSuite As String = "EjecutarWinSuite"
    End Structure

    Structure NominaSOLCertifica2
        ''' <summary>
        ''' The digit 2 is part of the stored section string here, unlike Cierre2222 and Detalle222,
        ''' whose digits never reach the file. All three keys share the Certificados prefix.
        ''' </summary>
        Const NombreSeccion As String = "NominaSOLCertifica2"
        Const CertificadosEnviados As String = "CertificadosEnviados"
        Const CertificadosRespuestas As String = "CertificadosRespuestas"
        Const CertificadosPDFCertificados As String = "CertificadosPDFCertificados"
    End Structure

    ''' <summary>
    ''' The section is stored as ComposicionNombreTrabajador, without the NominaSOL prefix.
    ''' </summary>
    Structure NominaSOLComposicionNombreTrabajador
        Const NombreSeccion As String = "ComposicionNombreTrabajador"
        Const Valor As String = "Valor"
    End Structure

    Structure NominaSOLContrata
        ''' <summary>
        ''' Three keys with a Contrata prefix, following the pattern of NominaSOLCertifica2: an
        ''' Enviados key, a Respuestas key and a PDF folder key.
        ''' </summary>
        Const NombreSeccion As String = "NominaSOLContrata"
        Const ContrataEnviados As String = "ContrataEnviados"
        Const ContrataRespuestas As String = "ContrataRespuestas"
        Const ContrataPDFContratos As String = "ContrataPDFContratos"
    End Structure

    Structure NominaSOLCra
        Const NombreSeccion As String = "NominaSOLCra"
        Const AbrirUbicacion As String = "AbrirUbicacion"
        Const EjecutarWinSuite As String = "EjecutarWinSuite"
    End Structure

    Structure NominaSOLFan
        Const NombreSeccion As String = "NominaSOLFan"
        Const AbrirUbicacion As String = "AbrirUbicacion"
        Const EjecutarWinSuite As String = "EjecutarWinSuite"
    End Structure

    Structure NominaSOLFdi
        Const NombreSeccion As String = "NominaSOLFdi"
        Const AbrirUbicacion As String = "AbrirUbicacion"
        Const EjecutarWinSuite As String = "EjecutarWinSuite"
    End Structure

    Structure NominaSOLImportarExcelCalc
        ''' <summary>
        ''' Fifteen codes plus the three fixed keys, 18 in all. Q34 contains digits. BAN also
        ''' appears in the ContaSOL and EstimaSOL sections, CON in the ContaSOL section, and TRA in
        ''' the FactuSOL section.
        ''' </summary>
        Const NombreSeccion As String = "NominaSOLImportarExcelCalc"
        Const Carpeta As String = "Carpeta"
        Const FilaInicial As String = "FilaInicial"
        Const Chequeo As String = "Chequeo"
        Const CEN As String = "CEN"
        Const BAN As String = "BAN"
        Const CCO As String = "CCO"
        Const TRA As String = "TRA"
        Const DAS As String = "DAS"
        Const AUS As String = "AUS"
        Const CON As String = "CON"
        Const CRT As String = "CRT"
        Const RTM As String = "RTM"
        Const NOM As String = "NOM"
        Const ACU As String = "ACU"
        Const Q34 As String = "Q34"
        Const PIT As String = "PIT"
        Const FIN As String = "FIN"
        Const CHE As String = "CHE"
    End Structure

    Structure NominaSOLListadoNominasAcumulados
        Const NombreSeccion As String = "NominaSOLListadoNominasAcumulados"
        Const Dietas As String = "Dietas"
    End Structure

    ''' <summary>
    ''' Cotizacion, Conceptos, Afiliacion and Inss each have a Carpeta key and a Contador key.
    ''' Respuestas has only a Carpeta key, so building names as prefix &amp; "Contador" fails for
    ''' it.
    ''' </summary>
    Structure NominaSOLRed
        Const NombreSeccion As String = "NominaSOLRed"
        Const RespuestasCarpeta As String = "RespuestasCarpeta"
        Const CotizacionCarpeta As String = "CotizacionCarpeta"
        Const CotizacionContador As String = "CotizacionContador"
        Const ConceptosCarpeta As String = "ConceptosCarpeta"
        Const ConceptosContador As String = "ConceptosContador"
        Const AfiliacionCarpeta As String = "AfiliacionCarpeta"
        Const AfiliacionContador As String = "AfiliacionContador"
        Const InssCarpeta As String = "InssCarpeta"
        Const InssContador As String = "InssContador"

        ''' <summary>
        ''' Six more keys follow the nine above, 15 in all. RedClaveAutorizacion and
        ''' RedFechaAutorizacion carry a Red prefix, so they are not the ClaveAutorizacion and
        ''' FechaAutorizacion keys of EmpresasCertificadoRED.
        ''' </summary>
        Const WinSuiteAccesoDirecto As String = "WinSuiteAccesoDirecto"
        Const WinSuiteVersion As String = "WinSuiteVersion"
        Const RedClaveAutorizacion As String = "RedClaveAutorizacion"
        Const RedFechaAutorizacion As String = "RedFechaAutorizacion"
        Const RedEntorno As String = "RedEntorno"

        ''' <summary>
        ''' SiltraAccesoDirecto is stored under NominaSOLRed, not under NominaSOLSiltra, which is a
        ''' separate section with its own keys.
        ''' </summary>
        Const SiltraAccesoDirecto As String = "SiltraAccesoDirecto"

    End Structure

    ''' <summary>
    ''' FactuSOLSMS and NominaSOLSMS share Usuario, Contraseña and Remitente but differ in the rest.
    ''' This section has NumSerie, AlmacenarTexto and AceptaTerminos, where the other has Licencia
    ''' and AlmacenarMensajes.
    ''' </summary>
    Structure NominaSOLSMS
        Const NombreSeccion As String = "NominaSOLSMS"
        Const Usuario As String = "Usuario"
        Const Contraseña As String = "Contraseña"
        ''' <summary>
        ''' NumSerie is abbreviated here, while the link sections use IncluirNumeroSerie with the
        ''' full word; the two are different strings.
        ''' </summary>
        Const NumSerie As String = "NumSerie"
        Const Remitente As String = "Remitente"
        Const AlmacenarTexto As String = "AlmacenarTexto"
        Const AceptaTerminos As String = "AceptaTerminos"
    End Structure


    ''' <summary>
    ''' Unlike the Afi, Cra, Fan and Fdi sections, this one uses EjecutarSiltra and adds a Contador
    ''' key.
    ''' </summary>
    Structure NominaSOLSiltra
        Const NombreSeccion As String = "NominaSOLSiltra"
        Const AbrirUbicacion As String = "AbrirUbicacion"
        Const EjecutarSiltra As String = "EjecutarSiltra"
        ''' <summary>
        ''' Contador here has no prefix, while NominaSOLRed uses CotizacionContador,
        ''' ConceptosContador, AfiliacionContador and InssContador, so this counter never shares a
        ''' stored name with those.
        ''' </summary>
        Const Contador As String = "Contador"
    End Structure

    Structure NominaSOLTa2
        ''' <summary>
        ''' The digit 2 is kept in both the section string and the key, Ta2Carpeta.
        ''' </summary>
        Const NombreSeccion As String = "NominaSOLTa2"
        Const Ta2Carpeta As String = "Ta2Carpeta"
    End Structure

    ''' <summary>
    ''' The section is stored as the plain ValoresPorDefecto, with neither the NominaSOL prefix nor
    ''' the model number.
    ''' </summary>
    Structure NominaSOLValoresPorDefectoModelo111
        Const NombreSeccion As String = "ValoresPorDefecto"
        Const NIF As String = "NIF"
        ''' <summary>
        ''' RazonSocial here, ApellidosRazonSocial in AEAT and ApellidosRS in NominaSOLAEAT are
        ''' three different key names. PersonaDeContacto here also differs from PersonaContacto.
        ''' None of these values is shared between sections by key.
        ''' </summary>
        Const RazonSocial As String = "RazonSocial"
        Const Nombre As String = "Nombre"
        Const PersonaDeContacto As String = "PersonaDeContacto"
        Const Telefono As String = "Telefono"
    End Structure

    ''' <summary>
    ''' Five keys under one section. UltimaFechaVisualizacion is stored alongside the flags, not
    ''' derived from them.
    ''' </summary>
    Structure NominaSOLVencimientosContrato
        Const NombreSeccion As String = "NominaSOLVencimientosContrato"
        Const VencimientosEmpresaActual As String = "VencimientosEmpresaActual"
        Const VencimientosTodasLasEmpresas As String = "VencimientosTodasLasEmpresas"
        Const UltimaFechaVisualizacion As String = "UltimaFechaVisualizacion"
        Const MostrarUnaVezAlDia As String = "MostrarUnaVezAlDia"
        Const ActivadoEnTodasLasEmpresas As String = "ActivadoEnTodasLasEmpresas"
    End Structure

    ''' <summary>
    ''' Search the file for the section string, not the structure name, because the two differ by
    ''' one letter.
    ''' </summary>
    Structure NomninaSOLVentanaCalculo
        Const NombreSeccion As String = "NominaSOLVentanaCalculo"
        Const Detalles As String = "Detalles"
    End Structure

    Structure Notificaciones
        ''' <summary>
        ''' Seven keys. In CumpleClientes2Dias the digit belongs to the name and is not an index
        ''' into a series. NoMostrarHoy is stored apart from MostrarVentana.
        ''' </summary>
        Const NombreSeccion As String = "Notificaciones"
        Const MostrarVentana As String = "MostrarVentana"
        Const CumpleClientes As String = "CumpleClientes"
        Const CumpleClientes2Dias As String = "CumpleClientes2Dias"
        Const CumplePersonal As String = "CumplePersonal"
        Const AgendaDiaria As String = "AgendaDiaria"
        Const TareasPdtes As String = "TareasPdtes"
        Const NoMostrarHoy As String = "NoMostrarHoy"
    End Structure

    Structure Obras
        Const NombreSeccion As String = "Obras"
        Const Periodo As String = "Periodo"

    End Structure


    ''' <summary>
    ''' The NP keys repeat the names used in Inventario. Read them with this section's NombreSeccion
    ''' to get the PDACom values.
    ''' </summary>
    Structure PDACom
        Const NombreSeccion As String = "PDACom"
        ''' <summary>
        ''' The first eight keys, the Comunicacion key and the MS-prefixed ones, exist only here;
        ''' Inventario has the NP keys but none of these. The MSFTPExterno group has server, user,
        ''' password and folder keys but no Puerto or Protocolo, which only the NPFTPPropio group
        ''' declares.
        ''' </summary>
        Const ComunicacionMovisol As String = "ComunicacionMovisol"
        Const MSFTPRuta As String = "MSFTPRuta"
        Const MSFTPExternoServidor As String = "MSFTPExternoServidor"
        Const MSFTPExternoUsuario As String = "MSFTPExternoUsuario"
        Const MSFTPExternoContraseña As String = "MSFTPExternoContraseña"
        Const MSFTPExternoCarpeta As String = "MSFTPExternoCarpeta"
        Const MSActiveSyncRutaMovisol As String = "MSActiveSyncRutaMovisol"
        Const MSActiveSyncRutaPDA As String = "MSActiveSyncRutaPDA"
        Const ComunicacionNPreventa As String = "ComunicacionNPreventa"
        Const NPFTPPropioServidor As String = "NPFTPPropioServidor"
        Const NPFTPPropioPuerto As String = "NPFTPPropioPuerto"
        Const NPFTPPropioProtocolo As String = "NPFTPPropioProtocolo"
        Const NPFTPPropioUsuario As String = "NPFTPPropioUsuario"
        Const NPFTPPropioContraseña As String = "NPFTPPropioContraseña"
        Const NPFTPPropioCarpeta As String = "NPFTPPropioCarpeta"

    End Structure

    Structure Pagares
        ''' <summary>
        ''' Three keys. Enviados is also a key in EmpresasCertificado, and the section string is
        ''' what separates the two.
        ''' </summary>
        Const NombreSeccion As String = "Pagares"
        Const SinImprimir As String = "SinImprimir"
        Const Impresos As String = "Impresos"
        Const Enviados As String = "Enviados"
    End Structure


    Structure PanelArticulos
        Const NombreSeccion As String = "PanelArticulos"
        Const OpcionMarcada As String = "OpcionMarcada"
    End Structure

    Structure Parte
        ''' <summary>
        ''' Three keys, Hora, Disposicion and Articulo, each stored independently.
        ''' </summary>
        Const NombreSeccion As String = "Parte"
        Const Hora As String = "Hora"
        Const Disposicion As String = "Disposicion"
        Const Articulo As String = "Articulo"
    End Structure


    ''' <summary>
    ''' Estados0 through Estados8 are nine numbered keys starting at 0. VerDetalle is the only
    ''' unnumbered key.
    ''' </summary>
    Structure PartesReparacion
        Const NombreSeccion As String = "PartesReparacion"
        ''' <summary>
        ''' Index 4 gives "Estados" &amp; 4, which is Estados4. An index of 9 builds Estados9, which
        ''' no constant here declares.
        ''' </summary>
        Const Estados0 As String = "Estados0"
        Const Estados1 As String = "Estados1"
        Const Estados2 As String = "Estados2"
        Const Estados3 As String = "Estados3"
        Const Estados4 As String = "Estados4"
        Const Estados5 As String = "Estados5"
        Const Estados6 As String = "Estados6"
        Const Estados7 As String = "Estados7"
        Const Estados8 As String = "Estados8"
        Const VerDetalle As String = "VerDetalle"
    End Structure


    ''' <summary>
    ''' Three independent keys under one section, one per order state.
    ''' </summary>
    Structure PedProveedorMantenerFiltros
        Const NombreSeccion As String = "PedProveedorMantenerFiltros"
        ''' <summary>
        ''' Pendientes also appears in FacturasRecibidasMantenerFiltros, and Anulados here differs
        ''' in ending from Anuladas in FacturasMantenerFiltros, so each filter section needs its own
        ''' constants.
        ''' </summary>
        Const Pendientes As String = "Pendientes"
        Const Recibidos As String = "Recibidos"
        Const Anulados As String = "Anulados"
    End Structure

    ''' <summary>
    ''' The ContaSOL client and supplier link sections each carry four keys. The EstimaSOL
    ''' counterparts carry only NombreNIF and DatosDeContacto.
    ''' </summary>
    Structure ProcesoEnlaceFactuSOLClienteContaSOL
        Const NombreSeccion As String = "ProcesoEnlaceFactuSOLClienteContaSOL"
        Const NombreNIF As String = "NombreNIF"
        Const ConceptosAutomaticos As String = "ConceptosAutomaticos"
        Const DatosDeContacto As String = "DatosDeContacto"
        Const MensajeEmerjente As String = "MensajeEmerjente"
    End Structure

    Structure ProcesoEnlaceFactuSOLClienteEstimaSOL
        Const NombreSeccion As String = "ProcesoEnlaceFactuSOLClienteEstimaSOL"
        Const NombreNIF As String = "NombreNIF"
        Const DatosDeContacto As String = "DatosDeContacto"
    End Structure

    ''' <summary>
    ''' Five keys. IncluirNumeroSerie and IncluirNumeroSerieTipo also appear in the emitted-invoice
    ''' and EstimaSOL invoice link sections, and each section keeps its own pair.
    ''' </summary>
    Structure ProcesoEnlaceFactuSOLCobrosMultiplesContaSOL
        Const NombreSeccion As String = "ProcesoEnlaceFactuSOLCobrosMultiplesContaSOL"
        Const DiarioTraspasar As String = "DiarioTraspasar"
        Const IncluirNumeroSerie As String = "IncluirNumeroSerie"
        Const IncluirNumeroSerieTipo As String = "IncluirNumeroSerieTipo"
        Const ExluirContrapartida As String = "ExluirContrapartida"
        Const Contrapartida As String = "Contrapartida"
    End Structure

    Structure ProcesoEnlaceFactuSOLFacturasEmitidasContaSOL
        ''' <summary>
        ''' Seven keys. UtilizarCuentaDevolucion is singular here, while the received-invoice
        ''' section uses UtilizarCuentaDevoluciones. They are different strings, so the key name
        ''' cannot be carried between the two. LibroDeRegistros appears in both.
        ''' </summary>
        Const NombreSeccion As String = "ProcesoEnlaceFactuSOLFacturasEmitidasContaSOL"
        Const DiarioTraspasar As String = "DiarioTraspasar"
        Const IncluirNumeroSerie As String = "IncluirNumeroSerie"
        Const IncluirNumeroSerieTipo As String = "IncluirNumeroSerieTipo"
        Const ActualizarFicheroClientes As String = "ActualizarFicheroClientes"
        Const UtilizarCuentaDevolucion As String = "UtilizarCuentaDevolucion"
        Const LibroDeRegistros As String = "LibroDeRegistros"
        Const GrabarFacNegComoPos As String = "GrabarFacNegComoPos"
    End Structure

    ''' <summary>
    ''' EntreFechas and EntreNumeros declare the same six key names under different sections.
    ''' </summary>
    Structure ProcesoEnlaceFactuSOLFacturasEntreFechasEstimaSOL
        Const NombreSeccion As String = "ProcesoEnlaceFactuSOLFacturasEntreFechasEstimaSOL"
        Const ActividadTraspasar As String = "ActividadTraspasar"
        Const IncluirNumeroSerie As String = "IncluirNumeroSerie"
        Const IncluirNumeroSerieTipo As String = "IncluirNumeroSerieTipo"
        Const ActualizarFicheroClientes As String = "ActualizarFicheroClientes"
        Const Nombre As String = "Nombre"
        Const Contacto As String = "Contacto"
    End Structure

    Structure ProcesoEnlaceFactuSOLFacturasEntreNumerosEstimaSOL
        Const NombreSeccion As String = "ProcesoEnlaceFactuSOLFacturasEntreNumerosEstimaSOL"
        Const ActividadTraspasar As String = "ActividadTraspasar"
        Const IncluirNumeroSerie As String = "IncluirNumeroSerie"
        Const IncluirNumeroSerieTipo As String = "IncluirNumeroSerieTipo"
        Const ActualizarFicheroClientes As String = "ActualizarFicheroClientes"
        Const Nombre As String = "Nombre"
        Const Contacto As String = "Contacto"
    End Structure

    Structure ProcesoEnlaceFactuSOLFacturasRecibidasContaSOL
        ''' <summary>
        ''' Eight keys. DiarioTraspasar and LibroDeRegistros repeat names from the emitted-invoice
        ''' section. ActualizarProveedores also appears in the EstimaSOL received-invoice sections.
        ''' </summary>
        Const NombreSeccion As String = "ProcesoEnlaceFactuSOLFacturasRecibidasContaSOL"
        Const DiarioTraspasar As String = "DiarioTraspasar"
        Const ActualizarProveedores As String = "ActualizarProveedores"
        Const AcumularIVAaComprasGastos As String = "AcumularIVAaComprasGastos"
        Const UtilizarCuentaDevoluciones As String = "UtilizarCuentaDevoluciones"
        Const SustituirEnCoceptoCodigo As String = "SustituirEnCoceptoCodigo"
        Const UtilizarCodFactComoNumDoc As String = "UtilizarCodFactComoNumDoc"
        Const Autofactura As String = "Autofactura"
        Const LibroDeRegistros As String = "LibroDeRegistros"
    End Structure

    Structure ProcesoEnlaceFactuSOLFacturasRecibidasEntreFechasEstimaSOL
        ''' <summary>
        ''' Same five key names as the EntreNumeros structure that follows. RegistrarIVAAdIntra
        ''' appears only in these two FactuSOL sections; the GestorSOL versions have
        ''' GastoIngresoTraspasar instead.
        ''' </summary>
        Const NombreSeccion As String = "ProcesoEnlaceFactuSOLFacturasRecibidasEntreFechasEstimaSOL"
        Const ActividadTraspasar As String = "ActividadTraspasar"
        Const ActualizarProveedores As String = "ActualizarProveedores"
        Const RegistrarIVAAdIntra As String = "RegistrarIVAAdIntra"
        Const Nombre As String = "Nombre"
        Const Contacto As String = "Contacto"
    End Structure

    Structure ProcesoEnlaceFactuSOLFacturasRecibidasEntreNumerosEstimaSOL
        Const NombreSeccion As String = "ProcesoEnlaceFactuSOLFacturasRecibidasEntreNumerosEstimaSOL"
        Const ActividadTraspasar As String = "ActividadTraspasar"
        Const ActualizarProveedores As String = "ActualizarProveedores"
        Const RegistrarIVAAdIntra As String = "RegistrarIVAAdIntra"
        Const Nombre As String = "Nombre"
        Const Contacto As String = "Contacto"
    End Structure


    Structure ProcesoEnlaceFactuSOLProveedorContaSOL
        Const NombreSeccion As String = "ProcesoEnlaceFactuSOLProveedorContaSOL"
        Const NombreNIF As String = "NombreNIF"
        Const ConceptosAutomaticos As String = "ConceptosAutomaticos"
        Const DatosDeContacto As String = "DatosDeContacto"
        Const MensajeEmerjente As String = "MensajeEmerjente"
    End Structure

    Structure ProcesoEnlaceFactuSOLProveedorEstimaSOL
        Const NombreSeccion As String = "ProcesoEnlaceFactuSOLProveedorEstimaSOL"
        Const NombreNIF As String = "NombreNIF"
        Const DatosDeContacto As String = "DatosDeContacto"
    End Structure

    Structure ProcesoEnlaceFactuSOLRemesasContaSOL
        Const NombreSeccion As String = "ProcesoEnlaceFactuSOLRemesasContaSOL"
        Const DiarioTraspasar As String = "DiarioTraspasar"
        Const ConceptoBaseApunte As String = "ActualizarProveedores"
    End Structure

    Structure ProcesoEnlaceFactuSOLTransferenciasContaSOL
        ''' <summary>
        ''' One key, DiarioTraspasar, which is also the first key of several other ContaSOL link
        ''' sections. Only the section string separates them.
        ''' </summary>
        Const NombreSeccion As String = "ProcesoEnlaceFactuSOLTransferenciasContaSOL"
        Const DiarioTraspasar As String = "DiarioTraspasar"
    End Structure


    Structure ProcesoEnlaceGestorSOLClienteContaSOL
        ''' <summary>
        ''' Same four key names as the FactuSOL client link for ContaSOL, stored under a GestorSOL
        ''' section string.
        ''' </summary>
        Const NombreSeccion As String = "ProcesoEnlaceGestorSOLClienteContaSOL"
        Const NombreNIF As String = "NombreNIF"
        Const ConceptosAutomaticos As String = "ConceptosAutomaticos"
        Const DatosDeContacto As String = "DatosDeContacto"
        Const MensajeEmerjente As String = "MensajeEmerjente"
    End Structure


    Structure ProcesoEnlaceGestorSOLClienteEstimaSOL
        Const NombreSeccion As String = "ProcesoEnlaceGestorSOLClienteEstimaSOL"
        Const NombreNIF As String = "NombreNIF"
        Const DatosDeContacto As String = "DatosDeContacto"
    End Structure

    Structure ProcesoEnlaceGestorSOLCobrosMultiplesContaSOL
        Const NombreSeccion As String = "ProcesoEnlaceFactuSOLCobrosMultiplesContaSOL"
        Const DiarioTraspasar As String = "DiarioTraspasar"
        Const IncluirNumeroSerie As String = "IncluirNumeroSerie"
        Const IncluirNumeroSerieTipo As String = "IncluirNumeroSerieTipo"
        Const ExluirContrapartida As String = "ExluirContrapartida"
        Const Contrapartida As String = "Contrapartida"
    End Structure

    Structure ProcesoEnlaceGestorSOLFacturasEmitidasContaSOL
        ''' <summary>
        ''' Same seven key names as the FactuSOL emitted-invoice link, stored under a GestorSOL
        ''' section string.
        ''' </summary>
        Const NombreSeccion As String = "ProcesoEnlaceGestorSOLFacturasEmitidasContaSOL"
        Const DiarioTraspasar As String = "DiarioTraspasar"
        Const IncluirNumeroSerie As String = "IncluirNumeroSerie"
        Const IncluirNumeroSerieTipo As String = "IncluirNumeroSerieTipo"
        Const ActualizarFicheroClientes As String = "ActualizarFicheroClientes"
        Const UtilizarCuentaDevolucion As String = "UtilizarCuentaDevolucion"
        Const LibroDeRegistros As String = "LibroDeRegistros"
        Const GrabarFacNegComoPos As String = "GrabarFacNegComoPos"
    End Structure

    ''' <summary>
    ''' The GestorSOL versions of the EstimaSOL invoice links add GastoIngresoTraspasar, which the
    ''' FactuSOL versions lack.
    ''' </summary>
    Structure ProcesoEnlaceGestorSOLFacturasEntreFechasEstimaSOL
        Const NombreSeccion As String = "ProcesoEnlaceGestorSOLFacturasEntreFechasEstimaSOL"
        Const ActividadTraspasar As String = "ActividadTraspasar"
        Const GastoIngresoTraspasar As String = "GastoIngresoTraspasar"
        Const IncluirNumeroSerie As String = "IncluirNumeroSerie"
        Const IncluirNumeroSerieTipo As String = "IncluirNumeroSerieTipo"
        Const ActualizarFicheroClientes As String = "ActualizarFicheroClientes"
        Const Nombre As String = "Nombre"
        Const Contacto As String = "Contacto"
    End Structure

    ''' <summary>
    ''' The declaration order here differs from the EntreFechas structure. Lookups go by name, so
    ''' the order of the constants has no effect.
    ''' </summary>
    Structure ProcesoEnlaceGestorSOLFacturasEntreNumerosEstimaSOL
        Const NombreSeccion As String = "ProcesoEnlaceGestorSOLFacturasEntreNumerosEstimaSOL"
        Const GastoIngresoTraspasar As String = "GastoIngresoTraspasar"
        Const ActividadTraspasar As String = "ActividadTraspasar"
        Const IncluirNumeroSerie As String = "IncluirNumeroSerie"
        Const IncluirNumeroSerieTipo As String = "IncluirNumeroSerieTipo"
        Const ActualizarFicheroClientes As String = "ActualizarFicheroClientes"
        Const Nombre As String = "Nombre"
        Const Contacto As String = "Contacto"
    End Structure

    Structure ProcesoEnlaceGestorSOLFacturasRecibidasContaSOL
        Const NombreSeccion As String = "ProcesoEnlaceFactuSOLFacturasRecibidasContaSOL"
        Const DiarioTraspasar As String = "DiarioTraspasar"
        Const ActualizarProveedores As String = "ActualizarProveedores"
        Const AcumularIVAaComprasGastos As String = "AcumularIVAaComprasGastos"
        Const UtilizarCuentaDevoluciones As String = "UtilizarCuentaDevoluciones"
        Const SustituirEnCoceptoCodigo As String = "SustituirEnCoceptoCodigo"
        Const UtilizarCodFactComoNumDoc As String = "UtilizarCodFactComoNumDoc"
        Const Autofactura As String = "Autofactura"
        Const LibroDeRegistros As String = "LibroDeRegistros"
    End Structure

    ''' <summary>
    ''' Same five key names as the EntreNumeros structure below, stored under a different section.
    ''' </summary>
    Structure ProcesoEnlaceGestorSOLFacturasRecibidasEntreFechasEstimaSOL
        Const NombreSeccion As String = "ProcesoEnlaceGestorSOLFacturasRecibidasEntreFechasEstimaSOL"
        Const ActividadTraspasar As String = "ActividadTraspasar"
        Const GastoIngresoTraspasar As String = "GastoIngresoTraspasar"
        Const ActualizarProveedores As String = "ActualizarProveedores"
        Const Nombre As String = "Nombre"
        Const Contacto As String = "Contacto"
    End Structure

    Structure ProcesoEnlaceGestorSOLFacturasRecibidasEntreNumerosEstimaSOL
        Const NombreSeccion As String = "ProcesoEnlaceGestorSOLFacturasRecibidasEntreNumerosEstimaSOL"
        Const ActividadTraspasar As String = "ActividadTraspasar"
        Const GastoIngresoTraspasar As String = "GastoIngresoTraspasar"
        Const ActualizarProveedores As String = "ActualizarProveedores"
        Const Nombre As String = "Nombre"
        Const Contacto As String = "Contacto"
    End Structure

    Structure ProcesoEnlaceGestorSOLGastosEstimaSOL
        ''' <summary>
        ''' Four keys, the GestorSOL received-invoice EstimaSOL set without GastoIngresoTraspasar.
        ''' </summary>
        Const NombreSeccion As String = "ProcesoEnlaceGestorSOLGastosEstimaSOL"
        Const ActividadTraspasar As String = "ActividadTraspasar"

        Const ActualizarProveedores As String = "ActualizarProveedores"
        Const Nombre As String = "Nombre"
        Const Contacto As String = "Contacto"
    End Structure

    Structure ProcesoEnlaceGestorSOLProveedorContaSOL
        Const NombreSeccion As String = "ProcesoEnlaceGestorSOLProveedorContaSOL"
        Const NombreNIF As String = "NombreNIF"
        Const ConceptosAutomaticos As String = "ConceptosAutomaticos"
        Const DatosDeContacto As String = "DatosDeContacto"
        Const MensajeEmerjente As String = "MensajeEmerjente"
    End Structure

    Structure ProcesoEnlaceGestorSOLProveedorEstimaSOL
        Const NombreSeccion As String = "ProcesoEnlaceGestorSOLProveedorEstimaSOL"
        Const NombreNIF As String = "NombreNIF"
        Const DatosDeContacto As String = "DatosDeContacto"
    End Structure

    Structure ProcesoEnlaceGestorSOLRemesasContaSOL
        Const NombreSeccion As String = "ProcesoEnlaceGestorSOLRemesasContaSOL"
        Const DiarioTraspasar As String = "DiarioTraspasar"
        Const ConceptoBaseApunte As String = "ActualizarProveedores"
    End Structure

    Structure ProcesoEnlaceGestorSOLTransferenciasContaSOL
        Const NombreSeccion As String = "ProcesoEnlaceGestorSOLTransferenciasContaSOL"
        Const DiarioTraspasar As String = "DiarioTraspasar"
    End Structure

    ''' <summary>
    ''' TamCuenta and PosQuitarImporCP sit beside Configurado under one section. This class stores
    ''' only their names, not their types or ranges.
    ''' </summary>
    Structure ProcesoImportacionASCIIContaPlus
        Const NombreSeccion As String = "ProcesoImportacionASCIIContaPlus"
        Const Configurado As String = "Configurado"
        Const TamCuenta As String = "TamCuenta"
        Const PosQuitarImporCP As String = "PosQuitarImporCP"
    End Structure

    Structure ProcesoPedProAutomatico
        Const NombreSeccion As String = "ProcesoPedProAutomatico"
        Const SobreStock As String = "SobreStock"
    End Structure

    Structure Radio
        ''' <summary>
        ''' A single key, Estado. Estado also names keys in ContaSOLColumnasInmovilizado and both
        ''' Efectos layouts, so this section's NombreSeccion is needed.
        ''' </summary>
        Const NombreSeccion As String = "Radio"
        Const Estado As String = "Estado"
    End Structure

    Structure RegistroInstalacion
        Const NombreSeccion As String = "RegistroInstalacion"
        Const Identificador As String = "Identificador"
    End Structure

    ''' <summary>
    ''' CarpetaLegalia and CarpetaLegalia2 are two independent keys. The second does not replace the
    ''' first.
    ''' </summary>
    Structure RegistroMercantilLegalia
        Const NombreSeccion As String = "RegistroMercantilLegalia"
        Const CarpetaLegalia As String = "CarpetaLegalia"
        Const CarpetaLegalia2 As String = "CarpetaLegalia2"
    End Structure

    Structure RegistroMercantilLegaliaPresentante
        Const NombreSeccion As String = "RegistroMercantilLegaliaPresentante"
        Const Nombre As String = "CarpetaLegalia"
        Const Apellido1 As String = "CarpetaLegalia2"
        Const Apellido2 As String = "Apellido2"
        Const DNI As String = "DNI"
        Const Domicilio As String = "Domicilio"
        Const Ciudad As String = "Ciudad"
        Const CPostal As String = "CPostal"
        ''' <summary>
        ''' Provincia and Telefono repeat key names from AEAT, and Email repeats one from
        ''' DatosCopiaSeguridadBD. This section keeps its own values under them.
        ''' </summary>
        Const Provincia As String = "Provincia"
        Const Fax As String = "Fax"
        Const Telefono As String = "Telefono"
        Const Email As String = "Email"

    End Structure


    Structure Remesas
        Const NombreSeccion As String = "Remesas"
        Const Tipo As String = "Tipo"
    End Structure

    Structure RentabilidadDocumentos
        Const NombreSeccion As String = "RentabilidadDocumentos"
        Const Visualizar As String = "Visualizar"
    End Structure

    Structure RodillosOrdenes
        Const NombreSeccion As String = "RodillosOrdenes"
        Const ProduccionDia As String = "ProduccionDia"
    End Structure

    ''' <summary>
    ''' Five backup paths. The digit sits inside the name, before BD, as in RutaCopiaSeguridad3BD.
    ''' </summary>
    Structure RutasCopiaSeguridadBD
        Const NombreSeccion As String = "RutasCopiaSeguridadBD"
        ''' <summary>
        ''' Numbering runs from 1 to 5. A loop from 0, or up to 6, builds RutaCopiaSeguridad0BD or
        ''' RutaCopiaSeguridad6BD, neither of which is declared here.
        ''' </summary>
        Const RutaCopiaSeguridad1BD As String = "RutaCopiaSeguridad1BD"
        Const RutaCopiaSeguridad2BD As String = "RutaCopiaSeguridad2BD"
        Const RutaCopiaSeguridad3BD As String = "RutaCopiaSeguridad3BD"
        Const RutaCopiaSeguridad4BD As String = "RutaCopiaSeguridad4BD"
        Const RutaCopiaSeguridad5BD As String = "RutaCopiaSeguridad5BD"
    End Structure

    Structure TraspasoDatosGestorSOL
        Const NombreSeccion As String = "TraspasoDatosGestorSOL"
        Const RutaFicheroGestorSOL As String = "RutaFicheroGestorSOL"
    End Structure

    Structure Ubicacion
        ''' <summary>
        ''' Ubicacion is this section's name and also a key in ConfiguracionTpvSOL and Lapiz.
        ''' BloquearRuta is stored alongside Datos, Copias and Descargas and is not derived from
        ''' them.
        ''' </summary>
        Const NombreSeccion As String = "Ubicacion"
        Const Descripcion As String = "Descripcion"
        Const Datos As String = "Datos"
        Const Copias As String = "Copias"
        Const Descargas As String = "Descargas"
        Const BloquearRuta As String = "BloquearRuta"
    End Structure

    ''' <summary>
    ''' UltimoUsuario and UltimoUsuarioNube are separate keys, so each keeps its own last value.
    ''' </summary>
    Structure Usuario
        Const NombreSeccion As String = "Usuario"
        Const UltimoUsuario As String = "UltimoUsuario"
        Const UltimoUsuarioNube As String = "UltimoUsuarioNube"
        Const RecordarUsuario As String = "RecordarUsuario"
        ''' <summary>
        ''' UltimoUsuarioVerificacion is a fourth key, separate from both last-user keys and from
        ''' RecordarUsuario.
        ''' </summary>
        Const UltimoUsuarioVerificacion As String = "UltimoUsuarioVerificacion"
    End Structure

    Structure Validacion
        Const NombreSeccion As String = "Validacion"
        Const MostrarDescripcionCompleta As String = "MostrarDescripcionCompleta"
    End Structure
End Class
