' Captures the text of an XML parse error raised by an MSXML2 SAX reader through the
' IVBSAXErrorHandler interface, for the caller to read from ErrorString after parsing. The error
' and fatalError callbacks build the same message, and each call overwrites the previous one, so
' only the last reported error is kept; ignorable warnings are dropped.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.ControlChars
Friend Class ErrorHandlerImpl
	'********************************************************************************
	'* Solution/Project : KnowledgeBuilder.Net
	'* Workfile: ErrorHandlerImpl.cls
	'*
	'* Revision Control Data
	'* $Revision: 6 $    $Date: 5/14/08 3:43p $
	'*
	'* Description:
	'* Audio Note xml parser error handler
	'********************************************************************************
	Implements Interop.MSXML2.IVBSAXErrorHandler
	
	Private msErrorString As String
	
    Private Sub Class_Initialize_Renamed()
		
		Try
			
			msErrorString = vbNullString
			
		Catch ex As Exception
			MessageBox.Show(ex.Message, "class_Initialize_Renamed")
		End Try
		
	End Sub
	
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Private Sub Interop_MSXML2_IVBSAXErrorHandler_fatalError(ByVal lctr As Interop.MSXML2.IVBSAXLocator, ByRef msg As String, ByVal errCode As Integer) Implements Interop.MSXML2.IVBSAXErrorHandler.fatalError
		
		Try
			
			msErrorString = Replace(lctr.systemId, "%20", " ") & vbNewLine & " [" & CStr(lctr.lineNumber) & "," & CStr(lctr.columnNumber) & "] " & msg
			
		Catch ex As Exception
			MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
		End Try
		
	End Sub
	
	Private Sub Interop_MSXML2_IVBSAXErrorHandler_error(ByVal lctr As Interop.MSXML2.IVBSAXLocator, ByRef msg As String, ByVal errCode As Integer) Implements Interop.MSXML2.IVBSAXErrorHandler.error
		
		Try
			
			' Same layout as fatalError, except that no space separates the closing bracket from
			' the message.
			msErrorString = Replace(lctr.systemId, "%20", " ") & vbNewLine & " [" & CStr(lctr.lineNumber) & "," & CStr(lctr.columnNumber) & "]" & msg
			
		Catch ex As Exception
			MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
		End Try
		
	End Sub
	
	Private Sub Interop_MSXML2_IVBSAXErrorHandler_ignorableWarning(ByVal oLocator As Interop.MSXML2.IVBSAXLocator, ByRef strErrorMessage As String, ByVal nErrorCode As Integer) Implements Interop.MSXML2.IVBSAXErrorHandler.ignorableWarning
	End Sub
	
	''' <summary>
	''' Returns vbNullString until one of the error callbacks has fired.
	''' </summary>
	Public ReadOnly Property ErrorString() As String
		Get
			Try
				
				ErrorString = msErrorString
				
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
			End Try
		End Get
	End Property
End Class
