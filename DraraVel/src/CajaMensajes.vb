''' <summary>
''' Avisos en una ventana propia, sin botones, que se cierra sola pasados los segundos indicados.
''' </summary>
Public Class CajaMensajes

    Public Shared Sub Add(ByVal Texto As String, ByVal Propietario As System.Windows.Forms.Form, ByVal Tipo As TiposMensaje, ByVal Segundos As Integer)
        Dim Caja As New System.Windows.Forms.Form With {.Text = Tipo.ToString, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink,
                                                         .FormBorderStyle = FormBorderStyle.FixedToolWindow, .StartPosition = FormStartPosition.CenterScreen}
        Caja.Controls.Add(New Label With {.Text = Texto, .AutoSize = True, .Padding = New Padding(12)})
        ' Seconds become milliseconds, so 3 gives 3000; a Segundos below 1 gives an Interval of 0
        ' or less, which the timer rejects.
        Dim Reloj As New Timer With {.Interval = Segundos * 1000}
        ' The first tick disposes the timer, so it fires only once and then closes the box.
        AddHandler Reloj.Tick, Sub()
                                   Reloj.Dispose()
                                   Caja.Close()
                               End Sub
        ' Show is modeless, so Add returns at once while the box stays up.
        Caja.Show(Propietario)
        Reloj.Start()
    End Sub

End Class

Public Enum TiposMensaje
    Critico
End Enum
