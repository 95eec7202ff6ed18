' Soft-deletes or restores an invoice-style document together with its journal entry, then
' refreshes the stock and account balances it touched, all inside one SQL Server transaction. The
' connection-string overloads open a serializable transaction, run ChangeState, commit, and then
' notify SilaBackdatedCostReplay. The overloads that take a connection and transaction leave
' commit, rollback and notification to the caller. ChangeState checks the header state and hands
' form-type 14 documents that have an accepted effective-movement link to
' SilaInvoiceDocumentPostingService; for other documents it updates TblFatora, TblQaid, TblQaidNo
' and TblFatoraCostSource, then refreshes stock, item cost and accounts. Every statement goes
' through Read, Execute and Command, which bind the same parameter set.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Holds only shared members, and the private constructor blocks instances.
''' </summary>
Public NotInheritable Class VelratoInvoiceDocumentLifecycleService
    Private Sub New()
    End Sub

    Public Shared Sub Delete(connectionString As String, invoice As Long, sheet As Long, userID As Long, Optional beforeCommit As System.Action = Nothing, Optional occurredAt As Date? = Nothing, Optional expectedSnapshot As String = Nothing, Optional revaluationPreviewToken As String = Nothing)
        ' ChangeState returns Nothing on its own path, so result is set only when the
        ' effective-lifecycle call returns a value, and only then do the flags below change how an
        ' exception is reported.
        Dim result As VelratoInvoicePostingResult = Nothing
        ' Set after ChangeState finishes but before Commit, so true with
        ' effectiveTerminalCommitted still false means the commit itself failed or its outcome is
        ' unknown.
        Dim supplierPaymentTerminalCommitted = False
        Dim effectiveTerminalCommitted = False
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' Serializable isolation together with the UPDLOCK,HOLDLOCK hints in ChangeState
                ' keeps the rows that were read unchanged until commit.
                Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                    Try
                        result = ChangeState(connection, tx, invoice, sheet, userID, If(occurredAt, Date.Now), False,
                                             expectedSnapshot, revaluationPreviewToken, beforeCommit, False)
                        supplierPaymentTerminalCommitted = True
                        tx.Commit()
                        effectiveTerminalCommitted = True
                        ' بعد نجاح الكومت: إخطار إعادة الحساب الخلفي.
                        ' لا يفشل إخطاره العملية المؤكدة.
                        Try
                            SilaBackdatedCostReplay.NotifySaved(connectionString, invoice, sheet, System.Math.Max(0L, userID))
                        Catch
                        End Try
                    Catch
                        ' Rollback errors are swallowed so the original exception is rethrown.
                        ' After a successful commit the rollback call fails and is ignored as
                        ' well.
                        Try : tx.Rollback() : Catch : End Try
                        Throw
                    End Try
                End Using
            End Using
        Catch ex As Exception
            If result IsNot Nothing Then
                ' An exception after a confirmed commit, such as one raised while disposing the
                ' transaction or connection, is dropped when a result exists, because the change
                ' is already durable.
                If effectiveTerminalCommitted Then
                    Return
                ElseIf supplierPaymentTerminalCommitted Then
                    ' The commit was attempted but not confirmed, so the caller gets an exception
                    ' carrying the invoice, sheet and effective revision instead of a plain
                    ' failure.
                    Throw New VelratoManufacturingEffectiveCommitUnknownException(
                        New SilaInvoicePostingRequest With {.FatoraID = invoice, .SheetID = sheet}, result.EffectiveRevision, ex)
                End If
            End If
            Throw
        End Try
    End Sub

    Public Shared Sub RestoreAsDraft(connectionString As String, invoice As Long, sheet As Long, userID As Long, Optional beforeCommit As System.Action = Nothing, Optional occurredAt As Date? = Nothing, Optional expectedSnapshot As String = Nothing)
        Dim result As VelratoInvoicePostingResult = Nothing
        Dim supplierPaymentTerminalCommitted = False
        Dim effectiveTerminalCommitted = False
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                    Try
                        ' Same flow as Delete, except restore is True and no revaluation preview
                        ' token is passed.
                        result = ChangeState(connection, tx, invoice, sheet, userID, If(occurredAt, Date.Now), True,
                                             expectedSnapshot, Nothing, beforeCommit, False)
                        supplierPaymentTerminalCommitted = True
                        tx.Commit()
                        effectiveTerminalCommitted = True
                        ' بعد نجاح الكومت: إخطار إعادة الحساب الخلفي.
                        ' لا يفشل إخطاره العملية المؤكدة.
                        Try
                            SilaBackdatedCostReplay.NotifySaved(connectionString, invoice, sheet, System.Math.Max(0L, userID))
                        Catch
                        End Try
                    Catch
                        Try : tx.Rollback() : Catch : End Try
                        Throw
                    End Try
                End Using
            End Using
        Catch ex As Exception
            If result IsNot Nothing Then
                If effectiveTerminalCommitted Then
                    Return
                ElseIf supplierPaymentTerminalCommitted Then
                    Throw New VelratoManufacturingEffectiveCommitUnknownException(
                        New SilaInvoicePostingRequest With {.FatoraID = invoice, .SheetID = sheet}, result.EffectiveRevision, ex)
                End If
            End If
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' No beforeCommit hook is accepted here. Any exception propagates with the caller's
    ''' transaction left open for the caller to roll back.
    ''' </summary>
    Public Shared Sub Delete(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, userID As Long, Optional occurredAt As Date? = Nothing, Optional expectedSnapshot As String = Nothing, Optional revaluationPreviewToken As String = Nothing)
        ' المعاملة المُمررة يمتلكها المستدعي. حدود إخطار إعادة الحساب
        ' يمتلكها المستدعي أيضاً — لا تُلتقط داخل المعاملة.
        ChangeState(con, tx, invoice, sheet, userID, If(occurredAt, Date.Now), False, expectedSnapshot, revaluationPreviewToken, Nothing, False)
    End Sub

    Public Shared Sub RestoreAsDraft(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, userID As Long, Optional occurredAt As Date? = Nothing, Optional expectedSnapshot As String = Nothing)
        ' المعاملة المُمررة يمتلكها المستدعي. حدود إخطار إعادة الحساب
        ' يمتلكها المستدعي أيضاً — لا تُلتقط داخل المعاملة.
        ChangeState(con, tx, invoice, sheet, userID, If(occurredAt, Date.Now), True, expectedSnapshot, Nothing, Nothing, False)
    End Sub

    ' تعليق مستند مرحَّل وإعادته كمسودة داخل معاملة قائمة.
    Friend Shared Sub SuspendWithin(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, userID As Long)
        ' Runs with restore=True and suspendOnly=True. The document must be neither deleted nor
        ' waiting and must not be form type 14, so it takes the restore UPDATE, which sets
        ' DocumentWait=1 and removes the journal lines.
        ChangeState(con, tx, invoice, sheet, userID, Date.Now, True, Nothing, Nothing, Nothing, True)
    End Sub

    Private Shared Function ChangeState(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long, userID As Long, stamp As Date, restore As Boolean, expectedSnapshot As String, revaluationPreviewToken As String, Optional beforeCommit As System.Action = Nothing, Optional suspendOnly As Boolean = False) As VelratoInvoicePostingResult
        ' The transaction must belong to this very connection object, because every command is
        ' created on con with tx attached.
        If con Is Nothing OrElse con.State <> ConnectionState.Open OrElse tx Is Nothing OrElse tx.Connection IsNot con Then Throw New InvalidOperationException("يلزم اتصال ومعاملة المستند المفتوحة نفسها.")
        If invoice <= 0 OrElse sheet <= 0 OrElse userID < 0 Then Throw New ArgumentException("بيانات المستند أو المستخدم غير صحيحة.")
        ' Called before the header read, so the header and every later read run after this lock is
        ' held.
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
        ' The join restricts the document to a sheet whose form type is 1, 2, 3, 4 or 14. Any
        ' other type, or a missing row, yields zero rows and the error below.
        Dim head = Read(con, tx, "SELECT f.*,s.DocumentType AS DocumentFormType FROM dbo.TblFatora f WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet AND s.DocumentType IN(1,2,3,4,14)", invoice, sheet).Rows
        If head.Count <> 1 Then Throw New InvalidOperationException("المستند غير موجود أو لا يخص دفتر بيع أو مردود أو مشتريات أو تصنيع.")
        ' A non-Nothing snapshot must match the current one ordinally; any change made in another
        ' session since the caller loaded it raises a concurrency error.
        If expectedSnapshot IsNot Nothing AndAlso Not String.Equals(expectedSnapshot, SilaInvoiceDocumentPostingService.CaptureSnapshot(con, tx, invoice, sheet, CInt(Number(head(0), "DocumentFormType")), True), StringComparison.Ordinal) Then
            Throw New DBConcurrencyException("تغير المستند في جلسة أخرى؛ أعد تحميله قبل الحذف أو الاسترجاع.")
        End If
        If suspendOnly Then
            If Number(head(0), "Del") <> 0D OrElse Number(head(0), "DocumentWait") <> 0D OrElse Number(head(0), "DocumentFormType") = 14D Then
                Throw New InvalidOperationException("تغيرت حالة المستند؛ أعد تحميله قبل التعليق.")
            End If
        End If
        ' State rules: restore needs Del=1; delete needs Del not 1 and DocumentWait=1, so a posted
        ' document has to be suspended before it can be deleted.
        If restore AndAlso Not suspendOnly AndAlso Number(head(0), "Del") <> 1D Then Throw New InvalidOperationException("المستند ليس محذوفاً؛ أعد تحميله قبل الاسترجاع.")
        If Not restore AndAlso Number(head(0), "Del") = 1D Then Throw New InvalidOperationException("المستند محذوف بالفعل؛ أعد تحميله.")
        If Not restore AndAlso Number(head(0), "DocumentWait") <> 1D Then Throw New InvalidOperationException("علّق المستند قبل حذفه.")
        ' The scalar is 0 when the link table does not exist, so such databases always fall
        ' through to the local path below.
        If CInt(Number(head(0), "DocumentFormType")) = 14 AndAlso CInt(ScalarEffectiveOrigin(con, tx, invoice, sheet)) <> 0 Then
            Return SilaInvoiceDocumentPostingService.ChangeEffectiveLifecycleNativeWithin(con, tx, invoice, sheet, userID, restore, stamp, expectedSnapshot, revaluationPreviewToken, beforeCommit)
        End If
        Dim qaidID = CLng(Number(head(0), "QaidID"))
        ' A QaidID of 0 or less means there is no journal header. Otherwise the header must point
        ' back to this invoice and sheet, and a nonzero QaidDon is rejected.
        If qaidID > 0 Then
            Dim pointer = Read(con, tx, "SELECT * FROM dbo.TblQaidNo WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@qaid", invoice, sheet, qaidID).Rows
            If pointer.Count <> 1 OrElse Number(pointer(0), "DocumentID") <> invoice OrElse Number(pointer(0), "DocumentType") <> sheet OrElse Number(pointer(0), "QaidDon") <> 0D Then Throw New InvalidOperationException("قيد المستند مفقود أو مقفل أو مرتبط بمستند آخر؛ لم تتغير البيانات.")
        End If
        ' Collects lines tied either to the header or to the document, so a mismatched line is
        ' caught by the loop below. Example: qaidID 7 and a line with QaidID 7 but another
        ' DocumentID throws.
        Dim entries = Read(con, tx, "SELECT * FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE (@qaid>0 AND QaidID=@qaid) OR(DocumentID=@invoice AND DocumentType=@sheet)", invoice, sheet, qaidID)
        For Each r As DataRow In entries.Rows
            If Number(r, "QaidID") <> qaidID OrElse Number(r, "DocumentID") <> invoice OrElse Number(r, "DocumentType") <> sheet Then Throw New InvalidOperationException("يوجد قيد لا يطابق هوية المستند؛ راجعه قبل الحذف أو الاسترجاع.")
        Next
        ' With qaidID 0, lines with QaidID 0 pass the loop, but any such line still stops the
        ' change here.
        If qaidID = 0 AndAlso entries.Rows.Count > 0 Then Throw New InvalidOperationException("المستند بلا رأس قيد صحيح وله سطور مالية؛ راجع ربط القيد أولاً.")
        ' The item/store pairs are read and locked before any update, so the stock refresh later
        ' covers exactly the document's movements.
        Dim affected = Read(con, tx, "SELECT DISTINCT ItemID,StoreID FROM dbo.TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet ORDER BY ItemID,StoreID", invoice, sheet)
        Dim manufacturingMode = CInt(Number(head(0), "DocumentFormType")) = 14 AndAlso SilaManufacturingBatchService.IsAvailable(con, tx)
        ' The before snapshot is taken before any write, so it can be paired with the after
        ' snapshot recorded at the end.
        Dim manufacturingBeforeSnapshot = If(manufacturingMode, SilaInvoiceDocumentPostingService.CaptureSnapshot(con, tx, invoice, sheet, 14, True), Nothing)
        Using If(manufacturingMode, SilaManufacturingBatchService.EnterBatchWriter(con, tx), Nothing)
            If manufacturingMode AndAlso Not restore AndAlso Number(head(0), "DocumentWait") <> 1D Then
                SilaInvoiceDocumentPostingService.AssertNoConsumedJournalSource(con, tx, invoice, sheet, qaidID)
                SilaInventoryValuationReplayService.ValidatePreview(
                    con, tx, invoice, sheet, revaluationPreviewToken)
                ' A missing settings row or a null value counts as CostAsSarShra off.
                Dim mfgSettings = Read(con, tx,
                     "SELECT TOP(1) ISNULL(CostAsSarShra,0) AS CostAsSarShra FROM dbo.TblProgSetting",
                     invoice, sheet)
                SilaInventoryValuationReplayService.Apply(
                    con, tx, invoice, sheet, False,
                    mfgSettings.Rows.Count > 0 AndAlso Number(mfgSettings.Rows(0), "CostAsSarShra") <> 0D,
                    userID, SilaInventoryValuationReplayService.TokenAllowsLockedRewrite(
                        revaluationPreviewToken))
            End If
            If restore Then
                ' Builds the SET list only from columns present in the header row. Example: if
                ' only CurrFatoraAlmadfo and FatoraAlbaqy exist, the text becomes
                ' ",CurrFatoraAlmadfo=0,FatoraAlbaqy=0".
                Dim currentOnly As String() = {"CurrFatoraAlmadfo", "CurrFatoraAlmadfoCard", "CurrFatoraAlbaqy"}
                Dim historical As String() = {"FatoraAlmadfo", "FatoraAlmadfoCard", "FatoraAlbaqy"}
                Dim settlementFields = String.Join("", currentOnly.Concat(historical).Where(Function([field]) head(0).Table.Columns.Contains([field])).Select(Function([field]) "," & [field] & "=0"))
                ' Restore makes the document a waiting draft, physically deletes its journal
                ' lines, keeps the journal header as waiting, and flags cost sources Del=1.
                Execute(con, tx, "UPDATE dbo.TblFatora SET Del=0,DocumentWait=1" & settlementFields & ",EditUser=@user,EditDate=@date,EditTime=@time WHERE FatoraID=@invoice AND DocumentType=@sheet; DELETE dbo.TblQaid WHERE QaidID=@qaid AND DocumentID=@invoice AND DocumentType=@sheet; UPDATE dbo.TblQaidNo SET Del=0,DocumentWait=1,EditUser=@user,EditDate=@date,EditTime=@time WHERE QaidID=@qaid AND DocumentID=@invoice AND DocumentType=@sheet; UPDATE dbo.TblFatoraCostSource SET Del=1 WHERE FatoraID=@invoice AND DocumentType=@sheet;", invoice, sheet, qaidID, userID, stamp)
            Else
                ' Delete only flags rows Del=1 and stamps the delete user, date and time, so the
                ' document, its journal lines and its header stay in place.
                Execute(con, tx, "UPDATE dbo.TblFatora SET Del=1,DeleteUser=@user,DeleteDate=@date,DeleteTime=@time WHERE FatoraID=@invoice AND DocumentType=@sheet; UPDATE dbo.TblQaid SET Del=1 WHERE QaidID=@qaid AND DocumentID=@invoice AND DocumentType=@sheet; UPDATE dbo.TblQaidNo SET Del=1,DeleteUser=@user,DeleteDate=@date,DeleteTime=@time WHERE QaidID=@qaid AND DocumentID=@invoice AND DocumentType=@sheet; UPDATE dbo.TblFatoraCostSource SET Del=1 WHERE FatoraID=@invoice AND DocumentType=@sheet;", invoice, sheet, qaidID, userID, stamp)
            End If
            ' The last flag is Not restore, so delete passes True and restore passes False.
            If manufacturingMode Then SilaManufacturingBatchService.SetDemandState(con, tx, invoice, sheet, False, Not restore)
            ' The column is checked first because Number reads the column by name and a missing
            ' one raises an error.
            If head(0).Table.Columns.Contains("HasMarbleDetails") AndAlso Number(head(0), "HasMarbleDetails") = 1D Then
                Dim marbleSvc = New SilaMarbleFactoryService(con.ConnectionString, userID, New System.Action(Sub()
                                                                                                        End Sub))
                marbleSvc.CancelAccrual(con, tx, invoice, sheet)
            End If
            ' Form types 1 and 3 also cancel their marble waste records inside the same
            ' transaction.
            If Number(head(0), "DocumentFormType") = 1D OrElse Number(head(0), "DocumentFormType") = 3D Then SilaMarbleWaste.CancelWithin(con, tx, invoice, sheet, userID)
            ' Uses the pairs captured before the updates, and returns the item IDs that the cost
            ' loop walks.
            Dim itemIDs = SilaInventoryAtomicOperations.RefreshStockScope(affected, con, tx, Not manufacturingMode, invoice, sheet, False, False)
            If manufacturingMode Then
                Dim settingsCost = Read(con, tx,
                    "SELECT TOP(1) ISNULL(CostAsSarShra,0) AS CostAsSarShra " &
                    "FROM dbo.TblProgSetting", invoice, sheet)
                For Each itemID In itemIDs
                    Dim costResult = SilaItemCostService.RefreshItem(
                        con, tx, itemID,
                        settingsCost.Rows.Count > 0 AndAlso Number(
                            settingsCost.Rows(0), "CostAsSarShra") <> 0D)
                    ' Any failed item cost refresh throws, which rolls back every earlier write in
                    ' the transaction.
                    If Not costResult.Success Then
                        Throw New InvalidOperationException(costResult.ErrorMessage)
                    End If
                    If Not costResult.HasCostSource Then
                        SilaInvoiceDocumentPostingService.ClearWithdrawnManufacturingCost(
                            con, tx, invoice, sheet, itemID)
                    End If
                Next
            End If
            ' Distinct TreeID values from the journal lines read earlier; a null or non-positive
            ' account aborts the change before it is refreshed.
            Dim accounts = entries.DefaultView.ToTable(True, "TreeID")
            For Each a As DataRow In accounts.Rows
                If Number(a, "TreeID") <= 0 Then Throw New InvalidOperationException("أحد حسابات قيد المستند غير صحيح؛ لم تتغير البيانات.")
                SilaInventoryAtomicOperations.RefreshAccount(CLng(Number(a, "TreeID")), con, tx)
            Next
            If manufacturingMode Then SilaInvoiceDocumentPostingService.RecordManufacturingOperation(con, tx, invoice, sheet, If(restore, "استعادة التصنيع كمسودة", "حذف التصنيع"), manufacturingBeforeSnapshot, SilaInvoiceDocumentPostingService.CaptureSnapshot(con, tx, invoice, sheet, 14, True))
        End Using
        ' Runs inside the transaction after all writes, so an exception here rolls everything back
        ' in the connection-string overloads.
        If beforeCommit IsNot Nothing Then beforeCommit()
        Return Nothing
    End Function

    Private Shared Function ScalarEffectiveOrigin(con As SqlConnection, tx As SqlTransaction, invoice As Long, sheet As Long) As Object
        ' HOLDLOCK keeps the existence answer stable until the transaction ends.
        Using cmd As New SqlCommand("IF OBJECT_ID(N'dbo.TblInventoryEffectiveMovementLink',N'U') IS NULL SELECT 0 ELSE SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblInventoryEffectiveMovementLink WITH(HOLDLOCK) WHERE OriginFatoraID=@id AND OriginDocumentType=@sheet AND Accepted=1) THEN 1 ELSE 0 END", con, tx)
            cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = invoice
            cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            Return cmd.ExecuteScalar()
        End Using
    End Function
    Private Shared Function Number(row As DataRow, name As String) As Decimal
        ' Null becomes 0, so a null Del or DocumentWait reads as 0 in every state check.
        Return If(row.IsNull(name), 0D, Convert.ToDecimal(row(name), CultureInfo.InvariantCulture))
    End Function
    Private Shared Function Command(con As SqlConnection, tx As SqlTransaction, sql As String, invoice As Long, sheet As Long, qaid As Long, userID As Long, stamp As Date) As SqlCommand
        ' All statements get a 120-second timeout.
        Dim cmd As New SqlCommand(sql, con, tx) With {.CommandTimeout = 120}
        cmd.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
        cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
        cmd.Parameters.Add("@qaid", SqlDbType.BigInt).Value = qaid
        cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = userID
        cmd.Parameters.Add("@date", SqlDbType.Date).Value = stamp.Date
        ' Scale 7 keeps the full TimeSpan precision of the time of day.
        cmd.Parameters.Add("@time", SqlDbType.Time).Scale = 7 : cmd.Parameters("@time").Value = stamp.TimeOfDay
        Return cmd
    End Function
    Private Shared Function Read(con As SqlConnection, tx As SqlTransaction, sql As String, invoice As Long, sheet As Long, Optional qaid As Long = 0) As DataTable
        Dim result As New DataTable
        ' The SELECT texts use only @invoice, @sheet and @qaid, so the user and date values bound
        ' here are never read.
        Using c = Command(con, tx, sql, invoice, sheet, qaid, 0, Date.Today), adapter As New SqlDataAdapter(c) : adapter.Fill(result) : End Using
        Return result
    End Function
    Private Shared Sub Execute(con As SqlConnection, tx As SqlTransaction, sql As String, invoice As Long, sheet As Long, qaid As Long, userID As Long, stamp As Date)
        Using c = Command(con, tx, sql, invoice, sheet, qaid, userID, stamp) : c.ExecuteNonQuery() : End Using
    End Sub
End Class
