' Declares the designer-generated state of a DevExpress form: a component container, an editor
' whose events can be handled, two field-name constants, counters, a cancellation source, a timer
' and per-instance flags and values.
Imports DevExpress.XtraEditors.Repository
Imports TelvaBex.VelratoAutoSearchProvider
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Views.Grid
Imports ZaldaTor
Imports Newtonsoft.Json
Imports DevExpress.XtraEditors
Imports System.Threading
Imports System.Net.Mail
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet
Imports Telegram.Bot
Imports DevExpress.XtraEditors.Camera.Native
Imports DevExpress.XtraPrinting.Native
Imports Bunifu.Framework.UI
Imports Bunifu.Framework.Lib
Imports DevExpress.XtraRichEdit.Layout
Imports EloamDllDemo
Imports DevExpress.XtraEditors.Notification

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmTree
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because the field is WithEvents, any handler written with Handles on it is attached whenever
    ''' the field is assigned.
    ''' </summary>
    Friend WithEvents ClassificationEditor As VelratoDocumentClassificationEditor

    ''' <summary>
    ''' These are Protected constants, so derived forms share them, and their values are compiled
    ''' into any code that uses them.
    ''' </summary>
    Protected Const ChartBalanceField As String = "__ScopedBalance"
    Protected Const RegisterBalanceTextField As String = "__ScopedBalanceText"
    Private _chartBalanceVersion As Long
    ''' <summary>
    ''' A CancellationTokenSource cancels only once, so each new cancelable operation needs a new
    ''' instance.
    ''' </summary>
    Private _chartBalanceCts As CancellationTokenSource
    Private _currencyBalanceVersion As Long
    ''' <summary>
    ''' The full name is needed because System.Threading, which is imported above, also defines a
    ''' Timer; this one raises Tick on the UI thread.
    ''' </summary>
    Private _chartScopeTimer As System.Windows.Forms.Timer

    ''' <summary>
    ''' Dim at class level makes these fields Private.
    ''' </summary>
    Dim _TempParentTreeID As Long
    Dim _TempTreeName As String
    Dim _TempTreeType As String
    Dim _SavedTreeID As Long
    Dim _ReturnSavedTreeOnSave As Boolean
    ''' <summary>
    ''' licence permission for entry Form
    ''' </summary>
    Dim _EntryLicensePermission As String

    Private _subLedgerEnabled As Boolean
    Private _chartPrintVersion As Long
    Private AccountClassSyncing As Boolean
    Private AccountClassReady As Boolean
    Private storeAccountConnection As String


End Class
