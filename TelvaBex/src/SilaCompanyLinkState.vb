' Keeps one process-wide record of the active company connection string and its health (Online,
' Suspect or Lost), guarded by a single lock. SetSession starts a new generation with a fresh
' cancellation source. ReportSuspect shows Suspect on the UI context and runs background probes,
' whose result is posted back to ApplyResult. OnProbe sends outside results down the same path,
' each counting as one failure step rather than a confirmed loss. On the change to Lost, the
' session token is cancelled and that connection pool is cleared, and from then on Blocks,
' GuardRead and GuardOperation fail fast; generation and observation counters let stale callbacks
' discard themselves.
Imports System.Data.SqlClient
Imports System.Threading

''' <summary>
''' Tracks whether the current company database session is reachable. A
''' background probe on a short-lived connection confirms a suspected outage;
''' once the link is lost, guards fail fast for the same connection scope and
''' the session's cancellation token is cancelled.
''' </summary>
Friend NotInheritable Class SilaCompanyLinkState
    ''' <summary>
    ''' Every read and write of the shared fields goes through this lock, while Changed, Cancel and
    ''' ClearPool run outside it.
    ''' </summary>
    Private Shared ReadOnly Gate As New Object
    Private Shared current As SilaCompanyLinkStatus
    Private Shared scope As String = String.Empty
    Private Shared endpoint As String = String.Empty
    ''' <summary>
    ''' Increases only in SetSession, so any callback holding an older value knows its session has
    ''' ended and drops its result.
    ''' </summary>
    Private Shared generation As Long
    ''' <summary>
    ''' Bumped by each new session and each accepted OnProbe result, so a ReportSuspect probe can
    ''' tell whether other results arrived while it ran.
    ''' </summary>
    Private Shared observation As Long
    ''' <summary>
    ''' Observation number of the latest reachable OnProbe result, letting a probe started before
    ''' that success see it is outdated.
    ''' </summary>
    Private Shared lastSuccess As Long
    ''' <summary>
    ''' Consecutive unreachable results, capped at 2; reaching 2 means Lost.
    ''' </summary>
    Private Shared failures As Integer
    ''' <summary>
    ''' Allows only one ReportSuspect probe at a time; cleared by the probe's own callback or by
    ''' SetSession.
    ''' </summary>
    Private Shared probing As Boolean
    ''' <summary>
    ''' Context on which probe results are applied and status changes are published; Nothing when no
    ''' session is active.
    ''' </summary>
    Private Shared ui As WindowsFormsSynchronizationContext
    Private Shared cancellation As CancellationTokenSource

    Public Shared Event Changed As EventHandler

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Status As SilaCompanyLinkStatus
        Get
            SyncLock Gate
                Return current
            End SyncLock
        End Get
    End Property

    Public Shared ReadOnly Property IsLost As Boolean
        Get
            SyncLock Gate
                Return current = SilaCompanyLinkStatus.Lost
            End SyncLock
        End Get
    End Property

    Public Shared ReadOnly Property LostToken As CancellationToken
        Get
            SyncLock Gate
                Return If(cancellation Is Nothing, CancellationToken.None, cancellation.Token)
            End SyncLock
        End Get
    End Property

    Public Shared ReadOnly Property SessionGeneration As Long
        Get
            SyncLock Gate
                Return generation
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Joins data source and catalog with a null separator, so strings that differ only in options
    ''' such as timeout, pooling or application name map to the same server and database.
    ''' </summary>
    Private Shared Function EndpointKey(value As String) As String
        Dim builder As New SqlConnectionStringBuilder(value)
        Return builder.DataSource.Trim() & ControlChars.NullChar &
               builder.InitialCatalog.Trim()
    End Function

    ''' <summary>
    ''' Returns the string unchanged unless it is nonblank and VelratoBranchProfileStore has a
    ''' profile for companyKey; otherwise caps ConnectTimeout at 15 seconds, e.g. 30 becomes 15, 5
    ''' stays 5, and 0 (wait indefinitely) becomes 15.
    ''' </summary>
    Public Shared Function SessionConnectionString(value As String, companyKey As String) As String
        If String.IsNullOrWhiteSpace(value) OrElse
           Not VelratoBranchProfileStore.HasAny() OrElse
           VelratoBranchProfileStore.TryLoad(companyKey) Is Nothing Then
            Return value
        End If

        Dim builder As New SqlConnectionStringBuilder(value)
        If builder.ConnectTimeout = 0 OrElse builder.ConnectTimeout > 15 Then
            builder.ConnectTimeout = 15
        End If
        Return builder.ConnectionString
    End Function

    Public Shared Sub SetSession(value As String)
        value = If(value, String.Empty)
        SyncLock Gate
            ' Re-setting the same string is a no-op, so status, failures and the issued token
            ' survive.
            If String.Equals(scope, value, StringComparison.Ordinal) Then
                Return
            End If

            generation += 1
            observation += 1
            scope = value
            endpoint = If(value.Length = 0, String.Empty, EndpointKey(value))
            current = SilaCompanyLinkStatus.Online
            failures = 0
            probing = False
            ui = Nothing
            ' An empty string ends the session: no UI context and no cancellation source, so
            ' probes are ignored and tokens fall back to None.
            If value.Length > 0 Then
                ui = TryCast(SynchronizationContext.Current, WindowsFormsSynchronizationContext)
                If ui Is Nothing Then
                    ui = New WindowsFormsSynchronizationContext()
                End If
            End If
            ' Tokens handed out earlier stop matching cancellation.Token, so GuardOperation
            ' rejects them.
            cancellation = If(value.Length = 0, Nothing, New CancellationTokenSource())
        End SyncLock
    End Sub

    ''' <summary>
    ''' True only while Lost and the connection uses the session string exactly or points at the
    ''' same server and database, compared case-insensitively.
    ''' </summary>
    Public Shared Function Blocks(connection As SqlConnection) As Boolean
        SyncLock Gate
            If current <> SilaCompanyLinkStatus.Lost OrElse connection Is Nothing Then
                Return False
            End If

            Dim value = connection.ConnectionString
            Return String.Equals(scope, value, StringComparison.Ordinal) OrElse
                   String.Equals(endpoint, EndpointKey(value),
                                 StringComparison.OrdinalIgnoreCase)
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns the current session token only for the still relevant
    ''' connection scope.
    ''' </summary>
    Public Shared Function TokenFor(connection As SqlConnection) As CancellationToken
        SyncLock Gate
            ' Connections outside the session get None, so their work is not tied to this
            ' session's loss.
            If cancellation Is Nothing OrElse connection Is Nothing Then
                Return CancellationToken.None
            End If
            Dim value = connection.ConnectionString
            If Not String.Equals(scope, value, StringComparison.Ordinal) AndAlso
               Not String.Equals(endpoint, EndpointKey(value),
                                 StringComparison.OrdinalIgnoreCase) Then
                Return CancellationToken.None
            End If
            Return cancellation.Token
        End SyncLock
    End Function

    ''' <summary>
    ''' Guards long-lived workers/async operations. A token from an earlier
    ''' session, or one issued before the link was lost, fails before IO starts.
    ''' </summary>
    Public Shared Sub GuardOperation(token As CancellationToken)
        ' Tokens that cannot be cancelled, such as None, pass unchecked.
        If Not token.CanBeCanceled Then Return
        token.ThrowIfCancellationRequested()
        SyncLock Gate
            ' The token must be the exact current source's token: one from an earlier session or
            ' from before a recovery throws even if never cancelled, and everything throws while
            ' Lost, even before the background Cancel has run.
            If current = SilaCompanyLinkStatus.Lost OrElse cancellation Is Nothing OrElse
               Not token.Equals(cancellation.Token) Then
                Throw New OperationCanceledException(token)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Blocks only when this connection's scope or endpoint is lost; a Suspect
    ''' link does not block.
    ''' </summary>
    Public Shared Sub GuardRead(connection As SqlConnection)
        If Blocks(connection) Then Throw New SilaCompanyLinkLostException()
    End Sub

    ''' <summary>
    ''' Probes with its own fresh connection and SELECT 1; any failure other than
    ''' OutOfMemoryException is passed to SilaBranchFallback.IsDenial, whose answer becomes the
    ''' result.
    ''' </summary>
    Private Shared Async Function ReachableAsync(source As String) As Task(Of Boolean)
        Try
            ' Pooling is off so the probe opens a new physical connection instead of reusing a
            ' pooled one.
            Dim builder As New SqlConnectionStringBuilder(source) With {
                .Pooling = False,
                .ConnectTimeout = 3,
                .ConnectRetryCount = 0,
                .ApplicationName = "TelvaBex.BranchHealth"
            }
            ' The 6-second cap bounds open plus query together, each also limited to 3 seconds.
            Using timeout As New CancellationTokenSource(TimeSpan.FromMilliseconds(6000))
                Using connection As New SqlConnection(builder.ConnectionString)
                    Await connection.OpenAsync(timeout.Token).ConfigureAwait(False)
                    Using command As New SqlCommand("SELECT 1", connection) With {
                        .CommandTimeout = 3
                    }
                        Await command.ExecuteScalarAsync(timeout.Token).ConfigureAwait(False)
                    End Using
                End Using
            End Using
            Return True
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return SilaBranchFallback.IsDenial(ex)
        End Try
    End Function

    Public Shared Sub OnProbe(value As String,
                              expectedGeneration As Long,
                              reachable As Boolean)
        Dim processingContext As WindowsFormsSynchronizationContext
        Dim processedObservation As Long
        ' A result is accepted only for the same generation and exactly the current session string
        ' while a UI context exists.
        SyncLock Gate
            If expectedGeneration <> generation OrElse
               scope.Length = 0 OrElse
               scope <> value OrElse
               ui Is Nothing Then
                Return
            End If
            observation += 1
            processedObservation = observation
            If reachable Then lastSuccess = processedObservation
            processingContext = ui
        End SyncLock
        ' Rechecks on the UI context that no newer session or OnProbe result came in, so only the
        ' latest result is applied, unconfirmed.
        Dim apply As New SendOrPostCallback(
            Sub(unused)
                Dim current As Boolean
                SyncLock Gate
                    current = generation = expectedGeneration AndAlso
                              processedObservation = observation
                End SyncLock
                If current Then ApplyResult(expectedGeneration, reachable, False)
            End Sub)
        Dim readFromProcessingContext =
            ReferenceEquals(SynchronizationContext.Current, processingContext)

        ' Equal contexts mean the call is already on the UI thread.
        If readFromProcessingContext Then
            apply(Nothing)
        Else
            processingContext.Post(apply, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Unconfirmed unreachable results step Online to Suspect (failures 1) and then to Lost
    ''' (failures 2); a confirmed one sets failures to 2 and goes straight to Lost; reachable resets
    ''' to Online.
    ''' </summary>
    Private Shared Sub ApplyResult(expectedGeneration As Long,
                                   reachable As Boolean,
                                   confirmed As Boolean)
        Dim previous As SilaCompanyLinkStatus
        Dim expiredSource As CancellationTokenSource = Nothing
        Dim expiredScope As String = Nothing
        Dim changed As Boolean
        SyncLock Gate
            If expectedGeneration <> generation OrElse scope.Length = 0 Then Return
            previous = current
            If reachable Then
                failures = 0
                current = SilaCompanyLinkStatus.Online
                If previous = SilaCompanyLinkStatus.Lost Then
                    ' The source cancelled on loss cannot be reset, so recovery issues a new one.
                    cancellation = New CancellationTokenSource()
                End If
            Else
                failures = If(confirmed,
                              2,
                              Math.Min(2, failures + 1))
                current = If(failures >= 2,
                             SilaCompanyLinkStatus.Lost,
                             SilaCompanyLinkStatus.Suspect)
                ' Captured only on the change into Lost, so cancellation and pool clearing happen
                ' once per loss.
                If current = SilaCompanyLinkStatus.Lost AndAlso
                   previous <> current Then
                    expiredScope = scope
                    expiredSource = cancellation
                End If
            End If
            changed = current <> previous
        End SyncLock
        If expiredSource IsNot Nothing Then
            ' Cancel runs off the lock and off the UI thread, so token callbacks never run while
            ' Gate is held; Finally still clears the pool if a callback throws.
            Task.Run(Sub()
                         Try
                             expiredSource.Cancel()
                         Finally
                             Using connection As New SqlConnection(expiredScope)
                                 SqlConnection.ClearPool(connection)
                             End Using
                         End Try
                     End Sub)
        End If
        ' Raised outside the lock and only when the status actually differs.
        If changed Then RaiseEvent Changed(Nothing, EventArgs.Empty)
    End Sub

    Public Shared Sub ReportSuspect()
        Dim requestedScope As String
        Dim requestedGeneration As Long
        Dim requestedObservation As Long
        Dim requestedLastSuccess As Long
        Dim causes As WindowsFormsSynchronizationContext
        SyncLock Gate
            ' Ignored with no session, a probe already running, the link already Lost, or no UI
            ' context.
            If scope.Length = 0 OrElse
               probing OrElse
               current = SilaCompanyLinkStatus.Lost OrElse
               ui Is Nothing Then Return
            probing = True
            requestedScope = scope
            requestedGeneration = generation
            requestedObservation = observation
            requestedLastSuccess = lastSuccess
            causes = ui
        End SyncLock

        Dim publishSuspect As New SendOrPostCallback(
            Sub(unused)
                SyncLock Gate
                    ' Shows Suspect only if nothing happened since the request and the link is
                    ' still Online.
                    If generation = requestedGeneration AndAlso
                       observation = requestedObservation AndAlso
                       current = SilaCompanyLinkStatus.Online Then
                        current = SilaCompanyLinkStatus.Suspect
                    Else
                        Return
                    End If
                End SyncLock
                RaiseEvent Changed(Nothing, EventArgs.Empty)
            End Sub)
        causes.Post(publishSuspect, Nothing)

        Task.Run(Async Function()
                     Dim reachable = Await ReachableAsync(requestedScope).ConfigureAwait(False)
                     ' A second attempt runs only after a failure, so one success is enough while
                     ' Lost needs two failures.
                     If Not reachable Then
                         reachable = Await ReachableAsync(requestedScope).ConfigureAwait(False)
                     End If
                     Dim apply As New SendOrPostCallback(
                         Sub(unused)
                             SyncLock Gate
                                 ' probing is left alone for an old generation because SetSession
                                 ' already reset it.
                                 If generation <> requestedGeneration Then
                                     Return
                                 End If
                                 probing = False
                                 ' Dropped if a reachable OnProbe result arrived meanwhile, or,
                                 ' for a reachable probe, if any OnProbe result arrived;
                                 ' unreachable probe results still apply after unreachable OnProbe
                                 ' results.
                                 If lastSuccess <> requestedLastSuccess OrElse
                                    (reachable AndAlso observation <> requestedObservation) Then
                                     Return
                                 End If
                             End SyncLock
                             ' Passed as confirmed, so an unreachable result moves straight to
                             ' Lost.
                             ApplyResult(requestedGeneration, reachable, True)
                         End Sub)
                     causes.Post(apply, Nothing)
                 End Function)
    End Sub
End Class
