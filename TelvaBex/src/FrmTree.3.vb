' Declares the controls of a DevExpress form for tree records, plus a shared helper that turns SVG
' text stored in resources into images. The controls are a TreeList with its columns, editors for
' tree number, name, type, level, parent and note, a search lookup editor, and buttons for new,
' save, delete and print. Each control is a WithEvents field, so any method in this partial class
' with a Handles clause naming it is wired to its events whenever the field is assigned. Protected
' Friend scope lets derived forms and code in the same assembly reach the controls directly.
Imports DevExpress.XtraReports.UI
Partial Class FrmTree
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Reads the resource string stored under key, encodes it as UTF-8 bytes, and parses those
    ''' bytes as an SVG document through an in-memory stream. The resource must hold SVG markup as
    ''' text. If the key is missing, GetString returns Nothing and GetBytes then throws
    ''' ArgumentNullException, so only keys present in the resources may be passed.
    ''' </summary>
    Private Shared Function LoadSvg(ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal key As String) As DevExpress.Utils.Svg.SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Protected Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Protected Friend WithEvents RecordStatus As SilaSaveStatusBar
    ''' <summary>
    ''' Reassigning any WithEvents field, for example to replace a button, detaches its handlers
    ''' from the old control and attaches them to the new one.
    ''' </summary>
    Protected Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Protected Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Protected Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Protected Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Protected Friend WithEvents BtnOpenFixedAssetCard As DevExpress.XtraEditors.SimpleButton
    Protected Friend WithEvents GroupInVisibleField As DevExpress.XtraEditors.GroupControl
    Protected Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Protected Friend WithEvents TreeNum As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents TreeType As DevExpress.XtraEditors.ComboBoxEdit
    Protected Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents LblTreeParentNum As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents TreeParentID As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents TreeID As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents ShiftSettlementTreeID As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents GroupShiftSettlement As DevExpress.XtraEditors.GroupControl
    Protected Friend WithEvents ShiftSettlementTreeName As DevExpress.XtraEditors.ComboBoxEdit
    Protected Friend WithEvents LblShiftSettlementTreeName As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents BtnClearTreeFocusedRow As DevExpress.XtraEditors.SimpleButton
    Protected Friend WithEvents TreeParentLevel As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents SaveUser As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents SaveTime As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents SaveDate As DevExpress.XtraEditors.LabelControl
    Protected Friend WithEvents TreeNumDoted As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents TreeParentNum As DevExpress.XtraEditors.TextEdit
    ''' <summary>
    ''' The TreeListColumn fields from colTreeNum to colTreeID are declared separately, so code can
    ''' refer to a column through its field instead of looking it up by name.
    ''' </summary>
    Protected Friend WithEvents TreeList1 As DevExpress.XtraTreeList.TreeList
    Protected Friend WithEvents colTreeNum As DevExpress.XtraTreeList.Columns.TreeListColumn
    Protected Friend WithEvents colTreeNumDoted As DevExpress.XtraTreeList.Columns.TreeListColumn
    Protected Friend WithEvents colTreeName As DevExpress.XtraTreeList.Columns.TreeListColumn
    Protected Friend WithEvents colTreeType As DevExpress.XtraTreeList.Columns.TreeListColumn
    Protected Friend WithEvents colTreeLevel As DevExpress.XtraTreeList.Columns.TreeListColumn
    Protected Friend WithEvents colTreeParentID As DevExpress.XtraTreeList.Columns.TreeListColumn
    Protected Friend WithEvents TreeLevel As DevExpress.XtraEditors.TextEdit
    Protected Friend WithEvents colTreeID As DevExpress.XtraTreeList.Columns.TreeListColumn
    Protected Friend WithEvents TreeParentName As DevExpress.XtraEditors.ComboBoxEdit
    Protected Friend WithEvents TreeName As DevExpress.XtraEditors.ComboBoxEdit
    Protected Friend WithEvents SidePanelTop As DevExpress.XtraEditors.SidePanel
    Protected Friend WithEvents TreeNote As DevExpress.XtraEditors.MemoEdit
    Protected Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' A search lookup editor picks its value from a searchable grid popup, rather than from a
    ''' fixed item list as the ComboBoxEdit fields do.
    ''' </summary>
    Protected Friend WithEvents ContCode As DevExpress.XtraEditors.SearchLookUpEdit
    Protected Friend WithEvents SearchLookUpEdit1View As DevExpress.XtraGrid.Views.Grid.GridView
    Protected Friend WithEvents GridColumn5 As DevExpress.XtraGrid.Columns.GridColumn
    Protected Friend WithEvents RepositoryItemTextEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Protected Friend WithEvents GridColumn6 As DevExpress.XtraGrid.Columns.GridColumn
    ''' <summary>
    ''' A plain TextEdit, so this declaration places no format on what is typed.
    ''' </summary>
    Protected Friend WithEvents MobileNo As DevExpress.XtraEditors.TextEdit
End Class
