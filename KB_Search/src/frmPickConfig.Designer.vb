<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmPickConfig
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try
					'For the start-up form, the first instance created is the default instance.
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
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
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents ocxFileOpen As AxMSComDlg.AxCommonDialog
	'Note: the following procedure is required by the Windows Form Designer
	'The following procedure can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmPickConfig))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ocxFileOpen = New AxMSComDlg.AxCommonDialog
        CType(Me.ocxFileOpen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ocxFileOpen
        '
        Me.ocxFileOpen.Enabled = True
        Me.ocxFileOpen.Location = New System.Drawing.Point(76, 8)
        Me.ocxFileOpen.Name = "ocxFileOpen"
        Me.ocxFileOpen.OcxState = CType(resources.GetObject("ocxFileOpen.OcxState"), System.Windows.Forms.AxHost.State)
        Me.ocxFileOpen.Size = New System.Drawing.Size(32, 32)
        Me.ocxFileOpen.TabIndex = 0
        '
        'frmPickConfig
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(194, 51)
        Me.Controls.Add(Me.ocxFileOpen)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPickConfig"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Pick the configuration file"
        CType(Me.ocxFileOpen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
#End Region 
#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As frmPickConfig
	Private Shared m_InitializingDefInstance As Boolean
	Public Shared Property DefInstance() As frmPickConfig
		Get
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New frmPickConfig
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As frmPickConfig)
			m_vb6FormDefInstance = Value
		End Set
	End Property
#End Region 
End Class
