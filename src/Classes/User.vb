Namespace Passwordstate

    Public Class User

        Public Shared Sub UpdateLastLoginDate(UserID As String)
            Common.Execute("UPDATE Users SET LastLoginDate = ? WHERE UserID = ?", Date.Now, UserID)
        End Sub

        ''' <summary>The DOMAIN\user of the one user with that principal name, else how many have it ("0" for none).</summary>
        Public Shared Function GetUserByUserPrincipalName(UserPrincipalName As String) As String
            Dim dt = Common.QueryTable("SELECT UserID FROM Users WHERE UserPrincipalName = ?", UserPrincipalName)
            If dt.Rows.Count = 1 Then Return dt.Rows(0)("UserID").ToString
            Return dt.Rows.Count.ToString
        End Function

    End Class

End Namespace
