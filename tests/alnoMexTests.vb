Imports alnoMex

Public Class alnoMexTests

    ''' <summary>Gives the tests the protected key handling of txtCUE, as typing does.</summary>
    Private Class txtCUEPrueba
        Inherits txtCUE
        Public Sub Pulsar(ByVal Tecla As Keys)
            OnKeyDown(New KeyEventArgs(Tecla))
        End Sub
    End Class

    <Fact>
    Public Sub txtCUE_EnterRellenaConCerosHastaLosDigitos()
        Using Cuenta As New txtCUEPrueba
            Cuenta.DigAgr1 = 7
            Cuenta.ForzAgrup = True
            Cuenta.Formateo = "001110000"
            Cuenta.Text = "43.5"
            Cuenta.Pulsar(Keys.Enter)
            Assert.Equal("4300005", Cuenta.Valor)
        End Using
    End Sub

End Class
