' Manages the archive attachments of the scanner form. It runs background materialization of
' entries behind a shared gate, removes selected or all archive files, stages files returned by
' the scan dialog, saves and then closes, and decides whether audio recording is offered. Deletion
' refuses to start while the scanning flag set during camera staging is on. After a saved
' deletion, the review is prepared before the archive list is refreshed. Audio is offered only
' when reading the archive reference with Delete rights succeeds on a worker thread.
Imports System
Imports System.Drawing
Imports System.IO
Imports System.Collections.Generic
Imports System.Drawing.Imaging
Imports System.Data
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports Bunifu.Framework.UI
Imports Bunifu.Framework.Lib
Imports PrivaFen
Imports MessagingToolkit.QRCode.Codec
Imports ExcelDataReader
Imports System.Drawing.Text
Imports System.Threading.Tasks
Imports DevExpress.XtraReports.UI
Imports ZaldaTor.ZaldaTorLibrary
Imports DevExpress.XtraTreeList.Nodes
Imports CalbeRo

Partial Public Class FrmScanner
    Inherits DevExpress.XtraEditors.XtraForm


    Private Async Function MaterializeAsync(entry As SilaArchiveEntry) As Task(Of String)
        ' Awaiting previewGate limits how many Materialize calls run at once, and the Finally
        ' frees the slot even when Materialize throws.
        Await previewGate.WaitAsync()
        Try
            Return Await Task.Run(Function() Materialize(entry))
        Finally
            previewGate.Release()
        End Try
    End Function
    Private Async Sub DeleteClicked(sender As Object, e As EventArgs)
        If serviceReadOnly OrElse busy OrElse scanning Then Exit Sub
        Try
            EnsureContext(True)
            ' Only the delete-all menu item selects deleteAll; every other sender deletes the
            ' current selection.
            Dim deleteAll As Boolean = sender Is MenuDeleteAll
            Dim selected As List(Of SilaArchiveEntry) = SelectedEntries()
            ' Entries with a positive IDNumber are saved; the rest exist only in the in-memory
            ' list.
            Dim savedSelected As List(Of SilaArchiveEntry) = selected.Where(Function(x) x.IDNumber > 0).ToList
            ' When no saved entry is selected, unsaved entries are dropped without confirmation,
            ' reason or history. A nonzero AttemptedID blocks this, because an earlier save may
            ' have reached the store.
            If Not deleteAll AndAlso savedSelected.Count = 0 Then
                For Each Fedit As SilaArchiveEntry In selected
                    If Fedit.AttemptedID <> 0 Then Throw New InvalidOperationException("تحقق من نتيجة الحفظ السابقة قبل إزالة هذا الملف.")
                    entries.Remove(Fedit)
                Next
                ApplyAvailability()
                Exit Sub
            End If
            ' In service archive mode, delete-all returns without doing anything.
            If serviceArchiveEnabled AndAlso deleteAll Then Exit Sub
            ' Outside service mode, deletion is refused when the user row's ChDeleteHaraka
            ' converts to 0, or when a nonzero user number has no user row.
            If Not serviceArchiveEnabled AndAlso (UserDr IsNot Nothing AndAlso OBJ.ToDec(UserDr("ChDeleteHaraka"), Nothing) = 0 OrElse MedicalClinicalSql.UserNo() <> 0 AndAlso UserDr Is Nothing) Then Throw New UnauthorizedAccessException("ليس لديك صلاحية حذف الأرشيف.")
            Dim Msg As String = If(Not deleteAll, "هل تريد حذف الملفات المحددة؟", "هل تريد حذف كامل الأرشيف الإلكتروني نهائيًا من " & TempLblTitel & " رقم " & TempDocumentID.ToString & "؟")
            If XtraMessageBox.Show(Msg, "تأكيد الحذف", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> System.Windows.Forms.DialogResult.Yes Then Exit Sub
            ' A reason is asked for only on selective deletes; a blank reason aborts even after
            ' confirmation.
            Dim Reason As String = If(deleteAll, "", XtraInputBox.Show("سبب الحذف", "الأرشيف", ""))
            If Not deleteAll AndAlso String.IsNullOrWhiteSpace(Reason) Then Exit Sub
            If deleteAll Then
                archiveStore.Delete(0, "", True)
            Else
                For Each Fedit As SilaArchiveEntry In savedSelected
                    If serviceArchiveEnabled Then
                        ' scopedService is replaced by each result, so the next deletion works on
                        ' the updated service.
                        scopedService = MedicalServiceExecutionService.DeleteAttachment(scopedService, Fedit.IDNumber, Reason, MedicalClinicalSql.UserNo())
                        ' Rows are walked backwards so RemoveAt does not shift rows that are still
                        ' unchecked.
                        For index As Integer = SavedServiceFiles.Rows.Count - 1 To 0 Step -1
                            If CLng(SavedServiceFiles.Rows(index)("IDNumber")) = Fedit.IDNumber Then SavedServiceFiles.Rows.RemoveAt(index)
                        Next
                    Else
                        archiveStore.Delete(Fedit.IDNumber, Reason, False)
                    End If
                Next
            End If
            ' The history entry records the confirmation message as its detail.
            SetUserHistory(TempDocumentType, TempDocumentID, "حذف من الأرشيف", Msg)
            Await PrepareReviewAsync()
            Await RefreshArchiveAsync()
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Async Sub CameraClicked(sender As Object, e As EventArgs) Handles BtnSilaScanner.Click
        Try
            EnsureContext(True)
            Using srv As New TaldeTra.FrmSilaScanner
                srv.ShowDialog(Me)
                ' A null FilesPathDT means the dialog produced no files; the first column of each
                ' row holds a path.
                If srv.FilesPathDT Is Nothing Then Exit Sub
                scanning = True
                For Each Fhis As DataRow In srv.FilesPathDT.Rows
                    Dim Fpath As String = Convert.ToString(Fhis(0))
                    ' The extension is lowercased first, so ".JPG" is staged as an image.
                    If {".jpg", ".jpeg", ".png", ".bmp"}.Contains(IO.Path.GetExtension(Fpath).ToLowerInvariant) Then
                        Using img As Image = Image.FromFile(Fpath)
                            StageImage(img)
                        End Using
                    Else
                        Await StageFilesAsync({Fpath})
                    End If
                Next
                scanning = False
                ChooseBatchPreparation()
            End Using
        Catch ex As Exception
            ' scanning is reset on failure too, so a failed staging does not keep deletion
            ' blocked.
            scanning = False
            ShowError(ex)
        End Try
    End Sub

    Private Async Sub SaveAndClose()
        If Await SavePendingAsync() AndAlso Not IsDisposed Then
            ' allowClose is set first, and Close is posted with BeginInvoke so it runs after this
            ' handler returns.
            allowClose = True
            BeginInvoke(New Action(AddressOf Close))
        End If
    End Sub
    Private Async Function CheckAudioAvailabilityAsync() As Task
        ' Resetting to False means that any early exit or failure leaves recording off.
        audioAllowed = False
        If Not HasSavedRecordContext() OrElse Not CanWrite() OrElse centerPreviewOnly Then
            BtnRecordAudio.Visible = False
            Exit Function
        End If
        Try
            ' The center store and reference are used when set; otherwise both are built from this
            ' form's document type, ID and source key.
            Dim activeStore = If(centerStore, SilaArchiveCenterRuntime.CreateStore)
            Dim activeReference = If(centerReference, New VelratoArchiveFileRef With {.Storage = archiveStore.StorageKind, .DocumentID = TempDocumentID, .DocumentType = TempDocumentType, .SourceKey = ArchiveSourceKey})
            Await Task.Run(Sub()
                               ' Recording is allowed only when the user holds Delete access on
                               ' the archive item; reading it for Delete demands that right.
                               activeStore.ReadFile(activeReference, SilaArchiveFolderRights.Delete)
                           End Sub)
            audioAllowed = True
        Catch ex As Exception
            BtnRecordAudio.ToolTip = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmScanner.CheckAudioAvailabilityAsync", ex.Message)
        End Try
        ' The form may have closed during the await, so its controls are touched only if it is not
        ' disposed.
        If Not IsDisposed Then BtnRecordAudio.Visible = audioAllowed AndAlso Not centerPreviewOnly
    End Function


End Class
