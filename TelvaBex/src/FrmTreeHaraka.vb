' Declares the fields of the FrmTreeHaraka form, a DevExpress XtraForm whose class is split across
' partial declarations and marked as designer-generated. The controls are editors and check boxes,
' layout groups and items that place them, a side panel with a header and its own scrollable
' layout, a bar manager with a popup menu of command items, and grid columns. Each control sits in
' a Friend WithEvents field, so handlers in the same class can attach through Handles clauses.
' After the controls come private fields for search, statement and detail-loading state, plus two
' constants.
Imports System.Data.SqlTypes
Imports ZaldaTor
Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraPivotGrid

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmTreeHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Designer container for non-visual components such as the BarManager, so they can be disposed
    ''' along with the form.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' With WithEvents, a Handles clause stays bound to whatever instance the field holds, and
    ''' assigning a new control to the field moves the handlers to it.
    ''' </summary>
    Friend WithEvents ChCard As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChAjel As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents GroupHospitalSickType As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ChPrivate As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChCompany As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents CmbVisitFatra As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents CmbPayMethod As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ToEnterNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FromEnterNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelHospitalVisitFatra As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelHospitalPayMethod As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelHospitalPayType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelHospitalEnterNo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelHospitalToEnterNo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelHospitalFromEnterNo As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' A LayoutControl places child controls only through LayoutControlItem entries inside its root
    ''' group, so each editor shown this way needs a matching item field further down.
    ''' </summary>
    Friend WithEvents ReportFilterLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportFilterRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportQuickFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportLayoutFilterButton As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportAdvancedSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportLayoutSummary As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BtnReportFilters As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ReportResultsHost As DevExpress.XtraEditors.PanelControl
    ''' <summary>
    ''' The drawer has a header panel, laid out by a WinForms TableLayoutPanel holding a label and a
    ''' toggle-style CheckButton, and an XtraScrollableControl that scrolls the inner LayoutControl
    ''' once it grows taller than the visible area.
    ''' </summary>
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
    ''' <summary>
    ''' An EmptySpaceItem takes up leftover height, so the filter groups above it stay packed
    ''' together instead of stretching.
    ''' </summary>
    Friend WithEvents ReportDrawerSpace As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents ReportHospitalFilters As DevExpress.XtraLayout.LayoutControlGroup
    ''' <summary>
    ''' SimpleLabelItem entries show only text in the layout and have no control behind them.
    ''' </summary>
    Friend WithEvents ReportSectionRange As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents ReportSectionView As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents PartyName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PartyID As DevExpress.XtraEditors.TextEdit
    ''' <summary>
    ''' Hiding one of these items, rather than its control, also frees the space it held in the
    ''' layout.
    ''' </summary>
    Friend WithEvents ReportLayoutTreeName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutFromDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutCurrName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeCostName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutProjectName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutBranchName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutGarmetraAmalName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutPartyName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutCmbVisitFatra As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutCmbPayMethod As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutFromEnterNo As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToEnterNo As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChPrivate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChCompany As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChNaqdy As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChAjel As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChCard As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChAllCompany As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutFromQaidID As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToQaidID As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChShowFatoraDetails As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutOrderByDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChWaitHarakaOnly As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChLandPrint As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BtnReportMore As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' A PopupMenu draws its links from a BarManager, so the BarButtonItem fields below must be
    ''' registered with this manager before the menu can show them.
    ''' </summary>
    Friend WithEvents ReportCommandsManager As DevExpress.XtraBars.BarManager
    Friend WithEvents ReportCommandsMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents ReportActionBtnPrint2 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ReportActionBtnFinalPrint As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ReportActionBtnPrintMotalaba As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ReportActionSimpleButton1 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ReportActionBtnSetFatoraType As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents colProjectName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBranchName As DevExpress.XtraGrid.Columns.GridColumn

    ''' <summary>
    ''' Decimal fields start at 0 and the String at Nothing, so any read before they are assigned
    ''' sees zero amounts and no text.
    ''' </summary>
    Private _numberSearchSource As String
    Private _numberBefore As Decimal
    Private _numberPeriod As Decimal
    Private _numberFinal As Decimal
    Private _hospitalColumnsRequested As Boolean
    Private _medicalAccessWarningShown As Boolean

    ''' <summary>
    ''' Declared without WithEvents, so Handles clauses cannot bind to this item and any handler
    ''' must be attached with AddHandler.
    ''' </summary>
    Private BarQaidTaswyaFromTreeHaraka As DevExpress.XtraBars.BarButtonItem
    Private _openingStatementScope As SilaAccountStatementScope
    Private _canChooseGeneralAccount As Boolean
    Private _statementScopeInitialized As Boolean
    Private _statementScopeWarningShown As Boolean
    ''' <summary>
    ''' DataTable fields start as Nothing, so they must be checked before their Rows are read.
    ''' </summary>
    Private _statementCurrencyTotals As DataTable
    Private _statementFullBalanceAvailable As Boolean
    ''' <summary>
    ''' A Decimal cannot be Nothing, so a balance of 0 and a balance that was never computed look
    ''' the same; the Boolean just above is the only way to tell them apart.
    ''' </summary>
    Private _statementFullBalance As Decimal
    Private _statementFullCurrencyTotals As DataTable
    Private _searchVersion As Integer
    Private _searchBusy As Boolean
    Private _appliedSearchFilterKey As String
    Private _statementDetailsDataSet As DataSet
    Private _allFatoraDetailsLoaded As Boolean
    Private _detailsToggleBusy As Boolean
    Private _fatoraDetailsQueryCount As Integer
    Private _detailCarApplies As Boolean
    Private _detailDimensionsApply As Boolean
    Private Const ReportGridAutoLayoutRowLimit As Integer = 300

    Private _shell As SilaReportShellBinder

    ''' <summary>
    ''' Dim at class level declares a Private field, the same access as the fields around it, and
    ''' without WithEvents no Handles clause can target this column.
    ''' </summary>
    Dim colPayChannelName As DevExpress.XtraGrid.Columns.GridColumn
    Private Const StatementLayoutVersion As String = "S-C1487"
    ''' <summary>
    ''' Starts as Nothing, like the String after it, until code assigns a plan.
    ''' </summary>
    Private _columnPlan As VelratoReportColumnPlan
    Private _columnState As String

End Class
