' Declares only the fields and constants of a DevExpress form: flags and keys for its order,
' quick-service and room-charge modes, the selected patient and document keys, settlement amounts
' and several lookup caches. Each field starts at its .NET default, such as False, 0 or Nothing,
' unless it has an initializer.
Imports System.Data.SqlClient
Imports System.Threading
Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraBars
Imports System.Web
Imports DevExpress.XtraReports.UI
Imports System.Windows.Forms
Imports ZaldaTor
Imports DevExpress.XtraPrinting.BarCode

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmSickFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private pendingCommittedNotification As MedicalInvoiceCommittedEventArgs
    Private ApplyingMedicalPrivacy As Boolean
    Private LastQaidSaveSucceeded As Boolean
    Private MedicalSaveScope As MedicalInvoiceSaveScope
    Private ReservedMedicalInvoice As Long
    Private MedicalDeletionRecoveryMode As Boolean
    Private orderMode As Boolean
    Private orderInitialized As Boolean
    Private orderContextReady As Boolean
    Private applyingOrderPresentation As Boolean
    Private closingOrderSave As Boolean
    Private orderBaseline As String
    Private orderPeriod As String

    Friend WithEvents OrderHeaderPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents OrderCommandsPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents OrderPatientLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents OrderContextLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnOrderServices As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOrderSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOrderMaterial As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OrderGuidance As DevExpress.XtraEditors.LabelControl

    Private quickServiceItemId As Long
    Private quickServiceClinic As Long
    Private quickServiceBinding As Boolean
    Private quickServiceIsLab As Boolean
    Friend WithEvents QuickServicePanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents QuickServiceCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents QuickServiceLookup As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents QuickServiceTip As DevExpress.XtraEditors.LabelControl
    Friend WithEvents QuickServiceWindow As DevExpress.XtraEditors.SimpleButton

    Private roomChargeMode As Boolean
    Private roomChargeInitialized As Boolean
    Private roomChargeContextReady As Boolean
    Private roomChargeAdmission As AdmissionInfo
    Private roomChargeAttached As DataTable
    Private roomChargeFeeItem As Long

    Private components As System.ComponentModel.IContainer

    Friend WithEvents StateVerifiedLock As DevExpress.XtraEditors.SimpleButton

    ''' <summary>
    ''' Keys are Long values.
    ''' </summary>
    Dim HospitalEiadaStoreCache As New Dictionary(Of Long, Long)
    ''' <summary>
    ''' Keyed by Long like the cache above it. Neither dictionary is Shared, so each form instance
    ''' starts with its own empty copy and nothing cached carries over to another open form.
    ''' </summary>
    Dim HospitalItemStockAffectingCache As New Dictionary(Of Long, Boolean)

    ''' <summary>
    ''' Int64 fields default to 0, so a zero here and in the keys below stands for "not yet set"
    ''' until code assigns them.
    ''' </summary>
    Dim _Frm_load As Int64

    Dim _SelectedSickNo As Int64
    Dim _FatNo As Int64
    Dim _DocumentType_Sheet As Object
    Dim _SelectedEnterNo As Int64
    Dim _SelectedSourceEncounterID As Int64
    Dim _FatType As String
    Dim _SelectedEiadaTypeNo As Int64
    Dim _SelectedEiadaNo As Int64
    Dim _SelectedDocNo As Int64
    Dim _SelectedEiadaTypeName As String
    Dim _SelectedEiadaName As String
    Dim _SelectedDocName As String
    Dim _RoomId As Long
    Dim _RoomKmia As Long
    Dim _RoomPriceOverride As Decimal
    Dim _serviceNumberGrid As IDisposable

    ''' <summary>The books' document type: 22, the service invoice's, unless a caller sets another.</summary>
    Public FormType_Number As Int64 = 22
    Private SelectedSheetName As String
    Dim khedmaDt As DataTable
    ''' <summary>
    ''' In VB a shared As clause types every name in the list, so both flags are Boolean and start
    ''' False.
    ''' </summary>
    Dim Skip_Event, InvoiceSaveInProgress As Boolean
    Dim Skip_Checked As Boolean
    ' Hot caches for master data used inside hospital grid lookups.
    Private ReadOnly HospitalScalarCache As New Dictionary(Of String, String)(StringComparer.Ordinal)
    ''' <summary>
    ''' Ordinal comparison makes keys case-sensitive, so "Abc" and "abc" are separate entries.
    ''' ReadOnly fixes only the dictionary reference, and the dictionary's contents can still be
    ''' added to or cleared.
    ''' </summary>
    Private ReadOnly HospitalTableCache As New Dictionary(Of String, DataTable)(StringComparer.Ordinal)
    Private ReadOnly HospitalMasterScalarCache As New Dictionary(Of String, String)(StringComparer.Ordinal)
    Private ReadOnly HospitalMasterTableCache As New Dictionary(Of String, DataTable)(StringComparer.Ordinal)
    ''' <summary>
    ''' Each name has its own As clause, so IsDoctor is Object and starts as Nothing rather than
    ''' False.
    ''' </summary>
    Dim Is_Visit_Esal As Boolean, IsDoctor As Object
    ''' <summary>
    ''' The three pay-method codes are Public constants, so other code can compare against the names
    ''' instead of raw integers 0, 1 and 2.
    ''' </summary>
    Public Const HospitalPayMethodCash As Integer = 0
    Public Const HospitalPayMethodDeferred As Integer = 1
    Public Const HospitalPayMethodLegacyCard As Integer = 2
    ''' <summary>
    ''' Both amounts are Decimal and start at 0, which suits exact currency sums without binary
    ''' rounding.
    ''' </summary>
    Dim HospitalSettlementCashAmount, HospitalSettlementCardAmount As Decimal
    Dim HospitalSettlementCardTreeID As Long
    Dim HospitalSettlementApplied As Boolean
    Dim HospitalFinancialLockMarker As SimpleButton
    Dim HospitalFinancialLockBlocksEditing As Boolean
    Dim PrintInvoiceAsSummary As Boolean
    ''' <summary>
    ''' Shared, so one table is held for every instance of the form, and it stays Nothing until some
    ''' code assigns it.
    ''' </summary>
    Private Shared EmptyKhedmaSchema As DataTable
End Class
