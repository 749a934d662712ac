''' <summary>
''' The progress window of a dynamic-help import (CDynAddHelp.AddHelp): the open-file dialog that
''' asks for the package's master file, a progress bar and a status line.
''' </summary>
Public Class frmDynHelp
    Inherits System.Windows.Forms.Form

    Public cmdFileOpen As New AxMSComDlg.AxCommonDialog
    Public pbStatus As New StatusProgressBar With {.Location = New Point(12, 40), .Size = New Size(360, 20)}
    Public lblStatus As New Label With {.Location = New Point(12, 12), .Size = New Size(360, 20)}
    Private Shared mDefInstance As frmDynHelp

    ''' <summary>A progress bar whose top value is Max, as the import sets it.</summary>
    Public Class StatusProgressBar
        Inherits ProgressBar

        Public Property Max() As Integer
            Get
                Return Maximum
            End Get
            Set(ByVal value As Integer)
                Maximum = value
            End Set
        End Property
    End Class

    Public Sub New()
        Text = "Knowledge Builder"
        ClientSize = New Size(384, 72)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        Controls.AddRange(New Control() {lblStatus, pbStatus, cmdFileOpen})
    End Sub

    ''' <summary>The window the import works with; a closed one is replaced by a new one.</summary>
    Public Shared ReadOnly Property DefInstance() As frmDynHelp
        Get
            If mDefInstance Is Nothing OrElse mDefInstance.IsDisposed Then mDefInstance = New frmDynHelp
            Return mDefInstance
        End Get
    End Property
End Class
