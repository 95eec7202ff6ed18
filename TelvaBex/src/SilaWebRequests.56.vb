' Validates and applies the desktop-specific parts of a web request envelope: links to earlier
' documents by offline reference or by sheet and document ids, branch line overrides, asserted
' totals, an embedded account transaction and a sketch. DesktopBranchLinks and DesktopHotelBooking
' both resolve links through DesktopLinkTarget, and its result code decides whether they copy the
' linked ids into a patch or stay. Malformed input raises SilaWebRejection with the JSON path of
' the field, while some conditions are passed to DesktopWaits instead. Several entry points do
' nothing unless the shared desktopRequestActive flag is set. DesktopTakeAccountTxn reads an
' account transaction early, and DesktopRecordAccountTxn records it later only once an outcome
' carries document ids, using the same connection and transaction.
Imports System.Diagnostics.CodeAnalysis
Imports System.Globalization
Imports System.Net.Http
Imports System.Security
Imports System.Text
Imports System.Web
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports ZaldaTor.Core

Partial Public NotInheritable Class SilaWebRequests


    ''' <summary>
    ''' TOP(1) takes the best state for a device and reference: 'done' first, then
    ''' 'awaiting_approval', then 'pending' or 'processing' tied, then any other state. Ties go to
    ''' the newest ReceivedUtc. Only document-creating request kinds count.
    ''' </summary>
    Const DesktopLinkRefSql As String = "SELECT TOP(1) State,ISNULL(SheetID,0) SheetID,ISNULL(DocumentID,0) DocumentID " &
        "FROM sila_web.Request WHERE Origin='desktop' AND OfflineDevice=@d AND OfflineRef=@r " &
        "AND Kind IN('sale.invoice','sale.return','purchase.invoice','purchase.return','sale.quotation','sale.supplyorder','purchase.quotation','purchase.order','stock.transfer','stock.issue','stock.receipt','stock.opening','manufacturing.create') " &
        "ORDER BY CASE State WHEN 'done' THEN 0 WHEN 'awaiting_approval' THEN 1 WHEN 'pending' THEN 2 WHEN 'processing' THEN 2 ELSE 3 END,ReceivedUtc DESC"

    ''' <summary>
    ''' Resolves a link named either by an offline reference (refName) or by a direct id pair
    ''' (idName plus sheetName) inside holder. Returns 0 when neither is given. It returns 1 when
    ''' the target document exists, is not deleted, has a sheet type in kinds, and is not waiting.
    ''' It returns 2 when such a document is waiting, and 3 when nothing usable is found; both of
    ''' these also report through DesktopWaits. kinds is placed verbatim inside the SQL IN(...) list
    ''' as comma-separated sheet DocumentType values.
    ''' </summary>
    Private Shared Function DesktopLinkTarget(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, body As JObject,
                                      holder As JObject, refName As String, idName As String, sheetName As String, path As String,
                                      kinds As String, ByRef docSheet As Long, ByRef docId As Long) As Integer

        ' Outputs are cleared first, so callers that reuse the same variables across several links
        ' never see a previous link's ids.
        docSheet = 0 : docId = 0
        Dim direct As Long = If(Present(holder, idName), Id(holder, idName, path & idName, False), 0)

        If Present(holder, refName) Then
            ' A reference and a positive direct id together are rejected as an ambiguous envelope.
            If direct > 0 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & refName)

            Dim off = TryCast(body("offline"), JObject)
            ' The device comes from the request body, not from holder, so hotel links nested under
            ' "hotel" still use the top-level offline block.
            Dim dev As String = If(off Is Nothing OrElse off("device") Is Nothing, "", Convert.ToString(off("device"), CultureInfo.InvariantCulture))

            Dim ref As String = Text(holder, refName, 40, path & refName)
            ' The reference must be 1–30 digits, a dash, then 2–3 digits, and must end in "-" plus
            ' the device. For example, "1042-07" passes only when offline.device is "07".
            If dev = "" OrElse Not System.Text.RegularExpressions.Regex.IsMatch(ref, "^[0-9]{1,30}-[0-9]{2,3}$") OrElse Not ref.EndsWith("-" & dev, StringComparison.Ordinal) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & refName)

            Dim own = VelratoStoreRepository.Table(c, tx, DesktopLinkRefSql, "@d", dev, "@r", ref)

            If own.Rows.Count = 0 Then
                ' Fallback when no desktop request carries this reference: it looks for a stored
                ' document tagged with the same OfflineRef. Running the statement through
                ' sp_executesql behind COL_LENGTH means it is compiled only when that column
                ' exists.
                Dim promoted = VelratoStoreRepository.Table(c, tx, "IF COL_LENGTH(N'dbo.TblFatora',N'OfflineRef') IS NOT NULL EXEC sys.sp_executesql N'SELECT TOP(1) DocumentType SheetID,FatoraID DocumentID FROM dbo.TblFatora WHERE OfflineRef=@r AND ISNULL(Del,0)=0 ORDER BY FatoraID',N'@r nvarchar(40)',@r=@r", "@r", ref)
                ' Zero or several matches leave the link undecidable, so the request is rejected
                ' with the offline dependency code.
                If promoted.Rows.Count <> 1 Then Throw New SilaWebRejection(OfflineDependencyCode, path & refName)
                docSheet = CLng(NumberOf(promoted.Rows(0), "SheetID")) : docId = CLng(NumberOf(promoted.Rows(0), "DocumentID"))

            Else
                Dim st As String = Convert.ToString(own.Rows(0)("State"), CultureInfo.InvariantCulture)
                ' An earlier request that has not finished yet blocks this one, and no document id
                ' is available.
                If st = "pending" OrElse st = "processing" Then Throw New SilaWebRejection(OfflineDependencyCode, path & refName)
                ' Any other state, or a finished request with no DocumentID, leaves both outputs
                ' at 0, so the code below ends in the missing case, which returns 3.
                If (st = "done" OrElse st = "awaiting_approval") AndAlso
            NumberOf(own.Rows(0), "DocumentID") > 0 Then
                    docSheet = CLng(NumberOf(own.Rows(0), "SheetID")) : docId = CLng(NumberOf(own.Rows(0), "DocumentID"))
                End If
            End If

        ElseIf direct > 0 Then
            ' A direct document id needs a positive sheet id beside it.
            docSheet = Id(holder, sheetName, path & sheetName, False)
            If docSheet <= 0 Then Throw New SilaWebRejection("WEB_ID_REQUIRED", path & sheetName)

            docId = direct
        Else
            Return 0
        End If

        If docSheet > 0 AndAlso docId > 0 Then
            ' Confirms the target is a live document whose sheet type is one of kinds.
            ' DocumentWait=1 is what distinguishes result 2 from result 1.
            Dim row = VelratoStoreRepository.Table(c, tx, "SELECT ISNULL(f.DocumentWait,0) Waiting " &
                "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
                "WHERE f.FatoraID=@f AND f.DocumentType=@s AND ISNULL(f.Del,0)=0 AND s.DocumentType IN(" & kinds & ")", "@f", docId, "@s", docSheet)

            If row.Rows.Count = 1 Then
                If NumberOf(row.Rows(0), "Waiting") <> 1 Then Return 1
                ' The reported field is the reference when one was given, otherwise the id field,
                ' both prefixed with path.
                DesktopWaits(DesktopLinkWaitingCode, path & If(Present(holder, refName), refName, idName))
                Return 2
            End If
        End If

        ' Outputs are zeroed again so that a row found in the request log but absent or filtered
        ' out here does not leak ids to the caller.
        docSheet = 0
        docId = 0
        DesktopWaits(DesktopLinkMissingCode, path & If(Present(holder, refName), refName, idName))
        Return 3
    End Function

    ''' <summary>
    ''' Fills header link columns of patch from the order_* fields (main link) and the source_*
    ''' fields (lines link). Each group is handled only if at least one of its keys is present, and
    ''' each is gated by the header fields that InvoiceHeaderV2Writable reports as writable for this
    ''' sheet and kind.
    ''' </summary>
    Private Shared Sub DesktopBranchLinks(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
                                  user As WebUser, body As JObject, kind As Integer, sh As DataRow, patch As DesktopBranchPatch)

        Dim main = System.Linq.Enumerable.Any({"order_kind", "order_sheet_id", "order_document_id", "order_document_ref"}, Function(n) body.ContainsKey(n))
        Dim linesLink = System.Linq.Enumerable.Any({"source_sheet_id", "source_document_id", "source_document_ref"}, Function(n) body.ContainsKey(n))
        If Not (main OrElse linesLink) Then Return

        Dim have As New HashSet(Of String)(InvoiceHeaderV2Writable(c, tx, user, sh, kind), StringComparer.Ordinal)
        Dim sheet As Long, docNo As Long

        If main Then
            Dim orderKind = body("order_kind")
            ' order_kind must be a JSON integer, 17 or 18. Strings such as "17" are rejected.
            If orderKind Is Nothing OrElse orderKind.Type <> JTokenType.Integer OrElse CInt(orderKind) < 17 OrElse CInt(orderKind) > 18 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "order_kind")
            Dim ordk As Integer = CInt(orderKind)
            ' An unwritable field, or an order kind that differs from OrderKindForInvoice(kind),
            ' is reported as a missing link rather than rejected.
            If Not have.Contains("order_kind") OrElse ordk <> OrderKindForInvoice(kind) Then
                DesktopWaits(DesktopLinkMissingCode, "order_kind")
            Else
                Dim lk As Integer = DesktopLinkTarget(c, tx, body, body, "order_document_ref", "order_document_id", "order_sheet_id", "", ordk.ToString(CultureInfo.InvariantCulture), sheet, docNo)
                ' Results 1 and 2 both carry ids, so a waiting target is still linked; result 3
                ' leaves the patch untouched.
                If lk <= 2 AndAlso docNo > 0 Then
                    ' Order kind 17 is stored as type 0 and 18 as type 1.
                    patch.Columns("FatoraGarmetraPayShraType") = If(ordk = 17, 0, 1)
                    patch.Columns("FatoraGarmetraDocumentType") = sheet
                    patch.Columns("FatoraGarmetraPayShraID") = docNo
                End If
            End If
        End If

        If linesLink Then
            ' Writability of the whole lines link is decided by source_sheet_id alone. The waiting
            ' report names source_document_id.
            If Not have.Contains("source_sheet_id") Then
                DesktopWaits(DesktopLinkMissingCode, "source_document_id")
                Return
            End If

            ' For kind 15 the source must have sheet type 1 and is stored with type 0. For any
            ' other kind it needs sheet type 2 and is stored with type 1.
            Dim lk As Integer = DesktopLinkTarget(c, tx, body, body, "source_document_ref", "source_document_id", "source_sheet_id", "", If(kind = 15, "1", "2"), sheet, docNo)
            If lk <= 2 AndAlso docNo > 0 Then
                patch.Columns("FatoraDocumentType") = sheet
                patch.Columns("FatoraPayShraID") = docNo
                patch.Columns("FatoraPayShraType") = If(kind = 15, 0, 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Links a hotel stay to a booking document named under body.hotel. Field paths get the
    ''' "hotel." prefix, and only sheet type 1 qualifies.
    ''' </summary>
    Private Shared Sub DesktopHotelBooking(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
                                   body As JObject, stay As HotelStay)

        If stay Is Nothing OrElse Not desktopRequestActive Then Return

        Dim h = TryCast(body("hotel"), JObject)
        If h Is Nothing OrElse Not (System.Linq.Enumerable.Any({"booking_sheet_id", "booking_document_id", "booking_ref"}, Function(n) h.ContainsKey(n))) Then Return

        ' BookingNamed is set as soon as any booking key appears, even when the link then resolves
        ' to nothing.
        stay.BookingNamed = True
        Dim sheet As Long, doc As Long
        Dim lk As Integer = DesktopLinkTarget(c, tx, body, h, "booking_ref", "booking_document_id", "booking_sheet_id", "hotel.", "1", sheet, doc)
        If lk <= 2 AndAlso doc > 0 Then
            stay.BookingSheet = sheet : stay.BookingId = doc
        End If
    End Sub

    ''' <summary>
    ''' Reads a required non-negative amount with at most scale decimals and no more than max.
    ''' Strings accept only digits and one decimal point, with no sign, exponent or grouping. For
    ''' example, with scale 2, "12.30" passes, but "12.345" rounds to 12.34, which differs from the
    ''' input, so it is rejected.
    ''' </summary>
    Private Shared Function DesktopScaled(holder As JObject, name As String, field As String, scale As Integer, max As Decimal) As Decimal

        Dim tok = holder(name)
        If tok Is Nothing OrElse tok.Type = JTokenType.Null Then Throw New SilaWebRejection("WEB_AMOUNT_REQUIRED", field)

        Dim v As Decimal
        If tok.Type = JTokenType.String Then
            If Not Decimal.TryParse(CType(tok, String), NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, v) Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", field)

        ElseIf tok.Type = JTokenType.Integer OrElse tok.Type = JTokenType.Float Then
            v = tok.Value(Of Decimal)()

        Else
            Throw New SilaWebRejection("WEB_AMOUNT_INVALID", field)
        End If

        If v < 0 OrElse v > max OrElse v <> Math.Round(v, scale) Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", field)

        Return v
    End Function

    Private Shared Function DesktopBranchCashBox(body As JObject) As Integer
        ' Returns 0 both outside desktop requests and when the key is absent.
        If Not desktopRequestActive OrElse body("cash_box_id") Is Nothing Then Return 0

        Return Id(body, "cash_box_id", "cash_box_id", True)
    End Function

    ''' <summary>
    ''' Returns DBNull for a JSON null or for text that is blank after trimming, otherwise the
    ''' trimmed string. The length limit applies before trimming.
    ''' </summary>
    Private Shared Function BranchText(container As JObject, name As String, max As Integer) As Object
        Dim tok = container(name)
        If tok.Type = JTokenType.Null Then Return DBNull.Value

        If tok.Type <> JTokenType.String OrElse CStr(tok).Length > max Then Throw New SilaWebRejection("WEB_TEXT_INVALID", name)

        Dim text = CStr(tok).Trim()
        ' The CType gives both branches of If the common type Object.
        Return If(text.Length = 0, CType(DBNull.Value, Object), text)
    End Function

    Private Shared Function BranchAccount(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction,
                                          container As JObject, name As String, field As String) As Integer

        ' The account must be a live leaf of dbo.TblTree: not deleted and with no non-deleted
        ' child. A failing account goes to DesktopWaits, but its id is still returned; ids of 0 or
        ' less skip the check.
        Dim acc As Integer = Id(container, name, field, True)

        If acc > 0 AndAlso
           CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblTree t " &
                           "WHERE t.TreeID=@a AND ISNULL(t.Del,0)=0 " &
                             "AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k " &
                                           "WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0)",
                   "@a", acc) <> 1 Then

            DesktopWaits("WEB_ACCOUNT_UNAVAILABLE", field)
        End If

        Return acc
    End Function

    ''' <summary>
    ''' Parses the number at the start of text. For example, "12.5kg" gives 12.5, ".5" gives 0.5,
    ''' and "7.x" gives 7. Nothing, no leading number, or a value outside the Decimal range gives 0.
    ''' </summary>
    Private Shared Function LeadingBranchNumber(text As String) As Decimal
        Dim m = System.Text.RegularExpressions.Regex.Match(If(text, "").Trim(), "^[-+]?\d*\.?\d+")
        Dim v As Decimal

        Return If(m.Success AndAlso Decimal.TryParse(m.Value, NumberStyles.Float, CultureInfo.InvariantCulture, v), v, 0D)
    End Function

    ''' <summary>
    ''' Builds the totals a client asserts. Five amounts are optional, plus an optional journal_net
    ''' array of at most 500 legs, each with a positive account_id and a required net. An object
    ''' stating none of them is rejected.
    ''' </summary>
    Private Shared Function ReadAssertedTotals(token As JToken) As SilaWebAssertedTotals
        Dim obj = TryCast(token, JObject)
        If obj Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "asserted_totals")

        Dim totals As New SilaWebAssertedTotals

        totals.Total = AssertedAmount(obj, "total")
        totals.Discount = AssertedAmount(obj, "discount")
        totals.Net = AssertedAmount(obj, "net")
        totals.Paid = AssertedAmount(obj, "paid")
        totals.Remaining = AssertedAmount(obj, "remaining")

        If obj("journal_net") IsNot Nothing Then
            ' JournalStated is set before the array is checked, so even an empty journal_net array
            ' counts as stating something.
            totals.JournalStated = True

            Dim legs = TryCast(obj("journal_net"), JArray)
            If legs Is Nothing OrElse legs.Count > 500 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "asserted_totals.journal_net")

            For index = 0 To legs.Count - 1
                Dim leg = TryCast(legs(index), JObject)
                Dim path = "asserted_totals.journal_net[" & index.ToString(CultureInfo.InvariantCulture) & "]."
                If leg Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path)

                Dim account As Integer = Id(leg, "account_id", path & "account_id", True)
                If account <= 0 Then Throw New SilaWebRejection("WEB_ID_INVALID", path & "account_id")

                If leg("net") Is Nothing OrElse leg("net").Type = JTokenType.Null Then Throw New SilaWebRejection("WEB_AMOUNT_REQUIRED", path & "net")
                ' GetValueOrDefault cannot fall back here, because a null net was rejected just
                ' above.
                totals.JournalNet.Add(New SilaWebAssertedLeg With {.AccountId = account, .Net = AssertedSignedAmount(leg, "net").GetValueOrDefault})
            Next
        End If

        If totals.Total Is Nothing AndAlso totals.Discount Is Nothing AndAlso totals.Net Is Nothing AndAlso totals.Paid Is Nothing AndAlso totals.Remaining Is Nothing AndAlso Not totals.JournalStated Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "asserted_totals")
        Return totals
    End Function

    ''' <summary>
    ''' Returns Nothing for missing or null. Otherwise the value is a signed amount of at most
    ''' 999,999,999,999 in magnitude with at most 3 decimals; "-12.345" passes and "1.2345" fails.
    ''' </summary>
    Private Shared Function AssertedSignedAmount(container As JObject, name As String) As Decimal?
        Dim tok = container(name)
        If tok Is Nothing OrElse tok.Type = JTokenType.Null Then Return Nothing

        Dim value As Decimal
        If tok.Type = JTokenType.String Then

            If Not Decimal.TryParse(CType(tok, String), NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, value) Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", "asserted_totals." & name)

        ElseIf tok.Type = JTokenType.Integer OrElse tok.Type = JTokenType.Float Then
            value = tok.Value(Of Decimal)()
        Else
            Throw New SilaWebRejection("WEB_AMOUNT_INVALID", "asserted_totals." & name)
        End If

        If Math.Abs(value) > 999999999999D OrElse value <> Math.Round(value, 3) Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", "asserted_totals." & name)
        Return value
    End Function

    Private Shared Function AssertedAmount(container As JObject, name As String) As Decimal?
        If container(name) Is Nothing OrElse container(name).Type = JTokenType.Null Then Return Nothing
        Return AssertedSignedAmount(container, name)
    End Function

    ''' <summary>
    ''' Applies optional desktop overrides to a draft line that already holds its price and quantity
    ''' (FatoraKmia). The steps must stay in order because line_amount is checked against the price
    ''' that price_exact may have just replaced.
    ''' </summary>
    Private Shared Sub DesktopBranchLine(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, line As JObject, path As String,
                                  draftLine As VelratoInvoiceEntryLineDraft)


        If line("store_id") IsNot Nothing Then
            Dim store As Integer = Id(line, "store_id", path & "store_id", True)
            ' A store id that does not exist is rejected only when DesktopWaits returns False;
            ' otherwise the id is still kept on the line.
            If store > 0 AndAlso CInt(VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblStore WHERE StoreID=@s", "@s", store)) <> 1 AndAlso Not DesktopWaits("WEB_STORE_NOT_ALLOWED", path & "store_id") Then Throw New SilaWebRejection("WEB_STORE_NOT_ALLOWED", path & "store_id")
            draftLine.StoreId = store
        End If

        If line("hidden") IsNot Nothing Then
            If line("hidden").Type <> JTokenType.Boolean Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & "hidden")
            draftLine.HideRow = If(CBool(line("hidden")), 1, 0)
        End If

        If line("rec_note") IsNot Nothing Then draftLine.LineNote = Text(line, "rec_note", ImportMaxColumns, path & "rec_note")

        If line("price_exact") IsNot Nothing Then
            Dim price As Decimal = BranchPrice(line, "price_exact", path & "price_exact")
            ' The exact price must round to the existing 3-decimal price under either rounding
            ' rule. For example, with a draft price of 1.234, "1.2345" gives 1.235 away from zero
            ' and 1.234 to even, so it is accepted.
            If Math.Round(price, 3, MidpointRounding.AwayFromZero) <> draftLine.Price.GetValueOrDefault() AndAlso
       Math.Round(price, 3, MidpointRounding.ToEven) <> draftLine.Price.GetValueOrDefault() Then
                Throw New SilaWebRejection("WEB_AMOUNT_INVALID", path & "price_exact")
            End If
            draftLine.Price = price
            ' The line total is recomputed from the exact price so that it matches before any
            ' line_amount override.
            draftLine.LineTotal = Math.Round(price * draftLine.FatoraKmia, 3)
            draftLine.ExactPrice = True
        End If

        Dim lineNoted As Boolean = False
        If line("extras_text") IsNot Nothing Then
            Dim code = line("extras_text")
            If code.Type <> JTokenType.String OrElse CStr(code).Length > ImportMaxCellChars Then Throw New SilaWebRejection("WEB_TEXT_INVALID", path & "extras_text")
            draftLine.ExtrasText = CStr(code)
            ' Non-blank extras text allows a line total above price times quantity (see the check
            ' below).
            lineNoted = CStr(code).Trim().Length > 0
        End If

        If line("line_amount") IsNot Nothing Then
            Dim value As Decimal = Amount(line, "line_amount", path & "line_amount", True)
            ' Tolerance grows with quantity. For quantity 10 and price 1.5, the expected total is
            ' 15 and the tolerance 0.0055, so 15.004 passes and 15.01 is rejected unless the line
            ' is noted. Even a noted line cannot fall below 14.9945.
            Dim tolerance As Decimal = 0.0005D * Math.Abs(draftLine.FatoraKmia) + 0.0005D
            If Math.Abs(value - draftLine.Price.GetValueOrDefault() * draftLine.FatoraKmia) > tolerance AndAlso (Not lineNoted OrElse value < draftLine.Price.GetValueOrDefault() * draftLine.FatoraKmia - tolerance) Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", path & "line_amount")
            draftLine.LineTotal = value
        End If

        If line("local_price") IsNot Nothing Then draftLine.StoredLocalPrice = BranchPrice(line, "local_price", path & "local_price")
    End Sub

    ''' <summary>
    ''' Prices must be JSON strings of digits with an optional decimal point, at most 6 decimals,
    ''' between 0 and 999,999,999,999.
    ''' </summary>
    Private Shared Function BranchPrice(line As JObject, name As String, field As String) As Decimal

        Dim tok = line(name)
        Dim v As Decimal

        If tok Is Nothing OrElse tok.Type <> JTokenType.String OrElse Not Decimal.TryParse(CType(tok, String), NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, v) OrElse v < 0 OrElse v <> Math.Round(v, 6) OrElse v > 999999999999D Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", field)

        Return v
    End Function

    Private Shared Function DesktopInTransitPurchase(body As JObject, kind As Integer) As Boolean
        ' True only for desktop requests of kind 2 whose payment.mode is the string "in_transit".
        If Not desktopRequestActive OrElse kind <> 2 Then Return False

        Dim pay = TryCast(body("payment"), JObject)
        Return pay IsNot Nothing AndAlso Not pay("mode") Is Nothing AndAlso pay("mode").Type = JTokenType.String AndAlso CStr(pay("mode")) = "in_transit"
    End Function

    ''' <summary>
    ''' Outside desktop requests the caller's fields pass through unchanged, only materialised as an
    ''' array.
    ''' </summary>
    Friend Shared Function WithDesktopBranchLineFields(fields As IEnumerable(Of String)) As String()
        If Not desktopRequestActive Then Return fields.ToArray()
        Return fields.Concat(DesktopBranchLineFields).ToArray()
    End Function

    ''' <summary>
    ''' Returns Nothing when neither part exists. totals_differ is added whenever the list is
    ''' non-null, even if empty, while cost_stock_legs needs at least one item.
    ''' </summary>
    Friend Shared Function DesktopAssertedExtra(saved As VelratoInvoiceEntrySaveResult) As JObject
        Dim extra As JObject = Nothing
        If saved.TotalsDiffer IsNot Nothing Then
            extra = New JObject(New JProperty("totals_differ", New JArray(saved.TotalsDiffer.ToArray())))
        End If

        If saved.CostStockLegs IsNot Nothing AndAlso saved.CostStockLegs.Count > 0 Then
            If extra Is Nothing Then extra = New JObject()
            extra("cost_stock_legs") = New JArray(saved.CostStockLegs.ToArray())
        End If

        Return extra
    End Function

    Friend Shared Function DesktopAssertedJson(review As DesktopReview,
                                              asserted As JObject) As JObject
        ' JObject.Add throws if an asserted property name already exists in the review JSON.
        Dim response As JObject = DesktopReviewJson(review)
        If asserted IsNot Nothing Then
            For Each prop In asserted.Properties()
                response.Add(prop.Name, prop.Value)
            Next
        End If
        Return response
    End Function

    ''' <summary>
    ''' Detaches and parses body.account_txn for desktop rows. Removal happens before validation, so
    ''' later processing never sees the key even when parsing then rejects it. kind must map through
    ''' AccountTxnRowKinds, and only AccountTxnKeys are allowed.
    ''' </summary>
    Friend Shared Function DesktopTakeAccountTxn(row As DataRow, kind As String,
                                           body As JObject) As DesktopAccountTxn
        If body Is Nothing OrElse Not IsDesktopRow(row) Then Return Nothing

        Dim holder = body("account_txn")
        If holder Is Nothing Then Return Nothing

        body.Remove("account_txn")

        Dim obj = TryCast(holder, JObject), rowKind As Integer
        If Not TypeOf holder Is JObject OrElse
           Not AccountTxnRowKinds.TryGetValue(If(kind, ""), rowKind) Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "account_txn")
        End If

        Allow(obj, "account_txn.", AccountTxnKeys)

        Dim txn As New DesktopAccountTxn With {.RowKind = rowKind}
        If Not Guid.TryParse(AccountTxnText(obj, "row_uuid"), txn.RowUuid) OrElse
           txn.RowUuid = Guid.Empty Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "account_txn.row_uuid")
        ' NumberStyles.None accepts digits only, so a sign or a decimal point fails. Surrounding
        ' spaces are already trimmed by AccountTxnText.
        If Not Long.TryParse(AccountTxnText(obj, "account_id"), NumberStyles.None, CultureInfo.InvariantCulture, txn.AccountId) Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "account_txn.account_id")
        End If

        Select Case AccountTxnText(obj, "side")
            Case "debit" : txn.Debit = True
            Case "credit" : txn.Debit = False
            Case Else : Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "account_txn.side")
        End Select
        If Not Decimal.TryParse(AccountTxnText(obj, "amount"),
                                NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint,
                                CultureInfo.InvariantCulture, txn.Amount) Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "account_txn.amount")
        End If
        If Not Long.TryParse(AccountTxnText(obj, "curr_id"), NumberStyles.None, CultureInfo.InvariantCulture, txn.CurrId) Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "account_txn.curr_id")
        End If
        Dim txnDate As Date
        If Not Date.TryParseExact(AccountTxnText(obj, "txn_date"), "yyyy-MM-dd",
                                  CultureInfo.InvariantCulture,
                                  DateTimeStyles.None, txnDate) Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "account_txn.txn_date")
        End If
        txn.TxnDate = txnDate

        Dim hexDigest As String = AccountTxnText(obj, "payload_hash")
        ' The hash must be exactly 64 hex characters. Each pair becomes one of the 32 bytes, in
        ' either letter case.
        If hexDigest.Length <> 64 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "account_txn.payload_hash")
        Dim digest(31) As Byte
        For index As Integer = 0 To 31
            If Not Byte.TryParse(hexDigest.Substring(index * 2, 2),
                                 NumberStyles.AllowHexSpecifier,
                                 CultureInfo.InvariantCulture,
                                 digest(index)) Then
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "account_txn.payload_hash")
            End If
        Next
        txn.PayloadHash = digest

        Return txn
    End Function

    ''' <summary>
    ''' Accepts string or integer tokens and returns their invariant-culture text, trimmed. Floats,
    ''' booleans and nulls are rejected.
    ''' </summary>
    Private Shared Function AccountTxnText(o As JObject, name As String) As String
        Dim tok = o(name)
        If tok Is Nothing OrElse
           (tok.Type <> JTokenType.String AndAlso tok.Type <> JTokenType.Integer) Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "account_txn." & name)
        End If
        Return Convert.ToString(CType(tok, JValue).Value, CultureInfo.InvariantCulture).Trim()
    End Function

    Friend Shared Sub DesktopRecordAccountTxn(c As SqlClient.SqlConnection,
                                      tx As SqlClient.SqlTransaction, row As DataRow, kind As String,
                                      txn As DesktopAccountTxn, outcome As Outcome)

        ' Nothing is recorded until the outcome names a positive document and sheet; the journal
        ' id and the row's UserNo are passed along with them.
        If txn Is Nothing OrElse outcome Is Nothing OrElse
           outcome.DocumentID <= 0 OrElse outcome.SheetID <= 0 Then Exit Sub

        SilaAccountTransactionService.RecordReplayedRow(
            c, tx, txn.RowUuid, txn.PayloadHash, txn.AccountId,
            txn.Debit, txn.RowKind, outcome.SheetID, outcome.DocumentID,
            outcome.QaidID, txn.TxnDate, txn.Amount, txn.CurrId,
            Convert.ToInt64(row("UserNo"), CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' The sketch is optional and never fails the request. A wrong type, overlong text, blank text
    ''' or unparsable markup all yield Nothing. When parsing succeeds, the stored string is what
    ''' Serialize produces, not the raw input.
    ''' </summary>
    Private Shared Function ReadDesktopSketch(j As JObject, path As String) As String
        Dim raw As String
        Try
            raw = Text(j, "sketch", 8000, path & "sketch")
        Catch ex As SilaWebRejection
            Return Nothing
        End Try
        If raw.Length = 0 Then Return Nothing

        Dim markup As VelratoMarbleSketchMarkup = Nothing
        If Not VelratoMarbleSketchMarkup.TryParse(raw, markup) OrElse markup Is Nothing Then Return Nothing
        Return markup.Serialize()
    End Function

End Class
