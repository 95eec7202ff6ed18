' Loads and caches the read-only lookup data an invoice screen needs at startup: the sheets the
' current user may use, currencies, stores and tree costs, plus name lookups over them. Each table
' is fetched through VelratoReadOnlyDataLoader under a fixed key. The warm-up methods request
' those same keys with the same SQL, so the later synchronous getters ask for the entries the
' warm-up already requested. The allowed-sheet key carries the user, branch and permission stamp,
' so a change to any of them reads a fresh entry. Lookups for id 0 return empty results without
' querying, and most warm-up failures are swallowed.
Option Explicit On

Imports System.Globalization
Imports System.Threading

Public Module VelratoInvoiceStartupCache

    ''' <summary>
    ''' Any failure converting User yields 0, which the sheet filters treat as no per-user
    ''' restriction.
    ''' </summary>
    Private Function CurrentUserNo() As Long
        Try
            Return CLng(OBJ.ToDec(User, Nothing))
        Catch
            Return 0
        End Try
    End Function

    Public Function BuildSheetUserFilter() As String
        ' UserNo 0 gets no per-user sheet restriction; the branch/book scope
        ' still applies.
        Dim userNo As Long = CurrentUserNo()
        Dim scope As String = BookScope("BranchID")
        If userNo = 0 Then Return scope
        ' Example: userNo 5 gives " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE
        ' GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=5))" followed by the BranchID scope.
        ' The fragment starts with AND, so it must be appended after an existing WHERE, and its
        ' columns are unqualified, unlike BuildAllowedSheetsSql which uses the s. alias.
        Return " AND SheetID IN (SELECT SheetID FROM TblGroupAndSheet " & _
               "WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & userNo & "))" & scope
    End Function

    ' Branch/book scope for the sheet lookups: branch databases use the
    ' sheet condition, all others the book condition.
    Private Function BookScope(ByVal qualifiedColumn As String) As String
        Dim isBranchDatabase As Boolean
        ' If the branch-mode flag cannot be read, the book condition is used, as for a non-branch
        ' database.
        Try
            isBranchDatabase = SilaBranchMode.IsBranchDatabase
        Catch
            isBranchDatabase = False
        End Try
        If isBranchDatabase Then
            Return VelratoBranchScope.SheetCondition(qualifiedColumn)
        End If
        Return VelratoBranchScope.BookCondition(qualifiedColumn)
    End Function

    ''' <summary>
    ''' ORDER BY for the list of allowed sheets, by book order key and then by
    ''' the tie breaker. Empty when there is no book order key.
    ''' </summary>
    Public Function BookOrderBy(ByVal qualifiedColumn As String, ByVal tieBreaker As String) As String
        Dim orderKey As String = VelratoBranchScope.BookOrderKey(qualifiedColumn)
        ' A key of "0" from BookOrderKey means no ordering. Otherwise a key K with tie breaker
        ' s.SheetID gives " ORDER BY K, s.SheetID", so sheets sharing a key still come out in a
        ' fixed order.
        If orderKey = "0" Then Return ""
        Return " ORDER BY " & orderKey & ", " & tieBreaker
    End Function

    Public Function GetSheetsByFormType(ByVal formTypeNumber As Long, Optional ByVal sheetQuery As String = Nothing) As DataTable
        ' Filters the cached allowed-sheet table in memory instead of querying, and returns a
        ' separate table, so callers can change it without touching the cache.
        Return FilterRows(GetAllowedSheets(), "DocumentType=" & formTypeNumber.ToString(CultureInfo.InvariantCulture))
    End Function

    Public Function GetSheetById(ByVal sheetId As Long) As DataTable
        ' Id 0 returns an empty table with no columns.
        If sheetId = 0 Then Return New DataTable
        Dim allowed As DataTable = FilterRows(GetAllowedSheets(), "SheetID=" & sheetId.ToString(CultureInfo.InvariantCulture))
        ' The allowed-sheet cache is tried first. A sheet not found there falls through to a
        ' direct TblSheet read, which applies no user or branch filter and is cached under its own
        ' per-sheet key.
        If allowed.Rows.Count > 0 Then Return allowed
        Return VelratoReadOnlyDataLoader.GetCachedDataTable("InvoiceStartup.SheetID|" & sheetId.ToString(CultureInfo.InvariantCulture), _
                                                         "SELECT * FROM TblSheet WHERE Del<>1 AND SheetID=" & sheetId.ToString(CultureInfo.InvariantCulture), 30)
    End Function

    ''' <summary>
    ''' Builds the allowed-sheet cache key suffix as user|branch|stamp; for example, user 5, branch
    ''' 2 and stamp 7 give "5|2|7". A new permission stamp therefore means a new key and a fresh
    ''' read, and a failure reading the stamp leaves it at 0.
    ''' </summary>
    Private Function ScopeIdentity() As String
        Dim stamp As Long = 0
        Try
            stamp = SilaPermissionEvaluator.InvalidationStamp
        Catch
        End Try
        Return CurrentUserNo().ToString(CultureInfo.InvariantCulture) & "|" & _
               TelvaBexModule.CurrentBranchID.ToString(CultureInfo.InvariantCulture) & "|" & _
               stamp.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Id 0 short-circuits to an empty string. Otherwise the name comes from the cached currency
    ''' table, and it is empty when the id is absent or the name is null; the store and tree-cost
    ''' lookups below work the same way.
    ''' </summary>
    Public Function GetCurrencyName(ByVal currId As Long) As String
        If currId = 0 Then Return String.Empty
        Return FindText(GetCurrencies(), "CurrID", currId, "CurrName")
    End Function

    Public Function GetStoreName(ByVal storeId As Long) As String
        If storeId = 0 Then Return String.Empty
        Return FindText(GetStores(), "StoreID", storeId, "StoreName")
    End Function

    Public Function GetTreeCostName(ByVal treeCostId As Long) As String
        If treeCostId = 0 Then Return String.Empty
        Return FindText(GetTreeCosts(), "TreeCostID", treeCostId, "TreeCostName")
    End Function

    Public Function GetTreeName(ByVal treeId As Long) As String
        If treeId = 0 Then Return String.Empty
        ' Unlike the currency, store and cost names, tree names are read from the database on each
        ' call. Convert.ToString turns a missing row (Nothing) or DBNull into an empty string.
        Return Convert.ToString(VelratoReadOnlyDataLoader.ExecuteScalar("SELECT TOP(1) TreeName FROM TblTree WHERE TreeID=" & treeId.ToString(CultureInfo.InvariantCulture), 30))
    End Function

    Public Function GetTreeNumName(ByVal treeId As Long) As String
        If treeId = 0 Then Return String.Empty
        ' Returns the tree number and name joined by a hyphen in one column.
        Return Convert.ToString(VelratoReadOnlyDataLoader.ExecuteScalar("SELECT TOP(1) (TreeNum + '-' + TreeName) AS TreeName FROM TblTree WHERE TreeID=" & treeId.ToString(CultureInfo.InvariantCulture), 30))
    End Function

    Public Function GetTreeNameAndMelsavel(ByVal treeId As Long) As DataTable
        If treeId = 0 Then Return New DataTable
        Return VelratoReadOnlyDataLoader.ExecuteDataTable("SELECT TOP(1) TreeName, TreeMelsavel FROM TblTree WHERE TreeID=" & treeId.ToString(CultureInfo.InvariantCulture), 30)
    End Function

    ''' <summary>
    ''' Runs the same query as GetTreeNameAndMelsavel without blocking. Id 0 returns an already
    ''' completed task, and the read is not cancelable because it passes CancellationToken.None.
    ''' </summary>
    Friend Function GetTreeNameAndMelsavelAsync(ByVal treeId As Long) As Task(Of DataTable)
        If treeId = 0 Then Return Task.FromResult(New DataTable)
        Return VelratoReadOnlyDataLoader.ExecuteDataTableAsync("SELECT TOP(1) TreeName, TreeMelsavel FROM TblTree WHERE TreeID=" & treeId.ToString(CultureInfo.InvariantCulture), 30, CancellationToken.None)
    End Function

    ''' <summary>
    ''' Synchronous counterpart of the async warm-ups: it fills the four cached tables in order,
    ''' then resolves the user's default store and tree cost and the system currency.
    ''' </summary>
    Public Sub WarmUpCoreInvoiceData()
        GetAllowedSheets()
        GetCurrencies()
        GetStores()
        GetTreeCosts()

        ' The user-default and currency steps sit in separate Try blocks, so a failure in one does
        ' not skip the other; exceptions from the four table loads above are not caught.
        Try
            If Not IsNothing(UserDr) Then
                If OBJ.ToDec(UserDr("StoreID"), Nothing) <> 0 Then GetStoreName(CLng(OBJ.ToDec(UserDr("StoreID"), Nothing)))
                If OBJ.ToDec(UserDr("TreeCostID"), Nothing) <> 0 Then GetTreeCostName(CLng(OBJ.ToDec(UserDr("TreeCostID"), Nothing)))
            End If
        Catch
        End Try

        Try
            If OBJ.ToDec(SysCurrID, Nothing) <> 0 Then GetCurrencyName(CLng(OBJ.ToDec(SysCurrID, Nothing)))
        Catch
        End Try
    End Sub

    Public Function WarmUpCommonInvoiceDataAsync(Optional ByVal cancellationToken As CancellationToken = Nothing) As Task
        ' Warms all four tables, including tree costs, and passes real cancellation to the cache
        ' reads.
        Return WarmUpCommonInvoiceDataCoreAsync(cancellationToken, False, Nothing, True)
    End Function

    Public Function WarmUpMainInvoiceDataAsync(Optional ByVal cancellationToken As CancellationToken = Nothing) As Task
        ' Runs the common warm-up alongside the legacy insert-schema warm-up for three tables; the
        ' returned task finishes when both have.
        Return Task.WhenAll(WarmUpCommonInvoiceDataCoreAsync(cancellationToken, False, Nothing, True), _
                            OBJ.WarmLegacyInsertSchemasAsync(New String() {"TblFatora", "TblFatoraHaraka", "TblQaidNo"}, cancellationToken))
    End Function

    Public Function WarmUpInvoiceOpenDataAsync(Optional ByVal cancellationToken As CancellationToken = Nothing) As Task
        ' Leaves out tree costs.
        Return WarmUpCommonInvoiceDataCoreAsync(cancellationToken, False, Nothing, False)
    End Function

    Friend Function WarmUpCompanyInvoiceDataAsync(ByVal cancellationToken As CancellationToken) As Task
        ' Uses logical cancellation only, so the cache reads themselves are never aborted.
        Return WarmUpCommonInvoiceDataCoreAsync(cancellationToken, True, Nothing, True)
    End Function

    Private Function GetAllowedSheets() As DataTable
        Dim userNo As Long = CurrentUserNo()
        ' The key and SQL match the allowed-sheet entry built in WarmUpCommonInvoiceDataCoreAsync,
        ' so warm-up and this getter name the same cache entry.
        Return VelratoReadOnlyDataLoader.GetCachedDataTable("InvoiceStartup.AllowedSheets|" & ScopeIdentity(), BuildAllowedSheetsSql(userNo), 30)
    End Function

    Private Function BuildAllowedSheetsSql(ByVal userNo As Long) As String
        ' Deleted sheets (Del=1) are excluded first. The user filter and scope follow, and ORDER
        ' BY goes last, as SQL requires.
        Dim sql As String = "SELECT s.* FROM TblSheet s WHERE s.Del<>1"
        If userNo <> 0 Then
            sql &= " AND s.SheetID IN (SELECT SheetID FROM TblGroupAndSheet WHERE GroupNo=(SELECT GroupNo FROM TblUser WHERE UserNo=" & userNo.ToString(CultureInfo.InvariantCulture) & "))"
        End If
        sql &= BookScope("s.BranchID")
        sql &= BookOrderBy("s.BranchID", "s.SheetID")
        Return sql
    End Function

    Private Function GetCurrencies() As DataTable
        Return VelratoReadOnlyDataLoader.GetCachedDataTable("InvoiceStartup.Currencies", "SELECT CurrID, CurrName FROM TblCurrency", 30)
    End Function

    Private Function GetStores() As DataTable
        Return VelratoReadOnlyDataLoader.GetCachedDataTable("InvoiceStartup.Stores", "SELECT StoreID, StoreName FROM TblStore", 30)
    End Function

    Private Function GetTreeCosts() As DataTable
        Return VelratoReadOnlyDataLoader.GetCachedDataTable("InvoiceStartup.TreeCosts", "SELECT TreeCostID, TreeCostName FROM TblTreeCost", 30)
    End Function

    Private Function FilterRows(ByVal source As DataTable, ByVal filter As String) As DataTable
        ' A null source gives an empty table. Otherwise a schema clone plus ImportRow yields a
        ' copy that holds only the matching rows.
        If source Is Nothing Then Return New DataTable
        Dim result As DataTable = source.Clone
        For Each dr As DataRow In source.Select(filter)
            result.ImportRow(dr)
        Next
        Return result
    End Function

    Private Function FindText(ByVal table As DataTable, ByVal idColumn As String, ByVal idValue As Long, ByVal textColumn As String) As String
        ' A missing table or column, no match, or a null text all yield an empty string instead of
        ' an error; when the id matches several rows, the first one wins.
        If table Is Nothing OrElse Not table.Columns.Contains(idColumn) OrElse Not table.Columns.Contains(textColumn) Then Return String.Empty
        Dim rows() As DataRow = table.Select(idColumn & "=" & idValue.ToString(CultureInfo.InvariantCulture))
        If rows.Length = 0 OrElse IsDBNull(rows(0)(textColumn)) Then Return String.Empty
        Return Convert.ToString(rows(0)(textColumn))
    End Function

    Friend Async Function WarmUpCommonInvoiceDataCoreAsync(ByVal cancellationToken As CancellationToken, ByVal logicalCancellationOnly As Boolean, Optional ByVal readAsync As Func(Of String, String, CancellationToken, Task(Of DataTable)) = Nothing, Optional ByVal includeTreeCosts As Boolean = True) As Task
        ' With logical cancellation only, cache reads get CancellationToken.None and run to
        ' completion, and the caller's token is checked between steps instead.
        Dim cacheToken As CancellationToken = If(logicalCancellationOnly, CancellationToken.None, cancellationToken)
        If readAsync Is Nothing Then
            ' By default reads go to the loader's async cache; callers may supply another reader
            ' with the same key, SQL and token shape.
            readAsync = Function(key, sql, token) VelratoReadOnlyDataLoader.GetCachedDataTableAsync(key, sql, 30, token)
        End If

        Try
            cancellationToken.ThrowIfCancellationRequested()
            Dim userNo As Long = CurrentUserNo()
            ' These keys and this SQL must stay identical to those in GetAllowedSheets,
            ' GetCurrencies, GetStores and GetTreeCosts, or warm-up fills entries the getters
            ' never read.
            Dim tableQueries As New List(Of KeyValuePair(Of String, String)) From {
                New KeyValuePair(Of String, String)("InvoiceStartup.AllowedSheets|" & ScopeIdentity(), BuildAllowedSheetsSql(userNo)),
                New KeyValuePair(Of String, String)("InvoiceStartup.Currencies", "SELECT CurrID, CurrName FROM TblCurrency"),
                New KeyValuePair(Of String, String)("InvoiceStartup.Stores", "SELECT StoreID, StoreName FROM TblStore")
            }
            If includeTreeCosts Then tableQueries.Add(New KeyValuePair(Of String, String)("InvoiceStartup.TreeCosts", "SELECT TreeCostID, TreeCostName FROM TblTreeCost"))

            If logicalCancellationOnly Then
                ' Reads one table at a time, checking the caller's token before each.
                For Each tableQuery In tableQueries
                    cancellationToken.ThrowIfCancellationRequested()
                    Await readAsync(tableQuery.Key, tableQuery.Value, cacheToken).ConfigureAwait(False)
                Next
            Else
                ' Otherwise the whole list goes to PrefetchCachedTables on a thread-pool thread,
                ' so the synchronous prefetch does not block the caller.
                Await Task.Run(Sub() VelratoReadOnlyDataLoader.PrefetchCachedTables(tableQueries, 30)).ConfigureAwait(False)
            End If

            ' Both branches then request every entry again through readAsync, concurrently, and
            ' wait for all of them.
            Dim tasks As New List(Of Task(Of DataTable))
            For Each tableQuery As KeyValuePair(Of String, String) In tableQueries
                tasks.Add(readAsync(tableQuery.Key, tableQuery.Value, cacheToken))
            Next
            Await Task.WhenAll(tasks).ConfigureAwait(False)
            ' Cancellation and load errors alike fall into the bare Catch below, so the returned
            ' task completes normally even when canceled.
            cancellationToken.ThrowIfCancellationRequested()
        Catch
        End Try

        Try
            ' Each later block checks the token first, so once canceled the remaining name lookups
            ' are skipped. The lookups themselves run synchronously against the cached tables.
            cancellationToken.ThrowIfCancellationRequested()
            If Not IsNothing(UserDr) Then
                If OBJ.ToDec(UserDr("StoreID"), Nothing) <> 0 Then GetStoreName(CLng(OBJ.ToDec(UserDr("StoreID"), Nothing)))
                If OBJ.ToDec(UserDr("TreeCostID"), Nothing) <> 0 Then GetTreeCostName(CLng(OBJ.ToDec(UserDr("TreeCostID"), Nothing)))
            End If
        Catch
        End Try

        Try
            cancellationToken.ThrowIfCancellationRequested()
            If OBJ.ToDec(SysCurrID, Nothing) <> 0 Then GetCurrencyName(CLng(OBJ.ToDec(SysCurrID, Nothing)))
        Catch
        End Try
    End Function

End Module
