' Records a microphone audio draft, lets the user listen to it, and then saves it through a
' delegate supplied by the caller. Configure hands over the draft, an authorization guard, the
' save delegate and the current session, and it must run before Load. If it has not run, Load
' returns early and the poll timer never starts. Once started, PollTimer's Tick drives the form:
' it reads the recorder's status, updates the controls, and on Ready or Failed releases the
' recorder and then either shows the review or finishes a pending close. The Boolean fields below
' are shared by all handlers. Every close that was not approved is routed through RequestClose and
' CompleteClose.
Imports System.IO
Imports System.Linq
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports Microsoft.Win32

Public Class FrmArchiveAudio

    ''' <summary>
    ''' The working draft; RestoreClicked replaces it with the draft the user picks.
    ''' </summary>
    Private draft As VelratoAudioDraft

    ''' <summary>
    ''' Exists only while audio is being captured or encoded; Tick sets it to Nothing once it
    ''' reports Ready or Failed, or when the session changes.
    ''' </summary>
    Private recorder As VelratoArchiveAudioRecorder

    ''' <summary>
    ''' Invoked before starting, restoring and saving; an exception it throws aborts that action.
    ''' </summary>
    Private authorize As System.Action

    ''' <summary>
    ''' Returns the stored file's ID; SaveClicked treats zero or a negative value as a failed save.
    ''' </summary>
    Private save As System.Func(Of VelratoAudioDraft, Long)

    ''' <summary>
    ''' Captured in Configure and compared by reference, so any new session object counts as a
    ''' change of user or company.
    ''' </summary>
    Private session As VelratoSessionContext

    ''' <summary>
    ''' True while the background save runs; Tick, RequestClose and FormClosing all back off while
    ''' it is set.
    ''' </summary>
    Private saving As Boolean

    ''' <summary>
    ''' Set when the recorder reports Ready or a ready draft is restored; polling stops and saving
    ''' is allowed.
    ''' </summary>
    Private ready As Boolean

    ''' <summary>
    ''' Keeps Pause and Finish disabled between a finish request and the Ready status.
    ''' </summary>
    Private finishing As Boolean

    ''' <summary>
    ''' Set after a successful save so that Tick does nothing more.
    ''' </summary>
    Private completed As Boolean

    ''' <summary>
    ''' Set by RequestClose so that Tick completes the close once the recorder stops.
    ''' </summary>
    Private closeAfterStop As Boolean

    Private discardAfterStop As Boolean

    ''' <summary>
    ''' Lets FormClosing pass without prompting or cancelling.
    ''' </summary>
    Private closingApproved As Boolean

    ''' <summary>
    ''' Last polled paused state; it decides whether the Pause button resumes or pauses.
    ''' </summary>
    Private wasPaused As Boolean

    Public ReadOnly Property SavedFileID As Long

    Public ReadOnly Property SavedFileName As String

    Public Event RecordingSaved As System.EventHandler

    ''' <summary>
    ''' The first open instance of this form, or Nothing when none is open.
    ''' </summary>
    Shared ReadOnly Property Current As FrmArchiveAudio
        Get
            Return Application.OpenForms.OfType(Of FrmArchiveAudio)().FirstOrDefault()
        End Get
    End Property

    ReadOnly Property IndicatorText As String
        Get
            ' Shows the live state text while a recorder exists and has not reached Ready;
            ' otherwise it shows a generic draft caption.
            Return If(recorder IsNot Nothing AndAlso Not ready, $"الميكروفون  •  {StateLabel.Text}", "مسودة تسجيل صوتي")
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Sub Configure(value As VelratoAudioDraft, destinationText As String, guard As System.Action,
                  saveAction As System.Func(Of VelratoAudioDraft, Long))
        draft = value
        authorize = guard
        save = saveAction
        session = VelratoSessionContext.Current
        ' Hours are counted in total, so whole days are kept: 5400 seconds shows 01:30:00, and
        ' 90000 seconds shows 25:00:00.
        Destination.Text = destinationText & vbCrLf & "الميكروفون فقط  •  المدة المتاحة " &
            System.Math.Floor(System.TimeSpan.FromSeconds(draft.AvailableSeconds).TotalHours).ToString("00") &
            System.TimeSpan.FromSeconds(draft.AvailableSeconds).ToString("\:mm\:ss") & "  •  مراجعة قبل الحفظ"
        TitleInput.Text = draft.Title
        DescriptionInput.Text = draft.Description
    End Sub

    ''' <summary>
    ''' Shrinks the form to fit the screen's working area with a 24-pixel margin; for example, a
    ''' 900-pixel-tall form on an 800-pixel area becomes 776.
    ''' </summary>
    Private Sub Loaded(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim area = Screen.FromControl(Me).WorkingArea
        Size = New System.Drawing.Size(
            System.Math.Min(Width, area.Width - 24), System.Math.Min(Height, area.Height - 24))
        If draft Is Nothing Then
            Return
        End If
        Try
            Dim microphone = CStr(Registry.GetValue("HKEY_CURRENT_USER\Software\TelvaBex\ArchiveAudio",
                "Microphone", ""))
            ' Each device's Key becomes the item value and its Value the shown text.
            For Each item In VelratoArchiveAudioRecorder.Devices()
                Devices.Properties.Items.Add(New ImageComboBoxItem(item.Value, item.Key, 0))
            Next
            ' The saved microphone ID is selected only if a listed device still has it; otherwise
            ' EditValue is an empty string.
            Devices.EditValue = If(Devices.Properties.Items.Cast(Of ImageComboBoxItem)().Any(
                Function(item) CStr(item.Value) = microphone), microphone, "")
        Catch ex As System.Exception
            StateLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex,
                "FrmArchiveAudio.LoadDevices", $"تعذر اكتشاف الميكروفون: {ex.Message}")
            ' Restore is still offered below even when device discovery fails.
            StartRecord.Enabled = False
        End Try
        RestoreDraft.Enabled = MatchingDrafts().Count > 0
        PollTimer.Start()
    End Sub

    ''' <summary>
    ''' Keeps the recoverable drafts of the same company and user that belong to the same storage,
    ''' document, document type, service and group as the current draft.
    ''' </summary>
    Private Function MatchingDrafts() As List(Of VelratoAudioDraft)
        Return VelratoAudioDraft.Recoverable(draft.CompanyKey, draft.UserID).Where(Function(item) _
            item.Storage = draft.Storage AndAlso
            item.DocumentID = draft.DocumentID AndAlso
            item.DocumentType = draft.DocumentType AndAlso
            item.ServiceID = draft.ServiceID AndAlso
            item.GroupName = draft.GroupName).ToList()
    End Function

    Private Sub DemandSession()
        If Not ReferenceEquals(session, VelratoSessionContext.Current) Then
            Throw New System.UnauthorizedAccessException(
                "تغير المستخدم أو الشركة؛ المسودة باقية في جلستها الأصلية.")
        End If
    End Sub

    ''' <summary>
    ''' Checks the session, authorizes, remembers the device and persists the text before starting.
    ''' The state label set at the end stays until the first poll replaces it.
    ''' </summary>
    Private Sub StartClicked(sender As System.Object, e As System.EventArgs) Handles StartRecord.Click
        Try
            DemandSession()
            authorize.Invoke()
            Dim deviceID = System.Convert.ToString(Devices.EditValue)
            Registry.SetValue("HKEY_CURRENT_USER\Software\TelvaBex\ArchiveAudio",
                "Microphone", deviceID)
            CaptureText()
            recorder = New VelratoArchiveAudioRecorder(draft)
            recorder.Start(deviceID)
            StartRecord.Enabled = False
            Devices.Enabled = False
            RestoreDraft.Enabled = False
            StateLabel.Text = "جارٍ فحص الجهاز والمرمّز والمساحة…"
        Catch ex As System.Exception
            ' A recorder whose Start threw is disposed, so Tick never polls a half-started
            ' capture.
            If recorder IsNot Nothing Then
                recorder.Dispose()
                recorder = Nothing
            End If
            ShowError(ex)
        End Try
    End Sub

    Private Sub PauseClicked(sender As System.Object, e As System.EventArgs) Handles PauseRecord.Click
        Try
            ' Relies on the last poll, so the choice can lag the recorder by up to one timer tick.
            If wasPaused Then
                recorder.Resume()
            Else
                recorder.Pause()
            End If
        Catch ex As System.Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Also called by RequestClose with no sender; finishing is set only if Finish returns without
    ''' throwing, and Tick later sees Ready.
    ''' </summary>
    Private Sub FinishClicked(sender As System.Object, e As System.EventArgs) Handles FinishRecord.Click
        Try
            recorder.Finish()
            finishing = True
            PauseRecord.Enabled = False
            FinishRecord.Enabled = False
            StateLabel.Text = "جارٍ إنهاء التسجيل وتجهيز المعاينة…"
        Catch ex As System.Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub CaptureText()
        ' Only the title is trimmed; the description is stored as typed.
        draft.Title = TitleInput.Text.Trim()
        draft.Description = DescriptionInput.Text
        draft.Persist()
    End Sub

    Private Sub Tick(sender As System.Object, e As System.EventArgs) Handles PollTimer.Tick
        If draft Is Nothing OrElse completed OrElse saving Then
            Return
        End If
        Try
            ' A change of session stops any capture, persists the text, and closes without the
            ' prompt in Closing.
            If Not ReferenceEquals(session, VelratoSessionContext.Current) Then
                If recorder IsNot Nothing AndAlso Not ready Then
                    recorder.Finish()
                    recorder.Dispose()
                    recorder = Nothing
                End If
                CaptureText()
                closingApproved = True
                Close()
                Return
            End If
            If recorder Is Nothing OrElse ready Then
                Return
            End If
            Dim status = recorder.Poll()
            wasPaused = (status.State = "Paused")
            PauseRecord.Text = If(wasPaused, "استئناف", "إيقاف مؤقت")
            ' Pause and Finish are offered only while recording or paused, and never after a
            ' finish request.
            PauseRecord.Enabled = Not finishing AndAlso (status.State = "Recording" OrElse wasPaused)
            FinishRecord.Enabled = PauseRecord.Enabled
            Dim state = If(wasPaused, "متوقف مؤقتًا",
                If(status.State = "Recording", "يسجّل",
                If(status.State = "Encoding", "يجهز المعاينة",
                If(status.State = "Starting", "يفحص الجهاز والمساحة", status.State))))
            ' Seconds are floored before formatting, so 3725.8 shows 01:02:05.
            StateLabel.Text = state & "  •  " &
                System.TimeSpan.FromSeconds(System.Math.Floor(status.Seconds)).ToString("hh\:mm\:ss")
            ' The level is scaled to a percentage and clamped; 0.437 becomes 44 after CInt
            ' rounding, and 1.2 becomes 100.
            LevelMeter.EditValue = CInt(System.Math.Max(0, System.Math.Min(100, status.Level * 100)))
            If status.State = "Ready" Then
                CaptureText()
                ready = True
                finishing = False
                LevelMeter.EditValue = 0
                recorder.Dispose()
                recorder = Nothing
                If closeAfterStop Then
                    CompleteClose()
                Else
                    ' A non-empty ErrorText at Ready marks the recording as partial in the review
                    ' text.
                    ShowReview(status.ErrorText)
                End If
            ElseIf status.State = "Failed" Then
                CaptureText()
                recorder.Dispose()
                recorder = Nothing
                PauseRecord.Enabled = False
                FinishRecord.Enabled = False
                LevelMeter.EditValue = 0
                StateLabel.Text = "تعذر الإكمال؛ المسودة محفوظة محليًا. " & status.ErrorText
                RestoreDraft.Enabled = True
                If closeAfterStop Then
                    CompleteClose()
                End If
            End If
        Catch ex As System.Exception
            StateLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex,
                "FrmArchiveAudio.Tick", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Disables Start and Restore, loads the draft's audio into the preview, and enables Save.
    ''' </summary>
    Private Sub ShowReview(reason As String)
        StartRecord.Enabled = False
        RestoreDraft.Enabled = False
        AudioPreview.OpenAudio(draft.AudioPath, draft.Title)
        AudioPreview.Enabled = True
        SaveRecording.Enabled = True
        StateLabel.Text = If(reason.Length = 0,
            "جاهز للحفظ — استمع إلى التسجيل ثم احفظه",
            "تسجيل جزئي — " & reason)
    End Sub

    ''' <summary>
    ''' Lists the matching drafts in a DevExpress input box, using each RequestID as the item value;
    ''' the box returns Nothing on cancel.
    ''' </summary>
    Private Sub RestoreClicked(sender As System.Object, e As System.EventArgs) Handles RestoreDraft.Click
        Try
            DemandSession()
            authorize.Invoke()
            Dim drafts = MatchingDrafts()
            If drafts.Count = 0 Then
                Throw New System.IO.IOException("لا توجد مسودات لهذا المجلد والسجل والمستخدم.")
            End If
            Dim selected As Object
            Using selector As New DevExpress.XtraEditors.ImageComboBoxEdit()
                selector.Properties.SmallImages = DeviceIcons
                selector.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
                For Each item In drafts
                    selector.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem(
                        item.Title & " — " & item.RecordedAt.ToLocalTime().ToString("g"),
                        item.RequestID.ToString(),
                        0))
                Next
                selected = DevExpress.XtraEditors.XtraInputBox.Show(New DevExpress.XtraEditors.XtraInputBoxArgs() With {
                    .Owner = Me,
                    .Caption = "استعادة تسجيل",
                    .Prompt = "اختر المسودة؛ لن يبدأ الميكروفون تلقائيًا",
                    .Editor = selector,
                    .DefaultResponse = drafts(0).RequestID.ToString()})
                If selected Is Nothing Then
                    Return
                End If
                ' Single throws if two matching drafts share a RequestID.
                draft = drafts.Single(Function(item) item.RequestID.ToString() = CStr(selected))
            End Using
            TitleInput.Text = draft.Title
            DescriptionInput.Text = draft.Description
            Devices.Enabled = False
            StartRecord.Enabled = False
            RestoreDraft.Enabled = False
            ' A draft whose audio file exists and whose status.xml says Ready goes straight to
            ' review with its stored duration. Any other draft is handed to a new recorder to
            ' recover, and Tick resumes polling it.
            If File.Exists(draft.AudioPath) AndAlso
               File.Exists(Path.Combine(draft.Root, "status.xml")) AndAlso
               XElement.Load(Path.Combine(draft.Root, "status.xml")).Element("state").Value = "Ready" Then
                Dim status = XElement.Load(Path.Combine(draft.Root, "status.xml"))
                draft.Seconds = System.Xml.XmlConvert.ToDouble(status.Element("seconds").Value)
                ready = True
                ShowReview("مسودة مستعادة")
            Else
                recorder = New VelratoArchiveAudioRecorder(draft)
                recorder.Recover()
            End If
        Catch ex As System.Exception
            ' On any failure, Restore is enabled again so the user can retry.
            RestoreDraft.Enabled = True
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The saving flag and disabled buttons prevent a second save or a close while the delegate
    ''' runs.
    ''' </summary>
    Private Async Sub SaveClicked(sender As System.Object, e As System.EventArgs) Handles SaveRecording.Click
        If saving OrElse Not ready Then
            Return
        End If
        Try
            DemandSession()
            CaptureText()
            saving = True
            SaveRecording.Enabled = False
            KeepDraft.Enabled = False
            DiscardDraft.Enabled = False
            StateLabel.Text = "جارٍ حفظ التسجيل…"
            ' Authorization and the save delegate run on a thread-pool thread so the UI keeps
            ' responding; execution resumes on the UI thread afterwards.
            Dim id = Await Task.Run(Function()
                                        authorize.Invoke()
                                        Return save.Invoke(draft)
                                    End Function)
            If id <= 0 Then
                Throw New System.IO.IOException("لم يصل تأكيد حفظ التسجيل.")
            End If
            _SavedFileID = id
            ' The stored name is the draft title with an .m4a extension.
            _SavedFileName = draft.Title & ".m4a"
            completed = True
            AudioPreview.ResetAudio()
            StateLabel.Text = "محفوظ"
            ' The file is already saved at this point, so failing to delete the local draft files
            ' only changes the message.
            Try
                draft.DeleteOwned()
            Catch ex As System.Exception When TypeOf ex Is System.IO.IOException OrElse TypeOf ex Is System.UnauthorizedAccessException
                StateLabel.Text = "محفوظ؛ بقيت نسخة المسودة المحلية لاستخدامها من برنامج آخر."
            End Try
            RaiseEvent RecordingSaved(Me, System.EventArgs.Empty)
            closingApproved = True
            Close()
        Catch ex As System.Exception
            ShowError(ex)
        Finally
            saving = False
            ' The check skips re-enabling controls if the form has been disposed after closing.
            If Not IsDisposed Then
                SaveRecording.Enabled = ready
                KeepDraft.Enabled = True
                DiscardDraft.Enabled = True
            End If
        End Try
    End Sub

    Private Sub KeepClicked(sender As System.Object, e As System.EventArgs) Handles KeepDraft.Click
        RequestClose(False)
    End Sub

    Private Sub DiscardClicked(sender As System.Object, e As System.EventArgs) Handles DiscardDraft.Click
        If XtraMessageBox.Show(Me, "تجاهل التسجيل ومسودته نهائيًا؟",
                "تجاهل التسجيل", MessageBoxButtons.YesNo) = DialogResult.Yes Then
            RequestClose(True)
        End If
    End Sub

    ''' <summary>
    ''' With a recorder running, the close is deferred until Tick sees Ready or Failed; otherwise it
    ''' completes at once.
    ''' </summary>
    Private Sub RequestClose(discard As Boolean)
        If saving Then
            Return
        End If
        CaptureText()
        closeAfterStop = True
        discardAfterStop = discard
        If recorder IsNot Nothing Then
            FinishClicked(Nothing, System.EventArgs.Empty)
        Else
            CompleteClose()
        End If
    End Sub

    ''' <summary>
    ''' Releases the preview before deleting the draft's files, then closes with approval.
    ''' </summary>
    Private Sub CompleteClose()
        AudioPreview.ResetAudio()
        If discardAfterStop Then
            draft.DeleteOwned()
        End If
        closingApproved = True
        Close()
    End Sub

    Private Sub Closing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) _
            Handles MyBase.FormClosing
        If closingApproved OrElse draft Is Nothing Then
            Return
        End If
        If saving Then
            e.Cancel = True
            Return
        End If
        ' Any recorder, ready recording, or draft folder makes this close wait for the prompt. Yes
        ' keeps the draft, No discards it, and Cancel returns to recording.
        If recorder IsNot Nothing OrElse ready OrElse draft.Root IsNot Nothing Then
            e.Cancel = True
            Dim answer = XtraMessageBox.Show(Me,
                "نعم: إيقاف والاحتفاظ بمسودة" & vbCrLf & "لا: تجاهل التسجيل" & vbCrLf & _
                "إلغاء: العودة للتسجيل",
                "إغلاق التسجيل الصوتي", MessageBoxButtons.YesNoCancel)
            If answer <> DialogResult.Cancel Then
                ' BeginInvoke runs RequestClose after this handler returns, because this close has
                ' already been cancelled.
                BeginInvoke(New System.Action(Sub() RequestClose(answer = DialogResult.No)))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Puts a short message in the state label and opens the error details dialog with the
    ''' exception.
    ''' </summary>
    Private Sub ShowError(ex As System.Exception)
        StateLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message,
            "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
        FrmVelratoErrorDetails.ShowFailureWithSeverity(
            "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
            ex, "FrmArchiveAudio.ShowError", Me,
            ex.Message & vbCrLf & "يبقى التسجيل غير المحفوظ في المسودات المحلية.",
            MessageBoxIcon.Error, "")
    End Sub

End Class
