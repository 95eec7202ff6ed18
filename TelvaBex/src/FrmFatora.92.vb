' Reads data for item entry and invoice expenses, either through synchronous OBJ helpers or
' through an async read-only loader. GetItemEntryDataTableAsync is the shared read path, and the
' value, existence and column-cache helpers build on it. Async reads are tied to the connection
' string captured when they start, so a company switch either cancels them or rejects their
' results. RefreshInvoiceExpenseUiAsync stamps each expense read with a new version plus its
' invoice, document type, connection and form type. It installs the results only if
' IsCurrentInvoiceExpenseRead still matches, and reports the outcome through a
' TaskCompletionSource.
Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm
    Private Async Function GetItemEntryDataTableAsync(ByVal useAsyncReader As Boolean, ByVal queryString As String, Optional ByVal parameters As IList(Of SqlClient.SqlParameter) = Nothing) As Task(Of DataTable)
        If Not useAsyncReader Then
            If parameters Is Nothing Then
                Return OBJ.GetDataTable(queryString)
            End If
            ' The synchronous parameterized path opens its own connection from OBJ's connection
            ' string; the adapter's Fill opens and closes it.
            Dim dt = New DataTable()
            Using cn = New SqlClient.SqlConnection(OBJ.SQLconn.ConnectionString)
                Using cmd = New SqlClient.SqlCommand(queryString, cn)
                    Using da = New SqlClient.SqlDataAdapter(cmd)
                        cmd.CommandTimeout = InvoiceMinimumRowHeight
                        For Each parameter In parameters
                            ' A SqlParameter can belong to only one command's collection, so each
                            ' one is cloned and the caller's list stays reusable for later
                            ' commands.
                            cmd.Parameters.Add(CType(CType(parameter, ICloneable).Clone(), SqlClient.SqlParameter))
                        Next
                        da.Fill(dt)
                    End Using
                End Using
            End Using
            Return dt
        End If
        EnsureInvoiceEntryCompanyCurrent()
        Dim connectionContext = OBJ.SQLconn.ConnectionString
        Using cancellationInfrastructure = New Threading.CancellationTokenSource()
            ' Invoice-entry reads must follow company rebinding instead of
            ' surviving it until the global command timeout callback fires.
            Using cancellationWatchdog = New Timer With {.Interval = 100}
                ' When an outer _invoiceEntryReadCancellation exists, its token is used and the
                ' watchdog is never started. The local source then goes unused, and a company
                ' change is caught only by the check after the read.
                Dim cancellation = If(_invoiceEntryReadCancellation Is Nothing, cancellationInfrastructure.Token, _invoiceEntryReadCancellation.Token)
                AddHandler cancellationWatchdog.Tick, Sub()
                    ' Every 100 ms the watchdog compares the captured connection string with the
                    ' live one and cancels the read as soon as they differ.
                    If connectionContext <> OBJ.SQLconn.ConnectionString Then
                        cancellationInfrastructure.Cancel()
                    End If
                End Sub
                If _invoiceEntryReadCancellation Is Nothing Then
                    cancellationWatchdog.Start()
                End If
                Dim readWatch = Stopwatch.StartNew()
                ' The count is incremented before the Try block, so failed and cancelled reads are
                ' counted too.
                _invoiceEntryReadCount += 1
                ' An exception replaces this with its type name, for example
                ' OperationCanceledException, and the Finally block traces that outcome with the
                ' elapsed time.
                Dim readOutcome = "completed"
                Try
                    Dim table As DataTable
                    If parameters Is Nothing Then
                        table = Await VelratoReadOnlyDataLoader.ExecuteCapturedDataTableAsync(queryString, connectionContext, InvoiceMinimumRowHeight, cancellation)
                    Else
                        table = Await VelratoReadOnlyDataLoader.ExecuteCapturedParameterizedDataTableAsync(queryString, connectionContext, parameters, InvoiceMinimumRowHeight, cancellation)
                    End If
                    ' The company may change while the await is suspended, so the context is
                    ' checked again before the table is returned.
                    EnsureInvoiceEntryCompanyCurrent()
                    If connectionContext <> OBJ.SQLconn.ConnectionString Then
                        ' A global company rebind replaces the connection variable.
                        Throw New OperationCanceledException("Invoice company context changed.")
                    End If
                    Return table
                Catch ex As Exception
                    readOutcome = ex.GetType().Name
                    Throw
                Finally
                    cancellationWatchdog.Stop()
                    TraceInvoiceEntryPhase("read", readWatch, readOutcome)
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Async Sub cannot be awaited, so callers learn the result through completion. TrySetResult
    ''' keeps only the first result: an exception sets False, and the later True attempt in Finally
    ''' is ignored. A superseded read leaves readCompleted False.
    ''' </summary>
    Private Async Sub RefreshInvoiceExpenseUiAsync(ByVal invoice As Long, ByVal sheet As Long, ByVal connection As String, ByVal completion As TaskCompletionSource(Of Boolean))
        ' The grid row and visible total change before the database read; legacy
        ' fallback must stay live until the current manual snapshot is definitive.
        Dim readVersion As Integer = 0
        ' These are declared before the Try block so that Catch and Finally see defined values
        ' even if the Try fails early.
        Dim readFormType As Integer = 0
        Dim readCompleted As Boolean = False
        Try
            Dim readRequest As New ExpenseReadRequest(invoice, sheet, connection)
            Dim request = New ExpenseReadSnapshot(readRequest)
            ' If _expenseVersion is 4, this read takes version 5. A later call takes 6 and makes
            ' this read stale.
            readVersion = _expenseVersion + 1
            _expenseVersion = readVersion
            _expenseLegacySourceVersion += 1
            ' A repair/save may legitimately wait behind an earlier database
            ' write. Once an expense request owns a version, normalization of the
            ' legacy portion is complete; only explicit reload/repair versions
            ' switch back to a pending fallback. Otherwise the UI can suppress
            ' legacy charge/credit rows while the pending manual read is waiting
            ' behind an unrelated save.
            _legacySourceApplicationTask = Task.FromResult(True)
            readFormType = CInt(FormType_Number)
            ' A cancelled self-heal may arrive after the user has already moved
            ' to another invoice/document. Installing the stale payload would
            ' rebind the editor/advisor to the wrong allocation key.
            If _expenseInvoice <> request.Request.Invoice OrElse _expenseDocumentType <> request.Request.DocumentType OrElse _
                    Not String.Equals(_expenseConnection, request.Request.Connection, StringComparison.Ordinal) Then
                ' Percentages and manual amounts are cleared only when the invoice, document type
                ' or connection changes. Reloading the same invoice keeps what the user entered.
                _expensePercentages.Clear()
                _expenseManualAmounts.Clear()
            End If
            ' The pending state is shown before the background read starts.
            _expenseReadPending = True
            _expenseReadFailed = False
            _expenseStatus.Text = "جاري قراءة المصروفات..."
            ApplyInvoiceExpenseUiState()
            request.Lines = Nothing
            ' ReadLegacyExpenses runs on the thread pool. The continuation resumes on the captured
            ' UI context, where the grid and fields below are updated.
            Await Task.Run(AddressOf request.ReadLegacyExpenses)
            ' A read that has been superseded drops its results silently, and completion then
            ' receives False.
            If IsCurrentInvoiceExpenseRead(readVersion, request.Request.Invoice, request.Request.DocumentType, request.Request.Connection, readFormType) Then
                ' The updating flag is set while binding and reset in Finally, even if binding
                ' throws.
                _expenseUpdating = True
                Try
                    ' Preserve the request snapshot while giving the grid its own instances.
                    _expenseExpected = request.Lines.Select(Function(line) SilaInvoiceExpenseGridUi.CloneLine(line)).ToList()
                    _expenseEntry.SetConnectionContext(request.Request.Connection)
                    _expenseEntry.BindLines(request.Lines)
                    _expenseLegacyTotal = request.LegacyTotal
                    _expenseLegacySourceCount = request.LegacySourceCount
                    _expenseQaidLocked = request.QaidLocked
                    _expenseMode.SelectedIndex = CInt(request.ManualRows)
                    _expenseInvoice = request.Request.Invoice
                    _expenseDocumentType = request.Request.DocumentType
                    _expenseFormType = readFormType
                    _expenseConnection = request.Request.Connection
                    _expenseDirty = False
                Finally
                    _expenseUpdating = False
                End Try
                _expenseReadPending = False
                _expenseReportedReadFailure = Nothing
                ' Allocation inputs are cleared only after the new lines and key are installed,
                ' and the totals are then recomputed from that state.
                ClearAllocationInputsForRemovedInvoiceExpenses()
                RefreshExpenseTotalsAndAllocation()
                readCompleted = True
            End If
        Catch ex As Exception
            completion.TrySetResult(False)
            ' A failure is shown only while this read is still current, so an older read cannot
            ' overwrite a newer read's status.
            If IsCurrentInvoiceExpenseRead(readVersion, invoice, sheet, connection, readFormType) Then
                _expenseReadFailed = True
                _expenseStatus.Text = VelratoFailureDiagnostics.CustomerFailureMessage(
                    ex,
                    "FrmFatora.RefreshInvoiceExpenseUiAsync",
                    "تعذر قراءة المصروفات: " & ex.Message)
                ReportInvoiceExpenseReadFailure(connection, invoice, sheet, _expenseStatus.Text)
            End If
        Finally
            ' The UI state is reapplied for success or failure only if this read still owns the
            ' current version.
            If IsCurrentInvoiceExpenseRead(readVersion, invoice, sheet, connection, readFormType) Then
                _expenseReadPending = False
                Try
                    ApplyInvoiceExpenseUiState()
                Catch ex As Exception
                    ' If applying the UI state fails, an otherwise successful read is reported as
                    ' False.
                    readCompleted = False
                    completion.TrySetResult(False)
                    _expenseReadFailed = True
                    _expenseStatus.Text = "تعذر تحديث حالة واجهة المصروفات: " & ex.Message
                    ReportInvoiceExpenseReadFailure(connection, invoice, sheet, _expenseStatus.Text)
                End Try
            End If
            completion.TrySetResult(readCompleted)
        End Try
    End Sub

    Private Async Function ItemEntrySearchColumnsAsync(ByVal useAsyncHeader As Boolean) As Task(Of HashSet(Of String))
        ' The cache key is the connection string, so each company keeps its own column set.
        Dim connectionContext = OBJ.SQLconn.ConnectionString
        SyncLock ItemEntrySearchColumnsByCompany
            Dim cached As HashSet(Of String) = Nothing
            If ItemEntrySearchColumnsByCompany.TryGetValue(connectionContext, cached) Then
                Return cached
            End If
        End SyncLock
        ' The lock is not held during the query. Two concurrent callers may both query, and the
        ' later one overwrites the cache with an equivalent set.
        Dim dt = Await GetItemEntryDataTableAsync(useAsyncHeader, "SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItem')")
        ' Column names are compared case-insensitively, matching how SQL Server usually treats
        ' identifiers.
        Dim columns = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If Not IsNothing(dt) Then
            For Each dr As DataRow In dt.Rows
                columns.Add(Convert.ToString(dr(0)))
            Next
        End If
        ' An empty result is not cached, so a missing dbo.TblItem returns an empty set and the
        ' next call queries again.
        If columns.Count > 0 Then
            SyncLock ItemEntrySearchColumnsByCompany
                ItemEntrySearchColumnsByCompany(connectionContext) = columns
            End SyncLock
        End If
        Return columns
    End Function

    ''' <summary>
    ''' The synchronous path delegates to OBJ.GetValue. The async path reads only the first row.
    ''' </summary>
    Private Async Function GetItemEntryValueAsync(ByVal useAsyncReader As Boolean, ByVal queryString As String, ByVal columnName As String) As Task(Of String)
        If Not useAsyncReader Then
            Return OBJ.GetValue(queryString, columnName)
        End If
        Dim dt = Await GetItemEntryDataTableAsync(True, queryString)
        ' A missing table, zero rows or a NULL in the column all give String.Empty.
        If dt Is Nothing OrElse dt.Rows.Count = 0 OrElse dt.Rows(0).IsNull(columnName) Then
            Return String.Empty
        End If
        ' Formatting uses the current culture, so decimals and dates follow the user's regional
        ' settings.
        Return Convert.ToString(dt.Rows(0)(columnName), Globalization.CultureInfo.CurrentCulture)
    End Function

    Private Async Function CheckItemEntryRecordExistsAsync(ByVal useAsyncReader As Boolean, ByVal queryString As String) As Task(Of Boolean)
        If Not useAsyncReader Then
            Return OBJ.CheckRecordExsist(queryString)
        End If
        Dim dt = Await GetItemEntryDataTableAsync(True, queryString)
        ' Any returned row counts as existing, and a Nothing table counts as not existing.
        Return dt IsNot Nothing AndAlso dt.Rows.Count > 0
    End Function

End Class
