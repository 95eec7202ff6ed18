' Converts an invoice's saved line rows to a new currency and CurrSarf and recomputes the header
' amounts, reloads linked expense sources in the background, and writes the Printed flag on a
' saved invoice's lines. The currency change snapshots the form's fields before any await, picks
' one of three write paths, then touches the UI only if the form still shows the same document,
' connection, currency and CurrSarf. The expense refresh shares the _expense fields with the rest
' of the form and relies on version counters, so a read that has been overtaken never writes its
' results back.
Imports System.Linq
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports WhatsAppP
Imports MessagingToolkit.QRCode.Codec
Imports Telegram.Bot
Imports Telegram.Bot.Types.ReplyMarkups

Public Partial Class FrmFatora
    Inherits XtraForm

    ''' <summary>
    ''' Runs only when DonDocumentLable is hidden and the grid has rows. It also needs the invoice
    ''' to be unsaved (FatoraID not above zero) or to have DocumentWait equal to 1. TempOldCurrSarf
    ''' and TempOldCurrID are the values from before the change; Nothing for either skips the
    ''' conversion of existing line prices.
    ''' </summary>
    Private Async Function ChangeFatoraCurrSarfCoreAsync(ByVal useAsyncIO As Boolean, ByVal TempOldCurrSarf As Decimal, ByVal TempOldCurrID As Long) As Task
        If Not DonDocumentLable.Visible AndAlso Not (OBJ.ToDec(FatoraID.Text, Nothing) > 0 AndAlso OBJ.ToDec(DocumentWait.Text, Nothing) <> 1) AndAlso GridView1.RowCount > 0 Then

            ' Every value the method needs is copied here, before any await, so the final check
            ' can spot edits or document switches made while the update was running.
            Dim TempConn As String = OBJ.SQLconn.ConnectionString
            Dim TempFatoraID = OBJ.ToDec(FatoraID.Text, Nothing)
            Dim TempDoucmentType = DocumentType_Sheet
            Dim TempFormType = FormType_Number
            Dim TempCurrID = OBJ.ToDec(CurrID.Text, Nothing)
            Dim CurrSarf = OBJ.ToDec(Me.CurrSarf.Text, Nothing)
            Dim TempCurrFatoraTotal = OBJ.ToDec(CurrFatoraTotal.Text, Nothing)
            Dim TempCurrFatoraAlkhasm = OBJ.ToDec(CurrFatoraAlkhasm.Text, Nothing)
            Dim TempCurrFatoraAlsafy = OBJ.ToDec(CurrFatoraAlsafy.Text, Nothing)
            Dim TempCurrFatoraAlmadfoCard = OBJ.ToDec(CurrFatoraAlmadfoCard.Text, Nothing)
            Dim TempCurrFatoraAlmadfo = OBJ.ToDec(CurrFatoraAlmadfo.Text, Nothing)
            Dim TempCurrFatoraAlbaqy = OBJ.ToDec(CurrFatoraAlbaqy.Text, Nothing)

            Dim ItemCost As String = ""
            Dim NewCurrSar As String = "CurrSar"
            ' For these form types the line prices are kept as they are and only ItemCost is
            ' recomputed: CurrSar × CurrSarf ÷ UnitKmia, where a zero or NULL UnitKmia counts as
            ' 1. For example, CurrSar 10, CurrSarf 3 and UnitKmia 0 give 30.
            If TempFormType = 2 Or TempFormType = 5 Or TempFormType = 17 Or TempFormType = 13 Or TempFormType = 18 Or TempFormType = 16 Then
                ItemCost = ", ItemCost= ((CurrSar*" & CurrSarf & ")/ISNULL(NULLIF(UnitKmia, 0), 1)) "

            ElseIf TempOldCurrID <> Nothing AndAlso TempCurrID <> TempOldCurrID Then
                ' When moving to SysCurrID, CurrSar is multiplied by the old rate. For example, 10
                ' × 3.75 gives 37.5, and Sum becomes FatoraKmia × 37.5. NewCurrSar repeats the
                ' expression because SQL Server evaluates every SET right-hand side against the
                ' row's values from before the update.
                If TempOldCurrSarf <> Nothing AndAlso TempCurrID = SysCurrID Then
                    ItemCost = ", CurrSar=(CurrSar*" & OBJ.ToDec(TempOldCurrSarf, Nothing) & "), Sum=FatoraKmia*(CurrSar*" & OBJ.ToDec(TempOldCurrSarf, Nothing) & ")"
                    NewCurrSar = "(CurrSar*" & OBJ.ToDec(TempOldCurrSarf, Nothing) & ")"
                ElseIf TempOldCurrSarf <> Nothing AndAlso TempCurrID <> SysCurrID Then
                    ' When moving to another currency, CurrSar is divided by the new CurrSarf. For
                    ' example, 37.5 ÷ 3.75 gives 10. Sar is then NewCurrSar × CurrSarf, which
                    ' brings it back to 37.5.
                    ItemCost = ", CurrSar=(CurrSar/" & CurrSarf & "), Sum=FatoraKmia*(CurrSar/" & CurrSarf & ")"
                    NewCurrSar = "(CurrSar/" & CurrSarf & ")"
                End If
            End If

            Dim SQL As String = "UPDATE TblFatoraHaraka SET CurrID=" & TempCurrID & ", CurrSarf=" & CurrSarf & ", Sar=(" & NewCurrSar & "*" & CurrSarf & ") " & ItemCost & "  WHERE FatoraID=" & TempFatoraID & "  AND DocumentType=" & TempDoucmentType & " "
            ' ItemAledafat is cleared on every line of this document, so any earlier manual
            ' allocation is dropped after the currency changes.
            Dim ResetManualAllocationSql = "UPDATE TblFatoraHaraka SET ItemAledafat=NULL WHERE FatoraID=" & TempFatoraID & "  AND DocumentType=" & TempDoucmentType & " "

            ' Exactly one write path runs: the manufacturing batch path, the saved marble details
            ' path, or a plain SQL path that is either async or synchronous.
            If IsManufacturingBatchUiActive Then
                ERR = Await RunManufacturingBatchRawSqlAsync(useAsyncIO, New String() {SQL, ResetManualAllocationSql})
            ElseIf HasSavedMarbleDetails() Then
                ' If the marble details were not changed, the method returns right away, so the
                ' header amounts, the grid and the saved header are left untouched.
                Dim DetailsChanged As Boolean = Await ChangeSavedMarbleCurrencyAsync(TempConn, CLng(TempFatoraID), CLng(TempDoucmentType), TempOldCurrID, TempOldCurrSarf, CLng(TempCurrID), CDec(CurrSarf), useAsyncIO)

                If DetailsChanged Then
                    ERR = String.Empty
                Else
                    Return
                End If
            ElseIf useAsyncIO Then

                ' The async path uses its own data access object built from the snapshot
                ' connection string and always disposes its connection. ERR reflects only the
                ' second command.
                Dim AsyncSQL As New SilaDataAccess
                Try
                    AsyncSQL.SQLconn.ConnectionString = TempConn
                    Await AsyncSQL.SqlCommandAsync(SQL)
                    ERR = Await AsyncSQL.SqlCommandAsync(ResetManualAllocationSql)
                Finally
                    AsyncSQL.SQLconn.Dispose()
                End Try

            Else
                OBJ.SqlCommand(SQL, False)
                ERR = OBJ.SqlCommand(ResetManualAllocationSql, False)
            End If
            ' Results reach the UI only if the form is still alive and the connection string,
            ' FatoraID, DocumentType_Sheet, CurrID and CurrSarf all still match the snapshot.
            ' Otherwise the database changes stay in place but the form is not refreshed.
            If Not (Me.IsDisposed OrElse Me.Disposing) AndAlso
               (OBJ IsNot Nothing AndAlso
                (OBJ.SQLconn IsNot Nothing AndAlso
                 String.Equals(TempConn, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) AndAlso
                 Not (TempFatoraID <> OBJ.ToDec(FatoraID.Text, Nothing) OrElse
                      TempDoucmentType <> DocumentType_Sheet OrElse
                      TempCurrID <> OBJ.ToDec(CurrID.Text, Nothing) OrElse
                      CurrSarf <> OBJ.ToDec(Me.CurrSarf.Text, Nothing)))) Then

                ' A failure is shown to the user, but the header amounts are still recalculated
                ' and saved afterwards.
                If ERR.Trim <> "" Then
                    FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", New InvalidOperationException(ERR), "FrmFatora.ChangeFatoraCurrSarfCoreAsync", Me, ERR, "")
                End If

                ' Each header amount is its Curr counterpart multiplied by CurrSarf and formatted
                ' to three decimals. For example, 100 × 3.75 is shown as 375.000.
                FatoraTotal.Text = OBJ.ToDec(TempCurrFatoraTotal * CurrSarf, "n3")
                FatoraAlkhasm.Text = OBJ.ToDec(TempCurrFatoraAlkhasm * CurrSarf, "n3")
                FatoraAlsafy.Text = OBJ.ToDec(TempCurrFatoraAlsafy * CurrSarf, "n3")
                FatoraAlmadfoCard.Text = OBJ.ToDec(TempCurrFatoraAlmadfoCard * CurrSarf, "n3")
                FatoraAlmadfo.Text = OBJ.ToDec(TempCurrFatoraAlmadfo * CurrSarf, "n3")
                FatoraAlbaqy.Text = OBJ.ToDec(TempCurrFatoraAlbaqy * CurrSarf, "n3")

                ClearItemDetails(False)
                ' The grid is fully reloaded after the item details are cleared and before
                ' EditTblFatoraCoreAsync saves the header, so the save sees the converted lines.
                FillGrid("", -1, False, FatoraGridRefreshMode.Full)

                Await EditTblFatoraCoreAsync(useAsyncIO, 1, True)
            End If
        End If


    End Function

    ''' <summary>
    ''' As an Async Sub, this method reports completion only through _legacySourceApplicationTask.
    ''' That task ends True only when fresh totals were applied and the UI state update succeeded.
    ''' </summary>
    Friend Async Sub RefreshInvoiceLegacyExpenseSources()
        If _expenseInvoice > 0 AndAlso InvoiceExpenseSnapshotReady Then
            ' RunContinuationsAsynchronously stops code awaiting _legacySourceApplicationTask from
            ' running inline inside TrySetResult.
            Dim Completion As New TaskCompletionSource(Of Boolean)(TaskCreationOptions.RunContinuationsAsynchronously)
            _legacySourceApplicationTask = Completion.Task
            Dim TempExpenseInvoice As Long = 0
            Dim TempExpenseDocumentType As Long = 0
            Dim ReadFormType As Integer = 0
            Dim TempExpenseConnection As String = ""
            Dim TempVersion As Integer = 0
            Dim TempLegacyReadVersion As Integer = 0
            Dim ApplyCompleted As Boolean = False

            Try
                Dim ExpenseTotal As Decimal
                Dim ExpenseSourceCount As Integer
                TempExpenseInvoice = _expenseInvoice
                TempExpenseDocumentType = _expenseDocumentType
                TempExpenseConnection = _expenseConnection
                ReadFormType = _expenseFormType

                TempVersion = _expenseVersion
                ' Raising the legacy version makes any earlier read that is still running fail
                ' IsCurrentInvoiceExpenseSourceRead, so only the newest read can apply its
                ' results.
                _expenseLegacySourceVersion += 1
                TempLegacyReadVersion = _expenseLegacySourceVersion
                _expenseReadPending = True
                _expenseReadFailed = False
                _expenseStatus.Text = "جاري قراءة مصادر المصروفات..."
                ApplyInvoiceExpenseUiState()
                ' The database read runs on the thread pool. ExpenseTotal and ExpenseSourceCount
                ' are filled through the closure, and StockAcc is discarded.
                Await Task.Run(Sub()
                                   Dim StockAcc As Long = 0
                                   Dim sources = FatoraDB.GetLinkedExpenseSources(TempExpenseInvoice, TempExpenseDocumentType, TempExpenseConnection, StockAcc, ExpenseTotal)
                                   ExpenseSourceCount = sources.Count
                               End Sub)

                ' If the invoice, connection, form type or either version changed during the read,
                ' the results are dropped and ApplyCompleted stays False.
                If IsCurrentInvoiceExpenseSourceRead(TempVersion, TempLegacyReadVersion, TempExpenseInvoice, TempExpenseDocumentType, TempExpenseConnection, ReadFormType) Then
                    _expenseLegacyTotal = ExpenseTotal
                    _expenseLegacySourceCount = ExpenseSourceCount
                    _expenseReadPending = False
                    ClearAllocationInputsForRemovedInvoiceExpenses()
                    RefreshExpenseTotalsAndAllocation()
                    ApplyCompleted = True
                End If
            Catch ex As Exception
                ' The task is finished with False first, so the TrySetResult call in Finally has
                ' no further effect after an exception.
                Completion.TrySetResult(False)
                If IsCurrentInvoiceExpenseSourceRead(TempVersion, TempLegacyReadVersion, TempExpenseInvoice, TempExpenseDocumentType, TempExpenseConnection, ReadFormType) Then
                    _expenseReadFailed = True
                    _expenseStatus.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmFatora.RefreshInvoiceLegacyExpenseSources", "تعذر تحديث إيصالات المصروفات: " & ex.Message)
                    ReportInvoiceExpenseReadFailure(TempExpenseConnection, TempExpenseInvoice, TempExpenseDocumentType, _expenseStatus.Text)
                End If
            Finally
                ' In the Finally block, only the current read clears the pending flag and
                ' reapplies the UI state. An error raised while applying the UI state is reported
                ' the same way as a read failure.
                If IsCurrentInvoiceExpenseSourceRead(TempVersion, TempLegacyReadVersion, TempExpenseInvoice, TempExpenseDocumentType, TempExpenseConnection, ReadFormType) Then
                    _expenseReadPending = False
                    Try
                        ApplyInvoiceExpenseUiState()
                    Catch ex As Exception
                        ApplyCompleted = False
                        Completion.TrySetResult(False)
                        _expenseReadFailed = True
                        _expenseStatus.Text = "تعذر تحديث حالة واجهة مصادر المصروفات: " & ex.Message
                        ReportInvoiceExpenseReadFailure(TempExpenseConnection, TempExpenseInvoice, TempExpenseDocumentType, _expenseStatus.Text)
                    End Try
                End If

                ' Stale reads also reach this line, and they finish the task with False.
                Completion.TrySetResult(ApplyCompleted)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Writes the Printed flag on every line of the saved invoice described by context, but only
    ''' while the stored header still matches the values loaded for printing.
    ''' </summary>
    Private Async Function StampSavedInvoicePrintedAsync(ByVal context As InvoicePrintReadContext, ByVal printed As Boolean) As Task
        If Not IsSavedInvoicePrintOutputAllowed(context, False) Then
            Return
        End If

        Dim row = context.SavedHeaderRow
        ' Nothing is written if the loaded header has no EditDate or EditTime column, because the
        ' concurrency match could not be built without them.
        If Not row.Table.Columns.Contains("EditDate") OrElse Not row.Table.Columns.Contains("EditTime") Then
            Return
        End If

        Dim connectionString = context.Journal.ConnectionString
        Dim stampFatoraID = context.Journal.FatoraID
        Dim stampDocumentType = context.Journal.DocumentType
        ' A missing SaveUser, QaidID or DocumentWait defaults to 0, which matches the
        ' ISNULL(...,0) comparisons in the SQL.
        Dim stampSaveUser = CLng(GetPrintDecimal(row, "SaveUser", 0D))
        Dim stampQaidID = CLng(GetPrintDecimal(row, "QaidID", 0D))
        Dim stampDocumentWait = GetPrintDecimal(row, "DocumentWait", 0D)
        ' A null EditDate or EditTime is passed as DBNull, so the IS NULL branch of the query can
        ' match a header that has no edit stamp.
        Dim stampEditDate = If(row.IsNull("EditDate"), DBNull.Value, row("EditDate"))
        Dim stampEditTime = If(row.IsNull("EditTime"), DBNull.Value, row("EditTime"))

        ' The update runs on the thread pool with its own clsOBJ, so the form's shared OBJ
        ' connection is not used from a background thread.
        Await Task.Run(Sub()
                           Using IsolatedOBJ As New clsOBJ()
                               ' The flag is written only if the document's header still
                               ' matches every one of the loaded header values.
                               Using command = IsolatedOBJ.CreateParameterizedCommand(
                                   "UPDATE TblFatoraHaraka SET [Printed]=@Printed WHERE [FatoraID]=@FatoraID AND [DocumentType]=@DocumentType " &
                                   "AND EXISTS (SELECT 1 FROM TblFatora WHERE [FatoraID]=@FatoraID AND [DocumentType]=@DocumentType " &
                                   "AND (ISNULL([SaveUser],0)=@SaveUser AND ISNULL([QaidID],0)=@QaidID AND ISNULL([DocumentWait],0)=@DocumentWait " &
                                   "AND ([EditDate]=@EditDate OR ([EditDate] IS NULL AND @EditDate IS NULL)) AND ([EditTime]=@EditTime OR ([EditTime] IS NULL AND @EditTime IS NULL))))",
                                   connectionString)
                                   ' Parameter types follow the query: Printed is a bit, the IDs
                                   ' are BigInt, and EditTime is sent as text of up to 50
                                   ' characters.
                                   command.Parameters.Add("@Printed", SqlDbType.Bit).Value = printed
                                   command.Parameters.Add("@FatoraID", SqlDbType.BigInt).Value = stampFatoraID
                                   command.Parameters.Add("@DocumentType", SqlDbType.BigInt).Value = stampDocumentType
                                   command.Parameters.Add("@SaveUser", SqlDbType.BigInt).Value = stampSaveUser
                                   command.Parameters.Add("@QaidID", SqlDbType.BigInt).Value = stampQaidID
                                   command.Parameters.Add("@DocumentWait", SqlDbType.Decimal).Value = stampDocumentWait
                                   command.Parameters.Add("@EditDate", SqlDbType.DateTime).Value = stampEditDate
                                   command.Parameters.Add("@EditTime", SqlDbType.NVarChar, 50).Value = stampEditTime
                                   Dim affectedRows = IsolatedOBJ.ExecuteNonQueryResult(command)
                               End Using
                           End Using
                       End Sub)
    End Function

End Class
