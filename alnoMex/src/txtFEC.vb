''' <summary>
''' Caja de texto de fechas. The program only holds it as a control (RutinasControlFormularios,
''' ControlsExtensions), so it is a plain text box.
''' </summary>
Public Class txtFEC
    Inherits System.Windows.Forms.TextBox
End Class
