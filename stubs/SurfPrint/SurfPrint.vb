' Stand-in for the print program (SurfPrint.exe) that the hit list's Print starts with a page's
' path and /S. A printer is a device, so the page is printed as its text, without its tags, to
' standard output.
Module SurfPrint
    Sub Main(ByVal args As String())
        Dim page As New mshtml.HTMLDocument()
        page.body.innerHTML = IO.File.ReadAllText(args(0))
        Console.WriteLine(page.body.innerText)
    End Sub
End Module
