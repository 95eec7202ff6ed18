' Declares the financial voucher form's controls and the private state that the class's other
' parts share, and releases the designer container when the form is disposed. Each control is a
' WithEvents field, so handlers elsewhere in the class bind to it through Handles clauses. Most
' state fields start at their type defaults: Nothing for the tables, icon and font, False for the
' flags, zero for the Long ids and serials, and Guid.Empty for _saveToken. _costNames is the only
' field created up front, so it is never Nothing. The category table is replaced by
' ManageCategories after the category dialog closes. If that reload throws, an empty table is used
' instead.
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid
Imports DevExpress.XtraTab
Imports DevExpress.XtraEditors

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmFinancialVoucher
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Each control is declared Friend WithEvents so its events can be handled with Handles
    ''' clauses. Assigning a new object to one of these fields detaches those handlers from the old
    ''' control and attaches them to the new one.
    ''' </summary>
    Friend WithEvents IdentityStrip As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents QaidNumberEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents QaidNumberLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocumentNumbers As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DocumentNumberField As DevExpress.XtraEditors.PanelControl
    Friend WithEvents QaidLink As DevExpress.XtraEditors.HyperlinkLabelControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents Tabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents PageVoucher As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents PageMovements As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents HeaderGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents HeaderTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BookLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BookEditor As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents DocumentNoLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocumentNoEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DateLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DateEditor As DevExpress.XtraEditors.DateEdit
    Friend WithEvents MainAccountLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MainAccountEditor As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents CurrencyLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CurrencyEditor As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents CostLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CostEditor As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents NoteLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NoteEditor As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents LabelReminderDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReminderCell As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ReminderDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ReminderTime As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents LabelReminderNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReminderNote As DevExpress.XtraEditors.MemoExEdit
    Friend WithEvents HiddenFields As System.Windows.Forms.Panel
    Friend WithEvents MainAccountIdEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CostIdEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents FinancialTxnIdEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TotalsLabel As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' The grid control only hosts the view. Row, cell and focus events come from LinesView, so
    ''' handlers for line editing attach to the view rather than to LinesGrid.
    ''' </summary>
    Friend WithEvents LinesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents LinesView As DevExpress.XtraGrid.Views.Grid.GridView
    ''' <summary>
    ''' These repository items are the in-place editors that grid columns use for their cells. One
    ''' item serves every cell of each column it is assigned to, so changing its properties or
    ''' handling its events affects all of those cells at once.
    ''' </summary>
    Friend WithEvents RepoAccount As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents RepoAmount As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents RepoCost As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents RepoNote As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents PeriodGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PeriodTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents FromLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents ToLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents MovementsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents MovementsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents Commands As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnVoucherPostingAction As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnArsheef As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCopyVoucher As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' PrintVoucher in the menu-items part calls PrintClick with this button as the sender and
    ''' EventArgs.Empty. The line menu's print item therefore goes through the same handler, with
    ''' the same sender, as a real click on this button.
    ''' </summary>
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PrintOptions As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PrintVoucherItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DesignReportItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BtnPrevious As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNext As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSearch As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOpenDocument As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCreateBook As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' These two fields are declared as SimpleButton despite their Lable names. They are real
    ''' buttons, so they raise Click and can take focus like the other command buttons.
    ''' </summary>
    Friend WithEvents DeletedDocumentLable As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DonDocumentLable As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnWaithigEsalMesg As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ClassificationEditor As VelratoDocumentClassificationEditor

    Private _referenceRefused As Boolean

    ''' <summary>
    ''' This is Long.MaxValue. No Long compares greater, so a value compared against it can never
    ''' rank after it, and adding anything positive to it overflows.
    ''' </summary>
    Private Const HeaderSeq As Long = 9223372036854775807L

    Private Const DefaultBookName As String = "دفتر السندات المالية"

    ''' <summary>
    ''' RaiseEvent on this event does nothing when no handler is attached, so raising it needs no
    ''' Nothing check.
    ''' </summary>
    Public Event ReminderReadAcknowledged As ReminderReadAcknowledgedEventHandler

    Private _reminderReadRecorded As Boolean
    Private _explanation As String
    Private _rights As SilaFinancialTxnRights
    Private _books As System.Data.DataTable
    Private _currencies As System.Data.DataTable
    ''' <summary>
    ''' ManageCategories reassigns this table after the category dialog closes, whatever the dialog
    ''' result. When the load throws, the field becomes a new empty DataTable rather than keeping
    ''' the earlier rows. Code that reads it afterwards then sees zero rows, not Nothing and not the
    ''' stale categories.
    ''' </summary>
    Private _categories As System.Data.DataTable
    ''' <summary>
    ''' Reading through the indexer with a missing key throws KeyNotFoundException, so lookups need
    ''' TryGetValue or ContainsKey. Assigning through the indexer overwrites an existing key, while
    ''' Add throws on a duplicate key.
    ''' </summary>
    Private _costNames As New System.Collections.Generic.Dictionary(Of Long, String)
    Private _lines As System.Data.DataTable
    Private _baseCurrencyId As Long
    Private _currencyLicensed As Boolean
    Private _costLicensed As Boolean
    Private _canCreateBook As Boolean
    Private _qaidId As Long
    Private _txnId As Long
    Private _isPending As Boolean
    Private _isLocked As Boolean
    Private _isDeleted As Boolean
    Private _saveToken As System.Guid
    Private _sequence As Long
    Private _dirty As Boolean
    Private _loading As Boolean
    Private _busy As Boolean
    Private _linePrinting As Boolean
    Private _ready As Boolean
    Private _autoSaving As Boolean
    Private _autoSaveAgain As Boolean
    Private _changeSerial As Long
    Private _boldRowFont As System.Drawing.Font
    ''' <summary>
    ''' Color is a structure, so _amountNormalInk keeps its own copy of a colour value. Later
    ''' changes to the appearance of the editor held in _amountInkEditor do not alter the stored
    ''' colour.
    ''' </summary>
    Private _amountInkEditor As DevExpress.XtraEditors.BaseEdit
    Private _amountNormalInk As System.Drawing.Color
    Private _lineSearchMemory As AccountSearchMemory
    Private _mainSearchMemory As AccountSearchMemory
    ''' <summary>
    ''' Shared, so every open instance of this form holds the same image object; disposing it from
    ''' one form leaves all the others pointing at a disposed image.
    ''' </summary>
    Private Shared _saveActionIcon As DevExpress.Utils.Svg.SvgImage
    Private _reloadOnFailure As Boolean

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Try/Finally makes sure the base form is always disposed, even if disposing the
        ' designer components throws.
        Try
            ' components stays Nothing when the designer created no container-owned components, so
            ' it is checked before use.
            If disposing AndAlso components IsNot Nothing Then
                ' Container.Dispose disposes each component that was added to the container and
                ' then empties it. Components created outside the container are not affected by
                ' this call.
                components.Dispose()
            End If
        Finally
            ' This call runs in Finally, after the container has been handled. When disposing is
            ' True, control disposal also disposes the form's child controls, so the WithEvents
            ' controls declared above are released here.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
