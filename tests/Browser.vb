Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions

''' <summary>Goes to the started site as a browser does: cookies kept, redirects followed, forms posted with their hidden fields.</summary>
Public Class Browser
    Private ReadOnly client As New HttpClient() With {
        .BaseAddress = New Uri("http://127.0.0.1:8080")}
    Public Address As Uri, Page As String

    Public Function Open(path As String) As Browser
        Return Load(client.GetAsync(path))
    End Function

    ' Posts the form with the submit button showing buttonText, if any, and the named field values.
    Public Function Post(buttonText As String, ParamArray fields As String()) As Browser
        Dim values = Regex.Matches(Page, "type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""").
            ToDictionary(Function(m) m.Groups(1).Value, Function(m) WebUtility.HtmlDecode(m.Groups(2).Value))
        If buttonText IsNot Nothing Then values(Regex.Match(Page, "name=""([^""]+)"" value=""" & buttonText & """").Groups(1).Value) = buttonText
        For i = 0 To fields.Length - 1 Step 2
            values(fields(i)) = fields(i + 1)
        Next
        Dim action = WebUtility.HtmlDecode(Regex.Match(Page, "<form method=""post""(?: action=""([^""]*)"")?").Groups(1).Value)
        Return Load(client.PostAsync(New Uri(Address, action), New FormUrlEncodedContent(values)))
    End Function

    Private Function Load(response As Task(Of HttpResponseMessage)) As Browser
        Address = response.Result.RequestMessage.RequestUri
        Page = response.Result.Content.ReadAsStringAsync().Result
        Return Me
    End Function
End Class
