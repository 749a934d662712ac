' Shows the keyword list four rows at a time in lstKeywords, paged by the separate scrollbar
' vsrlList, and raises evtKeywordSelected with the chosen keyword. On Load a timer fires once and
' AddKeyWords runs two steps. LoadKeywords fills a case-insensitive dictionary through the
' handler's evtKeywordRead event and copies its items to marrvKeywords. addtoListView then shows
' rows starting at the global giTopIndex. SetSearchString picks the search words, reports whether
' any of them is a keyword and stores the FindKeywordLocation result in giTopIndex, so the list
' only follows the search when addtoListView runs again. marrvKeywords and mobjDict must stay in
' step, because the search takes its bounds from the dictionary's count but reads the array.
Imports KB_Search.KB_General
Imports KB_GeneralTasks.CTasks
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic

Partial Public Class CKeywordsView

    ''' <summary>
    ''' Builds the designer controls first, then sets mbShowError so that the first SetSearchString
    ''' failure shows a message.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        UserControl_Initialize()
    End Sub

    Private Const msCLASS_NAME As String = "CKeywordsView :: "
    Private Const miIDX_INDEX_COL As Integer = 0
    Public Const imaxItems As Integer = 4
    ''' <summary>
    ''' True until SetSearchString has shown one error message; after that its failures return False
    ''' silently.
    ''' </summary>
    Private mbShowError As Boolean
    ''' <summary>
    ''' Created lazily by Initialize; its ReadKeywords raises evtKeywordRead once per word, and that
    ''' event fills mobjDict.
    ''' </summary>
    Private WithEvents mobjKeywordsHandler As CKeywordsContentHandler

    ''' <summary>
    ''' Keyword set keyed and valued by the word itself, compared as text so that case is ignored
    ''' for both lookups and duplicates.
    ''' </summary>
    Private mobjDict As Interop.Scripting.Dictionary
    ''' <summary>
    ''' Raised with the text of the selected row on a double-click or on Enter.
    ''' </summary>
    Public Event evtKeywordSelected(ByVal Sender As Object, ByVal e As String)
    ''' <summary>
    ''' Snapshot of mobjDict.Items taken after each load, in the order the words were added; the
    ''' list, the scrollbar and the binary search all index into it.
    ''' </summary>
    Private marrvKeywords() As Object

    Public NotInheritable Class evtKeywordSelectedEventArgs
        Inherits System.EventArgs
        Public sKeyword As String

        Public Sub New(ByVal sKeyword As String)
            Me.sKeyword = sKeyword
        End Sub
    End Class

    Private Sub UserControl_Initialize()
        mbShowError = True
    End Sub

    ''' <summary>
    ''' Creates the handler and the dictionary only when they are missing, so calling it before each
    ''' load or search keeps the existing keywords. CompareMode is set right after construction
    ''' because a Scripting.Dictionary only accepts a new mode while it is empty.
    ''' </summary>
    Private Sub Initialize()
        Try
            If mobjKeywordsHandler Is Nothing Then _
                    mobjKeywordsHandler = New CKeywordsContentHandler
            If mobjDict Is Nothing Then
                mobjDict = New Interop.Scripting.Dictionary
                mobjDict.CompareMode = Interop.Scripting.CompareMethod.TextCompare
            End If
        Catch exError As Exception
            MessageBox.Show(exError.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True as soon as one of the words exists in mobjDict, ignoring case; a missing
    ''' dictionary, no match or an exception all give False.
    ''' </summary>
    Private Function IsKeyword(ByRef rasWords() As String) As Boolean
        Dim Value As Object
        Try
            IsKeyword = False
            If mobjDict Is Nothing Then Exit Function
            For Each Value In rasWords
                IsKeyword = mobjDict.Exists(Value)
                If IsKeyword = True Then Exit For
            Next
        Catch exError As Exception
            IsKeyword = False
        End Try
    End Function

    ''' <summary>
    ''' Binary search over marrvKeywords, so it relies on the keywords arriving in ascending text
    ''' order. The first search word found returns its index. Otherwise each word's insertion point
    ''' overwrites the result, so the last unmatched word wins; empty slots at the end of the array
    ''' are not words. Example: keywords {apple, cat, dog} and word "bird" give mid 1, then 0, then
    ''' the loop ends with the lowest index 1, which is returned; "ant" gives 0.
    ''' </summary>
    Private Function FindKeywordLocation(ByRef arrsWord() As String) As Integer
        Dim isKeywordFound As Boolean
        Dim iRslt As Integer
        Dim iMidPoint As Integer
        Dim iLowestIndex As Integer
        Dim iHighIndex As Integer
        Dim sCurrentWord As String
        Dim sSerachWord As String
        Dim Value As Object
        Try
            FindKeywordLocation = 0
            If mobjDict Is Nothing Then Exit Function

            For Each Value In arrsWord
                If Len(Value) = 0 Then Exit For
                iLowestIndex = 0
                ' The upper bound comes from the dictionary while the lookup reads marrvKeywords,
                ' so both must come from the same load.
                iHighIndex = mobjDict.Count - 1
                iMidPoint = (iLowestIndex + iHighIndex) \ 2
                isKeywordFound = False
                sSerachWord = LCase(Value)
                Do While iLowestIndex <= iHighIndex
                    sCurrentWord = marrvKeywords(iMidPoint)
                    ' Both sides are lowered and compared as text, so -1 means the keyword sorts
                    ' before the search word and the low end moves up.
                    iRslt = StrComp(LCase(sCurrentWord), sSerachWord, CompareMethod.Text)
                    If iRslt = -1 Then
                        iLowestIndex = iMidPoint + 1
                    ElseIf iRslt = 1 Then
                        iHighIndex = iMidPoint - 1
                    Else
                        isKeywordFound = True
                        Exit Do
                    End If
                    iMidPoint = (iLowestIndex + iHighIndex) \ 2
                Loop
                If isKeywordFound = True Then
                    FindKeywordLocation = iMidPoint
                    Exit Function
                End If
                FindKeywordLocation = iLowestIndex
            Next
        Catch exError As Exception
            FindKeywordLocation = 0
        End Try
    End Function

#Region " User Control Properties and Methods "
    ''' <summary>
    ''' Write-only; assigns GridLines only when it differs from the requested value.
    ''' </summary>
    Public WriteOnly Property ShowGrid() As Boolean
        Set(ByVal Value As Boolean)
            Try
                With Me.lstKeywords
                    If .GridLines <> Value Then _
                        .GridLines = Value
                End With
            Catch exError As Exception
                MessageBox.Show(exError.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Stores each word as both key and item. With text comparison, a word that differs only in
    ''' case from one already stored makes Add raise, and the empty Catch drops it, so the first
    ''' spelling is kept.
    ''' </summary>
    Private Sub mobjKeywordsHandler_evtKeywordRead(ByVal sWord As String) Handles mobjKeywordsHandler.evtKeywordRead
        Try
            If Not mobjDict Is Nothing Then
                With mobjDict
                    .Add(sWord, sWord)
                End With
            End If
        Catch exError As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns whether any selected search word is a known keyword and stores the
    ''' FindKeywordLocation result in giTopIndex, without redrawing the list.
    ''' </summary>
    Public Function SetSearchString(ByVal sSearchString As String, ByVal bMatchCase As Boolean) As Boolean
        Dim iIndex As Integer
        Dim asSearchWords() As String
        Dim iArraySize As Integer
        Dim asKeywords() As String
        Dim asTempKeywords() As String
        Dim aTempVal As Object
        Dim vInputWord As Object
        Dim asWords() As String
        Dim aKeyword As Object
        Dim aKey As Object
        Dim bFound As Boolean
        Try
            SetSearchString = False
            Call Initialize()
            If mobjKeywordsHandler Is Nothing Then Exit Function
            ' GNGetWordsArray supplies the filter list asSearchWords, while the raw words come
            ' from splitting the quote-trimmed string on spaces.
            Call GNGetWordsArray(sSearchString, bMatchCase, asSearchWords, " ")
            sSearchString = TrimQuotes(sSearchString)
            asWords = Split(sSearchString, " ")

            iArraySize = GNlngGetArraySize(asSearchWords)
            If iArraySize > 0 Then
                ' One slot per filter word is enough: the stored words are distinct ignoring case
                ' and each equals some filter word, so they never outnumber the filter words.
                ReDim asTempKeywords(iArraySize - 1)
                iArraySize = 0
                ' Example: raw words {cat, Dog, cat} with filter words {cat, dog} give {cat, Dog}.
                ' The second cat is already in the array and is skipped, and Exit For moves on to
                ' the next raw word after each store.
                For Each vInputWord In asWords
                    For Each aKey In asSearchWords
                        If StrComp(vInputWord, aKey, CompareMethod.Text) = 0 Then
                            bFound = False
                            For Each aKeyword In asTempKeywords
                                If StrComp(aKeyword, vInputWord, CompareMethod.Text) = 0 Then
                                    bFound = True
                                End If
                            Next aKeyword
                            If bFound = False Then
                                asTempKeywords(iArraySize) = vInputWord
                                iArraySize = iArraySize + 1
                                Exit For
                            End If
                        End If
                    Next aKey
                Next vInputWord
                SetSearchString = IsKeyword(asTempKeywords)
                iIndex = FindKeywordLocation(asTempKeywords)
                ' giTopIndex is the global first row that addtoListView shows next.
                giTopIndex = iIndex

            End If

        Catch exError As Exception
            Dim FName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
            ' Only the first failure since construction shows a message.
            If mbShowError = True Then
                GNShowErrorMessage(gERR_SET_KEYWORD, FName, vbExclamation)
                mbShowError = False
            End If
            SetSearchString = False
        End Try
    End Function

    ''' <summary>
    ''' Reloads every keyword from the handler into mobjDict and refreshes marrvKeywords. When no
    ''' knowledge base is selected, it sets the global flag it passed to the check and returns,
    ''' keeping the old keywords.
    ''' </summary>
    Public Sub LoadKeywords()
        Application.DoEvents()
        Dim iError As Integer
        Dim colErrors As Collection
        Dim objTasks As KB_GeneralTasks.CTasks
        Dim blnIsKBSelected As Boolean
        Dim oldCursor As Cursor
        Try
            objTasks = New KB_GeneralTasks.CTasks
            blnIsKBSelected = objTasks.checkKBSelectionExists(gblnShownTACHelpMsg)
            If blnIsKBSelected = False Then
                gblnShownTACHelpMsg = True
                Exit Sub
            End If
            Call Initialize()
            Try
                ' If RemoveAll fails, the dictionary is replaced by a new empty one with the same
                ' text comparison.
                If Not mobjDict Is Nothing Then mobjDict.RemoveAll()
            Catch exError As Exception
                mobjDict = Nothing
                mobjDict = New Interop.Scripting.Dictionary
                mobjDict.CompareMode = Interop.Scripting.CompareMethod.TextCompare
            End Try
            oldCursor = Windows.Forms.Cursor.Current
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' ReadKeywords raises evtKeywordRead for each word, filling mobjDict before the next
            ' step copies its items.
            mobjKeywordsHandler.ReadKeywords()
            Windows.Forms.Cursor.Current = oldCursor

            marrvKeywords = mobjDict.Items
            ' bShowError and msError are shared outside this class. Handler errors are appended to
            ' msError, one per line, only while bShowError is False, and it is then set to True.
            If bShowError = False Then
                colErrors = mobjKeywordsHandler.Errors
                If Not colErrors Is Nothing Then
                    If colErrors.Count > 0 Then
                        Dim vVal As Object
                        For Each vVal In colErrors
                            msError = msError & vVal & vbCrLf
                        Next
                        bShowError = True
                    End If
                End If
            End If
        Catch exError As Exception
            Windows.Forms.Cursor.Current = oldCursor
            iError = vbExclamation
            ' The icon becomes critical only when the error number is vbObjectError plus
            ' gERR_NO_KB_INSTALLED; any other failure shows an exclamation.
            If Err.Number = vbObjectError + gERR_NO_KB_INSTALLED Then iError = vbCritical
            GNShowErrorMessage(gERR_LOAD_KEYWORDS, System.Reflection.MethodBase.GetCurrentMethod().Name, iError)
        End Try
    End Sub

    'This method is used to change the Font Size and Font attributes (Bold, Italic) 
    'dynamically at runtime
    Public Function ChangeFont(ByVal iSize As Integer, ByVal sFontName As String, ByVal blnBold As Boolean, ByVal blnItalic As Boolean)
        ' Each call builds a new Font from the previous one, so the name, size, bold and italic
        ' changes stack in that order.
        Try
            Me.Font = VB6.FontChangeName(Me.Font, sFontName)
            Me.Font = VB6.FontChangeSize(Me.Font, iSize)
            Me.Font = VB6.FontChangeBold(Me.Font, blnBold)
            Me.Font = VB6.FontChangeItalic(Me.Font, blnItalic)
        Catch exError As Exception
            GNShowErrorMessage(gERR_CHANGE_FONT, System.Reflection.MethodBase.GetCurrentMethod().Name, MsgBoxStyle.Exclamation)
        End Try
    End Function

    'This method is used to change the Back Color dynamically at runtime. The color 
    'should be in OLE color format
    Public Function ChangeColor(ByVal iColor As Integer)
        Try
            ' OLE colors keep red in the low byte, so &HFF gives pure red and &HFF0000 gives pure
            ' blue.
            Me.BackColor = System.Drawing.ColorTranslator.FromOle(iColor)
        Catch exError As Exception
            GNShowErrorMessage(gERR_CHANGE_COLOR, System.Reflection.MethodBase.GetCurrentMethod().Name, MsgBoxStyle.Exclamation)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Shows four rows starting at giTopIndex and aligns the scrollbar, whose Maximum becomes the
    ''' keyword count.
    ''' </summary>
    Public Sub addtoListView()
        Try
            Dim i As Integer
            Dim firstitem As Integer
            Dim scrolllength As Integer
            scrolllength = marrvKeywords.Length
            firstitem = giTopIndex
            Me.vsrlList.Maximum = scrolllength
            lstKeywords.Items.Clear()
            ' Near the end the start is pulled back so that four rows fill. With 10 keywords, a
            ' top of 7 gives 10 - 7 = 3, so rows 6 to 9 show; a top of 5 keeps rows 5 to 8.
            If scrolllength - firstitem < 5 Then firstitem = scrolllength - 4
            For i = 0 To 3
                ' Each Add has its own Try, so an index outside the array skips only that row.
                Try
                    Me.lstKeywords.Items.Add(marrvKeywords(firstitem + i))
                Catch : End Try
            Next
            ' When the value changes, this raises vsrlList_ValueChanged, which refills the same
            ' four rows.
            Me.vsrlList.Value = firstitem
        Catch : End Try
    End Sub
    Private Sub CKeywordsView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The column fills the list width less the scrollbar width, plus 3 pixels: a 200-wide list
        ' with a 17-wide bar gives 186.
        lstKeywords.Columns(0).Width = Me.lstKeywords.Width - Me.vsrlList.Width - 7 + 10
        ' Loading is deferred to the timer's first tick, and tmrLoadKeywords_Tick stops the timer
        ' so the load runs only once.
        tmrLoadKeywords.Start()
    End Sub
    ''' <summary>
    ''' Redraws four rows from the scrollbar value, but leaves the list unchanged when fewer than
    ''' four keywords remain from that value. With 10 keywords, values 7 to 10 do nothing and 6
    ''' shows rows 6 to 9.
    ''' </summary>
    Private Sub vsrlList_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles vsrlList.ValueChanged
        Dim i As Integer
        Dim firstitem As Integer
        Dim scrolllength As Integer
        Try
            firstitem = Me.vsrlList.Value
            scrolllength = marrvKeywords.Length
            If scrolllength - firstitem < 4 Then Exit Sub
            lstKeywords.Items.Clear()
            For i = 0 To 3
                Me.lstKeywords.Items.Add(Me.marrvKeywords(firstitem + i))
            Next
            Exit Sub
        Catch exError As Exception
            MessageBox.Show(exError.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    Private Sub lstKeywords_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstKeywords.DoubleClick
        ' Uses the first selected row.
        RaiseEvent evtKeywordSelected(Me, lstKeywords.SelectedItems(0).Text)
    End Sub
    Private Sub tmrLoadKeywords_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrLoadKeywords.Tick
        Try
            tmrLoadKeywords.Stop()
            ' AddKeyWords runs on the control's own thread, since loading uses the list, the
            ' cursor and the message loop, and the search reads the same keywords.
            AddKeyWords()
        Catch exError As Exception
            MessageBox.Show(exError.Message, System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub
    Private Sub CKeywordsView_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        lstKeywords.Columns(0).Width = Me.lstKeywords.Width - Me.vsrlList.Width - 7 + 10
    End Sub
    ''' <summary>
    ''' Scrolls only when the selection sits on an edge row: Down or PageDown on row 3, Up or PageUp
    ''' on row 0. Each Value change refills the list through vsrlList_ValueChanged, which clears the
    ''' selection, so the edge row is selected again. With nothing selected, SelectedIndices(0)
    ''' throws and the empty Catch ignores the key.
    ''' </summary>
    Private Sub lstKeywords_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstKeywords.KeyDown
        Try
            If Me.lstKeywords.SelectedIndices(0) = 3 And e.KeyCode = Keys.Down Then
                If Me.vsrlList.Value + 1 <= Me.vsrlList.Maximum Then
                    Me.vsrlList.Value = Me.vsrlList.Value + 1
                End If
                Me.lstKeywords.Items(3).Selected = True
            End If
            If Me.lstKeywords.SelectedIndices(0) = 3 And e.KeyCode = Keys.PageDown Then
                ' PageDown moves four rows, or jumps to Maximum when fewer than four steps remain;
                ' PageUp mirrors this toward Minimum.
                If Me.vsrlList.Value + 4 <= Me.vsrlList.Maximum Then
                    Me.vsrlList.Value = Me.vsrlList.Value + 4
                Else
                    If Me.vsrlList.Value < Me.vsrlList.Maximum Then Me.vsrlList.Value = Me.vsrlList.Maximum
                End If
                Me.lstKeywords.Items(3).Selected = True
            End If
            If Me.lstKeywords.SelectedIndices(0) = 0 And e.KeyCode = Keys.Up Then
                If Me.vsrlList.Value - 1 >= Me.vsrlList.Minimum Then
                    Me.vsrlList.Value = Me.vsrlList.Value - 1
                End If
                Me.lstKeywords.Items(0).Selected = True
            End If
            If Me.lstKeywords.SelectedIndices(0) = 0 And e.KeyCode = Keys.PageUp Then
                If Me.vsrlList.Value - 4 >= Me.vsrlList.Minimum Then
                    Me.vsrlList.Value = Me.vsrlList.Value - 4
                Else
                    If Me.vsrlList.Value > Me.vsrlList.Minimum Then Me.vsrlList.Value = Me.vsrlList.Minimum
                End If
                Me.lstKeywords.Items(0).Selected = True
            End If
        Catch : End Try
    End Sub
    Private Sub lstKeywords_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstKeywords.KeyUp
        Try
            ' Enter raises the same event as a double-click.
            If e.KeyCode = Keys.Enter Then
                RaiseEvent evtKeywordSelected(Me, lstKeywords.SelectedItems(0).Text)
            End If
        Catch exError As Exception
            MsgBox(exError.Message, , "KB_Search :: CKeywordsView " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try
    End Sub
    ''' <summary>
    ''' Loads first and then displays, because addtoListView reads the marrvKeywords that
    ''' LoadKeywords sets.
    ''' </summary>
    Public Sub AddKeyWords()
        Try
            Call LoadKeywords()
            Call addtoListView()
        Catch exError As Exception
            MsgBox(exError.Message, , "KB_Search :: CKeywordsView " & System.Reflection.MethodBase.GetCurrentMethod().Name)
        End Try

    End Sub
End Class
