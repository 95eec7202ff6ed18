' A form that has SilaArchivePhoneUpload create an upload link for one document, shows the link as
' a QR code and as copyable text, and collects files sent through it. CreateCode runs when the
' form is first shown and again for each new code. It builds the link on a background thread,
' checks whether a worker is active, and then starts the poll and countdown timers. Each poll, the
' final scan at expiry and the close path pass the token to Ingest, record the returned names and
' raise FilesReceived with that batch's count. Clearing currentToken marks a code as ended, so
' ticks and closing then skip it.
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting.BarCode

Public Class FrmArchivePhoneUpload

    '''<summary>
    ''' نافذة الأرشيف "من الهاتف": رمز QR ورابط لرفع صور من الهاتف إلى أرشيف السجل.
    ''' عند توليد رمز جديد يُغلَق القديم.
    ''' </summary>

    ' إشعار موحّد يُطلق عندما تُسلَّم صورة/ملف جديد للأرشيف عبر الرابط.
    Public Event FilesReceived(count As Integer)

    ' سجل الملفات المستلمة داخل هذه الجلسة فقط.
    Private ReadOnly receivedFiles As New List(Of String)
    '''<summary>
    ''' عدد الملفات المستلمة في هذه الجلسة.
    '''</summary>
    Public ReadOnly Property ReceivedCount As Integer
        Get
            Return receivedFiles.Count
        End Get
    End Property

    ''' <summary>
    ''' An empty value means no live code. Each path that ends a code clears this first.
    ''' </summary>
    Private currentToken As String = ""
    ''' <summary>
    ''' MinValue means no code has been issued yet, so UpdateCountdown does nothing.
    ''' </summary>
    Private expiresUtc As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Stops a poll tick from starting a second Ingest while one is still being awaited.
    ''' </summary>
    Private ingestBusy As Boolean
    Private expired As Boolean
    ''' <summary>
    ''' Set by CreateCode. When true, closing the form leaves the code open on the server.
    ''' </summary>
    Private workerActive As Boolean

    ' نصوص بصرية ثابتة.
    Private Const NoFilesText As String = "لا ملفات بعد."
    Private Const WorkerHint As String = " يمكنك إغلاق هذه النافذة: تصل الصور إلى الأرشيف تلقائيًا."
    Private Const WindowHint As String = " أبقِ النافذة مفتوحة حتى تصل الصور."

    ''' <summary>
    ''' مُنشئ النافذة: يُمرَّر هوية المستند المستهدف وعنوانه للعرض.
    ''' </summary>
    Public Sub New(documentType As Long, documentId As Long, sourceKey As String, title As String)
        InitializeComponent()
        uploadDocumentType = documentType
        uploadDocumentId = documentId
        ' Nothing becomes an empty string, so the Trim below and the CreateLink arguments never
        ' get Nothing.
        uploadSourceKey = If(sourceKey, "")
        uploadTitle = If(title, "")
        ' الواجهة: يُعرَض العنوان إن وُجد، وإلا رقم المستند.
        RecordTitle.Text = If(uploadTitle.Trim().Length = 0, uploadDocumentId.ToString(), uploadTitle.Trim())
        ' Code creation waits for Shown, so status text appears on a visible form.
        AddHandler Me.Shown, AddressOf CreateCode
    End Sub
    Private ReadOnly uploadDocumentType As Long
    Private ReadOnly uploadDocumentId As Long
    Private ReadOnly uploadSourceKey As String
    Private ReadOnly uploadTitle As String

    Private Function ConnectionString() As String
        ' Read on the UI thread and captured before each Task.Run.
        Return TelvaBexModule.OBJ.SQLconn.ConnectionString
    End Function

    ' العدّاد التقديري (بدون كلفة على السيرفر): ينقص بمرور الثواني ويعلن الانتهاء.
    Private Sub CountdownTimerTick(sender As Object, e As EventArgs) Handles CountdownTimer.Tick
        UpdateCountdown()
    End Sub

    Private Sub UpdateCountdown()
        If expiresUtc = DateTime.MinValue OrElse Me.IsDisposed Then Return
        Dim remaining As TimeSpan = expiresUtc.Subtract(DateTime.UtcNow)
        ' Stopping the timers ensures this expiry branch runs only once per code.
        If remaining.TotalSeconds <= 0 Then
            expired = True
            StopTimers()
            CountdownLabel.Text = "00:00"
            BtnCopyLink.Enabled = False
            StatusLabel.Text = "انتهى الرمز. اضغط «رمز جديد»."
            ' The token is not cleared here, so closing or choosing a new code still ingests and
            ' closes it.
            If currentToken.Length > 0 Then
                ' ربما استلم العامل ملفات قبل انتهاء الصلاحية: المسح النهائي.
                IngestFinalAsync()
            End If
        Else
            ' With 125 seconds left, TotalMinutes is 2.08, which floors to 2, and Seconds is 5, so
            ' the label shows 02:05.
            CountdownLabel.Text = "ينتهي الرمز بعد " & CInt(Math.Floor(remaining.TotalMinutes)).ToString("00") & ":" & remaining.Seconds.ToString("00")
        End If
    End Sub

    ' نسخ الرابط لفتحه في متصفح الهاتف.
    Private Sub CopyLinkClicked(sender As Object, e As EventArgs) Handles BtnCopyLink.Click
        If LinkEdit.Text.Length = 0 Then Return
        Try
            Clipboard.SetText(LinkEdit.Text)
            StatusLabel.Text = "نُسخ الرابط؛ افتحه في متصفح الهاتف إن لم تُمسح الرمز."
        Catch ex As Exception
            StatusLabel.Text = "تعذر النسخ: " & ex.Message
        End Try
    End Sub

    ' إغلاق النافذة، وإغلاقها بالزر Esc.
    Private Sub CloseClicked(sender As Object, e As EventArgs) Handles BtnClose.Click
        Me.Close()
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            ' Escape goes through the Close button, so it shares the FormClosing path.
            BtnClose.PerformClick()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub StopTimers()
        PollTimer.Stop()
        CountdownTimer.Stop()
    End Sub

    Private Sub FrmArchivePhoneUploadFormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        StopTimers()
        ' The token is copied and the field cleared, so a second close or a late tick finds no
        ' token.
        Dim token = currentToken
        currentToken = ""
        If token.Length = 0 Then Return

        ' ما استلمه العامل قبل الإغلاق يُضاف إلى سجل الجلسة ضمن مهلة قصيرة،
        ' ثم يُغلَق الرمز على الخادم إن لم يكن العامل نشطًا.
        Dim connection = ConnectionString()
        Try
            ' FormClosing cannot await, so this blocks for at most 5 seconds. Results are kept
            ' only if the task finished successfully in that time, and any error is ignored so the
            ' form still closes.
            Dim ingest = Task.Run(Function() SilaArchivePhoneUpload.Ingest(connection, token))
            If ingest.Wait(5000) AndAlso ingest.Status = TaskStatus.RanToCompletion Then receivedFiles.AddRange(ingest.Result)
        Catch
        End Try
        ' With an active worker the token stays open, which matches the WorkerHint shown to the
        ' user.
        If Not workerActive Then
            Try
                Task.Run(Sub() SilaArchivePhoneUpload.Close(connection, token)).Wait(5000)
            Catch
            End Try
        End If
    End Sub

    ' تدفّق زمني واحد: تجهيز الرمز على الخادم، ثم المسح كل 3 ثوانٍ.
    Private Async Sub CreateCode()
        If Me.IsDisposed Then Return
        StopTimers()
        expired = False
        currentToken = ""
        QrCode.Text = ""
        LinkEdit.Text = ""
        CountdownLabel.Text = ""
        BtnCopyLink.Enabled = False
        StatusLabel.Text = "يُجهَّز الرمز…"
        Dim link As SilaArchivePhoneLink = Nothing
        Try
            ' Values are copied to locals on the UI thread so the background lambdas do not read
            ' form state.
            Dim connection = ConnectionString()
            Dim userNo As Long = MedicalClinicalSql.UserNo()
            Dim documentType = uploadDocumentType
            Dim documentId = uploadDocumentId
            Dim sourceKey = uploadSourceKey
            Dim title = uploadTitle
            link = Await Task.Run(Function() SilaArchivePhoneUpload.CreateLink(connection, userNo, documentType, documentId, sourceKey, title))
            workerActive = Await Task.Run(Function() SilaArchivePhoneUpload.WorkerActive(connection))
        Catch ex As InvalidOperationException
            StatusLabel.Text = ex.Message
            CountdownLabel.Text = ""
            Return
        Catch ex As Exception
            StatusLabel.Text = "تعذر تجهيز الرمز: " & ex.Message
            Return
        End Try
        ' The form may have closed during the awaits above.
        If Me.IsDisposed Then Return
        currentToken = link.Token
        expiresUtc = link.ExpiresUtc
        QrCode.Text = link.Url
        LinkEdit.Text = link.Url
        BtnCopyLink.Enabled = True
        ' Called once now so the remaining time shows before the first tick.
        UpdateCountdown()
        PollTimer.Start()
        CountdownTimer.Start()
        StatusLabel.Text = NoFilesText & If(workerActive, WorkerHint, WindowHint)
    End Sub

    Private Async Sub NewCodeClicked(sender As Object, e As EventArgs) Handles BtnNewCode.Click
        ' The old code is ingested and closed first, so files already sent to it are recorded
        ' before the new link replaces it.
        Await CloseCodeAsync()
        CreateCode()
    End Sub

    Private Async Function CloseCodeAsync() As Task
        Dim token = currentToken
        currentToken = ""
        StopTimers()
        If token.Length = 0 Then Return
        ' Ingest runs before Close, so pending files are collected before the server token ends.
        Dim files = Await IngestAsync(token)
        If files.Count > 0 Then RaiseEvent FilesReceived(files.Count)
        Dim connection = ConnectionString()
        Try
            Await Task.Run(Sub() SilaArchivePhoneUpload.Close(connection, token))
        Catch
        End Try
    End Function

    Private Async Sub PollTimerTick(sender As Object, e As EventArgs) Handles PollTimer.Tick
        If ingestBusy OrElse expired OrElse currentToken.Length = 0 OrElse Me.IsDisposed Then Return
        Dim files = Await IngestAsync(currentToken)
        If files.Count > 0 Then
            ' The status shows the session total while the event carries the batch count. For
            ' example, 2 earlier files plus 3 new ones shows 5 and raises 3.
            StatusLabel.Text = "استُلم " & receivedFiles.Count.ToString() & " ملف."
            RaiseEvent FilesReceived(files.Count)
        End If
    End Sub

    Private Async Function IngestAsync(token As String) As Task(Of List(Of String))
        ingestBusy = True
        Try
            Dim connection = ConnectionString()
            Dim files = Await Task.Run(Function() SilaArchivePhoneUpload.Ingest(connection, token))
            ' After disposal the names are returned but neither recorded nor listed.
            If Me.IsDisposed Then Return files
            For Each file In files
                receivedFiles.Add(file)
                FilesList.Items.Add("✓ " & file)
            Next
            Return files
        Catch ex As Exception
            If Not Me.IsDisposed Then StatusLabel.Text = "تعذر نقل الملفات المستلمة: " & ex.Message
            ' A failure yields an empty list, so callers raise no event.
            Return New List(Of String)
        Finally
            ingestBusy = False
        End Try
    End Function

    ''' <summary>
    ''' Started without being awaited from UpdateCountdown, after the timers have stopped, so no
    ''' poll tick can overlap it.
    ''' </summary>
    Private Async Sub IngestFinalAsync()
        Dim token = currentToken
        If token.Length = 0 Then Return
        Dim files = Await IngestAsync(token)
        If files.Count > 0 Then
            StatusLabel.Text = "استُلم " & receivedFiles.Count.ToString() & " ملف."
            RaiseEvent FilesReceived(files.Count)
        End If
    End Sub
End Class
