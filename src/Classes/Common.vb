Imports System.Configuration
Imports System.Web

Namespace Passwordstate

    Public Class Common

        ''' <summary>The colours of the login pages' classes, from the settings.</summary>
        Public Shared Function ReturnCSSStyling() As String
            Dim Session = HttpContext.Current.Session
            ' Session values are concatenated into the CSS as they stand, so an unset colour
            ' setting leaves an empty background-color value.
            Return "<style type=""text/css"">.LoginBaseColor { background-color: " & Session("LoginBaseColor") & "; } .LoginDialogTitleBaseColor { background-color: " & Session("LoginDialogTitleBaseColor") & "; }</style>"
        End Function

        ''' <summary>Sends an expired session (no build number or user) back to the start.</summary>
        Public Shared Sub QuerySessionStatus(PageURL As String)
            Dim Session = HttpContext.Current.Session
            ' An unset (Nothing) value compares equal to "" here, so a missing or empty value
            ' redirects; Redirect with True ends the response, so the calling page's code does not
            ' go on.
            If Session("BuildNo") = "" Or Session("UserID") = "" Then HttpContext.Current.Response.Redirect("/", True)
        End Sub

        Public Shared Function GetIPAddress() As String
            ' This is the address of the direct peer of the connection, so behind a proxy it is
            ' the proxy's address.
            Return HttpContext.Current.Request.UserHostAddress
        End Function

        ''' <summary>Records an error in the debug rows; the request goes on.</summary>
        Public Shared Sub AddDebugInfoDataNoRedirect(ErrorType As String, ErrorMessage As String, ErrorLevel As String)
            Execute("INSERT INTO DebugInfo (DateTime, ErrorType, ErrorMessage, ErrorLevel, UserID) VALUES (?, ?, ?, ?, ?)", Date.Now, ErrorType, ErrorMessage, ErrorLevel, HttpContext.Current.Session("UserID"))
        End Sub

        ''' <summary>
        ''' Fill runs inside Run while the connection is still open, and the filled table holds its
        ''' rows after the connection is disposed.
        ''' </summary>
        Friend Shared Function QueryTable(strSQL As String, ParamArray Values() As Object) As DataTable
            Return Run(strSQL, Values, Function(command)
                                           Dim dt As New DataTable
                                           Dim adapter As New OleDb.OleDbDataAdapter(command)
                                           adapter.Fill(dt)
                                           Return dt
                                       End Function)
        End Function

        Friend Shared Sub Execute(strSQL As String, ParamArray Values() As Object)
            ' The affected-row count is returned to Run only to fill its generic result and is
            ' then dropped.
            Run(strSQL, Values, Function(command) command.ExecuteNonQuery())
        End Sub

        ''' <summary>Copies each column of each row into the session, under the column's name.</summary>
        Friend Shared Sub CopyToSession(dt As DataTable)
            ' Every row writes the same keys, so with several rows the last row wins; an empty
            ' table changes nothing in the session.
            For Each dr As DataRow In dt.Rows
                For Each column As DataColumn In dt.Columns
                    HttpContext.Current.Session(column.ColumnName) = dr(column)
                Next
            Next
        End Sub

        ''' <summary>
        ''' This is the shared path of QueryTable and Execute: a new connection per call, built from
        ''' the PasswordstateConnectionString setting with the provider prepended, is opened, the
        ''' values are bound, and the command goes to Action before Using disposes both.
        ''' </summary>
        Private Shared Function Run(Of T)(strSQL As String, Values() As Object, Action As Func(Of OleDb.OleDbCommand, T)) As T
            Using connection As New OleDb.OleDbConnection("Provider=SQLNCLI11;" + ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString),
                  command As New OleDb.OleDbCommand(strSQL, connection)
                connection.Open()
                ' Values get the names @Value0, @Value1 and so on, but OLE DB matches ? markers by
                ' position, so callers must pass values in the order of the markers.
                For Index = 0 To Values.Length - 1
                    command.Parameters.AddWithValue("@Value" & Index, Values(Index))
                Next
                ' Action must finish its work inside this block; nothing it returns may still need
                ' the connection or command, which are disposed on return.
                Return Action(command)
            End Using
        End Function

    End Class

End Namespace
