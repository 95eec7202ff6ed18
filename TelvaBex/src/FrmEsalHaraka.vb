' Declares the designer-side half of a DevExpress report form. It holds a results grid with its
' columns and a quick-filter bar with a filter button and summary label. It also holds a side
' filter drawer with a pinnable header, a scrolling viewport, and primary and advanced filter
' groups laid out as layout items. Alongside the controls it keeps private form state: a binding
' flag, a shell binder, a disposable grid handle, a column layout version constant and a column
' plan. Dispose releases the component container before the base form, and the constructor does
' nothing but call InitializeComponent.
Imports Newtonsoft.Json

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmEsalHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components can be Nothing when no components were ever added to the container. The
        ' container is released only when disposing is True, because on the finalizer path
        ' (disposing False) other managed objects may already be finalized.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs on both the disposing and finalizer paths, and it comes after the
        ' container is released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Every control field is declared WithEvents, so Handles clauses in other parts of this
    ''' partial class can bind to it by name. Renaming or retyping a field breaks those bindings at
    ''' compile time.
    ''' </summary>
    Friend WithEvents ChWaitEsalOnly As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents colWelvezoAlsefa As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoHajezType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoNaqlListName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoNaqlCityName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoHajezKmia As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoNaqlQema As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoFatoraNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWelvezoFactory As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEsalSarfWelvezoDriverHala As DevExpress.XtraGrid.Columns.GridColumn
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
    Friend WithEvents ReportSectionState As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents ReportLayoutFromDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutSheetName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutEsalSaarchType As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutFromEsalID As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToEsalID As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutGarmetraAmalName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeCostName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutProjectName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutBranchName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChWaitEsalOnly As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutShowDeleted As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents colTreeCostName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colProjectName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBranchName As DevExpress.XtraGrid.Columns.GridColumn

    ''' <summary>
    ''' The flag starts False for each new form instance and is shared by all parts of this partial
    ''' class.
    ''' </summary>
    Private IsBindingGrid As Boolean = False
    ''' <summary>
    ''' Holds Nothing until something assigns it, so any code that reads it must run after that
    ''' assignment.
    ''' </summary>
    Private _shell As SilaReportShellBinder
    ''' <summary>
    ''' Typed only as IDisposable, so the holder can end the object's lifetime without depending on
    ''' its concrete type.
    ''' </summary>
    Private _receiptNumberGrid As IDisposable

    ''' <summary>
    ''' As a private Const, the string is fixed at compile time and cannot differ between form
    ''' instances.
    ''' </summary>
    Private Const ColumnLayoutVersion As String = "S-C1488"

    ''' <summary>
    ''' Like the other reference fields, it is Nothing until assigned.
    ''' </summary>
    Private _columnPlan As VelratoReportColumnPlan

    ''' <summary>
    ''' InitializeComponent must run before any of the control fields above are used, because until
    ''' then they are all Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
