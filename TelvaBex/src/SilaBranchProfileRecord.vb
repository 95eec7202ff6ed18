' Defines serializable records for saving branch profiles. SilaBranchRememberedIdentity holds
' identity data, SilaBranchProfileRecord adds connection and branch details, and
' SilaBranchProfileFile wraps a list of records with a version number.
Imports System.Runtime.Serialization

<DataContractAttribute()>
Friend Class SilaBranchRememberedIdentity
    <DataMemberAttribute()> Public Property IdentityCapturedTicks As Long
    <DataMemberAttribute()> Public Property IdentityStatus As Integer
    <DataMemberAttribute()> Public Property BusinessId As Guid
    <DataMemberAttribute()> Public Property AssociationId As Guid
    <DataMemberAttribute()> Public Property GroupedRequired As Boolean
    ''' <summary>
    ''' A Nothing value here stays Nothing in the copy and through serialization.
    ''' </summary>
    <DataMemberAttribute()> Public Property AssociatedFromBusinessId As Guid?
    <DataMemberAttribute()> Public Property RegistryDatabase As String
    <DataMemberAttribute()> Public Property RegistryServerKey As String
    <DataMemberAttribute()> Public Property CloudTenantId As Guid
    <DataMemberAttribute()> Public Property CloudBusinessId As Guid
    <DataMemberAttribute()> Public Property SelectionDigest As String

    ''' <summary>
    ''' Assigns each of the eleven base-class members onto target, so target's own
    ''' SilaBranchProfileRecord members are left as they were; a target of Nothing raises
    ''' NullReferenceException.
    ''' </summary>
    Friend Sub CopyIdentityTo(target As SilaBranchRememberedIdentity)
        target.IdentityCapturedTicks = IdentityCapturedTicks
        target.IdentityStatus = IdentityStatus
        target.BusinessId = BusinessId
        target.AssociationId = AssociationId
        target.GroupedRequired = GroupedRequired
        target.AssociatedFromBusinessId = AssociatedFromBusinessId
        target.RegistryDatabase = RegistryDatabase
        target.RegistryServerKey = RegistryServerKey
        target.CloudTenantId = CloudTenantId
        target.CloudBusinessId = CloudBusinessId
        target.SelectionDigest = SelectionDigest
    End Sub
End Class

''' <summary>
''' A serialized record carries both the inherited identity members and the members declared here.
''' </summary>
<DataContractAttribute()>
Friend NotInheritable Class SilaBranchProfileRecord
    Inherits SilaBranchRememberedIdentity

    ''' <summary>
    ''' The String.Empty defaults apply only when the code creates an instance;
    ''' DataContractSerializer skips initializers, so a member absent from stored data stays
    ''' Nothing.
    ''' </summary>
    <DataMemberAttribute()> Public Property CompanyDatabase As String = String.Empty
    <DataMemberAttribute()> Public Property CompanyName As String = String.Empty
    <DataMemberAttribute()> Public Property Server As String = String.Empty
    <DataMemberAttribute()> Public Property Database As String = String.Empty
    <DataMemberAttribute()> Public Property Login As String = String.Empty
    <DataMemberAttribute()> Public Property Password As String = String.Empty
    <DataMemberAttribute()> Public Property BranchID As Integer
    <DataMemberAttribute()> Public Property BranchName As String = String.Empty
    <DataMemberAttribute()> Public Property IsServerPc As Boolean
    <DataMemberAttribute()> Public Property LastRefreshTicks As Long
    <DataMemberAttribute()> Public Property CompanyMark As Guid
    <DataMemberAttribute()> Public Property MarkVerifiedTicks As Long
    <DataMemberAttribute()> Public Property AlwaysLocal As Boolean
    <DataMemberAttribute()> Public Property LastSyncTicks As Long
End Class

<DataContractAttribute()>
Friend NotInheritable Class SilaBranchProfileFile
    ''' <summary>
    ''' New files start at version 1.
    ''' </summary>
    <DataMemberAttribute()> Public Property Version As Integer = 1
    ''' <summary>
    ''' Starts as an empty list for new instances; when read back, it holds whatever records were
    ''' stored.
    ''' </summary>
    <DataMemberAttribute()> Public Property Items As New List(Of SilaBranchProfileRecord)
End Class
