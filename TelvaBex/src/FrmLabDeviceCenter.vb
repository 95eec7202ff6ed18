' Declares the constants, state fields and designer controls of a DevExpress XtraForm partial
' class that works with clinics, instruments, codes and an inbox. Three two-letter family codes
' and a raw preview size are fixed as constants. Plain fields hold the session state: a connection
' string, selected clinic, instrument and item IDs, two DataTables, flags and per-area version
' counters. Friend WithEvents fields hold the timers, selectors, tab pages, groups and buttons, so
' event handlers can bind to them with Handles clauses.
Imports DevExpress.XtraEditors
Imports System.Data
Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports System.Threading
Imports System.Web.Script.Serialization
Imports DevExpress.XtraGrid.Views.Grid

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmLabDeviceCenter
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' The family codes are shared by the whole class as constant strings, so every use compares
    ''' against the same spelling.
    ''' </summary>
    Private Const FamilyBc As String = "BC"
    Private Const FamilyBs As String = "BS"
    Private Const FamilyCl As String = "CL"
    Private Const RawPreviewChars As Integer = 20000

    ''' <summary>
    ''' The Long IDs start at zero, and the Boolean flags start at False until code assigns them.
    ''' </summary>
    Private _ConnectionString As String
    Private _ClinicID As Long
    Private _InstrumentID As Long
    Private _OpenCodes As Boolean
    Private _InitialItemID As Long
    Private loading As Boolean
    ''' <summary>
    ''' Both DataTables are Nothing until assigned, so any code that reads them must run after they
    ''' are loaded.
    ''' </summary>
    Private instruments As DataTable
    Private codes As DataTable
    Private canConfigure As Boolean
    Private reprocessing As Boolean
    ''' <summary>
    ''' These lists start as Nothing, not as empty lists, until they are created.
    ''' </summary>
    Private addresses As List(Of String)
    Private serviceLinesLoading As Boolean
    Private rawMessageId As Long
    Private wantedSplit As Integer
    Private splitMoved As Boolean
    Private applyingSplit As Boolean
    ''' <summary>
    ''' There are five Integer counters, one each for instruments, codes, inbox, detail and raw
    ''' data, and each starts at zero.
    ''' </summary>
    Private instrumentsVersion As Integer
    Private codesVersion As Integer
    Private inboxVersion As Integer
    Private detailVersion As Integer
    Private rawVersion As Integer
    Private refreshMissed As Boolean
    Private instrumentsClinic As Long
    Private initialItemFieldIds As List(Of Long)
    Private initialItemResolved As Boolean
    Private writes As Integer

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each timer is declared WithEvents so that Handles clauses can attach to its Tick event.
    ''' </summary>
    Friend WithEvents RefreshTimer As System.Windows.Forms.Timer
    Friend WithEvents DetailTimer As System.Windows.Forms.Timer
    Friend WithEvents StatusTimer As System.Windows.Forms.Timer
    Friend WithEvents ContextBar As TableLayoutPanel
    Friend WithEvents ClinicSelector As LookUpEdit
    Friend WithEvents InstrumentSelector As LookUpEdit
    Friend WithEvents FamilyLabel As LabelControl
    Friend WithEvents BtnNewInstrument As SimpleButton
    Friend WithEvents ListenerLabel As LabelControl
    Friend WithEvents Tabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents ConnectionPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents CodePage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents InboxPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ConnectionHost As TableLayoutPanel
    Friend WithEvents SettingsPanel As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents InfoHost As Panel
    Friend WithEvents NewDeviceGroup As GroupControl
    Friend WithEvents NewDeviceLayout As TableLayoutPanel
    Friend WithEvents NewDeviceHint As LabelControl
    Friend WithEvents NewDeviceNameLabel As LabelControl
    Friend WithEvents NewDeviceName As TextEdit
    Friend WithEvents NewDeviceModelLabel As LabelControl
    Friend WithEvents NewDeviceModel As TextEdit
    Friend WithEvents NewDeviceSerialLabel As LabelControl
    Friend WithEvents NewDeviceSerial As TextEdit
    Friend WithEvents NewDeviceButtons As FlowLayoutPanel
    Friend WithEvents BtnAddInstrument As SimpleButton
    Friend WithEvents BtnCancelInstrument As SimpleButton
    Friend WithEvents ConnectionGroup As GroupControl
    Friend WithEvents ConnectionLayout As TableLayoutPanel
    Friend WithEvents BtnFullRaw As SimpleButton
    Friend WithEvents StatusLabel As LabelControl
    Friend WithEvents HeaderLabel As LabelControl
    Friend WithEvents DescriptionLabel As LabelControl
    Friend WithEvents Commands As TableLayoutPanel
    Friend WithEvents BtnGuide As SimpleButton
    Friend WithEvents BtnRefresh As SimpleButton

End Class
