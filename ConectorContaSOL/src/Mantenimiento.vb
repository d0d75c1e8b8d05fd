Imports System.Text
Imports DraraVel.Mensajes

''' <summary>
''' Routes database operations to one of three backends: the SQL Server class when Sesion.Online is
''' set, otherwise the Access class, or the MDB class for some calls when the location contains
''' ".MDB". Statements written in Access syntax go through fnc_NormalizarSQL on the SQL Server path
''' only, so the Access backends receive the text exactly as the caller wrote it. Beyond routing,
''' the class builds keyset-paged SELECT statements, adds up customer pending and risk amounts,
''' finds free numeric codes, and escapes text for SQL literals. Single-record writes and both
''' delete methods then call prc_ActualizarResumen, which the shared V_SuspendeActualizarResumen
''' flag can short-circuit. Transactions need IniciaTransaccion before the writes and FinTransaccion
''' after them, both on the same backend.
''' </summary>
Public Class Mantenimiento

#Region "Constantes"
    ''' <summary>
    ''' One value is shared by every caller. While it is True, prc_ActualizarResumen returns at
    ''' once. A caller that sets it around a batch of writes must set it back to False afterwards,
    ''' or every later write skips that step as well.
    ''' </summary>
    Public Shared V_SuspendeActualizarResumen As Boolean = False
#End Region

#Region "Tablas"
    ''' <summary>
    ''' The backend rule used throughout the class: Online picks SQL Server. Otherwise, ".MDB" found
    ''' after the first character picks the MDB class. IndexOf is case-sensitive, so a location
    ''' ending in ".mdb" in lower case goes to MantenimientoAccess.
    ''' </summary>
    Public Shared Function fnc_ConexionAbierta(Ubicacion As String) As Boolean
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.fnc_ConexionAbierta(Ubicacion)
        Else
            If Ubicacion.IndexOf(".MDB") > 0 Then
                Return MantenimientoAccessMDB.fnc_ConexionAbierta(Ubicacion)
            Else
                Return MantenimientoAccess.fnc_ConexionAbierta(Ubicacion)
            End If
        End If
    End Function

    ''' <summary>
    ''' This follows the same three-way rule as fnc_ConexionAbierta. Only the SQL Server call
    ''' receives the extra argument 1; the two Access classes take the location alone.
    ''' </summary>
    Public Shared Function fnc_AbreConexionBBDD(Ubicacion As String) As Boolean
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.fnc_AbreConexionBBDD(Ubicacion, 1)
        Else
            If Ubicacion.IndexOf(".MDB") > 0 Then
                Return MantenimientoAccessMDB.fnc_AbreConexionBBDD(Ubicacion)
            Else
                Return MantenimientoAccess.fnc_AbreConexionBBDD(Ubicacion)
            End If
        End If
    End Function

    ''' <summary>
    ''' No location is passed, and there is no MDB branch, so offline the connection is always
    ''' closed through MantenimientoAccess with False passed through.
    ''' </summary>
    Public Shared Function fnc_CierraConexion() As Boolean
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.fnc_CierraConexion(False)
        Else
            Return MantenimientoAccess.fnc_CierraConexion(False)
        End If
    End Function

    ''' <summary>
    ''' Se carga el diccionario con los registros de una tabla concreta de configuraciones según los campos indicados.
    ''' </summary>
    ''' <param name="Campos">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Ubicacion">Ubicación de la Base de Datos.</param>
    Public Shared Function prc_LeerConfiguraciones(Campos As String, Ubicacion As String) As Collection
        ' The shorter overloads pad the missing field-name slots with empty strings. They forward,
        ' directly or through the five-name version, so both backends always receive six names
        ' plus the location.
        Return prc_LeerConfiguraciones(Campos, "", "", "", "", "", Ubicacion)
    End Function

    ''' <summary>
    ''' Se carga el diccionario con los registros de una tabla concreta de configuraciones según los campos indicados.
    ''' </summary>
    ''' <param name="Campos">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Campos2">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Ubicacion">Ubicación de la Base de Datos.</param>
    Public Shared Function prc_LeerConfiguraciones(Campos As String, Campos2 As String, Ubicacion As String) As Collection
        ' Six arguments resolve to the five-name overload, which supplies the sixth empty name
        ' itself.
        Return prc_LeerConfiguraciones(Campos, Campos2, "", "", "", Ubicacion)
    End Function

    ''' <summary>
    ''' Se carga el diccionario con los registros de una tabla concreta de configuraciones según los campos indicados.
    ''' </summary>
    ''' <param name="Campos">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Campos2">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Campos3">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Ubicacion">Ubicación de la Base de Datos.</param>
    Public Shared Function prc_LeerConfiguraciones(Campos As String, Campos2 As String, Campos3 As String, Ubicacion As String) As Collection
        Return prc_LeerConfiguraciones(Campos, Campos2, Campos3, "", "", "", Ubicacion)
    End Function

    ''' <summary>
    ''' Se carga el diccionario con los registros de una tabla concreta de configuraciones según los campos indicados.
    ''' </summary>
    ''' <param name="Campos">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Campos2">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Campos3">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Campos4">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Ubicacion">Ubicación de la Base de Datos.</param>
    Public Shared Function prc_LeerConfiguraciones(Campos As String, Campos2 As String, Campos3 As String, Campos4 As String, Ubicacion As String) As Collection
        Return prc_LeerConfiguraciones(Campos, Campos2, Campos3, Campos4, "", "", Ubicacion)
    End Function

    ''' <summary>
    ''' Se carga el diccionario con los registros de una tabla concreta de configuraciones según los campos indicados.
    ''' </summary>
    ''' <param name="Campos">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Campos2">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Campos3">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Campos4">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Campos5">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Ubicacion">Ubicación de la Base de Datos.</param>
    Public Shared Function prc_LeerConfiguraciones(Campos As String, Campos2 As String, Campos3 As String, Campos4 As String, Campos5 As String, Ubicacion As String) As Collection
        ' The five-name version adds an empty sixth name before calling either backend; neither of
        ' these methods has an MDB branch.
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.prc_LeerConfiguraciones(Campos, Campos2, Campos3, Campos4, Campos5, "", Ubicacion)
        Else
            Return MantenimientoAccess.prc_LeerConfiguraciones(Campos, Campos2, Campos3, Campos4, Campos5, "", Ubicacion)
        End If
    End Function

    ''' <summary>
    ''' Se carga el diccionario con los registros de una tabla concreta de configuraciones según los campos indicados.
    ''' </summary>
    ''' <param name="Campos">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Campos2">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Campos3">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Campos4">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Campos5">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Campos6">Nombre de campos que se van a cargar de la tabla.</param>
    ''' <param name="Ubicacion">Ubicación de la Base de Datos.</param>
    Public Shared Function prc_LeerConfiguraciones(Campos As String, Campos2 As String, Campos3 As String, Campos4 As String, Campos5 As String, Campos6 As String, Ubicacion As String) As Collection
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.prc_LeerConfiguraciones(Campos, Campos2, Campos3, Campos4, Campos5, Campos6, Ubicacion)
        Else
            Return MantenimientoAccess.prc_LeerConfiguraciones(Campos, Campos2, Campos3, Campos4, Campos5, Campos6, Ubicacion)
        End If
    End Function

    ''' <summary>
    ''' The Collection of configuration values is handed to the backend unchanged; the Boolean
    ''' result comes from that backend.
    ''' </summary>
    Public Shared Function prc_GrabarConfiguraciones(Tabla As Collection, Ubicacion As String) As Boolean
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.prc_GrabarConfiguraciones(Tabla, Ubicacion)
        Else
            Return MantenimientoAccess.prc_GrabarConfiguraciones(Tabla, Ubicacion)
        End If
    End Function

    ''' <summary>
    ''' Only the SQL Server branch rewrites the statement with fnc_NormalizarSQL, so callers write
    ''' Access syntax either way. DevolverNulos defaults to True here but to False in CargaTablaMI1
    ''' and LeerRegSel.
    ''' </summary>
    Public Shared Function CargaTabla(ByVal Seleccion As String, Ubicacion As String, Optional IndiceTabla As String = "", Optional DevolverNulos As Boolean = True) As Collection
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.CargaTabla(fnc_NormalizarSQL(Seleccion), Ubicacion, IndiceTabla, DevolverNulos)
        Else
            If Ubicacion.IndexOf(".MDB") > 0 Then
                Return MantenimientoAccessMDB.CargaTabla(Seleccion, Ubicacion, IndiceTabla, DevolverNulos)
            Else
                ' A test switch echoes the statement to Debug output on this Access path only; it
                ' does not change what is executed.
                If v_PruebaDalmero Then Debug.Print(Seleccion)
                Return MantenimientoAccess.CargaTabla(Seleccion, Ubicacion, IndiceTabla, DevolverNulos)
            End If
        End If
    End Function

    ''' <summary>
    ''' Offline, this always goes to MantenimientoAccess; unlike CargaTabla, it has no MDB branch.
    ''' </summary>
    Public Shared Function CargaTablaMI1(ByVal Seleccion As String, Ubicacion As String, Optional IndiceTabla As String = "", Optional DevolverNulos As Boolean = False) As Collection
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.CargaTablaMI1(fnc_NormalizarSQL(Seleccion), Ubicacion, IndiceTabla)
        Else
            If v_PruebaDalmero Then Debug.Print(Seleccion)
            Return MantenimientoAccess.CargaTablaMI1(Seleccion, Ubicacion, IndiceTabla)
        End If
    End Function

    ''' <summary>
    ''' This always uses the Access backend, whatever the value of Sesion.Online.
    ''' </summary>
    Public Shared Function CopiaModelosImpresion(ByVal Ubicacion As String, ByVal ModelosSobrantes() As String, ByVal NombreAplicacion As String) As Boolean
        Return MantenimientoAccess.fnc_CopiaModelosImpresion(Ubicacion, ModelosSobrantes, NombreAplicacion)
    End Function

    ''' <summary>
    ''' Each ExisteCodigo overload pads its unused pairs with an empty name and the value 0, up to
    ''' six pairs. The Object it returns is whatever the chosen backend returns.
    ''' </summary>
    Public Shared Function ExisteCodigo(Tabla As String, ByVal Ubicacion As String, ByVal NomCampo As String, ByVal ValCampo As Object) As Object
        Return ExisteCodigo(Tabla, Ubicacion, NomCampo, ValCampo, "", 0, "", 0, "", 0, "", 0, "", 0)
    End Function

    Public Shared Function ExisteCodigo(ByVal Tabla As String, ByVal Ubicacion As String, ByVal NomCampo As String, ByVal ValCampo As Object, ByVal NomCampo2 As String, ByVal ValCampo2 As Object) As Object
        Return ExisteCodigo(Tabla, Ubicacion, NomCampo, ValCampo, NomCampo2, ValCampo2, "", 0, "", 0, "", 0, "", 0)
    End Function

    Public Shared Function ExisteCodigo(ByVal Tabla As String, ByVal Ubicacion As String, ByVal NomCampo As String, ByVal ValCampo As Object, ByVal NomCampo2 As String, ByVal ValCampo2 As Object, ByVal NomCampo3 As String, ByVal ValCampo3 As Object) As Object
        Return ExisteCodigo(Tabla, Ubicacion, NomCampo, ValCampo, NomCampo2, ValCampo2, NomCampo3, ValCampo3, "", 0, "", 0, "", 0)
    End Function

    Public Shared Function ExisteCodigo(ByVal Tabla As String, ByVal Ubicacion As String, ByVal NomCampo As String, ByVal ValCampo As Object, ByVal NomCampo2 As String, ByVal ValCampo2 As Object,
                                         ByVal NomCampo3 As String, ByVal ValCampo3 As Object, ByVal NomCampo4 As String, ByVal ValCampo4 As Object) As Object
        Return ExisteCodigo(Tabla, Ubicacion, NomCampo, ValCampo, NomCampo2, ValCampo2, NomCampo3, ValCampo3, NomCampo4, ValCampo4, "", 0, "", 0)
    End Function

    Public Shared Function ExisteCodigo(ByVal Tabla As String, ByVal Ubicacion As String, ByVal NomCampo As String, ByVal ValCampo As Object, ByVal NomCampo2 As String, ByVal ValCampo2 As Object,
                                                        ByVal NomCampo3 As String, ByVal ValCampo3 As Object, ByVal NomCampo4 As String, ByVal ValCampo4 As Object, ByVal NomCampo5 As String, ByVal ValCampo5 As Object) As Object
        Return ExisteCodigo(Tabla, Ubicacion, NomCampo, ValCampo, NomCampo2, ValCampo2, NomCampo3, ValCampo3, NomCampo4, ValCampo4, NomCampo5, ValCampo5, "", 0)
    End Function

    ''' <summary>
    ''' Se comprueba si en una tabla existe el valor en el campo indicado
    ''' </summary>
    ''' <param name="Tabla">Tabla</param>
    ''' <param name="Ubicacion">Ubicación de la tabla</param>
    ''' <param name="NomCampo">Nombre del campo</param>
    ''' <param name="ValCampo">Valor del campo</param>
    Public Shared Function ExisteCodigo(ByVal Tabla As String, ByVal Ubicacion As String, ByVal NomCampo As String, ByVal ValCampo As Object, ByVal NomCampo2 As String, ByVal ValCampo2 As Object,
                                         ByVal NomCampo3 As String, ByVal ValCampo3 As Object, ByVal NomCampo4 As String, ByVal ValCampo4 As Object, ByVal NomCampo5 As String, ByVal ValCampo5 As Object, ByVal NomCampo6 As String, ByVal ValCampo6 As Object) As Object
        ' Only the Online flag is checked here, so an MDB location offline is still handled by
        ' MantenimientoAccess.
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.ExisteCodigo(Tabla, Ubicacion, NomCampo, ValCampo, NomCampo2, ValCampo2, NomCampo3, ValCampo3, NomCampo4, ValCampo4, NomCampo5, ValCampo5, NomCampo6, ValCampo6)
        Else
            Return MantenimientoAccess.ExisteCodigo(Tabla, Ubicacion, NomCampo, ValCampo, NomCampo2, ValCampo2, NomCampo3, ValCampo3, NomCampo4, ValCampo4, NomCampo5, ValCampo5, NomCampo6, ValCampo6)
        End If
    End Function

    ''' <summary>
    ''' Converts Access-dialect SQL to SQL Server syntax through a fixed sequence of text rewrites:
    ''' keyword swaps, then date functions, then qualified DELETE, then single-argument ISNULL, then
    ''' the FIRST / ! / # / LAST markers. It is called only on the Online paths of this class, so
    ''' the Access backends never see its output.
    ''' </summary>
    Public Shared Function fnc_NormalizarSQL(Seleccion As String) As String
        Dim rx As New System.Text.RegularExpressions.Regex("")
        Dim Sql As String = Seleccion

        ' "DELETE * FROM T" becomes "DELETE FROM T", and DISTINCTROW becomes DISTINCT. These two
        ' String.Replace calls are case-sensitive, unlike the regular-expression rewrites that
        ' follow.
        Sql = Sql.Replace("DELETE *", "DELETE")
        Sql = Sql.Replace("DISTINCTROW", "DISTINCT")


        ' Access DATE() becomes CONVERT (date, GETDATE()), giving today's date without the time.
        ' The match ignores case.
        Sql = System.Text.RegularExpressions.Regex.Replace(Sql, "DATE\(\)", "CONVERT (date, GETDATE())", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

        ' Access expects the interval quoted and SQL Server expects it bare, so DATEADD('yyyy', 1,
        ' F) becomes DATEADD(YYYY, 1, F); DATEDIFF gets the same treatment.
        Sql = System.Text.RegularExpressions.Regex.Replace(Sql, "DATEADD\('YYYY',", "DATEADD(YYYY,", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        Sql = System.Text.RegularExpressions.Regex.Replace(Sql, "DATEDIFF\('YYYY',", "DATEDIFF(YYYY,", System.Text.RegularExpressions.RegexOptions.IgnoreCase)


        ' DELETE a.* FROM tablas a WHERE condición SQLServer da fallos
        ' Si sólo hay una tabla substituimos el borrado por DELETE FROM tabla WHERE condición
        If Mid(Sql, 1, 7).ToUpper = "DELETE " Then
            ' Mid is 1-based, and characters 13 to 20 read ".* FROM " only when the name before
            ' ".*" is five characters long. For example, "DELETE F_ALB.* FROM F_ALB WHERE X=1"
            ' becomes "DELETE F_ALB FROM F_ALB WHERE X=1". Other lengths are left as they are.
            If Mid(Sql, 13, 8).ToUpper = ".* FROM " Then Sql = System.Text.RegularExpressions.Regex.Replace(Sql, "\.\* FROM ", " FROM ", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        End If

        ' These two positions hold the opening match and its closing character. The marker pass
        ' further down reuses both variables.
        Dim IndAChar As Integer = 0
        Dim IndCChar As Integer = 0
        ' Empezamos y acabamos buscando la llamada a ISNULL(
        Do
            ' The search runs on an upper-cased copy, so "isnull(" also matches. Each pass starts
            ' from IndAChar, so text already handled is not scanned again.
            IndAChar = Sql.ToUpper.IndexOf("ISNULL(", IndAChar)

            If IndAChar = -1 Then Exit Do

            IndCChar = Sql.IndexOf(")", IndAChar)

            ' The text between "ISNULL(" (seven characters) and the first following ")" is split
            ' on commas. The split tells the one-argument Access form apart from the two-argument
            ' SQL Server form.
            Dim NomCampoISNULL As String = Sql.Substring(IndAChar + 7, IndCChar - IndAChar - 7)
            Dim c() As String = NomCampoISNULL.Split(",")

            ' Sólo acepto funciones ISNULL con un campo
            If IndCChar <> 0 And c.Length = 1 Then
                ' For example, "WHERE ISNULL(FECFAC) AND X=1" becomes "WHERE FECFAC IS NULL AND
                ' X=1". Two-argument calls, such as those fnc_IsNullSQL builds online, are left
                ' untouched. The IIf keeps Substring from running past the end when ")" is the
                ' last character.
                Sql = Sql.Substring(0, IndAChar) + Sql.Substring(IndAChar + 7, IndCChar - IndAChar - 7) + " IS NULL" & IIf(IndCChar < Sql.Length - 1, Sql.Substring(IndCChar + 1), "")
            End If
            ' The rewrite removes eight characters ("ISNULL(" and ")") and adds eight (" IS
            ' NULL"), so the text after the match keeps its positions. The search can therefore
            ' resume at the old closing index.
            IndAChar = IndCChar
        Loop

        ' These four arrays are read in parallel by index: the Access token, its SQL Server
        ' replacement, the closing text to search for, and the closing text to write. FIRST(
        ' becomes MIN(, ! becomes ., #…# becomes a date literal, and LAST( becomes MAX(.
        Dim ArrayAccess() As String = {"FIRST(", "!", "#", "LAST("}
        Dim ArraySQLServer() As String = {"MIN(", ".", "'", "MAX("}
        Dim ArraySQLServerCierreA() As String = {")", "", "#", ")"}
        Dim ArraySQLServerCierre() As String = {")", "", "'", ")"}


        ' Comprobamos si se utilizan funciones especiales
        For i As Integer = 0 To ArrayAccess.Count - 1
            IndAChar = 0
            IndCChar = 0
            Do
                ' IndexOf throws when the start index is past the end of the string, so the loop
                ' stops before that can happen.
                If IndAChar > Sql.Length Then Exit Do

                IndAChar = Sql.ToUpper.IndexOf(ArrayAccess(i), IndAChar)

                If IndAChar = -1 Then Exit Do

                ' The "!" entry has no closing text, so its match is the single character itself.
                ' Every other entry looks for its closing token after the opening one.
                If ArraySQLServerCierre(i) <> "" Then
                    IndCChar = Sql.ToUpper.IndexOf(ArraySQLServerCierreA(i), IndAChar + 1)
                Else
                    IndCChar = IndAChar + ArrayAccess(i).Length
                End If

                If IndCChar <> -1 Then
                    ' Index 2 is the "#" entry. The text between the two # characters is parsed
                    ' with CDate under the current culture and written back through
                    ' FormatoSQL(True). The second # is skipped because the closing text for this
                    ' entry is not empty.
                    If i = 2 Then
                        Try
                            Dim FechaJuliana As Date = CDate(Sql.Substring(IndAChar + ArrayAccess(i).Length, IndCChar - IndAChar - ArrayAccess(i).Length))
                            Sql = Sql.Substring(0, IndAChar) + FechaJuliana.FormatoSQL(True) & IIf(IndCChar < Sql.Length - 1, Sql.Substring(IndCChar + IIf(ArraySQLServerCierre(i).Length > 0, 1, 0)), "")
                        Catch ex As Exception
                            ' An unparsable date leaves Sql unchanged and ends the "#" pass only;
                            ' the LAST( entry is still processed afterwards.
                            Sql = Sql
                            Exit Do
                        End Try
                    Else
                        ' For example, "SELECT FIRST(PRECIO) FROM T" is rebuilt as prefix + "MIN("
                        ' + "PRECIO" + ")" + the text after the old ")". For "F_ALB!CODALB",
                        ' IndCChar is IndAChar + 1, the inner text is empty and nothing is
                        ' skipped, which gives "F_ALB.CODALB".
                        Sql = Sql.Substring(0, IndAChar) + ArraySQLServer(i) & Sql.Substring(IndAChar + ArrayAccess(i).Length, IndCChar - IndAChar - ArrayAccess(i).Length) & ArraySQLServerCierre(i) & IIf(IndCChar < Sql.Length - 1, Sql.Substring(IndCChar + IIf(ArraySQLServerCierre(i).Length > 0, 1, 0)), "")
                    End If
                Else
                    Exit Do
                End If
                ' Scanning resumes from the old closing index. The replacements are no longer than
                ' the tokens they replace, so no unprocessed text is skipped.
                IndAChar = IndCChar

            Loop While True
        Next

        ' Normalizamos el nombre de los campos
        Sql = fnc_NormalizarNombreCampos(Sql)

        Return Sql
    End Function

    ''' <summary>
    ''' Returns the statement unchanged, so field names reach SQL Server exactly as written.
    ''' </summary>
    Private Shared Function fnc_NormalizarNombreCampos(Seleccion As String) As String
        Return Seleccion
    End Function

    ''' <summary>
    ''' This reads one record. Callers in this class check Count &gt; 0 before reading keys and use
    ''' IsDBNull on aggregate columns, because SUM over no rows comes back as a null.
    ''' </summary>
    Public Shared Function LeerRegSel(ByVal Seleccion As String, ByVal Ubicacion As String, Optional DevolverNulos As Boolean = False) As Collection
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.LeerRegSel(fnc_NormalizarSQL(Seleccion), Ubicacion, DevolverNulos)
        Else
            If v_PruebaDalmero Then Debug.Print(Seleccion)
            Return MantenimientoAccess.LeerRegSel(Seleccion, Ubicacion, DevolverNulos)
        End If
    End Function

    ''' <summary>
    ''' This routes the same way as LeerRegSel, without the null option; the statement is normalised
    ''' only on the Online path.
    ''' </summary>
    Public Shared Function LeerRegSelFicha(ByVal Seleccion As String, ByVal Ubicacion As String) As Collection
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.LeerRegSelFicha(fnc_NormalizarSQL(Seleccion), Ubicacion)
        Else
            If v_PruebaDalmero Then Debug.Print(Seleccion)
            Return MantenimientoAccess.LeerRegSelFicha(Seleccion, Ubicacion)
        End If
    End Function

#End Region

#Region "Manipulación de registros"
    ''' <summary>
    ''' Campos is an alternating list of field name and value; a caller can pass a ready array such
    ''' as {"CODUSU", code}, and it is forwarded as one array.
    ''' </summary>
    Public Shared Function LeerRegistroNuevo(Tabla As String, ByVal Ubicacion As String, ByVal ParamArray Campos() As Object) As Collection

        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.LeerRegistroNuevo(Tabla, Ubicacion, Campos)
        Else
            If VariablesGenerales.v_PruebaDalmero Then Debug.Print(Tabla)
            Return MantenimientoAccess.LeerRegistroNuevo(Tabla, Ubicacion, Campos)
        End If
    End Function

    'Permite insertar o modificar un registro en una tabla
    Public Shared Function EscribirRegistroNuevo(ByVal Tabla As String, ByVal Registro As Collection, ByVal Accion As Integer, ByVal Ubicacion As String, ByVal CodAut As Boolean, ByVal NomCampo As String, ByRef ValCampo As Object) As Boolean
        ' The one-key overload pads the other five keys with empty names and 0. Key values are
        ' passed ByRef all the way through, so anything the backend assigns to them reaches the
        ' caller's variables.
        Return EscribirRegistroNuevo(Tabla, Registro, Accion, Ubicacion, CodAut, NomCampo, ValCampo, "", 0, "", 0, "", 0, "", 0, "", 0)
    End Function

    Public Shared Function EscribirRegistroNuevo(ByVal Tabla As String, ByVal Registro As Collection, ByVal Accion As Integer, ByVal Ubicacion As String, ByVal CodAut As Boolean, ByVal NomCampo As String, ByRef ValCampo As Object, ByVal NomCampo2 As String, ByRef ValCampo2 As Object) As Boolean
        Return EscribirRegistroNuevo(Tabla, Registro, Accion, Ubicacion, CodAut, NomCampo, ValCampo, NomCampo2, ValCampo2, "", 0, "", 0, "", 0, "", 0)
    End Function

    Public Shared Function EscribirRegistroNuevo(ByVal Tabla As String, ByVal Registro As Collection, ByVal Accion As Integer, ByVal Ubicacion As String, ByVal CodAut As Boolean,
                                                ByVal NomCampo As String, ByRef ValCampo As Object, ByVal NomCampo2 As String, ByRef ValCampo2 As Object,
                                                ByVal NomCampo3 As String, ByRef ValCampo3 As Object) As Boolean
        Return EscribirRegistroNuevo(Tabla, Registro, Accion, Ubicacion, CodAut, NomCampo, ValCampo, NomCampo2, ValCampo2, NomCampo3, ValCampo3, "", 0, "", 0, "", 0)
    End Function

    Public Shared Function EscribirRegistroNuevo(ByVal Tabla As String, ByVal Registro As Collection, ByVal Accion As Integer, ByVal Ubicacion As String, ByVal CodAut As Boolean,
                                                ByVal NomCampo As String, ByRef ValCampo As Object, ByVal NomCampo2 As String, ByRef ValCampo2 As Object,
                                                ByVal NomCampo3 As String, ByRef ValCampo3 As Object, ByVal NomCampo4 As String, ByRef ValCampo4 As Object) As Boolean
        Return EscribirRegistroNuevo(Tabla, Registro, Accion, Ubicacion, CodAut, NomCampo, ValCampo, NomCampo2, ValCampo2, NomCampo3, ValCampo3, NomCampo4, ValCampo4, "", 0, "", 0)
    End Function

    Public Shared Function EscribirRegistroNuevo(ByVal Tabla As String, ByVal Registro As Collection, ByVal Accion As Integer, ByVal Ubicacion As String, ByVal CodAut As Boolean,
                                                ByVal NomCampo As String, ByRef ValCampo As Object, ByVal NomCampo2 As String, ByRef ValCampo2 As Object,
                                                ByVal NomCampo3 As String, ByRef ValCampo3 As Object, ByVal NomCampo4 As String, ByRef ValCampo4 As Object,
                                                ByVal NomCampo5 As String, ByRef ValCampo5 As Object) As Boolean
        Return EscribirRegistroNuevo(Tabla, Registro, Accion, Ubicacion, CodAut, NomCampo, ValCampo, NomCampo2, ValCampo2, NomCampo3, ValCampo3, NomCampo4, ValCampo4, NomCampo5, ValCampo5, "", 0)
    End Function

    Public Shared Function EscribirRegistroNuevo(ByVal Tabla As String, ByVal Registro As Collection, ByVal Accion As Integer, ByVal Ubicacion As String, ByVal CodAut As Boolean,
                                                ByVal NomCampo As String, ByRef ValCampo As Object, ByVal NomCampo2 As String, ByRef ValCampo2 As Object,
                                                ByVal NomCampo3 As String, ByRef ValCampo3 As Object, ByVal NomCampo4 As String, ByRef ValCampo4 As Object,
                                                ByVal NomCampo5 As String, ByRef ValCampo5 As Object, ByVal NomCampo6 As String, ByRef ValCampo6 As Object) As Boolean

        Dim ReturnValue As Boolean = False

        ' Both backends get the same arguments, except that the Access call receives an additional
        ' final -1.
        If VariablesGenerales.Sesion.Online Then
            ReturnValue = MantenimientoSQLServer.EscribirRegistroNuevo(Tabla, Registro, Accion, Ubicacion, CodAut, NomCampo, ValCampo, NomCampo2, ValCampo2, NomCampo3, ValCampo3, NomCampo4, ValCampo4, NomCampo5,
                                            ValCampo5, NomCampo6, ValCampo6)
        Else
            ReturnValue = MantenimientoAccess.EscribirRegistroNuevo(Tabla, Registro, Accion, Ubicacion, CodAut, NomCampo, ValCampo, NomCampo2, ValCampo2, NomCampo3, ValCampo3, NomCampo4, ValCampo4, NomCampo5,
                                            ValCampo5, NomCampo6, ValCampo6, -1)
        End If

        ' The summary step runs only after a successful write; the delete methods run it whatever
        ' their result.
        If ReturnValue Then prc_ActualizarResumen(Tabla)

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Offline, this overload does not call Access directly. It forwards to the seven-parameter
    ''' overload with no label text and no callback, and that overload then calls
    ''' MantenimientoAccess.
    ''' </summary>
    Public Shared Function EscribirRegistrosNuevosSobreescribiendo(ByVal Tabla As String, ByVal Registros As Collection, ByVal Ubicacion As String, barAUX As ProgressBar, ByVal ParamArray Campos() As String) As Boolean
        Dim ReturnValue As Boolean = False

        If VariablesGenerales.Sesion.Online Then
            ReturnValue = MantenimientoSQLServer.EscribirRegistrosNuevosSobreescribiendo(Tabla, Registros, Ubicacion, barAUX, Nothing, Nothing, Campos)
        Else
            ReturnValue = EscribirRegistrosNuevosSobreescribiendo(Tabla, Registros, Ubicacion, barAUX, Nothing, Nothing, Campos)
        End If

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Campos here is a list of field names, not name/value pairs. The label text and the callback
    ''' are passed through so the backend can report progress.
    ''' </summary>
    Public Shared Function EscribirRegistrosNuevosSobreescribiendo(ByVal Tabla As String, ByVal Registros As Collection, ByVal Ubicacion As String, barAUX As ProgressBar, EtiquetaInformativa As String, InsertarTextoLblFIC As Set_lblFICTextCallback, ByVal ParamArray Campos() As String) As Boolean
        Dim ReturnValue As Boolean = False

        If VariablesGenerales.Sesion.Online Then
            ReturnValue = MantenimientoSQLServer.EscribirRegistrosNuevosSobreescribiendo(Tabla, Registros, Ubicacion, barAUX, EtiquetaInformativa, InsertarTextoLblFIC, Campos)
        Else
            ReturnValue = MantenimientoAccess.EscribirRegistrosNuevosSobreescribiendo(Tabla, Registros, Ubicacion, barAUX, EtiquetaInformativa, InsertarTextoLblFIC, Campos)
        End If

        Return ReturnValue
    End Function
#End Region

#Region "Transacciones"
    ''' <summary>
    ''' Each call reads Sesion.Online again. That flag must not change between IniciaTransaccion and
    ''' FinTransaccion, or the end call reaches a backend that never opened the transaction.
    ''' </summary>
    Public Shared Function IniciaTransaccion(Ubicacion As String) As Boolean
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.IniciaTransaccion(Ubicacion)
        Else
            Return MantenimientoAccess.IniciaTransaccion(Ubicacion)
        End If
    End Function

    ''' <summary>
    ''' CierraConexion defaults to True, so the connection is closed after the transaction ends
    ''' unless the caller passes False.
    ''' </summary>
    Public Shared Function FinTransaccion(ConfirmaTransaccion As Boolean, Optional CierraConexion As Boolean = True) As Boolean
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.FinTransaccion(ConfirmaTransaccion, CierraConexion)
        Else
            Return MantenimientoAccess.FinTransaccion(ConfirmaTransaccion, CierraConexion)
        End If
    End Function
#End Region


#Region "No controlados en SQLServer"
    ''' <summary>
    ''' prc_ActualizarResumen runs even when the delete fails, and it receives the table name.
    ''' </summary>
    Public Shared Function BorrarRegistroNuevo(Tabla As String, ByVal Ubicacion As String, ByVal ParamArray Campos() As Object) As Boolean
        Dim ReturnValue As Boolean = False

        If VariablesGenerales.Sesion.Online Then
            ReturnValue = MantenimientoSQLServer.BorrarRegistroNuevo(Tabla, Ubicacion, Campos)
        Else
            ReturnValue = MantenimientoAccess.BorrarRegistroNuevo(Tabla, Ubicacion, Campos)
        End If

        prc_ActualizarResumen(Tabla)

        Return ReturnValue
    End Function

    ''' <summary>
    ''' The three overloads differ only in whether a Delete text is supplied (empty here) and
    ''' whether a label text and callback are passed. Neither backend call is followed by the
    ''' summary step.
    ''' </summary>
    Public Shared Function EscribirRegistrosNuevos(Tabla As String, Registro As Collection, Ubicacion As String) As Boolean
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.EscribirRegistrosNuevos("", Tabla, Registro, Ubicacion, "", Nothing)
        Else
            Return MantenimientoAccess.EscribirRegistrosNuevos("", Tabla, Registro, Ubicacion, "", Nothing)
        End If
    End Function

    Public Shared Function EscribirRegistrosNuevos(Delete As String, Tabla As String, Registro As Collection, Ubicacion As String) As Boolean
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.EscribirRegistrosNuevos(Delete, Tabla, Registro, Ubicacion, "", Nothing)
        Else
            Return MantenimientoAccess.EscribirRegistrosNuevos(Delete, Tabla, Registro, Ubicacion, "", Nothing)
        End If
    End Function

    Public Shared Function EscribirRegistrosNuevos(Tabla As String, Registro As Collection, Ubicacion As String, EtiquetaInformativa As String, InsertarTextoLblFIC As Set_lblFICTextCallback) As Boolean
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.EscribirRegistrosNuevos("", Tabla, Registro, Ubicacion, EtiquetaInformativa, InsertarTextoLblFIC)
        Else
            Return MantenimientoAccess.EscribirRegistrosNuevos("", Tabla, Registro, Ubicacion, EtiquetaInformativa, InsertarTextoLblFIC)
        End If
    End Function

    ''' <summary>
    ''' Only the SQL Server path normalises the statement. The summary step receives the whole
    ''' statement text rather than a table name, and it runs whatever the result was.
    ''' </summary>
    Public Shared Function BorrarRegSel(ByVal Seleccion As String, ByVal Ubicacion As String) As Boolean
        Dim ReturnValue As Boolean = False

        If VariablesGenerales.Sesion.Online Then
            ReturnValue = MantenimientoSQLServer.BorrarRegSel(fnc_NormalizarSQL(Seleccion), Ubicacion)
        Else
            ReturnValue = MantenimientoAccess.BorrarRegSel(Seleccion, Ubicacion)
        End If

        prc_ActualizarResumen(Seleccion)

        Return ReturnValue
    End Function

    ''' <summary>
    ''' This runs an arbitrary statement. The SQL Server path receives it rewritten by
    ''' fnc_NormalizarSQL, and the Access path receives it verbatim.
    ''' </summary>
    Public Shared Function Ejecuta(ByVal Seleccion As String, ByVal Ubicacion As String) As Boolean
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.Ejecuta(fnc_NormalizarSQL(Seleccion), Ubicacion)
        Else
            If v_PruebaDalmero Then Debug.Print(Seleccion)
            Return MantenimientoAccess.Ejecuta(Seleccion, Ubicacion)
        End If
    End Function

    ''' <summary>
    ''' Uses the same three-way rule as the connection methods, including the case-sensitive ".MDB"
    ''' test.
    ''' </summary>
    Public Shared Function fnc_ExisteTabla(ByVal NombreTabla As String, ByVal Ubicacion As String) As Boolean
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.fnc_ExisteTabla(NombreTabla, Ubicacion)
        Else
            If Ubicacion.IndexOf(".MDB") > 0 Then
                Return MantenimientoAccessMDB.fnc_ExisteTabla(NombreTabla, Ubicacion)
            Else
                Return MantenimientoAccess.fnc_ExisteTabla(NombreTabla, Ubicacion)
            End If
        End If
    End Function

    ''' <summary>
    ''' Only Online is checked, so an MDB location offline is listed through MantenimientoAccess.
    ''' </summary>
    Public Shared Function fnc_ObtenerListadoTablas(ByVal Ubicacion As String) As DataTable
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.fnc_ObtenerListadoTablas(Ubicacion)
        Else
            Return MantenimientoAccess.fnc_ObtenerListadoTablas(Ubicacion)
        End If
    End Function

    'Permite insertar o modificar un registro en la tabla de asientos
    Public Shared Function EscribirApunte(ByVal Registro As Collection, ByVal Accion As eAcciones, ByVal Ubic As String, Optional Orden As Long = 0) As Boolean
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.EscribirApunte(Registro, Accion, Ubic, Orden)
        Else
            Return MantenimientoAccess.EscribirApunte(Registro, Accion, Ubic, Orden)
        End If
    End Function
#End Region

#Region "Pendientes, Riesgos y saldados"
    Public Shared Function fnc_ComponeSql(CamposSelect As String, FicherosFrom As String, Filtros As String, Order As String, CantCamposComponenClaveUnica As Integer, TipoCampoClaveUnica() As eTiposDatos,
                                          CampoCalcClaveUnicaPaginado() As String, EsSoloUnRegWhere As String, EsSoloSaberTotalRegs As Boolean, UltimaClaveUnica As Object,
                                          CantRegsPag As Integer, Paginar As Boolean) As String
        ' The overload without grouping forwards with an empty GroupBy, so no GROUP BY clause is
        ' added.
        Return fnc_ComponeSql(CamposSelect, FicherosFrom, Filtros, Order, CantCamposComponenClaveUnica, TipoCampoClaveUnica, CampoCalcClaveUnicaPaginado, EsSoloUnRegWhere, EsSoloSaberTotalRegs,
                              UltimaClaveUnica, CantRegsPag, Paginar, "")
    End Function

    ''' <summary>
    ''' Builds a keyset-paged SELECT. Each page selects its key expression as CLAVE, keeps rows
    ''' whose key is greater than the last key seen, orders by that key and limits the result with
    ''' TOP. FicherosFrom must start with FROM and CamposSelect must not start with SELECT, because
    ''' only "SELECT " is prefixed. The key fields come from CampoCalcClaveUnicaPaginado, and
    ''' TipoCampoClaveUnica gives their types.
    ''' </summary>
    Public Shared Function fnc_ComponeSql(CamposSelect As String, FicherosFrom As String, Filtros As String, Order As String, CantCamposComponenClaveUnica As Integer, TipoCampoClaveUnica() As eTiposDatos,
                                          CampoCalcClaveUnicaPaginado() As String, EsSoloUnRegWhere As String, EsSoloSaberTotalRegs As Boolean, UltimaClaveUnica As Object,
                                          CantRegsPag As Integer, Paginar As Boolean, GroupBy As String) As String
        Dim Sql As String = ""
        Dim CC As Integer
        Dim ValorClave = UltimaClaveUnica
        Dim Filtro As String = ""

        Dim strSQL As String = "SELECT "
        If Paginar Then
            ' A single integer key is used bare so it compares numerically. CC is still 0 here, so
            ' the first entry is taken.
            If CantCamposComponenClaveUnica = 1 And TipoCampoClaveUnica(0) = eTiposDatos.Entero Then
                Sql = CampoCalcClaveUnicaPaginado(CC)
            Else
                ' For composite or text keys, the parts are joined with '-' using Access's &
                ' operator. Integer parts are padded with Format(...,'000000'), so 42 becomes
                ' "000042" and string order matches numeric order up to six digits. For example,
                ' text TIPFAC plus integer CODFAC gives (TIPFAC & '-' & Format(CODFAC,'000000')).
                For CC = 0 To CantCamposComponenClaveUnica - 1
                    If Sql <> "" Then Sql += " & '-' & "
                    If TipoCampoClaveUnica(CC) = eTiposDatos.Entero Then
                        Sql += "Format(" & CampoCalcClaveUnicaPaginado(CC) & ",'000000')"
                    Else
                        Sql += CampoCalcClaveUnicaPaginado(CC)
                    End If
                Next
            End If
            Sql = "(" & Sql & ")"
            ' TOP and the CLAVE column are added only for a normal page, not for single-record or
            ' count queries. The trailing comma means CamposSelect must not be empty.
            If EsSoloUnRegWhere = "" And Not EsSoloSaberTotalRegs Then strSQL += "TOP " & CantRegsPag & " " & Sql & " AS CLAVE,"
        End If
        strSQL += CamposSelect & " " & FicherosFrom & " "
        If Paginar Then
            If EsSoloSaberTotalRegs Then
                ' Count mode throws away what has been built and counts rows of FicherosFrom.
                ' ValorClave is cleared so the count starts from the first key.
                strSQL = "SELECT COUNT(*) " & FicherosFrom & " "
                ValorClave = Nothing
            End If

            ' In single-record mode only that condition is used, and Filtros is ignored.
            If EsSoloUnRegWhere <> "" Then
                strSQL += "WHERE " & EsSoloUnRegWhere
            Else
                ' With no last key, the first page starts after 0 for an integer key, so keys must
                ' be positive, or after "" for a string key.
                If ValorClave = Nothing Then
                    If CantCamposComponenClaveUnica = 1 And TipoCampoClaveUnica(0) = eTiposDatos.Entero Then
                        ValorClave = 0
                    Else
                        ValorClave = ""
                    End If
                End If
                ' For example, key CODCLI, last key 120 and 50 rows per page give "SELECT TOP 50
                ' (CODCLI) AS CLAVE,NOMCLI FROM F_CLI WHERE (CODCLI)>120 AND ... ORDER BY
                ' (CODCLI)". The caller passes the CLAVE of the page's last row as
                ' UltimaClaveUnica for the next page.
                If CantCamposComponenClaveUnica = 1 And TipoCampoClaveUnica(0) = eTiposDatos.Entero Then
                    strSQL += "WHERE " & Sql & ">" & ValorClave.ToString
                Else
                    ' A string key is compared as a quoted literal, and FormatSQL doubles any
                    ' apostrophes in it.
                    strSQL += "WHERE " & Sql & ">'" & FormatSQL(ValorClave) & "'"
                End If
                If Filtros <> "" Then strSQL += " AND " & Filtros
            End If
        Else
            ' Without paging, each supplied condition is wrapped in parentheses and joined with
            ' AND, for example "(A=1) AND (B=2)".
            If EsSoloUnRegWhere <> "" Or Filtros <> "" Then
                If EsSoloUnRegWhere <> "" Then Filtro = Filtro & "(" & EsSoloUnRegWhere & ")"
                If Filtros <> "" Then
                    If Filtro <> "" Then Filtro += " AND "
                    Filtro += "(" & Filtros & ")"
                End If
            End If
            If Filtro <> "" Then strSQL += "WHERE " & Filtro
        End If

        ' GROUP BY is placed after WHERE and before ORDER BY in both modes.
        If GroupBy <> "" Then strSQL += " GROUP BY " & GroupBy

        ' Order applies only without paging. A normal page is always ordered by the key
        ' expression, so that TOP and the > comparison step through the pages in sequence.
        If Not Paginar Then
            If Order <> "" Then strSQL += " ORDER BY " & Order
        ElseIf EsSoloUnRegWhere = "" And Not EsSoloSaberTotalRegs Then
            strSQL += " ORDER BY " & Sql
        End If

        Return strSQL
    End Function

    ''' <summary>
    ''' Reads one configuration value into VariableClase. On Error Resume Next is set, so a failing
    ''' step is skipped rather than raised.
    ''' </summary>
    Public Shared Function fnc_LeeVarCfg(ByRef Ubic As String, ByRef ArrayClaves() As String, ByRef i As Integer, ByRef Reg As Collection, ByRef NomGrupo As String, ByRef VariableClase As Object, ByRef NomClave As String, ByRef ValorDefecto As Object) As Boolean
        Dim CoincideClaveArray As Boolean = True
        Dim ReturnValue As Boolean = True

        On Error Resume Next
        ' The number of keys decides which configuration names are read on the first call: with 0
        ' keys, NomGrupo alone; with 1 to 3 keys, NomGrupo joined to each key.
        Dim CantClaves As Integer = ArrayClaves.Count
        ' Reg is ByRef and is filled only while it is Nothing. Passing the same variable on every
        ' call therefore reads the configuration once.
        If Reg Is Nothing Then
            Select Case CantClaves
                Case 0 : Reg = Mantenimiento.prc_LeerConfiguraciones(NomGrupo, Ubic)
                Case 1 : Reg = Mantenimiento.prc_LeerConfiguraciones(NomGrupo & ArrayClaves(0), Ubic)
                Case 2 : Reg = Mantenimiento.prc_LeerConfiguraciones(NomGrupo & ArrayClaves(0), NomGrupo & ArrayClaves(1), Ubic)
                Case 3 : Reg = Mantenimiento.prc_LeerConfiguraciones(NomGrupo & ArrayClaves(0), NomGrupo & ArrayClaves(1), NomGrupo & ArrayClaves(2), Ubic)
            End Select
        End If
        If CantClaves > 0 Then
            ' When keys are given, ArrayClaves(i) must equal NomClave. Otherwise the method
            ' returns False and VariableClase keeps its previous value. With no keys, the value is
            ' always assigned.
            If ArrayClaves(i) <> NomClave Then
                CoincideClaveArray = False
                ReturnValue = False
            End If
        End If
        If CoincideClaveArray Then
            ' The lookup key is the group joined to the key name: group "CFG" and key "IVA" give
            ' "CFGIVA". A missing entry yields ValorDefecto.
            If Reg.Contains(NomGrupo & NomClave) Then
                VariableClase = Reg.Item(NomGrupo & NomClave)
            Else
                VariableClase = ValorDefecto
            End If
        End If

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Adds to the incoming Pendiente rather than replacing it, so the caller must reset it first
    ''' if it wants a fresh figure.
    ''' </summary>
    Public Shared Sub prc_PendientePago(MirarAlbaranes As Boolean, ByRef Pendiente As Decimal, Cliente As Integer, Ubic As String)
        ' When requested, the method adds the TOTALB of the customer's F_ALB rows with ESTALB = 0.
        ' It then subtracts the F_LAC amounts joined to those rows by code and type.
        If MirarAlbaranes Then
            Dim AlbPrev As Collection = Mantenimiento.LeerRegSel("SELECT SUM(TOTALB) AS SUMTOTALB FROM F_ALB WHERE CLIALB = " & Cliente & " AND ESTALB=0;", Ubic)
            If AlbPrev.Count > 0 Then
                ' SUM over no rows returns a null. IsDBNull skips it, so Pendiente is left
                ' unchanged instead of failing.
                If Not IsDBNull(AlbPrev("SUMTOTALB")) Then Pendiente = Pendiente + AlbPrev("SUMTOTALB")
            End If

            Dim PendLcoPrev As Collection = Mantenimiento.LeerRegSel("SELECT SUM(F_LAC.IMPLAC) AS SUMIMPLAC " &
                                                "FROM F_ALB INNER JOIN F_LAC ON F_ALB.CODALB = F_LAC.CALLAC AND F_ALB.TIPALB = F_LAC.TFALAC " &
                                                "WHERE F_ALB.CLIALB = " & Cliente & " AND F_ALB.ESTALB = 0;", Ubic)

            If PendLcoPrev.Count > 0 Then
                If Not IsDBNull(PendLcoPrev("SUMIMPLAC")) Then Pendiente = Pendiente - PendLcoPrev("SUMIMPLAC")
            End If
        End If

        ' The F_FAC total is always added, and the F_LCO amounts joined by code and type are then
        ' subtracted. For example: 0 + 500 − 200 + 1000 − 600 = 700.
        Dim FacPrev As Collection = Mantenimiento.LeerRegSel("SELECT SUM(TOTFAC) AS SUMTOTFAC From F_FAC WHERE CLIFAC = " & Cliente & ";", Ubic)
        If FacPrev.Count > 0 Then
            If Not IsDBNull(FacPrev("SUMTOTFAC")) Then Pendiente += FacPrev("SUMTOTFAC")
        End If

        Dim PendLcoPrev2 As Collection = Mantenimiento.LeerRegSel("SELECT SUM(F_LCO.IMPLCO) AS SUMIMPLCO " &
                                            "FROM F_FAC INNER JOIN F_LCO ON F_FAC.CODFAC = F_LCO.CFALCO AND F_FAC.TIPFAC = F_LCO.TFALCO " &
                                            "WHERE F_FAC.CLIFAC = " & Cliente & ";", Ubic)

        If PendLcoPrev2.Count > 0 Then
            If Not IsDBNull(PendLcoPrev2("SUMIMPLCO")) Then Pendiente = Pendiente - PendLcoPrev2("SUMIMPLCO")
        End If
    End Sub

    ''' <summary>
    ''' Reduces the incoming Riesgo by the customer's outstanding amounts: it subtracts document
    ''' totals and adds back their line amounts. Each of the four queries has its own Try, so one
    ''' that fails is only written to Debug output and its part is left out of the result.
    ''' </summary>
    Public Shared Sub prc_RiesgoCliente(ByRef Riesgo As Decimal, FPagoExcluir As String, Cliente As Integer, SelecTiposAlb As String, Ubic As String,
                                        Optional DocAExcluir As String = "", Optional TipoAExcluir As String = "", Optional CodigoAExcluir As Long = 0)
        Dim ColApu As Collection
        Dim strSQL As String

        Try
            ' HAVING filters on the grouped columns, so one row comes back per FOPALB/TIPALB
            ' combination, and the loop sums them all. SelecTiposAlb goes just before "ESTALB =
            ' 0", so it must be empty or end with "AND". DocAExcluir "F_ALB" or "ALB" leaves out
            ' the single document given by TipoAExcluir and CodigoAExcluir.
            strSQL = "SELECT Sum(TOTALB) AS SUMTOTALB " &
                     "From F_ALB " &
                     IIf(DocAExcluir = "F_ALB" Or DocAExcluir = "ALB", " WHERE (NOT (TIPALB='" & FormatSQL(TipoAExcluir) & "' AND CODALB=" & CodigoAExcluir & ")) ", "") &
                     " GROUP BY F_ALB.FOPALB, F_ALB.CLIALB, F_ALB.ESTALB, F_ALB.TIPALB " &
                     "HAVING FOPALB <> '" & FormatSQL(FPagoExcluir) & "' AND CLIALB = " & Cliente & " AND " & SelecTiposAlb & " ESTALB = 0;"
            ColApu = CargaTabla(strSQL, Ubic)
            If ColApu.Count > 0 Then
                For fila As Integer = 1 To ColApu.Count
                    Riesgo -= IIf(IsDBNull(ColApu(fila)("SUMTOTALB")), 0, ColApu(fila)("SUMTOTALB"))
                Next
            End If
        Catch ex As Exception
            Debug.Print("prc_RiesgoCliente -> -Albaranes no contado: " & ex.Message)
        End Try

        Try
            ' Line amounts of the open F_ALB rows are added back. SelecTiposAlb is placed before
            ' the customer test here too. When the special-client setting matches, rows with
            ' CPALAC 50 are left out.
            strSQL = "SELECT SUM(F_LAC.IMPLAC) AS SUMIMPLAC " &
                     "FROM F_ALB INNER JOIN F_LAC ON F_ALB.CODALB = F_LAC.CALLAC AND F_ALB.TIPALB = F_LAC.TFALAC " &
                     "WHERE F_ALB.ESTALB = 0 " &
                     IIf(DocAExcluir = "F_ALB" Or DocAExcluir = "ALB", " AND (NOT (F_ALB.TIPALB='" & FormatSQL(TipoAExcluir) & "' AND F_ALB.CODALB=" & CodigoAExcluir & ")) ", "") &
                     " AND " &
                     IIf(SelecTiposAlb <> "", SelecTiposAlb, "") &
                     " F_ALB.CLIALB = " & Cliente & " AND F_ALB.FOPALB <> '" & FormatSQL(FPagoExcluir) & "' " &
                     IIf(V_ClienteEspecial = eClienteEspecial.CYBEVEL, " AND F_LAC.CPALAC <> 50", "") &
                     ";"
            ColApu = CargaTabla(strSQL, Ubic)
            If ColApu.Count > 0 Then
                For fila As Integer = 1 To ColApu.Count
                    Riesgo += IIf(IsDBNull(ColApu(fila)("SUMIMPLAC")), 0, ColApu(fila)("SUMIMPLAC"))
                Next
            End If
        Catch ex As Exception
            Debug.Print("prc_RiesgoCliente -> +Albaranes no facturados: " & ex.Message)
        End Try

        Try
            ' Uses FPagoExcluir, and DocAExcluir "F_FAC" or "FAC", the same way as for F_ALB.
            strSQL = "SELECT Sum(TOTFAC) AS SUMTOTFAC " &
                     "From F_FAC " &
                     "WHERE FOPFAC <> '" & FormatSQL(FPagoExcluir) & "'" &
                     IIf(DocAExcluir = "F_FAC" Or DocAExcluir = "FAC", " AND (NOT (TIPFAC='" & FormatSQL(TipoAExcluir) & "' AND CODFAC=" & CodigoAExcluir & "))", "") &
                     " AND CLIFAC = " & Cliente & ";"
            ColApu = CargaTabla(strSQL, Ubic)
            If ColApu.Count > 0 Then
                For fila As Integer = 1 To ColApu.Count
                    Riesgo -= IIf(IsDBNull(ColApu(fila)("SUMTOTFAC")), 0, ColApu(fila)("SUMTOTFAC"))
                Next
            End If
        Catch ex As Exception
            Debug.Print("prc_RiesgoCliente -> -Facturas no contado: " & ex.Message)
        End Try

        Try
            ' For example: Riesgo 3000 − 500 + 200 − 1000 + 600 = 2300. F_LCO rows with CPALCO 50
            ' are left out under the same special-client setting.
            strSQL = "SELECT Sum(F_LCO.IMPLCO) AS SUMIMPLCO " &
                     "FROM F_FAC INNER JOIN F_LCO ON F_FAC.CODFAC = F_LCO.CFALCO AND F_FAC.TIPFAC = F_LCO.TFALCO " &
                     "WHERE F_FAC.CLIFAC = " & Cliente & " AND F_FAC.FOPFAC <> '" & FormatSQL(FPagoExcluir) & "' " &
                     IIf(DocAExcluir = "F_FAC" Or DocAExcluir = "FAC", " AND (NOT (TIPFAC='" & FormatSQL(TipoAExcluir) & "' AND CODFAC=" & CodigoAExcluir & "))", "") &
                    IIf(V_ClienteEspecial = eClienteEspecial.CYBEVEL, " AND F_LCO.CPALCO <> 50", "") &
                    ";"
            ColApu = CargaTabla(strSQL, Ubic)
            If ColApu.Count > 0 Then
                For fila As Integer = 1 To ColApu.Count
                    Riesgo += IIf(IsDBNull(ColApu(fila)("SUMIMPLCO")), 0, ColApu(fila)("SUMIMPLCO"))
                Next
            End If
        Catch ex As Exception
            Debug.Print("prc_RiesgoCliente -> +Facturas no contado: " & ex.Message)
        End Try
    End Sub

    Public Shared Function SaldarAsiento(ByVal V_Fec1 As Date, ByVal V_Dia As Integer, ByVal V_Asi1 As Integer, ByVal V_Accion As Boolean, ByVal Ubic As String, ByVal v_Formato As String, Optional V_Cue As String = "") As Boolean
        Return True
    End Function

#End Region

#Region "Auxiliares"
    ''' <summary>
    ''' Finds a free value for an integer Campo: a value one above an existing one that is not
    ''' itself used, or one above the maximum.
    ''' </summary>
    Public Shared Function fnc_NumAutLibre(ByVal Tabla As String, ByVal Campo As String, ByVal Ubicacion As String, Optional Indices As String = Nothing, Optional Condiciones As String = Nothing) As Integer
        Dim Busca As Integer
        Dim SelAux As String
        Dim Col As Collection

        Dim IndicesWhere As String = ""
        Dim PreCondiciones As String = ""
        Dim PreCondiciones2 As String = ""

        ' Each comma-separated index field becomes " AND b.X = a.X", so gaps are looked for only
        ' among rows that share those fields.
        If Not IsNothing(Indices) Then
            For Each indice In Indices.Split(",")
                IndicesWhere &= " AND b." & Trim(indice) & " = a." & Trim(indice)
            Next
        End If

        ' Each condition is added with an "a." prefix to the outer query and to the NOT EXISTS
        ' subquery, and without a prefix to the WHERE of the MAX subqueries. Each must therefore
        ' start with a column name: "TIPFAC='A'" becomes " AND a.TIPFAC='A'".
        If Not IsNothing(Condiciones) Then
            For Each condicion In Condiciones.Split(",")
                PreCondiciones = PreCondiciones & " AND a." & Trim(condicion)
                If PreCondiciones2 = "" Then
                    PreCondiciones2 = PreCondiciones2 & " WHERE " & Trim(condicion)
                Else
                    PreCondiciones2 = PreCondiciones2 & " AND " & Trim(condicion)
                End If
            Next
        End If

        ' For codes 1, 2, 3, 5 and 6, rows 3 (4 is missing) and 6 (the maximum) qualify, giving 4
        ' and 7. AND binds tighter than OR, so the maximum row always qualifies. With no ORDER BY,
        ' the value returned is the Siguiente of whichever row LeerRegSel reads first.
        SelAux = "SELECT a." & Campo & " + 1 as Siguiente FROM " & Tabla & " a WHERE NOT EXISTS " &
                 "(SELECT * FROM " & Tabla & " b " &
                 "WHERE b." & Campo & " = a." & Campo & " + 1" & IndicesWhere & PreCondiciones & ") " &
                 "AND a." & Campo & " < " &
                 "(SELECT MAX(" & Campo & ") FROM " & Tabla & PreCondiciones2 & ")" & PreCondiciones & " " &
                 "OR a." & Campo & " = " &
                 "(SELECT MAX(" & Campo & ") FROM " & Tabla & PreCondiciones2 & ")"

        ' Any failure, including an empty table where no row comes back, gives 0. A result of 0
        ' therefore also stands for an empty table.
        Try
            Col = LeerRegSel(SelAux, Ubicacion)
            Busca = Col("Siguiente")
        Catch ex As Exception
            Busca = 0
        End Try

        Return Busca
    End Function


    ''' <summary>
    ''' Builds a null-substitute expression for the current backend. Strings are wrapped in quotes,
    ''' dates go through FormatoSQL, and everything else goes through Str, which uses a period for
    ''' decimals and a leading space for non-negative numbers: 2.5 gives " 2.5". ValorDefecto must
    ''' not be Nothing, because GetType is called on it.
    ''' </summary>
    Public Shared Function fnc_IsNullSQL(Campo As String, ValorDefecto As Object) As String
        Dim ValDef As String
        If ValorDefecto.GetType Is GetType(String) Then
            ValDef = "'" & ValorDefecto.ToString & "'"
        Else
            If ValorDefecto.GetType Is GetType(Date) Then
                If IsDate(ValorDefecto) Then
                    ValDef = CDate(ValorDefecto).FormatoSQL(True)
                Else
                    ValDef = DateSerial(1900, 1, 1).FormatoSQL(True)
                End If
            Else
                ValDef = Str(ValorDefecto)
            End If
        End If


        ' Online this gives ISNULL(PRE, 2.5), which keeps its comma and so passes through
        ' fnc_NormalizarSQL untouched. Offline it gives IIF(ISNULL(PRE), 2.5,PRE) for Access.
        If VariablesGenerales.Sesion.Online Then
            Return "ISNULL(" & Campo & "," & ValDef & ")"
        Else
            Return "IIF(ISNULL(" & Campo & ")," & ValDef & "," & Campo & ")"
        End If
    End Function

    ''' <summary>
    ''' Devuelve array con Campos y Claves
    ''' </summary>
    ''' <param name="NomCampo">Nombre del Campo 1</param>
    ''' <param name="ValCampo">Valor del Campo 1</param>
    ''' <param name="NomCampo2">Nombre del Campo 2</param>
    ''' <param name="ValCampo2">Valor del Campo 2</param>
    ''' <param name="NomCampo3">Nombre del Campo 3</param>
    ''' <param name="ValCampo3">Valor del Campo 3</param>
    ''' <param name="NomCampo4">Nombre del Campo 4</param>
    ''' <param name="ValCampo4">Valor del Campo 4</param>
    ''' <param name="NomCampo5">Nombre del Campo 5</param>
    ''' <param name="ValCampo5">Valor del Campo 5</param>
    ''' <param name="NomCampo6">Nombre del Campo 6</param>
    ''' <param name="ValCampo6">Valor del Campo 6</param>
    ''' <param name="Campos">Array con Campos (será múltiplo de 2)</param>
    ''' <param name="Claves">Array con Valores de Capos de Claves</param>
    Public Shared Function fnc_CamposEscribirRegistroNuevo(ByVal NomCampo As String, ByRef ValCampo As Object, ByVal NomCampo2 As String, ByRef ValCampo2 As Object,
                               ByVal NomCampo3 As String, ByRef ValCampo3 As Object, ByVal NomCampo4 As String, ByRef ValCampo4 As Object,
                               ByVal NomCampo5 As String, ByRef ValCampo5 As Object, ByVal NomCampo6 As String, ByRef ValCampo6 As Object,
                               ByRef Campos() As Object, ByRef Claves() As Object) As Boolean
        ' Builds Campos as alternating name/value entries and Claves as the values alone. Two
        ' names give Campos {"CODFAC", 12, "TIPFAC", "A"} and Claves {12, "A"}. An empty first
        ' name returns False and leaves both arrays as they were.
        If NomCampo <> "" Then
            ReDim Campos(1) : ReDim Claves(0)
            Campos(0) = NomCampo
            Campos(1) = ValCampo
            Claves(0) = ValCampo
        Else
            Return False
        End If

        If NomCampo2 <> "" Then
            ReDim Preserve Campos(3) : ReDim Preserve Claves(1)
            Campos(2) = NomCampo2
            Campos(3) = ValCampo2
            Claves(1) = ValCampo2
        End If

        If NomCampo3 <> "" Then
            ReDim Preserve Campos(5) : ReDim Preserve Claves(2)
            Campos(4) = NomCampo3
            Campos(5) = ValCampo3
            Claves(2) = ValCampo3
        End If

        If NomCampo4 <> "" Then
            ReDim Preserve Campos(7) : ReDim Preserve Claves(3)
            Campos(6) = NomCampo4
            Campos(7) = ValCampo4
            Claves(3) = ValCampo4
        End If

        If NomCampo5 <> "" Then
            ReDim Preserve Campos(9) : ReDim Preserve Claves(4)
            Campos(8) = NomCampo5
            Campos(9) = ValCampo5
            Claves(4) = ValCampo5
        End If

        If NomCampo6 <> "" Then
            ReDim Preserve Campos(11) : ReDim Preserve Claves(5)
            Campos(10) = NomCampo6
            Campos(11) = ValCampo6
            Claves(5) = ValCampo6
        End If

        ' Campos already has two entries once the first name is set, so this returns True whenever
        ' NomCampo is not empty.
        Return Campos.Length > 0
    End Function

    ''' <summary>
    ''' This always uses the Access backend, and passes Nothing for the field list.
    ''' </summary>
    Public Shared Function fnc_PropiedadesCampos(Tabla As String, Ubicacion As String) As Collection
        Return MantenimientoAccess.fnc_PropiedadesCampos(Tabla, Ubicacion, Nothing)
    End Function

    Public Shared Function fnc_PropiedadesCampos(Tabla As String, Ubicacion As String, Campos() As String) As Collection
        Return MantenimientoAccess.fnc_PropiedadesCampos(Tabla, Ubicacion, Campos)
    End Function

    ''' <summary>
    ''' Offline in test mode, the defaults are read twice: once to print the count, and again for
    ''' the value returned.
    ''' </summary>
    Public Shared Function LeerDatosDefectoTabla(Tabla As String, ByVal Ubicacion As String) As Collection
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.LeerDatosDefectoTabla(Tabla, Ubicacion)
        Else
            If v_PruebaDalmero Then
                Debug.Print(Tabla)
                Dim DatosPrueba As Collection = MantenimientoAccess.LeerDatosDefectoTabla(Tabla, Ubicacion)
                Debug.Print(DatosPrueba.Count)
            End If
            Return MantenimientoAccess.LeerDatosDefectoTabla(Tabla, Ubicacion)
        End If
    End Function

    ''' <summary>
    ''' Returns a DataTable; the statement is not normalised even on the SQL Server path.
    ''' </summary>
    Public Shared Function fnc_CargarDatos(SentenciaSql As String, Ubicacion As String) As DataTable
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.fnc_CargarDatos(SentenciaSql, Ubicacion)
        Else
            If Ubicacion.IndexOf(".MDB") > 0 Then
                Return MantenimientoAccessMDB.fnc_CargarDatos(SentenciaSql, Ubicacion)
            Else
                Return MantenimientoAccess.fnc_CargarDatos(SentenciaSql, Ubicacion)
            End If
        End If
    End Function

    Public Shared Function fnc_ObtenerClaves(Tabla As String, Ubicacion As String) As String()
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.fnc_ObtenerClaves(Tabla, Ubicacion)
        Else
            If Ubicacion.IndexOf(".MDB") > 0 Then
                Return MantenimientoAccessMDB.fnc_ObtenerClaves(Tabla, Ubicacion)
            Else
                Return MantenimientoAccess.fnc_ObtenerClaves(Tabla, Ubicacion)
            End If
        End If
    End Function

    ''' <summary>
    ''' IndexOf("FROM") is case-sensitive and takes the first occurrence in the text, and a position
    ''' of 0 counts as not found.
    ''' </summary>
    Public Shared Function fnc_ExtraeNombreTabla(Seleccion As String) As String
        ' Devuelve el nombre de la tabla principal de una sentencia "FROM"
        Dim posFrom As Integer = Seleccion.IndexOf("FROM")
        Dim NombreTabla As String = ""

        If posFrom > 0 Then
            ' posFrom is 0-based and Mid is 1-based, so posFrom + 5 is the character just after
            ' "FROM". For "SELECT * FROM (F_ALB) WHERE", the space and "(" are skipped, F_ALB is
            ' collected, and the ")" ends the name.
            Dim Pos As Integer = posFrom + 5
            For s As Integer = Pos To Seleccion.Length
                ' A space or ")" ends the name only once at least one character has been
                ' collected; the end of the string also ends it.
                If (Mid(Seleccion, s, 1) = ")" Or Mid(Seleccion, s, 1) = " ") And NombreTabla <> "" Then Exit For
                If Mid(Seleccion, s, 1) <> "(" And Mid(Seleccion, s, 1) <> " " Then
                    NombreTabla = NombreTabla & Mid(Seleccion, s, 1)
                End If
            Next
        End If

        Return NombreTabla
    End Function

    ''' <summary>
    ''' Returns whatever the active backend uses as the empty value for a type name.
    ''' </summary>
    Public Shared Function fnc_ValorNuloDB(TipoDato As String) As Object
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.fnc_ValorNuloDB(TipoDato)
        Else
            Return MantenimientoAccess.fnc_ValorNuloDB(TipoDato)
        End If
    End Function

    ''' <summary>
    ''' UtilizarDAO reaches only the Access backend. The optional text-box callback is forwarded to
    ''' both.
    ''' </summary>
    Public Shared Function fnc_InsertarRegistrosNuevos(Tabla As String, DatosInsertar As DataTable, UbicacionDestino As String, UtilizarDAO As Boolean, EtiquetaInformativa As String, InsertarTextoLblFIC As Set_lblFICTextCallback, Optional InsertarTextoTxtFIC As Set_txtFICTextCallback = Nothing) As Boolean
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.fnc_InsertarRegistrosNuevos(Tabla, DatosInsertar, UbicacionDestino, EtiquetaInformativa, InsertarTextoLblFIC, InsertarTextoTxtFIC)
        Else
            Return MantenimientoAccess.fnc_InsertarRegistrosNuevos(Tabla, DatosInsertar, UbicacionDestino, UtilizarDAO, EtiquetaInformativa, InsertarTextoLblFIC, InsertarTextoTxtFIC)
        End If
    End Function

    Public Shared Function fnc_MezclarRegistrosNuevos(Tabla As String, DatosInsertar As DataTable, UbicacionDestino As String, UtilizarDAO As Boolean, EtiquetaInformativa As String, InsertarTextoLblFIC As Set_lblFICTextCallback, Optional InsertarTextoTxtFIC As Set_txtFICTextCallback = Nothing) As Boolean
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.fnc_MezclarRegistrosNuevos(Tabla, DatosInsertar, UbicacionDestino, EtiquetaInformativa, InsertarTextoLblFIC, InsertarTextoTxtFIC)
        Else
            Return MantenimientoAccess.fnc_MezclarRegistrosNuevos(Tabla, DatosInsertar, UbicacionDestino, UtilizarDAO, EtiquetaInformativa, InsertarTextoLblFIC, InsertarTextoTxtFIC)
        End If
    End Function

    Public Shared Function fnc_SobreescribirRegistrosNuevos(Tabla As String, DatosInsertar As DataTable, UbicacionDestino As String, UtilizarDAO As Boolean, EtiquetaInformativa As String, InsertarTextoLblFIC As Set_lblFICTextCallback, Optional InsertarTextoTxtFIC As Set_txtFICTextCallback = Nothing) As Boolean
        If VariablesGenerales.Sesion.Online Then
            Return MantenimientoSQLServer.fnc_SobreescribirRegistrosNuevos(Tabla, DatosInsertar, UbicacionDestino, EtiquetaInformativa, InsertarTextoLblFIC, InsertarTextoTxtFIC)
        Else
            Return MantenimientoAccess.fnc_SobreescribirRegistrosNuevos(Tabla, DatosInsertar, UbicacionDestino, UtilizarDAO, EtiquetaInformativa, InsertarTextoLblFIC, InsertarTextoTxtFIC)
        End If
    End Function

    ''' <summary>
    ''' Doubles every apostrophe and then deletes every backslash. For example, "O'Neil\x" gives
    ''' "O''Neilx".
    ''' </summary>
    Public Shared Function fnc_FormatMySQL(Seleccion As Object) As String
        ' Funcion usada cuando hay que crear un listado y utilizar una condicion con un valor
        ' En Inglaterra usan el caracter "'" para denotar la posesividad de alguna entidad. Si
        ' se usan textos con apóstrofo se producira error, ya que una cadena puede definirse
        ' con los valores encerrados entre comillas sencillas.
        Dim strWork As String
        Dim CursorPos As Integer
        Dim strWork2 As String
        Dim strWork3 As String = ""

        strWork2 = Seleccion
        CursorPos = InStr(strWork2, "'")

        Do While CursorPos > 0
            ' Each pass moves the text up to and including the next apostrophe into strWork3 and
            ' adds a second apostrophe. strWork2 keeps the rest for the next search.
            strWork3 = strWork3 + Left(strWork2, CursorPos).ToString & "'"
            strWork2 = (Mid(strWork2, CursorPos + 1, Len(strWork2) - CursorPos)).ToString

            CursorPos = InStr(strWork2, "'")
        Loop

        strWork = strWork3 + strWork2
        ' Backslashes are removed from the whole result after the apostrophes have been doubled.
        strWork = Replace(strWork, "\", "")
        Return strWork
    End Function

    ''' <summary>
    ''' Doubles apostrophes only, ready for a quoted literal: "D'Or" becomes "D''Or". Seleccion must
    ''' not be Nothing, because ToString is called on it.
    ''' </summary>
    Public Shared Function FormatSQL(Seleccion As Object) As String
        Return Seleccion.ToString.Replace("'", "''")
    End Function
#End Region

    ''' <summary>
    ''' EscribirRegistroNuevo calls this after a successful write, and both delete methods call it
    ''' with the table name or, for BorrarRegSel, the full statement. It returns at once while
    ''' V_SuspendeActualizarResumen is True.
    ''' </summary>
    Private Shared Sub prc_ActualizarResumen(Seleccion As String)
        If V_SuspendeActualizarResumen Then Return
    End Sub

#Region "Delegados"
    ''' <summary>
    ''' Delegate para el evento de los mensajes en las etiquetas informativas y los progress bar apareciendo en el hilo principal
    ''' </summary>
    ''' <param name="Texto">Mensaje a escribir</param>
    Public Delegate Sub Set_lblFICTextCallback(ByVal Texto As String)
    ''' <summary>
    ''' Delegate para el evento de los mensajes en las etiquetas informativas y los progress bar apareciendo en el hilo principal
    ''' </summary>
    ''' <param name="Texto">Mensaje a escribir</param>
    Public Delegate Sub Set_txtFICTextCallback(ByVal Texto As String)
#End Region
End Class
