''' <summary>
''' Ejemplo de alnoMex: un formulario con cada control; la línea de abajo muestra lo que devuelven.
''' </summary>
Public Class Form_Ejemplo
    Inherits Form

    ''' <summary>
    ''' All controls are built as field initialisers, so they exist before New runs; each formatted
    ''' box is tied to its caption through LabelEnlazado.
    ''' </summary>
    Private lblNOM As New Label With {.Text = "Nombre", .Location = New Point(12, 15), .AutoSize = True}
    Private txtNOM As New txtTEX With {.Location = New Point(170, 12), .Width = 250, .LabelEnlazado = lblNOM, .Descripcion = "Nombre y apellidos"}
    Private lblCCC As New Label With {.Text = "Cuenta de cotización", .Location = New Point(12, 45), .AutoSize = True}
    ''' <summary>
    ''' txtCCC and txtNSS use a Formato and raise ErrorFormato, which one shared handler below
    ''' receives.
    ''' </summary>
    Private WithEvents txtCCC As New txtTEX With {.Location = New Point(170, 42), .Width = 250, .LabelEnlazado = lblCCC, .Formato = txtTEX.eTiposFormato.CuentaCotizacion}
    Private lblNSS As New Label With {.Text = "Nº Seguridad Social", .Location = New Point(12, 75), .AutoSize = True}
    Private WithEvents txtNSS As New txtTEX With {.Location = New Point(170, 72), .Width = 250, .LabelEnlazado = lblNSS, .Formato = txtTEX.eTiposFormato.NumeroSeguridadSocial}
    Private lblCUE As New Label With {.Text = "Subcuenta", .Location = New Point(12, 105), .AutoSize = True}
    Private WithEvents txtSUB As New txtCUE With {.Location = New Point(170, 102), .Width = 250, .LabelEnlazado = lblCUE, .Descripcion = "Código o 43.5"}
    Private lblPAG As New Label With {.Text = "Forma de pago", .Location = New Point(12, 135), .AutoSize = True}
    Private WithEvents cmbPAG As New cmbCOM With {.Location = New Point(170, 132), .Width = 250}
    Private lblCOL As New Label With {.Text = "Color", .Location = New Point(12, 165), .AutoSize = True}
    ''' <summary>
    ''' cmbCOL takes string keys (Tipo Texto), and DropDownList stops free typing; cmbPAG keeps its
    ''' default Tipo with Integer keys.
    ''' </summary>
    Private WithEvents cmbCOL As New cmbCOM With {.Location = New Point(170, 162), .Width = 250, .DropDownStyle = ComboBoxStyle.DropDownList, .Tipo = cmbCOM.TiposCombo.Texto}
    Private WithEvents btnFEC As New Button With {.Text = "Fecha...", .Location = New Point(12, 195), .AutoSize = True}
    Private lblFEC As New Label With {.Location = New Point(170, 200), .AutoSize = True}
    ''' <summary>
    ''' Draws a horizontal line from X1 12 to X2 420 at Y 235, separating the fields from the status
    ''' label.
    ''' </summary>
    Private linSEP As New sLine With {.X1 = 12, .Y = 235, .X2 = 420, .BorderWidth = 2, .BorderColor = Color.SteelBlue}
    Private lblEST As New Label With {.Location = New Point(12, 245), .Size = New Size(410, 40)}

    Public Sub New()
        Text = "Ejemplo alnoMex"
        ClientSize = New Size(435, 290)
        ' The controls are added in one AddRange before the combos are filled.
        Controls.AddRange(New Control() {lblNOM, txtNOM, lblCCC, txtCCC, lblNSS, txtNSS, lblCUE, txtSUB, lblPAG, cmbPAG, lblCOL, cmbCOL, btnFEC, lblFEC, linSEP, lblEST})

        cmbPAG.Valores = New Dictionary(Of Integer, String) From {{1, "Contado"}, {2, "Transferencia"}, {3, "Recibo domiciliado"}, {4, "Pagaré"}, {5, "Tarjeta"}}
        ' 2 is the key of "Transferencia" in Valores.
        cmbPAG.Seleccionar(2)
        cmbCOL.Valores = New Dictionary(Of String, String) From {{"R", "Rojo"}, {"V", "Verde"}, {"A", "Azul"}}
        ' Colores uses the same keys as Valores.
        cmbCOL.Colores = New Dictionary(Of String, String) From {{"R", "255"}, {"V", "65280"}, {"A", "16711680"}}
        ' The function passed upper-cases whatever text it receives.
        cmbCOL.prc_AsignaTraductor(Function(Texto) Texto.ToUpper)
        cmbCOL.Seleccionar("V")
    End Sub

    ''' <summary>
    ''' One handler serves both formatted boxes and writes their message to lblEST.
    ''' </summary>
    Private Sub txtCCC_ErrorFormato(ByVal sender As Object, ByVal Mensaje As String) Handles txtCCC.ErrorFormato, txtNSS.ErrorFormato
        lblEST.Text = Mensaje
    End Sub

    ''' <summary>
    ''' Shows both Valor and Tecleado once txtSUB has validated, so the two can be compared.
    ''' </summary>
    Private Sub txtSUB_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtSUB.Validated
        lblEST.Text = "Subcuenta " & txtSUB.Valor & " (tecleado " & txtSUB.Tecleado & ")"
    End Sub

    ''' <summary>
    ''' Both combos share this handler, so the status line always shows both current selections.
    ''' </summary>
    Private Sub cmbPAG_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbPAG.SelectedIndexChanged, cmbCOL.SelectedIndexChanged
        lblEST.Text = "Forma de pago " & CStr(cmbPAG.Seleccionado) & ", color " & CStr(cmbCOL.Seleccionado)
    End Sub

    Private Sub btnFEC_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFEC.Click
        ' Calendario se cierra al elegir, con Escape o al perder el foco; 1900-01-01 es cancelar.
        Dim Cal As New Calendario With {.Fecha = Today, .Location = btnFEC.PointToScreen(New Point(0, btnFEC.Height))}
        ' Shown modeless, then messages are pumped with DoEvents every 10 ms until Cal.Salir,
        ' which keeps the form responsive while waiting; Fecha is read before Dispose.
        Cal.Show(Me)
        Do Until Cal.Salir
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        lblFEC.Text = If(Cal.Fecha = New Date(1900, 1, 1), "Cancelado", Cal.Fecha.ToShortDateString)
        Cal.Dispose()
    End Sub

End Class
