' Lets the user choose a patient file number in three ways: a typed prompt on double-click, a
' picker button, or a key press in the number box. All three end in SickNo_KeyDown, which clears
' the number and name fields and reloads them from TblSick. Form-level keys send F2 to printing,
' F1 to a new entry and Escape to closing.
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository

Partial Public Class FrmHarakatAmalyat
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub SickNo_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SickNo.DoubleClick
        Dim TxtSick As Object = OBJ.ToDec(XtraInputBox.Show("الرجاء إدخال رقم ملف الحالة...", "البحث عن ملف", ""), Nothing)

        ' A zero result is treated as nothing to look up.
        If TxtSick = 0 Then
            Exit Sub
        End If

        ' This existence check counts every row, even those with Del set to 1, while the reload in
        ' SickNo_KeyDown skips those rows.
        If OBJ.CheckRecordExsist("SELECT * FROM TblSick WHERE SickNo=" & OBJ.ToDec(TxtSick, Nothing)) Then
            SickNo.Text = TxtSick
            ' Passing Nothing works because the handler reads only SickNo.Text and never uses its
            ' arguments.
            SickNo_KeyDown(Nothing, Nothing)
        Else
            XtraMessageBox.Show("عذراً... الرجاء التأكد من رقم الملف", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Sub SickNo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SickNo.KeyDown
        Try

            Dim xTxtSickNo As Object = OBJ.ToDec(SickNo.Text, Nothing)
            ' Both fields are cleared first, so a zero number leaves them empty instead of showing
            ' the previous patient.
            SickNo.Text = ""
            SickName.Text = ""
            If OBJ.ToDec(xTxtSickNo, Nothing) = 0 Then Exit Sub
            OBJ.GetDataRowByQuery("SELECT SickNo, SickName FROM TblSick WHERE SickNo=" & xTxtSickNo & " AND Del<>1", Me)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmHarakatAmalyat.SickNo_KeyDown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try

    End Sub

    Private Sub BtnSearchSick_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSearchSick.Click
        Dim selectedPatientNo As Long = HospitalPatientPickerUi.Pick(Me, "", False)

        ' Zero means the picker returned no patient, so the fields stay as they were.
        If selectedPatientNo <> 0 Then
            SickNo.Text = selectedPatientNo.ToString(System.Globalization.CultureInfo.InvariantCulture)
            SickNo_KeyDown(Nothing, Nothing)
        End If
    End Sub

    Private Sub FrmHarakatAmalyat_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If (e.KeyCode = Keys.F2) Then
            BtnPrint_Click(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.F1) Then
            BtnNew_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Me.Close()
        End If
    End Sub

End Class
