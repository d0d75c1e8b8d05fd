' Two independent helpers with no shared state. The first builds a fixed lookup of street-type
' entries keyed by integer. The second is called once per rate slot of a record and adds that
' slot's amounts into totals the caller owns. The caller keeps those totals across calls and reads
' them once every record has been processed. Option Strict Off is required because each Reg(...)
' value is an Object, and the code adds and compares these values late-bound against Decimal and
' Integer values.
Option Strict Off
Option Explicit On

Imports alnoMex_NetTxt2012.NetTxt
Imports C1.Win.C1FlexGrid
Imports DraraVel.FuncionesComunesForm

Partial Public Module Rutinas

    ''' <summary>
    ''' Returns a new dictionary of 312 entries with keys running from 0 to 311. Each value packs an
    ''' abbreviation and a full name into one string, separated by " - ". A caller that needs just
    ''' one of the two parts has to split the string.
    ''' </summary>
    Public Function fnc_ListaTiposViaINE() As Dictionary(Of Integer, String)

        ' A new instance is built on every call, so a caller may change the returned dictionary
        ' without affecting later calls.
        Dim Lista As New Dictionary(Of Integer, String)
        With Lista
            ' Keys are consecutive integers given in insertion order. A caller that stores or
            ' transmits the integer depends on this order staying exactly as written, so a new
            ' entry inserted mid-list would shift every key after it.
            .Add(0, "ACCE - ACCES")
            .Add(1, "ACCES - ACCESO")
            .Add(2, "ACEQ - ACEQUIA")
            .Add(3, "ACERA - ACERA")
            .Add(4, "ALAM - ALAMEDA")
            .Add(5, "ALDAP - ALDAPA")
            .Add(6, "ALDEA - ALDEA")
            .Add(7, "ALQUE - ALQUERIA")
            .Add(8, "ALTO - ALTO")
            .Add(9, "ANDAD - ANDADOR")
            .Add(10, "ANGTA - ANGOSTA")
            ' The abbreviation part does not identify an entry by itself: keys 11 and 12 both
            ' start with "APDRO" but have different names. Only the integer key identifies one
            ' entry.
            .Add(11, "APDRO - APEADEIRO")
            .Add(12, "APDRO - APEADERO")
            .Add(13, "APTES - APARTAMENTS")
            .Add(14, "APTOS - APARTAMENTOS")
            .Add(15, "ARB - ARBOLEDA")
            .Add(16, "ARRAL - ARRABAL")
            .Add(17, "ARREK - ERREKA")
            .Add(18, "ARRY - ARROYO")
            .Add(19, "ATAJO - ATAJO")
            .Add(20, "ATAL - ATALL")
            .Add(21, "ATALL - ATALLO")
            .Add(22, "ATZUC - ATZUCAT")
            .Add(23, "AUTO - AUTOPISTA")
            .Add(24, "AUTOV - AUTOVIA")
            .Add(25, "AUZO - AUZO")
            .Add(26, "AUZOT - AUZOTEGI")
            .Add(27, "AUZUN - AUZUNEA")
            .Add(28, "AVDA - AVENIDA")
            .Add(29, "AVGDA - AVINGUDA")
            .Add(30, "BALNR - BALNEARIO")
            .Add(31, "BARDA - BARRIADA")
            .Add(32, "BARRI - BARRI")
            .Add(33, "BARRO - BARRIO")
            .Add(34, "BDA - BAIXADA")
            .Add(35, "BELNA - BELENA")
            .Add(36, "BIDE - BIDE")
            .Add(37, "BIDEB - BIDEBIETA")
            .Add(38, "BJADA - BAJADA")
            .Add(39, "BLOC - BLOC")
            .Add(40, "BLQUE - BLOQUE")
            .Add(41, "BQLLO - BARRANQUIL")
            .Add(42, "BRANC - BARRANCO")
            .Add(43, "BRZAL - BRAZAL")
            .Add(44, "BSRIA - BASERRIA")
            .Add(45, "BULEV - BULEVAR")
            .Add(46, "CALLE - CALLE")
            ' Some abbreviations contain periods, such as "C.H.", "C.N." and "C.V.". Any parser
            ' that splits on "." instead of " - " would cut these entries apart.
            .Add(47, "C.H. - CMNO HONDO")
            .Add(48, "C.N. - CMNO NUEVO")
            .Add(49, "C.V. - CMNO VIEJO")
            .Add(50, "CAMI - CAMI")
            .Add(51, "CAMIN - CAMIN")
            .Add(52, "CAMPA - CAMPA")
            .Add(53, "CAMPG - CAMPING")
            .Add(54, "CAMPO - CAMPO")
            .Add(55, "CANAL - CANAL")
            .Add(56, "CANT - CANTON")
            .Add(57, "CANTI - CANTINA")
            .Add(58, "CANTO - CANTO")
            .Add(59, "CANTR - CANTERA")
            .Add(60, "CARRA - CARRERADA")
            .Add(61, "CARRE - CARRER")
            .Add(62, "CARRY - CARRERANY")
            .Add(63, "CASA - CASA")
            .Add(64, "CBTIZ - COBERTIZO")
            .Add(65, "CCVCN - CIRCUNVALACION")
            .Add(66, "CERRO - CERRO")
            .Add(67, "CHLET - CHALET")
            .Add(68, "CINT - CINTURO")
            ' "CINT" appears twice, at keys 68 and 69. A reverse lookup by abbreviation returns
            ' whichever of the two it meets first.
            .Add(69, "CINT - CINTURON")
            .Add(70, "CINY - CINYELL")
            .Add(71, "CJLA - CALLEJUELA")
            .Add(72, "CJTO - CONJUNTO")
            .Add(73, "CLEYA - CALEYA")
            .Add(74, "CLLJA - CALLEJA")
            .Add(75, "CLLON - CALLEJON")
            .Add(76, "CLLZO - CALLIZO")
            .Add(77, "CMNET - CAMINET")
            .Add(78, "CMNO - CAMINO")
            .Add(79, "CMÑO - CAMIÑO")
            .Add(80, "CÑADA - CAÑADA")
            .Add(81, "CNLLA - CANELLA")
            .Add(82, "CNVT - CONVENT")
            .Add(83, "CNVTO - CONVENTO")
            .Add(84, "COL - COLONIA")
            .Add(85, "COMPJ - COMPLEJO")
            .Add(86, "COOP - COOPERATIVA")
            .Add(87, "COSTA - COSTA")
            .Add(88, "COSTE - COSTERA")
            .Add(89, "CRA - CARRERA")
            .Add(90, "CRCRO - CRUCEIRO")
            .Add(91, "CRO - CARRERO")
            .Add(92, "CRRAL - CORRAL")
            .Add(93, "CRRAL - CORRALO")
            .Add(94, "CRRCI - CORREDORCILLO")
            .Add(95, "CRRDA - CORREDOIRA")
            .Add(96, "CRRDE - CORREDERA")
            .Add(97, "CRRDO - CORREDOR")
            .Add(98, "CRRIL - CARRIL")
            .Add(99, "CRRLO - CORRALILLO")
            .Add(100, "CRROL - CORRIOL")
            .Add(101, "CRTIL - CARRETIL")
            .Add(102, "CRTJO - CORTIJO")
            .Add(103, "CSRIO - CASERIO")
            .Add(104, "CSTAN - COSTANILLA")
            .Add(105, "CTRA - CARRETERA")
            .Add(106, "CTRIN - CARRETERIN")
            .Add(107, "CUADR - CUADRA")
            .Add(108, "CUEVA - CUEVA/S")
            .Add(109, "CUSTA - CUESTA")
            .Add(110, "CXON - CALEXON")
            .Add(111, "CZADA - CALZADA")
            .Add(112, "DEMAR - DEMARCAÇIO")
            .Add(113, "DEMAR - DEMARCACION")
            .Add(114, "DHSA - DEHESA")
            .Add(115, "DISEM - DISEMINADO")
            .Add(116, "DISSE - DISSEMINAT")
            .Add(117, "DRERA - DREÇERA")
            .Add(118, "EDIFC - EDIFICIO/S")
            .Add(119, "EIRAD - EIRADO")
            .Add(120, "EMPR - EMPRESA")
            .Add(121, "ENTD - ENTRADA")
            .Add(122, "EPTZA - ENPARANTZA")
            .Add(123, "ERREB - ERREBAL")
            .Add(124, "ERREP - ERREPIDE")
            .Add(125, "ERRIB - ERRIBERA")
            .Add(126, "ESC - ESCALA/S")
            .Add(127, "ESCA - ESCALERA/S")
            .Add(128, "ESCAL - ESCALINATA")
            .Add(129, "ESLDA - ESPALDA")
            .Add(130, "ESPIG - ESPIGO")
            .Add(131, "ESTAC - ESTACIO")
            .Add(132, "ESTCN - ESTACION")
            .Add(133, "ESTDA - ESTRADA")
            .Add(134, "ETDEA - ETORBIDEA")
            .Add(135, "ETXAD - ETXADI")
            .Add(136, "ETXAR - ETXARTE")
            .Add(137, "EXPLA - EXPLANADA")
            .Add(138, "EXTRM - EXTRAMUROS")
            .Add(139, "EXTRR - EXTRARRADIO")
            .Add(140, "FALDA - FALDA")
            .Add(141, "FBRCA - FABRICA")
            .Add(142, "FINCA - FINCA")
            .Add(143, "G.V. - GRAN VIA")
            .Add(144, "GAIN - GAIN")
            .Add(145, "GALE - GALERIA")
            .Add(146, "GLLZO - GALLIZO")
            .Add(147, "GORAB - GORABIDE")
            .Add(148, "GRANJ - GRANJA")
            .Add(149, "GRUP - GRUP")
            .Add(150, "GRUPO - GRUPO/S")
            .Add(151, "GTA - GLORIETA")
            .Add(152, "HEGI - HEGI")
            .Add(153, "HIPOD - HIPODROMO")
            .Add(154, "HIRIB - HIRIBIDEA")
            .Add(155, "HONDA - HONDARTZA")
            .Add(156, "HOYA - HOYA")
            .Add(157, "ILLA - ILLA")
            .Add(158, "INDA - INDA")
            .Add(159, "JARD - JARDI")
            .Add(160, "JDIN - JARDIN")
            ' Keys 160, 161 and 162 all share the abbreviation "JDIN". The keys are unique, so Add
            ' raises no duplicate-key error for them.
            .Add(161, "JDIN - JARDINES")
            .Add(162, "JDIN - JARDINS")
            .Add(163, "KAI - KAI")
            .Add(164, "KALE - KALEA")
            .Add(165, "KARIK - KARRIK")
            .Add(166, "KARRE - KARRERA")
            .Add(167, "KARRI - KARRIKA")
            .Add(168, "KOSTA - KOSTA")
            .Add(169, "KRRIL - KARRIL")
            .Add(170, "LAGO - LAGO")
            .Add(171, "LASTE - LASTERBIDE")
            .Add(172, "LDERA - LADERA")
            .Add(173, "LEKU - LEKU")
            .Add(174, "LLNRA - LLANURA")
            .Add(175, "LLOC - LLOC")
            .Add(176, "LOMA - LOMA")
            .Add(177, "LOMO - LOMO")
            .Add(178, "LORAK - LORATEGIAK")
            .Add(179, "LORAT - LORATEGI")
            .Add(180, "LUGAR - LUGAR")
            .Add(181, "MALEC - MALECON")
            .Add(182, "MASIA - MASIA/S")
            .Add(183, "MENDI - MENDI")
            .Add(184, "MERC - MERCADO")
            .Add(185, "MERCT - MERCAT")
            .Add(186, "MOLL - MOLL")
            .Add(187, "MONTE - MONTE")
            .Add(188, "MRDOR - MIRADOR")
            .Add(189, "MTRIO - MONASTERIO")
            .Add(190, "MUELL - MUELLE")
            .Add(191, "NAVE - NAVE/S")
            .Add(192, "NCLEO - NUCLEO")
            .Add(193, "NUDO - NUDO")
            .Add(194, "ONDA - ONDARTZA")
            .Add(195, "PAGO - PAGO")
            .Add(196, "PALAC - PALACIO")
            .Add(197, "PANT - PANTANO")
            .Add(198, "PARC - PARC")
            .Add(199, "PARKE - PARKE")
            .Add(200, "PARTI - PARTICULAR")
            .Add(201, "PAS - PAS")
            .Add(202, "PASAI - PASAIA")
            .Add(203, "PASEA - PASEABIDE")
            .Add(204, "PASEA - PASEALEKUA")
            ' Keys 205 and 206 share the abbreviation "PASEO" but have different names after the
            ' separator, so a lookup by name and a lookup by abbreviation can reach different
            ' entries.
            .Add(205, "PASEO - IBIL")
            .Add(206, "PASEO - PASEO")
            .Add(207, "PATIO - PATIO")
            .Add(208, "PBDO - POBLADO")
            .Add(209, "PBLO - PUEBLO")
            .Add(210, "PDA - PUJADA")
            .Add(211, "PDIS - PASSADIS")
            .Add(212, "PG - PASSEIG")
            .Add(213, "PGIND - POLIGONO INDUST")
            .Add(214, "PINAR - PINAR")
            .Add(215, "PISTA - PISTA")
            .Add(216, "PLA - PLA")
            .Add(217, "PLAÇA - PLAÇA")
            .Add(218, "PLAYA - PLAYA")
            .Add(219, "PLAZA - PLAZA")
            .Add(220, "PLCET - PLACETA")
            .Add(221, "PLZLA - PLAZUELA")
            .Add(222, "PNTE - PUENTE")
            .Add(223, "POLIG - POLIGONO")
            .Add(224, "PONT - PONT")
            .Add(225, "PONTE - PONTE")
            .Add(226, "PORT - PORT")
            .Add(227, "PQUE - PARQUE")
            .Add(228, "PRAGE - PARATGE")
            .Add(229, "PRAIA - PRAIA")
            .Add(230, "PRAJE - PARAJE")
            .Add(231, "PRAÑA - PRACIÑA")
            .Add(232, "PRAXE - PARAXE")
            .Add(233, "PRAZA - PRAZA")
            .Add(234, "PROL - PROLONGACIO")
            .Add(235, "PROL - PROLONGACION")
            .Add(236, "PRTAL - PORTAL")
            .Add(237, "PRTCO - PORTICO")
            .Add(238, "PRZLA - PRAZUELA")
            .Add(239, "PSAJE - PASAJE")
            .Add(240, "PSAXE - PASAXE")
            .Add(241, "PSLLO - PASILLO")
            .Add(242, "PSMAR - PASEO MARITIMO")
            .Add(243, "PTA - PUERTA")
            .Add(244, "PTDA - PARTIDA")
            .Add(245, "PTGE - PASSATGE")
            .Add(246, "PTILO - PORTILLO")
            .Add(247, "PTLLO - PUERTILO")
            .Add(248, "PTO - PUERTO")
            .Add(249, "PZO - PASADIZO")
            .Add(250, "PZTA - PLAZOLETA")
            .Add(251, "RABAL - RABAL")
            .Add(252, "RACDA - RACONADA")
            .Add(253, "RACO - RACO")
            .Add(254, "RAMAL - RAMAL")
            .Add(255, "RAMPA - RAMPA")
            .Add(256, "RAMPA - RAMPLA")
            .Add(257, "RAVAL - RAVAL")
            .Add(258, "RBLA - RAMBLA")
            .Add(259, "RBRA - RIBERA")
            .Add(260, "RCDA - RINCONADA")
            .Add(261, "RCON - RINCON")
            .Add(262, "RESID - RESIDENCIAL")
            .Add(263, "RIERA - RIERA")
            .Add(264, "RONDA - RONDA")
            .Add(265, "RTDA - ROTONDA")
            .Add(266, "RUA - RUA")
            .Add(267, "RUELA - RUELA")
            .Add(268, "RUERO - RUEIRO")
            .Add(269, "SANAT - SANATORIO")
            .Add(270, "SANTU - SANTUARIO")
            .Add(271, "SARBI - SARBIDE")
            .Add(272, "SBIDA - SUBIDA")
            .Add(273, "SECT - SECTOR")
            .Add(274, "SEDER - SENDER")
            .Add(275, "SEDRA - SENDERA")
            .Add(276, "SEKT - SEKTORE")
            .Add(277, "SEND - SENDERO")
            .Add(278, "SENDA - SENDA")
            .Add(279, "SVTIA - SERVENTIA")
            .Add(280, "TALDE - TALDE")
            .Add(281, "TOKI - TOKI")
            .Add(282, "TRANS - TRANSITO")
            .Add(283, "TRAS - TRASEIRA")
            .Add(284, "TRAS - TRASERA")
            .Add(285, "TRAV - TRAVESSERA")
            .Add(286, "TRRNT - TORRENTE")
            .Add(287, "TRSSI - TRAVESSIA")
            .Add(288, "TRVA - TRAVESIA")
            .Add(289, "TRVAL - TRANSVERSAL")
            .Add(290, "URB - URBANIZACION")
            .Add(291, "URBAT - URBANITZACIO")
            .Add(292, "URBAZ - URBANIZAZIO")
            .Add(293, "VALLE - VALLE")
            .Add(294, "VCTE - VIADUCTE")
            .Add(295, "VCTO - VIADUCTO")
            .Add(296, "VECIN - VECINDARIO")
            .Add(297, "VEGA - VEGA")
            .Add(298, "VENAT - VEINAT")
            .Add(299, "VENLA - VENELA")
            .Add(300, "VIA - VIA")
            .Add(301, "VIAL - VIAL")
            .Add(302, "VIANY - VIARANY")
            .Add(303, "VILLA - VILLA")
            .Add(304, "VREDA - VEREDA")
            .Add(305, "VVDAS - VIVIENDAS")
            .Add(306, "XDIN - XARDIN")
            .Add(307, "ZEHAR - ZEARKALETA")
            .Add(308, "ZONA - ZONA")
            ' The last key is 311, which makes 312 entries in total, counting 0.
            .Add(309, "ZUBI - ZUBI")
            .Add(310, "ZUHAI - ZUHAIZTI")
            .Add(311, "ZUMAR - ZUMARDI")
        End With
        ' The caller receives the populated dictionary directly. Nothing is cached at module
        ' level.
        Return Lista

    End Function

    ''' <summary>
    ''' Adds one rate slot of one record into running totals that the caller holds. The record
    ''' fields are read through keys built as prefix, then slot number i, then tabla. The branches
    ''' are checked in order, and only the first match accumulates. Only tabla "FEM" can reach the
    ''' first four branches; any other tabla goes straight to the rate buckets. VB's And does not
    ''' short-circuit, so the record must contain the keys "COP", "TIP" and "TOT" joined with tabla
    ''' even when tabla is not "FEM". Collection indexing raises an error on a missing key. The
    ''' array parameters need at least three elements.
    ''' </summary>
    Public Sub prc_AcumulaIvaDevengado(ByVal Reg As Collection, _
                                                 ByVal tabla As String, _
                                                 ByVal i As Integer, ByRef V_Bases() As Decimal, _
                                                 ByRef V_Tipos() As Decimal, _
                                                 ByRef V_Cuotas() As Decimal, _
                                                 ByRef V_BaseEntregaIntra As Decimal, _
                                                 ByRef V_BaseExportacion As Decimal, _
                                                 ByRef V_BaseISP As Decimal, _
                                                 ByRef MensajeIVA As Boolean, _
                                                 ByRef F_Ana As Collection, _
                                                 ByRef V_BaseFacRectificativa As Decimal, _
                                                 ByRef V_CuotaFacRectificativa As Decimal, _
                                                 ByVal V_AbDedIndependiente As Boolean)
        'Acumula el IVA devengado en los registros de tipos impositivos posibles de la liquidación del IVA

        If (tabla = "FEM" And Reg("COP" & tabla) = 9) Then                      'Inversión Sujeto Pasivo
            ' The value under key "BA0" plus tabla is added only on the call where i is 1. This
            ' keeps it from being counted again for each slot of the same record. It depends on
            ' the caller making exactly one call with i = 1 per record.
            If i = 1 Then
                V_BaseISP = V_BaseISP + Reg("BA0" & tabla)
            End If
            ' In this branch only bases are summed, and the slot's "CI" amount is not collected
            ' anywhere. The same holds for the two branches that follow.
            V_BaseISP = V_BaseISP + Reg("BA" & i & tabla)

        ElseIf tabla = "FEM" And Reg("TIP" & tabla) = 1 Then                    'Entrega Intracomunitaria
            ' This branch is reached only if "COP" is not 9. A "FEM" record with COP 9 and TIP 1
            ' is counted as reverse charge, not here.
            If i = 1 Then
                V_BaseEntregaIntra = V_BaseEntregaIntra + Reg("BA0" & tabla)
            End If
            V_BaseEntregaIntra = V_BaseEntregaIntra + Reg("BA" & i & tabla)

        ElseIf tabla = "FEM" And Reg("TIP" & tabla) = 2 Then                    'Exportación
            ' TIP 2 reaches this branch only if neither COP 9 nor TIP 1 matched earlier. It uses
            ' the same once-per-record handling of "BA0" as the branches above.
            If i = 1 Then
                V_BaseExportacion = V_BaseExportacion + Reg("BA0" & tabla)
            End If
            V_BaseExportacion = V_BaseExportacion + Reg("BA" & i & tabla)

        ElseIf tabla = "FEM" And Reg("TOT" & tabla) < 0 And V_AbDedIndependiente Then    'Facturas Rectificativas, facturas con total negativo
            ' This branch needs both a negative total and V_AbDedIndependiente set to True. With
            ' the flag False, a negative "FEM" record falls through to the rate buckets below and
            ' adds its negative amounts there.
            If i = 1 Then
                V_BaseFacRectificativa = V_BaseFacRectificativa + Reg("BA0" & tabla)
            End If
            V_BaseFacRectificativa = V_BaseFacRectificativa + Reg("BA" & i & tabla)
            ' Unlike the three branches above, this one also sums the cuota, so rectifying
            ' invoices keep both their base and their cuota apart from the rate buckets.
            V_CuotaFacRectificativa = V_CuotaFacRectificativa + Reg("CI" & i & tabla)

        Else
            ' Rates are grouped into three buckets: index 0 for 16, 18 and 21, index 1 for 7, 8
            ' and 10, and index 2 for 4. The "BA0" value is never added in this branch.
            If Reg("PI" & i & tabla) = 16 Or Reg("PI" & i & tabla) = 18 Or Reg("PI" & i & tabla) = 21 Then
                V_Bases(0) = V_Bases(0) + Reg("BA" & i & tabla)
                ' V_Tipos holds 0 while a bucket has seen no rate, then holds the single rate seen
                ' so far, and becomes -1 once two different rates have landed in it. For example,
                ' slots with 21, then 21, then 18 give 21, 21, -1. A later 21 keeps -1, because -1
                ' is nonzero and differs from 21.
                If V_Tipos(0) <> 0 And V_Tipos(0) <> Reg("PI" & i & tabla) Then
                    V_Tipos(0) = -1
                Else
                    V_Tipos(0) = Reg("PI" & i & tabla)
                End If
                ' The base and cuota are still summed after the rate marker turns -1. The totals
                ' stay correct, and only the single-rate label is lost.
                V_Cuotas(0) = V_Cuotas(0) + Reg("CI" & i & tabla)

            ElseIf Reg("PI" & i & tabla) = 7 Or Reg("PI" & i & tabla) = 8 Or Reg("PI" & i & tabla) = 10 Then
                ' This is the same accumulate-and-mark logic as bucket 0, applied to index 1.
                V_Bases(1) = V_Bases(1) + Reg("BA" & i & tabla)
                If V_Tipos(1) <> 0 And V_Tipos(1) <> Reg("PI" & i & tabla) Then
                    V_Tipos(1) = -1
                Else
                    V_Tipos(1) = Reg("PI" & i & tabla)
                End If
                V_Cuotas(1) = V_Cuotas(1) + Reg("CI" & i & tabla)

            ElseIf Reg("PI" & i & tabla) = 4 Then
                ' Bucket 2 accepts only the rate 4, so V_Tipos(2) can only ever be 0 or 4.
                V_Bases(2) = V_Bases(2) + Reg("BA" & i & tabla)
                If V_Tipos(2) <> 0 And V_Tipos(2) <> Reg("PI" & i & tabla) Then
                    V_Tipos(2) = -1
                Else
                    V_Tipos(2) = Reg("PI" & i & tabla)
                End If
                V_Cuotas(2) = V_Cuotas(2) + Reg("CI" & i & tabla)

            ElseIf Reg("PI" & i & tabla) <> 0 Then
                ' A nonzero rate outside all three buckets, such as 5, adds nothing to the totals
                ' and only raises the flag. A rate of 0 is skipped silently, with no flag.
                MensajeIVA = True
            End If
        End If

    End Sub


End Module
