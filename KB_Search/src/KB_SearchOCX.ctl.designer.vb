Partial Class KB_SearchOCX

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Control Form Designer
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Control Form Designer
    'It can be modified using the Windows Control Form Designer.
    'Do not modify it using the code editor.
    Friend WithEvents hlvHitResult As New CHitListView
    Friend WithEvents kwvKeywords As New CKeywordsView
    Friend WithEvents optExact As System.Windows.Forms.RadioButton
    Friend WithEvents optPartial As System.Windows.Forms.RadioButton
    Friend WithEvents optFindAny As System.Windows.Forms.RadioButton
    Friend WithEvents optFindAll As System.Windows.Forms.RadioButton
    Friend WithEvents fraMWS As System.Windows.Forms.GroupBox
    Friend WithEvents chkMatchCase As System.Windows.Forms.CheckBox
    Friend WithEvents lblBasicSearch As System.Windows.Forms.Label
    Friend WithEvents lblTerms As System.Windows.Forms.Label
    Friend WithEvents picHolder As System.Windows.Forms.Panel
    Friend WithEvents lblSearchResults As System.Windows.Forms.Label
    Friend WithEvents lblSearch As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents CHitListView1 As KB_Search.CHitListView
    Friend WithEvents CKeywordsView1 As KB_Search.CKeywordsView
    Friend WithEvents lblProgressBar As System.Windows.Forms.Label
    Friend WithEvents lblAdvancedSearch As System.Windows.Forms.Label
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents ComboSearch As System.Windows.Forms.ComboBox
    Friend WithEvents ComboSearchCategory As System.Windows.Forms.ComboBox
    Friend WithEvents panSearch As System.Windows.Forms.Panel

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.picHolder = New System.Windows.Forms.Panel
        Me.CKeywordsView1 = New KB_Search.CKeywordsView
        Me.fraMWS = New System.Windows.Forms.GroupBox
        Me.optFindAll = New System.Windows.Forms.RadioButton
        Me.optExact = New System.Windows.Forms.RadioButton
        Me.optPartial = New System.Windows.Forms.RadioButton
        Me.optFindAny = New System.Windows.Forms.RadioButton
        Me.chkMatchCase = New System.Windows.Forms.CheckBox
        Me.lblTerms = New System.Windows.Forms.Label
        Me.lblBasicSearch = New System.Windows.Forms.Label
        Me.lblAdvancedSearch = New System.Windows.Forms.Label
        Me.ComboSearch = New System.Windows.Forms.ComboBox
        Me.btnSearch = New System.Windows.Forms.Button
        Me.lblSearchResults = New System.Windows.Forms.Label
        Me.lblSearch = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.lblProgressBar = New System.Windows.Forms.Label
        Me.CHitListView1 = New KB_Search.CHitListView
        Me.ComboSearchCategory = New System.Windows.Forms.ComboBox
        Me.panSearch = New System.Windows.Forms.Panel
        Me.picHolder.SuspendLayout()
        Me.fraMWS.SuspendLayout()
        Me.panSearch.SuspendLayout()
        Me.SuspendLayout()
        '
        'picHolder
        '
        Me.picHolder.BackColor = System.Drawing.SystemColors.Control
        Me.picHolder.Controls.Add(Me.CKeywordsView1)
        Me.picHolder.Controls.Add(Me.fraMWS)
        Me.picHolder.Controls.Add(Me.chkMatchCase)
        Me.picHolder.Controls.Add(Me.lblTerms)
        Me.picHolder.Cursor = System.Windows.Forms.Cursors.Default
        Me.picHolder.Font = New System.Drawing.Font("SimSun", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picHolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picHolder.Location = New System.Drawing.Point(0, 66)
        Me.picHolder.Name = "picHolder"
        Me.picHolder.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picHolder.Size = New System.Drawing.Size(286, 182)
        Me.picHolder.TabIndex = 10
        Me.picHolder.TabStop = True
        '
        'CKeywordsView1
        '
        Me.CKeywordsView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CKeywordsView1.Font = New System.Drawing.Font("SimSun", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CKeywordsView1.Location = New System.Drawing.Point(8, 104)
        Me.CKeywordsView1.Name = "CKeywordsView1"
        Me.CKeywordsView1.Size = New System.Drawing.Size(272, 80)
        Me.CKeywordsView1.TabIndex = 17
        '
        'fraMWS
        '
        Me.fraMWS.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraMWS.BackColor = System.Drawing.SystemColors.Control
        Me.fraMWS.Controls.Add(Me.optFindAll)
        Me.fraMWS.Controls.Add(Me.optExact)
        Me.fraMWS.Controls.Add(Me.optPartial)
        Me.fraMWS.Controls.Add(Me.optFindAny)
        Me.fraMWS.Font = New System.Drawing.Font("SimSun", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.fraMWS.ForeColor = System.Drawing.SystemColors.ControlText
        Me.fraMWS.Location = New System.Drawing.Point(8, 0)
        Me.fraMWS.Name = "fraMWS"
        Me.fraMWS.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.fraMWS.Size = New System.Drawing.Size(168, 88)
        Me.fraMWS.TabIndex = 5
        Me.fraMWS.TabStop = False
        Me.fraMWS.Text = "Find"
        '
        'optFindAll
        '
        Me.optFindAll.BackColor = System.Drawing.SystemColors.Control
        Me.optFindAll.Checked = True
        Me.optFindAll.Cursor = System.Windows.Forms.Cursors.Default
        Me.optFindAll.Font = New System.Drawing.Font("SimSun", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optFindAll.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optFindAll.Location = New System.Drawing.Point(9, 16)
        Me.optFindAll.Name = "optFindAll"
        Me.optFindAll.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optFindAll.Size = New System.Drawing.Size(79, 16)
        Me.optFindAll.TabIndex = 6
        Me.optFindAll.TabStop = True
        Me.optFindAll.Text = "All &Words"
        '
        'optExact
        '
        Me.optExact.BackColor = System.Drawing.SystemColors.Control
        Me.optExact.Cursor = System.Windows.Forms.Cursors.Default
        Me.optExact.Font = New System.Drawing.Font("SimSun", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optExact.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optExact.Location = New System.Drawing.Point(8, 48)
        Me.optExact.Name = "optExact"
        Me.optExact.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optExact.Size = New System.Drawing.Size(96, 16)
        Me.optExact.TabIndex = 15
        Me.optExact.TabStop = True
        Me.optExact.Text = "&Exact phrase"
        '
        'optPartial
        '
        Me.optPartial.BackColor = System.Drawing.SystemColors.Control
        Me.optPartial.Cursor = System.Windows.Forms.Cursors.Default
        Me.optPartial.Font = New System.Drawing.Font("SimSun", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optPartial.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optPartial.Location = New System.Drawing.Point(8, 64)
        Me.optPartial.Name = "optPartial"
        Me.optPartial.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optPartial.Size = New System.Drawing.Size(96, 16)
        Me.optPartial.TabIndex = 14
        Me.optPartial.TabStop = True
        Me.optPartial.Text = "&Partial Word"
        '
        'optFindAny
        '
        Me.optFindAny.BackColor = System.Drawing.SystemColors.Control
        Me.optFindAny.Cursor = System.Windows.Forms.Cursors.Default
        Me.optFindAny.Font = New System.Drawing.Font("SimSun", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optFindAny.ForeColor = System.Drawing.SystemColors.ControlText
        Me.optFindAny.Location = New System.Drawing.Point(8, 32)
        Me.optFindAny.Name = "optFindAny"
        Me.optFindAny.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.optFindAny.Size = New System.Drawing.Size(80, 16)
        Me.optFindAny.TabIndex = 7
        Me.optFindAny.TabStop = True
        Me.optFindAny.Text = "A&ny word"
        '
        'chkMatchCase
        '
        Me.chkMatchCase.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkMatchCase.BackColor = System.Drawing.SystemColors.Control
        Me.chkMatchCase.Cursor = System.Windows.Forms.Cursors.Default
        Me.chkMatchCase.Font = New System.Drawing.Font("SimSun", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkMatchCase.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkMatchCase.Location = New System.Drawing.Point(184, 16)
        Me.chkMatchCase.Name = "chkMatchCase"
        Me.chkMatchCase.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.chkMatchCase.Size = New System.Drawing.Size(80, 16)
        Me.chkMatchCase.TabIndex = 4
        Me.chkMatchCase.Text = "&Match Case"
        '
        'lblTerms
        '
        Me.lblTerms.BackColor = System.Drawing.SystemColors.Control
        Me.lblTerms.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblTerms.Font = New System.Drawing.Font("SimSun", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTerms.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTerms.Location = New System.Drawing.Point(3, 90)
        Me.lblTerms.Name = "lblTerms"
        Me.lblTerms.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblTerms.Size = New System.Drawing.Size(141, 17)
        Me.lblTerms.TabIndex = 11
        Me.lblTerms.Text = "Available terms:"
        '
        'lblBasicSearch
        '
        Me.lblBasicSearch.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBasicSearch.BackColor = System.Drawing.SystemColors.Control
        Me.lblBasicSearch.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblBasicSearch.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBasicSearch.ForeColor = System.Drawing.Color.Blue
        Me.lblBasicSearch.Location = New System.Drawing.Point(175, 44)
        Me.lblBasicSearch.Name = "lblBasicSearch"
        Me.lblBasicSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblBasicSearch.Size = New System.Drawing.Size(72, 17)
        Me.lblBasicSearch.TabIndex = 12
        Me.lblBasicSearch.Text = "Basic Search"
        Me.lblBasicSearch.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblAdvancedSearch
        '
        Me.lblAdvancedSearch.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblAdvancedSearch.BackColor = System.Drawing.SystemColors.Control
        Me.lblAdvancedSearch.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblAdvancedSearch.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAdvancedSearch.ForeColor = System.Drawing.Color.Blue
        Me.lblAdvancedSearch.Location = New System.Drawing.Point(179, 45)
        Me.lblAdvancedSearch.Name = "lblAdvancedSearch"
        Me.lblAdvancedSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAdvancedSearch.Size = New System.Drawing.Size(92, 17)
        Me.lblAdvancedSearch.TabIndex = 24
        Me.lblAdvancedSearch.Text = "Advanced Search"
        Me.lblAdvancedSearch.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ComboSearch
        '
        Me.ComboSearch.AllowDrop = True
        Me.ComboSearch.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboSearch.Location = New System.Drawing.Point(4, 16)
        Me.ComboSearch.MaxDropDownItems = 10
        Me.ComboSearch.Name = "ComboSearch"
        Me.ComboSearch.Size = New System.Drawing.Size(172, 21)
        Me.ComboSearch.Sorted = True
        Me.ComboSearch.TabIndex = 18
        '
        'btnSearch
        '
        Me.btnSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearch.BackColor = System.Drawing.SystemColors.Control
        Me.btnSearch.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnSearch.Enabled = False
        Me.btnSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSearch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnSearch.Location = New System.Drawing.Point(184, 14)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnSearch.Size = New System.Drawing.Size(68, 26)
        Me.btnSearch.TabIndex = 1
        Me.btnSearch.Text = "&Search"
        '
        'lblSearchResults
        '
        Me.lblSearchResults.BackColor = System.Drawing.SystemColors.Control
        Me.lblSearchResults.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSearchResults.Font = New System.Drawing.Font("SimSun", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSearchResults.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSearchResults.Location = New System.Drawing.Point(8, 268)
        Me.lblSearchResults.Name = "lblSearchResults"
        Me.lblSearchResults.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSearchResults.Size = New System.Drawing.Size(121, 17)
        Me.lblSearchResults.TabIndex = 18
        Me.lblSearchResults.Text = "Search results:"
        '
        'lblSearch
        '
        Me.lblSearch.BackColor = System.Drawing.SystemColors.Control
        Me.lblSearch.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblSearch.Font = New System.Drawing.Font("SimSun", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSearch.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSearch.Location = New System.Drawing.Point(8, 0)
        Me.lblSearch.Name = "lblSearch"
        Me.lblSearch.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblSearch.Size = New System.Drawing.Size(73, 17)
        Me.lblSearch.TabIndex = 17
        Me.lblSearch.Text = "Search for:"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.ProgressBar1.Location = New System.Drawing.Point(3, 560)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(278, 24)
        Me.ProgressBar1.TabIndex = 19
        '
        'lblProgressBar
        '
        Me.lblProgressBar.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblProgressBar.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblProgressBar.Location = New System.Drawing.Point(3, 560)
        Me.lblProgressBar.Name = "lblProgressBar"
        Me.lblProgressBar.Size = New System.Drawing.Size(278, 24)
        Me.lblProgressBar.TabIndex = 20
        Me.lblProgressBar.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CHitListView1
        '
        Me.CHitListView1.Font = New System.Drawing.Font("SimSun", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHitListView1.GroupByRelease = False
        Me.CHitListView1.Location = New System.Drawing.Point(3, 280)
        Me.CHitListView1.Name = "CHitListView1"
        Me.CHitListView1.ReportProgress = True
        Me.CHitListView1.Size = New System.Drawing.Size(277, 216)
        Me.CHitListView1.StopShowResult = False
        Me.CHitListView1.TabIndex = 21
        '
        'ComboSearchCategory
        '
        Me.ComboSearchCategory.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboSearchCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboSearchCategory.Location = New System.Drawing.Point(4, 40)
        Me.ComboSearchCategory.Name = "ComboSearchCategory"
        Me.ComboSearchCategory.Size = New System.Drawing.Size(172, 21)
        Me.ComboSearchCategory.TabIndex = 25
        '
        'panSearch
        '
        Me.panSearch.Controls.Add(Me.btnSearch)
        Me.panSearch.Controls.Add(Me.lblAdvancedSearch)
        Me.panSearch.Controls.Add(Me.lblSearch)
        Me.panSearch.Controls.Add(Me.lblBasicSearch)
        Me.panSearch.Location = New System.Drawing.Point(0, 0)
        Me.panSearch.Name = "panSearch"
        Me.panSearch.Size = New System.Drawing.Size(280, 64)
        Me.panSearch.TabIndex = 26
        '
        'KB_SearchOCX
        '
        Me.Controls.Add(Me.CHitListView1)
        Me.Controls.Add(Me.picHolder)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.lblProgressBar)
        Me.Controls.Add(Me.lblSearchResults)
        Me.Controls.Add(Me.ComboSearch)
        Me.Controls.Add(Me.ComboSearchCategory)
        Me.Controls.Add(Me.panSearch)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Blue
        Me.Name = "KB_SearchOCX"
        Me.Size = New System.Drawing.Size(283, 624)
        Me.picHolder.ResumeLayout(False)
        Me.fraMWS.ResumeLayout(False)
        Me.panSearch.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
