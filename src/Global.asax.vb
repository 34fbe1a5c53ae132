Imports System.Web.Routing
Imports Microsoft.AspNet.FriendlyUrls

Public Class Global_asax
    Inherits System.Web.HttpApplication

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Registers the route that the view-switcher links follow, once at application start.
        RouteTable.Routes.EnableFriendlyUrls()
    End Sub
End Class
