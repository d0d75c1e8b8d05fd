''' <summary>
''' Keeps a plain-text log file: the constructor creates or empties it, and each prc_GrabaLinea call
''' reopens it for appending, writes one line and closes it again.
''' </summary>
Public Class FicheroLogErrores

    Dim v_FicheroLog As IO.StreamWriter
    Dim v_Fichero As String = ""

    Public Sub New(ByVal Fichero As String)

        v_Fichero = Fichero

        v_FicheroLog = New IO.StreamWriter(v_Fichero, False)
        v_FicheroLog.Close()
        v_FicheroLog.Dispose()

    End Sub

    Public Sub prc_GrabaLinea(ByVal Texto As String)

        v_FicheroLog = New IO.StreamWriter(v_Fichero, True)
        v_FicheroLog.WriteLine(Texto)

        v_FicheroLog.Close()
        v_FicheroLog.Dispose()

    End Sub

End Class
