' Holds the designer-side half of a DevExpress form, together with the working state of the form.
' The controls are a grid of line entries with dimension, count and parcel editors, an edge
' drawing with preset buttons, a cut-wage panel, an operations grid with lookup and image-combo
' editors, and a row of command buttons. The fields hold a list of LineState values with a current
' and an opened entry, sets and a snapshot dictionary keyed by Guid, many Boolean flags, and
' constants for Arabic user-facing texts and the edge-digit shortcuts. Dispose releases the
' components container before the base form tears down its controls.
Imports DevExpress.XtraEditors

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmMarbleEditor
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The designer creates components only when it adds non-control components, so it can be
        ' Nothing. Managed objects are released only when disposing is True, because they must not
        ' be touched on the finalizer path.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call still runs when components is Nothing, so the form and its child controls
        ' are always released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are declared WithEvents, handlers written elsewhere in the class can
    ''' attach to them with Handles clauses. Because they are Friend, other code in the same
    ''' assembly can reach them.
    ''' </summary>
    Friend WithEvents UnitIcons As DevExpress.Utils.SvgImageCollection
    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupLines As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridControlLines As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewLines As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colLineKey As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineLength As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineWidth As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineCount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineThickness As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineArea As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineParcel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineOps As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLineOpsAmount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents LineDimRepository As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents LineCountRepository As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents LineParcelRepository As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents GroupEdges As DevExpress.XtraEditors.GroupControl
    Friend WithEvents EdgeDrawing As VelratoMarbleEdgeControl
    Friend WithEvents PanelPresets As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnLengthOne As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnLengthTwo As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnWidthOne As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnWidthTwo As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnLengthWidth As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnLengthTwoWidths As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAllEdges As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClearEdges As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupOperations As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PanelCutWage As DevExpress.XtraEditors.PanelControl
    Friend WithEvents CutLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblCut As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CutTechnician As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents LblCutRate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CutRate As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblCutArea As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CutArea As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblCutEdges As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CutEdgesBox As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CutManualQuantity As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LblCutAmount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CutAmount As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CutNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GridControlOperations As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewOperations As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colOperationID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colServiceItemID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEdgesValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colServiceName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEdges As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSalesUnit As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colQuantity As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSellingPrice As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSellingAmount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTechnicianName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWageRate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWageUnit As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWageAmount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ServiceLookup As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents QuantityRepository As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents PriceRepository As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents UnitRepository As DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox
    Friend WithEvents WageUnitRepository As DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox
    Friend WithEvents TechnicianLookup As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnConfirm As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNewRow As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDeleteRow As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnApplyToLines As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSketchNotes As DevExpress.XtraEditors.SimpleButton

    ''' <summary>
    ''' The list is ReadOnly, so the reference cannot be replaced, though its contents can still
    ''' change.
    ''' </summary>
    Private ReadOnly _lines As New List(Of LineState)()
    Private _current As LineState
    ''' <summary>
    ''' This is kept separate from _current, so the entry the form opened with stays known after the
    ''' selection moves.
    ''' </summary>
    Private _opened As LineState
    Private _lineRows As DataTable
    Private _switching As Boolean
    ''' <summary>
    ''' Each Guid is recorded at most once; adding a duplicate leaves the set unchanged.
    ''' </summary>
    Private ReadOnly _touched As New HashSet(Of Guid)()
    ''' <summary>
    ''' This set follows the same once-per-Guid rule as _touched, but it is kept apart so the two
    ''' groups can be tested independently.
    ''' </summary>
    Private ReadOnly _applied As New HashSet(Of Guid)()
    Private _applyNote As String

    Private Const CalcErrorText As String = "عملية حسابية غير صحيحة"
    Private Const DefaultTitleText As String = "مقاسات ومصنعيات الرخام"
    Private Const DefaultLinesCaption As String = "قطع هذا الصنف في الفاتورة"
    ''' <summary>
    ''' This is a row count, not a pixel height.
    ''' </summary>
    Private Const MaxVisibleLineRows As Integer = 8
    Private _heightPending As Boolean

    Private _cutConfigured As Boolean
    Private _cutEdges As SilaMarbleEdges
    ''' <summary>
    ''' Because the type is nullable, Nothing is a separate state from an entered value of 0.
    ''' </summary>
    Private _cutManual As Decimal?
    Private _cutTargeted As Boolean
    Private _cutTouched As Boolean

    Private _notesDirty As Boolean

    ''' <summary>
    ''' The draft type is not expanded here; it is stored by reference.
    ''' </summary>
    Private _draft As VelratoMarbleGroupDraft
    Private _showWages As Boolean
    Private _showSalePrices As Boolean
    Private _binding As Boolean
    Private _lookupOpen As Boolean
    Private _primedDirectService As Boolean
    ''' <summary>
    ''' This table is separate from _lineRows, which holds the table for the lines grid.
    ''' </summary>
    Private _rows As DataTable
    Private _scope As String
    Private _cutActive As Boolean
    Private _cutPreviewBase As Decimal
    Private _pieceArea As Decimal
    Private _dirtyFlag As Boolean
    Private _closeApproved As Boolean
    Private Const DirectServiceLockedText As String = "هذا سطر الخدمة نفسه؛ غيّر الخدمة من الفاتورة"

    ''' <summary>
    ''' The dictionary holds one OperationSnapshot per Guid key; assigning through the indexer to an
    ''' existing key replaces the old snapshot.
    ''' </summary>
    Private ReadOnly _snapshots As New Dictionary(Of Guid, OperationSnapshot)()
    ''' <summary>
    ''' The suffix begins with a space and is wrapped in parentheses.
    ''' </summary>
    Private Const DisabledSuffix As String = " (موقوف)"

    ''' <summary>
    ''' The legend lists eight digit keys followed by Enter, and its entries correspond by position
    ''' to EdgeDigitTags indexes 1 to 8.
    ''' </summary>
    Private Const EdgeDigitLegend As String = "الحواف (ط = طول، ع = عرض، والرقم عددها): 1 = 1-ط · 2 = 2-ط · 3 = 1-ع · 4 = 2-ع · 5 = 1-ط، 1-ع · 6 = 1-ط، 2-ع · 7 = 2-ط، 2-ع · 8 = مسح — ثم Enter"
    ''' <summary>
    ''' The set has four arithmetic operators plus the two parentheses, six characters in total.
    ''' </summary>
    Private Shared ReadOnly CalcOperators() As Char = {"+"c, "-"c, "*"c, "/"c, "("c, ")"c}
    ''' <summary>
    ''' Index 0 is a placeholder, so a typed digit d reads EdgeDigitTags(d) directly. The combined
    ''' legend entries match bitwise ORs of the single ones: digit 5 gives 5 = 1 Or 4, from digits 1
    ''' and 3. Digit 6 gives 13 = 1 Or 12, from digits 1 and 4. Digit 7 gives 15 = 3 Or 12, from
    ''' digits 2 and 4. Digit 8, the clear entry, maps to 0.
    ''' </summary>
    Private Shared ReadOnly EdgeDigitTags() As Integer = {0, 1, 3, 4, 12, 5, 13, 15, 0}

End Class
