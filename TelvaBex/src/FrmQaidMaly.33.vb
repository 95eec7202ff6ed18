' Exports a saved journal entry to an Excel file and runs the quick-save path for journal lines on
' this form. A new entry's first line goes from QaidCommitLegacyFirstLineFromEditors through
' QaidQuickCommitFirstLine, which prepares the header editors, builds a request and hands it to
' the lazily created committer. QaidPublishFirstLineKnownResult then copies the stored identity
' back into the draft and the editors. Lines for an existing header go through
' QaidQuickEnsureExistingHeaderSaved, which re-reads and checks the header row first. Failures
' come back through ByRef errorText and errorCode pairs. The _qaidKnownSaveNeedsReload flag marks
' a save that reached the database but could not be shown.
Imports System.IO.Compression
Imports ZaldaTor.Data

Imports System.Data.SqlClient



Imports DevExpress.XtraEditors


Imports System.Runtime.InteropServices


Imports DevExpress.XtraSpreadsheet.API.Native
Imports DevExpress.XtraSpreadsheet.Import.Xls
Imports System.Data.OleDb
Imports DevExpress.XtraSpreadsheet.Commands


Partial Public Class FrmQaidMaly
    Inherits XtraForm

    ''' <summary>
    ''' Stops when no header is saved (QaidID not positive) or the Excel access check fails. The
    ''' default file name uses the document number, or QaidID when the number is blank. A Nothing
    ''' path from the chooser ends the export with nothing written.
    ''' </summary>
    Private Sub BtnExportSila_Click(sender As Object, e As EventArgs) Handles BtnExportSila.Click
        If OBJ.ToDec(QaidID.Text, Nothing) <= 0 OrElse Not GlobalVariables.FormAccess("ملفات الإكسيل", False) Then Return
        Dim target As String = ChooseSilaExportPath(
            "قيد " & If(DocumentNo.Text.Trim() <> "",
                        DocumentNo.Text.Trim(),
                        QaidID.Text.Trim()), TryCast(sender, IWin32Window))
        If target Is Nothing Then Return
        Try
            ' The path returned by ExportJournal replaces the chosen one, so the report below
            ' shows the returned path.
            target = VelratoDocumentExchange.ExportJournal(OBJ.SQLconn.ConnectionString,
                                   CLng(OBJ.ToDec(QaidID.Text, Nothing)),
                                   target)
            SetUserHistory(0, 0, "تصدير إلى سيلا", "تصدير [ قيد " &
                           If(DocumentNo.Text.Trim() <> "",
                                DocumentNo.Text.Trim(),
                                QaidID.Text.Trim()) &
                           " ] إلى ملف إكسل عند الساعة: " & Now)
            ReportSilaExport(target, TryCast(sender, IWin32Window))
        Catch ex As InvalidOperationException
            ' An InvalidOperationException from the export is shown as a plain warning with its
            ' own message. Every other exception goes to the error details dialog.
            XtraMessageBox.Show(ex.Message, "تصدير إلى سيلا",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر تصدير المستند إلى إكسل.", ex,
                                                        "FrmQaidMaly.BtnExportSila_Click", Me,
                                                        ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

#Region "Quick save/new-row compatibility (Phase 7.2A)"

    ''' <summary>
    ''' Re-reads the header from TblQaidNo before lines are saved. Checks run in this order:
    ''' positive QaidID, exactly one row, DocumentType equal to DocumentType_Sheet, positive
    ''' DocumentID, then the editable state and permission when requireEditable is set, then one
    ''' matching row in the numbering table. errorCode starts as HEADER_IDENTITY, so a failure that
    ''' sets no code reports that one, and it is cleared only on success. persistedDocumentWait
    ''' stays -1 unless the row was read.
    ''' </summary>
    Private Function QaidQuickRestoreAndValidateHeaderIdentity(ByRef errorText As String,
                                                               Optional ByVal requireEditable As Boolean = True,
                                                               Optional ByRef errorCode As String = "",
                                                               Optional ByRef persistedDocumentWait As Integer = -1) As Boolean
        errorText = ""
        errorCode = "HEADER_IDENTITY"
        persistedDocumentWait = -1

        Dim headerQaidId As Long = CLng(OBJ.ToDec(QaidID.Text, Nothing))
        If headerQaidId <= 0 Then
            errorText = "تعذر تحديد رأس القيد المحفوظ."
            Return False
        End If

        ' ISNULL defaults make a missing DocumentWait read as 1 (open for editing) and missing Del
        ' or QaidDon read as 0.
        Dim identity = OBJ.GetDataTable(
            "SELECT TOP(1) QaidID,ISNULL(DocumentType,0) DocumentType," &
            "ISNULL(DocumentID,0) DocumentID,ISNULL(DocumentWait,1) DocumentWait," &
            "ISNULL(Del,0) Del,ISNULL(QaidDon,0) QaidDon " &
            "FROM TblQaidNo WHERE QaidID=" & headerQaidId)
        If identity Is Nothing OrElse identity.Rows.Count <> 1 Then
            errorText = "تعذر قراءة هوية رأس القيد من قاعدة البيانات."
            Return False
        End If

        Dim row = identity.Rows(0)
        persistedDocumentWait = CInt(OBJ.ToDec(row("DocumentWait"), Nothing))
        Dim docType = CLng(OBJ.ToDec(row("DocumentType"), Nothing))
        Dim docId = CLng(OBJ.ToDec(row("DocumentID"), Nothing))
        ' Any other document type means the entry was generated elsewhere and is read-only here,
        ' even when requireEditable is False.
        If docType <> CLng(OBJ.ToDec(DocumentType_Sheet, Nothing)) Then
            errorCode = "HEADER_NOT_EDITABLE"
            errorText = "القيد الآلي يعرض للقراءة فقط، ويتم تعديله من مستنده الأصلي."
            Return False
        End If
        If docId <= 0 Then
            errorText = "رقم تسلسل القيد غير مثبت في رأس القيد. تم إيقاف الحفظ لحماية البيانات."
            Return False
        End If

        If requireEditable Then
            ' For example, DocumentWait 0, Del 1 or QaidDon 1 each block editing. The permission
            ' check runs only after the row itself allows editing.
            If OBJ.ToDec(row("DocumentWait"), Nothing) <> 1 OrElse
               OBJ.ToDec(row("Del"), Nothing) = 1 OrElse
               OBJ.ToDec(row("QaidDon"), Nothing) = 1 Then
                errorCode = "HEADER_NOT_EDITABLE"
                errorText = "القيد مرحل أو مقفل ولا يمكن تعديل بنوده."
                Return False
            End If
            If Not QaidUserCanEditMovement() Then
                errorCode = "READ_ONLY"
                errorText = "ليس لديك صلاحية تعديل القيود المحفوظة."
                Return False
            End If
        End If

        ' The table name is placed inside brackets in the SQL below. It must consist only of ASCII
        ' letters, digits and underscores, and an empty name fails the match.
        Dim tableName = If(SelectedTblQaidlNo, "").Trim()
        If Not System.Text.RegularExpressions.Regex.IsMatch(tableName, "^[A-Za-z0-9_]+$") Then
            errorText = "تعذر التحقق من جدول ترقيم القيد."
            Return False
        End If
        ' The count must be exactly 1, so both a missing sequence number and a duplicated one stop
        ' the save.
        If OBJ.ToDec(OBJ.GetValue("SELECT COUNT(1) AS C FROM [" & tableName &
                                  "] WHERE QaidMalyID=" & docId, "C"), Nothing) <> 1 Then
            errorText = "رقم تسلسل القيد غير موجود في جدول الترقيم. تم إيقاف الحفظ لحماية البيانات."
            Return False
        End If

        ' The identity is stored and shown only after every check has passed.
        QaidRememberHeaderIdentity(headerQaidId, docType, docId)
        QaidApplyHeaderIdentityToDisplay()
        errorCode = ""
        Return True
    End Function

    ''' <summary>
    ''' Requires a note and a passing shift guard. PrepareShiftForSave sets no errorText here, so
    ''' only SHIFT_GUARD comes back. It then forces the header into an open, undeleted state of the
    ''' sheet document type.
    ''' </summary>
    Private Function QaidQuickPrepareHeaderForSave(ByRef errorText As String, ByRef errorCode As String) As Boolean
        errorText = ""
        errorCode = ""
        If QaidNote.Text.Trim() = "" Then
            errorCode = "QAID_NOTE"
            errorText = "الرجاء التأكد من شرح القيد أولاً."
            Return False
        End If
        If Not PrepareShiftForSave() Then
            errorCode = "SHIFT_GUARD"
            Return False
        End If

        Del.Text = "0"
        DocumentType.Text = DocumentType_Sheet.ToString()
        DocumentWait.Text = "1"
        ' Any value that reads as zero is rewritten as the literal 0 so the field is always
        ' numeric text.
        If OBJ.ToDec(IsQaidLast.Text, Nothing) = 0 Then IsQaidLast.Text = "0"
        If OBJ.ToDec(ShiftID.Text, Nothing) = 0 Then ShiftID.Text = "0"
        ' The saving user is always replaced with the current user. Save date and time keep any
        ' value already present and are filled with the current time only when blank.
        SaveUser.Text = User.ToString()
        If SaveDate.Text.Trim() = "" Then SaveDate.Text = Format(Now, SysDateFormat)
        If SaveTime.Text.Trim() = "" Then SaveTime.Text = Format(Now, "HH:mm:ss")
        Return True
    End Function

    ''' <summary>
    ''' Fallbacks for dates: an empty or non-date document date or save date becomes today, and an
    ''' unparsable save time becomes the current time of day.
    ''' </summary>
    Private Function QaidQuickBuildFirstLineRequest(line As VelratoQaidLineDraft, context As VelratoQaidLineValidationContext) As SilaQaidFirstLineCommitRequest
        Dim documentDateValue As Date = Now.Date
        If DocumentDate.EditValue IsNot Nothing AndAlso Not IsDBNull(DocumentDate.EditValue) AndAlso IsDate(DocumentDate.EditValue) Then
            documentDateValue = CDate(DocumentDate.EditValue).Date
        End If
        Dim saveDateValue As Date = Now.Date
        If SaveDate.Text.Trim() <> "" AndAlso IsDate(SaveDate.Text) Then saveDateValue = CDate(SaveDate.Text).Date
        Dim saveTimeValue As TimeSpan
        If Not TimeSpan.TryParse(SaveTime.Text.Trim(), saveTimeValue) Then saveTimeValue = Now.TimeOfDay
        Dim reminderDateValue As Date? = Nothing
        If ReminderDate.EditValue IsNot Nothing AndAlso Not IsDBNull(ReminderDate.EditValue) AndAlso IsDate(ReminderDate.EditValue) Then
            reminderDateValue = CDate(ReminderDate.EditValue).Date
        End If

        ' ReservedDocumentID is passed only outside settlement mode (BarQaidTaswya False) and only
        ' while no QaidID exists; otherwise it is 0. ReminderTime is set only with a reminder date
        ' and a non-midnight time, and seconds are dropped, so 14:35:50 becomes 14:35:00.
        ' RolloverID is always 0.
        Return New SilaQaidFirstLineCommitRequest With {
            .NumberTableName = CStr(SelectedTblQaidlNo),
            .ReservedDocumentID = If(Not BarQaidTaswya AndAlso OBJ.ToDec(QaidID.Text, Nothing) = 0,
                                      CLng(OBJ.ToDec(QaidMalyID.Text, Nothing)), 0),
            .BranchID = SilaDimensionTags.ToId(BranchID.Text),
            .DocumentType = CLng(OBJ.ToDec(DocumentType_Sheet, Nothing)),
            .DocumentDate = documentDateValue,
            .QaidNote = QaidNote.Text.Trim(),
            .DocumentNo = DocumentNo.Text.Trim(),
            .SaveUser = CLng(OBJ.ToDec(User, Nothing)),
            .SaveDate = saveDateValue,
            .SaveTime = saveTimeValue,
            .ShiftID = CLng(OBJ.ToDec(ShiftID.Text, Nothing)),
            .IsQaidFirst = CLng(OBJ.ToDec(IsQaidFirst.EditValue, Nothing)),
            .IsQaidLast = CLng(OBJ.ToDec(IsQaidLast.Text, Nothing)),
            .ReminderDate = reminderDateValue,
            .ReminderNote = ReminderNote.Text,
            .ReminderTime = If(reminderDateValue.HasValue AndAlso ReminderTime.Time.TimeOfDay <> TimeSpan.Zero,
                               New TimeSpan(ReminderTime.Time.Hour, ReminderTime.Time.Minute, 0),
                               CType(Nothing, TimeSpan?)),
            .RolloverID = 0,
            .DocumentClassification = CByte(ClassificationEditor.Level),
            .ValidationContext = context,
            .Line = line
        }
    End Function

    ''' <summary>
    ''' The steps run in order: pending-reload check, null line, header preparation, committer
    ''' presence, commit. Each returns a Failure at its own step. The header editors are therefore
    ''' changed before the commit, even when the commit later fails.
    ''' </summary>
    Private Function QaidQuickCommitFirstLine(line As VelratoQaidLineDraft,
                                              context As VelratoQaidLineValidationContext,
                                              ByRef errorText As String) As VelratoQaidLineSaveResult
        errorText = ""
        Dim preflightCode = QaidPendingSaveReloadCode()
        If preflightCode <> "" Then Return VelratoQaidLineSaveResult.Failure("", "", preflightCode)
        If line Is Nothing Then Return VelratoQaidLineSaveResult.Failure("LINE", "Currma", "SAVE_FAILED")

        Dim headerCode As String = ""
        If Not QaidQuickPrepareHeaderForSave(errorText, headerCode) Then
            Return VelratoQaidLineSaveResult.Failure(errorText, "", headerCode)
        End If

        If _qaidQuickFirstLineCommitter Is Nothing Then
            errorText = "تعذر تجهيز خدمة حفظ القيد."
            Return VelratoQaidLineSaveResult.Failure(errorText, "", "SAVE_FAILED")
        End If
        Dim result = _qaidQuickFirstLineCommitter.Commit(QaidQuickBuildFirstLineRequest(line, context))
        ' A reported success still counts as failed unless QaidMalyID, QaidID and IDNumber are all
        ' positive. A null result uses the code NO_RESULT and has no focus field.
        If result Is Nothing OrElse Not result.Succeeded OrElse
           result.QaidMalyID <= 0 OrElse result.QaidID <= 0 OrElse result.IDNumber <= 0 Then
            Dim code As String = If(result Is Nothing, "NO_RESULT", result.ErrorCode)
            QaidRecordNativeSaveFailure(code)
            VelratoQaidWorkflowDiagnostics.Write("FIRST_LINE_COMMIT_FAILED", 0, code)
            Dim failure = VelratoQaidLineSaveResult.Failure(
                "", If(result Is Nothing, "", result.FocusField), code)
            errorText = SilaQaidSaveFeedback.MessageFor(failure)
            Return failure
        End If

        Return QaidPublishFirstLineKnownResult(line, result)
    End Function

    ''' <summary>
    ''' Accepts only a successful result with a persisted line and a positive IDNumber, and throws
    ''' otherwise. The draft takes the persisted values, and its DocumentID is set equal to
    ''' QaidMalyID. The header editors get the new identity and an open, undeleted state.
    ''' </summary>
    Friend Function QaidPublishFirstLineKnownResult(line As VelratoQaidLineDraft,
                                                    result As SilaQaidFirstLineCommitResult) As VelratoQaidLineSaveResult
        If result Is Nothing OrElse Not result.Succeeded OrElse
           result.PersistedLine Is Nothing OrElse result.IDNumber <= 0 Then
            Throw New ArgumentException("Known first-line save required.")
        End If

        Dim operation = SaveStatus.BeginOperation()
        Dim loading = SaveStatus.BeginLoading()
        Try
            line.CopyPersistedValues(result.PersistedLine)
            line.QaidMalyID = result.QaidMalyID
            line.QaidID = result.QaidID
            line.DocumentID = result.QaidMalyID
            line.DocumentType = result.PersistedLine.DocumentType
            line.IDNumber = result.IDNumber
            line.AcceptPersisted()

            QaidID.Text = result.QaidID.ToString()
            QaidRememberHeaderIdentity(result.QaidID, result.PersistedLine.DocumentType, result.QaidMalyID)
            QaidApplyHeaderIdentityToDisplay()
            DocumentNo.Text = result.DocumentNo
            DocumentWait.Text = "1"
            Del.Text = "0"
            QaidRefreshCommandSnapshotAfterKnownSave()
            QaidApplyLoadedDocumentAccessState()
            ' The loading scope ends before ReportSaved, so the saved status is reported outside
            ' the loading state. The Finally block disposes it again on every path.
            loading.Dispose()
            SaveStatus.ReportSaved(operation, "تم حفظ بند القيد")

            ' Settlement mode (BarQaidTaswya) writes no creation history.
            If Not BarQaidTaswya Then
                QaidQuickWriteHistory("إنشاء قيد",
                                      "إنشاء القيد المالي [ " & QaidNote.Text.Trim() &
                                      " ] رقم تسلسل: [ " & result.QaidMalyID &
                                      " ] عند الساعة: " & Now & " ")
            End If
            Return VelratoQaidLineSaveResult.Success(result.IDNumber, line)
        Catch ex As Exception
            _qaidKnownSaveNeedsReload = True
            line.RequiresReconcile = True
            VelratoQaidWorkflowDiagnostics.Write("FIRST_LINE_KNOWN_COMMIT_UI_FAILED",
                                              result.QaidID, ex.GetType().Name)
            Return VelratoQaidLineSaveResult.Success(result.IDNumber, result.PersistedLine)
        Finally
            loading.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Serves only a brand-new entry, and refuses when a pending reload exists or when QaidID or
    ''' IDNumber is already nonzero. The draft is captured from the editors with DocumentWait 1 and
    ''' Del 0, and the context is forced editable.
    ''' </summary>
    Private Function QaidCommitLegacyFirstLineFromEditors(ByRef errorText As String) As Boolean
        errorText = ""
        Dim preflightCode = QaidPendingSaveReloadCode()
        If preflightCode <> "" Then
            errorText = SilaQaidSaveFeedback.MessageFor(VelratoQaidLineSaveResult.Failure("", "", preflightCode))
            Return False
        End If
        If OBJ.ToDec(QaidID.Text, Nothing) <> 0 OrElse OBJ.ToDec(IDNumber.Text, Nothing) <> 0 Then
            errorText = "تعذر تثبيت هوية قيد جديد. بقيت البيانات ظاهرة دون حفظ."
            Return False
        End If

        Dim line = QaidCaptureLegacyEditors(New VelratoQaidLineDraft() With {.DocumentWait = 1, .Del = 0})
        Dim context = QaidQuickValidationContext()
        context.CanEdit = True
        ' The committer is created on first use. If creating it throws, the method returns False
        ' with a message and nothing is saved.
        If _qaidQuickFirstLineCommitter Is Nothing Then
            Try
                _qaidQuickFirstLineCommitter =
                    New SilaQaidFirstLineCommitService(
                        VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing))
            Catch
                errorText = "تعذر تجهيز خدمة حفظ القيد."
                Return False
            End Try
        End If
        Dim result = QaidQuickCommitFirstLine(line, context, errorText)
        If result.Status <> SilaQaidLineSaveStatus.Saved OrElse result.IDNumber <= 0 Then Return False
        ' The commit succeeded but its display failed inside QaidPublishFirstLineKnownResult, so
        ' this returns False and asks for a reload.
        If _qaidKnownSaveNeedsReload Then
            errorText = SilaQaidSaveFeedback.MessageFor(VelratoQaidLineSaveResult.Failure("", "", "KNOWN_COMMIT_RELOAD"))
            Return False
        End If

        Try
            IDNumber.Text = result.IDNumber.ToString()
            ' The grid's success flag stays False until every publication step below has finished,
            ' and is set True only at the end.
            QaidGridLastSaveSucceeded = False
            QaidGridLastSavedIDNumber = result.IDNumber
            ' With the quick grid active, the saved draft is promoted into the book and totals are
            ' refreshed. Otherwise the legacy grid publishes the row, preferring the draft key
            ' being saved when a grid commit is in progress. A failed legacy publication is thrown
            ' so it shares the catch below.
            If QaidQuickGridEnabled AndAlso _qaidQuickBook IsNot Nothing Then
                _qaidQuickBook.PromoteSaved(line)
                QaidQuickRefreshTotals()
            Else
                Dim preferredKey As String = If(QaidGridCommitInProgress, QaidGridSavingDraftKey, "")
                If Not QaidPublishLegacyInsertedResult(result, AddressOf QaidGridPublishFirstSavedRowCore, preferredKey) Then
                    Throw New InvalidOperationException("KNOWN_COMMIT_RELOAD")
                End If
            End If
            QaidQuickAfterLineSaved(line, True)
            QaidGridLastSaveSucceeded = True
            Return True
        Catch ex As Exception
            _qaidKnownSaveNeedsReload = True
            QaidGridLastSaveSucceeded = False
            errorText = SilaQaidSaveFeedback.MessageFor(VelratoQaidLineSaveResult.Failure("", "", "KNOWN_COMMIT_RELOAD"))
            VelratoQaidWorkflowDiagnostics.Write("FIRST_LEGACY_PUBLICATION", CLng(OBJ.ToDec(QaidID.Text, Nothing)), ex.GetType().Name)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Prepares a line for an existing, editable header and does not save it. It validates the
    ''' stored identity, the note and the shift guard, then requires positive QaidID and loaded
    ''' document IDs. A blank DocumentNo is filled from QaidID. The captured header snapshot is
    ''' attached to the line, and the line is stamped with the header identity, DocumentWait 1 and
    ''' Del 0.
    ''' </summary>
    Private Function QaidQuickEnsureExistingHeaderSaved(line As VelratoQaidLineDraft,
                                                        ByRef errorText As String,
                                                        Optional ByRef errorCode As String = "") As Boolean
        errorText = ""
        errorCode = "HEADER_IDENTITY"
        If line Is Nothing Then
            errorText = "تعذر تجهيز بند القيد للحفظ."
            Return False
        End If
        If Not QaidQuickRestoreAndValidateHeaderIdentity(errorText, True, errorCode) Then Return False
        If QaidNote.Text.Trim() = "" Then
            errorCode = "QAID_NOTE"
            errorText = "الرجاء التأكد من شرح القيد أولاً."
            Return False
        End If
        If Not PrepareShiftForSave() Then
            errorCode = "SHIFT_GUARD"
            Return False
        End If
        Dim headerQaidId As Long = CLng(OBJ.ToDec(QaidID.Text, Nothing))
        Dim documentId As Long = QaidLoadedDocumentID()
        If headerQaidId <= 0 OrElse documentId <= 0 Then
            errorText = "تعذر تحديد رأس القيد المحفوظ."
            Return False
        End If
        If DocumentNo.Text.Trim() = "" Then DocumentNo.Text = QaidID.Text.Trim()
        Dim headerSnapshot As SilaJournalHeaderEdit = Nothing
        If Not QaidTryCapturePendingHeader(headerSnapshot, errorCode) Then
            ' The snapshot capture supplies its own errorCode, and only the message is set here.
            errorText = "تعذر تثبيت لقطة الرأس. بقيت تعديلاتك دون حفظ؛ احتفظ بها وأعد تحميل القيد."
            Return False
        End If
        line.PendingHeaderSnapshot = headerSnapshot
        line.QaidID = headerQaidId
        line.QaidMalyID = documentId
        line.DocumentType = QaidLoadedDocumentType()
        line.DocumentID = documentId
        line.DocumentWait = 1
        line.Del = 0
        errorCode = ""
        Return True
    End Function
    Friend Property ReminderTarget As VelratoReminderItem

    ''' <summary>
    ''' Writes the reminder time in a separate statement after the main save. COL_LENGTH skips the
    ''' update when the column is absent. sp_executesql keeps the UPDATE out of the outer batch, so
    ''' it is compiled only when the column exists. The value is NULL when there is no reminder date
    ''' or time or the time is midnight, and seconds are dropped. Errors are logged, not raised.
    ''' </summary>
    Private Sub QaidSaveReminderTime(qaidIdValue As Long)
        If qaidIdValue <= 0 Then Exit Sub
        Try
            Dim reminderTimeValue As Object = DBNull.Value
            If ReminderDate.EditValue IsNot Nothing AndAlso
               Not IsDBNull(ReminderDate.EditValue) AndAlso
               IsDate(ReminderDate.EditValue) AndAlso
               ReminderTime.EditValue IsNot Nothing AndAlso
               Not IsDBNull(ReminderTime.EditValue) Then
                Dim selectedTime As TimeSpan = ReminderTime.Time.TimeOfDay
                If selectedTime <> TimeSpan.Zero Then
                    reminderTimeValue = New TimeSpan(selectedTime.Hours, selectedTime.Minutes, 0)
                End If
            End If

            Using conn As New SqlConnection(VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing))
                conn.Open()
                Using cmd As New SqlCommand(
                    "IF COL_LENGTH(N'dbo.TblQaidNo',N'ReminderTime') IS NOT NULL " &
                    "EXEC sp_executesql N'UPDATE dbo.TblQaidNo SET ReminderTime=@t WHERE QaidID=@q', " &
                    "N'@t time(0), @q bigint', @t=@t, @q=@q", conn)
                    cmd.Parameters.Add("@t", SqlDbType.Time).Value = reminderTimeValue
                    cmd.Parameters.Add("@q", SqlDbType.BigInt).Value = qaidIdValue
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            VelratoQaidWorkflowDiagnostics.Write("REMINDER_TIME_SAVE_FAILED", qaidIdValue, ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the form dirty for any stored line, even in settlement mode, but writes history only
    ''' outside it. Amounts use three decimals, so 1250.5 becomes 1250.500.
    ''' </summary>
    Private Sub QaidQuickAfterLineSaved(line As VelratoQaidLineDraft, wasNew As Boolean)
        If line Is Nothing OrElse line.IDNumber <= 0 Then Return
        is_Dirty = True
        If BarQaidTaswya Then Return

        Dim ActionName As String = If(wasNew, "إضافة بند قيد", "تعديل بند قيد")
        Dim UserHistoryDetails As String =
            ActionName & ": مدين: [ " & Format(line.Currma, "0.000") &
            " ] - دائن: [ " & Format(line.Currda, "0.000") &
            " ] - رقم الحساب: [ " & line.TreeID &
            " ] - رقم البند: [ " & line.IDNumber &
            " ] في القيد رقم تسلسل: [ " & OBJ.ToDec(QaidMalyID.Text, Nothing) &
            " ] عند الساعة: " & Now & " "
        QaidQuickWriteHistory(ActionName, UserHistoryDetails)
    End Sub

    ''' <summary>
    ''' History is tied to the sheet document type and QaidMalyID. A history failure is logged under
    ''' QaidID and not raised, so an already-saved line is not reported as failed.
    ''' </summary>
    Private Sub QaidQuickWriteHistory(actionText As String, historyMessage As String)
        Try
            Call SetUserHistory(CLng(DocumentType_Sheet), CLng(OBJ.ToDec(QaidMalyID.Text, Nothing)),
                                actionText, historyMessage)
        Catch ex As Exception
            VelratoQaidWorkflowDiagnostics.Write("HISTORY_FAILED", CLng(OBJ.ToDec(QaidID.Text, Nothing)), ex.GetType().Name)
        End Try
    End Sub

#End Region

End Class
