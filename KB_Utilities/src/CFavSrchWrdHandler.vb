' Collects the search words whose favourite entries match one path by acting as a SAX content
' handler while an XML document is parsed. Each SrchItem element records its word attribute as the
' current word. Text inside a later ItemNode that equals the path set through FavPath appends "##"
' plus that current word to the shared gSearchwords string. FavPath must be set before parsing
' starts. Callbacks other than startElement and characters do nothing.
Imports Interop.MSXML2

Public Class CFavSrchWrdHandler
    Implements IVBSAXContentHandler
    Private bItemNode As Boolean
    Private mfavPath As String
    Private msCurword As String


    WriteOnly Property FavPath() As String
        Set(ByVal Value As String)
            mfavPath = Value
        End Set
    End Property
    Private WriteOnly Property IVBSAXContentHandler_documentLocator() As IVBSAXLocator Implements IVBSAXContentHandler.documentLocator
        Set(ByVal Value As IVBSAXLocator)
        End Set
    End Property

    ''' <summary>
    ''' Every element start clears the flag first, so only text that arrives after an ItemNode tag
    ''' and before the next element start is compared; endElement does not clear it.
    ''' </summary>
    Private Sub IVBSAXContentHandler_startElement(ByRef strNamespaceURI As String, ByRef strLocalName As String, ByRef strQName As String, ByVal attributes As IVBSAXAttributes) Implements IVBSAXContentHandler.startElement

        bItemNode = False
        Select Case strLocalName
            Case "ItemNode"
                bItemNode = True

            Case "SrchItem"
                msCurword = attributes.getValueFromName("", "word")

        End Select

    End Sub

    ''' <summary>
    ''' Each match appends again, because msCurword keeps its value until the next SrchItem: a word
    ''' "alpha" followed by two matching ItemNode entries yields "##alpha##alpha".
    ''' </summary>
    Private Sub IVBSAXContentHandler_characters(ByRef strChars As String) Implements IVBSAXContentHandler.characters
        If bItemNode Then
            If strChars = mfavPath Then
                gSearchwords = gSearchwords & "##" & msCurword
            End If

        End If
    End Sub

    Public Sub endDocument() Implements IVBSAXContentHandler.endDocument

    End Sub

    Public Sub endElement(ByRef strNamespaceURI As String, ByRef strLocalName As String, ByRef strQName As String) Implements IVBSAXContentHandler.endElement

    End Sub

    Public Sub endPrefixMapping(ByRef strPrefix As String) Implements IVBSAXContentHandler.endPrefixMapping

    End Sub

    Public Sub ignorableWhitespace(ByRef strChars As String) Implements IVBSAXContentHandler.ignorableWhitespace

    End Sub

    Public Sub processingInstruction(ByRef strTarget As String, ByRef strData As String) Implements IVBSAXContentHandler.processingInstruction

    End Sub

    Public Sub skippedEntity(ByRef strName As String) Implements IVBSAXContentHandler.skippedEntity

    End Sub

    Public Sub startDocument() Implements IVBSAXContentHandler.startDocument

    End Sub

    Public Sub startPrefixMapping(ByRef strPrefix As String, ByRef strURI As String) Implements IVBSAXContentHandler.startPrefixMapping

    End Sub
End Class
