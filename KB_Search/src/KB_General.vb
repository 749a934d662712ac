Option Strict Off
Option Explicit On

Imports System.Reflection
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.IO
Imports KB_Utilities
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports KB_GeneralTasks
Imports System.Windows.Forms
Imports Honeywell.International
Imports KB_Resource
Imports System.Xml

Module KB_General
    'Registry settings
    Private Const gHKEY_LOCAL_MACHINE As Integer = &H80000002

#Region " Global errors "
    'Error Code constants
    Public Const gERR_BASE As Integer = 2001

    ''' <summary>
    ''' Error constants run from 2001 to 2060 and are passed to GNShowErrorMessage as resource IDs,
    ''' so each needs a resource string with the same ID; gERR_PRINT = 2001 + 59 = 2060.
    ''' </summary>
    Public Const gERR_READ_REGISTRY As Integer = gERR_BASE
    Public Const gERR_WRITE_REGISTRY As Integer = gERR_BASE + 1
    Public Const gERR_IDENTIFY_USE_TYPE As Integer = gERR_BASE + 2
    Public Const gERR_INIT_SEARCH_OCX As Integer = gERR_BASE + 3
    Public Const gERR_INIT_LOAD_KEYWORDS As Integer = gERR_BASE + 4
    Public Const gERR_INIT_SEARCH_OCX_PROP As Integer = gERR_BASE + 5
    Public Const gERR_HIDE_SHOW_ADV_PAGE As Integer = gERR_BASE + 6
    Public Const gERR_UPDATE_MWS As Integer = gERR_BASE + 7
    Public Const gERR_SEARCH_KB As Integer = gERR_BASE + 8
    Public Const gERR_NAVIGATE_RESULT As Integer = gERR_BASE + 9
    Public Const gERR_VALIDATE_SEARCH_WORDS As Integer = gERR_BASE + 10
    Public Const gERR_RESIZE_CONTROL As Integer = gERR_BASE + 11
    Public Const gERR_SET_KEYWORD As Integer = gERR_BASE + 12
    Public Const gERR_HIGHLIGHT_SEARCH_WORDS As Integer = gERR_BASE + 13
    Public Const gERR_SET_ADV_PAGE As Integer = gERR_BASE + 14
    Public Const gERR_SET_MATCH_CASE As Integer = gERR_BASE + 15
    Public Const gERR_SET_MWS As Integer = gERR_BASE + 16
    Public Const gERR_SET_SHOW_HIT_RELEASE As Integer = gERR_BASE + 17
    Public Const gERR_SET_HIT_HIGHLIGHT_COLOR As Integer = gERR_BASE + 18
    Public Const gERR_SET_HIDDEN_AREAS As Integer = gERR_BASE + 19
    Public Const gERR_SET_RESULT_GRID As Integer = gERR_BASE + 20
    Public Const gERR_SET_KEYWORDINDEX_GRID As Integer = gERR_BASE + 21
    Public Const gERR_SET_WEB_BROWSER As Integer = gERR_BASE + 22
    Public Const gERR_CHANGE_FONT As Integer = gERR_BASE + 23
    Public Const gERR_CHANGE_COLOR As Integer = gERR_BASE + 24
    Public Const gERR_IS_MODIFIED As Integer = gERR_BASE + 25
    Public Const gERR_INIT_KB_SEARCH_OCX_PP As Integer = gERR_BASE + 26
    Public Const gERR_CLEAN_INTERNAL_MEMORY As Integer = gERR_BASE + 27
    Public Const gERR_UPDATE_MENU As Integer = gERR_BASE + 28
    Public Const gERR_UNGROUP As Integer = gERR_BASE + 29
    Public Const gERR_GROUP As Integer = gERR_BASE + 30
    Public Const gERR_ADD_TO_FAV As Integer = gERR_BASE + 31
    Public Const gERR_COPY_TO_CLIPBOARD As Integer = gERR_BASE + 32
    Public Const gERR_SHOW_POPUP_MENU As Integer = gERR_BASE + 33
    Public Const gERR_IDENTIFY_HIT_SEL_RESULT_PAGE As Integer = gERR_BASE + 34
    Public Const gERR_SET_HIT_RESULT_INFO As Integer = gERR_BASE + 35
    Public Const gERR_IDENTIFY_SEL_KEYWORD As Integer = gERR_BASE + 36
    Public Const gERR_LOAD_KEYWORDS As Integer = gERR_BASE + 37
    Public Const gERR_INIT_MEM_VARS As Integer = gERR_BASE + 38
    Public Const gERR_INV_WEB_BROWSER_OBJ As Integer = gERR_BASE + 39
    Public Const gERR_SUBCLASS As Integer = gERR_BASE + 40
    Public Const gERR_NO_KB_INSTALLED As Integer = gERR_BASE + 41
    Public Const gERR_UNABLE_FORM_PATH As Integer = gERR_BASE + 42
    Public Const gERR_KEYWORD_INDEX_DOESNOT_EXIST As Integer = gERR_BASE + 43
    Public Const gERR_ONLY_ONE_KB As Integer = gERR_BASE + 44
    Public Const gERR_VALIDATE_NO_KBS As Integer = gERR_BASE + 45
    Public Const gERR_CHANGE_HIT_COLOR As Integer = gERR_BASE + 46
    Public Const gERR_GET_HIDDEN_AREAS As Integer = gERR_BASE + 47
    Public Const gERR_TITLE_FILE_NOT_EXIST As Integer = gERR_BASE + 48
    Public Const gERR_LOADING_TITLE_FILE_OF_KB As Integer = gERR_BASE + 49
    Public Const gERR_RETRIEVE_KBLINK As Integer = gERR_BASE + 50
    Public Const gERR_LOADING_TITLE_FILES As Integer = gERR_BASE + 51
    Public Const gERR_SYNC_WITH_TREE_VIEW As Integer = gERR_BASE + 52
    Public Const gERR_INV_SERVER_PATH As Integer = gERR_BASE + 53
    Public Const gERR_SHOW_HELPFILE As Integer = gERR_BASE + 54
    Public Const gERR_NO_KB_TO_SEARCH As Integer = gERR_BASE + 55
    Public Const gERR_MAX_HITS_REACHED As Integer = gERR_BASE + 56
    Public Const gERR_RETRIEVE_DOC_OBJECT As Integer = gERR_BASE + 57
    Public Const gERR_RETRIEVE_FRAME_DOC_OBJECT As Integer = gERR_BASE + 58
    Public Const gERR_PRINT As Integer = gERR_BASE + 59
#End Region

#Region " Global Strings "
    'Use Resource Id starting with this constant.
    Public Const gIDS_BASE As Integer = 6501
    ''' <summary>
    ''' String IDs run from 6501 (gIDS_SEARCH) to 6534 (gIDS_TITLE_SEARCH). Each offset is written
    ''' out explicitly, so a new string takes the next free offset.
    ''' </summary>
    Public Const gIDS_SEARCH As Integer = gIDS_BASE
    Public Const gIDS_SHOWAS As Integer = gIDS_BASE + 1
    Public Const gIDS_HIDEAS As Integer = gIDS_BASE + 2
    Public Const gIDS_MATCHCASE As Integer = gIDS_BASE + 3
    Public Const gIDS_MWS As Integer = gIDS_BASE + 4
    Public Const gIDS_FINDALL As Integer = gIDS_BASE + 5
    Public Const gIDS_FINDANY As Integer = gIDS_BASE + 6
    Public Const gIDS_SWCV As Integer = gIDS_BASE + 7
    Public Const gIDS_INDEX As Integer = gIDS_BASE + 8
    Public Const gIDS_HIT As Integer = gIDS_BASE + 9
    Public Const gIDS_HASH As Integer = gIDS_BASE + 10
    Public Const gIDS_ADDTOFAV As Integer = gIDS_BASE + 11
    Public Const gIDS_COPYREFLINK As Integer = gIDS_BASE + 12
    Public Const gIDS_SEARCHCONFIG As Integer = gIDS_BASE + 13
    Public Const gIDS_HELP As Integer = gIDS_BASE + 14
    Public Const gIDS_READY As Integer = gIDS_BASE + 15
    Public Const gIDS_COMPLETED As Integer = gIDS_BASE + 16
    Public Const gIDS_CANCELLED As Integer = gIDS_BASE + 17
    Public Const gIDS_ABORTED As Integer = gIDS_BASE + 18
    Public Const gIDS_LOADINGKEYWORDS As Integer = gIDS_BASE + 19
    Public Const gIDS_SEARCHTHESEAREAS As Integer = gIDS_BASE + 20
    Public Const gIDS_SHOWHITSBYRELEASE As Integer = gIDS_BASE + 21
    Public Const gIDS_HITHIGHLIGHTCOLOR As Integer = gIDS_BASE + 22
    Public Const gIDS_SHOWRESULTGRID As Integer = gIDS_BASE + 23
    Public Const gIDS_SHOWINDEXGRID As Integer = gIDS_BASE + 24
    Public Const gIDS_CHANGE As Integer = gIDS_BASE + 25
    Public Const gIDS_SEARCH_ERRORS As Integer = gIDS_BASE + 26
    Public Const gIDS_CLOSE As Integer = gIDS_BASE + 27
    Public Const gIDS_TITLE_UNKNOWN As Integer = gIDS_BASE + 28
    Public Const gIDS_HITS As Integer = gIDS_BASE + 29
    Public Const gIDS_PRINT As Integer = gIDS_BASE + 30
    Public Const gIDS_PARTIALWORDSEARCH As Integer = gIDS_BASE + 31
    Public Const gIDS_EXACTPHRASE As Integer = gIDS_BASE + 32
    Public Const gIDS_TITLE_SEARCH As Integer = gIDS_BASE + 33
    ''' <summary>
    ''' This value and gIDS_Max are absolute IDs, not offsets from gIDS_BASE, and fall in the same
    ''' range as the application resource strings below.
    ''' </summary>
    Public Const gIDS_SEARCHRESULTLENGTH As Integer = 116

    Public Const gIDS_Max As Integer = 117

#End Region

#Region " Application resources strings"
    'These constants are corresponding to kb_resource string. So please verify if any changes are done on kb_resource.
    Public Const gIDS_KB_NAME As Integer = 101  'Use Resource Id starting with this constant.
    Public Const gIDS_PARTIAL_WORD_LONGTIME As Integer = 102
    Public Const gIDS_EXACTPHRASE_LONGTIME As Integer = 103
    Public Const gIDS_SEARCHPROPERTIES_SAVED As Integer = 104
    Public Const gIDS_ACROBATREADER_DOESNOT_EXISTS As Integer = 105
    Public Const gIDS_MULTIWORD_SEP_SPACE As Integer = 106
    Public Const gIDS_PARTIALWORD_THREECHARS As Integer = 107
    Public Const gIDS_BASIC_SEARCH_NAME As Integer = 108
    Public Const gIDS_ADVANCED_SEARCH_NAME As Integer = 109
    Public Const gIDS_ATLEAST_ONEBOOK As Integer = 110
    Public Const gIDS_NUMBER_PAGES_INBOOKSET As Integer = 111
    Public Const gIDS_NUMBER_INSTANCES_INPAGE As Integer = 112
    Public Const gIDS_EXACTPHRASE_ACROWRITER1 As Integer = 113
    Public Const gIDS_EXACTPHRASE_ACROWRITER2 As Integer = 114
    Public Const gIDS_MAX_ENTRIES As Integer = 115
#End Region

#Region " Menu IDs "
    Public Const gID_PRINT As Integer = 118
    Public Const gID_ADD_TO_FAVORITES As Integer = 119
    Public Const gID_COPY_REFERNCE_LINK As Integer = 120
    Public Const gID_HELP As Integer = 121
#End Region

    Private Const miFIND_ALL = 0
    Private Const miFIND_ANY = 1
    Private Const miFIND_PARTIAL = 2
    Private Const miFIND_EXACT = 4

    Private Const msMODULE_NAME As String = "KB_General :: "

#Region " KB Interface constants "

    Public Const mintWebParentValue As Integer = -1
    Public Const mintWinParentValue As Integer = 1

    Public Const gID_OCCURENCES As Integer = 122
    Public Const gID_NO_NAVIGATION As Integer = 123
    Public Const gID_SEARCH_RESULT_LENGTH As Integer = 124
    Public Const gID_SEARCH_FOR_ANY As Integer = 126
    Public Const gIDS_VALID_LENGTH As Integer = 127
    Public Const gIDS_EXACTPHRASE_ACROWRITER_WORD As Integer = 128
    Public Const gIDS_EXACTPHRASE_WORD As Integer = 129
    Public Const gIDS_INSTALL_WORD As Integer = 130
    Public Const gIDS_WEB_KB_NO_MULTIWORD As Integer = 131
    Public Const gIDS_SELECT_CATEGORY As Integer = 132
    Public Const gIDS_MSWORD_NOT_INSTALLED As Integer = 133
#End Region

#Region " Constants "

    Public Const gstrRC_DOTNET_DIR As String = "RC\DotNet"

    ''' <summary>
    ''' These are compared with Err.Number from the VB runtime: 457 is the error a Collection raises
    ''' for a duplicate key, and 9 is subscript out of range.
    ''' </summary>
    Public Const gERR_ITEM_NOT_FOUND As Integer = 5
    Public Const gERR_DUPLICATE_KEY As Integer = 457
    Public Const gERR_SUBSCRIPT_OUT_OF_RANGE As Integer = 9
    ''' <summary>
    ''' Joins and splits hide-area lists, so a product name containing ";" would be split into
    ''' separate areas.
    ''' </summary>
    Public Const gsAREA_DELIMITER As String = ";"
    Public Const gsDIR_SEPARATER As String = "\"
    Public Const giNOTHING As Integer = -1
    Public Const gsSEARCH_STRING_DELIMITER = " "

    Public Const gsADOBE_READER_PATH As String = "SOFTWARE\Adobe\Acrobat Reader"

    Public Const gsTEMP As String = "Temp"
    Public Const gsLOCALSETTINGS As String = "Local Settings"

    Public Const gsDOCS_DIR As String = "Docs\"
    Public Const gsKBSELECTIONFILE As String = "KB_Selection.xml"

    ''' <summary>
    ''' The trailing space is part of the value, so arguments appended to it need no separator of
    ''' their own.
    ''' </summary>
    Public Const gsSURFPRINT As String = "Bin\SurfPrint.exe "

    Public Const gsKBTOCFILE As String = "KB_TOC.xml"

    Public Const gsSEARCH_DIR As String = "Search_Words\"

    Public Const gsDYNHELP As String = "DynamicHelp"

    Public Const gsMY_FAVORITES As String = "My Favorites"
    Public Const gsFAV_FOLDER As String = "KB_Favorites"

    'File type's avaiable in the KB Server
    Public Const gsXML_EXT As String = ".XML"
    Public Const gsDOC_EXT As String = ".doc"
    Public Const gsTXT_EXT As String = ".txt"
    Public Const gsHTM_EXT As String = ".htm"
    Public Const gsHTML_EXT As String = ".html"

    'Types of different KB Sets
    Public Const gsUSE_TYPE_WWW As String = "www"
    Public Const gsUSE_TYPE_PDF As String = "pdf"

    'KBLink will be like XXBA.YY-!008.htm

    'KB Link Seperater
    Public Const gsKB_LINK_SEPARATER As String = "."
    ''' <summary>
    ''' Separates the parts of a full KB link, as in gsKB_FILE_NOTFOUND_FULL_LINK.
    ''' </summary>
    Public Const gsKB_NEW_LINK_SEPARATER As String = "@kb@"

    'API Result constants
    Public Const gAPI_TRUE As Integer = 1
    Public Const gAPI_FALSE As Integer = 0

    Public Const gsSTRING_PLACE_HOLDER As String = "%s"

    Public Const gsLINE_SEPARATOR As String = "-----"

    Public Const gsFRAME As String = "FRAME"

    Public Const giPERCENT As Integer = 100

    Public Const gSWORD As String = "WORD"
    Public Const gSALL As String = "All"
    Public Const gsWORDS As String = "WORDS"
    Public Const gsSEARCHWORD As String = "SearchWord"

    Public Const COL_ZERO As Integer = 0
    Public Const COL_ONE As Integer = 1

    Public Const gsKB_FILE_NOTFOUND_FULL_LINK As String = "KBT@kb@KB_Help@kb@Troubleshooting@kb@Bookset Content Cannot be Found"
    Public Const gSBOOK_CATEGORY_FILE As String = "KB_BookCategories.xml"
    Public Const gPREV_SEARCHWORDSFILE As String = "KB_PrevSearchwords.xml"

    Public Const giWORK_FOR_ICH As Integer = 65
    Public Const giWORK_FOR_SM As Integer = 25
    Public Const giWORK_FOR_HITLISTVIEW As Integer = 10

    'Search property names
    Public Const gsPROP_SHOWADVPAGE As String = "ShowAdvancedPage"
    Public Const gsPROP_MATCHCASE As String = "MatchCase"
    Public Const gsPROP_MWS As String = "MultiWordSearch"
    Public Const gsPROP_SHOWHITRESBYREL As String = "ShowHitResultByRelease"
    Public Const gsPROP_HITHIGHLIGHTCOLOR As String = "HitHighlightColor"
    Public Const gsPROP_HIDEAREAS As String = "HideAreas"
    Public Const gsPROP_CONTENTHIDEAREAS As String = "HideContentAreas"
    Public Const gsPROP_SHOWRESULTGRID As String = "ShowResultGrid"
    Public Const gsPROP_SHOWKEYWORDINDEXGRID As String = "ShowKeywordIndexGrid"
    Public Const gsPROP_HITCOLUMNWIDTH As String = "HitColumnWidth"
    Public Const gsPROP_HITCOUNTCOLUMNWIDTH As String = "HitCountColumnWidth"
    Public Const gsPROP_MAXENTRIES As String = "MaxEntries"

    Public Const giMAX_SEARCH_LENGTH As Integer = 4000
    ''' <summary>
    ''' This is the Windows default logical DPI; a display at 120 DPI gives a scale of 120 / 96 =
    ''' 1.25.
    ''' </summary>
    Public Const giSTANDARD_DPI_VALUE As Integer = 96

#End Region

#Region "Properties"

    Public gsMsg As String

    'Global variables which needs to be accessed across form would be shifted here.
    Public gblnShownTACHelpMsg As Boolean
    Public giTopIndex As Integer
    Public gbNoiseWordFound As Boolean
    Public gbRemoveNoiseWord As Boolean
    ''' <summary>
    ''' Until this list is loaded, strRemoveNoiseWords fails inside its Try and leaves search text
    ''' unchanged.
    ''' </summary>
    Public objDOMDocument As XmlDocument
    Public objNodeList As XmlNodeList

    Public objWebParent As cWebInfo         'FR 3.1 Only one parent we are storing in the optional property.

    Public gsSearchText As String
    Public gsCategoryName As String
    Public gintTotalHits As Integer
    Public gintDisplayLimit As Integer

    ''' <summary>
    ''' Single shared snapshot of Err, filled by GNSaveErrorObject; each save overwrites the
    ''' previous one.
    ''' </summary>
    Private miErrNumer As Integer
    Private msErrDesc As String
    Private msErrSource As String
    Private msErrHelpFile As String
    Private msErrHelpContext As Integer
#End Region

    Public objResource As Resources     'KB Setup Resource object.
    Public msError As String
    Public bShowError As Boolean

#Region " General Functions "

    ''' <summary>
    ''' Returns the element count of an array, e.g. bounds 0..4 give 5. An array with no elements
    ''' (UBound -1) gives 0. So does anything that makes UBound throw, because the Catch exits with
    ''' the default return value of 0.
    ''' </summary>
    Public Function GNlngGetArraySize(ByRef rvArray As Object) As Integer
        'Return array size
        Dim lLB As Integer
        Dim lUB As Integer
        Dim lRetVal As Integer

        Try
            Err.Clear()
            lUB = UBound(rvArray)
            lLB = LBound(rvArray)
            If (lUB >= 0) Then
                lUB = (lUB - lLB) + 1
            Else
                lUB = 0
            End If

            lRetVal = lUB
            Return lRetVal
        Catch eError As System.Exception
            'empty arrays
            If Err.Number = gERR_SUBSCRIPT_OUT_OF_RANGE Then
                lRetVal = 0
                Exit Function
            Else
                Exit Function
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sorts the array in place, ascending. The type of element 0 decides the comparison for every
    ''' pair. Strings use a binary StrComp, so uppercase sorts before lowercase ("B" before "a");
    ''' other types use the &gt; operator. Arrays of 0 or 1 element are left as they are because the
    ''' loop bound goes negative. On error a message is shown and the array may be left partly
    ''' sorted.
    ''' </summary>
    Public Sub GNBubbleSort(ByRef rarrvData As Object)
        'Sort ascending order microsoft author id
        'Super fast sort
        Dim i As Integer
        Dim j As Integer
        Dim lCount As Integer
        Dim lType As Integer
        Dim bFlipped As Boolean
        Dim vTmp As Object

        Try
            lCount = GNlngGetArraySize(rarrvData)
            If lCount > 0 Then
                lType = VarType(rarrvData(0))
            End If
            'we loop and flip values - stop when we make one whole pass
            'through the array with no flips
            lCount = lCount - 2
            bFlipped = True
            While bFlipped
                bFlipped = False 'reset flipped flag - in case we did none this pass
                For i = 0 To lCount
                    If Not (lType = vbString) Then
                        If rarrvData(i) > rarrvData(i + 1) Then
                            vTmp = rarrvData(i)
                            rarrvData(i) = rarrvData(i + 1)
                            rarrvData(i + 1) = vTmp        'swap positions in our array
                            bFlipped = True 'flag so we make another run-through
                        End If
                    ElseIf StrComp(rarrvData(i), rarrvData(i + 1), vbBinaryCompare) > 0 Then
                        'sorting strings variant is much slower than sorting doubles, so we
                        'have two quite similar blocks of code. If you are only sorting strings,
                        'remove this If..Then test for a quicker sort routine, if only numbers
                        'remove the previous If..Then test (the IsString first check).
                        vTmp = rarrvData(i)
                        rarrvData(i) = rarrvData(i + 1)
                        rarrvData(i + 1) = vTmp        'swap positions in our array
                        bFlipped = True 'flag so we make another run-through
                    End If
                    'IE4 and VB6 have fixed sorting order of vbDate variant arrays - no need for extra test
                Next
            End While
        Catch eError As System.Exception
            MessageBox.Show(eError.Message, MethodInfo.GetCurrentMethod().Name)
        End Try

    End Sub

    ''' <summary>
    ''' Splits search text into distinct words, sorted ascending, with duplicates and blank items
    ''' dropped. Quotes are trimmed first. When gbRemoveNoiseWord is set, noise words are removed
    ''' and the leftover space runs collapsed before the split. Example with bMatchCase False:
    ''' "Valve pump valve" gives {"pump", "valve"}. When no word remains, rarrsRetWords is left
    ''' exactly as the caller passed it.
    ''' </summary>
    Public Sub GNGetWordsArray(ByVal sString As String, ByVal bMatchCase As Boolean, ByRef rarrsRetWords() As String, Optional ByVal sDelimiter As String = " ")
        '-----------------------------------------------------------------------
        'Extract part of text from the string using the given delimiter.
        'Valid use is to convert a string seperated by, say, pipe symbol in to an array
        '-----------------------------------------------------------------------
        Dim sArray() As String
        Dim i As Integer
        Dim j As Integer
        Dim lCount As Integer
        Dim lUBound As Integer
        Dim sPrevStr As String

        Try
            'Trim all quotes
            sString = TrimQuotes(sString)

            'To remove noise words
            If gbRemoveNoiseWord = True Then
                sString = strRemoveNoiseWords(sString)
                sString = strRemoveExtraSpaces(sString)
            End If

            sArray = Split(sString, sDelimiter)

            'If uppercase, make it lowercase.
            If bMatchCase = False Then
                i = 0
                lUBound = UBound(sArray)
                For j = 0 To lUBound
                    sArray(i) = LCase(sArray(j))
                    i = i + 1
                Next
            End If

            'Sort the array. This should eliminate all the repeating values
            Call GNBubbleSort(sArray)

            'Skip blank rows
            lCount = 0
            ' The counting pass and the copy pass must apply the same tests so that lCount matches
            ' the size given to ReDim. A word is kept only when it differs from the one before it
            ' in sorted order and is not blank.
            sPrevStr = Nothing
            lUBound = UBound(sArray)

            For j = 0 To lUBound
                If sPrevStr <> sArray(j) Then
                    If Len(Trim(sArray(j))) > 0 Then
                        lCount = lCount + 1
                    End If
                    sPrevStr = sArray(j)
                End If
            Next

            ' Exit Sub leaves the caller's array untouched, so its earlier contents survive when
            ' every word was blank or removed.
            If lCount = 0 Then Exit Sub

            'Dim the given array
            ReDim rarrsRetWords(lCount - 1)

            i = 0
            sPrevStr = Nothing
            lUBound = UBound(sArray)

            For j = 0 To lUBound
                If sPrevStr <> sArray(j) Then
                    If Len(Trim(sArray(j))) > 0 Then
                        rarrsRetWords(i) = sArray(j)
                        i = i + 1
                    End If
                End If
                sPrevStr = sArray(j)
            Next
        Catch eError As System.Exception
            MessageBox.Show(eError.Message, MethodInfo.GetCurrentMethod().Name)
        End Try

    End Sub

    ''' <summary>
    ''' Appends each non-blank segment of a ";"-separated string to the given collection, untrimmed
    ''' and without clearing it first. A trailing delimiter adds no item, so "Kb1;Kb2;" adds two. A
    ''' Nothing collection makes the call do nothing.
    ''' </summary>
    Public Sub GNStringToColl(ByVal sAreas As String, ByRef rcolRetKBs As Collection)
        'To convert string to collection. eg: given the areas
        '...\Kb1;...\Kb2
        'after calling this function the result is 2 item collection:
        ' # 1: ...\Kb1
        ' # 2: ...\Kb2
        Dim arrsAreas() As String
        Dim i As Integer
        Dim lUbound As Integer

        Try
            If rcolRetKBs Is Nothing Then
                Exit Sub
            End If

            arrsAreas = Split(sAreas, gsAREA_DELIMITER)
            lUbound = UBound(arrsAreas)
            For i = 0 To lUbound
                If Len(Trim(arrsAreas(i))) > 0 Then
                    rcolRetKBs.Add(arrsAreas(i))
                End If
            Next
        Catch eError As System.Exception
            MessageBox.Show(eError.Message, MethodInfo.GetCurrentMethod().Name)
        End Try

    End Sub

    ''' <summary>
    ''' Reads one search preference by property name from CSearch, or from CContent for hidden
    ''' content areas. Returns False and leaves rvRetValue untouched for a name not listed,
    ''' including gsPROP_MAXENTRIES. Also returns False, after showing gERR_READ_REGISTRY, when
    ''' reading fails.
    ''' </summary>
    Public Function GNbReadRegistry(ByVal sSetting As String, ByRef rvRetValue As Object) As Boolean

        Dim lRetVal As Integer
        Dim hKey As Integer
        Dim colTemp As Collection
        Dim vTemp As Object
        Dim bReturn As Boolean
        Dim bWorkForSM As Boolean

        'To read for SM or IC
        Dim objSearch As CSearch
        Dim objContent As CContent


        Try
            'Set the return value to true. This is changed when there is an error
            bReturn = True
            objSearch = New CSearch()
            objContent = New CContent

            Select Case sSetting
                Case gsPROP_SHOWADVPAGE
                    rvRetValue = objSearch.ShowAdvance

                Case gsPROP_MATCHCASE
                    rvRetValue = objSearch.MatchCase

                Case gsPROP_MWS
                    rvRetValue = objSearch.MultiWord
                    ' A stored 1 means find-any; every other value, including 0, maps to find-all.
                    ' GNSaveRegistry writes the same 1/0 mapping back.
                    If rvRetValue = 1 Then
                        rvRetValue = KB_SearchOCX.enumMultiWordSearchOption.mwsFindAny
                    Else
                        rvRetValue = KB_SearchOCX.enumMultiWordSearchOption.mwsFindAll
                    End If

                Case gsPROP_SHOWHITRESBYREL
                    rvRetValue = objSearch.ByRelease

                Case gsPROP_HITHIGHLIGHTCOLOR
                    rvRetValue = objSearch.HitHighlightColor

                Case gsPROP_HIDEAREAS
                    colTemp = objSearch.HideKB
                    ' Hide areas come back as one string with each name followed by ";", e.g.
                    ' "Kb1;Kb2;". An empty or Nothing collection leaves the value Nothing.
                    rvRetValue = Nothing

                    'Convert collection to string
                    If Not colTemp Is Nothing Then
                        For Each vTemp In colTemp
                            rvRetValue = rvRetValue & vTemp & gsAREA_DELIMITER
                        Next vTemp
                    End If
                Case gsPROP_CONTENTHIDEAREAS
                    colTemp = objContent.HideKB
                    rvRetValue = Nothing

                    'Convert collection to string
                    If Not colTemp Is Nothing Then
                        For Each vTemp In colTemp
                            rvRetValue = rvRetValue & vTemp & gsAREA_DELIMITER
                        Next vTemp
                    End If

                Case gsPROP_SHOWRESULTGRID
                    rvRetValue = objSearch.ShowResultGrid

                Case gsPROP_SHOWKEYWORDINDEXGRID
                    rvRetValue = objSearch.ShowKeywordIndexGrid

                Case gsPROP_HITCOLUMNWIDTH
                    rvRetValue = objSearch.HitColumnWidth

                Case gsPROP_HITCOUNTCOLUMNWIDTH
                    rvRetValue = objSearch.HitCountColumnWidth

                Case Else
                    bReturn = False

            End Select

            Return bReturn
        Catch eError As System.Exception
            Call GNShowErrorMessage(gERR_READ_REGISTRY, MethodInfo.GetCurrentMethod().Name)
            GNbReadRegistry = False
        End Try
    End Function

    ''' <summary>
    ''' Writes one search preference by property name. Names not listed are ignored without error. A
    ''' value that CBool or CInt cannot convert shows gERR_WRITE_REGISTRY, and nothing is stored for
    ''' that name.
    ''' </summary>
    Public Sub GNSaveRegistry(ByVal sSetting As String, ByVal vValue As Object)
        '=======================================================================
        'Save the SM or IC settings
        '=======================================================================

        Dim colTemp As Collection
        Dim bWorkForSM As Boolean
        Dim objContent As CContent

        'To read for SM or IC
        Dim objSearch As CSearch

        Try

            objSearch = New CSearch()
            objContent = New CContent


            Select Case sSetting
                Case gsPROP_SHOWADVPAGE
                    objSearch.ShowAdvance = CBool(vValue)

                Case gsPROP_MATCHCASE
                    objSearch.MatchCase = CBool(vValue)

                Case gsPROP_MWS
                    If vValue = KB_SearchOCX.enumMultiWordSearchOption.mwsFindAny Then
                        objSearch.MultiWord = 1
                    Else
                        objSearch.MultiWord = 0
                    End If

                Case gsPROP_SHOWHITRESBYREL
                    objSearch.ByRelease = CBool(vValue)

                Case gsPROP_HITHIGHLIGHTCOLOR
                    objSearch.HitHighlightColor = CInt(vValue)

                Case gsPROP_HIDEAREAS
                    ' The string is parsed with GNStringToColl, so a value read by
                    ' GNbReadRegistry, with its trailing ";", turns back into the same collection.
                    colTemp = New Collection
                    Call GNStringToColl(CStr(vValue), colTemp)
                    objSearch.HideKB = colTemp
                Case gsPROP_CONTENTHIDEAREAS
                    colTemp = New Collection
                    Call GNStringToColl(CStr(vValue), colTemp)
                    objContent.HideKB = colTemp

                Case gsPROP_SHOWRESULTGRID
                    objSearch.ShowResultGrid = CBool(vValue)

                Case gsPROP_SHOWKEYWORDINDEXGRID
                    objSearch.ShowKeywordIndexGrid = CBool(vValue)

                Case gsPROP_HITCOLUMNWIDTH
                    objSearch.HitColumnWidth = CInt(vValue)

                Case gsPROP_HITCOUNTCOLUMNWIDTH
                    objSearch.HitCountColumnWidth = CInt(vValue)

                Case Else

            End Select

        Catch eError As System.Exception
            Call GNShowErrorMessage(gERR_WRITE_REGISTRY, MethodInfo.GetCurrentMethod().Name)
        End Try

    End Sub


    Public Function GNKey(ByRef roHitResult As CSearchHitInfo) As String
        '-------------------------------------------------------------------------
        'Purpose pass SearchOCX.HitResult.hitareafullpathname( each file path in search result list)
        'to return its key (hit area followed by KB link)
        '-------------------------------------------------------------------------
        Try

            ' Returns Nothing for a Nothing hit; otherwise area and link are joined with no
            ' separator, e.g. "Kb1" and "X.htm" give "Kb1X.htm".
            GNKey = Nothing

            If Not roHitResult Is Nothing Then
                'Using line sepearter is not valid because both area and KBLink can have this character
                GNKey = roHitResult.HitArea & roHitResult.KBLink
            End If

        Catch eError As System.Exception
            MessageBox.Show(eError.Message, MethodInfo.GetCurrentMethod().Name)
            GNKey = Nothing
        End Try
    End Function

    Public Function GNGetResString(ByVal iStringID As Integer) As String
        '=======================================================================
        'Get a string from Resource dll
        '=======================================================================
        Dim objResString As CResource

        Try
            objResString = New CResource()
            ' If the resource cannot be read, the error is shown and Nothing is returned.
            GNGetResString = objResString.GetResString(iStringID)

        Catch eError As System.Exception
            MessageBox.Show(eError.Message, MethodInfo.GetCurrentMethod().Name)
        End Try

    End Function

    ''' <summary>
    ''' Returns Nothing when KB_Selection.xml lists no KB. In that case gblnShownTACHelpMsg is set
    ''' to True, and that value is passed to checkKBSelectionExists on the next call.
    ''' </summary>
    Public Function GNGetProducts() As Collection
        'Get all installed products
        Dim bKBExists As Boolean
        Dim objKBSelection As CKBContentRepositories
        Dim objTask As CTasks

        Try

            'Get all kb sets from KB_Selection.xml
            objTask = New CTasks
            bKBExists = objTask.checkKBSelectionExists(gblnShownTACHelpMsg)

            'If no KBs exist in the KB_Selection.xml, terminate the function and return nothing.
            If bKBExists = True Then
                objKBSelection = New CKBContentRepositories()
                GNGetProducts = objKBSelection.GetAvailableProducts()
            Else
                gblnShownTACHelpMsg = True          'To avoid duplicate display of message
                Exit Function
            End If

        Catch eError As System.Exception
            GNSaveErrorObject()
            GNRestoreErrorObject()
            MessageBox.Show(eError.Message, MethodInfo.GetCurrentMethod().Name)
        End Try

    End Function

    ''' <summary>
    ''' Returns the installed products minus those in CSearch.HideKB, matched case-insensitively,
    ''' e.g. {A, B, C} with hidden {b} gives {A, C}. When every product is hidden the result is an
    ''' empty collection. When HideKB or the product list is Nothing, the product list is returned
    ''' as it is. Hidden areas from CContent are not considered here.
    ''' </summary>
    Public Function GNGetEffectiveProducts() As Collection
        'To get the list of effective products. This function substracts the products 'Hide area products
        'from the given list
        Dim KBAreas As Collection
        Dim HideKBAreas As Collection
        Dim EffectiveKBAreas As Collection
        Dim bAlreadyExists As Boolean
        Dim vKbAreaIter As Object
        Dim vHideKBAreaIter As Object

        Dim objSearch As CSearch

        Try
            objSearch = New CSearch()

            'Hide these content.
            HideKBAreas = objSearch.HideKB()            'by default Content is not hidden, so nothing is set.

            'Get content
            KBAreas = GNGetProducts()

            If Not HideKBAreas Is Nothing And Not KBAreas Is Nothing Then
                EffectiveKBAreas = New Collection

                'Find those KBAreas which are not-hidden and add it to a collection
                For Each vKbAreaIter In KBAreas
                    bAlreadyExists = False

                    'Check if it is hidden.
                    For Each vHideKBAreaIter In HideKBAreas

                        If LCase(vKbAreaIter) = LCase(vHideKBAreaIter) Then
                            bAlreadyExists = True
                            Exit For
                        End If
                    Next

                    'If it is not hidden, add it to the collection.
                    If Not bAlreadyExists Then
                        EffectiveKBAreas.Add(vKbAreaIter)
                    End If
                Next
                GNGetEffectiveProducts = EffectiveKBAreas
            Else
                'No hide areas are defined or kbs are not installed.
                GNGetEffectiveProducts = KBAreas
            End If
        Catch eError As System.Exception
            GNSaveErrorObject()
            GNRestoreErrorObject()
            MessageBox.Show(eError.Message, MethodInfo.GetCurrentMethod().Name)
        End Try

    End Function

    ''' <summary>
    ''' The name "My Favorites" is matched case-insensitively and resolved to the favorites
    ''' location. Any other name is looked up in the KB content repositories. Returns Nothing on
    ''' failure, after showing the message.
    ''' </summary>
    Public Function GNGetProductPath(ByVal sProduct As String) As String
        Dim objKBSelection As CKBContentRepositories
        Dim objFav As CFavorites

        Try
            'Get Productpath from file or registry
            objKBSelection = New CKBContentRepositories()
            objFav = New CFavorites

            If LCase(sProduct) = LCase(gsMY_FAVORITES) Then
                GNGetProductPath = objFav.Location
            Else
                GNGetProductPath = objKBSelection.GetKBLocationPath(sProduct)
            End If
        Catch eError As System.Exception
            GNSaveErrorObject()
            GNRestoreErrorObject()
            MessageBox.Show(eError.Message, MethodInfo.GetCurrentMethod().Name)
            GNGetProductPath = Nothing
        End Try
    End Function

    Public Function GNGetKBServer() As String
        '=======================================================================
        'Get the KB Server name from the Registry
        '=======================================================================

        Dim objRegistry As CRegistry

        Try
            GNGetKBServer = Nothing

            objRegistry = New CRegistry()
            GNGetKBServer = objRegistry.GetKBServer()

        Catch eError As System.Exception
            MessageBox.Show(eError.Message, MethodInfo.GetCurrentMethod().Name)
            GNGetKBServer = Nothing
        End Try


    End Function


    ''' <summary>
    ''' Joins a product path and a relative file path, adding "\" only when neither side supplies
    ''' one: "C:\KB" and "Docs\a.htm" give "C:\KB\Docs\a.htm". Returns Nothing when the product has
    ''' no path. An empty path counts as Nothing, because VB string comparison treats "" as equal to
    ''' Nothing. Errors return Nothing without a message.
    ''' </summary>
    Public Function GNFormCompletePath(ByVal sKB As String, ByVal sFilePath As String) As String
        '-------------------------------------------------------------------------
        'Purpose: Append Producpath to the passed FilePath
        '-------------------------------------------------------------------------
        Dim sPath As String
        Try
            GNFormCompletePath = Nothing

            sPath = GNGetProductPath(sKB)

            If Not sPath = Nothing Then
                GNFormCompletePath = sPath
                If Not Right(GNFormCompletePath, 1) = "\" And Not Left(sFilePath, 1) = "\" Then GNFormCompletePath = GNFormCompletePath & "\"
                GNFormCompletePath = GNFormCompletePath & sFilePath
            End If
        Catch eError As System.Exception
            GNFormCompletePath = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copies Err into the module snapshot so that code which can disturb Err may run before the
    ''' error is reported.
    ''' </summary>
    Public Sub GNSaveErrorObject()
        miErrNumer = Err.Number
        msErrDesc = Err.Description
        msErrSource = Err.Source
        msErrHelpFile = Err.HelpFile
        msErrHelpContext = Err.HelpContext
    End Sub

    Public Sub GNRestoreErrorObject()
        Err.Number = miErrNumer
        Err.Description = msErrDesc
        Err.Source = msErrSource
        Err.HelpFile = msErrHelpFile
        Err.HelpContext = msErrHelpContext
    End Sub


    ''' <summary>
    ''' Only a UseType of "www", in any case, counts as web based; any other value, including an
    ''' empty one, is treated as an Acrobat set. If reading UseType fails, gERR_IDENTIFY_USE_TYPE is
    ''' shown and False is returned.
    ''' </summary>
    Public Function GNIsWebKB() As Boolean
        '===============================================================================
        'Description:   Based on the registry setting this function returns whether
        '               current KB set is HTML based or not.
        '===============================================================================
        Dim objHKLMKBBuilder As CHKLMKBuilder

        Try
            'SM
            GNIsWebKB = False

            objHKLMKBBuilder = New CHKLMKBuilder
            If LCase(objHKLMKBBuilder.UseType()) = gsUSE_TYPE_WWW Then
                'Html based
                GNIsWebKB = True
            Else
                'Acrobat based
                GNIsWebKB = False
            End If

        Catch eError As System.Exception
            GNShowErrorMessage(gERR_IDENTIFY_USE_TYPE, MethodInfo.GetCurrentMethod().Name)
        End Try

    End Function

    ''' <summary>
    ''' For a web set, returns every installed product except one base product, each followed by
    ''' ";". The base is the first product in collection order that does not exactly match a given
    ''' hide area, so names differing only in case count as different. Example: products Code,
    ''' Build, Maintenance with input "Code;Build;" give base Maintenance and result "Code;Build;".
    ''' For other sets the input is returned unchanged.
    ''' </summary>
    Public Function GNGetWebHiddenArea(ByVal sHiddenAreas As String) As String
        'Adjust the hide areas string in such a way that the effect of base control focus, i.e.
        'selection of kb base is not effected due to the hidden areas.

        Dim arrsHideAreas() As String
        Dim colProducts As Collection
        Dim eCurrProduct As Object          'this can by of 2 types string and binary. because Collection object does not give type.
        Dim eHideAreaProduct As Object      'To This enum or string of gsAREAS, after split.
        Dim sFinalHideArea As String
        Dim sFinalHideProduct As String
        Dim i As Integer
        Dim bMatchOnHideAreas As Boolean
        Dim bWebBased As Boolean          'To return if base control can handle multiselection or not.

        Try
            GNGetWebHiddenArea = sHiddenAreas

            ' Split the hidearea string into array
            arrsHideAreas = Split(sHiddenAreas, gsAREA_DELIMITER)

            'Get valid number of Hide Areas.
            'After lGetArraysize func arrsHideAreas comes like this
            ' arrsHideAreas(i) is actually arrHideArea(i-1)

            i = GNlngGetArraySize(arrsHideAreas)

            bWebBased = GNIsWebKB()

            'Web sets do not support multiple content search. Therefore, Initially one content is set to base
            'control and all other content is set to excluded content area, unless user modifies the selected
            'areas of base control (using preferences).
            'For ex:
            '   if there are 3 content -     Code       Build          Maintenance
            'toc base will be initailly set as Maintenance and hide area will be set to
            '                                 Code; Build
            'So, according to the above mentioned rule, despite these 3 products, Maintenance should not 
            'be treated as hidden area.
            '
            '   if US105, BuildUS105, BuildAC104 is dynamically added.
            'and toc base is set to US105, then BuildUS105 and BuildAC104 are hidden areas.

            'So on startup care should be taken to make sure that base control is not confused with hidden
            'content.

            'Don't do this check for other than web based sets
            If bWebBased Then
                sFinalHideProduct = Nothing

                ', choose one from the User selected products, which does not excists in the
                'hide area. basicallly we are choosing the base from succesfully copies KBs. 

                colProducts = GNGetProducts()

                If Not colProducts Is Nothing Then

                    ' Check is the Hide Areas are integers (ie. numbers).
                    ' Since numbers are the index in to the collection
                    If (i > 0) Then
                        For Each eCurrProduct In colProducts
                            bMatchOnHideAreas = False

                            'Loop through to see if the current product matches any of the ProductAreas
                            For Each eHideAreaProduct In arrsHideAreas
                                If eCurrProduct = eHideAreaProduct Then
                                    bMatchOnHideAreas = True
                                    Exit For
                                End If
                            Next eHideAreaProduct

                            If Not bMatchOnHideAreas Then
                                'Found the base, exiting from here
                                sFinalHideProduct = eCurrProduct
                                Exit For
                            End If
                        Next eCurrProduct

                    ElseIf colProducts.Count >= 1 Then
                        ' No Hide areas is defined, by default Use the first product
                        sFinalHideProduct = colProducts.Item(1)       'collection start index from 1.

                    End If

                    'Form the hide areas based on matches above.
                    For Each eCurrProduct In colProducts
                        ' If every product matched a hide area, no base was chosen and every
                        ' product is returned as hidden.
                        If eCurrProduct <> sFinalHideProduct Then
                            'Every product other than the base is a hidden area
                            sFinalHideArea = sFinalHideArea & eCurrProduct & gsAREA_DELIMITER
                        End If
                    Next eCurrProduct
                End If

                ' When no products are installed, this returns Nothing rather than the input
                ' string.
                GNGetWebHiddenArea = sFinalHideArea
            End If

        Catch eError As System.Exception
            MessageBox.Show(eError.Message, MethodInfo.GetCurrentMethod().Name)
        End Try
    End Function

    ''' <summary>
    ''' Shows a message built from a resource string and the current Err. iResID goes to
    ''' GNGetResString, so the gERR_ constants double as resource IDs. With a resource ID the text
    ''' reads "&lt;resource text&gt; &lt;Err.Number&gt;: &lt;Err.Description&gt;" and the title is
    ''' "&lt;assembly name&gt; - &lt;sFunction&gt;". Returns the MsgBox result, or -1 when building
    ''' or showing the message fails.
    ''' </summary>
    Public Function GNShowErrorMessage(ByVal iResID As Integer, ByVal sFunction As String, Optional ByVal iButton As Integer = MsgBoxStyle.OkOnly + MsgBoxStyle.Information) As Integer
        '=======================================================================
        ' Get resource string and display
        '=======================================================================

        Dim sTitle As String

        'Save error object
        Call GNSaveErrorObject()

        Try

            GNShowErrorMessage = -1

            sTitle = Assembly.GetExecutingAssembly.GetName.Name & " - " & sFunction

            'Make the message text
            If iResID <> Nothing Then
                ' Err is saved before this call and restored after it. The resource lookup can
                ' change Err, and the caller's error number and description would otherwise be
                ' lost.
                gsMsg = GNGetResString(iResID) & " "
            End If
            ' Restore error object so that error number and message are available
            Call GNRestoreErrorObject()

            If iResID = Nothing Then
                gsMsg = CStr(Err.Number)
            End If

            ' An Err.Number of 0 adds no number prefix, so only the description follows.
            If Err.Number <> Nothing Then
                gsMsg = gsMsg & CStr(Err.Number) & ": "
            End If
            gsMsg = gsMsg & Err.Description

            'Display Message in message box with the given buttons
            GNShowErrorMessage = MsgBox(gsMsg, iButton, sTitle)
        Catch eError As System.Exception
            GNShowErrorMessage = -1
        End Try

    End Function

    ''' <summary>
    ''' Replacements run in the order written, so "&amp;amp;amp;" collapses to "&amp;". An entity
    ''' behind an escaped ampersand is decoded as well: "&amp;amp;lt;" becomes "&amp;lt;" and then
    ''' "&lt;". Both "&amp;quot;" and "&amp;quote;" become a double quote. The InStr tests only skip
    ''' Replace calls that would change nothing.
    ''' </summary>
    Public Function GNCheckSpecialCharecters(ByVal vstrCurWord As String) As String
        '-------------------------------------------------------------------------
        'Purpose:   to get the special characters back to its orginal state.
        '             Such as
        '             &amp;amp;      --> &
        '             &amp;          --> &
        '             &lt;           --> <
        '             &gt;           --> >
        '             &quote;        --> "
        '             &apos;         --> '
        '-------------------------------------------------------------------------
        Dim intPosition As Integer

        Try

            intPosition = InStr(vstrCurWord, "&amp;amp;")
            If Not intPosition = 0 Then
                vstrCurWord = Replace(vstrCurWord, "&amp;amp;", "&")
            End If
            intPosition = InStr(vstrCurWord, "&amp;")
            If Not intPosition = 0 Then
                vstrCurWord = Replace(vstrCurWord, "&amp;", "&")
            End If
            intPosition = InStr(vstrCurWord, "&lt;")
            If Not intPosition = 0 Then
                vstrCurWord = Replace(vstrCurWord, "&lt;", "<")
            End If
            intPosition = InStr(vstrCurWord, "&gt;")
            If Not intPosition = 0 Then
                vstrCurWord = Replace(vstrCurWord, "&gt;", ">")
            End If
            intPosition = InStr(vstrCurWord, "&quot;")
            If Not intPosition = 0 Then
                vstrCurWord = Replace(vstrCurWord, "&quot;", Chr(34))
            End If
            intPosition = InStr(vstrCurWord, "&quote;")
            If Not intPosition = 0 Then
                vstrCurWord = Replace(vstrCurWord, "&quote;", Chr(34))
            End If
            intPosition = InStr(vstrCurWord, "&apos;")
            If Not intPosition = 0 Then
                vstrCurWord = Replace(vstrCurWord, "&apos;", "'")
            End If

            Return vstrCurWord
        Catch eError As System.Exception
            MessageBox.Show(eError.Message, MethodInfo.GetCurrentMethod().Name)
            Return vstrCurWord
        End Try

    End Function

    ''' <summary>
    ''' Doubles every backslash: "C:\KB\a" becomes "C:\\KB\\a". The loop ends only through Exit Do,
    ''' once no backslash remains in the rest of the text. On error the input is returned unchanged.
    ''' </summary>
    Public Function ReplaceESCSeq(ByVal sText As String) As String

        'Purpose: to convert the "\" characters into "\\"

        Dim sCurrentText As String
        Dim sInputText As String
        Dim lPosition As Object
        Dim lErrNumber As Integer

        Try

            ReplaceESCSeq = Nothing
            sCurrentText = Nothing
            sInputText = sText

            Do
                lPosition = InStr(sInputText, "\")

                '//If Inputtext contains the string `\' at aposition > 0
                If lPosition > 0 Then
                    ' Left keeps the backslash that was found, and the next line adds the second
                    ' one.
                    sCurrentText = sCurrentText & Left(sInputText, lPosition)
                    sCurrentText = sCurrentText & "\"
                    sInputText = Mid(sInputText, lPosition + 1)
                Else
                    sCurrentText = sCurrentText & sInputText
                    Exit Do
                End If

            Loop

            ReplaceESCSeq = sCurrentText

        Catch eError As System.Exception
            ReplaceESCSeq = sText
        End Try

    End Function

    ''' <summary>
    ''' Removes any number of leading and trailing double quotes together with the spaces around
    ''' them, e.g. `  "" pump valve "  ` gives `pump valve`. Quotes inside the text and single
    ''' quotes are kept, and text made only of quotes becomes empty.
    ''' </summary>
    Public Function TrimQuotes(ByVal sInString As String) As String

        Dim sLetter As String
        Dim sString As String

        Try


            'first trim any leading/trailing spaces (i.e. "   (string)   " --> "(string)"
            sString = Trim(sInString)

            'see if the first letter is a double quote
            sLetter = Left(sString, 1)
            Do While sLetter = Chr(34)    ' (34) is a double quote

                'if so, remove it and trim any spaces. (i.e. "   "(string)   " --> " (string)   "
                '                                                            --> "(string)   "
                sString = Right(sString, Len(sString) - 1)
                sString = Trim(sString)


                'now see if this is a quoted string - check beginning and end for additional quotes (dbl or sng)
                sLetter = Left(sString, 1)

            Loop ' repeat until no inital quotes

            'next repeate the same process but once to check for and remove ending quotes
            sLetter = Right(sString, 1)
            Do While sLetter = Chr(34)
                sString = Left(sString, Len(sString) - 1)
                sString = Trim(sString)
                sLetter = Right(sString, 1)
            Loop

            sString = Trim(sString)
            TrimQuotes = sString

        Catch eError As System.Exception
            TrimQuotes = sInString
        End Try

    End Function


    'Append "\" if it does not exist
    Public Function AppendBackSlash(ByVal sPath As String) As String
        Dim sReturn As String

        Try
            ' Either "\" or "/" counts as an existing separator, and an empty path becomes "\". On
            ' error the message is shown and Nothing is returned.
            If (Right(sPath, 1) = "\") Or (Right(sPath, 1) = "/") Then
                'Path already ends with a separator
                sReturn = Nothing
            Else
                sReturn = "\"
            End If
            AppendBackSlash = sPath & sReturn
        Catch eError As System.Exception
            MessageBox.Show(eError.Message, MethodInfo.GetCurrentMethod().Name)
        End Try
    End Function

    'Bookmark function which is used for Table of Content navigation in CD kb.
    Public Function funReturnBookmark(ByRef rstrTemp As String) As Object
        Dim objKB_GenTasks As KB_GeneralTasks.CTasks

        Try
            objKB_GenTasks = New KB_GeneralTasks.CTasks()

            ' rstrTemp is passed on by reference, so the callee may change the caller's variable.
            ' Returns Nothing, after showing the message, if the call fails.
            Return objKB_GenTasks.funReturnBookmark(rstrTemp)
        Catch eError As System.Exception
            MessageBox.Show(eError.Message, MethodInfo.GetCurrentMethod().Name)
        End Try
    End Function

    Public Function CheckAdobeReaderInstalled() As Boolean
        Dim objRegistry As KB_Utilities.CRegistry

        Try
            objRegistry = New KB_Utilities.CRegistry()

            'Check the Acrobat Reader key
            CheckAdobeReaderInstalled = False
            ' &H80000002 is the Win32 handle for HKEY_LOCAL_MACHINE. Only the existence of the key
            ' is tested, whatever Reader version created it.
            CheckAdobeReaderInstalled = objRegistry.checkWhetherKeyExist(gHKEY_LOCAL_MACHINE, gsADOBE_READER_PATH)

        Catch eError As System.Exception
            MessageBox.Show(eError.Message, MethodInfo.GetCurrentMethod().Name)
            CheckAdobeReaderInstalled = False
        End Try
    End Function

    'Function to CheckAdobeWriterdll
    Public Function CheckAdobeWriterInstalled() As Boolean
        Dim objAcroPDObj As Object

        Try
            ' Creating the object is only a probe. It succeeds only when the "AcroExch.PDDoc" COM
            ' class is registered, and any failure, whatever its cause, yields False without a
            ' message.
            CheckAdobeWriterInstalled = False

            'Create an instance to check if the control is registered.
            objAcroPDObj = CreateObject("AcroExch.PDDoc")

            'Control is avaialble.
            CheckAdobeWriterInstalled = True

            objAcroPDObj = Nothing

        Catch eError As System.Exception
            CheckAdobeWriterInstalled = False
        End Try
    End Function


    ''' <summary>
    ''' Reads noise words from objNodeList; when that list is Nothing, the exception path returns
    ''' the text unchanged. Removed words leave their surrounding spaces behind, which is why
    ''' GNGetWordsArray runs strRemoveExtraSpaces next. gbNoiseWordFound is set here but never
    ''' cleared in this module.
    ''' </summary>
    Public Function strRemoveNoiseWords(ByVal strSearchWord As String) As String
        '------------------------------------------------------------------
        'To remove the noise words from the search string if they exist.
        'This function will be disabled for exact phrase search. So if any
        ' noise word is entered in middle of search words, it will be removed
        ' and after search completion the noiseword will be added.
        'The existence of noise word is checked from the word document
        'present in the Content path.
        '------------------------------------------------------------------

        Dim sPieces() As String
        Dim lCount As Integer
        Dim lVarCount As Integer
        Dim strSearchText As String

        Try

            strSearchText = strSearchWord

            'Split the string based on some values
            sPieces = Split(strSearchText, gsSEARCH_STRING_DELIMITER)

            'Checks the length of the search string
            For lCount = 0 To UBound(sPieces)
                'checks each word in the search string
                For lVarCount = 0 To (objNodeList.Count - 1)
                    'It matches the noise word
                    If UCase(sPieces(lCount)) = UCase(objNodeList.Item(lVarCount).InnerText) Then
                        'It replace the noise word with blank character, as a whole word
                        sPieces(lCount) = ""
                        'toggles the flag
                        gbNoiseWordFound = True
                    End If
                Next
            Next
            Return Join(sPieces, gsSEARCH_STRING_DELIMITER)

        Catch eError As System.Exception
            Return strSearchWord
        End Try
    End Function

    ''' <summary>
    ''' Collapses each run of spaces to one space, e.g. "abc    xyz" gives "abc xyz"; a single
    ''' leading or trailing space stays. Only Chr(32) is handled, not tabs. On error a message is
    ''' shown and Nothing is returned.
    ''' </summary>
    Public Function strRemoveExtraSpaces(ByVal strSearchWord As String) As String

        '------------------------------------------------------------------
        'To remove the extra spacing between two words in the search string
        'This way in case of multiple noise words; for eg: "abc of for and SPACE(50) xyz"
        'we can remove all the extra blank spaces and display proper number of hits.
        '------------------------------------------------------------------

        Dim lCount As Integer
        Dim lLength As Integer
        Dim strSearchText As String
        Dim strUpdatedText As String

        strSearchText = strSearchWord

        Try

            'Get the length of the string
            lLength = strSearchText.Length

            ' checks each letters in the string from start till end of the search length
            For lCount = 1 To lLength

                'It condition checks two consequetive letters. If both are blank displayed, one blank spaces gets removed and
                'the loop gets reinitiated; if not the loop just proceeds to next letter
                If ((Mid(strSearchText, lCount, 1) = Chr(32)) AndAlso (Mid(strSearchText, lCount + 1, 1) = Chr(32))) Then
                    ' Mid is 1-based and String.Remove 0-based, hence lCount - 1. The counter
                    ' steps back so the same position is tested again after a removal, shrinking a
                    ' longer run by one space each time.
                    strSearchText = strSearchText.Remove(lCount - 1, 1)
                    lCount = lCount - 1
                End If
            Next
            strUpdatedText = strSearchText

            Return strUpdatedText

        Catch eError As Exception
            MsgBox(eError.Message, , MethodInfo.GetCurrentMethod().Name)
        End Try

    End Function

    ''' <summary>
    ''' Loads the KB_SearchWCL resources from ClientPath &amp; "RC\DotNet" and fills msError. The
    ''' path is joined without a separator, so ClientPath has to end with "\". The function always
    ''' returns Nothing; its results are left in objResource and msError.
    ''' </summary>
    Public Function SetResource() As Resources
        Dim objRegistryHndlr As CHKLMKBuilder
        Dim strPath As String

        Try
            objRegistryHndlr = New CHKLMKBuilder()
            strPath = objRegistryHndlr.ClientPath
            objResource = New Resources("KB_SearchWCL", strPath & gstrRC_DOTNET_DIR)
            ' msError starts with the "str125" text followed by a line break.
            msError = objResource.getString("str125") & vbNewLine
        Catch eError As System.Exception
            MsgBox("KBSearch:SetResource() - " & eError.Message, MsgBoxStyle.Critical)
        End Try

    End Function

#End Region
#Region " Pre-find helpers "
    ''' <summary>Loads the noise words of the KB server (Docs\KB_NoiseWords.xml) once; without the file there are none.</summary>
    Public Sub GNGetNoiseWordsArray()
        If Not objNodeList Is Nothing Then Exit Sub
        Try
            objDOMDocument = New XmlDocument
            objDOMDocument.XmlResolver = Nothing
            objDOMDocument.Load(New CRegistry().GetKBServer() & "Docs\KB_NoiseWords.xml")
            objNodeList = objDOMDocument.GetElementsByTagName("WORD")
        Catch eError As System.Exception
        End Try
    End Sub

    ''' <summary>True when the word is one of the loaded noise words.</summary>
    Private Function IsNoiseWord(ByVal sWord As String, ByVal bIgnoreCase As Boolean) As Boolean
        If objNodeList Is Nothing Then Return False
        For Each objNode As XmlNode In objNodeList
            If String.Compare(objNode.InnerText, sWord, bIgnoreCase) = 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>Fills rarrsNewWords with the words that are not noise words, in their order.</summary>
    Public Sub GNarrRemoveNoiseWordsBeforeSearch2(ByRef rarrsNewWords() As String, ByVal arrsWords() As String, ByVal bIgnoreCase As Boolean)
        rarrsNewWords = arrsWords.Where(Function(w) Not IsNoiseWord(w, bIgnoreCase)).ToArray()
    End Sub

    ''' <summary>The words that are not noise words, in their order.</summary>
    Public Function GNarrRemoveNoiseWordsBeforeSearch(ByVal arrsWords() As String) As String()
        Dim arrsNewWords() As String = Nothing
        GNarrRemoveNoiseWordsBeforeSearch2(arrsNewWords, arrsWords, True)
        Return arrsNewWords
    End Function

    ''' <summary>The words of a sentence, split at its spaces.</summary>
    Public Function strGetNWordsFromSentence(ByVal sSentence As String) As String()
        Return Split(Trim(sSentence), gsSEARCH_STRING_DELIMITER).Where(Function(w) w <> vbNullString).ToArray()
    End Function

    ''' <summary>How many leading words the first search of a phrase takes: two, or fewer when the phrase is shorter.</summary>
    Public Function iLetUserDefinedMaximumAmount(ByVal sSearchWords As String) As Integer
        Return Math.Min(2, strGetNWordsFromSentence(sSearchWords).Length)
    End Function

    ''' <summary>
    ''' The 0-based position of the first word whose search found nothing, in the order the words
    ''' were searched; the number of words searched when every word was found.
    ''' </summary>
    Public Function iGetPositionOfNoResultFromSearchWords(ByVal colSearchWords As Collection, ByVal arrsWords() As String) As Integer
        For i As Integer = 1 To colSearchWords.Count
            If CType(colSearchWords.Item(i), Collection).Count = 0 Then Return i - 1
        Next
        Return colSearchWords.Count
    End Function

    ''' <summary>Cuts lLen characters out of rsText at position lPos (1-based; 0 is the start).</summary>
    Public Sub CopyChars(ByRef rsText As String, ByVal lPos As Integer, ByVal lLen As Integer)
        Dim lStart As Integer = Math.Max(lPos, 1)
        rsText = Left(rsText, lStart - 1) & Mid(rsText, lStart + lLen)
    End Sub
#End Region
End Module
