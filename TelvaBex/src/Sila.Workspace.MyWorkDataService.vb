' Loads the current user's recent documents for three workspace families (invoices, receipts and
' journals), optionally with a few KPI tiles. Static builders produce SQL for each family with a
' matching column shape, restricted to rows whose SaveUser is the current user. Each builder
' passes a date condition on @MyWorkFromDate to the family's scoped filter builder. Each public
' loader filters its inputs and builds the documents query. When the KPI context matches, it also
' gets a metrics query from the family's workspace data service and runs both in one batch. If
' that batch raises a SqlException not caused by cancellation, the documents query is re-run
' alone. KPI rows are then reduced to fixed slot lists.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Threading

Public NotInheritable Class SilaWorkspaceMyWorkDataService
    Public Const DocumentWindowDays As Integer = 90
    ''' <summary>
    ''' Emitted as the TOP(n) limit in all three documents queries, so each list holds at most this
    ''' many rows.
    ''' </summary>
    Public Const MaximumDocuments As Integer = 50
    ''' <summary>
    ''' Emitted into every StatusKind CASE, and the ORDER BY sorts pending rows (this value) ahead
    ''' of approved ones.
    ''' </summary>
    Public Const PendingStatusKind As Integer = 0
    Public Const ApprovedStatusKind As Integer = 1

    ''' <summary>
    ''' Status labels spliced into the SQL as N'' literals. Invoices use three, and receipts and
    ''' journals use a pending/approved pair each.
    ''' </summary>
    Private Const PendingStatusText As String = "لم تعتمد"
    Private Const ReservedStatusText As String = "حجز"
    Private Const ApprovedStatusText As String = "معتمدة"
    Private Const ReceiptPendingStatusText As String = "معلق"
    Private Const ReceiptApprovedStatusText As String = "معتمد"
    Private Const JournalPendingStatusText As String = "غير مرحل"
    Private Const JournalPostedStatusText As String = "مرحل"

    ''' <summary>
    ''' Each inner array is one KPI slot whose keys are tried in order until one is found. Only the
    ''' last invoice slot has a fallback key.
    ''' </summary>
    Private Shared ReadOnly InvoiceKpiSlots As String()() = {
        New String() {"ApprovedValue"},
        New String() {"ApprovedCount"},
        New String() {"WaitingCount"},
        New String() {"ApprovedOutstanding", "PartyCount"}
    }
    Private Shared ReadOnly OperationalKpiSlots As String()() = {
        New String() {"ApprovedCount"},
        New String() {"WaitingCount"},
        New String() {"DocumentCount"}
    }
    Private Shared ReadOnly ReceiptKpiSlots As String()() = {
        New String() {"ApprovedValue"},
        New String() {"ApprovedCount"},
        New String() {"WaitingCount"},
        New String() {"AccountCount"}
    }
    Private Shared ReadOnly JournalKpiSlots As String()() = {
        New String() {"PostedDebit"},
        New String() {"PostedCount"},
        New String() {"WaitingCount"},
        New String() {"UnbalancedCount"}
    }

    ''' <summary>
    ''' Private constructor: the class only exposes shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds the invoice documents query for the given sheet document types. Amount is selected
    ''' only when canViewAmounts is true, and callers reading the result must allow for that column
    ''' being absent.
    ''' </summary>
    Friend Shared Function BuildDocumentsQuery(documentTypes As IEnumerable(Of Integer), userNo As Long, canViewAmounts As Boolean) As String
        ' Non-positive and duplicate types are dropped and values are formatted invariantly, so
        ' the IN list contains only plain digits and commas.
        Dim typesText As String = String.Join(",",
            If(documentTypes, Enumerable.Empty(Of Integer)()).Where(Function(value) value > 0).Distinct().ToArray().Select(Function(value) value.ToString(CultureInfo.InvariantCulture)).ToArray())
        ' An empty list would yield "IN ()", which is invalid SQL. "0" keeps the statement valid.
        If typesText.Length = 0 Then
            typesText = "0"
        End If

        ' An invoice counts as pending if it is waiting or its FatoraType is 2. Both the
        ' StatusKind CASE and the ORDER BY reuse this text, so the two stay consistent.
        Dim pendingCondition As String = "ISNULL(f.DocumentWait,0)=1 OR ISNULL(f.FatoraType,0)=2"
        ' The fragment ends with a comma because LastSavedColumn also ends with one. With amounts
        ' hidden, LastSaved's comma leads straight into StatusText.
        Dim amountSelection As String = If(canViewAmounts,
            " CAST(ISNULL(f.FatoraAlsafy,0) AS decimal(38,3)) AS Amount,",
            String.Empty)

        ' StatusText checks DocumentWait before FatoraType, so a waiting row with FatoraType 2
        ' gets the pending label, not the reserved one. DocumentTypeName falls back to the sheet
        ' name when TblDocumentType has no row or an empty name. Rows are ordered pending first,
        ' then by newest date, then by highest FatoraID.
        Return "SELECT TOP(" & MaximumDocuments.ToString(CultureInfo.InvariantCulture) & ") " &
            "s.DocumentType AS DocumentType,f.FatoraID AS DocumentID,f.DocumentType AS SheetID, " &
            "COALESCE(NULLIF((SELECT TOP(1) dt.DocumentTypeName FROM TblDocumentType dt WHERE dt.DocumentType=s.DocumentType),N''),s.SheetName) AS DocumentTypeName, " &
            "ISNULL(CONVERT(nvarchar(50),f.DocumentNo),N'') AS DocumentNo,ISNULL(s.SheetName,N'') AS SheetName, " &
            "ISNULL(t.TreeName,N'') AS AccountName,f.DocumentDate," & LastSavedColumn("f") & amountSelection & " " &
            "CASE WHEN ISNULL(f.DocumentWait,0)=1 THEN N'" & PendingStatusText & "' WHEN ISNULL(f.FatoraType,0)=2 THEN N'" & ReservedStatusText & "' ELSE N'" & ApprovedStatusText & "' END AS StatusText, " &
            "CASE WHEN " & pendingCondition & " THEN " & PendingStatusKind.ToString(CultureInfo.InvariantCulture) & " ELSE " & ApprovedStatusKind.ToString(CultureInfo.InvariantCulture) & " END AS StatusKind " &
            "FROM TblFatora f JOIN TblSheet s ON s.SheetID=f.DocumentType LEFT JOIN TblTree t ON t.TreeID=f.TreeID " &
            "WHERE" & VelratoSalesWorkspaceDataService.BuildScopedDocumentFilter("f", "s", " AND f.DocumentDate>=@MyWorkFromDate", "s.DocumentType IN (" & typesText & ")") & " AND f.SaveUser=" & userNo.ToString(CultureInfo.InvariantCulture) & " " &
            "ORDER BY CASE WHEN " & pendingCondition & " THEN 0 ELSE 1 END,f.DocumentDate DESC,f.FatoraID DESC"
    End Function

    ''' <summary>
    ''' Receipt counterpart of BuildDocumentsQuery. The main difference is the TblTree join, whose
    ''' account column depends on the document type through ReceiptAccountIdExpression.
    ''' </summary>
    Friend Shared Function BuildReceiptDocumentsQuery(documentTypes As IEnumerable(Of Integer), userNo As Long, canViewAmounts As Boolean) As String
        Dim types As Integer() = (If(documentTypes, Enumerable.Empty(Of Integer)()).
            Where(Function(value) value > 0).
            Distinct().
            ToArray())
        Dim typesText As String = String.Join(",", types.Select(Function(value) value.ToString(CultureInfo.InvariantCulture)))
        If typesText.Length = 0 Then
            typesText = "0"
        End If

        ' Receipts have no reserved state. Only DocumentWait=1 is pending, so StatusText has two
        ' branches.
        Dim pendingCondition As String = "ISNULL(e.DocumentWait,0)=1"
        Dim amountSelection As String = If(canViewAmounts,
            " CAST(ISNULL(e.EsalAlQema,0) AS decimal(38,3)) AS Amount,",
            String.Empty)

        ' The same filtered types array feeds both the IN list and the account-column CASE, so the
        ' two always cover the same types.
        Return "SELECT TOP(" & MaximumDocuments.ToString(CultureInfo.InvariantCulture) & ") " &
          "s.DocumentType AS DocumentType,e.EsalID AS DocumentID,e.DocumentType AS SheetID, " &
          "COALESCE(NULLIF((SELECT TOP(1) dt.DocumentTypeName FROM TblDocumentType dt WHERE dt.DocumentType=s.DocumentType),N''),s.SheetName) AS DocumentTypeName, " &
          "ISNULL(CONVERT(nvarchar(50),e.DocumentNo),N'') AS DocumentNo,ISNULL(s.SheetName,N'') AS SheetName, " &
          "ISNULL(t.TreeName,N'') AS AccountName,e.DocumentDate," & LastSavedColumn("e") & amountSelection & " " &
          "CASE WHEN " & pendingCondition & " THEN N'" & ReceiptPendingStatusText & "' ELSE N'" & ReceiptApprovedStatusText & "' END AS StatusText, " &
          "CASE WHEN " & pendingCondition & " THEN " & PendingStatusKind.ToString(CultureInfo.InvariantCulture) & " ELSE " & ApprovedStatusKind.ToString(CultureInfo.InvariantCulture) & " END AS StatusKind " &
          "FROM TblEsal e JOIN TblSheet s ON s.SheetID=e.DocumentType LEFT JOIN TblTree t ON t.TreeID=" & ReceiptAccountIdExpression(types) & " " &
          "WHERE" & VelratoReceiptsWorkspaceDataService.BuildScopedDocumentFilter("e", "s", " AND e.DocumentDate>=@MyWorkFromDate", "s.DocumentType IN (" & typesText & ")") & " AND e.SaveUser=" & userNo.ToString(CultureInfo.InvariantCulture) & " " &
          "ORDER BY CASE WHEN " & pendingCondition & " THEN 0 ELSE 1 END,e.DocumentDate DESC,e.EsalID DESC"
    End Function

    ''' <summary>
    ''' Returns the SQL expression used to join TblTree, choosing a receipt column per document
    ''' type. For example, if types 5, 7 and 9 resolve so that 7 and 9 map to column X and 5 maps to
    ''' the default column D, the result is "CASE WHEN s.DocumentType IN (7,9) THEN e.X ELSE e.D
    ''' END".
    ''' </summary>
    Friend Shared Function ReceiptAccountIdExpression(documentTypes As IEnumerable(Of Integer)) As String
        ' Types are sorted before grouping, so each IN list is ascending and groups come out in
        ' order of their smallest member. This keeps the generated text stable for the same input.
        Dim groups As List(Of IGrouping(Of String, Integer)) = (
            If(documentTypes, Enumerable.Empty(Of Integer)()).
                Where(Function(value) value > 0).
                Distinct().
                OrderBy(Function(value) value).
                GroupBy(Function(value) VelratoWorkspaceReceiptAnalyticsContract.PrimaryAccountColumn(
                    VelratoWorkspaceReceiptAnalyticsContract.ResolvePerspective(
                        value,
                        VelratoWorkspaceReceiptAccountPerspective.Automatic))).
                ToList())
        ' The column for the Automatic perspective serves as the default ELSE branch.
        Dim primaryColumn As String =
            VelratoWorkspaceReceiptAnalyticsContract.PrimaryAccountColumn(
                VelratoWorkspaceReceiptAccountPerspective.Automatic)
        ' Groups already mapping to the default column are dropped (case-insensitive compare),
        ' since the ELSE branch covers them.
        Dim mappedGroups As List(Of IGrouping(Of String, Integer)) = (
            groups.
                Where(Function(group) Not String.Equals(group.Key, primaryColumn, StringComparison.OrdinalIgnoreCase)).
                ToList())
        ' When every type uses the default column, no CASE is emitted. The same applies to null or
        ' empty input.
        If mappedGroups.Count = 0 Then
            Return "e." & primaryColumn
        End If

        Dim expression As New StringBuilder("CASE")
        For Each group As IGrouping(Of String, Integer) In mappedGroups
            expression.Append(" WHEN s.DocumentType IN (")
            expression.Append(String.Join(",", group.Select(Function(value) value.ToString(CultureInfo.InvariantCulture)).ToArray()))
            expression.Append(") THEN e.").Append(group.Key)
        Next
        ' Types not listed in any WHEN branch fall through to the default column.
        expression.Append(" ELSE e.").Append(primaryColumn).Append(" END")
        Return expression.ToString()
    End Function

    ''' <summary>
    ''' Builds the journal documents query. It takes no type list and relies on the journals
    ''' service's header filter and line predicate for scoping.
    ''' </summary>
    Friend Shared Function BuildJournalDocumentsQuery(userNo As Long, canViewAmounts As Boolean) As String
        Dim waitCondition As String = "ISNULL(n.DocumentWait,0)=1"
        ' The amount is the sum of ma over the voucher's lines that pass the scoped line
        ' predicate. A voucher with no such lines gives 0 through the outer ISNULL.
        Dim amountSelection As String = If(canViewAmounts,
            " CAST(ISNULL((SELECT SUM(ISNULL(qd.ma,0)) FROM TblQaid qd WHERE qd.QaidID=n.QaidID AND " & VelratoJournalsWorkspaceDataService.BuildScopedLinePredicate("qd") & "),0) AS decimal(38,3)) AS Amount,",
            String.Empty)

        ' AccountName is the tree name of the scoped line with the largest positive ma, with ties
        ' broken by lowest IDNumber. It is empty if no line has a positive ma. The EXISTS clause
        ' keeps only vouchers that have at least one scoped line. QaidMalyID is an extra column
        ' that only this family returns.
        Return "SELECT TOP(" & MaximumDocuments.ToString(CultureInfo.InvariantCulture) & ") " &
            "s.DocumentType AS DocumentType,n.QaidID AS DocumentID,n.DocumentType AS SheetID,n.DocumentID AS QaidMalyID, " &
            "COALESCE(NULLIF((SELECT TOP(1) dt.DocumentTypeName FROM TblDocumentType dt WHERE dt.DocumentType=s.DocumentType),N''),s.SheetName) AS DocumentTypeName, " &
            "ISNULL(CONVERT(nvarchar(50),n.DocumentNo),N'') AS DocumentNo,ISNULL(s.SheetName,N'') AS SheetName, " &
            "ISNULL((SELECT TOP(1) ISNULL(NULLIF(t1.TreeName,N''),N'') FROM TblQaid q1 LEFT JOIN TblTree t1 ON t1.TreeID=q1.TreeID WHERE q1.QaidID=n.QaidID AND " & VelratoJournalsWorkspaceDataService.BuildScopedLinePredicate("q1") & " AND ISNULL(q1.ma,0)>0 ORDER BY ISNULL(q1.ma,0) DESC,q1.IDNumber),N'') AS AccountName,n.DocumentDate," & LastSavedColumn("n") & amountSelection & " " &
            "CASE WHEN " & waitCondition & " THEN N'" & JournalPendingStatusText & "' ELSE N'" & JournalPostedStatusText & "' END AS StatusText, " &
            "CASE WHEN " & waitCondition & " THEN " & PendingStatusKind.ToString(CultureInfo.InvariantCulture) & " ELSE " & ApprovedStatusKind.ToString(CultureInfo.InvariantCulture) & " END AS StatusKind " &
            "FROM TblQaidNo n JOIN TblSheet s ON s.SheetID=n.DocumentType " &
            "WHERE" & VelratoJournalsWorkspaceDataService.BuildScopedHeaderFilter("n", "s", " AND n.DocumentDate>=@MyWorkFromDate") &
            " AND EXISTS(SELECT 1 FROM TblQaid qx WHERE qx.QaidID=n.QaidID AND " & VelratoJournalsWorkspaceDataService.BuildScopedLinePredicate("qx") & ")" &
            " AND n.SaveUser=" & userNo.ToString(CultureInfo.InvariantCulture) & " " &
            "ORDER BY CASE WHEN " & waitCondition & " THEN 0 ELSE 1 END,n.DocumentDate DESC,n.QaidID DESC"
    End Function

    ''' <summary>
    ''' Fills slots in order, taking at most one metric per slot. Within a slot, the first key that
    ''' matches a metric (case-insensitive) decides the outcome. If that metric is hidden, or
    ''' sensitive while amounts are hidden, the slot stays empty and later keys are not tried. For
    ''' example, a sensitive ApprovedOutstanding with canViewAmounts false leaves the last invoice
    ''' slot empty even if PartyCount exists. PartyCount is used only when ApprovedOutstanding is
    ''' absent.
    ''' </summary>
    Private Shared Function SelectKpiSlots(metrics As List(Of VelratoWorkspaceMetric), slots As String()(), canViewAmounts As Boolean) As List(Of VelratoWorkspaceMetric)
        Dim selected As New List(Of VelratoWorkspaceMetric)()
        ' An empty list, not Nothing, is returned, so callers can read Count directly.
        If metrics Is Nothing OrElse metrics.Count = 0 OrElse slots Is Nothing Then
            Return selected
        End If

        For Each slot As String() In slots
            For Each key As String In slot
                Dim expectedKey As String = key
                Dim metric As VelratoWorkspaceMetric = metrics.FirstOrDefault(
                    Function(candidate) candidate IsNot Nothing AndAlso
                        String.Equals(candidate.Key, expectedKey, StringComparison.OrdinalIgnoreCase))
                If metric IsNot Nothing Then
                    If Not metric.IsVisible OrElse (metric.Sensitive AndAlso Not canViewAmounts) Then
                        Exit For
                    End If
                    selected.Add(metric)
                    Exit For
                End If
            Next
        Next
        Return selected
    End Function

    ''' <summary>
    ''' Copies the dashboard context at page 1 and clears search and drilldown, so KPIs describe the
    ''' whole document type and not the current filtered view.
    ''' </summary>
    Private Shared Function CreateMetricsContext(source As SilaWorkspaceDashboardContext, canViewAmounts As Boolean) As SilaWorkspaceDashboardContext
        Dim context As SilaWorkspaceDashboardContext = source.CopyForPage(1)
        context.SearchText = String.Empty
        context.DrilldownKey = String.Empty
        context.DrilldownValue = String.Empty
        ' Amounts are visible only if both the caller's flag and the source context allow them.
        context.CanViewAmounts = canViewAmounts AndAlso source.CanViewAmounts
        Return context
    End Function

    ''' <summary>
    ''' Chooses operational slots for the stock-documents mode and invoice slots otherwise. It is
    ''' only used by the invoice loader.
    ''' </summary>
    Private Shared Function SelectKpis(metrics As List(Of VelratoWorkspaceMetric), context As SilaWorkspaceDashboardContext, canViewAmounts As Boolean) As List(Of VelratoWorkspaceMetric)
        If metrics Is Nothing OrElse metrics.Count = 0 Then
            Return New List(Of VelratoWorkspaceMetric)()
        End If

        Dim slots As String()() = If(context.Mode = VelratoWorkspaceDashboardMode.StockDocuments,
            OperationalKpiSlots,
            InvoiceKpiSlots)
        Return SelectKpiSlots(metrics, slots, canViewAmounts)
    End Function

    ''' <summary>
    ''' Produces the LastSaved column: the edit date plus edit time if the edit date converts,
    ''' otherwise the save date plus save time. A missing or unconvertible time adds 0, giving
    ''' midnight of that date. If neither date converts, the result is NULL. The trailing comma is
    ''' part of the column-list layout described above.
    ''' </summary>
    Private Shared Function LastSavedColumn(aliasName As String) As String
        Return " COALESCE(TRY_CONVERT(datetime," & aliasName & ".EditDate)+ISNULL(TRY_CONVERT(datetime," & aliasName & ".EditTime),0),TRY_CONVERT(datetime," & aliasName & ".SaveDate)+ISNULL(TRY_CONVERT(datetime," & aliasName & ".SaveTime),0)) AS LastSaved,"
    End Function

    ''' <summary>
    ''' Returns an empty DataTable for a null set or an out-of-range index, so result.Documents is
    ''' never Nothing and a missing metrics table reads as zero rows.
    ''' </summary>
    Private Shared Function TableAt(dataSet As DataSet, index As Integer) As DataTable
        If dataSet Is Nothing OrElse index < 0 OrElse index >= dataSet.Tables.Count Then
            Return New DataTable()
        End If

        Return dataSet.Tables(index)
    End Function

    ''' <summary>
    ''' Loads invoice documents and, when kpiContext names one of the requested types, the sales
    ''' KPIs. This path runs its batch and fallback inline instead of using LoadFamilyAsync, because
    ''' KPI selection depends on the context mode.
    ''' </summary>
    Public Shared Async Function LoadInvoiceMyWorkAsync(
        documentTypes As IEnumerable(Of Integer),
        includeKpis As Boolean,
        canViewAmounts As Boolean,
        cancellationToken As CancellationToken,
        Optional kpiContext As SilaWorkspaceDashboardContext = Nothing) As Task(Of VelratoWorkspaceMyWorkResult)
        Dim result As New VelratoWorkspaceMyWorkResult()
        ' A user number of 0 still proceeds; only negative values return the empty result.
        Dim types As Integer() = (If(documentTypes, Enumerable.Empty(Of Integer)()).
            Where(Function(value) value > 0).
            Distinct().
            ToArray())
        Dim userNo As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        If types.Length = 0 OrElse userNo < 0 Then
            Return result
        End If

        cancellationToken.ThrowIfCancellationRequested()
        Dim documentsSql As String = BuildDocumentsQuery(types, userNo, canViewAmounts)
        ' The window starts at local midnight, DocumentWindowDays before today.
        Dim fromDate As New SqlParameter("@MyWorkFromDate", SqlDbType.DateTime) With {
            .Value = Date.Today.AddDays(-DocumentWindowDays)
        }
        Dim metricContext As SilaWorkspaceDashboardContext = Nothing
        Dim metricsSql As String = String.Empty
        ' KPIs run only for a positive kpiContext.DocumentType that is also among the filtered
        ' types. Otherwise metricsSql stays empty and only documents load.
        If includeKpis AndAlso
           kpiContext IsNot Nothing AndAlso
           kpiContext.DocumentType > 0 AndAlso
           types.Contains(kpiContext.DocumentType) Then
            metricContext = CreateMetricsContext(kpiContext, canViewAmounts)
            metricsSql = VelratoSalesWorkspaceDataService.BuildWorkspaceMetricsQuery(metricContext)
        End If

        If metricsSql.Length = 0 Then
            Dim documentsOnlySet As DataSet = Await VelratoReadOnlyDataLoader.ExecuteParameterizedDataSetBatchAsync(
                {documentsSql},
                {fromDate},
                45,
                cancellationToken).ConfigureAwait(False)
            result.Documents = TableAt(documentsOnlySet, 0)
            Return result
        End If

        ' Documents and invoice metrics execute together. If the metrics batch
        ' fails, fall back to documents-only instead of hiding useful rows.
        Dim batchParameters As New List(Of SqlParameter)(VelratoSalesWorkspaceDataService.WorkspaceMetricParameters(metricContext))
        ' The date parameter is appended after the metric parameters, so both statements in the
        ' batch can reference @MyWorkFromDate.
        batchParameters.Add(fromDate)
        Dim dataSet As DataSet
        Try
            dataSet = Await VelratoReadOnlyDataLoader.ExecuteParameterizedDataSetBatchAsync(
                {documentsSql, metricsSql},
                batchParameters,
                45,
                cancellationToken).ConfigureAwait(False)
        Catch ex As OperationCanceledException
            Throw
        Catch ex As SqlException When Not cancellationToken.IsCancellationRequested
            dataSet = Nothing
        End Try

        If dataSet Is Nothing Then
            Dim fallbackSet As DataSet = Await VelratoReadOnlyDataLoader.ExecuteParameterizedDataSetBatchAsync(
                {documentsSql},
                {fromDate},
                45,
                cancellationToken).ConfigureAwait(False)
            result.Documents = TableAt(fallbackSet, 0)
            Return result
        End If

        result.Documents = TableAt(dataSet, 0)
        ' The metrics query's first row is read. Zero rows leave Kpis unset.
        Dim metricsTable As DataTable = TableAt(dataSet, 1)
        If metricsTable.Rows.Count > 0 Then
            result.Kpis = SelectKpis(
                VelratoSalesWorkspaceDataService.ReadWorkspaceMetrics(metricContext, metricsTable.Rows(0)),
                metricContext,
                canViewAmounts)
            ' KpiDocumentType is set only when at least one slot was filled, so callers can tell
            ' whether KPIs belong to a type.
            If result.Kpis.Count > 0 Then
                result.KpiDocumentType = metricContext.DocumentType
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Receipt loader. It shares the batch-and-fallback flow through LoadFamilyAsync and selects
    ''' KPIs with ReceiptKpiSlots.
    ''' </summary>
    Public Shared Async Function LoadReceiptMyWorkAsync(
        documentTypes As IEnumerable(Of Integer),
        includeKpis As Boolean,
        canViewAmounts As Boolean,
        cancellationToken As CancellationToken,
        Optional kpiContext As SilaWorkspaceDashboardContext = Nothing) As Task(Of VelratoWorkspaceMyWorkResult)
        Dim result As New VelratoWorkspaceMyWorkResult()
        ' Types 11 and 1011 are excluded here, along with non-positive values and duplicates. They
        ' can therefore never be the KPI type either.
        Dim types As Integer() = (If(documentTypes, Enumerable.Empty(Of Integer)()).
            Where(Function(value) value > 0 AndAlso value <> 11 AndAlso value <> 1011).
            Distinct().
            ToArray())
        Dim userNo As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        If types.Length = 0 OrElse userNo < 0 Then
            Return result
        End If

        cancellationToken.ThrowIfCancellationRequested()
        Dim documentsSql As String = BuildReceiptDocumentsQuery(types, userNo, canViewAmounts)
        Dim context As SilaWorkspaceDashboardContext = Nothing
        Dim metricsSql As String = String.Empty
        If includeKpis AndAlso
           kpiContext IsNot Nothing AndAlso
           kpiContext.DocumentType > 0 AndAlso
           types.Contains(kpiContext.DocumentType) Then
            context = CreateMetricsContext(kpiContext, canViewAmounts)
            metricsSql = VelratoReceiptsWorkspaceDataService.BuildWorkspaceMetricsQuery(context)
        End If

        If metricsSql.Length = 0 Then
            ' Passing empty metrics SQL and a null reader makes LoadFamilyAsync run only the
            ' documents query.
            Return Await LoadFamilyAsync(result, documentsSql, String.Empty, Nothing, Nothing, 0, cancellationToken).ConfigureAwait(False)
        End If

        ' The reader lambda captures context, which is non-null on this path because metricsSql is
        ' only set together with it.
        Return Await LoadFamilyAsync(
            result,
            documentsSql,
            metricsSql,
            VelratoReceiptsWorkspaceDataService.WorkspaceMetricParameters(context),
            Function(row) SelectKpiSlots(VelratoReceiptsWorkspaceDataService.ReadWorkspaceMetrics(context, row), ReceiptKpiSlots, canViewAmounts),
            context.DocumentType,
            cancellationToken).ConfigureAwait(False)
    End Function

    ''' <summary>
    ''' Journal loader. It has no type input, and KPIs load only when the context's DocumentType is
    ''' exactly 11.
    ''' </summary>
    Public Shared Async Function LoadJournalMyWorkAsync(
        includeKpis As Boolean,
        canViewAmounts As Boolean,
        cancellationToken As CancellationToken,
        Optional kpiContext As SilaWorkspaceDashboardContext = Nothing) As Task(Of VelratoWorkspaceMyWorkResult)
        Dim result As New VelratoWorkspaceMyWorkResult()
        Dim userNo As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        If userNo < 0 Then
            Return result
        End If

        cancellationToken.ThrowIfCancellationRequested()
        Dim documentsSql As String = BuildJournalDocumentsQuery(userNo, canViewAmounts)
        Dim context As SilaWorkspaceDashboardContext = Nothing
        Dim metricsSql As String = String.Empty
        If includeKpis AndAlso kpiContext IsNot Nothing AndAlso kpiContext.DocumentType = 11 Then
            context = CreateMetricsContext(kpiContext, canViewAmounts)
            metricsSql = VelratoJournalsWorkspaceDataService.BuildWorkspaceMetricsQuery(context)
        End If

        If metricsSql.Length = 0 Then
            Return Await LoadFamilyAsync(result, documentsSql, String.Empty, Nothing, Nothing, 0, cancellationToken).ConfigureAwait(False)
        End If

        Return Await LoadFamilyAsync(
            result,
            documentsSql,
            metricsSql,
            VelratoJournalsWorkspaceDataService.WorkspaceMetricParameters(context),
            Function(row) SelectKpiSlots(VelratoJournalsWorkspaceDataService.ReadWorkspaceMetrics(context, row), JournalKpiSlots, canViewAmounts),
            context.DocumentType,
            cancellationToken).ConfigureAwait(False)
    End Function

    ''' <summary>
    ''' Shared runner for the receipt and journal loaders. It runs documents and metrics together
    ''' when both SQL and a KPI reader are supplied. It falls back to documents alone on a
    ''' non-cancellation SqlException, or when no metrics were requested.
    ''' </summary>
    Private Shared Async Function LoadFamilyAsync(
        result As VelratoWorkspaceMyWorkResult,
        documentsSql As String,
        metricsSql As String,
        metricParameters As IEnumerable(Of SqlParameter),
        readKpis As Func(Of DataRow, List(Of VelratoWorkspaceMetric)),
        kpiDocumentType As Integer,
        cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceMyWorkResult)
        Dim fromDate As New SqlParameter("@MyWorkFromDate", SqlDbType.DateTime) With {
            .Value = Date.Today.AddDays(-DocumentWindowDays)
        }

        Dim dataSet As DataSet = Nothing
        ' Both conditions are required. Empty metrics SQL or a null reader skips the batch, and
        ' dataSet stays Nothing, which routes to the documents-only path below.
        If Not String.IsNullOrEmpty(metricsSql) AndAlso readKpis IsNot Nothing Then
            Dim batchParameters As New List(Of SqlParameter)(
                If(metricParameters, Enumerable.Empty(Of SqlParameter)()))
            batchParameters.Add(fromDate)
            Try
                dataSet = Await VelratoReadOnlyDataLoader.ExecuteParameterizedDataSetBatchAsync(
                    {documentsSql, metricsSql},
                    batchParameters,
                    45,
                    cancellationToken).ConfigureAwait(False)
            Catch exception As OperationCanceledException
                Throw
            Catch exception As SqlException When Not cancellationToken.IsCancellationRequested
                dataSet = Nothing
            End Try
        End If

        If dataSet Is Nothing Then
            ' A fresh SqlParameter is built for this call instead of reusing fromDate, which was
            ' already handed to the batch call's parameter list.
            Dim fallbackFromDate As New SqlParameter("@MyWorkFromDate", SqlDbType.DateTime) With {
                .Value = Date.Today.AddDays(-DocumentWindowDays)
            }
            dataSet = Await VelratoReadOnlyDataLoader.ExecuteParameterizedDataSetBatchAsync(
                {documentsSql},
                {fallbackFromDate},
                45,
                cancellationToken).ConfigureAwait(False)
            result.Documents = TableAt(dataSet, 0)
            Return result
        End If

        result.Documents = TableAt(dataSet, 0)
        Dim metricsTable As DataTable = TableAt(dataSet, 1)
        If metricsTable.Rows.Count > 0 Then
            ' A reader that returns Nothing is normalized to an empty list, so result.Kpis is
            ' never Nothing once a metrics row exists.
            result.Kpis = readKpis(metricsTable.Rows(0))
            If result.Kpis Is Nothing Then
                result.Kpis = New List(Of VelratoWorkspaceMetric)()
            End If
            ' As in the invoice loader, the KPI document type is recorded only when at least one
            ' metric survived slot selection.
            If result.Kpis.Count > 0 Then
                result.KpiDocumentType = kpiDocumentType
            End If
        End If
        Return result
    End Function
End Class
