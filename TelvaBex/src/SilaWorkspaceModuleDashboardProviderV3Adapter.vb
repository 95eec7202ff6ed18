' Presents an ISilaWorkspaceModuleDashboardProvider through the V3 dashboard contract.
' LoadSummaryAsync is the one place that calls the wrapped provider's LoadAsync.
' LoadMovementPageAsync and LoadAlertsAsync each call it again and copy one table from the
' resulting snapshot, so every V3 call performs its own load. A Nothing inner provider is
' tolerated throughout: the key is empty, amounts are hidden and the snapshot is empty.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Threading
Imports System.Threading.Tasks

Public NotInheritable Class SilaWorkspaceModuleDashboardProviderV3Adapter
    Implements ISilaWorkspaceDashboardProviderV3

    Private ReadOnly _inner As ISilaWorkspaceModuleDashboardProvider

    Public Sub New(inner As ISilaWorkspaceModuleDashboardProvider)
        _inner = inner
    End Sub

    Public ReadOnly Property ProviderKey As String Implements ISilaWorkspaceDashboardProviderV3.ProviderKey
        Get
            Return If(_inner IsNot Nothing, _inner.ProviderKey, String.Empty)
        End Get
    End Property

    Public ReadOnly Property CanViewAmounts As Boolean Implements ISilaWorkspaceDashboardProviderV3.CanViewAmounts
        Get
            Return _inner IsNot Nothing AndAlso _inner.CanViewAmounts
        End Get
    End Property

    Public ReadOnly Property Capabilities As SilaWorkspaceDashboardCapabilities Implements ISilaWorkspaceDashboardProviderV3.Capabilities
        Get
            ' A new object is built on each read. Paging is reported as off because the whole
            ' detail table is returned as a single page.
            Return New SilaWorkspaceDashboardCapabilities With {
                .SupportsDateRange = True,
                .SupportsSearch = True,
                .SupportsPaging = False,
                .SupportsDrilldown = True
            }
        End Get
    End Property

    Public Async Function LoadMovementPageAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage) Implements ISilaWorkspaceDashboardProviderV3.LoadMovementPageAsync
        Dim snapshot = Await LoadSummaryAsync(context, cancellationToken)
        ' Copy gives the page its own table, so caller edits do not reach the snapshot's
        ' DetailRows.
        Dim rows = If(snapshot Is Nothing OrElse snapshot.DetailRows Is Nothing, New DataTable(), snapshot.DetailRows.Copy())

        ' Math.Max keeps PageSize at least 1. An empty result gives TotalRows 0, PageIndex 1 and
        ' PageSize 1, while 40 rows give PageSize 40.
        Return New VelratoWorkspaceMovementPage With {
            .Rows = rows,
            .TotalRows = rows.Rows.Count,
            .PageIndex = 1,
            .PageSize = Math.Max(1, rows.Rows.Count)
        }
    End Function

    Public Async Function LoadSummaryAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As CancellationToken) As Task(Of SilaWorkspaceModuleDashboardSnapshot) Implements ISilaWorkspaceDashboardProviderV3.LoadSummaryAsync
        If _inner Is Nothing Then Return New SilaWorkspaceModuleDashboardSnapshot()
        Return Await _inner.LoadAsync(context, cancellationToken)
    End Function

    Public Async Function LoadAlertsAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As CancellationToken) As Task(Of DataTable) Implements ISilaWorkspaceDashboardProviderV3.LoadAlertsAsync
        Dim snapshot = Await LoadSummaryAsync(context, cancellationToken)
        ' A missing snapshot or missing alerts yield an empty table rather than Nothing.
        Return If(snapshot Is Nothing OrElse snapshot.Alerts Is Nothing, New DataTable(), snapshot.Alerts.Copy())
    End Function
End Class
