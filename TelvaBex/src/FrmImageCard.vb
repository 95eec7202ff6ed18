' A form that loads one patient's record and fingerprint rows by SelectedSickNo, then saves or
' deletes the fingerprint as soft-deleted rows in TblFingerPrint. Save retires the live rows, adds
' a new row from the form, and on failure revives only the rows it retired. It then stamps the
' save fields and logs user history. SelectedSickNo must be set before the form loads, because
' every query reads it.
Imports DevExpress.XtraEditors

Public Class FrmImageCard
    Public Property Frm_load As Long = 0
    Public Property SelectedSickNo As Long = 0

    ''' <summary>
    ''' The patient query runs first. If it leaves the number field at zero, the passed-in number is
    ''' put there, and a zero number closes the form.
    ''' </summary>
    Private Sub FrmImageCard_Load(sender As Object, e As EventArgs) Handles Me.Load
        OBJ.GetDataRowByQuery("SELECT * FROM TblSick a LEFT JOIN TblCompany b ON a.ComNo=b.ComNo AND ISNULL(b.Del,0)<>1 WHERE a.SickNo=" & SelectedSickNo & " AND ISNULL(a.Del,0)<>1", Me)
        If OBJ.ToDec(SickNo.Text) = 0 Then SickNo.Text = SelectedSickNo
        If OBJ.ToDec(SickNo.Text) = 0 Then Me.Close()
        OBJ.GetDataRowByQuery("SELECT * FROM TblFingerPrint WHERE SickNo=" & SelectedSickNo & " AND ISNULL(Del,0)<>1", Me)
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        If Not IsNothing(finger_print.Image) Then

            ' One timestamp is used for both the delete stamp and the undo filter. For example,
            ' rows retired at 10:15:30 are revived only where DeleteTime is '10:15:30'.
            Dim Stamp As Date = [Now]
            Dim Query As String = "UPDATE TblFingerPrint SET Del=1, DeleteUser=" & [User] & ", DeleteDate='" & Format(Stamp, "yyyy-MM-dd") & "', DeleteTime='" & Format(Stamp, "HH:mm:ss") & "' WHERE SickNo=" & SelectedSickNo & " AND ISNULL(Del,0)<>1"
            OBJ.SqlCommand(Query)
            ' An empty ERR means the new row was added.
            ERR = OBJ.AddNewRowByTableName("TblFingerPrint", Me)
            ' When this fails, the rows soft-deleted above are made live again.
            If ERR <> "" Then
                Try
                    Using cn As New SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString)
                        cn.Open()
                        ' Matching on user, date and time limits the undo to rows retired by this
                        ' click. Stamp.Date compares against the date written as yyyy-MM-dd.
                        VelratoStoreRepository.Exec(cn, Nothing, "UPDATE TblFingerPrint SET Del=0 WHERE SickNo=@SickNo AND Del=1 AND DeleteUser=@DeleteUser AND DeleteDate=@DeleteDate AND DeleteTime=@DeleteTime",
                                                    "@SickNo", SelectedSickNo, "@DeleteUser", CLng(OBJ.ToDec([User])), "@DeleteDate", Stamp.Date, "@DeleteTime", Format(Stamp, "HH:mm:ss"))
                    End Using
                Catch ex As Exception
                    ' A failure of the undo itself is appended, so the dialog shows both errors.
                    ERR &= vbNewLine & ex.Message
                End Try
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmImageCard.BtnSave_Click", Me, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            XtraMessageBox.Show("تـم إدخـال بـصـمـة الإصـبـع بـنـجـاح", "الحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' This filters on the form's number field and reaches only live rows, which after the
            ' retire step above is the row just added.
            Dim Query1 As String = "UPDATE TblFingerPrint SET SaveUser=" & [User] & ", SaveDate='" & Format([Now], "yyyy-MM-dd") & "', SaveTime='" & Format([Now], "HH:mm:ss") & "', Del=0 WHERE SickNo=" & OBJ.ToDec(SickNo.Text) & " AND ISNULL(Del,0)<>1"
            OBJ.SqlCommand(Query1)
            SetUserHistory(0, OBJ.ToDec(SickNo.Text), "حفظ بصمة مريض", "حفظ بصمة مريض رقم [ " & OBJ.ToDec(SickNo.Text) & " ]  عند الساعة: " & [Now] & " ")
        End If
    End Sub

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        If Not OBJ.ToDec(SickNo.Text) = 0 Then
            ' Any answer other than No deletes, and No is the default button.
            If XtraMessageBox.Show("هل تريد تأكـيـد الـحـذف ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.No Then
                ' This has no Del filter, so rows that are already deleted also get fresh delete
                ' stamps.
                Dim Query As String = "UPDATE TblFingerPrint SET Del=1, DeleteUser=" & [User] & ", DeleteDate='" & Format([Now], "yyyy-MM-dd") & "', DeleteTime='" & Format([Now], "HH:mm:ss") & "' WHERE SickNo=" & SelectedSickNo
                OBJ.SqlCommand(Query)
                ' Reloading live rows only makes the form show that the fingerprint is gone.
                OBJ.GetDataRowByQuery("SELECT * FROM TblFingerPrint WHERE SickNo=" & SelectedSickNo & " AND ISNULL(Del,0)<>1", Me)
                SetUserHistory(0, OBJ.ToDec(SickNo.Text), "حذف بصمة مريض", "حذف بصمة مريض رقم [ " & OBJ.ToDec(SickNo.Text) & " ]  عند الساعة: " & [Now] & " ")
            End If
        End If
    End Sub
    Private Sub FrmImageCard_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F10 Then
            ' Both handlers ignore sender and e, so passing Nothing is harmless.
            BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F12 Then
            BtnDelete_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            Me.Close()
        End If
    End Sub
End Class
