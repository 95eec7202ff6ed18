' Saves a new currency receipt in one commit through a fast path instead of the regular save.
' CanUseFastSave decides whether the form qualifies. StartFastSave stamps the audit fields,
' obtains prebuilt rows, packs the form's values into a VelratoReceiptFastSaveRequest and hands
' the commit to FastSaveGate.Run with CompleteFastSave as the callback. CompleteFastSave writes
' the returned IDs back, logs the history entry, reloads the header and fetches extras through a
' second gated query. Across the steps, _fastSaveStatusOperation, _pendingPartyMa and
' _pendingPartyDa are shared, and _fastSaveFallbackReason explains a False return from
' StartFastSave.
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.XtraEditors
Partial Public Class FrmCurrencyEsal
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Each guard returns False at the first unmet condition, so True requires a new receipt
    ''' (EsalID of zero), no charge lines, fast save enabled for ProgDr, form type 19 or 20, a
    ''' loaded TreeDr and a number table that IsSafeNumberTable accepts.
    ''' </summary>
    Private Function CanUseFastSave() As Boolean
        If OBJ.ToDec(EsalID.Text) <> 0 Then Return False

        If _chargeGrid IsNot Nothing AndAlso _chargeGrid.HasLines Then Return False
        If Not VelratoReceiptFastSave.Enabled(ProgDr) Then Return False
        If FormType_Number <> 19 AndAlso FormType_Number <> 20 Then Return False
        If IsNothing(TreeDr) Then Return False

        ' Form type 19 skips this check, but form type 20 also needs both TreeDr accounts to be
        ' nonzero; for example, a Rebah value of 0 rejects the form even when Khasara is set.
        If FormType_Number = 20 AndAlso
           (OBJ.ToDec(TreeDr("TreeID_CurrencyRebah")) = 0 OrElse
            OBJ.ToDec(TreeDr("TreeID_CurrencyKhasara")) = 0) Then
            Return False
        End If

        If Not VelratoReceiptFastSave.IsSafeNumberTable(Convert.ToString(TblEsalNo)) Then Return False

        ' A side qualifies with a positive account ID or, failing that, a pending party; a
        ' TreeID_ma of 0 with _pendingPartyMa set still passes.
        If OBJ.ToDec(TreeID_ma.Text) <= 0 AndAlso _pendingPartyMa Is Nothing Then Return False
        If OBJ.ToDec(TreeID_da.Text) <= 0 AndAlso _pendingPartyDa Is Nothing Then Return False

        Return True
    End Function

    Private Function StartFastSave() As Boolean
        ' These stamps are written to the form's controls before TryNewRows receives the form, and
        ' they stay on the form even if the fast path is abandoned below.
        SaveUser.Text = User
        SaveDate.Text = Format(Now, SysDateFormat)
        SaveTime.Text = Format(Now, "HH:mm:ss")
        DocumentType.Text = DocumentType_Sheet
        Del.Text = 0
        DocumentWait.Text = 0

        Dim esalRow As DataRow = Nothing
        Dim qaidHeaderRow As DataRow = Nothing

        Try
            ' A False return or any exception leaves before anything is queued, recording the
            ' reason in _fastSaveFallbackReason.
            If Not VelratoReceiptFastSave.TryNewRows(OBJ.SQLconn.ConnectionString, Me, esalRow, qaidHeaderRow) Then
                _fastSaveFallbackReason = "schema not cached"
                Return False
            End If
        Catch ex As Exception
            ' GetBaseException yields the innermost exception, so the recorded reason is its
            ' message.
            _fastSaveFallbackReason = ex.GetBaseException().Message
            Return False
        End Try

        '=================================== Get Entry From UI
        Dim DocumentType_SheetText As String = Convert.ToString(DocumentType_Sheet)
        Dim FormType_NumberNumber As Integer = FormType_Number

        Dim KaydNo As String = SilaDimensionTags.QaidFragment(ProjectID.Text, BranchID.Text, ProjectItemID.Text)
        Dim TreeID_ma_Text As String = TreeID_ma.Text
        Dim TreeID_da_Text As String = TreeID_da.Text
        Dim TreeID_Customer_Text As String = TreeID_Customer.Text
        Dim TreeCostID_ma_Dec As Object = OBJ.ToDec(TreeCostID_ma.Text) 'CentralCostID
        Dim TreeCostID_da_Dec As Object = OBJ.ToDec(TreeCostID_da.Text) 'CentralCostID
        Dim CurrEsalAlQema_ma_Dec As Object = OBJ.ToDec(CurrEsalAlQema_ma.Text)
        Dim CurrEsalAlQema_da_Dec As Object = OBJ.ToDec(CurrEsalAlQema_da.Text)
        Dim EsalAlQema_ma_Dec As Object = OBJ.ToDec(EsalAlQema_ma.Text)
        Dim EsalAlQema_da_Dec As Object = OBJ.ToDec(EsalAlQema_da.Text)
        Dim SumCurrCost_da_Dec As Object = OBJ.ToDec(SumCurrCost_da.Text)
        Dim EsalNote_Text As String = EsalNote.Text.Trim
        Dim CurrID_ma_Int As Integer = OBJ.ToDec(CurrID_ma.Text)
        Dim CurrID_da_Int As Integer = OBJ.ToDec(CurrID_da.Text)
        Dim CurrSarf_ma_Dec As Object = OBJ.ToDec(CurrSarf_ma.Text)
        Dim CurrSarf_da_Dec As Object = OBJ.ToDec(CurrSarf_da.Text)
        Dim CurrCost_ma_Dec As Object = OBJ.ToDec(CurrCost_ma.Text)
        Dim CurrCost_da_Dec As Object = OBJ.ToDec(CurrCost_da.Text)

        Dim Del_Dec = OBJ.ToDec(Del.Text)
        Dim IsReEnterQema_ma_Boleen = IsReEnterQema_ma.IsOn
        Dim IsCustmerWorkTree_Boleen = OBJ.ToDec(TreeID_Customer_Text) <> 0
        Dim TreeID_CurrencyRebah_Dec As Object = OBJ.ToDec(TreeDr("TreeID_CurrencyRebah"))
        Dim TreeID_CurrencyKhasara_Dec As Object = OBJ.ToDec(TreeDr("TreeID_CurrencyKhasara"))
        Dim SysCurrID_Dec As Object = OBJ.ToDec(SysCurrID)
        Dim saveRequest As VelratoReceiptFastSaveRequest = Nothing
        Dim journalLinesProvider As System.Func(Of String, String, List(Of String))

        ' The closure builds one line from the account texts it is passed, but reads the amount
        ' and note from the controls when it is invoked, not when it is created.
        journalLinesProvider =
            Function(debitTreeText As String, creditTreeText As String) As List(Of String)
                Return New List(Of String) From {"الحساب المدين: [ " & debitTreeText & " ] " &
                        " - الحساب الدائن: [ " & creditTreeText & " ] " &
                        " - القيمة: [ " & OBJ.ToDec(CurrEsalAlQema_da.Text, "0.000") & " ] " &
                        " - البيان: [ " & EsalNote.Text.Trim & " ]   "}
            End Function

        ' Unlike the provider, this text uses the account names and is fixed now; CompleteFastSave
        ' receives it for the history entry.
        Dim TextComment As String = "الحساب المدين: [ " & TreeName_ma.Text & " ] " &
                                      " - الحساب الدائن: [ " & TreeName_da.Text & " ] " &
                                      " - القيمة: [ " & OBJ.ToDec(CurrEsalAlQema_da.Text, "0.000") & " ] " &
                                      " - البيان: [ " & EsalNote.Text.Trim & " ]   "

        ' Cloning the cultures gives the commit its own copies of the current settings.
        ' BalanceGridTreeID follows the credit account, and CurrencyIds lists the debit currency
        ' first, then the credit currency.
        saveRequest = New VelratoReceiptFastSaveRequest With {
            .ConnectionString = OBJ.SQLconn.ConnectionString,
            .Culture = CType(CultureInfo.CurrentCulture.Clone(), CultureInfo),
            .UiCulture = CType(CultureInfo.CurrentUICulture.Clone(), CultureInfo),
            .SheetID = OBJ.ToDec(DocumentType_Sheet),
            .FormType = FormType_NumberNumber,
            .NumberTable = Convert.ToString(TblEsalNo),
            .UserNo = OBJ.ToDec(User),
            .TypedDocumentNo = DocumentNo.Text.Trim,
            .EsalRow = esalRow,
            .QaidNoRow = qaidHeaderRow,
            .QaidNotePrefix = LblTitel.Text & " رقم: ",
            .DebitTreeID = OBJ.ToDec(TreeID_ma_Text),
            .CreditTreeID = OBJ.ToDec(TreeID_da_Text),
            .DebitTreeText = TreeID_ma_Text,
            .CreditTreeText = TreeID_da_Text,
            .ProjectID = ProjectID.Text,
            .ProjectItemID = ProjectItemID.Text,
            .BranchID = BranchID.Text,
            .ProjectsEnabled = SilaDimensionUi.ProjectsEnabled,
            .BranchSessionActive = SilaBranchSession.Active,
            .BaseCurrencyID = SysCurrID_Dec,
            .BalanceGridTreeID = OBJ.ToDec(TreeID_da_Text),
            .JournalLines = journalLinesProvider,
            .CurrencyIds = New List(Of Long) From {CurrID_ma_Int, CurrID_da_Int}
        }
        ' A pending party is used only when the typed account is zero; a nonzero account wins and
        ' the pending party is not sent.
        If OBJ.ToDec(TreeID_ma_Text) = 0 AndAlso _pendingPartyMa IsNot Nothing Then
            saveRequest.PendingDebitPartyID = _pendingPartyMa.PartyID
            saveRequest.PendingDebitControlTreeID = _pendingPartyMa.ControlTreeID
        End If
        If OBJ.ToDec(TreeID_da_Text) = 0 AndAlso _pendingPartyDa IsNot Nothing Then
            saveRequest.PendingCreditPartyID = _pendingPartyDa.PartyID
            saveRequest.PendingCreditControlTreeID = _pendingPartyDa.ControlTreeID
        End If

        ' CompleteFastSave passes this token to ReportSaved, so it has to be set before the gate
        ' runs.
        _fastSaveStatusOperation = SaveStatus.BeginOperation()
        ' On success the callback receives the commit result together with TextComment captured
        ' above; the final string goes to the gate for this step.
        FastSaveGate.Run(Of VelratoReceiptFastSaveResult)(
            Function() VelratoReceiptFastSave.Commit(saveRequest),
            Sub(result)
                CompleteFastSave(result, TextComment)
            End Sub,
            Nothing,
            "لم يتم حفظ السجل")

        ' True only means the request was handed to the gate; the saved IDs reach the form through
        ' CompleteFastSave.
        Return True
    End Function

    Private Sub CompleteFastSave(ByVal result As VelratoReceiptFastSaveResult, ByVal esalInfo As String)
        ' Clearing the pending parties keeps them from being applied again on a later save of this
        ' form.
        Using SaveStatus.BeginLoading()
            _pendingPartyMa = Nothing
            _pendingPartyDa = Nothing
            EsalID.Text = result.EsalID
            DocumentNo.Text = result.DocumentNo
            QaidID.Text = result.QaidID
            IsEsalSaved = True
        End Using
        ' Uses the operation token begun in StartFastSave.
        SaveStatus.ReportSaved(_fastSaveStatusOperation, "تم الحفظ")

        Dim NewLogInfo As String
        NewLogInfo = "إنشاء [ " & LblTitel.Text & " ]" & " جديد برقم: [ " & result.EsalID & " ]" &
                     " بتاريخ: [ " & DocumentDate.Text & " ]" &
                      " كالتالي:-  " & esalInfo &
                      " عند الساعة: " & Now & "  "
        ' The history entry is keyed by the new EsalID and embeds the account and amount text
        ' built before the commit.
        SetUserHistory(DocumentType_Sheet, result.EsalID, "إيصال جديد", NewLogInfo)
        Using SaveStatus.BeginLoading()
            ' If the header fails to reload, the method stops here and no extras are fetched.
            If Not LoadEsalHeader() Then
                Exit Sub
            End If
        End Using

        ' The query and connection string are captured into locals, so the function given to the
        ' gate reads no form controls.
        Dim extrasQuery = EsalExtrasQueries()
        Dim connectionString = OBJ.SQLconn.ConnectionString
        FastSaveGate.Run(Of DataSet)(
            Function()
                Return OBJ.GetDataSet(connectionString, extrasQuery)
            End Function,
            Sub(results As DataSet)
                ' The results are applied with True through the callback; this step's gate message
                ' is distinct from the commit's.
                ApplyEsalExtras(results, True)
            End Sub,
            Nothing,
            "تم حفظ الإيصال، وتعذر تحديث عرضه. أعد فتحه للمراجعة.")
    End Sub
End Class
