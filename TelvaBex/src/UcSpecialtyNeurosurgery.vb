''' <summary>
''' Forwards the button clicks and key presses of three editors to shared
''' ClinicalSpecialtyEditorBehavior helpers.
''' </summary>
Public Class UcSpecialtyNeurosurgery
    ''' <summary>
    ''' One handler serves all three editors because the sender is passed on, so another editor gets
    ''' this behavior only when added to the Handles list.
    ''' </summary>
    Private Sub ClearButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles _
        SpNeurosurgeryProblemRegion.ButtonClick, SpNeurosurgeryDeficitOnsetDate.ButtonClick, SpNeurosurgeryReviewDate.ButtonClick
        ClinicalSpecialtyEditorBehavior.ClearButton(sender, e)
    End Sub

    Private Sub ClearEditorKeyDown(sender As Object, e As KeyEventArgs) Handles _
        SpNeurosurgeryProblemRegion.KeyDown, SpNeurosurgeryDeficitOnsetDate.KeyDown, SpNeurosurgeryReviewDate.KeyDown
        ClinicalSpecialtyEditorBehavior.ClearKey(sender, e)
    End Sub

End Class
