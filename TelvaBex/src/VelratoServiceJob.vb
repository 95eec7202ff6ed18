''' <summary>
''' Holds one queued service job as public fields: its kind, scope and payload, its state and
''' schedule times, the lease naming who runs it until when, attempt counts, and the recorded
''' outcome.
''' </summary>
Public NotInheritable Class VelratoServiceJob
Public JobID As Long
Public Kind As String = ""
Public ScopeKey As String = ""
Public Priority As Byte
Public PayloadText As String = ""
Public State As String = ""
Public RequestedUtc As Date
Public NotBeforeUtc As Date
Public RequestedByUser As Long?
Public RequestedByMachine As String = ""
Public LeaseToken As Guid?
Public LeaseUntilUtc As Date?
Public LeaseOwner As String = ""
Public Attempts As Integer
Public MaxAttempts As Integer
Public StartedUtc As Date?
Public FinishedUtc As Date?
Public ResultCode As Integer?
Public ResultText As String = ""
Public DurationMs As Integer?
Public RowsAffected As Integer?
Public SaveDate As Date?
Public Del As Integer
End Class
