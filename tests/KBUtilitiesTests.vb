Imports KB_Utilities

Public Class KBUtilitiesTests
    Public Sub New()
        TestKB.Ready()
    End Sub

    <Fact>
    Public Sub BooksetsAreListedByRank()
        ' The booksets come back ordered by rank, not alphabetically.
        Dim products As Collection = New CKBContentRepositories().GetAvailableProducts()
        Assert.Equal(New String() {"Knowledge Builder Tools", "Alpha Books", "Beta Books", "Dynamic Help"}, products.Cast(Of String)().ToArray())
    End Sub

    <Fact>
    Public Sub KBLinkResolvesToItsPageFile()
        Dim sFile As String = New CFavOCXRepository().GetCompleteFilePath("Alpha Books@kb@SG@kb@Install")
        ' Both paths are normalised to forward slashes and full form, so the separator style does
        ' not affect the comparison.
        Assert.Equal(Path.GetFullPath(Server & "Docs\Alpha Books\SG\install.htm".Replace("\", "/")), Path.GetFullPath(sFile.Replace("\", "/")))
        ' A link whose page does not exist resolves to Nothing.
        Assert.Null(New CFavOCXRepository().GetCompleteFilePath("Alpha Books@kb@SG@kb@Missing"))
    End Sub

    <Fact>
    Public Sub BookDataIsReadFromTheTableOfContents()
        ' The lookup takes an XPath into the book file, the bookset, and the book acro.
        Dim sName As String = New CRepositoryStructure().GetBookData("Book_Master/Book/Book_Name", "Alpha Books", "SG")
        Assert.Equal("Setup Guide", sName)
    End Sub

    <Fact>
    Public Sub SearchSettingIsWrittenAndReadBack()
        Dim search As New CSearch()
        ' The value is persisted, so a fresh instance reads it back.
        search.SearchResultLength = 250
        Assert.Equal(250, New CSearch().SearchResultLength)
    End Sub

    <Fact>
    Public Sub BooksetSelectionIsEditedAndRanked()
        Dim repositories As New CKBContentRepositories()
        ' Finally removes the added bookset so other tests see the original list, as the last
        ' assertion confirms.
        repositories.AddKBSelectionData("Gamma Books", "Docs\Gamma")
        Try
            repositories.UpdateKBSelectionData("KB_Selection_List/KBs/KB/KB_Location", "Docs\Gamma Books", "Gamma Books")
            Assert.EndsWith("Docs/Gamma Books/", repositories.GetKBLocationPath("Gamma Books").Replace("\", "/"))
            ' A bookset that has not been ranked yet reads as "500". Once given rank "7", it sorts
            ' ahead of all four others.
            Assert.Equal("500", repositories.GetProjectRank("Gamma Books"))
            repositories.UpdateProjectRank("Gamma Books", "7")
            Assert.Equal("7", repositories.GetProjectRank("Gamma Books"))
            Assert.Equal({"Gamma Books", "Knowledge Builder Tools", "Alpha Books", "Beta Books", "Dynamic Help"}, repositories.GetRankSortedProducts().Cast(Of String)())
        Finally
            repositories.RemoveKBData("Gamma Books")
        End Try
        Assert.Equal({"Knowledge Builder Tools", "Alpha Books", "Beta Books", "Dynamic Help"}, repositories.GetAvailableProducts().Cast(Of String)())
    End Sub

    <Fact>
    Public Sub BooksetNamesAndAcronymsAreExchanged()
        Dim repositories As New CKBContentRepositories()
        ' This list of acros is not in rank order.
        Assert.Equal({"BB", "AB", "DH", "KBT"}, repositories.GetAllKBAcros().Cast(Of String)())
        Assert.Equal("AB", repositories.GetAcroNameForBookSet("Alpha Books"))
        Assert.Equal("Beta Books", repositories.GetBookSetNameForAcro("BB"))
        Assert.Equal("AB@kb@SG@kb@Install", repositories.replaceWithAcro("Alpha Books@kb@SG@kb@Install"))
    End Sub

    <Fact>
    Public Sub DeletedLinkIDLeavesEveryBookset()
        ' L1 appears as an IBD LinkID and as " l1 " in IBS. The lower-case, spaced form is removed
        ' too, so matching trims and ignores case.
        TestKB.Write("Docs/Alpha Books/KB_LinkID.xml", "<LINKS><IBD><ID><LinkID>L1</LinkID></ID><ID><LinkID>L2</LinkID></ID></IBD>" &
                     "<IBS><USER><ID> l1 </ID></USER><USER><ID>L2</ID></USER></IBS></LINKS>")
        TestKB.Write("Docs/Beta Books/KB_LinkID.xml", "<LINKS><IBD><ID><LinkID>L1</LinkID></ID></IBD><IBS/></LINKS>")
        Call New CKBContentRepositories().DeleteLinkID("L1")
        Assert.Equal("<LINKS><IBD><ID><LinkID>L2</LinkID></ID></IBD><IBS><USER><ID>L2</ID></USER></IBS></LINKS>", TestKB.XmlText("Docs/Alpha Books/KB_LinkID.xml"))
        ' A bookset whose only ID is deleted keeps an empty IBD element.
        Assert.Equal("<LINKS><IBD></IBD><IBS /></LINKS>", TestKB.XmlText("Docs/Beta Books/KB_LinkID.xml"))
    End Sub

    <Fact>
    Public Sub TableOfContentsIsReadAndEdited()
        Dim toc As New CRepositoryStructure()
        Assert.Equal({"Setup Guide"}, toc.GetAllBookNames("Alpha Books").Cast(Of String)())
        Assert.Equal({"SG"}, toc.GetAllBookAcros("Alpha Books"))
        Assert.Equal("1", toc.GetBookRank("Alpha Books", "Setup Guide"))
        Assert.Equal(Path.Combine("SG", "SG.xml"), toc.GetAbsFilepath("Alpha Books", "SG.xml"))
        toc.AddBookUnderCategory("SG", "Wiring", "Alpha Books")
        Assert.Equal({"Guides", "Wiring"}, toc.GetBookCategories("SG", "Alpha Books").Cast(Of String)())
        ' KB_Categories reads as the concatenated text of its categories, so after adding Wiring
        ' it is "Guides" plus "Wiring".
        Assert.Equal("GuidesWiring", toc.GetKBTOCData("KB_Master/KB/KB_Categories", "Alpha Books", Nothing))
        toc.DeleteBookFromCategory("SG", "Wiring", "Alpha Books")
        Assert.Equal({"Guides"}, toc.GetBookCategories("SG", "Alpha Books").Cast(Of String)())
        Assert.Equal("Guides", toc.GetKBTOCData("KB_Master/KB/KB_Categories", "Alpha Books", Nothing))
        Assert.True(toc.UpdateKBTOCData("KB_Master/KB_Books/Book/Book_Name", "Alpha Books", "SG", Nothing, "Install Guide"))
        Assert.Equal("Install Guide", toc.GetKBTOCData("KB_Master/KB_Books/Book/Book_Name", "Alpha Books", "SG"))
        ' The name is put back so later tests still find "Setup Guide". An unknown book acro makes
        ' the update return False.
        Assert.True(toc.UpdateKBTOCData("KB_Master/KB_Books/Book/Book_Name", "Alpha Books", "SG", Nothing, "Setup Guide"))
        Assert.False(toc.UpdateKBTOCData("KB_Master/KB_Books/Book/Book_Name", "Alpha Books", "XX", Nothing, "Other"))
    End Sub

    <Fact>
    Public Sub LinkIDFilesAreMerged()
        TestKB.Write("Merge/Main.xml", "<LINKS><IBD><ID>L1</ID></IBD></LINKS>")
        TestKB.Write("Merge/Sub.xml", "<LINKS><IBD><ID>L2</ID></IBD><IBS><USER>U2</USER></IBS></LINKS>")
        ' Sub's IBD IDs are appended after Main's, and its IBS section is added to Main.
        Call New CRepositoryStructure().MergeLinkIDFiles(Server & "Merge/Main.xml", Server & "Merge/Sub.xml")
        Assert.Equal("<LINKS><IBD><ID>L1</ID><ID>L2</ID></IBD><IBS><USER>U2</USER></IBS></LINKS>", TestKB.XmlText("Merge/Main.xml"))
    End Sub
End Class
