' Handles web-submitted order and CRM commands inside a connection and transaction supplied by the
' caller. The pricing and produce commands validate a JSON body and check the document's kind,
' state and permissions. They turn each "lines" entry into a dictionary keyed by line id, pass it
' to a pricing or document-creation service, and return an Outcome. The workflow hooks wrap
' invoice commands. The before-hook can refuse a command, or cut an approve short by holding a
' purchase variance. The after-hook resyncs links, records accepted variances and clears the
' awaiting flag. Every refusal is a SilaWebRejection carrying a code and the JSON path at fault.
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

#Region "Orders - scope-2 commands"

    ''' <summary>
    ''' Prices the lines of an existing order. It collects line id to price, hands the map to the
    ''' pricing service, turns that service's refusals into rejections and returns a posted Outcome
    ''' with the service's counters. The document is loaded and its kind checked before the pricing
    ''' permission is demanded, so a non-order document reports WEB_NOT_AN_ORDER even to a user
    ''' without that permission.
    ''' </summary>
    Private Shared Function OrderPriceCommand(c As SqlClient.SqlConnection,
      tx As SqlClient.SqlTransaction, user As WebUser, body As JObject) As Outcome
        ' The empty path prefix means field names are checked at the top level of the body against
        ' OrderPriceFields.
        Allow(body, "", OrderPriceFields)
        Dim target As DocTarget = LoadOrderDocument(c, tx, user, body, 0)
        If target.Kind <> 17 Then
            Throw New SilaWebRejection("WEB_NOT_AN_ORDER", "document_id")
        End If
        Demand(user, "sales.order.price", "kind")
        Dim lines As JArray = TryCast(body("lines"), JArray)
        ' A missing, non-array or empty "lines" value is rejected the same way as one with more
        ' than 500 entries.
        If lines Is Nothing OrElse lines.Count = 0 OrElse lines.Count > 500 Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "lines")
        End If
        Dim priceByLine As New Dictionary(Of Long, Decimal)
        For i = 0 To lines.Count - 1
            Dim entry As JObject = TryCast(lines(i), JObject)
            ' Builds paths such as "lines[2]" as rejection locations; the invariant culture keeps
            ' the index digits culture-neutral.
            Dim at As String = "lines[" & i.ToString(Globalization.CultureInfo.InvariantCulture) & "]"
            If entry Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", at)
            Dim lineID As Long = Id(entry, "line_id", at & ".line_id", True)
            Dim price As Decimal = Amount(entry, "price", at & ".price", True)
            If price <= 0D Then Throw New SilaWebRejection("WEB_PRICE_REQUIRED", at & ".price")
            If priceByLine.ContainsKey(lineID) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", at & ".line_id")
            priceByLine(lineID) = price
        Next
        ' The user.Can callback lets the pricing service check further permission keys itself; a
        ' shortfall comes back as NeedsPermission instead of throwing.
        Dim result As VelratoOrderPricingResult = VelratoOrderPricingService.PriceOrder(
          c, tx, target.SheetID, target.DocumentID, priceByLine, user.UserNo,
          Function(key) user.Can(key))
        ' NeedsPermission is tested before Done, so a permission shortfall is reported as such
        ' even though Done is also false. A null service message becomes an empty inner-exception
        ' message.
        If result.NeedsPermission Then
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "kind", New InvalidOperationException(If(result.Message, "")))
        End If
        If Not result.Done Then
            Throw New SilaWebRejection("WEB_ORDER_PRICE_REFUSED", "lines", New InvalidOperationException(If(result.Message, "")))
        End If
        ' Falls back to the numeric id when the document has no number; document 1042 without a
        ' number gives "1042".
        Dim reference As String = If(target.DocumentNo <> "", target.DocumentNo, target.DocumentID.ToString(Globalization.CultureInfo.InvariantCulture))
        Return New Outcome() With {.SheetID = target.SheetID,
          .DocumentID = target.DocumentID, .DocumentNo = target.DocumentNo,
          .Posted = True, .State = "done", .ResultCode = "priced",
          .ResultJson = New JObject(
            New JProperty("priced_lines", result.PricedLines),
            New JProperty("revalued_receipt_lines", result.RevaluedReceiptLines),
            New JProperty("rebuilt_journals", result.RebuiltJournals),
            New JProperty("pending_adjustments", result.PendingAdjustments),
            New JProperty("restamped_permit_lines", result.RestampedPermitLines)).ToString(Newtonsoft.Json.Formatting.None),
          .HistoryText = "تسعير أمر البيع",
          .HistoryWasf = "تسعير أمر البيع رقم: [ " & reference & " ] من سيلا ويب"}
    End Function

    ''' <summary>
    ''' Creates a production document (kind code 16) from a confirmed order, quantity by quantity.
    ''' The checks run in a fixed order: global work-order switch, estelam_type, document kind,
    ''' per-sheet workflow, order state, permissions, lines, and target book. Only after all of them
    ''' pass does the factory create the document. The origin is recorded afterwards when a request
    ''' row is supplied.
    ''' </summary>
    Private Shared Function OrderProduceCommand(c As SqlClient.SqlConnection,
      tx As SqlClient.SqlTransaction, user As WebUser, body As JObject,
      request As DataRow) As Outcome
        Allow(body, "", OrderProduceFields)
        If Not VelratoOrderWorkflowSettings.WorkOrdersActive(c, tx) Then
            Throw New SilaWebRejection("WORK_ORDERS_INACTIVE", "kind")
        End If
        Dim estelamType As Integer = Id(body, "estelam_type", "estelam_type", False)
        ' Values above 1 are refused, so the cast to Byte? further down stays in range for
        ' anything that passes.
        If estelamType > 1 Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "estelam_type")
        End If
        Dim target As DocTarget = LoadOrderDocument(c, tx, user, body, 4)
        If target.Kind <> 17 Then
            Throw New SilaWebRejection("WEB_NOT_AN_ORDER", "document_id")
        End If
        If Not VelratoOrderWorkflowSettings.IsActiveFor(c, tx, target.SheetID) Then
            Throw New SilaWebRejection("WEB_ORDER_WORKFLOW_OFF", "document_id")
        End If
        Dim state As Integer =
          Convert.ToInt32(NumberOf(target.Header, "OrderState"))
        ' The waiting flag is tested first, so a pending order reports WEB_ORDER_PENDING whatever
        ' its state. After that, states 2 and 3 get their own codes, and any state other than 1 is
        ' reported as not confirmed.
        If target.Waiting Then Throw New SilaWebRejection("WEB_ORDER_PENDING", "document_id")
        If state = 2 Then Throw New SilaWebRejection("WEB_ORDER_CLOSED", "document_id")
        If state = 3 Then Throw New SilaWebRejection("WEB_ORDER_CANCELLED", "document_id")
        If state <> 1 Then Throw New SilaWebRejection("WEB_ORDER_NOT_CONFIRMED", "document_id")

        Dim produceKindCode As Integer = 16
        Dim createKey As String = SilaPermissionCatalog.DocumentPermissionKey(produceKindCode, "create")
        ' An empty create key is treated as a denial, not skipped, unlike the optional fromorder
        ' key below.
        If createKey = "" Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "kind")
        Demand(user, createKey, "kind")
        Dim fromOrderKey As String = SilaOrderWorkflowHost.PermissionKey(produceKindCode, "fromorder")
        If fromOrderKey <> "" Then Demand(user, fromOrderKey, "kind")

        Dim lines As JArray = TryCast(body("lines"), JArray)
        If lines Is Nothing OrElse lines.Count = 0 OrElse lines.Count > 500 Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "lines")
        End If
        Dim progress As List(Of VelratoOrderLineProgress) =
          SilaOrderFulfilmentService.LineProgress(c, tx, target.SheetID, target.DocumentID)
        ' ToDictionary throws if the progress list holds two entries with the same LineID.
        Dim byLine As Dictionary(Of Long, VelratoOrderLineProgress) =
          progress.ToDictionary(Function(progressLine) progressLine.LineID)
        Dim overdeliverKey As String = SilaOrderWorkflowHost.PermissionKey(
          17, "overdeliver")
        Dim produceOverdeliverKey As String = SilaOrderWorkflowHost.PermissionKey(
          produceKindCode, "overdeliver")
        ' Over-production is allowed if the user holds either the order kind's overdeliver key or
        ' the produce kind's; an empty key never grants it.
        Dim canOverProduce As Boolean = (overdeliverKey <> "" AndAlso user.Can(overdeliverKey)) _
          OrElse (produceOverdeliverKey <> "" AndAlso user.Can(produceOverdeliverKey))

        Dim quantities As New Dictionary(Of Long, Decimal)
        For i = 0 To lines.Count - 1
            Dim entry As JObject = TryCast(lines(i), JObject)
            Dim at As String = "lines[" & i.ToString(Globalization.CultureInfo.InvariantCulture) & "]"
            If entry Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", at)
            Dim lineID As Long = Id(entry, "line_id", at & ".line_id", True)
            Dim qty As Decimal = Amount(entry, "qty", at & ".qty", True)
            If qty <= 0D Then Throw New SilaWebRejection("WEB_QUANTITY_REQUIRED", at & ".qty")
            If quantities.ContainsKey(lineID) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", at & ".line_id")
            Dim item As VelratoOrderLineProgress = Nothing
            ' A line that is absent from the order's progress, has an ItemType other than 3, or is
            ' not ProductionCapped gets the same not-found code, so the client cannot tell these
            ' cases apart.
            If Not byLine.TryGetValue(lineID, item) OrElse item.ItemType <> 3 _
              OrElse Not item.ProductionCapped Then
                Throw New SilaWebRejection("WEB_LINE_NOT_FOUND", at & ".line_id")
            End If
            ' RemainingToProduce is converted into the line's own unit so it compares directly
            ' with the client's qty.
            Dim remainingInLine As Decimal = item.InLineUnit(item.RemainingToProduce)
            ' A line with nothing left is refused even for users allowed to over-produce.
            If remainingInLine <= 0D Then
                Throw New SilaWebRejection("WEB_ORDER_NOTHING_REMAINING", at & ".line_id")
            End If
            If qty > remainingInLine AndAlso Not canOverProduce Then
                Throw New SilaWebRejection("WEB_ORDER_PRODUCE_OVER_REMAINING", at & ".qty")
            End If
            ' Converts the client's quantity into base units rounded to three decimals: qty 2.5
            ' with factor 12 stores 30.000. A zero or negative factor counts as 1, so qty 2.5
            ' stays 2.5.
            Dim unitFactor As Decimal = If(item.UnitFactor <= 0D, 1D, item.UnitFactor)
            quantities(lineID) = Decimal.Round(qty * unitFactor, 3)
        Next

        Dim settings As SilaOrderWorkflowSettingsSnapshot = VelratoOrderWorkflowSettings.Read(c, tx)
        ' Candidate books for the produce kind, minus any sheet sealed for this user.
        Dim targets As List(Of VelratoOrderTargetBook) =
          VelratoOrderDocumentFactory.TargetBooks(c, tx, produceKindCode, 0L, Nothing, "").
            Where(Function(t) Not OrderSheetSealedForUser(c, tx, user, t.SheetID)).ToList()
        ' A configured production sheet narrows the candidates to that one sheet. If it was sealed
        ' or is not a candidate, the command is rejected instead of falling back to another book.
        If settings.ProductionSheet > 0 Then
            targets = targets.Where(Function(t) t.SheetID = settings.ProductionSheet).ToList()
            If targets.Count = 0 Then Throw New SilaWebRejection("WEB_ORDER_PRODUCTION_BOOK_UNAVAILABLE", "target_sheet_id")
        End If

        ' An explicit target must be among the remaining candidates. Without one, a single
        ' candidate is chosen automatically; none or several are rejected. For example, two open
        ' books and no target_sheet_id gives WEB_SHEET_REQUIRED.
        Dim requestedTarget As Integer = Id(body, "target_sheet_id", "target_sheet_id", False)
        Dim targetBook As VelratoOrderTargetBook
        If requestedTarget > 0 Then
            targetBook = targets.FirstOrDefault(Function(t) t.SheetID = requestedTarget)
            If targetBook Is Nothing Then Throw New SilaWebRejection("WEB_SHEET_NOT_ALLOWED", "target_sheet_id")
        Else
            If targets.Count = 0 Then Throw New SilaWebRejection("WEB_ORDER_NO_TARGET_BOOK", "target_sheet_id")
            If targets.Count > 1 Then Throw New SilaWebRejection("WEB_SHEET_REQUIRED", "target_sheet_id")
            targetBook = targets(0)
        End If

        ' The order is the source and the link kind is Produce. LineQuantities carries base-unit
        ' quantities keyed by order line id.
        Dim result As VelratoOrderCreateResult = VelratoOrderDocumentFactory.CreateFromSource(
          c, tx, New VelratoOrderCreateRequest() With {
            .SourceDocType = target.SheetID, .SourceFatoraID = target.DocumentID,
            .Kind = SilaDocumentLinkKind.Produce, .TargetSheetID = targetBook.SheetID,
            .EstelamType = CType(estelamType, Byte?), .LineQuantities = quantities},
          user.UserNo, Function(key) user.Can(key))
        If Not result.Created Then
            Throw New SilaWebRejection("WEB_ORDER_CREATE_REFUSED", "lines", New InvalidOperationException(If(result.Message, "")))
        End If
        ' NoSideEffects is true, so OrderWorkflowAfterCommand returns early for this outcome;
        ' Posted is false because the new document is only created.
        Dim outcome As New Outcome() With {.SheetID = result.TargetSheetID,
          .DocumentID = result.TargetFatoraID, .DocumentNo = result.DocumentNo,
          .Posted = False, .NoSideEffects = True, .Family = LockFamilyInvoice, .ResultCode = "created",
          .ResultJson = New JObject(
            New JProperty("source_sheet_id", target.SheetID),
            New JProperty("source_document_id", target.DocumentID),
            New JProperty("target_sheet_id", result.TargetSheetID),
            New JProperty("target_document_id", result.TargetFatoraID),
            New JProperty("document_no", result.DocumentNo),
            New JProperty("line_count", result.LineCount),
            New JProperty("estelam_type", estelamType)).ToString(Newtonsoft.Json.Formatting.None)}
        ' The origin is recorded only when a request row is given; its RequestID column must hold
        ' a Guid for the cast to succeed.
        If request IsNot Nothing Then RecordOrigin(c, tx, "order.produce", outcome, user.UserNo, CType(request("RequestID"), Guid))
        Return outcome
    End Function

#End Region

#Region "Orders - scope-3 workflow gating"

    ' True only when sheetId is a sheet whose book type the key can reach for
    ' the given kind - the scope test Sheet() walks, minus the throw.
    Private Shared Function SheetAllowed(c As SqlClient.SqlConnection,
      tx As SqlClient.SqlTransaction, user As WebUser, sheetId As Long, kind As Integer) As Boolean
        ' Ids outside 1 to Integer.MaxValue return False before CInt could overflow.
        If sheetId <= 0 OrElse sheetId > Integer.MaxValue Then Return False
        Try
            ' Sheet is called only for its rejection; any other exception type still propagates to
            ' the caller.
            Sheet(c, tx, user, CInt(sheetId), kind)
            Return True
        Catch ex As SilaWebRejection
            Return False
        End Try
    End Function

    ' Resolves an invoice command's target into the workflow document key;
    ' Nothing when the body names no valid document or the workflow is off for
    ' its sheet. Deliberately non-throwing.
    Private Shared Function WorkflowDocumentOf(c As SqlClient.SqlConnection,
      tx As SqlClient.SqlTransaction, body As JObject) As SilaDocumentKey?
        Dim sheet As Integer
        Dim document As Integer
        Try
            sheet = Id(body, "sheet_id", "sheet_id", False)
            document = Id(body, "document_id", "document_id", False)
        Catch ex As SilaWebRejection
            Return Nothing
        End Try
        ' Both ids are optional in the body; a missing or non-positive one yields Nothing, not a
        ' rejection.
        If sheet <= 0 OrElse document <= 0 Then Return Nothing
        ' The link schema is checked before the workflow settings are read for the sheet.
        If Not SilaDocumentLinkService.SchemaReady(c, tx) Then Return Nothing
        If Not VelratoOrderWorkflowSettings.IsActiveFor(c, tx, sheet) Then Return Nothing
        Return New SilaDocumentKey(sheet, document)
    End Function

    ' Pre-command hook: runs the purchase-variance gate for an approve so a
    ' variance decision is answered before anything mutates, and refuses
    ' update/delete/cancel on a workflow document that has linked documents.
    Private Shared Function OrderWorkflowBeforeCommand(c As SqlClient.SqlConnection,
      tx As SqlClient.SqlTransaction, user As WebUser, kind As String,
      body As JObject) As Outcome
        ' An approve is handled entirely by the variance gate, so the linked-document checks below
        ' never apply to approves.
        If kind = "invoice.approve" Then
            Return OrderWorkflowVarianceGate(c, tx, user, body)
        End If
        Dim family As Boolean = kind = "invoice.update" _
          OrElse kind = "invoice.delete" _
          OrElse kind = "invoice.cancel"
        If Not family Then Return Nothing
        Dim doc As SilaDocumentKey? = WorkflowDocumentOf(c, tx, body)
        If Not doc.HasValue Then Return Nothing
        ' A document that is the source of any link, such as an order with a produce document,
        ' cannot be updated, deleted or cancelled.
        If SilaDocumentLinkService.LinksOfSource(c, tx, doc.Value.DocType, doc.Value.FatoraID, False).Count > 0 Then
            Throw New SilaWebRejection("WEB_ORDER_HAS_LINKED_DOCUMENTS", "document_id")
        End If
        If kind = "invoice.update" Then
            ' An update to a document that is itself a link target must carry an entry intent in
            ' the body; otherwise it is rejected before any line changes.
            If Not ReadInvoiceEntryIntent(body).HasValue _
              AndAlso SilaDocumentLinkService.LinksOfTarget(c, tx, doc.Value.DocType, doc.Value.FatoraID, False).Count > 0 Then
                Throw New SilaWebRejection("WEB_ORDER_LINKS_NEED_LINE_IDENTITY", "lines")
            End If
        End If
        ' Returning Nothing lets the command proceed normally.
        Return Nothing
    End Function

    ' The variance gate for an approve on a purchase-book target with links:
    ' a held variance marks the document awaiting and returns the held outcome
    ' (no mutation of the target); otherwise Nothing and the command runs.
    Private Shared Function OrderWorkflowVarianceGate(c As SqlClient.SqlConnection,
      tx As SqlClient.SqlTransaction, user As WebUser, body As JObject) As Outcome
        ' Each early Nothing lets the approve run unchanged: no workflow document, a book type
        ' other than 2, no incoming links, or a document that is not currently awaiting.
        Dim doc As SilaDocumentKey? = WorkflowDocumentOf(c, tx, body)
        If Not doc.HasValue Then Return Nothing
        If VelratoOrderWorkflowSettings.ReadBook(c, tx, doc.Value.DocType).BookType _
          <> 2 Then Return Nothing
        If SilaDocumentLinkService.LinksOfTarget(c, tx, doc.Value.DocType, doc.Value.FatoraID, False).Count = 0 Then Return Nothing
        ' The reason is read and cleaned up front, limited to 300 characters, so it is available
        ' to both the reason check and the awaiting note.
        Dim reason As String = VelratoPurchaseMatchService.CleanReason(
          Text(body, "variance_reason", 300, "variance_reason"))
        ' Only a non-deleted TblFatora row of this type and id with DocumentWait=1 lets the gate
        ' go on.
        If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblFatora WHERE DocumentType=@s AND FatoraID=@d AND ISNULL(Del,0)<>1 AND ISNULL(DocumentWait,0)=1", "@s", CObj(doc.Value.DocType), "@d", CObj(doc.Value.FatoraID)) = 0 Then Return Nothing
        Dim overdeliverInvoice As Func(Of String, Boolean) = Function(key) user.Can(key)
        ' Links are resynced before evaluation so the variances reflect the document's current
        ' lines; a refused resync aborts with the service's message.
        Dim resync As SilaDocumentLinkResult = VelratoOrderDocumentFactory.ResyncTargetLinks(c, tx, doc.Value.DocType, doc.Value.FatoraID, user.UserNo, overdeliverInvoice)
        If resync.Outcome = SilaDocumentLinkOutcome.Refused Then Throw New SilaWebRejection("WEB_ORDER_LINK_REFUSED", "lines", New InvalidOperationException(resync.Message))
        Dim evaluation As VelratoPurchaseMatchResult = VelratoPurchaseMatchService.Evaluate(c, tx, doc.Value.DocType, doc.Value.FatoraID, Nothing)
        ' The varianceaccept key for kind 2 goes through the same user.Can callback.
        Dim canAccept As Boolean = overdeliverInvoice(SilaOrderWorkflowHost.PermissionKey(2, "varianceaccept"))
        ' ReasonRequired rejects the approve. Deny keeps the document awaiting, stores the tagged
        ' reason and returns the held outcome. Any other decision returns Nothing, so the approve
        ' runs and the after-hook records the variances as accepted.
        Select Case VelratoPurchaseMatchService.Decide(evaluation, reason, canAccept)
            Case VelratoPurchaseVarianceDecision.ReasonRequired
                Throw New SilaWebRejection("WEB_PURCHASE_VARIANCE_REASON_REQUIRED", "variance_reason")
            Case VelratoPurchaseVarianceDecision.Deny
                VelratoPurchaseMatchService.SetAwaiting(c, tx, doc.Value.DocType, doc.Value.FatoraID, True, user.UserNo, reason & " (سيلا ويب)")
                ' Takes the document number from the first matching row by IDNumber; a null number
                ' becomes an empty string.
                Dim documentNo As String = Convert.ToString(VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) ISNULL(CONVERT(nvarchar(50),DocumentNo),N'') FROM dbo.TblFatora WHERE DocumentType=@s AND FatoraID=@d ORDER BY IDNumber", "@s", CObj(doc.Value.DocType), "@d", CObj(doc.Value.FatoraID)), Globalization.CultureInfo.InvariantCulture)
                ' NoSideEffects makes the after-hook skip this held outcome. The tolerance is
                ' written with three decimals (5 becomes "5.000"), and "lines" is the count of
                ' variance lines.
                Return New Outcome() With {.SheetID = doc.Value.DocType,
                  .DocumentID = doc.Value.FatoraID, .DocumentNo = documentNo,
                  .Posted = False, .State = "done", .NoSideEffects = True,
                  .ResultCode = "invoice.variance.held",
                  .ResultJson = New JObject(
                    New JProperty("awaiting", True),
                    New JProperty("tolerance", evaluation.TolerancePercent.ToString("0.000", Globalization.CultureInfo.InvariantCulture)),
                    New JProperty("lines", VelratoPurchaseMatchService.VarianceLines(evaluation).Count)).ToString(Newtonsoft.Json.Formatting.None)}
            Case Else
                Return Nothing
        End Select
    End Function

    ' Post-command hook: refreshes an updated/approved/cancelled/deleted order
    ' target's links and records its variances as accepted.
    Private Shared Sub OrderWorkflowAfterCommand(c As SqlClient.SqlConnection,
      tx As SqlClient.SqlTransaction, user As WebUser, kind As String, result As Outcome,
      Optional body As JObject = Nothing)
        ' Nothing happens for a null outcome, a held or creation-only outcome flagged
        ' NoSideEffects, or an outcome without both ids.
        If result Is Nothing OrElse result.NoSideEffects _
          OrElse result.SheetID <= 0 OrElse result.DocumentID <= 0 Then Return
        Dim family As Boolean = kind = "invoice.update" _
          OrElse kind = "invoice.approve" _
          OrElse kind = "invoice.cancel" _
          OrElse kind = "invoice.delete"
        If Not family Then Return
        ' The hook also returns early unless the link schema exists, the workflow is on for the
        ' sheet and the document is the target of at least one link.
        If Not SilaDocumentLinkService.SchemaReady(c, tx) _
          OrElse Not VelratoOrderWorkflowSettings.IsActiveFor(c, tx, result.SheetID) _
          OrElse SilaDocumentLinkService.LinksOfTarget(c, tx, result.SheetID, result.DocumentID, False).Count = 0 Then Return
        Dim overdeliverInvoice As Func(Of String, Boolean) = Function(key) user.Can(key)
        ' Only an approve, or an update that posted, counts as resolved. An unposted update, a
        ' cancel or a delete skips the resync and variance steps and only reaches
        ' AfterTargetStateChanged.
        Dim resolvedEntry As Boolean = kind = "invoice.approve" OrElse (kind = "invoice.update" AndAlso result.Posted)
        Dim sheetIsPurchase As Boolean = VelratoOrderWorkflowSettings.ReadBook(c, tx, result.SheetID).BookType = 2
        Dim evaluation As VelratoPurchaseMatchResult = Nothing
        If resolvedEntry _
          Then
            ' Links are resynced again here because the command itself may have changed the
            ' document's lines.
            Dim resync As SilaDocumentLinkResult = VelratoOrderDocumentFactory.ResyncTargetLinks(c, tx, result.SheetID, result.DocumentID, user.UserNo, overdeliverInvoice)
            If resync.Outcome = SilaDocumentLinkOutcome.Refused Then
                Throw New SilaWebRejection("WEB_ORDER_LINK_REFUSED", "lines", New InvalidOperationException(resync.Message))
            End If
            If sheetIsPurchase Then
                evaluation = VelratoPurchaseMatchService.Evaluate(c, tx, result.SheetID, result.DocumentID, Nothing)
                ' An evaluated variance that needs acceptance is rejected when the user lacks the
                ' varianceaccept key.
                If evaluation.Outcome = VelratoPurchaseMatchOutcome.Evaluated AndAlso evaluation.NeedsAcceptance AndAlso Not overdeliverInvoice(SilaOrderWorkflowHost.PermissionKey(2, "varianceaccept")) Then
                    Throw New SilaWebRejection("WEB_PURCHASE_VARIANCE", "lines")
                End If
            End If
        End If
        ' Runs for every command kind that gets past the early returns, and before any variance
        ' recording.
        VelratoOrderDocumentFactory.AfterTargetStateChanged(c, tx, result.SheetID, result.DocumentID, user.UserNo)
        If evaluation IsNot Nothing AndAlso evaluation.Outcome = VelratoPurchaseMatchOutcome.Evaluated _
            AndAlso evaluation.Variances.Count > 0 Then
            ' A web approve records the reason the operator typed, tagged
            ' " (سيلا ويب)".
            Dim reason As String = If(body Is Nothing OrElse kind <> "invoice.approve", String.Empty, VelratoPurchaseMatchService.CleanReason(Text(body, "variance_reason", 300, "variance_reason")))
            ' An approve whose variances need acceptance must carry a non-empty cleaned reason.
            If kind = "invoice.approve" AndAlso evaluation.NeedsAcceptance AndAlso reason = String.Empty _
                Then Throw New SilaWebRejection("WEB_PURCHASE_VARIANCE_REASON_REQUIRED", "variance_reason")
            Dim accepted As VelratoPurchaseMatchResult = VelratoPurchaseMatchService.RecordAccepted(c, tx, result.SheetID, result.DocumentID, evaluation.Variances, user.UserNo, overdeliverInvoice, If(reason = String.Empty, Nothing, reason & " (سيلا ويب)"))
            If accepted.Outcome = VelratoPurchaseMatchOutcome.PermissionDenied Then
                Throw New SilaWebRejection("WEB_PURCHASE_VARIANCE", "lines")
            End If
        End If
        ' For purchase sheets, a resolved entry always clears the awaiting flag, whether or not
        ' variances were found.
        If resolvedEntry Then
            If sheetIsPurchase _
                Then VelratoPurchaseMatchService.SetAwaiting(c, tx, result.SheetID, result.DocumentID, False, user.UserNo, Nothing)
        End If
    End Sub
#End Region

#Region "CRM - activity commands"

    ' Creates a scheduled CRM activity from a web client: the activity belongs
    ' to a relationship party, is assigned to an owner and carries a due time.
    Private Shared Function CrmActivityCreate(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
      user As WebUser, body As JObject, connectionString As String) As Outcome
        Allow(body, "", "version", "client_time", "crm_party_id", "owner_user", "activity_type_id",
              "due_utc", "name", "notes", "priority", "deal_id", "case_id", "promised_date")
        ' Party, owner and activity type are required. Deal and case are optional and stored only
        ' when positive.
        Dim partyID As Integer = Id(body, "crm_party_id", "crm_party_id", True)
        Dim ownerUser As Integer = Id(body, "owner_user", "owner_user", True)
        Dim activityTypeID As Integer = Id(body, "activity_type_id", "activity_type_id", True)
        Dim dealID As Integer = Id(body, "deal_id", "deal_id", False)
        Dim caseID As Integer = Id(body, "case_id", "case_id", False)
        ' Party is checked before activity type, so when both are invalid the rejection names
        ' crm_party_id.
        If partyID <= 0 OrElse activityTypeID <= 0 Then
            Throw New SilaWebRejection("WEB_ID_INVALID", If(partyID <= 0, "crm_party_id", "activity_type_id"))
        End If
        Dim nameText As String = Text(body, "name", ImportMaxDocumentRows, "name")
        If nameText = "" Then Throw New SilaWebRejection("WEB_TEXT_INVALID", "name")
        Dim notesText As String = Text(body, "notes", ImportMaxCellChars, "notes")
        Dim priorityText As String = Text(body, "priority", 10, "priority")
        If priorityText = "" Then priorityText = "Normal"
        ' The match is case-sensitive against four values: an empty priority becomes "Normal", but
        ' "high" is rejected.
        If Array.IndexOf(New String() {"Normal", "High", "Low", "Urgent"}, priorityText) < 0 Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "priority")
        End If
        ' The due moment crosses as an ISO-8601 UTC string; it must lie between
        ' a day ago and two years ahead.
        Dim dueText As String = Text(body, "due_utc", 40, "due_utc")
        Dim dueLocal As Date
        ' AssumeUniversal treats a value without an offset as UTC, and AdjustToUniversal converts
        ' one with an offset, so "T10:00:00+02:00" becomes 08:00 UTC. The window is measured from
        ' UtcNow.
        If dueText = "" OrElse Not Date.TryParse(dueText, Globalization.CultureInfo.InvariantCulture,
            Globalization.DateTimeStyles.AdjustToUniversal Or Globalization.DateTimeStyles.AssumeUniversal,
            dueLocal) OrElse dueLocal < Date.UtcNow.AddDays(-1) OrElse dueLocal > Date.UtcNow.AddYears(2) Then
            Throw New SilaWebRejection("WEB_DATE_INVALID", "due_utc")
        End If
        ' When promised_date is omitted, promisedDateValue keeps its default Date value and is
        ' not stored. When given, it must be yyyy-MM-dd within a day ago to
        ' two years ahead of the local date.
        Dim promisedText As String = Text(body, "promised_date", 10, "promised_date")
        Dim promisedDateValue As Date
        If promisedText <> "" Then
            ' Only the exact yyyy-MM-dd form parses, so single-digit months or days are rejected.
            ' The window is measured from the local Date.Today rather than UTC.
            If Not Date.TryParseExact(promisedText, "yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture,
                Globalization.DateTimeStyles.None, promisedDateValue) OrElse promisedDateValue < Date.Today.AddDays(-1) OrElse promisedDateValue > Date.Today.AddYears(2) Then
                Throw New SilaWebRejection("WEB_DATE_INVALID", "promised_date")
            End If
        End If
        ' Assigned inside the delegate; stays 0 if the delegate does not run.
        Dim newID As Integer = 0
        ' The crm permission is demanded inside the delegate, after all body validation has
        ' already passed.
        RunAsWebUser(c, tx, user, connectionString, Sub()
            Demand(user, "crm", "kind")
            ' The activity joins the owner's team; a given promised date is stored on the party.
            Dim values As New Dictionary(Of String, Object) From {{"PartyId", partyID}, {"Name", nameText}, {"ActivityTypeId", activityTypeID}, {"DueDate", dueLocal}, {"Status", "Open"}, {"Priority", priorityText}, {"OwnerUser", ownerUser}, {"TeamId", SilaCrmService.ReadAccess(c, tx, ownerUser).TeamId}}
            If notesText <> "" Then values("Notes") = notesText
            If dealID > 0 Then values("DealId") = dealID
            If caseID > 0 Then values("CaseId") = caseID
            ' Saves with id 0 and no prior record; the returned value is cast to Integer and
            ' becomes the new activity's id.
            newID = CInt(SilaCrmDesktop.CreateService().Save("Activity", 0, Nothing, values))
            ' The promised date is written to the party only when the visits schema is present;
            ' otherwise it is skipped without a rejection.
            If promisedText <> "" AndAlso SilaCrmService.VisitsSchemaCached(c, tx) Then VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblCrmParty SET PromisedPayDate=@d WHERE ID=@id", "@d", promisedDateValue, "@id", partyID)
        End Sub, "WEB_CRM_UNAVAILABLE")
        ' The outcome carries no sheet id and sets NoSideEffects, so it reports only the new
        ' activity id.
        Return New Outcome() With {.State = "done", .DocumentID = newID, .NoSideEffects = True}
    End Function

#End Region

End Class
