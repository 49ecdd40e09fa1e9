Imports System.Security.Claims
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.AspNet.Identity
Imports Microsoft.Owin.Security

Public Class RegisterExternalLogin
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Kept in ViewState so the value survives postbacks. A missing value reads as an empty string,
    ''' never Nothing.
    ''' </summary>
    Property ProviderName() As String
        Get
            Dim name = CStr(ViewState("ProviderName"))
            Return If(name IsNot Nothing, name, String.Empty)
        End Get
        Private Set(value As String)
            ViewState("ProviderName") = value
        End Set
    End Property

    Property ProviderAccountKey() As String
        Get
            Dim accountKey = CStr(ViewState("ProviderAccountKey"))
            Return If(accountKey IsNot Nothing, accountKey, String.Empty)
        End Get
        Private Set(value As String)
            ViewState("ProviderAccountKey") = value
        End Set
    End Property

    Private Async Function RegisterExternalLoginAsync() As Task
        ProviderName = IdentityConfig.GetProviderNameFromRequest(Request)
        If String.IsNullOrEmpty(ProviderName) Then
            Response.Redirect("/Account/Login")
        End If

    End Function

    ''' <summary>
    ''' Any request whose provider name is missing or empty is sent to the login page.
    ''' Response.Redirect ends the request there.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ProviderName = IdentityConfig.GetProviderNameFromRequest(Request)
        If String.IsNullOrEmpty(ProviderName) Then
            Response.Redirect("/Account/Login")
        End If

        If Not IsPostBack Then
            ' Queued only on the first request. The task runs later in the page lifecycle than
            ' Load and repeats the provider-name check.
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

    End Function

    Private Sub CreateAndLoginUser()

        ' If a validator fails, no async task is queued and nothing is created.
        If (Not IsValid) Then

            Return
        End If


        RegisterAsyncTask(New PageAsyncTask(AddressOf CreateAndLoginUserAsync))
    End Sub
End Class
