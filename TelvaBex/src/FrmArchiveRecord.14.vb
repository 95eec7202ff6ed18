' Saves archive entries that have no IDNumber yet, one at a time. For legacy images it can first
' check a QR code against the open record. After each save it queues content preparation and
' writes user history. A busy flag, together with ApplyAvailability, keeps saves from overlapping
' each other or a scan. Each entry's failure is stored in ErrorText so the batch continues, and
' preparation errors and the unsaved count are reported at the end.
Imports System.Net.Mail
Imports DevExpress.Pdf
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPdfViewer
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraSpreadsheet

Partial Public Class FrmArchiveRecord
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function SavePendingAsync() As Task(Of Boolean)
        ' An entry whose IDNumber is still zero has not been saved yet.
        Return Await SaveEntriesAsync(entries.Where(Function(x) x.IDNumber = 0).ToList())
    End Function

    Private Async Function SaveEntriesAsync(chosen As List(Of SilaArchiveEntry)) As Task(Of Boolean)
        ' Returns False without doing anything while a save or scan is already running.
        If busy OrElse scanning Then Return False
        Try
            ' This runs before busy is set, so a failure here needs no reset.
            EnsureContext(True)
        Catch ex As Exception
            ShowError(ex)
            Return False
        End Try

        busy = True
        ApplyAvailability()
        Try
            ' Entries that already have an IDNumber are skipped again. ToList fixes the set before
            ' saving changes IDNumber.
            For Each entry In chosen.Where(Function(x) x.IDNumber = 0).ToList()
                Try
                    entry.ErrorText = ""
                    If CheckQRCode AndAlso entry.LegacyImage Then
                        Using qrBitmap As New Bitmap(entry.LocalPath)
                            Dim qrCodeDecoder As New MessagingToolkit.QRCode.Codec.QRCodeDecoder()
                            entry.QRCode = qrCodeDecoder.Decode(New MessagingToolkit.QRCode.Codec.Data.QRCodeBitmapImage(qrBitmap))
                            ' The QR text before the first hyphen must equal TempDocumentID. For
                            ' example, "152-…" passes only when the record is 152.
                            If CLng(OBJ.ToDec(entry.QRCode.Split("-"c)(0), Nothing)) <> TempDocumentID Then
                                Throw New InvalidOperationException("رمز المستند لا يطابق السجل المفتوح.")
                            End If
                        End Using
                    End If
                    Await Task.Run(Sub() SaveEntry(entry))
                    Await QueuePreparationAsync(entry, Nothing)
                    If serviceArchiveEnabled Then RememberServiceFile(entry)
                    ' A history failure only updates the status label, because the file is already
                    ' saved.
                    Try
                        SetUserHistory(TempDocumentType, TempDocumentID, "إضافة مستند للأرشيف", entry.FileName)
                    Catch ex As Exception
                        StatusLabel.Text = "حُفظ الملف؛ تعذر تسجيل سجل المستخدم: " & ex.Message
                    End Try
                Catch ex As Exception
                    ' The error is kept on the entry, and the loop moves on to the next one.
                    entry.ErrorText = ex.Message
                End Try
                entries.ResetBindings()
            Next
        Finally
            ' Finally re-enables the controls even if the loop throws.
            busy = False
            ApplyAvailability()
        End Try
        ' Entries still at zero after the loop are counted as failures.
        Dim failedCount = chosen.Where(Function(x) x.IDNumber = 0).Count()
        Dim errors = chosen.Where(Function(x) x.PreparationError.Length > 0).Select(Function(x) x.FileName & ": " & x.PreparationError).ToList()
        If errors.Count > 0 Then XtraMessageBox.Show(Me, String.Join(vbCrLf, errors), "نتيجة تجهيز المحتوى", MessageBoxButtons.OK, MessageBoxIcon.Information)
        If failedCount > 0 Then StatusLabel.Text = failedCount.ToString() & " ملف لم يُحفظ. راجع الحالة ثم أعد المحاولة."
        Return failedCount = 0
    End Function

    Private Async Sub RefreshClicked(sender As Object, e As EventArgs) Handles BtnNew.Click
        Try
            Await PrepareReviewAsync()
            Await RefreshArchiveAsync()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Async Sub SaveScanClicked(sender As Object, e As EventArgs) Handles MenuSaveScan.ItemClick
        Try
            ChooseBatchPreparation()
            Dim saved = Await SavePendingAsync()
            ' Skips the refresh if the form was closed during the save.
            If saved AndAlso Not IsDisposed AndAlso Not disposedArchive Then Await RefreshArchiveAsync()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

End Class
