' Runs the periodic reminder round and builds the workspace module catalog for the main form.
' ReminderRound syncs reminders at most once every 300 seconds per connection string, guarded
' across sessions by a SQL Server application lock, then claims due items for the toast.
' ShowReminders queues them, and the toast's OpenRequested event comes back to
' ReminderOpenRequested, which opens the matching document form. ApplyNewModuleSecurity fills the
' shared WorkspaceModules dictionary from the authorized catalog, and the lookup, snapshot and
' execute methods all read from it. Home utility buttons are mapped to ribbon bar items so that
' permissions and clicks reuse the ribbon's own checks and handlers.
Imports System.Data.SqlClient
Imports System.Globalization
Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Works only from its arguments and shared state, in a fixed order: settings, optional sync,
    ''' store orders, due items, and then the delay until the next round.
    ''' </summary>
    Private Shared Function ReminderRound(cs As String, userNo As Long, computer As String) As ReminderRoundResult
        Dim round As New ReminderRoundResult
        Dim settings As VelratoReminderSettingsSnapshot = SilaReminderService.LoadSettings(cs)
        ' Returning early gives a result with nothing delivered, Remaining at zero and the default
        ' Sound and NextSeconds.
        If Not settings.SchemaReady Then Return round
        round.Sound = settings.Sound
        Dim useCentralService As Boolean = False
        Try
            ' If the check for the central service fails, the round falls back to syncing in this
            ' client, so reminders still get synced.
            useCentralService = VelratoServiceJobClient.ShouldUseService(cs, "reminders.sync")
        Catch
            useCentralService = False
        End Try
        If Not useCentralService Then
            Dim canSync As Boolean = False
            ' The timestamp is written before the sync runs, so a failed sync also waits out the
            ' interval. A sync at 0 s makes a call at 299 s skip and a call at 300 s proceed.
            SyncLock ReminderSyncGate
                Dim lastSyncUtc As DateTime
                If Not ReminderSyncLastUtc.TryGetValue(cs, lastSyncUtc) OrElse (DateTime.UtcNow - lastSyncUtc).TotalSeconds >= 300 Then
                    ReminderSyncLastUtc(cs) = DateTime.UtcNow
                    canSync = True
                End If
            End SyncLock
            If canSync Then
                Try
                    Using connection As New SqlConnection(cs)
                        connection.Open()
                        ' The application lock only lets one session on the same database sync at
                        ' a time. It uses a zero timeout, so a busy lock skips this round's sync
                        ' instead of blocking.
                        If ReminderSyncGateAcquired(connection) Then
                            Try
                                SilaReminderService.SyncFromSources(cs, userNo, settings)
                            Finally
                                ' Release runs on the same open connection because the lock is
                                ' owned by the session that took it.
                                ReminderSyncGateRelease(connection)
                            End Try
                        End If
                    End Using
                Catch ex As Exception
                    ' A sync failure is only traced, so the round still goes on to deliver the
                    ' items already due.
                    Trace.WriteLine("Reminder sync failed: " & ex.GetType().Name & ": " & ex.Message)
                End Try
            End If
        End If
        ' Store-order notifications are not held back by the 300-second gate and sync on every
        ' round when the user can receive them.
        round.StoreOrdersActive = SilaStoreOrderNotifications.CanReceive(cs, userNo)
        If round.StoreOrdersActive Then SilaStoreOrderNotifications.Sync(cs, userNo)
        Dim due = SilaReminderService.LoadDue(cs, userNo, 55)
        For Each item In due
            ' At most five items are delivered. Items past the cap are counted but not claimed, so
            ' they stay open for a later round. With 8 due and all claimable, 5 are delivered and
            ' Remaining is 3. An item whose Claim returns false is neither delivered nor counted.
            If round.Delivered.Count >= 5 Then
                round.Remaining += 1
            ElseIf SilaReminderService.Claim(cs, item, computer) Then
                Try
                    round.Delivered.Add(SilaReminderService.ReadPersonalItem(cs, item.ReminderID))
                Catch
                    ' A claimed reminder that cannot be read back is counted in the summary row,
                    ' which points the user to the alerts centre.
                    round.Remaining += 1
                End Try
            End If
        Next
        ' The next delay is read after claiming, so items claimed in this round no longer count
        ' toward it.
        round.NextSeconds = SilaReminderService.SecondsUntilNext(cs, userNo)
        Return round
    End Function

    Private Sub ShowReminders(cs As String, round As ReminderRoundResult)
        ' The handler is attached only when a new toast is created, so a reused toast does not get
        ' duplicate OpenRequested subscriptions.
        If _reminderToast Is Nothing OrElse _reminderToast.IsDisposed Then
            _reminderToast = New FrmSilaReminderToast
            AddHandler _reminderToast.OpenRequested, AddressOf ReminderOpenRequested
        End If
        _reminderToast.ConnectionString = cs
        Dim rows As New List(Of VelratoReminderItem)(round.Delivered)
        If round.Remaining > 0 Then
            ' The summary row has ReminderID 0 and ActionType "center". ReminderOpenRequested then
            ' skips the context and MarkRead steps and sends it to the alerts centre through Case
            ' Else.
            rows.Add(New VelratoReminderItem With {.ReminderID = 0, .SourceKind = "", .EventAt = DateTime.Now, .Title = "و" & round.Remaining.ToString(CultureInfo.InvariantCulture) & " تذكيرات أخرى", .AlertText = "تجدها في مركز التنبيهات.", .ActionType = "center"})
        End If
        If round.Sound Then
            Try
                ' Failure to play the sound is ignored so that the toast is still shown.
                Media.SystemSounds.Asterisk.Play()
            Catch
            End Try
        End If
        _reminderToast.Enqueue(Me, rows)
        RefreshSystemAlertsBadgeAsync()
    End Sub

    ''' <summary>
    ''' Opens the form for a clicked reminder. Reminders whose context is no longer current are
    ''' dropped silently, and any error ends in the error dialog.
    ''' </summary>
    Private Sub ReminderOpenRequested(item As VelratoReminderItem)
        If item Is Nothing OrElse IsDisposed Then Return
        Try
            If item.ReminderID > 0 AndAlso Not SilaReminderService.IsCurrentContext(ReminderConnectionString(), item.ContextKey) Then Return
            ' "mfgreview" is compared case-sensitively before the lowercased Select. Its
            ' ReminderID is used as the manufacturing task id, and it returns without MarkRead.
            If item.ActionType = "mfgreview" Then
                Dim task = SilaManufacturingReviewService.ReadTask(ReminderConnectionString(), item.ReminderID, False)
                Dim form As New FrmFatora With {.DocumentType_Sheet = task.SheetID, .SelectedFatoraID = task.FatoraID, .MinimizeBox = False}
                ShowWorkspaceAwareForm(form, Me)
                Return
            End If
            If item.ReminderID > 0 Then
                If Not SilaReminderService.IsCurrentContext(ReminderConnectionString(), item.ContextKey) Then Return
                Dim refreshedOpen As VelratoReminderItem = item
                ' The item is re-read so the form opens with current data. A changed
                ' OccurrenceToken throws DBConcurrencyException, which the Catch below shows to
                ' the user.
                item = SilaReminderService.ReadPersonalItem(ReminderConnectionString(), item.ReminderID)
                If item.OccurrenceToken <> refreshedOpen.OccurrenceToken Then Throw New DBConcurrencyException("تغير التذكير؛ أعد فتحه من المركز.")
            End If
            Dim sheet As Long = item.SheetID
            Dim sourceID As Long = item.SourceID
            Dim markAfterOpen As Boolean = False
            ' Appending "" turns a Nothing ActionType into an empty string, so ToLowerInvariant
            ' cannot throw and the case falls to Else.
            Select Case (item.ActionType & "").ToLowerInvariant()
                Case "storeorder"
                    ' Store orders return before the MarkRead step. Their own notice handling
                    ' refreshes the badge.
                    RestoreResidentWindows()
                    SilaStoreOrderNotifications.OpenNotice(Me, item)
                    RefreshSystemAlertsBadgeAsync()
                    Return
                Case "operation"
                    Dim operationForm As New FrmOperationSchedule With {.ReminderTarget = item, .MinimizeBox = False}
                    ShowWorkspaceAwareForm(operationForm, Me)
                Case "invoice"
                    Dim fatora As New FrmFatora With {.DocumentType_Sheet = sheet, .SelectedFatoraID = sourceID, .MinimizeBox = False}
                    ' Only invoice, receipt and workorder are marked read here. Operation, journal
                    ' and financialtxn pass the item as ReminderTarget to their form instead.
                    ShowWorkspaceAwareForm(fatora, Me) : markAfterOpen = True
                Case "receipt"
                    Dim esal As New FrmEsal With {.DocumentType_Sheet = sheet, .SelectedEsalID = sourceID, .MinimizeBox = False}
                    ShowWorkspaceAwareForm(esal, Me) : markAfterOpen = True
                Case "journal"
                    Dim qaid As New FrmQaidMaly With {.DocumentType_Sheet = sheet, .SelectedQaidID = sourceID, .ReminderTarget = item, .MinimizeBox = False}
                    ShowWorkspaceAwareForm(qaid, Me) : markAfterOpen = False
                Case "financialtxn"
                    Dim fm As New FrmFinancialVoucher With {.DocumentType_Sheet = sheet, .SelectedFinancialTxnID = sourceID, .ReminderTarget = item, .MinimizeBox = False}
                    ShowWorkspaceAwareForm(fm, Me) : markAfterOpen = False
                Case "workorder"
                    Dim wo As New FrmGarmetraAmal With {.SelectedGarmetraAmal = sourceID}
                    ShowWorkspaceAwareForm(wo, Me) : markAfterOpen = True
                Case Else
                    ShowSystemAlertsCenter("Notification")
            End Select
            ' The ReminderID check keeps the summary row and other id-0 items out of MarkRead.
            If markAfterOpen AndAlso item.ReminderID > 0 Then SilaReminderService.MarkRead(ReminderConnectionString(), item)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmMain.ReminderOpenRequested", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub ReminderMainClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The runtime is stopped before the toast and timer are disposed and cleared, so no round
        ' is left using them.
        StopReminderRuntime()
        If _reminderToast IsNot Nothing Then _reminderToast.Dispose() : _reminderToast = Nothing
        If _reminderTimer IsNot Nothing Then _reminderTimer.Dispose() : _reminderTimer = Nothing
    End Sub

    Private Shared Function ReminderSyncGateAcquired(connection As SqlConnection) As Boolean
        ' sp_getapplock returns 0 or 1 when granted and a negative code otherwise, so any value of
        ' 0 or more counts as acquired.
        Using command As New SqlCommand("DECLARE @r int; EXEC @r=sp_getapplock @Resource=N'Sila.Reminders.Sync', @LockMode='Exclusive', @LockOwner='Session', @LockTimeout=0; SELECT @r;", connection)
            Dim result As Object = command.ExecuteScalar()
            Return result IsNot Nothing AndAlso Not IsDBNull(result) AndAlso CInt(result) >= 0
        End Using
    End Function

    Private Shared Sub ReminderSyncGateRelease(connection As SqlConnection)
        Try
            ' Release errors are swallowed so that they do not replace the result or exception of
            ' the sync in the caller's Finally.
            Using command As New SqlCommand("EXEC sp_releaseapplock @Resource=N'Sila.Reminders.Sync', @Owner='Session'", connection)
                command.ExecuteNonQuery()
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Builds the catalog only for the permission layout, on an instance that was never shown. The
    ''' flag is reset in Finally even if the build throws. Every command is disabled, so
    ''' ExecuteWorkspaceCatalogCommand rejects any of them.
    ''' </summary>
    Friend Function GetWorkspacePermissionLayout() As List(Of VelratoWorkspaceModuleDefinition)
        If IsHandleCreated OrElse Application.OpenForms.Cast(Of Form)().Contains(Me) Then Throw New InvalidOperationException("Permission layout requires a detached FrmMain.")
        _permissionLayoutOnly = True
        Try
            Dim modules = BuildWorkspaceRibbonCatalog()
            For Each group In modules.SelectMany(Function(moduleDefinition) moduleDefinition.Groups)
                For Each command As VelratoWorkspaceCommandDefinition In group.Commands
                    command.Enabled = False
                Next
            Next
            Return modules
        Finally
            _permissionLayoutOnly = False
        End Try
    End Function

    Friend Function GetWorkspaceCatalogModule(moduleKey As String) As VelratoWorkspaceModuleDefinition
        If String.IsNullOrWhiteSpace(moduleKey) Then Return Nothing
        ' "Tools" is treated as another name for the "Settings" module.
        If String.Equals(moduleKey, "Tools", StringComparison.OrdinalIgnoreCase) Then moduleKey = "Settings"
        Dim definition As VelratoWorkspaceModuleDefinition = Nothing
        ' WorkspaceModules stays empty until ApplyNewModuleSecurity has run, so lookups before
        ' then return Nothing.
        If WorkspaceModules.TryGetValue(moduleKey, definition) Then Return definition
        Return Nothing
    End Function

    Friend Function GetAuthorizedWorkspaceModulesSnapshot() As List(Of VelratoWorkspaceModuleDefinition)
        ' Uses the same authorization filter as the build, then sorts by DisplayOrder and breaks
        ' ties by Caption, ignoring case under the current culture.
        Return WorkspaceModules.Values.
            Where(Function(definition) definition IsNot Nothing AndAlso definition.HasCommands AndAlso
                definition.Authorization IsNot Nothing AndAlso definition.Authorization.ModuleAllowed).
            OrderBy(Function(definition) definition.DisplayOrder).
            ThenBy(Function(definition) definition.Caption, StringComparer.CurrentCultureIgnoreCase).
            ToList()
    End Function

    Friend Function FindWorkspaceModuleForCommand(command As VelratoWorkspaceCommandDefinition) As VelratoWorkspaceModuleDefinition
        If command Is Nothing Then Return Nothing
        ' Matching uses reference identity, so only the exact command instance from the catalog is
        ' found. An equal copy returns Nothing.
        Return WorkspaceModules.Values.
            FirstOrDefault(Function(definition) definition IsNot Nothing AndAlso
                definition.Groups IsNot Nothing AndAlso
                definition.Groups.Any(Function(group)
                                          Return group IsNot Nothing AndAlso group.Commands IsNot Nothing AndAlso
                                              group.Commands.Any(Function(item) ReferenceEquals(item, command))
                                      End Function))
    End Function

    Friend Function GetWorkspaceCatalogAuditIssues() As String()
        ' A copy is returned so callers cannot change the stored audit arrays.
        Return CType(_workspaceCatalogAuditIssues.Clone(), String())
    End Function

    Friend Function GetWorkspaceCatalogAuditResult() As VelratoWorkspaceRibbonProjectionAuditResult
        Return New VelratoWorkspaceRibbonProjectionAuditResult With {
            .MissingCommands = CType(_workspaceCatalogAuditResult.MissingCommands.Clone(), String()),
            .DuplicateCommands = CType(_workspaceCatalogAuditResult.DuplicateCommands.Clone(), String()),
            .DuplicateModuleKeys = CType(_workspaceCatalogAuditResult.DuplicateModuleKeys.Clone(), String())
        }
    End Function

    Friend Sub ExecuteWorkspaceCatalogCommand(ownerForm As Form, command As VelratoWorkspaceCommandDefinition)
        ' Three gates apply: the command's own Allowed and Enabled flags, an owning module in
        ' WorkspaceModules, and a freshly refreshed authorization snapshot. Failing any one of
        ' them does nothing, with no message.
        If command Is Nothing OrElse Not command.Allowed OrElse Not command.Enabled Then Return
        Dim ownerModule As VelratoWorkspaceModuleDefinition = FindWorkspaceModuleForCommand(command)
        If ownerModule IsNot Nothing Then
            Dim snapshot As SilaWorkspaceAuthorizationSnapshot = RefreshWorkspaceAuthorization(ownerModule)
            If snapshot IsNot Nothing AndAlso snapshot.IsCommandAllowed(command.Key, True) Then
                WorkspaceModuleHub_CommandRequested(ownerForm, command)
            End If
        End If
    End Sub

    Public Sub RefreshWorkspaceCatalog()
        If workspaceHome Is Nothing OrElse workspaceHome.IsDisposed OrElse RibbonControl1 Is Nothing Then Return
        VelratoWorkspaceAuthorizationService.InvalidateDataScopeCache()
        ' Clearing the stamp makes the next ApplyNewModuleSecurity rebuild even when CatalogOnce
        ' is on.
        _workspaceCatalogBuildStamp = Nothing
        ApplyNewModuleSecurity()
    End Sub

    Private Sub ApplyNewModuleSecurity()
        If RibbonControl1 Is Nothing OrElse _preparingAuthenticatedPresentation Then Return
        ' The stamp joins session key, permission invalidation stamp and presentation version with
        ' "|", so a change to any one of them forces a rebuild.
        Dim buildStamp As String = VelratoSessionContext.Current.CacheKey & "|" &
            SilaPermissionEvaluator.InvalidationStamp & "|" &
            VelratoWorkspaceAuthorizationService.PermissionPresentationVersion
        ' The rebuild is skipped only when the switch is on and both the stamp and the session key
        ' match the last successful build.
        If VelratoStartupPerformanceSwitches.CatalogOnce AndAlso
            String.Equals(_workspaceCatalogBuildStamp, buildStamp, StringComparison.Ordinal) AndAlso
            String.Equals(_workspaceCatalogSessionKey, VelratoSessionContext.Current.CacheKey, StringComparison.Ordinal) Then Return
        ' Each Begin call is paired with its End call in Finally, so the return at the
        ' workspaceHome check still ends the updates.
        RibbonControl1.Manager.BeginUpdate()
        If workspaceHome IsNot Nothing Then workspaceHome.BeginPresentationUpdate()
        BeginSecurityMemo()
        Try
            RestoreWorkspaceLiteRibbonProjection(False)
            ApplyMainNavigationEntries()
            If workspaceHome Is Nothing Then Return

            Dim modules As List(Of VelratoWorkspaceModuleDefinition) = BuildWorkspaceRibbonCatalog()

            ' The dictionary is cleared before refilling, so lookups made during the rebuild see
            ' only the modules added so far.
            WorkspaceModules.Clear()
            For Each definition In modules
                If definition Is Nothing OrElse Not definition.HasCommands OrElse definition.Authorization Is Nothing OrElse Not definition.Authorization.ModuleAllowed Then Continue For
                If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.IsRefusedHomeModule(definition.Key) Then Continue For
                ' When two definitions share a key, the first one in catalog order is kept.
                If WorkspaceModules.ContainsKey(definition.Key) Then Continue For
                WorkspaceModules.Add(definition.Key, definition)
            Next

            workspaceHome.BindModules(WorkspaceModules.Values)
            BindWorkspaceHomeUtilities()
            workspaceHome.ConfigureUtilityButtons(BtnWarning.ImageOptions.SvgImage, BtnNotification.ImageOptions.SvgImage, Nothing, False)
            RefreshWorkspaceUtilityState()
            ValidateWorkspaceUtilityButtonCoverage()
            workspaceHome.WorkspaceSubtitle = If(String.IsNullOrWhiteSpace(BarSysCompanyName.Caption), Text, BarSysCompanyName.Caption)
            RefreshWorkspaceLiteRibbonProjection()
            ' The stamps are saved only after a full build. If the build throws, the next call
            ' runs it again.
            _workspaceCatalogSessionKey = VelratoSessionContext.Current.CacheKey
            _workspaceCatalogBuildStamp = buildStamp
        Finally
            EndSecurityMemo()
            If workspaceHome IsNot Nothing Then workspaceHome.EndPresentationUpdate()
            RibbonControl1.Manager.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Maps each utility kind to the ribbon item whose permissions, images and click handler it
    ''' reuses. Kinds without an item, such as Appearance, return Nothing.
    ''' </summary>
    Private Function WorkspaceHomeUtilitySource(kind As VelratoWorkspaceHomeUtilityKind) As DevExpress.XtraBars.BarItem
        Select Case kind
            Case VelratoWorkspaceHomeUtilityKind.Logout : Return BarLogout
            Case VelratoWorkspaceHomeUtilityKind.Settings : Return BarSetting
            Case VelratoWorkspaceHomeUtilityKind.Help : Return BarHelp
            Case VelratoWorkspaceHomeUtilityKind.License : Return BarActiveInfo
            Case VelratoWorkspaceHomeUtilityKind.Backup : Return BarBackups
            Case VelratoWorkspaceHomeUtilityKind.WhatsApp : Return BarWhatsApp
            Case VelratoWorkspaceHomeUtilityKind.Updates : Return BarUpdate
            Case VelratoWorkspaceHomeUtilityKind.Guide : Return BarGuide
            Case Else : Return Nothing
        End Select
    End Function

    Private Function WorkspaceHomeUtilityPermitted(kind As VelratoWorkspaceHomeUtilityKind) As Boolean
        ' WhatsApp always requires the bar permission. Administrators are then checked only
        ' against the license, and other users go through the normal ribbon-item check.
        If kind = VelratoWorkspaceHomeUtilityKind.WhatsApp Then
            Dim userNo As Long = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
            If Not VelratoWhatsAppAccessPolicy.HasCurrentBarPermission(userNo) Then Return False
            If SilaWorkspaceEffectiveAccessPolicy.IsAdministrator(userNo) Then
                Return PermissionLicenseAllowed("BarWhatsApp", False)
            End If
            Return CanUseWorkspaceRibbonItem(WorkspaceHomeUtilitySource(kind))
        End If
        Return CanUseWorkspaceRibbonItem(WorkspaceHomeUtilitySource(kind))
    End Function

    Private Sub BindWorkspaceHomeUtilities()
        Dim authenticated As Boolean = VelratoWorkspaceHomeUtilityPolicy.IsAuthenticated(
            AuthenticatedSessionInitialized AndAlso Not _preparingAuthenticatedPresentation,
            VelratoWorkspaceAuthorizationService.CurrentUserNumber())
        workspaceHome.BindHomeUtilities(authenticated,
            AddressOf WorkspaceHomeUtilityPermitted,
            Function(kind) If(WorkspaceHomeUtilitySource(kind) Is Nothing, Nothing, WorkspaceHomeUtilitySource(kind).ImageOptions.SvgImage),
            Function(kind) WorkspaceCatalogRasterImage(WorkspaceHomeUtilitySource(kind)))
    End Sub

    Private Sub workspaceHome_UtilityRequested(kind As VelratoWorkspaceHomeUtilityKind) Handles workspaceHome.UtilityRequested
        If Not UseSilaWorkspace OrElse Not AuthenticatedSessionInitialized OrElse _preparingAuthenticatedPresentation Then Return
        ' Permission is checked again at click time. If it is now denied, the buttons are rebound
        ' so the home page shows the current rights.
        If Not VelratoWorkspaceHomeUtilityPolicy.IsAllowed(kind, True, AddressOf WorkspaceHomeUtilityPermitted) Then
            BindWorkspaceHomeUtilities()
            Return
        End If
        ' Appearance is handled before the item lookup because it has no ribbon item.
        If kind = VelratoWorkspaceHomeUtilityKind.Appearance Then
            workspaceHome.ShowAppearanceMenu()
            Return
        End If
        Dim item As DevExpress.XtraBars.BarItem = WorkspaceHomeUtilitySource(kind)
        If item Is Nothing Then Return
        ' Public utilities call the ribbon click handlers directly with Nothing event arguments. A
        ' public kind not listed in the Select does nothing.
        If VelratoWorkspaceHomeUtilityPolicy.IsPublicUtility(kind) Then
            Select Case kind
                Case VelratoWorkspaceHomeUtilityKind.Logout : BarLogout_ItemClick(item, Nothing)
                Case VelratoWorkspaceHomeUtilityKind.License : BarActiveInfo_ItemClick(item, Nothing)
                Case VelratoWorkspaceHomeUtilityKind.Help : BarHelp_ItemClick(item, Nothing)
                Case VelratoWorkspaceHomeUtilityKind.Backup : BarBackups_ItemClick(item, Nothing)
                Case VelratoWorkspaceHomeUtilityKind.Updates : BarUpdate_ItemClick(item, Nothing)
                Case VelratoWorkspaceHomeUtilityKind.Guide : BarGuide_ItemClick(item, Nothing)
            End Select
            Return
        End If
        If kind = VelratoWorkspaceHomeUtilityKind.WhatsApp Then
            BarWhatsApp_ItemClick(item, Nothing)
            Return
        End If
        ' Any other kind, such as Settings, runs through the generic ribbon command path after the
        ' home tab is made sure to exist.
        EnsureWorkspaceHomeTab()
        ExecuteWorkspaceRibbonCommand(item, _workspaceHomeForm)
    End Sub

End Class
