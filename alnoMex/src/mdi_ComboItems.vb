' Implements a borderless drop-down form that shows a cmbCOM's items as stacked labels and passes
' the chosen one back to it. prc_NuevoElemento builds the rows top to bottom and keeps them in
' mBotones for hit-testing. While the form is visible, a FiltroMensaje installed as an application
' message filter turns left-button, move and wheel messages into events. Hover and clicks are
' therefore worked out from the cursor position, not from the labels' own mouse events. Showing
' the form connects the filter, timer and enter/leave handlers, and hiding it asks MiCombo to
' close the list and disconnects them again.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.Application
Imports System.Security.Permissions

Public Class ComboItems

    Private WithEvents mf As FiltroMensaje

    ''' <summary>
    ''' Handle of this form, captured each time it becomes visible, compared with the window under
    ''' the cursor in fnc_SoyVentanaVisible.
    ''' </summary>
    Private mManejadorVentana As IntPtr
    Private mTiempoPasado As Stopwatch
    Private mTiempoDentro As Stopwatch
    Private mTimer As Timer
    ''' <summary>
    ''' Set when a left-button-down has already produced a click, so the following button-up does
    ''' not click a second time.
    ''' </summary>
    Private mTratadoMouseDOWN As Boolean

    ''' <summary>
    ''' Every row label added by prc_NuevoElemento, in display order; late-bound as Object so
    ''' Bounds, Handle, Name and BackColor resolve at run time.
    ''' </summary>
    Private mBotones As List(Of Object)
    Private mBotonHOVER As Object

    Private ColorBorde As Color
    Private ColorFondo As Color

    Public MiCombo As cmbCOM
    Public V_CancelarCierre As Boolean
    Public EnComboItems As Boolean
    Private GraficoFuente As Graphics
    Private FuenteNegrita As Font, FuenteNormal As Font
    Private BrochaBackColor As SolidBrush, BrochaBorde As SolidBrush
    Private PenBorde As Pen
    Private vFactorPantalla As SizeF

#Region "PUBLIC"

    Public Structure PointStruct
        Public x As Integer
        Public y As Integer
    End Structure

    <System.Runtime.InteropServices.DllImport("user32.dll")> _
    Public Shared Function WindowFromPoint(ByVal Point As PointStruct) As IntPtr
    End Function

    Declare Function GetCursorPos Lib "user32.dll" _
                                    (ByRef Punto As PointStruct) As Boolean

    Protected Overrides ReadOnly Property ShowWithoutActivation() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' WS_EX_NOACTIVATE together with ShowWithoutActivation lets the list appear without taking
    ''' activation away from the window that owns the combo.
    ''' </summary>
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Dim PARAMETROS As CreateParams = MyBase.CreateParams

            Dim WS_EX_NOACTIVATE As Long = &H8000000
            Dim WS_EX_TOOLWINDOW As Long = &H80

            With PARAMETROS
                'Para que no salga una ventana en la barra de tareas
                .ExStyle = .ExStyle Or WS_EX_NOACTIVATE Or WS_EX_TOOLWINDOW
            End With

            Return (PARAMETROS)
        End Get
    End Property

#End Region

#Region "INIT"

    Public Sub New()
        InitializeComponent()

        mf = New FiltroMensaje
        mTimer = New Timer
        mBotones = New List(Of Object)
        mTiempoDentro = New Stopwatch
        mTiempoPasado = New Stopwatch

        ' Same border as the combo (Modulo_GDI), also used as the hover fill of a row.
        ColorBorde = Modulo_GDI.ColorBorde
        ColorFondo = Modulo_GDI.ColorBorde
        BrochaBorde = New SolidBrush(ColorBorde)
        PenBorde = New Pen(BrochaBorde, 1)
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub OnBackColorChanged(ByVal e As EventArgs)
        MyBase.OnBackColorChanged(e)

        ' Paint fills the background with this brush, so it is rebuilt whenever BackColor changes.
        BrochaBackColor = New SolidBrush(Me.BackColor)

    End Sub

#End Region

#Region "EVENTOS"
    ''' <summary>
    ''' Restores full opacity and clears the time-outside stopwatch when the cursor enters the form
    ''' or one of its controls.
    ''' </summary>
    Private Sub prc_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)

        If Not Visible Then Exit Sub

        Opacity = 1
        mTiempoPasado.Reset()

    End Sub

    ''' <summary>
    ''' Starts counting time outside and clears time inside; both stopwatches are restarted or reset
    ''' on each transition.
    ''' </summary>
    Private Sub prc_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)

        If Not Visible Then Exit Sub

        mTiempoPasado.Start()
        mTiempoDentro.Reset()

    End Sub

    ''' <summary>
    ''' Raised by the message filter for every mouse move in the application, so it first checks
    ''' that the cursor is over this form or one of its rows.
    ''' </summary>
    Private Sub prc_MouseMOVE()

        If Not fnc_SoyVentanaVisible() Then Exit Sub
        Dim PuntoCliente As Point = Me.PointToClient(System.Windows.Forms.Cursor.Position)

        Dim B As Object
        For Each B In mBotones
            If B.Bounds.Contains(PuntoCliente) Then

                ' Only a change of hovered row repaints colours; moving within the same row leaves
                ' it alone. The previous row goes back to white and the new one takes ColorFondo.
                If mBotonHOVER Is Nothing OrElse Not mBotonHOVER.Equals(B) Then

                    mTiempoDentro.Restart()

                    If mBotonHOVER IsNot Nothing Then
                        mBotonHOVER.backcolor = Color.White
                    End If

                    mBotonHOVER = B
                    mBotonHOVER.BackColor = ColorFondo
                End If
                Exit For
            End If
        Next
    End Sub

    Private Sub prc_MouseDown()

        ' When the OS major version equals 6, button-down and button-up are ignored here and
        ' clicks come only from the labels' own Click handler.
        If Environment.OSVersion.Version.Major = 6 Then Exit Sub

        mTratadoMouseDOWN = True

        prc_HazClick(False)

    End Sub

    Private Sub prc_MouseUP()

        If Environment.OSVersion.Version.Major = 6 Then Exit Sub

        ' A button-down that already clicked leaves the flag set, so this branch runs only when no
        ' click came from the down message. It activates the form and pumps messages before
        ' clicking.
        If Not mTratadoMouseDOWN Then ' Varios ciclos de MouseUP?
            If Not fnc_SoyVentanaVisible() Then
                mTratadoMouseDOWN = False

                Exit Sub
            End If

            Activate()
            System.Windows.Forms.Application.DoEvents()
            prc_HazClick(True)
        End If

        ' Reset on every button-up, so each down/up pair is handled on its own.
        mTratadoMouseDOWN = False
    End Sub

    ''' <summary>
    ''' Uses the Win32 cursor position and WindowFromPoint. The result is True only when the topmost
    ''' window under the cursor is this form itself or one of the row labels, not a window merely
    ''' lying behind them.
    ''' </summary>
    Private Function fnc_SoyVentanaVisible() As Boolean

        Dim PuntoCursor As New PointStruct
        GetCursorPos(PuntoCursor)
        Dim MiVentana As IntPtr = WindowFromPoint(PuntoCursor)

        If MiVentana = mManejadorVentana Then
            Return True
        End If

        Dim Boton As Object

        For Each Boton In mBotones
            If MiVentana = Boton.handle Then
                Return True
            End If
        Next

        Return False
    End Function

    Private Sub prc_HazClick(ByVal DesdeMouseUP As Boolean)

        ' A click from button-up skips this check because prc_MouseUP has just made it.
        If Not DesdeMouseUP AndAlso Not fnc_SoyVentanaVisible() Then
            mTratadoMouseDOWN = False

            Exit Sub
        End If

        Dim PuntoCliente As Point = Me.PointToClient(System.Windows.Forms.Cursor.Position)

        Dim B As Object
        For Each B In mBotones
            ' Row names are "lblELE" plus the control count, so they stay under nine characters
            ' only while the count is below 100 (for example "lblELE99"). Longer names are not
            ' hit-tested here.
            If B.Name.Length < 9 And B.Bounds.Contains(PuntoCliente) Then
                prc_labelClick(B, New EventArgs)

                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Removes every row before a new list is built; mBotones must be cleared together with
    ''' Controls or hit-testing would find disposed labels.
    ''' </summary>
    Public Sub prc_Eliminar()
        Controls.Clear()
        mBotones.Clear()
    End Sub

    ''' <summary>
    ''' mTop is the running vertical position: each call places its label at mTop and advances it
    ''' for the next row. Sizes are multiplied by vFactorPantalla, the factor recorded by
    ''' ScaleControl.
    ''' </summary>
    Public Sub prc_NuevoElemento(ByRef mTop As Integer, ByVal Texto As String, ByVal Clave As Object, ByVal Fuente As Font)

        Dim lbl As New Label
        Controls.Add(lbl)

        lbl.Name = "lblELE" & Controls.Count

        lbl.Cursor = Cursors.Hand
        lbl.TextAlign = ContentAlignment.MiddleLeft
        lbl.AutoSize = False
        lbl.AutoEllipsis = True
        lbl.Top = mTop
        lbl.Left = CInt(1 * vFactorPantalla.Width)
        lbl.Width = CInt(Me.Width - (22 * vFactorPantalla.Width))


        If MiCombo Is Nothing Then Exit Sub

        If MiCombo.EsBusquedaMenu Then


            ' In menu-search mode the text holds a bold title and a detail line separated by a
            ' carriage return, and both parts are used below.
            Dim parte() As String = Texto.Split(ControlChars.Cr)

            If FuenteNegrita Is Nothing Then FuenteNegrita = New Font(Fuente, FontStyle.Bold)

            lbl.Font = FuenteNegrita
            Dim TamañoOriginal As Single = GraficoFuente.MeasureString(parte(0), FuenteNegrita, CInt(lbl.Width - (20 * vFactorPantalla.Width))).Width
            lbl.Height = CInt(24 * vFactorPantalla.Height)
            lbl.Text = parte(0)
            lbl.TextAlign = ContentAlignment.TopLeft
            ' Tag stores the key cut or padded to exactly 10 characters, followed by the detail
            ' text. For example, key "42" and detail "Ventas" give "42        Ventas".
            ' prc_labelClick reads back the first 10 characters and prc_DibujarLabel draws the
            ' rest.
            lbl.Tag = StringExtensions.Left(StringExtensions.Left(Clave.ToString(), 10) & Space(10), 10) & parte(1)

            If FuenteNormal Is Nothing Then FuenteNormal = New Font(Fuente, FontStyle.Regular)

            Dim TamañoOriginal2 As SizeF = GraficoFuente.MeasureString(parte(1), FuenteNormal, CInt(lbl.Width - (30 * vFactorPantalla.Width)))
            ' The height is the 24-unit title line plus the measured detail height plus 4. At
            ' factor 1 with a detail 15 high, that is 24+15+4=43, and mTop then advances by 47.
            lbl.Height = CInt(lbl.Height + (TamañoOriginal2.Height + (4 * vFactorPantalla.Height)))

            mTop = CInt(mTop + lbl.Height + (4 * vFactorPantalla.Height))

        Else

            ' A plain row is 26 high but advances mTop by 30, leaving a 4-unit gap. At factor 1,
            ' rows start at 0, 30, 60 and so on.
            lbl.Height = CInt(26 * vFactorPantalla.Height)
            lbl.Font = Fuente
            lbl.Text = Texto
            mTop = CInt(mTop + (30 * vFactorPantalla.Height))
            lbl.Tag = Clave

        End If

        lbl.Visible = True


        mBotones.Add(lbl)

        AddHandler lbl.Paint, AddressOf prc_DibujarLabel
        AddHandler lbl.Click, AddressOf prc_labelClick

    End Sub
#End Region

#Region "ITEMS"

    Private Sub ComboItems_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Kept for the life of the form; prc_NuevoElemento measures text with it, so rows can only
        ' be added after Load.
        GraficoFuente = Me.CreateGraphics
    End Sub

    Private Sub ComboItems_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        MiCombo.prc_CierraItems()
    End Sub

    Private Sub ComboItems_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        e.Graphics.FillRectangle(BrochaBackColor, New Rectangle(0, 0, CInt(Me.Width - (1 * vFactorPantalla.Width)), CInt(Me.Height - (1 * vFactorPantalla.Height))))
        e.Graphics.DrawRectangle(PenBorde, New Rectangle(0, 0, CInt(Me.Width - (1 * vFactorPantalla.Width)), CInt(Me.Height - (1 * vFactorPantalla.Height))))
    End Sub


    Private Sub prc_DibujarLabel(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim Area As Rectangle = DirectCast(sender, Control).ClientRectangle
        ' Draws a separator line along the bottom of each row, inset 2 units from either side.
        e.Graphics.DrawLine(PenBorde, New Point(CInt(2 * vFactorPantalla.Width), CInt(Area.Height - (1 * vFactorPantalla.Height))), _
                                      New Point(CInt(Area.Width - (2 * vFactorPantalla.Width)), CInt(Area.Height - (1 * vFactorPantalla.Height))))

        If MiCombo.EsBusquedaMenu And Visible Then

            Dim lbl As Label = DirectCast(sender, Label)

            ' More than 11 characters means a detail exists after the 10-character key prefix. The
            ' detail is drawn under the title at x=10, y=11 units down, since the label's own Text
            ' holds only the title.
            If lbl.Tag.ToString.Length > 11 Then

                If FuenteNormal Is Nothing Then FuenteNormal = New Font(lbl.Font, FontStyle.Regular)

                e.Graphics.DrawString(StringExtensions.Right(lbl.Tag.ToString, lbl.Tag.ToString.Length - 10), FuenteNormal, Brushes.Black, New RectangleF(10, lbl.ClientRectangle.Top + (11 * vFactorPantalla.Height), lbl.ClientRectangle.Width - (15 * vFactorPantalla.Width), lbl.ClientRectangle.Height - (5 * vFactorPantalla.Height)))

            End If

        End If

    End Sub


    Private Sub prc_labelClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Clears any request to keep the list open before the selection is passed on and the list
        ' is closed.
        V_CancelarCierre = False

        If MiCombo.EsBusquedaMenu Then
            ' Search rows pass the trimmed 10-character key prefix from Tag; plain rows pass Tag
            ' unchanged.
            MiCombo.Seleccionar(StringExtensions.Left(DirectCast(sender, Label).Tag.ToString, 10).Trim)
        Else
            MiCombo.Seleccionar(DirectCast(sender, Label).Tag)
        End If

        MiCombo.prc_CierraItems()

    End Sub

    Private Sub ComboItems_MouseWheel()
        Activate()
        Invalidate()
        Refresh()
    End Sub

    Private Sub ComboItems_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles Me.Scroll
        Invalidate()
        Refresh()
    End Sub

    Private Sub ComboItems_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged


        ' Hiding undoes everything the visible branch sets up, so repeated show/hide cycles do not
        ' stack duplicate handlers or leave the filter installed.
        If Not Me.Visible Then
            MiCombo.prc_CierraItems()

            Application.RemoveMessageFilter(mf)

            RemoveHandler mf.MouseDown, AddressOf prc_MouseDown
            RemoveHandler mf.MouseUP, AddressOf prc_MouseUP
            RemoveHandler mf.MouseMove, AddressOf prc_MouseMOVE
            RemoveHandler mf.MouseWheel, AddressOf ComboItems_MouseWheel

            prc_RemoveHandlerEventos(Me)

            RemoveHandler mTimer.Tick, AddressOf mTimer_Tick

            mTimer.Enabled = False

        Else
            mManejadorVentana = Me.Handle

            ' A fresh timer ticking every 10 ms and a stopped stopwatch are created on each show.
            ' The filter events are connected before AddMessageFilter, so no message arrives
            ' without a handler.
            mTimer = New Timer()
            mTimer.Interval = 10
            mTimer.Enabled = False

            mTiempoPasado = New Stopwatch()
            mTiempoPasado.Stop()

            prc_AddHandlerEventos(Me)


            AddHandler mf.MouseDown, AddressOf prc_MouseDown
            AddHandler mf.MouseUP, AddressOf prc_MouseUP
            AddHandler mf.MouseMove, AddressOf prc_MouseMOVE
            AddHandler mf.MouseWheel, AddressOf ComboItems_MouseWheel

            Application.AddMessageFilter(mf)

            AddHandler mTimer.Tick, AddressOf mTimer_Tick

            mTimer.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Walks the child controls recursively. Leaf controls get enter/leave handlers; for a child
    ''' that has children of its own, the handlers are added to the parent passed in.
    ''' </summary>
    Private Sub prc_AddHandlerEventos(ByVal C As Control)
        Dim LC As Control

        For Each LC In C.Controls
            If LC.HasChildren Then

                prc_AddHandlerEventos(LC)
                AddHandler C.MouseEnter, AddressOf prc_MouseEnter
                AddHandler C.MouseLeave, AddressOf prc_MouseLeave

            Else
                AddHandler LC.MouseEnter, AddressOf prc_MouseEnter
                AddHandler LC.MouseLeave, AddressOf prc_MouseLeave

            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors prc_AddHandlerEventos, and also removes the handlers from the control passed in at
    ''' each level.
    ''' </summary>
    Private Sub prc_RemoveHandlerEventos(ByVal C As Control)
        RemoveHandler C.MouseEnter, AddressOf prc_MouseEnter
        RemoveHandler C.MouseLeave, AddressOf prc_MouseLeave


        Dim LC As Control

        For Each LC In C.Controls
            If LC.HasChildren Then

                prc_RemoveHandlerEventos(LC)

            Else
                RemoveHandler LC.MouseEnter, AddressOf prc_MouseEnter
                RemoveHandler LC.MouseLeave, AddressOf prc_MouseLeave

            End If
        Next
    End Sub


    Private Sub mTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' Records the scaling factor that every pixel offset in this form is multiplied by, then lets
    ''' the base class scale as usual.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        vFactorPantalla = factor

        MyBase.ScaleControl(factor, specified)
    End Sub

#End Region

End Class

''' <summary>
''' Application-wide message filter that raises an event for each left-button down/up, mouse-move
''' and wheel message on this thread's message loop.
''' </summary>
Public Class FiltroMensaje

    Implements System.Windows.Forms.IMessageFilter

    Public Event MouseDown()
    Public Event MouseUP()
    Public Event MouseMove()
    Public Event MouseWheel()

    Private WM_LBUTTONDOWN As Integer = &H201
    Private WM_LBUTTONUP As Integer = &H202
    Private WM_MOUSEMOVE As Integer = &H200
    Private WM_MOUSEACTIVE As Integer = &H21
    Private WM_MOUSEWHEEL As Integer = &H20A


    Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements System.Windows.Forms.IMessageFilter.PreFilterMessage

        Select Case m.Msg
            Case WM_LBUTTONDOWN : RaiseEvent MouseDown()
            Case WM_LBUTTONUP : RaiseEvent MouseUP()
            Case WM_MOUSEMOVE : RaiseEvent MouseMove()
            Case WM_MOUSEWHEEL : RaiseEvent MouseWheel()
        End Select

        ' Returning False lets every message continue to its target window, so the filter only
        ' observes and never swallows input.
        Return False
    End Function

End Class
