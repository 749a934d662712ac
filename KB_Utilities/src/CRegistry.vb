' Reads and writes the program's settings in the current-user and local-machine registry branches,
' with an integer constant choosing the branch. Reads go through vGetValueName, which fills a
' missing value from GetDefaultData and, in the current-user branch, writes that default back.
' Writes go through SetValueName, which creates a missing key and stores empty data as a single
' space. Server, locator, window geometry, install type and DPI helpers are built on these two.
' Most failures are recorded in the shared ResourceIds fields and shown in a message box rather
' than thrown; GetKeyName, GetDefaultData and checkWhetherKeyExist raise them instead.
Imports System.IO
Imports Microsoft.Win32


' The main class for interacting with registry.
' Late bound from other objects and apps to avoid error during upgrade


<System.Runtime.InteropServices.ProgIdAttribute("CRegistry_NET.CRegistry")> _
Public Class CRegistry

    '   //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '  / Constructor.   Initializes program.                                                                            //
    ' //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Sub New()
        ' Any exception from Utilities.Main is caught here, so creating the object never fails for
        ' the caller; the error only shows in a message box.
        Try

            Utilities.Main()
            ' NOTE: THERE IS NO RETURN VALUE
        Catch ex As System.Exception
            ' The number and description are kept in the shared ResourceIds fields, so other code
            ' can still read the last error after the box closes.
            ResourceIds.glngErrorNumber = Err.Number
            ResourceIds.gstrErrorMessage = Err.Description
            ' The integer is assigned to a string field first, so the message starts with the
            ' number, for example "5: description".
            ResourceIds.gstrMsg = ResourceIds.glngErrorNumber
            ResourceIds.gstrMsg = ResourceIds.gstrMsg & ": " & ResourceIds.gstrErrorMessage
            MsgBox(ResourceIds.gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CRegistry::New()")
        End Try
    End Sub

    '   //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '  / Method.    Get the key name w/ an integer, for Registry access.                                             //
    ' //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Function GetKeyName(ByVal vlngKey As Integer) As String
        ' Only the two known branch constants map to a name; any other integer yields an empty
        ' string rather than an error.
        Try
            Select Case vlngKey
                Case gHKEY_LOCAL_MACHINE
                    GetKeyName = gHKLM_NAME
                Case gHKEY_CURRENT_USER
                    GetKeyName = gHKCU_NAME
                Case Else
                    GetKeyName = ""
            End Select
        Catch
            ' Unlike the public methods, this re-raises the error with its own source name, so the
            ' caller must handle it.
            Err.Raise(Err.Number, "CRegistry::GetKeyName()", Err.Description)
        End Try
    End Function

    '   //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '  / Method.    Delete a key from the registry, given a key type given as an integer.                                            //
    ' //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Function bDeleteKey(ByVal vlngHKey As Integer, ByVal vsKeyPath As String) As Boolean
        ' HKEY_LOCAL_MACHINE deals with all workstations using software package throught out the company.
        ' HKEY_CURRENT_USER deals with the current workstation using the software, the default value.

        '-2147483646 = HKEY_LOCAL_MACHINE           ' Global
        '-2147483647 = HKEY_CURRENT_USER            ' Local

        Try

            ' An integer that matches neither constant skips both cases, deletes nothing and still
            ' falls through to return True.
            Select Case vlngHKey

                Case gHKEY_CURRENT_USER
                    ' DeleteSubKeyTree removes the key together with all of its subkeys and
                    ' values; a missing path throws and lands in the catch below.
                    Registry.CurrentUser.DeleteSubKeyTree(vsKeyPath)
                Case gHKEY_LOCAL_MACHINE
                    Registry.LocalMachine.DeleteSubKeyTree(vsKeyPath)
            End Select
            ' Reaching here means the delete call did not throw; failures leave through the catch,
            ' which returns False.
            bDeleteKey = True
            Exit Function
        Catch
            ResourceIds.glngErrorNumber = Err.Number
            ResourceIds.gstrErrorMessage = Err.Description
            ' The message joins a resource text for this operation with the error number and
            ' description, in the same shape as the other catch blocks.
            ResourceIds.gstrMsg = ResourceIds.GetResString(gERRNUM_DELETE_REG_KEY) & " " & ResourceIds.glngErrorNumber & ": " & ResourceIds.gstrErrorMessage
            MsgBox(ResourceIds.gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CRegistry::bDeleteKey()")
            bDeleteKey = False
            Exit Function
        End Try
    End Function

    '   //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '  / Method.    Delete a valuename from the registry, given a key type given as an integer.                                            //
    ' //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Function bDeleteValueName(ByVal vlngHKey As Integer, ByVal vsKeyPath As String, ByVal vsValueName As String) As Boolean
        ' HKEY_LOCAL_MACHINE deals with all workstations using software package throught out the company.
        ' HKEY_CURRENT_USER deals with the current workstation using the software, the default value.

        '-2147483646 = HKEY_LOCAL_MACHINE           ' Global
        '-2147483647 = HKEY_CURRENT_USER            ' Local

        Dim vSubKey As RegistryKey
        ' The key is opened writable because DeleteValue needs write access; a missing key yields
        ' Nothing instead of an exception.
        Try
            Select Case vlngHKey
                Case gHKEY_CURRENT_USER
                    vSubKey = Registry.CurrentUser.OpenSubKey(vsKeyPath, True)
                Case gHKEY_LOCAL_MACHINE
                    vSubKey = Registry.LocalMachine.OpenSubKey(vsKeyPath, True)
            End Select
            ' False is returned without an error when the key is missing or holds no values at
            ' all, so a False result does not always mean a failure.
            If Not vSubKey Is Nothing AndAlso vSubKey.GetValueNames.Length >= 1 Then
                ' DeleteValue with only a name throws when that value does not exist, so a name
                ' that is absent from a key with other values ends in the catch, not in the quiet
                ' False above.
                vSubKey.DeleteValue(vsValueName)
                vSubKey.Close()
                Return True
            Else
                Return False
            End If
        Catch
            ' The section exists, so we specifically want to return false
            ResourceIds.glngErrorNumber = Err.Number
            ' Control reaches here only through an exception, such as a missing value or lack of
            ' write access; the Finally block still runs afterward.
            ResourceIds.gstrErrorMessage = Err.Description
            ResourceIds.gstrMsg = ResourceIds.GetResString(gERRNUM_DELETE_REG_KEY_VALUE_NAME) & " " & ResourceIds.glngErrorNumber & ": " & ResourceIds.gstrErrorMessage
            MsgBox(ResourceIds.gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CRegistry::bDeleteValueName()")
            bDeleteValueName = False
            Exit Function
        Finally
            ' The key is closed here as well, so paths that leave early through Return or the
            ' catch do not keep the handle open.
            If Not vSubKey Is Nothing Then vSubKey.Close()
            vSubKey = Nothing
        End Try
    End Function


    '   //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '  / Method.    Get the valuename from the registry, given a key type given as an integer.                                            //
    ' //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Function vGetValueName(ByVal vlngKey As Integer, ByVal vsKeyPath As String, ByVal vsValueName As String) As Object
        ' HKEY_LOCAL_MACHINE deals with all workstations using software package throught out the company.
        ' HKEY_CURRENT_USER deals with the current workstation using the software, the default value.

        '-2147483646 = HKEY_LOCAL_MACHINE   ' Global
        '-2147483647 = HKEY_CURRENT_USER    ' local 

        'New functionality added to handle multiple user profiles.

        Dim vSubKey As RegistryKey
        ' Object lets the result be a string, an integer or Nothing, depending on what is stored
        ' or on what GetDefaultData supplies.
        Dim vValue As Object
        ' Unlike the machine branch, the current-user key is opened writable because a missing
        ' value may be written back.
        Try
            Select Case vlngKey
                Case gHKEY_CURRENT_USER
                    vSubKey = Registry.CurrentUser.OpenSubKey(vsKeyPath, True)
                Case gHKEY_LOCAL_MACHINE
                    vSubKey = Registry.LocalMachine.OpenSubKey(vsKeyPath, False)
            End Select

            ' Nothing here means the key path itself is missing, which the Else branch below
            ' handles.
            If Not vSubKey Is Nothing Then
                vValue = vSubKey.GetValue(vsValueName)
                If vValue Is Nothing Then
                    ' A missing value is seeded with its default and, in the current-user branch,
                    ' written back, so the first read also stores it. For example, the first read
                    ' of "Size" under the font key stores and returns 8. The machine branch is
                    ' opened read-only and keeps what it has.
                    vValue = GetDefaultData(vsKeyPath, vsValueName)
                    ' Len of Nothing is 0, so a value with no default becomes a single space;
                    ' SetValueName applies the same rule, so stored and returned values agree.
                    If Len(vValue) = 0 Then vValue = " "
                    If vlngKey = gHKEY_CURRENT_USER Then vSubKey.SetValue(vsValueName, vValue)
                End If
                ' The key is closed before returning; the Finally block only drops the reference.
                vSubKey.Close()
                Return vValue
            Else
                ' For a missing current-user key, SetValueName creates it and stores the default,
                ' so the next read finds it. For a missing machine key nothing is written and
                ' vValue is still Nothing, so the caller gets Nothing.
                If vlngKey = gHKEY_CURRENT_USER Then  ' if HKCU does not exist create the value with the default KB value
                    vValue = GetDefaultData(vsKeyPath, vsValueName)
                    If Len(vValue) = 0 Then vValue = " "
                    SetValueName(vlngKey, vsKeyPath, vsValueName, vValue)
                End If
                Return vValue
            End If
        Catch
            ResourceIds.glngErrorNumber = Err.Number
            ResourceIds.gstrErrorMessage = Err.Description
            ResourceIds.gstrMsg = ResourceIds.GetResString(gERRNUM_GET_VALUENAME) & " " & ResourceIds.glngErrorNumber & ": " & ResourceIds.gstrErrorMessage
            MsgBox(ResourceIds.gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CRegistry::vGetValueName()")
            ' Errors return Nothing, the same result as a missing machine key, so callers cannot
            ' tell the two apart from the result alone.
            vGetValueName = Nothing
            Exit Function
        Finally
            ' Only the reference is cleared here; each successful path has already closed the key.
            vSubKey = Nothing
        End Try
    End Function


    '   //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '  / Method.    Get the default value of this given key and valuename from the registry                                            //
    ' //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Private Function GetDefaultData(ByVal sKeyPath As String, ByVal sValueName As String) As Object
        ' The key path picks a group first, then the value name picks the default inside it. Any
        ' pair not listed, including names listed with Nothing, yields Nothing, which
        ' vGetValueName turns into a single space.
        Try
            Select Case sKeyPath
                Case Utilities.gHKCU_Option_Key
                    Select Case sValueName
                        Case gHKCU_OPTION_THEME_VALUENAME
                            ' Boolean defaults are stored as the strings "False" or "True", and
                            ' callers such as GetKBServer compare them as text.
                            GetDefaultData = "False"
                        Case gHKCU_FRAME_SIZE_VALUENAME
                            GetDefaultData = gHKCU_FRAME_SIZE_DEFAULT
                        Case Else
                            GetDefaultData = Nothing
                    End Select
                Case Utilities.gHKCU_BgColor_Key
                    Select Case sValueName
                        Case gHKCU_BGCOLOR_COLOR_VALUENAME
                            GetDefaultData = gHKCU_BGCOLOR_DEFAULT
                        Case Else
                            GetDefaultData = Nothing
                    End Select
                Case Utilities.gHKCU_Font_Key
                    Select Case sValueName
                        Case gHKCU_FONT_TYPE_VALUENAME
                            GetDefaultData = gHKCU_FONT_TYPE_DEFAULT
                        Case gHKCU_FONT_SIZE_VALUENAME
                            GetDefaultData = gHKCU_FONT_SIZE_DEFAULT
                        Case gHKCU_FONT_COLOR_VALUENAME
                            GetDefaultData = gHKCU_FONT_COLOR_DEFAULT
                        Case gHKCU_FONT_STYLE_VALUENAME
                            GetDefaultData = gHKCU_FONT_STYLE_DEFAULT  ' no font style
                        Case Else
                            GetDefaultData = Nothing
                    End Select
                Case Utilities.gHKCU_Search_Key
                    Select Case sValueName
                        Case gHKCU_SEARCH_HIDEKB_VALUENAME
                            GetDefaultData = Nothing
                        ' These three search flags and the next three below all default to the
                        ' string "False".
                        Case gHKCU_SEARCH_INANYORDER_VALUENAME, gHKCU_SEARCH_SHOWADVANCED_VALUENAME, gHKCU_SEARCH_MATCHCASE_VALUENAME
                            GetDefaultData = "False"
                        Case gHKCU_SEARCH_ANYPART_VALUENAME, gHKCU_SEARCH_FUZZYSEARCH_VALUENAME, gHKCU_SEARCH_BYRELEASE_VALUENAME
                            GetDefaultData = "False"
                        Case gHKCU_SEARCH_KEYWORDINDEXGRID_VALUENAME
                            GetDefaultData = "False"
                        Case gHKCU_SEARCH_RESULTGRID_VALUENAME
                            ' Of the listed search flags, only this one defaults to "True".
                            GetDefaultData = "True"
                        Case gHKCU_SEARCH_FUZZYLEVEL_VALUENAME
                            GetDefaultData = gHKCU_SEARCH_FUZZYLEVEL_DEFAULT
                        Case gHKCU_SEARCH_HIGHLIGHT_VALUENAME
                            GetDefaultData = Utilities.gHKCU_SEARCH_HIGHLIGHT_DEFAULT
                        Case gHKCU_SEARCH_MULTIWORD_VALUENAME
                            GetDefaultData = gHKCU_SEARCH_MULTIWORD_DEFAULT
                        ' Both column-width names share one default value.
                        Case gHKCU_SEARCH_HIT_COLUMN_WIDTH, gHKCU_SEARCH_HIT_COUNT_COLUMN_WIDTH
                            GetDefaultData = gHKCU_SEARCH_HIT_DEFAULT
                        Case gHKCU_SEARCH_SEARCH_RESULT_LENGTH
                            GetDefaultData = gHKCU_SEARCH_SEARCH_RESULT_LENGTH_DEFAULT
                        Case Else
                            GetDefaultData = Nothing
                    End Select
                Case Utilities.gHK_Server_Key
                    Select Case sValueName
                        ' UNC and server name have no default, so a fresh read stores a single
                        ' space; GetKBServer trims that space away, and an empty UNC then means
                        ' the server string is used alone.
                        Case gHK_SERVER_UNC_VALUENAME, gHK_SERVER_SERVER_VALUENAME
                            GetDefaultData = Nothing
                        Case gHK_SERVER_USERSERVER_VALUENAME
                            ' A missing user-server flag reads as "False", so GetKBServer uses the
                            ' machine-branch server until SetKBServer stores "True".
                            GetDefaultData = "False"
                        Case Else
                            GetDefaultData = Nothing
                    End Select
                Case Utilities.gHKCU_Favorites_Key
                    Select Case sValueName
                        ' Every favorites name, whether listed or not, returns Nothing.
                        Case gHKCU_FAVORITES_ICONS_VALUENAME, gHKCU_FAVORITES_FAVORITE_VALUENAME, gHKCU_FAVORITES_LOCATION_VALUENAME
                            GetDefaultData = Nothing
                        Case Else
                            GetDefaultData = Nothing

                    End Select
                Case Utilities.gHKCU_Content_Key
                    Select Case sValueName
                        Case gHKCU_CONTENT_HIDEKB_VALUENAME, gHKCU_CONTENT_HIDETOPIC_VALUENAME
                            GetDefaultData = Nothing
                        Case gHKCU_CONTENT_HIDEICONS_VALUENAME, gHKCU_CONTENT_HIDEFAVORITES_VALUENAME
                            ' Hide-icons and hide-favorites default to "False", while hide-KB and
                            ' hide-topic have no default.
                            GetDefaultData = "False"
                        Case Else
                            GetDefaultData = Nothing
                    End Select
                Case Else
                    GetDefaultData = Nothing
            End Select
        Catch
            ' The error is raised again to vGetValueName, whose own catch shows the message and
            ' returns Nothing.
            Err.Raise(Err.Number, "CRegistry::GetDefaultData", Err.Description)
        End Try
    End Function


    '   //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '  / Method.    Set the valuename from the registry, given a key type given as an integer.                                            //
    ' //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Sub SetValueName(ByVal vlngHKey As Integer, ByVal vsKeyPath As String, ByVal vsKeyName As String, ByVal vvarValueData As Object)
        ' HKEY_LOCAL_MACHINE deals with all workstations using software package throught out the company.
        ' HKEY_CURRENT_USER deals with the current workstation using the software, the default value.

        '-2147483646 = HKEY_LOCAL_MACHINE           ' Global
        '-2147483647 = HKEY_CURRENT_USER            ' Local

        Dim SubKey As RegistryKey
        ' A missing key yields Nothing here rather than an exception, which the Else branch below
        ' handles by creating it.
        Try
            'Need to check if the key is null since the function strips spaces
            Select Case vlngHKey
                Case gHKEY_CURRENT_USER
                    SubKey = Registry.CurrentUser.OpenSubKey(vsKeyPath, True)
                Case gHKEY_LOCAL_MACHINE
                    SubKey = Registry.LocalMachine.OpenSubKey(vsKeyPath, True)
            End Select
            ' Len of Nothing or of an empty string is 0, so both are stored as a single space;
            ' readers that Trim the value see it as empty again.
            If Len(vvarValueData) = 0 Then vvarValueData = " "
            If Not SubKey Is Nothing Then
                ' SetValue picks the registry type from the data type, so integers such as the
                ' window geometry are stored as numbers and strings as text.
                SubKey.SetValue(vsKeyName, vvarValueData)
                SubKey.Close()
            Else
                If vlngHKey = gHKEY_CURRENT_USER Then
                    ' CreateSubKey builds every missing key along the path, so writing to a key
                    ' that does not exist yet succeeds in one call.
                    SubKey = Registry.CurrentUser.CreateSubKey(vsKeyPath)
                ElseIf vlngHKey = gHKEY_LOCAL_MACHINE Then
                    SubKey = Registry.LocalMachine.CreateSubKey(vsKeyPath)
                End If
                ' With a branch integer that matches neither constant, SubKey is still Nothing
                ' here; the call throws and the catch shows the message.
                SubKey.SetValue(vsKeyName, vvarValueData)
                SubKey.Close()
            End If
        Catch
            ' Errors are shown but not rethrown, so callers such as SetPSTLocator and SetKBServer
            ' keep running as if the write had succeeded.
            ResourceIds.glngErrorNumber = Err.Number
            ResourceIds.gstrErrorMessage = Err.Description
            ResourceIds.gstrMsg = ResourceIds.GetResString(gERRNUM_SET_VALUENAME) & " " & ResourceIds.glngErrorNumber & ": " & ResourceIds.gstrErrorMessage
            MsgBox(ResourceIds.gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CRegistry::SetValueName()")
        Finally
            ' Both paths have already closed the key, so this only drops the reference.
            SubKey = Nothing
        End Try
    End Sub

    '   //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '   / Method.    Get the PST Locator info from the registry.                                                      //
    '   //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Function sGetPSTLocator() As String
        ' The locator path is read from the machine branch only when the parent mode equals
        ' mintWinParentValue; in any other mode a fixed path string is returned.
        Try
            Dim sPath As String
            If cWebInfo.miParent = mintWinParentValue Then
                ' Convert.ToString turns a Nothing result, such as a missing machine key, into an
                ' empty string, so the check below catches it.
                sPath = Convert.ToString(vGetValueName(gHKEY_LOCAL_MACHINE, gPSTLOCATER_KEY, gPSTLOCATER_VALUENAME))
            Else
                sPath = "Software\Honeywell\"
            End If
            ' In VB an empty string equals vbNullString, so a missing key triggers this message;
            ' the empty string is still returned after it.
            If sPath = vbNullString Then
                ResourceIds.gstrMsg = ResourceIds.GetResString(gERRNUM_GET_PST_LOCATER)
                MsgBox(ResourceIds.gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CRegistry::sGetPSTLocator()")
            End If
            Return sPath

        Catch
            ResourceIds.glngErrorNumber = Err.Number
            ResourceIds.gstrErrorMessage = Err.Description
            ResourceIds.gstrMsg = ResourceIds.GetResString(gERRNUM_GET_VALUENAME) & " " & ResourceIds.glngErrorNumber & ": " & ResourceIds.gstrErrorMessage
            MsgBox(ResourceIds.gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CRegistry::sGetPSTLocator()")
            Return Nothing
        End Try
    End Function


    '   //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '  / Method.    Set the PST Path in the registry.                                                                   //
    ' //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Function SetPSTLocator(ByVal sNewData As String) As Boolean
        ' Outside the mintWinParentValue mode nothing is written, yet True is still returned.
        Try
            If cWebInfo.miParent = mintWinParentValue Then
                ' SetValueName handles its own errors and does not rethrow, so a failed write also
                ' ends in the True below.
                SetValueName(gHKEY_LOCAL_MACHINE, gPSTLOCATER_KEY, gPSTLOCATER_VALUENAME, sNewData)
            End If
            Return True
        Catch
            ResourceIds.glngErrorNumber = Err.Number
            ResourceIds.gstrErrorMessage = Err.Description
            ResourceIds.gstrMsg = ResourceIds.GetResString(gERRNUM_SET_VALUENAME) & " " & ResourceIds.glngErrorNumber & ": " & ResourceIds.gstrErrorMessage
            MsgBox(ResourceIds.gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CRegistry::SetPSTLocator()")
            SetPSTLocator = False
        End Try
    End Function


    '  //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    ' / Method.    obtain the current KB Server in the registry, does not appending a backslash to the UNC.            //
    '//////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Function GetKBServer() As String
        ' In the mintWinParentValue mode the stored user-server flag decides which branch supplies
        ' the UNC and server name; in any other mode the address is built from the web server
        ' name.
        Try
            ' The instance is used only in the Else branch, for GetWebServerName.
            Dim vWebInfo As New cWebInfo
            Dim sServer As String
            If cWebInfo.miParent = mintWinParentValue Then
                Dim sUsrSrv As String
                ' The flag is compared as the exact text "True", as written by SetKBServer; a
                ' missing flag is seeded as "False" by the first read.
                sUsrSrv = CStr(vGetValueName(gHKEY_CURRENT_USER, Utilities.gHK_Server_Key, gHK_SERVER_USERSERVER_VALUENAME))
                Dim sUNC As String
                If sUsrSrv = "True" Then
                    sUNC = CStr(vGetValueName(gHKEY_CURRENT_USER, Utilities.gHK_Server_Key, gHK_SERVER_UNC_VALUENAME))
                    sServer = CStr(vGetValueName(gHKEY_CURRENT_USER, Utilities.gHK_Server_Key, gHK_SERVER_SERVER_VALUENAME))
                Else
                    sUNC = CStr(vGetValueName(gHKEY_LOCAL_MACHINE, Utilities.gHK_Server_Key, gHK_SERVER_UNC_VALUENAME))
                    sServer = CStr(vGetValueName(gHKEY_LOCAL_MACHINE, Utilities.gHK_Server_Key, gHK_SERVER_SERVER_VALUENAME))
                End If
                ' A stored single space trims to empty, so a server without a UNC prefix comes
                ' back alone. Example: UNC "\\SRV\KBDocs\" and server "Site" give
                ' "\\SRV\KBDocs\Site", the string SetKBServer split apart.
                If Len(Trim(sUNC)) = 0 Then
                    Return Trim(sServer)
                Else
                    Return Trim(sUNC) & Trim(sServer)
                End If
            Else
                ' sServer is set to Nothing right before the test, so this branch always goes on
                ' to build the name from the web server.
                sServer = Nothing
                If Not sServer = vbNullString Then
                    Return (sServer)
                Else
                    sServer = vWebInfo.GetWebServerName()
                    ' Forward slash and KBDocs are added to the web server name, for example
                    ' "host" becomes "host/KBDocs".
                    sServer = sServer & "/KBDocs"
                    Return (sServer)
                End If
            End If
        Catch
            ResourceIds.glngErrorNumber = Err.Number
            ResourceIds.gstrErrorMessage = Err.Description
            ResourceIds.gstrMsg = ResourceIds.GetResString(gERRNUM_GET_VALUENAME) & " " & ResourceIds.glngErrorNumber & ": " & ResourceIds.gstrErrorMessage
            MsgBox(ResourceIds.gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CRegistry::GetKBServer()")
            ' A Nothing result means the lookup failed and the message has already been shown.
            Return Nothing
        End Try
    End Function


    '   //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '  / Method.    sets the current KB Server in the registry, splitting it into UNC and server name.                 //
    ' //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Sub SetKBServer(sKBServer As String, bUserServer As Boolean)
        ' The input is split into a UNC prefix ending in a backslash and the rest, so that
        ' GetKBServer can join them again by plain concatenation.
        Try
            Dim iLoop As Integer
            Dim iSlash As Integer
            Dim iSlash1 As Integer
            ' The search starts at position 3 so the two leading backslashes are skipped.
            iSlash1 = 3

            'Need to check if the key is null since the function strips spaces
            Dim sUrl As String
            sUrl = sKBServer

            'parse the URL into UNC and Server Name
            Dim sUNC As String = Nothing
            ' Input without a leading double backslash is stored whole as the server name, with an
            ' empty UNC that SetValueName stores as a single space.
            If Left(sKBServer, 2) = "\\" Then
                'The UNC portion is expecting '\\SERVERNAME\KBDocs'

                'The loop will set iSlash to the 3rd backslash in sUrl (ignore the first two at the beginning)
                For iLoop = 1 To 2
                    ' Trace for "\\SRV\KBDocs\Site": the first pass finds the backslash at 6 and
                    ' the second the one at 13. With only two backslashes after the first two
                    ' characters, as in "\\SRV\KBDocs", the second search returns 0, so the UNC is
                    ' empty and the whole string becomes the server name.
                    iSlash = InStr(iSlash1, sKBServer, "\", CompareMethod.Binary)
                    iSlash1 = iSlash + 1
                Next iLoop
                ' With iSlash = 13 this gives UNC "\\SRV\KBDocs\" and, from the remaining 4
                ' characters, server "Site".
                sUNC = Left(sKBServer, iSlash)
                sUrl = Right(sKBServer, Len(sKBServer) - iSlash)
            Else
                sUrl = sKBServer
            End If

            ' The flag is always written to the current-user branch, even when the UNC and server
            ' go to the machine branch. This keeps GetKBServer reading from the branch that was
            ' written last.
            If bUserServer Then
                SetValueName(gHKEY_CURRENT_USER, Utilities.gHK_Server_Key, gHK_SERVER_UNC_VALUENAME, sUNC)
                SetValueName(gHKEY_CURRENT_USER, Utilities.gHK_Server_Key, gHK_SERVER_SERVER_VALUENAME, sUrl)
                SetValueName(gHKEY_CURRENT_USER, Utilities.gHK_Server_Key, gHK_SERVER_USERSERVER_VALUENAME, "True")
            Else
                ' Writing to the machine branch needs write access there; a failure is shown by
                ' SetValueName and the remaining calls still run.
                SetValueName(gHKEY_LOCAL_MACHINE, Utilities.gHK_Server_Key, gHK_SERVER_UNC_VALUENAME, sUNC)
                SetValueName(gHKEY_LOCAL_MACHINE, Utilities.gHK_Server_Key, gHK_SERVER_SERVER_VALUENAME, sUrl)
                SetValueName(gHKEY_CURRENT_USER, Utilities.gHK_Server_Key, gHK_SERVER_USERSERVER_VALUENAME, "False")
            End If

        Catch
            ' Only errors from the parsing above reach this catch, because SetValueName handles
            ' its own.
            ResourceIds.glngErrorNumber = Err.Number
            ResourceIds.gstrErrorMessage = Err.Description
            ResourceIds.gstrMsg = ResourceIds.GetResString(gERRNUM_SET_VALUENAME) & " " & ResourceIds.glngErrorNumber & ": " & ResourceIds.gstrErrorMessage
            MsgBox(ResourceIds.gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CRegistry::SetKBServer()")
        End Try
    End Sub

    '   //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '  / Method.    obtain the current KB Server saved in the HKLM registry branch.                                    //
    ' //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Function GetKBDefaultServer() As String
        ' This always reads the machine branch and ignores the user-server flag, unlike
        ' GetKBServer.
        Try
            Dim sUNC As String
            ' A missing machine key returns Nothing, which Convert.ToString turns into an empty
            ' string.
            sUNC = Convert.ToString(vGetValueName(gHKEY_LOCAL_MACHINE, Utilities.gHK_Server_Key, gHK_SERVER_UNC_VALUENAME))
            Dim sServer As String
            sServer = Convert.ToString(vGetValueName(gHKEY_LOCAL_MACHINE, Utilities.gHK_Server_Key, gHK_SERVER_SERVER_VALUENAME))
            ' This passes the UNC through Utilities.AppendBackSlash before joining, a step
            ' GetHKLMKBServer does not take.
            Utilities.AppendBackSlash(sUNC)
            ' An empty or single-space UNC returns only the trimmed server name.
            If Len(Trim(sUNC)) = 0 Then
                Return Trim(sServer)
            Else
                Return Trim(sUNC & sServer)
            End If

        Catch
            ' No value is returned on this path, so a String function gives Nothing after the
            ' message.
            ResourceIds.glngErrorNumber = Err.Number
            ResourceIds.gstrErrorMessage = Err.Description
            ResourceIds.gstrMsg = ResourceIds.GetResString(gERRNUM_GET_VALUENAME) & " " & ResourceIds.glngErrorNumber & ": " & ResourceIds.gstrErrorMessage
            MsgBox(ResourceIds.gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CRegistry::GetKBDefaultServer()")
        End Try
    End Function

    '   //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '  / Method.    check whether the key exists in the registry or not                                                //
    ' //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Function checkWhetherKeyExist(ByVal vlngKey As Integer, ByVal vsKeyPath As String) As Boolean
        ' Both branches are opened read-only, since only whether the key exists matters here.
        Dim vSubKey As RegistryKey
        ' An integer that matches neither constant leaves vSubKey as Nothing, so the result is
        ' False.
        Try
            Select Case vlngKey
                Case gHKEY_CURRENT_USER
                    vSubKey = Registry.CurrentUser.OpenSubKey(vsKeyPath, False)
                Case gHKEY_LOCAL_MACHINE
                    vSubKey = Registry.LocalMachine.OpenSubKey(vsKeyPath, False)
            End Select
            If Not vSubKey Is Nothing Then
                ' The key is closed right away because only its existence is reported.
                vSubKey.Close()
                Return True
            Else
                Return False
            End If
        Catch
            ' Errors are raised again to the caller instead of being shown here.
            Err.Raise(Err.Number, "CRegistry::checkWhetherKeyExist()", Err.Description)
        End Try
    End Function

    '   //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '  / Method.    obtain the current KB Server saved in the HKLM registry branch                                     //
    ' //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Function GetHKLMKBServer() As String
        ' Same as GetKBDefaultServer, except that the UNC is trimmed and joined without the
        ' backslash step.
        Try
            Dim sUNC As String
            sUNC = Convert.ToString(vGetValueName(gHKEY_LOCAL_MACHINE, Utilities.gHK_Server_Key, gHK_SERVER_UNC_VALUENAME))
            Dim sServer As String
            sServer = Convert.ToString(vGetValueName(gHKEY_LOCAL_MACHINE, Utilities.gHK_Server_Key, gHK_SERVER_SERVER_VALUENAME))
            ' A blank UNC, stored as a single space, returns the trimmed server name alone.
            If Len(Trim(sUNC)) = 0 Then
                Return Trim(sServer)
            Else
                Return Trim(sUNC) & Trim(sServer)
            End If
        Catch
            ' The catch has no Return, so the result after the message is Nothing.
            ResourceIds.glngErrorNumber = Err.Number
            ResourceIds.gstrErrorMessage = Err.Description
            ResourceIds.gstrMsg = ResourceIds.GetResString(gERRNUM_GET_VALUENAME) & " " & ResourceIds.glngErrorNumber & ": " & ResourceIds.gstrErrorMessage
            MsgBox(ResourceIds.gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CRegistry::GetHKLMKBServer()")
        End Try
    End Function

    '   //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '  / Property.  Get or set the start-up form size and coordinates in the HKCU registry branch.
    '//////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '
    '   //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '  / Structure Definitions.                                                                                         //
    ' //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Structure FormSizeLocation
        ''' <summary>
        ''' Width, height and top-left X and Y of the start-up window, each stored as its own value
        ''' under the same key.
        ''' </summary>
        Dim iWidth As Integer
        Dim iHeight As Integer
        Dim iXCoordinate As Integer
        Dim iYCoordinate As Integer
    End Structure

    '   //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '  / Method.                                                                                                        //
    ' //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    Public Property GetStartAppFormSizeLocation() As FormSizeLocation
        Get
            ' A failure leaves through the catch without a Return, so the getter then yields the
            ' zeroed structure.
            Try
                ' Initialize struct to 0's.
                Dim tFormSize, tEmptyFormSize As FormSizeLocation
                ' Copying the never-assigned structure sets all four fields to 0 before they are
                ' read.
                tFormSize = tEmptyFormSize


                ' IMPORTANT NOTE: sFormSizeLoc reflects the window NORMAL coordinates/dimensions, MINIMUM on or offscreen 
                ' maximized/minimized coordinates will be -31999.  

                tFormSize.iWidth = Val(vGetValueName(gHKEY_CURRENT_USER, Utilities.gHKLM_KB_KEY, gHKCU_KB_FORM_WIDTH))
                ' Each read goes through vGetValueName, so a missing value is stored and returned
                ' as a single space unless GetDefaultData has a default for it, and Val turns that
                ' space into 0.
                tFormSize.iHeight = Val(vGetValueName(gHKEY_CURRENT_USER, Utilities.gHKLM_KB_KEY, gHKCU_KB_FORM_HEIGHT))
                tFormSize.iXCoordinate = Val(vGetValueName(gHKEY_CURRENT_USER, Utilities.gHKLM_KB_KEY, gHKCU_KB_FORM_XCOORDINATE))
                tFormSize.iYCoordinate = Val(vGetValueName(gHKEY_CURRENT_USER, Utilities.gHKLM_KB_KEY, gHKCU_KB_FORM_YCOORDINATE))
                Return tFormSize

            Catch ex As System.Exception
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End Try
        End Get

        Set(ByVal Value As FormSizeLocation)
            ' Each field is written separately; SetValueName shows and swallows its own errors, so
            ' a failed width still lets the other three be written.
            Try
                ' Set Width...
                SetValueName(gHKEY_CURRENT_USER, Utilities.gHKLM_KB_KEY, gHKCU_KB_FORM_WIDTH, Value.iWidth)
                ' Set Height...
                SetValueName(gHKEY_CURRENT_USER, Utilities.gHKLM_KB_KEY, gHKCU_KB_FORM_HEIGHT, Value.iHeight)
                ' Set Xcoordinate...
                SetValueName(gHKEY_CURRENT_USER, Utilities.gHKLM_KB_KEY, gHKCU_KB_FORM_XCOORDINATE, Value.iXCoordinate)
                ' Set YCoordinate...
                SetValueName(gHKEY_CURRENT_USER, Utilities.gHKLM_KB_KEY, gHKCU_KB_FORM_YCOORDINATE, Value.iYCoordinate)
            Catch ex As System.Exception
                MsgBox(ex.Message, MsgBoxStyle.OkOnly, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End Try
        End Set
    End Property


    '   //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '  / Method.    Get the developer install type value from HKLM. This will be used in the developers
    '             "Publishing" in KB navigtor so that they will only be able to publish to back office
    '             if is server installed..this will be 0, 1 and 2;
    ' /
    '//////////////////////////////////////////////////////////////////////////////////////////////////////////////////

    Public Function getDeveloperInstallType() As Integer
        ' The result is whatever number Val makes of the stored text, with 0 when nothing usable
        ' is stored.
        Try

            Dim intInstallType As Integer = 0 ' needed to change the DeveloperInstall type 
            Dim oReg As KB_Utilities.CRegistry
            oReg = New KB_Utilities.CRegistry
            ' A missing machine key returns Nothing, and a missing value under an existing key
            ' comes back as a single space, unless GetDefaultData has a default for that name. Val
            ' turns the space into 0.
            intInstallType = Val(vGetValueName(gHKEY_LOCAL_MACHINE, Utilities.gHK_Server_Key, "MinVersion"))
            Return intInstallType

        Catch ex As System.Exception
            ' After the message the function returns the Integer default, 0.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "KB_Utilities - getDeveloperInstallType:: CRegistry.cls")
        End Try

    End Function

    '   //////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '  / Method.    set the key in the regsitry so that acrobat kill will not prompt the user while closing any adobe document
    '             downloaded for viewing /editing.. this will be set in HKCU.
    '//////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    '
    Public Sub setAdobeKey()
        ' Only a stored 0 is changed to 1, so a value already set to another number is kept.
        Try
            Dim intKillWithoutPrompt As Integer

            Dim oReg As KB_Utilities.CRegistry
            oReg = New KB_Utilities.CRegistry

            ' On a first run the missing value is seeded as a single space and read as 0, which
            ' causes the write of 1 below.
            intKillWithoutPrompt = Val(vGetValueName(gHKEY_CURRENT_USER, gADOBE_AVALERT, gIEXITWITHEXTERNALDOCSOPEN))
            If (intKillWithoutPrompt = 0) Then
                ' Passing the Integer 1 stores a numeric value, replacing the single space written
                ' by the read above.
                SetValueName(gHKEY_CURRENT_USER, gADOBE_AVALERT, gIEXITWITHEXTERNALDOCSOPEN, 1)
            End If

        Catch ex As System.Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reads the stored screen DPI from the machine branch and falls back to 96 when it is missing
    ''' or cannot be read.
    ''' </summary>
    Public Function GetCurrentDPIValue() As Integer
        ' Declared outside the Try so that the catch can set the fallback.
        Dim pixels As Integer
        Try
            ' Assigning the Object result to an Integer converts it implicitly; a blank string
            ' from an existing key with no LogPixels value fails to convert and goes to the catch.
            pixels = vGetValueName(gHKEY_LOCAL_MACHINE, "SOFTWARE\Microsoft\Windows NT\CurrentVersion\FontDPI", "LogPixels")
            ' A missing FontDPI key reads as Nothing, which is 0 here.
            If pixels = 0 Then pixels = 96
            ' Any stored non-zero number is returned as it is.
            Return pixels
        Catch ex As Exception
            ' Every error in the read or the conversion gives the same 96 as a missing key.
            pixels = 96 ' Default DPI value
            Return pixels
        End Try
    End Function

End Class
