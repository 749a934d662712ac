' Runs a keyword search over the KB index and keeps the matching documents in one result
' collection ordered by hit count. A caller sets SearchString, SearchFlag, HideAreas and, for
' partial searches, PartialWord, then calls ExecuteSearch. ExecuteSearch splits the string into
' words, has a new CIndexContentHandler locate them, and then chooses FindAll, FindAll followed by
' FindLiteral, or FindAny from the flags. Every routine adds results through AddToResultColl,
' which merges entries that share a GNKey, keeps the collection sorted by descending hits and
' stops at 4000 entries. Progress goes out through evtSearchStatus, and StopSearch is passed on to
' the handler so that both can stop.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports Interop.scripting

Public Class KB_SearchManager


    ''' <summary>
    ''' Gives a status text and a percentage done. This class's own routines always pass Nothing as
    ''' the text; handler events are passed on unchanged.
    ''' </summary>
    Public Event evtSearchStatus(ByVal sStatusText As String, ByVal lngPerDone As Integer)
    ''' <summary>
    ''' Declared WithEvents so that mobjIndexHandler_evtSearchStatus can pass its progress on.
    ''' ExecuteSearch replaces it with a new instance on every search.
    ''' </summary>
    Private WithEvents mobjIndexHandler As CIndexContentHandler


    Private Const msCLASS_NAME As String = "KB_SearchManager :: "
    ''' <summary>
    ''' FindPartial reads this file from each effective product's Search_Words folder.
    ''' </summary>
    Private Const msKB_MASTER_FILE As String = "KB_Master.xml" 'The search file now has KB_Master.xml case


    ''' <summary>
    ''' These values are combined with Or into iFlags in FindLiteral and passed as the flags
    ''' argument of TextRange.findText.
    ''' </summary>
    Private Const miMATCH_CASE As Integer = &H4 ' FROM WORD'S ENUM. STRING_SEARCH_FLAG
    Private Const miMATCH_WHOLE_WORDS As Integer = &H2 ' FROM WORD'S ENUM. STRING_SEARCH_FLAG
    ''' <summary>
    ''' The cap counts result entries, not hits. Once it is reached, AddToResultColl stops adding
    ''' and sets mbMaxHitsReached, and the FindAll and FindAny loops end early.
    ''' </summary>
    Private Const mlngMAX_HITS As Integer = 4000 'Maximum number of hits to search for
    ''' <summary>
    ''' Takes this share off FindAll's progress budget when literal search is on, and scales
    ''' FindLiteral's progress. GetHitCountForPDF also uses it as the multiplier for the page
    ''' rectangle.
    ''' </summary>
    Private Const miWORK_FOR_LITERALSEARCH As Integer = 10 'Percentage of work for literal search

    'Enum of constants defining search options
    Public Enum enumSearchOptions
        ''' <summary>
        ''' The values are single bits, so options combine with + or Or. For example, FindAll plus
        ''' Literal is 1 + 8 = 9, and adding MatchCase gives 25.
        ''' </summary>
        soMWSFindAll = &H1
        soMWSFindAny = &H2
        soMWSPartial = &H4
        soLiteralSearch = &H8
        soMatchCase = &H10
    End Enum


    ''' <summary>
    ''' Defaults to 17 (FindAll + MatchCase) until a caller sets SearchFlag.
    ''' </summary>
    Private meSearchFlag As enumSearchOptions
    Private msSearchString As String
    Private msHideAreas As String
    ''' <summary>
    ''' Holds the words taken from SearchString, or the word list from FindPartial. Its size sets
    ''' how many KBLinksByIndex slots FindAll and FindAny read.
    ''' </summary>
    Private marrsWords() As String
    ''' <summary>
    ''' The same Collection object is reused across searches: CleanCollection empties it rather than
    ''' replacing it. Entries are keyed by GNKey and kept in descending hit order.
    ''' </summary>
    Private mcolSearchResult As Collection
    ''' <summary>
    ''' Read by every search loop. ExecuteSearch resets it to False before each search.
    ''' </summary>
    Private mbStopSearch As Boolean
    Private mcolErrors As Collection
    Private mbMaxHitsReached As Boolean
    Private mstrPartialWord As String

    'ApiSleep is used internally to provide a break between searches
    Private Declare Sub Sleep Lib "kernel32" Alias "Sleep" (ByVal dwMilliseconds As Integer)

    ''' <summary>
    ''' Sets the defaults that New relies on: FindAll with match case and no hit cap reached.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        meSearchFlag = enumSearchOptions.soMWSFindAll + enumSearchOptions.soMatchCase
        mbMaxHitsReached = False
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Empties mcolSearchResult in place, so any reference a caller got from SearchHitsColl sees
    ''' the collection emptied.
    ''' </summary>
    Private Sub CleanCollection()

        'This routine goes through the collection and removes all members from the
        'collection

        Dim i As Integer
        Dim lMemberCount As Integer

        Try

            If Not mcolSearchResult Is Nothing Then
                lMemberCount = mcolSearchResult.Count
                For i = 1 To lMemberCount
                    ' Always removes index 1. Each removal shifts the remaining items down, so
                    ' removing index i would skip items and run past the end.
                    mcolSearchResult.Remove(1)
                Next i
            End If

        Catch excep As Exception

            ' Raises the error again with this class and method as its source.
            Err.Raise(Err.Number, msCLASS_NAME & System.Reflection.MethodInfo.GetCurrentMethod.Name)

        End Try

    End Sub
    ''' <summary>
    ''' Returns Nothing when there is no collection, when the 1-based index is out of range, or when
    ''' reading fails.
    ''' </summary>
    Private Function GetResultInfoFromColl(ByVal iIndex As Integer) As CSearchHitInfo

        Try

            If mcolSearchResult Is Nothing Then
                Exit Function
            End If
            If iIndex >= 1 And iIndex <= mcolSearchResult.Count Then
                GetResultInfoFromColl = mcolSearchResult.Item(iIndex)
            End If


        Catch excep As Exception

        End Try


    End Function
    ''' <summary>
    ''' Binary search over the hit counts, which are in descending order. It returns the position to
    ''' insert after, or 0 to insert at the front. Example with hits [9,5,2] and lngHit 4: i=2
    ''' (5&gt;4) gives L=3; i=3 (2&lt;4) gives H=2; the loop ends with i=2, so the new entry goes
    ''' after the 5. With lngHit 10 it ends at i=0 (front), and with lngHit 1 it ends at i=3 (end).
    ''' </summary>
    Private Function FindInsertPosition(ByVal lngHit As Integer) As Integer

        Dim i As Integer
        Dim L As Integer
        Dim H As Integer
        Dim objSearchHit As CSearchHitInfo

        Try
            FindInsertPosition = 0

            L = 1
            H = mcolSearchResult.Count
            i = (L + H) \ 2
            Do While L <= H
                objSearchHit = GetResultInfoFromColl(i)
                If Not objSearchHit Is Nothing Then
                    If objSearchHit.Hits > lngHit Then
                        L = i + 1
                    ElseIf objSearchHit.Hits < lngHit Then
                        H = i - 1
                    Else
                        ' An equal count ends the search at that entry, so the new entry goes
                        ' right after the existing entries with the same count.
                        Exit Do
                    End If
                End If
                i = (L + H) \ 2
            Loop
            FindInsertPosition = i
        Catch excep As Exception
            FindInsertPosition = 0
        End Try
    End Function
    ''' <summary>
    ''' Adds the hits of any entry already stored under sKey. A missing key makes Item raise, the
    ''' error is caught, and iHitCount comes back unchanged.
    ''' </summary>
    Private Function GetCombinedHitCount(ByVal sKey As String, ByVal iHitCount As Integer) As Integer

        Dim objTempHitResult As CSearchHitInfo

        Try

            GetCombinedHitCount = iHitCount
            objTempHitResult = CType(mcolSearchResult.Item(sKey), CSearchHitInfo)
            If Not objTempHitResult Is Nothing Then
                GetCombinedHitCount = (iHitCount + objTempHitResult.Hits)
            End If

        Catch excep As Exception
            If (Err.Number = gERR_ITEM_NOT_FOUND) Then
                GetCombinedHitCount = iHitCount
                Exit Function
            End If
            GetCombinedHitCount = iHitCount
        End Try
    End Function
    ''' <summary>
    ''' Merges hits for a document already in the results and re-inserts it in sorted position. It
    ''' writes the combined count into the Hits of the object passed in, which may belong to an
    ''' index collection.
    ''' </summary>
    Private Sub AddToResultColl(ByRef robjHitResult As CSearchHitInfo)

        Dim sKey As String
        Dim lPos As Integer
        Dim lHitCount As Integer

        On Error GoTo ErrorHandler

        If Not mcolSearchResult Is Nothing Then

            ' Checked before anything else, so once the cap is reached later calls return at once.
            If mcolSearchResult.Count >= mlngMAX_HITS Then
                mbMaxHitsReached = True
                Exit Sub
            End If

            sKey = KB_General.GNKey(robjHitResult)

            lHitCount = robjHitResult.Hits
            lHitCount = GetCombinedHitCount(sKey, lHitCount)

            ' The old entry is removed only when it added hits, because its position must change.
            ' If it had 0 hits, the Add below raises a duplicate key, the handler resumes, and the
            ' existing entry stays.
            If lHitCount > robjHitResult.Hits Then
                mcolSearchResult.Remove(sKey)
            End If

            ' Example: an entry with 3 hits and a new hit object with 2 give 5. The old entry is
            ' removed, and the new object, now at 5, is placed by FindInsertPosition.
            robjHitResult.Hits = lHitCount

            lPos = FindInsertPosition(robjHitResult.Hits)
            ' Inserts into an empty collection with a plain Add, at position 0 before item 1, and
            ' otherwise after the position found.
            If mcolSearchResult.Count = 0 Then
                mcolSearchResult.Add(robjHitResult, sKey)
            ElseIf lPos = 0 Then
                mcolSearchResult.Add(robjHitResult, sKey, 1)
            Else
                mcolSearchResult.Add(robjHitResult, sKey, , lPos)
            End If

        End If

        Exit Sub

ErrorHandler:

        ' A duplicate key only drops this add; every other error is raised to the caller.
        If (Err.Number = gERR_DUPLICATE_KEY) Then
            Resume Next
        End If
        Err.Raise(Err.Number, msCLASS_NAME & System.Reflection.MethodInfo.GetCurrentMethod.Name)


    End Sub
    Private Sub FindAll()
        'This routine finds all items of the search string in any order.  For example, "network 3065 LtrGd 3065"
        'will find "3065" and "network" in the collection.

        'Variable definitions
        'fMatch - Determines whether a url will be included in the hit list.  If each word can be found in
        'the KB_Master.xml document, fMatch remains True.  Otherwise, fMatch is false.
        'colWordLocs - This collection holds all of the KB_Master.xml references for a specific word.

        On Error GoTo ErrorHandler

        Dim colWordLocs As Collection
        Dim colThisWordLocs As Collection
        Dim objHitResultFound As CSearchHitInfo
        Dim objHitResult As CSearchHitInfo
        Dim i As Integer
        Dim iOneThreshold As Integer
        Dim j As Integer
        Dim lHitCount As Integer
        Dim fMatch As Boolean
        Dim iWorkStillNeeded As Integer
        Dim iProcessed As Integer
        Dim iTotalToBeProcessed As Integer

        ' The progress budget left after the shares of the index handler and the hit list view,
        ' reduced further below when a literal pass will follow.
        iWorkStillNeeded = giPERCENT - giWORK_FOR_ICH - giWORK_FOR_HITLISTVIEW

        If (Me.SearchFlag And enumSearchOptions.soLiteralSearch) Then
            iWorkStillNeeded = iWorkStillNeeded - miWORK_FOR_LITERALSEARCH
        End If

        If mobjIndexHandler Is Nothing Then
            Exit Sub
        End If

        ' Array size and index slots line up: slot n of KBLinksByIndex holds the locations of word
        ' n.
        iTotalToBeProcessed = KB_General.GNlngGetArraySize(marrsWords)
        If iTotalToBeProcessed > 0 Then

            ' The last word's locations are the candidates. A document qualifies only if it is
            ' also found in every other word slot that has a collection.
            colWordLocs = mobjIndexHandler.KBLinksByIndex(iTotalToBeProcessed)
            If Not colWordLocs Is Nothing Then
                ' After this decrement the inner loop covers only the other words, from count-1
                ' down to 1. With one word it runs zero times and every candidate is added.
                iTotalToBeProcessed -= 1
                iOneThreshold = 0
                For Each objHitResult In colWordLocs

                    If Me.StopSearch Then Exit For

                    fMatch = True
                    lHitCount = 0
                    For j = iTotalToBeProcessed To 1 Step -1
                        colThisWordLocs = mobjIndexHandler.KBLinksByIndex(j)
                        ' A slot with no collection is skipped and does not count as a miss.
                        If Not colThisWordLocs Is Nothing Then
                            ' Cleared so the handler reacts to this lookup alone. A missing key
                            ' raises item-not-found, the handler sets fMatch False, and execution
                            ' resumes at the next line.
                            Err.Clear()
                            objHitResultFound = colThisWordLocs(KB_General.GNKey(objHitResult))
                            ' After a miss, setting j to 0 ends the word loop on the next step, so
                            ' the remaining words are not checked.
                            If Not fMatch Then
                                j = 0
                            ElseIf Not objHitResultFound Is Nothing Then
                                lHitCount += objHitResultFound.Hits
                            End If
                        End If
                        If Me.StopSearch Then Exit For
                    Next j
                    If fMatch Then
                        ' Adds the other words' hits to the candidate's own hits on the index
                        ' object, before it is merged into the results.
                        objHitResult.Hits = objHitResult.Hits + lHitCount
                        AddToResultColl(objHitResult)
                    End If
                    If mbMaxHitsReached Then Exit For

                    iOneThreshold += 1

                    ' Spreads the budget across the candidates. For example, with a budget of 50
                    ' and 200 candidates, the 100th gives 25 plus the index handler's share.
                    iProcessed = (iOneThreshold * iWorkStillNeeded) \ colWordLocs.Count
                    iProcessed = iProcessed + giWORK_FOR_ICH
                    RaiseEvent evtSearchStatus(Nothing, iProcessed)
                Next objHitResult

            End If
        End If
        ' Reports the end of this routine's budget, whether the loop finished or stopped early.
        RaiseEvent evtSearchStatus(Nothing, giWORK_FOR_ICH + iWorkStillNeeded)


        Exit Sub


ErrorHandler:

        ' Item-not-found is how a keyed lookup reports a document missing for a word, so it marks
        ' a mismatch and continues. Other errors are saved, restored and raised again.
        If (Err.Number = gERR_ITEM_NOT_FOUND) Then
            fMatch = False
            Resume Next
        End If
        Call KB_General.GNSaveErrorObject()

        Call KB_General.GNRestoreErrorObject()
        Err.Raise(Err.Number, msCLASS_NAME & System.Reflection.MethodInfo.GetCurrentMethod.Name)
    End Sub
    ''' <summary>
    ''' Builds the union of all words' locations. Every location of word 1 is added, then every
    ''' location of words 2 to N. AddToResultColl merges repeats by key and adds their hits
    ''' together.
    ''' </summary>
    Private Sub FindAny()
        'This routine finds all items of the search string in collection.  For example, "network 3065 LtrGd kbcon" will
        'find all urls where at least one of the items exists.

        'This index (value) has been chosen so that 65% of work for finding words, 10% for finding entire word array and
        'rest 25% for literal search or any other processing
        On Error GoTo ErrorHandler

        Dim colWordLocs As Collection
        Dim colThisWordLocs As Collection
        Dim objHitResultFound As CSearchHitInfo
        Dim objHitResult As CSearchHitInfo
        Dim fMatch As Boolean
        Dim N As Integer
        Dim iTotalToBeProcessed As Integer
        Dim iProcessed As Integer
        Dim iOneThreshold As Integer
        Dim j As Integer
        Dim sKey As String

        If mobjIndexHandler Is Nothing Then
            Exit Sub
        End If

        iTotalToBeProcessed = KB_General.GNlngGetArraySize(marrsWords)
        If iTotalToBeProcessed > 0 Then
            ' Progress gives 12 points to the first word and 12 more spread over the others.
            ' Example: 300 locations for word 1, after 150 of them, gives 6 plus the index
            ' handler's share.
            iOneThreshold = 12
            colWordLocs = mobjIndexHandler.KBLinksByIndex(1)
            If Not colWordLocs Is Nothing Then
                j = 0
                For Each objHitResult In colWordLocs
                    AddToResultColl(objHitResult)
                    If (Me.StopSearch) Then Exit For
                    j += 1
                    iProcessed = (j * iOneThreshold) \ colWordLocs.Count
                    iProcessed = iProcessed + giWORK_FOR_ICH
                    RaiseEvent evtSearchStatus(Nothing, iProcessed)
                    If mbMaxHitsReached Then Exit For
                Next

                For N = 2 To iTotalToBeProcessed Step 1
                    If Me.StopSearch Then Exit For
                    colThisWordLocs = mobjIndexHandler.KBLinksByIndex(N)
                    If Not colThisWordLocs Is Nothing Then
                        For Each objHitResult In colThisWordLocs
                            fMatch = True
                            Err.Clear()
                            sKey = KB_General.GNKey(objHitResult)
                            ' Either outcome of this lookup adds the location. Merging with an
                            ' existing entry is done only by AddToResultColl.
                            objHitResultFound = mcolSearchResult(sKey)
                            If Not fMatch Then
                                AddToResultColl(objHitResult)
                            Else
                                AddToResultColl(objHitResult)
                            End If
                            If Me.StopSearch Then Exit For
                            If mbMaxHitsReached Then Exit For
                        Next
                    End If

                    'To show the current process status
                    iProcessed = (N * iOneThreshold) \ iTotalToBeProcessed
                    ' Example with 4 words: N=2 gives 24 \ 4 = 6, plus the index handler's share,
                    ' plus 12.
                    iProcessed = iProcessed + giWORK_FOR_ICH + iOneThreshold
                    RaiseEvent evtSearchStatus(Nothing, iProcessed)

                    If mbMaxHitsReached Then Exit For
                Next
            End If
        End If
        RaiseEvent evtSearchStatus(Nothing, 90)

        Exit Sub

ErrorHandler:

        ' A miss raises item-not-found here. The handler clears fMatch and continues; other errors
        ' are raised again.
        If (Err.Number = gERR_ITEM_NOT_FOUND) Then
            fMatch = False
            Resume Next
        End If
        Call KB_General.GNSaveErrorObject()

        Call KB_General.GNRestoreErrorObject()
        Err.Raise(Err.Number, msCLASS_NAME & System.Reflection.MethodInfo.GetCurrentMethod.Name)
    End Sub
    ''' <summary>
    ''' Checks each document already in the results for the whole phrase and replaces its hits with
    ''' the phrase count. Documents where the phrase is not found are left out. With On Error Resume
    ''' Next, any failing step moves on to the next statement, so an unreadable file gets no count
    ''' and is dropped.
    ''' </summary>
    Private Sub FindLiteral()
        'This routine performs a literal search in the documents.  That
        'is, it reads a document and looks for the exact occurrence of the
        'search string in the document.

        On Error Resume Next


        Dim objInternetExplorer As New SHDocVw.InternetExplorer
        Dim objHTMLDoc As New mshtml.HTMLDocument
        Dim objTextRange As Object
        Dim objFSO As FileSystemObject
        Dim objHitResult As CSearchHitInfo
        Dim strFormCompletePath As String
        Dim iHit As Integer
        Dim iProcessed As Short
        Dim colCopyOfKBFile As Collection
        Dim objInfo As KB_Utilities.cWebInfo
        Dim objRegistry As New KB_Utilities.CRegistry
        Dim fPDFCreationExists As Boolean
        Dim objTextStream As Interop.Scripting.TextStream
        Dim iFlags As Integer
        'This API wraps the level of doing searches for word docs
        Dim objWordRetriever As New KB_WordRetriever.clsWordRetriever
        Dim bWordInstalled As Boolean
        Dim strInternetExplorerHome As String
        Dim iMaxHitCount As Short
        Dim blnMatchCase As Boolean

        ' This page is loaded only to get an HTMLDocument with a body, whose innerHTML is then
        ' replaced by each file's text for searching.
        strInternetExplorerHome = objRegistry.GetKBServer & "Docs\kb_contacts.htm"
        objInternetExplorer.Navigate(strInternetExplorerHome)
        ' The page loads on its own; its document is taken once the browser is no longer busy.
        Do While objInternetExplorer.Busy
            System.Windows.Forms.Application.DoEvents()
        Loop
        objHTMLDoc = objInternetExplorer.Document
        objFSO = New FileSystemObject
        objInfo = New KB_Utilities.cWebInfo

        fPDFCreationExists = KB_General.CheckAdobeWriterInstalled '#3272
        bWordInstalled = objWordRetriever.bCheckifwordInstalled()
        blnMatchCase = IIf(SearchFlag And KB_SearchManager.enumSearchOptions.soMatchCase, True, False)

        ' The phrase must match whole words and, with soMatchCase, the same case.
        iFlags = miMATCH_WHOLE_WORDS
        'find flag to be passed to doc.find
        If blnMatchCase Then
            iFlags = iFlags Or miMATCH_CASE
        End If

        If Not mcolSearchResult Is Nothing Then
            ' The results are copied before CleanCollection empties them, because AddToResultColl
            ' adds the kept documents back into the same collection.
            colCopyOfKBFile = New Collection

            For iHit = 1 To mcolSearchResult.Count
                objHitResult = GetResultInfoFromColl(iHit)
                colCopyOfKBFile.Add(objHitResult)
            Next

            Call CleanCollection()

            For iHit = 1 To colCopyOfKBFile.Count

                objHitResult = colCopyOfKBFile.Item(iHit)
                If objHitResult Is Nothing Then
                    Exit For
                End If

                ' The full path is built from the hit's area and link. Its extension picks
                ' Acrobat, Word, or the HTML text range.
                strFormCompletePath = KB_General.GNFormCompletePath(objHitResult.HitArea, objHitResult.KBLink)

                If objInfo.CheckFileExists(strFormCompletePath) Then
                    ' PDFs are counted only when Acrobat is available. Without it they match no
                    ' branch (the third one excludes pdf) and are dropped.
                    If (StrComp(VB.Right(strFormCompletePath, 3), "pdf", VB.CompareMethod.Text) = 0) And fPDFCreationExists Then
                        iMaxHitCount = GetHitCountForPDF(strFormCompletePath, msSearchString, blnMatchCase)
                        If iMaxHitCount > 0 Then
                            objHitResult.Hits = iMaxHitCount
                            AddToResultColl(objHitResult)
                        End If
                    ElseIf (StrComp(VB.Right(strFormCompletePath, 4), ".doc", VB.CompareMethod.Text) = 0) And bWordInstalled Then
                        'Word
                        iMaxHitCount = GetHitCountForDOC(strFormCompletePath, msSearchString, blnMatchCase)
                        If iMaxHitCount > 0 Then
                            objHitResult.Hits = iMaxHitCount
                            AddToResultColl(objHitResult)
                        End If
                    ElseIf StrComp(VB.Right(strFormCompletePath, 3), "pdf", VB.CompareMethod.Text) <> 0 Then
                        'HTML and other files
                        ' The body is emptied first, so a file that can't be read finds nothing
                        ' rather than the previous file's text.
                        objHTMLDoc.body.innerHTML = vbNullString
                        objTextStream = objFSO.OpenTextFile(strFormCompletePath, IOMode.ForReading)
                        objHTMLDoc.body.innerHTML = objTextStream.ReadAll
                        objTextStream.Close()
                        objTextRange = objHTMLDoc.body.createTextRange
                        If Not objTextRange Is Nothing Then
                            iMaxHitCount = 0
                            ' Counts every occurrence. Collapsing the range to its end makes the
                            ' next findText start after the match just found.
                            Do Until objTextRange.findText(msSearchString, 1, iFlags) = False
                                objTextRange.collapse(False)
                                iMaxHitCount += 1
                                If Me.StopSearch Then Exit Do
                            Loop
                            If iMaxHitCount > 0 Then
                                objHitResult.Hits = iMaxHitCount
                                Call AddToResultColl(objHitResult)
                            End If
                        End If
                    End If
                End If
                If Me.StopSearch Then Exit For

                ' Example: hit 5 of 10 gives (5*10)\10 = 5, plus the index handler's share and 15.
                iProcessed = (iHit * miWORK_FOR_LITERALSEARCH) \ colCopyOfKBFile.Count
                iProcessed = iProcessed + giWORK_FOR_ICH + 15

                RaiseEvent evtSearchStatus(Nothing, iProcessed)
            Next
        End If

        RaiseEvent evtSearchStatus(Nothing, 90)

        ' The working copy is emptied and the browser closed after the pass.
        If Not colCopyOfKBFile Is Nothing Then
            iMaxHitCount = colCopyOfKBFile.Count
            For iHit = 1 To iMaxHitCount
                colCopyOfKBFile.Remove(1)
            Next
        End If
        objInternetExplorer.Quit()
        objInternetExplorer = Nothing

    End Sub

    ''' <summary>
    ''' Passes the index handler's progress on to this class's listeners. A failure is shown in a
    ''' message box rather than raised.
    ''' </summary>
    Private Sub mobjIndexHandler_evtSearchStatus(ByVal sStatusText As String, ByVal lngPerDone As Integer) Handles mobjIndexHandler.evtSearchStatus
        Try
            RaiseEvent evtSearchStatus(sStatusText, lngPerDone)
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Adds to rcolResults the hits of each listed word that colSearchWords (hit collections keyed
    ''' by word) holds, each page once with its hits added up.
    ''' </summary>
    Friend Sub FindResultsByFindAny(ByRef rcolResults As Collection, ByVal colSearchWords As Collection, ByVal arrsWords() As String)
        ' ByRef lets a new collection made here reach the caller when none was given.
        If rcolResults Is Nothing Then rcolResults = New Collection
        For Each sWord As String In arrsWords
            ' Words with no hit collection in colSearchWords are skipped.
            If Not colSearchWords.Contains(sWord) Then Continue For
            For Each objHit As CSearchHitInfo In CType(colSearchWords.Item(sWord), Collection)
                Dim sKey As String = KB_General.GNKey(objHit)
                ' Merges by GNKey. Example: page P with 2 hits for one word and 3 for another
                ' gives a single entry with 5.
                If rcolResults.Contains(sKey) Then
                    CType(rcolResults.Item(sKey), CSearchHitInfo).Hits += objHit.Hits
                Else
                    ' A new CSearchHitInfo is stored rather than objHit itself, so adding hits
                    ' later does not change the per-word source collections.
                    rcolResults.Add(New CSearchHitInfo With {.HitArea = objHit.HitArea, .KBLink = objHit.KBLink, .Hits = objHit.Hits}, sKey)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Setting it also sets the handler's StopSearch, so the index scan and this class's loops stop
    ''' together.
    ''' </summary>
    Friend Property StopSearch() As Boolean
        Get
            Try
                StopSearch = mbStopSearch
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try

                mbStopSearch = Value

                ' Before the first ExecuteSearch there is no handler, so only the local flag is
                ' set.
                If Not mobjIndexHandler Is Nothing Then mobjIndexHandler.StopSearch = Value

            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try
        End Set
    End Property
    Public Property SearchString() As String
        Get
            Try
                SearchString = msSearchString
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                msSearchString = Value
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try
        End Set
    End Property
    Public Property SearchFlag() As enumSearchOptions
        Get
            Try
                SearchFlag = meSearchFlag
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try
        End Get
        Set(ByVal Value As enumSearchOptions)
            Try
                meSearchFlag = Value
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try
        End Set
    End Property
    Public Property HideAreas() As String
        Get
            Try
                HideAreas = msHideAreas
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                msHideAreas = Value
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Returns 0 before any search and after a search that was stopped.
    ''' </summary>
    Public ReadOnly Property SearchHitCount() As Integer
        Get
            Try
                SearchHitCount = 0
                If Not mcolSearchResult Is Nothing Then SearchHitCount = mcolSearchResult.Count
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Returns the live collection, not a copy. Its contents change with the next ExecuteSearch.
    ''' </summary>
    Public ReadOnly Property SearchHitsColl() As Collection
        Get
            Try
                SearchHitsColl = mcolSearchResult
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Rebuilt at each ExecuteSearch and filled with the handler's errors, also when the search
    ''' throws.
    ''' </summary>
    Public ReadOnly Property Errors() As Collection
        Get
            Try
                Errors = mcolErrors
            Catch
                Errors = Nothing
            End Try
        End Get
    End Property

    Friend ReadOnly Property MaxHitsReached() As Boolean
        Get
            Try
                MaxHitsReached = mbMaxHitsReached
            Catch
                MaxHitsReached = False
            End Try
        End Get
    End Property
    Public Property PartialWord() As String
        Get
            Try
                PartialWord = mstrPartialWord
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                mstrPartialWord = Value
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Returns the number of result entries. It returns 0 when the string has no words, when
    ''' FindWords returns a negative value, or when the search is stopped.
    ''' </summary>
    Public Function ExecuteSearch() As Integer
        'This routine performs the search and fills the result collection with search results.
        'It also calls a routine that cleans out the collection if necessary.

        'Variable definitions
        'lCount - Holds the number of search hits located
        'sArray - Holds the hide areas in an array


        Dim fMatchCase As Boolean
        Dim K As Object
        Dim ErrObj As Collection
        Dim lWordCount As Integer

        Dim sArray() As String
        Dim lCount As Integer

        Try
            lCount = 0

            RaiseEvent evtSearchStatus(Nothing, 0)
            ' Set through the property, which has no handler yet at this point or only the
            ' previous search's handler.
            Me.StopSearch = False

            mbMaxHitsReached = False

            If mcolSearchResult Is Nothing Then
                mcolSearchResult = New Collection
            End If
            'NEW CODE
            mcolErrors = New Collection

            CleanCollection()

            ' Captured before the quoted-string check below rewrites SearchFlag, so the caller's
            ' match-case choice is kept.
            fMatchCase = IIf(SearchFlag And KB_SearchManager.enumSearchOptions.soMatchCase, True, False)

            'If the search string is a literal string, set the search
            'flag so only the literal search is performed
            If (StrComp(VB.Left(SearchString, 1), """") = 0) And (StrComp(VB.Right(SearchString, 1), """") = 0) Then
                SearchFlag = KB_SearchManager.enumSearchOptions.soMWSFindAll + KB_SearchManager.enumSearchOptions.soLiteralSearch
                If fMatchCase Then
                    SearchFlag = SearchFlag Or KB_SearchManager.enumSearchOptions.soMatchCase
                End If
                SearchString = KB_General.TrimQuotes(SearchString)
            End If


            ' Splits on spaces. An empty or blank string gives 0 words and ends the search with a
            ' count of 0.
            KB_General.GNGetWordsArray(SearchString, fMatchCase, marrsWords, " ")
            lWordCount = KB_General.GNlngGetArraySize(marrsWords)

            If lWordCount = 0 Then
                Exit Function
            End If

            ' Hide areas are read as a semicolon-separated list.
            Call KB_General.GNGetWordsArray(HideAreas, True, sArray, ";")


            mobjIndexHandler = New CIndexContentHandler

            ' In a partial search the words found by FindPartial replace the words split from the
            ' string.
            If (SearchFlag And enumSearchOptions.soMWSPartial) Then
                mobjIndexHandler.PartialWord = mstrPartialWord
                marrsWords = FindPartial(mstrPartialWord)
            Else
                mobjIndexHandler.PartialWord = Nothing
            End If

            If mobjIndexHandler.FindWords(marrsWords, sArray, CBool(IIf(SearchFlag And KB_SearchManager.enumSearchOptions.soMatchCase, True, False))) >= 0 Then


                'Search routine
                If Not Me.StopSearch Then
                    ' The literal flag takes precedence over FindAll, which takes precedence over
                    ' FindAny and partial. Only the first set bit in that order picks the routine.
                    If (SearchFlag And KB_SearchManager.enumSearchOptions.soLiteralSearch) Then
                        'Literal search
                        Call FindAll()
                        'To avoid unnecesary search for literal string because all words are noise words
                        If lWordCount > 1 Or KB_General.gbNoiseWordFound Then
                            ' FindAll narrows the results to documents containing every word, and
                            ' FindLiteral then checks that set for the exact phrase.
                            Call FindLiteral()
                        End If
                    ElseIf (SearchFlag And KB_SearchManager.enumSearchOptions.soMWSFindAll) Then
                        ' Without the literal bit, FindAll alone gives documents that contain all
                        ' the words, in any order.
                        Call FindAll()
                    ElseIf ((SearchFlag And KB_SearchManager.enumSearchOptions.soMWSFindAny) Or (SearchFlag And KB_SearchManager.enumSearchOptions.soMWSPartial)) Then
                        ' FindAny runs only when neither Literal nor FindAll is set.
                        Call FindAny()
                    End If
                End If

                ' A stopped search returns no partial results, so the count below is 0.
                If Me.StopSearch Then
                    Call CleanCollection()
                End If

                lCount = mcolSearchResult.Count

            End If

            ' The handler's errors are copied after a successful search as well as after a
            ' failure.
            If Not mobjIndexHandler Is Nothing Then

                'NEW CODE
                ErrObj = mobjIndexHandler.Errors
                If (Not ErrObj Is Nothing And Not mcolErrors Is Nothing) Then
                    For Each K In ErrObj
                        mcolErrors.Add(K)
                    Next
                End If
            End If
        Catch ex As Exception
            KB_General.GNSaveErrorObject()

            If (Not mobjIndexHandler Is Nothing) Then
                ErrObj = mobjIndexHandler.Errors
                If (Not ErrObj Is Nothing) And (Not mcolErrors Is Nothing) Then
                    For Each K In ErrObj
                        mcolErrors.Add(K)
                    Next
                End If
            End If


            KB_General.GNRestoreErrorObject()

            ' After the handler's errors are collected, the error is raised again with this class
            ' and method as its source.
            Err.Raise(Err.Number, msCLASS_NAME & System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try


        ExecuteSearch = lCount
    End Function
    ''' <summary>
    ''' Counts pages that contain the string, not occurrences. Each page's text is joined with
    ''' spaces and tested once with InStr. Example: 3 pages, with the string twice on page 1 and
    ''' once on page 3, gives 2.
    ''' </summary>
    Private Function GetHitCountForPDF(ByVal sPath As String, ByVal strSearchString As String, ByVal blnMatchCase As Boolean) As Integer
        '******************************************************
        '*    Routine Name      : GetHitCountForPDF()
        '*    Description       : This API takes two parameters sPath and strSearchString 
        '*                        and return the number pf times that string appears in given KB doc
        '*                                                      
        '******************************************************

        Dim objPDFConversion As Interop.Acrobat.CAcroApp
        Dim objCDoc As Interop.Acrobat.CAcroPDDoc
        Dim objTempTextSel As Interop.Acrobat.CAcroPDTextSelect
        Dim iFinalCount As Integer, iPageCount As Integer
        Dim objPDFPage As Interop.Acrobat.CAcroPDPage
        Dim objPageSize As Object, iWordCount As Integer
        Dim objRect As Interop.Acrobat.CAcroRect
        Dim strTempWordCombined As String
        Dim strTempWordCombinedAfterReplace As String, strTempWord As String

        Try

            objPDFConversion = CreateObject("AcroExch.App")
            objCDoc = CreateObject("AcroExch.PDDoc")
            objRect = CreateObject("AcroExch.Rect")

            If objCDoc.Open(sPath) Then
                strTempWordCombined = ""
                For iPageCount = 0 To objCDoc.GetNumPages - 1
                    objPDFPage = objCDoc.AcquirePage(iPageCount)
                    objPageSize = objPDFPage.GetSize()
                    objRect.Left = 0
                    ' The page width and height are multiplied by 10 so that the selection
                    ' rectangle covers the whole page.
                    objRect.right = objPageSize.X * miWORK_FOR_LITERALSEARCH
                    objRect.top = objPageSize.Y * miWORK_FOR_LITERALSEARCH
                    objRect.bottom = 0
                    objTempTextSel = objCDoc.CreateTextSelect(iPageCount, objRect)
                    strTempWordCombinedAfterReplace = ""
                    For iWordCount = 0 To objTempTextSel.GetNumText - 1
                        System.Windows.Forms.Application.DoEvents()
                        strTempWord = Trim(objTempTextSel.GetText(iWordCount))
                        strTempWordCombined = strTempWordCombined + strTempWord + " "
                        strTempWordCombinedAfterReplace = strTempWordCombinedAfterReplace + Chr(9) + strTempWord
                        If InStr(1, strTempWord, Chr(13) & Chr(10)) <> 0 Then
                            strTempWordCombinedAfterReplace = ""
                        End If
                    Next
                    If blnMatchCase Then
                        ' A binary compare makes matching case-sensitive; a text compare ignores
                        ' case.
                        If (InStr(1, strTempWordCombined, strSearchString, vbBinaryCompare) > 0) Then
                            iFinalCount = iFinalCount + 1
                        End If
                    Else
                        If (InStr(1, strTempWordCombined, strSearchString, vbTextCompare) > 0) Then
                            iFinalCount = iFinalCount + 1
                        End If
                    End If
                    ' Cleared per page, so text split across a page break is not joined.
                    strTempWordCombined = ""
                Next
            End If
            GetHitCountForPDF = iFinalCount
        Catch excep As Exception
            objPDFConversion = Nothing
            objCDoc = Nothing
            objPDFPage = Nothing
            objTempTextSel = Nothing
            objRect = Nothing
            Err.Raise(Err.Number, "KB_SearchManager::GetHitCountForPDF", Err.Description)
        End Try
    End Function
    ''' <summary>
    ''' Opens the document hidden in Word and counts each successful forward Find. Collapsing the
    ''' range to its end makes the next Find start after the match. A file that does not exist
    ''' returns 0.
    ''' </summary>
    Private Function GetHitCountForDOC(ByVal sPath As String, ByVal strSearchString As String, ByVal blnMatchCase As Boolean) As Integer
        '******************************************************
        '*    Routine Name      : GetHitCountForDOC()
        '*    Description       : This API takes two parameters sPath and strSearchString 
        '*                        and return the number pf times that string appears in given KB doc
        '*       03/12/07        reset the iCheck=0 while searching next doc.
        '******************************************************

        Dim ww As Interop.Word.Application
        Dim rngWord As Interop.Word.Range
        Dim srchOptions As Interop.Word.Find
        Dim docWord As Interop.Word.Document
        Dim iCheckCount As Integer
        Dim objWebInfo As KB_Utilities.cWebInfo

        Try
            'Loading the Words essential variables
            iCheckCount = 0
            objWebInfo = New KB_Utilities.cWebInfo
            ww = New Interop.Word.Application

            'check for the file existence
            If objWebInfo.CheckFileExists(sPath) Then
                docWord = ww.Documents.Open(sPath)

                ww.Visible = False
                rngWord = docWord.Range
                'To seach into the table 
                srchOptions = rngWord.Find

                srchOptions.ClearFormatting()

                If blnMatchCase Then
                    srchOptions.MatchCase = True
                Else
                    srchOptions.MatchCase = False
                End If

                srchOptions.Text = strSearchString
                srchOptions.Forward = True
                ' wdFindStop ends the search at the end of the document instead of wrapping, so
                ' the loop ends.
                srchOptions.Wrap = Interop.Word.WdFindWrap.wdFindStop

                Do While srchOptions.Execute
                    iCheckCount = iCheckCount + 1
                    rngWord.Collapse(Interop.Word.WdCollapseDirection.wdCollapseEnd)
                Loop
                srchOptions = Nothing
                ww.Quit(False)
                GetHitCountForDOC = iCheckCount
                Exit Function
            End If
        Catch excep As Exception
            ' The error is replaced by an ApplicationException that carries only the method name.
            Throw New System.ApplicationException("KB_SearchManager::GetHitCountForDOC")
        Finally
            ww.Quit(False)
        End Try

    End Function
    ''' <summary>
    ''' Collects words matching the partial word from each effective product's KB_Master.xml and
    ''' returns them as the new word list. On failure it shows a message and returns the array as it
    ''' was left.
    ''' </summary>
    Private Function FindPartial(ByVal strPartialWord As String) As String()


        Dim objSAXReader As Interop.MSXML2.SAXXMLReader40
        Dim objContentHandler As CMasterKeyWordsReader
        Dim arrWords As String()
        Dim strCompFileName As String
        Dim objColDistProduct As Collection
        Dim strDistProduct As Object
        Dim objInfo As KB_Utilities.cWebInfo


        Try
            objColDistProduct = New Collection
            'NEW CODE

            objColDistProduct = KB_General.GNGetEffectiveProducts()

            objContentHandler = New CMasterKeyWordsReader

            objSAXReader = New Interop.MSXML2.SAXXMLReader40Class

            objSAXReader.contentHandler = objContentHandler

            ' The content handler gets the current SearchString as its partial word; the
            ' strPartialWord argument is not passed to it.
            objContentHandler.msPartialWord = Me.SearchString
            ' Reset before parsing; the same handler collects words across all products' files.
            objContentHandler.NumberOfSearchWords = 0

            objInfo = New KB_Utilities.cWebInfo

            'NEW CODE
            For Each strDistProduct In objColDistProduct

                strCompFileName = KB_General.GNFormCompletePath(CStr(strDistProduct), "Search_Words\" & msKB_MASTER_FILE)

                ' Products without a master file are skipped, so their words never enter the list.
                If objInfo.CheckFileExists(strCompFileName) Then
                    objSAXReader.parseURL(strCompFileName)
                End If

            Next

            ' Copies the handler's collected array so the caller gets its own array.
            arrWords = VB6.CopyArray(objContentHandler.getArray())

        Catch ex As Exception

            MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)

        End Try
        FindPartial = arrWords
    End Function

End Class
