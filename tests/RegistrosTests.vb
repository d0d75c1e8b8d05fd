''' <summary>The VAT registers with their breakdowns, their payment lines and the effects (IVR, IVS, LCP, EFC, EFP).</summary>
Public Class RegistrosTests

    ''' <summary>
    ''' An IVR (R001) or IVS (S001) line: code, book, invoice, base, invoice and entry dates, then
    ''' empty fields up to Resto, which starts at the register's FRO field.
    ''' </summary>
    Private Shared Function Registro(Tipo As String, Codigo As Integer, Libro As String, Factura As String, Base As String, FechaFactura As String, Fecha As String, Resto As String) As String
        ' The join gives 12 fields. 54 more separators put Resto at field 66 for R001, and 62 put
        ' it at field 74 for S001.
        Return String.Join(";", Tipo, Codigo, Libro, "", Factura, "", "", "", "", Base, FechaFactura, Fecha) & New String(";"c, If(Tipo = "R001", 54, 62)) & Resto
    End Function

    Private Shared Function Ceros(Campos As Integer) As String
        ' Ceros(10) gives ten '0,00' fields with no separator at either end, so callers add their
        ' own ';'.
        Return String.Join(";", Enumerable.Repeat("0,00", Campos))
    End Function

    <Fact>
    Public Sub IVR_ActualizaElCodigoGuardadoEInsertaElNuevoConSuDesglose()
        ' Stored code 1 has LIBIVR 'L' and CFGIVR 5. The empty book field keeps 'L' and CFGIVR is
        ' not overwritten, while new code 2 is expected with -1.
        Dim Programa = ConectorTests.Preparado("INSERT INTO F_IVR (CODIVR, LIBIVR, FACIVR, CFGIVR) VALUES (1, 'L', 'F0', 5)")
        ' Resto fills FRO, OBS, three empty fields, TIR and NSU, so the three amounts land at
        ' field 73. Code 2 leaves Resto empty, and its FROIVR comes back equal to its invoice
        ' date. '1.234,56' reads 1234.56.
        Programa.Escribir("IVR.TXT", Registro("R001", 1, "", "F1", "100,50", "31/12/2024", "02/01/2025", "05/01/2025;Obs;;;;2;9;50,00;21,00;10,50"),
                          Registro("R001", 2, "A", "F2", "1.234,56", "15/01/2024", "16/01/2024", ""))
        Programa.Ejecutar()
        Assert.Equal({"1|L|F1|100.5|2024-12-31|2025-01-02|2025-01-05|Obs|2|9|5", "2|A|F2|1234.56|2024-01-15|2024-01-16|2024-01-15||0|0|-1"},
                     Programa.Filas("SELECT CODIVR, LIBIVR, FACIVR, BICIVR, date(FFAIVR), date(FECIVR), date(FROIVR), OBSIVR, TIRIVR, NSUIVR, CFGIVR FROM F_IVR ORDER BY CODIVR"))
        ' The amounts at fields 73 to 75 give the only breakdown row, at position 4.
        Assert.Equal({"1|4|50|21|10.5"}, Programa.Filas("SELECT CODPIR, POSPIR, BAIPIR, PIVPIR, CIVPIR FROM F_PIR"))
    End Sub

    <Fact>
    Public Sub IVS_ActualizaElCodigoGuardadoEInsertaElNuevoConSuDesglose()
        Dim Programa = ConectorTests.Preparado("INSERT INTO F_IVS (CODIVS, LIBIVS, CFGIVS) VALUES (1, 'L', 5)")
        ' FRO is left empty here and comes back as the invoice date 2024-02-14. IBASIVS takes
        ' 7,75, so the breakdown starts at field 81. 29/02/2024 is a leap day.
        Programa.Escribir("IVS.TXT", Registro("S001", 1, "", "G1", "80,25", "14/02/2024", "15/02/2024", ";Obs;;;;2;7,75;60,00;21,00;12,60"),
                          Registro("S001", 2, "B", "G2", "1.000,00", "29/02/2024", "01/03/2024", ""))
        Programa.Ejecutar()
        Assert.Equal({"1|L|G1|80.25|2024-02-14|2024-02-15|2024-02-14|Obs|2|7.75|5", "2|B|G2|1000|2024-02-29|2024-03-01|2024-02-29||0|0|-1"},
                     Programa.Filas("SELECT CODIVS, LIBIVS, FACIVS, BICIVS, date(FFAIVS), date(FECIVS), date(FROIVS), OBSIVS, TIRIVS, IBASIVS, CFGIVS FROM F_IVS ORDER BY CODIVS"))
        Assert.Equal({"1|4|60|21|12.6"}, Programa.Filas("SELECT CODPIS, POSPIS, BAIPIS, PIVPIS, CIVPIS FROM F_PIS"))
    End Sub

    <Fact>
    Public Sub LCP_ActualizaPorFicheroFichaYLineaEInsertaLaNueva()
        ' A stored row is matched by file, code and line. 'IVR;1;1' updates it: the empty date and
        ' effect keep 2024-01-20 and E1. 'IVS;1;1' is a different key and is inserted.
        Dim Programa = ConectorTests.Preparado("INSERT INTO F_LCP VALUES ('IVR', 1, 1, '2024-01-20 00:00:00', 60.5, 'E1', 'Cobro')")
        Programa.Escribir("LCP.TXT", "CP001;IVR;1;1;;99,99;;Cambiado", "CP001;IVS;1;1;31/01/2024;1.234,56;E2;Pago")
        Programa.Ejecutar()
        Assert.Equal({"IVR|1|1|2024-01-20|99.99|E1|Cambiado", "IVS|1|1|2024-01-31|1234.56|E2|Pago"},
                     Programa.Filas("SELECT FICLCP, CODLCP, LINLCP, date(FECLCP), IMPLCP, EFELCP, CPTLCP FROM F_LCP ORDER BY FICLCP"))
    End Sub

    <Fact>
    Public Sub EFC_ActualizaElEfectoGuardadoEInsertaElNuevo()
        ' The stored C1 keeps its account when the line leaves that field empty. C2's fields 13
        ' and 15 fill DIAEFC and NASEFC, while C1's line stops at field 12 and both read 0.
        Dim Programa = ConectorTests.Preparado("INSERT INTO F_EFC (CODEFC, CUEEFC, NOMEFC) VALUES ('C1', '43000001', 'Cliente')")
        Programa.Escribir("EFC.TXT", "EC001;C1;15/01/2024;;Cliente uno;;;;;15/03/2024;121,61;P", "EC001;C2;31/01/2024;43000002;Otro;;;;;30/04/2024;1.000,50;C;1;;5;2")
        Programa.Ejecutar()
        Assert.Equal({"C1|2024-01-15|43000001|Cliente uno|2024-03-15|121.61|P|0|0", "C2|2024-01-31|43000002|Otro|2024-04-30|1000.5|C|1|5"},
                     Programa.Filas("SELECT CODEFC, date(FECEFC), CUEEFC, NOMEFC, date(VENEFC), IMPEFC, ESTEFC, DIAEFC, NASEFC FROM F_EFC ORDER BY CODEFC"))
    End Sub

    <Fact>
    Public Sub EFP_ActualizaElEfectoGuardadoEInsertaElNuevo()
        ' These are the same field positions and update rules as EFC, on the F_EFP columns.
        Dim Programa = ConectorTests.Preparado("INSERT INTO F_EFP (CODEFP, CUEEFP, NOMEFP) VALUES ('P1', '40000001', 'Proveedor')")
        Programa.Escribir("EFP.TXT", "EP001;P1;15/01/2024;;Proveedor uno;;;;;15/03/2024;97,10;P", "EP001;P2;31/01/2024;40000002;Otro;;;;;30/04/2024;2,50;C;1;;5;2")
        Programa.Ejecutar()
        Assert.Equal({"P1|2024-01-15|40000001|Proveedor uno|2024-03-15|97.1|P|0|0", "P2|2024-01-31|40000002|Otro|2024-04-30|2.5|C|1|5"},
                     Programa.Filas("SELECT CODEFP, date(FECEFP), CUEEFP, NOMEFP, date(VENEFP), IMPEFP, ESTEFP, DIAEFP, NASEFP FROM F_EFP ORDER BY CODEFP"))
    End Sub

    <Fact>
    Public Sub Desgloses_BloqueACerosSeSaltaConElQuinto_NuevoSinBaseNoSeGuarda_GuardadoSeActualiza()
        Dim Programa = ConectorTests.Preparado("INSERT INTO F_PIR (CODPIR, POSPIR, BAIPIR, PIVPIR) VALUES (3, 4, 50, 21)")
        ' 71 separators after 'R001;n' leave fields 3 to 72 empty, so the first amount lands at
        ' field 73, where the IVR breakdown starts.
        Dim Vacios = New String(";"c, 71)
        ' Field 73 opens position 4 and field 83 opens position 5, ten fields apart, as code 2's
        ' expected position shows.
        Programa.Escribir("IVR.TXT", "R001;1" & Vacios & Ceros(10) & ";20,00;10,00",
                          "R001;2" & Vacios & "0,00;21,00;" & Ceros(8) & ";5,00;10,00",
                          "R001;3" & Vacios & "0,00;10,00")
        Programa.Ejecutar()
        Assert.Equal({"1", "2", "3"}, Programa.Filas("SELECT CODIVR FROM F_IVR ORDER BY CODIVR"))
        ' Code 1 has an all-zero block at position 4, and its 20/10 block at position 5 is
        ' expected to be skipped as well. Code 2's position 4 has base 0 and no stored row, so it
        ' is not saved, and only 5/10 at position 5 is. Code 3's base 0 updates the stored row (3,
        ' 4) to 0 and 10.
        Assert.Equal({"2|5|5|10", "3|4|0|10"}, Programa.Filas("SELECT CODPIR, POSPIR, BAIPIR, PIVPIR FROM F_PIR ORDER BY CODPIR, POSPIR"))
    End Sub

    <Fact>
    Public Sub SinColumnasNSUIVRNiIBASIVS_ElDesgloseVieneUnCampoAntes()
        Dim Programa = ConectorTests.Preparado("ALTER TABLE F_IVR DROP COLUMN NSUIVR", "ALTER TABLE F_IVS DROP COLUMN IBASIVS")
        ' Without the dropped columns, the amounts start one field earlier: field 72 instead of 73
        ' for IVR, and field 80 instead of 81 for IVS.
        Programa.Escribir("IVR.TXT", "R001;1" & New String(";"c, 70) & "40,00;21,00")
        Programa.Escribir("IVS.TXT", "S001;1" & New String(";"c, 78) & "30,00;10,00")
        Programa.Ejecutar()
        Assert.Equal({"1|4|40|21"}, Programa.Filas("SELECT CODPIR, POSPIR, BAIPIR, PIVPIR FROM F_PIR"))
        Assert.Equal({"1|4|30|10"}, Programa.Filas("SELECT CODPIS, POSPIS, BAIPIS, PIVPIS FROM F_PIS"))
    End Sub

    <Fact>
    Public Sub TipoDeRegistroErroneo_CortaElFicheroYNombraSuRegistro()
        Dim Programa = ConectorTests.Preparado()
        Programa.Escribir("IVR.TXT", "R001;1", "S001;2", "R001;3")
        Programa.Escribir("EFC.TXT", "EC001;C1", "EP001;C2")
        Programa.Ejecutar()
        Assert.Equal({"1"}, Programa.Filas("SELECT CODIVR FROM F_IVR"))
        Assert.Equal({"C1"}, Programa.Filas("SELECT CODEFC FROM F_EFC"))
        Assert.Contains("IVA/IGIC repercutido: (2/00) Identificador de registro no válido.", Programa.Leer("ERRORES.TXT"))
        Assert.Contains("Efectos de Cobro: (2/00) Identificador de registro no válido.", Programa.Leer("ERRORES.TXT"))
    End Sub

End Class
