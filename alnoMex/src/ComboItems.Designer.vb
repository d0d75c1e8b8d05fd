<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ComboItems
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            If FuenteNegrita IsNot Nothing Then FuenteNegrita.Dispose()
            If FuenteNormal IsNot Nothing Then FuenteNormal.Dispose()

            BrochaBackColor.Dispose()
            BrochaBorde.Dispose()
            PenBorde.Dispose()

            If GraficoFuente IsNot Nothing Then GraficoFuente.Dispose()

            mBotones.Clear()

            Dim X As Object

            For Each X In Controls
                If TypeOf (X) Is Label Then
                    RemoveHandler DirectCast(X, Label).Paint, AddressOf prc_DibujarLabel
                    RemoveHandler DirectCast(X, Label).Click, AddressOf prc_labelClick
                End If
            Next

            MyBase.Dispose(disposing)

        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'ComboItems
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "ComboItems"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.ResumeLayout(False)

    End Sub

End Class
