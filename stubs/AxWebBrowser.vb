' Stand-in for the outside control AxSHDocVw.AxWebBrowser (the embedded web browser used by
' screen_dispdiv). It is not a browser: a read-only text box that shows the text of the
' file:/// page it is given, one table row per line with the cells separated by tabs.
Imports System.Text.RegularExpressions

Namespace Global.AxSHDocVw

    Public Class AxWebBrowser
        Inherits System.Windows.Forms.TextBox

        Public Sub New()
            Multiline = True
            [ReadOnly] = True
            WordWrap = False
            ScrollBars = System.Windows.Forms.ScrollBars.Both
        End Sub

        ' A text box needs no set-up between these two calls.
        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        Public Sub Navigate(ByVal url As String)
            Dim html As String = System.IO.File.ReadAllText(url.Substring("file:///".Length), System.Text.Encoding.Default)
            html = Regex.Replace(html, "<head>.*</head>", "", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            html = Regex.Replace(html, "\s*(\r|\n)\s*", " ")
            html = Regex.Replace(html, "</td>", vbTab, RegexOptions.IgnoreCase)
            html = Regex.Replace(html, "</tr>", vbCrLf, RegexOptions.IgnoreCase)
            html = Regex.Replace(html, "(<br ?/?>|<li>)+", "; ", RegexOptions.IgnoreCase)
            html = Regex.Replace(html, "<[^>]*>", "")
            Text = System.Net.WebUtility.HtmlDecode(html).Trim()
        End Sub
    End Class

End Namespace
