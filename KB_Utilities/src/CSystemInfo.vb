''' <summary>
''' Every public member traps its own errors, shows a localized message box and then returns
''' normally. Callers never receive an exception, so they must test for an empty or default result
''' instead of catching.
''' </summary>
Public Class CSystemInfo
    
    'Private variables
    Private msUserName As String
    
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub
    
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Procedure : Class_Initialize
    ' Purpose   : Initializes instance of CSystem class
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    Private Sub Class_Initialize_Renamed()
        
        Try
            'init the local strings
            msUserName = vbNullString
            
        Catch ex As Exception
            ' Inside a Catch block, Err is filled from the caught exception. This means the codes
            ' raised with Err.Raise in the Try block arrive here too. The three globals hold only
            ' the most recent failure and are overwritten by the next one.
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            ' The message reads as the resource 1966 text, a space, the error number, a colon and
            ' the description.
            gstrMsg = GetResString(gERRNUM_GET_SYSTEMINFO) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, vbExclamation + vbOKOnly, "KB Utilities - CSystemInfo::Class_Initialize()")
        End Try
    End Sub
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Procedure : Class_Terminate
    ' Purpose   : Terminates instance of CSystem class
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    Private Sub Class_Terminate_Renamed()
        
        Try
            'init the local strings
            msUserName = vbNullString
            
        Catch ex As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = GetResString(gERRNUM_GET_SYSTEMINFO) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, vbExclamation + vbOKOnly, "KB Utilities - CSystemInfo::Class_Terminate()")
        End Try
        
    End Sub
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Procedure : UserName
    ' Purpose   : Returns the current user name.
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    Public ReadOnly Property UserName() As String
        Get
            'Get the user name
            Dim retval As Integer, sTemp As String
            
            Try
                ' An empty cache means the name has not been read yet. Once read, the name is kept
                ' for the life of this instance, so a later change of logged-on user is not picked
                ' up. After a failure the cache stays empty and the next call tries again.
                If msUserName = vbNullString Then   ' Only recalculate if necessary
                    ' The buffer is 256 characters, and Len passes that same count as the buffer
                    ' size.
                    sTemp = Space(256)
                    retval = GetUserName(sTemp, Len(sTemp))
                    ' GetUserName returns zero on failure, for example when the buffer is too
                    ' small. The raise goes straight to the Catch below, and the property is never
                    ' assigned, so the caller gets Nothing.
                    If retval = 0 Then
                        'there is no user currently logged on to the client computer
                        Err.Raise(vbObjectError + gERRNUM_GET_USERNAME, "CSystemInfo::Get UserName()", GetResString(gERRNUM_GET_USERNAME))
                    End If
                    ' The API writes a null-terminated name into the space-padded buffer. Cutting
                    ' at the first null drops both the terminator and the padding. For example,
                    ' "jsmith" followed by a null gives InStr = 7 and Left(sTemp, 6).
                    msUserName = Left(sTemp, InStr(sTemp, vbNullChar) - 1)
                End If
                UserName = msUserName
                
            Catch ex As Exception
                ' The number shown is the sum with vbObjectError (&H80040000, which is
                ' -2147221504). So error 1561 appears as -2147219943.
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SYSTEMINFO) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, vbExclamation + vbOKOnly, "KB Utilities - CSystemInfo::Get UserName()")
            End Try
        End Get
    End Property
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Procedure : MasterOCXVersion
    ' Purpose   : Returns the current version of the KB_Master.OCX found in the client path.
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    Public ReadOnly Property MasterOCXVersion() As String
        Get
            
            ' MasterOCXVersion only looks for the file when cWebInfo.miParent is 1. In every other
            ' case it returns an empty string with no message.
            Try
                Dim FSO As Interop.Scripting.FileSystemObject
                Dim objHKLMKBuilder As New CHKLMKBuilder
                Dim objWebInfo As cWebInfo
                Dim strClientPath As String = objHKLMKBuilder.ClientPath
                
                ' A backslash is added only to a non-empty path. If ClientPath is empty, the
                ' result is the relative path "Bin\KB_Master.dll", which resolves against the
                ' current directory.
                If Len(strClientPath) Then
                    strClientPath = AppendBackSlash(strClientPath)
                End If
                
                ' Setting the result before any check ensures the property returns an empty string
                ' rather than Nothing, both when the lookup is skipped and when the raise below
                ' jumps to the Catch.
                MasterOCXVersion = vbNullString
                If cWebInfo.miParent = mintWinParentValue Then
                    strClientPath = strClientPath & "Bin\KB_Master.dll"
                    FSO = New Interop.Scripting.FileSystemObject
                    objWebInfo = New cWebInfo
                    ' Here a missing file counts as an error and shows a message. KBBRUVersion and
                    ' FileVersion instead return empty without any message.
                    If objWebInfo.CheckFileExists(strClientPath) Then
                        'found the file on the client
                        MasterOCXVersion = FSO.GetFileVersion(strClientPath)
                    Else
                        'we are unable to locate the file at location retrieved from the registry
                        Err.Raise(vbObjectError + gERRNUM_MASTER_OCX, "CSystemInfo::Get MasterOCXVersion()", _
                                       GetResString(gERRNUM_MASTER_OCX) & " " & strClientPath)
                    End If
                End If
                
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SYSTEMINFO) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, vbExclamation + vbOKOnly, "KB Utilities - CSystemInfo::Get MasterOCXVersion()")
            End Try
        End Get
    End Property
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Propecure : TreeOCXVersion
    ' Purpose   : Returns the current version of the KB_Tree.OCX as indicated by the registry.
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    Public ReadOnly Property TreeOCXVersion() As String
        Get
            
            ' Unlike MasterOCXVersion, this getter has no miParent check. It always looks for the
            ' file and shows a message whenever the file is missing.
            Try
                Dim FSO As Interop.Scripting.FileSystemObject
                Dim objHKLMKBuilder As New CHKLMKBuilder
                Dim objWebInfo As cWebInfo
                Dim strClientPath As String = objHKLMKBuilder.ClientPath
                
                If Len(strClientPath) Then
                    strClientPath = AppendBackSlash(strClientPath)
                End If
                
                strClientPath = strClientPath & "Bin\KB_Tree.dll"
                TreeOCXVersion = vbNullString
                FSO = New Interop.Scripting.FileSystemObject
                objWebInfo = New cWebInfo
                If objWebInfo.CheckFileExists(strClientPath) Then
                    'found the file on the client
                    TreeOCXVersion = FSO.GetFileVersion(strClientPath)
                Else
                    'we are unable to locate the file at location retrieved from the registry
                    Err.Raise(vbObjectError + gERRNUM_TREE_OCX, "CSystemInfo::Get TreeOCXVersion()", _
                                   GetResString(gERRNUM_TREE_OCX) & " " & strClientPath)
                End If
                
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SYSTEMINFO) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, vbExclamation + vbOKOnly, "KB Utilities - CSystemInfo::Get TreeOCXVersion()")
            End Try
        End Get
    End Property
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Propecure : SearchOCXVersion
    ' Purpose   : Returns the current version of the KB_Search.OCX as indicated by the registry.
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    Public ReadOnly Property SearchOCXVersion() As String
        Get
            
            Try
                Dim FSO As Interop.Scripting.FileSystemObject
                Dim objHKLMKBuilder As New CHKLMKBuilder
                Dim objWebInfo As cWebInfo
                Dim strClientPath As String = objHKLMKBuilder.ClientPath
                
                If Len(strClientPath) Then
                    strClientPath = AppendBackSlash(strClientPath)
                End If
                
                strClientPath = strClientPath & "Bin\KB_Search.dll"
                SearchOCXVersion = vbNullString
                FSO = New Interop.Scripting.FileSystemObject
                objWebInfo = New cWebInfo
                If objWebInfo.CheckFileExists(strClientPath) Then
                    'found the file on the client
                    SearchOCXVersion = FSO.GetFileVersion(strClientPath)
                Else
                    'we are unable to locate the file at location retrieved from the registry
                    Err.Raise(vbObjectError + gERRNUM_SEARCH_OCX, "CSystemInfo::Get SearchOCXVersion()", _
                                   GetResString(gERRNUM_SEARCH_OCX) & " " & strClientPath)
                End If
                
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SYSTEMINFO) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, vbCritical + vbOKOnly, "KB Utilities - CSystemInfo::Get SearchOCXVersion()")
            End Try
        End Get
    End Property
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Propecure : FavoritesOCXVersion
    ' Purpose   : Returns the current version of the KB_Favorites.OCX as indicated by the registry.
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    Public ReadOnly Property FavoritesOCXVersion() As String
        Get
            
            Try
                Dim FSO As Interop.Scripting.FileSystemObject
                Dim objHKLMKBuilder As New CHKLMKBuilder
                Dim objWebInfo As cWebInfo
                Dim strClientPath As String = objHKLMKBuilder.ClientPath
                
                If Len(strClientPath) Then
                    strClientPath = AppendBackSlash(strClientPath)
                End If
                
                strClientPath = strClientPath & "Bin\KB_Favorites.dll"
                FavoritesOCXVersion = vbNullString
                FSO = New Interop.Scripting.FileSystemObject
                objWebInfo = New cWebInfo
                If objWebInfo.CheckFileExists(strClientPath) Then
                    'found the file on the client
                    FavoritesOCXVersion = FSO.GetFileVersion(strClientPath)
                Else
                    'we are unable to locate the file at location retrieved from the registry
                    Err.Raise(vbObjectError + gERRNUM_FAVORITES_OCX, "CSystemInfo::Get FavoritesOCXVersion()", _
                                   GetResString(gERRNUM_FAVORITES_OCX) & " " & strClientPath)
                End If
                
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SYSTEMINFO) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, vbCritical + vbOKOnly, "KB Utilities - CSystemInfo::Get FavoritesOCXVersion()")
            End Try
        End Get
    End Property
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Propecure : OptionsOCXVersion
    ' Purpose   : Returns the current version of the KB_Options.OCX as indicated by the registry.
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    Public ReadOnly Property OptionsOCXVersion() As String
        Get
            
            Try
                Dim FSO As Interop.Scripting.FileSystemObject
                Dim objHKLMKBuilder As New CHKLMKBuilder
                Dim objWebInfo As cWebInfo
                Dim strClientPath As String = objHKLMKBuilder.ClientPath
                
                If Len(strClientPath) Then
                    strClientPath = AppendBackSlash(strClientPath)
                End If
                
                OptionsOCXVersion = vbNullString
                ' This is the only component looked up with the .ocx extension. The Tree, Search
                ' and Favorites getters above look for .dll files.
                strClientPath = strClientPath & "Bin\KB_Options.ocx"
                FSO = New Interop.Scripting.FileSystemObject
                objWebInfo = New cWebInfo
                If objWebInfo.CheckFileExists(strClientPath) Then
                    'found the file on the client
                    OptionsOCXVersion = FSO.GetFileVersion(strClientPath)
                Else
                    'we are unable to locate the file at location retrieved from the registry
                    Err.Raise(vbObjectError + gERRNUM_OPTIONS_OCX, "CSystemInfo::Get FavoritesOCXVersion()", _
                                   GetResString(gERRNUM_OPTIONS_OCX) & " " & strClientPath)
                End If
                
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SYSTEMINFO) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, vbCritical + vbOKOnly, "KB Utilities - CSystemInfo::Get OptionsOCXVersion()")
            End Try
        End Get
    End Property
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Propecure : MyDocsLocation
    ' Purpose   : Returns the current user's My Documents location.  The location
    '             is defined by the OS and stored in the registry.
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    Public ReadOnly Property MyDocsLocation() As String
        Get
            
            Try
                Dim objRegistry As New CRegistry
                
                'Default to nothing
                MyDocsLocation = vbNullString
                
                'Check the registry for My Document's location
                MyDocsLocation = objRegistry.vGetValueName(enuHKEY_CURRENT_USER, _
                                                    gHKCU_MYDOCS_KEY, _
                                                    gHKCU_MYDOCS_VALUENAME)
                                                    
                ' An empty registry value is treated as a failure, even though the read itself
                ' raised no error.
                If Len(MyDocsLocation) = 0 Then
                    'unable to locate my document's location in the registry
                    Err.Raise(vbObjectError + gERRNUM_GET_MYDOCS, "KB Utilities - CSystemInfo::Get MyDocsLocation()", GetResString(gERRNUM_GET_MYDOCS))
                End If
                
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SYSTEMINFO) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, vbCritical + vbOKOnly, "KB Utilities - CSystemInfo::Get MyDocsLocation()")
            End Try
        End Get
    End Property
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Propecure : AllUsersPath
    ' Purpose   : Returns the value of school's AllUsers directory located in the
    '             HKey_Local_Machine\Knowledge Builder\AllUsersPath key of the registry.
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    Public ReadOnly Property AllUsersPath() As String
        Get
            
            Try
                AllUsersPath = vbNullString
                
                Dim objRegistry As New CRegistry
                ' Unlike MyDocsLocation, this getter does not test for an empty result. An empty
                ' value is returned as is, with no message.
                AllUsersPath = objRegistry.vGetValueName(enuHKEY_LOCAL_MACHINE, gHKLM_KBAU_Key, "AllUsersPath")
                
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SYSTEMINFO) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, vbExclamation + vbOKOnly, "KB Utilities - CSystemInfo::Get AllUsersPath()")
            End Try
        End Get
    End Property
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Propecure : KBDeveloperVersion
    ' Purpose   : Returns the current version of the KB_Developer.EXE as indicated by the registry.
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    Public ReadOnly Property KBDeveloperVersion() As String
        Get
            
            Try
                Dim FSO As Interop.Scripting.FileSystemObject
                Dim objHKLMKBuilder As New CHKLMKBuilder
                Dim strClientPath As String = objHKLMKBuilder.ClientPath
                
                If Len(strClientPath) Then
                    strClientPath = AppendBackSlash(strClientPath)
                End If
                
                KBDeveloperVersion = vbNullString
                ' This uses the same miParent gate as MasterOCXVersion. When the gate is not met,
                ' the result is empty with no message. File existence is tested with
                ' FSO.FileExists rather than cWebInfo.CheckFileExists.
                If cWebInfo.miParent = mintWinParentValue Then
                    strClientPath = strClientPath & "Bin\KB_Developer.exe"
                    FSO = New Interop.Scripting.FileSystemObject
                    If FSO.FileExists(strClientPath) Then
                        'found the file on the client
                        KBDeveloperVersion = FSO.GetFileVersion(strClientPath)
                    Else
                        'we are unable to locate the file at location retrieved from the registry
                        Err.Raise(vbObjectError + gERRNUM_MASTER_OCX, "CSystemInfo::Get KB_WordRetriever.dll()", _
                                       GetResString(gERRNUM_MASTER_OCX) & " " & strClientPath)
                    End If
                End If
                
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SYSTEMINFO) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, vbExclamation + vbOKOnly, "KB Utilities - CSystemInfo::Get KBDeveloperVersion()")
            End Try
        End Get
    End Property
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Propecure : KBSystemAdminVersion
    ' Purpose   : Returns the current version of the KB_AUClientOCX.OCX as indicated by the registry.
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    Public ReadOnly Property KBSystemAdminVersion() As String
        Get
            
            Try
                Dim FSO As Interop.Scripting.FileSystemObject
                Dim objHKLMKBuilder As New CHKLMKBuilder
                Dim strClientPath As String = objHKLMKBuilder.ClientPath
                
                If Len(strClientPath) Then
                    strClientPath = AppendBackSlash(strClientPath)
                End If
                
                KBSystemAdminVersion = vbNullString
                ' This uses the same miParent gate, and the same FSO.FileExists test, as
                ' KBDeveloperVersion.
                If cWebInfo.miParent = mintWinParentValue Then
                    strClientPath = strClientPath & "Bin\KB_AUClientOCX.ocx"
                    FSO = New Interop.Scripting.FileSystemObject
                    If FSO.FileExists(strClientPath) Then
                        'found the file on the client
                        KBSystemAdminVersion = FSO.GetFileVersion(strClientPath)
                    Else
                        'we are unable to locate the file at location retrieved from the registry
                        Err.Raise(vbObjectError + gERRNUM_MASTER_OCX, "CSystemInfo::Get KB_WordRetriever.dll()", _
                                       GetResString(gERRNUM_MASTER_OCX) & " " & strClientPath)
                    End If
                End If
                
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SYSTEMINFO) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, vbExclamation + vbOKOnly, "KB Utilities - CSystemInfo::Get KBSystemAdminVersion()")
            End Try
        End Get
    End Property
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Property  : KBBRUVersion
    ' Purpose   : Returns the current version of the KBBackupRestoreUtility as indicated by the registry.
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    Public ReadOnly Property KBBRUVersion() As String
        Get
            
            Try
                Dim FSO As Interop.Scripting.FileSystemObject
                Dim objHKLMKBuilder As New CHKLMKBuilder
                Dim strClientPath As String = objHKLMKBuilder.ClientPath
                
                If Len(strClientPath) Then
                    strClientPath = AppendBackSlash(strClientPath)
                End If
                
                KBBRUVersion = vbNullString
                strClientPath = strClientPath & "Bin\KBBackupRestore.exe"
                FSO = New Interop.Scripting.FileSystemObject
                ' A missing backup utility is not an error. The getter quietly returns an empty
                ' string.
                If FSO.FileExists(strClientPath) Then
                    'found the file on the client
                    KBBRUVersion = FSO.GetFileVersion(strClientPath)
                End If
                
            Catch ex As Exception
                glngErrorNumber = Err.Number
                gstrErrorMessage = Err.Description
                gstrMsg = GetResString(gERRNUM_GET_SYSTEMINFO) & " " & CStr(glngErrorNumber)
                gstrMsg = gstrMsg & ": " & gstrErrorMessage
                MsgBox(gstrMsg, vbExclamation + vbOKOnly, "KB Utilities - CSystemInfo::Get KBBRUVersion()")
            End Try
        End Get
    End Property
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Property : GetDisplayResolution
    ' Purpose  : Returns resolution settings for display.
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    Public Sub GetDisplayResolution(ByRef rlngXAxes As Integer, ByRef rlngYAxes As Integer)
        
        Try
            ' GetSystemMetrics returns 0 on failure. Only the height is tested, so a zero width is
            ' passed back without any message. The ByRef arguments keep whatever was assigned
            ' before a failure.
            rlngXAxes = GetSystemMetrics(SM_CXSCREEN) ' Get screen width.
            rlngYAxes = GetSystemMetrics(SM_CYSCREEN) ' Get screen height.
            If rlngYAxes = 0 Then
                Err.Raise(vbObjectError + gERRNUM_GET_RESOLUTION, "CSystemInfo::GetDisplayResolution()", GetResString(gERRNUM_GET_RESOLUTION))
            End If
            
        Catch ex As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = GetResString(gERRNUM_GET_SYSTEMINFO) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, vbExclamation + vbOKOnly, "KB Utilities - CSystemInfo::GetDisplayResolution()")
        End Try
    End Sub
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Property  : GetSystemDefaultLanguage
    ' Purpose   : Returns the name of the system default language.
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    Public Function GetSystemDefaultLanguage() As String
        
        Dim lngRetVal As Integer, strTemp As String
        Dim lngLocalID As Integer, lngLCType As Integer
        
        Try
            GetSystemDefaultLanguage = vbNullString
            lngLocalID = &H800                    'system default locale
            lngLCType = &H1001                    'string version
            ' Pre-filling the buffer with nulls guarantees that InStr finds a terminator after
            ' whatever text the API writes.
            strTemp = New String(vbNullChar, 256)
            ' GetLocaleInfo returns the number of characters written, including the terminator,
            ' and returns 0 on failure.
            lngRetVal = GetLocaleInfo(lngLocalID, lngLCType, strTemp, Len(strTemp))
            If lngRetVal = 0 Then
                'error is raised if there is is unable to locate the desired return value for
                'system default language
                Err.Raise(vbObjectError + gERRNUM_GET_LANGUAGE, "CSystemInfo::GetSystemDefaultLanguage()", _
                   GetResString(gERRNUM_GET_LANGUAGE))
            End If
            ' Only the text before the first null is returned. For example, if 8 characters are
            ' written, InStr finds the null at 8 and Left keeps 7.
            GetSystemDefaultLanguage = Left(strTemp, InStr(strTemp, vbNullChar) - 1)
        
        Catch ex As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = GetResString(gERRNUM_GET_SYSTEMINFO) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, vbExclamation + vbOKOnly, "KB Utilities - CSystemInfo::GetSystemDefaultLanguage()")
        End Try
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Property  : GetDriveType
    ' Purpose   : Returns a string containing the drive type given a drive letter
    '             or path.
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    Public Function GetDriveTypeForName(ByVal sDriveLetter As String) As String
        
        Dim lngRetVal As Integer
        
        Try
            'init vars
            GetDriveTypeForName = vbNullString
            ' GetDriveType expects a root path with a trailing backslash, such as "C:\". The
            ' result is matched against the DRIVE_ constants below.
            lngRetVal = GetDriveType(sDriveLetter)
            
            Select Case lngRetVal
                Case DRIVE_REMOVABLE        'The media can be removed from the drive.
                    GetDriveTypeForName = GetResString(gDESC_REMOVABLE_DRIVE)       '"removable"
                Case DRIVE_FIXED            'The media cannot be removed from the drive.
                    GetDriveTypeForName = GetResString(gDESC_FIXED_DRIVE)       '"fixed"
                Case DRIVE_REMOTE           'This is a network drive that has been connected to a drive letter.
                    GetDriveTypeForName = GetResString(gDESC_REMOTE_DRIVE)       '"remote"
                Case DRIVE_CDROM            'The drive is a CD-ROM drive.
                    GetDriveTypeForName = GetResString(gDESC_CDROM)       '"CD-ROM"
                Case DRIVE_RAMDISK          'The drive is a block of random access memory (RAM) that is formatted and accessed as if it were a hard drive.
                    GetDriveTypeForName = GetResString(gDESC_RAM)       '"RAMDisk"
                ' Any return value not listed above, including codes beyond the ones named here,
                ' maps to resource 6006.
                Case Else
                    'this means that the determination of the drive type is determined -
                    '1. DRIVE_UNKNOWN    'The drive type cannot be determined.
                    '2. DRIVE_NO_ROOT_DIR    'The root directory does not exist.
                    GetDriveTypeForName = GetResString(gDESC_NOT_DRIVE)
            End Select
            
        Catch ex As Exception
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = GetResString(gERRNUM_GET_SYSTEMINFO) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, vbExclamation + vbOKOnly, "KB Utilities - CSystemInfo::GetDriveType()")
        End Try
        
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Property  : FileVersion
    ' Purpose   : Returns the version of the given file, looked up in the client's
    '             Bin folder when only the file name is passed.
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    Public Function FileVersion(ByVal strFileName As String) As String
        
        ' The result is assigned only at the end of the Try block, so after a failure this
        ' function returns Nothing rather than an empty string.
        Try
            Dim FSO As Interop.Scripting.FileSystemObject
            Dim objHKLMKBuilder As KB_Utilities.CHKLMKBuilder
            Dim strPath As String
            Dim strReturn As String
            
            'return value
            strReturn = vbNullString

            FSO = New Interop.Scripting.FileSystemObject
            ' The name is first tested exactly as given. A file found relative to the current
            ' directory therefore wins over the copy in the client's Bin folder.
            If FSO.FileExists(strFileName) Then
                'we are relying on the user to pass in the full path
                strPath = strFileName
            Else
                objHKLMKBuilder = New KB_Utilities.CHKLMKBuilder
                strPath = objHKLMKBuilder.ClientPath
                ' As in the version getters, an empty ClientPath leaves a relative "Bin\" path.
                If Len(strPath) Then
                   strPath = AppendBackSlash(strPath)
                End If
                strPath = strPath & "Bin\" & strFileName  'all KB OCX' are stored in the Bin subfolder
            End If

            ' A file missing from both places is not an error. The function returns an empty
            ' string with no message.
            If FSO.FileExists(strPath) Then
                strReturn = FSO.GetFileVersion(strPath)
            End If   'else return a null

            'return value
            FileVersion = strReturn
            
        Catch ex As Exception
            ' Unlike the other handlers, this one builds the message from ex.Message and leaves
            ' gstrErrorMessage unchanged. The global therefore still holds the text from an
            ' earlier failure.
            glngErrorNumber = Err.Number
            gstrMsg = GetResString(gERRNUM_GET_SYSTEMINFO) & " " & CStr(glngErrorNumber)
            gstrMsg = gstrMsg & ": " & ex.Message
            MsgBox(gstrMsg, vbExclamation + vbOKOnly, "KB Utilities - CSystemInfo::FileVersion()")
        End Try
    End Function
    
End Class
