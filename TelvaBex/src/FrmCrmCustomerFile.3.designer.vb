Partial Class FrmCrmCustomerFile
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents ColC_Id As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColC_Name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColC_CategoryName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColC_Priority As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColC_Status As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColC_DueDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColC_OwnerName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ContactsPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ContactsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents ContactsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColCT_Id As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCT_Name As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCT_Role As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCT_Phone As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCT_WhatsApp As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCT_Consent As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColCT_ContactId As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents MessagesPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents MessagesGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents MessagesView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColM_CreatedUtc As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColM_Recipient As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColM_MessageText As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColM_JobStatus As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColM_UserMessage As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DocumentsPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DocumentsGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents DocumentsView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents ColDoc_Id As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDoc_Caption As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDoc_DatabaseName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDoc_PeriodLabel As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ColDoc_CreatedUtc As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnActivity As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDeal As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCase As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnWhatsApp As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAssign As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnQuotation As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPartyCard As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnArchive As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnLocation As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AttachmentsPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents Attachments As UcVelratoAttachments

End Class
