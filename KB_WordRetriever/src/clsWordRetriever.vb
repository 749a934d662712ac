Imports System.Xml
Imports System.Text.RegularExpressions

''' <summary>Reads the words of a book set's pages into its search index, and tells whether Word can be had.</summary>
Public Class clsWordRetriever
    ''' <summary>True when the Word application object can be made, as the search makes it to count hits in Word pages.</summary>
    Public Function bCheckifwordInstalled() As Boolean
        Try
            Dim objWord As New Interop.Word.Application
            objWord.Quit()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds the words of pages to the book set's search index, the files the search reads under
    ''' sKBFolder\Search_Words: the letter files (X\XY.XML) with each word's pages and hits,
    ''' kb_master.xml with the keywords and kb_titles.xml with each page's title and link.
    ''' The pages are the headings below the node that sXPath selects in each book file listed in
    ''' the book set's table of contents sTOCPath. The dynamic-help import passes 4 and 0 for
    ''' iSourceType and iStartLevel.
    ''' </summary>
    Public Sub mGet_Words(ByVal iSourceType As Integer, ByVal iStartLevel As Integer, ByVal sTOCPath As String, ByVal sKBFolder As String, ByVal sXPath As String)
        Dim sIndex As String = sKBFolder & "Search_Words\"
        Dim objTOC As New XmlDocument
        objTOC.Load(sTOCPath)
        For Each objBook As XmlNode In objTOC.SelectNodes("KB_Master/KB_Books/Book")
            Dim sFolder As String = objBook.SelectSingleNode("Book_Folder").InnerText
            Dim sBookFile As String = sKBFolder & sFolder & "\" & objBook.SelectSingleNode("Book_File").InnerText
            If Not IO.File.Exists(sBookFile) Then Continue For
            Dim objBookDoc As New XmlDocument
            objBookDoc.Load(sBookFile)
            For Each objTop As XmlNode In objBookDoc.SelectNodes(sXPath)
                For Each objPage As XmlNode In objTop.SelectNodes(".//Heading[HFile]")
                    Dim sLink As String = sFolder & "\" & objPage.SelectSingleNode("HFile").InnerText
                    Dim sAcroLink As String = objBook.SelectSingleNode("Book_Acro").InnerText
                    For Each objName As XmlNode In objPage.SelectNodes("ancestor-or-self::Heading/HName")
                        sAcroLink &= "@kb@" & objName.InnerText
                    Next
                    AddPage(sIndex, sKBFolder & sLink, sLink, objPage.SelectSingleNode("HName").InnerText, sAcroLink)
                Next
            Next
        Next
    End Sub

    ''' <summary>Indexes one page: each distinct word with the number of times it stands in the page's text.</summary>
    Private Sub AddPage(ByVal sIndex As String, ByVal sFile As String, ByVal sLink As String, ByVal sTitle As String, ByVal sAcroLink As String)
        If Not IO.File.Exists(sFile) Then Exit Sub
        Dim sText As String = Regex.Replace(IO.File.ReadAllText(sFile), "<(script|style)[\s\S]*?</\1\s*>|<[^>]*>", " ", RegexOptions.IgnoreCase)
        Dim dictHits As New Dictionary(Of String, Integer)
        For Each objMatch As Match In Regex.Matches(Net.WebUtility.HtmlDecode(sText), "[\p{L}\p{N}]+")
            dictHits(objMatch.Value) = If(dictHits.ContainsKey(objMatch.Value), dictHits(objMatch.Value), 0) + 1
        Next
        Dim objMaster As XmlDocument = LoadOrCreate(sIndex & "kb_master.xml", "KeyWords")
        For Each pair As KeyValuePair(Of String, Integer) In dictHits
            Dim sWordFile As String = sIndex & WordFile(pair.Key)
            Dim objWords As XmlDocument = LoadOrCreate(sWordFile, "SearchList")
            Dim objItem As XmlElement = FindByWord(objWords.DocumentElement, pair.Key, StringComparison.Ordinal)
            If objItem Is Nothing Then
                objItem = objWords.CreateElement("SrchItem")
                objItem.SetAttribute("word", pair.Key)
                InsertSorted(objWords.DocumentElement, objItem)
            End If
            If objItem.SelectSingleNode("ItemNode[.='" & sLink.Replace("'", "&apos;") & "']") Is Nothing Then
                Dim objLink As XmlElement = objWords.CreateElement("ItemNode")
                objLink.SetAttribute("t_hits", CStr(pair.Value))
                objLink.InnerText = sLink
                objItem.AppendChild(objLink)
                objItem.SetAttribute("t_hits", CStr(objItem.ChildNodes.Count))
                objWords.Save(sWordFile)
            End If
            If FindByWord(objMaster.DocumentElement, pair.Key, StringComparison.OrdinalIgnoreCase) Is Nothing Then
                Dim objKeyword As XmlElement = objMaster.CreateElement("Keyword")
                objKeyword.SetAttribute("word", pair.Key)
                InsertSorted(objMaster.DocumentElement, objKeyword)
            End If
        Next
        objMaster.DocumentElement.SetAttribute("t_words", CStr(objMaster.DocumentElement.ChildNodes.Count))
        objMaster.Save(sIndex & "kb_master.xml")
        Dim objTitles As XmlDocument = LoadOrCreate(sIndex & "kb_titles.xml", "FileTitlesLink")
        If objTitles.SelectSingleNode("FileTitlesLink/FT[@F='" & sLink.Replace("'", "&apos;") & "']") Is Nothing Then
            Dim objTitle As XmlElement = objTitles.CreateElement("FT")
            objTitle.SetAttribute("F", sLink)
            objTitle.SetAttribute("T", sTitle)
            objTitle.SetAttribute("L", sAcroLink)
            objTitles.DocumentElement.AppendChild(objTitle)
            objTitles.Save(sIndex & "kb_titles.xml")
        End If
    End Sub

    ''' <summary>
    ''' The index file of a word, named by its first two characters as the search looks it up:
    ''' "pump" in P\PU.XML, "p1" in P\P.XML, "7" in _Num\7.XML, "72" in _Num\7(X).XML, "#a" in
    ''' _Spec\#(X).XML.
    ''' </summary>
    Private Function WordFile(ByVal sWord As String) As String
        Dim sFirst As String = sWord.Substring(0, 1).ToUpperInvariant()
        Dim sSecond As String = If(sWord.Length > 1, sWord.Substring(1, 1).ToUpperInvariant(), "")
        If Char.IsDigit(sFirst(0)) Then Return "_Num\" & sFirst & If(sSecond = "", "", "(X)") & ".XML"
        If sFirst >= "A" And sFirst <= "Z" Then Return sFirst & "\" & sFirst & If(sSecond >= "A" And sSecond <= "Z" And sSecond.Length = 1, sSecond, "") & ".XML"
        If AscW(sFirst) > 128 Then Return sFirst & "\" & sFirst & ".XML"
        Return "_Spec\" & sFirst & "(X).XML"
    End Function

    Private Shared Function LoadOrCreate(ByVal sFile As String, ByVal sRoot As String) As XmlDocument
        Dim objDoc As New XmlDocument
        If IO.File.Exists(sFile) Then
            objDoc.Load(sFile)
        Else
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sFile.Replace("\"c, IO.Path.DirectorySeparatorChar)))
            objDoc.AppendChild(objDoc.CreateElement(sRoot))
        End If
        Return objDoc
    End Function

    Private Shared Function FindByWord(ByVal objRoot As XmlElement, ByVal sWord As String, ByVal eCompare As StringComparison) As XmlElement
        For Each objChild As XmlElement In objRoot.ChildNodes.OfType(Of XmlElement)()
            If String.Equals(objChild.GetAttribute("word"), sWord, eCompare) Then Return objChild
        Next
        Return Nothing
    End Function

    ''' <summary>Keeps the entries sorted by their lower-cased word.</summary>
    Private Shared Sub InsertSorted(ByVal objRoot As XmlElement, ByVal objNew As XmlElement)
        Dim sKey As String = objNew.GetAttribute("word").ToLowerInvariant()
        For Each objChild As XmlElement In objRoot.ChildNodes.OfType(Of XmlElement)()
            If String.CompareOrdinal(objChild.GetAttribute("word").ToLowerInvariant(), sKey) > 0 Then
                objRoot.InsertBefore(objNew, objChild)
                Exit Sub
            End If
        Next
        objRoot.AppendChild(objNew)
    End Sub
End Class
