' Helper routines for the shared Rutinas module. They open an empty Excel workbook, or a new
' OpenOffice Writer or Calc document, through late-bound COM automation. They also print
' collection-based records to the debug output, open a path or address with whatever program the
' system associates with it, and show a timed progress message. The last two functions build
' lookup dictionaries for data-bound controls: countries keyed by integer, and Spanish provinces
' keyed by two-digit text code. The routines share no state and need no call order, and the
' late-bound member calls on Object variables compile only because Option Strict is Off here.
Option Strict Off
Option Explicit On

Imports C1.Win.C1FlexGrid
Imports alnoMex_NetTxt2012
Imports DraraVel
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Data.Odbc

Partial Public Module Rutinas

#Region "Utilidades Office"

    ''' <summary>
    ''' Lanza una hoja de calculo con Microsoft Excel
    ''' </summary>
    Public Sub prc_UtilidadesExcel()
        ' Excel is reached only through an Object variable, so no interop reference is needed and
        ' every member call below is resolved at run time.
        Dim xlsApp As Object
        Dim objwb As Object

        ' Resume Next stays active for the whole routine. Any failure, including a failed retry of
        ' CreateObject or the workbook calls made on a Nothing reference, is skipped silently, and
        ' the routine just ends without showing Excel.
        On Error Resume Next
        Err.Clear()

        ' Obtiene una referencia a Excel.
        xlsApp = CreateObject("Excel.Application")

        ' A non-zero Err.Number after the first CreateObject means Excel could not be started. The
        ' error is cleared, DetectExcel runs, and creation is tried exactly once more, with no
        ' check of the retry's result.
        If Err.Number <> 0 Then
            Err.Clear()
            ' Microsoft Excel no esta instalado o hay algún problema con él, se detecta el problema
            DetectExcel()
            xlsApp = CreateObject("Excel.Application")
        End If
        ' Workbooks.Add appends the new book at the end of the collection, so the item at index
        ' Count is the one just created. It is activated and the application made visible, because
        ' an Excel instance started by automation is hidden until Visible is set.
        With xlsApp
            .Application.Workbooks.Add()
            .Application.Workbooks(.Application.Workbooks.Count).Activate()
            .Application.Visible = True
        End With

        'Limpia la memoria
        xlsApp = Nothing

    End Sub

    ''' <summary>
    ''' Lanza un documento de texto de Word con OpenOffice.org
    ''' </summary>
    Public Sub prc_UtilidadesWri()
        Dim objServiceManager As Object
        Dim objDesktop As Object
        Dim objWriter As Object

        ' Errors are ignored from here on. Only the creation of the ServiceManager is checked, and
        ' each later UNO call continues past its own failure.
        On Error Resume Next
        Err.Clear()

        objServiceManager = CreateObject("com.sun.star.ServiceManager")
        ' Err.Number is used as a Boolean, so any non-zero code counts as failure and jumps to the
        ' message telling the user where OpenOffice can be installed.
        If Err.Number Then
            GoTo MsgCargaOpenOffice
        End If
        ' The Desktop service is what loads components. The private:factory/swriter URL with
        ' target _blank asks it for a new empty Writer document in a new frame, with search flags
        ' 0 and an empty property array.
        objDesktop = objServiceManager.createInstance("com.sun.star.frame.Desktop")
        objWriter = objDesktop.loadComponentFromURL("private:factory/swriter", "_blank", 0, New Object() {})
        ' Messages are pumped before and after a one-second block so the new Writer window has
        ' time to appear while the calling form keeps repainting.
        Application.DoEvents()
        Threading.Thread.Sleep(1000)
        Application.DoEvents()

        objServiceManager = Nothing
        objDesktop = Nothing
        objWriter = Nothing
        ' Exit Sub keeps the success path from falling through into the message label below.
        Exit Sub

MsgCargaOpenOffice:
        ' Shown through CajaMensajes with the Critico type. The doubled Chr(13) puts a blank line
        ' between the first sentence and the rest of the text.
        CajaMensajes.Add("Para trabajar con anexos, puede instalar OpenOffice desde la carpeta 6. Instaladores/OpenOffice" & Chr(13) & Chr(13) &
                         "Debe agregarlo, por ejemplo, en el caso de EmpautaSOL, en la carpeta 2. Instaladores/Anexos." & Chr(13) &
                         "Para ello, cree dicha carpeta manualmente.", Nothing, TiposMensaje.Critico, 20)
    End Sub

    ''' <summary>
    ''' Lanza una hoja de calculo de OpenOffice.org
    ''' </summary>
    Public Sub prc_UtilidadesCalc()
        Dim objServiceManager As Object
        Dim objDesktop As Object
        Dim objCalc As Object

        ' Same flow as the Writer launcher but for a spreadsheet. Here a missing ServiceManager
        ' ends the routine at once, with no message to the user.
        On Error Resume Next
        Err.Clear()

        objServiceManager = CreateObject("com.sun.star.ServiceManager")
        If Err.Number Then
            Exit Sub
        End If
        objDesktop = objServiceManager.createInstance("com.sun.star.frame.Desktop")
        ' private:factory/scalc with target _blank creates a new empty Calc spreadsheet in its own
        ' frame.
        objCalc = objDesktop.loadComponentFromURL("private:factory/scalc", "_blank", 0, New Object() {})
        Application.DoEvents()
        ' Same one-second pause with DoEvents on both sides as in the Writer launcher, giving the
        ' window time to open.
        Threading.Thread.Sleep(1000)
        Application.DoEvents()

        objServiceManager = Nothing
        objDesktop = Nothing
        objCalc = Nothing
    End Sub

#End Region


#Region "Verificar Tablas"

    ''' <summary>
    ''' Muestra en modo depuración las filas de una tabla de registro
    ''' </summary>
    ''' <param name="Tabla">Tabla con los registros a mostrar</param>
    Public Sub prc_VerTabla(ByVal Tabla As VB.Collection)
        Dim nReg As Integer

        ' Tabla is a 1-based VB Collection whose items are record Collections. Only the first
        ' record also prints the header. For example, a table of three records prints one header,
        ' one dash rule and three value lines, while an empty table prints nothing at all.
        For nReg = 1 To Tabla.Count
            If nReg = 1 Then
                prc_VerRegistro(Tabla(nReg), True)
            Else
                prc_VerRegistro(Tabla(nReg), False)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Muestra en modo debug los campos de un registro
    ''' </summary>
    ''' <param name="Reg">Registro a mostrar</param>
    ''' <param name="Cabecera">Indica si se muestra en el depurador el registro que tiene los nombre de columnas, 
    '''para entendel el contenido mostrad en los demás registros.</param>
    Public Sub prc_VerRegistro(ByVal Reg As VB.Collection, ByVal Cabecera As Boolean)
        Dim Cadena As String
        Dim nCol As Integer

        ' Every output line starts with the ->> marker so these lines stand out among other debug
        ' output.
        Cadena = "->> "
        If Cabecera Then
            ' The header is built from the Key that fnc_LeeItemColeccion returns for each
            ' position. It uses the same 1-based order as the value loop below, so header names
            ' and values line up by position.
            For nCol = 1 To Reg.Count
                Cadena = Cadena & fnc_LeeItemColeccion(Reg, nCol).Key & "; "
            Next
            Debug.Print(Cadena)
            ' The rule has as many dashes as the header string, prefix included. For example, the
            ' header "->> ID; NOMBRE; " is 16 characters long, so 16 dashes are printed after a
            ' fresh ->> prefix.
            Debug.Print("->> " & StrDup(Cadena.Length, "-"))
        End If

        ' Cadena is reset so the value line does not carry the header text.
        Cadena = "->> "
        For nCol = 1 To Reg.Count
            ' DBNull is tested before Nothing, so database nulls print as NULL and empty items as
            ' NOTHING. Every value is followed by "; ", like the header names.
            If IsDBNull(Reg(nCol)) Then
                Cadena = Cadena & "NULL; "
            ElseIf IsNothing(Reg(nCol)) Then
                Cadena = Cadena & "NOTHING; "
            Else
                ' Other values are joined with & using late-bound conversion to text, which Option
                ' Strict Off allows for the Object items of the collection.
                Cadena = Cadena & Reg(nCol) & "; "
            End If
        Next
        Debug.Print(Cadena)

    End Sub

#End Region


#Region "Rutinas Generica"

    ''' <summary>
    ''' Abre el navegador predeterminado del equipo con la dirección de Internet que se pasa como parámetro. Si contiene 
    ''' correctamente la dirección podrá mostrarse su contenido.
    ''' </summary>
    ''' <param name="RutaArchivo">Ruta completa del archivo a mostrar o página web a la que acceder</param>
    Public Function fnc_AbrirArchivo(ByVal RutaArchivo As String) As Boolean
        ' 07-2013: mod. para que abra cualquier archivo con el programa asociado a la extensión del mismo.
        ' Ej. >>> fnc_AbrirArchivo(C:\ficheros\ejemplo.pdf) abre el archivo ejemplo.pdf con el Acrobat Reader por defecto del equipo.
        ' 10-2013: La función devuelve True/False según si se ha ejecutado o no el programa asociado a la extensión del archivo

        Try
            ' Only FileName is set, so a path or address is passed to Process exactly as the
            ' caller gave it, with no arguments or working folder.
            Dim _newProc As New Process
            _newProc.StartInfo.FileName = RutaArchivo
            _newProc.Start()
            ' True only means Start did not throw. The function neither waits for nor checks the
            ' program it launched.
            Return True
        Catch ex As Exception
            ' Any exception, for example a path that does not exist, is written to the console and
            ' turned into False instead of reaching the caller.
            Console.WriteLine(ex.Message)
            Return False
        End Try
    End Function

#End Region


#Region "Controles"

    ''' <summary>
    ''' Lee los valores de las obligaciones fiscales que tiene la empresa y actualiza los datos de los calendarios fiscales, mostrando
    ''' un mensaje en el panel "EnProceso"
    ''' </summary>
    ''' <param name="Modelo">Código de modelo de actualización</param>
    ''' <param name="Periodo">Código de periodicidad de actualización</param>
    ''' <param name="Formu">Formulario sobre el que actualizar sus datos</param>
    Public Sub prc_AbrirCalendarioFiscal(ByVal Modelo As String, ByVal Periodo As String, ByVal Formu As Windows.Forms.Form)
        Dim Laux1 As New Collection
        Dim Laux2 As New Collection
        Dim Laux3 As New Collection
        Dim T As Long

        ' Restores the default arrow cursor before the progress message is shown.
        Cursor.Current = Cursors.Default

        ' rutina para que salga el mensaje
        ' Actualización de modelos de los calendarios
        prc_EnProceso("Actualizando obligaciones de la empresa", RutinasControlFormularios.eOrigenVentanaProceso.Generico, Nothing)

        ' Pequeña espera para que se vea el mensaje, porque es muy pronto.
        T = GetTickCount

        ' Busy-waits about 500 milliseconds, measured as the difference between GetTickCount
        ' readings, calling DoEvents on each pass so the EnProceso panel can paint its text. The
        ' following call with an empty text then clears that message again.
        Do While GetTickCount - T < (500)
            Application.DoEvents()
        Loop

        ' rutina para que salga el mensaje
        ' Actualización de modelos de los calendarios
        prc_EnProceso("", RutinasControlFormularios.eOrigenVentanaProceso.Generico, Nothing)

    End Sub

#End Region


#Region "Mensajes"

    Public Sub msgJava(ByVal Texto As String)
        Texto = Texto & vbNewLine & vbNewLine & "Una vez instalada y/o configurada la máquina virtual de Java, debe volver a ejecutar el proceso."
    End Sub

#End Region

    ''' <summary>
    ''' Devuelve una lista de claves-código y valores-descripción de los países para que puedan usarse en elementos asignados a datos
    ''' </summary>
    Public Function fnc_ListaPaises() As Dictionary(Of Integer, String)
        ' Keys are integers, and each value reads as a name followed by " - " and a two-letter
        ' code, for example key 70 gives "ESPAÑA - ES". A new dictionary is built on each call, so
        ' a caller can change the one it gets without affecting other callers.
        Dim Lista As New Dictionary(Of Integer, String)

        With Lista
            ' Key 0 with an empty description gives bound controls a blank first choice.
            .Add(0, "")
            ' From key 1 to 238 the entries follow the alphabetical order of the Spanish name.
            ' There is no key 38, so reading that key through the indexer throws
            ' KeyNotFoundException, while TryGetValue returns False.
            .Add(1, "AFGANISTÁN - AF")
            .Add(2, "ALBANIA - AL")
            .Add(3, "ALEMANIA (Incluida la Isla de Helgoland) - DE")
            .Add(4, "ANDORRA - AD")
            .Add(5, "ANGOLA (incluido Cabinda) - AO")
            .Add(6, "ANGUILA - AI")
            .Add(7, "ANTÁRTIDA - AQ")
            .Add(8, "ANTIGUA Y BARBUDA - AG")
            .Add(9, "ANTILLAS NEERLANDESAS (Curaçao, Bonaire, San Eustaquio,Saba y la parte meridional de San Martín) - AN")
            .Add(10, "ARABIA SAUDÍ - SA")
            .Add(11, "ARGELIA - DZ")
            .Add(12, "ARGENTINA - AR")
            .Add(13, "ARMENIA - AM")
            .Add(14, "ARUBA - AW")
            .Add(15, "AUSTRALIA - AU")
            .Add(16, "AUSTRIA - AT")
            .Add(17, "AZERBAIYÁN - AZ")
            .Add(18, "BAHAMAS - BS")
            .Add(19, "BAHRÉIN - BH")
            .Add(20, "BANGLADESH - BD")
            .Add(21, "BARBADOS - BB")
            .Add(22, "BÉLGICA - BE")
            .Add(23, "BELICE - BZ")
            .Add(24, "BENÍN - BJ")
            .Add(25, "BERMUDAS - BM")
            .Add(26, "BIELORRUSIA(BELARÚS) - BY")
            .Add(27, "BOLIVIA - BO")
            .Add(28, "BOSNIA - HERZEGOVINA - BA")
            .Add(29, "BOTSUANA - BW")
            .Add(30, "BOUVET, ISLA - BV")
            .Add(31, "BRASIL - BR")
            .Add(32, "BRUNÉI (BRUNÉI DARUSSALAM) - BN")
            .Add(33, "BULGARIA - BG")
            .Add(34, "BURKINA FASO (Alto Volta) - BF")
            .Add(35, "BURUNDI - BI")
            .Add(36, "BUTÁN - BT")
            .Add(37, "CABO VERDE, REPÚBLICA DE - CV")
            .Add(39, "CAIMÁN, ISLAS - KY")
            .Add(40, "CAMBOYA - KH")
            .Add(41, "CAMERÚN - CM")
            .Add(42, "CANADÁ - CA")
            .Add(43, "CENTROAFRICANA, REPÚBLICA - CF")
            .Add(44, "COCOS, ISLA DE (KEELING) - CC")
            .Add(45, "COLOMBIA - CO")
            .Add(46, "COMORAS (Gran Comora, Anjouan y Mohéli) - KM")
            .Add(47, "CONGO - CG")
            .Add(48, "CONGO, REPÚBLICA DEMOCRÁTICA DEL (Zaire) - CD")
            .Add(49, "COOK, ISLAS - CK")
            .Add(50, "COREA DEL NORTE (República Popular Democrática de Corea) - KP")
            .Add(51, "COREA DEL SUR (República de Corea) - KR")
            .Add(52, "COSTA DE MARFIL - CI")
            .Add(53, "COSTA RICA - CR")
            .Add(54, "CROACIA - HR")
            .Add(55, "CUBA - CU")
            .Add(56, "CHAD - TD")
            .Add(57, "CHECA, REPÚBLICA - CZ")
            .Add(58, "CHILE - CL")
            .Add(59, "CHINA - CN")
            .Add(60, "CHIPRE - CY")
            .Add(61, "DINAMARCA - DK")

            .Add(62, "DOMINICA - DM")
            .Add(63, "DOMINICANA, REPÚBLICA - DO")
            .Add(64, "ECUADOR (incluidas las Islas Galápagos) - EC")
            .Add(65, "EGIPTO - EG")
            .Add(66, "EMIRATOS ÁRABES UNIDOS (Abu Dabi, Dubai, Sharya, Ayman, Umm al-Qaiwain, Ras al-Jaima y Fuyaira) - AE")
            .Add(67, "ERITREA - ER")
            .Add(68, "ESLOVAQUIA - SK")
            .Add(69, "ESLOVENIA - SI")
            .Add(70, "ESPAÑA - ES")
            .Add(71, "ESTADOS UNIDOS DE AMÉRICA - US")
            .Add(72, "ESTONIA - EE")
            .Add(73, "ETIOPÍA - ET")
            .Add(74, "FEROE, ISLAS - FO")
            .Add(75, "FILIPINAS - PH")
            .Add(76, "FINLANDIA (Incluidas las Islas Aland) - FI")
            .Add(77, "FIYI - FJ")
            .Add(78, "FRANCIA (Incluidos los departamentos franceses de ultramar: Reunión, Guadalupe, Martinica y Guayana Francesa) - FR")
            .Add(79, "GABÓN - GA")
            .Add(80, "GAMBIA - GM")
            .Add(81, "GEORGIA - GE")
            .Add(82, "GEORGIA DEL SUR Y LAS ISLAS SANDWICH DEL SUR - GS")
            .Add(83, "GHANA - GH")
            .Add(84, "GIBRALTAR - GI")
            .Add(85, "GRANADA (incluidas las Islas Granadinas del Sur) - GD")
            .Add(86, "GRECIA - GR")
            .Add(87, "GROENLANDIA - GL")
            .Add(88, "GUAM - GU")
            .Add(89, "GUATEMALA - GT")
            .Add(90, "GUERNESEY (isla anglonormanda del Canal) - GG")
            .Add(91, "GUINEA - GN")
            .Add(92, "GUINEA ECUATORIAL - GQ")
            .Add(93, "GUINEA - BISSAU - GW")
            .Add(94, "GUYANA - GY")
            .Add(95, "HAITÍ - HT")
            .Add(96, "HEARD Y MCDONALD, ISLAS - HM")
            .Add(97, "HONDURAS (incluidas Islas del Cisne) - HN")
            .Add(98, "HONG - KONG - HK")
            .Add(99, "HUNGRÍA - HU")
            .Add(100, "INDIA - IN")
            .Add(101, "INDONESIA - ID")
            .Add(102, "IRÁN - IR")
            .Add(103, "IRAQ - IQ")
            .Add(104, "IRLANDA - IE")
            .Add(105, "ISLA DE MAN - IM")
            .Add(106, "ISLANDIA - IS")
            .Add(107, "ISRAEL - IL")
            .Add(108, "ITALIA (Incluido Livigno) - IT")
            .Add(109, "JAMAICA - JM")
            .Add(110, "JAPÓN - JP")
            .Add(111, "JERSEY (isla anglonormanda del Canal) - JE")

            .Add(112, "JORDANIA - JO")
            .Add(113, "KAZAJSTÁN - KZ")
            .Add(114, "KENIA - KE")
            .Add(115, "KIRGUISTÁN - KG")
            .Add(116, "KIRIBATI - KI")
            .Add(117, "KUWAIT - KW")

            .Add(118, "LAOS(LAO) - LA")
            .Add(119, "LESOTHO - LS")
            .Add(120, "LETONIA - LV")
            .Add(121, "LÍBANO - LB")
            .Add(122, "LIBERIA - LR")
            .Add(123, "LIBIA - LY")
            .Add(124, "LIECHTENSTEIN - LI")
            .Add(125, "LITUANIA - LT")
            .Add(126, "LUXEMBURGO - LU")
            .Add(127, "LUXEMBURGO [por lo que respecta a las rentas percibidas por las Sociedades a que se refiere el párrafo 1 del protocolo anexo al Convenio de doble imposición (3 junio 1986)] - XG")
            .Add(128, "MACAO - MO")
            .Add(129, "MACEDONIA (Antigua República Yugoslava) - MK")
            .Add(130, "MADAGASCAR - MG")
            .Add(131, "MALASIA (Malasia Peninsular y Malasia Oriental: Sarawak, Sabah y Labuán) - MY")
            .Add(132, "MALAWI - MW")
            .Add(133, "MALDIVAS - MV")
            .Add(134, "MALI - ML")
            .Add(135, "MALTA (Incluidos Gozo y Comino) - MT")
            .Add(136, "MALVINAS, ISLAS(FALKLANDS) - FK")
            .Add(137, "MARIANAS DEL NORTE, ISLAS - MP")
            .Add(138, "MARRUECOS - MA")
            .Add(139, "MARSHALL, ISLAS - MH")
            .Add(140, "MAURICIO [Isla Mauricio, Isla Rodrígues, Islas Agalega y Cargados, Carajos Shoals (Islas San Brandón)] - MU")
            .Add(141, "MAURITANIA - MR")
            .Add(142, "MAYOTTE (Gran Tierra y Pamandzi) - YT")
            .Add(143, "MENORES ALEJADAS DE LOS EE.UU, ISLAS (Baker, Howland, Jarvis, Johston, Kingman Reef, Midway, Navassa, Palmira y Wake) - UM")
            .Add(144, "MÉXICO - MX")
            .Add(145, "MICRONESIA, FEDERACIÓN DE ESTADOS DE (Yap, Kosrae, Truk, Pohnpei) - FM")
            .Add(146, "MOLDAVIA - MD")
            .Add(147, "MÓNACO - MC")
            .Add(148, "MONGOLIA - MN")
            .Add(149, "MONTSERRAT - MS")
            .Add(150, "MOZAMBIQUE - MZ")
            .Add(151, "MYANMAR (Antigua Birmania) - MM")
            .Add(152, "NAMIBIA - NA")
            .Add(153, "NAURU - NR")
            .Add(154, "NAVIDAD, ISLA - CX")
            .Add(155, "NEPAL - NP")
            .Add(156, "NICARAGUA (incluidas las Islas del Maíz) - NI")
            .Add(157, "NÍGER - NE")
            .Add(158, "NIGERIA - NG")
            .Add(159, "NIUE, ISLA - NU")
            .Add(160, "NORFOLK, ISLA - NF")
            .Add(161, "NORUEGA (Incluidos la Isla Jan Mayen y el archipiélago Svalbard) - NO")
            .Add(162, "NUEVA CALEDONIA (Incluidas las islas Lealtad: Maré, Lifou y Ouvéa) - NC")
            .Add(163, "NUEVA ZELANDA - NZ")
            .Add(164, "OCÉANO ÍNDICO, TERRITORIO BRITÁNICO DEL (Archipiélago de Chagos) - IO")
            .Add(165, "OMÁN - OM")
            .Add(166, "PAÍSES BAJOS - NL")
            .Add(167, "PAKISTÁN - PK")
            .Add(168, "PALAU - PW")
            .Add(169, "PANAMÁ (incluida la antigua Zona del Canal) - PA")
            .Add(170, "PAPÚA NUEVA GUINEA [Parte oriental de Nueva Guinea; Archipiélago Bismarck (inc: N. Bretaña, N. Irlanda, Lavongai e Islas del Almirantazgo); Islas Salomón Norte (Bougainville y Buka); Islas Trobriand, Woodlark, Entrecasteaux y Arch. Lousiade] - PG")
            .Add(171, "PARAGUAY - PY")
            .Add(172, "PERÚ - PE")
            .Add(173, "PITCAIRN (incluidas las Islas Henderson, Ducie y Oeno) - PN")
            .Add(174, "POLINESIA FRANCESA [Islas Marquesas, Isla de la Sociedad (incluido Tahití), Islas Gambier, Islas Tuamotú e islas Australes incluida la Isla de Clipperton)] - PF")
            .Add(175, "POLONIA - PL")
            .Add(176, "PORTUGAL (Incluidos los Archipiélagos de las Azores y de Madeira) - PT")
            .Add(177, "PUERTO RICO - PR")
            .Add(178, "QATAR - QA")
            .Add(179, "REINO UNIDO (Gran Bretaña e Irlanda del Norte) - GB")
            .Add(180, "RUANDA - RW")
            .Add(181, "RUMANÍA - RO")
            .Add(182, "RUSIA (FEDERACIÓN DE) - RU")
            .Add(183, "SALOMÓN, ISLAS - SB")
            .Add(184, "SALVADOR, el - SV")
            .Add(185, "SAMOA (Samoa Occidental) - WS")
            .Add(186, "SAMOA AMERICANA - AS")
            .Add(187, "SAN CRISTÓBAL Y NIEVES (Saint Kitts y Nevis) - KN")
            .Add(188, "SAN MARINO - SM")
            .Add(189, "SAN PEDRO Y MIQUELÓN - PM")
            .Add(190, "SAN VICENTE Y LAS GRANADINAS - VC")
            .Add(191, "SANTA ELENA (Incluidos la Isla de la Ascensión y el Archipiélago Tristán da Cuhna) - SH")
            .Add(192, "SANTA LUCÍA - LC")
            .Add(193, "SANTO TOMÉ Y PRÍNCIPE - ST")
            .Add(194, "SENEGAL - SN")
            .Add(195, "SERBIA Y MONTENEGRO - CS")
            .Add(196, "SEYCHELLES [(Islas Mahé, Isla Praslin, La Digue, Fragata y Silhouette, Islas Almirantes (entre ellas Desroches, Alphonse, Plate y Coëtivy); Islas Farquhar (entre ellas Providencia); Islas Aldabra e Islas Cosmoledo)] - SC")
            .Add(197, "SIERRA LEONA - SL")
            .Add(198, "SINGAPUR - SG")
            .Add(199, "SIRIA (REPÚBLICA ÁRABE) - SY")
            .Add(200, "SOMALIA - SO")
            .Add(201, "SRI LANKA - LK")
            .Add(202, "SUAZILANDIA - SZ")
            .Add(203, "SUDÁFRICA - ZA")
            .Add(204, "SUDÁN - SD")
            .Add(205, "SUECIA - SE")
            .Add(206, "SUIZA (Incluidos el territorio alemán de Büsingen y el municipio italiano de Campione de Italia) - CH")
            .Add(207, "SURINAM - SR")

            .Add(208, "TAILANDIA - TH")
            .Add(209, "TAIWÁN - TW")
            .Add(210, "TANZANIA (REPÚBLICA UNIDA DE) (Tanganica e islas de Zanzíbar y Pemba) - TZ")
            .Add(211, "TAYIKISTÁN - TJ")
            .Add(212, "TERRITORIO PALESTINO OCUPADO (Cisjordania y Franja de Gaza) - PS")
            .Add(213, "TIERRAS AUSTRALES FRANCESAS (Isla de Nueva Amsterdam, Isla San Pablo, las Islas Crozet y Kerguelén) - TF")
            .Add(214, "TIMOR LESTE - TL")
            .Add(215, "TOGO - TG")
            .Add(216, "TOKELAU, ISLAS - TK")
            .Add(217, "TONGA - TO")
            .Add(218, "TRINIDAD Y TOBAGO - TT")
            .Add(219, "TÚNEZ - TN")
            .Add(220, "TURCAS Y CAICOS, ISLAS - TC")
            .Add(221, "TURKMENISTÁN - TM")
            .Add(222, "TURQUÍA - TR")
            .Add(223, "TUVALU - TV")

            .Add(224, "UCRANIA - UA")
            .Add(225, "UGANDA - UG")
            .Add(226, "URUGUAY - UY")
            .Add(227, "UZBEKISTÁN - UZ")
            .Add(228, "VANUATU - VU")
            .Add(229, "VATICANO, CIUDAD DEL (Santa Sede) - VA")
            .Add(230, "VENEZUELA - VE")
            .Add(231, "VIETNAM - VN")
            .Add(232, "VÍRGENES BRITÁNICAS, ISLAS - VG")
            .Add(233, "VÍRGENES DE LOS EE.UU, ISLAS - VI")

            .Add(234, "WALLIS Y FUTUNA, ISLAS (incluida la Isla Alofi) - WF")

            .Add(235, "YEMEN (Yemen del Norte y Yemen del Sur) - YE")
            .Add(236, "YIBUTI - DJ")
            .Add(237, "ZAMBIA - ZM")
            .Add(238, "ZIMBABUE - ZW")

            ' Keys 239 to 246 are added after the alphabetical block rather than in name order.
            ' Any key added later must also be new, since Dictionary.Add throws ArgumentException
            ' on a duplicate key.
            .Add(239, "OTROS PAÍSES O TERRITORIOS NO RELACIONADOS - QU")

            .Add(240, "BANCO CENTRAL EUROPEO - XB")
            .Add(241, "SUDÁN DEL SUR - SS")
            .Add(242, "CURAÇAO - CW")
            .Add(243, "SAN MARTÍN - SX")
            .Add(244, "PAISES BAJOS, PARTE CARIBEÑA (BONAIRE, SAN EUSTAQUIO Y SABA) - BQ")

            .Add(245, "INSTITUCIONES DE LA UNIÓN EUROPEA - XU")
            .Add(246, "ORGANISMOS INTERNACIONALES DISTINTOS DE LAS INSTITUCIONES DE LA UNIÓN EUROPEA Y DEL BANCO CENTRAL EUROPEO - XN")
        End With

        Return Lista
    End Function

    ''' <summary>
    ''' Devuelve una lista de claves-código y valores-descripción de las provincias que puedan usarse en elementos asignados a datos
    ''' </summary>
    Public Function fnc_ListaProvincias(Optional ByVal UsaNoResiden As Boolean = True, Optional ByVal CodNoResiden As String = "99") As Dictionary(Of String, String)
        ' Keys are two-digit text codes with a leading zero, such as "01" or "07", and each value
        ' repeats its code after " - ". Entries are added in order of province name, not code, so
        ' "33" for Asturias comes right after "04" for Almería.
        Dim Lista As New Dictionary(Of String, String)

        With Lista

            ' The blank key with blank text, which gives a control an empty choice, is added only
            ' when the active application is ContaSOL; other applications get no blank entry.
            If App.AplicacionActiva = eAplicacionActual.ContaSOL Then
                .Add("", "")

            End If

            .Add("01", "ÁLAVA - 01")
            .Add("02", "ALBACETE - 02")
            .Add("03", "ALICANTE - 03")
            .Add("04", "ALMERÍA - 04")
            .Add("33", "ASTURIAS - 33")
            .Add("05", "ÁVILA - 05")
            .Add("06", "BADAJOZ - 06")
            .Add("08", "BARCELONA - 08")
            .Add("09", "BURGOS - 09")
            .Add("10", "CÁCERES - 10")
            .Add("11", "CÁDIZ - 11")
            .Add("39", "CANTABRIA - 39")
            .Add("12", "CASTELLÓN - 12")
            .Add("51", "CEUTA - 51")
            .Add("13", "CIUDAD REAL - 13")
            .Add("14", "CÓRDOBA - 14")
            .Add("15", "CORUÑA, A - 15")
            .Add("16", "CUENCA - 16")
            .Add("17", "GIRONA - 17")
            .Add("18", "GRANADA - 18")
            .Add("19", "GUADALAJARA - 19")
            .Add("20", "GUIPÚZCOA - 20")
            .Add("21", "HUELVA - 21")
            .Add("22", "HUESCA - 22")
            .Add("07", "ILLES BALEARS - 07")
            .Add("23", "JAÉN - 23")
            .Add("24", "LEÓN - 24")
            .Add("25", "LLEIDA - 25")
            .Add("27", "LUGO - 27")
            .Add("28", "MADRID - 28")
            .Add("29", "MÁLAGA - 29")
            .Add("52", "MELILLA - 52")
            .Add("30", "MURCIA - 30")
            .Add("31", "NAVARRA - 31")
            .Add("32", "OURENSE - 32")
            .Add("34", "PALENCIA - 34")
            .Add("35", "PALMAS, LAS - 35")
            .Add("36", "PONTEVEDRA - 36")
            .Add("26", "RIOJA, LA - 26")
            .Add("37", "SALAMANCA - 37")
            .Add("38", "S.C.TENERIFE - 38")
            .Add("40", "SEGOVIA - 40")
            .Add("41", "SEVILLA - 41")
            .Add("42", "SORIA - 42")
            .Add("43", "TARRAGONA - 43")
            .Add("44", "TERUEL - 44")
            .Add("45", "TOLEDO - 45")
            .Add("46", "VALENCIA - 46")
            .Add("47", "VALLADOLID - 47")
            .Add("48", "VIZCAYA - 48")
            .Add("49", "ZAMORA - 49")
            .Add("50", "ZARAGOZA - 50")

            ' With the defaults, the last entry is key "99" with text "NO RESIDENTES - 99". A
            ' Nothing code becomes key "" with text "NO RESIDENTES - ". Under ContaSOL that
            ' matches the blank entry added above, and any code equal to a province key, such as
            ' "28", likewise makes Dictionary.Add throw ArgumentException.
            If UsaNoResiden Then .Add(If(CodNoResiden Is Nothing, "", CodNoResiden), "NO RESIDENTES - " & CodNoResiden)
        End With

        ' A new dictionary is returned on every call, so one caller's changes do not reach
        ' another.
        Return Lista
    End Function

End Module
