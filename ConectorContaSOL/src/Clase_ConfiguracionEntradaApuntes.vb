''' <summary>
''' Loads, holds and saves the journal-entry settings: each section's values live in public fields
''' that configuration screens read and edit. prc_LeerDatos fills the fields for one section or for
''' all of them. Most settings come from the configuration collection that
''' Mantenimiento.prc_LeerConfiguraciones returns; the document counters and document-management
''' folders come from single records keyed 1 in F_CFA and F_GDO. fnc_Grabar writes every section
''' back under the same keys and columns, so any key renamed on one side must be renamed on the
''' other. The parameterless constructor must read before it fills the label dictionaries, because
''' filling them depends on a setting that the read sets.
''' </summary>
Public Class Clase_ConfiguracionEntradaApuntes

#Region " Variables "
    'IntroduccionAsientos
    Public cIntrAsiDiarioHabitual As Integer
    Public cIntrAsiNumAsiAuto As Integer
    ''' <summary>
    ''' Assigned from an Integer through implicit conversion, so any stored number is accepted even
    ''' when it matches no member of the enumeration.
    ''' </summary>
    Public cIntrAsiNumAsiAutoCorrelativos As eUtilizarNumAsiAutomaticos
    Public cIntrAsiUsarConceptosCliPro As Integer
    Public cIntrAsiUsarNumeroDocumento As Integer
    Public cIntrAsiUsarValoresContramoneda As Integer
    Public cIntrAsiUsarDepartamentos As Integer
    Public cIntrAsiRegIVASegunNaturaleza As Integer
    Public cIntrAsiAutomatizarRegAutoFactura As Integer
    Public cIntrAsiActivarAlInicio As Integer
    Public cIntrAsiAvisarAsientosDescuadrados As Integer
    Public cIntrAsiMostrarSaldosTodosDiarios As Integer
    Public cIntrAsiRepetirConcepto As Integer
    Public cIntrAsiRepetirDocumento As Integer
    'DatosAuxiliares
    Public cDatAuxVerEstadoPunteo As Integer
    Public cDatAuxVerTipoIVAEnlazado As Integer
    Public cDatAuxVerRegistroIVAEnlazado As Integer
    Public cDatAuxVerDepartamentoAsignado As Integer
    Public cDatAuxVerSubdepartamentoAsignado As Integer
    Public cDatAuxVerUsuariosFechaCreacion As Integer
    'AutomatismosCobrosPagos
    Public cAutCobPagCuentaCaja As String
    Public cAutCobPagCuentaBanco As String
    Public cAutCobPagMostrarVentanaIntermedia As Integer
    Public cAutCobPagUsarConceptoPredefFichaCliPro As Integer
    Public cAutCobPagUsarConceptoAsientoGen As Integer
    'ProcesosEnlazados
    Public cProcesosActivarLibroRepercutido As eActivarLibro
    Public cProcesosActivarLibroSoportado As eActivarLibro
    Public cProcesosAutomatizacionNumFac As eAutomatizacionNumeroFactura
    Public cProcesosActivarLibroEfeCob As eActivarLibro
    Public cProcesosActivarLibroEfePag As eActivarLibro
    Public cProcesosActivarLibroInventario As eActivarLibro
    'ContadoresDocumentos
    Public cContDocUsar As Integer
    Public cContDocNumDigitosContadores As Integer
    ''' <summary>
    ''' Declared with upper bound 9, so it has ten slots (0–9). That matches the ten letters in
    ''' prc_LeerDatos and the 0 To 9 loop in prc_GrabarContadoresDocumentos.
    ''' </summary>
    Public cContDocSerie(9) As String
    ''' <summary>
    ''' Holds one counter per series slot. Each starts at 1 unless column NC(i+1)CFA of F_CFA holds
    ''' another value.
    ''' </summary>
    Public cContDocContador(9) As Integer
    'GestionDocumental
    Public cGestDocUtilizar As Integer
    Public cGestDocEscaner As String
    Public cGestDocMostrarVentanaEscaner As Integer
    Public cGestDocCarpetaArchivos As String
    Public cGestDocCuenta(5) As String
    Public cGestDocSubcarpeta(4) As String
    ''' <summary>
    ''' Holds five image counters (0–4). Each is reset to 1 before F_GDO is read.
    ''' </summary>
    Public cGestDocContadorImagen(4) As Integer
    'Atajos
    Public cAtajoPosicionarFecha As eEntradaApuntes
    Public cAtajoPosicionarAsiento As eEntradaApuntes
    Public cAtajoCrearNuevo As eEntradaApuntes

    'Listas usadas en pantallas de configuración
    'IntroduccionAsientos
    Public lDiarioHabitual As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Maps each integer key to the label shown for it. The keys equal the values of
    ''' eUtilizarNumAsiAutomaticos, so the selected key can be stored directly in
    ''' cIntrAsiNumAsiAutoCorrelativos.
    ''' </summary>
    Public lNumeroAsientoAutomaticosCorrelativos As New Dictionary(Of Integer, String)
    'ProcesosEnlazados
    Public lActivarLibroRepercutido As New Dictionary(Of Integer, String)
    Public lActivarLibroSoportado As New Dictionary(Of Integer, String)
    Public lAutomatizacionNumeroFactura As New Dictionary(Of Integer, String)
    Public lActivarLibroEfectosACobrar As New Dictionary(Of Integer, String)
    Public lActivarLibroEfectosAPagar As New Dictionary(Of Integer, String)
    Public lActivarLibroInventario As New Dictionary(Of Integer, String)
    'ContadoresDocumentos
    Public lNumeroDigitosContadores As New Dictionary(Of Integer, String)
    'GestionDocumental
    Public lEscaneres As New Dictionary(Of String, String)
    'Atajos
    Public lPosicionarFecha As New Dictionary(Of Integer, String)
    Public lPosicionarAsiento As New Dictionary(Of Integer, String)
    Public lCrearNuevo As New Dictionary(Of Integer, String)
    Public listaEscaneres As New Dictionary(Of String, String)

#End Region

#Region " Enumeraciones "
    Public Enum eConfiguracionALeer
        Todo = 0
        IntroduccionAsientos = 1
        DatosAuxiliares = 2
        AutomatismosCobrosPagos = 3
        ProcesosEnlazados = 4
        ContadoresDocumentos = 5
        GestionDocumental = 6
        Atajos = 7
    End Enum
    Public Enum eUtilizarNumAsiAutomaticos
        NumCorrelativoGeneral = 0
        NumCorrelativoDiario = 1
    End Enum
    ''' <summary>
    ''' The numeric values match the keys of the lActivarLibro* dictionaries. For example, EnHaber =
    ''' 2 is shown as "En Haber".
    ''' </summary>
    Public Enum eActivarLibro
        Siempre = 0
        EnDebe = 1
        EnHaber = 2
        Nunca = 3
        Preguntar = 4
    End Enum
    Public Enum eAutomatizacionNumeroFactura
        TextoAmpliadoDelConceptoYEnSuDefectoElNumDeDocumento = 0
        TextoAmpliadoDelConcepto = 1
        NumeroDeDocumento = 2
    End Enum
    ''' <summary>
    ''' The values 0–5 match the keys of lPosicionarFecha, lPosicionarAsiento and lCrearNuevo, in
    ''' the same order.
    ''' </summary>
    Public Enum eEntradaApuntes
        AltInicio = 0
        AltFin = 1
        AvPág = 2
        RePág = 3
        CtrlAvPág = 4
        CtrlRePág = 5
    End Enum

#End Region

#Region " Procesos "
    ''' <summary>
    ''' Fills the key-to-label dictionaries used by the configuration screens. Dictionary.Add throws
    ''' on a repeated key, so this must run only once per instance; only the parameterless
    ''' constructor calls it.
    ''' </summary>
    Private Sub prc_RellenaListas()

        With lNumeroAsientoAutomaticosCorrelativos
            .Add(0, "Nº correlativo general")
            .Add(1, "Nº correlativo diario")
        End With

        With lPosicionarFecha
            .Add(0, "Alt+Inicio")
            .Add(1, "Alt+Fin")
            .Add(2, "AvPág")
            .Add(3, "RePág")
            .Add(4, "Ctrl+AvPág")
            .Add(5, "Ctrl+RePág")
        End With
        With lPosicionarAsiento
            .Add(0, "Alt+Inicio")
            .Add(1, "Alt+Fin")
            .Add(2, "AvPág")
            .Add(3, "RePág")
            .Add(4, "Ctrl+AvPág")
            .Add(5, "Ctrl+RePág")
        End With
        With lCrearNuevo
            .Add(0, "Alt+Inicio")
            .Add(1, "Alt+Fin")
            .Add(2, "AvPág")
            .Add(3, "RePág")
            .Add(4, "Ctrl+AvPág")
            .Add(5, "Ctrl+RePág")
        End With

        With lActivarLibroRepercutido
            .Add(0, "Siempre")
            .Add(1, "En Debe")
            .Add(2, "En Haber")
            .Add(3, "Nunca")
            .Add(4, "Preguntar")
        End With
        With lActivarLibroSoportado
            .Add(0, "Siempre")
            .Add(1, "En Debe")
            .Add(2, "En Haber")
            .Add(3, "Nunca")
            .Add(4, "Preguntar")
        End With
        With lAutomatizacionNumeroFactura
            .Add(0, "Texto ampliado del concepto y en su defecto el nº de documento")
            .Add(1, "Texto ampliado del concepto")
            .Add(2, "Número de documento")
        End With
        With lActivarLibroEfectosACobrar
            .Add(0, "Siempre")
            .Add(1, "En Debe")
            .Add(2, "En Haber")
            .Add(3, "Nunca")
            .Add(4, "Preguntar")
        End With
        With lActivarLibroEfectosAPagar
            .Add(0, "Siempre")
            .Add(1, "En Debe")
            .Add(2, "En Haber")
            .Add(3, "Nunca")
            .Add(4, "Preguntar")
        End With
        With lActivarLibroInventario
            .Add(0, "Siempre")
            .Add(1, "En Debe")
            .Add(2, "En Haber")
            .Add(3, "Nunca")
            .Add(4, "Preguntar")
        End With

        ' The keys are the allowed digit counts, 3 to 6. The default of 4 that prc_LeerDatos sets
        ' for cContDocNumDigitosContadores falls inside this range.
        With lNumeroDigitosContadores
            .Add(3, "3")
            .Add(4, "4")
            .Add(5, "5")
            .Add(6, "6")
        End With

        ' Reads cGestDocUtilizar, so the GestionDocumental section must already be loaded. That is
        ' why New() calls prc_LeerDatos first.
        If cGestDocUtilizar = 1 Then
            'Si está activada la utilización de Gestión Documental cargamos los escáneres disponibles para posteriormente asignárselos al Usuario
            prc_CargarEscaner()
        End If

    End Sub
    Public Sub prc_CargarEscaner()

    End Sub

    ' {-----------------------------------            -----------------------------------}
    ' {----------------------------------- Proc. Leer -----------------------------------}
    ' {-----------------------------------            -----------------------------------}
    Private Sub prc_LeerDatos(ConfiguracionALeer As eConfiguracionALeer)
        ' Starts as an empty Collection. If the argument matches no Case, none of the section
        ' tests below pass either, so nothing is read.
        Dim coleccion As New Collection

        ' {---------------------------- Lee los Datos ----------------------------}
        Select Case ConfiguracionALeer
            Case eConfiguracionALeer.Todo
                coleccion = Mantenimiento.prc_LeerConfiguraciones("EntradaApuntes", E_Fich)
            Case eConfiguracionALeer.IntroduccionAsientos
                coleccion = Mantenimiento.prc_LeerConfiguraciones("EntradaApuntesIntrAsi", E_Fich)
            Case eConfiguracionALeer.DatosAuxiliares
                coleccion = Mantenimiento.prc_LeerConfiguraciones("EntradaApuntesDatAux", E_Fich)
            Case eConfiguracionALeer.AutomatismosCobrosPagos
                coleccion = Mantenimiento.prc_LeerConfiguraciones("EntradaApuntesAutCobPag", E_Fich)
            Case eConfiguracionALeer.ProcesosEnlazados
                coleccion = Mantenimiento.prc_LeerConfiguraciones("EntradaApuntesProcesos", E_Fich)
            Case eConfiguracionALeer.ContadoresDocumentos
                coleccion = Mantenimiento.prc_LeerConfiguraciones("EntradaApuntesContDoc", E_Fich)
            Case eConfiguracionALeer.GestionDocumental
                coleccion = Mantenimiento.prc_LeerConfiguraciones("EntradaApuntesGestDoc", E_Fich)
            Case eConfiguracionALeer.Atajos
                coleccion = Mantenimiento.prc_LeerConfiguraciones("EntradaApuntesAtajo", E_Fich)
        End Select
        If ConfiguracionALeer = eConfiguracionALeer.Todo OrElse ConfiguracionALeer = eConfiguracionALeer.IntroduccionAsientos Then
            'IntroduccionAsientos
            cIntrAsiDiarioHabitual = CInt(coleccion.ItemDef("EntradaApuntesIntrAsiDiarioHabitual", 1))
            cIntrAsiNumAsiAuto = CInt(coleccion.ItemDef("EntradaApuntesIntrAsiNumAsiAuto", 1))
            ' The default is written as an enum member. It goes through CInt like the rest, so the
            ' field ends up holding 0 (NumCorrelativoGeneral) in that case.
            cIntrAsiNumAsiAutoCorrelativos = CInt(coleccion.ItemDef("EntradaApuntesIntrAsiNumAsiAutoCorrelativos", eUtilizarNumAsiAutomaticos.NumCorrelativoGeneral))
            cIntrAsiUsarConceptosCliPro = CInt(coleccion.ItemDef("EntradaApuntesIntrAsiUsarConceptosCliPro", 1))
            cIntrAsiUsarNumeroDocumento = CInt(coleccion.ItemDef("EntradaApuntesIntrAsiUsarNumeroDocumento", 1))
            cIntrAsiUsarValoresContramoneda = CInt(coleccion.ItemDef("EntradaApuntesIntrAsiUsarValoresContramoneda", 0))
            cIntrAsiUsarDepartamentos = CInt(coleccion.ItemDef("EntradaApuntesIntrAsiUsarDepartamentos", 1))
            cIntrAsiRegIVASegunNaturaleza = CInt(coleccion.ItemDef("EntradaApuntesIntrAsiRegIVASegunNaturaleza", 1))
            cIntrAsiAutomatizarRegAutoFactura = CInt(coleccion.ItemDef("EntradaApuntesIntrAsiAutomatizarRegAutoFactura", 0))
            cIntrAsiActivarAlInicio = CInt(coleccion.ItemDef("EntradaApuntesIntrAsiActivarAlInicio", 0))
            cIntrAsiAvisarAsientosDescuadrados = CInt(coleccion.ItemDef("EntradaApuntesIntrAsiAvisarAsientosDescuadrados", 1))
            cIntrAsiMostrarSaldosTodosDiarios = CInt(coleccion.ItemDef("EntradaApuntesIntrAsiMostrarSaldosTodosDiarios", 1))
            cIntrAsiRepetirConcepto = CInt(coleccion.ItemDef("EntradaApuntesIntrAsiRepetirConcepto", 0))
            cIntrAsiRepetirDocumento = CInt(coleccion.ItemDef("EntradaApuntesIntrAsiRepetirDocumento", 0))
        End If
        If ConfiguracionALeer = eConfiguracionALeer.Todo OrElse ConfiguracionALeer = eConfiguracionALeer.DatosAuxiliares Then
            'DatosAuxiliares
            cDatAuxVerEstadoPunteo = CInt(coleccion.ItemDef("EntradaApuntesDatAuxVerEstadoPunteo", 0))
            cDatAuxVerTipoIVAEnlazado = CInt(coleccion.ItemDef("EntradaApuntesDatAuxVerTipoIVAEnlazado", 0))
            cDatAuxVerRegistroIVAEnlazado = CInt(coleccion.ItemDef("EntradaApuntesDatAuxVerRegistroIVAEnlazado", 0))
            cDatAuxVerDepartamentoAsignado = CInt(coleccion.ItemDef("EntradaApuntesDatAuxVerDepartamentoAsignado", 0))
            cDatAuxVerSubdepartamentoAsignado = CInt(coleccion.ItemDef("EntradaApuntesDatAuxVerSubdepartamentoAsignado", 0))
            cDatAuxVerUsuariosFechaCreacion = CInt(coleccion.ItemDef("EntradaApuntesDatAuxVerUsuariosFechaCreacion", 0))
        End If
        If ConfiguracionALeer = eConfiguracionALeer.Todo OrElse ConfiguracionALeer = eConfiguracionALeer.AutomatismosCobrosPagos Then
            ' The account codes are read as text. Because the fields are Strings, fnc_Grabar sends
            ' them through the text branch of prc_AñadirConfiguracion.
            cAutCobPagCuentaCaja = CStr(coleccion.ItemDef("EntradaApuntesAutCobPagCuentaCaja", "57000000"))
            cAutCobPagCuentaBanco = CStr(coleccion.ItemDef("EntradaApuntesAutCobPagCuentaBanco", "57200000"))
            cAutCobPagMostrarVentanaIntermedia = CInt(coleccion.ItemDef("EntradaApuntesAutCobPagMostrarVentanaIntermedia", 0))
            ' The stored key ("ConceptoPredefCliPro") differs from the field name. fnc_Grabar
            ' writes the same key, and both places must stay in step.
            cAutCobPagUsarConceptoPredefFichaCliPro = CInt(coleccion.ItemDef("EntradaApuntesAutCobPagConceptoPredefCliPro", 0))
            cAutCobPagUsarConceptoAsientoGen = CInt(coleccion.ItemDef("EntradaApuntesAutCobPagUsarConceptoAsientoGen", 0))
        End If
        If ConfiguracionALeer = eConfiguracionALeer.Todo OrElse ConfiguracionALeer = eConfiguracionALeer.ProcesosEnlazados Then
            'ProcesosEnlazados
            cProcesosActivarLibroRepercutido = CInt(coleccion.ItemDef("EntradaApuntesProcesosActivarLibroRepercutido", eActivarLibro.EnDebe))
            cProcesosActivarLibroSoportado = CInt(coleccion.ItemDef("EntradaApuntesProcesosActivarLibroSoportado", eActivarLibro.EnHaber))
            cProcesosAutomatizacionNumFac = CInt(coleccion.ItemDef("EntradaApuntesProcesosAutomatizacionNumFac", eAutomatizacionNumeroFactura.TextoAmpliadoDelConceptoYEnSuDefectoElNumDeDocumento))
            ' The keys for the effects books use "EfectosCobrarIntAsi" and "EfectosPagarIntAsi",
            ' not the field names. fnc_Grabar writes them under the same keys.
            cProcesosActivarLibroEfeCob = CInt(coleccion.ItemDef("EntradaApuntesProcesosEfectosCobrarIntAsi", eActivarLibro.Nunca))
            cProcesosActivarLibroEfePag = CInt(coleccion.ItemDef("EntradaApuntesProcesosEfectosPagarIntAsi", eActivarLibro.Nunca))
            cProcesosActivarLibroInventario = CInt(coleccion.ItemDef("EntradaApuntesProcesosActivarLibroInventario", eActivarLibro.Siempre))
        End If

        If ConfiguracionALeer = eConfiguracionALeer.Todo OrElse ConfiguracionALeer = eConfiguracionALeer.ContadoresDocumentos Then
            'ContadoresDocumentos
            Dim F_CFA As Collection
            'dato aux
            Dim Letras() As String = {"A/", "B/", "C/", "D/", "E/", "F/", "G/", "H/", "I/", "J/"}
            ' Defaults are set before the F_CFA record is read. Any column the record lacks, or a
            ' missing record, leaves these values in place.
            cContDocUsar = 0
            cContDocNumDigitosContadores = 4
            ' Letras.Count - 1 is 9, so the Byte index runs over all ten series slots.
            For i As Byte = 0 To CByte(Letras.Count - 1)
                cContDocSerie(i) = Letras(i)
                cContDocContador(i) = 1
            Next
            'tabla aux
            F_CFA = Mantenimiento.LeerRegistroNuevo("F_CFA", E_Fich, {"CODCFA", 1})
            ' A record with no fields leaves every default untouched. Otherwise each column is
            ' copied only when Contains finds its key.
            If F_CFA.Count > 0 Then
                If F_CFA.Contains("UCDCFA") Then cContDocUsar = CInt(F_CFA("UCDCFA"))
                If F_CFA.Contains("NDCCFA") Then cContDocNumDigitosContadores = CInt(F_CFA("NDCCFA"))
                'SERIES
                For i As Byte = 0 To CByte(Letras.Count - 1)
                    ' Column names are built from the slot number plus one. For i = 0 the code
                    ' checks "SC1CFA" and "NC1CFA"; for i = 9 it checks "SC10CFA" and "NC10CFA".
                    If F_CFA.Contains("SC" & (i + 1) & "CFA") Then cContDocSerie(i) = CStr(F_CFA("SC" & (i + 1) & "CFA"))
                    If F_CFA.Contains("NC" & (i + 1) & "CFA") Then cContDocContador(i) = CInt(F_CFA("NC" & (i + 1) & "CFA"))
                Next
            End If
        End If

        If ConfiguracionALeer = eConfiguracionALeer.Todo OrElse ConfiguracionALeer = eConfiguracionALeer.GestionDocumental Then
            'GestionDocumental
            cGestDocUtilizar = CInt(coleccion.ItemDef("EntradaApuntesGestionDoc", 0))
            cGestDocEscaner = CStr(coleccion.ItemDef("EntradaApuntesGestDocEscaner", ""))
            cGestDocMostrarVentanaEscaner = CInt(coleccion.ItemDef("EntradaApuntesGestDocMostrarVentanaEscaner", 0))
            'Tabla auxiliar
            Dim F_GDO As Collection
            ' Clears the folder fields and sets each image counter to 1 before F_GDO is read.
            ' Columns missing from the record, or a missing record, keep these values.
            cGestDocCarpetaArchivos = ""
            For i As Byte = 0 To 4
                cGestDocCuenta(i) = ""
                cGestDocSubcarpeta(i) = ""
                cGestDocContadorImagen(i) = 1
            Next
            F_GDO = Mantenimiento.LeerRegistroNuevo("F_GDO", E_Fich, {"CODGDO", 1})
            If F_GDO.Count > 0 Then
                If F_GDO.Contains("CARGDO") Then cGestDocCarpetaArchivos = CStr(F_GDO("CARGDO"))
                ' Covers slots 0–4 with columns CU1GDO–CU5GDO, CA1GDO–CA5GDO and CO1GDO–CO5GDO.
                ' The same names are written back in prc_GrabarGestionDocumental.
                For i As Byte = 0 To 4
                    If F_GDO.Contains("CU" & (i + 1) & "GDO") Then cGestDocCuenta(i) = CStr(F_GDO("CU" & (i + 1) & "GDO"))
                    If F_GDO.Contains("CA" & (i + 1) & "GDO") Then cGestDocSubcarpeta(i) = CStr(F_GDO("CA" & (i + 1) & "GDO"))
                    If F_GDO.Contains("CO" & (i + 1) & "GDO") Then cGestDocContadorImagen(i) = CInt(F_GDO("CO" & (i + 1) & "GDO"))
                Next
            End If
        End If

        If ConfiguracionALeer = eConfiguracionALeer.Todo OrElse ConfiguracionALeer = eConfiguracionALeer.Atajos Then
            'Atajos teclado: Fecha
            cAtajoPosicionarFecha = CInt(coleccion.ItemDef("EntradaApuntesAtajoPosicionarFecha" & Sesion.Usuario.cCodigo, eEntradaApuntes.AltInicio))
            cAtajoPosicionarAsiento = CInt(coleccion.ItemDef("EntradaApuntesAtajoPosicionarAsiento" & Sesion.Usuario.cCodigo, eEntradaApuntes.AltFin))
            cAtajoCrearNuevo = CInt(coleccion.ItemDef("EntradaApuntesAtajoCrearNuevo" & Sesion.Usuario.cCodigo, eEntradaApuntes.AvPág))
        End If
    End Sub

    ''' <summary>
    ''' Reads only the requested section and does not fill the label dictionaries. Fields of the
    ''' other sections keep their type defaults (0 or Nothing).
    ''' </summary>
    Public Sub New(ConfiguracionALeer As eConfiguracionALeer)
        prc_LeerDatos(ConfiguracionALeer)
    End Sub
    ''' <summary>
    ''' Reads every section before filling the lists. prc_RellenaListas depends on cGestDocUtilizar
    ''' already being loaded.
    ''' </summary>
    Public Sub New()
        prc_LeerDatos(eConfiguracionALeer.Todo)
        prc_RellenaListas()
    End Sub

#End Region

#Region " Funciones "
    ''' <summary>
    ''' Writes the F_CFA and F_GDO records first. It then builds one configuration record per
    ''' setting from the current field values and saves them, so every section is written from the
    ''' fields as they stand. Document counters are not in this collection because they live only in
    ''' F_CFA.
    ''' </summary>
    Public Function fnc_Grabar() As Boolean
        Dim coleccion As New Collection
        Dim coleccionC As New Collection
        Dim coleccionD As New Collection

        'ContadoresDocumentos
        prc_GrabarContadoresDocumentos()
        'GestionDocumental
        prc_GrabarGestionDocumental()

        ' The settings go under the keys prc_LeerDatos reads.
        'IntroduccionAsientos
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesIntrAsiDiarioHabitual", cIntrAsiDiarioHabitual)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesIntrAsiNumAsiAuto", cIntrAsiNumAsiAuto)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesIntrAsiNumAsiAutoCorrelativos", cIntrAsiNumAsiAutoCorrelativos)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesIntrAsiUsarConceptosCliPro", cIntrAsiUsarConceptosCliPro)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesIntrAsiUsarNumeroDocumento", cIntrAsiUsarNumeroDocumento)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesIntrAsiUsarValoresContramoneda", cIntrAsiUsarValoresContramoneda)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesIntrAsiUsarDepartamentos", cIntrAsiUsarDepartamentos)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesIntrAsiRegIVASegunNaturaleza", cIntrAsiRegIVASegunNaturaleza)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesIntrAsiAutomatizarRegAutoFactura", cIntrAsiAutomatizarRegAutoFactura)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesIntrAsiActivarAlInicio", cIntrAsiActivarAlInicio)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesIntrAsiAvisarAsientosDescuadrados", cIntrAsiAvisarAsientosDescuadrados)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesIntrAsiMostrarSaldosTodosDiarios", cIntrAsiMostrarSaldosTodosDiarios)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesIntrAsiRepetirConcepto", cIntrAsiRepetirConcepto)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesIntrAsiRepetirDocumento", cIntrAsiRepetirDocumento)
        'DatosAuxiliares
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesDatAuxVerEstadoPunteo", cDatAuxVerEstadoPunteo)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesDatAuxVerTipoIVAEnlazado", cDatAuxVerTipoIVAEnlazado)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesDatAuxVerRegistroIVAEnlazado", cDatAuxVerRegistroIVAEnlazado)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesDatAuxVerDepartamentoAsignado", cDatAuxVerDepartamentoAsignado)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesDatAuxVerSubdepartamentoAsignado", cDatAuxVerSubdepartamentoAsignado)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesDatAuxVerUsuariosFechaCreacion", cDatAuxVerUsuariosFechaCreacion)
        'AutomatismosCobrosPagos
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesAutCobPagCuentaCaja", cAutCobPagCuentaCaja)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesAutCobPagCuentaBanco", cAutCobPagCuentaBanco)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesAutCobPagMostrarVentanaIntermedia", cAutCobPagMostrarVentanaIntermedia)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesAutCobPagConceptoPredefCliPro", cAutCobPagUsarConceptoPredefFichaCliPro)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesAutCobPagUsarConceptoAsientoGen", cAutCobPagUsarConceptoAsientoGen)
        'ProcesosEnlazados
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesProcesosActivarLibroRepercutido", cProcesosActivarLibroRepercutido)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesProcesosActivarLibroSoportado", cProcesosActivarLibroSoportado)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesProcesosAutomatizacionNumFac", cProcesosAutomatizacionNumFac)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesProcesosEfectosCobrarIntAsi", cProcesosActivarLibroEfeCob)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesProcesosEfectosPagarIntAsi", cProcesosActivarLibroEfePag)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesProcesosActivarLibroInventario", cProcesosActivarLibroInventario)
        'GestionDocumental
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesGestionDoc", cGestDocUtilizar)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesGestDocEscaner", cGestDocEscaner)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesGestDocMostrarVentanaEscaner", cGestDocMostrarVentanaEscaner)
        'Atajos
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesAtajoPosicionarFecha" & Sesion.Usuario.cCodigo, cAtajoPosicionarFecha)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesAtajoPosicionarAsiento" & Sesion.Usuario.cCodigo, cAtajoPosicionarAsiento)
        prc_AñadirConfiguracion(coleccion, "EntradaApuntesAtajoCrearNuevo" & Sesion.Usuario.cCodigo, cAtajoCrearNuevo)

        'Siempre grabamos
        Mantenimiento.prc_GrabarConfiguraciones(coleccionC, E_Fich)
        Mantenimiento.prc_GrabarConfiguraciones(coleccionD, E_Fich)
        ' The function's Boolean result is the result of this last save.
        Return Mantenimiento.prc_GrabarConfiguraciones(coleccion, E_Fich)

    End Function
    ''' <summary>
    ''' Adds one setting to Tabla as the F_CFG record prc_LeerConfiguraciones reads back: a text in
    ''' TEXCFG, anything else as a number in NUMCFG with TIPCFG 0.
    ''' </summary>
    Private Sub prc_AñadirConfiguracion(Tabla As Collection, Codigo As String, Valor As Object)
        Dim Reg As New Collection
        Reg.Add(Codigo, "CODCFG")
        ' A Nothing string fails this TypeOf test and takes the numeric branch, where
        ' CDbl(Nothing) gives 0.
        If TypeOf Valor Is String Then
            Reg.Add(1, "TIPCFG")
            Reg.Add(Valor, "TEXCFG")
        Else
            Reg.Add(0, "TIPCFG")
            ' Integers and enum values are stored as Double. prc_LeerDatos turns them back with
            ' CInt, so EnHaber is saved as 2.0 and read back as 2.
            Reg.Add(CDbl(Valor), "NUMCFG")
        End If
        Tabla.Add(Reg)
    End Sub
    ''' <summary>
    ''' Builds the single F_CFA record keyed CODCFA 1, using the column names prc_LeerDatos reads:
    ''' UCDCFA, NDCCFA, and SC1CFA–SC10CFA with NC1CFA–NC10CFA.
    ''' </summary>
    Private Sub prc_GrabarContadoresDocumentos()
        Dim TipoCol As New Collection
        TipoCol.Add(1, "CODCFA")
        TipoCol.Add(cContDocUsar, "UCDCFA")
        TipoCol.Add(cContDocNumDigitosContadores, "NDCCFA")
        ' Runs over ten slots, matching the size of cContDocSerie and cContDocContador.
        ' Collection.Add throws if a key repeats, and the slot numbers keep each column name
        ' unique.
        For i As Byte = 0 To 9
            TipoCol.Add(cContDocSerie(i), "SC" & (i + 1) & "CFA")
            TipoCol.Add(cContDocContador(i), "NC" & (i + 1) & "CFA")
        Next
        'Actualizar F_CFA
        Dim F_CFA As Collection = Mantenimiento.LeerRegistroNuevo("F_CFA", E_Fich, {"CODCFA", 1})
        ' The record is looked up first. The mode passed to EscribirRegistroNuevo is 2 when a
        ' record with CODCFA 1 exists and 1 when it does not.
        If F_CFA.Count > 0 Then
            Mantenimiento.EscribirRegistroNuevo("F_CFA", TipoCol, 2, E_Fich, True, "CODCFA", 1)
        Else
            Mantenimiento.EscribirRegistroNuevo("F_CFA", TipoCol, 1, E_Fich, True, "CODCFA", 1)
        End If
    End Sub
    ''' <summary>
    ''' Builds the single F_GDO record keyed CODGDO 1 from the folder, the five accounts, the five
    ''' subfolders and the five image counters, using the columns prc_LeerDatos reads.
    ''' </summary>
    Private Sub prc_GrabarGestionDocumental()
        Dim TipoCol As New Collection
        TipoCol.Add(1, "CODGDO")
        TipoCol.Add(cGestDocCarpetaArchivos, "CARGDO")
        ' Fixed at slots 0–4, the same range the read loop uses.
        For i As Byte = 0 To 4
            TipoCol.Add(cGestDocCuenta(i), "CU" & (i + 1) & "GDO")
            TipoCol.Add(cGestDocSubcarpeta(i), "CA" & (i + 1) & "GDO")
            TipoCol.Add(cGestDocContadorImagen(i), "CO" & (i + 1) & "GDO")
        Next

        'Actualizar F_GDO
        Dim F_GDO As Collection = Mantenimiento.LeerRegistroNuevo("F_GDO", E_Fich, {"CODGDO", 1})
        ' Uses the same existence check as prc_GrabarContadoresDocumentos: mode 2 when the CODGDO
        ' 1 record exists, mode 1 otherwise.
        If F_GDO.Count > 0 Then
            Mantenimiento.EscribirRegistroNuevo("F_GDO", TipoCol, 2, E_Fich, True, "CODGDO", 1)
        Else
            Mantenimiento.EscribirRegistroNuevo("F_GDO", TipoCol, 1, E_Fich, True, "CODGDO", 1)
        End If
    End Sub

#End Region

End Class
