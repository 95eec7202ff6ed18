' Holds one dashboard refresh for a workspace module: metrics, chart, detail, alert and lookup
' tables, their titles, column and chart settings, and one error text each for metrics, chart and
' alerts. Every table, list, text and settings object starts non-null, with empty tables and empty
' strings, so a consumer can bind each section without null checks.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing
Imports DevExpress.Utils
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraLayout
Imports DevExpress.XtraLayout.Utils

''' <summary>
''' يمثل لقطة البيانات التي تستخدمها منطقة العمل لرسم مؤشرات لوحة التحكم وتفاصيل القسم المفتوح.
''' </summary>
Public NotInheritable Class SilaWorkspaceModuleDashboardSnapshot
    Public Property AccessState As SilaWorkspaceDashboardAccessState = SilaWorkspaceDashboardAccessState.Allowed
    Public Property Metrics As New List(Of VelratoWorkspaceMetric)()
    Public Property MetricsErrorMessage As String = String.Empty
    Public Property ChartRows As DataTable = New DataTable()
    Public Property ChartErrorMessage As String = String.Empty
    Public Property DetailRows As DataTable = New DataTable()
    Public Property Alerts As DataTable = New DataTable()
    Public Property AlertsErrorMessage As String = String.Empty
    Public Property Counterparties As DataTable = New DataTable()
    Public Property CashAccounts As DataTable = New DataTable()
    Public Property Sources As DataTable = New DataTable()
    Public Property Destinations As DataTable = New DataTable()
    Public Property DormantAccounts As DataTable = New DataTable()
    Public Property DetailColumns As New List(Of SilaWorkspaceGridColumnDefinition)()
    Public Property Capabilities As New SilaWorkspaceDashboardCapabilities()
    Public Property ChartTitle As String = String.Empty
    Public Property AlertsTitle As String = String.Empty
    Public Property DetailTitle As String = String.Empty
    ''' <summary>
    ''' These two names and the members inside ChartBinding share the same defaults but are separate
    ''' values, so changing one does not update the other. Keep them in step when the chart's source
    ''' columns change.
    ''' </summary>
    Public Property ChartArgumentMember As String = "Argument"
    Public Property ChartValueMember As String = "MetricValue"
    Public Property ChartBinding As New SilaWorkspaceChartBindingDefinition() With {
        .ArgumentMember = "Argument",
        .ValueMember = "MetricValue"
    }
    Public Property ChartKind As VelratoWorkspaceModuleChartKind = VelratoWorkspaceModuleChartKind.Bar
    Public Property AccentColor As Color = Color.FromArgb(18, 142, 116)
    Public Property EmptyMessage As String = String.Empty
    ''' <summary>
    ''' Set to the local time when the snapshot object is created, not when its data is filled in.
    ''' </summary>
    Public Property LastUpdated As Date = Date.Now
End Class
