' General helpers. One group resolves and checks the data source for an application's fiscal year:
' a SQL Server database name when Sesion.Online, otherwise an .accdb file path.
' fnc_ExisteEjercicio builds that source and passes it to fnc_ExisteOrigenDeDatos. Other groups
' cover form placement, drawing units and paths, payment-date adjustment, receipt remittance
' updates, reflection-based reading and copying of VB Collections, string cleanup and Office
' automation. fnc_BuscaREdelIVA and fnc_ExisteSegundoPeriodo both read the shared V_FecIva cutover
' date and its tables, so a change to that global shifts both results.
Imports DraraVel

Imports System.Runtime.InteropServices
Imports System.ComponentModel

Partial Public Module Rutinas

#Region "  GENERAL  "

    ''' <summary>
    ''' Devuelve <see cref="True"></see> si la ruta o conexión es válida
    ''' </summary>
    ''' <param name="Aplicacion">Código de la aplicación</param>
    ''' <param name="Ejercicio">Año del ejercicio</param>
    ''' <param name="CodEmpresa">Código de la empresa</param>
    ''' <param name="Origen">Se rellena con la ruta o conexión</param>
    ''' <param name="BorrarVarOrigenSiNoExiste">Se borra la información de <see cref="Origen"></see>, si no existe</param>
    ''' <param name="Ubicacion">Carpeta donde están las tablas a comprobar</param>
    Public Function fnc_ExisteEjercicio(ByVal Aplicacion As String, ByVal Ejercicio As Integer, Optional ByVal CodEmpresa As String = "", Optional ByRef Origen As String = "",
                                        Optional ByVal BorrarVarOrigenSiNoExiste As Boolean = True, Optional Ubicacion As String = "") As Boolean

        ' Origen is cleared first, so a caller passing it ByRef never keeps a stale value when the
        ' application code is rejected.
        fnc_ExisteEjercicio = False
        Origen = ""
        ' Only these six application codes go on. Any other code returns False with Origen empty.
        Select Case Aplicacion
            Case "FS", "GS", "CS", "ES", "NS", "TS"
            Case Else : Exit Function
        End Select
        If Sesion.Online Then
            ' Online, the source is a database name. For example, cUsuario "U1", Aplicacion "CS",
            ' CodEmpresa "01" and Ejercicio 24 give "U1-CS0124".
            Origen = Sesion.UsuarioRegistrado.cUsuario & "-" & Aplicacion & CodEmpresa & Ejercicio.ToString
            If Not IsNothing(Sesion.Empresa) Then
                ' The company's list of existing years is loaded lazily, only while it is empty. A
                ' year found there returns True at once, without asking the server.
                If Sesion.Empresa.lEjerciciosExistentes.Count = 0 Then
                    Sesion.Empresa.prc_EjerciciosExistentes(App.CarpetaBase)
                End If
                Dim ExisteEjercicio As Boolean = Sesion.Empresa.lEjerciciosExistentes.ContainsValue(Ejercicio.ToString)
                If ExisteEjercicio Then Return True
            End If
        Else
            ' Offline, the base folder is joined directly to the application code, so it must end
            ' in a separator. Base "D\", "CS", "01" and 24 give "D\CS\0124.accdb".
            If Ubicacion = "" Then
                Origen = UbiArch & Aplicacion & "\" & CodEmpresa & Ejercicio.ToString & ".accdb"
            Else
                Origen = Ubicacion & Aplicacion & "\" & CodEmpresa & Ejercicio.ToString & ".accdb"
            End If
        End If

        ' This step is reached when the year was not in the cached list, when Sesion.Empresa is
        ' Nothing, and in every offline case.
        fnc_ExisteEjercicio = fnc_ExisteOrigenDeDatos(Origen)
        ' Origen is wiped only on failure, and only when asked. On success the caller keeps the
        ' name or path that was checked.
        If Not fnc_ExisteEjercicio Then If BorrarVarOrigenSiNoExiste Then Origen = ""

    End Function

    Public Function fnc_ExisteOrigenDeDatos(ByVal Origen As String) As Boolean

        If Sesion.Online Then
            ' The meaning of Origen depends on the same Sesion.Online flag used to build it: a
            ' database name online, a file path offline.
            Return MantenimientoSQLServer.fnc_ExisteBaseDatos(Origen, "", False, 1)
        Else
            Return IO.File.Exists(Origen)
        End If

    End Function

    Public Function fnc_BuscaCarpeta(Optional ByVal PathInicio As String = "", Optional ByVal Descripcion As String = "Selecciona carpeta") As String

        fnc_BuscaCarpeta = ""
        Dim FBD As New FolderBrowserDialog
        FBD.Description = Descripcion
        ' IIf evaluates both branches. The My Computer folder is the fallback start point when
        ' PathInicio does not exist.
        FBD.SelectedPath = IIf(IO.Directory.Exists(PathInicio), PathInicio, Environment.GetFolderPath(Environment.SpecialFolder.MyComputer))
        ' Cancelling the dialog leaves the result as the empty string.
        If FBD.ShowDialog = Windows.Forms.DialogResult.OK Then fnc_BuscaCarpeta = FBD.SelectedPath
        FBD.Dispose()

    End Function

    ''' <summary>
    ''' DEPRECATED Obtiene el Key de una colección manipulando las propiedades de la misma
    ''' </summary>
    ''' <param name="Coleccion"></param>
    ''' <param name="Indice">Índice de la colección</param>
    Public Function fnc_ObtenerKeyColeccion(ByVal Coleccion As Collection, ByVal Indice As Integer) As String

        ' VB Collection exposes no public key lookup by position, so its non-public item list is
        ' read by reflection. This depends on the runtime's internal member names.
        Dim Flag As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim TheInternalItemsList = Coleccion.GetType.GetMethod("InternalItemsList", Flag).Invoke(Coleccion, Nothing)
        ' Indice is 1-based like Collection itself, and is shifted to the 0-based internal list.
        Dim TheInternalItem = TheInternalItemsList.GetType.GetProperty("Item", Flag).GetValue(TheInternalItemsList, {(Indice - 1)})
        ' An item added without a key yields Nothing here.
        Dim Chave As String = TheInternalItem.GetType.GetField("m_Key", Flag).GetValue(TheInternalItem)
        fnc_ObtenerKeyColeccion = Chave

    End Function

    ''' <summary>
    ''' Finds the RE percentage paired with an IVA percentage across the seven slots 0 to 6. If no
    ''' slot matches, REPorDefecto is returned.
    ''' </summary>
    Public Function fnc_BuscaREdelIVA(ByVal PorcenIva As Decimal, ByVal REPorDefecto As Decimal) As Decimal

        fnc_BuscaREdelIVA = REPorDefecto
        Dim IvaPrueba As Decimal
        For iW As Integer = 0 To 6
            ' The second table pair (V_IvaAut2/V_ReqAut2) applies once today reaches V_FecIva,
            ' provided V_FecIva is later than 1/1/1900. For example, if V_IvaAut2(2) = 21 and
            ' PorcenIva = 21, the result is V_ReqAut2(2).
            IvaPrueba = IIf(Now.Date >= V_FecIva And V_FecIva > #1/1/1900#, V_IvaAut2(iW), V_IvaAut(iW))
            If PorcenIva = IvaPrueba Then
                fnc_BuscaREdelIVA = IIf(Now.Date >= V_FecIva And V_FecIva > #1/1/1900#, V_ReqAut2(iW), V_ReqAut(iW))
                Exit For
            End If
        Next

    End Function

    ''' <summary>
    ''' Places Formu beside ControlFoco in screen coordinates, with EspacioLibre pixels of margin. A
    ''' control at screen (100,200) with height 20, margin 8 and the default position puts the form
    ''' at (108,228).
    ''' </summary>
    Public Sub prc_PosicionaFormulario(ByVal ControlFoco As Windows.Forms.Control, ByRef Formu As Form, Optional Posicion As ePosicionFormulario = ePosicionFormulario.DebajoAlineadoIzquierda, Optional EspacioLibre As Integer = 8)

        ' Any error while positioning, for example a disposed control, also falls through to
        ' centring.
        On Error GoTo PonEnCentro
        Select Case Posicion
            Case ePosicionFormulario.DebajoAlineadoIzquierda
                Formu.Location = ControlFoco.PointToScreen(Point.Empty) + New Point(EspacioLibre, ControlFoco.Height + EspacioLibre)
            Case ePosicionFormulario.DebajoAlineadoDerecha
                Formu.Location = ControlFoco.PointToScreen(Point.Empty) + New Point(ControlFoco.Width - EspacioLibre - Formu.Width, ControlFoco.Height + EspacioLibre)
            Case ePosicionFormulario.EncimaAlineadoIzquierda
                Formu.Location = ControlFoco.PointToScreen(Point.Empty) + New Point(EspacioLibre, 0 - EspacioLibre - Formu.Height)
            Case ePosicionFormulario.EncimaAlineadoDerecha
                Formu.Location = ControlFoco.PointToScreen(Point.Empty) + New Point(ControlFoco.Width - EspacioLibre - Formu.Width, 0 - EspacioLibre - Formu.Height)
        End Select
        ' If any edge of the form falls outside the bounds of the screen holding the control, the
        ' form is centred on that screen instead.
        If Formu.Top < System.Windows.Forms.Screen.FromControl(ControlFoco).Bounds.Top Or Formu.Left < System.Windows.Forms.Screen.FromControl(ControlFoco).Bounds.Left Or Formu.Left + Formu.Width > System.Windows.Forms.Screen.FromControl(ControlFoco).Bounds.Right Or Formu.Top + Formu.Height > System.Windows.Forms.Screen.FromControl(ControlFoco).Bounds.Bottom Then
            GoTo PonEnCentro
        End If
        Exit Sub
PonEnCentro:
        ' Screen top 0 and height 1080 with a form height of 300 give Top = 0 + 540 - 150 = 390.
        Formu.Top = System.Windows.Forms.Screen.FromControl(ControlFoco).Bounds.Top + System.Windows.Forms.Screen.FromControl(ControlFoco).Bounds.Height / 2 - Formu.Height / 2
        Formu.Left = System.Windows.Forms.Screen.FromControl(ControlFoco).Bounds.Left + System.Windows.Forms.Screen.FromControl(ControlFoco).Bounds.Width / 2 - Formu.Width / 2

    End Sub

#End Region

#Region "  Ficheros  "

#Region "  Ficheros : SO Windows  "

    Public Function fnc_ExisteDirectorio(ByVal Ruta As String) As Boolean
        Return IO.Directory.Exists(Ruta)
    End Function

    Public Sub prc_CrearDirectorio(ByVal Ruta As String)

        ' CreateDirectory also creates any missing parent folders.
        If Not fnc_ExisteDirectorio(Ruta) Then IO.Directory.CreateDirectory(Ruta)

    End Sub

    Public Sub prc_CreaEstructuraDeclaracionAEAT()
        Dim lModelosRecibosProveedor As New List(Of String)
        With lModelosRecibosProveedor
            .Add("300")
            .Add("303")
            .Add("340")
            .Add("390")
            .Add("347")
            .Add("349")
        End With
        Dim lModelosRecibosCliente As New List(Of String)
        With lModelosRecibosCliente
            .Add("110")
            .Add("111")
            .Add("115")
            .Add("130")
            .Add("180")
            .Add("190")
        End With
    End Sub

#End Region

#End Region

#Region "Impresión"

#Region "   Unidades de medida para desarrollo gráfico   "

    Public Function fnc_CompruebaColor(ByVal NColor As Integer) As Drawing.Color
        ' Positive values are read as OLE (BGR) colours. Zero or negative values go to FromArgb,
        ' where the alpha sits in the high byte: -16777216 is opaque black, and 0 is fully
        ' transparent.
        Return IIf(NColor > 0, System.Drawing.ColorTranslator.FromOle(NColor), Drawing.Color.FromArgb(NColor))
    End Function

    ''' <summary>
    ''' Milímetros / 0.2646 = Píxeles
    ''' </summary>
    ''' <param name="Milimetros">Milímetros a convertir</param>
    ''' <remarks>Conversión de mm a pixeles = 0,2646</remarks>
    Public Function fnc_ConvierteMMaPixeles(ByVal Milimetros As Integer) As Single

        ' Worked example: 10 mm / 0.2646 ≈ 37.8 pixels.
        Return Milimetros / 0.2646F

    End Function

    ''' <summary>
    ''' Milímetros / 0.2646 = Píxeles
    ''' </summary>
    ''' <param name="Milimetros">Milímetros a convertir</param>
    Public Function fnc_ConvierteMMaPixeles(ByVal Milimetros As Single) As Single

        Return Milimetros / 0.2646F

    End Function

    ''' <summary>
    ''' Píxeles * 0.2646 = Milímetros 
    ''' </summary>
    ''' <param name="Pixeles">Píxeles a convertir</param>
    ''' <remarks>Conversión de pixeles a mm = 0,2646</remarks>
    Public Function fnc_ConviertePixelesaMM(ByVal Pixeles As Integer) As Integer

        ' The product is converted to Integer, so it is rounded. 100 pixels × 0.2646 = 26.46,
        ' which returns 26.
        Return Pixeles * 0.2646F

    End Function

    ''' <summary>
    ''' Píxeles * 15 = Twips 
    ''' </summary>
    ''' <param name="Pixeles">Píxeles a convertir</param>
    ''' <remarks>Conversión de píxeles a twips = 15</remarks>
    Public Function fnc_ConviertePixelesaTwips(ByVal Pixeles As Integer) As Integer

        ' Worked example: 10 pixels give 150 twips.
        Return Pixeles * 15

    End Function

    ''' <summary>
    ''' Twips / 15 = Píxeles 
    ''' </summary>
    ''' <param name="Twips">Twips a convertir</param>
    ''' <remarks>Conversión de twips a píxeles = 15</remarks>
    Public Function fnc_ConvierteTwipsaPixeles(ByVal Twips As Integer) As Integer

        ' The division yields a Double that is rounded to Integer using banker's rounding. 22
        ' twips give 1.47, which becomes 1, and 7.5 would become 8.
        Return Twips / 15

    End Function

    ''' <summary>
    ''' Twips / 15 * 0.2646 = Milímetros 
    ''' </summary>
    ''' <param name="Twips">Twips a convertir</param>
    ''' <remarks>Conversión de twips a milímetros = (Twips / 15) * 0,2646</remarks>
    Public Function fnc_ConvierteTwipsaMM(ByVal Twips As Integer) As Single

        ' Worked example: 150 twips / 15 = 10, and 10 × 0.2646 = 2.646 mm.
        Return Twips / 15 * 0.2646F

    End Function

    ''' <summary>
    ''' Builds the outline clockwise from the top edge. Each corner arc is drawn in a square of side
    ''' 2 × Radio, so the default Radio 6 uses 12×12 squares. GraphicsPath joins consecutive
    ''' segments, and CloseFigure links the last arc back to the first line.
    ''' </summary>
    Public Function fnc_RectanguloRedondeado(ByVal Rec As Rectangle, Optional ByVal Radio As Integer = 6) As System.Drawing.Drawing2D.GraphicsPath

        Dim rec_trayecto As New System.Drawing.Drawing2D.GraphicsPath()
        Dim diametro As Integer = Radio * 2
        rec_trayecto.AddLine(Rec.Left + diametro, Rec.Top, Rec.Right - diametro, Rec.Top)
        rec_trayecto.AddArc(Rectangle.FromLTRB(Rec.Right - diametro, Rec.Top, Rec.Right, Rec.Top + diametro), -90, 90)
        rec_trayecto.AddLine(Rec.Right, Rec.Top + diametro, Rec.Right, Rec.Bottom - diametro)
        rec_trayecto.AddArc(Rectangle.FromLTRB(Rec.Right - diametro, Rec.Bottom - diametro, Rec.Right, Rec.Bottom), 0, 90)
        rec_trayecto.AddLine(Rec.Right - diametro, Rec.Bottom, Rec.Left + diametro, Rec.Bottom)
        rec_trayecto.AddArc(Rectangle.FromLTRB(Rec.Left, Rec.Bottom - diametro, Rec.Left + diametro, Rec.Bottom), 90, 90)
        rec_trayecto.AddLine(Rec.Left, Rec.Bottom - diametro, Rec.Left, Rec.Top + diametro)
        rec_trayecto.AddArc(Rectangle.FromLTRB(Rec.Left, Rec.Top, Rec.Left + diametro, Rec.Top + diametro), 180, 90)
        rec_trayecto.CloseFigure()

        fnc_RectanguloRedondeado = rec_trayecto

    End Function

#End Region

#End Region

#Region "Trabajo con Fechas"

    ''' <summary>
    ''' Pushes a due date out of the excluded month MesNoPago. This only happens when Tip is
    ''' non-empty and Intervalo &gt; 0. Dates outside that month come back unchanged.
    ''' </summary>
    Public Function fnc_MesNoPago(ByVal Fecha As Date, ByVal MesNoPago As Integer, ByVal Tip As String, ByVal Intervalo As Double,
                                  ByVal Dia1 As Integer, ByVal Dia2 As Integer, ByVal Dia3 As Integer) As Date

        fnc_MesNoPago = Fecha
        If Tip <> "" And Intervalo > 0 Then
            If MesNoPago = fnc_MesNoPago.Month Then
                ' This moves the date to day 1 of the following month. DateAdd by month carries
                ' December into January of the next year.
                fnc_MesNoPago = DateAdd(DateInterval.Day, DateDiff(DateInterval.Day, fnc_MesNoPago,
                                        DateSerial(DateAdd(DateInterval.Month, 1, fnc_MesNoPago).Year, DateAdd(DateInterval.Month, 1, fnc_MesNoPago).Month, 1)), fnc_MesNoPago)
                ' Day 15 of month 8 with MesNoPago 8 and payment day 5 becomes day 1 of month 9,
                ' then day 5 of month 9.
                fnc_MesNoPago = prc_AdaptaDiasDePago(fnc_MesNoPago, Dia1, Dia2, Dia3)
                ' The recursive call stops as soon as the adjusted date is no longer in MesNoPago.
                fnc_MesNoPago = fnc_MesNoPago(fnc_MesNoPago, MesNoPago, Tip, Intervalo, Dia1, Dia2, Dia3)
            Else
                Exit Function
            End If
        Else
            fnc_MesNoPago = Fecha
        End If

    End Function

    ''' <summary>
    ''' Devuelve la fecha de vencimiento ajustada a los días de pago
    ''' </summary>
    ''' <param name="FechaVencimiento">Fecha de vencimiento a ajustar</param>
    ''' <param name="Dia1">Día 1 de pago</param>
    ''' <param name="Dia2">Día 2 de pago</param>
    ''' <param name="Dia3">Día 3 de pago</param>
    Public Function prc_AdaptaDiasDePago(ByVal FechaVencimiento As Date, ByVal Dia1 As Integer, ByVal Dia2 As Integer, ByVal Dia3 As Integer) As Date

        prc_AdaptaDiasDePago = FechaVencimiento

        ' Payment days above 31 count as 0. A zero day can never match, because Day() is at least
        ' 1. If all three are 0, the date is returned unchanged.
        If Dia1 > 31 Then Dia1 = 0
        If Dia2 > 31 Then Dia2 = 0
        If Dia3 > 31 Then Dia3 = 0
        If Dia1 + Dia2 + Dia3 > 0 Then
            ' Steps forward one day at a time until the day of the month equals any payment day.
            ' Starting on day 12 with days 5 and 20, the result is day 20 of the same month.
            While Not (DateAndTime.Day(prc_AdaptaDiasDePago) = Dia1) And Not (DateAndTime.Day(prc_AdaptaDiasDePago) = Dia2) And Not (DateAndTime.Day(prc_AdaptaDiasDePago) = Dia3)
                prc_AdaptaDiasDePago = DateAdd("D", 1, prc_AdaptaDiasDePago)
                ' February has no day 30. When 30 is a payment day, the loop stops on February's
                ' last day, 28 or 29, detected because the next day is no longer in February.
                If (Dia1 = 30 Or Dia2 = 30 Or Dia3 = 30) And ((DateAndTime.Day(prc_AdaptaDiasDePago) = 28 And Month(prc_AdaptaDiasDePago) = 2) Or (DateAndTime.Day(prc_AdaptaDiasDePago) = 29 And Month(prc_AdaptaDiasDePago) = 2)) Then
                    If Not (Month(DateAdd("D", 1, prc_AdaptaDiasDePago)) = 2) Then Exit Function
                End If
            End While
        End If

    End Function

    ''' <summary>
    ''' Devuelve la fecha de vencimiento ajustada a los días de pago
    ''' </summary>
    ''' <param name="FechaVencimiento">Fecha de vencimiento a ajustar</param>
    ''' <param name="Dia1">Día 1 de pago</param>
    Public Function prc_AdaptaDiaDePago(ByVal FechaVencimiento As Date, ByVal Dia1 As Integer) As Date

        prc_AdaptaDiaDePago = FechaVencimiento

        If Dia1 > 31 Then Dia1 = 0
        If Dia1 > 0 Then
            ' Same stepping rule as prc_AdaptaDiasDePago, with a single payment day.
            While Not (DateAndTime.Day(prc_AdaptaDiaDePago) = Dia1)
                prc_AdaptaDiaDePago = DateAdd("D", 1, prc_AdaptaDiaDePago)
                ' The February rule is the same: with Dia1 = 30, the date stops on February's last
                ' day instead of running on to day 30 of March.
                If Dia1 = 30 And ((DateAndTime.Day(prc_AdaptaDiaDePago) = 28 And Month(prc_AdaptaDiaDePago) = 2) Or (DateAndTime.Day(prc_AdaptaDiaDePago) = 29 And Month(prc_AdaptaDiaDePago) = 2)) Then
                    If Not (Month(DateAdd("D", 1, prc_AdaptaDiaDePago)) = 2) Then Exit Function
                End If
            End While
        End If

    End Function

    Public Sub prc_ActualizaRemesadoRecibos(ByVal Remesado As Integer, ByVal Remesa As Long)

        ' FTILRM of the remittance line holds records marked by "<r>". Each marker is followed by
        ' a 1-character type, a 6-character code and a 1-character position.
        Dim Rs As Collection = CargaTabla("SELECT FTILRM FROM F_LRM WHERE CODLRM=" & Remesa & ";", E_Fich, "", True)
        For Each R As Collection In Rs
            If Not IsNothing(R.Item("FTILRM")) Then
                Dim FtilRm As String = R.Item("FTILRM")
                Dim PrimeraVez As Boolean = True
                Dim TipRe As String
                Dim CodiRe As Long
                Dim PosiRe As Integer
                Dim hayMasDeUn As Boolean
                Dim arrFic() As String
                If InStr(1, FtilRm, "<f>") > 0 Then 'Si contiene varios ficheros
                    arrFic = Split(FtilRm, "<f>")
                Else
                    arrFic = Split(FtilRm, "<r>")
                End If
                If UBound(arrFic) > 1 Then hayMasDeUn = True Else hayMasDeUn = False
                While FtilRm <> ""
                    If InStr(1, FtilRm, "<r>") > 0 Then
                        TipRe = Mid(FtilRm, InStr(1, FtilRm, "<r>") + 3, 1)
                        ' Val returns 0 for non-numeric text, so malformed records fail the check
                        ' below and are skipped.
                        CodiRe = Val(Mid(FtilRm, InStr(1, FtilRm, "<r>") + 4, 6))
                        PosiRe = Val(Mid(FtilRm, InStr(1, FtilRm, "<r>") + 10, 1))
                        If TipRe <> "" And CodiRe > 0 And PosiRe > 0 Then
                            ' Single quotes in the type are doubled before it is embedded in the
                            ' SQL text.
                            Ejecuta("UPDATE F_REC SET REMREC=" & Remesado & " WHERE TIPREC='" & Replace(TipRe, "'", "''") & "' AND CODREC=" & CodiRe & " AND POSREC=" & PosiRe & ";", E_Fich)
                        End If
                        On Error Resume Next
                        ' Drops everything up to the marker's position plus 24 characters to reach
                        ' the next record. If fewer characters remain, Right raises an error,
                        ' which empties FtilRm and ends the loop.
                        FtilRm = Right(FtilRm, Len(FtilRm) - (InStr(1, FtilRm, "<r>") + 24))
                        If Err.Number Then FtilRm = ""
                        On Error GoTo 0
                        PrimeraVez = False
                    Else
                        FtilRm = ""
                    End If
                End While
            End If
        Next

    End Sub

    Public Function fnc_ClaveUsuarioVacia(ByVal Usuario As Integer) As String

        ' Worked example: user 7 gives "[USU:7]".
        Return "[USU:" & Usuario & "]"

    End Function

#End Region

#Region "  Pruebas maquetación  "

    Public Sub prc_AbrirCarpetaEnExplorador(ByVal Carpeta As String)
        On Error Resume Next
        ' An existing file is opened with its associated program. Anything else is handed to Explorer. Errors
        ' from either are ignored.
        If IO.File.Exists(Carpeta) Then
            Process.Start(New ProcessStartInfo(Carpeta) With {.UseShellExecute = True})
        Else
            Process.Start("explorer.exe", Carpeta)
        End If
    End Sub

    ''' <summary>
    ''' Ruta is untyped, so it is late-bound. Nothing happens unless the file exists.
    ''' </summary>
    Public Sub prc_AbrirArchivoEnSistema(ByVal Ruta)
        If System.IO.File.Exists(Ruta) Then
            Process.Start("explorer.exe", Ruta)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same reflection path as fnc_ObtenerKeyColeccion but also reads m_Value, returning
    ''' key and value together. Index is 1-based, and unkeyed items have a Nothing key.
    ''' </summary>
    Public Function fnc_LeeItemColeccion(ByVal Coleccion As Collection, ByVal Index As Integer) As KeyValuePair(Of String, Object)

        Dim Flag As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim TheInternalItemsList = Coleccion.GetType.GetMethod("InternalItemsList", Flag).Invoke(Coleccion, Nothing)
        Dim TheInternalItem = TheInternalItemsList.GetType.GetProperty("Item", Flag).GetValue(TheInternalItemsList, {(Index - 1)})
        Dim Chave As String = TheInternalItem.GetType.GetField("m_Key", Flag).GetValue(TheInternalItem)
        Dim Txt As Object = TheInternalItem.GetType.GetField("m_Value", Flag).GetValue(TheInternalItem)
        Return New KeyValuePair(Of String, Object)(Chave, Txt)

    End Function

    ''' <summary>
    ''' Muestra un mensaje de acceso denegado directamente
    ''' </summary>
    Public Sub prc_AccesoDenegado()
        msgTexto("No tienes acceso a esta opción del programa." & vbCrLf & "Consulta al supervisor.", 16, "Control de acceso", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
    End Sub

    ''' <summary>
    ''' Removes every dot. Nothing is treated as empty. For example, "43.0.001" becomes "430001".
    ''' </summary>
    Public Function fnc_LimpiaCuenta(ByVal Cuenta As String) As String

        Dim I As Integer
        fnc_LimpiaCuenta = ""
        If IsNothing(Cuenta) Then Cuenta = ""
        For I = 1 To Cuenta.Length
            If Mid$(Cuenta, I, 1) <> "." Then
                fnc_LimpiaCuenta = fnc_LimpiaCuenta & Mid$(Cuenta, I, 1)
            End If
        Next

    End Function

    ''' <summary>
    ''' Removes dots, hyphens, spaces, underscores and slashes. For example, "B-12.345/67" becomes
    ''' "B1234567".
    ''' </summary>
    Public Function prc_LimpiaCIF(ByVal CIF As String) As String

        prc_LimpiaCIF = ""
        For I = 1 To Len(CIF)
            If Mid$(CIF, I, 1) <> "." And Mid$(CIF, I, 1) <> "-" And Mid$(CIF, I, 1) <> " " And Mid$(CIF, I, 1) <> "_" And Mid$(CIF, I, 1) <> "/" Then
                prc_LimpiaCIF = prc_LimpiaCIF & Mid$(CIF, I, 1)
            End If
        Next

    End Function

    ''' <summary>
    ''' Copies items and keys. Sobrescribe True starts a fresh Collection. False appends into
    ''' ColeccionParaAgregar.
    ''' </summary>
    Public Function fnc_CreaCopiaColeccion(ByVal ColeccionOrigen As Collection, Optional ByVal Sobrescribe As Boolean = True,
                                           Optional ByVal ColeccionParaAgregar As Collection = Nothing, Optional ByVal EsTabla As Boolean = False) As Collection

        Dim ColeccionDestino As Collection = Nothing
        Dim ColSub As Collection = Nothing
        If Sobrescribe Then ColeccionDestino = New Collection Else ColeccionDestino = ColeccionParaAgregar

        'Declaramos variables
        Dim contColeccion As Integer
        Dim chaveColeccion As String
        Dim valorColeccion As Object = Nothing

        'Partimos de una colección con objetos dentro (evidentemente no vacía)
        On Error Resume Next
        For contColeccion = 1 To ColeccionOrigen.Count

            ' Keys are recovered by reflection so that key lookups still work on the copy.
            chaveColeccion = fnc_ObtenerKeyColeccion(ColeccionOrigen, contColeccion)
            valorColeccion = ColeccionOrigen.Item(contColeccion)

            If EsTabla Then
                valorColeccion = ColeccionOrigen.Item(contColeccion)
                If TypeOf valorColeccion Is Collection Then
                    ' A nested Collection becomes a new Collection. The recursive call uses
                    ' EsTabla False, so items one level further down are added as the same
                    ' references.
                    ColSub = fnc_CreaCopiaColeccion(valorColeccion)
                    If chaveColeccion Is Nothing Then
                        ColeccionDestino.Add(ColSub, Nothing)
                    Else
                        ColeccionDestino.Add(ColSub, chaveColeccion)
                    End If
                Else
                    ColeccionDestino.Add(valorColeccion, chaveColeccion)
                End If
            Else
                ColeccionDestino.Add(valorColeccion, chaveColeccion)
            End If

        Next

        'Devolvemos la nueva colección
        fnc_CreaCopiaColeccion = ColeccionDestino

    End Function

    Public Function fnc_ExisteSegundoPeriodo(Optional ByVal Fecha As Date = Nothing) As Boolean

        ' An omitted argument arrives as the Date default value, which this line replaces with
        ' today.
        If Fecha = Nothing Then Fecha = Now.Date
        ' True when the date is on or after V_FecIva and V_FecIva is not the 1/1/1900 placeholder.
        Return (Fecha >= V_FecIva And V_FecIva <> #1/1/1900#)

    End Function

#Region "   Funciones para detectar si Word y Excel están abiertos en el sistema   "

    Public Sub DetectWord()

        Dim hwndWord As Long
        ' FindWindow looks up a top-level window by class name with no title filter. It returns 0
        ' when no such window exists.
        hwndWord = FindWindow("OPUSAPP", 0)

        If hwndWord = 0 Then Exit Sub

    End Sub

    Public Sub DetectExcel()

        Dim hwndExcel As Long
        hwndExcel = FindWindow("XLMAIN", 0)

        If hwndExcel = 0 Then Exit Sub

    End Sub

#End Region

    Public Sub prc_UtilidadesWord()

        'FASE PRELIMINAR
        'OBTENEMOS EL OBJETO WORD
        '****************************************
        On Error Resume Next 'ACTIVAMOS INTERCEPTOR DE ERRORES
        ' Word is created late-bound through COM. If the first attempt fails, it is tried once
        ' more after DetectWord.
        Dim applicationWord As Object = CreateObject("Word.Application") 'INSTANCIAMOS WORD
        If Err.Number Then 'SI SE PRODUCE UN ERROR SOLICITAMOS LA INSTANCIA DE NUEVO A WINDOWS
            Err.Clear()
            DetectWord()
            applicationWord = CreateObject("Word.Application")
        End If
        'CREAMOS DOCUMENTO EN BLANCO
        '****************************************
        applicationWord.Application.Documents.Add()
        applicationWord.Application.Documents(applicationWord.Application.Documents.Count - 1).Activate() 'ENFOCAMOS ULTIMO DOCUMENTO EN BLANCO
        ' Under Resume Next, every step still runs after an error. Clearing the reference
        ' afterwards leaves Word open and visible for the user.
        applicationWord.Application.Visible = True 'HACEMOS VISIBLE WORD AUNQUE HAYA PRODUCIDO ERROR
        applicationWord = Nothing

    End Sub

#End Region

End Module
