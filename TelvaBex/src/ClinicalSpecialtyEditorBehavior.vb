''' <summary>
''' Shared handlers for DevExpress editor events that hold no state and read only their sender and
''' event arguments. Two of them clear an editor's value, either from its Clear button or from a
''' clearing key, and skip editors that are disabled or read-only. The third vetoes a spin-edit
''' change whose text does not parse or breaks the editor's range or whole-number setting.
''' </summary>
Friend NotInheritable Class ClinicalSpecialtyEditorBehavior
    Private Sub New()
    End Sub

    Friend Shared Sub ClearButton(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs)
        Dim edit = TryCast(sender, DevExpress.XtraEditors.BaseEdit)
        If edit Is Nothing OrElse Not edit.Enabled OrElse edit.Properties.ReadOnly Then Return
        If e Is Nothing OrElse e.Button.Kind <> DevExpress.XtraEditors.Controls.ButtonPredefines.Clear Then Return
        edit.EditValue = Nothing
    End Sub

    Friend Shared Sub ClearKey(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        Dim edit = TryCast(sender, DevExpress.XtraEditors.BaseEdit)
        If edit Is Nothing OrElse Not edit.Enabled OrElse edit.Properties.ReadOnly OrElse e Is Nothing Then Return
        ' A ComboBoxEdit clears on Delete or Backspace alone, while any other editor needs
        ' Ctrl+Delete, so Backspace in a TextEdit still edits text normally.
        Dim clearRequested = If(TypeOf edit Is DevExpress.XtraEditors.ComboBoxEdit AndAlso (e.KeyCode = System.Windows.Forms.Keys.Delete OrElse e.KeyCode = System.Windows.Forms.Keys.Back), True, e.Control AndAlso e.KeyCode = System.Windows.Forms.Keys.Delete)
        If Not clearRequested Then Return
        edit.EditValue = Nothing
        ' Marking the key handled and suppressing it stops the same keystroke from also editing
        ' the text that was just cleared.
        e.Handled = True
        e.SuppressKeyPress = True
    End Sub

    Friend Shared Sub ValidateNumberChange(sender As Object, e As DevExpress.XtraEditors.Controls.ChangingEventArgs)
        ' Null, DBNull and blank values pass without a veto, so emptying the spin edit is never
        ' blocked here.
        If e Is Nothing OrElse e.NewValue Is Nothing OrElse Convert.IsDBNull(e.NewValue) OrElse String.IsNullOrWhiteSpace(Convert.ToString(e.NewValue, Globalization.CultureInfo.CurrentCulture)) Then Return
        Dim edit = TryCast(sender, DevExpress.XtraEditors.SpinEdit)
        If edit Is Nothing Then Return
        Dim value As Decimal
        ' The text is parsed in the current culture, so the decimal and group separators depend on
        ' the user's locale.
        If Not Decimal.TryParse(Convert.ToString(e.NewValue, Globalization.CultureInfo.CurrentCulture), Globalization.NumberStyles.Number, Globalization.CultureInfo.CurrentCulture, value) Then
            ' Unparseable text cancels the change and keeps the previous value.
            e.Cancel = True
            Return
        End If
        ' Rejects values outside MinValue..MaxValue (unless both are zero, meaning no limit), and
        ' fractions when IsFloatValue is off, e.g. 2.5.
        e.Cancel = ((edit.Properties.MinValue <> 0D OrElse edit.Properties.MaxValue <> 0D) AndAlso (value < edit.Properties.MinValue OrElse value > edit.Properties.MaxValue)) OrElse (Not edit.Properties.IsFloatValue AndAlso value <> Decimal.Truncate(value))
    End Sub
End Class
