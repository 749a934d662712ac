' Keeps a keyword index of favourites as XML files in a "Search_Words" folder under the favourites
' location. Each word is cleaned and XML-escaped, then filed by its first character into a folder
' (A to Z, _Num or _Spec) and into a file named from its first one or two letters. In that file, a
' SrchItem per word holds one ItemNode per favourite link, and KB_Master.xml keeps one Keyword per
' word, ignoring case, plus a t_words count. DeleteSearchWords undoes this for one favourite: it
' first runs ParseXmlfiles, which passes every word file through a SAX handler given that
' location, and then reads the "##"-separated words in gSearchwords. A separate KB_titles.xml
' holds file, title and link triples kept by AddTitle and UpdateTitles, and every path is built
' from the folder path set in New.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Interop
Public Class cFavSearchWords
    ''' <summary>
    ''' Name of the titles file inside the search-word folder, shared by AddTitle and UpdateTitles.
    ''' </summary>
    Private Const mstr_FILENAME As String = "KB_titles.xml"
    ''' <summary>
    ''' Set once by Class_Initialize and always ending in "\", so callers append file or folder
    ''' names directly and ParseXmlfiles cuts that last character off.
    ''' </summary>
    Private mstrSrchWrdFolderpath As String

    ''' <summary>
    ''' The array is cleaned in place through ByRef, so the caller sees the words in the form they
    ''' were stored; the location is turned into text with CStr before use.
    ''' </summary>
    Public Sub AddFavSearchWords(ByRef rarrswords() As String, ByVal sFavLocation As Object)

        Dim lcount As Integer
        Try
            For lcount = 0 To UBound(rarrswords)
                ' The special-sequence removal must run before the escaping on the next line. In
                ' the other order, the "&amp;"-style entities that the escaping creates would be
                ' cut out again as an "&...;" span.
                rarrswords(lcount) = mstrRemoveSpecialCharecters(rarrswords(lcount))
                rarrswords(lcount) = mstrCheckSpecialCharecters(rarrswords(lcount))
                ' Trimming comes last because the removal steps put a space where a symbol run
                ' stood: "--alarm" becomes " alarm" and then "alarm". A word made only of symbols
                ' ends up empty, and AddWordsToXmlFiles skips it.
                rarrswords(lcount) = Trim(rarrswords(lcount))
            Next
            ' All file writes happen in here, with both files saved once per word.
            AddWordsToXmlFiles(rarrswords, CStr(sFavLocation))
        Catch ex As Exception
            MsgBox("Error(" & Err.Number & "): " & Err.Description & Chr(13) & "cFavSearchWords::AddFavSearchWords", MsgBoxStyle.Critical)
        End Try

    End Sub
    ''' <summary>
    ''' Builds the word file name from the folder path plus the first character and the word's
    ''' second letter. The caller passes the first character already upper-cased. For example,
    ''' "alarm" in folder A gives "AL.xml" and "a1" gives "A.xml".
    ''' </summary>
    Private Function mstrGenerateFileName(ByRef rarrswords() As String, ByVal vstrFirstLetter As String, _
                        ByVal vstrFolderPath As String, ByVal vlCount As Integer) As String
        Try
            Dim uIndex, lIndex As Short
            Dim stemp As String
            uIndex = Asc(vstrFirstLetter)
            ' These are the characters Windows does not allow in file names, with 124 being "|",
            ' so such words all share Misc.xml.
            If vstrFirstLetter = "\" Or vstrFirstLetter = "/" Or vstrFirstLetter = ":" _
                                    Or vstrFirstLetter = "*" Or vstrFirstLetter = "?" _
                                    Or vstrFirstLetter = """" Or vstrFirstLetter = "<" _
                                    Or vstrFirstLetter = ">" Or uIndex = 124 Then
                mstrGenerateFileName = vstrFolderPath & "Misc.xml"
            ElseIf Len(Trim(rarrswords(vlCount))) = 1 Then
                mstrGenerateFileName = vstrFolderPath & vstrFirstLetter & ".xml"
            ElseIf (uIndex >= 65 And uIndex <= 90) Or (uIndex >= 97 And uIndex <= 122) Then
                ' The second character is upper-cased, so "al" and "aL" map to the same "AL.xml".
                lIndex = Asc(UCase(Mid(rarrswords(vlCount), 2, 1)))
                If (lIndex >= 65 And lIndex <= 90) Or (lIndex >= 97 And lIndex <= 122) Then
                    stemp = UCase(Mid(rarrswords(vlCount), 2, 1))
                    mstrGenerateFileName = vstrFolderPath & vstrFirstLetter & stemp & ".xml"
                Else
                    mstrGenerateFileName = vstrFolderPath & vstrFirstLetter & ".xml"
                End If
            Else
                ' A longer word whose first character is not a letter gets a marked name, e.g.
                ' "7up" gives "7(X).xml" in _Num and "#tag" gives "#(X).xml" in _Spec.
                mstrGenerateFileName = vstrFolderPath & vstrFirstLetter & "(X)" & ".xml"
            End If
        Catch ex As Exception
            MsgBox("Error(" & Err.Number & "): " & Err.Description & Chr(13) & "CFavSearchWords::mstrGenerateFileName", MsgBoxStyle.Critical)
        End Try
    End Function

    ''' <summary>
    ''' Creates each missing folder along a path. For example, "C:\Fav\Search_Words\A\AL.xml" splits
    ''' into five parts, and the loop creates "C:\Fav", then "C:\Fav\Search_Words", then
    ''' "C:\Fav\Search_Words\A".
    ''' </summary>
    Private Function mbCreateFilePath(ByVal vstrFilePath As String) As Boolean
        Dim bOK As Boolean
        Try
            Dim objfso As New Scripting.FileSystemObject
            Dim lcount, lBound As Integer
            Dim objWebCheck As New cWebInfo
            Dim arrFoldername() As String
            Dim ldriveindex As Short

            vstrFilePath = Trim(vstrFilePath)
            arrFoldername = Split(vstrFilePath, "\")
            lBound = UBound(arrFoldername)

            ' A path with a drive letter, or one rooted at "/" as on this machine, starts from its
            ' first part. Otherwise it is treated as UNC: "\\server\share\..." splits into "", "",
            ' server, share, so the checks start at the share.
            If InStr(vstrFilePath, ":") <> 0 Or Left(vstrFilePath, 1) = "/" Then
                vstrFilePath = arrFoldername(0)
                ldriveindex = 1
            Else
                vstrFilePath = "\\" & arrFoldername(2)
                ldriveindex = 3
            End If


            ' The loop stops one part short, so the last part is never made a folder: that part is
            ' either a file name or the empty text after a trailing "\".
            For lcount = ldriveindex To lBound - 1
                vstrFilePath = vstrFilePath & "\" & arrFoldername(lcount)
                If Not objWebCheck.CheckFolderExists(vstrFilePath) Then
                    objfso.CreateFolder(vstrFilePath)
                End If
            Next
            ' Returns True even when every folder already existed.
            bOK = True
        Catch ex As Exception
            MsgBox("Error(" & Err.Number & "): " & Err.Description & Chr(13) & "CFavSearchWords::mbCreateFilePath", MsgBoxStyle.Critical)
            bOK = False
        End Try
        Return bOK
    End Function

    ''' <summary>
    ''' Removes "?" and replaces the five XML special characters with entities, e.g. "a&lt;b"
    ''' becomes "a&amp;lt;b". Apostrophes become "&amp;apos;", so no raw quote reaches the
    ''' single-quoted XPath literals built from these words later.
    ''' </summary>
    Private Function mstrCheckSpecialCharecters(ByVal vstrCurWord As String) As String
        Try

            'Check if Word has a question mark
            If InStr(vstrCurWord, "?") <> 0 Then
                vstrCurWord = Replace(vstrCurWord, "?", "")
            End If

            ' "&" is replaced first; otherwise the "&" in the entities written by the steps below
            ' would be escaped a second time.
            If InStr(vstrCurWord, "&") <> 0 Then
                vstrCurWord = Replace(vstrCurWord, "&", "&amp;")
            End If

            If InStr(vstrCurWord, "<") <> 0 Then
                vstrCurWord = Replace(vstrCurWord, "<", "&lt;")
            End If

            If InStr(vstrCurWord, ">") <> 0 Then
                vstrCurWord = Replace(vstrCurWord, ">", "&gt;")
            End If


            If InStr(vstrCurWord, Chr(34)) <> 0 Then
                vstrCurWord = Replace(vstrCurWord, Chr(34), "&quot;")
            End If

            If InStr(vstrCurWord, Chr(39)) <> 0 Then
                vstrCurWord = Replace(vstrCurWord, Chr(39), "&apos;")
            End If


            mstrCheckSpecialCharecters = vstrCurWord


        Catch ex As Exception
            MsgBox("Error No" & Err.Number & Chr(13) & "CFavsearchwords:mstrCheckSpecialCharecters", MsgBoxStyle.Critical)
        End Try

    End Function

    ''' <summary>
    ''' Builds the search-word folder path from the favourites location; if this fails, the field
    ''' stays Nothing and later paths are just the bare file names.
    ''' </summary>
    Private Sub Class_Initialize()

        Try
            Dim objfav As New CFavorites
            Dim strFavPath As String

            strFavPath = objfav.Location
            mstrSrchWrdFolderpath = strFavPath & "Search_Words" & "\"

        Catch ex As Exception
            MsgBox("Error No" & Err.Number & Chr(13) & "CFavSearchWords:Class_Initialize", MsgBoxStyle.Critical)
        End Try

    End Sub

    Public Sub New()

        ' Runs before any other member, so every path built later has the folder set.
        Class_Initialize()

    End Sub

    ''' <summary>
    ''' Creates or overwrites KB_titles.xml with header comments and an empty FileTitlesLink root,
    ''' ready for AddTitle to append to.
    ''' </summary>
    Private Sub CreateTitlesXml(ByVal sPath As String)
        Try
            Dim objMXWriter As New MSXML2.MXXMLWriter
            Dim objAttributes As New MSXML2.SAXAttributes
            Dim objTextstream As Scripting.TextStream
            Dim objSAXContentHandler As MSXML2.IVBSAXContentHandler
            Dim objFso As New Scripting.FileSystemObject

            objTextstream = objFso.CreateTextFile(sPath, True, False)
            ' WRITE HEADER TO XML TEMPLATE FILE
            objTextstream.WriteLine("<?xml version=""1.0""?>")
            objTextstream.WriteLine("<!-- Honeywell International, ACS, Industry Solutions-->")
            objTextstream.WriteLine("<!-- Experion PKS - Knowledge Builder Tools-->")
            objTextstream.WriteLine("<!-- PST Knowledge Builder Search Data File -->")
            objTextstream.WriteLine(" <!--" & Today & "-->")
            objTextstream.WriteLine("<!-- Version 0.1-->")
            objTextstream.WriteLine(" <!-- Information 'kb.support@mail.example' -->")
            ' The declaration was already written through the text stream, so the writer leaves it
            ' out and its output follows the header lines.
            objMXWriter.indent = True
            objMXWriter.omitXMLDeclaration = True

            objSAXContentHandler = objMXWriter
            objSAXContentHandler.startDocument()
            objSAXContentHandler.startElement("", "", "FileTitlesLink", objAttributes)
            objSAXContentHandler.endElement("", "", "FileTitlesLink")
            objTextstream.Write(objMXWriter.output)
            objTextstream.Close()

        Catch ex As Exception
            ' Raises the error again to the caller, with this method named as the source, instead
            ' of showing a message.
            Err.Raise(Err.Number, "KB_Utilities - CFavSearchWords::CreateTitlesXml()")
        End Try

    End Sub

    ''' <summary>
    ''' Appends one FT entry (F file path, T title, L link) to KB_titles.xml and creates the file
    ''' and its folders first if needed. Returns True once saved. If an error occurs it shows a
    ''' message and keeps the default False.
    ''' </summary>
    Public Function AddTitle(ByVal sfilepath As String, ByVal sTitle As String, ByRef sFullLink As String) As Boolean
        Try
            Dim sXMLPath As String
            Dim objWebCheck As New cWebInfo
            Dim objDoc As System.Xml.XmlDocument
            Dim objRoot, objFT As System.Xml.XmlElement
            sXMLPath = mstrSrchWrdFolderpath & mstr_FILENAME

            ' When the folders cannot be created, no file is made and the Load below fails into
            ' the error message.
            If Not (objWebCheck.CheckFileExists(sXMLPath)) Then
                If mbCreateFilePath(sXMLPath) Then
                    CreateTitlesXml(sXMLPath)
                End If
            End If

            objDoc = New System.Xml.XmlDocument

            objDoc.Load(sXMLPath)
            If Not objDoc Is Nothing Then
                objRoot = objDoc.DocumentElement
                objFT = objDoc.CreateElement("FT")
                objFT.SetAttribute("F", sfilepath)
                objFT.SetAttribute("T", sTitle)
                objFT.SetAttribute("L", sFullLink)
                ' New entries go at the end; no check is made for an existing entry with the same
                ' link.
                objRoot.AppendChild(objFT)
                objDoc.Save(sXMLPath)
            End If

            AddTitle = True

        Catch ex As Exception
            MsgBox("Error No" & Err.Number & Chr(13) & "CFavSearchWords::AddTitle", MsgBoxStyle.Critical)
        End Try


    End Function

    ''' <summary>
    ''' Removes one favourite location from the word files and, where a word is left with no
    ''' entries, also from KB_Master.xml. Without KB_Master.xml it exits at once and leaves
    ''' gSearchwords as it was.
    ''' </summary>
    Public Sub DeleteSearchWords(ByVal sFavLocation As String)

        Try
            Dim arrswords() As String
            Dim lcount As Integer
            Dim sword, sFilePath, sElementFirstLetter, sfolderpath, xpath As String
            Dim objWord, objElement, objParent As MSXML2.IXMLDOMElement
            Dim objxmlSWdoc, objknXmlDoc As MSXML2.DOMDocument40
            Dim nUnReferredWords As Integer
            Dim lfolder_icount As Short
            Dim sKnsWordsFilePath As String
            Dim objAttr As MSXML2.IXMLDOMAttribute
            Dim objwebchk As New cWebInfo

            objknXmlDoc = New MSXML2.DOMDocument40

            sKnsWordsFilePath = mstrSrchWrdFolderpath & "KB_Master.xml"

            If (objwebchk.CheckFileExists(sKnsWordsFilePath)) Then
                objknXmlDoc.load(sKnsWordsFilePath)
            Else
                Exit Sub
            End If

            ' The handler is run over every word file before gSearchwords is read below.
            ParseXmlfiles(mstrSrchWrdFolderpath, sFavLocation)


            arrswords = Split(gSearchwords, "##")

            For lcount = 0 To UBound(arrswords)
                sword = arrswords(lcount)
                ' Blank entries, such as the empty text Split gives around adjacent "##"
                ' separators, are skipped.
                If Len(Trim(sword)) >= 1 Then
                    sElementFirstLetter = UCase(Mid(sword, 1, 1))

                    lfolder_icount = CShort(Asc(sElementFirstLetter))

                    If (lfolder_icount >= 65 And lfolder_icount <= 90) Or (lfolder_icount >= 97 And lfolder_icount <= 122) Then
                        sfolderpath = mstrSrchWrdFolderpath & sElementFirstLetter & "\"
                    ElseIf (lfolder_icount >= 48 And lfolder_icount <= 57) Then
                        sfolderpath = mstrSrchWrdFolderpath & "_Num\"
                    Else
                        sfolderpath = mstrSrchWrdFolderpath & "_Spec\"
                    End If

                    ' The folder and file are chosen exactly as AddWordsToXmlFiles does, so each
                    ' word finds the file it was added to.
                    sFilePath = mstrGenerateFileName(arrswords, sElementFirstLetter, sfolderpath, lcount)
                    sFilePath = Replace(sFilePath, ".txt", ".xml")

                    If objwebchk.CheckFileExists(sFilePath) Then

                        objxmlSWdoc = New MSXML2.DOMDocument40

                        objxmlSWdoc.load(sFilePath)

                        If Not objxmlSWdoc Is Nothing Then
                            ' Counts the SrchItems holding this word in any letter case; the
                            ' Keyword in the master file is shared by all of them.
                            nUnReferredWords = 0
                            For Each objElement In objxmlSWdoc.documentElement.childNodes
                                If UCase(objElement.getAttributeNode("word").text) = UCase(arrswords(lcount)) Then
                                    nUnReferredWords = nUnReferredWords + 1
                                End If
                            Next

                            xpath = "/SearchList/SrchItem[@word='" & arrswords(lcount) & "']"
                            objParent = objxmlSWdoc.selectSingleNode(xpath)
                            ' When the item holds a single link, the whole item is removed.
                            If objParent.childNodes.length = 1 Then

                                objxmlSWdoc.documentElement.removeChild(objParent)

                                ' The master Keyword and the t_words count go only when no other
                                ' case variant of the word remains in the file.
                                If nUnReferredWords <= 1 Then
                                    ' The Keyword may carry another letter case of the word, as the
                                    ' count above allows.
                                    xpath = "/KeyWords/Keyword[translate(@word, 'ABCDEFGHIJKLMNOPQRSTUVWXYZ', 'abcdefghijklmnopqrstuvwxyz')='" & LCase(arrswords(lcount)) & "']"
                                    objElement = objknXmlDoc.selectSingleNode(xpath)
                                    objknXmlDoc.documentElement.removeChild(objElement)
                                    objAttr = objknXmlDoc.documentElement.getAttributeNode("t_words")
                                    objAttr.text = CStr(CDbl(objAttr.text) - 1)
                                End If
                            Else
                                ' From the last link back, so a removal doesn't skip the next one.
                                For lIdx As Integer = objParent.childNodes.length - 1 To 0 Step -1
                                    objWord = objParent.childNodes.item(lIdx)
                                    ' Every link equal to the location is removed, and t_hits
                                    ' drops by one for each.
                                    If objWord.text = sFavLocation Then
                                        objAttr = objParent.getAttributeNode("t_hits")
                                        objAttr.text = CStr(CDbl(objAttr.text) - 1)

                                        objParent.removeChild(objWord)
                                    End If
                                Next
                            End If


                            ' Both documents are saved after each word, so words already handled
                            ' stay updated if a later one fails.
                            objxmlSWdoc.save(sFilePath)

                            objknXmlDoc.save(sKnsWordsFilePath)

                        End If

                    End If
                End If
            Next


            ' Cleared both here and in the error path, so the list is not used again on the next
            ' call.
            gSearchwords = Nothing

        Catch ex As Exception
            MsgBox("Error No" & Err.Number & Chr(13) & "CFavSearchWords::DeleteSearchWords", MsgBoxStyle.Critical)
            gSearchwords = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Runs the SAX handler over every XML file in the _Spec, _Num and A to Z subfolders of the
    ''' given path, after giving the handler the favourite's location.
    ''' </summary>
    Private Sub ParseXmlfiles(ByVal vstrpath As String, ByVal sFavLocation As String)
        Try
            Dim objCon As New CFavSrchWrdHandler
            Dim objFile As Scripting.File
            Dim objFolder As Scripting.Folder
            Dim objReader As New MSXML2.SAXXMLReader40
            Dim objFso As New Scripting.FileSystemObject
            Dim arrfname(28) As String
            Dim lcount As Integer

            objReader.contentHandler = objCon
            objCon.FavPath = sFavLocation
            ' Drops the trailing "\" so that Chr(92), which is "\", can be added between the path
            ' and each folder name.
            vstrpath = Mid(vstrpath, 1, Len(vstrpath) - 1)
            ' Entry 0 is _Spec, entry 1 is _Num, and entries 2 to 27 are A to Z (65 minus 63 is
            ' 2); the loop below reads entries 0 to 27.
            arrfname(0) = "_Spec"
            arrfname(1) = "_Num"
            For lcount = 65 To 90
                arrfname(lcount - 63) = Chr(lcount)
            Next

            For lcount = 1 To 28
                Try
                    ' A missing folder throws here and is caught by the inner Try, so the
                    ' remaining folders are still scanned.
                    objFolder = objFso.GetFolder(vstrpath & Chr(92) & arrfname(lcount - 1))
                    If Err.Number = 0 Then
                        For Each objFile In objFolder.Files
                            ' Keeps the window responsive during long scans.
                            System.Windows.Forms.Application.DoEvents()
                            ' Filters on the file type description that Scripting gives, not on
                            ' the extension text.
                            If InStr(UCase(objFile.Type), "XML") <> 0 Then
                                objReader.parseURL(objFile.Path)
                            End If
                        Next
                    End If
                Catch ex As Exception

                End Try
            Next

        Catch ex As Exception
            MsgBox("Error No" & Err.Number & Chr(13) & "CFavSearchWords::ParseXmlFiles", MsgBoxStyle.Critical)
        End Try
    End Sub
    'Returns String With out any special charecters in the string
    'Removes special characters and braces, but does not remove numbers, as that would make searching difficult
    Private Function mstrRemoveSpecialCharecters(ByVal vstrCurWord As String) As String
        Dim lfirstInstance, lSecondInstance, lLen As Integer
        Dim sChar As String

        Try
            'Find & and ; in the string, for special charecters to remove
            lfirstInstance = InStr(vstrCurWord, "&")
            lSecondInstance = InStr(vstrCurWord, ";")
            ' Only the first "&" and the first ";" are examined, and only when the ";" comes after
            ' the "&". That span is then removed wherever the same text occurs, e.g. "a&amp;b"
            ' gives "ab". A later span with different text is left to the steps below.
            If lfirstInstance <> 0 And lSecondInstance <> 0 And lSecondInstance > lfirstInstance Then
                ' Span length includes both ends: for "&quot;x" the "&" is at 1 and the ";" at 6,
                ' so the six characters "&quot;" are removed.
                lLen = CShort(lSecondInstance - lfirstInstance + 1)
                sChar = Mid(vstrCurWord, lfirstInstance, lLen)
                vstrCurWord = Replace(vstrCurWord, sChar, "")
            End If
            ' The remaining steps work on the word's ends. For example, "&quot;Alarm;" loses
            ' "&quot;" above, and the trailing ";" is then cut off here, giving "Alarm".
            vstrCurWord = mstrRemoveInvalidCharecters(vstrCurWord)

            vstrCurWord = mstrRemoveInvalidBraces(vstrCurWord)

            ' Any ";" still left inside the word is dropped last.
            vstrCurWord = Replace(vstrCurWord, ";", "")

            mstrRemoveSpecialCharecters = vstrCurWord


        Catch ex As Exception
            MsgBox("Error No" & Err.Number & Chr(13) & "CFavSearchWords::mstrRemoveSpecialCharecters", MsgBoxStyle.Critical)
            mstrRemoveSpecialCharecters = vstrCurWord
        End Try

    End Function

    ''' <summary>
    ''' Replaces a leading run of symbols with one space and cuts a trailing run of symbols. A lead
    ''' of "$", "&amp;", a digit or a letter is kept, and so is an end of "]", a digit or a letter.
    ''' Words of one character are returned unchanged.
    ''' </summary>
    Private Function mstrRemoveInvalidCharecters(ByVal vstrCurWord As String) As String
        Try
            '*********Start Left Side
            Dim sword, sTmp, sFirstChar As String
            Dim lIndex As Short
            Dim lcount, lLength As Integer

            If Len(vstrCurWord) > 1 Then
                sTmp = UCase(Mid(vstrCurWord, 1, 1))
                lIndex = CShort(Asc(sTmp))
                sword = sTmp

                'Check for the Ascii 
                If Not (lIndex = 36 Or lIndex = 38 Or (lIndex >= 48 And lIndex <= 57) Or (lIndex >= 65 And lIndex <= 90) Or (lIndex >= 97 And lIndex <= 122)) Then
                    ' The word's length before the cut ends the loop, so the check below tells
                    ' a word of symbols only from one that was shortened.
                    lLength = Len(vstrCurWord)
                    ' Collects the leading symbol run in sword until the first digit or letter.
                    For lcount = 2 To lLength
                        sFirstChar = UCase(Mid(vstrCurWord, lcount, 1))
                        lIndex = CShort(Asc(sFirstChar))
                        If (lIndex >= 48 And lIndex <= 57) Or (lIndex >= 65 And lIndex <= 90) Or (lIndex >= 97 And lIndex <= 122) Then
                            ' Only the first occurrence of the run is replaced, e.g. "--a--b"
                            ' becomes " a--b".
                            vstrCurWord = Replace(vstrCurWord, sword, " ", , 1)
                            Exit For
                        Else
                            sword = sword & Chr(lIndex)
                            sTmp = sFirstChar
                            lIndex = CShort(Asc(sTmp))
                        End If
                    Next
                    If lcount > lLength Then
                        vstrCurWord = " "
                    End If
                End If
                ' For a word reduced to " ", the last character is a space, the loop below has
                ' nothing to scan, and " " is returned.
                sTmp = UCase(Mid(vstrCurWord, Len(vstrCurWord), 1))
                lIndex = CShort(Asc(sTmp))
                sword = sTmp
                ' Walks back from the second-to-last character to the last kept character, e.g.
                ' "alarm!?" ends at "m" and becomes "alarm".
                If Not (lIndex = 93 Or (lIndex >= 48 And lIndex <= 57) Or (lIndex >= 65 And lIndex <= 90) Or (lIndex >= 97 And lIndex <= 122)) Then
                    For lcount = Len(vstrCurWord) - 1 To 1 Step -1
                        sFirstChar = UCase(Mid(vstrCurWord, lcount, 1))
                        lIndex = CShort(Asc(sFirstChar))
                        If lIndex = 93 Or (lIndex >= 48 And lIndex <= 57) Or (lIndex >= 65 And lIndex <= 90) Or (lIndex >= 97 And lIndex <= 122) Then
                            vstrCurWord = Mid(vstrCurWord, 1, lcount)
                            Exit For
                        Else
                            sword = Chr(lIndex) & sword
                            sTmp = sFirstChar
                            lIndex = CShort(Asc(sTmp))
                        End If
                    Next
                End If
            End If
            mstrRemoveInvalidCharecters = vstrCurWord
        Catch ex As Exception
            MsgBox("Error No" & Err.Number & Chr(13) & "CFavSearchWords::mstrRemoveInvalidCharacters", MsgBoxStyle.Critical)
            mstrRemoveInvalidCharecters = vstrCurWord
        End Try

    End Function
    ''' <summary>
    ''' Replaces a "]" that has no "[" anywhere, or a "[" that has no "]", together with its
    ''' adjacent run of symbols, with spaces. For example, "[abc]" reaches here as " abc]" because
    ''' the leading "[" was already cut, and it leaves as " abc ".
    ''' </summary>
    Private Function mstrRemoveInvalidBraces(ByVal vstrCurWord As String) As String
        Dim sword, sFirstChar, sTmp As String
        Dim lIndex As Short
        Dim lcount, lPos As Integer
        Try
            ' For an unmatched ']', replaces it and the symbols following it with a space
            lPos = InStr(vstrCurWord, "]")
            ' The second block can only find a "[" here if this block was skipped, because this
            ' one runs only when no "[" is present.
            If InStr(vstrCurWord, "[") = 0 And lPos <> 0 Then
                sTmp = UCase(Mid(vstrCurWord, lPos, 1))
                sword = sTmp
                For lcount = lPos + 1 To Len(vstrCurWord)
                    sFirstChar = UCase(Mid(vstrCurWord, lcount, 1))
                    lIndex = CShort(Asc(sFirstChar))
                    If (lIndex >= 48 And lIndex <= 57) Or (lIndex >= 65 And lIndex <= 90) Or (lIndex >= 97 And lIndex <= 122) Then
                        ' The run starts at the "]" itself, e.g. "abc]]x" gives the run "]]" and
                        ' becomes "abc x".
                        vstrCurWord = Replace(vstrCurWord, sword, " ", , 1)
                        Exit For
                    Else
                        sword = sword & Chr(lIndex)
                    End If
                Next
                ' Any "]" still present, including a run that reached the end of the word, becomes
                ' a space.
                vstrCurWord = Replace(vstrCurWord, "]", " ")
            End If
            '********Right Side
            'For an unmatched '[', replaces it and the symbols before it with a space

            lPos = InStr(vstrCurWord, "[")
            If InStr(vstrCurWord, "]") = 0 And lPos <> 0 Then
                sTmp = UCase(Mid(vstrCurWord, lPos, 1))
                sword = sTmp
                For lcount = lPos - 1 To 1 Step -1
                    sFirstChar = UCase(Mid(vstrCurWord, lcount, 1))
                    lIndex = CShort(Asc(sFirstChar))
                    If lIndex = 93 Or (lIndex >= 48 And lIndex <= 57) Or (lIndex >= 65 And lIndex <= 90) Or (lIndex >= 97 And lIndex <= 122) Then
                        ' Unlike the "]" case, every occurrence of this run is replaced, not only
                        ' the first.
                        vstrCurWord = Replace(vstrCurWord, sword, " ")
                        Exit For
                    Else
                        sword = Chr(lIndex) & sword
                    End If
                Next
                vstrCurWord = Replace(vstrCurWord, "[", " ")
            End If

            mstrRemoveInvalidBraces = vstrCurWord
        Catch ex As Exception
            MsgBox("Error No" & Err.Number & Chr(13) & "CFavSearchWords::mstrRemoveInvalidBraces", MsgBoxStyle.Critical)
            mstrRemoveInvalidBraces = vstrCurWord
        End Try
    End Function


    ''' <summary>
    ''' Creates or overwrites KB_Master.xml with an empty KeyWords root whose t_words starts at "0".
    ''' AddWordsToXmlFiles and DeleteSearchWords later change that count as Keywords come and go.
    ''' </summary>
    Private Sub CreateMasterSWXmlfile(ByVal sPath As String)
        Try
            Dim objMxXmlWriter As New MSXML2.MXXMLWriter40
            Dim objAttr As New MSXML2.SAXAttributes
            Dim objstream As Scripting.TextStream
            Dim objsax As MSXML2.IVBSAXContentHandler
            Dim objFso As New Scripting.FileSystemObject

            ' CREATES AN XML FILE

            objstream = objFso.CreateTextFile(sPath, True, False)
            ' WRITE HEADER TO XML TEMPLATE FILE
            objstream.WriteLine("<?xml version=""1.0""?>")
            objstream.WriteLine("<!-- Honeywell International, ACS, Industry Solutions-->")
            objstream.WriteLine("<!-- Experion PKS - Knowledge Builder Tools-->")
            objstream.WriteLine("<!-- PST Knowledge Builder Search Data File -->")
            objstream.WriteLine(" <!--" & Today & "-->")
            objstream.WriteLine("<!-- Version 0.1-->")
            objstream.WriteLine(" <!-- Information 'kb.support@mail.example' -->")
            objMxXmlWriter.indent = True
            objMxXmlWriter.omitXMLDeclaration = True

            objsax = objMxXmlWriter
            objsax.startDocument()
            objAttr.addAttribute("", "", "t_words", "", "0")
            'ADD 'KEYWORDS' ELEMENTS WITH ONE ATTRIBUTE 'T_WORDS'
            objsax.startElement("", "", "KeyWords", objAttr)

            objsax.endElement("", "", "KeyWords")
            objstream.Write(objMxXmlWriter.output)

            objsax.endDocument()
            objstream.Close()

        Catch ex As Exception
            Err.Raise(Err.Number, "KB_Utilities - CFavSearchWords::CreateMasterSWXmlfile()", Err.Description)
        End Try
    End Sub
    ''' <summary>
    ''' Creates or overwrites a word file with an empty SearchList root, which is the root that the
    ''' XPath queries in this class expect.
    ''' </summary>
    Private Sub CreateSWXmlfile(ByVal sPath As String)
        Try
            Dim objMxXmlWriter As New MSXML2.MXXMLWriter
            Dim objAttr As New MSXML2.SAXAttributes
            Dim objstream As Scripting.TextStream
            Dim objsax As MSXML2.IVBSAXContentHandler
            Dim objFso As New Scripting.FileSystemObject

            ' CREATES AN XML FILE

            objstream = objFso.CreateTextFile(sPath, True, False)
            ' WRITE HEADER TO XML TEMPLATE FILE
            objstream.WriteLine("<?xml version=""1.0""?>")
            objstream.WriteLine("<!-- Honeywell International, ACS, Industry Solutions-->")
            objstream.WriteLine("<!-- Experion PKS - Knowledge Builder Tools-->")
            objstream.WriteLine("<!-- PST Knowledge Builder Search Data File -->")
            objstream.WriteLine(" <!--" & Today & "-->")
            objstream.WriteLine("<!-- Version 0.1-->")
            objstream.WriteLine(" <!-- Information 'kb.support@mail.example' -->")
            objMxXmlWriter.indent = True
            objMxXmlWriter.omitXMLDeclaration = True

            objsax = objMxXmlWriter
            objsax.startDocument()

            'ADD 'SearchList' ROOT ELEMENT
            objsax.startElement("", "", "SearchList", objAttr)

            objsax.endElement("", "", "SearchList")
            objstream.Write(objMxXmlWriter.output)

            objstream.Close()

        Catch ex As Exception
            Err.Raise(Err.Number, "KB_Utilities - CFavSearchWords::CreateSWXmlfile()", Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' For each non-blank word, adds a link to the location in the word's file and, if no case
    ''' variant of the word was present, a Keyword in KB_Master.xml. The master document is loaded
    ''' once and saved after every word.
    ''' </summary>
    Private Sub AddWordsToXmlFiles(ByRef arrAddSrchwords() As String, ByVal sFavLocation As String)
        Try

            '* Variables Declaration
            '------------------------
            Dim sFilePath As String
            Dim objxmlSWdoc As System.Xml.XmlDocument
            Dim sword As String
            Dim lcount, lFolder_iIndex, lWordCount, lpos As Integer
            Dim objElement As System.Xml.XmlElement
            Dim objknXmlWrd As System.Xml.XmlElement
            Dim objNewAttr As System.Xml.XmlAttribute
            Dim sFirstChar, sXpath, sfolderpath As String
            Dim objFullLink As System.Xml.XmlElement
            Dim sFileExt As String
            Dim objKnMasterDoc As System.Xml.XmlDocument
            Dim sKnsWordsFilePath As String
            Dim objwebchk As New cWebInfo
            Dim objparent As System.Xml.XmlElement

            objKnMasterDoc = New System.Xml.XmlDocument
            objxmlSWdoc = New System.Xml.XmlDocument

            sKnsWordsFilePath = mstrSrchWrdFolderpath & "KB_Master.xml"

            ' A missing folder is taken to mean a missing master file too; otherwise only the file
            ' is created.
            If Not (objwebchk.CheckFolderExists(mstrSrchWrdFolderpath)) Then
                mbCreateFilePath(mstrSrchWrdFolderpath)
                CreateMasterSWXmlfile(sKnsWordsFilePath)
            ElseIf Not (objwebchk.CheckFileExists(sKnsWordsFilePath)) Then
                CreateMasterSWXmlfile(sKnsWordsFilePath)
            End If
            objKnMasterDoc.Load(sKnsWordsFilePath)

            For lcount = 0 To UBound(arrAddSrchwords)

                sword = arrAddSrchwords(lcount)

                'Iterate for each word
                If Len(Trim(sword)) >= 1 Then
                    'get the first letter of the word
                    sFirstChar = UCase(Mid(sword, 1, 1))

                    lFolder_iIndex = CShort(Asc(sFirstChar))

                    ' Letters get their own folder, digits go to _Num and everything else goes to
                    ' _Spec; the same split appears in DeleteSearchWords.
                    If (lFolder_iIndex >= 65 And lFolder_iIndex <= 90) Or (lFolder_iIndex >= 97 And lFolder_iIndex <= 122) Then
                        sfolderpath = mstrSrchWrdFolderpath & sFirstChar & "\"
                    ElseIf (lFolder_iIndex >= 48 And lFolder_iIndex <= 57) Then
                        sfolderpath = mstrSrchWrdFolderpath & "_Num\"
                    Else
                        sfolderpath = mstrSrchWrdFolderpath & "_Spec\"
                    End If

                    'Append the Fov Location nodes to the corresponding xml file for respective
                    'words ex: alarminput.xml
                    sFilePath = mstrGenerateFileName(arrAddSrchwords, sFirstChar, sfolderpath, lcount)
                    ' The folders are created first. The file is created only when it is still
                    ' absent after that, so an existing file is never overwritten.
                    If Not objwebchk.CheckFileExists(sFilePath) Then
                        If mbCreateFilePath(sFilePath) Then
                            If Not objwebchk.CheckFileExists(sFilePath) Then
                                CreateSWXmlfile(sFilePath)
                            End If
                        End If

                    End If


                    ' The same document object is reloaded for each word, replacing the previous
                    ' word's contents.
                    objxmlSWdoc.Load(sFilePath)

                    If Not objxmlSWdoc Is Nothing Then
                        ' Counted before any change, so a 0 means this word is new to the file in
                        ' every letter case.
                        lWordCount = 0
                        For Each objElement In objxmlSWdoc.DocumentElement.ChildNodes
                            If UCase(objElement.GetAttributeNode("word").InnerText) = UCase(arrAddSrchwords(lcount)) Then
                                lWordCount = lWordCount + 1
                            End If
                        Next

                        sXpath = "/SearchList/SrchItem[@word='" & arrAddSrchwords(lcount) & "']"
                        objparent = objxmlSWdoc.SelectSingleNode(sXpath)
                        ' The SrchItem is matched by exact case. "Alarm" and "alarm" therefore get
                        ' separate items that share one Keyword in the master.
                        If objparent Is Nothing Then
                            objparent = objxmlSWdoc.CreateElement("SrchItem")
                            objparent.SetAttribute("word", sword)
                            objparent.SetAttribute("t_hits", CStr(1))
                            AppendNodeToXMLfile(objxmlSWdoc, objparent)
                        Else
                            objNewAttr = objparent.GetAttributeNode("t_hits")
                            objNewAttr.InnerText = CStr(CDbl(objNewAttr.InnerText) + 1)
                        End If

                        ' The type is the text after the last ".", e.g. "htm" for "x\page.htm".
                        ' With no "." the position is 0, so the whole location is used.
                        lpos = InStrRev(sFavLocation, ".")
                        sFileExt = Mid(sFavLocation, lpos + 1, Len(sFavLocation) - lpos)
                        objFullLink = objxmlSWdoc.CreateElement("ItemNode")
                        objFullLink.SetAttribute("type", sFileExt)
                        objFullLink.SetAttribute("t_hits", CStr(1))
                        objFullLink.InnerText = sFavLocation
                        ' A new ItemNode is appended on each call, without checking for an earlier
                        ' link to the same location.
                        objparent.AppendChild(objFullLink)

                        ' Adding the Keyword and increasing t_words happen together, which keeps
                        ' the count equal to the number of Keywords.
                        If lWordCount <= 0 Then
                            objknXmlWrd = objKnMasterDoc.CreateElement("Keyword")
                            objknXmlWrd.SetAttribute("word", sword)
                            AppendNodetoMasterXMLFile(objKnMasterDoc, objknXmlWrd)
                            objNewAttr = objKnMasterDoc.DocumentElement.GetAttributeNode("t_words")
                            objNewAttr.InnerText = CStr(CDbl(objNewAttr.InnerText) + 1)
                        End If

                        objxmlSWdoc.Save(sFilePath)
                        objKnMasterDoc.Save(sKnsWordsFilePath)
                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "KB_Utilities::CFavSearchWords::AddWordsToXmlFiles")
        End Try
    End Sub
    ''' <summary>
    ''' Inserts the SrchItem before the first sibling whose word sorts after it, or appends it at
    ''' the end. This keeps the list in order as long as it was already in order.
    ''' </summary>
    Private Sub AppendNodeToXMLfile(ByRef robjDocument As System.Xml.XmlDocument, ByRef robjSrchItem As System.Xml.XmlElement)
        Try
            Dim sword As String
            Dim bAdded As Boolean
            Dim objcurelem As System.Xml.XmlElement
            Dim objnextelem As System.Xml.XmlNode
            Dim objnextword As System.Xml.XmlNode
            sword = robjSrchItem.Attributes.GetNamedItem("word").InnerText
            objcurelem = robjDocument.DocumentElement
            bAdded = False
            If (Not objcurelem Is Nothing) Then
                For Each objnextelem In objcurelem.ChildNodes
                    objnextword = objnextelem.Attributes.GetNamedItem("word")
                    ' A binary comparison, so case matters: "alarm" sorts after "Pump" because "a"
                    ' has a higher code than "P". Existing "Alarm" and "Valve" take a new "Pump"
                    ' between them.
                    If StrComp(objnextword.InnerText, sword) = 1 Then
                        objcurelem.InsertBefore(robjSrchItem, objnextelem)
                        bAdded = True
                        Exit For
                    End If
                Next
            End If
            If Not bAdded Then
                objcurelem.AppendChild(robjSrchItem)
            End If
        Catch ex As Exception
            MsgBox("Error No" & Err.Number & Chr(13) & "CFavSearchWords::AppendNodetoXMLFile", MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub AppendNodetoMasterXMLFile(ByRef robjMasterDoc As System.Xml.XmlDocument, ByRef robjkeyword As System.Xml.XmlElement)
        Try
            Dim bAdded As Boolean
            Dim objcurElem As System.Xml.XmlElement
            Dim objnextElem As System.Xml.XmlNode
            Dim objNextWord As System.Xml.XmlNode
            Dim sword As String
            bAdded = False
            objcurElem = robjMasterDoc.DocumentElement
            sword = robjkeyword.Attributes.GetNamedItem("word").InnerText
            If (Not objcurElem Is Nothing) Then
                For Each objnextElem In objcurElem.ChildNodes
                    objNextWord = objnextElem.Attributes.GetNamedItem("word")
                    ' A text comparison ignores case here, unlike the word files, so "alarm" sorts
                    ' before "Pump".
                    If StrComp(objNextWord.InnerText, sword, CompareMethod.Text) = 1 Then
                        objcurElem.InsertBefore(robjkeyword, objnextElem)
                        bAdded = True
                        Exit For
                    End If
                Next
            End If
            If Not bAdded Then
                objcurElem.AppendChild(robjkeyword)
            End If
        Catch ex As Exception
            MsgBox("Error No" & Err.Number & Chr(13) & "CFavSearchWords::AppendNodetoMasterXMLFile", MsgBoxStyle.Critical)
        End Try
    End Sub

    ' to update the search level XML files for Titles(path and Title)
    ' if an exist file/url is renamed then the corresponding link under KB_titles.xml also needs to be modified 
    Public Sub UpdateTitles(ByVal sOldFullLink As String, ByVal sNewFullLink As String, Optional ByVal sPath As String = Nothing, Optional ByVal sTitle As String = Nothing)
        ' Works in one of two modes. If the old link is non-blank, it rewrites links containing
        ' that text. Otherwise, if the path is non-blank, it removes entries whose F equals the
        ' path, ignoring case. Nothing, or text that is blank after Trim, counts as no value.
        Try
            Dim objXdoc As System.Xml.XmlDocument
            Dim objobject, objelement As System.Xml.XmlElement
            Dim objAttrib As Object
            Dim sLink, sTempLink, sXmlfpath As String
            Dim objWebChk As New cWebInfo

            sXmlfpath = mstrSrchWrdFolderpath & mstr_FILENAME
            objXdoc = New System.Xml.XmlDocument

            If (objWebChk.CheckFileExists(sXmlfpath)) Then
                objXdoc.Load(sXmlfpath)
                objobject = objXdoc.DocumentElement
            Else
                Exit Sub
            End If

            If Not objobject Is Nothing Then
                ' The children are copied to a list first, so removing an element does not disturb
                ' the loop.
                For Each objelement In objobject.ChildNodes.Cast(Of System.Xml.XmlElement)().ToList()
                    If Trim(sOldFullLink) <> Nothing Then
                        sLink = objelement.Attributes.GetNamedItem("L").InnerText
                        ' A substring match, case-sensitive. With old "old\docs" and new
                        ' "new\docs", an L of "old\docs\a.htm" becomes "new\docs\a.htm".
                        If InStr(1, sLink, sOldFullLink) <> 0 Then
                            sTempLink = Replace(sLink, sOldFullLink, sNewFullLink)
                            objelement.Attributes.GetNamedItem("L").InnerText = sTempLink
                            ' sLink holds the value before the replacement, so the title is
                            ' changed only on the entry whose link was exactly the old link.
                            If StrComp(sLink, sOldFullLink) = 0 Then
                                If Trim(sTitle) <> Nothing Then
                                    objelement.Attributes.GetNamedItem("T").InnerText = sTitle
                                End If
                            End If
                        End If
                    ElseIf Trim(sPath) <> Nothing Then
                        objAttrib = objelement.Attributes.GetNamedItem("F").InnerText
                        If (StrComp(objAttrib, sPath, CompareMethod.Text) = 0) Then
                            objobject.RemoveChild(objelement)
                        End If
                    End If
                Next
            End If

            ' The file is saved whenever it was loaded, even if no entry changed.
            objXdoc.Save(sXmlfpath)

        Catch ex As Exception
            MsgBox("Error No" & Err.Number & Chr(13) & "CFavSearchWords::UpdateTitles", MsgBoxStyle.Critical)
        End Try

    End Sub
End Class
