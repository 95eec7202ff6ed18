' Sends selected archive entries to a WhatsApp sending center and loads the archive when the form
' opens. On send, unsaved entries are saved first, and failed ones can be dropped. Each remaining
' entry is then materialized, copied to a staging path named with its revision, classified by
' extension and tagged with a storage reference before the list goes to the center dialog. On
' load, access is checked and an archive store is built on the chosen connection. The splitter
' width is restored from the registry, and the preparation steps run in sequence. Any load failure
' shows the error and closes the form.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPdfViewer
Imports DevExpress.XtraReports.UI
Imports PrivaFen
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net.Http
Imports Microsoft.Win32

Partial Public Class FrmScanner
    Inherits XtraForm

    ' ── التشغيل: إرسال المحدد عبر واتساب ───────────────────
    ' يُجمّع الملفات المحددة كقائمة مرفقات ثم يفتح مركز الإرسال.
    ' الملفات تُنسخ إلى مسار مؤقت بمسمّى موحّد يضم رقم الإصدار.
    Private Async Sub SendArchiveWhatsApp(sender As Object, e As EventArgs) Handles BtnWhatsApp.Click
        ' Ignores the click while another operation or a scan is running.
        If busy OrElse scanning Then Exit Sub
        Dim selection As List(Of SilaArchiveEntry) = SelectedEntries()
        If selection.Count = 0 Then Exit Sub
        ' An IDNumber of 0 marks an unsaved entry, so the save is attempted only then. The prompt
        ' appears only when that save reports failure.
        If selection.Any(Function(x) x.IDNumber = 0) AndAlso Not Await SaveEntriesAsync(selection) Then
            If XtraMessageBox.Show("بعض الملفات لم تُحفظ. هل تريد استبعادها وتجهيز الملفات المحفوظة فقط؟", "إرسال المحدد", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
            ' Keeps only entries that now have a positive IDNumber.
            selection = selection.Where(Function(x) x.IDNumber > 0).ToList
        End If
        If selection.Count = 0 Then Exit Sub
        ' The flag is set before Try so that Finally always clears it and refreshes the controls,
        ' even on error.
        busy = True
        ApplyAvailability()
        Try
            EnsureContext(False)
            DemandCenterExport()
            ' The staging object and the center are both disposed once the modal dialog returns.
            Using staging As New SilaArchiveStaging
                Using center As New FrmWhatsAppCenter
                    Dim files As New List(Of SilaWhatsAppArchiveFile)
                    For Each ent As SilaArchiveEntry In selection
                        Dim src As String = Await MaterializeAsync(ent)
                        ' For example, "scan.pdf" at revision 3 becomes "scan — إصدار 3.pdf". With
                        ' an empty ResolvedRevision the name is unchanged.
                        Dim target As String = staging.NewPath(
                            Path.GetFileNameWithoutExtension(src) &
                            If(ent.ResolvedRevision <> Guid.Empty, " — إصدار " & ent.RevisionNumber.ToString(), "") &
                            Path.GetExtension(src))
                        Await Task.Run(Sub() File.Copy(src, target, True))
                        ' Extensions are compared in lowercase, so ".JPG" gives Image, and any
                        ' unlisted extension gives Document.
                        Dim kind As String =
                            If(New String() {".m4a", ".mp3"}.Contains(Path.GetExtension(target).ToLowerInvariant()), "Audio",
                            If(New String() {".png", ".jpg", ".jpeg", ".gif", ".webp"}.Contains(Path.GetExtension(target).ToLowerInvariant()), "Image", "Document"))
                        ' With a center store the reference is "center:kind:id:revision".
                        ' Otherwise it is "kind:doctype:docid:id:revision". The revision is
                        ' written as 32 hex digits without hyphens.
                        Dim ref As String =
                            If(centerStore IsNot Nothing,
                            "center:" & archiveStore.StorageKind.ToString() & ":" & ent.IDNumber.ToString() & ":" & ent.ResolvedRevision.ToString("N"),
                            archiveStore.StorageKind.ToString() & ":" & TempDocumentType.ToString() & ":" & TempDocumentID.ToString() & ":" & ent.IDNumber.ToString() & ":" & ent.ResolvedRevision.ToString("N"))
                        files.Add(New SilaWhatsAppArchiveFile(target, kind, ref))
                    Next
                    center.ApplyArchiveDraft(files, "مرفقات " & TempLblTitel & " — " & TempDocumentID.ToString())
                    center.ShowDialog(Me)
                End Using
            End Using
        Catch ex As Exception
            ShowError(ex)
        Finally
            busy = False
            ApplyAvailability()
        End Try
    End Sub

    ' ── تحميل الأرشيف (مع التفعيل) ──────────────────────────
    Private Async Sub ArchiveLoaded(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Either the service archive or form access for this Tag is enough to continue.
            If Not serviceArchiveEnabled AndAlso
               Not GlobalVariables.FormAccess(CStr(Tag), False) Then
                Throw New UnauthorizedAccessException("ترخيصك لا يدعم الأرشيف الإلكتروني.")
            End If
            ' The connection comes from centerStore first, then scopedService when the service
            ' archive is enabled, then the clinical connection. Storage defaults to Document, and
            ' the authorization callback is passed only with a center store.
            archiveStore = New SilaArchiveStore(
                If(centerStore IsNot Nothing,
                centerStore.ConnectionString,
                If(serviceArchiveEnabled,
                scopedService.ConnectionString, MedicalClinicalSql.ConnectionString())),
                TempDocumentID, TempDocumentType, MedicalClinicalSql.UserNo(),
                If(centerReference Is Nothing, CInt(SilaArchiveStorageKind.Document), CInt(centerReference.Storage)),
                If(centerStore Is Nothing, Nothing, New Action(Of Data.SqlClient.SqlConnection, Data.SqlClient.SqlTransaction, String)(AddressOf AuthorizeCenter)))
            ArchiveTitle.Text = "الأرشيف الإلكتروني  /  " & TempLblTitel &
                                "  —  " & TempDocumentID.ToString
            archiveStore.SourceKey = ArchiveSourceKey
            archiveStore.RestrictSource = centerStore IsNot Nothing
            Text = ArchiveTitle.Text
            ' Falls back to 420 when the value is missing.
            Dim saved As Integer = CInt(If(Registry.GetValue(
                "HKEY_CURRENT_USER\Software\TelvaBex\Archive", "ListWidth", 420), 420))
            ' The list width is clamped to at least 340 and at most half the splitter. For Width
            ' 1200 and saved 420, the width is 420 and the distance is 780.
            ArchiveSplit.SplitterDistance = Math.Max(ArchiveSplit.Panel1MinSize,
                ArchiveSplit.Width - Math.Max(340, Math.Min(saved, ArchiveSplit.Width \ 2)))
            ' These steps run one after another, and ArchiveReady is raised only after all of them
            ' finish.
            Await PrepareReviewAsync()
            Await RefreshArchiveAsync()
            Await FocusCenterFileAsync()
            Await CheckAudioAvailabilityAsync()
            Await CheckPhoneUploadAvailabilityAsync()
            RaiseEvent ArchiveReady(Me, EventArgs.Empty)
        Catch ex As Exception
            ShowError(ex)
            allowClose = True
            Close()
        End Try
    End Sub

End Class
