' Approves an inventory count memo and refreshes the movements recorded after its count, both for
' the memo whose ID is in SessionID. ApproveCoreAsync saves pending edits, checks readiness on a
' worker thread, picks a confirmation dialog based on the readiness result, prepares the shift and
' approves through SilaItemJardMemoService. It then logs the approval, reopens the memo and shows
' a status line. BtnRefreshDiff_Click also saves pending edits first, then rolls the session
' forward and reloads the rows. Each service call runs in Task.Run inside a Try/Finally that
' clears the busy state, and any exception goes to one shared error dialog.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports System.Globalization

Partial Public Class FrmItemJardMemo
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns True only after approval and reopening both succeed; every cancelled dialog or
    ''' failed check returns False before anything is approved.
    ''' </summary>
    Private Async Function ApproveCoreAsync() As Task(Of Boolean)
        Try
            ' A zero ID means no draft is loaded, so there is nothing to approve.
            If OBJ.ToDec(SessionID.Text) = 0 Then
                XtraMessageBox.Show("لا توجد مسودة لاعتمادها", "مذكرة الجرد",
                                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            ' الاعتماد يحفظ التحريرات المعلّقة أولاً قبل فحص المذكرة.
            If Not Await FlushSavesAsync() Then Return False

            ' The ID is copied into a local so the Task.Run lambdas below use a plain value
            ' instead of reading the text box from a worker thread.
            Dim MemoID As Long = OBJ.ToDec(SessionID.Text)

            Dim Readiness As SilaItemJardMemoReadinessResult
            Dim ReadinessText As String
            SetBusy(True, "جارٍ فحص المذكرة…")
            ' If GetReadiness throws, Finally still clears the busy state and the exception
            ' reaches the outer Catch.
            Try
                Readiness = Await Task.Run(Function() SilaItemJardMemoService.GetReadiness(MemoID))
            Finally
                SetBusy(False)
            End Try

            ReadinessText = BuildReadinessText(Readiness)

            ' Approval is blocked only when the memo has items and none of them is counted; an
            ' empty memo (TotalCount 0) passes this check.
            If Readiness.CountedCount = 0 AndAlso Readiness.TotalCount > 0 Then
                XtraMessageBox.Show("لم يُجرد أي صنف بعد. اعدّ صنفًا واحدًا على الأقل ثم رحّل المذكرة.", "مذكرة الجرد",
                                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            ' الاعتماد الجزئي مسموح: يبقى المكتمل صالحا والناقص على حاله.
            ' مسار الترحيل الجزئي يترك السطور غير الصالحة في المحذوف،
            ' مع سؤال تأكيد ظاهر قبل المتابعة.
            Dim AllowApprovalWarning As Boolean = False
            Dim AllowUncounted As Boolean = False
            Dim AllowPartial As Boolean = False
            ' Four cases set the flags passed to ApproveSession. Blocking errors set all three
            ' flags. For example, no blocking errors, UncountedCount 3 and HasWarnings True take
            ' the second branch, which sets AllowUncounted and AllowApprovalWarning but leaves
            ' AllowPartial False.
            If SilaItemJardMemoService.HasBlockingErrorsBesidesUncounted(Readiness) Then
                Dim PartialConfirm As String = "في مذكرة الجرد ملاحظات:" & vbCrLf & ReadinessText & vbCrLf & vbCrLf &
                                                "سيُرحَّل الصالح فقط: السطور التي لا يمكن ترحيلها تُترك في المحذوف، وغير المجرود يبقى رصيده كما هو." & vbCrLf &
                                                "هل تريد الاستمرار؟"
                If XtraMessageBox.Show(PartialConfirm, "ترحيل مذكرة الجرد", MessageBoxButtons.YesNo,
                                       MessageBoxIcon.Warning) <> DialogResult.Yes Then
                    Return False
                End If
                AllowPartial = True
                AllowUncounted = True
                AllowApprovalWarning = True
            ElseIf Readiness.UncountedCount > 0 Then
                Dim Confirm As String = "بقي " & Readiness.UncountedCount.ToString("n0", CultureInfo.CurrentCulture) & " صنفًا غير مجرود، ستبقى أرصدتها كما هي. متابعة؟"
                If Readiness.HasWarnings Then
                    Confirm &= vbCrLf & vbCrLf & BuildAccountingWarningText(Readiness)
                End If
                If XtraMessageBox.Show(Confirm, "ترحيل مذكرة الجرد", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
                    Return False
                End If
                AllowUncounted = True
                AllowApprovalWarning = Readiness.HasWarnings
            ElseIf Readiness.HasWarnings Then
                Dim WarningConfirm As String = "توجد تحذيرات محاسبية في مذكرة الجرد:" & vbCrLf & BuildAccountingWarningText(Readiness) & vbCrLf & vbCrLf &
                                               "سترحل فروق التكلفة الصفرية كمياً بلا قيمة، ولن تدخل في القيد المالي." & vbCrLf &
                                               "هل تقر بمراجعتها وتريد الاعتماد رغم ذلك؟"
                If XtraMessageBox.Show(WarningConfirm, "اعتماد بتحذير محاسبي", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then
                    Return False
                End If
                AllowApprovalWarning = True
            ElseIf XtraMessageBox.Show("راجع ملخص الجرد قبل الاعتماد:" & vbCrLf & ReadinessText & vbCrLf & vbCrLf &
                                       "سيتم ترحيل الأصناف التي فرقها لا يساوي صفراً فقط. هل تريد المتابعة؟",
                                       "اعتماد مذكرة الجرد", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                Return False
            End If

            ' مذكرة الجرد حركة مالية ترحَّل على حسابات الشفت: أفتح الشفت إن كان
            ' مغلقاً (إن سُمح) وأمنع الترحيل على شفت مقفل.
            If Not SilaShiftService.PrepareOperationalShift(Me, ShiftID, "مذكرة جرد") Then
                Return False
            End If
            ' The shift ID is read after PrepareOperationalShift, so approval uses whatever value
            ' that call leaves in ShiftID.
            Dim ShiftNeed As Long = OBJ.ToDec(ShiftID.Text)

            ' ReportSaved is reached only if ApproveSession returns without throwing; a failure
            ' skips it and goes to Catch.
            Dim SaveOperation As SilaSaveStatusOperation = SaveStatus.BeginOperation()
            Dim MemoApproval As SilaItemJardMemoSaveResult
            SetBusy(True, "جارٍ الترحيل…")
            Try
                MemoApproval = Await Task.Run(Function() SilaItemJardMemoService.ApproveSession(
                    MemoID, ShiftNeed, AllowApprovalWarning, Nothing, AllowUncounted, AllowPartial))
            Finally
                SetBusy(False)
            End Try
            SaveStatus.ReportSaved(SaveOperation, "تم الاعتماد")

            ' A zero ID means that record was not created. For example, FatoraID 57 and QaidID 0
            ' give "تم الترحيل — حركة 57".
            Dim CreatedMovementIDs As New List(Of String)
            If MemoApproval.FatoraID <> 0 Then CreatedMovementIDs.Add("حركة " & MemoApproval.FatoraID.ToString(CultureInfo.CurrentCulture))
            If MemoApproval.QaidID <> 0 Then CreatedMovementIDs.Add("قيد " & MemoApproval.QaidID.ToString(CultureInfo.CurrentCulture))

            Dim ApproveStatus As String = "تم الترحيل" & If(CreatedMovementIDs.Count > 0, " — " & String.Join("، ", CreatedMovementIDs.ToArray()), "")

            If AllowUncounted Then ApproveStatus &= ". الأصناف غير المجرودة بقيت أرصدتها كما هي"
            If Not String.IsNullOrWhiteSpace(MemoApproval.WarningMessage) Then
                ' Line breaks in the service warning are flattened so the status stays on one
                ' line.
                ApproveStatus &= ". " & MemoApproval.WarningMessage.Replace(vbCrLf, " ").Replace(vbLf, " ").Trim()
            End If

            Dim HistoryNote As String = "اعتماد مسودة مذكرة جرد رقم [" & SessionID.Text & "] حركة [" & MemoApproval.FatoraID & "] عند الساعة " & Now
            ' UncountedCount comes from the readiness check made before approval.
            If AllowUncounted Then HistoryNote &= " مع بقاء " & Readiness.UncountedCount & " صنف غير مجرود"
            If MemoApproval.ApprovedWithWarning Then HistoryNote &= " بتحذير محاسبي: " & MemoApproval.ApprovalWarningText.Replace(vbCrLf, " | ")
            SetUserHistory(MemoApproval.FatoraID, ShiftNeed, "اعتماد مذكرة جرد", HistoryNote)

            ' The status is set only after the memo is reopened; a final period is added unless
            ' the text already ends with one.
            Await OpenSessionAsync(MemoID)

            SetStatus(ApproveStatus & If(ApproveStatus.EndsWith("."), "", "."))
            Return True
        Catch ex As Exception
            ' Busy is cleared again so that no failure path leaves the form in the busy state.
            SetBusy(False)
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItemJardMemo.BtnApprove_Click", Me, ex.Message, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' With no memo loaded, or when the user declines, Exit Try leaves the handler silently.
    ''' </summary>
    Private Async Sub BtnRefreshDiff_Click(sender As System.Object, e As System.EventArgs) Handles BtnRefreshDiff.Click
        Try
            If OBJ.ToDec(SessionID.Text) = 0 Then Exit Try

            ' Only a No answer cancels; any other dialog result goes on to save and roll forward.
            If XtraMessageBox.Show("سيتم تحديث صافي الحركات بعد لحظة العد والجرد المرحّل، دون تغيير الرصيد وقت العد أو الكمية التي عدها المستخدم. هل تريد المتابعة؟",
                                   "تحديث الحركات بعد العد", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                Exit Try
            End If
            If Not Await FlushSavesAsync() Then Exit Try

            Dim MemoID As Long = OBJ.ToDec(SessionID.Text)
            Dim RefreshResult As SilaItemJardMemoRefreshResult
            SetBusy(True, "جارٍ تحديث الحركات بعد العد…")
            Try
                ' The service returns a message describing the result; it is shown before the rows
                ' are reloaded.
                RefreshResult = Await Task.Run(Function() SilaItemJardMemoService.RollForwardSession(MemoID))
            Finally
                SetBusy(False)
            End Try

            XtraMessageBox.Show(RefreshResult.Message, "مذكرة الجرد", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Rows are reloaded only after the message box closes, so the grid shows the
            ' rolled-forward values.
            Await ReloadRowsAsync()
        Catch ex As Exception
            SetBusy(False)
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItemJardMemo.BtnRefreshDiff_Click", Me, ex.Message, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
