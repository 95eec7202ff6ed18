' Declares, as a designer-generated partial class of a DevExpress XtraForm, a grid column, the
' layout groups, items, labels and buttons of a report filter drawer, and private state fields and
' constants. The controls are declared Friend WithEvents, so event handlers in the class can bind
' to them with Handles clauses, and they stay bound when a field is reassigned. No methods are
' declared here, so these fields only hold references, flags and counters for the other members of
' the partial class.
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Filtering
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmFatoraHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Assigning Nothing to a WithEvents field detaches every Handles-bound handler from the object
    ''' it held.
    ''' </summary>
    Friend WithEvents colSilaMfgStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ReportDrawerHeaderLayout As TableLayoutPanel
    Friend WithEvents ReportDrawerTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportDrawerLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportDrawerViewport As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents ReportDrawerRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportQuickFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportLayoutFilterButton As DevExpress.XtraLayout.LayoutControlItem
    ''' <summary>
    ''' EmptySpaceItem fills free layout space and hosts no control.
    ''' </summary>
    Friend WithEvents ReportDrawerSpace As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents BtnReportFilters As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' CheckButton keeps a Checked state between clicks, unlike the SimpleButton declared before
    ''' it.
    ''' </summary>
    Friend WithEvents BtnPinReportFilters As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ReportAdvancedSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportLayoutSummary As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportFilterRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportPrimaryFilters As DevExpress.XtraLayout.LayoutControlGroup
    ''' <summary>
    ''' SimpleLabelItem shows text in the layout without hosting a control, so these three items can
    ''' only act as captions.
    ''' </summary>
    Friend WithEvents ReportSectionPayment As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents ReportSectionContext As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents ReportSectionState As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents ReportAdvancedFilters As DevExpress.XtraLayout.LayoutControlGroup
    ''' <summary>
    ''' Each LayoutControlItem positions and captions one hosted control, so hiding an item also
    ''' hides its editor.
    ''' </summary>
    Friend WithEvents ReportLayoutFromDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutStoreName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutDocumentTypeName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutSheetName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutFatoraType As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutFatoraSaarchType As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeCostName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutProjectName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutBranchName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutFromDateSada As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToDateSada As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeName_Mandob As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutShippingComName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutGarmetraAmalName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutEstehqaqDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutEstehqaqSearch As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChWaitFatoraOnly As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChHajezFatoraOnly As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutShowDeleted As DevExpress.XtraLayout.LayoutControlItem

    ''' <summary>
    ''' Private Const text is fixed at compile time and can be used as a Tag value only inside this
    ''' class.
    ''' </summary>
    Private Const ManufacturingDemandCommandTag As String = "ManufacturingDemandCommand"

    ''' <summary>
    ''' Until another member assigns them, Boolean fields start False, Integer fields start at 0,
    ''' and the object and String fields start as Nothing.
    ''' </summary>
    Private _manufacturingSelectionMode As Boolean
    Private _reportFilterPresentation As SilaReportFilterPresentation
    Private _reportFooterPresenter As VelratoInventoryReportFooterPresenter
    ''' <summary>
    ''' Because this field is typed only as IDisposable, the class can do nothing with the object
    ''' through it except call Dispose.
    ''' </summary>
    Private _reportNumberGrid As IDisposable
    Private _appliedReportFilterTitle As String
    Private _reportQueryRunning As Boolean
    Private _searchVersion As Integer

    ''' <summary>
    ''' As a Const, the value 300 is substituted at each use and cannot change at run time.
    ''' </summary>
    Private Const ReportGridAutoLayoutRowLimit As Integer = 300

    Private _columnPlan As VelratoReportColumnPlan

End Class
