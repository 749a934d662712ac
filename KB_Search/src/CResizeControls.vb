' Repositions and resizes a registered set of child controls when their container changes size,
' driven by per-control flag values. The caller passes the control set to bInitObjects, registers
' each control with bSetControlInfo under its Name followed by its Tag, records a starting size
' with SetInitialSize, and then calls AdjustControls with each new size. AdjustControls turns the
' change from the last recorded width and height into moves and stretches, after raising the new
' size to any non-zero minimum.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class CResizeControls
	'********************************************************************************
	'* Solution/Project : KnowledgeBuilder.NET
	'* Workfile: CResizeControls.cls
	'*
	'* Revision Control Data
	'* $Revision: 8 $    $Date: 6/03/10 12:55p $
	'*
	'* Description:
	'* Class module used to resize controls when the form is resized.
	'*******************************************************************************
	
	Private Const msCLASS_NAME As String = "CResizeControls :: "
	
	''' <summary>
	''' Flags are combined with Or at registration and each bit is tested on its own, so RESIZE_BOTH
	''' (16 + 32) stretches both ways. ANCHORE_LEFT and ANCHORE_TOP are 0 and add no bit, which
	''' leaves a control in place on that axis.
	''' </summary>
	Public Enum enumResizeConstants 'Specific properties to resize controls when form is resized
		ANCHORE_LEFT = 0
		ANCHORE_TOP = 0
		ANCHORE_RIGHT = 1
		ANCHORE_BOTTOM = 2
		ANCHORE_HORCEN = 4
		ANCHORE_VERCEN = 8
		RESIZE_HOR = 16 'To vary the width of the control.
		RESIZE_VER = 32 'To vary the height the control.
		RESIZE_BOTH = 48 'To vary the width and height of the control
		CENTER_HORIZONTAL = ANCHORE_HORCEN
	End Enum
	
	Private mrobjControls As Object
	Private mcolControlInfo As Collection
	''' <summary>
	''' Last size seen by AdjustControls or SetInitialSize; deltas are measured from it, and a zero
	''' width means there is no baseline yet.
	''' </summary>
	Private mlngPrevCX As Integer
	Private mlngPrevCY As Integer
	
	'*******************************************************************************
	'* User control properties
	'*******************************************************************************
	Private mlngMinWidth As Integer
	Private mlngMinHeight As Integer
	
	
	Private Sub Class_Initialize_Renamed()
		
		Try
			
			mlngMinHeight = 0
			mlngMinWidth = 0
			mlngPrevCX = 0
			mlngPrevCY = 0
			
		Catch ex As Exception
			MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
		End Try
		
	End Sub
	
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	
	''' <summary>
	''' Stores the control set and starts a new empty registry, discarding earlier registrations, so
	''' it must run before bSetControlInfo.
	''' </summary>
	Function bInitObjects(Optional ByRef robjControls As Object = Nothing) As Boolean
		Try
			
			bInitObjects = False
			
			mrobjControls = robjControls
			mcolControlInfo = New Collection
			
			bInitObjects = True
			
		Catch ex As Exception
			Call GNShowErrorMessage(gERR_INIT_MEM_VARS, System.Reflection.MethodBase.GetCurrentMethod.Name, MsgBoxStyle.Exclamation + MsgBoxStyle.OKOnly)
			bInitObjects = False
		End Try
	End Function
	
	'******************************************************************************
	'*  Returns: Boolean - True/False - set up OK or not
	'*  Inputs:
	'*   Str     - sName - The name of the control in the form to be adjusted (assumed Button)
	'*   Constant- eAnchore - How the control is to be anchored to the corner(s) of the form
	'******************************************************************************
	Function bSetControlInfo(ByVal sName As String, ByVal eAnchore As enumResizeConstants) As Boolean
		Try
			bSetControlInfo = False
			
			If Not (mcolControlInfo Is Nothing) Then
				' Collection.Add throws on a key already present, and the empty Catch then leaves
				' the result False, so each Name and Tag pair registers once.
				mcolControlInfo.Add(eAnchore, sName)
				bSetControlInfo = True
			End If
			
		Catch
		End Try
	End Function
	
	Default Public ReadOnly Property Item(ByVal sName As String) As enumResizeConstants
		Get
			Try
				
				' -1 is the not-registered marker that AdjustControls checks; it is also returned
				' if the lookup throws, for example before bInitObjects has run.
				Item = -1
				If mcolControlInfo.Contains(sName) Then Item = mcolControlInfo.Item(sName)
				
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
			End Try
		End Get
	End Property
	
	Public Property PrevCX() As Integer
		Get
			Try
				
				PrevCX = mlngPrevCX
				
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
			End Try
		End Get
		Set(ByVal Value As Integer)
			Try
				mlngPrevCX = Value
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
			End Try
		End Set
	End Property
	
	Public Property PrevCY() As Integer
		Get
			Try
				
				PrevCY = mlngPrevCY
				
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
			End Try
		End Get
		Set(ByVal Value As Integer)
			Try
				
				mlngPrevCY = Value
				
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
			End Try
		End Set
	End Property
	
	Public Property MinWidth() As Integer
		Get
			Try
				
				MinWidth = mlngMinWidth
				
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
			End Try
		End Get
		Set(ByVal Value As Integer)
			Try
				
				mlngMinWidth = Value
				
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
			End Try
		End Set
	End Property
	
	Public Property MinHeight() As Integer
		Get
			Try
				
				MinHeight = mlngMinHeight
				
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
			End Try
		End Get
		Set(ByVal Value As Integer)
			Try
				
				mlngMinHeight = Value
				
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
			End Try
		End Set
	End Property
	
	''' <summary>
	''' Until PrevCX is non-zero, AdjustControls only records the size without moving anything.
	''' </summary>
	Sub SetInitialSize(ByVal lngWidth As Integer, ByVal lngHeight As Integer)
		
		Try
			
			mlngPrevCX = lngWidth
			mlngPrevCY = lngHeight
			
		Catch ex As Exception
			MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
		End Try
		
	End Sub
	
	Sub SetMinimumSize(ByVal lngWidth As Integer, ByVal lngHeight As Integer)
		
		Try
			
			mlngMinWidth = lngWidth
			mlngMinHeight = lngHeight
			
		Catch ex As Exception
			MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
		End Try
		
	End Sub
	
	'*******************************************************************************
	'* This code starts here
	'*******************************************************************************
	Sub AdjustControls(ByVal iCtlWidth As Integer, ByVal iCtlHeight As Integer)
		Dim enOptions As Integer
		Dim X As Integer
		Dim Y As Integer
		Dim cx As Integer
		Dim cy As Integer
		Dim lngDeltaCX As Integer
		Dim lngDeltaCY As Integer
		Dim ctlChild As Control
		Dim sName As String
		
		Try
			
			' A minimum of 0 means no limit; otherwise a smaller size is raised to the minimum, so
			' once the baseline sits at the floor, further shrinking gives a delta of 0.
			If (mlngMinWidth <> 0) Then
				If (iCtlWidth < mlngMinWidth) Then
					iCtlWidth = mlngMinWidth
				End If
			End If
			
			If (mlngMinHeight <> 0) Then
				If (iCtlHeight < mlngMinHeight) Then
					iCtlHeight = mlngMinHeight
				End If
			End If
			
			' Example: baseline 400 by 300 and new size 500 by 350 give deltas 100 and 50; a
			' control flagged 18 (RESIZE_HOR Or ANCHORE_BOTTOM) grows 100 wider and moves 50 down.
			lngDeltaCX = iCtlWidth - mlngPrevCX
			lngDeltaCY = iCtlHeight - mlngPrevCY
			
			' Skipped when there is no baseline width, no control set or no change; the new size
			' is still stored below, so a first call just sets the baseline.
			If (mlngPrevCX <> 0) And (Not mrobjControls Is Nothing) And ((lngDeltaCX <> 0) Or (lngDeltaCY <> 0)) Then
				
				For	Each ctlChild In mrobjControls
					
					'UPGRADE_WARNING: Couldn't resolve default property of object ctlChild.Tag. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
					sName = CStr(ctlChild.Name & ctlChild.Tag)
					
					' Key is built as at registration, Name then Tag, so a control whose Tag
					' changes afterwards is no longer found.
					enOptions = Item(sName)
					If (enOptions <> -1) Then
						X = ctlChild.Left
						cx = ctlChild.Width
						Y = ctlChild.Top
						cy = ctlChild.Height
						If (enOptions And enumResizeConstants.RESIZE_HOR) Then
							cx = cx + lngDeltaCX
						End If
						If (enOptions And enumResizeConstants.ANCHORE_RIGHT) Then
							X = X + lngDeltaCX
						End If
						If (enOptions And enumResizeConstants.RESIZE_VER) Then
							cy = cy + lngDeltaCY
						End If
						If (enOptions And enumResizeConstants.ANCHORE_BOTTOM) Then
							Y = Y + lngDeltaCY
						End If
						' Centering overrides any right or bottom anchor: the position comes from
						' the owning form's size, not the passed size, using integer division, so
						' a form 500 wide and a control 100 wide give X = 200.
						If (enOptions And enumResizeConstants.ANCHORE_HORCEN) Then
							If (Not ctlChild.FindForm Is Nothing) Then
								X = ((ctlChild.FindForm.Width - cx) \ 2)
							End If
						End If
						If (enOptions And enumResizeConstants.ANCHORE_VERCEN) Then
							If (Not ctlChild.FindForm Is Nothing) Then
								Y = ((ctlChild.FindForm.Height - cy) \ 2)
							End If
						End If
						ctlChild.Left = X
						ctlChild.Width = cx
						ctlChild.Top = Y
						ctlChild.Height = cy
						
					End If
					
				Next ctlChild
				
			End If
			
			' An exception in the loop jumps past this to the empty Catch, leaving the earlier
			' baseline in place.
			mlngPrevCX = iCtlWidth
			mlngPrevCY = iCtlHeight
		Catch
		End Try
	End Sub
End Class
