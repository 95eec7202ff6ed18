' Forwards button clicks and key presses from the three home-care visit editors to shared
' ClinicalSpecialtyEditorBehavior routines, passing sender and event arguments through unchanged.
Imports System.Windows.Forms

Public Class UcSpecialtyHomeCare
    ''' <summary>
    ''' One handler serves all three editors, so the shared routine relies on sender to tell which
    ''' editor fired.
    ''' </summary>
    Private Sub ClearButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles SpHomeCareVisitDate.ButtonClick, SpHomeCareVisitSetting.ButtonClick, SpHomeCareNextVisitDate.ButtonClick
        ClinicalSpecialtyEditorBehavior.ClearButton(sender, e)
    End Sub

    Private Sub ClearEditorKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles SpHomeCareVisitDate.KeyDown, SpHomeCareVisitSetting.KeyDown, SpHomeCareNextVisitDate.KeyDown
        ClinicalSpecialtyEditorBehavior.ClearKey(sender, e)
    End Sub
End Class
