Imports System.Diagnostics
Imports System.IO
Imports System.Net.Sockets

''' <summary>
''' The site as the README's start command runs it (nginx and fastcgi-mono-server4), on its own copy
''' of the web root, the database and the stand-ins' data, all reset before each test.
''' </summary>
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' Found by walking up from the test binaries' folder to the first folder that holds a "start"
    ''' script.
    ''' </summary>
    Public Shared ReadOnly Repository As String = FindRepository(AppDomain.CurrentDomain.BaseDirectory)
    ''' <summary>
    ''' A GUID formatted with "N" (no hyphens) makes each instance's folder unique, so sites running
    ''' at once never share a web root, database or data, and Dispose can delete the whole folder.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "site-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Root As String = Path.Combine(Folder, "web")
    Public ReadOnly Data As String = Path.Combine(Folder, "data")
    Public ReadOnly Url As String
    Private ReadOnly Host As Process

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Root, "bin"))
        Directory.CreateDirectory(Path.Combine(Root, "App_Data"))
        Directory.CreateDirectory(Data)
        For Each name In {"web.config", "Global.asax"}
            File.Copy(Path.Combine(Repository, "src", name), Path.Combine(Root, name))
        Next
        For Each dll In Directory.GetFiles(Path.Combine(Repository, "src", "bin"), "*.dll")
            File.Copy(dll, Path.Combine(Root, "bin", Path.GetFileName(dll)))
        Next
        Reset()
        ' Port 0 makes the system choose a free loopback port; the listener is stopped right away
        ' so the start script can bind that port.
        Dim listener As New TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Dim start As New ProcessStartInfo("bash", Path.Combine(Repository, "start")) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        start.EnvironmentVariables("APP_ROOT") = Root
        start.EnvironmentVariables("STUB_DATA") = Data
        start.EnvironmentVariables("PORT") = port.ToString()
        Host = Process.Start(start)
        ' The start script's first line of standard output is taken as the site's address.
        Url = Host.StandardOutput.ReadLine()
        ' Polls up to 120 times, 500 ms apart (about 60 seconds), and treats any exception or
        ' non-OK status as not ready yet.
        For attempt = 1 To 120
            Try
                If New Browser(Me).Open().Response.StatusCode = Net.HttpStatusCode.OK Then Return
            Catch ex As Exception
            End Try
            Threading.Thread.Sleep(500)
        Next
        Throw New TimeoutException("The site did not start at " & Url)
    End Sub

    ''' <summary>The sample database and stand-in data, as the start command gives them.</summary>
    Public Sub Reset()
        ' The database is deleted first, so schema.sql and sample.sql build on an empty file
        ' rather than on old tables.
        File.Delete(Path.Combine(Root, "App_Data", "app.db"))
        Sql(".read " & Path.Combine(Repository, "src", "App_Data", "schema.sql"), ".read " & Path.Combine(Repository, "src", "App_Data", "sample.sql"))
        ' Files are overwritten, but files in Data with no match in the repository are kept.
        For Each file In Directory.GetFiles(Path.Combine(Repository, "stubs", "data"))
            IO.File.Copy(file, Path.Combine(Data, Path.GetFileName(file)), True)
        Next
    End Sub

    ''' <summary>Runs SQL on the site's database and gives back what it printed.</summary>
    Public Function Sql(ParamArray statements() As String) As String
        ' The database path comes first, then each statement as its own quoted argument, e.g.
        ' Sql("select 1") passes "…/app.db" "select 1".
        Dim arguments = """" & Path.Combine(Root, "App_Data", "app.db") & """ " & String.Join(" ", statements.Select(Function(s) """" & s & """"))
        Using sqlite = Process.Start(New ProcessStartInfo("sqlite3", arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' Output is read to the end before waiting, so a full pipe cannot block sqlite3.
            Dim output = sqlite.StandardOutput.ReadToEnd()
            sqlite.WaitForExit()
            Return output.Trim()
        End Using
    End Function

    ''' <summary>Replaces a line of the SafeNet stand-in's token file.</summary>
    Public Sub SetSafeNet(line As String, replacement As String)
        Dim file = Path.Combine(Data, "safenet-tokens")
        ' Every occurrence of line is replaced; if it is absent, the file is written back
        ' unchanged.
        IO.File.WriteAllText(file, IO.File.ReadAllText(file).Replace(line, replacement))
    End Sub

    Private Shared Function FindRepository(folder As String) As String
        Do Until File.Exists(Path.Combine(folder, "start"))
            ' Trimming the trailing separator stops GetDirectoryName from returning the same
            ' folder.
            folder = Path.GetDirectoryName(folder.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return folder
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' SIGTERM goes to the bash process; then there is a wait of up to ten seconds before the
        ' folder is removed.
        Process.Start("kill", "-TERM " & Host.Id).WaitForExit()
        Host.WaitForExit(10000)
        Directory.Delete(Folder, True)
    End Sub
End Class
