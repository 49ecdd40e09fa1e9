Imports System.Security.Claims
Imports System.Web
Imports Microsoft.AspNet.Identity
Imports Microsoft.Owin.Security

''' <summary>The account stores, made on first use, and the sign-in steps the account pages share.</summary>
Public Class IdentityConfig
    Public Shared ReadOnly Users As New UserStore()
    Public Shared ReadOnly Secrets As New UserSecretStore()
    Public Shared ReadOnly Logins As New UserLoginStore()

    Public Shared Sub SignIn(context As HttpContext, userId As String, claims As IEnumerable(Of Claim), isPersistent As Boolean)
        Dim identity = New ClaimsIdentity(claims, "Application")
        identity.AddClaim(New Claim(ClaimTypes.NameIdentifier, userId))
        identity.AddClaim(New Claim(ClaimTypes.Name, Users.Find(userId).UserName))
        context.SignIn(identity, isPersistent)
    End Sub

    ''' <summary>Only a local URL is followed; any other goes to the Manage page.</summary>
    Public Shared Sub RedirectToReturnUrl(returnUrl As String, response As HttpResponse)
        If returnUrl IsNot Nothing AndAlso returnUrl.StartsWith("/") AndAlso Not returnUrl.StartsWith("//") AndAlso Not returnUrl.StartsWith("/\") Then
            response.Redirect(returnUrl)
        Else
            response.Redirect("~/Account/Manage")
        End If
    End Sub

    Public Shared Function GetProviderNameFromRequest(request As HttpRequest) As String
        Return request.QueryString("providerName")
    End Function
End Class
