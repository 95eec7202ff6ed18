Imports DevExpress.XtraEditors

' The control/field copy helpers that the save, load and clear routines call:
' a control whose Name equals a column's name is copied into the current row (Dr) on save and filled from
' the row on load; a combo box tagged "index" keeps its selected index. Tag "SKIP_Save" keeps a control out of the save, Tag "SKIP" out of the load.
Partial Public Class EvnolorLibalary

    ''' <summary>
    ''' Copies the control's value into Dr's column: images as JPEG bytes, editors their EditValue, check boxes
    ''' their state, date pickers and number boxes their value, bound combo boxes their SelectedValue, other
    ''' controls their Text. An empty value goes in as DBNull (a blank text too, unless the column is text).
    ''' </summary>
    Private Sub GetValueFromControls(ByVal Column As DataColumn, ByVal Ctrl As Control)
        Dim TagText As String = ""
        If Not TryGetControlTagText(Ctrl, TagText) OrElse TagText = "SKIP_Save" Then Exit Sub
        Dim Value As Object
        If TypeOf Ctrl Is PictureBox OrElse TypeOf Ctrl Is PictureEdit Then
            Value = EncyrptImge(Ctrl)
        ElseIf TagText = "index" AndAlso TypeOf Ctrl Is ComboBoxEdit Then
            Value = CType(Ctrl, ComboBoxEdit).SelectedIndex
        ElseIf TypeOf Ctrl Is BaseEdit Then
            Value = CType(Ctrl, BaseEdit).EditValue
        ElseIf TypeOf Ctrl Is CheckBox Then
            Value = CType(Ctrl, CheckBox).Checked
        ElseIf TypeOf Ctrl Is DateTimePicker Then
            Value = CType(Ctrl, DateTimePicker).Value
        ElseIf TypeOf Ctrl Is NumericUpDown Then
            Value = CType(Ctrl, NumericUpDown).Value
        ElseIf TypeOf Ctrl Is ComboBox AndAlso CType(Ctrl, ComboBox).ValueMember <> "" Then
            Value = CType(Ctrl, ComboBox).SelectedValue
        Else
            Value = Ctrl.Text
        End If
        ' A list item (such as MyList1) goes in as the text it shows.
        If Value IsNot Nothing AndAlso Not TypeOf Value Is IConvertible AndAlso Not TypeOf Value Is Byte() Then Value = Value.ToString()
        If Value Is Nothing OrElse (TypeOf Value Is String AndAlso Column.DataType IsNot GetType(String) AndAlso CStr(Value).Trim() = "") Then Value = DBNull.Value
        Dr(Column.ColumnName) = Value
    End Sub

    ''' <summary>
    ''' Fills the control from the column of sourceRow (Dr when Nothing), the reverse of GetValueFromControls;
    ''' DBNull clears it. A value the control cannot take leaves it as it was; for the column named
    ''' ErrorFeildName that failure is also reported.
    ''' </summary>
    Private Sub GetValueFromfield(ByVal Column As DataColumn, ByVal Ctrl As Control, ByVal ErrorFeildName As String, ByVal sourceRow As DataRow)
        Dim TagText As String = ""
        Dim FieldValue As Object = Nothing
        If Not TryGetControlTagText(Ctrl, TagText) OrElse TagText = "SKIP" Then Exit Sub
        If Not TryGetFieldValue(Column, FieldValue, sourceRow) Then Exit Sub
        If IsDBNull(FieldValue) Then FieldValue = Nothing
        Try
            If TypeOf Ctrl Is PictureBox Then
                CType(Ctrl, PictureBox).Image = DecyrptImge(TryCast(FieldValue, Byte()))
            ElseIf TypeOf Ctrl Is PictureEdit Then
                CType(Ctrl, PictureEdit).Image = DecyrptImge(TryCast(FieldValue, Byte()))
            ElseIf TagText = "index" AndAlso TypeOf Ctrl Is ComboBoxEdit Then
                CType(Ctrl, ComboBoxEdit).SelectedIndex = If(FieldValue Is Nothing, -1, CInt(FieldValue))
            ElseIf TypeOf Ctrl Is BaseEdit Then
                CType(Ctrl, BaseEdit).EditValue = FieldValue
            ElseIf TypeOf Ctrl Is CheckBox Then
                CType(Ctrl, CheckBox).Checked = FieldValue IsNot Nothing AndAlso CBool(FieldValue)
            ElseIf TypeOf Ctrl Is DateTimePicker Then
                If FieldValue IsNot Nothing Then CType(Ctrl, DateTimePicker).Value = CDate(FieldValue)
            ElseIf TypeOf Ctrl Is NumericUpDown Then
                CType(Ctrl, NumericUpDown).Value = If(FieldValue Is Nothing, 0D, CDec(FieldValue))
            ElseIf TypeOf Ctrl Is ComboBox AndAlso CType(Ctrl, ComboBox).ValueMember <> "" Then
                CType(Ctrl, ComboBox).SelectedValue = FieldValue
            Else
                Ctrl.Text = Convert.ToString(FieldValue)
            End If
        Catch ex As Exception
            If Column.ColumnName = ErrorFeildName Then ReportUiFailure("تعذر عرض الحقل " & Column.ColumnName & ".", ex, "Field.Load", MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Empties a control whose Tag equals TagValue: images and editors to nothing, check boxes off, combo
    ''' boxes unselected, text boxes blank.
    ''' </summary>
    Private Sub ClearSingleControl(ByVal ctr As Control, ByVal TagValue As Object)
        If Not ControlTagEquals(ctr, TagValue) Then Exit Sub
        If TypeOf ctr Is PictureBox Then
            CType(ctr, PictureBox).Image = Nothing
        ElseIf TypeOf ctr Is BaseEdit Then
            CType(ctr, BaseEdit).EditValue = Nothing
        ElseIf TypeOf ctr Is CheckBox Then
            CType(ctr, CheckBox).Checked = False
        ElseIf TypeOf ctr Is ComboBox Then
            CType(ctr, ComboBox).SelectedIndex = -1
            ctr.Text = ""
        ElseIf TypeOf ctr Is TextBoxBase Then
            ctr.Text = ""
        End If
    End Sub

End Class
