''' <summary>
''' Folders the library reads from.
''' </summary>
Module Paths

    ''' <summary>
    ''' The application's folder, without the closing separator, where Menu.xml and Iconos lie.
    ''' </summary>
    Public Function AppPath() As String
        Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar)
    End Function

End Module
