' Runs one document load at a time for a view. Each LoadAsync cancels the previous load's token
' source and increments a version counter. A load applies its result only if its version is still
' the newest and the view is not disposed. The result's documents are bound and cached in
' LastDocuments, KPIs are bound or hidden, and the completion time drives IsStale. Cancel
' supersedes a running load the same way.
Imports System.Threading

Public NotInheritable Class SilaWorkspaceMyWorkLoadCoordinator
    ''' <summary>
    ''' Seconds after the last successful load at which IsStale turns true.
    ''' </summary>
    Public Const StaleSeconds As Integer = 60

    Private ReadOnly _view As UcWorkspaceMyWork
    Private _cancellation As CancellationTokenSource
    Private _version As Integer
    Private _loading As Boolean
    ''' <summary>
    ''' MinValue keeps IsStale true until the first load succeeds.
    ''' </summary>
    Private _loadedAtUtc As DateTime = DateTime.MinValue
    Private _lastDocuments As DataTable

    Public ReadOnly Property LastDocuments As DataTable
        Get
            Return _lastDocuments
        End Get
    End Property

    Public Sub New(ByVal view As UcWorkspaceMyWork)
        If view Is Nothing Then Throw New ArgumentNullException(NameOf(view))
        _view = view
    End Sub

    Public ReadOnly Property IsLoading As Boolean
        Get
            Return _loading
        End Get
    End Property

    Public ReadOnly Property IsStale As Boolean
        Get
            Return (DateTime.UtcNow - _loadedAtUtc).TotalSeconds >= StaleSeconds
        End Get
    End Property

    ''' <summary>
    ''' The version bump makes a running load discard its result and skip its Finally cleanup, so
    ''' the busy state is cleared here instead.
    ''' </summary>
    Public Sub Cancel()
        _version += 1
        _loading = False
        CancelPending()

        If Not _view.IsDisposed AndAlso Not _view.Disposing Then
            _view.SetLoading(False)
        End If
    End Sub

    Public Async Function LoadAsync(ByVal lifetimeToken As CancellationToken,
                                    ByVal read As Func(Of CancellationToken, Task(Of VelratoWorkspaceMyWorkResult)),
                                    Optional ByVal kpiHint As Func(Of VelratoWorkspaceMyWorkResult, String) = Nothing) As Task
        ' A null reader, a disposed view or an already cancelled lifetime token returns without
        ' touching any state.
        If read Is Nothing OrElse _view.IsDisposed OrElse _view.Disposing OrElse lifetimeToken.IsCancellationRequested Then Return

        CancelPending()
        ' Linking lets both the lifetime token and a later CancelPending cancel this read.
        Dim linked = CancellationTokenSource.CreateLinkedTokenSource(lifetimeToken)
        Dim ownerToken = linked.Token
        _cancellation = linked
        _version += 1
        ' Captured so that later checks can tell whether a newer LoadAsync or a Cancel has
        ' superseded this load.
        Dim ownerVersion = _version
        _loading = True
        _view.SetLoading(True)

        Try
            Dim result = Await read(ownerToken)
            If Not IsCurrent(ownerVersion) Then Return

            _view.ClearNotice()
            _lastDocuments = If(result Is Nothing, Nothing, result.Documents)
            _view.BindDocuments(_lastDocuments)
            If result IsNot Nothing AndAlso result.Kpis IsNot Nothing AndAlso result.Kpis.Count > 0 Then
                _view.BindKpis(result.Kpis, If(kpiHint Is Nothing, Nothing, kpiHint(result)))
            Else
                _view.HideKpis()
            End If
            ' Only a fully applied result resets the staleness clock; failures leave it unchanged.
            _loadedAtUtc = DateTime.UtcNow
        Catch ex As OperationCanceledException When ownerToken.IsCancellationRequested
        Catch ex As Exception
            ' An OperationCanceledException not raised by this load's own token also lands here.
            ' Errors from superseded or cancelled loads are dropped silently.
            If Not IsCurrent(ownerVersion) OrElse ownerToken.IsCancellationRequested Then Return
            _view.ShowNotice("تعذر تحميل مستنداتك الآن. " & VelratoFailureDiagnostics.CustomerMessage(ex.Message, "أعد المحاولة."), True)
        Finally
            ' Only the current load clears the loading state, so a superseded load cannot switch
            ' off a newer load's busy indicator.
            If ownerVersion = _version Then
                _loading = False
                If Not _view.IsDisposed AndAlso Not _view.Disposing Then _view.SetLoading(False)
            End If
        End Try
    End Function

    Private Function IsCurrent(ByVal version As Integer) As Boolean
        Return version = _version AndAlso Not _view.IsDisposed AndAlso Not _view.Disposing
    End Function

    ''' <summary>
    ''' The field is detached before cancelling. AggregateException from throwing cancel callbacks
    ''' and errors from an already disposed source are swallowed.
    ''' </summary>
    Private Sub CancelPending()
        Dim previous = _cancellation
        _cancellation = Nothing
        If previous Is Nothing Then Return

        Try
            previous.Cancel()
        Catch ex As ObjectDisposedException
        Catch ex As AggregateException
        End Try

        Try
            previous.Dispose()
        Catch ex As ObjectDisposedException
        End Try
    End Sub
End Class
