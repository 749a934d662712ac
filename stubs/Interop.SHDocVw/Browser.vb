' Stand-in for the web browser control (SHDocVw; this machine has no browser engine): a page
' view that loads a page's file, shows its text and the colours the highlighter gives it, and a
' hidden InternetExplorer that only holds a document.
Namespace SHDocVw

    Public Enum OLECMDID
        OLECMDID_CLEARSELECTION = 18
    End Enum

    Public Enum OLECMDEXECOPT
        OLECMDEXECOPT_DODEFAULT = 0
    End Enum

    Public Interface IWebBrowser2
        ReadOnly Property Document() As Object
    End Interface

    Public Class WebBrowser
        Inherits UserControl
        Implements IWebBrowser2

        Private ReadOnly mView As New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True, .BackColor = SystemColors.Window, .DetectUrls = False}
        Private WithEvents mDocument As mshtml.HTMLDocument

        Public Event DocumentComplete(ByVal pDisp As Object, ByRef URL As Object)

        Public Sub New()
            Controls.Add(mView)
            mDocument = New mshtml.HTMLDocument()
        End Sub

        Public ReadOnly Property Document() As Object Implements IWebBrowser2.Document
            Get
                Return mDocument
            End Get
        End Property

        Public ReadOnly Property Busy() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>The text the page view shows.</summary>
        Public ReadOnly Property PageText() As String
            Get
                Return mView.Text
            End Get
        End Property

        ''' <summary>Loads the page's file (a path or a file: URL; a #bookmark is dropped) and shows it.</summary>
        Public Sub Navigate2(ByVal URL As Object, Optional ByVal Flags As Object = Nothing, Optional ByVal TargetFrameName As Object = Nothing, Optional ByVal PostData As Object = Nothing, Optional ByVal Headers As Object = Nothing)
            mDocument = Load(CStr(URL))
            mView.Text = mDocument.body.innerText
            RaiseEvent DocumentComplete(Me, URL)
        End Sub

        Public Sub Navigate(ByVal URL As String, Optional ByVal Flags As Object = Nothing, Optional ByVal TargetFrameName As Object = Nothing, Optional ByVal PostData As Object = Nothing, Optional ByVal Headers As Object = Nothing)
            Navigate2(URL)
        End Sub

        Friend Shared Function Load(ByVal sURL As String) As mshtml.HTMLDocument
            Dim sPath As String = sURL
            If sPath.StartsWith("file:", StringComparison.OrdinalIgnoreCase) Then sPath = New Uri(sPath).LocalPath
            If sPath.Contains("#") Then sPath = sPath.Substring(0, sPath.IndexOf("#"c))
            Dim sExt As String = IO.Path.GetExtension(sPath).ToLowerInvariant()
            Dim oDoc As New mshtml.HTMLDocument(If(sExt.StartsWith(".htm"), "HTML Document", If(sExt = ".xml", "XML Document", "Text Document")))
            Dim sText As String = IO.File.ReadAllText(sPath)
            If sExt.StartsWith(".htm") Then oDoc.body.innerHTML = sText Else oDoc.body.innerText = sText.Replace(vbCr, "")
            Return oDoc
        End Function

        Public Sub ExecWB(ByVal cmdID As OLECMDID, ByVal cmdexecopt As OLECMDEXECOPT, Optional ByRef pvaIn As Object = Nothing, Optional ByRef pvaOut As Object = Nothing)
            If cmdID = OLECMDID.OLECMDID_CLEARSELECTION Then mDocument.ClearSelection()
        End Sub

        Private Sub mDocument_Changed(ByVal sender As Object, ByVal e As EventArgs) Handles mDocument.Changed
            For Each span As Integer() In mDocument.Highlights
                If span(0) + span(1) > mView.TextLength Then Continue For
                mView.Select(span(0), span(1))
                mView.SelectionColor = ColorTranslator.FromOle(span(2))
            Next
            mView.Select(0, 0)
        End Sub
    End Class

    ''' <summary>A browser with no window: it loads a page into its Document.</summary>
    Public Class InternetExplorer
        Implements IWebBrowser2
        Private mDocument As New mshtml.HTMLDocument()

        Public ReadOnly Property Document() As Object Implements IWebBrowser2.Document
            Get
                Return mDocument
            End Get
        End Property

        Public Sub Navigate(ByVal URL As String, Optional ByVal Flags As Object = Nothing, Optional ByVal TargetFrameName As Object = Nothing, Optional ByVal PostData As Object = Nothing, Optional ByVal Headers As Object = Nothing)
            mDocument = WebBrowser.Load(URL)
        End Sub

        ''' <summary>The page loads within Navigate, so the browser is never busy after it.</summary>
        Public ReadOnly Property Busy() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Sub Quit()
        End Sub
    End Class
End Namespace
