' Shows a splash screen that routes the process by its command-line argument before any main
' window opens. Load first checks that the required libraries are present and that a selection
' exists. It then either hands the argument to the help helpers and closes, or brings an already
' running instance forward and ends, or fills in the labels and starts a timer. The load timer
' hides bookset entries for other languages in per-user registry settings, then opens frmStartApp.
' DefInstance and its two shared fields keep one default form instance that is rebuilt after
' disposal.
Option Explicit On
Friend Class frmExperionPKSSplashScreen
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
        StartApp_General.SetResource()

		' A form built while DefInstance is creating one always becomes the default; otherwise it
		' becomes the default only when this form's type declares the assembly's entry point, and
		' any failure of that check is ignored.
		If m_vb6FormDefInstance Is Nothing Then
			If m_InitializingDefInstance Then
				m_vb6FormDefInstance = Me
			Else
				Try 
					'For the start-up form, the first instance created is the default instance.
					If System.Reflection.Assembly.GetExecutingAssembly.EntryPoint.DeclaringType Is Me.GetType Then
						m_vb6FormDefInstance = Me
					End If
				Catch
				End Try
			End If
		End If
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	Public Shared Property DefInstance() As frmExperionPKSSplashScreen
		Get
			' Creates the form lazily and again after it has been disposed; the flag tells the
			' constructor to register the new instance as the default.
			If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
				m_InitializingDefInstance = True
				m_vb6FormDefInstance = New frmExperionPKSSplashScreen
				m_InitializingDefInstance = False
			End If
			DefInstance = m_vb6FormDefInstance
		End Get
		Set(ByVal Value As frmExperionPKSSplashScreen)
			m_vb6FormDefInstance = Value
		End Set
	End Property

#End Region
#Region "Upgrade Support "
	Private Shared m_vb6FormDefInstance As frmExperionPKSSplashScreen
	Private Shared m_InitializingDefInstance As Boolean
#End Region

	Private Declare Function OpenIcon Lib "user32"  (ByVal hwnd As Integer) As Integer
	Private Declare Function SetForegroundWindow Lib "user32"  (ByVal hwnd As Integer) As Integer
	Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpClassName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpWindowName As String) As Integer

	Private Const HWND_TOPMOST As Short = -1
	Private Const SWP_NOSIZE As Short = 1
	Private Const SWP_NOMOVE As Short = 2
	Private Const SWP_NOACTIVATE As Short = &H10S
	Private Const SWP_SHOWWINDOW As Short = &H40S
	Dim gstrMsg As String
	Dim glngErrorNumber As Integer
	Dim gstrErrorMessage As String
	Dim gsCommand As String
	Dim bLoadCheck, bLoadMainForm As Boolean
	Const msKBSTARTAPP As String = "StartApp.exe"
	Const msSEARCH_REGISTRY_PATH As String = "Software\Honeywell\PST\Knowledge Builder\Search"
	Const msCONTENT_REGISTRY_PATH As String = "Software\Honeywell\PST\Knowledge Builder\Content"
	Const msHIDEKB As String = "Hide_KB"
	Const msLANGUAGE As String = "LANGUAGE"

	Public objMtx As System.Threading.Mutex

    ''' <summary>
    ''' Steps run in a fixed order: the file check, the selection check, argument routing, the
    ''' single-instance mutex, and then the label setup, so each early exit skips everything after
    ''' it.
    ''' </summary>
    Private Sub frmExperionPKSSplashScreen_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim bCreatedNew As Boolean
		Dim iLength As Integer
		Dim iRet As Integer
        Dim oRegistry As New KB_Utilities.CRegistry
        Dim strVersion As String
        Dim SystemInfo As KB_Utilities.CSystemInfo
        Dim objDynHelp As New KB_Utilities.CDynHelp

        Call checkFilesIntegrity()

		' From here on, any runtime error goes to SubError, which resumes at the statement after
		' the failing one, so Load carries on instead of stopping.
		On Error GoTo SubError
        Dim tobj As New KB_GeneralTasks.CTasks
        ' If no selection exists, the whole process ends here.
        If Not tobj.checkKBSelectionExists(False) Then
            End
        End If
		Dim strCmdLineStr As String
		strCmdLineStr = Command()

        strCmdLineStr = StartApp_General.TrimQuotes(strCmdLineStr)

		iLength = Len(strCmdLineStr)

		bLoadMainForm = True

		' The prefix argument on its own is refused; it must carry a link after it.
		If strCmdLineStr = msFIVE Then
			MsgBox("Please pass Fulllink as argument", MsgBoxStyle.Information, "Knowledge Builder")
			End
		ElseIf Strings.Left(strCmdLineStr, 1) = msFIVE And Len(strCmdLineStr) > 1 Then
            objDynHelp.DynCallInfo = strCmdLineStr
			Dim strSpp As String
			Dim strArgs As String

			strSpp = msFIVE & msSPACE
			iRet = InStr(strCmdLineStr, msSPACE)
			' iRet becomes the position of the delimiter's last character, or Len(msSPACE)-1 when
			' it is not found. For a one-character delimiter at position 3 of a 10-character
			' argument, iRet is 3 and the 7 characters after it are taken.
			iRet = iRet + (Len(msSPACE) - 1)
			Dim strParms As String
			strParms = vbNullString
			If iRet > Len(msSPACE) - 1 Then
				strParms = Strings.Right(strCmdLineStr, Len(strCmdLineStr) - iRet)

                strParms = StartApp_General.TrimQuotes(strParms)
			End If

			' When there is no delimiter, everything after the first character is used as the
			' parameters.
			If Len(strParms) = 0 Then
                strParms = StartApp_General.TrimQuotes(Strings.Right(strCmdLineStr, iLength - 1))
			End If

			' Links written with the old delimiter are converted to the new one, unless the new
			' one is already present.
			If strParms.IndexOf(msNEWFULL_LINK_DELIMETER) = -1 Then
                strParms = Replace(strParms, msFULL_LINK_DELIMETER, msNEWFULL_LINK_DELIMETER)
			End If

			bLoadMainForm = False

            ' If the simple window already exists, ActivatePrevInstance brings it forward and ends
            ' this process; otherwise a new one is launched with the prefix, a space and the
            ' parameters.
            If FindWindow(Nothing, gstrSIMPLE_KNOWLEDGE_BUILDER) <> 0 Then
                ActivatePrevInstance(gstrSIMPLE_KNOWLEDGE_BUILDER)
            Else
                objDynHelp.launchSimpleKB(strSpp + strParms)
            End If
			Close()
			Exit Sub
		ElseIf strCmdLineStr = msSIX Then
			Dim tobjDynAddHelp As New KB_Utilities.CDynAddHelp
			Dim tobjRegistry As New KB_Utilities.CHKLMKBuilder
			' A blank use type is set to "Full" before help is added, in this branch and the next
			' one.
			If Trim(tobjRegistry.UseType) = "" Then
				tobjRegistry.UseType = "Full"
			End If
			tobjDynAddHelp.AddHelp(Nothing, Nothing)
			Close()
			Exit Sub
		ElseIf Strings.Left(strCmdLineStr, 1) = msSIX And Len(strCmdLineStr) > 1 Then
			Dim tobjDynAddHelp As New KB_Utilities.CDynAddHelp
			Dim tobjRegistry As New KB_Utilities.CHKLMKBuilder
			Dim strToken As String
			Dim strSelection As String
			Dim strSection As String
			If Trim(tobjRegistry.UseType) = "" Then
				tobjRegistry.UseType = "Full"
			End If

			iRet = InStr(strCmdLineStr, msGENERICSEPERATOR)
			iRet = iRet + (Len(msGENERICSEPERATOR) - 1)
			strSection = vbNullString
			' Anything after the separator is treated as a section; with no separator, the token
			' is everything after the first two characters.
			If iRet > Len(msGENERICSEPERATOR) - 1 Then
				strSection = Strings.Right(strCmdLineStr, Len(strCmdLineStr) - iRet)
                strSection = StartApp_General.TrimQuotes(strSection)
			End If

			If Len(strSection) = 0 Then
                strToken = StartApp_General.TrimQuotes(Strings.Right(strCmdLineStr, iLength - 2))
				tobjDynAddHelp.AddHelp(strToken, Nothing)
			ElseIf Len(strSection) > 0 Then
				iRet = InStr(strCmdLineStr, msGENERICSEPERATOR)
				' The token runs from character 3 up to the character before the separator. For a
				' separator at position 8, that is characters 3 to 7.
				strToken = Mid(strCmdLineStr, 3, iRet - 3)
                strToken = StartApp_General.TrimQuotes(strToken)
                strSection = StartApp_General.TrimQuotes(strSection)
                tobjDynAddHelp.AddHelp(strToken, strSection)
			End If
			Close()
			Exit Sub
		End If

		' The named mutex makes this the only main instance. If the name already exists, the
		' window titled with the application name is brought forward and this process ends. The
		' field keeps the mutex referenced while the form lives.
		objMtx = New System.Threading.Mutex(False, "SingleInstanceApp", bCreatedNew)
		If Not bCreatedNew Then
			objDynHelp.DynCallInfo = strCmdLineStr
            Call ActivatePrevInstance("Knowledge Builder")
			End
		End If

		bLoadCheck = False
		SystemInfo = New KB_Utilities.CSystemInfo
        strVersion = SystemInfo.FileVersion(msKBSTARTAPP)
        lblKB.Text = StartApp_General.objResource.getString("str" & gID_NAME)
		lblVersion.Text = strVersion
		lblVersion.ForeColor = Color.FromArgb(127, 127, 127)
		lblCopyRight.Text = StartApp_General.objResource.getString("str" & gID_COPYRIGHT)
		lblNotice.Font = Microsoft.VisualBasic.Compatibility.VB6.FontChangeSize(lblNotice.Font, 7)
		lblNotice.Text = StartApp_General.objResource.getString("str104")
		lblPKS.Text = StartApp_General.objResource.getString("str107")

		' The splash is repainted before a timer starts, so its labels are visible before the main
		' form's work begins.
		Me.Refresh()
		If bLoadMainForm Then
			tmrLoadStartApp.Start()
		Else
			tmrHideSplashScreen.Start()
		End If
		Exit Sub

SubError:
		Resume Next
	End Sub

	Private Sub tmrLoadStartApp_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrLoadStartApp.Tick
		Try
			' bLoadCheck and stopping the timer at once make sure that later ticks cannot open a
			' second main form.
			If bLoadCheck = False Then
				bLoadCheck = True
				tmrLoadStartApp.Enabled = False
				tmrLoadStartApp.Stop()
				Call HideOtherLanguageBookset()
				Dim frm As New frmStartApp
				frm.Show()
			End If
		Catch e1 As Exception
			MsgBox(e1.Message, MsgBoxStyle.OkOnly, System.Reflection.MethodInfo.GetCurrentMethod.Name)
		End Try
	End Sub

	Private Function PrevInstance() As Boolean
        Dim iCount As Integer
        iCount = System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName).Length
        If iCount > 1 Then
            PrevInstance = True
        Else
            PrevInstance = False
        End If
	End Function

	''' <summary>
	''' Window titles are compared without regard to case, and the first match is used. If nothing
	''' matches, the method returns and the caller carries on; on a match, the window is restored
	''' from minimized, brought to the front, and this process ends.
	''' </summary>
	Private Sub ActivatePrevInstance(ByVal argStrAppToFind As String)
        Dim objProcess As System.Diagnostics.Process
        Dim objProcessesBy() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcesses()
        Dim objProcess_MainWindowHwnd As Long
        For Each objProcess In objProcessesBy
            If UCase(objProcess.MainWindowTitle) = UCase(argStrAppToFind) Then
                objProcess_MainWindowHwnd = objProcess.MainWindowHandle.ToInt32
                Exit For
            End If
        Next

        If objProcess_MainWindowHwnd = 0 Then
            Exit Sub
        Else
            'must be minimized
            OpenIcon(objProcess_MainWindowHwnd)
            SetForegroundWindow(objProcess_MainWindowHwnd)
            End
        End If
	End Sub

	'UPGRADE_NOTE: tmrHideSplashScreen.Tick was upgraded to tmrHideSplashScreen_Tick. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="A9E4979A-37FA-4718-9994-97DD76ED70A7"'
    Private Sub tmrHideSplashScreen_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrHideSplashScreen.Tick
		Me.Visible = False
		tmrHideSplashScreen.Stop()
		tmrHideSplashScreen.Enabled = False
	End Sub

	''' <summary>
	''' Looks for each of the 18 listed libraries (indexes 0 to 17) in the application's folder. The
	''' first missing one shows a reinstall message and ends the process.
	''' </summary>
	Private Function checkFilesIntegrity()

		Dim arrFiles(18) As String
        Try
		    arrFiles(0) = "Interop.Acrobat.dll"
		    arrFiles(1) = "Interop.MSComctlLib.dll"
		    arrFiles(2) = "Interop.MSComDlg.dll"
		    arrFiles(3) = "Interop.MSFlexGridLib.dll"
		    arrFiles(4) = "Interop.MSXML2.dll"
		    arrFiles(5) = "Interop.olelib.dll"
		    arrFiles(6) = "Interop.olelib2.dll"
		    arrFiles(7) = "Interop.Scripting.dll"
		    arrFiles(8) = "Interop.SHDocVw.dll"
		    arrFiles(9) = "KB_Favorites.dll"
            arrFiles(10) = "KB_GeneralTasks.dll"
            arrFiles(11) = "KB_Master.dll"
		    arrFiles(12) = "KB_Resource.dll"
		    arrFiles(13) = "KB_Search.dll"
		    arrFiles(14) = "KB_Tree.dll"
		    arrFiles(15) = "KB_Utilities.dll"
		    arrFiles(16) = "KB_WordRetriever.dll"
		    arrFiles(17) = "KB_FileCopy.dll"

		    Dim tmpFile As String
		    Dim i As Integer
		    Dim fso As New Interop.Scripting.FileSystemObject
            For i = 0 To 17
                tmpFile = Microsoft.VisualBasic.Compatibility.VB6.GetPath() & "\" & arrFiles(i)
                If fso.FileExists(tmpFile) = False Then
                    MsgBox(arrFiles(i) & " does not exist in the current directory. Please re-install Knowledge Builder.", MsgBoxStyle.Information, "Knowledge Builder")
                    End
                End If
            Next
        Catch e1 As Exception
            MsgBox(e1.Message, MsgBoxStyle.OkOnly, "StartApp :: " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try
	End Function
	''' <summary>
	''' Collects the projects of other languages that are not already in the content hide list, as
	''' "name;" pairs, and appends them to the Hide_KB values under both the content and the search
	''' keys in HKEY_CURRENT_USER.
	''' </summary>
	Private Sub HideOtherLanguageBookset()
		Try

			Dim arrHideKB As New ArrayList
			Dim arrOtherLangProjects As New ArrayList
			Dim objContent As New KB_Utilities.CContent
			Dim objCRegistry As New KB_Utilities.CRegistry
			Dim tmp As String
			Dim varHideKB As String
			arrHideKB.AddRange(objContent.HideKB)
			' This is the three-letter Windows language code, such as "ENU" for US English.
			Dim sCurrentLangCode As String = Globalization.CultureInfo.CurrentUICulture.ThreeLetterWindowsLanguageName.ToString()

			arrOtherLangProjects = GetOtherLanguageProjects(sCurrentLangCode)

			Dim i As Integer
			For i = 0 To arrOtherLangProjects.Count - 1
				If Not arrHideKB.Contains(arrOtherLangProjects(i)) Then
					varHideKB = varHideKB & arrOtherLangProjects(i) & ";"
				End If
			Next

			'### Hide other language bookset from the Content Tree
			tmp = objCRegistry.vGetValueName(&H80000001, msCONTENT_REGISTRY_PATH, msHIDEKB)
			' The new names are appended to whatever text is already stored. When none were found,
			' the value is written back unchanged.
			tmp = tmp & varHideKB

			objCRegistry.SetValueName(&H80000001, msCONTENT_REGISTRY_PATH, msHIDEKB, tmp)

			tmp = objCRegistry.vGetValueName(&H80000001, msSEARCH_REGISTRY_PATH, msHIDEKB)

			tmp = tmp & varHideKB

			objCRegistry.SetValueName(&H80000001, msSEARCH_REGISTRY_PATH, msHIDEKB, tmp)
		Catch e As Exception
			MsgBox(e.Message, MsgBoxStyle.OkOnly, "StartApp :: " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
		End Try

	End Sub

	''' <summary>
	''' Lists the selection names whose language differs from strLangID. After a failure it shows
	''' the message and returns Nothing, which makes the caller's loop fail inside the caller's own
	''' handler.
	''' </summary>
	Private Function GetOtherLanguageProjects(ByVal strLangID As String) As ArrayList
        Try
            Dim arrOtherLangProjects As ArrayList
            Dim iProduct As Integer
            Dim i As Integer
            Dim oRegistry As New KB_Utilities.CRegistry
            Dim oContentRepositories As KB_Utilities.CKBContentRepositories
            oContentRepositories = New KB_Utilities.CKBContentRepositories
            Dim arrAvailableProducts As ArrayList

            arrAvailableProducts = New ArrayList
            arrAvailableProducts.AddRange(oContentRepositories.GetAvailableProducts)

            Dim fileselctionmap As String
            fileselctionmap = oRegistry.GetKBServer & "Docs\KB_Selection.xml"
            arrOtherLangProjects = New ArrayList
            Dim xmlDoc As New System.Xml.XmlDocument
            ' With no resolver, the document loads without fetching any external DTDs or entities.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(fileselctionmap)
            Dim nodeList As System.Xml.XmlNodeList
            Dim node As System.Xml.XmlAttribute
            nodeList = xmlDoc.SelectNodes("KB_Selection_List/KBs/KB/KB_Name")
            If (Not nodeList Is Nothing) Then
                For i = 0 To nodeList.Count - 1
                    node = nodeList.Item(i).Attributes(msLANGUAGE)
                    If (Not node Is Nothing) Then
                        If node.InnerText <> strLangID Then
                            arrOtherLangProjects.Add(node.OwnerElement.InnerText)
                        End If
                    Else
                        If strLangID <> "ENU" Then
                            arrOtherLangProjects.Add(nodeList.Item(i).InnerText)
                        End If
                    End If
                Next
            End If

            ' A name is kept visible when an installed product exists in the current language. For
            ' example, with "DEU" the product "Foo_DEU_x" cuts to "Foo_" and then to "Foo", so
            ' "Foo" is removed from the list. A product without "_DEU" yields an empty string,
            ' which matches nothing.
            If strLangID <> "ENU" Then

                For iProduct = 0 To arrAvailableProducts.Count - 1
                    Dim strBaseName As String = Mid(arrAvailableProducts.Item(iProduct), 1, InStr(arrAvailableProducts.Item(iProduct), "_" & strLangID))
                    If InStrRev(strBaseName, "_") > 0 Then
                        strBaseName = Mid(strBaseName, 1, InStrRev(strBaseName, "_") - 1)
                    End If
                    If arrOtherLangProjects.Contains(strBaseName) Then
                        arrOtherLangProjects.Remove(strBaseName)
                    End If
                Next
            End If
            GetOtherLanguageProjects = arrOtherLangProjects
        Catch e As Exception
            MsgBox(e.Message, MsgBoxStyle.OkOnly, "StartApp :: " & System.Reflection.MethodInfo.GetCurrentMethod.Name)
        End Try

	End Function
End Class
