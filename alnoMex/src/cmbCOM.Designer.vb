Partial Class cmbCOM
    Inherits System.Windows.Forms.ComboBox

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            If m_Label IsNot Nothing Then m_Label.Dispose()
            mItemsCombo = Nothing
            If timFOC.Enabled Then timFOC.Enabled = False
            RemoveHandler timFOC.Tick, AddressOf Me.timFOC_Tick
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

End Class
