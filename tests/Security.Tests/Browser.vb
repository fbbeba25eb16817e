''' <summary>
''' A browser session on one served part: it keeps the cookies and the last page, and posts that
''' page's form back the way a browser does.
''' </summary>
Public Class Browser
    Private ReadOnly Client As HttpClient
    Public Url As Uri
    Public Html As String

    Public Sub New(ByVal port As Integer)
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
        Client.BaseAddress = New Uri("http://127.0.0.1:" & port & "/")
    End Sub

    Public Function Open(ByVal path As String) As String
        Return Read(Client.GetAsync(path).Result)
    End Function

    ''' <summary>
    ''' Posts the page's hidden and text fields, with the given name/value pairs put over them.
    ''' </summary>
    Public Function PostBack(ByVal ParamArray fields As String()) As String
        Dim form As New Dictionary(Of String, String)
        For Each tag As Match In Regex.Matches(Html, "<input [^>]*type=""(?:hidden|text)""[^>]*>")
            form(Regex.Match(tag.Value, "name=""([^""]*)""").Groups(1).Value) =
                WebUtility.HtmlDecode(Regex.Match(tag.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        For i = 0 To fields.Length - 1 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        Return Read(Client.PostAsync(Url, New FormUrlEncodedContent(form)).Result)
    End Function

    ''' <summary>
    ''' Clicks a link button or a grid command, as the page's __doPostBack does.
    ''' </summary>
    Public Function Click(ByVal target As String, ByVal ParamArray fields As String()) As String
        Return PostBack({"__EVENTTARGET", target, "__EVENTARGUMENT", ""}.Concat(fields).ToArray())
    End Function

    Public Function Label(ByVal id As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(Html, "<span id=""" & id & """>([^<]*)</span>").Groups(1).Value)
    End Function

    Private Function Read(ByVal response As HttpResponseMessage) As String
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Url = response.RequestMessage.RequestUri
        Html = response.Content.ReadAsStringAsync().Result
        Return Html
    End Function
End Class
