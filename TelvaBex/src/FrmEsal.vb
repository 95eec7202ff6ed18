' Declares the receipt form FrmEsal's designer controls and the per-instance fields that its other
' partial files share. These fields cover cached branch debit and credit balances with version
' counters, fast-save state, selected and pending parties for the ma and da sides, layout sizes,
' and a set of Long fields named Sheet_. The smart import partial shows one path through this
' state: it writes the last saved receipt number into EsalID and calls EsalID_KeyDown to load that
' voucher. Every field starts at its type default (0, False or Nothing) until other code assigns
' it.
Imports DevExpress.XtraEditors.Repository
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports Newtonsoft.Json
Imports DevExpress.XtraEditors.ButtonsPanelControl
Imports Telegram.Bot.Extensions
Imports DevExpress.XtraTab.ButtonsPanel
Imports DevExpress.XtraReports.UI
Imports DevExpress.ClipboardSource.SpreadsheetML
Imports DevExpress.XtraPrinting
Imports System.Security.Cryptography

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmEsal

    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Controls are declared WithEvents so that methods bound with Handles follow the field.
    ''' Assigning a new control detaches those handlers from the old one and attaches them to the
    ''' new one.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Control fields from here down are Friend, so code in other types of this assembly can reach
    ''' them through a form reference, not just code inside FrmEsal.
    ''' </summary>
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupHospital As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControlEnterNo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EnterNo As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents BtnImageEdit As DevExpress.XtraEditors.Repository.RepositoryItemImageEdit
    Friend WithEvents LblTitel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReceiptBalanceScopeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReceiptPostingAction As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar
    Friend WithEvents GroupInVisibleField As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Del As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ShiftID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveUser As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents QaidID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl13 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnSearchEsal As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DocumentDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ReminderDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ReminderTime As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents ReminderNote As DevExpress.XtraEditors.MemoExEdit
    Friend WithEvents LabelProject As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProjectName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ProjectID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ProjectItemID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelReminderDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelReminderNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' Holds the voucher number. The smart import partial sets its Text and then calls
    ''' EsalID_KeyDown with Nothing for sender and key arguments, so that handler must cope with
    ''' Nothing arguments when called this way.
    ''' </summary>
    Friend WithEvents EsalID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupQema As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CurrEsalAlkhasm As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalNote As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents CurrEsalAlQema As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' These are plain WinForms TableLayoutPanels, not DevExpress layout controls. Their row
    ''' heights come from RowStyles, which take a Single, matching ReceiptHeaderRowHeight.
    ''' </summary>
    Friend WithEvents ReceiptBodyGrid As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ReceiptIdentityHeader As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ReceiptNumberCell As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ReceiptNumberCluster As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReceiptDateCell As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelControl16 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoSafy As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl19 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoNisba As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WelvezoNaqlCityID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnReportDesigner As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents XtraTabPageFatora As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridControl2 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView2 As DevExpress.XtraGrid.Views.Grid.GridView
    ''' <summary>
    ''' Each GridColumn field gives code a direct reference to a column, with no lookup by name as
    ''' Columns.ColumnByName needs.
    ''' </summary>
    Friend WithEvents colFatoraID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTalabyaID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFatoraTotal As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents COLFatoraAlkhasm As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFatoraAlsafy As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUserID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colUserName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFatoraNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentWait As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colFatoraType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeName_Mandob As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colShippingComName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnSearchFatora As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents colIDNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ClassificationEditor As VelratoDocumentClassificationEditor

#Region "Variables"

    Private _referenceRefused As Boolean
    ''' <summary>
    ''' Debit and credit each keep their own result field and their own version counter, so one side
    ''' can be replaced without touching the other.
    ''' </summary>
    Private _branchDebitBalance As SilaScopedAccountBalanceResult
    Private _branchCreditBalance As SilaScopedAccountBalanceResult
    ''' <summary>
    ''' Both counters start at 0 for every new form instance, as does _receiptCurrenciesVersion
    ''' below.
    ''' </summary>
    Private _branchDebitBalanceVersion As Long
    Private _branchCreditBalanceVersion As Long
    ''' <summary>
    ''' Starts False on each new form, so anything gated on it runs at least once per instance.
    ''' </summary>
    Private _receiptBalanceHooksAttached As Boolean
    Private _receiptCurrenciesVersion As Long
    ''' <summary>
    ''' Typed only as IDisposable, so without a cast the form can do nothing with it but dispose it.
    ''' </summary>
    Private _receiptNumberDisplay As System.IDisposable


    ''' <summary>
    ''' Dim at class level declares Private fields, like the explicit Private declarations around
    ''' them. The fields come in ma/da pairs, plus a second pair with a 2 suffix and one driver
    ''' field, and all are 0 until assigned.
    ''' </summary>
    Dim Sheet_EsalCurrID As Long
    Dim Sheet_EsalTreeCostID_ma As Long
    Dim Sheet_EsalTreeCostID_da As Long
    Dim Sheet_EsalTreeID_ma As Long
    Dim Sheet_EsalTreeID_da As Long
    Dim Sheet_EsalTreeID_ma2 As Long
    Dim Sheet_EsalTreeID_da2 As Long
    Dim Sheet_ChEsalSarfDriver As Long


    ''' <summary>
    ''' Starts as Nothing, so code that uses the gate must run after it is assigned.
    ''' </summary>
    Private _fastSaveGate As SilaFastSaveGate
    Private _receiptFastSaveStatusOperation As SilaSaveStatusOperation
    ''' <summary>
    ''' A String field starts as Nothing, not an empty string, so a check must handle both if it
    ''' tests whether a reason was recorded.
    ''' </summary>
    Private _fastSaveFallbackReason As String
    ''' <summary>
    ''' PendingPartySide carries PartyID, ControlTreeID and Name, as FrmEsalHajez fills it from a
    ''' sub-ledger picker. This form keeps a selected and a pending value for each of the ma and da
    ''' sides.
    ''' </summary>
    Private _selectedReceiptPartyMa As PendingPartySide
    Private _selectedReceiptPartyDa As PendingPartySide
    Private _receiptBaseHeightMa As Integer
    Private _receiptBaseHeightDa As Integer
    ''' <summary>
    ''' Nothing means no party is pending on that side. Setting a side back to Nothing discards its
    ''' pending choice.
    ''' </summary>
    Private _pendingPartyMa As PendingPartySide
    Private _pendingPartyDa As PendingPartySide
    ''' <summary>
    ''' A constant is shared by every instance and fixed at compile time. Single matches the height
    ''' type a TableLayoutPanel row style takes.
    ''' </summary>
    Private Const ReceiptHeaderRowHeight As Single = 26
    Private _enterChain As SilaEnterChain
    ''' <summary>
    ''' These Integer sizes start at 0, so reading them before they are recorded yields 0 rather
    ''' than a real height.
    ''' </summary>
    Private _receiptBaseMinHeight As Integer
    Private _receiptGrownBy As Integer
    Private _receiptRowsSyncing As Boolean

    ''' <summary>
    ''' Friend, so other types in this assembly can read and set it. Rectangle is a value type, so
    ''' reading it into a local or through a property yields a copy. It stays Rectangle.Empty until
    ''' assigned.
    ''' </summary>
    Friend _receiptWorkArea As Rectangle
    ''' <summary>
    ''' Both flags start False and are per instance, so a new FrmEsal never inherits them from an
    ''' earlier one.
    ''' </summary>
    Private _forceBookPicker As Boolean
    Private _receiptEditSaved As Boolean

#End Region

End Class
