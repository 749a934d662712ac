' Stand-in for MSXML 4's SAX classes (this machine has no COM): a SAX reader that walks a file
' with System.Xml's XmlReader and calls the handlers the program implements, the attribute list,
' and MXXMLWriter, which turns the same calls back into XML text.

Public Interface IVBSAXLocator
    ReadOnly Property lineNumber() As Integer
    ReadOnly Property columnNumber() As Integer
    ReadOnly Property systemId() As String
End Interface

Public Interface IVBSAXAttributes
    ReadOnly Property length() As Integer
    Function getLocalName(ByVal nIndex As Integer) As String
    Function getQName(ByVal nIndex As Integer) As String
    Function getValue(ByVal nIndex As Integer) As String
    Function getValueFromName(ByRef strURI As String, ByRef strLocalName As String) As String
End Interface

Public Interface IVBSAXContentHandler
    WriteOnly Property documentLocator() As IVBSAXLocator
    Sub startDocument()
    Sub endDocument()
    Sub startPrefixMapping(ByRef strPrefix As String, ByRef strURI As String)
    Sub endPrefixMapping(ByRef strPrefix As String)
    Sub startElement(ByRef strNamespaceURI As String, ByRef strLocalName As String, ByRef strQName As String, ByVal oAttributes As IVBSAXAttributes)
    Sub endElement(ByRef strNamespaceURI As String, ByRef strLocalName As String, ByRef strQName As String)
    Sub characters(ByRef strChars As String)
    Sub ignorableWhitespace(ByRef strChars As String)
    Sub processingInstruction(ByRef strTarget As String, ByRef strData As String)
    Sub skippedEntity(ByRef strName As String)
End Interface

Public Interface IVBSAXErrorHandler
    Sub [error](ByVal oLocator As IVBSAXLocator, ByRef strErrorMessage As String, ByVal nErrorCode As Integer)
    Sub fatalError(ByVal oLocator As IVBSAXLocator, ByRef strErrorMessage As String, ByVal nErrorCode As Integer)
    Sub ignorableWarning(ByVal oLocator As IVBSAXLocator, ByRef strErrorMessage As String, ByVal nErrorCode As Integer)
End Interface

''' <summary>An attribute list: filled by the reader, or by the program before it writes an element.</summary>
Public Class SAXAttributes
    Implements IVBSAXAttributes
    Private ReadOnly mItems As New List(Of String())

    Public Sub addAttribute(ByVal strURI As String, ByVal strLocalName As String, ByVal strQName As String, ByVal strType As String, ByVal strValue As String)
        ' The type argument is dropped, so, unlike MSXML's SAXAttributes, no attribute's type can
        ' be read back.
        mItems.Add(New String() {strURI, strLocalName, strQName, strValue})
    End Sub

    Public Sub clear()
        mItems.Clear()
    End Sub

    Public ReadOnly Property length() As Integer Implements IVBSAXAttributes.length
        Get
            Return mItems.Count
        End Get
    End Property

    Public Function getLocalName(ByVal nIndex As Integer) As String Implements IVBSAXAttributes.getLocalName
        Return mItems(nIndex)(1)
    End Function

    Public Function getQName(ByVal nIndex As Integer) As String Implements IVBSAXAttributes.getQName
        Return If(mItems(nIndex)(2) = "", mItems(nIndex)(1), mItems(nIndex)(2))
    End Function

    Public Function getValue(ByVal nIndex As Integer) As String Implements IVBSAXAttributes.getValue
        Return mItems(nIndex)(3)
    End Function

    Public Function getValueFromName(ByRef strURI As String, ByRef strLocalName As String) As String Implements IVBSAXAttributes.getValueFromName
        For Each item As String() In mItems
            If item(0) = strURI And item(1) = strLocalName Then Return item(3)
        Next
        Throw New ArgumentException("The attribute " & strLocalName & " is not in the list.")
    End Function
End Class

Public Class SAXXMLReader40
    Implements IVBSAXLocator
    Public contentHandler As IVBSAXContentHandler
    Public errorHandler As IVBSAXErrorHandler
    Private mReader As XmlReader
    Private mSystemId As String

    ''' <summary>Features need no setting: the reader never fetches external entities or DTDs.</summary>
    Public Sub putFeature(ByVal strName As String, ByVal fValue As Boolean)
    End Sub

    ''' <summary>Parses the file at strURL (a path or a file: URL), reporting it to the handlers.</summary>
    Public Sub parseURL(ByVal strURL As String)
        Dim sPath As String = strURL
        If sPath.StartsWith("file:", StringComparison.OrdinalIgnoreCase) Then sPath = New Uri(sPath).LocalPath
        mSystemId = strURL
        Dim settings As New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Ignore, .XmlResolver = Nothing}
        ' Only a local file is opened here, while MSXML's parseURL also fetches http URLs.
        Using stream As New FileStream(sPath, FileMode.Open, FileAccess.Read, FileShare.Read)
            mReader = XmlReader.Create(stream, settings)
            Try
                Parse()
            Catch ex As XmlException
                Dim sMessage As String = ex.Message
                ' Every parse error reaches the handler with this one fixed code, while MSXML
                ' passes a code for each kind of error; the exception is then thrown on to the
                ' caller.
                If errorHandler IsNot Nothing Then errorHandler.fatalError(Me, sMessage, &H80004005)
                Throw
            Finally
                mReader.Close()
            End Try
        End Using
    End Sub

    Private Sub Parse()
        Dim handler As IVBSAXContentHandler = contentHandler
        If handler Is Nothing Then
            While mReader.Read() : End While
            Return
        End If
        handler.documentLocator = Me
        handler.startDocument()
        While mReader.Read()
            Select Case mReader.NodeType
                Case XmlNodeType.Element
                    Dim sUri As String = mReader.NamespaceURI, sLocal As String = mReader.LocalName, sQName As String = mReader.Name
                    Dim bEmpty As Boolean = mReader.IsEmptyElement
                    Dim attrs As New SAXAttributes
                    If mReader.MoveToFirstAttribute() Then
                        Do
                            ' Namespace declarations (xmlns attributes) go into this list as plain
                            ' attributes, and startPrefixMapping is never called, while MSXML by
                            ' default reports them through startPrefixMapping and leaves them out
                            ' of the attribute list.
                            attrs.addAttribute(mReader.NamespaceURI, mReader.LocalName, mReader.Name, "CDATA", mReader.Value)
                        Loop While mReader.MoveToNextAttribute()
                        mReader.MoveToElement()
                    End If
                    handler.startElement(sUri, sLocal, sQName, attrs)
                    If bEmpty Then handler.endElement(sUri, sLocal, sQName)
                Case XmlNodeType.EndElement
                    handler.endElement(mReader.NamespaceURI, mReader.LocalName, mReader.Name)
                Case XmlNodeType.Text, XmlNodeType.CDATA, XmlNodeType.Whitespace, XmlNodeType.SignificantWhitespace
                    handler.characters(mReader.Value)
                Case XmlNodeType.ProcessingInstruction
                    handler.processingInstruction(mReader.Name, mReader.Value)
            End Select
        End While
        handler.endDocument()
    End Sub

    Private ReadOnly Property lineNumber() As Integer Implements IVBSAXLocator.lineNumber
        Get
            Return CType(mReader, IXmlLineInfo).LineNumber
        End Get
    End Property

    Private ReadOnly Property columnNumber() As Integer Implements IVBSAXLocator.columnNumber
        Get
            Return CType(mReader, IXmlLineInfo).LinePosition
        End Get
    End Property

    Private ReadOnly Property systemId() As String Implements IVBSAXLocator.systemId
        Get
            Return mSystemId
        End Get
    End Property
End Class

Public Class SAXXMLReader40Class
    Inherits SAXXMLReader40
End Class

''' <summary>Writes the SAX calls it receives as XML text; output gives the text so far.</summary>
Public Class MXXMLWriter
    Implements IVBSAXContentHandler
    Public indent As Boolean
    Public omitXMLDeclaration As Boolean
    Private ReadOnly mText As New Text.StringBuilder
    Private mWriter As XmlWriter

    ''' <summary>
    ''' output can only be read here, while MSXML also lets it be set to a stream that receives the
    ''' text.
    ''' </summary>
    Public ReadOnly Property output() As String
        Get
            If mWriter IsNot Nothing Then mWriter.Flush()
            Return mText.ToString()
        End Get
    End Property

    Private Function Writer() As XmlWriter
        If mWriter Is Nothing Then
            Dim settings As New XmlWriterSettings With {.Indent = indent, .IndentChars = vbTab, .OmitXmlDeclaration = True, .ConformanceLevel = ConformanceLevel.Fragment}
            mWriter = XmlWriter.Create(mText, settings)
        End If
        Return mWriter
    End Function

    Public WriteOnly Property documentLocator() As IVBSAXLocator Implements IVBSAXContentHandler.documentLocator
        Set(ByVal value As IVBSAXLocator)
        End Set
    End Property

    Public Sub startDocument() Implements IVBSAXContentHandler.startDocument
        mText.Length = 0
        mWriter = Nothing
        If Not omitXMLDeclaration Then mText.Append("<?xml version=""1.0"" encoding=""UTF-16"" standalone=""no""?>" & vbCrLf)
    End Sub

    Public Sub endDocument() Implements IVBSAXContentHandler.endDocument
        If mWriter IsNot Nothing Then mWriter.Flush()
    End Sub

    Public Sub startElement(ByRef strNamespaceURI As String, ByRef strLocalName As String, ByRef strQName As String, ByVal oAttributes As IVBSAXAttributes) Implements IVBSAXContentHandler.startElement
        Dim w As XmlWriter = Writer()
        w.WriteStartElement(If(strQName = "", strLocalName, strQName))
        If oAttributes IsNot Nothing Then
            For i As Integer = 0 To oAttributes.length - 1
                w.WriteAttributeString(oAttributes.getQName(i), oAttributes.getValue(i))
            Next
        End If
    End Sub

    Public Sub endElement(ByRef strNamespaceURI As String, ByRef strLocalName As String, ByRef strQName As String) Implements IVBSAXContentHandler.endElement
        Writer().WriteFullEndElement()
    End Sub

    Public Sub characters(ByRef strChars As String) Implements IVBSAXContentHandler.characters
        Writer().WriteString(strChars)
    End Sub

    Public Sub ignorableWhitespace(ByRef strChars As String) Implements IVBSAXContentHandler.ignorableWhitespace
        Writer().WriteWhitespace(strChars)
    End Sub

    Public Sub processingInstruction(ByRef strTarget As String, ByRef strData As String) Implements IVBSAXContentHandler.processingInstruction
        Writer().WriteProcessingInstruction(strTarget, strData)
    End Sub

    ''' <summary>
    ''' Prefix mappings are dropped here, while MSXML's writer adds them to the next element as
    ''' xmlns attributes, so a declaration is written only if it is in the attribute list.
    ''' </summary>
    Public Sub startPrefixMapping(ByRef strPrefix As String, ByRef strURI As String) Implements IVBSAXContentHandler.startPrefixMapping
    End Sub

    Public Sub endPrefixMapping(ByRef strPrefix As String) Implements IVBSAXContentHandler.endPrefixMapping
    End Sub

    Public Sub skippedEntity(ByRef strName As String) Implements IVBSAXContentHandler.skippedEntity
    End Sub
End Class

Public Class MXXMLWriter40
    Inherits MXXMLWriter
End Class
