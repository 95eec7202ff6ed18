' Wires the button clicks and key presses of four inpatient editors on this DevExpress user
' control to shared routines in ClinicalSpecialtyEditorBehavior.
Imports DevExpress.XtraEditors.Controls

Public Class UcSpecialtyInpatient
    Inherits DevExpress.XtraEditors.XtraUserControl

    ''' <summary>
    ''' One handler serves all four editors, and sender tells the shared routine which editor raised
    ''' the click.
    ''' </summary>
    Private Sub ClearButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles SpInpatientAdmissionDate.ButtonClick, SpInpatientAdmissionSource.ButtonClick, SpInpatientDischargeReadiness.ButtonClick, SpInpatientExpectedDischargeDate.ButtonClick
        ClinicalSpecialtyEditorBehavior.ClearButton(sender, e)
    End Sub

    ''' <summary>
    ''' A new editor gets this key handling only if it is added to this Handles list as well as the
    ''' one above.
    ''' </summary>
    Private Sub ClearEditorKeyDown(sender As Object, e As KeyEventArgs) Handles SpInpatientAdmissionDate.KeyDown, SpInpatientAdmissionSource.KeyDown, SpInpatientDischargeReadiness.KeyDown, SpInpatientExpectedDischargeDate.KeyDown
        ClinicalSpecialtyEditorBehavior.ClearKey(sender, e)
    End Sub
End Class
