''' <summary>
''' The Windows functions the search panel calls, done with the framework's own means so that they
''' work on any system: key messages while a search runs, the cursor position for the hit list's
''' tooltip, and starting the print program.
''' </summary>
Module KB_WinAPI
    Public Structure POINTAPI
        Public X As Integer
        Public Y As Integer
    End Structure

    Public Structure msg
        Public hwnd As Integer
        Public message As Integer
        Public wParam As Integer
        Public lParam As Integer
        Public time As Integer
        Public pt As POINTAPI
    End Structure

    ''' <summary>Catches the messages in the asked range while PeekMessage lets the application take in its input.</summary>
    Private Class MessageCatcher
        Implements IMessageFilter
        Public Min, Max As Integer
        Public ReadOnly Caught As New Queue(Of Message)

        Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            If m.Msg < Min Or m.Msg > Max Then Return False
            Caught.Enqueue(m)
            Return True
        End Function
    End Class

    Private ReadOnly mCatcher As New MessageCatcher

    ''' <summary>
    ''' Takes in the input waiting for the application and gives the first message in the range
    ''' (1), or 0 when there is none. Caught messages are taken off the queue.
    ''' </summary>
    Public Function PeekMessage(ByRef lpMsg As msg, ByVal hwnd As Integer, ByVal wMsgFilterMin As Integer, ByVal wMsgFilterMax As Integer, ByVal wRemoveMsg As Integer) As Integer
        mCatcher.Min = wMsgFilterMin
        mCatcher.Max = wMsgFilterMax
        Application.AddMessageFilter(mCatcher)
        Try
            Application.DoEvents()
        Finally
            Application.RemoveMessageFilter(mCatcher)
        End Try
        If mCatcher.Caught.Count = 0 Then Return 0
        Dim m As Message = mCatcher.Caught.Dequeue()
        lpMsg.hwnd = m.HWnd.ToInt32()
        lpMsg.message = m.Msg
        lpMsg.wParam = m.WParam.ToInt32()
        lpMsg.lParam = m.LParam.ToInt32()
        Return 1
    End Function

    Public Function GetCursorPos(ByRef lpPoint As POINTAPI) As Integer
        lpPoint.X = Cursor.Position.X
        lpPoint.Y = Cursor.Position.Y
        Return 1
    End Function

    ''' <summary>Turns a screen point into one relative to the window's client area; 0 when the window is not one of this program's.</summary>
    Public Function ScreenToClient(ByVal hwnd As Long, ByRef lpPoint As POINTAPI) As Integer
        Dim ctl As Control = Control.FromHandle(New IntPtr(hwnd))
        If ctl Is Nothing Then Return 0
        Dim pt As Point = ctl.PointToClient(New Point(lpPoint.X, lpPoint.Y))
        lpPoint.X = pt.X
        lpPoint.Y = pt.Y
        Return 1
    End Function

    ''' <summary>Starts the file (a Windows path: "\" stands for the folder separator) with its parameters; above 32 when it started, 2 when it could not be found.</summary>
    Public Function ShellExecute(ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
        Try
            Process.Start(New ProcessStartInfo(lpFile.Trim().Replace("\"c, IO.Path.DirectorySeparatorChar), lpParameters) With {.UseShellExecute = True, .WorkingDirectory = lpDirectory})
            Return 42
        Catch ex As Exception
            Return 2
        End Try
    End Function
End Module
