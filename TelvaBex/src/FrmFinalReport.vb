' Declares the designer-managed part of a DevExpress report form: a tab page with a grid and its
' columns, a filter layout with a button and a summary label, and a pinnable, scrollable drawer
' panel whose layout has items for from and to dates, cost tree, project and branch. Next to the
' controls it keeps statement state (output context, amount format, a results flag), a shell
' binder and a list of disposable grid helpers. The constructor builds the controls through
' InitializeComponent, and Dispose releases the component container before the base form.
#Region "New Shell Code"
Imports System.Drawing.Drawing2D

#End Region
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmFinalReport
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents G_TashgeelDaAlbayan As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PageMolakhesAldakhl As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridControl5 As DevExpress.XtraGrid.GridControl
    Friend WithEvents SummarySides As UcSilaFinalAccountSides
    Friend WithEvents GridView5 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colAldakhlTreeID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn4 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn5 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn6 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnTarhel As DevExpress.XtraEditors.SimpleButton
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
    Friend WithEvents ReportDrawerHeaderLayout As TableLayoutPanel
    Friend WithEvents ReportDrawerTitle As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' A CheckButton keeps a checked state, so pinning the drawer acts as a toggle rather than a
    ''' one-shot click.
    ''' </summary>
    Friend WithEvents BtnPinReportFilters As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ReportDrawerViewport As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents ReportDrawerLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportDrawerRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportPrimaryFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportDrawerSpace As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents ReportLayoutFromDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeCostName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutProjectName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutBranchName As DevExpress.XtraLayout.LayoutControlItem

    Private _statementContext As SilaFinalAccountsOutputContext
    Private _statementAmountFormat As String
    Private _hasStatementResults As Boolean
    ''' <summary>
    ''' Starts at 0 and is public, so callers can read or set it from outside the form.
    ''' </summary>
    Public Property Frm_load As Int64 = 0
    Public str_connection_config As String

    Dim IsItemUpdated = False

    Private _shell As SilaReportShellBinder
    ''' <summary>
    ''' Created with the instance, before InitializeComponent runs, and ReadOnly, so the reference
    ''' is never Nothing; entries are only known to be IDisposable.
    ''' </summary>
    Private ReadOnly _finalNumberGrids As List(Of IDisposable) = New List(Of IDisposable)()

    ''' <summary>
    ''' Designer-declared controls stay Nothing until InitializeComponent creates them, so any code
    ''' that touches them must run after this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only on an explicit Dispose (disposing True); the
        ' Nothing check covers a form whose designer registered no components.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs in both paths so the base form still releases its handle and child controls.
        MyBase.Dispose(disposing)
    End Sub
End Class
