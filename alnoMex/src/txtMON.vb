''' <summary>
''' Caja de texto de importes. The program only holds it as a control (RutinasControlFormularios,
''' ControlsExtensions), so it is a plain text box.
''' </summary>
Public Class txtMON
    Inherits System.Windows.Forms.TextBox
End Class
