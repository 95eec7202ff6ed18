Imports System.Threading
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports Newtonsoft.Json
Imports System.Runtime.InteropServices
Imports System.Drawing
Partial Public Class FrmSearchTree
    Inherits DevExpress.XtraEditors.XtraForm
    Private Const ScopedBalanceColumn As String = "__ScopedBalance"
    Private Const ScopedBalanceTextColumn As String = "__ScopedBalanceText"
    Private _searchCurrencyResult As SilaScopedAccountCurrencyBatchResult
    Private Const BalanceAccountColumn As String = "__BalanceAccountID"
    Private Const OtherBalancesColumn As String = "__OtherBalances"
    Private _otherBalancesShown As Boolean
    Private _searchBalanceVersion As Long
    Private _searchBalanceResult As SilaScopedAccountBalanceBatchResult
    Private _searchBalanceTimer As System.Windows.Forms.Timer
    Private _searchBalancePopup As Form
    Private _searchBalanceLoadingVersion As Long
    ' Search-tree result loading. GridView does not bind every row in
    ' UnderlyingDataSource, so keep one live DataSource instance and clear/append
    ' its rows when grid options change or infinite scroll fetches the next page.
    Private _fillGridCTS As CancellationTokenSource
    Private _fillGridRequestSignature As String = String.Empty
    Private _lastAppliedRequestSignature As String = String.Empty
    ''' <summary>
    ''' DateTime.MinValue marks that no request has been applied yet, and goes with the empty
    ''' signature above.
    ''' </summary>
    Private _lastAppliedRequestUtc As DateTime = DateTime.MinValue
    Private _pendingAutoSearchSkipSignature As String = String.Empty
    ''' <summary>
    ''' DateTime.MinValue goes with the empty skip signature: no auto-search is pending to be
    ''' skipped.
    ''' </summary>
    Private _pendingAutoSearchSkipUtc As DateTime = DateTime.MinValue
    Private _fillGridRequestVersion As Integer = 0
    Private _isFormClosing As Boolean = False
    Private _gridFormattingInitialized As Boolean = False
    Private _loadInitialized As Boolean = False
    ''' <summary>
    ''' Number of rows requested per page. The page offsets below are kept per source, accounts and
    ''' parties, so each side pages on its own.
    ''' </summary>
    Private Const SearchPageSize As Integer = 100
    Private _accountPageOffset As Integer
    Private _partyPageOffset As Integer
    Private _nextAccountPageOffset As Integer
    Private _nextPartyPageOffset As Integer
    Private _appendPage As Boolean
    Private _dialogCompanySource As String = ""
    Private _pagingSearchKey As String = ""
    Private _scopeChartGroups As Boolean = True

    Private _treeMemoEdit As RepositoryItemMemoEdit
    Private Const LargeSearchGridRowAutoHeightLimit As Integer = 200

    Private Const FullTableCompareRowLimit As Integer = 300

    ''' <summary>
    ''' A class-level Dim is Private, just like the fields declared above.
    ''' </summary>
    Dim FormLoadOk As Boolean = False

    Private _documentCardRoots As Long()
    Private _requiredDocumentBookRoots As Long()
    Private _cardRootMatch As CardRootMatch
    ' True when the caller handed us the full set of category roots directly,
    ' false when the caller supplied a SilaBusinessForm and we resolved the
    ' roots from its Category policy.
    Private _callerRootsAreCardCategories As Boolean
    ' Forbidden move target: selecting this account as a move destination
    ' would crash the SQL trigger via circular parent-child.


    ' Central-source subledger scope model. The singular TreeID selection is
    ' still converted at the form boundary until the public shape is redesigned.
    Private _subLedgerScope As VelratoSubLedgerPickScope
    Private _subLedgerResolved As Boolean
    Private _subLedgerOwnsRoots As Boolean
    Private _subLedgerBinding As Boolean
    Private _subLedgerCallerRoots As Long()
    Private _pendingRememberedTreeState As RememberedTreeSearchState
    Private _suppressRememberCapture As Boolean
    ''' <summary>
    ''' Shared by every instance of the form for the life of the process, so a remembered search
    ''' outlives the dialog that stored it. Keys are compared ordinally, so they match
    ''' case-sensitively.
    ''' </summary>
    Private Shared ReadOnly RememberedTreeStates As New Dictionary(Of String, RememberedTreeSearchState)(StringComparer.Ordinal)
    ''' <summary>
    ''' Dictionary is not thread-safe and the map is Shared across instances, so every read and
    ''' write of RememberedTreeStates should hold this lock.
    ''' </summary>
    Private Shared ReadOnly RememberedTreeStatesLock As New Object()
    ' Async subledger scope worker. The synchronous constructor resolves only
    ' the immediate scope row; loading owns the role-root recursive expansion.
    Private _subLedgerScopeTask As Threading.Tasks.Task
    ' Incremented on each new scope request so an in-flight worker can detect
    ' it has become stale (user reopened with a different scope) and abort
    ' before mutating the form state.
    Private _subLedgerScopeVersion As Integer
    ' True when the form became active while FrmTreeSearch_Load was still
    ' running. The deferred initial fill (FocusControls) checks this so a
    ' user who clicked back to the form mid-load does not trigger an
    ' unwanted re-fill that would steal their selection.
    Private _activatedDuringLoad As Boolean

    ' Cached SilaSubLedgerPickList.RowHeight. -1 means "not yet resolved".
    Private _subLedgerListRowHeight As Single = -1.0F

    ' Per-build context shared across the recursive tree walker. BuildTreeChart fills
    ' these once; ProcessTreeLevel/ProcessTreeNode read them so the walker no longer
    ' re-computes them per node or threads six parameters down the recursion.
    Private _ancestorRoots As SortedSet(Of Long)
    ''' <summary>
    ''' Starts at -1 until BuildTreeChart fills the per-build context.
    ''' </summary>
    Private _ancestorGroupLevel As Integer = -1
    Private _buildPermissionMemo As Boolean
    ''' <summary>
    ''' Nullable so that Nothing can mean "not yet resolved for this build", kept apart from an
    ''' explicit False.
    ''' </summary>
    Private _buildShowAll As Boolean?
    Private _buildShowHidden As Boolean?

    ''' <summary>
    ''' Win32 DWM call. It returns an HRESULT (0 on success), and size must be the byte size of
    ''' value, which is 4 for an Integer.
    ''' </summary>
    <DllImport("dwmapi.dll", EntryPoint:="DwmSetWindowAttribute")>
    Private Shared Function DwmSetWindowAttribute(hwnd As IntPtr, attribute As Integer, ByRef value As Integer, size As Integer) As Integer
    End Function

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
