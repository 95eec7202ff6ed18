Partial Public Class FrmSilaStudio
    Inherits DevExpress.XtraEditors.XtraForm

End Class
