' Submits a support ticket in the background, so a caller can report a problem without opening the
' ticket screen. Enqueue builds a draft from the message and diagnostic text and picks a submit
' function: SubmitOverride when set, otherwise the real workflow. It then chains the work onto one
' shared task, so submissions run one at a time on the thread pool in enqueue order. Each finished
' submission posts ReportCompletion back through the caller's synchronization context, and
' ReportCompletion shows the outcome through ShowResult. Gate guards the task chain and the set of
' started issue ids; that set blocks repeat sends and is cleared for an id when its submission
' fails, so a retry can go through.
Imports System.Text
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

Friend NotInheritable Class ZaldaTorBackgroundReporter
    ''' <summary>
    ''' Lock for Started and _tail: Enqueue reads and writes both, and ReportCompletion removes ids
    ''' from Started on whatever thread the completion was posted to.
    ''' </summary>
    Private Shared ReadOnly Gate As New Object
    ''' <summary>
    ''' Tail of the submission chain. Each Enqueue replaces it with a continuation of itself, so the
    ''' next submission body starts only after the previous one has finished.
    ''' </summary>
    Private Shared _tail As Task = Task.CompletedTask
    ''' <summary>
    ''' Issue ids that are queued or were persisted. An id stays here after success, so the same
    ''' issue is not sent twice, and it is removed when its submission fails.
    ''' </summary>
    Private Shared ReadOnly Started As New HashSet(Of Guid)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' When set, this is used instead of the real workflow, and both the product-policy check and
    ''' the environment snapshot are skipped.
    ''' </summary>
    Friend Shared Property SubmitOverride As Func(Of ZaldaTorTicketDraft, ZaldaTorSubmissionResult)

    ''' <summary>
    ''' Count of submissions enqueued but not yet finished; it is changed only through Interlocked.
    ''' </summary>
    Private Shared _pending As Integer
    Friend Shared ReadOnly Property PendingCount As Integer
        Get
            ' The volatile read lets a thread that polls the count see the latest Interlocked
            ' updates.
            Return Volatile.Read(_pending)
        End Get
    End Property

    ''' <summary>
    ''' Returns True when the issue was already started (after telling the user) or has just been
    ''' queued. Returns False, with nothing queued, only when policy disables support or no
    ''' submission context can be built. Exceptions raised while building the draft reach the
    ''' caller.
    ''' </summary>
    Friend Shared Function Enqueue(owner As IWin32Window, entryPoint As ZaldaTorEntryPoint,
                                   issueId As Guid, message As String,
                                   diagnosticText As String) As Boolean
        Dim alreadyStarted As Boolean

        SyncLock Gate
            alreadyStarted = Started.Contains(issueId)
        End SyncLock

        If alreadyStarted Then
            ShowResult(owner, "أُرسل هذا البلاغ إلى الدعم من قبل؛ لا حاجة لإرساله مرة أخرى.",
                       MessageBoxIcon.Information)
            Return True
        End If

        ' Read once, so this call uses a single submit function even if the override changes
        ' before the work runs.
        Dim submit = SubmitOverride
        Dim companyKey As String = Nothing
        Dim companyName As String = Nothing

        ' Without an override, the real workflow, system type and plan code are captured here on
        ' the calling thread and bound into a lambda, so the background code does not read module
        ' state again.
        If submit Is Nothing Then
            If Not ZaldaTorProductPolicy.IsEnabled(Convert.ToString(TelvaBexModule.SystemTypeName), Convert.ToString(TelvaBexModule.VelratoName)) Then
                Return False
            End If
            Dim context = ZaldaTorRuntime.CreateSubmissionContext(Nothing, Nothing)
            If context Is Nothing Then
                Return False
            End If
            Dim workflow = context.Workflow
            Dim systemType = Convert.ToString(TelvaBexModule.SystemTypeName)
            Dim planCode = Convert.ToString(TelvaBexModule.VelratoName)
            companyKey = context.CompanyKey
            companyName = context.CompanyName
            submit = Function(d) workflow.Submit(systemType, planCode, d)
        End If

        ' The issue id becomes ClientRequestId, which ties the ticket to the id held in Started
        ' and to the reference shown to the user. A null message gives an empty, trimmed
        ' description. EntryPoint is mapped by member name, so Enum.Parse throws if the names
        ' differ.
        Dim draft As New ZaldaTorTicketDraft() With {
            .ClientRequestId = issueId,
            .LocalCompanyKey = companyKey,
            .LocalCompanyName = companyName,
            .RequesterName = FrmZaldaTorClient.ResolveRequesterName(
                Convert.ToString(TelvaBexModule.UserCaption), Convert.ToString(GlobalVariables.ActivationKeyOwner), Environment.MachineName),
            .RequesterContact = String.Empty,
            .Subject = "مشكلة في النظام",
            .Description = (If(message, String.Empty)).Trim(),
            .Category = "General",
            .Department = String.Empty,
            .Priority = ZaldaTor.Core.SupportPriority.Normal,
            .EntryPoint = CType([Enum].Parse(GetType(ZaldaTor.Core.SupportEntryPoint), entryPoint.ToString()),
                                ZaldaTor.Core.SupportEntryPoint),
            .Attachments = New List(Of ZaldaTorPendingAttachment)()
        }

        ' UTF-8 without a byte-order mark. Null text gives zero bytes, and then neither an
        ' attachment is added nor the description extended.
        Dim diagnosticBytes = New UTF8Encoding(False).GetBytes(If(diagnosticText, String.Empty))
        Dim attachmentInput As New ZaldaTor.Core.SupportAttachmentInput() With {
            .FileName = "تفاصيل-المشكلة.txt",
            .Content = diagnosticBytes,
            .Kind = ZaldaTor.Core.SupportAttachmentKind.Other
        }

        ' Text the attachment policy accepts goes as a file attachment; text it rejects is
        ' appended to the description so it is still sent.
        If diagnosticBytes.Length > 0 AndAlso ZaldaTor.Core.SupportAttachmentPolicy.Validate(
            attachmentInput, 0, 0, 0L).IsValid Then
            draft.Attachments.Add(New ZaldaTorPendingAttachment() With {
                .UploadRequestId = Guid.NewGuid(),
                .FileName = attachmentInput.FileName,
                .Content = diagnosticBytes,
                .Kind = attachmentInput.Kind
            })
        ElseIf diagnosticBytes.Length > 0 Then
            draft.Description &= Environment.NewLine & diagnosticText
        End If

        Dim request As ZaldaTorEnvironmentSnapshotRequest = Nothing

        ' Only the snapshot request is captured here on the calling thread; collection happens
        ' later on the worker thread. A failed capture just leaves the ticket without a snapshot.
        If SubmitOverride Is Nothing Then
            Try
                request = ZaldaTorEnvironmentSnapshot.CaptureRequest()
            Catch
                request = Nothing
            End Try
        End If

        Dim ui = SynchronizationContext.Current

        ' Completion is posted through this context. Without a WinForms one, a default context is
        ' used and completion runs on the thread pool.
        If TypeOf ui IsNot WindowsFormsSynchronizationContext Then
            ui = New SynchronizationContext()
        End If

        ' Marking the id, counting and chaining happen under one lock, so two concurrent calls
        ' cannot both read the same _tail and run side by side.
        SyncLock Gate
            Started.Add(issueId)
            Interlocked.Increment(_pending)
            ' The antecedent is ignored, and the continuation runs whatever the antecedent's
            ' outcome, so one failed submission does not stop later ones. TaskScheduler.Default
            ' keeps the work off the UI thread.
            _tail = _tail.ContinueWith(Sub(previous)
                                           Dim result As ZaldaTorSubmissionResult = Nothing
                                           Dim failure As Exception = Nothing
                                           Try
                                               If request IsNot Nothing Then
                                                   AppendEnvironmentSnapshot(draft, request)
                                               End If
                                               ' Every exception is caught into failure, so each
                                               ' link of the chain completes normally.
                                               result = submit(draft)
                                           Catch ex As Exception
                                               failure = ex
                                           End Try
                                           ' Decremented before the post, so PendingCount can
                                           ' reach zero before the user sees the result.
                                           Interlocked.Decrement(_pending)
                                           ui.Post(Sub() ReportCompletion(owner, issueId, result, failure), Nothing)
                                       End Sub, CancellationToken.None, TaskContinuationOptions.None, TaskScheduler.Default)
        End SyncLock

        Return True
    End Function

    ''' <summary>
    ''' Adds each collected item as an attachment named by its key. An error keeps the items already
    ''' added, drops the rest, and lets the submission carry on.
    ''' </summary>
    Private Shared Sub AppendEnvironmentSnapshot(draft As ZaldaTorTicketDraft,
                                                 request As ZaldaTorEnvironmentSnapshotRequest)
        Try
            For Each item In ZaldaTorEnvironmentSnapshot.Collect(request)
                draft.Attachments.Add(New ZaldaTorPendingAttachment() With {
                    .UploadRequestId = Guid.NewGuid(),
                    .FileName = item.Key,
                    .Content = item.Value,
                    .Kind = ZaldaTor.Core.SupportAttachmentKind.Other
                })
            Next
        Catch
        End Try
    End Sub

    Private Shared Sub ReportCompletion(owner As IWin32Window, issueId As Guid,
                                        result As ZaldaTorSubmissionResult,
                                        failure As Exception)
        ' Short reference made of the first 8 hex digits of the id, upper-cased; for example, id
        ' 0f8fad5b-d9cb-469f-a165-70867728950e gives "0F8FAD5B".
        Dim reference = issueId.ToString("N").Substring(0, 8).ToUpperInvariant()

        ' An exception, a missing result or an unpersisted result all count as failure. The id
        ' leaves Started so the user can send again, and diagnostics are captured only when there
        ' was an exception.
        If failure IsNot Nothing OrElse result Is Nothing OrElse Not result.IsPersisted Then
            SyncLock Gate
                Started.Remove(issueId)
            End SyncLock

            If failure IsNot Nothing Then

                VelratoFailureDiagnostics.Capture(failure, "SupportBackground.Submit", "", Nothing)
            End If
            ShowResult(owner,
                       "تعذر إرسال البلاغ إلى الدعم الآن. أعد المحاولة من «إرسال إلى الدعم»، أو استخدم «تصدير ZIP». مرجع المشكلة: " &
                       reference,
                       MessageBoxIcon.Warning)
            Return
        End If

        Dim text As String

        ' A queued result (saved on this machine for later sending) takes precedence over an
        ' existing open ticket. Only the queued case gets the warning icon.
        If result.IsQueued Then
            text = "تعذر الاتصال بالدعم الآن؛ حُفظ البلاغ على هذا الجهاز برقم " & result.PublicNumber &
                    " وسيُرسل تلقائيًا عند عودة الاتصال."
        ElseIf result.IsExistingOpenTicket Then
            text = "تم إرسال البلاغ إلى الدعم، وأُضيف إلى طلبك المفتوح رقم " & result.PublicNumber & "."
        Else
            text = "تم إرسال البلاغ إلى الدعم. رقم التذكرة: " & result.PublicNumber & "."
        End If

        ' An official result that carries an error message adds a line saying the details file was
        ' kept for resending.
        If result.IsOfficial AndAlso Not String.IsNullOrWhiteSpace(result.ErrorMessage) Then
            text &= Environment.NewLine &
                    "تعذر رفع ملف التفاصيل الآن؛ حُفظ على الجهاز وسيُعاد إرساله."
        End If

        ShowResult(owner, text, If(result.IsQueued, MessageBoxIcon.Warning, MessageBoxIcon.Information))
    End Sub

    Private Shared Sub ShowResult(owner As IWin32Window, text As String, icon As MessageBoxIcon)
        ' Any error while showing the box is swallowed, so a completion posted to the UI thread
        ' never throws there.
        Try
            Dim ownerControl As Control = TryCast(owner, Control)

            If ownerControl IsNot Nothing Then

                ' A disposed control, or one without a handle, cannot parent a dialog, so the box
                ' is shown without an owner.
                If ownerControl.IsDisposed OrElse Not ownerControl.IsHandleCreated Then
                    owner = Nothing
                End If
            End If

            XtraMessageBox.Show(owner, text, "الدعم الفني", MessageBoxButtons.OK, icon)
        Catch
        End Try
    End Sub
End Class
