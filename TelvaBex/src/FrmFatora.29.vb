' Handles price edits on the focused grid row, the synchronous wrappers over the async core
' routines, and saving the journal header (TblQaidNo) and its lines (TblQaid) for the current
' document. SaveTblQaid runs its checks in a fixed order. It then reuses or creates the header,
' clears the old lines, syncs the project and branch tags, and hands the account ids and totals to
' SaveTblQaid_FireAndForget. CaptureFatoraJournalContext and IsFatoraJournalContextCurrent work as
' a pair: a snapshot taken when a save request starts can later be compared with the form to see
' whether the request is still valid. The shared state lives in form fields such as FatoraID,
' QaidID, DocumentWait, JournalSaveRequestVersion and _shortcutDocumentVersion.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports Newtonsoft.Json

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Every grid and form value is read here, on the calling thread, before the write can move to
    ''' a thread-pool task. The lambda then works only on these captured copies, not on WinForms
    ''' controls or on the row focus, which may change meanwhile.
    ''' </summary>
    Public Sub SetSar(ByVal TempIDNumber As Long, ByVal TemCurrSar As Decimal, Optional ByVal TempUnitKmia As Decimal = 0, Optional ByVal SkipUiRefresh As Boolean = False, Optional ByVal RunSynchronously As Boolean = False, Optional ByVal FastEditMode As Boolean = False, Optional ByVal OfferSameItemPrice As Boolean = False, Optional ByVal OldSarOverride As Decimal? = Nothing)
        ' While the manufacturing batch UI is active, a price change only refreshes that UI,
        ' marshalled to the UI thread if needed, and nothing is written.
        If IsManufacturingBatchUiActive Then
            Dim uiUpdate As System.Action = AddressOf RefreshManufacturingBatchReadFromCurrentContext
            If Me.InvokeRequired Then Me.Invoke(CType(uiUpdate, [Delegate])) Else uiUpdate()
            Return
        End If

        If IsMarbleServiceLine(TempIDNumber) Then Exit Sub

        ' The writer is a separate SilaDataAccess instance pointed at the same database as OBJ.
        Dim writerDa As New SilaDataAccess
        ' The writer gets its own connection object on the same database, so the background write
        ' does not share OBJ's connection.
        writerDa.SQLconn.ConnectionString = OBJ.SQLconn.ConnectionString

        ' AndAlso binds tighter than OrElse, so this means Visible Or (FatoraID > 0 And
        ' DocumentWait <> 1). For example, with the label hidden and FatoraID 12, DocumentWait 0
        ' gives True and DocumentWait 1 gives False.
        Dim _SkipFatoraQaid As Boolean = DonDocumentLable.Visible OrElse OBJ.ToDec(Me.FatoraID.Text, Nothing) > 0 AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) <> 1

        Dim CurrSar As Object = writerDa.ToDec(CurrSarf.Text, Nothing)
        ' A missing user row counts as permission. Without permission, CurrSar keeps the form's
        ' CurrSarf value instead of TemCurrSar.
        Dim CanChangeSar As Boolean = IsNothing(UserDr) OrElse UserDr!ChangeSarPay <> 0
        Dim OldSar As Object = writerDa.ToDec(Me.GridView1.GetFocusedRowCellDisplayText(Me.colItemOnPay), Nothing)
        ' An empty cell falls back to "0.000". When OldSarOverride is given, it replaces the cell
        ' value entirely.
        Dim OldCurrSar As Object = writerDa.ToDec(Me.GridView1.GetFocusedRowCellValue(Me.colCurrSar), "0.000")
        If OldSarOverride.HasValue Then OldCurrSar = OldSarOverride.Value
        Dim ItemID As Object = writerDa.ToDec(Me.GridView1.GetFocusedRowCellDisplayText(Me.colItemID), Nothing)
        Dim ItemName As String = Me.GridView1.GetFocusedRowCellDisplayText(Me.colItemName)
        Dim FatoraID As Object = writerDa.ToDec(Me.FatoraID.Text, Nothing)
        Dim Titel As String = Me.LblTitel.Text
        ' Failures are logged and shown as a transient warning inside the lambda. On the Task.Run
        ' path no caller observes the task, so an exception that escaped here would go unseen.
        Dim sarWriteWork As System.Action =
            Sub()
                Try
                    If CanChangeSar Then CurrSar = TemCurrSar
                    ApplyPriceChange(_SkipFatoraQaid, Titel, FatoraID, ItemName, ItemID, CurrSar, TempIDNumber, TempUnitKmia, OldCurrSar, OldSar, True, FastEditMode, OfferSameItemPrice)
                Catch ex As Exception
                    LogItemEntryFailure(ex, "FrmFatora.SetSar")
                    ShowTransientWarning("TelvaBex", "تعذر تعديل السعر", "لم يتم تطبيق السعر الجديد. راجع الرسالة التفصيلية ثم أعد المحاولة.")
                End Try
            End Sub
        ' With RunSynchronously the caller waits for ApplyPriceChange. Otherwise SetSar returns
        ' before the price is applied.
        If RunSynchronously Then
            sarWriteWork()
        Else
            System.Threading.Tasks.Task.Run(sarWriteWork)
        End If
    End Sub

    ''' <summary>
    ''' Blocks the caller until the async core finishes, passing False as its first argument.
    ''' GetAwaiter().GetResult() rethrows the original exception rather than an AggregateException.
    ''' </summary>
    Public Sub EditTblFatora(Optional ByVal TempDocumentWait As Integer = 1, Optional ByVal UpdateData As Boolean = False)
        EditTblFatoraCoreAsync(False, TempDocumentWait, UpdateData).GetAwaiter().GetResult()
    End Sub

    ''' <summary>
    ''' Same blocking pattern as EditTblFatora, with False as the core routine's first argument.
    ''' </summary>
    Public Sub ChangeFatoraCurrSarf(Optional ByVal TempOldCurrSarf As Decimal = 0, Optional ByVal TempOldCurrID As Long = 0)
        ChangeFatoraCurrSarfCoreAsync(False, TempOldCurrSarf, TempOldCurrID).GetAwaiter().GetResult()
    End Sub

    ''' <summary>
    ''' Unlike the blocking wrapper, this passes True and runs inside the tracked item-entry
    ''' wrapper. If the shift preparation refuses, only a warning is shown and the currency is left
    ''' unchanged.
    ''' </summary>
    Private Function DispatchFatoraCurrencyChangeAsync(ByVal TempOldCurrSarf As Decimal, ByVal TempOldCurrID As Long) As System.Threading.Tasks.Task
        Return RunTrackedUserItemEntryAsync(Async Function()
                                                If Not PrepareShiftForItemEntryOncePerDocument() Then
                                                    ShowTransientWarning("TelvaBex", "جارٍ تغيير السعر", "لم يتم حفظ التغيير لأن عملية إدخال أخرى ما تزال قيد التنفيذ.") : Return
                                                End If
                                                Await ChangeFatoraCurrSarfCoreAsync(True, TempOldCurrSarf, TempOldCurrID)
                                            End Function)
    End Function

    ''' <summary>
    ''' The order of the checks matters. Each early Return or Exit Sub leaves the journal exactly as
    ''' it was before that point.
    ''' </summary>
    Public Sub SaveTblQaid()
        ' A staged posting takes over completely: it is queued and none of the journal logic below
        ' runs.
        If _stagedSalesPosting IsNot Nothing Then
            QueueStagedSalesPosting()
            Return
        End If

        ' Integrated expense documents that are already saved are committed atomically, and only
        ' when dirty. A failure here throws instead of showing the error dialog used further down.
        If IsIntegratedExpenseDocument AndAlso OBJ.ToDec(FatoraID.Text, Nothing) > 0 Then
            If is_Dirty AndAlso Not CommitInvoiceDocumentAtomic(OBJ.ToDec(DocumentWait.Text, Nothing), False, Nothing, Nothing) Then
                Throw New InvalidOperationException("تعذر حفظ القيد المتكامل.")
            End If
            Return
        End If

        If DonDocumentLable.Visible = True Then Exit Sub

        If Not PrepareShiftForSaveOncePerDocument() Then Exit Sub

        Dim inumber As Object = OBJ.ToDec(FatoraID.Text, Nothing)
        Dim FatoraQaidID As Object = OBJ.ToDec(QaidID.Text, Nothing)

        Dim TreeIDs As New DataTable
        ' The old journal's TreeIDs are captured before anything is deleted, so the accounts
        ' touched by the previous journal can still be passed to the final write.
        If Sheet_SkipSetItemOrHesabMelsavel = 0 AndAlso FatoraQaidID <> 0 Then TreeIDs = OBJ.GetDataTable("SELECT TreeID FROM TblQaid WHERE QaidID=" & FatoraQaidID)

        ' Matches lines by document id and type, or by header id. For example, inumber 25, type 3
        ' and QaidID 40 give "(DocumentID=25  AND DocumentType=3) OR QaidID=40".
        Dim FatoraCriteria As String = "(DocumentID=" & inumber & "  AND DocumentType=" & DocumentType_Sheet & ") OR QaidID=" & FatoraQaidID
        ' When the document's journal is switched off, lines and header are removed and QaidID is
        ' reset. Form types 1 and 3 also queue an inventory refresh.
        If Sheet_StopFatoraQaid = 1 Then
            OBJ.SqlCommand("DELETE FROM TblQaid WHERE " & FatoraCriteria, False)
            OBJ.SqlCommand("DELETE FROM TblQaidNo WHERE " & FatoraCriteria, False)
            Me.QaidID.Text = 0
            If FormType_Number = 1 OrElse FormType_Number = 3 Then QueueLegacyInvoiceInventoryRefresh(0, 0, False)
            Exit Sub
        End If

        ' Form types 5, 13, 17 and 18 never post here. Types 6, 10, 15 and 16 are skipped when the
        ' program row's TreeJardType is 0.
        If FormType_Number <> 5 AndAlso FormType_Number <> 17 AndAlso FormType_Number <> 13 AndAlso FormType_Number <> 18 _
            AndAlso Not (ProgDr!TreeJardType = 0 AndAlso (FormType_Number = 6 OrElse FormType_Number = 10 OrElse FormType_Number = 15 OrElse FormType_Number = 16)) Then

            ' Cost stamping (type 15 only) and journal removal run in one transaction. If either
            ' throws, the Using block disposes the transaction uncommitted, so neither change
            ' persists.
            If (FormType_Number = 15 OrElse FormType_Number = 16) AndAlso inumber > 0 AndAlso (SilaOrderPermitPosting.IsQuantityOnly(OBJ.SQLconn.ConnectionString, DocumentType_Sheet, inumber) OrElse FormType_Number = 16 AndAlso SilaOrderPermitPosting.IsAwaitingPricingReceipt(OBJ.SQLconn.ConnectionString, DocumentType_Sheet, inumber)) Then
                Using journalConnection As New SqlConnection(OBJ.SQLconn.ConnectionString)
                    journalConnection.Open()
                    Using journalTransaction = journalConnection.BeginTransaction()
                        If FormType_Number = 15 Then SilaOrderPermitPosting.StampIssueCost(journalConnection, journalTransaction, DocumentType_Sheet, inumber)
                        SilaOrderPermitPosting.RemoveJournal(journalConnection, journalTransaction, DocumentType_Sheet, inumber, FatoraQaidID)
                        journalTransaction.Commit()
                    End Using
                End Using
                QaidID.Text = 0
                Exit Sub
            End If

            ' These header fields are filled before UpdateRowByQuery or AddNewRow…, because both
            ' are handed Me and read their values from the form.
            Me.DocumentID.Text = OBJ.ToDec(Me.FatoraID.Text, Nothing)
            ' The note uses DocumentNo only when a number prefix is configured and DocumentNo is
            ' not blank. Otherwise it uses FatoraID.
            Me.QaidNote.Text = Me.LblTitel.Text & " رقم: " & If(Sheet_NumberPrefix <> "" AndAlso Me.DocumentNo.Text.Trim() <> "", Me.DocumentNo.Text.Trim(), Me.FatoraID.Text)
            Me.SaveUser.Text = OBJ.ToDec(User, Nothing)
            Me.Del.Text = 0
            Me.TalabyaID.Text = OBJ.ToDec(Me.TalabyaID.Text, Nothing)
            Me.TreeID_Khazena.Text = OBJ.ToDec(Me.TreeID_Khazena.Text, Nothing)
            Me.TreeID_Card.Text = OBJ.ToDec(Me.TreeID_Card.Text, Nothing)
            Dim ReusedExistingJournal As Boolean = False

            ' An existing header is updated in place. If QaidID points to a header that no longer
            ' exists, leftover lines are deleted and QaidID is zeroed, so the next block creates a
            ' fresh header.
            If OBJ.ToDec(QaidID.Text, Nothing) <> 0 Then
                If OBJ.CheckRecordExsist("SELECT QaidID FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text, Nothing)) Then
                    ERR = OBJ.UpdateRowByQuery("SELECT * FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text, Nothing), Me)
                    If ERR.Trim <> "" Then
                        FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmFatora.SaveTblQaid", Me, ERR, "")
                        Exit Sub
                    End If
                Else
                    OBJ.SqlCommand("DELETE FROM TblQaid WHERE " & FatoraCriteria, False)
                    OBJ.SqlCommand("DELETE FROM TblQaidNo WHERE " & FatoraCriteria, False)
                    Me.QaidID.Text = 0
                End If
            End If

            ' The old journal's trees are read before the new header is created. With
            ' SkipSetItemOrHesabMelsavel 0 they replace TreeIDs (the earlier table is disposed);
            ' otherwise the read result is disposed unused.
            If OBJ.ToDec(QaidID.Text, Nothing) = 0 Then
                Dim ReadResult = OBJ.ReadOldJournalTreesAndCleanupNewQaid(inumber, DocumentType_Sheet, Sheet_SkipSetItemOrHesabMelsavel = 0)
                Dim OldTreeReadError As String = ReadResult.ErrorMessage
                If Sheet_SkipSetItemOrHesabMelsavel = 0 Then
                    TreeIDs.Dispose()
                    TreeIDs = ReadResult.OldTrees
                Else
                    ReadResult.OldTrees.Dispose()
                End If
                Dim qaidResult = OBJ.AddNewRowByTableNameWithIdentityCached("TblQaidNo", "QaidID", OBJ.ToDec(User, Nothing), Me, inumber, DocumentType_Sheet)
                ERR = qaidResult.ErrorMessage
                Me.QaidID.Text = qaidResult.Identity
                If ERR <> "" OrElse OBJ.ToDec(QaidID.Text, Nothing) = 0 Then
                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmFatora.SaveTblQaid", Me, ERR, "")
                    Exit Sub
                End If
                ' Reuse is claimed only when an atomic identity was used and the tree read
                ' reported no error. In that case the line deletion further down is skipped.
                ReusedExistingJournal = qaidResult.UsedAtomicIdentity AndAlso String.IsNullOrWhiteSpace(OldTreeReadError)
            End If

            ' A document without a currency falls back to the system currency at rate 1.
            If OBJ.ToDec(CurrID.Text, Nothing) = 0 Then CurrID.Text = SysCurrID : CurrSarf.Text = 1

            ' A TreeID on the form takes priority as the cash account. Otherwise TreeID_Khazena is
            ' used, falling back to the user's KhazenaID. The card account is taken only when
            ' TreeID is 0.
            Dim khazIDX As Long = 0
            Dim cardIDX As Long = 0
            If OBJ.ToDec(TreeID.Text, Nothing) = 0 Then
                If Not IsNothing(UserDr) Then
                    khazIDX = OBJ.ToDec(TreeID_Khazena.Text, Nothing)
                    If khazIDX = 0 Then khazIDX = UserDr!KhazenaID
                End If
                cardIDX = OBJ.ToDec(TreeID_Card.Text, Nothing)
            Else
                khazIDX = OBJ.ToDec(TreeID.Text, Nothing)
            End If

            Dim userCanApproveInvoice = InvoiceApproveAllowed()

            ' Posting goes ahead when there is no user row, the user may approve, or a cash
            ' account was resolved. If none of these holds, the header is saved without lines.
            If IsNothing(UserDr) OrElse userCanApproveInvoice OrElse khazIDX <> 0 Then

                Dim TotalSar@ = 0, TotalKhasm@ = 0, RastAlSafy@ = 0, TotalRast@ = 0, TotalMadfo@ = 0
                ' Only DocumentWait 0 reads the form totals. For example, a net of 100 with 30
                ' paid by card gives TotalRast 70. Assigning Nothing to a Decimal yields 0, so
                ' DocumentWait 1 gives zeros, as does any other value.
                If OBJ.ToDec(DocumentWait.Text, Nothing) = 0 Then
                    TotalSar = OBJ.ToDec(CurrFatoraTotal.Text, Nothing)
                    TotalKhasm = OBJ.ToDec(CurrFatoraAlkhasm.Text, Nothing)
                    RastAlSafy = OBJ.ToDec(CurrFatoraAlsafy.Text, Nothing)
                    TotalMadfo = OBJ.ToDec(CurrFatoraAlmadfoCard.Text, Nothing)
                    TotalRast = RastAlSafy - TotalMadfo
                ElseIf OBJ.ToDec(DocumentWait.Text, Nothing) = 1 Then
                    TotalSar = Nothing
                    TotalKhasm = Nothing
                    RastAlSafy = Nothing
                    TotalRast = Nothing
                    TotalMadfo = Nothing
                End If

                ' Marks the linked row as state 1, restricted to DocumentType 7777, before the
                ' journal is written.
                If OBJ.ToDec(GarmetraAmalID.Text, Nothing) <> 0 Then
                    ERR = OBJ.SqlCommand("UPDATE TblGarmetraAmal SET GarmetraAmalState=1 WHERE GarmetraAmalID=" & OBJ.ToDec(Me.GarmetraAmalID.Text, Nothing) & " AND DocumentType=7777", False)
                    If ERR <> "" Then FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmFatora.SaveTblQaid", Me, ERR, "") : Exit Sub
                End If

                ' Types 1 and 3 keep their lines here. For other types the old lines are deleted
                ' by document or by the current, possibly new, QaidID.
                If Not ReusedExistingJournal AndAlso FormType_Number <> 1 AndAlso FormType_Number <> 3 Then
                    Dim JournalCriteria As String = "(DocumentID=" & inumber & "  AND DocumentType=" & DocumentType_Sheet & ") OR QaidID=" & OBJ.ToDec(QaidID.Text, Nothing)
                    ERR = OBJ.SqlCommand("DELETE FROM TblQaid WHERE " & JournalCriteria, False)
                    If ERR <> "" Then FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmFatora.SaveTblQaid", Me, ERR, "") : Exit Sub
                End If

                ' Project and branch tags are synced on the header before the lines are handed
                ' off. Any error stops the save before that hand-off.
                ERR = SilaDimensionTags.SyncQaidNoProject(QaidID.Text, ProjectID.Text, ProjectItemID.Text)
                If ERR <> "" Then FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmFatora.SaveTblQaid", Me, ERR, "") : Exit Sub
                ERR = SilaDimensionTags.SyncQaidBranch(QaidID.Text, 0, 0, BranchID.Text)
                If ERR <> "" Then FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmFatora.SaveTblQaid", Me, ERR, "") : Exit Sub

                ' The remaining line writing gets the account ids and totals computed above,
                ' together with the old TreeIDs.
                SaveTblQaid_FireAndForget(TreeIDs, khazIDX, cardIDX, TotalRast, TotalMadfo, RastAlSafy, TotalSar, TotalKhasm)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Snapshots every value that identifies a journal save request, for later comparison by
    ''' IsFatoraJournalContextCurrent.
    ''' </summary>
    Private Function CaptureFatoraJournalContext() As FatoraJournalContext
        Return New FatoraJournalContext With {
            .ConnectionString = OBJ.SQLconn.ConnectionString,
            .FatoraID = OBJ.ToDec(FatoraID.Text, Nothing),
            .DocumentType = DocumentType_Sheet,
            .DocumentVersion = _shortcutDocumentVersion,
            .RequestVersion = JournalSaveRequestVersion,
            .TreeID = OBJ.ToDec(TreeID.Text, Nothing),
            .CurrID = OBJ.ToDec(CurrID.Text, Nothing)
        }
    End Function
    ''' <summary>
    ''' True only when the snapshot is present, the form is not disposed or disposing, and every
    ''' captured field still equals its current value. Connection strings are compared ordinally, so
    ''' any difference in case counts as a change.
    ''' </summary>
    Private Function IsFatoraJournalContextCurrent(ByVal context As FatoraJournalContext) As Boolean
        Return Not (context Is Nothing) AndAlso Not IsDisposed AndAlso
            Not Disposing AndAlso context.RequestVersion = JournalSaveRequestVersion AndAlso
            context.DocumentVersion = _shortcutDocumentVersion AndAlso
            context.FatoraID = OBJ.ToDec(FatoraID.Text, Nothing) AndAlso context.DocumentType = DocumentType_Sheet AndAlso
            context.TreeID = OBJ.ToDec(TreeID.Text, Nothing) AndAlso context.CurrID = OBJ.ToDec(CurrID.Text, Nothing) AndAlso
            String.Equals(context.ConnectionString, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal)
    End Function
    ''' <summary>
    ''' Thin pass-through: returns whatever string StageInvoiceJournalFieldsWithStore returns for
    ''' the given leg role, neutral pair key and cost store.
    ''' </summary>
    Private Function AddJournalFieldRow(ByVal writer As SilaDataAccess, ByVal fields As IEnumerable(Of KeyValuePair(Of String, Object)),
                                        Optional ByVal role As SilaDataAccess.InvoiceJournalLegRole = SilaDataAccess.InvoiceJournalLegRole.Normal,
                                        Optional ByVal neutralPairKey As Long = 0, Optional ByVal costStoreID As Long = 0) As String
        Return writer.StageInvoiceJournalFieldsWithStore(fields, role, neutralPairKey, costStoreID)
    End Function

    ' Turns an exception thrown by the invoice-posting path into the message the operator sees.
    Private Function InvoicePostingRefusalText(ByVal ex As Exception) As String
        Dim sqlError = TryCast(ex, SqlException)
        If sqlError IsNot Nothing AndAlso (sqlError.Number = 51000 OrElse sqlError.Number = 51001) Then
            Return "الشركة مشغولة بعملية أخرى لحظة الترحيل. انتظر قليلًا ثم أعد المحاولة."
        ElseIf TypeOf ex Is DBConcurrencyException Then
            Return "تغيّرت الفاتورة أو إعداد القيد منذ عرضها. أعد فتح المستند ثم أعد المحاولة."
        ElseIf TypeOf ex Is UnauthorizedAccessException OrElse TypeOf ex Is InvalidOperationException Then
            Return If(String.IsNullOrWhiteSpace(ex.Message), "تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة.", ex.Message)
        Else
            Return "تعذر إكمال العملية. راجع البيانات ثم أعد المحاولة."
        End If
    End Function

End Class
