' Completes sign-in through an external provider. Page_Load reads the provider name on every
' request and keeps it in ViewState. On the first GET it queues a task that reads the external
' identity and stores its NameIdentifier value as the account key. An already linked account signs
' straight in; otherwise the user-name box is prefilled. A valid logIn postback queues a task that
' creates the user, links the login with the saved provider and key, then signs in and redirects.
' Cancel only redirects.
Imports System.Security.Claims
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.AspNet.Identity
Imports Microsoft.Owin.Security

Public Class RegisterExternalLogin
    Inherits System.Web.UI.Page

    Property ProviderName() As String
        Get
            ' A missing ViewState entry yields an empty string rather than Nothing, so callers
            ' test with IsNullOrEmpty.
            Return If(CStr(ViewState("ProviderName")), String.Empty)
        End Get
        Private Set(value As String)
            ViewState("ProviderName") = value
        End Set
    End Property

    Property ProviderAccountKey() As String
        Get
            Return If(CStr(ViewState("ProviderAccountKey")), String.Empty)
        End Get
        Private Set(value As String)
            ' ViewState carries the key to the logIn postback, since it is read from the external
            ' identity only on the first load.
            ViewState("ProviderAccountKey") = value
        End Set
    End Property

    Private Async Function RegisterExternalLoginAsync() As Task
        ProviderName = IdentityConfig.GetProviderNameFromRequest(Request)
        If String.IsNullOrEmpty(ProviderName) Then
            Response.Redirect("/Account/Login")
        End If

        Dim identity = Await Context.GetExternalIdentity()
        If identity Is Nothing Then
            Response.Redirect("/Account/Login")
        End If
        ProviderAccountKey = identity.FindFirst(ClaimTypes.NameIdentifier).Value

        ' An external account that already has a login here signs straight in to its user.
        Dim userId = IdentityConfig.Logins.GetUserId(ProviderName, ProviderAccountKey)
        If userId IsNot Nothing Then
            IdentityConfig.SignIn(Context, userId, New Claim() {}, False)
            IdentityConfig.RedirectToReturnUrl(Request.QueryString("ReturnUrl"), Response)
        Else
            ' New account: the external identity's name becomes the suggested user name.
            userName.Text = identity.Name
        End If
    End Function

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ProviderName = IdentityConfig.GetProviderNameFromRequest(Request)
        If String.IsNullOrEmpty(ProviderName) Then
            Response.Redirect("/Account/Login")
        End If

        If Not IsPostBack Then
            ' The task runs later in the page lifecycle, and only on the first GET.
            RegisterAsyncTask(New PageAsyncTask(AddressOf RegisterExternalLoginAsync))
        End If
    End Sub

    Protected Sub logIn_Click(sender As Object, e As EventArgs)
        CreateAndLoginUser()
    End Sub

    Protected Sub cancel_Click(sender As Object, e As EventArgs)
        IdentityConfig.RedirectToReturnUrl(Request.QueryString("ReturnUrl"), Response)
    End Sub

    Private Async Function CreateAndLoginUserAsync() As Task
        Dim user = New User(userName.Text)
        IdentityConfig.Users.Create(user)
        ' ProviderName was set by this request's Page_Load, and ProviderAccountKey is restored
        ' from ViewState.
        IdentityConfig.Logins.Add(New UserLogin(user.Id, ProviderName, ProviderAccountKey))
        IdentityConfig.SignIn(Context, user.Id, New Claim() {}, False)
        IdentityConfig.RedirectToReturnUrl(Request.QueryString("ReturnUrl"), Response)
    End Function

    Private Sub CreateAndLoginUser()
        If Not IsValid Then
            Return
        End If

        ' Queued as an async page task, so it runs only when page validation passed.
        RegisterAsyncTask(New PageAsyncTask(AddressOf CreateAndLoginUserAsync))
    End Sub
End Class
