' Declares the designer-side half of a workspace home user control, and that half holds mostly
' state and no logic. Its disposal releases designer components before the base control's cleanup.
' It declares string keys for modules and events that other code can handle through Handles or
' AddHandler. Its fields hold the grid controls for the "My Day" list and state for module and
' shortcut lists, layout, a search timer, theming, collapsible sections and time-limited "My Day"
' data. Every part of this partial class shares these fields.
Imports System.ComponentModel
Imports System.Threading
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Tile
Imports DevExpress.XtraGrid.Views.Tile.ViewInfo

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class UcSilaWorkspaceHome
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Container components are disposed only on an explicit Dispose call, when disposing is
        ' True, and only if the container was created; a finalizer call skips them.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base class is disposed on every path, including when components is Nothing.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' These two images are plain fields without WithEvents, so no Handles clause can attach to
    ''' them.
    ''' </summary>
    Friend workspaceLogoLight As DevExpress.Utils.Svg.SvgImage
    Friend workspaceLogoDark As DevExpress.Utils.Svg.SvgImage
    Friend WithEvents btnMyDayFold As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lblMyDayEmpty As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlMyDayHandle As DevExpress.XtraEditors.PanelControl
    Friend WithEvents btnMyDayHandle As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' The view gvMyDay and the three columns below belong to this grid; the two repository items
    ''' are editor templates that a column can use through its ColumnEdit property.
    ''' </summary>
    Friend WithEvents gcMyDay As DevExpress.XtraGrid.GridControl
    Friend WithEvents gvMyDay As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents myDayPictureEdit As DevExpress.XtraEditors.Repository.RepositoryItemPictureEdit
    Friend WithEvents myDayCaptionEdit As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend WithEvents colMyDayIcon As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMyDayCaption As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colMyDayCount As DevExpress.XtraGrid.Columns.GridColumn

    ''' <summary>
    ''' Modules are identified by these plain strings, and more than one name can map to the same
    ''' string.
    ''' </summary>
    Public Const ModuleSales As String = "Sales"
    Public Const ModulePurchases As String = "Purchases"
    Public Const ModuleStockDocuments As String = "StockDocuments"
    Public Const ModuleInventory As String = "Inventory"
    Public Const ModuleCollections As String = "Collections"
    Public Const ModulePayments As String = "Payments"
    Public Const ModuleSettlements As String = "Settlements"
    Public Const ModuleForeignCurrency As String = "ForeignCurrency"
    ''' <summary>
    ''' ModuleReceipts has the same value as ModuleCollections, so a string comparison cannot tell
    ''' the two apart.
    ''' </summary>
    Public Const ModuleReceipts As String = "Collections"
    Public Const ModuleAccountCards As String = "AccountCards"
    Public Const ModuleAccounting As String = "Accounting"
    Public Const ModuleManufacturing As String = "Manufacturing"
    Public Const ModuleRooms As String = "Rooms"
    Public Const ModuleHospitalManagement As String = "HospitalManagement"
    Public Const ModuleHospitalMovement As String = "HospitalMovement"
    Public Const ModuleHospitalReception As String = "HospitalReception"
    Public Const ModuleHospitalClinics As String = "HospitalClinics"
    Public Const ModuleHospitalInpatient As String = "HospitalInpatient"
    ''' <summary>
    ''' ModuleHospital has the same value as ModuleHospitalManagement, so either constant selects
    ''' the same key.
    ''' </summary>
    Public Const ModuleHospital As String = "HospitalManagement"
    Public Const ModuleFixedAssets As String = "FixedAssets"
    Public Const ModuleProjects As String = "Projects"
    Public Const ModuleBranches As String = "Branches"
    Public Const ModulePayroll As String = "Payroll"
    Public Const ModuleSecurity As String = "Security"
    Public Const ModuleTools As String = "Tools"
    Public Const ModuleSettings As String = "Settings"
    Public Event ModuleRequested As ModuleRequestedEventHandler
    Public Event ModuleDefinitionRequested As ModuleDefinitionRequestedEventHandler
    Public Event PurchasesRequested As PurchasesRequestedEventHandler
    Public Event ReceiptsRequested As ReceiptsRequestedEventHandler
    Public Event CommandRequested As CommandRequestedEventHandler
    Public Event UtilityRequested As UtilityRequestedEventHandler
    Public Event ShortcutRequested As ShortcutRequestedEventHandler
    Public Event ShortcutRemoveRequested As ShortcutRemoveRequestedEventHandler
    Public Event ShortcutOrderChanged As ShortcutOrderChangedEventHandler
    Public Event WarningRequested As WarningRequestedEventHandler
    Public Event NotificationRequested As NotificationRequestedEventHandler
    Public Event AssistantRequested As AssistantRequestedEventHandler
    Public Event SectionCollapseChanged As SectionCollapseChangedEventHandler
    Public Event MyDayItemRequested As MyDayItemRequestedEventHandler
    ''' <summary>
    ''' ReadOnly fixes only the list references; items can still be added, removed or cleared.
    ''' </summary>
    Private ReadOnly _allModules As New List(Of VelratoWorkspaceModuleDefinition)()
    Private ReadOnly _modules As New List(Of VelratoWorkspaceModuleDefinition)()
    Private ReadOnly _personalShortcuts As New List(Of SilaWorkspaceShortcutDefinition)()
    ''' <summary>
    ''' Width limit for the apps surface, kept next to the fixed height used for the shortcut
    ''' surface.
    ''' </summary>
    Private Const AppsSurfaceMaximumWidth As Integer = 1180
    Private Const ShortcutSurfaceHeight As Integer = 162
    Private ReadOnly _sourceImages As New Dictionary(Of DevExpress.Utils.Svg.SvgImage, Image)()
    Private _sourceImagePalette As String
    ''' <summary>
    ''' Both flags start as False, so when the control is created no apps layout is marked as
    ''' running or queued.
    ''' </summary>
    Private _layingOutApps As Boolean
    Private _appsLayoutQueued As Boolean
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handler can touch controls
    ''' without marshalling.
    ''' </summary>
    Private WithEvents _searchDelay As System.Windows.Forms.Timer
    Private _boundShortcutSelection As List(Of SilaWorkspaceShortcutDefinition)
    Private _shortcutBindingDirty As Boolean
    Private _visibleModuleCount As Integer
    Private _visibleShortcutCount As Integer
    Private _designerLayoutReady As Boolean
    Private _appsDesignerStyles As String
    Private _administrationDesignerStyles As String
    Private _scrollCoordinator As VelratoWorkspaceHomeScrollCoordinator
    Private _pendingScrollOffset As Integer
    Private _visualDensity As WorkspaceHomeVisualDensity
    ''' <summary>
    ''' A Single field holds 0 until something assigns it a value.
    ''' </summary>
    Private _visualScale As Single
    Private _religiousRuntime As VelratoReligiousRuntimeService
    Private _religiousPanelRequestedVisible As Boolean
    Private _religiousPresentationMode As Integer
    Private _layingOutReligiousFooter As Boolean
    ''' <summary>
    ''' This nesting counter starts at 0.
    ''' </summary>
    Private _presentationUpdateDepth As Integer
    Private _themeUpdatePending As Boolean
    ''' <summary>
    ''' The dictionary uses the default string comparer, so section keys differing only in case are
    ''' stored separately.
    ''' </summary>
    Private ReadOnly _collapsedSections As New Dictionary(Of String, Boolean)()
    Private _sectionExpandedSvg As SvgImage
    Private _sectionCollapsedSvg As SvgImage
    ''' <summary>
    ''' Lifetime of loaded "My Day" data, in seconds.
    ''' </summary>
    Private Const MyDayDataLifetimeSeconds As Integer = 60
    Private Const MyDayDefaultUnfoldMinimumWidth As Integer = 1340
    Private Const MyDayCardInset As Integer = 12
    ''' <summary>
    ''' Height cap as a fraction, for example 1000 × 0.6 = 600.
    ''' </summary>
    Private Const MyDayCardMaximumHeightRatio As Double = 0.6
    ''' <summary>
    ''' The nullable type lets Nothing mean that no fold choice has been recorded, which is
    ''' different from an explicit False.
    ''' </summary>
    Private _myDayFoldChoice As Boolean?
    Private _myDayFoldKey As String
    Private _myDayRowCount As Integer
    Private _myDayWaitingTotal As Integer
    Private _myDayEmptyShown As Boolean
    Private _layingOutMyDay As Boolean
    Private _myDayLayoutQueued As Boolean
    Private _myDayListCapped As Boolean
    Private _myDayCountBaseWidth As Integer
    ''' <summary>
    ''' The HashSet uses the default comparer, so its lookups are case-sensitive.
    ''' </summary>
    Private ReadOnly _myDayAllowedKeys As New HashSet(Of String)()
    ''' <summary>
    ''' This list is not ReadOnly, unlike the other collections, so the whole list can be replaced
    ''' rather than refilled.
    ''' </summary>
    Private _myDayDocumentRows As New List(Of SilaWorkspaceMyDaySummaryRow)
    Private _myDayAlertCount As Integer
    ''' <summary>
    ''' Holds DateTime.MinValue until the first assignment.
    ''' </summary>
    Private _myDayLoadedUtc As DateTime
    Private _myDayLoadVersion As Integer
    ''' <summary>
    ''' Holds Nothing until a token source is created, so any use must check for Nothing first.
    ''' </summary>
    Private _myDayCts As CancellationTokenSource
    Private _myDayDirty As Boolean
    Private _myDayAlertsSvg As SvgImage
    Private _myDayLastSvg As SvgImage
    Private _myDayIconPalette As String
    ''' <summary>
    ''' Keyed by SvgImage instances, each paired with a rendered Image, along with the palette
    ''' string stored in _myDayIconPalette.
    ''' </summary>
    Private ReadOnly _myDayIconImages As New Dictionary(Of SvgImage, Image)()
    Private _visibleGroupShortcutCount As Integer
    Private _visiblePersonalShortcutCount As Integer
End Class
