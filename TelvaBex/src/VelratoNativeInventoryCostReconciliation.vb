' Builds a reconciliation table that compares, for each document-and-store group of inventory
' movements on sheets of form type 1 or 3 within a date range, the saved movement cost with the
' amount on the linked journal leg. Read checks the inputs and the user's scope, then runs several
' queries: grouped visible rows, per-row source values, selected groups, unfiltered totals,
' document headers, journal legs and mapped legs in batches, and accepted correction links. All of
' these are indexed by GroupKey strings. EvaluateGroup then applies an ordered chain of checks to
' each selected group, helped by LegInvalidReason, DimensionsAgree and SavedMovementValue. It
' returns either an empty string with both amounts, or a reason that becomes the row's state.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

''' <summary>
''' Holds only shared members; the private constructor prevents instances.
''' </summary>
Friend NotInheritable Class VelratoNativeInventoryCostReconciliation

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A value of 0 for item, store, cost, project or branch means no filter. Cost and store may be
    ''' replaced by the user's pinned values, and branch 0 may become the work branch. The returned
    ''' table has one row per selected group, plus summary counts in ExtendedProperties.
    ''' </summary>
    Friend Shared Function Read(context As VelratoReportStudioContext,
                                fromDate As Date,
                                toDate As Date,
                                item As Long,
                                store As Long,
                                cost As Long,
                                project As Long,
                                branch As Long,
                                cancellation As Threading.CancellationToken) As DataTable
        ' Year 9999 is rejected because every query adds a day with DATEADD(day,1,@to), which
        ' could run past the SQL date range. Negative ids are rejected because 0 already means
        ' all.
        If fromDate.Date > toDate.Date OrElse toDate.Year = 9999 OrElse
           item < 0 OrElse store < 0 OrElse cost < 0 OrElse project < 0 OrElse branch < 0 Then
            Throw New ArgumentException("فترة أو اختيار غير صالح.")
        End If

        Dim result As DataTable
        Using SilaReportStudioService.EnterActor(context)
            SilaReportStudioService.Demand(context)
            If Not context.ReportAllowed("BarMakhzonHaraka") OrElse
               Not VelratoModuleAccessService.ScopeAvailable("Inventory") Then
                Throw New UnauthorizedAccessException("تقرير حركة المخزون غير متاح لهذا المستخدم.")
            End If
            If Not SilaInventoryReportQueryPolicy.CanViewCosts() Then
                Throw New UnauthorizedAccessException("عرض تكلفة المخزون غير متاح لهذا المستخدم.")
            End If

            ' A user pinned to a cost centre can only ask for that centre or for 0. Either way the
            ' filter is forced to it: with user cost 7, a request of 0 becomes 7, and a request of
            ' 9 throws.
            If context.UserRow IsNot Nothing Then
                Dim userCost = InventoryScopeNumber(context.UserRow, "TreeCostID")
                If userCost > 0 Then
                    If cost > 0 AndAlso cost <> userCost Then
                        Throw New UnauthorizedAccessException("مركز التكلفة خارج نطاق حركة المخزون للمستخدم.")
                    End If
                    cost = userCost
                End If
                ' The store is pinned the same way, but only when the user's ChangeStore value is
                ' 0 or null.
                Dim userStore = InventoryScopeNumber(context.UserRow, "StoreID")
                If userStore > 0 AndAlso InventoryScopeNumber(context.UserRow, "ChangeStore") = 0 Then
                    If store > 0 AndAlso store <> userStore Then
                        Throw New UnauthorizedAccessException("المخزن خارج نطاق المستخدم.")
                    End If
                    store = userStore
                End If
            ElseIf context.Actor <> 0 Then
                Throw New UnauthorizedAccessException("تعذر تحديد نطاق المستخدم.")
            End If
            ' These visibility checks run after narrowing, so a cost centre pinned from the user
            ' row must also be visible.
            If cost > 0 AndAlso Not SilaReportDimensions.CostCentersVisible() Then
                Throw New UnauthorizedAccessException("مراكز التكلفة غير متاحة.")
            End If
            If project > 0 AndAlso Not SilaReportDimensions.ProjectsVisible() Then
                Throw New UnauthorizedAccessException("المشاريع غير متاحة.")
            End If

            ' Zero filters are passed as Nothing so that only real cost and project selections are
            ' validated.
            SilaReportStudioDimensionValidation.Demand(context, If(cost > 0, cost, CType(Nothing, Long?)), If(project > 0, project, CType(Nothing, Long?)))

            ' A branch of 0 stays "all branches" only for users who may see all branches;
            ' otherwise the work branch is used.
            If branch = 0 AndAlso Not context.SeeAllBranches Then branch = context.WorkBranch
            Dim scope = SilaFinancialStatementsScopedRead.CaptureScope(context.Source, branch)
            If scope.Denied Then Throw New UnauthorizedAccessException(scope.UnavailableReason)
            If scope.UnavailableReason <> "" Then Throw New InvalidOperationException(scope.UnavailableReason)
            Dim scopeParams As List(Of SqlParameter) = Nothing
            ' The filter's parameters come back through scopeParams and are merged into the shared
            ' list, so every query that appends filter has them.
            Dim filter = scope.BuildFilter("f.BranchID", "@inventoryBranch", scopeParams)
            ' The access fragment is part of extraWhere. The unfiltered totals query leaves it
            ' out, so comparing the two counts shows whether the user can see every row of a
            ' group.
            Dim activityAccess = SilaInventoryReportQueryPolicy.MovementAccessFilterCaptured("f", "h", context.Subject, context.UserRow)
            activityAccess &= SilaItemMasterQueryHelper.StandardItemIdFilter(context.Source, "h.ItemID")
            ' This list is shared by every query. Each call receives a fresh array through
            ' ToArray, and parameters added later (such as @privacyLevel) reach every query built
            ' after that point.
            Dim parameters As New List(Of SqlParameter) From {
                New SqlParameter("@item", SqlDbType.BigInt) With {.Value = item},
                New SqlParameter("@store", SqlDbType.BigInt) With {.Value = store},
                New SqlParameter("@cost", SqlDbType.BigInt) With {.Value = cost},
                New SqlParameter("@project", SqlDbType.BigInt) With {.Value = project},
                New SqlParameter("@from", SqlDbType.Date) With {.Value = fromDate.Date},
                New SqlParameter("@to", SqlDbType.Date) With {.Value = toDate.Date}
            }
            parameters.AddRange(scopeParams)

            ' CompleteRead is reached only after every check below has passed, including the final
            ' privacy re-check.
            Using reads = SilaCapturedFinancialRead.Begin(context)
                cancellation.ThrowIfCancellationRequested()
                ' When a privacy level applies, both document tables must have an enabled filter
                ' predicate (predicate_type 0); anything other than exactly two distinct target
                ' objects stops the report. Rows are then limited to a DocumentClassification no
                ' higher than the session level.
                Dim privacyLevel = SilaNativeJournalAnalysis.DemandPrivacySession(context)
                Dim privacyFilter = ""
                If privacyLevel >= 0 Then
                    If Convert.ToInt32(SilaCapturedFinancialRead.Scalar(context.Source,
                        "SELECT COUNT(DISTINCT p.target_object_id) " &
                        "FROM sys.security_predicates p JOIN sys.security_policies s ON s.object_id=p.object_id " &
                        "WHERE s.is_enabled=1 AND p.predicate_type=0 " &
                        "AND p.target_object_id IN(OBJECT_ID(N'dbo.TblFatora'),OBJECT_ID(N'dbo.TblFatoraHaraka'))",
                        New SqlParameter() {}, False), CultureInfo.InvariantCulture) <> 2 Then
                        Throw New InvalidOperationException("لم يكتمل إعداد حماية مستندات المخزون.")
                    End If
                    privacyFilter = " AND ISNULL(f.DocumentClassification,0)<=@privacyLevel"
                    parameters.Add(New SqlParameter("@privacyLevel", SqlDbType.Int) With {.Value = privacyLevel})
                End If
                ' The existence checks use the shared parameter list; a count other than exactly 1
                ' is treated as not found.
                If item > 0 AndAlso Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source,
                    "SELECT COUNT_BIG(*) FROM dbo.TblItem WHERE ItemID=@item AND ISNULL(Del,0)<>1",
                    parameters.ToArray, False), CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("الصنف غير موجود.")
                If store > 0 AndAlso Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source,
                    "SELECT COUNT_BIG(*) FROM dbo.TblStore WHERE StoreID=@store",
                    parameters.ToArray, False), CultureInfo.InvariantCulture) <> 1 Then Throw New InvalidOperationException("المخزن غير موجود.")
                ' The base currency is taken from the first group-0 settings row by IDNumber. It
                ' must be positive because both the movement rows and the journal legs are
                ' accepted only in this currency.
                Dim baseCurrency = Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source,
                    "SELECT TOP(1) CurrID FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber",
                    New SqlParameter() {}, False), CultureInfo.InvariantCulture)
                If baseCurrency <= 0 Then Throw New InvalidOperationException("عملة الشركة الأساسية غير محددة.")

                ' When the cost-leg table or its StoreID column is missing, the batch loop below
                ' gets an upper bound of -1 and loads nothing. Every group then ends with the
                ' reason that no mapped roles exist.
                Dim hasLegStore = Convert.ToInt32(SilaCapturedFinancialRead.Scalar(context.Source,
                    "SELECT CASE WHEN OBJECT_ID(N'dbo.TblInvoiceJournalCostLeg',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblInvoiceJournalCostLeg',N'StoreID') IS NOT NULL THEN 1 ELSE 0 END",
                    New SqlParameter() {}, False), CultureInfo.InvariantCulture) = 1
                Dim movementSource = SilaCapturedFinancialRead.InventoryMovementSource(context)
                Dim sourceFrom = " FROM " & movementSource & " h JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID" &
                    " AND f.DocumentType=h.DocumentType JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType" &
                    " LEFT JOIN dbo.TblStore st ON st.StoreID=h.StoreID"
                ' The date window is half-open: with @to on the 31st, rows dated before the start
                ' of the following day are included. Waiting, deleted, hidden and IsEntajRow rows
                ' are excluded, and so is any sheet whose type is not 1 or 3.
                Dim sourceWhere = " WHERE f.DocumentWait<>1 AND f.Del<>1 AND s.DocumentType IN(1,3) " &
                    "AND ISNULL(h.HideRow,0)=0 AND ISNULL(h.IsEntajRow,0)<>1 " &
                    "AND f.DocumentDate>=@from AND f.DocumentDate<DATEADD(day,1,@to)" & filter
                Dim extraWhere = activityAccess & privacyFilter
                ' A parameter of 0 switches its condition off. The same predicate is used as a
                ' CASE counter in groupSql and as a WHERE clause in selectedGroupSql.
                Dim selectedPredicate = "(@item=0 OR h.ItemID=@item) AND (@store=0 OR h.StoreID=@store) " &
                                        "AND (@cost=0 OR h.TreeCostID=@cost) AND (@project=0 OR f.ProjectID=@project)"
                Dim selectedWhere = " AND " & selectedPredicate
                ' VisibleCount counts every visible row in the group and SelectedCount counts only
                ' those matching the filters. If a group has 3 visible rows and an item filter
                ' matches 2, the counts differ and EvaluateGroup marks the group unavailable
                ' instead of splitting the shared leg.
                Dim groupSql = "SELECT h.FatoraID,h.DocumentType,ISNULL(h.StoreID,0) AS GroupStoreID," &
                    "s.DocumentType AS FormType,ISNULL(s.SheetName,N'') AS BookName," &
                    "f.DocumentDate,ISNULL(f.DocumentNo,N'') AS DocumentNumber,ISNULL(st.StoreName,N'') AS StoreName," &
                    "COUNT_BIG(*) AS VisibleCount,SUM(CONVERT(bigint,CASE WHEN " & selectedPredicate & " THEN 1 ELSE 0 END)) AS SelectedCount" &
                    sourceFrom & sourceWhere & extraWhere &
                    " GROUP BY h.FatoraID,h.DocumentType,ISNULL(h.StoreID,0),s.DocumentType,ISNULL(s.SheetName,N'')," &
                    "f.DocumentDate,ISNULL(f.DocumentNo,N''),ISNULL(st.StoreName,N'')" &
                    " ORDER BY h.DocumentType,h.FatoraID,ISNULL(h.StoreID,0)"
                Dim groups = SilaCapturedFinancialRead.Table(context.Source, groupSql, parameters.ToArray, False)
                ' MovementValue starts at 0 and accumulates the signed row values. SourceProblem
                ' stays DBNull unless some row fails.
                groups.Columns.Add("MovementValue", GetType(Decimal))
                groups.Columns.Add("SourceProblem", GetType(String))
                Dim groupsByKey As New Dictionary(Of String, DataRow)(StringComparer.Ordinal)
                For Each row As DataRow In groups.Rows
                    row("MovementValue") = 0D
                    groupsByKey.Add(GroupKey(RowLong(row, "FatoraID"), RowLong(row, "DocumentType"), RowLong(row, "GroupStoreID")), row)
                Next

                ' This query uses the same FROM and WHERE text as groupSql, so each row's key is
                ' expected in groupsByKey; the dictionary indexer throws if it is not.
                Dim sourceSql = "SELECT h.IDNumber,h.FatoraID,h.DocumentType,ISNULL(h.StoreID,0) GroupStoreID," &
                    "h.InventoryCostTotal,h.ItemCost,h.Kmia,h.KmiaShra,h.KmiaPay,h.CurrID,h.CurrSarf" & sourceFrom & sourceWhere & extraWhere
                Dim sourceRows = SilaCapturedFinancialRead.Table(context.Source, sourceSql, parameters.ToArray, False)
                For Each row As DataRow In sourceRows.Rows
                    cancellation.ThrowIfCancellationRequested()
                    Dim group = groupsByKey(GroupKey(RowLong(row, "FatoraID"), RowLong(row, "DocumentType"),
                                                     RowLong(row, "GroupStoreID")))
                    Dim value = 0D
                    ' A failing row sets the group's problem and its value is not added. A later
                    ' failing row overwrites the earlier message, while valid rows keep adding to
                    ' MovementValue.
                    Dim problem = SavedMovementValue(row, RowLong(group, "FormType"), baseCurrency, value)
                    If problem <> "" Then
                        group("SourceProblem") = problem
                    Else
                        group("MovementValue") = CDec(group("MovementValue")) + value
                    End If
                Next

                ' Only groups with at least one row matching the filters appear in the result.
                Dim selectedGroupSql = "SELECT h.FatoraID,h.DocumentType,ISNULL(h.StoreID,0) AS GroupStoreID" &
                    sourceFrom & sourceWhere & extraWhere & selectedWhere &
                    " GROUP BY h.FatoraID,h.DocumentType,ISNULL(h.StoreID,0)"
                Dim selectedGroups = SilaCapturedFinancialRead.Table(context.Source, selectedGroupSql,
                                                                     parameters.ToArray, False)
                ' This query omits extraWhere, so TotalCount covers rows hidden by access or
                ' privacy, and docStores lists every store the document touches.
                Dim unfilteredGroupSql = "SELECT h.FatoraID,h.DocumentType,ISNULL(h.StoreID,0) AS GroupStoreID," &
                    "COUNT_BIG(*) AS TotalCount" & sourceFrom & sourceWhere &
                    " GROUP BY h.FatoraID,h.DocumentType,ISNULL(h.StoreID,0)"
                Dim unfilteredGroups = SilaCapturedFinancialRead.Table(context.Source, unfilteredGroupSql,
                                                                       parameters.ToArray, True)
                ' The LEFT JOIN keeps documents that have no journal header. In that case QaidWait
                ' defaults to 1 and QaidDocumentID reads as 0 through RowLong, so the header-match
                ' check in EvaluateGroup fails.
                Dim headerSql = "SELECT f.FatoraID,f.DocumentType,ISNULL(f.QaidID,0) AS QaidID," &
                    "q.DocumentID AS QaidDocumentID,q.DocumentType AS QaidDocumentType," &
                    "ISNULL(q.DocumentWait,1) AS QaidWait,ISNULL(q.Del,0) AS QaidDel," &
                    "ISNULL(f.BranchID,0) SourceBranch,ISNULL(f.ProjectID,0) SourceProject " &
                    "FROM dbo.TblFatora f LEFT JOIN dbo.TblQaidNo q ON q.QaidID=f.QaidID " &
                    "WHERE f.DocumentDate>=@from AND f.DocumentDate<DATEADD(day,1,@to)" & filter &
                    " AND EXISTS(SELECT 1 FROM dbo.TblSheet s2 WHERE s2.SheetID=f.DocumentType AND s2.DocumentType IN(1,3))"
                Dim headers = SilaCapturedFinancialRead.Table(context.Source, headerSql, parameters.ToArray, False)

                Dim selectedDocs As New HashSet(Of String)(StringComparer.Ordinal)
                For Each row As DataRow In selectedGroups.Rows
                    selectedDocs.Add(GroupKey(RowLong(row, "FatoraID"), RowLong(row, "DocumentType"), RowLong(row, "GroupStoreID")))
                Next
                ' Document-level keys use store 0. docStores includes 0 when a row has no store,
                ' which EvaluateGroup treats as disqualifying the whole document.
                Dim totalsByKey As New Dictionary(Of String, Long)(StringComparer.Ordinal)
                Dim docStores As New Dictionary(Of String, HashSet(Of Long))(StringComparer.Ordinal)
                For Each row As DataRow In unfilteredGroups.Rows
                    Dim fatora = RowLong(row, "FatoraID")
                    Dim sheet = RowLong(row, "DocumentType")
                    Dim storeId = RowLong(row, "GroupStoreID")
                    totalsByKey(GroupKey(fatora, sheet, storeId)) = RowLong(row, "TotalCount")
                    Dim docKey = GroupKey(fatora, sheet, 0)
                    Dim docStoreSet As HashSet(Of Long) = Nothing
                    If Not docStores.TryGetValue(docKey, docStoreSet) Then
                        docStoreSet = New HashSet(Of Long)
                        docStores(docKey) = docStoreSet
                    End If
                    docStoreSet.Add(storeId)
                Next
                Dim headersByDoc As New Dictionary(Of String, DataRow)(StringComparer.Ordinal)
                For Each row As DataRow In headers.Rows
                    headersByDoc(GroupKey(RowLong(row, "FatoraID"), RowLong(row, "DocumentType"), 0)) = row
                Next
                ' Collects each distinct positive QaidID of the selected documents by parsing the
                ' fatora and sheet parts back out of the key.
                Dim qaidIds As New List(Of Long)
                For Each key In selectedDocs
                    Dim parts = key.Split("|"c)
                    Dim header As DataRow = Nothing
                    If headersByDoc.TryGetValue(GroupKey(Long.Parse(parts(0), NumberStyles.None, CultureInfo.InvariantCulture),
                                                         Long.Parse(parts(1), NumberStyles.None, CultureInfo.InvariantCulture), 0), header) AndAlso
                       RowLong(header, "QaidID") > 0 AndAlso Not qaidIds.Contains(RowLong(header, "QaidID")) Then qaidIds.Add(RowLong(header, "QaidID"))
                Next

                Dim legsByQaid As New Dictionary(Of Long, List(Of DataRow))
                Dim mappedRowsByQaid As New Dictionary(Of Long, List(Of DataRow))
                ' Ids are fetched in batches of up to 150 named parameters (@q0 onward). For
                ' example, 320 ids give offsets 0, 150 and 300 with batch sizes 150, 150 and 20.
                For offset = 0 To If(hasLegStore, qaidIds.Count - 1, -1) Step 150
                    Dim batchCount = Math.Min(150, qaidIds.Count - offset)
                    Dim placeholders As New StringBuilder
                    Dim batchParameters As New List(Of SqlParameter)
                    For index = 0 To batchCount - 1
                        If index > 0 Then placeholders.Append(",")
                        Dim rawName = "@q" & index.ToString(CultureInfo.InvariantCulture)
                        placeholders.Append(rawName)
                        batchParameters.Add(New SqlParameter(rawName, SqlDbType.BigInt) With {
                            .Value = qaidIds(offset + index)
                        })
                    Next
                    ' Legs and mapped rows are grouped per QaidID so EvaluateGroup can look them
                    ' up without another query.
                    Dim legs = SilaCapturedFinancialRead.Table(context.Source,
                        "SELECT q.* FROM dbo.TblQaid q WHERE q.QaidID IN(" & placeholders.ToString & ")",
                        batchParameters.ToArray, False)
                    For Each row As DataRow In legs.Rows
                        Dim qaid = RowLong(row, "QaidID")
                        Dim rows As List(Of DataRow) = Nothing
                        If Not legsByQaid.TryGetValue(qaid, rows) Then
                            rows = New List(Of DataRow)
                            legsByQaid(qaid) = rows
                        End If
                        rows.Add(row)
                    Next
                    Dim mappedRows = SilaCapturedFinancialRead.Table(context.Source,
                        "SELECT c.* FROM dbo.TblInvoiceJournalCostLeg c WHERE c.QaidID IN(" & placeholders.ToString & ")",
                        batchParameters.ToArray, False)
                    For Each row As DataRow In mappedRows.Rows
                        Dim qaid = RowLong(row, "QaidID")
                        Dim rows As List(Of DataRow) = Nothing
                        If Not mappedRowsByQaid.TryGetValue(qaid, rows) Then
                            rows = New List(Of DataRow)
                            mappedRowsByQaid(qaid) = rows
                        End If
                        rows.Add(row)
                    Next
                Next

                ' Accepted correction links are read only when the link table exists. A link marks
                ' a source document and the store of its linked movement row whenever that
                ' document is in the range and not waiting or deleted.
                Dim corrections As New HashSet(Of String)(StringComparer.Ordinal)
                If Convert.ToInt64(SilaCapturedFinancialRead.Scalar(context.Source,
                    "SELECT CASE WHEN OBJECT_ID(N'dbo.TblInventoryEffectiveMovementLink',N'U') IS NULL THEN 0 ELSE 1 END",
                    New SqlParameter() {}, False), CultureInfo.InvariantCulture) = 1 Then
                    Dim correctionRows = SilaCapturedFinancialRead.Table(context.Source,
                        "SELECT l.SourceFatoraID,l.SourceDocumentType,ISNULL(m.StoreID,0) AS GroupStoreID " &
                        "FROM dbo.TblInventoryEffectiveMovementLink l " &
                        "JOIN dbo.TblFatoraHaraka m ON m.IDNumber=l.SourceMovementID AND m.FatoraID=l.SourceFatoraID " &
                        "AND m.DocumentType=l.SourceDocumentType " &
                        "WHERE l.Accepted=1 AND EXISTS(SELECT 1 FROM dbo.TblFatora f JOIN dbo.TblSheet s " &
                        "ON s.SheetID=f.DocumentType WHERE f.FatoraID=l.SourceFatoraID AND f.DocumentType=l.SourceDocumentType " &
                        "AND f.DocumentWait<>1 AND f.Del<>1 AND s.DocumentType IN(1,3) " &
                        "AND f.DocumentDate>=@from AND f.DocumentDate<DATEADD(day,1,@to))",
                        parameters.ToArray, False)
                    For Each row As DataRow In correctionRows.Rows
                        corrections.Add(GroupKey(RowLong(row, "SourceFatoraID"), RowLong(row, "SourceDocumentType"), RowLong(row, "GroupStoreID")))
                    Next
                End If

                result = New DataTable With {.TableName = "NativeInventoryCostReconciliation"}
                result.Columns.Add("SheetID", GetType(Long))
                result.Columns.Add("BookName", GetType(String))
                result.Columns.Add("FormType", GetType(Long))
                result.Columns.Add("FormName", GetType(String))
                result.Columns.Add("FatoraID", GetType(Long))
                result.Columns.Add("DocumentNumber", GetType(String))
                result.Columns.Add("DocumentDate", GetType(Date))
                result.Columns.Add("StoreID", GetType(Long))
                result.Columns.Add("StoreName", GetType(String))
                result.Columns.Add("MovementAmount", GetType(Decimal))
                result.Columns.Add("LedgerAmount", GetType(Decimal))
                result.Columns.Add("Difference", GetType(Decimal))
                result.Columns.Add("State", GetType(String))
                result.Columns.Add("Reason", GetType(String))
                Dim matched = 0
                Dim mismatched = 0
                Dim unavailable = 0
                ' Groups come out in groupSql order (type, document, store). Groups with no
                ' selected row are skipped.
                For Each row As DataRow In groups.Rows
                    cancellation.ThrowIfCancellationRequested()
                    Dim fatora = RowLong(row, "FatoraID")
                    Dim sheet = RowLong(row, "DocumentType")
                    Dim storeId = RowLong(row, "GroupStoreID")
                    Dim selectedKey = GroupKey(fatora, sheet, storeId)
                    If Not selectedDocs.Contains(selectedKey) Then Continue For
                    Dim docKey = GroupKey(fatora, sheet, 0)
                    Dim movement = 0D
                    Dim ledger = 0D
                    Dim problem = EvaluateGroup(row, storeId, docKey, fatora, sheet, totalsByKey, docStores,
                                                headersByDoc, legsByQaid, mappedRowsByQaid,
                                                corrections, baseCurrency, cost, movement, ledger)
                    Dim output = result.NewRow
                    output("SheetID") = sheet
                    output("BookName") = Convert.ToString(row("BookName"), CultureInfo.InvariantCulture)
                    output("FormType") = RowLong(row, "FormType")
                    ' Form types 1 and 3 get their own labels; any other type gets the unsupported
                    ' label.
                    output("FormName") = If(RowLong(row, "FormType") = 1, "بيع",
                                            If(RowLong(row, "FormType") = 3, "مردود بيع", "نوع غير مدعوم"))
                    output("FatoraID") = fatora
                    output("DocumentNumber") = Convert.ToString(row("DocumentNumber"), CultureInfo.InvariantCulture)
                    output("DocumentDate") = Convert.ToDateTime(row("DocumentDate"), CultureInfo.InvariantCulture).Date
                    output("StoreID") = storeId
                    output("StoreName") = Convert.ToString(row("StoreName"), CultureInfo.InvariantCulture)
                    ' On a problem, the amount columns stay DBNull and only the state and reason
                    ' are filled. Otherwise the state depends on whether movement minus ledger is
                    ' exactly 0.
                    If problem = "" Then
                        Dim difference = movement - ledger
                        output("MovementAmount") = movement
                        output("LedgerAmount") = ledger
                        output("Difference") = difference
                        output("State") = If(difference = 0, "مطابق", "فرق")
                        If difference = 0 Then matched += 1 Else mismatched += 1
                    Else
                        output("State") = "غير متاح للتحقق"
                        output("Reason") = problem
                        unavailable += 1
                    End If
                    result.Rows.Add(output)
                Next
                ' Summary counts and labels go in ExtendedProperties, not in rows, so callers read
                ' them from the table.
                result.ExtendedProperties("ScopeLabel") = scope.Label
                result.ExtendedProperties("VerifiedCount") = matched
                result.ExtendedProperties("MismatchCount") = mismatched
                result.ExtendedProperties("UnavailableCount") = unavailable
                result.ExtendedProperties("SliceNote") = "بيع ومردود بيع فقط، بالعملة الأساسية، مقابل أطراف القيد المثبتة تاريخيًا؛ ليست مطابقة رصيد المخزون الختامي مع حسابه."
                ' If the session's privacy level changed during the read, the whole result is
                ' discarded rather than returned with a filter that may be out of date.
                If SilaNativeJournalAnalysis.DemandPrivacySession(context) <> privacyLevel Then
                    Throw New UnauthorizedAccessException("تغير نطاق قراءة المستندات؛ أعد فتح التقرير.")
                End If
                reads.CompleteRead()
            End Using
        End Using
        ' Demand is called again after the read scopes close, just before returning.
        SilaReportStudioService.Demand(context)
        Return result
    End Function

    ''' <summary>
    ''' Runs the checks in a fixed order and returns the first failing reason. movementAmount and
    ''' ledgerAmount are written only when an empty string is returned.
    ''' </summary>
    Private Shared Function EvaluateGroup(group As DataRow,
                                          groupStore As Long,
                                          docKey As String,
                                          fatora As Long,
                                          sheet As Long,
                                          totalsByKey As Dictionary(Of String, Long),
                                          docStores As Dictionary(Of String, HashSet(Of Long)),
                                          headersByDoc As Dictionary(Of String, DataRow),
                                          legsByQaid As Dictionary(Of Long, List(Of DataRow)),
                                          mappedRowsByQaid As Dictionary(Of Long, List(Of DataRow)),
                                          corrections As HashSet(Of String),
                                          baseCurrency As Long,
                                          selectedCost As Long,
                                          ByRef movementAmount As Decimal,
                                          ByRef ledgerAmount As Decimal) As String
        If Not group.IsNull("SourceProblem") Then Return CStr(group("SourceProblem"))
        ' A shared leg covers the whole group, so a selection that matches only part of the group
        ' cannot be valued.
        If RowLong(group, "SelectedCount") <> RowLong(group, "VisibleCount") Then
            Return "الاختيار يشمل جزءًا من حركة مرتبطة بطرف قيد مشترك؛ لا يمكن فصل قيمة الطرف لهذا الاختيار"
        End If
        Dim storeGroupKey = GroupKey(fatora, sheet, groupStore)
        Dim docTotal As Long = 0
        ' A visible count below the unfiltered total means access or privacy filters hid some of
        ' this store's rows.
        If Not totalsByKey.TryGetValue(storeGroupKey, docTotal) OrElse docTotal <> RowLong(group, "VisibleCount") Then
            Return "الصلاحيات لا تشمل كامل حركة المستند في هذا المخزن"
        End If
        Dim allowedStores As HashSet(Of Long) = Nothing
        If Not docStores.TryGetValue(docKey, allowedStores) Then Return "الصلاحيات لا تشمل كامل حركة المستند في هذا المخزن"
        ' If any row of the document has no store, the document is rejected, even for groups that
        ' do have a store.
        If allowedStores.Contains(0) Then Return "المستند فيه حركة بلا مخزن محدد"
        If group.IsNull("MovementValue") Then Return "تعذر حساب تكلفة حركة المستند"
        Dim header As DataRow = Nothing
        If Not headersByDoc.TryGetValue(docKey, header) Then Return "لا يوجد قيد محفوظ للمستند"
        Dim qaid = RowLong(header, "QaidID")
        If qaid <= 0 Then Return "لا يوجد قيد محفوظ للمستند"
        ' The header's journal must point back to this same document and sheet, and must be
        ' neither waiting nor deleted.
        If RowLong(header, "QaidDocumentID") <> fatora OrElse RowLong(header, "QaidDocumentType") <> sheet OrElse
           RowLong(header, "QaidWait") <> 0 OrElse RowLong(header, "QaidDel") <> 0 Then Return "قيد المستند لا يطابق مصدره المحفوظ"
        Dim mappedRows As List(Of DataRow) = Nothing
        ' Each mapped row needs a positive JournalLineID that is unique within the journal, and
        ' must name this document, sheet and journal.
        If Not mappedRowsByQaid.TryGetValue(qaid, mappedRows) OrElse mappedRows.Count = 0 Then Return "لا توجد أدوار أطراف مثبتة تاريخيًا لهذا المستند"
        Dim roleLines As New HashSet(Of Long)
        For Each row In mappedRows
            If RowLong(row, "JournalLineID") <= 0 OrElse Not roleLines.Add(RowLong(row, "JournalLineID")) Then Return "ربط مكرر أو ناقص لأطراف القيد"
            If RowLong(row, "FatoraID") <> fatora OrElse RowLong(row, "DocumentType") <> sheet OrElse RowLong(row, "QaidID") <> qaid Then Return "ربط طرف لا يخص قيد المستند"
        Next
        Dim legs As List(Of DataRow) = Nothing
        ' A journal with no loaded legs gets an empty list, so FindLeg returns Nothing and the
        ' mapping is reported as foreign.
        If Not legsByQaid.TryGetValue(qaid, legs) Then legs = New List(Of DataRow)
        Dim role2Legs As New List(Of DataRow)
        Dim role3MappedRows As New List(Of DataRow)
        Dim role3Legs As New List(Of DataRow)
        ' Only roles 2 and 3 are allowed. Role-3 mapped rows and their legs are added in step so
        ' that index i pairs them when StoreID is read below.
        For Each row In mappedRows
            Dim role = RowLong(row, "Role")
            If role <> 2 AndAlso role <> 3 Then Return "أدوار أطراف غير مدعومة في هذا التقرير"
            Dim leg = FindLeg(legs, RowLong(row, "JournalLineID"))
            If leg Is Nothing Then Return "ربط طرف لا يخص قيد المستند"
            If role = 2 Then
                role2Legs.Add(leg)
            Else
                role3MappedRows.Add(row)
                role3Legs.Add(leg)
            End If
        Next
        ' At least one leg of each role is required before any amounts are compared.
        If role2Legs.Count = 0 OrElse role3Legs.Count = 0 Then Return "أطراف تكلفة المستند غير مثبتة بالكامل"
        ' Each leg must match the selected cost centre (when one is set) and the document's branch
        ' and project, and must pass LegInvalidReason.
        For Each leg In role2Legs
            If selectedCost > 0 AndAlso RowLong(leg, "TreeCostID") <> selectedCost Then Return "طرف القيد مشترك مع مركز تكلفة مختلف عن الاختيار"
            If RowLong(leg, "BranchID") <> RowLong(header, "SourceBranch") OrElse
               RowLong(leg, "ProjectID") <> RowLong(header, "SourceProject") Then Return "أبعاد طرف القيد لا تطابق المستند"
            Dim legProblem = LegInvalidReason(leg, qaid, fatora, sheet, baseCurrency)
            If legProblem <> "" Then Return legProblem
        Next
        For Each leg In role3Legs
            If selectedCost > 0 AndAlso RowLong(leg, "TreeCostID") <> selectedCost Then Return "طرف القيد مشترك مع مركز تكلفة مختلف عن الاختيار"
            If RowLong(leg, "BranchID") <> RowLong(header, "SourceBranch") OrElse
               RowLong(leg, "ProjectID") <> RowLong(header, "SourceProject") Then Return "أبعاد طرف القيد لا تطابق المستند"
            Dim legProblem = LegInvalidReason(leg, qaid, fatora, sheet, baseCurrency)
            If legProblem <> "" Then Return legProblem
        Next
        ' Beyond the header match, all legs must agree with each other on the cost, project,
        ' branch, activity and currency columns.
        If Not DimensionsAgree(role2Legs, role3Legs) Then Return "أبعاد أطراف القيد غير متطابقة"
        ' Net is ma minus da. For form type 1, role 2 must be at least 0 and role 3 at most 0;
        ' form type 3 is the reverse. The total must be exactly 0: for example, a role-2 leg with
        ' ma 100 and a role-3 leg with da 100 give +100 and -100.
        Dim costNet = 0D
        For Each leg In role2Legs
            Dim net = RowDecimal(leg, "ma") - RowDecimal(leg, "da")
            If (RowLong(group, "FormType") = 1 AndAlso net < 0) OrElse
               (RowLong(group, "FormType") = 3 AndAlso net > 0) Then Return "اتجاه طرف التكلفة لا يطابق نوع المستند"
            costNet += net
        Next
        For Each leg In role3Legs
            Dim net = RowDecimal(leg, "ma") - RowDecimal(leg, "da")
            If (RowLong(group, "FormType") = 1 AndAlso net > 0) OrElse
               (RowLong(group, "FormType") = 3 AndAlso net < 0) Then Return "اتجاه طرف المخزون لا يطابق نوع المستند"
            costNet += net
        Next
        If costNet <> 0D Then Return "أطراف التكلفة المثبتة غير متوازنة بالكامل"

        ' A role-3 mapping with a null or 0 StoreID is blank. One equal to this group's store is
        ' exact, and mappings to other stores are left out of both lists.
        Dim exactStoreLegs As New List(Of DataRow)
        Dim blankStoreLegs As New List(Of DataRow)
        For i = 0 To role3MappedRows.Count - 1
            Dim storeNumber = If(role3MappedRows(i).IsNull("StoreID"), CType(0L, Long?), RowLong(role3MappedRows(i), "StoreID"))
            If Not storeNumber.HasValue OrElse storeNumber.Value = 0 Then
                blankStoreLegs.Add(role3Legs(i))
            ElseIf storeNumber.Value = groupStore Then
                exactStoreLegs.Add(role3Legs(i))
            End If
        Next
        ' Each positive mapped store must be one the document actually touches, and may appear
        ' only once.
        Dim mappedStoreIds As New HashSet(Of Long)
        For Each row In role3MappedRows
            Dim storeNumber = If(row.IsNull("StoreID"), CType(0L, Long?), RowLong(row, "StoreID"))
            If storeNumber.HasValue AndAlso storeNumber.Value > 0 AndAlso
               (Not allowedStores.Contains(storeNumber.Value) OrElse Not mappedStoreIds.Add(storeNumber.Value)) Then
                Return "ربط مخزن طرف القيد غير مكتمل أو مكرر"
            End If
        Next
        ' A blank store mapping is usable only when it is the document's sole role-3 mapping.
        If blankStoreLegs.Count > 0 AndAlso role3MappedRows.Count > 1 Then Return "طرف مخزون مشترك لا يمكن توزيعه على المخازن من الربط المحفوظ"
        Dim invLeg As DataRow = Nothing
        ' A single exact mapping decides the leg.
        If exactStoreLegs.Count > 1 Then
            Return "ربط مكرر لنفس المخزن في قيد المستند"
        ElseIf exactStoreLegs.Count = 1 AndAlso blankStoreLegs.Count > 0 Then
            Return "تخزين طرف القيد غير مثبت لهذا المخزن"
        ElseIf exactStoreLegs.Count = 1 Then
            invLeg = exactStoreLegs(0)
        End If
        If exactStoreLegs.Count = 0 AndAlso blankStoreLegs.Count > 1 Then Return "ربط مكرر لنفس المخزن في قيد المستند"
        ' A lone blank mapping is used only when this group's store is the document's only store.
        ' For example, if the document's stores are {5}, group 5 uses it; if they are {5, 8}, no
        ' leg is chosen.
        If exactStoreLegs.Count = 0 AndAlso blankStoreLegs.Count = 1 AndAlso allowedStores.Count = 1 AndAlso allowedStores.Contains(groupStore) Then
            invLeg = blankStoreLegs(0)
        End If
        If invLeg Is Nothing Then
            Return If(exactStoreLegs.Count = 0 AndAlso blankStoreLegs.Count = 0,
                "طرف مخزون هذا المخزن غير مثبت في القيد", "تخزين طرف القيد غير مثبت لهذا المخزن")
        End If
        ' Checked only after a leg has been resolved: an accepted correction touching this
        ' document and store makes the original alone unfit to show.
        If corrections.Contains(storeGroupKey) Then Return "تصحيح مقبول يمس حركة هذا المستند؛ لا يُعرض الأصل وحده"
        ' For example, a form-type-1 group with saved cost 100 has movement -100, and an inventory
        ' leg with da 100 has ledger -100, so the difference is 0.
        movementAmount = Convert.ToDecimal(group("MovementValue"), CultureInfo.InvariantCulture)
        ledgerAmount = RowDecimal(invLeg, "ma") - RowDecimal(invLeg, "da")
        Return ""
    End Function

    ''' <summary>
    ''' Linear search for the first leg whose IDNumber equals the mapped JournalLineID.
    ''' </summary>
    Private Shared Function FindLeg(legs As List(Of DataRow), idNumber As Long) As DataRow
        For Each row In legs
            If RowLong(row, "IDNumber") = idNumber Then Return row
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Checks run in order: identity columns, ownership, amount columns, currency columns, status,
    ''' base currency at rate 1 with equal foreign amounts, and finally sides. A leg with ma 50 and
    ''' da 0 passes; one with ma 50 and da 10 fails.
    ''' </summary>
    Private Shared Function LegInvalidReason(leg As DataRow, qaid As Long, fatora As Long, sheet As Long, baseCurrency As Long) As String
        For Each column In {"QaidID", "DocumentID", "DocumentType", "DocumentWait", "Del"}
            If Not leg.Table.Columns.Contains(column) OrElse leg.IsNull(column) Then Return "هوية طرف القيد غير مكتملة"
        Next
        If RowLong(leg, "QaidID") <> qaid OrElse RowLong(leg, "DocumentID") <> fatora OrElse
           RowLong(leg, "DocumentType") <> sheet Then Return "طرف القيد لا يخص المستند نفسه"
        For Each column In {"TreeID", "ma", "da", "Currma", "Currda"}
            If Not leg.Table.Columns.Contains(column) OrElse leg.IsNull(column) Then Return "طرف قيد غير مكتمل"
        Next
        For Each column In {"CurrID", "CurrSarf"}
            If Not leg.Table.Columns.Contains(column) OrElse leg.IsNull(column) Then Return "طرف قيد بعملة غير مدعومة في هذا التقرير"
        Next
        If RowLong(leg, "DocumentWait") <> 0 OrElse RowLong(leg, "Del") <> 0 Then Return "طرف قيد معلق أو محذوف"
        If RowLong(leg, "CurrID") <> baseCurrency OrElse RowDecimal(leg, "CurrSarf") <> 1D OrElse
           RowDecimal(leg, "ma") <> RowDecimal(leg, "Currma") OrElse
           RowDecimal(leg, "da") <> RowDecimal(leg, "Currda") Then Return "طرف قيد بعملة غير مدعومة في هذا التقرير"
        If RowDecimal(leg, "ma") < 0 OrElse RowDecimal(leg, "da") < 0 OrElse
           (RowDecimal(leg, "ma") > 0 AndAlso RowDecimal(leg, "da") > 0) Then Return "مبالغ طرف القيد لا تطابق الكاتب الأصلي"
        Return ""
    End Function

    ''' <summary>
    ''' Compares every leg with the first leg on each listed column, using decimal values. Two nulls
    ''' count as equal, one null counts as a difference, and a missing column counts as
    ''' disagreement.
    ''' </summary>
    Private Shared Function DimensionsAgree(role2Legs As List(Of DataRow),
                                            role3Legs As List(Of DataRow)) As Boolean
        Dim allLegs As New List(Of DataRow)
        allLegs.AddRange(role2Legs)
        allLegs.AddRange(role3Legs)
        ' With fewer than two legs there is nothing to compare.
        If allLegs.Count < 2 Then Return True
        For Each column In {"TreeCostID", "ProjectID", "ProjectItemID", "BranchID",
                            "GarmetraAmalID", "GarmetraAmalHarakaType", "CurrID"}
            If Not allLegs(0).Table.Columns.Contains(column) Then Return False
            For i = 1 To allLegs.Count - 1
                If Not allLegs(i).Table.Columns.Contains(column) Then Return False
                Dim first = allLegs(0)(column)
                Dim current = allLegs(i)(column)
                Dim firstNull = TypeOf first Is DBNull
                Dim currentNull = TypeOf current Is DBNull
                If firstNull AndAlso currentNull Then Continue For
                If firstNull OrElse currentNull Then Return False
                If Convert.ToDecimal(first, CultureInfo.InvariantCulture) <>
                   Convert.ToDecimal(current, CultureInfo.InvariantCulture) Then Return False
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Checks one movement row and returns its signed cost in amount. An empty string means
    ''' success; otherwise the text is the reason.
    ''' </summary>
    Private Shared Function SavedMovementValue(row As DataRow,
                                               formType As Long,
                                               baseCurrency As Long,
                                               ByRef amount As Decimal) As String
        For Each column In {"KmiaShra", "KmiaPay", "CurrSarf"}
            ' The column type must be Decimal, not just non-null, so the CDec calls below read the
            ' stored value directly.
            If row.IsNull(column) OrElse row.Table.Columns(column).DataType IsNot GetType(Decimal) Then
                Return "إحدى كميات الحركة أو قيمها الأصلية غير مكتملة"
            End If
        Next
        If row.IsNull("CurrID") OrElse RowLong(row, "CurrID") <> baseCurrency OrElse
           CDec(row("CurrSarf")) <> 1D Then
            Return "المطابقة الحالية تدعم الحركات المحفوظة بعملة الشركة الأساسية فقط"
        End If
        Dim shra = CDec(row("KmiaShra"))
        Dim pay = CDec(row("KmiaPay"))
        ' Form type 1 needs a positive KmiaPay and a zero KmiaShra; form type 3 needs the reverse.
        ' Other form types skip this check.
        If (formType = 1 AndAlso (pay <= 0 OrElse shra <> 0)) OrElse
           (formType = 3 AndAlso (shra <= 0 OrElse pay <> 0)) Then Return "اتجاه كمية الحركة لا يطابق نوع المستند"
        Dim rawCost As Decimal
        ' Only InvalidOperationException becomes a reason; any other exception propagates out of
        ' Read.
        Try
            rawCost = SilaInventoryValuationReplayService.ReadSavedMovementCostForReport(row)
        Catch ex As InvalidOperationException
            Return ex.Message
        End Try
        ' Form type 1 is negated, so a raw cost of 120 adds -120, matching the sign of a leg whose
        ' da side carries the amount.
        amount = If(formType = 1, -rawCost, rawCost)
        Return ""
    End Function

    ''' <summary>
    ''' Builds "fatora|sheet|store" with invariant digits, for example 15, 2 and 0 give "15|2|0".
    ''' Store 0 is also used as the whole-document key in headersByDoc and docStores.
    ''' </summary>
    Private Shared Function GroupKey(fatora As Long, sheet As Long, store As Long) As String
        Return fatora.ToString(CultureInfo.InvariantCulture) & "|" & sheet.ToString(CultureInfo.InvariantCulture) &
               "|" & store.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Throws when the column is missing, returns 0 for null, and converts through Decimal, so a
    ''' fractional value is rounded by Convert.ToInt64.
    ''' </summary>
    Private Shared Function RowLong(row As DataRow, name As String) As Long
        If Not row.Table.Columns.Contains(name) Then Throw New InvalidOperationException("حقل متوقع غير موجود في نتيجة القراءة: " & name)
        Return If(row.IsNull(name), 0L, Convert.ToInt64(Convert.ToDecimal(row(name), CultureInfo.InvariantCulture), CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Throws when the column is missing and returns 0 for null, so an absent amount counts as
    ''' zero.
    ''' </summary>
    Private Shared Function RowDecimal(row As DataRow, name As String) As Decimal
        If Not row.Table.Columns.Contains(name) Then Throw New InvalidOperationException("حقل متوقع غير موجود في نتيجة القراءة: " & name)
        Return If(row.IsNull(name), 0D, Convert.ToDecimal(row(name), CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' A missing user row or column throws, while null returns 0, which Read treats as no pin.
    ''' </summary>
    Private Shared Function InventoryScopeNumber(row As DataRow, name As String) As Long
        If row Is Nothing OrElse Not row.Table.Columns.Contains(name) Then
            Throw New UnauthorizedAccessException("حقل نطاق المستخدم غير متاح: " & name)
        End If
        Return If(row.IsNull(name), 0L, Convert.ToInt64(row(name), CultureInfo.InvariantCulture))
    End Function
End Class
