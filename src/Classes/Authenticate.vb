Imports System.Security.Cryptography
Imports System.Text
Imports System.Web

Namespace Passwordstate

    Public Class Authenticate

        ''' <summary>Session("SafeNetUserName"): the SafeNet username of Session("UserID"), else "".</summary>
        Public Shared Sub QuerySafeNetUserName()
            ' The user ID is read from the session rather than passed in, so this works only
            ' inside a request whose session holds it.
            Dim dt = Common.QueryTable("SELECT SafeNetUserName FROM Users WHERE UserID = ?", HttpContext.Current.Session("UserID"))
            ' With several matching rows the first one wins; with none the key is set to an empty
            ' string, not left unset or Nothing.
            HttpContext.Current.Session("SafeNetUserName") = If(dt.Rows.Count > 0, dt.Rows(0)("SafeNetUserName").ToString, "")
        End Sub

        ''' <summary>Loads the signed-in user's details into the session.</summary>
        Public Shared Sub QueryADAuthenticationDetails(UserID As String, LocalLoginAccount As Boolean, LoginPage As Boolean)
            ' CopyToSession stores each selected column under its own name, so these five session
            ' keys are replaced only when a row matches; with no row, earlier values stay in the
            ' session.
            Common.CopyToSession(Common.QueryTable("SELECT UserPrincipalName, SafeNetUserName, LastLoginDate, FormsPassReset, ResetPasswordFirstLogon FROM Users WHERE UserID = ? AND LocalLoginAccount = ?", UserID, LocalLoginAccount))
        End Sub

        ''' <summary>Counts the failed login in Session("LoginFailureCount") and records the alert.</summary>
        Public Shared Sub SendFailedLoginAttemptAlert(UserID As String, AuthenticationMethod As String)
            ' Session values are Object, so the addition is late-bound; an unset count (Nothing)
            ' counts as 0, so the first failure gives 1.
            HttpContext.Current.Session("LoginFailureCount") = HttpContext.Current.Session("LoginFailureCount") + 1
            ' List and password IDs of 0 tie the row to no list or password; the description
            ' embeds the method, the user ID and the client address from GetIPAddress.
            Audit.AddAuditing("Failed Login Attempt Alert", "Failed '" & AuthenticationMethod & "' login attempt for UserID '" & UserID & "' from the IP Address '" & Common.GetIPAddress() & "'.", 0, 0)
        End Sub

        ''' <summary>Checks the password against the account's stored SHA-256 hash.</summary>
        Public Shared Function AuthenticateUser(UserID As String, Password As String, LocalLoginAccount As Boolean) As Boolean
            Dim dt = Common.QueryTable("SELECT Password FROM Users WHERE UserID = ? AND LocalLoginAccount = ?", UserID, LocalLoginAccount)
            Using sha As SHA256 = SHA256.Create()
                ' The hash becomes hex pairs with BitConverter's dashes removed, giving 64
                ' upper-case characters; for example, bytes 0A 1B become "0A1B".
                Dim PasswordHash = BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(Password))).Replace("-", "")
                ' This succeeds only when exactly one row matches, so no account or a duplicate
                ' account returns False; case is ignored, so a stored lower-case hex hash still
                ' matches.
                Return dt.Rows.Count = 1 AndAlso String.Equals(dt.Rows(0)("Password").ToString, PasswordHash, StringComparison.OrdinalIgnoreCase)
            End Using
        End Function

    End Class

End Namespace
