' A Windows Forms ComboBox that holds typed key/text pairs. In DropDown style with DropDownClasico
' False, it replaces the native list with a ComboItems popup that is filtered by the typed text.
' Tipo creates a generic SCombo wrapper that stores each pair as an ElementoCombo in Items.
' Valores, prc_ValoresCargar and Añadir fill that list, and Seleccionar and Seleccionado select or
' read items by key. Each editing key restarts a stopwatch and enables timCAR; once more than 150
' ms pass without a key, the tick calls prc_MostrarItems with the current text, which positions
' the popup and refills it from Valores. Losing focus arms timFOC, which closes the popup when
' neither the combo nor the popup holds focus, while WndProc and OnDrawItem paint the flat border
' and the item text or colour swatches.
Imports System.Threading.Thread
Public Class cmbCOM

    ''' <summary>
    ''' Kind of key the combo stores. Tipo maps the values in order to SCombo(Of Integer), String,
    ''' Date, Object and Decimal.
    ''' </summary>
    Public Enum TiposCombo As Integer
        Entero = 0
        Texto = 1
        Fecha = 2
        Indeterminado = 3
        Decimales = 4
    End Enum

    ''' <summary>
    ''' Text hook. When set, it is applied to each display text in prc_ValoresCargar, and
    ''' prc_AsignaTraductor applies it to the items already loaded and to the selected item.
    ''' </summary>
    Public Delegate Function fnc_Traducir(ByVal Texto As String) As String
    Dim mtraductor As fnc_Traducir
    ''' <summary>
    ''' True between OnMouseEnter and OnMouseLeave. WndProc uses it to choose between the hover pen
    ''' and the plain border pen.
    ''' </summary>
    Dim mRatonDentro As Boolean
    ''' <summary>
    ''' Popup that stands in for the native list in the custom DropDown mode. prc_PosicionarItems
    ''' shows and places it, prc_MostrarItems refills it, and prc_CierraItems hides it.
    ''' </summary>
    Public mItemsCombo As ComboItems
    ''' <summary>
    ''' Measures the time since the last editing key. Keys restart it; timCAR_Tick resets it to zero
    ''' and stopped once it passes 150 ms, so the popup reloads once per pause in typing.
    ''' </summary>
    Dim mTimerUltimaTecla As Stopwatch
    ''' <summary>
    ''' Declared WithEvents so that timCAR_Tick can attach through Handles instead of AddHandler.
    ''' </summary>
    WithEvents timCAR As Timer
    ''' <summary>
    ''' Timer armed on focus loss and on dropdown close. Its tick disables it again, so it acts once
    ''' each time it is armed.
    ''' </summary>
    Dim timFOC As Timer

    ''' <summary>
    ''' Indica si la entrada de datos la hará el programa (TRUE), evitando que el sistema pinte el combo en
    ''' OnDrawItem
    ''' </summary>
    Dim manejarWndProc As Boolean
    ''' <summary>
    ''' Al filtrar (autocompletar en DROPDOWN en vez de comportamiento clásico) por si se ha hecho clic en elItemsCombo
    ''' o se ha seleccionado con los dedos
    ''' </summary>
    Dim mDejarAbiertoDropDown As Boolean

#Region " Coloear ComboItems "
    ''' <summary>
    ''' Todos los elementos del combo que no se encuentren en el diccionariose pintarán como items no válidos
    ''' </summary>
    Dim m_Colores As Dictionary(Of String, String)

    ''' <summary>
    ''' Setting a dictionary switches the control to OwnerDrawFixed so that OnDrawItem paints a
    ''' colour swatch beside each text. Setting Nothing restores the earlier DrawMode.
    ''' </summary>
    Public Property Colores() As Dictionary(Of String, String)
        Get
            Return m_Colores
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            If value IsNot Nothing Then
                ' The mode is saved only when leaving the uncoloured state. A second assignment
                ' therefore cannot overwrite the saved mode with OwnerDrawFixed.
                If m_Colores Is Nothing Then m_DrawModeAntes = Me.DrawMode
                Me.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
                m_Colores = value
            Else
                ' If colours were never set, m_DrawModeAntes still holds the enum default,
                ' DrawMode.Normal.
                Me.DrawMode = m_DrawModeAntes
                m_Colores = Nothing
            End If
        End Set
    End Property
#End Region

#Region " Control de la FUNCIONALIDAD del control: CargaAlInicio "
    ''' <summary>
    ''' Tendrá dentro el tipo de clave (texto, fecha. colores, entero, texto, lo que sea, con un pequeño wraper que me proporciona las 
    ''' propiedades y métodos necesarios para que el combo se pinte y se comporte correctamente, en definitiva, será lo que
    ''' añada elementos al combo, y contenga el valor seleccionado del combo)
    ''' </summary>
    Dim m_Valores As Object
    ''' <summary>
    ''' Indica si se han metido claves en el combo
    ''' </summary>
    Dim m_ConValores As Boolean
    ''' <summary>
    ''' Tendrá el tipo del combo, poniéndose por defecto el tipo entero
    ''' </summary>
    Dim m_Tipo As TiposCombo
    ''' <summary>
    ''' Holds the SCombo(Of T) that Tipo created, typed as Object. Calls such as Añadir,
    ''' SeleccionaIndice and TextoIndice are bound at run time against whichever T is current.
    ''' </summary>
    Dim _SCombo As Object

    ''' <summary>
    ''' Indica si se va a cancelar la carga del CbCOM
    ''' </summary>
    Dim m_CancelarCarga As Boolean

    ''' <summary>
    ''' Al filtrar los elementos del combo con autofiltro, se cargarán todos los elementos que contengan el texto,no exactamente los que
    ''' empiecen por él, en vez de eso ordenaremos la lista, en si es FALSE se ordenarán, en otro caso, si es TRUE, no
    ''' </summary>
    Dim m_EsBusquedaMenu As Boolean
#End Region

#Region " Constructor "
    Dim _FlatStyle As System.Windows.Forms.FlatStyle

    ''' <summary>
    ''' The order matters. mItemsCombo and both timers exist before Tipo runs, and Tipo creates
    ''' _SCombo before any Valores assignment can use it. With the default DropDown style and
    ''' DropDownClasico False, the final OnDropDownStyleChanged call applies the 1-pixel list height
    ''' and OwnerDrawVariable mode straight away.
    ''' </summary>
    Sub New()
        InitializeComponent()

        Me.DoubleBuffered = True

        mItemsCombo = New ComboItems

        mTimerUltimaTecla = New Stopwatch


        timFOC = New Timer
        ' A 200 ms delay between focus loss or dropdown close and the focus check in timFOC_Tick,
        ' so the check runs after the focus change has completed.
        timFOC.Interval = 200
        AddHandler timFOC.Tick, AddressOf Me.timFOC_Tick

        ' No Interval is set, so the Windows Forms Timer default of 100 ms applies; timCAR_Tick
        ' then reloads on the first tick after 150 ms without a key.
        timCAR = New Timer

        ' Entero by default, so Valores can be assigned before Tipo.
        Tipo = TiposCombo.Entero

        _FlatStyle = Windows.Forms.FlatStyle.Flat
        Me.FlatStyle = Windows.Forms.FlatStyle.Flat

        '12/04/2011
        Me.manejarWndProc = False


        ' CargarAlInicio starts True, so assigning Valores loads the items at once. When it is
        ' False, loading waits for OnGotFocus.
        m_CargaInicial = True
        Me.DoubleBuffered = True

        ' Applies the custom-mode list settings for the initial style.
        OnDropDownStyleChanged(New System.EventArgs)


    End Sub
#End Region

#Region " Variables globales "
    ''' <summary>
    ''' Set by OnKeyDown when a character key should be handled by OnKeyPress. OnKeyPress then
    ''' restarts the stopwatch and clears the flag.
    ''' </summary>
    Dim V_EnKeyPress As Boolean
    ''' <summary>
    ''' Set when Escape closes the popup, so that OnKeyPress swallows the KeyPress belonging to that
    ''' Escape once.
    ''' </summary>
    Dim V_CerrarItems As Boolean
    ''' <summary>
    ''' Si se cancela, no se pasa al click del botón, tapamos el fallo de un QuickClick que me produce
    ''' comportamientos del control, por ejemplo en combos con botones
    ''' </summary>
    Dim CancelarClick As Boolean
#End Region

#Region " Foco al pulsar enter (edití esta propiedad sin rastro) "
    ''' <summary>
    ''' Valor predeterminado de la propiedad FocoConEnter
    ''' </summary>
    Private m_def_FocoConEnter As Boolean = True

    ''' <summary>
    ''' Si el valor de esta propiedad es TRUE, al pulsar la tecla Entrar el foco pasa al siguiente control activo del formulario.
    ''' </summary>
    Dim m_FocoConEnter As Boolean = m_def_FocoConEnter
#End Region

#Region " Carga inicial "
    Private m_def_CargaInicial As Boolean
    ''' <summary>
    ''' False means the items are loaded on the next GotFocus instead of when Valores is assigned.
    ''' prc_ValoresCargar sets it back to True.
    ''' </summary>
    Dim m_CargaInicial As Boolean

    Public Property CargarAlInicio() As Boolean
        Get
            Return m_CargaInicial
        End Get
        Set(ByVal Value As Boolean)
            m_CargaInicial = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Widest measured item text plus padding, in pixels. prc_AnchoTexto only ever grows it, and
    ''' OnDropDown uses it to size the native list in classic mode; 0 means nothing has been
    ''' measured yet.
    ''' </summary>
    Dim AnchoMaximo As Integer

    Dim m_DrawModeAntes As DrawMode
    Dim m_Label As Windows.Forms.Label

    ''' <summary>
    ''' Scaling factor, 1,1 until the form scales. The drawing and positioning code multiplies fixed
    ''' pixel offsets by it.
    ''' </summary>
    Dim vFactorPantalla As SizeF = New SizeF(1, 1)
    ''' <summary>
    ''' Keeps the most recent factor passed in. At a factor of 1.5, for example, the 17-pixel button
    ''' divider is drawn 25.5 pixels (rounded) from the right edge.
    ''' </summary>
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        ' The form's scaling factor, 1,1 until the form scales.
        vFactorPantalla = factor
        MyBase.ScaleControl(factor, specified)
    End Sub

#Region "conservamos el estilo clasico y Boton para dropdown del combo"
    Dim m_DropDownClasico As Boolean
    ''' <summary>
    ''' True keeps the native dropdown even in DropDown style, because every custom-popup branch
    ''' tests for DropDown style with this flag False. The setter reruns OnDropDownStyleChanged,
    ''' which changes settings only when the flag is False.
    ''' </summary>
    Public Property DropDownClasico() As Boolean
        Get
            Return m_DropDownClasico
        End Get
        Set(ByVal Value As Boolean)
            m_DropDownClasico = Value
            OnDropDownStyleChanged(New System.EventArgs)
        End Set
    End Property
#End Region

    Dim m_DrawModePersonal As Boolean
    ''' <summary>
    ''' When True, OnDrawItem passes every item to the base handler, so DrawItem subscribers paint
    ''' the items themselves.
    ''' </summary>
    Public Property DrawModePersonal() As Boolean
        Get
            Return m_DrawModePersonal
        End Get
        Set(ByVal Value As Boolean)
            m_DrawModePersonal = Value
        End Set
    End Property

    ''' <summary>
    ''' Acts only in the custom DropDown mode. Stopping timCAR and the stopwatch before hiding keeps
    ''' a pending tick from calling prc_MostrarItems and reopening the popup. Any exception is
    ''' ignored.
    ''' </summary>
    Public Sub prc_CierraItems()
        Try
            If Me.DropDownStyle = ComboBoxStyle.DropDown And
                m_DropDownClasico = False Then
                timCAR.Enabled = False
                mTimerUltimaTecla.Stop()

                mItemsCombo.Visible = False
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the upper 16 bits of a 32-bit value; for example, &amp;H00050003 gives 5. The mask
    ''' removes the bits filled in by the arithmetic shift, so a negative input still yields a value
    ''' from 0 to 65535.
    ''' </summary>
    <DebuggerNonUserCode()> Public Shared Function HIWORD(ByVal n As Integer) As Integer
        Return (n >> 16) And &HFFFF
    End Function


#Region "allowfounditem"
    ''' <summary>
    ''' The base processes every message first. Only when the control is visible and
    ''' prc_WndProc(True) has been called does the method then draw the flat border over the result.
    ''' Exceptions in both phases are swallowed, so custom painting cannot interrupt message
    ''' handling.
    ''' </summary>
    <DebuggerNonUserCode()> Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        Try
            MyBase.WndProc(m)
            ' Exit Sub inside the Try still leaves the method, so a hidden control or
            ' manejarWndProc False skips all custom painting.
            If Visible = False Or Not Me.manejarWndProc Then Exit Sub
        Catch ex As Exception
        End Try

        Try
            ' Only Flat or System style in DropDown or DropDownList gets the custom border. System
            ' is switched to Flat, so later messages take the Flat path.
            If (Me.FlatStyle = Windows.Forms.FlatStyle.Flat Or Me.FlatStyle = Windows.Forms.FlatStyle.System) And (Me.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDownList Or Me.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown) Then
                If Me.FlatStyle = Windows.Forms.FlatStyle.System Then
                    Me.FlatStyle = Windows.Forms.FlatStyle.Flat
                End If
                ' When focused, or for one of the listed message numbers outside the designer, the
                ' hover look is drawn: a vertical divider 17 scaled pixels from the right plus a
                ' full outline, whatever the mouse position.
                If (Me.Focused Or (m.Msg = 673 Or m.Msg = 32 Or m.Msg = 512 Or m.Msg = 672 Or m.Msg = 160 Or m.Msg = 20 Or m.Msg = 43)) And Not DesignMode Then

                    Using G = Me.CreateGraphics

                        G.DrawLine(m_PenBordeHover, New Point(Me.Width - 17 * vFactorPantalla.Width, 1 * vFactorPantalla.Height), New Point(Me.Width - 17 * vFactorPantalla.Width, Me.Height - 1 * vFactorPantalla.Height))
                        G.DrawRectangle(m_PenBordeHover, New Rectangle(0, 0, Me.Width - 1 * vFactorPantalla.Width, Me.Height - 1 * vFactorPantalla.Height))
                    End Using

                ElseIf m.Msg = 15 Or m.Msg = 133 Then

                    ' For the other two listed messages, the hover pen is used only when the mouse
                    ' is inside or the control has focus. Otherwise the plain pen draws the
                    ' outline without a divider.
                    Using G = Me.CreateGraphics
                        If mRatonDentro Or Me.Focused Then
                            G.DrawLine(m_PenBordeHover, New Point(Me.Width - 17 * vFactorPantalla.Width, 1 * vFactorPantalla.Height), New Point(Me.Width - 17 * vFactorPantalla.Width, Me.Height - 1 * vFactorPantalla.Height))
                            G.DrawRectangle(m_PenBordeHover, New Rectangle(0, 0, Me.Width - 1 * vFactorPantalla.Width, Me.Height - 1 * vFactorPantalla.Height))
                        Else
                            G.DrawRectangle(m_PenBorde, New Rectangle(0, 0, Me.Width - 1 * vFactorPantalla.Width, Me.Height - 1 * vFactorPantalla.Height))
                        End If

                        ' In the custom mode the edit area is repainted as well. It is filled
                        ' white, leaving 20 scaled pixels on the right for the button, and Text is
                        ' drawn at scaled (2,4) in the ForeColor brush, or in gray while the
                        ' control is disabled.
                        If Me.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown And m_DropDownClasico = False Then

                            G.FillRectangle(BrochaBlanca, New Rectangle(1 * vFactorPantalla.Width, 1 * vFactorPantalla.Height, Me.Width - 20 * vFactorPantalla.Width, Me.Height - 2 * vFactorPantalla.Height))
                            Dim txt As String = Me.Text


                            If Me.Enabled Then
                                G.DrawString(txt, Me.Font, BrochaForeColor, New RectangleF(New PointF(2 * vFactorPantalla.Width, 4 * vFactorPantalla.Height), New Size(Me.Width - 20 * vFactorPantalla.Width, Me.Height - 6 * vFactorPantalla.Height)))
                            Else
                                G.DrawString(txt, Me.Font, BrochaGrayText, New RectangleF(New PointF(2 * vFactorPantalla.Width, 4 * vFactorPantalla.Height), New Size(Me.Width - 20 * vFactorPantalla.Width, Me.Height - 6 * vFactorPantalla.Height)))

                            End If
                        End If


                    End Using
                End If

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Turns the custom border painting in WndProc on or off; the constructor leaves it off.
    ''' </summary>
    Public Sub prc_WndProc(ByVal estado As Boolean)
        manejarWndProc = estado
    End Sub

    <DebuggerNonUserCode()> Protected Overrides Sub OnForeColorChanged(ByVal e As System.EventArgs)
        MyBase.OnForeColorChanged(e)

        Dim c2 As SolidBrush = New SolidBrush(Me.ForeColor)
    End Sub
#End Region

    ''' <summary>
    ''' Invalidate so that the border and divider are redrawn at the new size.
    ''' </summary>
    <DebuggerNonUserCode()> Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Row height is 24 when colours are set or the mode is OwnerDrawFixed, and 30 otherwise, which
    ''' includes the OwnerDrawVariable mode used by the custom DropDown style. Row width is the
    ''' control width.
    ''' </summary>
    <DebuggerNonUserCode()> Protected Overrides Sub OnMeasureItem(ByVal e As System.Windows.Forms.MeasureItemEventArgs)
        MyBase.OnMeasureItem(e)

        If Me.m_Colores Is Nothing Then
            If Me.DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed Then
                'está flat Combo
                e.ItemHeight = 24
            Else
                e.ItemHeight = 30
            End If

        Else
            e.ItemHeight = 24
        End If
        e.ItemWidth = Me.Width


    End Sub

    ''' <summary>
    ''' Three paths. DrawModePersonal defers to the base handler. Without colours, the text comes
    ''' from _SCombo.TextoIndice. With colours, the text is drawn 24 scaled pixels right of a
    ''' swatch.
    ''' </summary>
    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        If m_DrawModePersonal Then
            MyBase.OnDrawItem(e)
        ElseIf Me.m_Colores Is Nothing Then

            ' Custom popup mode: black text 8 scaled pixels below the row top. TextoIndice returns
            ' "" for index -1, so the edit portion draws empty when nothing is selected.
            If Me.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown And m_DropDownClasico = False Then
                'Pinto sin mas, no tengo colores,solo un item no valido
                e.DrawBackground()

                e.Graphics.DrawString(_SCombo.TextoIndice(e.Index), Me.Font, System.Drawing.Brushes.Black, New RectangleF(e.Bounds.X + 2 * vFactorPantalla.Width, e.Bounds.Y + 8 * vFactorPantalla.Height, e.Bounds.Width, e.Bounds.Height))
                e.DrawFocusRectangle()

            Else
                ' Without colours but still OwnerDrawFixed, the text uses the ForeColor brush. Any
                ' other draw mode goes to the base handler.
                If Me.DrawMode = Windows.Forms.DrawMode.OwnerDrawFixed Then
                    'Pinto sin mas, no tengo colores,solo un item no valido
                    e.DrawBackground()

                    e.Graphics.DrawString(_SCombo.TextoIndice(e.Index), Me.Font, BrochaForeColor, New RectangleF(e.Bounds.X + 2 * vFactorPantalla.Width, e.Bounds.Y + 2 * vFactorPantalla.Height, e.Bounds.Width, e.Bounds.Height - 2 * vFactorPantalla.Height))
                    e.DrawFocusRectangle()
                Else
                    MyBase.OnDrawItem(e)
                End If
            End If

        Else
            'Pinto con color
            e.DrawBackground()

            ' Index -1, the edit portion with no selection, gets only the background and the focus
            ' rectangle.
            If e.Index >= 0 Then

                ' Sentinel for "no colour for this key". Keys missing from Colores keep it, so
                ' their text is drawn without a swatch.
                Dim Color As Integer = -999999999
                ' KeyIndice converts the key with CStr, so Colores must be keyed by that string
                ' form; key 7 is looked up as "7". The stored string is converted to Integer on
                ' assignment.
                If m_Colores.ContainsKey(_SCombo.KeyIndice(e.Index)) Then Color = m_Colores(_SCombo.KeyIndice(e.Index))

                If Color <> -999999999 Then

                    e.Graphics.DrawString(_SCombo.TextoIndice(e.Index), Me.Font, System.Drawing.Brushes.Black, New RectangleF(e.Bounds.X + 24 * vFactorPantalla.Width, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
                    ' Positive values are read as OLE colours, where 255 is red. Zero and negative
                    ' values are read as ARGB, so -16776961 (&HFF0000FF) is opaque blue.
                    Dim C As System.Drawing.Color = IIf(Color > 0, System.Drawing.ColorTranslator.FromOle(Color), System.Drawing.Color.FromArgb(Color))
                    Using b As Brush = New System.Drawing.SolidBrush(C)
                        ' Swatch 22 scaled pixels wide near the left edge, inset by 2 scaled
                        ' pixels at the top and the bottom.
                        e.Graphics.FillRectangle(b, New Rectangle(2 * vFactorPantalla.Width, e.Bounds.Top + 2 * vFactorPantalla.Width, 22 * vFactorPantalla.Height, e.Bounds.Height - 4 * vFactorPantalla.Height))
                    End Using

                Else
                    e.Graphics.DrawString(_SCombo.TextoIndice(e.Index), Me.Font, System.Drawing.Brushes.Black, New RectangleF(e.Bounds.X + 24 * vFactorPantalla.Width, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))

                End If

            End If

            e.DrawFocusRectangle()
        End If

    End Sub

#Region "KeyDown "

    ''' <summary>
    ''' In the custom mode, decides whether the key edits the text. Deleting keys restart the
    ''' debounce here, and character keys are passed on to OnKeyPress through V_EnKeyPress. Enter
    ''' moves focus when FocoConEnter is set, and Escape closes an open popup.
    ''' </summary>
    <DebuggerNonUserCode()> Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)

        If Me.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown And m_DropDownClasico = False Then
            V_EnKeyPress = False
            Dim txt As String
            If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Return Then
                If m_FocoConEnter Then
                    Dim f = Me.FindForm
                    If f IsNot Nothing Then f.SelectNextControl(Me, True, True, True, True)
                    e.SuppressKeyPress = True
                End If
            End If

            If e.KeyCode = Keys.Escape Then
                If (mItemsCombo IsNot Nothing) Then
                    If (mItemsCombo.Visible) Then
                        prc_CierraItems()
                        e.SuppressKeyPress = True
                        ' The flag makes OnKeyPress swallow the KeyPress of this Escape, so the
                        ' base control does not process it after the popup has closed.
                        V_CerrarItems = True
                        Exit Sub
                    End If
                End If
            End If

            ' Any key outside Back, Delete, Clear, Space, the digits, the letters and the listed
            ' key-code ranges leaves here without touching the debounce, so navigation keys do not
            ' refilter the list.
            If Not e.KeyCode = Keys.Back And Not e.KeyCode = Keys.Delete And Not e.KeyCode = Keys.Clear And
                Not e.KeyCode = Keys.Space And
                 Not (e.KeyCode >= Keys.D0 And e.KeyCode <= Keys.D9) And
                 Not (e.KeyCode >= Keys.A And e.KeyCode <= Keys.Z) And
                 Not (e.KeyCode >= 96 And e.KeyCode <= 105) And
                  Not (e.KeyCode >= 186 And e.KeyCode <= 191) And
                  Not (e.KeyCode >= 219 And e.KeyCode <= 221) And
                  Not (e.KeyCode >= 106 And e.KeyCode <= 111) And
                   True Then Exit Sub


            ' Backspace without a selection. The text minus the character before the caret is
            ' computed, so "abcd" with the caret at 2 gives "acd". V_EnKeyPress stays False, so
            ' the stopwatch restarts below.
            If e.KeyCode = Keys.Back And Me.SelectionLength = 0 Then
                If Me.Text.Length > 0 AndAlso Me.SelectionStart > 0 Then
                    txt = Me.Text.Substring(0, Me.SelectionStart - 1)
                    txt &= Me.Text.Substring(Me.SelectionStart, Me.Text.Length - Me.SelectionStart)
                Else
                    txt = ""
                End If
            ElseIf (e.KeyCode = Keys.Delete Or Me.SelectionLength > 0) And Me.SelectionLength <> Me.Text.Length Then
                If Me.Text.Length > 0 Then
                    txt = Me.Text.Substring(0, Me.SelectionStart)
                    If (Me.Text.Length - Me.SelectionLength - Me.SelectionStart) > 0 Then txt &= Me.Text.Substring(Me.SelectionStart + Me.SelectionLength, Me.Text.Length - Me.SelectionLength - Me.SelectionStart)

                Else
                    txt = ""

                End If
            Else
                ' Remaining cases. Delete or Back with the whole text selected leaves V_EnKeyPress
                ' False so the restart happens now. Any other key here is a character, handed to
                ' OnKeyPress.
                txt = ""
                If (e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back) And Me.SelectionLength = Me.Text.Length Then
                    V_EnKeyPress = False
                Else
                    V_EnKeyPress = True
                End If

            End If
            ' Deleting keys restart the 150 ms wait at this point, because Delete raises no
            ' KeyPress.
            If Not V_EnKeyPress Then
                mTimerUltimaTecla.Restart()
                If timCAR.Enabled = False Then timCAR.Enabled = True

            End If
        End If

        ' Runs for every style. In the custom mode, Enter already set SuppressKeyPress when it
        ' moved focus, so focus moves only once per key.
        If e.SuppressKeyPress = False Then


            Select Case e.KeyCode


                Case Keys.Enter, Keys.Return
                    If m_FocoConEnter Then
                        Dim f = Me.FindForm
                        If f IsNot Nothing Then f.SelectNextControl(Me, True, True, True, True)
                        e.SuppressKeyPress = True
                    End If


            End Select
        End If
    End Sub

#End Region

#Region "Keypress "

    ''' <summary>
    ''' A key that follows an Escape which closed the popup is consumed before the base handler sees
    ''' it, and the flag is cleared.
    ''' </summary>
    <DebuggerNonUserCode()> Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If V_CerrarItems Then
            e.Handled = True
            V_CerrarItems = False
            Exit Sub
        End If

        Dim txt As String
        MyBase.OnKeyPress(e)

        If Me.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown And m_DropDownClasico = False Then
            ' Only a key that OnKeyDown flagged as a character is handled. Clearing the flag means
            ' each key restarts the debounce once.
            If V_EnKeyPress Then ''07/03/2011

                If Me.SelectionLength = Me.Text.Length Then
                    txt = e.KeyChar

                Else
                    txt = Me.Text & e.KeyChar

                End If
                mTimerUltimaTecla.Restart()
                If Me.timCAR.Enabled = False Then Me.timCAR.Enabled = True 'reiniciamos

                V_EnKeyPress = False

            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Sizes and places the popup below the control in screen coordinates. It runs when the popup
    ''' is hidden and not forced, which is the first show, or when it is visible and forced, which
    ''' is a reposition; the other combinations do nothing. Width is the larger of the control width
    ''' and DropDownWidth, and height is 481 or 151 scaled pixels depending on EsBusquedaMenu.
    ''' </summary>
    <DebuggerNonUserCode()> Public Sub prc_PosicionarItems(Optional ByVal Forzar As Boolean = False)
        Dim p As New Point(0, 0)
        Dim pPantalla As Point = Me.PointToScreen(p)

        With mItemsCombo

            If (Not mItemsCombo.Visible And Not Forzar) Or
                    (Forzar And mItemsCombo.Visible) Then
                If Me.Width > Me.DropDownWidth Then
                    .Width = Me.Width
                Else
                    .Width = Me.DropDownWidth
                End If


                If m_EsBusquedaMenu Then
                    .Height = 481 * vFactorPantalla.Height
                Else
                    .Height = 151 * vFactorPantalla.Height
                End If

                .Left = pPantalla.X
                .Top = pPantalla.Y + Me.Height

                ' DesktopLocation is read back after setting Left and Top, so the edge checks use
                ' the popup's actual position.
                p = .DesktopLocation
                'Compruebo si es menor el espacio
                If p.Y + .Height > My.Computer.Screen.WorkingArea.Height Then

                    ' If the popup would pass the bottom of the primary working area, it opens
                    ' above the control. For example, with the control at screen Y 900, height 21
                    ' and popup height 151 in a 1040-high area, 921+151=1072 > 1040, so Top
                    ' becomes 749.
                    .Top = pPantalla.Y - .Height
                End If

                p = .DesktopLocation
                If p.X + .Width > My.Computer.Screen.WorkingArea.Width Then
                    ' If it would pass the right edge, the popup's right edge is aligned with the
                    ' control's right edge instead.
                    .Left = pPantalla.X - .Width + Me.Width
                End If

                If Not mItemsCombo.Visible Then
                    ' Show is called only when the popup is hidden, so a forced reposition only
                    ' moves it. The combo is passed as the owner.
                    .Show(Me)
                End If
            End If


        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the popup for Texto. It positions the popup, clears it, then adds each Valores
    ''' entry whose text contains Texto, comparing the ToUpperSinTilde forms of both.
    ''' m_CancelarCarga is checked before each match is added, so prc_CancelarCarga can stop the
    ''' load and leave the popup empty.
    ''' </summary>
    <DebuggerNonUserCode()> Public Sub prc_MostrarItems(ByVal Texto As String)
        m_CancelarCarga = False
        ' timCAR stays enabled, but its tick reloads only after a key restarts the stopwatch.
        timCAR.Enabled = True
        If mItemsCombo Is Nothing Then
            mItemsCombo = New ComboItems()
        End If

        ' The popup keeps a reference back to this combo; it is set only once.
        If mItemsCombo.MiCombo Is Nothing Then mItemsCombo.MiCombo = Me

        prc_PosicionarItems()
        'Si no es visible el combo, muestro el items

        Dim i As Integer

        mItemsCombo.prc_Eliminar()


        If m_Valores IsNot Nothing Then
            i = 0
            Dim j As Integer = 3

            ' Integer keys have an extra rule: with EsBusquedaMenu, keys of 1000000 or more are
            ' listed whatever the text. Every other dictionary is enumerated as String-to-String
            ' pairs.
            If TypeOf m_Valores Is Dictionary(Of Integer, String) Then
                For Each Clave As KeyValuePair(Of Integer, String) In m_Valores
                    ' Contains("") is True, so an empty Texto, as passed by OnDropDown, lists
                    ' every entry.
                    If Clave.Value.ToUpperSinTilde().Contains(Texto.ToUpperSinTilde) OrElse (Clave.Key >= 1000000 AndAlso EsBusquedaMenu) Then
                        If Me.m_CancelarCarga Then
                            'Hemos cancelado
                            mItemsCombo.prc_Eliminar()
                            Me.m_CancelarCarga = False
                            Exit Sub
                        End If
                        mItemsCombo.prc_NuevoElemento(j, Clave.Value, Clave.Key, Me.Font)
                    End If
                    i += 1
                Next

            Else

                For Each Clave As KeyValuePair(Of String, String) In m_Valores
                    If Clave.Value.ToUpperSinTilde().Contains(Texto.ToUpperSinTilde()) Then
                        If Me.m_CancelarCarga Then
                            'Hemos cancelado
                            mItemsCombo.prc_Eliminar()
                            Me.m_CancelarCarga = False
                            Exit Sub
                        End If
                        mItemsCombo.prc_NuevoElemento(j, Clave.Value, Clave.Key, Me.Font)
                    End If
                    i += 1
                Next
            End If

            ' Repaints the popup once after all the elements have been added.
            mItemsCombo.Refresh()

        End If

    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As System.EventArgs)

        mRatonDentro = True
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)


        mRatonDentro = False
        MyBase.OnMouseLeave(e)
    End Sub

    ''' <summary>
    ''' In the custom mode the native list height is forced back to 1 pixel, so the native dropdown
    ''' stays out of sight behind the popup.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(e)

        If Me.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown And m_DropDownClasico = False Then

            If (Me.DropDownHeight > 1) Then
                Me.DropDownHeight = 1
            End If

        End If
    End Sub


    ''' <summary>
    ''' In the custom mode, arms timFOC so that an open popup closes if focus has moved away, unless
    ''' mDejarAbiertoDropDown is set. The flag is cleared here, so it covers a single close.
    ''' </summary>
    Protected Overrides Sub OnDropDownClosed(ByVal e As System.EventArgs)
        MyBase.OnDropDownClosed(e)
        If Me.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown And m_DropDownClasico = False Then
            If Not mDejarAbiertoDropDown Then
                If mItemsCombo.Visible Then timFOC.Enabled = True 'Cierr el combodropdown
            End If
            mDejarAbiertoDropDown = False
        End If

    End Sub

    ''' <summary>
    ''' In the custom mode the native list is closed at once. If the popup was hidden, it is opened
    ''' with the full list and V_CancelarCierre is set on it. The base OnDropDown, and so the
    ''' DropDown event, runs only in the classic branch.
    ''' </summary>
    Protected Overrides Sub OnDropDown(ByVal e As System.EventArgs)
        If Me.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown And m_DropDownClasico = False Then
            If mItemsCombo Is Nothing Then
                mItemsCombo = New ComboItems
            End If
            If mItemsCombo.Visible Then
                Me.DroppedDown = False

            Else
                Me.DroppedDown = False
                prc_MostrarItems("")
                mItemsCombo.V_CancelarCierre = True
            End If

        Else

            MyBase.OnDropDown(e)

            ' Classic mode widens the native list to AnchoMaximo, capped to end 5 scaled pixels
            ' before the summed screen width. For example, with the control at X 1700, AnchoMaximo
            ' 300 and a total of 1920, 2000 > 1920 gives a width of 1920-1700-5=215.
            If Me.AnchoMaximo > 0 Then
                Dim AnchoMaximoSeleccionado As Integer = 0

                If (Me.PointToScreen(New Point(0, 0)).X + Me.DropDownWidth > fnc_AnchoPantallaMaximo()) Or
                            Me.PointToScreen(New Point(0, 0)).X + Me.AnchoMaximo > fnc_AnchoPantallaMaximo() Then
                    AnchoMaximoSeleccionado = fnc_AnchoPantallaMaximo() - Me.PointToScreen(New Point(0, 0)).X - 5 * vFactorPantalla.Width
                Else
                    AnchoMaximoSeleccionado = Me.AnchoMaximo
                End If

                ' If the control sits at or past the usable width, the computed width is 0 or
                ' less, so it is clamped to 1.
                If AnchoMaximoSeleccionado < 1 Then
                    Me.DropDownWidth = 1
                Else
                    Me.DropDownWidth = AnchoMaximoSeleccionado
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the widest entry text plus 8 scaled pixels, plus 4 more when colours are set, with a
    ''' minimum of 1. It enumerates Valores as a dictionary with Integer keys.
    ''' </summary>
    Function MayorAnchoValores() As Integer
        Dim Ancho As Integer = 1
        Dim AnchoActual As Integer = 0

        Using g As Graphics = Me.CreateGraphics
            For Each Clave As KeyValuePair(Of Integer, String) In m_Valores
                AnchoActual = g.MeasureString(Clave.Value, Me.Font).Width + (8 * vFactorPantalla.Width) + IIf(m_Colores Is Nothing, 0, 4 * vFactorPantalla.Width)
                If AnchoActual > Ancho Then Ancho = AnchoActual
            Next
        End Using

        Return Ancho
    End Function

    ''' <summary>
    ''' Sums the working-area widths of the monitors whose X is not negative, treating them as laid
    ''' side by side from 0. Monitors placed left of the primary do not count.
    ''' </summary>
    Private Function fnc_AnchoPantallaMaximo() As Integer
        Dim Punto As Integer

        Dim p As New Point(0, 0)
        Punto = Me.PointToScreen(p).X

        Dim screens() As Screen = Screen.AllScreens
        Dim s As Screen
        Dim Medida As Integer = 0


        For Each s In screens
            'Cuadno tengo al monitor 1, asocio la X negativa con ra posicion del anterior, pero es la misma
            If s.WorkingArea.X >= 0 Then Medida += s.WorkingArea.Width
        Next

        Return Medida
    End Function

    ''' <summary>
    ''' Custom-mode setup: a 1-pixel native list, and OwnerDrawVariable so that OnMeasureItem and
    ''' OnDrawItem take over the item painting.
    ''' </summary>
    Protected Overrides Sub OnDropDownStyleChanged(ByVal e As System.EventArgs)
        MyBase.OnDropDownStyleChanged(e)
        If Me.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown And m_DropDownClasico = False Then
            Me.DropDownHeight = 1
            Me.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        End If
    End Sub

    ''' <summary>
    ''' Deferred load. With CargarAlInicio False, the items are built on focus, and
    ''' prc_ValoresCargar then sets m_CargaInicial True, so later focus events do not reload.
    ''' </summary>
    <DebuggerNonUserCode()> Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        If Not m_CargaInicial Then
            prc_ValoresCargar()

        End If

        MyBase.OnGotFocus(e)

    End Sub

    ''' <summary>
    ''' When the popup reports EnComboItems, focus has gone to the popup and nothing runs, not even
    ''' the base handler, so LostFocus is not raised.
    ''' </summary>
    <DebuggerNonUserCode()> Protected Overrides Sub OnLostFocus(ByVal e As System.EventArgs)
        If mItemsCombo IsNot Nothing Then
            If mItemsCombo.EnComboItems Then
                Exit Sub

            End If
        End If

        Try
            MyBase.OnLostFocus(e)
            If m_Label IsNot Nothing Then
                ' Leaving the control clears a red validation colour on the linked label.
                If m_Label.ForeColor = Color.Red Then
                    m_Label.ForeColor = System.Drawing.SystemColors.WindowText

                End If
            End If

            If Not Me.IsDisposed Then
                Me.Invalidate()
                ' Starts the delayed check that closes the popup if focus has gone elsewhere.
                timFOC.Enabled = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        MyBase.OnEnabledChanged(e)
        If Not Me.DesignMode Then
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Closes the popup only when neither the combo nor the popup contains focus. Before closing,
    ''' it pumps pending messages and waits 50 ms on the UI thread. The timer disables itself on
    ''' both the normal and the exception path.
    ''' </summary>
    Private Sub timFOC_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If (mItemsCombo IsNot Nothing) Then
                If mItemsCombo.Visible And Not Me.ContainsFocus And Not mItemsCombo.ContainsFocus Then
                    'Riesgo de cierre sin querer
                    Application.DoEvents()
                    Sleep(50)
                    prc_CierraItems()

                End If
            End If


            timFOC.Enabled = False
        Catch ex As Exception
            timFOC.Enabled = False
        End Try
    End Sub

    ''' <summary>
    ''' Permite poner al label enlazado en color rojo
    ''' </summary>
    WriteOnly Property ErrorValidacion() As Boolean
        Set(ByVal Value As Boolean)
            ' Does nothing when no label is linked. True paints the label red and False restores
            ' WindowText; OnLostFocus also clears the red.
            If m_Label IsNot Nothing Then
                If Value Then
                    m_Label.ForeColor = Color.Red
                Else
                    m_Label.ForeColor = System.Drawing.SystemColors.WindowText

                End If
            End If


        End Set
    End Property

    ''' <summary>
    ''' Para uso interno, cancela la carga del cmbcom
    ''' </summary>
    Public Sub prc_CancelarCarga()
        ' Checked by the load loop in prc_MostrarItems, which clears the flag when it stops. The
        ' next prc_MostrarItems call also resets it at its start.
        m_CancelarCarga = True
    End Sub

    ''' <summary>
    ''' Changes the popup height to 481 instead of 151 scaled pixels and lets Integer keys of
    ''' 1000000 or more bypass the text filter.
    ''' </summary>
    Public Property EsBusquedaMenu() As Boolean
        Get
            Return m_EsBusquedaMenu
        End Get
        Set(ByVal Value As Boolean)
            m_EsBusquedaMenu = Value
        End Set
    End Property

#Region "LabelEnlazado"
    ''' <summary>
    ''' Label que se enlaza al control
    ''' </summary>
    <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)>
    <System.ComponentModel.Description("Label enlazado")>
    <System.ComponentModel.Category("Apariencia")>
    Public Property LabelEnlazado() As System.Windows.Forms.Label

        Get
            If m_Label Is Nothing Then
                Return Nothing
            Else
                Return m_Label
            End If

        End Get
        Set(ByVal value As Windows.Forms.Label)
            ' The label whose colour ErrorValidacion and OnLostFocus change.
            m_Label = value

        End Set
    End Property
#End Region

    <System.ComponentModel.DefaultValue(True)> _
        <System.ComponentModel.Description("Al pulsar enter, el foco pasará al siguiente control activo del formulario")> _
        <System.ComponentModel.Category("Apariencia")> _
    Public Property FocoConEnter() As Boolean
        Get
            Return m_FocoConEnter
        End Get
        Set(ByVal value As Boolean)
            ' When True, Enter in OnKeyDown selects the next control in tab order and suppresses
            ' the KeyPress.
            m_FocoConEnter = value
        End Set
    End Property

#Region "Tipo"
    ''' <summary>
    ''' Indica el tipo de la clave que almacena el combo, con ello definimos que herramienta vamos a usar para tratarlo
    ''' </summary>
    <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
        <System.ComponentModel.Description("Tipo de clave que almacena el combo")> _
        <System.ComponentModel.Category("Varios")> _
        <System.ComponentModel.DefaultValue(0)> _
    Public Property Tipo() As TiposCombo
        Get
            Return m_Tipo
        End Get
        Set(ByVal Value As TiposCombo)

            ' Each kind replaces _SCombo with a new wrapper bound to this combo, which also sets
            ' DisplayMember and ValueMember. Items are not cleared here; prc_ValoresCargar clears
            ' them on the next load.
            m_Tipo = Value
            Select Case Value
                Case TiposCombo.Entero
                    _SCombo = New SCombo(Of Integer)
                    _SCombo.asignar(Me)

                Case TiposCombo.Texto
                    _SCombo = New SCombo(Of String)
                    _SCombo.asignar(Me)

                Case TiposCombo.Fecha
                    _SCombo = New SCombo(Of Date)
                    _SCombo.asignar(Me)

                Case TiposCombo.Indeterminado
                    _SCombo = New SCombo(Of Object)
                    _SCombo.asignar(Me)


                Case TiposCombo.Decimales
                    _SCombo = New SCombo(Of Decimal)
                    _SCombo.asignar(Me)

                ' An out-of-range value cast to TiposCombo falls back to Entero, so m_Tipo always
                ' matches the wrapper created.
                Case Else
                    'cargo el valor por defecto
                    'en el eventocargar
                    m_Tipo = TiposCombo.Entero
                    _SCombo = New SCombo(Of Integer)
                    _SCombo.asignar(Me)

            End Select


        End Set
    End Property
#End Region

#Region "Añadir"
    ''' <summary>
    ''' Adds one item through the current wrapper. Key must convert to the type chosen by Tipo. The
    ''' native list is widened for the text if needed.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> Sub Añadir(ByVal Key As Object, ByVal Texto As String)
        _SCombo.Añadir(Texto, Key)
        Me.prc_AnchoTexto(Texto)

    End Sub

    ''' <summary>
    ''' Classic mode only. If the text width, plus 24 scaled pixels for a swatch, exceeds
    ''' AnchoMaximo, AnchoMaximo grows to the width plus 35 (plus 24) and is applied. For example,
    ''' 120-pixel text with no colours and AnchoMaximo 100 gives 155.
    ''' </summary>
    <DebuggerNonUserCode()> Private Sub prc_AnchoTexto(ByVal Texto As String)
        If Me.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown And m_DropDownClasico = False Then
            Exit Sub
        End If

        Using g As Graphics = Me.CreateGraphics
            If g.MeasureString(Texto, Me.Font).Width + IIf(m_Colores Is Nothing, 0, 24 * vFactorPantalla.Width) > Me.AnchoMaximo Then
                Me.AnchoMaximo = g.MeasureString(Texto, Me.Font).Width + 35 * vFactorPantalla.Width + IIf(m_Colores Is Nothing, 0, 24 * vFactorPantalla.Width)
                Me.DropDownWidth = Me.AnchoMaximo
            End If
        End Using
    End Sub

#End Region

#Region "Valores "
    ''' <summary>
    ''' Expects a Dictionary with String values and keys of the type Tipo selects. Assigning it sets
    ''' m_ConValores, so Seleccionado and Seleccionar work by key even while loading waits for
    ''' focus.
    ''' </summary>
    <DebuggerNonUserCode()> Property Valores() As Object
        Get

            Return Me.m_Valores
        End Get
        Set(ByVal Value As Object)
            Me.m_Valores = Value
            m_ConValores = True

            ' Loads at once only with CargarAlInicio True; otherwise OnGotFocus loads it later.
            If Me.m_Valores IsNot Nothing AndAlso Me.m_CargaInicial Then Call prc_ValoresCargar()

        End Set
    End Property

#End Region

#Region "prc_asignarTraductos"
    ''' <summary>
    ''' Translates the texts already in Items in place through the late-bound valor member, which
    ''' resolves to ElementoCombo.Valor, then RefreshItems redraws them. Passing Nothing stores
    ''' Nothing and changes no text.
    ''' </summary>
    Public Sub prc_AsignaTraductor(ByVal Traductor As fnc_Traducir)
        mtraductor = Traductor
        If mtraductor Is Nothing Then Exit Sub

        'Traduzco los valores
        For Each Elem In Me.Items
            Elem.valor = mtraductor(Elem.valor.ToString)
        Next

        Me.RefreshItems()

        prc_TraduceSeleccionado()

    End Sub
#End Region

    ''' <summary>
    ''' Captures the selected key, clears Items, and adds one ElementoCombo per Valores entry,
    ''' passing its text through mtraductor when set. In the deferred case it then reselects the
    ''' captured key. Any failure, such as a dictionary whose key type does not match Tipo, drops
    ''' Valores and returns to index mode.
    ''' </summary>
    <DebuggerNonUserCode()> Private Sub prc_ValoresCargar()
        ' Read before clearing, because clearing Items loses the selection.
        Dim v1 As Object = Me.Seleccionado

        'Antes de añadirlos y seleccionarlos, tengo que saber si el seleccionado está en el listado

        _SCombo.prc_Limpiar()

        Try
            Select Case m_Tipo
                Case TiposCombo.Texto
                    For Each Clave As KeyValuePair(Of String, String) In CType(m_Valores, Dictionary(Of String, String))
                        Dim Texto As String = Clave.Value.ToString

                        If mtraductor IsNot Nothing Then
                            Texto = mtraductor(Clave.Value.ToString)
                        End If

                        _SCombo.Añadir(Texto, Clave.Key)
                        Me.prc_AnchoTexto(Texto)
                    Next
                Case TiposCombo.Fecha
                    For Each Clave As KeyValuePair(Of Date, String) In CType(m_Valores, Dictionary(Of Date, String))
                        Dim Texto As String = Clave.Value.ToString

                        If mtraductor IsNot Nothing Then
                            Texto = mtraductor(Clave.Value.ToString)
                        End If

                        _SCombo.Añadir(Texto, Clave.Key)
                        Me.prc_AnchoTexto(Texto.ToString)
                    Next
                Case TiposCombo.Indeterminado
                    For Each Clave As KeyValuePair(Of Object, String) In CType(m_Valores, Dictionary(Of Object, String))
                        Dim Texto As String = Clave.Value.ToString

                        If mtraductor IsNot Nothing Then
                            Texto = mtraductor(Clave.Value.ToString)
                        End If

                        _SCombo.Añadir(Texto, Clave.Key)
                        Me.prc_AnchoTexto(Texto)
                    Next

                Case TiposCombo.Decimales

                    For Each Clave As KeyValuePair(Of Decimal, String) In CType(m_Valores, Dictionary(Of Decimal, String))
                        Dim Texto As String = Clave.Value.ToString

                        If mtraductor IsNot Nothing Then
                            Texto = mtraductor(Clave.Value.ToString)
                        End If

                        _SCombo.Añadir(Texto, Clave.Key)
                        Me.prc_AnchoTexto(Texto)
                    Next
                Case TiposCombo.Entero
                    Dim Dicc As Dictionary(Of Integer, String) = CType(m_Valores, Dictionary(Of Integer, String))
                    For Each Clave As KeyValuePair(Of Integer, String) In Dicc
                        Dim Texto As String = Clave.Value.ToString

                        If mtraductor IsNot Nothing Then
                            Texto = mtraductor(Clave.Value.ToString)
                        End If

                        _SCombo.Añadir(Texto, Clave.Key)
                        Me.prc_AnchoTexto(Texto)
                    Next
            End Select

            If Not m_CargaInicial Then
                If v1 IsNot Nothing Then
                    ' Set before calling Seleccionar, so it selects from the full list instead of
                    ' adding the single entry as in the pre-load path.
                    m_CargaInicial = True
                    Try
                        Me.Seleccionar(v1)
                    Catch ex As Exception
                    End Try
                End If
            End If

            ' Set only after every entry has been added without an exception.
            m_ConValores = True
        Catch ex As Exception
            m_Valores = Nothing
            m_ConValores = False
        End Try

        ' Set on success and on failure, so later focus events do not reload.
        m_CargaInicial = True

    End Sub
    ''' <summary>
    ''' With Valores, looks the key up through the wrapper; otherwise it checks the item objects
    ''' directly.
    ''' </summary>
    <DebuggerNonUserCode()> ReadOnly Property Contains(ByVal Valor As Object) As Boolean
        Get
            If m_ConValores Then Return _SCombo.Contains(Valor)
            Return Me.Items.Contains(Valor)

        End Get
    End Property

    ''' <summary>
    ''' Translates only the selected item's text and redraws that row; errors are ignored.
    ''' </summary>
    Private Sub prc_TraduceSeleccionado()
        If mtraductor Is Nothing Then Exit Sub
        Try
            If Me.SelectedItem IsNot Nothing Then
                Me.SelectedItem.valor = mtraductor(Me.SelectedItem.valor.ToString)


                Me.RefreshItem(Me.SelectedIndex)

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' With Valores and before the deferred load, the single matching entry is added so it can be
    ''' shown without loading everything. SeleccionaIndice then selects it, or appends the key with
    ''' its ToString as text if it is absent. Without Valores, the value is used as an index. Any
    ''' error is rethrown as IndexOutOfRangeException.
    ''' </summary>
    <DebuggerNonUserCode()> Sub Seleccionar(ByVal Valor As Integer)
        Try
            If Me.m_ConValores Then
                If Not Me.m_CargaInicial Then
                    Dim l = From DicValores In CType(m_Valores, Dictionary(Of Integer, String)) _
                            Where DicValores.Key = Valor _
                            Select New With {.Key = DicValores.Key, .Value = DicValores.Value}

                    If l(0) IsNot Nothing Then
                        _SCombo.Añadir(l(0).Value.ToString, l(0).Key)

                    End If
                End If

                _SCombo.SeleccionaIndice(Valor)
            Else
                MyBase.SelectedIndex = Valor

            End If

            Me.prc_TraduceSeleccionado()

        Catch ex As Exception
            Throw New System.IndexOutOfRangeException
        End Try

    End Sub

    <DebuggerNonUserCode()> Sub Seleccionar(ByVal Valor As Decimal)
        Try

            If Me.m_ConValores Then
                If Not Me.m_CargaInicial Then
                    Dim l = From DicValores In CType(m_Valores, Dictionary(Of Decimal, String)) _
                                Where DicValores.Key = Valor _
                                Select New With {.Key = DicValores.Key, .Value = DicValores.Value}


                    If l(0) IsNot Nothing Then
                        _SCombo.Añadir(l(0).Value.ToString, l(0).Key)

                    End If

                End If

                _SCombo.SeleccionaIndice(Valor)

            Else
                ' Convert.ToInt32 rounds a Decimal to the nearest even integer, so 2.5 selects
                ' index 2 and 3.5 selects index 4.
                MyBase.SelectedIndex = Convert.ToInt32(Valor)

            End If
            Me.prc_TraduceSeleccionado()

        Catch ex As Exception
            Throw New System.IndexOutOfRangeException
        End Try

    End Sub

    <DebuggerNonUserCode()> Sub Seleccionar(ByVal Valor As String)
        Try

            If Me.m_ConValores Then
                If Not Me.m_CargaInicial Then

                    Dim l = From DicValores In CType(m_Valores, Dictionary(Of String, String)) _
                                Where DicValores.Key = Valor _
                                Select New With {.Key = DicValores.Key, .Value = DicValores.Value}


                    If l(0) IsNot Nothing Then
                        _SCombo.Añadir(l(0).Value.ToString, l(0).Key)

                    End If
                End If

                _SCombo.SeleccionaIndice(Valor)
            Else
                ' String keys have no index fallback, so without Valores this always throws.
                Throw New System.IndexOutOfRangeException
            End If
            Me.prc_TraduceSeleccionado()

        Catch ex As Exception
            Throw New System.IndexOutOfRangeException
        End Try

    End Sub

    <DebuggerNonUserCode()> Sub Seleccionar(ByVal Valor As Date)
        Try

            If Me.m_ConValores Then

                If Not Me.m_CargaInicial Then
                    Dim l = From DicValores In CType(m_Valores, Dictionary(Of Date, String)) _
                            Where DicValores.Key = Valor _
                            Select New With {.Key = DicValores.Key, .Value = DicValores.Value}


                    If l(0) IsNot Nothing Then
                        _SCombo.Añadir(l(0).Value.ToString, l(0).Key)

                    End If
                End If
                _SCombo.SeleccionaIndice(Valor)

            Else
                ' Date keys have no index fallback either.
                Throw New System.IndexOutOfRangeException
            End If

            Me.prc_TraduceSeleccionado()
        Catch ex As Exception
            Throw New System.IndexOutOfRangeException
        End Try

    End Sub

    ''' <summary>
    ''' Converts the value with CType and calls the overload for the current Tipo. For Indeterminado
    ''' it runs the same logic with Object keys, comparing with a late-bound =. Exceptions,
    ''' including those the overloads rethrow, are swallowed here.
    ''' </summary>
    <DebuggerNonUserCode()> Sub Seleccionar(ByVal Valor As Object)
        Try

            Select Case m_Tipo
                Case TiposCombo.Entero
                    Seleccionar(CType(Valor, Integer))
                Case TiposCombo.Decimales
                    Seleccionar(CType(Valor, Decimal))
                Case TiposCombo.Fecha
                    Seleccionar(CType(Valor, Date))
                Case TiposCombo.Texto
                    Seleccionar(CType(Valor, String))

                Case Else
                    If Me.m_ConValores Then
                        If Not Me.m_CargaInicial Then
                            Dim l = From DicValores In CType(m_Valores, Dictionary(Of Object, String)) _
                                   Where DicValores.Key = Valor _
                                   Select New With {.Key = DicValores.Key, .Value = DicValores.Value}

                            If l(0) IsNot Nothing Then
                                _SCombo.Añadir(l(0).Value.ToString, l(0).Key)

                            End If
                        End If

                        _SCombo.SeleccionaIndice(Valor)

                    Else
                        Throw New System.IndexOutOfRangeException
                    End If

            End Select

            Exit Sub

        Catch ex As Exception
        End Try

    End Sub

#Region "Seleccionado"
    ''' <summary>
    ''' Returns the selected key, or Nothing when the list is empty. Without Valores it returns
    ''' SelectedIndex boxed, -1 for no selection.
    ''' </summary>
    <DebuggerNonUserCode()> ReadOnly Property Seleccionado() As Object
        Get
            If Me.m_ConValores Then
                Try
                    If _SCombo.count = 0 Then Return Nothing
                    Return _SCombo.seleccionado
                Catch ex As Exception
                    Throw New System.IndexOutOfRangeException
                End Try

            Else
                Return Me.SelectedIndex
            End If

        End Get
    End Property
#End Region


    ''' <summary>
    ''' Reset zeroes and stops the stopwatch, so later ticks see 0 ms and do nothing until a key
    ''' restarts it. With 100 ms ticks and a key at t=0, the tick near 100 ms skips and the one near
    ''' 200 ms reloads.
    ''' </summary>
    Private Sub timCAR_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timCAR.Tick
        If mTimerUltimaTecla.ElapsedMilliseconds > 150 Then
            'Si lo detuviera, me podría estar dando eventos antes de la propiedad UltimaTecla tendrá el valor deseado 
            mTimerUltimaTecla.Reset()
            Me.prc_MostrarItems(Me.Text)
        End If
    End Sub

    Friend Sub prc_EliminaSuscripciones()
    End Sub


    ''' <summary>
    ''' Adapter over the owning combo's Items. It stores key/text pairs as ElementoCombo objects,
    ''' with the key typed as CualquierTipo in parameters but kept as Object inside each element.
    ''' </summary>
    Private Class SCombo(Of CualquierTipo)
        Private _Combo As ComboBox

        <DebuggerNonUserCode()> _
        Public ReadOnly Property Count() As Integer
            Get
                Return _Combo.Items.Count


            End Get
        End Property


        <DebuggerNonUserCode()> _
        Public ReadOnly Property Contains(ByVal _Valor As CualquierTipo) As Boolean
            Get
                Return Me.fnc_ExisteElemento(_Valor) >= 0

            End Get
        End Property


        <DebuggerNonUserCode()> Sub prc_Limpiar()
            _Combo.Items.Clear()

        End Sub

        ''' <summary>
        ''' Binds the wrapper to a combo. DisplayMember "Valor" makes the base control show
        ''' ElementoCombo.Valor as the item text.
        ''' </summary>
        <DebuggerNonUserCode()> Sub Asignar(ByVal Combo As ComboBox)
            _Combo = Combo
            _Combo.DisplayMember = "Valor"
            _Combo.ValueMember = "Key"

        End Sub

        <DebuggerNonUserCode()> Sub Añadir(ByVal Texto As String, ByVal Valor As CualquierTipo)
            _Combo.Items.Add(New ElementoCombo(Valor, Texto))

        End Sub

        ''' <summary>
        ''' Indexes outside 0 to Count-1 are ignored.
        ''' </summary>
        <DebuggerNonUserCode()> Sub Eliminar(ByVal Indice As Integer)
            If Indice >= 0 AndAlso Indice < _Combo.Items.Count Then
                _Combo.Items.RemoveAt(Indice)
            End If


        End Sub

        ''' <summary>
        ''' Linear scan using Equals on the boxed key. It returns the first matching index, or -1
        ''' when there is no match or an error occurs. Boxed Equals needs the same type, so Integer
        ''' 5 does not equal Decimal 5.
        ''' </summary>
        <DebuggerNonUserCode()> _
        Private Function fnc_ExisteElemento(ByVal _Valor As CualquierTipo) As Integer
            Try
                For i As Integer = 0 To _Combo.Items.Count - 1

                    If CType(_Combo.Items(i), ElementoCombo).Key.Equals(_Valor) Then
                        Return i

                    End If
                Next
                Return -1

            Catch ex As Exception
                Return -1
            End Try


        End Function

        ''' <summary>
        ''' A found key is selected; if a SelectedIndexChanged handler moved the selection, the
        ''' index is set a second time. A missing non-Nothing key is appended with its ToString as
        ''' text, so key 42 shows "42". Nothing with no match leaves the selection as it was.
        ''' </summary>
        <DebuggerNonUserCode()> _
        Public Sub SeleccionaIndice(ByVal _Valor As CualquierTipo)
            Dim i As Integer = fnc_ExisteElemento(_Valor)

            If i >= 0 Then
                _Combo.SelectedIndex = i

                If _Combo.SelectedIndex <> i Then
                    _Combo.SelectedIndex = i

                End If


            ElseIf _Valor IsNot Nothing Then
                Añadir(_Valor.ToString, _Valor)
                _Combo.SelectedIndex = _Combo.Items.Count - 1

            End If

        End Sub


        ''' <summary>
        ''' Without a selection it returns the default of CualquierTipo: 0 for Integer and Nothing
        ''' for String.
        ''' </summary>
        <DebuggerNonUserCode()> _
        Public Function Seleccionado() As CualquierTipo
            If _Combo.SelectedItem IsNot Nothing Then
                Return CType(CType(_Combo.SelectedItem, ElementoCombo).Key, CualquierTipo)
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' Index -1, or any index that fails, gives "".
        ''' </summary>
        Public Function TextoIndice(ByVal Indice As Integer) As String
            If Indice = -1 Then Return ""
            Dim s As String

            Try
                s = CType(_Combo.Items.Item(Indice), ElementoCombo).Valor.ToString

            Catch ex As Exception
                s = ""
            End Try

            Return s
        End Function

        ''' <summary>
        ''' CStr formats a Date key with the current culture, so Colores lookups for Date keys
        ''' depend on that format.
        ''' </summary>
        <DebuggerNonUserCode()> _
        Public Function KeyIndice(ByVal Indice As Integer) As String
            If Indice = -1 Then Return ""

            Return CStr(CType(_Combo.Items(Indice), ElementoCombo).Key)


        End Function

        ''' <summary>
        ''' One item in Items. Valor is the display text and is writable so that translators can
        ''' replace it.
        ''' </summary>
        Private Class ElementoCombo
            Private _Key As Object
            Private _Valor As String

            Public Sub New(ByVal clave As CualquierTipo, ByVal texto As String)
                _Key = clave
                _Valor = texto
            End Sub


            Public Property Key() As Object
                Get
                    Return _Key
                End Get
                Set(ByVal value As Object)
                    _Key = value
                End Set
            End Property

            Public Property Valor() As String
                Get
                    Return _Valor
                End Get
                Set(ByVal value As String)
                    _Valor = value
                End Set
            End Property
        End Class

    End Class

End Class
