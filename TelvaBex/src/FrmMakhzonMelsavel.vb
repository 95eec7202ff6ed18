' Declares the controls and private state of a partial XtraForm whose other partial parts hold its
' logic. Buttons, combo and text editors, date editors, a grid with its view and columns, and
' layout items are Friend WithEvents fields, so handler methods in any part of the class can bind
' to them with Handles clauses. The remaining private fields hold report, filter and search state,
' plus a thumbnail dictionary keyed by Long with a pending set beside it. Only those two
' collections get a value here; every other field starts at its type default until other code sets
' it.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports System.Drawing
Imports DevExpress.LookAndFeel
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports TelvaBex.MicroVision
Imports System.ComponentModel
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports Point = System.Drawing.Point
Imports PrivaFen
Imports DevExpress.Utils
Imports DevExpress.XtraLayout.Utils

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmMakhzonMelsavel
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring this in-place image editor WithEvents lets its events be handled with Handles
    ''' clauses rather than AddHandler.
    ''' </summary>
    Friend WithEvents BtnImageEdit As DevExpress.XtraEditors.Repository.RepositoryItemImageEdit
    Friend WithEvents SidePanelTop As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSearch As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ReportType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' Each GridColumn field below lets code reach a column directly instead of looking it up by
    ''' field name.
    ''' </summary>
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents ReportStatisticsHost As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colItemID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCategory As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAltasnef As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCategoryID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemGroupID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemClassificationID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemGroup As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAlwasf As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemMelsavel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCost As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLastStorePurchaseCost As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemSar As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemSarJ As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemQema As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnRefreshItemCost As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefreshItemMelsavel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefreshSlahiaMelsavel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupSlahiaDate As DevExpress.XtraEditors.GroupControl
    Friend WithEvents FromSlahiaDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ToSlahiaDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colSlahiaDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ItemAltasnef As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemGroup As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelItemFilterGroup As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemCategory As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtItemMelsavel As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CmbItemMelsavel As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportIndustryGlassItemGlassColor As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportIndustryGlassItemAlmaqas As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportIndustryGlassItemStoreName As DevExpress.XtraLayout.LayoutControlItem
    ''' <summary>
    ''' Each LayoutControlItem around this control and its root group can be shown or hidden through
    ''' its Visibility property, which takes a LayoutVisibility value from the imported
    ''' DevExpress.XtraLayout.Utils.
    ''' </summary>
    Friend WithEvents ReportIndustryCarLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportIndustryCarRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportIndustryCarCarIDNo As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportIndustryCarCarColor As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportIndustryCarCarCountry As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportIndustryCarCarYearMade As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportIndustryCarCarMeter As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportIndustryCarCarMoreInfo As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportIndustryCarCarStore As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportIndustryCarCarHajez As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportIndustryCarCarSale As DevExpress.XtraLayout.LayoutControlItem

    Private _reportFooterPresenter As VelratoInventoryReportFooterPresenter
    ''' <summary>
    ''' This field is typed only as IDisposable, so code can call Dispose on it without knowing its
    ''' concrete type.
    ''' </summary>
    Private _reportNumberGrid As IDisposable
    Private _updatingBalanceFooter As Boolean
    Private _reportFilterPresentation As SilaReportFilterPresentation
    Private _appliedReportFilterTitle As String
    Private _reportQueryRunning As Boolean
    ''' <summary>
    ''' This Integer starts at 0, and VB checks integer overflow by default, so incrementing it past
    ''' Integer.MaxValue raises OverflowException.
    ''' </summary>
    Private _searchVersion As Integer
    ''' <summary>
    ''' Nothing here means no category, which is different from 0, so checks should use HasValue.
    ''' </summary>
    Private _selectedItemCategoryID As Long?
    Private _itemFilterController As SilaItemFilterDimensionFilterController
    ''' <summary>
    ''' These private constants are fixed at compile time, so changing one changes every use in the
    ''' class.
    ''' </summary>
    Private Const ReportGridAutoLayoutRowLimit As Integer = 300
    Private Const ItemThumbnailCacheLimit As Integer = 400
    Private Const ItemThumbnailCommandTimeoutSeconds As Integer = 5
    ''' <summary>
    ''' Both collections are created at declaration, so they are never Nothing unless reassigned.
    ''' HashSet.Add returns False for an id already present, while Dictionary.Add throws on a
    ''' duplicate key and the indexer overwrites it.
    ''' </summary>
    Private _itemThumbnailCache As New Dictionary(Of Long, Image)()
    Private _itemThumbnailPending As New HashSet(Of Long)()
    Private _itemThumbnailGeneration As Integer
    Private _itemThumbnailRefreshQueued As Boolean
    ''' <summary>
    ''' This image-edit repository is separate from BtnImageEdit, and being private without
    ''' WithEvents, it has no Handles bindings.
    ''' </summary>
    Private _itemThumbnailRepository As RepositoryItemImageEdit

    ''' <summary>
    ''' Without an As clause these two fields are Object, start as Nothing, and are Private because
    ''' Dim is used at class level.
    ''' </summary>
    Dim SumItemQema
    Dim SkipEvent
    Private Const StockValueLayoutVersion As String = "S-C1486"
    Private _columnPlan As VelratoReportColumnPlan
    ''' <summary>
    ''' Both Booleans start as False until other code sets them.
    ''' </summary>
    Private _storeIsSlahiaForm As Boolean
    Private _showStorePurchaseCost As Boolean

End Class
