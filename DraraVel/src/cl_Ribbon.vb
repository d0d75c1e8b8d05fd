' Holds part of the ribbon wrapper: a shared timestamped text logger, the events the wrapper
' raises, fields for a search box and its panel, and theme colors. It also keeps fonts, brushes
' and an icon collection that are shared by every instance, plus per-instance state such as the
' current visible group and the menu ID list. Each constructor first sets flags on
' CrearOpcionesMenu and then hands over to prc_InicializaRibbon. prc_InicializaGDI fills in the
' shared fonts and brushes only when they are still empty.
Imports C1.Win.C1Ribbon
Imports alnoMex
Imports C1.C1Zip
Imports System.Threading
Imports System.Resources
Imports System.Runtime.InteropServices

Partial Public Class cl_Ribbon
  Implements IDisposable
  '+========================================================================
  Public Shared MostrarID As Boolean = False : Public Shared ArchivoLOG As String = "" : Private TimPruebas() As Stopwatch = {New Stopwatch, New Stopwatch, New Stopwatch, New Stopwatch, New Stopwatch} : Public TimPruebasSuma(4) As Long : Private TimIconos As New Stopwatch : Public TimIconosSuma As Long : Private TimBotones As New Stopwatch : Public TimBotonesSuma As Long
  ''' <summary>
  ''' cIconos is Shared, so every ribbon instance in the process reads and fills the same
  ''' collection.
  ''' </summary>
  Private Shared cIconos As New Collection : Private CargaFinalizada As Boolean = False : Private Contador As Integer = 0
  Public Shared Sub TextoLOG(ByVal Texto As String)
    '-------------------------------------------------------
    Texto += " " & Now.Hour & ":" & Now.Minute & ":" & Now.Second & ":" & Now.Millisecond
    ' The True argument opens the file in append mode. Each call adds one line, and Using closes
    ' the file before the method returns.
    Using sw As New IO.StreamWriter(ArchivoLOG, True)
      sw.WriteLine(Texto)
    End Using
  End Sub
  '+========================================================================
  Public Shadows Event Ribbon_EnSplit As Ribbon_EnSplitEventHandler
  Public Shadows Event Ribbon_Click As Ribbon_ClickEventHandler
  Public Shadows Event Ribbon_Consulta As Ribbon_ConsultaEventHandler
  Public Shadows Event Ribbon_ProgresoCreacion As Ribbon_ProgresoCreacionEventHandler

#Region "Combo de Busqueda"
  Public WithEvents txtBUS As txtTEX = Nothing
  Public WithEvents panBUS As Panel = Nothing
  Private mPerderFoco As Boolean = True
  Private V_ComboCerrado As Boolean = False
  Private V_EnCmbBUS_SelectedIndexChanged = False  'Indica que estamos en cmbBUS_SelectedIndexChanged
  Private WithEvents Temporizador As New System.Windows.Forms.Timer
  Private MostrarShortCut As Boolean = True
  Private TextoPosX As Integer = 27
  Private TextoAnchoExtra As Integer = 14
  Private TextoAnchoMax As Integer = 350
#End Region

#Region "Variables de las propiedades compartidas y las imagenes de fondo"
  Friend Shared ArchivoZip As C1ZipFile : Friend Shared GraficoFuentes As Graphics
  Friend Shared Ibmp As Bitmap
  Friend Shared FuenteRibbon As Font : Friend Shared FuenteRibbonNegrita As Font
  Friend Shared FuenteBrochaPopup, FuenteBrochaPopupDisabled As SolidBrush
  Friend Shared BrochaApp As SolidBrush
  Friend Shared BrochaForm As SolidBrush
  Friend Shared BrochaMenuCheckBox As SolidBrush
  Friend Shared BrochaHot As SolidBrush
  Friend Shared BrochaPressed As SolidBrush
  Friend Shared BrochaToggled As SolidBrush
  Friend Shared BrochaDropDownHotItem As SolidBrush
  Friend Shared BrochaDropDownPressedItem As SolidBrush
#End Region

#Region "Variables de la instancia de la clase"
  Private AnchoSplit As Integer : Private UltimoTabVisible As String
  Private V_GrupoActual As TabsVisibles : Private MiRibbon As C1Ribbon
  ''' <summary>
  ''' Template markup with a [NAME] token in the bold title cell and a [TOOLTIP] token in the
  ''' indented body div.
  ''' </summary>
  Private ToolTipBase As String = "<table><tr>    <td><parm></parm></td>    <td><b><parm>[NAME]</parm></b></td>  </tr></table>" &
"  <parm></parm>  <div style='margin:1 12'><parm>    [TOOLTIP]  </parm></div>  <parm></parm><table><tr>    <td><parm></parm></td>    <td><b><parm></parm></b></td>  </tr></table>"
  Private F_IDAux As Collection
  Private F_ID As New Collection : Public ListaID As New List(Of OpcionesMenu)
#End Region

#Region "Propiedades Property de la Clase"
  ''' <summary>
  ''' These are Shared, so changing one changes the color for every ribbon instance.
  ''' </summary>
  Public Shared Property ColorBaseRibbon As Color = Color.FromArgb(0, 116, 200)
  Public Shared Property ColorLightRibbon As Color = Color.FromArgb(0, 140, 244)
  Public Shared Property ColorHotRibbon As Color = Color.FromArgb(0, 103, 179)
  ReadOnly Property GrupoActual() As TabsVisibles
    Get
      Return V_GrupoActual
    End Get
  End Property
#End Region

  Private Disposed As Boolean = False
  ''' <summary>
  ''' A handle wrapping IntPtr.Zero that owns its handle. It is kept next to the Disposed flag for
  ''' the IDisposable implementation.
  ''' </summary>
  Private handle As SafeHandle = New Microsoft.Win32.SafeHandles.SafeFileHandle(IntPtr.Zero, True)

#Region "Inicialización del Ribbon"
  Public Sub New(ByVal RibbonAsociado As C1Ribbon, ByVal Programa As String, ByVal OpcionRibbon As String, ByVal ModoDiseño As Boolean, ByVal ClienteEspecial As String, ByVal ColorText As String)
    ' The flags are set through the CrearOpcionesMenu type before initialization runs, so
    ' prc_InicializaRibbon already sees these values.
    CrearOpcionesMenu.V_ModoDiseño = ModoDiseño : CrearOpcionesMenu.V_ClienteEspecial = ClienteEspecial : prc_InicializaRibbon(RibbonAsociado, Programa, OpcionRibbon, ColorText, False)
  End Sub

  Public Sub New(ByVal RibbonAsociado As C1Ribbon, ByVal ModoDiseño As Boolean, ByVal ColorText As String)
    ' ClienteEspecial is not assigned here, so it keeps whatever value CrearOpcionesMenu already
    ' holds. Program and option are passed as empty strings and MostrarID as False.
    CrearOpcionesMenu.V_ModoDiseño = ModoDiseño : prc_InicializaRibbon(RibbonAsociado, "", "", ColorText, False)
  End Sub

  Public Sub New(ByVal RibbonAsociado As C1Ribbon, ByVal ModoDiseño As Boolean, ByVal ColorText As String, ByVal MostrarID As Boolean)
    ' The MostrarID parameter hides the shared field of the same name. Its value goes only to
    ' prc_InicializaRibbon and is not stored in the field here.
    CrearOpcionesMenu.V_ModoDiseño = ModoDiseño : prc_InicializaRibbon(RibbonAsociado, "", "", ColorText, MostrarID)
  End Sub

  Public Function fnc_AsignarRibbon(ByVal RibbonAsociado As C1Ribbon) As C1Ribbon
    '-------------------------------------------------------------------------
    If RibbonAsociado.InvokeRequired Then
      Dim mAsignarRibbonDelegado As New AsignarRibbonDelegado(AddressOf fnc_AsignarRibbon)
      Return CType(RibbonAsociado.Invoke(mAsignarRibbonDelegado, RibbonAsociado), C1Ribbon)
    Else : Return RibbonAsociado
    End If
  End Function

  Private Sub prc_InicializaGDI()
    '-----------------------------
    If FuenteRibbon Is Nothing Then : FuenteRibbon = New Font("Segoe UI", 9) : End If
    If FuenteRibbonNegrita Is Nothing Then : FuenteRibbonNegrita = New Font("Segoe UI", 9, FontStyle.Bold) : End If
    If FuenteBrochaPopup Is Nothing Then : FuenteBrochaPopup = New SolidBrush(Color.FromArgb(68, 68, 68)) : End If
    If FuenteBrochaPopupDisabled Is Nothing Then : FuenteBrochaPopupDisabled = New SolidBrush(Color.FromArgb(152, 152, 152)) : End If
    If BrochaMenuCheckBox Is Nothing Then : BrochaMenuCheckBox = New SolidBrush(Color.FromArgb(238, 238, 238)) : End If
    If BrochaHot Is Nothing Then : BrochaHot = New SolidBrush(Color.FromArgb(197, 197, 197)) : End If
    If BrochaPressed Is Nothing Then : BrochaPressed = New SolidBrush(Color.FromArgb(162, 162, 162)) : End If
    If BrochaToggled Is Nothing Then : BrochaToggled = New SolidBrush(Color.FromArgb(209, 209, 209)) : End If
    If BrochaDropDownHotItem Is Nothing Then : BrochaDropDownHotItem = New SolidBrush(Color.FromArgb(197, 197, 197)) : End If
    If BrochaDropDownPressedItem Is Nothing Then : BrochaDropDownPressedItem = New SolidBrush(Color.FromArgb(162, 162, 162)) : End If
  End Sub
#End Region

End Class
