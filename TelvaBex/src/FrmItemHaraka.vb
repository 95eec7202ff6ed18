' Designer half of a DevExpress XtraForm: the constructor builds the controls, Dispose frees the
' designer's component container before the base form, and the fields declare grid columns plus
' per-form state. Each state field starts at its type default (0, False or Nothing) until other
' code sets it.
Imports DevExpress.DXperience.Demos
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraCharts.Native
Imports DevExpress.XtraEditors
Imports DevExpress.Utils.MVVM
Imports DevExpress.Data
Imports DevExpress.Utils.Animation
Imports ZaldaTor.Core
Imports TwainDotNet.TwainNative
Imports DevExpress.XtraGrid.Columns

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmItemHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' InitializeComponent runs first so the designer-created controls and columns exist before any
    ''' other code on the form uses them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components stays Nothing when the designer added no components, and the disposing check
        ' leaves the container alone on the finalizer path.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs on both paths so the base form always releases its own resources.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets any Handles clauses on these columns attach whenever a column is assigned to
    ''' the field.
    ''' </summary>
    Friend WithEvents colCardDefultItemBarcode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCardItemSecondName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCardItemPartNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCardItemModel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCardItemMadeYear As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCardItemStoreName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCardItemAlraqmAltejary As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCardItemOnPay As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemFullName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemHasSerialNumber As DevExpress.XtraGrid.Columns.GridColumn

    Private _reportFilterPresentation As SilaReportFilterPresentation
    Private _reportFooterPresenter As VelratoInventoryReportFooterPresenter
    Private _reportNumberGrid As IDisposable
    Private _appliedReportFilterTitle As String
    Private _reportQueryRunning As Boolean
    Private _itemPickerAttached As Boolean
    Private _itemSelectionRevision As Integer
    Private _applyingReportItemSelection As Boolean
    Private _itemBarcodeLookupRunning As Boolean
    ''' <summary>
    ''' Declared without an As clause, so the field is typed Object and holds a boxed False.
    ''' </summary>
    Private IsSlahiaForm = False
    Private _searchVersion As Integer
    ''' <summary>
    ''' Nullable, so it can hold Nothing apart from any real ID.
    ''' </summary>
    Private _selectedItemCategoryID As Long?
    Private _itemFilterController As SilaItemFilterDimensionFilterController
    Private Const ReportGridAutoLayoutRowLimit As Integer = 300
    Private Const ItemMovementLayoutVersion As String = "S-C1486"
    Private _columnPlan As VelratoReportColumnPlan

End Class
