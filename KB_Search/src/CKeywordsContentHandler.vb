' Reads keyword lists from each effective product's kb_master.xml files and merges them into one
' sorted stream of distinct keywords, raised one at a time through evtKeywordRead. ReadKeywords
' loads the documents and stores the first child of each KeyWords root in marrobjKeywordNode, then
' calls MergeKeywords, which walks those cursors like a k-way merge. Core files that cannot be
' found or loaded are skipped, and their messages collect in the collection read through Errors,
' which each ReadKeywords call rebuilds.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Xml
Imports vb = Microsoft.VisualBasic

Public Class CKeywordsContentHandler
    ''' <summary>
    ''' Raised once per distinct keyword, in ascending case-insensitive order, with the spelling
    ''' from the first list that held it.
    ''' </summary>
    Public Event evtKeywordRead(ByVal sWord As String)

    Private Const msCLASS_NAME As String = "CKeywordsContentHandler :: "

    Private Const msTAG_KEYWORDS As String = "KeyWords"
    Private Const msTAG_KEYWORD As String = "Keyword"
    Private Const msATT_KEYWORD_WORD As String = "word"
    Private Const msKB_MASTER_FILE As String = "kb_master.xml"

    ''' <summary>
    ''' One cursor per loaded keyword list; each points at its list's next unread node and becomes
    ''' Nothing when the list runs out. Slots that were never filled stay Nothing and the merge
    ''' skips them.
    ''' </summary>
    Private marrobjKeywordNode() As XmlNode
    ''' <summary>
    ''' Messages for core files that could not be located or loaded; created fresh by ReadKeywords.
    ''' </summary>
    Private mcolErrors As Collection


    ''' <summary>
    ''' Each pass scans all cursors for the smallest lowercased word, raises it, then advances every
    ''' cursor holding that word, so a word found in several lists comes out once. The output is
    ''' sorted only if each list is already sorted the same way. Example: lists (apple, Cat) and
    ''' (apple, bird) raise apple, then bird, then Cat, and the fourth pass finds every cursor
    ''' Nothing.
    ''' </summary>
    Private Sub MergeKeywords()
        Dim lMinCount As Integer
        Dim lMinKeywordIndex As Integer
        Dim iIndex As Integer
        Dim objTempNode As XmlNode
        Dim blnMarkForSelection As Boolean
        Dim sTempKeyword As String
        Dim sMinKeyword As String
        Dim sMinKeywordAsSpelled As String
        Dim sCaseKeyword As String
        Dim objTemp As Object

        Try

            ' Ends only when a whole pass finds every slot Nothing.
            Do While True
                sMinKeyword = vbNullString
                lMinKeywordIndex = -1

                iIndex = 0
                For Each objTemp In marrobjKeywordNode
                    blnMarkForSelection = False

                    objTempNode = CType(objTemp, XmlNode)
                    If Not (objTempNode Is Nothing) Then
                        ' Every node reached must carry a word attribute; one without it throws,
                        ' and the Catch below shows the message and stops the merge.
                        sTempKeyword = objTempNode.Attributes.GetNamedItem(msATT_KEYWORD_WORD).Value

                        'Check for special characters
                        sTempKeyword = KB_General.GNCheckSpecialCharecters(sTempKeyword)

                        sCaseKeyword = sTempKeyword 'Case sensitive keyword

                        'Consider lowercase as GNcore does not have provision for case sensitive operations
                        sTempKeyword = vb.LCase(sTempKeyword)

                        If (lMinKeywordIndex = -1) Then
                            blnMarkForSelection = True
                        ElseIf (StrComp(sTempKeyword, sMinKeyword, CompareMethod.Text) = -1) Then
                            blnMarkForSelection = True
                        End If

                        If (blnMarkForSelection) Then
                            'Mark newly found min for selection
                            sMinKeyword = sTempKeyword
                            sMinKeywordAsSpelled = sCaseKeyword 'Case sensitive min keyword
                            lMinKeywordIndex = iIndex
                        End If
                    End If
                    iIndex = iIndex + 1
                Next

                If (lMinKeywordIndex = -1) Then
                    Exit Do
                End If

                'Raise a keyword Read event for this word
                RaiseEvent evtKeywordRead(sMinKeywordAsSpelled)

                ' Every list holding the picked word advances; the other lists keep their current
                ' word for the next pass.
                iIndex = 0
                For Each objTemp In marrobjKeywordNode
                    objTempNode = CType(objTemp, XmlNode)
                    If Not (objTempNode Is Nothing) Then
                        ' Rebuilds the same normalised form as the scan, so equal words match
                        ' however each list capitalises them.
                        If vb.LCase(KB_General.GNCheckSpecialCharecters(objTempNode.Attributes.GetNamedItem(msATT_KEYWORD_WORD).Value)) = sMinKeyword Then
                            marrobjKeywordNode(iIndex) = objTempNode.NextSibling
                        End If
                    End If
                    iIndex = iIndex + 1
                Next
            Loop
        Catch excep As Exception
            MessageBox.Show(excep.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    Public Sub ReadKeywords()
        Dim arrobjKWDocument() As XmlDocument
        Dim colEffectiveProducts As Collection
        Dim iTotalDocuments As Integer
        Dim iIndex As Integer
        Dim iNodeIndex As Integer
        Dim objWebInfo As KB_Utilities.cWebInfo
        Dim objNode As XmlNode
        Dim sFilePath As String
        Dim objTemp As Object
        Dim sTemp As String

        Try
            ' Only when miParent equals mintWinParentValue does a missing or empty product list
            ' raise an error here; the raise lands in the outer Catch.
            colEffectiveProducts = KB_General.GNGetEffectiveProducts()

            'No need to proceed if there are no effective products
            If (KB_Utilities.cWebInfo.miParent = mintWinParentValue) Then
                If (colEffectiveProducts Is Nothing) Then
                    vb.Err.Description = KB_General.GNGetResString(gERR_NO_KB_INSTALLED)
                    vb.Err.Number = vbObjectError + gERR_NO_KB_INSTALLED
                    vb.Err.Raise(vb.Err.Number)
                ElseIf (colEffectiveProducts.Count = 0) Then
                    vb.Err.Description = KB_General.GNGetResString(gERR_NO_KB_INSTALLED)
                    vb.Err.Number = vbObjectError + gERR_NO_KB_INSTALLED
                    vb.Err.Raise(vb.Err.Number)
                End If
            End If

            'Typically, any Product can have 3 files of interest:
            'kb_master.xml of standard
            'kb_master.xml of dynamic
            'kb_master.xml of Favorites

            iTotalDocuments = 2 * colEffectiveProducts.Count

            ' A web KB keeps only index 0, so at most one document and one cursor are read.
            If (KB_General.GNIsWebKB()) Then
                iTotalDocuments = 0
            End If

            'Maintain 1 extra document in anticipation +1 for My Favorites
            ReDim arrobjKWDocument(iTotalDocuments)

            'Insert extra node pointers for good luck
            ReDim marrobjKeywordNode(iTotalDocuments)

            iIndex = 0
            For Each objTemp In marrobjKeywordNode
                iIndex = iIndex + 1
            Next

            objWebInfo = New KB_Utilities.cWebInfo

            mcolErrors = New Collection

            ' iIndex is the next document slot and moves only past a file that exists; iNodeIndex
            ' is the next cursor slot and moves only when a KeyWords root was found. With two
            ' products, all four files present and an upper bound of 4, slots 0 to 3 are filled
            ' and slot 4 stays Nothing.
            iIndex = 0
            iNodeIndex = 0
            For Each objTemp In colEffectiveProducts
                sTemp = CStr(objTemp)

                'Handle dynamic help files
                sFilePath = KB_General.GNFormCompletePath(sTemp, "DynamicHelp\Search_Words\" & msKB_MASTER_FILE)

                ' If the dynamic file is missing, iIndex does not move and this slot is reused for
                ' the core file below.
                arrobjKWDocument(iIndex) = New XmlDocument()

                If (objWebInfo.CheckFileExists(sFilePath)) Then
                    Try
                        arrobjKWDocument(iIndex).Load(sFilePath)

                        objNode = arrobjKWDocument(iIndex).SelectSingleNode(msTAG_KEYWORDS)
                        If Not (objNode Is Nothing) Then
                            ' FirstChild is Nothing for an empty root, and the merge then treats
                            ' that cursor as finished.
                            marrobjKeywordNode(iNodeIndex) = objNode.FirstChild
                            iNodeIndex = iNodeIndex + 1
                        End If
                    Catch excep As Exception
                        ' Load failures of dynamic files are shown only in the windowed case and
                        ' are never added to Errors.
                        If (KB_Utilities.cWebInfo.miParent = mintWinParentValue) Then
                            MessageBox.Show(excep.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
                        End If
                    End Try

                    iIndex = iIndex + 1
                End If

                ' A web KB has one slot, which the dynamic-help file may already hold.
                If (iIndex > iTotalDocuments) Then
                    Exit For
                End If

                arrobjKWDocument(iIndex) = New XmlDocument()

                'Handle core files - sKB_REL_MASTER
                sFilePath = KB_General.GNFormCompletePath(sTemp, "Search_Words\" & msKB_MASTER_FILE)
                ' An empty path is recorded in Errors and this product's core file is skipped.
                If (sFilePath = vbNullString) Then
                    vb.Err.Description = KB_General.GNGetResString(gERR_UNABLE_FORM_PATH)
                    If Not (mcolErrors Is Nothing) Then
                        mcolErrors.Add(vb.Err.Description)
                    End If
                ElseIf Not (objWebInfo.CheckFileExists(sFilePath)) Then
                    vb.Err.Description = KB_General.GNGetResString(gERR_KEYWORD_INDEX_DOESNOT_EXIST)
                    vb.Err.Description = vb.Replace(vb.Err.Description, gsSTRING_PLACE_HOLDER, CStr(objTemp))
                    ' A missing core file is not reported for the product named My Favorites.
                    If (Not (mcolErrors Is Nothing)) And (objTemp <> "My Favorites") Then
                        mcolErrors.Add(vb.Err.Description)
                    End If
                Else
                    ' A core file that fails to load is left out, and its message goes to Errors.
                    Try
                        arrobjKWDocument(iIndex).Load(sFilePath)

                        objNode = arrobjKWDocument(iIndex).SelectSingleNode(msTAG_KEYWORDS)
                        If Not (objNode Is Nothing) Then
                            marrobjKeywordNode(iNodeIndex) = objNode.FirstChild
                            iNodeIndex = iNodeIndex + 1
                        End If
                    Catch excep As System.Exception
                        If Not (mcolErrors Is Nothing) Then
                            mcolErrors.Add(excep.Message)
                        End If
                    End Try

                    iIndex = iIndex + 1
                End If

                ' Stops before iIndex could run past the arrays' upper bound.
                If (iIndex > iTotalDocuments) Then
                    Exit For
                End If
            Next

            ' Runs even when some files failed, merging whatever cursors were set.
            MergeKeywords()

        Catch excep As Exception
            ' Errors raised above, including the no-products case, end up here and are shown in a
            ' message box.
            KB_General.GNSaveErrorObject()
            KB_General.GNRestoreErrorObject()
            MessageBox.Show(excep.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub
    ''' <summary>
    ''' Returns Nothing until ReadKeywords has run once.
    ''' </summary>
    Friend ReadOnly Property Errors() As Collection
        Get
            Try
                Errors = mcolErrors
            Catch excep As Exception
                Errors = Nothing
            End Try
        End Get
    End Property
End Class
