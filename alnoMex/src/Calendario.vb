''' <summary>
''' Popup date picker: the caller sets Fecha before the form loads, the month calendar opens on that
''' day, and the chosen day comes back in Fecha, while Salir turns True once the form hides.
''' Clicking a day, or pressing Enter with no modifier keys, returns a date; Escape or losing focus
''' only hides the form.
''' </summary>
Public Class Calendario
    Public Fecha As Date
    Public Salir As Boolean = False

    Private Sub Calendario_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        If Me.Visible Then Me.Visible = False
        Salir = True
    End Sub

    Private Sub Calendario_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape And Not e.Alt And Not e.Control And Not e.Shift Then
            Me.Visible = False
            Salir = True
        End If
    End Sub

    Private Sub Calendario_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        calSEL.SetDate(Fecha)
        calSEL.MaxSelectionCount = 1

        Me.Width = calSEL.Width
        Me.Height = calSEL.Height

        ' Reset after seeding the calendar, so if the user cancels, the caller sees 1 January 1900
        ' rather than the date it passed in.
        Fecha = New Date(1900, 1, 1)
    End Sub

    Private Sub calSEL_DateChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles calSEL.DateChanged
    End Sub

    Private Sub calSEL_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles calSEL.DateSelected
        Fecha = calSEL.SelectionEnd.Date
        Me.Visible = False
        Salir = True
    End Sub

    Private Sub calSEL_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles calSEL.KeyDown
        If Not e.Shift And Not e.Control And Not e.Alt Then
            Select Case e.KeyCode
                Case Keys.Enter
                    Fecha = calSEL.SelectionEnd.Date
                    Me.Visible = False
                    Salir = True
            End Select
        End If
    End Sub
End Class
