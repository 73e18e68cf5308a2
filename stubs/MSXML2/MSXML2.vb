' Stand-in for the MSXML2 COM library: the DOM members the program uses, handing loading,
' XPath and XSL transforms on to System.Xml and System.Xml.Xsl. Namespace prefixes in XPath
' are those declared in the document.
Imports System.Xml

Namespace MSXML2

    Public Interface IXMLDOMParseError
        ReadOnly Property errorCode() As Integer
        ReadOnly Property url() As String
        ReadOnly Property reason() As String
        ReadOnly Property srcText() As String
    End Interface

    Public Interface IXMLDOMNodeList
        Inherits IEnumerable
        ReadOnly Property length() As Integer
    End Interface

    Public Interface IXMLDOMNode
        Function selectSingleNode(ByVal queryString As String) As IXMLDOMNode
        Function selectNodes(ByVal queryString As String) As IXMLDOMNodeList
        Property text() As String
        ReadOnly Property nodeName() As String
        Function appendChild(ByVal newChild As IXMLDOMNode) As IXMLDOMNode
        Function transformNode(ByVal stylesheet As IXMLDOMNode) As String
    End Interface

    Public Interface IXMLDOMDocument2
        Inherits IXMLDOMNode
        Function loadXML(ByVal bstrXML As String) As Boolean
        ReadOnly Property parseError() As IXMLDOMParseError
        Property schemas() As Object
    End Interface

    Public Class XMLSchemaCache
        Private ReadOnly m_Schemas As New Dictionary(Of String, String)

        ''' <summary>Remembers the schema file of a namespace; the file must exist.</summary>
        Public Sub add(ByVal namespaceURI As String, ByVal location As String)
            If Not IO.File.Exists(location.Replace("\"c, IO.Path.DirectorySeparatorChar)) Then
                Throw New IO.FileNotFoundException("Schema not found", location)
            End If
            ' Unlike MSXML's schema cache, which loads and compiles the schema and rejects an
            ' invalid one, this stub only checks that the file exists and keeps its location, and
            ' nothing reads the stored entry again.
            m_Schemas(namespaceURI) = location
        End Sub
    End Class

    Friend Class ParseError
        Implements IXMLDOMParseError
        Friend Code As Integer
        Friend Reason As String = ""
        Friend Source As String = ""
        Public ReadOnly Property errorCode() As Integer Implements IXMLDOMParseError.errorCode
            Get
                Return Code
            End Get
        End Property
        Public ReadOnly Property url() As String Implements IXMLDOMParseError.url
            Get
                Return ""
            End Get
        End Property
        Public ReadOnly Property reasonText() As String Implements IXMLDOMParseError.reason
            Get
                Return Reason
            End Get
        End Property
        Public ReadOnly Property srcText() As String Implements IXMLDOMParseError.srcText
            Get
                Return Source
            End Get
        End Property
    End Class

    Friend Class NodeList
        Implements IXMLDOMNodeList
        Private ReadOnly m_Nodes As New List(Of IXMLDOMNode)
        Friend Sub New(ByVal nodes As XmlNodeList)
            For Each n As XmlNode In nodes
                m_Nodes.Add(New DOMNode(n))
            Next
        End Sub
        Public ReadOnly Property length() As Integer Implements IXMLDOMNodeList.length
            Get
                Return m_Nodes.Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Nodes.GetEnumerator()
        End Function
    End Class

    ''' <summary>A node of a document.</summary>
    Public Class DOMNode
        Implements IXMLDOMNode

        Friend Node As XmlNode

        Friend Sub New(ByVal n As XmlNode)
            Node = n
        End Sub

        Private Function Namespaces() As XmlNamespaceManager
            Dim doc As XmlDocument = If(TryCast(Node, XmlDocument), Node.OwnerDocument)
            Dim nsmgr As New XmlNamespaceManager(doc.NameTable)
            For Each n As XmlNode In doc.SelectNodes("//namespace::*")
                If n.LocalName <> "xmlns" AndAlso n.LocalName <> "xml" AndAlso Not nsmgr.HasNamespace(n.LocalName) Then
                    nsmgr.AddNamespace(n.LocalName, n.Value)
                End If
            Next
            Return nsmgr
        End Function

        Public Function selectSingleNode(ByVal queryString As String) As IXMLDOMNode Implements IXMLDOMNode.selectSingleNode
            Dim found As XmlNode = Node.SelectSingleNode(queryString, Namespaces())
            If found Is Nothing Then Return Nothing
            Return New DOMNode(found)
        End Function

        Public Function selectNodes(ByVal queryString As String) As IXMLDOMNodeList Implements IXMLDOMNode.selectNodes
            Return New NodeList(Node.SelectNodes(queryString, Namespaces()))
        End Function

        Public Property text() As String Implements IXMLDOMNode.text
            Get
                Return Node.InnerText
            End Get
            Set(ByVal value As String)
                Node.InnerText = value
            End Set
        End Property

        Public ReadOnly Property nodeName() As String Implements IXMLDOMNode.nodeName
            Get
                Return Node.Name
            End Get
        End Property

        Public Function appendChild(ByVal newChild As IXMLDOMNode) As IXMLDOMNode Implements IXMLDOMNode.appendChild
            Dim child As XmlNode = CType(newChild, DOMNode).Node
            Dim doc As XmlDocument = If(TryCast(Node, XmlDocument), Node.OwnerDocument)
            If child.OwnerDocument IsNot doc Then child = doc.ImportNode(child, True)
            Return New DOMNode(Node.AppendChild(child))
        End Function

        ''' <summary>Transforms this node with the style sheet that contains stylesheet.</summary>
        Public Function transformNode(ByVal stylesheet As IXMLDOMNode) As String Implements IXMLDOMNode.transformNode
            Dim xslNode As XmlNode = CType(stylesheet, DOMNode).Node
            Dim xslDoc As New XmlDocument
            xslDoc.AppendChild(xslDoc.ImportNode(If(TryCast(xslNode, XmlDocument)?.DocumentElement, xslNode), True))
            Dim xslt As New Xsl.XslCompiledTransform
            xslt.Load(xslDoc, New Xsl.XsltSettings(True, True), New XmlUrlResolver)
            Using writer As New IO.StringWriter
                Using input As XmlReader = New XmlNodeReader(Node)
                    xslt.Transform(input, Nothing, writer)
                End Using
                Return writer.ToString()
            End Using
        End Function
    End Class

    Public Class DOMDocument
        Inherits DOMNode
        Implements IXMLDOMDocument2

        Private m_ParseError As New ParseError
        Private m_Schemas As Object

        Public Sub New()
            MyBase.New(New XmlDocument)
        End Sub

        ''' <summary>Parses the text; False (and parseError set) when it is no well-formed XML.</summary>
        Public Function loadXML(ByVal bstrXML As String) As Boolean Implements IXMLDOMDocument2.loadXML
            m_ParseError = New ParseError
            Dim doc As New XmlDocument
            Try
                ' Only well-formedness is checked here, and the schemas property is never
                ' consulted, whereas MSXML validates against the attached schema collection while
                ' loading.
                doc.LoadXml(bstrXML)
                Node = doc
                Return True
            Catch ex As XmlException
                ' Every parse failure gets this one fixed code, whereas MSXML reports a distinct
                ' code for each kind of error; srcText gets the whole input rather than only the
                ' line holding the error, as MSXML gives it.
                m_ParseError.Code = &H80004005
                m_ParseError.Reason = ex.Message
                m_ParseError.Source = bstrXML
                Node = New XmlDocument
                Return False
            End Try
        End Function

        Public ReadOnly Property parseError() As IXMLDOMParseError Implements IXMLDOMDocument2.parseError
            Get
                Return m_ParseError
            End Get
        End Property

        Public Property schemas() As Object Implements IXMLDOMDocument2.schemas
            Get
                Return m_Schemas
            End Get
            Set(ByVal value As Object)
                m_Schemas = value
            End Set
        End Property
    End Class

End Namespace
