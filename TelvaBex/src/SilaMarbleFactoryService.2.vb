' Saves, loads and removes marble measurement groups and their wage operations on invoice lines,
' keeping the invoice rows, the group and operation tables and the invoice header flag consistent
' inside one SQL transaction. Each public entry point either opens its own Serializable
' transaction and commits after an optional beforeCommit callback, or takes the caller's
' connection and transaction and leaves committing to the caller. The transactional workers take
' the invoice posting lock before reading the invoice header, then require Edit permission and a
' DocumentWait of 1. SaveGroup drives UpdateMaterialLine for the raw-material line and, per
' operation, the service-line and operation writers. RemoveInvoiceLine and ClearInvoiceLines undo
' those links with one SQL batch per line.
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaMarbleFactoryService

    ''' <summary>
    ''' Returns a new table with the same columns as operations, holding copies of only the rows
    ''' whose GroupID matches groupID; the input table is left unchanged.
    ''' </summary>
    Private Shared Function PartitionOperations(ByVal operations As DataTable, ByVal groupID As Guid) As DataTable
        ' Clone copies the schema but no rows. A null input yields an empty table with no columns,
        ' and an input without a GroupID column yields an empty clone.
        Dim g As DataTable = If(operations Is Nothing, New DataTable(), operations.Clone())

        If operations IsNot Nothing AndAlso operations.Columns.Contains("GroupID") Then
            ' The Guid is written in "D" form (hyphenated, no braces) inside quotes, so the
            ' DataTable filter compares it as a string literal against the GroupID column.
            For Each r As System.Data.DataRow In operations.Select("GroupID='" & groupID.ToString("D") & "'")
                g.ImportRow(r)
            Next
        End If

        Return g
    End Function

    ''' <summary>
    ''' Returns the barcode's stored Altol, Alard and Alertefa values converted to centimetres, in
    ''' that order, or Nothing for a non-positive ID or when no barcode row is found.
    ''' </summary>
    Public Function LoadSlabDimensions(ByVal barcodeID As Long) As Decimal()
        If barcodeID <= 0L Then Return Nothing

        Using con As SqlConnection = OpenConnection()

            ' Called without a transaction because this read opens its own connection and never
            ' writes.
            RequireFeature(con, Nothing)
            Dim tt As DataTable = Query(con, Nothing,
                "SELECT TOP(1) Altol,Alard,Alertefa FROM dbo.TblBarcode WHERE BarcodeID=@barcode",
                "@barcode", barcodeID)
            If tt.Rows.Count <> 1 Then
                Return Nothing
            End If

            ' Only the third value, Alertefa, is converted with isThickness True; the first two go
            ' through the metre-based conversion.
            Return {
                StoredSlabValueToCentimetres(
                    N(tt.Rows(0), "Altol"), False),
                StoredSlabValueToCentimetres(
                    N(tt.Rows(0), "Alard"), False),
                StoredSlabValueToCentimetres(
                    N(tt.Rows(0), "Alertefa"), True)
            }
        End Using
    End Function

    ''' <summary>
    ''' A zero or negative stored value becomes 0. For thickness, 0.02 becomes 2 cm, while 1.5 is
    ''' kept as 1.5 cm because any value of 1 or more is taken to already be in centimetres.
    ''' </summary>
    Public Shared Function StoredSlabValueToCentimetres(ByVal value As Decimal,
                                                        ByVal isThickness As Boolean) As Decimal
        ' Thickness may be stored in centimetres or, for older imports, in metres.
        If value <= 0D Then Return 0D
        If isThickness Then
            Return If(value >= 1D, value, value * 100D)
        End If
        ' Non-thickness values are first passed through VelratoSlabAreaLogic.ToMeters and the
        ' result is multiplied by 100 to give centimetres.
        Return VelratoSlabAreaLogic.ToMeters(value) * 100D
    End Function

    ''' <summary>
    ''' Runs the transactional SaveGroup in its own Serializable transaction. beforeCommit runs
    ''' after all writes but before Commit, so an exception from it or from AssertContext leaves the
    ''' transaction uncommitted and it is rolled back when disposed.
    ''' </summary>
    Public Function SaveGroup(ByVal draft As VelratoMarbleGroupDraft,
                              Optional ByVal beforeCommit As Action = Nothing) As VelratoMarbleSaveResult
        Using con As SqlConnection = OpenConnection()
            Using tx As SqlTransaction = con.BeginTransaction(
                IsolationLevel.Serializable)

                Dim result As VelratoMarbleSaveResult = SaveGroup(
                    con, tx, draft)

                If beforeCommit IsNot Nothing Then
                    beforeCommit.Invoke()
                End If

                AssertContext()
                tx.Commit()
                Return result
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Saves one group draft inside the caller's transaction and returns its new version and the
    ''' service line ID of each operation. Nothing here commits; the caller must commit or roll
    ''' back.
    ''' </summary>
    Public Function SaveGroup(ByVal con As SqlConnection,
                              ByVal tx As SqlTransaction,
                              ByVal draft As VelratoMarbleGroupDraft) As VelratoMarbleSaveResult
        RequireTransaction(con, tx) : AssertContext()

        RequireFeature(con, tx)

        ' The draft is validated before any lock is taken or any row is read.
        ValidateGroup(draft)

        ' تُحسم كل الأعداد اللاحقة وهي مقفولة. لذلك لا يمكن فحص الفواتير العامة
        ' داخل المجال المشترك ثم حجزها خارجه: لقطة بقايا الخام تصبح قديمة
        ' ويمكن قبول كميتين تتجاوزان الرصيد. الجلب هنا تحت القفل سبق أي قراءة رخام.
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)

        ' The header is read only after the posting lock is held, so the permission and
        ' DocumentWait checks below see a state no other poster can change before this transaction
        ' ends.
        Dim header As DataRow = ReadInvoice(
            con, tx, draft.FatoraID, draft.SheetID, True)
        RequireDocumentPermission(header, "Edit")
        ' Any DocumentWait other than 1 stops the save, so measurements and wages are edited only
        ' while the invoice is in that state.
        If N(header, "DocumentWait") <> 1D Then
            Throw New InvalidOperationException(
                "ألغِ اعتماد الفاتورة قبل تعديل المقاسات أو المصنعيات.")
        End If

        ' UPDLOCK with HOLDLOCK keeps the group row locked until the transaction ends, and under
        ' Serializable this also covers a GroupID that does not exist yet, so two sessions cannot
        ' both create the same group.
        Dim existing As DataTable = Query(
            con, tx,
            "SELECT * FROM dbo.TblMarbleGroup WITH(UPDLOCK,HOLDLOCK) " &
            "WHERE GroupID=@group",
            "@group", draft.GroupID)
        Dim existingOperations As DataTable
        Dim oldIDs As HashSet(Of Guid)

        Dim nextVersion As Long
        Dim result As VelratoMarbleSaveResult
        Dim foundDirectService As Boolean, hasCutWageSchema As Boolean,
            hasCut As Boolean

        ' Optimistic concurrency rule: a new group must arrive without ExpectedVersion, and an
        ' existing group must carry exactly the stored Version. A draft loaded at version 3 fails
        ' if the row now holds 4.
        If existing.Rows.Count = 0 AndAlso
           draft.ExpectedVersion IsNot Nothing Then

            Throw New DBConcurrencyException(
                "مجموعة المقاسات تغيرت؛ أعد تحميلها.")
        End If

        If existing.Rows.Count > 0 Then
            Dim e As DataRow = existing.Rows(0)
            ' The stored group must also belong to the same invoice and sheet and must not be
            ' soft-deleted; any mismatch is reported as a concurrency conflict, not as a
            ' validation error.
            If L(e, "FatoraID") <> draft.FatoraID OrElse
               L(e, "DocumentType") <> draft.SheetID OrElse
               N(e, "Del") <> 0D OrElse
               draft.ExpectedVersion Is Nothing OrElse
               draft.ExpectedVersion.Value <> L(e, "Version") Then

                Throw New DBConcurrencyException(
                    "تغيرت المقاسات في جلسة أخرى؛ أعد التحميل.")
            End If

            ' A NULL stored MaterialLineID counts as 0, and a missing draft MaterialLineID also
            ' reads as 0 through GetValueOrDefault, so a group saved without a material line
            ' passes when saved again without one.
            Dim oldMaterialLine As Long = If(
                e.IsNull("MaterialLineID"), 0L,
                L(e, "MaterialLineID"))
            If oldMaterialLine <> draft.MaterialLineID.GetValueOrDefault() Then
                Throw New InvalidOperationException(
                    "لا يمكن نقل مجموعة محفوظة إلى سطر خام آخر.")
            End If
        End If

        ' Only live operations (Del=0) are read and locked; their IDs become the set of candidates
        ' for removal at the end.
        existingOperations = Query(
            con, tx,
            "SELECT * FROM dbo.TblMarbleOperation WITH(UPDLOCK,HOLDLOCK) " &
            "WHERE GroupID=@group AND Del=0",
            "@group", draft.GroupID)
        oldIDs = New HashSet(Of Guid)(
            existingOperations.AsEnumerable().Select(Function(r) CType(r("OperationID"), Guid)))

        ' UpdateMaterialLine also sets draft.KeepsLineQuantity, which the MaterialLineID block
        ' near the end reads; both sit under the same MaterialLineID check, so the flag is always
        ' set before it is read.
        If draft.MaterialLineID IsNot Nothing Then
            UpdateMaterialLine(con, tx, header, draft)
        End If

        ' A new group starts at version 1; an existing one moves from its stored Version to that
        ' value plus 1, e.g. 4 becomes 5, and the same number is returned in the result.
        nextVersion = If(existing.Rows.Count = 0, 1L,
                         L(existing.Rows(0), "Version") + 1L)
        SaveGroupRecord(
            con, tx, draft, nextVersion, existing.Rows.Count <> 0)

        result = New VelratoMarbleSaveResult With {
            .GroupID = draft.GroupID,
            .Version = nextVersion,
            .MaterialLineID = draft.MaterialLineID}

        foundDirectService = False
        hasCutWageSchema = CutWageSchemaReady(con, tx)
        hasCut = False

        ' The monthly summary displays a replacement at its original place.
        ' Row order is not enough for that once the family moves to a lower
        ' actual/category row, so we keep one order reference per replaced
        ' line and copy it to the replacing marble line.
        Dim displayOrderByLine As List(Of Long) = Nothing
        ' The line order is read before any operation changes invoice lines, so it records the
        ' places the replaced lines held before this save.
        If draft.Operations.Any(
            Function(o) o.ReplacesInvoiceLineID > 0L) Then

            displayOrderByLine = ReadDisplayLineOrder(
                con, tx, draft.FatoraID, draft.SheetID)
        End If

        For Each operation As VelratoMarbleOperationDraft In draft.Operations
            Dim existingLine As DataRow = existingOperations.AsEnumerable().
                FirstOrDefault(Function(e) CType(e("OperationID"), Guid) =
                                          operation.OperationID)
            ' An operation already stored must keep the invoice line it was saved with; a draft
            ' that points it at another line is treated as stale.
            If existingLine IsNot Nothing AndAlso
               L(existingLine, "InvoiceLineID") <>
               operation.InvoiceLineID Then

                Throw New DBConcurrencyException(
                    "تغير ارتباط سطر المصنعية؛ أعد التحميل.")
            End If

            ' A new operation may point to an existing invoice line only when the group is new,
            ' the draft names that line as DirectServiceLineID, and no earlier operation in this
            ' draft claimed it. So at most one operation per save binds to a pre-existing line.
            If existingLine Is Nothing AndAlso
               operation.InvoiceLineID > 0L Then

                If existing.Rows.Count <> 0 OrElse
                   draft.DirectServiceLineID Is Nothing OrElse
                   foundDirectService OrElse
                   draft.DirectServiceLineID.Value <>
                   operation.InvoiceLineID Then

                    Throw New InvalidOperationException(
                        "سطر الخدمة لا يخص هذه المجموعة.")
                End If
                foundDirectService = True
            End If

            ' References are checked against the locked existing operation row, if any, before the
            ' service line is written.
            ValidateOperationReferences(
                con, tx, operation, existingLine)

            ' The returned ID is the invoice line the operation now uses; it is written to the
            ' operation record, tagged with the group, stored in the result and cleared of
            ' TblFatoraNisba rows below.
            Dim serviceLine As Long = SaveServiceInvoiceLine(
                con, tx, header, draft, operation)
            Dim category As String = Nothing
            If hasCutWageSchema Then
                ' Schema is static per database.
                category = ResolveCatalogCategory(con, tx, operation)
                ' The resolved category is written back onto the caller's operation draft, so the
                ' caller sees it after the save.
                operation.Category = category
                If SilaMarbleCategories.IsCut(category) Then
                    ' hasCut stays True once any operation of the draft resolves to a cut
                    ' category; it later decides the cut wage saved for the whole group.
                    hasCut = True
                End If
            End If
            SaveOperationRecord(
                con, tx, draft, operation, serviceLine,
                existingLine IsNot Nothing, category)

            ' Tags the service line with this group and the unit name derived from the operation's
            ' SalesUnit.
            Execute(con, tx,
                    "UPDATE dbo.TblFatoraHaraka " &
                    "SET MarbleGroupID=@group,MarbleUnitName=@unitName " &
                    "WHERE IDNumber=@line AND FatoraID=@invoice " &
                    "AND DocumentType=@sheet",
                    "@group", draft.GroupID,
                    "@unitName", VelratoMarbleMath.UnitName(operation.SalesUnit),
                    "@line", serviceLine,
                    "@invoice", draft.FatoraID,
                    "@sheet", draft.SheetID)

            ' Deletes the TblFatoraNisba rows with a non-null ItemNisbaID for this service line on
            ' every save, for new and existing operations alike.
            Execute(con, tx,
                    "DELETE dbo.TblFatoraNisba WHERE FatoraID=@invoice AND " &
                    "DocumentType=@sheet AND FatoraHarakaID=@line AND " &
                    "ItemNisbaID IS NOT NULL",
                    "@invoice", draft.FatoraID,
                    "@sheet", draft.SheetID,
                    "@line", serviceLine)

            result.OperationLineIDs.Add(operation.OperationID, serviceLine)
            ' Each operation still present in the draft is removed from oldIDs, leaving only the
            ' stored operations the draft no longer contains.
            oldIDs.Remove(operation.OperationID)
        Next

        ' When a direct service line was named for a new group but no operation in the draft used
        ' it, the whole save fails rather than leaving that line unlinked.
        If draft.DirectServiceLineID IsNot Nothing AndAlso
           existing.Rows.Count = 0 AndAlso Not foundDirectService Then

            ' سطر الخدمة غالباً دائنة بقيمتها السالبة، ولذلك قد لا يصله
            ' الخام في التدفق الدائن ويبقى فاقداً لـ MarbleGroupID.
            ' ربطه بالحالة يمنع إعادة فتح رسالة خدمات مكتملة أو تغيير
            ' كود الخدمة من شاشات التصنيع.
            Throw New InvalidOperationException(
                "يجب ربط سطر المصنعية المباشر بالعملية قبل حفظه.")
        End If

        ' Every operation left in oldIDs is removed: its TblFatoraNisba rows and its invoice line
        ' are hard-deleted, and the operation row is soft-deleted with the actor and current date
        ' and time. First cannot fail here because each ID came from existingOperations.
        For Each removedOperation As Guid In oldIDs
            Dim removedLine As DataRow = existingOperations.AsEnumerable().
                First(Function(e) CType(e("OperationID"), Guid) =
                                 removedOperation)
            Execute(con, tx,
                    "DELETE dbo.TblFatoraNisba WHERE FatoraID=@invoice AND " &
                    "DocumentType=@sheet AND FatoraHarakaID=@line AND " &
                    "ItemNisbaID IS NOT NULL; " &
                    "DELETE dbo.TblFatoraHaraka WHERE IDNumber=@line AND " &
                    "FatoraID=@invoice AND DocumentType=@sheet; " &
                    "UPDATE dbo.TblMarbleOperation SET Del=1," &
                    "DeleteUser=@user," &
                    "DeleteDate=CONVERT(date,GETDATE())," &
                    "DeleteTime=CONVERT(time,GETDATE()) " &
                    "WHERE OperationID=@operation AND GroupID=@group;",
                    "@invoice", draft.FatoraID,
                    "@sheet", draft.SheetID,
                    "@line", L(removedLine, "InvoiceLineID"),
                    "@user", _actorID,
                    "@operation", removedOperation,
                    "@group", draft.GroupID)
        Next

        ' Replaced-line places are restored only after every operation has its service line,
        ' because the result's line IDs are needed to know where each one goes.
        If displayOrderByLine IsNot Nothing Then
            KeepReplacedLinePlaces(
                con, tx, draft, result, displayOrderByLine)
        End If

        ' The cut wage is saved only when the schema supports it, with hasCut reflecting the
        ' categories resolved in this save.
        If hasCutWageSchema Then
            SaveCutWage(con, tx, draft, hasCut)
        End If

        If draft.MaterialLineID IsNot Nothing Then
            ' When the line keeps its own quantity the unit name is cleared to NULL; otherwise the
            ' line was converted to an area quantity by UpdateMaterialLine and is labelled with
            ' the square-metre unit name.
            If draft.KeepsLineQuantity Then

                Execute(con, tx,
                        "UPDATE dbo.TblFatoraHaraka " &
                        "SET MarbleGroupID=@group,MarbleUnitName=NULL " &
                        "WHERE IDNumber=@line AND FatoraID=@invoice " &
                        "AND DocumentType=@sheet",
                        "@group", draft.GroupID,
                        "@line", draft.MaterialLineID.Value,
                        "@invoice", draft.FatoraID,
                        "@sheet", draft.SheetID)
            Else
                Execute(con, tx,
                        "UPDATE dbo.TblFatoraHaraka " &
                        "SET MarbleGroupID=@group,MarbleUnitName=N'م²' " &
                        "WHERE IDNumber=@line AND FatoraID=@invoice " &
                        "AND DocumentType=@sheet",
                        "@group", draft.GroupID,
                        "@line", draft.MaterialLineID.Value,
                        "@invoice", draft.FatoraID,
                        "@sheet", draft.SheetID)
            End If
        End If

        ' The header flag is set to 1 unconditionally on every save; only RemoveInvoiceLine
        ' recalculates it and can set it back to 0.
        Execute(con, tx,
                "UPDATE dbo.TblFatora SET HasMarbleDetails=1 " &
                "WHERE FatoraID=@invoice AND DocumentType=@sheet",
                "@invoice", draft.FatoraID, "@sheet", draft.SheetID)

        ' Unlike the material-line update above, reordering also needs a positive line ID; it
        ' moves the lines tagged with this group after the material line, with the GroupID inlined
        ' into the filter in "D" form.
        If draft.MaterialLineID IsNot Nothing AndAlso
           draft.MaterialLineID.Value > 0L Then
            Execute(con, tx,
                    VelratoDocumentLineOrder.PlaceChildrenAfterParentSql(
                        draft.FatoraID,
                        draft.SheetID,
                        draft.MaterialLineID.Value,
                        "b.MarbleGroupID=CONVERT(uniqueidentifier,'" &
                        draft.GroupID.ToString("D") & "')"))
        End If

        AssertContext()
        Return result
    End Function

    ''' <summary>
    ''' Saves all drafts in one Serializable transaction in the given order, so a failure in any
    ''' draft or in beforeCommit leaves none of them committed. A null sequence is treated as empty,
    ''' and the empty transaction is still committed and an empty list returned.
    ''' </summary>
    Public Function SaveGroups(
        ByVal drafts As IEnumerable(Of VelratoMarbleGroupDraft),
        Optional ByVal beforeCommit As Action = Nothing
    ) As List(Of VelratoMarbleSaveResult)
        Dim all As List(Of VelratoMarbleGroupDraft) =
            If(drafts, Enumerable.Empty(Of VelratoMarbleGroupDraft)()).
            ToList()

        Using con As SqlConnection = OpenConnection()
            Using tx As SqlTransaction = con.BeginTransaction(
                IsolationLevel.Serializable)

                Dim results As List(Of VelratoMarbleSaveResult) =
                    New List(Of VelratoMarbleSaveResult)(all.Count)
                For Each draft As VelratoMarbleGroupDraft In all
                    results.Add(SaveGroup(con, tx, draft))
                Next

                If beforeCommit IsNot Nothing Then
                    beforeCommit.Invoke()
                End If

                AssertContext()
                tx.Commit()
                Return results
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Removes one invoice line in its own transaction and returns whether the invoice still has
    ''' marble details afterwards. The flag is read inside the same transaction, after the delete
    ''' batch has recalculated it.
    ''' </summary>
    Public Function RemoveInvoiceLine(
        ByVal invoice As Long,
        ByVal sheet As Long,
        ByVal lineID As Long,
        Optional ByVal beforeCommit As Action = Nothing
    ) As Boolean
        Using con As SqlConnection = OpenConnection()
            Using tx As SqlTransaction = con.BeginTransaction(
                IsolationLevel.Serializable)

                RemoveInvoiceLine(con, tx, invoice, sheet, lineID)
                Dim stillHasDetails As Boolean = CInt(Scalar(
                    con, tx,
                    "SELECT HasMarbleDetails FROM dbo.TblFatora " &
                    "WHERE FatoraID=@invoice AND DocumentType=@sheet",
                    "@invoice", invoice,
                    "@sheet", sheet)) = 1

                If beforeCommit IsNot Nothing Then
                    beforeCommit.Invoke()
                End If

                AssertContext()
                tx.Commit()
                Return stillHasDetails
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Deletes an invoice line and every marble link to it inside the caller's transaction, with
    ''' the same lock, permission and DocumentWait checks as SaveGroup.
    ''' </summary>
    Public Sub RemoveInvoiceLine(
        ByVal con As SqlConnection,
        ByVal tx As SqlTransaction,
        ByVal invoice As Long,
        ByVal sheet As Long,
        ByVal lineID As Long)

        RequireTransaction(con, tx) : AssertContext()

        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(
            con, tx)
        Dim header As DataRow = ReadInvoice(
            con, tx, invoice, sheet, True)
        RequireDocumentPermission(header, "Edit")
        If N(header, "DocumentWait") <> 1D Then
            Throw New InvalidOperationException(
                "ألغِ اعتماد الفاتورة قبل حذف المصنعية أو الخام.")
        End If

        ' The result is not used; the call is made for its effect before anything is deleted.
        ReadInvoiceLine(con, tx, invoice, sheet, lineID)
        If CutWageSchemaReady(con, tx) Then
            SoftDeleteCutOfLine(
                con, tx, invoice, sheet, lineID)
        End If

        ' Order inside this batch matters. Groups using the line as material line lose it and get
        ' a version bump. Groups with a live operation on the line are bumped while that operation
        ' is still Del=0 so the EXISTS matches. Only then are the operations soft-deleted and the
        ' invoice rows deleted. Groups left with no material line and no live operation are
        ' soft-deleted, on any line of the invoice, and HasMarbleDetails is recalculated from the
        ' remaining live groups.
        Execute(con, tx,
                "UPDATE dbo.TblMarbleGroup SET MaterialLineID=NULL," &
                "Version=Version+1,EditUser=@user,EditDate=CONVERT" &
                "(date,GETDATE()),EditTime=CONVERT(time,GETDATE()) " &
                "WHERE FatoraID=@invoice AND DocumentType=@sheet AND " &
                "MaterialLineID=@line AND Del=0; " &
                "UPDATE g SET Version=g.Version+1,EditUser=@user," &
                "EditDate=CONVERT(date,GETDATE())," &
                "EditTime=CONVERT(time,GETDATE()) " &
                "FROM dbo.TblMarbleGroup g " &
                "WHERE g.FatoraID=@invoice AND g.DocumentType=@sheet " &
                "AND g.Del=0 AND EXISTS(SELECT 1 FROM dbo.TblMarbleOperation o " &
                "WHERE o.GroupID=g.GroupID AND o.InvoiceLineID=@line " &
                "AND o.Del=0); " &
                "UPDATE dbo.TblMarbleOperation SET " &
                "Del=1,DeleteUser=@user," &
                "DeleteDate=CONVERT(date,GETDATE())," &
                "DeleteTime=CONVERT(time,GETDATE()) " &
                "WHERE FatoraID=@invoice AND DocumentType=@sheet AND " &
                "InvoiceLineID=@line AND Del=0; " &
                "DELETE dbo.TblFatoraNisba WHERE FatoraID=@invoice AND " &
                "DocumentType=@sheet AND FatoraHarakaID=@line AND " &
                "ItemNisbaID IS NOT NULL; " &
                "DELETE dbo.TblFatoraHaraka WHERE IDNumber=@line AND " &
                "FatoraID=@invoice AND DocumentType=@sheet; " &
                "UPDATE g SET Del=1,DeleteUser=@user," &
                "DeleteDate=CONVERT(date,GETDATE())," &
                "DeleteTime=CONVERT(time,GETDATE()) " &
                "FROM dbo.TblMarbleGroup g " &
                "WHERE g.FatoraID=@invoice AND g.DocumentType=@sheet " &
                "AND g.MaterialLineID IS NULL AND g.Del=0 AND NOT EXISTS(" &
                "SELECT 1 FROM dbo.TblMarbleOperation o " &
                "WHERE o.GroupID=g.GroupID AND o.Del=0); " &
                "UPDATE dbo.TblFatora SET HasMarbleDetails=" &
                "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblMarbleGroup " &
                "WHERE FatoraID=@invoice AND DocumentType=@sheet " &
                "AND Del=0) THEN 1 ELSE 0 END " &
                "WHERE FatoraID=@invoice AND DocumentType=@sheet;",
                "@user", _actorID,
                "@invoice", invoice,
                "@sheet", sheet,
                "@line", lineID)

        AssertContext()
    End Sub

    ''' <summary>
    ''' Removes every visible line of the invoice in one Serializable transaction, calling the
    ''' transactional RemoveInvoiceLine for each, so any failure leaves all of them in place.
    ''' </summary>
    Public Sub ClearInvoiceLines(
        ByVal invoice As Long,
        ByVal sheet As Long,
        Optional ByVal beforeCommit As Action = Nothing)
        Using con As SqlConnection = OpenConnection()
            Using tx As SqlTransaction = con.BeginTransaction(
                IsolationLevel.Serializable)

                ' Fetch the detail rows only after the posting lock is held.
                SilaInventoryAtomicOperations.AcquireInvoicePostingLock(
                    con, tx)
                Dim header As DataRow = ReadInvoice(
                    con, tx, invoice, sheet, True)
                RequireDocumentPermission(header, "Edit")
                ' The header is checked once here as well, so a rejected invoice fails before any
                ' line is read or locked.
                If N(header, "DocumentWait") <> 1D Then
                    Throw New InvalidOperationException(
                        "ألغِ اعتماد الفاتورة قبل إزالة بنودها.")
                End If
                ' Lines with HideRow equal to 1 are skipped, and NULL HideRow counts as visible.
                ' The IDs are read and locked first, then removed in ascending IDNumber order,
                ' each with its own re-check of lock, permission and DocumentWait.
                Dim ids As DataTable = Query(
                    con, tx,
                    "SELECT IDNumber FROM dbo.TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) " &
                    "WHERE FatoraID=@invoice AND " &
                    "DocumentType=@sheet AND ISNULL(HideRow,0)<>1 " &
                    "ORDER BY IDNumber",
                    "@invoice", invoice,
                    "@sheet", sheet)
                For Each row As DataRow In ids.Rows
                    RemoveInvoiceLine(
                        con, tx, invoice, sheet, L(row, "IDNumber"))
                Next

                If beforeCommit IsNot Nothing Then
                    beforeCommit.Invoke()
                End If

                AssertContext()
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Rewrites the raw-material invoice line from the group's measurements. It either keeps the
    ''' line's own unit and quantity, or converts the line to an area quantity in a unit with factor
    ''' 1 priced per square metre. It also sets group.KeepsLineQuantity for SaveGroup.
    ''' </summary>
    Private Sub UpdateMaterialLine(ByVal con As SqlConnection,
                                   ByVal tx As SqlTransaction,
                                   ByVal header As DataRow,
                                   ByVal group As VelratoMarbleGroupDraft)
        Dim materialLine As DataRow = ReadInvoiceLine(
            con, tx, group.FatoraID, group.SheetID,
            group.MaterialLineID.Value)
        Dim itemType As Integer = Convert.ToInt32(N(
            materialLine, "ItemType"))
        ' The line keeps its quantity when its ItemType is 1 or when both length and width are
        ' zero, e.g. a draft that records only thickness and piece count.
        Dim keepsLineQuantity As Boolean =
            itemType = 1 OrElse
            (group.LengthCm = 0D AndAlso group.WidthCm = 0D)

        group.KeepsLineQuantity = keepsLineQuantity

        If keepsLineQuantity Then
            ' A source barcode is optional; when given, exactly one TblBarcode row must match both
            ' it and the material line's item.
            If group.SourceBarcodeID > 0L AndAlso
               CInt(Scalar(con, tx,
                         "SELECT COUNT(*) FROM dbo.TblBarcode WITH(HOLDLOCK) " &
                         "WHERE BarcodeID=@barcode AND ItemID=@item",
                         "@barcode", group.SourceBarcodeID,
                         "@item", L(materialLine, "ItemID"))) <> 1 Then
                Throw New InvalidOperationException(
                    "باركود اللوح المصدر لا يخص صنف الخام.")
            End If

            ' Each CASE leaves the stored column unchanged when the new value is not positive or
            ' the parcel text is empty, so a 0 width keeps the current Alard. Centimetres are
            ' stored divided by 100: 250 cm becomes 2.5. If no row or more than one is updated,
            ' THROW raises error 51000 and the save fails.
            Execute(con, tx,
                    "UPDATE dbo.TblFatoraHaraka SET " &
                    "Altol=CASE WHEN @length>0 THEN @length ELSE Altol END," &
                    "Alard=CASE WHEN @width>0 THEN @width ELSE Alard END," &
                    "Alertefa=CASE WHEN @thickness>0 THEN @thickness ELSE Alertefa END," &
                    "Aladad=CASE WHEN @count>0 THEN @count ELSE Aladad END," &
                    "Alhozma=CASE WHEN LEN(@parcel)>0 THEN @parcel ELSE Alhozma END " &
                    "WHERE IDNumber=@line AND FatoraID=@invoice AND " &
                    "DocumentType=@sheet; IF @@ROWCOUNT<>1 " &
                    "THROW 51000,N'سطر الخام تغير أثناء الحفظ.',1;",
                    "@length",
                    group.LengthCm / 100D,
                    "@width",
                    group.WidthCm / 100D,
                    "@thickness",
                    group.ThicknessCm / 100D,
                    "@count", group.PieceCount,
                    "@parcel", If(group.ParcelReference, ""),
                    "@line", group.MaterialLineID.Value,
                    "@invoice", group.FatoraID,
                    "@sheet", group.SheetID)
            Return
        End If

        If itemType = 1 Then
            Throw New InvalidOperationException(
                "سطر الخام يجب أن يكون صنفًا مخزنيًا.")
        End If
        ' UnitKmia is the line's current unit factor; the price per square-metre unit is CurrSar
        ' divided by it, so a non-positive factor is rejected first.
        Dim coefficient As Decimal = N(materialLine, "UnitKmia")
        If coefficient <= 0D Then
            Throw New InvalidOperationException(
                "معامل وحدة الخام غير صالح.")
        End If

        If group.SourceBarcodeID > 0L AndAlso
           CInt(Scalar(con, tx,
                     "SELECT COUNT(*) FROM dbo.TblBarcode WITH(HOLDLOCK) " &
                     "WHERE BarcodeID=@barcode AND ItemID=@item",
                     "@barcode", group.SourceBarcodeID,
                     "@item", L(materialLine, "ItemID"))) <> 1 Then
            Throw New InvalidOperationException(
                "باركود اللوح المصدر لا يخص صنف الخام.")
        End If

        ' The area from length, width and piece count becomes the new quantity in the factor-1
        ' unit, rounded through Quantity3.
        Dim quantity As Decimal = Quantity3(VelratoMarbleMath.Area(
            group.LengthCm, group.WidthCm, group.PieceCount))
        ' Among the item's units with UnitKmia 1, a unit whose trimmed, lower-cased name without
        ' spaces or NCHAR(160) matches one of the listed square-metre spellings wins. Ties go to
        ' the line's current unit, then the default unit, then the lowest UnitID.
        Dim square As Object = Scalar(con, tx,
            "SELECT TOP(1) UnitID FROM dbo.TblUnity WHERE ItemID=@item AND " &
            "UnitKmia=1 ORDER BY " &
            "CASE WHEN REPLACE(REPLACE(LOWER(LTRIM(RTRIM(ISNULL(UnitName,N'')))),N' ',N''),NCHAR(160),N'') " &
            "IN(N'م²',N'م2',N'مترمربع',N'متر2',N'm2',N'm²',N'sqm') THEN 0 ELSE 1 END," &
            "CASE WHEN UnitID=@selected THEN 0 ELSE 1 END," &
            "CASE WHEN ISNULL(UnitDefult,0)=1 THEN 0 ELSE 1 END,UnitID",
            "@item", L(materialLine, "ItemID"),
            "@selected", L(materialLine, "UnitID"))
        If square Is Nothing OrElse square Is DBNull.Value OrElse
           CLng(square) <= 0L Then
            Throw New InvalidOperationException(
                "عرّف للصنف وحدة معاملها 1 (مثل م²) قبل بيع الرخام بالمقاس.")
        End If
        ' Example: a line priced 90 in a unit with factor 3 gives 30 per square metre, passed
        ' through Money3.
        Dim squarePrice As Decimal = Money3(
            N(materialLine, "CurrSar") / coefficient)
        ' The direction of the form decides which column gets the quantity: outgoing forms fill
        ' KmiaPay and zero KmiaShra, other forms do the reverse.
        Dim outgoing As Boolean = IsOutgoingForm(header)
        ' Sum is recomputed as ROUND(qty*price,3), so 4.5 at 30 gives 135. Sar uses the line's
        ' CurrSarf, or 1 when it is NULL. The CysarexBarcode columns are reset to 0 and an empty
        ' string. The @@ROWCOUNT check stops the save when the line no longer matches.
        Execute(con, tx,
                "UPDATE dbo.TblFatoraHaraka SET UnitID=@unit,UnitKmia=1," &
                "FatoraKmia=@qty,Kmia=@qty,MaxUnitKmia=@qty,KmiaPay=@outQty," &
                "KmiaShra=@inQty,CurrSar=@price," &
                "Sar=ROUND(@price*ISNULL(CurrSarf,1),6),[Sum]=ROUND(@qty*@price,3)," &
                "Altol=@length,Alard=@width,Alertefa=@thickness,Aladad=@count," &
                "Alhozma=@parcel,CysarexBarcodeID=0,CysarexBarcode=N'' " &
                "WHERE IDNumber=@line AND FatoraID=@invoice AND " &
                "DocumentType=@sheet; IF @@ROWCOUNT<>1 " &
                "THROW 51000,N'سطر الخام تغير أثناء الحفظ.',1;",
                "@unit", CLng(square), "@price", squarePrice,
                "@qty", quantity,
                "@outQty", If(outgoing, quantity, Decimal.Zero),
                "@inQty", If(outgoing, Decimal.Zero, quantity),
                "@length",
                group.LengthCm / 100D,
                "@width",
                group.WidthCm / 100D,
                "@thickness",
                group.ThicknessCm / 100D,
                "@count", group.PieceCount,
                "@parcel", group.ParcelReference,
                "@line", group.MaterialLineID.Value,
                "@invoice", group.FatoraID,
                "@sheet", group.SheetID)
    End Sub

    ''' <summary>
    ''' Lets the service price differ from its reference only for users allowed to change it;
    ''' everyone else must send exactly the reference price or gets UnauthorizedAccessException.
    ''' </summary>
    Private Sub RequirePermittedServicePrice(
        ByVal con As SqlConnection, ByVal tx As SqlTransaction,
        ByVal header As DataRow, ByVal operation As VelratoMarbleOperationDraft,
        ByVal existingLine As DataRow)

        If SilaMarbleRuntime.CanChangeServicePrice() Then
            Return
        End If

        Dim expected As Decimal
        ' For an operation already stored, the reference is the price currently on its invoice
        ' line, so an unchanged price always passes.
        If existingLine IsNot Nothing Then
            expected = N(existingLine, "CurrSar")
        Else
            ' A new operation is priced from the service item, which must exist, must not be
            ' deleted and must have ItemType 1; both exchange rates must be positive.
            Dim item As DataTable = Query(con, tx,
                "SELECT i.ItemSar,c.CurrSarf " &
                "FROM dbo.TblItem i WITH(HOLDLOCK) JOIN dbo.TblCurrency c WITH(HOLDLOCK) " &
                "ON c.CurrID=i.ItemCurrID WHERE i.ItemID=@item AND " &
                "ISNULL(i.Del,0)<>1 AND TRY_CONVERT(int,i.ItemType)=1",
                "@item", operation.ServiceItemID)
            If item.Rows.Count <> 1 OrElse
               N(item.Rows(0), "CurrSarf") <= 0D OrElse
               N(header, "CurrSarf") <= 0D Then
                Throw New InvalidOperationException(
                    "عملة المصنعية أو سعر الصرف غير صالح.")
            End If
            ' The item price is converted to the invoice currency: ItemSar 10 at item rate 3.75
            ' over invoice rate 1 gives 37.5, rounded through Money3.
            expected = Money3(N(item.Rows(0), "ItemSar") *
                              N(item.Rows(0), "CurrSarf") /
                              N(header, "CurrSarf"))
        End If

        ' The comparison is exact, so a price that differs from the reference by any amount is
        ' refused.
        If operation.SellingPrice <> expected Then
            Throw New UnauthorizedAccessException(
                "لا تملك صلاحية تغيير سعر المصنعية للزبون.")
        End If
    End Sub

End Class
