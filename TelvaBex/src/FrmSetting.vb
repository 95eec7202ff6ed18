' Declares the designer-generated state of a DevExpress settings form: its header, command
' buttons, hospital-tab editors and display-decimals spinners. Alongside these sit private flags,
' cached identifiers and constant column names and note texts. No methods are declared here, so
' every field starts at its language default (False, 0 or Nothing) until other code assigns it.
Imports TelvaBex.Hospital
Imports TelvaBex.Hospital.HospitalResources
Imports TelvaBex.Operations.Diagnosis
Imports TelvaBex.Operations.Imaging
Imports TelvaBex.Operations.Nursing
Imports TelvaBex.Operations.Treatment
Imports System.Data.SqlClient
Imports System.Management
Imports System.Threading
Imports DevExpress.XtraEditors.Controls

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmSetting
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Reference-type field, so it holds Nothing until a snapshot is assigned.
    ''' </summary>
    Private _numberFormatSnapshot As VelratoNumberFormat.Snapshot
    Private _numberFormatLoading As Boolean
    Private _numberFormatBlocked As Boolean
    Private _MarbleSettingsLoading As Boolean
    Private _MarbleAccountsNoticePending As Boolean

    ''' <summary>
    ''' These three Booleans start False, as do all the other flags in this class.
    ''' </summary>
    Private _offlineSavedOn As Boolean
    Private _offlineAcknowledged As Boolean
    Private _offlineSilent As Boolean

    ''' <summary>
    ''' The column name is kept as a constant so that every place referring to it uses the same
    ''' string.
    ''' </summary>
    Private Const OfflineSwitchColumn As String = "UseDesktopOffline"
    Private Const CloudMailboxColumn As String = "UseCloudMailbox"

    Private _cloudMailboxReady As Boolean
    ''' <summary>
    ''' Both Long identifiers start at 0 until assigned.
    ''' </summary>
    Private hospitalPharmacySheetId As Long
    Private hospitalAdmissionFeeItemId As Long
    Private hospitalMedicationReady As Boolean
    ''' <summary>
    ''' Arabic note saying that both settings are off by default, and that turning either off
    ''' restores the earlier behaviour without deleting invoices or tables already created.
    ''' </summary>
    Private Const HospitalDefaultNote As String = "الإعدادان مطفآن افتراضيًا؛ إطفاء أيٍّ منهما يعيد السلوك السابق ولا يحذف فواتير أو جداول أُنشئت."

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring controls WithEvents lets Handles clauses attach handlers, and assigning a new
    ''' instance to the field moves those handlers onto the new control.
    ''' </summary>
    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents ScopeGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar
    Friend WithEvents Commands As TableLayoutPanel
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_save As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_stop_prog As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_message As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnHospitalBootstrap As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents XtraTabPageHospital As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents HospitalInpatientGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents HospitalAutoRoomInvoiceToggle As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents HospitalStructuredPrescriptionToggle As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents HospitalNoteLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HospitalPharmacyGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents HospitalPharmacySheetLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HospitalPharmacySheetName As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents HospitalOverdueLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HospitalOverdueMinutesSpin As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents HospitalCatalogLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HospitalCatalogStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HospitalAdmissionFeeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents HospitalAdmissionFeeName As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents BtnHospitalPharmacyCatalog As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents txt_msg As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents GroupInVisibleField As DevExpress.XtraEditors.GroupControl
    Friend WithEvents CardMasrofNisba As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ProgLogOut As DevExpress.XtraEditors.LabelControl
    Friend WithEvents VerNumber As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl15 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SendDiagnosticsToSila As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents DisplayDecimalsCost As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents DisplayDecimalsPrice As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents DisplayDecimalsRate As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents DisplayDecimalsPercent As DevExpress.XtraEditors.SpinEdit

    Private _statusSettingsGroupKnown As Boolean
    ''' <summary>
    ''' A Decimal defaults to 0, so this value alone cannot show whether a group number was ever
    ''' set; the paired Known flag records that.
    ''' </summary>
    Private _statusSettingsGroupNo As Decimal
    Private _statusSettingsScopePending As Boolean
    Private _statusSettingsScopeStored As Boolean

    ''' <summary>
    ''' Public field, so code outside the form can read or replace the string; it is Nothing until
    ''' set.
    ''' </summary>
    Public str_connection_config As String

    ''' <summary>
    ''' Holds Nothing until a row is assigned.
    ''' </summary>
    Private _hospitalGlobalRow As DataRow

    ' Columns present in PROG_SETTING across schema variants.
    Private _progSettingColumns As HashSet(Of String)

    Private Const ProjectBudgetAlertColumn As String = "ProjectBudgetAlertMode"
    Private _dimensionsNoteBase As String

    Private _orderWorkflowSavedOn As Boolean
    Private _orderWorkOrderAllowed As Boolean
    Private _orderWorkOrderSavedOn As Boolean
    ''' <summary>
    ''' Arabic note saying the setting covers the whole company, that books join the cycle from
    ''' «Books», and that their permissions come from «Permissions».
    ''' </summary>
    Private Const OrderWorkflowDefaultNote As String = "للشركة كلها. الدفاتر تدخل الدورة من «الدفاتر»، وصلاحياتها من «الصلاحيات»."
    ''' <summary>
    ''' Arabic note asking the user to turn on «Enable order cycle» first, so that «Work order for
    ''' every sales order» can work.
    ''' </summary>
    Private Const OrderWorkOrderNeedsCycleNote As String = "شغّل «تفعيل دورة الأوامر» أولًا ليعمل «أمر عمل لكل أمر بيع»."

    Private _ActivityChoiceSyncing As Boolean

    ''' <summary>
    ''' Dim at class level declares a Private field, so this works the same as the Private
    ''' declarations around it.
    ''' </summary>
    Dim storeSettingsAdded As Boolean
    ''' <summary>
    ''' Nullable Boolean with three states: Nothing means not yet determined, while True and False
    ''' hold a cached answer.
    ''' </summary>
    Dim storeTabAllowedCached As Boolean?
    ''' <summary>
    ''' Holds Nothing until a tab instance is assigned.
    ''' </summary>
    Private _silaWebSettingsTab As SilaWebTab
End Class
