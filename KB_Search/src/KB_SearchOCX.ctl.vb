' Provides a knowledge-base search pane: a search combo with keyword autocompletion, a category
' combo, an optional advanced page of match-case and multi-word options, a hit list and a status
' line with a progress bar. Settings are read from the registry into the fields by
' ReadAllFromRegistry and applied through the public properties. Each setter writes changes back
' to the registry and brings the matching controls into line. cmdSearch_Click turns the chosen
' options into a KB_SearchManager flag, runs the search, fills CHitListView1 and keeps the
' searched words; opening a hit then sends the host's browser, given through WebBrowserControl, to
' the file through NavigateToPath and highlights the words. Status events from the search manager
' move the progress bar and let Escape cancel, and previous search words are kept in an XML file
' in the documents folder and reloaded into the drop-down whenever the control is entered.
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Imports KB_Utilities

Partial Public Class KB_SearchOCX
    Inherits System.Windows.Forms.UserControl

#Region "General Declaration"
    ''' <summary>
    ''' Default frame name put into msTargetFrame by UserControl_Initialize; NavigateToPath only
    ''' navigates when the browser document holds a FRAME element of this name, compared without
    ''' regard to case.
    ''' </summary>
    Private Const msFRAME_CONTENTS As String = "FRAME_CONTENTS"
    Private Const gHKEY_CURRENT_USER As Integer = -2147483647

    ''' <summary>
    ''' OLE value of red that SetInvalidColor gives the combo text; it is also compared with the
    ''' combo's back colour so the text never takes the same colour as its background.
    ''' </summary>
    Private miINV_KEYWORD_COLOR As Integer = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red)
    ''' <summary>
    ''' Read from the machine's LogPixels value when the instance is built, so
    ''' UserControl_Initialize lays out with this reading; the constructor replaces it with
    ''' CRegistry.GetCurrentDPIValue only after that layout has been done.
    ''' </summary>
    Public mintDPIValue As Integer = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\FontDPI").GetValue("LogPixels")
    ''' <summary>
    ''' Holds the resize flags of each registered child, the minimum size and the last client size;
    ''' AdjustControls returns at once while this is Nothing.
    ''' </summary>
    Private mobjResizeCtl As CResizeControls
    ''' <summary>
    ''' Backing fields of the public properties below; ReadAllFromRegistry fills them, and each
    ''' setter saves a changed value to the registry.
    ''' </summary>
    Private mbShowAdvancedPage As Boolean
    Private mbMatchCase As Boolean
    Private mbExactPhrase As Boolean
    Private meMWSOption As enumMultiWordSearchOption
    Private mbShowHitResultByRelease As Boolean
    Private miHitColor As Integer
    ''' <summary>
    ''' Holds the value after GNGetWebHiddenArea has normalised it in the HideAreas setter; every
    ''' search hands it to the search manager.
    ''' </summary>
    Private msHideAreas As String
    Private mbShowResultGrid As Boolean
    Private mbShowKeywordIndexGrid As Boolean
    ''' <summary>
    ''' Created on the first search and reused afterwards; WithEvents lets its evtSearchStatus drive
    ''' the progress bar and the Escape check while a search runs.
    ''' </summary>
    Private WithEvents mobjSearchManager As KB_SearchManager
    ''' <summary>
    ''' Words of the last search that was not stopped, split on spaces by GNGetWordsArray; a copy
    ''' goes to CHitHighlight each time a page is highlighted.
    ''' </summary>
    Private marrsSearchedStrings() As String
    ''' <summary>
    ''' Text of the last search that was not stopped, quotes included; the exact-phrase highlight
    ''' uses it with the quotes trimmed off.
    ''' </summary>
    Private msSearchedString As String
    ''' <summary>
    ''' Late-bound browser object from the host, so Navigate2 and Document.All are resolved at run
    ''' time; while it is Nothing, NavigateToPath raises an error instead of navigating.
    ''' </summary>
    Private mobjWebBrowser As Object
    ''' <summary>
    ''' Set by NavigateToPath just before it navigates, and cleared after highlighting or on an
    ''' error; mobjWebBrowserCtl_DocumentComplete highlights only while it is True.
    ''' </summary>
    Private mbNavigated As Boolean
    ''' <summary>
    ''' Frame name for Navigate2. An empty value makes NavigateToPath skip the frame lookup and
    ''' navigate the whole browser, and initiateSearch sets it empty.
    ''' </summary>
    Private msTargetFrame As String
    ''' <summary>
    ''' Last result of kwvKeywords.SetSearchString; ChangeColor uses it to paint the combo text
    ''' again after the colours change.
    ''' </summary>
    Private mbInvalidKeyword As Boolean
    ''' <summary>
    ''' Set when the user types the second double quote and confirms; the next search is then run as
    ''' a literal search whatever else is chosen, and the flag is cleared.
    ''' </summary>
    Private mbForceExact As Boolean
    ''' <summary>
    ''' Gate for ComboSearch_TextChanged; cmdSearch_Click clears it while it puts the searched text
    ''' back, so the status line keeps the hit count instead of returning to the ready text.
    ''' </summary>
    Private mbUpdateProgressBar As Boolean
    ''' <summary>
    ''' Key of the last KeyDown in the search combo; SelectKeyword leaves the selection alone when
    ''' this is Backspace or Delete.
    ''' </summary>
    Private miKeyValue As Integer
    ''' <summary>
    ''' Path of the knowledge-base Word document most recently copied to the temp folder for
    ''' highlighting; the copy, not this file, is opened.
    ''' </summary>
    Public Shared mstrFilePath As String
    ''' <summary>
    ''' Index of the result row last opened; each search resets it to -1, so the first click on any
    ''' row opens it, and clicking that same row again does nothing.
    ''' </summary>
    Public Shared mlngPrevIndex As Long

    ''' <summary>
    ''' Stored in the registry as its integer value through MultiWordSearch; the setter turns any
    ''' value other than these four into mwsFindAll.
    ''' </summary>
    Public Enum enumMultiWordSearchOption As Integer
        mwsFindAll = 0
        mwsFindAny = 1
        mwsPartial = 2
        mwsExactPhrase = 4
    End Enum
#End Region

#Region "Events"
    ''' <summary>
    ''' Events for the host: a favourites notice passed on from the hit list, a selected result
    ''' after a local page has been highlighted, a navigation request with path and bookmark when
    ''' not run under the Windows parent, and a sync request carrying a KB link.
    ''' </summary>
    Public Event evtNewKBLinkAddedToFavorites(ByVal Sender As Object, ByVal e As System.EventArgs)
    Public Event evtResultItemSelected(ByVal Sender As Object, ByVal e As System.EventArgs)
    Public Event navigatepage(ByVal spath As String, ByVal sbookmark As String)
    Public Event evtSyncWithContentsTree(ByVal Sender As Object, ByVal strLink As String)
#End Region

    ''' <summary>
    ''' Field initialisers, including the DPI registry read, run before this body;
    ''' InitializeComponent must create the children before UserControl_Initialize registers them
    ''' with the resize helper and loads their captions.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' no DPI value found in the registry, assume the standard one
        If mintDPIValue = vbNullString Then
            mintDPIValue = giSTANDARD_DPI_VALUE
        End If
        'This call is required by the Windows Control Form Designer.
        InitializeComponent()
        UserControl_Initialize()
        Dim objReg As KB_Utilities.CRegistry
        objReg = New KB_Utilities.CRegistry
        mintDPIValue = objReg.GetCurrentDPIValue()
    End Sub

    ''' <summary>
    ''' Shared, so the resources can be set up through SetResource before any instance exists.
    ''' </summary>
    Public Shared Sub RegisterClass()
        SetResource()
    End Sub

#Region "Private Method for Control Event"
    ''' <summary>
    ''' Status from the hit list while it fills goes through the search-manager status handler, so
    ''' the progress bar and the Escape check also work while results are added; the label is then
    ''' brought in front of the list.
    ''' </summary>
    Private Sub CHitListView1_evtSearchStatus(ByVal Sender As Object, ByVal e As CHitListView.evtSearchStatusEventArgs) Handles CHitListView1.evtSearchStatus
        Call mobjSearchManager_evtSearchStatus(e.sStatusText, e.lngPerDone)
        lblProgressBar.Visible = True
        lblProgressBar.BringToFront()
    End Sub

    ''' <summary>
    ''' This label is only visible while the advanced page is shown, so the toggle here goes back to
    ''' the basic page, and the button gets the same tooltip KB_SearchOCX_Load sets when the
    ''' advanced page is not offered.
    ''' </summary>
    Private Sub lblBasicSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblBasicSearch.Click
        Try
            ' Directly shown advanced search page
            ShowAdvancedPage = Not ShowAdvancedPage
            ToolTip1.SetToolTip(btnSearch, KB_General.objResource.getString("str" & gID_SEARCH_FOR_ANY))
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    Private Sub optExact_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optExact.CheckedChanged
        ' Static locals keep their values between calls, so the two installation checks are made
        ' only the first time the exact-phrase option is checked, and their results are reused
        ' after that.
        Static bMessageShownOnce As Boolean
        Static bAdobeReaderInstalled As Boolean
        Static bCheckifwordInstalled As Boolean

        Try
            ' Unchecking raises this event as well; only the checked state shows a prompt.
            If eventSender.Checked Then
                Dim objWordRetriever As New KB_WordRetriever.clsWordRetriever

                If Not bMessageShownOnce Then
                    bMessageShownOnce = True

                    bAdobeReaderInstalled = KB_General.CheckAdobeWriterInstalled()
                    bCheckifwordInstalled = objWordRetriever.bCheckifwordInstalled()
                End If
                Dim i As MsgBoxResult
                ' One of four prompts is chosen by installation state: neither program found, only
                ' the writer missing, only Word missing, or both present, in which case the user
                ' is told the search may take a long time.
                If Not bAdobeReaderInstalled And Not bCheckifwordInstalled Then

                    i = MsgBox(KB_General.objResource.getString("str" & gIDS_EXACTPHRASE_ACROWRITER_WORD), vbOKCancel, KB_General.objResource.getString("str" & gIDS_KB_NAME))

                ElseIf Not bAdobeReaderInstalled Then
                    i = MsgBox(KB_General.objResource.getString("str" & gIDS_EXACTPHRASE_ACROWRITER1) & vbNewLine & KB_General.objResource.getString("str" & gIDS_EXACTPHRASE_ACROWRITER2), vbOKCancel, KB_General.objResource.getString("str" & gIDS_KB_NAME))

                ElseIf Not bCheckifwordInstalled Then
                    i = MsgBox(KB_General.objResource.getString("str" & gIDS_EXACTPHRASE_WORD), vbOKCancel, KB_General.objResource.getString("str" & gIDS_KB_NAME))

                Else
                    i = MsgBox(KB_General.objResource.getString("str" & gIDS_EXACTPHRASE_LONGTIME), vbOKCancel, KB_General.objResource.getString("str" & gIDS_KB_NAME))

                End If

                ' Cancel moves back to Find All, which raises optFindAll_CheckedChanged and so
                ' runs UpdateMWS; the call below then reads whichever button is checked by that
                ' point.
                If i = vbCancel Then
                    optFindAll.Checked = True
                End If

                UpdateMWS()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Runs UpdateMWS on check and on uncheck alike; on uncheck, UpdateMWS maps whichever button is
    ''' checked now.
    ''' </summary>
    Private Sub optPartial_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optPartial.CheckedChanged
        Try
            UpdateMWS()
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    Private Sub ComboSearch_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles ComboSearch.KeyUp
        Dim KeyCode As Integer = eventArgs.KeyCode
        ' Dividing KeyData by &H10000 leaves the modifier bits, so 1 means Shift held with no Ctrl
        ' or Alt, and Shift with the quote key types a double quote.
        Dim Shift As Integer = eventArgs.KeyData \ &H10000
        Static iQuoteCount As Integer
        Dim iResult As MsgBoxResult

        Try
            ' a second double quote typed forces an exact phrase search
            If KeyCode = System.Windows.Forms.Keys.OemQuotes And Shift = 1 Then
                ' The count lives across keystrokes and across searches and resets only when it
                ' reaches two; typing "pump trip" with both quotes reaches two on the closing
                ' quote and shows the prompt.
                iQuoteCount = iQuoteCount + 1
                If iQuoteCount = 2 Then
                    iResult = MsgBox(KB_General.objResource.getString("str" & gIDS_EXACTPHRASE_LONGTIME), vbOKCancel, KB_General.objResource.getString("str" & gIDS_KB_NAME))
                    ' Only OK arms the forced literal search, which cmdSearch_Click uses once and
                    ' then clears.
                    If iResult = MsgBoxResult.Ok Then mbForceExact = True
                    iQuoteCount = 0
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UserControl_Initialize()
        ' Errors in this first block and in the resize setup are skipped by Resume Next; errors
        ' from the captions onward show a message and then go on with the next line.
        On Error GoTo Err_Handler

        mobjResizeCtl = New CResizeControls
        msTargetFrame = msFRAME_CONTENTS
        mbInvalidKeyword = False
        msSearchedString = vbNullString
        On Error GoTo Err_Handler1
        If Not mobjResizeCtl Is Nothing Then
            If mobjResizeCtl.bInitObjects() Then
                mobjResizeCtl.bSetControlInfo(Me.lblSearchResults.Name, CResizeControls.enumResizeConstants.ANCHORE_LEFT)
                mobjResizeCtl.bSetControlInfo(Me.ComboSearch.Name, CResizeControls.enumResizeConstants.RESIZE_HOR)
                mobjResizeCtl.bSetControlInfo(Me.ComboSearchCategory.Name, CResizeControls.enumResizeConstants.RESIZE_HOR)
                mobjResizeCtl.bSetControlInfo(Me.btnSearch.Name, CResizeControls.enumResizeConstants.ANCHORE_RIGHT)
                mobjResizeCtl.bSetControlInfo(Me.picHolder.Name, CResizeControls.enumResizeConstants.RESIZE_HOR)
                mobjResizeCtl.bSetControlInfo(Me.panSearch.Name, CResizeControls.enumResizeConstants.RESIZE_HOR)
                mobjResizeCtl.bSetControlInfo(Me.CHitListView1.Name, CResizeControls.enumResizeConstants.RESIZE_BOTH)
                mobjResizeCtl.bSetControlInfo(Me.kwvKeywords.Name, CResizeControls.enumResizeConstants.RESIZE_HOR)
                mobjResizeCtl.bSetControlInfo(Me.fraMWS.Name, CResizeControls.enumResizeConstants.ANCHORE_LEFT)
                mobjResizeCtl.bSetControlInfo(Me.chkMatchCase.Name, CResizeControls.enumResizeConstants.RESIZE_HOR + CResizeControls.enumResizeConstants.ANCHORE_RIGHT)
                mobjResizeCtl.bSetControlInfo(Me.lblProgressBar.Name, CResizeControls.enumResizeConstants.RESIZE_HOR)
                mobjResizeCtl.bSetControlInfo(Me.ProgressBar1.Name, CResizeControls.enumResizeConstants.RESIZE_HOR)
                ' the initial width depends on the screen DPI
                If mintDPIValue <> giSTANDARD_DPI_VALUE Then
                    Dim iDPIDifference As Integer
                    iDPIDifference = mintDPIValue - giSTANDARD_DPI_VALUE + 5
                    mobjResizeCtl.SetInitialSize(Me.btnSearch.Left + Me.btnSearch.Width + (iDPIDifference * 4), Me.ProgressBar1.Top + Me.ProgressBar1.Height)

                Else
                    mobjResizeCtl.SetInitialSize(Me.btnSearch.Left + Me.btnSearch.Width + 30, Me.ProgressBar1.Top + Me.ProgressBar1.Height)
                End If
            End If
        End If

        On Error GoTo Err_Handler2
        btnSearch.Text = GNGetResString(gIDS_SEARCH) 'Load resource string from resource file.
        ' The search button starts disabled; typing text, changing an option, toggling match case
        ' or changing the category with text present enables it.
        btnSearch.Enabled = False
        chkMatchCase.Text = GNGetResString(gIDS_MATCHCASE)
        fraMWS.Text = GNGetResString(gIDS_MWS)
        optFindAll.Text = GNGetResString(gIDS_FINDALL)
        optFindAny.Text = GNGetResString(gIDS_FINDANY)
        optExact.Text = GNGetResString(gIDS_EXACTPHRASE)
        optPartial.Text = GNGetResString(gIDS_PARTIALWORDSEARCH)
        lblBasicSearch.Text = objResource.getString("str" & gIDS_BASIC_SEARCH_NAME)
        lblAdvancedSearch.Text = objResource.getString("str" & gIDS_ADVANCED_SEARCH_NAME)

        ' Defaults used before the registry is read: Find All, result grid shown, keyword grid
        ' shown, progress bar hidden and the status label showing the ready text.
        meMWSOption = enumMultiWordSearchOption.mwsFindAll
        mbShowResultGrid = True
        mbShowKeywordIndexGrid = True
        ProgressBar1.Maximum = 100
        ProgressBar1.Value = 0
        lblProgressBar.Text = GNGetResString(gIDS_READY)
        ProgressBar1.Visible = False
        lblProgressBar.Visible = True
        Exit Sub

Err_Handler:
        Resume Next
Err_Handler1:
        Resume Next
Err_Handler2:
        GNShowErrorMessage(gERR_INIT_SEARCH_OCX, "KB_Search Initialize", vbInformation)
        Resume Next
    End Sub

    ''' <summary>
    ''' Moves registered children by how much the client size changed since the previous call;
    ''' widening from 300 to 340 gives a delta of 40, so a RESIZE_HOR child grows 40 pixels and an
    ''' ANCHORE_RIGHT child moves 40 to the right.
    ''' </summary>
    Private Sub AdjustControls(ByVal iCtlWidth As Integer, ByVal iCtlHeight As Integer)
        On Error GoTo Err_Handler

        Dim sKey As String
        Dim lCtlFlags As Integer
        Dim lCtlLeft As Integer, lCtlTop As Integer
        Dim lCtlWidth As Integer, lCtlHeight As Integer
        Dim lDeltaX As Integer, lDeltaY As Integer
        Dim objCtl As Control
        Dim iMargin As Integer

        ' Before UserControl_Initialize has created the helper there is nothing to lay out.
        If mobjResizeCtl Is Nothing Then Exit Sub

        iMargin = 3

        ' Set the minimum size of this control
        If mobjResizeCtl.MinWidth <> 0 Then
            If iCtlWidth < mobjResizeCtl.MinWidth Then
                ' Too narrow
                iCtlWidth = mobjResizeCtl.MinWidth
            End If
        End If
        If mobjResizeCtl.MinHeight <> 0 Then
            If iCtlHeight < mobjResizeCtl.MinHeight Then
                ' Too short
                iCtlHeight = mobjResizeCtl.MinHeight
            End If
        End If

        lDeltaX = iCtlWidth - mobjResizeCtl.PrevCX
        lDeltaY = iCtlHeight - mobjResizeCtl.PrevCY

        ' A previous width of zero means no size has been stored yet, so the first call only
        ' records the size and moves nothing.
        If mobjResizeCtl.PrevCX = 0 Then
            ' Just initializing.
        ElseIf lDeltaX = 0 And lDeltaY = 0 Then
            ' Nothing changed.
        Else
            ' The resize helper is looked up with Name plus Tag; a result of -1 means the child
            ' was never registered and is left as it is.
            For Each objCtl In Controls
                ' Look up the info about the control
                sKey = objCtl.Name & objCtl.Tag
                ' Should we act on this control?
                lCtlFlags = mobjResizeCtl.Item(sKey)
                If lCtlFlags <> -1 Then
                    ' Get its current dimensions
                    lCtlLeft = objCtl.Left
                    lCtlWidth = objCtl.Width
                    lCtlTop = objCtl.Top
                    lCtlHeight = objCtl.Height
                    ' Does it change with size?
                    If lCtlFlags And CResizeControls.enumResizeConstants.RESIZE_HOR Then
                        lCtlWidth = lCtlWidth + lDeltaX
                    End If
                    If lCtlFlags And CResizeControls.enumResizeConstants.ANCHORE_RIGHT Then
                        lCtlLeft = lCtlLeft + lDeltaX
                    End If
                    If lCtlFlags And CResizeControls.enumResizeConstants.RESIZE_VER Then
                        lCtlHeight = lCtlHeight + lDeltaY
                    End If
                    If lCtlFlags And CResizeControls.enumResizeConstants.ANCHORE_BOTTOM Then
                        lCtlTop = lCtlTop + lDeltaY
                    End If
                    ' The centred position is worked out from the width of the form that holds
                    ' this control, not from this control.
                    If lCtlFlags And CResizeControls.enumResizeConstants.CENTER_HORIZONTAL Then
                        ' If the ctl is hard left-right centered, it
                        ' does not change its margins.
                        If Not objCtl.FindForm Is Nothing Then
                            lCtlLeft = (objCtl.FindForm.Width - lCtlWidth) \ 2
                        End If
                    End If

                    ' Position the control
                    objCtl.Left = lCtlLeft
                    objCtl.Width = lCtlWidth
                    objCtl.Top = lCtlTop
                    objCtl.Height = lCtlHeight

                End If
            Next
            ' After the generic pass, both combos are sized again from the search button's left
            ' edge with a 35 pixel gap, and the option frame is made to reach the combo's right
            ' edge.
            ComboSearchCategory.Width = btnSearch.Left - 35
            ComboSearch.Width = btnSearch.Left - 35
            fraMWS.Width = ComboSearch.Left + ComboSearch.Width

        End If

        ' calculate the height of progress bar and Hit list view group
        lCtlHeight = Me.Height - ProgressBar1.Height - CHitListView1.Top - iMargin

        ' The status area sits 40 pixels above the bottom and the hit list ends 70 pixels above
        ' it; these run on every call, including the first one, which moves no child.
        ProgressBar1.Top = Me.Height - 40
        lblProgressBar.Top = Me.Height - 40
        ProgressBar1.Left = 3
        lblProgressBar.Left = 3
        CHitListView1.Height = Me.Height - CHitListView1.Top - 70
        ProgressBar1.Width = Me.Width - 3

        ' keep the status bar usable when the control is shrunk
        lblProgressBar.Width = Me.Width - 3
        If lCtlHeight <= 0 Then lCtlHeight = 1
        ' When the status row would fall within 60 pixels of the hit list top, both status
        ' controls are hidden and the list gets the space down to 30 pixels from the bottom; for
        ' example, a height of 200 with the list at 120 puts the bar at 160, which is under 180,
        ' so the list becomes 50 high.
        If ProgressBar1.Top < CHitListView1.Top + 60 Then
            ProgressBar1.Visible = False
            lblProgressBar.Visible = False
            CHitListView1.Height = Me.Height - CHitListView1.Top - 30

        Else
            ProgressBar1.Visible = True
            lblProgressBar.Visible = True
        End If

        ' Save the current size for next time.
        mobjResizeCtl.PrevCX = iCtlWidth
        mobjResizeCtl.PrevCY = iCtlHeight
        ' Column 1 of the result list takes the list width less column 2 and 5 pixels.
        CHitListView1.lstResultView.Columns(1).Width = CHitListView1.lstResultView.Width - CHitListView1.lstResultView.Columns(2).Width - 5
        Exit Sub

' Each error is cleared and skipped, so one child that fails to move does not stop the others.
Err_Handler:
        Err.Clear()
        Resume Next
    End Sub

    ''' <summary>
    ''' Does nothing in the designer. The status text and progress value are saved, the loading text
    ''' is shown while the keyword view loads and the hit list is cleared and reloaded, and then
    ''' both are put back, leaving the bar visible and the label hidden.
    ''' </summary>
    Public Sub LoadKeywords()
        Try
            If Not Me.DesignMode Then
                lblSearch.Text = objResource.getString("str134")
                lblTerms.Text = objResource.getString("str135")
                Me.CKeywordsView1.Index.Text = objResource.getString("str136")
                lblSearchResults.Text = objResource.getString("str137")

                Dim sSaveProgressMessage As String
                Dim iSaveProgressValue As Integer
                sSaveProgressMessage = lblProgressBar.Text
                iSaveProgressValue = ProgressBar1.Value
                lblProgressBar.Text = GNGetResString(gIDS_LOADINGKEYWORDS)
                lblProgressBar.Visible = True
                ProgressBar1.Visible = False
                ProgressBar1.Value = 0
                kwvKeywords.LoadKeywords()
                CHitListView1.ClearItems()
                CHitListView1.InitialLoad()

                lblProgressBar.Text = sSaveProgressMessage
                ProgressBar1.Value = iSaveProgressValue
                ProgressBar1.Visible = True
                lblProgressBar.Visible = False
            End If
        Catch ex As Exception
            GNShowErrorMessage(gERR_INIT_SEARCH_OCX, System.Reflection.MethodBase.GetCurrentMethod.Name, vbExclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Sends each field through its property setter so the option buttons, check box, page layout
    ''' and result grid match the fields; the values equal the fields, so the setters that compare
    ''' save nothing.
    ''' </summary>
    Private Sub UserControl_InitProperties()
        Try
            ShowAdvancedPage = mbShowAdvancedPage
            MatchCase = mbMatchCase
            ExactPhrase = mbExactPhrase
            MultiWordSearch = meMWSOption
            ShowResultGrid = mbShowResultGrid
            btnSearch.Enabled = False
        Catch ex As Exception
            GNShowErrorMessage(gERR_INIT_SEARCH_OCX_PROP, System.Reflection.MethodBase.GetCurrentMethod.Name, vbInformation)
        End Try
    End Sub

    ''' <summary>
    ''' Lays out the results by hand for the chosen page and gives the hit list the height that
    ''' remains; for example, a height of 400 with a 20 pixel progress bar and the list at 100
    ''' leaves 400 - 20 - 100 - 24 = 256, and a negative result is raised to 1.
    ''' </summary>
    Private Sub HideShowAdvancedPage()
        Try
            Dim iHitListHeight As Integer
            Dim iMargin As Integer
            iMargin = 6

            ' the search results are positioned by hand since anchoring them
            ' to the advanced search page hides them

            picHolder.Visible = mbShowAdvancedPage
            If Not mbShowAdvancedPage Then
                ' On the basic page the results follow the search panel with gaps of half the
                ' margin, 3 pixels each.
                lblSearchResults.Top = panSearch.Top + panSearch.Height + iMargin / 2
                CHitListView1.Top = lblSearchResults.Top + lblSearchResults.Height + iMargin / 2
                'Set the height of the Listview
                iHitListHeight = Me.Height - ProgressBar1.Height - CHitListView1.Top - 4 * iMargin
                If iHitListHeight <= 0 Then
                    iHitListHeight = 1
                End If
                CHitListView1.Height = iHitListHeight
                ProgressBar1.Top = Me.Height - 40
                lblAdvancedSearch.Visible = True
                lblBasicSearch.Visible = False
            Else
                ' On the advanced page the option holder goes under both combos with 12 pixels
                ' between, and the results follow it.
                picHolder.Top = ComboSearch.Top + ComboSearch.Height + ComboSearchCategory.Height + 2 * iMargin
                lblSearchResults.Top = picHolder.Top + picHolder.Height + iMargin
                CHitListView1.Top = lblSearchResults.Top + lblSearchResults.Height
                iHitListHeight = Me.Height - ProgressBar1.Height - CHitListView1.Top - 4 * iMargin
                If iHitListHeight <= 0 Then
                    iHitListHeight = 1
                End If
                CHitListView1.Height = iHitListHeight
                ProgressBar1.Top = Me.Height - 40
                lblAdvancedSearch.Visible = False
                lblBasicSearch.Visible = True
            End If
        Catch ex As Exception
            GNShowErrorMessage(gERR_HIDE_SHOW_ADV_PAGE, System.Reflection.MethodBase.GetCurrentMethod.Name, vbInformation)
        End Try
    End Sub

    ''' <summary>
    ''' Each value is taken from the registry read when that read succeeds, and otherwise falls back
    ''' to a default: false for the flags, an empty hide list, red for the hit colour, a visible
    ''' result grid, a hidden keyword grid and Find All; the exact-phrase flag is not among them.
    ''' </summary>
    Private Sub ReadAllFromRegistry()
        Dim vTmp As Object
        Try
            mbShowAdvancedPage = IIf(GNbReadRegistry(gsPROP_SHOWADVPAGE, vTmp), vTmp, False)
            mbMatchCase = IIf(GNbReadRegistry(gsPROP_MATCHCASE, vTmp), vTmp, False)
            mbShowHitResultByRelease = IIf(GNbReadRegistry(gsPROP_SHOWHITRESBYREL, vTmp), vTmp, False)
            msHideAreas = IIf(GNbReadRegistry(gsPROP_HIDEAREAS, vTmp), vTmp, "")
            miHitColor = IIf(GNbReadRegistry(gsPROP_HITHIGHLIGHTCOLOR, vTmp), vTmp, System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red))
            mbShowResultGrid = IIf(GNbReadRegistry(gsPROP_SHOWRESULTGRID, vTmp), vTmp, True)
            mbShowKeywordIndexGrid = IIf(GNbReadRegistry(gsPROP_SHOWKEYWORDINDEXGRID, vTmp), vTmp, False)
            meMWSOption = IIf(GNbReadRegistry(gsPROP_MWS, vTmp), vTmp, enumMultiWordSearchOption.mwsFindAll)
        Catch ex As Exception
            GNShowErrorMessage(gERR_READ_REGISTRY, System.Reflection.MethodBase.GetCurrentMethod.Name, vbInformation)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the current property values, and the two grid fields directly; a failure shows one
    ''' message and skips the rest of the writes.
    ''' </summary>
    Private Sub SaveAllToRegistry()
        Try
            GNSaveRegistry(gsPROP_SHOWADVPAGE, ShowAdvancedPage)
            GNSaveRegistry(gsPROP_MATCHCASE, MatchCase)
            GNSaveRegistry(gsPROP_SHOWHITRESBYREL, ShowHitResultByRelease)
            GNSaveRegistry(gsPROP_HIDEAREAS, HideAreas)
            GNSaveRegistry(gsPROP_HITHIGHLIGHTCOLOR, HitHighlightColor)
            GNSaveRegistry(gsPROP_MWS, MultiWordSearch)
            GNSaveRegistry(gsPROP_SHOWRESULTGRID, mbShowResultGrid)
            GNSaveRegistry(gsPROP_SHOWKEYWORDINDEXGRID, mbShowKeywordIndexGrid)
        Catch ex As Exception
            GNShowErrorMessage(gERR_WRITE_REGISTRY, "KB_Search SaveAllToRegistry", vbInformation)
        End Try
    End Sub

    ' the user selects the type of search phrase:
    ' all words, any word, partial word or exact phrase
    Private Sub UpdateMWS()
        Try
            ' The first checked button in this order wins, and none checked gives Find All; the
            ' MultiWordSearch setter then saves any change and checks the matching button.
            If optFindAll.Checked Then
                MultiWordSearch = enumMultiWordSearchOption.mwsFindAll
            ElseIf optFindAny.Checked Then
                MultiWordSearch = enumMultiWordSearchOption.mwsFindAny
            ElseIf optPartial.Checked Then
                MultiWordSearch = enumMultiWordSearchOption.mwsPartial
            ElseIf optExact.Checked Then
                MultiWordSearch = enumMultiWordSearchOption.mwsExactPhrase
            Else
                MultiWordSearch = enumMultiWordSearchOption.mwsFindAll
            End If
            ' Any change of option enables the search button so the same text can be searched
            ' again.
            If Not btnSearch.Enabled Then btnSearch.Enabled = True
        Catch ex As Exception
            GNShowErrorMessage(gERR_UPDATE_MWS, System.Reflection.MethodBase.GetCurrentMethod.Name, vbInformation)
        End Try
    End Sub

    ''' <summary>
    ''' Assigning the link to a new CHKLMKBuilder's TreeKBLink is all this method does;
    ''' cmdSyncWithCV_Click raises its sync event only on True, and an exception is raised again
    ''' with this method's name as source.
    ''' </summary>
    Private Function CreateRegEntry(ByVal sKBLink As String) As Boolean
        Try
            CreateRegEntry = True
            Dim oHKLMKBuilder As CHKLMKBuilder
            oHKLMKBuilder = New CHKLMKBuilder
            oHKLMKBuilder.TreeKBLink = sKBLink
        Catch ex As Exception
            Err.Raise(Err.Number, System.Reflection.MethodBase.GetCurrentMethod.Name)
            CreateRegEntry = False
        End Try
    End Function

    ''' <summary>
    ''' Sends the host browser to a result file, in the target frame if one is set. The bookmark is
    ''' split off the path, a missing file is replaced by a help page, and PDF or Word files are
    ''' refused when their program is missing. The browser is only told to navigate when running
    ''' under the Windows parent.
    ''' </summary>
    Public Sub NavigateToPath(ByVal sPath As String)
        Dim bSameHtml As Boolean
        Dim objWebInfo As cWebInfo
        Dim objRegistry As CRegistry
        Dim sBookMark As String
        Dim objWordRetriever As KB_WordRetriever.clsWordRetriever

        Try
            objWordRetriever = New KB_WordRetriever.clsWordRetriever

            If Not mobjWebBrowser Is Nothing Then
                mbNavigated = True
                'check if multiple html files navigated in same frame
                If msTargetFrame = vbNullString Then
                    bSameHtml = True
                Else
                    bSameHtml = False
                    For Each avelem As Object In mobjWebBrowser.Document.All
                        ' Find in a particular frame
                        If avelem.tagName = "FRAME" Then
                            If UCase(avelem.Name) = UCase(msTargetFrame) Then
                                bSameHtml = True
                                Exit For
                            End If
                        End If
                    Next
                End If
                If bSameHtml Then
                    objWebInfo = New cWebInfo
                    ' funReturnBookmark gives the bookmark part, and the path keeps everything
                    ' before it, cut by the bookmark's length; an empty path skips the split and
                    ' leaves the bookmark Nothing.
                    If Len(sPath) Then
                        ' separate file name and bookmark
                        sBookMark = funReturnBookmark(sPath)
                        sPath = Microsoft.VisualBasic.Left(sPath, Len(sPath) - Len(sBookMark))
                    End If

                    ' A path that is not found is replaced by a fixed help page in the Docs folder
                    ' of the KB server, and that page is opened instead.
                    If Not objWebInfo.CheckFileExists(sPath) Then
                        ' Invalid file, go to the invalid path file
                        objRegistry = New CRegistry
                        sPath = objRegistry.GetKBServer() & "Docs\Knowledge Builder Tools\KB_Help-31.htm"
                    End If

                    ' The PDF test looks at the last three characters without the dot, the Word
                    ' test at the last four with it; either missing program shows a message and
                    ' stops the navigation.
                    If LCase$(Microsoft.VisualBasic.Right(sPath, 3)) = "pdf" And Not CheckAdobeReaderInstalled() Then

                        MsgBox(objResource.getString("str" & gIDS_ACROBATREADER_DOESNOT_EXISTS), vbInformation)

                    ElseIf (LCase$(Microsoft.VisualBasic.Right(sPath, 4)) = ".doc") And Not objWordRetriever.bCheckifwordInstalled() Then
                        MsgBox(objResource.getString("str" & gIDS_INSTALL_WORD), vbInformation)
                    ElseIf cWebInfo.miParent = mintWinParentValue Then
                        If msTargetFrame = vbNullString Then
                            mobjWebBrowser.Navigate2(sPath)
                        Else
                            mobjWebBrowser.Navigate2(sPath, sBookMark, msTargetFrame)
                        End If

                    End If

                End If
            Else
                ' Without a browser object the error raised here is caught below, which shows the
                ' navigation error and clears mbNavigated.
                Err.Description = GNGetResString(gERR_INV_WEB_BROWSER_OBJ)
                Err.Number = vbObjectError + gERR_INV_WEB_BROWSER_OBJ
                Err.Raise(Err.Number)
            End If
        Catch ex As Exception
            GNShowErrorMessage(gERR_NAVIGATE_RESULT, System.Reflection.MethodBase.GetCurrentMethod.Name, vbExclamation)
            mbNavigated = False
        End Try
    End Sub

    Private Sub chkMatchCase_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkMatchCase.CheckStateChanged
        Try
            ' Goes through the MatchCase property so the change is saved to the registry; the
            ' setter's write back to CheckState holds the same value and ends the loop.
            MatchCase = IIf(chkMatchCase.CheckState = System.Windows.Forms.CheckState.Checked, True, False)
            If Not btnSearch.Enabled Then btnSearch.Enabled = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Runs a search from the combo text. The options become a search flag, the search manager is
    ''' run, the hit list is filled and the searched words are kept for highlighting. The status
    ''' line then shows the count or the cancel, the word is saved for the drop-down, and the text
    ''' is put back in the combo.
    ''' </summary>
    Public Sub cmdSearch_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSearch.Click
        Dim bCheck As Boolean
        Dim lngReturn As Integer
        Dim sSearchCriteria As String
        Dim oCursor As System.Windows.Forms.Cursor
        Dim iLen As Integer
        Dim strFirstChar As String
        Dim strLastChar As String

        Try
            ' store the value entered in the combo box for
            ' use as the keyword searched in the search manager
            sSearchCriteria = Trim(ComboSearch.Text)
            ' Blank input ends here with nothing changed; otherwise the combo is cleared at once,
            ' and TextChanged resets the status line to the ready text.
            If StrComp(sSearchCriteria, "", vbBinaryCompare) = 0 Then Exit Sub
            ComboSearch.Text = ""
            gintTotalHits = 0
            mbUpdateProgressBar = True

            Dim objSearch As New CSearch

            ' set the display limit, display all if 0
            gintDisplayLimit = objSearch.SearchResultLength
            gbNoiseWordFound = False

            ' make sure that the search grid can show the message ie send it to the back
            lblProgressBar.SendToBack()

            gbNoiseWordFound = False
            ' The placeholder entry or a blank category means all categories.
            If StrComp(Trim(ComboSearchCategory.Text), objResource.getString("str" & gIDS_SELECT_CATEGORY), vbBinaryCompare) = 0 Or Trim(ComboSearchCategory.Text) = vbNullString Then
                gsCategoryName = "All"
            Else
                gsCategoryName = Trim(ComboSearchCategory.Text)
            End If

            ' Resetting this lets the first click on any row of the new results open it.
            mlngPrevIndex = -1

            ' A partial-word search needs one word of at least three characters: "ab" and "ab cd"
            ' are both sent back to the user with a message, while "abc" goes on; the text is put
            ' back and nothing is searched.
            If MultiWordSearch = enumMultiWordSearchOption.mwsPartial Then
                If InStr(1, sSearchCriteria, " ") > 0 Then
                    ComboSearch.Text = sSearchCriteria
                    MsgBox(objResource.getString("str" & gIDS_MULTIWORD_SEP_SPACE), vbInformation)
                    ComboSearch.Focus()
                    Exit Sub
                ElseIf Len(sSearchCriteria) <= 2 Then
                    ComboSearch.Text = sSearchCriteria
                    MsgBox(objResource.getString("str" & gIDS_PARTIALWORD_THREECHARS), vbInformation)
                    ComboSearch.Focus()
                    Exit Sub
                End If
            End If

            ' check that a KB link has been selected earlier
            Dim oTasks As KB_GeneralTasks.CTasks
            oTasks = New KB_GeneralTasks.CTasks

            ' After the first failed check the global flag is set True, and that value is passed
            ' on every later check.
            bCheck = oTasks.checkKBSelectionExists(gblnShownTACHelpMsg)
            If Not bCheck Then
                gblnShownTACHelpMsg = True
                Exit Sub
            End If

            ' The old cursor is kept so both the normal path and the exception handler can put it
            ' back.
            oCursor = System.Windows.Forms.Cursor.Current
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ComboSearch.Focus()

            ' The manager is made once and then reused, so its event handler stays wired for every
            ' later search.
            If mobjSearchManager Is Nothing Then mobjSearchManager = New KB_SearchManager

            ' Quotes are trimmed off the text given to the manager, but the quoted form is still
            ' used below to choose a literal search; PartialWord is cleared on each search and
            ' filled only for partial mode.
            mobjSearchManager.SearchString = TrimQuotes(sSearchCriteria)
            mobjSearchManager.HideAreas = HideAreas
            mobjSearchManager.PartialWord = vbNullString

            If optExact.Checked Then
                ' Checking the exact-phrase option turns on the global noise-word removal, and
                ' this method never turns it off.
                gbRemoveNoiseWord = True
            End If

            ' On the advanced page the second chain always assigns the flag, so the option decides
            ' it: Find All gives soMWSFindAll, Partial gives soMWSPartial with the raw text as
            ' PartialWord, Exact gives soLiteralSearch, and anything else soMWSFindAny; match case
            ' is then added with Or. The basic page always searches with Find All and no case
            ' matching.
            If ShowAdvancedPage Then
                If ExactPhrase Then
                    mobjSearchManager.SearchFlag = KB_SearchManager.enumSearchOptions.soLiteralSearch
                ElseIf MultiWordSearch = enumMultiWordSearchOption.mwsFindAll Then
                    mobjSearchManager.SearchFlag = KB_SearchManager.enumSearchOptions.soMWSFindAll
                ElseIf MultiWordSearch = enumMultiWordSearchOption.mwsFindAny Then
                    mobjSearchManager.SearchFlag = KB_SearchManager.enumSearchOptions.soMWSFindAny
                End If

                If MultiWordSearch = enumMultiWordSearchOption.mwsFindAll Then
                    mobjSearchManager.SearchFlag = KB_SearchManager.enumSearchOptions.soMWSFindAll
                ElseIf MultiWordSearch = enumMultiWordSearchOption.mwsPartial Then
                    mobjSearchManager.SearchFlag = KB_SearchManager.enumSearchOptions.soMWSPartial
                    mobjSearchManager.PartialWord = sSearchCriteria
                ElseIf MultiWordSearch = enumMultiWordSearchOption.mwsExactPhrase Then
                    mobjSearchManager.SearchFlag = KB_SearchManager.enumSearchOptions.soLiteralSearch
                Else
                    mobjSearchManager.SearchFlag = KB_SearchManager.enumSearchOptions.soMWSFindAny
                End If
                If MatchCase Then
                    mobjSearchManager.SearchFlag = mobjSearchManager.SearchFlag Or KB_SearchManager.enumSearchOptions.soMatchCase
                End If
            ElseIf Not ShowAdvancedPage Then
                mobjSearchManager.SearchFlag = KB_SearchManager.enumSearchOptions.soMWSFindAll
            End If

            ' For one character, the first and last character are the same; a lone double quote
            ' therefore also counts as a quoted search.
            iLen = Len(sSearchCriteria)
            strFirstChar = Mid$(sSearchCriteria, 1, 1)
            strLastChar = Mid$(sSearchCriteria, iLen, 1)

            ' a search string in quotes is a literal search
            If strFirstChar = """" And strLastChar = """" Then
                ' Under the Windows parent a quoted search replaces the flag with a literal
                ' search, which also drops the match-case bit; under any other parent a message is
                ' shown and the flag stays as chosen.
                If cWebInfo.miParent = mintWinParentValue Then
                    mobjSearchManager.SearchFlag = KB_SearchManager.enumSearchOptions.soLiteralSearch
                Else
                    MsgBox(objResource.getString("str" & gIDS_WEB_KB_NO_MULTIWORD), vbInformation)

                End If
            End If

            ' Added for Goto Keyword Hyperlink Functionality.
            If mbForceExact Then
                ' The forced literal search wins over every other choice and is used for one
                ' search only.
                mobjSearchManager.SearchFlag = KB_SearchManager.enumSearchOptions.soLiteralSearch   ' To force literal search from Goto Keyword Hyperlink.
                mbForceExact = False
            End If

            lngReturn = mobjSearchManager.ExecuteSearch()

            ' A negative return skips the result display, though the status line below is still
            ' updated from the stop state and the hit count.
            If lngReturn >= 0 Then
                If mobjSearchManager.MaxHitsReached Then
                    ' Too Many Hits, the message is shown once the results are displayed
                    Err.Clear()
                End If
                ' Results and the kept search words are replaced only when the search was not
                ' stopped, so a cancelled search leaves the last words for highlighting.
                If Not mobjSearchManager.StopSearch Then

                    ' Set the result in the listview
                    CHitListView1.SetResultInfo(mobjSearchManager.SearchHitsColl)
                    ' Store the searched keywords array for highlighting
                    GNGetWordsArray(sSearchCriteria, MatchCase, marrsSearchedStrings, " ")
                    ' Store the userentered searched keywords
                    msSearchedString = sSearchCriteria
                End If
            End If

            System.Windows.Forms.Cursor.Current = oCursor

            ' A stopped search shows the cancel text; otherwise the count shown is capped at the
            ' display limit, so 250 hits with a limit of 100 shows 100.
            If mobjSearchManager.StopSearch Then
                ' Show the user Search is stopped
                lblProgressBar.Text = GNGetResString(gIDS_CANCELLED)
                ProgressBar1.Visible = False
                lblProgressBar.Visible = True
            Else
                ' show the total number of results
                ' Check if the total hits are greater than the display limit
                If gintTotalHits > gintDisplayLimit Then
                    lblProgressBar.Text = GNGetResString(gIDS_COMPLETED) & " - " & gintDisplayLimit & " " & GNGetResString(gIDS_HITS)
                Else
                    lblProgressBar.Text = GNGetResString(gIDS_COMPLETED) & " - " & gintTotalHits & " " & GNGetResString(gIDS_HITS)
                End If
                ProgressBar1.Visible = False
                lblProgressBar.Visible = True

                ' Save search words for auto complete in the Keywords list.
                SaveSearchWord(sSearchCriteria)
                Me.KB_SearchOCX_Enter(Nothing, Nothing)
            End If
            ' put the searched string back without updating the progress bar
            mbUpdateProgressBar = False
            ' Clearing the text and inserting the search as the selected text puts it back in the
            ' combo so the user can refine it.
            ComboSearch.Text = ""
            ComboSearch.SelectedText = sSearchCriteria
            mbUpdateProgressBar = True

            ' The too-many-hits message comes only after the results are shown, and not for a
            ' stopped search.
            If (mobjSearchManager.MaxHitsReached) And Not (mobjSearchManager.StopSearch) Then
                ' Too Many Hits
                Err.Clear()
                GNShowErrorMessage(gERR_MAX_HITS_REACHED, "KB_Search SearchClick", vbExclamation)
            End If
        Catch ex As Exception
            ' Any failure puts the cursor back, shows the message, and leaves the status line on
            ' the aborted text with the bar hidden and set to zero.
            System.Windows.Forms.Cursor.Current = oCursor
            MessageBox.Show(ex.Message)

            lblProgressBar.Text = GNGetResString(gIDS_ABORTED)
            lblProgressBar.Visible = True
            ProgressBar1.Visible = False
            ProgressBar1.Value = 0
        End Try
    End Sub

    ' updates the contents window with the selected KB item
    Private Sub cmdSyncWithCV_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Try
            Dim sKBLink As String
            sKBLink = CHitListView1.SelectedHitKBLink
            If sKBLink <> vbNullString Then
                If CreateRegEntry(sKBLink) Then
                    RaiseEvent evtSyncWithContentsTree(Me, sKBLink)
                End If
            End If
        Catch ex As Exception
            GNShowErrorMessage(gERR_SYNC_WITH_TREE_VIEW, System.Reflection.MethodBase.GetCurrentMethod.Name, vbInformation)
        End Try
    End Sub

    Private Sub cmdToggleAdvanced_Click()
        Try
            ' Going through the property saves the choice and lays out the page again.
            ShowAdvancedPage = Not ShowAdvancedPage
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    Private Sub CHitListView1_evtNewKBLinkAddedToFavorites(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CHitListView1.evtNewKBLinkAddedToFavorites
        Try
            ' Passes the hit list's notice on to the host with this control as the sender.
            RaiseEvent evtNewKBLinkAddedToFavorites(Me, Nothing)
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    Private Sub CHitListView1_evtNavigateTo(ByVal Sender As Object, ByVal e As CHitListView.evtNavigateToEventArgs) Handles CHitListView1.evtNavigateTo
        Dim sPath As String

        sPath = e.sPath

        Try
            ' A navigation request from the hit list goes straight to NavigateToPath, without the
            ' Word highlighting done when a result is selected.
            Call NavigateToPath(sPath)
        Catch ex As Exception
            GNShowErrorMessage(gERR_SHOW_HELPFILE, System.Reflection.MethodBase.GetCurrentMethod.Name, vbExclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the selected result. Under the Windows parent, a Word document is copied to a temp
    ''' folder, highlighted and then opened; other files are opened as they are. Under any other
    ''' parent the host is sent navigatepage. After a one-second wait, XML, HTM, HTML and TXT files
    ''' that exist get their words highlighted and the host is told of the selection.
    ''' </summary>
    Private Sub CHitListView1_evtResultItemSelected(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CHitListView1.evtResultItemSelected
        Dim sFileName As String
        Dim iCount As Integer
        Dim oFSO As Interop.Scripting.FileSystemObject
        Dim oHitHighlight As CHitHighlight
        Dim objWebInfo As KB_Utilities.cWebInfo
        Dim objSystemInfo As KB_Utilities.CSystemInfo
        Dim objWordRetriever As KB_WordRetriever.clsWordRetriever
        Dim bookmark As String
        Dim sPath As String
        Dim sCopyPath() As String
        Dim strTempFolder As String
        Dim strSearchWord As String

        Try
            ' With no row selected, SelectedItems(0) throws and the handler below shows the
            ' navigation error; selecting the row already opened does nothing.
            If mlngPrevIndex <> CHitListView1.lstResultView.SelectedItems(0).Index Then
                oFSO = New Interop.Scripting.FileSystemObject
                objWebInfo = New KB_Utilities.cWebInfo
                objSystemInfo = New KB_Utilities.CSystemInfo
                objWordRetriever = New KB_WordRetriever.clsWordRetriever

                sPath = CHitListView1.SelectedHitResult

                sFileName = oFSO.GetFileName(sPath)
                ' The index is kept before the path is checked, so a row with an empty path is
                ' also treated as opened.
                mlngPrevIndex = CHitListView1.lstResultView.SelectedItems(0).Index
                If sPath <> vbNullString Then
                    If cWebInfo.miParent = mintWinParentValue Then
                        If StrComp(Microsoft.VisualBasic.Right(sPath, 4), ".doc", vbTextCompare) = 0 Then
                            If Not objWordRetriever.bCheckifwordInstalled() Then
                                MsgBox(objResource.getString("str" & gIDS_MSWORD_NOT_INSTALLED), vbInformation)
                                Exit Sub
                            End If

                            ' copy the document to the Temp folder beside the user's documents folder
                            sCopyPath = Split(objSystemInfo.MyDocsLocation, "\")
                            For iCount = 0 To UBound(sCopyPath) - 1
                                strTempFolder = strTempFolder & sCopyPath(iCount) & "\"
                            Next
                            strTempFolder = strTempFolder & "Local Settings\Temp\"

                            ' The copy overwrites any earlier copy of the same name and is marked
                            ' temporary; sPath switches to the copy only when it exists, so
                            ' highlighting works on the copy and not on the knowledge-base file.
                            mstrFilePath = sPath
                            oFSO.CopyFile(sPath, strTempFolder & sFileName, True)
                            File.SetAttributes(strTempFolder & sFileName, FileAttributes.Temporary)
                            If objWebInfo.CheckFileExists(strTempFolder & sFileName) Then

                                sPath = strTempFolder & sFileName
                            End If

                            oHitHighlight = New CHitHighlight
                            'set the hit color for search words in the word document
                            oHitHighlight.HitHighlightColor = HitHighlightColor
                            ' Exact phrase highlights the whole phrase without its quotes;
                            ' otherwise the raw text is used, and the shared partial flag follows
                            ' the partial option.
                            If optExact.Checked Then
                                ' highlight the user entered search string without its quotes
                                strSearchWord = TrimQuotes(msSearchedString)
                                CHitHighlight.mbExactPhrase = True
                                oHitHighlight.HighLightWordInWordDocument(strSearchWord, MatchCase, sPath)
                            Else
                                If optPartial.Checked Then
                                    CHitHighlight.mbFindPartialFlag = True
                                Else
                                    CHitHighlight.mbFindPartialFlag = False
                                End If
                                strSearchWord = msSearchedString
                                CHitHighlight.mbExactPhrase = False
                                oHitHighlight.HighLightWordInWordDocument(strSearchWord, MatchCase, sPath)

                            End If
                        End If

                        Call NavigateToPath(sPath)
                    Else
                        ' The bookmark is not set in this method, so the host gets the path with
                        ' an empty bookmark.
                        RaiseEvent navigatepage(sPath, bookmark)
                    End If

                    ' The delay is necessary as the intellisense press enter and triggers the search hitlist to select first item
                    Delay(DateTime.FromOADate(1))

                    oFSO = New Interop.Scripting.FileSystemObject
                    objWebInfo = New KB_Utilities.cWebInfo

                    If objWebInfo.CheckFileExists(sPath) Then
                        ' The extension checks ignore case; Word and PDF files do not reach the
                        ' highlight or the selection event here.
                        If StrComp(Microsoft.VisualBasic.Right(sPath, 4), ".XML", vbTextCompare) = 0 Or _
                        StrComp(Microsoft.VisualBasic.Right(sPath, 4), ".htm", vbTextCompare) = 0 Or _
                        StrComp(Microsoft.VisualBasic.Right(sPath, 5), ".html", vbTextCompare) = 0 Or _
                        StrComp(Microsoft.VisualBasic.Right(sPath, 4), ".txt", vbTextCompare) = 0 Then
                            ' Make sure you dont raise the event for Internet connection.
                            If cWebInfo.miParent = mintWinParentValue Then

                                ' The completion handler is called directly, and it highlights
                                ' only because NavigateToPath has just set mbNavigated; the host
                                ' is told of the selection afterwards.
                                Call mobjWebBrowserCtl_DocumentComplete(Nothing, Nothing)
                                RaiseEvent evtResultItemSelected(Me, Nothing)

                            End If
                        End If

                    End If

                End If
            End If
        Catch ex As Exception
            GNShowErrorMessage(gERR_NAVIGATE_RESULT, System.Reflection.MethodBase.GetCurrentMethod.Name, vbExclamation)

            ' Any failure clears mbNavigated, so a later page load does not highlight stale words.
            mbNavigated = False
        End Try
    End Sub

    ''' <summary>
    ''' The progress bar is set to the percent done, and a value outside 0 to 100 throws into the
    ''' message below. With the remove flag set, the key-down taken from the queue is not sent on,
    ''' so a key other than Escape pressed during the search is dropped; Escape stops both the
    ''' manager and the hit list.
    ''' </summary>
    Private Sub mobjSearchManager_evtSearchStatus(ByVal sStatusText As String, ByVal lngPerDone As Integer) Handles mobjSearchManager.evtSearchStatus
        Dim msgx As KB_WinAPI.msg
        ' while files are processed, the escape key cancels the search

        Try
            ProgressBar1.Value = lngPerDone
            ProgressBar1.Visible = True
            lblProgressBar.Visible = True

            'Check if there is any key message
            If Not mobjSearchManager Is Nothing Then
                ' WM_KEYDOWN messages only, removed from the queue
                If KB_WinAPI.PeekMessage(msgx, 0, &H100, &H100, 1) = 1 Then
                    If msgx.message = &H100 And msgx.wParam = Keys.Escape Then
                        mobjSearchManager.StopSearch = True
                        CHitListView1.StopShowResult = True
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    Private Sub optFindAll_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optFindAll.CheckedChanged
        Try
            ' Unchecking the old button raises this as well, so only the newly checked one updates
            ' the option.
            If eventSender.Checked Then
                UpdateMWS()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    Private Sub optFindAny_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optFindAny.CheckedChanged
        Try
            ' As for Find All, only the checked state calls UpdateMWS.
            If eventSender.Checked Then
                UpdateMWS()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ' changes the text colour of the search combo box
    Private Sub SetInvalidColor(ByVal bInvalidKeyword As Boolean)
        Try
            ' A False result from SetSearchString turns the text red, or the inactive caption
            ' colour when the background is red itself; True gives the normal window text colour.
            If bInvalidKeyword = False Then
                ' avoid the same fore and back colour
                If System.Drawing.ColorTranslator.ToOle(ComboSearch.BackColor) = miINV_KEYWORD_COLOR Then
                    ComboSearch.ForeColor = System.Drawing.SystemColors.InactiveCaptionText
                Else
                    ComboSearch.ForeColor = System.Drawing.ColorTranslator.FromOle(miINV_KEYWORD_COLOR)
                End If
            Else
                ComboSearch.ForeColor = System.Drawing.SystemColors.WindowText
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ' keywords are searched as the user types
    Private Sub ComboSearch_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ComboSearch.TextChanged
        Try
            ' Runs only while the gate is on; InitialLoad opens it only after the noise-word file
            ' loads, and cmdSearch_Click closes it while putting the searched text back.
            If mbUpdateProgressBar Then
                lblProgressBar.Text = GNGetResString(gIDS_READY)
                lblProgressBar.Visible = True
                ProgressBar1.Visible = False
                ProgressBar1.Value = 0
                ' Text that is not blank enables the button and is passed to the keyword view,
                ' which gives the value for the text colour; blank text disables the button.
                If Len(Trim(ComboSearch.Text)) > 0 Then
                    btnSearch.Enabled = True
                    ' search keywords that match that string
                    mbInvalidKeyword = kwvKeywords.SetSearchString(ComboSearch.Text, MatchCase)
                    SetInvalidColor(mbInvalidKeyword)

                Else
                    btnSearch.Enabled = False
                End If

                ' The keyword list is refreshed, then the autocomplete selection is applied from
                ' its first entry.
                CKeywordsView1.addtoListView()
                SelectKeyword()

            End If
        Catch ex As Exception
            GNShowErrorMessage(gERR_SET_KEYWORD, System.Reflection.MethodBase.GetCurrentMethod.Name, vbExclamation)
        End Try
    End Sub

    Private Sub ComboSearch_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles ComboSearch.KeyDown
        ' for making the keyboard navigable, the Enter key is handled in the KeyDown event
        Try
            Dim KeyCode As Integer = eventArgs.KeyCode
            Dim Shift As Integer = eventArgs.KeyData \ &H10000

            ' KeyDown comes before the text changes, so SelectKeyword sees the key that caused the
            ' TextChanged it runs in.
            miKeyValue = eventArgs.KeyValue

            ' Enter runs the same search as the button, with the button as sender.
            If KeyCode = System.Windows.Forms.Keys.Enter Then
                'Enter key action is just like clicking on cmdSearch
                Call cmdSearch_Click(btnSearch, New System.EventArgs())
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    Private Sub kb_searchocx_resize(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        Static mbInit As Boolean
        Try
            If Not mobjResizeCtl Is Nothing Then
                ' The static flag is set once outside the designer; the layout is adjusted on
                ' every resize once the resize helper exists.
                If Not Me.DesignMode And Not mbInit Then
                    mbInit = True
                End If
                Call AdjustControls(Me.ClientRectangle.Width, Me.ClientRectangle.Height)
            End If
        Catch ex As Exception
            GNShowErrorMessage(gERR_RESIZE_CONTROL, System.Reflection.MethodBase.GetCurrentMethod.Name, vbExclamation)
        End Try
    End Sub

    ' highlights the found words in the web page after loading
    Private Sub mobjWebBrowserCtl_DocumentComplete(ByVal pDisp As Object, ByRef URL As Object)
        Try
            Dim oHitHighlight As CHitHighlight
            Dim strSearchWord As String
            If mbNavigated Then
                oHitHighlight = New CHitHighlight
                oHitHighlight.HitHighlightColor = HitHighlightColor
                ' The highlighter gets a copy of the word array, so later searches do not change
                ' the words it works on.
                oHitHighlight.SearchWords = VB6.CopyArray(marrsSearchedStrings)
                If cWebInfo.miParent = mintWinParentValue Then
                    ' For an exact phrase the phrase without quotes is passed as an extra
                    ' argument; otherwise only the word list is used.
                    If optExact.Checked Then
                        strSearchWord = TrimQuotes(msSearchedString)
                        oHitHighlight.ProcessFile("", TargetFrame, mobjWebBrowser, MatchCase, strSearchWord)
                    Else
                        oHitHighlight.ProcessFile("", TargetFrame, mobjWebBrowser, MatchCase)
                    End If
                End If
                mbNavigated = False

            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Public Property and Method"
    Public Property ShowAdvancedPage() As Boolean
        Get
            Try
                ShowAdvancedPage = mbShowAdvancedPage
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ShowAdvancedPage")
            End Try
        End Get
        Set(ByVal bData As Boolean)
            Try
                ' Outside the designer a change is saved, and the page is always laid out again,
                ' even when the value did not change.
                If mbShowAdvancedPage <> bData And Not Me.DesignMode Then
                    mbShowAdvancedPage = bData
                    GNSaveRegistry(gsPROP_SHOWADVPAGE, mbShowAdvancedPage)
                End If
                Call HideShowAdvancedPage()
            Catch ex As Exception
                GNShowErrorMessage(gERR_SET_ADV_PAGE, System.Reflection.MethodBase.GetCurrentMethod.Name, vbExclamation)
            End Try
        End Set
    End Property

    Public Property MatchCase() As Boolean
        Get
            Try
                MatchCase = mbMatchCase
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End Try
        End Get
        Set(ByVal bData As Boolean)
            Try
                ' The field and the registry are not changed in the designer, though the check box
                ' is still set from the field.
                If mbMatchCase <> bData And Not Me.DesignMode Then
                    mbMatchCase = bData
                    GNSaveRegistry(gsPROP_MATCHCASE, mbMatchCase)
                End If
                ' Changing the state fires chkMatchCase_CheckStateChanged, which calls back into
                ' this setter with the same value. That call saves nothing and ends the cycle.
                chkMatchCase.CheckState = IIf(mbMatchCase, CheckState.Checked, CheckState.Unchecked)
            Catch ex As Exception
                GNShowErrorMessage(gERR_SET_MATCH_CASE, System.Reflection.MethodBase.GetCurrentMethod.Name, vbExclamation)
            End Try
        End Set
    End Property

    Public Property MultiWordSearch() As enumMultiWordSearchOption
        Get
            Try
                MultiWordSearch = meMWSOption
            Catch ex As Exception
                MessageBox.Show(ex.Message, "MultiWordSearch")
            End Try
        End Get
        Set(ByVal eData As enumMultiWordSearchOption)
            Try
                ' The registry is written before the value is checked; the matching button is then
                ' checked, and its CheckedChanged calls UpdateMWS, which sets this property again
                ' with the same value.
                If meMWSOption <> eData Then
                    meMWSOption = eData
                    GNSaveRegistry(gsPROP_MWS, meMWSOption)
                End If
                If meMWSOption = enumMultiWordSearchOption.mwsFindAll Then
                    optFindAll.Checked = True
                ElseIf meMWSOption = enumMultiWordSearchOption.mwsFindAny Then
                    optFindAny.Checked = True
                ElseIf meMWSOption = enumMultiWordSearchOption.mwsPartial Then
                    optPartial.Checked = True
                ElseIf meMWSOption = enumMultiWordSearchOption.mwsExactPhrase Then
                    ' Checking this button from code, for example from a stored exact-phrase
                    ' choice at load, shows the installation prompt in optExact_CheckedChanged,
                    ' and Cancel there turns the option back to Find All.
                    optExact.Checked = True
                Else
                    ' A value other than the four options checks Find All and resets the field to
                    ' mwsFindAll.
                    optFindAll.Checked = True
                    meMWSOption = enumMultiWordSearchOption.mwsFindAll
                End If
            Catch ex As Exception
                GNShowErrorMessage(gERR_SET_MWS, System.Reflection.MethodBase.GetCurrentMethod.Name, vbExclamation)
            End Try
        End Set
    End Property

    Public Property ShowHitResultByRelease() As Boolean
        Get
            Try
                ShowHitResultByRelease = mbShowHitResultByRelease
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End Try
        End Get
        Set(ByVal bData As Boolean)
            Try
                ' A change is saved even in the designer, and the hit list's grouping is always
                ' set from the field.
                If mbShowHitResultByRelease <> bData Then
                    mbShowHitResultByRelease = bData
                    GNSaveRegistry(gsPROP_SHOWHITRESBYREL, mbShowHitResultByRelease)
                End If
                CHitListView1.GroupByRelease = mbShowHitResultByRelease
            Catch ex As Exception
                GNShowErrorMessage(gERR_SET_SHOW_HIT_RELEASE, System.Reflection.MethodBase.GetCurrentMethod.Name, vbExclamation)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' An OLE colour value; a change is only stored and saved, and takes effect at the next
    ''' highlight.
    ''' </summary>
    Public Property HitHighlightColor() As Integer
        Get
            Try
                HitHighlightColor = miHitColor
            Catch ex As Exception
                MessageBox.Show(ex.Message, "HitHIghlightColor")
            End Try
        End Get
        Set(ByVal iData As Integer)
            Try
                If miHitColor <> iData Then
                    miHitColor = iData
                    GNSaveRegistry(gsPROP_HITHIGHLIGHTCOLOR, miHitColor)
                End If
            Catch ex As Exception
                GNShowErrorMessage(gERR_SET_HIT_HIGHLIGHT_COLOR, System.Reflection.MethodBase.GetCurrentMethod.Name, vbExclamation)
            End Try
        End Set
    End Property

    Public Property HideAreas() As String
        Get
            Try
                HideAreas = msHideAreas
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End Try
        End Get
        Set(ByVal sPreChoice As String)
            Try
                ' The value is normalised before it is compared, so the same areas given in
                ' another form do not count as a change.
                sPreChoice = GNGetWebHiddenArea(sPreChoice)
                If msHideAreas <> sPreChoice Then
                    msHideAreas = sPreChoice
                    GNSaveRegistry(gsPROP_HIDEAREAS, msHideAreas)
                End If
            Catch ex As Exception
                GNShowErrorMessage(gERR_SET_HIDDEN_AREAS, System.Reflection.MethodBase.GetCurrentMethod.Name, vbExclamation)
            End Try
        End Set
    End Property

    Public Property ShowResultGrid() As Boolean
        Get
            Try
                ShowResultGrid = mbShowResultGrid
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ShowResultGrid")
            End Try
        End Get
        Set(ByVal bData As Boolean)
            Try
                ' A change is saved, and the hit list grid always follows the field.
                If mbShowResultGrid <> bData Then
                    mbShowResultGrid = bData
                    GNSaveRegistry(gsPROP_SHOWRESULTGRID, mbShowResultGrid)
                End If
                CHitListView1.ShowGrid = mbShowResultGrid
            Catch ex As Exception
                GNShowErrorMessage(gERR_SET_RESULT_GRID, System.Reflection.MethodBase.GetCurrentMethod.Name, vbExclamation)
            End Try
        End Set
    End Property

    Public Property TargetFrame() As String
        Get
            Try
                TargetFrame = msTargetFrame
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End Try
        End Get
        Set(ByVal sFrame As String)
            Try
                msTargetFrame = sFrame
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Must be set before a result is opened, or NavigateToPath raises its invalid-browser error.
    ''' </summary>
    Public WriteOnly Property WebBrowserControl() As Object
        Set(ByVal objBrowser As Object)
            Try
                mobjWebBrowser = objBrowser
            Catch ex As Exception
                GNShowErrorMessage(gERR_SET_WEB_BROWSER, System.Reflection.MethodBase.GetCurrentMethod.Name, vbExclamation)
            End Try
        End Set
    End Property

    Public Property ExactPhrase() As Boolean
        Get
            Try
                ExactPhrase = mbExactPhrase
            Catch ex As Exception
                MessageBox.Show(ex.Message, "ExactPhrase")
            End Try
        End Get
        Set(ByVal bData As Boolean)
            Try
                ' Only the field changes, outside the designer; nothing is saved and no control
                ' changes.
                If mbExactPhrase <> bData And Not Me.DesignMode Then
                    mbExactPhrase = bData

                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End Try
        End Set
    End Property

    ' get all the registry values and set the properties
    Public Sub RefreshProperties()
        Dim objSearchCtrl As KB_Utilities.CSearch
        objSearchCtrl = New KB_Utilities.CSearch
        Try
            Call ReadAllFromRegistry()
            ShowAdvancedPage = mbShowAdvancedPage
            MatchCase = mbMatchCase
            MultiWordSearch = meMWSOption
            ShowResultGrid = mbShowResultGrid
            HitHighlightColor = miHitColor
            HideAreas = msHideAreas
            If objSearchCtrl.ShowKeywordIndexGrid Then
                CKeywordsView1.ShowGrid = True
            Else
                CKeywordsView1.ShowGrid = False
            End If

            CHitListView1.ReportProgress = False
            ' Grouping is set again only when the stored choice differs from the hit list's
            ' current state.
            If ShowHitResultByRelease <> CHitListView1.GroupByRelease Then ShowHitResultByRelease = mbShowHitResultByRelease
            CHitListView1.ReportProgress = True
            CHitListView1.InitialLoad()

            CKeywordsView1.LoadKeywords()
            lblProgressBar.Text = "Ready"
        Catch ex As Exception
            GNShowErrorMessage(gERR_READ_REGISTRY, "KB_Search RefreshProperties", vbExclamation)
            CHitListView1.ReportProgress = True
        End Try
    End Sub

    ' returns True if an error occurred
    Public Function InitialLoad() As Boolean
        Try
            InitialLoad = False
            'Read values from the registry
            Call ReadAllFromRegistry()
            ShowAdvancedPage = mbShowAdvancedPage
            MatchCase = mbMatchCase
            ExactPhrase = mbExactPhrase
            MultiWordSearch = meMWSOption
            ShowResultGrid = mbShowResultGrid
            ShowHitResultByRelease = mbShowHitResultByRelease
            HitHighlightColor = miHitColor
            HideAreas = msHideAreas

            Call LoadKeywords()
            ' A failed noise-word load is ignored, but then the TextChanged gate stays closed
            ' until the first search opens it.
            Try
                Dim objRegistry As CRegistry
                objDOMDocument = New System.Xml.XmlDocument
                ' With no resolver, loading does not fetch external resources the file may name.
                objDOMDocument.XmlResolver = Nothing
                objRegistry = New CRegistry
                objDOMDocument.Load(objRegistry.GetKBServer() & "Docs\KB_NoiseWords.xml")
                objNodeList = objDOMDocument.GetElementsByTagName("WORD")
                mbUpdateProgressBar = True
            Catch ex As Exception
            End Try

            ' Runs the text handler once so the search button and status line match the current
            ' combo text.
            Call ComboSearch_TextChanged(Me, Nothing)
        Catch ex As Exception
            GNShowErrorMessage(gERR_INIT_MEM_VARS, System.Reflection.MethodBase.GetCurrentMethod.Name, vbExclamation)
            InitialLoad = True
        End Try
    End Function

    ' lets the user decide which font to use
    Public Function ChangeFont(ByVal iSize As Integer, ByVal sFontName As String, ByVal blnBold As Boolean, ByVal blnItalic As Boolean)
        Dim HoldSize1 As Integer
        Dim HoldSize2 As Integer
        Dim curSize As Integer
        Dim CurrentGrp As System.Drawing.Graphics

        Try
            CurrentGrp = Me.CreateGraphics

            ' Caption widths are measured with the old fonts, before any change, to serve as the
            ' base for the width changes below.
            HoldSize1 = (CurrentGrp.MeasureString(Me.chkMatchCase.Text, Me.chkMatchCase.Font)).Width
            HoldSize2 = (CurrentGrp.MeasureString(Me.fraMWS.Text, Me.fraMWS.Font)).Width

            ' change the font of the UserControl that contains the Label
            Me.Font = VB6.FontChangeName(Me.Font, sFontName)

            ' change the size and leave bold and italic unaffected
            Me.Font = VB6.FontChangeSize(Me.Font, iSize)

            ' set bold, italic unaffected
            Me.Font = VB6.FontChangeBold(Me.Font, blnBold)

            ' set italic, leave bold and underline unaffected
            Me.Font = VB6.FontChangeItalic(Me.Font, blnItalic)

            Me.lblTerms.Font = VB6.FontChangeName(Me.lblTerms.Font, sFontName)
            Me.lblTerms.Font = VB6.FontChangeSize(Me.lblTerms.Font, iSize)
            Me.lblTerms.Font = VB6.FontChangeBold(Me.lblTerms.Font, blnBold)
            Me.lblTerms.Font = VB6.FontChangeItalic(Me.lblTerms.Font, blnItalic)

            Me.chkMatchCase.Font = VB6.FontChangeName(Me.chkMatchCase.Font, sFontName)
            Me.chkMatchCase.Font = VB6.FontChangeSize(Me.chkMatchCase.Font, iSize)
            Me.chkMatchCase.Font = VB6.FontChangeBold(Me.chkMatchCase.Font, blnBold)
            Me.chkMatchCase.Font = VB6.FontChangeItalic(Me.chkMatchCase.Font, blnItalic)

            ' autosize the match case checkbox to its caption
            Dim curCheckbox As System.Windows.Forms.CheckBox
            Dim curCombo As System.Windows.Forms.ComboBox
            Dim curButton As System.Windows.Forms.Button
            Dim curFrame As System.Windows.Forms.GroupBox
            Dim curLbl As System.Windows.Forms.Label
            Dim curOptBtn As System.Windows.Forms.RadioButton
            curCheckbox = Me.chkMatchCase
            curSize = (CurrentGrp.MeasureString(Me.chkMatchCase.Text, Me.chkMatchCase.Font)).Width

            ' The checkbox widens or narrows by the change in the caption's width. For example,
            ' 60 to 75 pixels adds 15, and 60 to 50 takes off 10.
            If (curSize > HoldSize1) Then
                curCheckbox.Width = curCheckbox.Width + (curSize - HoldSize1)
            Else
                curCheckbox.Width = curCheckbox.Width - (HoldSize1 - curSize)
            End If

            curCheckbox = Nothing

            curCombo = Me.ComboSearch
            curCombo.Font = VB6.FontChangeName(curCombo.Font, sFontName)
            curCombo.Font = VB6.FontChangeSize(curCombo.Font, iSize)
            curCombo.Font = VB6.FontChangeBold(curCombo.Font, blnBold)
            curCombo.Font = VB6.FontChangeItalic(curCombo.Font, blnItalic)
            curCombo = Nothing

            curButton = Me.btnSearch
            curButton.Font = VB6.FontChangeName(curButton.Font, sFontName)
            curButton.Font = VB6.FontChangeSize(curButton.Font, iSize)
            curButton.Font = VB6.FontChangeBold(curButton.Font, blnBold)
            curButton.Font = VB6.FontChangeItalic(curButton.Font, blnItalic)
            curButton = Nothing

            curOptBtn = Me.optFindAll
            curOptBtn.Font = VB6.FontChangeName(curOptBtn.Font, sFontName)
            curOptBtn.Font = VB6.FontChangeSize(curOptBtn.Font, iSize)
            curOptBtn.Font = VB6.FontChangeBold(curOptBtn.Font, blnBold)
            curOptBtn.Font = VB6.FontChangeItalic(curOptBtn.Font, blnItalic)
            curOptBtn = Nothing

            curOptBtn = Me.optFindAny
            curOptBtn.Font = VB6.FontChangeName(curOptBtn.Font, sFontName)
            curOptBtn.Font = VB6.FontChangeSize(curOptBtn.Font, iSize)
            curOptBtn.Font = VB6.FontChangeBold(curOptBtn.Font, blnBold)
            curOptBtn.Font = VB6.FontChangeItalic(curOptBtn.Font, blnItalic)
            curOptBtn = Nothing

            curOptBtn = Me.optExact
            curOptBtn.Font = VB6.FontChangeName(curOptBtn.Font, sFontName)
            curOptBtn.Font = VB6.FontChangeSize(curOptBtn.Font, iSize)
            curOptBtn.Font = VB6.FontChangeBold(curOptBtn.Font, blnBold)
            curOptBtn.Font = VB6.FontChangeItalic(curOptBtn.Font, blnItalic)
            curOptBtn = Nothing

            curLbl = Me.lblSearch
            curLbl.Font = VB6.FontChangeName(curLbl.Font, sFontName)
            curLbl.Font = VB6.FontChangeSize(curLbl.Font, iSize)
            curLbl.Font = VB6.FontChangeBold(curLbl.Font, blnBold)
            curLbl.Font = VB6.FontChangeItalic(curLbl.Font, blnItalic)
            curLbl = Nothing

            curLbl = Me.lblSearchResults
            curLbl.Font = VB6.FontChangeName(curLbl.Font, sFontName)
            curLbl.Font = VB6.FontChangeSize(curLbl.Font, iSize)
            curLbl.Font = VB6.FontChangeBold(curLbl.Font, blnBold)
            curLbl.Font = VB6.FontChangeItalic(curLbl.Font, blnItalic)
            curLbl = Nothing

            curOptBtn = Me.optPartial
            curOptBtn.Font = VB6.FontChangeName(curOptBtn.Font, sFontName)
            curOptBtn.Font = VB6.FontChangeSize(curOptBtn.Font, iSize)
            curOptBtn.Font = VB6.FontChangeBold(curOptBtn.Font, blnBold)
            curOptBtn.Font = VB6.FontChangeItalic(curOptBtn.Font, blnItalic)
            curOptBtn = Nothing

            curLbl = Me.lblAdvancedSearch
            curLbl.Font = VB6.FontChangeName(curLbl.Font, sFontName)
            curLbl.Font = VB6.FontChangeSize(curLbl.Font, iSize)
            curLbl.Font = VB6.FontChangeBold(curLbl.Font, blnBold)
            curLbl.Font = VB6.FontChangeItalic(curLbl.Font, blnItalic)
            curLbl = Nothing

            curLbl = Me.lblBasicSearch
            curLbl.Font = VB6.FontChangeName(curLbl.Font, sFontName)
            curLbl.Font = VB6.FontChangeSize(curLbl.Font, iSize)
            curLbl.Font = VB6.FontChangeBold(curLbl.Font, blnBold)
            curLbl.Font = VB6.FontChangeItalic(curLbl.Font, blnItalic)
            curLbl = Nothing

            curFrame = Me.fraMWS
            curFrame.Font = VB6.FontChangeName(curFrame.Font, sFontName)
            curFrame.Font = VB6.FontChangeSize(curFrame.Font, iSize)
            curFrame.Font = VB6.FontChangeBold(curFrame.Font, blnBold)
            curFrame.Font = VB6.FontChangeItalic(curFrame.Font, blnItalic)

            ' adjust the groupbox according to its caption
            Dim nCurSize As Integer

            nCurSize = (CurrentGrp.MeasureString(curFrame.Text, curFrame.Font)).Width
            ' The graphics object is disposed once the last measurement has been taken.
            CurrentGrp.Dispose()

            If (nCurSize > HoldSize2) Then
                curFrame.Width = curFrame.Width + (nCurSize - HoldSize2)
            Else
                curFrame.Width = curFrame.Width - (HoldSize2 - nCurSize)
            End If

            curFrame = Nothing

            CHitListView1.ChangeFont(iSize, sFontName, blnBold, blnItalic)
            kwvKeywords.ChangeFont(iSize, sFontName, blnBold, blnItalic)

            ' fit the groupbox to the widest option
            Me.fraMWS.Width = Me.optExact.Width + 50
        Catch ex As Exception
            GNShowErrorMessage(gERR_CHANGE_FONT, System.Reflection.MethodBase.GetCurrentMethod.Name, vbExclamation)
        End Try
    End Function

    ''' <summary>
    ''' Sets one OLE colour as the back colour of this control, the option frame and its buttons;
    ''' the hit list and keyword view then recolour themselves, and the combo text colour is worked
    ''' out again.
    ''' </summary>
    Public Function ChangeColor(ByVal iColor As Integer)
        Try
            ' Since we are using a lot of labels no worries about the focus
            Me.BackColor = System.Drawing.ColorTranslator.FromOle(iColor)
            Me.fraMWS.BackColor = System.Drawing.ColorTranslator.FromOle(iColor)
            Me.picHolder.BackColor = System.Drawing.ColorTranslator.FromOle(iColor)
            Me.optFindAll.BackColor = System.Drawing.ColorTranslator.FromOle(iColor)
            Me.optFindAny.BackColor = System.Drawing.ColorTranslator.FromOle(iColor)
            Me.optExact.BackColor = System.Drawing.ColorTranslator.FromOle(iColor)
            Me.optPartial.BackColor = System.Drawing.ColorTranslator.FromOle(iColor)
            Me.lblAdvancedSearch.BackColor = System.Drawing.ColorTranslator.FromOle(iColor)
            Me.lblBasicSearch.BackColor = System.Drawing.ColorTranslator.FromOle(iColor)
            Me.chkMatchCase.BackColor = System.Drawing.ColorTranslator.FromOle(iColor)

            CHitListView1.ChangeColor(iColor)
            kwvKeywords.ChangeColor(iColor)
            SetInvalidColor(mbInvalidKeyword)
        Catch ex As Exception
            GNShowErrorMessage(gERR_CHANGE_COLOR, System.Reflection.MethodBase.GetCurrentMethod.Name, vbExclamation)
        End Try
    End Function

    ' sets the search string and searches for it
    Public Sub SearchString(ByVal sSearchString As String)
        Try
            If Len(sSearchString) > 0 Then
                ComboSearch.Text = sSearchString
                Call cmdSearch_Click(btnSearch, New System.EventArgs())
            End If
            ComboSearch.Focus()
        Catch ex As Exception
            GNShowErrorMessage(gERR_SEARCH_KB, System.Reflection.MethodBase.GetCurrentMethod.Name, vbExclamation)
        End Try
    End Sub

    Public Sub ClearItems()
        Try
            CHitListView1.ClearItems()
            lblProgressBar.Text = GNGetResString(gIDS_READY)
            lblProgressBar.Visible = True
            ProgressBar1.Visible = False
            ' Clearing the text runs ComboSearch_TextChanged, which disables the search button
            ' while the gate is open.
            ComboSearch.Text = vbNullString
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub
#End Region

#Region "Private method"
    ''' <summary>
    ''' The date is turned into an OA number and used as a count of seconds; the loop keeps handling
    ''' window events, so other handlers of this control can run during the wait.
    ''' </summary>
    Private Sub Delay(ByRef HowLong As Date)
        Try
            Dim ExpirationDate As Date
            ExpirationDate = DateAdd(DateInterval.Second, HowLong.ToOADate, Now)
            ' Do a busy wait until the expiration date is reached.
            Do While DateTime.Compare(ExpirationDate, Now) > 0
                System.Windows.Forms.Application.DoEvents()
            Loop
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets the control up for its host: exact phrase is disabled when run under the web parent,
    ''' the grids follow the CSearch settings, and the button gets its tooltip when the advanced
    ''' page is not offered. The category combo is then filled with the placeholder, "All" and each
    ''' category name that is not blank, with the placeholder selected.
    ''' </summary>
    Private Sub KB_SearchOCX_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer
        Dim objRegistry As CRegistry
        Dim objSearchCtrl As CSearch
        Dim avCategory() As String
        Dim strKBInstalPath As String

        Try
            objRegistry = New CRegistry
            objSearchCtrl = New CSearch
            If cWebInfo.miParent = mintWebParentValue Then
                optExact.Enabled = False 'when launched through Internet
            End If
            If objSearchCtrl.ShowResultGrid Then
                CHitListView1.ShowGrid = True
            Else
                CHitListView1.ShowGrid = False
            End If

            If objSearchCtrl.ShowKeywordIndexGrid Then
                Me.CKeywordsView1.ShowGrid = True
            Else
                CKeywordsView1.ShowGrid = False
            End If
            If Not objSearchCtrl.ShowAdvance Then
                ToolTip1.SetToolTip(btnSearch, KB_General.objResource.getString("str" & gID_SEARCH_FOR_ANY))
            End If
            strKBInstalPath = objRegistry.GetKBServer()
            ' Get all the categories of all the products
            avCategory = GetAllCategory(strKBInstalPath)

            ComboSearchCategory.Items.Add(objResource.getString("str" & gIDS_SELECT_CATEGORY))
            ComboSearchCategory.Items.Add("All")
            ' GetAllCategory's array always holds one empty entry, which this blank check drops.
            For i = 0 To avCategory.Length - 1
                If StrComp(Trim(avCategory(i)), "", vbBinaryCompare) <> 0 Then
                    ComboSearchCategory.Items.Add(avCategory(i))
                End If
            Next i
            ComboSearchCategory.SelectedIndex = 0
            Call AdjustControls(Me.ClientRectangle.Width, Me.ClientRectangle.Height)
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    Private Sub CKeywordsView1_evtKeywordSelected(ByVal Sender As Object, ByVal sKeyword As String) Handles CKeywordsView1.evtKeywordSelected
        Try
            ' The text change runs the keyword handler first, and the search then uses the chosen
            ' keyword.
            ComboSearch.Text = sKeyword
            Call cmdSearch_Click(btnSearch, New System.EventArgs())
        Catch ex As Exception
            GNShowErrorMessage(gERR_IDENTIFY_SEL_KEYWORD, System.Reflection.MethodBase.GetCurrentMethod.Name, vbExclamation)
        End Try
    End Sub

    Private Sub lblAdvancedSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblAdvancedSearch.Click
        Try
            ' On Click change advanced search to basic search.
            ShowAdvancedPage = Not ShowAdvancedPage
            ' Back on the advanced page the tooltip is cleared.
            ToolTip1.SetToolTip(btnSearch, "")
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ' lets the user stop a running search
    Public Function stopSearch()
        Try
            ' Before the first search the manager is Nothing, so this call ends in the message
            ' below.
            mobjSearchManager.StopSearch = True
            CHitListView1.StopShowResult = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "KB_Search" & System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Function

    'Adhoc Searching...
    Public Function initiateSearch(ByVal strSearchWord As String)
        Try
            If strSearchWord <> vbNullString Then
                ComboSearch.Text = strSearchWord
                ' Clearing the frame makes later navigations use the whole browser until
                ' TargetFrame is set again.
                msTargetFrame = vbNullString

                Call cmdSearch_Click(Me, Nothing)

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "KB_Search" & System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Function

    ' selects the completion of the typed text when the first keyword matches it
    Private Sub SelectKeyword()
        On Error Resume Next
        ' backspace and delete leave the text as typed
        If miKeyValue = Keys.Back Or miKeyValue = Keys.Delete Then Exit Sub
        If Len(Me.ComboSearch.Text) <> 0 And CKeywordsView1.lstKeywords.Items.Count > 0 Then
            If UCase(Mid$(ComboSearch.Text, 1)) = UCase(Mid$(CKeywordsView1.lstKeywords.Items.Item(0).Text, 1, Len(ComboSearch.Text))) Then
                Dim iSelectionStart As Integer
                iSelectionStart = Len(ComboSearch.Text) - Len(ComboSearch.SelectedText)
                ComboSearch.SelectionStart = iSelectionStart
                ComboSearch.SelectionLength = Len(ComboSearch.Text)
            End If
        End If
    End Sub

    ' opens the item chosen with the keyboard
    Private Sub CHitListView1_evtItemSelectedFromKeyboard(ByVal spath As String) Handles CHitListView1.evtItemSelectedFromKeyboard
        ' Keyboard selection goes straight to NavigateToPath, without the Word copy or the
        ' selection event.
        Call NavigateToPath(spath)
    End Sub

#Region "Private Methods"

    ''' <summary>
    ''' Returns the saved search words in file order, followed by one empty entry: two saved words
    ''' give three entries. A missing file gives a single empty entry.
    ''' </summary>
    Private Function GetPrevSearchWords() As String()
        Dim i As Integer
        Dim oSystemInfo As KB_Utilities.CSystemInfo
        Dim oXmlDom As System.Xml.XmlDocument
        Dim oXmlLst As System.Xml.XmlNodeList
        Dim avSearchWords(0) As String
        Dim strFilePath As String

        Try
            oSystemInfo = New KB_Utilities.CSystemInfo
            strFilePath = oSystemInfo.MyDocsLocation & "\" & "KB_PrevSearchwords.xml"

            If File.Exists(strFilePath) Then
                oXmlDom = New System.Xml.XmlDocument
                oXmlDom.XmlResolver = Nothing
                oXmlDom.Load(strFilePath)
                If Not oXmlDom Is Nothing Then
                    oXmlLst = oXmlDom.GetElementsByTagName("SearchWord")
                    For i = 0 To oXmlLst.Count - 1
                        avSearchWords(UBound(avSearchWords)) = Trim(oXmlLst(i).InnerText)
                        ReDim Preserve avSearchWords(UBound(avSearchWords) + 1)
                    Next i

                End If
            End If
            GetPrevSearchWords = avSearchWords
        Catch ex As Exception
            MessageBox.Show(ex.Message, "KB_Search" & " : " & System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Function

    ''' <summary>
    ''' Adds a search word at the top of the saved list. A blank word exits at once, because an
    ''' empty string compares equal to Nothing here. A missing file is first created with comment
    ''' headers and an empty WORDS root. An older copy of the same word is removed; when there is
    ''' none and the list exceeds ten, the eleventh, oldest entry is dropped.
    ''' </summary>
    Private Sub SaveSearchWord(ByVal strSearchWord)
        Dim i As Integer
        Dim objSystemInfo As KB_Utilities.CSystemInfo
        Dim objFSO As Interop.Scripting.FileSystemObject
        Dim objSAXAttributes As Interop.MSXML2.SAXAttributes
        Dim mxWriter As Interop.MSXML2.MXXMLWriter
        Dim oFileStream As Interop.Scripting.TextStream
        Dim isContentHandler As Interop.MSXML2.IVBSAXContentHandler
        Dim oXmlDom As System.Xml.XmlDocument
        Dim oXmlNode As System.Xml.XmlNode
        Dim oXmlLst As System.Xml.XmlNodeList
        Dim WordNode As System.Xml.XmlNode
        Dim strFilePath As String
        Dim bMatch As Boolean

        Try
            If strSearchWord = Nothing Then Exit Sub
            objSystemInfo = New KB_Utilities.CSystemInfo
            strFilePath = objSystemInfo.MyDocsLocation & "\" & "KB_PrevSearchwords.xml"

            If Not File.Exists(strFilePath) Then

                objFSO = New Interop.Scripting.FileSystemObject
                objSAXAttributes = New Interop.MSXML2.SAXAttributes
                mxWriter = New Interop.MSXML2.MXXMLWriter
                ' True overwrites any existing file. False writes ASCII, which is why the
                ' declaration can say UTF-8 for plain text.
                oFileStream = objFSO.CreateTextFile(strFilePath, True, False)
                oFileStream.WriteLine("<?xml version=""1.0"" encoding=""UTF-8""?>")
                oFileStream.WriteLine("<!-- Honeywell International, ACS, Industry Solutions-->")
                oFileStream.WriteLine("<!-- Experion PKS - Knowledge Builder Tools-->")
                oFileStream.WriteLine("<!-- PST Knowledge Builder Previous Search words File -->")
                oFileStream.WriteLine(" <!--" & Today & "-->")
                oFileStream.WriteLine("<!-- Version 0.1-->")
                oFileStream.WriteLine(" <!-- Information 'support@kbtools.example' -->")
                ' The file already has its own declaration, so the writer adds only the indented
                ' empty WORDS root.
                mxWriter.indent = True
                mxWriter.omitXMLDeclaration = True
                isContentHandler = mxWriter
                isContentHandler.startDocument()
                isContentHandler.startElement("", "", "WORDS", objSAXAttributes)
                isContentHandler.endElement("", "", "WORDS")
                oFileStream.Write(mxWriter.output)
                oFileStream.Close()
            End If

            oXmlDom = New System.Xml.XmlDocument
            oXmlDom.XmlResolver = Nothing
            oXmlDom.Load(strFilePath)

            If Not oXmlDom Is Nothing Then

                WordNode = oXmlDom.SelectSingleNode("WORDS")
                ' The new word is always put first, so index 0 is the word just added.
                oXmlNode = oXmlDom.CreateNode(System.Xml.XmlNodeType.Element, "", "SearchWord", "")
                oXmlNode.InnerText = strSearchWord
                If WordNode.FirstChild Is Nothing Then
                    WordNode.AppendChild(oXmlNode)
                Else
                    oXmlDom.SelectSingleNode("WORDS").InsertBefore(oXmlNode, oXmlDom.SelectSingleNode("WORDS").FirstChild)

                End If

                ' remove an older copy of the word, or the oldest word beyond ten
                oXmlLst = oXmlDom.GetElementsByTagName("SearchWord")
                bMatch = False

                ' The search starts at 1 to skip the new entry and compares case-sensitively; an
                ' existing "pump" at index 4 is removed, moving the word to the top with the count
                ' unchanged.
                For i = 1 To oXmlLst.Count - 1
                    If StrComp(oXmlLst(i).InnerText, strSearchWord, vbBinaryCompare) = 0 Then
                        bMatch = True
                        Exit For
                    End If
                Next i

                If bMatch = True Then
                    WordNode.RemoveChild(oXmlLst(i))

                ElseIf oXmlLst.Count > 10 Then
                    WordNode.RemoveChild(oXmlLst(10))
                End If
                oXmlDom.Save(strFilePath)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "KB_Search : " & System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    Private Sub KB_SearchOCX_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave

        ' Whatever is in the combo when focus leaves is saved, even if it was never searched.
        SaveSearchWord(Trim(ComboSearch.Text))

    End Sub

    Private Sub KB_SearchOCX_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        Dim avPrevSearchWords() As String
        Dim i As Integer

        Try
            ' The drop-down is rebuilt from the file each time, newest first, skipping the empty
            ' trailing entry.
            ComboSearch.Items.Clear()
            avPrevSearchWords = GetPrevSearchWords()

            For i = 0 To avPrevSearchWords.Length - 1
                If avPrevSearchWords(i) <> vbNullString Then
                    ComboSearch.Items.Add(avPrevSearchWords(i))
                End If
            Next i
        Catch ex As Exception
            MessageBox.Show(ex.Message, "KB_Search" & System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Gathers the trimmed category names from each product's categories file that exists under the
    ''' server's Docs folder. Duplicates are skipped by an exact, case-sensitive match. The array
    ''' keeps one empty slot at the end and is then sorted: products holding Valves, Pumps and Pumps
    ''' give ["", "Pumps", "Valves"].
    ''' </summary>
    Private Function GetAllCategory(ByVal strServerPath As String) As String()
        Dim oXmlDoc As System.Xml.XmlDocument
        Dim strKBPath As String
        Dim strCategoryNm As String
        Dim oXmlList As System.Xml.XmlNodeList
        Dim avCategoryNm(0) As String
        Dim oProColl As Collection
        Dim oContentRepositories As CKBContentRepositories
        Dim i As Integer
        Dim j As Integer

        Try
            oXmlDoc = New System.Xml.XmlDocument
            oXmlDoc.XmlResolver = Nothing
            oContentRepositories = New CKBContentRepositories
            oProColl = oContentRepositories.GetAvailableProducts

            ' The product collection is 1-based; one XmlDocument is reused, each Load replacing
            ' the last file's content.
            For j = 1 To oProColl.Count
                strKBPath = strServerPath & "Docs\" & oProColl.Item(j) & "\KB_BookCategories.xml"
                If System.IO.File.Exists(strKBPath) Then
                    ' Load xml file
                    oXmlDoc.Load(strKBPath)
                    ' get all the Categories
                    oXmlList = oXmlDoc.GetElementsByTagName("CategoryName")
                    If Not (oXmlList Is Nothing) Then
                        For i = 0 To oXmlList.Count - 1
                            strCategoryNm = Trim(oXmlList.Item(i).InnerText)
                            If Array.IndexOf(avCategoryNm, strCategoryNm) = -1 Then
                                avCategoryNm(UBound(avCategoryNm)) = strCategoryNm
                                ReDim Preserve avCategoryNm(UBound(avCategoryNm) + 1)

                            End If
                        Next
                    End If
                End If
            Next
            ' then sort the category names
            Array.Sort(avCategoryNm)
            GetAllCategory = avCategoryNm
        Catch ex As Exception
            MessageBox.Show(ex.Message, "KB_Search" & System.Reflection.MethodBase.GetCurrentMethod.Name)
        End Try
    End Function

    Private Sub ComboSearchCategory_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboSearchCategory.SelectedValueChanged
        ' A new category enables the search only when there is text to search for.
        If Len(Trim(Me.ComboSearch.Text)) > 0 Then
            btnSearch.Enabled = True
        End If

    End Sub

#End Region

#End Region

End Class
