' Declares the controls and per-form state of a DevExpress XtraForm report window. Its controls
' include combo-box filters, grid columns, a layout-based quick-filter bar, a pinnable filter
' drawer with a scrollable viewport, and SMS and WhatsApp send buttons. The constructor runs
' InitializeComponent before anything else. Dispose releases the components container on the
' disposing path and then always defers to the base form. The remaining fields hold the current
' balance report result, its filter key, a search version counter, scope captions and lines, and
' several Boolean flags.
Imports ZaldaTor.Core

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmTreeMelsavel
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The WithEvents declarations let handlers bind to each control's events through Handles
    ''' clauses.
    ''' </summary>
    Friend WithEvents CurrName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents colTreeParentName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TreeGroup As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl15 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnSendSMS As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSendWhatsApp As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents colCurrName As DevExpress.XtraGrid.Columns.GridColumn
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
    Friend WithEvents ReportDrawerHeaderLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ReportDrawerTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPinReportFilters As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ReportDrawerViewport As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents ReportDrawerLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportDrawerRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportPrimaryFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportAdvancedFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportDrawerSpace As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents ReportSectionContext As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents ReportLayoutFromDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeGroup As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutHesabType As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutCurrName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutDayNumber As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutShowZeroMelsavel As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeCostName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutProjectName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutBranchName As DevExpress.XtraLayout.LayoutControlItem

    ''' <summary>
    ''' Nullable Decimals, so Nothing can mark a sum with no value yet, separate from a real total
    ''' of zero.
    ''' </summary>
    Dim SumTreeMelsavel, SumMelsavelMa, SumMelsavelDa As Decimal?
    ''' <summary>
    ''' Typed Object with a boxed Integer zero as its default, so comparisons against it use Object
    ''' rather than numeric semantics.
    ''' </summary>
    Public Property SelectedTreeID As Object = 0
    Dim _balanceReport As SilaAccountBalanceReportResult
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so string operations on it work before any
    ''' filter is set.
    ''' </summary>
    Dim _balanceFilterKey As String = ""
    ''' <summary>
    ''' A numeric field, so it starts at 0 until code changes it.
    ''' </summary>
    Dim _balanceSearchVersion As Int64
    Dim _balanceScopeCaption As String = ""
    ''' <summary>
    ''' ReadOnly fixes the list reference only; its contents can still be cleared and refilled.
    ''' </summary>
    Private ReadOnly _balanceScopeLines As New List(Of String)()
    Dim _balanceAging As Boolean
    Dim _balanceBranchHook As Boolean
    Dim _whatsAppDebtCommandBusy As Boolean
    Dim _shell As SilaReportShellBinder
    Dim _columnPlan As VelratoReportColumnPlan
    Dim _agingOrdered As Boolean
    Dim _otherBalancesShown As Boolean

    ''' <summary>
    ''' InitializeComponent runs first so the declared controls exist before any other code touches
    ''' them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The components container can be Nothing. Skipping it when disposing is False keeps the
        ' finalizer path away from managed objects.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs on both paths so the base form always releases its own resources.
        MyBase.Dispose(disposing)
    End Sub
End Class
