Partial Public NotInheritable Class VelratoBranchProfileStore

    ''' <summary>
    ''' A server name in one comparable form: no tcp: prefix or port, "." / (local) / localhost
    ''' as this machine's name, upper case. "tcp:.\SQL,1433" and "PC1\sql" compare equal on PC1.
    ''' </summary>
    Public Shared Function NormalizeIdentityName(name As String) As String
        Dim value = If(name, String.Empty).Trim()
        If value.StartsWith("tcp:", StringComparison.OrdinalIgnoreCase) Then value = value.Substring(4)
        Dim comma = value.IndexOf(","c)
        If comma >= 0 Then value = value.Substring(0, comma)
        Dim slash = value.IndexOf("\"c)
        Dim host = If(slash >= 0, value.Substring(0, slash), value).Trim()
        If host = "." OrElse host.Equals("(local)", StringComparison.OrdinalIgnoreCase) OrElse host.Equals("localhost", StringComparison.OrdinalIgnoreCase) Then host = Environment.MachineName
        Return (host & If(slash >= 0, value.Substring(slash), String.Empty)).Trim().ToUpperInvariant()
    End Function
End Class
