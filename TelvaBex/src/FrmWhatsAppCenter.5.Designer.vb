Partial Class FrmWhatsAppCenter
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents BulkAdvancedOptionsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BulkOptionsLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ChkBulkValidateNumbers As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkBulkRetryDefiniteFailures As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LblDelayMinCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpinDelayMinSeconds As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LblDelayMaxCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpinDelayMaxSeconds As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents ChkBulkPeriodicPause As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents LblPauseEveryCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpinPauseEveryCount As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LblPauseMinCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpinPauseMinSeconds As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LblPauseMaxCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SpinPauseMaxSeconds As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents BulkHeaderCommands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnImportRecipients As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAddRecipient As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRemoveRows As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSelectAll As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDeselectAll As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnVerifyRecipients As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnExportRecipients As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnToggleBulkAdvanced As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BulkGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents BulkView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents BulkProgressLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LblBulkReview As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BulkProgress As DevExpress.XtraEditors.ProgressBarControl
    Friend WithEvents LblBulkWaitingCount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblBulkInProgressCount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblBulkProviderAcceptedCount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblBulkNotCompletedCount As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BatchRefreshTimer As System.Windows.Forms.Timer
    Friend WithEvents TxtTemplateSearch As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TxtRuleSearch As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnRefreshTemplates As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefreshRules As DevExpress.XtraEditors.SimpleButton
End Class
