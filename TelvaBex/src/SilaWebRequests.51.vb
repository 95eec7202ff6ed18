' Shared helpers that write and check the manufacturing parts of a web request against the
' database. BuildManufacturingDraft turns parsed output and raw lines into a draft document inside
' the caller's transaction and stores each saved row id in its line's IdNumber.
' ManufacturingDemandLinks and ManufacturingSerials read those ids, so they need to run after it.
' ManufacturingDraftTarget and ManufacturingLinkedReceipts answer questions about an existing
' document on the same connection and transaction. ManufacturingArrivalHeld, ReviewHas and
' ReleaseManufacturingWaiters open their own connections to look at stored request results, and
' recheck manufacturing requests held for an expense when a matching receipt arrives.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Outputs are created first because raws and parts refer to outputs by LineId and need their
    ''' saved IdNumber. Raws are inserted before parts because each contribution takes its raw row's
    ''' IdNumber. rate divides the currency amounts, so it must be non-zero. An unmatched LineId
    ''' makes First throw, which ends the draft with an exception.
    ''' </summary>
    Private Shared Sub BuildManufacturingDraft(c As SqlConnection, tx As SqlTransaction,
                                               fatoraId As Long, sheetId As Long,
                                               outputs As List(Of ManufacturingLine),
                                               raws As List(Of ManufacturingLine),
                                               parts As List(Of Tuple(Of String, String, Decimal)),
                                               expenses As List(Of VelratoInvoiceExpenseLine),
                                               mode As Integer, relative As Boolean, rawStore As Integer,
                                               costCenter As Integer, currencyId As Integer, rate As Decimal)
        Dim batchOutputs As New List(Of SilaManufacturingBatchOutput)
        For Each output As ManufacturingLine In outputs
            ' Every output gets the same relative flag, so value allocation is chosen for the
            ' whole batch rather than per line.
            batchOutputs.Add(New SilaManufacturingBatchOutput With {
                .ItemID = output.ItemId,
                .ItemName = output.ItemName,
                .UnitID = output.UnitId,
                .UnitFactor = output.Factor,
                .Quantity = output.Quantity,
                .StoreID = output.StoreId,
                .SlahiaDate = output.Expiry,
                .SortOrder = output.Sort,
                .OverheadPercent = output.OverheadPercent,
                .ManualOverheadAmount = output.OverheadAmount,
                .EstimatedUnitPrice = output.EstimatedPrice,
                .UseRelativeValueAllocation = relative})
        Next

        ' Sorting by OutputLineID fixes the order used below, where saved outputs are paired with
        ' the input list by position.
        Dim savedOutputs = VelratoManufacturingWebPosting.CreateDraft(c, tx, fatoraId, sheetId, batchOutputs, CType(mode, SilaInvoiceExpenseAllocationMode), rawStore, False).Outputs.OrderBy(Function(o) o.OutputLineID).ToList()
        ' A count mismatch would pair lines wrongly, so the method throws instead.
        If savedOutputs.Count <> outputs.Count Then Throw New InvalidOperationException("WEB_MANUFACTURING_OUTPUTS")
        For i As Integer = 0 To outputs.Count - 1 : outputs(i).IdNumber = savedOutputs(i).OutputLineID : Next
        ' Runs after the outputs exist, in the same transaction, and is skipped for an empty list.
        If expenses.Count > 0 Then VelratoInvoiceExpenseService.SaveLines(c, tx, fatoraId, sheetId, expenses, Nothing, Nothing)

        For Each raw As ManufacturingLine In raws
            ' Quantity in base units, rounded half away from zero to 3 places; 2 units with factor
            ' 12 give 24.
            Dim baseQuantity = Decimal.Round(raw.Quantity * raw.Factor, 3, MidpointRounding.AwayFromZero)
            ' Reads the item's largest positive unit factor, which is used to express the base
            ' quantity in that unit. ISNULL gives 1 when the item has no such unit.
            Dim units = Convert.ToDecimal(VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL(MAX(UnitKmia),1) FROM dbo.TblUnity WHERE ItemID=@i AND UnitKmia>0", "@i", raw.ItemId), CultureInfo.InvariantCulture)
            ' Keeps the MaxUnitKmia divisor positive.
            If units <= 0D Then units = 1D
            ' Take Quantity 2, Factor 12, Cost 1.5, rate 2 and a largest unit of 24. This gives
            ' Kmia 24, Sar 18, CurrSar 9, Sum 18, InventoryCostTotal 36 and MaxUnitKmia 1. Cost is
            ' per base unit, Sar is per entered unit, and the Curr amounts are divided by rate. An
            ' empty OutputRef links the raw to no output (0); otherwise the referenced output's
            ' saved IdNumber is passed.
            VelratoManufacturingWebPosting.InsertRaw(c, tx, fatoraId, sheetId, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                {"ItemID", raw.ItemId}, {"ItemName", raw.ItemName}, {"UnitID", raw.UnitId},
                {"UnitKmia", raw.Factor}, {"FatoraKmia", raw.Quantity}, {"Kmia", baseQuantity}, {"KmiaPay", baseQuantity},
                {"StoreID", raw.StoreId}, {"TreeCostID", costCenter}, {"CurrID", currencyId}, {"CurrSarf", rate},
                {"Sar", Decimal.Round(raw.Cost * raw.Factor, 6, MidpointRounding.AwayFromZero)}, {"CurrSar", Decimal.Round((raw.Cost * raw.Factor) / rate, 6, MidpointRounding.AwayFromZero)},
                {"Sum", Decimal.Round((raw.Cost * baseQuantity) / rate, 3, MidpointRounding.AwayFromZero)}, {"ItemCost", raw.Cost}, {"CostBeforeExpenses", raw.Cost}, {"InventoryCostTotal", Decimal.Round(raw.Cost * baseQuantity, 3, MidpointRounding.AwayFromZero)},
                {"MaxUnitKmia", Decimal.Round(baseQuantity / units, 3, MidpointRounding.AwayFromZero)}, {"SlahiaDate", If(raw.Expiry.HasValue, CType(raw.Expiry.Value.Date, Object), DBNull.Value)}, {"Note", raw.Note}},
                If(raw.OutputRef = "", 0L, outputs.First(Function(o) o.LineId = raw.OutputRef).IdNumber),
                VelratoManufacturingWebPosting.DocumentSnapshot(c, tx, fatoraId, sheetId))
            ' The new row's id is taken as the largest IDNumber among the document's
            ' non-production rows. This relies on each insert getting a higher id than the rows
            ' before it.
            raw.IdNumber = Convert.ToInt64(VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL(MAX(IDNumber),0) FROM dbo.TblFatoraHaraka WHERE FatoraID=@f AND DocumentType=@s AND ISNULL(IsEntajRow,0)<>1", "@f", fatoraId, "@s", sheetId), CultureInfo.InvariantCulture)
        Next

        If parts.Count > 0 Then
            ' Loads the contributions already saved with the draft so that SaveContributions
            ' receives them together with the manual ones added here.
            Dim contributions = VelratoManufacturingWebPosting.Load(c, tx, fatoraId, sheetId).Contributions.ToList()
            For Each part In parts
                ' Each part names an output (Item1), a raw (Item2) and a base quantity (Item3). An
                ' unmatched reference makes First throw and abort the transaction.
                Dim raw = raws.First(Function(r) r.LineId = part.Item2)
                ' Planned and actual base quantities both take the posted amount, and IsManual
                ' marks the row as supplied by the request.
                contributions.Add(New VelratoManufacturingBatchContribution With {
                    .OutputLineID = outputs.First(Function(o) o.LineId = part.Item1).IdNumber,
                    .RawLineID = raw.IdNumber,
                    .RawItemID = raw.ItemId,
                    .RawUnitID = raw.UnitId,
                    .RawUnitFactor = raw.Factor,
                    .RawStoreID = raw.StoreId,
                    .SlahiaDate = If(raw.Expiry.HasValue, CType(raw.Expiry.Value.Date, Date?), Nothing),
                    .PlannedBaseQuantity = part.Item3,
                    .ActualBaseQuantity = part.Item3,
                    .IsManual = True})
            Next
            ' The snapshot is taken only after every raw row has been inserted.
            VelratoManufacturingWebPosting.SaveContributions(c, tx, fatoraId, sheetId, contributions,
                                                          VelratoManufacturingWebPosting.DocumentSnapshot(c, tx, fatoraId, sheetId))
        End If
    End Sub

    ''' <summary>
    ''' Checks each entry of the demand_links array, resolves it to a source movement row, and
    ''' writes one link per distinct source and output pair. Outputs must already carry their saved
    ''' IdNumber. An entry whose source cannot be found does not fail the request: its
    ''' output_line_id is added to missing once and the entry is skipped.
    ''' </summary>
    Private Shared Sub ManufacturingDemandLinks(c As SqlConnection, tx As SqlTransaction, body As JObject, device As String,
                                                fatoraId As Long, sheetId As Long,
                                                outputs As List(Of ManufacturingLine),
                                                missing As List(Of String))
        ' legs starts at -1 so the first entry's prefix is demand_links[0]. grouped sums
        ' quantities by source sheet, source document, movement and output.
        Dim grouped As New Dictionary(Of String, Decimal)(StringComparer.Ordinal), legs = -1
        For Each leg As JToken In ManufacturingArray(body, "demand_links")
            legs += 1
            Dim prefix = "demand_links[" & legs.ToString(CultureInfo.InvariantCulture) & "]."
            Dim row = TryCast(leg, JObject)
            If row Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "demand_links")
            Allow(row, prefix, ManufacturingDemandFields)
            Dim outputRef = Text(row, "output_line_id", 40, prefix & "output_line_id")
            Dim output = outputs.FirstOrDefault(Function(o) o.LineId = outputRef)
            If output Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", prefix & "output_line_id")
            Dim quantity = Amount(row, "quantity", prefix & "quantity", True)
            If quantity <= 0D Then Throw New SilaWebRejection("WEB_QUANTITY_REQUIRED", prefix & "quantity")
            Dim sourceSheet = 0L, sourceDoc = 0L
            If Present(row, "source_ref") Then
                Dim sourceRef = Text(row, "source_ref", 40, prefix & "source_ref")
                ' source_ref must be digits, a hyphen and two or three digits, ending with this
                ' device's code. For device 07, 12345-07 passes, while 12345-7 and 12345-08 are
                ' rejected.
                If Not Regex.IsMatch(sourceRef, "^[0-9]{1,30}-[0-9]{2,3}$") OrElse Not sourceRef.EndsWith("-" & device, StringComparison.Ordinal) Then
                    Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", prefix & "source_ref")
                End If
                ' Finds a desktop request from the same device with that reference, of one of the
                ' listed kinds, that already produced a document. A done request is preferred,
                ' then the most recently received one.
                Dim linked = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) ISNULL(SheetID,0) SheetID,ISNULL(DocumentID,0) DocumentID FROM sila_web.Request WHERE Origin='desktop' AND OfflineDevice=@d AND OfflineRef=@r AND State IN('done','awaiting_approval') AND ISNULL(DocumentID,0)>0 AND Kind IN('sale.invoice','sale.return','purchase.invoice','purchase.return','sale.quotation','sale.supplyorder','purchase.quotation','purchase.order','stock.transfer','stock.issue','stock.receipt','stock.opening','manufacturing.create') ORDER BY CASE WHEN State='done' THEN 0 ELSE 1 END,ReceivedUtc DESC", "@d", device, "@r", sourceRef)
                ' With no match both ids stay 0, so the entry ends up in missing.
                If linked.Rows.Count = 1 Then
                    sourceSheet = CLng(NumberOf(linked.Rows(0), "SheetID"))
                    sourceDoc = CLng(NumberOf(linked.Rows(0), "DocumentID"))
                End If
            Else
                sourceSheet = Id(row, "source_sheet_id", prefix & "source_sheet_id", True)
                sourceDoc = Id(row, "source_id", prefix & "source_id", True)
            End If
            Dim rawLine = 0L
            If sourceDoc > 0L AndAlso sourceSheet > 0L Then
                Dim lineId = Id(row, "source_line_id", prefix & "source_line_id", False)
                Dim itemId = Id(row, "source_item_id", prefix & "source_item_id", False)
                ' At least one of line id and item id is required. A 0 in the query matches any
                ' value, so with only the item id the lowest-numbered movement of that item is
                ' used.
                If lineId <= 0 AndAlso itemId <= 0 Then Throw New SilaWebRejection("WEB_ID_REQUIRED", prefix & "source_line_id")
                Dim value = VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) h.IDNumber FROM dbo.TblFatoraHaraka h JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType WHERE h.FatoraID=@f AND h.DocumentType=@s AND ISNULL(f.Del,0)=0 AND (@l=0 OR h.IDNumber=@l) AND (@i=0 OR h.ItemID=@i) ORDER BY h.IDNumber", "@f", sourceDoc, "@s", sourceSheet, "@l", lineId, "@i", itemId)
                ' A deleted source document or an unmatched line leaves rawLine at 0.
                If value IsNot Nothing AndAlso Not IsDBNull(value) Then rawLine = Convert.ToInt64(value, CultureInfo.InvariantCulture)
            End If
            If rawLine <= 0L Then
                If Not missing.Contains(outputRef) Then missing.Add(outputRef)
                Continue For
            End If
            ' Entries with the same source movement and output share a key, so quantities 2 and 3
            ' posted for one pair become a single link of 5.
            Dim key = String.Join("|", sourceSheet.ToString(CultureInfo.InvariantCulture), sourceDoc.ToString(CultureInfo.InvariantCulture), rawLine.ToString(CultureInfo.InvariantCulture), output.IdNumber.ToString(CultureInfo.InvariantCulture))
            ' TryGetValue leaves current at 0 for a new key.
            Dim current As Decimal = Nothing : grouped.TryGetValue(key, current) : grouped(key) = current + quantity
        Next
        If grouped.Count = 0 Then Exit Sub
        ' All inserts happen inside the batch writer scope opened on the same transaction, which
        ' is released at End Using.
        Using SilaManufacturingBatchService.EnterBatchWriter(c, tx)
            For Each item In grouped
                ' Splits the key back into its four numbers, in the order they were joined.
                Dim parts = item.Key.Split("|"c).Select(Function(v) Long.Parse(v, CultureInfo.InvariantCulture)).ToArray()
                VelratoStoreRepository.Exec(c, tx, "INSERT dbo.TblManufacturingDemandLink(FatoraID,DocumentType,SourceDocumentType,SourceFatoraID,SourceMovementID,OutputLineID,Quantity,IsCommitted,Del) VALUES(@f,@s,@ss,@sf,@sm,@o,@q,0,0)",
                                         "@f", fatoraId, "@s", sheetId, "@ss", parts(0), "@sf", parts(1), "@sm", parts(2), "@o", parts(3), "@q", item.Value)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Writes one serial row for each serial of every saved line. Outputs count as received (in 1,
    ''' out 0) and raws as issued (in 0, out 1). Lines without serials, or with no IdNumber above 0,
    ''' are skipped, so this must run after the draft is built.
    ''' </summary>
    Private Shared Sub ManufacturingSerials(c As SqlConnection, tx As SqlTransaction, fatoraId As Long, sheetId As Long,
                                            outputs As List(Of ManufacturingLine), raws As List(Of ManufacturingLine))
        For Each row In outputs.Concat(raws)
            If row.Serials Is Nothing OrElse row.IdNumber <= 0L Then Continue For
            ' Whether the line is in outputs, not a field of the line itself, decides the
            ' direction.
            Dim increase = outputs.Contains(row)
            For Each serial In row.Serials
                VelratoStoreRepository.Exec(c, tx, "INSERT dbo.TblSerialNumber(ItemIDNumber,SerialItemID,DocumentType,FatoraID,SerialNumber,SerialKmiaShra,SerialKmiaPay) VALUES(@n,@i,@s,@f,@v,@in,@out)",
                                         "@n", row.IdNumber, "@i", row.ItemId, "@s", sheetId, "@f", fatoraId, "@v", serial, "@in", If(increase, 1D, 0D), "@out", If(increase, 0D, 1D))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Counts receipts linked to the document as their expense invoice, excluding deleted ones and
    ''' those still waiting.
    ''' </summary>
    Private Shared Function ManufacturingLinkedReceipts(c As SqlConnection, tx As SqlTransaction,
                                                        fatoraId As Long, sheetId As Long) As Integer
        Return CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblEsal WHERE FatoraMasrofID=@f AND FatoraType=@s AND ISNULL(Del,0)<>1 AND ISNULL(DocumentWait,0)=0", "@f", fatoraId, "@s", sheetId)
    End Function

    ''' <summary>
    ''' The count query runs only when both ids are positive. The result is True only when exactly
    ''' one non-deleted document with that id exists on a sheet whose DocumentType is 14.
    ''' </summary>
    Private Shared Function ManufacturingDraftTarget(c As SqlConnection, tx As SqlTransaction,
                                                     docSheet As Long,
                                                     docId As Long) As Boolean
        Return docSheet > 0L AndAlso docId > 0L AndAlso
               CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblSheet s JOIN dbo.TblFatora f ON f.DocumentType=s.SheetID WHERE s.SheetID=@s AND s.DocumentType=14 AND f.FatoraID=@f AND ISNULL(f.Del,0)=0", "@s", docSheet, "@f", docId) = 1
    End Function

    ''' <summary>
    ''' Uses a separate connection outside any transaction and reports whether the request's stored
    ''' result lists either the expense-wait or the demand-link review code.
    ''' </summary>
    Private Shared Function ManufacturingArrivalHeld(connectionString As String, requestId As Guid) As Boolean
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' A missing request or a NULL result reaches ReviewHas as an empty string, which gives
            ' False.
            Dim result = Convert.ToString(VelratoStoreRepository.Scalar(cn, Nothing, "EXEC sys.sp_executesql N'SELECT CONVERT(nvarchar(max),ResultJson) FROM sila_web.Request WHERE RequestID=@id',N'@id uniqueidentifier',@id=@id",
                                                                     "@id", requestId), CultureInfo.InvariantCulture)
            Return ReviewHas(result, DesktopWaitsExpenseCode) OrElse ReviewHas(result, DesktopDemandLinkCode)
        End Using
    End Function

    ''' <summary>
    ''' The ordinal substring check avoids parsing when the code cannot be present. A hit then
    ''' counts only if an item of the review array has exactly that code, so the code appearing
    ''' elsewhere in the JSON does not count. Malformed JSON gives False.
    ''' </summary>
    Private Shared Function ReviewHas(json As String, code As String) As Boolean
        If String.IsNullOrWhiteSpace(json) OrElse json.IndexOf(code, StringComparison.Ordinal) < 0 Then Return False
        Try
            Dim review = TryCast(JObject.Parse(json)("review"), JArray)
            Return review IsNot Nothing AndAlso review.OfType(Of JObject)().Any(Function(item) CStr(item("code")) = code)
        Catch ex As JsonException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Acts only on a desktop payment or collection receipt with an OfflineDevice whose payload
    ''' names an expense invoice. It finds desktop manufacturing requests awaiting approval whose
    ''' document is that receipt's expense invoice and whose result mentions
    ''' WEB_DESKTOP_WAITS_EXPENSE, then rechecks each one.
    ''' </summary>
    Private Shared Sub ReleaseManufacturingWaiters(connectionString As String, row As DataRow,
                                                   requestId As Guid, outcome As Outcome)
        Try
            If outcome Is Nothing OrElse Not IsDesktopRow(row) OrElse
               Not row.Table.Columns.Contains("OfflineDevice") OrElse IsDBNull(row("OfflineDevice")) Then Exit Sub
            Dim kind = Convert.ToString(row("Kind"), CultureInfo.InvariantCulture)
            Dim holders As New List(Of Guid)
            If kind = "receipt.payment" OrElse kind = "receipt.collection" Then
                Dim payload = Parse(Convert.ToString(row("Payload"), CultureInfo.InvariantCulture))
                If payload Is Nothing OrElse (Not Present(payload, "expense_invoice_ref") AndAlso Not Present(payload, "expense_invoice_id")) Then Exit Sub
                Using cn As New SqlConnection(connectionString)
                    cn.Open()
                    ' The query runs only when sila_web.Request has a ResultJson column. Because
                    ' the SELECT is passed through sp_executesql, it is compiled only in that
                    ' case. The receipt is matched by the outcome's DocumentID and SheetID.
                    Dim receipts = VelratoStoreRepository.Table(cn, Nothing, "IF COL_LENGTH(N'sila_web.Request',N'ResultJson') IS NOT NULL EXEC sys.sp_executesql N'SELECT r.RequestID FROM sila_web.Request r JOIN dbo.TblEsal e ON e.FatoraMasrofID=r.DocumentID AND e.FatoraType=r.SheetID WHERE e.EsalID=@e AND e.DocumentType=@s AND r.Kind=''manufacturing.create'' AND r.State=''awaiting_approval'' AND r.Origin=''desktop'' AND r.ResultJson LIKE ''%WEB_DESKTOP_WAITS_EXPENSE%''',N'@e bigint,@s bigint',@e=@e,@s=@s",
                                                             "@e", outcome.DocumentID, "@s", outcome.SheetID)
                    holders.AddRange(receipts.Rows.Cast(Of DataRow)().Select(Function(r) CType(r("RequestID"), Guid)))
                End Using
            Else
                Exit Sub
            End If
            For Each holder In holders
                RecheckManufacturingExpense(connectionString, holder)
            Next
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("SILA_DESKTOP_MANUFACTURING_WAITERS_SKIPPED " & ex.GetType().Name)
        End Try
    End Sub

End Class
