Partial Class FrmMakhzonMelsavel
    Inherits DevExpress.XtraEditors.XtraForm

End Class
