''' <summary>
''' The bytes of one .ico file, handing out the icon of the size asked for.
''' </summary>
Public Class cl_Iconos
    Implements IDisposable

    Public Enum TipoIcono
        Size16 = 16
        Size32 = 32
    End Enum

    Private Datos() As Byte

    Public Sub New(ByVal Flujo As IO.Stream)
        Dim Copia As New IO.MemoryStream
        Flujo.CopyTo(Copia)
        Datos = Copia.ToArray
    End Sub

    ''' <summary>
    ''' The image of the file nearest to the size; it stays usable after Dispose.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Tipo As TipoIcono) As Icon
        Get
            Return New Icon(New IO.MemoryStream(Datos), Tipo, Tipo)
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Datos = Nothing
    End Sub

End Class
