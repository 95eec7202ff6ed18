' Routes events from four pathology editors to shared ClinicalSpecialtyEditorBehavior routines, so
' this control holds no editor logic of its own.
Imports DevExpress.XtraEditors.Controls

Public Class UcSpecialtyPathology

    ''' <summary>
    ''' The sender is passed through so one shared routine can serve all four editors.
    ''' </summary>
    Private Sub ClearButtonClick(sender As Object, e As ButtonPressedEventArgs) _
        Handles SpPathologyRequestFocus.ButtonClick, SpPathologyCollectionDate.ButtonClick, SpPathologyContainerCount.ButtonClick, SpPathologySpecimenAdequacy.ButtonClick
        ClinicalSpecialtyEditorBehavior.ClearButton(sender, e)
    End Sub

    Private Sub ClearEditorKeyDown(sender As Object, e As KeyEventArgs) _
        Handles SpPathologyRequestFocus.KeyDown, SpPathologyCollectionDate.KeyDown, SpPathologyContainerCount.KeyDown, SpPathologySpecimenAdequacy.KeyDown
        ClinicalSpecialtyEditorBehavior.ClearKey(sender, e)
    End Sub

    ''' <summary>
    ''' Only the container count editor has its value changes checked by the number routine.
    ''' </summary>
    Private Sub NumberValueChanging(sender As Object, e As ChangingEventArgs) _
        Handles SpPathologyContainerCount.EditValueChanging
        ClinicalSpecialtyEditorBehavior.ValidateNumberChange(sender, e)
    End Sub

End Class
