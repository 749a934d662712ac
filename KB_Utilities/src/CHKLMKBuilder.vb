''' <summary>
''' Reads and writes knowledge-base settings in the registry through CRegistry, most under
''' HKEY_LOCAL_MACHINE, with UseType and TreeKBLink under HKEY_CURRENT_USER. Each getter starts from
''' vbNullString. Each accessor catches any failure, stores the error number and description in
''' shared globals and shows a message box instead of letting it propagate, so a failed read returns
''' Nothing or whatever was assigned so far. ClientPath switches to a web address when the parent
''' value marks a web context. UseType falls back to GetInstallType, which classifies the
''' knowledge-base server path, and writes that result back.
''' </summary>
Public Class CHKLMKBuilder

    ''' <summary>
    ''' Construction runs Main first; if Main throws, the object is still created and the error is
    ''' only reported in a message box.
    ''' </summary>
    Sub New()
        Try
            Main()
        Catch ex As Exception
            ' In a Catch block, Err.Number and Err.Description are filled from the caught
            ' exception, so this block and the matching blocks below report the same failure that
            ' ex holds.
            glngErrorNumber = Err.Number
            gstrErrorMessage = Err.Description
            gstrMsg = glngErrorNumber
            gstrMsg = gstrMsg & ": " & gstrErrorMessage
            MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMBuilder::New()")
        End Try
    End Sub

	Property ClientPath() As String
		Get
			Try
				ClientPath = vbNullString
				Dim oReg As New CRegistry
				Dim webInfo As New cWebInfo
				' miParent is read from the class, not from the webInfo instance. Only the equal
				' case reads the registry; any other value builds the address from the web server
				' name, so a name "S" gives "S/KB_Client".
				If cWebInfo.miParent = mintWinParentValue Then
					ClientPath = oReg.vGetValueName(HKEY_LOCAL_MACHINE, gHKLM_KB_KEY, gHKLM_KB_CLIENTPATH_VALUENAME)
				Else
					ClientPath = webInfo.GetWebServerName & "/KB_Client"
					Exit Property
				End If
			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_GET_HKLM) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMKBuilder::Get ClientPath()")
			End Try
		End Get
		Set(ByVal Value As String)
			' The setter writes the HKEY_LOCAL_MACHINE value in both modes, so a value set while
			' the getter builds a web address is stored but not returned by it.
			Try
				Dim oReg As New CRegistry
				oReg.SetValueName(HKEY_LOCAL_MACHINE, gHKLM_KB_KEY, gHKLM_KB_CLIENTPATH_VALUENAME, Value)
			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_SET_HKLM) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMKBuilder::Let ClientPath()")
			End Try
		End Set
	End Property

	Property PDFPath() As String
		Get
			Try
				Dim xReg As CRegistry
				PDFPath = vbNullString
				xReg = New CRegistry
				' The value is returned exactly as read from the registry; this getter adds no
				' validation of the path.
				PDFPath = xReg.vGetValueName(HKEY_LOCAL_MACHINE, gHKLM_KB_KEY, gHKLM_KB_PDFPATH_VALUENAME)
			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_GET_HKLM) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMKBuilder::Get PDFPath()")
			End Try
		End Get
		Set(ByVal Value As String)
			Try
				Dim oReg As New CRegistry
				oReg.SetValueName(HKEY_LOCAL_MACHINE, gHKLM_KB_KEY, gHKLM_KB_PDFPATH_VALUENAME, Value)
			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_SET_HKLM) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMKBuilder::Let PDFPath()")
			End Try
		End Set
	End Property

	Property UseType() As String
		Get
			Try
				Dim xReg As CRegistry
				UseType = vbNullString
				xReg = New CRegistry
				' UseType lives under HKEY_CURRENT_USER, so each user can hold a different value
				' under the same key path that other properties use for machine settings.
				UseType = xReg.vGetValueName(HKEY_CURRENT_USER, gHKLM_KB_KEY, gHKLM_KB_USETYPE_VALUENAME)
				' With the VB = operator an empty string equals vbNullString, so both a missing
				' and an empty value trigger detection; the detected type is then stored so later
				' reads skip detection.
				If UseType = vbNullString Then
					UseType = GetInstallType()
					xReg.SetValueName(HKEY_CURRENT_USER, gHKLM_KB_KEY, gHKLM_KB_USETYPE_VALUENAME, UseType)
				End If
			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_GET_HKLM) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMKBuilder::Get UseType()")
			End Try
		End Get
		Set(ByVal Value As String)
			Try
				Dim oReg As New CRegistry
				' Writing here overrides what GetInstallType would detect, because the getter only
				' detects when the stored value is empty.
				oReg.SetValueName(HKEY_CURRENT_USER, gHKLM_KB_KEY, gHKLM_KB_USETYPE_VALUENAME, Value)
			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_SET_HKLM) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMKBuilder::Let UseType()")
			End Try
		End Set
	End Property

	Property Language() As String
		Get
			Try
				Language = vbNullString
				Dim xReg As New CRegistry
				' Read from the machine hive, so it is shared by all users, unlike UseType.
				Language = xReg.vGetValueName(HKEY_LOCAL_MACHINE, gHKLM_KB_KEY, gHKLM_KB_LANGUAGE_VALUENAME)
			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_GET_HKLM) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMKBuilder::Get Language()")
			End Try
		End Get
		Set(ByVal Value As String)
			Try
				Dim oReg As New CRegistry
				oReg.SetValueName(HKEY_LOCAL_MACHINE, gHKLM_KB_KEY, gHKLM_KB_LANGUAGE_VALUENAME, Value)
			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_SET_HKLM) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMKBuilder::Let Language()")
			End Try
		End Set
	End Property

	Property TreeKBLink() As String
		Get
			Try
				Dim xReg As CRegistry
				TreeKBLink = vbNullString
				xReg = New CRegistry
				' Stored per user; its error messages use the HKEY_CURRENT_USER resource strings,
				' while the other properties use the machine ones.
				TreeKBLink = xReg.vGetValueName(HKEY_CURRENT_USER, gHKLM_KB_KEY, gHKLM_KB_TREEKBLINK_VALUENAME)
			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_GET_HKCU) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMKBuilder::Get TreeKBLink()")
			End Try
		End Get
		Set(ByVal Value As String)
			Try
				Dim oReg As New CRegistry
				oReg.SetValueName(HKEY_CURRENT_USER, gHKLM_KB_KEY, gHKLM_KB_TREEKBLINK_VALUENAME, Value)
			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_SET_HKCU) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMKBuilder::Let Language()")
			End Try
		End Set
	End Property

	Property DefaultClientKey() As String
		Get
			Try
				Dim xReg As CRegistry
				DefaultClientKey = vbNullString
				xReg = New CRegistry
				' The four default key and password values live under gHKLM_KBAU_Key rather than
				' gHKLM_KB_KEY, with value names given as literals, so each getter and its setter
				' must use the same literal spelling.
				DefaultClientKey = xReg.vGetValueName(HKEY_LOCAL_MACHINE, gHKLM_KBAU_Key, "DefaultClientKey")
			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_GET_HKLM) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMKBuilder::Get DefaultClientKey()")
			End Try
		End Get
		Set(ByVal Value As String)
			Try
				Dim oReg As New CRegistry
				oReg.SetValueName(HKEY_LOCAL_MACHINE, gHKLM_KBAU_Key, "DefaultClientKey", Value)
			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_SET_HKLM) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMKBuilder::Let DefaultClientKey()")
			End Try
		End Set
	End Property

	Property DefaultAdminkey() As String
		Get
			Try
				Dim xReg As CRegistry
				DefaultAdminkey = vbNullString
				xReg = New CRegistry
				DefaultAdminkey = xReg.vGetValueName(HKEY_LOCAL_MACHINE, gHKLM_KBAU_Key, "DefaultAdminKey")
			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_GET_HKLM) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMKBuilder::Get DefaultAdminkey()")
			End Try
		End Get
		Set(ByVal Value As String)
			Try
				Dim oReg As New CRegistry
				oReg.SetValueName(HKEY_LOCAL_MACHINE, gHKLM_KBAU_Key, "DefaultAdminKey", Value)
			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_SET_HKLM) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMKBuilder::Let DefaultAdminkey()")
			End Try
		End Set
	End Property

	Property DefaultClientPassword() As String
		Get
			Try
				Dim xReg As CRegistry
				DefaultClientPassword = vbNullString
				xReg = New CRegistry
				DefaultClientPassword = xReg.vGetValueName(HKEY_LOCAL_MACHINE, gHKLM_KBAU_Key, "DefaultClientPassword")
			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_GET_HKLM) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMKBuilder::Get DefaultClientPassword()")
			End Try
		End Get
		Set(ByVal Value As String)
			Try
				Dim oReg As New CRegistry
				' The value is passed to the registry as given; this class applies no encoding to
				' it.
				oReg.SetValueName(HKEY_LOCAL_MACHINE, gHKLM_KBAU_Key, "DefaultClientPassword", Value)
			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_SET_HKLM) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMKBuilder::Let DefaultClientPassword()")
			End Try
		End Set
	End Property

	Property DefaultAdminPassword() As String
		Get
			Try
				Dim xReg As CRegistry
				DefaultAdminPassword = vbNullString
				xReg = New CRegistry
				DefaultAdminPassword = xReg.vGetValueName(HKEY_LOCAL_MACHINE, gHKLM_KBAU_Key, "DefaultAdminPassword")
			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_GET_HKLM) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMKBuilder::Get DefaultAdminPassword()")
			End Try
		End Get
		Set(ByVal Value As String)
			Try
				Dim oReg As New CRegistry
				oReg.SetValueName(HKEY_LOCAL_MACHINE, gHKLM_KBAU_Key, "DefaultAdminPassword", Value)
			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_SET_HKLM) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMKBuilder::Let DefaultAdminPassword()()")
			End Try
		End Set
	End Property

	''' <summary>
	''' Classifies the path returned by GetKBServer as "www", "Client", "Full", "CD" or "Bad". On
	''' failure it reports the error and returns Nothing, because no result was assigned.
	''' </summary>
	Function GetInstallType() As String
		Dim oSysInfo As CSystemInfo
		Dim xReg As CRegistry
		Try
			oSysInfo = New CSystemInfo
			xReg = New CRegistry
			' Trimming first keeps leading spaces from hiding a "\\" prefix or a drive letter.
			Dim sTemp As String = Trim(xReg.GetKBServer())
			Dim sTemp2 As String = Left(sTemp, 2) ' Check for a network drive..

			' "http:" or "https:" anywhere in the path, in any case, counts as a web install.
			If InStr(LCase(sTemp), "http:") <> 0 Or InStr(LCase(sTemp), "https:") <> 0 Then
				GetInstallType = "www"
			ElseIf sTemp2 = "\\" Then
				GetInstallType = "Client"
			Else
				Dim sTempInstallType As String
				' For a path like "D:\kb", the first two characters "D:" name the drive. The
				' returned description is compared with resource strings, so the match depends on
				' GetDriveTypeForName returning the same text that GetResString gives for these
				' IDs.
				sTempInstallType = oSysInfo.GetDriveTypeForName(sTemp2) ' Get the drive type for the drive name returned
				If sTempInstallType = GetResString(gDESC_FIXED_DRIVE) Then
					GetInstallType = "Full"
				ElseIf sTempInstallType = GetResString(gDESC_REMOTE_DRIVE) Then
					GetInstallType = "Client"
				ElseIf sTempInstallType = GetResString(gDESC_CDROM) Then
					GetInstallType = "CD"
				Else  'something wrong
					' Any description that matches none of the three above lands here, including
					' an empty one.
					GetInstallType = "Bad"
				End If
			End If

		Catch ex As Exception
			' Because the function keeps no default, a failure leaves the result as Nothing, which
			' the UseType getter then passes to SetValueName.
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			gstrMsg = GetResString(gERRNUM_GET_HKLM) & " " & glngErrorNumber
			gstrMsg = gstrMsg & ": " & gstrErrorMessage
			MsgBox(gstrMsg, MsgBoxStyle.Exclamation, "KB Utilities - CHKLMKBuilder::GetInstallType()")
		End Try
	End Function

End Class
