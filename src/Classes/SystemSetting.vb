Imports System.Web

Namespace Passwordstate

    Public Class SystemSetting

        ''' <summary>Loads every system setting into the session, under its own name.</summary>
        Public Shared Sub QuerySystemSettings()
            Common.CopyToSession(Common.QueryTable("SELECT * FROM SystemSettings"))
        End Sub

        ''' <summary>While maintenance mode is on, only administration pages stay open.</summary>
        Public Shared Sub CheckMaintenanceModeStatus(AdminPage As Boolean)
            If HttpContext.Current.Session("MaintenanceMode") = True And AdminPage = False Then
                HttpContext.Current.Response.Redirect("/error/maintenancemode.aspx", True)
            End If
        End Sub

    End Class

End Namespace
