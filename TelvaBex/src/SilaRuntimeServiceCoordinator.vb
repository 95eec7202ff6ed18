' Manages the lifetimes of the company scope and the user scope. StartCompanyScope runs once per
' server/database key: it clears caches, resumes RequestGate, reads program settings, starts
' branch, device and resident services, and then launches a cancellable cache warmup.
' StartUserScope and StopUserScope turn the main form's per-user services on and off, keyed by the
' session cache key. ResetCompanyScopeAsync stops listeners and services, pauses RequestGate and
' only then clears company state. The scope keys, the warmup cancellation source and the warmup
' task are shared under SyncRoot, and clearing a key is what lets the next Start call run in full
' again.
Imports System.Threading

Public NotInheritable Class SilaRuntimeServiceCoordinator
    Private Shared ReadOnly SyncRoot As New Object()
    ''' <summary>
    ''' Resumed in StartCompanyScope and paused by StopCompanyRequestsAsync.
    ''' </summary>
    Public Shared ReadOnly RequestGate As New SilaCompanyRequestGate()
    ''' <summary>
    ''' Identifies the current warmup; the running warmup compares against it by reference to know
    ''' whether it is still current.
    ''' </summary>
    Private Shared _companyWarmupCancellation As CancellationTokenSource
    Private Shared _companyWarmupTask As Task
    ''' <summary>
    ''' An empty key means no scope is open. A company key always contains "|", so the empty value
    ''' never matches a real company.
    ''' </summary>
    Private Shared _companyScopeKey As String = String.Empty
    Private Shared _userScopeKey As String = String.Empty

    Private Sub New()
    End Sub

    Public Shared Sub StartCompanyScope()
        Dim information = VelratoSessionContext.Refresh(0L)
        ' For example, "SRV01|A_TelvaBex". It is compared case-insensitively, so reopening the
        ' same company restarts nothing, including RequestGate.Resume.
        Dim scopeKey = information.ServerName & "|" & information.DatabaseName
        Dim cancellation As CancellationTokenSource

        SyncLock SyncRoot
            If String.Equals(_companyScopeKey, scopeKey, StringComparison.OrdinalIgnoreCase) Then Return
            _companyScopeKey = scopeKey
            ' A new company invalidates the user scope, so the next StartUserScope runs its full
            ' startup.
            _userScopeKey = String.Empty
            CancelCompanyWarmup()
            cancellation = New CancellationTokenSource()
            _companyWarmupCancellation = cancellation
            VelratoReadOnlyDataLoader.ClearSessionCache()
            VelratoWorkspaceReferenceCache.Invalidate()
        End SyncLock
        ' Resumed only after the caches above are cleared, so requests let through do not see the
        ' previous company's cached data.
        RequestGate.Resume()

        ' OBJECT_ID yields NULL when the table is absent, so the SilaBranchServerTable column
        ' tells whether dbo.TblSilaBranchServer exists in this database.
        TelvaBexModule.ProgDt = TelvaBexModule.OBJ.GetDataTable("SELECT TOP(1) *, OBJECT_ID(N'dbo.TblSilaBranchServer', N'U') AS SilaBranchServerTable FROM TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
        SilaBranchMode.ReadAtCompanyOpen(TelvaBexModule.ProgDt, TelvaBexModule.OBJ.SQLconn.ConnectionString)
        ' Nothing when the query returned no table or no rows.
        TelvaBexModule.ProgDr = If(TelvaBexModule.ProgDt IsNot Nothing AndAlso TelvaBexModule.ProgDt.Rows.Count > 0, TelvaBexModule.ProgDt.Rows(0), Nothing)
        If SilaBranchMode.IsBranchDatabase Then
            SilaBranchMode.SetLicenceDeadline(SilaBranchLicenceRuntime.DeadlineForMarker())
        End If
        SilaMarbleRuntime.CaptureCompanySettings(TelvaBexModule.ProgDr, TelvaBexModule.OBJ.SQLconn.ConnectionString)
        SilaResidentServiceHost.TryAcquireOwnership()
        SilaResidentServiceHost.StartLicensedCompany()
        ' A branch database starts only the outbox, and only when headless. A headless non-branch
        ' database starts the service listener, and an interactive one starts the per-machine
        ' listener. Every non-branch database also starts the watch.
        If SilaBranchMode.IsBranchDatabase Then
            If SilaHeadlessCompanyHost.IsHeadless Then
                SilaBranchOutboxHost.StartIfServerPc(TelvaBexModule.OBJ.SQLconn.ConnectionString)
            End If
        ElseIf SilaHeadlessCompanyHost.IsHeadless Then
            LabDeviceListener.StartForService(TelvaBexModule.OBJ.SQLconn.ConnectionString)
        Else
            LabDeviceListener.StartForThisMachine(TelvaBexModule.OBJ.SQLconn.ConnectionString)
        End If
        If Not SilaBranchMode.IsBranchDatabase Then
            LabDeviceListener.StartWatch(TelvaBexModule.OBJ.SQLconn.ConnectionString, SilaHeadlessCompanyHost.IsHeadless)
        End If
        SilaBranchFallback.EnsureLocalOutboxHost()

        ' Headless hosts skip the warmup entirely.
        If Not SilaHeadlessCompanyHost.IsHeadless Then
            Dim warmupTask As Task = Task.Run(
                Async Function()
                    Try
                        ' Checked before each step, so a cancel between the two caches stops the
                        ' second one.
                        cancellation.Token.ThrowIfCancellationRequested()
                        Await VelratoWorkspaceReferenceCache.WarmAsync(cancellation.Token).ConfigureAwait(False)

                        cancellation.Token.ThrowIfCancellationRequested()
                        Await VelratoInvoiceStartupCache.WarmUpCompanyInvoiceDataAsync(cancellation.Token).ConfigureAwait(False)
                    Catch ex As OperationCanceledException
                    Catch ex As Exception
                        Trace.WriteLine("Company scope warmup failed: " & ex.ToString())
                    Finally
                        ' Clears the fields only if no newer company has replaced this source;
                        ' either way this task owns and disposes its own source, since
                        ' CancelCompanyWarmup only detaches it.
                        SyncLock SyncRoot
                            If ReferenceEquals(_companyWarmupCancellation, cancellation) Then
                                _companyWarmupCancellation = Nothing
                                _companyWarmupTask = Nothing
                            End If
                            cancellation.Dispose()
                        End SyncLock
                    End Try
                End Function)
            SyncLock SyncRoot
                ' If the warmup already finished, it has cleared the fields, so the reference
                ' check keeps a completed task from being stored.
                If ReferenceEquals(_companyWarmupCancellation, cancellation) Then
                    _companyWarmupTask = warmupTask
                End If
            End SyncLock
        End If
    End Sub

    Public Shared Sub StartUserScope(ByVal mainForm As FrmMain)
        ' With a closed form nothing changes and the key is not recorded, so a later call still
        ' runs the full startup.
        If mainForm Is Nothing OrElse mainForm.IsDisposed Then Return
        Dim information = VelratoSessionContext.Current
        SyncLock SyncRoot
            ' Same user key: services are only re-enabled, and the deferred startup is not
            ' repeated.
            If String.Equals(_userScopeKey, information.CacheKey, StringComparison.OrdinalIgnoreCase) Then
                mainForm.SetRuntimeUserServicesEnabled(True)
                Return
            End If
            _userScopeKey = information.CacheKey
        End SyncLock
        VelratoWorkspaceIdleAutoLoadCoordinator.ResetSession()
        mainForm.SetRuntimeUserServicesEnabled(True)
        mainForm.RunDeferredUserStartupServices()
        TelvaBexModule.OBJ.ResetAmbientConnection()
    End Sub

    Public Shared Sub StopUserScope(ByVal mainForm As FrmMain)
        ' The shared user state is cleared even when the form is gone; only the form calls are
        ' skipped.
        VelratoDocumentClassificationRuntime.StopCurrent()
        SilaPermissionEvaluator.Invalidate()
        SilaPermissionEvaluator.ForgetLastKnownGood()
        TelvaBexModule.OBJ.ResetAmbientConnection()
        VelratoWorkspaceIdleAutoLoadCoordinator.CancelAll()
        SyncLock SyncRoot
            _userScopeKey = String.Empty
        End SyncLock
        If mainForm Is Nothing OrElse mainForm.IsDisposed Then Return
        mainForm.SetRuntimeUserServicesEnabled(False)
        mainForm.CancelWorkspacePendingOperations()
    End Sub

    ''' <summary>
    ''' Clears both keys, so the next StartCompanyScope runs fully even for the same company. It
    ''' neither stops listeners nor pauses the gate; ResetCompanyScopeAsync does that first.
    ''' </summary>
    Public Shared Sub ResetCompanyScope()
        VelratoDocumentClassificationRuntime.StopCurrent()
        SilaPermissionEvaluator.Invalidate()
        SilaPermissionEvaluator.ForgetLastKnownGood()
        SilaPermissionV2SchemaService.ResetConnectionCache()
        VelratoWorkspaceIdleAutoLoadCoordinator.CancelAll()
        SyncLock SyncRoot
            CancelCompanyWarmup()
            _companyScopeKey = String.Empty
            _userScopeKey = String.Empty
            VelratoSessionContext.Clear()
            VelratoWorkspaceReferenceCache.Invalidate()
            VelratoReadOnlyDataLoader.ClearSessionCache()
        End SyncLock
        SilaBranchMode.Clear()
    End Sub

    ''' <summary>
    ''' Callers hold SyncRoot. The source is cancelled and detached but not disposed, because the
    ''' warmup task disposes it in its Finally.
    ''' </summary>
    Private Shared Sub CancelCompanyWarmup()
        If _companyWarmupCancellation IsNot Nothing Then
            _companyWarmupCancellation.Cancel()
            _companyWarmupCancellation = Nothing
            _companyWarmupTask = Nothing
        End If
    End Sub

    Public Shared Async Function StopCompanyRequestsAsync() As Task
        Await RequestGate.PauseAsync()
    End Function

    Public Shared Async Function ResetCompanyScopeAsync() As Task
        LabDeviceListener.StopWatch()
        LabDeviceListener.Stop()
        SilaResidentServiceHost.StopCompanyServices()
        Await StopCompanyRequestsAsync()
        ' Shared connections and caches forget this company only after the request gate
        ' has been paused.
        ResetCompanyScope()
    End Function
End Class
