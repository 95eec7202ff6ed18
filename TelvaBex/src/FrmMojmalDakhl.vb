' Declares the fields of a DevExpress form that shows a report: item grid columns, filter and
' footer helpers, and flag, counter and nullable state.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting
Imports PrivaFen

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmMojmalDakhl
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer

    Friend WithEvents colItemFullName As DevExpress.XtraGrid.Columns.GridColumn
    ''' <summary>
    ''' Friend WithEvents makes the column reachable across the assembly and lets methods with a
    ''' Handles clause receive its events.
    ''' </summary>
    Friend WithEvents colItemNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemHasSerialNumber As DevExpress.XtraGrid.Columns.GridColumn

    Private _reportFilterPresentation As SilaReportFilterPresentation
    Private _reportFooterPresenter As VelratoInventoryReportFooterPresenter
    ''' <summary>
    ''' Typed as IDisposable, so without a cast only Dispose can be called through this field.
    ''' </summary>
    Private _reportNumberGrid As IDisposable
    Private _appliedReportFilterTitle As String
    Private _reportQueryRunning As Boolean
    Private _itemPickerAttached As Boolean
    Private _itemSelectionRevision As Integer
    Private _applyingReportItemSelection As Boolean
    Private _itemBarcodeLookupRunning As Boolean
    ''' <summary>
    ''' A Decimal starts at zero rather than Nothing, so zero here does not by itself show whether a
    ''' value was ever stored.
    ''' </summary>
    Private _periodExpenses As Decimal
    Private _hasPeriodExpenses As Boolean
    Private _periodExpensesUnavailable As Boolean
    Private _updatingIncomeFooter As Boolean
    Private _searchVersion As Integer
    ''' <summary>
    ''' Nullable, so it can hold no ID at all as well as any Long value.
    ''' </summary>
    Private _selectedItemCategoryID As Long?
    Private _resettingReportFilters As Boolean
    Private _itemFilterController As SilaItemFilterDimensionFilterController
    Private Const ReportGridAutoLayoutRowLimit As Integer = 300
    Private Const ProfitReportLayoutVersion As String = "S-C1486"
    Private _columnPlan As VelratoReportColumnPlan

End Class
