''' <summary>
''' Rebuilds a link held in gstrParseText by matching its pieces against the text and first
''' attribute of HName elements that the MSXML SAX parser reports. startDocument splits the link
''' into pieces and copies the first two straight into mstrLinkParsed. Each HName end then matches
''' the following pieces case-insensitively and appends them to mstrLinkParsed. A match sets
''' mbLinkFound, so the next HFile start sets mbHFile, and that element's first non-blank text
''' copies mstrLinkParsed into gstrParseText. endDocument clears gstrParseText unless every piece
''' was consumed, so gstrParseText ends holding either the whole rebuilt link or Nothing.
''' </summary>
Friend Class clsCHandlerBookImpl
	Implements Interop.MSXML2.IVBSAXContentHandler
    ''' <summary>
    ''' Index of the last non-empty piece in marrsArrLink; once mintArrLinkIndex passes it, every
    ''' piece has been matched.
    ''' </summary>
    Private mintLastIndex As Short
    ''' <summary>
    ''' Set in endElement when a piece completes the link or a duplicate pair is emitted, and
    ''' cleared by the next HFile start tag, which turns it into mbHFile.
    ''' </summary>
    Private mbLinkFound As Boolean
    ''' <summary>
    ''' Stays set until the first non-blank text arrives, so whitespace-only text between tags does
    ''' not trigger the copy into gstrParseText.
    ''' </summary>
    Private mbHFile As Boolean
    Private mstrAttValue As String
    ''' <summary>
    ''' Pieces from msplitDBFullLink, with bracketed pieces rejoined and empty ones dropped.
    ''' </summary>
    Private marrsArrLink() As String
    ''' <summary>
    ''' Next piece to match, starting at 2 because startDocument copies pieces 0 and 1 unmatched.
    ''' </summary>
    Private mintArrLinkIndex As Short
    ''' <summary>
    ''' True only from an HName start tag until the next start or end tag of any element.
    ''' </summary>
    Private mbInHName As Boolean
    ''' <summary>
    ''' First attribute of the latest HName, searched for each piece as well as the element's text.
    ''' </summary>
    Private mstrFlinkValue As String
    Private mstrFullName As String
    ''' <summary>
    ''' The rebuilt link, built up across calls and copied out only in characters.
    ''' </summary>
    Private mstrLinkParsed As String
    
    ' Member is fired when the parser encounters the beginning of an element.
    Private Sub ContentHandlerImpl_IVBSAXContentHandler_startElement(ByRef rstrNamespaceURI As String, ByRef rstrLocalName As String, ByRef rstrQName As String, ByVal vobjAttributes As Interop.MSXML2.IVBSAXAttributes) Implements Interop.MSXML2.IVBSAXContentHandler.startElement
        
        Try
            ' Name text is gathered from empty, so only text after the latest start tag counts.
            mstrFullName = Nothing
            
            If rstrQName = "HName" Then
                mbInHName = True
                ' The attribute is taken by position, not by name, so whichever attribute comes
                ' first is used.
                If vobjAttributes.length >= 1 Then
                    mstrFlinkValue = vobjAttributes.getValue(0)
                Else
                    mstrFlinkValue = Nothing
                End If
            Else
                mbInHName = False
            End If
            
            If mbLinkFound = True Then
                If rstrQName = "HFile" Then
                    mbHFile = True
                    If vobjAttributes.length >= 1 Then
                        mstrAttValue = vobjAttributes.getValue(0)
                    Else
                        mstrAttValue = Nothing
                    End If
                    mbLinkFound = False
                End If
            End If
            
        Catch ex As Exception
            ' The error is shown and swallowed, and the parser keeps sending events.
            gstrMsg = Err.Number & ": " & Err.Description
            MsgBox(gstrMsg, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "KB_QuickNav::clsCHandlerBookImpl-" & _
                "IVBSAXContentHandler_startElement")
        End Try
    End Sub
    ' Member is fired when the parser encounters the end tag of an element.
    Private Sub ContentHandlerImpl_IVBSAXContentHandler_endElement(ByRef rstrNamespaceURI As String, ByRef rstrLocalName As String, ByRef rstrQName As String) Implements Interop.MSXML2.IVBSAXContentHandler.endElement
        Dim blnRightLink As Boolean
        Dim intFullNamePos As Integer
        Dim intFlinkValuePos As Integer
        Dim strTempFullName As String
        Try
            ' Collects the pieces matched inside this one HName; a leading delimiter means the
            ' first match was not at position 1 of the text or attribute.
            strTempFullName = Nothing
            ' Matching runs only on the close of an HName that had no child element, because any
            ' start tag clears mbInHName.
            If mbInHName = True Then
                mbInHName = False
                
                ' Keeps consuming consecutive pieces for as long as each one is found in the same
                ' HName.
                While True
                    blnRightLink = False
                    If mintArrLinkIndex <= mintLastIndex Then
                        If Len(Trim(marrsArrLink(mintArrLinkIndex))) Then
                            ' With pieces "Intro" then "Setup" and the text "Intro Setup", "INTRO"
                            ' is found at 1, so strTempFullName becomes "Intro". "SETUP" is found
                            ' at 7, so the delimiter and "Setup" are added next.
                            intFullNamePos = InStr(1, UCase(mstrFullName), UCase(marrsArrLink(mintArrLinkIndex)))
                            intFlinkValuePos = InStr(UCase(mstrFlinkValue), UCase(marrsArrLink(mintArrLinkIndex)))    'DB Defect 210
                            
                            If intFullNamePos Or intFlinkValuePos Then                'DB Defect 210
                                blnRightLink = True
                                If strTempFullName = Nothing Then
                                    ' A match at position 1 in either the text or the attribute
                                    ' starts the group with no delimiter.
                                    If intFullNamePos = 1 Or intFlinkValuePos = 1 Then
                                        strTempFullName = marrsArrLink(mintArrLinkIndex)
                                    Else
                                        strTempFullName = msFULL_LINK_DELIMETER & marrsArrLink(mintArrLinkIndex)
                                    End If
                                Else
                                    strTempFullName = strTempFullName & msFULL_LINK_DELIMETER & marrsArrLink(mintArrLinkIndex)
                                End If
                                ' When the next piece repeats this one, the pair is emitted now,
                                ' but the index moves by only one. The repeated piece is therefore
                                ' still current at the next HName.
                                If UCase(marrsArrLink(mintArrLinkIndex)) = UCase(marrsArrLink(mintArrLinkIndex + 1)) Then
                                    mstrLinkParsed = mstrLinkParsed & msNEWFULL_LINK_DELIMETER & strTempFullName & msNEWFULL_LINK_DELIMETER & _
                                    marrsArrLink(mintArrLinkIndex + 1)
                                    mintArrLinkIndex = mintArrLinkIndex + 1
                                    mbLinkFound = True
                                    Exit While
                                Else
                                    ' This is the last piece. The index moves past mintLastIndex,
                                    ' which marks the link as complete.
                                    If mintArrLinkIndex = mintLastIndex Then
                                        mbLinkFound = True
                                        mintArrLinkIndex = mintArrLinkIndex + 1
                                        If Left(strTempFullName, 1) = msFULL_LINK_DELIMETER Then
                                            mstrLinkParsed = mstrLinkParsed + strTempFullName
                                        Else
                                            mstrLinkParsed = mstrLinkParsed & msNEWFULL_LINK_DELIMETER & strTempFullName
                                        End If
                                        Exit While
                                    Else
                                        ' Not yet the last piece, so the loop tries the following
                                        ' piece against the same name.
                                        mintArrLinkIndex = mintArrLinkIndex + 1
                                    End If
                                End If
                            Else
                                ' A piece that is not found ends this HName: whatever matched so
                                ' far is flushed, the index stays on the unmatched piece and
                                ' mbLinkFound is not set.
                                If strTempFullName <> Nothing Then
                                    ' A group that starts with the piece delimiter continues the
                                    ' previous segment; otherwise msNEWFULL_LINK_DELIMETER opens a
                                    ' new one.
                                    If Left(strTempFullName, 1) = msFULL_LINK_DELIMETER Then
                                        mstrLinkParsed = mstrLinkParsed + strTempFullName
                                    Else
                                        mstrLinkParsed = mstrLinkParsed & msNEWFULL_LINK_DELIMETER & strTempFullName
                                        
                                    End If
                                End If
                                Exit While
                            End If
                            
                        Else
                            ' A blank piece is skipped, as the split drops empty ones.
                            mintArrLinkIndex = mintArrLinkIndex + 1
                        End If
                    Else
                        Exit While
                    End If
                End While
            End If
            
        Catch ex As Exception
            gstrMsg = Err.Number & ": " & Err.Description
            MsgBox(gstrMsg, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "KB_QuickNav::clsCHandlerBookImpl-" & _
                "IVBSAXContentHandler_endElement")
        End Try
    End Sub
    ' Member is fired when the parser encounters the text of an element.
    Private Sub ContentHandlerImpl_IVBSAXContentHandler_characters(ByRef rstrText As String) Implements Interop.MSXML2.IVBSAXContentHandler.characters
        
        Try
            ' rstrText is ByRef, so the line feeds are also removed from the caller's string.
            rstrText = Replace(rstrText, Chr(10), vbNullString)
            If Len(Trim(rstrText)) Then
                If mbHFile = True Then
                    ' The value copied is whatever is parsed so far; endDocument later clears it
                    ' if the link was not finished.
                    gstrParseText = mstrLinkParsed
                    mbHFile = False
                End If
            End If
            If mbInHName = True Then
                ' Text can arrive in several calls for one element, so it is appended rather than
                ' assigned.
                mstrFullName = mstrFullName & rstrText
            End If
        Catch ex As Exception
            gstrMsg = Err.Number & ": " & Err.Description
            MsgBox(gstrMsg, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "KB_QuickNav::clsCHandlerBookImpl-" & _
                "IVBSAXContentHandler_charecters")
        End Try
    End Sub
    ' Member is fired when the parser encounters a document location object providing locator information.
    Private WriteOnly Property ContentHandlerImpl_IVBSAXContentHandler_documentLocator() As Interop.MSXML2.IVBSAXLocator Implements Interop.MSXML2.IVBSAXContentHandler.documentLocator
        Set(ByVal Value As Interop.MSXML2.IVBSAXLocator)
            
        End Set
    End Property
    ' Member is fired when the parser encounters the end of a document.
    Private Sub ContentHandlerImpl_IVBSAXContentHandler_endDocument() Implements Interop.MSXML2.IVBSAXContentHandler.endDocument
        Try
            ' Any piece left unmatched means no entry fit the whole link, so no partial result is
            ' returned.
            If mintArrLinkIndex <= mintLastIndex Then gstrParseText = Nothing
        Catch ex As Exception
            gstrMsg = Err.Number & ": " & Err.Description
            MsgBox(gstrMsg, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "KB_QuickNav::clsCHandlerBookImpl-" & _
                "IVBSAXContentHandler_endDocument")
        End Try
    End Sub
    ' Member is fired when the parser leaves the scope of a namespace declaration.
    Private Sub ContentHandlerImpl_IVBSAXContentHandler_endPrefixMapping(ByRef rstrPrefix As String) Implements Interop.MSXML2.IVBSAXContentHandler.endPrefixMapping
        
    End Sub
    ' Member is fired when the parser recognizes ignorable whitespace in element content.
    Private Sub ContentHandlerImpl_IVBSAXContentHandler_ignorableWhitespace(ByRef rstrChars As String) Implements Interop.MSXML2.IVBSAXContentHandler.ignorableWhitespace
        
    End Sub
    ' Member is fired when the parser encounters a processing instruction.
    Private Sub ContentHandlerImpl_IVBSAXContentHandler_processingInstruction(ByRef rstrtarget As String, ByRef rstrdata As String) Implements Interop.MSXML2.IVBSAXContentHandler.processingInstruction
        
    End Sub
    ' Member is fired when the parser skips an entity that occurs in the current namespace
    Private Sub ContentHandlerImpl_IVBSAXContentHandler_skippedEntity(ByRef rstrName As String) Implements Interop.MSXML2.IVBSAXContentHandler.skippedEntity
        
    End Sub
    ' Member is fired when the parser encounters the beginning of a document.
    Private Sub ContentHandlerImpl_IVBSAXContentHandler_startDocument() Implements Interop.MSXML2.IVBSAXContentHandler.startDocument

        Try
            
            ' The link in gstrParseText is split into dot-separated pieces. mintLastIndex becomes the
            ' index of the last non-empty piece.
            msplitDBFullLink(marrsArrLink, gstrParseText, mintLastIndex)
            ' Pieces 0 and 1 are taken as they stand. With a single piece, slot 1 is the empty
            ' spare slot, so the result is that piece followed by msNEWFULL_LINK_DELIMETER.
            mintArrLinkIndex = 2
            mstrLinkParsed = marrsArrLink(0)
            mstrLinkParsed = mstrLinkParsed & msNEWFULL_LINK_DELIMETER & marrsArrLink(1)
        Catch ex As Exception
            MsgBox("Error  No:" & Err.Number & vbCr & "Error Description:" & Err.Description, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
        End Try
    End Sub
    ' Member is fired when the parser leaves the scope of a namespace declaration.
    Private Sub ContentHandlerImpl_IVBSAXContentHandler_startPrefixMapping(ByRef rstrPrefix As String, ByRef rstrURI As String) Implements Interop.MSXML2.IVBSAXContentHandler.startPrefixMapping

    End Sub

    Private Sub msplitDBFullLink(ByRef rarrsReturnFileLink() As String, ByVal vstrFullLink As String, ByRef rintCountFileLink As Short)
        Dim arrsTemp() As String                            'array to store actual link
        Dim lintCount1, lintCount2, lintCount3, lintJoinStPos, lintLength As Short
        Dim lintUbound, lintPplace, lintTplace As Short

        Try
            ' Splitting also breaks up any bracketed text that contains the delimiter, so the loop
            ' below joins such runs back together.
            arrsTemp = Split(vstrFullLink, msFULL_LINK_DELIMETER)
            lintUbound = UBound(arrsTemp)

            ' A link ending in the delimiter leaves an empty last element, so the delimiter is
            ' restored onto the previous piece; for "A", "B", "" that gives "A", "B" plus the
            ' delimiter, "".
            If arrsTemp(lintUbound) = "" Then
                arrsTemp(lintUbound - 1) = arrsTemp(lintUbound - 1) & msFULL_LINK_DELIMETER
            End If
            lintCount1 = 0
            Do
                lintJoinStPos = 1
                Do
                    ' The search starts at position lintJoinStPos + 1, so on the first pass a "["
                    ' as the first character of a piece is not looked at.
                    If InStr(lintJoinStPos + 1, arrsTemp(lintCount1), "[") <> 0 Then
                        lintPplace = InStr(lintJoinStPos + 2, arrsTemp(lintCount1), "]")
                        If lintPplace = 0 Then
                            ' An unclosed "[" joins the following pieces until one holds "]". For
                            ' "A", "B[x", "y]", "C" the pieces become "A", then "B[x" + delimiter
                            ' + "y]", then "C", then "".
                            lintJoinStPos = lintJoinStPos + Len(arrsTemp(lintCount1)) - 1
                            For lintCount2 = lintCount1 + 1 To lintUbound
                                lintTplace = InStr(arrsTemp(lintCount2), "]")
                                lintLength = Len(arrsTemp(lintCount1)) + lintTplace
                                ' Each absorbed piece is marked "$##$" so the shift below can
                                ' close the gap.
                                arrsTemp(lintCount1) = arrsTemp(lintCount1) & msFULL_LINK_DELIMETER & arrsTemp(lintCount2)
                                arrsTemp(lintCount2) = "$##$"
                                If lintTplace <> 0 Then
                                    If InStr(arrsTemp(lintCount1), "[") Then
                                        lintJoinStPos = lintLength
                                    Else
                                        lintCount1 = lintCount2
                                    End If

                                    ' Moves later pieces left over each marked slot and blanks the
                                    ' freed last slot.
                                    Do While arrsTemp(lintCount1 + 1) = "$##$"
                                        ' A marked last slot has nothing after it to shift in.
                                        If lintCount1 + 1 = lintUbound Then arrsTemp(lintUbound) = vbNullString
                                        For lintCount3 = lintCount1 + 1 To lintUbound - 1
                                            arrsTemp(lintCount3) = arrsTemp(lintCount3 + 1)
                                            arrsTemp(lintCount3 + 1) = vbNullString
                                        Next lintCount3
                                    Loop
                                    Exit For
                                End If
                            Next lintCount2
                        Else
                            ' This "[" closes within the piece, so scanning resumes after the "]"
                            ' to look for another.
                            lintJoinStPos = lintPplace + 1
                        End If
                    Else
                        ' No further "[" in this piece, so the position jumps past its end and the
                        ' inner loop ends.
                        lintJoinStPos = lintJoinStPos + Len(arrsTemp(lintCount1)) + 1
                    End If

                Loop Until lintJoinStPos > Len(arrsTemp(lintCount1))
                lintCount1 = lintCount1 + 1
            Loop Until lintCount1 > lintUbound

            ' Counts the non-empty pieces as a last index: it stays -1 when every piece is empty.
            rintCountFileLink = -1
            For lintCount1 = 0 To lintUbound
                If Not arrsTemp(lintCount1) = vbNullString Then
                    rintCountFileLink = rintCountFileLink + 1
                End If
            Next lintCount1

            lintCount3 = rintCountFileLink + 1
            ' The array gets one spare slot past the last piece, so the lookahead at index + 1 in
            ' endElement stays in range when the index equals mintLastIndex.
            ReDim rarrsReturnFileLink(lintCount3)
            lintCount3 = 0

            ' Copies the non-empty pieces down in order; the extra slot past the last one is left
            ' unset.
            For lintCount1 = 0 To lintUbound
                If Not arrsTemp(lintCount1) = vbNullString Then
                    rarrsReturnFileLink(lintCount3) = arrsTemp(lintCount1)
                    lintCount3 = lintCount3 + 1
                End If
            Next lintCount1

        Catch ex As Exception
            ' The error is reported and swallowed, so the caller carries on with whatever the
            ' array holds.
            MsgBox(objResource.getString("str133") & Err.Number & vbCr & objResource.getString("str134") & Err.Description, _
                MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
