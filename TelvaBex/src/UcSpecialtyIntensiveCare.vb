''' <summary>
''' Forwards button, key and value-changing events from the intensive care editors to shared methods
''' in ClinicalSpecialtyEditorBehavior, passing sender and event arguments unchanged, so this
''' control holds no state of its own.
''' </summary>
Public Class UcSpecialtyIntensiveCare

    ''' <summary>
    ''' One handler serves all seven editors; the sender tells the shared method which editor raised
    ''' the event.
    ''' </summary>
    Private Sub ClearButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SpIntensiveCareAirwayDevice.ButtonClick, SpIntensiveCareRespiratorySupport.ButtonClick, SpIntensiveCareInspiredOxygenPercent.ButtonClick, SpIntensiveCarePeepCmH2O.ButtonClick, SpIntensiveCareFluidInputMl.ButtonClick, SpIntensiveCareFluidOutputMl.ButtonClick, SpIntensiveCareFluidIntervalHours.ButtonClick
        ClinicalSpecialtyEditorBehavior.ClearButton(sender, e)
    End Sub

    Private Sub ClearEditorKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SpIntensiveCareAirwayDevice.KeyDown, SpIntensiveCareRespiratorySupport.KeyDown, SpIntensiveCareInspiredOxygenPercent.KeyDown, SpIntensiveCarePeepCmH2O.KeyDown, SpIntensiveCareFluidInputMl.KeyDown, SpIntensiveCareFluidOutputMl.KeyDown, SpIntensiveCareFluidIntervalHours.KeyDown
        ClinicalSpecialtyEditorBehavior.ClearKey(sender, e)
    End Sub

    ''' <summary>
    ''' Only the five numeric editors are hooked here, so edits to airway device and respiratory
    ''' support skip this check.
    ''' </summary>
    Private Sub NumberValueChanging(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ChangingEventArgs) Handles SpIntensiveCareInspiredOxygenPercent.EditValueChanging, SpIntensiveCarePeepCmH2O.EditValueChanging, SpIntensiveCareFluidInputMl.EditValueChanging, SpIntensiveCareFluidOutputMl.EditValueChanging, SpIntensiveCareFluidIntervalHours.EditValueChanging
        ClinicalSpecialtyEditorBehavior.ValidateNumberChange(sender, e)
    End Sub

End Class
