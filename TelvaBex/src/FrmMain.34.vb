' Opens each FrmMain workspace module and holds three helpers: a per-async-flow user context, a
' one-shot resident restart policy, and a request gate for company switching. Each Open…Module
' method passes OpenPrimaryWorkspaceForm the definition's Key and a factory lambda. The lambda
' builds the workspace form, sets its permissions and ribbon captions, subscribes FrmMain handlers
' to its events, and for most modules registers a shortcut menu from numeric command codes.
' SilaExecutionUserContext lets scoped flows hold their own identity and falls back to one shared
' instance. SilaCompanyRequestGate counts active requests per generation so a company switch can
' wait for them to drain.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports CalbeRo
Imports Renci.SshNet
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
Imports System.Timers
Imports Telegram.Bot
Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Private Sub OpenFatoraModule(definition As VelratoWorkspaceModuleDefinition)
        OpenPrimaryWorkspaceForm(definition.Key,
            Function()
                ' Commands are added in call order, so this order is the order the workspace
                ' receives them; the codes passed here are repeated in the array given to
                ' ConfigureWorkspaceShortcutMenu below, so a new command needs both places
                ' changed.
                Dim commands As New List(Of SilaWorkspaceRibbonCommand)()
                AddAllowedWorkspaceCommand(commands, 2, BarFatoraShra, False)
                AddAllowedWorkspaceCommand(commands, 4, BarFatoraReturnShra, False)
                AddAllowedWorkspaceCommand(commands, 13, BarFatoraTempShra, False)
                ' Code 18 is the only command in this file added with True as the last argument.
                AddAllowedWorkspaceCommand(commands, 18, BarFatoraGarmetraShraNo, True)

                Dim [module] As New FrmWorkspaceSales()
                [module].InvoiceProfile = VelratoWorkspaceInvoiceProfile.CreatePurchases()
                [module].ModuleDefinition = definition
                [module].WorkspaceRibbonCommands = commands
                [module].CanViewAmounts = VelratoSalesWorkspaceDataService.CanCurrentUserViewAmounts()
                ' Permission, caption and image for the report all come from the BarFatoraHaraka
                ' ribbon button, so the workspace report entry mirrors that button.
                [module].CanOpenReport = CanUseWorkspaceRibbonButton(BarFatoraHaraka)
                [module].ReportSvgImage = BarFatoraHaraka.ImageOptions.SvgImage
                [module].ReportCaption = BarFatoraHaraka.Caption
                AddHandler [module].FatoraRequested, AddressOf FrmWorkspaceFatoraDocumentRequested
                AddHandler [module].ReportRequested, AddressOf FrmWorkspacePurchases_ReportRequested
                AddHandler [module].CommandRequested, AddressOf FrmWorkspaceCommandRequested
                ConfigureWorkspaceShortcutMenu([module], [module].ribbonSalesCommands, [module].ModuleDefinition,
                                               New Integer() {2, 4, 13, 18})
                Return [module]
            End Function)
    End Sub

    Private Sub OpenFatoraModuleWithoutRibbonFatora(definition As VelratoWorkspaceModuleDefinition)
        OpenPrimaryWorkspaceForm(definition.Key,
            Function()
                Dim commands As New List(Of SilaWorkspaceRibbonCommand)()

                AddAllowedWorkspaceCommand(commands, 10, BarFatoraStore, False)
                AddAllowedWorkspaceCommand(commands, 6, BarFatoraFirst, False)

                Dim [module] As New FrmWorkspaceSales()
                ' Same FrmWorkspaceSales form as above, but with the stock-documents invoice
                ' profile and only codes 10 and 6.
                [module].InvoiceProfile = VelratoWorkspaceInvoiceProfile.CreateStockDocuments()
                [module].ModuleDefinition = definition
                [module].WorkspaceRibbonCommands = commands
                [module].CanViewAmounts = VelratoSalesWorkspaceDataService.CanCurrentUserViewAmounts()
                ' Report access is fixed off here and no ReportRequested handler is attached, so
                ' the two stay consistent.
                [module].CanOpenReport = False

                AddHandler [module].FatoraRequested, AddressOf FrmWorkspaceFatoraDocumentRequested
                AddHandler [module].CommandRequested, AddressOf FrmWorkspaceCommandRequested

                ConfigureWorkspaceShortcutMenu([module], [module].ribbonSalesCommands, [module].ModuleDefinition,
                                               New Integer() {10, 6})
                Return [module]
            End Function)
    End Sub

    Private Sub OpenInventoryModule(definition As VelratoWorkspaceModuleDefinition)
        OpenPrimaryWorkspaceForm(definition.Key,
            Function()
                Dim commands As New List(Of SilaWorkspaceRibbonCommand)()

                AddAllowedWorkspaceCommand(commands, 15, BarFatoraSarf, False)
                AddAllowedWorkspaceCommand(commands, 16, BarFatoraEstelam, False)
                AddAllowedWorkspaceCommand(commands, 7, BarItemJard, False)
                AddAllowedWorkspaceCommand(commands, 24, BarItemJardMemo, False)

                Dim [module] As New FrmWorkspaceInventory()
                [module].ModuleDefinition = definition
                [module].WorkspaceRibbonCommands = commands
                [module].CanViewAmounts = SilaInventoryWorkspaceDataService.CanCurrentUserViewAmounts()
                ' The inventory form raises DocumentRequested rather than FatoraRequested, but it
                ' is routed to the same FrmMain handler as the sales forms.
                AddHandler [module].DocumentRequested, AddressOf FrmWorkspaceFatoraDocumentRequested
                AddHandler [module].CommandRequested, AddressOf FrmWorkspaceCommandRequested
                AddHandler [module].ReportRequested, AddressOf FrmWorkspaceInventory_ReportRequested

                ConfigureWorkspaceShortcutMenu([module], [module].ribbonInventory, [module].ModuleDefinition,
                                               New Integer() {15, 16, 7, 24})
                Return [module]
            End Function)
    End Sub

    Private Sub OpenManufacturingModule(definition As VelratoWorkspaceModuleDefinition)
        OpenPrimaryWorkspaceForm(definition.Key,
            Function()
                Dim commands As New List(Of SilaWorkspaceRibbonCommand)()

                AddAllowedWorkspaceCommand(commands, 14, BarFatoraEntaj, False)

                Dim [module] As New FrmWorkspaceManufacturing()
                [module].ModuleDefinition = definition
                [module].WorkspaceRibbonCommands = commands
                ' Amount visibility here comes from the sales data service's check, not from the
                ' inventory one used by OpenInventoryModule.
                [module].CanViewAmounts = VelratoSalesWorkspaceDataService.CanCurrentUserViewAmounts()
                AddHandler [module].DocumentRequested, AddressOf FrmWorkspaceFatoraDocumentRequested
                AddHandler [module].CommandRequested, AddressOf FrmWorkspaceCommandRequested

                ConfigureWorkspaceShortcutMenu([module], [module].ribbonManufacturing, [module].ModuleDefinition,
                                               New Integer() {14})
                Return [module]
            End Function)
    End Sub

    Private Sub OpenAccountingModule(definition As VelratoWorkspaceModuleDefinition)
        OpenPrimaryWorkspaceForm(definition.Key,
            Function()
                ' No WorkspaceRibbonCommands list is built for accounting; journal and report
                ' access are set from the BarQaidMaly and BarQaidHaraka buttons instead.
                Dim [module] As New FrmWorkspaceAccounting()
                [module].ModuleDefinition = definition
                [module].JournalCaption = BarQaidMaly.Caption
                [module].JournalSvgImage = BarQaidMaly.ImageOptions.SvgImage
                [module].ReportCaption = BarQaidHaraka.Caption
                [module].ReportSvgImage = BarQaidHaraka.ImageOptions.SvgImage
                [module].CanOpenJournals = CanUseWorkspaceRibbonButton(BarQaidMaly)
                [module].CanOpenReport = CanUseWorkspaceRibbonButton(BarQaidHaraka)
                [module].CanViewAmounts = VelratoJournalsWorkspaceDataService.CanCurrentUserViewAmounts()
                AddHandler [module].JournalRequested, AddressOf FrmWorkspaceAccounting_JournalRequested
                AddHandler [module].ReportRequested, AddressOf FrmWorkspaceAccounting_ReportRequested
                AddHandler [module].CommandRequested, AddressOf FrmWorkspaceCommandRequested

                ' The shortcut menu still receives code 11 even though no command list is assigned
                ' to this form.
                ConfigureWorkspaceShortcutMenu([module], [module].ribbonAccountingCommands, [module].ModuleDefinition,
                                               New Integer() {11})
                Return [module]
            End Function)
    End Sub

    Private Sub OpenReceiptsModule(definition As VelratoWorkspaceModuleDefinition,
                                   receiptProfile As VelratoWorkspaceReceiptProfile)
        OpenPrimaryWorkspaceForm(definition.Key,
            Function()
                ' The command list is driven by the profile, so its order follows
                ' receiptProfile.DocumentTypes, then 25, then 11, then 1011.
                Dim commands As New List(Of SilaWorkspaceRibbonCommand)()
                For Each documentType In receiptProfile.DocumentTypes
                    Select Case documentType
                        ' Types 10 and 11 add no command in this loop; code 11 is added only
                        ' through IncludeCashSettlement below, and any type not listed is likewise
                        ' skipped.
                        Case 10, 11
                        Case 8
                            AddAllowedWorkspaceCommand(commands, 8, BarEsalQabd, False)
                        Case 9
                            AddAllowedWorkspaceCommand(commands, 9, BarEsalSarf, False)
                        Case 12
                            AddAllowedWorkspaceCommand(commands, 12, BarEsalTahweel, False)
                        Case 19
                            AddAllowedWorkspaceCommand(commands, 19, BarCurrencyEsalShra, False)
                        Case 20
                            AddAllowedWorkspaceCommand(commands, 20, BarCurrencyEsalPay, False)
                        Case Else
                    End Select
                Next
                ' VoucherDocumentTypes may be Nothing, and Array.IndexOf throws on a null array,
                ' so the Nothing test must run first, which AndAlso ensures.
                If receiptProfile.VoucherDocumentTypes IsNot Nothing AndAlso
                   Array.IndexOf(receiptProfile.VoucherDocumentTypes, 25) >= 0 Then
                    AddAllowedWorkspaceCommand(commands, 25, BarFinancialTxn, False)
                End If
                If receiptProfile.IncludeCashSettlement Then
                    AddAllowedWorkspaceCommand(commands, 11, BarQaidTaswya, False)
                End If
                ' 1011 is used as the command code for card settlement alongside
                ' BarQaidTaswyaCard.
                If receiptProfile.IncludeCardSettlement Then AddAllowedWorkspaceCommand(commands, 1011, BarQaidTaswyaCard, False)

                Dim [module] As New FrmWorkspaceReceipts()
                [module].ReceiptProfile = receiptProfile
                [module].ModuleDefinition = definition
                [module].WorkspaceRibbonCommands = commands
                [module].ModuleType = receiptProfile.ModuleType
                [module].CanViewAmounts = TelvaBex.VelratoReceiptsWorkspaceDataService.CanCurrentUserViewAmounts()
                [module].CanOpenReport = CanUseWorkspaceRibbonButton(BarEsalHaraka)
                [module].ReportSvgImage = BarEsalHaraka.ImageOptions.SvgImage
                ' Unlike the other modules, the report caption comes from the receipt profile,
                ' while the image still comes from BarEsalHaraka.
                [module].ReportCaption = receiptProfile.ReportCaption

                AddHandler [module].EsalRequested, AddressOf FrmWorkspaceReceipt_EsalRequested
                AddHandler [module].TaswyaRequested, AddressOf FrmSearchEsal_WorkspaceTaswyaRequested
                AddHandler [module].ReportRequested, AddressOf FrmWorkspaceReceipt_ReportRequested
                AddHandler [module].CommandRequested, AddressOf FrmWorkspaceCommandRequested

                ' The shortcut menu gets the raw DocumentTypes, so it can include 10 and 11 and
                ' omit 25 and 1011 even where the command list differs.
                ConfigureWorkspaceShortcutMenu([module], [module].ribbonReceiptCommands, [module].ModuleDefinition,
                                               receiptProfile.DocumentTypes)
                Return [module]
            End Function)
    End Sub


#Region "فورين"

    Private Sub OpenForeignCurrencyModule(definition As VelratoWorkspaceModuleDefinition)
        OpenPrimaryWorkspaceForm(definition.Key,
            Function()
                Dim [module] As New FrmWorkspaceForeignCurrency()
                [module].ModuleDefinition = definition
                ' Amount visibility reuses the receipts data service check, and EsalRequested
                ' below shares the receipt handler.
                [module].CanViewAmounts = TelvaBex.VelratoReceiptsWorkspaceDataService.CanCurrentUserViewAmounts()
                AddHandler [module].EsalRequested, AddressOf FrmWorkspaceReceipt_EsalRequested
                AddHandler [module].CommandRequested, AddressOf FrmWorkspaceCommandRequested

                ' This form exposes its ribbon through workspaceRibbonSurface, so the shortcut
                ' menu is bound to that inner ribbon control with codes 19 and 20.
                ConfigureWorkspaceShortcutMenu([module], [module].workspaceRibbonSurface.WorkspaceRibbonControl,
                                               [module].ModuleDefinition,
                                               New Integer() {19, 20})
                Return [module]
            End Function)
    End Sub


#End Region

#Region "الاصول والمشاريع"

    Private Sub OpenFixedAssetsModule(definition As VelratoWorkspaceModuleDefinition)
        OpenPrimaryWorkspaceForm(definition.Key,
            Function()
                ' Fixed assets, projects and branches set no amount permission and register no
                ' shortcut menu; they only forward CommandRequested and their own DetailRequested.
                Dim [module] As New FrmWorkspaceFixedAssets()
                [module].ModuleDefinition = definition
                AddHandler [module].CommandRequested, AddressOf FrmWorkspaceCommandRequested
                AddHandler [module].DetailRequested, AddressOf FrmWorkspaceFixedAssets_DetailRequested
                Return [module]
            End Function)
    End Sub

    Private Sub OpenProjectsModule(definition As VelratoWorkspaceModuleDefinition)
        OpenPrimaryWorkspaceForm(definition.Key,
            Function()
                Dim [module] As New FrmWorkspaceProjects()
                [module].ModuleDefinition = definition
                AddHandler [module].CommandRequested, AddressOf FrmWorkspaceCommandRequested
                AddHandler [module].DetailRequested, AddressOf FrmWorkspaceProjects_DetailRequested
                Return [module]
            End Function)
    End Sub


#End Region

#Region "الفروع"

    Private Sub OpenBranchesModule(definition As VelratoWorkspaceModuleDefinition)
        OpenPrimaryWorkspaceForm(definition.Key,
            Function()
                Dim [module] As New FrmWorkspaceBranches()
                [module].ModuleDefinition = definition
                AddHandler [module].CommandRequested, AddressOf FrmWorkspaceCommandRequested
                AddHandler [module].DetailRequested, AddressOf FrmWorkspaceBranches_DetailRequested
                Return [module]
            End Function)
    End Sub

#End Region

End Class

''' <summary>
''' Memory-only UI identity. User/UserCaption/UserDt/UserDr plus ProgDt/ProgDr live in the
''' current asynchronous flow once a scope is begun, so one scoped flow cannot overwrite another.
''' </summary>
Public NotInheritable Class SilaExecutionUserContext
    ''' <summary>
    ''' Shared fallback returned by Current whenever the running flow has no scope, so all unscoped
    ''' code reads and writes this one instance.
    ''' </summary>
    Private Shared ReadOnly Gui As New SilaExecutionUserContext()
    ''' <summary>
    ''' AsyncLocal values flow into async calls and tasks started after they are set, and a change
    ''' made inside a child flow does not reach the parent.
    ''' </summary>
    Private Shared ReadOnly [Local] As New System.Threading.AsyncLocal(Of SilaExecutionUserContext)()

    Public User As String = ""
    Public UserCaption As String = ""
    Public UserDt As New DataTable()
    Public UserDr As DataRow
    Public ProgDt As New DataTable()
    Public ProgDr As DataRow

    Public IsCompanyServiceScope As Boolean

    Public Shared ReadOnly Property Current As SilaExecutionUserContext
        Get
            ' Outside any scope, Local.Value is Nothing, so the shared Gui instance is returned.
            Return If([Local].Value, Gui)
        End Get
    End Property

    ''' <summary>
    ''' Installs a fresh context with empty User, new tables and branch 0 for the current flow.
    ''' Disposing the returned object restores whatever was there before, including Nothing, so
    ''' nested scopes must be disposed in reverse order of creation.
    ''' </summary>
    Public Shared Function BeginIsolatedScope() As IDisposable
        Dim previous = [Local].Value
        [Local].Value = New SilaExecutionUserContext()
        Return New Scope(previous)
    End Function

    ''' <summary>
    ''' Same as BeginIsolatedScope, except the new context has IsCompanyServiceScope set to True.
    ''' </summary>
    Public Shared Function BeginCompanyServiceScope() As IDisposable
        Dim previous = [Local].Value
        [Local].Value = New SilaExecutionUserContext() With {.IsCompanyServiceScope = True}
        Return New Scope(previous)
    End Function

    Private NotInheritable Class Scope
        Implements IDisposable

        Private ReadOnly previous As SilaExecutionUserContext

        Public Sub New(ByVal value As SilaExecutionUserContext)
            Me.previous = value
        End Sub

        ''' <summary>
        ''' Dispose should run on the same async flow that began the scope; setting Local.Value from
        ''' another flow would not reset this one. Calling it twice writes the same previous value
        ''' again.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            [Local].Value = Me.previous
        End Sub
    End Class

    ''' <summary>
    ''' Branch fields are per context too, so a new scope starts with ID 0 and an empty name.
    ''' </summary>
    Public CurrentBranchID As Long
    Public CurrentBranchName As String = ""
End Class

''' <summary>
''' Startup policy for one resident re-launch of the same binary. The flag is
''' honored only when the executable is the main server.
''' </summary>
Public NotInheritable Class SilaResidentStartupPolicy
    Public Const StartupFlag As String = "--main-server-startup"

    ''' <summary>
    ''' _pending means a relaunch is still wanted, and _inFlight blocks a second concurrent attempt.
    ''' _attempts counts TryBegin successes and is never reset, and _dueUtc is the earliest time of
    ''' the next attempt.
    ''' </summary>
    Private _pending As Boolean
    Private _inFlight As Boolean
    Private _attempts As Integer
    Private _dueUtc As DateTime

    Public Sub New(ByVal isMain As Boolean, ByVal automaticInvocation As Boolean, ByVal nowUtc As DateTime)
        ' Only an automatic invocation of the main server schedules a relaunch, and the first
        ' attempt is due 60 seconds after construction.
        Me._pending = isMain AndAlso automaticInvocation
        Me._dueUtc = nowUtc.AddSeconds(60)
    End Sub

    Public ReadOnly Property Pending As Boolean
        Get
            Return Me._pending
        End Get
    End Property

    Public Function TryBegin(ByVal nowUtc As DateTime) As Boolean
        ' Returns False while not pending, while an attempt is still in flight, or before the due
        ' time; a True result obliges the caller to end the attempt with Retry or Cancel.
        If Not Me._pending OrElse Me._inFlight OrElse nowUtc < Me._dueUtc Then Return False
        Me._inFlight = True
        Me._attempts += 1
        Return True
    End Function

    ''' <summary>
    ''' Ends a failed attempt. With 1 to 4 attempts so far, the delay is 5·2^(attempts−1) seconds:
    ''' 5, 10, 20, then 40. The fifth failure cancels instead. Calling it when no longer pending
    ''' changes nothing.
    ''' </summary>
    Public Sub Retry(ByVal nowUtc As DateTime)
        If Not Me._pending Then Return
        Me._inFlight = False
        If Me._attempts >= 5 Then
            Me.Cancel()
        Else
            Me._dueUtc = nowUtc.AddSeconds(
                Math.Min(60.0R, 5.0R * Math.Pow(2.0R, Me._attempts - 1)))
        End If
    End Sub

    ''' <summary>
    ''' After Cancel, TryBegin always returns False, since nothing sets _pending back to True.
    ''' </summary>
    Public Sub Cancel()
        Me._pending = False
        Me._inFlight = False
    End Sub

    ''' <summary>
    ''' One compact command line: a single quoted path plus the separate option token.
    ''' </summary>
    Public Shared Function StartupCommand(ByVal executablePath As String) As String
        ' The path is wrapped in double quotes, so an embedded quote would end the quoted token
        ' early and split the command line; blank paths are rejected as well.
        If String.IsNullOrWhiteSpace(executablePath) OrElse executablePath.Contains("""") Then
            Throw New ArgumentException("Invalid executable path")
        End If
        ' For example, app.exe gives "app.exe" --main-server-startup, with the quoted path and the
        ' flag as two separate tokens.
        Return """" & executablePath & """ " & StartupFlag
    End Function

    ''' <summary>
    ''' Returns the saved company key only when exactly one row's trimmed databasename equals it,
    ''' ignoring case; every other case returns an empty string. The value returned is the table's
    ''' spelling, not savedKey's.
    ''' </summary>
    Public Shared Function ResolveDefault(ByVal companies As DataTable, ByVal savedKey As String) As String
        If companies Is Nothing OrElse Not companies.Columns.Contains("databasename") Then Return ""

        Dim defaultKey As String = ""
        Dim matchedCount As Integer
        For Each row As DataRow In companies.Rows
            ' Convert.ToString turns a DBNull cell into an empty string, so null and blank names
            ' are skipped on the next line.
            Dim key = Convert.ToString(row("databasename")).Trim()
            If key.Length = 0 Then Continue For
            ' A blank savedKey returns "" as soon as any row has a name, so no default is ever
            ' chosen without a saved key.
            If String.IsNullOrWhiteSpace(savedKey) Then Return ""
            If String.Equals(key, savedKey, StringComparison.OrdinalIgnoreCase) Then
                defaultKey = key
                matchedCount += 1
            End If
        Next

        ' For example, rows "db1" and " DB1 " with saved key "db1" both match, so the count is 2
        ' and no default is returned.
        If matchedCount <> 1 Then Return ""

        Dim candidateCount As Integer
        ' A second pass recounts the rows equal to the chosen key with the same trimming and
        ' case-insensitive comparison, and the result is used only when that count is also one.
        For Each row As DataRow In companies.Rows
            If String.Equals(Convert.ToString(row("databasename")).Trim(), defaultKey,
                             StringComparison.OrdinalIgnoreCase) Then
                candidateCount += 1
            End If
        Next

        Return If(candidateCount = 1, defaultKey, "")
    End Function
End Class

''' <summary>
''' Own request drain used only by resident company switching in the main process.
''' It prevents SqlConnection.ClearAllPools from tearing down a control connection
''' or reader borrowed by an active request that uses a different company datasource.
''' </summary>
Public NotInheritable Class SilaCompanyRequestGate
    Private ReadOnly sync As New Object()
    ''' <summary>
    ''' generation increases on every Resume, and callers hold it as a token. accepting is False
    ''' until the first Resume and again after PauseAsync. active counts outstanding leases, and
    ''' drained is the shared completion that PauseAsync waiters await.
    ''' </summary>
    Private generation As Integer
    Private accepting As Boolean
    Private active As Integer
    Private drained As TaskCompletionSource(Of Boolean)

    Public Function [Resume]() As Integer
        SyncLock sync
            ' Resume must follow a completed PauseAsync; if any lease is still outstanding, it
            ' throws rather than reopening the gate.
            If Me.active <> 0 Then Throw New InvalidOperationException("Company requests must drain before switching.")
            Me.generation += 1
            Me.accepting = True
            ' The returned value is the token that TryEnter expects, so tokens taken before a
            ' switch stop working after it.
            Return Me.generation
        End SyncLock
    End Function

    Public ReadOnly Property CurrentGeneration As Integer
        Get
            SyncLock Me.sync
                Return Me.generation
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing while the gate is paused or when the token is stale. For example, a request
    ''' holding token 3 is refused once a pause and resume have moved generation to 4. Otherwise it
    ''' returns a lease that must be disposed to release the slot.
    ''' </summary>
    Public Function TryEnter(ByVal expectedGeneration As Integer) As IDisposable
        SyncLock Me.sync
            If Not Me.accepting OrElse Me.generation <> expectedGeneration Then Return Nothing
            Me.active += 1
            Return New Lease(Me)
        End SyncLock
    End Function

    Public Function PauseAsync() As Task
        SyncLock sync
            Me.accepting = False
            ' New entries stop first, so once active reaches zero it cannot rise again until
            ' Resume.
            If Me.active = 0 Then Return Task.FromResult(True)
            ' The completion is created lazily and shared, so repeated PauseAsync calls during one
            ' drain all await the same task. RunContinuationsAsynchronously keeps waiters from
            ' running inline on the thread that disposes the last lease.
            If Me.drained Is Nothing Then Me.drained = New TaskCompletionSource(Of Boolean)(TaskCreationOptions.RunContinuationsAsynchronously)
            Return Me.drained.Task
        End SyncLock
    End Function

    Private Sub Leave()
        Dim completion As TaskCompletionSource(Of Boolean) = Nothing
        SyncLock sync
            Me.active -= 1
            ' Only the lease that brings the count to zero takes the completion and clears it, so
            ' a later pause gets a fresh one.
            If Me.active = 0 Then
                completion = Me.drained
                Me.drained = Nothing
            End If
        End SyncLock
        ' The task is completed after the lock is released; when no pause is waiting, completion
        ' is Nothing and nothing happens.
        If Not completion Is Nothing Then completion.TrySetResult(True)
    End Sub

    Private NotInheritable Class Lease
        Implements IDisposable

        Private owner As SilaCompanyRequestGate

        Public Sub New(ByVal value As SilaCompanyRequestGate)
            Me.owner = value
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Exchange clears owner atomically, so a second or concurrent Dispose finds Nothing
            ' and cannot decrement active twice.
            Dim source = System.Threading.Interlocked.Exchange(Of SilaCompanyRequestGate)(Me.owner, Nothing)
            If Not source Is Nothing Then source.Leave()
        End Sub
    End Class
End Class
