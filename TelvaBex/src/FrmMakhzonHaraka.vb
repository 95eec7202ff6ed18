' Declares the controls and private state of a DevExpress XtraForm inventory report, as the
' designer-generated half of a partial class. The layout items and groups hold the filter fields,
' section labels and totals, and the grid columns describe item attributes. The private fields
' hold state that the class's other partial files read and write, such as presenters, selected
' item, tree and order values, and boolean flags. No field is assigned here, so each starts at its
' type's default: Nothing, False or 0.
Imports DevExpress.LookAndFeel.Helpers
Imports DevExpress.Utils
Imports DevExpress.XtraBars.Alerter
Imports DevExpress.XtraEditors
Imports MessagingToolkit.QRCode.Helper
Imports Newtonsoft.Json
Imports ZaldaTor.Core
Imports System.ComponentModel
Imports System.Runtime.InteropServices.ComTypes
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Tab


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmMakhzonHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Layout items and groups are declared WithEvents, so any partial file of the class can attach
    ''' handlers to them with Handles clauses.
    ''' </summary>
    Friend WithEvents ReportTotalTotalAlfarq_Qema As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportTotalsQuantity As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportTotalsQuantityRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportTotalTotalKmiaShra As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportTotalTotalKmiaPay As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportTotalTotalAlfarq As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportAdvancedSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportLayoutSummary As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportFilterRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportPrimaryFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportSectionContext As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents ReportSectionPayment As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents ReportSectionTracking As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents ReportSectionState As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents ReportAdvancedFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportLayoutFromDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutStoreName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutItemName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutItemCategory As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutItemGroup As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutItemAltasnef As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutDocumentTypeName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutSheetName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeCostName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutProjectName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutBranchName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutFatoraType As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutFromDateSada As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToDateSada As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeName_Mandob As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutShippingComName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutGarmetraAmalName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutSlahiaDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTxtItemBarcode As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChWaitHarakaOnly As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChHajezHarakaOnly As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChReportWithBigUnity As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutItemOnPayFilter As DevExpress.XtraLayout.LayoutControlItem
    ''' <summary>
    ''' Grid columns are also declared WithEvents, so column events can be handled in another
    ''' partial file without wiring them up in code.
    ''' </summary>
    Friend WithEvents colItemFullName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemHasSerialNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCarName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCarModel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemGlassType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemGlassColor As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAlmaqas As DevExpress.XtraGrid.Columns.GridColumn

    Private Const ManufacturingDemandCommandTag As String = "ManufacturingDemandCommand"

    Private _manufacturingSelectionMode As Boolean
    ''' <summary>
    ''' The presenter fields start as Nothing. Code that uses them must create them first or check
    ''' for Nothing.
    ''' </summary>
    Private _reportFilterPresentation As SilaReportFilterPresentation
    Private _reportFooterPresenter As VelratoInventoryReportFooterPresenter
    ''' <summary>
    ''' Typed only as IDisposable, so the only operation available through this field is Dispose.
    ''' </summary>
    Private _reportNumberGrid As IDisposable
    Private _appliedReportFilterTitle As String

    ''' <summary>
    ''' These flags start as False until some code sets them.
    ''' </summary>
    Private _reportQueryRunning As Boolean
    Private _itemPickerAttached As Boolean
    ''' <summary>
    ''' Starts at 0. It is an Integer, so incrementing it past Integer.MaxValue throws an
    ''' OverflowException under the language's default checked arithmetic.
    ''' </summary>
    Private _itemSelectionRevision As Integer
    Private _applyingReportItemSelection As Boolean
    Private _itemBarcodeLookupRunning As Boolean

    Private _searchVersion As Integer

    ''' <summary>
    ''' Nullable, so Nothing can be told apart from a stored category id of 0.
    ''' </summary>
    Private _selectedItemCategoryID As Long?

    Private _resettingReportFilters As Boolean
    Private _itemFilterController As SilaItemFilterDimensionFilterController
    ''' <summary>
    ''' A compile-time constant of 300 rows. Changing it means recompiling.
    ''' </summary>
    Private Const ReportGridAutoLayoutRowLimit As Integer = 300
    ''' <summary>
    ''' The id fields start at 0 and the name and caption fields start at Nothing until assigned.
    ''' </summary>
    Private _SelectedItemID As Long
    Private _SelectedItemName As String
    Private _SelectedTreeID As Long
    Private _SelectedTreeName As String
    Private _SelectedOrderSheetID As Long
    Private _SelectedOrderFatoraID As Long
    Private _SelectedOrderCaption As String
    Private _orderLinksReady As Boolean
    Private _orderLegacyReady As Boolean
    ''' <summary>
    ''' Declared with Dim and no type, so it is an Object field that starts as Nothing and can hold
    ''' a value of any type.
    ''' </summary>
    Dim IsSlahiaForm

    ''' <summary>
    ''' Starts as Nothing until a column plan is assigned.
    ''' </summary>
    Private _columnPlan As VelratoReportColumnPlan
End Class
