' Builds and runs the queries behind a stock-count memo sheet. LoadPersistedSessionLines reads the
' saved lines of one session as they were stored. LoadStockItems joins live store balances with
' the newest saved line for each item and expiry date. Both take the same optional category,
' filter-group and classification IDs and the same filter name, append each matching condition to
' a fixed SELECT, add ORDER BY last and hand the text and its parameter list to ExecuteDataTable.
' The saved-lines query swaps its legacy taxonomy columns for HistoricalTaxonomyProjection, which
' inspects the line table's columns on every call, and LoadStockItems calls EnsureSchema before
' sending any SQL.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaItemJardMemoService

#Region "Public Actions - Compatibility Facade"

    ''' <summary>
    ''' Both loaders switch on these names, together with FilterAll, FilterAjez, FilterZyada and the
    ''' literal Uncounted. Any other text passed as filterName adds no status condition, so the
    ''' caller gets the unfiltered rows rather than an error.
    ''' </summary>
    Public Const FilterCounted As String = "Counted"
    Public Const FilterMatched As String = "Matched"
    Public Const FilterNeedsAdjustment As String = "NeedsAdjustment"
    Public Const FilterBalanceChanged As String = "BalanceChanged"

    ''' <summary>
    ''' Neither sessionId is checked nor EnsureSchema called, and no item-type or deleted-item rule
    ''' is applied, so lines of any item stored in the session come back. An ItemType of 1 has no
    ''' branch in the type-name CASE and shows as the text 1. Because TblItem is left-joined, a line
    ''' whose item row is gone still appears, with the item columns NULL.
    ''' </summary>
    Private Shared Function LoadPersistedSessionLines(sessionId As Int64, filterName As String,
                                                      categoryId As Int64?,
                                                      filterGroupId As Int64?,
                                                      filterClassificationId As Int64?) As DataTable
        ' Saved lines are read as stored. The book scope is not checked again, SheetItemAllowed is
        ' always 1 and MelsavelChanged is always 0. Here NeedsAdjustment compares BookKmia with
        ' KmiaJard, not the Ajez and Zyada columns.
        Dim sql As String =
            "
SELECT l.JardSessionLineID,l.SessionID,l.StoreID,l.TreeCostID,l.TreeCostName,l.ItemID,l.ItemName,
       CASE ISNULL(i.ItemType,0) WHEN 0 THEN N'صنف' WHEN 2 THEN N'مواد خام' WHEN 3 THEN N'منتج' WHEN 4 THEN N'إضافات' ELSE CONVERT(nvarchar(50),ISNULL(i.ItemType,0)) END AS ItemTypeName,
       l.ItemCategoryID,REPLACE(ISNULL(categoryPath.FullPath,N''),N' / ',N' \ ') AS ItemCategory,
       i.ItemFilterGroupID,i.ItemFilterClassificationID,
       ISNULL(filterGroup.GroupName,N'') AS ItemFilterGroup,
       ISNULL(filterClassification.ClassificationName,N'') AS ItemFilterClassification,
       ISNULL(legacy.LegacyGroupName,N'') AS ItemGroup,ISNULL(legacy.LegacyClassificationName,N'') AS ItemAltasnef,
       l.ItemAlwasf,ISNULL(i.ItemHasSlahia,0) AS ItemHasSlahia,
       l.UnitID,l.UnitName,l.UnitKmia,l.SlahiaDate,l.BookKmia,
       ISNULL(l.OriginalBookKmia,l.BookKmia) AS OriginalBookKmia,l.PhysicalKmia,l.FatoraKmia,l.KmiaJard,
       ISNULL(l.LedgerKmiaAtCount,l.BookKmia) AS LedgerKmiaAtCount,ISNULL(l.CountMovementID,0) AS CountMovementID,
       l.CountUser,l.CountDate,l.CountTime,ISNULL(l.CountRevision,1) AS CountRevision,
       ISNULL(l.MovementAfterCount,0) AS MovementAfterCount,ISNULL(l.RolledPhysicalKmia,l.KmiaJard) AS RolledPhysicalKmia,
       l.Ajez,l.Zyada,l.ItemCost,l.JardCost,l.AljardQema,l.KmiaType,l.JardDone,
       CAST(1 AS bigint) AS SheetItemAllowed,
       CASE WHEN ISNULL(l.JardDone,0)=0 THEN N'غير مجرود' WHEN ISNULL(l.Ajez,0)>0 THEN N'عجز' WHEN ISNULL(l.Zyada,0)>0 THEN N'زيادة' ELSE N'مطابق' END AS CountStatus,
       l.SourceKind,l.ChangedFromBookKmia,l.Note,
       CAST(ISNULL(l.BookKmia,0)+ISNULL(l.MovementAfterCount,0) AS decimal(18,3)) AS CurrentStoreMelsavel,
       CAST(ROUND((ISNULL(l.BookKmia,0)+ISNULL(l.MovementAfterCount,0))-ISNULL(l.RolledPhysicalKmia,l.KmiaJard),3) AS decimal(18,3)) AS LiveDifference,
       CAST(CASE WHEN ISNULL(l.JardDone,0)=1 AND ABS(ROUND(ISNULL(l.BookKmia,0)-ISNULL(l.KmiaJard,0),3))>0.0001 THEN 1 ELSE 0 END AS bigint) AS NeedsAdjustment,
       CAST(0 AS bigint) AS MelsavelChanged
 FROM dbo.TblItemJardMemoLine l
 LEFT JOIN dbo.TblItem i ON i.ItemID=l.ItemID
 LEFT JOIN dbo.ViewItemCategoryPath categoryPath ON categoryPath.CategoryID=l.ItemCategoryID
 LEFT JOIN dbo.TblItemFilterGroup filterGroup ON filterGroup.FilterGroupID=i.ItemFilterGroupID AND filterGroup.Del=0
 LEFT JOIN dbo.TblItemLegacyTaxonomy legacy ON legacy.ItemID=i.ItemID
 LEFT JOIN dbo.TblItemFilterClassification filterClassification ON filterClassification.FilterClassificationID=i.ItemFilterClassificationID AND (filterClassification.FilterGroupID=i.ItemFilterGroupID OR (filterClassification.FilterGroupID IS NULL AND i.ItemFilterGroupID IS NULL)) AND filterClassification.Del=0
WHERE l.SessionID=@session_id AND ISNULL(l.Del,0)<>1"
        ' Each optional filter below adds its own named parameter together with its SQL text, so
        ' every parameter name in the finished query is declared exactly once.
        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId}
        }

        If categoryId.HasValue Then
            ' The closure view also matches items in sub-categories of the chosen category. Here
            ' the test uses the category stored on the line, not the item's current category.
            sql &= " AND EXISTS(SELECT 1 FROM dbo.ViewItemCategoryClosure filterCategory WHERE filterCategory.AncestorCategoryID=@category_id AND filterCategory.DescendantCategoryID=l.ItemCategoryID)"
            parameters.Add(New SqlParameter("@category_id", SqlDbType.BigInt) With {.Value = categoryId.Value})
        End If

        ' Compares against the item's current group from TblItem, not a value saved on the line.
        ' Because TblItem is left-joined, a line whose item row is missing has a NULL group and is
        ' dropped whenever this filter is set.
        If filterGroupId.HasValue Then
            sql &= " AND i.ItemFilterGroupID=@filter_group_id"
            parameters.Add(New SqlParameter("@filter_group_id", SqlDbType.BigInt) With {.Value = filterGroupId.Value})
        End If

        ' Applied independently of filterGroupId. When both are given, an item must carry both
        ' IDs, whatever group the classification row itself belongs to.
        If filterClassificationId.HasValue Then
            sql &= " AND i.ItemFilterClassificationID=@filter_classification_id"
            parameters.Add(New SqlParameter("@filter_classification_id", SqlDbType.BigInt) With {.Value = filterClassificationId.Value})
        End If

        ' A Nothing filter counts as All. Any name not listed here, All included, adds no
        ' condition. "Uncounted" is accepted even though no constant exists for it.
        Select Case If(filterName, FilterAll)
            ' Lines marked Del 1 never reach these filters, because the base WHERE already
            ' excludes them for every filter name.
            Case FilterCounted
                sql &= " AND ISNULL(l.JardDone,0)=1"
            Case "Uncounted"
                sql &= " AND ISNULL(l.JardDone,0)=0"
            ' Ajez and Zyada are read without testing JardDone, so a stored line with a positive
            ' Ajez or Zyada matches even while it is marked uncounted.
            Case FilterAjez
                sql &= " AND ISNULL(l.Ajez,0)>0"
            Case FilterZyada
                sql &= " AND ISNULL(l.Zyada,0)>0"
            Case FilterMatched
                sql &= " AND ISNULL(l.JardDone,0)=1 AND ISNULL(l.Ajez,0)=0 AND ISNULL(l.Zyada,0)=0"
            Case FilterNeedsAdjustment
                ' The two tests can disagree on the same row. A counted line with BookKmia 10,
                ' KmiaJard 10 and a stored Ajez of 2 passes this filter, yet its NeedsAdjustment
                ' column reads 0.
                sql &= " AND ISNULL(l.JardDone,0)=1 AND (ISNULL(l.Ajez,0)>0 OR ISNULL(l.Zyada,0)>0)"
            Case FilterBalanceChanged
                ' Here the test uses the stored MovementAfterCount. LoadStockItems instead
                ' compares the live store balance with the saved BookKmia.
                sql &= " AND ABS(ISNULL(l.MovementAfterCount,0))>0.0001"
        End Select

        ' ORDER BY has to be appended after every filter condition.
        sql &= " ORDER BY l.ItemName,l.SlahiaDate"
        ' This Replace needs the exact projection text in the SELECT above. If that text is
        ' edited, nothing is replaced and the legacy taxonomy columns are returned unchanged, with
        ' no error.
        sql = sql.Replace("ISNULL(legacy.LegacyGroupName,N'') AS ItemGroup,ISNULL(legacy.LegacyClassificationName,N'') AS ItemAltasnef",
                          HistoricalTaxonomyProjection())
        ' The finished text carries the session condition, any chosen filters, the ORDER BY and
        ' the replaced taxonomy columns. ExecuteDataTable receives the parameters as an array
        ' built after every Add above.
        Return ExecuteDataTable(sql, parameters.ToArray())
    End Function

    ''' <summary>
    ''' Returns the ItemGroup and ItemAltasnef projection for saved lines. It prefers text stored on
    ''' the line, then a name looked up by a stored ID, and falls back to the legacy taxonomy join.
    ''' The column list is read again on every call. The aliases must stay ItemGroup and
    ''' ItemAltasnef, because the caller's column set depends on them.
    ''' </summary>
    Private Shared Function HistoricalTaxonomyProjection() As String
        ' Only whether a column name is present matters here. The ID-based lookups below read the
        ' current name of that group or classification, not the name it had when the line was
        ' saved.
        Dim columns As HashSet(Of String) = LoadColumnsByConnectionString(GetConnectionString(), "TblItemJardMemoLine")
        ' These defaults equal the text LoadPersistedSessionLines replaces. When the line table
        ' has none of the four columns, the replacement leaves the query exactly as written.
        Dim groupExpression As String = "ISNULL(legacy.LegacyGroupName,N'')"
        Dim classificationExpression As String = "ISNULL(legacy.LegacyClassificationName,N'')"

        ' Once the line table has an ItemGroup column, it wins for every line. A NULL value there
        ' becomes an empty string and does not fall back to the ID lookup or the legacy join. The
        ' CONVERT to nvarchar(max) keeps the ISNULL result as text whatever the column's stored
        ' type.
        If columns.Contains("ItemGroup") Then
            groupExpression = "ISNULL(CONVERT(nvarchar(max),l.ItemGroup),N'')"
        ElseIf columns.Contains("ItemGroupID") Then
            ' Used only when the text column is absent. A NULL or unmatched ItemGroupID yields an
            ' empty string.
            groupExpression = "ISNULL((SELECT g.GroupName FROM dbo.TblItemGroup g WHERE g.ItemGroupID=l.ItemGroupID),N'')"
        End If

        ' Same precedence as the group expression: the ItemAltasnef text column beats
        ' ItemClassificationID, which beats the legacy join. The choice is made once for the whole
        ' query, not per line.
        If columns.Contains("ItemAltasnef") Then
            classificationExpression = "ISNULL(CONVERT(nvarchar(max),l.ItemAltasnef),N'')"
        ElseIf columns.Contains("ItemClassificationID") Then
            classificationExpression = "ISNULL((SELECT c.ClassificationName FROM dbo.TblItemClassification c WHERE c.ItemClassificationID=l.ItemClassificationID),N'')"
        End If

        ' The returned text is spliced into a SELECT list. It must stay a comma-separated pair of
        ' aliased expressions that use only the caller's aliases l and legacy, plus their own
        ' subquery aliases.
        Return groupExpression & " AS ItemGroup," & classificationExpression & " AS ItemAltasnef"
    End Function

    ''' <summary>
    ''' Loads the count sheet for a store. It merges live balances with the latest saved line of the
    ''' session, limited to the items the chosen book allows.
    ''' </summary>
    Public Shared Function LoadStockItems(storeId As Int64, treeCostId As Int64, treeCostName As String,
                                          sheetId As Int64, sessionId As Int64, filterName As String,
                                          Optional categoryId As Int64? = Nothing,
                                          Optional filterGroupId As Int64? = Nothing,
                                          Optional filterClassificationId As Int64? = Nothing) As DataTable
        ' A missing store returns an empty table with no columns. This check runs before the book
        ' check, so no store means no error even when no book is chosen.
        If storeId <= 0 Then Return New DataTable()
        ' A zero or negative sheetId throws a plain Exception carrying the user-facing message.
        ' Nothing has been sent to the database at this point.
        If sheetId <= 0 Then Throw New Exception("اختر دفتر مذكرة الجرد أولاً.")
        ' Runs before any SQL is sent for this load.
        EnsureSchema()
        ' CurrentRows makes one row per live balance key. Each item without expiry tracking gets a
        ' row from TblStoreItem. Each expiry date gets a row summed from TblSlahiaDate. An expiry
        ' item also gets a NULL-date remainder row when it has no date rows or when store balance
        ' and date total differ by more than 0.0001. StoreMelsavel 10 with dates holding 4 and 5
        ' gives rows of 4, 5 and 1. When the sheet has AllowFatoraItemGroupSheet set, only items
        ' in ViewItemEffectiveSheetScope enter. RowsToShow adds saved lines whose key is no longer
        ' live, recomputing their balance. A sessionId of 0 or less matches no saved lines.
        Dim sql As String =
               ";WITH CurrentRows AS (
    SELECT i.ItemID,
           CAST(NULL AS date) AS SlahiaDate,
           CAST(ISNULL(si.StoreMelsavel,0) AS decimal(18,3)) AS CurrentBookKmia
    FROM dbo.TblStoreItem si WITH (NOLOCK)
    INNER JOIN dbo.TblItem i WITH (NOLOCK) ON i.ItemID=si.ItemID
    WHERE si.StoreID=@store_id
       AND ISNULL(i.Del,0)<>1
       AND ISNULL(i.ItemType,0)<>1
       AND ISNULL(i.ItemHasSlahia,0)<>1
       AND (NOT EXISTS (SELECT 1 FROM dbo.TblSheet s WITH (NOLOCK) WHERE s.SheetID=@sheet_id AND ISNULL(s.AllowFatoraItemGroupSheet,0)=1)
            OR EXISTS (SELECT 1 FROM dbo.ViewItemEffectiveSheetScope cs WHERE cs.SheetID=@sheet_id AND cs.ItemID=i.ItemID))

    UNION ALL

    SELECT i.ItemID,
           sd.SlahiaDate,
           CAST(SUM(ISNULL(sd.SlahiaMelsavel,0)) AS decimal(18,3)) AS CurrentBookKmia
    FROM dbo.TblSlahiaDate sd WITH (NOLOCK)
    INNER JOIN dbo.TblItem i WITH (NOLOCK) ON i.ItemID=sd.ItemID
    WHERE sd.StoreID=@store_id
       AND ISNULL(i.Del,0)<>1
       AND ISNULL(i.ItemType,0)<>1
       AND ISNULL(i.ItemHasSlahia,0)=1
       AND (NOT EXISTS (SELECT 1 FROM dbo.TblSheet s WITH (NOLOCK) WHERE s.SheetID=@sheet_id AND ISNULL(s.AllowFatoraItemGroupSheet,0)=1)
            OR EXISTS (SELECT 1 FROM dbo.ViewItemEffectiveSheetScope cs WHERE cs.SheetID=@sheet_id AND cs.ItemID=i.ItemID))
     GROUP BY i.ItemID, sd.SlahiaDate

    UNION ALL

    SELECT i.ItemID,
           CAST(NULL AS date) AS SlahiaDate,
           CAST(ISNULL(si.StoreMelsavel,0)-ISNULL(sx.SlahiaTotal,0) AS decimal(18,3)) AS CurrentBookKmia
    FROM dbo.TblStoreItem si WITH (NOLOCK)
    INNER JOIN dbo.TblItem i WITH (NOLOCK) ON i.ItemID=si.ItemID
    OUTER APPLY (SELECT SUM(ISNULL(sdx.SlahiaMelsavel,0)) AS SlahiaTotal, COUNT(*) AS SlahiaRows FROM dbo.TblSlahiaDate sdx WITH (NOLOCK) WHERE sdx.ItemID=i.ItemID AND sdx.StoreID=@store_id) sx
    WHERE si.StoreID=@store_id
       AND ISNULL(i.Del,0)<>1
       AND ISNULL(i.ItemType,0)<>1
       AND ISNULL(i.ItemHasSlahia,0)=1
       AND (NOT EXISTS (SELECT 1 FROM dbo.TblSheet s WITH (NOLOCK) WHERE s.SheetID=@sheet_id AND ISNULL(s.AllowFatoraItemGroupSheet,0)=1)
            OR EXISTS (SELECT 1 FROM dbo.ViewItemEffectiveSheetScope cs WHERE cs.SheetID=@sheet_id AND cs.ItemID=i.ItemID))
       AND (ISNULL(sx.SlahiaRows,0)=0 OR ABS(ISNULL(si.StoreMelsavel,0)-ISNULL(sx.SlahiaTotal,0))>0.0001)
), RowsToShow AS (
    SELECT ItemID, SlahiaDate, CurrentBookKmia
    FROM CurrentRows

    UNION ALL

    SELECT l.ItemID,
           l.SlahiaDate,
           CAST(CASE WHEN l.SlahiaDate IS NULL
                     THEN ISNULL(si.StoreMelsavel,0)
                          - CASE WHEN EXISTS (SELECT 1 FROM dbo.TblItem ix WITH (NOLOCK) WHERE ix.ItemID=l.ItemID AND ISNULL(ix.ItemHasSlahia,0)=1)
                                 THEN ISNULL((SELECT SUM(ISNULL(sdx.SlahiaMelsavel,0)) FROM dbo.TblSlahiaDate sdx WITH (NOLOCK) WHERE sdx.ItemID=l.ItemID AND sdx.StoreID=@store_id),0)
                                 ELSE 0 END
                     ELSE ISNULL((SELECT SUM(ISNULL(sd.SlahiaMelsavel,0))
                                  FROM dbo.TblSlahiaDate sd WITH (NOLOCK)
                                  WHERE sd.ItemID=l.ItemID AND sd.StoreID=@store_id AND sd.SlahiaDate=l.SlahiaDate),0)
                END AS decimal(18,3)) AS CurrentBookKmia
    FROM dbo.TblItemJardMemoLine l WITH (NOLOCK)
    LEFT JOIN dbo.TblStoreItem si WITH (NOLOCK) ON si.ItemID=l.ItemID AND si.StoreID=@store_id
    WHERE @session_id>0
      AND l.SessionID=@session_id
      AND ISNULL(l.Del,0)<>1
      AND NOT EXISTS (
          SELECT 1 FROM CurrentRows r
          WHERE r.ItemID=l.ItemID
            AND ((r.SlahiaDate IS NULL AND l.SlahiaDate IS NULL) OR r.SlahiaDate=l.SlahiaDate)
      )
)
SELECT
    ISNULL(l.JardSessionLineID,0) AS JardSessionLineID,
    @session_id AS SessionID,
     i.ItemID,
     i.ItemName,
     i.ItemCategoryID,
     REPLACE(ISNULL(categoryPath.FullPath,N''),N' / ',N' \ ') AS ItemCategory,
     i.ItemFilterGroupID,
     i.ItemFilterClassificationID,
    CASE ISNULL(i.ItemType,0)
         WHEN 0 THEN N'صنف'
         WHEN 1 THEN N'خدمة'
         WHEN 2 THEN N'مواد خام'
         WHEN 3 THEN N'منتج'
         WHEN 4 THEN N'إضافات'
         ELSE CONVERT(nvarchar(50),ISNULL(i.ItemType,0)) END AS ItemTypeName,
    ISNULL(filterGroup.GroupName,N'') AS ItemFilterGroup,
    ISNULL(filterClassification.ClassificationName,N'') AS ItemFilterClassification,
       ISNULL(legacy.LegacyGroupName,N'') AS ItemGroup,ISNULL(legacy.LegacyClassificationName,N'') AS ItemAltasnef,
    ISNULL(i.ItemAlwasf,N'') AS ItemAlwasf,
    ISNULL(i.ItemHasSlahia,0) AS ItemHasSlahia,
    ISNULL(l.UnitID, ISNULL(u.UnitID,0)) AS UnitID,
    ISNULL(l.UnitName, ISNULL(u.UnitName,N'')) AS UnitName,
    ISNULL(l.UnitKmia, ISNULL(u.UnitKmia,1)) AS UnitKmia,
    r.SlahiaDate,
    ISNULL(l.TreeCostID,@tree_cost_id) AS TreeCostID,
    ISNULL(l.TreeCostName,@tree_cost_name) AS TreeCostName,
    ISNULL(l.BookKmia, r.CurrentBookKmia) AS BookKmia,
    ISNULL(l.OriginalBookKmia,ISNULL(l.BookKmia,r.CurrentBookKmia)) AS OriginalBookKmia,
    ISNULL(l.PhysicalKmia,0) AS PhysicalKmia,
    ISNULL(l.FatoraKmia,0) AS FatoraKmia,
    ISNULL(l.KmiaJard,0) AS KmiaJard,
    ISNULL(l.LedgerKmiaAtCount,ISNULL(l.BookKmia,r.CurrentBookKmia)) AS LedgerKmiaAtCount,
    ISNULL(l.CountMovementID,0) AS CountMovementID,
    ISNULL(l.CountUser,0) AS CountUser,
    l.CountDate,l.CountTime,ISNULL(l.CountRevision,1) AS CountRevision,
    CAST(CASE WHEN ISNULL(l.JardDone,0)=1 THEN ROUND(r.CurrentBookKmia-ISNULL(l.BookKmia,r.CurrentBookKmia),3) ELSE 0 END AS decimal(18,3)) AS MovementAfterCount,
    CAST(CASE WHEN ISNULL(l.JardDone,0)=1 THEN ROUND(ISNULL(l.KmiaJard,0)+(r.CurrentBookKmia-ISNULL(l.BookKmia,r.CurrentBookKmia)),3) ELSE 0 END AS decimal(18,3)) AS RolledPhysicalKmia,
    ISNULL(l.Ajez,0) AS Ajez,
    ISNULL(l.Zyada,0) AS Zyada,
    ISNULL(l.ItemCost, ISNULL(lcost.ItemCost,ISNULL(i.ItemCost,0))) AS ItemCost,
    ISNULL(l.JardCost, ISNULL(lcost.ItemCost,ISNULL(i.ItemCost,0)) * ISNULL(u.UnitKmia,1)) AS JardCost,
    ISNULL(l.AljardQema,0) AS AljardQema,
    ISNULL(l.KmiaType,N'') AS KmiaType,
     ISNULL(l.JardDone,0) AS JardDone,
     CAST(CASE WHEN EXISTS (SELECT 1 FROM dbo.TblSheet s WITH (NOLOCK) WHERE s.SheetID=@sheet_id AND ISNULL(s.AllowFatoraItemGroupSheet,0)=1)
                    AND NOT EXISTS (SELECT 1 FROM dbo.ViewItemEffectiveSheetScope cs WHERE cs.SheetID=@sheet_id AND cs.ItemID=i.ItemID)
               THEN 0 ELSE 1 END AS bigint) AS SheetItemAllowed,
     CASE WHEN EXISTS (SELECT 1 FROM dbo.TblSheet s WITH (NOLOCK) WHERE s.SheetID=@sheet_id AND ISNULL(s.AllowFatoraItemGroupSheet,0)=1)
                    AND NOT EXISTS (SELECT 1 FROM dbo.ViewItemEffectiveSheetScope cs WHERE cs.SheetID=@sheet_id AND cs.ItemID=i.ItemID)
               THEN N'غير مسموح بالدفتر'
          WHEN ISNULL(l.JardDone,0)=0 THEN N'غير مجرود'
          WHEN ISNULL(l.Ajez,0)>0 THEN N'عجز'
         WHEN ISNULL(l.Zyada,0)>0 THEN N'زيادة'
         ELSE N'مطابق' END AS CountStatus,
    ISNULL(l.SourceKind,N'') AS SourceKind,
    ISNULL(l.ChangedFromBookKmia,0) AS ChangedFromBookKmia,
    ISNULL(l.Note,N'') AS Note,
    r.CurrentBookKmia AS CurrentStoreMelsavel,
    CAST(CASE WHEN ISNULL(l.JardDone,0)=1 THEN ROUND(r.CurrentBookKmia-(ISNULL(l.KmiaJard,0)+(r.CurrentBookKmia-ISNULL(l.BookKmia,r.CurrentBookKmia))),3) ELSE 0 END AS decimal(18,3)) AS LiveDifference,
    CAST(CASE WHEN ISNULL(l.JardDone,0)=1 AND (ISNULL(l.Ajez,0)>0 OR ISNULL(l.Zyada,0)>0) THEN 1 ELSE 0 END AS bigint) AS NeedsAdjustment,
    CASE WHEN l.JardSessionLineID IS NOT NULL AND ABS(r.CurrentBookKmia - ISNULL(l.BookKmia,0)) > 0.0001 THEN 1 ELSE 0 END AS MelsavelChanged
FROM RowsToShow r
INNER JOIN dbo.TblItem i WITH (NOLOCK) ON i.ItemID=r.ItemID
 LEFT JOIN dbo.ViewItemCategoryPath categoryPath WITH (NOLOCK) ON categoryPath.CategoryID=i.ItemCategoryID
 LEFT JOIN dbo.TblItemFilterGroup filterGroup WITH (NOLOCK) ON filterGroup.FilterGroupID=i.ItemFilterGroupID AND filterGroup.Del=0
 LEFT JOIN dbo.TblItemLegacyTaxonomy legacy ON legacy.ItemID=i.ItemID
 LEFT JOIN dbo.TblItemFilterClassification filterClassification WITH (NOLOCK) ON filterClassification.FilterClassificationID=i.ItemFilterClassificationID AND (filterClassification.FilterGroupID=i.ItemFilterGroupID OR (filterClassification.FilterGroupID IS NULL AND i.ItemFilterGroupID IS NULL)) AND filterClassification.Del=0
OUTER APPLY (
    SELECT TOP(1) uu.UnitID, uu.UnitName, uu.UnitKmia
    FROM dbo.TblUnity uu WITH (NOLOCK)
    WHERE uu.ItemID=i.ItemID
    ORDER BY CASE WHEN ISNULL(uu.UnitDefult,0)=1 THEN 0 ELSE 1 END, uu.UnitID
) u
OUTER APPLY (
    SELECT TOP(1) ll.*
    FROM dbo.TblItemJardMemoLine ll WITH (NOLOCK)
    WHERE @session_id>0
      AND ll.SessionID=@session_id
      AND ll.ItemID=r.ItemID
      AND ISNULL(ll.Del,0)<>1
      AND ((ll.SlahiaDate IS NULL AND r.SlahiaDate IS NULL) OR ll.SlahiaDate=r.SlahiaDate)
    ORDER BY ll.JardSessionLineID DESC
) l
OUTER APPLY (
    SELECT TOP(1) lc.ItemCost
    FROM dbo.TblItemJardMemoLine lc WITH (NOLOCK)
    WHERE @session_id>0
      AND lc.SessionID=@session_id
      AND lc.ItemID=r.ItemID
      AND ISNULL(lc.Del,0)<>1
    ORDER BY lc.JardSessionLineID DESC
) lcost
WHERE ISNULL(i.Del,0)<>1
  AND ISNULL(i.ItemType,0)<>1" & SilaItemMasterQueryHelper.StandardItemFilter(GetConnectionString(), "i")

        ' treeCostId and treeCostName are only used for rows that have no saved line. A Nothing
        ' name is sent as an empty string.
        Dim parameters As New List(Of SqlParameter) From {
            New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId},
            New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = storeId},
            New SqlParameter("@sheet_id", SqlDbType.BigInt) With {.Value = sheetId},
            New SqlParameter("@tree_cost_id", SqlDbType.BigInt) With {.Value = treeCostId},
            New SqlParameter("@tree_cost_name", SqlDbType.NVarChar) With {.Value = If(treeCostName, "")}
        }

        If categoryId.HasValue Then
            ' Here the item's current category is used. Saved lines of items moved to another
            ' category follow the item.
            sql &= " AND EXISTS(SELECT 1 FROM dbo.ViewItemCategoryClosure filterCategory WHERE filterCategory.AncestorCategoryID=@category_id AND filterCategory.DescendantCategoryID=i.ItemCategoryID)"
            parameters.Add(New SqlParameter("@category_id", SqlDbType.BigInt) With {.Value = categoryId.Value})
        End If

        ' Here TblItem is inner-joined and deleted items are excluded by the WHERE clause. These
        ' filters therefore only ever see rows whose item still exists.
        If filterGroupId.HasValue Then
            sql &= " AND i.ItemFilterGroupID=@filter_group_id"
            parameters.Add(New SqlParameter("@filter_group_id", SqlDbType.BigInt) With {.Value = filterGroupId.Value})
        End If

        If filterClassificationId.HasValue Then
            sql &= " AND i.ItemFilterClassificationID=@filter_classification_id"
            parameters.Add(New SqlParameter("@filter_classification_id", SqlDbType.BigInt) With {.Value = filterClassificationId.Value})
        End If

        ' The l columns come from an OUTER APPLY, so items with no saved line read JardDone 0.
        ' Uncounted therefore includes them and Counted never does.
        Select Case If(filterName, FilterAll)
            ' Saved lines for items outside the book scope can still reach this point through
            ' RowsToShow and pass these filters like any other row. Only SheetItemAllowed 0 and
            ' the not-allowed CountStatus mark them.
            Case FilterCounted
                sql &= " AND ISNULL(l.JardDone,0)=1"
            Case "Uncounted"
                sql &= " AND ISNULL(l.JardDone,0)=0"
            ' Ajez and Zyada come from the newest saved line for the item and expiry date. Older
            ' lines for the same key are ignored by every filter here.
            Case FilterAjez
                sql &= " AND ISNULL(l.Ajez,0)>0"
            Case FilterZyada
                sql &= " AND ISNULL(l.Zyada,0)>0"
            Case FilterMatched
                sql &= " AND ISNULL(l.JardDone,0)=1 AND ISNULL(l.Ajez,0)=0 AND ISNULL(l.Zyada,0)=0"
            ' Here the filter and the returned NeedsAdjustment column use the same Ajez/Zyada
            ' test, so every row this filter keeps shows NeedsAdjustment 1.
            Case FilterNeedsAdjustment
                sql &= " AND ISNULL(l.JardDone,0)=1 AND (ISNULL(l.Ajez,0)>0 OR ISNULL(l.Zyada,0)>0)"
            ' With a saved BookKmia of 10, a KmiaJard of 8 and a current balance of 12, the
            ' difference of 2 passes this test. The same row shows MovementAfterCount 2,
            ' RolledPhysicalKmia 10 and LiveDifference 2.
            Case FilterBalanceChanged
                ' Only rows with a saved line can match. A newly stocked item with no line is
                ' never reported as changed.
                sql &= " AND l.JardSessionLineID IS NOT NULL AND ABS(r.CurrentBookKmia-ISNULL(l.BookKmia,0))>0.0001"
        End Select

        ' Must stay the last clause added. Every filter above is appended as an AND to the WHERE
        ' clause, after StandardItemFilter.
        sql &= " ORDER BY i.ItemName"

        ' ItemCost falls back from the matching line, to the newest line of the item at any expiry
        ' date, then to TblItem. A row with no line gets JardCost as that cost times its default
        ' unit's UnitKmia: a cost of 2.5 and a unit of 12 give 30. Uncounted rows report
        ' MovementAfterCount, RolledPhysicalKmia and LiveDifference as 0.
        Return ExecuteDataTable(sql, parameters.ToArray())
    End Function

#End Region
End Class
