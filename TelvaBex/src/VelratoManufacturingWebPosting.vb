' Exposes the manufacturing batch document to a web layer as shared functions that each take the
' caller's open connection and transaction and hand the work to shared services. Reads call the
' services directly on con and tx. Most draft edits are wrapped in InCallerTransaction, with a
' lambda that passes only the connection string to the service, and they forward expectedSnapshot
' unchanged. Create, Save and Delete first check document 14 permissions. Preview instead checks
' the transaction, takes the posting lock and refuses documents that already have an accepted
' correction.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient

''' <summary>
''' No instance state exists here, so every member works only from its arguments and the services it
''' calls.
''' </summary>
Friend NotInheritable Class VelratoManufacturingWebPosting
    ''' <summary>
    ''' The private constructor stops anyone creating an instance, so callers can use only the
    ''' shared members.
    ''' </summary>
    Private Sub New()
    End Sub
    ''' <summary>منافذ الويب لمستند تصنيع المرمر (غرفة 14) على المنطق المشترك.
    ''' Marble Manufacturing web boundary that strictly delegates to shared services.</summary>
    Friend Shared Function Load(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long) As VelratoManufacturingBatchDocument
        ' This makes the same Load call, with True last, that SaveDraft uses to read the anchor
        ' movement before it saves.
        Return SilaManufacturingBatchService.Load(con, tx, invoice, sheet, True)
    End Function

    Friend Shared Function DocumentSnapshot(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long) As String
        ' The literal 14 and True go to the capture service, and the string it returns comes back
        ' unchanged.
        Return SilaInvoiceDocumentPostingService.CaptureSnapshot(con, tx, invoice, sheet, 14, True)
    End Function

    Friend Shared Function CreateDraft(
        con As SqlConnection,
        tx As SqlTransaction,
        invoice As Long,
        sheet As Long,
        outputs As IEnumerable(Of SilaManufacturingBatchOutput),
        mode As SilaInvoiceExpenseAllocationMode,
        rawStore As Long,
        loadRecipes As Boolean) As VelratoManufacturingBatchDocument
        ' The permission check runs before any database work, so a denied user throws before the
        ' service touches con or tx.
        If Not SilaPermissionEvaluator.CanExecuteDocument(14, "Create", True) Then
            Throw New UnauthorizedAccessException("ليس لديك إذن إنشاء مذكرة التصنيع.")
        End If
        ' Unlike the other draft edits, creation runs directly on con and tx rather than through
        ' InCallerTransaction. Nothing fills two argument slots.
        Return SilaManufacturingBatchService.CreateDraft(
            con,
            tx,
            invoice,
            sheet,
            outputs,
            mode,
            Nothing,
            rawStore,
            loadRecipes,
            Nothing)
    End Function

    Friend Shared Function SaveDraft(
        con As SqlConnection,
        tx As SqlTransaction,
        invoice As Long,
        sheet As Long,
        outputs As IEnumerable(Of SilaManufacturingBatchOutput),
        mode As SilaInvoiceExpenseAllocationMode,
        expectedSnapshot As String) As VelratoManufacturingBatchDocument
        ' The current document is loaded first on con and tx only to read AnchorMovementID, which
        ' is a Long? and may be Nothing. That value is captured and passed to SaveDraft.
        Dim anchor As Long? = SilaManufacturingBatchService.Load(
            con, tx, invoice, sheet, True).AnchorMovementID
        ' The lambda gets only the connection string, while con and tx go to InCallerTransaction.
        ' The lambda captures outputs, mode, anchor and expectedSnapshot.
        Return SilaManufacturingBatchService.InCallerTransaction(
            con,
            tx,
            Function() SilaManufacturingBatchService.SaveDraft(
                con.ConnectionString,
                invoice,
                sheet,
                outputs,
                mode,
                anchor,
                expectedSnapshot))
    End Function

    Friend Shared Function AddOutput(
        con As SqlConnection,
        tx As SqlTransaction,
        invoice As Long,
        sheet As Long,
        output As SilaManufacturingBatchOutput,
        rawStore As Long,
        loadRecipe As Boolean,
        expectedSnapshot As String) As VelratoManufacturingBatchDocument
        ' The output line, raw store and loadRecipe flag are forwarded unchanged with the
        ' snapshot.
        Return SilaManufacturingBatchService.InCallerTransaction(
            con,
            tx,
            Function() SilaManufacturingBatchService.AddOutputDraft(
                con.ConnectionString,
                invoice,
                sheet,
                output,
                rawStore,
                loadRecipe,
                expectedSnapshot))
    End Function

    Friend Shared Function ReloadOutput(
        con As SqlConnection,
        tx As SqlTransaction,
        invoice As Long,
        sheet As Long,
        output As SilaManufacturingBatchOutput,
        rawStore As Long,
        expectedSnapshot As String,
        replaceManual As Boolean) As VelratoManufacturingBatchDocument
        ' The replaceManual flag goes to the service after expectedSnapshot, in the same order the
        ' wrapper receives them.
        Return SilaManufacturingBatchService.InCallerTransaction(
            con,
            tx,
            Function() SilaManufacturingBatchService.ReloadOutputDraft(
                con.ConnectionString,
                invoice,
                sheet,
                output,
                rawStore,
                expectedSnapshot,
                replaceManual))
    End Function

    Friend Shared Function DeleteOutput(
        con As SqlConnection,
        tx As SqlTransaction,
        invoice As Long,
        sheet As Long,
        outputLineID As Long,
        expectedSnapshot As String) As VelratoManufacturingBatchDocument
        ' The output line is named only by outputLineID, and the service resolves it against
        ' invoice and sheet.
        Return SilaManufacturingBatchService.InCallerTransaction(
            con,
            tx,
            Function() SilaManufacturingBatchService.DeleteOutputDraft(
                con.ConnectionString,
                invoice,
                sheet,
                outputLineID,
                expectedSnapshot))
    End Function

    Friend Shared Function SaveContributions(
        con As SqlConnection,
        tx As SqlTransaction,
        invoice As Long,
        sheet As Long,
        contributions As IEnumerable(Of VelratoManufacturingBatchContribution),
        expectedSnapshot As String) As VelratoManufacturingBatchDocument
        ' The whole contributions sequence is handed over in one call, and this wrapper does not
        ' enumerate it.
        Return SilaManufacturingBatchService.InCallerTransaction(
            con,
            tx,
            Function() SilaManufacturingBatchService.SaveContributionsDraft(
                con.ConnectionString,
                invoice,
                sheet,
                contributions,
                expectedSnapshot))
    End Function

    Friend Shared Function AddManualContribution(
        con As SqlConnection,
        tx As SqlTransaction,
        invoice As Long,
        sheet As Long,
        outputLineID As Long,
        rawLineID As Long,
        actualBaseQuantity As Decimal,
        expectedSnapshot As String) As VelratoManufacturingBatchDocument
        ' One contribution links outputLineID to rawLineID with actualBaseQuantity, all forwarded
        ' as given.
        Return SilaManufacturingBatchService.InCallerTransaction(
            con,
            tx,
            Function() SilaManufacturingBatchService.AddManualContributionDraft(
                con.ConnectionString,
                invoice,
                sheet,
                outputLineID,
                rawLineID,
                actualBaseQuantity,
                expectedSnapshot))
    End Function

    Friend Shared Function InsertRaw(
        con As SqlConnection,
        tx As SqlTransaction,
        invoice As Long,
        sheet As Long,
        values As IDictionary(Of String, Object),
        assignedOutputLineID As Long,
        expectedSnapshot As String) As VelratoManufacturingBatchDocument
        ' The column values dictionary and the assigned output line are passed through untouched.
        Return SilaManufacturingBatchService.InCallerTransaction(
            con,
            tx,
            Function() SilaManufacturingBatchService.InsertRawDraft(
                con.ConnectionString,
                invoice,
                sheet,
                values,
                assignedOutputLineID,
                expectedSnapshot))
    End Function

    Friend Shared Function ExecuteRawMutation(
        con As SqlConnection,
        tx As SqlTransaction,
        invoice As Long,
        sheet As Long,
        mutation As Action(Of SqlConnection, SqlTransaction),
        assignedOutputLineID As Long,
        expectedSnapshot As String) As VelratoManufacturingBatchDocument
        ' The mutation delegate takes a SqlConnection and a SqlTransaction. This wrapper never
        ' calls it; the service decides which connection and transaction it gets.
        Return SilaManufacturingBatchService.InCallerTransaction(
            con,
            tx,
            Function() SilaManufacturingBatchService.ExecuteRawMutationDraft(
                con.ConnectionString,
                invoice,
                sheet,
                mutation,
                assignedOutputLineID,
                expectedSnapshot))
    End Function

    Friend Shared Function ReconcileRaw(
        con As SqlConnection,
        tx As SqlTransaction,
        invoice As Long,
        sheet As Long,
        assignedOutputLineID As Long,
        expectedSnapshot As String) As VelratoManufacturingBatchDocument
        ' Only the assigned output line and the snapshot are sent; the service rebuilds the raw
        ' rows from them.
        Return SilaManufacturingBatchService.InCallerTransaction(
            con,
            tx,
            Function() SilaManufacturingBatchService.ReconcileRawRowsDraft(
                con.ConnectionString,
                invoice,
                sheet,
                assignedOutputLineID,
                expectedSnapshot))
    End Function

    Friend Shared Function Preview(
        con As SqlConnection,
        tx As SqlTransaction,
        invoice As Long,
        sheet As Long,
        proposedApproved As Boolean,
        costAsLastPurchase As Boolean) As VelratoInventoryValuationPreview
        ' OrElse short-circuits, so a null tx throws here without reading tx.Connection. A
        ' transaction opened on a different connection also fails before any lock is taken.
        If tx Is Nothing OrElse tx.Connection IsNot con Then
            Throw New InvalidOperationException("يلزم اتصال ومعاملة المستند المفتوحة نفسها.")
        End If
        ' The posting lock is taken before the correction check so that the check and the preview
        ' see the same locked state.
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
        ' If the link table does not exist, OBJECT_ID returns NULL and the query yields 0, so the
        ' preview goes ahead. HOLDLOCK keeps the matched range locked until tx ends.
        Using effectiveCommand = New SqlCommand(
            "IF OBJECT_ID(N'dbo.TblInventoryEffectiveMovementLink',N'U') IS NULL SELECT 0 ELSE " &
            "SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblInventoryEffectiveMovementLink WITH(HOLDLOCK) " &
            "WHERE OriginFatoraID=@id AND OriginDocumentType=@sheet AND Accepted=1) THEN 1 ELSE 0 END",
            con, tx)
            effectiveCommand.Parameters.AddWithValue("@id", invoice)
            effectiveCommand.Parameters.AddWithValue("@sheet", sheet)
            ' The scalar is 1 only when an Accepted=1 link exists for this invoice and sheet. In
            ' that case the preview is refused and nothing is computed.
            If Convert.ToInt32(effectiveCommand.ExecuteScalar()) = 1 Then
                Throw New InvalidOperationException("لهذه المذكرة تصحيح معتمد؛ عدّلها أو اسحبها من البرنامج.")
            End If
        End Using
        ' The valuation preview runs inside the same con and tx while the lock is still held.
        Return SilaInventoryValuationReplayService.PreviewDecisionWithin(
            con, tx, invoice, sheet, proposedApproved, costAsLastPurchase)
    End Function

    Friend Shared Function Save(
        con As SqlConnection,
        tx As SqlTransaction,
        request As SilaInvoicePostingRequest) As VelratoInvoicePostingResult
        ' The null check must come first because the next line reads request fields.
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        ' The operation is "Approve" only when DocumentWait is 0 and ExpectedDocumentWait is 1.
        ' Any other pair, such as 1 and 1 or 0 and 0, is checked as "Edit".
        Dim operation = If(request.DocumentWait = 0 AndAlso request.ExpectedDocumentWait = 1,
                           "Approve", "Edit")
        If Not SilaPermissionEvaluator.CanExecuteDocument(14, operation, True) Then
            Throw New UnauthorizedAccessException("ليس لديك إذن هذه العملية على مذكرة التصنيع.")
        End If
        ' After the permission check passes, the whole request goes to the shared posting service
        ' on the caller's connection and transaction.
        Return SilaInvoiceDocumentPostingService.SaveManufacturingWithin(con, tx, request)
    End Function

    Friend Shared Sub Delete(
        con As SqlConnection,
        tx As SqlTransaction,
        invoice As Long,
        sheet As Long,
        actorUserNo As Long,
        expectedSnapshot As String,
        revaluationPreviewToken As String)
        ' Delete has its own permission, separate from Edit and Approve.
        If Not SilaPermissionEvaluator.CanExecuteDocument(14, "Delete", True) Then
            Throw New UnauthorizedAccessException("ليس لديك صلاحية حذف هذا المستند.")
        End If
        ' Nothing fills the sixth slot. The actor, snapshot and revaluation preview token are
        ' forwarded as received.
        VelratoInvoiceDocumentLifecycleService.Delete(
            con, tx, invoice, sheet, actorUserNo, Nothing, expectedSnapshot, revaluationPreviewToken)
    End Sub

    Friend Shared Function SyncMarbleAccrual(
        con As SqlConnection,
        tx As SqlTransaction,
        invoice As Long,
        sheet As Long,
        actorUserNo As Long,
        baseCurrencyID As Long) As SilaMarbleAccrualResult
        ' Each marble call builds a new SilaMarbleFactoryService from the connection string and
        ' actor, passing an empty Sub. The work itself still runs on the con and tx given to the
        ' method.
        Return New SilaMarbleFactoryService(
            con.ConnectionString, actorUserNo, Sub()
                                               End Sub).SynchronizeAccrual(
            con, tx, invoice, sheet, baseCurrencyID)
    End Function

    Friend Shared Sub CancelMarbleAccrual(
        con As SqlConnection,
        tx As SqlTransaction,
        invoice As Long,
        sheet As Long,
        actorUserNo As Long)
        ' Here the service is built in its own statement before the call, while the other two
        ' marble methods chain construction and call.
        Dim service = New SilaMarbleFactoryService(
            con.ConnectionString, actorUserNo, Sub()
                                               End Sub)
        ' Cancellation runs on the given con and tx and returns nothing.
        service.CancelAccrual(con, tx, invoice, sheet)
    End Sub

    Friend Shared Function SaveMarbleGroup(
        con As SqlConnection,
        tx As SqlTransaction,
        actorUserNo As Long,
        draft As VelratoMarbleGroupDraft) As VelratoMarbleSaveResult
        ' The group draft is passed whole to SaveGroup, whose result is returned directly.
        Return New SilaMarbleFactoryService(
            con.ConnectionString, actorUserNo, Sub()
                                               End Sub).SaveGroup(
            con, tx, draft)
    End Function
End Class
