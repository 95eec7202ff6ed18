' Saves the accounting entry shown on the form. It stamps audit and status fields and assigns a
' document number when none is set. It then inserts a detail-header row and reads its ID back.
' Finally it either inserts a new entry header, with a note chosen by the caller's key, or updates
' the existing one. QaidPendingSaveReloadCode is checked at the start and again at the end, so a
' pending reload blocks the save and also makes a finished save return False.
Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    Function SaveQaidID(TempQaidNote As String, Optional MoratabMonth As String = "") As Boolean
        ' A non-empty reload code stops the save before anything is written.
        If QaidPendingSaveReloadCode() <> "" Then Return False

        Del.Text = 0
        DocumentType.Text = DocumentType_Sheet
        SaveUser.Text = User
        SaveDate.Text = Format(Now, SysDateFormat)
        ' In the Taswya date mode the save time comes from its own normalizing routine instead of
        ' the current clock.
        If IsQaidTaswyaDateMode() Then
            NormalizeQaidTaswyaSaveTime()
        Else
            SaveTime.Text = Format(Now, "HH:mm:ss")
        End If
        DocumentWait.Text = "1"

        ' Values that convert to zero are written back as a literal 0, so an empty box is saved as
        ' 0.
        If OBJ.ToDec(IsQaidLast.Text) = 0 Then IsQaidLast.Text = 0
        If OBJ.ToDec(ShiftID.Text) = 0 Then ShiftID.Text = 0

        ' تطبيق توليد عناوين الترقيم والمستندات عند الإضافة فقط (يتم اعتماد ترقيم الشاشة إن وجد)
        If DocumentNo.Text.Trim = "" Then
            ' The last number is read from the highest QaidID of the same document type, excluding
            ' this entry. GetNextSerial derives the following serial from it, and the result goes
            ' to NextOrClassic with the document type.
            Dim mx As String = "SELECT TOP(1) DocumentNo FROM TblQaidNo a WHERE QaidID<>" & OBJ.ToDec(QaidID.Text) & "  AND DocumentType=" & DocumentType_Sheet & " ORDER BY QaidID DESC"
            DocumentNo.Text = VelratoDocumentNumbering.NextOrClassic(OBJ.ToDec(DocumentType_Sheet), GetNextSerial(OBJ.GetValue(mx, "DocumentNo")))
        End If

        ' The linked work order's state is set to 1 before any entry row is written; a failed
        ' update stops the save here.
        If OBJ.ToDec(GarmetraAmalID.Text) <> 0 Then ERR = OBJ.SqlCommand("UPDATE TblGarmetraAmal SET GarmetraAmalState=1 WHERE GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & " AND DocumentType=7777") : If ERR <> "" Then FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmQaidMaly.SaveQaidID", Me, ERR) : Return False

        ' Only SaveUser is supplied. The new row's ID is then recovered as the highest QaidMalyID
        ' saved by this user.
        ERR = OBJ.AddFieldRow(SelectedTblQaidlNo, New Dictionary(Of String, Object) From {{"SaveUser", User}})
        If ERR.Trim <> "" Then FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmQaidMaly.SaveQaidID", Me, ERR) : Return False
        QaidMalyID.Text = OBJ.GetMaxID(SelectedTblQaidlNo, "QaidMalyID", "WHERE SaveUser=" & User)
        ' A zero or negative ID means the read-back found no row, so the save stops before the
        ' header is written.
        If OBJ.ToDec(QaidMalyID.Text) <= 0 Then DevExpress.XtraEditors.XtraMessageBox.Show("رقم تسلسل القيد لم يتم إنشاؤه. تم إيقاف الحفظ لحماية البيانات.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error) : Return False

        If DocumentNo.Text.Trim = "" Then DocumentNo.Text = QaidID.Text.Trim
        DocumentID.Text = OBJ.ToDec(QaidMalyID.Text)


        ' A zero QaidID marks a new entry. Only new entries get a generated note, and an
        ' unrecognized key leaves the note as it is on the form.
        If OBJ.ToDec(QaidID.Text) = 0 Then

            If TempQaidNote = "TahmelCost" Then
                QaidNote.Text = "تحميل أمر العمل رقم: [ " & OBJ.ToDec(GarmetraAmalID.Text) & " ]  بنصيبه من تكلفة الصنع الإضافية"

            ElseIf TempQaidNote = "CloseGarmetraAmal" Then

                QaidNote.Text = "إنجـاز وتسليم أمر العمل رقم: [ " & OBJ.ToDec(GarmetraAmalID.Text) & " ] "

            ElseIf TempQaidNote = "AmalTahmelCost" Then
                QaidNote.Text = "تحميل أمر العمل رقم: [ " & OBJ.ToDec(GarmetraAmalID.Text) & " ]  بنصيبه من تكلفة العـمـل"

            ElseIf TempQaidNote = "ReturnEsalHajezAll" Then
                QaidNote.Text = "ترجيع كامل قيمة إيصال الحجز رقم: [ " & TempEsalHajezDocumentNo & " ] بتاريخ: [ " & TempEsalHajezDocumentDate & " ]"
            ElseIf TempQaidNote = "ReturnEsalHajezNisba" Then
                QaidNote.Text = "ترجيع قيمة عائد النقابة وخدمات البلدية من إيصال الحجز رقم: [ " & TempEsalHajezDocumentNo & " ] بتاريخ: [ " & TempEsalHajezDocumentDate & " ]"
            ElseIf TempQaidNote = "ReturnEsalHajezDriver" Then
                QaidNote.Text = "ترجيع قيمة مستحقات السائق من إيصال الحجز رقم: [ " & TempEsalHajezDocumentNo & " ] بتاريخ: [ " & TempEsalHajezDocumentDate & " ]"

            ElseIf TempQaidNote = "MelsavelFirst" Then
                QaidNote.Text = "القيد الإفتتاحي"

            ElseIf TempQaidNote = "MelsavelLast" Then
                ' The closing entry is also flagged through IsQaidLast, overriding the 0 set
                ' earlier.
                IsQaidLast.Text = 1
                QaidNote.Text = "القيد الختامي"

            ElseIf TempQaidNote = "QaidEmp" Then
                QaidNote.Text = "قيد المرتبات لشـهر [ " & MoratabMonth & " ]"
            End If
            ERR = AddNewTblQaidNoByForm()

            ' Read back only when the add succeeded, the same way as QaidMalyID and on the same
            ' assumption; after a failed add QaidID stays 0, so a retry adds the entry again.
            If String.IsNullOrWhiteSpace(ERR) Then QaidID.Text = OBJ.GetMaxID("TblQaidNo", "QaidID", "WHERE SaveUser=" & User)
            ' The command snapshot is refreshed only once the add succeeded and a positive ID was
            ' read back.
            If String.IsNullOrWhiteSpace(ERR) AndAlso OBJ.ToDec(QaidID.Text) > 0 Then
                QaidRefreshCommandSnapshotAfterKnownSave()
            End If

            If ERR <> "" OrElse OBJ.ToDec(QaidID.Text) = 0 Then FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmQaidMaly.SaveQaidID", Me, ERR) : Return False

        Else
            ERR = UpdateTblQaidNoByForm()
            If ERR.Trim <> "" Then FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmQaidMaly.SaveQaidID", Me, ERR) : Return False
        End If

        ' Tarhel(1) runs only after the header is saved. The repeated reload check then makes the
        ' method return False if the save left a reload pending.
        Tarhel(1)
        Return QaidPendingSaveReloadCode() = ""
    End Function

End Class
