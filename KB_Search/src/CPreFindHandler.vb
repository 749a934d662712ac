Option Strict Off
Option Explicit On

Imports KB_Constants.GlobalConstants
Imports System.BitConverter
''' <summary>
''' Prepares a search by running per-word searches through KB_SearchManager and collecting the kept
''' hits in mcolResults.
''' </summary>
Public Class CPreFindHandler

    Private meSearchFlags As KB_SearchManager.enumSearchOptions
    Private mcolSearchWords As Collection
    Private msSearchWords As String
    Private msHideAreas As String
    Private mcolResults As Collection
    Private mblnFirstBitCompleted As Boolean
    Private mbStopSearch As Boolean

    Private meTraverseDirection(2) As GlobalConstants.enumTraverseDirection
    Private meNodeCode(2) As GlobalConstants.enumNodeCode


    Private Const msCLASS_NAME As String = "CPreFindHandler :: "

    Private Enum enumTraverseStep
        tsFromTop
        tsFromBottom
        tsFromFirstKBLink
    End Enum

    Private Enum enumSearchWordArray
        swaArrWordLoc = 1
        swaArrWordArray = 2
    End Enum


    ''' <summary>
    ''' With only one word collection, every hit in it is taken as is. Otherwise a hit is kept only
    ''' when every word in arrSearchWords resolves to an entry in mcolSearchWords, and the check
    ''' stops at the first word that does not.
    ''' </summary>
    Private Sub InternalLookup(ByVal iDirection As enumSearchWordArray, ByVal lPosStart As Integer)
        Dim objSearchHit As CSearchHitInfo
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim lMemberCount As Integer
        Dim colSearchWords As Collection
        Dim arrSearchWords() As String
        Dim vSearchWord As Object
        Dim objTmpResult As CSearchHitInfo
        Dim fFoundInAll As Boolean
        Dim objOcc As CResultOccurrences
        Dim lHits As Integer
        Dim colOcc As Collection


        With mcolSearchWords

            lMemberCount = .Count

            If iDirection = enumSearchWordArray.swaArrWordLoc Then
                arrSearchWords = .Item(lMemberCount)
            Else
                arrSearchWords = mcolSearchWords.Item(1)
            End If

            If .Count = 1 Then
                i = 1
                Do Until i > lMemberCount
                    colSearchWords = .Item(i)
                    j = 1
                    Do Until j > colSearchWords.Count
                        objSearchHit = CType(colSearchWords(j), CSearchHitInfo)
                        mcolResults.Add(objSearchHit)
                        j = j + 1
                    Loop
                    i = i + 1
                Loop
            Else

                ' swaArrWordArray scans from the first word collection, while swaArrWordLoc starts
                ' after lPosStart.
                If iDirection = enumSearchWordArray.swaArrWordArray Then
                    i = 1
                Else
                    i = lPosStart + 1
                End If

                Do Until i > lMemberCount

                    colSearchWords = .Item(i)
                    j = 1

                    Do Until j > colSearchWords.Count
                        lHits = 0
                        colOcc = New Collection
                        fFoundInAll = True
                        objSearchHit = CType(colSearchWords(j), CSearchHitInfo)

                        For k = 0 To arrSearchWords.Length - 1 Step 1
                            vSearchWord = arrSearchWords(k)
                            objTmpResult = mcolSearchWords(vSearchWord)
                            If objTmpResult Is Nothing Then
                                fFoundInAll = False
                                Exit For
                            Else
                                objOcc = New CResultOccurrences
                                objOcc.SearchWord = vSearchWord
                                objOcc.Hits = objTmpResult.Hits
                                lHits = lHits + objOcc.Hits
                                colOcc.Add(objOcc)
                            End If
                        Next

                        If fFoundInAll Then
                            mcolResults.Add(objSearchHit)
                        End If
                        j = j + 1
                    Loop

                    i = i + 1
                Loop
            End If
        End With

    End Sub

    Private Sub CheckResults()
        Dim i As Integer
        Dim lMemberCount As Integer
        Dim colResults As Collection
        Dim objSearchHit As CSearchHitInfo
        Dim j As Integer

        lMemberCount = mcolSearchWords.Count
        i = 1
        Do Until i > lMemberCount
            colResults = mcolSearchWords.Item(i)
            j = 1
            Do Until j > colResults.Count
                objSearchHit = CType(colResults.Item(j), CSearchHitInfo)
                j = j + 1
            Loop
            i = i + 1
        Loop
    End Sub

    ''' <summary>
    ''' For each word, CopyChars is called until InStr no longer finds the word in the working copy,
    ''' so the loop ends only if CopyChars changes sStr. j holds the first match position, or 0 once
    ''' a match is found at the start.
    ''' </summary>
    Private Sub VerifySearchString(ByVal sSearchPhrase As String, ByVal sWords() As String)

        Dim sStr As String
        Dim i As Integer
        Dim lLen As Integer
        Dim iFound As Integer
        Dim j As Integer
        Dim lArrSize As Integer

        lArrSize = GNlngGetArraySize(sWords)
        sStr = sSearchPhrase
        For i = 0 To lArrSize - 1 Step 1
            lLen = Len(sWords(i))
            iFound = InStr(sStr, sWords(i))
            If iFound > 0 Then
                j = iFound
                Do
                    If iFound = 1 Then j = 0
                    CopyChars(sStr, j, lLen)
                    iFound = InStr(sStr, sWords(i))
                Loop While iFound > 0
            End If
        Next

    End Sub

    ''' <summary>
    ''' Runs one search per word and stores each word's hit collection under the word as key. It
    ''' stops at the first word with no hits, so words after it get no entry. A word appearing twice
    ''' would fail on the second Add.
    ''' </summary>
    Private Sub PopulateSearchCriteriaColl(ByVal sSearchPhrase As String, ByVal objSearchObject As KB_SearchManager, ByVal sSearchWords() As String)

        Dim i As Integer
        Dim lPos As Integer
        Dim sHide As String
        Dim lPosition As Integer
        Dim lArrSize As Integer


        With objSearchObject
            .SearchFlag = meSearchFlags
            mblnFirstBitCompleted = False
            mcolSearchWords = New Collection

            sHide = msHideAreas
            ' An empty hide list becomes a single semicolon. Mid replaces only the first comma
            ' with a semicolon, and any later commas stay.
            If sHide = DF_STR_NULL Then sHide = DF_STR_SEMICOL
            lPos = InStr(1, sHide, DF_STR_COMMA)

            If lPos > 0 Then
                Mid(sHide, lPos, 1) = DF_STR_SEMICOL
            End If

            lArrSize = GNlngGetArraySize(sSearchWords)
            For i = 0 To lArrSize - 1 Step 1
                .SearchString = sSearchWords(i)
                .HideAreas = sHide
                .ExecuteSearch()
                mcolSearchWords.Add(.SearchHitsColl, .SearchString)

                If (.SearchHitsColl.Count = 0) Then
                    If (i = 0) Then
                        lPosition = 2
                    End If


                    Exit For
                End If

            Next

        End With
    End Sub
    Private Function UseFirstOptimization() As Boolean

        'To use k phrase optimization of w words instead of just first, NumSearchword has been added as a new parameter in the API


        Dim objSearchFunctions As KB_SearchManager
        Dim sArr() As String
        Dim sNewArray() As String
        Dim lWordPosition As Integer
        Dim strSearchWord As String
        Dim iNumSearchWords As Integer = 0 '# find 98834
        Dim i As Integer = 0


        'TEST MODE; turn off 1st bit Optimization
        If DF_TEST_MODE_NO_FIRST_OPT Then
            UseFirstOptimization = False
            Exit Function
        End If

        'Get List of Noise Words First
        Call GNGetNoiseWordsArray()

        'Let's find the first Noise Word in the search string.  If found
        'in the first noise word group and the char count of the search string
        'after the first noise word is less than 2 (current char count and configurable)
        'then find the 2 words soonest in the search word array and passed back the array without
        'those first two words.  If no noise words are present, search as normal.
        Call GNGetWordsArray(msSearchWords, CBool(IIf(meSearchFlags And KB_SearchManager.enumSearchOptions.soMatchCase, True, False)), sArr, " ")
        Call GNarrRemoveNoiseWordsBeforeSearch2(sNewArray, sArr, True)

        'Execute only if all words between one 2 K words array contains only noise words

        iNumSearchWords = Math.Min(iLetUserDefinedMaximumAmount(msSearchWords), sNewArray.GetLength(0)) 'get the number of optimzed words #find 98834

        '#find 98834
        While i <> iNumSearchWords
            ' Joins the first iNumSearchWords noise-free words with single spaces. Example:
            ' printer, driver, error with a count of 2 gives "printer driver". The count is at
            ' most the number of words in sNewArray.
            strSearchWord += sNewArray(i) & IIf(i = (iNumSearchWords - 1), "", " ")
            i += 1
        End While

        ' Skipped when no word remains after noise removal, or when the full word count equals the
        ' remaining count plus iNumSearchWords. Example: 5 words with 3 left after removal and a
        ' count of 2 gives 5 = 3 + 2, so no optimization is done.
        If sNewArray.GetLength(0) = 0 Or sArr.GetLength(0) = sNewArray.GetLength(0) + iNumSearchWords Then  '#find 98834
            UseFirstOptimization = False
            Exit Function
        End If


        objSearchFunctions = New KB_SearchManager


        'Find first search string without noise words
        With objSearchFunctions 'Find first search string without noise words
            .SearchString = strSearchWord
            iLetUserDefinedMaximumAmount(.SearchString)
            ' Keeps only the literal bit for the per-word searches, dropping FindAll and match
            ' case.
            meSearchFlags = meSearchFlags And KB_SearchManager.enumSearchOptions.soLiteralSearch
            Call PopulateSearchCriteriaColl(.SearchString, objSearchFunctions, strGetNWordsFromSentence(.SearchString))
            'Look for the position in the series of words where no results where found in a search string: if end of array, none of the words were found
            lWordPosition = iGetPositionOfNoResultFromSearchWords(mcolSearchWords, sArr)

            'if there is a result let continue searching otherwise skip executing FindAll 
            If lWordPosition >= iNumSearchWords Then  '#find 98834
                'every word found; execute normal find
                InternalLookup(enumSearchWordArray.swaArrWordLoc, 0)
                meSearchFlags = meSearchFlags Or KB_SearchManager.enumSearchOptions.soMWSFindAny
                'Create ArraySearchWord for partial search.
                .FindResultsByFindAny(mcolResults, mcolSearchWords, GNarrRemoveNoiseWordsBeforeSearch(sArr))
            End If


        End With
        CheckResults()
        ' Returns False on every path, including after results have been built.
        Return False
    End Function

    Private Sub SetResultColl(ByVal obClass As CIndexContentHandler)
        mcolResults = obClass.resultColl
    End Sub
    Private Sub SetResultCollWithUniqueWords(ByVal obClass As CIndexContentHandler)
        mcolResults = obClass.ResultCollUsingUniqueWords
    End Sub
    Private Sub SetResultCollWithMultipleMatchList(ByVal obClass As CIndexContentHandler)
        mcolResults = obClass.ResultCollUsingMultipleMatchList
    End Sub
    Private Sub ResolveSearch(ByVal robjIndexHandler As CIndexContentHandler)
    End Sub

    ''' <summary>
    ''' The arrays are sized 0 to 2, one slot for each enumTraverseStep value. Starting from the
    ''' first KB link uses the same direction and node as starting from the top.
    ''' </summary>
    Private Sub InitializeConstants()
        meTraverseDirection(enumTraverseStep.tsFromTop) = GlobalConstants.enumTraverseDirection.tdTop
        meTraverseDirection(enumTraverseStep.tsFromBottom) = GlobalConstants.enumTraverseDirection.tdBottom
        meTraverseDirection(enumTraverseStep.tsFromFirstKBLink) = GlobalConstants.enumTraverseDirection.tdTop

        meNodeCode(enumTraverseStep.tsFromTop) = GlobalConstants.enumNodeCode.ncArrKBLinks
        meNodeCode(enumTraverseStep.tsFromBottom) = GlobalConstants.enumNodeCode.ncArrUniqueKBLinks
        meNodeCode(enumTraverseStep.tsFromFirstKBLink) = GlobalConstants.enumNodeCode.ncArrKBLinks
    End Sub

    Friend Sub IntializePreFindClsVariables()
        ' The default flags are all words plus literal search.
        meSearchFlags = KB_SearchManager.enumSearchOptions.soMWSFindAll + KB_SearchManager.enumSearchOptions.soLiteralSearch
        msSearchWords = Nothing
        msHideAreas = Nothing
        mcolResults = Nothing
    End Sub
    Friend Sub InitCSearchHandler()
        Call InitializeConstants()
        Call IntializePreFindClsVariables()
    End Sub

    Friend Sub SetcolResults(ByVal hitinfocoll As Collection)
        mcolResults = hitinfocoll
    End Sub

    Private Function VerifyNoPlaceBearers(ByVal sSearchWord As String) As Boolean

        'Program name VerifyNoPlaceBearers
        'Purpose Checks to see whether a word contains no place bearers; if so, then
        '       the word has no value in a search.


        Dim MyPos As String
        Dim nPos As Short
        Dim serror As String

        'Variable defnintions
        'MyPos = the position in ChrsAllowed that the current character is checking against
        'nPos = the position of a match against ChrsAllowed or Not

        VerifyNoPlaceBearers = True 'This sets the return value for the subroutine to True

        For nChar As Short = 1 To Len(sSearchWord) Step 1

            'This loop checks to see whether the current character is a place bearer
            MyPos = Mid(sSearchWord, nChar, 1)

        Next nChar

    End Function




End Class
