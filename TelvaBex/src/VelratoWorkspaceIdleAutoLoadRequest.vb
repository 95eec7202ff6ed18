' Bundles the inputs for one idle-time automatic Workspace load: a module key, a context-key
' factory, gating predicates, a start callback, two cancellable stage loaders that return stage
' results, and a cancel callback.
Imports System.Threading

Public NotInheritable Class VelratoWorkspaceIdleAutoLoadRequest
    Public Property ModuleKey As String = String.Empty
    Public Property ContextKeyFactory As Func(Of String)
    Public Property CanExecute As Func(Of Boolean)
    Public Property CanContinue As Func(Of Boolean)
    Public Property OnStarting As Action
    Public Property LoadSummaryAndVisibleChartAsync As Func(Of CancellationToken, Task(Of SilaWorkspaceIdleAutoLoadStageResult))
    Public Property LoadMovementFirstPageAsync As Func(Of CancellationToken, Task(Of SilaWorkspaceIdleAutoLoadStageResult))
    Public Property CancelActiveLoads As Action
End Class
