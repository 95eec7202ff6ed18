Partial Class FrmGarmetraAmal
    Inherits DevExpress.XtraEditors.XtraForm
End Class
