' Works out which special client configuration applies to the installation, and lists those
' configurations by code and name. fnc_LeerRegClienteEspecial reads the first line of Registro.ini
' from the folder in VariablesGenerales.UbiArch and turns that exact text into an eClienteEspecial
' value, falling back to NINGUNO. fnc_LlenaComboCliEspeciales and fnc_NombreCliEspeciales work
' only from the enum itself, so they list or name every member, including members the file lookup
' never returns. The three functions share no state, and each call reads the file or the enum
' again.
Imports System.IO

Public Module ModuleClienteEspecial
    ''' <summary>
    ''' Constantes para los diferentes clientes
    ''' </summary>
    Public Enum eClienteEspecial
        ''' <summary>
        ''' Value 0 is what fnc_LeerRegClienteEspecial returns when the file is missing, empty or
        ''' holds unknown text, because its result variable is never assigned in those cases and an
        ''' enum variable starts at 0. Values run without gaps from 0 to 146, and
        ''' fnc_LlenaComboCliEspeciales depends on each being distinct.
        ''' </summary>
        NINGUNO = 0
        ''' <summary>
        ''' No Case label in fnc_LeerRegClienteEspecial gives this value, so reading Registro.ini
        ''' never produces it.
        ''' </summary>
        UTILIZAR_RUTA_DATOS_LOCAL = 1
        RALLATRO = 2
        JALSAREL = 3
        BRAREVIO = 4
        INOXIDABLESMAIPEZ = 5
        ACTUALIZAR_CONTADOR = 6
        WELROREX = 7
        FRUITS = 8
        CYNENEX = 9
        EVTETEC = 10
        VALTERIO = 11
        ZALDARIX = 12
        TAHONA = 13
        ELECTRODOMESTICOS_WELBELOR = 14
        SAHYMADRID = 15
        VALDEVEX = 16
        OBVATO = 17
        CALVOTIX = 18
        QUALALOR = 19
        PELBEVEX = 20
        DRATANIA = 21
        ELRINEX = 22
        CYTALIO = 23
        ELRIREN = 24
        TELVOTRA = 25
        QUARARIA = 26
        OBROREN = 27
        MIDATRA = 28
        LANRANEX = 29
        PRIVIDEX = 30
        CALREVO = 31
        ELROTRO = 32
        COMERCIALVALERA = 33
        DALTEZO = 34
        SOLTAREL = 35
        RALROBEX = 36
        WELLEREX = 37
        CYLALIA = 38
        DORLEDEX = 39
        QUANEVIA = 40
        ''' <summary>
        ''' Unlike most members, this one is selected by descriptive text in the file, "CLIENTE IVA
        ''' PROPORCIONAL", rather than by a name. fnc_NombreCliEspeciales returns "IVAPROPORCIONAL"
        ''' for it, so the name and the file text are not interchangeable.
        ''' </summary>
        IVAPROPORCIONAL = 41
        IXNOBEX = 42
        LORVAVEX = 43
        ''' <summary>
        ''' This member and the next one are selected by two labels where one is the other plus an
        ''' extra word. Because matching compares the whole line, the shorter text never selects the
        ''' longer one's code.
        ''' </summary>
        TALNEREXFAC = 44
        TALNEREX = 45
        IXTETRO = 46
        CARRION = 47
        DRAVADOR = 48
        MARISCOSDALNENOR = 49
        MILEREL = 50
        RALRERO = 51
        MIMEVEL = 52
        PESCADOSVELREDOR = 53
        CYTATIA = 54
        BUENOSAIRES = 55
        SYRITO = 56
        LANBEBEX = 57
        VELROZA = 58
        JALVOVIA = 59
        MIVIVO = 60
        BELROMEX = 61
        MIVIVIK = 62
        ARCOS = 63
        ''' <summary>
        ''' No Case label gives this value, so it appears only through the enum-based functions.
        ''' </summary>
        PUNTOVERDE = 64
        MARRO = 65
        ANCORA = 66
        NORDATOR = 67
        CYTENIA = 68
        BELVOLOR = 69
        KERNEL = 70
        GRB = 71
        OBLALOR = 72
        CALTAZA = 73
        ABRASIVOS = 74
        OBRATRA = 75
        CALBENIA = 76
        CYBEVEL = 77
        GARNONIA = 78
        IXDATO = 79
        PROPIMPRESORA = 80
        BRIREZO = 81
        SUPLIDOS = 82
        SOLTEVIK = 83
        MELLERIX = 84
        VALVOLIN = 85
        RENREVEX = 86
        EXCEL = 87
        GSM = 88
        RODILLOS = 89
        DRAVIVIK = 90
        CALSAREX = 91
        CARWASH = 92
        ELHUECO = 93
        SORBETERIA = 94
        OBNONO = 95
        ZENTEZO = 96
        GARTATEC = 97
        EVREREL = 98
        VELVIREL = 99
        LANVONIA = 100
        FENSARIO = 101
        LANSARIO = 102
        GASOLINERA = 103
        PRIDATOR = 104
        ''' <summary>
        ''' This member and CAI2 are selected by two labels that differ only in the periods of the
        ''' abbreviation. That is enough to give different codes, because the comparison is exact.
        ''' </summary>
        CAI = 105
        CAI2 = 106
        SELECCION = 107
        CARRILLO = 108
        INFOGRAFIA = 109
        MULTISER = 110
        REPARACION2 = 111
        GRACIA = 112
        MIVILIA = 113
        ZARCO = 114
        BELRINO = 115
        PELTARO = 116
        DALNETIX = 117
        WELDATEC = 118
        NORTEVO = 119
        LORVATIX = 120
        GABI = 121
        BELROVO = 122
        MELVETO = 123
        WELROREX2 = 124
        GARRALIA = 125
        DORVONIA = 126
        EXTINCION = 127
        RALNOREN = 128
        CALDATRA = 129
        DRATANEX = 130
        DORDAVIA = 131
        FENSAFEN = 132
        DOBLECLICK = 133
        GALLEGO = 134
        RENREVO = 135
        RENVEREL = 136
        ALSA = 137
        VALVIVEX = 138
        CHACINERIAS = 139
        CALROLOR = 140
        SSILVESTRES = 141
        MINOVEX = 142
        ELRINCONMAGICO = 143
        ALRANEX = 144
        MALVASIA = 145
        ''' <summary>
        ''' This is the last member, and together with the three before it, it has no Case label in
        ''' the lookup. When adding a member, give it a new value. A reused value would make
        ''' fnc_LlenaComboCliEspeciales try to add the same key twice, which makes Dictionary.Add
        ''' throw.
        ''' </summary>
        RECUPERACIONESVELTAVIK = 146

    End Enum
    ''' <summary>
    ''' Returns the client code chosen by the first line of Registro.ini. It checks that the file
    ''' exists, reads at most one line, and compares it against the fixed labels below. Any path
    ''' that leaves NombreCliente as "" or unmatched returns NINGUNO, so callers always get a
    ''' defined member rather than an error when the file is absent or unrecognised.
    ''' </summary>
    Public Function fnc_LeerRegClienteEspecial() As eClienteEspecial
        'Añadido que lea del registro el cliente que es 
        Dim NombreCliente As String = ""

        ' The file name is appended directly to UbiArch, so UbiArch must already end with a path
        ' separator for this to point inside that folder.
        Dim sFile As String = VariablesGenerales.UbiArch & "Registro.ini"

        ' A missing file is not an error here. NombreCliente stays "", which matches no label, and
        ' the result is NINGUNO.
        If File.Exists(sFile) Then
            ' Passing True lets the reader detect a byte order mark and use the encoding it marks.
            ' Without one, it falls back to the system's default ANSI code page, which decides how
            ' accented letters such as Ñ or Ó in the labels are read.
            Dim fs = New StreamReader(sFile, System.Text.Encoding.Default, True)
            Dim lectura As String
            ' Peek returns -1 for a zero-length file, so ReadLine is skipped and the name stays
            ' "".
            If fs.Peek <> -1 Then
                ' Only the first line counts, and any later lines are ignored. ReadLine strips the
                ' line break but keeps trailing spaces, so "SELECCION " with a space would not
                ' match "SELECCION".
                lectura = fs.ReadLine()
                ' A blank first line leaves NombreCliente as "", which falls through to NINGUNO
                ' just like a missing file.
                If Not String.IsNullOrEmpty(lectura) Then
                    NombreCliente = lectura
                End If
            End If
            ' The reader is closed before the lookup, so the file is not held open during the rest
            ' of the method.
            fs.Close()
        End If

        ' Left without an initializer on purpose. It holds 0, which is NINGUNO, unless a Case
        ' below assigns it.
        Dim ClienteEspecial As eClienteEspecial


        ' The whole line must equal a label. With the default Option Compare Binary, the match is
        ' case-sensitive and an added space or different punctuation, as in "BUENOSAIRES,S.A."
        ' versus "BUENOSAIRES, S.A.", falls through to NINGUNO. Several names share one code, for
        ' example three map to ZARCO and three to RALNOREN. A label repeated later would never be
        ' reached, because the first matching Case wins.
        Select Case NombreCliente
            ' This name and "RALLATRO" below both give RALLATRO, so either text in the file
            ' behaves the same.
            Case "SISTEMAS MULTIMEDIA Y DE GESTION, S.L."
                ClienteEspecial = eClienteEspecial.RALLATRO
            Case "RALLATRO"
                ClienteEspecial = eClienteEspecial.RALLATRO
            Case "MAS QUE EUROS"
                ClienteEspecial = eClienteEspecial.JALSAREL
            Case "INICIATIVAS APLICADAS, S.L."
                ClienteEspecial = eClienteEspecial.BRAREVIO
            Case "INOXIDABLES VELRELIA, S.L."
                ClienteEspecial = eClienteEspecial.INOXIDABLESMAIPEZ
            Case "Obnotra Network Solutions, S.L."
                ClienteEspecial = eClienteEspecial.ACTUALIZAR_CONTADOR
            Case "TOMAS ELIAS VIDAL ROCA"
                ClienteEspecial = eClienteEspecial.WELROREX
            Case "FRUITS OF LIFE PARA LA RESTAURACION, S.L."
                ClienteEspecial = eClienteEspecial.FRUITS
            Case "CYNENEX, S.L."
                ClienteEspecial = eClienteEspecial.CYNENEX
            Case "REPARTOS IVAN OSORIO"
                ClienteEspecial = eClienteEspecial.EVTETEC
            Case "VALTERIO EUROPE"
                ClienteEspecial = eClienteEspecial.VALTERIO
            Case "ZALDARIX ABAD MONTOYA, S.L."
                ClienteEspecial = eClienteEspecial.ZALDARIX
            Case "TAHONA LA ESPIGA DE ORO, C.B."
                ClienteEspecial = eClienteEspecial.TAHONA
            Case "ELECTRODOMESTICOS WELBELOR"
                ClienteEspecial = eClienteEspecial.ELECTRODOMESTICOS_WELBELOR
            Case "PRINEVEX MADRID, S.A."
                ClienteEspecial = eClienteEspecial.SAHYMADRID
            Case "VALDEVEX"
                ClienteEspecial = eClienteEspecial.VALDEVEX
            Case "TROFEOS Y MEDALLAS DEPORTIVAS, S.L."
                ClienteEspecial = eClienteEspecial.OBVATO
            Case "CALVOTIX"
                ClienteEspecial = eClienteEspecial.CALVOTIX
            Case "QUALALOR"
                ClienteEspecial = eClienteEspecial.QUALALOR
            Case "LABORATORIOS PELBEVEX"
                ClienteEspecial = eClienteEspecial.PELBEVEX
            Case "DRATANIA, S.L."
                ClienteEspecial = eClienteEspecial.DRATANIA
            Case "CONGELA, REFRIGERA Y CONSERVA, S.L."
                ClienteEspecial = eClienteEspecial.ELRINEX
            Case "AUTOLAVADO CARTES"
                ClienteEspecial = eClienteEspecial.CYTALIO
            Case "PANADERIA DARIO"
                ClienteEspecial = eClienteEspecial.ELRIREN
            Case "DS COLOR"
                ClienteEspecial = eClienteEspecial.TELVOTRA
            Case "BRUNO NIETO SALAS"
                ClienteEspecial = eClienteEspecial.QUARARIA
            Case "OBROREN"
                ClienteEspecial = eClienteEspecial.OBROREN
            Case "MIDATRA"
                ClienteEspecial = eClienteEspecial.MIDATRA
            Case "LANRANEX, S.L."
                ClienteEspecial = eClienteEspecial.LANRANEX
            Case "RAMIRO SOTO BAEZ"
                ClienteEspecial = eClienteEspecial.PRIVIDEX
            Case "HUGO PEÑALVER E HIJOS"
                ClienteEspecial = eClienteEspecial.CALREVO
            Case "JG INTERNACIONAL, S.A."
                ClienteEspecial = eClienteEspecial.ELROTRO
            Case "COMERCIAL OBLENIX ALACANT, S.L."
                ClienteEspecial = eClienteEspecial.COMERCIALVALERA
            Case "MARTINEZ DIAZ, S.A."
                ClienteEspecial = eClienteEspecial.DALTEZO
            Case "CYO GLOBAL MEDIA, S.L."
                ClienteEspecial = eClienteEspecial.SOLTAREL
            Case "RALROBEX Y OLIVERA"
                ClienteEspecial = eClienteEspecial.RALROBEX
            Case "GRUPO AIR LLAMA"
                ClienteEspecial = eClienteEspecial.WELLEREX
            Case "DE GAMA ALTA RESTAURACION, S.A."
                ClienteEspecial = eClienteEspecial.CYLALIA
            Case "TESTERA ARIAS, C.B."
                ClienteEspecial = eClienteEspecial.DORLEDEX
            Case "QUANEVIA"
                ClienteEspecial = eClienteEspecial.QUANEVIA
            ' A label that names a behaviour instead of a client. Writing this text in the file
            ' turns on IVAPROPORCIONAL regardless of who the client is.
            Case "CLIENTE IVA PROPORCIONAL"
                ClienteEspecial = eClienteEspecial.IVAPROPORCIONAL
            Case "IXNOBEX, S.L."
                ClienteEspecial = eClienteEspecial.IXNOBEX
            Case "SERGIO IVARS MOLL"
                ClienteEspecial = eClienteEspecial.LORVAVEX
            Case "TALNEREX ESPAÑA FACTURACIÓN"
                ClienteEspecial = eClienteEspecial.TALNEREXFAC
            Case "TALNEREX ESPAÑA"
                ClienteEspecial = eClienteEspecial.TALNEREX
            Case "DISTRIBUCIONES DE BEBIDAS PEREZ Y OSUNA S,L."
                ClienteEspecial = eClienteEspecial.IXTETRO
            Case "PABLO ESTRADA"
                ClienteEspecial = eClienteEspecial.CARRION
            Case "RODRIGO LUNA PASTOR"
                ClienteEspecial = eClienteEspecial.DRAVADOR
            Case "MARISCOS DALNENOR, S.A."
                ClienteEspecial = eClienteEspecial.MARISCOSDALNENOR
            Case "EXPO YRIS, S.L."
                ClienteEspecial = eClienteEspecial.MILEREL
            Case "MARIO BLASCO 1999"
                ClienteEspecial = eClienteEspecial.RALRERO
            Case "EXCLUSIVAS HERMANOS HARO"
                ClienteEspecial = eClienteEspecial.MIMEVEL
            Case "PESCADOS VELREDOR"
                ClienteEspecial = eClienteEspecial.PESCADOSVELREDOR
            Case "CYTATIA, S.L."
                ClienteEspecial = eClienteEspecial.CYTATIA
            Case "BUENOSAIRES,S.A."
                ClienteEspecial = eClienteEspecial.BUENOSAIRES
            Case "SYRITO"
                ClienteEspecial = eClienteEspecial.SYRITO
            Case "TRASPASO MICROLAB"
                ClienteEspecial = eClienteEspecial.LANBEBEX
            Case "VELROZA & CUELLAR, S.L."
                ClienteEspecial = eClienteEspecial.VELROZA
            Case "CREACIONES JALVOVIA, S.L."
                ClienteEspecial = eClienteEspecial.JALVOVIA
            Case "ELOY QUINTANA RIVAS"
                ClienteEspecial = eClienteEspecial.MIVIVO
            Case "BELROMEX SAT S.L."
                ClienteEspecial = eClienteEspecial.BELROMEX
            Case "LEGNA VALLES 2004, S.L."
                ClienteEspecial = eClienteEspecial.MIVIVIK
            Case "GASPAR IBARRA LOZA"
                ClienteEspecial = eClienteEspecial.ARCOS
            Case "INSTALACIONES Y MONTAJES ELECTRICOS MARRO, S.L."
                ClienteEspecial = eClienteEspecial.MARRO
            Case "EFECTOS NAVALES ANCORA VIGO, S.L."
                ClienteEspecial = eClienteEspecial.ANCORA
            Case "NORDATOR SUMINISTROS, S.L."
                ClienteEspecial = eClienteEspecial.NORDATOR
            Case "SUMINISTROS TEXTILES CYTENIA"
                ClienteEspecial = eClienteEspecial.CYTENIA
            Case "BELVOLOR, S.L."
                ClienteEspecial = eClienteEspecial.BELVOLOR
            Case "KERNEL, S.L."
                ClienteEspecial = eClienteEspecial.KERNEL
            Case "GRB INFORMATION, S.L."
                ClienteEspecial = eClienteEspecial.GRB
            Case "GRUPO OBLALOR, S.L."
                ClienteEspecial = eClienteEspecial.OBLALOR
            Case "CALTAZA"
                ClienteEspecial = eClienteEspecial.CALTAZA
            Case "ABRASIVOS GRANADA, S.L."
                ClienteEspecial = eClienteEspecial.ABRASIVOS
            Case "ADELA FUSTER PONS"
                ClienteEspecial = eClienteEspecial.OBRATRA
            Case "CALBENIA ASESORES, C.B."
                ClienteEspecial = eClienteEspecial.CALBENIA
            Case "CYBEVEL, S.A."
                ClienteEspecial = eClienteEspecial.CYBEVEL
            Case "VICENTE ARIZA POU"
                ClienteEspecial = eClienteEspecial.GARNONIA
            Case "IXDATO ILUMINACION, S.L."
                ClienteEspecial = eClienteEspecial.IXDATO
            Case "PROPIEDADES IMPRESORA"
                ClienteEspecial = eClienteEspecial.PROPIMPRESORA
            Case "R. CABLE Y TELECOMUNICACIONES GALICIA, S.A"
                ClienteEspecial = eClienteEspecial.BRIREZO
            Case "ROSARIO LLULL MAS"
                ClienteEspecial = eClienteEspecial.SUPLIDOS
            ' The literal word "SUPLIDOS" and the personal name on the Case above both give
            ' SUPLIDOS.
            Case "SUPLIDOS"
                ClienteEspecial = eClienteEspecial.SUPLIDOS
            Case "SOLTEVIK"
                ClienteEspecial = eClienteEspecial.SOLTEVIK
            Case "FELIPE OLMO SAEZ"
                ClienteEspecial = eClienteEspecial.MELLERIX
            Case "EME PREVENCION, S.L."
                ClienteEspecial = eClienteEspecial.VALVOLIN
            Case "COMERCIAL RENREVEX, S.L."
                ClienteEspecial = eClienteEspecial.RENREVEX
            ' This label and "PROPIEDADES IMPRESORA" and "SELECCION" name functions rather than
            ' clients, so one installation can select these modes through the same file line.
            Case "IMPORTACION EXCEL"
                ClienteEspecial = eClienteEspecial.EXCEL
            Case "G.S.M. HOTELES, S.A."
                ClienteEspecial = eClienteEspecial.GSM
            Case "RODILLOS, S.L."
                ClienteEspecial = eClienteEspecial.RODILLOS
            Case "MARMOLES ROTA, S.L."
                ClienteEspecial = eClienteEspecial.DRAVIVIK
            Case "NOVA PESCA"
                ClienteEspecial = eClienteEspecial.CALSAREX
            Case "CAR WASH CAFE, S.L."
                ClienteEspecial = eClienteEspecial.CARWASH
            Case "EL HUECO"
                ClienteEspecial = eClienteEspecial.ELHUECO
            Case "GALLATIX CANARIA TINERFEÑA, S.L."
                ClienteEspecial = eClienteEspecial.SORBETERIA
            Case "OBNONO, S.L."
                ClienteEspecial = eClienteEspecial.OBNONO
            Case "ZENTEZO, S.L."
                ClienteEspecial = eClienteEspecial.ZENTEZO
            Case "ALBERTO CRUZ PEIRO"
                ClienteEspecial = eClienteEspecial.GARTATEC
            Case "EVREREL TRADING, S.L."
                ClienteEspecial = eClienteEspecial.EVREREL
            Case "GRUPO VELVIREL"
                ClienteEspecial = eClienteEspecial.VELVIREL
            Case "LANVONIA MONTAJES ELECTRICOS, S.A."
                ClienteEspecial = eClienteEspecial.LANVONIA
            Case "ISMAEL BERMEJO TUR"
                ClienteEspecial = eClienteEspecial.FENSARIO
            Case "GONZALEZ PALACIOS E HIJOS, S.A."
                ClienteEspecial = eClienteEspecial.LANSARIO
            Case "ESTACIÓN DE SEVICIOS ZENVILIN"
                ClienteEspecial = eClienteEspecial.GASOLINERA
            Case "PRIDATOR"
                ClienteEspecial = eClienteEspecial.PRIDATOR
            ' The next Case differs from this one only by periods, yet gives CAI2 instead of CAI.
            ' A file that writes the abbreviation with periods gets the other code.
            Case "Traspaso contable CAI"
                ClienteEspecial = eClienteEspecial.CAI
            Case "Traspaso contable C.A.I."
                ClienteEspecial = eClienteEspecial.CAI2
            Case "SELECCION"
                ClienteEspecial = eClienteEspecial.SELECCION
            Case "JAIME SEVILLA COLL"
                ClienteEspecial = eClienteEspecial.CARRILLO
            Case "INFOGRAFIA DEL MEDITERRANEO, S.L"
                ClienteEspecial = eClienteEspecial.INFOGRAFIA
            Case "MULTISERVICIOS ANDALUCIA, S.L."
                ClienteEspecial = eClienteEspecial.MULTISER
            Case "S.A.T. 2"
                ClienteEspecial = eClienteEspecial.REPARACION2
            Case "SUMINISTROS EUGENIO ROIG"
                ClienteEspecial = eClienteEspecial.GRACIA
            Case "ARTES GRAFICAS MIVILIA, S.A."
                ClienteEspecial = eClienteEspecial.MIVILIA
            Case "NICOLAS HIDALGO FERRER"
                ClienteEspecial = eClienteEspecial.ZARCO
            ' A two-character label. It matches only when the whole first line is exactly "3D",
            ' not a longer name that starts with it.
            Case "3D"
                ClienteEspecial = eClienteEspecial.ZARCO
            Case "DISTRIBUCIONES EXCLUISVAS BELRINO, S.L."
                ClienteEspecial = eClienteEspecial.BELRINO
            Case "RECAMBIOS CARO CABEZAS, S.L."
                ClienteEspecial = eClienteEspecial.PELTARO
            Case "DALNETIX PAN, S.L."
                ClienteEspecial = eClienteEspecial.DALNETIX
            Case "TALLERES RUIZ LARA, S.L."
                ClienteEspecial = eClienteEspecial.WELDATEC
            Case "OSCAR MEDINA GIL"
                ClienteEspecial = eClienteEspecial.NORTEVO
            Case "TALLERES MORA, S.L."
                ClienteEspecial = eClienteEspecial.LORVATIX
            ' The generic word "VEHICULOS" gives the same code as the Case above, so either text
            ' selects LORVATIX.
            Case "VEHICULOS"
                ClienteEspecial = eClienteEspecial.LORVATIX
            Case "ARTURO CALVO SANZ"
                ClienteEspecial = eClienteEspecial.GABI
            Case "BELROVO, S.L."
                ClienteEspecial = eClienteEspecial.BELROVO
            Case "RADIADORES WELTABEX, S.L."
                ClienteEspecial = eClienteEspecial.MELVETO
            Case "ENRIQUE BOSCH VERA"
                ClienteEspecial = eClienteEspecial.WELROREX2
            Case "GARRALIA"
                ClienteEspecial = eClienteEspecial.GARRALIA
            Case "TECNICAS HIDRAULICAS REUNIDAS, S.L."
                ClienteEspecial = eClienteEspecial.DORVONIA
            Case "D & J EXTINCION, S.L."
                ClienteEspecial = eClienteEspecial.EXTINCION
            Case "RALNOREN, S.L."
                ClienteEspecial = eClienteEspecial.RALNOREN
            Case "BAZAR KARIM SAIDI"
                ClienteEspecial = eClienteEspecial.RALNOREN
            Case "AISLAMIENTOS JAVIER, S.L."
                ClienteEspecial = eClienteEspecial.CALDATRA
            Case "DRATANEX"
                ClienteEspecial = eClienteEspecial.DRATANEX
            Case "LEANDRO SUAREZ Y SOBRINOS"
                ClienteEspecial = eClienteEspecial.ZARCO
            Case "GONZALO REQUENA ORTIZ"
                ClienteEspecial = eClienteEspecial.DORDAVIA
            Case "RAFAEL CANO MIRO"
                ClienteEspecial = eClienteEspecial.RALNOREN
            Case "FENSAFEN, S.L."
                ClienteEspecial = eClienteEspecial.FENSAFEN
            Case "DOBLE CLICK INFORMATICA 2000, S.L."
                ClienteEspecial = eClienteEspecial.DOBLECLICK
            Case "GALLEGO OBBETRA HERMANOS, S.A."
                ClienteEspecial = eClienteEspecial.GALLEGO
            Case "RENREVO, S.L."
                ClienteEspecial = eClienteEspecial.RENREVO
            Case "RENVEREL"
                ClienteEspecial = eClienteEspecial.RENVEREL
            Case "ALSA INFORMATICA"
                ClienteEspecial = eClienteEspecial.ALSA
            Case "VALVIVEX S.L."
                ClienteEspecial = eClienteEspecial.VALVIVEX
            Case "CHANICERIAS EXTREMEÑAS, S.L."
                ClienteEspecial = eClienteEspecial.CHACINERIAS
            Case "MARCOS VILA UGARTE"
                ClienteEspecial = eClienteEspecial.CALROLOR
            Case "SEMILLAS SILVESTRES, S.L."
                ClienteEspecial = eClienteEspecial.SSILVESTRES
            Case "MINOVEX"
                ClienteEspecial = eClienteEspecial.MINOVEX
        End Select
        ' For example, an empty Registro.ini never reaches a Case, so 0 is returned and a caller
        ' comparing with eClienteEspecial.NINGUNO finds it equal.
        Return ClienteEspecial
    End Function

    ''' <summary>
    ''' Builds a code-to-name dictionary with one entry per enum member, 147 in all from 0 to 146,
    ''' for a list or combo to bind to. It pairs the arrays from Enum.GetNames and Enum.GetValues by
    ''' index. Both return members in the same order, sorted by value, so entry i of one describes
    ''' entry i of the other.
    ''' </summary>
    Public Function fnc_LlenaComboCliEspeciales() As Dictionary(Of Integer, String)

        Dim nFila As Integer
        Dim Texto As String
        Dim Codigo As Integer
        Dim ClientesEspeciales() As String = [Enum].GetNames(GetType(eClienteEspecial))
        ' GetValues returns an array of the enum type. Here it is stored as Integer() so the codes
        ' can serve directly as dictionary keys.
        Dim ClientesEspecialesCod() As Integer = [Enum].GetValues(GetType(eClienteEspecial))
        Dim ClientesEspecialesDic As New Dictionary(Of Integer, String)

        ' UBound gives the last index, so the loop runs from 0 to 146 inclusive and covers every
        ' member once.
        For nFila = 0 To UBound(ClientesEspeciales)
            Texto = ClientesEspeciales(nFila)
            Codigo = ClientesEspecialesCod(nFila)

            ' Example trace: at nFila = 6 the pair added is key 6 with text "ACTUALIZAR_CONTADOR".
            ' Add throws ArgumentException on a repeated key, so every member must keep a distinct
            ' value.
            ClientesEspecialesDic.Add(Codigo, Texto)
        Next
        Return ClientesEspecialesDic
    End Function
    ''' <summary>
    ''' Returns the identifier of the given member, for example "IVAPROPORCIONAL" for value 41. This
    ''' is the enum name, not the text used in Registro.ini. Enum.GetName returns Nothing for a
    ''' number that is not a defined member, such as 200 cast to the enum, so callers showing the
    ''' result should allow for that.
    ''' </summary>
    Public Function fnc_NombreCliEspeciales(ClienteEspecial As eClienteEspecial) As String
        Dim NombreCliEsp As String
        NombreCliEsp = [Enum].GetName(GetType(eClienteEspecial), ClienteEspecial)


        Return NombreCliEsp
    End Function

End Module
