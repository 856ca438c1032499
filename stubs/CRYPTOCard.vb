' Stand-in for the SafeNet authentication server and its agent API (CRYPTOCard.BSIDAPI), checking
' the file $STUB_DATA/safenet-tokens. Its lines:
'   server <ServiceURL|ServiceURL2> <status>         status 1: that server is up
'   token <SafeNet username> <passcode> [answer]     answer: 1 (default) accepted, 3 new PIN,
'                                                    5 next passcode, 6 new static password
' Answer 5 hands back a state naming the user; a call that carries another user's state is refused.
Imports System.IO
Imports System.Linq

Namespace CRYPTOCard

    Public Class BSIDAPI
        Private ReadOnly Server As String

        ''' <summary>The primary server.</summary>
        Public Sub New(registryKey As String)
            Me.New(registryKey, "ServiceURL")
        End Sub

        ''' <summary>The server whose address the named registry value holds.</summary>
        Public Sub New(registryKey As String, serviceUrlValueName As String)
            Server = serviceUrlValueName
        End Sub

        Public Function CheckServerStatus() As Integer
            Dim status = Lines("server").FirstOrDefault(Function(fields) fields(1) = Server)
            Return If(status Is Nothing, 0, CInt(status(2)))
        End Function

        ''' <summary>1 when the passcode is the user's token (or the answer that token carries), else 0.</summary>
        Public Function Authenticate(userName As String, pin As String, staticPassword As String, passcode As String, ByRef challenge As String, ByRef state As String) As Integer
            If state <> "" AndAlso Not String.Equals(state, userName, StringComparison.OrdinalIgnoreCase) Then Return 0
            Dim token = Lines("token").FirstOrDefault(Function(fields) String.Equals(fields(1), userName, StringComparison.OrdinalIgnoreCase) AndAlso fields(2) = passcode)
            If token Is Nothing Then Return 0
            Dim answer = If(token.Length > 3, CInt(token(3)), 1)
            If answer = 5 Then state = userName
            Return answer
        End Function

        Private Shared Function Lines(kind As String) As IEnumerable(Of String())
            Return File.ReadAllLines(Path.Combine(Environment.GetEnvironmentVariable("STUB_DATA"), "safenet-tokens")) _
                .Select(Function(line) line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)) _
                .Where(Function(fields) fields.Length > 2 AndAlso fields(0) = kind)
        End Function
    End Class

End Namespace
