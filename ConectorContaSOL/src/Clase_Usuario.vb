''' <summary>
''' Holds one user record from table F_USU, keyed by CODUSU, and converts it between the program's
''' column collections and typed properties. The Integer constructor reads the row through prc_Leer,
''' which hands the collection to prc_LeerRellena to fill the properties. fnc_Grabar writes changes
''' back by asking fnc_GrabarColeccion for a collection whose columns depend on the eGrabacion mode.
''' The shared flag m_Nuevo and the global V_AplicacionLanzada decide which columns are read and
''' written. In Verificacion mode most fields are skipped on read and nothing is written.
''' </summary>
Public Class Clase_Usuario

    ''' <summary>
    ''' Chooses the columns fnc_GrabarColeccion adds. CODUSU and the ten counters PREUSU to RECUSU
    ''' are always added. Completa adds every group. UltimasEmpresas adds only the company columns.
    ''' SoloConfiguracionArticulos adds only the article settings.
    ''' </summary>
    Public Enum eGrabacion
        Completa = 0
        SoloConfiguracionArticulos = 1
        UltimasEmpresas = 2
    End Enum

    ''' <summary>
    ''' The values do not follow declaration order. LIMUSU is read straight into this type and
    ''' written back from it, so 0, 1 and 2 are the stored numbers.
    ''' </summary>
    Enum eMostrarAlAcceder
        Si = 2
        No = 0
        Busqueda = 1
    End Enum

    Public Property cCodigo As Integer
    Public Property cNombre As String
    Public Property cPerfilAccesoTPV As Integer
    Public Property cEstado As Integer
    Public Property cClave As String
    Public Property cImagen As Image
    Public Property cAccGES As Integer
    Public Property cAccCON As Integer
    Public Property cAccLAB As Integer
    Public Property cAppDefecto As Integer
    Public Property cARTNoVisualizarPrecioCosto As Integer
    Public Property cARTNoModificarPrecioCosto As Integer
    Public Property cARTNoVisualizarMargenVenta As Integer
    Public Property cARTNoModificarPrecioVentaEnAlb As Integer
    Public Property cARTNoModificarPrecioVentaEnFacEmi As Integer
    Public Property cARTNoMostrarMargenComercialVentas As Integer
    Public Property cARTNoMostrarBotonRentabilidadVentas As Integer
    Public Property cARTAlmacen As String
    Public Property cARTFamilia As String
    Public Property cARTProveedor As Integer
    Public Property cARTTipoIva As Integer
    Public Property cARTMostrarAlAccederAlFichero As eMostrarAlAcceder
    Public Property cEmpresaActiva As String
    ''' <summary>
    ''' Slots 0 to 9 map to columns EMP1USU to EMP10USU and FEMP1USU to FEMP10USU.
    ''' </summary>
    Public Property cEmpresasRecientes As String() = New String(9) {}
    Public Property cEmpresasRecientesFecha As Date() = New Date(9) {}
    Public Property cATAUSU As Integer
    Public Property cBCFUSU As Integer
    Public Property cPREUSU As Integer
    Public Property cPCLUSU As Integer
    Public Property cALBUSU As Integer
    Public Property cFACUSU As Integer
    Public Property cFABUSU As Integer
    Public Property cPPRUSU As Integer
    Public Property cENTUSU As Integer
    Public Property cFREUSU As Integer
    Public Property cFRDUSU As Integer
    Public Property cRECUSU As Integer
    Public Property cAbrirFicheroIndependiente As Integer
    Public Property cConcesion As String
    ''' <summary>
    ''' Becomes True only when prc_Leer finds no row, just before it throws.
    ''' </summary>
    Public ReadOnly Property ErrorLectura As Boolean
        Get
            Return v_ErrorLectura
        End Get
    End Property
    Private v_ErrorLectura As Boolean

    ''' <summary>
    ''' Only the parameterless constructor sets this to True, and prc_Leer clears it. While it is
    ''' True, fnc_GrabarColeccion leaves out the company columns.
    ''' </summary>
    Private m_Nuevo As Boolean = False

    Public Sub New()
        m_Nuevo = True
    End Sub

    ''' <summary>
    ''' Loads the row at once. It throws InvalidConstraintException if two reads both return no row.
    ''' </summary>
    Public Sub New(ByVal Codigo As Integer)
        v_ErrorLectura = False

        cCodigo = Codigo

        prc_Leer()
        prc_LeerAlarmas()
    End Sub

    Private Sub prc_Leer()
        m_Nuevo = False
        Dim R As New Collection
        R = LeerRegistroNuevo("F_USU", E_Gene, "CODUSU", cCodigo)
        ' Retries the read once. The method fails only if the second read is also empty.
        If R.Count = 0 Then R = LeerRegistroNuevo("F_USU", E_Gene, "CODUSU", cCodigo)
        If R.Count > 0 Then
            prc_LeerRellena(R)
        Else
            v_ErrorLectura = True
            Throw New InvalidConstraintException("No se ha podido leer la información del usuario seleccionado." & vbCrLf & vbCrLf & "Vuelve a intentarlo y si el error persiste ponte en contacto con nuestro Departamento de Atención al Cliente.")
        End If

    End Sub

    Private Sub prc_LeerAlarmas()

    End Sub

    ''' <summary>
    ''' Accepts any collection keyed by F_USU column names. Some values go into locals and are
    ''' copied to the properties at the end. Others are assigned to properties directly.
    ''' </summary>
    Public Sub prc_LeerRellena(ByVal Reg As Collection)
        Dim Codigo As Integer
        Dim Nombre As String
        Dim Clave As String
        Dim Imagen As Image
        Dim Estado As Integer
        Dim AtandoLlamadas As Integer
        Dim BuscaFichero As Integer
        Dim AccesoGES As Integer
        Dim AccesoCON As Integer
        Dim AccesoLAB As Integer
        Dim AppDefecto As Integer



        Codigo = Reg("CODUSU")
        Nombre = Reg("NOMUSU")
        Clave = prc_DesEncriptarClave(Reg("CLAUSU"))
        ' From here to the end of the method, a failing statement is skipped. For example, a
        ' missing column leaves its local at the default value, 0 or Nothing, and the method
        ' carries on.
        On Error Resume Next
        ' A null or string value means there is no image. A one-byte array, which is what
        ' fnc_GrabarColeccion writes when there is no image, also gives Nothing because of the
        ' Length > 1 check.
        If IsDBNull(Reg("IMAUSU")) OrElse TypeOf Reg("IMAUSU") Is String Then
            Imagen = Nothing
        Else
            If CType(Reg("IMAUSU"), Byte()).Length > 0 Then
                Dim MStream As New System.IO.MemoryStream(CType(Reg("IMAUSU"), Byte()))
                If MStream.Length > 1 Then Imagen = Image.FromStream(MStream) Else Imagen = Nothing
                ' The stream stays open once an image is built, because Image.FromStream needs its
                ' stream for the image's lifetime.
                If Imagen Is Nothing Then MStream.Close()
            End If
        End If

        ' In Verificacion mode only code, name, password and image are read. The recent-company
        ' slots are blanked and the active company is set to "VS".
        If V_AplicacionLanzada <> eAplicacionLanzada.Verificacion Then
            Estado = Reg("ESTUSU")
            AtandoLlamadas = Reg("ATAUSU")
            BuscaFichero = Reg("BCFUSU")
            AccesoGES = Reg("GESUSU")
            AccesoCON = Reg("CONUSU")
            AccesoLAB = Reg("LABUSU")
            AppDefecto = Reg("APPUSU")

            cAbrirFicheroIndependiente = Reg("FINUSU")
            ' Each of the ten counters is read through ItemNull, with 10001 passed as the
            ' fallback.
            cPREUSU = Reg.ItemNull("PREUSU", 10001)
            cPCLUSU = Reg.ItemNull("PCLUSU", 10001)
            cALBUSU = Reg.ItemNull("ALBUSU", 10001)
            cFACUSU = Reg.ItemNull("FACUSU", 10001)
            cFABUSU = Reg.ItemNull("FABUSU", 10001)
            cPPRUSU = Reg.ItemNull("PPRUSU", 10001)
            cENTUSU = Reg.ItemNull("ENTUSU", 10001)
            cFREUSU = Reg.ItemNull("FREUSU", 10001)
            cFRDUSU = Reg.ItemNull("FRDUSU", 10001)
            cRECUSU = Reg.ItemNull("RECUSU", 10001)
            cARTAlmacen = Reg("ALMARTUSU")
            ' An empty warehouse code becomes "GEN".
            If cARTAlmacen = "" Then cARTAlmacen = "GEN"
            cARTFamilia = ""
            ' If the column is absent or null, the family stays as an empty string.
            If Reg.Contains("FAMARTUSU") Then
                If Not IsDBNull(Reg("FAMARTUSU")) Then
                    cARTFamilia = Reg("FAMARTUSU")
                End If
            End If
            cARTProveedor = Reg("PROARTUSU")
            cARTTipoIva = Reg("TIVARTUSU")
            cARTMostrarAlAccederAlFichero = Reg("LIMUSU")
            cARTNoVisualizarPrecioCosto = Reg("VCOSUSU")
            cARTNoModificarPrecioCosto = Reg("MCOSUSU")
            cARTNoVisualizarMargenVenta = Reg("VMARUSU")
            cARTNoModificarPrecioVentaEnAlb = Reg("MPVAUSU")
            cARTNoModificarPrecioVentaEnFacEmi = Reg("MPVFUSU")
            cARTNoMostrarBotonRentabilidadVentas = Reg("VREUSU")
            cARTNoMostrarMargenComercialVentas = Reg("MCOUSU")


            ' Under TpvSOL, cEmpresaActiva keeps whatever value it already had.
            If V_AplicacionLanzada = eAplicacionLanzada.TpvSOL Then
            Else
                cEmpresaActiva = Reg("EMPUSU")
            End If
            For i As Integer = 0 To 9
                ' For i = 0, slot 0 gets EMP1USU and FEMP1USU. A null name becomes "" and a null
                ' date becomes 1/1/1900.
                If IsDBNull(Reg("EMP" & i + 1 & "USU")) Then cEmpresasRecientes(i) = "" Else cEmpresasRecientes(i) = Reg("EMP" & i + 1 & "USU")
                If IsDBNull(Reg("FEMP" & i + 1 & "USU")) Then cEmpresasRecientesFecha(i) = #1/1/1900# Else cEmpresasRecientesFecha(i) = Reg("FEMP" & i + 1 & "USU")
            Next
        Else
            For i As Integer = 0 To 9
                cEmpresasRecientes(i) = ""
                cEmpresasRecientesFecha(i) = #1/1/1900#
            Next
            cEmpresaActiva = "VS"
        End If
        cCodigo = Codigo
        cNombre = Nombre
        cEstado = Estado
        cClave = Clave
        cImagen = Imagen
        cAccGES = AccesoGES
        cAccCON = AccesoCON
        cAccLAB = AccesoLAB
        cAppDefecto = AppDefecto
        cATAUSU = AtandoLlamadas
        cBCFUSU = BuscaFichero

    End Sub

    ''' <summary>
    ''' Builds the column-to-value collection that fnc_Grabar writes. The keys match the names that
    ''' prc_LeerRellena reads. In Verificacion mode it returns an empty collection.
    ''' </summary>
    Private Function fnc_GrabarColeccion(ByVal Grabar As eGrabacion) As Collection
        If V_AplicacionLanzada = eAplicacionLanzada.Verificacion Then Return New Collection
        Dim Col As New Collection
        Col.Add(cCodigo, "CODUSU")
        If Grabar = eGrabacion.Completa Then
            Col.Add(cNombre, "NOMUSU")
            Col.Add(cATAUSU, "ATAUSU")
            Col.Add(cBCFUSU, "BCFUSU")
            If Not cImagen Is Nothing Then
                Col.Add(fnc_ImagenPNG(cImagen), "IMAUSU")
            Else
                ' A one-byte array stands for no image, and prc_LeerRellena turns it back into
                ' Nothing.
                Col.Add(New Byte(0) {}, "IMAUSU")
            End If
            Col.Add(cAccGES, "GESUSU")
            Col.Add(cAccCON, "CONUSU")
            Col.Add(cAccLAB, "LABUSU")
            Col.Add(cAppDefecto, "APPUSU")
            Col.Add(cAbrirFicheroIndependiente, "FINUSU")
        End If
        Col.Add(cPREUSU, "PREUSU")
        Col.Add(cPCLUSU, "PCLUSU")
        Col.Add(cALBUSU, "ALBUSU")
        Col.Add(cFACUSU, "FACUSU")
        Col.Add(cFABUSU, "FABUSU")
        Col.Add(cPPRUSU, "PPRUSU")
        Col.Add(cENTUSU, "ENTUSU")
        Col.Add(cFREUSU, "FREUSU")
        Col.Add(cFRDUSU, "FRDUSU")
        Col.Add(cRECUSU, "RECUSU")

        ' Company columns are written only for a user that was loaded, not one built with New().
        ' They are also skipped under TpvSOL, which never reads EMPUSU.
        If V_AplicacionLanzada <> eAplicacionLanzada.TpvSOL And V_AplicacionLanzada <> eAplicacionLanzada.Verificacion And Not m_Nuevo Then
            If Grabar = eGrabacion.UltimasEmpresas Or Grabar = eGrabacion.Completa Then
                Col.Add(cEmpresaActiva, "EMPUSU")
                For i = 0 To 9
                    Col.Add(cEmpresasRecientes(i), "EMP" & i + 1 & "USU")
                    Col.Add(cEmpresasRecientesFecha(i), "FEMP" & i + 1 & "USU")
                Next
            End If
        End If
        ' The article settings go out as stored integers, including the enum value for LIMUSU.
        If Grabar = eGrabacion.SoloConfiguracionArticulos Or Grabar = eGrabacion.Completa Then
            Col.Add(cARTAlmacen, "ALMARTUSU")
            Col.Add(cARTFamilia, "FAMARTUSU")
            Col.Add(cARTProveedor, "PROARTUSU")
            Col.Add(cARTTipoIva, "TIVARTUSU")
            Col.Add(cARTMostrarAlAccederAlFichero, "LIMUSU")
            Col.Add(cARTNoVisualizarPrecioCosto, "VCOSUSU")
            Col.Add(cARTNoModificarPrecioCosto, "MCOSUSU")
            Col.Add(cARTNoVisualizarMargenVenta, "VMARUSU")
            Col.Add(cARTNoModificarPrecioVentaEnAlb, "MPVAUSU")
            Col.Add(cARTNoModificarPrecioVentaEnFacEmi, "MPVFUSU")
            Col.Add(cARTNoMostrarMargenComercialVentas, "MCOUSU")
            Col.Add(cARTNoMostrarBotonRentabilidadVentas, "VREUSU")
        End If
        Return Col
    End Function

    ''' <summary>
    ''' Writes the collection for the chosen mode and returns it on success, or Nothing if the write
    ''' fails. In Verificacion mode it writes nothing and returns an empty collection.
    ''' </summary>
    Public Function fnc_Grabar(ByVal Grabar As eGrabacion) As Collection
        If V_AplicacionLanzada = eAplicacionLanzada.Verificacion Then Return New Collection
        Dim Col As Collection = fnc_GrabarColeccion(Grabar)
        Dim Modo As Integer
        ' Mode 1 is used when the code is 0 and mode 2 otherwise. For example, cCodigo = 15 gives
        ' mode 2 with key CODUSU = 15.
        If Col("CODUSU") = 0 Then
            Modo = 1
        Else
            Modo = 2
        End If
        If EscribirRegistroNuevo("F_USU", Col, Modo, E_Gene, True, "CODUSU", cCodigo) Then
            Return Col
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns a Boolean boxed as Object, which is True when a row with that code exists. The
    ''' integer is joined straight into the SELECT text.
    ''' </summary>
    Public Function fnc_ExisteUsuario(ByVal Codigo As Integer) As Object
        Dim Select1 As String = "SELECT CODUSU FROM F_USU WHERE CODUSU = " & Codigo
        Return LeerRegSel(Select1, E_Gene, False).Count > 0
    End Function

End Class
