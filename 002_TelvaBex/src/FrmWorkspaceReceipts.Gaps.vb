' The workspace host's activation and lifecycle calls, answered as the sibling workspace forms do.
Partial Public Class FrmWorkspaceReceipts

    Public Sub ActivateWorkspaceView() Implements ISilaWorkspaceActivatableModule.ActivateWorkspaceView
        If IsDisposed OrElse Disposing Then Return
        pnlRibbonHost.Visible = True
        ribbonReceiptCommands.Visible = True
        UpdateSingleSurfaceVisibility()
        If Not _workspaceReady AndAlso Not _closing AndAlso _referenceLoadGate.NeedsRestart Then BeginReferenceLoad()
        RefreshMyWorkIfStale()
    End Sub

    Private Sub LifecycleActivate() Implements ISilaWorkspaceModuleLifecycle.Activate
        SilaWorkspaceActiveLoadScheduler.ActivateModule(SchedulerModuleKey)
        ActivateWorkspaceView()
        If _shell.IsIndicatorsVisibleView Then ScheduleIdleAutoLoad()
    End Sub

    Private Sub LifecycleDeactivate() Implements ISilaWorkspaceModuleLifecycle.Deactivate
        CancelIdleAutoLoad()
        LifecycleCancelPendingLoads()
        CancelMyWorkLoad()
        SilaWorkspaceActiveLoadScheduler.CancelModule(SchedulerModuleKey)
    End Sub

    Private Sub LifecycleCancelPendingLoads() Implements ISilaWorkspaceModuleLifecycle.CancelPendingLoads
        ' A bumped version discards every refresh already in flight.
        Threading.Interlocked.Increment(_refreshVersion)
        _autoReveal.Abandon()
        If dashboard IsNot Nothing AndAlso VelratoWorkspaceIdleAutoLoadCoordinator.HealthState <> VelratoWorkspaceAutoLoadHealthState.Healthy Then
            dashboard.ShowFirstLoadOnDemand("التحميل التلقائي متوقف على هذا الجهاز. اضغط تحديث لعرض بيانات آخر 7 أيام.")
        End If
        CancelAndDispose(_analyticsCancellation)
        CancelAndDispose(_movementCancellation)
    End Sub

    Private ReadOnly Property CanEvict As Boolean Implements ISilaWorkspaceModuleLifecycle.CanEvict
        Get
            Return Not IsDisposed AndAlso Not Disposing
        End Get
    End Property

    Private ReadOnly Property HasPersistentView As Boolean Implements ISilaWorkspacePersistentViewModule.HasPersistentView
        Get
            Return dashboard IsNot Nothing AndAlso Not dashboard.IsDisposed
        End Get
    End Property

    Public Sub New(profile As VelratoWorkspaceReceiptProfile, catalogModule As VelratoWorkspaceModuleDefinition, commands As List(Of SilaWorkspaceRibbonCommand), title As String)
        Me.New()
        ReceiptProfile = profile
        If profile IsNot Nothing Then ModuleType = profile.ModuleType
        ModuleDefinition = catalogModule
        WorkspaceRibbonCommands = commands
        If Not String.IsNullOrWhiteSpace(title) Then Text = title
    End Sub
End Class
