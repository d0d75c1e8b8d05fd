''' <summary>
''' Drives the connector exe end to end through Conector. The first two tests run it with no INI and
''' then with no database, and check the texts it leaves in ERRORES.TXT and FINAL.TXT. The rest load
''' MAE, CLI and PRO files into a prepared database and read the tables back. Preparado is the
''' shared setup, also used by the other test classes: it writes the INI and creates the database
''' with any extra SQL, all before Ejecutar starts the exe.
''' </summary>
Public Class ConectorTests

    <Fact>
    Public Sub SinIni_TerminaConErrorYNotaFinal()
        Dim Programa As New Conector
        Programa.Ejecutar()
        ' The expected text joins Carpeta and the file name with a backslash, the separator the
        ' message is expected to carry even when the run is under Mono.
        Assert.Contains("No es posible abrir el archivo: " & Programa.Carpeta & "\Conector ContaSOL.ini", Programa.Leer("ERRORES.TXT"))
        Assert.Contains("Proceso terminado", Programa.Leer("FINAL.TXT"))
        Assert.Contains("Conector ContaSOL", Programa.Leer("FINAL.TXT"))
    End Sub

    <Fact>
    Public Sub SinBaseDeDatos_TerminaConError()
        Dim Programa As New Conector
        Programa.EscribirIni()
        Programa.Ejecutar()
        Assert.Contains("No existe la base de datos: " & Programa.Carpeta & "\EMP2024.accdb", Programa.Leer("ERRORES.TXT"))
        Assert.Contains("Proceso terminado", Programa.Leer("FINAL.TXT"))
    End Sub

    ''' <summary>The INI and an empty company database, ready for the TXT files.</summary>
    Friend Shared Function Preparado(ByVal ParamArray SqlAdicional() As String) As Conector
        Dim Programa As New Conector
        Programa.EscribirIni()
        ' The ParamArray is passed on whole, and CrearBaseDeDatos appends its statements, joined
        ' with ';', after the schema script.
        Programa.CrearBaseDeDatos(SqlAdicional)
        Return Programa
    End Function

    <Fact>
    Public Sub MAE_InsertaLasCuentas()
        Dim Programa = Preparado()
        ' The second line has one field fewer than the first, and its memo column is expected back
        ' empty.
        Programa.Escribir("MAE.TXT", "M001;43000001;Cliente uno;;1;0;0;memo", "M001;57200000;Banco;Bank;2;1;1")
        Programa.Ejecutar()
        Assert.Equal({"43000001|Cliente uno||1|0|0|memo", "57200000|Banco|Bank|2|1|1|"}, Programa.Filas("SELECT * FROM F_MAE ORDER BY CODMAE"))
        Assert.Contains("Proceso terminado", Programa.Leer("FINAL.TXT"))
    End Sub

    <Fact>
    Public Sub CLI_InsertaLosClientesConImportesEnEspañol()
        Dim Programa = Preparado()
        ' The 15-digit phone comes back cut to its first 12 digits. '15,00', '21,00' and '5,20'
        ' read 15, 21 and 5.2. The short second line leaves the text columns empty and the amounts
        ' at 0.
        Programa.Escribir("CLI.TXT", "C001;1;1;Pérez SL;5;B12345678;-1;Juan;;;;;;;;0;15,00;0;0;1;21,00;5,20;43000001;C/;Mayor;1;28001;Madrid;Madrid;España;915551234567890",
                          "C001;2;2;López SA")
        Programa.Ejecutar()
        Assert.Equal({"1|Pérez SL|B12345678|15|21|5.2|43000001|Madrid|915551234567", "2|López SA||0|0|0|||"},
                     Programa.Filas("SELECT CODCLI, NOMCLI, CIFCLI, RETCLI, IVACLI, RECCLI, NCOCLI, POBCLI, TELCLI FROM F_CLI ORDER BY CODCLI"))
    End Sub

    <Fact>
    Public Sub PRO_InsertaLosProveedores()
        Dim Programa = Preparado()
        Programa.Escribir("PRO.TXT", "P001;7;Proveedor siete;1;B7", "P001;8;Proveedor ocho;2;B8")
        Programa.Ejecutar()
        Assert.Equal({"7|Proveedor siete|1|B7", "8|Proveedor ocho|2|B8"}, Programa.Filas("SELECT CODPRO, NOMPRO, IFIPRO, CIFPRO FROM F_PRO ORDER BY CODPRO"))
    End Sub

    <Fact>
    Public Sub CodigoGuardado_SeActualizaYElCampoVacioConservaSuValor()
        Dim Programa = Preparado("INSERT INTO F_MAE VALUES ('43000001', 'Nombre guardado', 'Ext', 1, 0, 0, 'memo')")
        ' For a stored code, an empty field keeps the stored value. 43000001 keeps its name, its
        ' three numbers and its memo, and takes only 'Ext nuevo'.
        Programa.Escribir("MAE.TXT", "M001;43000001;;Ext nuevo;;;;", "M001;70000000;Ventas;;0;0;0;")
        Programa.Ejecutar()
        Assert.Equal({"43000001|Nombre guardado|Ext nuevo|1|0|0|memo", "70000000|Ventas||0|0|0|"}, Programa.Filas("SELECT * FROM F_MAE ORDER BY CODMAE"))
    End Sub

    <Fact>
    Public Sub TipoDeRegistroErroneo_CortaEseFicheroYFaltarUnoNoDetieneLosDemas()
        Dim Programa = Preparado()
        Programa.Escribir("MAE.TXT", "M001;43000001;Cliente uno", "X001;43000002;Otro", "M001;43000003;Tercero")
        Programa.Escribir("PRO.TXT", "P001;7;Proveedor siete")
        Programa.Ejecutar()
        Assert.Equal({"43000001"}, Programa.Filas("SELECT CODMAE FROM F_MAE"))
        Assert.Contains("Maestro: (2/00) Identificador de registro no válido.", Programa.Leer("ERRORES.TXT"))
        Assert.Contains("Clientes: (0/) ", Programa.Leer("ERRORES.TXT"))
        Assert.Equal({"7"}, Programa.Filas("SELECT CODPRO FROM F_PRO"))
    End Sub

    <Fact>
    Public Sub TablaQueNoSePuedeLeer_ElErrorNombraLaTabla()
        ' Dropping F_CLI makes the CLI load fail, and only the table name in the error text is
        ' checked.
        Dim Programa = Preparado("DROP TABLE F_CLI")
        Programa.Escribir("CLI.TXT", "C001;1;1;Pérez SL")
        Programa.Ejecutar()
        Assert.Contains("F_CLI", Programa.Leer("ERRORES.TXT"))
    End Sub

End Class
