''' <summary>
''' One option of the ribbon menu as read from the menu XML, with the ribbon item built for it in
''' Objeto. It is a value type: prc_AgregaOpcion resets it with Nothing and then fills its fields.
''' </summary>
Public Structure OpcionesMenu

    Public Enum TipoControl
        tNinguno
        tTab
        tTabContext
        tGroup
        tConfiguracionGrupo
        tBoton
        tCombo
        tEditBox
        tNumBox
        tColorPicker
        tConsulta
        tPopUpBoton
        tPopUpEnGrupo
        tPopUpEnSplit
        tPopUpEnPopUp
        tSplitBoton
        tSplitEnSplit
        tBotonEnPopUp
        tToggleGroup
        tToggleButton
        tToggleGroupEnPopUp
        tToggleButtonEnPopUp
    End Enum

    Public ID As Integer
    Public IDPadre As Integer
    Public Nombre As String
    Public Descripcion As String
    Public ToolTip As String
    Public ToolTipOriginal As String
    Public Tipo As TipoControl
    Public Color As C1.Win.C1Ribbon.ContextualTabColor
    Public Icono As String
    Public TamaIco As Integer
    Public SoloIcono As Boolean
    Public Separador As Boolean
    Public ShortCut As String
    Public Visible As Boolean
    Public RepetirEnSplit As Boolean
    Public Presionado As Boolean
    Public ClienteEspecial As String
    Public Objeto As Object

End Structure
