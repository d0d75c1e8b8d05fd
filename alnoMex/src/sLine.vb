' Draws a horizontal line as a thin PictureBox: its background color is the line color and its
' height is the line thickness. X1, Y, X2 and BorderWidth store coordinates and thickness in
' private fields, and prc_PosicionaMe pushes them onto Location and Height. OnLocationChanged and
' OnSizeChanged copy the control's actual position and width back into those fields, so moving or
' resizing the control in the designer keeps the coordinates in step. Many inherited PictureBox
' properties are shadowed by Object-typed ones that are hidden from the property grid and only
' store what they are given.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Windows

''' <summary>
''' The base Image is never set through the shadowing Image property, so the visible line is the
''' control's rectangle filled with BackColor.
''' </summary>
Public Class sLine
    Inherits System.Windows.forms.pictureBox
    ''' <summary>
    ''' Backing stores for the shadowing properties below. Each is read only by its matching getter,
    ''' so a value set through those properties does not reach the underlying PictureBox.
    ''' </summary>
    Private _AutoScroll As Object
    Private _AutoScrollMargin As Object
    Private _AutoScrollMinSize As Object
    Private _AutoSize As Object
    Private _AutoValidate As Object
    Private _BackgroundImage As Object
    Private _BackgroundImageLayout As Object
    Private _CausesValidation As Object
    Private _Enabled As Object
    ''' <summary>
    ''' Typed as Font rather than Object, but like the others it only holds what the shadowing Font
    ''' property receives; the base control's Font is left alone.
    ''' </summary>
    Private _Font As System.Drawing.Font
    Private _GenerateMember As Object
    Private _ErrorImage As Object
    Private _Image As Object
    Private _ImageLocation As Object
    Private _InitialImage As Object
    Private _ImeMode As Object
    Private _Locked As Object
    Private _Margin As Object
    Private _MinimumSize As Object
    Private _MaximumSize As Object
    Private _Padding As Object
    Private _RightToLeft As Object
    Private _TabIndex As Object
    Private _TabStop As Object
    Private _UseWaitCursor As Object
    Private _WaitOnLoad As Object

#Region "ATRIBUTOS OCULTOS"
    ''' <summary>
    ''' Passes straight through to the base color and is only hidden from the grid; BorderColor is
    ''' the visible way to set it.
    ''' </summary>
    <ComponentModel.Browsable(False)> _
    Public Overrides Property BackColor As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(value As Color)
            MyBase.BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Anchor, Dock and ForeColor are overridden only to hide them; their values still go to the
    ''' base control.
    ''' </summary>
    <ComponentModel.Browsable(False)> _
    Public Overrides Property Anchor As System.Windows.Forms.AnchorStyles
        Get
            Return MyBase.Anchor
        End Get
        Set(ByVal value As System.Windows.Forms.AnchorStyles)
            MyBase.Anchor = value
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Overloads Property AutoScroll As Object
        Get
            Return _AutoScroll
        End Get
        Set(ByVal value As Object)
            Me._AutoScroll = value
        End Set
    End Property


    <ComponentModel.Browsable(False)> _
    Public Overloads Property AutoScrollMargin As Object
        Get
            Return _AutoScrollMargin
        End Get
        Set(ByVal value As Object)
            _AutoScrollMargin = value
        End Set
    End Property


    <ComponentModel.Browsable(False)> _
    Public Overloads Property AutoScrollMinSize As Object
        Get
            Return _AutoScrollMinSize
        End Get
        Set(ByVal value As Object)
            _AutoScrollMinSize = value
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Overloads Property AutoSize As Object
        Get
            Return _AutoSize
        End Get
        Set(ByVal value As Object)
            _AutoSize = value
        End Set
    End Property


    <ComponentModel.Browsable(False)> _
    Public Overloads Property AutoValidate As Object
        Get
            Return _AutoValidate
        End Get
        Set(ByVal value As Object)
            _AutoValidate = value
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Overloads Property BackgroundImage As Object
        Get
            Return _BackgroundImage
        End Get
        Set(ByVal value As Object)
            Me._BackgroundImage = value
        End Set
    End Property


    <ComponentModel.Browsable(False)> _
    Public Overloads Property BackgroundImageLayout As Object
        Get
            Return _BackgroundImageLayout
        End Get
        Set(ByVal value As Object)
            _BackgroundImageLayout = value
        End Set
    End Property


    <ComponentModel.Browsable(False)> _
    Public Overloads Property CausesValidation As Object
        Get
            Return _CausesValidation
        End Get
        Set(ByVal value As Object)
            _CausesValidation = value
        End Set
    End Property


    <ComponentModel.Browsable(False)> _
    Public Overrides Property Dock As System.Windows.Forms.DockStyle
        Get
            Return MyBase.Dock
        End Get
        Set(ByVal value As System.Windows.Forms.DockStyle)
            MyBase.Dock = value
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Overloads Property Enabled As Object
        Get
            Return _Enabled
        End Get
        Set(ByVal value As Object)
            Me._Enabled = value
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Overloads Property Font As System.Drawing.Font
        Get
            Return _Font
        End Get
        Set(ByVal value As System.Drawing.Font)
            _Font = value
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Overrides Property ForeColor As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(value As Color)
            MyBase.ForeColor = value
        End Set
    End Property


    <ComponentModel.Browsable(False)> _
    Public Overloads Property GenerateMember As Object
        Get
            Return _GenerateMember
        End Get
        Set(ByVal value As Object)
            Me._GenerateMember = value
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Overloads Property ErrorImage As Object
        Get
            Return _ErrorImage
        End Get
        Set(ByVal value As Object)
            Me._ErrorImage = value
        End Set
    End Property


    <ComponentModel.Browsable(False)> _
    Public Overloads Property Image As Object
        Get
            Return _Image
        End Get
        Set(ByVal value As Object)
            Me._Image = value
        End Set
    End Property


    <ComponentModel.Browsable(False)> _
    Public Overloads Property ImageLocation As Object
        Get
            Return _ImageLocation
        End Get
        Set(ByVal value As Object)
            Me._ImageLocation = value
        End Set
    End Property


    <ComponentModel.Browsable(False)> _
    Public Overloads Property InitialImage As Object
        Get
            Return _InitialImage
        End Get
        Set(ByVal value As Object)
            Me._InitialImage = value
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Overloads Property ImeMode As Object
        Get
            Return _ImeMode
        End Get
        Set(ByVal value As Object)
            Me._ImeMode = value
        End Set
    End Property


    <ComponentModel.Browsable(False)> _
    Public Overloads Property Locked As Object
        Get
            Return _Locked
        End Get
        Set(ByVal value As Object)
            Me._Locked = value
        End Set
    End Property


    <ComponentModel.Browsable(False)> _
    Public Overloads Property Margin As Object
        Get
            Return _Margin
        End Get
        Set(ByVal value As Object)
            Me._Margin = value
        End Set
    End Property


    <ComponentModel.Browsable(False)> _
    Public Overloads Property MinimumSize As Object
        Get
            Return _MinimumSize
        End Get
        Set(ByVal value As Object)
            Me._MinimumSize = value
        End Set
    End Property


    <ComponentModel.Browsable(False)> _
    Public Overloads Property MaximumSize As Object
        Get
            Return _MaximumSize
        End Get
        Set(ByVal value As Object)
            Me._MaximumSize = value
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Overloads Property Padding As Object
        Get
            Return _Padding
        End Get
        Set(ByVal value As Object)
            Me._Padding = value
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Overloads Property RightToLeft As Object
        Get
            Return _RightToLeft
        End Get
        Set(ByVal value As Object)
            Me._RightToLeft = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike its neighbours, this one forwards to the base SizeMode, so the assigned Object must
    ''' convert to PictureBoxSizeMode.
    ''' </summary>
    <ComponentModel.Browsable(False)> _
    Public Overloads Property SizeMode As Object
        Get
            Return MyBase.SizeMode
        End Get
        Set(ByVal value As Object)
            MyBase.SizeMode = CType(value, PictureBoxSizeMode)
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public Overloads Property TabIndex As Object
        Get
            Return _TabIndex
        End Get
        Set(ByVal value As Object)
            Me._TabIndex = value
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
 Public Overloads Property TabStop As Object
        Get
            Return _TabStop
        End Get
        Set(ByVal value As Object)
            Me._TabStop = value
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
 Public Overloads Property UseWaitCursor As Object
        Get
            Return _UseWaitCursor
        End Get
        Set(ByVal value As Object)
            Me._UseWaitCursor = value
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
 Public Overloads Property WaitOnLoad As Object
        Get
            Return _WaitOnLoad
        End Get
        Set(ByVal value As Object)
            Me._WaitOnLoad = value
        End Set
    End Property

    ''' <summary>
    ''' The getter reports mBorderWidth rather than the real height, while the setter writes the
    ''' base height. prc_PosicionaMe's "Height = mBorderWidth" goes through this setter.
    ''' </summary>
    <ComponentModel.Browsable(False)> _
    Public Overloads Property Height() As Long
        Get
            Return Me.mBorderWidth
        End Get
        Set(ByVal value As Long)
            MyBase.Height = CType(value, Integer)
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Setting X1 moves the control's left edge at once through prc_PosicionaMe; the width is kept,
    ''' so the end point shifts by the same amount.
    ''' </summary>
    <ComponentModel.Category("Diseño")> _
    <ComponentModel.Description("Valor de la coordenada X del punto inicial")> _
    <ComponentModel.DefaultValue(10)> _
    <ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.All)> _
    Public Overloads Property X1() As Integer
        Get
            Return Me.mX1
        End Get
        Set(ByVal value As Integer)
            Me.mX1 = value
            Me.prc_PosicionaMe()
        End Set
    End Property
    <ComponentModel.Category("Diseño")> _
    <ComponentModel.Description("Valor de la coordenada X del punto final")> _
    <ComponentModel.DefaultValue(40)> _
    <ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.All)> _
    Public Overloads Property X2() As Integer
        Get
            ' The end point is derived from the left edge plus the current width, not read from
            ' mX2. For example, with X1 = 10 and width 30 this returns 40.
            Return Me.mX1 + Me.Size.Width
        End Get
        Set(ByVal value As Integer)
            Me.mX2 = value
            ' A resize happens only when the end lies right of the start. For example, X1 = 10 and
            ' X2 = 40 gives width 30, while X2 = 5 leaves the size unchanged.
            If Me.mX2 - Me.mX1 > 0 Then
                ' Setting Size raises OnSizeChanged, which overwrites mX2 with the new width (30
                ' in the example above). From then on mX2 holds a width, and the getter rebuilds
                ' the end point from it.
                Me.Size = New Size(Me.mX2 - Me.mX1, Me.mBorderWidth)
            End If

        End Set
    End Property
    ''' <summary>
    ''' The single Y value serves both ends because the line is always horizontal.
    ''' </summary>
    <ComponentModel.Category("Diseño")> _
    <ComponentModel.Description("Valor de la coordenada Y de la línea")> _
    <ComponentModel.DefaultValue(10)> _
    <ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.All)> _
    Public Overloads Property Y() As Integer
        Get
            Return Me.mY1
        End Get
        Set(ByVal value As Integer)
            Me.mY1 = value
            Me.prc_PosicionaMe()
        End Set
    End Property

    ''' <summary>
    ''' Line color is simply the control's background color.
    ''' </summary>
    <ComponentModel.Category("Apariencia")> _
    <ComponentModel.Description("Obtiene o establece el color del borde del control")> _
    <ComponentModel.DefaultValue(0)> _
    <ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.All)> _
    Public Property BorderColor() As Color
        Get
            Return Me.BackColor
        End Get
        Set(ByVal value As Color)
            Me.BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Thickness is applied as the control's height when prc_PosicionaMe runs.
    ''' </summary>
    <ComponentModel.Category("Apariencia")> _
    <ComponentModel.Description("Obtiene o establece el ancho de la línea")> _
    <ComponentModel.DefaultValue(1)> _
    <ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.All)> _
    Public Property BorderWidth() As Integer
        Get
            Return Me.mBorderWidth
        End Get
        Set(ByVal value As Integer)
            Me.mBorderWidth = value
            Me.prc_PosicionaMe()
        End Set
    End Property

    ''' <summary>
    ''' Re-entry from the change handlers ends because each nested call finds Location and Height
    ''' already equal to the fields, so no further event fires.
    ''' </summary>
    Public Sub prc_PosicionaMe()
        'posicionamos la linea acorde a sus coordenadas 
        Location = New Point(Me.mX1, Me.mY1)
        ' mX2 starts at 0, so on the first call it takes the current width as the line's extent.
        If Me.mX2 <= 0 Then
            Me.mX2 = Width
        End If
        'solo me importa movernos sobre X y Y, ya que ancho y ancho ya esta definido
        Left = Me.mX1
        Top = Me.mY1
        ' If the height actually changes, OnSizeChanged fires and calls back here; by then the
        ' height matches, so that call makes no further change.
        Height = mBorderWidth
    End Sub

    ''' <summary>
    ''' RefreshProperties on these overrides only matters to the designer; the work here is keeping
    ''' mX1 and mY1 equal to wherever the control has been moved.
    ''' </summary>
    <ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.All)> _
    Protected Overrides Sub OnLocationChanged(ByVal e As EventArgs)
        ' The base handler runs first so location-change events are raised before the fields are
        ' updated.
        MyBase.OnLocationChanged(e)
        Me.mX1 = Location.X
        Me.mY1 = Location.Y
        ' Re-applying from the fields reasserts the height, so a drag that moves the control never
        ' changes its thickness.
        prc_PosicionaMe()
    End Sub

    <ComponentModel.RefreshProperties(ComponentModel.RefreshProperties.All)> _
    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        MyBase.OnSizeChanged(e)
        ' Any resize, including one from the designer or from X2, stores the new width in mX2.
        Me.mX2 = Me.Size.Width
        prc_PosicionaMe()
    End Sub
    ''' <summary>
    ''' mX1 and mY1 are the control's top-left corner, mX2 is the end value or width as set above,
    ''' and mBorderWidth is the thickness. VB runs these initializers before the constructor body.
    ''' </summary>
    Private mX1 As Integer = 10
    Private mX2 As Integer = 0
    Private mY1 As Integer = 10
    Private mBorderWidth As Integer = 1
    Public Sub New()
        'Inicializa el componente.
        InitializeComponent()
        'Inicializacion de variables importantes
        Me.Dock = DockStyle.None
        ' Goes through BorderColor, so the base BackColor becomes silver and the line shows in
        ' that color.
        Me.BorderColor = Color.FromKnownColor(KnownColor.Silver)
        ' This assigns the shadowing TabStop, so only _TabStop records the value.
        Me.TabStop = False

        ' Applies the initial fields: the control moves to (10, 10) and its height becomes 1. mX2
        ' picks up the current width because it starts at 0.
        prc_PosicionaMe()

    End Sub

End Class
