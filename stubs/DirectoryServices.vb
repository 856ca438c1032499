' Stand-in for Active Directory: the DirectoryServices classes this application calls, checking
' the domain accounts file $STUB_DATA/domain-accounts, which nginx reads too for its Basic sign-in.
' Each line: DOMAIN\user:{PLAIN}password:fully.qualified.domain (the domain that holds the account).
Imports System.Collections.Specialized
Imports System.IO
Imports System.Linq
Imports System.Text.RegularExpressions

Namespace DirectoryServices

    Public Class DirectoryEntry
        Implements IDisposable
        Private ReadOnly UserName As String
        Private ReadOnly Password As String
        Friend ReadOnly Domain As String

        Public Sub New(path As String, userName As String, password As String, authenticationType As Integer)
            Me.UserName = userName
            Me.Password = password
            Domain = path.Replace("LDAP://", "").Split(":"c)(0)
        End Sub

        ''' <summary>Binds to the domain server of the path as the user.</summary>
        Public ReadOnly Property NativeObject As Object
            Get
                Dim accounts = DomainAccounts()
                If Not accounts.Any(Function(account) Same(account(2), Domain)) Then Throw New IOException("The server is not operational.")
                If Not accounts.Any(Function(account) Same(account(0), UserName) AndAlso account(1) = "{PLAIN}" & Password) Then
                    Throw New UnauthorizedAccessException("The user name or password is incorrect.")
                End If
                Return Me
            End Get
        End Property

        Friend Shared Function DomainAccounts() As String()()
            Return File.ReadAllLines(Path.Combine(Environment.GetEnvironmentVariable("STUB_DATA"), "domain-accounts")) _
                .Select(Function(line) line.Split(":"c)).Where(Function(fields) fields.Length = 3).ToArray()
        End Function

        Friend Shared Function Same(first As String, second As String) As Boolean
            Return String.Equals(first, second, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>Nothing to release: the stand-in holds no connection.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class DirectorySearcher
        Implements IDisposable
        Private ReadOnly SearchRoot As DirectoryEntry

        Public Sub New(searchRoot As DirectoryEntry)
            Me.SearchRoot = searchRoot
        End Sub

        Public Property Filter As String
        Public ReadOnly Property PropertiesToLoad As New StringCollection

        ''' <summary>The account that the filter names, when the bound domain holds it.</summary>
        Public Function FindOne() As SearchResult
            Dim accountName = Regex.Match(Filter, "\(SAMAccountName=(.*)\)").Groups(1).Value
            If DirectoryEntry.DomainAccounts().Any(Function(account) DirectoryEntry.Same(account(0).Split("\"c).Last(), accountName) AndAlso DirectoryEntry.Same(account(2), SearchRoot.Domain)) Then
                Return New SearchResult
            End If
            Return Nothing
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class SearchResult
    End Class

End Namespace
