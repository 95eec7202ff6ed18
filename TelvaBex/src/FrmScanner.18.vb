Partial Public Class FrmScanner
    Inherits DevExpress.XtraEditors.XtraForm
End Class
