' Opens the knowledge base help in a browser window, either as a general launch or aimed at a
' specific category and topic. Launch, Help and QN get their start page from GetHTMLFilePath,
' which tries to build a local copy of the server's index page through CreateLocalFile and
' otherwise falls back to the server page. The target tab and topic are not passed on the command
' line; they are written into HKCU registry values through DynCall and DynCallInfo before the
' browser starts or an existing KB window is brought forward. QN and catFullLinktoNewFillLink
' expand a two-part "@kb@" link into a full QuickNav chain, using the newest KB from GetLatestKB
' and that KB's QuickNav_TOC.xml. Public entry points mostly report failures in a message box,
' while GetHTMLFilePath, GetLatestKB and the window helpers re-raise with their own source text.
Imports KB_Resource.ResourceIds

Public Class CDynHelp
	''' <summary>
	''' Runs Utilities.Main() when the object is created; a failure there is only shown in a message
	''' box, so the object is still constructed.
	''' </summary>
	Public Sub New()
		Try

			Utilities.Main()

		Catch ex As Exception
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			gstrMsg = glngErrorNumber
			gstrMsg = gstrMsg & ": " & gstrErrorMessage
			MsgBox(gstrMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "KB Utilities - CDynHelp::New()")
		End Try
	End Sub

	''' <summary>
	''' Returns the local index page when CreateLocalFile reports valid frames and a non-empty path,
	''' and otherwise returns the server page, for example server "C:\KB" gives
	''' "C:\KB\Docs\index.htm".
	''' </summary>
	Private Function GetHTMLFilePath() As String
		Dim blnValid As Boolean
		Dim strPath As String

		Try
			GetHTMLFilePath = vbNullString

			Dim objReg As New CRegistry
			Dim strServerPath As String = objReg.GetKBServer()
			strServerPath = AppendBackSlash(strServerPath) & "Docs"

			Dim strServerIndexHtmlFile As String
			strServerIndexHtmlFile = strServerPath & "\index.htm"

			' blnValid is set ByRef by CreateLocalFile and stays False when the server page lacks
			' the expected frame lines.
			strPath = CreateLocalFile(strServerPath, strServerIndexHtmlFile, blnValid)
			GetHTMLFilePath = strPath
			If blnValid Then
				If Len(strPath) = 0 Then
					GetHTMLFilePath = strServerIndexHtmlFile
				End If
			Else
				GetHTMLFilePath = strServerIndexHtmlFile
			End If

		Catch ex As Exception
			' Re-raises with this method's name as source but keeps the original error number and
			' text, so callers such as Launch and Help show them in their own message.
			Err.Raise(Err.Number, "KB_Utilities - CDynHelp::GetHTMLFilePath()", Err.Description)
		End Try
	End Function

	''' <summary>
	''' Reads the server index page, finds its frameset line and the two frame lines, rewrites them
	''' with absolute server paths and the configured frame width, and writes the result as
	''' index.htm in a KB folder under the all-users path. rblnIsValid becomes True only after all
	''' three lines have been found.
	''' </summary>
	Public Function CreateLocalFile(ByVal sServerPath As String, ByVal sSourceIndexHtmlFile As String, ByRef rblnIsValid As Boolean) As String
		Try
			rblnIsValid = False
			CreateLocalFile = vbNullString

			Dim lngFrameSize As Integer
			Dim objOptions As New COptions
			Dim objSystemInfo As New CSystemInfo
			Dim strAllUsersPath As String = objSystemInfo.AllUsersPath
			lngFrameSize = objOptions.FrameSize
			' The left frame is at least 309 wide, so a FrameSize of 200 still produces
			' cols=309,*.
			If lngFrameSize < 309 Then lngFrameSize = 309

			'Get the All Users folder path
			strAllUsersPath = Left(strAllUsersPath, Len(strAllUsersPath) - 5)
			' The statement above drops the last five characters of the all-users path before
			' "KB\" is appended.
			strAllUsersPath = AppendBackSlash(strAllUsersPath) & "KB" & "\"
			sServerPath = AppendBackSlash(sServerPath)

			Dim objFS As New Interop.Scripting.FileSystemObject
			Dim objWebInfo As New cWebInfo
			' The folder is created only if missing; if CreateFolder fails, the catch below
			' returns the server page instead.
			If Not objWebInfo.CheckFolderExists(strAllUsersPath) Then
				objFS.CreateFolder(strAllUsersPath)
			End If

			Dim sLocalIndexHtmlFile As String
			sLocalIndexHtmlFile = strAllUsersPath & "index.htm"

			'Read Index.html file from the server and then create the frame struction to point
			'to the files in the Local path
			Dim sIndexHtmlFileContent As String
			Dim sIndexHtmlFile As Interop.Scripting.TextStream
			sIndexHtmlFile = objFS.OpenTextFile(sSourceIndexHtmlFile, Interop.Scripting.IOMode.ForReading)
			Dim strFrameSet As String, strFrameMain As String, strFrameMaster As String
			Dim strTmpFrameSet As String, strTmpFrameMain As String, strTmpFrameMaster As String
			Dim strLine As String
			' Lines are lower-cased before matching, so tags are found in any case and the stored
			' lines are lower-case. A later matching line replaces an earlier one until all three
			' are held, and then the loop stops.
			Do While sIndexHtmlFile.AtEndOfStream <> True
				'Exit the loop when the frames are found
				If Len(strTmpFrameSet) <> 0 And Len(strTmpFrameMain) <> 0 And Len(strTmpFrameMaster) <> 0 Then Exit Do
				strLine = LCase(sIndexHtmlFile.ReadLine())

				'Find the frameset tag
				If InStr(strLine, "<frameset") > 0 And InStr(strLine, "cols=") > 0 Then
					strTmpFrameSet = strLine

				End If

				'   Find the original frame KB_Main information
				If InStr(strLine, "kb_main.htm") > 0 And InStr(strLine, "<frame") > 0 Then
					strTmpFrameMain = strLine

				End If

				'   Find the original frame KB_master information
				If InStr(strLine, "kb_master.htm") > 0 And InStr(strLine, "<frame") > 0 Then
					strTmpFrameMaster = strLine
				End If

			Loop

			sIndexHtmlFile.Close()

			' If any of the three lines was not found, an empty path and False are returned, and
			' GetHTMLFilePath then uses the server page.
			If Len(strTmpFrameSet) = 0 Or Len(strTmpFrameMain) = 0 Or Len(strTmpFrameMaster) = 0 Then
				rblnIsValid = False
				CreateLocalFile = vbNullString
				Exit Function
			End If

			'Create the new FrameSet masure as necessary
			rblnIsValid = True

			' With FrameSize 350 this gives <frameset framespacing="2" cols=350,*>.
			strFrameSet = "<frameset framespacing=""2"" cols=" & lngFrameSize & ",*>"

			' The src values use the absolute server path, so the local copy still loads its frame
			' content from the server.
			strFrameMaster = "<frame scrolling=""no""  src=""" & sServerPath & "kb_master.htm"" name=""FRAME_TOOLS"" marginheight=""0"" frameborder=""no"" " & " />"

			strFrameMain = "<frame scrolling=""auto"" src=""" & sServerPath & "kb_main.htm"" name=""FRAME_CONTENTS"" marginheight=""0"" marginwidth=""5em"" frameborder=""no"" />"

			'Read the HTML file and replace the frames with the new frames
			sIndexHtmlFile = objFS.OpenTextFile(sSourceIndexHtmlFile, Interop.Scripting.IOMode.ForReading)
			sIndexHtmlFileContent = sIndexHtmlFile.ReadAll()

			' CompareMethod.Text lets the lower-cased search lines match the original-case lines
			' in the raw text.
			sIndexHtmlFileContent = Replace(sIndexHtmlFileContent, strTmpFrameSet, strFrameSet, , , CompareMethod.Text)
			sIndexHtmlFileContent = Replace(sIndexHtmlFileContent, strTmpFrameMaster, strFrameMaster, , , CompareMethod.Text)
			sIndexHtmlFileContent = Replace(sIndexHtmlFileContent, strTmpFrameMain, strFrameMain, , , CompareMethod.Text)
			sIndexHtmlFile.Close()

			'Write the content of original file into the new file
			If Not objWebInfo.CheckFileExists(sLocalIndexHtmlFile) Then
				' CreateTextFile only makes sure the file exists; opening it ForWriting below
				' replaces any earlier content.
				Call objFS.CreateTextFile(sLocalIndexHtmlFile, True)
			End If

			sIndexHtmlFile = objFS.OpenTextFile(sLocalIndexHtmlFile, Interop.Scripting.IOMode.ForWriting)
			sIndexHtmlFile.Write(sIndexHtmlFileContent)
			sIndexHtmlFile.Close()
			CreateLocalFile = sLocalIndexHtmlFile

		Catch ex As Exception
			' On any error the message is shown and the server's index.htm is returned, so the
			' caller still has a page to open.
			MsgBox(ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "KB_Utilities - CDynHelp::CreateLocalFile()")

			sServerPath = Utilities.AppendBackSlash(sServerPath)
			CreateLocalFile = sServerPath & "index.htm"
		End Try
	End Function

	''' <summary>
	''' Loads the KB selection list and returns the KB_Name whose first attribute holds the latest
	''' date, skipping names that contain the tools entry text. Returns an empty result when the KBs
	''' node is missing or no date is later than the baseline.
	''' </summary>
	Public Function GetLatestKB() As String
		Dim dLatestDate As Date
		Dim dCurrentDate As Date
		Dim strKBName As String

		Try

			'The select list will be at different locations based on the Help Version registry setting
			Dim strKBSelectionPath As String = DataReposityConstants.GetKBSelectionFilePath()

			Dim xmlActualDoc As New System.Xml.XmlDocument
			' With no resolver, the XML loader does not fetch external resources referenced by the
			' document.
			xmlActualDoc.XmlResolver = Nothing
			Try
				' A load failure is turned into a file-not-found error that carries the path, and
				' the outer catch re-raises it.
				xmlActualDoc.Load(strKBSelectionPath)
			Catch ex As Exception
				'Error if the KB.Selection.list.xml cannot be loaded
				Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CDynHelp::GetLatestKB()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & strKBSelectionPath)
			End Try

			Dim xmlKBsNode As System.Xml.XmlNode = xmlActualDoc.SelectSingleNode("KB_Selection_List/KBs")
			If Not xmlKBsNode Is Nothing Then

				Dim xmlNode As System.Xml.XmlNode
				Dim xmlNodeList As System.Xml.XmlNodeList = xmlActualDoc.SelectNodes("KB_Selection_List/KBs/KB/KB_Name")
				Dim xmlAttribute As System.Xml.XmlAttribute
				Dim objCC As CContent

				' Baseline date; only KB dates strictly later than this can be chosen.
				dLatestDate = CDate("01/01/1900")

				For Each xmlNode In xmlNodeList

					If InStr(1, xmlNode.InnerText, "Knowledge Builder Tools", CompareMethod.Text) = 0 Then

						' Only the first attribute of a KB_Name node is read; its text goes
						' through CContent.strFormatDate before CDate, and a text that cannot be
						' converted raises an error that the outer catch re-raises.
						xmlAttribute = If(xmlNode.Attributes.Count > 0, xmlNode.Attributes(0), Nothing)
						If Not xmlAttribute Is Nothing Then
							If Len(xmlAttribute.InnerText) > 0 Then
								'Node has an attribute
								objCC = New CContent
								dCurrentDate = CDate(objCC.strFormatDate(xmlAttribute.InnerText))
							End If
						End If

						If Len(dCurrentDate) > 0 And Len(dLatestDate) > 0 Then
							' The comparison is strictly greater, so when two KBs carry the same
							' date the one earlier in the document is kept.
							If dCurrentDate > dLatestDate Then
								dLatestDate = dCurrentDate
								strKBName = xmlNode.InnerText
							End If
						End If

					End If

				Next
			End If

			'Get the Latest KB Name and return
			Return (strKBName)
		Catch ex As Exception
			Err.Raise(Err.Number, "KB_Utilities - CDynHelp::GetLatestKB()", Err.Description)
		End Try
	End Function

	''' <summary>
	''' Blank arguments leave the stored tab and info values unchanged, so the help page sees
	''' whatever the last call wrote. An open KB window under either title is brought forward;
	''' otherwise the browser is started on the start page.
	''' </summary>
	Public Sub Launch(ByVal sTabName As String, Optional ByVal sInfo As String = vbNullString)
		Dim sFileName As String
		Dim wShellReturn As Integer

		Try


			sFileName = GetHTMLFilePath()

			If Trim(sTabName) <> vbNullString Then

				DynCall = sTabName

			End If

			If Trim(sInfo) <> vbNullString Then

				DynCallInfo = sInfo

			End If

			If Len(sFileName) Then
				' The main window title is checked first, then the second title constant.
				If checkWindowExists(gsKBWINDOWNAME) Then
					maximizeWindow(gsKBWINDOWNAME)
				Else
					If checkWindowExists(gsKBWINDOWNAME_HONEYWELL) Then
						maximizeWindow(gsKBWINDOWNAME_HONEYWELL)
					Else

						wShellReturn = Utilities.ShellExecute(0, "Open", "iexplore.exe", sFileName, "", 1)
						' ShellExecute returns 32 or less on failure, which shows the
						' contact-administrator message.
						If wShellReturn <= 32 Then
							MsgBox(GetResString(gMSG_CONTACT_ADMIN), MsgBoxStyle.Exclamation, "KB_Utilities - CDynHelp::Launch()")
						End If

					End If
				End If

			Else

				MsgBox(GetResString(gERR_SERVER_LOCATION), MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "KB_Utilities - CDynHelp::Launch()")
			End If

		Catch ex As Exception
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			gstrMsg = GetResString(gMSG_LAUNCH_KB) & " " & glngErrorNumber
			gstrMsg = gstrMsg & ": " & gstrErrorMessage
			MsgBox(gstrMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "KB_Utilities - CDynHelp::Launch()")
		End Try
	End Sub

	''' <summary>
	''' intType 1 uses strPath as the topic as-is; intType 3 prefixes the latest KB name, and any
	''' other value leaves the topic empty. With latest KB "KB2", strPath "Safety" gives
	''' "KB2@kb@Safety". Unlike Launch, the tab is always set to "Content" and the topic is always
	''' written, even when empty.
	''' </summary>
	Public Sub Help(ByVal strPath As String, ByVal intType As Short, ByVal intCall As Short)

		Dim sFileName As String
		Dim strCategoryTopic As String
		Dim strLatestKB As String
		Dim wShellReturn As Integer

		Try

			sFileName = GetHTMLFilePath()

			If intType = 1 Then

				strCategoryTopic = strPath

			ElseIf intType = 3 Then

				'CustomKB
				strLatestKB = GetLatestKB()
				' Compared in upper case, so "kb.training" is matched too and is mapped to the
				' Global Training topic.
				If UCase(strPath) = UCase("KB.Training") Then
					strCategoryTopic = strLatestKB & "@kb@Global@kb@Training"
				Else
					strCategoryTopic = strLatestKB & "@kb@" & strPath
				End If

			End If

			DynCall = "Content"
			Me.DynCallInfo = strCategoryTopic
			If checkWindowExists(gsKBWINDOWNAME) Then
				maximizeWindow(gsKBWINDOWNAME)
			Else
				If checkWindowExists(gsKBWINDOWNAME_HONEYWELL) Then
					maximizeWindow(gsKBWINDOWNAME_HONEYWELL)
				Else
					wShellReturn = Utilities.ShellExecute(0, "Open", "iexplore.exe", sFileName, "", 1)
				End If
			End If

		Catch ex As Exception
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			gstrMsg = GetResString(gMSG_LAUNCH_KB) & " " & glngErrorNumber
			gstrMsg = gstrMsg & ": " & gstrErrorMessage
			MsgBox(gstrMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "KB_Utilities - CDynHelp::Launch()")
		End Try
	End Sub

	''' <summary>
	''' Passes the link to CFavOCXRepository.GetCompleteFilePath; on error the message is shown and
	''' an empty string is returned.
	''' </summary>
	Public Function RtnQN(ByVal sCatFullLink As String) As String

		Dim objFOCX As CFavOCXRepository

		Try

			RtnQN = vbNullString

			objFOCX = New CFavOCXRepository

			RtnQN = objFOCX.GetCompleteFilePath(sCatFullLink)

		Catch ex As Exception
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			gstrMsg = GetResString(gMSG_LAUNCH_KB) & " " & glngErrorNumber
			gstrMsg = gstrMsg & ": " & gstrErrorMessage
			MsgBox(gstrMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "KB_Utilities - CDynHelp::Launch()")
		End Try
	End Function

	Public Sub QN(ByVal sCatFullLink As String)

		Dim ubSplit As Short
		Dim xmlDoc As System.Xml.XmlDocument
		Dim xmlNode As System.Xml.XmlNode
		Dim xmlParentNode As System.Xml.XmlNode
		Dim xmlGrandParentNode As System.Xml.XmlNode
		Dim strFileName As String
		Dim strGrandParent As String
		Dim strParent As String
		Dim objWebInfo As cWebInfo

		Try

			Dim objReg As CRegistry
			Dim strCategoryTopic() As String
			Dim strCatFullLink As String
			Dim strKB As String
			Dim strServerPath As String
			Dim strQNTOC As String
			strCategoryTopic = Split(sCatFullLink, "@kb@")
			ubSplit = UBound(strCategoryTopic)
			' The query looks for a Heading whose HName equals the first part and, three Heading
			' levels under it, one whose HName equals the second part; XPathLiteral quotes both
			' values for the query.
			If ubSplit = 1 Then
				'Create the xpath to build the master chain
				strQNTOC = "Book_Master/Book_Headings/Heading[HName=" & XPathLiteral(strCategoryTopic(0)) & "]/Heading/Heading/Heading[HName=" & XPathLiteral(strCategoryTopic(1)) & "]"
				strKB = GetLatestKB()
				objReg = New CRegistry
				strServerPath = objReg.GetKBServer()
				strServerPath = AppendBackSlash(strServerPath)
				' With server "C:\KB" and latest KB "KB2" this is
				' "C:\KB\Docs\KB2\QuickNav\QuickNav_TOC.xml".
				strFileName = strServerPath & "Docs\" & strKB & "\QuickNav\QuickNav_TOC.xml"
				objWebInfo = New cWebInfo
				If Not objWebInfo.CheckFileExists(strFileName) Then
					MsgBox(GetResString(gERR_QUICKNAV_NOTEXISTS) & strKB, MsgBoxStyle.Information, "KB_Utilites - CDynHelp::QN()")
					' A missing QuickNav file falls back to the general Content launch after the
					' message.
					Launch("Content")
					Exit Sub
				End If

				xmlDoc = New System.Xml.XmlDocument()
				xmlDoc.XmlResolver = Nothing
				Try
					xmlDoc.Load(strFileName)
				Catch ex As Exception
					Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CDynHelp::QN()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & strFileName)
				End Try

				' The first child text of the parent and grandparent headings fills the middle of
				' the chain; when the topic is not found both stay empty.
				xmlNode = xmlDoc.SelectSingleNode(strQNTOC)
				If Not xmlNode Is Nothing Then
					If Not xmlNode.ParentNode Is Nothing Then
						xmlParentNode = xmlNode.ParentNode
						If Not xmlParentNode.FirstChild Is Nothing Then
							strParent = xmlParentNode.FirstChild.InnerText
						End If
						If Not xmlParentNode.ParentNode Is Nothing Then
							xmlGrandParentNode = xmlParentNode.ParentNode
							If Not xmlGrandParentNode.FirstChild Is Nothing Then
								strGrandParent = xmlGrandParentNode.FirstChild.InnerText
							End If
						End If
					End If
				End If

				' "Book@kb@Topic" with grandparent "G", parent "P" and KB "KB2" gives
				' "KB2@kb@QuickNav@kb@Book@kb@G@kb@P@kb@Topic", which Help with type 1 stores
				' unchanged.
				strCatFullLink = strKB & "@kb@" & "QuickNav@kb@" & strCategoryTopic(0) & "@kb@" & strGrandParent & "@kb@" & strParent & "@kb@" & strCategoryTopic(1)
				Help(strCatFullLink, 1, 1)

			ElseIf ubSplit > 1 Then

				Help(sCatFullLink, 1, 1)

			Else

				'General Call
				Launch("Content")

			End If

		Catch ex As Exception
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			gstrMsg = GetResString(gMSG_LAUNCH_KB) & " " & glngErrorNumber
			gstrMsg = gstrMsg & ": " & gstrErrorMessage
			MsgBox(gstrMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "KB_Utilities - CDynHelp::QN()")
		End Try

	End Sub

	''' <summary>
	''' Backed by an HKCU registry value rather than a field, so every instance and the help page
	''' share it; read values are trimmed and a read error yields an empty string after the message.
	''' </summary>
	Public Property DynCall() As String

		Get
			Try
				DynCall = vbNullString
				Dim objReg As New CRegistry
				DynCall = Trim(CStr(objReg.vGetValueName(HKEY_CURRENT_USER, gHKLM_KB_KEY, gHKLM_KB_CALL_VALUENAME)))

			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_GET_HKCU) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "KB Utilities - CDynHelp::Get DynCall()")
			End Try
		End Get

		Set(ByVal value As String)
			Try
				Dim objReg As New CRegistry
				objReg.SetValueName(HKEY_CURRENT_USER, gHKLM_KB_KEY, gHKLM_KB_CALL_VALUENAME, value)

			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_SET_HKCU) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "KB Utilities - CDynHelp::Let DynCall()")
			End Try
		End Set
	End Property

	''' <summary>
	''' Same registry storage as DynCall under a separate value name; it carries the topic or extra
	''' information for the tab.
	''' </summary>
	Public Property DynCallInfo() As String

		Get
			Try
				DynCallInfo = vbNullString
				Dim objReg As New CRegistry
				DynCallInfo = Trim(CStr(objReg.vGetValueName(HKEY_CURRENT_USER, gHKLM_KB_KEY, gHKLM_KB_CALLINFO_VALUENAME)))

			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_GET_HKCU) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "KB Utilities - CDynHelp::Get DynCallInfo()")
			End Try

		End Get

		Set(ByVal value As String)
			Try
				Dim objReg As New CRegistry
				objReg.SetValueName(HKEY_CURRENT_USER, gHKLM_KB_KEY, gHKLM_KB_CALLINFO_VALUENAME, value)

			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_SET_HKCU) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "KB Utilities - CDynHelp::Let DynCallInfo()")
			End Try
		End Set
	End Property
	''' <summary>
	''' Stored in HKCU under the same key as DynCall, with its own value name.
	''' </summary>
	Public Property LoadTree() As String

		Get
			Try
				Dim objReg As New CRegistry
				LoadTree = Trim(CStr(objReg.vGetValueName(HKEY_CURRENT_USER, gHKLM_KB_KEY, gLOADTREE)))

			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_GET_HKCU) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "KB Utilities - CDynHelp::Get DynCall()")
			End Try
		End Get

		Set(ByVal value As String)
			Try
				Dim objReg As New CRegistry
				objReg.SetValueName(HKEY_CURRENT_USER, gHKLM_KB_KEY, gLOADTREE, value)

			Catch ex As Exception
				glngErrorNumber = Err.Number
				gstrErrorMessage = Err.Description
				gstrMsg = GetResString(gERRNUM_SET_HKCU) & " " & glngErrorNumber
				gstrMsg = gstrMsg & ": " & gstrErrorMessage
				MsgBox(gstrMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "KB Utilities - CDynHelp::Let LoadTree()")
			End Try
		End Set
	End Property

	''' <summary>
	''' FindWindow with no class name matches the exact window title; a non-zero handle means the
	''' window exists.
	''' </summary>
	Public Function checkWindowExists(ByVal strTitleName As String) As Boolean

		Dim lngRet As Integer

		Try
			Dim sClass As String
			sClass = vbNullString
			lngRet = Utilities.FindWindow(sClass, strTitleName)
			If lngRet <> 0 Then
				checkWindowExists = True
			Else
				checkWindowExists = False
			End If

		Catch ex As Exception
			Err.Raise(Err.Number, "KB_Utilities - CDynHelp::checkWindowExists", Err.Description)
		End Try

	End Function

	''' <summary>
	''' Finds the window by title, brings it to the foreground, and maximises it only when its name
	''' contains the main KB window name; any other title gets the default show state.
	''' </summary>
	Public Sub maximizeWindow(ByVal strTaskName As String)

		Try
			Dim lngHwnd As Integer
			lngHwnd = FindWindowPartial(Trim(strTaskName))
			SetForegroundWindow(lngHwnd)
			If InStr(1, strTaskName, gsKBWINDOWNAME, CompareMethod.Text) > 0 Then
				ShowWindow(lngHwnd, SW_SHOWMAXIMIZED)
			Else
				ShowWindow(lngHwnd, SW_SHOWDEFAULT)
			End If

		Catch ex As Exception
			Err.Raise(Err.Number, "KB_Utilities - CDynHelp::maximizeWindow", Err.Description)
		End Try
	End Sub

	''' <summary>
	''' Walks the top-level windows (those without a parent) in order and returns the first whose
	''' whole title equals strTitle, ignoring case; returns 0 when none matches.
	''' </summary>
	Private Function FindWindowPartial(ByVal strTitle As String) As Integer
		Dim lngWin As Integer
		Dim tString As String
		Dim lngLenText As Integer

		Try

			Dim sClass As String
			sClass = vbNullString

			lngWin = Utilities.FindWindow(sClass, vbNullString)
			While lngWin <> 0
				If Utilities.GetParent(lngWin) = 0 Then
					tString = Space(256) 'i used 256 it could be even higher
					' GetWindowText returns the number of characters copied, so only that many are
					' kept from the space-filled buffer.
					lngLenText = Utilities.GetWindowText(lngWin, tString, Len(tString))
					If lngLenText Then
						tString = UCase(Left(tString, lngLenText))
						If StrComp(tString, UCase(strTitle), CompareMethod.Text) = 0 Then
							FindWindowPartial = lngWin
							Exit Function
						End If
					End If
				End If
				' Moves to the next window in the list; the walk ends when GetWindow returns 0.
				lngWin = Utilities.GetWindow(lngWin, GW_HWNDNEXT)
			End While

		Catch ex As Exception
			Err.Raise(Err.Number, "KB_Utilities - CDynHelp::FindWindowPartial", Err.Description)
		End Try
	End Function
	''' <summary>
	''' Builds the same expanded QuickNav link as QN but returns it instead of opening help. Input
	''' that does not split into exactly two parts, or a missing QuickNav file, returns an empty
	''' result.
	''' </summary>
	Public Function catFullLinktoNewFillLink(ByVal sCatFullLink As String) As String

		Dim ubSplit As Short
		Dim xmlDoc As System.Xml.XmlDocument
		Dim xmlNode As System.Xml.XmlNode
		Dim xmlParentNode As System.Xml.XmlNode
		Dim xmlGrandParentNode As System.Xml.XmlNode
		Dim strFileName As String
		Dim strGrandParent As String
		Dim strParent As String
		Dim objWebInfo As cWebInfo

		Try

			Dim objReg As CRegistry
			Dim strCategoryTopic() As String
			Dim strCatFullLink As String
			Dim strKB As String
			Dim strServerPath As String
			Dim strQNTOC As String
			strCategoryTopic = Split(sCatFullLink, "@kb@")
			ubSplit = UBound(strCategoryTopic)
			If ubSplit = 1 Then
				'Create the xpath to build the master chain
				strQNTOC = "Book_Master/Book_Headings/Heading[HName=" & XPathLiteral(strCategoryTopic(0)) & "]/Heading/Heading/Heading[HName=" & XPathLiteral(strCategoryTopic(1)) & "]"
				strKB = GetLatestKB()
				objReg = New CRegistry
				strServerPath = objReg.GetKBServer()
				strServerPath = AppendBackSlash(strServerPath)
				strFileName = strServerPath & "Docs\" & strKB & "\QuickNav\QuickNav_TOC.xml"
				objWebInfo = New cWebInfo
				If Not objWebInfo.CheckFileExists(strFileName) Then
					MsgBox(GetResString(gERR_QUICKNAV_NOTEXISTS) & strKB, MsgBoxStyle.Information, "KB_Utilites - CDynHelp::QN()")
					Exit Function
				End If

				xmlDoc = New System.Xml.XmlDocument()
				xmlDoc.XmlResolver = Nothing
				Try
					xmlDoc.Load(strFileName)
				Catch ex As Exception
					Err.Raise(vbObjectError + gERRNUM_FILE_NOT_FOUND, "CDynHelp::QN()", GetResString(gERRNUM_FILE_NOT_FOUND) & ": " & strFileName)
				End Try

				xmlNode = xmlDoc.SelectSingleNode(strQNTOC)
				If Not xmlNode Is Nothing Then
					If Not xmlNode.ParentNode Is Nothing Then
						xmlParentNode = xmlNode.ParentNode
						If Not xmlParentNode.FirstChild Is Nothing Then
							strParent = xmlParentNode.FirstChild.InnerText
						End If
						If Not xmlParentNode.ParentNode Is Nothing Then
							xmlGrandParentNode = xmlParentNode.ParentNode
							If Not xmlGrandParentNode.FirstChild Is Nothing Then
								strGrandParent = xmlGrandParentNode.FirstChild.InnerText
							End If
						End If
					End If
				End If

				strCatFullLink = strKB & "@kb@" & "QuickNav@kb@" & strCategoryTopic(0) & "@kb@" & strGrandParent & "@kb@" & strParent & "@kb@" & strCategoryTopic(1)
				catFullLinktoNewFillLink = strCatFullLink
			End If

		Catch ex As Exception
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			gstrMsg = GetResString(gMSG_LAUNCH_KB) & " " & glngErrorNumber
			gstrMsg = gstrMsg & ": " & gstrErrorMessage
			MsgBox(gstrMsg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "KB_Utilities - CDynHelp::QN()")
		End Try

	End Function

	'This function launches a dynamic help for the application Simple KB
	Public Function launchSimpleKB(ByVal strCommand As String) As Object
		' Shows the Simple KB form modally, so the call blocks until it closes, then disposes it.
		Try
			Dim f As New frmSimpleKB
			f.ShowDialog()
			f.Dispose()
			f = Nothing
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.OkOnly, "KB_Utilities :: cDynHelp :: " & System.Reflection.MethodBase.GetCurrentMethod().Name)
		End Try
	End Function
End Class
