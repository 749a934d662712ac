' Plain stand-in for Word, a host program that is not on this machine. The application object
' can be made, so the program takes Word as installed; a document is read as plain text, Find
' walks through it, and formatting and saving do nothing.
Public Enum WdFindWrap
    wdFindStop = 0
    wdFindContinue = 1
End Enum

Public Enum WdCollapseDirection
    wdCollapseEnd = 0
    wdCollapseStart = 1
End Enum

Public Enum WdReplace
    wdReplaceNone = 0
    wdReplaceAll = 2
End Enum

Public Enum WdSaveOptions
    wdDoNotSaveChanges = 0
    wdSaveChanges = -1
End Enum

Public Enum WdColor
    wdColorAutomatic = -16777216
End Enum

Public Class Application
    Public Visible As Boolean
    Public ReadOnly Documents As New Documents()

    Public Sub Quit(Optional ByVal SaveChanges As Object = Nothing)
    End Sub
End Class

Public Class ApplicationClass
    Inherits Application
End Class

Public Class Documents
    Public Function Open(ByVal FileName As Object, Optional ByVal ConfirmConversions As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing) As Document
        Return New Document(IO.File.ReadAllText(CStr(FileName), Text.Encoding.GetEncoding(28591)))
    End Function
End Class

Public Class Document
    Friend ReadOnly Text As String

    Friend Sub New(ByVal sText As String)
        Text = sText
    End Sub

    Public Function Range() As Range
        Return New Range(Me, 0, Text.Length)
    End Function

    Public ReadOnly Property Content() As Range
        Get
            Return Range()
        End Get
    End Property

    Public Sub Close(Optional ByVal SaveChanges As Object = Nothing)
    End Sub
End Class

Public Class Range
    Friend ReadOnly Document As Document
    Friend Start, [End] As Integer
    Public ReadOnly Find As Find

    Friend Sub New(ByVal oDocument As Document, ByVal iStart As Integer, ByVal iEnd As Integer)
        Document = oDocument
        Start = iStart
        [End] = iEnd
        Find = New Find(Me)
    End Sub

    ''' <summary>A collapsed range searches on to the end of the document.</summary>
    Public Sub Collapse(Optional ByVal Direction As Object = WdCollapseDirection.wdCollapseStart)
        If CInt(Direction) = WdCollapseDirection.wdCollapseEnd Then Start = [End] Else [End] = Start
    End Sub
End Class

Public Class Font
    Public Color As WdColor
End Class

Public Class Replacement
    Public ReadOnly Font As New Font()
End Class

Public Class Find
    Private ReadOnly mRange As Range
    Public Text As String
    Public MatchCase, Forward As Boolean
    Public Wrap As WdFindWrap
    Public ReadOnly Replacement As New Replacement()

    Friend Sub New(ByVal oRange As Range)
        mRange = oRange
    End Sub

    Public Sub ClearFormatting()
    End Sub

    ''' <summary>Moves the range onto the next match of Text and says whether there was one.</summary>
    Public Function Execute(Optional ByVal FindText As Object = Nothing, Optional ByVal MatchWholeWord As Object = False, Optional ByVal MatchAllWordForms As Object = False,
                            Optional ByVal Forward As Object = True, Optional ByVal Wrap As Object = Nothing, Optional ByVal Replace As Object = Nothing) As Boolean
        Dim sPage As String = mRange.Document.Text
        Dim iLimit As Integer = If(mRange.End > mRange.Start, mRange.End, sPage.Length)
        If String.IsNullOrEmpty(Text) Then Return False
        Dim i As Integer = sPage.IndexOf(Text, mRange.Start, iLimit - mRange.Start, If(MatchCase, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase))
        If i < 0 Then Return False
        mRange.Start = i
        mRange.End = i + Text.Length
        Return True
    End Function
End Class
