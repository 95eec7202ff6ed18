Imports System.Data.SqlClient
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Json

''' <summary>
''' A branch's own server/company connection profile, persisted beside the
''' connection configuration.
''' </summary>
Public NotInheritable Class VelratoBranchLocalProfile

    Public Property CompanyDatabase As String = String.Empty
    Public Property CompanyName As String = String.Empty
    Public Property Server As String = String.Empty
    Public Property Database As String = String.Empty

    ''' <summary>
    ''' The login named for connecting to Server; empty selects integrated
    ''' security (the branch's own windows account).
    ''' </summary>
    Public Property Login As String = String.Empty

    Public Property BranchID As Integer

    Public Property BranchName As String = String.Empty
    Public Property IsServerPc As Boolean
    Public Property LastRefreshUtc As DateTime?

    Public Property CompanyMark As Guid = Guid.Empty

    Public Property AlwaysLocal As Boolean

    Public Property LastSyncUtc As DateTime?

    ''' <summary>
    ''' This is a Friend member, so code outside this assembly cannot read or set the remembered
    ''' identity.
    ''' </summary>
    Friend Property RememberedIdentity As VelratoBranchRememberedIdentity

    ''' <summary>The password that goes with Login.</summary>
    Friend Property LoginPassword As String = String.Empty

    Friend Property RestoreConnectionString As String = String.Empty

    ''' <summary>
    ''' The connection string for this company database against Server, using
    ''' Login when present and otherwise integrated security. Branch processing
    ''' paths should use this as the one data-access ground truth instead of
    ''' rebuilding connection strings at the call site.
    ''' </summary>
    Public Function ConnectionString(timeoutSeconds As Integer) As String
        ' A timeoutSeconds of 0 or less becomes 1, because a ConnectTimeout of 0 makes SqlClient
        ' wait indefinitely. For example, -5 gives 1 and 30 stays 30.
        Dim Builder As SqlConnectionStringBuilder = New SqlConnectionStringBuilder With {
            .DataSource = Server,
            .InitialCatalog = Database,
            .ConnectTimeout = Math.Max(1, timeoutSeconds),
            .PersistSecurityInfo = True,
            .TrustServerCertificate = True,
            .ApplicationName = "TelvaBex"
            }

        ' A blank Login ignores LoginPassword, and the branch's windows account is used.
        If String.IsNullOrWhiteSpace(Login) Then
            Builder.IntegratedSecurity = True
        Else
            Builder.IntegratedSecurity = False
            Builder.UserID = Login
            ' A Nothing password is sent as an empty one rather than leaving Password unset.
            Builder.Password = If(LoginPassword, String.Empty)
        End If

        Return Builder.ConnectionString
    End Function

    ''' <summary>Defensive copy for boundary reads, callers, and test snapshots.</summary>
    Friend Function Copy() As VelratoBranchLocalProfile
        ' The strings and values are duplicated, and RememberedIdentity is copied through
        ' CopyIdentityTo into a separate instance, so a change through the copy does not show in
        ' the original.
        Return New VelratoBranchLocalProfile With {
            .CompanyDatabase = Me.CompanyDatabase,
            .CompanyName = Me.CompanyName,
            .Server = Me.Server,
            .Database = Me.Database,
            .Login = Me.Login,
            .BranchID = Me.BranchID,
            .BranchName = Me.BranchName,
            .IsServerPc = Me.IsServerPc,
            .LastRefreshUtc = Me.LastRefreshUtc,
            .LoginPassword = Me.LoginPassword,
            .RestoreConnectionString = Me.RestoreConnectionString,
            .RememberedIdentity = CloneIdentity(Me.RememberedIdentity),
            .CompanyMark = Me.CompanyMark,
            .AlwaysLocal = Me.AlwaysLocal,
            .LastSyncUtc = Me.LastSyncUtc
        }
    End Function

    Private Shared Function CloneIdentity(source As VelratoBranchRememberedIdentity) As VelratoBranchRememberedIdentity
        If source Is Nothing Then Return Nothing
        Dim Result As New VelratoBranchRememberedIdentity()
        source.CopyIdentityTo(Result)
        Return Result
    End Function

End Class

''' <summary>
''' The identity a branch profile remembers.
''' </summary>
<DataContract()>
Friend Class VelratoBranchRememberedIdentity

    ''' <summary>
    ''' IdentityCapturedTicks is a tick count, not a DateTime; compare it only with other tick
    ''' values.
    ''' </summary>
    <DataMember> Public Property IdentityCapturedTicks As Long
    <DataMember> Public Property IdentityStatus As Integer
    <DataMember> Public Property BusinessId As Guid
    <DataMember> Public Property AssociationId As Guid
    <DataMember> Public Property GroupedRequired As Boolean
    <DataMember> Public Property AssociatedFromBusinessId As Guid?
    <DataMember> Public Property RegistryDatabase As String
    <DataMember> Public Property RegistryServerKey As String
    <DataMember> Public Property CloudTenantId As Guid
    <DataMember> Public Property CloudBusinessId As Guid
    <DataMember> Public Property SelectionDigest As String

    ''' <summary>
    ''' Overwrites every member of an existing target, which must not be Nothing. A new DataMember
    ''' added above is not copied unless it is added here as well.
    ''' </summary>
    Friend Sub CopyIdentityTo(target As VelratoBranchRememberedIdentity)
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
