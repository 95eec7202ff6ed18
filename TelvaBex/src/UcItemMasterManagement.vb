' Declares the controls and private state of an item-master user control built on the DevExpress
' XtraUserControl. A tab control holds three pages: a category tree with its editor, printer
' choices and command buttons; a groups grid with series editor fields; and a stores grid with its
' editor. The Imports line lets TreeListNode be written unqualified, as the category context-node
' field does. Lookup lists, mode flags and the last search text are private state shared across
' the class. Three public events let a host react to a back request, to changed masters and to a
' saved master.
Imports DevExpress.XtraTreeList.Nodes

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class UcItemMasterManagement
    Inherits DevExpress.XtraEditors.XtraUserControl

    ''' <summary>
    ''' Holds non-visual components for the designer-managed part of the class; it has no
    ''' initializer, so it is Nothing until assigned.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring the controls Friend WithEvents lets any part of this partial class attach handlers
    ''' with Handles clauses, and VB moves those handlers automatically whenever a field is assigned
    ''' a new instance.
    ''' </summary>
    Friend WithEvents XtraTabControlMasters As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents XtraTabPageCategories As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TreeListCategories As DevExpress.XtraTreeList.TreeList
    Friend WithEvents TreeCategoryID As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeCategoryParentID As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeCategoryCode As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeCategoryLegacyCode As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeCategoryName As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeCategoryPath As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeCategorySortOrder As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeCategoryStatus As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents TreeCategoryPrinters As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents CategoryMenuManager As DevExpress.XtraBars.BarManager
    ''' <summary>
    ''' The popup offers adding a root, sibling or child category and editing one; a DevExpress
    ''' PopupMenu needs a BarManager, such as CategoryMenuManager, to host its items.
    ''' </summary>
    Friend WithEvents CategoryTreeContextMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents MenuCategoryAddSibling As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuCategoryAddRoot As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuCategoryAddChild As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MenuCategoryEdit As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents PanelCategoryEditor As DevExpress.XtraEditors.PanelControl
    Friend WithEvents TableCategoryEditor As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblCategoryCode As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtCategoryCode As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblCategoryName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtCategoryName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblCategoryParent As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' The parent is picked through a ButtonEdit, a text box with embedded buttons, rather than a
    ''' drop-down list; the same control type is used for series, store tree and store branch.
    ''' </summary>
    Friend WithEvents CboCategoryParent As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents LblCategorySortOrder As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpnCategorySortOrder As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LblCategoryPath As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtCategoryPath As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ChkCategoryActive As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents TxtCategoryID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtCategoryParentID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GroupControlCategoryPrinters As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TableCategoryPrinters As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblCategoryTalabyaPrinter As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' Both printer choices are ComboBoxEdit controls, which keep a plain list of items with no
    ''' separate key and display value.
    ''' </summary>
    Friend WithEvents CboCategoryTalabyaPrinter As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblCategoryBarPrinter As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CboCategoryBarPrinter As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PanelCategoryCommands As DevExpress.XtraEditors.PanelControl
    Friend WithEvents TableCategoryCommands As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BtnCategoryDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCategoryNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCategorySave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCategoryStop As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCategoryBack As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents XtraTabPageGroups As DevExpress.XtraTab.XtraTabPage
    ''' <summary>
    ''' The groups grid defines ID, code, name and status columns; the series controls declared
    ''' after its editor panel include an allow-manual check, an active check, a preview label and
    ''' an ID text box.
    ''' </summary>
    Friend WithEvents GridControlGroups As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewGroups As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColGroupID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColGroupCode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColGroupName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColGroupStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PanelGroupEditor As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ChkSeriesAllowManual As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkSeriesActive As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LblSeriesPreview As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtSeriesID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PanelSeriesCommands As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnSeriesNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSeriesSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSeriesStop As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSeriesBack As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents XtraTabPageStores As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents GridControlStores As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewStores As DevExpress.XtraGrid.Views.Grid.GridView
    ''' <summary>
    ''' The stores grid shows ID, name and tree name, with a branch-name column declared further
    ''' down next to the branch picker.
    ''' </summary>
    Friend WithEvents ColStoreID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColStoreName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColStoreTreeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PanelStoreEditor As DevExpress.XtraEditors.PanelControl
    Friend WithEvents TableStoreEditor As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblStoreName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtStoreName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblStoreTree As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CboStoreTree As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents LblStoreBranch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CboStoreBranch As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents TxtStoreBranchID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ColStoreBranchName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents LblCategorySeries As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CboCategorySeries As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents TxtCategorySeriesID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtStoreID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtStoreTreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PanelStoreCommands As DevExpress.XtraEditors.PanelControl
    Friend WithEvents TableStoreCommands As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BtnStoreSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnStoreNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnStoreDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnStoreBack As DevExpress.XtraEditors.SimpleButton

    ''' <summary>
    ''' The three lookup lists have no initializer, so each is Nothing, not an empty list, until
    ''' assigned.
    ''' </summary>
    Private _categories As List(Of VelratoItemCategoryLookup)
    Private _series As List(Of VelratoItemCodeSeriesLookup)
    Private _stores As List(Of VelratoStoreLookup)
    ''' <summary>
    ''' Boolean fields in VB start False without an initializer.
    ''' </summary>
    Private _isBinding As Boolean
    Private _currentEntryOrigin As FrmItemMasterEntryOrigin
    ''' <summary>
    ''' Typed by the Nodes namespace imported at the top; Nothing until set.
    ''' </summary>
    Private _categoryContextNode As TreeListNode
    ''' <summary>
    ''' Starts as Nothing; in VB the = operator treats Nothing and an empty string as equal while Is
    ''' Nothing does not, so the two tests differ on first use.
    ''' </summary>
    Private _lastCategorySearchText As String
    ''' <summary>
    ''' A mode flag paired with a separate applied flag, so whether the mode is on and whether it
    ''' has been put into effect are tracked apart; both start False.
    ''' </summary>
    Private _restaurantMode As Boolean
    Private _restaurantModeApplied As Boolean
    ''' <summary>
    ''' RaiseEvent on an event with no subscribers does nothing, so a host need not handle these;
    ''' MasterSaved passes UcItemMasterSavedEventArgs, while the other two pass plain EventArgs
    ''' through EventHandler.
    ''' </summary>
    Public Event BackRequested As EventHandler
    Public Event MastersChanged As EventHandler
    Public Event MasterSaved As EventHandler(Of UcItemMasterSavedEventArgs)
    ''' <summary>
    ''' Another private flag, False until set.
    ''' </summary>
    Private _storeBranchShown As Boolean

End Class
