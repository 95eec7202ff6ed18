Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmSearchTree
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents SidePanel1 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SidePanel2 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SidePanel3 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideBottom2 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents SideTop2 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colTreeID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeParentID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents colTreeNum As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeNumDoted As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeLevel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents btn_cancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents colTreeMelsavel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colOtherBalances As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BarManager1 As BarManager
    Friend WithEvents barDockControlTop As BarDockControl
    Friend WithEvents barDockControlBottom As BarDockControl
    Friend WithEvents barDockControlLeft As BarDockControl
    Friend WithEvents barDockControlRight As BarDockControl
    Friend WithEvents BarShowAllTree As BarButtonItem
    Friend WithEvents PopupMenu1 As DevExpress.XtraBars.PopupMenu
    Friend WithEvents SideBottom As SidePanel
    Friend WithEvents SearchFooterGrid As TableLayoutPanel
    Friend WithEvents LabelControl12 As LabelControl
    Friend WithEvents TxtSearch As TextEdit
    Friend WithEvents BtnMoreResults As SimpleButton
    Friend WithEvents BtnAllAccounts As SimpleButton
    Friend WithEvents LabelSearchStatus As LabelControl
    Friend WithEvents SearchStatusGrid As TableLayoutPanel
    Friend WithEvents LinkSubLedgerSetup As HyperlinkLabelControl
    Friend WithEvents colTreeParentName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeCurrID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnAddTreeName As SimpleButton
    Friend WithEvents BarTreeMelsavel As BarButtonItem
    Friend WithEvents SideSubLedger As SidePanel
    Friend WithEvents LabelSubLedger As LabelControl
    Friend WithEvents SubLedgerControl As LookUpEdit
    Friend WithEvents SubLedgerHint As LabelControl
    Friend WithEvents SubLedgerGrid As TableLayoutPanel
End Class
