' Fills an about dialog at load time: captions and label text come from the shared objResource,
' and the version comes from the executable's file version. SetResource must have run first so
' that objResource exists; if the lookups fail, the catch reports the error in a message box.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Reflection
Imports System.Windows.Forms

Imports StartApp.StartApp_General

Public Class frmVersionInfo

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Const msKBSTARTAPP As String = "StartApp.exe" 'KB Exe name

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Private Sub frmVersionInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim oCSystemInfo As KB_Utilities.CSystemInfo

        Try
            oCSystemInfo = New KB_Utilities.CSystemInfo

            ' Resource keys are "str" followed by the id, so gIDS_ABOUTKB (149) looks up "str149".
            Me.Text = objResource.getString("str" + gIDS_ABOUTKB.ToString)
            lblHeader.Text = objResource.getString("str" + gID_PRODUCT.ToString) + " " + objResource.getString("str" + gID_NAME.ToString)
            lblCopyright.Text = objResource.getString("str" + gID_COPYRIGHT.ToString)
            lblVersionText.Text = objResource.getString("str" + gID_VERSION.ToString)
            ' Reads the version of the file named by msKBSTARTAPP through CSystemInfo.FileVersion
            ' rather than from the resource strings.
            lblVersion.Text = oCSystemInfo.FileVersion(msKBSTARTAPP)

            lblWarning.Text = objResource.getString("str" + gID_WARNING.ToString)
            cmdOK.Text = objResource.getString("str" + gID_OK.ToString)

        Catch oExcep As Exception
            ' The message box title ends with the running method's name, here frmVersionInfo_Load.
            MsgBox(oExcep.Message, MsgBoxStyle.OKOnly, "StartApp :: " & "frmVersionInfo" & " - " & _
                            MethodInfo.GetCurrentMethod.Name)
        End Try

    End Sub
End Class
