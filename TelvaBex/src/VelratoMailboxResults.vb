''' <summary>
''' Result envelope of a mailbox call.
''' </summary>
Public Class VelratoMailboxResult

    ''' <summary>Envelope status. "ok" by default.</summary>
    Public Property Status As String = "ok"

    ''' <summary>Optional business code. Empty by default.</summary>
    Public Property Code As String = String.Empty

    ''' <summary>HTTP status code of the underlying call.</summary>
    Public Property HttpStatus As Integer

    ''' <summary>
    ''' Ordinal comparison is case-sensitive, so "OK" or "Ok" reads as not ok, and a Nothing Status
    ''' also gives False. HttpStatus is not consulted.
    ''' </summary>
    Public ReadOnly Property IsOk As Boolean
        Get
            Return String.Equals(Status, "ok", StringComparison.Ordinal)
        End Get
    End Property

End Class

''' <summary>Result with an optional value payload.</summary>
Public NotInheritable Class VelratoMailboxResult(Of T)
    Inherits VelratoMailboxResult

    ''' <summary>
    ''' Unset, this holds the default of T (Nothing or zero), so an empty Value alone does not show
    ''' whether the call failed.
    ''' </summary>
    Public Property Value As T

End Class

''' <summary>One paired device.</summary>
Public NotInheritable Class VelratoMailboxDevice

    ''' <summary>
    ''' Unset, this is Guid.Empty.
    ''' </summary>
    Public Property DeviceKey As System.Guid
    Public Property PublicKey As String = String.Empty

    Public Property BranchId As Integer

    Public Property DeviceCode As String = String.Empty
    Public Property Label As String = String.Empty

End Class

''' <summary>One Work item in the mailbox.</summary>
Public NotInheritable Class VelratoMailboxWorkItem

    Public Property ItemId As System.Guid
    Public Property DeviceKey As System.Guid
    Public Property Name As String = String.Empty
    Public Property Size As Long
    Public Property Sha256 As String = String.Empty
    Public Property FirstSeq As Long
    Public Property LastSeq As Long

    ''' <summary>
    ''' This is not nullable, so an unset value reads as DateTime.MinValue with an Unspecified kind
    ''' rather than as missing.
    ''' </summary>
    Public Property ReceivedUtc As DateTime

End Class

''' <summary>One page of the Work listing.</summary>
Public NotInheritable Class VelratoMailboxWorkPage

    ''' <summary>
    ''' The list is created once and cannot be replaced, so Items is never Nothing; callers fill it
    ''' in place.
    ''' </summary>
    Public ReadOnly Property Items As New List(Of VelratoMailboxWorkItem)()

    ''' <summary>Continuation token; empty by default.</summary>
    Public Property [Next] As String = String.Empty

End Class

''' <summary>
''' Current owner state and the last acknowledgement.
''' </summary>
Public NotInheritable Class VelratoMailboxWorkState

    Public Property State As String = String.Empty

    Public Property Offset As Long

    Public Property AckResult As String = String.Empty
    Public Property AckCode As String = String.Empty

    ''' <summary>UTC timestamp of the last acknowledgement received.</summary>
    Public Property ReceivedUtc As DateTime?

End Class

''' <summary>Owner's answer bytes addressed to a device, with their serial.</summary>
Public NotInheritable Class VelratoMailboxAnswers

    ''' <summary>
    ''' Unlike the string fields, Bytes has no initializer and stays Nothing until assigned.
    ''' </summary>
    Public Property Bytes As Byte()
    Public Property Serial As Long
    Public Property Sha256 As String = String.Empty

End Class

''' <summary>Metadata of the current warehouse snapshot.</summary>
Public NotInheritable Class VelratoMailboxSnapshotInfo

    Public Property SnapshotId As System.Guid
    Public Property Size As Long
    Public Property Sha256 As String = String.Empty
    Public Property CreatedUtc As DateTime

    ''' <summary>
    ''' Nothing until assigned, like Bytes.
    ''' </summary>
    Public Property Manifest As Byte()

End Class

''' <summary>Last-seen marker and the pending flag for one paired device.</summary>
Public NotInheritable Class VelratoMailboxDeviceSeen

    Public Property DeviceKey As System.Guid

    ''' <summary>UTC time the device was last seen; null if never seen.</summary>
    Public Property LastSeenUtc As DateTime?

    Public Property PendingWork As Integer

    Public Property RefreshWantedUtc As DateTime?

End Class

''' <summary>Owner visibility payload, with the snapshot when one exists.</summary>
Public NotInheritable Class VelratoMailboxOwnerStatus

    Public Property ServerUtc As DateTime
    Public Property BytesUsed As Long
    Public Property QuotaBytes As Long

    ''' <summary>
    ''' Same rule as Items: the list is fixed and never Nothing, and entries are added to it.
    ''' </summary>
    Public ReadOnly Property Devices As New List(Of VelratoMailboxDeviceSeen)()

    ''' <summary>Null when there is no warehouse snapshot.</summary>
    Public Property Snapshot As VelratoMailboxSnapshotInfo

End Class

''' <summary>Status payload a device pulls to track its pending state.</summary>
Public NotInheritable Class VelratoMailboxDeviceStatus

    Public Property ServerUtc As DateTime

    ''' <summary>UTC time the owner was last seen; null if never seen.</summary>
    Public Property OwnerLastSeenUtc As DateTime?

    Public Property PendingWork As Integer

End Class
