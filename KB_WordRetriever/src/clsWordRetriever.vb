''' <summary>Reads the words of a book set's pages into its search index, and tells whether Word can be had.</summary>
Public Class clsWordRetriever
    ''' <summary>True when the Word application object can be made, as the search makes it to count hits in Word pages.</summary>
    Public Function bCheckifwordInstalled() As Boolean
        Try
            Dim objWord As New Interop.Word.Application
            objWord.Quit()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
