' Saves a surgical operation document from this form. It checks create or edit permission and
' validates the form and the doctors grid. A document with no live TblAlamalyat row is inserted
' together with a new TblQaidNo journal header. An existing one is updated only after shift,
' financial-lock and journal-review checks. Both paths then rewrite the TblAlamalyatHaraka rows
' from GridView1, call save_qaid and log user history, and a financial scope taken only on the
' edit path is disposed in Finally.
Imports DevExpress.XtraEditors

Partial Public Class FrmAlamalyat
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' When UserDr is Nothing the whole permission block is passed over. A zero AmalyaNo is
        ' treated as a new document and needs Create on hospital.operations; any other number
        ' needs edit access. The last argument is the user-row flag, where a nonzero value means
        ' granted.
        If IsNothing(UserDr) = False Then
            If OBJ.ToDec(AmalyaNo.Text, Nothing) = 0 Then
                If Not SilaPermissionEvaluator.CanExecuteResource("hospital.operations", "Create", OBJ.ToDec(UserDr("BarHospitalAmalya"), Nothing) <> 0) Then
                    XtraMessageBox.Show("عذرًا... ليست لديك صلاحية إنشاء هذا المستند.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            Else
                If Not SilaPermissionEvaluator.CanExecute("hospital.editoperations.access", OBJ.ToDec(UserDr("ChEditAlamalyat"), Nothing) <> 0) Then
                    XtraMessageBox.Show("عذرًا... ليست لديك صلاحية تعديل هذا المستند.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If
        End If

        ' An empty doctors grid only sets the status label; no dialog is shown and nothing is
        ' written.
        If GridView1.RowCount = 0 Then
            StatusLabel.Text = "أضف طبيبًا مشاركًا واحدًا على الأقل من «إضافة طبيب» (Ins) قبل التخزين."
            Exit Sub
        End If

        ' Each required-field check shows its own warning and leaves before any database work, so
        ' the order decides which message the user sees first.
        If OBJ.ToDec(alqema.Text, Nothing) = 0 Then XtraMessageBox.Show("الـرجـاء التـأكـد مـن إدخال قيمة العمل الجراحي أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
        If OBJ.ToDec(EnterNo.Text, Nothing) = 0 OrElse OBJ.ToDec(SickNo.Text, Nothing) = 0 Then XtraMessageBox.Show("الـرجـاء التـأكـد مـن إخـتيـار مـلـف الدخول أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
        If OBJ.ToDec(EiadaNo.Text, Nothing) = 0 OrElse EiadaName.Text.Trim = "" Then XtraMessageBox.Show("الـرجـاء التـأكـد مـن إخـتيـار الـقـسـم أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
        If OBJ.ToDec(ItemID.Text, Nothing) = 0 OrElse ItemName.Text.Trim = "" Then XtraMessageBox.Show("الـرجـاء التـأكـد مـن إخـتيـار اسم العملية أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
        ' A row with an empty DocType, or with a DocType but a DocNo of 0, marks the grid as
        ' invalid and stops the scan. For example, rows ("A", 5) and ("B", 0) are flagged at the
        ' second row.
        Dim _CheckGridNotEmpty As Boolean = False
        For i As Integer = 0 To MyDt.Rows.Count - 1
            If MyDt.Rows(i)("DocType") = "" Then
                _CheckGridNotEmpty = True
                Exit For
            Else
                If OBJ.ToDec(MyDt.Rows(i)("DocNo"), Nothing) = 0 Then
                    _CheckGridNotEmpty = True : Exit For
                End If
            End If
        Next
        If _CheckGridNotEmpty = True Then XtraMessageBox.Show("الـرجـاء التـأكـد مـن صـحـة الـبـيـانـات الـمـدخـلة أولاً", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
        del.Text = "0" 'عندما نقوم بحفظ الملف تصبد عراقة ولن يتم استخدام حذف الملف بهذه الطريقة
        ' These formatted values are written into form fields before either save path, because
        ' both the insert and update helpers receive the form itself.
        enter_time.Text = Format(txt_enter_time.Time, "HH:mm:ss")
        exit_time.Text = Format(txt_exit_time.Time, "HH:mm:ss")
        ComNo.Text = OBJ.ToDec(ComNo.Text, Nothing)

        ' Declared outside Try so that Finally can dispose it. It stays Nothing on the insert
        ' path, where no scope is taken.
        Dim financialScope As VelratoHospitalFinancialScope = Nothing
        Try
            ' The path is chosen by whether a non-deleted row with this number exists. An AmalyaNo
            ' of 0, or a number whose row has Del set, takes the insert path.
            If OBJ.CheckRecordExsist("SELECT AmalyaNo FROM TblAlamalyat WHERE AmalyaNo=" & OBJ.ToDec(AmalyaNo.Text, Nothing) & " AND Del=0") = False Then
                ' ShiftID is reset so that PrepareNewFinancialShift fills it. If it returns False,
                ' the save stops before anything is inserted.
                ShiftID.Text = "0"
                If Not VelratoHospitalShiftGuard.PrepareNewFinancialShift(Me, ShiftID) Then Exit Sub

                SaveUser.Text = User
                EditUser.Text = User
                SaveDate.Text = Format(Now, "yyyy-MM-dd")
                SaveTime.Text = Format(Now, "HH:mm:ss")
                EditDate.Text = Format(Now, "yyyy-MM-dd")
                EditTime.Text = Format(Now, "HH:mm:ss")

                ' The insert returns both the new identity and an error message. SaveUser,
                ' SaveDate, SaveTime and Del are then set again by a direct UPDATE on that
                ' identity.
                Dim newOperation = OBJ.AddNewRowByTableNameWithIdentityCached("TblAlamalyat", "AmalyaNo", OBJ.ToDec(User, Nothing), Me, 0, 0)
                ERR = newOperation.ErrorMessage
                If ERR = "" Then
                    Dim UpdateSQL = "UPDATE TblAlamalyat SET SaveUser=" & User & ", SaveDate='" & Format(Now, "yyyy-MM-dd") & "', SaveTime='" & Format(Now, "HH:mm:ss") & "', Del=0 WHERE AmalyaNo=" & OBJ.ToDec(newOperation.Identity, Nothing)
                    OBJ.SqlCommand(UpdateSQL, False)
                End If
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmAlamalyat.BtnSave_Click", Me, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                AmalyaNo.Text = newOperation.Identity
                ' A zero identity with no error message is still treated as a failed save, so no
                ' journal header is created for row 0.
                If OBJ.ToDec(AmalyaNo.Text, Nothing) = 0 Then XtraMessageBox.Show("خطأ في حفظ العملية ", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
                ' The journal header is built as one assignment list. DocumentType, DocumentID and
                ' DocumentNo tie it to this operation, and it carries the shift prepared above.
                Dim NewQaidValues As Object = "SaveUser=" & User &
                                            ", SaveDate= " & Format(CDate(SaveDate.EditValue), "yyyy-MM-dd") &
                                            ", SaveTime= " & SaveTime.Text &
                                            ", DocumentDate=" & Format(CDate(SaveDate.EditValue), "yyyy-MM-dd") &
                                            ", DocumentType=" & DocumentType_Sheet &
                                            ", DocumentID=" & OBJ.ToDec(AmalyaNo.Text, Nothing) &
                                            ", DocumentNo=" & OBJ.ToDec(AmalyaNo.Text, Nothing) &
                                            ", DocumentWait=0" &
                                            ", QaidNote=عملية جراحية رقم: " & OBJ.ToDec(AmalyaNo.Text, Nothing) &
                                            ", ShiftID=" & OBJ.ToDec(ShiftID.Text, Nothing) &
                                            ", Del=0"
                Dim newQaid = OBJ.AddNewRowWithIdentityCached("TblQaidNo", "QaidID", OBJ.ToDec(User, Nothing), NewQaidValues)
                ERR = newQaid.ErrorMessage
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في حفظ العملية " & vbNewLine & ERR, "FrmAlamalyat.BtnSave_Click", Me, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                ' The new QaidID is written back to the operation row. The edit path later finds
                ' the journal through this link.
                QaidID.Text = newQaid.Identity
                Dim SqlUpadte As Object = "UPDATE TblAlamalyat SET QaidID=" & OBJ.ToDec(QaidID.Text, Nothing) & ", SaveUser=" & User & ", SaveDate='" & Format(Now, "yyyy-MM-dd") & "'" & ", SaveTime='" & Format(Now, "HH:mm:ss") & "', Del=0 WHERE AmalyaNo=" & OBJ.ToDec(AmalyaNo.Text, Nothing)
                OBJ.SqlCommand(SqlUpadte, False)
            Else
                ' Edit path: the financial lock for this document is evaluated first, and its
                ' Reason text is shown when it blocks this user.
                Dim LockResult = VelratoHospitalFinancialLock.EvaluateForDocument(OBJ.SQLconn, Nothing, DocumentType_Sheet,
                    OBJ.ToDec(AmalyaNo.Text, Nothing))
                If VelratoHospitalFinancialLock.BlocksEditingForUser(OBJ.ToDec(User, Nothing), LockResult) Then
                    XtraMessageBox.Show(LockResult.Reason, "الأمـان",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Warning)
                    Exit Sub
                End If
                Dim ShiftReadError As String = ""
                ' The edit keeps the shift stored with the document, not the current one. A read
                ' error or a shift that no longer allows editing stops the save.
                Dim StoredShiftID As Long = VelratoHospitalShiftGuard.ReadStoredShiftID("TblAlamalyat", "AmalyaNo", OBJ.ToDec(AmalyaNo.Text, Nothing), ShiftReadError)
                If ShiftReadError <> "" Then
                    XtraMessageBox.Show("تعذر قراءة وردية العملية" & vbNewLine & ShiftReadError, "الأمـان",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Warning)
                    Exit Sub
                End If
                Dim StoredShiftError As String = ""
                If Not VelratoHospitalShiftGuard.EditingAllowedForStoredShift(StoredShiftID, "عملية جراحية رقم: " & OBJ.ToDec(AmalyaNo.Text, Nothing), StoredShiftError) Then
                    XtraMessageBox.Show(StoredShiftError, "الأمـان",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Warning)
                    Exit Sub
                End If
                ShiftID.Text = StoredShiftID.ToString(Globalization.CultureInfo.InvariantCulture)

                EditUser.Text = User
                EditDate.Text = Format(Now, "yyyy-MM-dd")
                EditTime.Text = Format(Now, "HH:mm:ss")
                ' Confirmation comes after the read-only checks and before the scope is taken,
                ' with No as the default button.
                If XtraMessageBox.Show("هل تريد تأكـيــد التعديل ؟", "تأكيد التعديل", MessageBoxButtons.YesNo,
                                       MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                    Exit Sub
                End If
                ' Acquire is called with 5000. A Nothing result means another holder has this
                ' document, and the save stops.
                financialScope = VelratoHospitalFinancialScope.Acquire(OBJ.SQLconn, DocumentType_Sheet,
                    OBJ.ToDec(AmalyaNo.Text, Nothing), 5000)
                If financialScope Is Nothing Then
                    XtraMessageBox.Show("العملية قيد الاستخدام. أعد المحاولة", "الأمـان",
                                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                Dim RecheckError As String = ""
                ' The shift is read and checked again after the scope is held, because it may have
                ' changed or closed since the first read. Any difference from StoredShiftID stops
                ' the save.
                Dim RecheckShiftID As Long = VelratoHospitalShiftGuard.ReadStoredShiftID("TblAlamalyat", "AmalyaNo", OBJ.ToDec(AmalyaNo.Text, Nothing), RecheckError)
                If RecheckError <> "" OrElse RecheckShiftID <> StoredShiftID OrElse Not VelratoHospitalShiftGuard.EditingAllowedForStoredShift(StoredShiftID, "عملية جراحية رقم: " & OBJ.ToDec(AmalyaNo.Text, Nothing), StoredShiftError) Then
                    XtraMessageBox.Show("وردية العملية تغيرت أو أُقفلت. أعد فتح العملية ثم أعد المحاولة",
                                        "الأمـان", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                ' The QaidID is read from the table rather than from the form field. A nonzero
                ' result from RecheckJournalReviewed, meaning reviewed or not checkable, blocks
                ' the save.
                Dim StoredQaidID As Long = OBJ.ToDec(OBJ.GetValue("SELECT QaidID FROM TblAlamalyat WHERE AmalyaNo=" & OBJ.ToDec(AmalyaNo.Text, Nothing), "QaidID"), Nothing)
                If financialScope.RecheckJournalReviewed(StoredQaidID, DocumentType_Sheet, OBJ.ToDec(AmalyaNo.Text, Nothing)) <> 0 Then
                    XtraMessageBox.Show("تعذر حفظ العملية لأن قيدها تمت مراجعته أو تعذر فحصه. أعد فتح العملية", "الأمـان",
                                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                ' The operation row is updated from the form, and then the edit stamp is written
                ' by a separate UPDATE only when that update reported no error.
                ERR = OBJ.UpdateRowByTableName("TblAlamalyat", "AmalyaNo", OBJ.ToDec(AmalyaNo.Text, Nothing), Me, False, False, Nothing)
                If ERR = "" Then
                    Dim UpdateSQL = "UPDATE TblAlamalyat SET EditUser=" & User & ", EditDate='" & Format(Now, "yyyy-MM-dd") & "'" & ", EditTime='" & Format(Now, "HH:mm:ss") & "' WHERE AmalyaNo=" & OBJ.ToDec(AmalyaNo.Text, Nothing)
                    OBJ.SqlCommand(UpdateSQL, False)
                End If
                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmAlamalyat.BtnSave_Click", Me, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                ' Matches the journal header either by document type and id or by the form's
                ' QaidID. For example, AmalyaNo 12 and QaidID 40 give ((DocumentType=… AND
                ' DocumentID=12) OR QaidID=40).
                Dim GetDocumentID As Object = "((DocumentType=" & DocumentType_Sheet & " AND DocumentID=" & OBJ.ToDec(AmalyaNo.Text, Nothing) & ") OR QaidID=" & OBJ.ToDec(QaidID.Text, Nothing) & ") "
                Dim SqlUpadte As Object = "UPDATE TblQaidNo SET EditUser=" & User & ", SaveDate='" & Format(CDate(SaveDate.EditValue), "yyyy-MM-dd") & "', DocumentDate='" & Format(CDate(SaveDate.EditValue), "yyyy-MM-dd") & "', EditDate='" & Format(Now, "yyyy-MM-dd") & "'" & ", EditTime='" & Format(Now, "HH:mm:ss") & "'" & ", DocumentType=" & DocumentType_Sheet & ", DocumentID=" & OBJ.ToDec(AmalyaNo.Text, Nothing) & ", DocumentNo=N'" & OBJ.ToDec(AmalyaNo.Text, Nothing) & "', DocumentWait=0 WHERE " & GetDocumentID
                OBJ.SqlCommand(SqlUpadte, False)
            End If

            ' Both paths rebuild the detail rows for this AmalyaNo from GridView1. An error here
            ' stops the save before save_qaid and the history entry.
            ERR = OBJ.AddNewRowByDelete("TblAlamalyatHaraka", "AmalyaNo", OBJ.ToDec(AmalyaNo.Text, Nothing), "", Me, False, True, GridView1)
            If ERR <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmAlamalyat.BtnSave_Click", Me, MessageBoxIcon.Warning) : Exit Sub
            ' save_qaid runs only after AmalyaNo, QaidID and the detail rows are in place.
            save_qaid()
            Dim MyNote As Object = "حفظ عملية جراحية رقم [ " & OBJ.ToDec(AmalyaNo.Text, Nothing) & " ] للحالة [ " & SickName.Text.Trim & " ]  عند الساعة: " & Now & " "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(AmalyaNo.Text, Nothing), "حفظ عملية جراحية", MyNote)

            StatusLabel.Text = "حُفظت العملية رقم " & OBJ.ToDec(AmalyaNo.Text, Nothing) & " وقيدها رقم " & OBJ.ToDec(QaidID.Text, Nothing) & "."
            ' The register is rebound only while its tab is visible.
            If TabRegister.PageVisible Then BindOperationsRegister()
        Finally
            ' Runs on every Exit Sub inside Try as well as on normal completion. On the insert
            ' path the scope is Nothing and nothing is disposed.
            financialScope?.Dispose()
        End Try
    End Sub

End Class
