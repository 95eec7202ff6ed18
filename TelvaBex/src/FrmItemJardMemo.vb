' Declares the fields of a designer-generated DevExpress XtraForm partial class. These are toolbar
' buttons, print and auto-fill popup menus, a save status bar, a timer, and a panel type followed
' by several text editors and a label. It also holds private state, made of Boolean flags,
' counters, a category set, a classification level and an icon, plus constants for save-state
' labels and a batch limit. Every field starts at its type's default, because none has an
' initializer here.
Imports System.ComponentModel
Imports DevExpress.Data.Filtering.Helpers
Imports DevExpress.Utils.Extensions
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports Newtonsoft.Json

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmItemJardMemo
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Container for components created by the designer, separate from the Friend control fields
    ''' below.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring the controls WithEvents lets methods in the class attach to their events through
    ''' Handles clauses.
    ''' </summary>
    Friend WithEvents BtnPasteExcel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAutoFill As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents BtnDeleteLine As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnValueAudit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCancelSession As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRestoreSession As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnApprove As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PrintMenu As DevExpress.Utils.Menu.DXPopupMenu
    Friend WithEvents PrintMemoItem As DevExpress.Utils.Menu.DXMenuItem
    Friend WithEvents PrintSheetItem As DevExpress.Utils.Menu.DXMenuItem
    ''' <summary>
    ''' Unlike the two print items above it, this one is a check item, so it carries a checked state
    ''' of its own.
    ''' </summary>
    Friend WithEvents PrintGroupItem As DevExpress.Utils.Menu.DXMenuCheckItem
    Friend WithEvents AutoFillMenu As DevExpress.Utils.Menu.DXPopupMenu
    Friend WithEvents AutoUncountedItem As DevExpress.Utils.Menu.DXMenuItem
    Friend WithEvents AutoNegativeItem As DevExpress.Utils.Menu.DXMenuItem
    Friend WithEvents AutoZeroItem As DevExpress.Utils.Menu.DXMenuItem
    Friend WithEvents BtnAutoUncounted As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAutoNegative As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAutoZero As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SaveStatus As SilaSaveStatusBar
    Friend WithEvents HiddenFields As System.Windows.Forms.Panel
    Friend WithEvents SheetID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents StoreID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeCostID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ItemID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents UnitID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents UnitKmia As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DocumentInfo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ShiftID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DeletedDocumentLable As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' A Windows Forms timer raises Tick on the UI thread, so its handlers can touch the controls
    ''' directly.
    ''' </summary>
    Friend WithEvents SaveTimer As System.Windows.Forms.Timer

    Private _referenceRefused As Boolean

    Private CurrentSessionDeleted As Boolean
    ''' <summary>
    ''' Nullable, so Nothing here is distinct from a real ID of zero.
    ''' </summary>
    Private SelectedJardFilterCategoryID As Long?
    Private JardFilterController As SilaItemFilterDimensionFilterController

    Private _noBook As Boolean
    Private _canCreateBook As Boolean

    Private DraftCancelIcon As SvgImage
    Private SavedClassification As SilaDocumentClassificationLevel
    ''' <summary>
    ''' Two Long fields in one declaration, both starting at zero.
    ''' </summary>
    Private _positionNo As Long, _positionTotal As Long

    Private _rows As DataTable
    Private _loadVersion As Integer
    Private _loadingRows As Boolean
    Private _lastLoadMilliseconds As Long
    Private _lastSaveMilliseconds As Long
    Private _lastBindMilliseconds As Long
    Private _busy As Boolean
    Private _canEditCounts As Boolean
    ''' <summary>
    ''' Starts as Nothing, so it must be assigned before any Contains or Add call.
    ''' </summary>
    Private _categoryScope As HashSet(Of Long)
    Private _saveRunning As Boolean
    Private _blankEditorText As Boolean
    Private _closingAfterFlush As Boolean
    Private _printGroupByCategory As Boolean
    Private _quickAddOnePending As Boolean
    Private _recountAdd As Boolean
    ''' <summary>
    ''' Starts at zero.
    ''' </summary>
    Private _recountOldQuantity As Decimal

    ''' <summary>
    ''' Five Arabic text constants, one for each named save state; being Const, their values are
    ''' fixed when the code is compiled.
    ''' </summary>
    Private Const StateSaved As String = "محفوظ"
    Private Const StateSaving As String = "جارٍ الحفظ…"
    Private Const StateWaiting As String = "بانتظار الحفظ"
    Private Const StateFailed As String = "لم يُحفظ"
    Private Const StateSavedWithWarning As String = "محفوظ — تنبيه"

    ''' <summary>
    ''' Private limit of 200, fixed when the code is compiled.
    ''' </summary>
    Private Const MaxBatch As Integer = 200

End Class
