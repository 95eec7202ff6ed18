''' <summary>
''' Walks a control tree and records each control's current value as text, keyed by control name,
''' for standard WinForms controls and DevExpress editors. CaptureScreenSnapshot calls itself on
''' every control that has children and merges those results before adding the container's own
''' entry. When two entries share a name, the later one replaces the earlier one. Controls whose
''' value comes out as Nothing are left out of the dictionary.
''' </summary>
Module ModuleFormData

    Public Class UIState
        ''' <summary>
        ''' Holds the captured value as text; Integer, Boolean and Date values assigned below are
        ''' converted to String when stored.
        ''' </summary>
        Public Property Value As String
    End Class

    Public Function CaptureScreenSnapshot(ByVal parent As Control) As Dictionary(Of String, UIState)
        Dim snapshot As New Dictionary(Of String, UIState)()

        For Each ctrl As Control In parent.Controls
            ' Recursive call for containers
            If ctrl.HasChildren Then
                ' Child entries are merged before the container's own entry is added, so if a
                ' child and its container share a name, the container's value wins.
                For Each pair In CaptureScreenSnapshot(ctrl)
                    snapshot(pair.Key) = pair.Value
                Next
            End If

            Dim state As New UIState()

            ' --- Handle Standard Controls ---
            If TypeOf ctrl Is TextBox Then
                state.Value = DirectCast(ctrl, TextBox).Text.Trim()

            ElseIf TypeOf ctrl Is ComboBox Then
                Dim cb = DirectCast(ctrl, ComboBox)
                ' ✅ Index only if explicitly tagged in Designer
                If cb.Tag IsNot Nothing AndAlso cb.Tag.ToString() = "index" Then
                    state.Value = cb.SelectedIndex
                Else
                    state.Value = cb.Text
                End If

            ElseIf TypeOf ctrl Is CheckBox Then
                state.Value = DirectCast(ctrl, CheckBox).Checked

            ElseIf TypeOf ctrl Is RadioButton Then
                state.Value = DirectCast(ctrl, RadioButton).Checked

            ElseIf TypeOf ctrl Is DateTimePicker Then
                ' Only the date part is kept; the time of day is dropped.
                state.Value = DirectCast(ctrl, DateTimePicker).Value.Date


                ' --- Handle DevExpress Controls ---
            ElseIf TypeOf ctrl Is DevExpress.XtraEditors.ComboBoxEdit Then
                Dim cb2 = DirectCast(ctrl, DevExpress.XtraEditors.ComboBoxEdit)
                state.Value = cb2.Text.Trim()
                ' ✅ Index only if explicitly tagged in Designer
                If cb2.Tag IsNot Nothing AndAlso cb2.Tag.ToString() = "index" Then
                    state.Value = cb2.SelectedIndex
                Else
                    state.Value = cb2.Text
                End If

            ElseIf TypeOf ctrl Is DevExpress.XtraEditors.LookUpEdit Then
                Dim luEdit = DirectCast(ctrl, DevExpress.XtraEditors.LookUpEdit)
                ' ✅ Index only if explicitly tagged in Designer
                If luEdit.Tag IsNot Nothing AndAlso luEdit.Tag.ToString() = "index" Then
                    state.Value = luEdit.EditValue
                Else
                    state.Value = luEdit.Text
                End If


            ElseIf TypeOf ctrl Is DevExpress.XtraEditors.CheckEdit Then
                Dim chkEdit = DirectCast(ctrl, DevExpress.XtraEditors.CheckEdit)
                state.Value = chkEdit.Checked

            ElseIf TypeOf ctrl Is DevExpress.XtraEditors.ToggleSwitch Then
                Dim toggle = DirectCast(ctrl, DevExpress.XtraEditors.ToggleSwitch)
                state.Value = toggle.IsOn

            ElseIf TypeOf ctrl Is DevExpress.XtraEditors.DateEdit Then
                Dim dateEd = DirectCast(ctrl, DevExpress.XtraEditors.DateEdit)
                ' Nothing and DBNull both map to Nothing, which drops the control at the check
                ' below instead of storing an empty value.
                state.Value = If(dateEd.EditValue Is Nothing OrElse IsDBNull(dateEd.EditValue), Nothing, dateEd.EditValue)

            ElseIf TypeOf ctrl Is DevExpress.XtraEditors.TimeEdit Then
                Dim timeEd = DirectCast(ctrl, DevExpress.XtraEditors.TimeEdit)
                ' Time is written in 24-hour form, e.g. 2:05:09 PM becomes "14:05:09".
                state.Value = timeEd.Time.ToString("HH:mm:ss")

            ElseIf TypeOf ctrl Is DevExpress.XtraEditors.DateTimeOffsetEdit Then
                Dim dtoVal = DirectCast(ctrl, DevExpress.XtraEditors.DateTimeOffsetEdit).EditValue
                ' Keeps only the DateTime part, so the offset is lost; the text format is whatever
                ' CStr produces for a Date.
                state.Value = If(dtoVal Is Nothing OrElse IsDBNull(dtoVal), Nothing, CStr(DirectCast(dtoVal, DateTimeOffset).DateTime))

            ElseIf TypeOf ctrl Is DevExpress.XtraEditors.TextEdit Then
                state.Value = DirectCast(ctrl, DevExpress.XtraEditors.TextEdit).Text.Trim()

            Else
                ' Any other control, containers such as panels included, falls back to its Text.
                state.Value = ctrl.Text
            End If

            ' Trimmed TextBox text is never Nothing, so an empty text box is still recorded as an
            ' empty string.
            If state.Value IsNot Nothing Then
                snapshot(ctrl.Name) = state
            End If
        Next

        Return snapshot
    End Function

End Module
