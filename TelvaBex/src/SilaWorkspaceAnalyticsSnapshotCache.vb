' Keeps analytics results in a process-wide, thread-safe dictionary, and each entry lives two
' minutes from when it is stored. The BuildKey overloads start a key with the current session
' identity, the module and the result kind, then append context fields as URL-escaped name=value
' pairs separated by '|'. ModuleFromKey reads the module back out of a key, and each stored entry
' is tagged with it so InvalidateModule can drop a module's entries. Expired entries are removed
' lazily: when that key is read, and in a full sweep after every store.
Imports System.Collections.Concurrent
Imports System.Globalization
Imports System.Text

Public NotInheritable Class SilaWorkspaceAnalyticsSnapshotCache

    ''' <summary>
    ''' The lifetime is measured from Set, and reads do not extend it.
    ''' </summary>
    Private Shared ReadOnly EntryLifetime As TimeSpan = TimeSpan.FromMinutes(2)
    ''' <summary>
    ''' Ordinal comparison makes keys case-sensitive, whereas InvalidateModule matches module names
    ''' case-insensitively.
    ''' </summary>
    Private Shared ReadOnly Entries As New ConcurrentDictionary(Of String, CacheEntry)(StringComparer.Ordinal)

    Private Sub New()
    End Sub

    Public Shared Function TryGet(Of T)(key As String, ByRef value As T) As Boolean

        ' Reset first so that every False return hands back the default of T.
        value = Nothing
        If String.IsNullOrWhiteSpace(key) Then
            Return False
        End If

        Dim entry As CacheEntry = Nothing
        If Not Entries.TryGetValue(key, entry) Then
            SilaWorkspacePerformanceTrace.Write("cache.miss", ModuleFromKey(key), Nothing)
            Return False
        End If

        ' An entry whose expiry equals the current time counts as expired, and it is removed here
        ' rather than left for the sweep in Set.
        If entry.ExpiresAtUtc <= DateTime.UtcNow Then
            Dim removed As CacheEntry = Nothing
            Entries.TryRemove(key, removed)
            SilaWorkspacePerformanceTrace.Write("cache.expired", entry.ModuleKey, Nothing)
            Return False
        End If

        ' A key reused for a different result type is treated as a miss and evicted, so the
        ' caller's fresh run can store its own type.
        If Not TypeOf entry.Value Is T Then
            Dim removed As CacheEntry = Nothing
            Entries.TryRemove(key, removed)
            Return False
        End If

        value = CType(entry.Value, T)
        SilaWorkspacePerformanceTrace.Write("cache.hit", entry.ModuleKey, Nothing)
        Return True
    End Function

    Public Shared Sub [Set](Of T)(key As String, value As T)

        ' Null references and blank keys are ignored, so the empty key BuildKey returns for a
        ' missing context never caches anything; value-type results such as 0 are still stored,
        ' because a boxed value never equals Nothing.
        If String.IsNullOrWhiteSpace(key) OrElse Equals(value, Nothing) Then
            Return
        End If

        Dim moduleKey = ModuleFromKey(key)
        ' The indexer overwrites any existing entry and restarts its two-minute lifetime.
        Entries(key) = New CacheEntry(moduleKey, value, DateTime.UtcNow.Add(EntryLifetime))
        SilaWorkspacePerformanceTrace.Write("cache.store", moduleKey, Nothing)
        ' Every store scans the whole dictionary, so its cost grows with the number of cached
        ' entries.
        RemoveExpiredEntries()
    End Sub

    Public Shared Sub InvalidateModule(moduleKey As String)

        If String.IsNullOrWhiteSpace(moduleKey) Then
            Return
        End If

        ' ToArray takes a snapshot, so removing items inside the loop is allowed; entries added
        ' after the snapshot survive this pass.
        For Each item In Entries.ToArray()
            If String.Equals(item.Value.ModuleKey, moduleKey, StringComparison.OrdinalIgnoreCase) Then
                Dim removed As CacheEntry = Nothing
                Entries.TryRemove(item.Key, removed)
            End If
        Next

        SilaWorkspacePerformanceTrace.Write("cache.invalidate.module", moduleKey, Nothing)
    End Sub

    Public Shared Sub InvalidateAll()

        Entries.Clear()
        SilaWorkspacePerformanceTrace.Write("cache.invalidate.all", "Workspace", Nothing)
    End Sub

    ''' <summary>
    ''' Any context field that changes the result or who may see it has to be appended; a field left
    ''' out lets two different views share one cached result.
    ''' </summary>
    Public Shared Function BuildKey(moduleKey As String, resultKind As String, context As SilaWorkspaceDashboardContext) As String

        If context Is Nothing Then
            Return String.Empty
        End If

        Dim builder = BeginKey(moduleKey, resultKind)
        ' Enums are appended as integers, so the key holds the number rather than the member name.
        Append(builder, "mode", CInt(context.Mode))
        Append(builder, "documentType", context.DocumentType)
        ' Dates go in as ticks, which keeps the time of day and avoids culture-dependent date
        ' formatting.
        Append(builder, "from", context.FromDate.Ticks)
        Append(builder, "to", context.ToDate.Ticks)
        Append(builder, "period", context.PeriodKey)
        Append(builder, "search", context.SearchText)
        Append(builder, "page", context.PageIndex)
        Append(builder, "pageSize", context.PageSize)
        Append(builder, "amounts", context.CanViewAmounts)
        Append(builder, "margin", context.CanViewInvoiceMargin)
        Append(builder, "dimension", CInt(context.InvoiceAnalysisDimension))
        Append(builder, "sheet", context.SheetID)
        Append(builder, "store", context.StoreID)
        Append(builder, "currency", context.CurrencyID)
        Append(builder, "receiptPerspective", CInt(context.ReceiptAccountPerspective))
        Append(builder, "drilldownKey", context.DrilldownKey)
        Append(builder, "drilldownValue", context.DrilldownValue)
        AppendScope(builder, context.DataScope)

        Return builder.ToString()
    End Function

    Public Shared Function BuildKey(moduleKey As String, resultKind As String, context As VelratoWorkspaceModuleDashboardContext) As String

        If context Is Nothing Then
            Return String.Empty
        End If

        Dim builder = BeginKey(moduleKey, resultKind)
        Append(builder, "provider", context.DashboardProviderKey)
        Append(builder, "contextModule", context.ModuleKey)
        Append(builder, "from", context.FromDate.Ticks)
        Append(builder, "to", context.ToDate.Ticks)
        Append(builder, "period", context.PeriodKey)
        Append(builder, "search", context.SearchText)
        Append(builder, "amounts", context.CanViewAmounts)
        Append(builder, "sheet", context.SheetID)
        Append(builder, "store", context.StoreID)
        Append(builder, "currency", context.CurrencyID)
        Append(builder, "page", context.PageIndex)
        Append(builder, "pageSize", context.PageSize)
        Append(builder, "drilldownKey", context.DrilldownKey)
        Append(builder, "drilldownValue", context.DrilldownValue)
        Append(builder, "dimension", context.AnalysisDimensionKey)
        AppendScope(builder, context.DataScope)

        Return builder.ToString()
    End Function

    Public Shared Function BuildKey(moduleKey As String, resultKind As String, context As SilaInventoryWorkspaceContext) As String

        If context Is Nothing Then
            Return String.Empty
        End If

        Dim builder = BeginKey(moduleKey, resultKind)
        Append(builder, "from", context.FromDate.Ticks)
        Append(builder, "to", context.ToDate.Ticks)
        Append(builder, "period", context.PeriodKey)
        Append(builder, "search", context.SearchText)
        Append(builder, "page", context.PageIndex)
        Append(builder, "pageSize", context.PageSize)
        Append(builder, "amounts", context.CanViewAmounts)
        Append(builder, "store", context.StoreID)
        Append(builder, "documentType", context.ActiveDocumentType)
        Append(builder, "dimension", CInt(context.AnalysisDimension))
        Append(builder, "drilldownKey", context.DrilldownKey)
        Append(builder, "drilldownValue", context.DrilldownValue)
        AppendScope(builder, context.DataScope)

        Return builder.ToString()
    End Function

    Private Shared Function BeginKey(moduleKey As String, resultKind As String) As StringBuilder

        ' The session identity leads the key so that keys differ when the captured identity
        ' differs; with no current session the prefix is empty.
        Dim sessionKey = VelratoWorkspaceShortcutSessionKey.CaptureCurrent(Long.MinValue)
        Dim builder As New StringBuilder(384)
        builder.Append(EncodePart(If(sessionKey Is Nothing, String.Empty, sessionKey.Identity)))
        builder.Append("|module=").Append(EncodePart(moduleKey))
        builder.Append("|kind=").Append(EncodePart(resultKind))
        Return builder
    End Function

    Private Shared Sub AppendScope(builder As StringBuilder, scope As SilaWorkspaceDataScope)

        If scope Is Nothing Then
            ' A missing scope gets a fixed marker that cannot match a populated scope, whose text
            ' starts with |scopeUser=.
            builder.Append("|scope=none")
            Return
        End If

        Append(builder, "scopeUser", scope.UserNo)
        Append(builder, "showAllDocument", scope.ShowAllDocument)
        Append(builder, "showAllTree", scope.ShowAllTree)
        Append(builder, "treeCost", scope.TreeCostID)
        Append(builder, "scopeStore", scope.StoreID)
        Append(builder, "changeStore", scope.CanChangeStore)
        Append(builder, "scopeAmounts", scope.CanViewAmounts)
        Append(builder, "allSheets", scope.AllowAllSheets)
        ' Sheet IDs are sorted so the same set in any order yields the same key, and a null set
        ' and an empty set give the same text; for example {7, 3} becomes allowedSheets=3%2C7.
        Dim sheets = If(scope.AllowedSheetIDs, New HashSet(Of Long)())
        Append(builder, "allowedSheets", String.Join(",", sheets.OrderBy(Function(value) value).Select(Function(value) value.ToString(CultureInfo.InvariantCulture))))
    End Sub

    Private Shared Sub Append(builder As StringBuilder, name As String, value As Object)

        ' Using the invariant culture keeps numbers and booleans stable across machines: True is
        ' written as True, and a null value becomes an empty string.
        builder.Append("|").Append(name).Append("=").Append(EncodePart(Convert.ToString(value, CultureInfo.InvariantCulture)))
    End Sub

    Private Shared Function EncodePart(value As String) As String

        ' Escaping turns any '|' or '=' inside a value into %7C or %3D, so the separators stay
        ' unambiguous; whitespace is trimmed first, so ' A ' and 'A' produce the same part.
        Return Uri.EscapeDataString(If(value, String.Empty).Trim())
    End Function

    ''' <summary>
    ''' Reads the module back out of a key shaped like BeginKey's output; for example,
    ''' 'abc|module=Sales|kind=Totals|...' yields 'Sales'. A blank key or one without a module
    ''' marker falls back to Workspace.
    ''' </summary>
    Private Shared Function ModuleFromKey(key As String) As String

        If String.IsNullOrWhiteSpace(key) Then
            Return "Workspace"
        End If

        Dim start = key.IndexOf("|module=", StringComparison.Ordinal)
        If start < 0 Then
            Return "Workspace"
        End If

        start += "|module=".Length
        Dim [end] = key.IndexOf("|", start, StringComparison.Ordinal)
        ' When no '|' follows, the module is the last part of the key, so the rest of the string
        ' is taken and then unescaped.
        Return Uri.UnescapeDataString(If([end] < 0, key.Substring(start), key.Substring(start, [end] - start)))
    End Function

    Private Shared Sub RemoveExpiredEntries()

        Dim now = DateTime.UtcNow
        For Each item In Entries.ToArray()
            If item.Value.ExpiresAtUtc <= now Then
                Dim removed As CacheEntry = Nothing
                Entries.TryRemove(item.Key, removed)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Holds the decoded module name alongside the value, so invalidation and trace lines never
    ''' reparse the key.
    ''' </summary>
    Private NotInheritable Class CacheEntry

        Public Sub New(moduleKey As String, value As Object, expiresAtUtc As DateTime)
            Me.ModuleKey = If(moduleKey, String.Empty)
            Me.Value = value
            Me.ExpiresAtUtc = expiresAtUtc
        End Sub

        Public ReadOnly Property ModuleKey As String
        Public ReadOnly Property Value As Object
        Public ReadOnly Property ExpiresAtUtc As DateTime
    End Class

End Class
