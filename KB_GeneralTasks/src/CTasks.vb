''' <summary>
''' Tasks that the search panel and the start share: whether the KB server's selection file can
''' be reached, a link's bookmark, and display text of a name held with XML character references.
''' </summary>
Public Class CTasks
    ''' <summary>True when KB_Selection.xml stands on the KB server; otherwise False, after the support message unless it was already shown.</summary>
    Public Function checkKBSelectionExists(Optional ByVal blnAlreadyShownMessage As Boolean = False) As Boolean
        Return KB_Utilities.Utilities.checkKBSelectionExists(blnAlreadyShownMessage)
    End Function

    ''' <summary>The bookmark at the end of a page's path, from its "#" on ("" when it has none).</summary>
    Public Function funReturnBookmark(ByRef rstrTemp As String) As String
        Dim i As Integer = InStr(rstrTemp, "#")
        Return If(i > 0, Mid(rstrTemp, i), "")
    End Function

    ''' <summary>The text with its XML character references and entities turned back into characters.</summary>
    Public Function mstrReplaceSpecialCharecters(ByVal vstrText As String) As String
        Return Net.WebUtility.HtmlDecode(vstrText)
    End Function
End Class
