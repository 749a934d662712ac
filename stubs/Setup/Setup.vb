' Stand-in for the program's installer. Run from the client's Bin folder, it lays what the start
' needs: the sample KB server (stubs/KBServer, copied to client/Server with its search index
' built), placeholder files for the parts of the larger program that the start checks for but
' nothing here uses, and the registry values that the start and the search read.
Imports Microsoft.Win32
Imports System.IO

Module Setup
    ''' <summary>Parts of the larger program that the start checks for; here they are empty placeholders.</summary>
    Private ReadOnly Placeholders As String() = {"Interop.olelib2.dll", "KB_Favorites.dll", "KB_Master.dll", "KB_Tree.dll", "KB_FileCopy.dll"}

    Sub Main()
        Dim sBin As String = AppDomain.CurrentDomain.BaseDirectory
        Dim sClient As String = Path.GetFullPath(Path.Combine(sBin, "..")) & "/"
        Dim sServer As String = sClient & "Server/"
        For Each sName As String In Placeholders
            If Not File.Exists(sBin & sName) Then File.WriteAllBytes(sBin & sName, New Byte() {})
        Next
        If Not Directory.Exists(sServer) Then
            CopyFolder(Path.GetFullPath(Path.Combine(sClient, "../stubs/KBServer")), sServer)
            For Each sTOC As String In Directory.GetFiles(sServer & "Docs", "KB_TOC.xml", SearchOption.AllDirectories)
                Dim sFolder As String = Path.GetDirectoryName(sTOC) & "/"
                Call New KB_WordRetriever.clsWordRetriever().mGet_Words(4, 0, sTOC, sFolder, "Book_Master/Book_Headings")
            Next
        End If
        For Each sFolder As String In {"MyDocuments", "LocalAppData", "AllUsers/Docs"}
            Directory.CreateDirectory(sClient & sFolder)
        Next

        Registry.LocalMachine.CreateSubKey("SOFTWARE\PST_Locater").SetValue("", "Software\Honeywell\")
        Dim hklm As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Honeywell\PST\Knowledge Builder")
        For Each pair As String() In {({"Client", sClient}), ({"UNC", ""}), ({"Server", sServer}), ({"PDF", ""}), ({"Language", "ENU"}), ({"MinVersion", ""})}
            hklm.SetValue(pair(0), pair(1))
        Next
        Dim kbau As RegistryKey = hklm.CreateSubKey("KBAU")
        For Each sName As String In {"DefaultClientKey", "DefaultClientPassword", "DefaultAdminKey", "DefaultAdminPassword"}
            kbau.SetValue(sName, "")
        Next
        kbau.SetValue("AllUsersPath", sClient & "AllUsers/Docs/")
        Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\FontDPI").SetValue("LogPixels", 96)
        Dim hkcu As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Honeywell\PST\Knowledge Builder")
        hkcu.SetValue("Use_Type", "Full")
        hkcu.SetValue("User Server", "False")
        Dim folders As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders")
        folders.SetValue("Personal", sClient & "MyDocuments")
        folders.SetValue("Local AppData", sClient & "LocalAppData")
        Console.WriteLine("Client folder " & sClient & ", KB server " & sServer)
    End Sub

    Private Sub CopyFolder(ByVal sFrom As String, ByVal sTo As String)
        Directory.CreateDirectory(sTo)
        For Each sFile As String In Directory.GetFiles(sFrom)
            File.Copy(sFile, Path.Combine(sTo, Path.GetFileName(sFile)))
        Next
        For Each sDir As String In Directory.GetDirectories(sFrom)
            CopyFolder(sDir, Path.Combine(sTo, Path.GetFileName(sDir)))
        Next
    End Sub
End Module
