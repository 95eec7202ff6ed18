' Handles events for a clinical history-and-physical checklist control built from DevExpress
' editors, keeping entered values consistent while the user types and clicks. Shared clear logic
' lets a delete button or a key combination blank any wired editor. Checked lists that have an
' exclusive option, looked up by control name in GeneralHistoryPhysicalFields, keep that option
' apart from every other option. Spin editors reject text that does not parse or falls outside
' their limits, and any change to weight or height recomputes BMI through TryPositiveMeasurement.
' The updatingChecks flag stops the exclusive-option handler from reacting to its own
' SetItemChecked calls.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports System.Globalization

Partial Public Class UcGeneralPhysicalChecklist
    Inherits DevExpress.XtraEditors.XtraUserControl

    'Required by the Windows Form Designer

    Private Sub ClearButtonClick(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) Handles HpInformationSource.ButtonClick,
                                                                                                          HpInformationReliability.ButtonClick,
                                                                                                          HpOnset.ButtonClick,
                                                                                                          HpCourse.ButtonClick,
                                                                                                          HpHpiSeverity.ButtonClick,
                                                                                                          HpCharacter.ButtonClick,
                                                                                                          HpVisitType.ButtonClick,
                                                                                                          HpGeneralAppearance.ButtonClick,
                                                                                                          HpConsciousness.ButtonClick,
                                                                                                          HpNutrition.ButtonClick,
                                                                                                          HpPallor.ButtonClick,
                                                                                                          HpJaundice.ButtonClick,
                                                                                                          HpCyanosis.ButtonClick,
                                                                                                          HpClubbing.ButtonClick,
                                                                                                          HpEdema.ButtonClick,
                                                                                                          HpLymphNodes.ButtonClick,
                                                                                                          HpSystolicBp.ButtonClick,
                                                                                                          HpDiastolicBp.ButtonClick,
                                                                                                          HpHeartRate.ButtonClick,
                                                                                                          HpRespiratoryRate.ButtonClick,
                                                                                                          HpTemperature.ButtonClick,
                                                                                                          HpSpo2.ButtonClick,
                                                                                                          HpWeightKg.ButtonClick,
                                                                                                          HpHeightCm.ButtonClick,
                                                                                                          HpExamHeadNeck.ButtonClick,
                                                                                                          HpPainPresent.ButtonClick,
                                                                                                          HpPainScore.ButtonClick,
                                                                                                          HpMobility.ButtonClick

        ' The cast expects every wired sender to derive from BaseEdit; a control of another type
        ' would raise InvalidCastException here.
        Dim editor As BaseEdit = CType(sender, BaseEdit)

        ' Only a button of the Delete kind clears the value, so drop-down and spin buttons keep
        ' their normal behavior, and disabled or read-only editors are never blanked.
        If editor.Enabled AndAlso
           Not editor.Properties.ReadOnly AndAlso
           e.Button.Kind = ButtonPredefines.Delete Then
            ' For spin editors this Nothing passes through NumberValueChanging, which returns
            ' early on empty values, so a clear is never cancelled by the range check.
            editor.EditValue = Nothing
        End If
    End Sub

    Private Sub ClearEditorKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles HpInformationSource.KeyDown,
                                                                                                   HpInformationReliability.KeyDown,
                                                                                                   HpOnset.KeyDown,
                                                                                                   HpCourse.KeyDown,
                                                                                                   HpHpiSeverity.KeyDown,
                                                                                                   HpCharacter.KeyDown,
                                                                                                   HpVisitType.KeyDown,
                                                                                                   HpGeneralAppearance.KeyDown,
                                                                                                   HpConsciousness.KeyDown,
                                                                                                   HpNutrition.KeyDown,
                                                                                                   HpPallor.KeyDown,
                                                                                                   HpJaundice.KeyDown,
                                                                                                   HpCyanosis.KeyDown,
                                                                                                   HpClubbing.KeyDown,
                                                                                                   HpEdema.KeyDown,
                                                                                                   HpLymphNodes.KeyDown,
                                                                                                   HpSystolicBp.KeyDown,
                                                                                                   HpDiastolicBp.KeyDown,
                                                                                                   HpHeartRate.KeyDown,
                                                                                                   HpRespiratoryRate.KeyDown,
                                                                                                   HpTemperature.KeyDown,
                                                                                                   HpSpo2.KeyDown,
                                                                                                   HpWeightKg.KeyDown,
                                                                                                   HpHeightCm.KeyDown,
                                                                                                   HpExamHeadNeck.KeyDown,
                                                                                                   HpPainPresent.KeyDown,
                                                                                                   HpPainScore.KeyDown,
                                                                                                   HpMobility.KeyDown

        Dim editor As BaseEdit = CType(sender, BaseEdit)
        ' Two separate rules apply: in a ComboBoxEdit a plain Delete or Backspace blanks the whole
        ' value, while in any editor only Ctrl+Delete does, so plain Delete in a spin or text
        ' editor still removes single characters.
        If editor.Enabled AndAlso Not editor.Properties.ReadOnly AndAlso
            ((TypeOf editor Is ComboBoxEdit AndAlso (e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back)) OrElse
             (e.Control AndAlso e.KeyCode = Keys.Delete)) Then
            editor.EditValue = Nothing
            ' Handled and SuppressKeyPress keep the key from reaching the editor's own text
            ' handling, so Backspace does not also try to delete a character from the value just
            ' cleared.
            e.Handled = True
            e.SuppressKeyPress = True
        End If
    End Sub

    ''' <summary>
    ''' Keeps one configured option exclusive. For example, with items A, B and X where X is
    ''' exclusive: checking X while A and B are checked unchecks A and B, while checking A when X is
    ''' checked unchecks only X and leaves B alone.
    ''' </summary>
    Private Sub ExclusiveItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles HpExamRespiratory.ItemCheck,
                                                                                                   HpExamCardiovascular.ItemCheck,
                                                                                                   HpExamMusculoskeletal.ItemCheck,
                                                                                                   HpExamSkin.ItemCheck
        ' SetItemChecked below raises ItemCheck again, so the flag blocks that reentry, and
        ' unchecking never needs any other item changed.
        If updatingChecks OrElse e.State <> CheckState.Checked Then Return

        Dim checkedList As CheckedListBoxControl = CType(sender, CheckedListBoxControl)
        ' The field is found by the control's Name, so lists without an entry or without an
        ' ExclusiveOption are left unrestricted.
        Dim field = GeneralHistoryPhysicalFields.Find(checkedList.Name)
        If field Is Nothing OrElse String.IsNullOrEmpty(field.ExclusiveOption) Then Return

        ' Item values are turned into invariant-culture strings so they can be compared with the
        ' ExclusiveOption text whatever type the values are stored as.
        Dim selectedValue = Convert.ToString(CType(checkedList.Items(e.Index), ListBoxItem).Value, CultureInfo.InvariantCulture)
        updatingChecks = True
        Try
            For i As Integer = 0 To checkedList.Items.Count - 1
                ' The item being checked is skipped because its new state comes from e.State and
                ' is not applied yet.
                If i = e.Index Then Continue For
                Dim itemValue = Convert.ToString(CType(checkedList.Items(i), ListBoxItem).Value, CultureInfo.InvariantCulture)
                ' Either the item just checked is the exclusive one, which clears everything else,
                ' or the other item is the exclusive one, which clears only that item.
                If selectedValue = field.ExclusiveOption OrElse itemValue = field.ExclusiveOption Then
                    checkedList.SetItemChecked(i, False)
                End If
            Next
        Finally
            ' Resetting the flag in Finally ensures that an exception during unchecking cannot
            ' leave exclusivity turned off for every later click.
            updatingChecks = False
        End Try
    End Sub

    ''' <summary>
    ''' Blank input is let through so that the clear handlers above can empty a spin editor; any
    ''' other text must parse and fit the editor's limits, or the change is cancelled and the
    ''' previous value stays.
    ''' </summary>
    Private Sub NumberValueChanging(ByVal sender As Object, ByVal e As ChangingEventArgs) Handles HpHpiSeverity.EditValueChanging,
                                                                                                  HpSystolicBp.EditValueChanging,
                                                                                                  HpDiastolicBp.EditValueChanging,
                                                                                                  HpHeartRate.EditValueChanging,
                                                                                                  HpRespiratoryRate.EditValueChanging,
                                                                                                  HpTemperature.EditValueChanging,
                                                                                                  HpSpo2.EditValueChanging,
                                                                                                  HpWeightKg.EditValueChanging,
                                                                                                  HpHeightCm.EditValueChanging,
                                                                                                  HpPainScore.EditValueChanging
        If e.NewValue Is Nothing OrElse Convert.IsDBNull(e.NewValue) OrElse
           String.IsNullOrWhiteSpace(Convert.ToString(e.NewValue, CultureInfo.CurrentCulture)) Then Return

        Dim editor As SpinEdit = CType(sender, SpinEdit)
        Dim number As Decimal

        ' The value is parsed with the current culture and NumberStyles.Number, which allows a
        ' sign, group separators and a decimal point but not an exponent; in an en-US culture
        ' "1,234.5" becomes 1234.5.
        If Decimal.TryParse(Convert.ToString(e.NewValue, CultureInfo.CurrentCulture), NumberStyles.Number, CultureInfo.CurrentCulture, number) = False Then
            e.Cancel = True
            Return
        End If

        ' Both limits are inclusive: with MinValue 0 and MaxValue 300, the value 300 is accepted
        ' and 300.1 is rejected.
        e.Cancel = number < editor.Properties.MinValue OrElse number > editor.Properties.MaxValue
    End Sub

    Private Sub MeasurementsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles HpWeightKg.EditValueChanged, HpHeightCm.EditValueChanged
        ' The editors can be Nothing if this handler runs before the designer has created every
        ' control, so it returns without touching BMI.
        If HpBmi Is Nothing OrElse HpWeightKg Is Nothing OrElse HpHeightCm Is Nothing Then Return

        Dim weightKg As Decimal
        Dim heightCm As Decimal
        ' A missing, non-numeric, zero or negative weight or height blanks BMI instead of leaving
        ' a value computed from older inputs.
        If Not TryPositiveMeasurement(HpWeightKg.EditValue, weightKg) OrElse
           Not TryPositiveMeasurement(HpHeightCm.EditValue, heightCm) Then
            HpBmi.EditValue = Nothing
            Return
        End If

        ' BMI is kilograms over height in meters squared: 70 kg and 175 cm give 1.75 m, 1.75
        ' squared is 3.0625, and 70 divided by 3.0625 is about 22.857.
        Dim heightMeters As Double = CDbl(heightCm) / 100.0R
        Dim bmi As Double = CDbl(weightKg) / (heightMeters * heightMeters)

        ' A tiny positive height can push the quotient beyond the Decimal range, and the Decimal
        ' constructor would then throw OverflowException, so such results blank the field.
        If Double.IsNaN(bmi) OrElse Double.IsInfinity(bmi) OrElse
           bmi >= CDbl(Decimal.MaxValue) Then
            HpBmi.EditValue = Nothing
            Return
        End If

        ' Rounding away from zero makes an exact midpoint such as 22.845 become 22.85, where the
        ' default banker's rounding would give 22.84.
        HpBmi.EditValue = Math.Round(New Decimal(bmi), 2, MidpointRounding.AwayFromZero)
    End Sub

    ''' <summary>
    ''' Applies the same nullable, culture-aware parse as NumberValueChanging, but returns True only
    ''' for values greater than zero. Number may still hold a parsed negative or zero value when
    ''' False is returned, so callers must ignore it in that case.
    ''' </summary>
    Private Shared Function TryPositiveMeasurement(ByVal value As Object, ByRef number As Decimal) As Boolean
        If value Is Nothing OrElse Convert.IsDBNull(value) OrElse
           Not Decimal.TryParse(Convert.ToString(value, CultureInfo.CurrentCulture), NumberStyles.Number, CultureInfo.CurrentCulture, number) Then
            Return False
        End If

        Return number > 0D
    End Function

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The standard designer disposal pattern releases the components container only when
        ' called from Dispose rather than from a finalizer.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The base call runs in Finally so the control's own handles are released even if
            ' disposing a component throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
