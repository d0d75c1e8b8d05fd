Imports C1.Win.C1Ribbon
Imports DraraVel

''' <summary>
''' The example: a ribbon that cl_Ribbon builds from Menu.xml and Iconos\IconosRibbon.zip beside the
''' exe, and a label that shows what Ribbon_Click, Ribbon_Consulta and Ribbon_EnSplit report.
''' </summary>
Public Class Form_Ejemplo
    Inherits System.Windows.Forms.Form

    Private WithEvents Ribbon As cl_Ribbon
    Private ReadOnly lblAviso As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .Text = "Pulse una opción del ribbon"}

    Public Sub New()
        Text = "Ejemplo de DraraVel"
        Size = New Size(760, 320)
        Dim MiRibbon As New C1Ribbon
        Controls.Add(lblAviso)
        Controls.Add(MiRibbon)
        Ribbon = New cl_Ribbon(MiRibbon, "", "", False, "", "255;255;255")
    End Sub

    Private Sub Ribbon_Ribbon_Click(ByVal Indice As OpcionesMenu) Handles Ribbon.Ribbon_Click
        lblAviso.Text = "Ribbon_Click: " & Indice.ID & " " & Indice.Descripcion
    End Sub

    Private Sub Ribbon_Ribbon_Consulta(ByVal Indice As OpcionesMenu, ByVal TextoBusqueda As String) Handles Ribbon.Ribbon_Consulta
        lblAviso.Text = "Ribbon_Consulta: " & Indice.ID & " " & TextoBusqueda
    End Sub

    Private Sub Ribbon_Ribbon_EnSplit(ByVal Estado As Boolean) Handles Ribbon.Ribbon_EnSplit
        lblAviso.Text = "Ribbon_EnSplit: " & Estado
    End Sub

End Class
