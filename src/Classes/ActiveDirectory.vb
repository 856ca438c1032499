Namespace Passwordstate

    Public Class ActiveDirectory

        ''' <summary>The domains by name; with "True", the default domain first.</summary>
        Public Shared Function QueryADDomainsSortedDefaultDomain(DefaultDomainFirst As String) As DataTable
            Return Common.QueryTable("SELECT * FROM ADDomains ORDER BY " & If(DefaultDomainFirst = "True", "DefaultDomain DESC, ", "") & "ADDomainNetBIOS ASC")
        End Function

    End Class

End Namespace
