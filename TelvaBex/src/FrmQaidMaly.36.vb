' Builds, saves and then confirms a single-account foreign-currency settlement draft, and keeps
' opening snapshots of legacy grid lines for later comparison. CreateSingleCurrencySettlementDraft
' computes the base-currency difference, parks both lines and a commit request in the
' _qaidSettlement fields, and then hands off to QaidCompleteSingleSettlementProposal, which can be
' entered again while those fields remain. A successful commit is held in _qaidRevaluationKnown
' until QaidAcknowledgeRevaluationPublication finds the same lines and totals on screen. Until
' then, QaidPendingSaveReloadCode reports it and blocks new work. The completion, resume and
' acknowledgement steps first check that OBJ.SQLconn still has the connection string recorded with
' the proposal or result.
Imports DevExpress.XtraEditors

Partial Public Class FrmQaidMaly

    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Finishes a parked proposal and returns True only when the saved result was already
    ''' acknowledged during presentation. The proposal fields are cleared only on success, so after
    ''' a cancelled account pick or a commit that fails with a known outcome, the same proposal
    ''' stays available.
    ''' </summary>
    Private Function QaidCompleteSingleSettlementProposal() As Boolean
        If QaidPendingSaveReloadCode() <> "" Then Return False
        ' Presenting the result replaces the header, so completion requires an empty, unsaved
        ' document.
        If OBJ.ToDec(QaidID.Text) <> 0 Then
            XtraMessageBox.Show("افتح قيداً جديداً أولاً لاستكمال مقترح التسوية دون تغيير القيد المعروض.", "رسالة")
            Return False
        End If
        ' The proposal's balances were read from the recorded database, so an ordinal match of the
        ' connection string is required.
        If Not String.Equals(_qaidSettlementSource, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then
            XtraMessageBox.Show("مقترح التسوية تابع لشركته الأصلية. عد إليها لاستكماله دون حفظ في شركة أخرى.", "رسالة")
            Return False
        End If
        Dim firstLine As VelratoQaidLineDraft = _qaidSettlementFirst
        Dim offset As VelratoQaidLineDraft = _qaidSettlementOffset
        Dim request As SilaQaidFirstLineCommitRequest = _qaidSettlementRequest
        If firstLine Is Nothing OrElse offset Is Nothing OrElse request Is Nothing Then Return False
        ' The draft builder leaves the offset account at zero, so the user picks the
        ' currency-difference account here. Because the choice is written to the stored offset, a
        ' later call skips the prompt.
        If offset.TreeID <= 0 AndAlso Not QaidSelectSettlementAccount(offset, "الـرجـاء إدخـال حســاب [ فروقات العملة ]") Then Return False
        If Not QaidEnsureSettlementProject(firstLine) OrElse Not QaidEnsureSettlementProject(offset) Then Return False
        ' The shift service reads and writes a label's text, so a throwaway LabelControl carries
        ' the request's shift ID in and the possibly changed ID back out.
        Using shiftReader As New LabelControl
            shiftReader.Text = request.ShiftID.ToString
            If Not SilaShiftService.PrepareFinancialShift(Me, shiftReader) Then Return False
            request.ShiftID = OBJ.ToDec(shiftReader.Text)
        End Using
        Dim validationContext As VelratoQaidLineValidationContext = QaidQuickValidationContext()
        validationContext.CanEdit = True
        request.ValidationContext = validationContext
        Dim result As SilaQaidBatchCommitResult = New SilaQaidFirstLineCommitService(_qaidSettlementSource).SettleCurrencyDraft(request, firstLine, offset, _qaidSettlementForeign, _qaidSettlementBase, _qaidSettlementTarget, _qaidSettlementBaseCurrency)
        If Not result.Succeeded Then
            ' An unknown outcome sets the revaluation flag, so QaidPendingSaveReloadCode and
            ' QaidResumeRevaluationIfPending refuse any repeat. The same flag picks the message
            ' shown.
            If result.ErrorCode = "COMMIT_OUTCOME_UNKNOWN" Then _qaidRevaluationUnknown = True
            QaidRecordNativeSaveFailure(result.ErrorCode)
            FrmVelratoErrorDetails.ShowFailure(If(_qaidRevaluationUnknown, "نتيجة حفظ المسودة غير مؤكدة؛ لا تكررها قبل التحقق.", "لم تُحفظ مسودة التسوية. بقي مقترح الطرفين دون اعتماد."),
                                            New InvalidOperationException(result.ErrorCode),
                                            "FrmQaidMaly.Workflow.QaidCompleteSingleSettlementProposal", Me, result.ErrorCode, "")
            Return False
        End If
        ' The result and its source are recorded before the proposal is dropped, so from here the
        ' pending code reports KNOWN_COMMIT_RELOAD.
        _qaidRevaluationKnown = result
        _qaidRevaluationSource = _qaidSettlementSource
        _qaidSettlementFirst = Nothing
        _qaidSettlementOffset = Nothing
        _qaidSettlementRequest = Nothing
        ' History logging is best effort; its failure does not affect the saved draft.
        Try
            SetUserHistory(request.DocumentType, result.QaidMalyID, "إنشاء قيد", "إنشاء مسودة تسوية حساب بالعملة الأجنبية رقم " & result.QaidMalyID.ToString)
        Catch
        End Try
        QaidPresentKnownRevaluation()
        Return _qaidRevaluationKnown Is Nothing
    End Function

    ''' <summary>
    ''' Limits the picker by SQL to accounts that are no other account's parent, so only leaf
    ''' accounts can be chosen. Results are grouped by tree type when the program setting TreeType
    ''' is 1. Returns False and leaves the line untouched when nothing is picked.
    ''' </summary>
    Private Function QaidSelectSettlementAccount(line As VelratoQaidLineDraft, title As String) As Boolean
        Using frmFind As New FrmSearchTree
            frmFind.Text = title
            frmFind.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
            frmFind.SubLedgerRole = VelratoSubLedgerPickRole.General
            frmFind.ChildOnly = False
            frmFind.SelectedTreeCostID = line.TreeCostID
            If OBJ.ToDec(ProgDr("TreeType")) = 1 Then frmFind.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
            frmFind.ShowDialog(Me)
            If frmFind.TreeID <= 0 Then Return False
            line.TreeID = frmFind.TreeID
            line.TreeName = frmFind.TreeName
            Return True
        End Using
    End Function

    ''' <summary>
    ''' Entry point for the settlement. Example: a foreign balance of 100 at rate 3.75 suggests
    ''' 375.000; with a base balance of 360 and the suggestion accepted, the first line debits 15
    ''' and the offset credits 15.
    ''' </summary>
    Private Function CreateSingleCurrencySettlementDraft() As Boolean
        ' A pending revaluation is reopened or reported instead of letting a second one be
        ' created.
        If QaidResumeRevaluationIfPending() Then Return False
        If QaidPendingSaveReloadCode() <> "" OrElse CLng(OBJ.ToDec(QaidID.Text)) <> 0 Then Return False
        ' Starts from the editors so cost centre, project and currency carry over, then clears
        ' identities and amounts.
        Dim firstLine As VelratoQaidLineDraft = QaidCaptureLegacyEditors(New VelratoQaidLineDraft)
        firstLine.IDNumber = 0
        firstLine.QaidID = 0
        firstLine.DocumentID = 0
        firstLine.QaidMalyID = 0
        firstLine.Currma = 0D
        firstLine.Currda = 0D
        firstLine.ma = 0D
        firstLine.da = 0D
        firstLine.Note = "قيـد تسويـة حساب بالعملة الأجنبيـة"
        If Not QaidSelectSettlementAccount(firstLine, "الـرجـاء إختيار الحســاب المراد تسويتـه") Then Return False
        ' An editable currency editor forces a fresh selection; when it is read-only, the currency
        ' captured from the editors stands.
        If Not CurrName.ReadOnly Then
            firstLine.CurrID = 0
            firstLine.CurrSarf = 0D
            QaidQuickSelectCurrency(firstLine)
        End If
        ' Only a foreign currency, different from SysCurrID, with a positive rate can be settled.
        If firstLine.CurrID <= 0 OrElse firstLine.CurrID = CLng(OBJ.ToDec(SysCurrID)) OrElse firstLine.CurrSarf <= 0D Then Return False
        Dim sourceConnection As String = OBJ.SQLconn.ConnectionString
        ' Sums the account's lines in that currency, excluding waiting and deleted ones; IDs are
        ' formatted invariantly for the SQL text.
        Dim balanceSql As String = "SELECT SUM(Currma-Currda) AS ForeignBalance,SUM(ma-da) AS BaseBalance FROM dbo.TblQaid WHERE TreeID=" & firstLine.TreeID.ToString(Globalization.CultureInfo.InvariantCulture) & " AND CurrID=" & firstLine.CurrID.ToString(Globalization.CultureInfo.InvariantCulture) & " AND DocumentWait<>1 AND Del<>1"
        Dim table As DataTable = OBJ.GetDataTable(balanceSql)
        If table Is Nothing OrElse table.Rows.Count <> 1 Then Return False
        Dim foreignBalance As Decimal = OBJ.ToDec(table.Rows(0)("ForeignBalance"))
        Dim baseBalance As Decimal = OBJ.ToDec(table.Rows(0)("BaseBalance"))
        ' Default target is the foreign balance at the current rate rounded to three decimals,
        ' e.g. 100 × 3.75 = 375.000.
        Dim suggestedBase As Decimal = OBJ.ToDec(foreignBalance * firstLine.CurrSarf, "n3")
        Dim targetText As Decimal? = DevExpress.XtraEditors.XtraInputBox.Show(Of Decimal)(
                "الـرجـاء إدخـال القيـمة المقابلة للرصيد [ " & foreignBalance.ToString & " " & firstLine.CurrName.Split("-"c)(0) & " ]" & Environment.NewLine &
                "بـ [ " & SysCurrName & " ]", "القيمة", suggestedBase)
        If Not targetText.HasValue OrElse targetText.ToString.Trim = "" Then Return False
        Dim targetTotal As Decimal = OBJ.ToDec(CalcQema(targetText.ToString))
        ' Target 375 against base 360 gives +15, which becomes a debit; target 350 gives -10,
        ' which becomes a credit of 10. A zero difference leaves nothing to settle.
        Dim requiredDifference As Decimal = targetTotal - baseBalance
        If requiredDifference = 0D Then Return False
        ' Only base amounts move; zero foreign amounts leave the foreign balance unchanged.
        firstLine.Currma = 0D
        firstLine.Currda = 0D
        firstLine.ma = If(requiredDifference > 0D, requiredDifference, 0D)
        firstLine.da = If(requiredDifference < 0D, -requiredDifference, 0D)
        ' The clone keeps the other dimensions but switches to the system currency at rate 1 with
        ' sides swapped, so the pair balances. TreeID zero forces the account prompt on
        ' completion.
        Dim offset As VelratoQaidLineDraft = firstLine.CloneForSqlWrite
        offset.TreeID = 0
        offset.TreeName = ""
        offset.CurrID = OBJ.ToDec(SysCurrID)
        offset.CurrSarf = 1D
        offset.CurrName = SysCurrName
        offset.Currma = firstLine.da
        offset.Currda = firstLine.ma
        offset.ma = firstLine.da
        offset.da = firstLine.ma
        _qaidSettlementFirst = firstLine
        _qaidSettlementOffset = offset
        _qaidSettlementForeign = foreignBalance
        _qaidSettlementBase = baseBalance
        _qaidSettlementTarget = targetTotal
        ' The connection captured before the balance read ties the proposal to that database.
        _qaidSettlementSource = sourceConnection
        _qaidSettlementBaseCurrency = OBJ.ToDec(SysCurrID)
        Dim firstValidationContext As VelratoQaidLineValidationContext = QaidQuickValidationContext()
        firstValidationContext.CanEdit = True
        _qaidSettlementRequest = QaidQuickBuildFirstLineRequest(firstLine, firstValidationContext)
        _qaidSettlementRequest.QaidNote = firstLine.Note
        _qaidSettlementRequest.ReservedDocumentID = 0
        _qaidSettlementRequest.SaveDate = Now.Date
        _qaidSettlementRequest.SaveTime = Now.TimeOfDay
        Return QaidCompleteSingleSettlementProposal()
    End Function

    ''' <summary>
    ''' A True return means the caller must stop. Otherwise, a saved result is reviewed in a second
    ''' FrmQaidMaly of form type 11. Its callback clears this form's result only if it is still the
    ''' same object, so a newer result is not discarded. True is returned even when that review did
    ''' not acknowledge anything.
    ''' </summary>
    Private Function QaidResumeRevaluationIfPending() As Boolean
        If _qaidRevaluationUnknown Then
            XtraMessageBox.Show("نتيجة تسوية العملات غير مؤكدة. لا تكررها؛ تحقق من القيود المحفوظة أولاً.", "رسالة")
            Return True
        End If
        If _qaidRevaluationKnown Is Nothing Then Return False
        Dim known As SilaQaidBatchCommitResult = _qaidRevaluationKnown
        If Not String.Equals(_qaidRevaluationSource, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then
            XtraMessageBox.Show("التسوية محفوظة في شركتها الأصلية. افتح الشركة نفسها لمراجعتها دون إعادة الإنشاء.", "رسالة")
            Return True
        End If
        Using frm As New FrmQaidMaly With {.FormType_Number = 11, .DocumentType_Sheet = CInt(known.PostedSheet), .SelectedQaidID = known.QaidID, .Tag = Tag}
            frm._qaidRevaluationKnown = known
            frm._qaidRevaluationSource = _qaidRevaluationSource
            frm._qaidRevaluationCompletion = Sub()
                                                 If _qaidRevaluationKnown Is known Then _qaidRevaluationKnown = Nothing
                                             End Sub
            frm.ShowDialog(Me)
        End Using
        Return True
    End Function

    ''' <summary>
    ''' The header identity is remembered before loading, so the saved document is kept even if
    ''' loading fails. A failed load returns silently and leaves the result pending. Exceptions are
    ''' logged by type name, and the user is told the saved number.
    ''' </summary>
    Private Sub QaidPresentKnownRevaluation()
        Dim result As SilaQaidBatchCommitResult = _qaidRevaluationKnown
        If result Is Nothing Then Return
        QaidRememberHeaderIdentity(result.QaidID, result.PostedSheet, result.QaidMalyID)
        Try
            QaidID.Text = result.QaidID.ToString
            QaidApplyHeaderIdentityToDisplay()
            If Not QaidTryLoadHeaderByID(result.QaidID) Then Return
            QaidApplyLoadedDocumentAccessState()
            FillGrid(-1, False)
        Catch ex As Exception
            VelratoQaidWorkflowDiagnostics.Write("REVALUATION_PUBLICATION", result.QaidID, ex.GetType().Name)
            XtraMessageBox.Show("التسوية محفوظة برقم " & result.QaidMalyID.ToString & ". أعد فتحها من زر القيود الآلية دون إنشاء أخرى.", "رسالة")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the saved result only when the displayed document proves to be exactly that commit.
    ''' Every failed check just returns and leaves it pending.
    ''' </summary>
    Private Sub QaidAcknowledgeRevaluationPublication()
        Dim expected As SilaQaidBatchCommitResult = _qaidRevaluationKnown
        If expected Is Nothing OrElse Not String.Equals(_qaidRevaluationSource, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) Then Return
        If Not _qaidHeaderIdentity.IsPersisted OrElse _qaidHeaderIdentity.QaidID <> expected.QaidID OrElse _qaidHeaderIdentity.DocumentID <> expected.QaidMalyID OrElse _qaidHeaderIdentity.DocumentType <> expected.PostedSheet Then Return
        ' The shown DocumentWait must equal the publication wait, for example 1 for an unposted
        ' draft.
        If CLng(OBJ.ToDec(QaidID.Text)) <> expected.QaidID OrElse CLng(OBJ.ToDec(DocumentWait.Text)) <> expected.PublicationWait Then Return
        Dim seen As New HashSet(Of Long)
        Dim sourceMa As Decimal = 0D
        Dim sourceDa As Decimal = 0D
        If QaidQuickGridEnabled Then
            ' In quick-grid mode, the book's line list must be the grid's actual data source.
            If _qaidQuickBook Is Nothing OrElse GridControl1.DataSource IsNot _qaidQuickBook.Lines Then Return
            For Each drft As VelratoQaidLineDraft In _qaidQuickBook.Lines
                ' Lines with IDNumber of zero or below are unsaved and skipped. A saved line from
                ' another document, or one seen twice, aborts.
                If drft.IDNumber <= 0 Then Continue For
                If drft.QaidID <> expected.QaidID OrElse drft.DocumentType <> expected.PostedSheet OrElse drft.DocumentID <> expected.QaidMalyID OrElse Not seen.Add(drft.IDNumber) Then Return
                sourceMa += drft.ma
                sourceDa += drft.da
            Next
        Else
            Dim table As DataTable = TryCast(GridControl1.DataSource, DataTable)
            ' The DataTable must be bound to the same qaid, and its load must have finished,
            ' meaning the completed version equals the current one.
            If table Is Nothing OrElse QaidGridBoundQaidID <> expected.QaidID OrElse QaidGridCompletedLoadVersion <> QaidGridLoadVersion Then Return
            For Each columnName As String In {"IDNumber", "QaidID", "DocumentType", "DocumentID", "ma", "da"}
                If Not table.Columns.Contains(columnName) Then Return
            Next
            For Each row As DataRow In table.Rows
                Dim lineID As Long = OBJ.ToDec(row("IDNumber"))
                If lineID <= 0 Then Continue For
                If CLng(OBJ.ToDec(row("QaidID"))) <> expected.QaidID OrElse CLng(OBJ.ToDec(row("DocumentType"))) <> expected.PostedSheet OrElse CLng(OBJ.ToDec(row("DocumentID"))) <> expected.QaidMalyID OrElse Not seen.Add(lineID) Then Return
                sourceMa += CDec(OBJ.ToDec(row("ma")))
                sourceDa += CDec(OBJ.ToDec(row("da")))
            Next
        End If
        If expected.RowsWitness Is Nothing Then Return
        Dim witnessIDs As New HashSet(Of Long)
        Dim witnessMa As Decimal = 0D
        Dim witnessDa As Decimal = 0D
        For Each row As DataRow In expected.RowsWitness.Rows
            ' The witness rows from the commit result are summed the same way; a repeated ID
            ' aborts.
            If Not witnessIDs.Add(Convert.ToInt64(row("IDNumber"))) Then Return
            witnessMa += Convert.ToDecimal(row("ma"))
            witnessDa += Convert.ToDecimal(row("da"))
        Next
        ' Requires the same count, the same ID set and exactly equal sums. Footer totals are
        ' compared with the witness rounded to three places, e.g. 15.0004 becomes 15.000.
        If seen.Count <> expected.LineCount OrElse Not seen.SetEquals(witnessIDs) OrElse sourceMa <> witnessMa OrElse sourceDa <> witnessDa OrElse CDec(OBJ.ToDec(SumMa.Text)) <> CDec(OBJ.ToDec(witnessMa.ToString("n3"))) OrElse CDec(OBJ.ToDec(SumDa.Text)) <> CDec(OBJ.ToDec(witnessDa.ToString("n3"))) Then Return
        ' Cleared before the callback and messages, so nothing appears pending if they re-enter.
        _qaidRevaluationKnown = Nothing
        is_Dirty = False
        Try
            ' Callback errors are swallowed so acknowledgement still completes.
            If _qaidRevaluationCompletion IsNot Nothing Then _qaidRevaluationCompletion.Invoke()
        Catch
        End Try
        ' A non-empty PublicationNote wins; otherwise the wait flag chooses the draft or posted
        ' wording. No message is shown while BarQaidTaswya is set.
        If Not BarQaidTaswya Then XtraMessageBox.Show(If(Not String.IsNullOrEmpty(expected.PublicationNote), expected.PublicationNote, If(expected.PublicationWait = 1, "تم حفظ مسودة تسوية الحساب بطرفيها دون ترحيل.", "تم إنشاء وترحيل قيد تسوية تقييم العملات الأجنبية بنجاح")), "رسالة")
        QaidCashSettlementAfterPublication()
    End Sub

    ''' <summary>
    ''' Revaluation state is checked before the generic save flags. An empty string means nothing is
    ''' pending, and callers test for it with &lt;&gt; "".
    ''' </summary>
    Private Function QaidPendingSaveReloadCode() As String
        If _qaidRevaluationKnown IsNot Nothing Then Return "KNOWN_COMMIT_RELOAD"
        If _qaidRevaluationUnknown Then Return "COMMIT_OUTCOME_UNKNOWN"
        If _qaidKnownSaveNeedsReload Then Return "KNOWN_COMMIT_RELOAD"
        If _qaidUnknownSaveNeedsReload Then Return "COMMIT_OUTCOME_UNKNOWN"
        Return ""
    End Function

    ''' <summary>
    ''' Only the unknown-outcome code is recorded; any other code changes no state here.
    ''' </summary>
    Private Sub QaidRecordNativeSaveFailure(code As String)
        If code = "COMMIT_OUTCOME_UNKNOWN" Then
            _qaidUnknownSaveNeedsReload = True
            SaveStatus.ReportSaveUnknown(SaveStatus.BeginOperation())
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the cache of opening snapshots keyed by line ID. It is cleared on full replacement
    ''' or a changed connection, so snapshots from different databases never mix, and the source is
    ''' updated even when the table is Nothing. Only rows with a positive ID on the displayed qaid
    ''' are kept. Rows that fail conversion are skipped, and a repeated ID keeps the last row.
    ''' </summary>
    Private Sub QaidRememberLegacyLoadedRows(table As DataTable, replaceAll As Boolean)
        Dim source As String = OBJ.SQLconn.ConnectionString
        If replaceAll OrElse Not String.Equals(source, _qaidLegacyOpeningSource, StringComparison.Ordinal) Then _qaidLegacyOpenings.Clear()
        _qaidLegacyOpeningSource = source
        If table Is Nothing Then Return
        For Each row As DataRow In table.Rows
            Try
                Dim drft As VelratoQaidLineDraft = SilaQaidLineSqlWriter.FromLoadedRow(row)
                If drft.IDNumber > 0 AndAlso drft.QaidID = CLng(OBJ.ToDec(QaidID.Text)) Then _qaidLegacyOpenings(drft.IDNumber) = drft
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Opens its own connection and reads without a transaction, keyed by the displayed QaidID.
    ''' </summary>
    Private Function QaidReadLegacyLineOpening(lineID As Long) As VelratoQaidLineDraft
        Using SqlConnection1 As New SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString)
            SqlConnection1.Open()
            Return SilaQaidLineSqlWriter.ReadPersistedLine(SqlConnection1, Nothing, OBJ.ToDec(QaidID.Text), lineID)
        End Using
    End Function

    ''' <summary>
    ''' Drops the line's snapshot first, so any failure leaves no stale snapshot. The stored line is
    ''' read before and after the editors load, and the snapshot is kept only when both reads agree.
    ''' Returns an empty string on success, otherwise a message.
    ''' </summary>
    Private Function QaidLoadLegacyLineEditors(query As String, lineID As Long) As String
        _qaidLegacyOpenings.Remove(lineID)
        Try
            Dim opening As VelratoQaidLineDraft = QaidReadLegacyLineOpening(lineID)
            If opening Is Nothing Then Return "لم يعد البند تابعاً للقيد المفتوح. أعد تحميل القيد."
            Dim rowError As String = OBJ.GetDataRowByQuery(query, GroupQaidRow)
            If Not String.IsNullOrWhiteSpace(rowError) Then Return rowError
            Dim confirmed As VelratoQaidLineDraft = QaidReadLegacyLineOpening(lineID)
            ' A difference between the two reads means the editors may show a state that was never
            ' stored as a whole.
            If Not opening.OpeningMatches(confirmed) Then Return "تغير البند أثناء فتحه. بقيت البيانات ظاهرة؛ أعد تحميله قبل الحفظ."
            _qaidLegacyOpeningSource = OBJ.SQLconn.ConnectionString
            _qaidLegacyOpenings(lineID) = opening
            Return ""
        Catch
            Return "تعذر تثبيت لقطة البند. بقيت البيانات ظاهرة دون حفظ."
        End Try
    End Function

    ''' <summary>
    ''' Overlays the current editor values on a clone of the opening snapshot and returns Nothing
    ''' for a Nothing opening.
    ''' </summary>
    Friend Function QaidCaptureLegacyEditors(opening As VelratoQaidLineDraft) As VelratoQaidLineDraft
        If opening Is Nothing Then Return Nothing
        Dim drft As VelratoQaidLineDraft = opening.CloneForSqlWrite
        drft.TreeID = OBJ.ToDec(TreeID.Text)
        drft.TreeName = TreeName.Text
        QaidEditorApplyPendingParty(drft)
        drft.TreeCostID = OBJ.ToDec(TreeCostID.Text)
        drft.TreeCostName = TreeCostName.Text
        drft.ProjectID = SilaDimensionTags.ToId(QaidProjectID.Text)
        drft.ProjectName = QaidProjectName.Text
        ' A project item is kept only with a positive project; otherwise it is forced to zero.
        drft.ProjectItemID = If(drft.ProjectID > 0, SilaDimensionTags.ToId(QaidProjectItemID.Text), 0L)
        drft.GarmetraAmalID = OBJ.ToDec(GarmetraAmalID.Text)
        drft.GarmetraAmalName = GarmetraAmalName.Text
        drft.GarmetraAmalHarakaType = GarmetraAmalHarakaType.SelectedIndex
        drft.Currma = OBJ.ToDec(Currma.Text)
        drft.Currda = OBJ.ToDec(Currda.Text)
        drft.ma = OBJ.ToDec(ma.Text)
        drft.da = OBJ.ToDec(da.Text)
        drft.CurrID = OBJ.ToDec(CurrID.Text)
        drft.CurrName = CurrName.Text
        drft.CurrSarf = OBJ.ToDec(CurrSarf.Text)
        drft.Note = Note.Text.Trim
        Return drft
    End Function

End Class
