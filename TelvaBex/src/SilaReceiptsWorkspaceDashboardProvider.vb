' Forwards the workspace dashboard contract to VelratoReceiptsWorkspaceDataService, keeping a
' filtered array of document type codes as its only state. The codes are normalised once in the
' constructor. LoadSheetsAsync passes them on to limit the sheets returned, while analytics and
' movement calls use only the given context.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Data
Imports System.Linq
Imports System.Threading
Imports System.Threading.Tasks

Public NotInheritable Class SilaReceiptsWorkspaceDashboardProvider
    Implements ISilaWorkspaceDashboardProvider

    ''' <summary>
    ''' Holds positive, distinct codes with 11 and 1011 removed, and is never reassigned after
    ''' construction.
    ''' </summary>
    Private ReadOnly _documentTypes As Integer()

    Public Sub New()
        ' The parameterless constructor chains with codes 8, 9 and 12, which all pass the filter
        ' unchanged.
        Me.New(New Integer() {8, 9, 12})
    End Sub

    Public Sub New(documentTypes As IEnumerable(Of Integer))
        ' A Nothing argument becomes an empty sequence and so an empty array. For example, {12, 0,
        ' 11, 9, 12, 1011} becomes {12, 9}, keeping first-seen order.
        _documentTypes = If(documentTypes, Enumerable.Empty(Of Integer)()) _
            .Where(Function(value) value > 0 AndAlso value <> 11 AndAlso value <> 1011) _
            .Distinct() _
            .ToArray()
    End Sub

    Public ReadOnly Property CanViewAmounts As Boolean Implements ISilaWorkspaceDashboardProvider.CanViewAmounts
        Get
            Return VelratoReceiptsWorkspaceDataService.CanCurrentUserViewAmounts()
        End Get
    End Property

    Public Function LoadSheetsAsync(cancellationToken As CancellationToken) As Task(Of DataTable) Implements ISilaWorkspaceDashboardProvider.LoadSheetsAsync
        Return VelratoReceiptsWorkspaceDataService.LoadAllowedSheetsAsync(_documentTypes, cancellationToken)
    End Function

    Public Function LoadAnalyticsAsync(context As SilaWorkspaceDashboardContext, cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceDashboardSnapshot) Implements ISilaWorkspaceDashboardProvider.LoadAnalyticsAsync
        Return VelratoReceiptsWorkspaceDataService.LoadAnalyticsAsync(context, cancellationToken)
    End Function

    Public Function LoadMovementPageAsync(context As SilaWorkspaceDashboardContext, cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage) Implements ISilaWorkspaceDashboardProvider.LoadMovementPageAsync
        Return VelratoReceiptsWorkspaceDataService.LoadMovementPageAsync(context, cancellationToken)
    End Function
End Class
