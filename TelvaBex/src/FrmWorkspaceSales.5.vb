' Refreshes the sales workspace dashboard for the active document type, running analytics first
' and then movement. Idle auto-load stages instead hand off to the auto-reveal helper. Each
' refresh atomically takes a new version number, and the movement step is skipped when
' IsRefreshCurrent rejects the version taken at the start.
Imports System.Threading
Imports DevExpress.Utils
Imports DevExpress.XtraEditors

Partial Public Class FrmWorkspaceSales
    Inherits DevExpress.XtraEditors.XtraForm
    Implements ISilaWorkspaceModuleRoot, ISilaWorkspaceRefreshableModule, ISilaWorkspaceActivatableModule, ISilaWorkspaceModuleLifecycle, ISilaWorkspacePersistentViewModule

    ''' <summary>
    ''' Being an Async Sub lets this be wired to an event; the raiser does not wait for the refresh
    ''' to finish.
    ''' </summary>
    Private Async Sub RefreshDashboardFromEvent()
        Await RefreshDashboardAsync()
    End Sub

    Public Async Sub RefreshWorkspaceData() Implements ISilaWorkspaceRefreshableModule.RefreshWorkspaceData
        ' My-work loading starts on every call, but the dashboard refreshes only while the shell
        ' shows the indicators view.
        BeginMyWorkLoad()
        If Not _shell.IsIndicatorsVisibleView Then Return

        BeginExplicitLoad()
        Await RefreshDashboardAsync()
    End Sub

    Private Async Function RunAutoAnalyticsStageAsync(token As CancellationToken) As Task(Of SilaWorkspaceIdleAutoLoadStageResult)
        token.ThrowIfCancellationRequested()
        ' Cancellation is checked first; when idle auto-load may not continue, the stage reports
        ' Suppressed without preparing anything.
        If Not CanContinueIdleAutoLoad() Then Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed

        Return Await _autoReveal.PrepareStageAsync(token)
    End Function

    Private Async Function RunAutoMovementStageAsync(token As CancellationToken) As Task(Of SilaWorkspaceIdleAutoLoadStageResult)
        token.ThrowIfCancellationRequested()
        If Not CanContinueIdleAutoLoad() Then Return SilaWorkspaceIdleAutoLoadStageResult.Suppressed

        Return Await _autoReveal.RevealStageAsync(token)
    End Function

    Private Async Function PrepareAutoAnalyticsAsync(token As CancellationToken) As Task(Of AutoAnalyticsPayload)
        Dim context As SilaWorkspaceDashboardContext =
            CreateAuthorizedDashboardContext(_activeDocumentType, 1)
        Dim snapshot As VelratoWorkspaceDashboardSnapshot =
            Await PrepareAnalyticsAsync(context, token)
        ' A Nothing snapshot yields a Nothing payload, so a context is only carried along with
        ' real data.
        Return If(snapshot Is Nothing,
                  Nothing,
                  New AutoAnalyticsPayload With {.Snapshot = snapshot, .Context = context})
    End Function

    Private Async Function PrepareAutoMovementAsync(token As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        Return Await PrepareMovementAsync(CreateAuthorizedDashboardContext(_activeDocumentType, 1),
                                          token)
    End Function

    Private Async Function RefreshDashboardAsync() As Task
        ' Nothing runs without dashboard permission, with document type 0, while disposing, or
        ' before the indicators view is ready.
        If Not _canViewDashboard OrElse _activeDocumentType = 0 OrElse
           IsDisposed OrElse Disposing OrElse Not IndicatorsViewReady() Then Return

        Dim refreshVersion As Long = Interlocked.Increment(_refreshVersion)
        Dim context As SilaWorkspaceDashboardContext = CreateAuthorizedDashboardContext(_activeDocumentType, 1)
        Await RefreshAnalyticsAsync(context)
        ' Skips movement when another refresh raised the version during the analytics await.
        If Not IsRefreshCurrent(refreshVersion) Then Return
        Await RefreshMovementAsync(context)
    End Function

    Private Async Function RefreshAnalyticsAsync(context As SilaWorkspaceDashboardContext) As Task
        Dim snapshot As VelratoWorkspaceDashboardSnapshot = Await PrepareAnalyticsAsync(context, CancellationToken.None)
        ' The await can outlast the form or the date selection, so the result is dropped in either
        ' case.
        If snapshot Is Nothing OrElse IsDisposed OrElse Disposing OrElse
           Not MatchesCurrentDateSelection(context) Then Return
        dashboard.BindAnalytics(snapshot, GetDocumentCaption(context.DocumentType))
    End Function

End Class
