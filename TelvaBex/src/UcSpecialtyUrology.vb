' Routes clear-button presses and key presses from five editors, plus value changes of the
' residual-volume editor, to shared ClinicalSpecialtyEditorBehavior handlers.
Partial Public Class UcSpecialtyUrology
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' One handler serves all five editors, so a new editor gets this behavior only once it is
    ''' added to the Handles list.
    ''' </summary>
    Private Sub ClearButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SpUrologySymptomPattern.ButtonClick, SpUrologyVisibleHematuria.ButtonClick, SpUrologyCatheterType.ButtonClick, SpUrologyResidualVolumeMl.ButtonClick, SpUrologyReviewDate.ButtonClick
        ClinicalSpecialtyEditorBehavior.ClearButton(sender, e)
    End Sub

    Private Sub ClearEditorKeyDown(sender As Object, e As KeyEventArgs) Handles SpUrologySymptomPattern.KeyDown, SpUrologyVisibleHematuria.KeyDown, SpUrologyCatheterType.KeyDown, SpUrologyResidualVolumeMl.KeyDown, SpUrologyReviewDate.KeyDown
        ClinicalSpecialtyEditorBehavior.ClearKey(sender, e)
    End Sub

    ''' <summary>
    ''' Only the residual-volume editor is wired here, and ChangingEventArgs can cancel an edit
    ''' before it is applied.
    ''' </summary>
    Private Sub NumberValueChanging(sender As Object, e As DevExpress.XtraEditors.Controls.ChangingEventArgs) Handles SpUrologyResidualVolumeMl.EditValueChanging
        ClinicalSpecialtyEditorBehavior.ValidateNumberChange(sender, e)
    End Sub
End Class
