''' <summary>
''' Caja de texto numérica. The program only holds it as a control (RutinasControlFormularios,
''' ControlsExtensions), so it is a plain text box.
''' </summary>
Public Class txtNUM
    Inherits System.Windows.Forms.TextBox
End Class
