' Supports SQL Server reads that must tell whether a LEFT JOIN found a matching row, and also
' reads a single row by key. prc_InicializaControlNulos1 parses a SELECT text. For each LEFT
' JOINed table it records the first column pair that links it to the FROM table, and it appends
' those columns to the select list when they are not already there. prc_InicializaControlNulos2
' then reads those columns by name from the current row of a reader over the rewritten query, so
' it must come after the rewrite and after a Read. LeerRegistroNuevo builds a WHERE from
' name/value pairs and loads the first matching row into a Collection keyed by column name, using
' the class's shared connection, transaction and MantenerConexion state.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Partial Public Class MantenimientoSQLServer
#Region "Variables y Propiedades"
'Si queremos Activar LOG


'le obliga a MantenimientoSQLServer a mantener la conexión
'al cargar el SQLDataReader a excepción de cuando esta
'abierta la conexion por R_ConexionBBDD.

#End Region

    ''' <summary>
    ''' Expects upper-case keywords with single spaces around them: ' FROM ', ' LEFT JOIN ', ' AS ',
    ''' ' ON ', ' AND ', ' WHERE '. Table and alias names are compared and stored without their
    ''' first two characters. Each SubTablas entry holds SUBTABLA, the full ALIAS and
    ''' CAMPOS_SUBTABLA, which holds CAMPOTABLAPPAL and CAMPOSUBTABLA. Example: FROM xxCab LEFT JOIN
    ''' xxLin ON xxCab.Id = xxLin.IdCab gives TablaPpal xxCab and an entry keyed Lin, holding Id and
    ''' IdCab.
    ''' </summary>
    Private Shared Sub prc_InicializaControlNulos1(ByRef Seleccion As String, ByRef TablaPpal As String, ByVal SubTablas As Collection)
        Dim WizQuery As Collection
        Dim WizQuery2 As Collection
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer
        Dim i As Integer
        Dim n As Integer
        Dim m As Integer
        Dim wvaleSustituyeAsterisco As Boolean
        Dim wviTabla As String
        Dim wvHayAlias As String
        Dim wviClaveSubTabla As String
        Dim wviAsterisco As String
        Dim wviCaracter As String
        Dim wviTablaBuscar As String
        Dim wviEstaBuscando As Boolean
        Dim wviCamposSeleccion As String
        Dim wviCamposWHERE As String
        Dim wviSufijo As String
        ' Expreg0 finds where a name starts, Expreg1 where a plain name ends and Expreg2 where a
        ' dotted name ends. Expreg3 searches right to left for the last non-space character before
        ' a position.
        Dim Expreg0 As New Regex("[a-zA-Z_]")
        Dim Expreg1 As New Regex("[^a-zA-Z_]")
        Dim Expreg2 As New Regex("[^a-zA-Z._]")
        Dim Expreg3 As New Regex("[^ ]", RegexOptions.RightToLeft)

        'Estraer la tabla principal
        j = Seleccion.IndexOf(" FROM ")
        ' k is the first letter or underscore after ' FROM ', and l is the character before the
        ' next space, so the main table name must be followed by a space.
        k = Expreg0.Match(Seleccion, j + 6).Index
        l = Seleccion.IndexOf(" ", k + 1) - 1

        TablaPpal = Seleccion.Substring(k, l - k + 1)


        'Extraigo las subtablas
        i = l + 1
        ' Each pass handles one ' LEFT JOIN ', searching from i, which the inner loop leaves after
        ' the last ON condition it read.
        Do
            i = Seleccion.IndexOf(" LEFT JOIN ", i)
            If i = -1 Then
                Exit Do
            End If
            'Estraer la SubTabla
            k = Expreg0.Match(Seleccion, i + 11).Index
            l = Seleccion.IndexOf(" ", k + 1) - 1

            wviTabla = Seleccion.Substring(k, l - k + 1)

            ' Takes eight characters from the last letter of the table name, enough to hold ' AS '
            ' and the start of an alias. The alias then runs up to the first character that is not
            ' a letter or underscore.
            wviSufijo = Seleccion.Substring(l, 8)
            wvHayAlias = ""
            m = wviSufijo.IndexOf(" AS ")
            If m <> -1 Then
                k = Expreg0.Match(Seleccion, l + m + 4).Index
                l = Expreg1.Match(Seleccion, k).Index - 1
                wvHayAlias = Seleccion.Substring(k, l - k + 1)
            End If

            ' n = -1 makes the first pass start after ' ON '. Later passes start at the ' AND '
            ' found at the end of the previous pass.
            n = -1
            Do
                'Sacar ON
                i = l + 1
                If n = -1 Then
                    i = Seleccion.IndexOf(" ON ", i)
                Else
                    i = n
                End If
                ' A missing ' ON ' only produces a message, and only when Programando.ini exists
                ' in the application folder; parsing continues after it.
                If i = -1 Then
                    If File.Exists(appPath(False) & "\Programando.ini") Then
                        msgTexto("Falta ON en la orden sql cerca de " & Seleccion.Substring(l), 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
                    End If

                End If


                'Estraer la Tabla
                k = Expreg0.Match(Seleccion, i + 4).Index
                ' The left side of the condition is read as table.column. wviTablaBuscar is that
                ' table without its first two characters, in the same form as
                ' TablaPpal.Substring(2) below.
                l = Seleccion.IndexOf(".", k + 1) - 1
                wviTablaBuscar = Seleccion.Substring(k + 2, l - k - 1)


                i = l + 1
                n = Seleccion.IndexOf("=", i)
                ' The column between that dot and '=', trimmed, e.g. Id from 'xxCab.Id =
                ' xxLin.IdCab'.
                wviCamposWHERE = Trim(Seleccion.Substring(i + 1, n - i - 1))
                k = Seleccion.IndexOf(".", n + 1) + 1
                ' The right side counts as a column only when a dot follows '=' and the text up to
                ' that dot, trimmed, has no space. In 'x.Eliminado = 0 AND y.Id' that text is '0
                ' AND y', so the right side is a literal.
                If k = 0 OrElse Seleccion.Substring(n + 1, k - n - 2).Trim().Contains(" ") Then
                    ' The right-hand side is a literal, so the position stays just after "=".
                    l = n
                    wviCamposSeleccion = ""
                Else
                    l = Expreg1.Match(Seleccion, k).Index - 1
                    wviCamposSeleccion = Seleccion.Substring(k, l - k + 1)
                End If

                ' Records only conditions whose left table is the main table and whose right side
                ' is a column; the right-hand table name is not compared. The key is the alias if
                ' there is one, otherwise the joined table, both without their first two
                ' characters.
                If wviTablaBuscar = TablaPpal.Substring(2) AndAlso wviCamposSeleccion <> "" Then
                    If wvHayAlias = "" Then
                        wviClaveSubTabla = wviTabla.Substring(2)
                    Else
                        wviClaveSubTabla = wvHayAlias.Substring(2)
                    End If

                    ' A new entry starts with an empty CAMPOS_SUBTABLA, which is filled just
                    ' below, so every entry ends up with both column keys.
                    If Not SubTablas.Contains(wviClaveSubTabla) Then
                        WizQuery = New Collection
                        WizQuery.Add(wviTabla.Substring(2), "SUBTABLA")
                        WizQuery.Add(wvHayAlias, "ALIAS")

                        WizQuery2 = New Collection
                        WizQuery.Add(WizQuery2, "CAMPOS_SUBTABLA")

                        SubTablas.Add(WizQuery, wviClaveSubTabla)

                    Else
                        If wvHayAlias = "" Then
                            wviClaveSubTabla = wviTabla.Substring(2)
                        Else
                            wviClaveSubTabla = wvHayAlias.Substring(2)
                        End If

                        WizQuery = SubTablas(wviClaveSubTabla)
                        WizQuery2 = WizQuery("CAMPOS_SUBTABLA")
                    End If

                    ' Keeps only the first qualifying condition for each subtable; later ones for
                    ' the same key are ignored.
                    If Not WizQuery2.Contains("CAMPOTABLAPPAL") Then
                        WizQuery2.Add(wviCamposWHERE, "CAMPOTABLAPPAL")
                        WizQuery2.Add(wviCamposSeleccion, "CAMPOSUBTABLA")
                    End If


                End If


                i = l + 1
                ' The next ' AND ' continues this ON clause only if no ' JOIN ', ')' or ' WHERE '
                ' comes before it. Otherwise control returns to the outer loop, which looks for
                ' the next LEFT JOIN.
                n = Seleccion.IndexOf(" AND ", i)
                If n = -1 Then
                    Exit Do
                End If
                'LEFT JOIN sFactCli ON sFactLin.IdCab = sFactCli.IdCab AND sFactCli.Eliminado = 0 LEFT JOIN sCliPro ON sFactCli.IdCliPro = sCliPro.IdCliPro WHERE sFactCli.IdEmpresaD = 1

                'No soporto varios LEFT JOIN a la misma tabla
                'Niveles distintos
                'LEFT JOIN sFactCli JOIN
                'LEFT JOIN sFactCli ON () LEFT JOIN
                'LEFT JOIN sFactCli ON () WHERE

                m = Seleccion.IndexOf(" JOIN ", i)
                If m <> -1 Then
                    If m < n Then
                        Exit Do
                    End If
                End If
                m = Seleccion.IndexOf(")", i)
                If m <> -1 Then
                    If m < n Then
                        Exit Do
                    End If
                End If
                m = Seleccion.IndexOf(" WHERE ", i)
                If m <> -1 Then
                    If m < n Then
                        Exit Do
                    End If
                End If

            Loop

        Loop


        'Saco los campos del SELECT
        n = Seleccion.IndexOf("SELECT ") + 7
        Dim wvCamposSelect As String
        ' The select list, taken between 'SELECT ' and the ' FROM ' found at j.
        wvCamposSelect = Seleccion.Substring(n, j - n)
        'Saco los campos A PARTIR de subtablas
        Dim wvtxtCampos As String
        Dim wvCamposSelectSubTab As String
        wvCamposSelectSubTab = ""
        Dim QueCampos As Integer
        ' Pass 1 adds subtable columns and pass 2 adds main-table columns, so in the appended text
        ' every subtable column comes before the main-table ones.
        For QueCampos = 1 To 2
            For Each WizQuery In SubTablas
                ' CAMPOS_SUBTABLA always holds two items, so m is 1 and the inner loop runs once
                ' per entry.
                m = WizQuery("CAMPOS_SUBTABLA").COUNT - 1
                For n = 1 To m
                    WizQuery2 = WizQuery("CAMPOS_SUBTABLA")

                    If QueCampos = 1 Then
                        wvtxtCampos = WizQuery2("CAMPOSUBTABLA")
                    Else
                        wvtxtCampos = WizQuery2("CAMPOTABLAPPAL")
                    End If


                    ' Aliased columns bypass the presence checks below and are always appended.
                    If WizQuery("ALIAS") <> "" Then
                        ' The field is read through the alias and renamed with the alias in place
                        ' of the table name. prc_InicializaControlNulos2 looks the column up by
                        ' that same renamed name.
                        wvtxtCampos = WizQuery("ALIAS") & "." & wvtxtCampos & " AS " & wvtxtCampos.Replace(WizQuery("SUBTABLA"), WizQuery("ALIAS").SUBSTRING(2))
                    Else

                        wviEstaBuscando = False
                        If QueCampos = 2 Then
                            'Busco si hay un * en el select sobre la tabla principal
                            i = 0
                            ' For a main-table column, 'TablaPpal.*' counts as already selecting
                            ' it when it sits at the start or after a space, comma or '(', and is
                            ' followed by a space or comma. Finding it skips the column search
                            ' below.
                            Do While Not wviEstaBuscando
                                i = wvCamposSelect.IndexOf(TablaPpal & ".*", i)
                                If i = -1 Then
                                    Exit Do
                                End If

                                wvaleSustituyeAsterisco = True
                                If i > 0 Then
                                    wviAsterisco = wvCamposSelect.Substring(i - 1, 1)
                                    If Not (wviAsterisco = " " Or wviAsterisco = "," Or wviAsterisco = "(") Then
                                        wvaleSustituyeAsterisco = False
                                    End If
                                End If

                                If wvaleSustituyeAsterisco Then
                                    m = Expreg2.Match(wvCamposSelect, i + TablaPpal.Length + 2).Index
                                    wviAsterisco = wvCamposSelect.Substring(m, 1)
                                    If wviAsterisco = " " Or wviAsterisco = "," Then
                                        wviEstaBuscando = True
                                    Else
                                        i = i + TablaPpal.Length + 2
                                    End If
                                Else
                                    i = i + TablaPpal.Length + 2
                                End If
                            Loop
                        End If

                        'Busco el campo en concreto
                        i = 0
                        ' Otherwise the bare column name must appear at the start of the list or
                        ' after a space, comma or dot. The regex then skips any letters, dots or
                        ' underscores that follow and needs a space or comma next; the padding
                        ' space lets a name at the end of the list match.
                        Do While Not wviEstaBuscando
                            i = wvCamposSelect.IndexOf(wvtxtCampos, i)
                            If i = -1 Then
                                Exit Do
                            End If
                            If i > 0 Then
                                wviCaracter = wvCamposSelect.Substring(i - 1, 1)
                            Else
                                wviCaracter = " "
                            End If
                            If wviCaracter = " " Or wviCaracter = "," Or wviCaracter = "." Then
                                m = Expreg2.Match(wvCamposSelect & " ", i + wvtxtCampos.Length).Index
                                wviCaracter = (wvCamposSelect & " ").Substring(m, 1)
                                If wviCaracter = " " Or wviCaracter = "," Then
                                    wviEstaBuscando = True
                                Else
                                    i = i + wvtxtCampos.Length
                                End If
                            Else
                                i = i + wvtxtCampos.Length
                            End If
                        Loop
                        If wviEstaBuscando Then
                            Continue For
                        End If

                    End If


                    If wvCamposSelectSubTab <> "" Then
                        wvCamposSelectSubTab = wvCamposSelectSubTab & ","
                    End If
                    wvCamposSelectSubTab = wvCamposSelectSubTab & wvtxtCampos
                Next

            Next
        Next


        If wvCamposSelectSubTab <> "" Then
            ' With RightToLeft, the match started at j finds the last non-space character of the
            ' select list. The new columns are inserted right after it, with a comma added unless
            ' one is already there. Example: 'SELECT a.x FROM' becomes 'SELECT a.x,IdCab,Id FROM'.
            i = Expreg3.Match(Seleccion, j).Index
            If Seleccion.Substring(i, 1) <> "," Then
                wvCamposSelectSubTab = "," & wvCamposSelectSubTab
            End If
            Seleccion = Seleccion.Substring(0, i + 1) & wvCamposSelectSubTab & Seleccion.Substring(i + 1)
        End If

    End Sub

    ''' <summary>
    ''' Needs Sqlda positioned on a row, because each subtable column is read by name. Adds
    ''' SUBTABLAESNULL to each entry, True when that column is DBNull. Collection keys must be
    ''' unique, so a given SubTablas can go through this only once.
    ''' </summary>
    Private Shared Sub prc_InicializaControlNulos2(ByVal TablaPpal As String, ByVal SubTablas As Collection, ByVal Sqlda As SqlDataReader)
        Dim WizQuery As Collection
        Dim WCampos As Integer
        Dim i As Integer
        Dim wvCodigo As String
        Dim wviCampos As Collection
        Dim wviCampo As String

        For Each WizQuery In SubTablas
            wvCodigo = WizQuery("SUBTABLA")
            WCampos = WizQuery("CAMPOS_SUBTABLA").COUNT - 1

            For i = 1 To WCampos
                wviCampos = WizQuery("CAMPOS_SUBTABLA")
                wviCampo = wviCampos("CAMPOSUBTABLA")

                If WizQuery("ALIAS") <> "" Then
                    ' Gives the stored column the same renamed form that
                    ' prc_InicializaControlNulos1 used in its AS clause.
                    wviCampo = wviCampo.Replace(WizQuery("SUBTABLA"), WizQuery("ALIAS").SUBSTRING(2))
                End If

                WizQuery.Add(TypeOf Sqlda.Item(wviCampo) Is DBNull, "SUBTABLAESNULL")
            Next

        Next
    End Sub

    ''' <summary>
    ''' Shared across calls and passed to fnc_Reintento. While it is True, an
    ''' InvalidOperationException in LeerRegistroNuevo returns an empty collection instead of
    ''' retrying again.
    ''' </summary>
    Private Shared ReintentandoLectura As Boolean

    'Devuelve un registrp con la estrutura de la tabla pasada
    Public Shared Function LeerRegistroNuevo(Tabla As String, Ubicacion As String, ParamArray Campos() As Object) As Collection
        ' Kept True while this read runs. The Finally block, or an early return, sets it back to False.
        MantenerConexion = True
        Dim Seleccion As String = ""
        Dim SQLDATAREADER As SqlDataReader
        Dim wCmd As SqlCommand
        Dim wParametros As New List(Of SqlParameter)
        Dim CampoActual As Object
        Dim LeeCampo As Boolean = True
        Dim wConta As Integer = 0
        Dim wRegistro As Collection
        Dim i As Integer
        wRegistro = New Collection
        ' Campos alternates column name and value, so its length must be even. An odd length
        ' pushes Campos(i + 1) out of range inside the Try. With no pairs, an empty collection is
        ' returned before the connection is touched.
        If Campos.Length = 0 Then
            MantenerConexion = False
            Return wRegistro
        End If
        ' An open connection to a database whose name matches Ubicacion, ignoring case, is reused.
        ' Otherwise fnc_AbreConexionBBDD opens one, and if that fails an empty collection is
        ' returned.
        If Not Conexion Is Nothing Then
            If Not V_EstadoConexion = ConnectionState.Closed Then
                If Conexion.Database.ToUpper = Ubicacion.ToUpper Then
                    LeeCampo = False
                End If
            End If
        End If
        If LeeCampo Then
            If Not fnc_AbreConexionBBDD(Ubicacion, 1) Then
                MantenerConexion = False
                Return New Collection
            End If
        End If

        If V_ActivarLOG Then Debug.Print("LeerRegistroNuevo " & Tabla)

        Try

            ' Numbers are written inline with invariant culture, so decimals use a dot; enums go
            ' in as their integer and dates through FormatoSQL. Any other value becomes a
            ' parameter named after its pair's index, holding its ToString text. Example: ('Id',
            ' 5, 'Codigo', 'A1') gives 'Id=5 AND Codigo=@p2 AND '.
            For i = 0 To Campos.Length - 1 Step 2
                If TypeOf (Campos(i + 1)) Is Integer Or TypeOf (Campos(i + 1)) Is Long _
                               Or TypeOf (Campos(i + 1)) Is Short Or TypeOf (Campos(i + 1)) Is UInteger _
                               Or TypeOf (Campos(i + 1)) Is ULong Or TypeOf (Campos(i + 1)) Is UShort _
                               Or TypeOf (Campos(i + 1)) Is Double Then
                    Seleccion = Seleccion & Campos(i).ToString & "=" & Convert.ToString(Campos(i + 1), System.Globalization.CultureInfo.InvariantCulture) & " AND "
                ElseIf TypeOf (Campos(i + 1)) Is [Enum] Then
                    Seleccion = Seleccion & Campos(i).ToString & "=" & CInt(Campos(i + 1)).ToString & " AND "
                ElseIf TypeOf (Campos(i + 1)) Is Date Or TypeOf (Campos(i + 1)) Is DateTime Then
                    Seleccion = Seleccion & Campos(i).ToString & "=" & CDate(Campos(i + 1)).FormatoSQL(True) & " AND "
                Else
                    Seleccion = Seleccion & Campos(i).ToString & "=@p" & i.ToString & " AND "
                    wParametros.Add(New SqlParameter("@p" & i.ToString, Campos(i + 1).ToString))
                End If

            Next

            ' Dropping four characters removes 'AND ' but leaves the space, giving 'SELECT * FROM
            ' T WHERE Id=5 AND Codigo=@p2 ;'.
            Seleccion = "SELECT * FROM " & Tabla & " WHERE " & Seleccion.Left(Len(Seleccion) - 4) & ";"
            wCmd = New SqlCommand(Seleccion, Conexion)
            ' Commands on a connection with an open local transaction must be enlisted in it, or
            ' ExecuteReader fails.
            If EnTransaccion Then wCmd.Transaction = ActualTransaccion
            wCmd.Parameters.AddRange(wParametros.ToArray)
            SQLDATAREADER = wCmd.ExecuteReader
            If SQLDATAREADER.HasRows Then

                ' Loads only the first row; wConta ends the loop at the second Read. Null values
                ' are replaced by fnc_ValorNuloDB for the column's type name, and each value is
                ' keyed by column name.
                Do While SQLDATAREADER.Read()
                    If wConta > 0 Then
                        Exit Do
                    End If
                    For i = 0 To SQLDATAREADER.FieldCount - 1
                        If TypeOf (SQLDATAREADER(i)) Is DBNull Then
                            CampoActual = fnc_ValorNuloDB(SQLDATAREADER.GetFieldType(i).ToString)
                        Else
                            CampoActual = SQLDATAREADER(i)
                        End If
                        wRegistro.Add(CampoActual, SQLDATAREADER.GetName(i))
                    Next
                    wConta = wConta + 1
                Loop

            End If
            wCmd.Dispose()
            SQLDATAREADER.Close()
            SQLDATAREADER.Dispose()

        Catch exInvalidOperation As System.InvalidOperationException
            ' Retries the whole read once with the same arguments. The inner call's Finally closes the
            ' connection and clears MantenerConexion before this call's Finally runs again.
            If ReintentandoLectura Then
                wRegistro = New Collection
            Else
                wRegistro = fnc_Reintento(ReintentandoLectura, Function() LeerRegistroNuevo(Tabla, Ubicacion, Campos))
            End If

        Catch ex As Exception
            ' Any other error, including an odd-length Campos, discards the fields already added.
            wRegistro = New Collection
        Finally
            ' Runs after success and after either catch, so the connection is closed even when an
            ' open one was reused. The early returns before the Try skip this.
            fnc_CierraConexion(False)
            MantenerConexion = False
        End Try

        Return wRegistro
    End Function


End Class
