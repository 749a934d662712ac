Imports KB_Search

Public Class KBSearchTests
    Public Sub New()
        TestKB.Ready()
    End Sub

    ''' <summary>
    ''' The hits are read late-bound through Object and formatted as "area:link:count". PartialWord
    ''' is set only when a fragment is passed.
    ''' </summary>
    Private Shared Function Search(ByVal sWords As String, ByVal eFlags As KB_SearchManager.enumSearchOptions, Optional ByVal sPartial As String = Nothing) As String()
        Dim manager As New KB_SearchManager With {.SearchString = sWords, .SearchFlag = eFlags}
        If sPartial IsNot Nothing Then manager.PartialWord = sPartial
        manager.ExecuteSearch()
        Return manager.SearchHitsColl.Cast(Of Object)().Select(Function(h) CStr(h.HitArea & ":" & h.KBLink & ":" & h.Hits)).ToArray()
    End Function

    <Theory>
    <InlineData("pump valve", KB_SearchManager.enumSearchOptions.soMWSFindAll, "Alpha Books:SG\checks.htm:3")>
    <InlineData("pump valve", KB_SearchManager.enumSearchOptions.soMWSFindAny, "Alpha Books:SG\install.htm:3|Alpha Books:SG\checks.htm:3|Beta Books:BG\pump.htm:1")>
    <InlineData("Pump", KB_SearchManager.enumSearchOptions.soMWSFindAny Or KB_SearchManager.enumSearchOptions.soMatchCase, "")>
    <InlineData("PUMP", KB_SearchManager.enumSearchOptions.soMWSFindAny, "Alpha Books:SG\install.htm:3|Alpha Books:SG\checks.htm:1|Beta Books:BG\pump.htm:1")>
    <InlineData("""pump valve""", KB_SearchManager.enumSearchOptions.soMWSFindAny, "Alpha Books:SG\checks.htm:1")>
    Public Sub ExecuteSearchFindsTheHitsOfTheWords(ByVal sWords As String, ByVal eFlags As KB_SearchManager.enumSearchOptions, ByVal sExpected As String)
        ' Both sides are sorted because the order of the hits is not part of the contract. An
        ' empty expected string splits into no entries, so the case-sensitive "Pump" expects no
        ' hits.
        Assert.Equal(sExpected.Split({"|"c}, StringSplitOptions.RemoveEmptyEntries).OrderBy(Function(s) s), Search(sWords, eFlags).OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub NoiseWordsAreLeftOutOfTheSearch()
        ' The noise-word list is loaded before the flag is switched on. With "a" dropped, find-all
        ' matches on "valve" alone.
        KB_General.GNGetNoiseWordsArray()
        KB_General.gbRemoveNoiseWord = True
        Try
            Assert.Equal({"Alpha Books:SG\checks.htm:2"}, Search("a valve", KB_SearchManager.enumSearchOptions.soMWSFindAll))
        Finally
            ' The flag is shared state, so it is reset even when the assertion fails.
            KB_General.gbRemoveNoiseWord = False
        End Try
    End Sub

    <Fact>
    Public Sub IndexHandlerKeepsTheLinksOfEachWord()
        Dim handler As New CIndexContentHandler()
        ' FindWords returns the total count of links for all the words: 3 for "pump" plus 1 for
        ' "valve" gives 4.
        Assert.Equal(4, handler.FindWords({"pump", "valve"}, New String() {}))
        Assert.Equal(3, handler("pump").Count)
        Assert.Equal(1, handler("valve").Count)
    End Sub

    <Fact>
    Public Sub PartialSearchFindsTheKeywordsHoldingTheFragment()
        ' A partial search uses the fragment in both SearchString and PartialWord. It matches
        ' keywords containing "ump", such as "pump".
        Dim hits As String() = Search("ump", KB_SearchManager.enumSearchOptions.soMWSPartial, "ump")
        Assert.Equal({"Alpha Books:SG\checks.htm:1", "Alpha Books:SG\install.htm:3", "Beta Books:BG\pump.htm:1"}, hits.OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub KeywordListLoadsTheKeywordsOfEveryBookset()
        Dim view As New CKeywordsView()
        view.LoadKeywords()
        Assert.True(view.SetSearchString("pump", False))
        view.addtoListView()
        Dim list As ListView = view.Controls.OfType(Of ListView)().Single()
        Assert.Equal({"pump", "pumping"}, list.Items.Cast(Of ListViewItem)().Take(2).Select(Function(i) i.Text))
    End Sub

    <Fact>
    Public Sub HitListGroupsHitsByBooksetWithTitles()
        Dim manager As New KB_SearchManager With {.SearchString = "pump", .SearchFlag = KB_SearchManager.enumSearchOptions.soMWSFindAny}
        manager.ExecuteSearch()
        ' The category is set before the view loads, and "All" keeps every bookset.
        KB_General.gsCategoryName = "All"
        Dim view As New CHitListView()
        view.InitialLoad()
        view.SetResultInfo(manager.SearchHitsColl)
        Dim rows = view.Controls.OfType(Of ListView)().Single().Items.Cast(Of ListViewItem)()
        ' Each bookset row counts the pages it has hits on, and each title row under it gives that
        ' page's hit count.
        Assert.Equal({"Alpha Books|2", "Installing|3", "Checks|1", "Beta Books|1", "Pump basics|1"}, rows.Select(Function(r) r.Text & "|" & r.SubItems(1).Text))
    End Sub
End Class
