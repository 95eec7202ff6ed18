' Declares the fields of a DevExpress search form partial class: grid columns, bar buttons and
' table layout panels, plus per-instance state for item filters, cancellation, image loading and
' restoring grid focus, and two Shared string-keyed dictionaries used by every instance of the
' form, each declared beside a lock object.
Imports System.Collections.Generic
Imports System
Imports Newtonsoft.Json
Imports System.Data
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmSearchItem
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents colDefultItemBarcode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BarShowItemArsheef As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents colItemLastSarShra As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BarBarcodeCreator As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents colItemSarJJ As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCurrName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SearchHeaderLayout As TableLayoutPanel
    Friend WithEvents SearchActionsLayout As TableLayoutPanel
    Friend WithEvents SearchStoreLayout As TableLayoutPanel

    Private Shared ReadOnly SearchLookupCacheLock As New Object()
    ''' <summary>
    ''' Shared, so one cache lives beyond any single form; Ordinal keys match case-sensitively by
    ''' exact characters, and a Dictionary needs outside locking when more than one thread touches
    ''' it.
    ''' </summary>
    Private Shared ReadOnly SearchLookupCache As New Dictionary(Of String, DataTable)(StringComparer.Ordinal)
    Private Shared ReadOnly RememberedStates As New Dictionary(Of String, RememberedSearchState)(StringComparer.Ordinal)
    Private Shared ReadOnly RememberedStatesLock As New Object()
    Private _stockLookupScope As SilaInventoryStockLookup
    Private _stockLookupDialog As FrmSearch
    ''' <summary>
    ''' Long? keeps Nothing apart from 0, so an unset ID and an ID of 0 stay distinct states.
    ''' </summary>
    Private _selectedItemCategoryID As Long?
    Private _selectedItemFilterGroupID As Long?
    Private _selectedItemFilterClassificationID As Long?
    Private _itemFilterController As SilaItemFilterDimensionFilterController
    ''' <summary>
    ''' Starts as Nothing; a CancellationTokenSource is IDisposable and holds its resources until it
    ''' is disposed.
    ''' </summary>
    Private _fillGridCTS As Threading.CancellationTokenSource
    Private ApplyingMedicalPricePrivacy As Boolean


    Private _itemFilterLoadCTS As Threading.CancellationTokenSource
    Private _itemFilterSelectionCTS As Threading.CancellationTokenSource
    Private _tblItemColumnNames As HashSet(Of String)
    Private _itemColumnWarmupTask As Task
    Private Const LargeSearchGridRowAutoHeightLimit As Integer = 200
    ''' <summary>
    ''' Given in milliseconds, so 300 is 0.3 seconds.
    ''' </summary>
    Private Const SearchTypingDelayMilliseconds As Integer = 300
    Private _itemImageViewLoader As VelratoItemImageViewLoader
    Private _itemImageAdjustQueued As Boolean
    Private _restoreFocusItemID As Long
    Private _restoreTopRowIndex As Integer
    Private _restoreFocusGrid As Boolean
    Private _pendingGridState As RememberedSearchState
    Private _openRestorePending As Boolean
    Private _keepFocusOnNextBind As Boolean
    Private _callerItemScopePreset As Boolean
    Private _lastReopenRequestSignature As String
    Private _reopenRowsCurrent As Boolean
End Class
