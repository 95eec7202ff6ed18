''' <summary>
''' Two immutable value holders. VelratoCompanyStartupIdentity pairs a registry key with a status
''' and may carry a VelratoCompanyBusinessIdentity; its identity argument defaults to Nothing.
''' Because its constructor is Friend, only code in the same assembly can build it. The business
''' identity holds the business and association Guids, a grouping flag and an optional source
''' business Guid.
''' </summary>
Public NotInheritable Class VelratoCompanyStartupIdentity
    Public ReadOnly RegistryKey As String
    Public ReadOnly Status As SilaCompanyStartupIdentityStatus
    Public ReadOnly Identity As VelratoCompanyBusinessIdentity

    Friend Sub New(registryKey As String, status As SilaCompanyStartupIdentityStatus, Optional identity As VelratoCompanyBusinessIdentity = Nothing)
        Me.RegistryKey = registryKey
        Me.Status = status
        Me.Identity = identity
    End Sub

End Class

''' <summary>
''' Every property is set once in the constructor and has no setter, so an instance never changes
''' after it is built.
''' </summary>
Public NotInheritable Class VelratoCompanyBusinessIdentity
    Public ReadOnly Property RegistryKey As String
    Public ReadOnly Property BusinessId As Guid
    Public ReadOnly Property AssociationId As Guid
    Public ReadOnly Property GroupedRequired As Boolean
    ''' <summary>
    ''' This is nullable. Nothing means no source business is recorded, which is different from
    ''' Guid.Empty.
    ''' </summary>
    Public ReadOnly Property AssociatedFromBusinessId As Guid?

    Public Sub New(registryKey As String, businessId As Guid, associationId As Guid, groupedRequired As Boolean, associatedFromBusinessId As Guid?)
        Me.RegistryKey = registryKey
        Me.BusinessId = businessId
        Me.AssociationId = associationId
        Me.GroupedRequired = groupedRequired
        Me.AssociatedFromBusinessId = associatedFromBusinessId
    End Sub
End Class
