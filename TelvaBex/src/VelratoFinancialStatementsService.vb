' Fills comparative columns of a statement package from an imported prior snapshot, and works out
' which statement line each account belongs to. Comparative rows are matched by code (LineCode,
' MovementCode, NoteCode), rescaled, then rounded. On the mapping side, LoadAccounts builds the
' tree keyed by TreeID, MarkWorkInProgress flags accounts under a configured root, and
' LoadMappings reads mapping rows. ResolveMap then climbs parent links to the nearest mapping that
' fits the account's side, and caches the result. MarkWorkInProgress must run before ResolveMap,
' because both FirmStatementSide and the INVENTORY fallback read IsWorkInProgress.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaFinancialStatementsService

    Private Shared Sub ApplyImportedComparative(target As SilaFinancialStatementPackageResult, snapshot As ImportedComparativeSnapshot, targetScale As Decimal)

        ' When the target, the snapshot or its package is missing, nothing changes and existing
        ' comparative values stay as they are.
        If target Is Nothing OrElse snapshot Is Nothing OrElse snapshot.Package Is Nothing Then
            Return
        End If

        ' A zero target scale is treated as 1 so the division cannot fail. With a snapshot scale
        ' of 1000 and a target scale of 1, the factor is 1000, so 12.5 becomes 12500 before
        ' rounding.
        Dim outputScale As Decimal = If(targetScale = 0D, 1D, targetScale)
        Dim factor As Decimal = snapshot.DisplayScale / outputScale

        ApplyStatementComparative(target.FinancialPosition, snapshot.Package.FinancialPosition, factor)
        ApplyStatementComparative(target.ProfitLossAndOci, snapshot.Package.ProfitLossAndOci, factor)
        ApplyStatementComparative(target.CashFlows, snapshot.Package.CashFlows, factor)

        ' Matching is case-insensitive, and the first snapshot row wins for a duplicate
        ' MovementCode. Target rows without a match keep their current comparative figures.
        Dim eqGroups = snapshot.Package.ChangesInEquity.AsEnumerable().GroupBy(Function(row) SafeText(row("MovementCode"))).ToDictionary(Function(group) group.Key, Function(group) group.First(), StringComparer.OrdinalIgnoreCase)
        For Each row In target.ChangesInEquity.Rows.Cast(Of DataRow)()
            Dim oldRow As DataRow = Nothing
            If Not eqGroups.TryGetValue(SafeText(row("MovementCode")), oldRow) Then Continue For
            row("ComparativeCapital") = RoundMoney(SafeDecimal(oldRow("Capital")) * factor)
            row("ComparativeReserves") = RoundMoney(SafeDecimal(oldRow("Reserves")) * factor)
            row("ComparativeRetainedEarnings") = RoundMoney(SafeDecimal(oldRow("RetainedEarnings")) * factor)
            row("ComparativePartners") = RoundMoney(SafeDecimal(oldRow("Partners")) * factor)
            row("ComparativeOtherEquity") = RoundMoney(SafeDecimal(oldRow("OtherEquity")) * factor)
            row("ComparativeTotal") = RoundMoney(SafeDecimal(oldRow("Total")) * factor)
        Next

        ' The snapshot note's CurrentAmount becomes this period's ComparativeAmount, matched by
        ' NoteCode with first-wins for duplicates.
        Dim noteGroups = snapshot.Package.Notes.AsEnumerable().GroupBy(Function(row) SafeText(row("NoteCode"))).ToDictionary(Function(group) group.Key, Function(group) group.First(), StringComparer.OrdinalIgnoreCase)
        For Each row In target.Notes.Rows.Cast(Of DataRow)()
            Dim oldRow As DataRow = Nothing
            If Not noteGroups.TryGetValue(SafeText(row("NoteCode")), oldRow) Then Continue For
            row("ComparativeAmount") = RoundMoney(SafeDecimal(oldRow("CurrentAmount")) * factor)
        Next
    End Sub

    ''' <summary>
    ''' Shared by the three line-based statements. Rows are matched case-insensitively by LineCode,
    ''' the first source row wins for duplicates, and scaling happens before rounding so rounding
    ''' applies to the output scale.
    ''' </summary>
    Private Shared Sub ApplyStatementComparative(target As DataTable, source As DataTable, factor As Decimal)
        Dim sourceGroups = source.AsEnumerable().GroupBy(Function(row) SafeText(row("LineCode"))).ToDictionary(Function(group) group.Key, Function(group) group.First(), StringComparer.OrdinalIgnoreCase)
        For Each row In target.Rows.Cast(Of DataRow)()
            Dim old As DataRow = Nothing
            If Not sourceGroups.TryGetValue(SafeText(row("LineCode")), old) Then Continue For
            row("ComparativeAmount") = RoundMoney(SafeDecimal(old("CurrentAmount")) * factor)
        Next
    End Sub

    Private Shared Function LoadAccounts(connectionString As String) As Dictionary(Of Long, AccountInfo)
        ' A null parent becomes 0, which later parent walks treat as the top of the tree.
        Dim table = ExecuteTable(connectionString, "SELECT TreeID,ISNULL(TreeParentID,0) TreeParentID,ISNULL(TreeNum,N'') TreeNum,ISNULL(TreeName,N'') TreeName,ISNULL(TreeType,N'') TreeType FROM dbo.TblTree", New SqlParameter() {})
        Dim result As New Dictionary(Of Long, AccountInfo)()
        For Each row As DataRow In table.Rows
            Dim account As New AccountInfo With {.TreeID = SafeLong(row("TreeID")), .ParentID = SafeLong(row("TreeParentID")), .TreeNum = SafeText(row("TreeNum")), .TreeName = SafeText(row("TreeName")), .TreeType = SafeText(row("TreeType"))}
            ' Rows whose TreeID is 0 are dropped; for a repeated ID the last row wins.
            If account.TreeID <> 0 Then result(account.TreeID) = account
        Next
        Return result
    End Function

    Private Shared Function LoadMappings(sourceConnection As String, mappingConnection As String, accounts As Dictionary(Of Long, AccountInfo)) As Dictionary(Of Long, MapInfo)
        ' Rows flagged Del=1 are excluded, and the joined TreeNum is what allows matching across
        ' databases.
        Dim table = ExecuteTable(mappingConnection, "SELECT m.TreeID,ISNULL(t.TreeNum,N'') TreeNum,m.PositionCode,m.PerformanceCode,m.OciCode,m.EquityComponentCode,m.NoteCode,ISNULL(m.LineCaption,N'') LineCaption,ISNULL(m.DisplayOrder,0) DisplayOrder,ISNULL(m.IsConfirmed,0) IsConfirmed FROM dbo.TblFinancialStatementAccountMap m LEFT JOIN dbo.TblTree t ON m.TreeID=t.TreeID WHERE ISNULL(m.Del,0)<>1", New SqlParameter() {})
        ' In one database, TreeIDs are used directly. Otherwise each mapping is tied to a source
        ' account through its normalized tree number, since IDs need not agree between databases.
        Dim isSameDatabase = SameDatabase(sourceConnection, mappingConnection)
        ' Blank numbers are left out, and when two accounts normalize to the same number, the
        ' first one's ID is used.
        Dim byNumber = accounts.Values.Where(Function(item) Not String.IsNullOrWhiteSpace(item.TreeNum)).GroupBy(Function(item) NormalizeTreeNumber(item.TreeNum)).ToDictionary(Function(group) group.Key, Function(group) group.First().TreeID, StringComparer.OrdinalIgnoreCase)
        Dim result As New Dictionary(Of Long, MapInfo)()
        For Each row As DataRow In table.Rows
            Dim treeID As Long
            If isSameDatabase Then
                treeID = SafeLong(row("TreeID"))
            Else
                Dim treeNumber = NormalizeTreeNumber(SafeText(row("TreeNum")))
                ' Mappings with no number, or whose number has no source account, are skipped.
                If treeNumber = "" OrElse Not byNumber.TryGetValue(treeNumber, treeID) Then Continue For
            End If
            ' A later mapping row for the same account overwrites an earlier one.
            result(treeID) = New MapInfo With {.TreeID = treeID, .PositionCode = SafeText(row("PositionCode")), .PerformanceCode = SafeText(row("PerformanceCode")), .OciCode = SafeText(row("OciCode")), .EquityComponentCode = SafeText(row("EquityComponentCode")), .NoteCode = SafeText(row("NoteCode")), .LineCaption = SafeText(row("LineCaption")), .DisplayOrder = SafeInteger(row("DisplayOrder")), .IsConfirmed = SafeBoolean(row("IsConfirmed"))}
        Next
        Return result
    End Function

    ''' <summary>
    ''' Starts at the account and climbs through its ancestors. It returns the first mapping that
    ''' does not conflict with the account's side, with SourceTreeID set to the ancestor that
    ''' supplied it, and caches every outcome per starting treeID.
    ''' </summary>
    Private Shared Function ResolveMap(treeID As Long, accounts As Dictionary(Of Long, AccountInfo), mappings As Dictionary(Of Long, MapInfo), cache As Dictionary(Of Long, ResolvedMap)) As ResolvedMap
        Dim existing As ResolvedMap = Nothing
        If cache.TryGetValue(treeID, existing) Then Return existing

        Dim selectedAccount As AccountInfo = Nothing
        Dim statementSide = If(accounts.TryGetValue(treeID, selectedAccount), FirmStatementSide(selectedAccount), "")
        Dim conflictSourceTreeID As Long = 0
        Dim conflictLineCode As String = ""

        Dim currentID = treeID
        Dim visited As New HashSet(Of Long)()
        ' The visited set stops the walk on cyclic parent links. The walk also ends at parent 0 or
        ' at an account missing from the tree.
        Do While currentID <> 0 AndAlso visited.Add(currentID)
            Dim map As MapInfo = Nothing
            If mappings.TryGetValue(currentID, map) Then
                Dim hasPosition = (If(map.PositionCode, "") <> "")
                Dim hasPerformance = (If(map.PerformanceCode, "") <> "" OrElse If(map.OciCode, "") <> "")
                ' A conflict is a POSITION account whose map has only performance or OCI codes, or
                ' a PERFORMANCE account whose map has only a position code. An empty side, or a
                ' map holding both kinds or neither, never conflicts, and conflicting maps are
                ' passed over.
                Dim conflicts = (statementSide = "POSITION" AndAlso Not hasPosition AndAlso hasPerformance) OrElse (statementSide = "PERFORMANCE" AndAlso hasPosition AndAlso Not hasPerformance)
                If conflicts Then
                    ' Only the nearest conflict is kept. If both the account and its parent
                    ' conflict, the account's own ID is reported.
                    If conflictSourceTreeID = 0 Then
                        conflictSourceTreeID = currentID
                        ' For a position account, the OCI code is reported ahead of the
                        ' performance code.
                        conflictLineCode = If(statementSide = "POSITION", If(If(map.OciCode, "") <> "", map.OciCode, map.PerformanceCode), map.PositionCode)
                    End If
                Else
                    ' The accepted mapping still carries the nearest skipped conflict, and
                    ' ExpectedSide is filled only when such a conflict was seen.
                    Dim resolvedConflict As New ResolvedMap With {
                        .TreeID = treeID,
                        .SourceTreeID = currentID,
                        .PositionCode = map.PositionCode,
                        .PerformanceCode = map.PerformanceCode,
                        .OciCode = map.OciCode,
                        .EquityComponentCode = map.EquityComponentCode,
                        .NoteCode = map.NoteCode,
                        .LineCaption = map.LineCaption,
                        .DisplayOrder = map.DisplayOrder,
                        .IsConfirmed = map.IsConfirmed,
                        .ConflictSourceTreeID = conflictSourceTreeID,
                        .ConflictLineCode = conflictLineCode,
                        .ExpectedSide = If(conflictSourceTreeID <> 0, statementSide, "")
                    }
                    cache(treeID) = resolvedConflict
                    Return resolvedConflict
                End If
            End If
            Dim account As AccountInfo = Nothing
            If Not accounts.TryGetValue(currentID, account) Then Exit Do
            currentID = account.ParentID
        Loop
        ' With no acceptable mapping, SourceTreeID is 0 and the codes are empty. NeedsSideFallback
        ' marks that conflicting mappings were the reason.
        Dim mismatchedResult As New ResolvedMap With {.TreeID = treeID, .SourceTreeID = 0}
        If conflictSourceTreeID <> 0 Then
            mismatchedResult.ConflictSourceTreeID = conflictSourceTreeID
            mismatchedResult.ConflictLineCode = conflictLineCode
            mismatchedResult.ExpectedSide = statementSide
            mismatchedResult.NeedsSideFallback = True
        End If
        ' Work-in-progress accounts fall back to the INVENTORY position line as unconfirmed. The
        ' fallback flag is cleared, while any recorded conflict fields remain.
        If selectedAccount IsNot Nothing AndAlso selectedAccount.IsWorkInProgress Then
            mismatchedResult.PositionCode = "INVENTORY"
            mismatchedResult.IsConfirmed = False
            mismatchedResult.NeedsSideFallback = False
        End If
        cache(treeID) = mismatchedResult
        Return mismatchedResult
    End Function

    ''' <summary>
    ''' Returns POSITION, PERFORMANCE or an empty string. Work-in-progress is checked first, then
    ''' the position keyword ahead of the performance keywords, so a type holding both counts as
    ''' POSITION.
    ''' </summary>
    Private Shared Function FirmStatementSide(account As AccountInfo) As String
        If account Is Nothing Then Return ""
        If account.IsWorkInProgress Then Return "POSITION"
        Dim treeType = (If(account.TreeType, "")).Trim()
        If treeType.Contains("ميزانية") Then Return "POSITION"
        If treeType.Contains("أرباح") OrElse treeType.Contains("متاجرة") OrElse treeType.Contains("تشغيل") OrElse treeType.Contains("مبيعات") OrElse treeType.Contains("مشتريات") OrElse treeType.Contains("مصروف") OrElse treeType.Contains("إيراد") Then Return "PERFORMANCE"
        Return ""
    End Function

    Private Shared Sub MarkWorkInProgress(connectionString As String, accounts As Dictionary(Of Long, AccountInfo))
        ' If the settings table or its column is absent, no account is flagged.
        If Not TableExists(connectionString, "TblTreeStatic") OrElse Not ColumnExists(connectionString, "TblTreeStatic", "TreeID_TahtAltashgelCost") Then Return
        Dim wipRoot = SafeLong(ExecuteScalar(connectionString, "SELECT TOP(1) ISNULL(TreeID_TahtAltashgelCost,0) FROM dbo.TblTreeStatic", New SqlParameter() {}))
        ' A root that is not positive, or is not in the loaded tree, leaves every account
        ' unflagged.
        If wipRoot <= 0 OrElse Not accounts.ContainsKey(wipRoot) Then Return
        For Each account In accounts.Values
            Dim current = account.TreeID
            Dim visited As New HashSet(Of Long)()
            ' The walk starts at the account itself, so the root is flagged too. The visited set
            ' ends the loop on cyclic parent links.
            Do While current <> 0 AndAlso visited.Add(current)
                If current = wipRoot Then
                    account.IsWorkInProgress = True
                    Exit Do
                End If
                Dim parent As AccountInfo = Nothing
                If Not accounts.TryGetValue(current, parent) Then Exit Do
                current = parent.ParentID
            Loop
        Next
    End Sub
End Class
