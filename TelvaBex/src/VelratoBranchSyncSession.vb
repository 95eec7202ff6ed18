' Carries an optional Boolean function and an optional action; the class itself never calls
' either.
Imports System

Public NotInheritable Class VelratoBranchSyncSession
    Public Property BeforeRefresh As Func(Of Boolean)
    Public Property AfterRefresh As Action
End Class
