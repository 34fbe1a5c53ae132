' Stand-in for Microsoft.AspNet.FriendlyUrls (not served by NuGet here): only what the site calls.
' EnableFriendlyUrls registers the route that switches between the mobile and the desktop view;
' IsMobileView answers the view last chosen there, else whether the browser is a mobile device.
Imports System.Runtime.CompilerServices
Imports System.Web
Imports System.Web.Routing

Namespace Global.Microsoft.AspNet.FriendlyUrls

    Public Module FriendlyUrlsExtensions
        Friend Const ViewCookie As String = "FriendlyUrls.View"

        <Extension()>
        Public Sub EnableFriendlyUrls(routes As RouteCollection)
            routes.Add("AspNet.FriendlyUrls.SwitchView", New Route("__FriendlyUrls_SwitchView/{view}", New SwitchViewHandler()))
        End Sub
    End Module

    ' Remembers the chosen view in a cookie and returns to ReturnUrl.
    Friend Class SwitchViewHandler
        Implements IRouteHandler

        Public Function GetHttpHandler(requestContext As RequestContext) As IHttpHandler Implements IRouteHandler.GetHttpHandler
            Dim view = CStr(requestContext.RouteData.Values("view"))
            Return New SwitchView(view)
        End Function

        Private Class SwitchView
            Implements IHttpHandler

            Private ReadOnly m_View As String

            Public Sub New(view As String)
                m_View = view
            End Sub

            Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
                Get
                    Return False
                End Get
            End Property

            Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
                context.Response.Cookies.Add(New HttpCookie(ViewCookie, m_View))
                context.Response.Redirect(If(context.Request.QueryString("ReturnUrl"), "~/"), False)
            End Sub
        End Class
    End Class

    Namespace Resolvers
        Public Class WebFormsFriendlyUrlResolver
            Public Shared Function IsMobileView(httpContext As HttpContextBase) As Boolean
                Dim chosen = httpContext.Request.Cookies(ViewCookie)
                If chosen IsNot Nothing Then Return String.Equals(chosen.Value, "Mobile", StringComparison.OrdinalIgnoreCase)
                Return httpContext.Request.Browser.IsMobileDevice
            End Function
        End Class
    End Namespace

End Namespace
