Imports KB_Utilities

''' <summary>The dynamic-help import ("StartApp 6 &lt;package&gt;") and the Simple KB window ("StartApp 5 &lt;link&gt;").</summary>
Public Class DynamicHelpTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so TestKB.Ready runs before every test here.
    ''' </summary>
    Public Sub New()
        TestKB.Ready()
    End Sub

    <Fact>
    Public Sub ImportAddsThePackagePagesToTheBooksetAndTheSearch()
        Dim sPackage As String = TestKB.PackageCopy()
        ' This file is not part of the package. After the import, the assertion below expects it
        ' to be the only file left in the Package folder.
        File.WriteAllText(Root & "Package/notes.txt", "the user's own file")
        Using TestKB.AnsweringDialogs()
            Call New CDynAddHelp().AddHelp(sPackage)
        End Using
        Dim sBook As String = File.ReadAllText(Server & "Docs/Dynamic Help/Devices/Book_Devices.xml")
        Assert.Contains("<HFile>Acme\FM100\calibrate.htm</HFile>", sBook)
        Assert.True(File.Exists(Server & "Docs/Dynamic Help/Devices/Acme/FM100/calibrate.htm"))
        Assert.Equal({"notes.txt"}, Directory.GetFiles(Root & "Package").Select(AddressOf Path.GetFileName))
        Assert.Contains(" L=""Devices@kb@Acme@kb@", File.ReadAllText(Server & "Docs/Dynamic Help/Search_Words/kb_titles.xml"))
        ' Assert.Equal on sequences checks both count and order, so the search must give exactly
        ' one hit: the imported page, in the Dynamic Help area.
        Dim manager As New KB_Search.KB_SearchManager With {.SearchString = "flowmeter", .SearchFlag = KB_Search.KB_SearchManager.enumSearchOptions.soMWSFindAny}
        manager.ExecuteSearch()
        Assert.Equal({"Dynamic Help:Devices\Acme\FM100\calibrate.htm"}, manager.SearchHitsColl.Cast(Of Object)().Select(Function(h) CStr(h.HitArea & ":" & h.KBLink)))
    End Sub

    <Theory>
    <InlineData("5 Alpha Books@kb@SG@kb@Install")>
    <InlineData("5 AB.SG.Install")>
    Public Sub SimpleKBShowsThePageOfTheLinkHandedOn(ByVal sCommandLine As String)
        ' The test runs once for each InlineData entry. The long @kb@ link and the dotted short
        ' link must both lead to the same page text.
        Dim objDynHelp As New CDynHelp With {.DynCallInfo = sCommandLine}
        Using frm As New frmSimpleKB()
            frm.Show()
            Application.DoEvents()
            Assert.Equal("Simple Knowledge Builder", frm.Text)
            Assert.Equal("Install the pump controller.", frm.Browser.PageText)
        End Using
    End Sub

    <Fact>
    Public Sub HelpOpensTheBrowserOnceAndHandsItTheTopic()
        ' The frameset is written with cols 250. Later the test expects the copy under AllUsers/KB
        ' to hold cols=309,* instead.
        TestKB.Write("Docs/index.htm", "<html><head><title>Knowledge Builder</title></head>" & vbLf & "<frameset cols=""250,*"">" & vbLf &
                     "<frame src=""kb_master.htm"">" & vbLf & "<frame src=""kb_main.htm"">" & vbLf & "</frameset></html>")
        Dim options As New COptions With {.FrameSize = 250}
        Dim help As New CDynHelp()
        Dim sKB As String = help.GetLatestKB()
        ' The headings nest Cat, G, P and Topic. QN is then given only "Cat@kb@Topic" and is
        ' expected to fill in the full path Cat@kb@G@kb@P@kb@Topic.
        TestKB.Write("Docs/" & sKB & "/QuickNav/QuickNav_TOC.xml", "<Book_Master><Book_Headings><Heading><HName>Cat</HName><Heading><HName>G</HName>" &
                     "<Heading><HName>P</HName><Heading><HName>Topic</HName></Heading></Heading></Heading></Heading></Book_Headings></Book_Master>")
        Const BROWSER As String = "Knowledge Builder - Microsoft Internet Explorer"
        Try
            Using TestKB.AnsweringDialogs()
                help.Launch("Content", "AB@kb@SG")
            End Using
            ' The browser window may appear only after Launch returns, so the test polls every 200
            ' ms for up to 30 seconds before asserting.
            Dim started As Date = Now
            While Not help.checkWindowExists(BROWSER) AndAlso Now < started.AddSeconds(30)
                Threading.Thread.Sleep(200)
            End While
            Assert.True(help.checkWindowExists(BROWSER))
            Assert.Contains("cols=309,*", File.ReadAllText(Root & "AllUsers/KB/index.htm"))
            Assert.Equal({"Content", "AB@kb@SG"}, {help.DynCall, help.DynCallInfo})
            help.Help("KB.Training", 3, 1)
            Assert.Equal(sKB & "@kb@Global@kb@Training", help.DynCallInfo)
            help.QN("Cat@kb@Topic")
            Assert.Equal(sKB & "@kb@QuickNav@kb@Cat@kb@G@kb@P@kb@Topic", help.DynCallInfo)
            Assert.EndsWith("install.htm", help.RtnQN("Alpha Books@kb@SG@kb@Install"))
            help.Launch("Search")
            Assert.Equal("Search", help.DynCall)
            ' pgrep -fc counts the processes whose command line matches. A count of 1 shows that
            ' the second Launch reused the running browser instead of starting another one.
            Dim pgrep As Process = Process.Start(New ProcessStartInfo("pgrep", "-fc iexplore.exe") With {.RedirectStandardOutput = True, .UseShellExecute = False})
            Assert.Equal("1", pgrep.StandardOutput.ReadToEnd().Trim())
        Finally
            ' This runs even when an assertion fails, so no browser process is left running for
            ' later tests.
            Process.Start("pkill", "-f iexplore.exe").WaitForExit()
        End Try
    End Sub
End Class
