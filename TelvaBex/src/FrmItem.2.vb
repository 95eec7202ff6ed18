' Holds the per-instance state of the item form: its search sub-forms, lookup lists for
' categories, code series and filter groups, Home Assistant connection values with device maps,
' and caches shared by every FrmItem instance. Field initializers run on each construction before
' InitializeComponent, so every new form reads HA_URL and TOKEN from ProgDr and creates its own
' search forms.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Card
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPdfViewer
Imports CalbeRo
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text.Json.Serialization
Imports System.Windows.Forms.ComponentModel.Com2Interop

Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    Public Property TempItemName As String = ""
    Private SkipSearch = False
    Private IsGridEditForm = False
    Private is_Dirty As Boolean = False
    Dim TempFrmSearchItem As New FrmSearchItem
    Private TempFrmSearchTreeItemNisba As New FrmSearchTree
    Private _itemMasterCategories As New List(Of VelratoItemCategoryLookup)
    Private _itemMasterSeries As New List(Of VelratoItemCodeSeriesLookup)
    Private _itemFilterGroups As New List(Of VelratoItemFilterGroupLookup)
    Private _itemFilterClassifications As New List(Of VelratoItemFilterClassificationLookup)
    Private ReadOnly _itemMasterPlusGesture As New FrmItemMasterEmbeddedButtonGesture
    ' ----------------------------- SMART TOUCH HOUSE CONNECTING SYSTEM -----------------------------------------------
    Dim HA_URL = ProgDr("HomeAssistantURL")
    Dim TOKEN = ProgDr("TOKEN")
    Dim DevicesDict As New Dictionary(Of String, String)()
    Dim DeviceStates As New Dictionary(Of String, String)()

    ''' <summary>
    ''' Shared across all instances, and keys that differ only in letter case map to the same
    ''' timestamp entry.
    ''' </summary>
    Private Shared ReadOnly ItemNisbaCutProbeCache As New ConcurrentDictionary(Of String, DateTime)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly MarbleWastePercentProbeCache As New ConcurrentDictionary(Of String, DateTime)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Unlike the caches above, this is a plain HashSet with case-sensitive keys and no built-in
    ''' thread synchronisation. ItemNisbaSchemaLock is the shared object declared beside it.
    ''' </summary>
    Private Shared ReadOnly ItemNisbaSchemaReady As New HashSet(Of String)(StringComparer.Ordinal)
    Private Shared ReadOnly ItemNisbaSchemaLock As New Object()

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Releases designer-created components only on an explicit dispose, not from a finalizer,
        ' then always lets the base form clean up.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
