Partial Class FrmSilaSyncCenter
    Inherits DevExpress.XtraEditors.XtraForm

    '=== Sync Worker group ===

End Class
