Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.Routing
Imports Microsoft.AspNet.FriendlyUrls

''' <summary>
''' User control that works out whether the current request uses the mobile or the desktop view. It
''' builds a link that switches to the other view and then returns to this page.
''' </summary>
Public Class ViewSwitcher
    Inherits System.Web.UI.UserControl

    Private m_CurrentView As String
    Private m_AlternateView As String
    Private m_SwitchUrl As String

    ''' <summary>
    ''' These properties are set only during Page_Load. They are Protected so the control's markup,
    ''' compiled as a subclass, can read them.
    ''' </summary>
    Protected Property CurrentView As String
        Get
            Return m_CurrentView
        End Get
        Private Set(value As String)
            m_CurrentView = value
        End Set
    End Property

    Protected Property AlternateView As String
        Get
            Return m_AlternateView
        End Get
        Private Set(value As String)
            m_AlternateView = value
        End Set
    End Property

    Protected Property SwitchUrl As String
        Get
            Return m_SwitchUrl
        End Get
        Private Set(value As String)
            m_SwitchUrl = value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim isMobile = Resolvers.WebFormsFriendlyUrlResolver.IsMobileView(New HttpContextWrapper(Context))
        CurrentView = If(isMobile, "Mobile", "Desktop")
        AlternateView = If(isMobile, "Desktop", "Mobile")

        Dim url = GetRouteUrl("AspNet.FriendlyUrls.SwitchView", New With {.view = AlternateView})
        ' Encodes the raw URL so its own path and query stay a single parameter value; for
        ' example, /Page?x=1 becomes %2fPage%3fx%3d1.
        url &= "?ReturnUrl=" & HttpUtility.UrlEncode(Request.RawUrl)
        Me.SwitchUrl = url

    End Sub
End Class
