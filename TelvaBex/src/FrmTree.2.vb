' Holds the tree form's shared state: two editor items with a preset null text, balance-context
' strings and an actor id, a countries table, sub-ledger controls and a root-level map. It also
' provides the constructor and the disposal override.
Imports System.ComponentModel
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports ExcelDataReader
Imports DevExpress.Utils
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraEditors
Imports DevExpress.Utils.Controls
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Data.Filtering
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports DevExpress.XtraEditors.Mask

Partial Public Class FrmTree
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer

    Private ReadOnly _registerCurrencyEditor As New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit() With {.NullText = "غير متاح", .WordWrap = True}
    Private ReadOnly _chartBalanceEditor As New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit() With {.NullText = "غير متاح"}
    Private _chartScopeIdentity As String = ""
    Private _cardBalanceSource As String = ""
    Private _cardBalanceActor As Long = -1
    Private _cardBalancePermission As String = ""

    Dim countriesTable As New DataTable
    Dim _treeStatusNameText As String = ""
    ''' <summary>
    ''' With no As clause, this field is typed Object and holds a boxed Boolean.
    ''' </summary>
    Dim SkipEvent = False

    Private _subLedgerControls As New List(Of SilaSubLedgerControl)

    ''' <summary>
    ''' ReadOnly fixes only the reference, so entries can still be added or removed.
    ''' </summary>
    Private ReadOnly _treeRootLevels As New Dictionary(Of Long, Long)

    ''' <summary>
    ''' InitializeComponent builds the designer controls, so they exist only after this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        ' components stays Nothing when the designer created no container, so the check prevents a
        ' null dereference.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base dispose runs on both paths, including when disposing is False.
        MyBase.Dispose(disposing)

    End Sub

End Class
