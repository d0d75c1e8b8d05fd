Namespace My

    ''' <summary>The program starts with Form_ConectorContaSOL, whose Load runs the whole transfer.</summary>
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.ConectorContaSOL.Form_ConectorContaSOL
        End Sub

    End Class

End Namespace
