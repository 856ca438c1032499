Imports System.Web
Imports Passwordstate

''' <summary>The start of the application: each new session gets the settings and the user that the host signed in.</summary>
Public Class Global_asax
    Inherits HttpApplication

    Sub Session_Start(sender As Object, e As EventArgs)
        SystemSetting.QuerySystemSettings()
        Session("UserID") = Request.ServerVariables("LOGON_USER")
    End Sub

End Class
