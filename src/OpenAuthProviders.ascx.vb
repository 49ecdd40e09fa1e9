' User control that lists the available external authentication types and starts sign-in with the
' one posted back. GetProviderNames reads each type's "AuthenticationType" property. A postback
' that carries a "provider" form field issues a challenge for that provider, returning to
' RegisterExternalLogin with the provider name.
Imports System.Collections.Generic
Imports System.Web
Imports System.Web.ModelBinding
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.Owin.Security

Public Class OpenAuthProvider
    Inherits System.Web.UI.UserControl

    Property ReturnUrl As String

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If IsPostBack Then
            Dim provider = Request.Form("provider")
            If provider Is Nothing Then
                Return
            End If

            ' Request a redirect to the external login provider
            Context.Challenge(New String() {provider}, New AuthenticationExtra() With {
                .RedirectUrl = "/Account/RegisterExternalLogin?providerName=" & provider
            })
            ' The authentication middleware acts on the challenge for a 401 response; ending here
            ' skips the rest of the page.
            Response.StatusCode = 401
            Response.End()
        End If
    End Sub

    Public Function GetProviderNames() As IEnumerable(Of String)
        Return Context.GetExternalAuthenticationTypes().Select(Function(t) t.Properties("AuthenticationType").ToString())
    End Function
End Class
