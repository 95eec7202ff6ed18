' Adds clearing, exclusive-choice and range rules to the editors of a general history checklist
' control. Clear buttons, plus Delete/Backspace or Ctrl+Delete, reset an editable editor's value
' to Nothing. Checked lists look up their field by control name through
' GeneralHistoryPhysicalFields to find an exclusive option. Checking that option unchecks
' conflicting items. Spin editors reject typed values outside their minimum and maximum. The
' updatingChecks flag stops the exclusive-check handler from reacting to its own unchecking.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows.Forms

Public Class UcGeneralHistoryChecklist

    ''' <summary>
    ''' Set only while ExclusiveItemCheck unchecks other items, because SetItemChecked raises
    ''' ItemCheck again; the Finally resets it even if unchecking throws.
    ''' </summary>
    Private updatingChecks As Boolean

    Private Sub ClearButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles HpSurgeryAdmissionStatus.ButtonClick, HpSurgeryAdmissionDate.ButtonClick, HpSurgicalComplications.ButtonClick, HpMedicationStatus.ButtonClick, HpAllergySeverity.ButtonClick, HpSmokingAmountPerDay.ButtonClick, HpSmokingYears.ButtonClick, HpSmokingPackYears.ButtonClick, HpDrugUse.ButtonClick, HpExposure.ButtonClick, HpLivingSupport.ButtonClick
        Dim editor As DevExpress.XtraEditors.BaseEdit = DirectCast(sender, DevExpress.XtraEditors.BaseEdit)
        ' Disabled or read-only editors ignore clear requests, so locked values are not erased.
        If Not editor.Enabled OrElse editor.Properties.ReadOnly Then
            Return
        End If
        ' Only the predefined Clear button clears; any other button on the same editor is left
        ' alone.
        If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Clear Then
            editor.EditValue = Nothing
        End If
    End Sub

    Private Sub ClearEditorKeyDown(sender As Object, e As KeyEventArgs) Handles HpSurgeryAdmissionStatus.KeyDown, HpSurgeryAdmissionDate.KeyDown, HpSurgicalComplications.KeyDown, HpMedicationStatus.KeyDown, HpAllergySeverity.KeyDown, HpSmokingAmountPerDay.KeyDown, HpSmokingYears.KeyDown, HpSmokingPackYears.KeyDown, HpDrugUse.KeyDown, HpExposure.KeyDown, HpLivingSupport.KeyDown
        Dim editor As DevExpress.XtraEditors.BaseEdit = DirectCast(sender, DevExpress.XtraEditors.BaseEdit)
        If Not editor.Enabled OrElse editor.Properties.ReadOnly Then
            Return
        End If
        ' In other editors, plain Delete and Backspace keep their normal text-editing role.
        ' Ctrl+Delete clears any of the listed editors.
        Dim clearKey As Boolean = TypeOf editor Is DevExpress.XtraEditors.ComboBoxEdit AndAlso (e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back)
        Dim clearShortcut As Boolean = e.Control AndAlso e.KeyCode = Keys.Delete
        If clearKey OrElse clearShortcut Then
            editor.EditValue = Nothing
            ' Handled and SuppressKeyPress stop the editor from also processing the key after its
            ' value has been cleared.
            e.Handled = True
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub ExclusiveItemCheck(sender As Object, e As DevExpress.XtraEditors.Controls.ItemCheckEventArgs) Handles HpPastConditions.ItemCheck, HpAllergyTypes.ItemCheck, HpFamilyConditions.ItemCheck
        If updatingChecks Then
            Return
        End If
        ' Only a newly checked item can conflict with others; unchecking an item never cascades.
        If e.State <> CheckState.Checked Then
            Return
        End If
        Dim list As DevExpress.XtraEditors.CheckedListBoxControl = DirectCast(sender, DevExpress.XtraEditors.CheckedListBoxControl)
        Dim field As GeneralHistoryPhysicalField = GeneralHistoryPhysicalFields.Find(list.Name)
        ' Lists with no configured exclusive option behave as plain multi-select lists.
        If field Is Nothing OrElse String.IsNullOrEmpty(field.ExclusiveOption) Then
            Return
        End If
        Dim changedValue As String = Convert.ToString(list.Items(e.Index).Value, CultureInfo.InvariantCulture)
        updatingChecks = True
        Try
            For i As Integer = 0 To list.Items.Count - 1
                If i = e.Index Then
                    Continue For
                End If
                Dim otherValue As String = Convert.ToString(list.Items(i).Value, CultureInfo.InvariantCulture)
                Dim shouldUncheck As Boolean
                ' Allergy types use a fixed pair: checking NKDA unchecks Drug and checking Drug
                ' unchecks NKDA. Other allergy items are untouched whatever ExclusiveOption holds.
                If field.Key = "HpAllergyTypes" Then
                    shouldUncheck = (changedValue = "NKDA" AndAlso otherValue = "Drug") OrElse (changedValue = "Drug" AndAlso otherValue = "NKDA")
                Else
                    ' Example: if ExclusiveOption is "None", checking "None" unchecks every other
                    ' item, and checking any other item unchecks "None".
                    shouldUncheck = changedValue = field.ExclusiveOption OrElse otherValue = field.ExclusiveOption
                End If
                If shouldUncheck Then
                    list.SetItemChecked(i, False)
                End If
            Next
        Finally
            updatingChecks = False
        End Try
    End Sub

    Private Sub NumberValueChanging(sender As Object, e As DevExpress.XtraEditors.Controls.ChangingEventArgs) Handles HpSmokingAmountPerDay.EditValueChanging, HpSmokingYears.EditValueChanging, HpSmokingPackYears.EditValueChanging
        ' Nothing, DBNull and whitespace pass through, so the field can still be cleared.
        If e.NewValue Is Nothing OrElse Convert.IsDBNull(e.NewValue) Then
            Return
        End If
        If String.IsNullOrWhiteSpace(Convert.ToString(e.NewValue, CultureInfo.CurrentCulture)) Then
            Return
        End If
        Dim spin As DevExpress.XtraEditors.SpinEdit = DirectCast(sender, DevExpress.XtraEditors.SpinEdit)
        Dim parsed As Decimal
        ' Text that does not parse as a number in the current culture is rejected outright.
        If Not Decimal.TryParse(Convert.ToString(e.NewValue, CultureInfo.CurrentCulture), NumberStyles.Number, CultureInfo.CurrentCulture, parsed) Then
            e.Cancel = True
            Return
        End If
        ' Example: with MinValue 0 and MaxValue 100, typing 120 cancels the change and the editor
        ' keeps its previous value.
        e.Cancel = parsed < spin.Properties.MinValue OrElse parsed > spin.Properties.MaxValue
    End Sub

End Class
