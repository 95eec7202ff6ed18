''' <summary>
''' Passes the clear-button and key-down events of five vascular editors to shared
''' ClinicalSpecialtyEditorBehavior routines. Only the walking distance and the two ankle-brachial
''' index editors also send their value changes through number validation.
''' </summary>
Public Class UcSpecialtyVascular
    Private Sub ClearButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SpVascularLaterality.ButtonClick, SpVascularWalkingDistanceM.ButtonClick, SpVascularRightAnkleBrachialIndex.ButtonClick, SpVascularLeftAnkleBrachialIndex.ButtonClick, SpVascularReviewDate.ButtonClick
        ClinicalSpecialtyEditorBehavior.ClearButton(sender, e)
    End Sub

    Private Sub ClearEditorKeyDown(sender As Object, e As KeyEventArgs) Handles SpVascularLaterality.KeyDown, SpVascularWalkingDistanceM.KeyDown, SpVascularRightAnkleBrachialIndex.KeyDown, SpVascularLeftAnkleBrachialIndex.KeyDown, SpVascularReviewDate.KeyDown
        ClinicalSpecialtyEditorBehavior.ClearKey(sender, e)
    End Sub

    ''' <summary>
    ''' Laterality and review date are not listed in this Handles clause, so their edits skip the
    ''' number check.
    ''' </summary>
    Private Sub NumberValueChanging(sender As Object, e As DevExpress.XtraEditors.Controls.ChangingEventArgs) Handles SpVascularWalkingDistanceM.EditValueChanging, SpVascularRightAnkleBrachialIndex.EditValueChanging, SpVascularLeftAnkleBrachialIndex.EditValueChanging
        ClinicalSpecialtyEditorBehavior.ValidateNumberChange(sender, e)
    End Sub
End Class
