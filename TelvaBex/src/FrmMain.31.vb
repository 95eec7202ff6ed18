' Pins, unpins and reorders workspace shortcuts for the current session, and drives the
' branch-sync indicator and sync button. Each shortcut handler captures a session key, calls the
' shortcut service, and on success reloads the resolved shortcuts through
' RefreshWorkspaceShortcutsAsync into _workspaceResolvedShortcuts, which the pin method then
' checks. Branch pending counts are read on a background task, throttled by _branchPendingStamp
' and guarded by _branchPendingBusy. The sync click clears that cached count and stamp so the next
' status read goes to the source again.
Imports DevExpress.XtraBars

Partial Public Class FrmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Reports every rejection as a failed result rather than an exception, and counts a change as
    ''' done only once a reload shows it.
    ''' </summary>
    Private Async Function SetWorkspaceShortcutCandidatePinned(candidate As VelratoWorkspaceShortcutCandidate, requestedState As Boolean) As Task(Of VelratoWorkspaceShortcutOperationResult)
        ' Shortcuts whose route targets a module application cannot be pinned, and neither can a
        ' missing or invalid route.
        If candidate Is Nothing OrElse candidate.Route Is Nothing OrElse Not candidate.Route.IsValid OrElse candidate.Route.TargetKind = SilaWorkspaceShortcutTargetKind.ModuleApplication Then
            Return VelratoWorkspaceShortcutOperationResult.Failed("هذا العنصر لا يمكن تثبيته كاختصار.")
        End If

        ' One key serves the service call and the reload, so the verification reads the same
        ' company and user it wrote to.
        Dim key As VelratoWorkspaceShortcutSessionKey = VelratoWorkspaceShortcutSessionKey.CaptureCurrent(Long.MinValue)
        If key Is Nothing OrElse Not key.IsValid Then
            Return VelratoWorkspaceShortcutOperationResult.Failed("تعذر تحديد الشركة أو المستخدم الحالي.")
        End If

        Dim operationResult As VelratoWorkspaceShortcutOperationResult
        If requestedState Then
            operationResult = Await _workspaceShortcutService.SaveAsync(key, candidate.Route)
        Else
            operationResult = Await _workspaceShortcutService.RemoveAsync(key, candidate.Key)
        End If

        If Not operationResult.Success Then
            Return operationResult
        End If

        ' The reload must finish first, because the check below reads the list it fills.
        Dim stateVerified As Boolean = Await RefreshWorkspaceShortcutsAsync(key)
        If Not stateVerified Then
            Return VelratoWorkspaceShortcutOperationResult.Failed("تم الحفظ، لكن تعذر التحقق من الاختصار في الجلسة الحالية.")
        End If

        ' Keys are matched ordinally. For example, pinning succeeds in the service, but if the
        ' reloaded list lacks the key, the call still fails.
        Dim shortcutPresent As Boolean = _workspaceResolvedShortcuts.Any(Function(item) item IsNot Nothing AndAlso String.Equals(item.Key, candidate.Key, StringComparison.Ordinal))
        If shortcutPresent <> requestedState Then
            Return VelratoWorkspaceShortcutOperationResult.Failed("لم يتم التحقق من حفظ الاختصار في قاعدة بيانات الشركة الحالية.")
        End If

        ' IsPinned changes only after verification, so a failed check leaves the candidate's
        ' earlier state intact.
        candidate.IsPinned = requestedState
        Return operationResult
    End Function

    ''' <summary>
    ''' Acts as a toggle. If the current shortcut's key is already in the resolved list it is
    ''' removed; otherwise it is saved.
    ''' </summary>
    Private Async Sub BarWorkspaceShortcut_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BarWorkspaceShortcut.ItemClick
        Dim currentShortcut As SilaWorkspaceShortcutDefinition = ResolveCurrentWorkspaceShortcut()
        If currentShortcut Is Nothing Then
            ' With nothing to pin, the button is unchecked so it does not show a stale pinned
            ' state.
            BarWorkspaceShortcut.Checked = False
            Return
        End If

        Dim key As VelratoWorkspaceShortcutSessionKey = VelratoWorkspaceShortcutSessionKey.CaptureCurrent(Long.MinValue)
        Dim operationResult As VelratoWorkspaceShortcutOperationResult
        If _workspaceResolvedShortcuts.Any(Function(item) item IsNot Nothing AndAlso String.Equals(item.Key, currentShortcut.Key, StringComparison.Ordinal)) Then
            operationResult = Await _workspaceShortcutService.RemoveAsync(key, currentShortcut.Key)
        Else
            operationResult = Await _workspaceShortcutService.SaveAsync(key, currentShortcut.Route)
        End If

        If operationResult.Success Then
            ' Here the reload's verification result is not examined.
            Await RefreshWorkspaceShortcutsAsync(key)
        Else
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", operationResult.ErrorMessage, "FrmMain.BarWorkspaceShortcut_ItemClick", Me, MessageBoxIcon.Exclamation)
        End If
    End Sub

    Private Async Sub workspaceHome_ShortcutRemoveRequested(shortcut As SilaWorkspaceShortcutDefinition) Handles workspaceHome.ShortcutRemoveRequested
        ' Group shortcuts are ignored by this removal path.
        If shortcut Is Nothing OrElse shortcut.IsGroupShortcut Then Return

        Dim key As VelratoWorkspaceShortcutSessionKey = VelratoWorkspaceShortcutSessionKey.CaptureCurrent(Long.MinValue)
        Dim operationResult As VelratoWorkspaceShortcutOperationResult = Await _workspaceShortcutService.RemoveAsync(key, shortcut.Key)
        If operationResult.Success Then Await RefreshWorkspaceShortcutsAsync(key)
    End Sub

    Private Async Sub workspaceHome_ShortcutOrderChanged(orderedTargetKeys As IEnumerable(Of String)) Handles workspaceHome.ShortcutOrderChanged
        Dim key As VelratoWorkspaceShortcutSessionKey = VelratoWorkspaceShortcutSessionKey.CaptureCurrent(Long.MinValue)
        ' The order arrives from the home view as a sequence of keys and is passed to the service
        ' unchanged.
        Dim operationResult As VelratoWorkspaceShortcutOperationResult = Await _workspaceShortcutService.SaveOrderAsync(key, orderedTargetKeys)
        If operationResult.Success Then Await RefreshWorkspaceShortcutsAsync(key)
    End Sub

    ' ═══════════════════════════════════════════════════════
    ' مزامنة الفرع — حالة مقروءة دون انتظار
    ' تُقرأ خلفيًا أولًا بأول ويُنشَّط المؤشر من UI فقط
    ' ═══════════════════════════════════════════════════════

    Private Async Sub RefreshBranchPending()
        ' Skips the read while one is running or within 30 seconds of the last one. A stamp 20
        ' seconds old returns early, while Date.MinValue always passes.
        If _branchPendingBusy OrElse
            (Date.UtcNow - _branchPendingStamp).TotalSeconds < 30 Then Return

        Dim localConnection As TelvaBex.SilaBranchLocalProfile = TelvaBex.VelratoConnectionSettings.LocalCopy
        If localConnection Is Nothing Then Return

        _branchPendingBusy = True
        Try
            Dim inCloudCount As Long = 0
            ' The count is taken off the UI thread. inCloudCount is read only after the await.
            Dim count As Long = Await Task.Run(Function() TelvaBex.VelratoBranchSync.PendingCount(localConnection, inCloudCount))
            ' The stamp moves even when the count is negative, so a failed read also waits 30
            ' seconds before the next try.
            _branchPendingStamp = Date.UtcNow
            ' A negative count keeps the previous pending and in-cloud values.
            If count >= 0 Then
                _branchPending = count
                _branchInCloud = inCloudCount
            End If
            ' The form may have closed during the await, so the status is applied only if it is
            ' still alive and the local copy is active.
            If Not IsDisposed AndAlso _branchItems IsNot Nothing AndAlso
                TelvaBex.VelratoConnectionSettings.LocalCopyActive Then ApplyBranchStatus(True)
        Finally
            ' The busy flag is cleared on every exit, so a failed read does not block later
            ' refreshes.
            _branchPendingBusy = False
        End Try
    End Sub

    ' ═══════════════════════════════════════════════════════
    ' مزامنة الفرع — تفاعل المستخدم
    ' ═══════════════════════════════════════════════════════

    Private Async Sub BranchSyncClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        ' Sync is refused while another sync or a branch switch is in progress.
        If _branchSyncBusy OrElse _branchSwitchBusy OrElse IsDisposed OrElse _branchItems Is Nothing Then Return
        _branchSyncBusy = True
        _branchItems.SyncItem.Enabled = False
        Try
            _branchItems.ShowNotice("يُرسل عملك إلى الشركة…")
            Dim syncResult As TelvaBex.VelratoBranchSyncResult = Await TelvaBex.VelratoBranchSync.RunWithSessionAsync(Me, Nothing, AddressOf UpdateSplashStatus)
            If IsDisposed Then Return
            ' Setting -1 and Date.MinValue discards the cached count and makes the next
            ' RefreshBranchPending read immediately.
            _branchPending = -1
            _branchPendingStamp = Date.MinValue
            If _branchItems IsNot Nothing Then _branchItems.ShowNotice(syncResult.Line)
            ApplyBranchStatus(TelvaBex.VelratoConnectionSettings.LocalCopyActive)
            If TelvaBex.VelratoBranchSync.ShowsDialog(syncResult) Then
                ' A partial or done status shows a warning icon; every other status shows
                ' information.
                TelvaBex.VelratoOfflineDialogs.NoticeOne(Me, "مزامنة الفرع", syncResult.Line,
                    If(syncResult.Status = "partial" OrElse syncResult.Status = "done", TelvaBex.VelratoOfflineDialogs.DialogIcon.Warning, TelvaBex.VelratoOfflineDialogs.DialogIcon.Information))
            End If
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Only the exception type name is traced.
            Trace.TraceWarning("VELRATO_BRANCH_SYNC_CLICK_FAILED " & ex.GetType().Name)
            If _branchItems IsNot Nothing Then _branchItems.ShowNotice("تعذرت المزامنة الآن. اعمل كالمعتاد وأعد المحاولة بعد لحظات.")
        Finally
            _branchSyncBusy = False
            ' The button is re-enabled whether the sync succeeded, failed or returned early after
            ' disposal.
            If _branchItems IsNot Nothing Then _branchItems.SyncItem.Enabled = True
        End Try
    End Sub

End Class
