' Imports device help from a "_master.xml" file into the dynamic-help area of the knowledge base
' and records it in the table-of-contents XML files. AddHelp drives the process. It checks the
' install type, finds the repository folder and gets a master file, either passed in or picked in
' a dialog. It then parses that file with a SAX reader and reads the master node, vendor, device,
' model, release and file table from DynHelpGlobalVariable. Next it copies the files into a
' node\vendor\model folder and updates the XML: CreateBook, then the vendor, device and page
' headings, then the category list, then the search index. Each XML helper loads its file, edits
' it and saves it again, so each one sees the previous one's changes. The calls must run in this
' order because every heading is looked up under its parent heading.
Option Strict Off
Option Explicit On
Imports KB_Resource
Imports KB_WordRetriever
Imports Interop
Imports SHDocVw
Imports System.IO

Public Class CDynAddHelp
#Region "Constructor"
    ''' <summary>
    ''' Runs Main when the object is created. Any exception is shown as a message box with its
    ''' number and description instead of being raised, so construction still returns an object.
    ''' </summary>
    Public Sub New()
        Try
            Main()
        Catch excep As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CDynAddHelp::New()")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Each failing step shows a message and returns without raising. Labelled handlers are
    ''' switched in and out around the parse and the file copies so that those failures get their
    ''' own messages.
    ''' </summary>
    Public Sub AddHelp(Optional ByVal vstrCompletePath As String = Nothing, Optional ByVal vstrProductName As String = Nothing)
        On Error GoTo ErrorHandler
        Dim lstrType As String
        Dim lobjKBRepositoryPaths As New CKBContentRepositories
        Dim lobjDynHelp As New CDynHelp
        Dim lintIndex As Short
        Dim lintIndex1 As Short
        Dim lstrSourcePath As String
        Dim lstrParentPath As String
        Dim lstrTestLocation As String
        Dim lFile As Scripting.File
        Dim lFileSys As Scripting.FileSystemObject
        Dim lWebInfo As cWebInfo
        Dim lobjResource As New CResource
        Dim lobjRegistry As New CRegistry
        Dim lFileText As Scripting.File
        Dim lstrKBServer As String
        Dim lstrDirectory As String
        Dim lWordRetriever As clsWordRetriever
        Dim lstrBookPath As String
        Dim xmlParser As New MSXML2.SAXXMLReader40
        Dim xmlHandler As New CContentHandlerImpl
        Dim lintPos As Short
        Dim lstrMasterPath As String
        'Working Path variable
        Dim lstrFullPath As String

        lFileSys = New Scripting.FileSystemObject
        lWebInfo = New cWebInfo
        lWordRetriever = New clsWordRetriever

        ' CheckKBType shows its own message for a refused install type, so this just returns.
        If CheckKBType() = False Then Exit Sub


        ' The "Dynamic Help" repository path must be configured. Every later folder and the
        ' KB_TOC.xml file are placed under it.
        If lobjKBRepositoryPaths.GetKBLocationPath("Dynamic Help") <> vbNullString Then
            lstrType = "Dynamic Help"
        Else
            MsgBox(lobjResource.GetResString(4810), MsgBoxStyle.Critical, "Knowledge Builder")
            Exit Sub
        End If

        lstrKBServer = lobjRegistry.GetKBServer()

        ' Ensures a trailing backslash so that "Docs\" can be appended directly when the category
        ' file path is built later.
        lstrKBServer = AppendBackSlash(lstrKBServer)

        ' Prompts until a name ending in "_master.xml" is chosen. Cancelling leaves FileName empty
        ' and ends the add. Any other name shows a hint, clears FileName and prompts again.
        ' FilterIndex 2 preselects the second entry of the resource filter string.
        Do While Len(vstrCompletePath) = 0
            frmDynHelp.DefInstance.cmdFileOpen.Filter = lobjResource.GetResString(4580)
            frmDynHelp.DefInstance.cmdFileOpen.FilterIndex = 2
            frmDynHelp.DefInstance.cmdFileOpen.DialogTitle = lobjResource.GetResString(4581)
            frmDynHelp.DefInstance.cmdFileOpen.ShowOpen()
            ' Compares the last 11 characters in lower case, so "Panel_MASTER.XML" is accepted.
            If LCase(Right(frmDynHelp.DefInstance.cmdFileOpen.FileName, 11)) <> "_master.xml" Then
                If frmDynHelp.DefInstance.cmdFileOpen.FileName = vbNullString Then
                    Exit Sub
                Else
                    MsgBox(lobjResource.GetResString(4582), MsgBoxStyle.Information, "Knowledge Builder")
                    vstrCompletePath = Nothing
                    frmDynHelp.DefInstance.cmdFileOpen.FileName = vbNullString
                End If
            Else
                vstrCompletePath = frmDynHelp.DefInstance.cmdFileOpen.FileName
            End If
        Loop

        ' Repeats the name check because a caller-supplied path skips the dialog loop above.
        If LCase(Right(vstrCompletePath, 11)) <> "_master.xml" Then
            MsgBox(lobjResource.GetResString(4582), MsgBoxStyle.Information, "Knowledge Builder")
            Exit Sub
        Else
            lstrFullPath = vstrCompletePath
            ' Splits the path into a folder and a file name. Each pass moves the text up to and
            ' including the first "/" or "\" onto the shared gstrPath. For "C:\in\x_master.xml",
            ' gstrPath gains "C:\" and then "in\", and lstrFullPath ends as "x_master.xml".
            Do While InStr(lstrFullPath, "/") Or InStr(lstrFullPath, "\")
                If InStr(lstrFullPath, "/") Then
                    lintPos = InStr(lstrFullPath, "/")
                ElseIf InStr(lstrFullPath, "\") Then
                    lintPos = InStr(lstrFullPath, "\")
                End If
                DynHelpGlobalVariable.gstrPath = DynHelpGlobalVariable.gstrPath & Left(lstrFullPath, lintPos)
                lstrFullPath = Right(lstrFullPath, Len(lstrFullPath) - lintPos)
            Loop

            ' The bare master file name. It later becomes the last part of the device heading's
            ' HFile.
            lstrSourcePath = lstrFullPath

            'Display the Progress Bar
            frmDynHelp.DefInstance.Visible = True
            ' The bar has seven steps. The values 1, 3, 5, 6 and 7 are set as the stages below
            ' complete.
            frmDynHelp.DefInstance.pbStatus.Max = 7
            frmDynHelp.DefInstance.lblStatus.Text = lobjResource.GetResString(4583)

            ' A parse failure jumps to ObjErrorHandler, which reports the path, closes the form
            ' and ends the add.
            On Error GoTo ObjErrorHandler
            xmlParser.contentHandler = xmlHandler
            ' The content handler receives the SAX events. The DynHelpGlobalVariable fields are
            ' read only after this call returns.
            xmlParser.parseURL(vstrCompletePath)
            On Error GoTo ErrorHandler
            frmDynHelp.DefInstance.pbStatus.Value = 1
            frmDynHelp.DefInstance.lblStatus.Text = lobjResource.GetResString(4584)

            lFile = lFileSys.GetFile(vstrCompletePath)
            ' With Resume Next, a KB_TOC.xml that cannot be fetched leaves lFileText as Nothing,
            ' so the attribute check is skipped instead of raising an error.
            On Error Resume Next
            'copy the master include files to the parent directory
            lstrDirectory = lobjKBRepositoryPaths.GetKBLocationPath(lstrType) & "\"
            lFileText = lFileSys.GetFile(lstrDirectory & "KB_TOC.xml")
            If Not lFileText Is Nothing Then
                ' The add is refused with a message when the file's Attributes value is exactly 33
                ' or 1.
                If (lFileText.Attributes = 33) Or (lFileText.Attributes = 1) Then
                    MsgBox(lobjResource.GetResString(4592) & " - " & lstrType, MsgBoxStyle.Critical, "Knowledge Builder")
                    Exit Sub
                End If
            End If
            lintIndex1 = 1
            ' Builds repository\node\vendor\model one level per pass and creates each missing
            ' folder. Pass 1 repeats the TOC attribute check and adds the master node. Pass 2 adds
            ' the vendor and pass 3 adds the model. When the model folder already exists, the
            ' completion message is shown and nothing is copied.
            Do While lintIndex1 <= 3
                If lintIndex1 = 1 Then
                    lstrDirectory = lobjKBRepositoryPaths.GetKBLocationPath(lstrType) & "\"
                    lFileText = lFileSys.GetFile(lstrDirectory & "KB_TOC.XML")
                    If Not lFileText Is Nothing Then
                        If (lFileText.Attributes = 33) Or (lFileText.Attributes = 1) Then
                            MsgBox(lobjResource.GetResString(4592) & " - " & lstrType, MsgBoxStyle.Critical, "Knowledge Builder")
                            Exit Sub
                        End If
                    End If
                    lstrDirectory = lstrDirectory & DynHelpGlobalVariable.gstrMasterNode & "\"
                ElseIf lintIndex1 = 2 Then
                    lstrDirectory = lstrDirectory & DynHelpGlobalVariable.gstrMasterVendor & "\"
                ElseIf lintIndex1 = 3 Then
                    lstrDirectory = lstrDirectory & DynHelpGlobalVariable.gstrMasterModel & "\"
                    If lWebInfo.CheckFolderExists(lstrDirectory) = True Then
                        frmDynHelp.DefInstance.pbStatus.Value = 6
                        MsgBox(lobjResource.GetResString(4590) & lstrType, MsgBoxStyle.Information, "Knowledge Builder")

                        GoTo ExitSub
                    End If
                End If
                ' Resolves the built folder and stops the add when it falls outside the repository
                ' root. For example, a vendor value such as "..\.." would lead the path out of the
                ' root.
                If Not IsWithinFolder(lobjKBRepositoryPaths.GetKBLocationPath(lstrType) & "\", lstrDirectory) Then
                    MsgBox(lobjResource.GetResString(4592) & " - " & lstrType, MsgBoxStyle.Critical, "Knowledge Builder")
                    GoTo ExitSub
                End If
                ' Resume Next is still active, so the error is cleared first. That way the check
                ' after CreateFolder sees only that call's result.
                Err.Clear()

                If lWebInfo.CheckFolderExists(lstrDirectory) = False Then
                    lFileSys.CreateFolder(lstrDirectory)
                    If Err.Number <> 0 Then
                        MsgBox(lobjResource.GetResString(4592) & " - " & lstrType, MsgBoxStyle.Critical, "Knowledge Builder")
                        GoTo ExitSub
                    End If
                End If
                lintIndex1 = lintIndex1 + 1
            Loop
            ' After the loop, lstrDirectory is the model folder, which is the destination of every
            ' copy below.
            On Error GoTo ErrorHandler
            ' Index 0 copies the master file itself. Indexes 1 to gintNumberOfFiles use the rows
            ' of gstrFiles: column 3 holds the folder, column 2 the file name and column 1 the
            ' page name.
            For lintIndex = 0 To DynHelpGlobalVariable.gintNumberOfFiles
                If lintIndex = 0 Then
                    ' SubErrorHandler1 reports a source file that cannot be fetched, and
                    ' SubErrorHandler0 reports a failed copy. Both resume at the next statement,
                    ' so one bad file does not stop the others.
                    On Error GoTo SubErrorHandler1
                    lFile = lFileSys.GetFile(vstrCompletePath)
                    On Error GoTo SubErrorHandler0
                    lFile.Copy(lstrDirectory)
                    On Error GoTo ErrorHandler
                ElseIf (InStr(DynHelpGlobalVariable.gstrFiles(lintIndex, 3), "./") Or InStr(DynHelpGlobalVariable.gstrFiles(lintIndex, 3), ".\")) Then
                    lstrFullPath = DynHelpGlobalVariable.gstrPath
                    lstrFullPath = lstrFullPath & Right(DynHelpGlobalVariable.gstrFiles(lintIndex, 3), Len(DynHelpGlobalVariable.gstrFiles(lintIndex, 3)) - 2)

                    On Error GoTo SubErrorHandler1
                    lFile = lFileSys.GetFile(lstrFullPath & DynHelpGlobalVariable.gstrFiles(lintIndex, 2))
                    On Error GoTo SubErrorHandler0
                    lFile.Copy(lstrDirectory)
                    On Error GoTo ErrorHandler
                Else
                    On Error GoTo SubErrorHandler1
                    lFile = lFileSys.GetFile(DynHelpGlobalVariable.gstrFiles(lintIndex, 3) & DynHelpGlobalVariable.gstrFiles(lintIndex, 2))
                    On Error GoTo SubErrorHandler0
                    lFile.Copy(lstrDirectory)
                    On Error GoTo ErrorHandler
                End If
            Next lintIndex
            frmDynHelp.DefInstance.pbStatus.Value = 3
            frmDynHelp.DefInstance.lblStatus.Text = lobjResource.GetResString(4585)
            'Create the book
            lstrParentPath = lobjKBRepositoryPaths.GetKBLocationPath(lstrType) & "\"
            ' Adds the book for the master node to the repository's KB_TOC.xml. CreateBook does
            ' nothing if that book already has a Book_File.
            CreateBook(lstrParentPath & "KB_TOC.xml", lstrType, DynHelpGlobalVariable.gstrMasterNode)
            'Generate the Toc for the Master book
            lstrBookPath = lstrParentPath & DynHelpGlobalVariable.gstrMasterNode & "\Book_" & TrimSpaces(DynHelpGlobalVariable.gstrMasterNode) & ".xml"
            CreateDynHelpVendor(lstrBookPath, DynHelpGlobalVariable.gstrMasterVendor)
            CreateDynHelpDevice(lstrBookPath, DynHelpGlobalVariable.gstrMasterNode & " " & DynHelpGlobalVariable.gstrMasterRelease, DynHelpGlobalVariable.gstrMasterVendor, DynHelpGlobalVariable.gstrMasterDevice, DynHelpGlobalVariable.gstrMasterVendor & "\" & DynHelpGlobalVariable.gstrMasterModel & "\" & lstrSourcePath)
            ' Adds one H3 page heading per file row, each pointing at vendor\model\file name.
            ' Afterwards the category list is rebuilt in the KB_TOC.xml found under the server's
            ' Docs folder.
            For lintIndex = 1 To DynHelpGlobalVariable.gintNumberOfFiles
                CreateDynHelpPage(lstrBookPath, DynHelpGlobalVariable.gstrMasterNode & " " & DynHelpGlobalVariable.gstrMasterRelease, DynHelpGlobalVariable.gstrMasterVendor, DynHelpGlobalVariable.gstrMasterDevice, DynHelpGlobalVariable.gstrFiles(lintIndex, 1), DynHelpGlobalVariable.gstrMasterVendor & "\" & DynHelpGlobalVariable.gstrMasterModel & "\" & DynHelpGlobalVariable.gstrFiles(lintIndex, 2))
            Next lintIndex
            'Update the available Categories
            UpdateKBCategories(lstrKBServer & "Docs\" & lstrType & "\KB_TOC.xml")
            ' Progress step 5 covers the search index update.
            frmDynHelp.DefInstance.pbStatus.Value = 5
            frmDynHelp.DefInstance.lblStatus.Text = "Updating Search index..."
            ' The XPath selects only the new device's H2 heading, matched by vendor name and
            ' "device (model)", so only that part of the TOC is indexed.
            lWordRetriever.mGet_Words(4, 0, lstrParentPath & "KB_TOC.xml", lstrParentPath, "Book_Master/Book_Headings/Heading[@level='H1' and HName='" & DynHelpGlobalVariable.gstrMasterVendor & "']/Heading[@level='H2' and HName='" & DynHelpGlobalVariable.gstrMasterDevice & " (" & DynHelpGlobalVariable.gstrMasterModel & ")']")

            frmDynHelp.DefInstance.pbStatus.Value = 6
            frmDynHelp.DefInstance.lblStatus.Text = "Removing Input Files..."
            'Clean up all the intermediary xml files: those that now stand in the model folder
            lstrMasterPath = lFileSys.GetFile(vstrCompletePath).ParentFolder.Path
            For Each lFile In lFileSys.GetFile(vstrCompletePath).ParentFolder.Files
                If lFileSys.FileExists(lstrDirectory & lFileSys.GetFileName(lFile.Path)) Then lFile.Delete(True)
            Next lFile
            'And the directory, once nothing else is left in it
            On Error Resume Next
            ' Directory.Delete without the recursive flag fails on a folder that is not empty.
            ' Resume Next ignores that failure, so the folder is removed only once it is empty.
            Directory.Delete(lstrMasterPath)

            On Error GoTo ErrorHandler
            frmDynHelp.DefInstance.Close()
            frmDynHelp.DefInstance.pbStatus.Value = 7
            ' If a main window is already open, a restart notice is added to the completion
            ' message.
            If lobjDynHelp.checkWindowExists(gsKBWINDOWNAME) Or lobjDynHelp.checkWindowExists(gsKBWINDOWNAME_HONEYWELL) Then
                MsgBox(lobjResource.GetResString(4590) & lstrType & vbCrLf & "Restart Knowledge Builder to see added device help.", MsgBoxStyle.Information, "Knowledge Builder")
            Else
                MsgBox(lobjResource.GetResString(4590) & lstrType, MsgBoxStyle.Information, "Knowledge Builder")
            End If
        End If
' Shared exit target for the early GoTo stops, each of which has already shown its message.
ExitSub:
        Exit Sub
' Copy failure: the message names the file row's folder and name. Resume Next then continues after
' the failed Copy.
SubErrorHandler0:
        MsgBox(lobjResource.GetResString(4586) & DynHelpGlobalVariable.gstrFiles(lintIndex, 3) & DynHelpGlobalVariable.gstrFiles(lintIndex, 2) & lobjResource.GetResString(4591), MsgBoxStyle.Information)
        Resume Next
' Fetch failure. For relative folders, the message path is rebuilt from the dialog's chosen file
' name minus its title, which gives the folder the user picked.
SubErrorHandler1:
        If (InStr(DynHelpGlobalVariable.gstrFiles(lintIndex, 3), "./") Or InStr(DynHelpGlobalVariable.gstrFiles(lintIndex, 3), ".\")) Then
            lstrFullPath = Left(frmDynHelp.DefInstance.cmdFileOpen.FileName, Len(frmDynHelp.DefInstance.cmdFileOpen.FileName) - Len(frmDynHelp.DefInstance.cmdFileOpen.FileTitle))
            lstrFullPath = lstrFullPath & Right(DynHelpGlobalVariable.gstrFiles(lintIndex, 3), Len(DynHelpGlobalVariable.gstrFiles(lintIndex, 3)) - 2)
            MsgBox(lobjResource.GetResString(4586) & lstrFullPath & DynHelpGlobalVariable.gstrFiles(lintIndex, 2) & lobjResource.GetResString(4587), MsgBoxStyle.Information, "Knowledge Builder")
        Else
            MsgBox(lobjResource.GetResString(4586) & DynHelpGlobalVariable.gstrFiles(lintIndex, 3) & DynHelpGlobalVariable.gstrFiles(lintIndex, 2) & lobjResource.GetResString(4587), MsgBoxStyle.Information, "Knowledge Builder")
        End If
        Resume Next
' Reached only from the parse. The form is closed here because it was shown just before parsing.
ObjErrorHandler:
        MsgBox(lobjResource.GetResString(4586) & vstrCompletePath & lobjResource.GetResString(4587), MsgBoxStyle.Information, "Knowledge Builder")
        frmDynHelp.DefInstance.Close()
        Exit Sub

' Any other error ends the add with the error number and description.
ErrorHandler:
        glngErrorNumber = Err.Number
        gstrErrorMessage = Err.Description
        gstrMsg = ResourceIds.GetResString(4801) & " " & CStr(glngErrorNumber)
        gstrMsg = gstrMsg & ": " & gstrErrorMessage
        MsgBox(gstrMsg, MsgBoxStyle.Information, "KB_Utilities - CDynAddHelp::AddHelp()")
    End Sub
    ''' <summary>
    ''' Reads UseType through CHKLMKBuilder. Only "full", "server" and "client" (in any case) return
    ''' True. "cd" and "web" show a limitation message, and any other value or an exception returns
    ''' False without a limitation message.
    ''' </summary>
    Private Function CheckKBType() As Boolean
        'To check the KB type i.e cd or web to display the limitation MSG
        Try
            Dim lstrKBType As String
            Dim lobjResource As New CResource
            Dim lobjHKLMKBuilder As CHKLMKBuilder

            lobjHKLMKBuilder = New CHKLMKBuilder
            lstrKBType = lobjHKLMKBuilder.UseType
            ' Set before the comparisons so that every path not explicitly accepted returns False.
            CheckKBType = False
            If LCase(lstrKBType) = "full" Or LCase(lstrKBType) = "server" Or LCase(lstrKBType) = "client" Then
                CheckKBType = True
                Exit Function
            ElseIf LCase(lstrKBType) = "cd" Or LCase(lstrKBType) = "web" Then
                MsgBox(lobjResource.GetResString(4588) & " " & lstrKBType & lobjResource.GetResString(4589), MsgBoxStyle.Information, "Knowledge Builder")
            End If
        Catch ex As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(4802) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Information, "KB_Utilities - CDynAddHelp::CheckKBType()")
        End Try
    End Function
    ''' <summary>
    ''' Adds a Book entry to the product KB_TOC.xml and writes that book's TOC file, unless a Book
    ''' with this Book_Name already has a Book_File. Errors inside the inner Try are shown by the
    ''' outer one.
    ''' </summary>
    Private Sub CreateBook(ByVal vstrProductPath As String, ByVal vstrProductName As String, ByVal vstrTechnologyName As String)
        Dim lXMLMain As MSXML2.MXXMLWriter
        Dim lXMLContent As MSXML2.IVBSAXContentHandler
        Dim lAtrs As MSXML2.SAXAttributes
        Dim lFSO As New Scripting.FileSystemObject
        Dim lFileStream As Scripting.TextStream
        Dim lXMLDoc As System.Xml.XmlDocument
        Dim lNode As System.Xml.XmlNode
        Dim lAttribute As System.Xml.XmlAttribute
        Dim lElement As System.Xml.XmlNode
        Dim lCategoryNode As System.Xml.XmlNode
        Dim lChildNode As System.Xml.XmlNode
        Dim lstrBookAcro As String
        Dim lstrBookPath As String

        Try
            lXMLDoc = New System.Xml.XmlDocument
            Try
                'Load the Product file 
                lXMLDoc.Load(vstrProductPath)
                lstrBookPath = lFSO.GetFile(vstrProductPath).ParentFolder.Path & "\"

                ' A book counts as present only when a Book entry with this Book_Name also has a
                ' Book_File child. Otherwise a new Book entry is added.
                lNode = lXMLDoc.SelectSingleNode("KB_Master/KB_Books/Book[Book_Name=" & XPathLiteral(vstrTechnologyName) & "]/Book_File")
                If lNode Is Nothing Then
                    ' The acronym is the name with all spaces removed. It forms both Book_Acro and
                    ' the "Book_<acro>.xml" file name that AddHelp rebuilds later.
                    lstrBookAcro = TrimSpaces(vstrTechnologyName)
                    ' If KB_Books is missing, lNode is Nothing and the AppendChild call below
                    ' raises an error, which is reported by the outer handler.
                    lNode = lXMLDoc.SelectSingleNode("KB_Master/KB_Books")
                    'Create the Book element
                    lChildNode = lXMLDoc.CreateNode("element", "Book", vbNullString)
                    'Create and add the name child node
                    lElement = lXMLDoc.CreateNode("element", "Book_Name", vbNullString)
                    lElement.InnerText = vstrTechnologyName
                    lChildNode.AppendChild(lElement)

                    'Create the Key element
                    lElement = lXMLDoc.CreateNode("element", "Book_Key", vbNullString)
                    lAttribute = lXMLDoc.CreateAttribute("id")
                    lAttribute.InnerText = "ftw"
                    lElement.Attributes.SetNamedItem(lAttribute)
                    lElement.InnerText = vstrProductName
                    lChildNode.AppendChild(lElement)

                    'Create and add the Acro child node
                    lElement = lXMLDoc.CreateNode("element", "Book_Acro", vbNullString)
                    lElement.InnerText = lstrBookAcro
                    lChildNode.AppendChild(lElement)

                    lElement = lXMLDoc.CreateNode("element", "Book_Folder", vbNullString)
                    lElement.InnerText = vstrTechnologyName
                    lChildNode.AppendChild(lElement)

                    'Create and add the File child node
                    lElement = lXMLDoc.CreateNode("element", "Book_File", vbNullString)
                    lElement.InnerText = "Book_" & lstrBookAcro & ".xml"
                    lChildNode.AppendChild(lElement)

                    'Create and add the parent of the categories list parent
                    lElement = lXMLDoc.CreateNode("element", "Book_Categories", vbNullString)
                    'Now create the named categories
                    lCategoryNode = lXMLDoc.CreateNode("element", "Book_Category", vbNullString)
                    lCategoryNode.InnerText = "Reference"
                    lElement.AppendChild(lCategoryNode)
                    lCategoryNode = lXMLDoc.CreateNode("element", "Book_Category", vbNullString)
                    lCategoryNode.InnerText = "Troubleshooting"
                    lElement.AppendChild(lCategoryNode)
                    lCategoryNode = lXMLDoc.CreateNode("element", "Book_Category", vbNullString)
                    lCategoryNode.InnerText = "General"
                    lElement.AppendChild(lCategoryNode)
                    lCategoryNode = lXMLDoc.CreateNode("element", "Book_Category", vbNullString)
                    lCategoryNode.InnerText = "Help"
                    lElement.AppendChild(lCategoryNode)
                    lChildNode.AppendChild(lElement)

                    lNode.AppendChild(lChildNode)
                    ' The product file is saved before the book file is generated, so a failure in
                    ' GenerateBookTOC leaves the entry in place without its book file.
                    lXMLDoc.Save(vstrProductPath)

                    ' The book file goes into repository\<technology name>\, the folder AddHelp
                    ' created in its first folder-building pass.
                    GenerateBookTOC(lFSO.GetFile(vstrProductPath).ParentFolder.Path & "\" & vstrTechnologyName & "\", vstrProductName, vstrTechnologyName, lstrBookAcro)

                End If
            Catch excep As Exception
                ' Rethrows so that the outer handler shows one message for any failure.
                Throw
            End Try
        Catch excep As Exception
            'Display an friendly msg
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(4803) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Information, "KB_Utilities - CDynAddHelp::AddDynHelpToTOC()")
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds KB_Master/KB/KB_Categories from scratch. It removes the old element, appends an
    ''' empty one, then adds each category text from every book's Book_Categories once, in order of
    ''' first appearance. Books [Reference, Help] and [Help, General] give Reference, Help, General.
    ''' </summary>
    Private Sub UpdateKBCategories(ByVal vstrProductPath As String)
        Dim lXMLDoc As System.Xml.XmlDocument
        Dim lNode As System.Xml.XmlNode
        Dim lTocNode As System.Xml.XmlNode
        Dim lNodeList As System.Xml.XmlNodeList
        Dim lAttribute As System.Xml.XmlNode
        Dim lChildNode As System.Xml.XmlNode
        Dim lXMLDocKBTOC As System.Xml.XmlDocument
        Dim lintLoop As Integer

        Try
            lXMLDoc = New System.Xml.XmlDocument
            'Load the product file
            lXMLDocKBTOC = New System.Xml.XmlDocument
            Try
                ' Any failure in the load, edit or save below ends the method without a message,
                ' leaving the file as it was last saved.
                lXMLDocKBTOC.Load(vstrProductPath)

                lTocNode = lXMLDocKBTOC.SelectSingleNode("KB_Master/KB")
                lChildNode = lXMLDocKBTOC.SelectSingleNode("KB_Master/KB/KB_Categories")

                If Not lChildNode Is Nothing Then
                    ' The old list is removed so that categories no longer used by any book
                    ' disappear.
                    lTocNode.RemoveChild(lChildNode)
                End If
                lChildNode = lXMLDocKBTOC.CreateElement("KB_Categories")
                lTocNode.AppendChild(lChildNode)
                lNodeList = lXMLDocKBTOC.SelectNodes("KB_Master/KB_Books/Book/Book_Categories")

                For lintLoop = 0 To lNodeList.Count - 1
                    For Each lNode In lNodeList(lintLoop).ChildNodes
                        ' Looks for an existing entry with the same text before adding one, so
                        ' duplicates across books are collapsed.
                        lAttribute = lChildNode.SelectSingleNode("KB_Category[.='" & lNode.InnerText & "']")
                        If lAttribute Is Nothing Then
                            lAttribute = lXMLDocKBTOC.CreateElement("KB_Category")
                            lAttribute.InnerText = lNode.InnerText
                            lChildNode.AppendChild(lAttribute)
                        End If
                    Next lNode
                Next lintLoop

                lXMLDocKBTOC.Save(vstrProductPath)

            Catch excep As Exception

            End Try
        Catch excep As Exception
            'Display an friendly msg
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(4804) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Information, "KB_Utilities - CDynAddHelp::UpdateKBCategories")
        End Try
    End Sub
    ''' <summary>
    ''' Writes a new book file, replacing any existing one because CreateTextFile is called with
    ''' overwrite set to True. Its layout is Book_Master, then Book (name, acronym, key, path, build
    ''' date, categories), then an empty Book_Headings that the heading methods fill later.
    ''' </summary>
    Private Sub GenerateBookTOC(ByVal vstrTechnologyPath As String, ByVal vstrProductName As String, ByVal vstrTechnologyName As String, ByVal vstrBookAcro As String)
        Dim lXMLMain As MSXML2.MXXMLWriter
        Dim lXMLContent As MSXML2.IVBSAXContentHandler
        Dim lAtrs As MSXML2.SAXAttributes
        Dim lFSO As Scripting.FileSystemObject
        Dim lFileStream As Scripting.TextStream

        Try
            lXMLMain = New MSXML2.MXXMLWriter
            lAtrs = New MSXML2.SAXAttributes
            lFSO = New Scripting.FileSystemObject
            ' The declaration is written by hand because the SAX writer is set to omit its own, so
            ' the file starts with exactly one declaration.
            lFileStream = lFSO.CreateTextFile(vstrTechnologyPath & "Book_" & vstrBookAcro & ".xml", True)
            'Add the Header
            lFileStream.WriteLine("<?xml version=""1.0""?>")

            'Setup the properties for the xmlDoc Object
            lXMLMain.indent = True
            lXMLMain.omitXMLDeclaration = True
            lXMLContent = lXMLMain

            'Create the initial Parent Tag
            lXMLContent.startDocument()
            lXMLContent.startElement("", "", "Book_Master", lAtrs)
            lXMLContent.startElement("", "", "Book", lAtrs)

            GenerateXMLTag(lXMLContent, lAtrs, "Book_Name", vstrTechnologyName)
            GenerateXMLTag(lXMLContent, lAtrs, "Book_Acro", vstrBookAcro)
            ' GenerateXMLTag clears the attribute list after each element, so this "id" attribute
            ' lands only on Book_Key.
            lAtrs.addAttribute("", "", "id", "", "ftw")
            GenerateXMLTag(lXMLContent, lAtrs, "Book_Key", vstrProductName)
            GenerateXMLTag(lXMLContent, lAtrs, "Book_Path", vstrProductName & "\" & vstrTechnologyName)
            ' CStr(Today) formats the date with the current culture's short date pattern.
            GenerateXMLTag(lXMLContent, lAtrs, "Book_Build_Date", CStr(Today))
            ' The list was cleared by the previous GenerateXMLTag call, so Book_Categories has no
            ' attributes.
            lXMLContent.startElement("", "", "Book_Categories", lAtrs)
            GenerateXMLTag(lXMLContent, lAtrs, "Category", "Troubleshooting")
            GenerateXMLTag(lXMLContent, lAtrs, "Category", "Reference")
            GenerateXMLTag(lXMLContent, lAtrs, "Category", "General")
            GenerateXMLTag(lXMLContent, lAtrs, "Category", "Help")

            lXMLContent.endElement("", "", "Book_Categories")
            lXMLContent.endElement("", "", "Book")
            lXMLContent.startElement("", "", "Book_Headings", lAtrs)
            lXMLContent.endElement("", "", "Book_Headings")
            lXMLContent.endElement("", "", "Book_Master")

            ' The writer buffers all events, so its output is written only after every element has
            ' been closed.
            lFileStream.Write(lXMLMain.output)
            lFileStream.Close()
        Catch excep As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(4804) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Information, "KB_Utilities - CDynAddHelp::GenerateDynHelpToc")
        End Try
    End Sub
    ''' <summary>
    ''' Adds a level H1 heading of type "none" for the vendor under Book_Headings, with an HName and
    ''' an empty HFile. If an H1 with that HName already exists, the file is left unchanged.
    ''' </summary>
    Private Sub CreateDynHelpVendor(ByVal vstrBookPath As String, ByVal vstrParentVendor As String)
        Dim lFSO As Scripting.FileSystemObject
        Dim lNode As System.Xml.XmlNode
        Dim lChildNode As System.Xml.XmlNode
        Dim lElement As System.Xml.XmlNode
        Dim lXMLDoc As System.Xml.XmlDocument
        Dim lAttribute As System.Xml.XmlAttribute

        Try
            lFSO = New Scripting.FileSystemObject
            lXMLDoc = New System.Xml.XmlDocument
            lXMLDoc.Load(vstrBookPath)
            lNode = lXMLDoc.SelectSingleNode("Book_Master/Book_Headings/Heading[@level='H1' and HName='" & vstrParentVendor & "']")
            'Update the heading if not already existing
            If Not lNode Is Nothing Then
                Exit Sub
            End If
            lNode = lXMLDoc.SelectSingleNode("Book_Master/Book_Headings")
            'Create the parent
            lChildNode = lXMLDoc.CreateNode("element", "Heading", vbNullString)
            lAttribute = lXMLDoc.CreateAttribute("level")
            lAttribute.InnerText = "H1"
            lChildNode.Attributes.SetNamedItem(lAttribute)
            lAttribute = lXMLDoc.CreateAttribute("type")
            lAttribute.InnerText = "none"
            lChildNode.Attributes.SetNamedItem(lAttribute)
            lNode.AppendChild(lChildNode)
            lElement = lXMLDoc.CreateNode("element", "HName", vbNullString)
            lElement.InnerText = vstrParentVendor
            lChildNode.AppendChild(lElement)
            lElement = lXMLDoc.CreateNode("element", "HFile", vbNullString)
            lChildNode.AppendChild(lElement)
            lXMLDoc.Save(vstrBookPath)

        Catch excep As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(4805) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Information, "KB_Utilities - CDynAddHelp::CreateDynHelpCat")
        End Try
    End Sub
    ''' <summary>
    ''' Adds a level H2 heading of type "xml" under the vendor's H1. Its HName is "device (model)",
    ''' with FLinkValue set to the model, and its HFile is the given path. The model comes from the
    ''' global gstrMasterModel, not from a parameter. If the vendor H1 is missing, nothing is added.
    ''' </summary>
    Private Sub CreateDynHelpDevice(ByVal vstrBookPath As String, ByVal vstrRelease As String, ByVal vstrMasterVendor As String, ByVal vstrMasterDevice As String, ByVal vstrDeviceFilePath As String)
        Dim lFSO As Scripting.FileSystemObject
        Dim lNode As System.Xml.XmlNode
        Dim lChildNode As System.Xml.XmlNode
        Dim lElement As System.Xml.XmlNode
        Dim lXMLDoc As System.Xml.XmlDocument
        Dim lAttribute As System.Xml.XmlAttribute

        Try

            lFSO = New Scripting.FileSystemObject
            lXMLDoc = New System.Xml.XmlDocument
            lXMLDoc.Load(vstrBookPath)
            lNode = lXMLDoc.SelectSingleNode("Book_Master/Book_Headings/Heading[@level='H1' and HName='" & vstrMasterVendor & "']")
            If Not lNode Is Nothing Then

                ' The duplicate check matches the full "device (model)" text, so the same device
                ' under another model gets its own heading.
                lChildNode = lNode.SelectSingleNode("Heading/HName[.='" & vstrMasterDevice & " (" & DynHelpGlobalVariable.gstrMasterModel & ")']")
                If Not lChildNode Is Nothing Then
                    Exit Sub
                End If
                lChildNode = lXMLDoc.CreateNode("element", "Heading", vbNullString)
                lAttribute = lXMLDoc.CreateAttribute("level")
                lAttribute.InnerText = "H2"
                lChildNode.Attributes.SetNamedItem(lAttribute)
                lAttribute = lXMLDoc.CreateAttribute("type")
                lAttribute.InnerText = "xml"
                lChildNode.Attributes.SetNamedItem(lAttribute)
                lNode.AppendChild(lChildNode)
                lElement = lXMLDoc.CreateNode("element", "HName", vbNullString)
                lAttribute = lXMLDoc.CreateAttribute("FLinkValue")
                lAttribute.InnerText = DynHelpGlobalVariable.gstrMasterModel
                lElement.Attributes.SetNamedItem(lAttribute)
                lElement.InnerText = vstrMasterDevice & " (" & DynHelpGlobalVariable.gstrMasterModel & ")"
                lChildNode.AppendChild(lElement)
                lElement = lXMLDoc.CreateNode("element", "HFile", vbNullString)
                lElement.InnerText = vstrDeviceFilePath
                lChildNode.AppendChild(lElement)
                lXMLDoc.Save(vstrBookPath)
            End If

        Catch excep As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(4806) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Information, "KB_Utilities - CDynAddHelp::CreateDynHelpSubCat")
        End Try
    End Sub
    ''' <summary>
    ''' Adds a level H3 heading of type "xml" for one page under the device's H2, unless an H3 with
    ''' that HName exists. If the H2 is missing, nothing is added.
    ''' </summary>
    Private Sub CreateDynHelpPage(ByVal vstrBookPath As String, ByVal vstrMasterRelease As String, ByVal vstrMasterVendor As String, ByVal vstrMasterDevice As String, ByVal vstrPageName As String, ByVal vstrFileName As String)
        Dim lFSO As Scripting.FileSystemObject
        Dim lNode As System.Xml.XmlNode
        Dim lChildNode As System.Xml.XmlNode
        Dim lElement As System.Xml.XmlNode
        Dim lXMLDoc As System.Xml.XmlDocument
        Dim lAttribute As System.Xml.XmlAttribute
        Try
            lFSO = New Scripting.FileSystemObject
            lXMLDoc = New System.Xml.XmlDocument
            lXMLDoc.Load(vstrBookPath)
            lNode = lXMLDoc.SelectSingleNode("Book_Master/Book_Headings/Heading[@level='H1' and HName='" & vstrMasterVendor & "']/Heading[@level='H2' and HName='" & vstrMasterDevice & " (" & DynHelpGlobalVariable.gstrMasterModel & ")']")
            If Not lNode Is Nothing Then
                lChildNode = lNode.SelectSingleNode("Heading/HName[.='" & vstrPageName & "']")
                If Not lChildNode Is Nothing Then
                    Exit Sub
                End If

                lChildNode = lXMLDoc.CreateNode("element", "Heading", vbNullString)
                lAttribute = lXMLDoc.CreateAttribute("level")
                lAttribute.InnerText = "H3"
                lChildNode.Attributes.SetNamedItem(lAttribute)
                lAttribute = lXMLDoc.CreateAttribute("type")
                lAttribute.InnerText = "xml"
                lChildNode.Attributes.SetNamedItem(lAttribute)
                lNode.AppendChild(lChildNode)
                lElement = lXMLDoc.CreateNode("element", "HName", vbNullString)
                ' A page is flagged with FLinkValue "MasterInc" when its file name contains
                ' "_master.inc" and its page name is not "device_master", both compared in lower
                ' case. Page "Wiring" with file "x_Master.inc" is flagged.
                If LCase(vstrPageName) <> "device_master" Then
                    If InStr(LCase(vstrFileName), "_master.inc") Then
                        lAttribute = lXMLDoc.CreateAttribute("FLinkValue")
                        lAttribute.InnerText = "MasterInc"
                        lElement.Attributes.SetNamedItem(lAttribute)
                    End If
                End If
                lElement.InnerText = vstrPageName
                lChildNode.AppendChild(lElement)
                lElement = lXMLDoc.CreateNode("element", "HFile", vbNullString)
                lElement.InnerText = vstrFileName
                lChildNode.AppendChild(lElement)
                lXMLDoc.Save(vstrBookPath)
            End If

        Catch excep As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(4807) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Information, "KB_Utilities - CDynAddHelp::CreateDynHelpPage")
        End Try
    End Sub
    ''' <summary>
    ''' Writes one element with the current attribute list. Text is written only when the content is
    ''' not blank after trimming, so "" and "  " give an empty element.
    ''' </summary>
    Private Sub GenerateXMLTag(ByRef robjXMLContent As MSXML2.IVBSAXContentHandler, ByRef robjAtrs As MSXML2.SAXAttributes, ByVal vstrTagName As String, ByVal vstrTagContent As String)
        Try
            robjXMLContent.startElement("", "", vstrTagName, robjAtrs)
            If Len(Trim(vstrTagContent)) Then
                robjXMLContent.characters(vstrTagContent)
            End If
            robjXMLContent.endElement("", "", vstrTagName)
            ' Clearing the attribute list means any attributes added before a call apply to that
            ' one element only.
            robjAtrs.clear()
        Catch excep As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(4808) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Information, "KB_Utilities - CDynAddHelp::GenerateXMLTag")
        End Try
    End Sub
    ''' <summary>
    ''' Creates each missing folder of a path except its last segment, which is treated as a file
    ''' name. "C:\a\b\f.xml" creates C:\a and C:\a\b. "\\srv\share\d\f.xml" starts from "\\srv" and
    ''' creates "\\srv\share" and then "\\srv\share\d". Returns False after showing a message on
    ''' failure.
    ''' </summary>
    Private Function CreateFilePath(ByVal vstrFilePath As String) As Boolean
        Dim lstrFolders() As String
        Dim lFSO As Scripting.FileSystemObject
        Dim lWebInfo As cWebInfo
        Dim lintLoop As Integer
        Dim lintStart As Short
        Dim lintEnd As Integer

        Try
            lFSO = New Scripting.FileSystemObject
            lWebInfo = New cWebInfo
            vstrFilePath = Trim(vstrFilePath)
            lstrFolders = Split(vstrFilePath, "\")
            lintEnd = UBound(lstrFolders)
            ' Any colon in the path selects drive handling. Otherwise the path is treated as UNC,
            ' where the first two split elements are empty.
            If InStr(vstrFilePath, ":") Then
                'We have a folder based path
                vstrFilePath = lstrFolders(0)
                lintStart = 1
            Else
                'We have UNC Path
                vstrFilePath = "\\" & lstrFolders(2)
                lintStart = 3
            End If
            For lintLoop = lintStart To lintEnd - 1
                vstrFilePath = vstrFilePath & "\" & lstrFolders(lintLoop)
                If lWebInfo.CheckFolderExists(vstrFilePath) = False Then
                    lFSO.CreateFolder(vstrFilePath)
                End If
            Next lintLoop
            CreateFilePath = True
        Catch excep As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(4809) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Information, "KB_Utilities - CDynAddHelp::CreateFilePath")
            CreateFilePath = False
        End Try
    End Function

    ''' <summary>
    ''' Resolves both paths to full form, which collapses "..", and ends each with a separator
    ''' before a case-insensitive prefix test. The separator keeps "C:\KB2\" from matching base
    ''' "C:\KB\". "C:\KB\N\..\..\x" resolves to "C:\x\" and returns False. A path that cannot be
    ''' resolved also returns False.
    ''' </summary>
    Private Function IsWithinFolder(ByVal vstrBase As String, ByVal vstrPath As String) As Boolean
        Try
            Dim lstrBase As String = Path.GetFullPath(vstrBase)
            If Not lstrBase.EndsWith(Path.DirectorySeparatorChar) Then
                lstrBase = lstrBase & Path.DirectorySeparatorChar
            End If
            Dim lstrPath As String = Path.GetFullPath(vstrPath)
            If Not lstrPath.EndsWith(Path.DirectorySeparatorChar) Then
                lstrPath = lstrPath & Path.DirectorySeparatorChar
            End If
            Return lstrPath.StartsWith(lstrBase, StringComparison.OrdinalIgnoreCase)
        Catch excep As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes every space character by repeatedly cutting at the first one found: "Fire Alarm
    ''' Panel" becomes "FireAlarmPanel". Tabs and other whitespace are kept.
    ''' </summary>
    Private Function TrimSpaces(ByVal vstrSource As String) As String
        Dim lintIndex As Short

        Try
            TrimSpaces = vstrSource
            lintIndex = InStr(TrimSpaces, " ")
            Do While lintIndex
                TrimSpaces = Left(TrimSpaces, lintIndex - 1) & Right(TrimSpaces, Len(TrimSpaces) - lintIndex)
                lintIndex = InStr(TrimSpaces, " ")
            Loop
        Catch excep As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = ResourceIds.GetResString(4811) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Information, "KB_Utilities - CDynAddHelp::TrimSpaces")
        End Try
    End Function

End Class
