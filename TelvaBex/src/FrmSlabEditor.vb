' Declares the designer-side half of a DevExpress form for editing an item's slabs. It holds
' editors for pack, unit, barcode, count and the length, width and thickness dimensions. It also
' holds a grid of slabs with a print-label button column, a row of command buttons, two caption
' constants and private state fields for the item, default unit, slab table and busy and loaded
' flags. Disposal releases the designer's component container before handing off to the base form.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmSlabEditor
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each control is a Friend WithEvents field, so any handler in the class can attach with a
    ''' Handles clause and other code in the same assembly can reach the control directly.
    ''' </summary>
    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents EditorsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Editors As TableLayoutPanel
    Friend WithEvents PackCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PackEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents UnitCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UnitEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BarcodeCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BarcodeEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CountEditor As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LengthEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents WidthEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DimensionsStrip As TableLayoutPanel
    Friend WithEvents LengthGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents WidthGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ThicknessGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents CountGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents PackStatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ShowSoldEditor As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents HiddenFields As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BarcodeIDEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents UnitIDEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SaleEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ThicknessEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents SlabView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colBarcodeID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAlhozma As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemBarcode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAltol As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAlard As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colArea As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colBarcodeSaleStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSubPackCode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colPrintBarcode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PrintLabelRepository As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    ''' <summary>
    ''' Declared without WithEvents, so no Handles clause can bind to this button itself; it is one
    ''' of the buttons owned by PrintLabelRepository, whose events are available through its
    ''' WithEvents field.
    ''' </summary>
    Friend PrintLabelButton As DevExpress.XtraEditors.Controls.EditorButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnAddDimensions As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNewPack As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDeletePack As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrintPack As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnItemStatement As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSubPack As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton

    ''' <summary>
    ''' Const strings are fixed at compile time, so they cannot be changed per instance or at run
    ''' time.
    ''' </summary>
    Private Const DialogCaption As String = "ألواح الصنف"
    Private Const NewPackText As String = "حزمة جديدة: يُولَّد رقمها عند أول إضافة"

    ''' <summary>
    ''' Both IDs start at zero until the form's own code assigns them.
    ''' </summary>
    Private _itemId As Long
    Private _defaultUnitId As Long

    ''' <summary>
    ''' Stays Nothing until a table is assigned, so any code reading it before loading must allow
    ''' for that.
    ''' </summary>
    Private _slabs As DataTable
    ''' <summary>
    ''' Both flags start False when the form is created.
    ''' </summary>
    Private _busy As Boolean
    Private _loaded As Boolean

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base form's Dispose still runs even if disposing the
        ' component container throws.
        Try
            ' When disposing is False, the call comes from finalization, where other managed
            ' objects may already be gone, so the container is left alone; it is also Nothing when
            ' the designer never needed one.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
