' Opens the marble catalog, technician statement, daily wage, report and source-document dialogs
' from a host form, and wires each dialog's async callbacks to service calls that run on the
' thread pool. Each public entry point first claims a process-wide busy flag through
' BeginToolSession. It then captures a MarbleToolContext snapshot of the connection, user, scope
' and base currency, and in Finally it releases the flag and cancels the session's lifetime token.
' Every callback re-checks that snapshot and the relevant permission before and after the
' background work, so a closed owner, a cancelled lifetime or a changed company, user or scope
' aborts the operation. Catalog writes made in a session are followed by a cache invalidation and
' a reload of company settings through FinishCatalogSessionAsync.
Imports System.Threading

Friend NotInheritable Class SilaMarbleTools
    ''' <summary>
    ''' Snapshot taken once per tool session. AssertContext compares Connection, Actor, Scope and
    ''' BaseCurrencyID with the live globals, and Owner and Lifetime with the dialog state, so any
    ''' callback fails once one of them drifts.
    ''' </summary>
    Friend NotInheritable Class MarbleToolContext
        Public Connection As String
        Public Actor As Long
        Public Scope As String
        Public BaseCurrencyID As Long
        Public BaseCurrencyName As String
        ''' <summary>
        ''' Built in CaptureContext with a callback that re-runs AssertContext on this same
        ''' snapshot, so the service can re-validate while it works.
        ''' </summary>
        Public Service As SilaMarbleFactoryService
        Public Owner As Form
        Public Lifetime As CancellationTokenSource
    End Class

    ''' <summary>
    ''' Result of ResolveAccrualInvoice. FormType comes from TblSheet.DocumentType, DocumentType
    ''' holds the sheet ID, and DocumentID holds the FatoraID.
    ''' </summary>
    Friend NotInheritable Class AccrualInvoiceRef
        Public FormType As Long
        Public DocumentType As Long
        Public DocumentID As Long
    End Class

    ''' <summary>
    ''' Holds only shared members, so instances cannot be created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Allows one tool session at a time across every entry point in this class. It is read and
    ''' written only under BusyGate.
    ''' </summary>
    Private Shared _busy As Boolean
    Private Shared ReadOnly BusyGate As New Object

    Friend Shared Function AllowSettingsManagement() As Boolean
        ' A negative user number means no user is signed in, so the permission lookup is skipped.
        If VelratoWorkspaceAuthorizationService.CurrentUserNumber < 0 Then Return False
        Return SilaPermissionEvaluator.EvaluateLegacyPermission("BarSetting", True).ExecuteAllowed
    End Function

    ''' <summary>
    ''' Reads the globals once at entry. AssertContext runs before the service is created, so a
    ''' disposed owner or a cancelled lifetime throws before any service exists.
    ''' </summary>
    Friend Shared Function CaptureContext(owner As Form, lifetime As CancellationTokenSource) As MarbleToolContext
        Dim context As New MarbleToolContext With {
                .Connection = OBJ.SQLconn.ConnectionString,
                .Actor = VelratoWorkspaceAuthorizationService.CurrentUserNumber(),
                .Scope = VelratoWorkspaceAuthorizationService.CurrentScopeIdentity(),
                .BaseCurrencyID = CLng(SysCurrID), .BaseCurrencyName = Convert.ToString(SysCurrName), .Owner = owner, .Lifetime = lifetime}
        AssertContext(context)
        context.Service = New SilaMarbleFactoryService(context.Connection, context.Actor, Sub() AssertContext(context))
        Return context
    End Function

    Friend Shared Sub AssertContext(context As MarbleToolContext)
        ' These conditions mean the session has closed, not that an error occurred. They raise
        ' OperationCanceledException, which every entry point and handler here swallows without
        ' showing a message.
        If context Is Nothing OrElse context.Owner Is Nothing OrElse context.Owner.IsDisposed OrElse context.Owner.Disposing OrElse context.Lifetime Is Nothing OrElse context.Lifetime.IsCancellationRequested Then Throw New OperationCanceledException("أُغلقت شاشة مصنعيات الرخام.")
        ' Ordinal comparison requires an exact match. Any drift raises
        ' UnauthorizedAccessException, which reaches ShowError and asks the user to reopen the
        ' tool.
        If Not String.Equals(context.Connection, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) OrElse context.BaseCurrencyID <> CLng(SysCurrID) OrElse context.Actor <> VelratoWorkspaceAuthorizationService.CurrentUserNumber() OrElse Not String.Equals(context.Scope, VelratoWorkspaceAuthorizationService.CurrentScopeIdentity(), StringComparison.Ordinal) Then Throw New UnauthorizedAccessException("تغيرت الشركة أو صلاحيات الجلسة؛ افتح مصنعيات الرخام من جديد.")
    End Sub

    Friend Shared Sub RequireCatalogPermission(context As MarbleToolContext)
        ' The context is checked before the permission, so a closed session reports as a
        ' cancellation rather than as a denial.
        AssertContext(context)
        If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarItem", False) Then Throw New UnauthorizedAccessException("لا تملك صلاحية تعريف مصنعيات الرخام.")
    End Sub

    Friend Shared Sub RequireWagePermission(context As MarbleToolContext)
        AssertContext(context)
        ' Required for anything that reads or writes technician wages, rates or statements.
        If Not SilaMarbleRuntime.CanViewWages() Then Throw New UnauthorizedAccessException("لا تملك صلاحية عرض أجور الفنيين.")
    End Sub

    Friend Shared Sub RequireSettingsManagement(context As MarbleToolContext)
        AssertContext(context)
        If Not AllowSettingsManagement() Then Throw New UnauthorizedAccessException("لا تملك صلاحية إدارة إعدادات النظام.")
    End Sub

    ''' <summary>
    ''' Returns False without a message when the owner is gone, no connection exists, the feature is
    ''' disabled for this connection, or another session already holds the flag.
    ''' </summary>
    Private Shared Function BeginToolSession(owner As Form) As Boolean
        If owner Is Nothing OrElse owner.IsDisposed OrElse owner.Disposing OrElse OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse Not SilaMarbleRuntime.IsEnabled(OBJ.SQLconn.ConnectionString) Then Return False
        ' Test and set happen under one lock, so two concurrent callers cannot both see _busy as
        ' False and both proceed.
        SyncLock BusyGate
            If _busy Then Return False
            _busy = True
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Must be paired with a successful BeginToolSession. The entry points call it in Finally so
    ''' that errors also release the flag.
    ''' </summary>
    Private Shared Sub EndToolSession()
        SyncLock BusyGate : _busy = False : End SyncLock
    End Sub

    ''' <summary>
    ''' Checks the token and the context three times: before queuing, on the worker just before the
    ''' query (30-second timeout), and after the await. A failure at any point stops the caller from
    ''' receiving a table.
    ''' </summary>
    Private Shared Async Function ReadTableAsync(context As MarbleToolContext, sql As String, token As CancellationToken, Optional parameters As IEnumerable(Of SqlClient.SqlParameter) = Nothing) As Task(Of DataTable)
        token.ThrowIfCancellationRequested()
        AssertContext(context)
        Dim table As DataTable = Await Task.Run(Function()
                                                    token.ThrowIfCancellationRequested()
                                                    AssertContext(context)
                                                    Return VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection(sql, 30, context.Connection, parameters)
                                                End Function, token)
        ' If the post-await check throws, the table is disposed here because the caller never
        ' receives it.
        Try
            token.ThrowIfCancellationRequested()
            AssertContext(context)
            Return table
        Catch
            table.Dispose()
            Throw
        End Try
    End Function

    Private Shared Async Function LoadAdminCatalogAsync(context As MarbleToolContext, token As CancellationToken) As Task(Of VelratoMarbleCatalog)
        token.ThrowIfCancellationRequested() : AssertContext(context)
        ' LoadCatalog runs on the thread pool. The token only stops the work from starting; it
        ' does not interrupt a load that has already begun.
        Dim catalog = Await Task.Run(Function()
                                         Return context.Service.LoadCatalog(True)
                                     End Function, token)
        token.ThrowIfCancellationRequested() : AssertContext(context)
        Return catalog
    End Function

    ''' <summary>
    ''' Reads the company-wide settings row, where ProgGroupNo is null or 0, taking the lowest
    ''' IDNumber. Because of TOP(1), the count check can only fail on zero rows. No token is passed,
    ''' but ReadTableAsync still applies AssertContext.
    ''' </summary>
    Private Shared Async Function RefreshRuntimeAsync(context As MarbleToolContext) As Task
        Dim settings = Await ReadTableAsync(context, "SELECT TOP(1) SystemEdit_Marble,MarbleExpenseTreeID,MarbleJournalSheetID,MarbleCatalogVersion,MarbleSchemaReady,ISNULL(ProgGroupNo,0) AS ProgGroupNo FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", CancellationToken.None)
        ' The table is disposed once CaptureCompanySettings has taken row 0.
        Using settings
            If settings.Rows.Count <> 1 Then Throw New InvalidOperationException("تعذر تحديث إعداد الشركة العام.")
            SilaMarbleRuntime.CaptureCompanySettings(settings.Rows(0), context.Connection)
        End Using
    End Function

    Private Shared Async Function SaveServiceAndReloadAsync(context As MarbleToolContext, definition As VelratoMarbleServiceDefinition, token As CancellationToken) As Task(Of VelratoMarbleCatalog)
        RequireCatalogPermission(context)
        token.ThrowIfCancellationRequested()
        Await Task.Run(Sub()
                           token.ThrowIfCancellationRequested()
                           RequireCatalogPermission(context)
                           context.Service.SaveServiceDefinition(definition)
                       End Sub)
        SilaMarbleCatalogCache.Invalidate(context.Connection) : AssertContext(context)
        VelratoReadOnlyDataLoader.ClearSessionCache()
        Await RefreshRuntimeAsync(context)
        Return Await LoadAdminCatalogAsync(context, token)
    End Function

    Private Shared Async Function SaveRateAndReloadAsync(context As MarbleToolContext, rate As VelratoMarbleTechnicianRate, token As CancellationToken) As Task(Of VelratoMarbleCatalog)
        RequireCatalogPermission(context)
        RequireWagePermission(context)
        token.ThrowIfCancellationRequested()
        Await Task.Run(Sub()
                           token.ThrowIfCancellationRequested()
                           RequireCatalogPermission(context)
                           RequireWagePermission(context)
                           context.Service.SaveTechnicianRate(rate)
                       End Sub)
        SilaMarbleCatalogCache.Invalidate(context.Connection) : AssertContext(context)
        Await RefreshRuntimeAsync(context)
        Return Await LoadAdminCatalogAsync(context, token)
    End Function

    ''' <summary>
    ''' The Light variants return a change descriptor instead of reloading the catalog. Cache
    ''' invalidation is deferred to FinishCatalogSessionAsync when the dialog closes. Permission is
    ''' checked on the calling thread and again on the worker.
    ''' </summary>
    Private Shared Async Function SaveServiceLightAsync(context As MarbleToolContext, definition As VelratoMarbleServiceDefinition, writePrice As Boolean, token As CancellationToken) As Task(Of VelratoMarbleCatalogChange)
        RequireCatalogPermission(context) : token.ThrowIfCancellationRequested()
        Return Await Task.Run(Function()
                                  RequireCatalogPermission(context)
                                  Return context.Service.SaveServiceLight(definition, writePrice)
                              End Function)
    End Function

    ''' <summary>
    ''' Rate edits require both catalog and wage permission, checked before queuing and again on the
    ''' worker.
    ''' </summary>
    Private Shared Async Function SaveRateLightAsync(context As MarbleToolContext, rate As VelratoMarbleTechnicianRate, token As CancellationToken) As Task(Of VelratoMarbleCatalogChange)
        RequireCatalogPermission(context) : RequireWagePermission(context) : token.ThrowIfCancellationRequested()
        Return Await Task.Run(Function()
                                  RequireCatalogPermission(context)
                                  RequireWagePermission(context)
                                  Return context.Service.SaveTechnicianRateLight(rate)
                              End Function)
    End Function

    ''' <summary>
    ''' Deletes one rate, identified by the pair of service item and technician tree ID, under the
    ''' same double permission check.
    ''' </summary>
    Private Shared Async Function DeleteRateAsync(context As MarbleToolContext, serviceItemID As Long, technicianTreeID As Long, token As CancellationToken) As Task(Of VelratoMarbleCatalogChange)
        RequireCatalogPermission(context) : RequireWagePermission(context) : token.ThrowIfCancellationRequested()
        Return Await Task.Run(Function()
                                  RequireCatalogPermission(context)
                                  RequireWagePermission(context)
                                  Return context.Service.DeleteTechnicianRate(serviceItemID, technicianTreeID)
                              End Function)
    End Function

    ''' <summary>
    ''' Requires only catalog permission, unlike the rate operations.
    ''' </summary>
    Private Shared Async Function RemoveServiceAsync(context As MarbleToolContext, serviceItemID As Long, token As CancellationToken) As Task(Of VelratoMarbleCatalogChange)
        RequireCatalogPermission(context) : token.ThrowIfCancellationRequested()
        Return Await Task.Run(Function()
                                  RequireCatalogPermission(context)
                                  Return context.Service.RemoveService(serviceItemID)
                              End Function)
    End Function

    ''' <summary>
    ''' Copies all technician rates from one service item to another. Wage permission is required
    ''' because rates are wage data.
    ''' </summary>
    Private Shared Async Function CopyRatesAsync(context As MarbleToolContext, fromServiceItemID As Long, toServiceItemID As Long, token As CancellationToken) As Task(Of VelratoMarbleCatalogChange)
        RequireCatalogPermission(context) : RequireWagePermission(context) : token.ThrowIfCancellationRequested()
        Return Await Task.Run(Function()
                                  RequireCatalogPermission(context)
                                  RequireWagePermission(context)
                                  Return context.Service.CopyTechnicianRates(fromServiceItemID, toServiceItemID)
                              End Function)
    End Function

    ''' <summary>
    ''' Reads one service card. After the await only the context is re-checked, not the catalog
    ''' permission.
    ''' </summary>
    Private Shared Async Function ReadServiceCardAsync(context As MarbleToolContext, itemID As Long, token As CancellationToken) As Task(Of VelratoMarbleServiceDefinition)
        RequireCatalogPermission(context)
        token.ThrowIfCancellationRequested()
        Dim definition = Await Task.Run(Function() context.Service.ReadServiceItemCard(itemID), token)
        token.ThrowIfCancellationRequested() : AssertContext(context)
        Return definition
    End Function

    ''' <summary>
    ''' Returns the IDs that the catalog form uses to list or navigate service items.
    ''' </summary>
    Private Shared Async Function ListServiceItemsAsync(context As MarbleToolContext, token As CancellationToken) As Task(Of Long())
        RequireCatalogPermission(context)
        token.ThrowIfCancellationRequested()
        Dim items = Await Task.Run(Function() context.Service.ListServiceItemIDs(), token)
        token.ThrowIfCancellationRequested() : AssertContext(context)
        Return items
    End Function

    ''' <summary>
    ''' Invalidates the cache before AssertContext, so the cache is cleared even when the context
    ''' has just become invalid and the method then throws. The loader's session cache is cleared
    ''' only when prices were written.
    ''' </summary>
    Friend Shared Async Function FinishCatalogSessionAsync(context As MarbleToolContext, priceWritten As Boolean) As Task
        SilaMarbleCatalogCache.Invalidate(context.Connection)
        AssertContext(context)
        If priceWritten Then VelratoReadOnlyDataLoader.ClearSessionCache()
        Await RefreshRuntimeAsync(context)
    End Function

    ''' <summary>
    ''' Async Sub, so every exception has to be handled inside. An initialServiceItemID of 0 is the
    ''' default passed to the form when the caller names no item.
    ''' </summary>
    Friend Shared Async Sub ShowCatalog(owner As Form, Optional initialServiceItemID As Long = 0)
        If Not BeginToolSession(owner) Then Return
        Using lifetime As New CancellationTokenSource
            Try
                Dim context = CaptureContext(owner, lifetime)
                ' Checks permission before any load, so a user without rights never waits for the
                ' catalog query.
                RequireCatalogPermission(context)
                Dim catalog = Await LoadAdminCatalogAsync(context, lifetime.Token)
                ' The write flag comes from CutWageSchemaReady, queried on the pool.
                Dim canWrite = Await Task.Run(Function()
                                                  Return context.Service.CutWageSchemaReady()
                                              End Function)
                ' Re-checked after the awaits, because the user or scope may have changed while
                ' the loads ran.
                RequireCatalogPermission(context)
                Using view As New FrmMarbleCatalog
                    view.Configure(catalog, SilaMarbleRuntime.CanViewWages(), canWrite)
                    view.InitialServiceItemID = initialServiceItemID
                    ' Each delegate closes over the same context, so every call from the form
                    ' re-validates the snapshot captured when the session opened.
                    view.LoadCatalogAsync = Function(token) LoadAdminCatalogAsync(context, token)
                    view.SaveServiceLightAsync = Function(definition, writePrice, token) SaveServiceLightAsync(context, definition, writePrice, token)
                    view.SaveTechnicianRateLightAsync = Function(rate, token) SaveRateLightAsync(context, rate, token)
                    view.DeleteTechnicianRateAsync = Function(serviceItemID, technicianTreeID, token) DeleteRateAsync(context, serviceItemID, technicianTreeID, token)
                    view.RemoveServiceAsync = Function(serviceItemID, token) RemoveServiceAsync(context, serviceItemID, token)
                    view.CopyTechnicianRatesAsync = Function(fromServiceItemID, toServiceItemID, token) CopyRatesAsync(context, fromServiceItemID, toServiceItemID, token)
                    view.ReadServiceItemCardAsync = Function(itemID, token) ReadServiceCardAsync(context, itemID, token)
                    view.ListServiceItemsAsync = Function(token) ListServiceItemsAsync(context, token)
                    view.ReportError = AddressOf TraceError
                    view.ShowDialog(owner)
                    ' Runs only after the modal dialog returns, and only if the form reports
                    ' changes. The price flag decides whether the loader session cache is cleared.
                    If view.ChangedInSession Then Await FinishCatalogSessionAsync(context, view.PriceWrittenInSession)
                End Using
            Catch _cancel As OperationCanceledException
            Catch ex As Exception
                ShowError(owner, ex)
            Finally
                ' The busy flag is released first, then the lifetime is cancelled so that any
                ' callback still running fails its AssertContext check. This happens before Using
                ' disposes the source.
                EndToolSession() : lifetime.Cancel()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Same pattern as ReadTableAsync, but it re-checks wage permission instead of the bare
    ''' context. If that check fails, the statement table is disposed.
    ''' </summary>
    Private Shared Async Function LoadStatementAsync(context As MarbleToolContext, worker As Long, fromDate As Date, toDate As Date, token As CancellationToken) As Task(Of DataTable)
        RequireWagePermission(context)
        token.ThrowIfCancellationRequested()
        Dim table As DataTable = Await Task.Run(Function()
                                                    Return context.Service.ReadTechnicianStatement(worker, fromDate, toDate)
                                                End Function, token)
        Try
            RequireWagePermission(context)
            token.ThrowIfCancellationRequested()
            Return table
        Catch
            table.Dispose()
            Throw
        End Try
    End Function

    Friend Shared Async Sub ShowWorkerStatement(owner As Form)
        If Not BeginToolSession(owner) Then Return
        Using lifetime As New CancellationTokenSource
            Try
                Dim context = CaptureContext(owner, lifetime)
                RequireWagePermission(context)
                ' Loads the full catalog so the statement form and the daily wage dialog can list
                ' services and technicians.
                Dim catalog = Await LoadAdminCatalogAsync(context, lifetime.Token)
                RequireWagePermission(context)
                Using view As New FrmMarbleWorkerStatement
                    view.Configure(catalog, True, 0L)
                    view.Text = "كشف مصنعيات الفني"
                    view.LoadStatementAsync = Function(worker, fromDate, toDate, token) LoadStatementAsync(context, worker, fromDate, toDate, token)
                    ' These handlers receive the statement form as owner, so nested dialogs and
                    ' error messages attach to it rather than to the original host.
                    view.OpenTechnicianAccount = Sub(worker) OpenTechnicianAccount(context, view, worker)
                    view.OpenInvoice = Sub(invoice, sheet) OpenSource(context, view, invoice, sheet, 0L)
                    view.OpenJournal = Sub(qaid, sheet) OpenSource(context, view, 0L, sheet, qaid)
                    ' The catalog loaded at session start is passed on, so the daily wage dialog
                    ' does not query it again.
                    view.RegisterDailyWage = Function(worker) OpenDailyWage(context, view, catalog, worker)
                    ' The button is shown only with journal approve permission. OpenDailyWage
                    ' checks the same permission again when it is invoked.
                    view.BtnDailyWage.Visible = SilaPermissionEvaluator.CanExecuteResource("accounting.journal", "approve", False)
                    ' Lets the form re-check wage permission against this session's snapshot
                    ' before it acts.
                    view.RequireCurrentAuthorization = Sub() RequireWagePermission(context)
                    view.PrintStatement = Sub(table, worker, name, fromDate, toDate) PrintWorkerStatement(context, view, table, name, fromDate, toDate)
                    view.ReportError = AddressOf TraceError : view.ShowDialog(owner)
                End Using
            Catch _cancel As OperationCanceledException
            Catch ex As Exception
                ShowError(owner, ex)
            Finally
                EndToolSession() : lifetime.Cancel()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Called from a form handler, so failures are shown here rather than raised. A null table or a
    ''' closed owner returns silently after the permission check.
    ''' </summary>
    Private Shared Sub PrintWorkerStatement(context As MarbleToolContext, owner As Form, table As DataTable, technicianName As String, fromDate As Date, toDate As Date)
        Try
            RequireWagePermission(context)
            If table Is Nothing OrElse owner.IsDisposed Then Return
            Dim header As New VelratoMarbleWorkerStatementHeader With {
                .TechnicianName = technicianName,
                .FromDate = fromDate.Date, .ToDate = toDate.Date, .BaseCurrencyName = context.BaseCurrencyName, .UserName = Convert.ToString(UserCaption)
            }
            ' Fills the company header from branch 0 on the captured connection. With no branch
            ' rows, the header keeps only the fields set above.
            Using branch = VelratoBranchInfoProvider.ReadInfoCaptured(0, context.Connection)
                If branch IsNot Nothing AndAlso branch.Rows.Count > 0 Then VelratoMarbleReportBrand.ApplyCompanyInfo(header, branch.Rows(0))
            End Using
            Using report As New RptMarbleWorkerStatement
                Using viewer As New FrmReport
                    report.Name = RptMarbleWorkerStatement.LayoutKey()
                    ' Binds a copy, so the report does not hold the form's own table. CanViewWages
                    ' is passed again at print time.
                    report.Bind(table.Copy(), header, SilaMarbleRuntime.CanViewWages())
                    ' Number formatting is captured from the session connection before the display
                    ' hooks are bound, and CreateDocument runs only after both hook calls.
                    Dim numberContext = VelratoNumberFormat.Capture(context.Connection)
                    VelratoNumberDisplayHooks.BindOutput(report, New VelratoNumberDisplayHooks.OutputContext(numberContext, Nothing, Nothing))
                    VelratoNumberDisplayHooks.PrepareBound(report)
                    report.CreateDocument()
                    viewer.DocumentTitel = "كشف مصنعيات الفني - " : viewer.DocumentNo = technicianName
                    viewer.docViewer.DocumentSource = report : viewer.docViewer.Refresh()
                    viewer.ShowDialog(owner)
                End Using
            End Using
        Catch _cancel As OperationCanceledException
        Catch ex As Exception
            ShowError(owner, ex)
        End Try
    End Sub

    Private Shared Sub OpenTechnicianAccount(context As MarbleToolContext, owner As Form, worker As Long)
        Try
            ' A worker of 0 or less means no technician is selected, so nothing opens.
            RequireWagePermission(context) : If worker <= 0 Then Return
            ' Opening the account movement needs its own access permission in addition to wage
            ' permission.
            If Not SilaPermissionEvaluator.CanExecuteResource("accounting.accountmovement", "access", False) Then Throw New UnauthorizedAccessException("لا تملك صلاحية فتح كشف الحساب.")
            Using view As New FrmTreeHaraka With {.SelectedTreeID = worker, .SelectedCurrID = context.BaseCurrencyID, .SelectedCurrName = context.BaseCurrencyName}
                view.ShowDialog(owner)
            End Using
        Catch _cancel As OperationCanceledException
        Catch ex As Exception
            ShowError(owner, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Convenience overload that uses the live global connection. It returns Nothing when the
    ''' feature is disabled there.
    ''' </summary>
    Friend Shared Function ResolveAccrualInvoice(qaidID As Long) As AccrualInvoiceRef
        If qaidID <= 0 Then Return Nothing
        Dim connection = OBJ.SQLconn.ConnectionString
        If Not SilaMarbleRuntime.IsEnabled(connection) Then Return Nothing
        Return ResolveAccrualInvoice(connection, qaidID)
    End Function

    Friend Shared Function ResolveAccrualInvoice(connectionString As String, qaidID As Long) As AccrualInvoiceRef
        If qaidID <= 0 OrElse String.IsNullOrEmpty(connectionString) Then Return Nothing
        ' The OBJECT_ID guard means that if the accrual table does not exist, no rows come back
        ' and the result is Nothing. Only posted, non-deleted accruals whose invoice is not
        ' deleted, whose sheet type is 1 or 3, and whose book passes the allowed-book filter are
        ' matched.
        Dim sql = "IF OBJECT_ID(N'dbo.TblMarbleAccrual',N'U') IS NOT NULL SELECT TOP(2) s.DocumentType AS FormType, a.DocumentType AS SheetID, a.FatoraID FROM dbo.TblMarbleAccrual a JOIN dbo.TblFatora f ON f.FatoraID=a.FatoraID AND f.DocumentType=a.DocumentType JOIN dbo.TblSheet s ON s.SheetID=a.DocumentType WHERE a.QaidID=@qaid AND a.Posted=1 AND ISNULL(a.Del,0)=0 AND ISNULL(f.Del,0)<>1 AND s.DocumentType IN(1,3) " & FendaTraedAssetPostingService.AllowedBookFilter("a.DocumentType")
        Dim result As AccrualInvoiceRef = Nothing : Dim count = 0
        Using connection As New Data.SqlClient.SqlConnection(connectionString)
            connection.Open()
            Using command As New Data.SqlClient.SqlCommand(sql, connection)
                command.CommandTimeout = 15
                ' BigInt matches the Long ID and keeps the query parameterised.
                command.Parameters.Add("@qaid", Data.SqlDbType.BigInt).Value = qaidID
                Using reader = command.ExecuteReader()
                    ' TOP(2) lets the loop tell a unique match from an ambiguous one without
                    ' reading every row.
                    While reader.Read()
                        count += 1
                        result = New AccrualInvoiceRef With {
                            .FormType = Convert.ToInt64(reader("FormType")),
                            .DocumentType = Convert.ToInt64(reader("SheetID")),
                            .DocumentID = Convert.ToInt64(reader("FatoraID"))
                        }
                    End While
                End Using
            End Using
        End Using
        ' Only an unambiguous link is returned. For example, one journal entry linked to two
        ' invoices gives count = 2, so the result is Nothing.
        Return If(count = 1, result, Nothing)
    End Function

    ''' <summary>
    ''' Opens either an invoice or a journal entry. A positive invoice takes precedence over qaid,
    ''' and a sheet of 0 or less opens nothing.
    ''' </summary>
    Private Shared Async Sub OpenSource(context As MarbleToolContext, owner As Form, invoice As Long, sheet As Long, qaid As Long)
        Try
            RequireWagePermission(context)
            If sheet <= 0 OrElse owner.IsDisposed Then Return
            If invoice > 0 Then
                Dim readParameters = New SqlClient.SqlParameter() {New SqlClient.SqlParameter("@invoice", Data.SqlDbType.BigInt) With {.Value = invoice}, New SqlClient.SqlParameter("@sheet", Data.SqlDbType.BigInt) With {.Value = sheet}}
                ' Confirms that the invoice exists in that sheet, is not deleted and belongs to an
                ' allowed book, and reads its form type for the document-level permission check.
                Using table = Await ReadTableAsync(context, "SELECT s.DocumentType AS FormType FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet AND ISNULL(f.Del,0)<>1 " & FendaTraedAssetPostingService.AllowedBookFilter("f.DocumentType"), CancellationToken.None, readParameters)
                    RequireWagePermission(context)
                    ' The owner may have closed during the await. Zero matching rows or more than
                    ' one is treated as nothing to open.
                    If owner.IsDisposed OrElse table.Rows.Count <> 1 Then Return
                    Dim formType = CLng(OBJ.ToDec(table.Rows(0)("FormType"), Nothing))
                    If Not SilaPermissionEvaluator.CanExecuteDocument(formType, "View", False) Then Throw New UnauthorizedAccessException("لا تملك صلاحية عرض الفاتورة.")
                    Using view As New FrmFatora With {.FormType_Number = CInt(formType), .DocumentType_Sheet = CInt(sheet), .SelectedFatoraID = invoice} : view.ShowDialog(owner) : End Using
                End Using
            ElseIf qaid > 0 Then
                ' Journal view permission is checked before the query runs.
                If Not SilaPermissionEvaluator.CanExecuteResource("accounting.journal", "view", False) Then Throw New UnauthorizedAccessException("لا تملك صلاحية عرض القيد المالي.")
                Dim readParameters = New SqlClient.SqlParameter() {New SqlClient.SqlParameter("@qaid", Data.SqlDbType.BigInt) With {.Value = qaid}, New SqlClient.SqlParameter("@sheet", Data.SqlDbType.BigInt) With {.Value = sheet}}
                ' Only sheets whose type is 11 qualify, matching the FormType_Number of 11 that
                ' the journal form is opened with.
                Using table = Await ReadTableAsync(context, "SELECT q.QaidID FROM dbo.TblQaidNo q JOIN dbo.TblSheet s ON s.SheetID=q.DocumentType WHERE q.QaidID=@qaid AND q.DocumentType=@sheet AND s.DocumentType=11 AND ISNULL(q.Del,0)=0 " & FendaTraedAssetPostingService.AllowedBookFilter("q.DocumentType"), CancellationToken.None, readParameters)
                    RequireWagePermission(context)
                    If owner.IsDisposed OrElse table.Rows.Count <> 1 Then Return
                    Using view As New FrmQaidMaly With {.FormType_Number = 11, .DocumentType_Sheet = CInt(sheet), .SelectedQaidID = qaid} : view.ShowDialog(owner) : End Using
                End Using
            End If
        Catch _cancel As OperationCanceledException
        Catch ex As Exception
            ShowError(owner, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the dialog closes with OK and the saved result carries a positive
    ''' QaidID. Every failure path returns False.
    ''' </summary>
    Private Shared Function OpenDailyWage(context As MarbleToolContext, owner As Form, catalog As VelratoMarbleCatalog, worker As Long) As Boolean
        Try
            RequireWagePermission(context)
            If Not SilaPermissionEvaluator.CanExecuteResource("accounting.journal", "approve", False) Then Throw New UnauthorizedAccessException("لا تملك صلاحية إثبات اليومية في القيد المالي.")
            ' The wage is saved in the snapshot's base currency, so a missing currency stops the
            ' dialog from opening.
            If context.BaseCurrencyID <= 0 Then Throw New InvalidOperationException("عملة النظام الأساسية غير محددة.")
            Using view As New FrmMarbleDailyWage
                view.Configure(catalog, True, worker) : view.Text = "يومية الفني - " & context.BaseCurrencyName
                view.SaveDailyWageAsync = Function(draft, token) SaveDailyAsync(context, draft, token)
                view.ReportError = AddressOf TraceError
                Return view.ShowDialog(owner) = DialogResult.OK AndAlso view.SavedResult IsNot Nothing AndAlso view.SavedResult.QaidID > 0
            End Using
        Catch _cancel As OperationCanceledException
            Return False
        Catch ex As Exception
            ShowError(owner, ex) : Return False
        End Try
    End Function

    ''' <summary>
    ''' Passes the snapshot's base currency, not the live global, so the save matches the currency
    ''' shown in the dialog title.
    ''' </summary>
    Private Shared Async Function SaveDailyAsync(context As MarbleToolContext, draft As SilaMarbleDailyWageDraft, token As CancellationToken) As Task(Of SilaMarbleAccrualResult)
        RequireWagePermission(context) : token.ThrowIfCancellationRequested()
        Return Await Task.Run(Function()
                                  token.ThrowIfCancellationRequested()
                                  RequireWagePermission(context)
                                  Return context.Service.SaveDailyWage(draft, context.BaseCurrencyID, Nothing)
                              End Function)
    End Function

    Friend Shared Sub TraceError(ex As Exception)
        ' Only the message is traced, not the stack.
        Trace.TraceWarning("Sila marble tools: {0}", ex.Message)
    End Sub

    Friend Shared Sub ShowError(owner As Form, ex As Exception)
        ' The error is always traced, but the dialog is shown only while the owner is still alive,
        ' so errors raised after the window has closed go only to the trace.
        TraceError(ex) : If owner IsNot Nothing AndAlso Not owner.IsDisposed AndAlso Not owner.Disposing Then FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "SilaMarbleTools.ShowError", owner, ex.Message, MessageBoxIcon.Exclamation, "")
    End Sub
End Class
