' Keeps item shortcut pages and their buttons in two SQL Server tables and serves them per sheet,
' where pages with a NULL SheetID form a shared company-wide set that a sheet falls back to when
' it has no live pages of its own. Reads go through LoadSetAsync: it asks IsReady whether both
' tables exist, fetches pages and buttons in one batch, shapes them in BuildSet and keeps the
' result in a static dictionary keyed by connection string and sheet. Writes open their own
' connection and transaction, mark rows with Del=1 instead of removing them, and turn an update
' that touched zero rows into a DBConcurrencyException. The private helpers at the end build
' parameters and run scalar and non-query commands on a caller's connection and transaction.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading
Imports System.Threading.Tasks

''' <summary>
''' Data layer for item shortcuts. Pages and their buttons are stored in relational tables, and
''' every mutation clears the per-sheet set cache so the next load reads the current data.
''' </summary>
Public NotInheritable Class SilaItemShortcutService

    ''' <summary>
    ''' Checked against the trimmed name in AddPage and RenamePage. Also used as the NVarChar
    ''' parameter size. FitCategoryPageName shortens longer category names to fit it.
    ''' </summary>
    Public Const MaxPageNameLength As Integer = 100
    ''' <summary>
    ''' Upper bound for a trimmed button caption in SetButtonCaption. Also used as that parameter's
    ''' size.
    ''' </summary>
    Public Const MaxCaptionLength As Integer = 150
    ''' <summary>
    ''' Upper bound for a trimmed icon key in SetPageIcon. Also used as that parameter's size.
    ''' </summary>
    Public Const MaxIconKeyLength As Integer = 100

    ''' <summary>
    ''' Returns 1 only when both the page table and the button table exist as user tables. Otherwise
    ''' it returns 0, and IsReady reads anything but 1 as not ready.
    ''' </summary>
    Private Const ProbeSql As String = "SELECT CASE WHEN OBJECT_ID(N'dbo.TblItemShortcutPage',N'U') IS NULL OR OBJECT_ID(N'dbo.TblItemShortcutButton',N'U') IS NULL THEN 0 ELSE 1 END"

    Private Shared ReadOnly ReadyProbeLock As New Object()
    ''' <summary>
    ''' Holds only connection strings whose probe succeeded, compared ordinally. A string that
    ''' differs only in case or spacing is probed again. A failed probe is never stored, so it is
    ''' retried on the next call.
    ''' </summary>
    Private Shared ReadOnly ReadyConnectionStrings As New HashSet(Of String)(StringComparer.Ordinal)

    Private Shared ReadOnly CacheLock As New Object()
    ''' <summary>
    ''' Holds built sets keyed by CacheKey. Entries stay until Invalidate empties the whole
    ''' dictionary, whichever sheet changed.
    ''' </summary>
    Private Shared ReadOnly SetCache As New Dictionary(Of String, VelratoItemShortcutSet)(StringComparer.Ordinal)

    ''' <summary>
    ''' Every member is Shared, so the private constructor keeps the class from being instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "Connection & cache"

    Private Shared Function CurrentConnectionString() As String
        ' Gives an empty string when OBJ or its SQLconn is Nothing. IsReady reports such a string
        ' as not ready, so LoadSetAsync caches nothing for it.
        Return If(OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)
    End Function

    Private Shared Function CacheKey(connectionString As String, sheetId As Long) As String
        ' The connection string is trimmed and joined to the invariant sheet number. For example,
        ' " Server=a " with sheet 12 gives "Server=a|12", so the same sheet under two databases
        ' gets separate entries.
        Return (If(connectionString, "")).Trim() & "|" & sheetId.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Clears the per-sheet set cache.</summary>
    Public Shared Sub Invalidate()
        SyncLock CacheLock
            ' Drops the entries of every sheet together. The record of successful schema probes in
            ' ReadyConnectionStrings is left as it is.
            SetCache.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Reports whether the shortcut tables exist on the current connection. It answers from
    ''' ReadyConnectionStrings when it can, and otherwise runs ProbeSql on a fresh connection.
    ''' </summary>
    Public Shared Function IsReady() As Boolean
        Dim connectionString = CurrentConnectionString()
        If connectionString.Length = 0 Then Return False
        SyncLock ReadyProbeLock
            ' The lock covers only the set lookup and is released before the database call, so a
            ' slow probe does not hold up other callers.
            If ReadyConnectionStrings.Contains(connectionString) Then Return True
        End SyncLock
        ' Two first calls can probe at the same time. Both then add the same string, which the
        ' HashSet keeps once.
        Try
            Using connection As New SqlConnection(connectionString)
                Using command As New SqlCommand(ProbeSql, connection)
                    connection.Open()
                    Dim ready = Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
                    If ready Then
                        SyncLock ReadyProbeLock
                            ReadyConnectionStrings.Add(connectionString)
                        End SyncLock
                    End If
                    Return ready
                End Using
            End Using
        Catch
            ' Any failure, such as an unreachable server, a refused login or a conversion error,
            ' reads as not ready instead of propagating. Nothing is stored, so the next call
            ' probes again.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Both the URL and the TOKEN column of ProgDr must be non-NULL, non-empty after trimming, and
    ''' different from the string "0". For example, a URL of " 0 " trims to "0" and gives False, as
    ''' does ProgDr being Nothing.
    ''' </summary>
    Public Shared Function HomeAssistantConfigured() As Boolean
        If ProgDr Is Nothing Then Return False
        Dim baseUrl = If(IsDBNull(ProgDr("HomeAssistantURL")), "", Convert.ToString(ProgDr("HomeAssistantURL"), CultureInfo.InvariantCulture).Trim())
        Dim token = If(IsDBNull(ProgDr("TOKEN")), "", Convert.ToString(ProgDr("TOKEN"), CultureInfo.InvariantCulture).Trim())
        Return baseUrl.Length > 0 AndAlso baseUrl <> "0" AndAlso token.Length > 0 AndAlso token <> "0"
    End Function

#End Region

#Region "Read model"

    ''' <summary>
    ''' Splits the page rows into the sheet's own pages and the company pages, keeps one group, and
    ''' then attaches each button row to its page in the kept group.
    ''' </summary>
    Private Shared Sub BuildSet(result As VelratoItemShortcutSet, pagesTable As DataTable, buttonsTable As DataTable, sheetId As Long)
        Dim sheetPages As New List(Of VelratoItemShortcutPage)()
        Dim companyPages As New List(Of VelratoItemShortcutPage)()
        For Each row As DataRow In pagesTable.Rows
            Dim page As New VelratoItemShortcutPage() With {
                .IDNumber = Convert.ToInt64(row("IDNumber"), CultureInfo.InvariantCulture),
                .SheetID = If(IsDBNull(row("SheetID")), CType(Nothing, Long?), Convert.ToInt64(row("SheetID"), CultureInfo.InvariantCulture)),
                .PageName = If(IsDBNull(row("PageName")), "", Convert.ToString(row("PageName"), CultureInfo.InvariantCulture).Trim()),
                .DisplayOrder = Convert.ToInt32(row("DisplayOrder"), CultureInfo.InvariantCulture),
                .PageColor = If(IsDBNull(row("PageColor")), CType(Nothing, Integer?), Convert.ToInt32(row("PageColor"), CultureInfo.InvariantCulture)),
                .IconKey = If(IsDBNull(row("IconKey")), "", Convert.ToString(row("IconKey"), CultureInfo.InvariantCulture).Trim())
            }
            ' A sheetId of 0 never matches here. When sheet 0 is loaded, every row, even one whose
            ' SheetID is 0, goes into the company list.
            If page.SheetID IsNot Nothing AndAlso page.SheetID.Value = sheetId AndAlso sheetId <> 0L Then
                sheetPages.Add(page)
            Else
                companyPages.Add(page)
            End If
        Next
        ' A sheet with its own pages overrides the shared company-wide pages as a whole.
        result.UsesOwnPages = sheetPages.Count > 0
        ' Pages keep the query order, which is DisplayOrder and then IDNumber within the chosen
        ' group.
        result.Pages.AddRange(If(result.UsesOwnPages, sheetPages, companyPages))

        ' ToDictionary lets each button row find its page by IDNumber. A repeated page ID among
        ' the kept pages would throw here.
        Dim pagesById = result.Pages.ToDictionary(Function(page) page.IDNumber)
        For Each row As DataRow In buttonsTable.Rows
            Dim button As New VelratoItemShortcutButton() With {
                .IDNumber = Convert.ToInt64(row("IDNumber"), CultureInfo.InvariantCulture),
                .PageID = Convert.ToInt64(row("PageID"), CultureInfo.InvariantCulture),
                .ItemID = Convert.ToInt64(row("ItemID"), CultureInfo.InvariantCulture),
                .DisplayOrder = Convert.ToInt32(row("DisplayOrder"), CultureInfo.InvariantCulture),
                .ButtonColor = If(IsDBNull(row("ButtonColor")), CType(Nothing, Integer?), Convert.ToInt32(row("ButtonColor"), CultureInfo.InvariantCulture)),
                .Caption = If(IsDBNull(row("Caption")), "", Convert.ToString(row("Caption"), CultureInfo.InvariantCulture)),
                .ItemName = If(IsDBNull(row("ItemName")), "", Convert.ToString(row("ItemName"), CultureInfo.InvariantCulture)),
                .ItemSar = If(IsDBNull(row("ItemSar")), CType(Nothing, Decimal?), Convert.ToDecimal(row("ItemSar"), CultureInfo.InvariantCulture))
            }
            Dim owner As VelratoItemShortcutPage = Nothing
            ' Buttons whose page is not in the kept group are dropped. For example, company-page
            ' buttons are dropped when the sheet uses its own pages. Within a page, buttons keep
            ' the query order of DisplayOrder and then IDNumber.
            If pagesById.TryGetValue(button.PageID, owner) Then owner.Buttons.Add(button)
        Next
    End Sub

    Private Shared Function TableAt(data As DataSet, index As Integer) As DataTable
        ' Gives an empty DataTable when the dataset is Nothing or has too few tables. BuildSet
        ' then loops over zero rows and the set ends up with no pages.
        Return If(data Is Nothing OrElse data.Tables.Count <= index, New DataTable(), data.Tables(index))
    End Function

#End Region

#Region "Catalog item selection"

    ''' <summary>IDs of the items in a category and its subcategories, ordered by item ID.</summary>
    Public Shared Function ReadCategoryItemIds(connectionString As String, categoryId As Long) As Long()
        ' Rejects zero and negative IDs before opening a connection. The query then runs without a
        ' transaction and orders by item ID.
        If categoryId <= 0L Then Throw New ArgumentException("اختر التصنيف أولًا.")
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Return ReadCategoryItemIds(connection, Nothing, categoryId, sortByName:=False)
        End Using
    End Function

    ''' <summary>Category items ordered by item name or by item ID.</summary>
    Private Shared Function ReadCategoryItemIds(connection As SqlConnection, transaction As SqlTransaction, categoryId As Long, sortByName As Boolean) As Long()
        ' ItemID breaks ties, so items with equal names always come back in the same order.
        Dim orderBy = If(sortByName, "i.ItemName, i.ItemID", "i.ItemID")
        ' OBJECT_ID gives NULL when the closure view is absent, and ExecuteScalar then returns
        ' DBNull. In that case the filter stays empty and only items placed directly in the
        ' category are returned. When the view exists, items in every descendant category are
        ' added.
        Dim closureFilter = If(IsDBNull(ScalarObject(connection, transaction, "SELECT OBJECT_ID(N'dbo.ViewItemCategoryClosure',N'V')")), "", " OR i.ItemCategoryID IN (SELECT cc.DescendantCategoryID FROM dbo.ViewItemCategoryClosure cc WHERE cc.AncestorCategoryID=@cat)")
        ' ISNULL treats a NULL Del as 0, so only rows with Del=1 are left out. The category goes
        ' in as a parameter. The only text spliced into the SQL is one of the fixed fragments
        ' above.
        Using command As New SqlCommand("SELECT i.ItemID FROM dbo.TblItem i WHERE ISNULL(i.Del,0)<>1 AND (i.ItemCategoryID=@cat" & closureFilter & ") ORDER BY " & orderBy, connection, transaction)
            command.Parameters.Add("@cat", SqlDbType.BigInt).Value = categoryId
            Dim ids As New List(Of Long)()
            Using reader As SqlDataReader = command.ExecuteReader()
                While reader.Read()
                    ids.Add(Convert.ToInt64(reader(0), CultureInfo.InvariantCulture))
                End While
            End Using
            Return ids.ToArray()
        End Using
    End Function

    ''' <summary>Number of active items in the selected categories and their subcategories.</summary>
    Public Shared Function CountCategoryPageItems(connectionString As String, categoryIds As IEnumerable(Of Long)) As Long
        ' Drops non-positive and repeated IDs. For example, {3, 3, -1, 5} becomes {3, 5}, and an
        ' input with no positive ID returns 0 without touching the database.
        Dim categories = categoryIds.Where(Function(id) id > 0L).Distinct().ToArray()
        If categories.Length = 0 Then Return 0L
        ' Builds one XML parameter instead of one parameter per category. For {3, 5} it is
        ' "<id>3</id><id>5</id>", which the query splits back into rows with nodes('/id').
        Dim idsXml = String.Concat(categories.Select(Function(id) "<id>" & id.ToString(CultureInfo.InvariantCulture) & "</id>"))
        Using connection As New SqlConnection(connectionString)
            ' UNION removes categories reached twice, and IN counts each item once. An item under
            ' two selected categories, or under a category and its parent, adds 1 to the count.
            Using command As New SqlCommand("WITH selected AS (SELECT x.n.value('(text())[1]', 'bigint') AS id FROM @ids.nodes('/id') AS x(n)), included AS (SELECT id FROM selected UNION SELECT c.DescendantCategoryID FROM dbo.ViewItemCategoryClosure c INNER JOIN selected s ON c.AncestorCategoryID=s.id) SELECT COUNT_BIG(*) FROM dbo.TblItem i WHERE ISNULL(i.Del,0)<>1 AND i.ItemCategoryID IN (SELECT id FROM included)", connection)
                command.Parameters.Add("@ids", SqlDbType.Xml).Value = idsXml
                connection.Open()
                Return Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
            End Using
        End Using
    End Function

#End Region

#Region "Set read"

    ''' <summary>
    ''' Loads the active pages and buttons of the applied set (the sheet's own pages, or the shared
    ''' company-wide pages when the sheet has none). The schema probe and the dataset fetch run off the
    ''' UI thread; callers marshal results to the UI.
    ''' </summary>
    Public Shared Async Function LoadSetAsync(sheetId As Long) As Task(Of VelratoItemShortcutSet)
        Dim connectionString = CurrentConnectionString()
        Dim setKey = CacheKey(connectionString, sheetId)
        SyncLock CacheLock
            Dim cached As VelratoItemShortcutSet = Nothing
            ' A cache hit returns the very instance stored by an earlier load. Every caller shares
            ' it until Invalidate runs.
            If SetCache.TryGetValue(setKey, cached) Then Return cached
        End SyncLock

        Dim result As New VelratoItemShortcutSet() With {.SheetID = sheetId}
        ' IsReady opens a connection and blocks, so it runs on a pool thread. A negative answer
        ' skips both queries and leaves the set with no pages.
        result.SchemaReady = Await Task.Run(Function() IsReady())
        If result.SchemaReady Then
            ' The token is a Long formatted with the invariant culture, so the text spliced into
            ' both queries holds only digits and an optional minus sign.
            Dim sheetToken = sheetId.ToString(CultureInfo.InvariantCulture)
            ' The sheet's own pages sort ahead of the company pages. Each group is ordered by
            ' DisplayOrder and then IDNumber, and BuildSet keeps only one group.
            Dim pagesSql = "SELECT IDNumber,SheetID,PageName,DisplayOrder,PageColor,IconKey FROM dbo.TblItemShortcutPage WHERE Del=0 AND (SheetID IS NULL OR SheetID=" & sheetToken & ") ORDER BY CASE WHEN SheetID=" & sheetToken & " THEN 0 ELSE 1 END,DisplayOrder,IDNumber"
            ' Buttons are limited to live pages in either scope and to items that are not deleted.
            ' ItemName and ItemSar come from the item join, not from the button row.
            Dim buttonsSql = "SELECT b.IDNumber,b.PageID,b.ItemID,b.DisplayOrder,b.ButtonColor,b.Caption,i.ItemName,i.ItemSar FROM dbo.TblItemShortcutButton b INNER JOIN dbo.TblItem i ON i.ItemID=b.ItemID WHERE b.Del=0 AND ISNULL(i.Del,0)<>1 AND EXISTS(SELECT 1 FROM dbo.TblItemShortcutPage p WHERE p.IDNumber=b.PageID AND p.Del=0 AND (p.SheetID IS NULL OR p.SheetID=" & sheetToken & ")) ORDER BY b.DisplayOrder,b.IDNumber"
            Dim data = Await VelratoReadOnlyDataLoader.ExecuteDataSetBatchAsync({pagesSql, buttonsSql}, 30, CancellationToken.None)
            ' Table 0 is read as pages and table 1 as buttons, matching the order of the two
            ' statements passed to the loader.
            BuildSet(result, TableAt(data, 0), TableAt(data, 1), sheetId)
        End If

        ' Only a set loaded with the schema present is cached. A not-ready result is returned each
        ' time, so a later call picks up the tables once they exist.
        If result.SchemaReady Then
            SyncLock CacheLock
                SetCache(setKey) = result
            End SyncLock
        End If
        Return result
    End Function

#End Region

#Region "Page writes"

    ''' <summary>
    ''' Creates one page at the end of the chosen scope and returns its new IDNumber. A sheetId of
    ''' Nothing creates a company page.
    ''' </summary>
    Public Shared Function AddPage(connectionString As String, sheetId As Long?, pageName As String, user As Long) As Long
        Dim name = Clean(pageName)
        If name.Length = 0 Then Throw New ArgumentException("أدخل اسم الصفحة.")
        ' The length is checked after trimming. A 102-character input with a space at each end
        ' passes as 100 characters.
        If name.Length > MaxPageNameLength Then Throw New ArgumentException("اسم الصفحة بحد أقصى " & MaxPageNameLength & " حرفًا.")
        Dim pageId As Long
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                pageId = InsertPage(connection, transaction, sheetId, name, user)
                transaction.Commit()
            End Using
        End Using
        ' Runs only after the commit and disposal succeed. An exception earlier leaves the cache
        ' untouched.
        Invalidate()
        Return pageId
    End Function

    Private Shared Function InsertPage(connection As SqlConnection, transaction As SqlTransaction, sheetId As Long?, name As String, user As Long) As Long
        ' The next DisplayOrder is one past the highest live page in the same scope. Existing
        ' orders 1, 2 and 5 give 6, and an empty scope gives 1. A NULL @sheet matches only company
        ' pages. SaveTime is stored as hh:mi:ss text through style 108.
        Return Convert.ToInt64(
            ScalarObject(connection, transaction, "DECLARE @next int; SELECT @next=ISNULL(MAX(DisplayOrder),0)+1 FROM dbo.TblItemShortcutPage WHERE (SheetID=@sheet OR (@sheet IS NULL AND SheetID IS NULL)) AND Del=0; INSERT dbo.TblItemShortcutPage(SheetID,PageName,DisplayOrder,PageColor,IconKey,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.IDNumber VALUES(@sheet,@name,@next,NULL,NULL,@user,GETDATE(),CONVERT(nvarchar(20),GETDATE(),108),0)",
                        Param("@sheet", SqlDbType.BigInt, NullIfNoValue(sheetId)), Param("@name", SqlDbType.NVarChar, name, MaxPageNameLength), Param("@user", SqlDbType.BigInt, user)),
            CultureInfo.InvariantCulture)
    End Function

    ' A page name always fits in the page table while a catalog category name can be longer; long
    ' names are trimmed to the column width with a visible ellipsis instead of failing.
    Private Shared Function FitCategoryPageName(name As String) As String
        ' Names at or under the limit pass unchanged. Longer ones keep the first 99 characters,
        ' with trailing spaces trimmed, plus "…", so the result never exceeds 100 characters.
        If name.Length <= MaxPageNameLength Then Return name
        Dim cut = MaxPageNameLength - 1
        ' When character 99 would split a surrogate pair, the cut moves back one place. The pair
        ' is then dropped whole instead of leaving half a character before the ellipsis.
        If Char.IsHighSurrogate(name(cut - 1)) Then cut -= 1
        Return name.Substring(0, cut).TrimEnd() & "…"
    End Function

    ''' <summary>
    ''' "From categories": for each selected category with items, uses the page of that name (creating it
    ''' when missing) and adds the category items ordered by name, skipping items already on the page.
    ''' Repeating the action adds nothing new. Creation is atomic.
    ''' </summary>
    Public Shared Function CreatePagesFromCategories(connectionString As String, sheetId As Long?, categoryIds As IEnumerable(Of Long), user As Long) As VelratoItemShortcutCategoryPagesResult
        ' A Nothing input counts as empty. Categories are processed in ascending ID order whatever
        ' order the caller passed.
        Dim categories = (If(categoryIds, Enumerable.Empty(Of Long)())).Where(Function(id) id > 0L).Distinct().OrderBy(Function(id) id).ToArray()
        If categories.Length = 0 Then Throw New ArgumentException("اختر فئة واحدة على الأقل.")

        Dim result As New VelratoItemShortcutCategoryPagesResult()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' Serializable isolation keeps the category rows, the item lists and the page lookups
            ' stable until commit, so two concurrent runs cannot both see a page as missing.
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                For Each categoryId In categories
                    Dim categoryName = Clean(Convert.ToString(ScalarObject(connection, transaction, "SELECT CategoryName FROM dbo.TblItemCategory WHERE CategoryID=@cat AND IsActive=1", Param("@cat", SqlDbType.BigInt, categoryId)), CultureInfo.InvariantCulture))
                    ' A missing or inactive category makes ExecuteScalar return Nothing, which
                    ' converts to "" and ends up here. Disposing the uncommitted transaction then
                    ' undoes the pages and buttons already added for earlier categories.
                    If categoryName.Length = 0 Then Throw New DBConcurrencyException("تغيّرت إحدى الفئات المحددة. أعد فتح قائمة الفئات.")
                    Dim itemIds = ReadCategoryItemIds(connection, transaction, categoryId, sortByName:=True)
                    If itemIds.Length = 0 Then
                        ' A category with no active items gets no page. Its name is only reported
                        ' back.
                        result.EmptyCategories.Add(categoryName)
                        Continue For
                    End If
                    Dim pageName = FitCategoryPageName(categoryName)
                    ' The lookup uses the shortened name, so categories whose names share the
                    ' first 99 characters end up on the same page. No row gives Nothing, which
                    ' converts to 0 and leads to an insert. UPDLOCK with HOLDLOCK holds the
                    ' looked-up range until commit.
                    Dim pageId = Convert.ToInt64(ScalarObject(connection, transaction, "SELECT TOP(1) IDNumber FROM dbo.TblItemShortcutPage WITH (UPDLOCK,HOLDLOCK) WHERE (SheetID=@sheet OR (@sheet IS NULL AND SheetID IS NULL)) AND PageName=@name AND Del=0 ORDER BY DisplayOrder,IDNumber", Param("@sheet", SqlDbType.BigInt, NullIfNoValue(sheetId)), Param("@name", SqlDbType.NVarChar, pageName, MaxPageNameLength)), CultureInfo.InvariantCulture)
                    If pageId = 0L Then
                        pageId = InsertPage(connection, transaction, sheetId, pageName, user)
                        result.CreatedPages += 1
                    End If
                    ' Items are already ordered by name, and AddItems skips items already on the
                    ' page. A second run over the same categories therefore adds 0 items and
                    ' creates 0 pages.
                    result.AddedItems += AddItems(connection, transaction, pageId, itemIds, user)
                Next
                transaction.Commit()
            End Using
        End Using
        ' When nothing was created or added, the cache is left alone.
        If result.CreatedPages > 0 OrElse result.AddedItems > 0 Then Invalidate()
        Return result
    End Function

    Public Shared Sub RenamePage(connectionString As String, pageId As Long, newName As String, user As Long)
        Dim name = Clean(newName)
        If name.Length = 0 Then Throw New ArgumentException("أدخل اسم الصفحة.")
        If name.Length > MaxPageNameLength Then Throw New ArgumentException("اسم الصفحة بحد أقصى " & MaxPageNameLength & " حرفًا.")
        ' Zero affected rows means the page ID does not exist or is already deleted. The rename is
        ' then reported as a concurrency conflict.
        If ExecuteWrite(connectionString, "UPDATE dbo.TblItemShortcutPage SET PageName=@name,EditUser=@user,EditDate=GETDATE(),EditTime=CONVERT(nvarchar(20),GETDATE(),108) WHERE IDNumber=@id AND Del=0",
                        Param("@name", SqlDbType.NVarChar, name, MaxPageNameLength), Param("@user", SqlDbType.BigInt, user), Param("@id", SqlDbType.BigInt, pageId)) = 0 Then
            Throw New DBConcurrencyException("الصفحة لم تعد متاحة؛ أعد تحميل القائمة.")
        End If
        Invalidate()
    End Sub

    Public Shared Sub SetPageColor(connectionString As String, pageId As Long, color As Integer?, user As Long)
        ' A color of Nothing goes in as NULL, which clears a previously set page color.
        If ExecuteWrite(connectionString, "UPDATE dbo.TblItemShortcutPage SET PageColor=@color,EditUser=@user,EditDate=GETDATE(),EditTime=CONVERT(nvarchar(20),GETDATE(),108) WHERE IDNumber=@id AND Del=0",
                        Param("@color", SqlDbType.Int, NullIfNoValue(color)), Param("@user", SqlDbType.BigInt, user), Param("@id", SqlDbType.BigInt, pageId)) = 0 Then
            Throw New DBConcurrencyException("الصفحة لم تعد متاحة؛ أعد تحميل القائمة.")
        End If
        Invalidate()
    End Sub

    Public Shared Sub SetPageIcon(connectionString As String, pageId As Long, iconKey As String, user As Long)
        Dim icon = Clean(iconKey)
        ' An empty or blank key is allowed and stored as NULL through NullIfEmpty, which clears
        ' the page icon.
        If icon.Length > MaxIconKeyLength Then Throw New ArgumentException("مفتاح الأيقونة بحد أقصى " & MaxIconKeyLength & " حرفًا.")
        If ExecuteWrite(connectionString, "UPDATE dbo.TblItemShortcutPage SET IconKey=@icon,EditUser=@user,EditDate=GETDATE(),EditTime=CONVERT(nvarchar(20),GETDATE(),108) WHERE IDNumber=@id AND Del=0",
                        Param("@icon", SqlDbType.NVarChar, NullIfEmpty(icon), MaxIconKeyLength), Param("@user", SqlDbType.BigInt, user), Param("@id", SqlDbType.BigInt, pageId)) = 0 Then
            Throw New DBConcurrencyException("الصفحة لم تعد متاحة؛ أعد تحميل القائمة.")
        End If
        Invalidate()
    End Sub

    Public Shared Sub DeletePage(connectionString As String, pageId As Long, user As Long)
        If pageId <= 0L Then Throw New ArgumentException("اختر الصفحة أولًا.")
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                ' The page is marked first. If it was already deleted, the exception fires before
                ' its buttons are touched, and nothing is committed.
                If Execute(connection, transaction, "UPDATE dbo.TblItemShortcutPage SET Del=1,DeleteUser=@user,DeleteDate=GETDATE(),DeleteTime=CONVERT(nvarchar(20),GETDATE(),108) WHERE IDNumber=@id AND Del=0",
                           Param("@user", SqlDbType.BigInt, user), Param("@id", SqlDbType.BigInt, pageId)) = 0 Then
                    Throw New DBConcurrencyException("الصفحة لم تعد متاحة؛ أعد تحميل القائمة.")
                End If
                ' The button count is not checked, so deleting a page that has no buttons still
                ' commits.
                Execute(connection, transaction, "UPDATE dbo.TblItemShortcutButton SET Del=1,DeleteUser=@user,DeleteDate=GETDATE(),DeleteTime=CONVERT(nvarchar(20),GETDATE(),108) WHERE PageID=@id AND Del=0",
                        Param("@user", SqlDbType.BigInt, user), Param("@id", SqlDbType.BigInt, pageId))
                transaction.Commit()
            End Using
        End Using
        Invalidate()
    End Sub

#End Region

#Region "Buttons & ordering"

    Public Shared Sub ReorderPages(connectionString As String, orderedIds As IReadOnlyList(Of Long), user As Long)
        ' ReorderRows gets no page ID here, so the page updates carry no PageID filter.
        ReorderRows(connectionString, orderedIds, "dbo.TblItemShortcutPage", user, "الصفحات")
        Invalidate()
    End Sub

    Public Shared Sub ReorderButtons(connectionString As String, pageId As Long, orderedIds As IReadOnlyList(Of Long), user As Long)
        If pageId <= 0L Then Throw New ArgumentException("اختر الصفحة أولًا.")
        ' Passing the page ID adds a PageID condition, so every listed button must belong to that
        ' page.
        ReorderRows(connectionString, orderedIds, "dbo.TblItemShortcutButton", user, "الأزرار", pageId)
        Invalidate()
    End Sub

    Private Shared Sub ReorderRows(connectionString As String, orderedIds As IReadOnlyList(Of Long), tableName As String, user As Long, what As String, Optional pageId As Long = 0L)
        ' Non-positive and repeated IDs are dropped in first-seen order. [9, 4, 9, 7] gives
        ' DisplayOrder 1 to 9, 2 to 4 and 3 to 7. Rows left out of the list keep their old order.
        Dim ids = (If(orderedIds, CType(New Long() {}, IReadOnlyList(Of Long)))).Where(Function(id) id > 0L).Distinct().ToArray()
        If ids.Length = 0 Then Throw New ArgumentException("اختر " & what & " أولًا.")
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                For index = 0 To ids.Length - 1
                    ' The table name comes from the two callers. The @page parameter is always
                    ' supplied but is referenced only when a page filter is appended.
                    If Execute(connection, transaction, "UPDATE " & tableName & " SET DisplayOrder=@order,EditUser=@user,EditDate=GETDATE(),EditTime=CONVERT(nvarchar(20),GETDATE(),108) WHERE IDNumber=@id AND Del=0" & If(pageId > 0L, " AND PageID=@page", ""),
                               Param("@order", SqlDbType.Int, index + 1), Param("@user", SqlDbType.BigInt, user), Param("@id", SqlDbType.BigInt, ids(index)), Param("@page", SqlDbType.BigInt, pageId)) = 0 Then
                        ' Any row that is missing, deleted or on a different page aborts the whole
                        ' reorder. The uncommitted transaction then rolls back the rows already
                        ' renumbered.
                        Throw New DBConcurrencyException(what & " لم تعد متاحة؛ أعد تحميل القائمة.")
                    End If
                Next
                transaction.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>Adds items to a page (skipping items already present); returns the number actually added.</summary>
    Public Shared Function AddItems(connectionString As String, pageId As Long, itemIds As IEnumerable(Of Long), user As Long) As Integer
        ' Returns how many buttons were actually inserted. That can be fewer than requested when
        ' some items are already on the page or are deleted in the catalog.
        If pageId <= 0L Then Throw New ArgumentException("اختر الصفحة أولًا.")
        Dim requested = (If(itemIds, Enumerable.Empty(Of Long)())).Where(Function(id) id > 0L).Distinct().ToArray()
        If requested.Length = 0 Then Throw New ArgumentException("اختر الأصناف أولًا.")
        Dim added As Integer
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                ' The page is checked inside the same transaction, so a page deleted since the
                ' list was loaded gives a concurrency error instead of buttons on a dead page.
                If Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemShortcutPage WHERE IDNumber=@id AND Del=0", Param("@id", SqlDbType.BigInt, pageId)) = 0 Then
                    Throw New DBConcurrencyException("الصفحة لم تعد متاحة؛ أعد تحميل القائمة.")
                End If
                added = AddItems(connection, transaction, pageId, requested, user)
                transaction.Commit()
            End Using
        End Using
        Invalidate()
        Return added
    End Function

    ''' <summary>Batched add; items already present in the page (or missing from the catalog) are skipped, so concurrent clients do not duplicate them.</summary>
    Private Shared Function AddItems(connection As SqlConnection, transaction As SqlTransaction, pageId As Long, ids As Long(), user As Long) As Integer
        ' Each batch uses its item parameters plus @page and @user, so 500 items need 502
        ' parameters, well under SQL Server's 2100-parameter limit. For 1,234 IDs the batches
        ' cover offsets 0, 500 and 1000 with lengths 500, 500 and 234.
        Const BatchSize = 500
        Dim added As Integer
        For offset = 0 To ids.Length - 1 Step BatchSize
            Dim length = Math.Min(BatchSize, ids.Length - offset)
            added += AddItemBatch(connection, transaction, pageId, ids, offset, length, user)
        Next
        Return added
    End Function

    Private Shared Function AddItemBatch(connection As SqlConnection, transaction As SqlTransaction, pageId As Long, ids As Long(), offset As Integer, length As Integer, user As Long) As Integer
        Dim rows As New List(Of String)()
        For index = 0 To length - 1
            ' Each VALUES row pairs a parameter name with a literal ordinal from 1 up. This keeps
            ' the requested order in the DisplayOrder values the statement assigns.
            rows.Add("(@item" & index.ToString(CultureInfo.InvariantCulture) & "," & (index + 1).ToString(CultureInfo.InvariantCulture) & ")")
        Next
        ' @next is the current maximum, not one past it, because ordinals start at 1. Skipped rows
        ' leave gaps: with a maximum of 4 and three items where the second is already present, the
        ' others get 5 and 7.
        Using command As New SqlCommand("DECLARE @next int; SELECT @next=ISNULL(MAX(DisplayOrder),0) FROM dbo.TblItemShortcutButton WHERE PageID=@page AND Del=0; INSERT dbo.TblItemShortcutButton(PageID,ItemID,DisplayOrder,ButtonColor,Caption,SaveUser,SaveDate,SaveTime,Del) SELECT @page,n.ItemID,n.Ordinal+@next,NULL,NULL,@user,GETDATE(),CONVERT(nvarchar(20),GETDATE(),108),0 FROM (VALUES " & String.Join(",", rows) & ") n(ItemID,Ordinal) WHERE NOT EXISTS(SELECT 1 FROM dbo.TblItemShortcutButton b WHERE b.PageID=@page AND b.ItemID=n.ItemID AND b.Del=0) AND EXISTS(SELECT 1 FROM dbo.TblItem i WHERE i.ItemID=n.ItemID AND ISNULL(i.Del,0)<>1)", connection, transaction)
            command.Parameters.Add("@page", SqlDbType.BigInt).Value = pageId
            command.Parameters.Add("@user", SqlDbType.BigInt).Value = user
            For index = 0 To length - 1
                command.Parameters.Add("@item" & index.ToString(CultureInfo.InvariantCulture), SqlDbType.BigInt).Value = ids(offset + index)
            Next
            ' ExecuteNonQuery reports only the rows inserted, which is the count AddItems sums.
            Return command.ExecuteNonQuery()
        End Using
    End Function

    Public Shared Sub RemoveButton(connectionString As String, buttonId As Long, user As Long)
        If buttonId <= 0L Then Throw New ArgumentException("اختر الاختصار أولًا.")
        ' Soft-deletes a single button. Zero affected rows means it is gone or already removed.
        If ExecuteWrite(connectionString, "UPDATE dbo.TblItemShortcutButton SET Del=1,DeleteUser=@user,DeleteDate=GETDATE(),DeleteTime=CONVERT(nvarchar(20),GETDATE(),108) WHERE IDNumber=@id AND Del=0",
                        Param("@user", SqlDbType.BigInt, user), Param("@id", SqlDbType.BigInt, buttonId)) = 0 Then
            Throw New DBConcurrencyException("الاختصار لم يعد متاحًا؛ أعد تحميل القائمة.")
        End If
        Invalidate()
    End Sub

    Public Shared Sub SetButtonColor(connectionString As String, buttonId As Long, color As Integer?, user As Long)
        ' A color of Nothing stores NULL, which clears the button's color.
        If ExecuteWrite(connectionString, "UPDATE dbo.TblItemShortcutButton SET ButtonColor=@color,EditUser=@user,EditDate=GETDATE(),EditTime=CONVERT(nvarchar(20),GETDATE(),108) WHERE IDNumber=@id AND Del=0",
                        Param("@color", SqlDbType.Int, NullIfNoValue(color)), Param("@user", SqlDbType.BigInt, user), Param("@id", SqlDbType.BigInt, buttonId)) = 0 Then
            Throw New DBConcurrencyException("الاختصار لم يعد متاحًا؛ أعد تحميل القائمة.")
        End If
        Invalidate()
    End Sub

    Public Shared Sub SetButtonCaption(connectionString As String, buttonId As Long, caption As String, user As Long)
        Dim text = Clean(caption)
        If text.Length > MaxCaptionLength Then Throw New ArgumentException("النص البديل بحد أقصى " & MaxCaptionLength & " حرفًا.")
        ' A blank caption is stored as NULL through NullIfEmpty, which clears any caption set
        ' earlier.
        If ExecuteWrite(connectionString, "UPDATE dbo.TblItemShortcutButton SET Caption=@caption,EditUser=@user,EditDate=GETDATE(),EditTime=CONVERT(nvarchar(20),GETDATE(),108) WHERE IDNumber=@id AND Del=0",
                        Param("@caption", SqlDbType.NVarChar, NullIfEmpty(text), MaxCaptionLength), Param("@user", SqlDbType.BigInt, user), Param("@id", SqlDbType.BigInt, buttonId)) = 0 Then
            Throw New DBConcurrencyException("الاختصار لم يعد متاحًا؛ أعد تحميل القائمة.")
        End If
        Invalidate()
    End Sub

    ''' <summary>
    ''' Moves a button to another page and places it at the end of that page. The target page, the
    ''' button and the absence of a duplicate item are all checked in one transaction.
    ''' </summary>
    Public Shared Sub MoveButton(connectionString As String, buttonId As Long, targetPageId As Long, user As Long)
        If buttonId <= 0L Then Throw New ArgumentException("اختر الاختصار أولًا.")
        If targetPageId <= 0L Then Throw New ArgumentException("اختر الصفحة الهدف أولًا.")
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                If Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemShortcutPage WHERE IDNumber=@page AND Del=0", Param("@page", SqlDbType.BigInt, targetPageId)) = 0 Then
                    Throw New DBConcurrencyException("الصفحة الهدف لم تعد متاحة؛ أعد تحميل القائمة.")
                End If
                ' ExecuteScalar gives Nothing when the button row is missing or deleted, which the
                ' next line reports as a conflict.
                Dim itemValue = ScalarObject(connection, transaction, "SELECT TOP(1) b.ItemID FROM dbo.TblItemShortcutButton b WHERE b.IDNumber=@id AND b.Del=0", Param("@id", SqlDbType.BigInt, buttonId))
                If itemValue Is Nothing OrElse IsDBNull(itemValue) Then Throw New DBConcurrencyException("الاختصار لم يعد متاحًا؛ أعد تحميل القائمة.")
                Dim itemId = Convert.ToInt64(itemValue, CultureInfo.InvariantCulture)
                ' A button moved onto its own page matches itself here, so that move is rejected
                ' like any duplicate item.
                If Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemShortcutButton b WHERE b.PageID=@page AND b.ItemID=@item AND b.Del=0", Param("@page", SqlDbType.BigInt, targetPageId), Param("@item", SqlDbType.BigInt, itemId)) > 0 Then
                    Throw New InvalidOperationException("الصنف موجود مسبقًا في الصفحة الهدف.")
                End If
                ' The new DisplayOrder is one past the target page's highest live button, computed
                ' in the same statement. An empty target page gives 1.
                Execute(connection, transaction, "UPDATE dbo.TblItemShortcutButton SET PageID=@page,DisplayOrder=(SELECT ISNULL(MAX(b2.DisplayOrder),0)+1 FROM dbo.TblItemShortcutButton b2 WHERE b2.PageID=@page AND b2.Del=0),EditUser=@user,EditDate=GETDATE(),EditTime=CONVERT(nvarchar(20),GETDATE(),108) WHERE IDNumber=@id AND Del=0",
                        Param("@page", SqlDbType.BigInt, targetPageId), Param("@user", SqlDbType.BigInt, user), Param("@id", SqlDbType.BigInt, buttonId))
                transaction.Commit()
            End Using
        End Using
        Invalidate()
    End Sub

#End Region

#Region "Sheet sets"

    ''' <summary>Copies a whole set (or the company-wide set when <paramref name="fromSheetId"/> is Nothing or has no pages) onto a sheet that has no shortcuts yet.</summary>
    Public Shared Function CopySet(connectionString As String, fromSheetId As Long?, toSheetId As Long, user As Long) As Integer
        If toSheetId <= 0L Then Throw New ArgumentException("اختر الدفتر الهدف أولًا.")
        Dim copied As Integer
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                ' Serializable isolation keeps another writer from adding pages to the target
                ' between this check and the copy.
                If Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemShortcutPage WHERE SheetID=@to AND Del=0", Param("@to", SqlDbType.BigInt, toSheetId)) > 0 Then
                    Throw New InvalidOperationException("يوجد لدى دفتر الهدف صفحات مسجلة بالفعل؛ لا يمكن النسخ فوقها.")
                End If
                copied = CopySetWithin(connection, transaction, fromSheetId, toSheetId, user)
                transaction.Commit()
            End Using
        End Using
        Invalidate()
        Return copied
    End Function

    Private Shared Function CopySetWithin(connection As SqlConnection, transaction As SqlTransaction, fromSheetId As Long?, toSheetId As Long, user As Long) As Integer
        ' The source is the fromSheetId pages only when that sheet is positive and has live pages.
        ' Otherwise it is the company pages. For example, fromSheetId 8 with no live pages copies
        ' the company set instead.
        Dim sourceFilter = If(fromSheetId.HasValue AndAlso fromSheetId.Value > 0L, If(Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblItemShortcutPage WHERE SheetID=@from AND Del=0", Param("@from", SqlDbType.BigInt, fromSheetId.Value)) > 0, "p.SheetID=@from", "p.SheetID IS NULL"), "p.SheetID IS NULL")
        Dim sourcePages As New List(Of Long)()
        Using command As New SqlCommand("SELECT p.IDNumber FROM dbo.TblItemShortcutPage p WHERE p.Del=0 AND " & sourceFilter & " ORDER BY p.DisplayOrder,p.IDNumber", connection, transaction)
            If sourceFilter.Contains("@from") Then command.Parameters.Add("@from", SqlDbType.BigInt).Value = fromSheetId.Value
            Using reader As SqlDataReader = command.ExecuteReader()
                While reader.Read()
                    sourcePages.Add(Convert.ToInt64(reader(0), CultureInfo.InvariantCulture))
                End While
            End Using
        End Using
        Dim copied As Integer
        For Each sourceId In sourcePages
            ' The target starts empty, so pages copied in source order receive DisplayOrder 1, 2,
            ' 3 and so on. The new ID comes back through a table variable filled by OUTPUT INTO
            ' and read by the final SELECT.
            Dim newPageId = Convert.ToInt64(ScalarObject(connection, transaction, "DECLARE @new TABLE(ID bigint); DECLARE @next int; SELECT @next=ISNULL(MAX(DisplayOrder),0)+1 FROM dbo.TblItemShortcutPage WHERE SheetID=@to AND Del=0; INSERT dbo.TblItemShortcutPage(SheetID,PageName,DisplayOrder,PageColor,IconKey,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.IDNumber INTO @new SELECT @to,src.PageName,@next,src.PageColor,src.IconKey,@user,GETDATE(),CONVERT(nvarchar(20),GETDATE(),108),0 FROM dbo.TblItemShortcutPage src WHERE src.IDNumber=@src AND src.Del=0; SELECT TOP(1) ID FROM @new;",
                            Param("@to", SqlDbType.BigInt, toSheetId), Param("@src", SqlDbType.BigInt, sourceId), Param("@user", SqlDbType.BigInt, user)), CultureInfo.InvariantCulture)
            ' Buttons keep their source DisplayOrder, color and caption. Buttons for deleted items
            ' are skipped.
            copied += Execute(connection, transaction, "INSERT dbo.TblItemShortcutButton(PageID,ItemID,DisplayOrder,ButtonColor,Caption,SaveUser,SaveDate,SaveTime,Del) SELECT @new,src.ItemID,src.DisplayOrder,src.ButtonColor,src.Caption,@user,GETDATE(),CONVERT(nvarchar(20),GETDATE(),108),0 FROM dbo.TblItemShortcutButton src WHERE src.PageID=@src AND src.Del=0 AND EXISTS(SELECT 1 FROM dbo.TblItem i WHERE i.ItemID=src.ItemID AND ISNULL(i.Del,0)<>1) AND NOT EXISTS(SELECT 1 FROM dbo.TblItemShortcutButton b WHERE b.PageID=@new AND b.ItemID=src.ItemID AND b.Del=0)",
                              Param("@new", SqlDbType.BigInt, newPageId), Param("@src", SqlDbType.BigInt, sourceId), Param("@user", SqlDbType.BigInt, user))
        Next
        ' The returned count is copied buttons, not pages. A set whose pages are all empty returns
        ' 0 even though pages were created.
        Return copied
    End Function

    Public Shared Sub DeleteSet(connectionString As String, sheetId As Long, user As Long)
        ' The company set, which has no sheet ID, cannot be removed this way, so only positive
        ' sheet IDs are accepted.
        If sheetId <= 0L Then Throw New ArgumentException("مجموعة الشركة لا تُحذف؛ اختر دفترًا.")
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                If Execute(connection, transaction, "UPDATE dbo.TblItemShortcutPage SET Del=1,DeleteUser=@user,DeleteDate=GETDATE(),DeleteTime=CONVERT(nvarchar(20),GETDATE(),108) WHERE SheetID=@sheet AND Del=0",
                           Param("@user", SqlDbType.BigInt, user), Param("@sheet", SqlDbType.BigInt, sheetId)) = 0 Then
                    ' A sheet with no live pages gets a conflict before any button changes.
                    Throw New DBConcurrencyException("لا توجد صفحات لهذا الدفتر؛ أعد تحميل القائمة.")
                End If
                ' The subquery does not filter on Del. Live buttons on every page of the sheet are
                ' marked, including any left on pages deleted earlier.
                Execute(connection, transaction, "UPDATE dbo.TblItemShortcutButton SET Del=1,DeleteUser=@user,DeleteDate=GETDATE(),DeleteTime=CONVERT(nvarchar(20),GETDATE(),108) WHERE Del=0 AND PageID IN (SELECT IDNumber FROM dbo.TblItemShortcutPage WHERE SheetID=@sheet)",
                        Param("@user", SqlDbType.BigInt, user), Param("@sheet", SqlDbType.BigInt, sheetId))
                transaction.Commit()
            End Using
        End Using
        Invalidate()
    End Sub

#End Region

#Region "Parameters & helpers"

    ''' <summary>
    ''' Runs a single statement in its own ReadCommitted transaction and returns the affected-row
    ''' count. Callers test that count for zero.
    ''' </summary>
    Private Shared Function ExecuteWrite(connectionString As String, sql As String, ParamArray parameters As SqlParameter()) As Integer
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                Dim affected = Execute(connection, transaction, sql, parameters)
                transaction.Commit()
                Return affected
            End Using
        End Using
    End Function

    Private Shared Function Clean(value As String) As String
        ' Maps Nothing to "" and trims, so the length checks and NullIfEmpty always get a non-null
        ' string.
        Return (If(value, "")).Trim()
    End Function

    Private Shared Function NullIfEmpty(value As String) As Object
        ' Both Nothing and "" become DBNull.Value. Other text is passed through unchanged.
        Return If(String.IsNullOrEmpty(value), CObj(DBNull.Value), value)
    End Function

    Private Shared Function NullIfNoValue(Of T As Structure)(value As T?) As Object
        ' An empty nullable becomes DBNull.Value. Otherwise the underlying value is returned
        ' boxed.
        Return If(value Is Nothing, CObj(DBNull.Value), value.Value)
    End Function

    Private Shared Function Param(name As String, type As SqlDbType, value As Object, Optional size As Integer = 0) As SqlParameter
        Dim parameter As New SqlParameter(name, type)
        ' A size of 0 leaves the parameter's default size unchanged. Only the NVarChar callers
        ' pass a column limit.
        If size <> 0 Then parameter.Size = size
        ' A value of Nothing is sent as SQL NULL. Boxed zeros and empty strings pass through as
        ' they are.
        parameter.Value = If(value, CObj(DBNull.Value))
        Return parameter
    End Function

    Private Shared Function Scalar(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray parameters As SqlParameter()) As Integer
        Dim value = ScalarObject(connection, transaction, sql, parameters)
        ' Missing rows and NULL both read as 0, which the COUNT(*) checks rely on.
        Return If(value Is Nothing OrElse IsDBNull(value), 0, Convert.ToInt32(value, CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Runs on the caller's connection and transaction. It returns the first column of the first
    ''' row, or Nothing when the query yields no rows.
    ''' </summary>
    Private Shared Function ScalarObject(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray parameters As SqlParameter()) As Object
        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.AddRange(parameters)
            Return command.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Returns the affected-row count that the callers compare with zero or add up.
    ''' </summary>
    Private Shared Function Execute(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray parameters As SqlParameter()) As Integer
        Using command As New SqlCommand(sql, connection, transaction)
            command.Parameters.AddRange(parameters)
            Return command.ExecuteNonQuery()
        End Using
    End Function

#End Region

End Class
