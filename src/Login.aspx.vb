Imports System.Security.Claims
Imports System.Web.UI.WebControls

''' <summary>Signs in with a local password, finding the user by the "Local" login keyed by the name.</summary>
Public Class Login
    Inherits System.Web.UI.Page

    Protected WithEvents UserName As TextBox
    Protected WithEvents Password As TextBox
    Protected WithEvents FailureText As Literal

    Protected Sub LogIn_Click(sender As Object, e As EventArgs)
        If IsValid Then
            If IdentityConfig.Secrets.Validate(UserName.Text, Password.Text) Then
                IdentityConfig.SignIn(Context, IdentityConfig.Logins.GetUserId("Local", UserName.Text), New Claim() {}, False)
                IdentityConfig.RedirectToReturnUrl(Request.QueryString("ReturnUrl"), Response)
            Else
                FailureText.Text = "Invalid username or password."
            End If
        End If
    End Sub
End Class
