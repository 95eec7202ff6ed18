Partial Class FrmInvoiceExpenseEditor
    Inherits DevExpress.XtraEditors.XtraForm

End Class
