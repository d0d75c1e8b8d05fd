Imports C1.Win.C1Ribbon

Partial Public Class cl_Ribbon
    Implements IDisposable


    Private m_OpcionRibbon As String
    Public WithEvents cmbBUS As alnoMex.cmbCOM
#Region "                      Gestion de Tabs Visibles"
    ''' <summary>
    ''' Shows the tabs of one group and hides the rest, then rebinds keyboard shortcuts and the
    ''' search combo to that group. The order matters: shortcuts are first cleared from every option
    ''' so that two groups never hold the same keys at once, and only then given back to options in
    ''' the group's ID range. Example: for TPV, tabs 20000–29999 become visible, the first one met
    ''' is selected, and only options with IDs 20000–29999 or of type tTabContext get their keys
    ''' back.
    ''' </summary>
    Public Sub prc_TabsVisibles(TabsVisibles As TabsVisibles)
        ' Takes general tabs (empty ClienteEspecial), tabs of the current special customer and
        ' every contextual tab; tabs of other special customers are never matched, so their
        ' visibility is not changed here.
        Dim TabSuite = From ID As OpcionesMenu In ListaID Where (ID.Tipo = OpcionesMenu.TipoControl.tTab And ID.ClienteEspecial = "") Or (ID.Tipo = OpcionesMenu.TipoControl.tTab And ID.ClienteEspecial = V_ClienteEspecial) Or ID.Tipo = OpcionesMenu.TipoControl.tTabContext Select ID
        ' Guarantees that only the first group tab met in the loop is selected.
        Dim Sel As Boolean = True
        ' Both bounds stay 0 for Suite, for any value without a case, and when no tab has an ID of
        ' 10000 or more, so the shortcut query below then matches only ID 0 and tTabContext
        ' options unless m_OpcionRibbon is set.
        Dim MenorID As Integer = 0
        Dim MayorID As Integer = 0
        ' Only the three button types carry ShortcutKeys; any other object behind an option is
        ' skipped by the Select Case.
        Dim QuitarShortCut = From Opc As OpcionesMenu In ListaID Where Opc.ShortCut <> ""
        For Each Opcion In QuitarShortCut
            Select Case True
                Case TypeOf Opcion.Objeto Is RibbonButton
                    CType(Opcion.Objeto, RibbonButton).ShortcutKeys = Keys.None
                Case TypeOf Opcion.Objeto Is RibbonToggleButton
                    CType(CType(Opcion.Objeto, RibbonToggleButton), RibbonButton).ShortcutKeys = Keys.None
                Case TypeOf Opcion.Objeto Is RibbonSplitButton
                    CType(Opcion.Objeto, RibbonSplitButton).ShortcutKeys = Keys.None
            End Select
        Next

        ' The requested group is stored before any tab changes.
        V_GrupoActual = TabsVisibles
        For Each Opcion In TabSuite
            ' IDs below 10000 are common tabs, always shown; each group owns a block of 10000 IDs,
            ' and tabs 70000–79999 belong to no case, so every branch hides them.
            If Opcion.ID >= 10000 Then
                Select Case TabsVisibles
                    Case TabsVisibles.Gestion
                        ' Tipo must be tTab, so a contextual tab inside the group's range still
                        ' falls to the Else branch and is hidden.
                        If Opcion.ID >= 10000 And Opcion.ID <= 19999 And Opcion.Tipo = OpcionesMenu.TipoControl.tTab Then
                            Opcion.Objeto.visible = True
                            If Sel = True Then Opcion.Objeto.selected = True : Sel = False
                        Else
                            Opcion.Objeto.visible = False
                        End If
                        MenorID = 10000
                        MayorID = 19999
                    Case TabsVisibles.TPV
                        If Opcion.ID >= 20000 And Opcion.ID <= 29999 And Opcion.Tipo = OpcionesMenu.TipoControl.tTab Then
                            Opcion.Objeto.visible = True
                            If Sel = True Then Opcion.Objeto.selected = True : Sel = False
                        Else
                            Opcion.Objeto.visible = False
                        End If
                        MenorID = 20000
                        MayorID = 29999
                    Case TabsVisibles.Contabilidad
                        If Opcion.ID >= 30000 And Opcion.ID <= 39999 And Opcion.Tipo = OpcionesMenu.TipoControl.tTab Then
                            Opcion.Objeto.visible = True
                            If Sel = True Then Opcion.Objeto.selected = True : Sel = False
                        Else
                            Opcion.Objeto.visible = False
                        End If
                        MenorID = 30000
                        MayorID = 39999
                    Case TabsVisibles.Laboral
                        If Opcion.ID >= 40000 And Opcion.ID <= 49999 And Opcion.Tipo = OpcionesMenu.TipoControl.tTab Then
                            Opcion.Objeto.visible = True
                            If Sel = True Then Opcion.Objeto.selected = True : Sel = False
                        Else
                            Opcion.Objeto.visible = False
                        End If
                        MenorID = 40000
                        MayorID = 49999
                    Case TabsVisibles.GestorSOL
                        If Opcion.ID >= 50000 And Opcion.ID <= 59999 And Opcion.Tipo = OpcionesMenu.TipoControl.tTab Then
                            Opcion.Objeto.visible = True
                            If Sel = True Then Opcion.Objeto.selected = True : Sel = False
                        Else
                            Opcion.Objeto.visible = False
                        End If
                        MenorID = 50000
                        MayorID = 59999
                    Case TabsVisibles.EstimaSOL
                        If Opcion.ID >= 60000 And Opcion.ID <= 69999 And Opcion.Tipo = OpcionesMenu.TipoControl.tTab Then
                            Opcion.Objeto.visible = True
                            If Sel = True Then Opcion.Objeto.selected = True : Sel = False
                        Else
                            Opcion.Objeto.visible = False
                        End If
                        MenorID = 60000
                        MayorID = 69999
                    Case TabsVisibles.TictacFichaje
                        If Opcion.ID >= 80000 And Opcion.ID <= 89999 And Opcion.Tipo = OpcionesMenu.TipoControl.tTab Then
                            Opcion.Objeto.visible = True
                            If Sel = True Then Opcion.Objeto.selected = True : Sel = False
                        Else
                            Opcion.Objeto.visible = False
                        End If
                        MenorID = 80000
                        MayorID = 89999

                    ' Hides every tab numbered 10000 or above, leaving only the common tabs below
                    ' that.
                    Case Else
                        'SUITE quitando todos menos los 7 primeros
                        If Opcion.ID >= 10000 Then
                            Opcion.Objeto.visible = False
                        End If
                End Select
            Else
                Opcion.Objeto.visible = True
            End If
        Next
        ' A non-empty m_OpcionRibbon widens the range to every ID up to 99999, so all groups'
        ' shortcuts are restored.
        If m_OpcionRibbon <> "" Then MenorID = 0 : MayorID = 99999
        ' And and Or here are not short-circuit; the ID range test applies only to non-contextual
        ' options, while any option of type tTabContext is always included.
        Dim SC = From Opc As OpcionesMenu In ListaID Where Opc.ShortCut <> "" _
                                                And ((Opc.ID >= MenorID And Opc.ID <= MayorID) _
                                                                Or Opc.Tipo = OpcionesMenu.TipoControl.tTabContext)

        For Each Opcion In SC
            Select Case True
                Case TypeOf Opcion.Objeto Is RibbonButton
                    ' fnc_ShortCutKeys turns the stored ShortCut text into the Keys value assigned
                    ' to the button.
                    CType(Opcion.Objeto, RibbonButton).ShortcutKeys = fnc_ShortCutKeys(Opcion.ShortCut)
                Case TypeOf Opcion.Objeto Is RibbonToggleButton
                    CType(CType(Opcion.Objeto, RibbonToggleButton), RibbonButton).ShortcutKeys = fnc_ShortCutKeys(Opcion.ShortCut)
                Case TypeOf Opcion.Objeto Is RibbonSplitButton
                    CType(Opcion.Objeto, RibbonSplitButton).ShortcutKeys = fnc_ShortCutKeys(Opcion.ShortCut)
            End Select
        Next

        ' When cmbBUS is Nothing the combo step is skipped. In Case Else the suite list is used
        ' only if non-empty; otherwise the combo keeps whatever list it had.
        If cmbBUS IsNot Nothing Then
            Select Case TabsVisibles
                Case Is = TabsVisibles.Gestion
                    cmbBUS.Valores = V_OpcionesFactuSOL
                Case Is = TabsVisibles.GestorSOL
                    cmbBUS.Valores = V_OpcionesGestorSOL
                Case Is = TabsVisibles.Contabilidad
                    cmbBUS.Valores = V_OpcionesContaSOL
                Case Is = TabsVisibles.EstimaSOL
                    cmbBUS.Valores = V_OpcionesEstimaSOL
                Case Is = TabsVisibles.Laboral
                    cmbBUS.Valores = V_OpcionesNominaSOL
                Case Is = TabsVisibles.TPV
                    cmbBUS.Valores = V_OpcionesTpvSOL
                Case Is = TabsVisibles.TictacFichaje
                    cmbBUS.Valores = V_OpcionesTICTAC_FICHAJE
                Case Else
                    If V_OpcionesSuite.Count > 0 Then cmbBUS.Valores = V_OpcionesSuite
            End Select
        End If

        ' A TabsVisibles value outside these eight skips the special-customer items.
        If TabsVisibles = TabsVisibles.Suite Or TabsVisibles = TabsVisibles.Gestion Or
            TabsVisibles = TabsVisibles.Contabilidad Or TabsVisibles = TabsVisibles.Laboral Or
            TabsVisibles = TabsVisibles.TPV Or TabsVisibles = TabsVisibles.GestorSOL Or
            TabsVisibles = TabsVisibles.EstimaSOL Or TabsVisibles = TabsVisibles.TictacFichaje Then prc_MenuClienteEspecial()

    End Sub
    ''' <summary>
    ''' Shows every non-tab item tagged with the current special customer; it only shows, never
    ''' hides. The early exit matters: with an empty V_ClienteEspecial the query would match every
    ''' untagged item ("" = "") and make all of them visible.
    ''' </summary>
    Private Sub prc_MenuClienteEspecial()
        If V_ClienteEspecial = "" Then Exit Sub
        Dim MenuClEsp = From ID As OpcionesMenu In ListaID Where ID.Tipo <> OpcionesMenu.TipoControl.tTab _
                                                                        And ID.Tipo <> OpcionesMenu.TipoControl.tTabContext _
                                                                        And ID.ClienteEspecial = V_ClienteEspecial Select ID
        For Each Opcion In MenuClEsp
            Opcion.Objeto.visible = True
        Next
    End Sub
#End Region

#Region "Prc_CreaSeparador"
    ''' <summary>
    ''' Each overload appends a new separator to the end of the container's items; TypeOf on Nothing
    ''' is False, so a Nothing argument adds nothing instead of throwing.
    ''' </summary>
    Private Sub prc_CreaSeparador(Grupo As RibbonGroup)
        If TypeOf Grupo Is RibbonGroup Then
            Dim Sep As New RibbonSeparator
            Grupo.Items.Add(Sep)
        End If
    End Sub
    Private Sub prc_CreaSeparador(Menu As RibbonMenu)
        If TypeOf Menu Is RibbonMenu Then
            Dim Sep As New RibbonSeparator
            Menu.Items.Add(Sep)
        End If
    End Sub
    Private Sub prc_CreaSeparador(Boton As RibbonSplitButton)
        If TypeOf Boton Is RibbonSplitButton Then
            Dim Sep As New RibbonSeparator
            Boton.Items.Add(Sep)
        End If
    End Sub

#End Region

#Region "Iconos"
    ''' <summary>
    ''' Returns the named image as a Bitmap, from the cIconos cache or from the open ArchivoZip.
    ''' Names containing ".ico" go through fnc_Icono. Tama 0 or EnPopUp asks for the 16-pixel
    ''' variant. Example: "barra\guardar.png" with Tama 0 becomes "barra/guardar_16.png", and the
    ''' cache is checked under "barra/guardar_16.png16". Any exception returns Nothing.
    ''' </summary>
    Private Function fnc_Imagen(Icono As String, Tama As Integer, Optional Activado As Boolean = True, Optional EnPopUp As Boolean = False) As Image
        If Icono.Contains(".ico") Then
            Dim icoTmp As Icon = fnc_Icono(Icono, Tama, Activado, EnPopUp)
            ' If fnc_Icono returns Nothing, the function result is left unset and the caller
            ' receives Nothing.
            If icoTmp IsNot Nothing Then fnc_Imagen = icoTmp.ToBitmap
        Else
            Try
                Dim bit32 As Image
                ' The stopwatch is reset on each call, and its ticks are added to TimIconosSuma on
                ' every exit: cache hit, missing entry, success and exception.
                TimIconos.Reset()
                TimIconos.Start()
                ' The last four characters are replaced, so "x.png" becomes "x_16.png".
                If (Tama = 0 Or EnPopUp = True) And Icono.IndexOf(".png") > 0 Then Icono = Icono.Substring(0, Icono.Length - 4) & "_16.png" 'añadir .png
                If Icono.IndexOf(".png") < 0 Then
                    ' A name with no dot at all is treated as an icon: "guardar" becomes
                    ' "guardar.ico".
                    If Icono.IndexOf(".") < 0 Then Icono = Icono & ".ico"
                End If
                ' Zip entry names use forward slashes, so the conversion precedes both the cache
                ' and the zip lookup; a backslash at position 0 alone is left as is, because the
                ' test is > 0.
                If Icono.IndexOf("\") > 0 Then Icono = Icono.Replace("\", "/") 'invertir barras
                ' Appending "16" to small requests keeps the 16- and 32-pixel results of one name
                ' under separate keys; this function only reads the cache.
                If cIconos.Contains(Icono & IIf(EnPopUp = True OrElse Tama = 0, "16", "")) Then
                    TimIconosSuma += TimIconos.ElapsedTicks
                    Return CType(cIconos(Icono & IIf(EnPopUp = True OrElse Tama = 0, "16", "")), Image)
                End If
                ' A missing entry yields a blank 16×16 image instead of Nothing. The HICON made by
                ' GetHicon is freed once ToBitmap has produced its own bitmap.
                If ArchivoZip.Entries.Contains(Icono) = False Then
                    Dim bmp As New Bitmap(16, 16)
                    Dim hIcon As IntPtr = bmp.GetHicon()
                    fnc_Imagen = Icon.FromHandle(hIcon).ToBitmap
                    prc_DestruyeIcono(hIcon)
                    bmp.Dispose()
                    TimIconosSuma += TimIconos.ElapsedTicks
                    Exit Function
                End If
                '-------------------------NUEVO------------------------------
                ' Abrir el icono desde el archivo ZIP                     '   
                '------------------------------------------------------------
                Dim entry As C1.C1Zip.C1ZipEntry = ArchivoZip.Entries(Icono)
                Dim ico32 As cl_Iconos = Nothing
                Dim mstr32 As New IO.MemoryStream
                ' The entry is copied into memory chunk by chunk until Read returns 0, then
                ' rewound to position 0 so the decoders read from the start.
                Dim buffer(65536) As Byte
                Dim bcontent32 As Integer
                Dim content32 As IO.Stream = entry.OpenReader()
                Do
                    bcontent32 = content32.Read(buffer, 0, buffer.Length)
                    mstr32.Write(buffer, 0, bcontent32)
                Loop While bcontent32 > 0
                mstr32.Flush()
                content32.Close()
                content32 = Nothing
                mstr32.Position = 0
                ' .ico data is decoded by cl_Iconos at size 16 or 32; other formats go through
                ' Image.FromStream.
                If Icono.IndexOf(".ico") > 0 Then
                    ico32 = New cl_Iconos(mstr32)
                    If Tama = 0 OrElse EnPopUp = True Then
                        bit32 = ico32(cl_Iconos.TipoIcono.Size16).ToBitmap
                    Else
                        bit32 = ico32(cl_Iconos.TipoIcono.Size32).ToBitmap
                    End If
                Else
                    ' GDI+ needs the source stream for the life of an image loaded with
                    ' FromStream, so the image is copied into a new Bitmap before mstr32 is closed
                    ' below.
                    Using imgTmp As Image = Image.FromStream(mstr32)
                        bit32 = New Bitmap(imgTmp)
                    End Using
                End If
                mstr32.Close()
                mstr32 = Nothing
                If ico32 IsNot Nothing Then
                    ico32.Dispose()
                End If
                TimIconosSuma += TimIconos.ElapsedTicks
                Return bit32
            Catch ex As Exception
                TimIconosSuma += TimIconos.ElapsedTicks
                Return Nothing
            End Try
        End If
    End Function

    ''' <summary>
    ''' Uses the same name normalisation, cache key and zip lookup as fnc_Imagen, but returns an
    ''' Icon. A missing entry gives an empty 16×16 icon, and non-.ico images are converted with
    ''' fnc_IconoDeBitmap.
    ''' </summary>
    Private Function fnc_Icono(Icono As String, Tama As Integer, Optional Activado As Boolean = True, Optional EnPopUp As Boolean = False) As Icon
        Try
            TimIconos.Reset()
            TimIconos.Start()
            If (Tama = 0 Or EnPopUp = True) And Icono.IndexOf(".png") > 0 Then Icono = Icono.Substring(0, Icono.Length - 4) & "_16.png" 'añadir .png
            If Icono.IndexOf(".png") < 0 Then
                If Icono.IndexOf(".") < 0 Then Icono = Icono & ".ico"
            End If
            If Icono.IndexOf("\") > 0 Then Icono = Icono.Replace("\", "/") 'invertir barras
            If cIconos.Contains(Icono & IIf(EnPopUp = True OrElse Tama = 0, "16", "")) Then
                TimIconosSuma += TimIconos.ElapsedTicks
                ' If the cached object is not an Icon, this cast throws and the Catch returns
                ' Nothing.
                Return CType(cIconos(Icono & IIf(EnPopUp = True OrElse Tama = 0, "16", "")), Icon)
            End If
            If ArchivoZip.Entries.Contains(Icono) = False Then
                Dim bmpVacio As New Bitmap(16, 16)
                Dim IconoVacio As Icon = fnc_IconoDeBitmap(bmpVacio)
                bmpVacio.Dispose()
                TimIconosSuma += TimIconos.ElapsedTicks
                Return IconoVacio
            End If

            '-------------------------NUEVO------------------------------
            ' Abrir el icono desde el archivo ZIP                     '   
            '------------------------------------------------------------
            Dim entry As C1.C1Zip.C1ZipEntry = ArchivoZip.Entries(Icono)
            Dim ico As cl_Iconos = Nothing
            Dim ic As Icon
            Dim mstr As New IO.MemoryStream
            Dim buffer(65536) As Byte
            Dim bcontent As Integer
            Dim content As IO.Stream = entry.OpenReader()
            Do
                bcontent = content.Read(buffer, 0, buffer.Length)
                mstr.Write(buffer, 0, bcontent)
            Loop While bcontent > 0
            mstr.Flush()
            content.Close()
            content = Nothing
            mstr.Position = 0
            If Icono.IndexOf(".ico") > 0 Then
                ico = New cl_Iconos(mstr)
                If Tama = 0 OrElse EnPopUp = True Then
                    ic = ico(cl_Iconos.TipoIcono.Size16)
                Else
                    ic = ico(cl_Iconos.TipoIcono.Size32)
                End If
            Else
                ' The bitmap is disposed only after fnc_IconoDeBitmap has cloned the icon from it.
                Dim MiBitmap As New Bitmap(mstr)
                ic = fnc_IconoDeBitmap(MiBitmap)
                MiBitmap.Dispose()
            End If
            mstr.Close()
            mstr = Nothing
            If ico IsNot Nothing Then
                ico.Dispose()
            End If
            TimIconosSuma += TimIconos.ElapsedTicks
            Return ic
        Catch ex As Exception
            TimIconosSuma += TimIconos.ElapsedTicks
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Icon.FromHandle does not take ownership of an HICON, so handles from GetHicon must be
    ''' released through this user32 call.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="DestroyIcon")>
    Private Shared Function fnc_DestroyIcon(hIcon As IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' An icon of the bitmap that owns its own handle, so the one GetHicon made can be freed.
    ''' </summary>
    Private Shared Function fnc_IconoDeBitmap(Imagen As Bitmap) As Icon
        Dim hIcon As IntPtr = Imagen.GetHicon()
        Using Temporal As Icon = Icon.FromHandle(hIcon)
            fnc_IconoDeBitmap = CType(Temporal.Clone(), Icon)
        End Using
        ' The handle is released only after Clone has run inside the Using block, so the clone
        ' never depends on it.
        prc_DestruyeIcono(hIcon)
    End Function
    Private Shared Sub prc_DestruyeIcono(hIcon As IntPtr)
        ' Mono has no user32, so there the handle is left to the runtime.
        Try
            ' DllNotFoundException derives from TypeLoadException, so a missing user32 is caught
            ' here; other exceptions propagate, and the Boolean result is ignored.
            fnc_DestroyIcon(hIcon)
        Catch ex As TypeLoadException
        End Try
    End Sub
    ''' <summary>
    ''' Closes the archive but leaves ArchivoZip assigned, and prc_AbrirZIP opens only while the
    ''' field is Nothing.
    ''' </summary>
    Private Sub prc_CerrarZIP()
        ArchivoZip.Close()
    End Sub
    ''' <summary>
    ''' Opens once; later calls are ignored whatever Nombre they pass while ArchivoZip is set. Icon
    ''' lookups need the archive open, otherwise they throw internally and return Nothing.
    ''' </summary>
    Private Sub prc_AbrirZIP(Nombre As String)
        If ArchivoZip Is Nothing Then
            ArchivoZip = New C1.C1Zip.C1ZipFile
            ArchivoZip.Open(Nombre)
        End If
    End Sub

#End Region


End Class
