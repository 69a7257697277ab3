''' <summary>
''' Exercises the help page over HTTP against the two running sites that xUnit builds once through
''' the Sites fixture and hands to the constructor. The DefaultLogo site covers title encoding, the
''' fallback logo, the help frame and whether each linked file is served. The CustomLogo site covers
''' the custom logo on a first request and after a postback, and the refusal of markup in the query
''' string. Each call blocks on Result, so a response is complete before it is asserted.
''' </summary>
Public Class PageTests
    Implements IClassFixture(Of Sites)

    Private ReadOnly sites As Sites
    Private ReadOnly client As New HttpClient()

    Public Sub New(ByVal sites As Sites)
        ' The sites keep running until the fixture is disposed, so every test in the class reuses
        ' the same two servers.
        Me.sites = sites
    End Sub

    <Fact>
    Public Sub Page_ShowsTheTitleSettingAndTheDefaultLogoWhenNoLogoIsSet()
        Dim response As HttpResponseMessage = client.GetAsync(sites.DefaultLogo.Address).Result
        Dim html As String = response.Content.ReadAsStringAsync().Result

        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Assert.Contains("<!DOCTYPE html>", html)
        ' The setting holds a bare &, so the page must HTML-encode it, and \s* lets the title sit
        ' on its own line.
        Assert.Matches("<title>\s*User &amp; Admin Manual\s*</title>", html)
        Assert.Contains("<img src=""/images/logos/passwordstate_logo.png"" id=""PasswordstateLogo""", html)
        Assert.Contains("<iframe id=""help_frame"" name=""help_frame"" src=""indexhome.html""", html)
    End Sub

    <Fact>
    Public Sub Page_ShowsTheCustomLogoSetting()
        Dim html As String = client.GetStringAsync(sites.CustomLogo.Address).Result

        Assert.Contains("<img src=""/images/logos/custom.png"" id=""PasswordstateLogo""", html)
    End Sub

    <Fact>
    Public Sub Postback_KeepsTheCustomLogo()
        Dim html As String = client.GetStringAsync(sites.CustomLogo.Address).Result
        ' Group 1 is the encoded view state, and sending it back makes the POST a postback, which
        ' must still render the custom logo.
        Dim viewState As String = Regex.Match(html, "id=""__VIEWSTATE"" value=""([^""]*)""").Groups(1).Value
        Dim form As New FormUrlEncodedContent({New KeyValuePair(Of String, String)("__VIEWSTATE", viewState)})

        Dim response As HttpResponseMessage = client.PostAsync(sites.CustomLogo.Address, form).Result

        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Assert.Contains("<img src=""/images/logos/custom.png"" id=""PasswordstateLogo""", response.Content.ReadAsStringAsync().Result)
    End Sub

    <Fact>
    Public Sub ScriptInTheQueryString_IsRefusedByRequestValidation()
        ' Request validation rejects the < before the page runs, which gives a 500 whose error
        ' page names the exception.
        Dim response As HttpResponseMessage = client.GetAsync(sites.CustomLogo.Address.ToString() & "?q=<script>").Result

        Assert.Equal(HttpStatusCode.InternalServerError, response.StatusCode)
        Assert.Contains("HttpRequestValidationException", response.Content.ReadAsStringAsync().Result)
    End Sub

    <Fact>
    Public Sub FilesThatThePageLinks_AreServed()
        Dim html As String = client.GetStringAsync(sites.DefaultLogo.Address).Result
        Dim links As MatchCollection = Regex.Matches(html, "(?:href|src)=""([^""]+)""")

        ' The favicon, the stylesheet, jQuery, the default logo and the manual's start page.
        Assert.Equal(5, links.Count)
        For Each link As Match In links
            ' Each href or src is resolved against the page address, so a relative link such as
            ' indexhome.html loads from the page's folder.
            Dim response As HttpResponseMessage = client.GetAsync(New Uri(sites.DefaultLogo.Address, link.Groups(1).Value)).Result
            Assert.True(response.StatusCode = HttpStatusCode.OK, link.Groups(1).Value & " answered " & response.StatusCode.ToString())
            Assert.NotEmpty(response.Content.ReadAsByteArrayAsync().Result)
        Next
    End Sub

End Class
