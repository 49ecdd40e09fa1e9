Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>One test a job, through the started site, each with users of its own.</summary>
Public Class AccountTests
    ''' <summary>
    ''' Each test makes its own user, because the stores live for the whole process and refuse a
    ''' taken name; the name is "user" plus the first 8 hex digits of a new GUID, such as
    ''' "user3f2a9c1b".
    ''' </summary>
    Private Shared Function NewName() As String
        Return "user" & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>
    ''' Each call starts a new Browser with an empty cookie jar, so the result is a separate
    ''' session. Leaving out confirm repeats the password, so only an explicit confirm can cause a
    ''' mismatch.
    ''' </summary>
    Private Shared Function Register(name As String, password As String, Optional confirm As String = Nothing) As Browser
        Return New Browser().Open("/Account/Register").Post("Register", "UserName", name, "Password", password, "ConfirmPassword", If(confirm, password))
    End Function

    Private Shared Function SignIn(name As String, password As String, Optional path As String = "/Account/Login") As Browser
        Return New Browser().Open(path).Post("Log in", "UserName", name, "Password", password)
    End Function

    ''' <summary>
    ''' A good password with no ReturnUrl redirects to /Account/Manage. A bad one stays on the Login
    ''' page with the failure text.
    ''' </summary>
    Private Shared Function SignsIn(name As String, password As String) As Boolean
        Return SignIn(name, password).Address.AbsolutePath = "/Account/Manage"
    End Function

    ' Chooses the provider on Login and gives the account name to the sign-in service stand-in.
    Private Shared Function ExternalSignIn(provider As String, account As String) As Browser
        Return New Browser().Open("/Account/Login").Post(Nothing, "provider", provider).Post(Nothing, "account", account)
    End Function

    Private Shared Function RegisterExternal(provider As String, name As String) As Browser
        ' This posts the name on the RegisterExternalLogin page that the external sign-in lands
        ' on, which creates the user and the external login.
        Return ExternalSignIn(provider, name).Post("Log in", "userName", name)
    End Function

    <Fact>
    Public Sub RegisterSignsInAndManageShowsTheChangePasswordSection()
        Dim name = NewName()
        ' A mismatched confirmation leaves the browser on the posted-back page, whose path keeps
        ' the .aspx extension, unlike the extensionless redirect targets.
        Assert.Equal("/Account/Register.aspx", Register(name, "a", "b").Address.AbsolutePath)
        Dim browser = Register(name, "first-pass")
        Assert.Equal("/Account/Manage", browser.Address.AbsolutePath)
        Assert.Contains("changePasswordUserName"">" & name & "<", browser.Page)
        ' A user who has a local password is shown the change-password section and not the
        ' set-password one.
        Assert.DoesNotContain("Set Password", browser.Page)
    End Sub

    <Fact>
    Public Sub SignInGoesToTheReturnUrlOrManageAndRefusesAWrongPassword()
        Dim name = NewName()
        Register(name, "right-pass")
        Assert.Contains("Invalid username or password.", SignIn(name, "wrong-pass").Page)
        ' The ReturnUrl decodes to "/Account/Manage?m=SetPwdSuccess". It starts with a single
        ' slash, so it is followed, and Manage shows the message for that m.
        Assert.Contains("Your password has been set.", SignIn(name, "right-pass", "/Account/Login?ReturnUrl=%2FAccount%2FManage%3Fm%3DSetPwdSuccess").Page)
    End Sub

    <Fact>
    Public Sub ManageSendsAnonymousToLoginAndShowsOnlyKnownMessages()
        Dim name = NewName()
        Register(name, "a-pass")
        Dim browser = New Browser().Open("/Account/Manage?m=ChangePwdSuccess")
        ' The anonymous request's 401 is turned into a redirect to Login, with the raw URL,
        ' including m, kept as ReturnUrl. Logging in then returns to it.
        Assert.Equal("/Account/Login", browser.Address.AbsolutePath)
        Assert.Contains("Your password has been changed.", browser.Post("Log in", "UserName", name, "Password", "a-pass").Page)
        ' The same browser keeps its cookie, so this visit is signed in, and an unknown m shows no
        ' message.
        Assert.DoesNotContain("Your password has been", browser.Open("/Account/Manage?m=Unknown").Page)
    End Sub

    <Fact>
    Public Sub ChangePasswordNeedsTheCurrentOneAndReplacesIt()
        Dim name = NewName()
        Dim browser = Register(name, "old-pass")
        ' The mismatch is reported even though the current password is right. A wrong current
        ' password is tried next, and only then the right one.
        Assert.Contains("do not match", browser.Post("Change password", "CurrentPassword", "old-pass", "NewPassword", "new-pass", "ConfirmNewPassword", "other").Page)
        browser.Post("Change password", "CurrentPassword", "not-it", "NewPassword", "new-pass", "ConfirmNewPassword", "new-pass")
        Assert.Contains("Current password does not match", browser.Page)
        browser.Post("Change password", "CurrentPassword", "old-pass", "NewPassword", "new-pass", "ConfirmNewPassword", "new-pass")
        Assert.Contains("Your password has been changed.", browser.Page)
        Assert.True(SignsIn(name, "new-pass"))
        Assert.False(SignsIn(name, "old-pass"))
    End Sub

    <Fact>
    Public Sub LoginListsTheProvidersAndOneLeadsBackToRegisterExternalLogin()
        Dim browser = New Browser().Open("/Account/Login")
        Assert.Contains("name=""provider"" value=""Google""", browser.Page)
        Assert.Contains("name=""provider"" value=""Microsoft""", browser.Page)
        Assert.Equal("/ExternalSignIn", browser.Post(Nothing, "provider", "Microsoft").Address.AbsolutePath)
        browser.Post(Nothing, "account", "carol")
        Assert.Equal("/Account/RegisterExternalLogin?providerName=Microsoft", browser.Address.PathAndQuery)
        ' Without the providerName query, the page sends the browser back to Login.
        Assert.Equal("/Account/Login", browser.Open("/Account/RegisterExternalLogin").Address.AbsolutePath)
    End Sub

    <Fact>
    Public Sub RegisterExternalLoginCreatesTheUserOnceAndSignsInAfter()
        Dim name = NewName()
        Dim browser = ExternalSignIn("Google", name)
        Assert.Contains("value=""" & name & """", browser.Page)
        ' The first visit for an unknown account offers its name for registration, and Cancel
        ' leads back to Login.
        Assert.Equal("/Account/Login", browser.Post("Cancel").Address.AbsolutePath)
        Assert.Contains("<td>Google</td>", RegisterExternal("Google", name).Page)
        ' The second external sign-in for the same account goes straight to Manage with the Google
        ' login listed.
        Assert.Contains("<td>Google</td>", ExternalSignIn("Google", name).Page)
    End Sub

    <Fact>
    Public Sub SetPasswordAddsTheLocalLogin()
        Dim name = NewName()
        Dim browser = RegisterExternal("Google", name)
        ' A user whose only login is external is shown no Remove button.
        Assert.DoesNotContain("value=""Remove""", browser.Page)
        browser.Post("Set Password", "password", "set-pass", "confirmPassword", "set-pass")
        Assert.Contains("Your password has been set.", browser.Page)
        Assert.Contains("changePasswordUserName"">" & name & "<", browser.Page)
        ' Setting a password adds the "Local" login keyed by the name, which Login uses to find
        ' the user.
        Assert.True(SignsIn(name, "set-pass"))
    End Sub

    <Fact>
    Public Sub RemovingTheLocalLoginDeletesItsPassword()
        Dim name = NewName()
        Dim browser = RegisterExternal("Microsoft", name).Post("Set Password", "password", "set-pass", "confirmPassword", "set-pass")
        ' This takes the generated name of the Remove button in the Local row.
        Dim remove = Regex.Match(browser.Page, "<td>Local</td>\s*<td><input type=""submit"" name=""([^""]+)""").Groups(1).Value
        Dim other = Register(NewName(), "other-pass")
        other.Page = browser.Page
        other.Post(Nothing, remove, "Remove")
        ' Another signed-in user posts the first user's form, hidden fields included, and the
        ' first user's password must still work afterwards.
        Assert.True(SignsIn(name, "set-pass"))
        browser.Post(Nothing, remove, "Remove")
        Assert.Contains("The external login was removed.", browser.Page)
        Assert.DoesNotContain("<td>Local</td>", browser.Page)
        ' When the owner removes the Local login, its password goes too, so password sign-in then
        ' fails.
        Assert.Contains("Invalid username or password.", SignIn(name, "set-pass").Page)
    End Sub
End Class
