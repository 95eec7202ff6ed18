Imports System.IO.Pipes

''' <summary>
''' Named wire messages exchanged between TelvaBex and VelratoService. Every
''' request derives from <see cref="VelratoMessage"/> so it crosses the pipe
''' wearing its concrete type inside a <see cref="VelratoEnvelope"/> (see
''' <see cref="VelratoMessageSerializer"/>); every reply derives from
''' <see cref="VelratoReply"/> so a failure never needs its own envelope shape.
''' A new capability is one new class here - the transport never changes.
''' </summary>
Public Enum VelratoBackupScope
    Work
    Archive
    All
End Enum

Public Enum VelratoServiceTriggerMode
    Scheduled
    Manual
End Enum

Public Class VelratoPing
    Inherits VelratoMessage
End Class

Public Class VelratoPong
    Inherits VelratoReply
    ''' <summary>
    ''' Strings default to empty rather than Nothing, so a freshly built reply never carries a null
    ''' version or server name.
    ''' </summary>
    Public Property ServiceVersion As String = String.Empty
    Public Property OriginalClientVersion As String = String.Empty
    ''' <summary>
    ''' Mirrors the BranchOnly member of the saved connection configuration.
    ''' </summary>
    Public Property BranchOnly As Boolean
    Public Property ServerName As String = String.Empty
End Class

''' <summary>
''' The consulting subset of the connection configuration: server and
''' credentials, never the registry database name, paths, or identity. A
''' workstation copies these values locally so it opens its registry
''' connection itself rather than borrowing the service's account.
''' </summary>
Public Class VelratoServiceConsultingConfig
    ''' <summary>
    ''' These are the same four server fields as VelratoServiceConnectionConfig. AccessPort stays
    ''' text there too, where anything that is not a port from 1 to 65535 is ignored.
    ''' </summary>
    Public Property ServerName As String = String.Empty
    Public Property AccessPort As String = String.Empty
    Public Property UserName As String = String.Empty
    Public Property Password As String = String.Empty
End Class

Public Class VelratoGetClientConfigRequest
    Inherits VelratoMessage
End Class

Public Class VelratoGetClientConfigReply
    Inherits VelratoReply
    ''' <summary>
    ''' ConsultingConfig has no initializer and stays Nothing until it is set.
    ''' </summary>
    Public Property HasConfiguration As Boolean
    Public Property ConsultingConfig As VelratoServiceConsultingConfig
End Class

Public Class VelratoServiceStatus
    Inherits VelratoReply
    Public Property RunningAsService As Boolean
    Public Property ServiceVersion As String = String.Empty
    Public Property OriginalClientVersion As String = String.Empty
    Public Property ServiceStatus As String = String.Empty
    Public Property ServerName As String = String.Empty
    Public Property DefaultCompany As String = String.Empty
    Public Property NoOffsite As Boolean
    Public Property BranchOnly As Boolean
End Class

Public Class VelratoPullOffsiteRequest
    Inherits VelratoMessage
    ''' <summary>
    ''' The shape of VelratoServicePaths is not shown here, so nothing about it is assumed.
    ''' </summary>
    Public Property Paths As VelratoServicePaths
    Public Property Mode As VelratoServiceTriggerMode
    Public Property Interactive As Boolean
End Class

Public Class VelratoPullOffsitesReply
    Inherits VelratoReply
    ''' <summary>
    ''' The three counts are separate totals; none is derived from the others here.
    ''' </summary>
    Public Property SucceededCount As Integer
    Public Property FailedCount As Integer
    Public Property NoOffsiteCount As Integer
End Class

Public Class VelratoPullCompanyRequest
    Inherits VelratoMessage
    Public Property Paths As VelratoServicePaths
    Public Property CompanyDatabase As String = String.Empty
    Public Property Mode As VelratoServiceTriggerMode
    Public Property Interactive As Boolean
End Class

Public Class VelratoPullCompanyReply
    Inherits VelratoReply
    Public Property Success As Boolean
    Public Property CompanyName As String = String.Empty
    ''' <summary>
    ''' As an Integer this holds at most 2,147,483,647 ms, which is about 24.8 days.
    ''' </summary>
    Public Property ElapsedMilliseconds As Integer
End Class

''' <summary>
''' Ask the service to test the SQL Server connection it would use for a
''' proposed configuration. The request carries the server/credential fields
''' as entered, so the same service can test a configuration another machine
''' is still typing.
''' </summary>
Public Class VelratoTestServerConnectionRequest
    Inherits VelratoMessage
    ''' <summary>
    ''' Unlike VelratoServiceConsultingConfig, this request has no AccessPort member. Only the
    ''' server name, user and password are sent for the test.
    ''' </summary>
    Public Property ServerName As String = String.Empty
    Public Property UserName As String = String.Empty
    Public Property Password As String = String.Empty
End Class

Public Class VelratoTestServerConnectionReply
    Inherits VelratoReply
    Public Property Success As Boolean
    Public Property ServerInfo As String = String.Empty
    ''' <summary>
    ''' Starts as an empty array, so a reply built without names still enumerates cleanly.
    ''' </summary>
    Public Property DatabaseNames As String() = New String() {}

    ''' <summary>
    ''' True when the service could not open a SQL connection at all because
    ''' the building-block hits are not installed (SQL native client or CLR),
    ''' so the service has handed the caller its own prerequisite check.
    ''' </summary>
    Public Property PrerequisitesMissing As Boolean
End Class

Public Class VelratoSaveConfigRequest
    Inherits VelratoMessage
    ''' <summary>
    ''' The whole configuration crosses the pipe here, password included, to be written by the
    ''' service.
    ''' </summary>
    Public Property Config As VelratoServiceConnectionConfig
End Class

Public Class VelratoSaveConfigReply
    Inherits VelratoReply
End Class

Public Class VelratoRemoteLoginRequest
    Inherits VelratoMessage
    Public Property User As String = String.Empty
End Class

Public Class VelratoRemoteLoginReply
    Inherits VelratoReply
    Public Property PrivilegesJson As String = String.Empty
    ''' <summary>
    ''' Keyed by company, with that company's role names as the value. There is no initializer, so
    ''' it is Nothing until filled.
    ''' </summary>
    Public Property ClaimRolesByCompany As Dictionary(Of String, String())
End Class

Public Class VelratoRestartRequest
    Inherits VelratoMessage
End Class

''' <summary>
''' Fired by the service the moment it has exchanged each successfully pulled
''' offsite database, before the user's own restart is even granted (held if
''' a user is active). The folder is the branches' exchange folder - the one
''' shared root the server and its branches alone share.
''' </summary>
Public Class VelratoBackupsPulledEvent
    Inherits VelratoMessage
    Public Property Paths As VelratoServicePaths
    Public Property Scope As VelratoBackupScope
    ''' <summary>
    ''' BakUpFolder and DataFolder are plain paths with empty defaults, and no separator is added or
    ''' checked here.
    ''' </summary>
    Public Property BakUpFolder As String = String.Empty
    Public Property DataFolder As String = String.Empty
End Class

Public Class VelratoBackupNowRequest
    Inherits VelratoMessage
    Public Property Paths As VelratoServicePaths
    Public Property Scope As VelratoBackupScope
End Class

Public Class VelratoBackupNowReply
    Inherits VelratoReply
    Public Property BackedUpCount As Integer
    Public Property FailedCount As Integer
End Class

Public Class VelratoResumeTaskRequest
    Inherits VelratoMessage
    ''' <summary>
    ''' Free text defaulting to empty.
    ''' </summary>
    Public Property ResumeTask As String = String.Empty
End Class

''' <summary>
''' Resolve the service's shared data folder for a proposed configuration.
''' Sent to a workstation whenever it does not host the service itself; the
''' service owns the registry queries and the machine naming table, exactly
''' as it owns the configuration writes.
''' </summary>
Public Class VelratoGetSharingFolderRequest
    Inherits VelratoMessage
    ''' <summary>
    ''' The same full configuration type that VelratoSaveConfigRequest carries, so a proposed
    ''' configuration can be resolved before it is saved.
    ''' </summary>
    Public Property Config As VelratoServiceConnectionConfig
End Class

Public Class VelratoGetSharingFolderReply
    Inherits VelratoReply
    Public Property SharingFolder As String = String.Empty
End Class

Public Class VelratoGetBranchProfileRequest
    Inherits VelratoMessage
End Class

Public Class VelratoGetBranchProfileReply
    Inherits VelratoReply
    ''' <summary>
    ''' Profile has no initializer and is Nothing until set. This applies to every request and reply
    ''' below that carries one.
    ''' </summary>
    Public Property Profile As VelratoBranchLocalProfile
End Class

Public Class VelratoSaveBranchProfileRequest
    Inherits VelratoMessage
    Public Property Profile As VelratoBranchLocalProfile
End Class

Public Class VelratoSaveBranchProfileReply
    Inherits VelratoReply
End Class

Public Class VelratoTestBranchConnectionRequest
    Inherits VelratoMessage
    Public Property Profile As VelratoBranchLocalProfile
End Class

Public Class VelratoTestBranchConnectionReply
    Inherits VelratoReply
    Public Property Success As Boolean
    Public Property BakUpFolder As String = String.Empty
    Public Property ServerInfo As String = String.Empty
End Class

Public Class VelratoExchangeBranchSyncRequest
    Inherits VelratoMessage
    Public Property Profile As VelratoBranchLocalProfile
End Class

Public Class VelratoExchangeBranchSyncReply
    Inherits VelratoReply
End Class

Public Class VelratoPullBranchDatabaseRequest
    Inherits VelratoMessage
    Public Property Profile As VelratoBranchLocalProfile
End Class

Public Class VelratoPullBranchDatabaseReply
    Inherits VelratoReply
End Class

Public Class VelratoPushBranchDatabaseRequest
    Inherits VelratoMessage
    Public Property Profile As VelratoBranchLocalProfile
End Class

Public Class VelratoPushBranchDatabaseReply
    Inherits VelratoReply
End Class
