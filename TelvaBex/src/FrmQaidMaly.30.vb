' Runs the quick-entry grid of journal lines on this form, with the grid bound to the Lines of a
' VelratoQaidLineBook held in _qaidQuickBook. Column editability and the validation context follow
' the header editors, program and user settings, and the sheet's default currency and cost centre.
' Persisted lines are loaded either synchronously or through a versioned publish step; both paths
' normalize each line the same way before handing the list to the book. Focus changes are deferred
' with BeginInvoke and guarded by _qaidQuickFocusVersion, so only the newest request runs. Saving
' a line passes through ordered gates, the _qaidQuickState entry state and a known-save rule that
' marks the line for reconcile when a later UI step fails.
Imports System.Threading

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' A column is editable only when the form allows editing and the column exists and is visible
    ''' (VisibleIndex 0 or more); otherwise the result is False before the field name is checked.
    ''' </summary>
    Private Function QaidQuickCanEditColumn(ByVal column As DevExpress.XtraGrid.Columns.GridColumn) As Boolean
        If Not QaidQuickCanEdit() OrElse column Is Nothing OrElse column.VisibleIndex < 0 Then Return False

        Select Case column.FieldName
            ' Amount, account, note and date fields need no condition beyond the general check
            ' above.
            Case "Currma", "Currda", "ma", "da", "TreeName", "Note", "LineDate"
                Return True
            ' The currency and rate columns are editable only in multi-currency mode; party,
            ' cost-centre, project and GarmetraAmal columns follow the enabled and read-only state
            ' of their header editors.
            Case "CurrName", "CurrSarf"
                Return QaidQuickMultiCurrency()
            Case "PartyName"
                Return QaidSubLedgerLayoutActive()
            Case "TreeCostName"
                Return Not TreeCostName.ReadOnly
            Case "ProjectName", "ProjectItemName"
                Return QaidProjectName.Enabled AndAlso Not QaidProjectName.ReadOnly
            Case "GarmetraAmalName"
                Return GarmetraAmalName.Enabled AndAlso Not GarmetraAmalName.ReadOnly
            Case "GarmetraAmalHarakaType"
                Dim curLine As VelratoQaidLineDraft = QaidQuickCurrentLine()
                ' The movement type is editable only once the focused line has an GarmetraAmal chosen,
                ' or when no line is focused.
                Return GarmetraAmalName.Enabled AndAlso Not GarmetraAmalName.ReadOnly _
                       AndAlso (curLine Is Nothing OrElse curLine.GarmetraAmalID > 0)
            ' Any field not listed, including unknown or calculated columns, stays read-only.
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' A new context is built on every call, so setting or permission changes apply to the next
    ''' save.
    ''' </summary>
    Private Function QaidQuickValidationContext() As VelratoQaidLineValidationContext
        Dim costCenterRequired As Boolean
        Try
            ' A cost centre is required only when the program setting EnterTreeCost equals 1 and
            ' the user cannot change cost centres. For example, EnterTreeCost 1 with
            ' ChangeTreeCost 0 on the user row gives changeTreeCost False, so costCenterRequired
            ' is True.
            Dim enterTreeCost As Object = OBJ.ToDec(ProgDr("EnterTreeCost"), Nothing) = 1
            ' The right to change cost centres needs the form access. When a user row exists, it
            ' also needs a non-zero ChangeTreeCost; without a user row, only the form access
            ' counts.
            Dim changeTreeCost As Boolean = GlobalVariables.FormAccess("مراكز التكلفة", False)
            If UserDr IsNot Nothing Then
                changeTreeCost = changeTreeCost AndAlso OBJ.ToDec(UserDr("ChangeTreeCost"), Nothing) <> 0
            End If
            costCenterRequired = enterTreeCost AndAlso Not changeTreeCost
        Catch
            costCenterRequired = False
        End Try

        ' When projects are required, IsProfitAndLossAccount is passed as the ProjectRequiredFor
        ' predicate; otherwise the predicate is Nothing.
        Dim projectReq As Boolean = VelratoProjectSettings.IsRequiredCached()
        Return New VelratoQaidLineValidationContext With {
            .DefaultCurrencyID = QaidQuickDefaultCurrencyID(),
            .DefaultCurrencyName = QaidQuickDefaultCurrencyName(),
            .RequireCostCenter = costCenterRequired,
            .CanEdit = QaidQuickCanEdit(),
            .ProjectRequiredFor = If(projectReq, New Func(Of Long, Boolean)(AddressOf SilaAccountClassService.IsProfitAndLossAccount), Nothing)
        }
    End Function

    ''' <summary>
    ''' A positive sheet currency wins. Otherwise the system currency is used; for example,
    ''' Sheet_QaidCurrID 0 and SysCurrID 1 give 1.
    ''' </summary>
    Private Function QaidQuickDefaultCurrencyID() As Long
        If Sheet_QaidCurrID > 0 Then Return Sheet_QaidCurrID
        Return CLng(OBJ.ToDec(SysCurrID, Nothing))
    End Function

    Private Function QaidQuickDefaultCurrencyName() As String
        Dim currencyID As Long = QaidQuickDefaultCurrencyID()
        ' The system currency takes its name from SysCurrName, or "" when that is Nothing. Any
        ' other ID is looked up through CurrencyNameCached.
        If currencyID = CLng(OBJ.ToDec(SysCurrID, Nothing)) Then Return CStr(If(SysCurrName, ""))
        Return CurrencyNameCached(currencyID)
    End Function

    ''' <summary>
    ''' Creates the book on first use and asks it for the entry draft using the default currency. It
    ''' then stamps the document fields, formats the currency name with its rate and fills a default
    ''' cost centre.
    ''' </summary>
    Private Function QaidQuickEnsureEntryDraft() As VelratoQaidLineDraft
        If _qaidQuickBook Is Nothing Then _qaidQuickBook = New VelratoQaidLineBook

        Dim draft As VelratoQaidLineDraft = _qaidQuickBook.EnsureEntryDraft(QaidQuickDefaultCurrencyID(), QaidQuickDefaultCurrencyName())
        QaidQuickPopulateDocumentFields(draft)
        ' The name is reformatted only when currency ID, rate and name are all present.
        ' QaidQuickCurrencyDisplay replaces a rate that is already in the name, so calling this
        ' again does not stack rates.
        If draft.CurrID > 0 AndAlso draft.CurrSarf > 0 AndAlso draft.CurrName.Trim <> "" Then
            draft.CurrName = QaidQuickCurrencyDisplay(draft.CurrName, draft.CurrSarf)
        End If
        ' The default cost centre is applied only to a draft without one. The sheet value comes
        ' first, then the user row; a failed read of the user row leaves the ID at 0.
        If draft.TreeCostID = 0 Then
            If Sheet_QaidTreeCostID > 0 Then
                draft.TreeCostID = Sheet_QaidTreeCostID
            ElseIf UserDr IsNot Nothing Then
                Try
                    draft.TreeCostID = CLng(OBJ.ToDec(UserDr("TreeCostID"), Nothing))
                Catch
                End Try
            End If

            ' The name is looked up only when one of the sources gave a positive ID.
            If draft.TreeCostID > 0 Then draft.TreeCostName = TreeCostNameCached(draft.TreeCostID)
        End If

        ' The grid is rebound only when it is not already bound to this book's Lines, so repeated
        ' calls do not rebind it.
        If GridControl1.DataSource IsNot _qaidQuickBook.Lines Then GridControl1.DataSource = _qaidQuickBook.Lines
        Return draft
    End Function

    ''' <summary>
    ''' Does nothing for Nothing. The document identity comes from the loaded document when
    ''' QaidID.Text holds a positive journal ID, and from QaidMalyID.Text and DocumentType_Sheet
    ''' otherwise.
    ''' </summary>
    Private Sub QaidQuickPopulateDocumentFields(ByVal line As VelratoQaidLineDraft)
        If line Is Nothing Then Return

        Dim currentQaidID As Long = CLng(OBJ.ToDec(QaidID.Text, Nothing))
        Dim documentID As Long = If(currentQaidID > 0, QaidLoadedDocumentID(), CLng(OBJ.ToDec(QaidMalyID.Text, Nothing)))
        Dim documentType As Long = If(currentQaidID > 0, QaidLoadedDocumentType(), CLng(OBJ.ToDec(DocumentType_Sheet, Nothing)))
        line.QaidID = currentQaidID
        line.QaidMalyID = documentID
        line.DocumentType = documentType
        ' DocumentID and QaidMalyID always get the same value. DocumentWait 1 and Del 0 are
        ' stamped on every call.
        line.DocumentID = documentID
        line.DocumentWait = 1
        line.Del = 0
        ' Only a line with no currency gets the default currency, with rate 1 and a display name
        ' that includes that rate.
        If line.CurrID <= 0 Then
            line.CurrID = QaidQuickDefaultCurrencyID()
            line.CurrSarf = 1
            line.CurrName = QaidQuickCurrencyDisplay(QaidQuickDefaultCurrencyName(), line.CurrSarf)
        End If
    End Sub

    ''' <summary>
    ''' Runs the action inline when already on the UI thread and returns a completed True. It
    ''' returns False without running the action when the form is disposed or disposing.
    ''' </summary>
    Private Function QaidQuickPublishOnUiAsync(ByVal action As Action) As Task
        If IsDisposed OrElse Disposing Then Return Task.FromResult(False)
        If Not InvokeRequired Then
            action.Invoke()
            Return Task.FromResult(True)
        End If

        ' RunContinuationsAsynchronously keeps awaiting code from running inline inside the UI
        ' callback when the result is set.
        Dim completion As New TaskCompletionSource(Of Boolean)(TaskCreationOptions.RunContinuationsAsynchronously)
        Try
            BeginInvoke(New MethodInvoker(Sub()
                                              ' The form may close between posting and running, so
                                              ' disposal is checked again; in that case the task
                                              ' ends with False and the action never runs.
                                              If IsDisposed OrElse Disposing Then
                                                  completion.TrySetResult(False)
                                                  Return
                                              End If

                                              Try
                                                  action.Invoke()
                                                  completion.TrySetResult(True)
                                              Catch ex As Exception
                                                  ' An exception from the action faults the returned
                                                  ' task instead of escaping the message loop.
                                                  completion.TrySetException(ex)
                                              End Try
                                          End Sub))
        Catch ex As Exception
            ' If posting itself throws, the task is faulted and the caller sees no exception.
            completion.TrySetException(ex)
        End Try
        Return completion.Task
    End Function

    ''' <summary>
    ''' Applies lines loaded for an earlier request. A newer load or a reset makes the request
    ''' stale, so it is dropped. If the journal changed in the meantime, only the loading flag and
    ''' layout are updated.
    ''' </summary>
    Private Sub QaidQuickPublishLoaded(ByVal requestVersion As Integer,
                                       ByVal requestedQaidID As Long,
                                       ByVal loaded As List(Of VelratoQaidLineDraft),
                                       ByVal focusedRowIDNumber As Integer,
                                       ByVal ensureFocusedRowVisible As Boolean)
        ' The load version is raised by every reload and reset. For example, request 3 arriving
        ' after the counter reached 4 is ignored, with no other effect.
        If IsDisposed OrElse Disposing OrElse requestVersion <> _qaidQuickLoadVersion Then Return
        If requestedQaidID <> CLng(OBJ.ToDec(QaidID.Text, Nothing)) Then
            _qaidQuickLoading = False
            QaidQuickApplyModeLayout()
            Return
        End If

        _qaidQuickLoading = False
        _qaidQuickLoadFailed = False
        QaidQuickApplyModeLayout()
        Dim documentID As Long = If(requestedQaidID > 0, QaidLoadedDocumentID(), CLng(OBJ.ToDec(QaidMalyID.Text, Nothing)))
        ' The currency defaults and display are applied before AcceptPersisted, so these
        ' adjustments are part of the state the line accepts.
        For Each line As VelratoQaidLineDraft In loaded
            line.QaidMalyID = documentID
            QaidQuickApplyLoadedCurrencyDefaults(line)
            If line.CurrName.Trim <> "" Then line.CurrName = QaidQuickCurrencyDisplay(line.CurrName, line.CurrSarf)
            line.AcceptPersisted()
        Next

        Dim canEdit As Boolean = QaidQuickCanEdit()
        _qaidQuickBook.LoadPersisted(loaded, QaidQuickDefaultCurrencyID(), QaidQuickDefaultCurrencyName(), canEdit)
        ' Loading new lines withdraws any earlier approval to discard line-order changes.
        _qaidOrderDiscardApproved = False
        Dim draft As VelratoQaidLineDraft = Nothing
        If canEdit Then draft = QaidQuickEnsureEntryDraft()
        GridControl1.DataSource = _qaidQuickBook.Lines
        QaidQuickRefreshTotals()
        QaidAcknowledgeCopyPublication()

        ' A row that was focused before, found by IDNumber, gets the Note column without an
        ' editor. Otherwise, on an existing journal, the entry draft opens at its first editable
        ' column with the editor shown.
        If focusedRowIDNumber > 0 Then
            Dim focusedLine As VelratoQaidLineDraft = _qaidQuickBook.FindByIDNumber(focusedRowIDNumber)
            If focusedLine IsNot Nothing Then QaidQuickFocusLine(focusedLine, colNote, False)
        ElseIf requestedQaidID > 0 AndAlso canEdit AndAlso draft IsNot Nothing Then
            QaidQuickFocusLine(draft, QaidQuickFirstEditableColumn(), True)
        End If
    End Sub

    ''' <summary>
    ''' Without the quick grid, this falls back to FillGrid. It returns early when
    ''' QaidQuickAllowOrderReload refuses the reload.
    ''' </summary>
    Friend Sub QaidQuickReloadPersistedNow(Optional ByVal focusedRowIDNumber As Integer = -1)
        If Not _qaidQuickGridEnabled Then
            FillGrid(focusedRowIDNumber, False)
            Return
        End If

        If Not QaidQuickAllowOrderReload() Then Return

        ' Raising the version makes any load still in flight stale when it reaches
        ' QaidQuickPublishLoaded.
        Interlocked.Increment(_qaidQuickLoadVersion)

        Dim currentQaidID As Long = CLng(OBJ.ToDec(QaidID.Text, Nothing))
        Dim loaded As List(Of VelratoQaidLineDraft)
        Try
            ' A journal without a positive ID loads an empty list, without calling the writer.
            loaded = If(currentQaidID > 0, _qaidQuickWriter.LoadLines(currentQaidID), New List(Of VelratoQaidLineDraft))
        Catch ex As Exception
            VelratoQaidWorkflowDiagnostics.Write("LOAD_RETRY", currentQaidID, "FIRST_FAILED")
            Try
                ' The load is retried once. A second failure is captured and shown as a load
                ' failure, and the book keeps its current lines.
                loaded = _qaidQuickWriter.LoadLines(currentQaidID)
            Catch retryEx As Exception
                VelratoFailureDiagnostics.Capture(retryEx, "FrmQaidMaly.ReloadPersisted", "", Nothing)
                QaidQuickShowLoadFailed(_qaidQuickLoadVersion, currentQaidID, focusedRowIDNumber, False)
                Return
            End Try
        End Try

        ' From here the steps match QaidQuickPublishLoaded, but without the version and journal
        ' checks, because the load ran synchronously.
        _qaidQuickLoading = False
        _qaidQuickLoadFailed = False
        QaidQuickApplyModeLayout()

        Dim documentID As Long = If(currentQaidID > 0, QaidLoadedDocumentID(), CLng(OBJ.ToDec(QaidMalyID.Text, Nothing)))
        For Each line As VelratoQaidLineDraft In loaded
            line.QaidMalyID = documentID
            QaidQuickApplyLoadedCurrencyDefaults(line)
            If line.CurrName.Trim <> "" Then line.CurrName = QaidQuickCurrencyDisplay(line.CurrName, line.CurrSarf)
            line.AcceptPersisted()
        Next
        Dim canEdit As Boolean = QaidQuickCanEdit()
        _qaidQuickBook.LoadPersisted(loaded, QaidQuickDefaultCurrencyID(), QaidQuickDefaultCurrencyName(), canEdit)
        _qaidOrderDiscardApproved = False
        If canEdit Then QaidQuickEnsureEntryDraft()
        GridControl1.DataSource = _qaidQuickBook.Lines
        QaidQuickRefreshTotals()
        QaidAcknowledgeCopyPublication()
        ' FindByIDNumber can return Nothing for a row that no longer exists; QaidQuickFocusLine
        ' then does nothing.
        If focusedRowIDNumber > 0 Then QaidQuickFocusLine(_qaidQuickBook.FindByIDNumber(focusedRowIDNumber), colNote, False)
    End Sub

    ''' <summary>
    ''' A line without a currency gets the default currency with rate 1. A currency with a blank
    ''' name gets the cached name. A default-currency line with a rate of 0 or less gets rate 1,
    ''' while a foreign rate of 0 is kept.
    ''' </summary>
    Private Sub QaidQuickApplyLoadedCurrencyDefaults(ByVal line As VelratoQaidLineDraft)
        If line Is Nothing Then Return

        If line.CurrID <= 0 Then
            line.CurrID = QaidQuickDefaultCurrencyID()
            line.CurrName = QaidQuickDefaultCurrencyName()
            line.CurrSarf = 1
        Else
            If line.CurrName.Trim = "" Then line.CurrName = CurrencyNameCached(line.CurrID)
            If line.CurrID = QaidQuickDefaultCurrencyID() AndAlso line.CurrSarf <= 0 Then
                line.CurrSarf = 1
            End If
        End If
    End Sub

    Private Function QaidQuickCurrencyDisplay(ByVal name As String, ByVal rate As Decimal) As String
        ' The name is cut at its last " - ". Applying this to an already formatted name therefore
        ' replaces the rate instead of appending another one. An empty name gives "".
        Dim shortName As String = If(name, "").Trim
        If shortName.Contains(" - ") Then shortName = shortName.Substring(0, shortName.LastIndexOf(" - ")).Trim
        If shortName = "" Then Return ""
        ' For example, "Dollar - 3.7500" formatted with rate 4 is first cut back to "Dollar", and
        ' then the new rate is appended in n4 format.
        Return shortName & " - " & OBJ.ToDec(rate, "n4")
    End Function

    Private Function QaidQuickCurrentLine() As VelratoQaidLineDraft
        ' Returns Nothing when no row is focused or the focused row is not a line draft.
        Return TryCast(GridView1.GetFocusedRow, VelratoQaidLineDraft)
    End Function

    ''' <summary>
    ''' Scans the rows the view currently holds for a matching ClientKey, and returns -1 when none
    ''' matches, for example when the row is filtered out.
    ''' </summary>
    Private Function QaidQuickFindRowHandle(ByVal clientKey As Guid) As Integer
        For rowHandle As Integer = 0 To GridView1.DataRowCount - 1
            Dim line As VelratoQaidLineDraft = TryCast(GridView1.GetRow(rowHandle), VelratoQaidLineDraft)
            If line IsNot Nothing AndAlso line.ClientKey = clientKey Then Return rowHandle
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Focus is deferred with BeginInvoke. The line is looked up again by ClientKey in the current
    ''' book when the callback runs, because the book may be reloaded or replaced after the call.
    ''' </summary>
    Private Sub QaidQuickFocusLine(ByVal line As VelratoQaidLineDraft,
                                   ByVal column As DevExpress.XtraGrid.Columns.GridColumn,
                                   ByVal showEditor As Boolean)
        If line Is Nothing OrElse column Is Nothing OrElse IsDisposed OrElse Disposing Then Return
        ' Each request raises the counter, so a queued earlier request finds a mismatch and exits.
        ' This counter is shared with QaidQuickFocusQaidNote.
        Dim requestVersion As Integer = Interlocked.Increment(_qaidQuickFocusVersion)
        Dim clientKey As Guid = line.ClientKey
        BeginInvoke(New MethodInvoker(Sub()
                                          If requestVersion <> _qaidQuickFocusVersion Then Return
                                          Dim freshLine As VelratoQaidLineDraft = _qaidQuickBook.FindByClientKey(clientKey)
                                          If freshLine Is Nothing Then Return

                                          Dim handle As Integer = QaidQuickFindRowHandle(freshLine.ClientKey)
                                          If handle < 0 Then Return
                                          GridView1.ClearSelection()
                                          GridView1.FocusedRowHandle = handle
                                          GridView1.FocusedColumn = column
                                          If showEditor Then GridView1.ShowEditor()
                                      End Sub))
    End Sub

    ''' <summary>
    ''' Focuses the Note column of the book's new entry draft without opening an editor. It does
    ''' nothing when there is no draft or the draft row is not in the view.
    ''' </summary>
    Friend Sub QaidQuickFocusQaidNote()
        Dim requestVersion As Integer = Interlocked.Increment(_qaidQuickFocusVersion)
        BeginInvoke(New MethodInvoker(Sub()
                                          If requestVersion <> _qaidQuickFocusVersion Then Return
                                          Dim draft As VelratoQaidLineDraft = _qaidQuickBook.NewEntryDraft
                                          If draft Is Nothing Then Return
                                          Dim handle As Integer = QaidQuickFindRowHandle(draft.ClientKey)
                                          If handle < 0 Then Return
                                          GridView1.ClearSelection()
                                          GridView1.FocusedRowHandle = handle
                                          GridView1.FocusedColumn = colNote
                                      End Sub))
    End Sub

    Friend Sub QaidQuickStartEntryFromQaidNote()
        If Not QaidQuickCanEdit() Then Return
        ' Clearing the find filter keeps the draft row from being filtered out of the rows that
        ' QaidQuickFindRowHandle scans.
        GridView1.ClearFindFilter()

        Dim draft As VelratoQaidLineDraft = QaidQuickEnsureEntryDraft()
        QaidQuickFocusLine(draft, QaidQuickFirstEditableColumn(), True)
    End Sub

    ''' <summary>
    ''' Does nothing without the quick grid. Raising the load version drops any pending load for the
    ''' previous journal before the book is replaced with a new empty one.
    ''' </summary>
    Friend Sub QaidQuickResetForNewJournal()
        If Not _qaidQuickGridEnabled Then Return
        _qaidOrderDiscardApproved = False
        Interlocked.Increment(_qaidQuickLoadVersion)
        _qaidQuickLoading = False
        _qaidQuickBook = New VelratoQaidLineBook
        GridControl1.DataSource = _qaidQuickBook.Lines
        _qaidQuickLoadFailed = False
        ' No entry draft is created when BarQaidTaswya is set.
        If Not BarQaidTaswya Then QaidQuickEnsureEntryDraft()
        QaidQuickRefreshTotals()
        QaidQuickFocusQaidNote()
    End Sub

    ''' <summary>
    ''' The gates run in order: a Nothing line, a pending reload code, an unresolved earlier commit,
    ''' a busy state, a failed editor post, a line not yet started, validation, an unchanged saved
    ''' line, and the budget check. Only then is the write made.
    ''' </summary>
    Private Function QaidQuickSaveLine(ByVal line As VelratoQaidLineDraft,
                                       ByVal showMessage As Boolean,
                                       Optional ByVal manageState As Boolean = True) As VelratoQaidLineSaveResult
        If line Is Nothing Then Return VelratoQaidLineSaveResult.EmptyResult()

        ' A non-empty pending reload code blocks every save and is returned as the failure code.
        Dim pendingCode As String = QaidPendingSaveReloadCode()
        If pendingCode <> "" Then
            Dim blocked As VelratoQaidLineSaveResult = VelratoQaidLineSaveResult.Failure("", "", pendingCode)
            If showMessage Then QaidQuickShowValidation(blocked)
            Return blocked
        End If

        ' A line whose earlier commit outcome is uncertain is refused until it is reconciled; the
        ' exception path below sets this flag.
        If line.RequiresReconcile Then
            Dim unknown As VelratoQaidLineSaveResult = VelratoQaidLineSaveResult.Failure("", "", "COMMIT_OUTCOME_UNKNOWN")
            If showMessage Then QaidQuickShowValidation(unknown)
            Return unknown
        End If

        If manageState Then
            ' While a validation message box is open, or any state other than Idle or Editing
            ' holds, the save is refused as BUSY.
            If _qaidQuickShowingValidation OrElse
               (_qaidQuickState.State <> VelratoQaidEntryState.Idle AndAlso _qaidQuickState.State <> VelratoQaidEntryState.Editing) Then
                Return VelratoQaidLineSaveResult.Failure("", "", "BUSY")
            End If
        End If

        ' The open editor's value is posted into the line first so validation sees it. A failed
        ' post is reported against Note.
        If GridView1.ActiveEditor IsNot Nothing AndAlso Not GridView1.PostEditor() Then
            Return VelratoQaidLineSaveResult.Failure("EDITOR", "Note", "SAVE_FAILED")
        End If
        GridView1.UpdateCurrentRow()

        If Not line.HasStarted Then Return VelratoQaidLineSaveResult.EmptyResult()

        ' Defaults are applied before Normalize, and Normalize runs before Validate, so the checks
        ' see the filled-in note, document fields and normalized values.
        VelratoQaidLineValidator.ApplyDefaultNote(line, QaidNote.Text)
        QaidQuickPopulateDocumentFields(line)
        Dim validationContext As VelratoQaidLineValidationContext = QaidQuickValidationContext()
        VelratoQaidLineValidator.Normalize(line, validationContext)
        Dim validation As VelratoQaidLineValidationResult = VelratoQaidLineValidator.Validate(line, validationContext)
        If validation.State = SilaQaidLineValidationState.Empty Then Return VelratoQaidLineSaveResult.EmptyResult()
        If validation.State <> SilaQaidLineValidationState.Valid Then
            Dim incomplete As VelratoQaidLineSaveResult = VelratoQaidLineSaveResult.Incomplete(validation)
            If showMessage Then QaidQuickShowValidation(incomplete)
            Return incomplete
        End If

        ' A saved line that is not dirty returns success with its existing ID, without a write or
        ' a budget prompt.
        If line.IDNumber > 0 AndAlso Not line.IsDirty Then
            Return VelratoQaidLineSaveResult.Success(line.IDNumber, line)
        End If

        If Not QaidQuickConfirmItemBudget(line) Then
            Return VelratoQaidLineSaveResult.Failure("", "ProjectItemName", "BUDGET")
        End If

        ' From here on, a busy entry state refuses the save. Only a call that took the state
        ' releases it, in Finally.
        If manageState AndAlso Not _qaidQuickState.TryBegin(VelratoQaidEntryState.SavingLine) Then
            Return VelratoQaidLineSaveResult.Failure("", "", "BUSY")
        End If

        Dim isNewLine As Boolean = line.IDNumber <= 0
        Dim requestID As Guid = Guid.NewGuid
        Dim stopwatch As Stopwatch = Stopwatch.StartNew
        Dim knownSaveResult As VelratoQaidLineSaveResult = Nothing
        Dim status As SilaSaveStatusOperation = SaveStatus.BeginOperation()
        Dim loading As IDisposable = SaveStatus.BeginLoading()
        Try
            Dim result As VelratoQaidLineSaveResult
            ' A new line on a journal with no positive QaidID goes through
            ' QaidQuickCommitFirstLine. Any other line first needs the header saved; its document
            ' fields are then stamped again before the saver runs.
            If isNewLine AndAlso OBJ.ToDec(QaidID.Text, Nothing) <= 0 Then
                result = QaidQuickCommitFirstLine(line, validationContext, "")
            Else
                Dim headerOperation As String = ""
                Dim headerErrorCode As String = ""
                If Not QaidQuickEnsureExistingHeaderSaved(line, headerOperation, headerErrorCode) Then
                    result = VelratoQaidLineSaveResult.Failure(headerOperation, "", headerErrorCode)
                Else
                    QaidQuickPopulateDocumentFields(line)
                    result = _qaidQuickSaver.Save(line, validationContext)
                End If
            End If
            stopwatch.Stop()

            If result.Status = SilaQaidLineSaveStatus.Saved AndAlso result.IDNumber > 0 Then
                ' The known result is kept before any UI step, so a later exception still reports
                ' the save. If a reload is already owed, the local promotion is skipped.
                knownSaveResult = result
                If line.RequiresReconcile OrElse _qaidKnownSaveNeedsReload Then
                    _qaidKnownSaveNeedsReload = True
                    Return result
                End If
                ' After a confirmed write, these steps run in order: refresh the command snapshot,
                ' reformat the currency name, AcceptPersisted, restyle the editor, promote the
                ' line in the book, run after-save handling and recompute totals.
                QaidRefreshCommandSnapshotAfterKnownSave()
                If line.CurrName.Trim <> "" Then line.CurrName = QaidQuickCurrencyDisplay(line.CurrName, line.CurrSarf)
                line.AcceptPersisted()
                QaidQuickApplyActiveEditorStyle(line)
                _qaidQuickBook.PromoteSaved(line)
                QaidQuickAfterLineSaved(line, isNewLine)
                QaidQuickRefreshTotals()
                VelratoQaidQuickGridDiagnostics.Write("SAVE_OK", requestID, line.QaidID, line.IDNumber, VelratoQaidEntryState.SavingLine, "", stopwatch.ElapsedMilliseconds)
                Return result
            End If

            ' Any status other than Saved with a positive IDNumber is recorded, logged and
            ' optionally shown as a failure.
            QaidRecordNativeSaveFailure(result.ErrorCode)
            VelratoQaidQuickGridDiagnostics.Write("SAVE_FAILED", requestID, line.QaidID, line.IDNumber, VelratoQaidEntryState.SavingLine, result.ErrorCode, stopwatch.ElapsedMilliseconds)
            If showMessage Then QaidQuickShowValidation(result)
            Return result
        Catch ex As Exception
            stopwatch.Stop()
            ' If the write had succeeded before the exception, the line is marked for reconcile
            ' and a reload is owed, and the saved result is still returned. Later saves of this
            ' line then get COMMIT_OUTCOME_UNKNOWN.
            If knownSaveResult IsNot Nothing Then
                _qaidKnownSaveNeedsReload = True
                line.RequiresReconcile = True
                VelratoQaidQuickGridDiagnostics.Write("SAVE_UI_FAILED", requestID, line.QaidID, line.IDNumber, VelratoQaidEntryState.SavingLine, ex.GetType().Name, stopwatch.ElapsedMilliseconds)
                Return knownSaveResult
            End If
            VelratoQaidQuickGridDiagnostics.Write("SAVE_FAILED", requestID, line.QaidID, line.IDNumber, VelratoQaidEntryState.SavingLine, "SAVE_EXCEPTION", stopwatch.ElapsedMilliseconds)
            Dim failed As VelratoQaidLineSaveResult = VelratoQaidLineSaveResult.Failure("", "", "SAVE_EXCEPTION")
            If showMessage Then QaidQuickShowValidation(failed)
            Return failed
        Finally
            ' The loading indicator is always disposed. A saved status is reported only for a
            ' known save, and the entry state is completed only when this call managed it.
            loading.Dispose()
            If knownSaveResult IsNot Nothing Then SaveStatus.ReportSaved(status, "تم حفظ بند القيد")
            If manageState Then _qaidQuickState.Complete()
        End Try
    End Function

    Private Function QaidQuickConfirmItemBudget(ByVal line As VelratoQaidLineDraft) As Boolean
        ' The budget check is skipped (True) unless the project item, project and account are all
        ' set.
        If line Is Nothing OrElse line.ProjectItemID <= 0 OrElse line.ProjectID <= 0 OrElse line.TreeID <= 0 Then Return True

        Dim maTreeID As Long = If(line.ma > 0, line.TreeID, 0)
        Dim daTreeID As Long = If(line.da > 0, line.TreeID, 0)
        ' The account goes in the ma or da slot, depending on which amount is positive, and the
        ' amount is the larger of the two. For example, ma 0 and da 500 give maTreeID 0, daTreeID
        ' TreeID and an amount of 500.
        Dim amount As Decimal = Math.Max(line.ma, line.da)

        Return SilaDimensionUi.ConfirmProjectItemBudgetFor(Me, line.ProjectItemID, maTreeID, daTreeID, amount,
                                                           0D, 0, 0, line.IDNumber)
    End Function

    Private Sub QaidQuickShowValidation(ByVal result As VelratoQaidLineSaveResult)
        ' Nested messages are suppressed, and an empty message shows nothing. The flag is cleared
        ' in Finally, even if Show throws, and it also makes QaidQuickSaveLine return BUSY while
        ' the box is open.
        If _qaidQuickShowingValidation Then Return
        Dim message As String = SilaQaidSaveFeedback.MessageFor(result)
        If message = "" Then Return

        _qaidQuickShowingValidation = True
        Try
            DevExpress.XtraEditors.XtraMessageBox.Show(message, "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            _qaidQuickShowingValidation = False
        End Try
    End Sub

End Class
