' Holds one sync outcome: a Status string that starts as "blocked", a text line, a sent count, and
' refresh and cloud flags.
Imports System

Public NotInheritable Class VelratoBranchSyncResult
    Public Property Status As String = "blocked"
    Public Property Line As String = String.Empty
    Public Property Sent As Integer
    Public Property Refreshed As Boolean
    Public Property ViaCloud As Boolean
End Class
