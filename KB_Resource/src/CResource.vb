''' <summary>
''' The program's string table: GetResString gives the text of a message or caption by its id.
''' The texts stand in Strings.txt, one "id&lt;TAB&gt;text" a line, built into this assembly.
''' </summary>
Public Class CResource
    Private Shared mStrings As Dictionary(Of Integer, String)

    Public Sub New()
        If mStrings Is Nothing Then mStrings = ReadTable()
    End Sub

    Private Shared Function ReadTable() As Dictionary(Of Integer, String)
        Dim table As New Dictionary(Of Integer, String)
        Using stream As IO.Stream = GetType(CResource).Assembly.GetManifestResourceStream("KB_Resource.Strings.txt")
            Using reader As New IO.StreamReader(stream, Text.Encoding.UTF8)
                Dim sLine As String = reader.ReadLine()
                While sLine IsNot Nothing
                    Dim iTab As Integer = sLine.IndexOf(vbTab)
                    If iTab > 0 Then table(CInt(sLine.Substring(0, iTab))) = sLine.Substring(iTab + 1)
                    sLine = reader.ReadLine()
                End While
            End Using
        End Using
        Return table
    End Function

    ''' <summary>The text of the id; an id the table lacks raises error 326, as a missing resource does.</summary>
    Public Function GetResString(ByVal iResourceId As Integer) As String
        If Not mStrings.ContainsKey(iResourceId) Then Err.Raise(326, "KB_Resource.CResource", "Resource with identifier '" & iResourceId & "' not found")
        Return mStrings(iResourceId)
    End Function
End Class
