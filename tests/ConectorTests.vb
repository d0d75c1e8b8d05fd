Public Class ConectorTests

    <Fact>
    Public Sub SinIni_TerminaConErrorYNotaFinal()
        Dim Programa As New Conector
        Programa.Ejecutar()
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

End Class
