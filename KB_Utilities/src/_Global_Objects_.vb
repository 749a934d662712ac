Option Strict Off
Option Explicit On
imports System.Security.Cryptography
Imports System.Xml
Imports Interop.MSXML2
Imports EncryptDecryptRCW
Imports KB_Resource.ResourceIds
Imports KB_Resource.Common
Imports KB_Resource.CLMOptions
Imports KB_Resource.RelayTypes
Imports mshtml
Imports Microsoft.Win32
Imports AxSHDocVw
Imports KB_UTILITIES.CONSTS
Imports KB_UTILITIES.WordRetriever
Public Class CKBAUAccessControl
	
	
	
	Public Function ValidateClientKey(ByVal sClientkey As String, ByVal sClientPW As String) As Boolean
		
		Dim oClientXml As XmlDocument
		Dim ClientElement As XmlElement
		Dim objCrypt As EncDec
		Dim sxml As String
		Dim senckey As String
		Dim sencpassword As String
		
		
		Try
			
			' Set before anything can throw, so every failure path, including the outer Catch,
			' returns False.
			ValidateClientKey = FALSE
			
			sClientkey = Trim(sClientkey)
			
			objCrypt = New EncDec
			
			sxml = GetUserkeysxmlpath
			
			'Instanciates a new instance of xml document
			oClientXml = New XmlDocument
			
			'Load the xml file into memory
			With oClientXml
				
				' Clearing the resolver stops the load from fetching external DTDs or entities
				' that the file refers to, so only the local file's content is parsed.
				.XmlResolver = Nothing
				
				Try
					
					Call .Load(sxml)
					
				Catch excep As Exception
					
					' A load failure becomes a numbered VB error carrying the file path. The outer
					' Catch reports it, and the function returns False.
					Call Err.Raise(Number:=-2147219854, Source:="CKBAUAccessControl::ValidateClientKey()", Description:=GetResString(1650) & ": " & sxml)
					
				End Try
				
				'Set ClientElement variable to the root node
				ClientElement = .DocumentElement.SelectSingleNode("KBAU_Client")
				
				'Obtain the encrypted client key
				senckey = ClientElement.SelectSingleNode("ClientKey").InnerText
				
				'Obtain the encrypted client password
				sencpassword = ClientElement.SelectSingleNode("ClientPassword").InnerText
				
				'decrypt password and key before comparing
				Call objCrypt.DecryptString(senckey)
				Call objCrypt.DecryptString(sencpassword)
				
				
				' The trimmed input key is compared without regard to case. The password is
				' compared as given, with no trimming or case folding.
				If UCase(sClientkey) = UCase(senckey) And sClientPW = sencpassword Then
					ValidateClientKey = TRUE
					Exit Function
				End If
				
			End With
			
		Catch excep As Exception
			
			' Any error is kept in the globals and shown in a message box instead of being raised.
			' A missing or malformed file therefore looks like a wrong key to the caller.
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			
			gstrMsg = CStr(Err.Number)
			gstrMsg = gstrMsg & ": " & Err.Description
			MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CKBAUAccessControl::ValidateClientKey()")
		End Try
		
	End Function
	
	
	''' <summary>
	''' Checks only the stored client password. The client key is not read.
	''' </summary>
	Public Function ValidateClientPassword(ByVal sClientPW As String) As Boolean
		
		Dim sxml As String
		Dim objCrypt As EncDec
		Dim oClientXml As XmlDocument
		Dim ClientElement As XmlElement
		Dim sencpassword As String
		
		
		Try
			
			objCrypt = New EncDec
			' Set before the file is read, so a missing file or node returns False.
			ValidateClientPassword = FALSE
			
			sxml = GetUserkeysxmlpath
			
			'Instanciates a new instance of xml document
			oClientXml = New XmlDocument
			
			'Load the xml file into memory
			With oClientXml
				
				.XmlResolver = Nothing
				
				Try
					
					Call .Load(sxml)
					
				Catch excep As Exception
					
					Call Err.Raise(Number:=-2147219854, Source:="CKBAUAccessControl::ValidateClientKey()", Description:=GetResString(1650) & ": " & sxml)
					
				End Try
				
				'Set ClientElement variable to the root node
				ClientElement = .DocumentElement.SelectSingleNode("KBAU_Client")
				
				'Obtain the encrypted client password
				sencpassword = ClientElement.SelectSingleNode("ClientPassword").InnerText
				
				'decrypt password and key before comparing
				Call objCrypt.DecryptString(sencpassword)
				
				If sClientPW = sencpassword Then
					ValidateClientPassword = TRUE
					Exit Function
				End If
				
			End With
			
		Catch excep As Exception
			
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			
			gstrMsg = CStr(Err.Number)
			gstrMsg = gstrMsg & ": " & Err.Description
			MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CKBAUAccessControl::ValidateClientPassword()")
		End Try
		
	End Function
	
	
	Public Function ValidateAdminKey(ByVal sAdminkey As String, ByVal sAdminPW As String) As Boolean
		
		Dim oClientXml As XmlDocument
		Dim ClientElement As XmlElement
		Dim objCrypt As EncDec
		Dim sxml As String
		Dim senckey As String
		Dim sencpassword As String
		
		
		Try
			
			objCrypt = New EncDec
			
			' Set before anything can throw, so every failure path returns False, as in
			' ValidateClientKey.
			ValidateAdminKey = FALSE
			
			sAdminkey = Trim(sAdminkey)
			
			sxml = GetUserkeysxmlpath
			
			'Instanciates a new instance of xml document
			oClientXml = New XmlDocument
			
			'Load the xml file into memory
			With oClientXml
				
				.XmlResolver = Nothing
				
				Try
					
					Call .Load(sxml)
					
				Catch excep As Exception
					
					Call Err.Raise(Number:=-2147219854, Source:="CKBAUAccessControl::ValidateClientKey()", Description:=GetResString(1650) & ": " & sxml)
					
				End Try
				
				
				'Set ClientElement variable to the root node
				ClientElement = .DocumentElement.SelectSingleNode("KBAU_Admin")
				
				'Obtain the encrypted admin key
				senckey = ClientElement.SelectSingleNode("AdminKey").InnerText
				
				'Obtain the encrypted admin password
				sencpassword = ClientElement.SelectSingleNode("AdminPassword").InnerText
				
				'decrypt password and key before comparing
				Call objCrypt.DecryptString(senckey)
				Call objCrypt.DecryptString(sencpassword)
				
				' Same rule as the client check: the key is compared without regard to case, and
				' the password exactly as given.
				If UCase(sAdminkey) = UCase(senckey) And sAdminPW = sencpassword Then
					ValidateAdminKey = TRUE
					Exit Function
				End If
				
			End With
			
		Catch excep As Exception
			
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			
			gstrMsg = CStr(Err.Number)
			gstrMsg = gstrMsg & ": " & Err.Description
			MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CKBAUAccessControl::ValidateAdminKey()")
		End Try
		
	End Function
	
	
	''' <summary>
	''' Checks only the stored admin password. The admin key is not read.
	''' </summary>
	Public Function ValidateAdminPassword(ByVal sAdminPW As String) As Boolean
		
		Dim sxml As String
		Dim objCrypt As EncDec
		Dim oClientXml As XmlDocument
		Dim ClientElement As XmlElement
		Dim sencpassword As String
		
		
		Try
			
			objCrypt = New EncDec
			
			ValidateAdminPassword = FALSE
			
			sxml = GetUserkeysxmlpath
			
			'Instanciates a new instance of xml document
			oClientXml = New XmlDocument
			
			'Load the xml file into memory
			With oClientXml
				
				.XmlResolver = Nothing
				
				Try
					
					Call .Load(sxml)
					
				Catch excep As Exception
					
					Call Err.Raise(Number:=-2147219854, Source:="CKBAUAccessControl::ValidateClientKey()", Description:=GetResString(1650) & ": " & sxml)
					
				End Try
				
				'Set ClientElement variable to the root node
				ClientElement = .DocumentElement.SelectSingleNode("KBAU_Admin")
				
				'Obtain the encrypted admin password
				sencpassword = ClientElement.SelectSingleNode("AdminPassword").InnerText
				
				'decrypt password and key before comparing
				Call objCrypt.DecryptString(sencpassword)
				
				If sAdminPW = sencpassword Then
					ValidateAdminPassword = TRUE
					Exit Function
				End If
				
			End With
			
		Catch excep As Exception
			
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			
			gstrMsg = CStr(Err.Number)
			gstrMsg = gstrMsg & ": " & Err.Description
			MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CKBAUAccessControl::ValidateAdminPassword()")
		End Try
		
	End Function
	
	
	Public Sub CreateUserkeysXml(ByVal sPath As String)
		
		Dim objDefKeys As CHKLMKBuilder
		Dim oWriter As MXXMLWriter
		Dim oAtrs As SAXAttributes
		Dim objFSO As Interop.Scripting.FileSystemObject
		Dim objTextStream As Interop.Scripting.TextStream
		Dim oIVBSaxContentHandler As IVBSAXContentHandler
		
		
		Try
			
			'setup xml document to hold key values
			objDefKeys = New CHKLMKBuilder
			oWriter = New MXXMLWriter
			oAtrs = New SAXAttributes
			objFSO = New Interop.Scripting.FileSystemObject
			
			' True overwrites any file already at sPath. False writes the text as ASCII rather
			' than Unicode.
			objTextStream = objFSO.CreateTextFile(sPath, True, False) ' Create the file to append to with Unicode encoding off.
			
			' The declaration is written by hand because the writer is told to omit its own. This
			' way the file gets exactly one declaration line.
			objTextStream.WriteLine("<?xml version=" & Chr(34) & "1.0" & Chr(34) & "?>")
			
			'Format the output XML
			oWriter.indent = True 'turns on the auto formatting
			' The declaration line written earlier is what stands in for the writer's own.
			oWriter.omitXMLDeclaration = True ' hack for win 2000 bug
			oIVBSaxContentHandler = oWriter
			'start the document
			oIVBSaxContentHandler.startDocument()
			
			' These element names must match the ones the Validate functions select: root
			' KBAU_Keys holding KBAU_Admin (AdminKey, AdminPassword) and KBAU_Client (ClientKey,
			' ClientPassword).
			oIVBSaxContentHandler.startElement("", "", "KBAU_Keys", oAtrs)
			
			oIVBSaxContentHandler.startElement("", "", "KBAU_Admin", oAtrs)
			' The defaults are written exactly as CHKLMKBuilder returns them. The validators pass
			' each value through DecryptString when they read it back.
			GenerateXMLTag(oIVBSaxContentHandler, oAtrs, "AdminKey", objDefKeys.DefaultAdminkey)
			GenerateXMLTag(oIVBSaxContentHandler, oAtrs, "AdminPassword", objDefKeys.DefaultAdminPassword)
			oIVBSaxContentHandler.endElement("", "", "KBAU_Admin")
			
			oIVBSaxContentHandler.startElement("", "", "KBAU_Client", oAtrs)
			GenerateXMLTag(oIVBSaxContentHandler, oAtrs, "ClientKey", objDefKeys.DefaultClientKey)
			GenerateXMLTag(oIVBSaxContentHandler, oAtrs, "ClientPassword", objDefKeys.DefaultClientPassword)
			oIVBSaxContentHandler.endElement("", "", "KBAU_Client")
			
			oIVBSaxContentHandler.endElement("", "", "KBAU_Keys")
			
			' The writer keeps its text in memory until this point. It is written only after the
			' root element is closed, so the file receives the whole document in one call.
			objTextStream.Write(oWriter.output)
			
			'write out the file
			objTextStream.Close()
			
			'clean up
			objTextStream = Nothing
			oWriter = Nothing
			objFSO = Nothing
			
		Catch excep As Exception
			
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			
			gstrMsg = CStr(Err.Number)
			gstrMsg = gstrMsg & ": " & Err.Description
			MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CKBAUAccessControl::CreateUserkeysXml()")
		End Try
		
	End Sub
	
	
	''' <summary>
	''' Writes one element with text content, for example &lt;AdminKey&gt;value&lt;/AdminKey&gt;.
	''' The same attribute list is shared by every element, so it is cleared after each tag to keep
	''' it empty for the next startElement.
	''' </summary>
	Private Sub GenerateXMLTag(ByRef robjXMLContent As IVBSAXContentHandler, ByRef robjAtrs As SAXAttributes, ByVal vstrTagName As String, ByVal vstrTagContent As String)
		
		Try
			
			'this module will drop an open/close tag into the xml doc
			robjXMLContent.startElement("", "", vstrTagName, robjAtrs)
			
			' Empty content skips the characters call and produces an empty element. Reading that
			' element's InnerText back gives "".
			If vstrTagContent <> "" Then
				robjXMLContent.characters(vstrTagContent)
			End If
			
			robjXMLContent.endElement("", "", vstrTagName)
			robjAtrs.clear()
			
		Catch excep As Exception
			
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			
			gstrMsg = CStr(Err.Number)
			gstrMsg = gstrMsg & ": " & Err.Description
			MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CKBAUAccessControl::GenerateXMLTag()")
			
		End Try
		
	End Sub
	
	Public Function GetUserkeysxmlpath() As String
		
		Dim sxml As String
		Dim objSystemInfo As CSystemInfo
		
		'added to provide a default location for the xml if the calling
		'object or app doesn't explictly provide a location
		
		Try
			objSystemInfo = New CSystemInfo
			
			'filename has to be userkeys.xml (case sensitive!)
			sxml = objSystemInfo.AllUsersPath & "Userkeys.xml"
			
			' No separator is added, so AllUsersPath must already end with a backslash. If
			' CSystemInfo fails, the function returns Nothing and a later Load on that path fails.
			GetUserkeysxmlpath = sxml
			
		Catch excep As Exception
			
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			
			gstrMsg = CStr(Err.Number)
			gstrMsg = gstrMsg & ": " & Err.Description
			MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CKBAUAccessControl::GetUserkeysxmlpath()")
			
		End Try
		
	End Function
	
	
	''' <summary>
	''' Runs on every construction, so the key file exists before any Validate call. A file that
	''' already exists is left untouched even if its content is unreadable.
	''' </summary>
	Private Sub Class_Initialize_Renamed()
		
		Dim objWebInfo As cWebInfo
		Dim sxml As String
		
		
		Try
			
			'ensure that userkeys.xml is present in the allusers dir
			sxml = GetUserkeysxmlpath
			
			objWebInfo = New cWebInfo
			' The default file is created only when this check returns False.
			If objWebInfo.CheckFileExists(sxml) = FALSE Then
				'xml file doesn't exist, so need to create it
				Call CreateUserkeysXml(sxml)
			End If
			
		Catch excep As Exception
			
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			
			gstrMsg = CStr(Err.Number)
			gstrMsg = gstrMsg & ": " & Err.Description
			MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CKBAUAccessControl::Class_Initialize()")
			
		End Try
		
	End Sub
	
	
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
End Class

''' <summary>
''' Every registry path here is built from msLocater, which is set once in the constructor and never
''' changed.
''' </summary>
Public Class CHKRegistry
	
	Private msLocater As String
	
	
	
	' Class_Initialize: Used to retrieve the PST locater shadowed under the
	' HKLM file in the Windows Registry
	Private Sub Class_Initialize_Renamed()
		
		Dim objRegistry As CRegistry
		
		Try
			objRegistry = New CRegistry
			
			' If this call fails, msLocater stays Nothing. The methods below then build paths of
			' the form "\" & vsKeyPath, because & treats Nothing as an empty string.
			msLocater = objRegistry.sGetPSTLocator
			
			' "PST" is appended with no separator. A locator of A\ and a key path of B give
			' A\PST\B.
			msLocater = msLocater & "PST"
			
		Catch excep As Exception
			
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			
			gstrMsg = CStr(Err.Number)
			gstrMsg = gstrMsg & ": " & Err.Description
			MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CHKRegistry::Class_Initialize()")
			
		End Try
		
	End Sub
	
	
	' New: Constructor
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	
	'************************** HKEY_CURRENT_USER PROCESSING ************************
	
	' SetHKCUValueName: Sets a HKCU registry key path
	Public Sub SetHKCUValueName(ByVal vsKeyPath As String, ByVal vsKeyName As String, ByVal vvarValueData As Object)
		
		Dim objRegistry As CRegistry
		Dim sMasterKeyPath As String
		
		
		Try
			objRegistry = New CRegistry
			
			sMasterKeyPath = msLocater & "\" & vsKeyPath
			
			Call objRegistry.SetValueName(gHKEY_CURRENT_USER, sMasterKeyPath, vsKeyName, vvarValueData)
			
		Catch excep As Exception
			
			' Errors are shown here and not passed on, so the caller cannot tell whether the value
			' was written.
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			
			gstrMsg = CStr(Err.Number)
			gstrMsg = gstrMsg & ": " & Err.Description
			MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CHKRegistry::SetHKCUValueName()")
			
		End Try
		
	End Sub
	
	
	'vGetHKCUValueName: Returns the requested value in the remote workstation's
	'registry. Returns blanks instead of Nulls (if it doesn’t exist)
	Public Function vGetHKCUValueName(ByVal vsKeyPath As String, ByVal vsValueName As String) As Object
		
		Dim objRegistry As CRegistry
		Dim sMasterKeyPath As String
		Dim vVal As Object ' May be string, long or binary
		
		
		Try
			
			objRegistry = New CRegistry
			
			'which registry path are we looking up?
			sMasterKeyPath = msLocater & "\" & vsKeyPath
			
			' The returned type follows the stored registry type. If an error occurs, the function
			' returns Nothing.
			vVal = objRegistry.vGetValueName(gHKEY_CURRENT_USER, sMasterKeyPath, vsValueName)
			
			vGetHKCUValueName = vVal
			
		Catch excep As Exception
			
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			
			gstrMsg = CStr(Err.Number)
			gstrMsg = gstrMsg & ": " & Err.Description
			MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CHKRegistry::vGetHKCUValueName()")
			
		End Try
		
	End Function
	
	
	'bDeleteHKCUKey: Warning - Why delete the HKLM Shadow portion of the registry
	' The PST Owner will have full control over this area of the registry as it
	' is owned by that user.  Users on the PC other than the profile owner will
	' have limited or no control here.  The true PST locaters for each user can
	' be found in the HKCU path shadowed under the HKLM/Software/.../PST file
	Public Function bDeleteHKCUKey(ByVal vsKeyPath As String) As Boolean
		
		Dim objRegistry As CRegistry
		Dim sMasterKeyPath As String
		
		
		Try
			
			objRegistry = New CRegistry
			
			sMasterKeyPath = msLocater & "\" & vsKeyPath
			
			' Returns False whenever an error is caught, because the result is never assigned on
			' that path.
			bDeleteHKCUKey = objRegistry.bDeleteKey(gHKEY_CURRENT_USER, sMasterKeyPath)
			
		Catch excep As Exception
			
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			
			gstrMsg = CStr(Err.Number)
			gstrMsg = gstrMsg & ": " & Err.Description
			MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CHKRegistry::bDeleteHKCUKey()")
			
		End Try
		
	End Function
	
	
	' bDeleteHKCUValueName: Warning - Why delete the HKLM Shadow portion of the
	' registry
	Public Function bDeleteHKCUValueName(ByVal vsKeyPath As String, ByVal vsValueName As String) As Boolean
		
		Dim objRegistry As CRegistry
		Dim sMasterKeyPath As String
		
		
		Try
			
			objRegistry = New CRegistry
			
			sMasterKeyPath = msLocater & "\" & vsKeyPath
			
			' Only the named value is removed. The key and any other values under it remain.
			bDeleteHKCUValueName = objRegistry.bDeleteValueName(gHKEY_CURRENT_USER, sMasterKeyPath, vsValueName)
			
		Catch excep As Exception
			
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			
			gstrMsg = CStr(Err.Number)
			gstrMsg = gstrMsg & ": " & Err.Description
			MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CHKRegistry::bDeleteHKCUValueName()")
			
		End Try
		
	End Function
	
	
	'************************** HKEY_LOCAL_MACHINE PROCESSING ***********************
	
	' SetHKLMValueName: Sets a HKLM registry key path
	Public Sub SetHKLMValueName(ByVal vsKeyPath As String, ByVal vsKeyName As String, ByVal vvarValueData As Object)
		
		Dim objRegistry As CRegistry
		Dim sMasterKeyPath As String
		
		
		Try
			
			objRegistry = New CRegistry
			
			sMasterKeyPath = msLocater & "\" & vsKeyPath
			
			' Writing under HKEY_LOCAL_MACHINE normally needs elevated rights. Any error CRegistry
			' raises is reported by message box and not passed to the caller.
			Call objRegistry.SetValueName(gHKEY_LOCAL_MACHINE, sMasterKeyPath, vsKeyName, vvarValueData)
			
		Catch excep As Exception
			
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			
			gstrMsg = CStr(Err.Number)
			gstrMsg = gstrMsg & ": " & Err.Description
			MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CHKRegistry::SetHKLMValueName()")
			
		End Try
		
	End Sub
	
	
	'vGetHKLMValueName: Returns the requested value in the remote workstation's
	'registry. Returns blanks instead of Nulls (if it doesn’t exist)
	Public Function vGetHKLMValueName(ByVal vsKeyPath As String, ByVal vsValueName As String) As Object
		
		Dim objRegistry As CRegistry
		Dim sMasterKeyPath As String
		Dim vVal As Object ' May be string, long or binary
		
		
		Try
			
			objRegistry = New CRegistry
			
			
			'which registry path are we looking up?
			sMasterKeyPath = msLocater & "\" & vsKeyPath
			
			' The value is read from the same msLocater-based path that SetHKLMValueName writes
			' to.
			vVal = objRegistry.vGetValueName(gHKEY_LOCAL_MACHINE, sMasterKeyPath, vsValueName)
			
			vGetHKLMValueName = vVal
			
		Catch excep As Exception
			
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			
			gstrMsg = CStr(Err.Number)
			gstrMsg = gstrMsg & ": " & Err.Description
			MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CHKRegistry::vGetHKLMValueName()")
			
		End Try
		
	End Function
	
	
	'bDeleteHKLMKey: Warning - Why delete the HKLM Shadow portion of the registry
	Public Function bDeleteHKLMKey(ByVal vsKeyPath As String) As Boolean
		
		Dim objRegistry As CRegistry
		Dim sMasterKeyPath As String
		
		
		Try
			
			objRegistry = New CRegistry
			
			sMasterKeyPath = msLocater & "\" & vsKeyPath
			
			' Returns False whenever an error is caught, the same as bDeleteHKCUKey.
			bDeleteHKLMKey = objRegistry.bDeleteKey(gHKEY_LOCAL_MACHINE, sMasterKeyPath)
			
		Catch excep As Exception
			
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			
			gstrMsg = CStr(Err.Number)
			gstrMsg = gstrMsg & ": " & Err.Description
			MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CHKRegistry::bDeleteHKLMKey()")
			
		End Try
		
	End Function
	
	
	' bDeleteHKLMValueName: Warning - Why delete the HKLM Shadow portion of the
	' registry
	Public Function bDeleteHKLMValueName(ByVal vsKeyPath As String, ByVal vsValueName As String) As Boolean
		
		Dim objRegistry As CRegistry
		Dim sMasterKeyPath As String
		
		
		Try
			
			objRegistry = New CRegistry
			
			sMasterKeyPath = msLocater & "\" & vsKeyPath
			
			bDeleteHKLMValueName = objRegistry.bDeleteValueName(gHKEY_LOCAL_MACHINE, sMasterKeyPath, vsValueName)
			
		Catch excep As Exception
			
			glngErrorNumber = Err.Number
			gstrErrorMessage = Err.Description
			
			gstrMsg = CStr(Err.Number)
			gstrMsg = gstrMsg & ": " & Err.Description
			MsgBox(gstrMsg, MsgBoxStyle.Critical, "KB Utilities - CHKRegistry::bDeleteHKLMValueName()")
			
		End Try
		
	End Function
	
End Class
