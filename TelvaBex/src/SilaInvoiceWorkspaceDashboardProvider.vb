' Adapts the shared workspace dashboard contract to VelratoSalesWorkspaceDataService by forwarding
' each call to one of its shared methods. The only state is a profile, fixed at construction. Its
' DocumentTypes restrict which sheets LoadSheetsAsync returns, while analytics and movement pages
' depend only on the context passed in.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Threading
Imports System.Threading.Tasks

Public NotInheritable Class SilaInvoiceWorkspaceDashboardProvider
    Implements ISilaWorkspaceDashboardProvider

    Private ReadOnly _profile As VelratoWorkspaceInvoiceProfile

    Public Sub New(profile As VelratoWorkspaceInvoiceProfile)
        ' A Nothing profile falls back to the sales profile, so _profile is never Nothing and
        ' LoadSheetsAsync can read DocumentTypes without a check.
        _profile = If(profile, VelratoWorkspaceInvoiceProfile.CreateSales())
    End Sub

    Public ReadOnly Property CanViewAmounts As Boolean Implements ISilaWorkspaceDashboardProvider.CanViewAmounts
        Get
            ' This is evaluated on every read and never stored, so each access asks the service
            ' again.
            Return VelratoSalesWorkspaceDataService.CanCurrentUserViewAmounts()
        End Get
    End Property

    Public Function LoadSheetsAsync(cancellationToken As CancellationToken) As Task(Of DataTable) Implements ISilaWorkspaceDashboardProvider.LoadSheetsAsync
        Return VelratoSalesWorkspaceDataService.LoadAllowedSheetsAsync(_profile.DocumentTypes, cancellationToken)
    End Function

    Public Function LoadAnalyticsAsync(context As SilaWorkspaceDashboardContext, cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceDashboardSnapshot) Implements ISilaWorkspaceDashboardProvider.LoadAnalyticsAsync
        Return VelratoSalesWorkspaceDataService.LoadAnalyticsAsync(context, cancellationToken)
    End Function

    Public Function LoadMovementPageAsync(context As SilaWorkspaceDashboardContext, cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage) Implements ISilaWorkspaceDashboardProvider.LoadMovementPageAsync
        Return VelratoSalesWorkspaceDataService.LoadMovementPageAsync(context, cancellationToken)
    End Function
End Class
