''' <summary>How many hits one search word had in a page.</summary>
Public Class CResultOccurrences
    Public SearchWord As Object
    Public Hits As Integer
End Class
