' Saves single journal lines and changes a journal's posting state, each guarded by snapshots
' taken when the header was loaded. QaidTryLoadHeaderByID fills the form, then remembers the
' header identity, a copy of the stored header row and the header controls as first captured. The
' line saves and QaidTrySetPostingStateWithHeader first check that these snapshots came from the
' current connection string and still match the on-screen IDs. After a known save the snapshot is
' read again. Two reload flags mark saves that need a fresh load, and only a successful header
' load clears them.
Imports System.Windows.Forms
Imports TelvaBex.TelvaBexModule

Imports DevExpress.XtraEditors
Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Saves an edit to an existing line. It needs an opening draft cached for that line ID under
    ''' the current connection string, and that draft's QaidID, DocumentID and DocumentType must
    ''' still equal the form's values; otherwise it fails with LINE_SNAPSHOT_REQUIRED and writes
    ''' nothing.
    ''' </summary>
    Private Function QaidSaveLegacyExistingRow(ByVal lineID As Long) As VelratoQaidLineSaveResult
        ' A pending reload code stops the save before any editor or header value is read.
        Dim reload = QaidPendingSaveReloadCode()
        If reload <> "" Then Return VelratoQaidLineSaveResult.Failure("", "", reload)

        Dim opening As VelratoQaidLineDraft = Nothing
        ' OrElse short-circuits in order, so the cached draft is only read after TryGetValue has
        ' found it.
        If lineID <= 0 OrElse Not String.Equals(_qaidLegacyOpeningSource, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) OrElse
           Not _qaidLegacyOpenings.TryGetValue(lineID, opening) OrElse opening.QaidID <> CLng(OBJ.ToDec(QaidID.Text)) OrElse
           opening.DocumentID <> CLng(OBJ.ToDec(QaidMalyID.Text)) OrElse
           opening.DocumentType <> CLng(OBJ.ToDec(DocumentType_Sheet)) Then
            Return VelratoQaidLineSaveResult.Failure("", "", "LINE_SNAPSHOT_REQUIRED")
        End If

        ' The draft to save is built from the cached opening plus the current editor values.
        Dim current = QaidCaptureLegacyEditors(opening)
        Dim edits As SilaJournalHeaderEdit = Nothing
        Dim reason = ""
        ' A line save also carries any pending header edits, so it fails with the capture's reason
        ' code when no usable header snapshot exists.
        If Not QaidTryCapturePendingHeader(edits, reason) Then Return VelratoQaidLineSaveResult.Failure("", "", reason)

        current.PendingHeaderSnapshot = edits
        Dim writer As New SilaQaidLineSqlWriter(OBJ.SQLconn.ConnectionString, opening.DocumentType)
        Dim context = QaidQuickValidationContext()
        ' Editing needs all of these: manual-editable access mode, an enabled row group,
        ' DocumentWait exactly 1 and Del not 1. For example, a header with DocumentWait 0 gives
        ' CanEdit False.
        context.CanEdit = QaidCanEditLoadedDocument() AndAlso GroupQaidRow.Enabled AndAlso OBJ.ToDec(DocumentWait.Text) = 1 AndAlso OBJ.ToDec(Del.Text) <> 1
        Dim operation = SaveStatus.BeginOperation()
        Dim result = New SilaQaidLineSaveCoordinator(writer).Save(current, context)
        If result.Status = SilaQaidLineSaveStatus.Saved Then
            SaveStatus.ReportSaved(operation, "تم حفظ بند القيد")
            ' When reconciliation is needed, the cached opening is left unchanged and only the
            ' known-save reload flag is set.
            If current.RequiresReconcile Then
                _qaidKnownSaveNeedsReload = True
                Return result
            End If
            ' The persisted line becomes the new opening, so the next save of this line compares
            ' against what was actually written.
            _qaidLegacyOpenings(lineID) = result.PersistedLine.CloneForSqlWrite()
            QaidRefreshCommandSnapshotAfterKnownSave()
        Else
            ' After a failed reconciling save, the failure is recorded and the attempted draft
            ' replaces the cached opening for this line.
            If current.RequiresReconcile Then
                QaidRecordNativeSaveFailure(result.ErrorCode)
                _qaidLegacyOpenings(lineID) = current
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Saves a new line. There is no cached line opening, so one is built from the remembered
    ''' header identity. That identity must be persisted, come from the current connection string
    ''' and match the form's QaidID, DocumentType and DocumentID.
    ''' </summary>
    Private Function QaidSaveLegacyInsertedRow() As VelratoQaidLineSaveResult
        Dim reload = QaidPendingSaveReloadCode()
        If reload <> "" Then Return VelratoQaidLineSaveResult.Failure("", "", reload)

        If Not _qaidHeaderIdentity.IsPersisted OrElse Not String.Equals(_qaidHeaderSource, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) OrElse
           _qaidHeaderIdentity.QaidID <> CLng(OBJ.ToDec(QaidID.Text)) OrElse
           _qaidHeaderIdentity.DocumentType <> CLng(OBJ.ToDec(DocumentType_Sheet)) OrElse
           _qaidHeaderIdentity.DocumentID <> CLng(OBJ.ToDec(QaidMalyID.Text)) Then
            Return VelratoQaidLineSaveResult.Failure("", "", "HEADER_SNAPSHOT_REQUIRED")
        End If

        ' A new line starts pending (DocumentWait 1) and not deleted (Del 0), and its QaidMalyID
        ' is the header's DocumentID.
        Dim opening As New VelratoQaidLineDraft() With {
            .QaidID = _qaidHeaderIdentity.QaidID,
            .DocumentType = _qaidHeaderIdentity.DocumentType,
            .DocumentID = _qaidHeaderIdentity.DocumentID,
            .QaidMalyID = _qaidHeaderIdentity.DocumentID,
            .DocumentWait = 1,
            .Del = 0
        }
        Dim current = QaidCaptureLegacyEditors(opening)
        Dim edits As SilaJournalHeaderEdit = Nothing
        Dim reason = ""
        If Not QaidTryCapturePendingHeader(edits, reason) Then Return VelratoQaidLineSaveResult.Failure("", "", reason)

        current.PendingHeaderSnapshot = edits
        Dim context = QaidQuickValidationContext()
        context.CanEdit = QaidCanEditLoadedDocument() AndAlso GroupQaidRow.Enabled AndAlso OBJ.ToDec(DocumentWait.Text) = 1 AndAlso OBJ.ToDec(Del.Text) <> 1
        Dim writer As New SilaQaidLineSqlWriter(OBJ.SQLconn.ConnectionString, opening.DocumentType)
        Dim operation = SaveStatus.BeginOperation()
        Dim result = New SilaQaidLineSaveCoordinator(writer).Save(current, context)
        If result.Status = SilaQaidLineSaveStatus.Saved Then
            SaveStatus.ReportSaved(operation, "تم حفظ بند القيد")
            ' No per-line opening is cached for inserted rows; a plain save only refreshes the
            ' header snapshot.
            If current.RequiresReconcile Then
                _qaidKnownSaveNeedsReload = True
            Else
                QaidRefreshCommandSnapshotAfterKnownSave()
            End If
        Else
            If current.RequiresReconcile Then QaidRecordNativeSaveFailure(result.ErrorCode)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Publishes a saved inserted row through the refresh callback and reports whether that worked.
    ''' QaidGridLastSaveSucceeded is set False first, so every early return leaves it False.
    ''' </summary>
    Private Function QaidPublishLegacyInsertedResult(ByVal saved As VelratoQaidLineSaveResult,
        ByVal refresh As Func(Of Long, String, Boolean), ByVal draftKey As String) As Boolean
        QaidGridLastSaveSucceeded = False
        ' The saved ID is recorded only for a Saved result with a positive IDNumber.
        If saved Is Nothing OrElse saved.Status <> SilaQaidLineSaveStatus.Saved OrElse saved.IDNumber <= 0 Then Return False
        QaidGridLastSavedIDNumber = saved.IDNumber
        ' While either reload flag is set, nothing is published and the result is False.
        If _qaidKnownSaveNeedsReload OrElse _qaidUnknownSaveNeedsReload Then Return False
        Try
            ' A Nothing draft key is passed to the callback as an empty string. A False return
            ' from the callback is turned into an exception, so it is handled the same way as a
            ' callback that throws.
            If refresh Is Nothing OrElse Not refresh(saved.IDNumber, If(draftKey, "")) Then
                Throw New InvalidOperationException("Saved row was not published")
            End If
            QaidGridLastSaveSucceeded = True
            Return True
        Catch
            ' Any publish failure sets the known-save reload flag.
            _qaidKnownSaveNeedsReload = True
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns a copy of the captured controls, possibly with an adjusted BranchID opening value.
    ''' Example: the stored BranchID was 3 and the opening was 3, the user set 5, and the save left
    ''' the stored value at 3. The re-read stored value is 3 and the captured value is 5, so the
    ''' opening is reset to 3 and the 5 still shows as a pending edit.
    ''' </summary>
    Private Shared Function QaidPreservePendingBranchOpening(ByVal previousStored As DataTable, ByVal previousOpening As DataTable,
        ByVal currentStored As DataTable, ByVal captured As DataTable) As DataTable
        If captured Is Nothing Then Return Nothing
        Dim preserved = captured.Copy()
        ' BranchID is only adjusted when both the current stored table and the captured table have
        ' exactly one row and a BranchID column.
        If currentStored Is Nothing OrElse currentStored.Rows.Count <> 1 OrElse preserved.Rows.Count <> 1 OrElse
           Not currentStored.Columns.Contains("BranchID") OrElse Not preserved.Columns.Contains("BranchID") Then Return preserved
        If previousStored Is Nothing OrElse previousOpening Is Nothing OrElse previousStored.Rows.Count <> 1 OrElse
           previousOpening.Rows.Count <> 1 OrElse Not previousStored.Columns.Contains("BranchID") OrElse
           Not previousOpening.Columns.Contains("BranchID") Then
            ' Without a usable previous pair, the opening BranchID is taken from the freshly
            ' stored header.
            preserved.Rows(0)("BranchID") = currentStored.Rows(0)("BranchID")
            Return preserved
        End If
        For Each identityColumn In {"QaidID", "DocumentType", "DocumentID"}
            ' If any identity column is missing or differs, the snapshot belongs to another
            ' header, and the captured copy is returned unchanged.
            If Not previousStored.Columns.Contains(identityColumn) OrElse Not currentStored.Columns.Contains(identityColumn) OrElse Not Object.Equals(previousStored.Rows(0)(identityColumn), currentStored.Rows(0)(identityColumn)) Then Return preserved
        Next
        If Object.Equals(previousStored.Rows(0)("BranchID"), currentStored.Rows(0)("BranchID")) Then preserved.Rows(0)("BranchID") = previousOpening.Rows(0)("BranchID")
        Return preserved
    End Function

    Private Function QaidCanOfferDelete() As Boolean
        Return VelratoQaidDocumentWorkflow.CanOfferDelete(CLng(OBJ.ToDec(QaidID.Text)), OBJ.ToDec(Del.Text) = 1)
    End Function

    ''' <summary>
    ''' Loads a header by ID after the user confirms discarding unsaved work. If the user declines,
    ''' QaidID is restored to the remembered ID, when one exists, and False is returned. Every
    ''' failure goes through QaidShowOpenFailure with its own reason code.
    ''' </summary>
    Private Function QaidTryLoadHeaderByID(ByVal requestedQaidID As Long) As Boolean
        If requestedQaidID <= 0 Then Return False
        If Not QaidQuickConfirmDiscardOrder() Then
            If _qaidHeaderIdentity.IsPersisted Then QaidID.Text = _qaidHeaderIdentity.QaidID.ToString()
            Return False
        End If
        ' Snapshots and the done-flag memo are cleared before loading, so a failed load leaves no
        ' stale header state.
        QaidResetHeaderCommandSnapshot()
        QaidForgetDoneFlagMemo()
        IsQaidFirst.EditValue = 0
        Dim query = VelratoQaidDocumentWorkflow.BuildHeaderByQaidIDQuery(requestedQaidID,
                                                                     CLng(OBJ.ToDec(DocumentType_Sheet)))
        ' The loading operation is disposed in Finally on every path, including the early returns
        ' and the exception path.
        Dim loadOperation As IDisposable = SaveStatus.BeginLoading()
        Try
            Dim firstHeader = OBJ.ReadJournalHeaderSnapshot(requestedQaidID)
            ERR = OBJ.GetDataRowByQuery(query, Me)
            ' The not-found case is recognised by exact comparison with the trimmed error text.
            ' Any other non-empty text counts as a general load failure.
            If ERR.Trim = "عذراً... هذا السجل غير موجود" Then
                QaidShowOpenFailure(requestedQaidID, "HEADER_NOT_FOUND")
                Return False
            ElseIf ERR.Trim <> "" Then
                QaidShowOpenFailure(requestedQaidID, "HEADER_LOAD_FAILED")
                Return False
            End If
            Dim opening = 0L
            ' IsQaidFirst comes from the first snapshot. A missing, null or non-1 value gives 0.
            If firstHeader IsNot Nothing AndAlso firstHeader.Rows.Count = 1 AndAlso firstHeader.Columns.Contains("IsQaidFirst") AndAlso Not IsDBNull(firstHeader.Rows(0)("IsQaidFirst")) Then
                opening = Convert.ToInt64(firstHeader.Rows(0)("IsQaidFirst"))
            End If
            IsQaidFirst.EditValue = If(opening = 1, 1, 0)
            Dim validationHeader = OBJ.ReadJournalHeaderSnapshot(requestedQaidID)
            ' The header is read before and after the form is filled. Any difference means it
            ' changed during the load, so the snapshot is discarded and the load is rejected.
            If Not SilaJournalHeaderEdit.SameSnapshot(firstHeader, validationHeader) Then
                QaidResetHeaderCommandSnapshot()
                QaidShowOpenFailure(requestedQaidID, "HEADER_CHANGED_DURING_LOAD")
                Return False
            End If
            QaidRememberCommandSnapshot(firstHeader)
            ' The identity uses the DocumentType and DocumentID the load put on the form, not
            ' DocumentType_Sheet.
            Dim loadedDocumentType = CLng(OBJ.ToDec(DocumentType.Text))
            QaidRememberHeaderIdentity(requestedQaidID, loadedDocumentType, CLng(OBJ.ToDec(DocumentID.Text)))
            ' This is the only place in this code where the reload flags are cleared, and only
            ' after a complete, consistent load.
            _qaidKnownSaveNeedsReload = False
            _qaidUnknownSaveNeedsReload = False
            SaveStatus.ReportLoaded()
            Return True
        Catch
            QaidShowOpenFailure(requestedQaidID, "HEADER_LOAD_EXCEPTION")
            Return False
        Finally
            loadOperation.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Looks up the QaidID for a document ID and returns 0 for a non-positive ID or any query or
    ''' conversion failure. A cost tree ID that is missing or cannot be converted counts as 0.
    ''' </summary>
    Private Function QaidResolveIDByDocument(ByVal documentIDValue As Long) As Long
        If documentIDValue <= 0 Then Return 0

        Dim treeCostIDValue As Long
        If UserDr IsNot Nothing Then
            Try
                treeCostIDValue = CLng(OBJ.ToDec(UserDr("TreeCostID")))
            Catch
                treeCostIDValue = 0
            End Try
        End If

        Dim qaidByDocumentQuery = VelratoQaidDocumentWorkflow.BuildQaidIDByDocumentQuery(
            documentIDValue,
            CLng(OBJ.ToDec(DocumentType_Sheet)),
            treeCostIDValue)
        Try
            Return CLng(OBJ.ToDec(OBJ.GetValue(qaidByDocumentQuery, "QaidID")))
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Forgets every cached line opening and the header identity and snapshot, and returns to
    ''' manual-editable mode, so later saves fail their snapshot checks until a header is loaded
    ''' again.
    ''' </summary>
    Private Sub QaidResetLoadedDocumentAccess()
        _qaidLegacyOpenings.Clear()
        _qaidLegacyOpeningSource = ""
        _qaidHeaderIdentity.Clear()
        QaidResetHeaderCommandSnapshot()
        _qaidLoadedAccessMode = VelratoQaidDocumentAccessMode.ManualEditable
    End Sub

    ''' <summary>
    ''' Uses the remembered type when the identity matches the current QaidID. An unmatched positive
    ''' ID, for example 42 with nothing remembered, gives 0; a new journal (ID 0 or less) gives the
    ''' sheet's type.
    ''' </summary>
    Private Function QaidLoadedDocumentType() As Long
        Dim currentQaidID = CLng(OBJ.ToDec(QaidID.Text))
        If _qaidHeaderIdentity.MatchesQaid(currentQaidID) Then Return _qaidHeaderIdentity.DocumentType
        Return If(currentQaidID > 0, 0, CLng(OBJ.ToDec(DocumentType_Sheet)))
    End Function

    Private Function QaidLoadedDocumentID() As Long
        Return _qaidHeaderIdentity.DocumentID
    End Function

    Private Function QaidIsSourceLinkedDocument() As Boolean
        Return _qaidLoadedAccessMode = VelratoQaidDocumentAccessMode.AutomaticReadOnly
    End Function

    Private Function QaidCanEditLoadedDocument() As Boolean
        Return _qaidLoadedAccessMode = VelratoQaidDocumentAccessMode.ManualEditable
    End Function

    Private Function QaidUserCanEditMovement() As Boolean
        ' A user value of 0 is always allowed. Otherwise a user row and the EditDraft permission
        ' on accounting.journal are both needed.
        If OBJ.ToDec(User) = 0 Then Return True
        If UserDr Is Nothing Then Return False
        Return SilaPermissionEvaluator.CanExecuteResource("accounting.journal", "EditDraft", True)
    End Function

    Private Sub QaidRememberHeaderIdentity(ByVal qaidIDValue As Long, ByVal documentTypeValue As Long, ByVal documentIDValue As Long)
        ' Non-positive IDs are ignored, so an unsaved journal never overwrites a remembered
        ' identity.
        If qaidIDValue <= 0 Then Exit Sub
        _qaidHeaderIdentity.SetValues(qaidIDValue, documentTypeValue, documentIDValue)
    End Sub

    ''' <summary>
    ''' Writes the remembered identity back to the form only when it matches the current QaidID.
    ''' QaidMalyID is shown only for the manual document type and a positive DocumentID.
    ''' </summary>
    Private Sub QaidApplyHeaderIdentityToDisplay()
        Dim currentQaidID = CLng(OBJ.ToDec(QaidID.Text))
        If Not _qaidHeaderIdentity.MatchesQaid(currentQaidID) Then Exit Sub

        DocumentType.Text = _qaidHeaderIdentity.DocumentType.ToString()
        DocumentID.Text = _qaidHeaderIdentity.DocumentID.ToString()
        If _qaidHeaderIdentity.IsManualFor(CLng(OBJ.ToDec(DocumentType_Sheet))) Then
            QaidMalyID.Text = If(_qaidHeaderIdentity.DocumentID > 0, _qaidHeaderIdentity.DocumentID.ToString(), "")
        Else
            QaidMalyID.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The reason code goes only to diagnostics; the user sees the same message for every open
    ''' failure.
    ''' </summary>
    Private Sub QaidShowOpenFailure(ByVal requestedQaidID As Long, ByVal reasonCode As String)
        _qaidOrderDiscardApproved = False
        VelratoQaidWorkflowDiagnostics.Write("OPEN_FAILED", requestedQaidID, reasonCode)
        XtraMessageBox.Show("تعذر العثور على القيد المطلوب. ربما تم حذفه أو لم يعد متاحًا في هذا الدفتر.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub QaidShowDeleteFailure(ByVal reasonCode As String)
        VelratoQaidWorkflowDiagnostics.Write("DELETE_FAILED", CLng(OBJ.ToDec(QaidID.Text)), reasonCode)
        ' A commit with an unknown outcome gets its own message asking the user to reload and
        ' check the journal. Every other reason shows a generic retry message.
        XtraMessageBox.Show(If(reasonCode = "COMMIT_OUTCOME_UNKNOWN",
                              "لم يصل تأكيد الحذف. قد تكون العملية اكتملت؛ أعد تحميل القيد والتحقق من حالته قبل أي محاولة أخرى.",
                              "تعذر حذف القيد، ولم يتم اعتماد عملية الحذف. الرجاء إعادة المحاولة."),
                            "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' Clearing all three fields makes every snapshot check fail until QaidRememberCommandSnapshot
    ''' runs again.
    ''' </summary>
    Private Sub QaidResetHeaderCommandSnapshot()
        _qaidStoredHeader = Nothing
        _qaidOpeningControls = Nothing
        _qaidHeaderSource = Nothing
    End Sub

    Private Function QaidCaptureHeaderControls(ByVal stored As DataTable) As DataTable
        Dim savedSaveTime = ""
        ' The Finally block restores the save-time display only when the storage call reported a
        ' lock, and it does so even if the capture throws.
        Dim saveTimeLocked = BeginQaidTaswyaSaveTimeStorage(savedSaveTime)
        Try
            Return OBJ.CaptureJournalHeaderControls(stored, Me)
        Finally
            If saveTimeLocked Then RestoreQaidTaswyaSaveTimeDisplay(savedSaveTime)
        End Try
    End Function

    ''' <summary>
    ''' Only a one-row header snapshot is remembered; anything else leaves the snapshot cleared. The
    ''' opening controls are captured from the form before the stored row is copied.
    ''' </summary>
    Private Sub QaidRememberCommandSnapshot(ByVal stored As DataTable)
        QaidResetHeaderCommandSnapshot()
        If stored IsNot Nothing AndAlso stored.Rows.Count = 1 Then
            _qaidOpeningControls = QaidCaptureHeaderControls(stored)
            _qaidStoredHeader = stored.Copy()
            _qaidHeaderSource = OBJ.SQLconn.ConnectionString
        End If
    End Sub

    ''' <summary>
    ''' The previous stored header and opening controls are kept so that a branch edit that has not
    ''' been saved stays pending. Any failure clears the snapshot, so later saves report
    ''' HEADER_SNAPSHOT_REQUIRED.
    ''' </summary>
    Private Sub QaidRefreshCommandSnapshotAfterKnownSave()
        Try
            Dim previousStoredHeader = _qaidStoredHeader
            Dim previousOpeningControls = _qaidOpeningControls
            QaidRememberCommandSnapshot(OBJ.ReadJournalHeaderSnapshot(CLng(OBJ.ToDec(QaidID.Text))))
            _qaidOpeningControls = QaidPreservePendingBranchOpening(previousStoredHeader, previousOpeningControls, _qaidStoredHeader, _qaidOpeningControls)
        Catch
            QaidResetHeaderCommandSnapshot()
        End Try
    End Sub

    ''' <summary>
    ''' The failure reason is set before any check, so a missing snapshot or an exception returns
    ''' False with HEADER_SNAPSHOT_REQUIRED.
    ''' </summary>
    Private Function QaidTryCapturePendingHeader(ByRef edits As SilaJournalHeaderEdit, ByRef reason As String) As Boolean
        edits = Nothing
        reason = "HEADER_SNAPSHOT_REQUIRED"
        Try
            If _qaidStoredHeader Is Nothing OrElse _qaidOpeningControls Is Nothing OrElse
               Not String.Equals(_qaidHeaderSource, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then
                Return False
            End If
            ' Pairs the stored row, the opening controls and freshly captured controls so that
            ' header changes can be found.
            edits = New SilaJournalHeaderEdit(_qaidStoredHeader, _qaidOpeningControls, QaidCaptureHeaderControls(_qaidStoredHeader))
            reason = ""
            Return True
        Catch
            Return False
        End Try
    End Function

    Private Function QaidTrySetPostingState(ByVal targetDocumentWait As Integer, ByVal failureMessage As String, ByVal diagnosticEvent As String) As Boolean
        Return QaidTrySetPostingStateWithHeader(targetDocumentWait, failureMessage, diagnosticEvent, True)
    End Function

    ''' <summary>
    ''' When captureEdits is False, a copy of the opening controls stands in for the current values,
    ''' so the current values equal the opening ones.
    ''' </summary>
    Private Function QaidTrySetPostingStateWithHeader(ByVal targetDocumentWait As Integer, ByVal failureMessage As String, ByVal diagnosticEvent As String, ByVal captureEdits As Boolean) As Boolean
        Dim reason = ""
        Dim saved As Boolean
        Dim saveOperation = SaveStatus.BeginOperation()
        Try
            If _qaidStoredHeader Is Nothing OrElse _qaidOpeningControls Is Nothing OrElse Not String.Equals(_qaidHeaderSource, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then
                reason = "HEADER_SNAPSHOT_REQUIRED"
            Else
                Dim current = If(captureEdits, QaidCaptureHeaderControls(_qaidStoredHeader), _qaidOpeningControls.Copy())
                Dim edits = SilaJournalHeaderEdit.CaptureForPosting(_qaidStoredHeader, _qaidOpeningControls, current)
                ' This service uses the connection string from ResolveConnectionString, not
                ' OBJ.SQLconn. Any exception raised in this block is reported as
                ' POSTING_SERVICE_INIT_FAILED.
                Dim postingService As New SilaQaidDocumentCommandService(VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing))
                saved = postingService.TrySaveHeaderAndSetPostingState(
                    CLng(OBJ.ToDec(QaidID.Text)), CLng(OBJ.ToDec(DocumentType_Sheet)),
                    targetDocumentWait, edits, reason)
            End If
        Catch
            reason = "POSTING_SERVICE_INIT_FAILED"
        End Try

        If saved Then
            ' A target of 0 reports posting; any other target reports a return to the pending
            ' state.
            SaveStatus.ReportSaved(saveOperation, If(targetDocumentWait = 0, "تم ترحيل القيد", "تم استرجاع القيد إلى التعليق"))
            QaidRefreshCommandSnapshotAfterKnownSave()
            Return True
        Else
            VelratoQaidWorkflowDiagnostics.Write(diagnosticEvent, CLng(OBJ.ToDec(QaidID.Text)),
                                              reason)
            ' An unknown commit outcome is recorded and also clears the header snapshot, so the
            ' next attempt needs a reload. That case, a stale header and a missing snapshot
            ' replace the caller's message; other reasons keep it.
            If reason = "COMMIT_OUTCOME_UNKNOWN" Then
                QaidRecordNativeSaveFailure(reason)
                QaidResetHeaderCommandSnapshot()
                failureMessage = "لم يصل تأكيد الحفظ. احتفظ بالمسودة وأعد تحميل القيد للتحقق من حالته قبل أي محاولة أخرى."
            ElseIf reason = "STALE_HEADER" OrElse reason = "HEADER_SNAPSHOT_REQUIRED" Then
                failureMessage = "تغيرت بيانات القيد أو يلزم إعادة تحميله. احتفظ بتعديلاتك ثم أعد فتح القيد قبل الحفظ."
            End If
            XtraMessageBox.Show(failureMessage, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the done flag once per QaidID and memoises it for positive IDs. A failed query returns
    ''' False and leaves the memo unchanged.
    ''' </summary>
    Private Function QaidDoneFlagForCurrentHeader() As Boolean
        Dim currentQaidID = CLng(OBJ.ToDec(QaidID.Text))
        If currentQaidID > 0 AndAlso _qaidDoneMemoQaidID = currentQaidID Then Return _qaidDoneMemoValue
        Try
            Dim qaidDoneQuery = "SELECT QaidDon FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text)
            Dim doneValue = OBJ.ToDec(OBJ.GetValue(qaidDoneQuery, "QaidDon")) = 1
            _qaidDoneMemoQaidID = currentQaidID
            _qaidDoneMemoValue = doneValue
            Return doneValue
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An ID of 0 never matches the memo check, so this clears the memo.
    ''' </summary>
    Private Sub QaidForgetDoneFlagMemo()
        _qaidDoneMemoQaidID = 0
    End Sub

End Class
