Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>The login page's jobs, driven through the host over HTTP as a browser drives them.</summary>
Public Class LoginPageTests
    Implements IClassFixture(Of Site)

    Private ReadOnly Site As Site

    Public Sub New(site As Site)
        Me.Site = site
        ' xUnit builds a new instance of this class for each test while sharing the Site fixture,
        ' so Reset runs before every test.
        site.Reset()
    End Sub

    Private Function Open() As Browser
        ' Each call makes a new Browser with its own cookies, and so a new session signed in as
        ' HQ\alice.
        Return New Browser(Site).Open()
    End Function

    Private Shared Function Domains(page As Browser) As String
        ' The option texts are joined in page order with commas, and the selected one is marked
        ' with *, so "*HQ\,BRANCH\" means HQ is chosen.
        Return String.Join(",", Regex.Matches(page.Html, "<option value=""\d+""( selected=""selected"")?>\s*([^<]*?)\s*</option>").Cast(Of Match).Select(Function(m) If(m.Groups(1).Success, "*", "") & m.Groups(2).Value))
    End Function

    Private Shared Function Input(page As Browser, id As String) As String
        ' This gives the whole input tag with that id, or "" when the page has none.
        Return Regex.Match(page.Html, "<input [^>]*id=""" & id & """[^>]*>").Value
    End Function

    <Fact>
    Public Sub OpenLoginPage_ShowsTheFormWithTheDomainsDefaultFirst()
        Dim page = Open()

        Assert.Equal(HttpStatusCode.OK, page.Response.StatusCode)
        Assert.Matches("<title>\s*Secure Login\s*</title>", page.Html)
        Assert.Contains(">Sign in with SafeNet</span>", page.Html)
        Assert.Contains("src=""/images/logos/dialog_logo.png"" id=""Logo""", page.Html)
        Assert.Contains(".LoginBaseColor { background-color: #2b3e50; }", page.Html)
        ' The default domain comes first and the rest follow by NetBIOS name, as
        ' QueryADDomainsSortedDefaultDomain orders them with "True"; each option text ends with a
        ' backslash.
        Assert.Equal("*HQ\,BRANCH\,Local Login Account\", Domains(page))
        ' Both boxes hold the part of the signed-in HQ\alice after the backslash.
        Assert.Equal("alice", Browser.Attribute(Input(page, "UserID"), "value"))
        Assert.Equal("alice", Browser.Attribute(Input(page, "Username"), "value"))
        Assert.Contains("function clickLogonButton()", page.Html)
        Assert.Equal("Status: Awaiting Login", page.Status)
    End Sub

    <Fact>
    Public Sub OpenLoginPage_RedirectsAsTheSessionAndSettingsSay()
        ' Settings accumulate through this test, and each Open starts a new session that reloads
        ' them; each newly set condition wins over those set before it, so maintenance mode is
        ' checked first, then the build number, then the authentication option, then the lockout,
        ' and a limit of 0 locks out even a session with no failures.
        Site.Sql("UPDATE SystemSettings SET BruteForceAttempts = 0")
        Assert.Equal("/error/bruteforcelockout.aspx", Open().Location)
        Site.Sql("UPDATE SystemSettings SET AuthenticateUsingOption = 1")
        ' The redirect target keeps a ? even when the request had no query string.
        Assert.Equal("/logins/loginad.aspx?", Open().Location)
        Site.Sql("UPDATE SystemSettings SET BuildNo = ''")
        Assert.Equal("/", Open().Location)
        Site.Sql("UPDATE SystemSettings SET MaintenanceMode = 1")
        Assert.Equal("/error/maintenancemode.aspx", Open().Location)
    End Sub

    <Fact>
    Public Sub OpenLoginPage_WithoutDomains_FillsAndLocksTheFieldsAsTheSettingsSay()
        Site.Sql("UPDATE SystemSettings SET ShowDomainsLoginScreens = 0, AuthDisableADUserID = 1, SafeNetUsernameReadOnly = 1, BackgroundFileName = 'wall.jpg'")
        Dim page = Open()

        Assert.DoesNotContain("id=""ShowDomains""", page.Html)
        Assert.Equal("HQ\alice", Browser.Attribute(Input(page, "UserID2"), "value"))
        ' Disabled inputs are not posted by Browser.Post, so the values shown here are not sent
        ' back.
        Assert.Contains("disabled=", Input(page, "UserID2"))
        Assert.Contains("disabled=", Input(page, "Username"))
        Assert.Contains("var AuthDisableADUserID = 'True';", page.Html)
        Assert.Contains("url('/images/logos/wall.jpg')", page.Html)
    End Sub

    <Fact>
    Public Sub OpenLoginPage_SelectsTheDomainOfTheLoginDomainCookie()
        Dim page = New Browser(Site)
        ' The cookie's ADDomainNetBIOS value picks the selected option over the default domain,
        ' and this includes the local login entry.
        page.Cookies.Add(New Uri(Site.Url), New Cookie("PasswordstateLoginDomain", "ADDomainNetBIOS=BRANCH"))
        Assert.Equal("HQ\,*BRANCH\,Local Login Account\", Domains(page.Open()))

        page = New Browser(Site)
        page.Cookies.Add(New Uri(Site.Url), New Cookie("PasswordstateLoginDomain", "ADDomainNetBIOS=Local Login Account"))
        Assert.Equal("HQ\,BRANCH\,*Local Login Account\", Domains(page.Open()))
    End Sub

    <Fact>
    Public Sub SignIn_WithADomainAccountAndPasscode()
        ' UserID=1 posts the index of the second option, BRANCH, and UserID$Input fills the search
        ' box's text.
        Dim page = Open().Post("LogonButton", "UserID=1", "UserID$Input=bob", "Password=Bob#Pass1", "Username=bob", "Passcode=222222")

        Assert.Equal("/", page.Location)
        ' A successful sign-in writes the chosen domain back into the login-domain cookie.
        Assert.Contains("PasswordstateLoginDomain=ADDomainNetBIOS=BRANCH", String.Join(";", page.Response.Headers.GetValues("Set-Cookie")))
        ' The audit row holds the user ID in lower case, while the Users row keeps BRANCH\bob.
        Assert.Equal("Login Attempt Succeeded|branch\bob", Site.Sql("SELECT ActivityType, UserID FROM Auditing"))
        Assert.NotEqual("", Site.Sql("SELECT LastLoginDate FROM Users WHERE UserID = 'BRANCH\bob'"))

        Site.Sql("UPDATE SystemSettings SET ShowDomainsLoginScreens = 0")
        ' A query string given on opening survives sign-in, giving /default.aspx?page=2 instead of
        ' /.
        page = New Browser(Site).Open("?page=2").Post("LogonButton", "UserID2=HQ\alice", "Password=Alice#Pass1", "Passcode=111111")
        Assert.Equal("/default.aspx?page=2", page.Location)
    End Sub

    <Fact>
    Public Sub SignIn_WithALocalLoginAccount_AndTheResetPasswordRedirect()
        Dim page = Open().Post("LogonButton", "UserID=2", "UserID$Input=localadmin", "Password=Local#Pass1", "Username=localadmin", "Passcode=333333")
        Assert.Equal("/", page.Location)

        ' The same steps as the local admin end at resetpassword.aspx for newstaff, so the
        ' redirect depends on that account's stored details.
        page = Open().Post("LogonButton", "UserID=2", "UserID$Input=newstaff", "Password=Staff#Pass1", "Username=newstaff", "Passcode=444444")
        Assert.EndsWith("resetpassword.aspx", page.Location)
    End Sub

    <Fact>
    Public Sub SignIn_WithAUserPrincipalName_OneNoneOrDuplicates()
        ' An @ in the user box makes the page look the account up by principal name: one match
        ' signs in, none gives not found, and two or more give the duplicate message, matching
        ' GetUserByUserPrincipalName's count.
        Assert.Equal("/", Open().Post("LogonButton", "UserID$Input=alice@example.com", "Password=Alice#Pass1", "Passcode=111111").Location)
        Assert.Equal("Status: UserPrincipalName was not found in the database. Please try again.",
                     Open().Post("LogonButton", "UserID$Input=nobody@example.com", "Password=x", "Passcode=111111").Status)
        Assert.Equal("Status: Duplicate UserPrincipalNames found. Please contact Administrator.",
                     Open().Post("LogonButton", "UserID$Input=sam@example.com", "Password=Sam#Pass1", "Username=sam", "Passcode=777777").Status)
    End Sub

    <Fact>
    Public Sub Refusals_BlankFields()
        Dim page = Open()
        ' One page is reused, and each post sends the fields echoed back by the last one; the
        ' results show Username checked first, and Password checked after both Passcode and the
        ' domain UserID.
        Assert.Equal("Status: Username cannot be blank.", page.Post("LogonButton", "Username=", "Passcode=1").Status)
        Assert.Equal("Status: Passcode cannot be blank.", page.Post("LogonButton", "Username=alice", "Passcode=").Status)
        Assert.Equal("Status: Domain UserID cannot be blank.", page.Post("LogonButton", "UserID$Input=", "Passcode=1").Status)
        Assert.Equal("Status: Password cannot be blank.", page.Post("LogonButton", "UserID$Input=alice", "Passcode=1").Status)
    End Sub

    <Fact>
    Public Sub Refusals_WrongPasswords_AndDirectoryErrors()
        ' A wrong password for a domain account fails at the directory bind, while the local
        ' account path compares the hash instead and gives its own message.
        Assert.Equal("Login failed - please check AD user name and password", Open().Post("LogonButton", "Password=wrong", "Passcode=111111").Status)
        Assert.Equal("Status: Incorrect UserName or Password",
                     Open().Post("LogonButton", "UserID=2", "UserID$Input=localadmin", "Password=wrong", "Passcode=333333").Status)
        ' Ordinary wrong passwords write no debug row.
        Assert.Equal("", Site.Sql("SELECT ErrorMessage FROM DebugInfo"))

        ' With HQ's FQDN pointing at a domain that holds no accounts, the bind throws "The server
        ' is not operational."; the status stays the same and the error goes to DebugInfo.
        Site.Sql("UPDATE ADDomains SET FQDN = 'gone.example.local' WHERE ADDomainNetBIOS = 'HQ'")
        Assert.Equal("Login failed - please check AD user name and password", Open().Post("LogonButton", "Password=Alice#Pass1", "Passcode=111111").Status)
        Assert.Contains("The server is not operational.", Site.Sql("SELECT ErrorMessage FROM DebugInfo"))
    End Sub

    <Fact>
    Public Sub Refusals_WrongPasscode_IsAuditedAndCountedToTheLockout()
        ' With a limit of 2, the first wrong passcode audits the failure and then the alert from
        ' SendFailedLoginAttemptAlert, which counts 1; the second reaches the limit and redirects.
        Site.Sql("UPDATE SystemSettings SET BruteForceAttempts = 2")
        Dim page = Open().Post("LogonButton", "Password=Alice#Pass1", "Passcode=999999")

        Assert.Equal("Status: Authentication Failed. Check UserName and Passcode.", page.Status)
        Assert.Equal("Login Attempt Failed,Failed Login Attempt Alert", Site.Sql("SELECT group_concat(ActivityType) FROM Auditing"))
        Assert.Equal("/error/bruteforcelockout.aspx", page.Post("LogonButton", "Password=Alice#Pass1", "Passcode=999999").Location)
        ' The count lives in this browser's session, so simply opening the page again stays locked
        ' out.
        Assert.Equal("/error/bruteforcelockout.aspx", page.Open().Location)
    End Sub

    <Fact>
    Public Sub Refusals_SafeNetsOtherAnswers()
        Dim page = Open()
        ' One page keeps one session through the passcodes that bring the other SafeNet answers.
        Assert.Equal("Status: Authentication Failed. A new PIN needs to be allocated.", page.Post("LogonButton", "Password=Alice#Pass1", "Passcode=300000").Status)
        Assert.Equal("Status: Please re-authenticate using your next passcode.", page.Post("LogonButton", "Password=Alice#Pass1", "Passcode=500000").Status)
        ' Bob's separate session signs in between, so alice's next-passcode state in her session
        ' does not block another user; the page, still holding that state, then gets the
        ' static-password answer.
        Assert.Equal("/", Open().Post("LogonButton", "UserID=1", "UserID$Input=bob", "Password=Bob#Pass1", "Username=bob", "Passcode=222222").Location)
        Assert.Equal("Status: Authentication Failed. A new static password is required.", page.Post("LogonButton", "Password=Alice#Pass1", "Passcode=600000").Status)
    End Sub

    <Fact>
    Public Sub SafeNetServers_FailOverWhenThePrimaryIsDown_ElseUnavailable()
        ' With the primary ServiceURL reported down, sign-in still succeeds through ServiceURL2.
        Site.SetSafeNet("server ServiceURL 1", "server ServiceURL 0")
        Assert.Equal("/", Open().Post("LogonButton", "Password=Alice#Pass1", "Passcode=111111").Location)

        Site.SetSafeNet("server ServiceURL2 1", "server ServiceURL2 0")
        ' With both servers down the attempt fails, and the failed-attempt audit row says the
        ' server appears unavailable.
        Assert.Equal("Status: SafeNet Server Unavailable", Open().Post("LogonButton", "Password=Alice#Pass1", "Passcode=111111").Status)
        Assert.Contains("SafeNet Server appears to be Unavailable", Site.Sql("SELECT Description FROM Auditing WHERE ActivityType = 'Login Attempt Failed'"))
    End Sub

    <Fact>
    Public Sub StatusLine_ReturnsToAwaitingLoginOnTheSixthTick()
        ' A refusal's status lasts through five Timer1 postbacks and returns to Awaiting Login on
        ' the sixth, so the tick count is kept across postbacks of the same page.
        Dim page = Open().Post("LogonButton", "Passcode=")
        For tick = 1 To 5
            Assert.Equal("Status: Passcode cannot be blank.", page.Post("Timer1").Status)
        Next
        Assert.Equal("Status: Awaiting Login", page.Post("Timer1").Status)
    End Sub
End Class
