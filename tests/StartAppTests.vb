''' <summary>The main window of StartApp.</summary>
Public Class StartAppTests
    Public Sub New()
        TestKB.Ready()
    End Sub

    <Theory>
    <InlineData("Alpha Books@kb@SG@kb@Install", "Install the pump controller.")>
    <InlineData("AB.SG.Installing", "Install the pump controller.")>
    <InlineData("AB.SG.Wiring [2.1]", "Wire the pump controller.")>
    <InlineData("AB.SG. .Installing", "Install the pump controller.")>
    Public Sub MainWindowShowsThePageOfALink(ByVal sLink As String, ByVal sText As String)
        ' Each theory case reaches the same pages through a different link form: the full "@kb@"
        ' path, the acro path with a page title, a title with a bracketed suffix, and a blank
        ' segment.
        Using frm As New StartApp.frmStartApp()
            Using TestKB.AnsweringDialogs()
                frm.ShowLinkedPage(sLink)
            End Using
            Assert.Empty(TestKB.ClosedDialogs)
            Assert.Equal(sText, frm.Browser.PageText)
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsVersionAndCopyright()
        ' SetResource runs before the form is built. Show plus DoEvents lets the form load and
        ' fill its labels.
        StartApp.StartApp_General.SetResource()
        Using frm As New StartApp.frmVersionInfo()
            frm.Show()
            Application.DoEvents()
            Assert.Equal(GetType(StartApp.frmVersionInfo).Assembly.GetName().Version.ToString(), frm.lblVersion.Text)
            Assert.StartsWith("Copyright", frm.lblCopyright.Text)
        End Using
    End Sub
End Class

''' <summary>The hit list's menu in the main window, on the hit "Installing" of a search for "pump".</summary>
Public Class HitListMenuTests
    Implements IDisposable
    Private ReadOnly mWindow As StartApp.frmStartApp
    Private ReadOnly mHits As KB_Search.CHitListView
    Private ReadOnly mDialogs As IDisposable

    ''' <summary>
    ''' dup and dup2 let the print test point descriptor 1 at a file and then restore it.
    ''' </summary>
    <DllImport("libc")>
    Private Shared Function dup(ByVal fd As Integer) As Integer
    End Function

    <DllImport("libc")>
    Private Shared Function dup2(ByVal fd As Integer, ByVal fd2 As Integer) As Integer
    End Function

    Public Sub New()
        TestKB.Ready()
        ' The favourites folder is cleared so the first add from the menu succeeds and the second
        ' raises exactly one dialog.
        If Directory.Exists(TestKB.MyDocs & "KB_Favorites") Then Directory.Delete(TestKB.MyDocs & "KB_Favorites", True)
        mWindow = New StartApp.frmStartApp()
        ' Single requires exactly one search control and exactly one keyword view anywhere in the
        ' window's control tree.
        Dim search As KB_Search.KB_SearchOCX = Descendants(mWindow).OfType(Of KB_Search.KB_SearchOCX)().Single()
        Dim keywordsView As KB_Search.CKeywordsView = Descendants(search).OfType(Of KB_Search.CKeywordsView)().Single()
        Dim keywords As ListView = keywordsView.Controls.OfType(Of ListView)().Single()
        ' The start takes the test host's command line for a link and answers with messages. The
        ' keyword list, which loads from its timer once shown, is held back until the start and the
        ' window's activation are over, and then loads while the window waits, as on a user's start.
        keywordsView.Visible = False
        Using TestKB.AnsweringDialogs()
            mWindow.Show()
        End Using
        ' This scope stays open for the whole test and is closed in Dispose.
        mDialogs = TestKB.AnsweringDialogs()
        Dim started As Date = Now
        ' Messages are pumped for up to 30 seconds until the keyword list fills. The view is only
        ' made visible after half a second.
        While keywords.Items.Count = 0 AndAlso Now < started.AddSeconds(30)
            Application.DoEvents()
            Threading.Thread.Sleep(50)
            keywordsView.Visible = Now > started.AddSeconds(0.5)
        End While
        search.SearchString("pump")
        mHits = Descendants(search).OfType(Of KB_Search.CHitListView)().Single()
        ' Selecting the "Installing" row gives the menu handlers their target hit.
        mHits.Controls.OfType(Of ListView)().Single().Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = "Installing").Selected = True
    End Sub

    Private Shared Function Descendants(ByVal parent As Control) As IEnumerable(Of Control)
        ' Walks the tree pre-order: each child comes before its own descendants, and the recursion
        ' goes as deep as the nesting.
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    Private Function Row(ByVal sTitle As String) As ListViewItem
        Return mHits.Controls.OfType(Of ListView)().Single().Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = sTitle)
    End Function

    <Fact>
    Public Sub OpeningAHitShowsItOnceWithTheWordsHighlighted()
        Dim iLoads As Integer
        ' Counts document loads, so the assertion can require that the page loads exactly once.
        AddHandler mWindow.Browser.DocumentComplete, Sub() iLoads += 1
        ' The selected row is opened by a click on the list.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(mHits.Controls.OfType(Of ListView)().Single(), {EventArgs.Empty})
        Assert.Empty(TestKB.ClosedDialogs)
        Assert.Equal(1, iLoads)
        Assert.Equal("Install the pump controller.", mWindow.Browser.PageText)
        Dim document As mshtml.HTMLDocument = mWindow.Browser.Document
        ' Highlights are given as start:length. In "Install the pump controller.", "pump" starts
        ' at offset 12 (8 characters for "Install " plus 4 for "the ") and has length 4.
        Assert.Equal({"12:4"}, document.Highlights.Select(Function(s) s(0) & ":" & s(1)))
    End Sub

    <Fact>
    Public Sub TooltipNamesTheBookOfTheHitUnderThePointer()
        Dim list As ListView = mHits.Controls.OfType(Of ListView)().Single()
        Dim bounds As Rectangle = Row("Checks").Bounds
        ' Places the pointer just inside the left edge of the Checks row, halfway down. The loop
        ' then waits up to 5 seconds for its tooltip.
        Cursor.Position = list.PointToScreen(New Point(bounds.Left + 5, bounds.Top + bounds.Height \ 2))
        Dim started As Date = Now
        While Row("Checks").ToolTipText = "" AndAlso Now < started.AddSeconds(5)
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Assert.Empty(TestKB.ClosedDialogs)
        Assert.Equal("Setup Guide", Row("Checks").ToolTipText)
    End Sub

    <Fact>
    Public Sub CopyReferenceLinkCopiesTheHitsLink()
        mHits.mnuCopyReferenceLink_Click(Nothing, EventArgs.Empty)
        Assert.Empty(TestKB.ClosedDialogs)
        ' The copied link uses the bookset acro "AB" in place of the bookset name.
        Assert.Equal("AB@kb@SG@kb@Install", Clipboard.GetText())
    End Sub

    <Fact>
    Public Sub AddToFavoritesAddsTheHitToTheStoreOnce()
        mHits.mnuAddToFavorites_Click(Nothing, EventArgs.Empty)
        Assert.Empty(TestKB.ClosedDialogs)
        ' The hit is stored as a book whose Book_File holds the acro link. Adding it again raises
        ' one dialog.
        Assert.Contains(">AB@kb@SG@kb@Install</Book_File>", File.ReadAllText(TestKB.MyDocs & "KB_Favorites/KB_TOC.xml"))
        mHits.mnuAddToFavorites_Click(Nothing, EventArgs.Empty)
        Assert.Single(TestKB.ClosedDialogs)
    End Sub

    <Fact>
    Public Sub PrintHandsThePageToThePrintProgram()
        Dim sPrinted As String = TestKB.Root & "printed.txt"
        Using printed As New FileStream(sPrinted, FileMode.Create)
            ' Saves descriptor 1 and points it at printed.txt, so output written there during the
            ' click lands in the file. Descriptor 1 is then restored.
            Dim iOut As Integer = dup(1)
            dup2(CInt(printed.SafeFileHandle.DangerousGetHandle()), 1)
            mHits.mnuPrint_Click(Nothing, EventArgs.Empty)
            dup2(iOut, 1)
        End Using
        Dim started As Date = Now
        ' The file is polled for up to 30 seconds because the text may arrive after the click
        ' returns.
        While Not File.ReadAllText(sPrinted).Contains("Install the pump controller.") AndAlso Now < started.AddSeconds(30)
            Threading.Thread.Sleep(200)
        End While
        Assert.Empty(TestKB.ClosedDialogs)
        Assert.Contains("Install the pump controller.", File.ReadAllText(sPrinted))
    End Sub

    <Fact>
    Public Sub HelpShowsTheSearchTabHelpPage()
        mHits.mnuHelp_Click(Nothing, EventArgs.Empty)
        Assert.Empty(TestKB.ClosedDialogs)
        Assert.Equal("Type the words to find.", mWindow.Browser.PageText)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The dialog scope is closed first, then the window.
        mDialogs.Dispose()
        mWindow.Dispose()
    End Sub
End Class
