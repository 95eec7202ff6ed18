' Caches three reference tables (allowed sheets, document-type names and allowed stores) as shared
' load tasks, so concurrent callers for the same request share one database load. Sheet and name
' tasks are keyed by a sorted, comma-joined list of type numbers, while stores use one task. All
' cached tasks belong to a session key; when the key changes, EnsureSession clears every cache and
' replaces the generation object. A caller whose load began under an older generation gets
' OperationCanceledException instead of stale data. Loads run with CancellationToken.None, so each
' caller's token only limits its own wait, and every caller receives its own DataTable copy.
Imports System.Collections.Concurrent
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Linq
Imports System.Threading
Imports System.Threading.Tasks

Public NotInheritable Class VelratoWorkspaceReferenceCache
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Serializes session checks, generation swaps and task creation for all three caches.
    ''' </summary>
    Private Shared ReadOnly Gate As New Object()
    ''' <summary>
    ''' Keys look like "3,5,11": positive types, distinct and ascending, as produced by
    ''' NormalizeTypes.
    ''' </summary>
    Private Shared ReadOnly SheetTasks As New ConcurrentDictionary(Of String, Task(Of DataTable))(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly NameTasks As New ConcurrentDictionary(Of String, Task(Of DataTable))(StringComparer.OrdinalIgnoreCase)
    Private Shared _storesTask As Task(Of DataTable)
    Private Shared _sessionKey As String = String.Empty
    ''' <summary>
    ''' Compared by reference only; each reset assigns a fresh object, so tokens captured earlier
    ''' stop matching.
    ''' </summary>
    Private Shared _generation As Object = New Object()

    ''' <summary>
    ''' Never starts a load. It scans sheet tasks that have already completed and whose key contains
    ''' the type. For type 3, key "1,2,3" splits into {"1","2","3"} and matches. It returns only
    ''' that table's rows whose DocumentType is 3, or Nothing when there is no match.
    ''' </summary>
    Public Shared Function TryGetLoadedSheets(documentType As Integer) As DataTable
        If documentType <= 0 Then Return Nothing

        Dim completedTasks As New List(Of Task(Of DataTable))()
        SyncLock Gate
            ' A changed session returns Nothing here without clearing anything; the next loader
            ' call does the reset.
            If Not String.Equals(BuildSessionKey(), _sessionKey, StringComparison.OrdinalIgnoreCase) Then Return Nothing

            Dim key As String = documentType.ToString(CultureInfo.InvariantCulture)
            For Each item As KeyValuePair(Of String, Task(Of DataTable)) In SheetTasks
                If item.Value Is Nothing OrElse item.Value.Status <> TaskStatus.RanToCompletion Then Continue For
                If Array.IndexOf(item.Key.Split(","c), key) < 0 Then Continue For
                completedTasks.Add(item.Value)
            Next
        End SyncLock

        ' Result does not block, because only RanToCompletion tasks were collected; any conversion
        ' error is swallowed and yields Nothing.
        Try
            For Each task As Task(Of DataTable) In completedTasks
                Dim table As DataTable = task.Result
                If table Is Nothing OrElse Not table.Columns.Contains("DocumentType") Then Continue For

                Dim filtered As DataTable = Nothing
                For Each row As DataRow In table.Rows
                    If row.IsNull("DocumentType") Then Continue For
                    If Convert.ToInt32(row("DocumentType"), CultureInfo.InvariantCulture) <> documentType Then Continue For
                    ' Clone copies the schema only, and is created lazily so that a table without
                    ' matching rows is skipped.
                    If filtered Is Nothing Then filtered = table.Clone()
                    filtered.ImportRow(row)
                Next

                If filtered IsNot Nothing Then
                    Return filtered
                End If
            Next
        Catch
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Clears the caches unconditionally and empties _sessionKey. Because BuildSessionKey always
    ''' contains "|", the next EnsureSession sees a mismatch and stores the new key.
    ''' </summary>
    Public Shared Sub Invalidate()
        SyncLock Gate
            _generation = New Object()
            SheetTasks.Clear()
            NameTasks.Clear()
            _storesTask = Nothing
            _sessionKey = String.Empty
        End SyncLock
        ' Called outside Gate so the dependent caches do not run under this lock.
        SilaAccountCardsSchemaCapabilitiesCache.InvalidateAll()
        SilaWorkspaceAnalyticsSnapshotCache.InvalidateAll()
    End Sub

    ''' <summary>
    ''' Loaders call this while already holding Gate; Monitor locks are reentrant, so the nested
    ''' SyncLock succeeds and the outer lock is still held during the dependent invalidation.
    ''' </summary>
    Private Shared Sub EnsureSession()
        Dim clearCapabilities As Boolean = False
        SyncLock Gate
            Dim sessionKey As String = BuildSessionKey()
            If String.Equals(sessionKey, _sessionKey, StringComparison.OrdinalIgnoreCase) Then Return

            _generation = New Object()
            SheetTasks.Clear()
            NameTasks.Clear()
            _storesTask = Nothing
            _sessionKey = sessionKey
            clearCapabilities = True
        End SyncLock

        If clearCapabilities Then
            SilaAccountCardsSchemaCapabilitiesCache.InvalidateAll()
            SilaWorkspaceAnalyticsSnapshotCache.InvalidateAll()
        End If
    End Sub

    ''' <summary>
    ''' Joins data source, catalog, user number, group number and scope identity with "|". If the
    ''' connection string cannot be parsed, the database part stays empty.
    ''' </summary>
    Private Shared Function BuildSessionKey() As String
        Dim databaseKey As String = String.Empty
        Try
            If OBJ IsNot Nothing AndAlso OBJ.SQLconn IsNot Nothing Then
                Dim builder As New SqlConnectionStringBuilder(OBJ.SQLconn.ConnectionString)
                databaseKey = builder.DataSource & "|" & builder.InitialCatalog
            End If
        Catch
        End Try

        Return databaseKey & "|" &
               VelratoWorkspaceAuthorizationService.CurrentUserNumber().ToString(CultureInfo.InvariantCulture) & "|" &
               CurrentGroupNumber().ToString(CultureInfo.InvariantCulture) & "|" &
               VelratoWorkspaceAuthorizationService.CurrentScopeIdentity()
    End Function

    ''' <summary>
    ''' Returns the first present, non-null value among the listed columns, or 0 when none is usable
    ''' or conversion fails.
    ''' </summary>
    Private Shared Function CurrentGroupNumber() As Long
        Try
            If UserDr Is Nothing OrElse UserDr.Table Is Nothing Then Return 0

            For Each columnName As String In {"GroupNo", "GroupID", "GroupId"}
                If Not UserDr.Table.Columns.Contains(columnName) OrElse UserDr(columnName) Is DBNull.Value Then Continue For
                Return Convert.ToInt64(UserDr(columnName), CultureInfo.InvariantCulture)
            Next
        Catch
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Example: {5, 0, 3, 5} gives {3, 5}; with includeSettlements it gives {3, 5, 11, 1011}. The
    ''' final Distinct and Order By are needed because the added values are appended at the end.
    ''' </summary>
    Private Shared Function NormalizeTypes(values As IEnumerable(Of Integer), includeSettlements As Boolean) As Integer()
        Dim list As List(Of Integer) = (From value In If(values, Enumerable.Empty(Of Integer)()) Where value > 0 Distinct Order By value).ToList()
        If includeSettlements Then
            If Not list.Contains(11) Then list.Add(11)
            If Not list.Contains(1011) Then list.Add(1011)
        End If
        Return (From value In list.Distinct() Order By value).ToArray()
    End Function

    Private Shared Function SafeCopy(table As DataTable) As DataTable
        Return If(table IsNot Nothing, table.Copy(), New DataTable())
    End Function

    ''' <summary>
    ''' Throws when the session was reset after the caller captured its generation, so results from
    ''' an old session are never returned.
    ''' </summary>
    Private Shared Sub EnsureCurrentGeneration(generation As Object)
        SyncLock Gate
            If generation IsNot _generation Then
                Throw New OperationCanceledException("Workspace reference session changed.")
            End If
        End SyncLock
    End Sub

    Public Shared Async Function LoadDocumentTypeNamesAsync(documentTypes As IEnumerable(Of Integer), Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        cancellationToken.ThrowIfCancellationRequested()
        ' Normalizing with 11 and 1011 added means lists that differ only by those values share
        ' one cache entry.
        Dim normalizedTypes As Integer() = NormalizeTypes(documentTypes, True)
        If normalizedTypes.Length = 0 Then Return New DataTable()
        Dim key As String = String.Join(",", normalizedTypes.Select(Function(value) value.ToString(CultureInfo.InvariantCulture)))
        Dim generation As Object
        Dim task As Task(Of DataTable)
        SyncLock Gate
            cancellationToken.ThrowIfCancellationRequested()
            EnsureSession()
            generation = _generation
            ' GetOrAdd runs under Gate, so the factory starts at most one load per key.
            task = NameTasks.GetOrAdd(key, Function(ignored) VelratoReceiptsWorkspaceDataService.LoadDocumentTypeNamesAsync(normalizedTypes, CancellationToken.None))
        End SyncLock
        ' Passes evictWhenEmpty False, so an empty name result stays cached until the next reset.
        Return Await CopyWhenReadyAsync(task, cancellationToken, NameTasks, key, generation, False).ConfigureAwait(False)
    End Function

    Public Shared Async Function LoadAllowedStoresAsync(Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        Dim generation As Object
        Dim task As Task(Of DataTable)
        SyncLock Gate
            cancellationToken.ThrowIfCancellationRequested()
            EnsureSession()
            generation = _generation
            ' Created with CancellationToken.None, so one caller cancelling cannot cancel the
            ' shared load.
            If _storesTask Is Nothing Then _storesTask = SilaInventoryWorkspaceDataService.LoadAllowedStoresAsync(CancellationToken.None)
            task = _storesTask
        End SyncLock

        Try
            cancellationToken.ThrowIfCancellationRequested()
            Dim table As DataTable = Await task.ConfigureAwait(False)
            cancellationToken.ThrowIfCancellationRequested()
            EnsureCurrentGeneration(generation)
            Return SafeCopy(table)
        Catch
            ' Only a failed or cancelled load is dropped. ReferenceEquals keeps a newer task that
            ' a reset already installed.
            If task.IsFaulted OrElse task.IsCanceled Then
                SyncLock Gate
                    If ReferenceEquals(_storesTask, task) Then _storesTask = Nothing
                End SyncLock
            End If
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Preloads all three caches in parallel and swallows every exception, cancellation included,
    ''' so warming never fails its caller.
    ''' </summary>
    Public Shared Async Function WarmAsync(Optional cancellationToken As CancellationToken = Nothing) As Task
        Try
            cancellationToken.ThrowIfCancellationRequested()
            Dim allTypes As Integer() = {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 12, 13, 14, 15, 16, 17, 18, 19, 20, 24}
            Await Task.WhenAll(LoadAllowedSheetsAsync(allTypes, cancellationToken), LoadDocumentTypeNamesAsync(allTypes, cancellationToken), LoadAllowedStoresAsync(cancellationToken)).ConfigureAwait(False)
        Catch
        End Try
    End Function

    Private Shared Async Function CopyWhenReadyAsync(
        task As Task(Of DataTable),
        cancellationToken As CancellationToken,
        cache As ConcurrentDictionary(Of String, Task(Of DataTable)),
        key As String,
        generation As Object,
        Optional evictWhenEmpty As Boolean = False) As Task(Of DataTable)

        Try
            cancellationToken.ThrowIfCancellationRequested()
            Dim table As DataTable = Await task.ConfigureAwait(False)
            ' Eviction happens before the caller's token is checked, so an empty result is dropped
            ' even if this caller cancels.
            If evictWhenEmpty AndAlso (table Is Nothing OrElse table.Rows.Count = 0) Then
                ' The ICollection Remove on a ConcurrentDictionary removes the entry only while
                ' the key still maps to this same task.
                DirectCast(cache, ICollection(Of KeyValuePair(Of String, Task(Of DataTable)))).Remove(New KeyValuePair(Of String, Task(Of DataTable))(key, task))
            End If
            cancellationToken.ThrowIfCancellationRequested()
            EnsureCurrentGeneration(generation)
            Return SafeCopy(table)
        Catch
            ' A caller cancelling or a generation change leaves a successful task cached; only a
            ' failed or cancelled load is removed.
            If task.IsFaulted OrElse task.IsCanceled Then
                DirectCast(cache, ICollection(Of KeyValuePair(Of String, Task(Of DataTable)))).Remove(New KeyValuePair(Of String, Task(Of DataTable))(key, task))
            End If
            Throw
        End Try
    End Function

    Public Shared Async Function LoadAllowedSheetsAsync(documentTypes As IEnumerable(Of Integer), Optional cancellationToken As CancellationToken = Nothing) As Task(Of DataTable)
        cancellationToken.ThrowIfCancellationRequested()
        ' Sheet keys never include 11 or 1011 unless the caller passes them.
        Dim normalizedTypes As Integer() = NormalizeTypes(documentTypes, False)
        If normalizedTypes.Length = 0 Then Return New DataTable()

        Dim key As String = String.Join(",", normalizedTypes.Select(Function(value) value.ToString(CultureInfo.InvariantCulture)))
        Dim generation As Object
        Dim task As Task(Of DataTable)
        SyncLock Gate
            cancellationToken.ThrowIfCancellationRequested()
            EnsureSession()
            generation = _generation
            task = SheetTasks.GetOrAdd(key, Function(ignored) VelratoSalesWorkspaceDataService.LoadAllowedSheetsAsync(normalizedTypes, CancellationToken.None))
        End SyncLock

        ' Passes evictWhenEmpty True, so an empty sheet result is reloaded on the next request
        ' instead of being cached.
        Return Await CopyWhenReadyAsync(task, cancellationToken, SheetTasks, key, generation, True).ConfigureAwait(False)
    End Function
End Class
