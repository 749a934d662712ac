' Stand-in for MSXML 4's DOM (this machine has no COM): DOMDocument40 and its node interfaces,
' each node a thin wrapper over System.Xml's XmlNode.

Public Enum tagDOMNodeType
    ''' <summary>
    ''' Only the first four node types are declared here, while MSXML's enumeration goes on to
    ''' CDATA, comment, document and the other kinds.
    ''' </summary>
    NODE_INVALID = 0
    NODE_ELEMENT = 1
    NODE_ATTRIBUTE = 2
    NODE_TEXT = 3
End Enum

Public Interface IXMLDOMNode
    Property text() As String
    ReadOnly Property nodeName() As String
    ReadOnly Property parentNode() As IXMLDOMNode
    ReadOnly Property firstChild() As IXMLDOMNode
    ReadOnly Property childNodes() As IXMLDOMNodeList
    ReadOnly Property attributes() As IXMLDOMNamedNodeMap
    Function appendChild(ByVal newChild As IXMLDOMNode) As IXMLDOMNode
    Function removeChild(ByVal childNode As IXMLDOMNode) As IXMLDOMNode
    Function replaceChild(ByVal newChild As IXMLDOMNode, ByVal oldChild As IXMLDOMNode) As IXMLDOMNode
    Function selectNodes(ByVal queryString As String) As IXMLDOMNodeList
    Function selectSingleNode(ByVal queryString As String) As IXMLDOMNode
End Interface

Public Interface IXMLDOMElement
    Inherits IXMLDOMNode
    Function getAttributeNode(ByVal name As String) As IXMLDOMAttribute
    Sub setAttribute(ByVal name As String, ByVal value As Object)
End Interface

Public Interface IXMLDOMAttribute
    Inherits IXMLDOMNode
End Interface

Public Interface IXMLDOMNodeList
    Inherits IEnumerable
    ReadOnly Property length() As Integer
    Function item(ByVal index As Integer) As IXMLDOMNode
End Interface

Public Interface IXMLDOMNamedNodeMap
    ReadOnly Property length() As Integer
    Function item(ByVal index As Integer) As IXMLDOMNode
    Function removeNamedItem(ByVal name As String) As IXMLDOMNode
End Interface

''' <summary>One wrapper for every kind of node, so a node can be held as any of the interfaces.</summary>
Public Class DomNode
    Implements IXMLDOMElement, IXMLDOMAttribute

    Friend ReadOnly Node As XmlNode

    Friend Sub New(ByVal oNode As XmlNode)
        Node = oNode
    End Sub

    Friend Shared Function Wrap(ByVal oNode As XmlNode) As DomNode
        Return If(oNode Is Nothing, Nothing, New DomNode(oNode))
    End Function

    Friend Shared Function Unwrap(ByVal oNode As IXMLDOMNode) As XmlNode
        Return If(oNode Is Nothing, Nothing, DirectCast(oNode, DomNode).Node)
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

    Public ReadOnly Property parentNode() As IXMLDOMNode Implements IXMLDOMNode.parentNode
        Get
            Return Wrap(Node.ParentNode)
        End Get
    End Property

    Public ReadOnly Property firstChild() As IXMLDOMNode Implements IXMLDOMNode.firstChild
        Get
            Return Wrap(Node.FirstChild)
        End Get
    End Property

    Public ReadOnly Property childNodes() As IXMLDOMNodeList Implements IXMLDOMNode.childNodes
        Get
            ' The list is copied when it is taken, so it does not follow later changes to the
            ' children, unlike MSXML's childNodes, which is a live list.
            Return New DomNodeList(Node.ChildNodes.Cast(Of XmlNode)())
        End Get
    End Property

    Public ReadOnly Property attributes() As IXMLDOMNamedNodeMap Implements IXMLDOMNode.attributes
        Get
            Return If(Node.Attributes Is Nothing, Nothing, New DomAttributeMap(Node.Attributes))
        End Get
    End Property

    Public Function appendChild(ByVal newChild As IXMLDOMNode) As IXMLDOMNode Implements IXMLDOMNode.appendChild
        Return Wrap(Node.AppendChild(Unwrap(newChild)))
    End Function

    Public Function removeChild(ByVal childNode As IXMLDOMNode) As IXMLDOMNode Implements IXMLDOMNode.removeChild
        Return Wrap(Node.RemoveChild(Unwrap(childNode)))
    End Function

    Public Function replaceChild(ByVal newChild As IXMLDOMNode, ByVal oldChild As IXMLDOMNode) As IXMLDOMNode Implements IXMLDOMNode.replaceChild
        Dim oNew As XmlNode = Unwrap(newChild)
        Dim oDoc As XmlDocument = If(Node.OwnerDocument, DirectCast(Node, XmlDocument))
        If oNew.OwnerDocument IsNot oDoc Then oNew = oDoc.ImportNode(oNew, True)
        Return Wrap(Node.ReplaceChild(oNew, Unwrap(oldChild)))
    End Function

    Public Function selectNodes(ByVal queryString As String) As IXMLDOMNodeList Implements IXMLDOMNode.selectNodes
        Return New DomNodeList(Node.SelectNodes(queryString).Cast(Of XmlNode)())
    End Function

    Public Function selectSingleNode(ByVal queryString As String) As IXMLDOMNode Implements IXMLDOMNode.selectSingleNode
        Return Wrap(Node.SelectSingleNode(queryString))
    End Function

    Public Function getAttributeNode(ByVal name As String) As IXMLDOMAttribute Implements IXMLDOMElement.getAttributeNode
        Return Wrap(DirectCast(Node, XmlElement).GetAttributeNode(name))
    End Function

    Public Sub setAttribute(ByVal name As String, ByVal value As Object) Implements IXMLDOMElement.setAttribute
        DirectCast(Node, XmlElement).SetAttribute(name, CStr(value))
    End Sub
End Class

Friend Class DomNodeList
    Implements IXMLDOMNodeList
    Private ReadOnly mNodes As List(Of XmlNode)

    Friend Sub New(ByVal oNodes As IEnumerable(Of XmlNode))
        mNodes = oNodes.ToList()
    End Sub

    Public ReadOnly Property length() As Integer Implements IXMLDOMNodeList.length
        Get
            Return mNodes.Count
        End Get
    End Property

    Public Function item(ByVal index As Integer) As IXMLDOMNode Implements IXMLDOMNodeList.item
        Return If(index >= 0 And index < mNodes.Count, DomNode.Wrap(mNodes(index)), Nothing)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mNodes.Select(Function(n) DomNode.Wrap(n)).GetEnumerator()
    End Function
End Class

Friend Class DomAttributeMap
    Implements IXMLDOMNamedNodeMap
    Private ReadOnly mAttributes As XmlAttributeCollection

    Friend Sub New(ByVal oAttributes As XmlAttributeCollection)
        mAttributes = oAttributes
    End Sub

    Public ReadOnly Property length() As Integer Implements IXMLDOMNamedNodeMap.length
        Get
            Return mAttributes.Count
        End Get
    End Property

    Public Function item(ByVal index As Integer) As IXMLDOMNode Implements IXMLDOMNamedNodeMap.item
        Return If(index >= 0 And index < mAttributes.Count, DomNode.Wrap(mAttributes(index)), Nothing)
    End Function

    Public Function removeNamedItem(ByVal name As String) As IXMLDOMNode Implements IXMLDOMNamedNodeMap.removeNamedItem
        Return DomNode.Wrap(mAttributes.RemoveNamedItem(name))
    End Function
End Class

''' <summary>A document: load and save a file, query it with XPath, make new nodes.</summary>
Public Class DOMDocument40
    Inherits DomNode

    Public Sub New()
        MyBase.New(New XmlDocument())
    End Sub

    Private ReadOnly Property Document() As XmlDocument
        Get
            Return DirectCast(Node, XmlDocument)
        End Get
    End Property

    ''' <summary>Loads here always finish within load, whichever way it is set.</summary>
    Public Property async As Boolean = True

    ''' <summary>As MSXML does, a file that can't be read or parsed gives False and an empty document.</summary>
    Public Function load(ByVal xmlSource As Object) As Boolean
        Try
            ' Only a file path is taken here, while MSXML's load also takes a URL or a stream as
            ' its source.
            Using stream As New FileStream(CStr(xmlSource), FileMode.Open, FileAccess.Read, FileShare.Read)
                Document.Load(stream)
            End Using
            Return True
        Catch ex As Exception When TypeOf ex Is IOException Or TypeOf ex Is XmlException Or TypeOf ex Is UnauthorizedAccessException
            Document.RemoveAll()
            Return False
        End Try
    End Function

    Public Sub save(ByVal destination As Object)
        ' Only a file path is taken here, while MSXML's save can also write to a stream or to
        ' another DOM document.
        Using stream As New FileStream(CStr(destination), FileMode.Create, FileAccess.Write)
            Document.Save(stream)
        End Using
    End Sub

    Public ReadOnly Property documentElement() As IXMLDOMElement
        Get
            Return Wrap(Document.DocumentElement)
        End Get
    End Property

    Public Function createElement(ByVal tagName As String) As IXMLDOMElement
        Return Wrap(Document.CreateElement(tagName))
    End Function

    Public Function createNode(ByVal type As Object, ByVal name As String, ByVal namespaceURI As String) As IXMLDOMNode
        ' The type must be a number here, while MSXML's createNode also takes a node type's name,
        ' such as "element", as a string.
        Return Wrap(Document.CreateNode(CType(CInt(type), XmlNodeType), name, namespaceURI))
    End Function
End Class
