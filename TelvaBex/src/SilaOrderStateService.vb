''' <summary>IDs.2/4/5/6 — State machine للأمر: Draft → Confirmed → Closed / Cancelled.
''' <list type="bullet">
''' <item><see cref="Recalculate"/> تحسب حالتي الاستلام/الفوترة وتصحّح المخزَّن إن انحرف عن المحاسَب.</item>
''' <item><b>Confirm/Close/Cancel</b> أحداث صريحة تضبطها هذه الخدمة على <c>TblFatora.OrderState</c> ثم تُزامن عبر <see cref="SilaOrderWorkOrderService.SyncState"/>.</item>
''' <item><b>Reopen</b> استثناء مُدقَّق: Closed → Confirmed.</item>
''' <item><b>Cancel</b>: لا إلغاء إن كانت له روابط استلام/فاتورة — يُغلق بدلًا عنه.</item>
''' </list>
''' </summary>
Public NotInheritable Class SilaOrderStateService

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Carries the shared checks from Prepare into each command. A non-Nothing Result means a check
    ''' failed and the command returns it unchanged. Header, BookType and ActionKey are filled only
    ''' when every check passed.
    ''' </summary>
    Private NotInheritable Class CommandContext
        Public Property Result As SilaOrderStateResult
        Public Property Header As System.Data.DataRow
        Public Property BookType As Integer
        Public Property ActionKey As String = String.Empty
        ''' <summary>
        ''' The permission predicate for this call. It is the caller's canExecute when one was
        ''' passed, otherwise SilaOrderWorkflowHost.CanExecute, which returns False for an empty
        ''' key.
        ''' </summary>
        Public Property Allow As Func(Of String, Boolean)
    End Class

#Region "Computed state + coherence"

    ''' <summary>
    ''' Recomputes fulfil and bill progress and derives the order state from it. It writes the row
    ''' only when a stored value differs from the computed one. Unlike the commands, it accepts
    ''' predecessor book types as well as order types. Confirm calls it inside the same transaction,
    ''' so the derived state can move a just-confirmed order straight to Closed.
    ''' </summary>
    Public Shared Function Recalculate(connection As Data.SqlClient.SqlConnection, transaction As Data.SqlClient.SqlTransaction,
                                       orderDocType As Long, orderFatoraId As Long) As SilaOrderStateResult
        SilaOrderWorkflowSql.RequireTransaction(connection, transaction)
        ' Outcome stays NoChange unless the drift check below triggers a write. On the early exits
        ' the progress fields keep their defaults.
        Dim result As New SilaOrderStateResult With {.Outcome = SilaOrderCommandOutcome.NoChange}
        If Not VelratoOrderWorkflowSettings.IsActiveFor(connection, transaction, orderDocType) Then
            result.Outcome = SilaOrderCommandOutcome.WorkflowOff
            Return result
        End If
        Dim book = VelratoOrderWorkflowSettings.ReadBook(connection, transaction, orderDocType)
        Dim isPredecessor = VelratoOrderWorkflowChain.IsPredecessorType(book.BookType)
        If Not isPredecessor AndAlso Not VelratoOrderWorkflowChain.IsOrderType(book.BookType) Then
            result.Outcome = SilaOrderCommandOutcome.NotAnOrder
            Return result
        End If
        Dim dr = SilaDocumentLinkService.ReadHeader(connection, transaction, orderDocType, orderFatoraId)
        If dr Is Nothing Then
            result.Outcome = SilaOrderCommandOutcome.NotFound
            Return result
        End If
        ' Progress is computed fresh from fulfilment data. The FulfilState and BillState columns
        ' read below are compared against it, not trusted.
        Dim progress = SilaOrderFulfilmentService.Summary(connection, transaction, orderDocType, orderFatoraId)
        Dim storedState As SilaOrderState = CType(CByte(SilaOrderWorkflowSql.ToInt(dr("OrderState"))), SilaOrderState)
        ' SetState writes the actor into OrderClosedBy for Close and Cancel, and writes NULL for
        ' Confirm and Reopen. The UPDATE below never touches this column, so only an automatic
        ' close leaves it NULL and can be reversed automatically.
        Dim wasClosedManually = Not IsDBNull(dr("OrderClosedBy"))
        ' سابق الاستهلاك (يشتري/يُنتج): استلامه وحده يُغلقه — ليس له ضلع فوترة/تنفيذ ثانٍ.
        Dim fullyWorked = If(isPredecessor,
                             progress.FulfilState = SilaOrderProgressState.Complete,
                             progress.FulfilState = SilaOrderProgressState.Complete AndAlso
                             progress.BillState = SilaOrderProgressState.Complete)
        ' حالة الأمر الحسابية: يُغلق الممتلئ، ويعود للمفتوح عند انتفاء اكتماله ما لم يُغلقه المستخدم صراحةً.
        Dim newState As SilaOrderState = storedState
        ' For predecessors, a Draft or Confirmed order auto-closes once receiving is complete. An
        ' automatic close reverts to Draft. Example: a Draft predecessor with FulfilState Complete
        ' becomes Closed; if its receipts later drop below Complete and OrderClosedBy is NULL, it
        ' returns to Draft. Cancelled is left untouched.
        If isPredecessor Then
            If storedState = SilaOrderState.Draft OrElse storedState = SilaOrderState.Confirmed Then
                If fullyWorked Then newState = SilaOrderState.Closed
            End If
            If storedState = SilaOrderState.Closed AndAlso
               Not wasClosedManually AndAlso Not fullyWorked Then newState = SilaOrderState.Draft
        Else
            ' For order types, only Confirmed auto-closes, and a Draft order stays Draft even when
            ' fully worked. An automatic close reverts to Confirmed. A manual close, where
            ' OrderClosedBy is set, stays Closed whatever the progress. Cancelled is never changed
            ' here.
            If storedState = SilaOrderState.Confirmed Then
                If fullyWorked Then newState = SilaOrderState.Closed
            End If
            If storedState = SilaOrderState.Closed AndAlso
               Not wasClosedManually AndAlso Not fullyWorked Then newState = SilaOrderState.Confirmed
        End If

        ' A NULL column becomes -1. A progress value converted with CByte is never -1, so a
        ' missing stored value always counts as drift and gets written.
        Dim storedFulfil = If(IsDBNull(dr("FulfilState")), -1, SilaOrderWorkflowSql.ToInt(dr("FulfilState")))
        Dim storedBill = If(IsDBNull(dr("BillState")), -1, SilaOrderWorkflowSql.ToInt(dr("BillState")))
        Dim storedOrder = SilaOrderWorkflowSql.ToInt(dr("OrderState"))
        ' Predecessors store NULL in BillState. For the same reason the drift test below skips
        ' BillState when isPredecessor is True.
        Dim billParam As Object = If(isPredecessor, CType(System.DBNull.Value, Object), CType(CByte(progress.BillState), Object))
        Dim drifted = storedFulfil <> CByte(progress.FulfilState) OrElse
                      (Not isPredecessor AndAlso storedBill <> CByte(progress.BillState)) OrElse
                      storedOrder <> CByte(newState)
        If drifted Then
            ' Rows marked Del=1 are excluded, so a deleted header is not updated even though
            ' progress was computed for it.
            SilaOrderWorkflowSql.Execute(connection, transaction,
                "UPDATE dbo.TblFatora SET FulfilState=@fs,BillState=@bs,OrderState=@os " &
                "WHERE DocumentType=@d AND FatoraID=@f AND ISNULL(Del,0)<>1",
                New Object() {"@fs", CByte(progress.FulfilState), "@bs", billParam, "@os", CByte(newState), "@d", orderDocType, "@f", orderFatoraId})
            result.Outcome = SilaOrderCommandOutcome.Done
            ' The work order is synced only when OrderState itself changed, not when only the
            ' progress columns moved. Actor 0 is passed because the change is computed, not
            ' user-made.
            If storedOrder <> CByte(newState) Then SilaOrderWorkOrderService.SyncState(connection, transaction, orderDocType, orderFatoraId, 0L)
        End If

        ' The computed values are returned even when nothing was written. Callers see the current
        ' derived state either way.
        result.FulfilState = progress.FulfilState
        result.BillState = progress.BillState
        result.OrderState = newState
        Return result
    End Function

#End Region

#Region "Commands"

    ''' <summary>تأكيد الأمر: Draft → Confirmed. صافٍ يتجاوز حد الاعتماد لا يُؤكَّد إلا بصلاحية الاعتماد الكبير.</summary>
    Public Shared Function Confirm(connection As Data.SqlClient.SqlConnection, transaction As Data.SqlClient.SqlTransaction,
                                   orderDocType As Long, orderFatoraId As Long, actor As Long,
                                   Optional canExecute As Func(Of String, Boolean) = Nothing) As SilaOrderStateResult
        ' Prepare runs the shared checks and locks the document. Its Result, when set, is returned
        ' before any confirm-specific rule.
        Dim context = Prepare(connection, transaction, orderDocType, orderFatoraId, "confirm", canExecute)
        If context.Result IsNot Nothing Then Return context.Result
        Dim dr = context.Header
        ' الأمر المعلّق لا يُؤكَّد حتى يُحفظ نهائيًا.
        If SilaOrderWorkflowSql.ToInt(dr("DocumentWait")) = 1 Then
            Return Fail(SilaOrderCommandOutcome.InvalidState, "الأمر معلّق؛ احفظه نهائيًا ثم أكّده.", SilaOrderState.Draft)
        End If
        Dim current As SilaOrderState = CType(CByte(SilaOrderWorkflowSql.ToInt(dr("OrderState"))), SilaOrderState)
        ' State checks run before the permission check. A user without the confirm permission
        ' still gets NoChange for an already-confirmed order.
        If current = SilaOrderState.Confirmed Then Return Fail(SilaOrderCommandOutcome.NoChange, "الأمر مؤكَّد من قبل.", current)
        If current <> SilaOrderState.Draft Then Return Fail(SilaOrderCommandOutcome.InvalidState, "لا يُؤكَّد أمر مغلق أو ملغى.", current)
        If Not context.Allow(context.ActionKey) Then Return Fail(SilaOrderCommandOutcome.PermissionDenied, "عذرًا... ليست لديك صلاحية تأكيد الأمر.", current)
        Dim settings = VelratoOrderWorkflowSettings.Read(connection, transaction)
        ' An ApprovalLimit of 0 turns the check off. The net is compared by magnitude: with a
        ' limit of 1000, a net of -1500 gives 1500 > 1000 and needs the approvelarge permission.
        If settings.ApprovalLimit > 0D AndAlso Math.Abs(SilaOrderWorkflowSql.ToDec(dr("FatoraAlsafy"))) > settings.ApprovalLimit Then
            Dim largeKey = SilaOrderWorkflowHost.PermissionKey(context.BookType, "approvelarge")
            ' An empty large-approval key, returned when BookType <= 0, fails this check just as a
            ' denied permission would.
            If largeKey = String.Empty OrElse Not context.Allow(largeKey) Then
                Return Fail(SilaOrderCommandOutcome.NeedsLargeApproval, "صافي الأمر أكبر من حد الاعتماد؛ الأمر بانتظار اعتماد المدير.", current)
            End If
        End If
        ' Passing Nothing clears OrderClosedBy. That lets a later Recalculate reopen the order
        ' automatically if it was closed by calculation.
        SetState(connection, transaction, orderDocType, orderFatoraId, SilaOrderState.Confirmed, Nothing)
        Dim byCalc = Recalculate(connection, transaction, orderDocType, orderFatoraId)
        ' Recalculate reports NoChange when it finds no drift. Outcome is forced to Done because
        ' the state change itself was already written by SetState.
        byCalc.Outcome = SilaOrderCommandOutcome.Done
        Return byCalc
    End Function

    ''' <summary>قفل الأمر: Confirmed → Closed (إقرار التقفيل يُسجَّل في OrderClosedBy).</summary>
    Public Shared Function Close(connection As Data.SqlClient.SqlConnection, transaction As Data.SqlClient.SqlTransaction,
                                 orderDocType As Long, orderFatoraId As Long, actor As Long,
                                 Optional canExecute As Func(Of String, Boolean) = Nothing) As SilaOrderStateResult
        Dim context = Prepare(connection, transaction, orderDocType, orderFatoraId, "close", canExecute)
        If context.Result IsNot Nothing Then Return context.Result
        Dim current As SilaOrderState = CType(CByte(SilaOrderWorkflowSql.ToInt(context.Header("OrderState"))), SilaOrderState)
        If current = SilaOrderState.Closed Then Return Fail(SilaOrderCommandOutcome.NoChange, "الأمر مغلق من قبل.", current)
        If current <> SilaOrderState.Confirmed Then Return Fail(SilaOrderCommandOutcome.InvalidState, "يُغلق الأمر المؤكَّد فقط.", current)
        If Not context.Allow(context.ActionKey) Then Return Fail(SilaOrderCommandOutcome.PermissionDenied, "عذرًا... ليست لديك صلاحية إغلاق الأمر.", current)
        ' The actor stored in OrderClosedBy marks this as a manual close. Recalculate then keeps
        ' the order Closed even if progress drops.
        SetState(connection, transaction, orderDocType, orderFatoraId, SilaOrderState.Closed, actor)
        Return Done(SilaOrderState.Closed)
    End Function

    ''' <summary>استثناء إعادة الفتح (مُدقَّق): Closed → Confirmed.</summary>
    Public Shared Function Reopen(connection As Data.SqlClient.SqlConnection, transaction As Data.SqlClient.SqlTransaction,
                                  orderDocType As Long, orderFatoraId As Long, actor As Long,
                                  Optional canExecute As Func(Of String, Boolean) = Nothing) As SilaOrderStateResult
        Dim context = Prepare(connection, transaction, orderDocType, orderFatoraId, "reopen", canExecute)
        If context.Result IsNot Nothing Then Return context.Result
        Dim current As SilaOrderState = CType(CByte(SilaOrderWorkflowSql.ToInt(context.Header("OrderState"))), SilaOrderState)
        If current <> SilaOrderState.Closed Then Return Fail(SilaOrderCommandOutcome.InvalidState, "يُعاد فتح الأمر المغلق فقط.", current)
        If Not context.Allow(context.ActionKey) Then Return Fail(SilaOrderCommandOutcome.PermissionDenied, "عذرًا... ليست لديك صلاحية إعادة فتح الأمر.", current)
        ' Returns the order to Confirmed with OrderClosedBy cleared. Recalculate is not run here,
        ' so a fully worked order stays Confirmed until the next recalculation closes it again.
        SetState(connection, transaction, orderDocType, orderFatoraId, SilaOrderState.Confirmed, Nothing)
        Return Done(SilaOrderState.Confirmed)
    End Function

    ''' <summary>إلغاء الأمر: مسموح في Draft/Confirmed إن لم تكن له روابط استلام/فاتورة (وإلا إغلاق).</summary>
    Public Shared Function Cancel(connection As Data.SqlClient.SqlConnection, transaction As Data.SqlClient.SqlTransaction,
                                  orderDocType As Long, orderFatoraId As Long, actor As Long,
                                  Optional canExecute As Func(Of String, Boolean) = Nothing) As SilaOrderStateResult
        ' Prepare receives "close", so ActionKey, and therefore the permission checked below, is
        ' the same key that Close uses.
        Dim context = Prepare(connection, transaction, orderDocType, orderFatoraId, "close", canExecute)
        If context.Result IsNot Nothing Then Return context.Result
        Dim current As SilaOrderState = CType(CByte(SilaOrderWorkflowSql.ToInt(context.Header("OrderState"))), SilaOrderState)
        If current = SilaOrderState.Cancelled Then Return Fail(SilaOrderCommandOutcome.NoChange, "الأمر ملغى من قبل.", current)
        ' Only Draft and Confirmed orders reach the link check. Cancelled returns NoChange and
        ' Closed is refused.
        If current = SilaOrderState.Closed Then Return Fail(SilaOrderCommandOutcome.InvalidState, "لا يُلغى أمر مغلق.", current)
        ' Any link returned for this order as a source blocks cancellation, whatever its count.
        If SilaDocumentLinkService.LinksOfSource(connection, transaction, orderDocType, orderFatoraId, False).Count > 0 Then
            ' له استلام/فاتورة: الإلغاء ممنوع — الإغلاق هو المسار.
            Return Fail(SilaOrderCommandOutcome.InvalidState, "للأمر استلامات أو فواتير؛ لا يُلغى، بل يُغلق.", current)
        End If
        If Not context.Allow(context.ActionKey) Then Return Fail(SilaOrderCommandOutcome.PermissionDenied, "عذرًا... ليست لديك صلاحية إلغاء الأمر.", current)
        ' The actor is recorded in OrderClosedBy, as Close does. Recalculate leaves Cancelled
        ' orders unchanged in both branches.
        SetState(connection, transaction, orderDocType, orderFatoraId, SilaOrderState.Cancelled, actor)
        Return Done(SilaOrderState.Cancelled)
    End Function

#End Region

#Region "Internals"

    ''' <summary>
    ''' Runs the checks common to every command in a fixed order: transaction, workflow active,
    ''' order book type, lock, then header. Only IsOrderType passes here, so predecessor books are
    ''' rejected even though Recalculate handles them.
    ''' </summary>
    Private Shared Function Prepare(connection As Data.SqlClient.SqlConnection, transaction As Data.SqlClient.SqlTransaction,
                                   orderDocType As Long, orderFatoraId As Long, actionName As String,
                                   canExecute As Func(Of String, Boolean)) As CommandContext
        SilaOrderWorkflowSql.RequireTransaction(connection, transaction)
        ' Falls back to the host evaluator when no predicate is supplied. Callers can inject their
        ' own predicate to decide permissions.
        Dim context As New CommandContext With {.Allow = If(canExecute, New Func(Of String, Boolean)(AddressOf SilaOrderWorkflowHost.CanExecute))}
        If Not VelratoOrderWorkflowSettings.IsActiveFor(connection, transaction, orderDocType) Then
            context.Result = Fail(SilaOrderCommandOutcome.WorkflowOff, "دورة الأوامر غير مفعّلة لهذا الدفتر.")
            Return context
        End If
        Dim book = VelratoOrderWorkflowSettings.ReadBook(connection, transaction, orderDocType)
        If Not VelratoOrderWorkflowChain.IsOrderType(book.BookType) Then
            context.Result = Fail(SilaOrderCommandOutcome.NotAnOrder, "هذا المستند ليس أمر شراء أو بيع.")
            Return context
        End If
        ' The lock is requested before the header is read. The state that each command checks is
        ' therefore read after the lock, within the caller's transaction.
        SilaOrderWorkflowSql.LockDocument(connection, transaction, orderDocType, orderFatoraId)
        context.Header = SilaDocumentLinkService.ReadHeader(connection, transaction, orderDocType, orderFatoraId)
        If context.Header Is Nothing Then
            context.Result = Fail(SilaOrderCommandOutcome.NotFound, "الأمر غير موجود أو محذوف.")
            Return context
        End If
        context.BookType = book.BookType
        ' The key is empty when BookType <= 0. With the default predicate, an empty key makes
        ' every permission check in the commands return False.
        context.ActionKey = SilaOrderWorkflowHost.PermissionKey(book.BookType, actionName)
        Return context
    End Function

    ''' <summary>
    ''' Always writes both OrderState and OrderClosedBy. A closedBy of Nothing stores NULL and is
    ''' passed to SyncState as 0.
    ''' </summary>
    Private Shared Sub SetState(connection As Data.SqlClient.SqlConnection, transaction As Data.SqlClient.SqlTransaction,
                                orderDocType As Long, orderFatoraId As Long, state As SilaOrderState, closedBy As Long?)
        SilaOrderWorkflowSql.Execute(connection, transaction,
            "UPDATE dbo.TblFatora SET OrderState=@s,OrderClosedBy=@by " &
            "WHERE DocumentType=@d AND FatoraID=@f AND ISNULL(Del,0)<>1",
            New Object() {"@s", CType(state, Byte), "@by", If(closedBy.HasValue, CType(closedBy.Value, Object), CType(System.DBNull.Value, Object)),
                          "@d", orderDocType, "@f", orderFatoraId})
        ' The work order sync runs after the header update in the same transaction, so it sees the
        ' new state.
        SilaOrderWorkOrderService.SyncState(connection, transaction, orderDocType, orderFatoraId, If(closedBy.HasValue, closedBy.Value, 0L))
    End Sub

    ''' <summary>
    ''' The state defaults to Draft. Failures raised in Prepare, before the header is read,
    ''' therefore report Draft rather than the stored state.
    ''' </summary>
    Private Shared Function Fail(outcome As SilaOrderCommandOutcome, message As String, Optional state As SilaOrderState = SilaOrderState.Draft) As SilaOrderStateResult
        Return New SilaOrderStateResult With {.Outcome = outcome, .Message = message, .OrderState = state}
    End Function

    ''' <summary>
    ''' Done results carry no message, only the state that was just written.
    ''' </summary>
    Private Shared Function Done(state As SilaOrderState) As SilaOrderStateResult
        Return New SilaOrderStateResult With {.Outcome = SilaOrderCommandOutcome.Done, .OrderState = state}
    End Function

#End Region

End Class
