' Declares the fields of FrmQaidMaly, a partial class derived from the DevExpress XtraForm. It
' holds WithEvents controls, one public event, several constants, and many private flags,
' counters, identifiers, cached tables and result slots that keep state for the life of each form
' instance. No logic runs here. Every field starts at its type's default (False, 0,
' DateTime.MinValue or Nothing), except the two created with New, so code that reads the
' reference-typed fields has to allow for Nothing before they are assigned.
Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Docking
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraReports.UI
Imports ZaldaTor.Core.Desktop.DxFlatSkins
Imports DevExpress.XtraEditors.DXErrorProvider
Imports ZaldaTor.Core.Desktop
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.ViewInfo
Imports System.Math
Imports ZaldaTor.Core
Imports ZaldaTor.Core.Forms
Imports ZaldaTor.Core.Forms.Docking

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' An IContainer is itself IDisposable, so the components placed in it can be disposed together
    ''' through this one field.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared WithEvents so that methods of this class can attach to the control's events with
    ''' Handles clauses; assigning a new instance to the field moves those handlers to that
    ''' instance.
    ''' </summary>
    Friend WithEvents BtnExportVelrato As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnFinalQaid As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupGarmetraAmal As DevExpress.XtraEditors.GroupControl
    Friend WithEvents IsQaidLast As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ChKhazenaQemaDate As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ShiftID As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' Typed as VelratoDocumentClassificationEditor rather than a DevExpress control, but declared
    ''' WithEvents like the controls above, so its events can also be handled with Handles clauses.
    ''' </summary>
    Friend WithEvents ClassificationEditor As VelratoDocumentClassificationEditor

    ''' <summary>
    ''' Dim at class level declares a Private field, the same as the explicit Private declarations
    ''' around it.
    ''' </summary>
    Dim _referenceRefused As Boolean
    ''' <summary>
    ''' Nullable, so these fields can record that no value is present, which a plain Decimal
    ''' defaulting to 0 could not tell apart from a real zero.
    ''' </summary>
    Private _qaidPrintRawDebit As Nullable(Of Decimal)
    Private _qaidPrintRawCredit As Nullable(Of Decimal)
    Dim QaidGridApplyingAlfarqAlmaly As Boolean
    Dim _sheetBranchId As Long

    ''' <summary>
    ''' Declared without an As clause, so these fields are typed Object and any member access on
    ''' them is late-bound; this compiles only with Option Strict Off.
    ''' </summary>
    Dim SelectedSheetName
    Dim SelectedTblQaidlNo


    Dim is_Dirty As Boolean

    Private SkipSetIsDirty As Boolean
    Dim SkipQaidTaswyaSaveTimeChanged As Boolean
    Dim TreeID_QaidTaswya As Long
    ''' <summary>
    ''' Also typed Object because it has no As clause, so assigning it any kind of value compiles.
    ''' </summary>
    Dim HasCurr

    Private Const QaidGridDraftKeyFieldName As String = "__QaidDraftKey"
    ''' <summary>
    ''' Both load-version counters start at 0, so they hold equal values until one of them is
    ''' changed.
    ''' </summary>
    Private QaidGridLoadVersion As Integer
    Private QaidGridCompletedLoadVersion As Integer
    Private QaidGridInternalUpdate As Boolean
    Private QaidGridSavingRow As Boolean
    Private QaidGridSavingDraftKey As String
    Private QaidGridLastSaveSucceeded As Boolean
    Private QaidGridLastSavedIDNumber As Long
    Private QaidGridSnapshotIDNumber As Long
    ''' <summary>
    ''' Keyed by String with Object values, so entries read back need casting to their real types;
    ''' the dictionary is Nothing until one is assigned.
    ''' </summary>
    Private QaidGridSnapshot As Dictionary(Of String, Object)
    Private QaidGridLookupOpening As Boolean
    Private QaidGridLookupSuppressValidate As Boolean
    Private QaidGridFillPendingAfterLookup As Boolean
    Private QaidGridFillPendingFocusedRowIDNumber As Integer
    Private QaidGridFillPendingEnsureFocusedRowVisible As Boolean
    Private QaidGridCommitInProgress As Boolean
    Private QaidGridFillPendingAfterCommit As Boolean
    Private QaidGridFillPendingCommitFocusedRowIDNumber As Integer
    Private QaidGridFillPendingCommitEnsureFocusedRowVisible As Boolean
    Private QaidGridSavedRowRefreshPending As Boolean
    Private QaidGridSavedRowRefreshPendingIDNumber As Long
    Private QaidGridSavedRowRefreshPendingDraftKey As String
    Private QaidGridSavedRowRefreshRequestVersion As Integer
    Private QaidGridLastLookupColumnName As String
    ''' <summary>
    ''' A DateTime field defaults to DateTime.MinValue, which stays its value until an assignment;
    ''' the same holds for QaidGridSkipNextRowChangedUntil below.
    ''' </summary>
    Private QaidGridLastLookupTime As DateTime
    Private QaidGridProgrammaticNavigation As Boolean
    Private QaidGridDraftNavigationPosting As Boolean
    Private QaidGridRowNavigationSaving As Boolean
    Private QaidGridTerminalEnterDispatching As Boolean
    Private QaidGridBoundQaidID As Long
    Private QaidGridPendingFocusNewRow As Boolean
    Private QaidGridPendingFocusIDNumber As Long
    Private QaidGridPendingFocusColumnName As String
    Private QaidGridPendingFocusLoadVersion As Integer
    Private QaidGridPendingFocusShowEditor As Boolean
    Private QaidGridFocusRequestVersion As Integer
    Private QaidGridSkipNextRowChangedIDNumber As Long
    Private QaidGridSkipNextRowChangedUntil As DateTime
    ''' <summary>
    ''' Holds a BaseEdit reference that is Nothing until assigned, so every use has to check it
    ''' first.
    ''' </summary>
    Private QaidGridActiveNoteEditor As BaseEdit


    Dim Sheet_QaidCurrID As Long
    Dim Sheet_QaidTreeCostID As Long
    Dim Sheet_QaidBottomNote As String
    Dim Sheet_QaidDocumentSing As String

    Dim TempFrmSearchTree As FrmSearchTree

    Private _editorPendingPartyID As Long
    Private _editorPendingControlTreeID As Long
    Private _editorPendingPartyName As String
    ''' <summary>
    ''' Integer constant of 230, fixed at compile time, so changing it means rebuilding rather than
    ''' changing a setting.
    ''' </summary>
    Private Const QaidSettlementBoxHeight As Integer = 230
    Dim BarChangeCurrSarf As BarButtonItem
    Private _qaidOrderDiscardApproved As Boolean
    Private _qaidNumberDisplay As IDisposable
    Private _qaidQuickGridEnabled As Boolean
    Private _qaidQuickBook As VelratoQaidLineBook
    Private _qaidQuickState As VelratoQaidEntryCoordinator
    Private _qaidQuickWriter As SilaQaidLineSqlWriter
    Private _qaidQuickSaver As SilaQaidLineSaveCoordinator
    Private _qaidQuickFirstLineCommitter As SilaQaidFirstLineCommitService
    Private _qaidQuickLoadVersion As Integer
    Private _qaidQuickFocusVersion As Integer
    Private _qaidQuickNoteEditor As BaseEdit
    Private _qaidQuickInternalChange As Boolean
    Private _qaidQuickLoading As Boolean
    Private _qaidQuickShowingValidation As Boolean
    Private _qaidQuickInitFailed As Boolean
    Private _qaidQuickLoadFailed As Boolean
    Private _qaidDefaultColumns As Dictionary(Of String, Integer)
    Private _qaidVisibleOptional As HashSet(Of String)
    Private _qaidColumnPrefsLoaded As Boolean
    Private _qaidApplyingColumns As Boolean
    ''' <summary>
    ''' String constants fixed at compile time, shared by every instance of the form.
    ''' </summary>
    Private Const QaidColumnsVersion As String = "S-C1503"
    Private Const QaidColumnsValuePrefixV2 As String = "v2:"
    Private _columnPlan As VelratoReportColumnPlan
    Private _qaidMultiCurrencyCompany As Integer
    Private _qaidPrefsNeedMigration As Boolean
    Private _qaidSubLedgerApplied As Boolean
    Private _qaidSubLedgerSaved As Dictionary(Of String, Integer)
    Private _qaidSubLedgerNameWidth As Integer
    Private _qaidSubLedgerProjectWidth As Integer
    Private _qaidQuickSearchSeed As String
    ''' <summary>
    ''' Public event typed by ReminderReadAcknowledgedEventHandler; raising it with RaiseEvent when
    ''' nothing has subscribed does nothing.
    ''' </summary>
    Public Event ReminderReadAcknowledged As ReminderReadAcknowledgedEventHandler
    Private _qaidReminderReadRecorded As Boolean
    Private _qaidCopyBusy As Boolean
    Private _qaidCopyUnknown As Boolean
    Private _qaidCopyPending As SilaQaidBatchCommitResult
    Private _qaidCopyPendingSource As String
    Private _qaidCopyExpected As SilaQaidBatchCommitResult
    Private _qaidCopyPublication As Action
    ''' <summary>
    ''' A Nullable Boolean has three states (no value, True and False), so it can show that no
    ''' choice has been made yet.
    ''' </summary>
    Private _qaidOpeningStartMode As Nullable(Of Boolean)
    Private _qaidOpeningSource As String
    Private _qaidOpeningSnapshot As DataSet
    Private _qaidOpeningLines As List(Of VelratoQaidLineDraft)
    Private _qaidOpeningRequest As SilaQaidFirstLineCommitRequest
    Private _qaidOpeningCurrencyMode As Boolean
    Private _qaidOpeningDefaultCurrency As Long
    Private _qaidOpeningDefaultCost As Long
    Private _qaidCashSettlement As SilaCashSettlementProposal
    Private _qaidCashSettlementSource As String
    ''' <summary>
    ''' Created with New at declaration, so each form instance gets its own QaidHeaderIdentity and
    ''' the field is not Nothing unless it is reassigned.
    ''' </summary>
    Private _qaidHeaderIdentity As New QaidHeaderIdentity
    Private _qaidStoredHeader As DataTable
    Private _qaidOpeningControls As DataTable
    Private _qaidHeaderSource As String
    Private _qaidLoadedAccessMode As VelratoQaidDocumentAccessMode
    Private _qaidSettlementBaseCurrency As Long
    Private _qaidSettlementSource As String
    Private _qaidSettlementRequest As SilaQaidFirstLineCommitRequest
    Private _qaidSettlementFirst As VelratoQaidLineDraft
    Private _qaidSettlementOffset As VelratoQaidLineDraft
    Private _qaidSettlementForeign As Decimal
    Private _qaidSettlementBase As Decimal
    Private _qaidSettlementTarget As Decimal
    Private _qaidRevaluationKnown As SilaQaidBatchCommitResult
    Private _qaidRevaluationSource As String
    Private _qaidRevaluationUnknown As Boolean
    Private _qaidRevaluationCompletion As Action
    ''' <summary>
    ''' Maps Long keys to Decimal values and is Nothing until a dictionary is assigned.
    ''' </summary>
    Private _qaidRevaluationRates As Dictionary(Of Long, Decimal)
    Private _qaidRevaluationBalances As DataTable
    Private _qaidKnownSaveNeedsReload As Boolean
    Private _qaidUnknownSaveNeedsReload As Boolean
    ''' <summary>
    ''' ReadOnly and built at declaration, so the field points at this one dictionary for the life
    ''' of the form; the reference cannot be replaced after construction, but entries can still be
    ''' added, changed or cleared.
    ''' </summary>
    Private ReadOnly _qaidLegacyOpenings As New Dictionary(Of Long, VelratoQaidLineDraft)()
    Private _qaidLegacyOpeningSource As String
    ''' <summary>
    ''' These two fields start at 0 and False.
    ''' </summary>
    Private _qaidDoneMemoQaidID As Long
    Private _qaidDoneMemoValue As Boolean

End Class
