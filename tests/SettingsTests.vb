Imports KB_Utilities

''' <summary>The settings classes, the registry and system information that the other parts read.</summary>
Public Class SettingsTests
    Public Sub New()
        TestKB.Ready()
    End Sub

    ''' <summary>
    ''' The key is expected to exist. If it did not, OpenSubKey would return Nothing and GetValue
    ''' would throw.
    ''' </summary>
    Private Function UserValue(ByVal sKey As String, ByVal sName As String) As Object
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(TestKB.Prefix & "PST\Knowledge Builder" & sKey)
            Return key.GetValue(sName)
        End Using
    End Function

    <Fact>
    Public Sub HiddenBooksetsAreStoredAsAListAndMatchedIgnoringCase()
        Dim hidden As New Collection()
        hidden.Add("Alpha Books")
        hidden.Add("Beta Books")
        Dim search As New CSearch With {.HideKB = hidden}
        Dim content As New CContent With {.HideKB = hidden}
        Try
            ' The collection is stored as each name followed by ";", in both the Search and
            ' Content keys.
            Assert.Equal({"Alpha Books;Beta Books;", "Alpha Books;Beta Books;"}, {UserValue("\Search", "Hide_KB"), UserValue("\Content", "Hide_KB")})
            ' Hidden booksets are matched without regard to case.
            Assert.True(New CSearch().checkBookSetHidden("alpha books"))
            Assert.False(New CSearch().checkBookSetHidden("Dynamic Help"))
            Assert.True(New CContent().checkBookSetHidden("BETA BOOKS"))
        Finally
            ' Both lists are cleared in Finally so no later test finds a bookset hidden.
            search.HideKB = Nothing
            content.HideKB = Nothing
        End Try
        Assert.False(New CSearch().checkBookSetHidden("Alpha Books"))
    End Sub

    <Fact>
    Public Sub OptionsAreStoredAsTheOtherPartsReadThem()
        Dim options As New COptions With {.Theme = True, .FrameSize = 420}
        Dim favourites As New CFavorites With {.HideFavorites = True}
        ' The Boolean options are stored as the text "True". The frame size is checked through
        ' ToString.
        Assert.Equal({"True", "420", "True"}, {UserValue("\Options", "Theme"), UserValue("\Options", "FrameSize").ToString(), UserValue("\Favorites", "Hide Favorites")})
        Assert.True(New COptions().Theme AndAlso New CFavorites().HideFavorites)
        Assert.Equal(420, New COptions().FrameSize)
        favourites.HideFavorites = False
        Assert.False(New CFavorites().HideFavorites)
    End Sub

    <Fact>
    Public Sub InstallTypeIsDetectedFromTheServerDriveWhenUnset()
        ' An empty UseType makes the getter detect the type and store "Full" under Use_Type.
        ' Finally puts "Full" back either way.
        Dim builder As New CHKLMKBuilder With {.UseType = ""}
        Try
            Assert.Equal("Full", builder.UseType)
            Assert.Equal("Full", UserValue("", "Use_Type"))
        Finally
            builder.UseType = "Full"
        End Try
    End Sub

    <Fact>
    Public Sub WebServerLocationIsAWebInstall()
        Using kb As RegistryKey = Registry.LocalMachine.OpenSubKey(TestKB.Prefix & "PST\Knowledge Builder", True)
            ' A web address as the server makes the install type "www". The test server value is
            ' restored afterwards.
            kb.SetValue("Server", "https://kbserver.example/kb/")
            Try
                Assert.Equal("www", New CHKLMKBuilder().GetInstallType())
            Finally
                kb.SetValue("Server", TestKB.Server)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub MissingMachineValuesReadAsTheirDefaults()
        Using TestKB.AnsweringDialogs()
            ' With the value absent, the developer install type reads as 0.
            Assert.Equal(0, New CRegistry().getDeveloperInstallType())
            ' With the FontDPI key removed, the DPI reads as 96. The key is then recreated with
            ' LogPixels 96.
            Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Microsoft\Windows NT\CurrentVersion\FontDPI")
            Try
                Assert.Equal(96, New CRegistry().GetCurrentDPIValue())
            Finally
                Using dpi As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\FontDPI")
                    dpi.SetValue("LogPixels", 96)
                End Using
            End Try
        End Using
        Assert.Empty(TestKB.ClosedDialogs)
    End Sub

    <Fact>
    Public Sub SystemInformationComesFromThisMachine()
        Dim info As New CSystemInfo()
        Assert.Equal(Environment.UserName, info.UserName)
        ' The root "/" is reported as a fixed drive.
        Assert.Equal("Fixed Drive", info.GetDriveTypeForName("/"))
        Dim x, y As Integer
        info.GetDisplayResolution(x, y)
        Assert.Equal({Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height}, {x, y})
        Assert.Equal(GetType(KB_Search.KB_SearchManager).Assembly.GetName().Version.ToString(), info.SearchOCXVersion)
        Dim sLocale As String = Environment.GetEnvironmentVariable("LC_ALL")
        ' Forcing the C locale makes the language "English". The previous setting is restored,
        ' even if that is Nothing.
        Environment.SetEnvironmentVariable("LC_ALL", "C")
        Try
            Assert.Equal("English", info.GetSystemDefaultLanguage())
        Finally
            Environment.SetEnvironmentVariable("LC_ALL", sLocale)
        End Try
    End Sub

    <Fact>
    Public Sub WebServerNameComesFromTheDownloadedPartsSettings()
        ' The cache's folders may carry flags besides Directory; a dot name makes this one Hidden.
        Dim sFolder As String = Root & "LocalAppData/assembly/dl2/.A1/B2/"
        Directory.CreateDirectory(sFolder)
        File.WriteAllText(sFolder & "KB_Master.dll", "")
        ' The downloaded-parts cache holds the DLL and its info file. GetWebServerName keeps only
        ' the scheme and host of its URL line.
        File.WriteAllText(sFolder & "__AssemblyInfo__.ini", "[AssemblyInfo]" & vbCrLf & "URL = http://kbserver.example/kb/bin/KB_Master.dll" & vbCrLf)
        Using TestKB.AnsweringDialogs()
            Assert.Equal("http://kbserver.example", New cWebInfo().GetWebServerName())
        End Using
        Assert.Empty(TestKB.ClosedDialogs)
    End Sub

    <Fact>
    Public Sub RegistryValuesGoUnderTheProductKey()
        Dim registry As New CHKRegistry()
        ' The relative key is placed under the test prefix and "PST" in the current user's hive.
        registry.SetHKCUValueName("Knowledge Builder\Tests", "Answer", "42")
        Assert.Equal("42", UserValue("\Tests", "Answer"))
        Assert.Equal("42", registry.vGetHKCUValueName("Knowledge Builder\Tests", "Answer"))
        ' Deleting the key removes it completely, so opening it afterwards returns Nothing.
        Assert.True(registry.bDeleteHKCUKey("Knowledge Builder\Tests"))
        Assert.Null(Microsoft.Win32.Registry.CurrentUser.OpenSubKey(TestKB.Prefix & "PST\Knowledge Builder\Tests"))
    End Sub

    <Fact>
    Public Sub UserKeyCheckRefusesEvenTheStoredKeys()
        Using TestKB.AnsweringDialogs()
            Dim access As New CKBAUAccessControl()
            ' The keys file holds the stored client key, yet every check of key and password
            ' returns False.
            Assert.Contains("<ClientKey>ClientKey</ClientKey>", File.ReadAllText(access.GetUserkeysxmlpath()))
            Assert.False(access.ValidateClientKey("ClientKey", "ClientPassword"))
            Assert.False(access.ValidateClientPassword("ClientPassword"))
            Assert.False(access.ValidateAdminKey("AdminKey", "AdminPassword"))
            Assert.False(access.ValidateAdminPassword("AdminPassword"))
        End Using
    End Sub
End Class
