' Runs three desk actions (sending pending documents, exporting them to a file and importing such
' a file) and turns each outcome into one user-facing Arabic line. Each action is guarded by its
' own integer flag claimed with Interlocked.CompareExchange, so a second call while the same
' action runs returns a busy result instead of starting again. The actual work goes through
' replaceable Friend delegates, and results come back as SilaDeskActionResult; import and export
' also fill the job, path or count. The export folder defaults to a remembered folder, then the
' first ready removable drive, then My Documents, and each successful export stores its folder for
' next time.
Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Threading.Tasks

Public NotInheritable Class SilaOfflineDeskSync

    ''' <summary>
    ''' User-facing lines shown by the desk; several are reused below as fallbacks when a result is
    ''' missing or unrecognised.
    ''' </summary>
    Public Const NoConnectionLine As String = "لا يوجد اتصال بالشركة الآن. تبقى مستنداتك محفوظة على هذا الجهاز وتُرسل عند عودة الاتصال."
    Public Const SendingLine As String = "جارٍ الإرسال..."
    Public Const ExportingLine As String = "جارٍ حفظ الملف..."
    Public Const ImportingLine As String = "جارٍ استيراد الملف..."
    Public Const ExportBusyLine As String = "حفظ الملف يعمل الآن. انتظر قليلًا."
    Public Const ImportBusyLine As String = "استيراد ملف يعمل الآن. انتظر قليلًا."
    Public Const NothingToSendTip As String = "لا توجد مستندات بانتظار الإرسال"
    Public Const NothingToExportTip As String = "لا توجد مستندات لتصديرها"
    ''' <summary>
    ''' Placeholder {0} is the document count and {1} is the bare file name, since ExportLine passes
    ''' Path.GetFileName of the result path.
    ''' </summary>
    Public Const ExportFormat As String = "حُفظ {0} مستند في الملف {1} — سلّمه للمدير ليستورده."
    ''' <summary>
    ''' Starts with a space because it is appended straight after the ExportFormat sentence, and it
    ''' reuses the same count.
    ''' </summary>
    Public Const ExportTruncatedFormat As String = " الملف يحمل أول {0} مستند فقط."
    Public Const PickFolderCaption As String = "اختر المجلد الذي يُحفظ فيه الملف (مثلًا ذاكرة فلاش)"
    Public Const PickFileCaption As String = "اختر ملف المزامنة"
    Public Const PickFileFilter As String = "ملفات المزامنة (*.silasync)|*.silasync"
    Public Const ImportNoAccessLine As String = "هذه العملية للمدير فقط. اطلب صلاحية «إدارة مركز المزامنة»."
    Public Const ExportFailedLine As String = "تعذر حفظ الملف. أعد المحاولة، وإن تكرر ذلك فاتصل بالدعم."

    ''' <summary>
    ''' Keys are matched ordinally and case-sensitively, so lowercase file and entry codes and
    ''' uppercase WEB_ codes must arrive exactly as written; ImportReason trims the code before
    ''' looking it up. trailing_bytes and file_altered deliberately share one text.
    ''' </summary>
    Private Shared ReadOnly ImportReasons As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
        {"not_allowed", ImportNoAccessLine},
        {"file_missing", "الملف غير موجود. اختر الملف مرة أخرى."},
        {"file_too_large", "الملف أكبر من الحد المسموح. اطلب من الفرع إرسال مستنداته عند عودة الاتصال."},
        {"file_truncated", "الملف ناقص، وربما انقطع نسخه. انسخه من جديد من جهاز الفرع."},
        {"file_unreadable", "تعذرت قراءة الملف. تأكد أن القرص أو المجلد متاح ثم أعد المحاولة."},
        {"bad_magic", "هذا الملف ليس ملف مزامنة من سيلا. اختر الملف الذي صدّره الفرع."},
        {"bad_version", "هذا الملف من إصدار أحدث لا يعرفه هذا البرنامج. حدّث البرنامج ثم أعد المحاولة."},
        {"bad_header", "بيانات الملف غير سليمة. اطلب من الفرع تصدير الملف من جديد."},
        {"too_many_entries", "الملف يحمل مستندات أكثر من الحد المسموح. اطلب من الفرع إرسالها عند عودة الاتصال."},
        {"bad_framing", "الملف تالف. انسخه من جديد من جهاز الفرع."},
        {"entry_too_large", "أحد المستندات داخل الملف كبير جدًا. اطلب من الفرع إرساله عند عودة الاتصال."},
        {"bad_trailer", "الملف تالف أو ناقص. انسخه من جديد من جهاز الفرع."},
        {"trailing_bytes", "الملف تغيّر بعد تصديره، فلم يُستورد منه شيء. اطلب من الفرع تصديره من جديد."},
        {"file_altered", "الملف تغيّر بعد تصديره، فلم يُستورد منه شيء. اطلب من الفرع تصديره من جديد."},
        {"bad_signature", "هذا الملف لا يحمل توقيع جهاز الفرع كما ينبغي، فلم يُستورد منه شيء. اطلب من الفرع تصديره من جديد."},
        {"device_unknown", "هذا الملف ليس من جهاز مسجَّل في هذه الشركة."},
        {"device_mismatch", "رقم الجهاز في الملف لا يطابق جهازه المسجَّل في الشركة، فلم يُستورد منه شيء."},
        {"company_key_missing", "هذه الشركة لم تُجهَّز بعد لاستقبال ملفات المزامنة. اتصل بالدعم."},
        {"wrong_company", "هذا الملف من شركة أخرى. اختر ملف هذه الشركة."},
        {"not_ready", "ربط العمل دون اتصال غير جاهز على قاعدة هذه الشركة. اتصل بالدعم."},
        {"disabled", "العمل دون اتصال غير مفعّل لهذه الشركة. فعّله من الإعدادات."},
        {"transport", "انقطع الاتصال بقاعدة الشركة أثناء الاستيراد. أعد استيراد الملف نفسه: لا يتكرر أي مستند وصل."},
        {"cancelled", "أُوقف الاستيراد. أعد استيراد الملف نفسه: لا يتكرر أي مستند وصل."},
        {"import_failed", "تعذر استيراد الملف. أعد المحاولة بعد قليل."},
        {"entries_failed", "لم تُقبل بعض مستندات الملف. راجعها في مركز المزامنة."},
        {"entry_format", "أحد المستندات داخل الملف تالف."},
        {"entry_signature", "أحد المستندات داخل الملف لا يحمل توقيع الجهاز."},
        {"entry_decrypt", "أحد المستندات داخل الملف لا يمكن فتحه."},
        {"entry_seal", "أحد المستندات داخل الملف تغيّر بعد تسجيله على الجهاز."},
        {"entry_device_mismatch", "أحد المستندات داخل الملف يخص جهازًا آخر."},
        {"entry_seq_mismatch", "ترتيب أحد المستندات داخل الملف غير سليم."},
        {"WEB_REJECTED", "رفضت الشركة أحد المستندات. راجعه في مركز المزامنة."},
        {"WEB_INVALID_ENVELOPE", "بيانات أحد المستندات غير مكتملة."},
        {"WEB_REQUEST_CONFLICT", "أحد المستندات يتعارض مع مستند وصل قبله بالرقم نفسه. راجعه في مركز المزامنة."},
        {"WEB_DESKTOP_USER_INVALID", "مستخدم أحد المستندات غير موجود في الشركة."},
        {"WEB_OFFLINE_REF_CONFLICT", "رقم أحد المستندات استُعمل من قبل لمستند آخر من الجهاز نفسه. راجعه في مركز المزامنة."}
    }

    ''' <summary>
    ''' The private constructor blocks instances; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' These Shared delegates default to the real implementations and can be reassigned. Because
    ''' they are process-wide fields, a replacement affects every later caller until it is set back.
    ''' </summary>
    Friend Shared CycleRunner As Func(Of Task(Of VelratoOfflineRunnerStatus)) = AddressOf RunShellCycle
    Friend Shared FolderMemoryPath As Func(Of String) = AddressOf DefaultMemoryPath
    Friend Shared RemovableRoots As Func(Of IEnumerable(Of String)) = AddressOf FindRemovableRoots
    ''' <summary>
    ''' Last fallback for DefaultExportFolder when nothing is remembered and no removable drive is
    ''' ready.
    ''' </summary>
    Friend Shared DocumentsFolder As Func(Of String) =
        Function() System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments)
    ''' <summary>
    ''' ImportAsync invokes this delegate on a thread-pool thread, so any replacement must not touch
    ''' UI objects.
    ''' </summary>
    Friend Shared ImportRunner As Func(Of String, String, Long, SilaOfflineFileImportResult) = AddressOf RunImport

    ''' <summary>
    ''' A null status and the "off" result both become NoConnectionLine. Any other result is worded
    ''' by VelratoOfflineShell.CycleMessage, falling back to NoConnectionLine when that text is
    ''' empty.
    ''' </summary>
    Public Shared Function SendLine(status As VelratoOfflineRunnerStatus) As String
        If status Is Nothing Then Return NoConnectionLine
        Select Case status.Result
            Case "off"
                Return NoConnectionLine
            Case Else
                Dim line As String = VelratoOfflineShell.CycleMessage(status)
                Return If(line.Length > 0, line, NoConnectionLine)
        End Select
    End Function

    ''' <summary>
    ''' Only "ok" builds a formatted line. For example, Count 12 with FilePath
    ''' E:\Sync\branch.silasync gives count 12 and name branch.silasync, and when Truncated is set
    ''' the truncation sentence is appended with 12 again. Null or unknown statuses become
    ''' ExportFailedLine.
    ''' </summary>
    Public Shared Function ExportLine(result As SilaOfflineFileExportResult) As String
        If result Is Nothing Then Return ExportFailedLine
        Select Case result.Status
            Case "ok"
                Dim line As String = String.Format(CultureInfo.InvariantCulture, ExportFormat,
                                                   result.Count, Path.GetFileName(result.FilePath))
                If result.Truncated Then
                    line &= String.Format(CultureInfo.InvariantCulture, ExportTruncatedFormat, result.Count)
                End If
                Return line
            Case "empty" : Return "لا توجد مستندات لتصديرها."
            Case "folder_missing" : Return "المجلد المختار غير موجود. اختر مجلدًا آخر."
            Case "io_error" : Return "تعذرت الكتابة في هذا المجلد. تأكد أن القرص متصل وفيه مساحة ثم أعد المحاولة."
            Case "not_provisioned" : Return "هذا الجهاز غير مجهّز للعمل دون اتصال."
            Case Else : Return ExportFailedLine
        End Select
    End Function

    ''' <summary>
    ''' Looks up the trimmed code first. An unlisted code starting with WEB_ is then worded by
    ''' SilaOfflineDeskController.ReasonText, but that check uses the untrimmed code, so a WEB_ code
    ''' with leading spaces falls to the generic line, as does Nothing.
    ''' </summary>
    Public Shared Function ImportReason(code As String) As String
        Dim line As String = Nothing
        If code IsNot Nothing AndAlso ImportReasons.TryGetValue(code.Trim(), line) Then Return line
        If code IsNot Nothing AndAlso code.StartsWith("WEB_", StringComparison.Ordinal) Then
            Return SilaOfflineDeskController.ReasonText(code)
        End If
        Return "تعذر استيراد الملف لسبب غير معروف. أعد المحاولة، وإن تكرر ذلك فاتصل بالدعم."
    End Function

    ''' <summary>
    ''' Exposes the dictionary's key collection directly rather than a copy, so callers see exactly
    ''' the codes ImportReason resolves locally.
    ''' </summary>
    Public Shared ReadOnly Property ImportCodes As IEnumerable(Of String)
        Get
            Return ImportReasons.Keys
        End Get
    End Property

    ''' <summary>
    ''' "refused" shows only the reason. "stopped" adds the reason, the counts and the skipped
    ''' count. Every other status, including "ok" and "partial", gets the success line. With
    ''' Accepted 5, AlreadyReceived 2 and Failed 1, the counts read 5, 2 and 1, followed by the
    ''' first failed entry's reason.
    ''' </summary>
    Public Shared Function ImportLine(result As SilaOfflineFileImportResult) As String
        If result Is Nothing Then Return ImportReason("import_failed")
        Dim culture As CultureInfo = CultureInfo.InvariantCulture
        If result.Status = "refused" Then Return ImportReason(result.Code)
        ' Counts use the invariant culture so the digits stay Western regardless of the machine's
        ' regional settings.
        Dim counts As String = "المقبول: " & result.Accepted.ToString(culture) & "   •   وصل من قبل: " & result.AlreadyReceived.ToString(culture) & "   •   لم يُقبل: " & result.Failed.ToString(culture)
        If result.Status = "stopped" Then
            Return "توقف الاستيراد قبل نهايته. " & ImportReason(result.Code) & "   (" & counts & "   •   لم يُجرَّب: " & result.Skipped.ToString(culture) & ")"
        End If
        Dim line As String = "تم استيراد الملف.   " & counts & "."
        If result.Failed > 0 Then
            Dim firstReason As String = String.Empty
            ' Only the first failed entry that has a non-empty code is worded; further failures
            ' appear only in the Failed count.
            For Each entry As SilaOfflineFileEntryResult In result.Entries
                If entry.Status = "failed" AndAlso entry.Code.Length > 0 Then
                    firstReason = ImportReason(entry.Code)
                    Exit For
                End If
            Next
            ' Falls back to the generic entries_failed text when no failed entry carried a code.
            If firstReason.Length = 0 Then firstReason = ImportReason("entries_failed")
            line &= " " & firstReason
        End If
        Return line
    End Function

    ''' <summary>
    ''' Gets or creates the shell's auto-sync runner and triggers one manual send cycle, passing the
    ''' arguments through unchanged.
    ''' </summary>
    Private Shared Function RunShellCycle() As Task(Of VelratoOfflineRunnerStatus)
        Return VelratoOfflineShell.EnsureAutoSync().TriggerAsync("manual", True, "send")
    End Function

    ''' <summary>
    ''' Volatile.Read lets a UI thread see the flag written by Interlocked on whatever thread ran
    ''' SendNowAsync.
    ''' </summary>
    Public Shared ReadOnly Property IsSending As Boolean
        Get
            Return Volatile.Read(_sending) <> 0
        End Get
    End Property

    ''' <summary>
    ''' 0 means idle and 1 means running. Separate flags let send, export and import overlap each
    ''' other but never run twice at once.
    ''' </summary>
    Private Shared _sending As Integer
    Private Shared _exporting As Integer
    Private Shared _importing As Integer

    ''' <summary>
    ''' A busy call returns the shell's own "busy" wording. The controller's store is released
    ''' before the cycle runs.
    ''' </summary>
    Public Shared Async Function SendNowAsync(controller As SilaOfflineDeskController) As Task(Of SilaDeskActionResult)
        If Interlocked.CompareExchange(_sending, 1, 0) <> 0 Then Return New SilaDeskActionResult() With {
            .Ok = False, .Line = VelratoOfflineShell.CycleMessage(New VelratoOfflineRunnerStatus() With {.Result = "busy"})}
        Try
            If controller IsNot Nothing Then controller.ReleaseStore()
            Dim status As VelratoOfflineRunnerStatus = Nothing
            Try
                status = Await CycleRunner.Invoke()
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                Trace.TraceWarning("SILA_DESKTOP_OFFLINE_SENDNOW_FAILED " & ex.GetType().Name)
                Return New SilaDeskActionResult() With {.Ok = False, .Line = NoConnectionLine}
            End Try
            ' Ok is true only for an "ok" result; every other result still gets a readable line
            ' from SendLine.
            Return New SilaDeskActionResult() With {
                .Ok = status IsNot Nothing AndAlso status.Result = "ok",
                .Line = SendLine(status)}
        Finally
            ' Runs on every exit path, including the early return from the catch block, so the
            ' flag cannot stay stuck at 1.
            Interlocked.Exchange(_sending, 0)
        End Try
    End Function

    ''' <summary>
    ''' IO, access and argument errors while reading the remembered path are swallowed so the lookup
    ''' falls through to the next choice. A remembered folder that no longer exists is skipped the
    ''' same way.
    ''' </summary>
    Public Shared Function DefaultExportFolder() As String
        Try
            Dim remembered As String = FolderMemoryPath.Invoke()
            If remembered IsNot Nothing AndAlso File.Exists(remembered) Then
                Dim folder As String = File.ReadAllText(remembered, System.Text.Encoding.UTF8).Trim()
                If folder.Length > 0 AndAlso Directory.Exists(folder) Then Return folder
            End If
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is ArgumentException
        End Try
        ' Returning inside the loop takes only the first ready removable drive.
        For Each drive As String In RemovableRoots.Invoke()
            Return drive
        Next
        Return DocumentsFolder.Invoke()
    End Function

    ''' <summary>
    ''' Best effort: blank inputs are ignored and write errors are swallowed, so a failed save never
    ''' fails the export itself.
    ''' </summary>
    Public Shared Sub RememberExportFolder(folder As String)
        Try
            Dim memoryPath As String = FolderMemoryPath.Invoke()
            If String.IsNullOrWhiteSpace(memoryPath) OrElse String.IsNullOrWhiteSpace(folder) Then Return
            Directory.CreateDirectory(Path.GetDirectoryName(memoryPath))
            ' Writes UTF-8 without a byte-order mark, and DefaultExportFolder trims whatever it
            ' reads back.
            File.WriteAllText(memoryPath, folder, New System.Text.UTF8Encoding(False))
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is ArgumentException
        End Try
    End Sub

    ''' <summary>
    ''' Trimming the trailing separator makes GetDirectoryName return the store root's parent, so
    ''' C:\Data\Store\ becomes C:\Data and the file is C:\Data\OfflineExportFolder.txt, beside the
    ''' store rather than inside it.
    ''' </summary>
    Private Shared Function DefaultMemoryPath() As String
        Return Path.Combine(Path.GetDirectoryName(VelratoOfflineStore.DefaultRoot().TrimEnd(Path.DirectorySeparatorChar)), "OfflineExportFolder.txt")
    End Function

    ''' <summary>
    ''' Keeps only drives that are Removable and ready; an IO or access error ends the scan but
    ''' keeps the drives already found.
    ''' </summary>
    Private Shared Function FindRemovableRoots() As IEnumerable(Of String)
        Dim found As New List(Of String)()
        Try
            For Each drive As DriveInfo In DriveInfo.GetDrives()
                If drive.DriveType = DriveType.Removable AndAlso drive.IsReady Then found.Add(drive.RootDirectory.FullName)
            Next
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
        End Try
        Return found
    End Function

    ''' <summary>
    ''' Passes Nothing as the fourth argument of VelratoOfflineFileSync.Import.
    ''' </summary>
    Private Shared Function RunImport(connectionString As String, filePath As String, actorUserNo As Long) As SilaOfflineFileImportResult
        Return VelratoOfflineFileSync.Import(connectionString, filePath, actorUserNo, Nothing)
    End Function

    ''' <summary>
    ''' Runs the import on a thread-pool thread. Any exception except OutOfMemoryException becomes a
    ''' synthetic refused result with code import_failed, so the caller always receives a job and a
    ''' line.
    ''' </summary>
    Public Shared Async Function ImportAsync(connectionString As String, filePath As String, actorUserNo As Long) As Task(Of SilaDeskActionResult)
        If Interlocked.CompareExchange(_importing, 1, 0) <> 0 Then
            Return New SilaDeskActionResult() With {.Ok = False, .Line = ImportBusyLine}
        End If
        Try
            Dim importJob As SilaOfflineFileImportResult = Nothing
            Try
                importJob = Await Task.Run(Function() ImportRunner.Invoke(connectionString, filePath, actorUserNo))
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                Trace.TraceWarning("SILA_DESKTOP_OFFLINE_IMPORT_FAILED " & ex.GetType().Name)
                importJob = New SilaOfflineFileImportResult() With {.Status = "refused", .Code = "import_failed"}
            End Try
            ' Both "ok" and "partial" count as success, even though a partial import's line also
            ' reports rejected documents. The job is returned in every case.
            Return New SilaDeskActionResult() With {
                .Ok = importJob IsNot Nothing AndAlso (importJob.Status = "ok" OrElse importJob.Status = "partial"),
                .Line = ImportLine(importJob),
                .Import = importJob
            }
        Finally
            Interlocked.Exchange(_importing, 0)
        End Try
    End Function

    ''' <summary>
    ''' A null controller is rejected before the flag is claimed, so it never blocks a later export.
    ''' </summary>
    Public Shared Async Function ExportAsync(controller As SilaOfflineDeskController, folder As String) As Task(Of SilaDeskActionResult)
        If controller Is Nothing Then Return New SilaDeskActionResult() With {.Ok = False, .Line = ExportFailedLine}
        If Interlocked.CompareExchange(_exporting, 1, 0) <> 0 Then Return New SilaDeskActionResult() With {.Ok = False, .Line = ExportBusyLine}

        Try
            ' There is no catch here: an exception from ExportToFolder reaches the caller after
            ' Finally clears the flag.
            Dim exportJob As SilaOfflineFileExportResult = Await Task.Run(Function() controller.ExportToFolder(folder))
            Dim exportJobOk As Boolean = exportJob IsNot Nothing AndAlso exportJob.Status = "ok"
            ' The folder is remembered only after a successful export, so a failing folder never
            ' becomes the next default.
            If exportJobOk Then RememberExportFolder(folder)
            ' FilePath and Count are filled only on success and are otherwise empty and zero.
            Return New SilaDeskActionResult() With {
                .Ok = exportJobOk,
                .Line = ExportLine(exportJob),
                .FilePath = If(exportJobOk, exportJob.FilePath, String.Empty),
                .Count = If(exportJobOk, exportJob.Count, 0)
            }
        Finally
            Interlocked.Exchange(_exporting, 0)
        End Try
    End Function
End Class

''' <summary>
''' An immutable pair identifying a document. ToString gives "DocType:FatoraID" with invariant
''' digits, for example 3 and 1045 give "3:1045".
''' </summary>
Public Structure SilaDocumentKey
    Public ReadOnly DocType As Long
    Public ReadOnly FatoraID As Long
    Public Sub New(docType As Long, fatoraId As Long)
        Me.DocType = docType : Me.FatoraID = fatoraId
    End Sub
    Public Overrides Function ToString() As String
        Return DocType.ToString(Globalization.CultureInfo.InvariantCulture) & ":" & FatoraID.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
End Structure
