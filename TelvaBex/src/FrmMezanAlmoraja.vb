' Declares the DevExpress controls and private state of an XtraForm, and overrides Dispose to tear
' the form down. Controls declared WithEvents can be wired through Handles clauses, and assigning
' a new instance to such a field moves those handlers to it. Fields without WithEvents can only be
' hooked with AddHandler. The private fields from _snapshot onward hold working state and are
' neither read nor written here. Disposal first detaches the form from the global look-and-feel
' StyleChanged event, then calls ReleasePreview, then disposes the components container, and
' finally passes control to the base class.
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmMezanAlmoraja
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents ChSubLedgerByParty As DevExpress.XtraEditors.CheckEdit
    ''' <summary>
    ''' Nothing in this declaration assigns the container, so it can still be Nothing when the form
    ''' is disposed; Dispose checks for that before using it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Friend WithEvents RootLayout As System.Windows.Forms.TableLayoutPanel
    Friend HeaderLayout As System.Windows.Forms.TableLayoutPanel
    Friend FilterTable As System.Windows.Forms.TableLayoutPanel
    Friend MetricsLayout As System.Windows.Forms.TableLayoutPanel
    Friend AnalysisLayout As System.Windows.Forms.TableLayoutPanel
    Friend HeaderScroll As DevExpress.XtraEditors.XtraScrollableControl
    Friend HeaderPanel As DevExpress.XtraEditors.PanelControl
    Friend ScopeOptionsPanel As DevExpress.XtraEditors.PanelControl
    Friend SearchPanel As DevExpress.XtraEditors.PanelControl
    Friend FooterCommands As DevExpress.XtraEditors.PanelControl
    Friend PreviewCommandsPanel As DevExpress.XtraEditors.PanelControl
    Friend ScopeGroup As DevExpress.XtraEditors.GroupControl
    Friend HeaderIcon As DevExpress.XtraEditors.SvgImageBox
    Friend HeaderTitle As DevExpress.XtraEditors.LabelControl
    Friend SearchCaption As DevExpress.XtraEditors.LabelControl
    Friend FooterHint As DevExpress.XtraEditors.LabelControl
    Friend ScopeLabel As DevExpress.XtraEditors.LabelControl
    Friend QualityLabel As DevExpress.XtraEditors.LabelControl
    Friend ValueOpening As DevExpress.XtraEditors.LabelControl
    Friend ValueMovement As DevExpress.XtraEditors.LabelControl
    Friend ValueClosing As DevExpress.XtraEditors.LabelControl
    Friend ValueAccounts As DevExpress.XtraEditors.LabelControl
    Friend DifferenceOpening As DevExpress.XtraEditors.LabelControl
    Friend DifferenceMovement As DevExpress.XtraEditors.LabelControl
    Friend DifferenceClosing As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' The two tree combo boxes, the date editors and MezanType are WithEvents, so their
    ''' value-change events can be handled declaratively, unlike the plain TextEdit fields declared
    ''' below them.
    ''' </summary>
    Friend WithEvents TreeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TreeCostName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents MezanType As DevExpress.XtraEditors.ImageComboBoxEdit
    Friend DisplayModeIcons As DevExpress.Utils.SvgImageCollection
    ''' <summary>
    ''' TreeID, TreeCostID and TreeParentLevel lack WithEvents, so a Handles clause cannot name
    ''' them; any event handling for them has to be attached with AddHandler.
    ''' </summary>
    Friend TreeID As DevExpress.XtraEditors.TextEdit
    Friend TreeCostID As DevExpress.XtraEditors.TextEdit
    Friend TreeParentLevel As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnSearch As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPreview As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPdf As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExcel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDetails As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClear As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnZoomIn As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnZoomOut As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnFind As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnFirst As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrevious As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNext As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnLast As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SearchText As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ChFullLoadedScope As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChSubLedgerCollapse As DevExpress.XtraEditors.CheckEdit
    ''' <summary>
    ''' GridControl1 is not WithEvents while its GridView1 is, so GridView1 events can be handled
    ''' through Handles, but GridControl1 events need AddHandler.
    ''' </summary>
    Friend GridControl1 As DevExpress.XtraGrid.GridControl
    ''' <summary>
    ''' A BandedGridView groups columns under bands, so adding, moving or removing a column also
    ''' means placing it in a band.
    ''' </summary>
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.BandedGrid.BandedGridView
    Friend AccountMemo As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend RankDebitGrid As DevExpress.XtraGrid.GridControl
    Friend RankCreditGrid As DevExpress.XtraGrid.GridControl
    Friend RankMovementGrid As DevExpress.XtraGrid.GridControl
    Friend RankDebitView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend RankCreditView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend RankMovementView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend ChartTrialBalance As DevExpress.XtraCharts.ChartControl
    Friend DebitSeries As DevExpress.XtraCharts.Series
    Friend CreditSeries As DevExpress.XtraCharts.Series
    ''' <summary>
    ''' Tabs is WithEvents, so tab-change events can be handled declaratively; the three tab pages
    ''' are plain fields.
    ''' </summary>
    Friend WithEvents Tabs As DevExpress.XtraTab.XtraTabControl
    Friend BalanceTab As DevExpress.XtraTab.XtraTabPage
    Friend AnalysisTab As DevExpress.XtraTab.XtraTabPage
    Friend PreviewTab As DevExpress.XtraTab.XtraTabPage
    Friend PreviewViewer As DevExpress.XtraPrinting.Preview.DocumentViewer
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
    ''' <summary>
    ''' A CheckButton keeps a Checked state between clicks, unlike the SimpleButton fields, so code
    ''' can read whether the filter drawer is pinned.
    ''' </summary>
    Friend WithEvents BtnPinReportFilters As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ReportDrawerViewport As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents ReportDrawerLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportDrawerRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportPrimaryFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportDrawerSpace As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents ProjectName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ProjectID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BranchName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BranchID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ReportLayoutTreeName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutFromDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutMezanType As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeCostName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutProjectName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutBranchName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChFullLoadedScope As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChSubLedgerCollapse As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutChSubLedgerByParty As DevExpress.XtraLayout.LayoutControlItem

    ''' <summary>
    ''' These fields are Private, so only this class can reach them, whereas the Friend controls
    ''' above are visible across the whole assembly.
    ''' </summary>
    Private _snapshot As SilaTrialBalanceSnapshot
    Private _boundRows As DataTable
    Private _filteredLeaves As DataTable
    Private _leafFilter As String
    Private _leafFilterDescription As String
    Private _previewReport As RptMezanAlmoraja
    ''' <summary>
    ''' Typed as the base XtraForm, so any XtraForm subclass can be stored here.
    ''' </summary>
    Private _detailsDialog As DevExpress.XtraEditors.XtraForm
    Private _busy As Boolean
    Private _binding As Boolean
    Private _stale As Boolean
    Private _fixtureMode As Boolean
    Private _costLocked As Boolean
    Private _subLedgerCollapseAvailable As Boolean
    Private _generation As Long
    Private _sessionKey As String
    Private _loadedConnectionString As String
    Private _scopeLabel As DevExpress.XtraEditors.LabelControl
    Private _accountsLabel As DevExpress.XtraEditors.LabelControl
    Private _qualityLabel As DevExpress.XtraEditors.LabelControl
    Private _chart As DevExpress.XtraCharts.ChartControl
    Private _sessionTimer As Timer
    Private _shell As SilaReportShellBinder

    ''' <summary>
    ''' Runs when Dispose() is called and, with disposing False, during finalization.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed cleanup happens only on an explicit Dispose; on the finalizer path other managed
        ' objects may already be finalized, so they are not touched.
        If disposing Then
            ' UserLookAndFeel.Default is shared by the whole process, so a handler left attached
            ' would keep this form reachable and would still be called after disposal. Removing a
            ' handler that was never added does nothing, so this line is harmless on every path.
            RemoveHandler DevExpress.LookAndFeel.UserLookAndFeel.Default.StyleChanged, AddressOf SilaSkinChanged
            ' Called before the container is disposed, so that it runs while the form's components
            ' are still alive.
            ReleasePreview()
            ' Guards against a NullReferenceException when no container was ever created.
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        ' Called outside the If block so that the base form releases its own resources, including
        ' its window handle, on both the dispose path and the finalizer path.
        MyBase.Dispose(disposing)
    End Sub

End Class
