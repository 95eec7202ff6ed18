' Handles the lab device form's inbox actions: reprocessing recent unresolved messages, ignoring
' one message, a full refresh, and counting background writes. Reprocessing reads candidates off
' the UI thread, optionally asks for confirmation, then sends each message through
' RunWriteResultAsync one at a time and tallies the outcome strings. Afterwards it refreshes the
' counts and reloads the inbox or codes grid, or marks them stale. The reprocessing, refreshMissed
' and writes fields are shared with other parts of the form, and IsLive is checked after each
' await so nothing touches a closed form.
Partial Public Class FrmLabDeviceCenter
    Inherits DevExpress.XtraEditors.XtraForm

    ' ============================================================ '
    '   إعادة معالجة وارد آخر 7 أيام، وتجاهل رسالة.
    ' ============================================================ '
    Private Async Function ReprocessRecent(confirm As Boolean) As Task
        ' With no instrument selected there is nothing to do, and the reprocessing flag rejects a
        ' second run while one is still active.
        If InstrumentID <= 0 Then Return
        If reprocessing Then Return

        ' Form state is copied into locals before any background work, so the lambdas never read
        ' form properties from a pool thread.
        Dim connStr As String = ConnectionString
        Dim user = CurrentUser
        Dim instrumentNumber = InstrumentID

        ' The flag is set and the button disabled before the first await, so a repeated click
        ' during the candidate read stops at the guard above.
        reprocessing = True
        BtnReprocess.Enabled = False
        Try
            Dim list = Await Task.Run(Function()
                                          Return LabDeviceIngestService.ReadReprocessCandidates(
                                              connStr, user, instrumentNumber)
                                      End Function)
            ' An early return here still runs the Finally block, which resets the flag.
            If Not IsLive() Then Return
            If list.Rows.Count = 0 Then
                SetStatus("لا توجد في آخر 7 أيام رسائل تحتاج إعادة معالجة.", False)
                Return
            End If

            ' Passing confirm as False skips the dialog and starts reprocessing immediately.
            If confirm Then
                Dim answer As DialogResult = DevExpress.XtraEditors.XtraMessageBox.Show(Me,
                    "ستُعاد معالجة " & list.Rows.Count.ToString(System.Globalization.CultureInfo.CurrentCulture) &
                    " رسالة من آخر 7 أيام لم تصل قيمها للمريض، الأقدم أولًا، بالربط الحالي وعلى أنبوب كل رسالة." & Environment.NewLine &
                    "القيم تصل كمسودة للمراجعة فقط ولا يُحفظ شيء للمريض تلقائيًا. متابعة؟",
                    "إعادة معالجة", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                If answer <> DialogResult.Yes Then Return
            End If

            ' The IDs are copied out first and converted with the invariant culture, so the loop
            ' does not depend on the DataTable afterwards.
            Dim ids As List(Of Long) = list.Rows.Cast(Of DataRow)() _
                    .Select(Function(row) Convert.ToInt64(row("IDNumber"), System.Globalization.CultureInfo.InvariantCulture)) _
                    .ToList()
            Dim parsed As Integer = 0
            Dim stillPending As Integer = 0
            Dim noSpecimen As Integer = 0
            Dim importErrors As New List(Of String)()
            ' Messages are awaited one after another in row order. A thrown error is recorded
            ' against its ID and the loop moves on to the next message.
            For i As Integer = 0 To ids.Count - 1
                If Not IsLive() Then Return
                SetStatus("إعادة معالجة الرسالة " & (i + 1).ToString(System.Globalization.CultureInfo.CurrentCulture) &
                          " من " & ids.Count.ToString(System.Globalization.CultureInfo.CurrentCulture) & "…", False)
                Dim idNumber As Long = ids(i)
                Try
                    Dim outcome As String = Await RunWriteResultAsync(Function()
                                                                          Return LabDeviceIngestService.Reprocess(
                                                                              connStr, user, idNumber)
                                                                      End Function)
                    ' Any outcome other than the two named strings counts as still pending. For
                    ' example, Parsed, NoSpecimen and Pending give parsed 1, noSpecimen 1 and
                    ' stillPending 1.
                    Select Case outcome
                        Case "Parsed"
                            parsed += 1
                        Case "NoSpecimen"
                            noSpecimen += 1
                        Case Else
                            stillPending += 1
                    End Select
                Catch ex As Exception
                    importErrors.Add(idNumber.ToString(System.Globalization.CultureInfo.CurrentCulture) & ": " & ex.Message)
                End Try
            Next

            reprocessing = False
            If Not IsLive() Then Return
            ' Clearing refreshMissed stops the Finally block from requesting another refresh,
            ' because the reloads below already cover it.
            refreshMissed = False

            ' حدّث العدادات والجدول بعد إعادة المعالجة.
            Try
                ' A failure here is swallowed so the inbox and codes reloads still run.
                Await RefreshInstrumentCountsAsync()
            Catch ex As Exception
            End Try
            If Not IsLive() Then Return
            ' Only the visible tab reloads now; a hidden tab is flagged stale and reloaded later.
            If Tabs.SelectedTabPage Is InboxPage Then
                Await LoadInboxAsync(True)
            Else
                inboxStale = True
            End If
            ' العدادات تشمل عدد الأكواد الواردة: حدّثها بعد إعادة المعالجة أيضًا.
            If Tabs.SelectedTabPage Is CodePage AndAlso Not HasPendingCodeEdits() Then
                Await LoadCodesAsync(True, True)
            Else
                codesStale = True
            End If
            If Not IsLive() Then Return
            UpdateListenerInfo()
            ' The total includes failed messages. Only the first error is shown, and the status is
            ' flagged as an error when any message failed.
            SetStatus("أُعيدت معالجة " & ids.Count.ToString(System.Globalization.CultureInfo.CurrentCulture) &
                       " رسالة: وصلت قيم " & parsed.ToString(System.Globalization.CultureInfo.CurrentCulture) &
                       " منها للمراجعة في شاشة الطلب، و" & stillPending.ToString(System.Globalization.CultureInfo.CurrentCulture) &
                       " ما زالت تحتاج تدخلاً، و" & noSpecimen.ToString(System.Globalization.CultureInfo.CurrentCulture) & " بلا أنبوب مطابق" &
                       (If(importErrors.Count > 0, "؛ تعذرت " & importErrors.Count.ToString(System.Globalization.CultureInfo.CurrentCulture) & ": " & importErrors(0), ".")),
                       importErrors.Count > 0)
        Catch ex As Exception
            If IsLive() Then SetStatus("تعذرت إعادة المعالجة: " & ex.Message, True)
        Finally
            ' This runs on every exit, including early returns. A refresh deferred during the run
            ' and not already covered is replayed here.
            reprocessing = False
            If IsLive() Then
                BtnReprocess.Enabled = True
                If refreshMissed Then
                    refreshMissed = False
                    RequestRefresh()
                End If
            End If
        End Try
    End Function

    ''' <summary>يتجاهل رسالة الوارد المحدّدة بسبب يُدخله المستخدم ثم يعيد تحميل الوارد؛ الخام يبقى محفوظًا.</summary>
    Private Async Sub IgnoreMessageClicked(sender As Object, e As EventArgs) Handles BtnIgnoreMessage.Click
        Dim row = MessageView.GetFocusedDataRow()
        ' With no focused message row, nothing is ignored.
        If row Is Nothing Then Return

        Try
            Dim reason = DevExpress.XtraEditors.XtraInputBox.Show(
                "سبب تجاهل هذه الرسالة (يبقى الخام محفوظًا):",
                "تجاهل الرسالة", String.Empty)
            ' A cancelled prompt or a blank reason aborts the action.
            If String.IsNullOrWhiteSpace(reason) Then Return

            Dim connStr = ConnectionString
            Dim user = CurrentUser
            Dim idNumber As Long = Convert.ToInt64(row("IDNumber"), System.Globalization.CultureInfo.InvariantCulture)

            ' ApplyMessageActions in the Finally block sets the button state again instead of
            ' simply re-enabling it.
            BtnIgnoreMessage.Enabled = False
            Await RunWriteAsync(Sub() LabDeviceIngestService.IgnoreMessage(connStr, user, idNumber, reason))
            If Not IsLive() Then Return
            Await LoadInboxAsync(True)
            SetStatus("تم تجاهل الرسالة.", False)
        Catch ex As Exception
            If IsLive() Then SetStatus(ex.Message, True)
        Finally
            If IsLive() Then ApplyMessageActions()
        End Try
    End Sub

    ' ينبّه لو فيه تعديلات أكواد غير محفوظة (التحديث يلغيها إذا لم تُحفظ أولًا).
    Private Async Sub RefreshClicked(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        If HasPendingCodeEdits() Then
            ' The default button is No, so pressing Enter keeps the unsaved code edits.
            If DevExpress.XtraEditors.XtraMessageBox.Show(Me,
                   "تعديلات الأكواد لم تُحفظ وسيلغيها التحديث. متابعة؟",
                   "تحديث", MessageBoxButtons.YesNo, MessageBoxIcon.Question,
                   MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return
        End If
        Try
            ' The readiness cache is reset before reloading instruments, so the reload does not
            ' reuse a cached readiness check.
            MedicalSchemaReadinessService.ResetReadinessCache()
            Await LoadInstrumentsAsync()
        Catch ex As Exception
            If IsLive() Then SetStatus(ex.Message, True)
        End Try
    End Sub

    ' ============================================================ '
    '   مُشغّل الكتابات: يعدّ الكتابات الجارية في الخلفية.
    ' ============================================================ '
    Private Async Function RunWriteAsync(work As Action) As Task
        ' The counter rises on the calling thread before Task.Run and falls in Finally, so it
        ' tracks in-flight writes even when work throws; the exception still reaches the caller.
        writes += 1
        Try
            Await Task.Run(work)
        Finally
            writes -= 1
        End Try
    End Function
    ''' <summary>
    ''' Works the same way as RunWriteAsync but returns the work's result, which Reprocess uses for
    ''' its outcome string.
    ''' </summary>
    Private Async Function RunWriteResultAsync(Of T)(work As Func(Of T)) As Task(Of T)
        writes += 1
        Try
            Return Await Task.Run(work)
        Finally
            writes -= 1
        End Try
    End Function

End Class
