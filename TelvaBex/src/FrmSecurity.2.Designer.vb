Partial Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PermissionActions As DevExpress.XtraEditors.CheckedListBoxControl
    Friend WithEvents PermissionScope As DevExpress.XtraEditors.ImageComboBoxEdit
    Friend WithEvents PermissionScopeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PermissionDetailTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PermissionGrantFunction As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PermissionRevokeFunction As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PermissionFunctionTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PermissionEmpty As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PermissionAllActions As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents PermissionDepartmentsTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PermissionWorkbenchImages As DevExpress.Utils.SvgImageCollection
    Friend WithEvents PermissionBooksEditor As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents PermissionNoBooksEditor As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents LegacyFunctionBooks As DevExpress.XtraEditors.SimpleButton

    Friend ReadOnly Property PermissionSummary As DevExpress.XtraEditors.LabelControl
        Get
            Return StatusLabel
        End Get
    End Property
End Class
