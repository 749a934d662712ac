' Stand-in for the common dialog ActiveX control (this machine has no ActiveX): the colour and
' open-file dialogs, shown with the Windows Forms dialogs.
Public Class AxCommonDialog
    Inherits Control
    Implements System.ComponentModel.ISupportInitialize

    Public Property OcxState() As AxHost.State
    Public Property Flags() As Integer
    Public Property CancelError() As Boolean
    Public Property Color() As Color
    Public Property Filter() As String
    Public Property FilterIndex() As Short = 1
    Public Property DialogTitle() As String
    Public Property FileName() As String = ""
    Public Property FileTitle() As String = ""

    Public Sub New()
        Visible = False
    End Sub

    Public Sub ShowColor()
        Using dialog As New ColorDialog With {.Color = Color, .FullOpen = (Flags And 2) <> 0}
            If dialog.ShowDialog() = DialogResult.OK Then
                Color = dialog.Color
            ElseIf CancelError Then
                Err.Raise(32755, "CommonDialog", "Cancel was selected.")
            End If
        End Using
    End Sub

    ''' <summary>A cancelled dialog leaves FileName empty, as the control does.</summary>
    Public Sub ShowOpen()
        ' Flags are not read here, while the common dialog control applies its open-file flags,
        ' such as hiding the read-only box or allowing several files, to this dialog.
        Using dialog As New OpenFileDialog With {.Filter = Filter, .FilterIndex = FilterIndex, .Title = DialogTitle}
            If dialog.ShowDialog() = DialogResult.OK Then
                FileName = dialog.FileName
                FileTitle = IO.Path.GetFileName(dialog.FileName)
            Else
                FileName = ""
                FileTitle = ""
                If CancelError Then Err.Raise(32755, "CommonDialog", "Cancel was selected.")
            End If
        End Using
    End Sub

    Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
    End Sub
End Class
