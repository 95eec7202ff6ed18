' SaveInvoice checks an invoice request body, turns it into a prepared draft and saves it through
' SilaInvoiceEntryService. Before the save it applies desktop-branch overrides and review
' downgrades, and after the save it runs follow-up writes that need the new FatoraID. Offline
' captures pass through OfflineOf, then StampOffline, then OfflineDuplicate before anything is
' prepared, so a repeated capture returns the earlier document without saving again.
' CompleteOffline runs after the save: it writes the ref onto the document row, which is what the
' document-table branch of OfflineDuplicate later searches. Every call shares the same connection
' and transaction.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ' Desktop-original review reason codes.
    ' The amounts the user typed differ from the amounts the save derived.

    Private Shared Function SaveInvoice(c As SqlConnection, tx As SqlTransaction, user As WebUser,
                                        settings As DataRow, body As JObject, kind As Integer,
                                        Optional request As DataRow = Nothing) As Outcome
        ' The request row must be present and kind must be 1, 2 or 3. A call with no request row,
        ' or with kind 4, never parses offline metadata, so offline stays Nothing.
        Dim isReceipt As Boolean = request IsNot Nothing AndAlso (kind = 1 OrElse kind = 3 OrElse kind = 2)
        Dim bodyFields As String() = If(isReceipt, If(desktopRequestActive, DesktopInvoiceFields, OfflineInvoiceFields), InvoiceFields)
        ' The desktop branch fields and party_ref are appended whenever desktopRequestActive is
        ' set, whether or not the document is a receipt.
        If desktopRequestActive Then bodyFields = bodyFields.Concat(DesktopBranchFields).Concat(New String() {"party_ref"}).ToArray()
        ' Allow receives the final combined list, before any other field of the body is read.
        Allow(body, "", bodyFields)
        ' An offline receipt additionally carries capture metadata, valid only in
        ' the field and value combination the client's offline queue writes
        Dim offline As OfflineCapture = If(isReceipt, OfflineOf(body), Nothing)
        ' This runs before any reference resolution, so a duplicate returns early with nothing
        ' prepared or saved.
        If offline IsNot Nothing Then
            Demand(user, SilaPermissionCatalog.DocumentPermissionKey(kind, "access"), "kind")
            ' The request row must carry the ref before OfflineDuplicate runs, because that lookup
            ' excludes this request by RequestID and compares its PayloadHash.
            StampOffline(c, tx, request, offline)
            Dim done As Outcome = OfflineDuplicate(c, tx, request, offline, LockFamilyInvoice, kind)
            If done IsNot Nothing Then Return done
        End If
        ' account_ref is resolved before party_ref; both receive offline, which is Nothing for
        ' online requests.
        ResolveHeaderRef(c, tx, request, body, offline, "account_ref")
        ResolveHeaderRef(c, tx, request, body, offline, "party_ref")
        ' The line-item resolver exists only for offline captures. Online saves pass Nothing to
        ' PrepareInvoice.
        Dim updateBankLine As Action(Of JObject, String) =
            If(offline Is Nothing, Nothing, Sub(jl, jp) ResolveLineItemRef(c, tx, request, jl, offline, jp))
        Dim hotelSheet As DataRow = HotelSheetOf(c, tx, user, body, kind)
        Dim stay As HotelStay = Nothing
        If hotelSheet IsNot Nothing Then
            stay = ReadHotelStay(body)
            DesktopHotelBooking(c, tx, body, stay)
            ' NormalizeHotelLines is skipped only when a stay was read and its BookingNamed flag
            ' is set.
            If stay Is Nothing OrElse Not stay.BookingNamed Then NormalizeHotelLines(c, tx, body, stay)
        ElseIf body("hotel") IsNot Nothing Then
            ' A "hotel" field without a hotel sheet is rejected unless DesktopWaits returns True.
            If Not DesktopWaits("WEB_ROOM_UNAVAILABLE", "hotel") Then _
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "hotel")
        End If
        ' The eighth argument is True only for offline captures whose kind is not 2, or kind 2
        ' when IsDesktopRow accepts the request.
        Dim prepared As PreparedInvoice = PrepareInvoice(
            c, tx, user, body, kind, 0, Nothing, offline IsNot Nothing AndAlso (kind <> 2 OrElse IsDesktopRow(request)), updateBankLine,
            HeaderOrderSent(body), DesktopCapturedUtc(request))
        ' Shortages are computed from the prepared draft now, but ApplyAutoPurchase only uses them
        ' at the end, once the saved FatoraID exists.
        Dim shortages As List(Of AutoPurchaseShortage) =
            AutoPurchaseShortages(c, tx, user, kind, prepared.SheetRow, prepared.Draft)
        ' DemandHotelStay runs after preparation because it needs the draft and its SheetId.
        If hotelSheet IsNot Nothing Then _
            DemandHotelStay(c, tx, user, stay, True, prepared.Draft, prepared.Draft.SheetId, 0)

        Dim header As InvoiceHeaderPatch = ReadInvoiceHeaderV2(c, tx, user, body, kind, prepared.SheetRow, Nothing)
        Dim desktopBranch As DesktopBranchPatch = ReadDesktopBranchPatch(c, tx, user, body, kind, prepared.SheetRow)
        If desktopBranch IsNot Nothing Then
            If desktopBranch.PriceType.HasValue Then prepared.Draft.FatoraSarType = desktopBranch.PriceType.Value
            ' A positive cash box replaces the prepared one. A stated but non-positive cash box on
            ' a draft with an account clears TreeID_Khazena instead.
            If desktopBranch.CashBox > 0 Then
                prepared.CashBox = desktopBranch.CashBox
            ElseIf desktopBranch.CashBoxStated AndAlso prepared.Draft.AccountId > 0 Then
                header.Columns("TreeID_Khazena") = 0
            End If
            ' The desktop columns are copied last, so they overwrite same-named header columns,
            ' including the TreeID_Khazena value set just above.
            For Each column As KeyValuePair(Of String, Object) In desktopBranch.Columns : header.Columns(column.Key) = column.Value : Next
        End If
        ' This runs after the desktop columns, so FatoraType 3 wins over any FatoraType they
        ' carried.
        If DesktopInTransitPurchase(body, kind) Then header.Columns("FatoraType") = 3
        DefaultExpenseAccount(prepared.SheetRow, kind, header)
        ApplyHeaderCostCenter(c, tx, user, header, prepared.Draft)
        Dim headerDims As DocDims = ResolveDimensions(c, tx, user, body, "", Nothing)

        ' The budget check applies only to posting kind 1 documents. The amount is the sum of
        ' ItemCost times Kmia: lines of 10×3 and 5×2 give 40.
        If prepared.Post AndAlso kind = 1 Then DemandInvoiceBudget(c, tx, user, headerDims, prepared.Draft.Items.Sum(Function(l) l.ItemCost * l.Kmia), 0, 0, "project_item_id")

        Dim review As DesktopReview = ReviewDesktopDocument(c, tx, request, body)
        ' Without a review, effectiveDate stays Nothing and the save gets no effective date.
        Dim effectiveDate As Date? = If(review Is Nothing, CType(Nothing, Date?), review.EffectiveDate)

        Dim shift As Long = OpenShift(c, tx, user, review)
        If review IsNot Nothing Then DesktopSerialReview(c, tx, kind, prepared.Draft, review)
        ' Any review reason keeps the document unposted and records the reasons in
        ' prepared.Review.
        If review IsNot Nothing AndAlso review.Reasons.Count > 0 Then
            prepared.Review.AddRange(review.Reasons)
            prepared.Post = False
        End If
        ' A reviewed document that would still post, with line totals summing to 0, goes to
        ' review. It is exempt only when kind is not 2, the cost sum is nonzero and
        ' ContinuousInventory holds. Kind 1 with totals 0 and cost 40 under continuous inventory
        ' still posts; kind 2 with the same lines is flagged.
        If review IsNot Nothing AndAlso prepared.Post AndAlso _
           prepared.Draft.Items.Sum(Function(l) l.LineTotal) = 0D AndAlso _
           Not (kind <> 2 AndAlso prepared.Draft.Items.Sum(Function(l) l.ItemCost * l.Kmia) <> 0D AndAlso ContinuousInventory(c, tx)) Then
            prepared.Review.Add(New SilaWebRejection(DesktopFreeDocumentCode, "lines"))
            prepared.Post = False
        End If
        Dim marble As JObject = ReadDesktopMarble(body, kind)
        ' A marble block always forces an unposted save.
        If marble IsNot Nothing Then prepared.Post = False
        ' The Post flag passed here is the one in force at save time. The checks below can still
        ' clear prepared.Post afterwards, and only the outcome reflects that.
        Dim result As VelratoInvoiceEntrySaveResult = SilaInvoiceEntryService.SaveWebInvoice(
            c, tx, prepared.Draft, CInt(user.UserNo), prepared.Post, shift, prepared.CashBox,
            prepared.CreditSale, prepared.CardTreeID, prepared.CardAmount, header.Columns, prepared.Expenses, effectiveDate,
            desktopBranch?.RepRows, desktopBranch?.Asserted)

        ' extra is used only by CompleteOffline, as additional properties in the offline result
        ' JSON.
        Dim extra As JObject = DesktopAssertedExtra(result)
        ' Asserted totals that differ from the computed ones, or a refused posting, add a review
        ' reason and mark the outcome unposted.
        If result.TotalsDiffer IsNot Nothing Then
            prepared.Review.Add(New SilaWebRejection(DesktopTotalsDifferCode, "asserted_totals"))
            prepared.Post = False
        End If
        If result.PostingRefused IsNot Nothing Then
            prepared.Review.Add(New SilaWebRejection(DesktopPostingRefusedCode, result.PostingRefused))
            prepared.Post = False
        End If

        ' Tagging, due dates and delivery dates all need the saved DocumentType and FatoraID, so
        ' they must follow the save.
        TagInvoice(c, tx, result.DocumentType, result.FatoraID, headerDims, False)
        ' A due date is derived only when the header did not already carry EstehqaqDate.
        If Not header.Has("EstehqaqDate") Then ApplyDueDate(c, tx, user, prepared.SheetRow, kind, result.DocumentType, result.FatoraID, prepared.Draft.AccountId)
        ApplyDeliveryDate(c, tx, body, kind, result.DocumentType, result.FatoraID, False)

        ' Only kind 1 documents whose sheet has Fatora_Hajez equal to 1 are marked.
        If kind = 1 AndAlso NumberOf(prepared.SheetRow, "Fatora_Hajez") = 1 Then MarkReservation(c, tx, result.DocumentType, result.FatoraID)
        If stay IsNot Nothing Then ApplyHotelStay(c, tx, stay, result.DocumentType, result.FatoraID)

        ' Car and barcode state is recorded only for kinds 1 and 3.
        If kind = 1 OrElse kind = 3 Then SilaInvoiceEntryService.ApplyWebCarStateForDocument(c, tx, CInt(user.UserNo), result.DocumentType, result.FatoraID, SilaInvoiceEntryService.WebCarStateMode.Saved)
        If kind = 1 OrElse kind = 3 Then SilaInvoiceEntryService.ApplyWebBarcodeStateForDocument(c, tx, CInt(user.UserNo), result.DocumentType, result.FatoraID, SilaInvoiceEntryService.WebBarcodeStateMode.Saved)
        DesktopKeepSlabsSoldElsewhere(c, tx, prepared.Draft, result.DocumentType, result.FatoraID)
        WriteSerialHistory(c, tx, user, prepared, result)
        WriteMaintenanceHistory(c, tx, user, prepared.SheetRow, result, prepared.Maintenance)
        ' The marble write receives the review list, including reasons added after the save.
        If marble IsNot Nothing Then WriteDesktopMarble(c, tx, request, offline, marble, body, result, prepared.Review)

        ' Posted reports prepared.Post after every downgrade above, not necessarily the value
        ' passed to the save.
        Dim savedOutcome As New Outcome With {.SheetID = result.DocumentType, .DocumentID = result.FatoraID, .DocumentNo = result.DocumentNo,
            .QaidID = result.QaidID, .Posted = prepared.Post}
        ' CompleteOffline overwrites ResultCode and ResultJson on savedOutcome, so those fields
        ' are set only for offline captures.
        If offline IsNot Nothing Then CompleteOffline(c, tx, offline, "TblFatora", "FatoraID", result.FatoraID, result.DocumentType, prepared.Review, savedOutcome, DesktopAssertedJson(review, extra))

        ApplyAutoPurchase(c, tx, user, body, shortages, result.DocumentType, result.FatoraID, savedOutcome)
        Return savedOutcome
    End Function

    ''' <summary>
    ''' Returns Nothing when the "offline" key is missing or JSON null. Any other non-object value
    ''' is rejected. Device must be 2–3 digits, and ref must be digits, a hyphen, then digits equal
    ''' to the device. With device "07", ref "1542-07" passes, while "1542-7" fails the pattern and
    ''' "1542-08" fails the suffix check.
    ''' </summary>
    Private Shared Function OfflineOf(body As JObject) As OfflineCapture
        Dim token As JToken = body("offline")
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return Nothing
        Dim capture As JObject = TryCast(token, JObject)
        If capture Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        Allow(capture, "offline.", OfflineKeyNames())
        DesktopNumberRead(body, capture)
        DesktopShiftRead(capture)
        Dim device As String = Text(capture, "device", 3, "offline.device")
        Dim offlineRef As String = Text(capture, "ref", 40, "offline.ref")
        Dim capturedText As String = Text(capture, "captured_utc", 40, "offline.captured_utc")
        If Not Regex.IsMatch(device, "^[0-9]{2,3}$") Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline.device")
        End If
        If Not Regex.IsMatch(offlineRef, "^[0-9]{1,30}-[0-9]{2,3}$") OrElse Not offlineRef.EndsWith("-" & device, StringComparison.Ordinal) Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline.ref")
        End If
        Dim capturedUtc As DateTime
        ' A timestamp without an offset is taken as UTC. One with an offset is converted, so a
        ' +03:00 value is stored three hours earlier.
        If Not DateTime.TryParse(capturedText, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, capturedUtc) Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline.captured_utc")
        End If
        Return New OfflineCapture With {.Ref = offlineRef, .Device = device, .CapturedUtc = capturedUtc}
    End Function

    ''' <summary>
    ''' This only acts when the request table has an OfflineRef column. The first call stores
    ''' device, ref and capture time, and the update applies only while the stored ref is still
    ''' NULL. Later calls for the same request must repeat the same ref and device, compared
    ''' ordinally, or they are rejected. The capture time is not compared.
    ''' </summary>
    Private Shared Sub StampOffline(c As SqlConnection, tx As SqlTransaction, request As DataRow, offline As OfflineCapture)
        DesktopNumberReview(c, tx, request)
        If request.Table.Columns.Contains("OfflineRef") Then
            If IsDBNull(request("OfflineRef")) Then
                VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.Request SET OfflineDevice=@d,OfflineRef=@r,CapturedUtc=@u WHERE RequestID=@id AND OfflineRef IS NULL",
                    New Object() {"@d", offline.Device, "@r", offline.Ref, "@u", offline.CapturedUtc, "@id", DirectCast(request("RequestID"), Guid)})
                Return
            End If
            If Not String.Equals(Convert.ToString(request("OfflineRef"), CultureInfo.InvariantCulture), offline.Ref, StringComparison.Ordinal) OrElse
               Not String.Equals(Convert.ToString(request("OfflineDevice"), CultureInfo.InvariantCulture), offline.Device, StringComparison.Ordinal) Then
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Earlier requests with the same device, ref and Kind are searched first, limited to done or
    ''' awaiting_approval rows that produced a document. An exact PayloadHash match is preferred,
    ''' then the earliest row with no hash; if neither exists, the ref is a conflict. When this
    ''' request has no hash, the earliest row by ProcessedUtc is used.
    ''' </summary>
    Private Shared Function OfflineDuplicate(c As SqlConnection, tx As SqlTransaction, request As DataRow, offline As OfflineCapture, family As String, kind As Integer) As Outcome
        Dim found As DataTable = Nothing
        Dim pick As Integer = 0
        Dim payloadHash As Object = If(request.Table.Columns.Contains("PayloadHash"), request("PayloadHash"), DBNull.Value)
        If request.Table.Columns.Contains("OfflineRef") Then
            ' Without a ResultJson column a NULL column of that name is selected, so the
            ' ResultJson check below finds the column and skips it as null.
            Dim resultColumn As String = If(request.Table.Columns.Contains("ResultJson"), "ResultJson", "CAST(NULL AS nvarchar(max)) ResultJson")
            found = VelratoStoreRepository.Table(c, tx, "SELECT TOP(20) State,ISNULL(SheetID,0) SheetID,ISNULL(DocumentID,0) DocumentID,ISNULL(DocumentNo,N'') DocumentNo,ISNULL(QaidID,0) QaidID," & resultColumn & ",PayloadHash FROM sila_web.Request WITH(UPDLOCK,HOLDLOCK) WHERE OfflineDevice=@d AND OfflineRef=@r AND Kind=@k AND RequestID<>@id AND State IN('done','awaiting_approval') AND ISNULL(DocumentID,0)>0 ORDER BY ProcessedUtc",
                New Object() {"@d", offline.Device, "@r", offline.Ref, "@k", CStr(request("Kind")), "@id", DirectCast(request("RequestID"), Guid)})
            If found.Rows.Count > 0 AndAlso Not IsDBNull(payloadHash) Then
                Dim matchRow As Integer = -1
                Dim legacyRow As Integer = -1
                For i As Integer = 0 To found.Rows.Count - 1
                    Dim rowHash As Object = found.Rows(i)("PayloadHash")
                    If IsDBNull(rowHash) Then
                        If legacyRow < 0 Then legacyRow = i
                    ElseIf DirectCast(rowHash, Byte()).SequenceEqual(DirectCast(payloadHash, Byte())) Then
                        matchRow = i
                        Exit For
                    End If
                Next
                If matchRow >= 0 Then
                    pick = matchRow
                ElseIf legacyRow >= 0 Then
                    pick = legacyRow
                Else
                    Throw New SilaWebRejection("WEB_OFFLINE_REF_CONFLICT", "offline")
                End If
            End If
        End If
        ' When no request matched, invoices and receipts fall back to their document table. There
        ' the ref alone is matched, not the device, filtered by the sheet's DocumentType, ignoring
        ' deleted rows and taking the lowest id.
        If found Is Nothing OrElse found.Rows.Count = 0 Then
            If family = LockFamilyInvoice OrElse family = LockFamilyReceipt Then
                Dim docTable As String = If(family = LockFamilyInvoice, "TblFatora", "TblEsal")
                Dim docIdColumn As String = If(family = LockFamilyInvoice, "FatoraID", "EsalID")
                ' The COL_LENGTH guard runs the lookup only when the document table has an
                ' OfflineRef column. DocumentWait=1 maps to awaiting_approval, anything else to
                ' done.
                found = VelratoStoreRepository.Table(c, tx, "IF COL_LENGTH(N'dbo." & docTable & "',N'OfflineRef') IS NOT NULL EXEC sys.sp_executesql N'SELECT TOP(1) CASE WHEN ISNULL(d.DocumentWait,0)=1 THEN ''awaiting_approval'' ELSE ''done'' END State,d.DocumentType SheetID,d." & docIdColumn & " DocumentID,ISNULL(d.DocumentNo,N'''') DocumentNo,ISNULL(d.QaidID,0) QaidID FROM dbo." & docTable & " d WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s ON s.SheetID=d.DocumentType WHERE d.OfflineRef=@r AND s.DocumentType=@k AND ISNULL(d.Del,0)<>1 ORDER BY d." & docIdColumn & "',N'@r nvarchar(40),@k bigint',@r=@r,@k=@k",
                    New Object() {"@r", offline.Ref, "@k", kind})
            End If
        End If
        If found Is Nothing OrElse found.Rows.Count = 0 Then Return Nothing

        ' Document-table rows carry no PayloadHash, so hashes are checked on requests that point
        ' at the same document. No such requests, a null hash or an equal hash all accept;
        ' anything else is a conflict.
        If Not found.Columns.Contains("PayloadHash") AndAlso Not IsDBNull(payloadHash) Then
            Dim hashes As DataTable = VelratoStoreRepository.Table(c, tx, "SELECT PayloadHash FROM sila_web.Request WHERE SheetID=@s AND DocumentID=@d AND Kind=@k AND RequestID<>@id AND State IN('done','awaiting_approval')",
                New Object() {"@s", Convert.ToInt64(NumberOf(found.Rows(0), "SheetID")), "@d", Convert.ToInt64(NumberOf(found.Rows(0), "DocumentID")), "@k", CStr(request("Kind")), "@id", DirectCast(request("RequestID"), Guid)})
            If hashes.Rows.Count > 0 Then
                Dim matched As Boolean = False
                For Each hashRow As DataRow In hashes.Rows
                    If IsDBNull(hashRow("PayloadHash")) OrElse DirectCast(hashRow("PayloadHash"), Byte()).SequenceEqual(DirectCast(payloadHash, Byte())) Then
                        matched = True
                        Exit For
                    End If
                Next
                If Not matched Then
                    Throw New SilaWebRejection("WEB_OFFLINE_REF_CONFLICT", "offline")
                End If
            End If
        End If
        Dim row As DataRow = found.Rows(pick)
        ' While classification is engaged, the referenced document must exist exactly once and not
        ' be deleted, or the duplicate is reported as not found.
        If family = LockFamilyInvoice OrElse family = LockFamilyReceipt OrElse family = "journal" OrElse family = "financialtxn" Then
            If ClassificationEngaged(c, tx) Then
                Dim countTable As String = If(family = LockFamilyInvoice, "TblFatora", If(family = LockFamilyReceipt, "TblEsal", If(family = "journal", "TblQaidNo", "TblFinancialTxn")))
                Dim countIdColumn As String = If(family = LockFamilyInvoice, "FatoraID", If(family = LockFamilyReceipt, "EsalID", If(family = "journal", "DocumentID", "FinancialTxnID")))
                If CountOf(c, tx, "SELECT COUNT(*) FROM dbo." & countTable & " WHERE DocumentType=@s AND " & countIdColumn & "=@id AND ISNULL(Del,0)<>1",
                           New Object() {"@s", Convert.ToInt64(NumberOf(row, "SheetID")), "@id", Convert.ToInt64(NumberOf(row, "DocumentID"))}) <> 1 Then
                    Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
                End If
            End If
        End If
        Dim state As String = Convert.ToString(row("State"), CultureInfo.InvariantCulture)
        Dim json As JObject = OfflineJson(offline)
        json.Add("duplicate_of", New JObject(New JProperty("sheet_id", Convert.ToInt64(NumberOf(row, "SheetID"))),
                                             New JProperty("document_id", Convert.ToInt64(NumberOf(row, "DocumentID")))))
        ' ids are copied from the earlier result when it parses. Malformed JSON is ignored and the
        ' outcome goes out without ids.
        If found.Columns.Contains("ResultJson") AndAlso Not IsDBNull(row("ResultJson")) Then
            Try
                Dim ids As JObject = TryCast(JObject.Parse(Convert.ToString(row("ResultJson"), CultureInfo.InvariantCulture))("ids"), JObject)
                If ids IsNot Nothing Then json.Add("ids", ids)
            Catch ex As JsonException
            End Try
        End If
        Dim duplicate As New Outcome()
        duplicate.State = state
        duplicate.SheetID = Convert.ToInt64(NumberOf(row, "SheetID"))
        duplicate.DocumentID = Convert.ToInt64(NumberOf(row, "DocumentID"))
        duplicate.DocumentNo = Convert.ToString(row("DocumentNo"), CultureInfo.InvariantCulture)
        duplicate.QaidID = Convert.ToInt64(NumberOf(row, "QaidID"))
        ' Only a done state counts as posted; awaiting_approval returns Posted False.
        duplicate.Posted = state = "done"
        duplicate.NoSideEffects = True
        duplicate.ResultCode = "WEB_OFFLINE_DUPLICATE"
        duplicate.ResultJson = json.ToString(Formatting.None)
        Return duplicate
    End Function

    ''' <summary>
    ''' Seconds precision with a literal Z; fractional seconds are dropped.
    ''' </summary>
    Private Shared Function OfflineJson(offline As OfflineCapture) As JObject
        Return New JObject(New JProperty("offline", New JObject(
            New JProperty("ref", offline.Ref),
            New JProperty("device", offline.Device),
            New JProperty("captured_utc", offline.CapturedUtc.ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", CultureInfo.InvariantCulture)))))
    End Function

    Private Shared Sub CompleteOffline(c As SqlConnection, tx As SqlTransaction, offline As OfflineCapture, table As String, idColumn As String,
                                       documentId As Long, sheetId As Long, review As List(Of SilaWebRejection), target As Outcome,
                                       Optional extra As JObject = Nothing)
        ' Writing the ref onto the document row is what lets a later OfflineDuplicate find this
        ' document through its fallback lookup.
        VelratoStoreRepository.Exec(c, tx, "IF COL_LENGTH(N'dbo." & table & "',N'OfflineRef') IS NOT NULL EXEC sys.sp_executesql N'UPDATE dbo." & table & " SET OfflineRef=@r WHERE " & idColumn & "=@d AND DocumentType=@s',N'@r nvarchar(40),@d bigint,@s bigint',@r=@r,@d=@d,@s=@s",
            New Object() {"@r", offline.Ref, "@d", documentId, "@s", sheetId})
        Dim json As JObject = OfflineJson(offline)
        ' JObject.Add throws on an existing name, so extra must not carry "offline" or "review".
        If extra IsNot Nothing Then
            For Each prop As JProperty In extra.Properties()
                json.Add(prop.Name, prop.Value)
            Next
        End If
        Dim reviewList As New JArray()
        For Each rejection As SilaWebRejection In review
            reviewList.Add(New JObject(New JProperty("code", rejection.Code), New JProperty("field", rejection.Field)))
        Next
        json.Add("review", reviewList)
        ' ResultCode is the first review code, or "offline" when there is no review reason.
        target.ResultCode = If(review.Count > 0, review(0).Code, "offline")
        target.ResultJson = json.ToString(Formatting.None)
    End Sub

End Class
