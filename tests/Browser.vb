Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>A browser signed in to the host as a domain user: its own cookies, so its own session.</summary>
Public Class Browser
    Private ReadOnly Site As Site
    ''' <summary>
    ''' Cookies are public so that a test can add one, such as the login-domain cookie, before the
    ''' first Open.
    ''' </summary>
    Public ReadOnly Cookies As New CookieContainer
    Private ReadOnly Client As HttpClient
    Public Response As HttpResponseMessage
    Public Html As String = ""

    Public Sub New(site As Site, Optional signIn As String = "HQ\alice:Alice#Pass1")
        Me.Site = site
        ' Redirects are not followed, so a test reads the Location of the redirect response
        ' itself.
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = Cookies, .AllowAutoRedirect = False})
        Client.DefaultRequestHeaders.Authorization = New Headers.AuthenticationHeaderValue("Basic", Convert.ToBase64String(Encoding.UTF8.GetBytes(signIn)))
    End Sub

    Public Function Open(Optional query As String = "") As Browser
        Return Send(New HttpRequestMessage(HttpMethod.Get, Site.Url & query))
    End Function

    ''' <summary>Posts the form back as a browser does, raising the target's event, with fields ("name=value") changed.</summary>
    Public Function Post(target As String, ParamArray changes() As String) As Browser
        Dim fields As New Dictionary(Of String, String)
        ' Every named input is collected as a browser would submit it; an input marked disabled=
        ' is left out, as browsers omit disabled fields.
        For Each input As Match In Regex.Matches(Html, "<input [^>]*>")
            Dim name = Attribute(input.Value, "name")
            If name IsNot Nothing AndAlso Not input.Value.Contains("disabled=") Then fields(name) = If(Attribute(input.Value, "value"), "")
        Next
        ' A select adds a field only when its name comes straight after <select and one of its
        ' options is marked selected; that option's index value is posted.
        For Each list As Match In Regex.Matches(Html, "<select name=""([^""]+)"">.*?<option value=""(\d+)"" selected", RegexOptions.Singleline)
            fields(list.Groups(1).Value) = list.Groups(2).Value
        Next
        ' ASP.NET uses __EVENTTARGET to choose which control's postback event to raise, for
        ' example LogonButton or Timer1.
        fields("__EVENTTARGET") = target
        For Each change In changes
            ' Only the first = splits name from value, so "a=b=c" sets field a to "b=c".
            fields(change.Split("="c)(0)) = change.Substring(change.IndexOf("="c) + 1)
        Next
        ' The post goes to the URI of the last request, so a query such as ?page=2 is kept.
        Return Send(New HttpRequestMessage(HttpMethod.Post, Response.RequestMessage.RequestUri) With {.Content = New FormUrlEncodedContent(fields)})
    End Function

    Public ReadOnly Property Location As String
        Get
            ' This is Nothing when the last response carried no Location header.
            Return Response.Headers.Location?.OriginalString
        End Get
    End Property

    Public ReadOnly Property Status As String
        Get
            ' This gives the StatusLabel span's text, or "" when the page has no such span.
            Return Regex.Match(Html, "<span id=""StatusLabel""[^>]*>([^<]*)<").Groups(1).Value
        End Get
    End Property

    Public Shared Function Attribute(element As String, name As String) As String
        ' The match needs a space before the name and a double-quoted value; the result is Nothing
        ' when the attribute is absent, and HTML-decoded otherwise.
        Dim found = Regex.Match(element, " " & name & "=""([^""]*)""")
        Return If(found.Success, WebUtility.HtmlDecode(found.Groups(1).Value), Nothing)
    End Function

    Private Function Send(request As HttpRequestMessage) As Browser
        ' .Result blocks until the response arrives; each Send replaces Response and Html, so the
        ' next Post reads its fields from the page loaded last.
        Response = Client.SendAsync(request).Result
        Html = Response.Content.ReadAsStringAsync().Result
        Return Me
    End Function
End Class
