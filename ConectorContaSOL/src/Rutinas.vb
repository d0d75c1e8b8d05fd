Imports System.IO
Imports alnoMex

Partial Public Module Rutinas

    ''' <summary>
    ''' ANSI variant of the window-title API: the caller passes a StringBuilder and its capacity in
    ''' cch, and the title text is written into that builder.
    ''' </summary>
    Declare Function GetWindowText _
        Lib "user32" _
        Alias "GetWindowTextA" _
        (ByVal hwnd As IntPtr, _
        ByVal lpString As System.Text.StringBuilder, _
        ByVal cch As Integer) As Integer

    ''' <summary>
    ''' ANSI lookup of a top-level window by class and/or title; the handle comes back as an Integer
    ''' rather than an IntPtr.
    ''' </summary>
    Declare Function FindWindow _
        Lib "user32" _
        Alias "FindWindowA" ( _
    ByVal lpClassName As String, _
    ByVal lpWindowName As String) As Integer

    Private Declare Function GetTickCount Lib "kernel32" () As Integer ' Contador de ciclos reloj 

    Private Declare Function GetActiveWindow Lib "user32" () As IntPtr ' Manejador de ventana activa 
    Private Declare Function GetWindowRect Lib "user32" (ByVal hwnd As IntPtr, ByRef lpRect As RECT) As Integer ' Tamaño ventana 


#Region "DECLARACIONES"
    'INI
    Public Function GetPrivateProfileString(lpApplicationName As String, lpKeyName As String, lpDefault As String, lpReturnedString As System.Text.StringBuilder, nSize As Integer, lpFileName As String) As Integer
        Dim sMensaje As String

        sMensaje = "No se puede utilizar la función GetPrivateProfileString. " & vbNewLine & vbNewLine
        sMensaje = sMensaje & "Para hacerlo correctamente revisar en plataforma SharePoint, en Libro de estilo el artículo: 'Configuración en ficheros. Antigüos .ini'"
        msgTexto(sMensaje)
    End Function

    ''' <summary>
    ''' Same pattern as GetPrivateProfileString: it shows a message and returns 0 without writing
    ''' anything.
    ''' </summary>
    Private Function WritePrivateProfileString(lpApplicationName As String, lpKeyName As String, lpString As String, lpFileName As String) As Integer
        Dim sMensaje As String

        sMensaje = "No se puede utilizar la función WritePrivateProfileString. " & vbNewLine & vbNewLine
        sMensaje = sMensaje & "Para hacerlo correctamente revisar en plataforma SharePoint, en Libro de estilo el artículo: 'Configuración en ficheros. Antigüos .ini'"
        msgTexto(sMensaje)
    End Function

    ''' <summary>
    ''' Always returns -1 and leaves the file untouched, so a caller that checks the result sees a
    ''' failure.
    ''' </summary>
    Public Function fnc_WriteINI(ByVal Seccion As String, ByVal Clave As String, ByVal Text As String, ByVal Archivo As String) As Integer
        fnc_WriteINI = -1
    End Function

    ''' <summary>
    ''' Always returns an empty string; the Defecto argument is not used, so callers never get their
    ''' default value back.
    ''' </summary>
    Public Function fnc_ReadINI(ByVal Seccion As String, ByVal Clave As String, ByVal Defecto As String, ByVal Archivo As String) As String
        fnc_ReadINI = ""
    End Function
#End Region

#Region "UTILIDADES"
    '-------------------------------------------------------------------
    'Funcion   : ItemKey desde las Collection
    'Coleccion : Cualquiera
    'Indice    : Entero
    'Retorna   : Strin
    '-------------------------------------------------------------------
    Public Function fnc_ItemKey(ByVal Indice As Integer, Coleccion As Collection) As String
        'ItemKey de una Collection por un índice
        fnc_ItemKey = fnc_ObtenerKeyColeccion(Coleccion, Indice)
    End Function

    ''' <summary>The image as PNG bytes, as a user's picture is stored in IMAUSU.</summary>
    Public Function fnc_ImagenPNG(ByVal Imagen As Image) As Byte()
        ' The Using block disposes the stream after ToArray has taken its contents.
        Using Bytes As New System.IO.MemoryStream
            Imagen.Save(Bytes, System.Drawing.Imaging.ImageFormat.Png)
            Return Bytes.ToArray()
        End Using
    End Function
#End Region
#Region "Carpeta base"

    Public Sub prc_Ubicaciones()

        ' Online sessions use names built from the registered user, for example a user "ANA" gives
        ' "ANA-General" and "ANA-Modelos"; offline sessions use .accdb files under UbiArch.
        If Sesion.Online Then
            E_Gene = Sesion.UsuarioRegistrado.cUsuario & "-General"
            E_Modelos = Sesion.UsuarioRegistrado.cUsuario & "-Modelos"

        Else
            E_Gene = UbiArch & "Datos generales\General.accdb"
            E_Modelos = UbiArch & "Datos generales\Modelos.accdb"
        End If

        ' The override comes before the sub-file entries, so they copy the verification path too.
        If V_AplicacionLanzada = eAplicacionLanzada.Verificacion Then
            E_Gene = "\\192.168.1.202\ALNOMEX-General\ALNOMEX - Atención al cliente\Verificacion\Datos\Verificacion.accdb"
            E_Fich = "\\192.168.1.202\ALNOMEX-General\ALNOMEX - Atención al cliente\Verificacion\Datos\Verificacion.accdb"
        End If

        'RUTINA PARA OBTENER LA RUTA DE LAS DIFERENTES BASES DE DATOS

        E_GeneFichInm = E_Gene
        E_GeneFichTip = E_Gene
        E_GeneFichCon = E_Gene
        E_GeneFichPla = E_Gene

    End Sub

    Public Function fnc_CarpetaBase() As String
        Dim ColDatosGene As Collection

        ' The configuration comes from E_Fich as it stands at call time; prc_Ubicaciones only
        ' assigns E_Fich in verification mode.
        ColDatosGene = prc_LeerConfiguraciones("CarpetaPredeterminada", E_Fich)

        ' UbiArch is passed as the default value for when the setting is not in the collection.
        fnc_CarpetaBase = ColDatosGene.ItemDef("CarpetaPredeterminadaDocumentos", UbiArch)

    End Function
#End Region

    Public v_ActivadoUsoAutoCajaTpv As Boolean = False
    Public v_CadenaLeidaTecladoParaTpv As String = ""

    Public WithEvents v_TimerScanerCodBarrasTPV As Timer

    Public Function fnc_CursorDedo() As Cursor
        ' The cursor is built from the icon only once and cached in V_CursorDedo. If the icon file
        ' is missing, Nothing is returned even when a cached cursor already exists.
        If File.Exists(appPath() & "\Recursos\Iconografía\General\rMANO.ico") Then
            If V_CursorDedo Is Nothing Then V_CursorDedo = New Cursor(appPath() & "\Recursos\Iconografía\General\rMANO.ico")
            fnc_CursorDedo = V_CursorDedo
        Else
            fnc_CursorDedo = Nothing
        End If
    End Function

    ''' <summary>
    ''' With ForzarLocal False, an executable inside a build-output folder, or a run hosted by
    ''' Devenv.exe, gets a fixed shared folder. Otherwise the result is the executable's own
    ''' directory, for example "C:\App\bin\x.exe" gives "C:\App\bin" with no trailing backslash.
    ''' </summary>
    Public Function appPath(Optional ForzarLocal As Boolean = False) As String
        Dim Ruta As String
        Ruta = Application.ExecutablePath

        If Not ForzarLocal Then
            Dim E As Integer
            E = Ruta.IndexOf("\SuiteWELTEVAN\_Compilado\")
            If E = -1 Then E = Ruta.IndexOf("\_Compilado\")
            If E = -1 Then E = Ruta.IndexOf("\_Compilado - Release\")
            ' The test is E > 0, so a match at index 0 does not count as a build-output folder.
            If E > 0 Then
                E = Ruta.ToUpper.IndexOf("SUITEDELSOL.EXE")
                appPath = "\\192.168.1.202\ALNOMEX-Desarrollo\ALNOMEX-Desarrollo\Proyectos\En curso\Suite 2016\SuiteWELTEVAN\_Compilado"
                Exit Function
            Else
                If Ruta.IndexOf("Devenv.exe") > 0 Then
                    appPath = "\\192.168.1.202\ALNOMEX-Desarrollo\ALNOMEX-Desarrollo\Proyectos\En curso\Suite 2016\SuiteWELTEVAN\_Compilado"
                    Exit Function
                End If
            End If

        End If

        Ruta = System.IO.Path.GetDirectoryName(Ruta)

        Return Ruta
    End Function
#Region "JAVA"
    ''' <summary>
    ''' Returns the folder of the newest Java install with a trailing backslash, or "" when none is
    ''' found. On Error Resume Next means a failing statement is skipped rather than raised.
    ''' </summary>
    Public Function fnc_AveriguaJava() As String
        Dim CarpetaTrabajo As String, CarpetaAnalizadaProgramFiles As String
        Dim DirectoriosJava() As String, Java As String, CarpetaProgramFiles As String
        'indicaremos la ruta completa del java.exe mas actual, si se encuenta alguno.Si no se encuentra nada se indicara
        On Error Resume Next
        ' Keeps the drive root of the system directory, for example "C:\Windows\system32" gives
        ' "C:\".
        CarpetaTrabajo = System.Environment.SystemDirectory.Remove(3)
        CarpetaProgramFiles = ""

        ' Spanish and English Program Files names, plain and x86, are tried in this order. The
        ' first that contains a Java folder is the only one searched.
        If System.IO.Directory.Exists(CarpetaTrabajo & "Archivos de Programa\Java\") Then
            CarpetaProgramFiles = CarpetaTrabajo & "Archivos de Programa\Java\"
        Else
            If System.IO.Directory.Exists(CarpetaTrabajo & "Program Files\Java\") Then
                CarpetaProgramFiles = CarpetaTrabajo & "Program Files\Java\"
            Else
                If System.IO.Directory.Exists(CarpetaTrabajo & "Archivos de Programa (x86)\Java\") Then
                    CarpetaProgramFiles = CarpetaTrabajo & "Archivos de Programa (x86)\Java\"
                Else
                    If System.IO.Directory.Exists(CarpetaTrabajo & "Program Files (x86)\Java\") Then
                        CarpetaProgramFiles = CarpetaTrabajo & "Program Files (x86)\Java\"
                    End If
                End If
            End If
        End If

        If CarpetaProgramFiles <> "" Then
            DirectoriosJava = System.IO.Directory.GetDirectories(CarpetaProgramFiles)
            Java = ""
            For i = 0 To DirectoriosJava.Length - 1
                CarpetaAnalizadaProgramFiles = ""
                ' Within each subfolder java.exe is preferred over javaw.exe. Across subfolders
                ' the candidate with the later file creation time replaces the current pick.
                If System.IO.File.Exists(DirectoriosJava(i) & "\bin\java.exe") Then
                    CarpetaAnalizadaProgramFiles = DirectoriosJava(i) & "\bin\java.exe"
                Else
                    If System.IO.File.Exists(DirectoriosJava(i) & "\bin\javaw.exe") Then
                        CarpetaAnalizadaProgramFiles = DirectoriosJava(i) & "\bin\javaw.exe"
                    End If
                End If
                If CarpetaAnalizadaProgramFiles <> "" Then
                    If Java = "" Then
                        Java = CarpetaAnalizadaProgramFiles
                    Else
                        If System.IO.File.GetCreationTime(CarpetaAnalizadaProgramFiles) > System.IO.File.GetCreationTime(Java) Then
                            Java = CarpetaAnalizadaProgramFiles
                        End If
                    End If
                End If
            Next
            If Java <> "" Then
                ' Removing the "bin\..." tail turns "C:\Program Files\Java\jre8\bin\java.exe" into
                ' "C:\Program Files\Java\jre8\".
                Java = Java.Replace("bin\java.exe", "")
                Java = Java.Replace("bin\javaw.exe", "")
            End If
            fnc_AveriguaJava = Java
        Else
            fnc_AveriguaJava = ""
        End If

    End Function
#End Region


#Region "CARACTERES VATIDOS"

    ''' <summary>
    ''' When CajaTexto is given, its Text is checked instead of Dato, and Dato is used only as the
    ''' field name in the message. An empty string skips the loop and returns True.
    ''' </summary>
    Function prc_ValidarAlfanumericos(ByVal Dato As String, Optional ByVal CajaTexto As txtTEX = Nothing) As Boolean
        Dim cLetra As String, cDatoAux As String
        Dim i As Integer
        If CajaTexto Is Nothing Then
            cDatoAux = Dato
        Else
            cDatoAux = CajaTexto.Text
        End If

        For i = 1 To cDatoAux.Length
            cLetra = cDatoAux.Substring(i - 1, 1)

            ' Each character's Asc code is compared with a fixed list of accepted codes. The first
            ' code not in the list ends the check with False.
            If Asc(cLetra) <> 48 And Asc(cLetra) <> 49 And Asc(cLetra) <> 50 And Asc(cLetra) <> 51 And Asc(cLetra) <> 52 And Asc(cLetra) <> 53 And Asc(cLetra) <> 54 And Asc(cLetra) <> 55 And Asc(cLetra) <> 56 And Asc(cLetra) <> 57 And Asc(cLetra) <> 65 And Asc(cLetra) <> 66 And Asc(cLetra) <> 67 And Asc(cLetra) <> 68 And Asc(cLetra) <> 69 And Asc(cLetra) <> 70 And Asc(cLetra) <> 71 And Asc(cLetra) <> 72 And Asc(cLetra) <> 73 And Asc(cLetra) <> 74 And Asc(cLetra) <> 75 And Asc(cLetra) <> 76 And Asc(cLetra) <> 77 And Asc(cLetra) <> 78 And Asc(cLetra) <> 79 And Asc(cLetra) <> 80 And Asc(cLetra) <> 81 And Asc(cLetra) <> 82 And Asc(cLetra) <> 83 And Asc(cLetra) <> 84 And Asc(cLetra) <> 85 And Asc(cLetra) <> 86 And Asc(cLetra) <> 87 And Asc(cLetra) <> 88 And Asc(cLetra) <> 89 And Asc(cLetra) <> 90 And Asc(cLetra) <> 209 And Asc(cLetra) <> 199 And Asc(cLetra) <> 45 And Asc(cLetra) <> 32 And Asc(cLetra) <> 46 And Asc(cLetra) <> 44 And Asc(cLetra) <> 58 And Asc(cLetra) <> 59 And Asc(cLetra) <> 95 And Asc(cLetra) <> 38 And Asc(cLetra) <> 39 And Asc(cLetra) <> 180 And Asc(cLetra) <> 47 Then
                prc_ValidarAlfanumericos = False
                If Not CajaTexto Is Nothing Then
                    msgTexto("El campo " & Dato & " es erróneo." & Environment.NewLine & Environment.NewLine & "Sólo son válidos los caracteres siguientes (en mayúsculas): " & Environment.NewLine & Environment.NewLine & "   A-Z , 0-9 , Ñ , Ç , - , _ , . , : , ; , && y espacios en blanco.")
                    ' Errors from giving focus back to the box are ignored, so the False result is
                    ' still returned.
                    On Error Resume Next
                    CajaTexto.Focus()
                End If
                Exit Function
            End If
        Next i
        prc_ValidarAlfanumericos = True
    End Function

    ''' <summary>
    ''' Works like prc_ValidarAlfanumericos but with a narrower accepted list that has no digit
    ''' codes. Its message names only the field.
    ''' </summary>
    Function prc_ValidarAlfabeticos(ByVal Dato As String, Optional ByVal Text As txtTEX = Nothing) As Boolean
        Dim cLetra As String, cDatos As String
        Dim i As Integer, iLarg As Integer
        If Text Is Nothing Then
            cDatos = Dato
        Else
            cDatos = Text.Text
        End If
        iLarg = Len(cDatos)

        For i = 1 To iLarg
            cLetra = Mid(cDatos, i, 1)

            If Asc(cLetra) <> 65 And Asc(cLetra) <> 66 And Asc(cLetra) <> 67 And Asc(cLetra) <> 68 And Asc(cLetra) <> 69 And Asc(cLetra) <> 70 And Asc(cLetra) <> 71 And Asc(cLetra) <> 72 And Asc(cLetra) <> 73 And Asc(cLetra) <> 74 And Asc(cLetra) <> 75 And Asc(cLetra) <> 76 And Asc(cLetra) <> 77 And Asc(cLetra) <> 78 And Asc(cLetra) <> 79 And Asc(cLetra) <> 80 And Asc(cLetra) <> 81 And Asc(cLetra) <> 82 And Asc(cLetra) <> 83 And Asc(cLetra) <> 84 And Asc(cLetra) <> 85 And Asc(cLetra) <> 86 And Asc(cLetra) <> 87 And Asc(cLetra) <> 88 And Asc(cLetra) <> 89 And Asc(cLetra) <> 90 And Asc(cLetra) <> 209 And Asc(cLetra) <> 199 And Asc(cLetra) <> 45 And Asc(cLetra) <> 32 And Asc(cLetra) <> 39 And Asc(cLetra) <> 180 And Asc(cLetra) <> 44 And Asc(cLetra) <> 46 Then
                prc_ValidarAlfabeticos = False
                If Not Text Is Nothing Then
                    msgTexto("El campo " & Dato & " es erróneo")
                    On Error Resume Next
                    Text.Focus()
                End If
                Exit Function
            End If
        Next i
        prc_ValidarAlfabeticos = True
    End Function
#End Region

#Region "Vista Previa Grid"
    ' Vista previa de un grid
    Public Sub prc_VistaPreviaGrid(grdAUX As Object, Optional VistaHorizontal As Boolean = False)

        ' The grid is late-bound, so any object exposing Rows.Count is accepted. A grid with one
        ' row or fewer gets the message and no wait cursor.
        If grdAUX.Rows.Count > 1 Then
            Cursor.Current = Cursors.WaitCursor
        Else
            msgTexto("No hay información para imprimir")
            Exit Sub
        End If

    End Sub

#End Region


End Module
