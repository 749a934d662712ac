' Searches per-knowledge-base XML word indexes for a list of words and gathers, for each word, the
' pages that hold it together with their hit counts. FindWords splits the words into runs that
' share their first two letters and maps each run to one index file. For each knowledge base it
' lets an MSXML SAX reader stream that file into this handler's callbacks. startElement,
' characters and endElement pick out SrchItem elements whose word matches the current run, and
' pass each read ItemNode's t_hits and link text to AddToResultColl, which keeps one hits-ordered
' collection per word in mcolWords. A parse is cut short by raising private error codes that
' FindWords' handler catches, either to move on to the next file or to cancel the whole search
' when StopSearch is set. After all runs, the per-word collections are reordered by size and read
' back through the properties, which can also merge hits per page.
Option Explicit On

Imports Interop.MSXML2

Public Class CIndexContentHandler
    Implements Interop.MSXML2.IVBSAXContentHandler

    ''' <summary>
    ''' Raised by FindWords once per run of words, with no text and the share of the work done so
    ''' far scaled to giWORK_FOR_ICH.
    ''' </summary>
    Event evtSearchStatus(ByVal sStatusText As String, ByVal lngPerDone As Integer)

    Private Const msCLASS_NAME As String = "CIndexContentHandler :: "
    ''' <summary>
    ''' These error codes are raised from the SAX callbacks to end a parse early. FindWords' L0
    ''' handler tells them apart by Err.Number: on FINISHED it moves on to the next file, and on
    ''' CANCELLED it drops all results.
    ''' </summary>
    Private Const mSEARCH_FINISHED As Integer = vbObjectError + 100
    Private Const mSEARCH_CANCELLED As Integer = vbObjectError + 101
    Private Const miMAX_HITS As Integer = 4000
    Private Const mdblRESULT_EXPECTED_PERCENT As Double = 0.6

    Private Const msTAG_SEARCHITEM As String = "SrchItem"
    Private Const msATT_SEARCHITEM_WORD As String = "word"
    Private Const msTAG_ITEMNODE As String = "ItemNode"
    Private Const msATT_ITEMNODE_THITS As String = "t_hits"
    ''' <summary>
    ''' Appended to file names where only the first character picks the file, e.g. "7(X).XML" for
    ''' every numeric head longer than one character.
    ''' </summary>
    Private Const msANY_POST_CHARS_POSTFIX As String = "(X)"

    Private Const msNUMERIC_DIR As String = "_Num\"
    Private Const msSPECIAL_DIR As String = "_Spec\"
    Private Const msSPECIAL_CHAR_FILENAME As String = "misc"


    ''' <summary>
    ''' Keyed by WordKey of a searched word; each entry holds that word's CSearchHitInfo objects in
    ''' falling order of hits, as AddToResultColl keeps them.
    ''' </summary>
    Private mcolWords As Collection   'It's a collection of collections
    Private marrsSortedWords() As String
    ''' <summary>
    ''' mlngSearchIndex and mlngSearchCount mark the run of marrsSortedWords that shares the current
    ''' index file. GetPathToSearch moves them, and the callbacks match only inside that slice; -1
    ''' means no run has been taken yet.
    ''' </summary>
    Private mlngSearchIndex As Integer
    Private mlngSearchCount As Integer
    ''' <summary>
    ''' Counts the matched words of the current file, in case-sensitive mode only, so that the parse
    ''' can stop once every word of the run has been seen.
    ''' </summary>
    Private mlngSearchWordsRead As Integer
    ''' <summary>
    ''' True from the start of a matched SrchItem to its end, so only ItemNodes under a searched
    ''' word are read.
    ''' </summary>
    Private mbWordFound As Boolean
    ''' <summary>
    ''' True inside an ItemNode whose t_hits was numeric; it gates both the gathering of link text
    ''' and the add at the node's end.
    ''' </summary>
    Private mbReadItemNodeChar As Boolean
    '     "Tech Area"  ( "KeyWordArray", "Details Link")  
    Private mcolWordResult As Collection
    ''' <summary>
    ''' miHits and msItemNodeLink hold the hit count and the link of the ItemNode being read.
    ''' </summary>
    Private miHits As Integer
    ''' <summary>
    ''' vbTextCompare unless FindWords was called with bMatchCase; it also picks which end-of-file
    ''' test endElement uses.
    ''' </summary>
    Private miCompareOption As Integer
    Private msCurSearchWord As String
    ''' <summary>
    ''' Name of the knowledge base being parsed, stamped on each new hit as HitArea.
    ''' </summary>
    Private msCurSearchArea As String
    ''' <summary>
    ''' Word of the SrchItem being read, as GNCheckSpecialCharecters returns it; endElement's
    ''' text-mode stop test compares it.
    ''' </summary>
    Private msSearchTagWord As String
    'have to stop the search
    Private mbStopSearch As Boolean
    ''' <summary>
    ''' Rebuilt by each FindWords call; it holds "number : description" for each file that failed to
    ''' parse.
    ''' </summary>
    Private mcolErrors As Collection

    'Member needed to calculate and fire the evtSearchStatus event
    Private miKBsToSearch As Integer
    ''' <summary>
    ''' Set in FindWords, whose loop runs only while both counts are above zero.
    ''' </summary>
    Private mlngWordsToSearch As Integer

    ''' <summary>
    ''' When not empty, index words that don't contain this text are skipped before any matching.
    ''' </summary>
    Private mstrPartialWord As String
    Private msItemNodeLink As String

    Private Sub Class_Initialize_Renamed()
        Try
            msCurSearchWord = Nothing
            msSearchTagWord = Nothing
            msCurSearchArea = Nothing
            ' Matching ignores case until FindWords sets the option, and the -1 values make the
            ' first GetPathToSearch call start at word 0.
            miCompareOption = vbTextCompare
            mlngSearchCount = -1
            mlngSearchIndex = -1
            miKBsToSearch = 0
            mlngWordsToSearch = 0

        Catch objException As Exception
            MessageBox.Show(objException.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Removing item 1 Count times empties mcolWords but keeps the same object, so FindWords can
    ''' reuse it; a Nothing mcolWords is left as it is.
    ''' </summary>
    Private Sub CleanCollection()
        Dim iLoopCount As Integer, iIndex As Integer
        Try
            If Not mcolWords Is Nothing Then
                iLoopCount = mcolWords.Count
                For iIndex = 1 To iLoopCount
                    mcolWords.Remove(1)
                Next
            End If
        Catch objException As Exception
            MessageBox.Show(objException.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Looks only in the current run, marrsSortedWords(mlngSearchIndex) through mlngSearchIndex +
    ''' mlngSearchCount - 1, using miCompareOption. rlngRetIndex is the offset inside the run, not
    ''' an array index: a run starting at 3 with the match at 4 returns 1. When nothing matches,
    ''' rlngRetIndex is left unchanged.
    ''' </summary>
    Private Overloads Function GetMatchedSearchWord(ByVal sWord As String, ByRef rlngRetIndex As Integer) As Boolean
        'This is a comparer function,
        'given the string.
        'It will see if there is any match in the 
        'array.
        Dim iIndex As Integer
        Try
            GetMatchedSearchWord = False
            For iIndex = 0 To mlngSearchCount - 1
                If StrComp(sWord, marrsSortedWords(mlngSearchIndex + iIndex), miCompareOption) = 0 Then
                    GetMatchedSearchWord = True
                    rlngRetIndex = iIndex
                    Exit For
                End If
            Next
        Catch objException As Exception
            GetMatchedSearchWord = False
        End Try
    End Function

    ''' <summary>
    ''' Positions are 1-based; an index out of range, or no current collection, gives Nothing.
    ''' </summary>
    Private Function GetResultInfoFromColl(ByVal iIndex As Integer) As CSearchHitInfo
        Try
            If Not mcolWordResult Is Nothing Then
                If iIndex >= 1 And iIndex <= mcolWordResult.Count Then
                    GetResultInfoFromColl = CType(mcolWordResult.Item(iIndex), CSearchHitInfo)
                End If
            End If
        Catch objException As Exception
            MessageBox.Show(objException.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Function

    ''' <summary>
    ''' mcolWordResult runs from most to fewest hits, so a larger Hits at iMid moves the search
    ''' right. The result is the position to insert after, or 0 to go first. E.g. with hits 9,5,2
    ''' and iHit 4: iMid 2 (5&gt;4) sets iLeft 3, iMid 3 (2&lt;4) sets iRight 2, and the loop ends
    ''' with iMid 2, so the 4 goes after the 5. iHit 10 ends at 0. An equal count stops at the
    ''' matching item and goes just after it. Any failure answers 0, which places the hit first.
    ''' </summary>
    Private Function FindInsertPosition(ByVal iHit As Integer) As Integer
        'Binary search for the insert position.
        '
        Dim iMid As Integer
        Dim iLeft As Integer
        Dim iRight As Integer
        Dim objHitInfo As CSearchHitInfo
        Try
            iLeft = 1
            iRight = mcolWordResult.Count
            iMid = (iLeft + iRight) \ 2
            FindInsertPosition = 0
            While (iLeft <= iRight)
                objHitInfo = GetResultInfoFromColl(iMid)
                If Not objHitInfo Is Nothing Then
                    If objHitInfo.Hits > iHit Then
                        iLeft = iMid + 1
                    ElseIf objHitInfo.Hits < iHit Then
                        iRight = iMid - 1
                    Else
                        Exit While
                    End If

                End If
                iMid = (iLeft + iRight) \ 2
            End While
            FindInsertPosition = iMid
        Catch objException As Exception
            FindInsertPosition = 0
        End Try
    End Function

    ''' <summary>
    ''' Returns iHitCount plus the Hits already stored under sKey in mcolWordResult. When no entry
    ''' exists, or the lookup fails in any way, it returns iHitCount alone.
    ''' </summary>
    Private Function GetCombinedHitCount(ByVal sKey As String, ByVal iHitCount As Integer) As Integer
        Dim objHitInfo As CSearchHitInfo
        Try
            GetCombinedHitCount = iHitCount
            objHitInfo = CType(mcolWordResult.Item(sKey), CSearchHitInfo)
            If Not objHitInfo Is Nothing Then
                GetCombinedHitCount = iHitCount + objHitInfo.Hits
                Return GetCombinedHitCount
            End If
        Catch objException As Exception
            If Err.Number = gERR_ITEM_NOT_FOUND Then 'Item not found return the iHitCount, as it is.
                GetCombinedHitCount = iHitCount
                Exit Function
            End If
            GetCombinedHitCount = iHitCount
        End Try
    End Function

    ''' <summary>
    ''' Each per-word collection holds at most one entry per GNKey, because the stored entry is
    ''' removed before the combined one is added. Nothing happens when no word collection is
    ''' current. Errors are raised again with this method as source.
    ''' </summary>
    Private Sub AddToResultColl(ByVal sKBLink As String, ByVal iHits As Integer)
        Dim iInsertPos As Integer
        Dim objHitInfo As CSearchHitInfo
        Dim sKey As String
        On Error GoTo L0
        If Not mcolWordResult Is Nothing Then
            objHitInfo = New CSearchHitInfo
            objHitInfo.HitArea = msCurSearchArea
            objHitInfo.Hits = iHits
            objHitInfo.KBLink = sKBLink
            sKey = GNKey(objHitInfo)

            ' A link already stored for this word and area gets the new hits added, e.g. 3 stored
            ' plus 2 now gives 5. The stored entry leaves first, so the sum is inserted at its
            ' place in the order.
            iHits = GetCombinedHitCount(sKey, iHits)
            If mcolWordResult.Contains(sKey) Then mcolWordResult.Remove(sKey)
            objHitInfo.Hits = iHits
            iInsertPos = FindInsertPosition(iHits)
            ' With position 0 the hit goes before item 1; otherwise it goes after the item
            ' FindInsertPosition found.
            If mcolWordResult.Count = 0 Then
                mcolWordResult.Add(objHitInfo, sKey)
            Else
                If iInsertPos = 0 Then
                    mcolWordResult.Add(objHitInfo, sKey, 1)
                Else
                    mcolWordResult.Add(objHitInfo, sKey, , iInsertPos)
                End If
            End If
        End If
        Exit Sub
' The stored entry leaves before Add, so Add never finds the key in use.
L0:
        Err.Raise(Err.Number, "CIndexContentHandler :: AddToResultColl")
    End Sub

    ''' <summary>
    ''' The key is the word followed by the index of its first exact, case-sensitive match in
    ''' marrsSortedWords, e.g. "dog1" for "dog" in {"cat","dog"}. Collection keys ignore case, so
    ''' the suffix is what keeps "Cat" and "cat" in separate entries. Repeated words share their
    ''' first index and so share one entry. A word not in the array gives Nothing.
    ''' </summary>
    Private Function WordKey(ByVal sWord As String) As String
        Dim sItem As Object, iIndex As Integer
        Try
            WordKey = Nothing
            iIndex = 0
            For Each sItem In marrsSortedWords
                If sWord = sItem Then
                    WordKey = sWord & CStr(iIndex)
                    Exit For
                End If
                iIndex = iIndex + 1
            Next
        Catch objException As Exception
            MessageBox.Show(objException.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
            WordKey = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the word's collection from mcolWords, or Nothing when it has none. With bCreate, a
    ''' lookup that fails with gERR_ITEM_NOT_FOUND jumps to L0, which sets bCreateInternal and
    ''' resumes after the lookup, so a new empty collection is added and returned. Any other error,
    ''' or a miss without bCreate, leaves through the end of L0 with Nothing.
    ''' </summary>
    Private Function GetResultCollection(ByVal sWord As String, Optional ByVal bCreate As Boolean = False) As Collection
        Dim colNew As Collection
        Dim sKey As String
        Dim bCreateInternal As Boolean
        On Error GoTo L0
        If mcolWords Is Nothing Then
            Exit Function
        End If
        bCreateInternal = False
        sKey = WordKey(sWord)
        Err.Clear()
        GetResultCollection = CType(mcolWords.Item(sKey), Collection)
        If bCreateInternal Then
            colNew = New Collection
            mcolWords.Add(colNew, sKey)
            GetResultCollection = colNew
        End If
        Exit Function
L0:
        If Err.Number = gERR_ITEM_NOT_FOUND And bCreate Then
            Err.Clear()
            bCreateInternal = True
            Resume Next
        End If
    End Function

    ''' <summary>
    ''' From here on, marrsSortedWords is what all grouping and matching use. GetPathToSearch joins
    ''' only neighbouring words, so words that share their first two letters but are not next to
    ''' each other are searched in separate passes over the same file.
    ''' </summary>
    Private Sub CopySearchWords(ByRef rarrsWords() As String)
        Dim iSize As Integer
        Try
            iSize = GNlngGetArraySize(rarrsWords)
            If iSize > 0 Then
                ReDim marrsSortedWords(iSize - 1)
            End If

            marrsSortedWords = CType(Microsoft.VisualBasic.Compatibility.VB6.CopyArray(rarrsWords), String())
        Catch objException As Exception
            MessageBox.Show(objException.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Only ASCII letters count; any other character answers False, and so does an empty string,
    ''' because Asc fails on it.
    ''' </summary>
    Private Function IsAlpha(ByVal sChar As String) As Boolean
        Dim iChar As Integer
        Try
            IsAlpha = False
            iChar = Asc(sChar)
            If (iChar >= Asc("A") And iChar <= Asc("Z")) Or (iChar >= Asc("a") And iChar <= Asc("z")) Then
                IsAlpha = True
                Exit Function
            End If
        Catch objException As Exception
            IsAlpha = False
        End Try
    End Function

    ''' <summary>
    ''' Maps the one- or two-character head of a run to a path under Search_Words. E.g. "AB" gives
    ''' "A\AB.XML"; "A" or "A1" gives "A\A.XML"; "7" gives "_Num\7.XML"; "7A" gives "_Num\7(X).XML";
    ''' "#" gives "_Spec\#(X).XML".
    ''' </summary>
    Private Function GetFilePath(ByVal sGroupChars As String) As String
        Dim sFileNameIndex As String
        Dim sSecondLetter As String
        Try
            GetFilePath = Nothing
            sFileNameIndex = Left(sGroupChars, 1)
            If IsNumeric(sFileNameIndex) Then
                GetFilePath = msNUMERIC_DIR
                If Len(sGroupChars) = 1 Then
                    GetFilePath = GetFilePath & sGroupChars & ".XML"
                Else
                    GetFilePath = GetFilePath & sFileNameIndex & msANY_POST_CHARS_POSTFIX & ".XML"
                End If
            ElseIf IsAlpha(sFileNameIndex) Then
                GetFilePath = sFileNameIndex & "\"
                sSecondLetter = Mid(sGroupChars, 2, 1)
                If Len(sGroupChars) = 1 Or Not IsAlpha(sSecondLetter) Then
                    GetFilePath = GetFilePath & sFileNameIndex & ".XML"
                Else
                    GetFilePath = GetFilePath & sGroupChars & ".XML"
                End If
            Else
                ' A character with a code above 128 gets a folder and a file named after the first
                ' character alone.
                If AscW(sFileNameIndex) > 128 Then
                    'For a char like the Chinese char's etc
                    GetFilePath = GetFilePath & sFileNameIndex & "\" & sFileNameIndex & ".XML"
                Else
                    'Special characters
                    GetFilePath = msSPECIAL_DIR
                    ' These nine characters can't appear in Windows file names, so they all share
                    ' _Spec\misc.XML.
                    If StrComp(sFileNameIndex, "\") = 0 Or StrComp(sFileNameIndex, "/") = 0 Or StrComp(sFileNameIndex, ":") = 0 Or _
                       StrComp(sFileNameIndex, "*") = 0 Or StrComp(sFileNameIndex, "?") = 0 Or StrComp(sFileNameIndex, """") = 0 Or _
                       StrComp(sFileNameIndex, "<") = 0 Or StrComp(sFileNameIndex, ">") = 0 Or StrComp(sFileNameIndex, "|") = 0 Then
                        GetFilePath = GetFilePath & msSPECIAL_CHAR_FILENAME & ".XML"
                    Else
                        GetFilePath = GetFilePath & sFileNameIndex & msANY_POST_CHARS_POSTFIX & ".XML"
                    End If
                End If
            End If
        Catch objException As Exception
            MessageBox.Show(objException.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
            GetFilePath = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Advances to the next run. The new start is the old start plus the old count, and the run
    ''' grows while the upper-cased first two characters stay equal. E.g. for
    ''' {"apple","apply","banana"}, the first call gives index 0, count 2 and
    ''' "Search_Words\A\AP.XML". The second gives index 2, count 1 and "Search_Words\B\BA.XML". The
    ''' third finds index 3 past the end and answers False, which ends FindWords' loop. An empty
    ''' array also answers False.
    ''' </summary>
    Private Function GetPathToSearch(ByRef rsRetPath As String) As Boolean
        Dim sHeadChar As String, sNewHeadChar As String
        Dim iIndex As Integer, iArrSize As Integer
        Try
            GetPathToSearch = False
            iArrSize = GNlngGetArraySize(marrsSortedWords)
            If iArrSize = 0 Then
                Exit Function
            End If
            If mlngSearchCount < 0 Then
                mlngSearchCount = 0
            End If
            If mlngSearchIndex < 0 Then
                mlngSearchIndex = 0
            Else
                'Adjust the SearchIndex
                mlngSearchIndex = mlngSearchIndex + mlngSearchCount
                mlngSearchCount = 0
            End If
            If mlngSearchIndex >= iArrSize Then Exit Function
            iArrSize = iArrSize - 1
            ' Upper-casing puts "Apple" and "apple" in the same run and file.
            sHeadChar = UCase(Left(marrsSortedWords(mlngSearchIndex), 2))
            mlngSearchCount = 1
            For iIndex = (mlngSearchIndex + 1) To iArrSize 'The End of the Array
                sNewHeadChar = UCase(Left(marrsSortedWords(iIndex), 2))
                If StrComp(sHeadChar, sNewHeadChar) <> 0 Then
                    'All the similar words have been processed
                    'break
                    Exit For
                End If
                mlngSearchCount = mlngSearchCount + 1
            Next
            rsRetPath = "Search_Words\" & GetFilePath(sHeadChar)
            GetPathToSearch = True
        Catch objException As Exception
            MessageBox.Show(objException.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
            GetPathToSearch = False
        End Try
    End Function

    ''' <summary>
    ''' Any lookup failure, a missing key included, answers False.
    ''' </summary>
    Private Function IsInColl(ByVal sKey As String, ByRef rcolData As Collection) As Boolean
        'Check whether sKey Collection object/value,
        'exists in rcolData.
        Dim colTemp As Collection
        Try
            IsInColl = False
            If Not rcolData Is Nothing Then
                colTemp = CType(rcolData.Item(sKey), Collection)
                If Not colTemp Is Nothing Then
                    IsInColl = True
                End If
            End If
        Catch objException As Exception
            IsInColl = False
        End Try
    End Function

    ''' <summary>
    ''' Reorders mcolWords by the size of each word's collection. Counts are gathered per array
    ''' word, with 0 for words that have no collection, and sorted by GNBubbleSort. Then, for each
    ''' count in that order, the first word not yet placed that has that many hits is taken, so each
    ''' count is used by one word and ties go in array order. E.g. counts a=2, b=0, c=5, sorted as
    ''' 0,2,5, place b, a, c and leave mcolWords as c, a, b.
    ''' </summary>
    Private Sub SortOnNumberOfHits()
        Dim arriSortedNoHits() As Integer
        Dim arrsSortedWords() As String
        Dim colHitCount As Collection
        Dim colTemp As Collection
        Dim iArrSize As Integer
        Dim iArr1 As Integer
        Dim iArr2 As Integer
        Dim iArrSortedWordsInd As Integer
        Dim sCheckKey As String

        Try
            iArrSize = GNlngGetArraySize(marrsSortedWords)
            If iArrSize <= 0 Then
                Exit Sub
            End If
            iArrSize = iArrSize - 1

            ReDim arriSortedNoHits(iArrSize)
            ReDim arrsSortedWords(iArrSize)
            For iArr1 = 0 To iArrSize
                colTemp = GetResultCollection(marrsSortedWords(iArr1))
                If Not colTemp Is Nothing Then
                    arriSortedNoHits(iArr1) = colTemp.Count
                End If
            Next

            GNBubbleSort(arriSortedNoHits)

            colHitCount = New Collection
            iArrSortedWordsInd = 0
            For iArr1 = 0 To iArrSize
                For iArr2 = 0 To iArrSize
                    colTemp = GetResultCollection(marrsSortedWords(iArr2))
                    If Not colTemp Is Nothing Then
                        sCheckKey = WordKey(marrsSortedWords(iArr2))
                        If colTemp.Count = arriSortedNoHits(iArr1) And Not IsInColl(sCheckKey, colHitCount) Then
                            If colHitCount.Count = 0 Then
                                colHitCount.Add(colTemp, sCheckKey)
                            Else
                                colHitCount.Add(colTemp, sCheckKey, 1)
                            End If
                            arrsSortedWords(iArrSortedWordsInd) = marrsSortedWords(iArr2)
                            iArrSortedWordsInd = iArrSortedWordsInd + 1
                            ' Setting the loop variable past its end leaves the inner loop after
                            ' the first word placed for this count.
                            iArr2 = iArrSize + 1
                        End If
                    End If
                Next
            Next

            ' Re-adding relies on colHitCount holding as many entries as mcolWords. Because
            ' colHitCount is reversed, arrsSortedWords(n - iArr1) gives the key of
            ' colHitCount(iArr1).
            iArrSortedWordsInd = mcolWords.Count()
            For iArr1 = 1 To iArrSortedWordsInd
                mcolWords.Remove(1)
            Next
            For iArr1 = 1 To iArrSortedWordsInd
                If mcolWords.Count = 0 Then
                    mcolWords.Add(colHitCount(iArr1), WordKey(arrsSortedWords(iArrSortedWordsInd - iArr1)))
                Else
                    ' Adding after item iArr1 - 1 keeps the order of colHitCount, which holds the
                    ' words in the reverse order of arrsSortedWords.
                    mcolWords.Add(colHitCount(iArr1), WordKey(arrsSortedWords(iArrSortedWordsInd - iArr1)), , iArr1 - 1)
                End If
            Next

            ' This clears colHitCount only; the per-word collections stay referenced by mcolWords.
            iArrSortedWordsInd = colHitCount.Count
            For iArr1 = 1 To iArrSortedWordsInd
                colHitCount.Remove(1)
            Next
        Catch objException As Exception
            MessageBox.Show(objException.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Sums the entries over all words, so a page hit by two words counts twice.
    ''' </summary>
    Private Function GetResultCount() As Integer
        Dim colEachWordResult As Collection
        Try
            GetResultCount = 0
            If Not mcolWords Is Nothing Then
                For Each colEachWordResult In mcolWords
                    If Not colEachWordResult Is Nothing Then
                        GetResultCount = GetResultCount + colEachWordResult.Count
                    End If
                Next
            End If
        Catch objException As Exception
            GetResultCount = 0
        End Try
    End Function

    ''' <summary>
    ''' Answers False only when sKB equals a hidden area exactly, case included. A Nothing array
    ''' fails in For Each and lands in the Catch, which answers True.
    ''' </summary>
    Private Function SearchThisKB(ByVal sKB As String, ByRef rarrsHiddenAreas() As String) As Boolean
        Dim sHiddenArea As Object
        Try
            SearchThisKB = True
            For Each sHiddenArea In rarrsHiddenAreas
                If StrComp(CStr(sHiddenArea), sKB, CompareMethod.Binary) = 0 Then
                    SearchThisKB = False
                    Exit For
                End If
            Next
        Catch objException As Exception
            SearchThisKB = True
        End Try
    End Function

    ''' <summary>Every hit of the last FindWords, word after word.</summary>
    Friend ReadOnly Property resultColl() As Collection
        Get
            Return MergedHits(False, False)
        End Get
    End Property

    ''' <summary>The hits of the last FindWords with each page once, its hits added up over the words.</summary>
    Friend ReadOnly Property ResultCollUsingUniqueWords() As Collection
        Get
            Return MergedHits(True, False)
        End Get
    End Property

    ''' <summary>The pages that every searched word hit, once each, with their hits added up.</summary>
    Friend ReadOnly Property ResultCollUsingMultipleMatchList() As Collection
        Get
            Return MergedHits(True, True)
        End Get
    End Property

    ''' <summary>
    ''' Walks mcolWords in its current order. Without bUnique, the stored hit objects themselves are
    ''' returned, without keys. With bUnique, each GNKey gets one new CSearchHitInfo holding the
    ''' summed Hits, so stored counts are not changed. dictWordCount counts how many word
    ''' collections held each key, at most one per word. bInEveryWord then drops keys seen in fewer
    ''' collections than mcolWords has. E.g. with two words, a page with 3 and 4 hits stays with 7;
    ''' a page hit by one word only is removed.
    ''' </summary>
    Private Function MergedHits(ByVal bUnique As Boolean, ByVal bInEveryWord As Boolean) As Collection
        Dim colResult As New Collection, dictWordCount As New Dictionary(Of String, Integer)
        If mcolWords Is Nothing Then Return colResult
        For Each colWord As Collection In mcolWords
            For Each objHit As CSearchHitInfo In colWord
                Dim sKey As String = GNKey(objHit)
                If Not bUnique Then
                    colResult.Add(objHit)
                ElseIf colResult.Contains(sKey) Then
                    CType(colResult.Item(sKey), CSearchHitInfo).Hits += objHit.Hits
                    dictWordCount(sKey) += 1
                Else
                    colResult.Add(New CSearchHitInfo With {.HitArea = objHit.HitArea, .KBLink = objHit.KBLink, .Hits = objHit.Hits}, sKey)
                    dictWordCount(sKey) = 1
                End If
            Next
        Next
        If bInEveryWord Then
            For Each pair As KeyValuePair(Of String, Integer) In dictWordCount
                If pair.Value < mcolWords.Count Then colResult.Remove(pair.Key)
            Next
        End If
        Return colResult
    End Function


    ''' <summary>
    ''' Read at every element start and end. Setting it True during a parse raises mSEARCH_CANCELLED
    ''' at the next element, and FindWords then clears all results and returns 0. FindWords sets it
    ''' False on entry.
    ''' </summary>
    Friend Property StopSearch() As Boolean
        Get
            Try
                StopSearch = mbStopSearch
            Catch objException As Exception
                MessageBox.Show(objException.Message, "stopsearch")
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                mbStopSearch = Value
            Catch objException As Exception
                MessageBox.Show(objException.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The locator is not used; the empty setter only satisfies the interface.
    ''' </summary>
    Private WriteOnly Property IVBSAXContentHandler_documentLocator() As IVBSAXLocator Implements Interop.MSXML2.IVBSAXContentHandler.documentLocator
        Set(ByVal Value As IVBSAXLocator)

        End Set
    End Property

    ''' <summary>
    ''' Default property. The word is looked up by its spelling in the array, as WordKey finds it. A
    ''' word with no hits collection gives Nothing, and no collection is ever created here.
    ''' </summary>
    Default Public ReadOnly Property KBLinksByWord(ByVal sWord As String) As Collection
        Get
            Try
                KBLinksByWord = GetResultCollection(sWord)
            Catch objException As Exception
                MessageBox.Show(objException.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Takes a 1-based position in mcolWords, which after FindWords follows SortOnNumberOfHits'
    ''' order; a position out of range gives Nothing.
    ''' </summary>
    Public ReadOnly Property KBLinksByIndex(ByVal iIndex As Integer) As Collection
        Get
            Try
                If Not mcolWords Is Nothing Then
                    If iIndex >= 1 And iIndex <= mcolWords.Count Then
                        KBLinksByIndex = CType(mcolWords.Item(iIndex), Collection)
                    End If
                End If
            Catch objException As Exception
                MessageBox.Show(objException.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Try
        End Get
    End Property

    Friend ReadOnly Property Errors() As Collection
        Get
            Try
                Return mcolErrors
            Catch objException As Exception
                MessageBox.Show(objException.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Try
        End Get
    End Property

    Public Property PartialWord() As String
        Get
            Try
                Return mstrPartialWord
            Catch objException As Exception
                MessageBox.Show(objException.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                mstrPartialWord = Value
            Catch objException As Exception
                MessageBox.Show(objException.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Each element start checks StopSearch first. For a SrchItem, the word is filtered by
    ''' PartialWord and matched within the current run; a match makes the searched word current and
    ''' creates its collection if needed. An ItemNode is read only while a matched word is open, and
    ''' only when its t_hits is numeric.
    ''' </summary>
    Private Sub IVBSAXContentHandler_startElement(ByRef strNamespaceURI As String, ByRef strLocalName As String, ByRef strQName As String, ByVal attributes As Interop.MSXML2.IVBSAXAttributes) Implements Interop.MSXML2.IVBSAXContentHandler.startElement
        'mcolWords is a collection of collections
        'Its indexed by the SearchWord (which is retrieved from the TITLE attribute)
        Dim iWordIndex As Integer
        Try
            If StopSearch Then
                Err.Clear()
                Err.Number = mSEARCH_CANCELLED
                Err.Raise(Err.Number)
            End If
            If StrComp(strLocalName, msTAG_SEARCHITEM) = 0 Then
                'Next we get the Word from the Attributes
                msSearchTagWord = attributes.getValueFromName(strNamespaceURI, msATT_SEARCHITEM_WORD)
                ' The word is filtered and matched as GNCheckSpecialCharecters returns it, not as
                ' read from the attribute.
                msSearchTagWord = GNCheckSpecialCharecters(msSearchTagWord)

                If Len(mstrPartialWord) > 0 Then
                    If InStr(1, msSearchTagWord, mstrPartialWord, miCompareOption) <= 0 Then
                        'Forget the word if PartialWord isn't found in it.
                        Exit Sub
                    End If
                End If

                If GetMatchedSearchWord(msSearchTagWord, iWordIndex) Then
                    'Set the root collection object
                    mbWordFound = True
                    ' The array's spelling is used rather than the index file's, so a text-compare
                    ' match of "APPLE" still files its hits under the searched "apple".
                    msCurSearchWord = marrsSortedWords(mlngSearchIndex + iWordIndex)
                    mcolWordResult = GetResultCollection(msCurSearchWord, True)
                End If

            ElseIf StrComp(strLocalName, msTAG_ITEMNODE) = 0 And mbWordFound Then
                'Next we also get another attribute, namely the "Hits"

                Dim sTempHits As String = attributes.getValueFromName(strNamespaceURI, msATT_ITEMNODE_THITS)
                If IsNumeric(sTempHits) Then
                    miHits = CType(sTempHits, Integer)
                    mbReadItemNodeChar = True
                    ' The link text starts empty; characters appends to it until the node ends.
                    msItemNodeLink = Nothing
                End If
            End If
        Catch objException As Exception
            ' The error is raised again with the same number, which is what FindWords' L0 handler
            ' checks.
            Err.Raise(Err.Number, msCLASS_NAME & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Ends the parse early in two cases. In case-sensitive mode, it stops once mlngSearchWordsRead
    ''' reaches the run's count. In text mode, it stops when an unmatched SrchItem carries the last
    ''' word of the run, case included. The end of a read ItemNode hands its hits and gathered link
    ''' to AddToResultColl.
    ''' </summary>
    Private Sub IVBSAXContentHandler_endElement(ByRef strNamespaceURI As String, ByRef strLocalName As String, ByRef strQName As String) Implements Interop.MSXML2.IVBSAXContentHandler.endElement
        Dim sWordToFind As String
        Try
            If StopSearch Then
                Err.Clear()
                Err.Number = mSEARCH_CANCELLED
                Err.Raise(Err.Number)
            End If

            If Not (mbWordFound) Then
                'This portion is to take care of the things
                'If a word is available in the Index file and it
                'is not present in the Search file
                If StrComp(strLocalName, msTAG_SEARCHITEM) = 0 Then
                    'Where is it matched
                    If miCompareOption = vbTextCompare Then
                        ' This is the last word of the current run.
                        sWordToFind = marrsSortedWords(mlngSearchIndex + mlngSearchCount - 1)
                        'Compare it with the data in the collection
                        If StrComp(msSearchTagWord, sWordToFind, CompareMethod.Binary) = 0 Then
                            'We are at the end, so, finish
                            Err.Clear()
                            Err.Number = mSEARCH_FINISHED
                            Err.Raise(Err.Number)
                        End If
                    End If

                End If
                Exit Sub
            End If


            If StrComp(strLocalName, msTAG_SEARCHITEM) = 0 Then
                mbWordFound = False
                If miCompareOption = vbBinaryCompare Then
                    mlngSearchWordsRead = mlngSearchWordsRead + 1
                    If mlngSearchWordsRead >= mlngSearchCount Then
                        'We have already found all the words we want.
                        'so, exit from the search process. No point
                        'iterating the rest of the xml file
                        Err.Clear()
                        Err.Number = mSEARCH_FINISHED
                        Err.Raise(Err.Number)
                    End If
                    msCurSearchWord = marrsSortedWords(mlngSearchIndex + mlngSearchWordsRead)
                End If
            ElseIf StrComp(strLocalName, msTAG_ITEMNODE) = 0 Then
                If mbReadItemNodeChar Then AddToResultColl(msItemNodeLink, miHits)
                ' The flag is cleared even when the node had no numeric t_hits, so text after the
                ' node is not gathered.
                mbReadItemNodeChar = False
            End If
        Catch objException As Exception
            Err.Raise(Err.Number, msCLASS_NAME & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub IVBSAXContentHandler_characters(ByRef strChars As String) Implements Interop.MSXML2.IVBSAXContentHandler.characters
        'here we will save the Hits as well as the Link
        'URL.
        'Once we get it, then we will save it
        'under the mcolSearchWordResult object
        'against its search word
        Try
            ' The element text is the link. It may come in several calls, so it is gathered here
            ' and added at the end of the node.
            If mbWordFound And mbReadItemNodeChar Then
                msItemNodeLink = msItemNodeLink & strChars
            End If
        Catch objException As Exception
            MessageBox.Show(objException.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub IVBSAXContentHandler_endDocument() Implements Interop.MSXML2.IVBSAXContentHandler.endDocument

    End Sub

    Private Sub IVBSAXContentHandler_endPrefixMapping(ByRef strPrefix As String) Implements Interop.MSXML2.IVBSAXContentHandler.endPrefixMapping

    End Sub

    Private Sub IVBSAXContentHandler_ignorableWhitespace(ByRef strChars As String) Implements Interop.MSXML2.IVBSAXContentHandler.ignorableWhitespace

    End Sub

    Private Sub IVBSAXContentHandler_processingInstruction(ByRef target As String, ByRef data As String) Implements Interop.MSXML2.IVBSAXContentHandler.processingInstruction

    End Sub

    Private Sub IVBSAXContentHandler_skippedEntity(ByRef strName As String) Implements Interop.MSXML2.IVBSAXContentHandler.skippedEntity

    End Sub

    ''' <summary>
    ''' Each parse starts with no open word and no open node.
    ''' </summary>
    Private Sub IVBSAXContentHandler_startDocument() Implements Interop.MSXML2.IVBSAXContentHandler.startDocument
        Try
            mbWordFound = False
            mbReadItemNodeChar = False
        Catch objException As Exception
            MessageBox.Show(objException.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    Private Sub IVBSAXContentHandler_startPrefixMapping(ByRef strPrefix As String, ByRef strURI As String) Implements Interop.MSXML2.IVBSAXContentHandler.startPrefixMapping

    End Sub

    ''' <summary>
    ''' Runs a whole search and returns the total number of hit entries, or 0 when cancelled; setup
    ''' failures are raised with this method as source. Results from earlier calls are cleared
    ''' first. Words are taken in runs from GetPathToSearch, and each run's file is parsed once per
    ''' knowledge base not in rarrsHideAreas. A failing file is logged in Errors while the search
    ''' goes on.
    ''' </summary>
    Public Function FindWords(ByRef rarrsWords() As String, ByRef rarrsHideAreas() As String, Optional ByVal bMatchCase As Boolean = False) As Integer
        Dim colItem As Collection
        Dim objXMLSearchReader As New SAXXMLReader40Class()
        Dim sSearchDirPath As String
        Dim sItem As Object
        Dim lngTotalKBs As Integer
        Dim lngPerDone As Integer
        Dim lngTotalKBWordsToSearch As Integer
        Dim objVBSAXErrorHandler As ErrorHandlerImpl
        Dim objWebInfo As KB_Utilities.cWebInfo

        On Error GoTo L1

        Dim strURL As String
        StopSearch = False

        FindWords = -1
        miKBsToSearch = 0
        mlngWordsToSearch = 0

        ' GNGetProducts gives the knowledge base names; when it returns Nothing or an empty
        ' collection, gERR_NO_KB_INSTALLED is raised.
        colItem = GNGetProducts()
        If colItem Is Nothing Then
            Err.Description = GNGetResString(gERR_NO_KB_INSTALLED)
            Err.Number = vbObjectError + gERR_NO_KB_INSTALLED
            Err.Raise(Err.Number)
        ElseIf colItem.Count = 0 Then
            Err.Description = GNGetResString(gERR_NO_KB_INSTALLED)
            Err.Number = vbObjectError + gERR_NO_KB_INSTALLED
            Err.Raise(Err.Number)
        End If
        If mcolWords Is Nothing Then
            mcolWords = New Collection
        End If

        mcolErrors = New Collection

        CleanCollection()
        mlngSearchCount = -1
        mlngSearchIndex = -1

        CopySearchWords(rarrsWords)

        If bMatchCase Then
            miCompareOption = vbBinaryCompare
        Else
            miCompareOption = vbTextCompare
        End If

        objVBSAXErrorHandler = New ErrorHandlerImpl()

        objXMLSearchReader.contentHandler = Me
        objXMLSearchReader.errorHandler = objVBSAXErrorHandler
        ' Turns off loading of external entities, so the parser does not fetch content that the
        ' index files reference.
        objXMLSearchReader.putFeature("http://xml.org/sax/features/external-general-entities", False)
        objXMLSearchReader.putFeature("http://xml.org/sax/features/external-parameter-entities", False)

        objWebInfo = New KB_Utilities.cWebInfo

        miKBsToSearch = 0
        For Each sItem In colItem
            If SearchThisKB(CStr(sItem), rarrsHideAreas) Then miKBsToSearch = miKBsToSearch + 1
        Next
        ' Copies the count to CHitListView.miKBsToSearch.
        CHitListView.miKBsToSearch = miKBsToSearch

        mlngWordsToSearch = GNlngGetArraySize(marrsSortedWords)

        'Now calculate the lngTotalKBWordsToSearch
        lngTotalKBWordsToSearch = colItem.Count * mlngWordsToSearch

        lngTotalKBs = 0
        While mlngWordsToSearch > 0 And miKBsToSearch > 0 'Iterate, untill the end of words
            'Extract the word from the array, and form the path
            'Call the GetPathToSearch function, to retrieve the
            'Relative path name to traverse.
            sSearchDirPath = Nothing
            ' GetPathToSearch answers False after the last run, which ends the loop.
            If Not GetPathToSearch(sSearchDirPath) Then Exit While  'Avoid Infinite loop
            For Each sItem In colItem
                'Check whether this Knowledge Base needs to be searched
                If SearchThisKB(CStr(sItem), rarrsHideAreas) Then

                    'Part of Master Index loop processing (Product ,Words)
                    msCurSearchArea = CStr(sItem)
                    mlngSearchWordsRead = 0
                    msCurSearchWord = Nothing
                    ' While a file is parsed, errors go to L0, so one bad file or an early stop
                    ' does not end the whole search; L1 is restored after the parse.
                    On Error GoTo L0
                    strURL = GNFormCompletePath(CStr(sItem), sSearchDirPath)
                    If strURL = Nothing Then
                        Err.Description = GNGetResString(gERR_UNABLE_FORM_PATH)
                        Err.Number = vbObjectError + gERR_UNABLE_FORM_PATH
                        Err.Raise(Err.Number)
                    End If
                    If objWebInfo.CheckFileExists(strURL) Then
                        'Start traversing through this file for the required string
                        Err.Clear()
                        ' Parsing drives the callbacks above. When a callback raises FINISHED,
                        ' control comes back through L0, and Resume Next carries on after this
                        ' line.
                        objXMLSearchReader.parseURL(strURL)
                    End If
                    On Error GoTo L1
                End If
            Next
            'Now evaluate the new lngPerDone.
            lngTotalKBs = lngTotalKBs + mlngSearchCount * colItem.Count
            ' Both totals count all knowledge bases, hidden ones too, so the ratio reaches
            ' giWORK_FOR_ICH after the last run. E.g. with 2 knowledge bases and runs of 3 and 1
            ' words, lngTotalKBs is 6 of 8 after the first run, giving 6 * giWORK_FOR_ICH \ 8.
            lngPerDone = (lngTotalKBs * giWORK_FOR_ICH) \ lngTotalKBWordsToSearch
            RaiseEvent evtSearchStatus(Nothing, lngPerDone)
        End While

        ' Sorting runs after all files are parsed, so KBLinksByIndex and the merged properties see
        ' the reordered mcolWords.
        SortOnNumberOfHits()

        FindWords = GetResultCount

        Exit Function
L0:
        ' Resume Next continues with the statement after the one that raised, so the next
        ' knowledge base is searched.
        If Err.Number = mSEARCH_FINISHED Then
            Resume Next
        ElseIf Err.Number = mSEARCH_CANCELLED Then
            ' On CANCELLED, all results are emptied and 0 is returned.
            CleanCollection()
            FindWords = 0
            Exit Function
        End If
        If Not (objVBSAXErrorHandler Is Nothing) Then
            ' When the SAX error handler has a description, it replaces the raised one in the log.
            If Not objVBSAXErrorHandler.ErrorString = Nothing Then
                Err.Description = objVBSAXErrorHandler.ErrorString
            End If
        End If
        If Not mcolErrors Is Nothing Then mcolErrors.Add(CStr(Err.Number) & " : " & Err.Description)
        Resume Next
' Errors outside a file parse end up here and are raised again with this method as source.
L1:
        GNSaveErrorObject()
        FindWords = -1
        GNRestoreErrorObject()
        Err.Raise(Err.Number, "CIndexContentHandler :: FindWords")

    End Function

End Class
