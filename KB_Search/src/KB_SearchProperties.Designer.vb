Partial Class KB_SearchProperties
#Region "Windows Form Designer generated code "
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Call UserControl_Initialize()
        chkShowSearchHits.CheckState = System.Windows.Forms.CheckState.Checked
        chkShowSearchHits.Visible = False
    End Sub
    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents chkShowKeywordGrid As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowResultGrid As System.Windows.Forms.CheckBox
	Friend WithEvents chkShowSearchHits As System.Windows.Forms.CheckBox
	Friend WithEvents lblHitColor As System.Windows.Forms.Label
	Friend WithEvents lblHitHighlight As System.Windows.Forms.Label
	Friend WithEvents frmSearchTab As System.Windows.Forms.GroupBox
	Friend WithEvents _chkSearch_0 As System.Windows.Forms.CheckBox
	Friend WithEvents Frame1 As System.Windows.Forms.GroupBox
	Friend WithEvents _chkContent_0 As System.Windows.Forms.CheckBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
	Friend WithEvents chkContent As Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray
	Friend WithEvents chkSearch As Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray
	Friend WithEvents flgKBS As AxMSFlexGridLib.AxMSFlexGrid
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(KB_SearchProperties))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtMaxEntries = New System.Windows.Forms.TextBox()
        Me.btnSaveSetting = New System.Windows.Forms.Button()
        Me.frmSearchTab = New System.Windows.Forms.GroupBox()
        Me.lblMax = New System.Windows.Forms.Label()
        Me.lblSearchResultLength = New System.Windows.Forms.Label()
        Me.btnChangeColor = New System.Windows.Forms.Button()
        Me.chkShowKeywordGrid = New System.Windows.Forms.CheckBox()
        Me.chkShowResultGrid = New System.Windows.Forms.CheckBox()
        Me.chkShowSearchHits = New System.Windows.Forms.CheckBox()
        Me.lblHitColor = New System.Windows.Forms.Label()
        Me.lblHitHighlight = New System.Windows.Forms.Label()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me._chkSearch_0 = New System.Windows.Forms.CheckBox()
        Me._chkContent_0 = New System.Windows.Forms.CheckBox()
        Me.flgKBS = New AxMSFlexGridLib.AxMSFlexGrid()
        Me.chkContent = New Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray(Me.components)
        Me.chkSearch = New Microsoft.VisualBasic.Compatibility.VB6.CheckBoxArray(Me.components)
        Me.frmSearchTab.SuspendLayout()
        Me.Frame1.SuspendLayout()
        CType(Me.flgKBS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkContent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkSearch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtMaxEntries
        '
        Me.txtMaxEntries.Location = New System.Drawing.Point(128, 120)
        Me.txtMaxEntries.MaxLength = 4
        Me.txtMaxEntries.Name = "txtMaxEntries"
        Me.txtMaxEntries.Size = New System.Drawing.Size(48, 20)
        Me.txtMaxEntries.TabIndex = 11
        Me.txtMaxEntries.Text = ""
        '
        'btnSaveSetting
        '
        Me.btnSaveSetting.BackColor = System.Drawing.SystemColors.Control
        Me.btnSaveSetting.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnSaveSetting.Enabled = False
        Me.btnSaveSetting.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSaveSetting.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnSaveSetting.Location = New System.Drawing.Point(192, 320)
        Me.btnSaveSetting.Name = "btnSaveSetting"
        Me.btnSaveSetting.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnSaveSetting.Size = New System.Drawing.Size(112, 25)
        Me.btnSaveSetting.TabIndex = 6
        Me.btnSaveSetting.Tag = ""
        Me.btnSaveSetting.Text = "&Save Settings"
        '
        'frmSearchTab
        '
        Me.frmSearchTab.BackColor = System.Drawing.SystemColors.Control
        Me.frmSearchTab.Controls.Add(Me.lblMax)
        Me.frmSearchTab.Controls.Add(Me.txtMaxEntries)
        Me.frmSearchTab.Controls.Add(Me.lblSearchResultLength)
        Me.frmSearchTab.Controls.Add(Me.btnChangeColor)
        Me.frmSearchTab.Controls.Add(Me.chkShowKeywordGrid)
        Me.frmSearchTab.Controls.Add(Me.chkShowResultGrid)
        Me.frmSearchTab.Controls.Add(Me.chkShowSearchHits)
        Me.frmSearchTab.Controls.Add(Me.lblHitColor)
        Me.frmSearchTab.Controls.Add(Me.lblHitHighlight)
        Me.frmSearchTab.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frmSearchTab.ForeColor = System.Drawing.SystemColors.ControlText
        Me.frmSearchTab.Location = New System.Drawing.Point(0, 168)
        Me.frmSearchTab.Name = "frmSearchTab"
        Me.frmSearchTab.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.frmSearchTab.Size = New System.Drawing.Size(304, 144)
        Me.frmSearchTab.TabIndex = 0
        Me.frmSearchTab.TabStop = False
        Me.frmSearchTab.Text = "Set search tab preferences"
        '
        'lblMax
        '
        Me.lblMax.Location = New System.Drawing.Point(176, 120)
        Me.lblMax.Name = "lblMax"
        Me.lblMax.Size = New System.Drawing.Size(72, 16)
        Me.lblMax.TabIndex = 12
        Me.lblMax.Text = "(Max 4000)"
        '
        'lblSearchResultLength
        '
        Me.lblSearchResultLength.Location = New System.Drawing.Point(8, 120)
        Me.lblSearchResultLength.Name = "lblSearchResultLength"
        Me.lblSearchResultLength.Size = New System.Drawing.Size(128, 16)
        Me.lblSearchResultLength.TabIndex = 10
        Me.lblSearchResultLength.Tag = ""
        Me.lblSearchResultLength.Text = "Search Result Length"
        '
        'btnChangeColor
        '
        Me.btnChangeColor.BackColor = System.Drawing.SystemColors.Control
        Me.btnChangeColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnChangeColor.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnChangeColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnChangeColor.Location = New System.Drawing.Point(40, 88)
        Me.btnChangeColor.Name = "btnChangeColor"
        Me.btnChangeColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnChangeColor.Size = New System.Drawing.Size(64, 24)
        Me.btnChangeColor.TabIndex = 9
        Me.btnChangeColor.Tag = ""
        Me.btnChangeColor.Text = "&Change..."
        '
        'chkShowKeywordGrid
        '
        Me.chkShowKeywordGrid.BackColor = System.Drawing.SystemColors.Control
        Me.chkShowKeywordGrid.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkShowKeywordGrid.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkShowKeywordGrid.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkShowKeywordGrid.Location = New System.Drawing.Point(8, 32)
        Me.chkShowKeywordGrid.Name = "chkShowKeywordGrid"
        Me.chkShowKeywordGrid.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkShowKeywordGrid.Size = New System.Drawing.Size(160, 17)
        Me.chkShowKeywordGrid.TabIndex = 5
        Me.chkShowKeywordGrid.Text = "Show search &index grid"
        '
        'chkShowResultGrid
        '
        Me.chkShowResultGrid.BackColor = System.Drawing.SystemColors.Control
        Me.chkShowResultGrid.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkShowResultGrid.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkShowResultGrid.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkShowResultGrid.Location = New System.Drawing.Point(8, 16)
        Me.chkShowResultGrid.Name = "chkShowResultGrid"
        Me.chkShowResultGrid.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkShowResultGrid.Size = New System.Drawing.Size(168, 17)
        Me.chkShowResultGrid.TabIndex = 4
        Me.chkShowResultGrid.Text = "Show serach &results grid"
        '
        'chkShowSearchHits
        '
        Me.chkShowSearchHits.BackColor = System.Drawing.SystemColors.Control
        Me.chkShowSearchHits.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkShowSearchHits.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkShowSearchHits.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkShowSearchHits.Location = New System.Drawing.Point(8, 48)
        Me.chkShowSearchHits.Name = "chkShowSearchHits"
        Me.chkShowSearchHits.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkShowSearchHits.Size = New System.Drawing.Size(184, 17)
        Me.chkShowSearchHits.TabIndex = 2
        Me.chkShowSearchHits.Text = "Show search Result by &Bookset"
        '
        'lblHitColor
        '
        Me.lblHitColor.BackColor = System.Drawing.Color.Red
        Me.lblHitColor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblHitColor.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblHitColor.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHitColor.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHitColor.Location = New System.Drawing.Point(8, 88)
        Me.lblHitColor.Name = "lblHitColor"
        Me.lblHitColor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHitColor.Size = New System.Drawing.Size(28, 24)
        Me.lblHitColor.TabIndex = 8
        '
        'lblHitHighlight
        '
        Me.lblHitHighlight.BackColor = System.Drawing.SystemColors.Control
        Me.lblHitHighlight.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblHitHighlight.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHitHighlight.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblHitHighlight.Location = New System.Drawing.Point(8, 72)
        Me.lblHitHighlight.Name = "lblHitHighlight"
        Me.lblHitHighlight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblHitHighlight.Size = New System.Drawing.Size(160, 17)
        Me.lblHitHighlight.TabIndex = 7
        Me.lblHitHighlight.Text = "&Hit highlight color"
        '
        'Frame1
        '
        Me.Frame1.BackColor = System.Drawing.SystemColors.Control
        Me.Frame1.Controls.Add(Me._chkSearch_0)
        Me.Frame1.Controls.Add(Me._chkContent_0)
        Me.Frame1.Controls.Add(Me.flgKBS)
        Me.Frame1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Frame1.Location = New System.Drawing.Point(0, 0)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Frame1.Size = New System.Drawing.Size(304, 168)
        Me.Frame1.TabIndex = 1
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Set Content Viewing and Search Preferences"
        '
        '_chkSearch_0
        '
        Me._chkSearch_0.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me._chkSearch_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkSearch_0.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me._chkSearch_0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._chkSearch_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkSearch.SetIndex(Me._chkSearch_0, CType(0, Short))
        Me._chkSearch_0.Location = New System.Drawing.Point(208, 32)
        Me._chkSearch_0.Name = "_chkSearch_0"
        Me._chkSearch_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkSearch_0.Size = New System.Drawing.Size(16, 16)
        Me._chkSearch_0.TabIndex = 11
        '
        '_chkContent_0
        '
        Me._chkContent_0.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me._chkContent_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._chkContent_0.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me._chkContent_0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._chkContent_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkContent.SetIndex(Me._chkContent_0, CType(0, Short))
        Me._chkContent_0.Location = New System.Drawing.Point(176, 72)
        Me._chkContent_0.Name = "_chkContent_0"
        Me._chkContent_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._chkContent_0.Size = New System.Drawing.Size(16, 16)
        Me._chkContent_0.TabIndex = 10
        '
        'flgKBS
        '
        Me.flgKBS.ContainingControl = Me
        Me.flgKBS.Location = New System.Drawing.Point(8, 16)
        Me.flgKBS.Name = "flgKBS"
        Me.flgKBS.OcxState = CType(resources.GetObject("flgKBS.OcxState"), System.Windows.Forms.AxHost.State)
        Me.flgKBS.Size = New System.Drawing.Size(288, 144)
        Me.flgKBS.TabIndex = 12
        '
        'chkContent
        '
        '
        'chkSearch
        '
        '
        'KB_SearchProperties
        '
        Me.Controls.Add(Me.btnSaveSetting)
        Me.Controls.Add(Me.frmSearchTab)
        Me.Controls.Add(Me.Frame1)
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "KB_SearchProperties"
        Me.Size = New System.Drawing.Size(312, 352)
        Me.frmSearchTab.ResumeLayout(False)
        Me.Frame1.ResumeLayout(False)
        CType(Me.flgKBS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkContent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkSearch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtMaxEntries As System.Windows.Forms.TextBox
    Friend WithEvents btnSaveSetting As System.Windows.Forms.Button
    Friend WithEvents lblSearchResultLength As System.Windows.Forms.Label
    Friend WithEvents lblMax As System.Windows.Forms.Label
    Friend WithEvents btnChangeColor As System.Windows.Forms.Button
#End Region
End Class
