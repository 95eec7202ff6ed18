' Routes the button clicks, key presses and value changes of this control's physiotherapy editors
' to shared routines in ClinicalSpecialtyEditorBehavior, passing each event's sender and arguments
' on unchanged.
Imports DevExpress.XtraEditors.Controls

Public Class UcSpecialtyPhysiotherapy
    ''' <summary>
    ''' One handler serves all six editors, so the sender is what tells the shared routine which
    ''' editor's button was pressed.
    ''' </summary>
    Private Sub ClearButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles SpPhysiotherapyMobilityAid.ButtonClick, SpPhysiotherapyRangeOfMotionDegrees.ButtonClick, SpPhysiotherapyLaterality.ButtonClick, SpPhysiotherapyWalkingDistanceM.ButtonClick, SpPhysiotherapySessionMinutes.ButtonClick, SpPhysiotherapyReviewDate.ButtonClick
        ClinicalSpecialtyEditorBehavior.ClearButton(sender, e)
    End Sub

    ''' <summary>
    ''' KeyDown is wired for the same six editors as the button handler.
    ''' </summary>
    Private Sub ClearEditorKeyDown(sender As Object, e As KeyEventArgs) Handles SpPhysiotherapyMobilityAid.KeyDown, SpPhysiotherapyRangeOfMotionDegrees.KeyDown, SpPhysiotherapyLaterality.KeyDown, SpPhysiotherapyWalkingDistanceM.KeyDown, SpPhysiotherapySessionMinutes.KeyDown, SpPhysiotherapyReviewDate.KeyDown
        ClinicalSpecialtyEditorBehavior.ClearKey(sender, e)
    End Sub

    ''' <summary>
    ''' Only the three numeric editors are wired here, so mobility aid, laterality and review date
    ''' changes skip this check.
    ''' </summary>
    Private Sub NumberValueChanging(sender As Object, e As ChangingEventArgs) Handles SpPhysiotherapyRangeOfMotionDegrees.EditValueChanging, SpPhysiotherapyWalkingDistanceM.EditValueChanging, SpPhysiotherapySessionMinutes.EditValueChanging
        ClinicalSpecialtyEditorBehavior.ValidateNumberChange(sender, e)
    End Sub

End Class
