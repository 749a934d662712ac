Imports KB_Utilities

''' <summary>The dynamic-help import ("StartApp 6 &lt;package&gt;") and the Simple KB window ("StartApp 5 &lt;link&gt;").</summary>
Public Class DynamicHelpTests
    Public Sub New()
        TestKB.Ready()
    End Sub

    <Fact>
    Public Sub ImportAddsThePackagePagesToTheBooksetAndTheSearch()
        Using TestKB.AnsweringDialogs()
            Call New CDynAddHelp().AddHelp(TestKB.PackageCopy())
        End Using
        Dim sBook As String = File.ReadAllText(Server & "Docs/Dynamic Help/Devices/Book_Devices.xml")
        Assert.Contains("<HFile>Acme\FM100\calibrate.htm</HFile>", sBook)
        Assert.True(File.Exists(Server & "Docs/Dynamic Help/Devices/Acme/FM100/calibrate.htm"))
        Assert.False(Directory.Exists(Root & "Package"))
        Dim manager As New KB_Search.KB_SearchManager With {.SearchString = "flowmeter", .SearchFlag = KB_Search.KB_SearchManager.enumSearchOptions.soMWSFindAny}
        manager.ExecuteSearch()
        Assert.Equal({"Dynamic Help:Devices\Acme\FM100\calibrate.htm"}, manager.SearchHitsColl.Cast(Of Object)().Select(Function(h) CStr(h.HitArea & ":" & h.KBLink)))
    End Sub

    <Theory>
    <InlineData("5 Alpha Books@kb@SG@kb@Install")>
    <InlineData("5 AB.SG.Install")>
    Public Sub SimpleKBShowsThePageOfTheLinkHandedOn(ByVal sCommandLine As String)
        Dim objDynHelp As New CDynHelp With {.DynCallInfo = sCommandLine}
        Using frm As New frmSimpleKB()
            frm.Show()
            Application.DoEvents()
            Assert.Equal("Simple Knowledge Builder", frm.Text)
            Assert.Equal("Install the pump controller.", frm.Browser.PageText)
        End Using
    End Sub
End Class
