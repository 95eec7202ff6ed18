' Routes events from three editors on this control to shared helpers in
' ClinicalSpecialtyEditorBehavior, so the control holds no editing logic of its own.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls

Public Class UcSpecialtyOperations
    ''' <summary>
    ''' One handler serves all three editors, and the sender tells the shared helper which editor
    ''' raised the event.
    ''' </summary>
    Private Sub ClearButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles SpOperationsProcedureDate.ButtonClick, SpOperationsAnesthesiaTechnique.ButtonClick, SpOperationsBloodLossMl.ButtonClick
        ClinicalSpecialtyEditorBehavior.ClearButton(sender, e)
    End Sub

    Private Sub ClearEditorKeyDown(sender As Object, e As KeyEventArgs) Handles SpOperationsProcedureDate.KeyDown, SpOperationsAnesthesiaTechnique.KeyDown, SpOperationsBloodLossMl.KeyDown
        ClinicalSpecialtyEditorBehavior.ClearKey(sender, e)
    End Sub

    ''' <summary>
    ''' Only the blood loss editor goes through the number check; the date and anesthesia editors do
    ''' not.
    ''' </summary>
    Private Sub NumberValueChanging(sender As Object, e As ChangingEventArgs) Handles SpOperationsBloodLossMl.EditValueChanging
        ClinicalSpecialtyEditorBehavior.ValidateNumberChange(sender, e)
    End Sub
End Class
