' Keeps application settings in one XML file, held in memory as a single XmlDocument that every
' method shares. The constructor checks the file, falls back to a .bak copy or a fresh empty root,
' and refreshes the backup. Typed GetValue and SetValue overloads turn values into strings and
' pass them to one private reader and one private writer. Reads accept three stored forms of a
' key: an add element with key and value attributes, an attribute on the section, or a child
' element. Public writes create child elements, and table helpers load and save rows of child
' elements under nodes chosen by prefix or path.
Imports System.IO
Imports System.Xml

''' <summary>
''' Settings live under the root &lt;configuration&gt;; spaces in section and key names become
''' underscores. Every read, and every write while saving automatically, reloads the file from
''' disk first.
''' </summary>
Public Class Clase_ConfigXML

    ''' <summary>
    ''' When True, each write reloads the file before changing the document and saves it right
    ''' after; when False, changes stay in memory until prc_Guardar is called.
    ''' </summary>
    Private mGuardarAutomaticamente As Boolean = True
    ''' <summary>
    ''' Prefix for XPath queries against the document, so section "Datos" becomes
    ''' "configuration/Datos".
    ''' </summary>
    Private Const configuration As String = "configuration/"
    Private mFicheroCfg As String = ""
    ''' <summary>
    ''' Shared by every method and replaced wholesale by prc_Leer. With the resolver set to Nothing,
    ''' loads do not fetch external resources referenced by the file.
    ''' </summary>
    Private configXml As New XmlDocument With {.XmlResolver = Nothing}

    ''' <summary>
    ''' Set once in the constructor to whether the file existed before it was checked, restored or
    ''' created; later calls never update it.
    ''' </summary>
    Public v_ExisteFicheroXML As Boolean = False

    Public Property GuardarAutomaticamente As Boolean
        Get
            Return mGuardarAutomaticamente
        End Get
        Set(ByVal value As Boolean)
            mGuardarAutomaticamente = value
        End Set
    End Property

#Region "Get Value"

    Public Function GetValue(ByVal Seccion As String, ByVal Clave As String) As String
        Return GetValue(Seccion, Clave, "")
    End Function

    Public Function GetValue(ByVal Seccion As String, ByVal Clave As String, ByVal ValorPredeterminado As String) As String
        Return fnc_GetValue(Seccion, Clave, ValorPredeterminado)
    End Function

    ''' <summary>
    ''' A missing key yields the default's own string. Example: a stored "abc" with default 5 fails
    ''' IsNumeric, valor becomes "5", and 5 is returned.
    ''' </summary>
    Public Function GetValue(ByVal Seccion As String, ByVal Clave As String, ByVal ValorPredeterminado As Int32) As Int32
        Dim valor As String = fnc_GetValue(Seccion, Clave, ValorPredeterminado.ToString)
        If Not IsNumeric(valor) Then
            valor = ValorPredeterminado
        End If
        Return CInt(valor)
    End Function

    Public Function GetValue(ByVal Seccion As String, ByVal Clave As String, ByVal ValorPredeterminado As Decimal) As Decimal
        Dim valor As String = fnc_GetValue(Seccion, Clave, ValorPredeterminado.ToString)
        If Not IsNumeric(valor) Then
            valor = ValorPredeterminado
        End If
        Return CDec(valor)
    End Function

    ''' <summary>
    ''' The default travels as "1" or "0", and only an exact "1" reads as True, so a stored "true"
    ''' returns False whatever the default.
    ''' </summary>
    Public Function GetValue(ByVal Seccion As String, ByVal Clave As String, ByVal ValorPredeterminado As Boolean) As Boolean
        Dim valor As String = "0"
        If ValorPredeterminado Then valor = "1"
        valor = fnc_GetValue(Seccion, Clave, valor)
        If valor = "1" Then Return True Else Return False
    End Function

#End Region


#Region "Set values"

    Public Sub SetValue(ByVal Seccion As String, ByVal Clave As String, ByVal Valor As String)
        fnc_SetValue(Seccion, Clave, Valor)
    End Sub

    Public Sub SetValue(ByVal Seccion As String, ByVal Clave As String, ByVal Valor As Int32)
        fnc_SetValue(Seccion, Clave, Valor.ToString)
    End Sub

    ''' <summary>
    ''' CStr formats with the current culture, so the decimal separator that is written depends on
    ''' the machine's regional settings.
    ''' </summary>
    Public Sub SetValue(ByVal Seccion As String, ByVal Clave As String, ByVal Valor As Decimal)
        fnc_SetValue(Seccion, Clave, CStr(Valor))
    End Sub

    Public Sub SetValue(ByVal Seccion As String, ByVal Clave As String, ByVal Valor As Boolean)
        If Valor Then
            fnc_SetValue(Seccion, Clave, "1")
        Else
            fnc_SetValue(Seccion, Clave, "0")
        End If
    End Sub

    ''' <summary>
    ''' These private overloads write through fnc_cfgSetKeyValue, which uses the add or attribute
    ''' form rather than the child-element form that SetValue uses.
    ''' </summary>
    Private Sub SetKeyValue(ByVal Seccion As String, ByVal Clave As String, ByVal Valor As String)
        fnc_cfgSetKeyValue(Seccion, Clave, Valor)
    End Sub

    Private Sub SetKeyValue(ByVal Seccion As String, ByVal Clave As String, ByVal Valor As Integer)
        fnc_cfgSetKeyValue(Seccion, Clave, Valor.ToString)
    End Sub

    Private Sub SetKeyValue(ByVal Seccion As String, ByVal Clave As String, ByVal Valor As Boolean)
        If Valor Then
            fnc_cfgSetKeyValue(Seccion, Clave, "1")
        Else
            fnc_cfgSetKeyValue(Seccion, Clave, "0")
        End If
    End Sub

    ''' <summary>
    ''' RemoveAll drops the section's child keys and attributes but leaves the empty element in
    ''' place. The name is used as given, without replacing spaces, and the document is not reloaded
    ''' first.
    ''' </summary>
    Public Sub prc_EliminarSeccion(ByVal Seccion As String)


        Dim xNodo As XmlNode = configXml.SelectSingleNode(configuration & Seccion)

        If (Not (xNodo) Is Nothing) Then

            xNodo.RemoveAll()
            If (mGuardarAutomaticamente) Then prc_Guardar()


        End If

    End Sub

    ''' <summary>
    ''' Writes the in-memory document as it stands, so edits made while automatic saving is off are
    ''' persisted here.
    ''' </summary>
    Public Sub prc_Guardar()
        configXml.Save(mFicheroCfg)
    End Sub

    ''' <summary>
    ''' A missing file is created with an empty root; a file that fails to parse raises the load
    ''' error.
    ''' </summary>
    Public Sub prc_Leer()
        ' Replaces the whole in-memory document, so edits not yet passed to prc_Guardar are lost.
        ' Every GetValue calls this, so with automatic saving off, call prc_Guardar before
        ' reading.
        Dim strFicheroLeer As String = mFicheroCfg
        If Not File.Exists(strFicheroLeer) Then
            Dim xCrear As Text.StringBuilder = New Text.StringBuilder
            xCrear.Append("<?xml version=""1.0"" encoding=""utf-8"" ?>")
            xCrear.Append("<configuration>")
            xCrear.Append("</configuration>")
            configXml.LoadXml(xCrear.ToString)
            configXml.Save(strFicheroLeer)
        Else
            configXml.Load(strFicheroLeer)
        End If
    End Sub

#End Region

#Region "Cabecera"

    Public Property FicheroCfg As String
        Get
            Return mFicheroCfg
        End Get
        Set(ByVal value As String)
            mFicheroCfg = value
        End Set
    End Property

    ''' <summary>
    ''' Validity is checked before reading, and the .bak is refreshed only from a file that has just
    ''' loaded. A missing file counts as valid, so prc_Leer creates it with an empty root, and that
    ''' empty file becomes the backup.
    ''' </summary>
    Public Sub New(ByVal NombreFicheroCfg As String)
        v_ExisteFicheroXML = File.Exists(NombreFicheroCfg)
        mFicheroCfg = NombreFicheroCfg
        mGuardarAutomaticamente = True
        If fnc_FicheroCfgValido(NombreFicheroCfg) Then
            prc_Leer()
            ' File.Copy does not overwrite by default, so the old backup has to be deleted first.
            If File.Exists(NombreFicheroCfg & ".bak") Then
                File.Delete(NombreFicheroCfg & ".bak")
            End If
            File.Copy(NombreFicheroCfg, NombreFicheroCfg & ".bak")
        Else
            If File.Exists(NombreFicheroCfg & ".bak") Then
                ' configXml is not reloaded from the restored copy; every Get, and every Set while
                ' saving automatically, calls prc_Leer before using it.
                File.Delete(NombreFicheroCfg)
                File.Copy(NombreFicheroCfg & ".bak", NombreFicheroCfg)
            Else

                ' This branch is reached when the file exists but fails to parse and no backup
                ' exists; the unreadable file is replaced by an empty root.
                File.Delete(NombreFicheroCfg)
                Dim fichero As New Text.StringBuilder
                fichero.Append("<?xml version=""1.0"" encoding=""utf-8"" ?>")
                fichero.Append("<configuration>")
                fichero.Append("</configuration>")
                configXml.LoadXml(fichero.ToString)
                configXml.Save(NombreFicheroCfg)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns True for a missing file. The test loads into configXml, so on success the parsed
    ''' document is already in memory.
    ''' </summary>
    Private Function fnc_FicheroCfgValido(ByVal Fichero As String) As Boolean
        If Not File.Exists(Fichero) Then
            Return True
        Else
            Try
                configXml.Load(Fichero)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End If
    End Function

#End Region

#Region "Secciones"

    ''' <summary>
    ''' Does not reload. It returns the names of the root's child nodes in document order, with
    ''' underscores as stored, or an empty collection if there is no root.
    ''' </summary>
    Public Function Secciones() As System.Collections.Specialized.StringCollection

        ' cache de Secciones en el fichero
        Dim mSecciones As System.Collections.Specialized.StringCollection

        ' leer los nombres de las Secciones del XML
        mSecciones = New System.Collections.Specialized.StringCollection
        Dim xNode As XmlNode
        Dim seccion As String
        seccion = "configuration"
        xNode = configXml.SelectSingleNode(seccion)
        If (Not (xNode) Is Nothing) Then
            For Each x As XmlNode In xNode.ChildNodes
                mSecciones.Add(x.Name)
            Next
        End If
        Return mSecciones
    End Function

#End Region

#Region "Claves"

    ''' <summary>
    ''' Does not reload, and lists only child elements, so keys kept as section attributes are
    ''' missed. StringDictionary lowercases its keys, so the first of two names differing only in
    ''' case wins: children Nombre="A" and nombre="B" give the single entry nombre → "A".
    ''' </summary>
    Public Function Claves(ByVal Seccion As String) As System.Collections.Specialized.StringDictionary


        ' reemplazar los espacios en el nombre de la seccion
        Seccion = Seccion.Replace(" ", "_")

        ' cache de Claves en el fichero
        Dim mClaves As System.Collections.Specialized.StringDictionary

        mClaves = New System.Collections.Specialized.StringDictionary
        Dim xnode As XmlNode

        xnode = configXml.SelectSingleNode(configuration & Seccion)
        If (Not (xnode) Is Nothing) Then
            For Each y As XmlNode In xnode.ChildNodes
                If Not mClaves.ContainsKey(y.Name) Then
                    mClaves.Add(y.Name, y.InnerText)
                End If
            Next
        End If

        Return mClaves
    End Function

#End Region

#Region "Metodos privados"

    ''' <summary>
    ''' Example: Seccion "Datos Empresa" with Clave "Ruta Datos" looks for
    ''' configuration/Datos_Empresa/Ruta_Datos. If found, its text is updated; otherwise
    ''' Datos_Empresa is created if needed and a Ruta_Datos element is appended. fnc_GetValue checks
    ''' the add and attribute forms first, so a value stored in one of those forms is still what
    ''' reads return.
    ''' </summary>
    Private Sub fnc_SetValue(ByVal Seccion As String, ByVal Clave As String, ByVal Valor As String)
        If mGuardarAutomaticamente Then prc_Leer()
        ' reemplazar los espacios en el nombre de la sección
        Seccion = Seccion.Replace(" ", "_")
        Clave = Clave.Replace(" ", "_")
        ' intentar encontrar el nodo especificado
        Dim xNode As XmlNode = configXml.SelectSingleNode(configuration & Seccion & "/" & Clave)

        If (Not (xNode) Is Nothing) Then
            xNode.InnerText = Valor
        Else
            ' Nodo NO existe
            xNode = configXml.SelectSingleNode(configuration & Seccion)
            Dim xCE As XmlElement
            If (xNode Is Nothing) Then
                ' sección no existe - crear uno nuevo
                xCE = configXml.CreateElement(Seccion)
                ' The new section is appended to the root and then selected again, so the next
                ' step treats new and existing sections the same way.
                configXml.DocumentElement.AppendChild(xCE)
                xNode = configXml.SelectSingleNode(configuration & Seccion)
            End If

            If (Not (xNode) Is Nothing) Then
                ' crear un nuevo elemento en esta nueva instancia
                xCE = configXml.CreateElement(Clave)
                xCE.InnerText = Valor
                xNode.AppendChild(xCE)
            End If
        End If
        ' guardar información
        If mGuardarAutomaticamente Then prc_Guardar()
    End Sub


    ''' <summary>
    ''' Updates the value attribute of an existing add element that has this key. When there is
    ''' none, the key becomes an attribute named Clave on the section element, which is the form
    ''' fnc_GetValue checks second.
    ''' </summary>
    Private Sub fnc_cfgSetKeyValue(ByVal Seccion As String, ByVal Clave As String, ByVal Valor As String)
        If mGuardarAutomaticamente Then prc_Leer()
        ' reemplazar los espacios en el nombre de la sección
        Seccion = Seccion.Replace(" ", "_")
        Clave = Clave.Replace(" ", "_")
        ' intentar encontrar el nodo especificado
        Dim xNode As XmlNode = configXml.SelectSingleNode(configuration & Seccion & "/add[@key=""" & Clave & """]")

        If (Not (xNode) Is Nothing) Then
            xNode.Attributes("value").InnerText = Valor
        Else
            ' nodo no existe
            xNode = configXml.SelectSingleNode(configuration & Seccion)

            If (xNode Is Nothing) Then
                ' sección no existe - crear uno nuevo
                Dim xCE As XmlElement
                xCE = configXml.CreateElement(Seccion)
                configXml.DocumentElement.AppendChild(xCE)
                xNode = configXml.SelectSingleNode(configuration & Seccion)
            End If

            If (Not (xNode) Is Nothing) Then
                ' crear un nuevo atributo en esta nueva instancia
                Dim xCE As XmlAttribute
                xCE = CType(configXml.CreateNode(XmlNodeType.Attribute, Clave, Nothing), XmlAttribute)
                xCE.InnerText = Valor
                xNode.Attributes.Append(xCE)
            End If
        End If

        ' guardar información
        If mGuardarAutomaticamente Then prc_Guardar()
    End Sub


    ''' <summary>
    ''' The lookup order decides which form wins when a key is stored more than one way: the add
    ''' element, then the section attribute, then the child element. Valor is returned only when
    ''' none of them match.
    ''' </summary>
    Private Function fnc_GetValue(ByVal Seccion As String, ByVal Clave As String, ByVal Valor As String) As String
        ' Leer el nuevo Fichero
        prc_Leer()
        ' reemplaza los espacios en el nombre de la sección
        Seccion = Seccion.Replace(" ", "_")
        Clave = Clave.Replace(" ", "_")

        ' Comprobar si existe este elemento en el Fichero
        Dim xNode As XmlNode
        ' Comprobar formato anterior
        xNode = configXml.SelectSingleNode(configuration & Seccion & "/add[@key=""" & Clave & """]")
        If (Not (xNode) Is Nothing) Then
            Return (xNode.Attributes("value").InnerText)
        End If
        ' Comprobar formato tipo Attributes
        xNode = configXml.SelectSingleNode(configuration & Seccion)
        If (Not (xNode) Is Nothing) Then
            Dim AttributeValue As XmlAttribute = xNode.Attributes(Clave)
            If (Not (AttributeValue) Is Nothing) Then
                Return (AttributeValue.InnerText)
            End If
        End If
        ' Comprobar formato nuevo
        xNode = configXml.SelectSingleNode(configuration & Seccion & "/" & Clave)
        If (Not (xNode) Is Nothing) Then
            Return (xNode.InnerText)
        Else
            Return (Valor)
        End If
    End Function

#End Region

#Region "Función para leer un Nodo XML"

    ''' <summary>
    ''' Reads the named file directly, independent of configXml, and returns an empty collection if
    ''' the file is absent. The children of every element named Nodo are added, keyed by name;
    ''' Collection keys must be unique ignoring case, so a repeated child name raises an error.
    ''' </summary>
    Public Function LeerRegistroXML(ByVal Nodo As String, ByVal Fichero As String) As Collection
        Dim cError As New Collection

        If File.Exists(Fichero) Then
            Dim docXML As New XDocument
            Dim xmlText As String = File.ReadAllText(Fichero)
            docXML = XDocument.Parse(xmlText)
            Dim Elementos = From Elem In docXML.Descendants() Where Elem.Name.ToString = Nodo

            For Each Elem In Elementos.Elements
                cError.Add(Elem.Value, Elem.Name.ToString)
            Next

        End If

        Return cError

    End Function

#End Region

#Region "Función para Borrar un Nodo XML"

    ''' <summary>
    ''' Reloads, removes the named child of the root and saves, whatever GuardarAutomaticamente is
    ''' set to. A missing node, or one that is not a direct child of the root, makes RemoveChild
    ''' throw, and the method returns False.
    ''' </summary>
    Public Function BorrarRegistroXML(ByVal NodoEliminar As String) As Boolean

        Dim lContador As Integer = 0

        prc_Leer()
        Try
            configXml.SelectSingleNode("configuration").RemoveChild(configXml.SelectSingleNode(configuration & NodoEliminar))
            prc_Guardar()
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
#End Region

#Region "Función para Cargar Tabla Lista"

    ''' <summary>
    ''' Returns one unkeyed Collection per root child whose name starts with InicioNodo, in document
    ''' order, each keyed by child name. Example: "Cliente" picks Cliente1 and Cliente2 but not
    ''' Proveedor1.
    ''' </summary>
    Public Function CargaTablaXML(ByVal InicioNodo As String) As Collection
        Dim coleccion As New Collection
        Dim colecNodo As New Collection

        prc_Leer()
        For Each nodoXml As XmlNode In configXml.SelectSingleNode("configuration").ChildNodes
            If nodoXml.Name.StartsWith(InicioNodo) Then
                colecNodo = New Collection
                For Each subKey As XmlNode In nodoXml.ChildNodes
                    colecNodo.Add(subKey.InnerText, subKey.Name.ToString)
                Next
                coleccion.Add(colecNodo)

            End If
        Next

        Return coleccion
    End Function

    ''' <summary>
    ''' Only the first Campo in each node counts, and non-numeric text gives 0. Example: Cliente1
    ''' with Codigo 3 and Cliente2 with Codigo 7 returns 8; with no matches, 1 is returned.
    ''' </summary>
    Public Function fnc_CodigoAutomaticoXML(ByVal InicioNodo As String, ByVal Campo As String) As Integer
        Dim Codigo As Integer = 0

        prc_Leer()
        For Each nodoXml As XmlNode In configXml.SelectSingleNode("configuration").ChildNodes
            If nodoXml.Name.StartsWith(InicioNodo) Then
                For Each subKey As XmlNode In nodoXml.ChildNodes
                    If subKey.Name = Campo Then
                        If Codigo < Val(subKey.InnerText) Then
                            Codigo = Val(subKey.InnerText)
                        End If
                        Exit For
                    End If

                Next

            End If
        Next

        Return Codigo + 1
    End Function

    ''' <summary>
    ''' Reads the rows that GuardaTablaXML writes; NodoPadre is a path such as
    ''' "configuration/Rejillas". Each child becomes a Collection holding "CAMPO" (its name) and
    ''' "ANCHO" (its text); for a repeated name, the first is kept.
    ''' </summary>
    Public Function CargaTablaXML(ByVal NodoPadre As String, ByVal Seccion As String) As Collection
        Dim coleccion As New Collection
        prc_Leer()
        Dim xNode As XmlNode = configXml.SelectSingleNode(NodoPadre & "/" & Seccion)
        If (Not (xNode) Is Nothing) Then
            For Each x As XmlNode In xNode.ChildNodes
                If coleccion.Contains(x.Name.ToString) = False Then
                    Dim colec As New Collection
                    colec.Add(x.Name.ToString, "CAMPO")
                    colec.Add(x.InnerText, "ANCHO")
                    coleccion.Add(colec, x.Name.ToString)
                End If
            Next
        End If
        Return coleccion
    End Function

    ''' <summary>
    ''' Builds the Seccion element afresh from Tabla, each item a Collection with "CAMPO" and
    ''' "ANCHO" entries, then saves whatever GuardarAutomaticamente is set to. Any exception is
    ''' caught and discarded, so the caller is not told.
    ''' </summary>
    Public Sub GuardaTablaXML(ByVal NodoPadre As String, ByVal Seccion As String, ByVal Tabla As Collection)
        prc_Leer()
        Try
            Dim x As XmlNode = configXml.CreateNode(XmlNodeType.Element, Seccion, "")
            For Each Columna As Collection In Tabla
                Dim xN As XmlNode = configXml.CreateNode(XmlNodeType.Element, CStr(Columna.Item("CAMPO")), "")
                xN.InnerText = CStr(Columna.Item("ANCHO"))
                x.AppendChild(xN)
            Next

            Dim NodoPadreSeccion As XmlNode = configXml.SelectSingleNode(NodoPadre & "/" & Seccion)

            If NodoPadreSeccion Is Nothing Then
                ' Walks NodoPadre from the root one segment at a time, skipping a segment equal to
                ' the current node's name and creating missing ones. Example:
                ' "configuration/Rejillas" with Seccion "Clientes" ends at
                ' configuration/Rejillas/Clientes.
                Dim splNodo() = NodoPadre.Split("/"c)
                Dim xNO = configXml.SelectSingleNode("configuration")
                For Each Segmento As String In splNodo
                    If xNO.Name <> Segmento Then
                        Dim xP As XmlNode = xNO.SelectSingleNode(Segmento)
                        If xP Is Nothing Then
                            xP = configXml.CreateNode(XmlNodeType.Element, Segmento, "")
                            xNO.AppendChild(xP)

                        End If
                        xNO = xP
                    End If
                Next
                xNO.AppendChild(x)
            Else
                ' Replacing in place keeps the section's position among its siblings and drops any
                ' children that are not in Tabla.
                NodoPadreSeccion.ParentNode.ReplaceChild(x, NodoPadreSeccion)
            End If

            prc_Guardar()
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
