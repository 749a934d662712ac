Option Explicit On

Imports System.Xml

Public Class CFavOCXDemoteNode
    Public Sub New()
        MyBase.New()

        ' A failure in Main is shown to the user, and the object is still constructed.
        Try
            Call KB_Utilities.Utilities.Main()
        Catch excp As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = glngErrorNumber
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "KB Utilities - CFavOCXDemoteNode::New()")
        End Try
    End Sub

    ' Purpose - Demotes a KB TOC node
    ' Arguments - sLocation - Acro of KB TOC node to be demoted
    Public Function DemoteKBNode(ByVal sLocation As String) As Boolean
        Try
            ' False is returned for an empty location, for an acro not found in KB_TOC, and when
            ' an error is shown below.
            DemoteKBNode = False
            'Check argument validity
            If Len(sLocation) = 0 Then
                DemoteKBNode = False
                Exit Function
            End If

            Dim lintNumNodes As Short
            Dim lstrXMLNodePathInXML As String
            Dim larrKBContentNodeList() As String
            Dim lstrACROLocation As String
            Dim lobjXMLDOMDoc As XmlDocument
            Dim lobjXMLNode As XmlNode
            Dim lstrKBTOCFilePath As String
            Dim lobjCFavorites As CFavorites
            Dim lstrFavoritesLocation As String
            Dim lstrNewNodeLocation As String
            Dim lstrResultSet As String = Nothing

            ' Locations use "@kb@" as a separator, and UBound of the split gives the depth. "BOOK"
            ' gives 0 (a book), "BOOK@kb@Intro" gives 1 (an H1), and "BOOK@kb@Intro@kb@Scope"
            ' gives 2 (an H2).
            lstrACROLocation = sLocation.Replace("@kb@", "/")
            larrKBContentNodeList = lstrACROLocation.Split("/"c)
            lintNumNodes = UBound(larrKBContentNodeList)

            lobjCFavorites = New CFavorites
            lstrFavoritesLocation = lobjCFavorites.Location
            lstrKBTOCFilePath = lstrFavoritesLocation & "KB_TOC.xml"
            'Load KB TOC document
            lobjXMLDOMDoc = New XmlDocument
            ' A load failure is re-raised with the file path, and the outer Catch shows it in a
            ' message box.
            Try
                lobjXMLDOMDoc.Load(lstrKBTOCFilePath)
            Catch excp As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXDemoteNode::DemoteKBNode()", _
                    GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & lstrKBTOCFilePath)
            End Try

            'If we are demoting a Book node then go do this logic and comeback. 
            'Else, demote the heading
            If lintNumNodes = 0 Then
                lstrXMLNodePathInXML = "KB_Master/KB_Books/Book[Book_Acro = '" & sLocation & "']/Book_File"
                lobjXMLNode = lobjXMLDOMDoc.SelectSingleNode(lstrXMLNodePathInXML)

                If lobjXMLNode Is Nothing = False Then
                    ' A Book_File element carrying any attribute is treated as a book without its
                    ' own heading file. One without attributes is handled as a book whose H1/H2
                    ' headings sit in a separate file.
                    If lobjXMLNode.Attributes.Count <> 0 Then
                        If lobjXMLNode.Attributes(0) Is Nothing = False Then
                            'We have hit a book level node without child structure of H1 and H2 nodes
                            'So do the simple demote node logic
                            DemoteKBNode = DemoteBookWithOutChild(sLocation, lobjXMLDOMDoc)
                            'Save the TOC document
                            lobjXMLDOMDoc.Save(lstrKBTOCFilePath)
                        End If
                    Else
                        ' GetLocation returns the path of the book's heading file, which
                        ' DemoteBookWithChild loads and later deletes.
                        lstrNewNodeLocation = DataReposityConstants.GetLocation _
                                    (sLocation, lstrXMLNodePathInXML, lstrResultSet)
                        'If control reaches here then we have hit a Book level node with child structure
                        'So do the complex demote node logic and comeback
                        DemoteKBNode = DemoteBookWithChild(sLocation, lstrNewNodeLocation, lobjXMLDOMDoc)
                        'Save the TOC document
                        lobjXMLDOMDoc.Save(lstrKBTOCFilePath)
                    End If
                End If
            Else
                ' Heading demotes load and save the book file themselves, so the KB_TOC document
                ' loaded above is not used on this path.
                DemoteKBNode = DemoteNode(sLocation)
                Exit Function
            End If

        Catch excp As Exception
            ' Errors from every helper end here. The user sees the text of GetResString(3251)
            ' followed by the exception message, and False is returned.
            glngErrorNumber = Err.Number
            gstrErrorMessage = excp.Message
            gstrMsg = GetResString(gMSG_DEMOTE_NODE)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "KB_Utilities - CFavOCXDemoteNode::DemoteKBNode()")
        End Try
    End Function

    ' Purpose - Demotes a KB_TOC node
    ' Receives - sLocation - Acro of the KB_TOC node to be demoted
    Private Function DemoteNode(ByVal sLocation As String) As Boolean
        Dim lobjImportedNewDemotedNode As XmlNode = Nothing
        Dim lstrHierarchyName As String = Nothing
        Dim lstrXMLSourceHeadingsNodePath As String = Nothing
        Try
            DemoteNode = False
            Dim lstrSourceFileLocation As String
            Dim lblnIsFileHierarchyChanged As Boolean = False
            Dim lintNumBooks As Short
            Dim lstrACROLocation As String
            Dim lobjXMLDOMDoc As XmlDocument
            Dim lobjSourceNode As XmlNode
            Dim lobjMovedNode As XmlNode
            Dim lobjNode As XmlNode
            Dim lobjXMLSourceParentNode As XmlNode
            Dim lobjXMLPrevSiblingNode As XmlNode
            Dim larrTargetFileLocation() As String

            lstrSourceFileLocation = DataReposityConstants.GetLocation _
                            (sLocation, lstrXMLSourceHeadingsNodePath, lstrHierarchyName)

            lstrACROLocation = sLocation.Replace("@kb@", "/")
            larrTargetFileLocation = lstrACROLocation.Split("/"c)
            lintNumBooks = UBound(larrTargetFileLocation)

            ' A depth of 3 is an H3, the deepest level, so the user is told and no file is loaded.
            If lintNumBooks = 3 Then
                MsgBox(GetResString(gMSG_DEMOTE_NODE), MsgBoxStyle.Information, "KB Utilities - CFavOCXDemoteNode::DemoteNode()")
                DemoteNode = False
                Exit Function
            End If

            lobjXMLDOMDoc = New XmlDocument

            Try
                lobjXMLDOMDoc.Load(lstrSourceFileLocation)
            Catch excp As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXDemoteNode::DemoteNode()", _
                    GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & lstrSourceFileLocation)
            End Try

            ' Only depths 1 and 2 build a path. For "BOOK@kb@A@kb@B" the query is
            ' Book_Master/Book_Headings/Heading[HName='A']/Heading[HName='B'].
            If lintNumBooks = 1 Then
                lstrXMLSourceHeadingsNodePath = "Book_Master/Book_Headings/Heading[HName=" & XPathLiteral(larrTargetFileLocation(1)) & "]"
            ElseIf lintNumBooks = 2 Then
                lstrXMLSourceHeadingsNodePath = "Book_Master/Book_Headings/Heading[HName=" & XPathLiteral(larrTargetFileLocation(1)) _
                    & "]/Heading[HName=" & XPathLiteral(larrTargetFileLocation(2)) & "]"
            End If

            lobjSourceNode = lobjXMLDOMDoc.SelectSingleNode(lstrXMLSourceHeadingsNodePath)

            'If the Src node is present in the document
            If lobjSourceNode Is Nothing = False Then
                lobjXMLPrevSiblingNode = lobjSourceNode.PreviousSibling
                lobjXMLSourceParentNode = lobjSourceNode.ParentNode

                ' Ensure that the Heading hierarchy inside the KB ACRO file does not contain
                ' Headings with same name at the same level
                ' The first heading has no previous sibling to check against; it is refused below.
                If lobjXMLPrevSiblingNode Is Nothing Then
                ElseIf lintNumBooks = 1 Then
                    CheckH1Uniqueness(lobjSourceNode, lobjXMLPrevSiblingNode)
                ElseIf lintNumBooks = 2 Then
                    CheckH2Uniqueness(lobjSourceNode, lobjXMLPrevSiblingNode)
                End If

                'If the src node has a previous sibling node, then check if if the previous sibling
                'is a heading node
                ' If we move a root level heading, the second level heading 
                ' with the same name in the same file will be treated as a root 
                ' level one. If the moved heading has a child heading with the same name
                ' in targetted parent heading node, second level heading will become
                ' parent node. If parent heading has a heading to move down another
                ' heading with that same name in its hierarchy. So just remove that dublicate
                ' heading from parent heading node
                If Not lobjXMLPrevSiblingNode Is Nothing AndAlso lobjXMLPrevSiblingNode.Name = "Heading" Then
                    ' The source node is itself a Heading child of this parent and shares its own
                    ' first-child text, so in the usual case the first match is the source node,
                    ' and removing it detaches it from its old place. Only the first match is
                    ' removed. If nothing matches, the flag stays False and nothing below is
                    ' saved.
                    For Each lobjNode In lobjXMLSourceParentNode.ChildNodes
                        If lobjNode.Name = "Heading" Then
                            If lobjNode.FirstChild Is Nothing = False AndAlso lobjSourceNode.FirstChild Is Nothing = False Then
                                If lobjNode.FirstChild.InnerText = lobjSourceNode.FirstChild.InnerText Then
                                    lobjXMLSourceParentNode.RemoveChild(lobjNode)
                                    lblnIsFileHierarchyChanged = True
                                    Exit For
                                End If
                            End If

                        End If
                    Next
                    ' ImportNode on the node's own document still returns a deep copy. The copy is
                    ' what lands under the previous sibling, and lobjSourceNode keeps pointing at
                    ' the detached original.
                    lobjImportedNewDemotedNode = lobjXMLDOMDoc.ImportNode(lobjSourceNode, True)
                    lobjXMLPrevSiblingNode.AppendChild(lobjImportedNewDemotedNode)
                Else
                    MsgBox(GetResString(gMSG_DEMOTE_NODE), MsgBoxStyle.Information, "KB Utilities - CFavOCXDemoteNode::DemoteNode()")
                End If

                ' The file is saved and True returned only when a node was removed above. Every
                ' other path leaves the file untouched and returns False.
                If lblnIsFileHierarchyChanged = True Then
                    'Check whether the demote node happens to be a previous sibling's parent
                    ' and if so make all child nodes to be a level higher
                    If lobjImportedNewDemotedNode.Attributes.Item(0).InnerText = "H1" Then
                        lobjImportedNewDemotedNode.Attributes.Item(0).InnerText = "H2"
                        DemoteNodeLevel(lobjImportedNewDemotedNode)
                    ElseIf lobjImportedNewDemotedNode.Attributes.Item(0).InnerText = "H2" Then
                        lobjImportedNewDemotedNode.Attributes.Item(0).InnerText = "H3"
                        For Each lobjNode In lobjImportedNewDemotedNode.ChildNodes.Cast(Of XmlNode)().ToList()
                            If lobjNode.Name = "Heading" Then
                                lobjMovedNode = lobjNode
                                lobjImportedNewDemotedNode.RemoveChild(lobjNode)
                                lobjXMLPrevSiblingNode.AppendChild(lobjMovedNode)
                            End If
                        Next
                    End If
                    ' A heading demote changes only the book's own file. KB_TOC.xml is not written
                    ' on this path.
                    lobjXMLDOMDoc.Save(lstrSourceFileLocation)
                    DemoteNode = True
                    Exit Function
                End If

            End If

        Catch excp As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = excp.Message
            gstrMsg = GetResString(gMSG_DEMOTE_NODE)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "KB_Utilities - CFavOCXDemoteNode::DemoteNode()")
            DemoteNode = False
        End Try
    End Function

    ' Purpose - Demotes a Book level KB_TOC node with child structure of H1, H2, H3 nodes
    ' Receives -   sBookAcro - Acro of Book to be demoted
    '              sBookFilePath - Path of the XML file of the Book to be demoted
    '              robjKBTOCDocument - KB_TOC Document in which this node resides
    Private Function DemoteBookWithChild(ByVal sBookAcro As String, ByVal sBookFilePath As String, ByRef robjKBTOCDocument As XmlDocument) As Boolean
        Dim lobjXMLAttribute As XmlNode = Nothing
        Dim lstrACROFileName As String = Nothing
        Dim lstrTargetHierarchyName As String = Nothing
        Dim larrACROFileData(4) As String
        Try
            DemoteBookWithChild = False

            Dim lobjTargetXMLDOMDoc As XmlDocument
            Dim lobjTargetHeadingsNode As XmlNode
            Dim lobjKBTOCTargetSourceFileNode As XmlNode
            Dim lobjNode As XmlNode
            Dim lobjCFavorites As CFavorites
            Dim lobjTargetSourceFileNode As XmlNode
            Dim lobjFSO As Interop.Scripting.FileSystemObject
            Dim lobjImportedNewCompositeNode As XmlElement
            Dim lobjTargetACROXMLDOMDoc As XmlDocument
            Dim lobjKBTOCTargetParentNode As XmlNode
            Dim lobjTargetParentNode As XmlNode
            Dim lobjImportedHeading As XmlNode
            Dim lstrXMLDOMDocPath As String
            Dim lstrFavoritesLocation As String
            Dim lstrType As String = Nothing

            lobjCFavorites = New CFavorites
            lstrFavoritesLocation = lobjCFavorites.Location
            lstrXMLDOMDocPath = lstrFavoritesLocation & "KB_TOC.xml"

            Dim lstrTargetACROFilePath As String
            ' The acro is matched exactly. No match returns False with no message.
            Dim lstrXMLNodePathInXML As String = "KB_Master/KB_Books/Book[Book_Acro = '" & sBookAcro & "']"

            lobjKBTOCTargetSourceFileNode = robjKBTOCDocument.SelectSingleNode(lstrXMLNodePathInXML)
            If lobjKBTOCTargetSourceFileNode Is Nothing = True Then
                DemoteBookWithChild = False
                Exit Function
            End If

            ' A book with no previous sibling is the first book and cannot be demoted. The user is
            ' told, but the method still returns True and the caller saves KB_TOC.
            If lobjKBTOCTargetSourceFileNode.PreviousSibling Is Nothing = False Then
                'Identify the hierarchy name of this book
                For Each lobjNode In lobjKBTOCTargetSourceFileNode.ChildNodes
                    If lobjNode.Name = "Book_Name" Then
                        lstrTargetHierarchyName = lobjNode.InnerText
                        Exit For
                    End If
                Next

                lobjTargetXMLDOMDoc = New XmlDocument

                Try
                    lobjTargetXMLDOMDoc.Load(sBookFilePath)
                Catch excp As Exception
                    Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXDemoteNode::DemoteKBNode()", _
                        GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sBookFilePath)
                End Try

                'Ensure that the Heading hierarchy inside the KB ACRO file does not contain
                'Headings with same name at the same level
                CheckBooksH2AndH3Uniqueness(lobjTargetXMLDOMDoc)

                lstrXMLNodePathInXML = "Book_Master/Book/Book_File"
                lobjTargetSourceFileNode = lobjTargetXMLDOMDoc.SelectSingleNode(lstrXMLNodePathInXML)

                If lobjTargetSourceFileNode Is Nothing = False Then
                    lstrACROFileName = lobjTargetSourceFileNode.InnerText
                    If lobjTargetSourceFileNode.Attributes.Count <> 0 Then
                        lobjXMLAttribute = lobjTargetSourceFileNode.Attributes(0)
                    End If
                    If lobjXMLAttribute Is Nothing = False Then
                        lstrType = lobjTargetSourceFileNode.Attributes(0).InnerText
                    End If
                End If

                lstrXMLNodePathInXML = "Book_Master/Book_Headings"
                lobjTargetHeadingsNode = lobjTargetXMLDOMDoc.SelectSingleNode(lstrXMLNodePathInXML)

                ' The element is built in the source book's document so the headings can be
                ' appended to it. It is imported again into the target document further down.
                lobjImportedNewCompositeNode = DataReposityConstants.GenerateElement( _
                                            lobjTargetXMLDOMDoc, "H1", _
                                            lstrTargetHierarchyName, lstrACROFileName, lstrType)
                If lobjTargetHeadingsNode Is Nothing = False Then
                    ' Each H1 becomes an H2 under the new H1 named after the book, and
                    ' DemoteNodeLevel turns its H2 children into H3s. Non-Heading children are
                    ' copied across as well.
                    For Each lobjNode In lobjTargetHeadingsNode.ChildNodes
                        If lobjNode.Name = "Heading" Then
                            lobjNode.Attributes(0).InnerText = "H2"
                            ' Demote this node further to obey the rules pertaining to heading hierarchy
                            DemoteNodeLevel(lobjNode)
                        End If
                        ' ImportNode into the same document makes a deep copy, so the originals
                        ' stay in the source document, whose file is deleted below.
                        lobjImportedHeading = lobjTargetXMLDOMDoc.ImportNode(lobjNode, True)
                        lobjImportedNewCompositeNode.AppendChild(lobjImportedHeading)
                    Next
                End If

                lobjKBTOCTargetParentNode = lobjKBTOCTargetSourceFileNode.PreviousSibling

                'Get the necessary data to create the ACRO file
                For Each lobjNode In lobjKBTOCTargetParentNode.ChildNodes
                    If lobjNode.Name = "Book_Name" Then
                        larrACROFileData(0) = lobjNode.InnerText
                    ElseIf lobjNode.Name = "Book_Acro" Then
                        larrACROFileData(1) = lobjNode.InnerText
                    ElseIf lobjNode.Name = "Book_File" Then
                        ' A type attribute on Book_File marks a book with no heading file of its
                        ' own yet. One is created from name, acro, type and file, KB_TOC is
                        ' pointed at it, and the attribute is dropped, so the next demote into
                        ' this book reuses the file name instead.
                        If lobjNode.Attributes.Count <> 0 Then
                            If lobjNode.Attributes(0) Is Nothing = False Then
                                larrACROFileData(2) = lobjNode.Attributes(0).InnerText
                                larrACROFileData(3) = lobjNode.InnerText
                                lstrACROFileName = DataReposityConstants.CreateBookAcroFile _
                                                        (lstrFavoritesLocation, larrACROFileData)
                                ' Update KB_TOC with the newly created Acro file
                                lstrXMLNodePathInXML = _
                                    "KB_Master/KB_Books/Book[Book_Acro='" & larrACROFileData(1) & "']/Book_File"
                                lobjTargetParentNode = _
                                    robjKBTOCDocument.SelectSingleNode(lstrXMLNodePathInXML)

                                If lobjTargetParentNode Is Nothing = False Then
                                    lobjTargetParentNode.InnerText = lstrACROFileName
                                    lobjTargetParentNode.Attributes.RemoveNamedItem("type")
                                End If
                            End If
                        Else
                            lstrACROFileName = lobjNode.InnerText
                        End If
                    End If
                Next

                lstrTargetACROFilePath = lstrFavoritesLocation & lstrACROFileName
                lobjTargetACROXMLDOMDoc = New XmlDocument

                Try
                    lobjTargetACROXMLDOMDoc.Load(lstrTargetACROFilePath)
                Catch excp As Exception
                    Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXDemoteNode::DemoteKBNode()", _
                        GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & lstrTargetACROFilePath)
                End Try

                ' Ensure that the target book does not have the same name as
                ' any of the books at the same level
                CheckBookUniqueness(lobjTargetACROXMLDOMDoc, lstrTargetHierarchyName)

                lstrXMLNodePathInXML = "Book_Master/Book_Headings"
                lobjTargetParentNode = lobjTargetACROXMLDOMDoc.SelectSingleNode(lstrXMLNodePathInXML)

                If lobjTargetParentNode Is Nothing = False Then
                    lobjImportedHeading = lobjTargetACROXMLDOMDoc.ImportNode( _
                                            lobjImportedNewCompositeNode, True)
                    lobjTargetParentNode.AppendChild(lobjImportedHeading)
                    ' The target file is saved before the source book's file is deleted, so the
                    ' moved headings exist on disk before their old copy goes.
                    lobjTargetACROXMLDOMDoc.Save(lstrTargetACROFilePath)
                End If
                lobjFSO = New Interop.Scripting.FileSystemObject
                ' With force set to False, a read-only file is not deleted and an error is raised
                ' instead. That error reaches the Catch below after the target file has already
                ' been saved.
                lobjFSO.DeleteFile(sBookFilePath, False)

                ' Update the original KB_TOC.xml document
                lstrXMLNodePathInXML = "KB_Master/KB_Books"
                lobjTargetParentNode = robjKBTOCDocument.SelectSingleNode(lstrXMLNodePathInXML)
                ' The demoted book leaves KB_TOC only after its headings are saved in the target.
                ' DemoteKBNode saves KB_TOC once more after this returns.
                lobjTargetParentNode.RemoveChild(lobjKBTOCTargetSourceFileNode)
                robjKBTOCDocument.Save(lstrXMLDOMDocPath)
            Else
                MsgBox(GetResString(gERRNUM_PREVIOUS_SIBLING), MsgBoxStyle.Information, "KB Utilities - CFavOCXDemoteNode::DemoteBookWithChild()")
            End If

            DemoteBookWithChild = True

        Catch excp As Exception
            DemoteBookWithChild = False
            Err.Raise(Err.Number, "KB_Utilities - CFavOCXDemoteNode::DemoteBookWithChild()", Err.Description)
        End Try

    End Function

    ' Purpose - Demotes a Book level KB_TOC node which does not have any child structure
    ' Receives -   sBookAcro - Acro of Book to be demoted
    '              robjKBTOCDocument - KB_TOC Document in which this node resides
    Private Function DemoteBookWithOutChild(ByVal sBookAcro As String, ByRef robjKBTOCDocument As XmlDocument) As Boolean
        Dim lstrACROFileName As String = Nothing
        Dim lstrBookName As String = Nothing
        Dim larrACROFileData(4) As String
        Try
            Dim lobjXMLAttribute As XmlNode
            Dim lobjKBTOCDoc As XmlDocument
            Dim lobjACROParentNode As XmlNode
            Dim lobjKBTOCTargetSourceFileNode As XmlNode
            Dim lobjNode As XmlNode
            Dim lobjCFavorites As CFavorites
            Dim lobjImportedHeadingNode As XmlElement
            Dim lobjKBTOCTargetParentNode As XmlNode
            Dim lobjBookTypeNode As XmlNode
            Dim lobjNodeInMaster As XmlNode
            Dim lobjParentNode As XmlNode
            Dim lstrACROFilePath As String
            Dim lstrKBTOCFilePath As String
            Dim lstrFavoritesLocation As String
            Dim lstrHeadingType As String = Nothing
            Dim lstrType As String
            Dim lstrXMLNodePathInXML As String = "KB_Master/KB_Books/Book[Book_Acro = '" & sBookAcro & "']"
            lobjKBTOCTargetSourceFileNode = robjKBTOCDocument.SelectSingleNode(lstrXMLNodePathInXML)

            'If the KB_TOC.xml document doesn't have a node corresponding to the selected TOC node
            If lobjKBTOCTargetSourceFileNode Is Nothing = True Then
                DemoteBookWithOutChild = False
                Exit Function
            End If

            lobjCFavorites = New CFavorites
            lstrFavoritesLocation = lobjCFavorites.Location
            lstrKBTOCFilePath = lstrFavoritesLocation & "KB_TOC.xml"

            lobjKBTOCTargetParentNode = lobjKBTOCTargetSourceFileNode.PreviousSibling

            ' The previous Book element becomes the new parent, and the demoted book becomes an H1
            ' heading in that book's file.
            If lobjKBTOCTargetParentNode Is Nothing = False Then
                lstrType = Nothing
                For Each lobjNode In lobjKBTOCTargetParentNode.ChildNodes
                    If lobjNode.Name = "Book_Name" Then
                        lstrBookName = lobjNode.InnerText
                        larrACROFileData(0) = lstrBookName
                    ElseIf lobjNode.Name = "Book_Acro" Then
                        larrACROFileData(1) = lobjNode.InnerText
                    ElseIf lobjNode.Name = "Book_File" Then
                        If lobjNode.Attributes.Count > 0 Then
                            lobjXMLAttribute = lobjNode.Attributes(0)
                            lstrType = lobjXMLAttribute.InnerText
                            larrACROFileData(2) = lstrType
                        End If
                        lstrACROFileName = lobjNode.InnerText
                        larrACROFileData(3) = lstrACROFileName
                    End If
                Next

                ' VB treats Nothing as an empty string when comparing strings. A type attribute
                ' that is present but empty is handled like no attribute, and the existing
                ' Book_File name is used.
                If lstrType <> Nothing Then
                    lstrACROFileName = DataReposityConstants.CreateBookAcroFile _
                                            (lstrFavoritesLocation, larrACROFileData)

                    ' Update KB_TOC with the newly created Acro file
                    lstrXMLNodePathInXML = "KB_Master/KB_Books/Book[Book_Acro='" & _
                        larrACROFileData(1) & "']/Book_File"
                    lobjBookTypeNode = robjKBTOCDocument.SelectSingleNode(lstrXMLNodePathInXML)

                    If lobjBookTypeNode Is Nothing = False Then
                        lobjBookTypeNode.InnerText = lstrACROFileName
                        lobjBookTypeNode.Attributes.RemoveNamedItem("type")
                    End If
                End If

                lstrACROFilePath = lstrFavoritesLocation & lstrACROFileName

                lobjKBTOCDoc = New XmlDocument

                Try
                    lobjKBTOCDoc.Load(lstrACROFilePath)
                Catch excp As Exception
                    Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXDemoteNode::DemoteKBNode()", _
                        GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & lstrACROFilePath)
                End Try

                lstrXMLNodePathInXML = "Book_Master/Book_Headings"
                lobjACROParentNode = lobjKBTOCDoc.SelectSingleNode(lstrXMLNodePathInXML)

                If lobjACROParentNode Is Nothing = False Then
                    ' Name, file and type here come from the book being demoted, not from the
                    ' previous book read above. Its type attribute, if any, becomes the new
                    ' heading's type.
                    For Each lobjNodeInMaster In lobjKBTOCTargetSourceFileNode.ChildNodes
                        If lobjNodeInMaster.Name = "Book_Name" Then
                            lstrBookName = lobjNodeInMaster.InnerText
                        ElseIf lobjNodeInMaster.Name = "Book_File" Then
                            lstrACROFileName = lobjNodeInMaster.InnerText
                            If lobjNodeInMaster.Attributes.Count > 0 Then
                                lstrHeadingType = lobjNodeInMaster.Attributes(0).InnerText
                            End If
                        End If
                    Next

                    lobjImportedHeadingNode = DataReposityConstants.GenerateElement(lobjKBTOCDoc, "H1", lstrBookName, lstrACROFileName, lstrHeadingType)

                    ' A clash raises before the append, which skips both saves below, so the
                    ' target file and KB_TOC keep their content on disk.
                    lstrXMLNodePathInXML = "Book_Master/Book_Headings/Heading[HName='" & lstrBookName & "']"
                    lobjNodeInMaster = lobjKBTOCDoc.SelectSingleNode(lstrXMLNodePathInXML)

                    If lobjNodeInMaster Is Nothing = False Then
                        Err.Raise(vbObjectError + gERRNUM_DUPLICATE_NODES, _
                            "CFavOCXDemoteNode::DemoteBookWithOutChild()", GetResString(gERRNUM_DUPLICATE_NODES))
                    Else
                        lobjACROParentNode.AppendChild(lobjImportedHeadingNode)
                    End If
                End If
                ' The file is saved even when it has no Book_Headings element, in which case it is
                ' written back unchanged.
                lobjKBTOCDoc.Save(lstrACROFilePath)

                lstrXMLNodePathInXML = "KB_Master/KB_Books"
                lobjParentNode = robjKBTOCDocument.SelectSingleNode(lstrXMLNodePathInXML)
                lobjParentNode.RemoveChild(lobjKBTOCTargetSourceFileNode)

                robjKBTOCDocument.Save(lstrKBTOCFilePath)
            Else
                'If we have reached here, then we have hit the root node
                'The rule is that root nodes cannot be demoted.That is, you can never make
                'a book the only sub node of the root
                MsgBox(GetResString(gERRNUM_PREVIOUS_SIBLING), MsgBoxStyle.Information, "KB Utilities - CFavOCXDemoteNode::DemoteBookWithOutChild()")
            End If
            ' This is also True when the first book was refused above.
            DemoteBookWithOutChild = True
        Catch excp As Exception
            DemoteBookWithOutChild = False
            ' Re-raising keeps the error number and message but replaces the source with this
            ' method's name. DemoteKBNode's Catch then shows it to the user.
            Err.Raise(Err.Number, "KB_Utilities - CFavOCXDemoteNode::DemoteBookWithOutChild()", Err.Description)
        End Try
    End Function

    ' Purpose - Makes child nodes of the given target node a level deeper from the parent node
    Private Function DemoteNodeLevel(ByRef objH1Node As XmlNode) As Boolean
        ' This keeps the tree at most three levels deep after a demote. Example: X (now H2)
        ' holding H2 B, which holds H3 C, ends up holding H3 B and H3 C side by side. The lifted
        ' nodes keep the attribute they already had.
        Try
            DemoteNodeLevel = False

            Dim lobjChildHeading As XmlNode
            Dim lobjNode As XmlNode
            Dim lobjImportedNode As XmlNode

            'Since we have hit a Heading node, all other heading nodes at the same level
            'and below does not need to be parsed as they will also be made a level deeper
            For Each lobjChildHeading In objH1Node.ChildNodes
                If lobjChildHeading.Name = "Heading" Then
                    ' The first attribute is assumed to be the level.
                    lobjChildHeading.Attributes(0).InnerText = "H3"
                    For Each lobjNode In lobjChildHeading.ChildNodes.Cast(Of XmlNode)().ToList()
                        'Search for a heading node
                        If lobjNode.Name = "Heading" Then
                            lobjImportedNode = lobjNode
                            lobjChildHeading.RemoveChild(lobjNode)
                            objH1Node.AppendChild(lobjImportedNode)
                        End If
                    Next
                End If
            Next

            DemoteNodeLevel = True

        Catch excp As Exception
            DemoteNodeLevel = False
            Err.Raise(Err.Number, "KB_Utilities - CFavOCXDemoteNode::DemoteNodeLevel()", Err.Description)
        End Try
    End Function

    ' Purpose - Checks whether the sibling nodes that are about to be demoted
    '           has heading hierachy name which does not match with any other heading name at the
    '           target level
    Private Function CheckH2Uniqueness(ByRef robjThisH2Node As XmlNode, ByRef robjPrevH2Node As XmlNode) As Boolean
        Try
            ' Every check raises, and the Catch re-raises, so a caller never receives False from
            ' here. Names are compared case-sensitively.
            CheckH2Uniqueness = False

            Dim lobjXMLThisH2NodeChildHeadings As XmlNodeList
            Dim lobjXMLPrevH2NodeChildHeadings As XmlNodeList
            Dim lobjHeading As XmlNode
            Dim lobjH2Node As XmlNode
            Dim lstrThisH2Node As String

            lobjXMLThisH2NodeChildHeadings = robjThisH2Node.SelectNodes("Heading/HName")
            ' FirstChild is taken to be HName, so its text is this heading's name.
            lstrThisH2Node = robjThisH2Node.FirstChild.InnerText

            ' This loop checks whether there are any heading node (other than this H2 node) which
            ' has heading text same as to be demoted H2 node. If there is any H2 heading node in H1
            ' heading node, the one that is demoted would become a child of an H2 heading node
            For Each lobjH2Node In lobjXMLThisH2NodeChildHeadings
                ' A child heading carrying this heading's own name would end up beside it once the
                ' children are lifted out of the new H3.
                If lstrThisH2Node.Equals(lobjH2Node.FirstChild.InnerText) Then
                    Err.Raise(vbObjectError + gERRNUM_H3DUPLICATE_NODES, "KB_Utilities - CFavOCXDemoteNode::CheckH2Uniqueness()", _
                        GetResString(gERRNUM_H3DUPLICATE_NODES))
                End If
            Next

            lobjXMLPrevH2NodeChildHeadings = robjPrevH2Node.SelectNodes("Heading/HName")

            ' This loop checks if the H2 node to be demoted
            ' has same heading hierarchy name as the heading node inside the previous H2(s) parent
            ' heading node
            For Each lobjHeading In lobjXMLPrevH2NodeChildHeadings
                ' This heading becomes a child of the previous sibling, so its name must differ
                ' from that sibling's existing children.
                If lstrThisH2Node.Equals(lobjHeading.FirstChild.InnerText) Then
                    Err.Raise(vbObjectError + gERRNUM_H3DUPLICATE_NODES, "KB_Utilities - CFavOCXDemoteNode::CheckH2Uniqueness()", _
                        GetResString(gERRNUM_H3DUPLICATE_NODES))
                End If
            Next

            'This loop checks whether a second level heading (inside previous H2 heading) is a
            'heading node which has a child heading node with the H2 nodes heading name
            For Each lobjHeading In lobjXMLPrevH2NodeChildHeadings
                For Each lobjH2Node In lobjXMLThisH2NodeChildHeadings
                    ' Its child headings move into the previous sibling as well, so they must not
                    ' match names already there.
                    If lobjH2Node.FirstChild.InnerText.Equals(lobjHeading.FirstChild.InnerText) Then
                        Err.Raise(vbObjectError + gERRNUM_H3DUPLICATE_NODES, "KB_Utilities - CFavOCXDemoteNode::CheckH2Uniqueness()", _
                            GetResString(gERRNUM_H3DUPLICATE_NODES))
                    End If
                Next
            Next
            CheckH2Uniqueness = True
        Catch excp As Exception
            CheckH2Uniqueness = False
            Err.Raise(Err.Number, "KB_Utilities - CFavOCXDemoteNode::CheckH2Uniqueness()", Err.Description)
        End Try
    End Function

    ' Purpose - Checks whether the sibling nodes that are about to be demoted
    '           has heading hierachy name which does not match with any other heading name at the
    '           target level
    Private Function CheckH1Uniqueness(ByRef robjThisH1Node As XmlNode, ByRef robjPrevH1Node As XmlNode) As Boolean
        Try
            ' Every check raises, and the Catch re-raises, so a caller never receives False from
            ' here. Comparisons are exact-case.
            CheckH1Uniqueness = False

            Dim lobjXMLPrevH1NodeChildHeadings As XmlNodeList
            Dim lobjPrevH1ChildHeading As XmlNode
            Dim lobjXMLThisH1NodeChildHeadings As XmlNodeList
            Dim lobjThisH1ChildHeading As XmlNode
            Dim lintTopNode As Short
            Dim lintCurNode As Short
            Dim lintNodeCounter As Short
            Dim lstrThisH1Node As String
            Dim lobjXMLThisH1NodeGrandChildHeadings As XmlNodeList
            Dim lobjThisH1GrandChildHeading As XmlNode

            lobjXMLPrevH1NodeChildHeadings = robjPrevH1Node.SelectNodes("Heading/HName")

            'This loop checks if the H1 node to be demoted
            'has same heading hierarchy name as the heading node inside the previous H1(s) parent
            'heading node
            lstrThisH1Node = robjThisH1Node.FirstChild.InnerText
            For Each lobjPrevH1ChildHeading In lobjXMLPrevH1NodeChildHeadings
                ' The demoted H1 becomes a child of the previous H1, so its name must differ from
                ' that node's children.
                If lstrThisH1Node.Equals(lobjPrevH1ChildHeading.FirstChild.InnerText) Then
                    Err.Raise(vbObjectError + gERRNUM_H2DUPLICATE_NODES, "KB_Utilities - CFavOCXDemoteNode::CheckH1Uniqueness()", _
                        GetResString(gERRNUM_H2DUPLICATE_NODES))
                End If
            Next

            lobjXMLThisH1NodeChildHeadings = robjThisH1Node.SelectNodes("Heading/HName")
            lobjXMLThisH1NodeGrandChildHeadings = robjThisH1Node.SelectNodes("Heading/Heading/HName")

            'This loop checks whether a second level heading (inside previous H1 heading) is a
            'heading node which has a child heading node with the H1 nodes heading name
            For Each lobjThisH1ChildHeading In lobjXMLThisH1NodeChildHeadings
                For Each lobjThisH1GrandChildHeading In lobjXMLThisH1NodeGrandChildHeadings
                    ' DemoteNodeLevel lifts the grandchildren to sit beside the children, so no
                    ' child may share a name with any grandchild.
                    If lobjThisH1ChildHeading.InnerText.Equals(lobjThisH1GrandChildHeading.InnerText) Then
                        Err.Raise(vbObjectError + gERRNUM_H3DUPLICATE_NODES, "KB_Utilities - CFavOCXDemoteNode::CheckH1Uniqueness()", _
                            GetResString(gERRNUM_H3DUPLICATE_NODES))
                    End If
                Next
            Next

            'This loop checks whether there are any duplicates of H2 nodes without parents
            lintTopNode = lobjXMLThisH1NodeGrandChildHeadings.Count
            ' Grandchildren from different children all land under the same node, so they must be
            ' pairwise unique. With 4 grandchildren the pairs (0,1) (0,2) (0,3) (1,2) (1,3) (2,3)
            ' are compared, 6 in all.
            For lintCurNode = 0 To lintTopNode - 1
                For lintNodeCounter = lintCurNode + 1 To lintTopNode - 1
                    If lobjXMLThisH1NodeGrandChildHeadings.Item(lintCurNode).InnerText.Equals(lobjXMLThisH1NodeGrandChildHeadings.Item(lintNodeCounter).InnerText) Then
                        Err.Raise(vbObjectError + gERRNUM_H3DUPLICATE_NODES, "KB_Utilities - CFavOCXDemoteNode::CheckH1Uniqueness()", _
                            GetResString(gERRNUM_H3DUPLICATE_NODES))
                    End If
                Next
            Next

            CheckH1Uniqueness = True
        Catch excp As Exception
            CheckH1Uniqueness = False
            Err.Raise(Err.Number, "KB_Utilities - CFavOCXDemoteNode::CheckH1Uniqueness()", Err.Description)
        End Try
    End Function

    ' Purpose - Checks whether the book to be demoted has a hierachy name which 
    '           does not match with any of the books at the target level
    Private Function CheckBookUniqueness(ByRef robjPrevSiblingBookDoc As XmlDocument, ByVal sThisBookName As String) As Boolean
        Try
            CheckBookUniqueness = False

            Dim lobjNode As XmlNode
            ' This is an exact, case-sensitive match, and it looks only at top-level headings,
            ' which is where the book lands as an H1.
            Dim lstrXMLNodePathInNewXML As String = "Book_Master/Book_Headings/Heading[HName='" & sThisBookName & "']"
            lobjNode = robjPrevSiblingBookDoc.SelectSingleNode(lstrXMLNodePathInNewXML)

            If lobjNode Is Nothing = False Then
                Err.Raise(vbObjectError + gERRNUM_H1DUPLICATE_NODES, "KB_Utilities - CFavOCXDemoteNode::CheckBookUniqueness()", _
                    GetResString(gERRNUM_H1DUPLICATE_NODES))
            End If

            CheckBookUniqueness = True

        Catch excp As Exception
            CheckBookUniqueness = False
            Err.Raise(Err.Number, "KB_Utilities - CFavOCXDemoteNode::CheckBookUniqueness()", Err.Description)
        End Try
    End Function

    ' Purpose - Checks whether the book has no two H2 nodes with same heading names or 
    '           two H3 nodes with same name
    Private Function CheckBooksH2AndH3Uniqueness(ByRef robjThisBookDocument As XmlDocument) As Boolean
        Try
            CheckBooksH2AndH3Uniqueness = False
            Dim lobjXMLParentChildHeadings As XmlNodeList
            Dim lobjXMLGrandChildHeadings As XmlNodeList
            Dim lobjChildHeading As XmlNode
            Dim lobjGrandChildHeading As XmlNode
            Dim lintTopNode As Short
            Dim lintCurNode As Short
            Dim lintNodeCounter As Short

            ' First loop checks whether an H2 heading node is having child 
            ' heading node with the same heading name.
            ' Second loop checks whether there are any duplicates of H3 nodes belonging to same parent
            lobjXMLParentChildHeadings = robjThisBookDocument.SelectNodes("Book_Master/Book_Headings/Heading/Heading/HName")
            lobjXMLGrandChildHeadings = robjThisBookDocument.SelectNodes("Book_Master/Book_Headings/Heading/Heading/Heading/HName")
            For Each lobjChildHeading In lobjXMLParentChildHeadings
                For Each lobjGrandChildHeading In lobjXMLGrandChildHeadings
                    ' UCase makes this comparison case-insensitive, while the pairwise check below
                    ' uses exact case.
                    If UCase(lobjChildHeading.InnerText) = UCase(lobjGrandChildHeading.InnerText) Then
                        Err.Raise(vbObjectError + gERRNUM_H3DUPLICATE_NODES, "KB_Utilities - CFavOCXDemoteNode::CheckBooksH2AndH3Uniqueness()", _
                            GetResString(gERRNUM_H3DUPLICATE_NODES))
                    End If
                Next
            Next
            lintTopNode = lobjXMLGrandChildHeadings.Count
            For lintCurNode = 0 To lintTopNode - 1
                For lintNodeCounter = lintCurNode + 1 To lintTopNode - 1
                    If lobjXMLGrandChildHeadings.Item(lintCurNode).InnerText = lobjXMLGrandChildHeadings.Item(lintNodeCounter).InnerText Then
                        Err.Raise(vbObjectError + gERRNUM_H3DUPLICATE_NODES, "KB_Utilities - CFavOCXDemoteNode::CheckBooksH2AndH3Uniqueness()", _
                            GetResString(gERRNUM_H3DUPLICATE_NODES))
                    End If
                Next
            Next
            CheckBooksH2AndH3Uniqueness = True
        Catch excp As Exception
            CheckBooksH2AndH3Uniqueness = False
            Err.Raise(Err.Number, "KB_Utilities - CFavOCXDemoteNode::CheckBooksH2AndH3Uniqueness()", Err.Description)
        End Try

    End Function

End Class
