''' <summary>
''' Hosts any WinForms control in the ribbon and keeps it in cControlAux for direct later access.
''' </summary>
Public Class Clase_RibbonControlPersonalizado
    Inherits C1.Win.C1Ribbon.RibbonControlHost

    Sub New(ControlPersonalizado As System.Windows.Forms.Control)
        MyBase.New(ControlPersonalizado)
        cControlAux = ControlPersonalizado
    End Sub
    Public cControlAux As System.Windows.Forms.Control

End Class
