' Stand-in for the web browser program (iexplore.exe) that dynamic help starts with its start
' page: a window that shows the page in the browser page view (stubs/Interop.SHDocVw; no frames),
' titled as the browser titles it, "<page title> - Microsoft Internet Explorer".
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Module IExplore
    Sub Main(ByVal args As String())
        Dim browser As New SHDocVw.WebBrowser With {.Dock = DockStyle.Fill}
        Dim window As New Form With {.Text = "Microsoft Internet Explorer", .Width = 800, .Height = 600}
        window.Controls.Add(browser)
        ' The page's path comes unquoted, so a path with spaces arrives in several arguments.
        Dim sPage As String = String.Join(" ", args)
        If sPage <> "" Then
            browser.Navigate2(sPage)
            Dim title As Match = Regex.Match(IO.File.ReadAllText(sPage), "<title>(.*?)</title>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If title.Success Then window.Text = title.Groups(1).Value.Trim() & " - " & window.Text
        End If
        Application.Run(window)
    End Sub
End Module
