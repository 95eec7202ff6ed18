' Finishes saving proposals that were prepared earlier on the journal-entry form: an
' opening-balance draft and a new cash or card settlement. It can also resume or drop a held
' single-account settlement proposal. Each proposal is kept in form fields along with the
' connection string it was built against, and saving is refused when the current connection
' differs. Before the commit service is called, every line passes project and budget confirmation,
' and the header receives a financial shift and an edit-enabled validation context. On failure the
' proposal stays held, and a COMMIT_OUTCOME_UNKNOWN result sets a flag that switches the messages
' to a do-not-repeat warning. On success the result and its source are stored, the proposal is
' cleared, user history is logged, and the saved result is presented.
Imports System.Data.OleDb
Imports System.Globalization
Imports DevExpress.XtraEditors

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' يكمل حفظ مقترح القيد الافتتاحي المحضر.
    ''' </summary>
    Private Sub QaidCompleteOpeningDraft()
        ' All three draft parts must be present, and no earlier save may still be pending or
        ' unresolved. Otherwise the method returns silently and leaves the draft untouched.
        If _qaidOpeningSnapshot Is Nothing OrElse _qaidOpeningRequest Is Nothing OrElse _qaidOpeningLines Is Nothing OrElse QaidPendingSaveReloadCode() <> "" Then Exit Sub
        ' The draft belongs to the company connection it was captured from. It is completed only
        ' on an empty, unsaved form (QaidID 0, no grid rows), so the entry currently on screen is
        ' never overwritten.
        If Not String.Equals(_qaidOpeningSource, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) OrElse CLng(OBJ.ToDec(QaidID.Text)) <> 0 OrElse GridView1.RowCount > 0 Then
            XtraMessageBox.Show("افتح قيداً جديداً في الشركة الأصلية لاستكمال المقترح دون تغيير القيد المعروض.", "رسالة")
            Exit Sub
        End If

        ' Lines are processed in order. An exit partway through keeps the draft fields, so a later
        ' call starts over and skips lines whose rate is already positive.
        For Each line As VelratoQaidLineDraft In _qaidOpeningLines
            ' A rate of zero or below means the line still needs an exchange rate from the user.
            If line.CurrSarf <= 0 Then
                ' The name falls back to the numeric currency ID. If the snapshot's Currency table
                ' has several matching rows, the last match wins.
                Dim CurrName As String = line.CurrID.ToString
                For Each rowCurrency As DataRow In _qaidOpeningSnapshot.Tables("Currency").Rows
                    If CLng(OBJ.ToDec(rowCurrency("CurrID"))) = line.CurrID Then CurrName = Convert.ToString(rowCurrency("CurrName"))
                Next
                ' The dialog returns a decimal, so a rate typed here may have a fractional part.
                ' Nothing means the user cancelled. Leaving here keeps the draft, and rates
                ' already entered on earlier lines stay on those lines.
                Dim CurrSarfDialog As Decimal? = XtraInputBox.Show("الرجاء إدخال سعر الصرف لـ [ " & CurrName & " ] للمتابعة...", "سعر الصرف", 0D)
                ' The value goes through CalcQema before conversion, so what was typed is
                ' evaluated rather than taken as a plain number.
                If CurrSarfDialog Is Nothing OrElse CurrSarfDialog.ToString.Trim = "" Then Exit Sub
                line.CurrSarf = OBJ.ToDec(CalcQema(CurrSarfDialog.ToString))
                ' An input that evaluates to zero or a negative number also stops the run without
                ' saving.
                If line.CurrSarf <= 0 Then Exit Sub
            End If
            ' Base-currency amounts are the foreign amounts times the rate. For example, Currma
            ' 100 at rate 3.75 gives ma 375. They must be set before the project check, which uses
            ' ma and da for the budget test.
            line.ma = line.Currma * line.CurrSarf
            line.da = line.Currda * line.CurrSarf
            If Not QaidEnsureSettlementProject(line) Then Exit Sub
        Next

        ' PrepareFinancialShift works on a control, so a temporary label carries the shift ID in
        ' and the possibly changed ID back out.
        Using currentShift As New LabelControl()
            currentShift.Text = _qaidOpeningRequest.ShiftID.ToString
            If Not SilaShiftService.PrepareFinancialShift(Me, currentShift) Then Exit Sub
            _qaidOpeningRequest.ShiftID = OBJ.ToDec(currentShift.Text)
        End Using
        Dim Context = QaidQuickValidationContext()
        Context.CanEdit = True
        _qaidOpeningRequest.ValidationContext = Context
        ' The service is built on the draft's own connection string, not the current one, although
        ' the check above has already made sure the two match.
        Dim result = New SilaQaidFirstLineCommitService(_qaidOpeningSource).SaveOpeningDraft(_qaidOpeningRequest, _qaidOpeningSnapshot, _qaidOpeningCurrencyMode, _qaidOpeningDefaultCurrency, _qaidOpeningDefaultCost, _qaidOpeningLines)
        If Not result.Succeeded Then
            ' The outcome is unknown, not a known failure. The flag makes this and later messages
            ' warn against saving again before the stored entries are checked.
            If result.ErrorCode = "COMMIT_OUTCOME_UNKNOWN" Then
                _qaidRevaluationUnknown = True
            End If
            QaidRecordNativeSaveFailure(result.ErrorCode)
            FrmVelratoErrorDetails.ShowFailure(If(_qaidRevaluationUnknown, "نتيجة حفظ القيد الافتتاحي غير مؤكدة؛ لا تكرر الحفظ قبل التحقق.", "لم يُحفظ القيد الافتتاحي. بقي مقترحه لاستكماله أو إلغائه صراحة."), New InvalidOperationException(result.ErrorCode), "FrmQaidMaly.Workflow.QaidCompleteOpeningDraft", Me, result.ErrorCode, "")
            Exit Sub
        End If
        ' The result and its source are recorded before the draft fields are cleared, so
        ' QaidPresentKnownRevaluation has something to show.
        _qaidRevaluationKnown = result
        _qaidRevaluationSource = _qaidOpeningSource
        _qaidOpeningSnapshot = Nothing
        _qaidOpeningLines = Nothing
        _qaidOpeningRequest = Nothing
        ' History logging is best effort. Any exception is swallowed so the entry that was already
        ' saved is still presented.
        Try
            SetUserHistory(result.PostedSheet, result.QaidMalyID, "جلب أرصدة أول المدة", "حفظ القيد الافتتاحي رقم " & result.QaidMalyID.ToString)
        Catch
        End Try
        QaidPresentKnownRevaluation()
    End Sub

    ''' <summary>
    ''' Drops any held cash-settlement proposal. It returns False whether or not one existed, so
    ''' callers never treat it as resumed.
    ''' </summary>
    Private Function QaidResumeCashSettlementProposal() As Boolean
        If _qaidCashSettlement Is Nothing Then Return False
        _qaidCashSettlement = Nothing
        Return False
    End Function

    Private Sub QaidCashSettlementAfterPublication()
    End Sub

    ''' <summary>
    ''' يتحقق من أن الشاشة تعرض تسوية جديدة لم تُحفظ بعد.
    ''' </summary>
    Private Function QaidNewCashSettlementIdentity() As Boolean
        ' True only in settlement mode, for a header not yet persisted, with QaidID and IDNumber
        ' at 0. QaidMalyID may be zero or positive, so a reserved document number does not block a
        ' new settlement.
        Return BarQaidTaswya AndAlso
            Not _qaidHeaderIdentity.IsPersisted AndAlso
            CLng(OBJ.ToDec(QaidID.Text)) = 0 AndAlso
            CLng(OBJ.ToDec(QaidMalyID.Text)) >= 0 AndAlso
            CLng(OBJ.ToDec(IDNumber.Text)) = 0
    End Function

    ''' <summary>
    ''' يترجم رمز فشل التسوية إلى سبب عربي بسيط دون كشف تفاصيل فنية للمستخدم.
    ''' </summary>
    Private Function QaidCashSettlementFailureReason(code As String) As String
        ' An empty return means no reason is known, and the caller then appends nothing to its
        ' message.
        Select Case code
            Case "PERMISSION_DENIED", "CASH_SETTLEMENT_AUTHORITY_CHANGED"
                Return "لا يملك المستخدم حق تسوية هذه الخزينة."
            Case "CASH_SETTLEMENT_STALE", "CASH_SETTLEMENT_CHANGED_BEFORE_COMMIT"
                Return "جهاز آخر يحفظ على الخزينة نفسها الآن؛ أعد المحاولة."
            Case "CASH_SETTLEMENT_PROPOSAL", "CASH_SETTLEMENT_SOURCE"
                Return "تغير رصيد الخزينة أثناء الحفظ؛ أعد المحاولة."
            Case "CASH_SETTLEMENT_SOURCE_SCOPE"
                Return "تعذر التحقق من حركات الخزينة؛ أعد المحاولة."
            Case "CASH_SETTLEMENT_SEQUENCE", "NUMBER_ALLOCATOR_UNAVAILABLE"
                Return "النظام مشغول الآن بحفظ من جهاز آخر؛ أعد المحاولة بعد لحظات."
            Case "CURRENCY_STORAGE_BALANCE"
                Return "فرق تقريب صغير في العملة؛ أعد المحاولة."
            Case Else
                ' Account codes carry the tree ID after the last "_T". For example, a code ending
                ' "_T42" gives "42", which is looked up to show the account number, or shown as is
                ' if TreeNum is blank. Without "_T" the slice starts at index 1, the text fails to
                ' parse, and the result is empty.
                If code IsNot Nothing AndAlso code.StartsWith("CASH_SETTLEMENT_ACCOUNT_L", StringComparison.Ordinal) Then
                    Dim treeText = code.Substring(code.LastIndexOf("_T", StringComparison.Ordinal) + 2)
                    Dim treeId As Long
                    If Long.TryParse(treeText, treeId) Then
                        Dim treeNum = Convert.ToString(OBJ.GetValue("SELECT TreeNum FROM TblTree WHERE TreeID=" & treeId.ToString(CultureInfo.InvariantCulture), "TreeNum"))
                        Return "الحساب رقم " & If(String.IsNullOrWhiteSpace(treeNum), treeText, treeNum) & " موقوف أو محذوف."
                    End If
                End If
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' يحفظ تسوية جديدة من حساب ظاهر واحد: زيادة أو عجز دائمًا بطرفي خزينة ومقابل.
    ''' </summary>
    Private Function QaidCommitNewCashSettlement(originalNote As String) As Boolean
        ' A pending revaluation proposal takes priority. If one is being resumed, this settlement
        ' is not started.
        If QaidResumeRevaluationIfPending() Then Return False
        ' An empty code means no earlier save is outstanding. An unknown outcome and a save still
        ' in progress each block a new settlement, with different advice to the user.
        Select Case QaidPendingSaveReloadCode()
            Case ""
            Case "COMMIT_OUTCOME_UNKNOWN"
                XtraMessageBox.Show("نتيجة الحفظ السابق غير مؤكدة؛ لا تكرر التسوية قبل التحقق من القيود المحفوظة.", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Case Else
                XtraMessageBox.Show("التسوية السابقة ما زالت تُحفظ؛ انتظر لحظة ثم أعد المحاولة.", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return False
        End Select
        If Not QaidNewCashSettlementIdentity() Then XtraMessageBox.Show("هذه الشاشة تعرض تسوية محفوظة؛ افتح تسوية جديدة ثم احفظ.", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Information) : Return False
        If BarQaidTaswya_Type <> "QaidTaswyaKhazena" AndAlso BarQaidTaswya_Type <> "QaidTaswyaCard" Then XtraMessageBox.Show("نوع التسوية غير معروف؛ افتح التسوية من زر «تسوية خزينة» أو «تسوية بطاقة».", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Return False
        Dim sourceKey As String = OBJ.SQLconn.ConnectionString
        ' A proposal is built only once. A held proposal from an earlier failed attempt is reused
        ' as is, without reading the editors again.
        If _qaidCashSettlement Is Nothing Then
            ' Missing currency defaults to the system currency at rate 1. The system currency with
            ' a non-positive rate is also reset to 1. Any other currency needs a rate the user
            ' entered.
            If CLng(OBJ.ToDec(CurrID.Text)) <= 0 Then CurrID.Text = SysCurrID : CurrSarf.Text = OBJ.ToDec(1, "n4") : CurrName.Text = SysCurrName & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
            If CLng(OBJ.ToDec(CurrID.Text)) = CLng(OBJ.ToDec(SysCurrID)) AndAlso OBJ.ToDec(CurrSarf.Text) <= 0 Then CurrSarf.Text = OBJ.ToDec(1, "n4") : CurrName.Text = SysCurrName & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
            If OBJ.ToDec(CurrSarf.Text) <= 0 Then
                XtraMessageBox.Show("حدد سعر الصرف قبل حفظ التسوية.", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                If CurrSarf.Visible Then CurrSarf.Select()
                Return False
            End If
            Dim first = QaidCaptureLegacyEditors(New VelratoQaidLineDraft() With {.DocumentWait = 1, .Del = 0})
            ' If the chosen account differs from the one whose balance was loaded, the balance is
            ' reread and the user must review and save again, so the amount is never taken from a
            ' stale balance.
            If first.TreeID <> TreeID_QaidTaswya Then
                If first.TreeID > 0 Then
                    TreeID_QaidTaswya = first.TreeID
                    RefreshQaidTaswyaMelsavel(TreeName.Text)
                    XtraMessageBox.Show("تغيّر حساب التسوية فأُعيدت قراءة رصيده؛ راجع المبلغ ثم اضغط «حفظ التسوية» مرة أخرى.", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    XtraMessageBox.Show("اختر حساب التسوية أولاً.", "رسالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : TreeName.Select()
                End If
                Return False
            End If
            Dim Context = QaidQuickValidationContext()
            Context.CanEdit = True
            Dim header = QaidQuickBuildFirstLineRequest(first, Context)
            header.ReservedDocumentID = OBJ.ToDec(QaidMalyID.Text)
            header.SaveTime = TimeSpan.Parse(GetQaidTaswyaSaveTimeText(), CultureInfo.InvariantCulture)
            Dim until As DateTime? = Nothing
            ' Adding one tick makes the bound exclusive just past the chosen moment, so movements
            ' stamped exactly at that time are still included.
            If IsQaidTaswyaDateMode() Then until = GetQaidTaswyaDateTime.AddTicks(1)
            Dim proposal As New SilaCashSettlementProposal() With {.Header = header, .First = first, .Card = BarQaidTaswya_Type = "QaidTaswyaCard", .CashAccount = TreeID_QaidTaswya, .IncomeAccount = OBJ.ToDec(TreeID_Erad.Text), .BaseCurrency = OBJ.ToDec(SysCurrID), .Remaining = OBJ.ToDec(KhazenaMelsavelAlbaky.Text), .ExpectedBalance = OBJ.ToDec(UserKhazenaMelsavel.Text), .UntilExclusive = until, .OriginalNote = If(originalNote, "")}
            Try
                ' Source movements are captured from the same connection whose key is stored with
                ' the proposal.
                proposal.Sources = New SilaQaidFirstLineCommitService(sourceKey).CaptureCashSettlementSources(proposal.CashAccount, proposal.IncomeAccount, until)
                If proposal.Sources Is Nothing OrElse Not proposal.Sources.Tables.Contains("Accounts") Then Throw New InvalidOperationException("SETTLEMENT_ACCOUNT_SNAPSHOT_MISSING")
                Dim accounts = proposal.Sources.Tables("Accounts").Select("TreeID=" & proposal.CashAccount.ToString(CultureInfo.InvariantCulture))
                ' Exactly one snapshot row must match the cash account. Its name is used in the
                ' over and short notes below.
                If accounts.Length <> 1 Then Throw New InvalidOperationException("SETTLEMENT_ACCOUNT_MISSING")
                proposal.OverNote = "زيادة في إيراد " & CStr(accounts(0)("TreeName")) & " يوم " & DocumentDate.EditValue
                proposal.ShortNote = "عجز في إيراد " & CStr(accounts(0)("TreeName")) & " يوم " & DocumentDate.EditValue
                ' In date mode the retro note replaces the document date in both notes.
                If IsQaidTaswyaDateMode() Then
                    proposal.OverNote = "زيادة في إيراد " & CStr(accounts(0)("TreeName")) & " - " & GetQaidTaswyaRetroNote()
                    proposal.ShortNote = "عجز في إيراد " & CStr(accounts(0)("TreeName")) & " - " & GetQaidTaswyaRetroNote()
                End If
                proposal.Lines = SilaQaidFirstLineCommitService.BuildCashSettlementLines(proposal)
                ' Nothing from the line builder is reported as a balance change. The proposal is
                ' not stored, so the next attempt rebuilds it.
                If proposal.Lines Is Nothing Then Throw New InvalidOperationException("SETTLEMENT_BALANCE_CHANGED")
                _qaidCashSettlement = proposal
                _qaidCashSettlementSource = sourceKey
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailure("لم تُحفظ التسوية. راجع إعدادات حساب الخزينة والإيراد ثم أعد المحاولة.", ex, "settlement.prepare", Me, "", "")
                Return False
            End Try
        End If
        ' A held proposal can be saved only on the company connection it was built on.
        If Not String.Equals(_qaidCashSettlementSource, sourceKey, StringComparison.Ordinal) Then XtraMessageBox.Show("مقترح التسوية تابع لشركته الأصلية. عد إليها لاستكماله أو ألغ المقترح صراحة.", "رسالة") : Return False
        Dim proposalToSave = _qaidCashSettlement
        For Each line In proposalToSave.Lines
            If Not QaidEnsureSettlementProject(line) Then Return False
        Next
        Using currentShift As New LabelControl()
            currentShift.Text = proposalToSave.Header.ShiftID.ToString
            If Not SilaShiftService.PrepareFinancialShift(Me, currentShift) Then Return False
            proposalToSave.Header.ShiftID = OBJ.ToDec(currentShift.Text)
        End Using
        Dim quickContext = QaidQuickValidationContext()
        quickContext.CanEdit = True
        proposalToSave.Header.ValidationContext = quickContext
        ' The proposal is checked again against current data right before saving. A non-empty code
        ' aborts and keeps the proposal.
        Dim settlementRefresh = New SilaQaidFirstLineCommitService(sourceKey).RefreshCashSettlementProposal(proposalToSave)
        If settlementRefresh <> "" Then
            FrmVelratoErrorDetails.ShowFailure("لم تُحفظ التسوية. راجع إعدادات حساب الخزينة والإيراد ثم أعد المحاولة.", New InvalidOperationException(settlementRefresh), "settlement.prepare", Me, settlementRefresh, "")
            Return False
        End If
        Dim result = New SilaQaidFirstLineCommitService(sourceKey).SaveCashSettlement(proposalToSave)
        If Not result.Succeeded Then
            If result.ErrorCode = "COMMIT_OUTCOME_UNKNOWN" Then _qaidRevaluationUnknown = True
            Dim failureMessage = If(_qaidRevaluationUnknown, "نتيجة حفظ التسوية غير مؤكدة؛ لا تكررها قبل التحقق.", "لم تُحفظ التسوية.")
            Dim reason = QaidCashSettlementFailureReason(result.ErrorCode)
            If reason <> "" Then failureMessage &= ControlChars.NewLine & "السبب: " & reason
            ' Error icon for an unknown outcome, any code matching SQL_*, or
            ' CASH_SETTLEMENT_EXCEPTION. Other failures show as warnings.
            Dim failureIcon As MessageBoxIcon = If(_qaidRevaluationUnknown OrElse result.ErrorCode Like "SQL_*" OrElse result.ErrorCode = "CASH_SETTLEMENT_EXCEPTION", MessageBoxIcon.Error, MessageBoxIcon.Warning)
            QaidRecordNativeSaveFailure(result.ErrorCode)
            ' A Nothing error code still yields a named exception through the fallback text.
            FrmVelratoErrorDetails.ShowFailureWithSeverity(failureMessage, New InvalidOperationException(If(result.ErrorCode, "SETTLEMENT_SAVE_FAILED")), "settlement.save", Me, result.ErrorCode, failureIcon, result.CapturedReference)
            Return False
        End If
        _qaidRevaluationKnown = result
        _qaidRevaluationSource = sourceKey
        ' The proposal is cleared only after a confirmed save. On every failure path above it
        ' stays held for a retry.
        _qaidCashSettlement = Nothing
        Try
            SetUserHistory(proposalToSave.Header.DocumentType, result.QaidMalyID, "إنشاء قيد", "إنشاء قيد تسوية حساب رقم " & result.QaidMalyID.ToString)
        Catch
        End Try
        QaidPresentKnownRevaluation()
        Return True
    End Function

    ''' <summary>
    ''' Temporary editors let the shared dimension helpers, which work on controls, read and update
    ''' the line's project fields. Name editing follows the form's own project-name editor.
    ''' </summary>
    Private Function QaidEnsureSettlementProject(line As VelratoQaidLineDraft) As Boolean
        Using projectId As New TextEdit(), projectName As New TextEdit(), itemId As New TextEdit()
            projectId.Text = line.ProjectID.ToString
            projectName.Text = line.ProjectName
            itemId.Text = line.ProjectItemID.ToString
            projectName.Enabled = QaidProjectName.Enabled
            ' False means a required project was not supplied for the account. The line is left
            ' unchanged.
            If Not SilaDimensionUi.EnsureRequiredProjectFor(line.TreeID, projectId, projectName, itemId) Then Return False
            line.ProjectID = SilaDimensionTags.ToId(projectId.Text)
            line.ProjectName = projectName.Text
            ' The item ID is kept only when a positive project ID was chosen.
            line.ProjectItemID = If(line.ProjectID > 0, SilaDimensionTags.ToId(itemId.Text), 0)
        End Using
        ' The line's account is passed as the debit side when ma is positive and as the credit
        ' side when da is positive, with the larger amount. For example, ma 375 and da 0 pass
        ' TreeID as debit, 0 as credit, and 375 as the amount.
        Return SilaDimensionUi.ConfirmProjectItemBudgetFor(Me, line.ProjectItemID, If(line.ma > 0, line.TreeID, 0L), If(line.da > 0, line.TreeID, 0L), Math.Max(line.ma, line.da), 0D, 0L, 0L, 0L)
    End Function

    Private Function QaidResumeSingleSettlementProposal() As Boolean
        ' The prompt appears only when all three parts of a single-account settlement proposal are
        ' held.
        If _qaidSettlementFirst Is Nothing OrElse _qaidSettlementOffset Is Nothing OrElse _qaidSettlementRequest Is Nothing Then Return False
        Dim answer = XtraMessageBox.Show("يوجد مقترح تسوية حساب لم يُحفظ. هل تريد استكماله؟ اختر لا لإلغائه وبدء اختيار جديد.", "رسالة", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
        ' Cancel returns True, so the caller stops and the proposal is kept. No clears it and
        ' returns False, so the caller starts a fresh selection. Yes completes it and returns
        ' True.
        If answer = DialogResult.Cancel Then Return True
        If answer = DialogResult.No Then _qaidSettlementFirst = Nothing : _qaidSettlementOffset = Nothing : _qaidSettlementRequest = Nothing : Return False
        QaidCompleteSingleSettlementProposal()
        Return True
    End Function

End Class
