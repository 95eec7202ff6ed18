' Forwards button-click, key-down and value-changing events from four cardiorespiratory editors to
' shared ClinicalSpecialtyEditorBehavior helpers, so this part of the control holds no state of
' its own.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Partial Public Class UcSpecialtyCardiorespiratory

    ''' <summary>
    ''' One handler serves all four editors, so the helper must tell them apart by sender.
    ''' </summary>
    Private Sub ClearButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles SpCardiorespiratoryBreathlessnessContext.ButtonClick, SpCardiorespiratoryExerciseDistanceM.ButtonClick, SpCardiorespiratoryOxygenDevice.ButtonClick, SpCardiorespiratoryOxygenFlowLMin.ButtonClick
        ClinicalSpecialtyEditorBehavior.ClearButton(sender, e)
    End Sub

    ''' <summary>
    ''' The Handles list matches the button-click handler's list, so add any new editor to both.
    ''' </summary>
    Private Sub ClearEditorKeyDown(sender As Object, e As KeyEventArgs) Handles SpCardiorespiratoryBreathlessnessContext.KeyDown, SpCardiorespiratoryExerciseDistanceM.KeyDown, SpCardiorespiratoryOxygenDevice.KeyDown, SpCardiorespiratoryOxygenFlowLMin.KeyDown
        ClinicalSpecialtyEditorBehavior.ClearKey(sender, e)
    End Sub

    ''' <summary>
    ''' Only the distance and oxygen-flow editors are routed through this number check.
    ''' </summary>
    Private Sub NumberValueChanging(sender As Object, e As ChangingEventArgs) Handles SpCardiorespiratoryExerciseDistanceM.EditValueChanging, SpCardiorespiratoryOxygenFlowLMin.EditValueChanging
        ClinicalSpecialtyEditorBehavior.ValidateNumberChange(sender, e)
    End Sub

End Class
