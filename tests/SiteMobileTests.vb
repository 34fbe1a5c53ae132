Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

' The example page on Site.Mobile.Master, and its ViewSwitcher link, as a browser follows it.
Public Class SiteMobileTests
    Private Const Sitio = "http://127.0.0.1:8080"

    ''' <summary>
    ''' Picks the first switch-view href in the page and HTML-decodes it, since the markup may
    ''' encode characters of its ReturnUrl query. It then makes the href absolute by prefixing
    ''' Sitio. If no link matches, the group value is empty and the result is just Sitio.
    ''' </summary>
    Private Shared Function Enlace(pagina As String) As String
        Return Sitio & WebUtility.HtmlDecode(Regex.Match(pagina, "<a href=""(/__FriendlyUrls_SwitchView/[^""]+)""").Groups(1).Value)
    End Function

    <Fact>
    Public Sub ViewSwitcher_cambia_de_vista_y_vuelve()
        Using client As New HttpClient()
            Dim pagina = client.GetStringAsync(Sitio & "/Default.aspx").Result
            Assert.Contains("<a href=""VBWSCrud.asmx"">", pagina)
            Assert.Contains("Vista Desktop", pagina)
            ' Following the link stores the chosen view in a cookie and redirects back. HttpClient
            ' keeps cookies and follows redirects by default, so the returned page is already the
            ' mobile one.
            pagina = client.GetStringAsync(Enlace(pagina)).Result
            Assert.Contains("Vista Mobile", pagina)
            ' A fresh Default.aspx request shows the cookie persists across requests.
            Assert.Contains("Cambiar a Desktop", client.GetStringAsync(Sitio & "/Default.aspx").Result)
            ' The mobile page's link switches back the same way.
            pagina = client.GetStringAsync(Enlace(pagina)).Result
            Assert.Contains("Vista Desktop", pagina)
        End Using
    End Sub
End Class
