Option Strict Off
Option Explicit On

Imports System.Xml

Module DataReposityConstants

    '==================================================================================
    '   Purpose:    Contains all constants for Data Retrieval of the KB Tools part
    '               It also contains some methods use for data retrieval purpose.
    '==================================================================================

    'Filename constants
    Public Const gDRCKB_SELECTION_FILE As String = "KB_Selection.xml"
    Public Const gDRC_KBS_KBNODE As String = "KB"
    Public Const gDRC_KBS_BOOKNAMETAG As String = "KB_Name"
    Public Const gDRC_KBS_LOCATIONTAG As String = "KB_Location"
    Public Const gDRC_KBS_ADD_DATE As String = "AddDate"
    Public Const gDRC_KBS_KBACRO As String = "KB_Acro"
    Public Const gDRC_KBS_RANK As String = "Rank"

    Public Const gDRC_KB_LINKID_FILE As String = "KB_LinkID.xml"
    '+++ VRS 3.0
    Public Const gDRC_BOOKSET_FAVORITES As String = "Favorites"
    Public Const gDRC_BOOKSET_KBTOOLS As String = "Knowledge Builder" 'VRS 4.0
    Public Const gDRC_DOCS_DIR As String = "Docs"
    '--- VRS 3.0
    Public Const gDRCKB_TOC_FILENAME As String = "KB_TOC.xml" 'VRS 4.0

    '.. Node names of KB_TOC.xml
    Public Const gDRC_KBTOC_KBBOOKS As String = "KB_Books"
    Public Const gDRC_KBTOC_KBCATEGORY As String = "KB_Category" 'VRS 5.0 Gen-8
    '.. Retrieve Book Nodes
    Public Const gDRC_KBTOC_BOOK As String = "Book/"

    '20 ++ VRS 5.0 GEN
    'Get the book name which contains selected category
    Public Const gDRC_KBTOC_CATEGORY As String = "Book_Category" 'TIR 3076
    Public Const gDRC_KBTOC_CATEGORIES_NAME As String = "Book_Categories" 'TPJ 2711
    Public Const gDRC_KBTOC_CATEGORIES As String = "Book_Categories/Book_Category" 'TIR 3076
    Public Const gDRC_KBTOC_KB_CATEGORIES As String = "KB_Master/KB/KB_Categories" 'TPJ 2711
    Public Const gDRC_KBTOC_BOOK_CATEGORIES As String = "KB_Master/KB_Books/Book/Book_Categories" 'TPJ 2711
    Public Const gDRC_KBTOC_BOOKS As String = "KB_Master/KB_Books" 'Gen-16
    Public Const gDRC_KBTOC_BOOK_NAME As String = "Book_Name" 'Gen-7
    '20 -- VRS 5.0 GEN

    ' Get the array of file path in KB_TOC.xml
    Public Const gDRC_KBTOC_BOOK_FILE As String = "Book_File"
    Public Const gDRC_KBTOC_BOOK_ACRO As String = "Book_Acro"   'VRS 5.0 GEN-13
    Public Const gDRC_KBTOC_BOOK_FOLDER As String = "Book_Folder"
    Public Const gDRC_KBTOC_BOOK_TYPENAME As String = "type"
    Public Const gDRC_KBTOC_BOOK_LEVELNAME As String = "level"

    '-- VRS 2.0
    Public Const gDRC_BOOK_FLINK As String = "FLinkValue"       'VRS 2.0

    '2 ++ VRS 5.0 GEN
    Public Const gDRC_KBTOC_FOLDER_PATH As String = "KB_Master/KB_Books/Book/Book_Folder"      'TIR 2978
    Public Const gDRC_KBTOC_FILE_PATH As String = "KB_Master/KB_Books/Book/Book_File"          'TIR 2978
    Public Const gDRC_BOOK_NAME As String = "KB_Master/KB_Books/Book/Book_Name"
    '2 -- VRS 5.0 GEN

    Public Const gDRC_BOOK_NAME_PREFIX As String = "Book_" 'VRS 5.0 Gen-8

    '=================== Node Names in Book_Master.xml ==========================
    Public Const gDRC_BOOK_MASTER As String = "Book_Master"
    Public Const gDRC_BOOK As String = "Book"
    Public Const gDRC_BOOK_HEADINGS As String = "Book_Headings"
    Public Const gDRC_BOOK_PATH As String = "Book_Path"
    Public Const gDRC_BOOK_BUILD_DATE As String = "Book_Build_Date"
    Public Const gDRC_BOOK_CATEGORY As String = "Category" 'Gen-7
    Public Const gDRC_BOOK_ID As String = "id"
    Public Const gDRC_BOOK_KEY As String = "Book_Key"
    Public Const gDRC_BOOK_HNAME As String = "HName"
    Public Const gDRC_BOOK_HFILE As String = "HFile"
    Public Const gDRC_BOOK_HEADING As String = "Heading"
    Public Const gDRC_BOOK_HEADING_H1 As String = "H1"
    Public Const gDRC_BOOK_HEADING_H2 As String = "H2"
    Public Const gDRC_BOOK_HEADING_H3 As String = "H3"
    Public Const gDRC_BOOK_HEADING_H4 As String = "H4"

    'Constants
    Public Const gSPACE As String = " "

    Public Const gDRC_KB_FAVORITIES_FOLDER As String = "KB_Favorites"
    Public Const gDRC_MY_FAVORITES As String = "My Favorites"
    Public Const gDRC_KB_FAVORITES_DOCS_FOLDER As String = "Docs"
    Public Const gDRC_KB_FAVORITES_BOOKFAV_NAME As String = "Book_Fav"
    ''' <summary>
    ''' Prefix of every favourite acro. GetNewAcro strips its length from each acro and reads
    ''' the rest as a number.
    ''' </summary>
    Public Const gDRC_KB_FAVORITES_FAV_NAME As String = "Fav"
    ''' <summary>
    ''' Splits full links in SplitFullLink and marks the file extension in GenerateBookNode and
    ''' GenerateElement.
    ''' </summary>
    Public Const gDRC_GENERAL_SPLITTER As String = "."
    ''' <summary>
    ''' Separates the book acro from the heading names in the node location read by GetLocation.
    ''' </summary>
    Public Const gDRC_NEW_DELIMETER As String = "@kb@"    'TIR 2935
    Public Const gDRC_DEFAULT_RANK As String = "500"

    ' pathname entities
    Public Const gsXML_AMP As String = "&amp;"
    Public Const gsXML_LT As String = "&lt;"
    Public Const gsXML_GT As String = "&gt;"
    Public Const gsXML_QUOTE As String = "&quot;"
    Public Const gsXML_APOS As String = "&apos;"
    Public Const gsAMP As String = "&"
    Public Const gsLT As String = "<"
    Public Const gsGT As String = ">"
    Public Const gsQUOTE As String = """"
    Public Const gsAPOS As String = "'"

    'For VRS 6.0
    Public Const gDRC_FULL_LINKTYPE As String = "FullLink"
    ''' <summary>
    ''' Highest slot index SplitFullLink fills. Parts past it are joined into this slot.
    ''' </summary>
    Public Const gDRC_NUMBER_OF_ELEMENTS As Integer = 4

    'Commonn Word Check Array index for Book service
    Public Const gDRC_KBTOOLS As String = "Knowledge Builder Tools"

    'Used for retrieving the dpi font value
    Public Const gDRC_DPIFONT_SETTING As String = "SOFTWARE\Microsoft\Windows NT\CurrentVersion\FontDPI"
    Public Const gDRC_LOGPIXELS As String = "LogPixels"
    Public Const gDRC_STANDARD_DPI_VALUE As Integer = 96

    '20 -- VRS 4.0

    '************Begin Special Console Reserved Character
    '******* This following ASC special character was used for 3 purposes 01/21/01
    Public Const gGN_HTMSPECIALCHAR_START As String = "&#"
    Public Const gGN_HTMSPECIALCHAR_END As String = ";"
    ''' <summary>
    ''' Exclusive bounds, so the values between them are the ASCII digits 48 to 57.
    ''' </summary>
    Public Const gGN_ASC_INT_START As Short = 47    ' / forward slash
    Public Const gGN_ASC_INT_END As Short = 58      ': colon
    ''' <summary>
    ''' Exclusive bounds. ReplaceSpecCharToXMLChar keeps characters with codes 30 to 126 and turns
    ''' the rest into numeric references.
    ''' </summary>
    Public Const gGN_ASCVALIDCHAR_START As Short = 29     'VRS 6.0
    Public Const gGN_ASCVALIDCHAR_END As Short = 127      'VRS 6.0


    '********************************************************************************
    'Description:   This function replaces any special characters to xml characters
    'Parameters:    sFullName - this variable specifies the node name
    'Returns:       String - The valid xml string
    'Assumption:    None
    'Effects:       None
    '********************************************************************************
    Public Function GNReplaceSpecialCharacters(ByVal sFullName As String) As String
        Try
            ' ReplaceSpecCharToXMLChar shows its own errors in a message box and returns the
            ' text as it stood at that point.
            GNReplaceSpecialCharacters = ReplaceSpecCharToXMLChar(sFullName)

        Catch excError As Exception
            GNReplaceSpecialCharacters = sFullName
            Err.Raise(Err.Number, "DataReposityConstants::GNReplaceSpecialCharacters")
        End Try

    End Function

    '********************************************************************************
    'Description: This subroutine constructs the xml tags with the given information
    'Parameters: vstrTagName - This variable holds the xml tagname
    '            vstrTagContent - This variable specifies the tagname contents
    'Returns:       None
    'Assumption:    None
    'Effects:       None
    '********************************************************************************
    Public Sub GenerateXMLTag(ByRef robjXMLContent As XmlTextWriter, ByVal vstrTagName As String, ByVal vstrTagContent As String, Optional ByVal strAttrName As String = Nothing, Optional ByVal strAttrValue As String = Nothing)
        Try
            ' Comparing a String with Nothing also matches "". An empty attribute name
            ' therefore writes no attribute, and empty content writes the element with no
            ' text.
            If strAttrName = Nothing Then
                robjXMLContent.WriteStartElement(vstrTagName)
            Else
                robjXMLContent.WriteStartElement(vstrTagName, Nothing)
            End If

            If strAttrName <> Nothing Then
                robjXMLContent.WriteAttributeString(strAttrName, strAttrValue)
            End If


            If vstrTagContent <> Nothing Then
                robjXMLContent.WriteString(vstrTagContent)
            End If
            robjXMLContent.WriteEndElement()

        Catch excError As Exception
            ' Errors here are shown in a message box and not raised, so the caller goes on
            ' writing.
            ResourceIds.gstrMsg = CStr(Err.Number)
            ResourceIds.gstrMsg = ResourceIds.gstrMsg & ": " & Err.Description
            MsgBox(ResourceIds.gstrMsg, vbInformation, "KB_Utilities - DataReposityConstants::GenerateXMLTag()")
        End Try
    End Sub

    '********************************************************************************
    'Description:   This function splits the full link to its filename, H1, H2 and H3
    '               Since the FullLink may contain the filename, head1, head2 & head3
    '               So, we can't split it by the "."
    'Parameters:    strFullLink - This parameter specifies the full link that we want
    '                   to split
    '               rintUBound - This out parameter specifies the total number of
    '                   elements we having.
    'Returns:       An array of string
    'Assumption:    None
    'Effects:       None
    '********************************************************************************
    Public Function SplitFullLink(ByVal strFullLink As String, ByRef rintUBound As Short) As String()
        Dim varArray() As String
        Dim arrFullLink(5) As String
        Dim i, iUBound As Short
        Dim arrRet() As String = Nothing
        Try
            varArray = Split(strFullLink, gDRC_GENERAL_SPLITTER)
            iUBound = UBound(varArray)

            For i = 0 To iUBound
                ' Slots 0 to 3 take one part each. Slot 4 takes part 4 and then every later
                ' part joined back with ".", so the tail is not cut further. "a.b.c.d.e.f"
                ' gives a, b, c, d and "e.f". Slot 5 is never filled.
                If i > gDRC_NUMBER_OF_ELEMENTS Then
                    arrFullLink(gDRC_NUMBER_OF_ELEMENTS) = arrFullLink(gDRC_NUMBER_OF_ELEMENTS) & gDRC_GENERAL_SPLITTER & varArray(i)
                Else
                    arrFullLink(i) = varArray(i)
                End If
            Next

            '.. In order to create the treeview, the treeview function need to know how
            '.. many elements were inside the array. So, i is added by 1 when something
            '.. wrong like "." show up in the String otherwise, i is added by 1 more.
            If i > gDRC_NUMBER_OF_ELEMENTS Then
                rintUBound = gDRC_NUMBER_OF_ELEMENTS
            Else
                rintUBound = i - 1  'TPJ 1620
            End If
            arrRet = arrFullLink

        Catch excError As Exception
            Err.Raise(Err.Number, "DataReposityConstants::SplitFullLink()", Err.Description)
        End Try

        Return arrRet

    End Function


    ''' <summary>
    ''' A name as an XPath string literal: in apostrophes, in double quotes when it holds an
    ''' apostrophe, or joined with concat() when it holds both.
    ''' </summary>
    Public Function XPathLiteral(ByVal sText As String) As String
        If InStr(sText, "'") = 0 Then Return "'" & sText & "'"
        If InStr(sText, DQUOTE) = 0 Then Return DQUOTE & sText & DQUOTE
        Return "concat('" & Replace(sText, "'", "', " & DQUOTE & "'" & DQUOTE & ", '") & "')"
    End Function

    '********************************************************************************
    'Description: Constructs the query name and hname from the given node location
    'Parameters: strNodelocation - This varible holds the node location
    '            strQuery - This string holds the calculated query name
    '            strHName - This string holds the hname
    'Returns:    String - This holds the node file location
    'Assumption: None
    'Effects:    None
    Public Function GetLocation(ByVal strNodeLocaiton As String, ByRef strQuery As String, ByRef strHName As String) As String
        Dim strArray() As String, iUBound As Short
        Dim strLocation As String
        Dim GNobjXMLDocument As XmlDocument
        Dim strFullPath As String
        Dim RSobjCFavorites As CFavorites   'VRS 6.0
        Dim objTempNode As XmlNode
        Dim strSearch As String

        Try
            'Constructs the query name from the given node location
            strArray = Split(strNodeLocaiton, gDRC_NEW_DELIMETER)
            iUBound = UBound(strArray)

            ' Element 0 is the book acro, and elements 1 to 3 are heading names from the
            ' outermost in. For "Fav2@kb@Intro@kb@Setup" the query selects the Heading
            ' children of the Heading named Intro, and strHName is Setup. With no delimiter,
            ' or more than three, strQuery and strHName keep what the caller passed in.
            Select Case iUBound
                Case 1
                    strQuery = "Book_Master/Book_Headings/Heading"
                    strHName = strArray(iUBound)
                Case 2
                    strQuery = "Book_Master/Book_Headings/Heading[HName=" & XPathLiteral(strArray(1)) & "]/Heading"
                    strHName = strArray(iUBound)
                Case 3
                    strQuery = "Book_Master/Book_Headings/Heading[HName=" & XPathLiteral(strArray(1)) & "]/Heading[HName=" & XPathLiteral(strArray(2)) & "]/Heading"
                    strHName = strArray(iUBound)
            End Select

            ' Search for the location through each node
            RSobjCFavorites = New CFavorites    'VRS 6.0
            strLocation = RSobjCFavorites.Location
            ' Location is joined to the file name with no separator added, so it has to end in
            ' one.
            strFullPath = strLocation & gDRCKB_TOC_FILENAME

            GNobjXMLDocument = New XmlDocument
            Try
                GNobjXMLDocument.Load(strFullPath)
            Catch excError As Exception
                ' A load failure is raised with this number and the path. The outer handler
                ' re-raises it with the same number and description.
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXRepository::GetLocation()", ResourceIds.GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & strFullPath)
            End Try

            'Make the query to look for location through book node
            strSearch = "KB_Master/KB_Books/Book[Book_Acro = '" & strArray(0) & "']/Book_File"

            'Check if the node is present
            objTempNode = GNobjXMLDocument.SelectSingleNode(strSearch)
            'If valid node
            If Not objTempNode Is Nothing Then
                'Check if any attributes are there
                If objTempNode.Attributes.Count = 0 Then
                    ' Only a Book_File with no attributes is resolved to a path. One carrying
                    ' a type attribute, as GenerateBookNode writes with bCreate True, gives
                    ' Nothing, and so does an acro with no matching book.
                    GetLocation = strLocation & objTempNode.InnerText
                Else
                    GetLocation = Nothing
                End If
            Else    'If not invalid node
                GetLocation = Nothing
            End If

        Catch excError As Exception
            Err.Raise(Err.Number, "DataReposityConstants::GetLocation()", Err.Description)
        End Try

    End Function

    '********************************************************************************
    'Description:       This function returns the next valid Favorite acro
    'Parameters:        sFav_KB_TOC_Location - Fav_KB_TOC location
    'Returns:           String
    'Assumption:        None
    'Effects:           None
    '********************************************************************************
    Public Function GetNewAcro(ByVal sFav_KB_TOC_Location As String) As String
        Dim GNobjOurData As XmlDocument
        Dim intCount As Integer     'Counter
        Dim intFavIdx As Integer     'Counter
        Dim intLastIndex As Integer     'Counter
        Dim GNobjNodeSet As XmlNodeList
        Dim strValue As String

        Try

            GNobjOurData = New XmlDocument
            Try
                GNobjOurData.Load(sFav_KB_TOC_Location)
            Catch excError As Exception
                Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CFavOCXRepository::GetNewAcro()", ResourceIds.GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & sFav_KB_TOC_Location)
            End Try

            GNobjNodeSet = GNobjOurData.SelectNodes("KB_Master/KB_Books/Book/Book_Acro")

            intLastIndex = 0
            If GNobjNodeSet.Count > 0 Then
                For intCount = 0 To GNobjNodeSet.Count - 1
                    strValue = GNobjNodeSet.Item(intCount).InnerText
                    ' Each Book_Acro is taken as Fav followed by a whole number. The first
                    ' Len("Fav") = 3 characters are cut off whatever they are, and the rest
                    ' goes through CInt. Any other form, or an acro under three characters,
                    ' throws and is raised to the caller.
                    intFavIdx = CInt(Right(strValue, Len(strValue) - Len(gDRC_KB_FAVORITES_FAV_NAME)))
                    If intFavIdx > intLastIndex Then intLastIndex = intFavIdx
                Next
            End If

            ' The new acro is one past the highest, and gaps are not reused. Fav1, Fav7 and
            ' Fav3 give Fav8, and a file with no acros gives Fav1.
            intLastIndex = intLastIndex + 1
            GetNewAcro = gDRC_KB_FAVORITES_FAV_NAME & CStr(intLastIndex)

            Exit Function
        Catch excError As Exception
            Err.Raise(Err.Number, "KB_Utilities - DataReposityConstants::GetNewAcro()", Err.Description)
        End Try

    End Function

    '********************************************************************************
    'Description:       This function returns the new created Favorite's acro file
    'Parameters:        vstrProductPath - folder in which the file is created
    '                   rarrValues - book name, acro, file type and file name
    'Returns:           String
    'Assumption:        None
    'Effects:           None
    '********************************************************************************
    Public Function CreateBookAcroFile(ByVal vstrProductPath As String, ByRef rarrValues() As String) As String

        Dim objXMLContent As XmlTextWriter
        Dim strFullPath As String

        Try

            ' vstrProductPath is joined with no separator, so it has to end in one. For acro
            ' Fav8 the file is Book_Fav8.xml. Only this file name is returned, not the full
            ' path.
            strFullPath = vstrProductPath & gDRC_BOOK_NAME_PREFIX & rarrValues(1) & ".xml" 'Acro name

            ' A Nothing encoding makes the writer use UTF-8. An existing file of the same name
            ' is overwritten.
            objXMLContent = New XmlTextWriter(strFullPath, Nothing)
            objXMLContent.Formatting = Formatting.Indented 'TIR 2805 'VRS 6.0

            objXMLContent.WriteStartDocument()

            '.. Set the default value for the Root "Book_Master" data island
            objXMLContent.WriteStartElement(gDRC_BOOK_MASTER)
            objXMLContent.WriteStartElement(gDRC_BOOK)

            '.. Then, update the tag with the contents in the variant object that
            '.. is passed in
            GenerateXMLTag(objXMLContent, gDRC_KBTOC_BOOK_NAME, rarrValues(0))
            GenerateXMLTag(objXMLContent, gDRC_KBTOC_BOOK_ACRO, rarrValues(1))
            ' DateString is the current system date as MM-dd-yyyy.
            GenerateXMLTag(objXMLContent, gDRC_BOOK_BUILD_DATE, DateString)
            GenerateXMLTag(objXMLContent, gDRC_KBTOC_BOOK_FILE, rarrValues(3), gDRC_KBTOC_BOOK_TYPENAME, rarrValues(2))       'VRS 2.0

            ' This closes Book, so Book_Headings is written empty as a sibling of Book under
            ' Book_Master. The last WriteEndElement closes Book_Master.
            objXMLContent.WriteEndElement()
            objXMLContent.WriteStartElement(gDRC_BOOK_HEADINGS)
            objXMLContent.WriteEndElement()
            objXMLContent.WriteEndElement()

            objXMLContent.Flush()
            objXMLContent.Close()

            CreateBookAcroFile = gDRC_BOOK_NAME_PREFIX & rarrValues(1) & ".xml"

        Catch excError As Exception
            Err.Raise(Err.Number, "KB_Utilities - DataReposityConstants::CreateBookAcroFile()", Err.Description)
        End Try

    End Function

    '********************************************************************************
    'Description:       This function returns the node that corresponds to a book
    'Parameters:        robjDOMDocument - the document object
    '                   rarrsItems - The node values as an array
    '                   bCreate - whether to add a new book or update an existing node
    'Returns:           XmlNode Object
    'Assumption:        None
    'Effects:           None
    '********************************************************************************
    Public Function GenerateBookNode(ByRef robjDOMDocument As XmlDocument, ByRef rarrsItems() As String, Optional ByVal bCreate As Boolean = True) As XmlNode

        Dim objBookNode As XmlNode
        Dim objNode As XmlNode
        Dim objElement As XmlElement
        Dim sFileExtn As String

        Try


            ' The Book node is built detached, and the caller must append it. Children are
            ' Book_Name, Book_Key, Book_Acro, Book_Folder and Book_File in that order, taken
            ' from rarrsItems(0) to rarrsItems(4).
            objBookNode = robjDOMDocument.CreateNode(XmlNodeType.Element, gDRC_BOOK, Nothing)

            'create book nodes
            objNode = robjDOMDocument.CreateNode(XmlNodeType.Element, gDRC_KBTOC_BOOK_NAME, Nothing)
            objNode.InnerText = rarrsItems(0)
            objBookNode.AppendChild(objNode)

            objNode = robjDOMDocument.CreateNode(XmlNodeType.Element, gDRC_BOOK_KEY, Nothing)
            objNode.InnerText = rarrsItems(1)
            objBookNode.AppendChild(objNode)

            objNode = robjDOMDocument.CreateNode(XmlNodeType.Element, gDRC_KBTOC_BOOK_ACRO, Nothing)
            objNode.InnerText = rarrsItems(2)
            objBookNode.AppendChild(objNode)

            objNode = robjDOMDocument.CreateNode(XmlNodeType.Element, gDRC_KBTOC_BOOK_FOLDER, Nothing)
            objNode.InnerText = rarrsItems(3)
            objBookNode.AppendChild(objNode)

            objElement = robjDOMDocument.CreateElement(gDRC_KBTOC_BOOK_FILE)
            objElement.InnerText = rarrsItems(4)
            ' The type is the text after the last ".", so "notes.htm" gives "htm". A name with
            ' no dot gives the whole name, because InStrRev returns 0.
            sFileExtn = Right(rarrsItems(4), Len(rarrsItems(4)) - InStrRev(rarrsItems(4), gDRC_GENERAL_SPLITTER))
            ' With bCreate False the Book_File carries no attribute, which is the only form
            ' GetLocation turns into a path.
            If bCreate Then
                objElement.SetAttribute(gDRC_KBTOC_BOOK_TYPENAME, sFileExtn)
            End If
            objBookNode.AppendChild(objElement)
            GenerateBookNode = objBookNode

        Catch excError As Exception
            Err.Raise(Err.Number, "KB Utilities - DataReposityConstants::GenerateBookNode()", Err.Description)
        End Try
    End Function

    '********************************************************************************
    'Description:       This function returns a heading element
    'Parameters:        robjDocument - xml document object
    '                   sLevel - level of head (h1,h2 etc.,)
    '                   sHName - heading name
    '                   sHFile - heading file
    '                   sFileExtn - file extn
    'Returns:           XmlElement
    'Assumption:        None
    'Effects:           None
    '********************************************************************************
    Public Function GenerateElement(ByRef robjDocument As XmlDocument, ByVal sLevel As String, ByVal sHName As String, ByVal sHFile As String, ByVal sFileExtn As String) As XmlElement

        Dim sFileType As String
        Dim objElement As XmlElement
        Dim objNode As XmlNode

        Try
            'check whether file type supplied is full link or not
            If Len(sFileExtn) <> 0 And sFileExtn = gDRC_FULL_LINKTYPE Then
                sFileType = sFileExtn
            Else
                sFileExtn = Right(sHFile, Len(sHFile) - InStrRev(sHFile, gDRC_GENERAL_SPLITTER))
                sFileType = sFileExtn
            End If

            'create node
            objElement = robjDocument.CreateElement(gDRC_BOOK_HEADING)
            objElement.SetAttribute(gDRC_KBTOC_BOOK_LEVELNAME, sLevel)
            objElement.SetAttribute(gDRC_KBTOC_BOOK_TYPENAME, sFileType)

            'create h name
            objNode = robjDocument.CreateNode(XmlNodeType.Element, gDRC_BOOK_HNAME, "")
            objNode.InnerText = sHName
            objElement.AppendChild(objNode)

            'create h file name
            objNode = robjDocument.CreateNode(XmlNodeType.Element, gDRC_BOOK_HFILE, "")
            objNode.InnerText = sHFile
            objElement.AppendChild(objNode)
            GenerateElement = objElement

        Catch excError As Exception
            Err.Raise(Err.Number, "KB Utilities - DataReposityConstants::GenerateElement()", Err.Description)
        End Try

    End Function


    '********************************************************************************
    'Description: This function returns the path of the KB_Selection.xml based on the
    '               KBServer registry entry.
    'Parameters: None
    'Returns:   String 'Returns the path of the KB_Selection.xml
    'Assumption: None
    'Effects:   None
    '********************************************************************************
    Public Function GetKBSelectionFilePath() As String

        Dim objCRegistry As CRegistry
        Dim strFilePath As String

        Try

            'Initialise variables
            objCRegistry = New CRegistry
            strFilePath = objCRegistry.GetKBServer()

            'If the string is null, it means the registry entry is not configured via product
            If Len(strFilePath) <> 0 Then
                strFilePath = Utilities.AppendBackSlash(strFilePath)
            End If

            GetKBSelectionFilePath = strFilePath & gDRC_DOCS_DIR & "\" & gDRCKB_SELECTION_FILE

        Catch excError As Exception
            Err.Raise(Err.Number, "DataReposityConstants::GetKBSelectionFilePath()", Err.Description)
        End Try

    End Function
    '********************************************************************************
    'Description:   This function replaces any spec char to xml chars
    'Parameters:    vstrCurWord - The contents of the node that we want to replace
    'Returns:       String - The valid xml string
    'Assumption:    None
    'Effects:       None
    '********************************************************************************
    Public Function ReplaceSpecCharToXMLChar(ByVal vstrCurWord As String) As String

        Dim intCount As Integer

        Try

            ' Ampersands are escaped first, so the numeric references added next keep theirs.
            If InStr(vstrCurWord, gsAMP) <> 0 Then
                vstrCurWord = Replace(vstrCurWord, gsAMP, gsXML_AMP)

            End If

            intCount = 1
            Do
                If Len(vstrCurWord) <> 0 Then
                    Dim strCurChar As String = Mid(vstrCurWord, intCount, 1)
                    'VRS 6.0 - references give the character's Unicode code point
                    If Not (AscW(strCurChar) > gGN_ASCVALIDCHAR_START And AscW(strCurChar) < gGN_ASCVALIDCHAR_END) Then
                        vstrCurWord = Replace(vstrCurWord, strCurChar, gGN_HTMSPECIALCHAR_START & CStr(AscW(strCurChar)) & gGN_HTMSPECIALCHAR_END)
                    End If
                    ' The length is read again on each pass because the text grows as
                    ' references are inserted. An empty input leaves the loop at once and is
                    ' returned empty.
                    If intCount >= Len(vstrCurWord) Then
                        Exit Do
                    End If
                    intCount = intCount + 1
                Else
                    Exit Do
                End If
            Loop

            '.. replace the lt, gt, quote and apos; the amp is done above, so the & in the &lt;,
            ' &gt;, &quot; and &apos; added here is not escaped a second time.
            If InStr(vstrCurWord, gsLT) <> 0 Then
                vstrCurWord = Replace(vstrCurWord, gsLT, gsXML_LT)

            End If
            If InStr(vstrCurWord, gsGT) <> 0 Then
                vstrCurWord = Replace(vstrCurWord, gsGT, gsXML_GT)

            End If
            If InStr(vstrCurWord, gsQUOTE) <> 0 Then
                vstrCurWord = Replace(vstrCurWord, gsQUOTE, gsXML_QUOTE)

            End If
            If InStr(vstrCurWord, gsAPOS) <> 0 Then
                vstrCurWord = Replace(vstrCurWord, gsAPOS, gsXML_APOS)

            End If
            ReplaceSpecCharToXMLChar = vstrCurWord
            Exit Function
        Catch excError As Exception
            ResourceIds.gstrErrorMessage = CStr(Err.Number)
            ResourceIds.gstrErrorMessage = ResourceIds.gstrErrorMessage & ": " & Err.Description
            MsgBox(ResourceIds.gstrErrorMessage, vbInformation, "KB_Utilities::DataReposityConstants-ReplaceSpecCharToXMLChar")
            ReplaceSpecCharToXMLChar = vstrCurWord
        End Try


    End Function

End Module
