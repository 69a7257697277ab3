' Provides first-load behaviour for pages that inherit this type. It passes the current path to
' QuerySessionStatus, sets the title from session, and picks a custom or default logo image.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports System.Web.SessionState
Imports Passwordstate.Common

Partial Class help_usermanual_Default
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then

            QuerySessionStatus(Page.Request.Url.AbsolutePath)

            Page.Title = HttpUtility.HtmlEncode(Session("PageTitle"))

            ' An empty custom file name falls back to the default logo path.
            If Session("CustomLogoFileName").ToString <> "" Then
                PasswordstateLogo.Attributes.Item("src") = "/images/logos/" & Session("CustomLogoFileName").ToString
            Else
                PasswordstateLogo.Attributes.Item("src") = "/images/logos/passwordstate_logo.png"
            End If

        End If
    End Sub
End Class
