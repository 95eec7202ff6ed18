Partial Public Class FrmVelratoStudio
    Inherits DevExpress.XtraEditors.XtraForm

End Class
