' Designer-side partial of the payroll run form. It declares the DevExpress controls and custom
' editors as WithEvents fields, plus the constants and private state the rest of the form shares:
' the current view name, run id, line and component tables, and several flags. The constructor
' must call InitializeComponent before anything touches these fields. Dispose releases the
' designer's component container before the base form tears down.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmPayrollRun
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses in any part of this partial class bind to these controls.
    ''' Assigning a new control to one of these fields moves those handlers to the new instance.
    ''' </summary>
    Friend WithEvents SidePanelTop As DevExpress.XtraEditors.SidePanel
    Friend WithEvents LblTitel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ClassificationEditor As VelratoDocumentClassificationEditor
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PayrollYear As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LblPayrollYear As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PayrollMonth As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblPayrollMonth As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PeriodFrom As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LblPeriodFrom As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PeriodTo As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LblPeriodTo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RunNote As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents PayrollGroup As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblPayrollGroup As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblRunNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnBioTimeCheck As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LblSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PanelControlBottom As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnEmployeeComponents As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnComponentTypes As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPreview As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSaveDraft As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnApprove As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPost As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOpenQaid As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDeleteRun As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRuns As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnLines As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SplitContainerControl1 As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents GroupControlLines As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridControlLines As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewLines As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GroupControlComponents As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PanelControlComponentActions As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnQuickEarning As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnQuickDeduction As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDeleteComponent As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GridControlComponents As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewComponents As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents SaveStatus As SilaSaveStatusBar

    ''' <summary>
    ''' Minimum widths for text and numeric grid columns. The unit is whatever the grid's width
    ''' property uses.
    ''' </summary>
    Private Const PayrollTextColumnMinWidth As Integer = 90
    Private Const PayrollNumericColumnMinWidth As Integer = 70

    ''' <summary>
    ''' Fixed names passed as strings. Changing one changes which permission or license entry the
    ''' code looks up.
    ''' </summary>
    Private Const PermissionName As String = "BarPayrollRun"
    Private Const PayrollLicenseName As String = "المرتبات"
    Private Const PayrollAllGroupsText As String = "كل الموظفين"
    ''' <summary>
    ''' CurrentView is compared against these literal strings, so any new view needs its own
    ''' constant here.
    ''' </summary>
    Private Const ViewDraft As String = "Draft"
    Private Const ViewRuns As String = "Runs"
    Private Const ViewLines As String = "Lines"

    ''' <summary>
    ''' The form starts in the runs view.
    ''' </summary>
    Private CurrentView As String = ViewRuns
    ''' <summary>
    ''' A Long that is 0 until a run is assigned.
    ''' </summary>
    Private _currentRunId As Long
    ''' <summary>
    ''' Both tables are Nothing until code assigns them, so readers must check for Nothing first.
    ''' </summary>
    Private _currentLines As DataTable
    Private _currentComponents As DataTable
    Private _currentSourceMode As String = "Velrato"
    Private _currentImportSummary As String = ""
    ''' <summary>
    ''' These Boolean flags all start False. Their names suggest re-entrancy and dirty-state guards,
    ''' but only the code that sets them shows how they are used.
    ''' </summary>
    Private _bindingGrid As Boolean
    Private _hasUnsavedDraftChanges As Boolean
    Private _adjustingFinalNet As Boolean
    ''' <summary>
    ''' Starts empty, so no run status exists until one is loaded.
    ''' </summary>
    Private _currentRunStatus As String = ""

    ''' <summary>
    ''' InitializeComponent has to run first, because until then every WithEvents field above is
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The disposing flag is True only on an explicit Dispose call. Managed objects are
        ' released only in that case, and components stays Nothing if no component was ever added
        ' to it.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs whether or not components existed, so the form's own resources are
        ' always released.
        MyBase.Dispose(disposing)
    End Sub

End Class
