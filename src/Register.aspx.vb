' Creates a local account from the registration form. The order is: user record, password secret
' keyed by the user name, then a "Local" login whose key is that same name. After these steps the
' user is signed in without a persistent cookie and sent to ReturnUrl.
Imports System.Linq
Imports System.Security.Claims
Imports System.Web
Imports System.Web.ModelBinding
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.Entity.Validation
Imports Microsoft.AspNet.Identity
Imports Microsoft.Owin.Security

Public Class Register
    Inherits System.Web.UI.Page

    Protected Sub CreateUser(sender As Object, e As EventArgs)
        If Not IsValid Then Return
        Dim newUserName = UserName.Text

        ' Add base login
        Dim newUser As User
        Try
            newUser = New User(newUserName)
            newUser.UserName = newUserName

            IdentityConfig.Users.Create(newUser)

            ' A failed secret stops here, before the login is added and before any sign-in.
            If Not IdentityConfig.Secrets.Create(New UserSecret(newUserName, Password.Text)) Then
                ErrorMessage.Text = "Failed to set password"
                Return
            End If
            ' The key equals the user name, which is what Manage later looks up for "Local".
            IdentityConfig.Logins.Add(New UserLogin(newUser.Id, "Local", newUserName))

            ' Sign-in user
            IdentityConfig.SignIn(Context, newUser.Id, New Claim() {}, False)

            ' Redirect to the appropriate page
            IdentityConfig.RedirectToReturnUrl(Request.QueryString("ReturnUrl"), Response)

        Catch ex As DbEntityValidationException
            ' Only the first error of the first invalid entity is shown.
            ErrorMessage.Text = ex.EntityValidationErrors.First().ValidationErrors.First().ErrorMessage
        End Try
    End Sub
End Class
