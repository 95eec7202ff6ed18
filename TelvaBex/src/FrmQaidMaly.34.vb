' Handles three follow-on workflows of the journal form: marking a linked reminder read, creating
' and reopening a copy of a saved journal, and starting an opening-balance draft. The
' acknowledgement checks compare the persisted header identity, the connection string it was
' loaded from, the QaidID text box and the saved grid lines with the target, and return silently
' on any mismatch. The copy path keeps the committed result in _qaidCopyPending, so pressing copy
' again reopens the same copy instead of creating another. The child form clears that pending
' result through a callback, and only after it shows exactly the expected lines.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' True once QaidAcknowledgeReminderPublication has marked the reminder read for this form;
    ''' nothing here resets it.
    ''' </summary>
    Friend ReadOnly Property ReminderReadRecorded As Boolean
        Get
            Return _qaidReminderReadRecorded
        End Get
    End Property

    ''' <summary>
    ''' Marks ReminderTarget read only when the form is visibly showing that saved journal and all
    ''' of its saved lines.
    ''' </summary>
    Private Sub QaidAcknowledgeReminderPublication()
        Dim reminder As VelratoReminderItem = ReminderTarget
        ' Every condition must hold: the reminder is not yet recorded and has a positive ID, its
        ' SourceKind is exactly "DocJournal" and its ActionType is "journal" in any case. The
        ' header must be persisted, match SourceID and SheetID, and have been loaded from the
        ' current connection string. The QaidID text box must also equal SourceID.
        If Not _qaidReminderReadRecorded AndAlso reminder IsNot Nothing AndAlso reminder.ReminderID > 0 AndAlso reminder.SourceKind = "DocJournal" AndAlso String.Equals(reminder.ActionType, "journal", StringComparison.OrdinalIgnoreCase) AndAlso _qaidHeaderIdentity.IsPersisted AndAlso _qaidHeaderIdentity.QaidID = reminder.SourceID AndAlso _qaidHeaderIdentity.DocumentType = reminder.SheetID AndAlso String.Equals(_qaidHeaderSource, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) AndAlso CLng(OBJ.ToDec(QaidID.Text, Nothing)) = reminder.SourceID Then
            If QaidQuickGridEnabled Then
                ' The grid must be bound to the quick book's own Lines list; any other data source
                ' means it is showing something else, so nothing is acknowledged.
                If _qaidQuickBook Is Nothing OrElse GridControl1.DataSource IsNot _qaidQuickBook.Lines Then
                    Return
                End If
                For Each line As VelratoQaidLineDraft In _qaidQuickBook.Lines
                    ' Lines with IDNumber of zero or less are unsaved drafts and are skipped; one
                    ' saved line from another journal, sheet or document aborts the
                    ' acknowledgement.
                    If line.IDNumber > 0 Then
                        If line.QaidID <> reminder.SourceID OrElse line.DocumentType <> reminder.SheetID OrElse line.DocumentID <> _qaidHeaderIdentity.DocumentID Then
                            Return
                        End If
                    End If
                Next
            Else
                Dim table As DataTable = TryCast(GridControl1.DataSource, DataTable)
                ' The bound journal must match, and the completed load version must equal the
                ' current one, so a grid still mid-load is never acknowledged.
                If table Is Nothing OrElse QaidGridBoundQaidID <> reminder.SourceID OrElse QaidGridCompletedLoadVersion <> QaidGridLoadVersion Then
                    Return
                End If
                ' If any identity column is absent, the lines cannot be checked, so it returns
                ' rather than assume a match.
                For Each columnName As String In New String() {"IDNumber", "QaidID", "DocumentType", "DocumentID"}
                    If Not table.Columns.Contains(columnName) Then
                        Return
                    End If
                Next
                For Each row As DataRow In table.Rows
                    ' Same rule as the quick grid: rows whose IDNumber converts to zero or less
                    ' are skipped, and every other row must carry the reminder's journal, sheet
                    ' and the header's DocumentID.
                    If CLng(OBJ.ToDec(row("IDNumber"), Nothing)) > 0 Then
                        If CLng(OBJ.ToDec(row("QaidID"), Nothing)) <> reminder.SourceID OrElse CLng(OBJ.ToDec(row("DocumentType"), Nothing)) <> reminder.SheetID OrElse CLng(OBJ.ToDec(row("DocumentID"), Nothing)) <> _qaidHeaderIdentity.DocumentID Then
                            Return
                        End If
                    End If
                Next
            End If
            ' A False result or an exception leaves the flag unset and raises no event, so a later
            ' call can try again.
            Try
                If SilaReminderService.MarkRead(OBJ.SQLconn.ConnectionString, reminder) Then
                    _qaidReminderReadRecorded = True
                    RaiseEvent ReminderReadAcknowledged(reminder)
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Requires the persisted header to come from currentSource and to match the QaidID,
    ''' DocumentType and DocumentID text boxes. For a manual copy, DocumentID must also equal the
    ''' QaidMalyID text. For example, a header DocumentID of 40 with QaidMalyID 41 fails for manual
    ''' but passes when receiptSource is True.
    ''' </summary>
    Private Function QaidStoredCopyIdentityMatches(ByVal receiptSource As Boolean, ByVal currentSource As String) As Boolean
        If Not _qaidHeaderIdentity.IsPersisted OrElse Not String.Equals(_qaidHeaderSource, currentSource, StringComparison.Ordinal) OrElse _qaidHeaderIdentity.QaidID <> CLng(OBJ.ToDec(QaidID.Text, Nothing)) OrElse _qaidHeaderIdentity.DocumentType <> CLng(OBJ.ToDec(DocumentType.Text, Nothing)) OrElse _qaidHeaderIdentity.DocumentID <> CLng(OBJ.ToDec(DocumentID.Text, Nothing)) Then
            Return False
        End If
        Return receiptSource OrElse _qaidHeaderIdentity.DocumentID = CLng(OBJ.ToDec(QaidMalyID.Text, Nothing))
    End Function

    ''' <summary>
    ''' Returns a message for known copy-rule codes, or "" for a null result or any other code. The
    ''' caller treats "" as needing the generic failure dialog.
    ''' </summary>
    Friend Shared Function QaidCopyRuleReason(ByVal result As SilaQaidBatchCommitResult) As String
        If result Is Nothing Then
            Return ""
        End If
        Select Case result.ErrorCode
            Case "COPY_ACCOUNT_DENIED"
                ' Prefers the server's own message when one is supplied.
                Return If(String.IsNullOrWhiteSpace(result.ErrorMessage), "أحد حسابات القيد غير متاح للنسخ.", result.ErrorMessage)
            Case "COPY_SOURCE_CHANGED"
                Return "تغير القيد المصدر من جهاز آخر أثناء النسخ. أعد فتحه ثم انسخه مرة أخرى."
            Case "COPY_EMPTY"
                Return "لا توجد أسطر في القيد لنسخها."
            Case "COPY_SOURCE_DENIED"
                Return "لا تملك صلاحية عرض القيد المصدر."
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' True means the copy press was handled here, even if only with a message; False lets the
    ''' caller's own copy handling run. A press while a copy is in progress returns True and does
    ''' nothing.
    ''' </summary>
    Private Function QaidHandleNativeManualCopy() As Boolean
        If _qaidCopyBusy Then
            Return True
        End If
        ' Once an outcome is unknown, every later copy attempt on this form instance is blocked,
        ' because nothing here clears _qaidCopyUnknown.
        If _qaidCopyUnknown Then
            XtraMessageBox.Show("نتيجة إنشاء النسخة غير مؤكدة. أوقف التكرار وتحقق من القيود المحفوظة قبل إنشاء نسخة أخرى.", "رسالة")
            Return True
        End If
        Dim receiptSource As Boolean = False
        ' Eligibility is checked only when no copy is pending; a pending copy skips straight to
        ' reopening it.
        If _qaidCopyPending Is Nothing Then
            ' Only FormType_Number 11 without BarQaidTaswya is handled here; other cases return
            ' False to the caller.
            If FormType_Number <> 11 OrElse BarQaidTaswya Then
                Return False
            End If
            ' This first check passes receiptSource as True, so QaidMalyID is not yet compared;
            ' the stricter check follows once the source kind is known.
            If Not QaidStoredCopyIdentityMatches(True, OBJ.SQLconn.ConnectionString) Then
                XtraMessageBox.Show("أعد فتح المستند في شركته الأصلية لتثبيت مصدر النسخ. بقيت المسودة كما هي.", "رسالة")
                Return True
            End If
            ' A saved header that is not manual for this sheet is copied only if its sheet
            ' resolves to the automatic receipt copy type; any other automatic journal returns
            ' False.
            If _qaidHeaderIdentity.IsPersisted AndAlso Not _qaidHeaderIdentity.IsManualFor(CLng(DocumentType_Sheet)) Then
                Try
                    receiptSource = SilaQaidFirstLineCommitService.AutomaticJournalCopyType(SilaQaidFirstLineCommitService.ReceiptCopySheetType(OBJ.SQLconn.ConnectionString, _qaidHeaderIdentity.DocumentType))
                    If Not receiptSource Then
                        Return False
                    End If
                Catch ex As Exception
                    XtraMessageBox.Show("تعذر تثبيت نوع مصدر النسخ؛ أعد فتح المستند دون تغيير مسودته.", "رسالة")
                    Return True
                End Try
            End If
        End If
        ' Set before the Try so the Finally clears it on every exit, including the early Returns
        ' inside.
        _qaidCopyBusy = True
        Try
            Dim currentSource As String = OBJ.SQLconn.ConnectionString
            If _qaidCopyPending IsNot Nothing Then
                ' A pending copy is tied to the connection it was committed on; after a switch it
                ' is neither reopened nor recreated.
                If Not String.Equals(currentSource, _qaidCopyPendingSource, StringComparison.Ordinal) Then
                    XtraMessageBox.Show("النسخة محفوظة في مصدر البيانات السابق. عد إليه لفتحها؛ لن يعاد إنشاؤها.", "رسالة")
                    Return True
                End If
            Else
                If Not QaidStoredCopyIdentityMatches(receiptSource, currentSource) Then
                    XtraMessageBox.Show("أعد فتح القيد المحفوظ لتثبيت مصدر النسخ. بقيت المسودة الحالية كما هي.", "رسالة")
                    Return True
                End If
                ' A non-empty code means a save or reload is still outstanding, so the copy stops
                ' before anything is committed.
                If QaidPendingSaveReloadCode() <> "" Then
                    Return True
                End If
                ' The request is built from an empty draft line so it carries only header values.
                ' It gets no reserved ID, an empty DocumentNo and the current date and time, so
                ' the copy receives its own number and timestamp.
                Dim context As VelratoQaidLineValidationContext = QaidQuickValidationContext()
                context.CanEdit = True
                Dim request As SilaQaidFirstLineCommitRequest = QaidQuickBuildFirstLineRequest(New VelratoQaidLineDraft(), context)
                request.ReservedDocumentID = 0
                request.DocumentNo = ""
                request.SaveDate = Now.Date
                request.SaveTime = Now.TimeOfDay
                ' A temporary label seeded with the ShiftID text goes to PrepareFinancialShift;
                ' its text afterwards becomes the request's ShiftID. If preparation returns False,
                ' the copy is abandoned before any commit.
                Using shiftLabel As New LabelControl()
                    shiftLabel.Text = ShiftID.Text
                    If Not SilaShiftService.PrepareFinancialShift(Me, shiftLabel) Then
                        Return True
                    End If
                    request.ShiftID = CLng(OBJ.ToDec(shiftLabel.Text, Nothing))
                End Using
                Dim service As New SilaQaidFirstLineCommitService(currentSource)
                ' Receipt sources use CopyReceiptJournal and others use CopyManual; both take the
                ' header's saved identity, not the text boxes.
                Dim result As SilaQaidBatchCommitResult = If(receiptSource, service.CopyReceiptJournal(_qaidHeaderIdentity.QaidID, _qaidHeaderIdentity.DocumentType, _qaidHeaderIdentity.DocumentID, request), service.CopyManual(_qaidHeaderIdentity.QaidID, _qaidHeaderIdentity.DocumentType, _qaidHeaderIdentity.DocumentID, request))
                If Not result.Succeeded Then
                    ' Only this code sets the sticky unknown flag; other failures allow a retry.
                    If result.ErrorCode = "COMMIT_OUTCOME_UNKNOWN" Then
                        _qaidCopyUnknown = True
                    End If
                    ' Known rule codes get a short warning; any other code opens the error-details
                    ' dialog with the code attached.
                    Dim reason As String = QaidCopyRuleReason(result)
                    If reason <> "" Then
                        XtraMessageBox.Show("لم يتم إنشاء النسخة، وبقي القيد المصدر كما هو." & vbCrLf & reason, "نسخ القيد", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return True
                    End If
                    FrmVelratoErrorDetails.ShowFailure(If(_qaidCopyUnknown, "نتيجة إنشاء النسخة غير مؤكدة؛ لن يعاد الإرسال تلقائيًا.", "لم يتم إنشاء النسخة. بقي القيد المصدر ومسودته كما هما."), New InvalidOperationException(result.ErrorCode), "FrmQaidMaly.Workflow.QaidHandleNativeManualCopy", Me, result.ErrorCode, "")
                    Return True
                End If
                ' The result and its source are stored before the child form opens, so a failed or
                ' interrupted display lets the next press reopen this copy.
                _qaidCopyPending = result
                _qaidCopyPendingSource = currentSource
            End If
            Dim copyResult As SilaQaidBatchCommitResult = _qaidCopyPending
            ' The child opens the copy's sheet and journal, and receives the expected result and
            ' source so it can verify what it shows.
            Using copyForm As New FrmQaidMaly() With {.FormType_Number = 11, .DocumentType_Sheet = CInt(copyResult.CopySheet), .SelectedQaidID = copyResult.QaidID, .Tag = Me.Tag}
                copyForm._qaidCopyExpected = copyResult
                copyForm._qaidCopyPendingSource = _qaidCopyPendingSource
                ' The callback clears _qaidCopyPending only if it still holds this exact result
                ' object, so it cannot clear a different pending copy.
                copyForm._qaidCopyPublication = Sub()
                                                    If _qaidCopyPending Is copyResult Then
                                                        _qaidCopyPending = Nothing
                                                    End If
                                                End Sub
                copyForm.ShowDialog(Me)
            End Using
            ' Still pending means the child never confirmed the copy's lines, so the user is told
            ' the copy exists and can be reopened.
            If _qaidCopyPending IsNot Nothing Then
                XtraMessageBox.Show("النسخة محفوظة برقم " & copyResult.QaidMalyID.ToString() & ". لم يكتمل عرضها؛ اضغط نسخ لإعادة فتح النسخة نفسها دون إنشاء أخرى.", "رسالة")
            End If
        Catch ex As Exception
            ' The message depends on whether a committed copy was already stored before the
            ' exception.
            XtraMessageBox.Show(If(_qaidCopyPending IsNot Nothing, "النسخة محفوظة. أعد فتحها من الزر نفسه دون تكرار الحفظ.", "تعذر إنشاء أو عرض النسخة. بقي المصدر كما هو."), "رسالة")
        Finally
            _qaidCopyBusy = False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Runs the reminder and revaluation acknowledgements, then invokes the parent's copy callback
    ''' only if the form shows exactly the expected copy.
    ''' </summary>
    Private Sub QaidAcknowledgeCopyPublication()
        QaidAcknowledgeReminderPublication()
        QaidAcknowledgeRevaluationPublication()
        Dim expected As SilaQaidBatchCommitResult = _qaidCopyExpected
        If expected IsNot Nothing AndAlso _qaidCopyPublication IsNot Nothing AndAlso String.Equals(_qaidCopyPendingSource, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) AndAlso _qaidHeaderIdentity.IsPersisted AndAlso _qaidHeaderIdentity.QaidID = expected.QaidID AndAlso _qaidHeaderIdentity.DocumentID = expected.QaidMalyID AndAlso _qaidHeaderIdentity.DocumentType = expected.CopySheet AndAlso CLng(OBJ.ToDec(QaidID.Text, Nothing)) = expected.QaidID Then
            ' Collects saved line IDs; a duplicate ID makes Add return False and aborts.
            Dim seenLines As New HashSet(Of Long)()
            If QaidQuickGridEnabled Then
                If _qaidQuickBook Is Nothing OrElse GridControl1.DataSource IsNot _qaidQuickBook.Lines Then
                    Return
                End If
                For Each line As VelratoQaidLineDraft In _qaidQuickBook.Lines
                    If line.IDNumber > 0 Then
                        If line.QaidID <> expected.QaidID OrElse line.DocumentType <> expected.CopySheet OrElse line.DocumentID <> expected.QaidMalyID OrElse Not seenLines.Add(line.IDNumber) Then
                            Return
                        End If
                    End If
                Next
            Else
                Dim table As DataTable = TryCast(GridControl1.DataSource, DataTable)
                If table Is Nothing OrElse QaidGridBoundQaidID <> expected.QaidID OrElse QaidGridCompletedLoadVersion <> QaidGridLoadVersion Then
                    Return
                End If
                For Each columnName As String In New String() {"IDNumber", "QaidID", "DocumentType", "DocumentID"}
                    If Not table.Columns.Contains(columnName) Then
                        Return
                    End If
                Next
                For Each row As DataRow In table.Rows
                    Dim lineID As Long = CLng(OBJ.ToDec(row("IDNumber"), Nothing))
                    If lineID > 0 Then
                        If CLng(OBJ.ToDec(row("QaidID"), Nothing)) <> expected.QaidID OrElse CLng(OBJ.ToDec(row("DocumentType"), Nothing)) <> expected.CopySheet OrElse CLng(OBJ.ToDec(row("DocumentID"), Nothing)) <> expected.QaidMalyID OrElse Not seenLines.Add(lineID) Then
                            Return
                        End If
                    End If
                Next
            End If
            ' The saved-line count must equal LineCount, and each witness ID must be removable
            ' from the set. For example, LineCount 3 with grid IDs {5,6,7} and witness {5,6,7}
            ' empties the set and publishes; a witness of {5,6,8} fails on 8 and returns.
            If expected.RowsWitness IsNot Nothing AndAlso seenLines.Count = expected.LineCount Then
                For Each witnessRow As DataRow In expected.RowsWitness.Rows
                    If Not seenLines.Remove(Convert.ToInt64(witnessRow("IDNumber"))) Then
                        Return
                    End If
                Next
                If seenLines.Count = 0 Then
                    ' Both fields are cleared before invoking, so the callback runs at most once
                    ' even if acknowledgement repeats.
                    Dim publication As System.Action = _qaidCopyPublication
                    _qaidCopyPublication = Nothing
                    _qaidCopyExpected = Nothing
                    publication.Invoke()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts or resumes an opening-balance draft; currencyMode is passed to both the capture and
    ''' the line building.
    ''' </summary>
    Private Sub QaidCreateOpeningDraft(ByVal currencyMode As Boolean)
        If QaidResumeRevaluationIfPending() OrElse QaidPendingSaveReloadCode() <> "" Then
            Return
        End If
        ' With an unsaved proposal, Yes resumes it, Cancel leaves everything as is, and No
        ' discards the stored snapshot, lines and request before continuing.
        If _qaidOpeningSnapshot IsNot Nothing Then
            Dim answer As DialogResult = XtraMessageBox.Show("يوجد مقترح قيد افتتاحي لم يُحفظ. هل تريد استكماله؟ اختر لا لإلغائه صراحة.", "رسالة", MessageBoxButtons.YesNoCancel)
            If answer = DialogResult.Cancel Then
                Return
            End If
            If answer = DialogResult.Yes Then
                QaidCompleteOpeningDraft()
                Return
            End If
            _qaidOpeningSnapshot = Nothing
            _qaidOpeningLines = Nothing
            _qaidOpeningRequest = Nothing
        End If
        ' Proceeds only on an empty grid; otherwise it returns with no message.
        If GridView1.RowCount > 0 Then
            Return
        End If
        ' A saved journal is never overwritten; the opening draft goes to a new form, and that
        ' form's revaluation outcome is copied back even if ShowDialog throws.
        If CLng(OBJ.ToDec(QaidID.Text, Nothing)) > 0 Then
            If XtraMessageBox.Show("سيبقى القيد المحفوظ ورقمه كما هما. هل تريد إنشاء القيد الافتتاحي في قيد جديد مستقل؟", "رسالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Using openingForm As New FrmQaidMaly() With {.FormType_Number = 11, .DocumentType_Sheet = DocumentType_Sheet, .Tag = Me.Tag}
                    openingForm._qaidOpeningStartMode = currencyMode
                    Try
                        openingForm.ShowDialog(Me)
                    Finally
                        QaidRetainOpeningOutcome(openingForm)
                    End Try
                End Using
            End If
        ElseIf SilaPermissionEvaluator.Evaluate("accounting.accounts.access", False).ExecuteAllowed AndAlso SilaPermissionEvaluator.Evaluate("inventory.balance.access", False).ExecuteAllowed Then
            Try
                Dim source As String = OBJ.SQLconn.ConnectionString
                Dim snapshot As DataSet
                ' The snapshot is captured on a dedicated connection that is closed before the
                ' lines are built.
                Using connection As New SqlConnection(source)
                    connection.Open()
                    snapshot = SilaQaidFirstLineCommitService.CaptureOpeningSource(connection, Nothing, currencyMode)
                End Using
                Dim defaultCurrency As Long = CLng(OBJ.ToDec(CurrID.Text, Nothing))
                Dim defaultCost As Long = CLng(OBJ.ToDec(TreeCostID.Text, Nothing))
                Dim lines As List(Of VelratoQaidLineDraft) = SilaQaidFirstLineCommitService.BuildOpeningLines(snapshot, currencyMode, defaultCurrency, defaultCost)
                ' No lines means nothing is stored, so no proposal is left behind.
                If lines.Count = 0 Then
                    XtraMessageBox.Show("لا يوجد أرصدة لجلبها.", "رسالة")
                    Return
                End If
                Dim context As VelratoQaidLineValidationContext = QaidQuickValidationContext()
                context.CanEdit = True
                Dim request As SilaQaidFirstLineCommitRequest = QaidQuickBuildFirstLineRequest(New VelratoQaidLineDraft(), context)
                request.ReservedDocumentID = 0
                request.QaidNote = "القيد الإفتتاحي"
                request.IsQaidFirst = 1
                request.IsQaidLast = 0
                request.SaveDate = Now.Date
                request.SaveTime = Now.TimeOfDay
                ' State is stored only after every step has succeeded, so an exception in the
                ' Catch leaves no half-stored proposal.
                _qaidOpeningSource = source
                _qaidOpeningSnapshot = snapshot
                _qaidOpeningLines = lines
                _qaidOpeningRequest = request
                _qaidOpeningCurrencyMode = currencyMode
                _qaidOpeningDefaultCurrency = defaultCurrency
                _qaidOpeningDefaultCost = defaultCost
                QaidCompleteOpeningDraft()
            Catch ex As Exception
                XtraMessageBox.Show("تعذر تجهيز القيد الافتتاحي. لم يتم حفظ مقترحه.", "رسالة")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Copies the child form's revaluation state back: the unknown flag is only ever set, never
    ''' cleared, and a known result brings its source with it.
    ''' </summary>
    Private Sub QaidRetainOpeningOutcome(ByVal destination As FrmQaidMaly)
        If destination._qaidRevaluationUnknown Then
            _qaidRevaluationUnknown = True
        End If
        If destination._qaidRevaluationKnown IsNot Nothing Then
            _qaidRevaluationKnown = destination._qaidRevaluationKnown
            _qaidRevaluationSource = destination._qaidRevaluationSource
        End If
    End Sub
End Class
