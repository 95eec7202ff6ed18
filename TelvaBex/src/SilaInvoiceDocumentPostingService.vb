' Reads back and saves invoice-style documents inside serializable SQL Server transactions.
' ReadManufacturingCorrectionResult re-reads a manufacturing correction result already recorded
' under a 64-digit hex revision, and returns it only if the captured actor still saved and may
' view every native result document. Save is the public entry point: it refuses correction
' requests, delegates to SaveCore, and then notifies the backdated cost replay. SaveCore picks one
' of four routes: the effective-correction path, the manufacturing review path, manufacturing
' recalculation, or the ordinary save. It keeps commit flags so that a failure after a commit
' still returns the result, while a failure during a commit surfaces as a commit-unknown
' exception.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class SilaInvoiceDocumentPostingService
    Public Shared Function ReadManufacturingCorrectionResult(
        ByVal connectionString As String,
        ByVal invoice As Long, ByVal sheet As Long, ByVal correctionSheet As Long,
        ByVal revision As String, ByVal approved As Boolean) As VelratoInvoicePostingResult
        ' The revision must be exactly 64 uppercase hex characters, because \A and \z anchor the
        ' whole string. Lowercase digits, a trailing newline or Nothing are all rejected before
        ' any database work.
        If revision Is Nothing OrElse Not Regex.IsMatch(revision, "\A[0-9A-F]{64}\z") Then
            Throw New ArgumentException("هوية طلب التصحيح غير مكتملة.")
        End If
        ' The actor is captured once and used for every ownership and permission check below; a
        ' missing capture or an actor number of zero or less stops the read before a connection
        ' opens.
        Dim capturedActor = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If capturedActor Is Nothing OrElse capturedActor.Actor <= 0L Then
            Throw New UnauthorizedAccessException("تعذر التقاط سياق قراءة التصحيح.")
        End If
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' Serializable isolation, plus the posting read lock taken before any header is read,
            ' keeps the header, effective rows and result documents consistent for the whole read.
            Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                SilaInventoryAtomicOperations.AcquireInvoicePostingReadLock(connection, tx)
                Dim header = ReadHeader(connection, tx, invoice, sheet, 14, True, False)
                ' This request exists only to look up the known effective result; approved maps to
                ' DocumentWait 0 and draft to 1, so approved=True gives 0.
                Dim request As New SilaInvoicePostingRequest With {.FatoraID = invoice, .SheetID = sheet, .EffectiveCorrectionSheetID = correctionSheet, .DocumentWait = If(approved, 0, 1)}
                Dim effective = ReadEffectiveKnown(connection, tx, request, capturedActor.Actor, revision)
                ' When no effective result is recorded for this revision and actor, Nothing is
                ' returned before the correction sheet is even loaded.
                If effective Is Nothing Then Return Nothing
                Dim correctionHeader = Query(connection, tx, "SELECT * FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@id", New Object() {"@id", correctionSheet})
                ' The correction sheet must resolve to exactly one row, and the first
                ' authorization runs in "Known" mode without movement rows, checking only
                ' header-level scope.
                If correctionHeader.Rows.Count <> 1 OrElse Not capturedActor.AllowsManufacturingCorrection(connection, tx, header, correctionHeader.Rows(0), Nothing, Nothing, "Known", approved) Then
                    Throw New UnauthorizedAccessException("النتيجة محفوظة ولا تتوفر صلاحية قراءتها حالياً.")
                End If
                ' Effective rows are grouped by native invoice and native document type into an
                ' invariant-culture key such as "120:14", so each native result document is
                ' checked once even when it has several rows.
                For Each signature In From row In effective.Rows.Cast(Of DataRow)
                                      Let groupedInvoice = CLng(row("NativeFatoraID"))
                                      Let groupedSheet = CLng(row("NativeDocumentType"))
                                      Group row By Key = groupedInvoice.ToString(CultureInfo.InvariantCulture) & ":" & groupedSheet.ToString(CultureInfo.InvariantCulture) Into Group
                    Dim firstRow = signature.Group.First()
                    Dim resultHeader = Query(connection, tx, "SELECT * FROM dbo.TblFatora WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet", New Object() {"@id", firstRow("NativeFatoraID"), "@sheet", firstRow("NativeDocumentType")})
                    ' Each result header must exist exactly once and carry SaveUser equal to the
                    ' captured actor; a null SaveUser is refused rather than treated as a match.
                    If resultHeader.Rows.Count <> 1 OrElse resultHeader.Rows(0).IsNull("SaveUser") OrElse CLng(resultHeader.Rows(0)("SaveUser")) <> capturedActor.Actor Then
                        Throw New UnauthorizedAccessException("تغير مالك النتيجة المحفوظة؛ لم تُعرض بهوية مالك مفترضة.")
                    End If
                    For Each fieldName In {"StoreID", "BranchID"}
                        ' StoreID and BranchID are compared only when the source header has that
                        ' column; a result header lacking the column, or holding a value that
                        ' EffectiveCellEquals rejects, refuses the read.
                        If header.Table.Columns.Contains(fieldName) AndAlso (Not resultHeader.Columns.Contains(fieldName) OrElse Not SilaInvoiceDocumentPostingService.EffectiveCellEquals(resultHeader.Rows(0)(fieldName), header(fieldName))) Then
                            Throw New UnauthorizedAccessException("تغير نطاق رأس النتيجة المحفوظة.")
                        End If
                    Next
                    Dim resultMovements = Query(connection, tx, "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet", New Object() {"@id", firstRow("NativeFatoraID"), "@sheet", firstRow("NativeDocumentType")})
                    ' The second authorization passes this result's movement rows, so scope is
                    ' rechecked at movement level for each native document.
                    If Not capturedActor.AllowsManufacturingCorrection(connection, tx, header, correctionHeader.Rows(0), resultMovements, Nothing, "Known", approved) Then
                        Throw New UnauthorizedAccessException("تغير نطاق عرض النتيجة المحفوظة.")
                    End If
                Next
                Dim result As New VelratoInvoicePostingResult With {.EffectiveCorrection = True, .EffectiveDesiredApproved = approved, .EffectiveKnownPreviously = True, .EffectivePresentationAllowed = True, .EffectiveRevision = revision, .EffectiveNativeResults = effective}
                ' The snapshot and QaidID come from the source document read at the start, not
                ' from the native results; the commit then ends the read transaction and releases
                ' its locks.
                result.DocumentSnapshot = CaptureSnapshot(connection, tx, invoice, sheet, 14, False)
                result.BecameDraft = True
                result.QaidID = Convert.ToInt64(Number(header, "QaidID"))
                tx.Commit()
                Return result
            End Using
        End Using
    End Function

    ''' <summary>
    ''' beforeCommit is handed to SaveCore, which invokes it inside the transaction on some paths,
    ''' so an exception from it rolls those paths back.
    ''' </summary>
    Public Shared Function Save(ByVal connectionString As String, ByVal request As SilaInvoicePostingRequest, Optional ByVal beforeCommit As Action = Nothing) As VelratoInvoicePostingResult
        ' الحفظ العام اقترن بحقائق فوترة تتجاوز منشأة الحركة الأصلية. مصادر الحفظ
        ' القديمة لا تملك هويتي التّصحيح الظاهرة بدون توسيع فجوة provenance، لذلك يرفض
        ' هذا المسار ويُوجَّه إلى الحفظ الخاص للصف الذي يكتب طبقة الحركة.
        If request IsNot Nothing AndAlso request.EffectiveCorrectionSheetID > 0L Then
            Throw New InvalidOperationException("مسار التصحيح العام لم يكتمل تأهيله؛ المسودة لم تتغير.")
        End If
        Dim result = SaveCore(connectionString, request, beforeCommit)
        Try
            ' Notification runs after SaveCore has committed and outside its transaction; its
            ' exceptions are swallowed, so the save is still reported as done. A negative current
            ' user number is clamped to 0.
            SilaBackdatedCostReplay.NotifySaved(connectionString, request.FatoraID, request.SheetID, Math.Max(0L, VelratoWorkspaceAuthorizationService.CurrentUserNumber()))
        Catch
        End Try
        Return result
    End Function

    ''' <summary>
    ''' effectiveActor, effectiveAuthorize and afterEffectiveKnownCommit are used only on the
    ''' correction path; Save leaves them at their defaults.
    ''' </summary>
    Private Shared Function SaveCore(ByVal connectionString As String, ByVal request As SilaInvoicePostingRequest, ByVal beforeCommit As Action, Optional ByVal effectiveActor As Long = -1L, Optional ByVal effectiveAuthorize As Func(Of SqlConnection, SqlTransaction, DataRow, DataRow, DataTable, DataTable, String, Boolean) = Nothing, Optional ByVal afterEffectiveKnownCommit As Action = Nothing) As VelratoInvoicePostingResult
        ' Only form types 2, 4 and 14 with positive invoice and sheet IDs are accepted.
        If request Is Nothing OrElse request.FatoraID <= 0 OrElse request.SheetID <= 0 OrElse (request.FormType <> 2 AndAlso request.FormType <> 4 AndAlso request.FormType <> 14) Then
            Throw New ArgumentException("بيانات المستند غير صحيحة.")
        End If
        If request.EffectiveCorrectionSheetID > 0L Then
            ' Correction requests are replaced by a copy, and everything below works on that copy.
            request = CopyEffectiveSaveRequest(request)
        End If
        Dim result As New VelratoInvoicePostingResult()
        ' The committed flags mean a commit succeeded, so the catch blocks return the result
        ' instead of throwing. The unknown flags are set just before Commit, so an exception
        ' thrown while committing becomes a commit-unknown exception.
        Dim effectiveCommitted = False, reviewCommitted = False, reviewCommitUnknown = False, effectiveCommitUnknown = False
        Dim operationRevision As String = Nothing
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                    Dim batchWriter As IDisposable = Nothing
                    Try
                        ' Session context info is set for the duration of the save; the Finally
                        ' block resets it whatever the outcome.
                        Execute(connection, tx, "SET CONTEXT_INFO 0x53494C415F494E564F4943455F504F5354")
                        Dim header = ReadHeader(connection, tx, request.FatoraID, request.SheetID, request.FormType, request.EffectiveCorrectionSheetID > 0L, True)
                        If request.EffectiveCorrectionSheetID <= 0L Then
                            If request.FormType = 14 Then AssertManufacturingSourceRevisionRequired(connection, tx, request.FatoraID, request.SheetID)
                            ' Plain saves require DocumentWait and the snapshot to match what the
                            ' caller loaded, so a concurrent change throws instead of being
                            ' overwritten; manufacturing saves also need a source revision first.
                            If Number(header, "DocumentWait") <> request.ExpectedDocumentWait Then Throw New InvalidOperationException("تغيرت حالة المستند؛ أعد تحميله قبل الحفظ.")
                            AssertSnapshot(connection, tx, request.FatoraID, request.SheetID, request.FormType, request.ExpectedDocumentSnapshot)
                        End If
                        If request.EffectiveCorrectionSheetID > 0L Then
                            ' The revision is computed before saving so that a commit-unknown
                            ' exception can carry it to the caller.
                            operationRevision = EffectiveOperationRevision(request, effectiveActor)
                            result = SaveEffectiveWithin(connection, tx, header, request, effectiveActor, effectiveAuthorize, beforeCommit)
                            If result.EffectiveKnownPreviously Then
                                ' An already-known result returns without committing; disposing
                                ' the uncommitted transaction rolls back any work done during the
                                ' lookup.
                                effectiveCommitted = True
                                Return result
                            End If
                            ' Fail-closed: once the SQL commit is attempted, any infrastructure
                            ' error can mean the transaction already committed but the caller did
                            ' not receive success. Recovery is the only safe UI action, not retry.
                            If result.NeedsReview Then
                                reviewCommitUnknown = True
                            Else
                                effectiveCommitUnknown = True
                            End If
                            tx.Commit()
                            If result.NeedsReview Then
                                reviewCommitted = True
                            Else
                                effectiveCommitted = True
                            End If
                            ' If this callback throws after the commit, the committed flag makes
                            ' the catch return the result rather than an error.
                            If afterEffectiveKnownCommit IsNot Nothing Then afterEffectiveKnownCommit.Invoke()
                            Return result
                        End If
                        ' Form 14 without outputs does not take the manufacturing route and goes
                        ' straight to the ordinary save.
                        Dim isManufacturing = request.FormType = 14 AndAlso request.ManufacturingOutputs IsNot Nothing
                        If isManufacturing Then
                            ' The batch writer lives inside this transaction and is disposed
                            ' before every commit and in the catch.
                            batchWriter = SilaManufacturingBatchService.EnterBatchWriter(connection, tx)
                            ' The preview token is validated whenever the approved state (wait 0)
                            ' is involved on either side.
                            If request.DocumentWait = 0 OrElse request.ExpectedDocumentWait = 0 Then SilaInventoryValuationReplayService.ValidatePreview(connection, tx, request.FatoraID, request.SheetID, request.RevaluationPreviewToken)
                            ' Moving from draft (1) to approved (0) previews the valuation first;
                            ' when source review is needed, a review record is committed instead
                            ' of approving.
                            If request.DocumentWait = 0 AndAlso request.ExpectedDocumentWait = 1 Then
                                Dim preview = SilaInventoryValuationReplayService.PreviewDecisionWithin(connection, tx, request.FatoraID, request.SheetID, True, request.CostAsLastPurchase)
                                If preview.NeedsSourceReview Then
                                    result = RecordSavedManufacturingReviewWithin(connection, tx, header, request, preview, beforeCommit)
                                    batchWriter.Dispose()
                                    batchWriter = Nothing
                                    reviewCommitUnknown = True
                                    tx.Commit()
                                    reviewCommitted = True
                                    Return result
                                End If
                            End If
                            ' Any manufacturing save that ends approved must find the batch
                            ' unchanged.
                            If request.DocumentWait = 0 Then AssertApprovedBatchUnchanged(connection, tx, header, request)
                            ' Approved to approved means a recalculation: Apply rewrites the
                            ' valuation, and the header is re-read so the totals below reflect
                            ' Apply's changes.
                            If request.ExpectedDocumentWait = 0 AndAlso request.DocumentWait = 0 Then
                                VelratoManufacturingDemandService.ValidateReservedSources(connection, tx, request.FatoraID, request.SheetID, False)
                                SilaInventoryValuationReplayService.Apply(connection, tx, request.FatoraID, request.SheetID, True, request.CostAsLastPurchase, VelratoWorkspaceAuthorizationService.CurrentUserNumber(), SilaInventoryValuationReplayService.TokenAllowsLockedRewrite(request.RevaluationPreviewToken))
                                header = Query(connection, tx, "SELECT * FROM dbo.TblFatora WHERE FatoraID=@invoice AND DocumentType=@sheet", New Object() {"@invoice", request.FatoraID, "@sheet", request.SheetID}).Rows(0)
                                Dim batch = SilaManufacturingBatchService.Load(connection, tx, request.FatoraID, request.SheetID, True)
                                result.ManufacturingOutputs = batch.Outputs
                                result.QaidID = Convert.ToInt64(Number(header, "QaidID"))
                                result.PreservedApprovedState = True
                                result.OutputBaseTotal = batch.Outputs.Sum(Function(o) o.InventoryCostTotal)
                                result.ExpenseBaseTotal = batch.Outputs.Sum(Function(o) o.ExpenseAllocated)
                                ' The base output total is converted to document currency by
                                ' dividing by CurrSarf, so 1500 at a rate of 3.75 gives 400 before
                                ' Money rounds it.
                                result.OutputCurrencyTotal = Money(result.OutputBaseTotal / Number(header, "CurrSarf"))
                                result.BaseTotal = Number(header, "FatoraTotal")
                                result.BaseDiscount = Number(header, "FatoraAlkhasm")
                                result.BaseNet = Number(header, "FatoraAlsafy")
                                result.AccountID = Convert.ToInt64(Number(header, "TreeID"))
                                result.AccountCurrencyID = Convert.ToInt64(Number(header, "CurrID"))
                                result.AccountBalance = SilaInventoryAtomicOperations.ReadAccountBalance(result.AccountID, result.AccountCurrencyID, request.BaseCurrencyID, connection, tx)
                                result.DocumentSnapshot = CaptureSnapshot(connection, tx, request.FatoraID, request.SheetID, 14, True)
                                ' The operation is logged with the caller's expected snapshot as
                                ' "before" and the freshly captured snapshot as "after".
                                RecordManufacturingOperation(connection, tx, request.FatoraID, request.SheetID, "إعادة احتساب التصنيع", request.ExpectedDocumentSnapshot, result.DocumentSnapshot)
                                If beforeCommit IsNot Nothing Then beforeCommit.Invoke()
                                batchWriter.Dispose()
                                batchWriter = Nothing
                                tx.Commit()
                                Return result
                            End If
                        End If
                        ' Every remaining case lands here: forms 2 and 4, form 14 without outputs,
                        ' and manufacturing saves that are not approved-to-approved and need no
                        ' review.
                        SaveOrdinaryWithin(connection, tx, request, header, isManufacturing, result, beforeCommit)
                        If batchWriter IsNot Nothing Then
                            batchWriter.Dispose()
                            batchWriter = Nothing
                        End If
                        tx.Commit()
                    Catch ex As Exception
                        If batchWriter IsNot Nothing Then
                            batchWriter.Dispose()
                            batchWriter = Nothing
                        End If
                        Try
                            tx.Rollback()
                        Catch
                        End Try
                        ' Rollback errors are ignored. A transaction that is already committed
                        ' returns its result; otherwise a pending commit maps to its
                        ' commit-unknown exception, and anything else is rethrown unchanged.
                        If effectiveCommitted OrElse reviewCommitted Then
                            Return result
                        End If
                        If effectiveCommitUnknown Then Throw New VelratoManufacturingEffectiveCommitUnknownException(request, operationRevision, ex)
                        If reviewCommitUnknown Then Throw New SilaManufacturingReviewCommitUnknownException(ex)
                        Throw
                    Finally
                        Try
                            ' The reset runs on every exit, with no transaction, and its errors
                            ' are swallowed so they never replace the real outcome.
                            Execute(connection, Nothing, "SET CONTEXT_INFO 0x00")
                        Catch
                        End Try
                    End Try
                End Using
            End Using
        Catch
            ' The outer catch also covers opening and disposing the connection, so a disposal
            ' error after a commit still returns the result.
            If effectiveCommitted OrElse reviewCommitted Then Return result
            Throw
        End Try
        ' Reached after the ordinary path commits.
        Return result
    End Function

End Class
