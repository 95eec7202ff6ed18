Partial Class FrmLabRequestEditor
    Inherits DevExpress.XtraEditors.XtraForm

    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents GColTestOrder As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GColApprove As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GRepoApprove As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents GRepoText As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents GRepoQualitative As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents GRepoMemo As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend WithEvents GRepoDate As DevExpress.XtraEditors.Repository.RepositoryItemDateEdit
    Friend WithEvents GRepoUnit As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents GroupedPrevious As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupedPreviousGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents GroupedPreviousView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents BtnViewMode As DevExpress.XtraEditors.CheckButton
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSavePrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCorrect As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnFiles As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnApproveAll As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDeviceInbox As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TestMenu As ContextMenuStrip
    Friend WithEvents MenuOpenTemplate As ToolStripMenuItem
    Friend WithEvents MenuRefreshReference As ToolStripMenuItem
    Friend WithEvents MenuCopyPrevious As ToolStripMenuItem
End Class
