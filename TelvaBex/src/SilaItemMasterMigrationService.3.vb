' Converts item-master references from legacy text to numeric group and classification keys, with
' every step running on one caller-supplied connection and transaction. Optional reference tables
' gain ID columns, which are filled from session temp staging tables and then checked row by row;
' any gap raises an InvalidOperationException carrying a fixed code. Before the legacy text
' columns can go, each module and physical object that still depends on them is rejected. The one
' exception is ViewFatora, which is rewritten to read names through left joins to the new lookup
' tables while keeping its original output names and session settings. The item full-name text is
' rebuilt from the lookup names plus whichever descriptive columns exist.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class SilaItemMasterMigrationService

    ''' <summary>
    ''' Each table is handled only if it exists, so a database lacking either one passes through.
    ''' The two flags gate the data copy: without legacy text, only the new nullable ID columns are
    ''' added.
    ''' </summary>
    Private Shared Sub ConvertOptionalReferenceTables(connection As SqlConnection, transaction As SqlTransaction, hasGroupSheetLegacyText As Boolean, hasMemoLineLegacyText As Boolean)
        If TableExists(connection, transaction, "TblItemGroupAndSheet") Then
            ' The ALTER runs as its own command so that the UPDATE below, sent separately,
            ' compiles against the new column.
            If Not ColumnExists(connection, transaction, "TblItemGroupAndSheet", "ItemGroupID") Then _
                ExecuteNonQuery(connection, transaction, "ALTER TABLE dbo.TblItemGroupAndSheet ADD ItemGroupID bigint NULL;")

            If hasGroupSheetLegacyText Then
                ' Because of the LEFT JOIN, a staged row whose normalized name matches no group
                ' sets ItemGroupID to NULL rather than keeping an older value; the count below
                ' turns that into an error when the name was non-empty. Rows with no staged match
                ' are left untouched.
                ExecuteNonQuery(connection, transaction,
                    "UPDATE s
 SET ItemGroupID=g.ItemGroupID
FROM dbo.TblItemGroupAndSheet s
JOIN #SilaLegacyGroupSheetStage m ON m.IDNumber=s.IDNumber
LEFT JOIN dbo.TblItemGroup g ON g.GroupName=m.NormalizedGroup;")
                ' Only non-empty names must resolve; rows staged with an empty group may
                ' legitimately stay NULL.
                If ToInteger(ExecuteScalar(connection, transaction,
                    "SELECT COUNT(*)
 FROM dbo.TblItemGroupAndSheet s
 JOIN #SilaLegacyGroupSheetStage m ON m.IDNumber=s.IDNumber
 WHERE m.NormalizedGroup<>N'' AND s.ItemGroupID IS NULL")) <> 0 Then
                    Throw New InvalidOperationException("ITEM_MASTER_GROUP_SHEET_MAPPING_INCOMPLETE")
                End If
            End If
        End If

        If TableExists(connection, transaction, "TblItemJardMemoLine") Then
            If Not ColumnExists(connection, transaction, "TblItemJardMemoLine", "ItemGroupID") Then _
                ExecuteNonQuery(connection, transaction, "ALTER TABLE dbo.TblItemJardMemoLine ADD ItemGroupID bigint NULL;")
            If Not ColumnExists(connection, transaction, "TblItemJardMemoLine", "ItemClassificationID") Then _
                ExecuteNonQuery(connection, transaction, "ALTER TABLE dbo.TblItemJardMemoLine ADD ItemClassificationID bigint NULL;")

            If hasMemoLineLegacyText Then
                ' There are four ordered statements. The first resolves the named group, or the
                ' unspecified group when only a classification is given. The second looks up the
                ' classification inside the group ID just set, so it must follow the first. The
                ' third copies the item's own keys when both names are empty. The last writes the
                ' staged keys onto each real line by JardSessionLineID.
                ExecuteNonQuery(connection, transaction,
                    "UPDATE m
 SET ItemGroupID=g.ItemGroupID
FROM #SilaLegacyMemoLineStage m
JOIN dbo.TblItemGroup g
  ON g.GroupName=CASE WHEN m.NormalizedGroup=N'' AND m.NormalizedClassification<>N''
                      THEN N'" & SqlLiteral(UnspecifiedGroupName) & "' ELSE m.NormalizedGroup END
WHERE m.NormalizedGroup<>N'' OR m.NormalizedClassification<>N'';

UPDATE m
 SET ItemClassificationID=c.ItemClassificationID
FROM #SilaLegacyMemoLineStage m
JOIN dbo.TblItemClassification c
  ON c.ItemGroupID=m.ItemGroupID AND c.ClassificationName=m.NormalizedClassification
WHERE m.NormalizedClassification<>N'';

UPDATE m
 SET ItemGroupID=i.ItemGroupID,
     ItemClassificationID=i.ItemClassificationID
FROM #SilaLegacyMemoLineStage m
JOIN dbo.TblItem i ON i.ItemID=m.ItemID
WHERE m.NormalizedGroup=N'' AND m.NormalizedClassification=N'';

UPDATE l
 SET ItemGroupID=m.ItemGroupID,
     ItemClassificationID=m.ItemClassificationID
FROM dbo.TblItemJardMemoLine l
JOIN #SilaLegacyMemoLineStage m ON m.JardSessionLineID=l.JardSessionLineID;")

                ' Re-reads the real lines and counts any row whose stored keys disagree with its
                ' staged names. A named group must resolve to that name, and a classification-only
                ' row must sit in the group carrying the fixed code literal. A named
                ' classification must exist under the line's group with that name. A group-only
                ' row must carry no classification. A row with neither name copies the item's
                ' keys, with ISNULL(...,-1) making two NULLs compare equal. A row whose item is
                ' gone keeps both keys NULL.
                If ToInteger(ExecuteScalar(connection, transaction,
                    "SELECT COUNT(*)
FROM #SilaLegacyMemoLineStage m
JOIN dbo.TblItemJardMemoLine l ON l.JardSessionLineID=m.JardSessionLineID
LEFT JOIN dbo.TblItem i ON i.ItemID=m.ItemID
LEFT JOIN dbo.TblItemGroup g ON g.ItemGroupID=l.ItemGroupID
LEFT JOIN dbo.TblItemClassification c
  ON c.ItemClassificationID=l.ItemClassificationID AND c.ItemGroupID=l.ItemGroupID
WHERE (m.NormalizedGroup<>N'' AND (g.ItemGroupID IS NULL OR g.GroupName<>m.NormalizedGroup))
   OR (m.NormalizedGroup=N'' AND m.NormalizedClassification<>N'' AND
       (g.ItemGroupID IS NULL OR g.GroupCode=N'' OR g.GroupCode<>N'GRP-000000'))
   OR (m.NormalizedClassification<>N'' AND
       (c.ItemClassificationID IS NULL OR c.ClassificationName<>m.NormalizedClassification))
   OR (m.NormalizedClassification=N'' AND m.NormalizedGroup<>N'' AND l.ItemClassificationID IS NOT NULL)
   OR (m.NormalizedGroup=N'' AND m.NormalizedClassification=N'' AND m.ItemExists=1 AND
       (ISNULL(l.ItemGroupID,-1)<>ISNULL(i.ItemGroupID,-1) OR
        ISNULL(l.ItemClassificationID,-1)<>ISNULL(i.ItemClassificationID,-1)))
   OR (m.NormalizedGroup=N'' AND m.NormalizedClassification=N'' AND m.ItemExists=0 AND
       (l.ItemGroupID IS NOT NULL OR l.ItemClassificationID IS NOT NULL));")) <> 0 Then
                    Throw New InvalidOperationException("ITEM_MASTER_MEMO_LINE_ROUND_TRIP_INCOMPLETE")
                End If

                ' A differing total means the real table holds lines the stage does not, or the
                ' reverse, so the copy above cannot have matched the table exactly.
                If ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM #SilaLegacyMemoLineStage")) <>
                   ToInteger(ExecuteScalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemJardMemoLine")) Then
                    Throw New InvalidOperationException("ITEM_MASTER_MEMO_LINE_STAGE_COUNT_CHANGED")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nothing happens when TblItem has no ItemFullName column.
    ''' </summary>
    Private Shared Sub RebuildItemFullName(connection As SqlConnection, transaction As SqlTransaction)
        If Not ColumnExists(connection, transaction, "TblItem", "ItemFullName") Then
            Return
        End If

        ' Lookup names come first, in category, group, classification order, so they lead the
        ' rebuilt text.
        Dim sourceParts = New List(Of String) From {
            "ISNULL(cat.CategoryName,N'')",
            "ISNULL(grp.GroupName,N'')",
            "ISNULL(cls.ClassificationName,N'')"}
        ' Only columns present in this database are appended, in this fixed order; absent ones are
        ' skipped silently. Each is converted to nvarchar(max) so that numeric or date columns
        ' concatenate as text.
        For Each columnName In {"ItemAlwasf", "ItemStoreName", "ItemSecondName", "ItemPartNumber",
                                "ItemNote", "ItemModel", "ItemMadeYear", "ItemAlraqmAltejary",
                                "ItemCarName", "ItemCarModel", "ItemGlassType", "ItemGlassColor",
                                "ItemAlmaqas", "CarIDNo", "CarColor", "CarCountry", "CarMeter",
                                "CarYearMade", "CarMoreInfo", "CarEngine", "CarStore",
                                "CarStoreName", "CarStoreDate", "CarHajez", "CarHajezName",
                                "CarHajezDate", "CarSale", "CarSaleName", "CarSaleDate",
                                "ItemTreeName", "ItemKham2", "ItemKham1", "ItemKham3",
                                "ItemKham2Wazn", "ItemKham1Wazn", "ItemKham3Wazn", "ItemTadlee",
                                "ItemSenf", "ItemAltol", "ItemAlard", "ItemAlertefa",
                                "ItemSharehaAltol", "ItemSharehaAlard", "ItemForma",
                                "ItemAdadInForma", "ItemMasaha", "MontajNote", "ItemClolorCount",
                                "ItemKlasheh", "MontajColor1", "MontajColor2", "MontajColor3",
                                "MontajColor4", "MontajColor5", "ItemTaglef", "ItemTransfer"}
            If ColumnExists(connection, transaction, "TblItem", columnName) Then
                sourceParts.Add("ISNULL(CONVERT(nvarchar(max),i." & QuoteIdentifier(columnName) & "),N'')")
            End If
        Next

        ' Parts are joined by single spaces and only the ends are trimmed, so an empty middle part
        ' leaves a double space: category A, no group and classification C give "A  C".
        Dim sourceExpression = "LTRIM(RTRIM(" & String.Join("+N' '+", sourceParts.ToArray()) & "))"
        ' The category join is inner, so items whose ItemCategoryID matches no category keep their
        ' current ItemFullName. The classification contributes only when it belongs to the item's
        ' own group.
        ExecuteNonQuery(connection, transaction,
            "UPDATE i
 SET ItemFullName=" & sourceExpression & "
FROM dbo.TblItem i
JOIN dbo.TblItemCategory cat ON cat.CategoryID=i.ItemCategoryID
LEFT JOIN dbo.TblItemGroup grp ON grp.ItemGroupID=i.ItemGroupID
LEFT JOIN dbo.TblItemClassification cls
  ON cls.ItemClassificationID=i.ItemClassificationID AND cls.ItemGroupID=i.ItemGroupID;")
    End Sub

    ''' <summary>
    ''' Runs the checks in a fixed order and throws on the first hit, naming the offending object in
    ''' the message.
    ''' </summary>
    Private Shared Sub RejectUnexpectedLegacyDependencies(connection As SqlConnection, transaction As SqlTransaction)
        ' Scans every user module in sys.sql_modules, not only views, except dbo.ViewFatora, which
        ' RewriteViewFatora handles. A module counts when its recorded dependencies name either
        ' legacy column of TblItem. It also counts when its text mentions TblItem together with
        ' ItemGroup or ItemAltasnef, so a textual mention is enough even without a dependency row,
        ' including longer names that contain those words. COLUMNPROPERTY yields NULL for a
        ' missing column, which matches nothing in the IN list.
        Dim unexpectedViews = ExecuteDataTable(connection, transaction,
            "SELECT DISTINCT QUOTENAME(OBJECT_SCHEMA_NAME(o.object_id))+N'.'+QUOTENAME(o.name) AS ObjectName
FROM sys.sql_modules m
JOIN sys.objects o ON o.object_id=m.object_id
WHERE o.is_ms_shipped=0
  AND NOT (OBJECT_SCHEMA_NAME(o.object_id)=N'dbo' AND o.name=N'ViewFatora')
  AND (
      EXISTS(
          SELECT 1
          FROM sys.sql_expression_dependencies d
          WHERE d.referencing_id=o.object_id
            AND d.referenced_id=OBJECT_ID(N'dbo.TblItem')
            AND d.referenced_minor_id IN(
                COLUMNPROPERTY(OBJECT_ID(N'dbo.TblItem'),N'ItemGroup','ColumnId'),
                COLUMNPROPERTY(OBJECT_ID(N'dbo.TblItem'),N'ItemAltasnef','ColumnId')))
      OR (m.definition LIKE N'%TblItem%'
          AND (m.definition LIKE N'%ItemGroup%' OR m.definition LIKE N'%ItemAltasnef%'))
  )
ORDER BY ObjectName;")
        ' Rows are sorted, so the reported object is the alphabetically first one.
        If unexpectedViews.Rows.Count > 0 Then
            Throw New InvalidOperationException("UNEXPECTED_LEGACY_DEPENDENCY: " & SafeString(unexpectedViews.Rows(0)("ObjectName")))
        End If

        ' Physical objects on each table's legacy columns are checked next; the group-sheet and
        ' memo-line checks apply only when those tables exist.
        Dim dependency = FindPhysicalLegacyDependency(connection, transaction, "TblItem", {"ItemGroup", "ItemAltasnef"})
        If dependency <> "" Then
            Throw New InvalidOperationException("UNEXPECTED_LEGACY_DEPENDENCY: " & dependency)
        End If

        If TableExists(connection, transaction, "TblItemGroupAndSheet") AndAlso
           ColumnExists(connection, transaction, "TblItemGroupAndSheet", "ItemGroup") Then
            dependency = FindPhysicalLegacyDependency(connection, transaction, "TblItemGroupAndSheet", {"ItemGroup"})
            If dependency <> "" Then
                Throw New InvalidOperationException("UNEXPECTED_LEGACY_DEPENDENCY: " & dependency)
            End If
        End If

        If TableExists(connection, transaction, "TblItemJardMemoLine") Then
            dependency = FindPhysicalLegacyDependency(connection, transaction, "TblItemJardMemoLine", {"ItemGroup", "ItemAltasnef"})
            If dependency <> "" Then
                Throw New InvalidOperationException("UNEXPECTED_LEGACY_DEPENDENCY: " & dependency)
            End If
        End If

        ' ViewFatora is exempt from the module scan but is still rejected when it has an index, or
        ' when its definition reads back as NULL, as an encrypted module's does; the rewrite needs
        ' its plain text.
        If ViewExists(connection, transaction, "ViewFatora") Then
            If ToInteger(ExecuteScalar(connection, transaction,
                "SELECT COUNT(*) FROM sys.indexes WHERE object_id=OBJECT_ID(N'dbo.ViewFatora') AND index_id>0")) > 0 Then
                Throw New InvalidOperationException("UNEXPECTED_LEGACY_DEPENDENCY: indexed dbo.ViewFatora")
            End If
            If ExecuteScalar(connection, transaction,
                "SELECT definition FROM sys.sql_modules WHERE object_id=OBJECT_ID(N'dbo.ViewFatora')") Is DBNull.Value Then
                Throw New InvalidOperationException("UNEXPECTED_LEGACY_DEPENDENCY: encrypted dbo.ViewFatora")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a column_id list only for the given columns that exist, and with none returns an
    ''' empty string at once. Otherwise it unions indexes, foreign keys and user statistics on those
    ''' column ids. It also adds check constraints and computed columns whose definitions mention
    ''' either legacy name, whatever columnNames holds. It returns the alphabetically first
    ''' description, and callers treat an empty result as no dependency.
    ''' </summary>
    Private Shared Function FindPhysicalLegacyDependency(connection As SqlConnection, transaction As SqlTransaction,
                                                         tableName As String, columnNames As String()) As String
        Dim ids As New List(Of String)
        For Each columnName In columnNames
            If ColumnExists(connection, transaction, tableName, columnName) Then
                ids.Add("COLUMNPROPERTY(OBJECT_ID(N'dbo." & SqlLiteral(tableName) & "'),N'" & SqlLiteral(columnName) & "','ColumnId')")
            End If
        Next
        If ids.Count = 0 Then
            Return ""
        End If

        Dim columnIdList = String.Join(",", ids.ToArray())
        Dim objectIdExpression = "OBJECT_ID(N'dbo." & SqlLiteral(tableName) & "')"
        ' index_id>0 skips the heap row of sys.indexes, which is not an index.
        Return SafeString(ExecuteScalar(connection, transaction,
            "SELECT TOP(1) DependencyName
FROM(
    SELECT N'index '+QUOTENAME(i.name) AS DependencyName
    FROM sys.indexes i
    JOIN sys.index_columns ic ON ic.object_id=i.object_id AND ic.index_id=i.index_id
    WHERE i.object_id=" & objectIdExpression & " AND ic.column_id IN(" & columnIdList & ") AND i.index_id>0
    UNION ALL
    SELECT N'foreign key '+QUOTENAME(fk.name)
    FROM sys.foreign_keys fk
    JOIN sys.foreign_key_columns fkc ON fkc.constraint_object_id=fk.object_id
    WHERE fk.parent_object_id=" & objectIdExpression & " AND fkc.parent_column_id IN(" & columnIdList & ")
    UNION ALL
    SELECT N'check constraint '+QUOTENAME(cc.name)
    FROM sys.check_constraints cc
    WHERE cc.parent_object_id=" & objectIdExpression & "
      AND (cc.definition LIKE N'%ItemGroup%' OR cc.definition LIKE N'%ItemAltasnef%')
    UNION ALL
    SELECT N'computed column '+QUOTENAME(c.name)
    FROM sys.computed_columns c
    WHERE c.object_id=" & objectIdExpression & "
      AND (c.definition LIKE N'%ItemGroup%' OR c.definition LIKE N'%ItemAltasnef%')
    UNION ALL
    SELECT N'user statistic '+QUOTENAME(s.name)
    FROM sys.stats s
    JOIN sys.stats_columns sc ON sc.object_id=s.object_id AND sc.stats_id=s.stats_id
    WHERE s.object_id=" & objectIdExpression & " AND s.user_created=1 AND sc.column_id IN(" & columnIdList & ")
) d
ORDER BY DependencyName;"))
    End Function

    ''' <summary>
    ''' Rewrites the view so its ItemGroup and ItemAltasnef outputs come from the new lookup tables
    ''' while the output column names stay as before. Any shape it cannot parse throws rather than
    ''' guessing, and the whole change runs inside the caller's transaction.
    ''' </summary>
    Private Shared Sub RewriteViewFatora(connection As SqlConnection, transaction As SqlTransaction)
        If Not ViewExists(connection, transaction, "ViewFatora") Then
            Return
        End If

        Dim definitionTable = ExecuteDataTable(connection, transaction,
            "SELECT m.definition,m.uses_ansi_nulls,m.uses_quoted_identifier
FROM sys.sql_modules m
WHERE m.object_id=OBJECT_ID(N'dbo.ViewFatora');")
        ' Zero rows or a NULL definition means the text cannot be read back, so no rewrite is
        ' attempted.
        If definitionTable.Rows.Count <> 1 OrElse definitionTable.Rows(0).IsNull("definition") Then
            Throw New InvalidOperationException("VIEWFATORA_REWRITE_UNAVAILABLE")
        End If

        Dim definition = SafeString(definitionTable.Rows(0)("definition"))
        ' Accepts CREATE, CREATE OR ALTER or ALTER VIEW, a name optionally qualified with dbo and
        ' brackets, an optional column list and WITH SCHEMABINDING before AS; everything after AS
        ' becomes the body. Any other option, such as WITH ENCRYPTION, makes the header fail.
        Dim headerPattern = "(?is)^\s*(?:CREATE(?:\s+OR\s+ALTER)?|ALTER)\s+VIEW\s+(?:\[?dbo\]?\s*\.\s*)?\[?ViewFatora\]?\s*(?:\([^)]*\))?\s*(?:WITH\s+SCHEMABINDING\s*)?AS\b"
        Dim header = Regex.Match(definition, headerPattern)
        If Not header.Success Then
            Throw New InvalidOperationException("VIEWFATORA_REWRITE_UNSUPPORTED_HEADER")
        End If
        Dim body = definition.Substring(header.Index + header.Length).Trim()
        ' A bare SELECT * has no column list to rewrite, so it is refused.
        If Regex.IsMatch(body, "(?is)^SELECT\s+\*") Then
            Throw New InvalidOperationException("VIEWFATORA_REWRITE_UNSUPPORTED_UNQUALIFIED_STAR")
        End If

        ' Takes the first FROM or JOIN of TblItem, with or without dbo and brackets; the lookahead
        ' keeps longer names such as TblItemGroup from matching. The optional alias group may
        ' capture the next keyword, for example WHERE, which the check below discards.
        Dim sourceMatch = Regex.Match(body, "(?is)\b(?:FROM|JOIN)\s+(?:\[?dbo\]?\s*\.\s*)?\[?TblItem\]?(?![A-Za-z0-9_])(?:\s+(?:AS\s+)?(?<alias>\[[^\]]+\]|[A-Za-z_][A-Za-z0-9_]*))?")
        If Not sourceMatch.Success Then
            Throw New InvalidOperationException("VIEWFATORA_REWRITE_TBLITEM_SOURCE_NOT_FOUND")
        End If

        ' With no alias, or with a captured clause keyword, the table name itself qualifies column
        ' references.
        Dim itemAlias = StripIdentifierBrackets(sourceMatch.Groups("alias").Value)
        If itemAlias = "" OrElse IsSqlClauseKeyword(itemAlias) Then
            itemAlias = "TblItem"
        End If
        ' Aliases outside plain identifier characters are refused because the alias is spliced
        ' into regex patterns and join text below.
        If Not Regex.IsMatch(itemAlias, "^[A-Za-z_][A-Za-z0-9_]*$") Then
            Throw New InvalidOperationException("VIEWFATORA_REWRITE_UNSUPPORTED_ITEM_ALIAS")
        End If
        ' A star on the item table itself is refused before any expansion.
        If Regex.IsMatch(body, "(?i)(?<![A-Za-z0-9_])(?:\[" & Regex.Escape(itemAlias) & "\]|" & Regex.Escape(itemAlias) & ")\s*\.\s*\*") Then
            Throw New InvalidOperationException("VIEWFATORA_REWRITE_UNSUPPORTED_TBLITEM_STAR")
        End If

        ' The view's current output columns, in order, are the reference every later step must
        ' reproduce; the set gives case-insensitive lookups.
        Dim viewMetadata = LoadViewColumnMetadata(connection, transaction, "ViewFatora")
        Dim originalColumns As New List(Of String)
        Dim originalColumnSet As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each originalColumnRow As DataRow In viewMetadata.Rows
            Dim columnName = SafeString(originalColumnRow("name"))
            originalColumns.Add(columnName)
            originalColumnSet.Add(columnName)
        Next
        ' Qualified stars are replaced by explicit column lists first, so the checks and
        ' replacements below work on spelled-out column references.
        body = FreezeQualifiedWildcards(connection, transaction, body, originalColumns)
        Dim itemGroupPattern = QualifiedColumnPattern(itemAlias, "ItemGroup")
        Dim itemClassificationPattern = QualifiedColumnPattern(itemAlias, "ItemAltasnef")
        ' If the view outputs a legacy column but the body never references it through the item
        ' alias, the value comes from somewhere else, and the rewrite refuses.
        If originalColumnSet.Contains("ItemGroup") AndAlso Not ContainsSqlCodePattern(body, itemGroupPattern) Then
            Throw New InvalidOperationException("VIEWFATORA_REWRITE_UNSUPPORTED_ITEMGROUP_EXPRESSION")
        End If
        If originalColumnSet.Contains("ItemAltasnef") AndAlso Not ContainsSqlCodePattern(body, itemClassificationPattern) Then
            Throw New InvalidOperationException("VIEWFATORA_REWRITE_UNSUPPORTED_CLASSIFICATION_EXPRESSION")
        End If

        ' Each replacement expression is built from the stored metadata of that output column and
        ' the joined name column.
        Dim groupExpression = MetadataPreservingViewTextExpression(viewMetadata, "ItemGroup", "[__SilaItemGroup].[GroupName]")
        Dim classificationExpression = MetadataPreservingViewTextExpression(viewMetadata, "ItemAltasnef", "[__SilaItemClassification].[ClassificationName]")
        body = ReplaceSqlCodePattern(body, itemGroupPattern, groupExpression)
        body = ReplaceSqlCodePattern(body, itemClassificationPattern, classificationExpression)

        ' The top-level FROM is located only after the replacements, because they shift string
        ' offsets.
        Dim fromIndex = FindTopLevelKeyword(body, "FROM", 0)
        If fromIndex < 0 Then
            Throw New InvalidOperationException("VIEWFATORA_REWRITE_TOP_LEVEL_FROM_NOT_FOUND")
        End If

        Dim requiredOutputs As New List(Of String)
        ' Each call receives the original outputs and one name and source pair; any expressions it
        ' adds are appended to the projection just before the top-level FROM.
        AddRequiredViewOutput(originalColumns, originalColumnSet, requiredOutputs, "ItemGroup", "[__SilaItemGroup].[GroupName]")
        AddRequiredViewOutput(originalColumns, originalColumnSet, requiredOutputs, "ItemAltasnef", "[__SilaItemClassification].[ClassificationName]")
        AddRequiredViewOutput(originalColumns, originalColumnSet, requiredOutputs, "ItemCategory", "[__SilaItemCategory].[CategoryName]")
        AddRequiredViewOutput(originalColumns, originalColumnSet, requiredOutputs, "ItemCategoryCode", "[__SilaItemCategory].[CategoryCode]")
        AddRequiredViewOutput(originalColumns, originalColumnSet, requiredOutputs, "ItemCode", QuoteIdentifier(itemAlias) & ".[ItemCode]")

        If requiredOutputs.Count > 0 Then
            body = body.Insert(fromIndex, "," & Environment.NewLine &
                "       " & String.Join("," & Environment.NewLine & "       ", requiredOutputs.ToArray()) & Environment.NewLine & " ")
        End If

        ' The insertion moved FROM, so it is searched again. The FROM clause ends at the earliest
        ' top-level WHERE, GROUP, HAVING, ORDER or set operator found past the four letters of
        ' FROM. Trailing whitespace before that keyword is backed off so the joins attach to the
        ' last table source.
        fromIndex = FindTopLevelKeyword(body, "FROM", 0)
        Dim clauseEnd = body.Length
        For Each keyword In {"WHERE", "GROUP", "HAVING", "ORDER", "UNION", "EXCEPT", "INTERSECT"}
            Dim index = FindTopLevelKeyword(body, keyword, fromIndex + 4)
            If index >= 0 AndAlso index < clauseEnd Then
                clauseEnd = index
            End If
        Next
        While clauseEnd > 0 AndAlso Char.IsWhiteSpace(body(clauseEnd - 1))
            clauseEnd -= 1
        End While
        ' With no following clause, a final semicolon followed only by whitespace is excluded so
        ' the joins land before it.
        If clauseEnd = body.Length Then
            Dim semicolonIndex = body.LastIndexOf(";"c)
            If semicolonIndex >= 0 AndAlso body.Substring(semicolonIndex + 1).Trim() = "" Then
                clauseEnd = semicolonIndex
            End If
        End If

        Dim itemAliasIdentifier = QuoteIdentifier(itemAlias)
        ' The __Sila aliases are the ones the replacement expressions and required outputs already
        ' reference. LEFT joins keep every original row when an item has no group, classification
        ' or category. The classification must also belong to the item's group, as in the
        ' ItemFullName rebuild.
        Dim joins = Environment.NewLine &
            "LEFT JOIN dbo.TblItemGroup AS [__SilaItemGroup]" & vbLf &
            "  ON [__SilaItemGroup].[ItemGroupID]=" & itemAliasIdentifier & ".[ItemGroupID]" & vbLf &
            "LEFT JOIN dbo.TblItemClassification AS [__SilaItemClassification]" & vbLf &
            "  ON [__SilaItemClassification].[ItemClassificationID]=" & itemAliasIdentifier & ".[ItemClassificationID]" & vbLf &
            " AND [__SilaItemClassification].[ItemGroupID]=" & itemAliasIdentifier & ".[ItemGroupID]" & vbLf &
            "LEFT JOIN dbo.TblItemCategory AS [__SilaItemCategory]" & vbLf &
            "  ON [__SilaItemCategory].[CategoryID]=" & itemAliasIdentifier & ".[ItemCategoryID]" & vbLf
        body = body.Insert(clauseEnd, joins)

        ' SQL Server stores ANSI_NULLS and QUOTED_IDENTIFIER with a view when it is created. The
        ' ALTER therefore runs under the view's saved values, and the session's own values are
        ' captured for restoring afterwards.
        Dim savedAnsiNulls = Convert.ToBoolean(definitionTable.Rows(0)("uses_ansi_nulls"), System.Globalization.CultureInfo.InvariantCulture)
        Dim savedQuotedIdentifier = Convert.ToBoolean(definitionTable.Rows(0)("uses_quoted_identifier"), System.Globalization.CultureInfo.InvariantCulture)
        Dim currentAnsiNulls = ToInteger(ExecuteScalar(connection, transaction,
            "SELECT CONVERT(int,SESSIONPROPERTY('ANSI_NULLS'))")) = 1
        Dim currentQuotedIdentifier = ToInteger(ExecuteScalar(connection, transaction,
            "SELECT CONVERT(int,SESSIONPROPERTY('QUOTED_IDENTIFIER'))")) = 1

        Dim quotedColumnList As New List(Of String)
        For Each columnName In originalColumns
            quotedColumnList.Add(QuoteIdentifier(columnName))
        Next
        ' The explicit column list pins every output name to the original, whatever names the
        ' rewritten expressions would produce on their own.
        Dim alterSql = "ALTER VIEW dbo.ViewFatora(" & String.Join(",", quotedColumnList.ToArray()) & ") AS" &
            Environment.NewLine & body
        Try
            ExecuteNonQuery(connection, transaction, "SET ANSI_NULLS " & If(savedAnsiNulls, "ON", "OFF"))
            ExecuteNonQuery(connection, transaction, "SET QUOTED_IDENTIFIER " & If(savedQuotedIdentifier, "ON", "OFF"))
            ExecuteNonQuery(connection, transaction, alterSql)
            ' sp_refreshview and a zero-row SELECT force the new definition to bind and compile,
            ' so an invalid reference fails here inside the transaction. The refreshed metadata is
            ' then compared with the original.
            ExecuteNonQuery(connection, transaction, "EXEC sys.sp_refreshview N'dbo.ViewFatora';")
            ExecuteNonQuery(connection, transaction, "SELECT TOP(0) * FROM dbo.ViewFatora;")

            Dim refreshedMetadata = LoadViewColumnMetadata(connection, transaction, "ViewFatora")
            ValidatePreservedViewMetadata(viewMetadata, refreshedMetadata)
        Finally
            ' Restores the session settings even when the ALTER or the validation throws, so later
            ' commands on this connection run as before.
            ExecuteNonQuery(connection, transaction, "SET ANSI_NULLS " & If(currentAnsiNulls, "ON", "OFF"))
            ExecuteNonQuery(connection, transaction, "SET QUOTED_IDENTIFIER " & If(currentQuotedIdentifier, "ON", "OFF"))
        End Try
    End Sub

    ''' <summary>
    ''' Replaces each qualified star in the top-level projection with explicit "qualifier.[column]
    ''' AS [column]" items. Every projection item is checked, in order, against outputNames, and the
    ''' function consumes all names or throws.
    ''' </summary>
    Private Shared Function FreezeQualifiedWildcards(connection As SqlConnection, transaction As SqlTransaction,
                                                     body As String, outputNames As List(Of String)) As String
        Dim fromIndex = FindTopLevelKeyword(body, "FROM", 0)
        If fromIndex < 0 Then
            Throw New InvalidOperationException("VIEWFATORA_REWRITE_TOP_LEVEL_FROM_NOT_FOUND")
        End If
        ' Only the text between the top-level SELECT and FROM is treated as the projection;
        ' everything before SELECT and from FROM onward is kept verbatim.
        Dim prefix = body.Substring(0, fromIndex)
        Dim selectIndex = FindTopLevelKeyword(prefix, "SELECT", 0)
        If selectIndex < 0 Then
            Throw New InvalidOperationException("VIEWFATORA_REWRITE_TOP_LEVEL_SELECT_NOT_FOUND")
        End If

        Dim projectionStart = selectIndex + "SELECT".Length
        Dim projection = prefix.Substring(projectionStart)
        Dim pieces = SplitTopLevelProjection(projection)
        Dim frozenPieces As New List(Of String)
        Dim outputIndex As Integer
        ' Matches a whole item of the form alias.* or schema.table.*, with plain or bracketed
        ' identifiers and optional spaces around the dots.
        Dim wildcardPattern = "(?is)^\s*(?<qualifier>(?:\[[A-Za-z_][A-Za-z0-9_]*\]|[A-Za-z_][A-Za-z0-9_]*)(?:\s*\.\s*(?:\[[A-Za-z_][A-Za-z0-9_]*\]|[A-Za-z_][A-Za-z0-9_]*))?)\s*\.\s*\*\s*$"

        For index = 0 To pieces.Count - 1
            Dim piece = pieces(index).Trim()
            Dim wildcard = Regex.Match(piece, wildcardPattern)
            If Not wildcard.Success Then
                ' A non-star item must produce exactly the next expected output name; an item
                ' without a recognisable output name fails.
                Dim pieceOutputName = ProjectionOutputName(piece)
                If outputIndex >= outputNames.Count OrElse pieceOutputName = "" OrElse
                   Not String.Equals(outputNames(outputIndex), pieceOutputName, StringComparison.OrdinalIgnoreCase) Then
                    Throw New InvalidOperationException("VIEWFATORA_REWRITE_PROJECTION_METADATA_MISMATCH: " & pieceOutputName)
                End If
                frozenPieces.Add(piece)
                outputIndex += 1
                Continue For
            End If

            Dim qualifier = wildcard.Groups("qualifier").Value.Trim()
            Dim qualifierParts = Regex.Split(qualifier, "\s*\.\s*")
            Dim sourceName As String
            ' A one-part qualifier is resolved to its table through the body; a two-part qualifier
            ' is accepted only with schema dbo.
            If qualifierParts.Length = 1 Then
                sourceName = ResolveSimpleWildcardSourceName(body, StripIdentifierBrackets(qualifierParts(0)))
            ElseIf qualifierParts.Length = 2 AndAlso String.Equals(StripIdentifierBrackets(qualifierParts(0)), "dbo", StringComparison.OrdinalIgnoreCase) Then
                sourceName = StripIdentifierBrackets(qualifierParts(1))
            Else
                Throw New InvalidOperationException("VIEWFATORA_REWRITE_UNSUPPORTED_WILDCARD_SOURCE")
            End If
            If sourceName = "" OrElse Not Regex.IsMatch(sourceName, "^[A-Za-z_][A-Za-z0-9_]*$") Then
                Throw New InvalidOperationException("VIEWFATORA_REWRITE_UNSUPPORTED_WILDCARD_SOURCE")
            End If

            ' Columns come back in column_id order, the order in which a star expands.
            Dim sourceColumns = ExecuteDataTable(connection, transaction,
                "SELECT c.name
FROM sys.columns c
WHERE c.object_id=OBJECT_ID(N'dbo." & SqlLiteral(sourceName) & "')
ORDER BY c.column_id;")
            Dim expectedCount As Integer
            ' Counts the leading source columns that match the remaining output names, stopping at
            ' the first difference. For example, source A, B, C against remaining outputs A, B, X
            ' gives 2, so the star expands to A and B, and X must come from the next item. If the
            ' loop runs to its end, the count equals the shorter of the two lengths.
            For expectedCount = 0 To System.Math.Min(sourceColumns.Rows.Count, outputNames.Count - outputIndex) - 1
                If Not String.Equals(SafeString(sourceColumns.Rows(expectedCount)("name")),
                                     outputNames(outputIndex + expectedCount), StringComparison.OrdinalIgnoreCase) Then
                    Exit For
                End If
            Next
            ' Zero matches means the star no longer lines up with the stored outputs.
            If expectedCount <= 0 Then
                Throw New InvalidOperationException("VIEWFATORA_REWRITE_WILDCARD_METADATA_MISMATCH: " & sourceName)
            End If

            Dim expanded As New List(Of String)
            For sourceIndex = 0 To expectedCount - 1
                Dim sourceColumnName = SafeString(sourceColumns.Rows(sourceIndex)("name"))
                Dim outputColumnName = outputNames(outputIndex + sourceIndex)
                If Not String.Equals(sourceColumnName, outputColumnName, StringComparison.OrdinalIgnoreCase) Then
                    Throw New InvalidOperationException("VIEWFATORA_REWRITE_WILDCARD_METADATA_MISMATCH: " & sourceName & "." & outputColumnName)
                End If
                expanded.Add(qualifier & "." & QuoteIdentifier(sourceColumnName) &
                    " AS " & QuoteIdentifier(outputColumnName))
            Next
            frozenPieces.Add(String.Join("," & Environment.NewLine & "        ", expanded.ToArray()))
            outputIndex += expectedCount
        Next
        ' Every stored output must be accounted for; a projection that produces fewer columns than
        ' the view stores fails here.
        If outputIndex <> outputNames.Count Then
            Throw New InvalidOperationException("VIEWFATORA_REWRITE_PROJECTION_COLUMN_COUNT_MISMATCH")
        End If

        ' Rebuilds the body from the original text up to the end of the SELECT keyword, then the
        ' frozen items one per line, then everything from FROM onward.
        Return body.Substring(0, projectionStart) & Environment.NewLine & "        " &
            String.Join("," & Environment.NewLine & "        ", frozenPieces.ToArray()) & Environment.NewLine & body.Substring(fromIndex)
    End Function

End Class
