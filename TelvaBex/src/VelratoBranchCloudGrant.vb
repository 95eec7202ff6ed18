''' <summary>
''' Plain property holders: a cloud device grant with its company, branch, token and SQL target,
''' plus a lone token.
''' </summary>
Public Class VelratoBranchCloudGrant
    Public Property DeviceId As Guid
    Public Property CompanyId As Guid
    Public Property BranchId As Long
    Public Property Token As String
    Public Property SqlServer As String
    Public Property Database As String
End Class

Public Class VelratoBranchCloudToken
    Public Property Token As String
End Class
