' Holds the designer-side declarations for the system alerts center form. A top panel holds the
' date range, alert kind, severity and status filters, and a button row holds the actions; below
' them, a tab control gives each alert area its own grid and grid view. String constants fix the
' domain names, and a public property carries the alert kind requested at open. Private fields
' keep a cancellation source and a request counter for grid fills, a cached alerts table, and two
' binding flags. The constructor only builds the controls, and Dispose releases the component
' container before the base form.
Imports System.Threading
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid
Imports DevExpress.XtraReports.UI

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmSystemAlertsCenter
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Every control field stays Nothing until InitializeComponent assigns it, so no handler or
    ''' code may touch one before the constructor has run.
    ''' </summary>
    Friend WithEvents SidePanelTop As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents StatusFilter As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SeverityFilter As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AlertKindFilter As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnCompleteReview As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClear As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents TabSummary As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridSummary As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewSummary As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents TabSystem As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridSystem As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewSystem As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents TabReminders As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridReminders As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewReminders As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents TabDocuments As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridDocuments As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewDocuments As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents TabInventory As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridInventory As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewInventory As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents TabAccounting As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridAccounting As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewAccounting As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents TabDataQuality As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridDataQuality As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewDataQuality As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents TabWorkOrders As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridWorkOrders As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewWorkOrders As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents TabShiftsRooms As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridShiftsRooms As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewShiftsRooms As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents TabRooms As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridRooms As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewRooms As DevExpress.XtraGrid.Views.Grid.GridView

#Region "Constants"

    ''' <summary>
    ''' Fixed domain labels. Receivables and Payables are separate values although the form has one
    ''' accounting tab, and Sync has no tab of its own.
    ''' </summary>
    Private Const DomainSystem As String = "System"
    Private Const DomainDocuments As String = "Documents"
    Private Const DomainReminders As String = "Reminders"
    Private Const DomainReceivables As String = "Receivables"
    Private Const DomainPayables As String = "Payables"
    Private Const DomainDataQuality As String = "DataQuality"
    Private Const DomainInventory As String = "Inventory"
    Private Const DomainWorkOrders As String = "WorkOrders"
    Private Const DomainShifts As String = "Shifts"
    Private Const DomainRooms As String = "Rooms"
    Private Const DomainSync As String = "Sync"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Defaults to an empty string rather than Nothing, so a caller that never sets it leaves an
    ''' empty kind, not a null one.
    ''' </summary>
    Public Property InitialAlertKind As String = ""
#End Region

#Region "Fields"

    ''' <summary>
    ''' Starts as Nothing until a fill assigns a CancellationTokenSource, so any use must check for
    ''' Nothing first.
    ''' </summary>
    Private _fillGridCts As CancellationTokenSource
    ''' <summary>
    ''' An Integer field that starts at 0, with no lock or Interlocked use shown here.
    ''' </summary>
    Private _fillGridRequestVersion As Integer

    ''' <summary>
    ''' Stays Nothing until a table is assigned.
    ''' </summary>
    Private _allAlerts As DataTable

    ''' <summary>
    ''' Both flags start False when the form is constructed.
    ''' </summary>
    Private _isBinding As Boolean
    Private _loadedWithDone As Boolean

#End Region

    ''' <summary>
    ''' Runs InitializeComponent first so that every WithEvents field exists before anything else on
    ''' the form runs.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is released only on an explicit Dispose (disposing True), and only if a
        ' designer component created it; a finalizer call skips this branch.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs whatever the branch above did, so the base form still releases its window handle
        ' and child controls.
        MyBase.Dispose(disposing)
    End Sub

End Class
