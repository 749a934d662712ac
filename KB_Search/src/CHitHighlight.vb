Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports Interop
Public Class CHitHighlight

	  'BACKGROUND:-
	  '   This class is used to highlight hits for a user's search request. Instead of highlighting
	  '   the hits in the original html file, temporary html files are loaded in Internet Explorer/
	  '   the internal WebBrowser and the hits are highlighted there using MS functions.
	  '   The advantage of this approach is that we can ensure that the browser window is rendered
	  '   with relevant keyword hits highlighted.


	  'PURPOSE:-
	  '   This class uses MS provided API to highlight all hits when a user opens a compiled html page(chm) using our
	  '   temporary html files. This class contains all relevant code to do it.


	  'USE:-
	  '   Once the temp html files are created, only the ProcessFile function from this class is called
	  '   to highlight keywords in the temp html files.


	  'DEPENDENCY:- Mshtml.dll from Microsoft.


	  'ASSUMPTIONS:-
	  '   Temps html files already exist.
	  '   Correct parameters of keywords to highlight/ initial frame info is being passed when the function is called.


	  '******************************************************************
	  'Class Name: CHitHighlight

	  'Description:
	  'Highlights the keywords in HTML documents by coloring them.

	  'This class uses mshtml library.
	  'Keywords are highlighted by using "findText" function.
	  'The function makes an "highlight" range using text-pattern
	  'which first parameter specified, and
	  'returns TRUE or FALSE according to the hits were found or not.
	  '

	  'Frames are processed as noted above. Consider the frame info
	  'ie. sTargetFrame parameter to support frames.
	  '*******************************************************************


   '******************************************************************
   ' Class constants
   Private Const msCLASS_NAME As String = "CKeywordsContentHandler :: "
   Private Const miTIME_OUT As Integer = 10 'Seconds


   '******************************************************************
   ' Constants which define in mshtml documents

   ' The value of 'readystate' property when the document is fully initialized
   Private Const msDOCUMENT_COMPLETELY_INITIALIZED As String = "complete"
   'Flag for Find
   Private Const miMATCH_CASE As Integer = 4 'Flag to specify case sensitive.
   Private Const miMATCH_WHOLE_WORDS As Integer = 2 'Flag to specify whole word.
   Private Const miMATCH_PARTIAL_WORDS As Integer = 0 'Flag to match partial words.

   ' Mime types of HTML and XML strucuture documents
   Private Const msHTML_DOCUMENT As String = "HTML"
   Private Const msXML_DOCUMENT As String = "XML"

   'Execute command for IHTMLDocument2 interface
   Private Const msEXEC_CMD_FORECOLOR As String = "ForeColor" 'HTML Tag <Font Color.?
   Private Const msEXEC_CMD_SELECTALL As String = "SelectAll" 'SElects the whole document.

   '******************************************************************
   ' Class variables (member variables)
   'Added for WebBrowser2 found in SHDocVW.dll
   Private mobjWebBrowser As Object
   Private miColor As Integer 'Color of the hits.
   'Keywords array to be highlighted.
   Private marrsKeywords() As String
   'Exact Phrase to Find
   Private msExactPhrase As String
   ''' <summary>
   ''' Shared, so these flags are set on the class and apply to every instance at once.
   ''' </summary>
   Public Shared mbExactPhrase As Boolean
   Public Shared mbFindPartialFlag As Boolean

   ''' <summary>
   ''' Only resets the stored phrase; keywords and color stay unset until their properties are
   ''' assigned.
   ''' </summary>
   Private Sub Class_Initialize_Renamed()
	  '******************************************************************
	  'Purpose    :- Provides a method for initialization of class.
	  'Inputs     :- none
	  'Returns    :- nothing
	  '******************************************************************
	  Try
		 msExactPhrase = Nothing

	  Catch excep As Exception
		 System.Windows.Forms.MessageBox.Show(excep.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
	  End Try
   End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub

   '******************************************************************
   ' Properties
   ' Keywords to highlight in the HTML content

   Public WriteOnly Property SearchWords() As String()
	  '******************************************************************
	  'Purpose    :- Stores the strings to find in user's strArgs
	  'Inputs     :-
	  'Returns    :-
	  '******************************************************************
	  Set(ByVal Value() As String)
		 Try
			Me.marrsKeywords = VB6.CopyArray(Value)

		 Catch excep As Exception
			System.Windows.Forms.MessageBox.Show(excep.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
		 End Try
	  End Set
   End Property

   Public WriteOnly Property ExactPhrase() As String
	  '******************************************************************
	  'Purpose    :- Stores the exact phrase to find in user's strArgs
	  'Inputs     :-
	  'Returns    :-
	  '******************************************************************
	  Set(ByVal Value As String)
		 Try
			Me.msExactPhrase = Value
		 Catch excep As Exception
			System.Windows.Forms.MessageBox.Show(excep.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
		 End Try
	  End Set
   End Property

   ''' <summary>
   ''' The same value is sent to the MSHTML ForeColor command and cast to a Word color, so it must
   ''' be valid for both.
   ''' </summary>
   Public WriteOnly Property HitHighlightColor() As Integer
	  '******************************************************************
	  'Purpose    :- Stores the color in which the search string is to be displayed
	  'Inputs     :-
	  'Returns    :-
	  '******************************************************************
	  Set(ByVal Value As Integer)
		 Try
			Me.miColor = Value
		 Catch excep As Exception
			System.Windows.Forms.MessageBox.Show(excep.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
		 End Try
	  End Set
   End Property

   '******************************************************************
   ' Methods

   '******************************************************************
   ' Get documents

	Private Function GetFrameHTMLDocument(ByVal iFrameIndex As Integer) As mshtml.IHTMLDocument2
	   '******************************************************************
	   'Purpose  :Finds a frame.
	   'Inputs   :The index of the frame.
	   'Returns  :Returns the HTML Document if found else nothing.
	   '******************************************************************

	   Dim objEnumU As olelib.IEnumUnknown
	   Dim objU As olelib.IUnknown
	   Dim objWin As SHDocVw.IWebBrowser2
	   Dim objHtmlDoc As mshtml.IHTMLDocument2
	   Dim objContainer As olelib.IOleContainer
	   Dim i As Integer

	   Try
		  objContainer = Me.mobjWebBrowser.Document

		  If objContainer.EnumObjects(olelib.OLECONTF.OLECONTF_EMBEDDINGS, objEnumU) = 0 Then

			 i = 0

			 Do While objEnumU.Next(1, objU, 0) = 0

				objWin = CType(objU, SHDocVw.IWebBrowser2)
				' The index from ProcessFile counts FRAME tags in document order, but here it is
				' matched against the order of embedded objects, so both orders must agree for the
				' right frame to be found.
				If i = iFrameIndex Then
				   objHtmlDoc = objWin.Document
				End If

				If objHtmlDoc Is Nothing = False Then
				   Exit Do
				End If

				i = i + 1

			 Loop
		  End If

	   Catch excep As Exception
		  MessageBox.Show(excep.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
	   End Try

	   ' Returns Nothing when the index is past the last embedding or when an error occurred,
	   ' since the assignment sits outside the Try.
	   GetFrameHTMLDocument = objHtmlDoc

	End Function

   '******************************************************************
   ' Highlight implementation

   Private Sub HighlightWord(ByVal sWord As String, ByRef objDocument As Object, ByVal iFlag As Integer)

		'******************************************************************
		'Purpose    :- Finds and highlights a WORD in a document.
		'Inputs     :- None
		'Returns    :- None
		'******************************************************************

		Dim objRange As Object, bFound As Object

		Try
			'*** Get the whole body
			objRange = objDocument.body.createTextRange

			'*** Find all matches and color them
			Do While objRange Is Nothing = False
				bFound = objRange.findText(sWord, 1, iFlag)

				If bFound = False Then Exit Do

				' The ForeColor command below goes to the document and colors whatever is
				' selected, so the hit must be selected first and the two calls must stay in this
				' order.
				objRange.select()
				objDocument.execCommand(msEXEC_CMD_FORECOLOR, True, miColor)
				' Moving the range to its end makes the next findText start after this hit;
				' without it the same hit would be found again and the loop would never end.
				objRange.collapse(False)
			Loop

			'*** Clear the selection
			Me.mobjWebBrowser.ExecWB(SHDocVw.OLECMDID.OLECMDID_CLEARSELECTION, SHDocVw.OLECMDEXECOPT.OLECMDEXECOPT_DODEFAULT)

		Catch excep As Exception
			System.Windows.Forms.MessageBox.Show(excep.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
		End Try
    End Sub
    '******************************************************************
    Public Function ProcessFile(ByVal sInputFile As String, ByVal sTargetFrame As String, ByVal objWebBrowser As Object, ByVal bMatchCase As Boolean, Optional ByVal strExactPhrase As Object = Nothing) As Boolean
        '******************************************************************
        'Purpose    :Highlights keywords(`Strings`) in the HTML content.
        'Inputs     :Many arguments, please see the explantion below.
        'Returns    :TRUE if the process was successful otherwize FALSE.
        'Notes      :Keywords(`Strings`) are specified using the property.
        '
        'sInputFile     : Not used.
        '                 To keep signature with old version of CKeywordsContentHandler.
        'sTargetFrame   : Name of the frame to highlight, empty for the main document.
        'objWebBrowser  : WebBrowser pointer to find a document to highlight.
        'bMatchCase     : Match case or not.
        'strExactPhrase : Exact Phrase to Highlight.
        '******************************************************************

        'An HTML Document to highlight
        Dim objHtmlDoc As mshtml.HTMLDocument
        Dim objFrame As Object
        Dim i, iCount As Integer
        'Working variables
        Dim dtBegin As Date
        'Flags for searching
        Dim iFindFlag As Integer

        Try
            ProcessFile = False

            If objWebBrowser Is Nothing Then
                Err.Description = GNGetResString(gERR_INV_WEB_BROWSER_OBJ)
                Err.Number = vbObjectError + gERR_INV_WEB_BROWSER_OBJ
                Err.Raise(Err.Number)
            End If

            ' The browser is kept in the instance because HighlightWord and GetFrameHTMLDocument
            ' read it from there.
            Me.mobjWebBrowser = objWebBrowser

            ' With no keywords set nothing is highlighted, even if an exact phrase was passed, and
            ' True is still returned.
            If GNlngGetArraySize(Me.marrsKeywords) > 0 Then

                ' Flag 0 means findText matches partial words; only the case bit is ever added, so
                ' HTML hits are never limited to whole words.
                iFindFlag = 0

                If bMatchCase Then
                    'case sensitive
                    iFindFlag = iFindFlag Or miMATCH_CASE
                End If

                If sTargetFrame = vbNullString Then
                    'frames is a read only property that returns the children of the htmlwindw2 object(window design containing all frames)
                    objHtmlDoc = Me.mobjWebBrowser.Document

                Else
                    '
                    i = -1
                    iCount = 0
                    'search for frame name in document object
                    For Each objFrame In Me.mobjWebBrowser.Document.All
                        'objframe is always DispHTMLFrame in general
                        If objFrame.tagName = "FRAME" Then
                            ' Frame names are compared ignoring case, and only FRAME tags are
                            ' counted, so iCount is the index among frames, not among all
                            ' elements.
                            If UCase(objFrame.Name) = UCase(sTargetFrame) Then
                                i = iCount
                                Exit For
                            End If
                            iCount = iCount + 1
                        End If
                    Next

                    ' i stays -1 when no frame has the given name, which leaves objHtmlDoc empty
                    ' and raises error 2059 below.
                    If i <> -1 Then
                        objHtmlDoc = GetFrameHTMLDocument(i)
                    End If
                End If

                If objHtmlDoc Is Nothing Then
                    If sTargetFrame = vbNullString Then
                        Err.Description = GNGetResString(gERR_RETRIEVE_DOC_OBJECT)
                        Err.Number = vbObjectError + gERR_RETRIEVE_DOC_OBJECT
                        Err.Raise(Err.Number)
                    Else
                        Err.Description = GNGetResString(gERR_RETRIEVE_FRAME_DOC_OBJECT)
                        ' The resource text carries a %s placeholder that is filled with the frame
                        ' name.
                        Err.Description = Replace(Err.Description, gsSTRING_PLACE_HOLDER, sTargetFrame)
                        Err.Number = vbObjectError + gERR_RETRIEVE_FRAME_DOC_OBJECT
                        Err.Raise(Err.Number)
                    End If
                End If

                '*** A DispHTMLDcumnet.Body is set at this point
                If objHtmlDoc.body Is Nothing Then
                    If sTargetFrame = vbNullString Then
                        Err.Description = GNGetResString(gERR_RETRIEVE_DOC_OBJECT)
                        Err.Number = vbObjectError + gERR_RETRIEVE_DOC_OBJECT
                        Err.Raise(Err.Number)
                    Else
                        Err.Description = GNGetResString(gERR_RETRIEVE_FRAME_DOC_OBJECT)
                        Err.Description = Replace(Err.Description, gsSTRING_PLACE_HOLDER, sTargetFrame)
                        Err.Number = vbObjectError + gERR_RETRIEVE_FRAME_DOC_OBJECT
                        Err.Raise(Err.Number)
                    End If
                End If

                dtBegin = Now

                'readystate returns a string identifying the completed state of the object being loading.
                'ie. 'complete'/ 'uninitialized' / 'loading' /   'loaded' / 'interactive'
                While LCase(objHtmlDoc.readyState) <> msDOCUMENT_COMPLETELY_INITIALIZED Or Me.mobjWebBrowser.Busy = True
                    Const lngMAXWAITCOUNT As Integer = 10

                    ' Abs keeps the timeout working if the clock is set back during the wait.
                    If Math.Abs(DateDiff(DateInterval.Second, dtBegin, Now)) >= lngMAXWAITCOUNT Then
                        Exit While
                    End If

                    ' Lets the browser process its messages so readyState can advance; the wait
                    ' ends after 10 seconds and highlighting then runs anyway on whatever has
                    ' loaded.
                    Application.DoEvents()
                End While

                ' Documents whose MIME type names neither HTML nor XML are left untouched, yet the
                ' call still returns True.
                If InStr(objHtmlDoc.mimeType, msHTML_DOCUMENT) <> 0 Or InStr(objHtmlDoc.mimeType, msXML_DOCUMENT) <> 0 Then
                    If strExactPhrase = Nothing Then
                        For i = 0 To UBound(marrsKeywords)
                            HighlightWord(Me.marrsKeywords(i), objHtmlDoc, iFindFlag)
                        Next
                    Else
                        ' When a phrase is passed, only the phrase is highlighted and the keyword
                        ' list is ignored.
                        HighlightWord(CType(strExactPhrase, String), objHtmlDoc, iFindFlag)
                    End If
                End If
            End If

            ProcessFile = True

        Catch excep As Exception
            ' Errors raised above land here, so every failure, including a missing browser or
            ' frame, only shows as False and no message is displayed.
            ProcessFile = False
        End Try
    End Function
#Region "Highlight in Word Doc"
    Public Sub HighLightWordInWordDocument(ByVal searchstring As String, ByVal blnMatchCase As Boolean, ByVal spath As String)
        Dim counter, iPassCount As Integer
        Dim app As Word.Application
        Dim doc As Word.Document
        Dim work As Word.Find
        Dim arrsWords() As String
        Try
            app = New Word.ApplicationClass
            app.Visible = False
            If mbExactPhrase Then
                iPassCount = 1
            Else
                ' Each word separated by one space gets its own pass; for example "red apple tree"
                ' gives three passes, while an exact phrase always gives one.
                arrsWords = searchstring.Split(" "c)
                iPassCount = arrsWords.Length
            End If
            counter = 1

            doc = app.Documents.Open(FileName:=spath, ReadOnly:=False)
            While counter <= iPassCount
                work = doc.Content.Find
                work.Forward = True
                work.MatchCase = blnMatchCase
                If mbExactPhrase Then
                    work.Text = searchstring
                Else
                    work.Text = arrsWords(counter - 1)
                End If
                ' With wdReplaceAll and no replacement text, every hit keeps its text and only
                ' takes on this color.
                work.Replacement.Font.Color = CType(miColor, Word.WdColor)
                If mbExactPhrase Then
                    'replace all occurances of this phrase with the highlighted text
                    With work
                        ' wdFindContinue wraps the search, so the whole document content is
                        ' covered whatever the start point.
                        .Execute(MatchWholeWord:=True, Forward:=True, Wrap:=Word.WdFindWrap.wdFindContinue, Replace:=Word.WdReplace.wdReplaceAll)
                    End With
                Else
                    ' Only a partial search without case matching drops whole-word matching and
                    ' uses MatchAllWordForms instead; every other case matches whole words only.
                    If mbFindPartialFlag Then
                        If blnMatchCase Then
                            With work
                                .Execute(MatchWholeWord:=True, Forward:=True, Wrap:=Word.WdFindWrap.wdFindContinue, Replace:=Word.WdReplace.wdReplaceAll)
                            End With
                        Else
                            With work
                                .Execute(MatchAllWordForms:=True, Forward:=True, Wrap:=Word.WdFindWrap.wdFindContinue, Replace:=Word.WdReplace.wdReplaceAll)
                            End With
                        End If
                    Else
                        With work
                            .Execute(MatchWholeWord:=True, Forward:=True, Wrap:=Word.WdFindWrap.wdFindContinue, Replace:=Word.WdReplace.wdReplaceAll)
                        End With
                    End If
                End If
                counter = counter + 1
            End While

            ' The recolored hits are saved into the file at spath itself.
            doc.Close(SaveChanges:=Word.WdSaveOptions.wdSaveChanges)
            ' Word was started hidden, so it must be quit here or its process keeps running
            ' unseen.
            app.Quit()
        Catch excep As Exception
            ' On failure the document and Word are closed so no hidden instance is left behind;
            ' the error itself is not reported.
            If doc IsNot Nothing Then
                doc.Close()
            End If
            If app IsNot Nothing Then
                app.Quit()
            End If
        End Try
    End Sub
#End Region
   End Class
