' Builds a favourites store through KB_Utilities and prints its table of contents after each step.
Imports System.Xml
Imports KB_Utilities

Module Program
    ''' <summary>
    ''' args(0) is the file added under Fav1; with no argument, reading it throws before any file is
    ''' added.
    ''' </summary>
    Sub Main(ByVal args As String())
        Dim store As New CFavOCXRepository()
        store.AddNewUser()
        Show("a new store")
        store.AddNodeToFav("Control Guides@kb@CG")
        Show("the KB link Control Guides@kb@CG added as Fav1")
        store.AddBookFileToFav("Fav1", args(0), "Notes", 1)
        store.AddBookFileToFav("Fav1", args(0), "Checklist", 1)
        Show("the file " & args(0) & " added twice, as Notes and Checklist")
        ' After this step Checklist is addressed under Notes, as the path in the next call shows.
        Call New CFavOCXDemoteNode().DemoteKBNode("Fav1@kb@Checklist")
        Show("Checklist demoted")
        Call New CFavOCXPromoteNode().PromoteKBNode("Fav1@kb@Notes@kb@Checklist")
        Show("Checklist promoted")
        Call New CFavOCXNodes().moveUPKBNode("Fav1@kb@Checklist")
        Show("Checklist moved up")
        store.RenameNode("Fav1@kb@Checklist", "Daily checks")
        Show("Checklist renamed")
        store.DeleteNode("Fav1@kb@Notes")
        Show("Notes deleted")
    End Sub

    Sub Show(ByVal sStep As String)
        ' Location is joined to file names with no separator, so it must already end in one.
        Dim sFolder As String = New CFavorites().Location
        Dim toc As New XmlDocument()
        toc.Load(sFolder & "KB_TOC.xml")
        Console.WriteLine("-- after " & sStep & ":")
        For Each book As XmlNode In toc.SelectNodes("KB_Master/KB_Books/Book")
            Console.WriteLine(book("Book_Acro").InnerText & " " & book("Book_Name").InnerText & " -> " & book("Book_File").InnerText)
            ' A book whose file is absent still prints its table-of-contents line, just without
            ' headings.
            If IO.File.Exists(sFolder & book("Book_File").InnerText) Then
                Dim bookFile As New XmlDocument()
                bookFile.Load(sFolder & book("Book_File").InnerText)
                For Each heading As XmlElement In bookFile.SelectNodes("//Heading")
                    ' The indent is two spaces per level: the level attribute loses its first
                    ' character and the rest is parsed, so "L3" gives six spaces.
                    Console.WriteLine(Space(2 * CInt(heading.GetAttribute("level").Substring(1))) & heading("HName").InnerText & " -> " & heading("HFile").InnerText)
                Next
            End If
        Next
    End Sub
End Module
