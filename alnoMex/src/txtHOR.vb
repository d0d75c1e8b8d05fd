''' <summary>
''' Caja de texto de horas. The program only holds it as a control (RutinasControlFormularios,
''' ControlsExtensions), so it is a plain text box.
''' </summary>
Public Class txtHOR
    Inherits System.Windows.Forms.TextBox
End Class
