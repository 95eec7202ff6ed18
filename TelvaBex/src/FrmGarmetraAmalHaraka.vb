' Designer-side half of a DevExpress XtraForm for a filterable report screen. It declares the
' layout groups and items, the filter drawer panels and header, the project and branch editors,
' and the grid columns as WithEvents fields, along with private state fields. Dispose frees the
' designer's component container before base disposal, and the constructor runs
' InitializeComponent.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting.Native
Imports VelratoReportGrid
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraRichEdit.Fields.Expression
Imports VelratoMarketSystem

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmGarmetraAmalHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only for an explicit Dispose call, not finalization, and components
        ' stays Nothing when no designer component needed a container, so both checks guard the
        ' call.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Base disposal sits outside the If so it runs on both the explicit and the finalizer
        ' path.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handlers bind to these controls through Handles clauses, and Friend makes
    ''' them reachable from other code in the same assembly.
    ''' </summary>
    Friend WithEvents ReportQuickFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportLayoutFilterButton As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportAdvancedSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportLayoutSummary As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BtnReportFilters As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ReportResultsHost As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportFilterDrawer As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeaderLayout As TableLayoutPanel
    Friend WithEvents ReportDrawerTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPinReportFilters As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ReportDrawerViewport As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents ReportDrawerLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportDrawerRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportPrimaryFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportAdvancedFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportDrawerSpace As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents ReportSectionContext As DevExpress.XtraLayout.SimpleLabelItem
    ''' <summary>
    ''' Project and branch each get two editors, a ComboBoxEdit for the name and a TextEdit for the
    ''' ID.
    ''' </summary>
    Friend WithEvents ProjectName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ProjectID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BranchName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BranchID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ReportLayoutFromDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutGarmetraAmalState As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutGarmetraAmalType As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutEntajLine As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutGarmetraAmalTasnef As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeCostName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutProjectName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutBranchName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents colProjectName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBranchName As DevExpress.XtraGrid.Columns.GridColumn

    ''' <summary>
    ''' Dim at class level makes these Private fields, starting at 0 or Nothing until assigned.
    ''' </summary>
    Dim _TempGarmetraAmalID As Long
    Dim _TempDocumentType As Long
    Dim _TempGarmetraAmalState As Integer
    Dim _TempGarmetraAmalName As String
    Private _searchVersion As Integer
    Private Const ReportGridAutoLayoutRowLimit As Integer = 300
    ''' <summary>
    ''' Declared with no As clause, so under Option Infer it is a Boolean, otherwise an Object
    ''' holding True; either way it starts True.
    ''' </summary>
    Dim SkipEvent = True
    Private _shell As SilaReportShellBinder
    Private Const ColumnLayoutVersion As String = "S-C1488"
    Private _columnPlan As VelratoReportColumnPlan

    ''' <summary>
    ''' The constructor calls InitializeComponent, the Windows Forms designer's setup routine,
    ''' before anything else in the form can run.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
