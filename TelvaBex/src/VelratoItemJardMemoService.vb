' Holds the SQL text and process-wide caches for a stock-count memo service, and runs schema setup
' once per database. The SQL constants cover several jobs: finding and updating a count line,
' loading item and unit details with book quantities, checking whether a sheet allows an item, and
' totalling expiry-dated quantities. Some constants are fragments that only work when spliced into
' a query that defines the aliases they use. EnsureSchema derives a cache key from the connection
' string and calls EnsureSchemaCore under a shared lock, so it runs at most once for each database
' that succeeds.
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class SilaItemJardMemoService



    ''' <summary>
    ''' Holds the same text as AutoFillUncounted, so a comparison by value cannot tell the two
    ''' apart.
    ''' </summary>
    Public Const FilterUncounted As String = "Uncounted"

    Public Const AutoFillUncounted As String = "Uncounted"

    Private Const SchemaVersion As Integer = 1

    ''' <summary>
    ''' Fragment beginning with AND, to be appended to a WHERE clause that defines the aliases f and
    ''' s. ISNULL turns NULL flags into 0, so rows with unset flags pass. It also excludes sheets
    ''' whose DocumentType is 5, 17, 13 or 18.
    ''' </summary>
    Private Const LedgerFilterSql As String =
        "
                 AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1
                 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)"

    Private Const UpdateExistingLineSql As String =
        "
 UPDATE dbo.TblItemJardMemoLine
 SET ItemName=@item_name,
     ItemCategoryID=@item_category_id,
     ItemAlwasf=@item_alwasf,
     UnitID=@unit_id,
    UnitName=@unit_name,
    UnitKmia=@unit_kmia,
    TreeCostID=@tree_cost_id,
    TreeCostName=@tree_cost_name,
    BookKmia=@book_kmia,
    LedgerKmiaAtCount=@ledger_at_count,
    CountMovementID=@count_movement_id,
    CountUser=@count_user,
    CountDate=@count_date,
    CountTime=@count_time,
    CountRevision=@count_revision,
    PhysicalKmia=@physical_kmia,
    FatoraKmia=@physical_kmia,
    KmiaJard=@kmia_jard,
    MovementAfterCount=@movement_after_count,
    RolledPhysicalKmia=@rolled_physical,
    Ajez=@ajez,
    Zyada=@zyada,
    ItemCost=@item_cost,
    JardCost=@jard_cost,
    AljardQema=@aljard_qema,
     KmiaType=@kmia_type,
     JardDone=1,
     CalcVersion=3,
     SourceKind=@source_kind,
    ChangedFromBookKmia=0,
    Note=@note,
    EditUser=@edit_user,
    EditDate=@edit_date,
    EditTime=@edit_time,
    Del=0
 WHERE JardSessionLineID=@line_id"


    Private Const EngineItemDetailsSql As String =
        "
SELECT TOP(1)
       i.ItemID,
       ISNULL(i.ItemName,N'') AS ItemName,
       i.ItemCategoryID,
       ISNULL(i.ItemAlwasf,N'') AS ItemAlwasf,
       ISNULL(i.ItemHasSlahia,0) AS ItemHasSlahia,
       ISNULL(lcost.ItemCost,ISNULL(i.ItemCost,0)) AS ItemCost,
       ISNULL(u.UnitID,0) AS UnitID,
       ISNULL(u.UnitName,N'') AS UnitName,
       ISNULL(u.UnitKmia,1) AS UnitKmia
 FROM dbo.TblItem i WITH (NOLOCK)
LEFT JOIN dbo.TblUnity u WITH (NOLOCK) ON u.ItemID=i.ItemID AND ((@unit_id=0 AND ISNULL(u.UnitDefult,0)=1) OR u.UnitID=@unit_id)
OUTER APPLY (
    SELECT TOP(1) l.ItemCost
    FROM dbo.TblItemJardMemoLine l WITH (NOLOCK)
    WHERE @session_id>0 AND l.SessionID=@session_id AND l.ItemID=i.ItemID AND ISNULL(l.Del,0)<>1
    ORDER BY l.JardSessionLineID DESC
) lcost
WHERE i.ItemID=@item_id
  AND ISNULL(i.Del,0)<>1
  AND ISNULL(i.ItemType,0)<>1
  AND EXISTS (SELECT 1 FROM dbo.TblStoreItem si WITH (NOLOCK) WHERE si.ItemID=i.ItemID AND si.StoreID=@store_id)
ORDER BY CASE WHEN ISNULL(u.UnitDefult,0)=1 THEN 0 ELSE 1 END"

    Private Const LoadItemDetailsSql As String =
        "
SELECT TOP(1)
       i.ItemID,
       ISNULL(i.ItemName,N'') AS ItemName,
       i.ItemCategoryID,
       REPLACE(ISNULL(categoryPath.FullPath,N''),N' / ',N' \ ') AS ItemCategory,
       i.ItemFilterGroupID,
       i.ItemFilterClassificationID,
       ISNULL(filterGroup.GroupName,N'') AS ItemFilterGroup,
       ISNULL(filterClassification.ClassificationName,N'') AS ItemFilterClassification,
       ISNULL(legacy.LegacyGroupName,N'') AS ItemGroup,ISNULL(legacy.LegacyClassificationName,N'') AS ItemAltasnef,
       ISNULL(i.ItemAlwasf,N'') AS ItemAlwasf,
       ISNULL(i.ItemHasSlahia,0) AS ItemHasSlahia,
       ISNULL(lcost.ItemCost,ISNULL(i.ItemCost,0)) AS ItemCost,
       ISNULL(u.UnitID,0) AS UnitID,
       ISNULL(u.UnitName,N'') AS UnitName,
       ISNULL(u.UnitKmia,1) AS UnitKmia,
       CAST(CASE WHEN @slahia_date IS NULL
                 THEN ISNULL((SELECT TOP(1) StoreMelsavel FROM dbo.TblStoreItem WHERE ItemID=i.ItemID AND StoreID=@store_id),0)
                 ELSE ISNULL((SELECT SUM(ISNULL(SlahiaMelsavel,0)) FROM dbo.TblSlahiaDate WHERE ItemID=i.ItemID AND StoreID=@store_id AND SlahiaDate=@slahia_date),0)
            END AS decimal(18,3)) AS BookKmia
 FROM dbo.TblItem i WITH (NOLOCK)
 LEFT JOIN dbo.ViewItemCategoryPath categoryPath WITH (NOLOCK) ON categoryPath.CategoryID=i.ItemCategoryID
 LEFT JOIN dbo.TblItemFilterGroup filterGroup WITH (NOLOCK) ON filterGroup.FilterGroupID=i.ItemFilterGroupID AND filterGroup.Del=0
 LEFT JOIN dbo.TblItemLegacyTaxonomy legacy ON legacy.ItemID=i.ItemID
 LEFT JOIN dbo.TblItemFilterClassification filterClassification WITH (NOLOCK) ON filterClassification.FilterClassificationID=i.ItemFilterClassificationID AND (filterClassification.FilterGroupID=i.ItemFilterGroupID OR (filterClassification.FilterGroupID IS NULL AND i.ItemFilterGroupID IS NULL)) AND filterClassification.Del=0
LEFT JOIN dbo.TblUnity u WITH (NOLOCK) ON u.ItemID=i.ItemID AND ((@unit_id=0 AND ISNULL(u.UnitDefult,0)=1) OR u.UnitID=@unit_id)
OUTER APPLY (
    SELECT TOP(1) l.ItemCost
    FROM dbo.TblItemJardMemoLine l WITH (NOLOCK)
    WHERE @session_id>0 AND l.SessionID=@session_id AND l.ItemID=i.ItemID AND ISNULL(l.Del,0)<>1
    ORDER BY l.JardSessionLineID DESC
) lcost
WHERE i.ItemID=@item_id
  AND ISNULL(i.Del,0)<>1
  AND ISNULL(i.ItemType,0)<>1
  AND EXISTS (SELECT 1 FROM dbo.TblStoreItem si WITH (NOLOCK) WHERE si.ItemID=i.ItemID AND si.StoreID=@store_id)
ORDER BY CASE WHEN ISNULL(u.UnitDefult,0)=1 THEN 0 ELSE 1 END"

    Private Const ItemAllowedSql As String =
        "SELECT CASE WHEN NOT EXISTS(SELECT 1 FROM dbo.TblSheet WHERE SheetID=@SheetID AND ISNULL(AllowFatoraItemGroupSheet,0)=1) THEN 1 WHEN EXISTS( SELECT 1 FROM dbo.TblItem i  INNER JOIN dbo.ViewItemEffectiveSheetScope cs ON cs.ItemID=i.ItemID AND cs.SheetID=@SheetID  WHERE i.ItemID=@ItemID AND ISNULL(i.Del,0)<>1) THEN 1 ELSE 0 END"



    ''' <summary>
    ''' Refers to i.ItemID, so it must be embedded where the outer alias i exists. With no rows,
    ''' SlahiaTotal is NULL while SlahiaRows is 0.
    ''' </summary>
    Private Const UndatedExpiryTotalsSql As String =
        "SELECT SUM(ISNULL(sdx.SlahiaMelsavel,0)) AS SlahiaTotal, COUNT(*) AS SlahiaRows FROM dbo.TblSlahiaDate sdx WITH (NOLOCK) WHERE sdx.ItemID=i.ItemID AND sdx.StoreID=@store_id"

    ''' <summary>
    ''' Starts with a minus sign, so it must follow an arithmetic expression over alias l. For items
    ''' without expiry tracking it subtracts 0.
    ''' </summary>
    Private Const UndatedExpiryLineDeductionSql As String =
        "
                          - CASE WHEN EXISTS (SELECT 1 FROM dbo.TblItem ix WITH (NOLOCK) WHERE ix.ItemID=l.ItemID AND ISNULL(ix.ItemHasSlahia,0)=1)
                                 THEN ISNULL((SELECT SUM(ISNULL(sdx.SlahiaMelsavel,0)) FROM dbo.TblSlahiaDate sdx WITH (NOLOCK) WHERE sdx.ItemID=l.ItemID AND sdx.StoreID=@store_id),0)
                                 ELSE 0 END"


    ''' <summary>
    ''' Net movement for dated rows only, using the same exclusions as LedgerFilterSql. For example,
    ''' KmiaShra 10 and KmiaPay 4 give 6. The outer ISNULL returns 0 when no rows match.
    ''' </summary>
    Private Const MovementExpiryBalanceSql As String =
        "
SELECT ISNULL(SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)),0)
FROM dbo.TblFatoraHaraka h
INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
INNER JOIN dbo.TblSheet s ON h.DocumentType=s.SheetID
WHERE h.ItemID=@item_id AND h.StoreID=@store_id AND h.SlahiaDate IS NOT NULL
  AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1
  AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)"



    Private Const ExistingLineSql As String =
        "
SELECT TOP(1) *
FROM dbo.TblItemJardMemoLine WITH (UPDLOCK,HOLDLOCK)
WHERE SessionID=@session_id
  AND ItemID=@item_id
  AND ISNULL(Del,0)<>1
  AND ((@slahia_date IS NULL AND SlahiaDate IS NULL) OR SlahiaDate=@slahia_date)
ORDER BY JardSessionLineID DESC"


    ''' <summary>
    ''' Keys of databases already passed through EnsureSchemaCore; read and written only under
    ''' SchemaGateLock.
    ''' </summary>
    Private Shared ReadOnly SchemaEnsuredDatabases As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly SchemaGateLock As New Object
    Private Shared ReadOnly TableColumnsCache As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)

    Private Shared ReadOnly BatchParameterRegex As New Regex("@([A-Za-z0-9_]+)", RegexOptions.Compiled)

    ''' <summary>
    ''' Keyed case-insensitively; accesses are paired with ItemCodeColumnLock.
    ''' </summary>
    Private Shared ReadOnly ItemCodeColumnCache As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly ItemCodeColumnLock As New Object

    ''' <summary>
    ''' Private constructor, so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Sub EnsureSchema()

        Dim connectionString = GetConnectionString()
        Dim cacheKey = SchemaCacheKey(connectionString)

        ' Serialises concurrent first-time callers to the same database.
        ' Once a database has been validated its key lives in the HashSet
        ' and later calls return without a database round-trip.
        SyncLock SchemaGateLock

            ' Checked inside the lock so that two first-time callers cannot both run the core
            ' setup.
            If SchemaEnsuredDatabases.Contains(cacheKey) Then Return

            EnsureSchemaCore(connectionString)
            ' The key is added only after EnsureSchemaCore returns. If it throws, the key is not
            ' recorded and the next call tries again.
            SchemaEnsuredDatabases.Add(cacheKey)

        End SyncLock
    End Sub


End Class
