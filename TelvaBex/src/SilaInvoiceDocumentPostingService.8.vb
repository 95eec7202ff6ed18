' Writes a correction document inside a caller-owned serializable transaction. It first checks a
' proposed set of stock movements, journal legs and source links against a fresh recomputation of
' the origin draft's effective changes and against the stored source rows. It then inserts a
' numbering row, a journal header, an invoice header, movement rows, link rows, journal legs and
' cost-leg bindings into the destination sheet. After that it accepts the links, refreshes stock,
' item cost and journal state, and re-reads everything it wrote, comparing it with the values sent
' and with before/after snapshots. Any mismatch throws, so nothing is written partially.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Linq
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class SilaInvoiceDocumentPostingService

    ''' <summary>
    ''' origin and originSheet identify the saved draft whose effects are being written. The stock,
    ''' journal and link tables are paired by position: stock row i belongs to link row i. revision
    ''' is stored on each link and blocks a second write of the same revision. expectedSource feeds
    ''' AssertSnapshot at the start and at the end. desiredApproved reaches only the preview. The
    ''' result has one row of native IDs per inserted movement.
    ''' </summary>
    Friend Shared Function WriteEffectiveNativeWithin(con As SqlConnection, tx As SqlTransaction,
                                                       origin As Long, originSheet As Long,
                                                       destinationSheet As Long, effectiveDate As Date,
                                                       revision As String, expectedSource As String,
                                                       stockProposal As DataTable,
                                                       journalProposal As DataTable,
                                                       sourceLinks As DataTable, actor As Long,
                                                       assertNativeContext As Action,
                                                       Optional desiredApproved As Boolean = True) As DataTable
        ' The transaction must be bound to this connection and be Serializable. The later
        ' HOLDLOCK/UPDLOCK reads and the before/after comparisons rely on range locks lasting
        ' until the owner commits or rolls back.
        If tx Is Nothing OrElse tx.Connection IsNot con OrElse
           tx.IsolationLevel <> IsolationLevel.Serializable Then
            Throw New InvalidOperationException(
                "يلزم مالك معاملة الفاتورة المتسلسلة.")
        End If
        ' revision must be exactly 64 characters of 0-9 or uppercase A-F, anchored with \A and \z.
        ' A lowercase hex string or a 63-character string is rejected.
        If actor <= 0 OrElse assertNativeContext Is Nothing OrElse
           String.IsNullOrWhiteSpace(expectedSource) OrElse
           revision Is Nothing OrElse
           Not Regex.IsMatch(revision, "\A[0-9A-F]{64}\z") Then
            Throw New InvalidOperationException("سياق التصحيح الأصلي غير مكتمل.")
        End If
        ' The stock proposal cannot be empty, and its row count must equal the link count, because
        ' later loops read stock.Rows(index) using a link's index. An empty journal passes here
        ' but fails the balance check further down.
        If stockProposal Is Nothing OrElse journalProposal Is Nothing OrElse
           sourceLinks Is Nothing OrElse stockProposal.Rows.Count = 0 OrElse
           stockProposal.Rows.Count <> sourceLinks.Rows.Count Then
            Throw New InvalidOperationException("مقترح التصحيح غير مكتمل.")
        End If
        ' From here on, every check and write uses these three results rather than the caller's
        ' tables.
        Dim stock = CopyEffectivePayload(stockProposal)
        Dim journal = CopyEffectivePayload(journalProposal)
        Dim links = CopyEffectivePayload(sourceLinks)
        ' Column presence is checked before any lock is taken. Journal rows carry the helper
        ' columns __SourceMovementID, which ties a leg to a link, and __EffectiveRole, which picks
        ' the expected account.
        RequireEffectiveColumns(stock, New String() {"ItemID", "StoreID", "SlahiaDate", "UnitID", "UnitKmia",
                                "FatoraKmia", "Kmia", "KmiaShra", "KmiaPay", "InventoryCostTotal",
                                "Sum", "CurrID", "CurrSarf", "ItemCost"})
        RequireEffectiveColumns(journal, New String() {"TreeID", "TreeCostID", "CurrID", "CurrSarf", "ma",
                                "da", "Currma", "Currda", "__SourceMovementID", "__EffectiveRole"})
        RequireEffectiveColumns(links, New String() {"SourceMovementID", "SourceFatoraID", "SourceDocumentType",
                                "EventKind", "ValueDirection"})
        ' The posting lock, the protection check and the caller's context assertion all run before
        ' the origin header is read. This means every gate below sees state read under the lock.
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(con, tx)
        AssertEffectiveNativeProtection(con, tx)
        assertNativeContext()
        ' Reads the origin header as sheet type 14. Only a header whose DocumentWait is exactly 1
        ' is accepted.
        Dim header = ReadHeader(con, tx, origin, originSheet, 14, False, True)
        If Number(header, "DocumentWait") <> 1 Then
            Throw New InvalidOperationException(
                "هذا المنفذ الداخلي يخص مسودة تصنيع محفوظة فقط؛ دورة عكس المعتمد غير مفعلة.")
        End If
        ' The origin snapshot is matched against expectedSource here and again as the last check
        ' before returning.
        AssertSnapshot(con, tx, origin, originSheet, 14, expectedSource)
        If Number(header, "HasMarbleDetails") <> 0 Then
            Throw New InvalidOperationException(
                "أثر التصنيع المرتبط بالرخام يحتاج مساره الأصلي المؤهل؛ لم تتغير المسودة.")
        End If
        If Number(header, "ShiftID") <> 0 Then
            Throw New InvalidOperationException(
                "اختيار وردية تصحيح مستقلة لم يربط بعد؛ لم يُنقل أثر إلى وردية المصدر.")
        End If
        ' CurrSarf must be exactly 1 here. Because of that, the per-row and per-leg checks can
        ' require CurrSarf 1 and Currma/Currda equal to ma/da.
        If Number(header, "CurrID") <= 0 OrElse Number(header, "CurrSarf") <> 1 Then
            Throw New InvalidOperationException(
                "منفذ التنفيذ الداخلي الحالي يتطلب اقتراحاً بعملة محفوظة وصرف واحد؛ لم يُفعّل مسار العملات المختلطة.")
        End If
        ' Confirms that TblInvoiceJournalCostLeg exists with SourceKind and SourceLineID. Both
        ' columns are written for every leg below, and checking first means a missing schema fails
        ' before any insert.
        If CInt(Scalar(con, tx,
            "SELECT CASE WHEN OBJECT_ID(N'dbo.TblInvoiceJournalCostLeg',N'U') IS NULL " &
            "OR COL_LENGTH(N'dbo.TblInvoiceJournalCostLeg',N'SourceKind') IS NULL " &
            "OR COL_LENGTH(N'dbo.TblInvoiceJournalCostLeg',N'SourceLineID') IS NULL " &
            "THEN 0 ELSE 1 END")) <> 1 Then
            Throw New InvalidOperationException(
                "يلزم مخطط روابط أطراف القيد الأصلي قبل إنشاء التصحيح.")
        End If
        ' Recomputes the effective changes of the origin in this same transaction. The proposal is
        ' accepted only if it reproduces this preview exactly.
        Dim preview = SilaInventoryValuationReplayService.PreviewEffectiveWithin(
            con, tx, origin, originSheet, desiredApproved, False, False)
        ' Both dates are truncated with .Date. An effectiveDate on an earlier day than the
        ' preview's date fails, while any time on the same day passes.
        If Not preview.EffectiveCalculationComplete OrElse preview.ReviewIssues.Count <> 0 OrElse
           preview.NegativeBalances.Rows.Count <> 0 OrElse
           effectiveDate.Date < preview.EffectiveDate.Date Then
            Throw New InvalidOperationException(
                "المقترح يحتاج مراجعة مصادره أو تاريخاً مسموحاً قبل إنشاء أي أثر.")
        End If
        AssertEffectivePlanOwnerCoverage(preview, origin, originSheet)
        ' Keeps only preview rows with a nonzero PendingQuantity or PendingValue. Links have
        ' unique movement IDs, and each must match exactly one selected row below. Equal counts
        ' therefore mean every selected row is covered once, so a partial proposal cannot be
        ' written.
        Dim selected = preview.EffectiveChanges.Rows.Cast(Of DataRow)().Where(
            Function(row)
                Return Number(row, "PendingQuantity") <> 0D OrElse
                       Number(row, "PendingValue") <> 0D
            End Function).ToList()
        If selected.Count <> links.Rows.Count Then
            Throw New InvalidOperationException(
                "لا يجوز إنشاء جزء من مقترح الأثر.")
        End If
        ' Witness captured before planning the writes. It is compared with a fresh capture as the
        ' final check.
        Dim boundary = CaptureEffectiveCountBoundaryWitness(con, tx)
        ' UPDLOCK,HOLDLOCK keep the range for this origin and revision locked until the end of the
        ' transaction, so a concurrent writer of the same revision waits here. Any existing row
        ' raises DBConcurrencyException rather than InvalidOperationException, so the caller can
        ' tell an already-recorded revision apart from a bad proposal.
        If CLng(Scalar(con, tx,
            "SELECT COUNT_BIG(*) FROM dbo.TblInventoryEffectiveMovementLink WITH(UPDLOCK,HOLDLOCK) " &
            "WHERE OriginFatoraID=@id AND OriginDocumentType=@sheet AND SourceRevision=@revision",
            "@id", origin, "@sheet", originSheet, "@revision", revision)) <> 0 Then
            Throw New DBConcurrencyException(
                "سبق تسجيل هذه المراجعة؛ أعد قراءة نتيجتها المحفوظة بدلاً من إنشائها ثانية.")
        End If
        ' The destination sheet row stays locked for the rest of the transaction. It must have
        ' DocumentType 10, 15 or 16, and none of Del, StopFatoraHaraka or StopFatoraQaid may be 1.
        Dim sheetRows = Query(con, tx, "SELECT * FROM dbo.TblSheet WITH(UPDLOCK,HOLDLOCK) WHERE SheetID=@sheet",
            "@sheet", destinationSheet)
        If sheetRows.Rows.Count <> 1 OrElse
           Not (New Long() {10, 15, 16}).Contains(CLng(Number(sheetRows.Rows(0), "DocumentType"))) OrElse
           Number(sheetRows.Rows(0), "Del") = 1 OrElse
           Number(sheetRows.Rows(0), "StopFatoraHaraka") = 1 OrElse
           Number(sheetRows.Rows(0), "StopFatoraQaid") = 1 Then
            Throw New InvalidOperationException(
                "دفتر التصحيح ليس دفتر حركة مخزون وقيد أصليين.")
        End If
        ' TblNoName is later concatenated into SQL inside brackets. It must be a plain identifier
        ' and name a dbo table with an identity column FatoraID, whose generated value becomes the
        ' new invoice ID.
        Dim tableName = Text(sheetRows.Rows(0), "TblNoName")
        If Not Regex.IsMatch(tableName, "\A[A-Za-z_][A-Za-z0-9_]*\z") OrElse
           CInt(Scalar(con, tx,
               "SELECT COUNT(*) FROM sys.tables t JOIN sys.schemas s ON s.schema_id=t.schema_id " &
               "JOIN sys.columns c ON c.object_id=t.object_id " &
               "WHERE s.name=N'dbo' AND t.name=@table AND c.name=N'FatoraID' AND c.is_identity=1",
               "@table", tableName)) <> 1 Then
            Throw New InvalidOperationException(
                "جدول الترقيم الأصلي للدفتر غير مثبت.")
        End If

        ' history collects each link's source history for comparison at the end. costBindings maps
        ' a movement ID to the row that supplies its leg accounts, dimensions and StoreID.
        ' usedMovementIds rejects duplicate IDs.
        Dim history = New StringBuilder()
        Dim costBindings = New Dictionary(Of Long, DataRow)()
        Dim usedMovementIds = New HashSet(Of Long)()
        For index = 0 To links.Rows.Count - 1
            Dim link = links.Rows(index)
            Dim stockRow = stock.Rows(index)
            Dim movementId = CLng(Number(link, "SourceMovementID"))
            Dim sourceInvoiceId = CLng(Number(link, "SourceFatoraID"))
            Dim sourceSheet = CLng(Number(link, "SourceDocumentType"))
            Dim eventKind = CInt(Number(link, "EventKind"))
            Dim direction = CInt(Number(link, "ValueDirection"))
            ' A movement ID of 0 is rejected. A negative ID is allowed only with EventKind 2 and
            ' SourceFatoraID 0, and its negation names a template line. A positive ID needs a
            ' positive invoice. For example, -42 with kind 2 and invoice 0 passes, but -42 with
            ' kind 1 fails. Only kinds 1 to 3 and directions -1, 0 and 1 pass.
            If movementId = 0 OrElse
               (movementId < 0 AndAlso (eventKind <> 2 OrElse sourceInvoiceId <> 0)) OrElse
               (movementId > 0 AndAlso sourceInvoiceId <= 0) OrElse
               Not usedMovementIds.Add(movementId) OrElse
               eventKind < 1 OrElse eventKind > 3 OrElse
               direction < -1 OrElse direction > 1 Then
                Throw New InvalidOperationException(
                    "هوية حركة المصدر أو نوعها غير صالحين.")
            End If
            Dim matching = selected.Where(
                Function(pending)
                    Return CLng(Number(pending, "SourceMovementID")) = movementId AndAlso
                           CLng(Number(pending, "SourceFatoraID")) = sourceInvoiceId AndAlso
                           CLng(Number(pending, "SourceDocumentType")) = sourceSheet AndAlso
                           CInt(Number(pending, "EventKind")) = eventKind
                End Function).ToList()
            ' The stock row must reproduce the preview. KmiaShra - KmiaPay must equal
            ' PendingQuantity, and InventoryCostTotal * direction must equal PendingValue. For
            ' example, KmiaShra 0, KmiaPay 5, cost 120 and direction -1 must match pending -5 and
            ' -120.
            If matching.Count <> 1 OrElse
               Number(stockRow, "KmiaShra") - Number(stockRow, "KmiaPay") <>
                   Number(matching(0), "PendingQuantity") OrElse
               Number(stockRow, "InventoryCostTotal") * direction <>
                   Number(matching(0), "PendingValue") Then
                Throw New DBConcurrencyException(
                    "قيم الاقتراح لا تطابق إعادة الحساب الأصلية الحالية.")
            End If

            ' A negative ID builds a template from the positive line ID. Otherwise the stored
            ' movement is read under HOLDLOCK, keyed by IDNumber, invoice and sheet together.
            Dim sourceRows = If(movementId < 0,
                SilaItemJardMemoService.BuildZeroCountMovementTemplate(con, tx, -movementId),
                Query(con, tx,
                "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) " &
                "WHERE IDNumber=@id AND FatoraID=@invoice AND DocumentType=@sheet",
                "@id", movementId, "@invoice", sourceInvoiceId, "@sheet", sourceSheet))
            If sourceRows.Rows.Count <> 1 Then
                Throw New DBConcurrencyException(
                    "حركة المصدر الأصلية غير متاحة.")
            End If
            Dim source = sourceRows.Rows(0)
            ' These five identity columns must exist on both the proposal and the source and be
            ' equal. Otherwise the proposal is treated as stale.
            For Each dimension In {"ItemID", "StoreID", "SlahiaDate", "UnitID", "UnitKmia"}
                If Not stockRow.Table.Columns.Contains(dimension) OrElse
                   Not sourceRows.Columns.Contains(dimension) OrElse
                   Not EffectiveCellEquals(stockRow(dimension), source(dimension)) Then
                    Throw New DBConcurrencyException(
                        "هوية الصنف أو مخزنه أو صلاحيته أو وحدته تغيرت.")
                End If
            Next
            ' These dimensions are compared only when the source carries them. If it does, the
            ' proposal must carry them too and with the same value.
            For Each dimension In {"TreeCostID", "ProjectID", "ProjectItemID", "BranchID",
                                    "GarmetraAmalID", "GarmetraAmalHarakaType"}
                If sourceRows.Columns.Contains(dimension) Then
                    If Not stock.Columns.Contains(dimension) OrElse
                       Not EffectiveCellEquals(stockRow(dimension), source(dimension)) Then
                        Throw New DBConcurrencyException(
                            "أبعاد حركة المخزون لا تطابق مصدرها المحفوظ.")
                    End If
                End If
            Next
            ' Document keys, quantities and values are excluded because the correction supplies
            ' its own. Every other stored field of the source must be carried over unchanged.
            Dim displayFields = New HashSet(Of String)(
                New String() {"FatoraID", "DocumentType", "FatoraKmia", "Kmia", "KmiaShra",
                              "KmiaPay", "InventoryCostTotal", "Sum", "ItemCost"},
                StringComparer.OrdinalIgnoreCase)
            For Each field In EffectiveRowPayload(con, tx, "TblFatoraHaraka", source)
                If displayFields.Contains(field.Key) Then Continue For
                If Not stock.Columns.Contains(field.Key) OrElse
                   Not EffectiveCellEquals(stockRow(field.Key), field.Value) Then
                    Throw New DBConcurrencyException(
                        "تصنيف أو حقل محفوظ في حركة المصدر تغير داخل المقترح.")
                End If
            Next
            ' Currency must equal the header's with CurrSarf 1, and Sum must equal
            ' InventoryCostTotal. Kmia must equal FatoraKmia * UnitKmia: FatoraKmia 3 with
            ' UnitKmia 4 requires Kmia 12.
            If Number(stockRow, "CurrID") <> Number(header, "CurrID") OrElse
               Number(stockRow, "CurrSarf") <> 1 OrElse
               Number(stockRow, "Sum") <> Number(stockRow, "InventoryCostTotal") OrElse
               Number(stockRow, "UnitKmia") <= 0 OrElse
               Number(stockRow, "FatoraKmia") * Number(stockRow, "UnitKmia") <>
                   Number(stockRow, "Kmia") Then
                Throw New InvalidOperationException(
                    "عملة أو قيمة أو وحدة الاقتراح لا تطابق المنفذ الأصلي المؤهل.")
            End If
            ' Both quantities must be non-negative and at most one positive, with Kmia their sum.
            ' A nonzero cost is not allowed with direction 0. For example, KmiaShra 12, KmiaPay 0
            ' and Kmia 12 pass, while 12, 1 and 13 fail.
            If Number(stockRow, "KmiaShra") < 0 OrElse
               Number(stockRow, "KmiaPay") < 0 OrElse
               (Number(stockRow, "KmiaShra") > 0 AndAlso
                Number(stockRow, "KmiaPay") > 0) OrElse
               Number(stockRow, "InventoryCostTotal") < 0 OrElse
               (Number(stockRow, "InventoryCostTotal") <> 0 AndAlso direction = 0) OrElse
               Number(stockRow, "Kmia") <>
               Number(stockRow, "KmiaShra") + Number(stockRow, "KmiaPay") Then
                Throw New InvalidOperationException(
                    "قيم حركة التصحيح غير متسقة.")
            End If
            ' The source date is the invoice DocumentDate for stored movements and the template's
            ' JardCountDate for negative IDs. The correction may not be dated before either.
            Dim sourceDocumentDate = If(movementId >= 0,
                CDate(Scalar(con, tx,
                "SELECT DocumentDate FROM dbo.TblFatora WITH(HOLDLOCK) " &
                "WHERE FatoraID=@id AND DocumentType=@sheet",
                "@id", sourceInvoiceId, "@sheet", sourceSheet)).Date,
                CDate(source("JardCountDate")).Date)
            If effectiveDate.Date < sourceDocumentDate Then
                Throw New InvalidOperationException(
                    "تاريخ التصحيح يسبق مصدره.")
            End If
            ' Kind 1 must be a movement of the origin itself. Its binding gets VarianceTreeID 0,
            ' so any role-2 leg for it fails the expectedTree check later, leaving one role-1 leg
            ' on the inventory account.
            If eventKind = 1 Then
                If sourceInvoiceId <> origin OrElse sourceSheet <> originSheet Then
                    Throw New InvalidOperationException(
                        "مرجع حركة التصنيع لا يطابق مالكها.")
                End If
                Dim invoice = EffectiveSourceJournalBindingWithin(
                    con, tx, sourceInvoiceId, sourceSheet, source)
                Dim binding = invoice.Rows(0)
                invoice.Columns.Add("InventoryTreeID", GetType(Long))
                invoice.Columns.Add("VarianceTreeID", GetType(Long))
                binding("InventoryTreeID") =
                    EffectiveSourceInventoryAccount(con, tx, origin, originSheet,
                                                    binding, Nothing, False)
                binding("VarianceTreeID") = 0L
                costBindings(movementId) = binding
            ElseIf eventKind = 3 Then
                If sourceInvoiceId = origin AndAlso sourceSheet = originSheet Then
                    Throw New InvalidOperationException(
                        "أثر القيمة فقط لا يخص المذكرة المصدر نفسها.")
                End If
                Dim costBody = SilaInventoryValuationReplayService.ReadCostLegBindingWithin(
                    con, tx, sourceInvoiceId, sourceSheet, movementId)
                costBindings(movementId) = costBody.Rows(0)
            Else
                Dim countBody = If(movementId < 0,
                    SilaInventoryValuationReplayService.ReadZeroCountBindingWithin(
                        con, tx, -movementId),
                    SilaInventoryValuationReplayService.ReadCountJournalBindingWithin(
                        con, tx, sourceInvoiceId, sourceSheet, movementId))
                costBindings(movementId) = countBody.Rows(0)
            End If
            AppendEffectiveSourceHistory(con, tx, history, link)
        Next

        ' Lineage is captured with keys 0,0 before any write. At the end it must equal the lineage
        ' captured for the new document.
        Dim sourceLineage = CaptureEffectiveLifecycleLineage(con, tx, 0, 0)
        Dim sourceHistory = history.ToString()
        Dim sheetBefore = New StringBuilder()
        AppendSnapshotRow(sheetBefore, sheetRows.Rows(0),
                          sheetRows.Columns.Cast(Of DataColumn)().Select(
                              Function(column) column.ColumnName))
        Dim totalMa As Decimal
        Dim totalDa As Decimal
        ' Each leg's ma - da must equal requiredValue for role 1 and its negation for role 2, and
        ' each leg must be one-sided. For example, cost 120 with direction -1 gives -120, so the
        ' role-1 leg is da 120 and the role-2 leg is ma 120.
        For Each leg As DataRow In journal.Rows
            Dim movementId = CLng(Number(leg, "__SourceMovementID"))
            Dim role = CInt(Number(leg, "__EffectiveRole"))
            If Not costBindings.ContainsKey(movementId) OrElse (role <> 1 AndAlso role <> 2) Then
                Throw New InvalidOperationException(
                    "ربط طرف القيد غير مكتمل.")
            End If
            Dim binding = costBindings(movementId)
            ' Single finds exactly one link here, because the costBindings key came from the link
            ' IDs, which are unique.
            Dim source = links.Select("SourceMovementID=" & movementId.ToString(CultureInfo.InvariantCulture)).Single()
            Dim sourceIndex = links.Rows.IndexOf(source)
            Dim requiredValue = Number(stock.Rows(sourceIndex), "InventoryCostTotal") * Number(source, "ValueDirection")
            Dim expectedTree = CLng(Number(binding, If(role = 1, "InventoryTreeID", "VarianceTreeID")))
            If expectedTree <= 0 OrElse Number(leg, "TreeID") <> expectedTree OrElse
               Number(leg, "ma") - Number(leg, "da") <> If(role = 1, requiredValue, -requiredValue) OrElse
               Number(leg, "ma") < 0 OrElse Number(leg, "da") < 0 OrElse
               Number(leg, "ma") + Number(leg, "da") <= 0 OrElse
               (Number(leg, "ma") > 0 AndAlso Number(leg, "da") > 0) Then
                Throw New InvalidOperationException(
                    "طرف التصحيح لا يطابق حسابه وقيمته الأصليين.")
            End If
            ' These dimensions are compared only when the binding row has the column. If it does,
            ' the journal must have the column too and hold the same value.
            For Each dimension In {"TreeCostID", "CurrID", "CurrSarf", "GarmetraAmalID",
                                   "GarmetraAmalHarakaType", "ProjectID", "ProjectItemID", "BranchID"}
                If binding.Table.Columns.Contains(dimension) Then
                    If Not journal.Columns.Contains(dimension) OrElse
                       Not EffectiveCellEquals(leg(dimension), binding(dimension)) Then
                        Throw New InvalidOperationException(
                            "أبعاد طرف التصحيح لا تطابق مصدرها المثبت.")
                    End If
                End If
            Next
            ' The leg must use the header currency at rate 1 with currency amounts equal to base
            ' amounts. Its expected account must exist in TblTree and not be marked deleted.
            If Number(leg, "CurrID") <> Number(header, "CurrID") OrElse
               Number(leg, "CurrSarf") <> 1 OrElse
               Number(leg, "Currma") <> Number(leg, "ma") OrElse
               Number(leg, "Currda") <> Number(leg, "da") OrElse
               CInt(Scalar(con, tx,
                   "SELECT COUNT(*) FROM dbo.TblTree WITH(HOLDLOCK) WHERE TreeID=@id AND ISNULL(Del,0)<>1",
                   "@id", expectedTree)) <> 1 Then
                Throw New InvalidOperationException(
                    "عملة أو حساب طرف التصحيح غير مؤهلين.")
            End If
            totalMa += CDec(Number(leg, "ma"))
            totalDa += CDec(Number(leg, "da"))
        Next
        ' Coverage check: a link with zero cost needs no legs. Otherwise kind 1 needs one role-1
        ' leg, kind 2 needs one role-1 and one role-2 leg, and kind 3 needs EffectLegs legs.
        ' EffectLegs must be 1 or 2 to pass, since the role counts allow at most one leg of each
        ' role.
        For Each link As DataRow In links.Rows
            Dim movementId = CLng(Number(link, "SourceMovementID"))
            Dim eventKind = CInt(Number(link, "EventKind"))
            Dim linkIndex = links.Rows.IndexOf(link)
            Dim matchingLegs = journal.Select("__SourceMovementID=" & movementId.ToString(CultureInfo.InvariantCulture))
            Dim requiredLegs As Integer
            If Number(stock.Rows(linkIndex), "InventoryCostTotal") <> 0D Then
                Select Case eventKind
                    Case 3
                        requiredLegs = CInt(Number(costBindings(movementId), "EffectLegs"))
                    Case 1
                        requiredLegs = 1
                    Case Else
                        requiredLegs = 2
                End Select
            Else
                requiredLegs = 0
            End If
            If matchingLegs.Length <> requiredLegs OrElse
               matchingLegs.Count(Function(row) Number(row, "__EffectiveRole") = 1D) <> If(requiredLegs = 0, 0, 1) OrElse
               matchingLegs.Count(Function(row) Number(row, "__EffectiveRole") = 2D) <> If(requiredLegs = 2, 1, 0) Then
                Throw New InvalidOperationException(
                    "أطراف التصحيح لا تغطي المقترح كاملاً.")
            End If
        Next
        ' Zero-value links need no legs, so an all-zero proposal leaves totalMa at 0 and stops
        ' here.
        If totalMa <= 0D OrElse totalMa <> totalDa Then
            Throw New InvalidOperationException(
                "التصحيح ليس قيداً مالياً متوازناً كاملاً؛ لم يُكتب شيء.")
        End If
        ' Context is re-asserted just before the first insert.
        assertNativeContext()

        ' Highest movement ID before inserting. Every new movement must get a larger IDNumber, so
        ' the correction orders after every movement that existed when this was read.
        Dim nativeFloor = CLng(Scalar(con, tx,
            "SELECT ISNULL(MAX(IDNumber),0) FROM dbo.TblFatoraHaraka WITH(HOLDLOCK)"))
        ' The numbering row is inserted with only SaveUser. Its identity becomes the ID shared by
        ' the invoice header, the movements and the journal.
        Dim nativeInvoiceId = InsertValuesExact(con, tx, tableName,
                                                 New Dictionary(Of String, Object) From {
                                                     {"SaveUser", actor}}, "FatoraID")
        ' The row is re-read by both ID and actor. Its full snapshot is compared again near the
        ' end to detect later changes.
        Dim numberRows = Query(con, tx,
            "SELECT * FROM dbo.[" & tableName & "] WITH(HOLDLOCK) WHERE FatoraID=@id AND SaveUser=@actor",
            "@id", nativeInvoiceId, "@actor", actor)
        If numberRows.Rows.Count <> 1 Then
            Throw New DBConcurrencyException(
                "لم يثبت صف الترقيم بعد إنشائه.")
        End If
        Dim numberBefore = New StringBuilder()
        AppendSnapshotRow(numberBefore, numberRows.Rows(0),
                          numberRows.Columns.Cast(Of DataColumn)().Select(
                              Function(column) column.ColumnName))
        Dim documentNumber = SilaInvoiceEntryService.GetNextDocumentNo(
            con, tx, destinationSheet, nativeInvoiceId)
        ' Fallback document number is the ID in invariant digits, so ID 5031 becomes "5031".
        If String.IsNullOrWhiteSpace(documentNumber) Then
            documentNumber = nativeInvoiceId.ToString(CultureInfo.InvariantCulture)
        End If
        Dim writes = New List(Of EffectiveNativeWitness)()
        Dim qaidValues = New Dictionary(Of String, Object) From {
            {"DocumentID", nativeInvoiceId},
            {"DocumentType", destinationSheet},
            {"DocumentNo", documentNumber},
            {"DocumentDate", effectiveDate.Date},
            {"DocumentWait", 0},
            {"Del", 0},
            {"QaidDon", 0},
            {"SaveUser", actor}}
        Dim qaidMetadata = Query(con, tx, "SELECT TOP(0) * FROM dbo.TblQaidNo")
        ' Branch and project dimensions are copied from the origin header only when both TblQaidNo
        ' and the header have the column.
        For Each dimension In {"BranchID", "ProjectID", "ProjectItemID"}
            If qaidMetadata.Columns.Contains(dimension) AndAlso
               header.Table.Columns.Contains(dimension) Then
                qaidValues(dimension) = header(dimension)
            End If
        Next
        Dim nativeJournalId = InsertValuesExact(con, tx, "TblQaidNo", qaidValues, "QaidID")
        ' Each insert is recorded with its table, identity and values. Every recorded row is
        ' re-read and compared field by field at the end.
        writes.Add(New EffectiveNativeWitness With {
                   .Table = "TblQaidNo", .Identity = "QaidID",
                   .ID = nativeJournalId, .Values = qaidValues})

        ' The invoice header is cloned from the origin header, then its keys, date, status and
        ' user are overridden.
        Dim invoiceValues = EffectiveRowPayload(con, tx, "TblFatora", header)
        invoiceValues("FatoraID") = nativeInvoiceId
        invoiceValues("DocumentType") = destinationSheet
        invoiceValues("QaidID") = nativeJournalId
        invoiceValues("DocumentNo") = documentNumber
        invoiceValues("DocumentDate") = effectiveDate.Date
        invoiceValues("DocumentWait") = 0
        invoiceValues("Del") = 0
        If invoiceValues.ContainsKey("SaveUser") Then invoiceValues("SaveUser") = actor
        Dim saveMoment = DateTime.Now
        If invoiceValues.ContainsKey("SaveDate") Then invoiceValues("SaveDate") = saveMoment.Date
        ' SaveTime drops fractional seconds: 37.8 seconds past the minute is stored as 37.
        If invoiceValues.ContainsKey("SaveTime") Then invoiceValues("SaveTime") = TimeSpan.FromSeconds(Math.Floor(saveMoment.TimeOfDay.TotalSeconds))
        If invoiceValues.ContainsKey("ManufacturingBatchVersion") Then invoiceValues("ManufacturingBatchVersion") = 0
        ' The total is the sum of Sum over the stock rows, which equals the summed
        ' InventoryCostTotal by the earlier check. The gross and net columns get this total, and
        ' the discount, paid and remaining columns are zeroed where they exist.
        Dim invoiceTotal = stock.Rows.Cast(Of DataRow)().Sum(Function(row) Number(row, "Sum"))
        For Each valueColumn In New String() {
            "FatoraTotal", "FatoraAlsafy", "CurrFatoraTotal", "CurrFatoraAlsafy"}
            If invoiceValues.ContainsKey(valueColumn) Then invoiceValues(valueColumn) = invoiceTotal
        Next
        For Each zeroingColumn In New String() {
            "FatoraAlkhasm", "CurrFatoraAlkhasm", "FatoraAlmadfo", "CurrFatoraAlmadfo",
            "FatoraAlmadfoCard", "CurrFatoraAlmadfoCard", "FatoraAlbaqy", "CurrFatoraAlbaqy"}
            If invoiceValues.ContainsKey(zeroingColumn) Then
                invoiceValues(zeroingColumn) = 0D
            End If
        Next
        InsertValuesExact(con, tx, "TblFatora", invoiceValues, "FatoraID")
        writes.Add(New EffectiveNativeWitness With {
                   .Table = "TblFatora", .Identity = "FatoraID",
                   .ID = nativeInvoiceId, .Values = invoiceValues})
        ' Returned to the caller, one row per inserted movement, in stock order.
        Dim expectedRowBindings = New DataTable()
        expectedRowBindings.Columns.Add("NativeMovementID", GetType(Long))
        expectedRowBindings.Columns.Add("NativeFatoraID", GetType(Long))
        expectedRowBindings.Columns.Add("NativeDocumentType", GetType(Long))
        expectedRowBindings.Columns.Add("NativeQaidID", GetType(Long))

        ' Movements and links are written in stock order, so link row i records the native ID of
        ' stock row i.
        For index = 0 To stock.Rows.Count - 1
            Dim values = EffectiveRowPayload(con, tx, "TblFatoraHaraka", stock.Rows(index))
            values("FatoraID") = nativeInvoiceId
            values("DocumentType") = destinationSheet
            Dim nativeMovementId = InsertValuesExact(con, tx, "TblFatoraHaraka", values, "IDNumber")
            Dim source = links.Rows(index)
            ' Rollback is required if an identity lands at or below the floor read before the
            ' inserts.
            If nativeMovementId <= nativeFloor Then
                Throw New DBConcurrencyException(
                    "ترتيب الحركة الأصلية لا يضع التصحيح بعد الحدود المحفوظة؛ يلزم التراجع الكامل.")
            End If
            writes.Add(New EffectiveNativeWitness With {
                       .Table = "TblFatoraHaraka", .Identity = "IDNumber",
                       .ID = nativeMovementId, .Values = values})
            ' A negative source ID is stored as SourceMovementID 0, with its positive line number
            ' in SourceJardSessionLineID. Accepted starts False and is set only after the journal
            ' validates.
            Dim linkValues = New Dictionary(Of String, Object) From {
                {"OriginFatoraID", origin},
                {"OriginDocumentType", originSheet},
                {"SourceFatoraID", source("SourceFatoraID")},
                {"SourceDocumentType", source("SourceDocumentType")},
                {"SourceMovementID",
                 If(CLng(source("SourceMovementID")) < 0, 0L, CLng(source("SourceMovementID")))},
                {"SourceRevision", revision},
                {"NativeFatoraID", nativeInvoiceId},
                {"NativeDocumentType", destinationSheet},
                {"NativeMovementID", nativeMovementId},
                {"NativeQaidID", nativeJournalId},
                {"NominalDate",
                 If(CLng(source("SourceMovementID")) >= 0,
                    CDate(Scalar(con, tx,
                    "SELECT DocumentDate FROM dbo.TblFatora WHERE FatoraID=@id AND DocumentType=@sheet",
                    "@id", source("SourceFatoraID"), "@sheet", source("SourceDocumentType"))).Date,
                    CDate(stock.Rows(index)("JardCountDate")).Date)},
                {"EffectiveDate", effectiveDate.Date},
                {"EventKind", source("EventKind")},
                {"ValueDirection", source("ValueDirection")},
                {"Accepted", False},
                {"RecordedBy", actor}}
            If CLng(source("SourceMovementID")) < 0 Then
                linkValues("SourceJardSessionLineID") = -CLng(source("SourceMovementID"))
            End If
            Dim linkId = InsertValuesExact(
                con, tx, "TblInventoryEffectiveMovementLink", linkValues, "EffectiveMovementLinkID")
            writes.Add(New EffectiveNativeWitness With {
                       .Table = "TblInventoryEffectiveMovementLink", .Identity = "EffectiveMovementLinkID",
                       .ID = linkId, .Values = linkValues})
            expectedRowBindings.Rows.Add(nativeMovementId, nativeInvoiceId,
                                          destinationSheet, nativeJournalId)
        Next
        ' Each leg is attached to the new journal and document. Its cost-leg binding maps role 1
        ' to Role 3 and role 2 to Role 2, takes StoreID from the link's binding, and records
        ' SourceKind "E" with the link's source ID, which may be negative.
        For Each legRow As DataRow In journal.Rows
            Dim legValues = EffectiveRowPayload(con, tx, "TblQaid", legRow)
            legValues("QaidID") = nativeJournalId
            legValues("DocumentID") = nativeInvoiceId
            legValues("DocumentType") = destinationSheet
            legValues("DocumentWait") = 0
            legValues("Del") = 0
            Dim nativeLegId = InsertValuesExact(con, tx, "TblQaid", legValues, "IDNumber")
            writes.Add(New EffectiveNativeWitness With {
                       .Table = "TblQaid", .Identity = "IDNumber",
                       .ID = nativeLegId, .Values = legValues})
            Dim sourceId = CLng(Number(legRow, "__SourceMovementID"))
            Dim role = CInt(Number(legRow, "__EffectiveRole"))
            Dim bindingValues = New Dictionary(Of String, Object) From {
                {"JournalLineID", nativeLegId},
                {"QaidID", nativeJournalId},
                {"FatoraID", nativeInvoiceId},
                {"DocumentType", destinationSheet},
                {"Role", If(role = 1, 3, 2)},
                {"StoreID", costBindings(sourceId)("StoreID")},
                {"OutputLineID", DBNull.Value},
                {"SourceKind", "E"},
                {"SourceLineID", sourceId}}
            ' The binding's identity is JournalLineID, which equals the leg's IDNumber. The
            ' witness uses nativeLegId for that reason.
            InsertValuesExact(con, tx, "TblInvoiceJournalCostLeg", bindingValues, "JournalLineID")
            writes.Add(New EffectiveNativeWitness With {
                       .Table = "TblInvoiceJournalCostLeg", .Identity = "JournalLineID",
                       .ID = nativeLegId, .Values = bindingValues})
        Next

        ' The journal is validated before any link is marked accepted.
        ValidateJournal(con, tx, nativeJournalId)
        ' The Accepted=0 guard with the @@ROWCOUNT check raises error 51000 if a link vanished or
        ' was already accepted. The in-memory witness is then set to True so that the final
        ' comparison expects the accepted value.
        For Each linkWrite In writes.Where(Function(row) row.Table = "TblInventoryEffectiveMovementLink")
            Execute(con, tx,
                "UPDATE dbo.TblInventoryEffectiveMovementLink " &
                "SET Accepted=1 WHERE EffectiveMovementLinkID=@id AND Accepted=0; " &
                "IF @@ROWCOUNT<>1 THROW 51000,N'تغير رابط التصحيح قبل اكتماله.',1;",
                "@id", linkWrite.ID)
            linkWrite.Values("Accepted") = True
        Next
        ' The refresh scope is the distinct item/store pairs of the new movements. Items are
        ' checked in ascending ID order, so the failure reported is that of the lowest failing
        ' item ID.
        SilaInventoryEffectiveMovementProjection.ReadSourceFresh(con, tx)
        Dim refreshedItems = SilaInventoryAtomicOperations.RefreshStockScope(
            Query(con, tx,
                  "SELECT DISTINCT ItemID,StoreID FROM dbo.TblFatoraHaraka " &
                  "WHERE FatoraID=@id AND DocumentType=@sheet",
                  "@id", nativeInvoiceId, "@sheet", destinationSheet), con, tx, False, 0L, 0L, False, False)
        Dim itemResults = SilaItemCostService.RefreshItems(con, tx, refreshedItems, False)
        For Each itemId In refreshedItems.OrderBy(Function(value) value)
            Dim result = itemResults(itemId)
            If Not result.Success Then Throw New InvalidOperationException(result.ErrorMessage)
        Next
        SilaInventoryAtomicOperations.RefreshJournal(nativeJournalId, con, tx)
        assertNativeContext()
        ' Every written row must still exist once and hold exactly the sent values. This catches
        ' precision loss and changes made by the refresh calls or anything else in this
        ' transaction.
        For Each write As EffectiveNativeWitness In writes
            Dim persisted = ReadWrittenNativeRow(con, tx, write)
            If persisted.Rows.Count <> 1 Then
                Throw New DBConcurrencyException(
                    "تغيرت هوية سطر التصحيح بعد حفظه.")
            End If
            For Each field In write.Values
                If Not EffectiveCellEquals(persisted.Rows(0)(field.Key), field.Value) Then
                    Throw New DBConcurrencyException(
                        "فقدت قيمة التصحيح دقتها أو تغيرت بعد الحفظ.")
                End If
            Next
        Next

        ' Exact counts for the new document. The TblQaid and TblInvoiceJournalCostLeg counts match
        ' rows by journal ID or by document keys, so stray rows under either key make the totals
        ' differ.
        If CLng(Scalar(con, tx,
            "SELECT COUNT_BIG(*) FROM dbo.TblFatoraHaraka WHERE FatoraID=@id AND DocumentType=@sheet",
            "@id", nativeInvoiceId, "@sheet", destinationSheet)) <> stock.Rows.Count OrElse
           CLng(Scalar(con, tx,
               "SELECT COUNT_BIG(*) FROM dbo.TblQaid WHERE QaidID=@qaid OR(DocumentID=@id AND DocumentType=@sheet)",
               "@qaid", nativeJournalId, "@id", nativeInvoiceId, "@sheet", destinationSheet)) <> journal.Rows.Count OrElse
           CLng(Scalar(con, tx,
               "SELECT COUNT_BIG(*) FROM dbo.TblInventoryEffectiveMovementLink " &
               "WHERE NativeFatoraID=@id AND NativeDocumentType=@sheet",
               "@id", nativeInvoiceId, "@sheet", destinationSheet)) <> stock.Rows.Count Then
            Throw New DBConcurrencyException(
                "أضيفت سطور غير مقصودة إلى التصحيح؛ يلزم التراجع الكامل.")
        End If
        ' The numbering row must be unchanged since the snapshot taken right after its insert.
        Dim numberAfter = Query(con, tx,
            "SELECT * FROM dbo.[" & tableName & "] WITH(HOLDLOCK) WHERE FatoraID=@id",
            "@id", nativeInvoiceId)
        Dim numberAfterText = New StringBuilder()
        If numberAfter.Rows.Count <> 1 Then
            Throw New DBConcurrencyException(
                "تغير صف الترقيم الأصلي.")
        End If
        AppendSnapshotRow(numberAfterText, numberAfter.Rows(0),
                          numberAfter.Columns.Cast(Of DataColumn)().Select(Function(column) column.ColumnName))
        If numberBefore.ToString() <> numberAfterText.ToString() OrElse
           CaptureEffectiveLifecycleLineage(con, tx, nativeInvoiceId, destinationSheet) <> sourceLineage Then
            Throw New DBConcurrencyException(
                "تغير الترقيم أو خط التصحيحات السابق؛ يلزم التراجع الكامل.")
        End If
        If CLng(Scalar(con, tx,
            "SELECT COUNT_BIG(*) FROM dbo.TblInvoiceJournalCostLeg " &
            "WHERE QaidID=@qaid OR(FatoraID=@id AND DocumentType=@sheet)",
            "@qaid", nativeJournalId, "@id", nativeInvoiceId, "@sheet", destinationSheet)) <>
            journal.Rows.Count Then
            Throw New DBConcurrencyException(
                "تغيرت روابط أطراف التصحيح الأصلي.")
        End If
        ' The source history is rebuilt in the same link order and must equal the text captured
        ' before the writes.
        history.Clear()
        For Each link As DataRow In links.Rows
            AppendEffectiveSourceHistory(con, tx, history, link)
        Next
        If sourceHistory <> history.ToString() Then
            Throw New DBConcurrencyException(
                "تغير مصدر أو عد أو قيد تاريخي؛ يلزم التراجع الكامل.")
        End If
        ' Every column of the destination sheet row must equal the snapshot taken during planning.
        Dim sheetAfter = New StringBuilder()
        Dim sheetAfterRows = Query(con, tx,
            "SELECT * FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@sheet",
            "@sheet", destinationSheet)
        If sheetAfterRows.Rows.Count <> 1 Then
            Throw New DBConcurrencyException(
                "تغير دفتر التصحيح.")
        End If
        AppendSnapshotRow(sheetAfter, sheetAfterRows.Rows(0),
                          sheetAfterRows.Columns.Cast(Of DataColumn)().Select(Function(column) column.ColumnName))
        If sheetBefore.ToString() <> sheetAfter.ToString() Then
            Throw New DBConcurrencyException(
                "تغير إعداد دفتر التصحيح.")
        End If
        ' The origin snapshot and the count boundary are re-checked last, after all refreshes, so
        ' a change made at any earlier point is caught.
        AssertSnapshot(con, tx, origin, originSheet, 14, expectedSource)
        If boundary <> CaptureEffectiveCountBoundaryWitness(con, tx) Then
            Throw New DBConcurrencyException(
                "تغير شاهد العد أو الفترة بعد تخطيط التصحيح؛ تراجعت العملية كاملة.")
        End If
        Return expectedRowBindings
    End Function

End Class
