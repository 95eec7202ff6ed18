' One active branch mapping: which company it belongs to, how to reach its branch
' database, and whether it is bound to the cloud.
Public NotInheritable Class SilaBranchCompanyLinkData
    Public Property Server As String = String.Empty
    Public Property Database As String = String.Empty
    Public Property LoginName As String = String.Empty
    Public Property Password As String = String.Empty
    Public Property CompanyName As String = String.Empty
    Public Property IsCloud As Boolean

    Public ReadOnly Property IsUsable As Boolean
        Get
            ' The password is not checked, so an empty password still counts as usable. A
            ' server, database or login made only of spaces does not.
            Return Server.Trim().Length > 0 AndAlso Database.Trim().Length > 0 AndAlso LoginName.Trim().Length > 0
        End Get
    End Property
End Class
