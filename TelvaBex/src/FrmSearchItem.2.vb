' Holds the per-instance state of a DevExpress search form: two half-second WinForms timers, mode
' flags that callers can set, and strings and counters for tracking grid fill requests. It also
' holds the constructor and the disposal of designer components.
Imports Bunifu
Imports DevExpress.Docs
Imports DevExpress.LookAndFeel
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.Utils.Design
Imports DevExpress.Utils.Text
Imports DevExpress.Xpo.DB.ExpressionMetadata
Imports DevExpress.XtraBars.Docking
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraScheduler.Internal
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Security.Policy
Imports System.Threading
Imports System.Threading.Tasks
Imports MessagingToolkit.QRCode
Imports System.Windows.Forms
Imports TelvaBex.StockRequestDTO
Partial Public Class FrmSearchItem
    Inherits DevExpress.XtraEditors.XtraForm

    Dim _workStoreName As String = String.Empty
    ''' <summary>
    ''' WithEvents lets Tick handlers bind through Handles clauses, and each timer is given a 500 ms
    ''' interval when the form is created.
    ''' </summary>
    Private WithEvents _stockLookupTimer As New System.Windows.Forms.Timer() With {.Interval = 500}
    Private WithEvents _reopenRefreshTimer As New System.Windows.Forms.Timer() With {.Interval = 500}
    Public Property MedicalRequestMode As Boolean = False
    Public Property HideFinancialValues As Boolean = False

    Dim FormLoadOk = False
    Dim _fillGridRequestSignature As String = String.Empty
    Dim _lastAppliedRequestSignature As String = String.Empty
    Dim _pendingAutoSearchSkipSignature As String = String.Empty
    Dim _pendingAutoSearchSkipUtc As DateTime = DateTime.MinValue
    Dim _isFormClosing As Boolean = False
    Dim _itemFilterLookupConnectionString As String = String.Empty
    Dim _itemFilterLookupsLoaded As Boolean = False
    Dim _fillGridRequestVersion As Integer = 0
    ''' <summary>
    ''' The starting value of -1 is below the first request version of 0, so the two counters start
    ''' out unequal.
    ''' </summary>
    Dim _lastSuccessfulFillGridVersion As Integer = -1

    ''' <summary>
    ''' InitializeComponent builds the designer controls and the components container.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit Dispose, not during finalization, and the
        ' base call after this block runs in both cases.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
