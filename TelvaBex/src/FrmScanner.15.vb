' Handles the scanner form's buttons for moving entries to a group, saving, and refreshing. Saving
' goes through the unsaved entries (IDNumber 0) one at a time. Each one gets an optional QR check
' against the open document, then SaveEntry on a background thread, queued content preparation and
' user-history logging. The shared busy flag and ApplyAvailability lock the controls meanwhile. A
' failure in one entry is stored in its ErrorText, so the batch continues.
Imports DevExpress.XtraEditors
Imports MessagingToolkit.QRCode.Codec
Imports MessagingToolkit.QRCode.Codec.Data

Partial Public Class FrmScanner
    Inherits XtraForm

    Private Async Sub ApplyGroupClicked(sender As Object, e As EventArgs) Handles BtnApplyGroup.Click
        ' A target group from the tree and at least one checked entry are both required; otherwise
        ' only a status hint is shown.
        If selectedGroup Is Nothing OrElse SelectedEntries().Count = 0 Then
            ArchiveStatus.Text = "حدد الملفات بعلامة الاختيار، ثم اختر المجلد الهدف من الشجرة واضغط نقل المحدد."
            Return
        End If
        Await ChangeGroupsAsync("Move", "", VelratoArchiveGroups.Normalize(selectedGroup), SelectedEntries())
    End Sub


    Private Async Sub SaveClicked(sender As Object, e As EventArgs) Handles BtnSave.Click
        Await SavePendingAsync()
    End Sub

    Private Async Function SavePendingAsync() As Task(Of Boolean)
        Return Await SaveEntriesAsync(entries.Where(Function(x) x.IDNumber = 0).ToList())
    End Function

    Private Async Function SaveEntriesAsync(chosen As List(Of SilaArchiveEntry)) As Task(Of Boolean)
        ' Refuses to run while another save or a scan is in progress; if EnsureContext fails, the
        ' error is shown and False is returned without touching any entry.
        If busy OrElse scanning Then Return False
        Try
            EnsureContext(True)
        Catch ex As Exception
            ShowError(ex)
            Return False
        End Try
        busy = True
        ApplyAvailability()
        Try
            ' Entries with a nonzero IDNumber are skipped, so saving the same list again only
            ' retries the failures.
            For Each entry In chosen.Where(Function(x) x.IDNumber = 0).ToList()
                entry.ErrorText = ""
                Try
                    If CheckQRCode AndAlso entry.LegacyImage Then
                        Using readableImage = New Bitmap(entry.LocalPath)
                            Dim decoder As New QRCodeDecoder()
                            entry.QRCode = decoder.Decode(New QRCodeBitmapImage(readableImage))
                            ' The text before the first dash of the decoded QR must equal
                            ' TempDocumentID; a mismatch throws and leaves this entry unsaved.
                            If CLng(OBJ.ToDec(entry.QRCode.Split("-"c)(0), Nothing)) <> TempDocumentID Then
                                Throw New InvalidOperationException("رمز المستند لا يطابق السجل المفتوح.")
                            End If
                        End Using
                    End If
                    Await Task.Run(Sub() SaveEntry(entry))
                    Await QueuePreparationAsync(entry, Nothing)
                    If serviceArchiveEnabled Then RememberServiceFile(entry)
                    ' A history-logging failure only changes the status text; it does not mark the
                    ' entry as failed.
                    Try
                        SetUserHistory(TempDocumentType, TempDocumentID, "إضافة مستند للأرشيف", entry.FileName)
                    Catch ex As Exception
                        ArchiveStatus.Text = "حُفظ الملف؛ تعذر تسجيل سجل المستخدم: " & ex.Message
                    End Try
                Catch ex As Exception
                    entry.ErrorText = ex.Message
                End Try
                ' Bindings are reset after every entry, so the grid shows each result as it
                ' happens.
                entries.ResetBindings()
            Next
        Finally
            busy = False
            ApplyAvailability()
        End Try
        ' For example, if three entries are chosen and one throws, that one keeps IDNumber 0,
        ' failed is 1 and the function returns False.
        Dim failed As Integer = chosen.Where(Function(x) x.IDNumber = 0).Count()
        Dim preparationErrors = chosen.Where(Function(x) x.PreparationError.Length > 0).Select(Function(x) x.FileName & ": " & x.PreparationError).ToList()
        If preparationErrors.Count > 0 Then XtraMessageBox.Show(Me, String.Join(vbCrLf, preparationErrors), "نتيجة تجهيز المحتوى", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        If failed > 0 Then ArchiveStatus.Text = failed.ToString() & " ملف لم يُحفظ. راجع الحالة ثم أعد المحاولة."
        Return failed = 0
    End Function

    Private Async Sub RefreshClicked(sender As Object, e As EventArgs) Handles BtnNew.Click
        Try
            ' Review preparation runs before the archive reload; if either fails, the sequence
            ' stops and the error is shown.
            Await PrepareReviewAsync()
            Await RefreshArchiveAsync()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

End Class
