' Shows search hits in a list view, grouped under bold area header rows, and offers print,
' favorites, copy-link and help actions on the selected hit. SetResultInfo replaces the hit
' collection, and ShowResults then runs GroupResult. GroupResult filters the hits by category and
' pulls each ranked product's first hit to the front. It then inserts rows at per-area positions
' kept by lngGetAreaIndex and counted in a dictionary. Titles and links come from the
' kb_titles.xml nodes that InitialLoad loads per product, so InitialLoad must run first; until it
' creates the hit collection, added results are dropped. Hit rows hold their position in the hit
' collection in Tag and header rows hold "0", which is how selection, tooltips and menus map a row
' back to its hit.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Xml
Imports Microsoft.VisualBasic.Compatibility.VB6

Public Class CHitListView

#Region "Local Declarations"
    Private Const msCLASS_NAME As String = "CHitListView :: "
    ''' <summary>
    ''' Evaluates to 1, the zero-based sub-item that holds a row's hit count. When widths are set,
    ''' miHL_HIT_COL - 1 addresses the first column instead.
    ''' </summary>
    Private Const miHL_HIT_COL As Integer = 2 - 1
    ''' <summary>
    ''' With one subtracted, this addresses the second column, which AdjustListColWidth and
    ''' tmrEndTrack_Tick size.
    ''' </summary>
    Private Const miHL_HASH_COL As Integer = 2
    Private Const miHL_HASH_WIDTH As Integer = 750
    ''' <summary>
    ''' Fixed help topic key that the Help menu passes to CFavOCXRepository.GetCompleteFilePath.
    ''' </summary>
    Private Const msKB_SEARCH_HELP_FULL_LINK As String = "KBT@kb@KB_Help@kb@Using Search Tab"

    ''' <summary>
    ''' Each product's title file, read from its Search_Words folder and from its
    ''' DynamicHelp\Search_Words folder.
    ''' </summary>
    Private Const msKB_TITLE_FILE As String = "kb_titles.xml"
    ''' <summary>
    ''' Compared case-insensitively in GetCategoryRelatedBookAcro, where books with a blank category
    ''' list belong only to this category.
    ''' </summary>
    Private Const msOTHER_CATEGORY As String = "Other Category"

    ' Search info in kb_titles.xml
    ' <FileTitlesLink>
    '          <FT F=filename T=Title L=Link/>
    ' </FileTitlesLink>
    Private Const msFILE_TITLE_LINK_NODE As String = "FileTitlesLink"
    Private Const msFILE_TITLE_NODE As String = "FT"
    Private Const msFILE_TITLE_NODE_FNAME_ATT As String = "F"
    Private Const msFILE_TITLE_NODE_TITLE_ATT As String = "T"
    Private Const msFILE_TITLE_NODE_LINK_ATT As String = "L"

    ''' <summary>
    ''' Tag value that marks an area header row. Hit rows get their one-based hit number instead,
    ''' and GetHitInfo returns Nothing for 0 because Collection positions start at 1.
    ''' </summary>
    Private Const msAREA_ROW As String = "0"

    ''' <summary>
    ''' Shares of the list width given to the first and second columns. For a 400-pixel list they
    ''' come to 260 and 100, before the padding that AdjustListColWidth adds.
    ''' </summary>
    Private Const dHIT_MULTIPLICATION_FACTOR As Decimal = 0.65D
    Private Const dHITCOUNT_MULTIPLICATION_FACTOR As Decimal = 0.25D

    Public Shared miKBsToSearch As Integer

    Private mbGroupByRelease As Boolean
    ''' <summary>
    ''' Hits in display order. Hit rows store their position here in Tag, so GroupResult must finish
    ''' reordering this collection before it creates any rows.
    ''' </summary>
    Private mcolResultInfo As Collection
    ''' <summary>
    ''' Maps an area name to the one-based position of that area's last row in the list. This is
    ''' also where the area's next hit goes once lngGetAreaIndex increments it.
    ''' </summary>
    Private mcolAreaIndex As Collection
    ''' <summary>
    ''' Area names in the order their header rows were first created; the clean-up pass in
    ''' GroupResult relies on this order.
    ''' </summary>
    Private mcolAreas As Collection
    ''' <summary>
    ''' Maps an area name to the number of hit rows added under its header so far.
    ''' </summary>
    Private mdictAreaHits As Interop.Scripting.Dictionary
    ''' <summary>
    ''' FileTitlesLink nodes keyed by product name, and by product name plus DynamicHelp for the
    ''' second title file.
    ''' </summary>
    Private mcolFileTitlesNode As Collection
    Private mfntBold As System.Drawing.Font
    Private mlngHitColWidth As Integer
    Private miHitCountColWidth As Integer
    ''' <summary>
    ''' Row whose tooltip was handled last. It is reset to -1 after a regroup so that no row matches
    ''' it.
    ''' </summary>
    Private mlngLastMouseMoveItem As Integer
    ''' <summary>
    ''' Can become true while GroupResult raises evtSearchStatus, because event handlers run inside
    ''' that call. The build then stops and the list is emptied.
    ''' </summary>
    Private mbStopShowResult As Boolean
    Private mbReportProgress As Boolean


#End Region

    Public Sub New()
        MyBase.New()
        ' SetResource runs before UserControl_Initialize, which reads menu captions through
        ' KB_General.objResource.
        KB_General.SetResource()
        InitializeComponent()
        UserControl_Initialize()
    End Sub

#Region "Control Events"

    ''' <summary>
    ''' Raised during grouping. lngPerDone carries the progress value and sStatusText is Nothing.
    ''' </summary>
    Public Event evtSearchStatus(ByVal Sender As Object, ByVal e As evtSearchStatusEventArgs)

    ''' <summary>
    ''' Passing True to SetDataObject keeps the text on the clipboard after the application exits. A
    ''' failure shows a message box, and the function returns Nothing either way.
    ''' </summary>
    Public Function ClipboardSetText(ByVal newText As String) As Object
        Try
            Clipboard.SetDataObject(newText, True)
        Catch exp As Exception
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Function

#Region "Windows/Control/oLE/MouseMove"
    ''' <summary>
    ''' Builds a tooltip for a hit row the first time the pointer rests on it, using the book name
    ''' found through the hit's link attribute.
    ''' </summary>
    Private Sub lstResultView_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstResultView.MouseMove
        Dim lngHitIndex As Integer
        Dim sTitle As String
        Dim robjHitInfo As CSearchHitInfo
        Dim objRepository As KB_Utilities.CRepositoryStructure
        Dim clsGeneral As New KB_GeneralTasks.CTasks
        Dim litemSel As ListViewItem
        Dim mptCursorPos As KB_WinAPI.POINTAPI
        Dim bRetValue As Boolean
        Try
            ' When no KB is selected, the handler only marks the help message as shown and
            ' returns.
            bRetValue = clsGeneral.checkKBSelectionExists(KB_General.gblnShownTACHelpMsg)

            If Not bRetValue Then
                KB_General.gblnShownTACHelpMsg = True
                Exit Sub
            End If

            ' The pointer position is read from the screen and converted to list coordinates
            ' rather than taken from e. Any API return value other than 1 ends the handler.
            If KB_WinAPI.GetCursorPos(mptCursorPos) <> 1 Then Exit Sub

            If KB_WinAPI.ScreenToClient(lstResultView.Handle.ToInt64, mptCursorPos) <> 1 Then Exit Sub

            litemSel = lstResultView.GetItemAt(mptCursorPos.X, mptCursorPos.Y)

            If litemSel Is Nothing Then Exit Sub

            ' Once a row has a tooltip it keeps it, so the lookup below runs at most once per row.
            If Len(litemSel.ToolTipText) <> 0 Then Exit Sub

            If litemSel.Index = mlngLastMouseMoveItem Then Exit Sub
            objRepository = New KB_Utilities.CRepositoryStructure

            mlngLastMouseMoveItem = litemSel.Index
            ' Header rows carry Tag "0", for which GetHitInfo returns Nothing, so the handler
            ' stops there.
            robjHitInfo = GetHitInfo(CLng(litemSel.Tag))
            If robjHitInfo Is Nothing Then
                Exit Sub
            End If
            sTitle = GetFileInfo(robjHitInfo, msFILE_TITLE_NODE_LINK_ATT)

            ' The part of the link before the first "@kb@" is the key passed to GetBookData
            ' together with the hit's area. A link without the separator leaves the tooltip empty,
            ' and the row is tried again only after the pointer has visited another row.
            lngHitIndex = InStr(1, sTitle, "@kb@")
            If lngHitIndex <> 0 Then
                ' Example: "abc@kb@def" gives lngHitIndex 4, and Mid keeps the first 3 characters,
                ' "abc".
                sTitle = Mid(sTitle, 1, lngHitIndex - 1)
                sTitle = objRepository.GetBookData("/Book_Master/Book/Book_Name", robjHitInfo.HitArea, sTitle)
                litemSel.ToolTipText = clsGeneral.mstrReplaceSpecialCharecters(sTitle)
            End If
        Catch exp As Exception
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' The popup event runs the same action as a click.
    ''' </summary>
    Public Sub mnuPrint_Popup(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuPrint.Popup
        Try
            mnuPrint_Click(eventSender, eventArgs)
        Catch exp As Exception
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub


    ''' <summary>
    ''' Prints the selected page by starting SurfPrint.exe from the client's Bin folder, passing the
    ''' quoted full path and /S.
    ''' </summary>
    Public Sub mnuPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPrint.Click
        Dim iRetValue As Integer
        Dim objChklmKb As KB_Utilities.CHKLMKBuilder
        Dim spath2 As String
        Dim spath As String
        Try
            objChklmKb = New KB_Utilities.CHKLMKBuilder

            spath = SelectedHitResult

            iRetValue = 0
            ' The two InStr results are combined with a bitwise Or, which is nonzero when either
            ' text is found. Any path containing .html also contains .htm. A selection that is not
            ' HTML does nothing and shows no message.
            If InStr(LCase(spath), ".htm") Or InStr(LCase(spath), ".html") Then
                spath2 = objChklmKb.ClientPath
                If spath2 <> vbNullString Then
                    spath2 = KB_General.AppendBackSlash(spath2) & "Bin\SurfPrint.exe "
                    Cursor.Current = Cursors.WaitCursor
                    ' The quotes keep a path that contains spaces together as one argument.
                    spath = """" & spath & """"
                    iRetValue = KB_WinAPI.ShellExecute(0, "Open", spath2, spath & " /S", "", 1)
                    Cursor.Current = Cursors.Default
                End If

                ' ShellExecute returns 32 or less when it fails. iRetValue stays 0 when no client
                ' path is set, so message 2060 is also shown in that case.
                If iRetValue <= 32 Then
                    MsgBox(KB_General.GNGetResString(gERR_PRINT), MsgBoxStyle.Information)
                End If
            End If
        Catch exp As Exception
            ' Any exception shows the same print error as a failed launch.
            KB_General.GNShowErrorMessage(gERR_PRINT, System.Reflection.MethodBase.GetCurrentMethod.Name, MsgBoxStyle.Information)
        End Try
    End Sub
#End Region

#Region "User Control Events"
    ''' <summary>
    ''' Builds the context menu in code from the control's menu items, then sets the default column
    ''' widths and flags.
    ''' </summary>
    Private Sub UserControl_Initialize()
        Try
            Dim popupMenu As ContextMenu
            Dim mnuSep3 As MenuItem
            Dim columns As ListView.ColumnHeaderCollection

            popupMenu = New ContextMenu
            ' These captions come from the resource object and are overwritten further down with
            ' GNGetResString texts.
            mnuPrint = New MenuItem(KB_General.objResource.getString("str" & gID_PRINT))
            mnuAddToFavorites = New MenuItem(KB_General.objResource.getString("str" & gID_ADD_TO_FAVORITES))
            mnuCopyReferenceLink = New MenuItem(KB_General.objResource.getString("str" & gID_COPY_REFERNCE_LINK))
            mnuHelp = New MenuItem(KB_General.objResource.getString("str" & gID_HELP))
            mnuSep3 = New MenuItem("-")
            columns = lstResultView.Columns

            popupMenu.MenuItems.Add(mnuPrint)
            popupMenu.MenuItems.Add(mnuAddToFavorites)
            popupMenu.MenuItems.Add(mnuCopyReferenceLink)
            popupMenu.MenuItems.Add(mnuHelp)

            ' The items are the control's own, so their Handles clauses answer the clicks and
            ' UpdateMenus turns them on and off.
            Me.ContextMenu = popupMenu

            mbGroupByRelease = False
            mlngHitColWidth = 0
            miHitCountColWidth = 0

            ' Both columns start 10 pixels wide; AdjustListColWidth sizes them from the list width
            ' once results are shown.
            columns.Add(KB_General.GNGetResString(gIDS_HIT), 10, HorizontalAlignment.Center)
            columns.Add(KB_General.objResource.getString("str" & gID_OCCURENCES), 10, HorizontalAlignment.Center)
            mnuAddToFavorites.Text = KB_General.GNGetResString(gIDS_ADDTOFAV)
            mnuCopyReferenceLink.Text = KB_General.GNGetResString(gIDS_COPYREFLINK)
            mnuHelp.Text = KB_General.GNGetResString(gIDS_HELP)
            mnuPrint.Text = KB_General.GNGetResString(gIDS_PRINT)


            ' Defaults: grouping is not cancelled, and progress events are raised.
            mbStopShowResult = False
            mbReportProgress = True

        Catch exp As Exception
            KB_General.GNShowErrorMessage(gERR_INIT_MEM_VARS, System.Reflection.MethodBase.GetCurrentMethod.Name, MsgBoxStyle.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the stored column widths at most once per instance, never in the designer, and then
    ''' sizes the columns.
    ''' </summary>
    Private Sub UserControl_InitProperties()
        Dim retValue As Object
        ' Because the variable is Static, its value persists between calls for this instance.
        Static bResult As Boolean
        Try
            If Not Me.DesignMode Then

                If Not bResult Then
                    ' A missing registry value gives a width of 0. AdjustListColWidth then
                    ' recomputes both widths from the list width.
                    mlngHitColWidth = CInt(IIf(KB_General.GNbReadRegistry(gsPROP_HITCOLUMNWIDTH, retValue), retValue, 0))
                    miHitCountColWidth = CInt(IIf(KB_General.GNbReadRegistry(gsPROP_HITCOUNTCOLUMNWIDTH, retValue), retValue, 0))
                    bResult = True
                End If

                AdjustListColWidth()
            End If

        Catch exp As Exception
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Exit Sub
        End Try
    End Sub

    Private Sub UserControl_Terminate()
        Try
            ' Empties the hit collection when the control shuts down.
            ClearResultColl()
        Catch exp As Exception
            KB_General.GNShowErrorMessage(gERR_CLEAN_INTERNAL_MEMORY, System.Reflection.MethodBase.GetCurrentMethod.Name, MsgBoxStyle.Exclamation)
        End Try
    End Sub

#End Region

#Region "Private Functions/Subroutines for the Control"

    ''' <summary>
    ''' ListView.Clear in GroupResult removes the columns as well as the items, so both columns are
    ''' added again here before they are sized.
    ''' </summary>
    Private Sub AdjustListColWidth()
        Dim columns As ListView.ColumnHeaderCollection
        Try

            columns = lstResultView.Columns

            columns.Add(KB_General.GNGetResString(gIDS_HIT), 10, HorizontalAlignment.Center)
            columns.Add(KB_General.objResource.getString("str" & gID_OCCURENCES), 10, HorizontalAlignment.Center)

            lstResultView.Refresh()

            With lstResultView
                ' The Decimal products are rounded into the Integer fields. A 400-pixel list gives
                ' 260 and 100, so the columns become 265 and 120 pixels wide.
                mlngHitColWidth = .Width * dHIT_MULTIPLICATION_FACTOR
                miHitCountColWidth = .Width * dHITCOUNT_MULTIPLICATION_FACTOR
            End With

            ' miHL_HIT_COL - 1 is column 0 and miHL_HASH_COL - 1 is column 1.
            columns.Item(miHL_HIT_COL - 1).Width = mlngHitColWidth + 5
            columns.Item(miHL_HASH_COL - 1).Width = miHitCountColWidth + 20
        Catch exp As Exception
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Looks up a hit by its one-based position. Because the value is typed Integer, Collection
    ''' treats it as a position, not a key. Position 0, a position past the end, or a missing
    ''' collection all give Nothing, since the exception is swallowed.
    ''' </summary>
    Private Function GetHitInfo(ByRef iIndex As Integer) As CSearchHitInfo
        Try
            If mcolResultInfo IsNot Nothing Then
                GetHitInfo = mcolResultInfo.Item(iIndex)
            End If

            If mcolResultInfo IsNot Nothing Then
                GetHitInfo = DirectCast(mcolResultInfo.Item(iIndex), CSearchHitInfo)
            End If
        Catch exp As Exception

        End Try
    End Function


    ''' <summary>
    ''' Enables the context-menu items for the currently selected row; both GroupResult and a right
    ''' click call it.
    ''' </summary>
    Private Sub UpdateMenus()
        Dim bHitMenus As Boolean
        Dim sPath As String
        Dim objFavorites As KB_Utilities.CFavorites
        Dim sFavLoc As String

        Try
            bHitMenus = True
            ' An empty path means nothing is selected or a header row is selected, and either case
            ' disables every hit action.
            If Len(SelectedHitResult) = 0 Then
                bHitMenus = False
            End If

            sPath = SelectedHitResult
            mnuPrint.Enabled = bHitMenus
            ' Print needs a path containing .htm or .html, which is the same test mnuPrint_Click
            ' applies.
            If InStr(LCase(sPath), ".htm") = 0 And InStr(LCase(sPath), ".html") = 0 Then
                mnuPrint.Enabled = False
            End If

            mnuAddToFavorites.Enabled = bHitMenus
            mnuCopyReferenceLink.Enabled = bHitMenus

            objFavorites = New KB_Utilities.CFavorites
            sFavLoc = objFavorites.Location
            ' A hit whose path already contains the favorites location, matched
            ' case-insensitively, cannot be added again.
            If InStr(1, sPath, sFavLoc, CompareMethod.Text) > 0 Then
                mnuAddToFavorites.Enabled = False
            End If
        Catch exp As Exception
            KB_General.GNShowErrorMessage(gERR_UPDATE_MENU, System.Reflection.MethodBase.GetCurrentMethod.Name, MsgBoxStyle.Exclamation)
        End Try
    End Sub
    'At this point, the hit array is sorted in descending order according to
    'rank. However, to build the hit list, the order has to be maintained per area.
    'So, as we find a new area, increment the indexes of all other areas coming after it

    ''' <summary>Counts one more hit row under the area.</summary>
    Private Sub CountAreaHits(ByVal sArea As String)
        mdictAreaHits(sArea) = AreaHits(sArea) + 1
    End Sub

    ''' <summary>The hit rows counted under the area so far.</summary>
    Private Function AreaHits(ByVal sArea As String) As Integer
        ' A missing area reads as 0, so the first CountAreaHits call for an area stores 1.
        Return If(mdictAreaHits.Exists(sArea), CInt(mdictAreaHits(sArea)), 0)
    End Function

    ''' <summary>
    ''' Returns the one-based position for the next hit of sArea and sets rbRetIsNew when the area
    ''' has no header yet. It also updates mcolAreaIndex and moves every later area down by one row.
    ''' It must be called before the header row is added, because the position it returns for a new
    ''' area already counts that header.
    ''' </summary>
    Private Function lngGetAreaIndex(ByVal sArea As String, ByRef rbRetIsNew As Boolean) As Integer
        ' Looking up an unknown area raises the item-not-found error. Handler then sets
        ' rbRetIsNew, and Resume Next continues at the If below with lngRetIndex still -1. Any
        ' other error is raised again.
        On Error GoTo Handler
        Dim lngRetIndex As Integer
        Dim lIndex As Integer
        Dim lIndex2 As Integer
        Dim lAreaCount As Integer
        Dim lAdjIndex As Integer
        Dim sCurrArea As String

        lngRetIndex = -1
        rbRetIsNew = False

        If Not mcolAreaIndex Is Nothing Then
            lngRetIndex = CInt(mcolAreaIndex(sArea))
            If rbRetIsNew Then
                ' New area with n rows already in the list: the header will sit at zero-based n
                ' and the hit at one-based n + 2, which is zero-based n + 1. Example: for an empty
                ' list this returns 2, the header goes to row 0 and the hit is inserted at row 1.
                lngRetIndex = lstResultView.Items.Count + 2
                mcolAreaIndex.Add(lngRetIndex, sArea)
                mcolAreas.Add(sArea)
            Else
                ' Existing area: a Collection item cannot be replaced in place, so its key is
                ' removed and re-added with the position one higher.
                lngRetIndex = lngRetIndex + 1
                mcolAreaIndex.Remove(sArea)
                mcolAreaIndex.Add(lngRetIndex, sArea)
            End If
        End If

        ' Any area whose stored position is past the returned one moves down one row, because a
        ' row is about to be inserted above it. Example: with A at 3 and B at 5, another A hit
        ' makes A 4, and B (5 > 4) becomes 6.
        lAreaCount = mcolAreas.Count
        For lIndex = 1 To lAreaCount
            sCurrArea = CStr(mcolAreas.Item(lIndex))
            lAdjIndex = CInt(mcolAreaIndex.Item(sCurrArea))
            If lAdjIndex > lngRetIndex Then
                lAdjIndex = lAdjIndex + 1
                mcolAreaIndex.Remove(sCurrArea)
                mcolAreaIndex.Add(lAdjIndex, sCurrArea)
            End If
        Next

        lngGetAreaIndex = lngRetIndex

        Exit Function
Handler:
        If Err.Number = gERR_ITEM_NOT_FOUND Then
            rbRetIsNew = True
            Resume Next
        End If
        ' Errors other than a missing key are raised again with the class prefix and reach
        ' GroupResult's Catch.
        Err.Raise(Err.Number, "CHitListView :: GetAreaIndex")
    End Function
    'The results will be displayed, grouped together by areas.
    Private Sub GroupResult()
        Dim colRankedProducts As Collection
        Dim lInd1 As Integer
        Dim lIndex As Integer
        Dim lIndex2 As Integer
        Dim lMaxIndex As Integer
        Dim lHitsPerArea As Integer
        Dim lAreaIndex As Integer
        Dim lInd2 As Integer
        Dim lNewIndex As Integer
        Dim lPerDone As Integer
        Dim bRetIsNew As Boolean
        Dim objInfoCollection As CSearchHitInfo
        Dim objListItem As System.Windows.Forms.ListViewItem
        Dim colLVItems As ListView.ListViewItemCollection
        Dim objKBContentRepositories As KB_Utilities.CKBContentRepositories
        Dim vTemp As Object
        Dim objSearch As New KB_Utilities.CSearch
        Dim sArea As String, strbookfile As String
        Dim sTitle As String
        Dim Hideareasarray() As String

        Dim arrsCategoryBookFiles() As String
        Dim arrsKeysToRemove() As String
        Dim hideareas As String
        Dim vHideAreas As Object

        Try
            ' Rebuilds the list from mcolResultInfo in stages. It resets the area state, filters
            ' the hits by category and reorders them by product rank. It then inserts header and
            ' hit rows, and finally writes each area's hit count into its header row.
            objKBContentRepositories = New KB_Utilities.CKBContentRepositories
            colRankedProducts = New Collection
            mcolAreaIndex = New Collection
            mcolAreas = New Collection
            mdictAreaHits = New Interop.Scripting.Dictionary
            ' Header rows use this bold copy of the list font.
            Dim fntBold As New Font(lstResultView.Font, FontStyle.Bold)

            mlngLastMouseMoveItem = -1

            'indicate start of process 
            StopShowResult = False
            'hide area or Book options
            hideareas = IIf(KB_General.GNbReadRegistry(gsPROP_HIDEAREAS, vHideAreas), vHideAreas, "")
            ' The registry value holds area names separated by semicolons. Those areas are left
            ' out of the rank reordering below, and that step is the only place the array is read.
            If hideareas <> vbNullString Then
                Hideareasarray = hideareas.Split(";"c)
            End If

            With lstResultView
                ' Clear also removes the columns, which AdjustListColWidth adds back at the end.
                .Tag = Nothing
                .Clear()
                .Refresh()
            End With


            If Not mcolResultInfo Is Nothing Then

                ' An empty result leaves the list cleared and skips the menu update and the column
                ' setup.
                If mcolResultInfo.Count = 0 Then
                    Exit Sub
                End If

                colRankedProducts = objKBContentRepositories.GetRankSortedProducts()
                lHitsPerArea = mcolResultInfo.Count
                lMaxIndex = objSearch.SearchResultLength
                ' At most SearchResultLength hits are shown. The limit is taken before the
                ' category filter runs, and any position past the filtered count returns Nothing
                ' and is skipped.
                If lMaxIndex < lHitsPerArea Then
                    lHitsPerArea = lMaxIndex
                End If

                ' For any category other than All, hits whose area\link string is not among the
                ' category's book files are removed. Array.IndexOf makes this an exact,
                ' case-sensitive match.
                If StrComp(KB_General.gsCategoryName, "All") <> 0 Then
                    arrsCategoryBookFiles = Me.GetAllBookFiles(KB_General.gsCategoryName)
                    ReDim arrsKeysToRemove(0)
                    For lIndex = 1 To mcolResultInfo.Count
                        objInfoCollection = DirectCast(mcolResultInfo.Item(lIndex), CSearchHitInfo)
                        If Array.IndexOf(arrsCategoryBookFiles, objInfoCollection.HitArea & "\" & objInfoCollection.KBLink) = -1 Then
                            ' Keys are built as HitArea & KBLink with no separator, the same form
                            ' the reordering loop uses when it re-adds a hit. Removing a key that
                            ' is not present throws, and the outer Catch ends grouping.
                            arrsKeysToRemove(UBound(arrsKeysToRemove)) = objInfoCollection.HitArea & objInfoCollection.KBLink
                            ReDim Preserve arrsKeysToRemove(UBound(arrsKeysToRemove) + 1)
                        End If
                    Next
                    ' arrsKeysToRemove always ends with one empty slot, which the Trim test skips.
                    For lIndex2 = 0 To UBound(arrsKeysToRemove)
                        If Trim(arrsKeysToRemove(lIndex2)) <> vbNullString Then
                            mcolResultInfo.Remove(arrsKeysToRemove(lIndex2))
                        End If
                    Next
                End If

                ' The total stored in KB_General counts the hits left after filtering.
                KB_General.gintTotalHits = mcolResultInfo.Count
                lInd1 = 1
                'set the most relavent result at the top
                For lInd2 = 1 To colRankedProducts.Count
                    If Not mcolResultInfo Is Nothing And _
                    (Hideareasarray Is Nothing OrElse Array.IndexOf(Hideareasarray, colRankedProducts.Item(lInd2)) < 0) Then

                        For lIndex = 1 To mcolResultInfo.Count
                            objInfoCollection = DirectCast(mcolResultInfo.Item(lIndex), CSearchHitInfo)
                            strbookfile = objInfoCollection.HitArea & objInfoCollection.KBLink()
                            If StrComp(objInfoCollection.HitArea, CStr(colRankedProducts.Item(lInd2)), CompareMethod.Text) = 0 Then
                                vTemp = mcolResultInfo.Item(lIndex)
                                mcolResultInfo.Remove(lIndex)
                                ' Add with a Before index puts the hit at position lInd1, under
                                ' the rebuilt area-and-link key.
                                mcolResultInfo.Add(vTemp, strbookfile, lInd1)
                                lInd1 = lInd1 + 1
                                Exit For
                            End If

                        Next

                    End If


                Next
                colLVItems = lstResultView.Items

                ' Rows are placed through lngGetAreaIndex, so each area's rows stay together under
                ' its header even though hits are visited in collection order.
                For lNewIndex = 1 To lHitsPerArea
                    objInfoCollection = GetHitInfo(lNewIndex)
                    If objInfoCollection Is Nothing = False Then
                        sArea = objInfoCollection.HitArea

                        lAreaIndex = lngGetAreaIndex(objInfoCollection.HitArea, bRetIsNew)

                        If lAreaIndex <> -1 Then
                            If bRetIsNew Then
                                ' A new area's header row is appended at the end. Its second
                                ' column holds a space until the clean-up pass writes the count.
                                objListItem = lstResultView.Items.Add(sArea)

                                objListItem.SubItems.Add(" ")
                                objListItem.Tag = msAREA_ROW
                                objListItem.ForeColor = Color.Black
                                objListItem.Font = fntBold
                            End If
                            sTitle = GetFileInfo(objInfoCollection, msFILE_TITLE_NODE_TITLE_ATT)
                            ' Inserting at zero-based lAreaIndex - 1 puts the row directly after
                            ' the area's current last row.
                            objListItem = lstResultView.Items.Insert(lAreaIndex - 1, sTitle)

                            If ReportProgress = True Then
                                ' Maps this pass onto the giWORK_FOR_HITLISTVIEW share, which
                                ' comes after the ICH and SM shares. Example: hit 3 of 12 with a
                                ' share of 60 adds 180 \ 12 = 15. Integer division rounds down.
                                lPerDone = lNewIndex * giWORK_FOR_HITLISTVIEW
                                lPerDone = lPerDone \ lHitsPerArea
                                lPerDone = lPerDone + giWORK_FOR_ICH + giWORK_FOR_SM
                                RaiseEvent evtSearchStatus(Me, New evtSearchStatusEventArgs(Nothing, lPerDone))
                            End If
                            ' A cancel requested by an event handler takes effect here, before the
                            ' new row gets its count and Tag.
                            If StopShowResult Then Exit For

                            If Not objListItem Is Nothing Then
                                objListItem.SubItems.Add(CStr(objInfoCollection.Hits))
                                ' Tag stores the hit's position in mcolResultInfo, which
                                ' GetHitInfo later reads back.
                                objListItem.Tag = CStr(lNewIndex)
                                CountAreaHits(sArea)
                            End If
                        End If
                    End If
                Next
            End If

            If Not StopShowResult Then
                UpdateMenus()
            End If

            ' Clean-up pass: writes each area's hit count into the second column of its header
            ' row.
            If Not mcolAreas Is Nothing And Not StopShowResult Then
                'clean up

                lMaxIndex = mcolAreas.Count
                If lMaxIndex >= 1 Then
                    For lIndex = 1 To lMaxIndex
                        sArea = CStr(mcolAreas.Item(lIndex))
                        lHitsPerArea = AreaHits(sArea)

                        ' This call adds one to the area's own position and shifts the areas after
                        ' it. By now each area has therefore gained lIndex: one from each earlier
                        ' area's call and one from its own. Subtracting that, the area's hits and
                        ' 1 gives the zero-based header row. Example with rows A,a,a,a,B,b: A's
                        ' stored 4 becomes 5, and 5 - 3 - 1 - 1 = 0. B's stored 6 is shifted to 7
                        ' and then raised to 8, and 8 - 1 - 2 - 1 = 4.
                        lAreaIndex = lngGetAreaIndex(sArea, bRetIsNew)
                        If lAreaIndex <> -1 Then
                            lAreaIndex = lAreaIndex - lHitsPerArea - lIndex - 1
                            With lstResultView.Items
                                If lAreaIndex >= 0 And lAreaIndex <= .Count Then
                                    ' Only a row tagged as a header is changed, so a computed
                                    ' position that lands on a hit row writes nothing.
                                    If .Item(lAreaIndex).Tag = msAREA_ROW Then
                                        objListItem = .Item(lAreaIndex)
                                        objListItem.SubItems(miHL_HIT_COL).Text = CStr(lHitsPerArea)
                                    End If
                                End If
                            End With

                        End If
                    Next
                End If
            End If

            ' A cancelled run leaves the list empty.
            If StopShowResult Then
                lstResultView.Items.Clear()
            End If

            ' Columns are re-added and sized on every path that reaches this point, including a
            ' cancelled run.
            AdjustListColWidth()

        Catch exp As Exception
            KB_General.GNShowErrorMessage(gERR_GROUP, System.Reflection.MethodBase.GetCurrentMethod.Name, MsgBoxStyle.Exclamation)
        End Try
    End Sub


    ''' <summary>
    ''' Always removing item 1 keeps the count taken beforehand valid while the collection shrinks.
    ''' </summary>
    Private Sub ClearResultColl()
        Dim lInd1 As Integer
        Dim lCount As Integer
        Try

            If Not mcolResultInfo Is Nothing Then
                lCount = mcolResultInfo.Count
                For lInd1 = 1 To lCount
                    mcolResultInfo.Remove(1)
                Next
            End If
        Catch exp As Exception
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Keys come from KB_General.GNKey. A duplicate key throws, which stops the loop with the
    ''' earlier hits kept. A Nothing collection adds nothing, and SetResultInfo(Nothing) relies on
    ''' that.
    ''' </summary>
    Private Sub AddToResultColl(ByRef rcolColl As Collection)
        Dim objHitInfo As CSearchHitInfo
        Try

            If Not mcolResultInfo Is Nothing And Not rcolColl Is Nothing Then
                For Each objHitInfo In rcolColl
                    mcolResultInfo.Add(objHitInfo, KB_General.GNKey(objHitInfo))
                Next objHitInfo
            End If

        Catch exp As Exception
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Returns the T (title) or L (link) attribute of the FT entry whose F attribute equals the
    ''' hit's KBLink. With no match, a title request gets "unknown title - KBLink" and a link
    ''' request gets an empty string. Any other attribute name returns empty at once.
    ''' </summary>
    Private Function GetFileInfo(ByRef robjHitResult As CSearchHitInfo, ByVal sAttribute As String) As String
        Dim lIndex As Integer
        Dim node As XmlNode
        Dim nodes As XmlNodeList
        Dim nodeSearchedTitle As XmlNode
        Dim nodeTitle As XmlNode
        Dim sXPath As String
        Dim sRetValue As String

        Try

            Select Case sAttribute
                Case msFILE_TITLE_NODE_TITLE_ATT
                    GetFileInfo = KB_General.GNGetResString(gIDS_TITLE_UNKNOWN)
                    If Not robjHitResult Is Nothing Then
                        GetFileInfo = GetFileInfo & " - " & robjHitResult.KBLink
                    Else
                        Exit Function
                    End If
                Case msFILE_TITLE_NODE_LINK_ATT
                    GetFileInfo = vbNullString
                    If robjHitResult Is Nothing Then
                        Exit Function
                    End If
                Case Else
                    GetFileInfo = vbNullString
                    Exit Function
            End Select

            ' Before InitialLoad has loaded the title files, the defaults are returned.
            If mcolFileTitlesNode Is Nothing Then
                Exit Function
            End If
            Try
                ' A product with no loaded title file has no key here. The exception is swallowed
                ' and the default is kept.
                node = mcolFileTitlesNode.Item(robjHitResult.HitArea)
            Catch

            End Try

            If node Is Nothing Then
                Exit Function
            End If
            sRetValue = robjHitResult.KBLink()
            ' Example: KBLink x.htm gives FT[@F='x.htm']. An apostrophe in the link makes the
            ' expression invalid, and the outer Catch then returns the default.
            sXPath = msFILE_TITLE_NODE & "[@" & msFILE_TITLE_NODE_FNAME_ATT & "='" & sRetValue & "']"
            nodeSearchedTitle = node.SelectSingleNode(sXPath)

            If nodeSearchedTitle Is Nothing Then
                ' The product's DynamicHelp title file is tried next. If the product has none,
                ' Item throws and the outer Catch returns the default.
                node = mcolFileTitlesNode.Item(robjHitResult.HitArea & "DynamicHelp")
                If Not node Is Nothing Then
                    nodeSearchedTitle = node.SelectSingleNode(sXPath)
                End If
            End If

            If nodeSearchedTitle Is Nothing Then
                nodes = node.SelectNodes(sXPath)
                If nodes Is Nothing Then
                    Exit Function
                End If

                If nodes.Count < 1 Then
                    Exit Function
                End If
                nodeTitle = nodes(0).Attributes.GetNamedItem(sAttribute)
                If Not nodeTitle Is Nothing Then
                    sRetValue = nodeTitle.InnerText
                    GetFileInfo = KB_General.GNCheckSpecialCharecters(sRetValue)
                End If
            Else
                nodeTitle = nodeSearchedTitle.Attributes.GetNamedItem(sAttribute)
                If Not nodeTitle Is Nothing Then
                    sRetValue = nodeTitle.InnerText
                    GetFileInfo = KB_General.GNCheckSpecialCharecters(sRetValue)
                End If
            End If
        Catch
        End Try
    End Function

    ''' <summary>
    ''' The popup event runs the same action as a click.
    ''' </summary>
    Public Sub mnuAddToFavorites_Popup(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuAddToFavorites.Popup
        Try
            mnuAddToFavorites_Click(eventSender, eventArgs)
        Catch exp As Exception
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the selected hit's area@kb@link string to favorites. The host is told through
    ''' evtNewKBLinkAddedToFavorites only when AddNodeToFav reports success.
    ''' </summary>
    Public Sub mnuAddToFavorites_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuAddToFavorites.Click

        Try
            Dim sLink As String
            Dim objFavRepositiory As KB_Utilities.CFavOCXRepository
            Dim objContentSearch As KB_Utilities.CKBContentRepositories
            ' This is empty only when no hit row is selected, because otherwise the separator is
            ' always present.
            sLink = SelectedHitKBLink
            If Len(sLink) > 0 Then
                objFavRepositiory = New KB_Utilities.CFavOCXRepository
                objContentSearch = New KB_Utilities.CKBContentRepositories

                If objFavRepositiory.AddNodeToFav(sLink) Then
                    RaiseEvent evtNewKBLinkAddedToFavorites(Me, Nothing)
                End If
            End If
        Catch exp As Exception
            KB_General.GNShowErrorMessage(gERR_ADD_TO_FAV, System.Reflection.MethodBase.GetCurrentMethod.Name, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Public Sub mnuCopyReferenceLink_Popup(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuCopyReferenceLink.Popup
        Try
            mnuCopyReferenceLink_Click(eventSender, eventArgs)
        Catch exp As Exception
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the selected hit's link after replaceWithAcro has rewritten it. With no hit selected,
    ''' it shows the KB-link error instead.
    ''' </summary>
    Public Sub mnuCopyReferenceLink_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuCopyReferenceLink.Click
        Dim objContentSearch As KB_Utilities.CKBContentRepositories
        Dim sLink As String
        Try

            objContentSearch = New KB_Utilities.CKBContentRepositories
            sLink = SelectedHitKBLink
            If Len(sLink) > 0 Then
                ' Because the clipboard is emptied first, a failure in replaceWithAcro leaves it
                ' empty rather than holding older text.
                ClipboardSetText("")
                sLink = objContentSearch.replaceWithAcro(sLink)
                ClipboardSetText(sLink)
            Else
                Err.Clear()
                KB_General.GNShowErrorMessage(gERR_RETRIEVE_KBLINK, "CHitListView CopyReferenceLink", MsgBoxStyle.Exclamation)
            End If
        Catch exp As Exception
            KB_General.GNShowErrorMessage(gERR_COPY_TO_CLIPBOARD, System.Reflection.MethodBase.GetCurrentMethod.Name, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Public Sub mnuHelp_Popup(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuHelp.Popup
        Try
            mnuHelp_Click(eventSender, eventArgs)
        Catch exp As Exception
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the search help topic by raising evtNavigateTo with the path resolved from
    ''' msKB_SEARCH_HELP_FULL_LINK; the host does the navigation.
    ''' </summary>
    Public Sub mnuHelp_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuHelp.Click

        Try
            Dim sServer As String
            Dim objFavOCXRepository As KB_Utilities.CFavOCXRepository
            Dim stopic As String

            sServer = KB_General.GNGetKBServer()
            ' With no KB server configured, an error is shown and no event is raised.
            If sServer = vbNullString Then Err.Clear() : KB_General.GNShowErrorMessage(gERR_INV_SERVER_PATH, "CHitlistView :: HelpClick", MsgBoxStyle.Exclamation) : Exit Sub

            objFavOCXRepository = New KB_Utilities.CFavOCXRepository
            stopic = objFavOCXRepository.GetCompleteFilePath(msKB_SEARCH_HELP_FULL_LINK)
            RaiseEvent evtNavigateTo(Me, New evtNavigateToEventArgs(stopic))

        Catch exp As Exception
            KB_General.GNShowErrorMessage(gERR_SHOW_HELPFILE, System.Reflection.MethodBase.GetCurrentMethod.Name, MsgBoxStyle.Exclamation)
        End Try
    End Sub


    ''' <summary>
    ''' Saves both column widths to the registry. Disabling the timer first means each enabling
    ''' produces exactly one save.
    ''' </summary>
    Private Sub tmrEndTrack_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrEndTrack.Tick
        Dim columns As ListView.ColumnHeaderCollection
        Try

            tmrEndTrack.Enabled = False

            columns = lstResultView.Columns

            mlngHitColWidth = columns.Item(miHL_HIT_COL - 1).Width
            miHitCountColWidth = columns.Item(miHL_HASH_COL - 1).Width + 20

            KB_General.GNSaveRegistry(gsPROP_HITCOLUMNWIDTH, mlngHitColWidth)
            KB_General.GNSaveRegistry(gsPROP_HITCOUNTCOLUMNWIDTH, miHitCountColWidth)
        Catch exp As Exception
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Each resize makes the list fill the control's client area.
    ''' </summary>
    Private Sub CHitListView_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        Try
            With lstResultView
                .Top = 0
                .Left = 0
                .Width = Me.ClientRectangle.Width
                .Height = Me.ClientRectangle.Height
            End With
        Catch exp As Exception
            KB_General.GNShowErrorMessage(gERR_RESIZE_CONTROL, System.Reflection.MethodBase.GetCurrentMethod.Name, MsgBoxStyle.Exclamation)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Any exception while opening the menu is ignored.
    ''' </summary>
    Private Sub lstResultView_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles lstResultView.MouseDown
        'On a right click on lstResultView, the popup menu is displayed
        Try
            If e.Button = MouseButtons.Right Then
                ' e.X and e.Y are relative to the list. Resize places the list at 0,0, so they
                ' also hold for the control, and the menu opens 20 pixels below the click. Its
                ' items follow the row under the click.
                UpdateMenus()
                Me.ContextMenu.Show(Me, New Point(e.X, e.Y + 20))
            End If
        Catch exp As Exception

        End Try
    End Sub

#End Region

#Region "Private Functions for the lstResultView"
    ''' <summary>
    ''' Shows the wait cursor while GroupResult runs, then puts back the cursor that was showing
    ''' before.
    ''' </summary>
    Private Sub ShowResults()
        Dim objCursor As Cursor
        Try
            objCursor = Cursor.Current
            Cursor.Current = Cursors.WaitCursor
            GroupResult()
            Cursor.Current = objCursor
        Catch exp As Exception
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
            Exit Sub
        End Try
    End Sub
#End Region

#End Region

#Region "Control Properties"
    ''' <summary>
    ''' Setting this property always regroups the results, even when the value has not changed.
    ''' </summary>
    Public Property GroupByRelease() As Boolean
        Get
            Try
                GroupByRelease = mbGroupByRelease
            Catch exp As Exception
                MessageBox.Show(exp.Message, "groupbyrelease")
                Exit Property
            End Try
        End Get
        Set(ByVal eBool As Boolean)
            Try
                If mbGroupByRelease <> eBool Then
                    mbGroupByRelease = eBool
                End If
                ShowResults()
            Catch exp As Exception
                MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Exit Property
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The full path of the selected hit, built by GNFormCompletePath from its area and KBLink. It
    ''' is empty when nothing is selected or a header row is selected.
    ''' </summary>
    Public ReadOnly Property SelectedHitResult() As String
        Get
            Dim objInfoCollection As CSearchHitInfo

            Try

                SelectedHitResult = vbNullString
                objInfoCollection = GetSelectedHitObject()
                If objInfoCollection Is Nothing = False Then
                    SelectedHitResult = KB_General.GNFormCompletePath(objInfoCollection.HitArea, objInfoCollection.KBLink)
                End If
            Catch exp As Exception
                KB_General.GNShowErrorMessage(gERR_IDENTIFY_HIT_SEL_RESULT_PAGE, System.Reflection.MethodBase.GetCurrentMethod.Name, MsgBoxStyle.Exclamation)
            End Try
        End Get
    End Property

    Public ReadOnly Property SelectedHitKBLink() As String
        Get
            Dim objInfoCollection As CSearchHitInfo

            Try
                SelectedHitKBLink = vbNullString
                objInfoCollection = GetSelectedHitObject()
                If objInfoCollection Is Nothing = False Then
                    SelectedHitKBLink = objInfoCollection.HitArea & "@kb@" & GetFileInfo(objInfoCollection, msFILE_TITLE_NODE_LINK_ATT)
                End If
            Catch exp As Exception
                KB_General.GNShowErrorMessage(gERR_IDENTIFY_HIT_SEL_RESULT_PAGE, System.Reflection.MethodBase.GetCurrentMethod.Name, MsgBoxStyle.Exclamation)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The list refreshes only when the grid-line setting actually changes.
    ''' </summary>
    Public WriteOnly Property ShowGrid() As Boolean
        Set(ByVal bNewValue As Boolean)
            Try

                If lstResultView.GridLines <> bNewValue Then
                    lstResultView.GridLines = bNewValue
                    lstResultView.Refresh()
                End If
            Catch exp As Exception
                KB_General.GNShowErrorMessage(gERR_SET_RESULT_GRID, System.Reflection.MethodBase.GetCurrentMethod.Name, MsgBoxStyle.Exclamation)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' When this is false, GroupResult raises no evtSearchStatus events.
    ''' </summary>
    Public Property ReportProgress() As Boolean
        Get
            Try
                ReportProgress = mbReportProgress
            Catch exp As Exception
                MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Exit Property
            End Try
        End Get
        Set(ByVal eBool As Boolean)
            Try
                mbReportProgress = eBool
            Catch exp As Exception
                MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Exit Property
            End Try
        End Set
    End Property

    ''' <summary>
    ''' GroupResult clears this flag when it starts and checks it after each progress event. Setting
    ''' it to true stops the build and empties the list.
    ''' </summary>
    Public Property StopShowResult() As Boolean
        Get
            Try
                StopShowResult = mbStopShowResult
            Catch exp As Exception
                MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Exit Property
            End Try
        End Get
        Set(ByVal eBool As Boolean)
            Try
                mbStopShowResult = eBool
            Catch exp As Exception
                MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Exit Property
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Only the first selected row is used. A header row's Tag of "0" reaches GetHitInfo and yields
    ''' Nothing, and a non-numeric Tag also yields Nothing.
    ''' </summary>
    Private Function GetSelectedHitObject() As CSearchHitInfo
        Dim sHitIndex As String
        Try

            If lstResultView.SelectedItems Is Nothing = False Then
                If lstResultView.SelectedItems.Count > 0 Then
                    sHitIndex = CStr(lstResultView.SelectedItems(0).Tag)
                    If IsNumeric(sHitIndex) Then
                        GetSelectedHitObject = GetHitInfo(CInt(sHitIndex))
                    End If
                End If
            End If
        Catch exp As Exception
            KB_General.GNShowErrorMessage(gERR_IDENTIFY_HIT_SEL_RESULT_PAGE, System.Reflection.MethodBase.GetCurrentMethod.Name, MsgBoxStyle.Exclamation)
        End Try
    End Function

#End Region

#Region "Control Functions"
    ''' <summary>
    ''' The old hits are removed before the new ones are added, and the list is then rebuilt from
    ''' them. Passing Nothing just clears the hits and redraws. On failure the collection is emptied
    ''' again.
    ''' </summary>
    Public Sub SetResultInfo(ByRef rcolHitInfo As Collection)
        Try
            ClearResultColl()
            AddToResultColl(rcolHitInfo)
            ShowResults()
        Catch exp As Exception
            KB_General.GNShowErrorMessage(gERR_SET_HIT_RESULT_INFO, System.Reflection.MethodBase.GetCurrentMethod.Name, MsgBoxStyle.Exclamation)
            ClearResultColl()
            Exit Sub
        End Try
    End Sub

#End Region

#Region "Control OCX Functions"
#Region "String Functiomn(Alphabetic)"

    ''' <summary>
    ''' Prepares the control: clears the results, creates the hit collection and loads each
    ''' effective product's title files. It returns True only through the early exit taken when no
    ''' KB is selected; the normal path and failures both return False.
    ''' </summary>
    Public Function InitialLoad() As Boolean
        Dim Result As Boolean
        Dim colKBProducts As Collection
        Dim tmpColl As Collection
        Dim iIndex As Integer
        Dim bRetVal As Boolean
        Dim iCounter As Integer
        Dim objXmlDoc() As XmlDocument
        Dim clsGeneral As KB_GeneralTasks.CTasks
        Dim objWebInfo As KB_Utilities.cWebInfo
        Dim strFileToCheck As String
        Dim nodeTitleLink As XmlNode
        Dim sFilePath As String
        Dim vProduct As Object
        Dim vMessage As Object

        Try

            bRetVal = False
            iCounter = -1
            clsGeneral = New KB_GeneralTasks.CTasks
            Result = clsGeneral.checkKBSelectionExists(KB_General.gblnShownTACHelpMsg)
            If Result = False Then
                KB_General.gblnShownTACHelpMsg = True
                bRetVal = True
                Return bRetVal
            End If

            ' This runs before the new collection is created, so the old hits are removed and the
            ' list is redrawn with nothing added.
            SetResultInfo(Nothing)
            mcolResultInfo = New Collection()
            mfntBold = lblBoldFont.Font
            With mfntBold
                ' mfntBold becomes a bold copy of lblBoldFont's font.
                mfntBold = FontChangeBold(mfntBold, True)
            End With


            colKBProducts = KB_General.GNGetEffectiveProducts

            ' A missing or empty product collection raises the no-KB error, which the Catch below
            ' reports; no title nodes are loaded in that case.
            If colKBProducts Is Nothing Then
                Err.Description = KB_General.GNGetResString(gERR_NO_KB_INSTALLED)
                Err.Number = vbObjectError + gERR_NO_KB_INSTALLED
                Err.Raise(Err.Number)
            ElseIf colKBProducts.Count = 0 Then
                Err.Description = KB_General.GNGetResString(gERR_NO_KB_INSTALLED)
                Err.Number = vbObjectError + gERR_NO_KB_INSTALLED
                Err.Raise(Err.Number)
            End If


            mcolFileTitlesNode = New Collection()

            ' Two documents per product: the Search_Words title file and the DynamicHelp one.
            ' ReDim sets the upper bound to 2 × count, which is one slot more than the loop fills.
            iCounter = 2 * colKBProducts.Count
            ReDim objXmlDoc(iCounter)

            objWebInfo = New KB_Utilities.cWebInfo

            tmpColl = New Collection()
            strFileToCheck = "Search_Words\" & msKB_TITLE_FILE
            iIndex = 0
            For Each vProduct In colKBProducts
                objXmlDoc(iIndex) = New XmlDocument
                ' With XmlResolver set to Nothing, loading the document does not resolve external
                ' resources such as DTDs.
                objXmlDoc(iIndex).XmlResolver = Nothing
                sFilePath = KB_General.GNFormCompletePath(vProduct, strFileToCheck)

                If objWebInfo.CheckFileExists(sFilePath) = False Then
                    Err.Description = KB_General.GNGetResString(gERR_TITLE_FILE_NOT_EXIST)
                    Err.Description = Replace(Err.Description, gsSTRING_PLACE_HOLDER, vProduct, 1, -1, CompareMethod.Binary)
                    ' A missing main title file is reported for every product except My Favorites.
                    ' Hits of that product then fall back to the default titles.
                    If Not tmpColl Is Nothing And vProduct <> "My Favorites" Then tmpColl.Add(Err.Description)
                Else

                    Try
                        objXmlDoc(iIndex).Load(sFilePath)
                        nodeTitleLink = objXmlDoc(iIndex).SelectSingleNode(msFILE_TITLE_LINK_NODE)
                        ' Stored under the product name, which is the key GetFileInfo looks up. A
                        ' duplicate product name makes Add throw, and it is reported as a load
                        ' error.
                        mcolFileTitlesNode.Add(nodeTitleLink, vProduct)
                    Catch
                        Err.Description = KB_General.GNGetResString(gERR_LOADING_TITLE_FILE_OF_KB)
                        Err.Description = Replace(Err.Description, gsSTRING_PLACE_HOLDER, vProduct, 1, -1, CompareMethod.Binary)
                        If Not tmpColl Is Nothing Then tmpColl.Add(Err.Description)
                    End Try
                End If

                iIndex = iIndex + 1

                ' The DynamicHelp title file is optional; a missing file or a load failure
                ' produces no message.
                sFilePath = KB_General.GNFormCompletePath(vProduct, "DynamicHelp\" & strFileToCheck)
                objXmlDoc(iIndex) = New XmlDocument
                objXmlDoc(iIndex).XmlResolver = Nothing
                If objWebInfo.CheckFileExists(sFilePath) Then
                    Try
                        objXmlDoc(iIndex).Load(sFilePath)
                        nodeTitleLink = objXmlDoc(iIndex).SelectSingleNode(msFILE_TITLE_LINK_NODE)
                        ' Stored under the product name plus DynamicHelp, the key GetFileInfo uses
                        ' for its second lookup.
                        mcolFileTitlesNode.Add(nodeTitleLink, vProduct & "DynamicHelp")
                    Catch
                    End Try
                End If
                iIndex = iIndex + 1
            Next vProduct

            If Not tmpColl Is Nothing Then
                If tmpColl.Count > 0 Then
                    For Each vMessage In tmpColl
                        ' Messages are appended to KB_General.msError, which this function never
                        ' resets, and are shown together in one box.
                        KB_General.msError = KB_General.msError & vMessage & vbCrLf
                    Next vMessage
                    MessageBox.Show(KB_General.msError, KB_General.objResource.getString("str" & gIDS_KB_NAME), MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

        Catch exp As Exception
            KB_General.GNSaveErrorObject()
            KB_General.GNRestoreErrorObject()
            KB_General.GNShowErrorMessage(gERR_INIT_MEM_VARS, System.Reflection.MethodBase.GetCurrentMethod.Name, MsgBoxStyle.Exclamation)
            bRetVal = False
        End Try

        InitialLoad = bRetVal
    End Function

    ''' <summary>
    ''' Applies the name and size to the control and the list, and the name, size, bold and italic
    ''' settings to lblBoldFont. mfntBold then becomes a bold copy of the label font. Returns
    ''' Nothing.
    ''' </summary>
    Public Function ChangeFont(ByVal iSize As Integer, ByVal sFontName As String, ByVal blnBold As Boolean, ByVal blnItalic As Boolean) As Object
        Try

            Me.Font = FontChangeName(Me.Font, sFontName)
            Me.Font = FontChangeSize(Me.Font, iSize)

            With lblBoldFont
                .Font = FontChangeName(.Font, sFontName)
                .Font = FontChangeSize(.Font, iSize)
                .Font = FontChangeBold(.Font, blnBold)
                .Font = FontChangeItalic(.Font, blnItalic)
            End With


            mfntBold = lblBoldFont.Font
            With mfntBold
                mfntBold = FontChangeBold(mfntBold, True)
            End With


            lstResultView.Font = Me.Font


        Catch exp As Exception
            KB_General.GNShowErrorMessage(gERR_CHANGE_FONT, System.Reflection.MethodBase.GetCurrentMethod.Name, MsgBoxStyle.Exclamation)
        End Try
    End Function


    Public Function ChangeColor(ByVal iColor As Integer) As Object
        Try
            ' iColor is an OLE color value, which ColorTranslator.FromOle converts.
            Me.BackColor = System.Drawing.ColorTranslator.FromOle(iColor)
        Catch exp As Exception
            KB_General.GNShowErrorMessage(gERR_CHANGE_COLOR, System.Reflection.MethodBase.GetCurrentMethod.Name, MsgBoxStyle.Exclamation)
        End Try
    End Function

    Public Sub ClearItems()
        Try
            lstResultView.Items.Clear()
        Catch exp As Exception
            MessageBox.Show(exp.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub
    ''' <summary>
    ''' Selects the row after the first selected row, header rows included. With nothing selected,
    ''' SelectedItems(0) throws and a message box appears. Returns Nothing.
    ''' </summary>
    Public Function MoveNext()
        Try

            If (lstResultView.SelectedItems(0).Index < lstResultView.Items.Count - 1) Then


                lstResultView.Items.Item(lstResultView.SelectedItems(0).Index + 1).Selected = True

            End If

            lstResultView.Focus()
        Catch exp As Exception
            MsgBox(exp.Message, , System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try

    End Function
    Public Function MovePrevious()
        Try

            ' Moves up only from index 2 or higher, so it never selects row 0, which after
            ' grouping is the first area header.
            If (lstResultView.SelectedItems(0).Index >= 2) Then

                lstResultView.Items.Item(lstResultView.SelectedItems(0).Index - 1).Selected = True
            End If

            lstResultView.Focus()
        Catch exp As Exception
            MsgBox(exp.Message, , System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try

    End Function
#End Region


#End Region

    ''' <summary>
    ''' Raises evtResultItemSelected when a row is clicked.
    ''' </summary>
    Private Sub lstResultView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstResultView.Click
        Dim clsGeneral As KB_GeneralTasks.CTasks
        Dim bRetValue As Boolean
        Dim mptCursorPos As KB_WinAPI.POINTAPI
        Dim strValue As String

        Try
            clsGeneral = New KB_GeneralTasks.CTasks
            bRetValue = clsGeneral.checkKBSelectionExists(False)
            If bRetValue = False Then clsGeneral = Nothing

            If KB_WinAPI.GetCursorPos(mptCursorPos) <> 1 Then Exit Sub

            If KB_WinAPI.ScreenToClient(lstResultView.Handle.ToInt64, mptCursorPos) <> 1 Then Exit Sub

            ' Selected is a Boolean and is converted to the text True or False. With nothing
            ' selected, SelectedItems(0) throws, and the selection error is shown instead of the
            ' event being raised.
            strValue = lstResultView.SelectedItems(0).Selected

            If strValue = "" Then Exit Sub

            RaiseEvent evtResultItemSelected(Me, Nothing)
        Catch exp As Exception
            KB_General.GNShowErrorMessage(gERR_IDENTIFY_HIT_SEL_RESULT_PAGE, System.Reflection.MethodBase.GetCurrentMethod.Name, MsgBoxStyle.Exclamation)
        End Try

    End Sub

    Private Sub lstResultView_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lstResultView.KeyUp
        If e.KeyCode = Keys.Enter Then

            ' Enter passes the selected hit's full path, which is empty for a header row.
            RaiseEvent evtItemSelectedFromKeyboard(SelectedHitResult)

        End If
    End Sub


    Public Event evtResultItemClicked(ByVal Sender As Object, ByVal e As System.EventArgs)
    Public Event evtResultItemSelected(ByVal Sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Raised by the Help menu with the resolved topic path.
    ''' </summary>
    Public Event evtNavigateTo(ByVal Sender As Object, ByVal e As evtNavigateToEventArgs)
    Public Event evtItemSelectedFromKeyboard(ByVal spath As String)
    Public Event evtNewKBLinkAddedToFavorites(ByVal Sender As Object, ByVal e As System.EventArgs)


    ''' <summary>
    ''' Expands the category's book entries into "product\folder\file" strings. An XML page list
    ''' contributes every HFile element, skipping duplicates, and any other book contributes its
    ''' book file. The result ends with an empty slot. On error it returns Nothing, and
    ''' GroupResult's Array.IndexOf call on Nothing then throws into GroupResult's own handler.
    ''' </summary>
    Private Function GetAllBookFiles(ByVal strCategoryName As String) As String()

        Dim vTempArray() As String
        Dim iNode As Integer
        Dim iIndex As Integer
        Dim objRegistry As KB_Utilities.CRegistry
        Dim xmlDoc As System.Xml.XmlDocument
        Dim nodelist As XmlNodeList
        Dim strBookFiles() As String
        Dim strBookPath As String
        Dim vTempArray1() As String
        Dim strBookFolder As String, strProduct As String, strFileNameExt As String
        Try
            strBookFiles = GetCategoryRelatedBookAcro(strCategoryName)
            objRegistry = New KB_Utilities.CRegistry

            ReDim vTempArray1(0)
            For iIndex = 0 To UBound(strBookFiles)
                If strBookFiles(iIndex) <> vbNullString Then
                    ' Index 0 is the product and index 1 is the book folder.
                    strBookFolder = strBookFiles(iIndex).Split("\"c).GetValue(1)
                    strProduct = strBookFiles(iIndex).Split("\"c).GetValue(0)
                    ' Index 3 is the type set by GetCategoryRelatedBookAcro: ".XML" or the book
                    ' file's extension.
                    strFileNameExt = CStr(strBookFiles(iIndex).Split("\"c).GetValue(3))
                    ' The page-list path is the value returned by GetKBServer joined directly with
                    ' Docs\product\folder\file.
                    strBookPath = objRegistry.GetKBServer & "Docs\" & strProduct & "\" & strBookFolder & "\" & strBookFiles(iIndex).Split("\"c).GetValue(2)

                    If StrComp(UCase(strFileNameExt), ".XML") = 0 Then
                        ' A listed XML file that is missing on the server adds nothing.
                        If IO.File.Exists(strBookPath) Then
                            xmlDoc = New XmlDocument
                            xmlDoc.XmlResolver = Nothing
                            xmlDoc.Load(strBookPath)
                            If Not xmlDoc Is Nothing Then
                                nodelist = xmlDoc.GetElementsByTagName("HFile")
                                For iNode = 0 To nodelist.Count - 1
                                    ' The duplicate check is a linear search over the entries
                                    ' gathered so far.
                                    If Array.IndexOf(vTempArray1, strProduct & "\" & strBookFolder & "\" & nodelist(iNode).InnerText) = -1 Then
                                        vTempArray1(UBound(vTempArray1)) = strProduct & "\" & strBookFolder & "\" & nodelist(iNode).InnerText
                                        ReDim Preserve vTempArray1(UBound(vTempArray1) + 1)
                                    End If
                                Next
                            End If
                        End If
                    Else
                        vTempArray1(UBound(vTempArray1)) = strProduct & "\" & strBookFolder & "\" & strBookFiles(iIndex).Split("\"c).GetValue(2)
                        ReDim Preserve vTempArray1(UBound(vTempArray1) + 1)
                    End If
                End If
            Next
            GetAllBookFiles = vTempArray1
        Catch exp As Exception
            MessageBox.Show(exp.Message, "CHitListView" & System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists the books of a category across all available products except My Favorites, reading
    ''' each product's KB_TOC.xml from the server. Each entry has the form
    ''' "product\folder\file\type". The type is ".XML" when a Book_&lt;Acro&gt;.xml page list exists
    ''' in the book folder, and otherwise the extension of Book_File. The array ends with an empty
    ''' slot.
    ''' </summary>
    Private Function GetCategoryRelatedBookAcro(ByVal strCategoryName As String) As String()

        Dim objRegistry As KB_Utilities.CRegistry
        Dim xmlDoc As System.Xml.XmlDocument
        Dim iCount As Integer, iIndex1 As Integer
        Dim iIndex As Integer
        Dim booleanBookCat As Boolean, strBookPageList As String
        Dim nodelist As XmlNodeList
        Dim nodeBookCategories As XmlNode
        Dim nodeCategories As XmlNodeList
        Dim objCollection As Collection
        Dim objKBContentRepositories As KB_Utilities.CKBContentRepositories
        Dim strFilePath As String, vTempArray() As String, strTempType As String
        Try
            ReDim vTempArray(0)

            objRegistry = New KB_Utilities.CRegistry
            xmlDoc = New XmlDocument
            xmlDoc.XmlResolver = Nothing
            objKBContentRepositories = New KB_Utilities.CKBContentRepositories
            objCollection = objKBContentRepositories.GetAvailableProducts()

            For iIndex1 = 1 To objCollection.Count
                If objCollection.Item(iIndex1) <> "My Favorites" Then
                    strFilePath = objRegistry.GetKBServer & "Docs\" & objCollection.Item(iIndex1) & "\KB_TOC.xml"

                    ' A failure such as a missing TOC file or a missing child node shows a
                    ' message, and the function returns the entries gathered so far.
                    xmlDoc.Load(strFilePath)
                    If Not xmlDoc Is Nothing Then
                        nodelist = xmlDoc.SelectNodes("KB_Master/KB_Books/Book")
                        For iCount = 0 To nodelist.Count - 1
                            booleanBookCat = False

                            nodeBookCategories = nodelist(iCount).SelectSingleNode("Book_Categories")
                            ' A book with a blank Book_Categories node matches "Other Category" in
                            ' any letter case and nothing else. Otherwise, named categories match
                            ' case-sensitively after trimming, and "All" matches only books that
                            ' list at least one Book_Category.
                            If Trim(nodeBookCategories.InnerText) = vbNullString And StrComp(strCategoryName, msOTHER_CATEGORY, CompareMethod.Text) = 0 Then
                                booleanBookCat = True
                            Else
                                nodeCategories = nodelist(iCount).SelectNodes("Book_Categories/Book_Category")
                                If Not nodeCategories Is Nothing Then
                                    For iIndex = 0 To nodeCategories.Count - 1
                                        If StrComp(Trim(nodeCategories(iIndex).InnerText), strCategoryName) = 0 Or StrComp(strCategoryName, "All") = 0 Then
                                            booleanBookCat = True
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                            If booleanBookCat = True Then
                                strBookPageList = objRegistry.GetKBServer & "Docs\" & objCollection.Item(iIndex1) & "\" & nodelist(iCount).SelectSingleNode("Book_Folder").InnerText & "\Book_" & nodelist(iCount).SelectSingleNode("Book_Acro").InnerText & ".xml"
                                If IO.File.Exists(strBookPageList) Then
                                    strTempType = ".XML"
                                    vTempArray(UBound(vTempArray)) = objCollection.Item(iIndex1) & "\" & nodelist(iCount).SelectSingleNode("Book_Folder").InnerText & "\Book_" & nodelist(iCount).SelectSingleNode("Book_Acro").InnerText & ".xml\" & strTempType
                                    ReDim Preserve vTempArray(UBound(vTempArray) + 1)
                                Else
                                    strTempType = nodelist(iCount).SelectSingleNode("Book_File").InnerText
                                    ' The extension is taken from the last dot, so "guide.pdf"
                                    ' gives ".pdf". A name without a dot makes Mid start at 0,
                                    ' which throws and ends the scan through the Catch.
                                    strTempType = Mid(strTempType, InStrRev(strTempType, ".", -1, CompareMethod.Text))
                                    vTempArray(UBound(vTempArray)) = objCollection.Item(iIndex1) & "\" & nodelist(iCount).SelectSingleNode("Book_Folder").InnerText & "\" & nodelist(iCount).SelectSingleNode("Book_File").InnerText & "\" & strTempType
                                    ReDim Preserve vTempArray(UBound(vTempArray) + 1)
                                End If
                            End If
                        Next
                    End If
                End If
            Next iIndex1
        Catch exp As Exception
            MessageBox.Show(exp.Message, "CHitListView" & System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
        Return vTempArray
    End Function

    ''' <summary>
    ''' Progress event data: the status text and the progress value.
    ''' </summary>
    Public NotInheritable Class evtSearchStatusEventArgs
        Inherits System.EventArgs

        Public sStatusText As String
        Public lngPerDone As Integer

        Public Sub New(ByVal sStatusText As String, ByVal lngPerDone As Integer)
            MyBase.New()
            Me.sStatusText = sStatusText
            Me.lngPerDone = lngPerDone
        End Sub
    End Class

    ''' <summary>
    ''' Carries the path that the host should navigate to for evtNavigateTo.
    ''' </summary>
    Public NotInheritable Class evtNavigateToEventArgs
        Inherits System.EventArgs

        Public sPath As String

        Public Sub New(ByVal sPath As String)
            MyBase.New()
            Me.sPath = sPath
        End Sub
    End Class

End Class
