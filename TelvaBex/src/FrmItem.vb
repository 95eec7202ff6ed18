' Declares the fields of a partial form class derived from DevExpress XtraForm. They are the
' form's editors, labels, grid columns, tab pages, buttons, bar manager items and popup menu, plus
' private per-instance state for other parts of the class. The control fields are declared
' WithEvents, so Handles clauses elsewhere in the class can bind event handlers to them. The state
' fields are plain Booleans, nullable IDs, Integer counters and helper objects, and their defaults
' are False, Nothing and 0 until code assigns them.
Imports DevExpress.XtraBars

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Container that is Nothing until assigned, and disposing it disposes every component that was
    ''' added to it.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Because these fields are WithEvents, assigning a new control to one detaches Handles-bound
    ''' handlers from the old control and attaches them to the new one.
    ''' </summary>
    Friend WithEvents ItemAlraqmAltejary As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colItemAlraqmAltejary As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCarName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCarModel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemGlassType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemGlassColor As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAlmaqas As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemStoreName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControlBarcode As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupControl4 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ItemFullName As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnGridEdit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents XtraTabPageMoreInfo_Resturant As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ItemBarPrinter As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl22 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemTalabyaPrinter As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl21 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemStopPay As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents ItemWarning As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelControl23 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelItemPrinterHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AddItemSarNisba As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents MinusItemSarNisba As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNisbaCalc As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents colItemAltasnef As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents XtraTabPageImage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents XtraTabPageStoreOnline As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents BtnItemFolder As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDeleteImage As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSaveImage As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupControl5 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ItemImage As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents colItemImage As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    ''' <summary>
    ''' The Imports of DevExpress.XtraBars lets these dock controls, the bar button items and the
    ''' popup menu be declared without namespace qualification.
    ''' </summary>
    Friend WithEvents barDockControlTop As BarDockControl
    Friend WithEvents barDockControlBottom As BarDockControl
    Friend WithEvents barDockControlLeft As BarDockControl
    Friend WithEvents barDockControlRight As BarDockControl
    Friend WithEvents BarMakhzonHaraka As BarButtonItem
    Friend WithEvents BarItemHaraka As BarButtonItem
    Friend WithEvents PopupMenu1 As PopupMenu
    Friend WithEvents BtnPrev As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNext As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents XtraTabPageMoreInfo_Car As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents LabelControl24 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CarIDNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CarMoreInfo As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl25 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl26 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemCurrID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemCurrName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupControl18 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ItemName As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents colItemSarJJ As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemCurrName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents LabelCurrName As DevExpress.XtraEditors.LabelControl

    ''' <summary>
    ''' Shared, so one flag is seen by every open instance of this form, unlike the per-instance
    ''' fields below.
    ''' </summary>
    Private Shared _costRepairRunning As Boolean

    ''' <summary>
    ''' حالة الحماية لمنع حذف الأعمدة
    ''' </summary>
    Private _protectingItemColumns As Boolean

    ''' <summary>
    ''' Long? lets Nothing mean that no ID has been recorded, which stays distinct from a stored ID
    ''' of 0.
    ''' </summary>
    Private _originalItemCategoryID As Long?
    Private _originalItemFilterGroupID As Long?
    Private _originalItemFilterClassificationID As Long?
    Private _itemMasterContext As ItemMasterEntryContext
    Private _lastItemPage As DevExpress.XtraTab.XtraTabPage
    ''' <summary>
    ''' Integer counter that starts at 0 for each new form instance.
    ''' </summary>
    Private _itemGridRefreshVersion As Integer
    ''' <summary>
    ''' The two saved panel values below hold meaningful data only after this flag is True, and
    ''' while it is False both read as their default False.
    ''' </summary>
    Private _itemMasterCommandPanelStateCaptured As Boolean
    Private _itemMasterCommandPanelVisibleBeforeEntry As Boolean
    Private _itemMasterCommandPanelEnabledBeforeEntry As Boolean
    Private _refreshingItemFilterEditors As Boolean
    Private _itemFilterClassificationsSkipArmed As Boolean
    Private _itemFilterClassificationsLastGroupID As Long?
    ''' <summary>
    ''' Nullable Boolean with three states, where Nothing means no setting has been recorded yet, as
    ''' opposed to an explicit True or False.
    ''' </summary>
    Private _newClickExpirySetting As Boolean?
    Private _itemFilterContextEditor As Control
    ''' <summary>
    ''' Compile-time constant, so every instance shares the same value of 200 and it cannot be
    ''' changed at run time.
    ''' </summary>
    Private Const LargeItemGridRowAutoHeightLimit As Integer = 200
    Private _itemImageViewLoader As VelratoItemImageViewLoader
    Private _itemImageRepository As DevExpress.XtraEditors.Repository.RepositoryItemImageEdit
    ''' <summary>
    ''' Plain per-instance Boolean that starts False for each new form instance.
    ''' </summary>
    Private _itemImageAdjustQueued As Boolean
    Private _restoringUnitOrder As Boolean
    Private _itemNameTypingVersion As Integer
    ''' <summary>
    ''' HttpClient field that is Nothing until code assigns it, and it is not WithEvents, so no
    ''' Handles clause can bind to it.
    ''' </summary>
    Private client As System.Net.Http.HttpClient
    Private storeItem As SilaStoreItemControl
End Class
