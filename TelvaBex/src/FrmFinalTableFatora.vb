' Designer-generated half of a DevExpress XtraForm that declares its controls: a grid view with
' many item and store columns, buttons, labels and two text editors. Alongside them it keeps three
' public Long properties that a caller sets before showing the form, a query text field, and
' private balance, version and flag fields. Other partial parts of the class read and write these
' fields. The constructor must call InitializeComponent before any control field holds an
' instance.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmFinalTableFatora
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses in other parts of this partial class attach to these
    ''' controls. Each field stays Nothing until InitializeComponent creates and lays it out.
    ''' </summary>
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    ''' <summary>
    ''' This is a repository item, an in-place editor that grid columns use, rather than a control
    ''' placed on the form.
    ''' </summary>
    Friend WithEvents BtnImageEdit As DevExpress.XtraEditors.Repository.RepositoryItemImageEdit
    Friend WithEvents BtnEsal As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupSetCost As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' GridControl1 displays its data through GridView1, and each col field below is a column of
    ''' that view.
    ''' </summary>
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colGridIndex As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colIDNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDefultItemBarcode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSlahiaDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUnitID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUnitName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUnitKmia As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFatoraKmia As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMaxUnitKmia As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colKmia As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCurrSar As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridItemAlKhasm As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCost As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSum As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colStoreID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemGroup As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAltasnef As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAlwasf As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemSar As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAledafat As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colStoreName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCarIDNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemHasSerialNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemSarPay As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemSarPayJ As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colKmiaNisba As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemKmiaNisba As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemPartNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemModel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemSecondName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemMadeYear As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemStoreName2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAlraqmAltejary As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCarName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCarModel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemGlassType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemGlassColor As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAlmaqas As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMontajItemNisba As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemOnPay As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnResetFatora As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' These two columns sit beside the FatoraID and DocumentType_Sheet properties, but the grid
    ''' binds them separately from those properties.
    ''' </summary>
    Friend WithEvents colFatoraID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TreeMelsavel As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FinalBalanceScopeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TextAlmadfoo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnKashfHesab As DevExpress.XtraEditors.SimpleButton

    ''' <summary>
    ''' These are auto-implemented, so each reads 0 until a caller assigns it.
    ''' </summary>
    Public Property DocumentType_Sheet As Long
    Public Property FatoraID As Long
    Public Property TreeID As Long

    ''' <summary>
    ''' Dim at class level makes a Private field, and with no As clause its type is Object, because
    ''' field declarations get no type inference.
    ''' </summary>
    Dim FinalFatroaQuery = ""

    ''' <summary>
    ''' This stays Nothing until another part assigns it, so readers must handle Nothing.
    ''' </summary>
    Private _finalBranchBalance As SilaScopedAccountBalanceResult
    ''' <summary>
    ''' Nullable keeps "not loaded" distinct from a real zero balance.
    ''' </summary>
    Private _companySettlementBalance As Decimal?

    ''' <summary>
    ''' These start at 0 and False, and any comparison against them has to allow for that initial
    ''' state.
    ''' </summary>
    Private _finalDisplayVersion As Long
    Private _finalCompanyVersion As Long
    Private _finalBranchHook As Boolean

    ''' <summary>
    ''' InitializeComponent has to come first, because every control field is Nothing until it runs.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only on an explicit Dispose call, and the components container holds
        ' non-control components that the designer registers.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs whether or not disposing is True, releasing the form's own controls
        ' and window handle.
        MyBase.Dispose(disposing)
    End Sub
End Class
