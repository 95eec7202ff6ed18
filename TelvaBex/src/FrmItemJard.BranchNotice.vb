''' <summary>The notice the stock count shows after load when its book belongs to another branch.</summary>
Partial Public Class FrmItemJard

    Private Sub ShowMasterBookBranchModeMessage()
        If IsDisposed Then Return
        DevExpress.XtraEditors.XtraMessageBox.Show(Me, "أنت تعمل في دفتر جرد لفرع آخر؛ ما يُحفظ فيه يُسجَّل على ذلك الفرع.", "دفتر فرع آخر", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

End Class
