' Declares the controls and private state of a wizard form for closing a fiscal year. Its controls
' cover a choice of closing method, date and name editors for the closed and new periods, archive
' fields, a choice of opening entry, a grid of steps with status and details, and a menu of
' further bar items. Handler methods elsewhere in the class can attach to the WithEvents fields
' through Handles clauses. The Boolean flags, serial counters and remembered "auto" values are
' plain fields that every member of the class shares, and the constructor runs
' InitializeComponent.
Imports DevExpress.XtraEditors

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmFiscalYearClosingWizard
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Only a True disposing flag releases the component container. A False flag means the call
        ' came from finalization, when managed components must not be touched. The Nothing check
        ' covers a form whose container was never created.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs on every path, so the XtraForm still releases its own resources when
        ' there is no container to dispose.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' With WithEvents, assigning a new control to one of these fields moves its Handles-bound
    ''' handlers from the old control to the new one.
    ''' </summary>
    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BodyScroll As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents BodyTable As TableLayoutPanel
    Friend WithEvents GroupMethod As DevExpress.XtraEditors.GroupControl
    Friend WithEvents MethodCards As TableLayoutPanel
    Friend WithEvents SelectRollover As DevExpress.XtraEditors.CheckButton
    Friend WithEvents SelectZeroOnly As DevExpress.XtraEditors.CheckButton
    Friend WithEvents GroupYear As DevExpress.XtraEditors.GroupControl
    Friend WithEvents YearTable As TableLayoutPanel
    Friend WithEvents LabelClosedFrom As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ClosedFromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelClosedTo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ClosedToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelNewFrom As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NewPeriodFromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelNewTo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NewPeriodToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelOldName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents OldPeriodName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelNewName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NewPeriodName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PeriodExplanation As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ModeHost As Panel
    Friend WithEvents GroupArchiveData As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ArchiveTable As TableLayoutPanel
    Friend WithEvents LabelArchiveDatabase As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ArchiveDatabaseName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelArchiveCompany As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ArchiveCompanyName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CreateArchiveClosingJournal As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents GroupZeroOnlyData As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ZeroOnlyExplanation As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupOpening As DevExpress.XtraEditors.GroupControl
    Friend WithEvents OpeningCards As TableLayoutPanel
    Friend WithEvents SelectOpeningJournalInventory As DevExpress.XtraEditors.CheckButton
    Friend WithEvents SelectOpeningJournal As DevExpress.XtraEditors.CheckButton
    Friend WithEvents SelectDirectOpening As DevExpress.XtraEditors.CheckButton
    Friend WithEvents DetailsPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents GridSteps As DevExpress.XtraGrid.GridControl
    Friend WithEvents ViewSteps As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColStepName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDetails As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RepoStepDetails As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend WithEvents SummaryPanel As TableLayoutPanel
    Friend WithEvents SummaryLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnDetails As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAnalyze As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnExecute As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAdvanced As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents BtnHelp As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DebounceTimer As Timer
    ''' <summary>
    ''' These five are BarButtonItems belonging to BarManagerAdvanced rather than controls, so they
    ''' are not placed in any of the layout panels above.
    ''' </summary>
    Friend WithEvents BtnResume As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnReopenArchive As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnBuildAdjustment As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnPostAdjustment As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnRealign As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarManagerAdvanced As DevExpress.XtraBars.BarManager
    Friend WithEvents PopupAdvanced As DevExpress.XtraBars.PopupMenu
    Friend WithEvents BarDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents BarDockControlRight As DevExpress.XtraBars.BarDockControl

    Private _analysis As VelratoFiscalYearClosingAnalysisResult
    Private _completedSuccessfully As Boolean
    Private _changingChoice As Boolean
    Private _updating As Boolean
    Private _executing As Boolean
    ''' <summary>
    ''' Starts True, so the form counts as analyzing from construction until some member sets it to
    ''' False.
    ''' </summary>
    Private _analyzing As Boolean = True
    Private _analysisRunning As Boolean
    Private _requestSerial As Integer
    ''' <summary>
    ''' Starts at -1 while _requestSerial starts at the Integer default of 0. The two therefore
    ''' differ, for example 0 against -1, until a serial is stored here.
    ''' </summary>
    Private _analyzedSerial As Integer = -1

    Private _autoPeriodID As Long
    ''' <summary>
    ''' These remembered values start as empty strings rather than Nothing, so string members can be
    ''' called on them without a null check.
    ''' </summary>
    Private _autoPeriodName As String = ""
    Private _autoArchiveName As String = ""
    Private _autoArchiveCompany As String = ""
    Private _autoOldName As String = ""
    Private _autoNewName As String = ""
    Private _detailsGrowth As Integer

    ''' <summary>
    ''' ReadOnly fixes only the dictionary instance, not its contents. Each mode key holds at most
    ''' one Boolean, and calling Add with a mode already present would throw.
    ''' </summary>
    Private ReadOnly _permissionCache As New Dictionary(Of SilaFiscalYearClosingMode, Boolean)

    ''' <summary>
    ''' Both the current mode and the public InitialMode default to SeparateDatabase. A caller can
    ''' assign a different InitialMode on the instance.
    ''' </summary>
    Private _currentMode As SilaFiscalYearClosingMode = SilaFiscalYearClosingMode.SeparateDatabase

    Public Property InitialMode As SilaFiscalYearClosingMode = SilaFiscalYearClosingMode.SeparateDatabase

    ''' <summary>
    ''' InitializeComponent must run first so that the WithEvents fields hold their controls before
    ''' any other member uses them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
