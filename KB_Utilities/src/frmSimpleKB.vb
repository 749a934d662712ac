''' <summary>
''' The Simple Knowledge Builder window: it shows the page of the link that the start handed on
''' through CDynHelp.DynCallInfo (the command line "5 &lt;link&gt;", the link in @kb@ or dotted form).
''' </summary>
Public Class frmSimpleKB
    Inherits System.Windows.Forms.Form

    Private ReadOnly mBrowser As New SHDocVw.WebBrowser With {.Dock = DockStyle.Fill}

    Public Sub New()
        Text = "Simple Knowledge Builder"
        ClientSize = New Size(800, 600)
        Controls.Add(mBrowser)
    End Sub

    ''' <summary>The page view, showing the linked page.</summary>
    Public ReadOnly Property Browser() As SHDocVw.WebBrowser
        Get
            Return mBrowser
        End Get
    End Property

    Private Sub frmSimpleKB_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim sLink As String = Replace(Trim(New CDynHelp().DynCallInfo), """", "")
        If sLink.StartsWith("5") Then sLink = Trim(Mid(sLink, 2))
        If InStr(sLink, "@kb@") = 0 Then sLink = Replace(sLink, ".", "@kb@")
        Dim sFile As String = New CFavOCXRepository().GetCompleteFilePath(sLink)
        If Len(sFile) <> 0 Then mBrowser.Navigate2(sFile)
    End Sub
End Class
