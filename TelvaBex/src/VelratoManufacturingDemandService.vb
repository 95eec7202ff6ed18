' Turns selected posted movements or invoices into proposed manufacturing drafts, per item and
' store. In net-sales mode it nets sales against returns and existing production links; in
' stock-shortage mode it measures each item/store's negative balance minus open production drafts.
' Preview loads the selection into session temp tables, builds the rows and hashes every row it
' read into a snapshot. CreateDraft rebuilds that preview inside a serializable transaction under
' the posting lock and proceeds only if the hash matches. It then writes the header, output lines,
' demand links and return maps. ValidateReservedSources re-checks saved links later, inside a
' caller's transaction.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Holds only shared members; the private constructor keeps the class from being instantiated.
''' </summary>
Public NotInheritable Class VelratoManufacturingDemandService
    Private Sub New()
    End Sub
    ''' <summary>
    ''' Display needs two things: the manufacturing activity being available and display rights on
    ''' the "BarFatoraEntaj" legacy permission.
    ''' </summary>
    Public Shared Function CanDisplay() As Boolean
        Return VelratoModuleAccessService.ManufacturingActivityAvailable() AndAlso SilaPermissionEvaluator.EvaluateLegacyPermission("BarFatoraEntaj", False).DisplayAllowed
    End Function
    ''' <summary>
    ''' Creation also needs execute rights on the same legacy permission and document-level Create
    ''' on type 14. LoadBooks and ReadBook filter sheets on the same type 14.
    ''' </summary>
    Public Shared Function CanCreate() As Boolean
        Return VelratoModuleAccessService.ManufacturingActivityAvailable() AndAlso SilaPermissionEvaluator.EvaluateLegacyPermission("BarFatoraEntaj", False).ExecuteAllowed AndAlso SilaPermissionEvaluator.CanExecuteDocument(14, "Create", False)
    End Function
    ''' <summary>
    ''' Builds an OUTER APPLY fragment that a caller's movement query can join. It exposes two sums
    ''' per source movement: VelratoMfgCovered, summed over links whose owner has DocumentWait=0,
    ''' and VelratoMfgReserved, summed over owners with DocumentWait=1. Both columns come back NULL
    ''' when a movement has no live link, because SUM over no rows yields NULL. A blank alias falls
    ''' back to "h".
    ''' </summary>
    Public Shared Function MovementCoverageApplySql(ByVal movementAlias As String) As String
        Dim a = If(String.IsNullOrWhiteSpace(movementAlias), "h", movementAlias.Trim())
        Return " OUTER APPLY (SELECT SUM(CASE WHEN mf.DocumentWait=0 THEN ml.Quantity ELSE 0 END) AS VelratoMfgCovered, SUM(CASE WHEN mf.DocumentWait=1 THEN ml.Quantity ELSE 0 END) AS VelratoMfgReserved FROM dbo.TblManufacturingDemandLink ml JOIN dbo.TblFatora mf ON mf.FatoraID=ml.FatoraID AND mf.DocumentType=ml.DocumentType WHERE ml.SourceMovementID=" & a & ".IDNumber AND ml.SourceDocumentType=" & a & ".DocumentType AND ml.SourceFatoraID=" & a & ".FatoraID AND ISNULL(ml.Del,0)=0 AND ISNULL(mf.Del,0)=0) VelratoMfg "
    End Function
    ''' <summary>
    ''' Passes no transaction to the command. With SqlClient the connection must therefore have no
    ''' pending transaction, or the command throws.
    ''' </summary>
    Public Shared Function ManufacturingLinkTableExists(ByVal con As SqlConnection) As Boolean
        Return Convert.ToInt32(Scalar(con, Nothing, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblManufacturingDemandLink',N'U') IS NOT NULL THEN 1 ELSE 0 END"), CultureInfo.InvariantCulture) = 1
    End Function
    ''' <summary>
    ''' Checks creation rights before opening the connection. User number 0 sees every type-14 book;
    ''' any other user sees only sheets tied to their role groups through TblGroupAndSheet. Null
    ''' default store ids come back as 0.
    ''' </summary>
    Public Shared Function LoadBooks(ByVal connectionString As String) As DataTable
        EnsureCreatePermission()
        Using con As New SqlConnection(connectionString)
            con.Open()
            Dim u = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
            Dim books = If(u = 0, "", " AND s.SheetID IN(SELECT SheetID FROM dbo.TblGroupAndSheet WHERE GroupNo IN(" & VelratoWorkspaceAuthorizationService.RoleGroupNumbersSql(u) & "))")
            Return Query(con, Nothing, "SELECT s.SheetID,s.SheetName,ISNULL(s.FatoraStoreID,0) RawStoreID,ISNULL(s.FatoraEntajStoreID,0) OutputStoreID FROM dbo.TblSheet s WHERE ISNULL(s.Del,0)<>1 AND s.DocumentType=14" & books & " ORDER BY s.SheetName")
        End Using
    End Function

    ''' <summary>
    ''' "WHERE 1=1" lets each appended filter start with AND. StoreDeletionFilter adds the Del test
    ''' only when TblStore has that column, and LockedStoreFilter appends the locked-store
    ''' restriction.
    ''' </summary>
    Public Shared Function LoadStores(ByVal connectionString As String) As DataTable
        EnsureCreatePermission()
        Using con As New SqlConnection(connectionString)
            con.Open()
            Return Query(con, Nothing, "SELECT s.StoreID,s.StoreName FROM dbo.TblStore s WHERE 1=1" & StoreDeletionFilter(con, Nothing) & SilaInventoryReportQueryPolicy.LockedStoreFilter("s.StoreID") & " ORDER BY s.StoreName")
        End Using
    End Function

    ''' <summary>
    ''' Unlike most entry points here, this method runs no permission check. It lists units with a
    ''' positive factor, the default unit first, then by factor. DefaultUnit orders factor first
    ''' instead, so the two can pick different units.
    ''' </summary>
    Public Shared Function LoadUnits(ByVal connectionString As String, ByVal itemID As Long) As DataTable
        Using con As New SqlConnection(connectionString)
            con.Open()
            Return Query(con, Nothing, "SELECT UnitID,UnitName,UnitKmia FROM dbo.TblUnity WHERE ItemID=@item AND UnitKmia>0 ORDER BY UnitDefult DESC,UnitKmia,UnitID", "@item", itemID)
        End Using
    End Function
    ''' <summary>
    ''' Runs without a transaction, so ReadMovements adds no lock hints. The temp tables made by
    ''' BuildPreview live on this connection and vanish when it is disposed. The cutoff is truncated
    ''' to a date before use.
    ''' </summary>
    Public Shared Function Preview(ByVal connectionString As String, ByVal selection As VelratoManufacturingDemandSelection, ByVal mode As SilaManufacturingDemandMode, ByVal cutoffDate As Date, Optional ByVal manualReturnMaps As IEnumerable(Of SilaManufacturingDemandReturnMap) = Nothing) As VelratoManufacturingDemandPreviewResult
        EnsureCreatePermission()
        ' A selection with neither movement ids nor invoices is rejected before any connection is
        ' opened.
        If selection Is Nothing OrElse (selection.MovementIDs.Count = 0 AndAlso selection.Invoices.Count = 0) Then Throw New ArgumentException("حدد سطور حركة أو فواتير أولاً.")
        Using con As New SqlConnection(connectionString)
            con.Open()
            Return BuildPreview(con, Nothing, selection, mode, cutoffDate.Date, manualReturnMaps)
        End Using
    End Function

    ''' <summary>
    ''' Persists a waiting manufacturing draft from a preview the caller already holds. The whole
    ''' operation is one transaction, so any failure leaves no header, output, link or return map
    ''' behind.
    ''' </summary>
    Public Shared Function CreateDraft(ByVal connectionString As String, ByVal preview As VelratoManufacturingDemandPreviewResult, ByVal sheetID As Long, ByVal productionDate As Date) As VelratoManufacturingBatchDocument
        EnsureCreatePermission()
        ' Rejects a missing preview, or one whose CanCreate flag is false, before any database
        ' work.
        If preview Is Nothing OrElse Not preview.CanCreate Then Throw New InvalidOperationException("أكمل كميات المنتجات وتسوية المردودات والقوالب قبل إنشاء المسودة.")
        ' The permission identity captured when the preview was built must still match. A change
        ' of user or permission scope forces a new preview.
        If preview.PermissionIdentity <> VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity() Then Throw New DBConcurrencyException("تغير المستخدم أو نطاق صلاحياته؛ أعد تحميل المعاينة.")
        Using con As New SqlConnection(connectionString)
            con.Open()
            ' Serializable isolation keeps the ranges read under HOLDLOCK below unchanged until
            ' commit. Together with the posting lock, the checks that follow therefore stay true
            ' while the draft is written.
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                Try
                    SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
                    ' Rebuilds the preview from the same selection, mode, cutoff and return maps,
                    ' now inside the transaction. ReadMovements therefore takes UPDLOCK/HOLDLOCK
                    ' on the rows it reads.
                    Dim fresh = BuildPreview(con, tx, preview.Selection, preview.Mode, preview.CutoffDate, preview.Returns.SelectMany(Function(r) r.Maps))
                    If fresh.NothingToProduce Then Throw New DBConcurrencyException("تغيرت الحركات أو المردودات أو حجز الإنتاج منذ المعاينة؛ أعد تحديثها قبل إنشاء المسودة.")
                    ' The snapshot hashes movements, links, return maps, recipes, units and
                    ' computed row totals. Any difference from the stored hash means the user saw
                    ' stale data, and an empty stored snapshot is refused too.
                    If String.IsNullOrEmpty(preview.SourceSnapshot) OrElse preview.SourceSnapshot <> fresh.SourceSnapshot Then Throw New DBConcurrencyException("تغيرت الحركات أو المردودات أو حجز الإنتاج منذ المعاينة؛ أعد تحديثها قبل إنشاء المسودة.")
                    ' Even with a matching hash, a return that still has an unresolved quantity
                    ' blocks creation.
                    If fresh.Returns.Any(Function(r) r.Unresolved <> 0D) Then Throw New DBConcurrencyException("تغيرت المردودات؛ أعد تسويتها في المعاينة.")
                    ' In net-sales mode the production date may not follow the earliest eligible
                    ' sale date from the fresh build. For example, with the first sale on the
                    ' 10th, the 11th is rejected and the 10th or earlier is accepted.
                    If preview.Mode = SilaManufacturingDemandMode.NetSelectedSales AndAlso productionDate.Date > fresh.ProductionDate.Date Then
                        Throw New InvalidOperationException("تاريخ الإنتاج يجب ألا يلي أول بيع محدد؛ اختر يوم أول بيع أو يومًا أسبق.")
                    End If
                    ' Quantities and included flags come from the caller's preview; each one is
                    ' checked against the fresh build below.
                    Dim creationRows = preview.Rows.Where(Function(r) r.Include).ToList()
                    For Each requested In creationRows
                        ' Fresh rows are grouped by item and store, so at most one row matches a
                        ' key and SingleOrDefault cannot see duplicates.
                        Dim current = fresh.Rows.SingleOrDefault(Function(r) r.ItemID = requested.ItemID AndAlso r.SourceStoreID = requested.SourceStoreID)
                        ' The requested base quantity must be positive and no more than what is
                        ' available now. For example, with 12 available, 12 passes and 12.5 is
                        ' rejected.
                        If current Is Nothing OrElse requested.RequestedBaseQuantity <= 0D OrElse requested.RequestedBaseQuantity > current.AvailableBaseQuantity Then Throw New DBConcurrencyException("تغيرت الكمية المتاحة للصنف " & requested.ItemName & "؛ أعد تحميل المعاينة.")
                        If Not current.HasRecipe Then Throw New InvalidOperationException("لا يوجد قالب تصنيع للصنف " & requested.ItemName & ".")
                        ' Uses the fresh sources, so the link allocation below draws on current
                        ' Available values, not the caller's copies.
                        requested.Sources = current.Sources
                        ' Checks that the unit still belongs to the item with the same factor. The
                        ' output store is then checked against deletion and lock filters.
                        ValidateUnit(con, tx, requested)
                        ValidateStore(con, tx, requested.StoreID)
                    Next
                    ' ReadBook locks the sheet row and applies the same role restriction as
                    ' LoadBooks.
                    Dim book = ReadBook(con, tx, sheetID)
                    ' A raw store chosen in the preview overrides the book's default. The batch
                    ' service decides whether a store other than the default is allowed, and a
                    ' refusal raises UnauthorizedAccessException.
                    Dim rawStore = If(preview.RawStoreID > 0, preview.RawStoreID, L(book, "FatoraStoreID"))
                    If Not SilaManufacturingBatchService.CanUseOutputStore(L(book, "FatoraStoreID"), rawStore) Then Throw New UnauthorizedAccessException("تغيير مخزن صرف الخام يحتاج صلاحية تغيير المخزن؛ استخدم المخزن الافتراضي لدفتر التصنيع.")
                    ValidateStore(con, tx, rawStore)
                    ' The book's TblNoName value names the table used to allocate invoice ids, and
                    ' it is spliced into SQL text. The regex limits it to a plain identifier, and
                    ' the query below requires it to be a dbo table whose identity column is
                    ' FatoraID.
                    Dim clientNo = Convert.ToString(book("TblNoName"), CultureInfo.InvariantCulture)
                    If Not Regex.IsMatch(clientNo, "\A[A-Za-z_][A-Za-z0-9_]*\z") Then Throw New InvalidOperationException("جدول أرقام دفتر التصنيع غير صالح.")
                    If Query(con, tx, "SELECT c.name FROM sys.identity_columns c JOIN sys.tables t ON t.object_id=c.object_id JOIN sys.schemas sc ON sc.schema_id=t.schema_id WHERE sc.name=N'dbo' AND t.name=@name AND c.name=N'FatoraID'", "@name", clientNo).Rows.Count <> 1 Then Throw New InvalidOperationException("جدول أرقام دفتر التصنيع لا يحتوي هوية الفاتورة الصحيحة.")
                    Dim user = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
                    ' Inserting a row into the allocation table yields the new FatoraID through
                    ' SCOPE_IDENTITY.
                    Dim invoice = Convert.ToInt64(Scalar(con, tx, "INSERT dbo.[" & clientNo & "](SaveUser) VALUES(@user); SELECT CONVERT(bigint,SCOPE_IDENTITY());", "@user", user), CultureInfo.InvariantCulture)
                    ' Reads the latest document number of this book under UPDLOCK/HOLDLOCK, so
                    ' concurrent creators in the same book wait here. That number seeds
                    ' GetNextSerial, and the result goes to NextOrClassic.
                    Dim lastNumber = Convert.ToString(Scalar(con, tx, "SELECT TOP(1) DocumentNo FROM dbo.TblFatora WITH(UPDLOCK,HOLDLOCK) WHERE DocumentType=@sheet ORDER BY FatoraID DESC", "@sheet", sheetID), CultureInfo.InvariantCulture)
                    Dim serial = VelratoDocumentNumbering.NextOrClassic(con, tx, sheetID, TelvaBexModule.GetNextSerial(lastNumber), Nothing)
                    ' When numbering yields nothing, the allocated invoice id serves as the
                    ' document number.
                    If String.IsNullOrWhiteSpace(serial) Then serial = invoice.ToString(CultureInfo.InvariantCulture)
                    Dim now = Date.Now
                    ' Writes the header as a waiting document (DocumentWait=1) with zero totals,
                    ' stamped with one Date.Now. InsertValues drops any key that is not an
                    ' insertable column of TblFatora, so extra keys here are harmless.
                    InsertValues(con, tx, "TblFatora", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"FatoraID", invoice}, {"DocumentType", sheetID}, {"DocumentNo", serial}, {"DocumentDate", productionDate.Date}, {"SaveUser", user}, {"SaveDate", now.Date}, {"SaveTime", now.TimeOfDay}, {"DocumentWait", 1}, {"Del", 0}, {"FatoraType", 0}, {"FatoraBusy", 1}, {"QaidID", 0}, {"ExpenseAllocationMode", 0}, {"TreeID", 0}, {"TreeCostID", SecurityNumber("TreeCostID")}, {"CurrID", CLng(TelvaBexModule.SysCurrID)}, {"CurrSarf", 1D}, {"StoreID", rawStore}, {"FatoraNote", "مذكرة تصنيع من " & If(preview.Mode = SilaManufacturingDemandMode.NetSelectedSales, "صافي المبيعات المحددة", "العجز المخزني المحدد")}, {"FatoraTotal", 0D}, {"FatoraAlkhasm", 0D}, {"FatoraAlsafy", 0D}, {"FatoraAlmadfo", 0D}, {"FatoraAlbaqy", 0D}, {"CurrFatoraTotal", 0D}, {"CurrFatoraAlkhasm", 0D}, {"CurrFatoraAlsafy", 0D}, {"CurrFatoraAlmadfo", 0D}, {"CurrFatoraAlbaqy", 0D}, {"FatoraAlmadfoCard", 0D}, {"CurrFatoraAlmadfoCard", 0D}, {"TreeID_Khazena", 0}, {"TreeID_Card", 0}, {"TalabyaID", 0}, {"FromStoreID", 0}, {"ToStoreID", 0}, {"FromTreeCostID", 0}, {"ToTreeCostID", 0}, {"GarmetraAmalID", 0}, {"TreeID_Mandob", 0}, {"ShippingComID", 0}, {"FatoraTotalCost", 0D}})
                    Dim outputs As New List(Of SilaManufacturingBatchOutput)
                    For i = 0 To creationRows.Count - 1
                        Dim x = creationRows(i)
                        ' SortOrder carries the list index, so each created output line can be
                        ' matched back to its demand row below.
                        outputs.Add(New SilaManufacturingBatchOutput() With {.ItemID = x.ItemID, .ItemName = x.ItemName, .Quantity = x.Quantity, .UnitID = x.UnitID, .UnitFactor = x.UnitFactor, .StoreID = x.StoreID, .CostCenterID = SecurityNumber("TreeCostID"), .OverheadPercent = x.OverheadPercent, .SortOrder = i})
                    Next

                    ' The anchor movement is kept only when the production date equals the first
                    ' sale date. ValidateReservedSources derives its anchor by the same rule.
                    Dim anchor As Long? = Nothing
                    If fresh.AnchorMovementID.HasValue AndAlso productionDate.Date = fresh.ProductionDate.Date Then anchor = fresh.AnchorMovementID
                    Dim draft = SilaManufacturingBatchService.CreateDraft(con, tx, invoice, sheetID, outputs, preview.AllocationMode, anchor, rawStore, True, Nothing)
                    ' Saves only the return maps that were not already stored, taken from the
                    ' fresh build.
                    PersistReturnMaps(con, tx, fresh.Returns)
                    For i = 0 To creationRows.Count - 1
                        ' Only net-sales mode writes demand links; shortage-mode drafts have no
                        ' sale sources.
                        If preview.Mode <> SilaManufacturingDemandMode.NetSelectedSales Then Continue For
                        Dim requested = creationRows(i).RequestedBaseQuantity
                        Dim output = draft.Outputs.Single(Function(o) o.SortOrder = i)
                        ' Allocates oldest sale first, breaking ties by movement id, and takes
                        ' min(remaining, available) from each source. For example, a request of 10
                        ' against sources with 4 and 8 available gives links of 4 and 6.
                        For Each source In creationRows(i).Sources.OrderBy(Function(s) s.DocumentDate).ThenBy(Function(s) s.MovementID)
                            Dim qty = Math.Min(requested, source.Available)
                            If qty > 0D Then
                                Execute(con, tx, "INSERT dbo.TblManufacturingDemandLink(FatoraID,DocumentType,SourceDocumentType,SourceFatoraID,SourceMovementID,OutputLineID,Quantity,IsCommitted,Del) VALUES(@invoice,@sheet,@sourcesheet,@sourceinvoice,@movement,@output,@quantity,0,0)", "@invoice", invoice, "@sheet", sheetID, "@sourcesheet", source.DocumentType, "@sourceinvoice", source.FatoraID, "@movement", source.MovementID, "@output", output.OutputLineID, "@quantity", qty)
                                requested = requested - qty
                                If requested = 0D Then Exit For
                            End If
                        Next
                        ' Leftover quantity means the sources no longer cover the row, so the
                        ' whole transaction is rolled back.
                        If requested <> 0D Then Throw New DBConcurrencyException("لم تطابق مصادر البيع كمية المنتج؛ لم تُنشأ المسودة.")
                    Next
                    ' Reloads the draft so the recorded snapshot includes the demand links just
                    ' written.
                    draft = SilaManufacturingBatchService.Load(con, tx, invoice, sheetID, True)
                    Using SilaManufacturingBatchService.EnterBatchWriter(con, tx)
                        SilaInvoiceDocumentPostingService.RecordManufacturingOperation(con, tx, invoice, sheetID, If(preview.Mode = SilaManufacturingDemandMode.NetSelectedSales, "إنشاء تصنيع من المبيعات", "إنشاء تصنيع من عجز المخزون"), Nothing, draft.Snapshot)
                    End Using
                    tx.Commit()
                    Return draft
                Catch
                    ' A failing rollback is swallowed so the original exception is the one
                    ' rethrown.
                    Try : tx.Rollback() : Catch : End Try
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Re-checks a draft's saved sale links from inside the caller's own transaction. It verifies
    ''' each source sale, its returns and the reservations held by other drafts, then realigns the
    ''' stored anchor. With restoring set, soft-deleted links are checked too.
    ''' </summary>
    Public Shared Sub ValidateReservedSources(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal invoice As Long, ByVal sheet As Long, Optional ByVal restoring As Boolean = False)
        ' Locks must be taken in the same transaction that will post or restore the draft, so a
        ' separate connection or transaction is refused.
        If con Is Nothing OrElse tx Is Nothing OrElse tx.Connection IsNot con Then Throw New InvalidOperationException("يلزم اتصال ومعاملة التصنيع نفسها للتحقق من مصادر الإنتاج.")
        ' Locks the links and joins each to its live output line, exposing that line's item as
        ' OutputItemID for the item check below.
        Dim reserved = Query(con, tx, "SELECT l.*,o.ItemID OutputItemID FROM dbo.TblManufacturingDemandLink l WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblManufacturingBatchOutput b ON b.OutputLineID=l.OutputLineID AND b.FatoraID=l.FatoraID AND b.DocumentType=l.DocumentType JOIN dbo.TblFatoraHaraka o ON o.IDNumber=b.OutputLineID AND o.FatoraID=b.FatoraID AND o.DocumentType=b.DocumentType WHERE l.FatoraID=@invoice AND l.DocumentType=@sheet AND ISNULL(b.Del,0)=0" & If(restoring, "", " AND ISNULL(l.Del,0)=0"), "@invoice", invoice, "@sheet", sheet)
        ' A draft with no links, such as one from shortage mode, needs no checks and keeps its
        ' anchor as stored.
        If reserved.Rows.Count = 0 Then Return
        ' Tracks the earliest source date and, on that date, the smallest source movement id,
        ' which becomes the derived anchor.
        Dim earliest As Date? = Nothing, order As Long = 0
        For Each g In reserved.Rows.Cast(Of DataRow)().GroupBy(Function(r) New With {Key .Sheet = L(r, "SourceDocumentType"), Key .Invoice = L(r, "SourceFatoraID"), Key .Movement = L(r, "SourceMovementID")})
            ' The source must still be a posted, undeleted, visible row on a type-1 sheet whose
            ' item is undeleted and not of item type 1.
            Dim movement = Query(con, tx, "SELECT h.*,f.DocumentDate,f.FatoraID SourceInvoice,f.DocumentType SourceBook FROM dbo.TblFatoraHaraka h WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblFatora f WITH(UPDLOCK,HOLDLOCK) ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType JOIN dbo.TblItem i ON i.ItemID=h.ItemID WHERE h.IDNumber=@movement AND h.DocumentType=@book AND h.FatoraID=@source AND f.DocumentWait=0 AND ISNULL(f.Del,0)=0 AND s.DocumentType=1 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(h.HideRow,0)<>1 AND ISNULL(i.Del,0)=0 AND ISNULL(i.ItemType,0)<>1", "@movement", g.Key.Movement, "@book", g.Key.Sheet, "@source", g.Key.Invoice)
            If movement.Rows.Count <> 1 Then Throw New DBConcurrencyException("مصدر البيع المرتبط بالإنتاج محذوف أو غير معتمد أو تغير نطاقه؛ راجع ربط الإنتاج.")
            Dim r = movement.Rows(0), key = g.Key
            Dim itemID = L(r, "ItemID")
            Dim salableBaseQuantity = D(r, "KmiaPay")
            If r.IsNull("DocumentDate") Then Throw New DBConcurrencyException("تاريخ مصدر البيع المرتبط بالإنتاج غير صالح؛ راجع المستند الأصلي.")
            Dim sourceDate = Convert.ToDateTime(r("DocumentDate"), CultureInfo.InvariantCulture).Date
            ' On equal dates the smaller movement id wins; for example, sources 40 and 33 both
            ' dated the 5th leave order at 33.
            If Not earliest.HasValue OrElse sourceDate < earliest.Value OrElse (sourceDate = earliest.Value AndAlso key.Movement < order) Then earliest = sourceDate : order = key.Movement
            ' The sale quantity must be positive, and every link in the group must be positive and
            ' point to an output of the sale's own item.
            If salableBaseQuantity <= 0D OrElse g.Any(Function(m) L(m, "OutputItemID") <> itemID OrElse Not D(m, "Quantity") > 0D) Then Throw New InvalidOperationException("صنف أو كمية ربط المبيعات لا يطابق المنتج.")
            Dim returnResolved = "EXISTS(SELECT 1 FROM dbo.TblManufacturingDemandReturnMap rm WHERE rm.ReturnDocumentType=h.DocumentType AND rm.ReturnFatoraID=h.FatoraID AND rm.ReturnMovementID=h.IDNumber AND rm.SourceDocumentType=@book AND rm.SourceFatoraID=@source AND rm.SourceMovementID=@movement AND ISNULL(rm.Del,0)=0)"
            ' Candidate return rows lie on type-3 sheets and share the item. They either have a
            ' header that names this sale, or are dated on or after the sale with no valid sale
            ' header. Any row already mapped to this source is included whatever its item.
            Dim returnCandidates = Query(con, tx, "SELECT h.IDNumber,h.DocumentType,h.FatoraID,h.ItemID,h.KmiaShra,f.DocumentDate,f.FatoraPayShraID,f.FatoraDocumentType FROM dbo.TblFatoraHaraka h WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblFatora f WITH(UPDLOCK,HOLDLOCK) ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE s.DocumentType=3 AND f.DocumentWait=0 AND ISNULL(f.Del,0)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(h.HideRow,0)<>1 AND ((h.ItemID=@item AND h.KmiaShra>0 AND ((f.FatoraPayShraID=@source AND f.FatoraDocumentType=@book) OR (f.DocumentDate>=@date AND (ISNULL(f.FatoraPayShraID,0)=0 OR NOT EXISTS(SELECT 1 FROM dbo.TblFatora original JOIN dbo.TblSheet os ON os.SheetID=original.DocumentType WHERE original.FatoraID=f.FatoraPayShraID AND original.DocumentType=f.FatoraDocumentType AND original.DocumentWait=0 AND ISNULL(original.Del,0)=0 AND os.DocumentType=1))))) OR " & returnResolved & ")", "@item", itemID, "@source", key.Invoice, "@book", key.Sheet, "@movement", key.Movement, "@date", r("DocumentDate"))
            Dim returnedQuantity = 0D
            For Each returnRow As DataRow In returnCandidates.Rows
                Dim currentMappings = Query(con, tx, "SELECT m.* FROM dbo.TblManufacturingDemandReturnMap m WITH(UPDLOCK,HOLDLOCK) WHERE m.ReturnDocumentType=@book AND m.ReturnFatoraID=@invoice AND m.ReturnMovementID=@movement AND ISNULL(m.Del,0)=0", "@book", L(returnRow, "DocumentType"), "@invoice", L(returnRow, "FatoraID"), "@movement", L(returnRow, "IDNumber"))
                ' An already-mapped return must keep its item and its total mapped quantity. If
                ' its header names a valid sale, every mapping must point to that sale. Only the
                ' part mapped to this source counts as returned from it.
                If currentMappings.Rows.Count > 0 Then
                    If L(returnRow, "ItemID") <> itemID Then Throw New DBConcurrencyException("تغير صنف المردود بعد تسويته؛ راجع ربطه الأصلي قبل اعتماد أو استعادة الإنتاج.")
                    If currentMappings.Rows.Cast(Of DataRow)().Sum(Function(row) D(row, "Quantity")) <> D(returnRow, "KmiaShra") Then Throw New DBConcurrencyException("تغيرت كمية مردود مرتبط بعد تسويته؛ أعد مراجعة ربط المردود قبل اعتماد الإنتاج.")
                    If ValidSaleHeaderLink(con, tx, L(returnRow, "FatoraDocumentType"), L(returnRow, "FatoraPayShraID")) AndAlso currentMappings.Rows.Cast(Of DataRow)().Any(Function(row) L(row, "SourceDocumentType") <> L(returnRow, "FatoraDocumentType") OrElse L(row, "SourceFatoraID") <> L(returnRow, "FatoraPayShraID")) Then Throw New DBConcurrencyException("تغير ربط رأس المردود إلى فاتورة بيع أخرى بعد تسويته؛ راجع حصص المردود الأصلية قبل اعتماد أو استعادة الإنتاج.")
                    ValidateSavedReturnSources(con, tx, currentMappings, itemID, Convert.ToDateTime(returnRow("DocumentDate"), CultureInfo.InvariantCulture).Date)
                    returnedQuantity += currentMappings.Rows.Cast(Of DataRow)().Where(Function(row) L(row, "SourceDocumentType") = key.Sheet AndAlso L(row, "SourceFatoraID") = key.Invoice AndAlso L(row, "SourceMovementID") = key.Movement).Sum(Function(row) D(row, "Quantity"))
                    Continue For
                End If
                ' An unmapped return counts only when it is unambiguous: its header names this
                ' sale, the sale has exactly one visible row of the item with KmiaPay>0, and the
                ' sale is not dated after the return. It is then counted in full.
                Dim headerLinkedToCurrentSale = L(returnRow, "FatoraPayShraID") = key.Invoice AndAlso L(returnRow, "FatoraDocumentType") = key.Sheet
                Dim currentItemRows = If(headerLinkedToCurrentSale, CInt(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblFatoraHaraka WHERE FatoraID=@invoice AND DocumentType=@book AND ItemID=@item AND ISNULL(HideRow,0)<>1 AND KmiaPay>0", "@invoice", key.Invoice, "@book", key.Sheet, "@item", itemID)), 0)
                If Not headerLinkedToCurrentSale OrElse currentItemRows <> 1 Then Throw New DBConcurrencyException("يوجد مردود جديد أو مبهم يحتاج تسوية سطور البيع الأصلية قبل اعتماد أو استعادة الإنتاج.")
                If sourceDate > Convert.ToDateTime(returnRow("DocumentDate"), CultureInfo.InvariantCulture).Date Then Throw New DBConcurrencyException("تاريخ البيع المرتبط بالمردود أصبح بعد تاريخ المردود؛ راجع الربط قبل اعتماد الإنتاج.")
                returnedQuantity += D(returnRow, "KmiaShra")
            Next
            ' Sums links from other live drafts with live output lines, leaving out this draft.
            Dim reservedByOthers = CDec(Scalar(con, tx, "SELECT ISNULL(SUM(l.Quantity),0) FROM dbo.TblManufacturingDemandLink l WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblFatora f ON f.DocumentType=l.DocumentType AND f.FatoraID=l.FatoraID JOIN dbo.TblManufacturingBatchOutput o ON o.OutputLineID=l.OutputLineID AND o.DocumentType=l.DocumentType AND o.FatoraID=l.FatoraID WHERE l.SourceDocumentType=@book AND l.SourceFatoraID=@source AND l.SourceMovementID=@movement AND ISNULL(l.Del,0)=0 AND ISNULL(f.Del,0)=0 AND ISNULL(o.Del,0)=0 AND NOT(l.DocumentType=@ownerbook AND l.FatoraID=@owner)", "@book", key.Sheet, "@source", key.Invoice, "@movement", key.Movement, "@ownerbook", sheet, "@owner", invoice))
            ' For example, with a sale of 10, 3 returned and 4 reserved elsewhere, this draft may
            ' hold at most 3. Holding 4 fails.
            If returnedQuantity > salableBaseQuantity OrElse reservedByOthers + g.Sum(Function(x) D(x, "Quantity")) > salableBaseQuantity - returnedQuantity Then Throw New DBConcurrencyException("كمية المبيعات المتاحة تغيرت أو حُجزت لمذكرة أخرى؛ لا يمكن اعتماد أو استعادة ربط الإنتاج الحالي.")
        Next
        ' Locks the draft header together with its batch row before the date and anchor are
        ' compared.
        Dim header = Query(con, tx, "SELECT f.DocumentDate,b.AnchorMovementID FROM dbo.TblFatora f WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblManufacturingBatch b WITH(UPDLOCK,HOLDLOCK) ON b.FatoraID=f.FatoraID AND b.DocumentType=f.DocumentType WHERE f.FatoraID=@invoice AND f.DocumentType=@sheet", "@invoice", invoice, "@sheet", sheet)
        If header.Rows.Count <> 1 OrElse header.Rows(0).IsNull("DocumentDate") Then Throw New DBConcurrencyException("تاريخ مذكرة التصنيع أو بياناتها تغيرت؛ أعد قراءة المذكرة قبل الاعتماد.")
        Dim headerRow = header.Rows(0)
        Dim productionDate = Convert.ToDateTime(headerRow("DocumentDate"), CultureInfo.InvariantCulture).Date
        ' Because reserved rows exist, earliest is set here. A production date after the first
        ' linked sale is refused.
        If productionDate > earliest.Value Then Throw New InvalidOperationException("تاريخ التصنيع لا يمكن أن يلي أول بيع مرتبط؛ اختر يوم أول بيع أو تاريخاً أسبق ثم أعد معاينة التكلفة.")
        Dim derivedAnchor As Long? = If(productionDate = earliest.Value, CType(order, Long?), Nothing)
        Dim storedAnchor As Long? = If(headerRow.IsNull("AnchorMovementID"), Nothing, CType(L(headerRow, "AnchorMovementID"), Long?))
        ' The anchor is written only when it differs, inside the batch writer scope. THROW aborts
        ' the transaction if the batch row is missing or duplicated.
        If Not Nullable.Equals(storedAnchor, derivedAnchor) Then
            Using SilaManufacturingBatchService.EnterBatchWriter(con, tx)
                Execute(con, tx, "UPDATE dbo.TblManufacturingBatch SET AnchorMovementID=@anchor WHERE FatoraID=@invoice AND DocumentType=@sheet; IF @@ROWCOUNT<>1 THROW 51071,N'تغير ترتيب مصادر التصنيع أثناء الاعتماد.',1;", "@anchor", If(derivedAnchor.HasValue, CObj(derivedAnchor.Value), DBNull.Value), "@invoice", invoice, "@sheet", sheet)
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Non-positive ids return false without a query. Otherwise the result is true only for exactly
    ''' one posted, undeleted header on a type-1 sheet.
    ''' </summary>
    Private Shared Function ValidSaleHeaderLink(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal sheet As Long, ByVal invoice As Long) As Boolean
        If sheet <= 0 OrElse invoice <= 0 Then Return False
        Return Convert.ToInt32(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.DocumentType=@book AND f.FatoraID=@invoice AND s.DocumentType=1 AND f.DocumentWait=0 AND ISNULL(f.Del,0)=0", "@book", sheet, "@invoice", invoice), CultureInfo.InvariantCulture) = 1
    End Function
    ''' <summary>
    ''' Checks every stored mapping of a return, not just those for the current source. Each mapping
    ''' source must be a live posted sale row of the same item, with positive KmiaPay, dated no
    ''' later than the return.
    ''' </summary>
    Private Shared Sub ValidateSavedReturnSources(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal mappings As DataTable, ByVal item As Long, ByVal returnDate As Date)
        For Each mapping As DataRow In mappings.Rows
            Dim source = Query(con, tx, "SELECT h.ItemID,h.KmiaPay,f.DocumentDate FROM dbo.TblFatoraHaraka h WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblFatora f WITH(UPDLOCK,HOLDLOCK) ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType JOIN dbo.TblItem i ON i.ItemID=h.ItemID WHERE h.IDNumber=@movement AND h.DocumentType=@book AND h.FatoraID=@source AND f.DocumentWait=0 AND ISNULL(f.Del,0)=0 AND s.DocumentType=1 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(h.HideRow,0)<>1 AND ISNULL(i.Del,0)=0 AND ISNULL(i.ItemType,0)<>1", "@movement", L(mapping, "SourceMovementID"), "@book", L(mapping, "SourceDocumentType"), "@source", L(mapping, "SourceFatoraID"))
            If source.Rows.Count <> 1 OrElse D(mapping, "Quantity") <= 0D Then Throw New DBConcurrencyException("أحد مصادر تسوية المردود محذوف أو غير معتمد؛ أعد مراجعة جميع سطور الربط قبل اعتماد أو استعادة الإنتاج.")
            Dim row = source.Rows(0)
            If L(row, "ItemID") <> item OrElse D(row, "KmiaPay") <= 0D OrElse row.IsNull("DocumentDate") OrElse Convert.ToDateTime(row("DocumentDate"), CultureInfo.InvariantCulture).Date > returnDate Then Throw New DBConcurrencyException("تغير صنف أو كمية أو تاريخ أحد مصادر تسوية المردود؛ راجع الربط قبل اعتماد أو استعادة الإنتاج.")
            ' Counts only mappings whose return row is still posted, visible and undeleted on a
            ' type-3 sheet. The total returned against a sale row may not exceed its current
            ' KmiaPay.
            Dim returned = CDec(Scalar(con, tx, "SELECT ISNULL(SUM(m.Quantity),0) FROM dbo.TblManufacturingDemandReturnMap m WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblFatoraHaraka rh ON rh.IDNumber=m.ReturnMovementID AND rh.DocumentType=m.ReturnDocumentType AND rh.FatoraID=m.ReturnFatoraID JOIN dbo.TblFatora rf ON rf.FatoraID=rh.FatoraID AND rf.DocumentType=rh.DocumentType JOIN dbo.TblSheet rs ON rs.SheetID=rf.DocumentType WHERE m.SourceDocumentType=@book AND m.SourceFatoraID=@source AND m.SourceMovementID=@movement AND ISNULL(m.Del,0)=0 AND rf.DocumentWait=0 AND ISNULL(rf.Del,0)=0 AND rs.DocumentType=3 AND ISNULL(rs.StopFatoraHaraka,0)<>1 AND ISNULL(rh.HideRow,0)<>1", "@book", L(mapping, "SourceDocumentType"), "@source", L(mapping, "SourceFatoraID"), "@movement", L(mapping, "SourceMovementID")))
            If returned > D(row, "KmiaPay") Then Throw New DBConcurrencyException("إجمالي تسويات مردودات أحد مصادر البيع يتجاوز كميته الحالية؛ صحح الربط قبل اعتماد أو استعادة الإنتاج.")
        Next
    End Sub
    ''' <summary>
    ''' Shared by Preview (without a transaction) and CreateDraft (inside one), so both paths
    ''' compute and hash exactly the same data.
    ''' </summary>
    Private Shared Function BuildPreview(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal selection As VelratoManufacturingDemandSelection, ByVal mode As SilaManufacturingDemandMode, ByVal cutoffDate As Date, ByVal manualMaps As IEnumerable(Of SilaManufacturingDemandReturnMap)) As VelratoManufacturingDemandPreviewResult
        If Not SchemaReady(con, tx) Then Throw New InvalidOperationException("يلزم تحديث جداول التصنيع المجمّع قبل استخدام اقتراح الإنتاج.")
        ' Which source-report permission is checked depends on whether the selection carries
        ' movement ids or only invoices.
        If Not SilaPermissionEvaluator.EvaluateLegacyPermission(If(selection.MovementIDs.Count > 0, "BarMakhzonHaraka", "BarFatoraHaraka"), False).ExecuteAllowed Then Throw New UnauthorizedAccessException("ليست لديك صلاحية قراءة التقرير المصدر لإنشاء الإنتاج.")
        CreateSelectionTables(con, tx, selection)
        ' ProductionDate starts at the cutoff, and net-sales mode replaces it with the first
        ' eligible sale date. DatabaseIdentity joins server and database names and enters the
        ' hash, so a preview built against another database never matches.
        Dim result As New VelratoManufacturingDemandPreviewResult With {.Selection = selection, .Mode = mode, .CutoffDate = cutoffDate, .PermissionIdentity = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity(), .ProductionDate = cutoffDate, .DatabaseIdentity = Convert.ToString(Scalar(con, tx, "SELECT CONVERT(nvarchar(128),SERVERPROPERTY('ServerName'))+N'|'+DB_NAME()"), CultureInfo.InvariantCulture)}
        ' Reads rows that were either selected by id or belong to selected invoices. Hidden rows
        ' are excluded only in net-sales mode.
        Dim movements = ReadMovements(con, tx, " AND (EXISTS(SELECT 1 FROM #DemandMovements x WHERE x.ID=h.IDNumber) OR EXISTS(SELECT 1 FROM #DemandInvoices x WHERE x.DocumentType=h.DocumentType AND x.FatoraID=h.FatoraID))", mode = SilaManufacturingDemandMode.NetSelectedSales)
        Dim returnedMovementNumbers = New HashSet(Of Long)(movements.Rows.Cast(Of DataRow)().Select(Function(r) L(r, "IDNumber")))
        ' Counts distinct positive selected ids missing from the filtered read. For example,
        ' selecting 5, 7 and 9 when 9 is unposted gives 1; selected invoices are not counted.
        result.SkippedNotPosted = selection.MovementIDs.Where(Function(id) id > 0).Distinct().Count(Function(id) Not returnedMovementNumbers.Contains(id))
        ' Shortage mode stops here, with no returns, coverage or demand links.
        If mode = SilaManufacturingDemandMode.StockShortage Then
            BuildShortages(con, tx, movements, result) : result.SourceSnapshot = SourceSnapshot(con, tx, result) : Return result
        End If
        ' Rows whose sheet type is 1 are the sale rows; every other distinct movement id is
        ' counted as skipped.
        Dim salesRows = movements.Rows.Cast(Of DataRow)().Where(Function(r) L(r, "FormType") = 1).ToList()
        result.SkippedNotSale = movements.Rows.Cast(Of DataRow)().Where(Function(r) L(r, "FormType") <> 1).Select(Function(r) L(r, "IDNumber")).Distinct().Count()
        ' Trims the temp tables to readable sale rows, so the EXISTS clauses below only see what
        ' the user may read.
        KeepOnlyReadableSaleSelection(con, tx)
        If salesRows.Count = 0 Then result.SourceSnapshot = SourceSnapshot(con, tx, result) : Return result
        ' Loads the wider pool of visible type-1 rows that returns can map to. It covers whole
        ' selected invoices, the invoices of selected movements and the return-candidate invoices.
        ' It also covers sales already referenced by posted maps before the cutoff whose return
        ' item matches a selected item.
        Dim returnMovements = ReadMovements(con, tx, " AND s.DocumentType=1 AND (EXISTS(SELECT 1 FROM #DemandInvoices x WHERE x.DocumentType=h.DocumentType AND x.FatoraID=h.FatoraID) OR EXISTS(SELECT 1 FROM #DemandMovements x JOIN dbo.TblFatoraHaraka origin ON origin.IDNumber=x.ID WHERE origin.DocumentType=h.DocumentType AND origin.FatoraID=h.FatoraID) OR EXISTS(SELECT 1 FROM #DemandReturnInvoices x WHERE x.DocumentType=h.DocumentType AND x.FatoraID=h.FatoraID) OR EXISTS(SELECT 1 FROM dbo.TblManufacturingDemandReturnMap rm JOIN dbo.TblFatoraHaraka rh ON rh.IDNumber=rm.ReturnMovementID AND rh.DocumentType=rm.ReturnDocumentType AND rh.FatoraID=rm.ReturnFatoraID JOIN dbo.TblFatora rf ON rf.DocumentType=rh.DocumentType AND rf.FatoraID=rh.FatoraID WHERE ISNULL(rm.Del,0)=0 AND ISNULL(rf.Del,0)=0 AND ISNULL(rf.DocumentWait,1)=0 AND rf.DocumentDate<@until AND rm.SourceDocumentType=h.DocumentType AND rm.SourceFatoraID=h.FatoraID AND (EXISTS(SELECT 1 FROM #DemandMovements x JOIN dbo.TblFatoraHaraka origin ON origin.IDNumber=x.ID WHERE origin.ItemID=rh.ItemID) OR EXISTS(SELECT 1 FROM #DemandInvoices x JOIN dbo.TblFatoraHaraka origin ON origin.FatoraID=x.FatoraID AND origin.DocumentType=x.DocumentType WHERE origin.ItemID=rh.ItemID))))", True, "@until", cutoffDate.AddDays(1))
        ' Selected marks only the originally chosen sale rows; the other rows serve only as
        ' candidates for return maps.
        Dim selectedReturnMovementNumbers = New HashSet(Of Long)(salesRows.Select(Function(r) L(r, "IDNumber")))
        For Each mv As DataRow In returnMovements.Rows
            Dim source = ReadSource(mv)
            source.Selected = selectedReturnMovementNumbers.Contains(source.MovementID) : result.Sources.Add(source)
        Next
        ' Coverage and return quantities are loaded onto the sources before Available is read
        ' below.
        ReadCoverage(con, tx, result.Sources) : LoadReturns(con, tx, result, manualMaps)
        Dim eligible = result.Sources.Where(Function(s) s.Selected AndAlso s.Available > 0D).ToList()
        ' Counts selected sales that are already fully covered, reserved or returned, by distinct
        ' movement id.
        result.SkippedCovered = result.Sources.Where(Function(s) s.Selected AndAlso s.Available <= 0D).Select(Function(s) s.MovementID).Distinct().Count()
        If eligible.Count > 0 Then
            ' The earliest eligible sale, ordered by date then id, supplies both the production
            ' date and the anchor. A cutoff earlier than that sale is an error.
            result.ProductionDate = eligible.OrderBy(Function(s) s.DocumentDate).ThenBy(Function(s) s.MovementID).First().DocumentDate.Date
            result.AnchorMovementID = eligible.OrderBy(Function(s) s.DocumentDate).ThenBy(Function(s) s.MovementID).First().MovementID
            If result.ProductionDate > cutoffDate Then Throw New ArgumentException("تاريخ نهاية نطاق المردودات أسبق من المبيعات المحددة.")
        End If
        ' Groups by "item:store", so each item yields one proposal row per store it was sold from.
        For Each g In eligible.GroupBy(Function(s) s.ItemID.ToString(CultureInfo.InvariantCulture) & ":" & s.StoreID.ToString(CultureInfo.InvariantCulture))
            Dim first = g.First()
            Dim unit = DefaultUnit(con, tx, first.ItemID)
            Dim row As New SilaManufacturingDemandRow() With {.ItemID = first.ItemID, .ItemName = first.ItemName, .SourceStoreID = first.StoreID, .SourceStoreName = first.StoreName, .StoreID = first.StoreID, .UnitID = L(unit, "UnitID"), .UnitName = Convert.ToString(unit("UnitName")), .UnitFactor = D(unit, "UnitKmia"), .GrossQuantity = g.Sum(Function(s) s.BaseQuantity), .ReturnQuantity = g.Sum(Function(s) s.ReturnQuantity), .CoveredQuantity = g.Sum(Function(s) s.CoveredQuantity), .ReservedQuantity = g.Sum(Function(s) s.ReservedQuantity), .AvailableBaseQuantity = g.Sum(Function(s) s.Available), .HasRecipe = HasRecipe(con, tx, first.ItemID), .Sources = g.ToList()}
            ' Converts the available base quantity into the default unit and truncates to three
            ' decimals. For example, 10 base units with a factor of 3 give 3.333.
            row.Quantity = Math.Truncate(row.AvailableBaseQuantity / row.UnitFactor * 1000D) / 1000D : row.Include = row.Quantity > 0D : result.Rows.Add(row)
        Next
        If result.Returns.Any(Function(r) r.Unresolved <> 0D) Then result.Warnings.Add("توجد مردودات تحتاج تحديد سطور بيعها الأصلية. لا تُطرح بالتخمين ولا تُنشأ المسودة قبل التسوية.")
        result.Warnings.Add("صافي الإنتاج يعالج صافي الفترة؛ يمكن أن يظل رصيد سالب بين البيع وتاريخ مردوده.")
        result.SourceSnapshot = SourceSnapshot(con, tx, result) : Return result
    End Function
    ''' <summary>
    ''' Builds one row per item and store of the selected movements. Here SkippedCovered counts
    ''' these groups, not movements.
    ''' </summary>
    Private Shared Sub BuildShortages(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal selected As DataTable, ByVal result As VelratoManufacturingDemandPreviewResult)
        For Each row In selected.Rows.Cast(Of DataRow)().GroupBy(Function(r) L(r, "ItemID").ToString(CultureInfo.InvariantCulture) & ":" & L(r, "StoreID").ToString(CultureInfo.InvariantCulture))
            Dim r = row.First(), itemID = L(r, "ItemID"), storeID = L(r, "StoreID")
            ' The net balance sums KmiaShra−KmiaPay over posted, undeleted movements up to the
            ' cutoff day, leaving out sheet types 5, 13, 17 and 18.
            Dim netBalance = Convert.ToDecimal(Scalar(con, tx, "SELECT ISNULL(SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)),0) FROM dbo.TblFatoraHaraka h JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE h.ItemID=@item AND h.StoreID=@store AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,1)<>1 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND s.DocumentType NOT IN(5,13,17,18) AND f.DocumentDate<@until", "@item", itemID, "@store", storeID, "@until", result.CutoffDate.AddDays(1)), CultureInfo.InvariantCulture)
            ' Output quantities already on waiting production drafts count as reserved, so
            ' shortage is not proposed twice.
            Dim reserved = Convert.ToDecimal(Scalar(con, tx, "SELECT ISNULL(SUM(ISNULL(h.KmiaShra,0)),0) FROM dbo.TblFatoraHaraka h JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType JOIN dbo.TblManufacturingBatch b ON b.FatoraID=f.FatoraID AND b.DocumentType=f.DocumentType WHERE h.ItemID=@item AND h.StoreID=@store AND h.IsEntajRow=1 AND ISNULL(f.Del,0)=0 AND f.DocumentWait=1", "@item", itemID, "@store", storeID), CultureInfo.InvariantCulture)
            ' For example, a net balance of −20 with 5 reserved gives 15. A net balance of −3 with
            ' 5 reserved gives 0, which is counted as covered.
            Dim shortage = Math.Max(0D, -netBalance - reserved)
            If shortage <= 0D Then
                result.SkippedCovered += 1
                Continue For
            End If
            Dim unit = DefaultUnit(con, tx, itemID)
            Dim item As New SilaManufacturingDemandRow() With {.ItemID = itemID, .ItemName = Convert.ToString(r("ItemName")), .SourceStoreID = storeID, .SourceStoreName = Convert.ToString(r("StoreName")), .StoreID = storeID, .UnitID = L(unit, "UnitID"), .UnitName = Convert.ToString(unit("UnitName")), .UnitFactor = D(unit, "UnitKmia"), .GrossQuantity = Math.Max(0D, -netBalance), .ReservedQuantity = reserved, .AvailableBaseQuantity = shortage, .HasRecipe = HasRecipe(con, tx, itemID), .Include = shortage > 0D}
            item.Quantity = Math.Truncate(shortage / item.UnitFactor * 1000D) / 1000D : result.Rows.Add(item)
        Next
        result.Warnings.Add("العجز محسوب من جميع الحركات المخزنية المعتمدة حتى التاريخ المحدد، مع خصم كميات مسودات الإنتاج الحالية.")
    End Sub
    ''' <summary>
    ''' Finds the returns that touch the selected sales and attaches their maps, taking saved maps
    ''' first, then manual ones, then an automatic single-candidate map. Each map quantity is added
    ''' to its source's ReturnQuantity.
    ''' </summary>
    Private Shared Sub LoadReturns(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal result As VelratoManufacturingDemandPreviewResult, ByVal manualMaps As IEnumerable(Of SilaManufacturingDemandReturnMap))
        Dim manualList = If(manualMaps Is Nothing, Enumerable.Empty(Of SilaManufacturingDemandReturnMap)(), manualMaps).ToList(), eligibleSources = result.Sources.Where(Function(s) s.Selected).ToList()
        If eligibleSources.Count = 0 Then Return
        ' The earliest selected sale date bounds which returns without a valid header link are
        ' considered.
        Dim since = eligibleSources.Min(Function(s) s.DocumentDate).Date
        ' Candidates are type-3 rows up to the cutoff day. They qualify when their header names a
        ' selected invoice or the invoice of a selected movement, or when they already map to a
        ' selected source. Returns with no valid sale header also qualify if dated since the first
        ' sale and sharing a selected item.
        Dim returnCandidates = ReadMovements(con, tx, " AND s.DocumentType=3 AND f.DocumentDate<@until AND (EXISTS(SELECT 1 FROM #DemandInvoices x WHERE x.DocumentType=f.FatoraDocumentType AND x.FatoraID=f.FatoraPayShraID) OR EXISTS(SELECT 1 FROM #DemandMovements x JOIN dbo.TblFatoraHaraka origin ON origin.IDNumber=x.ID WHERE origin.DocumentType=f.FatoraDocumentType AND origin.FatoraID=f.FatoraPayShraID) OR EXISTS(SELECT 1 FROM dbo.TblManufacturingDemandReturnMap rm WHERE rm.ReturnDocumentType=h.DocumentType AND rm.ReturnFatoraID=h.FatoraID AND rm.ReturnMovementID=h.IDNumber AND ISNULL(rm.Del,0)=0 AND (EXISTS(SELECT 1 FROM #DemandInvoices x WHERE x.DocumentType=rm.SourceDocumentType AND x.FatoraID=rm.SourceFatoraID) OR EXISTS(SELECT 1 FROM #DemandMovements x WHERE x.ID=rm.SourceMovementID))) OR ((ISNULL(f.FatoraPayShraID,0)=0 OR NOT EXISTS(SELECT 1 FROM dbo.TblFatora original JOIN dbo.TblSheet os ON os.SheetID=original.DocumentType WHERE original.FatoraID=f.FatoraPayShraID AND original.DocumentType=f.FatoraDocumentType AND os.DocumentType=1 AND ISNULL(original.Del,0)=0 AND original.DocumentWait=0)) AND f.DocumentDate>=@since AND (EXISTS(SELECT 1 FROM #DemandMovements x JOIN dbo.TblFatoraHaraka origin ON origin.IDNumber=x.ID WHERE origin.ItemID=h.ItemID) OR EXISTS(SELECT 1 FROM #DemandInvoices x JOIN dbo.TblFatoraHaraka origin ON origin.FatoraID=x.FatoraID AND origin.DocumentType=x.DocumentType WHERE origin.ItemID=h.ItemID))))", True, "@until", result.CutoffDate.AddDays(1), "@since", since)
        ' Loads every live map whose return header is posted, once, and filters it in memory for
        ' each return.
        Dim existingMaps = Query(con, tx, "SELECT m.* FROM dbo.TblManufacturingDemandReturnMap m JOIN dbo.TblFatora rf ON rf.FatoraID=m.ReturnFatoraID AND rf.DocumentType=m.ReturnDocumentType WHERE ISNULL(m.Del,0)=0 AND ISNULL(rf.Del,0)=0 AND ISNULL(rf.DocumentWait,1)=0")
        For Each mv As DataRow In returnCandidates.Rows
            Dim itemID = L(mv, "ItemID")
            ' A return whose item is not among the selected sources is skipped. If a saved map
            ' still ties it to a selected source, its item has changed and it is refused.
            If Not eligibleSources.Any(Function(s) s.ItemID = itemID) Then
                If existingMaps.Rows.Cast(Of DataRow)().Any(Function(m) L(m, "ReturnMovementID") = L(mv, "IDNumber") AndAlso L(m, "ReturnDocumentType") = L(mv, "DocumentType") AndAlso L(m, "ReturnFatoraID") = L(mv, "FatoraID") AndAlso eligibleSources.Any(Function(s) s.MovementID = L(m, "SourceMovementID") AndAlso s.DocumentType = L(m, "SourceDocumentType") AndAlso s.FatoraID = L(m, "SourceFatoraID"))) Then Throw New DBConcurrencyException("تغير صنف مردود له تسوية محفوظة على المبيعات المحددة؛ راجع الربط قبل إنشاء الإنتاج.")
                Continue For
            End If
            Dim returned As New SilaManufacturingDemandReturn With {.MovementID = L(mv, "IDNumber"), .DocumentType = L(mv, "DocumentType"), .FatoraID = L(mv, "FatoraID"), .ItemID = itemID, .SheetName = Convert.ToString(mv("SheetName")), .ItemName = Convert.ToString(mv("ItemName")), .DocumentDate = Convert.ToDateTime(mv("DocumentDate")).Date, .BaseQuantity = D(mv, "KmiaShra"), .LinkedSourceSheet = L(mv, "FatoraDocumentType"), .LinkedSourceInvoice = L(mv, "FatoraPayShraID")} : If returned.BaseQuantity <= 0D Then Continue For
            Dim hasValidHeaderLink = ValidSaleHeaderLink(con, tx, returned.LinkedSourceSheet, returned.LinkedSourceInvoice)
            ' Candidates share the item and are not dated after the return. A valid header link
            ' narrows them to rows of that linked invoice.
            returned.Candidates = result.Sources.Where(Function(s) s.ItemID = itemID AndAlso s.DocumentDate <= returned.DocumentDate AndAlso (Not hasValidHeaderLink OrElse (s.FatoraID = returned.LinkedSourceInvoice AndAlso s.DocumentType = returned.LinkedSourceSheet))).ToList()
            Dim currentMapRows = existingMaps.Rows.Cast(Of DataRow)().Where(Function(m) L(m, "ReturnMovementID") = returned.MovementID AndAlso L(m, "ReturnDocumentType") = returned.DocumentType AndAlso L(m, "ReturnFatoraID") = returned.FatoraID).ToList()
            Dim currentMaps = currentMapRows.Select(Function(m) ReadMap(m)).ToList()
            returned.AlreadyResolved = currentMaps.Count > 0
            ' Saved maps take priority, and AlreadyResolved stops PersistReturnMaps from inserting
            ' them again. Manual maps apply only when nothing is saved.
            returned.Maps = If(currentMaps.Count > 0, currentMaps, manualList.Where(Function(m) m.ReturnMovementID = returned.MovementID AndAlso m.ReturnDocumentType = returned.DocumentType AndAlso m.ReturnFatoraID = returned.FatoraID).ToList())
            ' With a valid header link and exactly one candidate, the whole return is mapped to
            ' that candidate automatically.
            If returned.Maps.Count = 0 AndAlso hasValidHeaderLink AndAlso returned.Candidates.Count = 1 Then Dim only = returned.Candidates(0) : returned.Maps.Add(New SilaManufacturingDemandReturnMap With {.ReturnDocumentType = returned.DocumentType, .ReturnFatoraID = returned.FatoraID, .ReturnMovementID = returned.MovementID, .SourceDocumentType = only.DocumentType, .SourceFatoraID = only.FatoraID, .SourceMovementID = only.MovementID, .Quantity = returned.BaseQuantity})
            For Each map In returned.Maps
                Dim candidate = returned.Candidates.SingleOrDefault(Function(s) s.MovementID = map.SourceMovementID AndAlso s.DocumentType = map.SourceDocumentType AndAlso s.FatoraID = map.SourceFatoraID)
                ' Each map must target a listed candidate with a positive quantity of at most
                ' three decimals; for example, 1.2345 is rejected.
                If candidate Is Nothing OrElse map.Quantity <= 0D OrElse Decimal.Round(map.Quantity, 3) <> map.Quantity Then Throw New InvalidOperationException("ربط المردود غير صالح أو مصدره غير مسموح؛ راجع مردود " & returned.FatoraID.ToString(CultureInfo.InvariantCulture) & ".")
                candidate.ReturnQuantity += map.Quantity
            Next
            ' A negative Unresolved is rejected.
            If returned.Unresolved < 0D Then Throw New InvalidOperationException("توزيع مردود يتجاوز كميته الأساسية.")
            result.Returns.Add(returned)
        Next
        For Each source In result.Sources
            ' Adds saved map quantities whose return was not loaded above, for example a return
            ' dated after the cutoff. The source's total returns may not exceed its sale quantity.
            Dim resolved = existingMaps.Rows.Cast(Of DataRow)().Where(Function(m) L(m, "SourceMovementID") = source.MovementID AndAlso Not result.Returns.Any(Function(r) r.MovementID = L(m, "ReturnMovementID") AndAlso r.DocumentType = L(m, "ReturnDocumentType") AndAlso r.FatoraID = L(m, "ReturnFatoraID"))).Sum(Function(m) D(m, "Quantity"))
            If source.ReturnQuantity + resolved > source.BaseQuantity Then Throw New InvalidOperationException("كمية مردودات سطر البيع تتجاوز كميته؛ راجع الربط قبل الإنتاج.")
        Next
    End Sub
    ''' <summary>
    ''' Inserts maps only for fully resolved returns that were not already stored. An unresolved
    ''' return aborts the caller's transaction.
    ''' </summary>
    Private Shared Sub PersistReturnMaps(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal returns As IEnumerable(Of SilaManufacturingDemandReturn))
        For Each returned In returns
            If returned.Unresolved <> 0D Then Throw New InvalidOperationException("المردود غير موزع بالكامل.")
            If returned.AlreadyResolved Then Continue For
            For Each m In returned.Maps
                Execute(con, tx, "INSERT dbo.TblManufacturingDemandReturnMap(ReturnDocumentType,ReturnFatoraID,ReturnMovementID,SourceDocumentType,SourceFatoraID,SourceMovementID,Quantity,Del) VALUES(@rs,@ri,@rm,@ss,@si,@sm,@quantity,0)", "@rs", m.ReturnDocumentType, "@ri", m.ReturnFatoraID, "@rm", m.ReturnMovementID, "@ss", m.SourceDocumentType, "@si", m.SourceFatoraID, "@sm", m.SourceMovementID, "@quantity", m.Quantity)
            Next
        Next
    End Sub
    Private Shared Sub ReadCoverage(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal sources As IEnumerable(Of SilaManufacturingDemandSource))
        ' One grouped query covers every live link. Posted owners count as covered and waiting
        ' owners as reserved. Sources without links keep their existing values.
        Dim coverage = Query(con, tx, "SELECT l.SourceDocumentType,l.SourceFatoraID,l.SourceMovementID,SUM(CASE WHEN f.DocumentWait=0 THEN l.Quantity ELSE 0 END) Covered,SUM(CASE WHEN f.DocumentWait=1 THEN l.Quantity ELSE 0 END) Reserved FROM dbo.TblManufacturingDemandLink l JOIN dbo.TblFatora f ON f.FatoraID=l.FatoraID AND f.DocumentType=l.DocumentType WHERE ISNULL(l.Del,0)=0 AND ISNULL(f.Del,0)=0 GROUP BY l.SourceDocumentType,l.SourceFatoraID,l.SourceMovementID")
        For Each source In sources
            Dim r = coverage.Rows.Cast(Of DataRow)().SingleOrDefault(Function(x) L(x, "SourceMovementID") = source.MovementID AndAlso L(x, "SourceDocumentType") = source.DocumentType AndAlso L(x, "SourceFatoraID") = source.FatoraID) : If r IsNot Nothing Then source.CoveredQuantity = D(r, "Covered") : source.ReservedQuantity = D(r, "Reserved")
        Next
    End Sub
    ''' <summary>
    ''' Hashes everything the preview depends on into a Base64 SHA-256 string. CreateDraft compares
    ''' it with the stored hash to detect changes.
    ''' </summary>
    Private Shared Function SourceSnapshot(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal result As VelratoManufacturingDemandPreviewResult) As String
        ' Dropping and recreating the temp tables lets this run more than once on the same
        ' connection.
        Execute(con, tx, "IF OBJECT_ID('tempdb..#DemandSnapshot') IS NOT NULL DROP TABLE #DemandSnapshot; IF OBJECT_ID('tempdb..#DemandScope') IS NOT NULL DROP TABLE #DemandScope; CREATE TABLE #DemandSnapshot(ID bigint PRIMARY KEY); CREATE TABLE #DemandScope(ItemID bigint,StoreID bigint,PRIMARY KEY(ItemID,StoreID));")
        For Each id In result.Sources.Select(Function(s) s.MovementID).Concat(result.Returns.Select(Function(r) r.MovementID)).Distinct() : Execute(con, tx, "INSERT #DemandSnapshot(ID) VALUES(@id)", "@id", id) : Next
        For Each r In result.Rows.GroupBy(Function(x) New With {Key .ItemID = x.ItemID, Key .SourceStoreID = x.SourceStoreID}).Select(Function(g) g.First()) : Execute(con, tx, "INSERT #DemandScope(ItemID,StoreID) VALUES(@item,@store)", "@item", r.ItemID, "@store", r.SourceStoreID) : Next
        Dim b As New StringBuilder(), lastDailySql As String = "EXISTS(SELECT 1 FROM #DemandSnapshot x WHERE x.ID=h.IDNumber)"
        ' Shortage mode hashes every row in scope for the item and store that was posted up to the
        ' cutoff day, plus the output rows of waiting batches, because all of them feed the
        ' balance.
        If result.Mode = SilaManufacturingDemandMode.StockShortage Then lastDailySql = "EXISTS(SELECT 1 FROM #DemandScope x WHERE x.ItemID=h.ItemID AND x.StoreID=h.StoreID) AND ((f.DocumentWait=0 AND f.DocumentDate<@until) OR (f.DocumentWait=1 AND h.IsEntajRow=1 AND EXISTS(SELECT 1 FROM dbo.TblManufacturingBatch b WHERE b.FatoraID=h.FatoraID AND b.DocumentType=h.DocumentType)))"
        ' Database identity, mode and cutoff lead the text, so previews with different parameters
        ' never share a hash.
        b.Append(result.DatabaseIdentity).Append("|").Append(result.Mode.ToString()).Append("|").Append(result.CutoffDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)).AppendLine()
        AppendSnapshot(b, "movements", Query(con, tx, "SELECT h.*,f.DocumentDate SnapshotDate,f.DocumentWait SnapshotWait,f.Del SnapshotDel,f.FatoraPayShraID SnapshotSourceInvoice,f.FatoraDocumentType SnapshotSourceBook,s.DocumentType SnapshotType,s.StopFatoraHaraka SnapshotStop FROM dbo.TblFatoraHaraka h JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE " & lastDailySql, "@until", result.CutoffDate.AddDays(1)))
        AppendSnapshot(b, "coverage", Query(con, tx, "SELECT l.*,f.DocumentWait OwnerWait,f.Del OwnerDel FROM dbo.TblManufacturingDemandLink l JOIN dbo.TblFatora f ON f.DocumentType=l.DocumentType AND f.FatoraID=l.FatoraID WHERE EXISTS(SELECT 1 FROM #DemandSnapshot x WHERE x.ID=l.SourceMovementID)"))
        AppendSnapshot(b, "return-maps", Query(con, tx, "SELECT m.*,f.DocumentWait ReturnWait,f.Del ReturnDel,f.DocumentDate ReturnDate FROM dbo.TblManufacturingDemandReturnMap m JOIN dbo.TblFatora f ON f.DocumentType=m.ReturnDocumentType AND f.FatoraID=m.ReturnFatoraID WHERE EXISTS(SELECT 1 FROM #DemandSnapshot x WHERE x.ID=m.SourceMovementID OR x.ID=m.ReturnMovementID)"))
        AppendSnapshot(b, "recipes", Query(con, tx, "SELECT r.* FROM dbo.TblTarkeba r WHERE EXISTS(SELECT 1 FROM #DemandScope x WHERE x.ItemID=r.MontajID)"))
        AppendSnapshot(b, "recipe-expenses", Query(con, tx, "SELECT e.* FROM dbo.TblTarkebaExpense e WHERE EXISTS(SELECT 1 FROM #DemandScope x WHERE x.ItemID=e.MontajID)"))
        AppendSnapshot(b, "units", Query(con, tx, "SELECT u.* FROM dbo.TblUnity u WHERE EXISTS(SELECT 1 FROM #DemandScope x WHERE x.ItemID=u.ItemID) OR EXISTS(SELECT 1 FROM dbo.TblTarkeba r JOIN #DemandScope x ON x.ItemID=r.MontajID WHERE r.UnitID=u.UnitID)"))
        ' Computed totals are appended in a fixed order, so a change in calculation also changes
        ' the hash.
        For Each r In result.Rows.OrderBy(Function(x) x.ItemID).ThenBy(Function(x) x.SourceStoreID) : b.Append(r.ItemID).Append(":").Append(r.SourceStoreID).Append(":").Append(r.GrossQuantity.ToString(CultureInfo.InvariantCulture)).Append(":").Append(r.ReturnQuantity.ToString(CultureInfo.InvariantCulture)).Append(":").Append(r.CoveredQuantity.ToString(CultureInfo.InvariantCulture)).Append(":").Append(r.ReservedQuantity.ToString(CultureInfo.InvariantCulture)).AppendLine() : Next
        For Each map In result.Returns.SelectMany(Function(r) r.Maps).OrderBy(Function(m) m.ReturnMovementID).ThenBy(Function(m) m.SourceMovementID) : b.Append(map.ReturnDocumentType).Append(":").Append(map.ReturnFatoraID).Append(":").Append(map.ReturnMovementID).Append(":").Append(map.SourceDocumentType).Append(":").Append(map.SourceFatoraID).Append(":").Append(map.SourceMovementID).Append(":").Append(map.Quantity.ToString(CultureInfo.InvariantCulture)).AppendLine() : Next
        Using sha = SHA256.Create() : Return Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(b.ToString()))) : End Using
    End Function
    ''' <summary>
    ''' Writes the column names, then one line per row. Each field is prefixed with its length
    ''' ("3:abc") so values containing "|" cannot shift boundaries. Rows are sorted ordinally, so
    ''' query row order does not affect the hash.
    ''' </summary>
    Private Shared Sub AppendSnapshot(ByVal builder As StringBuilder, ByVal name As String, ByVal table As DataTable)
        builder.Append(name).Append(":").Append(String.Join("|", table.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName))).AppendLine()
        Dim rows As New List(Of String)()
        For Each row As DataRow In table.Rows
            Dim fields As New List(Of String)()
            For Each value In row.ItemArray
                Dim text As String
                If value Is DBNull.Value Then
                    text = "<null>"
                ElseIf TypeOf value Is Byte() Then
                    text = Convert.ToBase64String(DirectCast(value, Byte()))
                ElseIf TypeOf value Is Date Then
                    Dim dateValue = DirectCast(value, Date)
                    text = dateValue.ToString("O", CultureInfo.InvariantCulture)
                Else
                    text = Convert.ToString(value, CultureInfo.InvariantCulture)
                End If
                fields.Add(text.Length.ToString(CultureInfo.InvariantCulture) & ":" & text)
            Next
            rows.Add(String.Join("|", fields))
        Next
        For Each row In rows.OrderBy(Function(value) value, StringComparer.Ordinal) : builder.Append(row).AppendLine() : Next
    End Sub
    ''' <summary>
    ''' Lock hints are added only inside a transaction, which is why CreateDraft's rebuild locks
    ''' rows and Preview's does not. FormType is the sheet's DocumentType, while DocumentType is the
    ''' movement's own book. The parameters are passed through for placeholders in the filter.
    ''' </summary>
    Private Shared Function ReadMovements(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal filter As String, ByVal excludeHiddenRows As Boolean, ParamArray parameters() As Object) As DataTable
        Dim lockHint = If(tx Is Nothing, "", " WITH(UPDLOCK,HOLDLOCK)")
        Return Query(con, tx, "SELECT h.IDNumber,h.DocumentType,h.FatoraID,h.ItemID,ISNULL(h.ItemName,i.ItemName) ItemName,h.StoreID,st.StoreName,h.UnitID,u.UnitName,ISNULL(h.UnitKmia,1) UnitKmia,ISNULL(h.KmiaPay,0) KmiaPay,ISNULL(h.KmiaShra,0) KmiaShra,f.DocumentDate,s.DocumentType FormType,s.SheetName,ISNULL(f.FatoraPayShraID,0) FatoraPayShraID,ISNULL(f.FatoraDocumentType,0) FatoraDocumentType FROM dbo.TblFatoraHaraka h" & lockHint & " JOIN dbo.TblFatora f" & lockHint & " ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType JOIN dbo.TblItem i ON i.ItemID=h.ItemID JOIN dbo.TblUnity u ON u.UnitID=h.UnitID JOIN dbo.TblStore st ON st.StoreID=h.StoreID WHERE ISNULL(f.Del,0)=0 AND ISNULL(f.DocumentWait,1)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(i.Del,0)=0 AND ISNULL(i.ItemType,0)<>1" & If(excludeHiddenRows, " AND ISNULL(h.HideRow,0)<>1", "") & SilaInventoryReportQueryPolicy.MovementAccessFilter("f", "h") & filter & " ORDER BY f.DocumentDate,h.IDNumber", parameters)
    End Function
    ''' <summary>يحذف من الاختيار وجداوله المؤقتة المحددات غير المسموح بقراءتها قبل الاستخدام.</summary>
    Private Shared Sub KeepOnlyReadableSaleSelection(ByVal con As SqlConnection, ByVal tx As SqlTransaction)
        ' Applies the same base conditions as ReadMovements with hidden rows excluded and sheet
        ' type 1 required. An invoice stays if at least one of its rows is readable.
        Dim readable = " FROM dbo.TblFatoraHaraka h JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType JOIN dbo.TblItem i ON i.ItemID=h.ItemID JOIN dbo.TblUnity u ON u.UnitID=h.UnitID JOIN dbo.TblStore st ON st.StoreID=h.StoreID WHERE ISNULL(f.Del,0)=0 AND ISNULL(f.DocumentWait,1)=0 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(h.HideRow,0)<>1 AND ISNULL(i.Del,0)=0 AND ISNULL(i.ItemType,0)<>1 AND s.DocumentType=1" & SilaInventoryReportQueryPolicy.MovementAccessFilter("f", "h")
        Execute(con, tx, "DELETE movement FROM #DemandMovements movement WHERE NOT EXISTS(SELECT 1" & readable & " AND h.IDNumber=movement.ID); DELETE invoice FROM #DemandInvoices invoice WHERE NOT EXISTS(SELECT 1" & readable & " AND h.DocumentType=invoice.DocumentType AND h.FatoraID=invoice.FatoraID);")
    End Sub
    Private Shared Sub CreateSelectionTables(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal selection As VelratoManufacturingDemandSelection)
        ' Recreates the three temp tables each call. Non-positive ids are dropped and duplicates
        ' removed, and rows are inserted one by one.
        Execute(con, tx, "IF OBJECT_ID('tempdb..#DemandMovements') IS NOT NULL DROP TABLE #DemandMovements; IF OBJECT_ID('tempdb..#DemandInvoices') IS NOT NULL DROP TABLE #DemandInvoices; IF OBJECT_ID('tempdb..#DemandReturnInvoices') IS NOT NULL DROP TABLE #DemandReturnInvoices; CREATE TABLE #DemandMovements(ID bigint PRIMARY KEY); CREATE TABLE #DemandInvoices(DocumentType bigint,FatoraID bigint,PRIMARY KEY(DocumentType,FatoraID)); CREATE TABLE #DemandReturnInvoices(DocumentType bigint,FatoraID bigint,PRIMARY KEY(DocumentType,FatoraID));")
        For Each id In selection.MovementIDs.Where(Function(i) i > 0).Distinct() : Execute(con, tx, "INSERT #DemandMovements(ID) VALUES(@id)", "@id", id) : Next
        For Each k In selection.Invoices.Where(Function(x) x.DocumentType > 0 AndAlso x.FatoraID > 0).GroupBy(Function(x) x.DocumentType.ToString(CultureInfo.InvariantCulture) & ":" & x.FatoraID.ToString(CultureInfo.InvariantCulture)).Select(Function(g) g.First()) : Execute(con, tx, "INSERT #DemandInvoices(DocumentType,FatoraID) VALUES(@sheet,@invoice)", "@sheet", k.DocumentType, "@invoice", k.FatoraID) : Next
        For Each k In selection.ReturnCandidateInvoices.Where(Function(x) x.DocumentType > 0 AndAlso x.FatoraID > 0).GroupBy(Function(x) x.DocumentType.ToString(CultureInfo.InvariantCulture) & ":" & x.FatoraID.ToString(CultureInfo.InvariantCulture)).Select(Function(g) g.First()) : Execute(con, tx, "INSERT #DemandReturnInvoices(DocumentType,FatoraID) VALUES(@sheet,@invoice)", "@sheet", k.DocumentType, "@invoice", k.FatoraID) : Next
    End Sub
    Private Shared Function SchemaReady(ByVal con As SqlConnection, ByVal tx As SqlTransaction) As Boolean
        ' All three manufacturing tables must exist before any preview can run.
        Return Convert.ToInt32(Scalar(con, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblManufacturingBatch',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblManufacturingDemandLink',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblManufacturingDemandReturnMap',N'U') IS NOT NULL THEN 1 ELSE 0 END"), CultureInfo.InvariantCulture) = 1
    End Function
    Private Shared Sub EnsureCreatePermission()
        If Not CanCreate() Then Throw New UnauthorizedAccessException("ليست لديك صلاحية إنشاء مذكرة تصنيع.")
    End Sub
    ''' <summary>
    ''' Locks the book row until commit. User number 0 is not restricted by role groups, and missing
    ''' or disallowed books are reported as unauthorized.
    ''' </summary>
    Private Shared Function ReadBook(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal sheetID As Long) As DataRow
        Dim u = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim books = If(u = 0, "", " AND s.SheetID IN(SELECT SheetID FROM dbo.TblGroupAndSheet WHERE GroupNo IN(" & VelratoWorkspaceAuthorizationService.RoleGroupNumbersSql(u) & "))")
        Dim t = Query(con, tx, "SELECT s.* FROM dbo.TblSheet s WITH(UPDLOCK,HOLDLOCK) WHERE s.SheetID=@sheet AND s.DocumentType=14 AND ISNULL(s.Del,0)<>1" & books, "@sheet", sheetID)
        If t.Rows.Count <> 1 Then Throw New UnauthorizedAccessException("دفتر التصنيع غير متاح أو غير مسموح.")
        Return t.Rows(0)
    End Function
    Private Shared Sub ValidateStore(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal storeID As Long)
        ' Non-positive ids fail without a query. Otherwise the store must pass the deletion and
        ' lock filters.
        If storeID <= 0 OrElse Convert.ToInt32(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblStore s WHERE s.StoreID=@store" & StoreDeletionFilter(con, tx) & SilaInventoryReportQueryPolicy.LockedStoreFilter("s.StoreID"), "@store", storeID), CultureInfo.InvariantCulture) <> 1 Then Throw New UnauthorizedAccessException("مخزن المنتج غير صالح أو غير مسموح.")
    End Sub
    Private Shared Function StoreDeletionFilter(ByVal con As SqlConnection, ByVal tx As SqlTransaction) As String
        ' COL_LENGTH returns NULL when TblStore has no Del column, and in that case no deletion
        ' filter is added.
        Return If(Scalar(con, tx, "SELECT COL_LENGTH(N'dbo.TblStore',N'Del')") IsNot DBNull.Value, " AND ISNULL(s.Del,0)<>1", "")
    End Function

    Private Shared Sub ValidateUnit(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal row As SilaManufacturingDemandRow)
        Dim unit = Query(con, tx, "SELECT UnitKmia FROM dbo.TblUnity WHERE ItemID=@item AND UnitID=@unit AND UnitKmia>0", "@item", row.ItemID, "@unit", row.UnitID)
        ' The factor must equal the stored one exactly, since the output quantity was computed
        ' from it.
        If unit.Rows.Count <> 1 OrElse D(unit.Rows(0), "UnitKmia") <> row.UnitFactor Then Throw New DBConcurrencyException("تغيرت وحدة المنتج أو معاملها؛ أعد اختيار الوحدة.")
    End Sub
    Private Shared Function DefaultUnit(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal item As Long) As DataRow
        ' Picks the smallest positive factor first and only then the default flag. For example,
        ' with factors 1 and 12, unit 1 wins even if unit 12 is the default.
        Dim unit = Query(con, tx, "SELECT TOP(1) UnitID,UnitName,UnitKmia FROM dbo.TblUnity WHERE ItemID=@item AND UnitKmia>0 ORDER BY UnitKmia,UnitDefult DESC,UnitID", "@item", item)
        If unit.Rows.Count = 0 Then Throw New InvalidOperationException("لا توجد وحدة صحيحة للصنف " & item.ToString(CultureInfo.InvariantCulture) & ".")
        Return unit.Rows(0)
    End Function
    Private Shared Function HasRecipe(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal item As Long) As Boolean
        ' A recipe exists when any TblTarkeba row has this item as MontajID.
        Return Convert.ToInt32(Scalar(con, tx, "SELECT COUNT(*) FROM dbo.TblTarkeba WHERE MontajID=@item", "@item", item), CultureInfo.InvariantCulture) > 0
    End Function
    Private Shared Function ReadSource(ByVal row As DataRow) As SilaManufacturingDemandSource
        ' The sale quantity KmiaPay becomes BaseQuantity, and the date is truncated to the day.
        Return New SilaManufacturingDemandSource() With {.MovementID = L(row, "IDNumber"), .DocumentType = L(row, "DocumentType"), .FatoraID = L(row, "FatoraID"), .ItemID = L(row, "ItemID"), .ItemName = Convert.ToString(row("ItemName")), .StoreID = L(row, "StoreID"), .StoreName = Convert.ToString(row("StoreName")), .DocumentDate = Convert.ToDateTime(row("DocumentDate")).Date, .UnitID = L(row, "UnitID"), .UnitName = Convert.ToString(row("UnitName")), .UnitFactor = D(row, "UnitKmia"), .BaseQuantity = D(row, "KmiaPay"), .SheetName = Convert.ToString(row("SheetName"))}
    End Function
    Private Shared Function ReadMap(ByVal row As DataRow) As SilaManufacturingDemandReturnMap
        Return New SilaManufacturingDemandReturnMap() With {.ReturnDocumentType = L(row, "ReturnDocumentType"), .ReturnFatoraID = L(row, "ReturnFatoraID"), .ReturnMovementID = L(row, "ReturnMovementID"), .SourceDocumentType = L(row, "SourceDocumentType"), .SourceFatoraID = L(row, "SourceFatoraID"), .SourceMovementID = L(row, "SourceMovementID"), .Quantity = D(row, "Quantity")}
    End Function
    Private Shared Function SecurityNumber(ByVal name As String) As Long
        ' Returns 0 when there is no user row or the column is absent. Otherwise it converts the
        ' user row's value through TelvaBexModule.OBJ.ToDec.
        Return If(TelvaBexModule.UserDr Is Nothing OrElse TelvaBexModule.UserDr.Table Is Nothing OrElse Not TelvaBexModule.UserDr.Table.Columns.Contains(name), 0L, CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr(name), Nothing)))
    End Function
    Private Shared Function L(ByVal row As DataRow, ByVal field As String) As Long
        ' Maps DBNull to 0.
        Return If(row.IsNull(field), 0L, Convert.ToInt64(row(field), CultureInfo.InvariantCulture))
    End Function
    Private Shared Function D(ByVal row As DataRow, ByVal field As String) As Decimal
        ' Maps DBNull to 0.
        Return If(row.IsNull(field), 0D, Convert.ToDecimal(row(field), CultureInfo.InvariantCulture))
    End Function
    ''' <summary>
    ''' Expects name/value pairs in alternation, with Nothing sent as DBNull. Every command gets a
    ''' 60-second timeout.
    ''' </summary>
    Private Shared Function Command(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal sql As String, ByVal parameters() As Object) As SqlCommand
        Dim cmd As New SqlCommand(sql, con, tx) With {.CommandTimeout = 60}
        For i = 0 To parameters.Length - 1 Step 2
            cmd.Parameters.AddWithValue(Convert.ToString(parameters(i), CultureInfo.InvariantCulture), If(parameters(i + 1), DBNull.Value))
        Next
        Return cmd
    End Function
    Private Shared Function Query(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal sql As String, ByVal ParamArray parameters() As Object) As DataTable
        Dim table As New DataTable()
        ' Fill leaves the already open connection open and runs within the given transaction.
        Using cmd = Command(con, tx, sql, parameters), adapter As New SqlDataAdapter(cmd)
            adapter.Fill(table)
        End Using
        Return table
    End Function
    Private Shared Function Scalar(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal sql As String, ByVal ParamArray parameters() As Object) As Object
        Using cmd = Command(con, tx, sql, parameters)
            ' Returns the first column of the first row, or Nothing when there are no rows.
            Return cmd.ExecuteScalar()
        End Using
    End Function
    Private Shared Sub Execute(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal sql As String, ByVal ParamArray parameters() As Object)
        Using cmd = Command(con, tx, sql, parameters) : cmd.ExecuteNonQuery() : End Using
    End Sub
    Private Shared Sub InsertValues(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal table As String, ByVal values As Dictionary(Of String, Object))
        ' Keeps only keys naming non-identity, non-computed columns, compared case-insensitively.
        ' An explicit FatoraID is thus written only when it is not an identity column of the
        ' target table.
        Dim columns = Query(con, tx, "SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(@name) AND is_identity=0 AND is_computed=0", "@name", "dbo." & table), allowed = New HashSet(Of String)(columns.Rows.Cast(Of DataRow)().Select(Function(r) Convert.ToString(r("name"))), StringComparer.OrdinalIgnoreCase)
        Dim items = values.Where(Function(pair) allowed.Contains(pair.Key)).ToList()
        ' Columns and numbered parameters follow the dictionary's order, and every value is bound
        ' as a parameter.
        Using cmd As New SqlCommand("INSERT dbo.[" & table & "](" & String.Join(",", items.Select(Function(pair) "[" & pair.Key & "]")) & ") VALUES(" & String.Join(",", Enumerable.Range(0, items.Count).Select(Function(i) "@p" & i.ToString(CultureInfo.InvariantCulture))) & ")", con, tx)
            For i = 0 To items.Count - 1 : cmd.Parameters.AddWithValue("@p" & i.ToString(CultureInfo.InvariantCulture), If(items(i).Value, DBNull.Value)) : Next : cmd.ExecuteNonQuery()
        End Using
    End Sub
End Class
