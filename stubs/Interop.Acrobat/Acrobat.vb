' Plain stand-in for Acrobat, a host program that is not on this machine. CreateObject makes its
' objects through their ProgIds, so the program finds "Acrobat", but no PDF opens: Open gives
' False and the exact-phrase search counts no hits in PDF pages.
Imports System.Runtime.InteropServices

<ProgId("AcroExch.App")>
Public Class CAcroApp
End Class

<ProgId("AcroExch.PDDoc")>
Public Class CAcroPDDoc
    Public Function Open(ByVal szFullPath As String) As Boolean
        Return False
    End Function

    Public Function GetNumPages() As Integer
        Return 0
    End Function

    Public Function AcquirePage(ByVal nPage As Integer) As CAcroPDPage
        Return Nothing
    End Function

    Public Function CreateTextSelect(ByVal nPage As Integer, ByVal iAcroRect As CAcroRect) As CAcroPDTextSelect
        Return Nothing
    End Function
End Class

Public Class CAcroPDPage
    Public Function GetSize() As Object
        Return Nothing
    End Function
End Class

Public Class CAcroPDTextSelect
    Public Function GetNumText() As Integer
        Return 0
    End Function

    Public Function GetText(ByVal nTextIndex As Integer) As String
        Return ""
    End Function
End Class

<ProgId("AcroExch.Rect")>
Public Class CAcroRect
    Public Left, right, top, bottom As Short
End Class
