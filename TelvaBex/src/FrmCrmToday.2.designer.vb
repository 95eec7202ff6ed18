Partial Class FrmCrmToday
    Inherits DevExpress.XtraEditors.XtraForm

End Class
