Option Strict On
Option Explicit On

Imports System.Runtime.Serialization


''' <summary>
''' One row in the local branch profile cache. Persists everything from
''' <see cref="VelratoBranchRememberedIdentity"/> plus the SQL credentials
''' and refresh bookkeeping.
''' </summary>
<DataContract>
Friend NotInheritable Class VelratoBranchProfileRecord
    Inherits VelratoBranchRememberedIdentity

    ''' <summary>
    ''' These String.Empty defaults only apply to records built in code; DataContractSerializer
    ''' skips constructors, so a member missing from a loaded file comes back as Nothing.
    ''' </summary>
    <DataMember> Public Property CompanyDatabase As String = String.Empty
    <DataMember> Public Property CompanyName As String = String.Empty

    <DataMember> Public Property Server As String = String.Empty
    <DataMember> Public Property Database As String = String.Empty
    <DataMember> Public Property Login As String = String.Empty
    <DataMember> Public Property Password As String = String.Empty

    ''' <summary>
    ''' BranchID loads as 0 when it is absent from the file, the same value a new record starts
    ''' with.
    ''' </summary>
    <DataMember> Public Property BranchID As Integer
    <DataMember> Public Property BranchName As String = String.Empty
    <DataMember> Public Property IsServerPc As Boolean

    ''' <summary>UTC ticks of the last server-refresh attempt.</summary>
    <DataMember> Public Property LastRefreshTicks As Long

    ''' <summary>Most recently verified pairing mark for this DB/branch.</summary>
    <DataMember> Public Property CompanyMark As Guid

    ''' <summary>UTC ticks of the last successful mark verification with the server.</summary>
    <DataMember> Public Property MarkVerifiedTicks As Long

    <DataMember> Public Property AlwaysLocal As Boolean

    ''' <summary>UTC ticks of the last successful sync.</summary>
    <DataMember> Public Property LastSyncTicks As Long

End Class
