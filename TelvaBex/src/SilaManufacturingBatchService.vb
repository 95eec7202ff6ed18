' Manages manufacturing batch documents in SQL Server: it checks that the batch tables exist,
' loads a document by merging movement rows with stored batch metadata, hashes the batch rows into
' a snapshot string, and creates drafts inside a transaction. Overloads that take a connection
' string open their own connection and transaction, while overloads that take con and tx first
' call RequireTransaction and take the invoice posting lock (or its read variant) before reading
' the header. CreateDraft does its writes inside an EnterBatchWriter scope, then reloads the
' document and records the snapshot taken before the writes together with the reloaded snapshot.
' GuardDraft rejects an edit unless the caller's snapshot equals the current one.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.Json

Partial Public NotInheritable Class SilaManufacturingBatchService

    ''' <summary>
    ''' Private constructor, so the class cannot be created from outside; every member shown is
    ''' Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Opens a short-lived connection with no transaction and passes Nothing as the transaction to
    ''' the overload below.
    ''' </summary>
    Public Shared Function SchemaAvailable(ByVal connectionString As String) As Boolean
        Using con As New SqlConnection(connectionString)
            con.Open()
            Return SchemaAvailable(con, Nothing)
        End Using
    End Function

    Public Shared Function SchemaAvailable(ByVal con As SqlConnection, ByVal tx As SqlTransaction) As Boolean
        ' The result is 1 only when all five batch tables exist and TblFatora has the
        ' ManufacturingBatchVersion column; if any one is missing, the CASE yields 0 and the
        ' method returns False.
        Return Convert.ToInt32(Scalar(con, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblManufacturingBatch',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblManufacturingBatchOutput',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblManufacturingBatchContribution',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblManufacturingBatchExpenseOrigin',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblManufacturingDemandLink',N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatora',N'ManufacturingBatchVersion') IS NOT NULL THEN 1 ELSE 0 END")) = 1
    End Function

    ''' <summary>
    ''' Thin alias of SchemaAvailable, so both names always give the same answer.
    ''' </summary>
    Public Shared Function IsAvailable(ByVal con As SqlConnection, ByVal tx As SqlTransaction) As Boolean
        Return SchemaAvailable(con, tx)
    End Function

    Public Shared Function IsAvailable(ByVal connectionString As String) As Boolean
        Return SchemaAvailable(connectionString)
    End Function

    ''' <summary>
    ''' RequireTransaction runs before the scope is created, so a writer scope is never opened
    ''' without a transaction; callers dispose the returned object with Using to close the scope, as
    ''' CreateDraft does.
    ''' </summary>
    Public Shared Function EnterBatchWriter(
        ByVal con As SqlConnection,
        ByVal tx As SqlTransaction
    ) As IDisposable
        RequireTransaction(con, tx)
        Return New WriterScope(con, tx)
    End Function

    ''' <summary>
    ''' Each attempt handed to RetryDisplayRead opens a new connection and transaction. It loads
    ''' with lockRows False, so only the posting read lock is taken, and it commits before returning
    ''' the document.
    ''' </summary>
    Public Shared Function Load(
        ByVal connectionString As String,
        ByVal invoice As Long,
        ByVal sheet As Long
    ) As VelratoManufacturingBatchDocument
        Return SilaInvoiceDocumentPostingService.RetryDisplayRead(
            Function()
                Using con As New SqlConnection(connectionString)
                    con.Open()
                    Using tx = con.BeginTransaction()
                        Dim document = Load(con, tx, invoice, sheet, False)
                        tx.Commit()
                        Return document
                    End Using
                End Using
            End Function)
    End Function

    Public Shared Function Load(
        ByVal con As SqlConnection,
        ByVal tx As SqlTransaction,
        ByVal invoice As Long,
        ByVal sheet As Long,
        Optional ByVal lockRows As Boolean = True
    ) As VelratoManufacturingBatchDocument
        ' lockRows selects the exclusive posting lock or the read lock, and the same flag is
        ' passed on to ReadHeader and to the final snapshot capture.
        RequireTransaction(con, tx)
        If lockRows Then
            SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
        Else
            SilaInventoryAtomicOperations.AcquireInvoicePostingReadLock(con, tx)
        End If
        Dim header = ReadHeader(con, tx, invoice, sheet, False, lockRows)
        ' The document starts as legacy and switches to batch mode only when a
        ' TblManufacturingBatch row is found below; DocumentWait falls back to 1 and Del to 0.
        Dim result As New VelratoManufacturingBatchDocument With {
            .FatoraID = invoice,
            .DocumentType = sheet,
            .DocumentWait = Convert.ToInt32(N(header, "DocumentWait", 1D)),
            .Del = Convert.ToInt32(N(header, "Del", 0D)),
            .IsLegacy = True
        }

        ' Checked once here, so every later branch in this load sees the same schema answer.
        Dim schemaReady = SchemaAvailable(con, tx)

        ' Only rows flagged IsEntajRow become outputs, taken in IDNumber order; the inner join
        ' drops any row whose ItemID has no TblItem match.
        Dim rows = Query(con, tx, "SELECT h.*,ISNULL(i.ItemName,N'') CurrentItemName FROM dbo.TblFatoraHaraka h JOIN dbo.TblItem i ON i.ItemID=h.ItemID WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet AND ISNULL(h.IsEntajRow,0)=1 ORDER BY h.IDNumber",
            "@invoice", invoice, "@sheet", sheet)
        For Each row As DataRow In rows.Rows
            Dim unitFactor = N(row, "UnitKmia", 1D)
            ' Quantity prefers FatoraKmia; otherwise it is Kmia divided by the unit factor, so
            ' Kmia 24 with UnitKmia 12 gives 2, and a factor of zero or less gives 0.
            ' DirectMaterialCost is the inventory total minus allocated expense, so a total of 500
            ' with 80 expense gives 420. SortOrder takes the current list count, giving 0, 1, 2 in
            ' IDNumber order.
            result.Outputs.Add(New SilaManufacturingBatchOutput With {.OutputLineID = Convert.ToInt64(N(row, "IDNumber", 0D)), .ItemID = Convert.ToInt64(N(row, "ItemID", 0D)), .ItemName = S(row, "ItemName", S(row, "CurrentItemName", "")), .UnitID = Convert.ToInt64(N(row, "UnitID", 0D)), .UnitFactor = unitFactor, .Quantity = N(row, "FatoraKmia", If(unitFactor > 0D, N(row, "Kmia", 0D) / unitFactor, 0D)), .StoreID = Convert.ToInt64(N(row, "StoreID", 0D)), .CostCenterID = Convert.ToInt64(N(row, "TreeCostID", 0D)), .SlahiaDate = D(row, "SlahiaDate"), .SortOrder = result.Outputs.Count, .OverheadPercent = N(row, "CostAllocationPercent", 0D), .ManualOverheadAmount = ND(row, "ManualExpenseAllocation"), .DirectMaterialCost = N(row, "InventoryCostTotal", N(row, "ItemCost", 0D) * N(row, "Kmia", 0D)) - N(row, "ExpenseAllocated", 0D), .ExpenseAllocated = N(row, "ExpenseAllocated", 0D), .InventoryCostTotal = N(row, "InventoryCostTotal", N(row, "ItemCost", 0D) * N(row, "Kmia", 0D)), .UnitCost = N(row, "ItemCost", 0D)})
        Next
        ' The work order loading value is read from the first output row only.
        If rows.Rows.Count > 0 Then result.WorkOrderLoading = N(rows.Rows(0), "AltahmelQema", 0D)

        ' Without the batch schema the document keeps the movement-derived values and stays
        ' legacy.
        If schemaReady Then
            result.JointCostAvailable = JointCostSchemaAvailable(con, tx)

            Dim batchRows = Query(con, tx, "SELECT * FROM dbo.TblManufacturingBatch WHERE FatoraID=@invoice AND DocumentType=@sheet",
                "@invoice", invoice, "@sheet", sheet)
            If batchRows.Rows.Count > 0 Then
                result.IsLegacy = False
                result.Version = Convert.ToInt32(N(batchRows.Rows(0), "Version", 1D))
                result.AllocationMode = CType(Convert.ToInt32(N(batchRows.Rows(0), "AllocationMode", 0D)), SilaInvoiceExpenseAllocationMode)
                result.DiscountPercent = ND(batchRows.Rows(0), "DiscountPercent")
                result.UseRelativeValueAllocation = N(batchRows.Rows(0), "RelativeValueAllocation", 0D) <> 0D
                result.AnchorMovementID = NL(batchRows.Rows(0), "AnchorMovementID")
            Else
                ' With no batch row, the allocation mode comes from the invoice header's
                ' ExpenseAllocationMode column.
                result.AllocationMode = CType(Convert.ToInt32(N(header, "ExpenseAllocationMode", 0D)), SilaInvoiceExpenseAllocationMode)
            End If

            ' Deleted batch output rows are excluded, so a movement row whose batch row is deleted
            ' keeps the values derived from the movement.
            Dim outputRows = Query(con, tx, "SELECT * FROM dbo.TblManufacturingBatchOutput WHERE FatoraID=@invoice AND DocumentType=@sheet AND Del=0",
                "@invoice", invoice, "@sheet", sheet)
            For Each output In result.Outputs
                ' Matching is by OutputLineID through a linear scan for each output; an output
                ' with no matching batch row is skipped and keeps its positional SortOrder and
                ' computed costs.
                Dim row = outputRows.Rows _
                    .Cast(Of DataRow)() _
                    .FirstOrDefault(Function(item) Convert.ToInt64(N(item, "OutputLineID", 0D)) = output.OutputLineID)
                If row Is Nothing Then Continue For
                output.SortOrder = Convert.ToInt32(N(row, "SortOrder", 0D))
                output.OverheadPercent = N(row, "OverheadPercent", 0D)
                output.ManualOverheadAmount = ND(row, "ManualOverheadAmount")
                output.RecipeLoaded = N(row, "RecipeLoaded", 0D) <> 0D
                output.DirectMaterialCost = N(row, "DirectMaterialCost", 0D)
                output.SharedMaterialCost = N(row, "SharedMaterialCost", 0D)
                output.EstimatedUnitPrice = ND(row, "EstimatedUnitPrice")
                ' The stored row version bytes are carried on each matched output.
                output.RowVersion = CType(row("RowVersion"), Byte())
            Next
            ' The document-level relative-value flag is copied to every output, including outputs
            ' with no batch row.
            For Each output In result.Outputs
                output.UseRelativeValueAllocation = result.UseRelativeValueAllocation
            Next
            ' Reorders by stored SortOrder, with OutputLineID breaking ties. For example, a stored
            ' order 0 and an unmatched output's positional 0 are put in OutputLineID order.
            result.Outputs = result.Outputs.OrderBy(Function(output) output.SortOrder).ThenBy(Function(output) output.OutputLineID).ToList()

            ' Contributions are not filtered on Del and keep ContributionID order.
            Dim contributions = Query(con, tx, "SELECT * FROM dbo.TblManufacturingBatchContribution WHERE FatoraID=@invoice AND DocumentType=@sheet ORDER BY ContributionID",
                "@invoice", invoice, "@sheet", sheet)
            For Each row As DataRow In contributions.Rows
                result.Contributions.Add(ReadContribution(row))
            Next

            ' Only undeleted demand links are read, in DemandLinkID order.
            Dim links = Query(con, tx, "SELECT * FROM dbo.TblManufacturingDemandLink WHERE FatoraID=@invoice AND DocumentType=@sheet AND Del=0 ORDER BY DemandLinkID",
                "@invoice", invoice, "@sheet", sheet)
            For Each row As DataRow In links.Rows
                result.DemandLinks.Add(New VelratoManufacturingDemandLink With {
                    .DemandLinkID = Convert.ToInt64(N(row, "DemandLinkID", 0D)),
                    .SourceDocumentType = Convert.ToInt64(N(row, "SourceDocumentType", 0D)),
                    .SourceFatoraID = Convert.ToInt64(N(row, "SourceFatoraID", 0D)),
                    .SourceMovementID = Convert.ToInt64(N(row, "SourceMovementID", 0D)),
                    .OutputLineID = Convert.ToInt64(N(row, "OutputLineID", 0D)),
                    .Quantity = N(row, "Quantity", 0D),
                    .IsCommitted = N(row, "IsCommitted", 0D) <> 0D
                })
            Next
        End If

        ' The effective-history flags stay at their defaults when the link table does not exist.
        ' The history flag is set when any accepted link originates from this invoice and sheet.
        If Convert.ToInt32(Scalar(con, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblInventoryEffectiveMovementLink',N'U') IS NULL THEN 0 ELSE 1 END")) = 1 Then
            result.HasEffectiveHistory = Convert.ToInt64(Scalar(
                con,
                tx,
                "SELECT COUNT_BIG(*) FROM dbo.TblInventoryEffectiveMovementLink WHERE OriginFatoraID=@id AND OriginDocumentType=@sheet AND Accepted=1",
                "@id",
                invoice,
                "@sheet",
                sheet)) > 0L
            If result.HasEffectiveHistory Then
                SilaInventoryEffectiveMovementProjection.ReadSource(con, tx)
                ' Groups accepted links by source movement and event kind and counts groups whose
                ' net quantity (KmiaShra minus KmiaPay) or signed cost is nonzero. A receipt of 5
                ' costing 100 and a reversal of 5 costing -100 sum to zero and are not counted, so
                ' history can exist with no net effect.
                result.HasEffectiveNetEffect = Convert.ToInt64(Scalar(
                    con,
                    tx,
                    "SELECT COUNT_BIG(*) " &
                    "FROM (" &
                    "SELECT l.SourceFatoraID,l.SourceDocumentType,l.SourceMovementID,l.EventKind " &
                    "FROM dbo.TblInventoryEffectiveMovementLink l " &
                    "JOIN dbo.TblFatoraHaraka h ON h.IDNumber=l.NativeMovementID AND h.FatoraID=l.NativeFatoraID AND h.DocumentType=l.NativeDocumentType " &
                    "WHERE l.OriginFatoraID=@id AND l.OriginDocumentType=@sheet AND l.Accepted=1 " &
                    "GROUP BY l.SourceFatoraID,l.SourceDocumentType,l.SourceMovementID,l.EventKind " &
                    "HAVING SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0))<>0 OR SUM(l.ValueDirection*ABS(h.InventoryCostTotal))<>0" &
                    ") x",
                    "@id",
                    invoice,
                    "@sheet",
                    sheet)) > 0L
            End If
        End If
        ' Set when any revision row names this invoice and sheet as its parent; skipped if the
        ' revision table is absent.
        If Convert.ToInt32(Scalar(con, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblManufacturingSourceRevision',N'U') IS NULL THEN 0 ELSE 1 END")) = 1 Then
            result.HasNewerRevision = Convert.ToInt64(Scalar(
                con,
                tx,
                "SELECT COUNT_BIG(*) FROM dbo.TblManufacturingSourceRevision WHERE ParentFatoraID=@id AND ParentDocumentType=@sheet",
                "@id",
                invoice,
                "@sheet",
                sheet)) > 0L
        End If
        ' The snapshot is taken last, after every read, using the same lockRows choice as the rest
        ' of the load.
        result.Snapshot = SilaInvoiceDocumentPostingService.CaptureSnapshot(con, tx, invoice, sheet, 14, lockRows)
        Return result
    End Function

    ''' <summary>
    ''' Builds a text payload from the batch tables in a fixed order and returns its SHA-256 hash as
    ''' Base64, so any change to a column value in the rows it reads changes the result. It returns
    ''' an empty string when the batch schema is missing.
    ''' </summary>
    Public Shared Function CaptureSnapshot(
        ByVal con As SqlConnection,
        ByVal tx As SqlTransaction,
        ByVal invoice As Long,
        ByVal sheet As Long,
        Optional ByVal lockRows As Boolean = True
    ) As String
        If Not SchemaAvailable(con, tx) Then Return ""
        Dim payload As New StringBuilder()
        ' Each pair holds a table name and the ORDER BY columns, so rows are always serialised in
        ' the same order and the hash is repeatable.
        For Each sourceDefinition In New String()() {
            New String() {"TblManufacturingBatch", "FatoraID,DocumentType"},
            New String() {"TblManufacturingBatchOutput", "OutputLineID"},
            New String() {"TblManufacturingBatchContribution", "ContributionID"},
            New String() {"TblManufacturingBatchExpenseOrigin", "ExpenseOriginID"},
            New String() {"TblManufacturingDemandLink", "DemandLinkID"},
            New String() {"TblManufacturingDemandReturnMap", "ReturnMapID"}
        }
            Dim table As DataTable
            ' The return map is not keyed by invoice, so it is reached through this invoice's
            ' demand links. If the table is absent, the loop continues before the name is
            ' appended, so the payload has no entry for it.
            If sourceDefinition(0) = "TblManufacturingDemandReturnMap" Then
                If Convert.ToInt32(Scalar(con, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblManufacturingDemandReturnMap',N'U') IS NULL THEN 0 ELSE 1 END")) = 0 Then
                    Continue For
                End If
                ' Selects every map row that shares a return movement with any map row whose
                ' source movement is linked to this invoice, so sibling map rows for the same
                ' return are included in the hash.
                table = Query(con, tx, "SELECT m.* FROM dbo.TblManufacturingDemandReturnMap m" & SilaInvoiceDocumentPostingService.SnapshotLockHint(lockRows) &
                                      " WHERE EXISTS(SELECT 1 FROM dbo.TblManufacturingDemandReturnMap linked " &
                                      "JOIN dbo.TblManufacturingDemandLink l ON l.SourceDocumentType=linked.SourceDocumentType AND l.SourceFatoraID=linked.SourceFatoraID AND l.SourceMovementID=linked.SourceMovementID " &
                                      "WHERE l.FatoraID=@invoice AND l.DocumentType=@sheet AND linked.ReturnDocumentType=m.ReturnDocumentType AND linked.ReturnFatoraID=m.ReturnFatoraID AND linked.ReturnMovementID=m.ReturnMovementID) " &
                                      "ORDER BY m.ReturnMapID",
                    "@invoice", invoice, "@sheet", sheet)
            Else
                ' The table name and ORDER BY columns come only from the fixed list above; invoice
                ' and sheet are bound as parameters.
                table = Query(con, tx,
                    "SELECT * FROM dbo." & sourceDefinition(0) & SilaInvoiceDocumentPostingService.SnapshotLockHint(lockRows) & " WHERE FatoraID=@invoice AND DocumentType=@sheet ORDER BY " & sourceDefinition(1),
                    "@invoice", invoice, "@sheet", sheet)
            End If
            ' The table name is appended even when no rows match, so an empty table still affects
            ' the hash.
            payload.Append(sourceDefinition(0)).Append("|")
            For Each row As DataRow In table.Rows
                For Each column As DataColumn In table.Columns
                    Dim value = row(column)
                    Dim text As String
                    ' A database null is written as a tilde, so it encodes differently from an
                    ' empty string (length 0).
                    If value Is DBNull.Value Then
                        text = "~"
                    ElseIf TypeOf value Is Byte() Then
                        ' Binary values such as row versions are written as Base64, dates use the
                        ' round-trip "O" format, and everything else uses the invariant culture,
                        ' so the hash does not depend on the thread culture.
                        text = Convert.ToBase64String(CType(value, Byte()))
                    ElseIf TypeOf value Is DateTime Then
                        text = CType(value, DateTime).ToString("O", System.Globalization.CultureInfo.InvariantCulture)
                    Else
                        text = Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                    ' The length prefix marks where each value ends: "a;b" is written as "3:a;b;",
                    ' so separators inside a value cannot shift the field boundaries.
                    payload.Append(column.ColumnName).Append(":").Append(text.Length).Append(":").Append(text).Append(";")
                Next
                payload.AppendLine()
            Next
        Next
        ' The UTF-8 bytes of the payload are hashed, and the 32-byte digest is returned as a
        ' 44-character Base64 string.
        Using digest = SHA256.Create()
            Return Convert.ToBase64String(digest.ComputeHash(Encoding.UTF8.GetBytes(payload.ToString())))
        End Using
    End Function

    Public Shared Sub GuardDraft(
        ByVal con As SqlConnection,
        ByVal tx As SqlTransaction,
        ByVal invoice As Long,
        ByVal sheet As Long,
        ByVal expectedSnapshot As String
    )
        ' Order matters: the transaction and posting lock come first, so the header, revision
        ' check and snapshot comparison all run under the lock.
        RequireTransaction(con, tx)
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
        Dim header = ReadHeader(con, tx, invoice, sheet, True, True)
        SilaInvoiceDocumentPostingService.AssertManufacturingSourceRevisionRequired(con, tx, invoice, sheet)
        ' Only a draft (DocumentWait 1) may be edited; an approved document is rejected before its
        ' snapshot is compared.
        If N(header, "DocumentWait", 1D) <> 1D Then Throw New InvalidOperationException("ألغِ اعتماد مذكرة التصنيع قبل تعديل المنتجات أو الخامات.")
        ' A blank snapshot means the caller never finished a read and is rejected outright rather
        ' than compared.
        If String.IsNullOrWhiteSpace(expectedSnapshot) Then Throw New InvalidOperationException("يلزم اكتمال قراءة المذكرة قبل تعديلها.")
        ' The comparison is ordinal against a fresh locked capture. A mismatch raises
        ' DBConcurrencyException, unlike the other checks, so callers can tell a stale read from
        ' other failures.
        If Not String.Equals(expectedSnapshot, SilaInvoiceDocumentPostingService.CaptureSnapshot(con, tx, invoice, sheet, 14, True), StringComparison.Ordinal) Then
            Throw New DBConcurrencyException("تغيرت مذكرة التصنيع في جلسة أخرى؛ أعد تحميلها قبل التعديل.")
        End If
        ' The schema check runs after the snapshot comparison, so a stale read is reported before
        ' a missing schema.
        If Not SchemaAvailable(con, tx) Then Throw New InvalidOperationException("لم يكتمل تحديث بيانات التصنيع المتعدد.")
    End Sub

    Public Shared Function CreateDraft(
        ByVal connectionString As String,
        ByVal invoice As Long,
        ByVal sheet As Long,
        ByVal outputs As IEnumerable(Of SilaManufacturingBatchOutput),
        ByVal mode As SilaInvoiceExpenseAllocationMode,
        ByVal anchor As Long?,
        Optional ByVal rawStore As Long = 0,
        Optional ByVal loadRecipes As Boolean = True,
        Optional ByVal expectedSnapshot As String = Nothing
    ) As VelratoManufacturingBatchDocument
        ' Authorisation runs before any connection opens. Serializable isolation holds the ranges
        ' read until commit, and leaving Using without Commit rolls the transaction back.
        AuthorizeDraft()
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                Dim result = CreateDraft(con, tx, invoice, sheet, outputs, mode, anchor, rawStore, loadRecipes, expectedSnapshot)
                tx.Commit()
                Return result
            End Using
        End Using
    End Function

    Public Shared Function CreateDraft(
        ByVal con As SqlConnection,
        ByVal tx As SqlTransaction,
        ByVal invoice As Long,
        ByVal sheet As Long,
        ByVal outputs As IEnumerable(Of SilaManufacturingBatchOutput),
        ByVal mode As SilaInvoiceExpenseAllocationMode,
        ByVal anchor As Long?,
        Optional ByVal rawStore As Long = 0,
        Optional ByVal loadRecipes As Boolean = True,
        Optional ByVal expectedSnapshot As String = Nothing
    ) As VelratoManufacturingBatchDocument
        RequireTransaction(con, tx)
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
        Dim header = ReadHeader(con, tx, invoice, sheet, True, True)
        ' Creation needs a draft header and the full batch schema.
        If N(header, "DocumentWait", 1D) <> 1D OrElse Not SchemaAvailable(con, tx) Then
            Throw New InvalidOperationException("يلزم دفتر تصنيع محدّث ومسودة قابلة للتعديل.")
        End If
        ' A document that already has movements is never created over: GuardDraft runs first, so a
        ' stale or non-draft document reports that error, and otherwise the method throws and
        ' directs the user to add a product or save the existing draft.
        If Convert.ToInt32(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@sheet",
            "@invoice", invoice, "@sheet", sheet)) > 0 Then
            GuardDraft(con, tx, invoice, sheet, expectedSnapshot)
            Throw New InvalidOperationException("المذكرة تحتوي حركات؛ استخدم إضافة منتج أو حفظ المسودة الحالية.")
        End If
        ' The loop below changes the results of Copy, not the objects the caller passed in.
        Dim list = outputs.Select(Function(output) output.Copy()).ToList()
        ' Requires at least one output, and every output must have OutputLineID 0, meaning not yet
        ' saved.
        If list.Count = 0 OrElse list.Any(Function(output) output.OutputLineID <> 0) Then
            Throw New InvalidOperationException("أضف قائمة منتجات جديدة ذات هويات غير محفوظة.")
        End If
        ' A raw-material store of zero or less falls back to the header's StoreID.
        If rawStore <= 0 Then rawStore = Convert.ToInt64(N(header, "StoreID", 0D))
        ' Captured before any write so the operation record can pair it with the snapshot after
        ' the writes.
        Dim expectedBefore = SilaInvoiceDocumentPostingService.CaptureSnapshot(con, tx, invoice, sheet, 14, True)
        Using scope = EnterBatchWriter(con, tx)
            ' Batch metadata and joint cost mode are written before any output row is persisted.
            EnsureMetadata(con, tx, invoice, sheet, mode, anchor)
            PersistJointCostMode(con, tx, invoice, sheet, list)
            For Each output In list
                ValidateOutput(con, tx, output)
                GuardOutputStorePermission(con, tx, sheet, header, output, Nothing)
                ' An output with no cost center inherits the header's TreeCostID.
                If output.CostCenterID = 0 Then output.CostCenterID = Convert.ToInt64(N(header, "TreeCostID", 0D))
                ' Costs are zeroed before persisting; RefreshDraftCosts after the loop
                ' recalculates them for the whole batch under the chosen mode.
                output.InventoryCostTotal = 0D
                output.UnitCost = 0D
                output.DirectMaterialCost = 0D
                output.ExpenseAllocated = 0D
                ' Each output uses the header's currency ID and exchange rate.
                PersistOutput(con, tx, invoice, sheet, output, Convert.ToInt64(N(header, "CurrID", 0D)), N(header, "CurrSarf", 0D))
                If loadRecipes Then LoadRecipeIntoDraft(con, tx, invoice, sheet, output, rawStore, header, True, True)
            Next
            RefreshDraftCosts(con, tx, invoice, sheet, mode)
        End Using
        ' The reload runs in the same transaction with row locks, and its snapshot becomes the
        ' after-value in the operation record.
        Dim result = Load(con, tx, invoice, sheet, True)
        SilaInvoiceDocumentPostingService.RecordManufacturingOperation(
            con, tx, invoice, sheet, "إنشاء مسودة التصنيع", expectedBefore, result.Snapshot)
        Return result
    End Function

    Public Shared Function SaveDraft(
        ByVal connectionString As String,
        ByVal invoice As Long,
        ByVal sheet As Long,
        ByVal outputs As IEnumerable(Of SilaManufacturingBatchOutput),
        ByVal mode As SilaInvoiceExpenseAllocationMode,
        ByVal anchor As Long?,
        ByVal expectedSnapshot As String
    ) As VelratoManufacturingBatchDocument
        ' Passes the caller's snapshot to RunDraft with a delegate that runs the con/tx SaveDraft
        ' overload on the supplied connection and transaction.
        Return RunDraft(
            connectionString,
            invoice,
            sheet,
            expectedSnapshot,
            Sub(con, tx)
                SaveDraft(con, tx, invoice, sheet, outputs, mode, anchor)
            End Sub)
    End Function

    Public Shared Function AddOutputDraft(
        ByVal connectionString As String,
        ByVal invoice As Long,
        ByVal sheet As Long,
        ByVal output As SilaManufacturingBatchOutput,
        ByVal rawStore As Long,
        ByVal loadRecipe As Boolean,
        ByVal expectedSnapshot As String
    ) As VelratoManufacturingBatchDocument
        ' Uses the same RunDraft path as SaveDraft, with the delegate calling AddOutput;
        ' loadRecipe and rawStore are passed through unchanged.
        Return RunDraft(
            connectionString,
            invoice,
            sheet,
            expectedSnapshot,
            Sub(con, tx)
                AddOutput(con, tx, invoice, sheet, output, rawStore, loadRecipe)
            End Sub)
    End Function

    Public Shared Function ReloadOutputDraft(
        ByVal connectionString As String,
        ByVal invoice As Long,
        ByVal sheet As Long,
        ByVal output As SilaManufacturingBatchOutput,
        ByVal rawStore As Long,
        ByVal expectedSnapshot As String,
        Optional ByVal replaceManual As Boolean = False
    ) As VelratoManufacturingBatchDocument
        ' The delegate calls UpdateOutput; replaceManual defaults to False and is passed through
        ' unchanged.
        Return RunDraft(
            connectionString,
            invoice,
            sheet,
            expectedSnapshot,
            Sub(con, tx)
                UpdateOutput(con, tx, invoice, sheet, output, rawStore, replaceManual)
            End Sub)
    End Function

End Class
