' Two plain property bags with defaults and no behaviour of their own: one holds a snapshot of a
' copy run's phase, table counts, rows, bytes and time estimate, and the other holds the settings
' for that run, including cancellation, timeouts, callbacks, verification and batching sizes.
Imports System.Threading

Public NotInheritable Class SilaReferenceProgress
    Public Property Phase As String = String.Empty
    Public Property CurrentTable As String = String.Empty
    Public Property TablesDone As Integer
    Public Property TablesTotal As Integer
    Public Property RowsCopied As Long
    Public Property BytesReceived As Long
    ''' <summary>
    ''' Defaults to -1.0 rather than 0, so an unset estimate stays distinct from zero seconds
    ''' remaining.
    ''' </summary>
    Public Property EstimatedRemainingSeconds As Double = -1.0
End Class

Public NotInheritable Class SilaReferenceOptions
    ''' <summary>
    ''' CancellationToken.None never signals, so a run cannot be cancelled unless a real token is
    ''' assigned.
    ''' </summary>
    Public Property Token As CancellationToken = CancellationToken.None
    Public Property CommandTimeoutSeconds As Integer = 120
    Public Property DataTimeoutSeconds As Integer = 3600
    Public Property SourceObserver As Action(Of String)
    Public Property TestHook As Action(Of String, Long)
    Public Property ApplicationName As String = "SilaReferenceCopy"

    Public Property Policy As VelratoReferencePolicy
    Public Property AttachmentsEnabled As Boolean
    Public Property ConsistencyRequest As SilaReferenceConsistencyRequest = SilaReferenceConsistencyRequest.Auto
    Public Property MaxPasses As Integer = 4
    Public Property VerifyLocal As Boolean
    Public Property VerifyEveryDays As Integer = 7
    Public Property ApplyGuard As Boolean = True
    Public Property ForceFullReload As Boolean

    ''' <summary>
    ''' Left Nothing unless assigned, like the other Action properties here.
    ''' </summary>
    Public Property Progress As Action(Of SilaReferenceProgress)
    Public Property NotifyRows As Integer = 10000
    Public Property BulkBatchSize As Integer = 10000
End Class
