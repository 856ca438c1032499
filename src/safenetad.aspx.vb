Imports System.Web
Imports System.Web.UI
Imports CRYPTOCard
Imports Passwordstate
Imports Telerik.Web.UI


Partial Class logins_safenetad
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Holds the SafeNet state value in session so it outlives postbacks and is passed back into
    ''' the next Authenticate call. Appending "" turns a missing session entry into an empty string
    ''' rather than Nothing.
    ''' </summary>
    Property m_state As String
        Get
            Return Session("SafeNetState") & ""
        End Get
        Set(ByVal value As String)
            Session("SafeNetState") = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the SafeNet challenge in session, next to the state, for the same Authenticate call. A
    ''' missing entry reads as an empty string. Only return codes 0 and 1 in AuthenticateSafeNet
    ''' clear both values, so any other code leaves them as they were for the next submission.
    ''' </summary>
    Property m_challenge As String
        Get
            Return Session("SafeNetChallenge") & ""
        End Get
        Set(ByVal value As String)
            Session("SafeNetChallenge") = value
        End Set
    End Property

    ''' <summary>
    ''' Counts Timer1 ticks since a status message was shown. It is kept in ViewState so the count
    ''' survives each timer postback. CInt of a missing entry gives 0.
    ''' </summary>
    Public Property Counter As Integer
        Get
            Return CInt(ViewState("Counter"))
        End Get
        Set(ByVal value As Integer)
            ViewState("Counter") = value
        End Set
    End Property


    ''' <summary>
    ''' Set-up runs only on the first request. Postbacks from the logon button and the timer skip
    ''' all of it and keep control state through ViewState.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Page.IsPostBack = False Then
            ' The session timeout is set in minutes, so 1440 keeps the session for a day.
            Session.Timeout = "1440"

            Dim headerCSS As String = System.Environment.NewLine + Common.ReturnCSSStyling()

            ' A custom background image from session is added as an inline full-screen body style
            ' after the common CSS.
            If Not Session("BackgroundFileName") Is Nothing AndAlso Session("BackgroundFileName") <> "" Then
                Dim headerCustomCSS As String = "<style type=""text/css"">body { background: url('/images/logos/" & Session("BackgroundFileName") & "') no-repeat center center fixed; -webkit-background-size: cover; -moz-background-size: cover; -o-background-size: cover; background-size: cover; }</style>"
                headerCSS += headerCustomCSS
            End If

            litHead.Text = headerCSS

            SystemSetting.CheckMaintenanceModeStatus(False) ' Check Maintenance Mode status
            ' An empty build number or UserID means the session was not set up by the earlier
            ' login steps, so the user is sent back to the site root.
            If Session("BuildNo") = "" Then Response.Redirect("/")

            If Session("UserID") = "" Then Response.Redirect("/")

            Page.Title = HttpUtility.HtmlEncode(Session("PageTitle"))
            DialogTitleLabel.Text = HttpUtility.HtmlEncode(Session("DialogTitle"))
            If Session("DialogLogoFileName").ToString <> "" Then Logo.Attributes("src") = "/images/logos/" & Session("DialogLogoFileName").ToString
            ' Runs before any field set-up, so a session configured for another login method is
            ' redirected away first.
            CheckCorrectAuthenticationPage()

            ' A session already at the failed-attempt limit is sent to the lockout page before the
            ' form is shown.
            If Session("LoginFailureCount") >= Session("BruteForceAttempts") Then
                HttpContext.Current.Response.Redirect("/error/bruteforcelockout.aspx", True)
            End If

            LoginLabel.Text = "Please enter your domain credentials, and SafeNet Username and Passcode below."

            ' With the domain picker shown, the last domain saved in the PasswordstateLoginDomain
            ' cookie becomes the preselected search context. Without the picker, UserID2 takes a
            ' typed user name instead.
            If Session("ShowDomainsLoginScreens") = True Then
                ShowDomains.Visible = True
                HideDomains.Visible = False
                Dim CookieDomain As String = ""
                Dim LoginDomain As HttpCookie = Request.Cookies("PasswordstateLoginDomain")
                If Not LoginDomain Is Nothing Then CookieDomain = LoginDomain.Values("ADDomainNetBIOS")

                If Not CookieDomain Is Nothing Then
                    QueryADDomains(CookieDomain)
                Else
                    QueryADDomains("")
                End If
                UserID.Focus()
            Else
                ShowDomains.Visible = False
                HideDomains.Visible = True
                UserID2.Focus()
            End If

            ' Fills Session("SafeNetUserName"), which the auto-populate step below reads.
            Authenticate.QuerySafeNetUserName()

            If Session("AutoPopManualUserID") = True Then
                If Session("ShowDomainsLoginScreens") = True Then
                    Dim sUserIDArry As String() = CStr(Session("UserID")).Split("\")
                    UserID.Text = sUserIDArry(1)
                Else
                    UserID2.Text = Session("UserID")
                End If

                Password.Focus()
            Else
                If Session("ShowDomainsLoginScreens") = True Then
                    UserID.Focus()
                Else
                    UserID2.Focus()
                End If
            End If

            ' The SafeNet username can be filled in from session and, when configured, locked
            ' against editing.
            If Session("SafeNetUsernameAutoPop") = True Then
                If Session("SafeNetUsernameReadOnly") = "True" Then Username.Enabled = False
                Username.Text = Session("SafeNetUserName").ToString
            End If

            ' Both settings are compared with the string "True" here, and together they lock both
            ' UserID boxes.
            If Session("AutoPopManualUserID") = "True" And Session("AuthDisableADUserID") = "True" Then
                UserID.Enabled = False
                UserID2.Enabled = False
            End If

        End If

    End Sub


    ''' <summary>
    ''' Builds the domain picker with one "NETBIOS\" item per AD domain row, followed by a final
    ''' "Local Login Account\" item. The cookie domain decides which item starts selected.
    ''' </summary>
    Sub QueryADDomains(ByVal CookieDomain As String)
        Dim CurrentCount As Integer = 0
        Dim dt As New DataTable
        Dim DefaultIndex As Integer = 0
        Dim DefaultDomainFound As Boolean = False

        dt = ActiveDirectory.QueryADDomainsSortedDefaultDomain("True")

        If dt.Rows.Count > 0 Then
            For Each dr As DataRow In dt.Rows

                Dim DomainItem As SearchContextItem = New SearchContextItem(dr("ADDomainNetBIOS").ToString + "\", dr("ADDomainNetBIOS").ToString)
                UserID.SearchContext.Items.Add(DomainItem)

                ' The match ignores case. If several rows match, the last one's index wins.
                If CookieDomain.ToLower = dr("ADDomainNetBIOS").ToString.ToLower Then
                    DefaultIndex = CurrentCount
                    DefaultDomainFound = True
                End If

                CurrentCount = CurrentCount + 1
            Next
        End If

        ' The table is disposed once its rows have been copied into the picker.
        dt.Dispose()

        Dim LocalLoginItem As SearchContextItem = New SearchContextItem("Local Login Account\", "")
        UserID.SearchContext.Items.Add(LocalLoginItem)

        ' An empty cookie domain leaves the control's default selection. A non-empty value that
        ' matches no domain selects the last item, the local account. For example, with 3 domains
        ' and a cookie of "Local Login Account" (saved by LogonButton_Click after stripping the
        ' backslash), no row matches, so CurrentCount is 3 and the local-login item at index 3 is
        ' selected.
        If CookieDomain <> "" Then

            If DefaultDomainFound = True Then
                UserID.SearchContext.SelectedIndex = DefaultIndex
            Else
                DefaultIndex = CurrentCount
                UserID.SearchContext.SelectedIndex = DefaultIndex
            End If

        End If

    End Sub


    ''' <summary>
    ''' Maps the configured authentication option to its login page and forwards the current query
    ''' string. Redirect with True ends the response, so nothing after a matching case runs. Option
    ''' 15 is this page, and any value not listed also stays here.
    ''' </summary>
    Sub CheckCorrectAuthenticationPage()
        Dim AuthPage As String = Session("AuthenticateUsingOption")
        Select Case AuthPage
            Case "1"
                HttpContext.Current.Response.Redirect("/logins/loginad.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "2"
                HttpContext.Current.Response.Redirect("/logins/googlead.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "3"
                HttpContext.Current.Response.Redirect("/logins/securidad.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "4"
                HttpContext.Current.Response.Redirect("/logins/scramblead.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "5"
                HttpContext.Current.Response.Redirect("/logins/google.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "6"
                HttpContext.Current.Response.Redirect("/logins/securid.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "7"
                HttpContext.Current.Response.Redirect("/logins/scramble.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "8"
                HttpContext.Current.Response.Redirect("/logins/password.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "9"
                HttpContext.Current.Response.Redirect("/logins/temppincodead.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "10"
                HttpContext.Current.Response.Redirect("/logins/temppincode.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "11"
                HttpContext.Current.Response.Redirect("/logins/authanvilad.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "12"
                HttpContext.Current.Response.Redirect("/logins/authanvil.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "13"
                HttpContext.Current.Response.Redirect("/logins/duoad.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "14"
                HttpContext.Current.Response.Redirect("/logins/duo.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "15"    ' this is the SafeNet Authentication with manual AD option - so no need to check here
            Case "16"
                HttpContext.Current.Response.Redirect("/logins/safenet.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "17"
                HttpContext.Current.Response.Redirect("/logins/otpad.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "18"
                HttpContext.Current.Response.Redirect("/logins/otp.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "19"
                HttpContext.Current.Response.Redirect("/default.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "20"
                HttpContext.Current.Response.Redirect("/logins/radiusad.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "21"
                HttpContext.Current.Response.Redirect("/logins/radius.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "22"
                HttpContext.Current.Response.Redirect("/logins/yubikeyad.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
            Case "23"
                HttpContext.Current.Response.Redirect("/logins/yubikey.aspx?" + HttpContext.Current.Request.QueryString.ToString, True)
        End Select
    End Sub


    ''' <summary>
    ''' Handles a logon attempt. It checks the session, saves the chosen domain, validates the
    ''' inputs, then authenticates with either the local account or AD. SafeNet is tried only after
    ''' that first factor passes.
    ''' </summary>
    Protected Sub LogonButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LogonButton.Click
        Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)

        litHead.Text = System.Environment.NewLine + Common.ReturnCSSStyling()

        ' The chosen domain is remembered for a month. The backslash is removed so the value
        ' matches the ADDomainNetBIOS comparison in QueryADDomains.
        If Session("ShowDomainsLoginScreens") = True Then
            Dim LoginDomainCookie As New HttpCookie("PasswordstateLoginDomain")
            LoginDomainCookie.Values.Add("ADDomainNetBIOS", UserID.SearchContext.SelectedItem.Text.Replace("\", ""))
            LoginDomainCookie.Expires = DateTime.Now.AddMonths(1)
            LoginDomainCookie.Secure = True
            Response.Cookies.Add(LoginDomainCookie)
        End If

        ' Resets the status, timer and tick count so a message left from an earlier attempt does
        ' not stay up or expire early.
        StatusLabel.Text = "Status: Awaiting Login"
        StatusLabel.ForeColor = System.Drawing.Color.FromArgb(119, 119, 119)
        Timer1.Enabled = False
        Counter = 0

        ' Blank-field checks run in order, and each one stops at the first empty field with a
        ' timed message.
        If Username.Text = "" Then
            EnableTimerMessage("Status: Username cannot be blank.")
            Exit Sub
        End If

        If Passcode.Text = "" Then
            EnableTimerMessage("Status: Passcode cannot be blank.")
            Exit Sub
        End If

        Dim UserIDToCheck As String = ""
        If Session("ShowDomainsLoginScreens") = True Then
            UserIDToCheck = UserID.Text
        Else
            UserIDToCheck = UserID2.Text
        End If

        ' Runs before the UserID and password blank checks, so Session("UserID") is rewritten even
        ' when a later check rejects the attempt.
        UpdateUserIDSessionVariable()

        If UserIDToCheck = "" Then
            EnableTimerMessage("Status: Domain UserID cannot be blank.")
            Exit Sub
        End If

        If Password.Text = "" Then
            EnableTimerMessage("Status: Password cannot be blank.")
            Exit Sub
        End If

        ' The local-or-AD decision depends only on the picker selection or the shape of the typed
        ' name. SafeNet runs only when that first check returns True.
        If DetermineIfLocalLoginAccount() = True Then
            If AuthenticateLocalLoginAccount() = True Then AuthenticateSafeNet()
        Else
            If AuthenticateAD() = True Then AuthenticateSafeNet()
        End If
    End Sub


    ''' <summary>
    ''' Normalises the typed login into lower case and stores it as Session("UserID"). With the
    ''' picker, "CORP\" plus "jsmith" becomes "corp\jsmith". The local-login item turns "local login
    ''' account\jsmith" into just "jsmith".
    ''' </summary>
    Sub UpdateUserIDSessionVariable()
        Dim UserID As String = ""
        If Session("ShowDomainsLoginScreens") = True Then
            UserID = LCase(Me.UserID.SearchContext.SelectedItem.Text + Me.UserID.Text)
            If UserID.Contains("local login account") Then UserID = LCase(Me.UserID.Text)
        Else
            UserID = LCase(Me.UserID2.Text)
        End If

        If UserID.Contains("@") Then UserID = UPNPreCheck()

        Session("UserID") = UserID
    End Sub


    ''' <summary>
    ''' Checks the SafeNet token for Username and Passcode against the primary server, or the
    ''' failover server if the primary does not answer. It then acts on the numeric return code.
    ''' </summary>
    Sub AuthenticateSafeNet()

        ' The object starts bound to the primary service settings. It is replaced below only when
        ' the primary is down and the failover is up.
        Dim bsid As New CRYPTOCard.BSIDAPI("SOFTWARE\CRYPTOCard\BlackShield ID\BSIDAPI")

        Dim Good_server As Boolean = False

        If PrimaryAuthServerAlive() = False Then

            If FailOverAuthServerAlive() = False Then

                ' With neither server answering, the failure is audited and shown, and no
                ' authentication call is made.
                Audit.AddAuditing("Login Attempt Failed", "Failed 'SafeNet Authentication' login attempt for UserID '" & Session("UserID") & "' from the IP Address '" & Common.GetIPAddress() & "'. Error = 'SafeNet Server appears to be Unavailable'.", 0, 0)

                StatusLabel.Text = "Status: SafeNet Server Unavailable"
                StatusLabel.ForeColor = Drawing.Color.Red
                Timer1.Enabled = True

                Dim jScript = "hideLoadingImage();"
                ScriptManager.RegisterStartupScript(Me, Me.GetType(), "CloseWindow", jScript, True)

            Else
                Good_server = True
                ' The "ServiceURL2" argument selects the failover service, the same one
                ' FailOverAuthServerAlive probed.
                bsid = New CRYPTOCard.BSIDAPI("SOFTWARE\CRYPTOCard\BlackShield ID\BSIDAPI", "ServiceURL2")
            End If
        Else
            Good_server = True
        End If

        If Good_server = True Then

            ' The session-held challenge and state are passed in with the passcode so a multi-step
            ' exchange can continue across requests.
            Select Case bsid.Authenticate(Username.Text, String.Empty, String.Empty, Passcode.Text, m_challenge, m_state)
                ' Code 0 is a rejected username or passcode. The attempt is audited and alerted,
                ' and the lockout limit is checked again after the alert call.
                Case 0
                    m_state = String.Empty
                    m_challenge = String.Empty
                    Audit.AddAuditing("Login Attempt Failed", "Failed 'SafeNet Authentication' login attempt for UserID '" & Session("UserID") & "' from the IP Address '" & Common.GetIPAddress() & "'. Error = 'Check UserName and Passcode'.", 0, 0)
                    Session("Authenticated") = ""
                    Session("HomePage_Records") = Nothing
                    Authenticate.SendFailedLoginAttemptAlert(Session("UserID"), "SafeNet Authentication")
                    If Session("LoginFailureCount") >= Session("BruteForceAttempts") Then
                        HttpContext.Current.Response.Redirect("/error/bruteforcelockout.aspx", True)
                    End If

                    EnableTimerMessage("Status: Authentication Failed. Check UserName and Passcode.")
                ' Code 1 is success. The failure count is reset, the AD details and system
                ' settings are loaded into session, and the user is sent to the home page with the
                ' original query string if there was one.
                Case 1
                    m_state = String.Empty
                    m_challenge = String.Empty
                    Session("Authenticated") = "True"

                    Session("LoginFailureCount") = 0
                    Authenticate.QueryADAuthenticationDetails(Session("UserID"), False, True)

                    SystemSetting.QuerySystemSettings()
                    Audit.AddAuditing("Login Attempt Succeeded", "Successful 'SafeNet Authentication' login for UserID '" & Session("UserID") & "' from the IP Address '" & Common.GetIPAddress() & "'.", 0, 0)
                    Passwordstate.User.UpdateLastLoginDate(Session("UserID"))
                    If Request.QueryString.ToString = "" Then
                        Response.Redirect("/")
                    Else
                        Response.Redirect("/default.aspx?" + Request.QueryString.ToString)
                    End If
                ' VB Select Case does not fall through, so code 2 does nothing, and neither do
                ' codes 7 and 8 below. Only code 3 runs the new-PIN branch.
                Case 2
                Case 3
                    Audit.AddAuditing("Login Attempt Failed", "Failed 'SafeNet Authentication' login attempt for UserID '" & Session("UserID") & "' from the IP Address '" & Common.GetIPAddress() & "'. Error = 'A new PIN needs to be allocated'.", 0, 0)
                    Session("Authenticated") = ""
                    Session("HomePage_Records") = Nothing
                    EnableTimerMessage("Status: Authentication Failed. A new PIN needs to be allocated.")
                Case 4
                    Session("Authenticated") = ""
                    Session("HomePage_Records") = Nothing
                    EnableTimerMessage("Status: Authentication Failed. A new PIN needs to be allocated.")
                ' Code 5 asks for the next passcode. The challenge and state are not cleared here,
                ' so the next submission sends them back.
                Case 5 ' ask for next passcode
                    Session("Authenticated") = ""
                    Session("HomePage_Records") = Nothing
                    EnableTimerMessage("Status: Please re-authenticate using your next passcode.")
                Case 6
                    Audit.AddAuditing("Login Attempt Failed", "Failed 'SafeNet Authentication' login attempt for UserID '" & Session("UserID") & "' from the IP Address '" & Common.GetIPAddress() & "'. Error = 'A new static password is required'.", 0, 0)
                    Session("Authenticated") = ""
                    Session("HomePage_Records") = Nothing
                    EnableTimerMessage("Status: Authentication Failed. A new static password is required.")
                Case 7
                Case 8
                ' Any code not listed is treated as a failure and audited as unknown.
                Case Else
                    Session("Authenticated") = ""
                    Session("HomePage_Records") = Nothing
                    Audit.AddAuditing("Login Attempt Failed", "Failed 'SafeNet Authentication' login attempt for UserID '" & Session("UserID") & "' from the IP Address '" & Common.GetIPAddress() & "'. Error = 'Unknown return code'.", 0, 0)
                    EnableTimerMessage("Status: Authentication Failed. Unknown return code.")
            End Select

        End If
    End Sub


    ''' <summary>
    ''' Returns True only when the primary service reports status 1. Any exception, such as
    ''' unreachable settings or server, counts as down.
    ''' </summary>
    Function PrimaryAuthServerAlive() As Boolean
        Dim bsid As CRYPTOCard.BSIDAPI
        Dim result As Integer
        Dim Good_server As Boolean = False

        Try
            bsid = New CRYPTOCard.BSIDAPI("SOFTWARE\CRYPTOCard\BlackShield ID\BSIDAPI")
            result = bsid.CheckServerStatus()
            If result = 1 Then Good_server = True
            bsid = Nothing
        Catch ex As Exception
            Return False
        End Try

        Return Good_server
    End Function


    ''' <summary>
    ''' Same probe as the primary check, but against the service named by "ServiceURL2".
    ''' </summary>
    Function FailOverAuthServerAlive() As Boolean
        Dim bsid As CRYPTOCard.BSIDAPI
        Dim result As Integer
        Dim Good_server As Boolean = False

        Try
            bsid = New CRYPTOCard.BSIDAPI("SOFTWARE\CRYPTOCard\BlackShield ID\BSIDAPI", "ServiceURL2")
            result = bsid.CheckServerStatus()
            If result = 1 Then Good_server = True
            bsid = Nothing
        Catch ex As Exception
            Return False
        End Try

        Return Good_server
    End Function


    ''' <summary>
    ''' Shows a red, HTML-encoded status and starts Timer1, which Timer1_Tick uses to restore the
    ''' default message. It also asks the client to hide the loading image.
    ''' </summary>
    Sub EnableTimerMessage(ByVal Message As String)
        StatusLabel.Text = HttpUtility.HtmlEncode(Message)

        StatusLabel.ForeColor = Drawing.Color.Red
        Timer1.Enabled = True

        Dim jScript = "hideLoadingImage();"
        ScriptManager.RegisterStartupScript(Me, Me.GetType(), "CloseWindow", jScript, True)
    End Sub


    ''' <summary>
    ''' Each tick adds one to Counter. On the sixth tick the status returns to "Awaiting Login" in
    ''' grey, the timer stops, and focus moves to Passcode for another try.
    ''' </summary>
    Protected Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        Counter = Counter + 1
        If Counter = 6 Then
            StatusLabel.Text = "Status: Awaiting Login"
            StatusLabel.ForeColor = System.Drawing.Color.FromArgb(119, 119, 119)
            Timer1.Enabled = False
            Counter = 0
            Passcode.Focus()
        End If
    End Sub


    Function AuthenticateAD() As Boolean
        Dim Message As String = ""
        Dim strSQL As String = ""
        Dim LDAP As Integer = 1
        Dim ADAuthenticated As Boolean = False
        Dim ADDomainLDAP As String = ""
        Dim Domain As String = ""
        Dim DomainFQDN As String = ""
        Dim UPNPreCheckPassed As Boolean = True
        Dim StartTickCount As Integer = 0
        Dim FQDN As String = ""

        If Session("ShowDomainsLoginScreens") = True Then
            FQDN = LCase(UserID.SearchContext.SelectedItem.Text + UserID.Text)
        Else
            FQDN = LCase(UserID2.Text)
        End If

        ' For a UPN, the name UPNPreCheck already resolved is used. The value "False" means it
        ' failed and had already reported the error, so no lookup is done.
        If FQDN.Contains("@") Then
            FQDN = Session("UserID") ' UpdateUserIDSessionVariable has run the pre-check
            If FQDN = "False" Then UPNPreCheckPassed = False
        End If

        If UPNPreCheckPassed = True Then

            Dim InputArry() As String = FQDN.Split("\")
            Dim LDAPUsername As String = InputArry(1)
            Domain = InputArry(0)

            Using connection As New OleDb.OleDbConnection("Provider=SQLNCLI11;" + System.Configuration.ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
                connection.Open()
                ' If several rows share the NetBIOS name, the loop keeps the values of the last
                ' row read.
                strSQL = "SELECT * FROM [ADDomains] WHERE (ADDomainNetBIOS = ?) ORDER BY DefaultDomain ASC"
                Using command As OleDb.OleDbCommand = New OleDb.OleDbCommand(strSQL, connection)

                    command.Parameters.AddWithValue("@ADDomainNetBIOS", Domain)

                    Using myReader As OleDb.OleDbDataReader = command.ExecuteReader()
                        If myReader.HasRows Then
                            Do While myReader.Read()
                                ADDomainLDAP = myReader("ADDomainLDAP")
                                DomainFQDN = myReader("FQDN")

                                ' When the row's LDAP column is "False", the bind uses
                                ' authentication type 2 (encryption) on port 636. Otherwise it
                                ' uses 1 (secure) on the default port.
                                If myReader("LDAP").ToString = "False" Then
                                    LDAP = 2
                                    DomainFQDN = DomainFQDN + ":636"
                                End If

                            Loop
                        End If
                    End Using
                End Using
            End Using

            ' The start time is taken just before the bind so the error path can measure how long
            ' the failed attempt took.
            StartTickCount = System.Environment.TickCount

            Dim LDAPConnection As String = "LDAP://" + DomainFQDN

            ' An empty ADDomainLDAP means no matching domain row was read, which is reported as a
            ' directory query error.
            If ADDomainLDAP <> "" Then

                Dim de As DirectoryServices.DirectoryEntry = New DirectoryServices.DirectoryEntry(LDAPConnection, FQDN, Password.Text, LDAP)

                Try
                    ' Reading NativeObject forces the bind. Bad credentials throw here and are
                    ' handled in the Catch block.
                    Dim NativeObject As Object = de.NativeObject
                    Using ds As DirectoryServices.DirectorySearcher = New DirectoryServices.DirectorySearcher(de)
                        ' Backslash, asterisk, parentheses and NUL are escaped so the typed name
                        ' cannot change the filter. Backslash goes first so the escapes added
                        ' after it are not escaped again.
                        ds.Filter = "(SAMAccountName=" + LDAPUsername.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(Chr(0), "\00") + ")"
                        ds.PropertiesToLoad.Add("cn")
                        Dim results As DirectoryServices.SearchResult = ds.FindOne

                        If results Is Nothing Then
                            Session("Authenticated") = ""
                            Session("HomePage_Records") = Nothing
                            ADAuthenticated = False
                            Message = "Login failed - please check AD user name and password"
                            Authenticate.SendFailedLoginAttemptAlert(FQDN, "Manual AD and SafeNet Authentication")
                            StatusLabel.Text = HttpUtility.HtmlEncode(Message)
                            StatusLabel.ForeColor = Drawing.Color.Red
                            Counter = 0
                            Timer1.Enabled = True
                            If Session("LoginFailureCount") >= Session("BruteForceAttempts") Then
                                HttpContext.Current.Response.Redirect("/error/bruteforcelockout.aspx", True)
                            End If
                        Else
                            ADAuthenticated = True
                            Session("UserID") = FQDN
                        End If
                    End Using

                Catch ex As Exception
                    Session("Authenticated") = ""
                    Session("HomePage_Records") = Nothing

                    ' A non-zero pause setting stretches every bind failure to at least that many
                    ' seconds. For example, with a setting of 5 and a failure after 2 seconds, it
                    ' sleeps (5 - 2) * 1000 = 3000 ms. Time.Seconds is the seconds part of the
                    ' elapsed span.
                    If CInt(Session("PauseADLoginError")) <> "0" Then
                        Dim currentTickCount As Integer = System.Environment.TickCount
                        Dim ElapsedTicks As Double = ((currentTickCount - StartTickCount) / 1000)
                        Dim Time As TimeSpan = TimeSpan.FromSeconds(ElapsedTicks)
                        Dim ElapsedTimeSeconds = Time.Seconds

                        If ElapsedTimeSeconds < CInt(Session("PauseADLoginError")) Then
                            Dim MillSeconds = (CInt(Session("PauseADLoginError")) - ElapsedTimeSeconds) * 1000
                            Threading.Thread.Sleep(MillSeconds) ' pause to prevent time differences giving away the fact of a valid login name
                        End If
                    End If

                    ADAuthenticated = False
                    Message = "Login failed - please check AD user name and password"
                    Authenticate.SendFailedLoginAttemptAlert(FQDN, "Manual AD and SafeNet Authentication")
                    ' Wrong-password errors are not written to the debug log. Any other bind or
                    ' search error is logged with its message.
                    If ex.Message.ToLower.Contains("the user name or password is incorrect") Then
                    Else
                        Common.AddDebugInfoDataNoRedirect("General Error", "Failed to authenticate UserID of '" & FQDN & "'. Error = " & ex.Message, "Error")
                    End If
                    If Session("LoginFailureCount") >= Session("BruteForceAttempts") Then
                        HttpContext.Current.Response.Redirect("/error/bruteforcelockout.aspx", True)
                    End If
                    StatusLabel.Text = HttpUtility.HtmlEncode(Message)
                    StatusLabel.ForeColor = Drawing.Color.Red
                    Counter = 0
                    Timer1.Enabled = True
                Finally
                    ' The directory entry is disposed whether the bind succeeded, failed or threw.
                    de.Dispose()
                End Try

            Else
                Session("Authenticated") = ""
                Session("HomePage_Records") = Nothing
                ADAuthenticated = False
                Message = "Login failed - error querying Active Directory"
                StatusLabel.ForeColor = Drawing.Color.Red
                Counter = 0
                Timer1.Enabled = True
                StatusLabel.Text = HttpUtility.HtmlEncode(Message)
            End If
        End If

        Return ADAuthenticated
    End Function


    ''' <summary>
    ''' With the picker, the selected item decides. Without it, a name that has no backslash and no
    ''' @ is treated as a local account.
    ''' </summary>
    Function DetermineIfLocalLoginAccount() As Boolean
        Dim LocalAccount As Boolean = False

        If Session("ShowDomainsLoginScreens") = True Then
            If LCase(Me.UserID.SearchContext.SelectedItem.Text).Contains("local login account") Then LocalAccount = True Else LocalAccount = False
        Else
            If Me.UserID2.Text.Contains("\") Or Me.UserID2.Text.Contains("@") Then LocalAccount = False Else LocalAccount = True
        End If

        Return LocalAccount
    End Function


    ''' <summary>
    ''' Checks the typed name and password as a local account. On success it loads the user's
    ''' session details and sends them to the password reset page when a reset is due. It returns
    ''' True only on success.
    ''' </summary>
    Function AuthenticateLocalLoginAccount() As Boolean
        Dim Result As Boolean = False
        Dim Domain As String = ""

        If Session("ShowDomainsLoginScreens") = True Then
            Domain = LCase(Me.UserID.Text)
        Else
            Domain = LCase(Me.UserID2.Text)
        End If

        ' An empty password returns False without an alert or message, although LogonButton_Click
        ' has already rejected blank passwords.
        If Password.Text <> "" Then
            If Authenticate.AuthenticateUser(Domain, Password.Text, True) = True Then
                Session("UserID") = Domain
                Passwordstate.User.UpdateLastLoginDate(Session("UserID"))

                Authenticate.QueryADAuthenticationDetails(HttpContext.Current.Session("UserID"), True, True)

                SystemSetting.QuerySystemSettings()

                ' Without a reset date the age is 90 days. Otherwise it is the number of days from
                ' today to Session("FormsPassReset"). A reset date of yesterday gives -1, so the
                ' user is redirected.
                Dim PasswordAgeDays As Integer
                PasswordAgeDays = 90

                If Session("DisableFormsPasswordResets") = "False" Then
                    If Session("FormsPassReset") <> "" Then PasswordAgeDays = DateDiff("d", Date.Now.Date, Session("FormsPassReset"))
                End If

                ' The relative URL resolves against this page's folder. The redirect ends the
                ' request before Result is set.
                If Session("ResetPasswordFirstLogon") = True Or PasswordAgeDays <= 0 Then Response.Redirect("resetpassword.aspx")

                Result = True
            Else
                Session("Authenticated") = ""
                Authenticate.SendFailedLoginAttemptAlert(Domain, "Local Account")
                StatusLabel.Text = "Status: Incorrect UserName or Password"
                StatusLabel.ForeColor = Drawing.Color.Red

                If Session("LoginFailureCount") >= Session("BruteForceAttempts") Then
                    HttpContext.Current.Response.Redirect("/error/bruteforcelockout.aspx", True)
                End If
            End If
        End If

        Return Result
    End Function


    Function UPNPreCheck() As String
        Dim PreCheck As String = "True"
        Dim UPN As String = ""
        Dim Username As String = ""


        If Session("ShowDomainsLoginScreens") = True Then
            UPN = LCase(UserID.SearchContext.SelectedItem.Text + UserID.Text)
            Username = LCase(UserID.Text)
        Else
            UPN = LCase(UserID2.Text)
            Username = LCase(UserID2.Text)
        End If

        ' The lookup uses only the text box value, without the picker prefix. Its result counts as
        ' a match only when it contains a backslash.
        Dim upnPreCheckResult As String = Passwordstate.User.GetUserByUserPrincipalName(Username)

        If upnPreCheckResult.Contains("\") Then
            UPN = upnPreCheckResult
            PreCheck = UPN
        Else
            PreCheck = "False"
            ' A lookup result of "0" means no match. Any other result without a backslash is
            ' reported as duplicate UPNs.
            If upnPreCheckResult = "0" Then
                StatusLabel.Text = "Status: UserPrincipalName was not found in the database. Please try again."
                StatusLabel.ForeColor = Drawing.Color.Red
            Else
                StatusLabel.Text = "Status: Duplicate UserPrincipalNames found. Please contact Administrator."
                StatusLabel.ForeColor = Drawing.Color.Red
            End If

            Session("Authenticated") = ""
            Session("HomePage_Records") = Nothing
            Authenticate.SendFailedLoginAttemptAlert(UPN, "Active Directory")

            ' The lockout limit is checked after the alert, the same as for the other failure
            ' paths.
            If Session("LoginFailureCount") >= Session("BruteForceAttempts") Then
                HttpContext.Current.Response.Redirect("/error/bruteforcelockout.aspx", True)
            End If
        End If

        Return PreCheck
    End Function

End Class
