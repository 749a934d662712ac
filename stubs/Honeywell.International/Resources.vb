' Stand-in for the maker's resource loader, which can't be had here: New(baseName, folder) reads
' the string file <folder>\<baseName>.txt, one "key=text" a line, and getString gives a key's text.
Public Class Resources
    Private ReadOnly mStrings As New Dictionary(Of String, String)

    Public Sub New(ByVal baseName As String, ByVal folder As String)
        Dim sFile As String = IO.Path.Combine(folder.Replace("\"c, IO.Path.DirectorySeparatorChar), baseName & ".txt")
        For Each sLine As String In IO.File.ReadAllLines(sFile, Text.Encoding.UTF8)
            Dim i As Integer = sLine.IndexOf("="c)
            If i > 0 Then mStrings(sLine.Substring(0, i)) = sLine.Substring(i + 1)
        Next
    End Sub

    ''' <summary>The key's text; a key the file lacks is an error, as a missing resource is.</summary>
    Public Function getString(ByVal name As String) As String
        If Not mStrings.ContainsKey(name) Then Throw New System.Resources.MissingManifestResourceException("No string named " & name)
        Return mStrings(name)
    End Function
End Class
