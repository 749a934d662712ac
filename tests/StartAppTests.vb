''' <summary>The main window of StartApp.</summary>
Public Class StartAppTests
    Public Sub New()
        TestKB.Ready()
    End Sub

    <Theory>
    <InlineData("Alpha Books@kb@SG@kb@Install")>
    <InlineData("AB.SG.Installing")>
    Public Sub MainWindowShowsThePageOfALink(ByVal sLink As String)
        Using frm As New StartApp.frmStartApp()
            Using TestKB.AnsweringDialogs()
                frm.ShowLinkedPage(sLink)
            End Using
            Assert.Empty(TestKB.ClosedDialogs)
            Assert.Equal("Install the pump controller.", frm.Browser.PageText)
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsVersionAndCopyright()
        StartApp.StartApp_General.SetResource()
        Using frm As New StartApp.frmVersionInfo()
            frm.Show()
            Application.DoEvents()
            Assert.Equal(GetType(StartApp.frmVersionInfo).Assembly.GetName().Version.ToString(), frm.lblVersion.Text)
            Assert.StartsWith("Copyright", frm.lblCopyright.Text)
        End Using
    End Sub
End Class
