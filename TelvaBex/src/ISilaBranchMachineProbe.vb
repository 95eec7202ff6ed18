''' <summary>
''' Lists VelratoBranchSqlInstance entries and checks a named firewall rule through a nullable
''' Boolean, so it may give no answer.
''' </summary>
Public Interface ISilaBranchMachineProbe
    Function ListInstances() As List(Of VelratoBranchSqlInstance)
    Function FirewallRuleExists(ByVal ruleName As String) As System.Nullable(Of Boolean)
End Interface
