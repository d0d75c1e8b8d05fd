''' <summary>
''' On load, creates its Clase_ConectorContaSOL, passing itself, and immediately runs that class's
''' process.
''' </summary>
Public Class Form_ConectorContaSOL

    Public V_MiClase As Clase_ConectorContaSOL

    Private Sub Form_ConectorContaSOL_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        V_MiClase = New Clase_ConectorContaSOL(Me)
        V_MiClase.prc_RealizarProceso(Me)
    End Sub
End Class
