' Stand-in for the browser's HTML document (mshtml; this machine has no COM and no browser
' engine): a page is held as its text, text ranges find words in it, and execCommand colours
' the selected text, which the page view then shows.
Imports System.Text.RegularExpressions

Namespace mshtml

    Public Interface IHTMLDocument2
    End Interface

    Public Class HTMLDocument
        Implements IHTMLDocument2, olelib.IOleContainer

        Public ReadOnly body As HTMLBody
        Public ReadOnly mimeType As String
        Public ReadOnly readyState As String = "complete"
        ''' <summary>The page's elements; frames are not kept, so there are none.</summary>
        Public ReadOnly All As New List(Of Object)
        ''' <summary>Coloured spans of the text: start, length and OLE colour.</summary>
        Public ReadOnly Highlights As New List(Of Integer())
        Friend SelectionStart, SelectionLength As Integer

        Public Event Changed As EventHandler

        Public Sub New(Optional ByVal sMimeType As String = "HTML Document")
            mimeType = sMimeType
            body = New HTMLBody(Me)
        End Sub

        ''' <summary>"ForeColor" colours the selected text; other commands do nothing here.</summary>
        Public Function execCommand(ByVal cmdID As String, Optional ByVal showUI As Boolean = False, Optional ByVal value As Object = Nothing) As Boolean
            If String.Equals(cmdID, "ForeColor", StringComparison.OrdinalIgnoreCase) And SelectionLength > 0 Then
                Highlights.Add(New Integer() {SelectionStart, SelectionLength, CInt(value)})
                RaiseEvent Changed(Me, EventArgs.Empty)
                Return True
            End If
            Return False
        End Function

        Friend Sub ClearSelection()
            SelectionLength = 0
        End Sub

        Private Function EnumObjects(ByVal grfFlags As olelib.OLECONTF, ByRef ppenum As olelib.IEnumUnknown) As Integer Implements olelib.IOleContainer.EnumObjects
            ppenum = New NoFrames()
            Return 0
        End Function

        Private Class NoFrames
            Implements olelib.IEnumUnknown

            Public Function [Next](ByVal celt As Integer, ByRef rgelt As olelib.IUnknown, ByVal pceltFetched As Integer) As Integer Implements olelib.IEnumUnknown.Next
                Return 1
            End Function
        End Class
    End Class

    Public Class HTMLBody
        Private ReadOnly mDocument As HTMLDocument
        Private mHtml As String = ""
        Public innerText As String = ""

        Friend Sub New(ByVal oDocument As HTMLDocument)
            mDocument = oDocument
        End Sub

        ''' <summary>Setting the markup keeps its text: tags dropped, blocks on lines of their own, entities decoded.</summary>
        Public Property innerHTML() As String
            Get
                Return mHtml
            End Get
            Set(ByVal value As String)
                mHtml = value
                Dim s As String = Regex.Replace(value, "<(script|style|head)[\s\S]*?</\1\s*>", "", RegexOptions.IgnoreCase)
                s = Regex.Replace(s, "\s+", " ")
                s = Regex.Replace(s, "<(br|/p|/div|/h[1-6]|/li|/tr|/title)\b[^>]*>", vbLf, RegexOptions.IgnoreCase)
                s = Regex.Replace(s, "<[^>]*>", "")
                s = Net.WebUtility.HtmlDecode(s)
                innerText = Regex.Replace(s, " *\n *", vbLf).Trim()
            End Set
        End Property

        Public Function createTextRange() As IHTMLTxtRange
            Return New IHTMLTxtRange(mDocument, 0, innerText.Length)
        End Function
    End Class

    ''' <summary>A span of the page's text.</summary>
    Public Class IHTMLTxtRange
        Private ReadOnly mDocument As HTMLDocument
        Private mStart, mEnd As Integer

        Friend Sub New(ByVal oDocument As HTMLDocument, ByVal iStart As Integer, ByVal iEnd As Integer)
            mDocument = oDocument
            mStart = iStart
            mEnd = iEnd
        End Sub

        Public ReadOnly Property text() As String
            Get
                Return mDocument.body.innerText.Substring(mStart, mEnd - mStart)
            End Get
        End Property

        ''' <summary>
        ''' Finds the text in the range (a collapsed range searches on to the end of the page) and
        ''' moves the range onto it. Flags: 2 whole words only, 4 match case.
        ''' </summary>
        Public Function findText(ByVal sText As String, Optional ByVal iCount As Integer = 1, Optional ByVal iFlags As Integer = 0) As Boolean
            Dim sPage As String = mDocument.body.innerText
            Dim iLimit As Integer = If(mEnd > mStart, mEnd, sPage.Length)
            Dim comparison As StringComparison = If((iFlags And 4) <> 0, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            If sText = "" Then Return False
            Dim i As Integer = sPage.IndexOf(sText, mStart, iLimit - mStart, comparison)
            While i >= 0
                Dim bWord As Boolean = (i = 0 OrElse Not Char.IsLetterOrDigit(sPage(i - 1))) And
                    (i + sText.Length = sPage.Length OrElse Not Char.IsLetterOrDigit(sPage(i + sText.Length)))
                If (iFlags And 2) = 0 Or bWord Then
                    mStart = i
                    mEnd = i + sText.Length
                    Return True
                End If
                i = If(i + 1 < iLimit, sPage.IndexOf(sText, i + 1, iLimit - i - 1, comparison), -1)
            End While
            Return False
        End Function

        Public Sub collapse(Optional ByVal bStart As Boolean = True)
            If bStart Then mEnd = mStart Else mStart = mEnd
        End Sub

        ''' <summary>Makes this range the page's selection.</summary>
        Public Sub [select]()
            mDocument.SelectionStart = mStart
            mDocument.SelectionLength = mEnd - mStart
        End Sub
    End Class
End Namespace
