' Sends SQL writes from invoice item entry down one of four routes, checked in this order: a
' read-only message when a deleted document is shown, the manufacturing batch writer when the
' manufacturing batch UI is active and any statement mentions TblFatoraHaraka, an invoice-scoped
' mutation batch when the invoice ID field holds a positive number, and otherwise plain command
' execution. The three functions branch the same way and differ only in whether they take one
' statement, a list of statements, or a primary list plus a dependent list. With useAsyncWriter
' set, the company context is checked before routing and again after each awaited write.
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Invoice Entry Execution"
    Private Async Function RunItemEntrySqlCommandAsync(useAsyncWriter As Boolean, queryString As String) As Task(Of String)
        If useAsyncWriter Then
            EnsureInvoiceEntryCompanyCurrent()
        End If
        ' This check runs before any routing, so a shown deleted document never reaches a writer
        ' and the caller gets a message string instead of an exception.
        If DeletedDocumentShown() Then
            Return DeletedDocumentReadOnlyMessage
        End If
        ' The table-name match is a case-insensitive substring test, so any statement text
        ' containing the name, even in a comment or alias, selects the manufacturing route.
        If IsManufacturingBatchUiActive AndAlso queryString.IndexOf("TblFatoraHaraka", StringComparison.OrdinalIgnoreCase) >= 0 Then
            Return Await RunManufacturingBatchRawSqlAsync(useAsyncWriter, New String() {queryString})
        End If
        ' For example, FatoraID text "125" parses to 125, which is above zero, so the writes go
        ' out as one mutation batch for invoice 125 and DocumentType_Sheet, while a value of 0
        ' falls through to plain execution.
        If OBJ.ToDec(FatoraID.Text, Nothing) > 0 Then
            Dim mutationTask = OBJ.InvoiceMutationBatchAsync(CLng(OBJ.ToDec(FatoraID.Text, Nothing)), CLng(DocumentType_Sheet), New String() {queryString})
            ' The counter goes up as soon as the task has started, on both the sync and async
            ' routes, so it counts issued writes rather than successful ones.
            _invoiceEntryWriteCount += 1
            If useAsyncWriter Then
                Dim invoiceResult = Await mutationTask
                ' The company context is checked again after the await because it may have changed
                ' while the write was pending.
                EnsureInvoiceEntryCompanyCurrent()
                Return invoiceResult
            End If
            ' Synchronous callers block here, and GetAwaiter().GetResult() rethrows the task's own
            ' exception rather than an AggregateException.
            Return mutationTask.GetAwaiter().GetResult()
        End If
        If useAsyncWriter Then
            EnsureInvoiceEntryCompanyCurrent()
            _invoiceEntryWriteCount += 1
            Dim sw = Stopwatch.StartNew()
            Try
                Dim commandResult = Await OBJ.SqlCommandAsync(queryString)
                EnsureInvoiceEntryCompanyCurrent()
                Return commandResult
            Finally
                ' Finally makes the timing trace run even when the command throws, although the
                ' phase is still logged as "completed".
                TraceInvoiceEntryPhase("command", sw, "completed")
            End Try
        End If

        ' The synchronous plain route neither increments _invoiceEntryWriteCount nor traces
        ' timing.
        Return OBJ.SqlCommand(queryString, False)
    End Function

    Private Async Function RunItemEntrySqlBatchAsync(useAsyncWriter As Boolean, statements As IEnumerable(Of String)) As Task(Of String)
        If useAsyncWriter Then
            EnsureInvoiceEntryCompanyCurrent()
        End If
        If DeletedDocumentShown() Then
            Return DeletedDocumentReadOnlyMessage
        End If
        If IsManufacturingBatchUiActive Then
            ' The sequence is materialised once, so the match test and the writer both read the
            ' same array instead of enumerating the caller's sequence twice.
            Dim statementArray = statements.ToArray()
            If statementArray.Any(Function(sql) sql.IndexOf("TblFatoraHaraka", StringComparison.OrdinalIgnoreCase) >= 0) Then
                Return Await RunManufacturingBatchRawSqlAsync(useAsyncWriter, statementArray)
            End If
        End If
        If OBJ.ToDec(FatoraID.Text, Nothing) > 0 Then
            Dim mutationTask = OBJ.InvoiceMutationBatchAsync(CLng(OBJ.ToDec(FatoraID.Text, Nothing)), CLng(DocumentType_Sheet), statements)
            _invoiceEntryWriteCount += 1
            If useAsyncWriter Then
                Dim invoiceResult = Await mutationTask
                EnsureInvoiceEntryCompanyCurrent()
                Return invoiceResult
            End If
            Return mutationTask.GetAwaiter().GetResult()
        End If
        If useAsyncWriter Then
            EnsureInvoiceEntryCompanyCurrent()
            _invoiceEntryWriteCount += 1
            Dim sw = Stopwatch.StartNew()
            Try
                Dim batchResult = Await OBJ.SqlCommandBatchAsync(statements)
                EnsureInvoiceEntryCompanyCurrent()
                Return batchResult
            Finally
                TraceInvoiceEntryPhase("batch", sw, "completed")
            End Try
        End If

        Return OBJ.SqlCommandBatch(statements)
    End Function

    Private Async Function RunItemEntrySqlDependentBatchAsync(useAsyncWriter As Boolean,
                                                              primaryStatements As IEnumerable(Of String),
                                                              dependentStatements As IEnumerable(Of String)) As Task(Of String)
        If useAsyncWriter Then
            EnsureInvoiceEntryCompanyCurrent()
        End If
        If DeletedDocumentShown() Then
            Return DeletedDocumentReadOnlyMessage
        End If
        If IsManufacturingBatchUiActive Then
            ' Concatenating primary before dependent statements keeps their execution order when
            ' they are handed to the manufacturing writer.
            Dim allStatements = primaryStatements.Concat(dependentStatements).ToArray()
            If allStatements.Any(Function(sql) sql.IndexOf("TblFatoraHaraka", StringComparison.OrdinalIgnoreCase) >= 0) Then
                Return Await RunManufacturingBatchRawSqlAsync(useAsyncWriter, allStatements)
            End If
        End If
        If OBJ.ToDec(FatoraID.Text, Nothing) > 0 Then
            ' The mutation route receives one flat sequence, so only
            ' SqlCommandDependentBatch(Async) sees the primary/dependent split.
            Dim mutationTask = OBJ.InvoiceMutationBatchAsync(CLng(OBJ.ToDec(FatoraID.Text, Nothing)), CLng(DocumentType_Sheet),
                                                             primaryStatements.Concat(dependentStatements))
            _invoiceEntryWriteCount += 1
            If useAsyncWriter Then
                Dim invoiceResult = Await mutationTask
                EnsureInvoiceEntryCompanyCurrent()
                Return invoiceResult
            End If
            Return mutationTask.GetAwaiter().GetResult()
        End If
        If useAsyncWriter Then
            EnsureInvoiceEntryCompanyCurrent()
            _invoiceEntryWriteCount += 1
            Dim sw = Stopwatch.StartNew()
            Try
                Dim dependentResult = Await OBJ.SqlCommandDependentBatchAsync(primaryStatements, dependentStatements)
                EnsureInvoiceEntryCompanyCurrent()
                Return dependentResult
            Finally
                TraceInvoiceEntryPhase("dependent-batch", sw, "completed")
            End Try
        End If

        Return OBJ.SqlCommandDependentBatch(primaryStatements, dependentStatements)
    End Function

#End Region

End Class
