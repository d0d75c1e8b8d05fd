' Builds the folder tree where tax declaration files are kept and records those folder paths for
' the rest of the program. The single routine first picks a root on the system drive. It then
' creates an Informativas folder with two empty text files under the application or development
' folder. Next, with errors suppressed, it creates the root and one folder per model, grouped by
' tax (IVA, IRPF, SOCIEDADES, IGIC). Which models get folders depends on App.AplicacionActiva, and
' the resulting paths go into the module-level UbiDecl and the shared V_Telema fields, so code
' reading those fields relies on this routine having run first.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Math
Imports alnoMex_NetTxt2012.NETtxt
Imports C1.Win.C1FlexGrid

Partial Public Module Rutinas

    ''' <summary>
    ''' Only creates folders and files that are missing; existing IMPRESO.TXT and ADICIONAL.TXT keep
    ''' their content. Errors before On Error Resume Next reach the caller. After it, a folder that
    ''' cannot be created is skipped silently, and its V_Telema path still points to the missing
    ''' directory.
    ''' </summary>
    Sub prc_CreaEstructuraDeclAEAT()
        'Y creamos los directorios si no existen
        Dim bUsaSoloERP As Boolean, cUbicacionActual As String, bDirBase As Boolean
        ' sDirPath ends up holding only the drive letter of the Windows system folder; the
        ' Space(100) starting value is replaced on the next line.
        Dim sDir As String = "", sDirPath As String = Space(100)

        sDirPath = Environment.SystemDirectory
        ' Strips embedded null characters and surrounding spaces before the first character is
        ' taken, so the letter comes from the real path text.
        sDirPath = Trim(Replace(sDirPath, Chr(0), ""))
        ' For a system directory of C:\Windows\System32 this leaves "C", which the Else branch
        ' below turns into C:\AEAT\.
        sDirPath = StringExtensions.Left(sDirPath, 1)

        cUbicacionActual = Space(255)
        If Trim(Replace(cUbicacionActual, Chr(0), "")) <> "" Then
            UbiDecl = Trim(Replace(cUbicacionActual, Chr(0), ""))
            bDirBase = False
        Else
            ' UbiDecl keeps its trailing backslash because every folder name below is appended
            ' directly to it, e.g. C:\AEAT\ plus ContaSOL\ gives C:\AEAT\ContaSOL\.
            UbiDecl = sDirPath & ":\AEAT\"
            bDirBase = True
        End If

        ' The presence of Programando.ini in UbiArch switches the Informativas location to a fixed
        ' folder on drive C for each application; without it the folder goes under appPath(False).
        ' If AplicacionActiva is none of the three listed values, sDir stays empty and the paths
        ' below start with \AEAT, relative to the root of the current drive.
        If Dir(UbiArch & "\" & "Programando.ini") <> "" Then
            Select Case App.AplicacionActiva
                Case eAplicacionActual.EstimaSOL
                    sDir = "C:\EstimaSOL"
                Case eAplicacionActual.ContaSOL
                    sDir = "C:\ContaSOL"
                Case eAplicacionActual.NominaSOL
                    sDir = "C:\NominaSOL"
            End Select
        Else

            sDir = appPath(False).ToString
        End If
        ' These three steps run before error suppression is switched on, so a failure here is
        ' raised to the caller and none of the declaration folders get created.
        If Not fnc_ExisteDirectorio(sDir & "\AEAT\Informativas") Then MkDir(sDir & "\AEAT\Informativas")
        ' File.Create returns an open stream; closing it at once releases the new empty file so
        ' later code can open it. The existence check keeps an existing file from being truncated.
        If Not File.Exists(sDir & "\AEAT\Informativas\IMPRESO.TXT") Then File.Create(sDir & "\AEAT\Informativas\IMPRESO.TXT").Close()
        If Not File.Exists(sDir & "\AEAT\Informativas\ADICIONAL.TXT") Then File.Create(sDir & "\AEAT\Informativas\ADICIONAL.TXT").Close()

        ' From here on, a failing statement is skipped, execution continues with the next one, and
        ' the error is recorded in Err.
        On Error Resume Next

        ' Clears any earlier error so the test just below reflects only the Dir call on the root.
        Err.Number = 0
        'Ver si ya la hemos creado con anterioridad, para que no nos lo vuelva a preguntar
        bUsaSoloERP = (Dir(UbiDecl, vbReadOnly + vbHidden + vbSystem + vbArchive + IIf(True, vbDirectory, 0)) <> "")
        ' If looking up the root raises an error, the routine returns before creating any folder
        ' or assigning V_Telema, leaving those paths as they were.
        If Err.Number <> 0 Then
            Exit Sub
        Else
            ' The root has to exist before the program and tax folders are created beneath it.
            If Not fnc_ExisteDirectorio(UbiDecl) Then
                MkDir(UbiDecl)
                ' DoEvents after each creation lets the user interface process pending messages
                ' while the folders are made one by one.
                Application.DoEvents()
            End If
        End If

        ' Setting bDirBase to False here overrides the value chosen above. As a result, in the
        ' EstimaSOL and ContaSOL branches every IIf yields the program folder name and every path
        ' includes it, e.g. C:\AEAT\EstimaSOL\IVA\303\.
        bDirBase = False

        'Añadimos las carpetas correspondientes para el programa
        Select Case App.AplicacionActiva
            Case eAplicacionActual.EstimaSOL

                ' Creation runs from the outside in: program folder, then each tax group folder,
                ' then its numbered model folders. A new model added in the same place keeps its
                ' parent existing before the child is made.
                If bDirBase = False Then
                    If Not fnc_ExisteDirectorio(UbiDecl & "EstimaSOL\") Then
                        MkDir(UbiDecl & "EstimaSOL\")
                        Application.DoEvents()
                    End If

                End If
                ' Each check-then-create pair tests the same string that MkDir receives. A path
                ' edited in one place must be edited in both, and again in the matching V_Telema
                ' assignment below.
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\300\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\300\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\303\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\303\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\310\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\310\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\311\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\311\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\340\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\340\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\370\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\370\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\371\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\371\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\390\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\390\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\347\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\347\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\349\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\349\")
                    Application.DoEvents()
                End If

                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\110\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\110\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\111\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\111\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\115\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\115\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\130\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\130\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\131\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\131\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\180\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\180\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\190\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\190\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IGIC\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IGIC\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IGIC\420\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IGIC\420\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IGIC\415\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IGIC\415\")
                    Application.DoEvents()
                End If

                ' This 415 folder is created under the application folder rather than under
                ' UbiDecl, and its path is not stored anywhere. V_415 below points to the copy
                ' under UbiDecl.
                If Not fnc_ExisteDirectorio(appPath(False).ToString & "\AEAT\IGIC\415\") Then
                    MkDir(appPath(False).ToString & "\AEAT\IGIC\415\")
                    Application.DoEvents()
                End If

                ' Stores the same strings used to create the folders, each ending in a backslash
                ' so callers can append a file name. EstimaSOL assigns 19 paths; V_202 and V_140
                ' are not assigned here and keep whatever value they already had.
                With V_Telema
                    .V_300 = UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\300\"
                    .v_303 = UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\303\"
                    .v_310 = UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\310\"
                    .v_311 = UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\311\"
                    .v_340 = UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\340\"
                    .v_370 = UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\370\"
                    .v_371 = UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\371\"
                    .V_390 = UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\390\"
                    .V_347 = UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\347\"
                    .V_349 = UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IVA\349\"
                    .V_110 = UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\110\"
                    .V_111 = UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\111\"
                    .V_115 = UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\115\"
                    .V_130 = UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\130\"
                    .V_131 = UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\131\"
                    .V_180 = UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\180\"
                    .V_190 = UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IRPF\190\"
                    .V_420 = UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IGIC\420\"
                    .V_415 = UbiDecl & IIf(bDirBase = False, "EstimaSOL\", "") & "IGIC\415\"
                End With
            ' ContaSOL differs from EstimaSOL in creating SOCIEDADES\202\ and IVA\140\, and in
            ' omitting IVA 310, 311, 370 and 371 and IRPF 131. It also has no extra folder under
            ' the application path.
            Case eAplicacionActual.ContaSOL
                If bDirBase = False Then
                    If Not fnc_ExisteDirectorio(UbiDecl & "ContaSOL\") Then
                        MkDir(UbiDecl & "ContaSOL\")
                        Application.DoEvents()
                    End If
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\300\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\300\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\303\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\303\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\340\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\340\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\390\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\390\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\347\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\347\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\349\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\349\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\140\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\140\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\110\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\110\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\111\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\111\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\115\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\115\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\130\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\130\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\180\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\180\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\190\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\190\")
                    Application.DoEvents()
                End If
                ' SOCIEDADES is a tax group only ContaSOL creates; it holds the single 202 model
                ' folder.
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "SOCIEDADES\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "SOCIEDADES\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "SOCIEDADES\202\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "SOCIEDADES\202\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IGIC\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IGIC\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IGIC\420\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IGIC\420\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IGIC\415\") Then
                    MkDir(UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IGIC\415\")
                    Application.DoEvents()
                End If
                ' Sixteen paths are assigned for ContaSOL, including V_202 and V_140. v_310,
                ' v_311, v_370, v_371 and V_131 are left with their previous values.
                With V_Telema
                    .V_300 = UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\300\"
                    .v_303 = UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\303\"
                    .v_340 = UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\340\"
                    .V_390 = UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\390\"
                    .V_347 = UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\347\"
                    .V_349 = UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\349\"
                    .V_110 = UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\110\"
                    .V_111 = UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\111\"
                    .V_115 = UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\115\"
                    .V_130 = UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\130\"
                    .V_180 = UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\180\"
                    .V_190 = UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IRPF\190\"
                    .V_202 = UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "SOCIEDADES\202\"
                    .V_420 = UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IGIC\420\"
                    .V_415 = UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IGIC\415\"
                    .V_140 = UbiDecl & IIf(bDirBase = False, "ContaSOL\", "") & "IVA\140\"
                End With
            ' NominaSOL neither adds a program folder nor reads bDirBase, so its folders sit
            ' directly under the root, e.g. C:\AEAT\IRPF\110\. Only the IRPF group and its 110,
            ' 111 and 190 models are created.
            Case eAplicacionActual.NominaSOL

                If Not fnc_ExisteDirectorio(UbiDecl & "IRPF\") Then
                    MkDir(UbiDecl & "IRPF\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & "IRPF\110\") Then
                    MkDir(UbiDecl & "IRPF\110\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & "IRPF\111\") Then
                    MkDir(UbiDecl & "IRPF\111\")
                    Application.DoEvents()
                End If
                If Not fnc_ExisteDirectorio(UbiDecl & "IRPF\190\") Then
                    MkDir(UbiDecl & "IRPF\190\")
                    Application.DoEvents()
                End If

                ' Only V_110, V_111 and V_190 are set for NominaSOL; every other V_Telema path
                ' keeps its prior value, so code for other models must not rely on them after this
                ' branch.
                With V_Telema
                    .V_110 = UbiDecl & "IRPF\110\"
                    .V_111 = UbiDecl & "IRPF\111\"
                    .V_190 = UbiDecl & "IRPF\190\"
                End With


        End Select

    End Sub




End Module
