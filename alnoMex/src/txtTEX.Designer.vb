<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class txtTEX
    Inherits System.Windows.Forms.TextBox

    'Control overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            If m_Label Is Nothing = False Then m_Label.Dispose()
            If lblDES Is Nothing = False Then lblDES.Dispose()
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the component designer
    'It can be modified using the component designer. Don't modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
    End Sub
End Class
