''' <summary>
''' Runs the approve and suspend lifecycle of receipts stored across TblEsal, TblQaidNo and TblQaid,
''' from the form toolbar down to the database transaction. Attach wires a form's posting button so
''' that its text, visibility and enablement follow the receipt state. A click runs ChangeState on a
''' worker thread, and ChangeState opens a serializable transaction and delegates to
''' TransitionWithin. Mutations and BeginEdit all contend for one per-receipt application lock built
''' by LockReceipt. Permission is checked on the UI side, then again against the locked rows inside
''' the transaction, both before and after the update. ApproveBeforePrintAsync reuses the runner
''' that Attach stores for each form.
''' </summary>
Public NotInheritable Class SilaReceiptLifecycle
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Takes an exclusive application lock with a zero timeout, so a second holder fails at once
    ''' with error 51000 instead of waiting. With a transaction, the lock belongs to that
    ''' transaction and ends at commit or rollback. With Nothing, it belongs to the session and
    ''' stays until ReleaseReceipt frees it or the session ends.
    ''' </summary>
    Friend Shared Sub LockReceipt(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, receipt As Long, sheet As Long)
        Using command As New SqlClient.SqlCommand(
            "DECLARE @result int; EXEC @result=sys.sp_getapplock @Resource=@resource,@LockMode=N'Exclusive',@LockOwner=@owner,@LockTimeout=0; IF @result<0 THROW 51000,N'الإيصال قيد الحفظ من جلسة أخرى. أعد تحميله بعد اكتمال العملية.',1;", connection, transaction)
            ' The name must match ReleaseReceipt's text exactly; for example, sheet 3 and receipt
            ' 120 give Sila.Receipt.3.120. Invariant-culture formatting keeps the digits identical
            ' on every machine, so the release targets the same lock.
            command.Parameters.AddWithValue("@resource", "Sila.Receipt." & sheet.ToString(System.Globalization.CultureInfo.InvariantCulture) & "." & receipt.ToString(System.Globalization.CultureInfo.InvariantCulture))
            command.Parameters.AddWithValue("@owner", If(transaction Is Nothing, "Session", "Transaction"))
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Holds the connection whose session owns the lock taken in BeginEdit, so the lock lives
    ''' exactly as long as the lease. Clearing the field makes a second Dispose a no-op.
    ''' </summary>
    Private NotInheritable Class EditLease
        Implements IDisposable
        Private connection As SqlClient.SqlConnection
        Private ReadOnly receipt, sheet As Long
        Public Sub New(value As SqlClient.SqlConnection, receiptValue As Long, sheetValue As Long)
            connection = value
            receipt = receiptValue
            sheet = sheetValue
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            If connection Is Nothing Then Return
            ' The release must run before the connection is disposed, because a session-owned lock
            ' can only be released on that same open session.
            ReleaseReceipt(connection, receipt, sheet)
            connection.Dispose()
            connection = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' Opens a dedicated connection and takes the lock at session scope. It then confirms that the
    ''' receipt still exists with the expected kind, is waiting (DocumentWait 1) and has an unlocked
    ''' journal (QaidDon 0), and that the user may edit the draft with the saved owner as context.
    ''' On success the lock stays held until the returned lease is disposed. On any failure the lock
    ''' is released and the connection closed before the exception propagates.
    ''' </summary>
    Public Shared Function BeginEdit(source As String, receipt As Long, sheet As Long, kind As Long) As IDisposable
        Dim connection As New SqlClient.SqlConnection(source)
        Try
            connection.Open()
            LockReceipt(connection, Nothing, receipt, sheet)
            Using command As New SqlClient.SqlCommand(
                "SELECT e.DocumentWait,ISNULL(q.QaidDon,0) QaidDon,e.SaveUser,s.DocumentType Kind FROM dbo.TblEsal e JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType JOIN dbo.TblQaidNo q ON q.QaidID=e.QaidID AND q.DocumentID=e.EsalID AND q.DocumentType=e.DocumentType WHERE e.EsalID=@id AND e.DocumentType=@sheet AND ISNULL(e.Del,0)<>1 AND ISNULL(q.Del,0)<>1", connection)
                command.Parameters.AddWithValue("@id", receipt)
                command.Parameters.AddWithValue("@sheet", sheet)
                Using reader = command.ExecuteReader()
                    ' A missing row counts as a changed state, just like a different kind, a
                    ' non-waiting state or a locked journal. The inner joins also reject a receipt
                    ' whose journal row is gone or deleted.
                    If Not reader.Read OrElse Convert.ToInt64(reader("Kind")) <> kind OrElse Convert.ToInt64(reader("DocumentWait")) <> 1L _
                       OrElse Convert.ToInt64(reader("QaidDon")) <> 0L Then Throw New DBConcurrencyException(
                        "تغيرت حالة الإيصال. أعد تحميله قبل التعديل.")
                    Dim permission = SilaPermissionCatalog.ReceiptPermissionKey(kind, "EditDraft")
                    Dim ownerContext As New VelratoPermissionContext With {.SheetID = sheet, .OwnerUserNo = Convert.ToInt64(reader("SaveUser"))}
                    ' The catalog lookup runs only for a non-empty key; the empty case is then
                    ' refused as unauthorized on the next line.
                    If permission <> "" Then ownerContext.ResourceKey = SilaPermissionCatalog.Find(permission).ResourceKey
                    If permission = "" Then Throw New UnauthorizedAccessException("لا تملك صلاحية تعديل هذا الإيصال.")
                    Dim decision = SilaPermissionEvaluator.Evaluate(permission, ownerContext, False)
                    If Not decision.ExecuteAllowed Then
                        ' A transient denial becomes a retryable error instead of an access
                        ' refusal, so a dropped connection is not reported as missing rights.
                        If decision.Transient Then Throw New InvalidOperationException(
                            "تعذر التحقق من صلاحية تعديل الإيصال الآن بسبب تعثر الاتصال. حاول مرة أخرى.")
                        Throw New UnauthorizedAccessException("لا تملك صلاحية تعديل هذا الإيصال.")
                    End If
                End Using
            End Using
            Return New EditLease(connection, receipt, sheet)
        Catch
            ReleaseReceipt(connection, receipt, sheet)
            connection.Dispose()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Does nothing unless the connection is open. A failed release clears the whole pool for this
    ''' connection string, so the pooled session and the lock it may still hold are not handed to
    ''' the next user of that pool.
    ''' </summary>
    Private Shared Sub ReleaseReceipt(connection As SqlClient.SqlConnection, receipt As Long, sheet As Long)
        If connection.State <> ConnectionState.Open Then Return
        Try
            Using command As New SqlClient.SqlCommand(
                "EXEC sys.sp_releaseapplock @Resource=@resource,@LockOwner=N'Session'", connection)
                command.Parameters.AddWithValue("@resource", "Sila.Receipt." & sheet.ToString(System.Globalization.CultureInfo.InvariantCulture) & "." & receipt.ToString(System.Globalization.CultureInfo.InvariantCulture))
                command.ExecuteNonQuery()
            End Using
        Catch
            ' Clear the pooled session rather than leaking a lock to another editor.
            SqlClient.SqlConnection.ClearPool(connection)
        End Try
    End Sub

    ''' <summary>
    ''' A new receipt (id &lt;= 0) goes straight to the permission check. A saved one is editable
    ''' only while waiting (1) and unlocked. For example, receipt 15 with waiting 0 returns False
    ''' without consulting permissions, while receipt 0 asks for the action that EditActionFor
    ''' returns for a new document.
    ''' </summary>
    Public Shared Function CanEdit(receipt As Long, waiting As Long, locked As Boolean, kind As Long) As Boolean
        Return If(receipt > 0 AndAlso (waiting <> 1 OrElse locked), False,
            SilaPermissionEvaluator.CanExecuteReceipt(kind, VelratoDocumentStateAction.EditActionFor(receipt <= 0, waiting), False))
    End Function

    ''' <summary>
    ''' Binds once per posting button: the Tag marker makes later calls return immediately. The
    ''' closures share `active`, which is true while a transition runs and disables the button so
    ''' re-entrant clicks are ignored. refresh reruns on header text, form activation,
    ''' DocumentWait/EsalID text, DonDocumentLable visibility and save-button enablement, so the
    ''' button follows whatever the form loads.
    ''' </summary>
    Public Shared Sub Attach(owner As Form, header As Control, id As Func(Of Long), sheet As Func(Of Long), kind As Func(Of Long), waiting As Func(Of Long), reload As Action, Optional lockClick As Action = Nothing, Optional isLocked As Func(Of Boolean) = Nothing, Optional saveClick As Func(Of Boolean) = Nothing)
        ' The form must hold a SimpleButton named ReceiptPostingAction somewhere in its control
        ' tree; without it Attach throws.
        Dim action = TryCast(owner.Controls.Find("ReceiptPostingAction", True).FirstOrDefault(), DevExpress.XtraEditors.SimpleButton)
        If action Is Nothing Then Throw New InvalidOperationException("لم يتم تجهيز زر حالة المستند.")
        If action.Tag IsNot Nothing Then Return
        action.Tag = "lifecycle-bound"
        Dim refresh As Action, lockMenu As DevExpress.XtraEditors.SimpleButton = Nothing
        ' The save button is looked up only when a save callback is supplied. Otherwise it stays
        ' Nothing, and every save-gated branch below is skipped.
        Dim saveButton As DevExpress.XtraEditors.SimpleButton = If(saveClick Is Nothing, Nothing, TryCast(owner.Controls.Find("BtnSave", True).FirstOrDefault(), DevExpress.XtraEditors.SimpleButton))
        Dim active As Boolean = False
        refresh = Sub()
                      If owner.IsDisposed Then Return
                      ' `draft` means not yet saved. `unapproved` is true for a saved receipt
                      ' whose waiting value is not 1, which is the state where the button offers
                      ' suspension.
                      Dim draft = id() <= 0, unapproved = Not draft AndAlso waiting() <> 1
                      ' Receipts use a one-step approval lifecycle.  The toolbar keeps
                      ' the file-specific icon and toggles both the command and tooltip
                      ' between "approve and print" and "suspend".
                      action.Text = If(unapproved, "تعليق المستند", "اعتماد المستند")
                      action.ToolTip = If(unapproved, "تعليق المستند للسماح بتعديله" & vbCrLf & "لقفل المستند: انقر بالزر الأيمن",
                                       If(draft, "حفظ المستند واعتماده", "حفظ التعديلات واعتماد المستند") & vbCrLf & "F12: اعتماد ثم طباعة")
                      SilaDocumentActionVisuals.ApplyIcon(action, Not unapproved, 32)
                      If saveButton IsNot Nothing Then
                          ' Receipts approve/suspend/lock directly; their save button
                          ' is deliberately suppressed.
                          saveButton.Visible = False
                      End If
                      ' With a save callback, a draft or waiting receipt always shows the button.
                      ' It is enabled only while the hidden save button is enabled and no
                      ' transition runs, so the form's save rules also gate approval.
                      If saveButton IsNot Nothing AndAlso Not unapproved Then
                          action.Visible = True
                          action.Enabled = Not active AndAlso saveButton.Enabled
                          If lockMenu IsNot Nothing Then lockMenu.Visible = False
                      Else
                          ' Without a save callback a draft hides the button. A saved receipt
                          ' shows it only if the user may execute Cancel or Approve for this kind.
                          If draft Then
                              action.Visible = False
                          Else
                              Dim actionName = If(unapproved, "Cancel", "Approve")
                              action.Visible = SilaPermissionEvaluator.CanExecuteReceipt(kind(), actionName, False)
                          End If
                          action.Enabled = Not active
                          If lockMenu IsNot Nothing Then
                              lockMenu.Visible = unapproved
                              lockMenu.Enabled = Not active
                              lockMenu.ToolTip = If(isLocked IsNot Nothing AndAlso isLocked(), "فتح قفل المستند", "قفل المستند")
                          End If
                      End If
                  End Sub
        If lockClick IsNot Nothing Then
            ' The lock menu applies only to a saved receipt outside the waiting state, while idle
            ' and not already locked. Calling refresh after lockClick updates the tooltip to
            ' reflect the new lock.
            SilaDocumentLockMenu.Attach(action, Function() Not active AndAlso id() > 0 AndAlso waiting() <> 1 AndAlso (isLocked Is Nothing OrElse Not isLocked()), Sub()
                                                                                                                                                                      lockClick()
                                                                                                                                                                      refresh()
                                                                                                                                                                  End Sub)
        End If
        AddHandler header.TextChanged, Sub() refresh()
        AddHandler owner.Activated, Sub() refresh()
        ' Every control with either name anywhere in the tree is hooked, so all of the form's
        ' state fields trigger a refresh.
        For Each stateControl In owner.Controls.Find("DocumentWait", True).Concat(owner.Controls.Find("EsalID", True))
            AddHandler stateControl.TextChanged, Sub() refresh()
        Next
        For Each lifecycleHeader In owner.Controls.Find("DonDocumentLable", True)
            AddHandler lifecycleHeader.VisibleChanged, Sub() refresh()
        Next
        If saveButton IsNot Nothing Then AddHandler saveButton.EnabledChanged, Sub() refresh()
        ' The checks run in order: idle guard, branch-database refusal, then save handling. A
        ' draft is only saved on this click and is never approved in the same step. A waiting
        ' receipt must save successfully and still be saved and waiting before approval continues.
        Dim runner As Func(Of Task) =
            Async Function()
                If active Then Return
                If SilaBranchMode.IsBranchDatabase AndAlso SilaBranchMode.RefuseSeededDocument(owner, SilaBranchHeader.Receipt, id(), sheet()) Then Return
                If saveClick IsNot Nothing AndAlso id() <= 0 Then saveClick() : refresh() : Return
                ' For example, if waiting is 1 and saveClick returns False, the runner refreshes
                ' and stops. It also stops if the save succeeded but the reloaded receipt is no
                ' longer waiting.
                If saveClick IsNot Nothing AndAlso waiting() = 1 AndAlso (Not saveClick() OrElse id() <= 0 OrElse waiting() <> 1) Then refresh() : Return
                If id() <= 0 Then Return
                active = True
                refresh()
                ' The connection string, id, sheet, kind and state are captured at click time, so
                ' the worker acts on this receipt even if the form navigates elsewhere meanwhile.
                Dim source = OBJ.SQLconn.ConnectionString, captureId = id(), captureSheet = sheet(), captureKind = kind(), captureExpected = waiting()
                ' The action follows the captured state: 1 gives Approve, and any other value
                ' gives Cancel.
                Dim actor As Long = CLng(OBJ.ToDec(User)), baseCurrency As Long = CLng(SysCurrID), actionName = If(captureExpected = 1, "Approve", "Cancel"), identity = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity(), expectedSow As Boolean = False
                ' Suspending a locked receipt needs unlock permission and a confirmation.
                ' expectedSow then makes ChangeState clear the lock inside the same transaction.
                ' Each early exit resets `active` and refreshes, so the button is usable again.
                If captureExpected = 0 AndAlso isLocked IsNot Nothing AndAlso isLocked() Then
                    Dim unlockPermission = VelratoDocumentStateAction.ReceiptLockKey(captureKind, "Unlock")
                    If UserDr Is Nothing OrElse Not SilaPermissionEvaluator.CanLockDocument(unlockPermission) Then
                        active = False : refresh()
                        DevExpress.XtraEditors.XtraMessageBox.Show(owner, "الإيصال مقفل. يفتحه من لديه حق فتح القفل ثم يمكن تعليقه.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    End If
                    If DevExpress.XtraEditors.XtraMessageBox.Show(owner, "الإيصال مقفل (أُقفل مع إغلاق الوردية أو المراجعة). فتح القفل ثم تعليقه؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then active = False : refresh() : Return
                    expectedSow = True
                End If
                Try
                    ' Authorization executes in the mutation transaction, after the live
                    ' source row has been locked, so a menu/click race cannot make an
                    ' unauthorized user act through stale shared permissions.
                    If Not SilaPermissionEvaluator.CanExecuteReceipt(captureKind, actionName, False) Then Return
                    ' The database work runs off the UI thread. Exceptions thrown on the worker
                    ' resurface at Await and land in the Catch below.
                    Await Task.Run(Sub() ChangeState(source, captureId, captureSheet, captureKind, captureExpected, actor, baseCurrency, identity, expectedSow))
                    ' A failure while writing history is swallowed, so a state change that has
                    ' already committed is never reported as failed.
                    Try
                        Dim stateText = If(captureExpected = 1, "اعتماد", "تعليق")
                        SetUserHistory(captureSheet, captureId, stateText & " إيصال", stateText & " [ " & header.Text & " ] رقم: [ " & captureId.ToString(System.Globalization.CultureInfo.InvariantCulture) & " ]  عند الساعة: " & Now & " ")
                    Catch
                    End Try
                    ' The receipt is reloaded only if the form still shows the same database and
                    ' receipt, so the screen the user moved to is not replaced.
                    If source = OBJ.SQLconn.ConnectionString AndAlso captureId = id() AndAlso captureSheet = sheet() Then reload()
                Catch ex As Exception
                    ' Refusals, concurrency exceptions and database errors all end here with a
                    ' message asking the user to reload before retrying.
                    FrmVelratoErrorDetails.ShowFailure("تعذر تأكيد تغيير حالة الإيصال. أعد تحميله قبل تكرار العملية.", ex, "Receipt.State", owner, "", "")
                Finally
                    active = False
                    refresh()
                End Try
            End Function
        AddHandler action.Click, Async Sub(sender As Object, e As EventArgs)
                                     Await runner()
                                 End Sub
        ' ConditionalWeakTable.Add throws on an existing key, so any earlier runner for this form
        ' is removed first.
        Runners.Remove(owner)
        Runners.Add(owner, runner)
        refresh()
    End Sub
    ''' <summary>
    ''' Keyed weakly on the form, so an entry does not keep a closed form alive and disappears with
    ''' it.
    ''' </summary>
    Private Shared ReadOnly Runners As New Runtime.CompilerServices.ConditionalWeakTable(Of Form, Func(Of Task))

    ' The receipt is one journal identified by receipt/sheet and locked through
    ' TblQaidNo.  Permission is reassessed inside this transaction because the
    ' toolbar menu and eventual click are deliberately separate moments.
    Friend Shared Sub ChangeState(source As String, receipt As Long, sheet As Long, kind As Long, expected As Long, actor As Long, baseCurrency As Long, identity As String, Optional unlockFirst As Boolean = False)
        Dim permission = SilaPermissionCatalog.ReceiptPermissionKey(kind, If(expected = 1, "Approve", "Cancel"))
        Dim authorize As Func(Of VelratoPermissionContext, Boolean) =
            Function(context)
                Return source = OBJ.SQLconn.ConnectionString AndAlso actor = CLng(OBJ.ToDec(User)) AndAlso identity = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity() AndAlso permission <> "" AndAlso SilaPermissionEvaluator.Evaluate(permission, context, False).ExecuteAllowed
            End Function
        Using connection As New SqlClient.SqlConnection(source)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                If unlockFirst Then UnlockReceiptWithin(connection, transaction, receipt, sheet)
                TransitionWithin(connection, transaction, receipt, sheet, kind, expected, actor, baseCurrency, authorize)
                transaction.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Clears QaidDon only on the journal row linked to this receipt and only while it is set, so
    ''' an already unlocked receipt updates no rows. Ordering is the caller's concern.
    ''' </summary>
    Friend Shared Sub UnlockReceiptWithin(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, receipt As Long, sheet As Long)
        ' Narrow update: changes only the lock flag, not TblEsal.EditUser.
        Using command As New SqlClient.SqlCommand("UPDATE q SET q.QaidDon=0 FROM dbo.TblQaidNo q JOIN dbo.TblEsal e ON e.QaidID=q.QaidID WHERE e.EsalID=@id AND e.DocumentType=@sheet AND q.QaidID=e.QaidID AND q.DocumentType=e.DocumentType AND q.DocumentID=e.EsalID AND ISNULL(q.QaidDon,0)<>0", connection, transaction)
            command.Parameters.AddWithValue("@id", receipt)
            command.Parameters.AddWithValue("@sheet", sheet)
            command.ExecuteNonQuery()
        End Using
    End Sub

    ' All lifecycle mutations live here.  The caller owns connection/transaction,
    ' and authorization executes only after all waiting-state/ownership checks have
    ' read the locked source rows, so the actual acting editor is known.
    Friend Shared Sub TransitionWithin(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, receipt As Long, sheet As Long, kind As Long, expected As Long, actor As Long, baseCurrency As Long, authorize As Func(Of VelratoPermissionContext, Boolean))
        ' The state must be 0 or 1 because the new state is written as 1 - expected.
        If receipt <= 0 OrElse sheet <= 0 OrElse (expected <> 0 AndAlso expected <> 1) Then Throw New ArgumentException("هوية الإيصال أو حالته غير صحيحة.")
        ' Locks are taken in a fixed order: writability check, the shared posting lock, then the
        ' transaction-owned receipt lock.
        VelratoStoreRepository.DemandWritable(connection, transaction)
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(connection, transaction)
        LockReceipt(connection, transaction, receipt, sheet)
        Dim source As DataRow, permissionContext As VelratoPermissionContext, permission As String, qaidId As Long
        ' UPDLOCK and HOLDLOCK keep the read rows locked until commit, so the state checked below
        ' cannot change before the update. The inner joins require a live matching journal row.
        Using command As New SqlClient.SqlCommand("SELECT e.QaidID,e.DocumentWait,e.SaveUser,q.QaidDon,s.DocumentType Kind FROM dbo.TblEsal e WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType JOIN dbo.TblQaidNo q WITH(UPDLOCK,HOLDLOCK) ON q.QaidID=e.QaidID AND q.DocumentID=e.EsalID AND q.DocumentType=e.DocumentType WHERE e.EsalID=@id AND e.DocumentType=@sheet AND ISNULL(e.Del,0)<>1 AND ISNULL(q.Del,0)<>1", connection, transaction)
            command.Parameters.AddWithValue("@id", receipt)
            command.Parameters.AddWithValue("@sheet", sheet)
            Dim table As New DataTable
            Using adapter As New SqlClient.SqlDataAdapter(command)
                adapter.Fill(table)
            End Using
            ' Two or more rows mean the receipt joins more than one journal row, which is treated
            ' as a changed state.
            If table.Rows.Count > 1 Then Throw New DBConcurrencyException("تغيرت حالة الإيصال. أعد تحميله.")
            ' A draft whose de-linked journal disappeared on a crash is saved
            ' without a journal and then legitimately suspended.  Re-link it at
            ' this final gate; otherwise the persisted suspension would have no
            ' accounting journal and an operator could never approve it.
            If table.Rows.Count = 0 AndAlso expected = 0 AndAlso RelinkEmptyJournal(connection, transaction, receipt, sheet) Then
                ' After a relink the same locked query is rerun and must now return exactly one
                ' row.
                table.Clear()
                Using adapter As New SqlClient.SqlDataAdapter(command)
                    adapter.Fill(table)
                End Using
                If table.Rows.Count <> 1 Then Throw New DBConcurrencyException("تغيرت حالة الإيصال. أعد تحميله.")
            End If
            ' An empty result is split into two cases: a receipt that exists without its journal,
            ' and one that is missing or deleted.
            If table.Rows.Count = 0 Then
                Using exists As New SqlClient.SqlCommand("SELECT COUNT(*) FROM dbo.TblEsal WHERE EsalID=@id AND DocumentType=@sheet AND ISNULL(Del,0)<>1", connection, transaction)
                    exists.Parameters.AddWithValue("@id", receipt) : exists.Parameters.AddWithValue("@sheet", sheet)
                    ' A persisted receipt that lost its journal link gets a
                    ' specific message instead of the "reload the screen" one.
                    If CLng(exists.ExecuteScalar()) > 0 Then Throw New InvalidOperationException("هذا الإيصال محفوظ بلا قيد محاسبي مرتبط به، فلا يمكن تعليقه أو اعتماده. أبلغ الدعم الفني ليُعاد ربط قيده.")
                End Using
                Throw New InvalidOperationException("الإيصال غير موجود أو حُذف. أعد تحميل الشاشة.")
            End If
            source = table.Rows(0)
        End Using
        ' For example, if the button approved from waiting 1 but another session already set 0,
        ' the mismatch aborts with a reload request.
        If CLng(OBJ.ToDec(source("Kind"))) <> kind OrElse CLng(OBJ.ToDec(source("DocumentWait"))) <> expected Then Throw New DBConcurrencyException("تغيرت حالة الإيصال. أعد تحميله.")
        ' A locked journal blocks the change; the unlock path has already cleared QaidDon earlier
        ' in this transaction.
        If OBJ.ToDec(source("QaidDon")) <> 0 Then Throw New InvalidOperationException("فك قفل المستند قبل تغيير حالته.")
        ' The owner comes from the locked row, so the permission is judged against the editor who
        ' saved the receipt.
        permissionContext = New VelratoPermissionContext With {.SheetID = sheet, .OwnerUserNo = CLng(OBJ.ToDec(source("SaveUser")))}
        permission = SilaPermissionCatalog.ReceiptPermissionKey(kind, If(expected = 1, "Approve", "Cancel"))
        If permission <> "" Then permissionContext.ResourceKey = SilaPermissionCatalog.Find(permission).ResourceKey
        ' An empty key or a missing delegate denies the change, so no path can skip the permission
        ' check.
        If permission = "" OrElse authorize Is Nothing OrElse Not authorize(permissionContext) Then Throw New UnauthorizedAccessException("لا تتوفر صلاحية تغيير حالة هذا المستند.")
        qaidId = CLng(OBJ.ToDec(source("QaidID")))
        If expected = 1 Then
            Using recipe As New SqlClient.SqlCommand("SELECT COUNT(*) FROM dbo.TblQaid WHERE QaidID=@q", connection, transaction)
                recipe.Parameters.AddWithValue("@q", qaidId)
                ' A receipt whose journal lost its recipe header must not be
                ' approved with zero totals (its posting no longer exists).
                ' Point the operator at Save to regenerate it before approving.
                If CLng(recipe.ExecuteScalar()) = 0 Then Throw New InvalidOperationException("قيد هذا الإيصال لم يُكتب بعد. افتح الإيصال واحفظه بزر «تخزين» ليُكتب قيده من بياناته.")
            End Using
        End If
        ' Change the state and the resolutions that depend on it in the same unit.
        If expected = 1 AndAlso kind = 20 Then SilaReceiptEntryService.RebuildWaitingDesktopCurrencySale(connection, transaction, CInt(receipt), CInt(sheet), CInt(baseCurrency))
        If expected = 1 Then
            If kind = 8 OrElse kind = 9 Then
                ' Waiting desktop links are completed only for kinds 8 and 9, and only during a
                ' desktop batch approval or while the offline switch is on.
                If SilaWebRequests.DesktopBatchApproveRunning OrElse SilaOfflineDesk.DesktopOfflineSwitchOn(ProgDr) Then SilaWebRequests.CompleteWaitingDesktopReceiptLinks(connection, transaction, CInt(receipt), CInt(sheet))
            End If
        End If
        ' The state is written to the receipt and both journal tables in one batch keyed by the
        ' same QaidID: approving (expected 1) writes 0 and suspending (expected 0) writes 1. The
        ' edit date and time come from the server clock.
        Using command As New SqlClient.SqlCommand("UPDATE dbo.TblEsal SET DocumentWait=@state,EditUser=@actor,EditDate=GETDATE(),EditTime=CONVERT(varchar(8),GETDATE(),108) WHERE EsalID=@id AND DocumentType=@sheet; UPDATE dbo.TblQaidNo SET DocumentWait=@state WHERE QaidID=@q; UPDATE dbo.TblQaid SET DocumentWait=@state WHERE QaidID=@q;", connection, transaction)
            command.Parameters.AddWithValue("@state", 1 - expected)
            command.Parameters.AddWithValue("@actor", actor)
            command.Parameters.AddWithValue("@id", receipt)
            command.Parameters.AddWithValue("@sheet", sheet)
            command.Parameters.AddWithValue("@q", qaidId)
            command.ExecuteNonQuery()
        End Using
        ' Customer/supplier reports read DocumentWait/payment rows directly,
        ' so suspended cash must immediately stop paying invoices; approval
        ' re-pays them from persisted receipt details.
        VelratoInvoiceSettlementStatus.RefreshForReceipt(connection, transaction, receipt, sheet, expected = 0)
        ' The journal is refreshed after the state flip so it is computed from the new
        ' DocumentWait.
        SilaInventoryAtomicOperations.RefreshJournal(qaidId, connection, transaction)
        ' Refresh the currency cost of every currency the journal touches.
        Dim currencies As New DataTable
        ' Only the distinct currencies on this journal are refreshed, once each.
        Using command As New SqlClient.SqlCommand("SELECT DISTINCT CurrID FROM dbo.TblQaid WHERE QaidID=@q", connection, transaction)
            command.Parameters.AddWithValue("@q", qaidId)
            Using adapter As New SqlClient.SqlDataAdapter(command) : adapter.Fill(currencies) : End Using
        End Using
        For Each currencyRow As DataRow In currencies.Rows
            SilaInventoryAtomicOperations.RefreshCurrencyCost(CLng(OBJ.ToDec(currencyRow("CurrID"))), baseCurrency, connection, transaction)
        Next
        ' Validate again after the state change but before COMMIT, using the
        ' pre-change owner row.
        If Not authorize(permissionContext) Then Throw New UnauthorizedAccessException("تغيرت صلاحية المستند أثناء الحفظ.")
    End Sub

    ''' <summary>
    ''' Uses its own connection and serializable transaction under the receipt lock. It returns 0
    ''' for blank or non-positive input, and 0 with a rollback when nothing was relinked; otherwise
    ''' it commits and returns the QaidID now stored on the receipt.
    ''' </summary>
    Public Shared Function RelinkEmptyJournalCommitted(source As String, receipt As Long, sheet As Long) As Long
        If String.IsNullOrWhiteSpace(source) OrElse receipt <= 0 OrElse sheet <= 0 Then Return 0
        Using connection As New SqlClient.SqlConnection(source)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                LockReceipt(connection, transaction, receipt, sheet)
                If Not RelinkEmptyJournal(connection, transaction, receipt, sheet) Then transaction.Rollback() : Return 0
                Dim linked As Long
                Using command As New SqlClient.SqlCommand("SELECT ISNULL(QaidID,0) FROM dbo.TblEsal WHERE EsalID=@id AND DocumentType=@sheet", connection, transaction)
                    command.Parameters.AddWithValue("@id", receipt)
                    command.Parameters.AddWithValue("@sheet", sheet)
                    linked = Convert.ToInt64(command.ExecuteScalar())
                End Using
                transaction.Commit()
                Return linked
            End Using
        End Using
    End Function

    Friend Shared Function RelinkEmptyJournal(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, receipt As Long, sheet As Long) As Boolean
        Using command As New SqlClient.SqlCommand(
            "DECLARE @n int=0; DECLARE @q bigint=(SELECT CASE WHEN COUNT(*)=1 THEN MAX(QaidID) END FROM dbo.TblQaidNo WITH(UPDLOCK,HOLDLOCK) WHERE DocumentID=@id AND DocumentType=@sheet AND ISNULL(Del,0)<>1); " &
            "IF @q IS NOT NULL AND NOT EXISTS(SELECT 1 FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@q) " &
            "AND NOT EXISTS(SELECT 1 FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE DocumentID=@id AND DocumentType=@sheet) " &
            "AND NOT EXISTS(SELECT 1 FROM dbo.TblEsal WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@q AND NOT(EsalID=@id AND DocumentType=@sheet)) " &
            "BEGIN UPDATE dbo.TblEsal SET QaidID=@q WHERE EsalID=@id AND DocumentType=@sheet AND ISNULL(QaidID,0)=0 AND ISNULL(Del,0)<>1 AND ISNULL(DocumentWait,1)=0; SET @n=@@ROWCOUNT; END; SELECT @n;", connection, transaction)
            command.Parameters.AddWithValue("@id", receipt) : command.Parameters.AddWithValue("@sheet", sheet)
            Return Convert.ToInt32(command.ExecuteScalar()) = 1
        End Using
    End Function

    ''' <summary>
    ''' Returns True so printing proceeds without approval when a save is pending, when the receipt
    ''' is already out of the waiting state, or when no usable button or runner exists. Otherwise it
    ''' runs the same runner as a click. It returns False if the form closed, and True only if a
    ''' save is pending or the saved receipt has reached state 0; a declined or refused approval
    ''' leaves waiting at 1 and returns False.
    ''' </summary>
    Public Shared Async Function ApproveBeforePrintAsync(owner As Form, id As Func(Of Long), waiting As Func(Of Long), savePending As Func(Of Boolean)) As Task(Of Boolean)
        If savePending() Then Return True
        If id() > 0 AndAlso waiting() <> 1 Then Return True
        Dim posting = TryCast(owner.Controls.Find("ReceiptPostingAction", True).FirstOrDefault(), DevExpress.XtraEditors.SimpleButton), runner As Func(Of Task) = Nothing
        If posting Is Nothing OrElse Not posting.Visible OrElse Not posting.Enabled OrElse Not Runners.TryGetValue(owner, runner) Then Return True
        Await runner()
        If owner.IsDisposed Then Return False
        If savePending() Then Return True
        Return id() > 0 AndAlso waiting() = 0
    End Function

End Class
