' A TextBox for account codes. The raw value is a string of digits, and the display puts a dot
' after each digit whose position is marked "1" in the nine-character Formateo mask. On focus,
' OnGotFocus strips the dots so the user edits bare digits. OnKeyDown filters keys and, on Enter,
' expands a single dot into zeros, pads to DigAgr1 digits when ForzAgrup is set and clears lengths
' the mask rejects; OnValidated repeats this before prc_MostrarCue writes the dotted form back.
' With PermTexto, fnc_EsTexto decides whether the content is free text, in which case Valor is
' empty. A grey label shows Descripcion over an empty box, and WndProc draws custom borders once
' prc_WndProc enables it.
Imports System.ComponentModel

<System.Diagnostics.DebuggerNonUserCodeAttribute()> _
<System.ComponentModel.DefaultProperty("Valor")> _
Public Class txtCUE
    Inherits System.Windows.Forms.TextBox

#Region "Propiedades Ocultas"

    ''' <summary>
    ''' Each shadowed property in this region only stores its value in an untyped field of its own;
    ''' the base TextBox never sees it, and Browsable(False) hides it from the designer. Multiline
    ''' and ScrollBars are read back by the border drawing, OnGotFocus and the Enter handling, where
    ''' an unset field is Nothing and compares as False.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property Multiline
        Get
            Return _Multiline
        End Get
        Set(Value)
            _Multiline = Value
        End Set
    End Property
    Dim _Multiline

    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property MaxLength
        Get
            Return _MaxLength
        End Get
        Set(Value)
            _MaxLength = Value
        End Set
    End Property
    Dim _MaxLength


    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property Lines
        Get
            Return _Lines
        End Get
        Set(Value)
            _Lines = Value
        End Set
    End Property
    Dim _Lines

    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property ScrollBars
        Get
            Return _ScrollBars
        End Get
        Set(Value)
            _ScrollBars = Value
        End Set
    End Property
    Dim _ScrollBars

    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property AcceptsReturn
        Get
            Return _AcceptsReturn
        End Get
        Set(Value)
            _AcceptsReturn = Value
        End Set
    End Property
    Dim _AcceptsReturn

    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property AcceptsTab
        Get
            Return _AcceptsTab
        End Get
        Set(Value)
            _AcceptsTab = Value
        End Set
    End Property
    Dim _AcceptsTab

    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property AllowDrop
        Get
            Return _AllowDrop
        End Get
        Set(Value)
            _AllowDrop = Value
        End Set
    End Property
    Dim _AllowDrop

    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property CharacterCasing
        Get
            Return _CharacterCasing
        End Get
        Set(Value)
            _CharacterCasing = Value
        End Set
    End Property
    Dim _CharacterCasing

    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property ImeMode
        Get
            Return _ImeMode
        End Get
        Set(Value)
            _ImeMode = Value
        End Set
    End Property
    Dim _ImeMode


    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property PasswordChar
        Get
            Return _PasswordChar
        End Get
        Set(Value)
            _PasswordChar = Value
        End Set
    End Property
    Dim _PasswordChar

    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property UseSystemPasswordChar
        Get
            Return _UseSystemPasswordChar
        End Get
        Set(Value)
            _UseSystemPasswordChar = Value
        End Set
    End Property
    Dim _UseSystemPasswordChar


    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property WordWrap
        Get
            Return _WordWrap
        End Get
        Set(Value)
            _WordWrap = Value
        End Set
    End Property
    Dim _WordWrap


    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property AutoCompleteCustomSource
        Get
            Return _AutoCompleteCustomSource
        End Get
        Set(Value)
            _AutoCompleteCustomSource = Value
        End Set
    End Property
    Dim _AutoCompleteCustomSource

    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property AutoCompleteMode
        Get
            Return _AutoCompleteMode
        End Get
        Set(Value)
            _AutoCompleteMode = Value
        End Set
    End Property
    Dim _AutoCompleteMode

    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property AutoCompleteSource
        Get
            Return _AutoCompleteSource
        End Get
        Set(Value)
            _AutoCompleteSource = Value
        End Set
    End Property
    Dim _AutoCompleteSource
    ''' <summary>
    ''' Re-exposed to the designer with a default of False to match the constructor; unlike the
    ''' shadowed members above, it passes straight through to the base TextBox.
    ''' </summary>
    <System.ComponentModel.Browsable(True), _
    System.ComponentModel.DefaultValue(False), _
    System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible), _
    System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Overrides Property AutoSize() As Boolean
        Get
            Return MyBase.AutoSize
        End Get
        Set(ByVal value As Boolean)
            MyBase.AutoSize = value
        End Set
    End Property

#End Region

    Public Sub New()
        InitializeComponent()
        ' AutoSize is turned off after InitializeComponent so the height is not tied to the font;
        ' prc_CrealblDES and OnSizeChanged size the description label from Me.Height.
        AutoSize = False
    End Sub

    ''' <summary>
    ''' Creates the description label as a child of the box, inset 3 scaled units from the left and
    ''' 2 from the top, and 6 narrower and 3 shorter than the box, using the factor ScaleControl
    ''' records. It starts hidden; prc_MuestraDescripcion sets its text, alignment and visibility.
    ''' </summary>
    Private Sub prc_CrealblDES()
        lblDES = New Label
        Me.Controls.Add(lblDES)

        lblDES.BorderStyle = BorderStyle.None
        lblDES.Text = m_def_Descripcion
        lblDES.Left = CInt(3 * vFactorPantalla.Width)

        lblDES.Top = CInt(2 * vFactorPantalla.Height)
        lblDES.AutoSize = False
        lblDES.Width = Me.Width - 6 * vFactorPantalla.Width
        lblDES.Height = Me.Height - 3 * vFactorPantalla.Height
        lblDES.BringToFront()
        lblDES.BackColor = Color.Transparent
        lblDES.BorderStyle = BorderStyle.None
        lblDES.Font = Me.Font
        lblDES.ForeColor = System.Drawing.SystemColors.GrayText
        lblDES.AutoEllipsis = True
        lblDES.Visible = False

    End Sub

#Region "Constantes, Constantes De API's, Estructuras, TYPES, etc."

    Private Const VK_CAPITAL As Integer = &H14
    Private Const KEYEVENTF_EXTENDEDKEY As Integer = &H1
    Private Const KEYEVENTF_KEYUP As Integer = &H2

    Private Declare Sub keybd_event Lib "user32" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)

#End Region


    ''' <summary>
    ''' Colours the linked label red for True and WindowText for False, and does nothing when no
    ''' label is linked. OnValidated turns a red label back to WindowText, so the red mark lasts
    ''' until the box next raises Validated.
    ''' </summary>
    Public WriteOnly Property ErrorValidacion() As Boolean
        Set(ByVal Value As Boolean)
            If Not m_Label Is Nothing Then
                If Value Then
                    m_Label.ForeColor = Color.Red
                Else
                    m_Label.ForeColor = SystemColors.WindowText
                End If

            End If


        End Set
    End Property


    Private m_Label As System.Windows.Forms.Label

    <Category("Apariencia"), _
    Description("Label enlazado"), _
    RefreshProperties(RefreshProperties.All)> _
   Public Property LabelEnlazado() As Label

        Get
            If m_Label Is Nothing Then
                Return Nothing
            Else
                Return m_Label
            End If
        End Get
        Set(ByVal Value As Label)
            m_Label = Value

        End Set
    End Property

    ''' <summary>
    ''' When True, Enter and validation pad a short digit entry with trailing zeros up to
    ''' LongitudMax, and the dot keys are let through so a single dot can be expanded into zeros by
    ''' OnKeyDown.
    ''' </summary>
    <Category("Apariencia"), _
    Description("Forzar digitos auxiliares"), _
    RefreshProperties(RefreshProperties.All), _
    DefaultValue(True)> _
      Public Property ForzAgrup() As Boolean
        Get
            Return m_ForzAgrup
        End Get
        Set(ByVal Value As Boolean)
            m_ForzAgrup = Value
        End Set
    End Property


    ''' <summary>
    ''' Digits in a complete account, accepted from 5 to 10 inclusive; any other value throws and
    ''' the old one stays. A new value becomes LongitudMax only at the next Valor assignment or key
    ''' press.
    ''' </summary>
    <Category("Apariencia"), _
    Description("Nº de dígitos de la cuenta"), _
    RefreshProperties(RefreshProperties.All), _
    DefaultValue(7)> _
    Public Property DigAgr1() As Int32
        Get
            Return m_DigAgr1
        End Get
        Set(ByVal Value As Int32)
            If Value < 5 Then
                Throw New ArgumentException("El valor de esta propiedad ha de ser superior a 5.")
            End If
            If Value > 10 Then
                Throw New ArgumentException("El valor máximo de esta propiedad es 10")
            End If
            m_DigAgr1 = Value
        End Set
    End Property
    Private m_def_DigAgr1 As Int32 = 7
    Private m_DigAgr1 As Int32 = m_def_DigAgr1

    ''' <summary>
    ''' Mask position i set to "1" means a dot follows digit i and that an entry of exactly i digits
    ''' is accepted; with "001110000", entries of 3, 4 or 5 digits are valid besides the full
    ''' length.
    ''' </summary>
    Private m_def_Formateo As String = "001110000"
    Private m_Formateo As String = m_def_Formateo

    Private m_Valor As String
    Private CambiandoValor As Boolean

    <Category("Apariencia"), _
    Description("Valor"), _
    RefreshProperties(RefreshProperties.All), _
     DefaultValue(""), _
     DebuggerNonUserCodeAttribute()> _
     Public Property Valor() As String
        Get
            If Not fnc_EsTexto() Then
                Dim I As Int32

                Dim vValor As String
                vValor = ""
                For I = 1 To Len(Text)
                    If Mid(Text, I, 1) <> "." Then
                        vValor = vValor & Mid(Text, I, 1)
                    End If
                Next
                m_Valor = vValor
            Else
                m_Valor = ""
            End If
            Return m_Valor
        End Get
        Set(ByVal Value As String)
            ' LongitudMax is refreshed from DigAgr1 here, the same way OnKeyDown does it.
            LongitudMax = 4
            If m_DigAgr1 <> 0 Then
                LongitudMax = m_DigAgr1
            End If
            If Len(Value) > 0 Then
                ' A partial length is rejected when the mask has "0" at that position: with
                ' DigAgr1 7 and the default mask, "12" is dropped while "123" is shown. A rejected
                ' value leaves Text as it was and only empties m_Valor.
                If Not Len(Value) = LongitudMax And Mid(Formateo, Len(Value), 1) = "0" Then
                    m_Valor = ""
                    Exit Property
                End If
            End If
            ' An accepted value clears the typed copy and is rendered through prc_MostrarCue,
            ' which writes the dotted text into Text.
            m_Tecleado = ""
            m_Valor = Value
            prc_MostrarCue(m_Valor)

        End Set
    End Property
    Private m_def_Descripcion As String
    <System.ComponentModel.Description("Descripción a mostrar en el control"), _
    System.ComponentModel.Category("Apariencia"), _
    System.ComponentModel.RefreshProperties(RefreshProperties.All), _
    DefaultValue("")> _
    Public Property Descripcion() As String
        Get
            Return m_Descripcion
        End Get
        Set(ByVal New_Descripcion As String)

            m_Descripcion = New_Descripcion
            ' A Nothing description compares equal to "" in VB string comparison, so it behaves as
            ' empty. The label is shown only over an empty box; otherwise it is removed and
            ' OnTextChanged runs so the redraw and TextChanged handlers follow.
            If (m_Descripcion <> "") And (Me.Text = "") Then
                prc_MuestraDescripcion(True)
            Else
                prc_MuestraDescripcion(False)

                CambiandoValor = True
                OnTextChanged(EventArgs.Empty)
                CambiandoValor = False

            End If
        End Set
    End Property
    Private m_Descripcion As String

    Private m_def_PermTexto As Boolean
    Private m_PermTexto As Boolean

    <System.ComponentModel.Description("Permitir introducir texto en la cuenta"), _
     System.ComponentModel.Category("Apariencia"), _
     System.ComponentModel.RefreshProperties(RefreshProperties.All), _
     System.ComponentModel.DefaultValue(False)> _
    Public Property PermTexto() As Boolean
        Get
            Return m_PermTexto
        End Get
        Set(ByVal Valor As Boolean)
            ' The base MaxLength is set directly because the shadowed MaxLength only stores a
            ' field. 19 caps free text, while 0 lifts the base limit and leaves digit entry
            ' bounded by the LongitudMax checks in OnKeyDown.
            m_PermTexto = Valor
            If m_PermTexto Then
                MyBase.MaxLength = 19
            Else
                MyBase.MaxLength = 0
            End If

        End Set
    End Property
    Private m_Texto As String
    Private MantenerTexto As Boolean
    Private m_def_ForzAgrup As Boolean = True
    Private m_ForzAgrup As Boolean = m_def_ForzAgrup


    <System.ComponentModel.Description("Formato de la cuenta"), _
    System.ComponentModel.Category("Apariencia"), _
    System.ComponentModel.RefreshProperties(RefreshProperties.All), _
    System.ComponentModel.DefaultValue("001110000")> _
    Public Property Formateo() As String
        Get
            Return m_Formateo
        End Get
        Set(ByVal Valor As String)
            ' Only the length is checked, and a wrong length restores the default mask before
            ' throwing. Characters other than "1" and "0" neither add a dot nor reject a length.
            If Valor.Length <> 9 Then
                m_Formateo = m_def_Formateo
                Throw New ArgumentException("La longitud de esta propiedad ha de ser de 9 caracteres")
            End If
            m_Formateo = Valor
        End Set
    End Property

    Private LongitudMax As Int32
    Private m_Tecleado As String
    ''' <summary>
    ''' In digit mode this is the copy kept by OnKeyDown and OnValidated. For free text it drops the
    ''' first character, so "N1234" gives "1234"; when no copy is kept and the text starts with N or
    ''' a space followed by a non-digit, it returns empty.
    ''' </summary>
    Public ReadOnly Property Tecleado() As String
        Get
            If Not fnc_EsTexto() Then
                Return m_Tecleado
            Else
                Dim Cuenta As Boolean
                Cuenta = True
                Dim vI As Int32
                If m_Tecleado = "" Then
                    If Text.ToUpper.StartsWith("N") Or Text.ToUpper.StartsWith(" ") Then

                        For vI = 2 To Len(Text)

                            If Not IsNumeric(Mid(Text, vI, 1)) Then
                                Cuenta = False
                                Exit For
                            End If

                        Next
                    End If
                End If
                If Cuenta Then
                    ' fnc_EsTexto is True only for non-empty Text, so Substring(1, Length - 1)
                    ' stays in range; the result is also cached in m_Tecleado.
                    m_Tecleado = Text.Substring(1, Text.Length - 1)

                    Return Text.Substring(1, Text.Length - 1)
                Else
                    Return ""
                End If

            End If

        End Get

    End Property

    Dim m_Text As String
    Dim NoEsCaracterValido As Boolean
    ''' <summary>
    ''' Always False without PermTexto. With it, content counts as free text when any character
    ''' other than a dot fails IsNumeric, or when the digits without dots outnumber LongitudMax:
    ''' with LongitudMax 7, "12a" and "12345678" are text, "123.45" is not.
    ''' </summary>
    Public Function fnc_EsTexto() As Boolean
        If PermTexto Then
            fnc_EsTexto = False

            Dim I As Int32
            Dim NoPermTexto As Boolean
            NoPermTexto = False
            For I = 1 To Len(Text)
                If Not IsNumeric(Mid(Text, I, 1)) And Not Mid(Text, I, 1) = "." Then

                    fnc_EsTexto = True
                    Exit Function
                End If
            Next I

            ' LongitudMax stays 0 until the Valor setter or OnKeyDown assigns it, so before then
            ' any non-empty digit entry counts as text here.
            If Not fnc_EsTexto And Len(Replace(Text, ".", "")) > LongitudMax Then
                fnc_EsTexto = True
                Exit Function
            End If

        Else
            fnc_EsTexto = False
        End If

    End Function
    Private Sub prc_MostrarCue(ByVal Valor As String)

        Dim I As Int32
        Dim vTexto As String
        vTexto = ""
        For I = 1 To Len(Valor)
            vTexto = vTexto & Mid(Valor, I, 1)
            If I < Len(Valor) Then
                If Mid(Formateo, I, 1) = "1" Then
                    vTexto = vTexto & "."
                End If
            End If
        Next
        m_Text = vTexto
        Text = vTexto
    End Sub

    ''' <summary>
    ''' Showing creates the label on first use, copies the description and maps the box's horizontal
    ''' alignment to the label's top alignment, then empties Text, so passing True over typed text
    ''' erases it. Passing True with an empty description takes the hide path, which disposes the
    ''' label so the next show builds a new one.
    ''' </summary>
    Public Sub prc_MuestraDescripcion(ByVal Mostrar As Boolean)
        If Mostrar And m_Descripcion <> "" Then
            If lblDES Is Nothing Then
                prc_CrealblDES()
            End If
            lblDES.Text = m_Descripcion
            Select Case TextAlign
                Case HorizontalAlignment.Right : lblDES.TextAlign = ContentAlignment.TopRight
                Case HorizontalAlignment.Left : lblDES.TextAlign = ContentAlignment.TopLeft
                Case HorizontalAlignment.Center : lblDES.TextAlign = ContentAlignment.TopCenter
            End Select
            lblDES.Visible = True
            Me.Text = ""
        Else
            If Not lblDES Is Nothing Then
                lblDES.Dispose()
                lblDES = Nothing
                GC.Collect()
            End If
        End If

    End Sub

    Private m_def_FocoConEnter As Boolean = True
    <System.ComponentModel.Description("Al pulsar enter, el foco pasará al siguiente control activo del formulario"), _
    System.ComponentModel.Category("Apariencia"), _
    System.ComponentModel.DefaultValue(True)> _
    Public Property FocoConEnter() As Boolean
        Get
            Return m_FocoConEnter
        End Get
        Set(ByVal Valor As Boolean)
            m_FocoConEnter = Valor
        End Set
    End Property

    Private m_FocoConEnter As Boolean = m_def_FocoConEnter

    Private PosicionCursor As Int32
    Private V_Saliendo As Boolean

    <DebuggerNonUserCode()> _
    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)
        Dim vCue As String
        vCue = ""

        V_Saliendo = False
        Foco = True

        If Not Me.DesignMode Then
            Try
                ' Any exception while drawing is ignored so focus handling continues.
                Using Grafico As System.Drawing.Graphics = Me.CreateGraphics()
                    If Multiline = True And (ScrollBars = System.Windows.Forms.ScrollBars.Both Or ScrollBars = System.Windows.Forms.ScrollBars.Vertical) Then
                        Grafico.DrawRectangle(m_PenBordeHover, New Rectangle(0, 0, Me.Width - 18 * vFactorPantalla.Width, Me.Height - 1 * vFactorPantalla.Height))
                    Else
                        Grafico.DrawRectangle(m_PenBordeHover, New Rectangle(0, 0, Me.Width - 1 * vFactorPantalla.Width, Me.Height - 1 * vFactorPantalla.Height))
                    End If

                End Using
            Catch ex As Exception

            End Try
        End If


        ' With the placeholder showing over an empty box, or with Multiline, the method returns
        ' before the dots are stripped. MyBase.OnGotFocus is called first, so GotFocus
        ' handlers are still raised.
        If lblDES IsNot Nothing Then
            If (Me.Text = "" And lblDES.Visible) Or Multiline Then
                MyBase.OnGotFocus(e)
                Exit Sub
            End If
        End If


        MantenerTexto = False

        ' Free text is left as typed and copied into m_Texto; digit content loses its dots.
        If Not fnc_EsTexto() Then
            Dim I As Int32
            For I = 1 To Me.Text.Length
                If Mid(Me.Text, I, 1) <> "." Then
                    vCue = vCue & Mid(Me.Text, I, 1)
                End If
            Next
            Me.Text = vCue
            m_Texto = ""
        Else
            m_Texto = Me.Text
        End If

        SelectionStart = 0
        SelectionLength = Text.Length

        MyBase.OnGotFocus(e)

    End Sub

    Private Foco As Boolean

    <DebuggerNonUserCode()> _
    Protected Overrides Sub OnValidated(ByVal e As System.EventArgs)
        If Not m_Label Is Nothing Then
            If m_Label.ForeColor = Color.Red Then
                m_Label.ForeColor = SystemColors.WindowText
            End If
        End If

        Foco = False
        If Not fnc_EsTexto() Then

            Dim vI As Int32

            ' m_Tecleado keeps the text as it was before normalisation, dots included.
            m_Tecleado = Text
            Dim vCue As String
            vCue = ""

            For vI = 1 To Len(Me.Text)
                If Mid(Me.Text, vI, 1) <> "." Then
                    vCue = vCue & Mid(Me.Text, vI, 1)

                End If
            Next
            Me.Text = vCue
            Dim vLong As Int32

            If ForzAgrup = True And Not Len(Me.Text) = LongitudMax And Not Me.Text = "" Then
                vLong = Len(Me.Text) + 1

                Dim vCar As Int32
                For vCar = vLong To LongitudMax
                    Me.Text = Me.Text & "0"
                Next vCar

            End If

            If Len(Me.Text) > 0 Then
                ' With ForzAgrup any shorter entry already has LongitudMax digits here, so this
                ' check decides mainly for entries that were not padded.
                If Not Len(Me.Text) = LongitudMax And Mid(Formateo, Len(Me.Text), 1) = "0" Then
                    Me.Text = ""
                End If
            End If
            Dim vText As String
            vText = Me.Text

            prc_MostrarCue(Me.Text)

            m_Valor = vText
        Else
            ' Free text is not kept: Text, m_Valor and both typed copies are cleared, and
            ' MantenerTexto is set.
            m_Tecleado = ""
            m_Valor = ""

            m_Text = ""
            MantenerTexto = True
            Me.Text = ""
        End If

        If Not Me.DesignMode Then
            ' Repainting replaces any hover border drawn while the box had focus.
            Me.Invalidate()
        End If
        MyBase.OnValidated(e)

    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        MyBase.OnLostFocus(e)

    End Sub

    ''' <summary>
    ''' Tabs are removed first; assigning Text re-enters this method with the cleaned text. While
    ''' the label is visible over an empty box the method returns before MyBase.OnTextChanged, so
    ''' TextChanged handlers are not raised for that change.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        If Text <> Replace(Text, vbTab, "") Then
            Text = Replace(Text, vbTab, "")
        End If

        If (m_Descripcion <> "") And (Me.Text = "") Then
            prc_MuestraDescripcion(True)
        Else
            prc_MuestraDescripcion(False)
        End If
        Dim Descrip As Int32
        If lblDES Is Nothing OrElse Not lblDES.Visible Then
            Descrip = 0
        Else
            Descrip = 1
        End If

        ' Descrip is an Integer and a True comparison converts to -1, so the And is non-zero only
        ' when the label is visible and the box is empty.
        If Descrip And Me.Text = "" Then
            Exit Sub
        End If


        MyBase.OnTextChanged(e)
        Me.ResizeRedraw = True
        Me.Invalidate()
        If Me.DesignMode Then
            Me.RecreateHandle()
        End If
    End Sub

    ''' <summary>
    ''' Border drawing runs after the base handler and only while prc_WndProc(True) is in effect,
    ''' the box is unfocused and visible, and the border is FixedSingle or Fixed3D. Message &amp;HF
    ''' paints the normal pen, switching Fixed3D to FixedSingle outside the designer; &amp;H2A1,
    ''' &amp;H200, &amp;H2A0 and &amp;HA0 paint the hover pen; &amp;H2A3 invalidates so the next
    ''' &amp;HF paint restores the normal border.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

        MyBase.WndProc(m)

        If Me.Focused = True Or Me.Visible = False Or ManejarWndProc = False Then Exit Sub

        Try
            If Me.BorderStyle = Windows.Forms.BorderStyle.FixedSingle Or Me.BorderStyle = Windows.Forms.BorderStyle.Fixed3D Then
                If m.Msg = &HF Then
                    If Not Me.DesignMode And Me.BorderStyle = Windows.Forms.BorderStyle.Fixed3D Then Me.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
                    Using Grafico As System.Drawing.Graphics = Me.CreateGraphics()
                        If Multiline = True And (ScrollBars = System.Windows.Forms.ScrollBars.Both Or ScrollBars = System.Windows.Forms.ScrollBars.Vertical) Then

                            ' With vertical scroll bars set on the shadowed properties the
                            ' rectangle is 18 scaled units narrower; otherwise Width - 1 and
                            ' Height - 1 put the right and bottom edges on the last pixel column
                            ' and row.
                            Grafico.DrawRectangle(m_PenBorde, New Rectangle(0, 0, Me.Width - 18 * vFactorPantalla.Width, Me.Height - 1 * vFactorPantalla.Height))
                        Else

                            Grafico.DrawRectangle(m_PenBorde, New Rectangle(0, 0, Me.Width - 1 * vFactorPantalla.Width, Me.Height - 1 * vFactorPantalla.Height))
                        End If


                    End Using
                ElseIf (m.Msg = &H2A1 Or m.Msg = &H200 Or m.Msg = &H2A0 Or m.Msg = &HA0) And Not Me.DesignMode Then
                    Using Grafico = Me.CreateGraphics
                        If Multiline = True And (ScrollBars = System.Windows.Forms.ScrollBars.Both Or ScrollBars = System.Windows.Forms.ScrollBars.Vertical) Then
                            Grafico.DrawRectangle(m_PenBordeHover, New Rectangle(0, 0, Me.Width - 18 * vFactorPantalla.Width, Me.Height - 1 * vFactorPantalla.Height))
                        Else
                            Grafico.DrawRectangle(m_PenBordeHover, New Rectangle(0, 0, Me.Width - 1 * vFactorPantalla.Width, Me.Height - 1 * vFactorPantalla.Height))
                        End If


                    End Using

                ElseIf m.Msg = &H2A3 And Not Me.DesignMode Then
                    Me.Invalidate()
                End If
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Starts False, so WndProc draws no custom border until prc_WndProc(True) is called.
    ''' </summary>
    Private ManejarWndProc As Boolean
    Public Sub prc_WndProc(ByVal estado As Boolean)
        ManejarWndProc = estado
    End Sub

    ''' <summary>
    ''' Keeps the label's left inset, width and height in step with the new size using the same
    ''' scaled margins as prc_CrealblDES; its top is not moved.
    ''' </summary>
    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)

        MyBase.OnSizeChanged(e)

        If lblDES IsNot Nothing Then
            lblDES.Left = CInt(3 * vFactorPantalla.Width)
            lblDES.Width = Me.Width - 6 * vFactorPantalla.Width
            lblDES.Height = Me.Height - 3 * vFactorPantalla.Height
        End If
        Try

        Catch vError As Exception
            System.Windows.Forms.Application.DoEvents()
        End Try

        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Returns False for F1 to F24, the arrow keys, Home, End and Delete, which OnKeyDown therefore
    ''' never filters; every other key returns True.
    ''' </summary>
    Private Function fnc_NoEsTeclaFuncion(ByVal Tecla As Keys) As Boolean
        If Tecla = Keys.F1 Or Tecla = Keys.F2 Or Tecla = Keys.F3 Or Tecla = Keys.F4 Or
            Tecla = Keys.F5 Or Tecla = Keys.F6 Or Tecla = Keys.F7 Or Tecla = Keys.F8 Or
            Tecla = Keys.F9 Or Tecla = Keys.F10 Or Tecla = Keys.F11 Or Tecla = Keys.F12 _
        Or Tecla = Keys.F13 Or Tecla = Keys.F14 Or Tecla = Keys.F15 Or Tecla = Keys.F16 _
        Or Tecla = Keys.F17 Or Tecla = Keys.F18 Or Tecla = Keys.F19 Or Tecla = Keys.F20 _
        Or Tecla = Keys.F21 Or Tecla = Keys.F22 Or Tecla = Keys.F23 Or Tecla = Keys.F24 _
        Or Tecla = Keys.Left Or Tecla = Keys.Right Or Tecla = Keys.Up Or Tecla = Keys.Down _
        Or Tecla = Keys.Home Or Tecla = Keys.End Or Tecla = Keys.Delete Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Inside a C1FlexGrid, plain Tab and Escape are not handled as dialog keys here and go on as
    ''' ordinary keys. keyData includes modifiers, so Shift+Tab does not match and takes the base
    ''' path.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Tab Or keyData = Keys.Escape Then
            If TypeOf (Me.Parent) Is C1.Win.C1FlexGrid.C1FlexGrid Then Return False
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    ''' <summary>
    ''' Runs before the key's character is inserted, so every Text read here is the content before
    ''' this key. Enter normalises the entry; other keys are refused by suppressing their key press,
    ''' with a beep.
    ''' </summary>
    <DebuggerNonUserCode()> _
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

        Dim I As Int32
        Dim vValor As String
        Dim strCuenta As String
        Dim intJ As Int32

        Dim PreCAux As String
        Dim PosCAux As String

        ' LongitudMax is refreshed on every key, so a DigAgr1 change applies from the next key
        ' press.
        LongitudMax = 4
        If m_DigAgr1 <> 0 Then
            LongitudMax = m_DigAgr1
        End If
        If e.KeyCode = Keys.Enter And e.Alt = False And e.Shift = False Then

            If Not fnc_EsTexto() Then
                Dim Digit1 As Int32
                Dim vLong As Int32
                Digit1 = 4
                If m_DigAgr1 <> 0 Then
                    Digit1 = m_DigAgr1
                End If

                If m_ForzAgrup = True Then

                    Dim wPuntoEsUnico As Boolean
                    wPuntoEsUnico = True
                    Dim vCant As Int16
                    vCant = 0
                    ' wPuntoEsUnico turns False at the second dot, so with PermTexto an entry with
                    ' two or more dots skips the expansion below.
                    If PermTexto Then
                        For I = 1 To Len(Text)
                            If Mid(Text, I, 1) = "." Then
                                If vCant = 1 Then
                                    wPuntoEsUnico = False
                                    Exit For
                                Else
                                    vCant = vCant + 1

                                End If

                            End If
                        Next
                    End If


                    ' A single dot is shorthand for zeros: with DigAgr1 7, "43.12" splits into
                    ' "43" and "12" and becomes "4300012", filling 7 - 2 - 2 = 3 zeros. Without
                    ' PermTexto no dots are counted and the split uses the first dot.
                    If wPuntoEsUnico AndAlso InStr(1, Text, ".") <> 0 Then

                        PreCAux = Me.Text.Substring(0, InStr(1, Me.Text, ".") - 1)
                        PosCAux = Me.Text.Substring(PreCAux.Length + 1, Me.Text.Length - PreCAux.Length - 1)
                        Me.Text = PreCAux & StrDup((Digit1 - Len(PreCAux) - Len(PosCAux)), "0") & PosCAux

                    End If


                End If

                strCuenta = ""
                For intJ = 1 To Len(Me.Text)
                    If Mid(Me.Text, intJ, 1) <> "." Then
                        strCuenta = strCuenta & Mid(Me.Text, intJ, 1)
                    End If
                Next intJ
                Me.Text = strCuenta

                ' Padding and the mask check then match OnValidated; a rejected length clears the
                ' box and suppresses the key, which also stops the focus move at the end.
                If ForzAgrup = True And Not Len(Me.Text) = LongitudMax And Not Me.Text = "" Then
                    vLong = Len(Me.Text) + 1

                    Dim vCar As Int32
                    For vCar = vLong To LongitudMax
                        Me.Text = Me.Text & "0"
                    Next vCar
                End If

                If Len(Me.Text) > 0 Then
                    If Not Len(Me.Text) = LongitudMax And Mid(Formateo, Len(Me.Text), 1) = "0" Then
                        Me.Text = ""
                        e.SuppressKeyPress = True
                    End If
                End If
                vValor = Me.Text
                m_Valor = vValor
            Else

                ' Free text gives an empty Valor but stays on screen.
                m_Valor = ""
            End If

        End If

        ' Only keys that can insert a character reach the filter: Back, Enter and the keys
        ' fnc_NoEsTeclaFuncion lists pass untouched.
        If e.KeyCode <> Keys.Back And e.KeyCode <> Keys.Enter And fnc_NoEsTeclaFuncion(e.KeyCode) Then
            If Not PermTexto Then

                ' Digit-only mode: 48 to 57 are Keys.D0 to Keys.D9. Apart from them and the keypad
                ' digits, only the dot keys get through, and only with ForzAgrup.
                If (e.KeyCode < 48 Or e.KeyCode > 57) And e.KeyCode <> Keys.NumPad0 And e.KeyCode <> Keys.NumPad1 And e.KeyCode <> Keys.NumPad2 And e.KeyCode <> Keys.NumPad3 And
                            e.KeyCode <> Keys.NumPad4 And e.KeyCode <> Keys.NumPad5 And e.KeyCode <> Keys.NumPad6 And e.KeyCode <> Keys.NumPad7 And
                            e.KeyCode <> Keys.NumPad8 And e.KeyCode <> Keys.NumPad9 And e.KeyCode <> Keys.Back And e.KeyCode <> Keys.Enter _
                            And Not ((e.KeyCode = Keys.Delete Or e.KeyCode = Keys.OemPeriod Or e.KeyCode = Keys.Decimal) And m_ForzAgrup) Then
                    e.SuppressKeyPress = True
                    Beep()
                ElseIf e.Shift Then
                    ' Shift is refused so shifted digit keys cannot insert symbols.
                    e.SuppressKeyPress = True
                    Beep()
                ElseIf (e.KeyCode = Keys.Delete Or e.KeyCode = Keys.OemPeriod Or e.KeyCode = Keys.Decimal) And Text.Contains(".") Or
                        (e.KeyCode = Keys.Delete Or e.KeyCode = Keys.OemPeriod Or e.KeyCode = Keys.Decimal) And Text.Length < 1 Then
                    ' And binds tighter than Or, so a dot key is refused when the text already has
                    ' a dot or is still empty; a dot can only follow at least one digit and appear
                    ' once.
                    e.SuppressKeyPress = True
                    Beep()
                ElseIf Me.TextLength >= LongitudMax And Me.SelectionLength = 0 Then
                    ' The length counts any dot, and a selection lets a full box be overtyped.
                    e.SuppressKeyPress = True
                    Beep()
                End If
            ElseIf Not fnc_EsTexto() Then
                ' With PermTexto, letters are allowed so the content can become free text; while
                ' it is still digits the same dot and length rules apply, and once fnc_EsTexto is
                ' True no key is refused here.
                If e.KeyCode = Keys.Delete And Not m_ForzAgrup Then
                    e.SuppressKeyPress = True
                    Beep()
                ElseIf (e.KeyCode = Keys.Delete Or e.KeyCode = Keys.OemPeriod Or e.KeyCode = Keys.Decimal) And Text.Contains(".") Or
                     (e.KeyCode = Keys.Delete Or e.KeyCode = Keys.OemPeriod Or e.KeyCode = Keys.Decimal) And Text.Length < 1 Then
                    e.SuppressKeyPress = True
                    Beep()

                ElseIf Me.Text.Length >= LongitudMax And Me.SelectionLength = 0 Then
                    e.SuppressKeyPress = True
                    Beep()
                End If
            End If

        ElseIf e.KeyCode = Keys.Enter Then
            ' Reached for every Enter, including with Alt or Shift, which skip the normalisation
            ' above. The dotless length is checked against the mask again, and a rejected entry is
            ' cleared and the key suppressed.
            If Not fnc_EsTexto() Then
                If Me.Text.Length > 0 Then
                    If Not Len(Replace(Text, ".", "")) = LongitudMax And Mid(Formateo, Len(Replace(Me.Text, ".", "")), 1) = "0" Then
                        If Not Me.Text.Length = 0 Then
                            Me.Text = ""
                            e.SuppressKeyPress = True
                            Beep()
                        End If
                    End If
                End If
            End If
        End If

        ' m_Tecleado takes the pre-key text when it holds only digits and dots, otherwise empty;
        ' without PermTexto it takes the text as is.
        If PermTexto Then
            m_Tecleado = ""
            For I = 1 To Len(Me.Text)
                If Not IsNumeric(Mid(Me.Text, I, 1)) And Mid(Me.Text, I, 1) <> "." Then
                    m_Tecleado = ""
                    Exit For
                End If
                m_Tecleado = m_Tecleado + (Mid(Me.Text, I, 1))
            Next I
        Else
            m_Tecleado = Me.Text
        End If

        ' KeyDown handlers run before the Enter navigation and can stop it by setting Handled or
        ' SuppressKeyPress.
        MyBase.OnKeyDown(e)

        If Not e.SuppressKeyPress And Not e.Handled Then
            Select Case e.KeyCode
                Case System.Windows.Forms.Keys.Enter
                    If m_FocoConEnter And Multiline = False Then

                        Dim Form As System.Windows.Forms.Form = Me.FindForm()
                        If Form IsNot Nothing Then
                            ' Moves forward among tab stops, including nested controls and
                            ' wrapping at the end; the key is then consumed so no KeyPress
                            ' follows.
                            Form.SelectNextControl(Me, True, True, True, True)
                        End If
                        e.SuppressKeyPress = True
                        e.Handled = True
                    End If
            End Select
        End If

    End Sub

    ''' <summary>
    ''' The label covers the box, so a click on it is turned into focus on the box.
    ''' </summary>
    Private Sub lblDES_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDES.Click
        Me.Focus()
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As System.Windows.Forms.CreateParams = MyBase.CreateParams

            Return cp
        End Get
    End Property

    ''' <summary>
    ''' Keeps the label's font equal to the box's.
    ''' </summary>
    Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
        MyBase.OnFontChanged(e)

        If lblDES IsNot Nothing Then
            lblDES.Font = Me.Font
        End If

    End Sub



    ''' <summary>
    ''' The label takes the mouse messages over its area, so hovering it draws the hover border
    ''' here; unlike WndProc this does not depend on prc_WndProc or focus. MouseLeave invalidates to
    ''' restore the border.
    ''' </summary>
    Private Sub lblDES_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblDES.MouseHover
        If (Me.BorderStyle = Windows.Forms.BorderStyle.FixedSingle Or Me.BorderStyle = Windows.Forms.BorderStyle.Fixed3D) And Not Me.DesignMode Then

            Using Grafico = Me.CreateGraphics
                If Multiline And (ScrollBars = System.Windows.Forms.ScrollBars.Both Or ScrollBars = System.Windows.Forms.ScrollBars.Vertical) Then
                    Grafico.DrawRectangle(m_PenBordeHover, New Rectangle(0, 0, Me.Width - 18 * vFactorPantalla.Width, Me.Height - 1 * vFactorPantalla.Height))
                Else
                    Grafico.DrawRectangle(m_PenBordeHover, New Rectangle(0, 0, Me.Width - 1 * vFactorPantalla.Width, Me.Height - 1 * vFactorPantalla.Height))
                End If


            End Using
        End If

    End Sub

    Private Sub lblDES_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblDES.MouseLeave
        If Not Me.DesignMode Then
            Me.Invalidate()
        End If

    End Sub

    ''' <summary>
    ''' Fixed3D is always replaced by FixedSingle; that assignment raises this method again, which
    ''' then leaves FixedSingle alone.
    ''' </summary>
    Protected Overrides Sub OnBorderStyleChanged(ByVal e As System.EventArgs)
        MyBase.OnBorderStyleChanged(e)
        If Me.BorderStyle = Windows.Forms.BorderStyle.Fixed3D Then
            Me.BorderStyle = Windows.Forms.BorderStyle.FixedSingle
        End If
    End Sub
    Private vFactorPantalla As System.Drawing.SizeF = New SizeF(1, 1)
    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        ' The form's scaling factor, 1,1 until the form scales.
        vFactorPantalla = factor
        MyBase.ScaleControl(factor, specified)
    End Sub

    Friend Sub prc_EliminaSuscripciones()
    End Sub

End Class
