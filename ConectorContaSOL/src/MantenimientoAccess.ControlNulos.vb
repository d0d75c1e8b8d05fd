' Supports Access queries run through OleDb in two ways. First, it parses a SELECT with LEFT JOINs
' into a SubTablas collection: one entry per joined table, holding its name, alias and the
' main-table and subtable fields of its first ON condition. The select list is extended so those
' columns come back. Second, for a current row it flags which joined sides are DBNull and picks
' what to show for a joined field from the main-table key value. prc_InicializaControlNulos1 must
' rewrite the SQL before it runs, since prc_InicializaControlNulos2 reads the columns it appends
' from a reader already positioned on a row. LeerRegistroNuevo separately reads the first row
' matching field/value pairs into a Collection keyed by column name.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class MantenimientoAccess

    ''' <summary>
    ''' Answers whether the main-table key named by Campo("CAMPOTABLAPPAL") holds a value. It
    ''' returns "" when the key is zero or blank, the 12/30/1899 date when the key is that date, and
    ''' "No existe..." for any other key value; a DBNull key counts as empty. Other column types
    ''' return the raw value, or "" for DBNull. Messages appear only when Programando.ini sits in
    ''' the application folder.
    ''' </summary>
    Public Shared Function fnc_ValorONoExiste(ByRef Registro As OleDbDataReader, ByRef Campo As Collection, ByRef CampoSubTablaLeftJoin As String) As Object

        Dim CampoTablaPpal As String
        CampoTablaPpal = Campo.Item("CAMPOTABLAPPAL")
        Dim i As Object
        Dim Ordinal As Integer
        Dim Tipo As String


        ' Resume Next lets a missing column be reported without aborting. Registro.Item with that
        ' name still fails further down and ends in ErrControlError, which returns Nothing.
        On Error Resume Next
        Ordinal = Registro.GetOrdinal(CampoTablaPpal)
        Tipo = Registro.GetFieldType(Ordinal).ToString
        If Err.Number <> 0 Then
            If File.Exists(Rutinas.appPath(False) & "\Programando.ini") Then
                Mensajes.msgTexto("Falta campo " & CampoTablaPpal & " en la consulta", 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
            End If
        End If
        On Error GoTo ErrControlError


        Select Case Tipo
            ' Example: a key of 0 or DBNull gives "", and a key of 15 gives "No existe...".
            Case "System.Decimal", "System.Double", "System.Single", "System.Int64", "System.Int32", "System.Int16", "System.Integer", "System.Long", "System.Byte"

                If IsDBNull(Registro.Item(CampoTablaPpal)) Then
                    i = 0
                Else
                    i = Registro.Item(CampoTablaPpal)
                End If
                If i = 0 Then
                    fnc_ValorONoExiste = ""
                Else
                    fnc_ValorONoExiste = "No existe..."

                End If

            ' 12/30/1899 serves as the empty date on both sides, so a null date comes back as that
            ' date rather than as "".
            Case "System.DateTime"
                If IsDBNull(Registro.Item(CampoTablaPpal)) Then
                    i = #12/30/1899#
                Else
                    i = Registro.Item(CampoTablaPpal)
                End If
                If i = #12/30/1899# Then
                    fnc_ValorONoExiste = #12/30/1899#

                Else
                    fnc_ValorONoExiste = "No existe..."
                End If

            Case "System.String"
                If IsDBNull(Registro.Item(CampoTablaPpal)) Then
                    i = ""
                Else
                    i = Registro.Item(CampoTablaPpal)
                End If
                ' Whitespace-only keys count as empty, so "  " gives "" and "A1" gives "No
                ' existe...".
                If i.Trim = "" Then
                    fnc_ValorONoExiste = ""
                Else
                    fnc_ValorONoExiste = "No existe..."
                End If
            Case Else
                If IsDBNull(Registro.Item(CampoTablaPpal)) Then
                    i = ""
                Else
                    i = Registro.Item(CampoTablaPpal)
                End If
                fnc_ValorONoExiste = i
        End Select

        Exit Function

' The function's result stays unassigned here, so callers receive Nothing after any error.
ErrControlError:

        If File.Exists(Rutinas.appPath(False) & "\Programando.ini") Then
            Mensajes.msgTexto("Error en campo " & CampoTablaPpal & vbCrLf & vbCrLf & Err.Description, 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
        End If

    End Function
    ''' <summary>
    ''' Does the same type test as fnc_ValorONoExiste but returns the joined column named by
    ''' CampoSubTablaLeftJoin when the main-table key has a value. An empty key gives "" or the
    ''' 12/30/1899 date. Unlike fnc_ValorONoExiste, the key is compared directly without first
    ''' mapping DBNull.
    ''' </summary>
    Public Shared Function fnc_ValorOEnBlanco(ByRef Registro As OleDbDataReader, ByRef Campo As Collection, ByRef CampoSubTablaLeftJoin As String) As Object

        Dim CampoTablaPpal As String
        CampoTablaPpal = Campo.Item("CAMPOTABLAPPAL")

        Dim Tipo As String

        On Error Resume Next
        Tipo = Registro.GetFieldType(Registro.GetOrdinal(CampoTablaPpal)).ToString
        If Err.Number <> 0 Then
            If File.Exists(Rutinas.appPath(False) & "\Programando.ini") Then
                Mensajes.msgTexto("Falta campo " & CampoTablaPpal & " en la consulta", 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
            End If
        End If
        On Error GoTo ErrControlError

        Select Case Tipo
            Case "System.Decimal", "System.Double", "System.Single", "System.Int64", "System.Int32", "System.Int16", "System.Integer", "System.Long", "System.Byte"
                ' Example: key 0 gives ""; key 7 gives whatever the subtable column holds on this
                ' row.
                If Registro.Item(CampoTablaPpal) = 0 Then
                    fnc_ValorOEnBlanco = ""
                Else
                    fnc_ValorOEnBlanco = Registro.Item(CampoSubTablaLeftJoin)

                End If
            Case "System.DateTime"
                If Registro.Item(CampoTablaPpal) = #12/30/1899# Then
                    fnc_ValorOEnBlanco = #12/30/1899#

                Else
                    fnc_ValorOEnBlanco = Registro.Item(CampoSubTablaLeftJoin)

                End If

            Case "System.String"
                If Registro.Item(CampoTablaPpal).Trim = "" Then
                    fnc_ValorOEnBlanco = ""

                Else
                    fnc_ValorOEnBlanco = Registro.Item(CampoSubTablaLeftJoin)
                End If
            ' Other key types skip the empty test and always return the subtable column.
            Case Else
                fnc_ValorOEnBlanco = Registro.Item(CampoSubTablaLeftJoin)
        End Select


        Exit Function

ErrControlError:

        If File.Exists(Rutinas.appPath(False) & "\Programando.ini") Then
            Mensajes.msgTexto("Error en campo " & CampoTablaPpal & vbCrLf & vbCrLf & Err.Description, 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
        End If

    End Function

    ''' <summary>
    ''' Rewrites Seleccion in place and sets TablaPpal. For every LEFT JOIN whose ON condition
    ''' starts with the main table, it adds an entry to SubTablas. The SQL must keep the shapes
    ''' parsed here: a name followed by a space, optional "AS alias", and conditions written
    ''' "Main.field = Sub.field".
    ''' </summary>
    Private Shared Sub prc_InicializaControlNulos1(ByRef Seleccion As String, ByRef TablaPpal As String, ByVal SubTablas As Collection)

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim kk As Integer
        Dim m As Integer
        Dim kkk As Integer
        Dim PosFrom As Integer

        Dim Subtabla As String
        Dim CamposSubTabla As Collection
        Dim DatosSubTabla As Collection
        Dim CamposTablaPpal As String
        Dim CamposSubTabla1 As String
        Dim CamposSubTabla2 As String
        Dim Campo As String
        Dim Igual As Boolean
        Dim Correcto As Boolean

        Dim Substr As String

        Dim x As String
        Dim y As String

        Dim exR As New Regex("[a-zA-Z_]")
        Dim exR1 As New Regex("[^a-zA-Z_]")
        Dim exRTablaPpal As New Regex("[^a-zA-Z._]")
        Dim exRReverso As New Regex("[^ ]", RegexOptions.RightToLeft)

        ' The main table name runs from the first letter or underscore after " FROM " up to the
        ' next space. For example, "... FROM TbFacturas LEFT JOIN ..." gives "TbFacturas".
        PosFrom = Seleccion.IndexOf(" FROM ")
        j = exR.Match(Seleccion, PosFrom + 6).Index
        k = Seleccion.IndexOf(" ", j + 1) - 1
        TablaPpal = Seleccion.Substring(j, k - j + 1)


        ' LEFT JOIN scanning starts just past the main table name, and j moves forward through
        ' each join so no clause is read twice.
        j = k + 1
        Do
            i = Seleccion.IndexOf(" LEFT JOIN ", j)

            If i = -1 Then
                Exit Do
            End If

            ' 11 is the length of " LEFT JOIN ", so the match starts right after it.
            j = exR.Match(Seleccion, i + 11).Index
            k = Seleccion.IndexOf(" ", j + 1) - 1
            Subtabla = Seleccion.Substring(j, k - j + 1)

            ' The 8-character window starts at the subtable's last character, so an alias is only
            ' seen when " AS " follows the name directly. Here kk is relative to k.
            Campo = Seleccion.Substring(k, 8)

            x = ""
            kk = Campo.IndexOf(" AS ")   'miramos si en la cadena " subtabla AS alias" hay alias
            If kk <> -1 Then
                j = exR.Match(Seleccion, k + kk + 4).Index
                k = exR1.Match(Seleccion, j).Index - 1
                x = Seleccion.Substring(j, k - j + 1)
            End If

            ' m = -1 means the first condition, found after " ON ". On later passes m holds the "
            ' AND " found at the end of the previous pass, and i + 4 lands on its trailing space,
            ' which exR skips.
            m = -1
            Do
                j = k + 1
                If m = -1 Then
                    i = Seleccion.IndexOf(" ON ", j)
                Else
                    i = m
                End If
                If i = -1 Then
                    If File.Exists(Rutinas.appPath(False) & "\Programando.ini") Then
                        Mensajes.msgTexto("Falta ON en la orden sql cerca de " & Seleccion.Substring(k), 0, "", False, "", False, Nothing, False, False, Nothing, False, False, Nothing, False, False, Nothing, False)
                    End If
                End If

                j = exR.Match(Seleccion, i + 4).Index
                k = Seleccion.IndexOf(".", j + 1) - 1
                ' Both this qualifier and TablaPpal lose their first two characters before
                ' comparing. For example, "ON TbFacturas.Cliente = TbClientes.Codigo" gives
                ' "Facturas", main field "Cliente" and subtable field "Codigo".
                CamposSubTabla1 = Seleccion.Substring(j + 2, k - j - 1)

                j = k + 1
                m = Seleccion.IndexOf("=", j)
                CamposTablaPpal = Trim(Seleccion.Substring(j + 1, m - j - 1))

                j = Seleccion.IndexOf(".", m + 1) + 1
                k = exR1.Match(Seleccion, j).Index - 1
                CamposSubTabla2 = Seleccion.Substring(j, k - j + 1)

                ' Conditions whose left side is not the main table are ignored, so the main table
                ' must be written first in each condition.
                If CamposSubTabla1 = TablaPpal.Substring(2) Then
                    If x = "" Then
                        y = Subtabla.Substring(2)
                    Else
                        y = x.Substring(2)
                    End If

                    ' The key is the alias when present, otherwise the subtable name, both without
                    ' their first two characters. A table joined twice under different aliases
                    ' therefore gets separate entries.
                    If Not SubTablas.Contains(y) Then
                        DatosSubTabla = New Collection

                        DatosSubTabla.Add(Subtabla.Substring(2), "SUBTABLA")
                        DatosSubTabla.Add(x, "ALIAS")

                        CamposSubTabla = New Collection
                        DatosSubTabla.Add(CamposSubTabla, "CAMPOS_SUBTABLA") ' campos de la subtabla

                        SubTablas.Add(DatosSubTabla, y)
                    Else
                        If x = "" Then
                            y = Subtabla.Substring(2)
                        Else
                            y = x.Substring(2)
                        End If

                        DatosSubTabla = SubTablas.Item(y)
                        CamposSubTabla = DatosSubTabla.Item("CAMPOS_SUBTABLA")
                    End If

                    ' Only the first recorded condition of a subtable is kept; later AND
                    ' conditions for it add nothing.
                    If Not CamposSubTabla.Contains("CAMPOTABLAPPAL") Then
                        CamposSubTabla.Add(CamposTablaPpal, "CAMPOTABLAPPAL")
                        CamposSubTabla.Add(CamposSubTabla2, "CAMPOSUBTABLA")
                    End If
                End If

                j = k + 1

                ' A following AND is treated as part of this ON only when no JOIN, closing
                ' parenthesis or WHERE comes before it. Otherwise it belongs to a later clause.
                m = Seleccion.IndexOf(" AND ", j)
                If m = -1 Then
                    Exit Do
                End If

                kkk = Seleccion.IndexOf(" JOIN ", j)
                If kkk <> -1 Then
                    If kkk < m Then
                        Exit Do
                    End If
                End If

                kkk = Seleccion.IndexOf(")", j)
                If kkk <> -1 Then
                    If kkk < m Then
                        Exit Do
                    End If
                End If

                kkk = Seleccion.IndexOf(" WHERE ", j)
                If kkk <> -1 Then
                    If kkk < m Then
                        Exit Do
                    End If
                End If
            Loop
        Loop


        'let nuevo cogemos los campos de la tabla principal
        j = Seleccion.IndexOf("SELECT ") + 7
        ' y is the select list text between "SELECT " and " FROM ", used only to test which fields
        ' are already returned.
        y = Seleccion.Substring(j, PosFrom - j)

        'sacamos los campos de la tabla ppal
        Dim texto As String
        texto = ""

        ' Pass 1 collects subtable fields and pass 2 collects main-table join fields, so all
        ' subtable fields are appended before main ones.
        For kk = 1 To 2
            For Each DatosSubTabla In SubTablas
                ' CAMPOS_SUBTABLA holds two entries, so the count minus one is 1 and the body runs
                ' once per subtable.
                kkk = DatosSubTabla.Item("CAMPOS_SUBTABLA").COUNT - 1
                For j = 1 To kkk
                    CamposSubTabla = DatosSubTabla.Item("CAMPOS_SUBTABLA") 'Campos de tablas externas
                    If kk = 1 Then
                        Campo = CamposSubTabla.Item("CAMPOSUBTABLA")
                    Else
                        Campo = CamposSubTabla.Item("CAMPOTABLAPPAL")
                    End If
                    If kk = 1 AndAlso DatosSubTabla.Item("ALIAS") <> "" Then
                        ' An aliased subtable field is renamed with AS so the result column
                        ' carries the alias. prc_InicializaControlNulos2 builds the same name to
                        ' look it up.
                        Campo = DatosSubTabla.Item("ALIAS") & "." & Campo & " AS " &
                            Campo.Replace(DatosSubTabla.Item("SUBTABLA"), DatosSubTabla.Item("ALIAS").SUBSTRING(2))
                    Else
                        ' Igual marks a field already present in the select list; such fields are
                        ' not appended. Aliased subtable fields skip this test and are always
                        ' appended.
                        Igual = False
                        If kk = 2 Then
                            i = 0
                            Do While Not Igual
                                ' A standalone "TablaPpal.*", preceded by the start, a space, a
                                ' comma or "(" and followed by a space or comma, already returns
                                ' every main field.
                                i = y.IndexOf(TablaPpal & ".*", i)
                                If i = -1 Then
                                    Exit Do
                                Else
                                    Correcto = True
                                    If i > 0 Then
                                        Substr = y.Substring(i - 1, 1)
                                        If Substr <> " " And Substr <> "," And Substr <> "(" Then
                                            Correcto = False
                                        End If
                                    End If
                                    If Correcto Then
                                        m = exRTablaPpal.Match(y, i + TablaPpal.Length + 2).Index
                                        Substr = y.Substring(m, 1)
                                        If Substr = " " Or Substr = "," Then
                                            Igual = True
                                        Else
                                            i = i + TablaPpal.Length + 2
                                        End If
                                    Else
                                        i = i + TablaPpal.Length + 2
                                    End If
                                End If
                            Loop
                        End If
                        i = 0
                        Do While Not Igual
                            ' A match counts when preceded by the start, a space, a comma or a
                            ' dot, and when the next character other than a letter, dot or
                            ' underscore is a space or comma.
                            i = y.IndexOf(Campo, i)
                            If i = -1 Then
                                Exit Do
                            End If
                            If i > 0 Then
                                Substr = y.Substring(i - 1, 1)
                            Else
                                Substr = " "
                            End If
                            If Substr = " " Or Substr = "," Or Substr = "." Then
                                m = exRTablaPpal.Match(y, i + Campo.Length).Index

                                Substr = y.Substring(m, 1)
                                If Substr = " " Or Substr = "," Then
                                    Igual = True
                                Else
                                    i = i + Campo.Length
                                End If
                            Else
                                i = i + Campo.Length
                            End If
                        Loop
                        If Igual Then
                            Continue For
                        End If
                    End If

                    If texto <> "" Then
                        texto = texto & ","
                    End If

                    texto = texto & Campo
                Next
            Next
        Next
        If texto <> "" Then
            ' Searching right to left from PosFrom finds the last non-space character before "
            ' FROM ". The new fields go right after it, with a comma added unless one is already
            ' there.
            i = exRReverso.Match(Seleccion, PosFrom).Index
            If Seleccion.Substring(i, 1) <> "," Then
                texto = "," & texto
            End If
            ' For example, "SELECT TbFacturas.* FROM TbFacturas LEFT JOIN TbClientes ON
            ' TbFacturas.Cliente = TbClientes.Codigo" becomes "SELECT TbFacturas.*,Codigo FROM
            ' ...". Cliente is skipped because of TbFacturas.*.
            Seleccion = Seleccion.Substring(0, i + 1) & texto & Seleccion.Substring(i + 1)
        End If
    End Sub
    ''' <summary>
    ''' Sqlda must be on a current row of the query rewritten by prc_InicializaControlNulos1.
    ''' Collection.Add fails on an existing key, so SUBTABLAESNULL can be added only once to each
    ''' subtable entry.
    ''' </summary>
    Private Shared Sub prc_InicializaControlNulos2(ByVal TablaPpal As String, ByVal SubTablas As Collection, ByVal Sqlda As OleDbDataReader)

        Dim j As Integer
        Dim k As Integer
        Dim Subtabla As String
        Dim Campo As String
        Dim DatosSubTabla As Collection
        Dim CamposSubTabla As Collection

        For Each DatosSubTabla In SubTablas
            Subtabla = DatosSubTabla.Item("SUBTABLA")
            k = DatosSubTabla.Item("CAMPOS_SUBTABLA").COUNT - 1
            For j = 1 To k

                CamposSubTabla = DatosSubTabla.Item("CAMPOS_SUBTABLA")
                Campo = CamposSubTabla.Item("CAMPOSUBTABLA")
                If DatosSubTabla.Item("ALIAS") <> "" Then
                    ' This builds the same AS name that prc_InicializaControlNulos1 gave aliased
                    ' fields, so the lookup by name finds the appended column.
                    Campo = Campo.Replace(DatosSubTabla.Item("SUBTABLA"), DatosSubTabla.Item("ALIAS").SUBSTRING(2))
                End If

                ' True when the subtable column is DBNull on this row, which is how a LEFT JOIN
                ' reports an unmatched subtable.
                DatosSubTabla.Add(TypeOf Sqlda.Item(Campo) Is DBNull, "SUBTABLAESNULL")
            Next
        Next

    End Sub
    ''' <summary>
    ''' Campos holds name/value pairs, for example ("Id", 5, "Nombre", "Ana"). Any failure,
    ''' including an odd pair count that overruns Campos(i + 1), is caught and yields an empty
    ''' Collection.
    ''' </summary>
    Public Shared Function LeerRegistroNuevo(ByVal Tabla As String, ByVal Ubicacion As String, ByVal ParamArray Campos() As Object) As Collection

        ' MantenerConexion and the timer restart keep the connection from being closed by the
        ' timer while this read runs; Finally clears the flag.
        MantenerConexion = True
        If timCierraConexion IsNot Nothing Then
            timCierraConexion.Stop()
            timCierraConexion.Start()
        End If
        Dim Sqlda As OleDb.OleDbDataReader = Nothing
        Dim comando As OleDb.OleDbCommand
        Dim MiSelect As String
        Dim field As Object
        Dim CierraConn As Boolean = True
        Dim NReg As Integer
        Dim Valores As New List(Of Object)

        MiSelect = ""
        LeerRegistroNuevo = New Collection

        If Campos.Length = 0 Then
            Exit Function
        End If

        prc_CompruebaEjecucionTimer(fnc_NumeroConn(Ubicacion))

        ' An open connection is reused only when its DataSource equals Ubicacion ignoring case;
        ' otherwise a new one must open or an empty result is returned.
        If Conexion(fnc_NumeroConn(Ubicacion)) IsNot Nothing AndAlso V_EstadoConexion(fnc_NumeroConn(Ubicacion)) <> ConnectionState.Closed AndAlso Conexion(fnc_NumeroConn(Ubicacion)).DataSource.ToUpper = Ubicacion.ToUpper Then
            CierraConn = False
        Else
            If Not fnc_AbreConexionBBDD(Ubicacion) Then
                LeerRegistroNuevo = New Collection
                Exit Function
            End If
        End If

        TextoLOG("LeerRegistroNuevo " & Tabla)
        Try

            For i As Integer = 0 To Campos.Length - 1 Step 2
                If TypeOf (Campos(i + 1)) Is Integer Or TypeOf (Campos(i + 1)) Is Long Or TypeOf (Campos(i + 1)) Is Short Or TypeOf (Campos(i + 1)) Is UInteger Or TypeOf (Campos(i + 1)) Is ULong Or TypeOf (Campos(i + 1)) Is UShort Or TypeOf (Campos(i + 1)) Is Double Then
                    ' Numbers are inlined with invariant culture, so 2.5 is written "2.5" whatever
                    ' the regional decimal separator. Decimal and Single are not listed and go
                    ' through the parameter branch as text.
                    MiSelect = MiSelect & Campos(i).ToString & "=" & Convert.ToString(Campos(i + 1), System.Globalization.CultureInfo.InvariantCulture) & " AND "
                ElseIf TypeOf (Campos(i + 1)) Is [Enum] Then
                    MiSelect = MiSelect & Campos(i).ToString & "=" & CType(Campos(i + 1), Integer).ToString & " AND "
                ElseIf TypeOf (Campos(i + 1)) Is Date Or TypeOf (Campos(i + 1)) Is DateTime Then
                    MiSelect = MiSelect & Campos(i).ToString & "=" & CType(Campos(i + 1), Date).FormatoSQL(True) & " AND "
                Else
                    ' OleDb binds "?" by position, so values are added to Valores in the same
                    ' order as the placeholders.
                    MiSelect = MiSelect & Campos(i).ToString & "=? AND "
                    Valores.Add(Campos(i + 1).ToString)
                End If
            Next
            ' Cutting the last four characters removes the trailing "AND " but keeps a space. The
            ' example pairs give "SELECT * FROM T WHERE Id=5 AND Nombre=? ;" with "Ana" bound.
            MiSelect = "SELECT * FROM " & Tabla & " WHERE " & Left(MiSelect, Len(MiSelect) - 4) & ";"

            comando = New OleDb.OleDbCommand(MiSelect, Conexion(fnc_NumeroConn(Ubicacion)))
            For Each Valor As Object In Valores
                comando.Parameters.AddWithValue("?", Valor)
            Next
            Sqlda = comando.ExecuteReader()
            NReg = 0
            If Sqlda.HasRows Then
                Do While Sqlda.Read
                    ' Only the first matching row is copied; any further rows end the loop.
                    If NReg > 0 Then
                        Exit Do
                    End If
                    For j As Integer = 0 To Sqlda.FieldCount - 1
                        ' DBNull is replaced by fnc_ValorNuloDB for the column's type name, so
                        ' callers get a typed default instead of DBNull.
                        If TypeOf (Sqlda.Item(j)) Is DBNull Then
                            field = fnc_ValorNuloDB(Sqlda.GetFieldType(j).ToString)
                        Else
                            field = Sqlda.Item(j)
                        End If
                        LeerRegistroNuevo.Add(field, Sqlda.GetName(j))

                    Next
                    NReg += 1
                Loop
            End If

            comando.Dispose()
            Sqlda.Close()
            Sqlda.Dispose()

        Catch ex As Exception
            Dim CierraCNX As Boolean
            CierraCNX = True
            Debug.Print("LeerRegistroNuevo(" & Tabla & ")" & vbCrLf & ex.Message)
            LeerRegistroNuevo = New Collection
        Finally
            ' This runs on both success and failure, closing a reader left open by an exception
            ' and then the connection.
            If Sqlda IsNot Nothing AndAlso Not Sqlda.IsClosed Then Sqlda.Close()
            fnc_CierraConexion(False)
            MantenerConexion = False

        End Try

    End Function
End Class
