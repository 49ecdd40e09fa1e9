' Stand-in for the ASP.NET Identity preview API (Microsoft.AspNet.Identity), which no registry serves:
' users, password secrets and logins, kept in memory for the life of the process.
Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices
Imports System.Security.Claims
Imports System.Security.Cryptography
Imports System.Security.Principal

Namespace Global.Microsoft.AspNet.Identity
    Public Class User
        Public Sub New(userName As String)
            Me.UserName = userName
        End Sub
        Public Property Id As String = Guid.NewGuid().ToString()
        Public Property UserName As String
    End Class

    Public Class UserSecret
        Public Sub New(userName As String, secret As String)
            Me.UserName = userName
            Me.Secret = secret
        End Sub
        Public Property UserName As String
        Public Property Secret As String
    End Class

    Public Interface IUserLogin
        ReadOnly Property UserId As String
        ReadOnly Property LoginProvider As String
        ReadOnly Property ProviderKey As String
    End Interface

    Public Class UserLogin
        Implements IUserLogin
        Public Sub New(userId As String, loginProvider As String, providerKey As String)
            Me.UserId = userId
            Me.LoginProvider = loginProvider
            Me.ProviderKey = providerKey
        End Sub
        Public ReadOnly Property UserId As String Implements IUserLogin.UserId
        Public ReadOnly Property LoginProvider As String Implements IUserLogin.LoginProvider
        Public ReadOnly Property ProviderKey As String Implements IUserLogin.ProviderKey
    End Class

    Public Class UserStore
        Private ReadOnly usersByName As New ConcurrentDictionary(Of String, User)

        ' An empty or taken name is refused by throwing, as a unique column would.
        Public Sub Create(user As User)
            If String.IsNullOrEmpty(user.UserName) OrElse Not usersByName.TryAdd(user.UserName, user) Then
                Throw New InvalidOperationException("User name empty or taken: " & user.UserName)
            End If
        End Sub

        Public Function Find(userId As String) As User
            Return usersByName.Values.FirstOrDefault(Function(u) u.Id = userId)
        End Function
    End Class

    ' Keeps each secret salted and hashed, never as it was given.
    Public Class UserSecretStore
        Private ReadOnly secrets As New ConcurrentDictionary(Of String, UserSecret)

        Public Function Create(secret As UserSecret) As Boolean
            Return secrets.TryAdd(secret.UserName, New UserSecret(secret.UserName, Hash(secret.Secret)))
        End Function

        Public Function Find(userName As String) As UserSecret
            Dim secret As UserSecret = Nothing
            secrets.TryGetValue(userName, secret)
            Return secret
        End Function

        Public Function Validate(userName As String, password As String) As Boolean
            Dim secret = Find(userName)
            Return secret IsNot Nothing AndAlso secret.Secret = Hash(password, secret.Secret.Split(":"c)(0))
        End Function

        Public Function UpdateSecret(userName As String, newSecret As String) As Boolean
            Dim secret = Find(userName)
            Return secret IsNot Nothing AndAlso secrets.TryUpdate(userName, New UserSecret(userName, Hash(newSecret)), secret)
        End Function

        Public Function Delete(userName As String) As Boolean
            Dim secret As UserSecret = Nothing
            Return secrets.TryRemove(userName, secret)
        End Function

        ' "salt:hash" in Base64, with a new random salt where none is given.
        Private Shared Function Hash(password As String, Optional salt As String = Nothing) As String
            Using derived = If(salt Is Nothing, New Rfc2898DeriveBytes(password, 16, 10000), New Rfc2898DeriveBytes(password, Convert.FromBase64String(salt), 10000))
                Return Convert.ToBase64String(derived.Salt) & ":" & Convert.ToBase64String(derived.GetBytes(32))
            End Using
        End Function
    End Class

    Public Class UserLoginStore
        ' Keyed by provider and provider key, so that each such pair belongs to one login.
        Private ReadOnly logins As New ConcurrentDictionary(Of String, IUserLogin)

        Public Function Add(login As IUserLogin) As Boolean
            Return logins.TryAdd(login.LoginProvider & vbLf & login.ProviderKey, login)
        End Function

        Public Function GetLogins(userId As String) As IList(Of IUserLogin)
            Return logins.Values.Where(Function(l) l.UserId = userId).ToList()
        End Function

        Public Function GetProviderKey(userId As String, loginProvider As String) As String
            Return GetLogins(userId).Where(Function(l) l.LoginProvider = loginProvider).Select(Function(l) l.ProviderKey).FirstOrDefault()
        End Function

        Public Function GetUserId(loginProvider As String, providerKey As String) As String
            Dim login As IUserLogin = Nothing
            Return If(logins.TryGetValue(loginProvider & vbLf & providerKey, login), login.UserId, Nothing)
        End Function

        Public Function Remove(userId As String, loginProvider As String, providerKey As String) As Boolean
            Dim login As IUserLogin = Nothing
            Return GetUserId(loginProvider, providerKey) = userId AndAlso logins.TryRemove(loginProvider & vbLf & providerKey, login)
        End Function
    End Class

    Public Module IdentityExtensions
        <Extension>
        Public Function GetUserId(identity As IIdentity) As String
            Return TryCast(identity, ClaimsIdentity)?.FindFirst(ClaimTypes.NameIdentifier)?.Value
        End Function

        <Extension>
        Public Function GetUserName(identity As IIdentity) As String
            Return identity.Name
        End Function
    End Module
End Namespace
