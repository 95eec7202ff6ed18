''' <summary>
''' One table's failure, recorded (the sync tolerates per-table failures rather
''' than aborting) and never swallowed (§10).
''' </summary>
Public NotInheritable Class VelratoReferenceTableFailure
    ''' <summary>
    ''' Defaults to an empty string, so consumers never see Nothing for the table name.
    ''' </summary>
    Public Property Table As String = String.Empty
    ''' <summary>
    ''' Also defaults to empty, so a recorded failure can be shown or joined without a null check.
    ''' </summary>
    Public Property Reason As String = String.Empty
End Class

''' <summary>
''' Outcome of one <see cref="VelratoReferenceServices.Refresh"/> call (§10.4): the
''' aggregate table counters, the core byte/row/time figures, and the failure /
''' schema-drift / unclassified lists.
''' </summary>
Public NotInheritable Class VelratoReferenceRefreshResult

    ''' <summary>Run outcome.</summary>
    Public Property Status As VelratoReferenceStatus = VelratoReferenceStatus.Ok

    ''' <summary>Resolved, actionable detail.</summary>
    Public Property Message As String = String.Empty

    ''' <summary>Shared watermark (UTC) the whole sync was consistent AS-OF, or Nothing if none.</summary>
    Public Property AsOfUtc As DateTime?

    ''' <summary>How the AS-OF watermark was determined.</summary>
    Public Property AsOfRule As String = String.Empty

    ''' <summary>IncrementalConsistent / IncrementalBestEffort / Full / SchemaOnly / None.</summary>
    Public Property ConsistencyMode As String = String.Empty

    ''' <summary>True when no table was detected modified at-or-after the watermark mid-run (§5.2).</summary>
    Public Property IsConsistent As Boolean

    ''' <summary>Setup-time consistency passes used.</summary>
    Public Property Passes As Integer

    ''' <summary>Whether the planned-copy snapshot isolated the detects.</summary>
    Public Property SnapshotUsed As Boolean

    ''' <summary>First copy: no prior stamps anywhere (per-table INCLUDE stamp is nondeterministic).</summary>
    Public Property FirstCopy As Boolean

    ''' <summary>True when the local schema pass ran (guard passed).</summary>
    Public Property SchemaCloneRan As Boolean

    ''' <summary>True for a local copy (local-to-local consistency + skip verification).</summary>
    Public Property LocalVerificationRan As Boolean

    ''' <summary>Eligible tables evaluated.</summary>
    Public Property TablesTotal As Integer

    ''' <summary>Tables fully reloaded.</summary>
    Public Property TablesReloaded As Integer

    ''' <summary>Tables already in sync (row + root + composite unchanged vs the live target).</summary>
    Public Property TablesUnchanged As Integer

    ''' <summary>Tables resumed from a completed stage (no source re-read).</summary>
    Public Property TablesResumed As Integer

    ''' <summary>Tables skipped as deleted-upstream.</summary>
    Public Property TablesSkipped As Integer

    ''' <summary>Tables that failed this run.</summary>
    Public Property TablesFailed As Integer

    ''' <summary>Total rows copied.</summary>
    Public Property RowsCopied As Long

    ''' <summary>Sampled total bytes received (not the authoritative network figure).</summary>
    Public Property BytesReceived As Long

    ''' <summary>Round trips to the source.</summary>
    Public Property SourceRoundTrips As Integer

    ''' <summary>Wall seconds.</summary>
    Public Property Seconds As Double

    ''' <summary>Throughput in megabytes per second.</summary>
    Public Property MegabytesPerSecond As Double

    ''' <summary>Source-vs-superset column drift (§4.3).</summary>
    Public Property Schema As SilaReferenceSchemaResult

    ''' <summary>Data-destructive-smell guard evaluation (§2.6).</summary>
    Public Property Guard As VelratoReferenceGuardResult

    ''' <summary>Tables that failed this run (with reasons).</summary>
    Public ReadOnly Property Failures As New List(Of VelratoReferenceTableFailure)()

    ''' <summary>Tables reloaded this run (fingerprint / first copy / schema drift).</summary>
    Public ReadOnly Property ReloadedTables As New List(Of String)()

    ''' <summary>Secret-carrying columns awaiting operator classification (§3.3).</summary>
    Public ReadOnly Property UnclassifiedSecretColumns As New List(Of String)()

    ''' <summary>Raw binary columns awaiting operator classification (§3.4).</summary>
    Public ReadOnly Property UnclassifiedBinaryColumns As New List(Of String)()

    ''' <summary>Notes (ordering moves, snapshot fallback, drift detail, ...).</summary>
    Public ReadOnly Property Notes As New List(Of String)()

    ''' <summary>True only for <see cref="VelratoReferenceStatus.Ok"/>.</summary>
    Public ReadOnly Property Success As Boolean
        Get
            ' Any status other than Ok reads as not successful. The table counters and Failures
            ' list are set separately and do not change this value, so a partial outcome must be
            ' read from them.
            Return Status = VelratoReferenceStatus.Ok
        End Get
    End Property

End Class
