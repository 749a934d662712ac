' Finds a web server address and applies a shared parent mode for the KB utilities.
' GetWebServerName reads a base folder from a current-user registry value and adds a fixed
' subfolder. It then searches that tree depth-first for KB_Master.dll and reads a URL from the ini
' file beside it, cutting the URL down to scheme and host. The shared miParent value decides
' whether the file and folder checks really look at the disk. SetKBParent can switch that mode and
' then closes matching browser windows while the start application runs.
Imports System.IO
Imports Microsoft.Win32

Public Class cWebInfo

    Public m_strINIKeyString As String
    ''' <summary>
    ''' This flag is never reset, so a later search on the same instance does nothing and the
    ''' earlier m_strINIKeyString stays in place.
    ''' </summary>
    Private m_bFileFound As Boolean = False

    ''' <summary>
    ''' The field is Shared, so a change made through one instance affects the checks on every
    ''' instance.
    ''' </summary>
    Public Shared miParent As Integer = mintWinParentValue
    Public Sub SetKBParent(ByVal intValue As Integer)
        Try
            ' Only -1 switches to web mode, and any other value leaves miParent unchanged. The
            ' process check below runs in both cases.
            If intValue = -1 Then
                miParent = mintWebParentValue
            End If
            Call CheckWinParentInstance()
        Catch ex As Exception
            MsgBox("KB_Utilities - cWebInfo::SetKBParent" + ex.Message)
        End Try

    End Sub


    ''' <summary>
    ''' No value is returned; the results are the side effects on m_strINIKeyString and
    ''' m_bFileFound. Exit Function leaves only the current level of recursion, and the flag then
    ''' stops the outer loops from doing more work.
    ''' </summary>
    Public Function GetFileFromDirectories(ByVal vParentDirPath As String)

        Try

            Dim Files() As String = Directory.GetFileSystemEntries(vParentDirPath)
            Dim File As String


            For Each File In Files
                If m_bFileFound = False Then
                    ' Every folder is searched, whatever other flags it carries besides Directory.
                    ' The recursion runs before the name test, so the search is depth-first.
                    If (System.IO.File.GetAttributes(File) And FileAttributes.Directory) = FileAttributes.Directory Then GetFileFromDirectories(File)
                    If (File.EndsWith("KB_Master.dll")) Then

                        ' For "C:\A\KB_Master.dll", the 13-character name is removed to leave
                        ' "C:\A\", and the ini name is added to give "C:\A\__AssemblyInfo__.ini".
                        Dim intIndex As Integer = File.Length
                        Dim intlen As Integer = Len("KB_Master.dll")
                        File = File.Remove(intIndex - intlen, intlen)
                        File += "__AssemblyInfo__.ini"
                        Dim strWebServerName As String = Utilities.GetString("AssemblyInfo", "URL", " ", File)
                        SetINIKeyStirng(strWebServerName)
                        m_bFileFound = True
                        Exit Function

                    End If
                End If
            Next

        Catch ex As System.Exception
            MsgBox("KB_Utilities - cWebInfo::GetFileFromDirectories" + ex.Message)

        End Try

    End Function


    Private Function SetINIKeyStirng(ByVal vIniData As String)
        Try
            m_strINIKeyString = vIniData

        Catch ex As Exception
            MsgBox("KB_Utilities - cWebInfo::SetINIKeyStirng" + ex.Message)
        End Try


    End Function

    Private Function GetAssemblyLocation() As String
        Try
            Dim objCRegistry As New CRegistry
            Dim strAssemblyLocation As String = Nothing

            ' If the registry read or the concatenation throws, the message box is shown and the
            ' function returns Nothing.
            strAssemblyLocation = CType(objCRegistry.vGetValueName(gHKEY_CURRENT_USER, gHKCU_MYDOCS_KEY, gHKCU_ASSEMBLY_VALUENAME), String)
            strAssemblyLocation = strAssemblyLocation & gASSEMBLY_FOLDER
            Return strAssemblyLocation

        Catch ex As System.Exception
            MsgBox("KB_Utilities - cWebInfo::GetAssemblyLocation" + ex.Message)
        End Try

    End Function
    Public Function GetWebServerName() As String

        Try
            Dim strAssemblyLocation As String = GetAssemblyLocation()

            GetFileFromDirectories(strAssemblyLocation)
            ' If no dll was found, this value is Nothing and Split throws. The catch then shows a
            ' message and the function returns Nothing.
            Dim strWebServerAddress As String = m_strINIKeyString


            Dim strArray() As String = strWebServerAddress.Split("/"c)
            If (Not strArray Is Nothing) AndAlso (strArray.Length > 3) Then


                strWebServerAddress = strArray(0)
                strWebServerAddress &= "/" + strArray(1) + "/" + strArray(2)

            End If
            Return strWebServerAddress
        Catch ex As System.Exception
            MsgBox("KB_Utilities - cWebInfo::GetWebServerName" + ex.Message)

        End Try

    End Function

    Public Function CheckFileExists(ByVal vstrFilename As String) As Boolean

        Try

            ' In any mode other than mintWinParentValue, the disk is not checked and True is
            ' returned. If an exception occurs, the result stays at the default False.
            Dim myfso As New Interop.Scripting.FileSystemObject

            'Return 1 only when called from Parent
            If miParent = mintWinParentValue Then
                If myfso.FileExists(vstrFilename) = True Then
                    CheckFileExists = True
                Else
                    CheckFileExists = False
                End If
            Else
                CheckFileExists = True
            End If

        Catch ex As System.Exception
            MsgBox("KB_Utilites - cWenInfo::CheckFileExists " + ex.Message)
        End Try

    End Function

    Public Function CheckFolderExists(ByVal vstrFoldername As String) As Boolean

        Try

            ' Follows the same rule as CheckFileExists: it always returns True outside
            ' window-parent mode and returns False after an exception.
            Dim myfso As New Interop.Scripting.FileSystemObject

            'Return 1 only when called from Parent

            If miParent = mintWinParentValue Then
                If myfso.FolderExists(vstrFoldername) = True Then
                    CheckFolderExists = True
                Else
                    CheckFolderExists = False
                End If
            Else
                CheckFolderExists = True
            End If

        Catch ex As System.Exception
            MsgBox("KB_Utilites - cWenInfo::CheckFolderExists " + ex.Message)
        End Try

    End Function

    Private Sub CheckWinParentInstance()
        Try
            Dim objProcess As System.Diagnostics.Process
            Dim objProcessArray As System.Diagnostics.Process()
            Dim objIEProcessArray As System.Diagnostics.Process()
            Dim strtitle As String
            Dim intStartPos As Integer

            objProcessArray = System.Diagnostics.Process.GetProcessesByName(gSTARTAPP_PROCESS)

            If Not (objProcessArray Is Nothing) Then
                ' Browser processes are examined only when at least one start-application process
                ' exists.
                If (objProcessArray.GetLength(0) > 0) Then

                    objIEProcessArray = System.Diagnostics.Process.GetProcessesByName(gIE_PROCESS)

                    For Each objProcess In objIEProcessArray
                        strtitle = objProcess.MainWindowTitle.ToString
                        ' InStr is 1-based and returns 0 when the text is absent, so any positive
                        ' value means the title contains the text somewhere.
                        intStartPos = InStr(strtitle, gWEBKB_TITLE)
                        If intStartPos > 0 Then
                            MsgBox("StartApp is already running an instance of KB, hence WEB KB will now close")
                            objProcess.Kill()

                        End If
                        ' Every examined process is disposed, whether it was killed or not.
                        objProcess.Dispose()

                    Next

                End If
                For Each objProcess In objProcessArray
                    objProcess.Dispose()
                Next
            End If

        Catch ex As System.Exception

            MsgBox("KB_Utilities - cWebInfo::CheckWinParentInstance" + ex.Message)

        End Try
    End Sub

End Class
