Partial Public Class CKeywordsView
    Inherits System.Windows.Forms.UserControl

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
    Friend WithEvents vsrlList As System.Windows.Forms.VScrollBar
    Friend WithEvents lstKeywords As System.Windows.Forms.ListView
    Friend WithEvents Index As System.Windows.Forms.ColumnHeader
    Friend WithEvents tmrLoadKeywords As System.Windows.Forms.Timer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.vsrlList = New System.Windows.Forms.VScrollBar
        Me.lstKeywords = New System.Windows.Forms.ListView
        Me.Index = New System.Windows.Forms.ColumnHeader
        Me.tmrLoadKeywords = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'vsrlList
        '
        Me.vsrlList.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.vsrlList.Location = New System.Drawing.Point(196, 1)
        Me.vsrlList.Name = "vsrlList"
        Me.vsrlList.Size = New System.Drawing.Size(18, 79)
        Me.vsrlList.TabIndex = 3
        '
        'lstKeywords
        '
        Me.lstKeywords.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstKeywords.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Index})
        Me.lstKeywords.FullRowSelect = True
        Me.lstKeywords.GridLines = True
        Me.lstKeywords.HideSelection = False
        Me.lstKeywords.Location = New System.Drawing.Point(0, 0)
        Me.lstKeywords.Name = "lstKeywords"
        Me.lstKeywords.Size = New System.Drawing.Size(216, 84)
        Me.lstKeywords.TabIndex = 5
        Me.lstKeywords.View = System.Windows.Forms.View.Details
        '
        'Index
        '
        Me.Index.Text = "Index"
        Me.Index.Width = 100
        '
        'tmrLoadKeywords
        '
        '
        'CKeywordsView
        '
        Me.Controls.Add(Me.vsrlList)
        Me.Controls.Add(Me.lstKeywords)
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "CKeywordsView"
        Me.Size = New System.Drawing.Size(216, 83)
        Me.ResumeLayout(False)

    End Sub
End Class
