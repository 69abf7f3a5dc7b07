Imports Microsoft.VisualBasic
Imports System.Xml
''' <summary>
''' Collects name/value items in Arreglo and writes each one as a child element into an XmlDocument
''' or XML string; call Limpiar between uses, since every builder writes the whole list.
''' </summary>
Public Class Parametros
    Public Arreglo As New ArrayList
    ''' <summary>
    ''' Matches Arreglo.Count only because Agregar, AgregarConAtributos and Limpiar refresh it;
    ''' adding straight to the public Arreglo leaves it stale.
    ''' </summary>
    Public NumElementos As Integer
    Public Sub New()
        NumElementos = Arreglo.Count
    End Sub
    Public Sub Agregar(ByVal Nombre As String, ByVal Valor As String)
        Arreglo.Add(New Parametro(Nombre, Valor))
        NumElementos = Arreglo.Count
    End Sub
    ''' <summary>
    ''' Items added here can only be written by GenerarElementoConAtributoXML, because the other
    ''' builders cast every item to Parametro and would throw InvalidCastException on an Elemento.
    ''' </summary>
    Public Sub AgregarConAtributos(ByVal Nombre As String, ByVal Valor As String, ByVal ArregloAtrib As ArrayList)
        Arreglo.Add(New Elemento(Nombre, Valor, ArregloAtrib))
        NumElementos = Arreglo.Count
    End Sub
    Public Function GeneraXML(ByVal root As String) As XmlDocument
        Dim doc As XmlDocument = New XmlDocument
        Dim element As XmlElement
        ' The root goes in first so DocumentElement exists for the appends below.
        doc.AppendChild(doc.CreateElement(root))
        For Each p As Parametro In Arreglo
            ' Tags come straight from Nombre, so a name that is not a valid XML name, such as one
            ' containing a space, makes CreateElement throw XmlException.
            element = doc.CreateElement(p.Nombre)
            element.InnerText = p.Valor
            doc.DocumentElement.AppendChild(element)
        Next
        GeneraXML = doc
        doc = Nothing
        element = Nothing
    End Function
    Public Function GeneraDocXML(ByVal root As String) As String
        Dim doc As XmlDocument = New XmlDocument
        Dim element As XmlElement
        doc.AppendChild(doc.CreateElement(root))
        For Each p As Parametro In Arreglo
            element = doc.CreateElement(p.Nombre)
            element.InnerText = p.Valor
            doc.DocumentElement.AppendChild(element)
        Next
        ' Example: after Agregar("sesID","42"), GeneraDocXML("parametros") returns the declaration
        ' text followed by <parametros><sesID>42</sesID></parametros>; the declaration is plain
        ' prefixed text, not a node in doc.
        GeneraDocXML = "<?xml version='1.0' encoding='iso-8859-1'?>"
        GeneraDocXML = GeneraDocXML & doc.InnerXml
        doc = Nothing
        element = Nothing
    End Function
    Public Sub InicializarXML(ByRef objXML As XmlDocument, ByVal NombreRaiz As String)
        ' A document may hold only one root, so calling this on a document that already has one
        ' throws; later builders need this root to exist.
        objXML.AppendChild(objXML.CreateElement(NombreRaiz))
    End Sub
    Public Sub GenerarNodoXML(ByRef objXML As XmlDocument, ByVal NombreNodo As String)
        Dim objNodo As XmlNode
        Dim element As XmlElement
        ' Each call appends a new group under the root, so repeated calls with the same NodeName
        ' produce repeated sibling groups.
        objNodo = objXML.CreateNode(XmlNodeType.Element, NombreNodo, "")
        objXML.DocumentElement.AppendChild(objNodo)
        For Each p As Parametro In Arreglo
            element = objXML.CreateElement(p.Nombre)
            element.InnerText = p.Valor
            objNodo.AppendChild(element)
        Next
        element = Nothing
    End Sub
    Public Sub GenerarElementoXML(ByRef objXML As XmlDocument, ByVal NombreNodo As String)
        Dim objNodo As XmlNode
        Dim element As XmlElement
        ' The "//" XPath searches the whole document and keeps the first match; with no match
        ' objNodo is Nothing and the first append throws NullReferenceException.
        objNodo = objXML.DocumentElement.SelectSingleNode("//" & NombreNodo)
        For Each p As Parametro In Arreglo
            element = objXML.CreateElement(p.Nombre)
            element.InnerText = p.Valor
            objNodo.AppendChild(element)
        Next
        element = Nothing
    End Sub
    Public Sub GenerarElementoConAtributoXML(ByRef objXML As XmlDocument, ByVal NombreNodo As String)
        Dim objNodo As XmlNode
        Dim element As XmlElement
        Dim atributo As XmlAttribute
        objNodo = objXML.DocumentElement.SelectSingleNode("//" & NombreNodo)
        For Each e As Elemento In Arreglo
            element = objXML.CreateElement(e.Nombre)
            element.InnerText = e.Valor
            For Each a As Atributo In e.ArregloAtrib
                atributo = objXML.CreateAttribute(a.Nombre)
                atributo.Value = a.Valor
                ' SetAttributeNode replaces an existing attribute of the same name, so a duplicate
                ' name leaves only the last value.
                element.SetAttributeNode(atributo)
            Next
            objNodo.AppendChild(element)
        Next
        element = Nothing

    End Sub
    ''' <summary>
    ''' Copies the content of the first FiltroHijo match in XMLHijo into a new FiltroHijo element
    ''' under the first FiltroPadre match in XmlDatos; passing it through InnerXml re-parses the
    ''' text into XmlDatos, leaving XMLHijo unchanged.
    ''' </summary>
    Public Sub AgregaArbolXML(ByRef XmlDatos As XmlDocument, ByVal FiltroPadre As String, ByVal XMLHijo As XmlDocument, ByVal FiltroHijo As String)
        Dim objNodoP As XmlNode
        Dim objNodoH As XmlNode
        Dim element As XmlElement
        objNodoP = XmlDatos.DocumentElement.SelectSingleNode("//" & FiltroPadre)
        objNodoH = XMLHijo.DocumentElement.SelectSingleNode("//" & FiltroHijo)
        element = XmlDatos.CreateElement(FiltroHijo)
        element.InnerXml = objNodoH.InnerXml
        objNodoP.AppendChild(element)
    End Sub
    Public Sub GeneraArbolXML(ByRef objXML As XmlDocument, ByVal strXml As String)
        ' LoadXml replaces any existing content and throws XmlException on malformed text.
        objXML.LoadXml(strXml)
    End Sub
    Public Function ConstruirXML(ByVal objXML As XmlDocument, Optional ByVal conHeader As String = "") As String
        ' The header is added only when conHeader is empty, as by default; any other value skips
        ' it, and the result starts from Nothing, so only InnerXml is returned.
        If conHeader = "" Then ConstruirXML = "<?xml version=""1.0"" encoding=""iso-8859-1""?>"
        ConstruirXML = ConstruirXML & objXML.InnerXml
    End Function
    Public Sub Limpiar()
        Arreglo.Clear()
        NumElementos = Arreglo.Count
    End Sub
End Class
