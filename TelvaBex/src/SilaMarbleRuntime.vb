''' <summary>
''' Keeps process-wide Marble feature state taken from a company settings row for a single
''' connection string, and answers feature, schema and permission queries against it.
''' CaptureCompanySettings must run first. Each connection-specific query compares its argument
''' ordinally with the captured connection and gives False, or -1 for the version, for any other
''' connection. All shared fields are read and written under one lock. SilaMarbleCatalogCache
''' separately keeps one loaded catalogue per connection, reused while the version matches and for
''' 30 seconds after loading.
''' </summary>
Public NotInheritable Class SilaMarbleRuntime

    Private Shared ReadOnly Gate As New Object()
    Private Shared _connection As String = String.Empty
    Private Shared _enabled As Boolean
    Private Shared _schemaAvailable As Boolean
    Private Shared _catalogVersion As Long
    Private Shared _wasteSchema As Boolean

    Private Sub New()
    End Sub

    Public Shared Sub CaptureCompanySettings(row As DataRow, connectionString As String)
        SyncLock Gate
            ' The waste-schema flag is set when the row has MarbleWasteExpenseTreeID, cleared only
            ' when the connection changes, and otherwise kept. For example, a second capture on
            ' the same connection from a row without that column leaves an earlier True in place.
            ' The comparison must run before _connection is overwritten below.
            If row IsNot Nothing AndAlso row.Table.Columns.Contains("MarbleWasteExpenseTreeID") Then
                _wasteSchema = True
            ElseIf Not String.Equals(_connection, If(connectionString, String.Empty), StringComparison.Ordinal) Then
                _wasteSchema = False
            End If
            _connection = If(connectionString, String.Empty)
            ' The schema counts as available only when MarbleSchemaReady holds 1 and a
            ' MarbleCatalogVersion column exists, which lets the version read below index that
            ' column without failing. A Nothing row gives False.
            _schemaAvailable = row IsNot Nothing AndAlso row.Table.Columns.Contains("MarbleSchemaReady") AndAlso
                               Not row.IsNull("MarbleSchemaReady") AndAlso Convert.ToInt32(row("MarbleSchemaReady")) = 1 AndAlso
                               row.Table.Columns.Contains("MarbleCatalogVersion")
            _enabled = ResolveEnabled(Convert.ToString(TelvaBexModule.SystemTypeName), Convert.ToString(TelvaBexModule.VelratoName), row)
            ' A null version with the schema ready is stored as 0.
            _catalogVersion = If(_schemaAvailable AndAlso Not row.IsNull("MarbleCatalogVersion"), Convert.ToInt64(row("MarbleCatalogVersion")), 0L)
        End SyncLock
    End Sub

    ''' <summary>
    ''' The feature is enabled only for a row whose SystemEdit_Marble is 1 and whose ProgGroupNo is
    ''' absent, null or 0. For example, ProgGroupNo 0 with SystemEdit_Marble 1 gives True, while
    ''' ProgGroupNo 3 gives False.
    ''' </summary>
    Public Shared Function ResolveEnabled(product As String, silaProduct As String, row As DataRow) As Boolean
        If row Is Nothing Then Return False
        ' A nonzero ProgGroupNo disables the feature whatever SystemEdit_Marble holds.
        If row.Table.Columns.Contains("ProgGroupNo") AndAlso Not row.IsNull("ProgGroupNo") AndAlso
           Convert.ToDecimal(row("ProgGroupNo")) <> 0D Then Return False
        Return row.Table.Columns.Contains("SystemEdit_Marble") AndAlso Not row.IsNull("SystemEdit_Marble") AndAlso
               Convert.ToDecimal(row("SystemEdit_Marble")) = 1D
    End Function

    Public Shared Function IsEnabled(connectionString As String) As Boolean
        SyncLock Gate
            ' _connection is never Nothing, so a Nothing connection string never matches.
            Return _enabled AndAlso _schemaAvailable AndAlso String.Equals(_connection, connectionString, StringComparison.Ordinal)
        End SyncLock
    End Function

    Public Shared Function SchemaAvailable(connectionString As String) As Boolean
        SyncLock Gate
            Return _schemaAvailable AndAlso String.Equals(_connection, connectionString, StringComparison.Ordinal)
        End SyncLock
    End Function

    Public Shared Function WasteSchemaAvailable(connectionString As String) As Boolean
        SyncLock Gate
            Return _wasteSchema AndAlso String.Equals(_connection, connectionString, StringComparison.Ordinal)
        End SyncLock
    End Function

    ''' <summary>
    ''' Unlike WasteSchemaAvailable, this also needs the feature enabled and the main schema ready.
    ''' </summary>
    Public Shared Function WasteActive(connectionString As String) As Boolean
        SyncLock Gate
            Return _enabled AndAlso _schemaAvailable AndAlso _wasteSchema AndAlso
                   String.Equals(_connection, connectionString, StringComparison.Ordinal)
        End SyncLock
    End Function

    Public Shared Function CanViewWages() As Boolean
        ' Any exception from the evaluator counts as no permission.
        Try
            Return SilaPermissionEvaluator.Evaluate("sales.marble.wages", False).ExecuteAllowed
        Catch
            Return False
        End Try
    End Function

    Public Shared Function CatalogVersion(connectionString As String) As Long
        SyncLock Gate
            ' Returns -1 for another connection, which keeps it apart from 0, meaning no version
            ' is recorded.
            Return If(String.Equals(_connection, connectionString, StringComparison.Ordinal), _catalogVersion, -1L)
        End SyncLock
    End Function

    Public Shared Function CanViewSalePrices() As Boolean
        Return SilaPermissionEvaluator.CanExecuteLegacyField("ShowSarPay", True)
    End Function

    Public Shared Function CanChangeServicePrice() As Boolean
        ' Changing the price also requires permission to view it.
        Return CanViewSalePrices() AndAlso SilaPermissionEvaluator.CanExecuteLegacyField("ChangeSarPay", True)
    End Function

    Public Shared Function IsCommercialPrint(mode As SilaMarblePrintMode) As Boolean
        Return mode = SilaMarblePrintMode.CustomerInvoice OrElse mode = SilaMarblePrintMode.ServicesInvoice
    End Function
End Class

Public NotInheritable Class SilaMarbleCatalogCache

    Private Shared ReadOnly Gate As New Object()
    ''' <summary>
    ''' Each entry holds the catalogue version, the UTC time it expires and the loaded catalogue,
    ''' keyed by the exact connection string.
    ''' </summary>
    Private Shared ReadOnly Entries As New Dictionary(Of String, Tuple(Of Long, DateTime, VelratoMarbleCatalog))(StringComparer.Ordinal)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Removing the entry makes the next LoadAsync call run its loader whatever version it passes.
    ''' </summary>
    Public Shared Sub Invalidate(connection As String)
        SyncLock Gate
            Entries.Remove(connection)
        End SyncLock
    End Sub

    Public Shared Async Function LoadAsync(connection As String, version As Long, loader As Func(Of VelratoMarbleCatalog)) As Task(Of VelratoMarbleCatalog)
        SyncLock Gate
            Dim cached As Tuple(Of Long, DateTime, VelratoMarbleCatalog) = Nothing
            ' A cached catalogue is reused only for the same version and within 30 seconds of
            ' loading. A version change forces a reload.
            If Entries.TryGetValue(connection, cached) AndAlso cached.Item1 = version AndAlso cached.Item2 > DateTime.UtcNow Then
                Return cached.Item3
            End If
        End SyncLock
        ' The lock is released while the loader runs, so concurrent callers may each load, and the
        ' last one to finish overwrites the entry.
        Dim loaded = Await Task.Run(loader)
        SyncLock Gate
            ' The entry expires 30 seconds after the load finishes, not after it started.
            Entries(connection) = Tuple.Create(version, DateTime.UtcNow.AddSeconds(30), loaded)
        End SyncLock
        Return loaded
    End Function
End Class
