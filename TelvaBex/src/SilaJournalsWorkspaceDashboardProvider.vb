' Forwards each member of the shared workspace dashboard contract to
' VelratoJournalsWorkspaceDataService and keeps no state of its own. Unlike the invoice and
' receipts providers, sheet loading receives no document-type list, so the set of sheets is left
' entirely to the data service.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Threading
Imports System.Threading.Tasks

Public NotInheritable Class SilaJournalsWorkspaceDashboardProvider
    Implements ISilaWorkspaceDashboardProvider

    Public ReadOnly Property CanViewAmounts As Boolean Implements ISilaWorkspaceDashboardProvider.CanViewAmounts
        Get
            ' This is recomputed on each read, since the class caches nothing.
            Return VelratoJournalsWorkspaceDataService.CanCurrentUserViewAmounts()
        End Get
    End Property

    Public Function LoadSheetsAsync(cancellationToken As CancellationToken) As Task(Of DataTable) Implements ISilaWorkspaceDashboardProvider.LoadSheetsAsync
        Return VelratoJournalsWorkspaceDataService.LoadAllowedSheetsAsync(cancellationToken)
    End Function

    Public Function LoadAnalyticsAsync(context As SilaWorkspaceDashboardContext, cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceDashboardSnapshot) Implements ISilaWorkspaceDashboardProvider.LoadAnalyticsAsync
        ' The context passes through unchanged, and any filtering by it is done by the service.
        Return VelratoJournalsWorkspaceDataService.LoadAnalyticsAsync(context, cancellationToken)
    End Function

    Public Function LoadMovementPageAsync(context As SilaWorkspaceDashboardContext, cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage) Implements ISilaWorkspaceDashboardProvider.LoadMovementPageAsync
        Return VelratoJournalsWorkspaceDataService.LoadMovementPageAsync(context, cancellationToken)
    End Function
End Class
