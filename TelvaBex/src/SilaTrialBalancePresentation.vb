''' <summary>
''' Keeps a validated, private copy of loaded trial-balance rows and the request that produced them,
''' and turns that copy into presentation outputs. The constructor checks the rows with
''' SilaTrialBalancePresentation.ValidateRows before copying, so later helpers can convert fields
''' without null checks. CreateOutput filters the copy by account IDs and then uses the shared
''' helpers: GroupRows for parent groups and SumColumns for totals. It wraps the results in
''' SilaTrialBalanceOutput, whose getters, like the snapshot's, hand out copies.
''' SilaTrialBalanceDetailsService loads the journal lines behind one account, using the same kind
''' of date, cost-centre, tree-scope and dimension filters.
''' </summary>
Friend NotInheritable Class SilaTrialBalanceSnapshot
    Private ReadOnly loadedRows As DataTable
    Private ReadOnly loadedRequest As SilaTrialBalanceRequest
    Private ReadOnly connectionIdentity As String
    Private ReadOnly loadedTime As Date

    Public Sub New(rows As DataTable, request As SilaTrialBalanceRequest, connectionString As String)
        If rows Is Nothing Then Throw New ArgumentNullException(NameOf(rows))
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        SilaTrialBalancePresentation.ValidateRows(rows)
        ' Copying only after validation means the snapshot owns a table the caller can no longer
        ' change; the fixed table name is set on the copy, not on the caller's table.
        loadedRows = rows.Copy()
        loadedRows.TableName = "MyDT"
        loadedRequest = request.Copy()
        ' Normalized once here so MatchesConnection only compares text; a connection string the
        ' builder cannot parse throws ArgumentException and the snapshot is not created.
        connectionIdentity = NormalizeConnection(connectionString)
        ' Local load time, passed on unchanged to every output built from this snapshot.
        loadedTime = Date.Now
    End Sub

    Public ReadOnly Property Rows As DataTable
        Get
            ' A fresh DataTable.Copy on each read, so edits by a caller never reach the stored
            ' rows or later outputs.
            Return loadedRows.Copy()
        End Get
    End Property

    Public ReadOnly Property Request As SilaTrialBalanceRequest
        Get
            Return loadedRequest.Copy()
        End Get
    End Property

    Public ReadOnly Property LoadedAt As Date
        Get
            Return loadedTime
        End Get
    End Property

    ''' <summary>
    ''' Both sides go through NormalizeConnection, so strings that differ only in key order or
    ''' spacing still match; an unparsable argument yields False instead of an exception.
    ''' </summary>
    Public Function MatchesConnection(connectionString As String) As Boolean
        Try
            Return String.Equals(connectionIdentity, NormalizeConnection(connectionString), StringComparison.Ordinal)
        Catch ex As ArgumentException
            Return False
        End Try
    End Function

    Public Function CreateOutput(mode As VelratoTrialBalanceDisplayMode,
                                 Optional includedTreeIDs As IEnumerable(Of Long) = Nothing,
                                 Optional gridFilterDescription As String = "",
                                 Optional useAllLoadedRows As Boolean = False) As SilaTrialBalanceOutput
        ' A cast integer that is not a member of the enum is rejected before any work is done.
        If Not [Enum].IsDefined(GetType(VelratoTrialBalanceDisplayMode), mode) Then Throw New ArgumentOutOfRangeException(NameOf(mode))
        ' Clone copies the schema without data, so the output starts empty and receives only the
        ' rows imported below.
        Dim output = loadedRows.Clone()
        output.TableName = "MyDT"
        Dim includedIDs As HashSet(Of Long) = Nothing
        ' useAllLoadedRows overrides any ID list, a Nothing list keeps every row, and an empty
        ' list keeps none. Example: IDs {5} against loaded accounts 5, 6 and 7 import one row, and
        ' 1 ≠ 3 later marks the output as partial.
        If Not useAllLoadedRows AndAlso includedTreeIDs IsNot Nothing Then
            includedIDs = New HashSet(Of Long)(includedTreeIDs)
        End If
        For Each row As DataRow In loadedRows.Rows
            ' ValidateRows guarantees TreeID is present and unique, so the Int64 conversion cannot
            ' meet DBNull here.
            If includedIDs Is Nothing OrElse includedIDs.Contains(Convert.ToInt64(row("TreeID"), Globalization.CultureInfo.InvariantCulture)) Then
                output.ImportRow(row)
            End If
        Next
        ' Marks the imported rows Unchanged, so the output carries no pending row states from the
        ' source table.
        output.AcceptChanges()
        ' When all rows are requested the grid filter text is dropped; a Nothing description
        ' becomes an empty string.
        Dim visualFilter = If(useAllLoadedRows, "", If(gridFilterDescription, "").Trim())
        ' Any narrowing makes the balance partial: a nonzero account, cost centre, project or
        ' branch in the request, fewer rows than were loaded, a visual filter, or a permission
        ' scope. With none of these the scope text gets the complete-balance label.
        Dim isPartial As Boolean = loadedRequest.TreeID <> 0 OrElse loadedRequest.TreeCostID <> 0 OrElse
                                   loadedRequest.ProjectID <> 0 OrElse loadedRequest.BranchID <> 0 OrElse
                                   output.Rows.Count <> loadedRows.Rows.Count OrElse visualFilter.Length > 0 OrElse
                                   Not String.IsNullOrWhiteSpace(loadedRequest.PermissionScope)
        ' Counted over the filtered rows, so the figure matches what the output shows rather than
        ' the whole snapshot.
        Dim missing As Integer = 0
        For Each row As DataRow In output.Rows
            If SilaTrialBalancePresentation.IsMissingAccount(row) Then missing += 1
        Next
        ' Groups and totals are computed from the filtered table; the subset flag is passed
        ' separately so the scope text can note a row subset even when no filter text exists.
        Return New SilaTrialBalanceOutput(output,
                                         SilaTrialBalancePresentation.GroupRows(output),
                                         SilaTrialBalancePresentation.SumColumns(output),
                                         loadedRequest,
                                         mode,
                                         isPartial,
                                         missing,
                                         BuildScopeText(isPartial, visualFilter, output.Rows.Count <> loadedRows.Rows.Count),
                                         loadedTime)
    End Function

    ''' <summary>
    ''' Builds the scope caption from parts: partial or complete label, the date range in invariant
    ''' yyyy-MM-dd, each nonzero request dimension, the permission scope, then a filter or subset
    ''' note, joined with an Arabic semicolon and a space. Example: partial, TreeID 12 with a blank
    ''' name and no filter gives three parts, the last being the account caption "12".
    ''' </summary>
    Private Function BuildScopeText(isPartial As Boolean, visualFilter As String, subset As Boolean) As String
        Dim items = New List(Of String) From {If(isPartial, "ميزان جزئي", "ميزان كامل"),
            "من " & loadedRequest.FromDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) &
            " إلى " & loadedRequest.ToDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)}
        If loadedRequest.TreeID <> 0 Then items.Add("الحساب: " & EntityCaption(loadedRequest.TreeName, loadedRequest.TreeID))
        If loadedRequest.TreeCostID <> 0 Then items.Add("مركز التكلفة: " & EntityCaption(loadedRequest.TreeCostName, loadedRequest.TreeCostID))
        If loadedRequest.ProjectID <> 0 Then items.Add("المشروع: " & EntityCaption(loadedRequest.ProjectName, loadedRequest.ProjectID))
        If loadedRequest.BranchID <> 0 Then items.Add("الفرع: " & EntityCaption(loadedRequest.BranchName, loadedRequest.BranchID))
        If Not String.IsNullOrWhiteSpace(loadedRequest.PermissionScope) Then items.Add("حدود الصلاحيات: " & loadedRequest.PermissionScope.Trim())
        ' At most one of these two notes appears; an explicit filter text takes priority over the
        ' generic shown-rows-only note.
        If visualFilter.Length > 0 Then
            items.Add("فلتر العرض: " & visualFilter)
        ElseIf subset Then
            items.Add("الصفوف المعروضة فقط")
        End If
        Return String.Join("؛ ", items.ToArray())
    End Function

    ''' <summary>
    ''' Uses the trimmed name when it has text, otherwise the ID in invariant digits.
    ''' </summary>
    Private Shared Function EntityCaption(name As String, id As Long) As String
        Return If(Not String.IsNullOrWhiteSpace(name), name.Trim(), id.ToString(Globalization.CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Produces canonical text: keys sorted ordinally, each key and value written as length, colon,
    ''' text. The length prefixes keep a colon inside a value from blurring field boundaries.
    ''' Example: key "Data Source" with value "srv" gives "11:Data Source3:srv".
    ''' </summary>
    Private Shared Function NormalizeConnection(value As String) As String
        Dim builder = New SqlClient.SqlConnectionStringBuilder(If(value, ""))
        Dim keys = New List(Of String)()
        For Each key As String In builder.Keys : keys.Add(key) : Next
        keys.Sort(StringComparer.Ordinal)
        Dim text = New Text.StringBuilder()
        For Each key As String In keys
            Dim item As String = Convert.ToString(builder(key), Globalization.CultureInfo.InvariantCulture)
            text.Append(key.Length.ToString(Globalization.CultureInfo.InvariantCulture)).Append(":"c).Append(key)
            text.Append(item.Length.ToString(Globalization.CultureInfo.InvariantCulture)).Append(":"c).Append(item)
        Next
        Return text.ToString()
    End Function
End Class

''' <summary>
''' Read-only result of CreateOutput; the constructor stores copies of the tables, totals and
''' request, and each getter returns another copy, so every consumer works on independent data.
''' </summary>
Friend NotInheritable Class SilaTrialBalanceOutput
    Private ReadOnly outputRows As DataTable
    Private ReadOnly outputGroups As DataTable
    Private ReadOnly outputTotals As Dictionary(Of String, Decimal)
    Private ReadOnly outputRequest As SilaTrialBalanceRequest
    Private ReadOnly outputMode As VelratoTrialBalanceDisplayMode
    Private ReadOnly outputPartial As Boolean
    Private ReadOnly outputMissingCount As Integer
    Private ReadOnly outputScope As String
    Private ReadOnly outputLoadedAt As Date

    ''' <summary>
    ''' Friend, so outputs are only built inside the assembly, in the shown code by CreateOutput.
    ''' </summary>
    Friend Sub New(rows As DataTable, groups As DataTable, totals As Dictionary(Of String, Decimal),
                   request As SilaTrialBalanceRequest, mode As VelratoTrialBalanceDisplayMode,
                   isPartial As Boolean, missingCount As Integer, scope As String, loadedAt As Date)
        outputRows = rows.Copy()
        outputGroups = groups.Copy()
        ' The ordinal comparer is kept, so lookups by amount field name stay case-sensitive.
        outputTotals = New Dictionary(Of String, Decimal)(totals, StringComparer.Ordinal)
        outputRequest = request.Copy()
        outputMode = mode
        outputPartial = isPartial
        outputMissingCount = missingCount
        outputScope = scope
        outputLoadedAt = loadedAt
    End Sub

    Public ReadOnly Property Rows As DataTable
        Get
            Return outputRows.Copy()
        End Get
    End Property

    Public ReadOnly Property Groups As DataTable
        Get
            Return outputGroups.Copy()
        End Get
    End Property

    Public ReadOnly Property Totals As Dictionary(Of String, Decimal)
        Get
            Return New Dictionary(Of String, Decimal)(outputTotals, StringComparer.Ordinal)
        End Get
    End Property

    Public ReadOnly Property Request As SilaTrialBalanceRequest
        Get
            Return outputRequest.Copy()
        End Get
    End Property

    Public ReadOnly Property Mode As VelratoTrialBalanceDisplayMode
        Get
            Return outputMode
        End Get
    End Property

    Public ReadOnly Property IsPartial As Boolean
        Get
            Return outputPartial
        End Get
    End Property

    Public ReadOnly Property ScopeText As String
        Get
            Return outputScope
        End Get
    End Property

    ''' <summary>
    ''' Counts account rows in the filtered output, including missing accounts; group rows are not
    ''' counted.
    ''' </summary>
    Public ReadOnly Property AccountCount As Integer
        Get
            Return outputRows.Rows.Count
        End Get
    End Property

    Public ReadOnly Property MissingAccountCount As Integer
        Get
            Return outputMissingCount
        End Get
    End Property

    Public ReadOnly Property LoadedAt As Date
        Get
            Return outputLoadedAt
        End Get
    End Property
End Class

''' <summary>
''' Shared, stateless helpers for validating, grouping, totalling and ranking trial-balance tables;
''' the private constructor prevents instances.
''' </summary>
Friend NotInheritable Class SilaTrialBalancePresentation
    ''' <summary>
    ''' The six amount columns; ValidateRows, SumColumns, GroupRows and PairTotals all rely on
    ''' exactly these names.
    ''' </summary>
    Private Shared ReadOnly fields() As String = {"ma1", "da1", "ma", "da", "ma2", "da2"}

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns a clone so callers cannot change the shared list the helpers iterate.
    ''' </summary>
    Public Shared ReadOnly Property AmountFields As String()
        Get
            Return CType(fields.Clone(), String())
        End Get
    End Property

    ''' <summary>
    ''' Checks the required text and ID columns, Decimal amount columns, no deleted rows, non-null
    ''' unique TreeID, non-null TreeID_3, and non-null amounts. These guarantees let later Convert
    ''' calls run unguarded.
    ''' </summary>
    Friend Shared Sub ValidateRows(rows As DataTable)
        Dim required() As String = {"TreeID", "TreeNum", "TreeName", "TreeID_3", "TreeNum_3", "TreeName_3", "melsavel"}
        For Each name As String In required
            If Not rows.Columns.Contains(name) Then Throw New ArgumentException("بيانات الميزان لا تحتوي على العمود " & name, NameOf(rows))
        Next
        For Each name As String In fields
            ' The column type must be exactly Decimal; for example, a Double column is rejected
            ' even when its values are numeric.
            If Not rows.Columns.Contains(name) OrElse rows.Columns(name).DataType IsNot GetType(Decimal) Then
                Throw New ArgumentException("يجب أن تكون مبالغ الميزان أرقاماً عشرية: " & name, NameOf(rows))
            End If
        Next
        Dim treeIDs = New HashSet(Of Long)()
        For Each row As DataRow In rows.Rows
            ' Field values of a deleted DataRow cannot be read, so such a row is rejected before
            ' any field access.
            If row.RowState = DataRowState.Deleted Then Throw New ArgumentException("بيانات الميزان تحتوي على صف محذوف.", NameOf(rows))
            ' HashSet.Add returns False for a repeat, so the second row with the same TreeID fails
            ' here.
            If row.IsNull("TreeID") OrElse row.IsNull("TreeID_3") OrElse Not treeIDs.Add(Convert.ToInt64(row("TreeID"), Globalization.CultureInfo.InvariantCulture)) Then
                Throw New ArgumentException("بيانات الميزان تحتوي على معرف حساب فارغ أو مكرر.", NameOf(rows))
            End If
            For Each name As String In fields
                If row.IsNull(name) Then Throw New ArgumentException("مبلغ فارغ في العمود " & name, NameOf(rows))
            Next
        Next
    End Sub

    ''' <summary>
    ''' A row counts as missing when its parent ID is negative, or when TreeNum equals "#" followed
    ''' by TreeID (TreeID 42 with TreeNum "#42"). Absent columns or null IDs simply skip the
    ''' matching test, and the result is False.
    ''' </summary>
    Public Shared Function IsMissingAccount(row As DataRow) As Boolean
        If row Is Nothing Then Return False
        If row.Table.Columns.Contains("TreeID_3") AndAlso Not row.IsNull("TreeID_3") AndAlso
           Convert.ToInt64(row("TreeID_3"), Globalization.CultureInfo.InvariantCulture) < 0 Then
            Return True
        End If
        If row.Table.Columns.Contains("TreeNum") AndAlso row.Table.Columns.Contains("TreeID") AndAlso Not row.IsNull("TreeID") Then
            Return String.Equals(Convert.ToString(row("TreeNum"), Globalization.CultureInfo.InvariantCulture),
                                "#" & Convert.ToInt64(row("TreeID"), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture),
                                StringComparison.Ordinal)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns one entry per amount field, in field order; an empty table yields zero for all six.
    ''' DBNull amounts would make Convert.ToDecimal throw, which is why ValidateRows rejects them.
    ''' </summary>
    Public Shared Function SumColumns(rows As DataTable) As Dictionary(Of String, Decimal)
        If rows Is Nothing Then Throw New ArgumentNullException(NameOf(rows))
        Dim totals As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
        For Each fieldName As String In fields
            Dim total As Decimal = 0D
            For Each row As DataRow In rows.Rows
                total += Convert.ToDecimal(row(fieldName), Globalization.CultureInfo.InvariantCulture)
            Next
            totals.Add(fieldName, total)
        Next
        Return totals
    End Function

    ''' <summary>
    ''' Builds one summary row per distinct TreeID_3, with the input schema plus group columns. The
    ''' group's TreeID is the parent ID, and its caption comes from the first child's TreeNum_3 and
    ''' TreeName_3. Example: children with parents 3, 1, 3 give group 1 with one account, then group
    ''' 3 with two accounts.
    ''' </summary>
    Public Shared Function GroupRows(rows As DataTable) As DataTable
        If rows Is Nothing Then Throw New ArgumentNullException(NameOf(rows))
        Dim groups = rows.Clone()
        groups.TableName = "Groups"
        groups.Columns.Add("IsGroup", GetType(Boolean))
        groups.Columns.Add("AccountCount", GetType(Integer))
        groups.Columns.Add("MissingAccountCount", GetType(Integer))
        ' Sorted by parent ID, so group order does not depend on the order of the input rows.
        Dim byParent = New SortedDictionary(Of Long, DataRow)()
        For Each row As DataRow In rows.Rows
            Dim parentID As Long = Convert.ToInt64(row("TreeID_3"), Globalization.CultureInfo.InvariantCulture)
            Dim group As DataRow = Nothing
            If Not byParent.TryGetValue(parentID, group) Then
                ' Group rows stay detached while they accumulate and are attached only after the
                ' loop.
                group = groups.NewRow()
                group("TreeID") = parentID
                group("TreeID_3") = parentID
                group("TreeNum") = row("TreeNum_3")
                group("TreeNum_3") = row("TreeNum_3")
                group("TreeName") = row("TreeName_3")
                group("TreeName_3") = row("TreeName_3")
                group("melsavel") = 0D
                group("IsGroup") = True
                group("AccountCount") = 0
                group("MissingAccountCount") = 0
                For Each fieldName As String In fields : group(fieldName) = 0D : Next
                byParent.Add(parentID, group)
            End If
            For Each fieldName As String In fields
                group(fieldName) = Convert.ToDecimal(group(fieldName), Globalization.CultureInfo.InvariantCulture) + Convert.ToDecimal(row(fieldName), Globalization.CultureInfo.InvariantCulture)
            Next
            ' melsavel is summed like the amounts. For example, two children with melsavel 100 and
            ' -30 give a group melsavel of 70.
            group("melsavel") = Convert.ToDecimal(group("melsavel"), Globalization.CultureInfo.InvariantCulture) + Convert.ToDecimal(row("melsavel"), Globalization.CultureInfo.InvariantCulture)
            group("AccountCount") = CInt(group("AccountCount")) + 1
            If IsMissingAccount(row) Then group("MissingAccountCount") = CInt(group("MissingAccountCount")) + 1
        Next
        ' Added in ascending parent-ID order, then accepted so the returned table has no pending
        ' changes.
        For Each group As DataRow In byParent.Values
            groups.Rows.Add(group)
        Next
        groups.AcceptChanges()
        Return groups
    End Function

    ''' <summary>
    ''' Ranks rows with a positive ma2, da2 or movement value, where movement is ma plus da; the
    ''' field name is case-insensitive. Values are sorted in descending order, with ties broken by
    ''' ascending TreeID. Example: 50 on ID 9, 50 on ID 4 and 20 on ID 2 rank ID 4 first, ID 9
    ''' second and ID 2 third.
    ''' </summary>
    Public Shared Function Rank(rows As DataTable, fieldName As String, limit As Integer) As DataTable
        If rows Is Nothing Then Throw New ArgumentNullException(NameOf(rows))
        If limit < 0 Then Throw New ArgumentOutOfRangeException(NameOf(limit))
        ' A Nothing field name becomes empty and is then rejected like any other unsupported name.
        Dim key As String = If(fieldName, "").ToLowerInvariant()
        If key <> "ma2" AndAlso key <> "da2" AndAlso key <> "movement" Then
            Throw New ArgumentOutOfRangeException(NameOf(fieldName))
        End If
        Dim output As New DataTable("Ranking")
        output.Columns.Add("Rank", GetType(Integer))
        output.Columns.Add("TreeID", GetType(Long))
        output.Columns.Add("TreeNum", GetType(String))
        output.Columns.Add("TreeName", GetType(String))
        output.Columns.Add("Amount", GetType(Decimal))
        Dim candidates As New List(Of KeyValuePair(Of DataRow, Decimal))()
        For Each row As DataRow In rows.Rows
            Dim value As Decimal
            If key = "movement" Then
                value = Convert.ToDecimal(row("ma"), Globalization.CultureInfo.InvariantCulture) + Convert.ToDecimal(row("da"), Globalization.CultureInfo.InvariantCulture)
            Else
                value = Convert.ToDecimal(row(key), Globalization.CultureInfo.InvariantCulture)
            End If
            ' Zero and negative values are never ranked.
            If value > 0D Then candidates.Add(New KeyValuePair(Of DataRow, Decimal)(row, value))
        Next
        candidates.Sort(Function(left, right)
                            Dim byValue = right.Value.CompareTo(left.Value)
                            Return If(byValue <> 0, byValue, Convert.ToInt64(left.Key("TreeID"), Globalization.CultureInfo.InvariantCulture).CompareTo(Convert.ToInt64(right.Key("TreeID"), Globalization.CultureInfo.InvariantCulture)))
                        End Function)
        ' Math.Min keeps the loop inside the candidate list; a limit of 0 returns an empty table.
        For i As Integer = 0 To Math.Min(limit, candidates.Count) - 1
            Dim item = candidates(i)
            output.Rows.Add(i + 1, item.Key("TreeID"), item.Key("TreeNum"), item.Key("TreeName"), item.Value)
        Next
        Return output
    End Function

    ''' <summary>
    ''' Convenience overload that totals the rows first, so it needs the same amount columns
    ''' SumColumns reads.
    ''' </summary>
    Public Shared Function PairTotals(rows As DataTable) As DataTable
        Return PairTotals(SumColumns(rows))
    End Function

    ''' <summary>
    ''' Three rows: opening, period movement and closing. Each row puts the ma value in Debit, the
    ''' da value in Credit, and Debit minus Credit in Difference. Example: ma 500 and da 300 give a
    ''' Difference of 200. A missing key throws from the dictionary indexer.
    ''' </summary>
    Public Shared Function PairTotals(totals As IDictionary(Of String, Decimal)) As DataTable
        If totals Is Nothing Then Throw New ArgumentNullException(NameOf(totals))
        Dim output = New DataTable("PairTotals")
        output.Columns.Add("Pair", GetType(String))
        output.Columns.Add("Debit", GetType(Decimal))
        output.Columns.Add("Credit", GetType(Decimal))
        output.Columns.Add("Difference", GetType(Decimal))
        output.Rows.Add("رصيد البداية", totals("ma1"), totals("da1"), totals("ma1") - totals("da1"))
        output.Rows.Add("حركة الفترة", totals("ma"), totals("da"), totals("ma") - totals("da"))
        output.Rows.Add("الرصيد النهائي", totals("ma2"), totals("da2"), totals("ma2") - totals("da2"))
        Return output
    End Function
End Class

Friend NotInheritable Class SilaTrialBalanceDetailsService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the journal lines for one account in the request's date range, ordered by date,
    ''' journal and line. It skips waiting, deleted and opening-entry journals and applies the
    ''' cost-centre, tree-scope and dimension filters.
    ''' </summary>
    Public Shared Function Load(connectionString As String, request As SilaTrialBalanceRequest, treeID As Long) As DataTable
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        ' All checks and parameters use a private copy, so the caller's request is not read again
        ' after this point.
        Dim radRequest = request.Copy()
        ' Only calendar dates are compared, so a time on the same day does not fail the check.
        If radRequest.FromDate.Date > radRequest.ToDate.Date Then Throw New ArgumentException("تاريخ البداية يجب ألا يكون بعد تاريخ النهاية.")
        If treeID <= 0 Then Throw New ArgumentOutOfRangeException(NameOf(treeID))
        Dim radScopeCte = ""
        Dim radScopeCondition = ""
        If radRequest.TreeID <> 0 Then
            ' The level range is only enforced when a tree scope is requested.
            If radRequest.ParentLevel < 1 OrElse radRequest.ParentLevel > 10 Then Throw New ArgumentOutOfRangeException("ParentLevel")
            ' A recursive CTE collects the scope account and its descendants, stopping at depth
            ' 20. The leading semicolon ends any preceding statement, and the MAXRECURSION hint is
            ' appended only when this CTE is present.
            radScopeCte = ";WITH Scope AS (SELECT TreeID, 0 AS Depth FROM dbo.TblTree WHERE TreeID=@ScopeTreeID " &
                         "UNION ALL SELECT t.TreeID, p.Depth+1 FROM dbo.TblTree t JOIN Scope p ON t.TreeParentID=p.TreeID WHERE p.Depth<20) "
            radScopeCondition = " AND (q.TreeID=@ScopeTreeID OR q.TreeID IN (SELECT TreeID FROM Scope))"
        End If
        ' The dimension filter text and the parameters added later both come from
        ' SilaTrialBalanceDataService, so the two must stay in step.
        radScopeCondition &= SilaTrialBalanceDataService.DimensionFilter(radRequest.ProjectID, radRequest.BranchID, radRequest.MainBranchID)
        ' In a restricted session, lines of restricted journals are excluded from the detail rows
        ' and later reported only as one summed row.
        Dim radVisibility As Boolean = SilaDocumentClassification.IsRestrictedSession()
        Dim radCondition = " WHERE q.TreeID=@TreeID AND q.DocumentWait<>1 AND q.Del<>1 AND ISNULL(n.IsQaidFirst,0)<>1" &
                         " AND n.DocumentDate>=@FromDate AND n.DocumentDate<=@ToDate" &
                         " AND (@TreeCostID=0 OR q.TreeCostID=@TreeCostID)" & radScopeCondition
        Dim radSql = radScopeCte &
                     "SELECT q.IDNumber,q.QaidID,n.DocumentNo,n.DocumentDate,n.DocumentType,n.DocumentID, " &
                     "ISNULL(q.ma,0) ma,ISNULL(q.da,0) da,ISNULL(q.Note,N'') Note " &
                     "FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID" & radCondition &
                     If(radVisibility, " AND NOT EXISTS (SELECT 1 FROM dbo.TblQaidNo rn WHERE rn.QaidID=n.QaidID" &
                        SilaClassifiedStatementRows.RestrictedJournalCondition("rn") & ")", "") &
                     " ORDER BY n.DocumentDate,q.QaidID,q.IDNumber" & If(radRequest.TreeID <> 0, " OPTION(MAXRECURSION 100)", "")
        Dim radRows = New DataTable("TrialBalanceDetails")
        Dim radReadMa As Decimal
        Dim radReadDa As Decimal
        Using radConnection = New SqlClient.SqlConnection(connectionString)
            radConnection.Open()
            Using radCommand = New SqlClient.SqlCommand(radSql, radConnection)
                ' Every parameter is always added; @ScopeTreeID and @TreeCostID may be 0, which
                ' the SQL either ignores or treats as no filter.
                radCommand.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = treeID
                radCommand.Parameters.Add("@TreeCostID", SqlDbType.BigInt).Value = radRequest.TreeCostID
                radCommand.Parameters.Add("@ScopeTreeID", SqlDbType.BigInt).Value = radRequest.TreeID
                radCommand.Parameters.Add("@FromDate", SqlDbType.[Date]).Value = radRequest.FromDate.Date
                radCommand.Parameters.Add("@ToDate", SqlDbType.[Date]).Value = radRequest.ToDate.Date
                SilaTrialBalanceDataService.AddDimensionParameters(radCommand, radRequest.ProjectID, radRequest.BranchID)
                Using radAdapter = New SqlClient.SqlDataAdapter(radCommand)
                    radAdapter.Fill(radRows)
                End Using
                ' The same command and parameters are reused with new text that sums only the
                ' restricted journals, the reverse of the NOT EXISTS used above.
                If radVisibility Then
                    radCommand.CommandText = radScopeCte &
                        "SELECT ISNULL(SUM(q.ma),0) AS ma,ISNULL(SUM(q.da),0) AS da " &
                        "FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID" &
                        radCondition & SilaClassifiedStatementRows.RestrictedJournalCondition("n") &
                        If(radRequest.TreeID <> 0, " OPTION(MAXRECURSION 100)", "")
                    ' The sum is read inside the scope returned by
                    ' SilaClassifiedCostReadScope.Enter, which is disposed after the reader
                    ' closes.
                    Using radCostScope = SilaClassifiedCostReadScope.Enter(radConnection, Nothing, True)
                        Using radReader = radCommand.ExecuteReader()
                            If radReader.Read() Then
                                ' ISNULL in the query makes both sums 0 when no restricted lines
                                ' exist, so the conversions never see DBNull.
                                radReadMa = Convert.ToDecimal(radReader("ma"))
                                radReadDa = Convert.ToDecimal(radReader("da"))
                            End If
                        End Using
                    End Using
                    ' A single placeholder row is added only when hidden amounts exist. Its IDs
                    ' are zero, its document fields are null, and it comes after the ordered rows.
                    ' Example: hidden lines with debit 200 and credit 0 add one row with ma 200
                    ' and da 0.
                    If radReadMa <> 0D OrElse radReadDa <> 0D Then
                        Dim radAggregate = radRows.NewRow()
                        For Each radColumn As String In {"IDNumber", "QaidID", "DocumentType", "DocumentID"}
                            radAggregate(radColumn) = 0
                        Next
                        radAggregate("DocumentNo") = DBNull.Value
                        radAggregate("DocumentDate") = DBNull.Value
                        radAggregate("ma") = radReadMa
                        radAggregate("da") = radReadDa
                        radAggregate("Note") = "إجمالي حركات غير معروضة بحسب الصلاحية"
                        radRows.Rows.Add(radAggregate)
                    End If
                End If
            End Using
        End Using
        Return radRows
    End Function
End Class
