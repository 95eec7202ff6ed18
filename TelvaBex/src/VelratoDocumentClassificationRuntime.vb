''' <summary>
''' Binds the signed-in user to a classification-protected form of the shared connection string, and
''' keeps that binding only while the same user stays signed in. StartAuthenticated checks the
''' database, engages protection when needed, installs the schema and binds a session. It then
''' stores the source, the bound string and the actor under Gate and starts a 30-second refresh
''' timer. IsBound and DisplaySource trust the stored state only while the current user number still
''' equals the stored actor. StopCurrent clears that state, increments _generation, points the
''' shared connection back and revokes the session, and RefreshTick compares generations to discard
''' work that finishes after such a change.
''' </summary>
Friend NotInheritable Class VelratoDocumentClassificationRuntime
    Private Shared ReadOnly Gate As New Object()
    Private Shared _source, _bound As String
    ''' <summary>
    ''' Incremented by every StopCurrent, so a refresh started earlier can tell it is stale even if
    ''' a later binding produced the same bound string.
    ''' </summary>
    Private Shared _generation As Long
    ''' <summary>
    ''' -1 marks "no actor"; every reader compares it with the current user number before using the
    ''' binding.
    ''' </summary>
    Private Shared _actor As Long = -1L
    Private Shared _timer As Timer
    ''' <summary>
    ''' Stops ticks from overlapping, because the handler awaits background work while the timer
    ''' keeps firing.
    ''' </summary>
    Private Shared _refreshing As Boolean

    Friend Shared Event AccessInvalidated As EventHandler

    Private Sub New()
    End Sub
    Friend Shared Sub StartAuthenticated()
        ' Any earlier binding is torn down first, so each early Return below leaves the runtime
        ' unbound rather than holding a previous user's session.
        StopCurrent()
        ' No binding is made when labels are off, when the user has TopSecret clearance, or when
        ' there is no shared connection.
        If Not SilaDocumentClassification.LabelEnabled() OrElse SilaDocumentClassification.CurrentClearance() = SilaDocumentClassificationLevel.TopSecret OrElse TelvaBexModule.OBJ Is Nothing OrElse TelvaBexModule.OBJ.SQLconn Is Nothing Then Return

        Dim source = TelvaBexModule.OBJ.SQLconn.ConnectionString
        Dim actor = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim bound As String
        Try
            ' When protection is not yet engaged, sign-in continues unbound unless this actor is
            ' withheld. In that case the probe is closed and engagement is attempted, and a
            ' non-null error aborts sign-in.
            Using probe As New SqlClient.SqlConnection(SilaDocumentClassificationEngine.UnboundSource(source))
                probe.Open()
                If Not SilaDocumentClassificationEngine.IsEngaged(probe, Nothing) Then
                    If Not SilaDocumentClassificationEngine.UserIsWithheld(probe, actor) Then Return
                    probe.Close()
                    Dim engageError = SilaDocumentClassificationEngine.TryEngage(source)
                    If engageError IsNot Nothing Then Throw New SilaClassificationAccessException(engageError)
                End If
            End Using
            SilaDocumentClassificationSchema.EnsureInstalled(source)
            bound = SilaDocumentClassificationSession.BindCurrent(source)
        Catch ex As SilaClassificationAccessException
            Throw
        Catch ex As Exception
            VelratoFailureDiagnostics.Capture(ex, "DocumentPrivacy.SignIn", "", Nothing)
            Throw New SilaClassificationAccessException("تعذر تجهيز حماية المستندات السرية الآن. أعد المحاولة بعد قليل.")
        End Try
        ' The user is read again after the slow binding work; if it changed meanwhile, the new
        ' session is revoked and nothing is stored.
        If actor <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() Then
            SilaDocumentClassificationSession.Revoke(bound)
            Throw New SilaClassificationAccessException("تغير المستخدم أثناء تسجيل الدخول. سجّل الدخول من جديد.")
        End If

        SyncLock Gate
            _source = source
            _bound = bound
            _actor = actor
        End SyncLock
        ' Cached data loaded before binding must not be served under the new binding.
        VelratoReadOnlyDataLoader.ClearSessionCache()
        _timer = New Timer With {.Interval = 30000}
        AddHandler _timer.Tick, AddressOf RefreshTick
        _timer.Start()
    End Sub

    Friend Shared ReadOnly Property IsBound() As Boolean
        Get
            SyncLock Gate
                Return _bound IsNot Nothing AndAlso _actor = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
            End SyncLock
        End Get
    End Property

    Friend Shared Function ForConnection(ByVal source As String) As String
        Return source
    End Function

    ''' <summary>
    ''' Returns the bound string only for a source that matches the stored one (ignoring Application
    ''' Name) while the stored actor is still signed in. Blank sources and other connections come
    ''' back unchanged.
    ''' </summary>
    Friend Shared Function DisplaySource(ByVal source As String) As String
        If String.IsNullOrWhiteSpace(source) Then Return source
        SyncLock Gate
            If _bound Is Nothing OrElse _actor <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() Then Return source
            Return If(SameCompanyConnection(source, _source), _bound, source)
        End SyncLock
    End Function

    Friend Shared Sub StopCurrent()
        If _timer IsNot Nothing Then
            _timer.Stop()
            _timer.Dispose()
            _timer = Nothing
        End If
        ' State is swapped out under the lock before the slower revoke work, so readers see
        ' "unbound" at once.
        Dim source, bound As String
        SyncLock Gate
            source = _source
            bound = _bound
            _source = Nothing
            _bound = Nothing
            _actor = -1L
            _generation += 1L
        End SyncLock
        If bound IsNot Nothing Then
            Try
                ' The shared connection is reset only when it currently holds exactly the bound
                ' string; otherwise it is left alone.
                If TelvaBexModule.OBJ IsNot Nothing AndAlso TelvaBexModule.OBJ.SQLconn IsNot Nothing AndAlso String.Equals(TelvaBexModule.OBJ.SQLconn.ConnectionString, bound, StringComparison.Ordinal) Then
                    TelvaBexModule.OBJ.ResetAmbientConnection()
                    TelvaBexModule.OBJ.SQLconn.Close()
                    TelvaBexModule.OBJ.SQLconn.ConnectionString = source
                End If
                ' With the company link lost, revocation runs on a background task so sign-out
                ' does not wait on it; its failures are only logged.
                If SilaCompanyLinkState.IsLost Then
                    Threading.Tasks.Task.Run(Sub()
                                                 Try
                                                     SilaDocumentClassificationSession.Revoke(bound)
                                                 Catch ex As Exception
                                                     VelratoFailureDiagnostics.Capture(ex, "DocumentPrivacy.SessionEnd", "", Nothing)
                                                 End Try
                                             End Sub)
                Else
                    SilaDocumentClassificationSession.Revoke(bound)
                End If
            Catch ex As Exception
                VelratoFailureDiagnostics.Capture(ex, "DocumentPrivacy.SessionEnd", "", Nothing)
            Finally
                ' Runs whether or not revocation succeeded.
                VelratoReadOnlyDataLoader.ClearSessionCache()
            End Try
        End If
    End Sub
    ''' <summary>
    ''' True only if no StopCurrent ran since the snapshot, the bound string is unchanged and the
    ''' same user is signed in.
    ''' </summary>
    Private Shared Function IsCurrentBinding(ByVal bound As String, ByVal generation As Long) As Boolean
        SyncLock Gate
            Return generation = _generation AndAlso String.Equals(bound, _bound, StringComparison.Ordinal) AndAlso _actor = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        End SyncLock
    End Function

    ''' <summary>
    ''' The builders normalise key order and synonyms, and Application Name is dropped, so two
    ''' strings that differ only in that key count as the same connection.
    ''' </summary>
    Private Shared Function SameCompanyConnection(ByVal left As String, ByVal right As String) As Boolean
        Dim leftBuilder As New SqlClient.SqlConnectionStringBuilder(left), rightBuilder As New SqlClient.SqlConnectionStringBuilder(right)
        leftBuilder.Remove("Application Name")
        rightBuilder.Remove("Application Name")
        Return leftBuilder.EquivalentTo(rightBuilder)
    End Function

    Private Shared Async Sub RefreshTick(ByVal sender As Object, ByVal e As EventArgs)
        If _refreshing Then Return
        Dim bound As String
        Dim generation As Long
        SyncLock Gate
            bound = _bound
            generation = _generation
        End SyncLock
        If bound Is Nothing Then Return
        _refreshing = True
        Try
            ' The check runs off the timer thread; after each await the snapshot is checked again
            ' before anything is acted on.
            Dim changed = Await Threading.Tasks.Task.Run(Function() SilaDocumentClassificationSession.NeedsRefresh(bound))
            If Not IsCurrentBinding(bound, generation) OrElse Not changed Then Return
            ' Listeners hear of the access change and the cache is cleared before rebinding.
            RaiseEvent AccessInvalidated(Nothing, EventArgs.Empty)
            VelratoReadOnlyDataLoader.ClearSessionCache()
            Dim refreshed = Await Threading.Tasks.Task.Run(Function() SilaDocumentClassificationSession.BindCurrent(bound))
            If Not IsCurrentBinding(bound, generation) Then Return
            ' Rebinding must reproduce the same bound string; a different one is treated as a
            ' failure.
            If Not String.Equals(refreshed, bound, StringComparison.Ordinal) Then Throw New InvalidOperationException("تغير اتصال حماية المستندات.")
        Catch ex As Exception
            ' A failure notifies listeners only if its binding is still current; stale failures
            ' are just logged.
            If IsCurrentBinding(bound, generation) Then RaiseEvent AccessInvalidated(Nothing, EventArgs.Empty)
            VelratoFailureDiagnostics.Capture(ex, "DocumentPrivacy.Refresh", "", Nothing)
        Finally
            _refreshing = False
        End Try
    End Sub
End Class
