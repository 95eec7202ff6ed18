' Hands the radiology editors' button clicks, key presses and measured-finding edits to shared
' ClinicalSpecialtyEditorBehavior routines, keeping no logic here.
Imports DevExpress.XtraEditors.Controls

Public Class UcSpecialtyRadiology

    ''' <summary>
    ''' The same six editors are listed here and in the KeyDown handler, so an editor added to only
    ''' one list gets half the handling.
    ''' </summary>
    Private Sub ClearButtonClick(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) Handles SpRadiologyModality.ButtonClick, SpRadiologyStudyDate.ButtonClick, SpRadiologyComparisonDate.ButtonClick, SpRadiologyContrastUse.ButtonClick, SpRadiologyMeasuredFindingMm.ButtonClick, SpRadiologyCommunicationDate.ButtonClick
        ClinicalSpecialtyEditorBehavior.ClearButton(sender, e)
    End Sub

    Private Sub ClearEditorKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles SpRadiologyModality.KeyDown, SpRadiologyStudyDate.KeyDown, SpRadiologyComparisonDate.KeyDown, SpRadiologyContrastUse.KeyDown, SpRadiologyMeasuredFindingMm.KeyDown, SpRadiologyCommunicationDate.KeyDown
        ClinicalSpecialtyEditorBehavior.ClearKey(sender, e)
    End Sub

    ''' <summary>
    ''' Only the measured finding editor is wired to number validation.
    ''' </summary>
    Private Sub NumberValueChanging(ByVal sender As Object, ByVal e As ChangingEventArgs) Handles SpRadiologyMeasuredFindingMm.EditValueChanging
        ClinicalSpecialtyEditorBehavior.ValidateNumberChange(sender, e)
    End Sub
End Class
