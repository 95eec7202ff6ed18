' Declares the designer half of a DevExpress XtraForm that shows a report grid, filter editors
' arranged in layout controls, a filter drawer panel with a pin toggle and a scrollable viewport,
' and a popup command menu driven by a bar manager. Every control is a Friend WithEvents field, so
' event handlers elsewhere in the partial class can attach with Handles clauses. The constructor
' must build the controls before any of them is touched, and Dispose releases the shared
' components container before handing off to the base form.
Imports System.Windows.Forms
Imports Bunifu
Imports Bunifu.Framework.UI
Imports Bunifu.Framework.Lib
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraLayout
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmQaidHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' These fields stay Nothing until InitializeComponent assigns them, and because they are
    ''' WithEvents, assigning a new control to one moves every Handles-bound handler onto the new
    ''' instance.
    ''' </summary>
    Friend WithEvents GarmetraAmalID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GarmetraAmalName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents colDocumentID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeCostName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnRefreshTreeMelsavel As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' DoWork runs on a thread-pool thread, so code there must not touch the controls above;
    ''' ProgressChanged and RunWorkerCompleted return to the UI thread when the worker is started
    ''' from it.
    ''' </summary>
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents colCurrName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCurrSarf As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ReportFilterLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportFilterRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportQuickFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportLayoutFilterButton As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportAdvancedSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportLayoutSummary As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BtnReportFilters As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ReportResultsHost As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportFilterDrawer As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeaderLayout As TableLayoutPanel
    Friend WithEvents ReportDrawerTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPinReportFilters As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ReportDrawerViewport As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents ReportDrawerLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportDrawerRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportPrimaryFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportAdvancedFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportDrawerSpace As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents ReportSectionContext As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents ReportSectionState As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents ReportLayoutFromDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutSheetName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutCurrName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutGarmetraAmalName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeCostName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutProjectName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutBranchName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChWaitHarakaOnly As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutShowDeleted As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BtnReportMore As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' The bar manager owns the popup menu and its bar button items, which must be registered with
    ''' it for the menu to show them.
    ''' </summary>
    Friend WithEvents ReportCommandsManager As DevExpress.XtraBars.BarManager
    Friend WithEvents ReportCommandsMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents ReportActionBtnGroupPrint As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ReportActionBtnSetAsDon As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ReportActionBtnSetAsNotDon As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ReportActionBtnRefreshTreeMelsavel As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents colProjectName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBranchName As DevExpress.XtraGrid.Columns.GridColumn

    ''' <summary>
    ''' These are declared As Object and start as a boxed Double 0.0, so any arithmetic on them is
    ''' late-bound and compiles only with Option Strict Off.
    ''' </summary>
    Dim SumMa As Object = 0.0
    Dim SumDa As Object = 0.0
    Dim SumMelsavel As Object = 0.0
    Private Const ReportGridAutoLayoutRowLimit As Integer = 300
    Private _shell As SilaReportShellBinder
    Private Const DailyMovementLayoutVersion As String = "S-C1487"
    Private _columnPlan As VelratoReportColumnPlan

    ''' <summary>
    ''' InitializeComponent has to run first, because until it does every control field is Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The debugger steps over this method rather than stopping inside it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' A disposing value of False means the finalizer is running, and other managed objects may
        ' already be gone, so the container is released only on an explicit Dispose.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' This runs in both cases so that the base form still frees its handle and its child
        ' controls.
        MyBase.Dispose(disposing)
    End Sub
End Class
