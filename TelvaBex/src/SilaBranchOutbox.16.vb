' Holds the small worker classes that SilaBranchOutbox builds around captured values, the result
' and count types for outbox passes, and the background host and refresh gate. ReleaseNote turns a
' release into canonical JSON. The column classes answer ordinal or case-insensitive lookups over
' table and column lists, and CardFieldSql emits SQL value expressions. SilaBranchOutboxHost runs
' one outbox pass on a timer, but only when the branch database is on this machine, and a busy
' flag keeps passes from overlapping. SilaBranchOutboxGate counts pending branch work and reports
' a refresh as safe only when that count is zero.
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaBranchOutbox

    Partial Friend NotInheritable Class ReleaseNote
        Public TargetRef As String
        Public TargetRequestId As String
        Public ReleasedBy As Integer
        Public Target As SilaBranchOutbox.ReleaseTarget

        ''' <summary>
        ''' Builds the release note's text from sequence number s and stamp. The offline ref joins
        ''' s, formatted with Inv, to the target store's device code, so s = 42 gives "42-" followed
        ''' by the device code. ReleasedBy is widened to Long before being written, and the nested
        ''' "offline" object carries the capture time in UTC through SilaOfflineSeal.FormatUtc.
        ''' </summary>
        Friend Function Body(ByVal s As Long, ByVal stamp As Date) As String
            Dim o As New JObject() From {
                    {"ref", New JValue(s.ToString(Inv) & "-" & Me.Target.Store.Device.DeviceCode)},
                    {"device", New JValue(Me.Target.Store.Device.DeviceCode)},
                    {"captured_utc", New JValue(SilaOfflineSeal.FormatUtc(stamp))}}
            ' Me.Target and its Store and Device must be set before Body is called, because
            ' Target.Family and the device code are read with no null check.
            Dim root As New JObject() From {
                    {"offline", o},
                    {"note", New JValue("branch-release")},
                    {"target_family", New JValue(Me.Target.Family)},
                    {"target_ref", New JValue(Me.TargetRef)},
                    {"target_request_id", New JValue(Me.TargetRequestId)},
                    {"released_by", New JValue(CLng(Me.ReleasedBy))}}
            ' The text comes from VelratoOfflineCanonicalJson.Write, not from JObject.ToString.
            Return VelratoOfflineCanonicalJson.Write(root)
        End Function
    End Class

    Friend NotInheritable Class OrderPricing
        Public OrderSheet As Long
        Public OrderId As Long
        Public Prices As Dictionary(Of Long, Decimal)
        Public Actor As Long

        ''' <summary>
        ''' Copy constructor that copies field by field. Prices is a Dictionary, so the copy shares
        ''' the same dictionary instance as arg0. A Nothing argument leaves every field at its
        ''' default.
        ''' </summary>
        Public Sub New(ByVal arg0 As SilaBranchOutbox.OrderPricing)
            If arg0 IsNot Nothing Then
                OrderSheet = arg0.OrderSheet
                OrderId = arg0.OrderId
                Prices = arg0.Prices
                Actor = arg0.Actor
            End If
        End Sub

        ''' <summary>
        ''' Delegates to VelratoOrderPricingService.PriceOrder inside the caller's connection and
        ''' transaction, passing the stored sheet, order, price map and actor, with Nothing as the
        ''' last argument.
        ''' </summary>
        Friend Function Price(ByVal c As SqlClient.SqlConnection, ByVal t As SqlClient.SqlTransaction) As VelratoOrderPricingResult
            Return VelratoOrderPricingService.PriceOrder(c, t, OrderSheet, OrderId, Prices, Actor, Nothing)
        End Function
    End Class

    Friend NotInheritable Class KeyIdMatch
        Public KeyId As Long

        Public Sub New(ByVal arg0 As SilaBranchOutbox.KeyIdMatch)
            If arg0 IsNot Nothing Then
                KeyId = arg0.KeyId
            End If
        End Sub

        ''' <summary>
        ''' True when the row's KeyId column, read through VelratoBranchOutboxReader.Lng, equals
        ''' this KeyId. The row must have a KeyId column.
        ''' </summary>
        Friend Function Matches(ByVal x As Data.DataRow) As Boolean
            Return VelratoBranchOutboxReader.Lng(x("KeyId")) = KeyId
        End Function
    End Class

    Friend NotInheritable Class OwnedTableColumns
        Public Table As String
        Public Columns As ICollection(Of String)

        Private Function IsTable(ByVal x As SilaBranchOutbox.OwnedSpec) As Boolean
            Return String.Equals(x.Table, Me.Table, StringComparison.Ordinal)
        End Function

        ''' <summary>
        ''' Column names match case-insensitively, while table names elsewhere in these classes
        ''' match ordinally and so case-sensitively.
        ''' </summary>
        Friend Function HasColumn(ByVal c As String) As Boolean
            Return Columns.Contains(c, StringComparer.OrdinalIgnoreCase)
        End Function
    End Class

    Friend NotInheritable Class OwnedFamily
        Public Family As String

        Private Function IsFamily(ByVal x As SilaBranchOutbox.OwnedSpec) As Boolean
            Return String.Equals(x.Family, Me.Family, StringComparison.Ordinal)
        End Function
    End Class

    Friend NotInheritable Class CaptureTableColumns
        Public Table As String
        Public Columns As ICollection(Of String)

        Private Function IsTable(ByVal x As SilaBranchOutbox.CaptureSpec) As Boolean
            Return String.Equals(x.Table, Me.Table, StringComparison.Ordinal)
        End Function

        ''' <summary>
        ''' HasColumn and IncludesColumn run the same case-insensitive membership test.
        ''' </summary>
        Friend Function HasColumn(ByVal c As String) As Boolean
            Return Columns.Contains(c, StringComparer.OrdinalIgnoreCase)
        End Function

        Friend Function IncludesColumn(ByVal c As String) As Boolean
            Return Columns.Contains(c, StringComparer.OrdinalIgnoreCase)
        End Function
    End Class

    Friend NotInheritable Class CardTableColumns
        Public Table As String
        Public ColumnTypes As IDictionary(Of String, String)
        Public Keeps As Func(Of String, Boolean)

        ''' <summary>
        ''' Shallow copy. ColumnTypes and the Keeps delegate are shared with arg0, not duplicated.
        ''' </summary>
        Public Sub New(ByVal arg0 As SilaBranchOutbox.CardTableColumns)
            If arg0 IsNot Nothing Then
                Table = arg0.Table
                ColumnTypes = arg0.ColumnTypes
                Keeps = arg0.Keeps
            End If
        End Sub

        Private Function IsTable(ByVal x As SilaBranchOutbox.CardTableSpec) As Boolean
            Return String.Equals(x.Table, Me.Table, StringComparison.Ordinal)
        End Function

        ''' <summary>
        ''' A column counts as comparable only if it appears in ColumnTypes and its type is not
        ''' text, ntext or image. SQL Server cannot compare those legacy large-object types with the
        ''' equality operator. A column missing from the map is treated as not comparable rather
        ''' than raising an error.
        ''' </summary>
        Friend Function IsComparable(ByVal column As String) As Boolean
            Dim key As String = Nothing
            If Not Me.ColumnTypes.TryGetValue(column, key) OrElse String.Equals(key, "text", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(key, "ntext", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(key, "image", StringComparison.OrdinalIgnoreCase) Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' KeepsField and KeepsColumn both defer to the Keeps predicate, so Keeps must be set
        ''' before either is called.
        ''' </summary>
        Friend Function KeepsField(ByVal f As SilaWebRequests.CardField) As Boolean
            Return Me.Keeps(f.Column)
        End Function

        Friend Function KeepsColumn(ByVal c As String) As Boolean
            Return Me.Keeps(c)
        End Function

        ''' <summary>
        ''' True only for the four fixed or variable character types, matched case-insensitively, so
        ''' "NVARCHAR" qualifies. An unmapped column returns False.
        ''' </summary>
        Friend Function IsCharacterColumn(ByVal column As String) As Boolean
            Dim key As String = Nothing
            If Not Me.ColumnTypes.TryGetValue(column, key) Then
                Return False
            End If
            Return String.Equals(key, "nvarchar", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(key, "varchar", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(key, "nchar", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(key, "char", StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Friend NotInheritable Class CardFieldSql
        Public IsCharacterColumn As Func(Of String, Boolean)

        Public Sub New(ByVal arg0 As SilaBranchOutbox.CardFieldSql)
            If arg0 IsNot Nothing Then
                IsCharacterColumn = arg0.IsCharacterColumn
            End If
        End Sub

        ''' <summary>
        ''' Returns the i-aliased column expression. Character columns are wrapped in ISNULL(…,
        ''' N''), so comparing these expressions treats NULL and an empty string as equal instead of
        ''' yielding unknown. For example, column Name gives ISNULL(i.[Name], N'').
        ''' </summary>
        Friend Function InsertedValue(ByVal f As SilaWebRequests.CardField) As String
            If Me.IsCharacterColumn(f.Column) Then
                Return "ISNULL(i.[" & f.Column & "], N'')"
            End If
            Return "i.[" & f.Column & "]"
        End Function

        ''' <summary>
        ''' Mirror of InsertedValue for the d alias. The same IsCharacterColumn decision must apply
        ''' to both sides, so paired expressions compare like with like.
        ''' </summary>
        Friend Function DeletedValue(ByVal f As SilaWebRequests.CardField) As String
            If Me.IsCharacterColumn(f.Column) Then
                Return "ISNULL(d.[" & f.Column & "], N'')"
            End If
            Return "d.[" & f.Column & "]"
        End Function
    End Class

    Friend NotInheritable Class BornTable
        Public Table As String

        Private Function IsTable(ByVal x As SilaBranchOutbox.BornSpec) As Boolean
            Return String.Equals(x.Table, Me.Table, StringComparison.Ordinal)
        End Function
    End Class

End Class

''' <summary>
''' Tally of one outbox pass. Status starts as "ok" and LastError starts empty, so a pass that
''' records nothing still reads as successful.
''' </summary>
Public NotInheritable Class SilaBranchOutboxRunResult
    Public Property Status As String = "ok"
    Public Property Examined As Integer
    Public Property Sealed As Integer
    Public Property Replaced As Integer
    Public Property Voided As Integer
    Public Property Unchanged As Integer
    Public Property NothingToSend As Integer
    Public Property Stays As Integer
    Public Property NotFinished As Integer
    Public Property Errors As Integer
    Public Property LastError As String = String.Empty
End Class

Public NotInheritable Class SilaBranchOutboxCounts
    ''' <summary>
    ''' Ordinal SortedDictionary instances, so reason keys enumerate in a stable,
    ''' culture-independent order. Both are ReadOnly fields, so callers fill them but cannot replace
    ''' them.
    ''' </summary>
    Public ReadOnly WaitingReasons As New SortedDictionary(Of String, Long)(StringComparer.Ordinal)
    Public ReadOnly StayReasons As New SortedDictionary(Of String, Long)(StringComparer.Ordinal)
    Public Property CaptureInstalled As Boolean
    Public Property NotSent As Long
    Public Property Sent As Long
    Public Property Answered As Long
    Public Property WaitingAtCompany As Long
    Public Property StaysAtBranch As Long
    Public Property Released As Long
    Public Property Unsettled As Long
    Public Property InCloud As Long
End Class

''' <summary>One held request: its family, the request's own id, the
''' reason in words and the Kind. A branch-origin request also names its
''' sheet and branch document.</summary>
Public NotInheritable Class SilaBranchHeldRow
    Public Property Family As String = String.Empty
    Public Property KeyId As Long
    Public Property Reason As String = String.Empty
    ' Plain-language description of what it is — a sheet
    ' (احضاري, أمر دفع), or a document of a sheet by kind (قيد يومية).
    Public Property KindName As String = String.Empty
    ' The branch document's own number and the date it is filed under.
    Public Property Number As String = String.Empty
    ''' <summary>
    ''' Nullable because a held row need not name a branch document.
    ''' </summary>
    Public Property DocDate As Date?
    Public Property CanRelease As Boolean
    ' The plan's Kind, the branch origin sheet and the branch document
    ' when present.
    Public Property Kind As Integer
    Public Property Sheet As Long
    Public Property DocumentId As Long
End Class

Public NotInheritable Class SilaBranchOutboxHost
    ''' <summary>
    ''' Company id passed to SilaOfflineDesk.CompanyKeyFor to form the machine store key for this
    ''' outbox.
    ''' </summary>
    Public Const StoreCompanyId As String = "branch-outbox"
    ''' <summary>
    ''' Shared timer state guarded by Gate. _busy is 1 while a Tick pass runs and is changed only
    ''' through Interlocked.
    ''' </summary>
    Private Shared _timer As Threading.Timer
    Private Shared _busy As Integer
    Private Shared ReadOnly Gate As Object = New Object()
    Private Shared _connection As String = String.Empty

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Derives the machine store key from the connection's server and database. If normalizing the
    ''' server changes its text and no store exists under the normalized key, a key built from the
    ''' raw data source is used instead, provided a store exists under it. Any error in that lookup
    ''' is swallowed, and the normalized key is returned.
    ''' </summary>
    Public Shared Function StoreKeyFor(ByVal branchConnectionString As String) As String
        Dim builder As New SqlConnectionStringBuilder(branchConnectionString)
        Dim server As String = VelratoOfflineStore.NormalizeLocalServer(builder.DataSource)
        Dim key As String = SilaOfflineDesk.CompanyKeyFor(server, builder.InitialCatalog, StoreCompanyId)
        If Not String.Equals(server, builder.DataSource, StringComparison.Ordinal) Then
            Try
                If Not VelratoBranchMachineStore.KeyExists(key) Then
                    Dim legacyKey As String = SilaOfflineDesk.CompanyKeyFor(builder.DataSource, builder.InitialCatalog, StoreCompanyId)
                    If VelratoBranchMachineStore.KeyExists(legacyKey) Then
                        Return legacyKey
                    End If
                End If
            Catch ex As Exception
            End Try
        End If
        Return key
    End Function

    ''' <summary>
    ''' Decides whether the connection points at this machine. The server is trimmed, a leading
    ''' "tcp:" is dropped, and the text is cut at the first instance backslash or port comma.
    ''' "tcp:HOST\SQLEXPRESS,1433" becomes "HOST", which is then compared with the machine name. An
    ''' empty server also counts as local, and any parse error returns False.
    ''' </summary>
    Friend Shared Function IsServerPc(ByVal connectionString As String) As Boolean
        Try
            Dim server As String = New SqlConnectionStringBuilder(connectionString).DataSource.Trim()
            If server.StartsWith("tcp:", StringComparison.OrdinalIgnoreCase) Then
                server = server.Substring(4)
            End If
            Dim cut As Integer = server.IndexOfAny(New Char() {"\"c, ","c})
            If cut >= 0 Then
                server = server.Substring(0, cut)
            End If
            server = server.Trim()
            Return server = "." OrElse server.Length = 0 OrElse String.Equals(server, "(local)", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(server, "localhost", StringComparison.OrdinalIgnoreCase) OrElse server = "127.0.0.1" OrElse String.Equals(server, Environment.MachineName, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Updates the stored connection on every call, but creates the timer only once. The first tick
    ''' comes after 15 seconds and later ones every 20 seconds.
    ''' </summary>
    Friend Shared Sub StartIfServerPc(ByVal connectionString As String)
        Try
            If Not IsServerPc(connectionString) Then
                Return
            End If
            SyncLock Gate
                _connection = connectionString
                If _timer Is Nothing Then
                    _timer = New Threading.Timer(AddressOf Tick, Nothing, 15000, 20000)
                End If
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine("Branch outbox host: " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the connection and disposes the timer under Gate. A Tick already running keeps its
    ''' own copy of the connection and finishes its pass.
    ''' </summary>
    Friend Shared Sub [Stop]()
        SyncLock Gate
            _connection = String.Empty
            If _timer IsNot Nothing Then
                _timer.Dispose()
                _timer = Nothing
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Calls ClearPool through a connection that is never opened, which drops pooled sessions for
    ''' that exact connection string. Out-of-memory errors pass through the exception filter
    ''' uncaught; other errors are only traced.
    ''' </summary>
    Friend Shared Sub ReleaseSessions(ByVal connectionString As String)
        Try
            If String.IsNullOrEmpty(connectionString) Then
                Return
            End If
            Using connection As New SqlConnection(connectionString)
                SqlConnection.ClearPool(connection)
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch outbox pool release: " & ex.GetType().Name)
        End Try
    End Sub

    Private Shared Sub Tick(ByVal state As Object)
        ' Exchange sets _busy to 1 and returns the old value. A tick that finds 1 already set
        ' skips the pass, because the 20-second period can be shorter than a pass.
        If Threading.Interlocked.Exchange(_busy, 1) <> 1 Then
            ' Read once, so a Stop or restart during the pass does not change the connection this
            ' pass works on.
            Dim connection As String = _connection
            Try
                If String.IsNullOrEmpty(connection) Then
                    Return
                End If
                Dim storeKey As String = StoreKeyFor(connection)
                If Not VelratoBranchMachineStore.HasProvisionedStore(storeKey) Then
                    Return
                End If
                Dim failure As String = String.Empty
                Dim mirrorFailures As Integer = 0
                ' The store is disposed before the later steps run. RunOnce gets 5 and 500 as its
                ' limits, and the mirror failure count is read while the store is still open.
                Using store As VelratoOfflineStore = VelratoBranchMachineStore.TryOpen(storeKey, failure, True)
                    If store Is Nothing Then
                        Return
                    End If
                    SilaBranchOutbox.RunOnce(connection, store, 5, 500)
                    mirrorFailures = store.FileMirrorFailures
                End Using
                ' These follow-on steps run only after a store opened and RunOnce returned without
                ' throwing.
                VelratoBranchMachineStore.NoteMirrorHealth(storeKey, mirrorFailures)
                SilaBranchReconcile.NoteMirrorTargetIfDue(connection)
                VelratoBranchOutboxUpload.AutoUploadIfDue(connection)
                VelratoBranchMigration.PassIfDue(connection)
            Catch ex As Exception
                Trace.WriteLine("Branch outbox pass: " & ex.GetType().Name & ": " & ex.Message)
            Finally
                ' Runs on every exit path, early returns included, so pooled sessions are released
                ' and _busy is reset to 0. Without this reset, every later tick would skip its
                ' pass.
                ReleaseSessions(connection)
                Threading.Interlocked.Exchange(_busy, 0)
            End Try
        End If
    End Sub
End Class

Public NotInheritable Class SilaBranchOutboxGate
    Implements ISilaBranchOutboxGate

    ''' <summary>
    ''' Opens its own connection, and open or read errors reach the caller. Without a branch server
    ''' row, the refresh is safe at once. Otherwise a negative unsettled count falls back to
    ''' counting branch-born documents, and new cards are added on top. For example, an unsettled
    ''' count of -1 with 3 born documents and 2 new cards gives PendingCount 5, so Safe is False.
    ''' </summary>
    Public Function IsSafeToRefresh(ByVal branchConnectionString As String) As VelratoBranchRefreshSafety Implements ISilaBranchOutboxGate.IsSafeToRefresh
        Dim result As New VelratoBranchRefreshSafety()
        Using connection As New SqlConnection(branchConnectionString)
            connection.Open()
            Dim server As VelratoBranchServerRow = VelratoBranchServerStore.TryRead(connection, Nothing)
            If server Is Nothing Then
                result.Safe = True
                Return result
            End If
            Dim pending As Long = SilaBranchOutbox.CountUnsettled(connection)
            If pending < 0L Then
                pending = VelratoBranchServerStore.CountBranchBornDocuments(connection, server)
            End If
            pending += SilaBranchOutbox.CountNewCards(connection)
            result.PendingCount = pending
            result.Safe = (pending = 0L)
        End Using
        Return result
    End Function
End Class

''' <summary>
''' Data holder for a branch payroll run. Lines, Components and Journal are DataTables supplied by
''' the caller and start as Nothing.
''' </summary>
Public NotInheritable Class SilaBranchPayrollModel
    Public SheetId As Long
    Public PeriodStart As Date
    Public PeriodEnd As Date
    Public PayrollGroup As String = String.Empty
    Public SourceMode As String = String.Empty
    Public Note As String = String.Empty
    Public RunNo As String = String.Empty
    Public ExpenseAccountId As Long
    Public Lines As DataTable
    Public Components As DataTable
    Public Journal As DataTable
End Class

Public NotInheritable Class SilaBranchAssetModel
    Public AssetId As Long
    Public MovementType As String = String.Empty
    Public MovementDate As Date
    Public CostAmount As Decimal
    Public AccumDepRelease As Decimal
    Public BookValue As Decimal
    Public Proceeds As Decimal
    Public Quantity As Decimal
    Public StoreId As Long
    Public ItemId As Long
    Public UnitId As Long
    Public CostCenterId As Long
    Public IsPosted As Boolean
    Public Note As String = String.Empty
    Public ProceedsTreeId As Long
    Public SheetId As Long
    Public AssetTreeId As Long
    Public AccumTreeId As Long
    Public GainTreeId As Long
    Public LossTreeId As Long
    Public AssetCostCenterId As Long
    ''' <summary>
    ''' The Before fields hold the asset's cost, accumulated depreciation and book value as they
    ''' stood before this movement, alongside the movement's own amounts above.
    ''' </summary>
    Public BeforeCost As Decimal
    Public BeforeAccumulated As Decimal
    Public BeforeBookValue As Decimal
    Public Journal As DataTable
End Class
