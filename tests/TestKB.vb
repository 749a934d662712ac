''' <summary>
''' Lays out, once per test run, a small KB server folder and the registry values that the
''' libraries read (under their own prefix Software\KB_Tests\), as an installation would.
''' </summary>
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestKB
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "KB_Tests_" & Process.GetCurrentProcess().Id) & Path.DirectorySeparatorChar
    Public ReadOnly Server As String = Root & "Server" & Path.DirectorySeparatorChar
    ''' <summary>The client folder that the build lays, with its Bin and RC\DotNet folders.</summary>
    Public ReadOnly Client As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../client")) & Path.DirectorySeparatorChar
    Public ReadOnly MyDocs As String = Root & "MyDocs" & Path.DirectorySeparatorChar
    Public Const Prefix As String = "Software\KB_Tests\"
    ''' <summary>
    ''' Set before any file or key is written, so a second call returns at once, even when an
    ''' earlier call threw partway through.
    ''' </summary>
    Private mReady As Boolean

    ''' <summary>
    ''' Builds the whole fixture in one pass: server files through Write, then machine-wide registry
    ''' values, then per-user values and folders. Every path it stores is built from Root, so each
    ''' test process gets its own copy.
    ''' </summary>
    Public Sub Ready()
        If mReady Then Return
        mReady = True
        ' Four booksets whose document order differs from their Rank order: Beta Books (Rank 1)
        ' comes before Alpha Books (Rank 2). Dynamic Help has Rank 0, and the AddDate values also
        ' differ.
        Write("Docs/KB_Selection.xml", "<KB_Selection_List><KBs>" &
              "<KB><KB_Name AddDate=""1/2/2020"" Rank=""1"">Beta Books</KB_Name><KB_Location>Docs\Beta Books</KB_Location><KB_Acro>BB</KB_Acro></KB>" &
              "<KB><KB_Name AddDate=""1/1/2020"" Rank=""2"">Alpha Books</KB_Name><KB_Location>Docs\Alpha Books</KB_Location><KB_Acro>AB</KB_Acro></KB>" &
              "<KB><KB_Name AddDate=""1/1/2020"" Rank=""0"">Dynamic Help</KB_Name><KB_Location>Docs\Dynamic Help</KB_Location><KB_Acro>DH</KB_Acro></KB>" &
              "<KB><KB_Name AddDate=""1/1/2019"" Rank=""3"">Knowledge Builder Tools</KB_Name><KB_Location>Docs\Knowledge Builder Tools</KB_Location><KB_Acro>KBT</KB_Acro></KB>" &
              "</KBs></KB_Selection_List>")
        ' One book, SG, in the Guides category, which is also the only category that the bookset
        ' itself lists.
        Write("Docs/Alpha Books/KB_TOC.xml", "<KB_Master><KB><KB_Categories><KB_Category>Guides</KB_Category></KB_Categories></KB>" &
              "<KB_Books><Book><Book_Name>Setup Guide</Book_Name><Book_Key>SG</Book_Key><Book_Acro>SG</Book_Acro>" &
              "<Book_Folder>SG</Book_Folder><Book_File>SG.xml</Book_File><Book_Rank>1</Book_Rank>" &
              "<Book_Categories><Book_Category>Guides</Book_Category></Book_Categories></Book></KB_Books></KB_Master>")
        ' The heading tree nests Checks (H2) inside Installing (H1), with Wiring as a second H1.
        ' Only Installing carries an FLinkValue. The HFile names match the three pages written
        ' next.
        Write("Docs/Alpha Books/SG/SG.xml", "<Book_Master><Book><Book_Name>Setup Guide</Book_Name><Book_Acro>SG</Book_Acro></Book>" &
              "<Book_Headings><Heading level=""H1"" type=""htm""><HName FLinkValue=""Install"">Installing</HName><HFile>install.htm</HFile>" &
              "<Heading level=""H2"" type=""htm""><HName>Checks</HName><HFile>checks.htm</HFile></Heading></Heading>" &
              "<Heading level=""H1"" type=""htm""><HName>Wiring [2.1]</HName><HFile>wiring.htm</HFile></Heading></Book_Headings></Book_Master>")
        ' "pump" appears in all three pages and "valve" only in checks.htm, which matches the
        ' search index written below.
        Write("Docs/Alpha Books/SG/install.htm", "<html><body>Install the pump controller.</body></html>")
        Write("Docs/Alpha Books/SG/wiring.htm", "<html><body>Wire the pump controller.</body></html>")
        Write("Docs/Alpha Books/SG/checks.htm", "<html><body>Check the pump valve.</body></html>")
        Write("Docs/KB_NoiseWords.xml", "<WORDS><WORD>a</WORD></WORDS>")
        Write("Docs/Knowledge Builder Tools/KB_TOC.xml", "<KB_Master><KB_Books><Book><Book_Name>Help</Book_Name><Book_Key>KB_Help</Book_Key><Book_Acro>KB_Help</Book_Acro>" &
              "<Book_Folder>KB_Help</Book_Folder><Book_File>KB_Help.xml</Book_File></Book></KB_Books></KB_Master>")
        Write("Docs/Knowledge Builder Tools/KB_Help/KB_Help.xml", "<Book_Master><Book_Headings><Heading level=""H1""><HName>Using Search Tab</HName><HFile>search.htm</HFile></Heading></Book_Headings></Book_Master>")
        Write("Docs/Knowledge Builder Tools/KB_Help/search.htm", "<html><body>Type the words to find.</body></html>")
        Write("Docs/Knowledge Builder Tools/Search_Words/kb_master.xml", "<KeyWords/>")
        Write("Docs/Knowledge Builder Tools/Search_Words/kb_titles.xml", "<FileTitlesLink/>")
        ' Beta Books has no books, and Dynamic Help has an empty category list, so both give empty
        ' tables of contents.
        Write("Docs/Beta Books/KB_TOC.xml", "<KB_Master><KB_Books/></KB_Master>")
        Write("Docs/Dynamic Help/KB_TOC.xml", "<KB_Master><KB><KB_Categories/></KB><KB_Books/></KB_Master>")
        Write("Docs/Dynamic Help/Search_Words/kb_master.xml", "<KeyWords/>")
        Write("Docs/Dynamic Help/Search_Words/kb_titles.xml", "<FileTitlesLink/>")
        ' Search index: "pump" in three pages of two booksets, "valve" in one of them.
        Write("Docs/Alpha Books/Search_Words/P/PU.XML", "<SearchList><SrchItem word=""pump""><ItemNode t_hits=""3"">SG\install.htm</ItemNode>" &
              "<ItemNode t_hits=""1"">SG\checks.htm</ItemNode></SrchItem></SearchList>")
        ' Index files sit in a folder named by the word's first letter and a file named by its
        ' first two letters: "pump" is in P/PU.XML and "valve" in V/VA.XML.
        Write("Docs/Alpha Books/Search_Words/V/VA.XML", "<SearchList><SrchItem word=""valve""><ItemNode t_hits=""2"">SG\checks.htm</ItemNode></SrchItem></SearchList>")
        Write("Docs/Beta Books/Search_Words/P/PU.XML", "<SearchList><SrchItem word=""pump""><ItemNode t_hits=""1"">BG\pump.htm</ItemNode></SrchItem></SearchList>")
        Write("Docs/Alpha Books/Search_Words/kb_master.xml", "<KeyWords><Keyword word=""pump""/><Keyword word=""valve""/></KeyWords>")
        ' "pumping" is listed as a keyword only in Beta Books, next to "pump".
        Write("Docs/Beta Books/Search_Words/kb_master.xml", "<KeyWords><Keyword word=""pump""/><Keyword word=""pumping""/></KeyWords>")
        ' Each FT maps a page F to a title T and a link L. The titles repeat the HName values in
        ' SG.xml.
        Write("Docs/Alpha Books/Search_Words/kb_titles.xml", "<FileTitlesLink><FT F=""SG\install.htm"" T=""Installing"" L=""SG@kb@Install""/>" &
              "<FT F=""SG\checks.htm"" T=""Checks"" L=""SG@kb@Checks""/></FileTitlesLink>")
        Write("Docs/Beta Books/Search_Words/kb_titles.xml", "<FileTitlesLink><FT F=""BG\pump.htm"" T=""Pump basics"" L=""BG""/></FileTitlesLink>")

        ' The default value of this key holds Prefix, the root under which the other values are
        ' then written.
        Using locater As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\PST_Locater")
            locater.SetValue("", Prefix)
        End Using
        Using dpi As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\FontDPI")
            dpi.SetValue("LogPixels", 96)
        End Using
        ' Client and Server are stored with their trailing separator. UNC and PDF are stored as
        ' empty strings.
        Using kb As RegistryKey = Registry.LocalMachine.CreateSubKey(Prefix & "PST\Knowledge Builder")
            kb.SetValue("Client", Client)
            kb.SetValue("UNC", "")
            kb.SetValue("Server", Server)
            kb.SetValue("PDF", "")
            kb.SetValue("Language", "English")
            Dim kbau As RegistryKey = kb.CreateSubKey("KBAU")
            ' Points at the AllUsers folder that is created near the end of Ready.
            kbau.SetValue("AllUsersPath", Root & "AllUsers/Docs/")
            For Each sName As String In {"DefaultClientKey", "DefaultClientPassword", "DefaultAdminKey", "DefaultAdminPassword"}
                ' Substring(7) removes "Default", so "DefaultAdminPassword" is stored under that
                ' name with the value "AdminPassword".
                kbau.SetValue(sName, sName.Substring(7))
            Next
        End Using
        ' Dynamic help starts the browser stand-in by name, found on the PATH as in a user's session.
        Environment.SetEnvironmentVariable("PATH", Client & "Bin:" & Environment.GetEnvironmentVariable("PATH"))
        ' Clears per-user values left by an earlier run under Prefix, without failing when there
        ' are none. The machine-wide keys above are not deleted; CreateSubKey and SetValue only
        ' overwrite them.
        Registry.CurrentUser.DeleteSubKeyTree(Prefix, False)
        Using kb As RegistryKey = Registry.CurrentUser.CreateSubKey(Prefix & "PST\Knowledge Builder")
            kb.SetValue("User Server", "False")
            kb.SetValue("Use_Type", "Full")
        End Using
        Directory.CreateDirectory(MyDocs)
        Directory.CreateDirectory(Root & "AllUsers/Docs")
        ' Personal is stored without its trailing separator. The Local AppData folder is named but
        ' not created here.
        Using folders As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders")
            folders.SetValue("Personal", MyDocs.TrimEnd(Path.DirectorySeparatorChar))
            folders.SetValue("Local AppData", Root & "LocalAppData")
        End Using
    End Sub

    ''' <summary>The titles of the message boxes that AnsweringDialogs closed, for a test that expects none.</summary>
    Public ReadOnly ClosedDialogs As New List(Of String)

    ''' <summary>Answers the message boxes that a job shows while it runs, as a user would, by closing them.</summary>
    Public Function AnsweringDialogs() As IDisposable
        ' A Windows Forms timer ticks on the UI thread's message loop, and a modal dialog runs its
        ' own loop, so Tick still fires while a job is blocked on a message box. The check repeats
        ' every 200 ms.
        Dim timer As New Timer With {.Interval = 200}
        ' The list is reset on each call, so it holds only the dialogs closed since the latest
        ' call.
        ClosedDialogs.Clear()
        AddHandler timer.Tick, Sub(s, e)
                                   ' ToList takes a snapshot first, because closing a form removes
                                   ' it from Application.OpenForms while the loop is still
                                   ' running.
                                   For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                                       ClosedDialogs.Add(f.Text)
                                       f.Close()
                                   Next
                               End Sub
        timer.Start()
        ' The caller disposes the returned timer, usually with Using, and disposing it stops the
        ' ticks.
        Return timer
    End Function

    ''' <summary>A copy of the sample dynamic-help package, since the import deletes its folder.</summary>
    Public Function PackageCopy() As String
        ' The package folder is found two levels above the test binaries, as the client folder is.
        Dim sFrom As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../stubs/DynHelpPackage")
        Dim sTo As String = Root & "Package" & Path.DirectorySeparatorChar
        Directory.CreateDirectory(sTo)
        For Each sFile As String In Directory.GetFiles(sFrom)
            ' Overwrite is on, so each call refreshes the copy. Only top-level files are copied,
            ' not subfolders.
            File.Copy(sFile, sTo & Path.GetFileName(sFile), True)
        Next
        ' Returns the path of the master file inside the copy without checking that it exists.
        Return sTo & "AcmeFlow_master.xml"
    End Function

    ''' <summary>A file of the test server as XML text without layout whitespace.</summary>
    Public Function XmlText(ByVal sRelative As String) As String
        Dim document As New Xml.XmlDocument()
        ' XmlDocument drops insignificant whitespace by default, so OuterXml of the root element
        ' can be compared to a compact string. It also leaves out any XML declaration.
        document.Load(Path.Combine(Server, sRelative))
        Return document.DocumentElement.OuterXml
    End Function

    ''' <summary>
    ''' Used for every server file in Ready. Relative paths with forward slashes are combined under
    ''' Server.
    ''' </summary>
    Public Sub Write(ByVal sRelative As String, ByVal sText As String)
        Dim sFile As String = Path.Combine(Server, sRelative)
        ' Creates any missing parent folders first. File.WriteAllText then replaces an existing
        ' file.
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        File.WriteAllText(sFile, sText)
    End Sub
End Module
