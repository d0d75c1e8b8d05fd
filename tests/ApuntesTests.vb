''' <summary>
''' Runs the connector on APU.TXT journal lines against a prepared company database, then checks the
''' F_APU rows, the F_DIA value and the F_SAL balances it leaves behind. Each test builds its
''' database with ConectorTests.Preparado plus extra SQL, writes the TXT file, starts the exe and
''' reads tables back as pipe-joined rows. Apuntes lists every line by date, entry and order, so
''' expected arrays compare position by position. Guardados seeds journal 1 with a stored value of 5
''' and with entries 5, 6, 8 and 30 on account '1'. The numbering tests filter out that account with
''' CUEAPU &lt;&gt; '1'.
''' </summary>
Public Class ApuntesTests

    ''' <summary>
    ''' date() trims FECAPU to the day, so rows read 2024-03-15 rather than a full timestamp, and
    ''' the ORDER BY fixes the row order that the expected arrays follow.
    ''' </summary>
    Private Const Apuntes As String = "SELECT DIAAPU, date(FECAPU), ASIAPU, ORDAPU, CUEAPU, [D-HAPU], IMEAPU, IMPAPU FROM F_APU ORDER BY FECAPU, ASIAPU, ORDAPU"

    ''' <summary>Order-1 lines of journal 1 already stored: entries 5, 6 and 8 on 16/03 and 30 on 20/03.</summary>
    Private Const Guardados As String = "INSERT INTO F_DIA VALUES (1, 5); INSERT INTO F_APU (DIAAPU, FECAPU, ASIAPU, ORDAPU, CUEAPU, [D-HAPU], IMEAPU, IMPAPU) VALUES " &
        "(1, '2024-03-16 00:00:00', 5, 1, '1', 'D', 0, 0), (1, '2024-03-16 00:00:00', 6, 1, '1', 'D', 0, 0), (1, '2024-03-16 00:00:00', 8, 1, '1', 'D', 0, 0), (1, '2024-03-20 00:00:00', 30, 1, '1', 'D', 0, 0)"

    <Fact>
    Public Sub APU_InsertaLosApuntesConFechasEImportesEnEspañol()
        Dim Programa = ConectorTests.Preparado()
        ' Fields in order are type, journal, date, entry, order, account, concept, document, D/H,
        ' IMEAPU and IMPAPU, with comma decimals. Only the first line carries the trailing fields
        ' that the second query reads back.
        Programa.Escribir("APU.TXT", "A001;1;15/03/2024;10;1;43000001;Factura 1;F1;D;0;121,00;EUR;P;T;3;4;5;IMG;6;01/02/2024;7;03/02/2024;GUID-1",
                          "A001;1;15/03/2024;10;2;70000000;Factura 1;F1;H;0;100,00", "A001;1;15/03/2024;10;3;47700000;Factura 1;F1;H;0,5;21,00")
        Programa.Ejecutar()
        ' Comma decimals come back as SQLite numbers: '0,5' reads 0.5 and '121,00' reads 121, and
        ' 15/03/2024 is stored as 2024-03-15.
        Assert.Equal({"1|2024-03-15|10|1|43000001|D|0|121", "1|2024-03-15|10|2|70000000|H|0|100", "1|2024-03-15|10|3|47700000|H|0.5|21"}, Programa.Filas(Apuntes))
        ' Only the order-1 line has the trailing fields, so the query is limited to ORDAPU = 1.
        ' Its two day-month-year dates come back as ISO days.
        Assert.Equal({"Factura 1|F1|EUR|P|T|3|4|5|IMG|6|2024-02-01|7|2024-02-03|GUID-1"},
                     Programa.Filas("SELECT CONAPU, DOCAPU, MONAPU, PUNAPU, TIVAPU, CIVAPU, DEPAPU, SUBAPU, IMAAPU, UCRAPU, date(FCRAPU), UUMAPU, date(FUMAPU), GUIDAPU FROM F_APU WHERE ORDAPU = 1"))
        ' Leer returns "" for a missing file, so this passes both when ERRORES.TXT is absent and
        ' when it holds no 'Apuntes:' message.
        Assert.DoesNotContain("Apuntes:", Programa.Leer("ERRORES.TXT"))
        Assert.Contains("Proceso terminado", Programa.Leer("FINAL.TXT"))
    End Sub

    ' Number 0: the entry gets its number on its order-1 line, and its later lines keep it.

    <Fact>
    Public Sub NumeroCero_ContadorGeneral_SaltaLosUsadosEnLaFechaYGuardaElSiguiente()
        Dim Programa = ConectorTests.Preparado(Guardados)
        ' The third line has order 1 again, so it opens a second entry, and the order-2 line keeps
        ' the number given to the order-1 line before it.
        Programa.Escribir("APU.TXT", "A001;1;16/03/2024;0;1;57200000;Cobro;C1;D;0;12,50", "A001;1;16/03/2024;0;2;43000001;Cobro;C1;H;0;12,50",
                          "A001;1;16/03/2024;0;1;57200000;Cobro 2;C2;D;0;3,00")
        Programa.Ejecutar()
        ' F_DIA holds 5 and entries 5, 6 and 8 exist on 16/03. The first new entry is expected to
        ' take 7 and the next one 9, skipping numbers already used on that date, and F_DIA is
        ' expected to end at 10.
        Assert.Equal({"7|1|Cobro", "7|2|Cobro", "9|1|Cobro 2"}, Programa.Filas("SELECT ASIAPU, ORDAPU, CONAPU FROM F_APU WHERE CUEAPU <> '1' ORDER BY ASIAPU, ORDAPU"))
        Assert.Equal({"1|10"}, Programa.Filas("SELECT * FROM F_DIA"))
    End Sub

    <Fact>
    Public Sub NumeroCero_CorrelativoDiario_SiguienteDeLaFechaOElDelFichero()
        Dim Programa = ConectorTests.Preparado(Guardados, "INSERT INTO F_CFG VALUES ('EntradaApuntesIntrAsiNumAsiAutoCorrelativos', 0, 1, NULL)")
        ' With the per-day setting, 16/03 takes 9, one above its highest stored entry 8. 17/03 has
        ' nothing stored, so its two entries take 1 and then 2, and F_DIA stays at 5.
        Programa.Escribir("APU.TXT", "A001;1;16/03/2024;0;1;57200000;Cobro;C1;D;0;12,50", "A001;1;16/03/2024;0;2;43000001;Cobro;C1;H;0;12,50",
                          "A001;1;17/03/2024;0;1;57200000;Cobro 2;C2;D;0;3,00", "A001;1;17/03/2024;0;1;57200000;Cobro 3;C3;D;0;4,00")
        Programa.Ejecutar()
        Assert.Equal({"2024-03-16|9|1|Cobro", "2024-03-16|9|2|Cobro", "2024-03-17|1|1|Cobro 2", "2024-03-17|2|1|Cobro 3"},
                     Programa.Filas("SELECT date(FECAPU), ASIAPU, ORDAPU, CONAPU FROM F_APU WHERE CUEAPU <> '1' ORDER BY FECAPU, ASIAPU, ORDAPU"))
        Assert.Equal({"1|5"}, Programa.Filas("SELECT * FROM F_DIA"))
    End Sub

    <Fact>
    Public Sub NumeroCero_SinNumeracionAutomatica_MayorDelDiarioMasUno()
        Dim Programa = ConectorTests.Preparado(Guardados, "INSERT INTO F_CFG VALUES ('EntradaApuntesIntrAsiNumAsiAuto', 0, 0, NULL)")
        ' Without automatic numbering, both lines take 31, one above the journal's highest stored
        ' entry 30, even though that entry is on another date. F_DIA is left at 5.
        Programa.Escribir("APU.TXT", "A001;1;16/03/2024;0;1;57200000;Cobro;C1;D;0;12,50", "A001;1;16/03/2024;0;2;43000001;Cobro;C1;H;0;12,50")
        Programa.Ejecutar()
        Assert.Equal({"31|1", "31|2"}, Programa.Filas("SELECT ASIAPU, ORDAPU FROM F_APU WHERE CUEAPU <> '1' ORDER BY ASIAPU, ORDAPU"))
        Assert.Equal({"1|5"}, Programa.Filas("SELECT * FROM F_DIA"))
    End Sub

    ''' <summary>
    ''' A line already stored adds its stored amounts to its account and to the levels of the
    ''' account format (3, 4 and 5 digits), in the month of its date; a new line moves no balance.
    ''' </summary>
    <Fact>
    Public Sub LineaGuardada_SusImportesGuardadosSeSumanAlSaldoDeCadaNivel()
        ' Entry 10 is stored with two lines of 80 each, and its debit line also has IMEAPU 2.
        ' Account 430 already has a row with 5 on the debit side and 7 on the credit side.
        Dim Programa = ConectorTests.Preparado("INSERT INTO F_APU (DIAAPU, FECAPU, ASIAPU, ORDAPU, CUEAPU, [D-HAPU], IMEAPU, IMPAPU) VALUES " &
                                 "(1, '2024-03-15 00:00:00', 10, 1, '43000001', 'D', 2, 80), (1, '2024-03-15 00:00:00', 10, 2, '70000000', 'H', 0, 80)",
                                 "INSERT INTO F_SAL (CUESAL, DIASAL, PD3SAL, PH3SAL) VALUES ('430', 1, 5, 7)")
        Programa.Escribir("APU.TXT", "A001;1;15/03/2024;10;1;43000001;Factura 1;F1;D;0;121,00", "A001;1;15/03/2024;10;2;70000000;Factura 1;F1;H;0;100,00",
                          "A001;1;15/03/2024;10;3;47700000;Factura 1;F1;H;0;21,00")
        Programa.Ejecutar()
        Assert.Equal({"1|2024-03-15|10|1|43000001|D|0|121", "1|2024-03-15|10|2|70000000|H|0|100", "1|2024-03-15|10|3|47700000|H|0|21"}, Programa.Filas(Apuntes))
        Assert.Equal({"430|1|85|7|2|0|0", "4300|1|80|0|2|0|0", "43000|1|80|0|2|0|0", "43000001|1|80|0|2|0|0",
                      "700|1|0|80|0|0|0", "7000|1|0|80|0|0|0", "70000|1|0|80|0|0|0", "70000000|1|0|80|0|0|0"},
                     Programa.Filas("SELECT CUESAL, DIASAL, PD3SAL, PH3SAL, ED3SAL, EH3SAL, PD4SAL FROM F_SAL ORDER BY CUESAL"))
    End Sub

End Class
