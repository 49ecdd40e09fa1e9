' Lets a signed-in user manage a local password and linked logins. On first load, Page_Load shows
' the change-password section when the user has a "Local" login, otherwise the set-password
' section. It also turns the "m" query value into a success message. The password handlers and
' RemoveLogin redirect back with an "m" code after success, so the message comes from a fresh GET.
' The logins list is bound through an object data source whose instance is this page, so GetLogins
' and RemoveLogin run with its User and Response.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web.ModelBinding
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.AspNet.Identity

Public Class Manage
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Backing field for the message; set only inside this class, from the "m" code in Page_Load.
    ''' </summary>
    Private m_SuccessMessage As String
    Property SuccessMessageText() As String
        Get
            Return m_SuccessMessage
        End Get
        Private Set(value As String)
            m_SuccessMessage = value
        End Set
    End Property

    ''' <summary>
    ''' True only when the user has more than one login, e.g. 2 logins gives True and 1 gives False;
    ''' recomputed by Page_Load and by GetLogins.
    ''' </summary>
    Private m_CanRemoveExternalLogins As Boolean
    Property CanRemoveExternalLogins() As Boolean
        Get
            Return m_CanRemoveExternalLogins
        End Get
        Private Set(value As Boolean)
            m_CanRemoveExternalLogins = value
        End Set
    End Property

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not IsPostBack Then
            ' Determine the sections to render
            Dim localUserName = IdentityConfig.Logins.GetProviderKey(User.Identity.GetUserId, "Local")
            If localUserName IsNot Nothing Then
                changePasswordHolder.Visible = True
                ' changePassword_Click later reads this label as the user name whose secret it
                ' looks up and updates.
                changePasswordUserName.Text = localUserName
            Else
                setPassword.Visible = True
                changePasswordHolder.Visible = False
            End If

            ' Render success message
            CanRemoveExternalLogins = IdentityConfig.Logins.GetLogins(User.Identity.GetUserId).Count > 1
            Dim message As String = Request.QueryString("m")
            If message IsNot Nothing Then
                ' Strip the query string from action
                Form.Action = ResolveUrl("~/Account/Manage")

                ' Unknown codes map to an empty string, e.g. m=Foo gives String.Empty, which hides
                ' the message in the next step.
                Select Case message
                    Case "ChangePwdSuccess"
                        SuccessMessageText = "Your password has been changed."
                    Case "SetPwdSuccess"
                        SuccessMessageText = "Your password has been set."
                    Case "RemoveLoginSuccess"
                        SuccessMessageText = "The external login was removed."
                    Case Else
                        SuccessMessageText = String.Empty
                End Select
                successMessage.Visible = Not String.IsNullOrEmpty(SuccessMessageText)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each failed check writes FailureText and stops, so the secret is updated only after it is
    ''' found and the current password validates.
    ''' </summary>
    Protected Sub changePassword_Click(sender As Object, e As EventArgs)
        If IsValid Then
            ' Check if the old password was correct and get the secret record
            Dim secret = IdentityConfig.Secrets.Find(changePasswordUserName.Text)
            If secret Is Nothing Then
                FailureText.Text = "Error finding user"
                Return
            End If

            ' Validate that the current password is correct
            If Not IdentityConfig.Secrets.Validate(changePasswordUserName.Text, CurrentPassword.Text) Then
                FailureText.Text = "Current password does not match"
                Return
            End If

            ' Update the secret and save it to the DB
            If IdentityConfig.Secrets.UpdateSecret(changePasswordUserName.Text, NewPassword.Text) Then
                Response.Redirect("~/Account/Manage?m=ChangePwdSuccess")
            Else
                FailureText.Text = "Change password failed"
            End If
        End If
    End Sub
    Protected Sub setPassword_Click(sender As Object, e As EventArgs)
        If IsValid Then
            ' Create the local secret and add as a login 
            Dim userName = User.Identity.GetUserName
            ' AndAlso short-circuits: if Create returns False, no "Local" login is added and the
            ' failure text is shown.
            Dim result = IdentityConfig.Secrets.Create(New UserSecret(userName, password.Text)) AndAlso
                            IdentityConfig.Logins.Add(New UserLogin(User.Identity.GetUserId(), "Local", userName))
            If result Then
                Response.Redirect("~/Account/Manage?m=SetPwdSuccess")
            Else
                FailureText.Text = "Failed to set password"
            End If
        End If
    End Sub


    Public Function GetLogins() As IEnumerable(Of IUserLogin)
        Dim result = IdentityConfig.Logins.GetLogins(User.Identity.GetUserId)
        ' Recomputed here because the data source calls this on binding, which keeps the flag in
        ' step with the list actually shown.
        CanRemoveExternalLogins = result.Count > 1
        Return result
    End Function

    Public Sub RemoveLogin(loginProvider As String, providerKey As String)
        ' A failed removal leaves the message empty, so the redirect goes to the plain page and no
        ' success message appears.
        Dim message = If(IdentityConfig.Logins.Remove(User.Identity.GetUserId(), loginProvider, providerKey), "?m=RemoveLoginSuccess", String.Empty)
        If loginProvider = "Local" AndAlso message <> String.Empty Then
            ' For a "Local" login the provider key is the user name, so this also deletes the
            ' password secret, and only after the login was removed.
            IdentityConfig.Secrets.Delete(providerKey)
        End If
        Response.Redirect("~/Account/Manage" & message)
    End Sub

    ' The data source works on this page, as model binding did.
    Protected Sub loginsSource_ObjectCreating(sender As Object, e As ObjectDataSourceEventArgs)
        ' Hands the data source this page instead of a new instance, so its calls to GetLogins and
        ' RemoveLogin use this request's context.
        e.ObjectInstance = Me
    End Sub
End Class
