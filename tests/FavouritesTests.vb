Imports System.Xml
Imports KB_Utilities

''' <summary>The favourites store (KB_Favorites under My Documents), its reshaping and its search words.</summary>
Public Class FavouritesTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own repository, created
    ''' only after the favourites folder has been wiped.
    ''' </summary>
    Private ReadOnly mStore As CFavOCXRepository
    Private ReadOnly mFolder As String = TestKB.MyDocs & "KB_Favorites/"

    Public Sub New()
        TestKB.Ready()
        ' The folder is deleted before the repository is created so no favourites from an earlier
        ' test survive. AddNewUser then lays out an empty store whose KB_TOC.xml Contents can
        ' load.
        If Directory.Exists(mFolder) Then Directory.Delete(mFolder, True)
        mStore = New CFavOCXRepository()
        mStore.AddNewUser()
    End Sub

    ''' <summary>The store as "acro name" lines for books and indented "name" lines for their headings.</summary>
    Private Function Contents() As String()
        ' Each book gives one "acro name" line, followed by one "level name" line per heading in
        ' its book file. For example, AddLinkAndFiles leaves "Fav1 Setup Guide", "H1 Notes", "H1
        ' Checks".
        Dim lines As New List(Of String)
        Dim toc As New XmlDocument()
        toc.Load(mFolder & "KB_TOC.xml")
        For Each book As XmlNode In toc.SelectNodes("KB_Master/KB_Books/Book")
            lines.Add(book("Book_Acro").InnerText & " " & book("Book_Name").InnerText)
            ' A book whose file is absent still contributes its own line but no heading lines.
            If File.Exists(mFolder & book("Book_File").InnerText) Then
                Dim bookFile As New XmlDocument()
                bookFile.Load(mFolder & book("Book_File").InnerText)
                ' //Heading also selects nested headings, in document order, so a sub-heading's
                ' line comes right after its parent's. The demote and promote tests read the tree
                ' shape from this order.
                For Each heading As XmlElement In bookFile.SelectNodes("//Heading")
                    lines.Add(heading.GetAttribute("level") & " " & heading("HName").InnerText)
                Next
            End If
        Next
        Return lines.ToArray()
    End Function

    ''' <summary>Fav1 holds the KB link to the Setup Guide and two files as H1 headings, Notes and Checks.</summary>
    Private Sub AddLinkAndFiles()
        ' The book made from a KB link takes its name from the table of contents, so Fav1 is
        ' called "Setup Guide".
        Assert.True(mStore.AddNodeToFav("Alpha Books@kb@SG"))
        ' The last argument is the heading level: 1 files the page as an H1 heading under Fav1.
        Assert.True(mStore.AddBookFileToFav("Fav1", Server & "Docs/Alpha Books/SG/install.htm", "Notes", 1))
        Assert.True(mStore.AddBookFileToFav("Fav1", Server & "Docs/Alpha Books/SG/install.htm", "Checks", 1))
    End Sub

    <Fact>
    Public Sub StoreTakesAKBLinkAndFilesThatAreRenamedAndDeleted()
        AddLinkAndFiles()
        ' With no parent, the page becomes a new book, Fav2, and the level argument plays no part
        ' in the result.
        Assert.True(mStore.AddBookFileToFav("", Server & "Docs/Alpha Books/SG/install.htm", "Loose page", 3))
        Assert.Equal({"Fav1 Setup Guide", "H1 Notes", "H1 Checks", "Fav2 Loose page"}, Contents())
        Assert.True(mStore.DeleteNode("Fav2"))
        ' A heading is addressed as its book acro, "@kb@", then its name. A book is addressed by
        ' its acro alone.
        Assert.True(mStore.RenameNode("Fav1@kb@Checks", "Daily checks"))
        Assert.True(mStore.RenameNode("Fav1", "My guide"))
        Assert.True(mStore.DeleteNode("Fav1@kb@Notes"))
        Assert.Equal({"Fav1 My guide", "H1 Daily checks"}, Contents())
        Assert.True(mStore.DeleteNode("Fav1"))
        ' Deleting the last book still leaves a KB_TOC.xml that loads, just with no books in it.
        Assert.Empty(Contents())
    End Sub

    <Fact>
    Public Sub NamesInTheStoreStayUnique()
        Using TestKB.AnsweringDialogs()
            Assert.True(mStore.AddNodeToFav("Alpha Books@kb@SG"))
            ' A second add of the same link is refused, and so is adding the bookset on its own.
            Assert.False(mStore.AddNodeToFav("Alpha Books@kb@SG"))
            Assert.False(mStore.AddNodeToFav("Alpha Books"))
            Assert.True(mStore.AddBookFileToFav("Fav1", Server & "Docs/Alpha Books/SG/install.htm", "Notes", 1))
            Assert.True(mStore.AddBookFileToFav("Fav1", Server & "Docs/Alpha Books/SG/install.htm", "Checks", 1))
            ' A heading cannot take its sibling's name, and a book cannot take another book's
            ' name.
            Assert.False(mStore.RenameNode("Fav1@kb@Checks", "Notes"))
            Assert.True(mStore.AddBookFileToFav("", Server & "Docs/Alpha Books/SG/install.htm", "Loose page", 3))
            Assert.False(mStore.RenameNode("Fav1", "Loose page"))
        End Using
        ' The refused calls leave the store exactly as the successful ones built it.
        Assert.Equal({"Fav1 Setup Guide", "H1 Notes", "H1 Checks", "Fav2 Loose page"}, Contents())
        Assert.Contains("<Book_Name>Setup Guide</Book_Name>", File.ReadAllText(mFolder & "Book_Fav1.xml"))
    End Sub

    <Fact>
    Public Sub HeadingsAreDemotedAndPromoted()
        AddLinkAndFiles()
        ' Demoting Checks makes it an H2 under the preceding H1, Notes, so the following promote
        ' addresses it as Fav1@kb@Notes@kb@Checks.
        Assert.True(New CFavOCXDemoteNode().DemoteKBNode("Fav1@kb@Checks"))
        Assert.Equal({"Fav1 Setup Guide", "H1 Notes", "H2 Checks"}, Contents())
        Assert.True(New CFavOCXPromoteNode().PromoteKBNode("Fav1@kb@Notes@kb@Checks"))
        Assert.Equal({"Fav1 Setup Guide", "H1 Notes", "H1 Checks"}, Contents())
        ' Promoting an H1 turns the heading into a new book, Fav2. Promoting a book is refused.
        Assert.True(New CFavOCXPromoteNode().PromoteKBNode("Fav1@kb@Checks"))
        Assert.Equal({"Fav1 Setup Guide", "H1 Notes", "Fav2 Checks"}, Contents())
        Using TestKB.AnsweringDialogs()
            Assert.False(New CFavOCXPromoteNode().PromoteKBNode("Fav2"))
        End Using
    End Sub

    ''' <summary>
    ''' Nests sChildren inside the heading element, so calls can be composed into a tree. The file
    ''' name and type are the same for every heading.
    ''' </summary>
    Private Shared Function Heading(ByVal sLevel As String, ByVal sName As String, ByVal sChildren As String) As String
        Return "<Heading level=""" & sLevel & """ type=""htm""><HName>" & sName & "</HName><HFile>x.htm</HFile>" & sChildren & "</Heading>"
    End Function

    <Fact>
    Public Sub DemotedHeadingsKeepTheirSubHeadingsWithinThreeLevels()
        AddLinkAndFiles()
        Dim book As New XmlDocument()
        book.Load(mFolder & "Book_Fav1.xml")
        ' Replaces the headings with the tree Notes > First and Checks > Daily > Pump, Valve.
        book.SelectSingleNode("//Book_Headings").InnerXml = Heading("H1", "Notes", Heading("H2", "First", "")) &
            Heading("H1", "Checks", Heading("H2", "Daily", Heading("H3", "Pump", "") & Heading("H3", "Valve", "")))
        book.Save(mFolder & "Book_Fav1.xml")
        Using TestKB.AnsweringDialogs()
            ' The demoted heading carries its subtree down one level, but levels stop at H3. Daily
            ' goes from H2 to H3, while Pump and Valve stay at H3.
            Assert.True(New CFavOCXDemoteNode().DemoteKBNode("Fav1@kb@Checks"))
            Assert.Equal({"Fav1 Setup Guide", "H1 Notes", "H2 First", "H2 Checks", "H3 Daily", "H3 Pump", "H3 Valve"}, Contents())
            ' A second demote puts Checks at H3, and Daily stays at H3 rather than going deeper.
            Assert.True(New CFavOCXDemoteNode().DemoteKBNode("Fav1@kb@Notes@kb@Checks"))
            Assert.Equal({"Fav1 Setup Guide", "H1 Notes", "H2 First", "H3 Checks", "H3 Daily", "H3 Pump", "H3 Valve"}, Contents())
        End Using
        Assert.Empty(TestKB.ClosedDialogs)
    End Sub

    <Fact>
    Public Sub HeadingWithAnApostropheIsEditedAndPromoted()
        AddLinkAndFiles()
        Dim book As New XmlDocument()
        book.Load(mFolder & "Book_Fav1.xml")
        ' The apostrophe in the name has to survive being used in a node path for both the delete
        ' and the promote.
        book.SelectSingleNode("//Book_Headings").InnerXml = Heading("H1", "Notes", "") & Heading("H1", "Operator's checks", Heading("H2", "Daily", "") & Heading("H2", "Weekly", ""))
        book.Save(mFolder & "Book_Fav1.xml")
        Using TestKB.AnsweringDialogs()
            Assert.True(mStore.DeleteNode("Fav1@kb@Operator's checks@kb@Weekly"))
            ' Once Weekly is deleted, promoting "Operator's checks" makes it book Fav2, and its
            ' remaining child, Daily, rises from H2 to H1.
            Assert.True(New CFavOCXPromoteNode().PromoteKBNode("Fav1@kb@Operator's checks"))
        End Using
        Assert.Empty(TestKB.ClosedDialogs)
        Assert.Equal({"Fav1 Setup Guide", "H1 Notes", "Fav2 Operator's checks", "H1 Daily"}, Contents())
    End Sub

    <Fact>
    Public Sub BookFileThatDoesNotLoadIsKeptWhenAnEntryIsDeleted()
        AddLinkAndFiles()
        ' Writes truncated XML, so the book file no longer parses. The delete then fails and the
        ' file is left in place.
        File.WriteAllText(mFolder & "Book_Fav1.xml", "<Book_Master><Book_Headings>")
        Using TestKB.AnsweringDialogs()
            Assert.False(mStore.DeleteNode("Fav1@kb@Notes"))
        End Using
        Assert.True(File.Exists(mFolder & "Book_Fav1.xml"))
    End Sub

    <Fact>
    Public Sub NodesMoveUpAndDown()
        AddLinkAndFiles()
        Dim nodes As New CFavOCXNodes()
        ' Moving up swaps Checks with its previous sibling. Once it is first, another move up
        ' returns False.
        Assert.True(nodes.moveUPKBNode("Fav1@kb@Checks"))
        Assert.Equal({"Fav1 Setup Guide", "H1 Checks", "H1 Notes"}, Contents())
        Assert.False(nodes.moveUPKBNode("Fav1@kb@Checks"))
        Assert.True(nodes.moveDownKBNode("Fav1@kb@Checks"))
        Assert.Equal({"Fav1 Setup Guide", "H1 Notes", "H1 Checks"}, Contents())
    End Sub

    <Fact>
    Public Sub SearchWordsAndTitlesFollowTheStoredFiles()
        ' The words are indexed by their first letters: "pump" is filed in P/PU.xml. Each word
        ' holds one ItemNode per file, in the order the files were added.
        Dim words As New cFavSearchWords()
        words.AddFavSearchWords({"pump", "Valve"}, "{A1}\notes.htm")
        words.AddFavSearchWords({"pump"}, "{A2}\checks.htm")
        Assert.True(words.AddTitle("{A1}\notes.htm", "Notes", "Fav1@kb@Notes"))
        Assert.True(words.AddTitle("{A1}\notes.htm", "Notes again", "Fav1@kb@Notes again"))
        Dim index As New XmlDocument()
        index.Load(mFolder & "Search_Words/P/PU.xml")
        Assert.Equal({"{A1}\notes.htm", "{A2}\checks.htm"}, index.SelectNodes("//SrchItem[@word='pump']/ItemNode").Cast(Of XmlNode)().Select(Function(n) n.InnerText))
        ' Renaming a title updates both its text (T) and its link (L) in KB_titles.xml.
        words.UpdateTitles("Fav1@kb@Notes", "Fav1@kb@My notes", Nothing, "My notes")
        Assert.Contains("T=""My notes"" L=""Fav1@kb@My notes""", File.ReadAllText(mFolder & "Search_Words/KB_titles.xml"))

        ' Once notes.htm is dropped, "pump" keeps only checks.htm, and "Valve", which no other
        ' file had, leaves KB_Master.xml. The title call given only the file path removes its FT
        ' entries.
        words.DeleteSearchWords("{A1}\notes.htm")
        words.UpdateTitles(Nothing, Nothing, "{A1}\notes.htm")
        index.Load(mFolder & "Search_Words/P/PU.xml")
        Assert.Equal({"{A2}\checks.htm"}, index.SelectNodes("//SrchItem[@word='pump']/ItemNode").Cast(Of XmlNode)().Select(Function(n) n.InnerText))
        Dim master As New XmlDocument()
        master.Load(mFolder & "Search_Words/KB_Master.xml")
        Assert.Equal({"pump"}, master.SelectNodes("KeyWords/Keyword/@word").Cast(Of XmlNode)().Select(Function(n) n.Value))
        Assert.DoesNotContain("<FT ", File.ReadAllText(mFolder & "Search_Words/KB_titles.xml"))
    End Sub

    <Fact>
    Public Sub SearchWordKeepsItsLettersAndLeavesInAnyCase()
        Dim words As New cFavSearchWords()
        Dim master As New XmlDocument()
        Using TestKB.AnsweringDialogs()
            ' Leading non-letters are stripped, so "---ab" is stored as "ab". "valve" joins the
            ' existing "Valve" entry, keeping the first spelling. Deleting both files removes
            ' every keyword whatever its case.
            words.AddFavSearchWords({"---ab"}, "{A1}\notes.htm")
            words.AddFavSearchWords({"Valve"}, "{A1}\notes.htm")
            words.AddFavSearchWords({"valve"}, "{A2}\checks.htm")
            master.Load(mFolder & "Search_Words/KB_Master.xml")
            ' The words are trimmed before comparing, so spacing around the stored attribute does
            ' not matter.
            Assert.Equal({"ab", "Valve"}, master.SelectNodes("KeyWords/Keyword/@word").Cast(Of XmlNode)().Select(Function(n) n.Value.Trim()))
            words.DeleteSearchWords("{A1}\notes.htm")
            words.DeleteSearchWords("{A2}\checks.htm")
        End Using
        Assert.Empty(TestKB.ClosedDialogs)
        master.Load(mFolder & "Search_Words/KB_Master.xml")
        Assert.Empty(master.SelectNodes("KeyWords/Keyword"))
    End Sub
End Class
