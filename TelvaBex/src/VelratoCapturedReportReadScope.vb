''' <summary>Ambient bounded capture for report reads; lease disposal restores identity.</summary>
Public NotInheritable Class VelratoCapturedReportReadScope
    ''' <summary>
    ''' Each thread has its own slot, set only by a Lease constructor and restored by Lease.Dispose;
    ''' each lease remembers the value it replaced, so nested leases unwind in reverse order.
    ''' </summary>
    <ThreadStatic> Private Shared _current As VelratoCapturedReportReadScope
    Public Shared ReadOnly Property Current As VelratoCapturedReportReadScope
        Get
            Return _current
        End Get
    End Property

    Private ReadOnly _source, _actor, _caption, _branchName As String
    Private ReadOnly _userTable, _programTable, _userRowFallback, _programRowFallback As DataTable
    ''' <summary>
    ''' Position of the captured user and program rows inside their own tables, or -1 when the row
    ''' is absent or belongs to another table; this lets a lease point at the same row in its fresh
    ''' copy.
    ''' </summary>
    Private ReadOnly _userIndex, _programIndex As Integer
    Private ReadOnly _branchID As Long
    Private ReadOnly _companyService As Boolean
    Public ReadOnly Formats As VelratoNumberFormat.Snapshot
    Public ReadOnly SystemCurrencyID As Integer
    Public ReadOnly SystemCurrencyName As String

    ''' <summary>
    ''' Number formats are captured first, and construction throws "ReportCompanyChanged" unless
    ''' they belong to the executor's current connection string. The user context is then
    ''' snapshotted, with null tables becoming empty copies, so later changes to the live context do
    ''' not reach the report.
    ''' </summary>
    Private Sub New(source As String)
        _source = source
        Formats = VelratoNumberFormat.Capture(source)
        If Not Formats.BelongsTo(SilaSqlExecutor.GetConnectionString()) Then Throw New InvalidOperationException("ReportCompanyChanged")
        Dim source_ctx = SilaExecutionUserContext.Current
        _actor = source_ctx.User
        _caption = source_ctx.UserCaption
        _userTable = If(source_ctx.UserDt, New DataTable()).Copy()
        _programTable = If(source_ctx.ProgDt, New DataTable()).Copy()
        _userRowFallback = CopySingle(source_ctx.UserDr)
        _programRowFallback = CopySingle(source_ctx.ProgDr)
        _userIndex = If(source_ctx.UserDr IsNot Nothing AndAlso ReferenceEquals(source_ctx.UserDr.Table, source_ctx.UserDt),
                       source_ctx.UserDt.Rows.IndexOf(source_ctx.UserDr), -1)
        _programIndex = If(source_ctx.ProgDr IsNot Nothing AndAlso ReferenceEquals(source_ctx.ProgDr.Table, source_ctx.ProgDt),
                         source_ctx.ProgDt.Rows.IndexOf(source_ctx.ProgDr), -1)
        _branchID = source_ctx.CurrentBranchID
        _branchName = source_ctx.CurrentBranchName
        _companyService = source_ctx.IsCompanyServiceScope
        ' Currency is resolved in two steps: module globals are used only when the module
        ' connection matches the captured formats, and a successful one-row settings query then
        ' overrides them. Both failures are swallowed, so in the worst case the ID stays 0 and the
        ' name stays empty.
        SystemCurrencyName = ""
        Try
            If TelvaBexModule.OBJ IsNot Nothing AndAlso TelvaBexModule.OBJ.SQLconn IsNot Nothing AndAlso Formats.BelongsTo(TelvaBexModule.OBJ.SQLconn.ConnectionString) Then
                SystemCurrencyID = Convert.ToInt32(TelvaBexModule.SysCurrID, Globalization.CultureInfo.InvariantCulture)
                SystemCurrencyName = Convert.ToString(TelvaBexModule.SysCurrName, Globalization.CultureInfo.InvariantCulture)
            End If
        Catch
        End Try
        Try
            ' TOP(1) means the row count is 1 only when a group-0 settings row exists; a null
            ' CurrID reads as 1 and a missing currency name reads as an empty string.
            Dim t = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection(
                "SELECT TOP(1) ISNULL(ps.CurrID,1) CurrID,ISNULL(cu.CurrName,N'') CurrName FROM dbo.TblProgSetting ps LEFT JOIN dbo.TblCurrency cu ON cu.CurrID=ps.CurrID WHERE ISNULL(ps.ProgGroupNo,0)=0",
                30, source, Nothing)
            If t.Rows.Count = 1 Then
                SystemCurrencyID = Convert.ToInt32(t.Rows(0)("CurrID"), Globalization.CultureInfo.InvariantCulture)
                SystemCurrencyName = Convert.ToString(t.Rows(0)("CurrName"), Globalization.CultureInfo.InvariantCulture)
            End If
        Catch
        End Try
    End Sub

    Public Shared Function CaptureSource(source As String) As VelratoCapturedReportReadScope
        If String.IsNullOrWhiteSpace(source) Then Throw New ArgumentException("Captured report source required")
        Return New VelratoCapturedReportReadScope(source)
    End Function

    ''' <summary>
    ''' Clones the schema and imports the row into a table of its own, so the fallback row no longer
    ''' depends on the original table; a null row gives an empty table.
    ''' </summary>
    Private Shared Function CopySingle(row As DataRow) As DataTable
        If row Is Nothing Then Return New DataTable()
        Dim t = row.Table.Clone()
        t.ImportRow(row)
        Return t
    End Function

    ''' <summary>
    ''' The returned lease must be disposed on the thread that created it, typically with a Using
    ''' block.
    ''' </summary>
    Public Function Enter() As IDisposable
        Return New Lease(Me)
    End Function

    Private NotInheritable Class Lease
        Implements IDisposable
        Private ReadOnly _thread As Integer = Threading.Thread.CurrentThread.ManagedThreadId
        Private ReadOnly _previous As VelratoCapturedReportReadScope
        Private ReadOnly _sqlLease As IDisposable
        Private ReadOnly _identityLease As IDisposable
        Private _disposed As Boolean

        ''' <summary>
        ''' Steps run in a fixed order: the SQL lease first, then the identity lease, then the
        ''' context is filled and _current is set last. On failure the identity lease and then the
        ''' SQL lease are released before the exception is rethrown, so a failed Enter leaves no
        ''' scope behind.
        ''' </summary>
        Public Sub New(value As VelratoCapturedReportReadScope)
            _previous = _current
            _sqlLease = SilaSqlExecutor.BeginCapturedReportRead(value._source)
            Try
                _identityLease = SilaExecutionUserContext.BeginIsolatedScope()
                Dim dst = SilaExecutionUserContext.Current
                dst.User = value._actor
                dst.UserCaption = value._caption
                ' Each lease gets fresh copies, so report code that edits them cannot alter the
                ' captured snapshot. For example, _userIndex = 2 points UserDr at row 2 of the new
                ' copy, while -1 falls back to the single-row copy, or to Nothing when that copy
                ' is empty.
                dst.UserDt = value._userTable.Copy()
                Dim userFallback = value._userRowFallback.Copy()
                dst.UserDr = If(value._userIndex >= 0, dst.UserDt.Rows(value._userIndex), If(userFallback.Rows.Count = 0, CType(Nothing, DataRow), userFallback.Rows(0)))
                dst.ProgDt = value._programTable.Copy()
                Dim programFallback = value._programRowFallback.Copy()
                dst.ProgDr = If(value._programIndex >= 0, dst.ProgDt.Rows(value._programIndex), If(programFallback.Rows.Count = 0, CType(Nothing, DataRow), programFallback.Rows(0)))
                dst.CurrentBranchID = value._branchID
                dst.CurrentBranchName = value._branchName
                dst.IsCompanyServiceScope = value._companyService
                _current = value
            Catch
                Try
                    If _identityLease IsNot Nothing Then _identityLease.Dispose()
                Finally
                    _sqlLease.Dispose()
                End Try
                Throw
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' A second Dispose does nothing. The thread check throws before the lease is marked
            ' disposed, so a wrong-thread call leaves it active.
            If _disposed Then Return
            If Threading.Thread.CurrentThread.ManagedThreadId <> _thread Then Throw New InvalidOperationException("ReportReadScopeThreadChanged")
            _disposed = True
            ' Release runs in the reverse order of acquisition, and the Finally releases the SQL
            ' lease even if releasing the identity lease throws.
            _current = _previous
            Try
                _identityLease.Dispose()
            Finally
                _sqlLease.Dispose()
            End Try
        End Sub
    End Class
End Class
