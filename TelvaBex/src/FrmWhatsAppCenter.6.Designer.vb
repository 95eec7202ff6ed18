Partial Class FrmWhatsAppCenter
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents TemplatesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents TemplatesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents RulesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents RulesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents QueueLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents QueueFilterPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents QueueFilterLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblQueueStatusCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CmbQueueStatus As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblQueueBatchCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TxtQueueBatchFilter As DevExpress.XtraEditors.TextEdit
    Friend WithEvents QueueContentSplit As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents QueueGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents QueueView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents QueueDetailGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents QueueDetailBodyLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents QueueDetailFieldsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TxtDetailOutboxId As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtDetailRequestId As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtDetailBatchId As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtDetailRecipient As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtDetailMessageKind As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtDetailSource As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtDetailAssignedDevice As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtDetailStatus As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtDetailAttempts As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtDetailProviderMessageId As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtDetailProviderStatus As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtDetailDiagnostic As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtDetailCreatedUtc As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtDetailCompletedUtc As DevExpress.XtraEditors.TextEdit
    Friend WithEvents MemoQueueUserMessage As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents BtnShowQueueTechnicalDetails As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents QueueTechnicalGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents QueueTechnicalLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OutboxEventsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents OutboxEventsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents OutboxEventsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents LblQueueNote As DevExpress.XtraEditors.LabelControl
End Class
