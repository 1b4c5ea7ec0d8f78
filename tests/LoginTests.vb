' Starts ./serve.sh, waits for the page, and ends the whole process tree afterwards.
Public Class Site
    Implements IDisposable
    Private ReadOnly Server As Process
    ''' <summary>
    ''' Redirects are not followed and cookies are not kept, so each test reads the Location and
    ''' Set-Cookie headers of the response itself, and no request carries a cookie from an earlier
    ''' test.
    ''' </summary>
    Public ReadOnly Client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .UseCookies = False}) With {
        .BaseAddress = New Uri("http://127.0.0.1:8080/UserAuthentication/")}

    Public Sub New()
        Dim root = AppContext.BaseDirectory
        ' Walks up from the test output directory one parent at a time until it finds serve.sh.
        ' TrimEnd drops the trailing slash so that GetDirectoryName returns the parent rather than
        ' the same directory.
        Do Until File.Exists(root & "/serve.sh")
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        Server = Process.Start(root & "/serve.sh")
        ' Polls about once a second for up to 180 tries. A refused connection comes out of Result
        ' as an AggregateException and is swallowed, so polling goes on until the page answers
        ' with a success status.
        For i = 1 To 180
            Try
                If Client.GetAsync("login.aspx").Result.IsSuccessStatusCode Then Return
            Catch ex As AggregateException
            End Try
            Threading.Thread.Sleep(1000)
        Next
        ' The server is killed before throwing because a constructor that throws hands no object
        ' back to be disposed.
        Dispose()
        Throw New TimeoutException("the site did not start")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill(True)
    End Sub
End Class

Public Class LoginTests
    Implements IClassFixture(Of Site)
    ''' <summary>
    ''' IClassFixture gives every test in this class the same Site, so they all share one server and
    ''' this client.
    ''' </summary>
    Private ReadOnly Client As HttpClient

    Public Sub New(site As Site)
        Client = site.Client
    End Sub

    ' Posts the form back as a browser does when btn_submit is clicked.
    Private Function Login(name As String, password As String, Optional query As String = "") As HttpResponseMessage
        ' The GET and the POST use the same query so that a redir parameter reaches the postback.
        Dim page = Client.GetStringAsync("login.aspx" & query).Result
        ' WebForms rejects a postback unless __VIEWSTATE and __EVENTVALIDATION are echoed back, so
        ' they are read from the hidden inputs of the page just fetched.
        Dim field = Function(id As String) Regex.Match(page, "id=""" & id & """ value=""([^""]*)""").Groups(1).Value
        Dim form As New Dictionary(Of String, String) From {
            {"__VIEWSTATE", field("__VIEWSTATE")}, {"__EVENTVALIDATION", field("__EVENTVALIDATION")},
            {"__EVENTTARGET", "btn_submit"}, {"user_name", name}, {"user_password", password}}
        Return Client.PostAsync("login.aspx" & query, New FormUrlEncodedContent(form)).Result
    End Function

    ' Each dorvono_userinfo_ cookie that the response sets: name=value, and its expiry.
    Private Shared Function Cookies(response As HttpResponseMessage) As Dictionary(Of String, DateTime)
        ' The key is the text before the first semicolon, so a header such as
        ' "dorvono_userinfo_username=admin; expires=...; path=/" gives
        ' "dorvono_userinfo_username=admin". GetValues throws if there is no Set-Cookie header,
        ' and ToDictionary throws if the same cookie is set twice.
        Return response.Headers.GetValues("Set-Cookie").Where(Function(c) c.StartsWith("dorvono_userinfo_")).ToDictionary(
            Function(c) c.Split(";"c)(0), Function(c) DateTime.Parse(Regex.Match(c, "expires=([^;]+)").Groups(1).Value))
    End Function

    <Fact>
    Public Sub Page_shows_the_form()
        Dim page = Client.GetStringAsync("login.aspx").Result
        Assert.Matches("type=""text"" name=""user_name""(.|\n)*type=""password"" name=""user_password""(.|\n)*id=""btn_submit""", page)
    End Sub

    <Fact>
    Public Sub Known_user_gets_two_cookies_for_3_days_and_goes_to_the_root()
        Dim response = Login("admin", "admin888")
        Assert.Equal("/", response.Headers.Location.OriginalString)
        Dim sent = Cookies(response)
        ' Assert.Equal on the keys also checks their order.
        Assert.Equal({"dorvono_userinfo_username=admin", "dorvono_userinfo_userpass=EAEB8C1250F18A13B72C212CEB85F4CFC100F817"}, sent.Keys)
        ' The five-minute margin either way absorbs the time between the server setting the cookie
        ' and this check.
        Assert.All(sent.Values, Sub(expires) Assert.InRange(expires, Now.AddDays(3).AddMinutes(-5), Now.AddDays(3).AddMinutes(5)))
        Assert.Contains(response.Headers.GetValues("Set-Cookie"), Function(c) c.StartsWith("dorvono_userinfo_userpass=") AndAlso c.Contains("HttpOnly"))
    End Sub

    <Fact>
    Public Sub Empty_name_or_password_asks_for_both()
        Assert.Contains("<p id=""showtext"">请输入账号或者密码</p>", Login("", "admin888").Content.ReadAsStringAsync().Result)
        Assert.Contains("<p id=""showtext"">请输入账号或者密码</p>", Login("admin", "").Content.ReadAsStringAsync().Result)
    End Sub

    <Fact>
    Public Sub Wrong_password_shows_the_error_in_red()
        Assert.Contains("<p id=""showtext"" style=""color:red;"">账号或密码错误</p>", Login("admin", "wrong").Content.ReadAsStringAsync().Result)
    End Sub

    <Fact>
    Public Sub Local_redir_is_followed_and_any_other_goes_to_the_root()
        ' The encoded %3F and %3D decode to ? and =, so a local path keeps its query. An absolute
        ' URL and a protocol-relative //host both fall back to the root.
        Assert.Equal("/UserAuthentication/login.aspx?x=1", Login("admin", "admin888", "?redir=/UserAuthentication/login.aspx%3Fx%3D1").Headers.Location.OriginalString)
        Assert.Equal("/", Login("admin", "admin888", "?redir=http://example.com/").Headers.Location.OriginalString)
        Assert.Equal("/", Login("admin", "admin888", "?redir=//example.com/").Headers.Location.OriginalString)
    End Sub

    <Fact>
    Public Sub Logout_expires_both_cookies_and_goes_to_the_root()
        ' No login is needed first, since the client sends no cookies anyway.
        Dim response = Client.GetAsync("login.aspx?action=logout").Result
        Assert.Equal("/", response.Headers.Location.OriginalString)
        Dim sent = Cookies(response)
        Assert.Equal({"dorvono_userinfo_username=", "dorvono_userinfo_userpass="}, sent.Keys)
        ' An expiry in the past makes a browser delete the cookies.
        Assert.All(sent.Values, Sub(expires) Assert.True(expires < Now))
    End Sub
End Class
