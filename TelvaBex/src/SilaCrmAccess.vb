''' <summary>
''' Carries a user's access flags and role code, which defaults to "Employee"; IsManager is true
''' when UserNo is zero or RoleCode equals "Manager" exactly, case included.
''' </summary>
Public NotInheritable Class SilaCrmAccess
    Public UserNo As Long
    Public TeamId As Long
    Public RoleCode As String = "Employee"
    Public Enabled As Boolean
    Public CanAmounts As Boolean
    Public CanExport As Boolean
    Public CanSend As Boolean
    Public CanArchive As Boolean
    Public CanAssign As Boolean

    Public ReadOnly Property IsManager As Boolean
        Get
            Return UserNo = 0 OrElse RoleCode = "Manager"
        End Get
    End Property
End Class
