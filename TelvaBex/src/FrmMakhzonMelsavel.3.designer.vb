Imports System.ComponentModel
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Columns

Partial Class FrmMakhzonMelsavel
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents BackgroundWorker3 As BackgroundWorker
    Friend WithEvents BarBarcodeCreator As BarButtonItem
    Friend WithEvents colIDNumber As GridColumn
    Friend WithEvents colItemSarJJ As GridColumn
    Friend WithEvents colItemCurrName As GridColumn
    Friend WithEvents colItemType As GridColumn
    Friend WithEvents BarItemJard As BarButtonItem
    Friend WithEvents ReportFilterLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportExpiryLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportExpiryRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportExpiryFrom As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportExpiryTo As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportResultsHost As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportFilterDrawer As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeaderLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ReportDrawerTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportDrawerLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportDrawerViewport As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents ReportDrawerRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportQuickFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportBalanceCondition As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportLayoutFilterButton As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportDrawerSpace As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents BtnReportFilters As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPinReportFilters As DevExpress.XtraEditors.CheckButton
    Friend WithEvents BtnReportMore As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ReportCommandsManager As BarManager
    Friend WithEvents ReportCommandsMenu As PopupMenu
    Friend WithEvents ReportActionBtnRefreshItemMelsavel As BarButtonItem
    Friend WithEvents ReportActionBtnRefreshItemCost As BarButtonItem
    Friend WithEvents ReportActionBtnRefreshSlahiaMelsavel As BarButtonItem
    Friend WithEvents ReportAdvancedSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportLayoutSummary As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportFilterRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportPrimaryFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportSectionBalance As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents ReportAdvancedFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportLayoutStoreName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutReportType As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutCmbItemMelsavel As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutItemCategory As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutItemGroup As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutItemAltasnef As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTxtItemMelsavel As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutGroupSlahiaDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutXtraTabControl1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents colCardItemOnPay As GridColumn
    Friend WithEvents colItemFullName As GridColumn
    Friend WithEvents colItemHasSerialNumber As GridColumn
    Friend WithEvents colItemImageThumb As GridColumn
    Friend WithEvents ReportIndustryGlassLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportIndustryGlassRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportIndustryGlassItemAlraqmAltejary As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportIndustryGlassItemCarName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportIndustryGlassItemCarModel As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportIndustryGlassItemGlassType As DevExpress.XtraLayout.LayoutControlItem
End Class
