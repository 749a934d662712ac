' Keeps a per-user favorites store under the user's KB_Favorites folder. A master KB_TOC.xml lists
' Book entries, and per-book XML files hold nested Heading elements that end in HName and HFile.
' The public methods add, delete and rename entries, and resolve an "@kb@"-separated full link
' into a physical file path; the private helpers do the file deletion, the H1 insertion and the
' acro lookup. Each call works the same way: it finds the files through CFavorites.Location and
' DataReposityConstants.GetLocation, loads the XML with MSXML2 or System.Xml, edits the nodes and
' saves back to the same path. Failures are stored in the shared gstrMsg, glngErrorNumber and
' gstrErrorMessage globals and shown in a message box; AddFileAsH1ToBook, CreateKBTOCFile and
' checkAndReplaceAcroWithBookSet re-raise instead.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Xml
Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' The class has no fields. Every method reopens its XML files from disk, so a change saved by one
''' call is seen by the next, and no document stays cached between calls.
''' </summary>
Public Class CFavOCXRepository
    '*********************************************************************************
    ' Procedure Name : New
    ' Parameters     : None
    ' Purpose        : Initiates Function Call
    '*********************************************************************************
    '
    ' Revision
    '*********************************************************************************
    Public Sub New()
        MyBase.New()
        ' An exception raised by Main is shown to the user and then swallowed, so construction
        ' always completes even when that setup fails.
        Try
            Main()
        Catch ex As System.Exception
            ' Inside a Catch block the VB Err object reflects the caught exception, so Err.Number
            ' and Err.Description describe it here.
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CFavOCXRepository::New()")
        End Try
    End Sub
    '***************************************************************
    'Function Name :

    'Purpose : Add a new user to the system by creating a new KB_TOC File and KB_Favorites folder
    'Parameters : None

    'Returns : True if new user is created , else false

    'Assumption : None
    'Effects : All the data which has to be operated on by this function
    'is nothing but the files in the KB_Favorites folder.
    '***************************************************************
    Public Function AddNewUser() As Boolean

        Try
            ' The result starts as False, so an exception before the last step leaves the caller
            ' with False after the message box.
            AddNewUser = False
            Dim oCSysInfo As New CSystemInfo
            Dim oFolder As Scripting.FileSystemObject
            Dim oCWebInfo As cWebInfo
            Dim strMyDocsLocation As String = oCSysInfo.MyDocsLocation()
            ' The folder name is appended straight to the documents location; for example, C:\Docs
            ' gives C:\Docs\KB_Favorites.
            Dim strKBFavoritePath As String = strMyDocsLocation & "\KB_Favorites"

            oFolder = New Scripting.FileSystemObject
            oCWebInfo = New cWebInfo

            ' The folder is created only when it is missing, so calling this again for an existing
            ' user leaves that user's stored favorites untouched.
            If oCWebInfo.CheckFolderExists(strKBFavoritePath) = False Then
                oFolder.CreateFolder(strKBFavoritePath)
            End If

            Dim oCF As New CFavorites
            oCF.Location = strKBFavoritePath & "\"
            Dim strKBTOCFile As String = strKBFavoritePath & "\KB_TOC.xml"
            ' An existing KB_TOC.xml is never rewritten here. CreateKBTOCFile needs the trailing
            ' backslash added above and records the user name as the KB_Platform value.
            If oCWebInfo.CheckFileExists(strKBTOCFile) = False Then
                CreateKBTOCFile(strKBFavoritePath & "\", oCSysInfo.UserName)
            End If
            AddNewUser = True

        Catch ex As System.Exception
            AddNewUser = False
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            ' The message joins a resource string with the error number and then the description,
            ' for example "<text> 5: <description>".
            gstrMsg = GetResString(gMSG_ADD_NEWUSER) & " " & glngErrorNumber

            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CFavOCXRepository::AddNewUser()")
        End Try
    End Function
    '***************************************************************
    'Function Name : DeleteNode

    'common to website favorites
    'Purpose : To delete a file /folder/KB/Book from the favorites
    '***************************************************************
    'Parameters : sLocation-- Folder Location
    'Effects : It removes an entry from XML file and deletes the
    '          file / folder from folder location

    'Returns : True on Success
    'False if it fails
    'Assumption :
    'Steps :
    '***************************************************************
    Public Function DeleteNode(ByVal sLocation As String) As Boolean
        Dim arrLocation() As String
        Try
            DeleteNode = False
            Dim sFavTOCLocation As String
            Dim sProductAcro As String
            Dim sBookAcro As String
            ' sBookAcro and sProductAcro are read after this call, so the branch chosen below
            ' depends on what GetLocation leaves in them. The returned value is the path of the
            ' book's own TOC file, or empty when the link has none.
            sFavTOCLocation = DataReposityConstants.GetLocation(sLocation, sBookAcro, sProductAcro)
            Dim oF1 As New CFavorites
            Dim sFavLocation As String
            sFavLocation = oF1.Location
            Dim sKB_TOC_Path As String
            ' The master TOC path is built by appending the file name to CFavorites.Location, so
            ' that location has to end in a backslash.
            sKB_TOC_Path = sFavLocation & "KB_TOC.xml"
            Dim objKBMasterDOM As New MSXML2.DOMDocument40
            Try
                objKBMasterDOM.load(sKB_TOC_Path)
            Catch ex As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXRepository::DeleteNode()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sKB_TOC_Path)
            End Try
            'After namespace revamp (definition of delete)
            'Delete ACTUAL FILE
            'Delete row from TOC
            'Delete columns from SearchContents
            'Delete nodes from INDEXES
            'If this file is the only remaining entry for this book, remove whole book entry from TOC too.
            'Create Instance Of FileSystemObject Class
            Dim fsoFavFolder As New Scripting.FileSystemObject
            Dim oCWebInfo4 As New cWebInfo
            Dim oXMLDOMDel As New MSXML2.DOMDocument40
            Dim nodeslist As MSXML2.IXMLDOMNodeList
            'Bug 2387
            'object representation of Book Element
            Dim oElementbook As MSXML2.IXMLDOMElement
            Dim nodeBook As MSXML2.IXMLDOMElement
            Dim nodeHeading As MSXML2.IXMLDOMElement
            'Bug 2387
            'Collection of nodeBook nodes
            Dim nodeCollectionBook As MSXML2.IXMLDOMNodeList

            ' When there is both a book file and an XPath for the entry, one heading or file is
            ' removed from inside that book. Otherwise the link names a whole book, which is
            ' removed from the master TOC along with its stored copies.
            If Len(sFavTOCLocation) <> 0 And Len(sBookAcro) <> 0 Then
                Try
                    If Len(sFavTOCLocation) <> 0 Then
                        ' A book file that doesn't load must not look like one with no headings
                        ' left, which would delete it whole.
                        oXMLDOMDel.async = False
                        ' async is turned off first so that load returns only after parsing and
                        ' its Boolean result means something. A False result is thrown and then
                        ' turned into the file-not-found error in the Catch.
                        If Not oXMLDOMDel.load(sFavTOCLocation) Then Throw New System.IO.IOException(sFavTOCLocation)
                    End If
                Catch ex As Exception
                    Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXRepository::DeleteNode()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sFavTOCLocation)
                End Try
                ' Execute the Xpath and find the nodes
                nodeCollectionBook = oXMLDOMDel.selectNodes(sBookAcro)
                If nodeCollectionBook.length > 0 Then
                    Dim intCount As Short
                    For intCount = 0 To nodeCollectionBook.length - 1
                        nodeBook = nodeCollectionBook.item(intCount)
                        If String.Compare(nodeBook.firstChild.text, sProductAcro) = 0 Then
                            ' The union collects HFile elements directly under the node and one
                            ' and two Heading levels below it, so the stored copies at those three
                            ' depths are deleted before the node is removed.
                            nodeslist = nodeBook.selectNodes("HFile" & " | " & "Heading/HFile" & " | " & "Heading/Heading/HFile")
                            Call DeleteActualFiles(nodeslist)
                            oElementbook = nodeBook.parentNode
                            oElementbook.removeChild(nodeBook)
                            ' The book file is saved straight after the removal, before the check
                            ' below decides whether the file itself must go.
                            oXMLDOMDel.save(sFavTOCLocation)
                            Exit For
                        End If
                    Next
                End If
                ' If no top-level Heading remains in the book file, the book is treated as
                ' emptied. The file is then deleted and its master entry may be rewritten from the
                ' file's Book element.
                sBookAcro = "Book_Master/Book_Headings/Heading"
                nodeHeading = oXMLDOMDel.selectSingleNode(sBookAcro)
                If nodeHeading Is Nothing Then
                    sBookAcro = "Book_Master/Book"
                    'DNM : DeleteNode
                    nodeHeading = oXMLDOMDel.selectSingleNode(sBookAcro)
                    If Not (nodeHeading Is Nothing) Then
                        ' The master entry is found through the first "@kb@" segment of the link.
                        ' For example, "KBX@kb@Intro" looks up the Book whose Book_Acro is KBX.
                        arrLocation = Split(sLocation, "@kb@")
                        sBookAcro = "KB_Master/KB_Books/Book" & "[Book_Acro='" & arrLocation(0) & "']"
                        oElementbook = objKBMasterDOM.selectSingleNode(sBookAcro)
                        ' If no master entry has that acro, oElementbook is Nothing, reading its
                        ' parent raises, and the outer handler returns False. By then the book
                        ' file has already been saved.
                        nodeBook = oElementbook.parentNode
                        ' The master Book element is swapped for the Book element taken from the
                        ' book file. The master TOC is saved before the book file is deleted.
                        nodeBook.replaceChild(nodeHeading, oElementbook)
                        objKBMasterDOM.save(sKB_TOC_Path)
                    End If
                    ' The existence check keeps DeleteFile from raising when the book file has
                    ' already gone. This deletion runs whether or not a Book element was found.
                    If oCWebInfo4.CheckFileExists(sFavTOCLocation) Then
                        fsoFavFolder.DeleteFile(sFavTOCLocation, True)
                    End If
                End If
            Else
                'Bug 2387 - if delete external KB/book file
                If Len(sFavTOCLocation) <> 0 Then
                    Try
                        oXMLDOMDel.load(sFavTOCLocation)
                    Catch ex As Exception
                        Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXRepository::DeleteNode()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sFavTOCLocation)
                    End Try
                    'DNN : DeleteNode
                    sBookAcro = "Book_Master/Book/Book_File" & " | " & "Book_Master/Book_Headings/Heading/HFile" & " | " & "Book_Master/Book_Headings/Heading/Heading/HFile" & " | " & "Book_Master/Book_Headings/Heading/Heading/Heading/HFile"
                    ' Execute the Xpath and find the nodes
                    nodeslist = oXMLDOMDel.selectNodes(sBookAcro)
                    Call DeleteActualFiles(nodeslist)
                    'Delete TOC
                    fsoFavFolder.DeleteFile(sFavTOCLocation, True)
                End If
                'delete nodes
                sBookAcro = "KB_Master/KB_Books/Book" & "[Book_Acro='" & sLocation & "']"
                oElementbook = objKBMasterDOM.selectSingleNode(sBookAcro)
                If Not (oElementbook Is Nothing) Then
                    nodeBook = oElementbook.parentNode
                    If Not nodeBook Is Nothing Then
                        'call the deleteactualfiles to deletes all the files before node gets deleted
                        sBookAcro = "KB_Master/KB_Books/Book[Book_Acro='" & sLocation & "']" & "/Book_File"
                        nodeslist = objKBMasterDOM.selectNodes(sBookAcro)
                        Call DeleteActualFiles(nodeslist)
                        nodeBook.removeChild(oElementbook)
                    End If
                    ' The master TOC is saved only when a matching entry was found; otherwise the
                    ' file is left untouched.
                    objKBMasterDOM.save(sKB_TOC_Path)
                End If
            End If
            ' True is returned whenever no exception was raised, even if no node matched and
            ' nothing was deleted.
            DeleteNode = True
        Catch ex As System.Exception
            DeleteNode = False
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = GetResString(gMSG_DELETE_NODE) & " " & glngErrorNumber

            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CFavOCXRepository::DeleteNode()")
        End Try

    End Function
    '***************************************************************
    'Procedure Name : DeleteActualFiles

    'Purpose : To delete the actual file stored in Location

    'Parameters : objDOMNodeList = Nodelist with source(HTML) file Location

    'Effects : Removes file and folder from KB_Favorites folder

    'Assumption :
    'Steps :
    '***************************************************************
    Private Sub DeleteActualFiles(ByVal objDOMNodeList As MSXML2.IXMLDOMNodeList)
        ' All errors are swallowed here, so a failed search-word update or folder deletion never
        ' stops DeleteNode from continuing and returning True.
        Try
            ' if noting is passed over hand
            If objDOMNodeList Is Nothing Then Exit Sub
            Dim sLocation As String
            Dim oFS As New Scripting.FileSystemObject
            Dim oWI As New cWebInfo
            Dim intCount As Short
            Dim sFolderLocation As String
            Dim oSysInfo As New CSystemInfo
            sFolderLocation = oSysInfo.MyDocsLocation
            sFolderLocation = AppendBackSlash(sFolderLocation)
            ' The base folder is rebuilt from the documents location with a backslash guaranteed,
            ' rather than taken from CFavorites.Location. For example, C:\Docs gives
            ' C:\Docs\KB_Favorites\.
            sFolderLocation = sFolderLocation & "KB_Favorites\"
            If objDOMNodeList.length > 0 Then
                For intCount = 0 To objDOMNodeList.length - 1
                    sLocation = objDOMNodeList.item(intCount).text
                    Dim ofSWDel As New cFavSearchWords
                    ' Search words are deleted and titles updated for every listed path, before
                    ' and regardless of whether a folder is deleted below.
                    ofSWDel.DeleteSearchWords(sLocation)
                    ofSWDel.UpdateTitles(Nothing, Nothing, sLocation, Nothing)
                    ' Only relative paths (no drive colon) containing a brace and a folder count as
                    ' stored copies. For those, the first folder of the path under KB_Favorites is
                    ' removed with all its contents, e.g. "{A1}\page.htm" removes
                    ' "KB_Favorites\{A1}". Absolute paths only lose their search words and titles.
                    If InStr(sLocation, ":") <= 0 And InStr(sLocation, "{") > 0 And InStr(sLocation, "\") > 0 Then
                        Dim sFolder As String
                        ' InStr is 1-based, so Left with position minus one keeps the text before
                        ' the first backslash. Deeper paths still reduce to one folder; for
                        ' example, {A1}\sub\p.htm gives {A1}.
                        sFolder = Left(sLocation, InStr(sLocation, "\") - 1)
                        sFolder = sFolderLocation & sFolder
                        ' The check stops FileSystemObject.DeleteFolder from raising when the
                        ' folder is already gone, for example when two listed paths share one
                        ' folder.
                        If oWI.CheckFolderExists(sFolder) Then
                            oFS.DeleteFolder(sFolder, True)
                        End If
                    End If
                Next
            End If
        Catch ex As System.Exception
        End Try
    End Sub
    '***************************************************************
    'Function Name : CreateKBTOCFile

    'Purpose : Create KB_TOC.xml file in product folder
    'Parameters : product path

    'Assumption : None
    'Effects : KB_TOC.XML file in KB_Favorites folder of KnowledgeBases
    'directory will be created


    'Steps : *Compose and write the string configuration based on the template specified for KB_TOC.XML
    '***************************************************************
    '
    Public Sub CreateKBTOCFile(ByVal vstrProductPath As String, ByVal sKBPlatform As String)
        Try
            'sKBPlatform=Siebel 7.0
            Dim strKBTocFilePath As String
            ' A value of 1 equals Formatting.Indented in System.Xml, so the new file is written
            ' with indented elements.
            Const FORMAT_EQ As Short = 1
            strKBTocFilePath = vstrProductPath & "KB_TOC.xml"
            Dim oFileWriter As XmlTextWriter
            ' Passing Nothing as the encoding makes XmlTextWriter write UTF-8. Any existing file
            ' at this path is overwritten, which is why AddNewUser checks for it first.
            oFileWriter = New XmlTextWriter(strKBTocFilePath, Nothing)
            oFileWriter.Formatting = FORMAT_EQ
            oFileWriter.WriteStartDocument()
            oFileWriter.WriteStartElement("KB_Master")
            oFileWriter.WriteStartElement("KB")
            'Product label values and date copied
            DataReposityConstants.GenerateXMLTag(oFileWriter, "KB_Platform", sKBPlatform, Nothing, Nothing)
            DataReposityConstants.GenerateXMLTag(oFileWriter, "KB_Variation", Nothing, Nothing, Nothing)
            DataReposityConstants.GenerateXMLTag(oFileWriter, "KB_ID", Nothing, Nothing, Nothing)
            ' DateString gives the current system date as month-day-year text, for example
            ' 03-07-2024.
            DataReposityConstants.GenerateXMLTag(oFileWriter, "KB_Date_Process", DateString, Nothing, Nothing)
            DataReposityConstants.GenerateXMLTag(oFileWriter, "KB_Date_Migration", Nothing, Nothing, Nothing)
            DataReposityConstants.GenerateXMLTag(oFileWriter, "KB_Categories", Nothing, Nothing, Nothing)
            oFileWriter.WriteEndElement()
            ' KB_Books is written empty. The add methods later look it up with KB_Master/KB_Books
            ' and append Book entries to it.
            oFileWriter.WriteStartElement("KB_Books")
            oFileWriter.WriteEndElement()
            'Operation is complete, then close the document
            oFileWriter.WriteEndElement()
            oFileWriter.Flush()
            ' Close releases the file handle, so the new file can be loaded straight away by the
            ' callers that read it next.
            oFileWriter.Close()
        Catch ex As System.Exception
            ' The error is re-raised so the calling method's handler reports it and returns False.
            Err.Raise(Err.Number, "KB_Utilities - " & "CFavOCXDemoteNode::CreateKBTOCFile()", Err.Description)
        End Try
    End Sub
    '***************************************************************
    'Function Name :

    'Purpose : Add a file to the fav
    'Parameters : sFullLink - Location where the file has to be added in THE KB_TOC.XML
    '             sCompleteFilepath - extended File storage path for the given html source file
    '             sDocumentName - Document Name of the SourceHTML File
    'Returns : True id successful

    'Assumptions : All the parameters are valid
    'Effects : KB_TOC.XML file will be modified
    '***************************************************************
    Public Function AddBookFileToFav(ByVal sFullLink As String, ByVal sCompleteFilePath As String, _
                                     ByVal sDocumentName As String, _
                                     ByVal lngSelection As Integer) As Boolean
        Try
            Dim sArr() As String
            sArr = Split(sFullLink, "@kb@")
            Dim intLoop As Short
            intLoop = UBound(sArr)
            ' A single-segment, non-blank link with selection 1 adds a new H1 heading to that
            ' book's file. For example, "B3" with selection 1 goes to AddFileAsH1ToBook, while
            ' "B3@kb@Intro" with selection 1 goes to AddFileToFavUnderBook.
            If intLoop = 0 And Len(Trim(sArr(0))) <> 0 And lngSelection = 1 Then
                AddBookFileToFav = AddFileAsH1ToBook(sFullLink, sCompleteFilePath, sDocumentName)
            Else
                AddBookFileToFav = AddFileToFavUnderBook(sFullLink, sCompleteFilePath, sDocumentName, lngSelection)
            End If
        Catch ex As System.Exception
            ' AddFileAsH1ToBook re-raises its errors, so those failures are reported here with
            ' this method's message.
            AddBookFileToFav = False
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = GetResString(gMSG_ADDING_NEW_BOOK) & " " & glngErrorNumber

            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CFavOCXRepository::AddBookFileToFav()")
        End Try
    End Function
    '***************************************************************
    'Function Name :

    'Purpose :
    'Parameters : gvstrNewFavItem link where the Files Chosed are to be Added specified in the form of KBName@kb@BookAcro@kb@ : FileLinkValue

    'Returns :

    'Assumption :
    'Effects :

    'Steps :
    '***************************************************************
    '
    Private Function AddFileAsH1ToBook(ByVal sFullLink As String, ByVal sCompleteFilePath As String, ByVal sDocumentName As String) As Boolean
        Try
            ' This holds five slots: 0 is the book name, 1 is the acro, 2 is the first attribute
            ' of Book_File, and 3 is the Book_File text; slot 4 stays empty here.
            Dim arrbook(4) As String
            Dim nodeHeadingElement As MSXML2.IXMLDOMNode
            Dim objKBMasterDOM As MSXML2.DOMDocument40
            Dim nodeKBBook As MSXML2.IXMLDOMNode
            Dim objFavoriteObject As CFavorites
            Dim nodeHeading1 As MSXML2.IXMLDOMElement
            Dim sDocumentName2 As String
            Dim nodeBookfile As MSXML2.IXMLDOMNode
            Dim sBookAcro As String
            Dim oFavDOM As MSXML2.DOMDocument40
            Dim xmlNodename As MSXML2.IXMLDOMNode
            Dim nodeHeading As MSXML2.IXMLDOMNode
            Dim sFavoLocation As String
            Dim sFavoTOC As String
            Dim sBookFileName As String
            Dim sHtmlFilepath As String
            Dim sCompleteBookName As String
            Dim sExtension As String
            objFavoriteObject = New CFavorites
            sFavoLocation = objFavoriteObject.Location
            sFavoTOC = sFavoLocation & "KB_TOC.xml"
            'After namespace revamp (definition of add)
            '    - Get new BookAcro
            '    - Copy File
            '    - Append row to TOC
            'Create Instance Of DOMDocument class
            objKBMasterDOM = New MSXML2.DOMDocument40
            Try
                objKBMasterDOM.load(sFavoTOC)
            Catch ex As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXRepository::AddFileAsH1ToBook()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sFavoTOC)
            End Try
            ' The whole link is the Book_Acro here. If no Book matches, nodeKBBook is Nothing,
            ' reading its childNodes raises, and the error reaches the caller.
            sBookAcro = "KB_Master/KB_Books/Book[Book_Acro = '" & sFullLink & "']"
            'DNM : AFATB
            nodeKBBook = objKBMasterDOM.selectSingleNode(sBookAcro)
            Dim nodeKBBookFile As MSXML2.IXMLDOMNode
            Dim nodeKBBookAcroAttrib As MSXML2.IXMLDOMNode
            For Each nodeKBBookFile In nodeKBBook.childNodes
                If nodeKBBookFile.nodeName = "Book_Name" Then
                    sCompleteBookName = nodeKBBookFile.text
                    arrbook(0) = sCompleteBookName
                ElseIf nodeKBBookFile.nodeName = "Book_File" Then
                    ' attributes.item(0) is whichever attribute comes first, whatever its name. It
                    ' is Nothing when Book_File has no attributes, and then slot 2 stays empty.
                    nodeKBBookAcroAttrib = nodeKBBookFile.attributes.item(0)
                    If Not nodeKBBookAcroAttrib Is Nothing Then
                        sHtmlFilepath = nodeKBBookAcroAttrib.text
                        arrbook(2) = sHtmlFilepath
                    End If
                    sBookFileName = nodeKBBookFile.text
                    arrbook(3) = sBookFileName
                End If
            Next
            arrbook(1) = sFullLink
            ' A Book_File that carries an attribute has no book file yet. CreateBookAcroFile is
            ' called, and its return value becomes the file name used below; otherwise the
            ' existing Book_File text is kept as the book file name.
            If Len(arrbook(2)) <> 0 Then
                sBookFileName = DataReposityConstants.CreateBookAcroFile(sFavoLocation, arrbook)
            End If
            'Modify TOC
            sBookAcro = "KB_Master/KB_Books/Book" & "[Book_Acro='" & arrbook(1) & "']" & "/Book_File"
            ' The master entry's Book_File is pointed at the book file. Removing the type
            ' attribute means that, when no other attribute is left, the next H1 added to this
            ' book reuses this file instead of creating another.
            xmlNodename = objKBMasterDOM.selectSingleNode(sBookAcro)
            If Not xmlNodename Is Nothing Then
                'DNM : AFATB
                xmlNodename.text = sBookFileName
                xmlNodename.attributes.removeNamedItem("type")
            End If
            ' The master TOC is saved even when no Book_File node was found to update.
            objKBMasterDOM.save(sFavoTOC)
            Dim sFavLinkLocation As String
            sFavLinkLocation = sFavoLocation & sBookFileName

            oFavDOM = New MSXML2.DOMDocument40
            Try
                oFavDOM.load(sFavLinkLocation)
            Catch ex As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXRepository::AddFileAsH1ToBook()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sFavLinkLocation)
            End Try

            '4. build the Heading element.
            sExtension = Right(sCompleteFilePath, Len(sCompleteFilePath) - InStrRev(sCompleteFilePath, ".", -1, CompareMethod.Binary))
            'Append H1 to the BookHeading Node
            'DNM : AFATB
            nodeHeading = oFavDOM.selectSingleNode("Book_Master/Book_Headings")
            ' The new element is Heading with level H1 and type set to the extension. It holds
            ' HName with the document name and HFile with the full path, which is the shape
            ' DeleteNode and GetCompleteFilePath query.
            nodeHeading1 = oFavDOM.createElement("Heading")
            nodeHeading1.setAttribute("level", "H1")
            nodeHeading1.setAttribute("type", sExtension)
            nodeHeadingElement = oFavDOM.createNode(MSXML2.tagDOMNodeType.NODE_ELEMENT, "HName", "")
            sDocumentName2 = sDocumentName
            nodeHeadingElement.text = sDocumentName2
            nodeHeading1.appendChild(nodeHeadingElement)
            nodeBookfile = oFavDOM.createNode(MSXML2.tagDOMNodeType.NODE_ELEMENT, "HFile", "")
            nodeBookfile.text = sCompleteFilePath
            nodeHeading1.appendChild(nodeBookfile)
            nodeHeading.appendChild(nodeHeading1)
            oFavDOM.save(sFavLinkLocation)
            AddFileAsH1ToBook = True
        Catch ex As System.Exception
            AddFileAsH1ToBook = False
            Err.Raise(Err.Number, "KB Utilities - CFavOCXRepository::AddFileAsH1ToBook()", Err.Description)
        End Try
    End Function
    '***************************************************************
    'Function Name :

    'Purpose :
    'Parameters : gvstrNewFavItem link where the Files Chosed are to be Added specified in the form of KBName@kb@BookAcro@kb@ : FileLinkValue

    'Returns :

    'Assumption :
    'Effects :

    'Steps :
    '***************************************************************
    '
    Private Function AddFileToFavUnderBook(ByVal sFullLink As String, _
                                           ByVal sCompleteFilePath As String, _
                                           ByVal sDocumentName As String, _
                                           ByVal lngSelection As Integer) As Boolean
        Try
            Dim sFavTOCLocation As String
            Dim sProductAcro As String
            Dim sBookAcro As String
            Dim bToBePartOfBaseToc As Boolean
            Dim arrLocation() As String
            Dim arrProductDetails(5) As String
            bToBePartOfBaseToc = False
            AddFileToFavUnderBook = False

            Dim sFavTOCFilePath As String

            ' GetLocation returns the book file that should receive the entry. An empty result
            ' means there is none, and the item becomes a new Book in the master TOC.
            sFavTOCFilePath = DataReposityConstants.GetLocation(sFullLink, sBookAcro, sProductAcro)
            Dim sElementType As String
            arrLocation = Split(sFullLink, "@kb@")
            Dim intLoop As Short
            intLoop = UBound(arrLocation)
            If Len(sFavTOCFilePath) = 0 Then
                bToBePartOfBaseToc = True
            End If
            ' The segment count and the selection together choose the parent heading and the new
            ' level. For example, with selection 1, "B3@kb@Intro" adds an H2 under the Intro
            ' heading; with selection 2, the extra leading segment shifts this, so
            ' "KBX@kb@B3@kb@Intro" gives the same H2.
            Select Case lngSelection
                'intLoop levelof the KB
                ' Case 1 : appending of a file or folder to a folder
                ' Case 2 : appending of a file or folder to a KB by click on a KB
                ' Case 3 : appending of a file or folder to a KB by clicking a book OR searching a file or folder under KB
                Case 1
                    If (intLoop = 0) Then
                        sBookAcro = "Book_Master/Book_Headings"
                        sElementType = "H1"
                    ElseIf (intLoop = 1) Then
                        sBookAcro = "Book_Master/Book_Headings/Heading" & "[HName='" & arrLocation(1) & "']"
                        sElementType = "H2"
                    ElseIf (intLoop >= 2) Then
                        sBookAcro = "Book_Master/Book_Headings/Heading[HName='" & arrLocation(1) & "']" & "/Heading[HName='" & arrLocation(2) & "']"
                        sElementType = "H3"
                    End If
                Case 2
                    If (intLoop = 0) Then
                        bToBePartOfBaseToc = True
                    ElseIf (intLoop = 1) Then
                        sBookAcro = "Book_Master/Book_Headings"
                        sElementType = "H1"
                    ElseIf (intLoop = 2) Then
                        sBookAcro = "Book_Master/Book_Headings/Heading" & "[HName='" & arrLocation(1) & "']"
                        sElementType = "H2"
                    ElseIf (intLoop = 3) Then
                        sBookAcro = "Book_Master/Book_Headings/Heading[HName='" & arrLocation(1) & "']" & _
                                    "/Heading[HName='" & arrLocation(2) & "']"
                        sElementType = "H3"
                    End If
                ' Selection 3 always adds a new master Book entry. Any other selection value
                ' matches no case, so only GetLocation's result decides between the two branches.
                Case 3
                    bToBePartOfBaseToc = True
            End Select
            If bToBePartOfBaseToc = False Then

                Dim XMLDoc As New System.Xml.XmlDocument
                Try
                    XMLDoc.Load(sFavTOCFilePath)
                Catch ex As Exception
                    Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXRepository::GetNewAcro()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sFavTOCFilePath)
                End Try
                Dim strNodeName As System.Xml.XmlNode
                strNodeName = XMLDoc.SelectSingleNode(sBookAcro)
                Dim Node_createElement As System.Xml.XmlElement
                ' The new element is built from the element type, the document name and the file
                ' path before the parent is found, but it is attached only if the parent heading
                ' exists.
                Node_createElement = DataReposityConstants.GenerateElement(XMLDoc, sElementType, sDocumentName, sCompleteFilePath, Nothing)

                ' If the target heading is not found, nothing is appended or saved, and False is
                ' returned.
                If Not (strNodeName Is Nothing) Then
                    strNodeName.AppendChild(Node_createElement)
                Else
                    Return False
                End If
                ' The change is written back to the same book file it was read from.
                XMLDoc.Save(sFavTOCFilePath)
            Else
                Dim oF1 As New CFavorites
                Dim sFavLocation As String
                sFavLocation = oF1.Location
                Dim sKB_TOC_Path As String
                sKB_TOC_Path = sFavLocation & "KB_TOC.xml"
                Dim sNewAcro As String
                ' A fresh acro is computed from the master TOC before that file is loaded here,
                ' and the new Book entry is given that acro.
                sNewAcro = DataReposityConstants.GetNewAcro(sKB_TOC_Path)
                Dim objKBMasterDOM As New System.Xml.XmlDocument
                Dim nodeKB_Master As System.Xml.XmlNode
                Dim nodeBook As System.Xml.XmlNode
                Try
                    objKBMasterDOM.Load(sKB_TOC_Path)
                Catch ex As Exception
                    Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXRepository::GetNewAcro()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sKB_TOC_Path)
                End Try
                sBookAcro = "KB_Master/KB_Books"
                nodeKB_Master = objKBMasterDOM.SelectSingleNode(sBookAcro)
                ' Without a KB_Books element nothing is appended or saved, yet the method still
                ' returns True.
                If Not (nodeKB_Master Is Nothing) Then
                    ' Slot 0 holds the name, slot 2 the new acro and slot 4 the file path. Slots 1
                    ' and 3 are left empty, and slot 5 is not set.
                    arrProductDetails(0) = sDocumentName
                    arrProductDetails(1) = Nothing
                    arrProductDetails(2) = sNewAcro
                    arrProductDetails(3) = Nothing
                    arrProductDetails(4) = sCompleteFilePath
                    nodeBook = DataReposityConstants.GenerateBookNode(objKBMasterDOM, arrProductDetails, True)
                    nodeKB_Master.AppendChild(nodeBook)
                    objKBMasterDOM.Save(sKB_TOC_Path)
                End If
            End If
            AddFileToFavUnderBook = True
        Catch ex As System.Exception
            AddFileToFavUnderBook = False
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = GetResString(gMSG_ADDING_NEW_BOOK) & " " & glngErrorNumber

            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CFavOCXRepository::AddFileToFavUnderBook()")
        End Try
    End Function
    '***************************************************************
    'Function Name :

    'Purpose :
    'Parameters : sNamespaceLocation
    'Returns :

    'Assumption :
    'Effects :

    'Steps :
    '***************************************************************
    '
    'Modified :
    '   02/16/2006  -   changed function argument from sKBName,sBookName to sFullLink
    Public Function AddNodeToFav(ByVal sFullLink As String) As Boolean
        Dim aFullLink() As String
        Dim arrProductDetails(10) As String
        Try
            AddNodeToFav = False
            Dim lngIdx As Short
            ' An empty link is rejected with a message, and the method returns False.
            If Len(sFullLink) = 0 Then
                MsgBox(GetResString(gMSG_FULL_LINK_NOTNULL), MsgBoxStyle.Exclamation, "KB_Utilities - CFavOCXRepository::AddNodeToFav()")
                Exit Function
            End If
            ' Special characters are replaced before the split, so every segment compared below is
            ' in replaced form.
            sFullLink = DataReposityConstants.GNReplaceSpecialCharacters(sFullLink)
            aFullLink = Split(sFullLink, "@kb@")
            lngIdx = UBound(aFullLink)
            ' At least two segments are required. For example, "KBX" alone is rejected, while
            ' "KBX@kb@B3" is accepted.
            If lngIdx < 1 Then
                MsgBox(GetResString(gERRNUM_NOT_PROPER_FULL_LINK), MsgBoxStyle.Exclamation, "KB_Utilities - CFavOCXRepository::AddNodeToFav()")
                Exit Function
            End If
            Dim sKBName As String
            sKBName = aFullLink(0)
            'Local variables
            Dim strXMLDOM As System.Xml.XmlDocument
            Dim nodeBook As System.Xml.XmlNode
            Dim objFavorites As New CFavorites
            Dim strLocation As String
            Dim sKB_TOC_Path As String
            Dim sBookAcro As String
            'Call the related InstanceLocation Property
            strLocation = objFavorites.Location
            'Achtung!
            'Ensure that the link file name has not changed
            sKB_TOC_Path = strLocation & "KB_TOC.xml"
            'After Namespace Revamp
            'Get Product Acro
            'Add BookAcro
            'Add File
            arrProductDetails(0) = Nothing
            arrProductDetails(1) = sKBName
            arrProductDetails(2) = DataReposityConstants.GetNewAcro(sKB_TOC_Path)
            arrProductDetails(3) = Nothing
            Dim o_CKBCR As New CKBContentRepositories
            ' The file value stored in the new entry is the whole link after replaceWithAcro, not
            ' a path on disk.
            arrProductDetails(4) = o_CKBCR.replaceWithAcro(sFullLink)

            'Get Book Name
            If lngIdx = 1 And Len(aFullLink(1)) <> 0 Then
                Dim sKBBookSubFolder1 As String
                Dim objKBMasterDOM As New System.Xml.XmlDocument
                Dim nodeBookName As System.Xml.XmlNode
                sBookAcro = "KB_Master/KB_Books/Book" & "[Book_Acro='" & aFullLink(1) & "']" & _
                            "/Book_Name"
                Dim sKBBookLocation As String
                sKBBookLocation = o_CKBCR.GetKBLocationPath(sKBName)

                ' GetKBLocationPath is joined directly to the file name, so its result must end in
                ' a backslash.
                sKBBookSubFolder1 = sKBBookLocation & "KB_TOC.xml"
                Try
                    objKBMasterDOM.Load(sKBBookSubFolder1)
                Catch ex As Exception
                    Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXRepository::AddNodeToFav()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sKBBookSubFolder1)
                End Try
                nodeBookName = objKBMasterDOM.SelectSingleNode(sBookAcro)
                If Not (nodeBookName Is Nothing) Then
                    arrProductDetails(0) = nodeBookName.InnerText
                Else
                    arrProductDetails(0) = Nothing
                End If
            Else
                arrProductDetails(0) = aFullLink(lngIdx)
            End If
            'Check if a Node with the same name already exists
            strXMLDOM = New System.Xml.XmlDocument
            Try
                strXMLDOM.Load(sKB_TOC_Path)
            Catch ex As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXRepository::AddNodeToFav()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sKB_TOC_Path)
            End Try
            ' Entry names must be unique in the master TOC. On a duplicate, a message is shown,
            ' nothing is written, and False is returned.
            sBookAcro = "KB_Master/KB_Books/Book" & "[Book_Name='" & arrProductDetails(0) & "']"
            nodeBook = strXMLDOM.SelectSingleNode(sBookAcro)
            If Not (nodeBook Is Nothing) Then
                MsgBox(GetResString(gERRNUM_DUPLICATE_NAME), MsgBoxStyle.Exclamation, "KB_Utilities - CFavOCXRepository::AddNodeToFav()")
            Else
                Dim nodeNewBook As System.Xml.XmlNode
                nodeNewBook = DataReposityConstants.GenerateBookNode(strXMLDOM, arrProductDetails, True)
                'Set the first attribute of the book file to FullLink
                For Each xmlnodeitem As System.Xml.XmlNode In nodeNewBook.ChildNodes
                    If (xmlnodeitem.Name = "Book_File" AndAlso xmlnodeitem.Attributes.Count <> 0) AndAlso Not (xmlnodeitem.Attributes.Item(0) Is Nothing) Then
                        xmlnodeitem.Attributes.Item(0).InnerText = "FullLink"
                        Exit For
                    End If
                Next
                'append the book node
                Dim strXMLNode As System.Xml.XmlNode
                strXMLNode = strXMLDOM.SelectSingleNode("KB_Master/KB_Books")
                ' If KB_Books is missing, the new node is not attached, but the file is still
                ' saved and True is returned.
                If Not (strXMLNode Is Nothing) Then
                    strXMLNode.AppendChild(nodeNewBook)
                End If
                strXMLDOM.Save(sKB_TOC_Path)
                AddNodeToFav = True
            End If
        Catch ex As System.Exception
            AddNodeToFav = False
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = GetResString(gMSG_ADDING_NEW_BOOK) & " " & glngErrorNumber

            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB_Utilities - CFavOCXRepository::AddNodeToFav()")
        End Try
    End Function
    '***************************************************************
    'Function Name :
    'Purpose : To rename a heading or a book in the favorites TOC files.

    'Parameters : sFullLink,sNewName

    'Returns : True

    'Assumption : XML DOM is loaded with the latest KB_TOC.XML information
    'Effects :

    'Steps : 1. Check that no node with the new name exists.
    '        2. Rename the node.
    '***************************************************************
    '
    Public Function RenameNode(ByVal sFullLink As String, ByVal sNewName As String) As Boolean
        Try
            RenameNode = False

            Dim sBookLocation As String
            Dim sProductAcro As String
            Dim sBookAcro As String
            Dim sNewNameAcro As String

            ' GetLocation gives the book file that holds the heading; it is also used below to
            ' keep the book's own name in step.
            sBookLocation = DataReposityConstants.GetLocation(sFullLink, sBookAcro, sProductAcro)
            Dim arrLocation() As String
            Dim intLoop As Short
            arrLocation = Split(sFullLink, "@kb@")
            intLoop = UBound(arrLocation)
            ' The segment count sets the heading depth. For example, "B3@kb@Intro@kb@Setup"
            ' renames the HName "Setup" under the top heading "Intro". The duplicate check uses
            ' the same parent, so the new name only has to be unique among siblings.
            If intLoop = 1 Then
                sBookAcro = "Book_Master/Book_Headings/Heading/HName[.='" & arrLocation(1) & "']"
                sNewNameAcro = "Book_Master/Book_Headings/Heading/HName[.='" & sNewName & "']"

            ElseIf intLoop = 2 Then
                sBookAcro = "Book_Master/Book_Headings/Heading[HName='" & arrLocation(1) & "']" & _
                            "/Heading/HName[.='" & arrLocation(2) & "']"
                sNewNameAcro = "Book_Master/Book_Headings/Heading[HName='" & arrLocation(1) & "']" & _
                          "/Heading/HName[.='" & sNewName & "']"
            ElseIf intLoop = 3 Then
                sBookAcro = "Book_Master/Book_Headings/Heading[HName='" & arrLocation(1) & "']" & _
                            "/Heading[HName='" & arrLocation(2) & "']" & _
                            "/Heading/HName[.='" & arrLocation(3) & "']"
                sNewNameAcro = "Book_Master/Book_Headings/Heading[HName='" & arrLocation(1) & "']" & _
                            "/Heading[HName='" & arrLocation(2) & "']" & _
                            "/Heading/HName[.='" & sNewName & "']"
            End If
            If intLoop >= 1 Then
                Dim XMLDoc As New System.Xml.XmlDocument
                Try
                    XMLDoc.Load(sBookLocation)
                Catch ex As Exception
                    Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXRepository::RenameNode()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sBookLocation)
                End Try
                Dim xmlnode As System.Xml.XmlNode
                Dim xmlNodeExists As System.Xml.XmlNode
                ' XPath string comparison is case-sensitive, so the old name must match the stored
                ' text exactly.
                xmlnode = XMLDoc.SelectSingleNode(sBookAcro)
                If Not (xmlnode Is Nothing) Then
                    xmlNodeExists = XMLDoc.SelectSingleNode(sNewNameAcro)
                    If (xmlNodeExists Is Nothing) Then
                        ' Only the HName text is changed. HFile and any nested headings stay as
                        ' they are.
                        xmlnode.InnerText = sNewName
                        RenameNode = True
                    Else
                        MsgBox(GetResString(gERRNUM_DUPLICATE_NAME), MsgBoxStyle.Exclamation, "KB_Utilities - CFavOCXRepository::RenameNode()")
                    End If
                End If

                ' The book file is saved whether or not a rename took place.
                XMLDoc.Save(sBookLocation)
            ElseIf intLoop = CShort(0) AndAlso arrLocation(0) <> Nothing Then
                sBookAcro = "KB_Master/KB_Books/Book" & "[Book_Acro='" & arrLocation(0) & "']" & "/Book_Name"
                Dim objGetLocationOfKB As New CFavorites
                Dim sFavLocation As String
                sFavLocation = objGetLocationOfKB.Location
                Dim sKB_TOC_Path As String
                sKB_TOC_Path = sFavLocation & "KB_TOC.xml"
                Dim oXMLDOM As New System.Xml.XmlDocument
                Dim strNodeName As System.Xml.XmlNode
                Dim nodeofBookNode As System.Xml.XmlNode

                'Load KB_TOC.XML into series of generic XMLNode
                Try
                    oXMLDOM.Load(sKB_TOC_Path)
                Catch ex As Exception
                    Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXRepository::RenameNode()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sKB_TOC_Path)
                End Try
                'Select the XMLSourceElement <Book_Name>
                strNodeName = oXMLDOM.SelectSingleNode(sBookAcro)
                'Check if a Node with the same name already exists
                sNewNameAcro = "KB_Master/KB_Books/Book" & "[Book_Name='" & sNewName & "']"
                nodeofBookNode = oXMLDOM.SelectSingleNode(sNewNameAcro)
                If Not strNodeName Is Nothing Then
                    If (nodeofBookNode Is Nothing) Then
                        strNodeName.InnerText = sNewName
                        RenameNode = True
                        oXMLDOM.Save(sKB_TOC_Path)
                    Else
                        RenameNode = False
                        MsgBox(GetResString(gERRNUM_DUPLICATE_NAME), MsgBoxStyle.Exclamation, "KB_Utilities - CFavOCXRepository::RenameNode()")
                    End If
                End If
                'The functinality should change the KBName and all the bookname, once the KB_TOC entry is renamed
                If Len(sBookLocation) <> 0 And RenameNode Then
                    Dim XMLDoc1 As New System.Xml.XmlDocument
                    Try
                        XMLDoc1.Load(sBookLocation)
                    Catch ex As Exception
                        Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXRepository::RenameNode()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sBookLocation)
                    End Try

                    sBookAcro = "Book_Master/Book/Book_Name"
                    nodeofBookNode = XMLDoc1.SelectSingleNode(sBookAcro)
                    If Not (nodeofBookNode Is Nothing) Then
                        RenameNode = True
                        nodeofBookNode.InnerText = sNewName
                        XMLDoc1.Save(sBookLocation)
                    End If
                End If
            End If
        Catch ex As System.Exception
            RenameNode = False
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = GetResString(gMSG_ADDING_NEW_BOOK) & " " & glngErrorNumber

            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB_Utilities - CFavOCXRepository::RenameNode()")
        End Try
    End Function
    '***************************************************************
    'Function Name :

    'Purpose : Return complete Location for a given location
    'Parameters : strLocation Value

    'Returns : The complete location for the Given Location value

    'Assumption : If arrLocation(0) contains a valid KB name
    'Effects : None
    'Steps : Creates instance of the XML DOM
    'Extracts BookFile Name for the given Location / KBName
    'Returns the complete Physical path by appending
    'Book folder name and BookFile name to KB location path
    '***************************************************************
    Public Function GetCompleteFilePath(ByVal sFullLink As String) As String

        Try
            Dim sAcroname As String
            Dim bKBSelectionExists As Boolean
            Dim sKBDetailsFilePath As String
            Dim PHYSICALROOTPATH As String
            Dim strbookXMLFile As String
            Dim objKBMasterDOM As System.Xml.XmlDocument
            Dim intLoop As Short
            Dim arrLocation() As String

            ' Nothing is returned at once when no KB selection exists.
            bKBSelectionExists = Utilities.checkKBSelectionExists(False)
            If bKBSelectionExists = False Then Return Nothing
            Dim o_creg As New CRegistry
            Dim o_cwi As New cWebInfo
            Dim sKBServer As String
            sKBServer = o_creg.GetKBServer
            sKBServer = Utilities.AppendBackSlash(sKBServer)

            sFullLink = DataReposityConstants.GNReplaceSpecialCharacters(sFullLink)
            'check the acro usage and replace with bookSet Name if used.
            sFullLink = checkAndReplaceAcroWithBookSet(sFullLink)
            arrLocation = Split(sFullLink, "@kb@")
            intLoop = UBound(arrLocation)
            ' A link needs at least a KB segment and a book segment; otherwise the user is told
            ' and the method returns Nothing.
            If intLoop <= 0 Then
                MsgBox(GetResString(gERRNUM_NOT_PROPER_FULL_LINK), MsgBoxStyle.Exclamation, "KB_Utilities - CFavOCXRepository::GetCompleteFilePath()")
                Exit Function
            End If
            Dim sKBName As String
            Dim sBookName As String
            sKBName = arrLocation(0)
            sBookName = arrLocation(1)
            Dim sProductLocation As String
            ' GetKBfromKBAcro accepts either an acro or a name and returns the KB name. An unknown
            ' value, or a KB folder that is missing, makes this method return Nothing.
            sKBName = GetKBfromKBAcro(sKBName)
            If sKBName <> Nothing Then
                Dim o_CKBCR As New CKBContentRepositories
                sProductLocation = o_CKBCR.GetKBLocationPath(sKBName)
            Else : Return Nothing
            End If

            If o_cwi.CheckFolderExists(sProductLocation) = False Then
                Return Nothing
            End If
            sProductLocation = Utilities.AppendBackSlash(sProductLocation)

            Dim nodeBook As System.Xml.XmlNode
            Dim sNodeLook As String
            sKBDetailsFilePath = sProductLocation & "KB_TOC.xml"
            objKBMasterDOM = New System.Xml.XmlDocument
            Try
                objKBMasterDOM.Load(sKBDetailsFilePath)
            Catch ex As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXRepository::GetCompleteFilePath()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sKBDetailsFilePath)
            End Try
            Dim sChildNodeBookfileNodevalue As String
            Dim sChildNodeFoldervalue As String
            Dim sQuerytext As String
            sAcroname = Nothing
            sChildNodeFoldervalue = Nothing
            Dim nodeKBbook As System.Xml.XmlNode
            ' XPath comparison is case-sensitive, so the book acro is tried as given, then in
            ' upper case, then in lower case. For example, "ab12" tries ab12, then AB12, then ab12
            ' again.
            sNodeLook = "KB_Master/KB_Books/Book" & "[Book_Acro='" & sBookName & "']"
            nodeKBbook = objKBMasterDOM.SelectSingleNode(sNodeLook)
            If nodeKBbook Is Nothing Then
                sNodeLook = "KB_Master/KB_Books/Book" & "[Book_Acro='" & UCase(sBookName) & "']"
                nodeKBbook = objKBMasterDOM.SelectSingleNode(sNodeLook)
                If nodeKBbook Is Nothing Then
                    sNodeLook = "KB_Master/KB_Books/Book" & "[Book_Acro='" & LCase(sBookName) & "']"
                    nodeKBbook = objKBMasterDOM.SelectSingleNode(sNodeLook)
                End If
            End If

            GetCompleteFilePath = Nothing
            If Not (nodeKBbook Is Nothing) Then
                ' Each Book_File and Book_Folder child overwrites the value held before it, so the
                ' last one of each name wins.
                For Each nodeBook In nodeKBbook.ChildNodes
                    If nodeBook.Name = "Book_File" Then
                        sChildNodeBookfileNodevalue = nodeBook.InnerText()
                        Try
                            ' When Book_File carries an attribute, sAcroname ends up holding the
                            ' Book_File text because the second assignment replaces the first. A
                            ' non-empty value then marks the Book_File as a direct file rather
                            ' than a book file to open.
                            If nodeBook.Attributes.Count <> 0 AndAlso Not nodeBook.Attributes.Item(0) Is Nothing Then
                                sAcroname = nodeBook.Attributes(0).InnerText
                                sAcroname = nodeBook.InnerText

                            End If
                        Catch ex As System.Exception
                        End Try
                    ElseIf nodeBook.Name = "Book_Folder" Then
                        sChildNodeFoldervalue = nodeBook.InnerText

                    End If
                Next
            Else : Exit Function
            End If
            ' The path is the KB folder, then Book_Folder, then a backslash, then Book_File. For
            ' example, C:\KB\X\ with Book3 and b3.xml gives C:\KB\X\Book3\b3.xml.
            PHYSICALROOTPATH = sProductLocation & sChildNodeFoldervalue
            PHYSICALROOTPATH = Utilities.AppendBackSlash(PHYSICALROOTPATH)
            strbookXMLFile = PHYSICALROOTPATH & sChildNodeBookfileNodevalue

            Dim objbookXMLDOM As System.Xml.XmlDocument
            ' A marked Book_File is the answer itself, so no book file is loaded. Otherwise the
            ' file is loaded as a book file so its headings can be searched.
            If Len(sAcroname) = 0 Then
                objbookXMLDOM = New System.Xml.XmlDocument
                Try
                    objbookXMLDOM.Load(strbookXMLFile)
                Catch ex As Exception
                    Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXRepository::GetCompleteFilePath()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & strbookXMLFile)
                End Try
            Else
                GetCompleteFilePath = strbookXMLFile
            End If
            If Len(GetCompleteFilePath) = 0 Then
                Dim sAnySubHeading As String

                sQuerytext = "Book_Master/Book_Headings/Heading"
                Dim nodes As System.Xml.XmlNodeList
                Dim intCount As Short
                ' For three or more segments, the third segment is matched against the top-level
                ' HName. The match is tried first on its first attribute and then on its text,
                ' both without regard to case. The predicate built uses the stored value, so the
                ' case-sensitive XPath below still finds it.
                If intLoop >= 2 Then
                    sNodeLook = "Book_Master/Book_Headings/Heading/HName"
                    nodes = objbookXMLDOM.SelectNodes(sNodeLook)
                    Dim bMatchFound As Boolean
                    ''bug# 496 - Search for file name fails  6/27/2009
                    bMatchFound = False
                    Dim element As Xml.XmlNode
                    For Each element In nodes
                        If element.Attributes.Count > 0 AndAlso StrComp(element.Attributes(0).InnerText, arrLocation(2), CompareMethod.Text) = 0 Then
                            sAnySubHeading = "[HName/@FLinkValue='" & element.Attributes(0).InnerText & "']"
                            bMatchFound = True
                            Exit For
                        End If
                    Next
                    If Not bMatchFound Then
                        For Each element In nodes
                            If StrComp(element.InnerText, arrLocation(2), CompareMethod.Text) = 0 Then
                                sAnySubHeading = "[HName='" & element.InnerText & "']"
                                bMatchFound = True
                                Exit For
                            End If
                        Next
                    End If
                    ' A heading segment that names no heading has no page.
                    If Not bMatchFound Then Exit Function
                    ''bug# 496 - Search for file name fails  6/27/2009
                    ' In between levels of heading
                    ' The fifth level of heading has to be appended to a fourth level heading

                    For intCount = 3 To intLoop
                        sNodeLook = sQuerytext & sAnySubHeading & "/Heading/HName"
                        nodes = objbookXMLDOM.SelectNodes(sNodeLook)
                        'bug# 496 - Search for file name fails  6/27/2009
                        bMatchFound = False
                        For Each element In nodes
                            If element.Attributes.Count > 0 AndAlso StrComp(element.Attributes(0).InnerText, arrLocation(intCount), CompareMethod.Text) = 0 Then
                                sAnySubHeading = sAnySubHeading & "/Heading[HName/@FLinkValue='" & element.Attributes(0).InnerText & "']"
                                bMatchFound = True
                                Exit For
                            End If
                        Next
                        If Not bMatchFound Then
                            For Each element In nodes
                                If StrComp(element.InnerText, arrLocation(intCount), CompareMethod.Text) = 0 Then
                                    sAnySubHeading = sAnySubHeading & "/Heading[HName='" & element.InnerText & "']"
                                    bMatchFound = True
                                    Exit For
                                End If
                            Next
                        End If
                        ' If any level fails to match, the method returns at once with no path.
                        If Not bMatchFound Then Exit Function
                    Next
                End If
                ' Two segments point at the book's own Book_File. More segments point at the HFile
                ' of the matched heading.
                Select Case intLoop
                    Case 1
                        If Len(sAcroname) = 0 Then
                            'The node we are looking for is a BookFile
                            'Construct The Query String To Get All Book_File
                            ' Values corresponding to the Kbname givem
                            'xpath = Root_Node/Book[acro = 'value']/BookFile
                            'Execute the Xpath and find the node
                            sNodeLook = "Book_Master/Book/Book_File"
                            Dim ele As System.Xml.XmlNode
                            ele = objbookXMLDOM.SelectSingleNode(sNodeLook)
                            If Not (ele Is Nothing) Then
                                GetCompleteFilePath = Utilities.AppendBackSlash(PHYSICALROOTPATH) & ele.InnerText
                            End If
                        End If


                    ' sAnySubHeading already starts with the top-level predicate, so the XPath
                    ' selects the HFile directly under the last heading that matched.
                    Case Is > 1
                        'The node we are looking for lies under HEADING
                        'Construct the Query String To Get All HFilePath Values
                        ' whose path is like the one we found (we found->any one of the files up until those point are present)
                        sNodeLook = "Book_Master/Book_Headings/Heading" & sAnySubHeading & _
                                                    "/HFile"
                    Case Else
                        sNodeLook = Nothing
                End Select
                If Len(GetCompleteFilePath) = 0 Then
                    'Execute the Xpath and find the node
                    Dim node1 As System.Xml.XmlNode
                    Dim att As System.Xml.XmlNode
                    Dim Hfile_Attribute As String
                    ' The result is the book folder, then the HFile text, then any text in HFile's
                    ' first attribute, joined with no separator between them. For example,
                    ' page.htm with no attribute gives C:\KB\X\Book3\page.htm.
                    node1 = objbookXMLDOM.SelectSingleNode(sNodeLook)
                    If Not (node1 Is Nothing) Then
                        If node1.Attributes.Count <> 0 Then
                            att = node1.Attributes(0)
                            If Not (att Is Nothing) Then
                                Hfile_Attribute = att.InnerText
                            End If
                        End If
                        'Retrieve the Actual Location Where the file
                        'referred by Node is present.
                        'Absolute Physical Path
                        GetCompleteFilePath = Utilities.AppendBackSlash(PHYSICALROOTPATH) & node1.InnerText & Hfile_Attribute
                    End If
                End If
            End If
        Catch ex As System.Exception
            ' On an error the user is told and the function returns whatever value it held,
            ' Nothing if no path had been set yet.
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = GetResString(gMSG_COMPLETE_PATH_OF_FULL_LINK) & " " & glngErrorNumber

            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB_Utilities - CFavOCXRepository::GetCompleteFilePath()")
        End Try
    End Function
    '***************************************************************
    'Function Name : GetKbfromKBAcro

    'Purpose : Get the KB Name for the given KB Acro from the KB selection list file
    'Parameters : KBAcro

    'Returns : KBName

    'Assumption : KB Selection exists
    'Effects : None

    'Steps :
    '***************************************************************
    Private Function GetKBfromKBAcro(ByVal sProductAcro As String) As String
        GetKBfromKBAcro = Nothing
        Try
            Dim sKBselelctionListPath As String
            ' The KB selection list file comes from DataReposityConstants and is loaded fresh on
            ' every call.
            sKBselelctionListPath = DataReposityConstants.GetKBSelectionFilePath
            Dim sQuery1 As String
            Dim objDOMTest As Xml.XmlDocument
            Dim objNode As Xml.XmlElement
            objDOMTest = New Xml.XmlDocument

            Try
                objDOMTest.Load(sKBselelctionListPath)
            Catch ex As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXRepository::GetKBfromKBAcro()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sKBselelctionListPath)
            End Try

            ' The value is first looked up as a KB_Acro and then as a KB_Name, and either match
            ' returns the KB_Name text. For example, passing the name Alpha returns Alpha itself.
            sQuery1 = "KB_Selection_List/KBs/KB" & "[KB_Acro='" & sProductAcro & "']/KB_Name"
            'DNM : GetKbfromKBAcro
            objNode = objDOMTest.SelectSingleNode(sQuery1)
            If objNode Is Nothing Then
                sQuery1 = "KB_Selection_List/KBs/KB" & "[KB_Name='" & sProductAcro & "']/KB_Name"
                objNode = objDOMTest.SelectSingleNode(sQuery1)
            End If
            If objNode Is Nothing Then
                GetKBfromKBAcro = Nothing
            Else
                GetKBfromKBAcro = objNode.InnerText
            End If
        Catch ex As System.Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = glngErrorNumber & gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB_Utilities - CFavOCXRepository::GetKBfromKBAcro()")
            Exit Function
        End Try
    End Function


    'BugPackage7.2.1 New Features -- US-14 Allow KB Book set to be used as namespace in FullLink 
    'Method to replace the KB book acro with the KB Book Set Name 
    'in the Full Link. 
    Public Function checkAndReplaceAcroWithBookSet(ByVal strFullLink As String) As String
        Try
            Dim oKBCR As New CKBContentRepositories
            Dim oCol As Collection = oKBCR.GetAllKBAcros
            Dim bKBAcroExists As Boolean
            Dim strReturnFullLink As String = strFullLink

            ' A link without the separator is reported to the user and returned unchanged.
            If strFullLink.IndexOf("@kb@") = -1 Then
                MsgBox("FullLink is not in valid format")
                strReturnFullLink = strFullLink
                Return strReturnFullLink
            End If
            Dim sKBAcro, sKBBsetName, sBookLink As String
            Dim intAtKBIndex As Integer
            ' InStr is 1-based. For "X1@kb@B3@kb@Intro", the separator sits at 3, so the acro is
            ' the first 2 characters, "X1", and the rest starts at 3 + 4 = 7, giving
            ' "B3@kb@Intro".
            intAtKBIndex = InStr(strFullLink, "@kb@")
            sKBAcro = Left(strFullLink, intAtKBIndex - 1)
            sBookLink = Mid(strFullLink, intAtKBIndex + 4)

            Dim icnt As Short
            ' The Collection is indexed from 1. The first segment is compared with every known KB
            ' acro until one matches.
            For icnt = 1 To oCol.Count
                If (oCol.Item(icnt) = sKBAcro) Then
                    bKBAcroExists = True
                    Exit For
                End If
            Next icnt
            'Replace the KB acro with the Book Set Name 
            If bKBAcroExists Then
                ' Only the first segment is replaced, and the remainder is kept as it was. For
                ' example, if X1 maps to SetA, the link becomes "SetA@kb@B3@kb@Intro".
                sKBBsetName = oKBCR.GetBookSetNameForAcro(sKBAcro)
                strFullLink = sKBBsetName & "@kb@" & sBookLink
                Return strFullLink
            Else
                Return strFullLink
            End If

        Catch ex As Exception
            ' Errors are re-raised, so GetCompleteFilePath's handler reports them and returns
            ' Nothing.
            Err.Raise(Err.Number, "CFavOCXRepository::checkAndReplaceAcroWithBookSet", Err.Description)
        End Try
    End Function

End Class
