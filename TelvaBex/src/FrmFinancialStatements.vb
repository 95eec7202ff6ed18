' Declares the controls and per-instance state of a DevExpress form that shows financial
' statements on four tab pages: position, performance, equity and cash, each holding a grid. A
' report drawer holds the filter editors, including period and issue lookups, a from/to date
' range, a profile name and a display scale, placed through layout items inside a scrollable
' viewport. The constructor runs the designer's InitializeComponent, which creates these
' WithEvents controls, so nothing may touch them before it returns. Dispose releases the designer
' component container and then the base form.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports System.Data.SqlClient
Imports System.Text.Json
Imports TelvaBex.ZaldaTor.Core.Reports

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmFinancialStatements
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents SidePanelTop As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GroupControlFilters As DevExpress.XtraEditors.GroupControl
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DisplayScaleName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelScale As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProfileName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelProfile As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelToDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelFromDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents IssueLookup As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LabelIssue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PeriodLookup As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LabelPeriod As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' Position and performance use the same four-column shape: a line caption, a note reference,
    ''' the current figure and a comparative figure.
    ''' </summary>
    Friend WithEvents TabStatements As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents PagePosition As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridPosition As DevExpress.XtraGrid.GridControl
    Friend WithEvents ViewPosition As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents PosLine As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PosNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PosCurrent As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PosComparative As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PagePerformance As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridPerformance As DevExpress.XtraGrid.GridControl
    Friend WithEvents ViewPerformance As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents PerfLine As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PerfNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PerfCurrent As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PerfComparative As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PageEquity As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridEquity As DevExpress.XtraGrid.GridControl
    Friend WithEvents ViewEquity As DevExpress.XtraGrid.Views.Grid.GridView
    ''' <summary>
    ''' The equity grid has one column per component (capital, reserves, retained, partners, other)
    ''' plus a total. The whole set appears twice, once for the current figures and once as the
    ''' comparative set, so changing a component means changing both sets.
    ''' </summary>
    Friend WithEvents EqLine As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EqCapital As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EqReserves As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EqRetained As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EqPartners As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EqOther As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EqTotal As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EqComparativeCapital As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EqComparativeReserves As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EqComparativeRetained As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EqComparativePartners As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EqComparativeOther As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EqComparativeTotal As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PageCash As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridCash As DevExpress.XtraGrid.GridControl
    ''' <summary>
    ''' The drawer header places a title and a pin toggle side by side in a TableLayoutPanel, and
    ''' the filter editors sit below it inside a scrollable viewport.
    ''' </summary>
    Friend WithEvents ReportDrawerHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeaderLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ReportDrawerTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPinReportFilters As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ReportDrawerViewport As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents ReportDrawerLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportDrawerRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportPrimaryFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportDrawerSpace As DevExpress.XtraLayout.EmptySpaceItem
    ''' <summary>
    ''' Each filter editor is placed in the drawer through its own LayoutControlItem inside the
    ''' primary filters group.
    ''' </summary>
    Friend WithEvents ReportLayoutPeriodLookup As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutIssueLookup As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutFromDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutBranchLookup As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutProfileName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutDisplayScaleName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutHideZeroLines As DevExpress.XtraLayout.LayoutControlItem

    ''' <summary>
    ''' The period rows are kept as a DataTable so the period lookup can bind to them.
    ''' </summary>
    Private _periods As DataTable
    ''' <summary>
    ''' The request and the package built from it are stored as a pair, so the package on screen can
    ''' be matched to the filters that produced it.
    ''' </summary>
    Private _currentPackage As SilaFinancialStatementPackageResult
    Private _currentRequest As SilaFinancialStatementRequest
    ''' <summary>
    ''' This is a Boolean guard; while it is True, the form is marked as busy loading.
    ''' </summary>
    Private _loading As Boolean
    Private _branchPickerActive As Boolean
    ''' <summary>
    ''' The branch read scope is kept next to a string that records where that scope came from.
    ''' </summary>
    Private _currentScope As SilaFinancialBranchReadScope
    Private _currentScopeSource As String
    Private _prepareToolTip As String
    Private _approveToolTip As String
    Private _revisionToolTip As String
    Private _issueToolTip As String
    Private _importToolTip As String
    Private _printDraftToolTip As String
    ''' <summary>
    ''' A forced branch is held as an ID and a display name, stored side by side.
    ''' </summary>
    Private _forcedBranchID As Long
    Private _forcedBranchName As String
    Private _scopeFailure As SilaFinancialScopedReadResult
    ''' <summary>
    ''' Because the field is ReadOnly, the list itself is never replaced; its contents can still be
    ''' cleared and refilled.
    ''' </summary>
    Private ReadOnly _columnPlans As New List(Of VelratoReportColumnPlan)
    Private _comparativeEmpty As Boolean
    Private _equityComparativeEmpty As Boolean
    ''' <summary>
    ''' A HashSet holds each equity component name at most once, so adding the same name twice has
    ''' no effect.
    ''' </summary>
    Private _equityEmptyComponents As New HashSet(Of String)
    ''' <summary>
    ''' Fixed Arabic tooltip texts stating that approval and printing apply to the whole company
    ''' only.
    ''' </summary>
    Private Const CompanyOnlyToolTip As String = "اعتماد القوائم للشركة كلها فقط"
    Private Const PrintCompanyOnlyToolTip As String = "الطباعة للشركة كلها فقط"
    ''' <summary>
    ''' The version string is a constant that sits beside the column plans above.
    ''' </summary>
    Private Const ColumnPlanVersion As String = "S-C1496"
    ''' <summary>
    ''' Fixed Arabic caption marking a statement as a draft that has not been approved.
    ''' </summary>
    Private Const DraftCaption As String = "مسودة (لم تُعتمد)"
    Private _shell As SilaReportShellBinder

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components is Nothing when the designer added no container-owned components. When
        ' disposing is False, the call comes from finalization, and managed objects must not be
        ' touched.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs on both paths, so the form's own handles are released even when
        ' components is Nothing.
        MyBase.Dispose(disposing)
    End Sub
End Class
