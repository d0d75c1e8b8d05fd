Imports System.IO
Imports System.Text

' WinForms under Mono keeps one message loop a thread: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the connector as a user does: its exe, copied with its libraries into a folder of its own,
''' started under Mono beside "Conector ContaSOL.ini". The TXT folder and the ContaSOL folder are
''' both that folder.
''' </summary>
Public Class Conector
    Public Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)
    Public ReadOnly Carpeta As String = Path.Combine(Path.GetTempPath(), "conector-" & Guid.NewGuid.ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Carpeta)
        For Each Fichero In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            If Not Path.GetFileName(Fichero).StartsWith("xunit") Then File.Copy(Fichero, Path.Combine(Carpeta, Path.GetFileName(Fichero)))
        Next
    End Sub

    ''' <summary>The INI for company EMP, year 2024, separator ";".</summary>
    Public Sub EscribirIni()
        Escribir("Conector ContaSOL.ini", Carpeta, Carpeta, "EMP", "2024", ";", "Prueba", "Traspasando datos", "Texto")
    End Sub

    Public Sub Escribir(ByVal Nombre As String, ByVal ParamArray Lineas() As String)
        File.WriteAllLines(Path.Combine(Carpeta, Nombre), Lineas, Latin1)
    End Sub

    Public Function Leer(ByVal Nombre As String) As String
        Dim Ruta = Path.Combine(Carpeta, Nombre)
        Return If(File.Exists(Ruta), File.ReadAllText(Ruta, Latin1), "")
    End Function

    ''' <summary>Starts the exe with the Spanish locale and waits for it to end.</summary>
    Public Sub Ejecutar()
        Dim Inicio As New ProcessStartInfo("mono", "ConectorContaSOL.exe") With {.WorkingDirectory = Carpeta, .UseShellExecute = False}
        Inicio.EnvironmentVariables("LANG") = "es_ES.UTF-8"
        Inicio.EnvironmentVariables("MONO_IOMAP") = "all"
        Using Proceso = Process.Start(Inicio)
            If Not Proceso.WaitForExit(120000) Then Proceso.Kill()
        End Using
    End Sub
End Class
