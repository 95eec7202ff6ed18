Partial Class FrmLabDeviceCenter
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents BtnSaveCodes As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddCode As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddField As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDeleteCode As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnReloadCodes As DevExpress.XtraEditors.SimpleButton

    Friend WithEvents InboxFilter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents InboxStatus As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents InboxFromLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents InboxFrom As DevExpress.XtraEditors.DateEdit
    Friend WithEvents InboxToLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents InboxTo As DevExpress.XtraEditors.DateEdit
    Friend WithEvents InboxSearch As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents BtnReloadInbox As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnReprocess As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents InboxSplit As System.Windows.Forms.SplitContainer

    Friend WithEvents MessageGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents MessageView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColReceived As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColSample As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColMessageStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColValueCount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColPendingCount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColQuarantineCount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColUnrequestedCount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColError As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColRemote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColMessageType As DevExpress.XtraGrid.Columns.GridColumn

    Friend WithEvents DetailBar As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DetailCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ShowSupersededCheck As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents BtnLinkSpecimen As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnIgnoreMessage As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DetailTabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents ValuesPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents RawPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ResultGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ResultView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColResultItem As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColResultField As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColResultCode As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColResultName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColRawValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColRawUnit As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColConverted As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColConvertedUnit As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColFlag As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColReference As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColResultStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColResultReason As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RawMemo As DevExpress.XtraEditors.MemoEdit

    Friend WithEvents RawBar As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents RawInfo As DevExpress.XtraEditors.LabelControl

End Class
