''' <summary>
''' Routes the emergency editors' clear-button clicks and key presses, and edits to the fluids
''' amount, to shared ClinicalSpecialtyEditorBehavior handlers, keeping no state of its own.
''' </summary>
Public Class UcSpecialtyEmergency

    ''' <summary>
    ''' Five editors share this handler, which passes the sender on, so a new editor joins by adding
    ''' its ButtonClick to Handles.
    ''' </summary>
    Private Sub ClearButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SpEmergencyArrivalDate.ButtonClick, SpEmergencyArrivalMode.ButtonClick, SpEmergencyReviewPriority.ButtonClick, SpEmergencyFluidsGivenMl.ButtonClick, SpEmergencyDisposition.ButtonClick
        ClinicalSpecialtyEditorBehavior.ClearButton(sender, e)
    End Sub

    Private Sub ClearEditorKeyDown(sender As Object, e As KeyEventArgs) Handles SpEmergencyArrivalDate.KeyDown, SpEmergencyArrivalMode.KeyDown, SpEmergencyReviewPriority.KeyDown, SpEmergencyFluidsGivenMl.KeyDown, SpEmergencyDisposition.KeyDown
        ClinicalSpecialtyEditorBehavior.ClearKey(sender, e)
    End Sub

    ''' <summary>
    ''' Only the fluids field is checked, before its new value is applied.
    ''' </summary>
    Private Sub NumberValueChanging(sender As Object, e As DevExpress.XtraEditors.Controls.ChangingEventArgs) Handles SpEmergencyFluidsGivenMl.EditValueChanging
        ClinicalSpecialtyEditorBehavior.ValidateNumberChange(sender, e)
    End Sub
End Class
