Imports System.Web

Namespace Passwordstate

    Public Class Audit

        ''' <summary>Adds an audit row for the session's user and the client's address.</summary>
        Public Shared Sub AddAuditing(ActivityType As String, Description As String, PasswordListID As Integer, PasswordID As Integer)
            ' The seven values bind by position to the ? markers, so their order must follow the
            ' column list; UserID comes from the session, so a current request with session state
            ' is required.
            Common.Execute("INSERT INTO Auditing (DateTime, ActivityType, Description, UserID, IPAddress, PasswordListID, PasswordID) VALUES (?, ?, ?, ?, ?, ?, ?)",
                           Date.Now, ActivityType, Description, HttpContext.Current.Session("UserID"), Common.GetIPAddress(), PasswordListID, PasswordID)
        End Sub

    End Class

End Namespace
