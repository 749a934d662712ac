''' <summary>
''' Reads and edits a product's knowledge builder table-of-contents XML file (KB_TOC.xml) and works
''' out book file locations from it. GetKB_TOCFilePath joins the product's KB location from
''' CKBContentRepositories with the TOC file name, and most other methods start from that path,
''' loading a fresh XmlDocument on each call, so no parsed state is kept between calls. GetKBTOCData
''' reads one field of the Book chosen by Book_Acro, and GetBook_FilePath, GetBookData and
''' GetAbsFilepath are built on it. The editing methods load, change and save the whole file. Most
''' failures are shown in a message box and recorded in the shared gstrMsg-style globals, and the
''' method then returns its default value.
''' </summary>
Public Class CRepositoryStructure


    '===================================================================================
    '   Class:  CRepositoryStructure
    '
    '       Description: This module encapsulates the knowledge builder repository
    '                     structure
    '===================================================================================
    Public Sub New()
        Try
            ' Utilities.Main runs on every construction. If it throws, the error number and text
            ' are shown in a message box and the object is still created, so the caller gets no
            ' exception.
            Utilities.Main()
        Catch excp As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "KB Utilities - CRepositoryStructure::New()")
        End Try

    End Sub

    '========================================================================================================
    'Function Name		: GetKBTOCFilePath 
    'Function Type		: String
    'Input				: String (Product Name)
    'Output				: String 
    'Description		: Returns the path of the KB TOC File
    '========================================================================================================
    Public Function GetKB_TOCFilePath(ByVal sProductName As String) As String
        Dim sFolderName As String
        Dim sKBLocation As String
        Dim objKBContentRepo As CKBContentRepositories
        Dim sSlash As String

        Try
            GetKB_TOCFilePath = Nothing

            objKBContentRepo = New CKBContentRepositories


            ' The product name picks the KB root folder, and every TOC and book path below is
            ' derived from it.
            sKBLocation = objKBContentRepo.GetKBLocationPath(sProductName)


            ' A backslash is added only when the location does not already end in a separator. For
            ' example, "C:\KB" and "C:\KB\" both give "C:\KB\KB_TOC.xml", and a trailing "/" is
            ' kept as it is.
            If ((Right(sKBLocation, 1) = "\") Or (Right(sKBLocation, 1) = "/")) Then
                ' A Nothing string concatenates as empty, so no separator is inserted.
                sSlash = Nothing
            Else
                sSlash = "\"
            End If

            GetKB_TOCFilePath = sKBLocation & sSlash & "KB_TOC.xml"

        Catch excp As Exception
            ' Unlike most methods here, this one passes its error on to the caller with its own
            ' name as source. The callers run it inside their Try blocks, so the error reaches
            ' their message boxes.
            Err.Raise(Err.Number, "CRepositoryStructure::GetKBTOCFilePath()", Err.Description)
        End Try

    End Function


    '========================================================================================================
    'Function Name		: GetBook_FilePath 
    'Function Type		: String
    'Input				: String (Product Name), String (Book Acronym)
    'Output				: String
    'Description		: Returns the path of the book file
    '========================================================================================================
    Public Function GetBook_FilePath(ByVal sProductName As String, ByVal sBookAcro As String) As String

        Dim sBookFile As String
        Dim sFolderName As String
        Dim sKBLocation As String
        Dim objKBContentRepo As CKBContentRepositories
        Dim sSlash1 As String
        Dim sSlash2 As String

        Try
            GetBook_FilePath = Nothing

            objKBContentRepo = New CKBContentRepositories
            ' The same separator rule as GetKB_TOCFilePath is applied between the KB location and
            ' the book folder.
            sKBLocation = objKBContentRepo.GetKBLocationPath(sProductName)

            If ((Right(sKBLocation, 1) = "\") Or (Right(sKBLocation, 1) = "/")) Then
                sSlash2 = Nothing
            Else
                sSlash2 = "\"
            End If

            ' Each GetKBTOCData call reloads the TOC file. For an acronym with no Book, both the
            ' folder and the file come back as Nothing, so the result is just the location and
            ' separators, with no ".xml" ending.
            sFolderName = GetKBTOCData("KB_Master/KB_Books/Book/Book_Folder", sProductName, sBookAcro)
            sBookFile = GetKBTOCData("KB_Master/KB_Books/Book/Book_File", sProductName, sBookAcro)

            ' A folder already ending in "\" or "/" gets no extra separator before the file name.
            If ((Right(sFolderName, 1) = "\") Or (Right(sFolderName, 1) = "/")) Then
                sSlash1 = Nothing
            Else
                sSlash1 = "\"
            End If

            ' Worked example: location "D:\Repo", folder "Books\ABC" and file "abc.xml" give
            ' "D:\Repo\Books\ABC\abc.xml".
            GetBook_FilePath = sKBLocation & sSlash2 & sFolderName & sSlash1 & sBookFile

        Catch excp As Exception
            Err.Raise(Err.Number, "CRepositoryStructure::GetBook_FilePath()", Err.Description)
        End Try

    End Function


    '========================================================================================================
    'Function Name		: GetBookCategories
    'Function Type		: Collection
    'Input				: String (Book Acronym), String Product Name
    'Output				: Collection (containing all the book categories)
    'Description		: Returns a collection of book categories
    '========================================================================================================
    Public Function GetBookCategories(ByVal sBookAcro As String, ByVal sProductName As String) As Collection
        Dim sXPath As String
        Dim objBookCategoriesNode As System.Xml.XmlNode

        Dim objBookCategory As System.Xml.XmlNode
        Dim sKBTOCFile As String

        Dim colBookCategory As Collection
        Dim iCount As Short
        Dim i As Short

        Dim objDOMDocument As System.Xml.XmlDocument

        Try
            objDOMDocument = New System.Xml.XmlDocument

            sKBTOCFile = GetKB_TOCFilePath(sProductName)

            Try
                ' The inner Try turns any load failure into the file-not-found resource error
                ' carrying the path. The outer Catch then reports it, and the function returns
                ' Nothing.
                objDOMDocument.Load(sKBTOCFile)
            Catch excp As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CRepositoryStructure::GetBookCategories()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sKBTOCFile)
            End Try

            ' The acronym is placed between single quotes in the predicate, so only the Book whose
            ' Book_Acro text matches exactly is chosen.
            sXPath = "KB_Master/KB_Books/Book[Book_Acro ='" & sBookAcro & "']/" & "Book_Categories"

            ' When no Book matches, this node is Nothing and reading its ChildNodes throws. The
            ' Catch below shows the message, and the function returns Nothing.
            objBookCategoriesNode = objDOMDocument.SelectSingleNode(sXPath)

            colBookCategory = New Collection

            iCount = objBookCategoriesNode.ChildNodes.Count

            ' Each child of Book_Categories adds its InnerText in document order, and the VB
            ' Collection indexes them from 1.
            For Each objBookCategory In objBookCategoriesNode.ChildNodes

                colBookCategory.Add(objBookCategory.InnerText)

            Next objBookCategory

            ' An empty Book_Categories returns Nothing rather than an empty collection, so callers
            ' must test for Nothing before using the result.
            If iCount > 0 Then
                GetBookCategories = colBookCategory
            End If

        Catch excp As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = excp.Message
            gstrMsg = GetResString(gERRNUM_GET_KB_TOC) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "KB Utilities - CRepositoryStructure::GetBookCategories()")
        End Try


    End Function


    '========================================================================================================
    'Function Name		: GetAllBookNames
    'Function Type		: Collection
    'Input				: String Product Name
    'Output				: Collection (containg all book names)
    'Description		: Returns a collection of book names
    '========================================================================================================
    Public Function GetAllBookNames(ByVal sProductName As String) As Collection

        Dim objBookNameNodeList As System.Xml.XmlNodeList
        Dim iCount As Integer
        Dim i As Short
        Dim sKBTOCFile As String

        Dim colBookName As Collection

        Dim objDOMDocument As System.Xml.XmlDocument

        Try
            objDOMDocument = New System.Xml.XmlDocument


            sKBTOCFile = GetKB_TOCFilePath(sProductName)


            Try
                objDOMDocument.Load(sKBTOCFile)
            Catch excp As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CRepositoryStructure::GetAllBookNames ()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sKBTOCFile)
            End Try

            ' GetElementsByTagName matches Book_Name elements anywhere in the document, in
            ' document order, not only those under KB_Books.
            objBookNameNodeList = objDOMDocument.GetElementsByTagName("Book_Name")

            colBookName = New Collection

            iCount = objBookNameNodeList.Count
            ' When the loop completes, i holds iCount. With three names i ends at 3, and with none
            ' the loop body never runs and i stays 0.
            For i = 0 To iCount - 1

                colBookName.Add(objBookNameNodeList.Item(i).InnerText)

            Next i

            ' This test is therefore true only when at least one name was found. Otherwise the
            ' function returns Nothing.
            If i > 0 Then
                GetAllBookNames = colBookName
            End If

        Catch excp As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = excp.Message
            gstrMsg = GetResString(gERRNUM_GET_KB_TOC) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Critical Or MsgBoxStyle.OKOnly, "KB Utilities - CRepositoryStructure::GetAllBookNames()")
        End Try

    End Function


    '========================================================================================================
    'Function Name		: GetKBTOCData
    'Function Type		: String
    'Input				: String (XPath), String (Product Name), String (Book Acronym)
    'Output				: String (node data)
    'Description		: Gets the data from KB TOC for a given book or the KB
    '========================================================================================================
    Public Function GetKBTOCData(ByVal sXPath As String, ByVal sProductName As String, ByVal sBookAcro As String) As String
        Dim objNode As System.Xml.XmlNode
        Dim objSubNode As System.Xml.XmlNode

        Dim nPos1 As Short
        Dim nPos2 As Short
        Dim objDOMDocument As System.Xml.XmlDocument
        Dim sKBTOCFile As String
        Dim sKB_BooksXPath As String
        Dim sNode As String

        Try

            GetKBTOCData = Nothing

            objDOMDocument = New System.Xml.XmlDocument

            sKBTOCFile = GetKB_TOCFilePath(sProductName)

            Try
                objDOMDocument.Load(sKBTOCFile)
            Catch excp As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CRepositoryStructure::GetKBTOCData ()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sKBTOCFile)
            End Try


            ' InStr is 1-based and returns 0 when the text is absent. Any XPath containing
            ' "KB_Books" is treated as a per-book query.
            nPos1 = InStr(sXPath, "KB_Books", CompareMethod.Binary)
            nPos2 = InStr(sXPath, "Book/", CompareMethod.Binary)

            If nPos1 > 0 Then
                ' Whatever the caller wrote before "Book/" is replaced by this acronym-filtered
                ' Book, so the caller's own predicates on Book have no effect.
                sKB_BooksXPath = "KB_Master/KB_Books/" & "Book" & "[" & "Book_Acro " & "=" & "'" & _
                    sBookAcro & "'" & "]"
                objNode = objDOMDocument.SelectSingleNode(sKB_BooksXPath)
                ' This keeps the text after the first "Book/". For
                ' "KB_Master/KB_Books/Book/Book_Folder" (35 characters), "Book/" is found at 20,
                ' and Right(35 - 20 - 5 + 1 = 11) gives "Book_Folder". "KB_Books/" is not matched
                ' because "Books" continues past "Book".
                sNode = Right(sXPath, Len(sXPath) - nPos2 - Len("Book/") + 1)
                ' An acronym with no Book gives Nothing.
                If objNode Is Nothing Then Exit Try
                ' The remainder is evaluated relative to the Book element. A Book without that
                ' child leaves the result as Nothing.
                objSubNode = objNode.SelectSingleNode(sNode)
                If Not objSubNode Is Nothing Then
                    GetKBTOCData = objSubNode.InnerText
                End If
            Else
                ' XPaths without "KB_Books", such as KB-level settings, are evaluated from the
                ' document root as given, and sBookAcro is ignored.
                objNode = objDOMDocument.SelectSingleNode(sXPath)
                If Not objNode Is Nothing Then
                    GetKBTOCData = objNode.InnerText
                End If
            End If

        Catch excp As Exception
            ' Errors are reported here and not re-raised, so callers receive Nothing just as they
            ' would for a missing node.
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = GetResString(gERRNUM_GET_KB_TOC) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation, "KB Utilities - CRepositoryStructure::GetKBTOCData()")
        End Try

    End Function


    '========================================================================================================
    'Function Name		: GetBookData
    'Function Type      : String
    'Input				: String (XPath), String (Product Name), String (Book Acronym)
    'Output				: String
    'Description		: Returns the book data from the book file for the requested XPath
    '========================================================================================================

    Public Function GetBookData(ByVal sXPath As String, ByVal sProductName As String, _
                        ByVal sBookAcro As String) As String
        Dim objNode As System.Xml.XmlNode
        Dim sBookFile As String
        Dim sBookName As String
        Dim objDOMDocument As System.Xml.XmlDocument

        Try

            GetBookData = Nothing

            objDOMDocument = New System.Xml.XmlDocument

            ' The path depends on the TOC's Book_Folder and Book_File for this acronym, so a TOC
            ' edit changes which file is read.
            sBookFile = GetBook_FilePath(sProductName, sBookAcro)

            ' The check is case-insensitive, so "abc.XML" qualifies. A non-XML book file, or an
            ' unknown acronym, takes the Else branch instead.
            If StrComp(Right(sBookFile, 4), ".xml", CompareMethod.Text) = 0 Then

                Try
                    objDOMDocument.Load(sBookFile)
                Catch excp As Exception
                    Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CRepositoryStructure::GetBookData ()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sBookFile)
                End Try

                ' sXPath is evaluated against the book file's own root, not against the TOC.
                objNode = objDOMDocument.SelectSingleNode(sXPath)

                If Not objNode Is Nothing Then
                    GetBookData = objNode.InnerText
                End If

            Else

                ' For non-XML books the requested XPath is ignored, and the book's Book_Name from
                ' the TOC is returned instead.
                sBookName = GetKBTOCData("KB_Master/KB_Books/Book/Book_Name", sProductName, sBookAcro)
                GetBookData = sBookName

            End If

        Catch excp As Exception
            ' This handler does not set glngErrorNumber, and it reports with the GET_BOOK_ACRO
            ' resource text. The function returns Nothing.
            gstrErrorMessage = excp.Message
            gstrMsg = GetResString(gERRNUM_GET_BOOK_ACRO)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Critical Or MsgBoxStyle.OKOnly, "KB Utilities - CRepositoryStructure::GetBookData()")
        End Try

    End Function

    '========================================================================================================
    'Function Name		: UpdateKBTOCData 
    'Function Type		: Boolean (true if updated; false if it fails)
    'Input				: String (XPath), String (Product Name), String (Book Acronym),
    '                     String (Old Data), String (New Data)
    'Output				: None
    'Description		: This function updates the KB_TOC for the given XPath
    '========================================================================================================

    Public Function UpdateKBTOCData(ByVal sXPath As String, ByVal sProductName As String, _
                        ByVal sBookAcro As String, ByVal sOldData As String, _
                        ByVal sNewData As String) As Boolean

        Dim nPos2 As Short
        Dim nPos1 As Short
        Dim sTemp As String
        Dim objNode As System.Xml.XmlNode
        Dim objSubNodeList As System.Xml.XmlNodeList
        Dim objSubNode As System.Xml.XmlNode
        Dim iCount As Short
        Dim i As Short
        Dim objDOMDocument As System.Xml.XmlDocument
        Dim sKBTOCFile As String
        Dim sNode As String

        Try
            UpdateKBTOCData = False
            objDOMDocument = New System.Xml.XmlDocument

            sKBTOCFile = GetKB_TOCFilePath(sProductName)

            Try
                objDOMDocument.Load(sKBTOCFile)
            Catch excp As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CRepositoryStructure::UpdateKBTOCData()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sKBTOCFile)
            End Try

            sTemp = "KB_Master/KB_Books/Book[Book_Acro='" & sBookAcro & "']"
            ' If no Book has this acronym, nothing is changed or saved, and the function returns
            ' False.
            objNode = objDOMDocument.SelectSingleNode(sTemp)
            ' Only the last step of sXPath matters. For "KB_Master/KB_Books/Book/Book_Name", the
            ' last "/" is at 24 of 33 characters, and Right(9) gives "Book_Name".
            nPos1 = InStrRev(sXPath, "/", , CompareMethod.Binary)
            sNode = Right(sXPath, Len(sXPath) - nPos1)

            If Not objNode Is Nothing Then
                ' For ordinary fields, the first direct child of the Book with that element name
                ' is overwritten, and sOldData is not used. Book_Category is handled separately
                ' because a Book can hold several of them.
                If sNode <> "Book_Category" Then
                    For Each objSubNode In objNode.ChildNodes
                        sTemp = objSubNode.Name
                        If sTemp = sNode Then
                            objSubNode.InnerText = sNewData
                            UpdateKBTOCData = True
                            Exit For
                        End If
                    Next
                Else
                    objSubNodeList = objNode.SelectNodes("Book_Categories/Book_Category")
                    For i = 0 To objSubNodeList.Count - 1
                        ' Only the first category whose text equals sOldData exactly is renamed.
                        ' If none matches, the result stays False.
                        If objSubNodeList.Item(i).InnerText = sOldData Then
                            objSubNodeList.Item(i).InnerText = sNewData
                            UpdateKBTOCData = True
                            Exit For
                        End If
                    Next i
                End If
                ' The file is saved whenever the Book exists, even when nothing matched. The True
                ' or False result tells the caller whether a value changed.
                objDOMDocument.Save(sKBTOCFile)
            End If

        Catch excp As Exception
            ' On any failure the message is shown and False is returned. Whether the file was
            ' saved depends on how far the method got.
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = GetResString(gERRNUM_SET_KB_TOC) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.OKOnly + MsgBoxStyle.Critical, "KB Utilities - CRepositoryStructure::UpdateKBTOCData()")
            'M004 warning level changed to error
        End Try


    End Function

    '========================================================================================================
    'Function Name		: AddBookUnderCategory 
    'Function Type		: N/A
    'Input				: String (BookAcro), String(Category Name), String(Product Name)
    'Output				: None 
    'Description		: This function addes a book under a given category
    '========================================================================================================

    Public Sub AddBookUnderCategory(ByVal sBookAcro As String, ByVal sCategoryName As String, ByVal sProductName As String)

        Dim sTmp As String
        Dim objParentNode As System.Xml.XmlNode
        Dim objNewNode As System.Xml.XmlElement
        Dim objSubSubNode As System.Xml.XmlNode
        Dim objDOMDocument As System.Xml.XmlDocument
        Dim sKBTOCFile As String

        Try

            sKBTOCFile = GetKB_TOCFilePath(sProductName)
            objDOMDocument = New System.Xml.XmlDocument

            Try
                objDOMDocument.Load(sKBTOCFile)
            Catch excp As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CRepositoryStructure::AddBookUnderCategory()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sKBTOCFile)
            End Try

            ' The KB-wide category list is updated first, so every category a Book uses also
            ' appears under KB_Categories.
            objParentNode = objDOMDocument.SelectSingleNode("KB_Master/KB/KB_Categories")

            ' The predicate [.='name'] matches a KB_Category by its text. A category already
            ' listed is not added again, so repeated calls stay idempotent.
            sTmp = "KB_Category" & "[.='" & sCategoryName & "']"

            objSubSubNode = objParentNode.SelectSingleNode(sTmp)
            If objSubSubNode Is Nothing Then
                objNewNode = objDOMDocument.CreateElement("KB_Category")

                objNewNode.InnerText = sCategoryName
                objParentNode.AppendChild(objNewNode)

            End If

            ' If the Book or its Book_Categories element is missing, objParentNode is Nothing. The
            ' next SelectSingleNode then throws, and the Catch reports it.
            sTmp = "KB_Master/KB_Books/Book[Book_Acro='" & sBookAcro & "']" & "/" & "Book_Categories"

            objParentNode = objDOMDocument.SelectSingleNode(sTmp)

            ' The space before the predicate is allowed in XPath and does not change the match.
            sTmp = "Book_Category" & " [.='" & sCategoryName & "']"

            objSubSubNode = objParentNode.SelectSingleNode(sTmp)
            If objSubSubNode Is Nothing Then
                objNewNode = objDOMDocument.CreateElement("Book_Category")

                objNewNode.InnerText = sCategoryName
                objParentNode.AppendChild(objNewNode)

            End If


            ' Both additions are saved in this one Save. A failure at the Book step therefore
            ' leaves the file on disk untouched, including the KB-level addition.
            objDOMDocument.Save(sKBTOCFile)

        Catch excp As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = GetResString(gERRNUM_SET_KB_TOC) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.OKOnly + MsgBoxStyle.Critical, "KB Utilities - CRepositoryStructure::AddBookUnderCategory()")
            'M004 warning level changed to error
        End Try


    End Sub


    '========================================================================================================
    'Function Name		: DeleteBookFromCategory 
    'Function Type		: N/A
    'Input				: String (BookAcro), String (Category Name), String(Product Name)
    'Output				: None
    'Description		: This function deletes a book under a given category
    '========================================================================================================

    Public Sub DeleteBookFromCategory(ByVal sBookAcro As String, ByVal sCategoryName As String, ByVal sProductName As String)

        Dim sTmp As String
        Dim objParentNode As System.Xml.XmlNode
        Dim objSubSubNode As System.Xml.XmlNode
        Dim objSubSubNodeList As System.Xml.XmlNodeList
        Dim objDOMDocument As System.Xml.XmlDocument
        Dim sKBTOCFile As String

        Try
            sKBTOCFile = GetKB_TOCFilePath(sProductName)

            objDOMDocument = New System.Xml.XmlDocument

            Try
                objDOMDocument.Load(sKBTOCFile)
            Catch excp As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CRepositoryStructure::DeleteBookFromCategory()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sKBTOCFile)
            End Try

            sTmp = "KB_Master/KB_Books/Book[Book_Acro='" & sBookAcro & "']" & "/" & "Book_Categories"

            objParentNode = objDOMDocument.SelectSingleNode(sTmp)

            sTmp = "Book_Category" & "[.='" & sCategoryName & "']"

            ' If the Book or its Book_Categories element is missing, objParentNode is Nothing and
            ' this call throws into the Catch.
            objSubSubNode = objParentNode.SelectSingleNode(sTmp)
            If Not objSubSubNode Is Nothing Then
                objParentNode.RemoveChild(objSubSubNode)
                ' The removal from the Book is saved at once, before the KB-wide cleanup, so it
                ' persists even if a later step fails.
                objDOMDocument.Save(sKBTOCFile)
            End If

            ' This selects the Book_Categories of any Book that still lists the category. The
            ' in-memory document already lacks the entry removed above.
            sTmp = "KB_Master/KB_Books/Book/" & "Book_Categories" & "[" & "Book_Category" & "='" & sCategoryName & "']"
            objSubSubNodeList = objDOMDocument.SelectNodes(sTmp)
            ' The category is dropped from the KB-wide list only when no Book uses it any more,
            ' which keeps that list a superset of the Book categories.
            If objSubSubNodeList.Count = 0 Then
                objParentNode = objDOMDocument.SelectSingleNode("KB_Master/KB/KB_Categories")
                sTmp = "KB_Category" & "[.='" & sCategoryName & "']"
                objSubSubNode = objParentNode.SelectSingleNode(sTmp)
                If Not objSubSubNode Is Nothing Then
                    objParentNode.RemoveChild(objSubSubNode)
                End If
            End If

            ' This second save persists the KB-level removal. When nothing changed, the file is
            ' saved again as it is.
            objDOMDocument.Save(sKBTOCFile)

        Catch excp As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = GetResString(gERRNUM_SET_KB_TOC) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.OKOnly + MsgBoxStyle.Critical, "KB Utilities - CRepositoryStructure::DeleteBookFromCategory()")
            'M004 warning level changed to error
        End Try


    End Sub


    '========================================================================================================
    'Function Name		: GetBookRank
    'Function Type		: String
    'Input				: String (Project Name), String (Book Name)
    'Output				: None
    'Description		: This function returns the book rank for the given bookname 
    '========================================================================================================

    Public Function GetBookRank(ByVal sProjectName As String, ByVal sBookName As String) As String

        Dim objNode As System.Xml.XmlNode
        Dim sKBTOCFile As String
        Dim objDOMDocument As System.Xml.XmlDocument

        ' These steps sit outside any Try, so a path error or the file-not-found error raised
        ' below goes to the caller instead of a message box.
        sKBTOCFile = GetKB_TOCFilePath(sProjectName)

        ' XmlDataDocument derives from XmlDocument, so it loads and queries the same way here.
        objDOMDocument = New System.Xml.XmlDataDocument

        Try
            objDOMDocument.Load(sKBTOCFile)
        Catch excp As Exception
            Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CRepositoryStructure::GetBookRank()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sKBTOCFile)
        End Try

        Try
            'M004 added book name validation for xml special character
            sBookName = ReplaceSpecCharToXMLChar(sBookName)
            ' The book name is matched between double quotes against Book_Name, not Book_Acro.
            objNode = objDOMDocument.SelectSingleNode("KB_Master/KB_Books/Book[" & "Book_Name" & _
                "=" & DQUOTE & sBookName & DQUOTE & "]/" & "Book_Rank")

            If objNode Is Nothing Then
                ' A missing Book or Book_Rank gives the fixed rank "500" instead of Nothing, so
                ' callers always get a value when the lookup itself succeeds.
                GetBookRank = "500"
            Else
                GetBookRank = objNode.InnerText
            End If

        Catch excp As Exception
            ' Only errors from the query are reported here. The function then returns Nothing.
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = CStr(glngErrorNumber) & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.OKOnly + MsgBoxStyle.Critical, "KB Utilities - CRepositoryStructure::GetBookRank()")
            'M004 warning level changed to error
        End Try

    End Function
    'Continuous feed. Start
    Public Function GetFolderName(ByVal sProductName As String, ByVal sBookAcro As String) As String
        ' ****************************************************************
        ' Name of Procedure: GetFolderName
        ' Procedure Type	   : Function
        ' Description		  :This procedure 
        '					          Return the folder name of the book
        '                   Based on the product name and Book Acro of the book                    
        ' ****************************************************************
        ' Revision History
        ' Modification date : 1/20/2003
        ' Modifications     : Create a Function procedures. 
        ' ****************************************************************

        Try
            Dim objDOMDocument As System.Xml.XmlDocument
            Dim objKBContentRepo As CKBContentRepositories
            Dim strXpath As String
            Dim sKBReposPath = ""
            Dim Node As System.Xml.XmlNode
            objDOMDocument = New System.Xml.XmlDocument
            objKBContentRepo = New CKBContentRepositories
            sKBReposPath = GetKB_TOCFilePath(sProductName)
            ' The load is not wrapped separately, so a missing file goes straight to the Catch,
            ' which shows the exception text and returns Nothing.
            objDOMDocument.Load(sKBReposPath)
            ' The acronym is matched between double quotes against Book_Acro.
            strXpath = "KB_Master/KB_Books/Book[" & "Book_Acro" & "=" & DQUOTE & sBookAcro & DQUOTE & "]/" & _
                  "Book_Folder"
            Node = objDOMDocument.SelectSingleNode(strXpath)
            If Node Is Nothing Then
                GetFolderName = Nothing
            Else
                ' Surrounding spaces in Book_Folder are trimmed. An unknown acronym returns
                ' Nothing.
                GetFolderName = Trim(Node.InnerText)
            End If

        Catch excp As Exception
            gstrMsg = excp.Message
            MsgBox(gstrMsg, MsgBoxStyle.OKOnly + MsgBoxStyle.Critical, "KB Utilities - CRepositoryStructure::GetFolderName()")
            'M004 warning level changed to error
        End Try
    End Function
    Public Function GetAbsFilepath(ByVal sProductName As String, ByVal sBookFile As String) As String
        ' ****************************************************************
        ' Name of Procedure: GetAbsFilepath
        ' Procedure Type	   : Function
        ' Description		  :This procedure 
        '					          Return the folder name of the bookfile
        '                   Based on the product name and bookfile                    
        ' ****************************************************************
        ' Revision History
        ' Modification date : 1/20/2003
        ' Modifications     : Create a Function procedures. 
        ' ****************************************************************

        Try
            Dim strFolder As String
            ' The folder is that of the book whose Book_File is the given file.
            For Each sBookAcro As String In GetAllBookAcros(sProductName)
                ' Each iteration calls GetKBTOCData, which reloads the TOC. The comparison ignores
                ' case, and there is no Exit For, so if several Books share the file name, the
                ' last one wins.
                If StrComp(GetKBTOCData("KB_Master/KB_Books/Book/Book_File", sProductName, sBookAcro), sBookFile, CompareMethod.Text) = 0 Then strFolder = GetFolderName(sProductName, sBookAcro)
            Next
            ' StrComp treats Nothing as an empty string, so this test passes only when a folder
            ' was found and is non-empty.
            If StrComp(strFolder, Nothing) <> 0 Then
                ' The result is the book's Book_Folder joined to the file name, without the KB
                ' location. For example, "Books\ABC" and "abc.xml" give "Books\ABC\abc.xml".
                GetAbsFilepath = System.IO.Path.Combine(strFolder, sBookFile)
            Else
                GetAbsFilepath = Nothing
            End If


        Catch excp As Exception
            gstrMsg = excp.Message
            MsgBox(gstrMsg, MsgBoxStyle.OKOnly + MsgBoxStyle.Critical, "KB Utilities - CRepositoryStructure::GetAbsFilepath()")
            'M004 warning level changed to error
        End Try
    End Function

    Public Function GetAllBookAcros(ByVal strProjectName) As String()
        ' ****************************************************************
        ' Name of Procedure: GetAllBookAcros
        ' Procedure Type	   : Function
        ' Description		  :This procedure 
        '					          Return all books in the repository                 
        ' ****************************************************************
        ' Revision History
        ' Modification date : 1/20/2003
        ' Modifications     : Create a Function procedures. 
        ' ****************************************************************


        Try
            Dim objDOMDocument As System.Xml.XmlDocument
            Dim sKB_TOC As String
            Dim objNodeList As System.Xml.XmlNodeList
            Dim objRepositoryStruct As CRepositoryStructure
            Dim objRegistry As CRegistry
            Dim i As Short
            Dim sAllBookAcros() As String

            objRegistry = New CRegistry
            ' The path comes from the registry's KB server instead of GetKB_TOCFilePath. No
            ' separator is added after GetKBServer's value, and "Docs\" plus the project name come
            ' next.
            sKB_TOC = objRegistry.GetKBServer() & "Docs\" & strProjectName & "\KB_Toc.xml"
            objDOMDocument = New System.Xml.XmlDocument
            objDOMDocument.Load(sKB_TOC)
            ' Every Book_Acro element in the document is collected in document order, wherever it
            ' appears.
            objNodeList = objDOMDocument.GetElementsByTagName("Book_Acro")
            ' With no Book_Acro elements, this becomes a zero-length array, and the method returns
            ' it instead of Nothing.
            ReDim sAllBookAcros(0 To objNodeList.Count - 1)

            For i = 0 To objNodeList.Count - 1
                sAllBookAcros(i) = objNodeList.Item(i).InnerText
            Next i
            GetAllBookAcros = sAllBookAcros
        Catch excp As Exception
            ' On failure the message is shown and Nothing is returned. GetAbsFilepath's loop over
            ' that Nothing then throws into its own Catch.
            MsgBox(excp.Message, MsgBoxStyle.OKOnly + MsgBoxStyle.Critical, "KB Utilities - CRepositoryStructure::GetAllBookAcros()")
            'M004 warning level changed to error
        End Try
    End Function
    'Continuous feed. End


    '********************************************************************************
    'Function Name:		    MergeLinkIDFiles
    'Function Type:		    N/A
    'Input Parameter:	    strMainLinkIDFile - Path of the main LinkID file
    '				                        strSubLinkIDFile - Path of the LinkID file to merge
    'Output Parameter:	    N/A (logicl error if failed)
    'Description:		    Merge LinkID.xml file into parent docs folder
    '*******************************************************************************
    Public Sub MergeLinkIDFiles(ByVal strMainLinkIDFile As String, ByVal strSubLinkIDFile As String)

        Dim objDOMDocument As System.Xml.XmlDocument

        Dim objRootNode As System.Xml.XmlNode
        Dim objIBDParentNode As System.Xml.XmlNode
        Dim objNewNode As System.Xml.XmlNode
        Dim objIBSParentNode As System.Xml.XmlNode
        Dim objIBDNodeList As System.Xml.XmlNodeList
        Dim i As Integer
        Dim blnUserExists As Boolean
        Dim objSubDOMDocument As System.Xml.XmlDocument
        Dim objIBSNodeList As System.Xml.XmlNodeList


        Try
            blnUserExists = False
            objDOMDocument = New System.Xml.XmlDocument

            ' If neither file exists, there is nothing to merge.
            If (System.IO.File.Exists(strMainLinkIDFile) = False And System.IO.File.Exists(strSubLinkIDFile) = False) Then
                Exit Sub
            End If

            If (System.IO.File.Exists(strMainLinkIDFile) = False And System.IO.File.Exists(strSubLinkIDFile) = True) Then
                ' If only the sub file exists, it becomes the main file whole, with overwrite
                ' allowed.
                System.IO.File.Copy(strSubLinkIDFile, strMainLinkIDFile, True)
            ElseIf (System.IO.File.Exists(strMainLinkIDFile) = True And System.IO.File.Exists(strSubLinkIDFile) = False) Then
                ' If only the main file exists, it is left unchanged.
                Exit Sub
            Else

                objDOMDocument.Load(strMainLinkIDFile)

                objRootNode = objDOMDocument.SelectSingleNode("LINKS")
                ' The main file is expected to have LINKS/IBD. If it is missing, this is Nothing,
                ' and the first append throws into the Catch.
                objIBDParentNode = objDOMDocument.SelectSingleNode("LINKS/IBD")
                objIBSParentNode = objDOMDocument.SelectSingleNode("LINKS/IBS")

                If objIBSParentNode Is Nothing Then
                    ' A missing IBS section is created detached, and it is attached below only if
                    ' the sub file supplies at least one USER.
                    objIBSParentNode = objDOMDocument.CreateElement("IBS")
                End If

                objSubDOMDocument = New System.Xml.XmlDocument
                objSubDOMDocument.Load(strSubLinkIDFile)

                objIBDNodeList = objSubDOMDocument.SelectNodes("LINKS/IBD/ID")

                For i = 0 To objIBDNodeList.Count - 1
                    ' ImportNode with deep=True copies each ID with its content into the main
                    ' document, because nodes cannot be appended across documents. Existing IDs
                    ' are not checked, so merging the same file twice appends its entries twice.
                    objNewNode = objDOMDocument.ImportNode(objIBDNodeList(i), True)
                    objIBDParentNode.AppendChild(objNewNode)
                Next i

                ' Appending a node that is already in the tree moves it, so IBD ends up as the
                ' last child of LINKS.
                objRootNode.AppendChild(objIBDParentNode)

                objIBDNodeList = Nothing


                ' USER entries are imported the same way, deep and without any duplicate check.
                objIBSNodeList = objSubDOMDocument.SelectNodes("LINKS/IBS/USER")

                For i = 0 To objIBSNodeList.Count - 1
                    objNewNode = objDOMDocument.ImportNode(objIBSNodeList(i), True)
                    objIBSParentNode.AppendChild(objNewNode)
                    blnUserExists = True
                Next i

                If blnUserExists = True Then
                    ' When IBS already existed, this moves it to the end of LINKS. When it was
                    ' newly created, this is the point where it first joins the document.
                    objRootNode.AppendChild(objIBSParentNode)
                End If

                ' The merged result overwrites the main file, and the sub file is left as it was.
                objDOMDocument.Save(strMainLinkIDFile)

            End If

            Exit Sub
        Catch excp As Exception
            MsgBox(excp.Message, MsgBoxStyle.OKOnly + MsgBoxStyle.Critical, "KB Utilities - CRepositoryStructure::MergeLinkIDFiles()")
            'M004 warning level changed to error
        End Try
    End Sub

    '********************************************************************************
    'Function Name:		    GenerateXMLHeader
    'Function Type:		    N/A
    'Input Parameter:	    strFilePath
    '                       strFileType
    '                       strRootElement
    'Output Parameter:	    N/A (logicl error if failed)
    'Description:		    Create all the basic required attributes for a 
    '                       RTF to XML file
    '*******************************************************************************
    Public Sub GenerateXMLHeader(ByVal strFilePath As String, ByVal strFileType As String, ByVal strRootElement As String)
        Dim objDOMWriter As Interop.MSXML2.MXXMLWriter
        Dim objFSO As Interop.Scripting.FileSystemObject
        Dim objFile As Interop.Scripting.TextStream
        Dim objSAXContentHandler As Interop.MSXML2.IVBSAXContentHandler
        Try
            objDOMWriter = New Interop.MSXML2.MXXMLWriter

            objFSO = New Interop.Scripting.FileSystemObject

            ' The arguments are overwrite and Unicode, so an existing file is replaced and the
            ' text is written as UTF-16, matching the declaration below.
            objFile = objFSO.CreateTextFile(strFilePath, True, True)
            ' The declaration is written by hand so that the fixed comment block can follow it
            ' before any element.
            objFile.WriteLine("<?xml version=" & DQUOTE & "1.0" & DQUOTE & " encoding=" & DQUOTE & "UTF-16" & DQUOTE & " ?>")
            objFile.WriteLine("<!-- Example Corp, Industrial Control")
            objFile.WriteLine("    Experion PKS Development Engineering-Engineering Tools")
            objFile.WriteLine("    PST Knowledge Builder " & strFileType)
            ' The comment block records the file type and the current date.
            objFile.WriteLine("    " & Today)
            objFile.WriteLine("    Version 0.1 ")
            objFile.WriteLine("    Information 'kb-support@company.example' -->")

            objDOMWriter.indent = True
            ' The writer must not add its own declaration, or the file would get a second one
            ' after the comment.
            objDOMWriter.omitXMLDeclaration = True

            ' The writer is used through its SAX content-handler interface. A start and an end
            ' with no namespace and no attributes produce an empty root element named
            ' strRootElement.
            objSAXContentHandler = objDOMWriter
            objSAXContentHandler.startDocument()
            objSAXContentHandler.startElement("", "", strRootElement, Nothing)
            objSAXContentHandler.endElement("", "", strRootElement)

            ' The writer's output text, which holds only the root element, is appended after the
            ' header, and the file is closed.
            objFile.Write(objDOMWriter.output)
            objFile.Close()

            Exit Sub
        Catch excp As Exception
            MsgBox("KB_Utilities - Utilities::GenerateXMLHeader" & excp.Message)
        End Try

    End Sub

End Class
