' Declares the Designer-generated half of a DevExpress XtraForm: its child controls, the state
' fields shared with the other partial parts of the class, a constructor and a Dispose override.
' Field initializers run first. The constructor then calls InitializeComponent, which must build
' the controls before any code uses these WithEvents fields. Dispose releases the components
' container and then defers to the base form.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmCurrencyEsal
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring the controls WithEvents lets Handles clauses elsewhere in the class bind to them.
    ''' Assigning a new control to one of these fields moves those handlers to it.
    ''' </summary>
    Friend WithEvents LabelControl17 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SumCurrCost_ma As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EsalAlQema_ma As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl18 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CurrEsalAlQema_ma As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl19 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CurrSarf_ma As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblCurrSarf_ma As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CurrID_ma As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CurrName_ma As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TreeMelsavel_da As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeMelsavel_ma As DevExpress.XtraEditors.TextEdit
    Friend WithEvents IsReEnterQema_ma As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents GroupCustomer As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BtnKashfHesab_Customer As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TreeID_Customer As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl28 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeName_Customer As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SaveStatus As SilaSaveStatusBar
    Friend WithEvents ClassificationEditor As VelratoDocumentClassificationEditor

    Private _referenceRefused As Boolean
    Private _currencyPrintBusy As Boolean
    Private _currencyBalanceVersion As Long
    Private _currencyBalanceQueued As Boolean
    Private _currencyBalanceHooksAttached As Boolean
    Private _currencyBalanceContext As String = ""
    Private _currencyBalanceMa As SilaScopedAccountBalanceResult
    Private _currencyBalanceDa As SilaScopedAccountBalanceResult
    Private _numberBalanceDa As System.IDisposable
    Private _numberBalanceMa As System.IDisposable

    Dim SelectedSheetName As Object = ""
    Private _sheetBranchId As Long = 0
    Dim SelectedTblEsalNo As Object = ""
    ''' <summary>
    ''' A class-level Dim is Private. Without an As clause this field is typed Object rather than
    ''' inferred as Boolean, because type inference does not apply to fields, so it holds a boxed
    ''' False.
    ''' </summary>
    Dim SkipSetCurrSarf = False

    ''' <summary>
    ''' These Long fields start at 0 until something assigns them.
    ''' </summary>
    Dim Sheet_EsalCurrID As Long
    Dim Sheet_EsalTreeCostID_ma As Long
    Dim Sheet_EsalTreeCostID_da As Long
    Dim Sheet_EsalTreeID_ma As Long
    Dim Sheet_EsalTreeID_da As Long
    ''' <summary>
    ''' Each search form is created when this form is constructed, before InitializeComponent runs,
    ''' so each of the three sides keeps its own separate instance.
    ''' </summary>
    Dim TempFrmSearchTree_da As New FrmSearchTree
    Dim TempFrmSearchTree_ma As New FrmSearchTree
    Dim TempFrmSearchTree_Customer As New FrmSearchTree
    ' بوابة الحفظ السريع متعدد المستندات لهذا النموذج (R0).
    Private _fastSaveGate As TelvaBex.SilaFastSaveGate
    ' سبب فتح البوابة على جدول مسوّدات النموذج القديم (للتشخيص فقط).
    Private _fastSaveFallbackReason As String
    ' شريحة شريط حالة الحفظ الخفيفة المحجوزة لعملية الإيصال الحالية.
    Private _fastSaveStatusOperation As TelvaBex.SilaSaveStatusOperation

    Private _pendingPartyMa As PendingPartySide
    Private _pendingPartyDa As PendingPartySide

    Private _receiptEditSaved As Boolean
    Private _chargeTab As DevExpress.XtraTab.XtraTabControl
    Private _pageEsal As DevExpress.XtraTab.XtraTabPage
    Private _pageCharges As DevExpress.XtraTab.XtraTabPage
    Private _chargeSummaryLabel As DevExpress.XtraEditors.LabelControl
    Private _chargeGrid As SilaCurrencyChargeGridUi
    Private _pendingChargeLines As List(Of SilaCurrencyEsalChargeLine)
    Private _chargeLoadedCount As Integer
    ''' <summary>
    ''' This list starts out empty, unlike _pendingChargeLines, which stays Nothing until it is
    ''' assigned.
    ''' </summary>
    Private _chargeLoadedCurrencyIds As New List(Of Long)

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The check is needed because components can be Nothing. The container is disposed only on
        ' an explicit Dispose call, not during finalization.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' This call runs whether or not disposing is True, so the base form always gets to clean
        ' up its own resources.
        MyBase.Dispose(disposing)
    End Sub

End Class
