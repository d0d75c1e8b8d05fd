' Builds the ribbon search box. A 150-pixel panel in the given color, with a gray line near its
' bottom, holds a white borderless text box and a hidden combo at the same left offset, with the
' text box in front. All three are stored on the given cl_Ribbon so it can drive them later. The
' panel is returned for hosting.
Imports alnoMex
Module ControlBusqueda
    Public Function fnc_ControlBusqueda(Clase_Ribbon As cl_Ribbon, ColorText As Color) As Windows.Forms.Control
        Dim panBUS As New System.Windows.Forms.Panel
        panBUS.Width = 150
        panBUS.BackColor = ColorText
        AddHandler panBUS.Paint, AddressOf panBUS_Paint

        'Caja de texto
        Dim txtBUS = New txtTEX
        txtBUS.Text = ""
        txtBUS.Width = 140
        txtBUS.TabStop = False
        txtBUS.BorderStyle = BorderStyle.None
        txtBUS.BackColor = Color.White
        txtBUS.ForeColor = Color.Black
        ' The panel color is kept on the text box as an ARGB integer in Tag.
        txtBUS.Tag = ColorText.ToArgb
        txtBUS.Descripcion = "Buscar opción"


        'ComboBox LUPA
        Dim cmbBUS As New cmbCOM
        cmbBUS.DropDownClasico = False
        cmbBUS.DrawMode = DrawMode.OwnerDrawVariable
        cmbBUS.FlatStyle = FlatStyle.Flat
        cmbBUS.ItemHeight = 13
        cmbBUS.EsBusquedaMenu = True
        ' The combo starts hidden and sits behind the text box; the text box is what shows at
        ' first.
        cmbBUS.Visible = False
        cmbBUS.Width = 140
        cmbBUS.DropDownWidth = 300


        panBUS.Controls.Add(txtBUS)
        panBUS.Controls.Add(cmbBUS)

        txtBUS.Left = 5
        cmbBUS.Left = 5
        cmbBUS.TabStop = False
        ' Both controls share Left 5, so BringToFront keeps the text box drawn above the combo.
        txtBUS.BringToFront()
        Clase_Ribbon.cmbBUS = cmbBUS
        Clase_Ribbon.txtBUS = txtBUS
        Clase_Ribbon.panBUS = panBUS

        Return panBUS
    End Function

    Private Sub panBUS_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs)
        Dim panel As System.Windows.Forms.Panel
        panel = CType(sender, System.Windows.Forms.Panel)
        e.Graphics.DrawLine(Pens.Gray, 0, panel.Height - 3, panel.Width, panel.Height - 3)
    End Sub
End Module
