' Turns a caller-exported PDF report into a queued WhatsApp document job. A preview fixes the
' normalized recipient, the trimmed message, a safe file name and a new command id. The caller's
' confirmPreview decides whether to continue, and only then is the attachment frozen and passed to
' the caller's enqueue. ExportPdfBytes gives exportPdf a temporary path, reads the file back and
' deletes it. A second class resolves a recipient phone and asks the user when the account has
' none.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports ZaldaTor.Core.Contracts

Public NotInheritable Class SilaWhatsAppReportSendWorkflow
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Trims both inputs, treats Nothing as empty, and strips the tatweel character from the title
    ''' before matching the number label. The result is title, then ' رقم: ', then number, with
    ''' fixed Arabic fallbacks when either part is blank.
    ''' </summary>
    Public Shared Function BuildDefaultMessage(ByVal documentTitle As String, ByVal documentNumber As String) As String
        Dim title As String = If(documentTitle, String.Empty).Trim().Replace("ـ", String.Empty)
        Dim number As String = If(documentNumber, String.Empty).Trim()

        If title.Length = 0 Then Return If(number.Length = 0, "مرفق", "مستند رقم: " & number)
        If number.Length = 0 Then Return title

        ' Regex.Escape keeps characters such as '.' or '+' in the number literal. For example,
        ' title 'Invoice رقم: 15' with number '15' becomes 'Invoice', so the result is 'Invoice
        ' رقم: 15' instead of repeating the number.
        Dim trailingNumberPattern As String = "\s*رقم\s*:?[\s]*" & Regex.Escape(number) & "\s*$"
        If Regex.IsMatch(title, trailingNumberPattern) Then
            title = Regex.Replace(title, trailingNumberPattern, String.Empty).Trim()
        Else
            ' Only a bare trailing label is dropped here, so 'Invoice رقم' with '15' gives
            ' 'Invoice رقم: 15'. A title ending in a different number keeps it, and the new label
            ' and number are appended after it.
            title = Regex.Replace(title, "\s*رقم\s*:?\s*$", String.Empty).Trim()
        End If

        If title.Length = 0 Then Return "مستند رقم: " & number
        Return title & " رقم: " & number
    End Function

    ''' <summary>
    ''' This overload builds a preview without bytes and delegates to the lazy-export overload, so
    ''' exportPdf runs only after confirmation.
    ''' </summary>
    Public Shared Function Execute(ByVal tempRoot As String,
                                   ByVal documentTitle As String,
                                   ByVal documentNumber As String,
                                   ByVal recipient As String,
                                   ByVal message As String,
                                   ByVal exportPdf As Action(Of String),
                                   ByVal confirmPreview As Func(Of SilaWhatsAppReportPreview, Boolean),
                                   ByVal enqueue As Func(Of String, String, SilaWhatsAppOutboxAttachment, SilaWhatsAppOutboxJob)) As SilaWhatsAppReportSendResult
        If exportPdf Is Nothing Then Throw New ArgumentNullException(NameOf(exportPdf))
        If confirmPreview Is Nothing Then Throw New ArgumentNullException(NameOf(confirmPreview))
        If enqueue Is Nothing Then Throw New ArgumentNullException(NameOf(enqueue))

        Dim preview As SilaWhatsAppReportPreview = CreatePreview(
            documentTitle, documentNumber, recipient, message)
        ' The adapter forwards recipient, message and attachment to the three-argument enqueue;
        ' the command id is not passed on.
        Return Execute(
            tempRoot, preview, exportPdf, confirmPreview,
            Function(requestId As Guid, normalizedRecipient As String, normalizedMessage As String, attachment As SilaWhatsAppOutboxAttachment) _
                enqueue(normalizedRecipient, normalizedMessage, attachment))

    End Function

    ''' <summary>
    ''' Nothing is exported here. The recipient is normalized first, so an invalid number fails with
    ''' WA_REPORT_RECIPIENT_INVALID before any PDF work.
    ''' </summary>
    Public Shared Function CreatePreview(ByVal documentTitle As String,
                                         ByVal documentNumber As String,
                                         ByVal recipient As String,
                                         ByVal message As String) As SilaWhatsAppReportPreview
        Return New SilaWhatsAppReportPreview(
            Guid.NewGuid(), NormalizeReportRecipient(recipient), (If(message, String.Empty)).Trim(),
            SafePdfFileName(documentTitle, documentNumber))
    End Function

    ''' <summary>
    ''' This eager variant exports and hashes now, so the preview can show size and hash, and a
    ''' later Execute skips the export. A bad recipient aborts before exportPdf runs.
    ''' </summary>
    Public Shared Function CreatePreview(ByVal tempRoot As String,
                                         ByVal documentTitle As String,
                                         ByVal documentNumber As String,
                                         ByVal recipient As String,
                                         ByVal message As String,
                                         ByVal exportPdf As Action(Of String)) As SilaWhatsAppReportPreview
        If exportPdf Is Nothing Then Throw New ArgumentNullException(NameOf(exportPdf))
        Dim normalizedRecipient As String = NormalizeReportRecipient(recipient)
        Dim fileName As String = SafePdfFileName(documentTitle, documentNumber)
        Dim bytes() As Byte = ExportPdfBytes(tempRoot, exportPdf)
        Dim sha256 As String = ComputeSha256(bytes)
        Return New SilaWhatsAppReportPreview(
            Guid.NewGuid(), normalizedRecipient, (If(message, String.Empty)).Trim(),
            fileName, bytes, sha256)
    End Function

    ''' <summary>
    ''' The draft uses the default caption, source kind 'Report' and the trimmed number as source
    ''' id. requireCleanup makes the call throw if the temporary PDF survives, even after a good
    ''' export.
    ''' </summary>
    Public Shared Function CreateCenterDraft(ByVal tempRoot As String,
                                             ByVal documentTitle As String,
                                             ByVal documentNumber As String,
                                             ByVal exportPdf As Action(Of String)) As SilaWhatsAppCenterDocumentDraft
        If exportPdf Is Nothing Then Throw New ArgumentNullException(NameOf(exportPdf))
        Dim fileName As String = SafePdfFileName(documentTitle, documentNumber)
        Dim bytes() As Byte = ExportPdfBytes(tempRoot, exportPdf, requireCleanup:=True)
        Return New SilaWhatsAppCenterDocumentDraft(
            BuildDefaultMessage(documentTitle, documentNumber), fileName, "Report",
            If(documentNumber, String.Empty).Trim(), bytes, ComputeSha256(bytes))
    End Function

    Public Shared Function Execute(ByVal tempRoot As String,
                                   ByVal preview As SilaWhatsAppReportPreview,
                                   ByVal exportPdf As Action(Of String),
                                   ByVal confirmPreview As Func(Of SilaWhatsAppReportPreview, Boolean),
                                   ByVal enqueue As Func(Of Guid, String, String,
                                                          SilaWhatsAppOutboxAttachment,
                                                          SilaWhatsAppOutboxJob)) As SilaWhatsAppReportSendResult
        ' Guid.Empty is rejected like a missing preview, because the command id is what enqueue
        ' receives.
        If preview Is Nothing OrElse preview.CommandId = Guid.Empty Then _
            Throw New ArgumentException("WA_REPORT_PREVIEW_REQUIRED", NameOf(preview))
        If exportPdf Is Nothing Then Throw New ArgumentNullException(NameOf(exportPdf))
        If confirmPreview Is Nothing Then Throw New ArgumentNullException(NameOf(confirmPreview))
        If enqueue Is Nothing Then Throw New ArgumentNullException(NameOf(enqueue))
        ' Declining returns Queued False and Job Nothing, and nothing is exported or queued.
        If Not confirmPreview(preview) Then Return New SilaWhatsAppReportSendResult()
        ' The export runs only if the preview has no bytes yet. Any failure in it propagates
        ' before enqueue.
        EnsureFrozenAttachment(preview, tempRoot, exportPdf)
        Return EnqueueFrozenPreview(preview, enqueue)
    End Function

    ''' <summary>
    ''' This overload never exports. An unfrozen preview makes CreateAttachment throw
    ''' WA_REPORT_ATTACHMENT_NOT_FROZEN after the user has confirmed.
    ''' </summary>
    Public Shared Function Execute(ByVal preview As SilaWhatsAppReportPreview,
                                   ByVal confirmPreview As Func(Of SilaWhatsAppReportPreview, Boolean),
                                   ByVal enqueue As Func(Of Guid, String, String,
                                                          SilaWhatsAppOutboxAttachment,
                                                          SilaWhatsAppOutboxJob)) As SilaWhatsAppReportSendResult
        If preview Is Nothing OrElse preview.CommandId = Guid.Empty Then _
            Throw New ArgumentException("WA_REPORT_PREVIEW_REQUIRED", NameOf(preview))
        If confirmPreview Is Nothing Then Throw New ArgumentNullException(NameOf(confirmPreview))
        If enqueue Is Nothing Then Throw New ArgumentNullException(NameOf(enqueue))

        If Not confirmPreview(preview) Then Return New SilaWhatsAppReportSendResult()
        Return EnqueueFrozenPreview(preview, enqueue)

    End Function

    Private Shared Function EnqueueFrozenPreview(
            ByVal preview As SilaWhatsAppReportPreview,
            ByVal enqueue As Func(Of Guid, String, String,
                                   SilaWhatsAppOutboxAttachment,
                                   SilaWhatsAppOutboxJob)) _
        As SilaWhatsAppReportSendResult

        Dim attachment As SilaWhatsAppOutboxAttachment = preview.CreateAttachment()
        Dim job As SilaWhatsAppOutboxJob =
            enqueue(preview.CommandId, preview.RecipientE164,
                           preview.MessageText, attachment)
        ' A Nothing job is an error, because an unqueued result is reserved for a declined
        ' preview.
        If job Is Nothing Then
            Throw New InvalidOperationException("WA_REPORT_ENQUEUE_FAILED")
        End If

        Return New SilaWhatsAppReportSendResult() With {.Queued = True, .Job = job}
    End Function

    Private Shared Sub EnsureFrozenAttachment(ByVal preview As SilaWhatsAppReportPreview,
                                             ByVal tempRoot As String,
                                             ByVal exportPdf As Action(Of String))
        ' The check and the export sit under one lock, so concurrent sends of one preview export
        ' once; the second caller waits and then finds frozen bytes. FreezeAttachment re-enters
        ' the same lock on the same thread, which Monitor allows.
        SyncLock preview.AttachmentSyncRoot
            If preview.HasFrozenAttachment Then
                Return
            End If

            Dim bytes() As Byte = ExportPdfBytes(tempRoot, exportPdf)
            preview.FreezeAttachment(bytes, ComputeSha256(bytes))
        End SyncLock
    End Sub
    Private Shared Function ExportPdfBytes(ByVal tempRoot As String,
                                          ByVal exportPdf As Action(Of String),
                                          Optional ByVal requireCleanup As Boolean = False) As Byte()
        If String.IsNullOrWhiteSpace(tempRoot) Then _
            Throw New InvalidOperationException("WA_REPORT_TEMP_UNAVAILABLE")
        Directory.CreateDirectory(tempRoot)

        ' The file name is 32 hex digits from a new GUID, so parallel exports into one folder do
        ' not share a path in practice.
        Dim pdfPath As String = Path.Combine(tempRoot, Guid.NewGuid().ToString("N") & ".pdf")
        Try
            exportPdf(pdfPath)
            ' exportPdf returns nothing, so a missing or zero-length file is the only failure
            ' signal checked here.
            If Not File.Exists(pdfPath) Then _
                Throw New InvalidOperationException("WA_REPORT_EXPORT_MISSING")

            Dim bytes() As Byte = File.ReadAllBytes(pdfPath)
            If bytes.Length = 0 Then _
                Throw New InvalidOperationException("WA_REPORT_EXPORT_EMPTY")

            Return bytes
        Finally
            ' Delete errors are caught, so by default cleanup cannot mask the returned bytes or an
            ' earlier exception.
            Dim cleanupFailure As Exception = Nothing
            Try
                If File.Exists(pdfPath) Then File.Delete(pdfPath)
            Catch ex As Exception
                cleanupFailure = ex
            End Try

            ' In strict mode this throws even after a successful read and replaces any exception
            ' from the Try block. The delete error, if any, becomes the inner exception.
            If requireCleanup AndAlso (cleanupFailure IsNot Nothing _
                OrElse File.Exists(pdfPath)) Then
                Throw New InvalidOperationException("WA_REPORT_TEMP_CLEANUP_FAILED",
                                                   cleanupFailure)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Every exception from Normalize becomes one fixed code, and the original is not kept as an
    ''' inner exception.
    ''' </summary>
    Private Shared Function NormalizeReportRecipient(ByVal recipient As String) As String
        Try
            Return VelratoWhatsAppE164.Normalize(recipient)
        Catch ex As Exception
            Throw New InvalidOperationException("WA_REPORT_RECIPIENT_INVALID")
        End Try
    End Function

    ''' <summary>
    ''' A space is inserted only when both parts are present. 'Report' is used when nothing remains,
    ''' and the stem is capped at 220 characters before '.pdf' is added. For example, title
    ''' 'Q1/Sales' with number '7' gives 'Q1_Sales 7.pdf'.
    ''' </summary>
    Private Shared Function SafePdfFileName(ByVal title As String, ByVal number As String) As String
        Dim cleanTitle As String = If(title, String.Empty).Trim()
        Dim cleanNumber As String = If(number, String.Empty).Trim()
        Dim fileName As String = (cleanTitle & If(cleanTitle <> String.Empty AndAlso
                                                  cleanNumber <> String.Empty, " ", String.Empty) &
                                  cleanNumber).Trim()
        If fileName = String.Empty Then fileName = "Report"

        For Each invalid As Char In Path.GetInvalidFileNameChars()
            fileName = fileName.Replace(invalid, "_"c)
        Next
        ' Trailing dots are removed so the stem is not followed by a doubled dot when '.pdf' is
        ' added.
        fileName = fileName.Trim().TrimEnd("."c)
        If fileName = String.Empty Then fileName = "Report"
        If fileName.Length > 220 Then fileName = fileName.Substring(0, 220)
        Return fileName & ".pdf"
    End Function

    ''' <summary>
    ''' Returns 64 lowercase hex characters.
    ''' </summary>
    Private Shared Function ComputeSha256(ByVal bytes() As Byte) As String
        Using sha As SHA256 = SHA256.Create()
            Return String.Concat(sha.ComputeHash(bytes).Select(Function(value As Byte) value.ToString("x2")))
        End Using
    End Function
End Class

Public NotInheritable Class SilaWhatsAppRecipientPhoneWorkflow
    Private Sub New()
    End Sub

    Public Shared Function NeedsPhone(ByVal countryCode As String, ByVal phone As String) As Boolean
        Return VelratoWhatsAppE164.IsMissingAccountPhone(countryCode, phone)
    End Function

    ''' <summary>
    ''' Returns True with a recipient built from the stored phone or from the user's entry, and
    ''' False with an empty recipient when the entry is blank. requestPhone receives the account
    ''' name and is required and called only when a phone is needed.
    ''' </summary>
    Public Shared Function TryResolve(ByVal countryCode As String,
                                      ByVal phone As String,
                                      ByVal accountName As String,
                                      ByVal requestPhone As Func(Of String, String),
                                      ByRef recipient As String) As Boolean
        recipient = String.Empty
        If Not NeedsPhone(countryCode, phone) Then
            recipient = SilaWhatsAppCenterPresenter.NormalizePhone(countryCode, phone)
            Return True
        End If

        If requestPhone Is Nothing Then Throw New ArgumentNullException(NameOf(requestPhone))
        Dim entered As String = requestPhone(If(accountName, String.Empty))
        If String.IsNullOrWhiteSpace(entered) Then Return False
        ' The account's country code is not applied to an entered number.
        recipient = SilaWhatsAppCenterPresenter.NormalizePhone(String.Empty, entered)
        Return True
    End Function
End Class
