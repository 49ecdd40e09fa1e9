' Stand-in for the OWIN security API (Katana's cookie and external-login middleware), not served: an
' IHttpModule in the middleware's place, which also serves /ExternalSignIn, a plain stand-in for the
' external sign-in services that asks only for an account name.
Imports System.Runtime.CompilerServices
Imports System.Security.Claims
Imports System.Web
Imports System.Web.Configuration
Imports System.Web.Security

Namespace Global.Microsoft.Owin.Security
    Public Class AuthenticationExtra
        Public Property RedirectUrl As String
    End Class

    Public Class AuthenticationDescription
        Public Sub New(authenticationType As String)
            Properties("AuthenticationType") = authenticationType
        End Sub
        Public ReadOnly Property Properties As New Dictionary(Of String, Object)
    End Class

    Public Module HttpContextExtensions
        Friend Const SignInService = "/ExternalSignIn"

        <Extension>
        Public Function GetExternalAuthenticationTypes(context As HttpContext) As IEnumerable(Of AuthenticationDescription)
            Return WebConfigurationManager.AppSettings("ExternalProviders").Split(","c).Select(Function(name) New AuthenticationDescription(name))
        End Function

        ' Remembered for the module, which turns the request's 401 into a visit to the sign-in service.
        <Extension>
        Public Sub Challenge(context As HttpContext, authenticationTypes As String(), extra As AuthenticationExtra)
            context.Items(SignInService) = SignInService & "?provider=" & HttpUtility.UrlEncode(authenticationTypes(0)) &
                "&returnUrl=" & HttpUtility.UrlEncode(extra.RedirectUrl)
        End Sub

        <Extension>
        Public Sub SignIn(context As HttpContext, identity As ClaimsIdentity, isPersistent As Boolean)
            WriteCookie(context, "Application", identity, isPersistent)
        End Sub

        <Extension>
        Public Function GetExternalIdentity(context As HttpContext) As Task(Of ClaimsIdentity)
            Return Task.FromResult(ReadCookie(context, "External"))
        End Function

        ' The claims, a "type<TAB>value" line each, in an encrypted forms ticket.
        Friend Sub WriteCookie(context As HttpContext, name As String, identity As ClaimsIdentity, isPersistent As Boolean)
            Dim data = String.Join(vbLf, identity.Claims.Select(Function(c) c.Type & vbTab & c.Value))
            Dim ticket = New FormsAuthenticationTicket(1, identity.AuthenticationType, Date.Now, Date.Now.AddDays(14), isPersistent, data)
            Dim cookie = New HttpCookie(name, FormsAuthentication.Encrypt(ticket)) With {.HttpOnly = True}
            If isPersistent Then cookie.Expires = ticket.Expiration
            context.Response.Cookies.Add(cookie)
        End Sub

        ' Nothing where the cookie is missing, expired or unreadable (as after a restart).
        Friend Function ReadCookie(context As HttpContext, name As String) As ClaimsIdentity
            Try
                Dim ticket = FormsAuthentication.Decrypt(context.Request.Cookies(name).Value)
                If ticket.Expired Then Return Nothing
                Return New ClaimsIdentity(ticket.UserData.Split(CChar(vbLf)).Select(Function(line) New Claim(line.Split(CChar(vbTab))(0), line.Split(CChar(vbTab))(1))), ticket.Name)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Module

    Public Class AuthenticationModule
        Implements IHttpModule

        Public Sub Init(application As HttpApplication) Implements IHttpModule.Init
            AddHandler application.BeginRequest, Sub() ServeSignIn(application)
            AddHandler application.EndRequest, Sub() RedirectUnauthorized(application.Context)
            ' A request without a readable cookie stays anonymous.
            AddHandler application.AuthenticateRequest,
                Sub()
                    Dim identity = ReadCookie(application.Context, "Application")
                    If identity IsNot Nothing Then application.Context.User = New ClaimsPrincipal(identity)
                End Sub
        End Sub

        ' A 401 after a Challenge goes to the sign-in service, any other to the login page.
        Private Shared Sub RedirectUnauthorized(context As HttpContext)
            If context.Response.StatusCode <> 401 Then Return
            context.Response.ClearContent()
            context.Response.Redirect(If(CStr(context.Items(SignInService)),
                "/Account/Login?ReturnUrl=" & HttpUtility.UrlEncode(context.Request.RawUrl)), False)
        End Sub

        ' Its form's post sets the external cookie, the name typed as key and name, and goes back.
        Private Shared Sub ServeSignIn(application As HttpApplication)
            Dim request = application.Request
            If request.Path <> SignInService Then Return
            Dim account = request.Form("account"), provider = request.QueryString("provider")
            If String.IsNullOrEmpty(account) Then
                application.Response.Write("<form method=""post"">" & HttpUtility.HtmlEncode(provider) & " account name <input name=""account""> <button>Sign in</button></form>")
            Else
                WriteCookie(application.Context, "External", New ClaimsIdentity({New Claim(ClaimTypes.NameIdentifier, account), New Claim(ClaimTypes.Name, account)}, provider), False)
                application.Response.Redirect(request.QueryString("returnUrl"), False)
            End If
            application.CompleteRequest()
        End Sub

        Public Sub Dispose() Implements IHttpModule.Dispose
        End Sub
    End Class
End Namespace
