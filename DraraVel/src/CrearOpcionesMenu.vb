' Reads the ribbon layout from XML menu files in the application folder and turns each Tab,
' TabContext and Opcion element into an OpcionesMenu object, collected in a VB Collection keyed by
' the option's Nombre. fnc_OpcionesMenu is the entry point: with an empty option name it loads
' Menu.xml and walks every product section through fnc_OpcionesSuite, otherwise it loads
' MenuFicheros.xml and extracts one named submenu through fnc_OpcionesInternas. prc_AgregaOpcion
' parses every element. It fills defaults for missing child elements, hides options reserved for a
' different V_ClienteEspecial and picks one of the fnc_ builders by Tipo. While walking the main
' menu, fnc_OpcionesSuite also rebuilds the module-level dictionaries that map each plain command
' ID to a two-line display text per product. fnc_OpcionesMenuALista finally flattens a collection
' into a list and moves each tooltip to ToolTipOriginal.
Imports C1.Win.C1Ribbon
Imports System.Windows.Forms
Imports System.Drawing

Module CrearOpcionesMenu
    ''' <summary>
    ''' Name of the special customer this run serves. prc_AgregaOpcion hides any option whose
    ''' ClienteEspecial differs from it, and the value "RALLATRO" makes fnc_OpcionesSuite also load
    ''' MenualnoMex.xml after the Gestion section.
    ''' </summary>
    Friend V_ClienteEspecial As String = ""
    Friend V_ModoDiseño As Boolean = False

    'Declaramos los colectores de botones
    Friend V_OpcionesSuite As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' These per-product dictionaries, like V_OpcionesSuite above, map an option ID to its
    ''' description, a line break and then either its tooltip or "Solapa &lt;tab&gt; &lt; Grupo
    ''' &lt;group&gt;". fnc_OpcionesSuite replaces all of them with empty ones on every call, so
    ''' contents from an earlier load never survive a reload of the main menu.
    ''' </summary>
    Friend V_OpcionesFactuSOL As New Dictionary(Of Integer, String)
    Friend V_OpcionesGestorSOL As New Dictionary(Of Integer, String)
    Friend V_OpcionesContaSOL As New Dictionary(Of Integer, String)
    Friend V_OpcionesEstimaSOL As New Dictionary(Of Integer, String)
    Friend V_OpcionesNominaSOL As New Dictionary(Of Integer, String)
    Friend V_OpcionesTpvSOL As New Dictionary(Of Integer, String)
    Friend V_OpcionesTICTAC_FICHAJE As New Dictionary(Of Integer, String)

    ''' <summary>
    ''' Builds a plain button entry from explicit arguments. Optional arguments default to empty or
    ''' neutral values, except RepetirEnSplit, which defaults to True. Presionado is never set here,
    ''' which is what separates it from fnc_ToggleBoton. prc_AgregaOpcion calls it for every Tipo
    ''' that has no dedicated builder.
    ''' </summary>
    Public Function fnc_Boton(ByVal ID As Integer _
                              , ByVal Nombre As String _
                              , ByVal Descripcion As String _
                              , ByVal ToolTip As String _
                              , ByVal Tipo As OpcionesMenu.TipoControl _
                              , Optional ByVal Icono As String = "" _
                              , Optional ByVal TamaIco As Integer = 0 _
                              , Optional ByVal Separador As Boolean = False _
                              , Optional ByVal ShortCut As String = "" _
                              , Optional ByVal Visible As Boolean = True _
                              , Optional ByVal ClienteEspecial As String = "" _
                              , Optional ByVal SoloIcono As Boolean = False _
                              , Optional ByVal RepetirEnSplit As Boolean = True _
                              , Optional ByVal IDPadre As Integer = 0 _
                              ) As OpcionesMenu

        Dim aux As New OpcionesMenu
        With aux
            .ID = ID : If ID = 30015 Then aux.ID = ID
            .Nombre = Nombre
            .Descripcion = Descripcion
            .ToolTip = ToolTip
            .Tipo = Tipo
            .Icono = Icono
            .TamaIco = TamaIco
            .SoloIcono = SoloIcono
            .Separador = Separador
            .ShortCut = ShortCut
            .Visible = Visible
            .ClienteEspecial = ClienteEspecial
            .RepetirEnSplit = RepetirEnSplit
            .IDPadre = IDPadre
        End With

        Return aux
    End Function

    ''' <summary>
    ''' Same field mapping as fnc_Boton plus the Presionado flag, so the initial pressed state read
    ''' from the XML is carried on the returned option for toggle buttons and toggle buttons inside
    ''' pop-ups.
    ''' </summary>
    Public Function fnc_ToggleBoton(ByVal ID As Integer _
                                    , ByVal Nombre As String _
                                    , ByVal Descripcion As String _
                                    , ByVal ToolTip As String _
                                    , ByVal Tipo As OpcionesMenu.TipoControl _
                                    , Optional ByVal Icono As String = "" _
                                    , Optional ByVal TamaIco As Integer = 0 _
                                    , Optional ByVal Separador As Boolean = False _
                                    , Optional ByVal ShortCut As String = "" _
                                    , Optional ByVal Visible As Boolean = True _
                                    , Optional ByVal ClienteEspecial As String = "" _
                                    , Optional ByVal SoloIcono As Boolean = False _
                                    , Optional ByVal RepetirEnSplit As Boolean = True _
                                    , Optional ByVal IDPadre As Integer = 0 _
                                    , Optional ByVal Presionado As Boolean = False _
                                    ) As OpcionesMenu
        Return New OpcionesMenu With {
            .ID = ID,
            .Nombre = Nombre,
            .Descripcion = Descripcion,
            .ToolTip = ToolTip,
            .Tipo = Tipo,
            .Icono = Icono,
            .TamaIco = TamaIco,
            .SoloIcono = SoloIcono,
            .Separador = Separador,
            .ShortCut = ShortCut,
            .Visible = Visible,
            .ClienteEspecial = ClienteEspecial,
            .RepetirEnSplit = RepetirEnSplit,
            .IDPadre = IDPadre,
            .Presionado = Presionado
        }
    End Function
    ''' <summary>
    ''' Builds a group header with Tipo fixed to tGroup and an empty ToolTip. Icon, separator,
    ''' shortcut and parent fields are not passed in, so any such values given on a group element in
    ''' the XML are dropped.
    ''' </summary>
    Public Function fnc_Grupo(ByVal ID As Integer _
                              , ByVal Nombre As String _
                              , ByVal Descripcion As String _
                              , ByVal Visible As Boolean _
                              , ByVal ClienteEspecial As String _
                              ) As OpcionesMenu


        Return New OpcionesMenu With {
            .ID = ID,
            .Nombre = Nombre,
            .Descripcion = Descripcion,
            .ToolTip = "",
            .Tipo = OpcionesMenu.TipoControl.tGroup,
            .Visible = Visible,
            .ClienteEspecial = ClienteEspecial
        }
    End Function
    ''' <summary>
    ''' Builds a group configuration entry of Tipo tConfiguracionGrupo that carries only ID, names
    ''' and tooltip. Visible and ClienteEspecial are not passed in, so the hiding that
    ''' prc_AgregaOpcion applies to customer-specific options does not reach these entries.
    ''' </summary>
    Public Function fnc_GrupoBotCFG(ByVal ID As Integer _
                              , ByVal Nombre As String _
                              , ByVal Descripcion As String _
                              , ByVal ToolTip As String _
                              ) As OpcionesMenu


        Return New OpcionesMenu With {
            .ID = ID,
            .Nombre = Nombre,
            .Descripcion = Descripcion,
            .ToolTip = ToolTip,
            .Tipo = OpcionesMenu.TipoControl.tConfiguracionGrupo
        }
    End Function

    ''' <summary>
    ''' Ordinary tab overload: five arguments select Tipo tTab. The six-argument overload below
    ''' differs only by its ContextualTabColor parameter, and VB overload resolution picks that one
    ''' whenever a color is passed.
    ''' </summary>
    Public Function fnc_Tab(ByVal ID As Integer _
                              , ByVal Nombre As String _
                              , ByVal Descripcion As String _
                              , ByVal Visible As Boolean _
                              , ByVal ClienteEspecial As String _
                              ) As OpcionesMenu

        Return New OpcionesMenu With {
            .ID = ID,
            .Nombre = Nombre,
            .Descripcion = Descripcion,
            .ToolTip = "",
            .Tipo = OpcionesMenu.TipoControl.tTab,
            .Visible = Visible,
            .ClienteEspecial = ClienteEspecial
        }
    End Function
    ''' <summary>
    ''' Contextual tab overload: sets Tipo to tTabContext and stores the color. prc_AgregaOpcion
    ''' calls it only when the tab element has a Color child, whatever Tipo the element itself
    ''' declares.
    ''' </summary>
    Public Function fnc_Tab(ByVal ID As Integer _
                              , ByVal Nombre As String _
                              , ByVal Descripcion As String _
                              , ByVal ColorTabContextual As ContextualTabColor _
                              , ByVal Visible As Boolean _
                              , ByVal ClienteEspecial As String _
                              ) As OpcionesMenu
        Return New OpcionesMenu With {
            .ID = ID,
            .Nombre = Nombre,
            .Descripcion = Descripcion,
            .ToolTip = "",
            .Tipo = OpcionesMenu.TipoControl.tTabContext,
            .Color = ColorTabContextual,
            .Visible = Visible,
            .ClienteEspecial = ClienteEspecial
        }
    End Function

    ''' <summary>
    ''' Extracts one submenu. It scans NombreOpcion elements in document order and compares the
    ''' value of each one's first attribute, whatever that attribute is called, with OpcionMenu. For
    ''' the first match it adds the element's Tab children and their Opcion children to a new
    ''' collection. If nothing matches, the collection comes back empty. A NombreOpcion element with
    ''' no attribute at all makes FirstAttribute Nothing, and the comparison then throws.
    ''' </summary>
    Public Function fnc_OpcionesInternas(ByVal XMLMenu As System.Xml.Linq.XDocument _
                            , ByVal OpcionMenu As String _
                            ) As Collection

        Dim Opcion As New OpcionesMenu
        Dim Opciones As New Collection
        Dim NombreModulo As String = ""

        For Each OpcionXML1 In XMLMenu.Descendants("NombreOpcion")
            If OpcionXML1.FirstAttribute.Value = OpcionMenu Then
                ' Tabs go in with EsTab True, so their collection key is the ID attribute rather
                ' than a Nombre element. Each tab's options are added right after it, which keeps
                ' the collection in tab-then-children order.
                For Each OpcionXML2 In OpcionXML1.Elements("Tab")
                    Opcion = Nothing
                    'Añadimos los datos de la opción
                    prc_AgregaOpcion(Opcion, OpcionXML2, Opciones, True)

                    For Each OpcionXML3 In OpcionXML2.Elements("Opcion")
                        Opcion = Nothing
                        NombreModulo = OpcionXML1.Elements("Opcion").@ID
                        'Añadimos los datos de la opción
                        prc_AgregaOpcion(Opcion, OpcionXML3, Opciones)

                    Next
                Next

                ' Only the first matching NombreOpcion is used; any later element with the same
                ' attribute value is ignored.
                Exit For
            End If
        Next


        Return Opciones
    End Function

    ''' <summary>
    ''' Appends the extra tabs for the RALLATRO customer from MenualnoMex.xml to the caller's
    ''' collection. fnc_OpcionesSuite calls it after the Gestion section, so V_OpcionesFactuSOL
    ''' already exists. Its IDs and names must not clash with those of Menu.xml, because
    ''' Dictionary.Add and Collection.Add both throw ArgumentException on a repeated key.
    ''' </summary>
    Public Sub prc_OpcionesSuiteRallatro(ByRef Opciones As Collection)
        Dim Opcion As New OpcionesMenu
        Dim XMLMenu As New System.Xml.Linq.XDocument
        Dim Cadena As String
        Dim strSolapa As String = ""
        Dim strGrupo As String = ""

        ' The file is read from the folder returned by Paths.AppPath(); ReadAllText throws if it
        ' is not there.
        Cadena = IO.File.ReadAllText(Paths.AppPath() & "\MenualnoMex.xml")
        ' Removing the default namespace declaration lets the unqualified names used below, such
        ' as "Tab" and "Opcion", match. With the namespace left in, LINQ to XML would place every
        ' element in that namespace and these lookups would find nothing.
        Cadena = Cadena.Replace("xmlns=""http://tempuri.org/Menu.xsd""", "")

        XMLMenu = System.Xml.Linq.XDocument.Parse(Cadena)

        If XMLMenu.Descendants("alnoMex") IsNot Nothing Then
            ' Only direct Tab children of alnoMex elements are walked, and below each tab only its
            ' direct Opcion children.
            For Each xmlSuite As System.Xml.Linq.XElement In XMLMenu.Descendants("alnoMex").Elements("Tab")
                Opcion = Nothing
                'Añadimos los datos de la opción
                prc_AgregaOpcion(Opcion, xmlSuite, Opciones, True)
                ' The tab description is captured before its options are read, so that options
                ' without a tooltip can be labelled with their tab.
                strSolapa = "Solapa " & Opcion.Descripcion
                For Each xmlOpcion As System.Xml.Linq.XElement In xmlSuite.Elements("Opcion")
                    Opcion = Nothing
                    'Añadimos los datos de la opción
                    prc_AgregaOpcion(Opcion, xmlOpcion, Opciones)

                    ' strGrupo keeps the last group seen and is not cleared when a new tab starts.
                    ' A button placed before the first group of a tab is therefore labelled with
                    ' the previous tab's group.
                    If Opcion.Tipo = OpcionesMenu.TipoControl.tGroup Then
                        strGrupo = "Grupo " & Opcion.Descripcion
                    End If

                    ' Only real command entries get a label. Groups, group configuration, tabs and
                    ' every pop-up container type are excluded. Entries with a ClienteEspecial are
                    ' skipped, but prc_AgregaOpcion has already added them to Opciones, so the
                    ' skip affects only the dictionary.
                    If Opcion.Tipo <> OpcionesMenu.TipoControl.tGroup _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tConfiguracionGrupo _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tTab _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tTabContext _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpBoton _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnGrupo _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnPopUp _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnSplit _
                       Then
                        If Opcion.ClienteEspecial IsNot Nothing AndAlso Opcion.ClienteEspecial <> "" Then
                            Continue For
                        End If
                        ' Example: an option with Descripcion "Clientes" and no tooltip, inside
                        ' tab "Ventas" and after group "Listados", is stored as "Clientes", a line
                        ' break and "Solapa Ventas < Grupo Listados". When the option has a
                        ' tooltip, the tooltip replaces that second line.
                        V_OpcionesFactuSOL.Add(Opcion.ID, Opcion.Descripcion & vbNewLine & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, strSolapa & " < " & strGrupo))

                    End If
                Next
            Next

            ' Contextual tabs and their options only feed the Opciones collection. None of them is
            ' registered in a dictionary, and strSolapa is not updated for them.
            For Each xmlSuite As System.Xml.Linq.XElement In XMLMenu.Descendants("alnoMex").Elements("TabContext")
                Opcion = Nothing
                'Añadimos los datos de la opción
                prc_AgregaOpcion(Opcion, xmlSuite, Opciones, True)
                For Each xmlOpcion As System.Xml.Linq.XElement In xmlSuite.Elements("Opcion")
                    Opcion = Nothing
                    'Añadimos los datos de la opción
                    prc_AgregaOpcion(Opcion, xmlOpcion, Opciones)
                Next
            Next

        End If
        XMLMenu = Nothing

    End Sub

    ''' <summary>
    ''' Walks every product section of the main menu in a fixed order: Suite, Gestion, Contabilidad,
    ''' Laboral, TPV, GestorSOL, EstimaSOL, TICTAC_FICHAJE. Each tab and option is added to one
    ''' shared collection, and plain command options are registered in the product dictionaries.
    ''' Tabs are keyed by their ID text and other entries by Nombre. Because all sections share one
    ''' collection, those keys must be unique across the whole file, not just within a section.
    ''' </summary>
    Public Function fnc_OpcionesSuite(ByVal XMLMenu As System.Xml.Linq.XDocument) As Collection
        Dim Opcion As New OpcionesMenu
        Dim Opciones As New Collection
        Dim strSolapa As String = ""
        Dim strGrupo As String = ""

        'Inicializamos los colectores
        V_OpcionesSuite = New Dictionary(Of Integer, String)
        ' Fresh dictionaries on each call mean a reload of the menu starts from empty registries,
        ' instead of failing on IDs that the previous load already added.
        V_OpcionesFactuSOL = New Dictionary(Of Integer, String)
        V_OpcionesGestorSOL = New Dictionary(Of Integer, String)
        V_OpcionesContaSOL = New Dictionary(Of Integer, String)
        V_OpcionesEstimaSOL = New Dictionary(Of Integer, String)
        V_OpcionesNominaSOL = New Dictionary(Of Integer, String)
        V_OpcionesTpvSOL = New Dictionary(Of Integer, String)
        V_OpcionesTICTAC_FICHAJE = New Dictionary(Of Integer, String)


        'SUITE
        If XMLMenu.Descendants("Suite") IsNot Nothing Then
            ' Suite options are shared by every product, so each qualifying option is written to
            ' all eight dictionaries below. An ID that repeats inside the Suite, or that appears
            ' again in a later product section, makes the second Add into the same dictionary
            ' throw.
            For Each xmlSuite As System.Xml.Linq.XElement In XMLMenu.Descendants("Suite").Elements("Tab")
                Opcion = Nothing
                'Añadimos los datos de la opción
                prc_AgregaOpcion(Opcion, xmlSuite, Opciones, True)
                strSolapa = "Solapa " & Opcion.Descripcion
                For Each xmlOpcion As System.Xml.Linq.XElement In xmlSuite.Elements("Opcion")
                    Opcion = Nothing
                    'Añadimos los datos de la opción
                    prc_AgregaOpcion(Opcion, xmlOpcion, Opciones)

                    If Opcion.Tipo = OpcionesMenu.TipoControl.tGroup Then
                        strGrupo = "Grupo " & Opcion.Descripcion
                    End If

                    If Opcion.Tipo <> OpcionesMenu.TipoControl.tGroup _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tConfiguracionGrupo _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tTab _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tTabContext _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpBoton _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnGrupo _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnPopUp _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnSplit _
                       Then
                        ' Customer-specific options stay out of the shared dictionaries. This
                        ' check appears only in the Suite and Gestion sections (and in
                        ' prc_OpcionesSuiteRallatro); the later sections register such options
                        ' too.
                        If Opcion.ClienteEspecial IsNot Nothing AndAlso Opcion.ClienteEspecial <> "" Then
                            Continue For
                        End If
                        V_OpcionesSuite.Add(Opcion.ID, Opcion.Descripcion & vbNewLine & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, strSolapa & " < " & strGrupo))
                        V_OpcionesFactuSOL.Add(Opcion.ID, Opcion.Descripcion & vbNewLine & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, strSolapa & " < " & strGrupo))
                        V_OpcionesGestorSOL.Add(Opcion.ID, Opcion.Descripcion & vbNewLine & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, strSolapa & " < " & strGrupo))
                        V_OpcionesContaSOL.Add(Opcion.ID, Opcion.Descripcion & vbNewLine & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, strSolapa & " < " & strGrupo))
                        V_OpcionesEstimaSOL.Add(Opcion.ID, Opcion.Descripcion & vbNewLine & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, strSolapa & " < " & strGrupo))
                        V_OpcionesNominaSOL.Add(Opcion.ID, Opcion.Descripcion & vbNewLine & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, strSolapa & " < " & strGrupo))
                        V_OpcionesTpvSOL.Add(Opcion.ID, Opcion.Descripcion & vbNewLine & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, strSolapa & " < " & strGrupo))
                        V_OpcionesTICTAC_FICHAJE.Add(Opcion.ID, Opcion.Descripcion & vbNewLine & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, strSolapa & " < " & strGrupo))


                    End If
                Next
            Next

            For Each xmlSuite As System.Xml.Linq.XElement In XMLMenu.Descendants("Suite").Elements("TabContext")
                Opcion = Nothing
                'Añadimos los datos de la opción
                prc_AgregaOpcion(Opcion, xmlSuite, Opciones, True)
                For Each xmlOpcion As System.Xml.Linq.XElement In xmlSuite.Elements("Opcion")
                    Opcion = Nothing
                    'Añadimos los datos de la opción
                    prc_AgregaOpcion(Opcion, xmlOpcion, Opciones)
                Next
            Next

        End If

        'GESTIÓN
        If XMLMenu.Descendants("Gestion") IsNot Nothing Then
            ' Gestion options are registered only under V_OpcionesFactuSOL, alongside the Suite
            ' entries already there.
            For Each xmlGestion As System.Xml.Linq.XElement In XMLMenu.Descendants("Gestion").Elements("Tab")
                Opcion = Nothing
                'Añadimos los datos de la opción
                prc_AgregaOpcion(Opcion, xmlGestion, Opciones, True)
                strSolapa = "Solapa " & Opcion.Descripcion
                For Each xmlOpcion As System.Xml.Linq.XElement In xmlGestion.Elements("Opcion")
                    Opcion = Nothing
                    'Añadimos los datos de la opción
                    prc_AgregaOpcion(Opcion, xmlOpcion, Opciones)

                    If Opcion.Tipo = OpcionesMenu.TipoControl.tGroup Then
                        strGrupo = "Grupo " & Opcion.Descripcion
                    End If

                    If Opcion.Tipo <> OpcionesMenu.TipoControl.tGroup _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tConfiguracionGrupo _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tTab _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tTabContext _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpBoton _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnGrupo _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnPopUp _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnSplit _
                       Then
                        If Opcion.ClienteEspecial IsNot Nothing AndAlso Opcion.ClienteEspecial <> "" Then
                            Continue For
                        End If
                        V_OpcionesFactuSOL.Add(Opcion.ID, Opcion.Descripcion & vbNewLine & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, strSolapa & " < " & strGrupo))

                    End If
                Next
            Next

            For Each xmlGestion As System.Xml.Linq.XElement In XMLMenu.Descendants("Gestion").Elements("TabContext")
                Opcion = Nothing
                'Añadimos los datos de la opción
                prc_AgregaOpcion(Opcion, xmlGestion, Opciones, True)
                For Each xmlOpcion As System.Xml.Linq.XElement In xmlGestion.Elements("Opcion")
                    Opcion = Nothing
                    'Añadimos los datos de la opción
                    prc_AgregaOpcion(Opcion, xmlOpcion, Opciones)
                Next
            Next

            ' The customer-specific tabs are appended right after the Gestion tabs, so in the
            ' collection they come after Gestion and before Contabilidad.
            If V_ClienteEspecial = "RALLATRO" Then
                prc_OpcionesSuiteRallatro(Opciones)
            End If

        End If

        'CONTABILIDAD
        If XMLMenu.Descendants("Contabilidad") IsNot Nothing Then
            ' From here on each section feeds only its own dictionary. Contabilidad goes to
            ' V_OpcionesContaSOL, Laboral to V_OpcionesNominaSOL and TPV to V_OpcionesTpvSOL.
            ' GestorSOL, EstimaSOL and TICTAC_FICHAJE go to the dictionaries carrying their names.
            For Each xmlContabilidad As System.Xml.Linq.XElement In XMLMenu.Descendants("Contabilidad").Elements("Tab")
                Opcion = Nothing
                'Añadimos los datos de la opción
                prc_AgregaOpcion(Opcion, xmlContabilidad, Opciones, True)
                ' Until this section's first group appears, strGrupo still holds the last group
                ' name from the previous section.
                strSolapa = "Solapa " & Opcion.Descripcion
                For Each xmlOpcion As System.Xml.Linq.XElement In xmlContabilidad.Elements("Opcion")
                    Opcion = Nothing
                    'Añadimos los datos de la opción
                    prc_AgregaOpcion(Opcion, xmlOpcion, Opciones)

                    If Opcion.Tipo = OpcionesMenu.TipoControl.tGroup Then
                        strGrupo = "Grupo " & Opcion.Descripcion
                    End If

                    If Opcion.Tipo <> OpcionesMenu.TipoControl.tGroup _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tConfiguracionGrupo _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tTab _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tTabContext _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpBoton _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnGrupo _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnPopUp _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnSplit _
                       Then
                        ' No ClienteEspecial check here, so an option tagged for another customer
                        ' is listed with its description, even though prc_AgregaOpcion has set its
                        ' Visible to False.
                        V_OpcionesContaSOL.Add(Opcion.ID, Opcion.Descripcion & vbNewLine & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, strSolapa & " < " & strGrupo))

                    End If
                Next
            Next

            For Each xmlContabilidad As System.Xml.Linq.XElement In XMLMenu.Descendants("Contabilidad").Elements("TabContext")
                Opcion = Nothing
                'Añadimos los datos de la opción
                prc_AgregaOpcion(Opcion, xmlContabilidad, Opciones, True)
                For Each xmlOpcion As System.Xml.Linq.XElement In xmlContabilidad.Elements("Opcion")
                    Opcion = Nothing
                    'Añadimos los datos de la opción
                    prc_AgregaOpcion(Opcion, xmlOpcion, Opciones)

                Next
            Next

        End If


        'LABORAL
        If XMLMenu.Descendants("Laboral") IsNot Nothing Then
            ' Same walk as Contabilidad; only the target dictionary differs.
            For Each xmlLaboral As System.Xml.Linq.XElement In XMLMenu.Descendants("Laboral").Elements("Tab")
                Opcion = Nothing
                'Añadimos los datos de la opción
                prc_AgregaOpcion(Opcion, xmlLaboral, Opciones, True)
                strSolapa = "Solapa " & Opcion.Descripcion
                For Each xmlOpcion As System.Xml.Linq.XElement In xmlLaboral.Elements("Opcion")
                    Opcion = Nothing
                    'Añadimos los datos de la opción
                    prc_AgregaOpcion(Opcion, xmlOpcion, Opciones)

                    If Opcion.Tipo = OpcionesMenu.TipoControl.tGroup Then
                        strGrupo = "Grupo " & Opcion.Descripcion
                    End If

                    If Opcion.Tipo <> OpcionesMenu.TipoControl.tGroup _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tConfiguracionGrupo _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tTab _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tTabContext _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpBoton _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnGrupo _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnPopUp _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnSplit _
                       Then
                        V_OpcionesNominaSOL.Add(Opcion.ID, Opcion.Descripcion & vbNewLine & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, strSolapa & " < " & strGrupo))

                    End If
                Next
            Next

            ' Context tabs of this section are collected in Opciones but registered nowhere, as in
            ' every other section.
            For Each xmlLaboral As System.Xml.Linq.XElement In XMLMenu.Descendants("Laboral").Elements("TabContext")
                Opcion = Nothing
                'Añadimos los datos de la opción
                prc_AgregaOpcion(Opcion, xmlLaboral, Opciones, True)
                For Each xmlOpcion As System.Xml.Linq.XElement In xmlLaboral.Elements("Opcion")
                    Opcion = Nothing
                    'Añadimos los datos de la opción
                    prc_AgregaOpcion(Opcion, xmlOpcion, Opciones)

                Next
            Next

        End If

        'TPV
        If XMLMenu.Descendants("TPV") IsNot Nothing Then
            ' Same walk again, feeding V_OpcionesTpvSOL.
            For Each xmlTPV As System.Xml.Linq.XElement In XMLMenu.Descendants("TPV").Elements("Tab")
                Opcion = Nothing
                'Añadimos los datos de la opción
                prc_AgregaOpcion(Opcion, xmlTPV, Opciones, True)
                strSolapa = "Solapa " & Opcion.Descripcion
                For Each xmlOpcion As System.Xml.Linq.XElement In xmlTPV.Elements("Opcion")
                    Opcion = Nothing
                    'Añadimos los datos de la opción
                    prc_AgregaOpcion(Opcion, xmlOpcion, Opciones)

                    If Opcion.Tipo = OpcionesMenu.TipoControl.tGroup Then
                        strGrupo = "Grupo " & Opcion.Descripcion
                    End If

                    If Opcion.Tipo <> OpcionesMenu.TipoControl.tGroup _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tConfiguracionGrupo _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tTab _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tTabContext _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpBoton _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnGrupo _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnPopUp _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnSplit _
                       Then
                        V_OpcionesTpvSOL.Add(Opcion.ID, Opcion.Descripcion & vbNewLine & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, strSolapa & " < " & strGrupo))

                    End If
                Next
            Next

            For Each xmlTPV As System.Xml.Linq.XElement In XMLMenu.Descendants("TPV").Elements("TabContext")
                Opcion = Nothing
                'Añadimos los datos de la opción
                prc_AgregaOpcion(Opcion, xmlTPV, Opciones, True)
                For Each xmlOpcion As System.Xml.Linq.XElement In xmlTPV.Elements("Opcion")
                    Opcion = Nothing
                    'Añadimos los datos de la opción
                    prc_AgregaOpcion(Opcion, xmlOpcion, Opciones)

                Next
            Next

        End If

        'GestorSOL
        If XMLMenu.Descendants("GestorSOL") IsNot Nothing Then
            ' Same walk again, feeding V_OpcionesGestorSOL.
            For Each xmlGestorSOL As System.Xml.Linq.XElement In XMLMenu.Descendants("GestorSOL").Elements("Tab")
                Opcion = Nothing
                'Añadimos los datos de la opción
                prc_AgregaOpcion(Opcion, xmlGestorSOL, Opciones, True)
                strSolapa = "Solapa " & Opcion.Descripcion
                For Each xmlOpcion As System.Xml.Linq.XElement In xmlGestorSOL.Elements("Opcion")
                    Opcion = Nothing
                    'Añadimos los datos de la opción
                    prc_AgregaOpcion(Opcion, xmlOpcion, Opciones)

                    If Opcion.Tipo = OpcionesMenu.TipoControl.tGroup Then
                        strGrupo = "Grupo " & Opcion.Descripcion
                    End If

                    If Opcion.Tipo <> OpcionesMenu.TipoControl.tGroup _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tConfiguracionGrupo _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tTab _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tTabContext _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpBoton _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnGrupo _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnPopUp _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnSplit _
                       Then
                        V_OpcionesGestorSOL.Add(Opcion.ID, Opcion.Descripcion & vbNewLine & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, strSolapa & " < " & strGrupo))

                    End If
                Next
            Next

            For Each xmlGestorSOL As System.Xml.Linq.XElement In XMLMenu.Descendants("GestorSOL").Elements("TabContext")
                Opcion = Nothing
                'Añadimos los datos de la opción
                prc_AgregaOpcion(Opcion, xmlGestorSOL, Opciones, True)
                For Each xmlOpcion As System.Xml.Linq.XElement In xmlGestorSOL.Elements("Opcion")
                    Opcion = Nothing
                    'Añadimos los datos de la opción
                    prc_AgregaOpcion(Opcion, xmlOpcion, Opciones)

                Next
            Next

        End If

        'EstimaSOL
        If XMLMenu.Descendants("EstimaSOL") IsNot Nothing Then
            ' Same walk again, feeding V_OpcionesEstimaSOL.
            For Each xmlEstimaSOL As System.Xml.Linq.XElement In XMLMenu.Descendants("EstimaSOL").Elements("Tab")
                Opcion = Nothing
                'Añadimos los datos de la opción
                prc_AgregaOpcion(Opcion, xmlEstimaSOL, Opciones, True)
                strSolapa = "Solapa " & Opcion.Descripcion
                For Each xmlOpcion As System.Xml.Linq.XElement In xmlEstimaSOL.Elements("Opcion")
                    Opcion = Nothing
                    'Añadimos los datos de la opción
                    prc_AgregaOpcion(Opcion, xmlOpcion, Opciones)

                    If Opcion.Tipo = OpcionesMenu.TipoControl.tGroup Then
                        strGrupo = "Grupo " & Opcion.Descripcion
                    End If

                    If Opcion.Tipo <> OpcionesMenu.TipoControl.tGroup _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tConfiguracionGrupo _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tTab _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tTabContext _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpBoton _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnGrupo _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnPopUp _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnSplit _
                       Then
                        V_OpcionesEstimaSOL.Add(Opcion.ID, Opcion.Descripcion & vbNewLine & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, strSolapa & " < " & strGrupo))

                    End If
                Next
            Next

            For Each xmlEstimaSOL As System.Xml.Linq.XElement In XMLMenu.Descendants("EstimaSOL").Elements("TabContext")
                Opcion = Nothing
                'Añadimos los datos de la opción
                prc_AgregaOpcion(Opcion, xmlEstimaSOL, Opciones, True)
                For Each xmlOpcion As System.Xml.Linq.XElement In xmlEstimaSOL.Elements("Opcion")
                    Opcion = Nothing
                    'Añadimos los datos de la opción
                    prc_AgregaOpcion(Opcion, xmlOpcion, Opciones)

                Next
            Next

        End If

        'TICTAC_FICHAJE
        If XMLMenu.Descendants("TICTAC_FICHAJE") IsNot Nothing Then
            ' Last section walked; its tabs end up at the end of the returned collection, after
            ' any context tabs of EstimaSOL.
            For Each xmlTICTAC_FICHAJE As System.Xml.Linq.XElement In XMLMenu.Descendants("TICTAC_FICHAJE").Elements("Tab")
                Opcion = Nothing
                'Añadimos los datos de la opción
                prc_AgregaOpcion(Opcion, xmlTICTAC_FICHAJE, Opciones, True)
                strSolapa = "Solapa " & Opcion.Descripcion
                For Each xmlOpcion As System.Xml.Linq.XElement In xmlTICTAC_FICHAJE.Elements("Opcion")
                    Opcion = Nothing
                    'Añadimos los datos de la opción
                    prc_AgregaOpcion(Opcion, xmlOpcion, Opciones)

                    If Opcion.Tipo = OpcionesMenu.TipoControl.tGroup Then
                        strGrupo = "Grupo " & Opcion.Descripcion
                    End If

                    If Opcion.Tipo <> OpcionesMenu.TipoControl.tGroup _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tConfiguracionGrupo _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tTab _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tTabContext _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpBoton _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnGrupo _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnPopUp _
                       And Opcion.Tipo <> OpcionesMenu.TipoControl.tPopUpEnSplit _
                       Then
                        V_OpcionesTICTAC_FICHAJE.Add(Opcion.ID, Opcion.Descripcion & vbNewLine & IIf(Opcion.ToolTip <> "", Opcion.ToolTip, strSolapa & " < " & strGrupo))

                    End If
                Next
            Next

            For Each xmlTICTAC_FICHAJE As System.Xml.Linq.XElement In XMLMenu.Descendants("TICTAC_FICHAJE").Elements("TabContext")
                Opcion = Nothing
                'Añadimos los datos de la opción
                prc_AgregaOpcion(Opcion, xmlTICTAC_FICHAJE, Opciones, True)
                For Each xmlOpcion As System.Xml.Linq.XElement In xmlTICTAC_FICHAJE.Elements("Opcion")
                    Opcion = Nothing
                    'Añadimos los datos de la opción
                    prc_AgregaOpcion(Opcion, xmlOpcion, Opciones)

                Next
            Next

        End If

        ' The returned collection holds the tabs and options of every section in document order
        ' within each section, with sections in the order walked above.
        Return Opciones
    End Function

    ''' <summary>
    ''' Entry point. An empty OpcionMenu selects the main ribbon from Menu.xml and rebuilds the
    ''' product dictionaries through fnc_OpcionesSuite. Any other value loads MenuFicheros.xml and
    ''' returns only the submenu whose NombreOpcion attribute equals it, leaving the dictionaries
    ''' untouched.
    ''' </summary>
    Public Function fnc_OpcionesMenu(ByVal Programa As String _
                            , ByVal OpcionMenu As String _
                            ) As Collection
        Dim XMLMenu As New System.Xml.Linq.XDocument
        Dim Cadena As String

        'Obtenemos la estructura del XML
        If OpcionMenu = "" Then 'MENU PRINCIPAL
            Dim fich As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            Dim iTrozo As Integer = fich.IndexOf("\Pruebas_Form")
            Cadena = IO.File.ReadAllText(Paths.AppPath() & "\Menu.xml")
            ' Same namespace removal as in prc_OpcionesSuiteRallatro, needed because both parsers
            ' look elements up by unqualified names.
            Cadena = Cadena.Replace("xmlns=""http://tempuri.org/Menu.xsd""", "")
        Else 'MENU FICHEROS
            Cadena = IO.File.ReadAllText(Paths.AppPath() & "\MenuFicheros.xml")
            Cadena = Cadena.Replace("xmlns=""http://tempuri.org/Menu.xsd""", "")
        End If

        ' Parse throws an XmlException on malformed content, before any collection or dictionary
        ' is touched.
        XMLMenu = System.Xml.Linq.XDocument.Parse(Cadena)

        If OpcionMenu <> "" Then
            Return fnc_OpcionesInternas(XMLMenu, OpcionMenu)
        Else
            Return fnc_OpcionesSuite(XMLMenu)
        End If

    End Function

    ''' <summary>
    ''' Parses one XML element into Opcion and adds the matching OpcionesMenu to Opciones. Each
    ''' field comes from a child element of the same name. The VB Value extension on Elements(...)
    ''' returns Nothing when that child is absent, which selects the default on that line. Present
    ''' text is converted to the field's type by implicit VB conversion, so text that does not
    ''' convert, including an empty element for a numeric or Boolean field, throws
    ''' InvalidCastException.
    ''' </summary>
    Private Sub prc_AgregaOpcion(ByRef Opcion As OpcionesMenu _
                                 , ByVal Elemento As System.Xml.Linq.XElement _
                                 , ByRef Opciones As Collection _
                                 , Optional ByVal EsTab As Boolean = False _
                                 )

        Opcion.ID = Elemento.@ID
        If Opcion.ID = 30015 Then Opcion.ID = Opcion.ID
        ' Tabs always take their Nombre from the ID attribute, and so do options without a Nombre
        ' child. That text becomes the collection key; for example, a tab with ID 30 is stored
        ' under the key "30".
        If Elemento.Elements("Nombre").Value Is Nothing Or EsTab Then Opcion.Nombre = Elemento.@ID Else Opcion.Nombre = Elemento.Elements("Nombre").Value
        If Elemento.Elements("Descripción").Value Is Nothing Then Opcion.Descripcion = "" Else Opcion.Descripcion = Elemento.Elements("Descripción").Value
        If Elemento.Elements("ToolTip").Value Is Nothing Then Opcion.ToolTip = "" Else Opcion.ToolTip = Elemento.Elements("ToolTip").Value
        ' A missing Tipo becomes the enum's zero value, which the Select Case below handles like
        ' any other Tipo.
        If Elemento.Elements("Tipo").Value Is Nothing Then Opcion.Tipo = 0 Else Opcion.Tipo = Elemento.Elements("Tipo").Value
        ' A missing Color defaults to Green, but the tab branch below tests the Color element
        ' itself, so this default never selects the contextual overload.
        If Elemento.Elements("Color").Value Is Nothing Then Opcion.Color = ContextualTabColor.Green Else Opcion.Color = Elemento.Elements("Color").Value
        If Elemento.Elements("Icono").Value Is Nothing Then Opcion.Icono = "" Else Opcion.Icono = Elemento.Elements("Icono").Value
        If Elemento.Elements("TamaIco").Value Is Nothing Then Opcion.TamaIco = 0 Else Opcion.TamaIco = Elemento.Elements("TamaIco").Value
        If Elemento.Elements("SoloIcono").Value Is Nothing Then Opcion.SoloIcono = False Else Opcion.SoloIcono = Elemento.Elements("SoloIcono").Value
        If Elemento.Elements("Separador").Value Is Nothing Then Opcion.Separador = False Else Opcion.Separador = Elemento.Elements("Separador").Value
        If Elemento.Elements("ShortCut").Value Is Nothing Then Opcion.ShortCut = "" Else Opcion.ShortCut = Elemento.Elements("ShortCut").Value
        ' Visible text must convert to Boolean, for example "True" or "False"; the customer filter
        ' below can still force it to False.
        If Elemento.Elements("Visible").Value Is Nothing Then Opcion.Visible = True Else Opcion.Visible = Elemento.Elements("Visible").Value
        ' The repeat-in-split flag is taken from its own element, independently of Visible.
        If Elemento.Elements("RepetirEnSplit").Value Is Nothing Then Opcion.RepetirEnSplit = True Else Opcion.RepetirEnSplit = CBool(Elemento.Elements("RepetirEnSplit").Value)
        If Elemento.Elements("IDPadre").Value Is Nothing Then Opcion.IDPadre = 0 Else Opcion.IDPadre = Elemento.Elements("IDPadre").Value
        If Elemento.Elements("Presionado").Value Is Nothing Then Opcion.Presionado = False Else Opcion.Presionado = Elemento.Elements("Presionado").Value
        If Elemento.Elements("ClienteEspecial").Value Is Nothing Then Opcion.ClienteEspecial = "" Else Opcion.ClienteEspecial = Elemento.Elements("ClienteEspecial").Value
        ' Customer filter: an option tagged for a customer other than V_ClienteEspecial is hidden,
        ' not removed. For example, ClienteEspecial "RALLATRO" with V_ClienteEspecial empty gives
        ' Visible False. Untagged options keep their XML Visible value.
        If (Opcion.ClienteEspecial <> "" AndAlso Opcion.ClienteEspecial <> V_ClienteEspecial) Then Opcion.Visible = False

        ' Tab elements bypass Tipo: the presence of a Color child alone decides between the
        ' ordinary and the contextual tab builder. A TabContext element without Color therefore
        ' becomes an ordinary tab.
        If EsTab Then
            If Elemento.Elements("Color").Value Is Nothing Then
                Opciones.Add(fnc_Tab(Opcion.ID, Opcion.Nombre, Opcion.Descripcion, Opcion.Visible, Opcion.ClienteEspecial), Opcion.Nombre)
            Else
                Opciones.Add(fnc_Tab(Opcion.ID, Opcion.Nombre, Opcion.Descripcion, Opcion.Color, Opcion.Visible, Opcion.ClienteEspecial), Opcion.Nombre)
            End If


        Else

            ' All other elements are dispatched by Tipo, and each builder copies only the fields
            ' it takes. A group, for example, drops Icono and ShortCut, and only toggle buttons
            ' keep Presionado.
            Select Case Opcion.Tipo

                Case OpcionesMenu.TipoControl.tTab
                    Opciones.Add(fnc_Tab(Opcion.ID, Opcion.Nombre, Opcion.Descripcion, Opcion.Visible, Opcion.ClienteEspecial), Opcion.Nombre)
                Case OpcionesMenu.TipoControl.tGroup
                    Opciones.Add(fnc_Grupo(Opcion.ID, Opcion.Nombre, Opcion.Descripcion, Opcion.Visible, Opcion.ClienteEspecial), Opcion.Nombre)
                Case OpcionesMenu.TipoControl.tConfiguracionGrupo
                    Opciones.Add(fnc_GrupoBotCFG(Opcion.ID, Opcion.Nombre, Opcion.Descripcion, Opcion.ToolTip), Opcion.Nombre)
                Case OpcionesMenu.TipoControl.tToggleButton, OpcionesMenu.TipoControl.tToggleButtonEnPopUp
                    Opciones.Add(fnc_ToggleBoton(Opcion.ID, Opcion.Nombre, Opcion.Descripcion, Opcion.ToolTip _
                                              , Opcion.Tipo _
                                              , Opcion.Icono, Opcion.TamaIco _
                                              , Opcion.Separador _
                                              , Opcion.ShortCut _
                                              , Opcion.Visible _
                                              , Opcion.ClienteEspecial _
                                              , Opcion.SoloIcono _
                                              , Opcion.RepetirEnSplit _
                                              , Opcion.IDPadre _
                                               , Opcion.Presionado _
                                              ), Opcion.Nombre)

                Case Else

                    If Opciones.Contains(Opcion.Nombre) Then

                    End If
                    ' Collection.Add throws ArgumentException if the Nombre key is already in
                    ' Opciones, which aborts the whole load for the caller.
                    Opciones.Add(fnc_Boton(Opcion.ID, Opcion.Nombre, Opcion.Descripcion, Opcion.ToolTip _
                                           , Opcion.Tipo _
                                           , Opcion.Icono, Opcion.TamaIco _
                                           , Opcion.Separador _
                                           , Opcion.ShortCut _
                                           , Opcion.Visible _
                                           , Opcion.ClienteEspecial _
                                           , Opcion.SoloIcono _
                                           , Opcion.RepetirEnSplit _
                                           , Opcion.IDPadre _
                                           ), Opcion.Nombre)
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Turns a collection from fnc_OpcionesMenu into a list in the same order, copying each ToolTip
    ''' into ToolTipOriginal and then blanking ToolTip. Every item must be an OpcionesMenu, because
    ''' the assignment to Opc converts each Object and anything else throws InvalidCastException.
    ''' </summary>
    Public Function fnc_OpcionesMenuALista(ByVal F_ID As Collection) As List(Of OpcionesMenu)
        Dim ListaOpciones As New List(Of OpcionesMenu)
        Dim Opc As OpcionesMenu

        For Each Item As Object In F_ID
            Opc = Item
            ' The copy has to come before ToolTip is blanked, otherwise the tooltip text would be
            ' lost.
            Opc.ToolTipOriginal = Opc.ToolTip
            Opc.ToolTip = ""
            ListaOpciones.Add(Opc)
        Next

        Return ListaOpciones
    End Function

End Module
