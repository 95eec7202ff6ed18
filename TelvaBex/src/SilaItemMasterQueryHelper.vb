' Builds SQL text fragments and runs small schema and item checks for the item master table
' dbo.TblItem and its category, filter group, filter classification and legacy taxonomy lookups.
' Column lists found in sys.columns are cached per connection string in shared dictionaries, so
' each connection string is queried once per process. CompatibilityJoins supplies the fixed
' __Sila* aliases that CompatibilityProjection and the search-text branch of
' AddParameterizedFilters refer to, so those fragments need the joins in the same FROM clause.
' Item aliases go through RequireAlias before they are placed into SQL text, and filter values are
' passed as command parameters. SilaItemCategoryRecord is an immutable holder for one category row
' with trimmed text.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Public NotInheritable Class SilaItemMasterQueryHelper
    ''' <summary>
    ''' Each VALUES row is an (object, OBJECT_ID type, column) triple, where 'U' is a user table and
    ''' 'V' is a view. A row is kept when its object is absent or lacks that column, so the query
    ''' returns the distinct object names needing repair and no rows when everything is present.
    ''' </summary>
    Friend Const SearchSchemaMissingSql As String =
        "SELECT DISTINCT r.ObjectName " &
        "FROM (VALUES " &
        "(N'TblItem',N'U',N'ItemID'),(N'TblItem',N'U',N'ItemCode'),(N'TblItem',N'U',N'ItemCategoryID'),(N'TblItem',N'U',N'ItemFilterGroupID'),(N'TblItem',N'U',N'ItemFilterClassificationID'),(N'TblItemCategory',N'U',N'CategoryID'),(N'TblItemCategory',N'U',N'CategoryCode'),(N'TblItemCategory',N'U',N'CategoryName'),(N'TblItemCategory',N'U',N'ParentCategoryID'),(N'TblItemCategory',N'U',N'IsActive'),(N'TblItemCategory',N'U',N'SortOrder'),(N'TblItemCategory',N'U',N'Del')," &
        "(N'ViewItemCategoryPath',N'V',N'CategoryID'),(N'ViewItemCategoryPath',N'V',N'FullPath'),(N'ViewItemCategoryClosure',N'V',N'AncestorCategoryID'),(N'ViewItemCategoryClosure',N'V',N'DescendantCategoryID'),(N'TblItemLegacyTaxonomy',N'U',N'ItemID'),(N'TblItemLegacyTaxonomy',N'U',N'LegacyGroupName'),(N'TblItemLegacyTaxonomy',N'U',N'LegacyClassificationName')," &
        "(N'TblItemFilterGroup',N'U',N'FilterGroupID'),(N'TblItemFilterGroup',N'U',N'GroupName'),(N'TblItemFilterGroup',N'U',N'Del'),(N'TblItemFilterClassification',N'U',N'FilterClassificationID'),(N'TblItemFilterClassification',N'U',N'FilterGroupID'),(N'TblItemFilterClassification',N'U',N'ClassificationName'),(N'TblItemFilterClassification',N'U',N'Del')," &
        "(N'TblItemCategoryAndSheet',N'U',N'ItemCategoryID'),(N'TblItemCategoryAndSheet',N'U',N'SheetID'),(N'ViewItemEffectiveSheetScope',N'V',N'SheetID'),(N'ViewItemEffectiveSheetScope',N'V',N'ItemID')" &
        ") r(ObjectName,ObjectType,ColumnName) " &
        "WHERE OBJECT_ID(N'dbo.'+r.ObjectName,r.ObjectType) IS NULL OR NOT EXISTS (SELECT 1 FROM sys.columns c WHERE c.object_id=OBJECT_ID(N'dbo.'+r.ObjectName,r.ObjectType) AND c.name=r.ColumnName)"

    ''' <summary>
    ''' Meant to be appended to a WHERE clause: TOP(0) yields no rows, so NOT EXISTS is always true
    ''' and filters nothing. The batch still has to bind every listed column across all nine
    ''' objects, so a missing table, view or column makes the whole statement fail instead of
    ''' returning partial results.
    ''' </summary>
    Friend Const SearchSchemaBindingGuardSql As String =
        " AND NOT EXISTS (" &
        "SELECT 1 FROM (" &
            "SELECT TOP(0) " &
            "schemaItem.ItemID AS C01,schemaItem.ItemCode AS C02,schemaItem.ItemCategoryID AS C03,schemaItem.ItemFilterGroupID AS C04,schemaItem.ItemFilterClassificationID AS C05," &
            "schemaCategory.CategoryID AS C06,schemaCategory.CategoryCode AS C07,schemaCategory.CategoryName AS C08,schemaCategory.ParentCategoryID AS C09,schemaCategory.IsActive AS C10,schemaCategory.SortOrder AS C11,schemaCategory.Del As C12," &
            "schemaPath.CategoryID AS C13,schemaPath.FullPath AS C14,schemaClosure.AncestorCategoryID AS C15,schemaClosure.DescendantCategoryID AS C16," &
            "schemaLegacy.ItemID AS C17,schemaLegacy.LegacyGroupName AS C18,schemaLegacy.LegacyClassificationName AS C19," &
            "schemaGroup.FilterGroupID AS C20,schemaGroup.GroupName AS C21,schemaGroup.Del As C22," &
            "schemaClassification.FilterClassificationID AS C23,schemaClassification.FilterGroupID As C24,schemaClassification.ClassificationName As C25,schemaClassification.Del As C26," &
            "schemaSheet.ItemCategoryID AS C27,schemaSheet.SheetID AS C28,schemaEffectiveSheet.SheetID AS C29,schemaEffectiveSheet.ItemID AS C30 " &
            "FROM dbo.TblItem schemaItem " &
            "CROSS JOIN dbo.TblItemCategory schemaCategory " &
            "CROSS JOIN dbo.ViewItemCategoryPath schemaPath " &
            "CROSS JOIN dbo.ViewItemCategoryClosure schemaClosure " &
            "CROSS JOIN dbo.TblItemLegacyTaxonomy schemaLegacy " &
            "CROSS JOIN dbo.TblItemFilterGroup schemaGroup " &
            "CROSS JOIN dbo.TblItemFilterClassification schemaClassification " &
            "CROSS JOIN dbo.TblItemCategoryAndSheet schemaSheet " &
            "CROSS JOIN dbo.ViewItemEffectiveSheetScope schemaEffectiveSheet) schemaRequired)"

    ''' <summary>
    ''' Keyed by connection string with ordinal comparison; each value holds the subset of EiadaNo,
    ''' ExamNo and IsRoom present on dbo.TblItem, and an empty array is cached as well. Every access
    ''' is under SyncLock on the dictionary itself.
    ''' </summary>
    Private Shared ReadOnly StandardItemColumnsCache As New Dictionary(Of String, String())(StringComparer.Ordinal)
    ''' <summary>
    ''' Holds bracket-quoted dbo.TblItem column names per connection string, in column_id order, for
    ''' ItemCardProjectionWithoutImage. Only non-empty lists are stored, and every access is under
    ''' SyncLock on the dictionary.
    ''' </summary>
    Private Shared ReadOnly ItemCardProjectionCache As New Dictionary(Of String, String())()
    ''' <summary>
    ''' Private constructor: all members are Shared, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Returns conditions that keep only rows where each optional flag column is NULL or 0.
    ''' Example: if only EiadaNo and IsRoom exist and the alias is i, the result is " AND
    ''' ISNULL(i.[EiadaNo],0)=0 AND ISNULL(i.[IsRoom],0)=0"; if none exist it returns "".
    ''' </summary>
    Public Shared Function StandardItemFilter(connectionString As String, itemAlias As String) As String
        Dim alias_ As String = RequireAlias(itemAlias)
        Dim columns As String() = Nothing
        ' An empty connection string skips the cache in both directions, so each such call runs
        ' the sys.columns query again.
        If Not String.IsNullOrEmpty(connectionString) Then
            SyncLock StandardItemColumnsCache : StandardItemColumnsCache.TryGetValue(connectionString, columns) : End SyncLock
        End If
        ' The lock is not held during the query, so two threads that both miss can each query; the
        ' later write replaces an equal result.
        If columns Is Nothing Then
            Dim foundColumns As New List(Of String)()
            Using connection As New SqlConnection(connectionString), command As New SqlCommand("SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItem') AND name IN(N'EiadaNo',N'ExamNo',N'IsRoom')", connection)
                connection.Open() : Using reader = command.ExecuteReader() : While reader.Read() : foundColumns.Add(reader.GetString(0)) : End While : End Using
            End Using
            columns = foundColumns.ToArray()
            If Not String.IsNullOrEmpty(connectionString) Then
                SyncLock StandardItemColumnsCache : StandardItemColumnsCache(connectionString) = columns : End SyncLock
            End If
        End If
        Dim output As New List(Of String)()
        ' Column names can only come from the fixed IN list of three, so the bracketing never has
        ' to escape anything.
        For Each columnName As String In columns : output.Add("ISNULL(" & alias_ & ".[" & columnName & "],0)=0") : Next
        Return If(output.Count = 0, "", " AND " & String.Join(" AND ", output))
    End Function


    ''' <summary>
    ''' itemExpression must be alias.ItemID, for example o.ItemID, and becomes " AND EXISTS(SELECT 1
    ''' FROM dbo.TblItem __StandardItem WHERE __StandardItem.ItemID=o.ItemID" followed by the
    ''' StandardItemFilter conditions for alias __StandardItem and a closing parenthesis.
    ''' </summary>
    Public Shared Function StandardItemIdFilter(connectionString As String, itemExpression As String) As String
        If Not Regex.IsMatch(itemExpression, "^[A-Za-z_][A-Za-z0-9_]*\.ItemID$") Then Throw New ArgumentException("A qualified ItemID expression is required.")
        Return " AND EXISTS(SELECT 1 FROM dbo.TblItem __StandardItem WHERE __StandardItem.ItemID=" & itemExpression & StandardItemFilter(connectionString, "__StandardItem") & ")"
    End Function

    ''' <summary>
    ''' Returns every dbo.TblItem column except ItemImage, TOKEN and HomeAssistantURL, qualified
    ''' with the alias. Example with alias c and columns ItemID, ItemCode: "c.[ItemID],
    ''' c.[ItemCode]".
    ''' </summary>
    Public Shared Function ItemCardProjectionWithoutImage(connectionString As String, itemAlias As String) As String
        Dim alias_ As String = RequireAlias(itemAlias)
        If String.IsNullOrEmpty(connectionString) Then Throw New ArgumentException("A connection string is required.")
        Dim columns As String() = Nothing
        ' The cache check and the later store are separate lock sections, so the database is
        ' queried without holding the lock.
        SyncLock ItemCardProjectionCache
            If ItemCardProjectionCache.TryGetValue(connectionString, columns) Then
                Return alias_ & "." & String.Join(", " & alias_ & ".", columns)
            End If
        End SyncLock

        Dim foundColumns As New List(Of String)()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand("SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblItem') AND name NOT IN(N'ItemImage',N'TOKEN',N'HomeAssistantURL') ORDER BY column_id", connection)
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        ' Doubling a closing bracket keeps a column name containing "]" inside a
                        ' single quoted identifier.
                        foundColumns.Add("[" & reader.GetString(0).Replace("]", "]]") & "]")
                    End While
                End Using
            End Using
        End Using
        ' No rows means OBJECT_ID returned NULL and the table is absent, so the method fails here
        ' and never caches an empty list.
        If foundColumns.Count = 0 Then Throw New InvalidOperationException("لم يتم العثور على جدول الأصناف TblItem في قاعدة بيانات الشركة.")
        columns = foundColumns.ToArray()
        SyncLock ItemCardProjectionCache
            ItemCardProjectionCache(connectionString) = columns
        End SyncLock
        Return alias_ & "." & String.Join(", " & alias_ & ".", columns)
    End Function

    ''' <summary>
    ''' True only when exactly one dbo.TblItem row has this ID and passes the StandardItemFilter
    ''' flag conditions; IDs of zero or below return False without any database call.
    ''' </summary>
    Public Shared Function IsStandardItem(connectionString As String, itemID As Long) As Boolean
        If itemID <= 0 Then Return False
        ' Built before the main connection opens; on a cache miss this opens its own separate
        ' connection to read the flag columns.
        Dim constraints As String = StandardItemFilter(connectionString, "i")
        Using connection As New SqlConnection(connectionString), command As New SqlCommand("SELECT COUNT(*) FROM dbo.TblItem i WHERE i.ItemID=@id" & constraints, connection)
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = itemID
            connection.Open()
            Return Convert.ToInt64(command.ExecuteScalar()) = 1
        End Using
    End Function

    ''' <summary>
    ''' The message is followed by a line break and the missing object names joined with ", ", in
    ''' the order the caller passes them.
    ''' </summary>
    Friend Shared Function CreateSearchSchemaException(missing As IReadOnlyList(Of String)) As Exception
        Return New InvalidOperationException("لم يكتمل تحديث الفئات في قاعدة بيانات الشركة. أغلق الشركة وأكمل تحديثها قبل البحث عن الأصناف." & Environment.NewLine & "بنية ناقصة أو غير متاحة: " & String.Join(", ", missing))
    End Function

    ''' <summary>
    ''' Returns the item's key and lookup columns plus display columns that resolve to N'' when no
    ''' joined row matches. ItemCategory is FullPath with every " / " changed to " \ ", so "A / B"
    ''' becomes "A \ B". It refers to __Sila* aliases that only CompatibilityJoins creates.
    ''' </summary>
    Public Shared Function CompatibilityProjection(itemAlias As String) As String
        Dim a As String = RequireAlias(itemAlias)
        Return a & ".ItemID," & a & ".ItemCode," & a & ".ItemCategoryID," & a & ".ItemFilterGroupID," & a & ".ItemFilterClassificationID," &
            "REPLACE(ISNULL(__SilaCategoryPath.FullPath,N''),N' / ',N' \ ') AS ItemCategory," &
            "ISNULL(__SilaCategory.CategoryCode,N'') AS ItemCategoryCode," &
            "ISNULL(__SilaCategoryPath.FullPath,N'') AS ItemCategoryPath," &
            "ISNULL(__SilaFilterGroup.GroupName,N'') AS ItemFilterGroup," &
            "ISNULL(__SilaFilterClassification.ClassificationName,N'') AS ItemFilterClassification," &
            "ISNULL(__SilaLegacyTaxonomy.LegacyGroupName,N'') AS ItemGroup," &
            "ISNULL(__SilaLegacyTaxonomy.LegacyClassificationName,N'') AS ItemAltasnef"
    End Function

    ''' <summary>
    ''' All joins are LEFT, so an item with no category, group, classification or legacy row still
    ''' appears with NULL lookup columns. Category, group and classification rows flagged Del are
    ''' excluded from the match.
    ''' </summary>
    Public Shared Function CompatibilityJoins(itemAlias As String) As String
        Dim a As String = RequireAlias(itemAlias)
        Return " LEFT JOIN dbo.TblItemCategory __SilaCategory ON __SilaCategory.CategoryID=" & a & ".ItemCategoryID AND __SilaCategory.Del=0" &
            " LEFT JOIN dbo.ViewItemCategoryPath __SilaCategoryPath ON __SilaCategoryPath.CategoryID=" & a & ".ItemCategoryID" &
            " LEFT JOIN dbo.TblItemFilterGroup __SilaFilterGroup ON __SilaFilterGroup.FilterGroupID=" & a & ".ItemFilterGroupID AND __SilaFilterGroup.Del=0" &
            " LEFT JOIN dbo.TblItemFilterClassification __SilaFilterClassification ON __SilaFilterClassification.FilterClassificationID=" & a & ".ItemFilterClassificationID AND (__SilaFilterClassification.FilterGroupID=" & a & ".ItemFilterGroupID OR (__SilaFilterClassification.FilterGroupID IS NULL AND " & a & ".ItemFilterGroupID IS NULL)) AND __SilaFilterClassification.Del=0" &
            " LEFT JOIN dbo.TblItemLegacyTaxonomy __SilaLegacyTaxonomy ON __SilaLegacyTaxonomy.ItemID=" & a & ".ItemID"
    End Function

    ''' <summary>
    ''' Returns the same expression as CategoryDisplayPathExpression: the category path with " \ "
    ''' separators.
    ''' </summary>
    Public Shared Function CategoryNameExpression(itemAlias As String) As String
        Return CategoryDisplayPathExpression(itemAlias)
    End Function
    Public Shared Function CategoryCodeExpression(itemAlias As String) As String
        Dim alias_ As String = RequireAlias(itemAlias)
        ' Each lookup expression here is a correlated scalar subquery: TOP(1) guarantees at most
        ' one value and ISNULL turns no match into N'', so it can be placed directly in a SELECT
        ' list without adding joins.
        Return "ISNULL((SELECT TOP(1) category_lookup.CategoryCode FROM dbo.TblItemCategory category_lookup WHERE category_lookup.CategoryID=" & alias_ & ".ItemCategoryID),N'')"
    End Function
    Public Shared Function CategoryPathExpression(itemAlias As String) As String
        Dim alias_ As String = RequireAlias(itemAlias)
        Return "ISNULL((SELECT TOP(1) category_path.FullPath FROM dbo.ViewItemCategoryPath category_path WHERE category_path.CategoryID=" & alias_ & ".ItemCategoryID),N'')"
    End Function
    Public Shared Function CategoryDisplayPathExpression(itemAlias As String) As String
        Return "REPLACE(" & CategoryPathExpression(itemAlias) & ",N' / ',N' \ ')"
    End Function
    Public Shared Function GroupNameExpression(itemAlias As String) As String
        Dim alias_ As String = RequireAlias(itemAlias)
        Return "ISNULL((SELECT TOP(1) legacy_lookup.LegacyGroupName FROM dbo.TblItemLegacyTaxonomy legacy_lookup WHERE legacy_lookup.ItemID=" & alias_ & ".ItemID),N'')"
    End Function
    Public Shared Function ClassificationNameExpression(itemAlias As String) As String
        Dim alias_ As String = RequireAlias(itemAlias)
        Return "ISNULL((SELECT TOP(1) legacy_lookup.LegacyClassificationName FROM dbo.TblItemLegacyTaxonomy legacy_lookup WHERE legacy_lookup.ItemID=" & alias_ & ".ItemID),N'')"
    End Function
    ''' <summary>
    ''' Unlike the category lookups, this and the classification lookup ignore rows flagged Del.
    ''' </summary>
    Public Shared Function FilterGroupNameExpression(itemAlias As String) As String
        Dim alias_ As String = RequireAlias(itemAlias)
        Return "ISNULL((SELECT TOP(1) filter_group_lookup.GroupName FROM dbo.TblItemFilterGroup filter_group_lookup WHERE filter_group_lookup.FilterGroupID=" & alias_ & ".ItemFilterGroupID AND filter_group_lookup.Del=0),N'')"
    End Function
    Public Shared Function FilterClassificationNameExpression(itemAlias As String) As String
        Dim alias_ As String = RequireAlias(itemAlias)
        Return "ISNULL((SELECT TOP(1) filter_classification_lookup.ClassificationName FROM dbo.TblItemFilterClassification filter_classification_lookup WHERE filter_classification_lookup.FilterClassificationID=" & alias_ & ".ItemFilterClassificationID AND (filter_classification_lookup.FilterGroupID=" & alias_ & ".ItemFilterGroupID OR (filter_classification_lookup.FilterGroupID IS NULL AND " & alias_ & ".ItemFilterGroupID IS NULL)) AND filter_classification_lookup.Del=0),N'')"
    End Function
    ''' <summary>
    ''' Appends the filter conditions to the returned string and adds matching parameters to the
    ''' command as it goes, so the returned text is only valid on that same command. A null filter
    ''' returns "" after the command and alias are checked. Parameter names are fixed, so a second
    ''' call on the same command adds the same names again.
    ''' </summary>
    Public Shared Function AddParameterizedFilters(command As SqlCommand, itemAlias As String, filter As SilaItemMasterQueryFilter) As String
        If command Is Nothing Then Throw New ArgumentNullException("command")
        Dim alias_ As String = RequireAlias(itemAlias)
        If filter Is Nothing Then Return ""
        Dim constraints As String = ""
        ' Uses the closure view, so choosing a category matches items whose category is recorded
        ' as its descendant in ViewItemCategoryClosure, not only items whose category ID equals
        ' the selected one.
        If filter.ItemCategoryID.HasValue Then constraints &= " AND EXISTS(SELECT 1 FROM dbo.ViewItemCategoryClosure __SilaCategoryScope WHERE __SilaCategoryScope.AncestorCategoryID=@SilaItemCategoryID AND __SilaCategoryScope.DescendantCategoryID=" & alias_ & ".ItemCategoryID)" : command.Parameters.Add("@SilaItemCategoryID", SqlDbType.BigInt).Value = filter.ItemCategoryID.Value
        If filter.ItemFilterGroupID.HasValue Then constraints &= " AND " & alias_ & ".ItemFilterGroupID=@SilaItemFilterGroupID" : command.Parameters.Add("@SilaItemFilterGroupID", SqlDbType.BigInt).Value = filter.ItemFilterGroupID.Value
        If filter.ItemFilterClassificationID.HasValue Then constraints &= " AND " & alias_ & ".ItemFilterClassificationID=@SilaItemFilterClassificationID" : command.Parameters.Add("@SilaItemFilterClassificationID", SqlDbType.BigInt).Value = filter.ItemFilterClassificationID.Value
        ' Whitespace-only or null search text adds no condition. Example: "  abc " is trimmed and
        ' becomes the parameter value "%abc%", matched against item fields and the joined lookup
        ' names.
        Dim search As String = If(filter.SearchText, "").Trim()
        If search <> "" Then
            ' References __SilaCategory, __SilaCategoryPath, __SilaFilterGroup,
            ' __SilaFilterClassification and __SilaLegacyTaxonomy, so the query must already
            ' contain CompatibilityJoins for the same alias.
            constraints &= " AND (CONVERT(nvarchar(30)," & alias_ & ".ItemID) LIKE @SilaItemSearch OR ISNULL(" & alias_ & ".ItemNo,N'') LIKE @SilaItemSearch OR " & alias_ & ".ItemCode LIKE @SilaItemSearch OR " & alias_ & ".ItemName LIKE @SilaItemSearch OR " & alias_ & ".DefultItemBarcode LIKE @SilaItemSearch OR " & alias_ & ".ItemAlwasf LIKE @SilaItemSearch OR __SilaCategory.CategoryCode LIKE @SilaItemSearch OR __SilaCategoryPath.FullPath LIKE @SilaItemSearch OR __SilaFilterGroup.GroupName LIKE @SilaItemSearch OR __SilaFilterClassification.ClassificationName LIKE @SilaItemSearch OR __SilaLegacyTaxonomy.LegacyGroupName LIKE @SilaItemSearch OR __SilaLegacyTaxonomy.LegacyClassificationName LIKE @SilaItemSearch)"
            ' The search text is not escaped, so % and _ typed by the user act as LIKE wildcards.
            command.Parameters.Add("@SilaItemSearch", SqlDbType.NVarChar, 402).Value = "%" & search & "%"
        End If
        Return constraints
    End Function
    ''' <summary>
    ''' True only when the single non-deleted item with this ID satisfies the filter and the
    ''' standard flag conditions. Zero or negative IDs return False without querying.
    ''' </summary>
    Public Shared Function MatchesItem(connectionString As String, itemID As Long, filter As SilaItemMasterQueryFilter) As Boolean
        If itemID <= 0 Then Return False
        ' CompatibilityJoins is included up front because the search branch of
        ' AddParameterizedFilters refers to its aliases.
        Using connection As New SqlConnection(connectionString), command As New SqlCommand("SELECT COUNT_BIG(*) FROM dbo.TblItem c " & CompatibilityJoins("c") & " WHERE c.ItemID=@ItemID AND ISNULL(c.Del,0)=0", connection)
            command.Parameters.Add("@ItemID", SqlDbType.BigInt).Value = itemID
            ' Appended after the WHERE clause is built; this call also adds its parameters to the
            ' same command before execution.
            command.CommandText &= AddParameterizedFilters(command, "c", filter)
            command.CommandText &= StandardItemFilter(connectionString, "c")
            connection.Open()
            Return Convert.ToInt64(command.ExecuteScalar()) = 1
        End Using
    End Function
    ''' <summary>
    ''' Trims the value and accepts only a plain identifier, a letter or underscore followed by
    ''' letters, digits or underscores; null becomes "" and is rejected. The error always names
    ''' itemAlias, even for other callers' arguments.
    ''' </summary>
    Private Shared Function RequireAlias(value As String) As String
        Dim safe As String = (If(value, "")).Trim()
        If Not Regex.IsMatch(safe, "^[A-Za-z_][A-Za-z0-9_]*$") Then Throw New ArgumentException("A safe SQL item alias is required.", "itemAlias")
        Return safe
    End Function
    ''' <summary>
    ''' Uses the caller's connection as given and never opens or closes it. Reads every missing
    ''' object name, sorted by the appended ORDER BY, and throws one exception listing them all;
    ''' completes normally when none are missing.
    ''' </summary>
    Public Shared Async Function EnsureSearchSchemaAsync(connection As SqlConnection, cancellationToken As Threading.CancellationToken) As Threading.Tasks.Task
        If connection Is Nothing Then Throw New ArgumentNullException("connection")
        Dim missing As New List(Of String)()
        Using command As New SqlCommand(SearchSchemaMissingSql & " ORDER BY r.ObjectName", connection)
            command.CommandTimeout = 30
            Using reader = Await command.ExecuteReaderAsync(cancellationToken)
                While Await reader.ReadAsync(cancellationToken) : missing.Add(reader.GetString(0)) : End While
            End Using
        End Using
        ' Checked again after reading, so a cancellation requested while the reader finished is
        ' raised before the schema result is reported.
        cancellationToken.ThrowIfCancellationRequested()
        If missing.Count > 0 Then Throw CreateSearchSchemaException(missing)
    End Function

End Class

''' <summary>
''' Immutable snapshot of one category: every property is set only in the constructor.
''' </summary>
Public NotInheritable Class SilaItemCategoryRecord
    Public ReadOnly Property CategoryID As Long
    Public ReadOnly Property CategoryCode As String
    Public ReadOnly Property CategoryName As String
    Public ReadOnly Property ParentCategoryID As Long?
    Public ReadOnly Property IsActive As Boolean
    Public ReadOnly Property IsSystem As Boolean
    Public ReadOnly Property SortOrder As Integer
    ''' <summary>
    ''' Null code or name becomes "" and surrounding spaces are trimmed; the other values are stored
    ''' as given, including a null ParentCategoryID.
    ''' </summary>
    Public Sub New(categoryID As Long, categoryCode As String, categoryName As String, parentCategoryID As Long?, isActive As Boolean, isSystem As Boolean, sortOrder As Integer)
        Me.CategoryID = categoryID : Me.CategoryCode = (If(categoryCode, "")).Trim() : Me.CategoryName = (If(categoryName, "")).Trim() : Me.ParentCategoryID = parentCategoryID : Me.IsActive = isActive : Me.IsSystem = isSystem : Me.SortOrder = sortOrder
    End Sub
End Class
