' Applies numbered schema upgrades to a company's Access database, one shared function per upgrade
' step, each acting only for the application returned by App.AplicacionActiva. Every step opens a
' transaction on the given location, runs a chain of DDL and data statements through Ejecuta,
' fnc_AñadirColumna, fnc_ValorDefectoColumna and CargaTabla, and threads a single Boolean through
' them. Each statement is guarded by that Boolean, so the first failure stops the rest, and the
' result is handed to FinTransaccion in a Finally block. The steps build on each other: version 4
' seeds T_DOC, which version 3 creates, so they must run in ascending order.
Option Explicit On
Imports System.Diagnostics.CodeAnalysis
Imports ConectorContaSOL.BBDD

Partial Public Class MantenimientoAccess

    ''' <summary>
    ''' Upgrade step 2, which adds, drops or recreates objects depending on the active application.
    ''' When the application matches none of the cases, nothing runs and the function returns True.
    ''' </summary>
    Public Shared Function fnc_ActualizarEmpresaVersion2(ByVal Ubicacion As String) As Boolean

        ' Cor holds the running result. The "If Cor Then Cor = Cor And" pattern means a statement
        ' executes only while all earlier ones succeeded, so after a failure the remaining lines
        ' are skipped rather than run against a half-changed schema.
        Dim Cor As Boolean = True

        Try

            ' The transaction is opened inside the Try so that a failure while opening is also
            ' caught, and FinTransaccion still runs in Finally.
            IniciaTransaccion(Ubicacion)

            Select Case App.AplicacionActiva
                Case eAplicacionActual.FactuSOL
                    ' Adding a column is always paired with setting its default afterwards. In VB
                    ' the argument """""" is the two-character text "", which is the SQL
                    ' empty-string literal, so text columns default to an empty string and INTEGER
                    ' columns get "0".
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_ART", "DELART", "TEXT(255)", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_ART", "DELART", """""", E_Fich)
                Case eAplicacionActual.GestorSOL
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_FAB", "BIBFAB", "TEXT(34)", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_FAB", "BIBFAB", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_FAB", "BICFAB", "TEXT(11)", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_FAB", "BICFAB", """""", E_Fich)
                Case eAplicacionActual.NominaSOL
                    ' NominaSOL removes two columns from F_NOM. A drop fails if the column is
                    ' already gone, which would make this step return False.
                    If Cor Then Cor = Cor And Ejecuta("ALTER TABLE F_NOM DROP COLUMN USMNOM;", E_Fich)
                    If Cor Then Cor = Cor And Ejecuta("ALTER TABLE F_NOM DROP COLUMN FEMNOM;", E_Fich)
                Case eAplicacionActual.ContaSOL
                    ' F_349 is dropped and rebuilt with the full column list. The CREATE only runs
                    ' if the DROP succeeded, so the table must exist before this step.
                    If Cor Then Cor = Cor And Ejecuta("DROP TABLE F_349;", E_Fich)
                    ' Each text column defaults to "" (the doubled quotes inside the VB literal)
                    ' and each numeric or money column defaults to 0. COD349 is the only column
                    ' declared NOT NULL, because it forms the key.
                    If Cor Then Cor = Cor And Ejecuta("CREATE TABLE F_349 ( " _
                        & "COD349 INTEGER NOT NULL DEFAULT 0, " _
                        & "NIF349 TEXT(15) DEFAULT """", " _
                        & "CLA349 TEXT(1) DEFAULT """", " _
                        & "NOM349 TEXT(100) DEFAULT """", " _
                        & "PAI349 TEXT(3) DEFAULT """", " _
                        & "IMP349 MONEY DEFAULT 0, " _
                        & "EJE349 INTEGER DEFAULT 0, " _
                        & "PER349 INTEGER DEFAULT 0, " _
                        & "NIFR349 TEXT(15) DEFAULT """", " _
                        & "PAIR349 TEXT(2) DEFAULT """", " _
                        & "CLAR349 INTEGER DEFAULT 0, " _
                        & "NOMR349 TEXT(40) DEFAULT """", " _
                        & "IMPR349 MONEY DEFAULT 0, " _
                        & "TIP349 INTEGER DEFAULT 0, " _
                        & "MPE349 TEXT(2) DEFAULT """");", E_Fich)
                    ' WITH PRIMARY turns this index into the table's primary key on COD349. It is
                    ' created after the table because it refers to it.
                    If Cor Then Cor = Cor And Ejecuta("CREATE INDEX F_349_PK ON F_349 (COD349) WITH PRIMARY;", E_Fich)
                Case eAplicacionActual.TpvSOL
                    ' TpvSOL receives the same three TPVID columns on F_ING, F_RET and F_ANT that
                    ' step 5 later adds for FactuSOL.
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_ING", "TPVIDING", "TEXT(16)", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_ING", "TPVIDING", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_RET", "TPVIDRET", "TEXT(16)", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_RET", "TPVIDRET", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_ANT", "TPVIDANT", "TEXT(16)", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_ANT", "TPVIDANT", """""", E_Fich)
            End Select

        Catch ex As Exception
            ' Any exception, whether from opening the transaction or from a statement, is turned
            ' into a False result, so callers never see the exception itself.
            Cor = False
        Finally
            ' FinTransaccion is called with the final Cor on every path (success, a failed
            ' statement or an exception), so the transaction is always closed with the real
            ' outcome.
            FinTransaccion(Cor, True)
        End Try

        ' True means every executed statement succeeded, or that no case matched the active
        ' application.
        Return Cor

    End Function

    ''' <summary>
    ''' Upgrade step 3. FactuSOL gets the largest change: old cash columns and table F_ACA are
    ''' removed, four new T_ tables with primary keys are created, and TPVID/TER columns are added
    ''' to the document tables.
    ''' </summary>
    Public Shared Function fnc_ActualizarEmpresaVersion3(ByVal Ubicacion As String) As Boolean

        Dim Cor As Boolean = True

        Try

            IniciaTransaccion(Ubicacion)

            Select Case App.AplicacionActiva
                Case eAplicacionActual.FactuSOL
                    ' Drops come first, so if F_ACA or any of these columns no longer exists,
                    ' everything else in this case is skipped and the step fails.
                    If Cor Then Cor = Cor And Ejecuta("DROP TABLE F_ACA;", E_Fich)
                    If Cor Then Cor = Cor And Ejecuta("ALTER TABLE F_ALB DROP COLUMN CAJALB;", E_Fich)
                    If Cor Then Cor = Cor And Ejecuta("ALTER TABLE F_FAC DROP COLUMN CAJFAC;", E_Fich)
                    If Cor Then Cor = Cor And Ejecuta("ALTER TABLE F_LAC DROP COLUMN CATLAC;", E_Fich)
                    If Cor Then Cor = Cor And Ejecuta("ALTER TABLE F_LCO DROP COLUMN CATLCO;", E_Fich)
                    ' FECATE is declared NOT NULL with no default, so any insert into T_ATE must
                    ' supply a date. TERATE and TURATE default to 0 and, together with FECATE,
                    ' form the primary key created next.
                    If Cor Then Cor = Cor And Ejecuta("CREATE TABLE T_ATE ( " _
                        & "TERATE INTEGER NOT NULL DEFAULT 0, " _
                        & "TURATE INTEGER NOT NULL DEFAULT 0, " _
                        & "FECATE DATETIME NOT NULL, " _
                        & "IDEATE TEXT(16) DEFAULT """", " _
                        & "SINATE MONEY DEFAULT 0, " _
                        & "EFEATE MONEY DEFAULT 0, " _
                        & "ANUATE INTEGER DEFAULT 0, " _
                        & "MODATE INTEGER DEFAULT 0, " _
                        & "BI0ATE INTEGER DEFAULT 0, " _
                        & "BI1ATE INTEGER DEFAULT 0, " _
                        & "BI2ATE INTEGER DEFAULT 0, " _
                        & "BI3ATE INTEGER DEFAULT 0, " _
                        & "BI4ATE INTEGER DEFAULT 0, " _
                        & "BI5ATE INTEGER DEFAULT 0, " _
                        & "BI6ATE INTEGER DEFAULT 0, " _
                        & "MO0ATE INTEGER DEFAULT 0, " _
                        & "MO1ATE INTEGER DEFAULT 0, " _
                        & "MO2ATE INTEGER DEFAULT 0, " _
                        & "MO3ATE INTEGER DEFAULT 0, " _
                        & "MO4ATE INTEGER DEFAULT 0, " _
                        & "MO5ATE INTEGER DEFAULT 0, " _
                        & "MO6ATE INTEGER DEFAULT 0, " _
                        & "MO7ATE INTEGER DEFAULT 0, " _
                        & "BIA0ATE INTEGER DEFAULT 0, " _
                        & "BIA1ATE INTEGER DEFAULT 0, " _
                        & "BIA2ATE INTEGER DEFAULT 0, " _
                        & "BIA3ATE INTEGER DEFAULT 0, " _
                        & "BIA4ATE INTEGER DEFAULT 0, " _
                        & "BIA5ATE INTEGER DEFAULT 0, " _
                        & "BIA6ATE INTEGER DEFAULT 0, " _
                        & "MOA0ATE INTEGER DEFAULT 0, " _
                        & "MOA1ATE INTEGER DEFAULT 0, " _
                        & "MOA2ATE INTEGER DEFAULT 0, " _
                        & "MOA3ATE INTEGER DEFAULT 0, " _
                        & "MOA4ATE INTEGER DEFAULT 0, " _
                        & "MOA5ATE INTEGER DEFAULT 0, " _
                        & "MOA6ATE INTEGER DEFAULT 0, " _
                        & "MOA7ATE INTEGER DEFAULT 0, " _
                        & "EFEAATE MONEY DEFAULT 0, " _
                        & "NCIATE INTEGER DEFAULT 0);", E_Fich)
                    ' Composite primary key: one row per terminal, shift and date combination.
                    If Cor Then Cor = Cor And Ejecuta("CREATE INDEX T_ATE_PK ON T_ATE (TERATE, TURATE, FECATE) WITH PRIMARY;", E_Fich)
                    ' T_DOC is created here and seeded by step 4, which inserts its default rows
                    ' only when the table is empty.
                    If Cor Then Cor = Cor And Ejecuta("CREATE TABLE T_DOC ( " _
                        & "CODDOC INTEGER NOT NULL DEFAULT 0, " _
                        & "NOMDOC TEXT(50) DEFAULT """", " _
                        & "DOCDOC TEXT(1) DEFAULT """", " _
                        & "TIPDOC INTEGER DEFAULT 0);", E_Fich)
                    If Cor Then Cor = Cor And Ejecuta("CREATE INDEX T_DOC_PK ON T_DOC (CODDOC) WITH PRIMARY;", E_Fich)
                    ' DOCLTE is part of the key together with CODLTE, so the same CODLTE can
                    ' appear once per DOCLTE value.
                    If Cor Then Cor = Cor And Ejecuta("CREATE TABLE T_LTE ( " _
                        & "CODLTE INTEGER NOT NULL DEFAULT 0, " _
                        & "DOCLTE INTEGER NOT NULL DEFAULT 0, " _
                        & "PUSLTE INTEGER DEFAULT 0, " _
                        & "PIMLTE INTEGER DEFAULT 0, " _
                        & "MODLTE INTEGER DEFAULT 0, " _
                        & "COPLTE INTEGER DEFAULT 0, " _
                        & "TFSLTE TEXT(50) DEFAULT """", " _
                        & "CMOLTE INTEGER DEFAULT 0, " _
                        & "CM2LTE INTEGER DEFAULT 0, " _
                        & "IMDLTE TEXT(255) DEFAULT """", " _
                        & "FICLTE TEXT(255) DEFAULT """");", E_Fich)
                    ' Primary key over CODLTE and DOCLTE, which are the two NOT NULL columns of
                    ' T_LTE.
                    If Cor Then Cor = Cor And Ejecuta("CREATE INDEX T_LTE_PK ON T_LTE (CODLTE, DOCLTE) WITH PRIMARY;", E_Fich)
                    If Cor Then Cor = Cor And Ejecuta("CREATE TABLE T_TUR ( " _
                        & "CODTUR INTEGER NOT NULL DEFAULT 0, " _
                        & "DESTUR TEXT(100) DEFAULT """", " _
                        & "HINTUR TEXT(30) DEFAULT """", " _
                        & "HFITUR TEXT(30) DEFAULT """");", E_Fich)
                    ' T_TUR is keyed only on CODTUR. The remaining columns store text and default
                    ' to "".
                    If Cor Then Cor = Cor And Ejecuta("CREATE INDEX T_TUR_PK ON T_TUR (CODTUR) WITH PRIMARY;", E_Fich)
                    ' From here on, each document table gets a TEXT(16) TPVID column defaulting to
                    ' "", and most also get an INTEGER TER column defaulting to 0. F_LAC and F_LCO
                    ' only get TPVID here; their TER columns are added in step 4.
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_ALB", "TPVIDALB", "TEXT(16)", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_ALB", "TPVIDALB", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_ALB", "TERALB", "INTEGER", "0", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_ALB", "TERALB", "0", E_Fich)
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_FAB", "TPVIDFAB", "TEXT(16)", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_FAB", "TPVIDFAB", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_FAB", "TERFAB", "INTEGER", "0", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_FAB", "TERFAB", "0", E_Fich)
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_FAC", "TPVIDFAC", "TEXT(16)", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_FAC", "TPVIDFAC", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_FAC", "TERFAC", "INTEGER", "0", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_FAC", "TERFAC", "0", E_Fich)
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_LAC", "TPVIDLAC", "TEXT(16)", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_LAC", "TPVIDLAC", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_LCO", "TPVIDLCO", "TEXT(16)", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_LCO", "TPVIDLCO", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_PCL", "TPVIDPCL", "TEXT(16)", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_PCL", "TPVIDPCL", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_PCL", "TERPCL", "INTEGER", "0", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_PCL", "TERPCL", "0", E_Fich)
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_PRE", "TPVIDPRE", "TEXT(16)", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_PRE", "TPVIDPRE", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_PRE", "TERPRE", "INTEGER", "0", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_PRE", "TERPRE", "0", E_Fich)
                Case eAplicacionActual.GestorSOL
                    ' GestorSOL and NominaSOL run the same statement, widening CO1L34 in F_L34 to
                    ' 140 characters.
                    If Cor Then Cor = Cor And Ejecuta("ALTER TABLE F_L34 ALTER COLUMN CO1L34 TEXT(140);", E_Fich)
                Case eAplicacionActual.NominaSOL
                    If Cor Then Cor = Cor And Ejecuta("ALTER TABLE F_L34 ALTER COLUMN CO1L34 TEXT(140);", E_Fich)
            End Select

        Catch ex As Exception
            Cor = False
        Finally
            FinTransaccion(Cor, True)
        End Try

        Return Cor

    End Function

    ''' <summary>
    ''' Upgrade step 4: FactuSOL adds more TER columns and seeds default rows into four lookup
    ''' tables; GestorSOL widens two columns; NominaSOL creates two new tables.
    ''' </summary>
    Public Shared Function fnc_ActualizarEmpresaVersion4(ByVal Ubicacion As String) As Boolean

        Dim Cor As Boolean = True

        Try

            IniciaTransaccion(Ubicacion)

            Select Case App.AplicacionActiva
                Case eAplicacionActual.FactuSOL
                    If Cor Then Cor = Cor And fnc_AñadirColumna("T_DEP", "AGEDEP", "INTEGER", "0", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("T_DEP", "AGEDEP", "0", E_Fich)
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_LCO", "TERLCO", "INTEGER", "0", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_LCO", "TERLCO", "0", E_Fich)
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_LAC", "TERLAC", "INTEGER", "0", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_LAC", "TERLAC", "0", E_Fich)
                    ' T_DEP, T_TER and T_PER are only read and inserted into here, so they must
                    ' already exist. CargaTabla is called even when Cor is already False, but the
                    ' insert that follows it is still guarded by Cor.
                    Dim Tabla As Collection = CargaTabla("SELECT * FROM T_DEP", E_Fich, "", True)
                    ' The seed is inserted only when the table has no rows. A table that already
                    ' has any row, even one unrelated to code 1, is left as it is, which keeps
                    ' reruns from adding duplicates.
                    If Tabla.Count = 0 Then If Cor Then Cor = Cor And Ejecuta("INSERT INTO T_DEP (CODDEP, NOMDEP, PERDEP) VALUES (1, 'Dependiente', 1);", E_Fich)
                    Tabla = CargaTabla("SELECT * FROM T_TER", E_Fich, "", True)
                    If Tabla.Count = 0 Then If Cor Then Cor = Cor And Ejecuta("INSERT INTO T_TER (CODTER, DESTER) VALUES (1, 'Terminal');", E_Fich)
                    Tabla = CargaTabla("SELECT * FROM T_PER", E_Fich, "", True)
                    ' The default profile row receives a fixed 40-character CADPER string, written
                    ' exactly as it appears in the code.
                    If Tabla.Count = 0 Then If Cor Then Cor = Cor And Ejecuta("INSERT INTO T_PER (CODPER, DESPER, CADPER) VALUES (1, 'Por defecto', '1111010000011111111011110111111111111111');", E_Fich)
                    Tabla = CargaTabla("SELECT * FROM T_DOC", E_Fich, "", True)
                    ' If T_DOC is empty, three rows are inserted with codes 1, 2 and 3. Two of
                    ' them share DOCDOC 'F' and differ only in TIPDOC (2 versus 1).
                    If Tabla.Count = 0 Then
                        If Cor Then Cor = Cor And Ejecuta("INSERT INTO T_DOC (CODDOC, NOMDOC, DOCDOC, TIPDOC) VALUES (1, 'Factura simplificada', 'F', 2);", E_Fich)
                        If Cor Then Cor = Cor And Ejecuta("INSERT INTO T_DOC (CODDOC, NOMDOC, DOCDOC, TIPDOC) VALUES (2, 'Albarán', 'A', 1);", E_Fich)
                        If Cor Then Cor = Cor And Ejecuta("INSERT INTO T_DOC (CODDOC, NOMDOC, DOCDOC, TIPDOC) VALUES (3, 'Factura', 'F', 1);", E_Fich)
                    End If
                Case eAplicacionActual.GestorSOL
                    ' Widens PTEFRE and PTEFRD to TEXT(30) in the GestorSOL tables F_FRE and
                    ' F_FRD.
                    If Cor Then Cor = Cor And Ejecuta("ALTER TABLE F_FRE ALTER COLUMN PTEFRE TEXT(30);", E_Fich)
                    If Cor Then Cor = Cor And Ejecuta("ALTER TABLE F_FRD ALTER COLUMN PTEFRD TEXT(30);", E_Fich)
                Case eAplicacionActual.NominaSOL
                    ' F_LRD stores text-valued fields as TEXT(10) and numeric amounts as MONEY,
                    ' all with empty or zero defaults. Only CODLRD and POSLRD are NOT NULL.
                    If Cor Then Cor = Cor And Ejecuta("CREATE TABLE F_LRD ( " _
                        & "CODLRD INTEGER NOT NULL DEFAULT 0, " _
                        & "POSLRD INTEGER NOT NULL DEFAULT 0, " _
                        & "DIALRD INTEGER DEFAULT 0, " _
                        & "HMDLRD TEXT(10) DEFAULT """", " _
                        & "HMHLRD TEXT(10) DEFAULT """", " _
                        & "HTDLRD TEXT(10) DEFAULT """", " _
                        & "HTHLRD TEXT(10) DEFAULT """", " _
                        & "HORLRD MONEY DEFAULT 0, " _
                        & "HEXLRD MONEY DEFAULT 0, " _
                        & "HCOLRD MONEY DEFAULT 0, " _
                        & "HJOLRD MONEY DEFAULT 0, " _
                        & "OBSLRD TEXT(50) DEFAULT """");", E_Fich)
                    ' Primary key on CODLRD and POSLRD, giving one row per position within each
                    ' code.
                    If Cor Then Cor = Cor And Ejecuta("CREATE INDEX F_LRD_PK ON F_LRD (CODLRD, POSLRD) WITH PRIMARY;", E_Fich)
                    If Cor Then Cor = Cor And Ejecuta("CREATE TABLE F_RDJ ( " _
                        & "CODRDJ INTEGER NOT NULL DEFAULT 0, " _
                        & "TRARDJ INTEGER DEFAULT 0, " _
                        & "MESRDJ INTEGER DEFAULT 0);", E_Fich)
                    ' F_RDJ is keyed on CODRDJ alone. Its other two columns default to 0.
                    If Cor Then Cor = Cor And Ejecuta("CREATE INDEX F_RDJ_PK ON F_RDJ (CODRDJ) WITH PRIMARY;", E_Fich)
            End Select

        Catch ex As Exception
            Cor = False
        Finally
            FinTransaccion(Cor, True)
        End Try

        Return Cor

    End Function

    ''' <summary>
    ''' Upgrade step 5 only affects FactuSOL. For every other application it opens and closes the
    ''' transaction and returns True.
    ''' </summary>
    Public Shared Function fnc_ActualizarEmpresaVersion5(ByVal Ubicacion As String) As Boolean

        Dim Cor As Boolean = True

        Try

            IniciaTransaccion(Ubicacion)

            Select Case App.AplicacionActiva
                Case eAplicacionActual.FactuSOL
                    ' These are the same three column additions that step 2 makes for TpvSOL, here
                    ' applied when FactuSOL is active.
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_ING", "TPVIDING", "TEXT(16)", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_ING", "TPVIDING", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_RET", "TPVIDRET", "TEXT(16)", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_RET", "TPVIDRET", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_AñadirColumna("F_ANT", "TPVIDANT", "TEXT(16)", """""", E_Fich)
                    If Cor Then Cor = Cor And fnc_ValorDefectoColumna("F_ANT", "TPVIDANT", """""", E_Fich)
            End Select

        Catch ex As Exception
            Cor = False
        Finally
            FinTransaccion(Cor, True)
        End Try

        Return Cor

    End Function

    ''' <summary>
    ''' Upgrade step 6 creates the FactuSOL table F_VER and inserts one row into it.
    ''' </summary>
    Public Shared Function fnc_ActualizarEmpresaVersion6(ByVal Ubicacion As String) As Boolean

        Dim Cor As Boolean = True

        Try

            IniciaTransaccion(Ubicacion)

            Select Case App.AplicacionActiva
                Case eAplicacionActual.FactuSOL
                    ' Unlike the other tables, F_VER gets no NOT NULL columns and no primary
                    ' index, so the database itself does not prevent duplicate CODVER values.
                    If Cor Then Cor = Cor And Ejecuta("CREATE TABLE F_VER ( " _
                                                      & "CODVER INTEGER DEFAULT 0, " _
                                                      & "VERVER INTEGER DEFAULT 0, " _
                                                      & "EVEVER INTEGER DEFAULT 0, " _
                                                      & "REVVER INTEGER DEFAULT 0, " _
                                                      & "MODVER INTEGER DEFAULT 0);", E_Fich)
                    ' CODVER 6 matches this step's number. The other columns EVEVER, REVVER and
                    ' MODVER are omitted, so they take their DEFAULT of 0.
                    If Cor Then Cor = Cor And Ejecuta("INSERT INTO F_VER (CODVER, VERVER) VALUES (6, 2017)", E_Fich)

            End Select

        Catch ex As Exception
            ' As in the other steps, an exception becomes a False result, and Finally still passes
            ' that result to FinTransaccion.
            Cor = False
        Finally
            FinTransaccion(Cor, True)
        End Try

        ' The caller gets True only if both statements succeeded, or if FactuSOL was not the
        ' active application.
        Return Cor

    End Function


End Class
