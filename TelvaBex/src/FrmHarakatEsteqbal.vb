' Declares the fields of a DevExpress form that shows sum boxes, a results grid and a report
' filter area, along with its constructor and disposal. The constructor runs InitializeComponent
' first, so the WithEvents controls declared here are usable only after it returns. Filters sit in
' a layout group and in a separate drawer panel, while extra report commands hang off a popup menu
' owned by a bar manager. The shell binder and column plan fields start as Nothing.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraTreeList.Caching
Imports PrivaFen
Imports ZaldaTor.Core

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmHarakatEsteqbal
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Each sum text editor is paired with a group control; WithEvents lets Handles methods receive
    ''' their events once the field holds a control.
    ''' </summary>
    Friend WithEvents TxtSumNaqdyPrivate As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Group_3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TxtSumAjelPrivate As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Group_6 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TxtSumAll As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Group_4 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TxtSumNaqdyCompany As DevExpress.XtraEditors.TextEdit
    ''' <summary>
    ''' Columns of the results grid view, kept as fields so code can reach them by name rather than
    ''' by looking them up.
    ''' </summary>
    Friend WithEvents G_emp_id As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_note As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_PayMethod_name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ReportFilterLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportFilterRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportQuickFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportLayoutFilterButton As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportAdvancedSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportLayoutSummary As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BtnReportFilters As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ReportResultsHost As DevExpress.XtraEditors.PanelControl
    ''' <summary>
    ''' The drawer is a panel separate from the results host, with its own header, scrollable
    ''' viewport and layout, so its filters can scroll on their own.
    ''' </summary>
    Friend WithEvents ReportFilterDrawer As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeaderLayout As TableLayoutPanel
    Friend WithEvents ReportDrawerTitle As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' A check button keeps a pressed or released state, unlike the plain simple buttons here.
    ''' </summary>
    Friend WithEvents BtnPinReportFilters As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ReportDrawerViewport As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents ReportDrawerLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportDrawerRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportPrimaryFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportDrawerSpace As DevExpress.XtraLayout.EmptySpaceItem
    ''' <summary>
    ''' Layout items that wrap the individual filter editors inside the drawer layout.
    ''' </summary>
    Friend WithEvents ReportLayoutFromDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutSaveUserName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutCmbAlfatra As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutCmbPayMethod As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutCmbShift As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutch_private As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutch_company As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BtnReportMore As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' The bar manager owns the popup menu and its two bar button items; the menu's items need a
    ''' manager to show.
    ''' </summary>
    Friend WithEvents ReportCommandsManager As DevExpress.XtraBars.BarManager
    Friend WithEvents ReportCommandsMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents ReportActionbtn_costomiz_print As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ReportActionbtn_hospital_haraka As DevExpress.XtraBars.BarButtonItem

    Public Property Frm_load As Long = 0
    ''' <summary>
    ''' Declared with no As clause, so as a field its type is Object, holding False at start.
    ''' </summary>
    Dim SkipEvent = False
    ''' <summary>
    ''' An empty table is created along with the form instance.
    ''' </summary>
    Dim MyDt As New DataTable

    Private _shell As SilaReportShellBinder
    ''' <summary>
    ''' A fixed tag string for the column layout.
    ''' </summary>
    Private Const ColumnLayoutVersion As String = "S-C1488"
    Private _columnPlan As VelratoReportColumnPlan

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The components container can be Nothing, and managed parts are released only when
        ' disposing is True, not during finalization.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base form is disposed in both cases.
        MyBase.Dispose(disposing)
    End Sub

End Class
