<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class sLine

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        SuspendLayout()
        '
        'sLine
        '
        Name = "sLine"
        Size = New System.Drawing.Size(264, 1)
        ResumeLayout(False)

    End Sub

End Class
