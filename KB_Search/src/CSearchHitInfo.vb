' Holds one search result: a link string, a hit count and a hit-area string, each read and written
' through a property that wraps its private field. Nothing is checked or derived here; callers
' fill and read the values directly.
Option Strict Off
Option Explicit On
Friend Class CSearchHitInfo
	'********************************************************************************
	'* Solution/Project : KnowledgeBuilder.Net
	'* Workfile: CSearchHitInfo.cls
	'*
	'* Revision Control Data
	'* $Revision: 7 $    $Date: 5/14/08 3:43p $
	'*
	'*******************************************************************************
	'*******************************************************************************
	'* Class: CSearchHitInfo
	'*
	'* Description:
	'*
	'* Data contained herein
	'*******************************************************************************

	Private msKBLink As String
	Private miHits As Integer
	Private msHitArea As String
	
	''' <summary>
	''' Both strings start as vbNullString, which is Nothing in .NET; VB string concatenation and =
	''' "" comparisons treat that as empty, while Is Nothing checks see Nothing. The hit count
	''' starts at 0 by default.
	''' </summary>
	Private Sub Class_Initialize_Renamed()
		
		Try
			
			msKBLink = vbNullString
			msHitArea = vbNullString
			
		Catch ex As Exception
			MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
		End Try
		
	End Sub
	
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	Public Property KBLink() As String
		Get
			Try
				
				KBLink = msKBLink
				
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
			End Try
		End Get
		Set(ByVal Value As String)
			Try
				
				msKBLink = Value
				
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
			End Try
		End Set
	End Property
	
	Public Property Hits() As Integer
		Get
			Try
				
				Hits = miHits
				
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
			End Try
		End Get
		Set(ByVal Value As Integer)
			Try
				
				miHits = Value
				
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
			End Try
		End Set
	End Property
	
	Public Property HitArea() As String
		Get
			Try
				
				HitArea = msHitArea
				
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
			End Try
		End Get
		Set(ByVal Value As String)
			Try
				
				msHitArea = Value
				
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
			End Try
		End Set
	End Property
End Class
