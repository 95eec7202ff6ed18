Imports System.ComponentModel
Imports DevExpress.LookAndFeel
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraDataLayout
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraWaitForm
Imports ZaldaTor
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Data
Imports System.Text

Partial Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Resources hold each SVG as markup text rather than a binary stream, so the string is
    ''' re-encoded as UTF-8 bytes before parsing. A key missing from the resources makes GetString
    ''' return Nothing, and GetBytes then throws ArgumentNullException instead of yielding an empty
    ''' image. It is Shared because it reads only the resource manager passed in, never form state.
    ''' </summary>
    Private Shared Function LoadSvg(ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal key As String) As DevExpress.Utils.Svg.SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Friend WithEvents OrderWorkflowLayout As TableLayoutPanel

    Friend WithEvents EntryBar As FlowLayoutPanel
    Friend WithEvents EntryRowHost As DevExpress.XtraEditors.PanelControl
    Friend WithEvents CellUnit As DevExpress.XtraEditors.PanelControl
    Friend WithEvents CellQty As DevExpress.XtraEditors.PanelControl
    Friend WithEvents CellAdd As DevExpress.XtraEditors.PanelControl
    Friend WithEvents LblDimHeight As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblDimWidth As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblDimLength As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BarEntryNewBarcodeItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents PopupMenuEntryRow As DevExpress.XtraBars.PopupMenu
    Friend WithEvents PanelSidePanelRail As DevExpress.XtraEditors.PanelControl
    Friend WithEvents EntryTipLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnEntryTipClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents OrderWfBillBadge As DevExpress.XtraEditors.LabelControl
    Friend WithEvents OrderWfStateBadge As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnOrderWfCreateFulfil As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOrderWfWorkOrder As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOrderWfProduceList As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOrderWfCreateOrder As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOrderWfQuotes As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOrderWfBillList As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOrderWfOrdersList As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOrderWfReopen As DevExpress.XtraEditors.SimpleButton
End Class
