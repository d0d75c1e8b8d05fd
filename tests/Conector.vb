Imports System.IO
Imports System.Text
Imports Mono.Data.Sqlite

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

    ''' <summary>An empty company database EMP2024.accdb, made from the stand-in's schema.</summary>
    Public Sub CrearBaseDeDatos(ByVal ParamArray SqlAdicional() As String)
        Consultar(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EmpresaContaSOL.sql")) & String.Join(";", SqlAdicional))
    End Sub

    ''' <summary>Runs SQL on the company database and returns the rows of its last SELECT.</summary>
    Public Function Consultar(ByVal Sql As String) As DataTable
        Dim Tabla As New DataTable
        Using Conexion As New SqliteConnection("Data Source=" & Path.Combine(Carpeta, "EMP2024.accdb"))
            Conexion.Open()
            Using Comando As New SqliteCommand(Sql, Conexion), Lector = Comando.ExecuteReader()
                Tabla.Load(Lector)
            End Using
        End Using
        Return Tabla
    End Function

    ''' <summary>The rows of a query, each as its values joined with "|".</summary>
    Public Function Filas(ByVal Sql As String) As String()
        Return Consultar(Sql).Rows.Cast(Of DataRow).Select(Function(Fila) String.Join("|", Fila.ItemArray)).ToArray
    End Function

    Public Sub Escribir(ByVal Nombre As String, ByVal ParamArray Lineas() As String)
        File.WriteAllLines(Path.Combine(Carpeta, Nombre), Lineas, Latin1)
    End Sub

    ''' <summary>A result file: the program writes ERRORES.TXT and FINAL.TXT in UTF-8.</summary>
    Public Function Leer(ByVal Nombre As String) As String
        Dim Ruta = Path.Combine(Carpeta, Nombre)
        Return If(File.Exists(Ruta), File.ReadAllText(Ruta), "")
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
