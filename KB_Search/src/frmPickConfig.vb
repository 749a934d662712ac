Option Strict Off
Option Explicit On
''' <summary>
''' Hosts the common dialog control. The form is moved over the calling window before the dialog is
''' used, so the dialog appears centred over that window.
''' </summary>
Friend Class frmPickConfig
	Inherits System.Windows.Forms.Form
	
	Enum eCentreCDlgTypes
		eCDLFile
		eCDLPrint
		eCDLFont
		eCDLColor
	End Enum
	
	'Local variable to keep track the object that instance this form
	Private moThis As Object
	
	'Offsets and sizes for the commondialog. Depend on the mode windows XP/2000/98. This is the mode XP Desktop.
	Private mlngCLO As Integer
	Private mlngCTO As Integer
	Private mlngCW As Integer
	Private mlngCH As Integer
	
	
	Public WriteOnly Property Owner_Renamed() As Object
		Set(ByVal Value As Object)
			Try
				moThis = Value
			Catch ex As Exception
				MessageBox.Show(ex.Message, "Owner_Renamed")
			End Try
		End Set
	End Property
	
	''' <summary>
	''' Set this before reading CommonDlg. Until it is set, the offsets and sizes are zero, and the
	''' form lands at the centre point of the owner.
	''' </summary>
	Public WriteOnly Property DialogType() As eCentreCDlgTypes
		Set(ByVal Value As eCentreCDlgTypes)
			Try
				Select Case Value
					Case eCentreCDlgTypes.eCDLFile
						mlngCLO = 0 'Common dialog left offset
						mlngCTO = 0 'Common dialog top offset
						mlngCW = 427 'Common dialog Width
						mlngCH = 287 'Common dialog Height
					Case eCentreCDlgTypes.eCDLPrint
						mlngCLO = 48 'Common dialog left offset
						mlngCTO = 48 'Common dialog top offset
						mlngCW = 439 'Common dialog Width
						mlngCH = 328 'Common dialog Height
					Case eCentreCDlgTypes.eCDLFont
						mlngCLO = 20 'Common dialog left offset
						mlngCTO = 88 'Common dialog top offset
						mlngCW = 402 'Common dialog Width
						mlngCH = 345 'Common dialog Height
					Case eCentreCDlgTypes.eCDLColor
						mlngCLO = 0 'Common dialog left offset
						mlngCTO = 0 'Common dialog top offset
						mlngCW = 455 'Common dialog Width
						mlngCH = 326 'Common dialog Height
				End Select
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
			End Try
		End Set
	End Property
	
	''' <summary>
	''' Example for the file dialog: owner Left 100, Width 800 gives X = 100 - 0 + (800 - 427) \ 2 =
	''' 286. The form is sized 1x1 at that point.
	''' </summary>
	Public ReadOnly Property CommonDlg() As AxMSComDlg.AxCommonDialog
		Get
			Try
				Try
					Dim lngX, lngY As Integer
					Dim lngCW, lngCH As Integer
					
					' The owner is read late-bound and must expose Left, Top, Width and Height. If
					' it was not set, or lacks them, the inner Catch skips positioning and the
					' control is still returned.
					lngX = moThis.left 'The calling form Left Property
					lngY = moThis.top 'The calling form Top Property
					lngCW = moThis.Width 'The calling form Width Property
					lngCH = moThis.Height 'The calling form Height Property
					
					'Center the Common Dialog
					Me.SetBounds(lngX - mlngCLO + ((lngCW - Me.mlngCW) \ 2), lngY - mlngCTO + ((lngCH - Me.mlngCH) \ 2), 1, 1)
				Catch
				End Try
				CommonDlg = ocxFileOpen
			Catch ex As Exception
				MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
			End Try
		End Get
	End Property
	
	Private Sub frmPickConfig_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
		' Cancel is written back unchanged, so this handler never stops the form closing.
		Dim Cancel As Integer = eventArgs.Cancel
		Try
			eventArgs.Cancel = Cancel
		Catch ex As Exception
			MessageBox.Show(ex.Message, System.Reflection.MethodBase.GetCurrentMethod.Name)
		End Try
	End Sub
	
	Private Sub frmPickConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
End Class
