' A DevExpress user control whose four editors share clear-button and clear-key handlers, and
' whose drain output editor also sends value changes through a number check; every handler just
' passes its sender and event arguments to ClinicalSpecialtyEditorBehavior.
Partial Public Class UcSpecialtyGeneralSurgery
    Inherits DevExpress.XtraEditors.XtraUserControl

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' One handler serves all four editors because the helper receives the sender.
    ''' </summary>
    Private Sub ClearButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SpGeneralSurgeryPresentationFocus.ButtonClick, SpGeneralSurgeryReviewDate.ButtonClick, SpGeneralSurgeryBowelFunction.ButtonClick, SpGeneralSurgeryDrainOutputMl.ButtonClick
        ClinicalSpecialtyEditorBehavior.ClearButton(sender, e)
    End Sub

    Private Sub ClearEditorKeyDown(sender As Object, e As KeyEventArgs) Handles SpGeneralSurgeryPresentationFocus.KeyDown, SpGeneralSurgeryReviewDate.KeyDown, SpGeneralSurgeryBowelFunction.KeyDown, SpGeneralSurgeryDrainOutputMl.KeyDown
        ClinicalSpecialtyEditorBehavior.ClearKey(sender, e)
    End Sub

    ''' <summary>
    ''' Only the drain output editor is wired here, so the other three editors skip this check.
    ''' </summary>
    Private Sub NumberValueChanging(sender As Object, e As DevExpress.XtraEditors.Controls.ChangingEventArgs) Handles SpGeneralSurgeryDrainOutputMl.EditValueChanging
        ClinicalSpecialtyEditorBehavior.ValidateNumberChange(sender, e)
    End Sub
End Class
