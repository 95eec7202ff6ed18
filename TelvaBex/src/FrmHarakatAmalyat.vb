' Declares the designer half of a DevExpress XtraForm that hosts a report: its results panel and a
' filter area built from layout controls. The filter area has two parts. The first is a
' quick-filter group with a filter button and a summary label. The second is a side drawer with a
' header, a pin toggle and a scrollable viewport around a layout that splits filters into primary
' and advanced groups. The constructor must build the controls before any of these WithEvents
' fields can be used, and Dispose releases the designer's component container.
Imports DevExpress.Data.Linq.Helpers
Imports DevExpress.XtraBars.Docking2010.Views
Imports Microsoft.SqlServer.Management.Smo
Imports ZaldaTor

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmHarakatAmalyat
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Both properties start at zero and are publicly settable, so callers can set them before
    ''' showing the form.
    ''' </summary>
    Property Frm_load As Long = 0
    Property Itmid As Long = 0
    ''' <summary>
    ''' Created at construction, so the table is never Nothing but holds no columns or rows until
    ''' filled.
    ''' </summary>
    Dim MyDt As DataTable = New DataTable()

    ' Clé de versioning du layout de colonnes XtraGrid — bump quand on
    ' ajoute/retire une colonne visible ou qu'on change ses options de
    ' masquage (tooltips, menu "Masquer cette colonne", etc.) pour
    ' invalider les anciens layouts persistés.
    Private Const ColumnLayoutVersion As String = "S-C1488"

    ''' <summary>
    ''' These two fields stay Nothing until assigned, so code using them must run after they are
    ''' set.
    ''' </summary>
    Private _columnPlan As VelratoReportColumnPlan
    Private _shell As SilaReportShellBinder

    ''' <summary>
    ''' InitializeComponent has to run first, because every WithEvents control field below is
    ''' Nothing until it creates them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are only released when disposing is True; on a finalizer call (False) managed
        ' objects are left alone, and the base call runs in both cases.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' ToEnterNo and FromEnterNo form a from/to pair of text editors for an entry-number range.
    ''' </summary>
    Friend WithEvents ToEnterNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl49 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl11 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FromEnterNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents G_doc_type As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ReportFilterLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportFilterRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportQuickFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportLayoutFilterButton As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportAdvancedSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportLayoutSummary As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BtnReportFilters As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ReportResultsHost As DevExpress.XtraEditors.PanelControl
    ''' <summary>
    ''' The drawer panel holds the full filter set, apart from the quick filters in
    ''' ReportFilterLayout.
    ''' </summary>
    Friend WithEvents ReportFilterDrawer As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeaderLayout As TableLayoutPanel
    Friend WithEvents ReportDrawerTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPinReportFilters As DevExpress.XtraEditors.CheckButton
    ''' <summary>
    ''' The scrollable viewport wraps the drawer layout, so filter lists taller than the drawer can
    ''' scroll instead of being clipped.
    ''' </summary>
    Friend WithEvents ReportDrawerViewport As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents ReportDrawerLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportDrawerRoot As DevExpress.XtraLayout.LayoutControlGroup
    ''' <summary>
    ''' Primary and advanced groups split the drawer's filters, with ReportDrawerSpace taking up the
    ''' leftover space.
    ''' </summary>
    Friend WithEvents ReportPrimaryFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportAdvancedFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportDrawerSpace As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents ReportSectionRange As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents ReportSectionContext As DevExpress.XtraLayout.SimpleLabelItem
    ''' <summary>
    ''' Each LayoutControlItem below places one filter editor; the From/To and from/to pairs bound
    ''' the date, operation and entry-number ranges.
    ''' </summary>
    Friend WithEvents ReportLayoutFromDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutSickName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutEiadaTypeName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutEiadaName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutDocName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutItemName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutCmbShift As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutfrom_amalya As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutto_amalya As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutFromEnterNo As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToEnterNo As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeCostName As DevExpress.XtraLayout.LayoutControlItem

End Class
