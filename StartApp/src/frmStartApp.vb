''' <summary>
''' The main window: the search panel beside the page view, and menus to the search settings and
''' About. It shows the page of the link that the command line, or another start through
''' CDynHelp.DynCall/DynCallInfo, hands it.
''' </summary>
Friend Class frmStartApp
    Inherits System.Windows.Forms.Form

    Private WithEvents mSearch As KB_Search.KB_SearchOCX
    Private WithEvents mProperties As KB_Search.KB_SearchProperties
    Private ReadOnly mBrowser As New SHDocVw.WebBrowser With {.Dock = DockStyle.Fill}

    Public Sub New()
        Dim split As New SplitContainer With {.Dock = DockStyle.Fill}
        Text = "Knowledge Builder"
        ClientSize = New Size(1000, 700)
        Menu = New MainMenu
        Menu.MenuItems.Add("&Tools").MenuItems.Add("&Search Settings...", AddressOf mnuSettings_Click)
        Menu.MenuItems.Add("&Help").MenuItems.Add("&About Knowledge Builder...", AddressOf mnuAbout_Click)
        KB_Search.KB_SearchOCX.RegisterClass()
        mSearch = New KB_Search.KB_SearchOCX With {.Dock = DockStyle.Fill}
        split.Panel1.Controls.Add(mSearch)
        split.Panel2.Controls.Add(mBrowser)
        Controls.Add(split)
        split.SplitterDistance = 360
    End Sub

    ''' <summary>The page view, showing the page that was opened last.</summary>
    Public ReadOnly Property Browser() As SHDocVw.WebBrowser
        Get
            Return mBrowser
        End Get
    End Property

    Private Sub frmStartApp_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        frmExperionPKSSplashScreen.DefInstance.Hide()
        mSearch.WebBrowserControl = mBrowser
        ' The page view has no frames, so pages open in it whole.
        mSearch.TargetFrame = vbNullString
        mSearch.InitialLoad()
        ' The favourites store that Add to Favorites fills (the larger program's favourites pane creates it there).
        Call New KB_Utilities.CFavOCXRepository().AddNewUser()
        ShowLinkedPage(Command())
    End Sub

    ''' <summary>A second start leaves its link in the registry and brings this window forward.</summary>
    Private Sub frmStartApp_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated
        Dim objDynHelp As New KB_Utilities.CDynHelp
        Dim sLink As String = objDynHelp.DynCallInfo
        If Len(sLink) = 0 Then Exit Sub
        objDynHelp.DynCall = ""
        objDynHelp.DynCallInfo = ""
        ShowLinkedPage(sLink)
    End Sub

    Private Sub frmStartApp_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        Application.Exit()
    End Sub

    ''' <summary>Shows the page of a link in @kb@ or dotted form ("5 " before it, as the Simple KB takes it, is dropped).</summary>
    Friend Sub ShowLinkedPage(ByVal sLink As String)
        sLink = StartApp_General.TrimQuotes(sLink)
        If sLink.StartsWith(msFIVE & msSPACE) Then sLink = StartApp_General.TrimQuotes(Mid(sLink, 3))
        If Len(sLink) = 0 Or sLink = msFIVE Then Exit Sub
        ' A dotted link the headings don't resolve has its dots taken as @kb@, as the splash does.
        If InStr(sLink, msNEWFULL_LINK_DELIMETER) = 0 Then sLink = If(ParseDottedLink(sLink), Replace(sLink, msFULL_LINK_DELIMETER, msNEWFULL_LINK_DELIMETER))
        Dim sFile As String = New KB_Utilities.CFavOCXRepository().GetCompleteFilePath(sLink)
        If Len(sFile) <> 0 Then mBrowser.Navigate2(sFile)
    End Sub

    ''' <summary>
    ''' Turns a dotted link into its @kb@ form by reading the heading file of the book that its
    ''' first two parts name; Nothing when the headings don't hold it.
    ''' </summary>
    Private Function ParseDottedLink(ByVal sLink As String) As String
        Dim arrParts() As String = Split(sLink, msFULL_LINK_DELIMETER)
        If UBound(arrParts) < 1 Then Return sLink
        Dim sProduct As String = Split(New KB_Utilities.CFavOCXRepository().checkAndReplaceAcroWithBookSet(arrParts(0) & msNEWFULL_LINK_DELIMETER & arrParts(1)), msNEWFULL_LINK_DELIMETER)(0)
        Dim sBookFile As String = New KB_Utilities.CRepositoryStructure().GetBook_FilePath(sProduct, arrParts(1))
        Dim objReader As New Interop.MSXML2.SAXXMLReader40Class
        objReader.contentHandler = New clsCHandlerBookImpl
        gstrParseText = sLink
        Try
            objReader.parseURL(sBookFile)
        Catch ex As Exception
            Return Nothing ' no book file under the link's first two parts
        End Try
        Return gstrParseText
    End Function

    Private Sub mSearch_navigatepage(ByVal spath As String, ByVal sbookmark As String) Handles mSearch.navigatepage
        mBrowser.Navigate2(spath & sbookmark)
    End Sub

    Private Sub mSearch_evtResultItemSelected(ByVal Sender As Object, ByVal e As EventArgs) Handles mSearch.evtResultItemSelected
        mBrowser.Focus()
    End Sub

    ''' <summary>There is no favourites pane here to refresh.</summary>
    Private Sub mSearch_evtNewKBLinkAddedToFavorites(ByVal Sender As Object, ByVal e As EventArgs) Handles mSearch.evtNewKBLinkAddedToFavorites
    End Sub

    Private Sub mnuSettings_Click(ByVal sender As Object, ByVal e As EventArgs)
        Using dlg As New Form With {.Text = "Search Settings", .ClientSize = New Size(360, 420), .StartPosition = FormStartPosition.CenterParent}
            Dim btnClose As New Button With {.Text = "Close", .Dock = DockStyle.Bottom, .DialogResult = DialogResult.Cancel}
            mProperties = New KB_Search.KB_SearchProperties With {.Dock = DockStyle.Fill}
            dlg.Controls.Add(mProperties)
            dlg.Controls.Add(btnClose)
            dlg.CancelButton = btnClose
            mProperties.InitialLoad()
            dlg.ShowDialog(Me)
        End Using
    End Sub

    Private Sub mProperties_Changed(ByVal Sender As Object, ByVal e As EventArgs) Handles mProperties.evtSearchLoadOtherSetting, mProperties.evtSearchLoadBookSetsSearchWords, mProperties.evtLoadTree
        mSearch.RefreshProperties()
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As Object, ByVal e As EventArgs)
        Using frm As New frmVersionInfo
            frm.ShowDialog(Me)
        End Using
    End Sub
End Class
