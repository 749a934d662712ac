Imports KB_Utilities

Public Class KBUtilitiesTests
    Public Sub New()
        TestKB.Ready()
    End Sub

    <Fact>
    Public Sub BooksetsAreListedByRank()
        Dim products As Collection = New CKBContentRepositories().GetAvailableProducts()
        Assert.Equal(New String() {"Alpha Books", "Beta Books", "Dynamic Help"}, products.Cast(Of String)().ToArray())
    End Sub

    <Fact>
    Public Sub KBLinkResolvesToItsPageFile()
        Dim sFile As String = New CFavOCXRepository().GetCompleteFilePath("Alpha Books@kb@SG@kb@Install")
        Assert.Equal(Path.GetFullPath(Server & "Docs\Alpha Books\SG\install.htm".Replace("\", "/")), Path.GetFullPath(sFile.Replace("\", "/")))
    End Sub

    <Fact>
    Public Sub BookDataIsReadFromTheTableOfContents()
        Dim sName As String = New CRepositoryStructure().GetBookData("Book_Master/Book/Book_Name", "Alpha Books", "SG")
        Assert.Equal("Setup Guide", sName)
    End Sub

    <Fact>
    Public Sub SearchSettingIsWrittenAndReadBack()
        Dim search As New CSearch()
        search.SearchResultLength = 250
        Assert.Equal(250, New CSearch().SearchResultLength)
    End Sub

End Class
