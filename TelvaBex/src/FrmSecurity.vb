' Declares the designer half of a DevExpress security-group form: its controls and the private
' state for permission trees, the permission workbench, group sheet assignments and a group
' clipboard. Controls are Friend WithEvents fields, so handlers in the class can bind to them
' through Handles clauses. The fields hold only declarations and starting values. The constructor
' runs InitializeComponent, and Dispose releases the components container before handing off to
' the base form's disposal.
Imports System.Drawing
Imports System.Collections.Generic
Imports System.Data
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTab
Imports DevExpress.XtraTreeList
Imports ZaldaTor.Core
Imports System.Text.RegularExpressions

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Fixed sizes for the command buttons and for rows in the policy and home-note editor areas,
    ''' kept as constants so every reader shares one value.
    ''' </summary>
    Private Const CommandWidth As Integer = 112
    Private Const PolicyRowHeight As Integer = 34
    Private Const HomeNoteRowHeight As Integer = 26
    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnCopyGroup As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPasteGroup As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents HeaderEditors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents HiddenFields As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PolicyEditors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents HomeEditors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents XtraTabControl1 As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents ChALLPermation As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupHomeSections As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelHomeSections As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ChHomeCollapsedApps As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChHomeCollapsedGroupShortcuts As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChHomeCollapsedShortcuts As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChHomeCollapsedQuick As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents GroupNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BtnShowUser As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_add_user As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPermissionExplorer As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CurrAlkhasmNisba As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TempAlkhasmNisba As DevExpress.XtraEditors.TextEdit
    Friend WithEvents UserSarType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents XtraTabPageSheet As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colSheetID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSheetName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentTypeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnRemoveSheet As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddSheet As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents XtraTabPageMain As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents AlkhasmType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents AlkhasmNisba As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelHospitalKhasmType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelHospitalKhasmNisba As DevExpress.XtraEditors.LabelControl
    Friend WithEvents XtraTabPageRibbonPermissions As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TreeListPermissions As DevExpress.XtraTreeList.TreeList
    Friend WithEvents colPermissionAllowed As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents colPermissionCaption As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents colPermissionType As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents colPermissionFieldName As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents RepositoryPermissionCheck As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents PermissionTemplateCombo As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelPermissionTemplate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar

    ''' <summary>
    ''' These Boolean flags start False, and as instance fields each open form keeps its own set.
    ''' </summary>
    Private PermissionTreeData As DataTable
    Private PermissionTreeLoading As Boolean = False
    Private PermissionTreeMouseToggling As Boolean = False
    Private PermissionTreeAccordionChanging As Boolean = False
    Private PermissionTemplateLoading As Boolean = False
    ''' <summary>
    ''' Both sets compare names with OrdinalIgnoreCase, so "BarSave" and "barsave" are one entry,
    ''' and adding a duplicate in any casing leaves the set unchanged.
    ''' </summary>
    Private ReadOnly PermissionFieldNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly KnownPermissionFieldNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Seeded with three ribbon field names; lookups ignore case, so a field spelled "barlogout"
    ''' still matches.
    ''' </summary>
    Private ReadOnly ExcludedRibbonPermissionFields As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "BarLogout",
        "BarUpdate",
        "BarActiveInfo"
    }
    ''' <summary>
    ''' These start as empty strings rather than Nothing, so reading one before any assignment gives
    ''' an empty value instead of a null reference.
    ''' </summary>
    Private SaveSecurityGroupPriorCode As String = ""
    Private DocumentSecrecyNotice As String = ""
    Private SaveSecurityGroupAdaptationNote As String = ""
    Private PermissionTreeV2Mode As Boolean
    ''' <summary>
    ''' Maps names to tree-list columns without regard to case; the field is ReadOnly, so the
    ''' dictionary can be cleared or filled but never replaced.
    ''' </summary>
    Private ReadOnly PermissionV2BooleanColumns As New Dictionary(Of String, TreeListColumn)(StringComparer.OrdinalIgnoreCase)
    Private PermissionV2ScopeColumn As TreeListColumn
    Private PermissionV2ScopeEditor As RepositoryItemImageComboBox
    Private PermissionV2LoadFailed As Boolean
    Private PermissionV2PublicationPending As Boolean
    ''' <summary>
    ''' Long fields default to 0 until assigned.
    ''' </summary>
    Private PermissionV2CommittedGroupNo As Long
    Private PermissionV2UnknownGroupNo As Long
    ''' <summary>
    ''' These dictionaries are not ReadOnly and can be replaced wholesale; a replacement must again
    ''' use OrdinalIgnoreCase, or key lookups become case-sensitive.
    ''' </summary>
    Private PermissionV2InitialResourceState As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private PermissionV2ProfileVersions As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
    Private PermissionNativeRoleStamp As SilaPermissionRoleEditStamp
    Private PermissionV2KeyOnlyEditStates As New Dictionary(Of String, SilaPermissionRoleKeyEditState)(StringComparer.OrdinalIgnoreCase)
    Private PermissionV2GrantUnavailableCatalogKeys As Boolean
    Private PermissionV2FullScopeReviewPending As Boolean
    Private PermissionV2FullGrantCommand As SilaPermissionFullGrantCommandStamp

    Private PermissionWorkbenchReady As Boolean
    Private PermissionWorkbenchRefreshing As Boolean
    ''' <summary>
    ''' The entry and layout lists start empty rather than Nothing, so they can be enumerated before
    ''' the first load.
    ''' </summary>
    Private PermissionWorkbenchEntries As New List(Of PermissionFunctionEntry)
    Private PermissionWorkbenchBaseline As String
    Private PermissionWorkbenchLayout As New List(Of VelratoWorkspaceModuleDefinition)
    ''' <summary>
    ''' Pinned routes keyed case-insensitively; as with the fields above, a replacement dictionary
    ''' needs the same comparer.
    ''' </summary>
    Private PermissionGroupPins As New Dictionary(Of String, SilaWorkspaceRouteDescriptor)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Unlike the loading flags above, these two readiness flags start True.
    ''' </summary>
    Private PermissionGroupPinsReady As Boolean = True
    Private PermissionHomeSectionsReady As Boolean = True
    Private ReadOnly PermissionWorkbenchIcons As New Dictionary(Of String, Image)(StringComparer.OrdinalIgnoreCase)
    Private PermissionStatusNote As String = String.Empty

    Private GroupSheetData As DataTable
    ''' <summary>
    ''' SQL fragment that yields 1 for a sheet with the lowest SheetID among non-deleted sheets of
    ''' its DocumentType, and 0 otherwise; it expects the outer query to alias the sheet table as s.
    ''' For example, sheets 5 and 9 of type A and sheet 7 of type B give 1 for sheets 5 and 7. A
    ''' NULL Del counts as not deleted, and sheets with no DocumentType are never flagged.
    ''' </summary>
    Friend Const NewGroupBasicBooksSql As String = "CASE WHEN s.SheetID IN (SELECT MIN(x.SheetID) FROM dbo.TblSheet x WHERE ISNULL(x.Del,0)<>1 AND x.DocumentType IS NOT NULL GROUP BY x.DocumentType) THEN 1 ELSE 0 END"
    ''' <summary>
    ''' Same rule, but the lowest SheetID is taken per DocumentType and branch, with a NULL BranchID
    ''' folded into 0. So sheets 5 (branch NULL), 6 (branch 0) and 8 (branch 2), all of type A, flag
    ''' 5 and 8: 5 and 6 fall in one group.
    ''' </summary>
    Friend Const NewGroupBranchBasicBooksSql As String = "CASE WHEN s.SheetID IN (SELECT MIN(x.SheetID) FROM dbo.TblSheet x WHERE ISNULL(x.Del,0)<>1 AND x.DocumentType IS NOT NULL GROUP BY x.DocumentType, ISNULL(x.BranchID,0)) THEN 1 ELSE 0 END"
    Private GroupSheetsAdded As Integer
    Private GroupSheetsRemoved As Integer
    ''' <summary>
    ''' These start as Nothing until assigned; their dictionaries use the default comparer, so
    ''' string keys here match case-sensitively.
    ''' </summary>
    Private GroupSheetSavedLinks As Dictionary(Of String, Long)
    Private GroupSheetSavedPhysical As Dictionary(Of Long, Tuple(Of Integer, String))
    Private GroupSheetSavedRoleNo As Long
    Private GroupSheetOwnerOpening As Dictionary(Of String, Long)
    Private GroupSheetOwnerRoleNo As Long
    ''' <summary>
    ''' Shared, so a single clipboard serves every instance of this form in the process: a group
    ''' copied in one window can be pasted in another.
    ''' </summary>
    Private Shared GroupClipboard As SecurityGroupClipboard
    Private GroupPasteMenu As System.Windows.Forms.ContextMenuStrip
    Private GroupSheetDraftBaseline As String

    Friend WithEvents PermissionWorkbench As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PermissionDepartments As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents PermissionSearch As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents PermissionFunctions As DevExpress.XtraGrid.GridControl
    Friend WithEvents PermissionFunctionsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents SheetCommands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnCopyGroupSheets As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnGrantBranchSheets As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SheetStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colSheetAssigned As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSheetBranch As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentTypeRank As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SheetAssignedEditor As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit

    ''' <summary>
    ''' Scope names are fixed strings shared by all instances; comparisons against them depend on
    ''' this exact spelling and casing.
    ''' </summary>
    Private Shared ReadOnly ScopeGeneral As String = "General"
    Private Shared ReadOnly ScopeHospital As String = "Hospital"
    Private Shared ReadOnly ScopeRooms As String = "Rooms"
    Private Shared ReadOnly ScopeWorkOrders As String = "WorkOrders"
    Private Shared ReadOnly ScopeRestaurant As String = "Restaurant"
    Private Shared ReadOnly ScopeWelvezo As String = "Welvezo"
    Private Shared ReadOnly ScopeFixedAssets As String = "FixedAssets"
    Private Shared ReadOnly ScopePayroll As String = "Payroll"
    Private Shared ReadOnly ScopeCurrency As String = "Currency"
    Private Shared ReadOnly ScopeCostCenters As String = "CostCenters"
    Private Shared ReadOnly ScopeStoreManagement As String = "StoreManagement"
    ''' <summary>
    ''' Twenty action names in a fixed order; code that walks this array sees them in this order.
    ''' </summary>
    Private Shared ReadOnly PermissionV2Actions As String() = {"Access", "Create", "View", "Edit", "EditDraft", "EditApproved", "Delete", "Print", "Approve", "Cancel", "Lock", "Unlock", "Confirm", "Close", "Reopen", "Overdeliver", "ApproveLarge", "VarianceAccept", "FromOrder", "ShowPrice"}
    ''' <summary>
    ''' Three dotted lowercase permission keys treated as one family.
    ''' </summary>
    Private Shared ReadOnly DocumentSecrecyFamilyKeys As String() = {
        "documents.confidential.access",
        "documents.topsecret.access",
        "documents.classification.change"
    }

    ''' <summary>
    ''' InitializeComponent must run first, so the WithEvents control fields exist before anything
    ''' else touches them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components may be Nothing when the container was never created. When disposing is False,
        ' the call comes from finalization, and managed objects are left alone.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base form's Dispose runs on both paths, so its own cleanup is never skipped.
        MyBase.Dispose(disposing)
    End Sub

End Class
