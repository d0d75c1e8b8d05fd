' Stand-in for ComponentOne's C1Zip (C1.C1Zip), which can't be had here: only the members that
' DraraVel calls, written from its callers, handing on to System.IO.Compression.
Imports System.IO
Imports System.IO.Compression

Namespace C1.C1Zip

    ''' <summary>A zip file opened for reading.</summary>
    Public Class C1ZipFile
        Private Archivo As ZipArchive

        Public ReadOnly Property Entries As C1ZipEntryCollection

        Public Sub Open(ByVal fileName As String)
            Archivo = New ZipArchive(File.OpenRead(fileName), ZipArchiveMode.Read)
            _Entries = New C1ZipEntryCollection(Archivo)
        End Sub

        Public Sub Close()
            Archivo.Dispose()
        End Sub
    End Class

    ''' <summary>The entries of a zip file, by their name inside it ("folder/name.ico").</summary>
    Public Class C1ZipEntryCollection
        Private ReadOnly Archivo As ZipArchive

        Friend Sub New(ByVal Archivo As ZipArchive)
            Me.Archivo = Archivo
        End Sub

        Public Function Contains(ByVal name As String) As Boolean
            Return Archivo.GetEntry(name) IsNot Nothing
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As C1ZipEntry
            Get
                Return New C1ZipEntry(Archivo.GetEntry(name))
            End Get
        End Property
    End Class

    ''' <summary>One entry of a zip file.</summary>
    Public Class C1ZipEntry
        Private ReadOnly Entrada As ZipArchiveEntry

        Friend Sub New(ByVal Entrada As ZipArchiveEntry)
            Me.Entrada = Entrada
        End Sub

        Public Function OpenReader() As Stream
            Return Entrada.Open()
        End Function
    End Class

End Namespace
