Partial Class frmExperionPKSSplashScreen
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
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
	Public WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents lblNotice As System.Windows.Forms.Label
    Public WithEvents lblKB As System.Windows.Forms.Label
    Public WithEvents lblPKS As System.Windows.Forms.Label
	Friend WithEvents tmrHideSplashScreen As System.Windows.Forms.Timer
    Public WithEvents lblCopyRight As System.Windows.Forms.Label
	Friend WithEvents tmrLoadStartApp As System.Windows.Forms.Timer
    Public WithEvents lblVersion As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmExperionPKSSplashScreen))
        Me.lblNotice = New System.Windows.Forms.Label
        Me.lblKB = New System.Windows.Forms.Label
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblPKS = New System.Windows.Forms.Label
        Me.tmrHideSplashScreen = New System.Windows.Forms.Timer(Me.components)
        Me.lblCopyRight = New System.Windows.Forms.Label
        Me.tmrLoadStartApp = New System.Windows.Forms.Timer(Me.components)
        Me.lblVersion = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblNotice
        '
        Me.lblNotice.BackColor = System.Drawing.Color.Transparent
        Me.lblNotice.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNotice.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblNotice.Location = New System.Drawing.Point(7, 216)
        Me.lblNotice.Name = "lblNotice"
        Me.lblNotice.Size = New System.Drawing.Size(233, 64)
        Me.lblNotice.TabIndex = 18
        '
        'lblKB
        '
        Me.lblKB.BackColor = System.Drawing.Color.Transparent
        Me.lblKB.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblKB.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKB.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblKB.Location = New System.Drawing.Point(264, 212)
        Me.lblKB.Name = "lblKB"
        Me.lblKB.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblKB.Size = New System.Drawing.Size(216, 33)
        Me.lblKB.TabIndex = 14
        Me.lblKB.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblPKS
        '
        Me.lblPKS.BackColor = System.Drawing.Color.Transparent
        Me.lblPKS.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPKS.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPKS.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPKS.Location = New System.Drawing.Point(460, 197)
        Me.lblPKS.Name = "lblPKS"
        Me.lblPKS.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPKS.Size = New System.Drawing.Size(41, 17)
        Me.lblPKS.TabIndex = 17
        '
        'tmrHideSplashScreen
        '
        Me.tmrHideSplashScreen.Interval = 1
        '
        'lblCopyRight
        '
        Me.lblCopyRight.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCopyRight.BackColor = System.Drawing.Color.Transparent
        Me.lblCopyRight.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCopyRight.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyRight.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblCopyRight.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblCopyRight.Location = New System.Drawing.Point(40, 288)
        Me.lblCopyRight.Name = "lblCopyRight"
        Me.lblCopyRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCopyRight.Size = New System.Drawing.Size(453, 20)
        Me.lblCopyRight.TabIndex = 16
        Me.lblCopyRight.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tmrLoadStartApp
        '
        Me.tmrLoadStartApp.Interval = 50
        '
        'lblVersion
        '
        Me.lblVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblVersion.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblVersion.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.SystemColors.ScrollBar
        Me.lblVersion.Location = New System.Drawing.Point(383, 247)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblVersion.Size = New System.Drawing.Size(120, 25)
        Me.lblVersion.TabIndex = 15
        Me.lblVersion.Text = "4.3"
        Me.lblVersion.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'frmExperionPKSSplashScreen
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Menu
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(514, 308)
        Me.Controls.Add(Me.lblNotice)
        Me.Controls.Add(Me.lblKB)
        Me.Controls.Add(Me.lblPKS)
        Me.Controls.Add(Me.lblCopyRight)
        Me.Controls.Add(Me.lblVersion)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Location = New System.Drawing.Point(249, 237)
        Me.Name = "frmExperionPKSSplashScreen"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Form1"
        Me.ResumeLayout(False)

    End Sub
End Class
