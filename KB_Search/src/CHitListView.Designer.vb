Partial Class CHitListView
    Inherits System.Windows.Forms.UserControl

#Region "Windows Form Designer generated code "
    Friend WithEvents tmrEndTrack As System.Windows.Forms.Timer
    Friend WithEvents lblBoldFont As System.Windows.Forms.Label
    Friend WithEvents mnuPrint As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAddToFavorites As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSep3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCopyReferenceLink As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRightClick As System.Windows.Forms.MenuItem
    Friend WithEvents lstResultView As System.Windows.Forms.ListView
    Public ToolTip1 As System.Windows.Forms.ToolTip

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            Call UserControl_Terminate()
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(CHitListView))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tmrEndTrack = New System.Windows.Forms.Timer(Me.components)
        Me.lblBoldFont = New System.Windows.Forms.Label
        Me.mnuRightClick = New System.Windows.Forms.MenuItem
        Me.mnuPrint = New System.Windows.Forms.MenuItem
        Me.mnuAddToFavorites = New System.Windows.Forms.MenuItem
        Me.mnuCopyReferenceLink = New System.Windows.Forms.MenuItem
        Me.mnuSep3 = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.lstResultView = New System.Windows.Forms.ListView
        Me.SuspendLayout()
        '
        'lblBoldFont
        '
        Me.lblBoldFont.BackColor = System.Drawing.SystemColors.Control
        Me.lblBoldFont.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblBoldFont.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBoldFont.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblBoldFont.Location = New System.Drawing.Point(77, 58)
        Me.lblBoldFont.Name = "lblBoldFont"
        Me.lblBoldFont.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBoldFont.Size = New System.Drawing.Size(59, 18)
        Me.lblBoldFont.TabIndex = 1
        Me.lblBoldFont.Text = "Label1"
        Me.lblBoldFont.Visible = False
        '
        'mnuRightClick
        '
        Me.mnuRightClick.Index = -1
        Me.mnuRightClick.Text = "RightClick"
        '
        'mnuPrint
        '
        Me.mnuPrint.Index = -1
        Me.mnuPrint.Text = "&Print "
        '
        'mnuAddToFavorites
        '
        Me.mnuAddToFavorites.Index = -1
        Me.mnuAddToFavorites.Text = "&Add to favorites"
        '
        'mnuCopyReferenceLink
        '
        Me.mnuCopyReferenceLink.Index = -1
        Me.mnuCopyReferenceLink.Text = "&Copy Reference Link"
        '
        'mnuSep3
        '
        Me.mnuSep3.Index = -1
        Me.mnuSep3.Text = ""
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = -1
        Me.mnuHelp.Text = "&Help"
        '
        'lstResultView
        '
        Me.lstResultView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lstResultView.GridLines = True
        Me.lstResultView.Location = New System.Drawing.Point(8, 88)
        Me.lstResultView.Name = "lstResultView"
        Me.lstResultView.Size = New System.Drawing.Size(309, 64)
        Me.lstResultView.TabIndex = 2
        Me.lstResultView.View = System.Windows.Forms.View.Details
        '
        'CHitListView
        '
        Me.Controls.Add(Me.lstResultView)
        Me.Controls.Add(Me.lblBoldFont)
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CHitListView"
        Me.Size = New System.Drawing.Size(336, 176)
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
