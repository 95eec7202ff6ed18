''' <summary>
''' Sends the endoscopy editors' button clicks, key presses and specimen-count edits to shared
''' ClinicalSpecialtyEditorBehavior handlers, adding no editing logic here.
''' </summary>
Public Class UcSpecialtyEndoscopy
  Private Sub ClearButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles _
    SpEndoscopyProcedureType.ButtonClick,
    SpEndoscopySedationTechnique.ButtonClick,
    SpEndoscopySpecimenCount.ButtonClick,
    SpEndoscopyProcedureDate.ButtonClick
    ' Passing sender through lets one shared handler act on whichever of the four editors raised
    ' the event.
    ClinicalSpecialtyEditorBehavior.ClearButton(sender, e)
  End Sub

  Private Sub ClearEditorKeyDown(sender As Object, e As KeyEventArgs) Handles _
    SpEndoscopyProcedureType.KeyDown,
    SpEndoscopySedationTechnique.KeyDown,
    SpEndoscopySpecimenCount.KeyDown,
    SpEndoscopyProcedureDate.KeyDown
    ClinicalSpecialtyEditorBehavior.ClearKey(sender, e)
  End Sub

  Private Sub NumberValueChanging(sender As Object, e As DevExpress.XtraEditors.Controls.ChangingEventArgs) Handles _
    SpEndoscopySpecimenCount.EditValueChanging
    ' In this class, only the specimen count is wired to the number check.
    ClinicalSpecialtyEditorBehavior.ValidateNumberChange(sender, e)
  End Sub
End Class
