' Runs a quick save path for a new receipt on this form. CanUseFastSave decides whether the
' current field values qualify. StartFastSave then stamps the audit and default fields and raises
' the classification level from any linked invoice or work order through RaiseLevelToSource. It
' packs the form into a VelratoReceiptFastSaveRequest and hands VelratoReceiptFastSave.Commit to
' the shared FastSaveGate. The gate passes the result to CompleteFastSave, which writes the new
' IDs back into the form, reports the save and records user history. All members share the gate,
' the pending party selections and _receiptFastSaveStatusOperation.
Partial Public Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

#Region " Public Declarations "

    ' General

#End Region

    ''' <summary>
    ''' The gate is created on first use and bound to this form and BtnSave, so every later call
    ''' reuses the same instance.
    ''' </summary>
    Private ReadOnly Property FastSaveGate() As SilaFastSaveGate
        Get
            If _fastSaveGate Is Nothing Then
                _fastSaveGate = New SilaFastSaveGate(Me, BtnSave)
            End If
            Return _fastSaveGate
        End Get
    End Property

    ''' <summary>
    ''' Passes the action to the gate and returns whatever Boolean the gate's Defer reports.
    ''' </summary>
    Private Function DeferWhileFastSaving(action As System.Action) As Boolean
        Return FastSaveGate.Defer(action)
    End Function

    ''' <summary>
    ''' Each check returns False at the first failing condition, so True means all conditions held.
    ''' </summary>
    Private Function CanUseFastSave() As Boolean
        ' Only a receipt without an ID, meaning one not yet saved, can take this path.
        If OBJ.ToDec(EsalID.Text) <> 0 Then Return False

        If VelratoReceiptFastSave.Enabled(ProgDr) = False Then Return False

        ' Only form types 8, 9 and 12 are accepted.
        If FormType_Number <> 8 AndAlso FormType_Number <> 9 AndAlso FormType_Number <> 12 Then Return False
        If Sheet_ChEsalSarfDriver <> 0 Then Return False
        If TempFatoraID <> 0 Then Return False
        If OBJ.ToDec(GarmetraAmalID.Text) <> 0 Then Return False

        Dim projectCurr = OBJ.ToDec(CurrID.Text)
        ' A currency of zero counts as unset and is later replaced by the system currency. Any
        ' other currency must equal SysCurrID.
        If projectCurr <> 0 AndAlso projectCurr <> OBJ.ToDec(SysCurrID) Then Return False
        If OBJ.ToDec(ProgDr("SystemEdit_Resturant")) = 1 AndAlso MinimizeBox = False Then Return False
        If IsNothing(TreeDr) Then Return False

        ' A nonzero discount needs the matching discount account in TreeDr to be positive:
        ' TreeID_AlKhasmAlMasmoh for types 8 and 12, and TreeID_AlKhasmAlMoktasab for type 9.
        If OBJ.ToDec(CurrEsalAlkhasm.Text) <> 0 AndAlso
            (FormType_Number = 8 OrElse FormType_Number = 12) AndAlso
            OBJ.ToDec(TreeDr("TreeID_AlKhasmAlMasmoh")) <= 0 Then Return False
        If OBJ.ToDec(CurrEsalAlkhasm.Text) <> 0 AndAlso
            FormType_Number = 9 AndAlso
            OBJ.ToDec(TreeDr("TreeID_AlKhasmAlMoktasab")) <= 0 Then Return False

        If Not VelratoReceiptFastSave.IsSafeNumberTable(Convert.ToString(TblEsalNo)) Then Return False
        ' Each side needs either a positive tree ID or a pending party selection. The request
        ' later forwards the pending party when the ID is zero.
        If OBJ.ToDec(TreeID_ma.Text) <= 0 AndAlso _pendingPartyMa Is Nothing Then Return False
        If OBJ.ToDec(TreeID_da.Text) <= 0 AndAlso _pendingPartyDa Is Nothing Then Return False

        Return True
    End Function

    Private Function StartFastSave() As Boolean
        Dim esalRow As DataRow = Nothing
        Dim qaidNoRow As DataRow = Nothing
        Dim request As VelratoReceiptFastSaveRequest

        ' The Temp values are copied into the fields first because RaiseLevelToSource reads
        ' FatoraID, FatoraType and FatoraMasrofID from the text boxes.
        FatoraID.Text = OBJ.ToDec(TempFatoraID)
        FatoraType.Text = OBJ.ToDec(TempFatoraType)
        FatoraMasrofID.Text = OBJ.ToDec(TempFatoraMasrofID)
        Try
            RaiseLevelToSource()
        Catch ex As Exception
            ' Both failure branches leave the base exception message in _fastSaveFallbackReason
            ' and return False before anything is committed.
            _fastSaveFallbackReason = ex.GetBaseException.Message
            Return False
        End Try
        ItemID.Text = OBJ.ToDec(TempItemID)
        SaveUser.Text = User
        SaveDate.Text = Format(Now, SysDateFormat)
        SaveTime.Text = Format(Now, "HH:mm:ss")
        DocumentType.Text = DocumentType_Sheet

        ' An unset currency defaults to the system currency with rate 1, which matches the
        ' currency check in CanUseFastSave.
        If OBJ.ToDec(CurrID.Text) = 0 Then
            CurrID.Text = SysCurrID
            CurrSarf.Text = 1
        End If

        Del.Text = 0
        DocumentWait.Text = 0

        Try
            ' TryNewRows returning False is recorded as a distinct reason rather than treated as
            ' an exception.
            If Not VelratoReceiptFastSave.TryNewRows(OBJ.SQLconn.ConnectionString, Me, esalRow, qaidNoRow) Then
                _fastSaveFallbackReason = "schema not cached"
                Return False
            End If
        Catch ex As Exception
            _fastSaveFallbackReason = ex.GetBaseException.Message
            Return False
        End Try

        Dim localLabel = LblTitel.Text
        ' The summary is built from the field values as they stand before the commit, and
        ' CompleteFastSave later places it in the history text.
        Dim EsalInfo As String = "الحساب المدين: [ " & TreeName_ma.Text & " ]  - الحساب الدائن: [ " & TreeName_da.Text &
            " ]  - القيمة: [ " & OBJ.ToDec(CurrEsalAlQema.Text, "0.000") & " ]  - الخصم: [ " & OBJ.ToDec(CurrEsalAlkhasm.Text, "0.000") &
            " ]  - البيان: [ " & EsalNote.Text.Trim & " ]   "
        ' The cultures are cloned so the commit keeps a snapshot of the current formatting
        ' settings. BalanceGridTreeID picks the debit tree for type 9 and the credit tree
        ' otherwise, the same choice CompleteFastSave makes when refreshing balances.
        request = New VelratoReceiptFastSaveRequest With {
        .ConnectionString = OBJ.SQLconn.ConnectionString,
        .Culture = DirectCast(System.Globalization.CultureInfo.CurrentCulture.Clone(), System.Globalization.CultureInfo),
        .UiCulture = DirectCast(System.Globalization.CultureInfo.CurrentUICulture.Clone(), System.Globalization.CultureInfo),
        .SheetID = CLng(OBJ.ToDec(DocumentType_Sheet)),
        .FormType = CInt(FormType_Number),
        .NumberTable = Convert.ToString(TblEsalNo),
        .UserNo = CLng(OBJ.ToDec(User)),
        .TypedDocumentNo = DocumentNo.Text.Trim,
        .EsalRow = esalRow,
        .QaidNoRow = qaidNoRow,
        .QaidNotePrefix = localLabel & " رقم: ",
        .DiscountNotePrefix = "خصم من [ " & localLabel & " ] رقم: ",
        .DebitTreeID = CLng(OBJ.ToDec(TreeID_ma.Text)),
        .CreditTreeID = CLng(OBJ.ToDec(TreeID_da.Text)),
        .DebitTreeText = TreeID_ma.Text,
        .CreditTreeText = TreeID_da.Text,
        .DebitCostCenterID = CDec(OBJ.ToDec(TreeCostID_ma.Text)),
        .CreditCostCenterID = CDec(OBJ.ToDec(TreeCostID_da.Text)),
        .ProjectTag = SilaDimensionTags.QaidFragment(ProjectID.Text, BranchID.Text, ProjectItemID.Text),
        .GarmetraAmalID = CDec(OBJ.ToDec(GarmetraAmalID.Text)),
        .EnterNo = CDec(OBJ.ToDec(EnterNo.Text)),
        .CurrencyAmount = CDec(OBJ.ToDec(CurrEsalAlQema.Text)),
        .CurrencyDiscount = CDec(OBJ.ToDec(CurrEsalAlkhasm.Text)),
        .LocalAmount = CDec(OBJ.ToDec(EsalAlQema.Text)),
        .LocalDiscount = CDec(OBJ.ToDec(EsalAlkhasm.Text)),
        .Note = EsalNote.Text.Trim,
        .CurrencyID = CDec(OBJ.ToDec(CurrID.Text)),
        .CurrencyRate = CDec(OBJ.ToDec(CurrSarf.Text)),
        .DelValue = CDec(OBJ.ToDec(Del.Text)),
        .AllowedDiscountDebitTree = TreeDr("TreeID_AlKhasmAlMasmoh"),
        .EarnedDiscountCreditTree = TreeDr("TreeID_AlKhasmAlMoktasab"),
        .ProjectID = ProjectID.Text,
        .ProjectItemID = ProjectItemID.Text,
        .BranchID = BranchID.Text,
        .ProjectsEnabled = SilaDimensionUi.ProjectsEnabled(),
        .BranchSessionActive = SilaBranchSession.Active(),
        .BaseCurrencyID = CLng(OBJ.ToDec(SysCurrID)),
        .BalanceGridTreeID = If(FormType_Number = 9, CLng(OBJ.ToDec(TreeID_ma.Text)), CLng(OBJ.ToDec(TreeID_da.Text)))
    }

        ' Forward the user-chosen party when a control account has no party,
        ' so the saved slip matches what the user saw.
        If OBJ.ToDec(TreeID_ma.Text) = 0 AndAlso _pendingPartyMa IsNot Nothing Then
            ' The party is forwarded only when the tree ID is zero. When both an ID and a pending
            ' party exist, the typed ID wins.
            request.PendingDebitPartyID = _pendingPartyMa.PartyID
            request.PendingDebitControlTreeID = _pendingPartyMa.ControlTreeID
        End If
        If OBJ.ToDec(TreeID_da.Text) = 0 AndAlso _pendingPartyDa IsNot Nothing Then
            request.PendingCreditPartyID = _pendingPartyDa.PartyID
            request.PendingCreditControlTreeID = _pendingPartyDa.ControlTreeID
        End If

        ' The status operation is opened before Run so that CompleteFastSave can report against
        ' the same operation.
        _receiptFastSaveStatusOperation = SaveStatus.BeginOperation()
        FastSaveGate.Run(
        Function() VelratoReceiptFastSave.Commit(request),
        Sub(result) CompleteFastSave(result, EsalInfo),
        Nothing,
        "لم يتم حفظ السجل")

        ' True means the commit was handed to the gate, not that it succeeded. The outcome arrives
        ' through CompleteFastSave.
        Return True
    End Function

    Private Sub CompleteFastSave(result As VelratoReceiptFastSaveResult, esalInfo As String)
        ' The loading scope and both flags are saved here and restored in Finally, so an exception
        ' while filling fields cannot leave the form marked as loading.
        Dim loadingScope As IDisposable = SaveStatus.BeginLoading()
        Dim previousLoading = IsLoadingEsal
        Dim previousProgrammatic = IsProgrammaticUpdate
        IsLoadingEsal = True
        IsProgrammaticUpdate = True
        Try
            ' A returned tree ID replaces the text only when it is positive, so zero leaves the
            ' existing value in place.
            If result.DebitTreeID > 0 Then TreeID_ma.Text = result.DebitTreeID.ToString(Globalization.CultureInfo.InvariantCulture)
            If result.CreditTreeID > 0 Then TreeID_da.Text = result.CreditTreeID.ToString(Globalization.CultureInfo.InvariantCulture)

            ' Pending parties are cleared before RestoreReceiptPartySelections so it works from
            ' the saved tree IDs.
            _pendingPartyMa = Nothing
            _pendingPartyDa = Nothing
            RestoreReceiptPartySelections()

            EsalID.Text = result.EsalID
            DocumentNo.Text = result.DocumentNo
            QaidID.Text = result.QaidID
            DocumentID.Text = result.EsalID
            ' The note text matches the QaidNotePrefix sent in the request, followed by the new
            ' receipt ID.
            QaidNote.Text = LblTitel.Text & " رقم: " & EsalID.Text
            IsEsalSaved = True
            TreeMelsavel_ma.Text = ReceiptBranchBalanceText(True)
            TreeMelsavel_da.Text = ReceiptBranchBalanceText(False)
            ' This uses the same debit-or-credit choice as BalanceGridTreeID, picked by form type
            ' 9.
            RefreshReceiptCurrencyBalances(OBJ.ToDec(If(FormType_Number = 9, TreeID_ma.Text, TreeID_da.Text)))
            GridControl2.DataSource = Nothing
            BtnWaithigEsalMesg.Visible = False
            DonDocumentLable.Visible = False
            DeletedDocumentLable.Visible = False
            BtnSave.Enabled = True
            BtnDelete.Enabled = True
            ' Clearing TempFatoraID stops a later save from carrying over the invoice link.
            TempFatoraID = 0
        Finally
            IsLoadingEsal = previousLoading
            IsProgrammaticUpdate = previousProgrammatic
            loadingScope.Dispose()
        End Try

        ' The save is reported only after the Finally block has restored the loading flags.
        SaveStatus.ReportSaved(_receiptFastSaveStatusOperation, "تم الحفظ")
        Dim UserHist = "إنشاء [ " & LblTitel.Text & " ] جديد برقم: " & "[ " & result.EsalID &
            " ] بتاريخ: [ " & DocumentDate.Text & " ] كالتالي:- " & " " & esalInfo & " عند الساعة: " & Now & "  "
        SetUserHistory(DocumentType_Sheet, result.EsalID, "إيصال جديد", UserHist)
        BtnSave.Select()
    End Sub

    Private Sub RaiseLevelToSource()
        Try
            Dim SourceLevel As SilaDocumentClassificationLevel = SilaDocumentClassificationLevel.Normal

            ' Invoice levels are read only when the invoice type is positive. Within the loop, IDs
            ' of zero or below are skipped.
            Dim FatoraTypeInt As Long = OBJ.ToDec(FatoraType.Text)
            If FatoraTypeInt > 0 Then
                For Each FatoraInt As Long In {OBJ.ToDec(FatoraID.Text), OBJ.ToDec(FatoraMasrofID.Text)}
                    If FatoraInt <= 0 Then Continue For

                    Dim holderLevel = SilaDocumentClassificationChange.ReadStoredLevel(
                    New VelratoDocumentClassificationIdentity("invoice", FatoraInt, FatoraTypeInt))
                    ' SourceLevel holds the highest stored level found. For example, a Normal
                    ' invoice together with a higher-level work order yields the work order's
                    ' level.
                    If holderLevel > SourceLevel Then SourceLevel = holderLevel
                Next
            End If

            Dim GarmetraAmalIDInt As Long = OBJ.ToDec(GarmetraAmalID.Text)
            If GarmetraAmalIDInt > 0 Then
                Dim holderLevel = SilaDocumentClassificationChange.ReadStoredLevel(
                New VelratoDocumentClassificationIdentity("workorder", GarmetraAmalIDInt, 7777))
                If holderLevel > SourceLevel Then SourceLevel = holderLevel
            End If

            Dim editorClearance = SilaDocumentClassification.CurrentClearance()
            ' The found level is capped at the user's clearance. The editor level is then only
            ' raised, never lowered, so a higher level already set on the form is kept.
            If SourceLevel > editorClearance Then SourceLevel = editorClearance
            If SourceLevel > ClassificationEditor.Level Then ClassificationEditor.Level = SourceLevel
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Throw
        End Try
    End Sub

End Class
