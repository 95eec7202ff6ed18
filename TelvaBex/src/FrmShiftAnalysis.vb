' The form lays out one shift's figures and breakdowns for review in DevExpress controls. A top
' group holds read-only-style text and memo fields for the shift's totals and notes, and a bottom
' panel holds the shift selector, the date range, the paper choice and the print and unlock
' buttons. A tab control shows one grid per kind of movement. Besides the controls, the class
' keeps per-form state (the current shift row, its two treasury IDs, the active shift table, scope
' flags and one-time warning flags). Dispose releases the designer components first, then the base
' form.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Data.SqlClient

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Holds the designer-created non-control components so that Dispose can release them together;
    ''' it stays Nothing when the designer adds none.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' All bar items, including the entries of PrintMenu, belong to this manager, so removing it
    ''' takes the popup menu's items with it.
    ''' </summary>
    Friend WithEvents BarManager1 As BarManager
    ''' <summary>
    ''' The popup's contents are bar items, so it can only show items that BarManager1 manages.
    ''' </summary>
    Friend WithEvents PrintMenu As PopupMenu
    Friend WithEvents TopGroup As GroupControl
    Friend WithEvents GroupInVisibleField As GroupControl
    Friend WithEvents ShiftID As LabelControl
    Friend WithEvents LblShiftNo As LabelControl
    ''' <summary>
    ''' Each Lbl/Txt pair below is one caption and one value, so renaming or removing one side
    ''' leaves an orphaned label or an unlabelled field.
    ''' </summary>
    Friend WithEvents TxtShiftNo As TextEdit
    Friend WithEvents LblUser As LabelControl
    Friend WithEvents TxtUser As TextEdit
    Friend WithEvents LblKhazena As LabelControl
    Friend WithEvents TxtKhazena As TextEdit
    Friend WithEvents LblCardKhazena As LabelControl
    Friend WithEvents TxtCardKhazena As TextEdit
    Friend WithEvents LblOpeningBank As LabelControl
    Friend WithEvents TxtOpeningBank As TextEdit
    Friend WithEvents LblOpenDate As LabelControl
    Friend WithEvents TxtOpenDate As TextEdit
    Friend WithEvents LblCloseDate As LabelControl
    Friend WithEvents TxtCloseDate As TextEdit
    Friend WithEvents LblOpeningCash As LabelControl
    Friend WithEvents TxtOpeningCash As TextEdit
    Friend WithEvents LblOperatingDebit As LabelControl
    Friend WithEvents TxtOperatingDebit As TextEdit
    Friend WithEvents LblOperatingCredit As LabelControl
    Friend WithEvents TxtOperatingCredit As TextEdit
    ''' <summary>
    ''' The before-settlement figures (expected, actual, difference) are held in fields of their
    ''' own, apart from the final expected, actual and difference fields further down.
    ''' </summary>
    Friend WithEvents LblExpectedBeforeSettlement As LabelControl
    Friend WithEvents TxtExpectedBeforeSettlement As TextEdit
    Friend WithEvents LblSettlementDelivered As LabelControl
    Friend WithEvents TxtSettlementDelivered As TextEdit
    Friend WithEvents LblSettlementReceived As LabelControl
    Friend WithEvents TxtSettlementReceived As TextEdit
    Friend WithEvents LblBankBookBalance As LabelControl
    Friend WithEvents TxtBankBookBalance As TextEdit
    Friend WithEvents LblSettlementRemaining As LabelControl
    Friend WithEvents TxtSettlementRemaining As TextEdit
    Friend WithEvents LblActualBeforeSettlement As LabelControl
    Friend WithEvents TxtActualBeforeSettlement As TextEdit
    Friend WithEvents LblDifferenceBeforeSettlement As LabelControl
    Friend WithEvents TxtDifferenceBeforeSettlement As TextEdit
    Friend WithEvents LblExpectedCash As LabelControl
    Friend WithEvents TxtExpectedCash As TextEdit
    Friend WithEvents LblActualCash As LabelControl
    Friend WithEvents TxtActualCash As TextEdit
    Friend WithEvents LblDifference As LabelControl
    Friend WithEvents TxtDifference As TextEdit
    Friend WithEvents LblOpenNote As LabelControl
    ''' <summary>
    ''' MemoEdit is used for the two notes because, unlike TextEdit, it shows several lines of free
    ''' text.
    ''' </summary>
    Friend WithEvents TxtOpenNote As MemoEdit
    Friend WithEvents LblCloseNote As LabelControl
    Friend WithEvents TxtCloseNote As MemoEdit
    Friend WithEvents BottomPanel As PanelControl
    Friend WithEvents BtnRefresh As SimpleButton
    Friend WithEvents LblShiftSelector As LabelControl
    ''' <summary>
    ''' A CheckedComboBoxEdit lets the user check several items at once, so the selection can hold
    ''' several shift IDs, or AllShiftsSelectorValue for every shift.
    ''' </summary>
    Friend WithEvents ShiftSelector As CheckedComboBoxEdit
    Friend WithEvents LblFromDate As LabelControl
    ''' <summary>
    ''' This date and ShiftToDate form a from/to pair that bounds which shifts are offered.
    ''' </summary>
    Friend WithEvents ShiftFromDate As DateEdit
    Friend WithEvents LblToDate As LabelControl
    Friend WithEvents ShiftToDate As DateEdit
    Friend WithEvents LblPaper As LabelControl
    Friend WithEvents PrintPaperCombo As DevExpress.XtraEditors.ComboBoxEdit
    ''' <summary>
    ''' A DropDownButton has both a main click and a drop-down arrow, so printing offers a default
    ''' action and a menu of choices.
    ''' </summary>
    Friend WithEvents BtnPrint As DropDownButton
    Friend WithEvents BtnUnlock As SimpleButton
    ''' <summary>
    ''' Every tab page below holds one GridControl paired with its own GridView. A grid's columns,
    ''' formatting and events belong to its view, so the two members of a pair must be kept
    ''' together.
    ''' </summary>
    Friend WithEvents XtraTabControl1 As XtraTabControl
    Friend WithEvents TabSummary As XtraTabPage
    Friend WithEvents GridSummary As GridControl
    Friend WithEvents GridViewSummary As GridView
    Friend WithEvents TabFatora As XtraTabPage
    ''' <summary>
    ''' Only the invoice and receipt tabs carry an audit panel, each with a pending button and a
    ''' deleted button. The other tabs show a grid alone.
    ''' </summary>
    Friend WithEvents PanelFatoraAudit As PanelControl
    Friend WithEvents BtnFatoraPending As SimpleButton
    Friend WithEvents BtnFatoraDeleted As SimpleButton
    Friend WithEvents GridFatora As GridControl
    Friend WithEvents GridViewFatora As GridView
    Friend WithEvents TabEsalReceipt As XtraTabPage
    Friend WithEvents PanelEsalAudit As PanelControl
    Friend WithEvents BtnEsalPending As SimpleButton
    Friend WithEvents BtnEsalDeleted As SimpleButton
    Friend WithEvents GridEsalReceipt As GridControl
    Friend WithEvents GridViewEsalReceipt As GridView
    Friend WithEvents TabEsalPayment As XtraTabPage
    Friend WithEvents GridEsalPayment As GridControl
    Friend WithEvents GridViewEsalPayment As GridView
    Friend WithEvents TabEsalSettlement As XtraTabPage
    Friend WithEvents GridEsalSettlement As GridControl
    Friend WithEvents GridViewEsalSettlement As GridView
    Friend WithEvents TabSettlement As XtraTabPage
    Friend WithEvents GridSettlement As GridControl
    Friend WithEvents GridViewSettlement As GridView
    Friend WithEvents TabKhazena As XtraTabPage
    Friend WithEvents GridKhazena As GridControl
    Friend WithEvents GridViewKhazena As GridView
    Friend WithEvents TabBankMovement As XtraTabPage
    Friend WithEvents GridBankMovement As GridControl
    Friend WithEvents GridViewBankMovement As GridView
    Friend WithEvents TabAccountMovement As XtraTabPage
    Friend WithEvents GridAccountMovement As GridControl
    Friend WithEvents GridViewAccountMovement As GridView
    Friend WithEvents TabJournalGroup As XtraTabPage
    Friend WithEvents GridJournalGroup As GridControl
    Friend WithEvents GridViewJournalGroup As GridView
    Friend WithEvents TabStockGroup As XtraTabPage
    Friend WithEvents GridStockGroup As GridControl
    Friend WithEvents GridViewStockGroup As GridView
    Friend WithEvents TabItemJard As XtraTabPage
    Friend WithEvents GridItemJard As GridControl
    Friend WithEvents GridViewItemJard As GridView
    Friend WithEvents TabHospitalMovement As XtraTabPage
    Friend WithEvents GridHospitalMovement As GridControl
    Friend WithEvents GridViewHospitalMovement As GridView
    ''' <summary>
    ''' BarManager hosts its bars in these four dock controls, one per form edge, so none of them
    ''' can be removed while BarManager1 is in use.
    ''' </summary>
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    ''' <summary>
    ''' Bars can dock to any edge, so the bottom, left and right dock controls are kept even if no
    ''' bar sits there now.
    ''' </summary>
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents PanelTop As PanelControl
    Friend WithEvents PanelRight As PanelControl
    Friend WithEvents GroupControl1 As GroupControl

    Private _shiftNumberOutput As VelratoNumberFormat.Snapshot
    ''' <summary>
    ''' Holds the row of the shift now shown, and is Nothing until a shift has been loaded.
    ''' </summary>
    Private CurrentShiftRow As DataRow
    ''' <summary>
    ''' Zero, the default for Long, until a shift's treasury is known. IDs taken from the database
    ''' are expected to be non-zero.
    ''' </summary>
    Private CurrentKhazenaID As Long
    Private CurrentCardKhazenaID As Long
    ''' <summary>
    ''' Holds the shift rows that are now in scope, which can be several when many shifts are
    ''' checked in the selector.
    ''' </summary>
    Private ActiveShiftRows As DataTable
    Private IsAllShiftScope As Boolean
    Private LoadingScopedSingleShift As Boolean
    ''' <summary>
    ''' A selector value of -1 stands for every shift rather than for one shift ID, so it must never
    ''' coincide with a stored shift ID.
    ''' </summary>
    Private Const AllShiftsSelectorValue As Long = -1L
    ''' <summary>
    ''' Name of the master table in the all-details data, so lookups by this name must match the
    ''' table name exactly.
    ''' </summary>
    Private Const AllDetailsMasterTableName As String = "Master"
    ''' <summary>
    ''' Every Boolean field below starts as False, so no load is marked as running and no warning is
    ''' marked as shown when the form is created.
    ''' </summary>
    Private IsLoadingShiftSelector As Boolean
    ''' <summary>
    ''' Once set, this flag and the hospital schema flag stay set for the form's lifetime, so each
    ''' of those warnings can be shown at most once per form instance.
    ''' </summary>
    Private UserHistoryAccessWarned As Boolean
    Private HospitalMovementSchemaWarningShown As Boolean
    Private IsBuildingTabs As Boolean
    Private _ShowPendingReviewOnLoad As Boolean
    ''' <summary>
    ''' Title text used for the hospital close report.
    ''' </summary>
    Private Const HospitalCloseReportTitle As String = "ملخص إقفال وردية المستشفى"

    ''' <summary>
    ''' With Just My Code enabled, the debugger steps over this method instead of into it.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit Dispose call. During finalization
        ' they may already have been collected, so they are left alone.
        If disposing AndAlso components IsNot Nothing Then
            ' Disposing the container disposes each component it holds, which includes BarManager1
            ' when the designer adds it with the container.
            components.Dispose()
        End If
        ' Runs in every case, including when components is Nothing, so that the form and its
        ' controls are always released.
        MyBase.Dispose(disposing)
    End Sub
End Class
