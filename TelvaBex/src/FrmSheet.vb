' Declares the controls of a DevExpress XtraForm for maintaining sheets. It is a designer-marked
' partial class, so other parts of the class supply layout and behaviour. The controls are a sheet
' grid with its columns, basic and numbering editors, an order workflow tab, voucher account
' pickers, action buttons, and header, split and status panels. Every control is a Friend
' WithEvents field, so handlers elsewhere in the class can bind to it with Handles clauses. Three
' private fields at the end hold cached flags that are shared across the class's members.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmSheet
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Each ComboBoxEdit in this block has a LabelControl field of matching name ending in Label,
    ''' and the workflow toggle has a separate hint label.
    ''' </summary>
    Friend WithEvents VoucherAccountGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents VoucherAccountTable As TableLayoutPanel
    Friend WithEvents XtraTabPage_OrderWorkflow As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents OrderWorkflowSheetGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents OrderWorkflowSheetTable As TableLayoutPanel
    Friend WithEvents SheetOrderWorkflow As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents SheetBillingPolicyLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SheetBillingPolicy As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SheetOrderWorkflowHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents VoucherFixedLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents VoucherFixedAccount As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents VoucherLineGroupLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents VoucherLineGroup As DevExpress.XtraEditors.ComboBoxEdit

    ''' <summary>
    ''' This is the container field of the designer pattern for non-visual components. Like every
    ''' field here, it is Nothing until something assigns it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' The grid view and its seven columns are declared WithEvents, so column and row handlers can
    ''' attach by Handles. Declaring them neither creates them nor adds them to the view.
    ''' </summary>
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colSheetID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSheetName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentTypeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentTypeRank As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNumberPrefix As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colNextPreview As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBranchName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BasicsLayout As TableLayoutPanel
    Friend WithEvents BasicsHidden As DevExpress.XtraEditors.GroupControl
    ''' <summary>
    ''' Several editors come in pairs of a TextEdit and a ComboBoxEdit: DocumentType with
    ''' DocumentTypeName, and BranchID with BranchName.
    ''' </summary>
    Friend WithEvents DocumentType As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl14 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocumentTypeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SheetID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SheetName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelBranch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BranchName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    ''' <summary>
    ''' The fields in this hidden group are LabelControls, so whatever they carry is held as label
    ''' text rather than as typed values.
    ''' </summary>
    Friend WithEvents GroupInVisibleField As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Del As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveUser As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TblNoName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveTime As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnOrderWorkflowSetup As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrefixAll As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCopySheet As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnMoveBooks As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SidePanelTop As DevExpress.XtraEditors.SidePanel
    ''' <summary>
    ''' SaveStatus is the only field of a type that comes from neither DevExpress nor WinForms.
    ''' </summary>
    Friend WithEvents SaveStatus As SilaSaveStatusBar
    Friend WithEvents HeaderPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents LblDescription As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SheetSplit As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents NumberingGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents NumberingLayout As TableLayoutPanel
    Friend WithEvents LabelNumberPrefix As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NumberPrefix As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelNumberPadding As DevExpress.XtraEditors.LabelControl

    ' Cached state for the numbering preview
    Private _numberingReady As Boolean
    ' Cached: does the current database still have the Branch table?
    Private _branchSchemaReady As Boolean
    ''' <summary>
    ''' Being Boolean?, this field can hold Nothing as well as True and False. The two plain Boolean
    ''' flags above always start as False instead.
    ''' </summary>
    Private _sheetOrderWorkflowColumns As Boolean?

End Class
