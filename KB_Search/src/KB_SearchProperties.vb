' A user control that lets the user pick, for each available product, whether its content is shown
' and whether it is searched. It also holds the display options (hit-highlight colour, result and
' keyword grids, hits by book set) and a maximum search result length. InitialLoad builds the grid
' and one pair of check boxes per product from GetAvailableProducts, then ReadProperties pushes
' registry values through the property setters, which disable the save button so a freshly loaded
' state counts as unchanged. User edits enable the save button again; SaveProperties validates the
' input, compares it with the registry through IsModified and IsContentKBsModified, writes the
' settings and raises events so the host can reload. Check-box indexes run from 0 to mlUBound-1
' while the product collection is 1-based, so box i always pairs with product i+1.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility.VB6
Public Class KB_SearchProperties
	Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Resize helper that holds per-control resize flags, the minimum size and the previous size;
    ''' it is created in UserControl_Initialize, and while it is Nothing both resize routines do
    ''' nothing.
    ''' </summary>
    Dim mobjResizeCtl As CResizeControls
    ''' <summary>
    ''' Hit-highlight colour as an OLE colour integer, read and written only through
    ''' HitHighlightColor.
    ''' </summary>
    Private miHitColor As Integer
    ''' <summary>
    ''' Backing flag for IsKBModified; IsModified resets it to False and sets it True only when the
    ''' hidden search areas differ from the registry, and SaveProperties writes those areas only
    ''' when it is True.
    ''' </summary>
    Private mbLoadKeyWords As Boolean
    ''' <summary>
    ''' Number of products loaded by UpdateFlexGrid; every loop over chkSearch/chkContent runs from
    ''' 0 to mlUBound-1, so until UpdateFlexGrid has run those loops, and the Hide*Areas setters, do
    ''' nothing.
    ''' </summary>
    Private mlUBound As Integer
    ''' <summary>
    ''' Error text built by the UpdateFlexGrid error handler.
    ''' </summary>
    Private gstrMsg As String


    ''' <summary>
    ''' Raised by SaveProperties right after a changed content hide list is written to the registry.
    ''' </summary>
    Public Event evtLoadTree(ByVal Sender As System.Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Raised by SaveProperties on every save that passes validation, after all display settings
    ''' and the result length are stored.
    ''' </summary>
    Public Event evtSearchLoadOtherSetting(ByVal Sender As System.Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Raised only when the search hide list changed and IsKBModified is set, after that list is
    ''' written.
    ''' </summary>
    Public Event evtSearchLoadBookSetsSearchWords(ByVal Sender As System.Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Unchecking a content box also unchecks the search box of the same product, and the chkSearch
    ''' handler does the reverse, so a checked search box always implies a checked content box.
    ''' </summary>
    Private Sub chkContent_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkContent.CheckStateChanged
		
		Dim Index As Integer = chkContent.GetIndex(eventSender)
		If chkContent(Index).CheckState = System.Windows.Forms.CheckState.Unchecked Then
			chkSearch(Index).CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
        ' Programmatic changes, such as those made by the Hide*Areas setters, also land here;
        ' those setters disable Save again when they finish.
        btnSaveSetting.Enabled = True
		
	End Sub
	
	''' <summary>
	''' Forcing the content box to Checked fires its own handler, but that handler acts only on
	''' Unchecked, so the two handlers never call each other in a loop.
	''' </summary>
	Private Sub chkSearch_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkSearch.CheckStateChanged
		
		Dim Index As Integer = chkSearch.GetIndex(eventSender)
		If chkSearch(Index).CheckState = System.Windows.Forms.CheckState.Checked Then
			chkContent(Index).CheckState = System.Windows.Forms.CheckState.Checked
		End If
        btnSaveSetting.Enabled = True

	End Sub
	
	''' <summary>
	''' The option check boxes only enable Save; their values are read through the Show* properties
	''' at save time.
	''' </summary>
	Private Sub chkShowKeywordGrid_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkShowKeywordGrid.CheckStateChanged
		Try
            btnSaveSetting.Enabled = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try
    End Sub
	
	Private Sub chkShowResultGrid_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkShowResultGrid.CheckStateChanged
		Try
            btnSaveSetting.Enabled = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try

    End Sub
	
	Private Sub chkShowSearchHits_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkShowSearchHits.CheckStateChanged
		Try
            btnSaveSetting.Enabled = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try

    End Sub
	
	''' <summary>
	''' SaveProperties shows its own messages and disables the button only when the save succeeds,
	''' so a rejected save leaves Save enabled.
	''' </summary>
	Private Sub cmdSaveSetting_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSaveSetting.Click
		Try
            SaveProperties()
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try

    End Sub
	
	''' <summary>
	''' Scrolling moves the grid rows, so the check boxes laid over the cells must be repositioned
	''' and shown or hidden to follow them.
	''' </summary>
	Private Sub flgKBS_Scroll(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles flgKBS.Scroll
		Try
            moveControls()
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the resize helper, registers the resize flags and the initial size, then sets the
    ''' localized captions. Errors raised while creating the helper are skipped silently. After the
    ''' second On Error, each error shows a message and resumes at the next statement, so the
    ''' remaining captions are still set.
    ''' </summary>
    Private Sub UserControl_Initialize()
        On Error GoTo ErrHandler
        'Resize control class initialization
        mobjResizeCtl = New CResizeControls()


        On Error GoTo ErrHandlerMsg
        ' mobjResizeCtl is a private member of type CResizeControls
        If Not (mobjResizeCtl Is Nothing) Then
            If mobjResizeCtl.bInitObjects() Then
                mobjResizeCtl.bSetControlInfo(Frame1.Name, CResizeControls.enumResizeConstants.RESIZE_HOR)
                mobjResizeCtl.bSetControlInfo(frmSearchTab.Name, CResizeControls.enumResizeConstants.RESIZE_HOR)
                mobjResizeCtl.bSetControlInfo(flgKBS.Name, CResizeControls.enumResizeConstants.RESIZE_BOTH)
                mobjResizeCtl.bSetControlInfo(frmSearchTab.Name, CResizeControls.enumResizeConstants.ANCHORE_LEFT)
                ' The two flags are combined by addition; AdjustControls tests each one with a
                ' bitwise And.
                mobjResizeCtl.bSetControlInfo(btnSaveSetting.Name, CResizeControls.enumResizeConstants.ANCHORE_RIGHT + CResizeControls.enumResizeConstants.ANCHORE_TOP)
                ' The initial size is in twips: the width is the grid's right edge, and the height
                ' is the bottom of the save button plus Frame1's top offset. For example, a grid
                ' at Left 8 with Width 400 gives 408 pixels before conversion.
                mobjResizeCtl.SetInitialSize(PixelsToTwipsX((flgKBS.Width) + (flgKBS.Left)), PixelsToTwipsY((btnSaveSetting.Top) + (btnSaveSetting.Height) + (Frame1.Top)))
            End If
        End If

        'TAR 358050
        chkShowSearchHits.Text = GNGetResString(gIDS_SHOWHITSBYRELEASE) 'Show search results by book set
        lblHitHighlight.Text = GNGetResString(gIDS_HITHIGHLIGHTCOLOR) 'Hit highlight
        btnChangeColor.Text = GNGetResString(gIDS_CHANGE) 'Change ..
        chkShowResultGrid.Text = GNGetResString(gIDS_SHOWRESULTGRID) 'Show search results grid
        chkShowKeywordGrid.Text = GNGetResString(gIDS_SHOWINDEXGRID) 'Show search keyword grid
        lblSearchResultLength.Text = objResource.getString("str" + gIDS_SEARCHRESULTLENGTH.ToString) 'Search Result Length
        lblMax.Text = objResource.getString("str" + gIDS_Max.ToString) '(Max 4000)

        ' Setting the captions is not a user edit, so Save starts disabled.
        btnSaveSetting.Enabled = False
        On Error GoTo 0

        Exit Sub
' Errors raised before the second On Error are skipped silently.
ErrHandler:
        Resume Next
ErrHandlerMsg:
        'TAR 358050
        GNShowErrorMessage(gERR_INIT_KB_SEARCH_OCX_PP, "KB_SearchProperties Initialize", MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
        ' Execution continues after the message, so one failing caption does not stop the rest of
        ' initialization.
        Resume Next

    End Sub

    ''' <summary>
    ''' Resizes every control that has registered flags by the change from the previously stored
    ''' size, then applies a fixed layout to the frames, grid and button. For example, a previous
    ''' width of 6000 and a new width of 6600 give lDeltaX 600, so a RESIZE_HOR control 5000 wide
    ''' becomes 5600 and an ANCHORE_LEFT control moves right by 600.
    ''' </summary>
    Private Sub AdjustControls(ByVal iCtlWidth As Integer, ByVal iCtlHeight As Integer)
        'Called when control is resized
        ' DateCreated: 9/3/2002
        'Returns: nothing
        '----------------------------------------------------------------------

        On Error GoTo ErrHandler

        ' Without the helper there are no flags or previous size to work from.
        If (mobjResizeCtl Is Nothing) Then
            Return
        End If

        'TAR 358154
        If mobjResizeCtl.MinWidth Then
            If iCtlWidth < mobjResizeCtl.MinWidth Then
                iCtlWidth = mobjResizeCtl.MinWidth
            End If
        End If

        If mobjResizeCtl.MinHeight Then
            If iCtlHeight < mobjResizeCtl.MinHeight Then
                iCtlHeight = mobjResizeCtl.MinHeight
            End If
        End If

        
        'Calculate new size to original control size
        Dim lNewLeft, lNewTop, lNewWidth, lNewHeight, lResizeFlags, lDeltaX, lDeltaY As Integer
        Dim sCtlInfoVal As String

        lDeltaX = iCtlWidth - mobjResizeCtl.PrevCX
        lDeltaY = iCtlHeight - mobjResizeCtl.PrevCY
        ' Nothing moves while PrevCX is zero or the size is unchanged; PrevCX and PrevCY are
        ' updated only at the end, so an early exit leaves them as they were.
        If (mobjResizeCtl.PrevCX = 0) Or ((lDeltaX = 0) And (lDeltaY = 0)) Then
            'Exit as no size changes
            Exit Sub
        End If

        'For each control on the form
        For Each ctrl As System.Windows.Forms.Control In Me.Controls
            'Check if control info is set
            sCtlInfoVal = ctrl.Name & ctrl.Tag
            ' The lookup key is the control's Name followed by its Tag; a result of -1 means no
            ' flags are registered and the control is left alone.
            lResizeFlags = mobjResizeCtl.Item(sCtlInfoVal)

            If lResizeFlags <> -1 Then
                'Perform resize action
                lNewLeft = ctrl.Left
                lNewWidth = ctrl.Width
                lNewTop = ctrl.Top
                lNewHeight = ctrl.Height

                ' Each flag is tested with a bitwise And, and under Option Strict Off any nonzero
                ' result counts as True.
                If (lResizeFlags And CResizeControls.enumResizeConstants.RESIZE_HOR) Then
                    'Increase size horizontally
                    lNewWidth = lNewWidth + lDeltaX
                End If
                If (lResizeFlags And CResizeControls.enumResizeConstants.ANCHORE_LEFT) Then
                    'Move control relative to lDeltaX horizontal (left)
                    'to keep it anchored to right
                    lNewLeft = lNewLeft + lDeltaX
                End If
                If (lResizeFlags And CResizeControls.enumResizeConstants.RESIZE_VER) Then
                    'Increase size vertically
                    lNewHeight = lNewHeight + lDeltaY
                End If
                If (lResizeFlags And CResizeControls.enumResizeConstants.ANCHORE_BOTTOM) Then
                    'Move control relative to lDeltaY vertical (Top)
                    ' to keep anchored to bottom
                    lNewTop = lNewTop + lDeltaY
                End If
                If (lResizeFlags And CResizeControls.enumResizeConstants.ANCHORE_RIGHT) Then
                    'Centre horizontally (using FindForm since
                    ' usercontrol has no size - only parent)
                    With ctrl
                        If Not (.FindForm Is Nothing) Then
                            ' Centres the control in its parent form's width using integer
                            ' division; if the control has no form, the left position is kept.
                            lNewLeft = (.FindForm.Width - lNewWidth) \ 2
                        End If
                    End With

                End If

                With ctrl
                    .Left = lNewLeft
                    .Width = lNewWidth
                    .Top = lNewTop
                    .Height = lNewHeight
                    ' These three controls are then given the control's width less 50 pixels
                    ' converted to twips, which overrides whatever their flags produced.
                    Select Case .Name
                        Case Frame1.Name, frmSearchTab.Name, btnSaveSetting.Name
                            .Width = Width - PixelsToTwipsX(50)
                    End Select

                End With

            End If
        Next

        ' After the loop the grid is sized to Frame1 less a margin, and Save is placed just below
        ' frmSearchTab, right-aligned with it.
        frmSearchTab.Width = Width - PixelsToTwipsX(50)
        flgKBS.Width = Frame1.Width - PixelsToTwipsX(50)
        flgKBS.Height = Frame1.Height - PixelsToTwipsY(50)
        'Save Settings Button
        btnSaveSetting.Top = frmSearchTab.Top + frmSearchTab.Height + PixelsToTwipsY(50)
        btnSaveSetting.Left = frmSearchTab.Left + frmSearchTab.Width - btnSaveSetting.Width

        'Save current size
        mobjResizeCtl.PrevCX = iCtlWidth
        mobjResizeCtl.PrevCY = iCtlHeight

        Exit Sub
' Errors are cleared and execution resumes at the next statement, so one failing control does not
' stop the rest.
ErrHandler:
        Err.Clear()
        Resume Next
    End Sub

    ''' <summary>
    ''' Keeps Frame1, the grid and frmSearchTab 50 twips from the left and 100 twips narrower than
    ''' their container, and right-aligns Save 100 twips in. For example, at 15 twips per pixel a
    ''' control 600 pixels wide is 9000 twips, so Frame1 becomes the pixel equivalent of 8900 twips.
    ''' </summary>
    Private Sub KB_SearchProperties_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        'Called when control is resized
        ' DateCreated: 9/3/2002
        'Returns: nothing
        '----------------------------------------------------------------------

        'UPGRADE_NOTE: Static mbDesignMode was upgraded to mbDesignMode_Init.
        Static mbDesignMode_Init As Boolean

        Try
            ' Layout starts only after UserControl_Initialize has created the resize helper.
            If (Not mobjResizeCtl Is Nothing) Then
                If Not Me.DesignMode And Not mbDesignMode_Init Then
                    mbDesignMode_Init = True
                End If
                Frame1.Left = TwipsToPixelsX(50)
                Frame1.Width = TwipsToPixelsX(PixelsToTwipsX((Width)) - 100)
                'UPGRADE_NOTE: AxMSFlexGridLib.AxMSFlexGrid property flgKBS.Left was upgraded to flgKBS.PixelLeft.
                flgKBS.Left = TwipsToPixelsX(50)
                'UPGRADE_NOTE: AxMSFlexGridLib.AxMSFlexGrid property flgKBS.Width was upgraded to flgKBS.PixelWidth.
                flgKBS.Width = TwipsToPixelsX(PixelsToTwipsX((Frame1.Width)) - 100)
                frmSearchTab.Left = TwipsToPixelsX(50)
                frmSearchTab.Width = TwipsToPixelsX(PixelsToTwipsX((Width)) - 100)
                btnSaveSetting.Left = TwipsToPixelsX(PixelsToTwipsX((Width)) - PixelsToTwipsX((btnSaveSetting.Width)) - 100)

            End If
        Catch ex As Exception
            GNShowErrorMessage(gERR_INIT_KB_SEARCH_OCX_PP, System.Reflection.MethodInfo.GetCurrentMethod.Name, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the colour dialog seeded with the current highlight colour and stores the chosen
    ''' colour only if its OLE value differs.
    ''' </summary>
    Private Sub cmdChangeColor_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnChangeColor.Click
        Dim dlgColor As frmPickConfig
        Try
            dlgColor = New frmPickConfig

            dlgColor.DialogType = frmPickConfig.eCentreCDlgTypes.eCDLColor
            dlgColor.Owner_Renamed = System.Windows.Forms.Screen.PrimaryScreen

            With dlgColor.CommonDlg
                .Flags = 1
                .CancelError = False
                .Color = System.Drawing.ColorTranslator.FromOle(HitHighlightColor)
                .ShowColor()
            End With
            ' Colours are compared as OLE integers, so a choice equal to the current colour leaves
            ' the property untouched.
            If System.Drawing.ColorTranslator.ToOle(dlgColor.CommonDlg.Color) <> HitHighlightColor Then
                HitHighlightColor = System.Drawing.ColorTranslator.ToOle(dlgColor.CommonDlg.Color)
            End If
            dlgColor.Close()
            ' Setting HitHighlightColor disables Save, so it is enabled again here; this runs even
            ' when the colour is unchanged.
            btnSaveSetting.Enabled = True
        Catch ex As Exception
            GNShowErrorMessage(gERR_CHANGE_HIT_COLOR, System.Reflection.MethodInfo.GetCurrentMethod.Name, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
        End Try
    End Sub

    'UPGRADE_NOTE: DefaultValue attribute for property ShowHitResultByRelease was removed.
    Public Property ShowHitResultByRelease() As Boolean
        Get
            Try
                ' Only Unchecked maps to False, so an Indeterminate state reads as True.
                ShowHitResultByRelease = CBool(IIf(chkShowSearchHits.CheckState = System.Windows.Forms.CheckState.Unchecked, False, True))
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)

            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                ' Changing CheckState fires the change handler, which enables Save; the next line
                ' then disables it, because values set through this property come from code such
                ' as ReadProperties, not the user.
                chkShowSearchHits.CheckState = IIf(Value, CheckState.Checked, CheckState.Unchecked)
                btnSaveSetting.Enabled = False
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try

        End Set
    End Property

    ''' <summary>
    ''' Builds a list of the product names whose search box is unchecked, each followed by ";". For
    ''' example, with products A, B and C and only B unchecked, the result is "B;". With nothing
    ''' unchecked the result is Nothing. Products are fetched again on each call, so their order
    ''' must match the order UpdateFlexGrid used.
    ''' </summary>
    Public Property HideSearchAreas() As String
        Get
            Dim lLoop As Integer
            Dim Products As Collection
            Dim objContentRepositories As KB_Utilities.CKBContentRepositories
            Try
                objContentRepositories = New KB_Utilities.CKBContentRepositories
                Products = objContentRepositories.GetAvailableProducts()
                HideSearchAreas = Nothing
                Dim sHideArea As String = Nothing
                For lLoop = 0 To mlUBound - 1
                    If chkSearch(lLoop).CheckState = System.Windows.Forms.CheckState.Unchecked Then
                        ' The collection is 1-based while the box array is 0-based, hence lLoop +
                        ' 1.
                        sHideArea = sHideArea & Products.Item(lLoop + 1) & ";"
                    End If
                Next
                HideSearchAreas = sHideArea
            Catch ex As Exception
                GNShowErrorMessage(gERR_GET_HIDDEN_AREAS, System.Reflection.MethodInfo.GetCurrentMethod.Name, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)

            End Try

        End Get
        Set(ByVal Value As String)
            ' Checks every search box, then unchecks each product whose name exactly equals an
            ' item of the semicolon-separated Value. A trailing ";" yields an empty last item,
            ' which matches no product with a non-empty name.
            Try
                Dim Products As Collection
                Dim objContentRepositories As KB_Utilities.CKBContentRepositories
                objContentRepositories = New KB_Utilities.CKBContentRepositories
                Products = objContentRepositories.GetAvailableProducts()

                Dim sValue() As String 'Products to hide, separated by ";"
                'TAR 358556
                sValue = Split(Value, ";")
                Dim UpperLength As Integer = GNlngGetArraySize(sValue)
                Dim k As Integer = UpperLength
                Dim i, j As Integer
                Dim max As Integer = mlUBound
                ' Checking a search box fires its handler, which also checks that product's
                ' content box, so this setter can turn content boxes on.
                For j = 0 To mlUBound - 1
                    chkSearch(j).CheckState = System.Windows.Forms.CheckState.Checked
                Next
                sValue = Split(Value, ";")
                k = GNlngGetArraySize(sValue)
                Dim lw_i As Integer
                ' Every product is compared with every item of Value; i walks the 1-based
                ' collection, and box i - 1 is the matching index.
                For i = 1 To max
                    For lw_i = 0 To k - 1
                        If Products.Item(i) = sValue(lw_i) Then
                            chkSearch(i - 1).CheckState = System.Windows.Forms.CheckState.Unchecked
                        End If
                    Next
                Next
                ' This setter only loads a state, so Save is turned off after the handlers have
                ' enabled it.
                btnSaveSetting.Enabled = False

            Catch ex As Exception
                GNShowErrorMessage(gERR_SET_HIDDEN_AREAS, System.Reflection.MethodInfo.GetCurrentMethod.Name, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)

            End Try

        End Set
    End Property

    ''' <summary>
    ''' Same as HideSearchAreas but for the content boxes, giving a ";"-terminated list of unchecked
    ''' products, or Nothing when none are unchecked.
    ''' </summary>
    Public Property HideContentAreas() As String
        Get
            Dim lLoop As Integer
            Dim Products As Collection
            Dim objContentRepositories As KB_Utilities.CKBContentRepositories
            Try
                objContentRepositories = New KB_Utilities.CKBContentRepositories
                Products = objContentRepositories.GetAvailableProducts()
                Dim sHideArea As String = Nothing
                For lLoop = 0 To mlUBound - 1
                    If chkContent(lLoop).CheckState = System.Windows.Forms.CheckState.Unchecked Then
                        sHideArea = sHideArea & Products.Item(lLoop + 1) & ";"
                    End If
                Next
                HideContentAreas = sHideArea
            Catch ex As Exception
                GNShowErrorMessage(gERR_GET_HIDDEN_AREAS, System.Reflection.MethodInfo.GetCurrentMethod.Name, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)

            End Try


        End Get
        Set(ByVal Value As String)
            ' Checks every content box, then unchecks each product named in Value; a trailing
            ' empty item matches no product with a non-empty name.
            Try
                Dim Products As Collection
                Dim objContentRepositories As KB_Utilities.CKBContentRepositories

                objContentRepositories = New KB_Utilities.CKBContentRepositories
                Products = objContentRepositories.GetAvailableProducts()

                Dim sValue() As String 'Products to hide, separated by ";"
                'TAR 358556
                sValue = Split(Value, ";")
                Dim UpperLength As Integer = GNlngGetArraySize(sValue)
                Dim k As Integer = UpperLength
                Dim i, j As Integer
                Dim max As Integer = mlUBound
                ' Checking content boxes leaves the search boxes as they are, because the
                ' chkContent handler acts only on Unchecked.
                For j = 0 To mlUBound - 1
                    chkContent(j).CheckState = System.Windows.Forms.CheckState.Checked
                Next
                sValue = Split(Value, ";")
                k = GNlngGetArraySize(sValue)
                Dim lw_i As Integer
                For i = 1 To max
                    For lw_i = 0 To k - 1
                        If Products.Item(i) = sValue(lw_i) Then
                            ' Unchecking a content box fires its handler, which also unchecks that
                            ' product's search box.
                            chkContent(i - 1).CheckState = System.Windows.Forms.CheckState.Unchecked
                        End If
                    Next
                Next
                btnSaveSetting.Enabled = False
            Catch ex As Exception
                GNShowErrorMessage(gERR_SET_HIDDEN_AREAS, System.Reflection.MethodInfo.GetCurrentMethod.Name, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
            End Try
        End Set

    End Property

    'UPGRADE_NOTE: DefaultValue attribute for property HitHighlightColor was removed.
    Public Property HitHighlightColor() As Integer
        Get
            Try
                ' Returns the stored OLE value and does not read the label's colour.
                HitHighlightColor = miHitColor
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try
        End Get
        Set(ByVal Value As Integer)
            Try
                miHitColor = Value
                ' The swatch label shows the colour; Save is disabled because this is a loaded
                ' value.
                lblHitColor.BackColor = System.Drawing.ColorTranslator.FromOle(Value)
                btnSaveSetting.Enabled = False
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try

        End Set
    End Property
    'UPGRADE_NOTE: DefaultValue attribute for property ShowResultGrid was removed.
    Public Property ShowResultGrid() As Boolean
        Get
            Try
                ' Indeterminate reads as True, as in ShowHitResultByRelease.
                ShowResultGrid = CBool(IIf(chkShowResultGrid.CheckState = System.Windows.Forms.CheckState.Unchecked, False, True))
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            Try
                ' The change handler enables Save first; disabling it afterwards marks the value
                ' as loaded rather than edited.
                chkShowResultGrid.CheckState = IIf(Value, CheckState.Checked, CheckState.Unchecked)
                btnSaveSetting.Enabled = False
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try

        End Set
    End Property

    'UPGRADE_NOTE: DefaultValue attribute for property ShowKeywordIndexGrid was removed.
    Public Property ShowKeywordIndexGrid() As Boolean
        Get
            Try
                ' Any state other than Unchecked reads as True.
                ShowKeywordIndexGrid = CBool(IIf(chkShowKeywordGrid.CheckState = System.Windows.Forms.CheckState.Unchecked, False, True))
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            Try
                ' Same enable-then-disable sequence as the other setters.
                chkShowKeywordGrid.CheckState = IIf(Value, CheckState.Checked, CheckState.Unchecked)
                btnSaveSetting.Enabled = False
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try

        End Set
    End Property
    ''' <summary>
    ''' Tells SaveProperties whether IsModified found a change in the hidden search areas, as
    ''' opposed to a change in the display options only.
    ''' </summary>
    Public Property IsKBModified() As Boolean
        Get
            Try
                IsKBModified = mbLoadKeyWords
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            Try
                mbLoadKeyWords = Value
            Catch ex As Exception
                MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            End Try

        End Set
    End Property

    ''' <summary>
    ''' Order of steps: check the result length, require at least one checked content box and one
    ''' checked search box, then write the search hide list (only when IsModified and IsKBModified
    ''' are both True), then the content hide list (only when it changed). It then always writes the
    ''' four display settings and the result length, raises evtSearchLoadOtherSetting and confirms.
    ''' Every early exit leaves Save enabled.
    ''' </summary>
    Public Sub SaveProperties()
        Dim bContent As Boolean
        Dim bSearch As Boolean
        Dim bKBModified As Boolean
        Dim lLoop As Integer

        Dim objDLLSearch As KB_Utilities.CSearch = New KB_Utilities.CSearch

        bSearch = False
        bContent = False
        Try

            ' Val reads the leading number in the text, so "" or "abc" gives 0, which the next
            ' check rejects.
            If Val(txtMaxEntries.Text) > giMAX_SEARCH_LENGTH Then
                MsgBox(objResource.getString("str" + gID_SEARCH_RESULT_LENGTH.ToString), MsgBoxStyle.Information, objResource.getString("str" + gIDS_KB_NAME.ToString))
                Exit Sub
            End If

            If Val(txtMaxEntries.Text) <= 0 Then
                MsgBox(objResource.getString("str" + gIDS_VALID_LENGTH.ToString), MsgBoxStyle.Information, objResource.getString("str" + gIDS_KB_NAME.ToString))
                Exit Sub
            End If

            ' Because a checked search box forces its content box on, bSearch being True normally
            ' implies bContent is True too.
            For lLoop = 0 To mlUBound - 1
                If chkContent(lLoop).CheckState = System.Windows.Forms.CheckState.Checked Then
                    bContent = True
                End If
                If chkSearch(lLoop).CheckState = System.Windows.Forms.CheckState.Checked Then
                    bSearch = True
                End If
            Next

            'Change caption and showmsg if necessary
            If bSearch = False Or bContent = False Then
                Err.Clear()
                MsgBox(objResource.getString("str" + gIDS_ATLEAST_ONEBOOK.ToString), MsgBoxStyle.Information, "KB_SearchProperties SaveProperties")
                Exit Sub
            End If

            'HideArea
            bKBModified = IsModified()

            ' Writing the list requires both conditions: a search-area change sets IsKBModified to
            ' True, while a display-only change leaves it False.
            If bKBModified = True AndAlso IsKBModified Then
                'Static Resource Changed, make changes only when L1 switch is not off
                'Save property into registry.
                GNSaveRegistry(gsPROP_HIDEAREAS, HideSearchAreas)
                RaiseEvent evtSearchLoadBookSetsSearchWords(Me, Nothing)
            End If

            'Raise new Event
            Dim bIsContentKBsModified As Boolean = IsContentKBsModified()
            ' The content list is compared on its own, so it is saved even when the search list is
            ' unchanged.
            If bIsContentKBsModified Then
                GNSaveRegistry(gsPROP_CONTENTHIDEAREAS, HideContentAreas)
                'Events Used for EPL 
                RaiseEvent evtLoadTree(Me, Nothing)
            End If

            GNSaveRegistry(gsPROP_SHOWHITRESBYREL, ShowHitResultByRelease)
            GNSaveRegistry(gsPROP_HITHIGHLIGHTCOLOR, HitHighlightColor)

            GNSaveRegistry(gsPROP_SHOWKEYWORDINDEXGRID, ShowKeywordIndexGrid)
            GNSaveRegistry(gsPROP_SHOWRESULTGRID, ShowResultGrid)

            ' The text has already passed both range checks, so CInt receives a positive number no
            ' larger than giMAX_SEARCH_LENGTH.
            objDLLSearch.SearchResultLength = CInt(txtMaxEntries.Text)

            'Need to raise an event to set properties and save registry

            RaiseEvent evtSearchLoadOtherSetting(Me, Nothing)
            'Settings have been saved
            MsgBox(objResource.getString("str" + gIDS_SEARCHPROPERTIES_SAVED.ToString), MsgBoxStyle.Information, objResource.getString("str" + gIDS_KB_NAME.ToString))
            ' Only a completed save disables Save.
            btnSaveSetting.Enabled = False


        Catch ex As Exception
            ' Any exception, not only a registry failure, shows the registry-write error and
            ' leaves Save enabled.
            GNShowErrorMessage(gERR_WRITE_REGISTRY, System.Reflection.MethodInfo.GetCurrentMethod.Name, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Loads every setting from the registry, falling back to defaults when GNbReadRegistry returns
    ''' False: empty hide lists (all boxes checked), False for the flags and red for the colour. The
    ''' search list must be applied before the content list, because the search setter re-checks
    ''' content boxes and unchecking a content box then unchecks its search box. The Hide* setters
    ''' act only after UpdateFlexGrid has set mlUBound.
    ''' </summary>
    Public Sub ReadProperties()

        Try
            ' One variable receives every registry value in turn.
            Dim lsValue As Object
            HideSearchAreas = IIf(GNbReadRegistry(gsPROP_HIDEAREAS, lsValue) = True, lsValue, "")
            HideContentAreas = IIf(GNbReadRegistry(gsPROP_CONTENTHIDEAREAS, lsValue) = True, lsValue, "")
            ShowHitResultByRelease = IIf(GNbReadRegistry(gsPROP_SHOWHITRESBYREL, lsValue) = True, lsValue, False)
            HitHighlightColor = IIf(GNbReadRegistry(gsPROP_HITHIGHLIGHTCOLOR, lsValue) = True, lsValue, System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red))

            ShowKeywordIndexGrid = IIf(GNbReadRegistry(gsPROP_SHOWKEYWORDINDEXGRID, lsValue) = True, lsValue, False)
            ShowResultGrid = IIf(GNbReadRegistry(gsPROP_SHOWRESULTGRID, lsValue) = True, lsValue, False)

        Catch ex As Exception
            GNShowErrorMessage(gERR_READ_REGISTRY, System.Reflection.MethodInfo.GetCurrentMethod.Name, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' First compares the registry's search hide list with the current one, as collections built by
    ''' GNStringToColl: a different count, or any registry item missing from the current collection,
    ''' means modified. In that case IsKBModified is set and the function returns at once. Otherwise
    ''' it compares the four display settings and returns True at the first difference. Item order
    ''' does not affect the result, and the content list and result length are not checked here.
    ''' </summary>
    Public Function IsModified() As Boolean
        Dim lsValue, lsvalue1 As Object
        Dim bMatch As Boolean
        Dim bModified As Boolean

        Dim CollFromRegistry As Collection
        Dim CollFromControl As Collection

        Try
            bModified = False
            CollFromRegistry = New Collection
            CollFromControl = New Collection
            ' A missing registry value counts as an empty list, which equals the state with every
            ' search box checked.
            lsValue = IIf(GNbReadRegistry(gsPROP_HIDEAREAS, lsValue) = True, lsValue, "")
            GNStringToColl(lsValue, CollFromRegistry)
            GNStringToColl(HideSearchAreas, CollFromControl)
            'TAR356978
            'This KB Modified flag controls whether the keywords will get updated or not. 
            'When the control is loaded and the bookscategories are changed we need not update the search keywords, only the book set searchwords.
            'if just the bookscategories change and the keywords dont change assign this flag as False. 
            IsKBModified = False
            If CollFromRegistry.Count <> CollFromControl.Count Then
                bModified = True
            Else
                ' lsValue is reused as the loop variable over the registry items.
                For Each lsValue In CollFromRegistry
                    bMatch = False
                    For Each lsvalue1 In CollFromControl
                        If lsValue = lsvalue1 Then
                            bMatch = True
                        End If
                    Next
                    If Not bMatch Then
                        bModified = True
                        Exit For
                    End If
                Next
            End If

            If bModified Then
                IsKBModified = True
                Return bModified
            End If

            lsValue = IIf(GNbReadRegistry(gsPROP_SHOWHITRESBYREL, lsValue) = True, lsValue, False)
            ' lsValue is an Object, so the comparison with the Boolean property is resolved at run
            ' time under Option Strict Off.
            If lsValue <> ShowHitResultByRelease Then
                bModified = True
                Return bModified
            End If
            ' The default must match the one in ReadProperties, so a colour that was never saved
            ' equals red rather than showing as changed.
            lsValue = IIf(GNbReadRegistry(gsPROP_HITHIGHLIGHTCOLOR, lsValue) = True, lsValue, System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Red))
            If lsValue <> HitHighlightColor Then
                bModified = True
                Return bModified
            End If

            lsValue = IIf(GNbReadRegistry(gsPROP_SHOWKEYWORDINDEXGRID, lsValue) = True, lsValue, False)
            If lsValue <> ShowKeywordIndexGrid Then
                bModified = True
                Return bModified
            End If
            lsValue = IIf(GNbReadRegistry(gsPROP_SHOWRESULTGRID, lsValue) = True, lsValue, False)
            If lsValue <> ShowResultGrid Then
                bModified = True
                Return bModified
            End If

        Catch ex As Exception
            GNShowErrorMessage(gERR_IS_MODIFIED, System.Reflection.MethodInfo.GetCurrentMethod.Name, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
            bModified = False
        End Try
        'TAR359260
        Return bModified
    End Function

    ''' <summary>
    ''' Applies the same count-then-membership comparison as IsModified, but only to the content
    ''' hide list, and it sets no flags.
    ''' </summary>
    Public Function IsContentKBsModified() As Boolean
        Dim lsValue, lsvalue1 As Object
        Dim bMatch As Boolean
        Dim bModified As Boolean

        Dim CollFromRegistry As Collection
        Dim CollFromControl As Collection

        Try
            bModified = False
            CollFromRegistry = New Collection
            CollFromControl = New Collection
            ' A missing registry value is treated as an empty list.
            lsValue = IIf(GNbReadRegistry(gsPROP_CONTENTHIDEAREAS, lsValue) = True, lsValue, "")
            GNStringToColl(lsValue, CollFromRegistry)
            GNStringToColl(HideContentAreas, CollFromControl)
            If CollFromRegistry.Count <> CollFromControl.Count Then
                bModified = True
            Else
                For Each lsValue In CollFromRegistry
                    bMatch = False
                    For Each lsvalue1 In CollFromControl
                        If lsValue = lsvalue1 Then
                            bMatch = True
                        End If
                    Next
                    If Not bMatch Then
                        bModified = True
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            GNShowErrorMessage(gERR_IS_MODIFIED, System.Reflection.MethodInfo.GetCurrentMethod.Name, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
            bModified = False
        End Try
        'TAR359260
        Return bModified
    End Function

    ''' <summary>
    ''' Sets the captions and asks CTasks whether a selection exists. If one does, the product
    ''' collection is fetched and UpdateFlexGrid runs whenever the collection is not Nothing, even
    ''' when it is empty, with a message shown for an empty or missing collection. It then applies a
    ''' fixed pixel layout and calls ReadProperties last, so the registry values land on boxes that
    ''' already exist. It returns True unless an exception occurs.
    ''' </summary>
    Public Function InitialLoad() As Boolean
        Dim bLoadFixedGridFlag As Boolean
        Dim allKBs As Collection

        Try
            InitialLoad = False

            Frame1.Text = objResource.getString("str138") 'Set Content Viewing and Search Preferences 
            frmSearchTab.Text = objResource.getString("str139") 'Set Search Tab Preferences 
            btnSaveSetting.Text = objResource.getString("str140") 'Save Settings 

            Dim objToolsDll As KB_GeneralTasks.CTasks
            objToolsDll = New KB_GeneralTasks.CTasks

            ' When no selection exists, the grid is not built, mlUBound stays zero, and the
            ' hide-list setters in ReadProperties change nothing.
            bLoadFixedGridFlag = objToolsDll.checkKBSelectionExists(gblnShownTACHelpMsg)


            If bLoadFixedGridFlag Then

                allKBs = GNGetProducts()

                If allKBs IsNot Nothing Then
                    If allKBs.Count = 0 Then
                        Err.Clear()
                        GNShowErrorMessage(gERR_NO_KB_INSTALLED, "KB_SearchProperties InitialLoad", vbOKOnly + vbInformation)
                    End If
                    UpdateFlexGrid()
                Else
                    Err.Clear()
                    GNShowErrorMessage(gERR_NO_KB_INSTALLED, "KB_SearchProperties InitialLoad", vbOKOnly + vbInformation)

                End If
            Else
                gblnShownTACHelpMsg = True
            End If

            ' These offsets are in pixels: Frame1 and frmSearchTab are 12 narrower than the
            ' control, and the grid sits 4 in from Frame1's left and 16 below its top.
            frmSearchTab.Width = Width - 12
            Frame1.Width = Width - 12
            flgKBS.Left = (Frame1.Left) + 4
            flgKBS.Top = (Frame1.Top) + 16
            flgKBS.Width = (Frame1.Width) - 12
            flgKBS.Height = (Frame1.Height) - 20
            'Save Settings Button
            btnSaveSetting.Top = frmSearchTab.Top + frmSearchTab.Height + 4
            btnSaveSetting.Left = frmSearchTab.Left + frmSearchTab.Width - btnSaveSetting.Width

            'TAR 358080 re-positioned code to read properties after kb's are loaded in the grid. 

            ReadProperties()
            InitialLoad = True
        Catch ex As Exception
            GNShowErrorMessage(gERR_INIT_MEM_VARS, System.Reflection.MethodInfo.GetCurrentMethod.Name, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
            InitialLoad = False
        End Try


    End Function

    ''' <summary>
    ''' Applies the name, size, bold and italic settings to the control and to each captioned child;
    ''' the grid receives the font name only. It then places the colour swatch 3 pixels right of its
    ''' label and pulls it left if it would overlap the Change button. For example, a label at Left
    ''' 10 with Width 100 puts the swatch at 113; with a swatch 20 wide and the button at 125, 133
    ''' exceeds 125, so Left becomes 102. No return value is assigned.
    ''' </summary>
    Public Function ChangeFont(ByVal iSize As Integer, ByVal sFontName As String, ByVal blnBold As Boolean, ByVal blnItalic As Boolean)
        Const nSpacing As Integer = 3
        Try
            Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeName(Me.Font, sFontName)
            Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeSize(Me.Font, iSize)
            Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeBold(Me.Font, blnBold)
            Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeItalic(Me.Font, blnItalic)
            With chkShowKeywordGrid
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeName(.Font, sFontName)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeSize(.Font, iSize)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeBold(.Font, blnBold)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeItalic(.Font, blnItalic)
            End With
            With chkShowResultGrid
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeName(.Font, sFontName)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeSize(.Font, iSize)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeBold(.Font, blnBold)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeItalic(.Font, blnItalic)
            End With
            With chkShowSearchHits
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeName(.Font, sFontName)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeSize(.Font, iSize)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeBold(.Font, blnBold)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeItalic(.Font, blnItalic)
            End With
            flgKBS.Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeName(flgKBS.Font, sFontName)
            With btnChangeColor
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeName(.Font, sFontName)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeSize(.Font, iSize)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeBold(.Font, blnBold)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeItalic(.Font, blnItalic)
            End With
            With lblHitHighlight
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeName(.Font, sFontName)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeSize(.Font, iSize)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeBold(.Font, blnBold)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeItalic(.Font, blnItalic)
            End With
            'TAR 358154
            With lblSearchResultLength
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeName(.Font, sFontName)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeSize(.Font, iSize)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeBold(.Font, blnBold)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeItalic(.Font, blnItalic)
            End With
            With lblMax
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeName(.Font, sFontName)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeSize(.Font, iSize)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeBold(.Font, blnBold)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeItalic(.Font, blnItalic)
            End With
            With btnSaveSetting
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeName(.Font, sFontName)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeSize(.Font, iSize)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeBold(.Font, blnBold)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeItalic(.Font, blnItalic)
            End With
            With frmSearchTab
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeName(.Font, sFontName)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeSize(.Font, iSize)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeBold(.Font, blnBold)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeItalic(.Font, blnItalic)
            End With
            With Frame1
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeName(.Font, sFontName)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeSize(.Font, iSize)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeBold(.Font, blnBold)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeItalic(.Font, blnItalic)
            End With

            With txtMaxEntries
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeName(.Font, sFontName)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeSize(.Font, iSize)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeBold(.Font, blnBold)
                .Font = Microsoft.VisualBasic.Compatibility.VB6.Support.FontChangeItalic(.Font, blnItalic)
            End With
            'Moving the color
            Dim lPos As Integer
            lPos = nSpacing
            With lblHitHighlight
                lblHitColor.Left = .Left + .Width + lPos
            End With
            With lblHitColor
                If (.Left + .Width) > btnChangeColor.Left Then
                    .Left = btnChangeColor.Left - .Width - lPos
                End If
            End With
        Catch ex As Exception
            GNShowErrorMessage(gERR_CHANGE_FONT, System.Reflection.MethodInfo.GetCurrentMethod.Name, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
        End Try


    End Function

    ''' <summary>
    ''' Sets the control's background and the three option check boxes to one OLE colour; other
    ''' children keep their own colours.
    ''' </summary>
    Public Function ChangeColor(ByVal iColor As Integer)

        Try
            BackColor = System.Drawing.ColorTranslator.FromOle(iColor)
            chkShowKeywordGrid.BackColor = System.Drawing.ColorTranslator.FromOle(iColor)
            chkShowResultGrid.BackColor = System.Drawing.ColorTranslator.FromOle(iColor)
            chkShowSearchHits.BackColor = System.Drawing.ColorTranslator.FromOle(iColor)
        Catch ex As Exception
            GNShowErrorMessage(gERR_CHANGE_COLOR, System.Reflection.MethodInfo.GetCurrentMethod.Name, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation)
        End Try

    End Function

    ''' <summary>
    ''' Creates one content box and one search box per product, sizes and fills the grid, checks
    ''' every box, positions the boxes over their cells, then calls moveControls for the final
    ''' placement. Row 0 is the header, and product n is in row n + 1, so row 1 stays blank. Rows
    ''' are max(mlUBound + 3, 6): two products give 6 rows, five products give 8.
    ''' </summary>
    Private Sub UpdateFlexGrid()

        On Error GoTo ErrorHandler

        Dim Products As Collection
        Dim lLoop, iWidth As Integer
        Dim objContentRepositories As KB_Utilities.CKBContentRepositories
        objContentRepositories = New KB_Utilities.CKBContentRepositories

        Products = objContentRepositories.GetAvailableProducts()
        ' Every later loop over the box arrays depends on this count.
        mlUBound = Products.Count

        For lLoop = 1 To mlUBound
            If Products.Item(lLoop) Is Nothing = False Then
                If lLoop > 1 Then
                    ' Index 0 of each array already exists, so new boxes are loaded only for the
                    ' second product onward.
                    chkSearch.Load(lLoop - 1)
                    chkContent.Load(lLoop - 1)

                End If
                chkSearch(lLoop - 1).Visible = True
                chkSearch(lLoop - 1).BringToFront()
                chkContent(lLoop - 1).Visible = True
                chkContent(lLoop - 1).BringToFront()

            End If
        Next
        With flgKBS
            .Cols = 3
            If (mlUBound + 3) > 6 Then     '6 Headerrow + KBROWS + 1 fake row
                .Rows = mlUBound + 3
            Else
                .Rows = 6
            End If
            .FixedCols = 0
            .FixedRows = 1

            .set_TextMatrix(0, 0, objResource.getString("str" + 142.ToString)) ' Content Viewing 
            .set_TextMatrix(0, 1, objResource.getString("str" + 141.ToString)) ' Book Set Searhing 
            .set_TextMatrix(0, 2, objResource.getString("str" + 143.ToString)) ' Library Name 
            For lLoop = 1 To mlUBound

                ' Products with blank names get no grid text and their boxes are left unset.
                If Microsoft.VisualBasic.Trim(Products.Item(lLoop)) <> vbNullString Then
                    .set_TextMatrix(lLoop + 1, 0, "")
                    .set_TextMatrix(lLoop + 1, 1, "")
                    .set_TextMatrix(lLoop + 1, 2, Products.Item(lLoop))

                    chkContent(lLoop - 1).CheckState = System.Windows.Forms.CheckState.Checked
                    chkContent(lLoop - 1).Enabled = True



                    chkSearch(lLoop - 1).CheckState = System.Windows.Forms.CheckState.Checked
                    chkSearch(lLoop - 1).Enabled = True
                    MoveCheckBox(lLoop - 1, 0)
                    MoveCheckBox(lLoop - 1, 1)


                End If

            Next


            ' The widths are 20%, 20% and 60% of the grid width in twips.
            iWidth = PixelsToTwipsX(.Width)
            .set_ColWidth(0, 0.2 * iWidth)
            .set_ColWidth(1, 0.2 * iWidth)
            .set_ColWidth(2, 0.6 * iWidth)

            For lLoop = 1 To mlUBound
                If Microsoft.VisualBasic.Trim(Products.Item(lLoop)) <> vbNullString Then
                    .Row = lLoop - 1
                    If .get_RowIsVisible(.Row) = False Then
                        chkContent(lLoop - 1).Visible = False
                        chkSearch(lLoop - 1).Visible = False
                    End If

                End If
            Next
            ' moveControls places the boxes again using each product's actual row and resets their
            ' visibility.
            moveControls()
            btnSaveSetting.Enabled = False
        End With
        Exit Sub
ErrorHandler:
        ' Errors numbered 360 are skipped so loading continues; any other error shows its number
        ' and description and ends the routine.
        If Err.Number = 360 Then
            Resume Next
        End If
        gstrMsg = " Error updating FlexGrid  " & CStr(Err.Number)
        gstrMsg = gstrMsg & ": " & Err.Description
        MsgBox(gstrMsg, MsgBoxStyle.Information, "KB_SearchProperties :: UpdateFlexGrid")
        Exit Sub
    End Sub
    ''' <summary>
    ''' Places box lCount over grid row lCount + 2, which is the row of product lCount + 1. Column 0
    ''' boxes sit 50 twips in from the grid's left and column 1 boxes 2000 twips in; the size is the
    ''' cell size less 60 and 50 before conversion.
    ''' </summary>
    Private Sub MoveCheckBox(ByVal lCount As Integer, ByVal iColumn As Integer)
        Try
            With flgKBS
                .Row = lCount + 2
                .Col = iColumn
                If iColumn = 0 Then
                    chkContent(lCount).SetBounds(TwipsToPixelsX(PixelsToTwipsX((.Left)) + 50), TwipsToPixelsY(PixelsToTwipsY((.Top)) + .get_RowPos(.Row)), TwipsToPixelsX(.CellWidth - 60), TwipsToPixelsY(.CellHeight - 50))
                Else
                    chkSearch(lCount).SetBounds(TwipsToPixelsX(PixelsToTwipsX((.Left)) + 2000), TwipsToPixelsY(PixelsToTwipsY((.Top)) + .get_RowPos(.Row)), TwipsToPixelsX(.CellWidth - 60), TwipsToPixelsY(.CellHeight - 50))
                End If
            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)

        End Try

    End Sub
    ''' <summary>
    ''' Called after loading and on every scroll. For each non-blank product it moves only the
    ''' location of each box, keeping its size: content boxes go 250 twips and search boxes 1250
    ''' twips right of the grid's left edge, 4 pixels below the row top. Boxes whose rows are
    ''' scrolled out of view are hidden. The widths are then fixed at 200 twips converted to pixels.
    ''' </summary>
    Private Sub moveControls()

        Dim Products As Collection
        Dim lLoop As Integer
        Dim objContentRepositories As KB_Utilities.CKBContentRepositories
        Try
            objContentRepositories = New KB_Utilities.CKBContentRepositories
            Products = objContentRepositories.GetAvailableProducts()
            With flgKBS
                .Col = 1 'flgKBS. rest range set properties
                For lLoop = 1 To mlUBound
                    If Microsoft.VisualBasic.Trim(Products.Item(lLoop)) <> vbNullString Then
                        .Row = lLoop + 1
                        If .get_RowIsVisible(.Row) Then
                            chkContent(lLoop - 1).SetBounds(TwipsToPixelsX(PixelsToTwipsX((.Left)) + 250), TwipsToPixelsY(PixelsToTwipsY((.Top)) + .get_RowPos(.Row)) + 4, 0, 0, System.Windows.Forms.BoundsSpecified.Location)
                            chkContent(lLoop - 1).Visible = True
                        Else
                            chkContent(lLoop - 1).Visible = False
                        End If
                        chkContent(lLoop - 1).Width = TwipsToPixelsX(200)
                    End If
                Next lLoop
                .Col = 2  'flgKBS. rest range set properties
                For lLoop = 1 To mlUBound
                    If Microsoft.VisualBasic.Trim(Products.Item(lLoop)) <> vbNullString Then
                        .Row = lLoop + 1
                        If .get_RowIsVisible(.Row) Then
                            chkSearch(lLoop - 1).SetBounds(TwipsToPixelsX(PixelsToTwipsX((.Left)) + 1250), TwipsToPixelsY(PixelsToTwipsY((.Top)) + .get_RowPos(.Row)) + 4, 0, 0, System.Windows.Forms.BoundsSpecified.Location)
                            chkSearch(lLoop - 1).Visible = True

                        Else
                            chkSearch(lLoop - 1).Visible = False
                        End If
                        chkSearch(lLoop - 1).Width = TwipsToPixelsX(200)
                    End If
                Next lLoop
            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try

    End Sub

    Private Sub txtMaxEntries_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMaxEntries.KeyPress
        Try
            ' Any key that is neither numeric nor Backspace is discarded; Char.IsNumber accepts
            ' every Unicode numeric character, not only 0-9.
            If Char.IsNumber(e.KeyChar) = False And Asc(e.KeyChar) <> Keys.Back Then
                e.Handled = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try

    End Sub

    Private Sub KB_SearchProperties_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objDLLSearch As KB_Utilities.CSearch = New KB_Utilities.CSearch
        Try
            ' Assigning the text fires TextChanged, which enables Save.
            txtMaxEntries.Text = CStr(objDLLSearch.SearchResultLength)
        Catch ex As Exception
            MessageBox.Show(ex.Message, System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try

    End Sub

    ''' <summary>
    ''' Every change to the text, typed or set by code, enables Save; SaveProperties validates the
    ''' value.
    ''' </summary>
    Private Sub txtMaxEntries_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMaxEntries.TextChanged
        btnSaveSetting.Enabled = True
    End Sub
End Class
