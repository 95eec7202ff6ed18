' Handles web requests that edit, delete or approve an existing invoice, with all work done on the
' caller's SqlConnection and SqlTransaction; nothing here commits or rolls back. Each entry point
' first sends manufacturing or stock-document requests to their own handlers. It then calls
' LoadInvoiceTarget, which takes the posting lock, row-locks the header and lines, and checks
' visibility, origin and permission, returning a DocTarget snapshot that every later step reads.
' DemandInvoiceMutable and DemandStamp run before any write, and every refusal is a thrown
' SilaWebRejection carrying a code and the offending request field.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Kinds 1, 5, 13, 17 and 18 are accepted outright. Any other kind must be listed in
    ''' WebPostableKinds and pass the sheet's Fatora_Masrof flag. If that flag is nonzero, only
    ''' kinds 4 or lower continue. Whatever survives is postable only when SkipBalances is false.
    ''' For example, a listed kind 9 on a sheet with Fatora_Masrof = 1 returns False, while a listed
    ''' kind 3 on the same sheet goes on to the SkipBalances check.
    ''' </summary>
    Private Shared Function CanPostFromWeb(c As SqlConnection, tx As SqlTransaction, kind As Integer, sheetId As Integer) As Boolean
        If kind = 1 Then Return True ' فاتورة المبيعات لها مسار موافقة إلكترونية
        If (kind = 5 OrElse kind = 13 OrElse kind = 17 OrElse kind = 18) Then Return True ' تسويات كميات (صرف جرد/وارد جرد/محسوب/عينة) — شاشة «إضافة فاتورة» على الويب
        If Array.IndexOf(WebPostableKinds, kind) < 0 Then Return False
        ' ISNULL turns a null column into 0, so a null or DBNull result here means the sheet row
        ' does not exist, and that case is refused.
        Dim pur As Object = VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL(Fatora_Masrof,0) FROM dbo.TblSheet WHERE SheetID=@s", "@s", sheetId)
        If pur Is Nothing OrElse IsDBNull(pur) Then Return False
        If Convert.ToInt32(pur, CultureInfo.InvariantCulture) <> 0 AndAlso kind > 4 Then Return False
        Return Not SkipBalances(c, tx)
    End Function

    ''' <summary>
    ''' Both conditions must hold, so HasMarbleDetails = 1 on any kind other than 1 or 3 does not
    ''' count. DeleteInvoice uses this to wrap the delete in RunAsWebUser, and ApproveInvoice uses
    ''' it to sync the accrual after approval.
    ''' </summary>
    Private Shared Function IsMarbleInvoice(t As DocTarget) As Boolean
        Return NumberOf(t.Header, "HasMarbleDetails") = 1 AndAlso (t.Kind = 1 OrElse t.Kind = 3)
    End Function

    ''' <summary>
    ''' Reads the currency from the user's ProgRow and runs SyncMarbleAccrual inside RunAsWebUser,
    ''' passing "WEB_MARBLE_REJECTED" as the rejection code. The desktop accrual number is written
    ''' only when batch approval is active and a result was returned.
    ''' </summary>
    Private Shared Sub SyncWebMarbleAccrual(c As SqlConnection, tx As SqlTransaction,
                                            user As WebUser, t As DocTarget)
        Dim prog = ProgRow(c, tx, user)
        Dim currId As Long = CLng(NumberOf(prog, "CurrID"))
        Dim qaid As SilaMarbleAccrualResult = Nothing
        ' The lambda hands the result out through a closure, so qaid stays Nothing unless
        ' SyncMarbleAccrual actually returns a value.
        RunAsWebUser(c, tx, user, user.ConnectionString, Sub()
                                                             qaid = VelratoManufacturingWebPosting.SyncMarbleAccrual(c, tx, t.DocumentID, t.SheetID, user.UserNo, currId)
                                                         End Sub, "WEB_MARBLE_REJECTED")
        If batchApproveActive AndAlso qaid IsNot Nothing Then
            DesktopMarbleAccrualNumber(c, tx, t, qaid.QaidID)
        End If
    End Sub

    ''' <summary>
    ''' For "edit" (compared case-insensitively), a document that is no longer waiting is refused
    ''' before any key is looked up. A waiting document first tries the "EditDraft" key and falls
    ''' back to the key for the action itself. Because VB treats Nothing as equal to "", a resolver
    ''' that returns Nothing for EditDraft also triggers the fallback. Every other action is
    ''' resolved directly.
    ''' </summary>
    Private Shared Function StateAwareKey(resolve As Func(Of String, String), action As String, waiting As Boolean) As String

        If String.Equals(action, "edit", StringComparison.OrdinalIgnoreCase) Then
            If Not waiting Then Throw New SilaWebRejection("WEB_EDIT_POSTED_IN_DESKTOP", "document_id")
            Dim draft As String = resolve.Invoke("EditDraft")
            Return If(draft <> "", draft, resolve.Invoke(action))
        End If
        Return resolve.Invoke(action)
    End Function

    Private Shared Function LoadInvoiceTarget(c As SqlConnection, tx As SqlTransaction, user As WebUser,
                                              body As JObject, action As String) As DocTarget

        ' The sheet and document ids together form the key that every query below filters on:
        ' FatoraID plus DocumentType.
        Dim sheetId As Integer = Id(body, "sheet_id", "sheet_id", True)
        Dim documentId As Integer = Id(body, "document_id", "document_id", True)

        '-- أولًا بأول: كل فواتير المخزون تمر بقفل ترحيل الأمر الأمّ قبل القراءة.
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(c, tx)
        ' UPDLOCK,HOLDLOCK keeps the header row locked until the transaction ends, so two requests
        ' on the same document run one after the other. The join exposes the sheet's DocumentType
        ' as FormType, and that value becomes the kind.
        Dim head As DataTable = VelratoStoreRepository.Table(c, tx, "SELECT f.*,s.DocumentType AS FormType FROM dbo.TblFatora f WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@d AND f.DocumentType=@s", "@d", documentId, "@s", sheetId)
        ' Zero rows, more than one row, or Del = 1 all give the same not-found code. Del = 2 is
        ' not rejected here; DemandInvoiceMutable refuses it later.
        If head.Rows.Count <> 1 OrElse NumberOf(head.Rows(0), "Del") = 1 Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
        Dim header As DataRow = head.Rows(0)
        ' القيد يبقى للمستند كما هو: إمّا مسموح بالكامل أو ممنوع بالكامل
        DemandBranchVisible(c, tx, user, header)
        ' These visibility checks run before the kind or action is examined, so a document the
        ' user cannot see is refused the same way for every action.
        DemandClassifiedLevel(user, header)
        DemandInvoiceVisible(c, tx, user, header)
        Dim kind As Integer
        kind = CInt(NumberOf(header, "FormType"))

        ' Only kinds 1, 2 and 3, plus the members of StockDocumentKinds, can be handled through
        ' this path.
        If kind <> 1 AndAlso kind <> 2 AndAlso kind <> 3 AndAlso Array.IndexOf(StockDocumentKinds, kind) < 0 Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "document_id")
        ' For documents with marble details, "edit" is always refused. Kinds 1 and 3 allow the
        ' other actions, and kinds 5 and 17 allow only "approve". For example, "delete" on a kind
        ' 5 marble document is rejected.
        If NumberOf(header, "HasMarbleDetails") = 1 Then
            Dim allowedEdit As Boolean = (kind = 1 OrElse kind = 3 OrElse ((kind = 5 OrElse kind = 17) AndAlso String.Equals(action, "approve", StringComparison.Ordinal)))
            If String.Equals(action, "edit", StringComparison.Ordinal) OrElse Not allowedEdit Then Throw New SilaWebRejection("WEB_MARBLE_IN_DESKTOP", "document_id")
        End If
        ' The count is discarded. The query runs only to take update locks on the document's line
        ' rows for the rest of the transaction.
        VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@d AND DocumentType=@s", "@d", documentId, "@s", sheetId)

        Dim sheetRow As DataRow = Sheet(c, tx, user, sheetId, kind)

        ' For a document that did not come from the web: "edit" also needs an entry intent in the
        ' body, a desktop-origin check and a line-naming check. "delete", "approve" and "cancel"
        ' need only the desktop-origin check. Any other action is refused.
        If Not IsFromWeb(c, tx, sheetId, documentId, LockFamilyInvoice) Then
            If String.Equals(action, "edit", StringComparison.Ordinal) Then
                If Not ReadInvoiceEntryIntent(body).HasValue Then Throw New SilaWebRejection("WEB_NOT_FROM_WEB", "document_id")
                DemandDesktopOriginEditable(c, tx, header, kind)
                DemandDesktopLinesNamed(c, tx, body, sheetId, documentId)
            ElseIf String.Equals(action, "delete", StringComparison.Ordinal) OrElse String.Equals(action, "approve", StringComparison.Ordinal) OrElse String.Equals(action, "cancel", StringComparison.Ordinal) Then
                DemandDesktopOriginEditable(c, tx, header, kind)
            Else
                Throw New SilaWebRejection("WEB_NOT_FROM_WEB", "document_id")
            End If
        End If

        ' The key depends on the stored DocumentWait flag. An empty key means the catalog has no
        ' permission for this kind and action, and that is treated as a denial.
        Dim key As String = StateAwareKey(
            Function(act) SilaPermissionCatalog.DocumentPermissionKey(kind, act),
            action, NumberOf(header, "DocumentWait") = 1)
        If key = "" Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "kind")
        Demand(user, key, "kind")

        ' The snapshot taken here is what later steps trust. Waiting is DocumentWait = 1, and
        ' QaidID, SaveUser and ShiftID default through NumberOf.
        Dim target As New DocTarget() With {
            .SheetID = sheetId, .DocumentID = documentId, .Kind = kind, .Header = header,
            .SheetRow = sheetRow, .QaidID = CLng(NumberOf(header, "QaidID")),
            .SaveUser = CLng(NumberOf(header, "SaveUser")), .ShiftID = CLng(NumberOf(header, "ShiftID")),
            .Waiting = (NumberOf(header, "DocumentWait") = 1),
            .DocumentNo = Convert.ToString(header("DocumentNo"), CultureInfo.InvariantCulture)}

        ' When the document takes part in an order-cycle permit, the ownership check is skipped.
        ' Otherwise DemandOwnerOrManager is checked against the document's SaveUser for the
        ' resource of the resolved key.
        Dim cycleMail As Boolean = IsOrderCyclePermit(c, tx, kind, sheetId, documentId)
        If Not cycleMail Then DemandOwnerOrManager(user, target.SaveUser, ResourceOf(key))
        Return target
    End Function

    ' حماية النتائج المشتقة عند تعديل مستند صادق أصلًا
    Private Shared Sub DemandInvoiceMutable(c As SqlConnection, tx As SqlTransaction, t As DocTarget,
                                            Optional allowLinkedReceipts As Boolean = False)

        ' Del = 2 always locks the document. A set RealCheckOutDate locks it only when it is
        ' already posted, so a waiting document with a checkout date passes this step.
        Dim header As DataRow = t.Header
        If NumberOf(header, "Del") = 2 OrElse (Not t.Waiting AndAlso header.Table.Columns.Contains("RealCheckOutDate") AndAlso Not IsDBNull(header("RealCheckOutDate"))) Then Throw New SilaWebRejection(BranchDocLockedCode, "document_id")
        If t.QaidID > 0 Then
            ' A linked journal entry with a nonzero QaidDon locks the document. The update lock
            ' keeps that flag from changing until the transaction ends.
            If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblQaidNo WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@q AND ISNULL(QaidDon,0)<>0", "@q", t.QaidID) > 0 Then Throw New SilaWebRejection(BranchDocLockedCode, "document_id")
        End If
        ' No caller in this file passes True, so receipts linked through FatoraID always block
        ' here.
        If Not allowLinkedReceipts Then
            If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblEsal WHERE FatoraID=@d AND FatoraType=@s AND ISNULL(Del,0)<>1", "@d", t.DocumentID, "@s", t.SheetID) > 0 Then Throw New SilaWebRejection("WEB_LINKED_RECEIPT", "document_id")
        End If
        ' Receipts linked through FatoraMasrofID block every case except a kind 14 document while
        ' manufacturingLaneApprove is set.
        If Not (manufacturingLaneApprove AndAlso t.Kind = 14) AndAlso
            CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblEsal WHERE FatoraMasrofID=@d AND FatoraType=@s AND ISNULL(Del,0)<>1", "@d", t.DocumentID, "@s", t.SheetID) > 0 Then
            Throw New SilaWebRejection("WEB_LINKED_EXPENSES", "document_id")
        End If

        ' The busy flag comes from the snapshot. If the table has a FatoraBusyUntil column, the
        ' database is queried again and the document is refused only while the flag is still set
        ' and the deadline is null or later than the current UTC time. Without that column, the
        ' flag alone refuses the document.
        If NumberOf(header, "FatoraBusy") = 1 AndAlso (Not header.Table.Columns.Contains("FatoraBusyUntil") OrElse CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblFatora WHERE FatoraID=@d AND DocumentType=@s AND ISNULL(FatoraBusy,0)=1 AND (FatoraBusyUntil IS NULL OR FatoraBusyUntil>GETUTCDATE())", "@d", t.DocumentID, "@s", t.SheetID) > 0) Then Throw New SilaWebRejection("WEB_DOCUMENT_OPEN_IN_DESKTOP", "document_id")
        ' The shift check comes last, after every document-level refusal.
        DemandShiftOpen(c, tx, t.ShiftID)
    End Sub

    ' ══ تعديل فاتورة موجودة ═══════════════════════════════════════════════════
    Private Shared Function UpdateInvoice(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject) As Outcome

        ' مستند مخزون (صرف/وارد/محوّل/تعديل رصيد) له مسار أنقى مع نفس العقد
        If IsStockDocumentRequest(c, tx, body) Then Return UpdateStockDocument(c, tx, user, body)

        ' "post" is added to the accepted invoice fields, so any unknown top-level key is handled
        ' by Allow before anything is loaded.
        Allow(body, "", WithTarget(InvoiceFields, "post"))
        ' When an entry intent is present, permission failures are reported against "intent"
        ' instead of "post", and the native line ids are kept for the replace.
        Dim entryIntent As Boolean? = ReadInvoiceEntryIntent(body)
        Dim postRequested As Boolean = InvoicePostRequested(body)
        Dim actionField As String = If(entryIntent.HasValue, "intent", "post")
        Dim target As DocTarget = LoadInvoiceTarget(c, tx, user, body, "edit")

        DemandClassifiedEditTarget(user, target)
        ' The stamp and line checks below run only after mutability has passed, and all of them
        ' run before any write.
        DemandInvoiceMutable(c, tx, target)
        If entryIntent.HasValue AndAlso Not entryIntent.Value AndAlso Not target.Waiting Then Throw New SilaWebRejection("WEB_EXPLICIT_APPROVAL_REQUIRED", "intent")

        DemandStamp(c, tx, "v1_core_invoice_stamp", target.SheetID, target.DocumentID, body)
        DemandLinesKept(c, tx, user, target, body)

        ' السياق المخزون والموازنة تُشتق من الرأس المحفوظ للمستند الموجود
        Dim currentDims As DocDims = DocDimsOf(target.Header)
        ' Dimensions come from the body, with the stored header's dimensions passed in as the
        ' current values. Whether those stored dimensions were empty later decides TagInvoice's
        ' last argument.
        Dim dims As DocDims = ResolveDimensions(c, tx, user, body, "", currentDims)

        If target.Kind = 1 Then
            ' Only kind 1 is budget-checked, using the sale cost computed from the payload, not
            ' from the stored lines.
            If Not target.Waiting OrElse postRequested Then
                DemandInvoiceBudget(c, tx, user, dims, PayloadSaleCost(c, tx, body), target.SheetID, target.DocumentID, "project_item_id")
            End If
        End If

        ' applyPosted becomes True either for an already-posted document or when posting is
        ' requested. Both routes need CanPostFromWeb and the kind's "approve" permission, and a
        ' posted document is suspended before ReplaceWebInvoice runs.
        Dim postPerm As String = SilaPermissionCatalog.DocumentPermissionKey(target.Kind, "approve")
        Dim canPostHere As Boolean = CanPostFromWeb(c, tx, target.Kind, target.SheetID)
        Dim applyPosted As Boolean = False
        If Not target.Waiting Then
            If Not canPostHere Then Throw New SilaWebRejection("WEB_EDIT_POSTED_IN_DESKTOP", "document_id")
            Demand(user, postPerm, actionField)
            ' تعديل المرحّل يُعيِّره المستخدم أولًا ثم يُجدِّده
            VelratoInvoiceDocumentLifecycleService.SuspendWithin(c, tx, target.DocumentID, target.SheetID, user.UserNo)
            applyPosted = True
        ElseIf postRequested Then
            If Not canPostHere Then Throw New SilaWebRejection("WEB_APPROVE_IN_DESKTOP", actionField)
            Demand(user, postPerm, actionField)
            applyPosted = True
        End If

        ' These stored header values are passed to PrepareInvoice as the edit defaults; zero is
        ' used wherever NumberOf finds nothing.
        Dim defs As New EditDefaults() With {
            .StoreID = CInt(NumberOf(target.Header, "StoreID")),
            .CostCenterID = CInt(NumberOf(target.Header, "TreeCostID")),
            .CashBoxID = CInt(NumberOf(target.Header, "TreeID_Khazena")),
            .CurrencyID = CInt(NumberOf(target.Header, "CurrID")),
            .Rate = NumberOf(target.Header, "CurrSarf"),
            .CardTreeID = CInt(NumberOf(target.Header, "TreeID_Card"))}

        Dim isHotelBooking As Boolean = HotelBook(target.SheetRow, target.Kind)
        Dim hotelRaw As HotelStay = Nothing
        Dim hotel As HotelStay = Nothing
        ' A stay given in the body replaces the stored stay. hotelRaw stays Nothing when the body
        ' has none, so DemandHotelStay is told whether the stay is new, and only a supplied stay
        ' is written back after the save. A "hotel" key on a non-hotel document is rejected.
        If isHotelBooking Then
            hotelRaw = ReadHotelStay(body)
            hotel = If(hotelRaw, StoredHotelStay(target.Header))
            NormalizeHotelLines(c, tx, body, hotel)
        ElseIf body("hotel") IsNot Nothing Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "hotel")
        End If

        Dim prepared As PreparedInvoice = PrepareInvoice(c, tx, user, body, target.Kind, target.SheetID, defs, False, Nothing, OrderLinkKept(body, target.Header), Nothing)
        Dim autoNeed = AutoPurchaseShortages(c, tx, user, target.Kind, target.SheetRow, prepared.Draft)
        If hotel IsNot Nothing Then DemandHotelStay(c, tx, user, hotel, hotelRaw IsNot Nothing, prepared.Draft, target.SheetID, target.DocumentID)
        Dim hdr As InvoiceHeaderPatch = ReadInvoiceHeaderV2(c, tx, user, body, target.Kind, target.SheetRow, target.Header)
        ApplyHeaderCostCenter(c, tx, user, hdr, prepared.Draft)

        ' Native line ids are passed to the replace only when an entry intent was sent; otherwise
        ' keep is Nothing.
        Dim keep As System.Collections.Generic.List(Of Long) = If(entryIntent.HasValue, prepared.NativeIds, Nothing)
        Dim saved As VelratoInvoiceEntrySaveResult = SilaInvoiceEntryService.ReplaceWebInvoice(c, tx, target.SheetID, target.DocumentID, prepared.Draft,
                                                          CInt(user.UserNo), applyPosted, prepared.CashBox,
                                                          prepared.CreditSale, prepared.CardTreeID,
                                                          prepared.CardAmount, hdr.Columns, keep,
                                                          prepared.Expenses, Nothing, Nothing)

        ' The last argument is True when the stored header already had dimensions.
        TagInvoice(c, tx, target.SheetID, target.DocumentID, dims, Not currentDims.IsEmpty)
        ' The due date is recomputed only when the header patch does not set EstehqaqDate itself.
        If Not hdr.Has("EstehqaqDate") Then ApplyDueDate(c, tx, user, target.SheetRow, target.Kind, target.SheetID, target.DocumentID, prepared.Draft.AccountId)
        ApplyDeliveryDate(c, tx, body, target.Kind, target.SheetID, target.DocumentID, True)
        ' A kind 1 document whose snapshot has FatoraType = 2 gets that value written back after
        ' the replace, so editing a reservation keeps it a reservation.
        If target.Kind = 1 AndAlso NumberOf(target.Header, "FatoraType") = 2 Then MarkReservation(c, tx, target.SheetID, target.DocumentID)
        If hotelRaw IsNot Nothing Then ApplyHotelStay(c, tx, hotelRaw, target.SheetID, target.DocumentID)
        If target.Kind = 1 OrElse target.Kind = 3 Then SilaInvoiceEntryService.ApplyWebCarStateForDocument(c, tx, CInt(user.UserNo), target.SheetID, target.DocumentID,
                                                            SilaInvoiceEntryService.WebCarStateMode.Saved)
        If target.Kind = 1 OrElse target.Kind = 3 Then SilaInvoiceEntryService.ApplyWebBarcodeStateForDocument(c, tx, CInt(user.UserNo), target.SheetID,
                                                                target.DocumentID,
                                                                SilaInvoiceEntryService.WebBarcodeStateMode.Saved)
        WriteMaintenanceHistory(c, tx, user, target.SheetRow, saved, prepared.Maintenance)
        ' The document number and journal id come from the save result, not the snapshot, because
        ' the replace may have changed them.
        Dim result As Outcome = New Outcome() With {
            .SheetID = target.SheetID, .DocumentID = target.DocumentID, .DocumentNo = saved.DocumentNo,
            .QaidID = saved.QaidID, .Posted = applyPosted}
        ' Auto-purchase runs last and receives the finished outcome.
        ApplyAutoPurchase(c, tx, user, body, autoNeed, target.SheetID, target.DocumentID, result)
        Return result
    End Function

    Private Shared Sub MarkReservation(c As SqlConnection, tx As SqlTransaction,
                                       sheetId As Long, documentId As Long)

        ' The row is selected with the same FatoraID and DocumentType pair used everywhere else;
        ' if no row matches, the update simply changes nothing.
        VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblFatora SET FatoraType=2 WHERE FatoraID=@d AND DocumentType=@s",
            "@d", documentId, "@s", sheetId)
    End Sub

    Private Shared Sub DemandLinesKept(c As SqlConnection, tx As SqlTransaction, user As WebUser,
                                       t As DocTarget, body As JObject)
        ' Nothing is enforced for waiting documents or for users allowed to remove lines.
        If t.Waiting OrElse user.Can("sales.removeline.access") Then Exit Sub
        Dim linesTok As JArray = TryCast(body("lines"), JArray)

        Dim pInt As Boolean? = ReadInvoiceEntryIntent(body)
        ' With an entry intent and at least one native_line_id in the body, every visible stored
        ' line's IDNumber must appear among the body's positive native ids. New lines with an id
        ' of 0 or less are ignored, and extra lines are allowed.
        If pInt.HasValue AndAlso linesTok IsNot Nothing AndAlso
           linesTok.OfType(Of JObject)().Any(Function(l) l.Property("native_line_id") IsNot Nothing) Then

            Dim keptP As New HashSet(Of Long)()
            Dim uiIdx As Integer = -1
            For Each ln In linesTok.OfType(Of JObject)()
                uiIdx += 1
                ' The "lines[i]." prefix lets NativeLineIdOf name the exact body line in its
                ' errors.
                Dim nl As Long = NativeLineIdOf(ln, "lines[" + uiIdx.ToString(CultureInfo.InvariantCulture) + "].")
                If nl > 0 Then keptP.Add(nl)
            Next
            For Each row As DataRow In VelratoStoreRepository.Table(c, tx, "SELECT IDNumber FROM dbo.TblFatoraHaraka WHERE FatoraID=@d AND DocumentType=@s AND ISNULL(HideRow,0)=0",
                                             "@d", t.DocumentID, "@s", t.SheetID).Rows
                If Not keptP.Contains(Convert.ToInt64(row("IDNumber"), CultureInfo.InvariantCulture)) Then Throw New SilaWebRejection("WEB_REMOVE_LINE_NOT_ALLOWED", "lines")
            Next
            Exit Sub
        End If

        ' Otherwise the body's item ids work as a multiset. Each visible stored line, in IDNumber
        ' order, removes one matching id, and a missing match is refused. For example, stored
        ' items 7, 7 and 9 against body items 7 and 9 fail on the second 7.
        Dim keptItems As New List(Of Long)()
        If linesTok IsNot Nothing Then
            For Each lTok In linesTok
                Dim lObj As JObject = TryCast(lTok, JObject)
                If lObj Is Nothing Then Continue For
                Dim idTok As JToken = lObj("item_id")
                Dim itemId As Long
                ' NumberStyles.None rejects signs, spaces and decimals. An unparseable item id is
                ' skipped, so it cannot cover any stored line.
                If idTok IsNot Nothing AndAlso Long.TryParse(CStr(idTok), NumberStyles.None, CultureInfo.InvariantCulture, itemId) Then keptItems.Add(itemId)
            Next
        End If
        For Each row As DataRow In VelratoStoreRepository.Table(c, tx, "SELECT ItemID FROM dbo.TblFatoraHaraka WHERE FatoraID=@d AND DocumentType=@s AND ISNULL(HideRow,0)=0 ORDER BY IDNumber",
                                         "@d", t.DocumentID, "@s", t.SheetID).Rows
            Dim itemId As Long = CLng(NumberOf(row, "ItemID"))
            If Not keptItems.Remove(itemId) Then Throw New SilaWebRejection("WEB_REMOVE_LINE_NOT_ALLOWED", "lines")
        Next
    End Sub

    ' ══ حذف ══════════════════════════════════════════════════════════════════
    Private Shared Function DeleteInvoice(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject) As Outcome

        ' Manufacturing requests are checked before stock documents, and only the remaining
        ' requests reach the invoice path.
        If IsManufacturingRequest(c, tx, body) Then Return DeleteManufacturing(c, tx, user, body)
        If IsStockDocumentRequest(c, tx, body) Then Return DeleteStockDocument(c, tx, user, body)

        Allow(body, "", ActionFields)
        Dim target As DocTarget = LoadInvoiceTarget(c, tx, user, body, "delete")
        DemandInvoiceMutable(c, tx, target)
        DemandStamp(c, tx, "v1_core_invoice_stamp", target.SheetID, target.DocumentID, body)

        ' Kind 2 without continuous inventory uses the legacy delete, which receives the waiting
        ' state and the SkipBalances flag. Marble invoices delete under RunAsWebUser; everything
        ' else uses the standard lifecycle delete.
        If target.Kind = 2 AndAlso Not ContinuousInventory(c, tx) Then
            SilaInvoiceEntryService.DeleteWebLegacyDocument(c, tx, target.SheetID, target.DocumentID,
                                       CInt(user.UserNo), CInt(target.QaidID),
                                       target.Waiting, SkipBalances(c, tx))
        ElseIf IsMarbleInvoice(target) Then
            RunAsWebUser(c, tx, user, user.ConnectionString, Sub()
                                                                 VelratoInvoiceDocumentLifecycleService.Delete(c, tx, target.DocumentID, target.SheetID, user.UserNo)
                                                             End Sub, "WEB_MARBLE_REJECTED")
        Else
            VelratoInvoiceDocumentLifecycleService.Delete(c, tx, target.DocumentID, target.SheetID, user.UserNo, Nothing, Nothing, Nothing)
        End If
        ' Unlike update and approve, the car and barcode states are cleared here for every kind.
        SilaInvoiceEntryService.ApplyWebCarStateForDocument(c, tx, CInt(user.UserNo), target.SheetID, target.DocumentID,
                                                            SilaInvoiceEntryService.WebCarStateMode.Deleted)
        SilaInvoiceEntryService.ApplyWebBarcodeStateForDocument(c, tx, CInt(user.UserNo), target.SheetID, target.DocumentID, SilaInvoiceEntryService.WebBarcodeStateMode.Deleted)
        ' The number and journal id come from the snapshot, since the document no longer exists to
        ' be re-read.
        Return New Outcome() With {.SheetID = target.SheetID, .DocumentID = target.DocumentID, .DocumentNo = target.DocumentNo, .QaidID = target.QaidID, .Posted = True}
    End Function

    ' ══ موافقة ═══════════════════════════════════════════════════════════════
    Private Shared Function ApproveInvoice(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject) As Outcome

        If IsManufacturingRequest(c, tx, body) Then Return ApproveManufacturing(c, tx, user, body)
        If IsStockDocumentRequest(c, tx, body) Then Return ApproveStockDocument(c, tx, user, body)

        ' Approval also accepts finalize_reservation, checkout and variance_reason.
        Allow(body, "", ActionFields.Concat({"finalize_reservation", "checkout", "variance_reason"}).ToArray())
        Dim target As DocTarget = LoadInvoiceTarget(c, tx, user, body, "approve")

        Dim coHeader As Object = Nothing
        Dim coPresent As Boolean = (body("checkout") IsNot Nothing)
        ' If ReadHotelCheckout returns True, only the checkout is written and nothing is approved,
        ' and Posted reflects the stored state. Otherwise coHeader is kept and written after
        ' approval.
        If coPresent AndAlso ReadHotelCheckout(c, tx, user, target, body, coHeader) Then
            WriteHotelCheckout(c, tx, target, coHeader)
            Return New Outcome() With {.SheetID = target.SheetID, .DocumentID = target.DocumentID, .DocumentNo = target.DocumentNo,
               .QaidID = target.QaidID, .Posted = Not target.Waiting}
        End If
        ' A reservation that is already posted is finalized right here by setting FatoraType to 1,
        ' without approving it again. A waiting reservation falls through and is finalized after
        ' ApproveWebInvoice.
        If OptionalBool(body, "finalize_reservation", "finalize_reservation") Then
            If target.Kind <> 1 OrElse NumberOf(target.Header, "FatoraType") <> 2 Then Throw New SilaWebRejection("WEB_NOT_RESERVATION", "document_id")
            If Not target.Waiting Then
                Demand(user, SilaPermissionCatalog.DocumentPermissionKey(target.Kind, "approve"), "document_id")
                DemandInvoiceMutable(c, tx, target)
                DemandStamp(c, tx, "v1_core_invoice_stamp", target.SheetID, target.DocumentID, body)
                VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblFatora SET FatoraType=1 WHERE FatoraID=@d AND DocumentType=@s", "@d", target.DocumentID, "@s", target.SheetID)
                SilaInvoiceEntryService.ApplyWebCarStateForDocument(c, tx, CInt(user.UserNo), target.SheetID, target.DocumentID,
                                                            SilaInvoiceEntryService.WebCarStateMode.Saved)
                SilaInvoiceEntryService.ApplyWebBarcodeStateForDocument(c, tx, CInt(user.UserNo), target.SheetID, target.DocumentID,
                                                                    SilaInvoiceEntryService.WebBarcodeStateMode.Saved)
                Return New Outcome() With {.SheetID = target.SheetID, .DocumentID = target.DocumentID,
                   .DocumentNo = target.DocumentNo, .QaidID = target.QaidID, .Posted = True}
            End If
        End If

        Dim finalizeReservation As Boolean = (target.Kind = 1 AndAlso NumberOf(target.Header, "FatoraType") = 2 AndAlso OptionalBool(body, "finalize_reservation", "finalize_reservation"))
        ' Every path that reaches this point must approve a waiting document that the web is
        ' allowed to post.
        If Not target.Waiting Then Throw New SilaWebRejection("WEB_ALREADY_POSTED", "document_id")
        If Not CanPostFromWeb(c, tx, target.Kind, target.SheetID) Then Throw New SilaWebRejection("WEB_APPROVE_IN_DESKTOP", "document_id")

        DemandInvoiceMutable(c, tx, target)
        DemandStamp(c, tx, "v1_core_invoice_stamp", target.SheetID, target.DocumentID, body)

        ' Sales invoices are checked again at approval time, before the budget check.
        If target.Kind = 1 Then RecheckSaleAtApproval(c, tx, user, target)

        Dim approveDims As DocDims = DocDimsOf(target.Header)
        ' The budget uses the stored dimensions, with only the acknowledgement taken from the
        ' body.
        approveDims.BudgetAck = OptionalBool(body, "budget_ack", "budget_ack")

        If target.Kind = 1 Then
            ' The cost is the sum of ItemCost × Kmia over every stored line, with nulls counted as
            ' 0. For example, lines (10, 3) and (5, null) give 30.
            Dim apCost As Decimal = Convert.ToDecimal(VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL(SUM(ISNULL(ItemCost,0)*ISNULL(Kmia,0)),0) FROM dbo.TblFatoraHaraka WHERE FatoraID=@d AND DocumentType=@s",
                                                "@d", target.DocumentID, "@s", target.SheetID), CultureInfo.InvariantCulture)
            DemandInvoiceBudget(c, tx, user, approveDims, apCost, target.SheetID, target.DocumentID, "project_item_id")
        End If
        ' The open shift is stamped only on a document whose ShiftID is null or 0, so an existing
        ' shift is never replaced.
        Dim shiftApprove As Long = OpenShift(c, tx, user, Nothing)
        If shiftApprove > 0 Then
            VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblFatora SET ShiftID=@sh WHERE FatoraID=@d AND DocumentType=@s AND ISNULL(ShiftID,0)=0", "@sh", shiftApprove, "@d", target.DocumentID, "@s", target.SheetID)
        End If
        Dim saved As VelratoInvoiceEntrySaveResult = SilaInvoiceEntryService.ApproveWebInvoice(c, tx, target.SheetID, target.DocumentID, CInt(user.UserNo))
        ' False is passed because the dimensions come from the stored header, not from the body.
        TagInvoice(c, tx, target.SheetID, target.DocumentID, approveDims, False)
        ' قصاقيص من الويب: الفاتورة مرحَّلة والاستحقاق يُرحَّل معها
        If IsMarbleInvoice(target) Then SyncWebMarbleAccrual(c, tx, user, target)
        If coPresent Then WriteHotelCheckout(c, tx, target, coHeader)
        ' FatoraType changes to 1 only after approval succeeds, and only for a kind 1 reservation
        ' with finalize_reservation set.
        If finalizeReservation Then VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblFatora SET FatoraType=1 WHERE FatoraID=@d AND DocumentType=@s", "@d", target.DocumentID, "@s", target.SheetID)
        If target.Kind = 1 OrElse target.Kind = 3 Then SilaInvoiceEntryService.ApplyWebCarStateForDocument(c, tx, CInt(user.UserNo), target.SheetID, target.DocumentID,
                                                            SilaInvoiceEntryService.WebCarStateMode.Saved)
        If target.Kind = 1 OrElse target.Kind = 3 Then SilaInvoiceEntryService.ApplyWebBarcodeStateForDocument(c, tx, CInt(user.UserNo), target.SheetID,
                                                                target.DocumentID, SilaInvoiceEntryService.WebBarcodeStateMode.Saved)
        Return New Outcome() With {.SheetID = target.SheetID, .DocumentID = target.DocumentID, .DocumentNo = saved.DocumentNo,
           .QaidID = saved.QaidID, .Posted = True}
    End Function

End Class
