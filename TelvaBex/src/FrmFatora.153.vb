' Nested closure classes for the invoice form hold values captured from the form so that an
' operation can run later, possibly off the UI thread. The caller fills the public fields and then
' calls a method. That method calls a service or writes SQL, and then calls back into the owning
' FrmFatora through its FatoraForm field. Item-cost refresh, line price edits, expense summaries,
' currency-rate changes and posting snapshots each get their own holder. The price-edit path moves
' its form work back to the UI thread with Invoke or BeginInvoke.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports System.Drawing.Printing
Imports DevExpress.XtraBars
Imports Newtonsoft.Json
Imports System.Net.Http
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Carries the inputs for recomputing item costs after a document is saved. RefreshItemCosts
    ''' reads the document's lines and asks SilaItemCostService to refresh each item.
    ''' </summary>
    Friend NotInheritable Class SetItemCostClosure
        Public FatoraIdValue As Object
        Public IsEditMode As Boolean
        Public FormTypeNumber As Object
        Public FatoraId As Long
        Public DocIdValue As Object
        Public DocumentType As Object
        Public ProductionItemId As Long
        Public DataAccess As SilaDataAccess
        Public ConnectionString As String
        Public RefreshUnits As Boolean
        Public ManufacturedItemId As Object
        Public FatoraForm As FrmFatora
        ''' <summary>
        ''' Copies every captured value from source except FatoraForm, which stays Nothing until the
        ''' caller sets it. A Nothing source leaves all fields at their defaults.
        ''' </summary>
        Public Sub New(source As SetItemCostClosure)
            If source IsNot Nothing Then
                FatoraIdValue = source.FatoraIdValue
                IsEditMode = source.IsEditMode
                FormTypeNumber = source.FormTypeNumber
                FatoraId = source.FatoraId
                DocIdValue = source.DocIdValue
                DocumentType = source.DocumentType
                ProductionItemId = source.ProductionItemId
                DataAccess = source.DataAccess
                ConnectionString = source.ConnectionString
                RefreshUnits = source.RefreshUnits
                ManufacturedItemId = source.ManufacturedItemId
            End If
        End Sub
        ''' <summary>
        ''' Any exception is reported through the error dialog rather than passed to the caller.
        ''' This includes the ones this method throws when a service result is not successful, so
        ''' the refresh never fails loudly to the code that started it.
        ''' </summary>
        Friend Sub RefreshItemCosts()
            Try
                ' An existing document opened for editing is skipped. The refresh runs for new
                ' documents, or when the form is not in edit mode.
                If FatoraIdValue <> 0 AndAlso IsEditMode Then Exit Sub
                ' Only form types 2, 6, 14 and 16 trigger a cost refresh. Every other type returns
                ' at once.
                If Not (FormTypeNumber = 2 OrElse FormTypeNumber = 6 OrElse FormTypeNumber = 14 OrElse FormTypeNumber = 16) Then Exit Sub
                Dim fatoraNumber As Long = FatoraId
                ' A zero FatoraId falls back to DocIdValue, so the lookup still finds the lines of
                ' a document whose id is only known by that value.
                If fatoraNumber = 0 Then fatoraNumber = CLng(DocIdValue)
                Dim sql = "SELECT ItemID FROM TblFatoraHaraka WHERE FatoraID=" & fatoraNumber & " AND DocumentType=" & DocumentType
                ' With a production item, only the first line by IDNumber is fetched. Its ItemID
                ' is then replaced by ProductionItemId, so that query only checks that the
                ' document has at least one line.
                If ProductionItemId <> 0 Then
                    sql = "SELECT TOP(1) ItemID FROM TblFatoraHaraka WHERE FatoraID=" & fatoraNumber & " AND DocumentType=" & DocumentType & " ORDER BY IDNumber ASC"
                End If
                Dim itemsTable = DataAccess.GetDataTable(sql)
                ' A document with no lines for this type does nothing. No refresh is called.
                If IsNothing(itemsTable) OrElse itemsTable.Rows.Count = 0 Then Exit Sub
                For i = 0 To itemsTable.Rows.Count - 1
                    Dim itemId As Object = DataAccess.ToDec(itemsTable.Rows(i)("ItemID"), Nothing)
                    If ProductionItemId <> 0 Then itemId = ProductionItemId
                    Dim refreshResult = SilaItemCostService.RefreshItem(ConnectionString, itemId, RefreshUnits)
                    If Not refreshResult.Success Then
                        Throw New Exception("تعذر تحديث تكلفة الصنف رقم " & itemId & ": " & refreshResult.ErrorMessage)
                    End If
                    ' For form type 14, the manufactured item is also refreshed, but only on the
                    ' first pass (i = 0), so it is refreshed once however many lines there are. A
                    ' zero ManufacturedItemId skips it.
                    If FormTypeNumber = 14 AndAlso ManufacturedItemId <> 0 And i = 0 Then
                        Dim productionResult = SilaItemCostService.RefreshItem(ConnectionString, ManufacturedItemId, RefreshUnits)
                        If Not productionResult.Success Then
                            Throw New Exception("تعذر تحديث تكلفة صنف الإنتاج رقم " & ManufacturedItemId & ": " & productionResult.ErrorMessage)
                        End If
                    End If
                    ' A production refresh handles exactly one item, so the loop stops after the
                    ' first pass.
                    If ProductionItemId <> 0 Then Exit For
                Next
            Catch ex As Exception
                ' The owner window passed to the dialog is FatoraForm, which must be set by the
                ' caller when the instance was built with the copy constructor.
                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", ex, NameOf(FrmFatora) & ".SetItemCost", FatoraForm, "", "")
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Carries a new unit price for one line (LineId) and the context needed to save it, log it,
    ''' refresh the grid and offer it to other lines of the same item.
    ''' </summary>
    Friend NotInheritable Class SetSarClosure
        Public LineId As Long
        Public NewPrice As Decimal
        Public UnitFactor As Decimal
        Public SkipRefresh As Boolean
        Public ItemFlag As Boolean
        Public IsLocked As Object
        Public DataAccess As SilaDataAccess
        Public HasPermission As Object
        Public CurrencyRate As Object
        Public ItemType As Object
        Public ItemCode As Object
        Public ItemName As String
        Public DocumentName As String
        Public DocumentNumber As Object
        Public OldPrice As Object
        Public OfferSameItemLines As Boolean
        Public FatoraForm As FrmFatora
        Public RefreshAction As Action
        Public OfferAction As Action
        ''' <summary>
        ''' Delegates straight to the form's batch raw-price routine with the captured line, price,
        ''' unit factor and flags.
        ''' </summary>
        Friend Sub ApplyBatchRawPrice()
            FatoraForm.SetManufacturingBatchRawPrice(LineId, NewPrice, UnitFactor, SkipRefresh, ItemFlag)
        End Sub
        ''' <summary>
        ''' Steps run in this order: guard checks, one SQL batch, user history, grid refresh, then
        ''' the offer to matching lines. Later steps read the batch result to decide whether to run.
        ''' </summary>
        Friend Sub ApplyPrice()
            Try
                If IsLocked Then Exit Sub
                If DataAccess.ToDec(UnitFactor, Nothing) = 0 Then UnitFactor = 1
                If HasPermission = False Then
                    TelvaBexModule.ShowMessage("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة")
                    Exit Sub
                End If
                ' Worked example: NewPrice 10 and CurrencyRate 3.75 store CurrSar 10 and Sar 37.5,
                ' and a line with FatoraKmia 4 gets Sum 40. Sum is computed in SQL from the stored
                ' quantity.
                Dim updateSql As String = "UPDATE TblFatoraHaraka SET CurrSar=" & NewPrice & ", Sar=" & NewPrice * CurrencyRate & ", Sum=FatoraKmia*" & NewPrice & " WHERE IDNumber=" & LineId
                Dim commands As New List(Of String) From {updateSql}
                ' ItemAledafat on the edited line is cleared in the same batch as the price
                ' change.
                commands.Add("UPDATE TblFatoraHaraka SET ItemAledafat=NULL WHERE IDNumber=" & LineId)
                ' Cost is rewritten for item type 1 or for form types 2, 6, 13, 16 and 18. For
                ' other cases the line's ItemCost is left as stored.
                If ItemType = 1 Or FatoraForm.FormType_Number = 2 Or FatoraForm.FormType_Number = 6 Or FatoraForm.FormType_Number = 13 Or FatoraForm.FormType_Number = 18 Or FatoraForm.FormType_Number = 16 Then
                    ' Cost is per base unit in local currency. For example, NewPrice 12,
                    ' UnitFactor 6 and rate 1 give ItemCost 2.
                    Dim costSql As String = "UPDATE TblFatoraHaraka SET ItemCost=" & (NewPrice / UnitFactor) * CurrencyRate & " WHERE IDNumber=" & LineId
                    commands.Add(costSql)
                End If
                ' All statements are sent as one batch. An empty or blank returned string means
                ' success, and _fastGridSaveWrote records that the form's data was written.
                Dim batchError As String = DataAccess.SqlCommandBatch(commands)
                If batchError.Trim = "" Then FatoraForm._fastGridSaveWrote = True

                ' After a failure the method continues. The grid refresh still runs, and the
                ' history entry and the offer to other lines wait on success.
                If Not batchError.Trim = "" Then
                    FatoraForm.ShowWriterRefusal("FrmFatora.SetSar", batchError, "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.")
                End If
                ' The history text records code, name, document, number, old and new price, and
                ' the current time. It is stored only when the batch succeeded.
                Dim historyText = "تعديل سعر الصنف: [ " & ItemCode & " - " & ItemName & " ] " & " في [ " & DocumentName & " ] رقم: [ " & DocumentNumber & " ] " & " من: [ " & OldPrice & " ] " & " إلى: [ " & NewPrice & " ] " & " عند الساعة: " & Now & " "
                If batchError.Trim = "" Then TelvaBexModule.SetUserHistory(FatoraForm.DocumentType_Sheet, DocumentNumber, "تعديل سعر الصنف", historyText)
                If Not SkipRefresh Then
                    ' With no injected RefreshAction, the default refresh is used. Invoke runs it
                    ' synchronously on the UI thread when called from another thread.
                    If RefreshAction Is Nothing Then RefreshAction = AddressOf RefreshAfterPriceEdit
                    If FatoraForm.InvokeRequired Then FatoraForm.Invoke(RefreshAction) Else RefreshAction.Invoke()
                End If
                If OfferSameItemLines AndAlso batchError.Trim = "" Then
                    If OfferAction Is Nothing Then OfferAction = AddressOf OfferPriceToSameItemLines
                    ' The offer is queued with BeginInvoke so it does not block this thread. It is
                    ' skipped entirely if the form has no window handle yet.
                    If FatoraForm.InvokeRequired Then
                        If FatoraForm.IsHandleCreated Then FatoraForm.BeginInvoke(OfferAction)
                    Else
                        OfferAction.Invoke()
                    End If
                End If
            Catch exSetSar As Exception
                FrmVelratoErrorDetails.ShowFailure("تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.", exSetSar, NameOf(FrmFatora) & ".SetSar", FatoraForm, "", "")
            End Try
        End Sub
        ''' <summary>
        ''' Clears the item detail panel, reloads only the edited row, then calls EditTblFatora and
        ''' ApplyItemNisbaToFatora on the form, in that order. LineId is narrowed to Integer for
        ''' FillGrid.
        ''' </summary>
        Friend Sub RefreshAfterPriceEdit()
            FatoraForm.ClearItemDetails(ItemFlag)
            FatoraForm.FillGrid("", CInt(LineId), ItemFlag, FatoraGridRefreshMode.SingleRow)
            FatoraForm.EditTblFatora(1, True)
            FatoraForm.ApplyItemNisbaToFatora(0, "")
        End Sub
        ''' <summary>
        ''' Hands the saved price to the form, which offers to apply it to other lines of the same
        ''' item.
        ''' </summary>
        Friend Sub OfferPriceToSameItemLines()
            FatoraForm.OfferApplyPriceToSameItemLines(LineId, NewPrice, ItemFlag)
        End Sub
    End Class

    ''' <summary>
    ''' Identifies whose expense sources to load: connection, invoice id and document type.
    ''' </summary>
    Friend NotInheritable Class ExpenseSourceClosure
        Public ConnectionString As String
        Public FatoraId As Long
        Public DocumentType As Long
    End Class

    ''' <summary>
    ''' Holds the result of LoadExpenseSources, read by the caller after the call returns.
    ''' </summary>
    Friend NotInheritable Class ExpenseSummaryClosure
        Public SourceCount As Integer
        Public PostedTotal As Decimal
        Public Sources As ExpenseSourceClosure
        ''' <summary>
        ''' Sources must be set before calling. Both result fields are overwritten on each call.
        ''' </summary>
        Friend Sub LoadExpenseSources()
            Dim sourcesTable = VelratoInvoiceExpenseService.LoadLegacySources(Sources.ConnectionString, Sources.FatoraId, Sources.DocumentType)
            SourceCount = sourcesTable.Rows.Count
            ' Worked example: three sources with BaseAmount 100 and 50 posted and 20 unposted give
            ' SourceCount 3 and PostedTotal 150. No posted rows give 0.
            PostedTotal = sourcesTable.Rows.Cast(Of DataRow)().Where(Function(row) CBool(row("IsPosted"))).Sum(Function(row) Convert.ToDecimal(row("BaseAmount")))
        End Sub
    End Class

    Friend NotInheritable Class ChangeCurrSarClosure
        Public NewRate As Decimal
        Public FatoraId As Long
        Public FatoraForm As FrmFatora
        ''' <summary>
        ''' Returns the form's task unawaited. The caller awaits it, and any failure surfaces there.
        ''' </summary>
        Friend Function ChangeRate() As Task
            Return FatoraForm.ChangeFatoraCurrSarfCoreAsync(True, NewRate, FatoraId)
        End Function
    End Class

    Partial Friend NotInheritable Class PostingClosure
        ''' <summary>
        ''' Shared state for posting an invoice: document identity, totals, accounts, entry ids,
        ''' snapshots and callbacks, passed between posting steps.
        ''' </summary>
        Public FatoraIdValue As Object
        Public DocumentTypeValue As Object
        Public SnapshotKindValue As Object
        Public OriginalCulture As Globalization.CultureInfo
        Public WorkCulture As Globalization.CultureInfo
        Public ConnectionText As String
        Public SnapshotTask As Task(Of String)
        Public Posting As VelratoSalesInvoicePosting
        Public PostingMessage As String
        Public DocIdValue As Object
        Public DataAccess As SilaDataAccess
        Public DocId As Long
        Public TotalAmount As Decimal
        Public AccountName As String
        Public CustomerId As Object
        Public StoreId As Object
        Public CurrencyId As Object
        Public CurrencyRate As Decimal
        Public BranchId As Object
        Public CostCenterId As Object
        Public Notes As String
        Public PaymentType As Object
        Public DocumentDate As Object
        Public DocumentName As String
        Public DiscountAmount As Decimal
        Public LineCount As Integer
        Public UserId As Object
        Public EntryId As Long
        Public IsNewDocument As Boolean
        Public TaxAmount As Decimal
        Public NetAmount As Decimal
        Public AccountId As Long
        Public ErrorMessage As String
        Public SalesmanId As Object
        Public BoxId As Object
        Public JournalId As Long
        Public PeriodId As Object
        Public DebitAccountId As Long
        Public CreditAccountId As Long
        Public ProjectId As Object
        Public FormTypeNumber As Integer
        Public PaidAmount As Object
        Public ReceiptId As Long
        Public IsPosted As Boolean
        Public ReturnId As Long
        Public HasReturn As Boolean
        Public StockEntryId As Long
        Public CostEntryId As Long
        Public ExpenseEntryId As Long
        Public UpdateCost As Boolean
        Public DueDate As Object
        Public ReferenceNumber As Object
        Public CustomerName As Object
        Public TaxNumber As Object
        Public RetryCount As Integer
        Public ResultValue As Object
        Public PostAction As Action(Of SqlClient.SqlConnection, SqlClient.SqlTransaction)
        Public Succeeded As Boolean
        Public LinesTable As DataTable
        Public BeforeSnapshot As String
        Public AfterSnapshot As String
        Public SheetValue As Object
        Public LogText As String
        Public FatoraForm As FrmFatora
        Public PreviousState As UiStepCallback
        Public CurrentState As UiStepCallback
        ''' <summary>
        ''' Copies the connection and every data field from source. FatoraForm, PreviousState and
        ''' CurrentState are not copied and stay Nothing. A Nothing source leaves every field at its
        ''' default.
        ''' </summary>
        Public Sub New(source As PostingClosure)
            If source IsNot Nothing Then
                Connection = source.Connection
                FatoraIdValue = source.FatoraIdValue
                DocumentTypeValue = source.DocumentTypeValue
                SnapshotKindValue = source.SnapshotKindValue
                OriginalCulture = source.OriginalCulture
                WorkCulture = source.WorkCulture
                ConnectionText = source.ConnectionText
                SnapshotTask = source.SnapshotTask
                Posting = source.Posting
                PostingMessage = source.PostingMessage
                DocIdValue = source.DocIdValue
                DataAccess = source.DataAccess
                DocId = source.DocId
                TotalAmount = source.TotalAmount
                AccountName = source.AccountName
                CustomerId = source.CustomerId
                StoreId = source.StoreId
                CurrencyId = source.CurrencyId
                CurrencyRate = source.CurrencyRate
                BranchId = source.BranchId
                CostCenterId = source.CostCenterId
                Notes = source.Notes
                PaymentType = source.PaymentType
                DocumentDate = source.DocumentDate
                DocumentName = source.DocumentName
                DiscountAmount = source.DiscountAmount
                LineCount = source.LineCount
                UserId = source.UserId
                EntryId = source.EntryId
                IsNewDocument = source.IsNewDocument
                TaxAmount = source.TaxAmount
                NetAmount = source.NetAmount
                AccountId = source.AccountId
                ErrorMessage = source.ErrorMessage
                SalesmanId = source.SalesmanId
                BoxId = source.BoxId
                JournalId = source.JournalId
                PeriodId = source.PeriodId
                DebitAccountId = source.DebitAccountId
                CreditAccountId = source.CreditAccountId
                ProjectId = source.ProjectId
                FormTypeNumber = source.FormTypeNumber
                PaidAmount = source.PaidAmount
                ReceiptId = source.ReceiptId
                IsPosted = source.IsPosted
                ReturnId = source.ReturnId
                HasReturn = source.HasReturn
                StockEntryId = source.StockEntryId
                CostEntryId = source.CostEntryId
                ExpenseEntryId = source.ExpenseEntryId
                UpdateCost = source.UpdateCost
                DueDate = source.DueDate
                ReferenceNumber = source.ReferenceNumber
                CustomerName = source.CustomerName
                TaxNumber = source.TaxNumber
                RetryCount = source.RetryCount
                ResultValue = source.ResultValue
                PostAction = source.PostAction
                Succeeded = source.Succeeded
                LinesTable = source.LinesTable
                BeforeSnapshot = source.BeforeSnapshot
                AfterSnapshot = source.AfterSnapshot
                SheetValue = source.SheetValue
                LogText = source.LogText
            End If
        End Sub
        ''' <summary>
        ''' Captures the document state through the posting service for this invoice, document type
        ''' and snapshot kind, using the connection string of Connection.
        ''' </summary>
        Friend Function CaptureSnapshot() As String
            Return SilaInvoiceDocumentPostingService.CaptureSnapshot(Connection.ConnectionString, FatoraIdValue, DocumentTypeValue, SnapshotKindValue)
        End Function
    End Class
End Class
