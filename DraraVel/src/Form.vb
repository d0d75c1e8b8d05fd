''' <summary>
''' Base form of the programs built on DraraVel. sAlto is the form's working height, which
''' RutinasControlFormularios.prc_ConfiguraFormulario reduces when it hides the title label.
''' </summary>
Public Class Form
    Inherits System.Windows.Forms.Form

    Public Property sAlto As Integer

End Class
