' Handles desktop-origin sale requests and slab barcode data for the SilaWebRequests pipeline.
' DesktopSlabLine attaches a barcode_ref and dimensions to the newest draft invoice line and
' records it in the shared desktopSlabDraft/desktopSlabLines pair. DesktopSlabOwned and
' DesktopKeepSlabsSoldElsewhere later read that pair for the same draft, so the line pass must run
' first. Item card edits go through DesktopSlabRows validation and then ApplyItemSlabs, which
' locks, inserts or updates TblBarcode rows and records each outcome in a CardRun keyed by
' SlabKey. Other helpers copy a marble accrual number into a journal row, detect a marble review
' code in a stored result, and validate marble JSON fields, while the nested classes carry user,
' outcome and invoice state between steps.
Imports System
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Linq
Imports System.Runtime.CompilerServices
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

        ''' <summary>
        ''' Copies the trimmed marble.accrual_document_no from the newest matching desktop request
        ''' payload into the journal row's DocumentNo, inside the caller's transaction. The method
        ''' exits silently and leaves the row unchanged if any check fails: no journal id, missing
        ''' Origin or Payload columns, no request, malformed JSON, a non-string value, a value that
        ''' is empty or over 60 characters, the same number already stored, or a number NumberUsed
        ''' reports as taken.
        ''' </summary>
        Private Shared Sub DesktopMarbleAccrualNumber(c As SqlConnection, tx As SqlTransaction, t As DocTarget, qaidID As Long)
            ' The COL_LENGTH probe gives 1 only when both columns exist, so on databases without
            ' them the method does nothing instead of failing on the query below.
            If Not (qaidID > 0 AndAlso CountOf(c, tx, "SELECT CASE WHEN COL_LENGTH(N'sila_web.Request',N'Origin') IS NULL OR COL_LENGTH(N'sila_web.Request',N'Payload') IS NULL THEN 0 ELSE 1 END") = 1) Then
                Exit Sub
            End If
            ' TOP(1) with ORDER BY ReceivedUtc DESC picks the most recently received sale.invoice
            ' or sale.return request still awaiting approval or processing for this sheet and
            ' document, so the row-count check below fails only when nothing matches.
            Dim webRequest = VelratoStoreRepository.Table(c, tx, "EXEC sys.sp_executesql N'SELECT TOP(1) CONVERT(nvarchar(max),Payload) Payload,ISNULL(OfflineDevice,'''') OfflineDevice FROM sila_web.Request WHERE Origin=''desktop'' AND SheetID=@s AND DocumentID=@d AND Kind IN(''sale.invoice'',''sale.return'') AND State IN(''awaiting_approval'',''processing'') ORDER BY ReceivedUtc DESC',N'@s bigint,@d bigint',@s=@s,@d=@d", "@s", CLng(t.SheetID), "@d", CLng(t.DocumentID))
            If webRequest.Rows.Count <> 1 OrElse IsDBNull(webRequest.Rows(0)("Payload")) Then Exit Sub
            Dim accrualNo As String
            Dim qaidRows As DataTable
            Dim webRequestSheetID As Long
            Dim webRequestDocumentID As Long
            Try
                ' A payload with no marble property, or with a marble that is not an object,
                ' yields Nothing through TryCast and exits on the next line; only unparseable text
                ' reaches the JsonException handler.
                Dim marble = TryCast(JObject.Parse(Convert.ToString(webRequest.Rows(0)("Payload"), CultureInfo.InvariantCulture))("marble"), JObject)
                If marble Is Nothing OrElse marble("accrual_document_no") Is Nothing OrElse marble("accrual_document_no").Type <> JTokenType.String Then Exit Sub
                accrualNo = CType(marble("accrual_document_no"), String).Trim()
            Catch ex As JsonException
                Exit Sub
            End Try
            ' Example: "  AC-77 " trims to "AC-77" (5 characters) and passes, while a blank value
            ' or one of 61 characters is ignored.
            If accrualNo = "" OrElse accrualNo.Length > 60 Then Exit Sub
            ' UPDLOCK keeps the journal row locked until the transaction ends, so the
            ' compare-then-update below cannot interleave with another writer of the same row.
            qaidRows = VelratoStoreRepository.Table(c, tx, "SELECT DocumentType,DocumentID,ISNULL(DocumentNo,N'') DocumentNo FROM dbo.TblQaidNo WITH(UPDLOCK) WHERE QaidID=@q", "@q", qaidID)
            ' The comparison is ordinal, so a number that differs only in letter case still counts
            ' as new and is written.
            If qaidRows.Rows.Count <> 1 OrElse String.Equals(Convert.ToString(qaidRows.Rows(0)("DocumentNo"), CultureInfo.InvariantCulture).Trim(), accrualNo, StringComparison.Ordinal) Then Exit Sub
            ' The journal row's own DocumentType and DocumentID, not the target's, are passed as
            ' the sheet and document to the uniqueness check.
            webRequestSheetID = CLng(NumberOf(qaidRows.Rows(0), "DocumentType"))
            webRequestDocumentID = CLng(NumberOf(qaidRows.Rows(0), "DocumentID"))
            ' A nonzero result from NumberUsed leaves the stored number untouched; the request's
            ' offline device is passed along with the journal's document id.
            If VelratoDocumentNumbering.NumberUsed(c, tx, webRequestSheetID, accrualNo, webRequestDocumentID, Convert.ToString(webRequest.Rows(0)("OfflineDevice"), CultureInfo.InvariantCulture), False) <> 0 Then Exit Sub
            VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblQaidNo SET DocumentNo=@n WHERE QaidID=@q", "@n", accrualNo, "@q", qaidID)
        End Sub
        ''' <summary>
        ''' Reports whether a request's stored ResultJson holds a review entry whose code equals
        ''' DesktopMarbleReviewCode. It opens its own connection with no transaction, independent of
        ''' any the caller holds. A missing column, an empty result, no review array or malformed
        ''' JSON all give False.
        ''' </summary>
        Private Shared Function ArrivedWithMarbleReview(connectionString As String, requestId As Guid) As Boolean
            Using c As New SqlConnection(connectionString)
                c.Open()
                If CountOf(c, Nothing, "SELECT CASE WHEN COL_LENGTH(N'sila_web.Request',N'ResultJson') IS NULL THEN 0 ELSE 1 END") <> 1 Then Return False
                Dim js = Convert.ToString(VelratoStoreRepository.Scalar(c, Nothing, "EXEC sys.sp_executesql N'SELECT CONVERT(nvarchar(max),ResultJson) FROM sila_web.Request WHERE RequestID=@id',N'@id uniqueidentifier',@id=@id", "@id", requestId), CultureInfo.InvariantCulture)
                If String.IsNullOrWhiteSpace(js) Then Return False
                Try
                    Dim review = TryCast(JObject.Parse(js)("review"), JArray)
                    ' Array entries that are not objects are skipped, and an entry with no code
                    ' compares as an empty string.
                    Return review IsNot Nothing AndAlso review.OfType(Of JObject)().Any(Function(r) String.Equals(If(r("code") Is Nothing, "", CStr(r("code"))), DesktopMarbleReviewCode, StringComparison.Ordinal))
                Catch ex As JsonException
                    Return False
                End Try
            End Using
        End Function
        ''' <summary>
        ''' Returns the Guid held in a JSON string property. Absent, non-string, unparseable or
        ''' Guid.Empty values are rejected with WEB_INVALID_ENVELOPE naming field.
        ''' </summary>
        Private Shared Function MarbleGuid(j As JObject, name As String, field As String) As Guid
            Dim token = j(name)
            Dim v As Guid
            If token Is Nothing OrElse token.Type <> JTokenType.String OrElse Not Guid.TryParse(CStr(token), v) OrElse v = Guid.Empty Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", field)
            Return v
        End Function
        ''' <summary>
        ''' Amounts must arrive as JSON strings, not numbers. With only AllowDecimalPoint and the
        ''' invariant culture, signs, thousands separators, exponents and surrounding spaces fail to
        ''' parse, so "-1" and "1,000" are rejected. "12.345678" passes, "12.3456789" is rejected
        ''' because rounding to six places changes it, and 1000000000000 or more is rejected.
        ''' </summary>
        Private Shared Function MarbleDecimal(j As JObject, name As String, field As String) As Decimal
            Dim token = j(name)
            Dim v As Decimal
            If token Is Nothing OrElse token.Type <> JTokenType.String OrElse Not Decimal.TryParse(CStr(token), NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, v) OrElse v < 0 OrElse v <> Math.Round(v, 6) OrElse v >= 1000000000000D Then Throw New SilaWebRejection("WEB_AMOUNT_INVALID", field)
            Return v
        End Function
        ''' <summary>
        ''' Reads the value through Id with its last argument True and then caps it, so with maximum
        ''' 3 a value of 3 passes and 4 is rejected as WEB_INVALID_ENVELOPE.
        ''' </summary>
        Private Shared Function MarbleSmall(j As JObject, name As String, maximum As Integer, field As String) As Integer
            Dim v = Id(j, name, field, True)
            If v > maximum Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", field)
            Return v
        End Function

        ''' <summary>
        ''' Adds barcode_ref to the permitted line properties only while a desktop request is
        ''' active; other requests get the list unchanged.
        ''' </summary>
        Friend Shared Function WithDesktopSlabLineFields(fields As IEnumerable(Of String)) As IEnumerable(Of String)
            Return If(desktopRequestActive, fields.Concat({"barcode_ref"}), fields)
        End Function

        ''' <summary>
        ''' Applies the same rule to the item card: slabs is a permitted card property only in
        ''' desktop requests, and otherwise an empty array is returned.
        ''' </summary>
        Private Shared Function DesktopSlabCardFields() As String()
            Return If(desktopRequestActive, {"slabs"}, New String() {})
        End Function

        Private Shared Function DesktopSlabRepeatAllowed(line As JObject) As Boolean
            Return desktopRequestActive AndAlso Present(line, "barcode_ref")
        End Function

        ''' <summary>
        ''' Attaches slab data to the last line of draft, so it must run right after that line is
        ''' added. The shared desktopSlabDraft/desktopSlabLines pair is reset whenever a different
        ''' draft arrives, so lines of an earlier invoice never stay in this one's tracking. A line
        ''' joins the tracked set only after its barcode is found for its item.
        ''' </summary>
        Private Shared Sub DesktopSlabLine(c As SqlConnection, tx As SqlTransaction, line As JObject, path As String, draft As VelratoInvoiceEntryDraft)
            If Not desktopRequestActive OrElse draft Is Nothing OrElse draft.Items.Count = 0 OrElse Not Present(line, "barcode_ref") Then Return
            If desktopSlabDraft IsNot draft Then
                desktopSlabDraft = draft
                desktopSlabLines = New HashSet(Of VelratoInvoiceEntryLineDraft)
            End If
            Dim draftLine = draft.Items(draft.Items.Count - 1)
            Dim code = Text(line, "barcode_ref", ImportMaxColumns, path & "barcode_ref").Trim()
            If code = "" Then Throw New SilaWebRejection("WEB_TEXT_INVALID", path & "barcode_ref")
            ' A line that already carries a barcode id cannot also take a barcode_ref.
            If draftLine.BarcodeId <> 0 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & "barcode_ref")
            Dim dimensionLength = Amount(line, "length", path & "length", False)
            Dim dimensionWidth = Amount(line, "width", path & "width", False)
            Dim dimensionHeight = Amount(line, "height", path & "height", False)
            Dim count = Amount(line, "count", path & "count", False)
            ' When length, width and height are all zero the line is left untouched, even if count
            ' is given, and it is not tracked as a slab line.
            If dimensionLength = 0 AndAlso dimensionWidth = 0 AndAlso dimensionHeight = 0 Then Return
            draftLine.DimLength = dimensionLength
            draftLine.DimWidth = dimensionWidth
            draftLine.DimHeight = dimensionHeight
            draftLine.DimCount = count
            draftLine.BarcodeText = code
            ' UPDLOCK with HOLDLOCK keeps the matched barcode row, or the empty key range when
            ' none exists, locked until the transaction ends; if the item has duplicates, the
            ' lowest BarcodeID wins.
            Dim barcodeToken = VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) BarcodeID FROM dbo.TblBarcode WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@i AND ItemBarcode=@b ORDER BY BarcodeID", "@i", draftLine.ItemId, "@b", code)
            ' A missing code is flagged through DesktopWaits with DesktopSlabMissingCode; the line
            ' keeps the dimensions and text set above, but its BarcodeId stays 0 and it stays out
            ' of the tracked set.
            If barcodeToken Is Nothing OrElse IsDBNull(barcodeToken) Then
                DesktopWaits(DesktopSlabMissingCode, path & "barcode_ref")
                Return
            End If
            draftLine.BarcodeId = Convert.ToInt64(barcodeToken, CultureInfo.InvariantCulture)
            desktopSlabLines.Add(draftLine)
        End Sub

        ''' <summary>
        ''' Returns False for any line that DesktopSlabLine did not track for this same draft. For a
        ''' tracked line it flags up to three conditions through DesktopWaits and still returns
        ''' True: an earlier tracked line with the same barcode, a sold barcode that appears on
        ''' another non-deleted invoice, and a quantity that does not match the slab dimensions.
        ''' </summary>
        Private Shared Function DesktopSlabOwned(c As SqlConnection, tx As SqlTransaction, draft As VelratoInvoiceEntryDraft, index As Integer, selfDocumentId As Long, selfSheetId As Integer) As Boolean
            If desktopSlabLines Is Nothing OrElse desktopSlabDraft IsNot draft OrElse Not desktopSlabLines.Contains(draft.Items(index)) Then Return False
            Dim slabLine = draft.Items(index)
            Dim path As String = "lines[" & index.ToString(CultureInfo.InvariantCulture) & "]."
            ' Only earlier indexes are scanned, so of two duplicate lines only the later one is
            ' flagged, and Exit For flags it once.
            For previous As Integer = 0 To index - 1
                If draft.Items(previous).BarcodeId = slabLine.BarcodeId AndAlso desktopSlabLines.Contains(draft.Items(previous)) Then
                    DesktopWaits("WEB_DUPLICATE_LINE", path & "barcode_ref")
                    Exit For
                End If
            Next
            ' The NOT(...) clause excludes this invoice's own lines, so saving the same invoice
            ' again does not flag its own slabs.
            If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblBarcode b WHERE b.BarcodeID=@b AND ISNULL(b.BarcodeSale,0)=1 AND EXISTS(SELECT 1 FROM dbo.TblFatoraHaraka h JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType WHERE h.CysarexBarcodeID=b.BarcodeID AND ISNULL(f.Del,0)=0 AND NOT(h.FatoraID=@d AND h.DocumentType=@s))", "@b", slabLine.BarcodeId, "@d", selfDocumentId, "@s", selfSheetId) > 0 Then DesktopWaits(DesktopSlabSoldCode, path & "barcode_ref")
            ' Zero dimensions count as 1. Example: length 2.5, width 1.2, height 0 and count 3
            ' give 2.5 × 1.2 × 1 × 3 = 9, so a quantity of 9.0004 passes and 9.001 is flagged.
            Dim slabQuantity = (If(slabLine.DimLength = 0, 1D, slabLine.DimLength) * If(slabLine.DimWidth = 0, 1D, slabLine.DimWidth) * If(slabLine.DimHeight = 0, 1D, slabLine.DimHeight) * If(slabLine.DimCount = 0, 1D, slabLine.DimCount))
            If Math.Abs(slabLine.FatoraKmia - slabQuantity) > 0.0005D Then DesktopWaits(DesktopSlabQuantityCode, path & "quantity")
            Return True
        End Function

        ''' <summary>
        ''' Marks as sold each unsold barcode on this invoice's lines that also appears on another
        ''' non-deleted invoice whose DocumentWait is 0, whose sheet has DocumentType 1 and whose
        ''' FatoraType is not 2. It runs only when the current desktop draft has tracked slab lines.
        ''' </summary>
        Private Shared Sub DesktopKeepSlabsSoldElsewhere(c As SqlConnection, tx As SqlTransaction, draft As VelratoInvoiceEntryDraft, sheet As Integer, invoice As Integer)
            If Not desktopRequestActive OrElse desktopSlabLines Is Nothing OrElse desktopSlabDraft IsNot draft OrElse desktopSlabLines.Count = 0 Then Return
            ' ISNULL(f2.DocumentWait,1) treats a null wait flag as waiting, so such invoices never
            ' trigger the mark; lines with a zero or null CysarexBarcodeID are ignored.
            VelratoStoreRepository.Exec(c, tx, "UPDATE b SET BarcodeSale=1 FROM dbo.TblBarcode b WHERE ISNULL(b.BarcodeSale,0)=0 AND b.BarcodeID IN (SELECT h.CysarexBarcodeID FROM dbo.TblFatoraHaraka h WHERE h.FatoraID=@f AND h.DocumentType=@s AND ISNULL(h.CysarexBarcodeID,0)<>0) AND EXISTS(SELECT 1 FROM dbo.TblFatoraHaraka h2 JOIN dbo.TblFatora f2 ON f2.FatoraID=h2.FatoraID AND f2.DocumentType=h2.DocumentType JOIN dbo.TblSheet s2 ON s2.SheetID=f2.DocumentType WHERE h2.CysarexBarcodeID=b.BarcodeID AND NOT(h2.FatoraID=@f AND h2.DocumentType=@s) AND ISNULL(f2.DocumentWait,1)=0 AND ISNULL(f2.Del,0)=0 AND s2.DocumentType=1 AND ISNULL(f2.FatoraType,0)<>2)", "@f", invoice, "@s", sheet)
        End Sub

        ''' <summary>
        ''' Validates the slabs array of a card request and returns its objects unchanged; an absent
        ''' or null slabs property gives an empty list. Barcodes are trimmed and must be unique
        ''' under ordinal comparison, so "A1" and "a1" are distinct while "A1 " duplicates "A1".
        ''' </summary>
        Private Shared Function DesktopSlabRows(body As JObject) As List(Of JObject)
            Dim rows As New List(Of JObject)
            Dim slabs = body("slabs")
            If slabs Is Nothing OrElse slabs.Type = JTokenType.Null Then Return rows
            Dim values = TryCast(slabs, JArray)
            ' A non-array value, or more than MaxSlabRows entries, rejects the whole property.
            If values Is Nothing OrElse values.Count > MaxSlabRows Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "slabs")
            Dim seen As New HashSet(Of String)(StringComparer.Ordinal)
            For index = 0 To values.Count - 1
                Dim path = "slabs[" & index.ToString(CultureInfo.InvariantCulture) & "]."
                Dim row = TryCast(values(index), JObject)
                If row Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "slabs")
                ' Each row may carry only barcode and changes.
                Allow(row, path, "barcode", "changes")
                Dim code = Text(row, "barcode", ImportMaxColumns, path & "barcode").Trim()
                If code = "" OrElse Not seen.Add(code) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & "barcode")
                rows.Add(row)
            Next
            Return rows
        End Function

        ''' <summary>
        ''' Keys a row by its trimmed barcode rather than its position, so the CardRun skip, pending
        ''' and applied sets follow the barcode; the uniqueness check in DesktopSlabRows keeps these
        ''' keys distinct.
        ''' </summary>
        Private Shared Function SlabKey(row As JObject) As String
            Return "slabs[" & CStr(row("barcode")).Trim() & "]"
        End Function

        ''' <summary>
        ''' True when the item's barcode is marked sold or is referenced by any invoice line,
        ''' including lines of deleted invoices, since no Del filter is applied here.
        ''' </summary>
        Private Shared Function SlabRemoveRefused(c As SqlConnection, tx As SqlTransaction, itemId As Long, code As String) As Boolean
            Return CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblBarcode b WHERE b.ItemID=@i AND b.ItemBarcode=@b AND (ISNULL(b.BarcodeSale,0)=1 OR EXISTS(SELECT 1 FROM dbo.TblFatoraHaraka h WHERE h.CysarexBarcodeID=b.BarcodeID))", "@i", itemId, "@b", code) > 0
        End Function

        ''' <summary>
        ''' Applies slab rows to a newly created item in force mode. Any reason, refused or pending
        ''' entry raises WEB_BARCODE_TAKEN for the whole slabs property rather than returning a
        ''' partial result.
        ''' </summary>
        Private Shared Sub ApplyCreatedItemSlabs(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject, itemId As Long)
            Dim rows = DesktopSlabRows(body)
            If rows.Count = 0 Then Return
            Dim run As New CardRun With {.CardId = itemId, .Force = True}
            ApplyItemSlabs(c, tx, user, rows, run, itemId, "", True)
            If run.Reasons.Count > 0 OrElse run.Refused.Count > 0 OrElse run.Pending.Count > 0 Then Throw New SilaWebRejection("WEB_BARCODE_TAKEN", "slabs")
        End Sub

        ''' <summary>
        ''' Applies each slab row's changes to the item's barcode rows and records the results in
        ''' run: Applied for rows written, Pending and Refused for rows blocked, and Changed for
        ''' fields CardDecide returns 2 for. With created True, missing barcodes are inserted first
        ''' and sold or used ones may still be edited; otherwise they are refused. One row can end
        ''' in both Applied and Pending when only some of its fields are written.
        ''' </summary>
        Private Shared Sub ApplyItemSlabs(c As SqlConnection, tx As SqlTransaction, user As WebUser, rows As List(Of JObject), run As CardRun, itemId As Long, itemLabel As String, created As Boolean)
            If rows Is Nothing OrElse rows.Count = 0 Then Return
            Dim subPackReady = VelratoSlabSubPacks.IsReady(c, tx)
            ' Without the SubPackCode column, a typed NULL with the same name is selected so
            ' slab(item.Field.Column) still resolves; subpack changes are then refused below.
            Dim sourceSql = "SELECT TOP(1) b.BarcodeID,b.Altol,b.Alard,b.Alertefa,b.Alhozma," & If(subPackReady, "b.SubPackCode", "CONVERT(nvarchar(400),NULL) SubPackCode") & ",ISNULL(b.BarcodeSale,0) Sold,CASE WHEN EXISTS(SELECT 1 FROM dbo.TblFatoraHaraka h WHERE h.CysarexBarcodeID=b.BarcodeID) THEN 1 ELSE 0 END Used FROM dbo.TblBarcode b WITH(UPDLOCK,HOLDLOCK) WHERE b.ItemID=@i AND b.ItemBarcode=@b ORDER BY b.BarcodeID"
            ' Loaded on the first inserted barcode and reused for later rows; 0 means not yet
            ' loaded.
            Dim defaultUnitId As Long = 0
            Dim packChanged = False
            For index = 0 To rows.Count - 1
                Dim row = rows(index)
                Dim key = SlabKey(row)
                If run.Skips(key) Then Continue For
                Dim rowPath As String = "slabs[" & index.ToString(CultureInfo.InvariantCulture) & "]."
                Dim code = Text(row, "barcode", ImportMaxColumns, rowPath & "barcode").Trim()
                Dim changes = CardChanges(row, "changes", rowPath, SlabRowFields, Nothing)
                If changes.Count = 0 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", rowPath & "changes")
                Dim current = VelratoStoreRepository.Table(c, tx, sourceSql, "@i", itemId, "@b", code)
                If current.Rows.Count = 0 AndAlso created Then
                    ' A new code must not already exist on any item, either as ItemBarcode or as
                    ' Alhozma.
                    If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblBarcode WITH(UPDLOCK,HOLDLOCK) WHERE ItemBarcode=@b OR Alhozma=@b", "@b", code) > 0 Then Throw New SilaWebRejection("WEB_BARCODE_TAKEN", rowPath & "barcode")
                    ' If(..., 0L) turns a missing unit into 0, which the next check rejects.
                    If defaultUnitId = 0 Then defaultUnitId = Convert.ToInt64(If(VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) UnitID FROM dbo.TblUnity WHERE ItemID=@i AND UnitDefult=1 ORDER BY UnitID", "@i", itemId), 0L), CultureInfo.InvariantCulture)
                    If defaultUnitId <= 0 Then Throw New SilaWebRejection("WEB_ITEM_DEFAULT_UNIT_MISSING", rowPath & "barcode")
                    VelratoStoreRepository.Exec(c, tx, "INSERT dbo.TblBarcode(ItemID,BarcodeUnitID,ItemBarcode,BarcodeSale) VALUES(@i,@u,@b,0)", "@i", itemId, "@u", defaultUnitId, "@b", code)
                    ' Re-reading makes the inserted row, with BarcodeSale 0, the slab edited
                    ' below.
                    current = VelratoStoreRepository.Table(c, tx, sourceSql, "@i", itemId, "@b", code)
                End If
                If current.Rows.Count = 0 Then
                    run.Pending.Add(key)
                    run.Refused.Add("اللوح " & code)
                    Continue For
                End If
                Dim slab = current.Rows(0)
                If Not created AndAlso (NumberOf(slab, "Sold") <> 0D OrElse NumberOf(slab, "Used") <> 0D) Then
                    run.Pending.Add(key)
                    run.Refused.Add("اللوح " & code)
                    Continue For
                End If
                Dim assignments As New List(Of String)
                Dim parameters As New List(Of Object) From {"@id", slab("BarcodeID")}
                Dim rowPending = False
                For Each item In changes
                    If item.Field.Key = "subpack" AndAlso Not subPackReady Then
                        rowPending = True
                        run.Refused.Add(item.Field.Caption & " " & code)
                        Continue For
                    End If
                    ' CardDecide compares the stored text with the request's old and new texts. A
                    ' result of 1 queues the new value, 2 records the field in Changed and leaves
                    ' the row pending, and any other result leaves the field alone.
                    Dim decision = CardDecide(CardStoredText(item.Field, slab(item.Field.Column)), item.OldText, item.NewText, run.Force)
                    Select Case decision
                        Case 1
                            ' A pack value equal to any existing ItemBarcode is refused instead of
                            ' written.
                            If item.Field.Key = "pack" AndAlso item.NewText.Trim() <> "" AndAlso CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblBarcode WHERE ItemBarcode=@p", "@p", item.NewText.Trim()) > 0 Then
                                rowPending = True
                                run.Refused.Add(item.Field.Caption & " " & code)
                            Else
                                ' Parameter names follow the assignment count, giving @p0, @p1 and
                                ' so on in order, so they never clash with @id.
                                Dim parameterName As String = "@p" & assignments.Count.ToString(CultureInfo.InvariantCulture)
                                assignments.Add("[" & item.Field.Column & "]=" & parameterName)
                                Dim value As Object = CardColumnValue(item.Field, item.NewText)
                                ' A blank subpack is stored as NULL rather than an empty string.
                                If item.Field.Key = "subpack" AndAlso item.NewText.Trim() = "" Then value = DBNull.Value
                                parameters.Add(parameterName)
                                parameters.Add(value)
                                If item.Field.Key = "pack" Then packChanged = True
                            End If
                        Case 2
                            rowPending = True
                            run.Changed.Add(item.Field.Caption & " " & code)
                    End Select
                Next
                If assignments.Count > 0 Then
                    ' All accepted fields of the row go in one UPDATE; parameters alternates names
                    ' and values, starting with @id.
                    VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblBarcode SET " & String.Join(",", assignments) & " WHERE BarcodeID=@id", parameters.ToArray())
                    ' History is written only when editing an existing item.
                    If Not created Then CardHistory(c, tx, run, user.UserNo, "تعديل باركود", "تعديل الباركود: [ " & code & " ]  في" & itemLabel)
                    run.Applied.Add(key)
                End If
                If rowPending Then run.Pending.Add(key)
            Next
            ' When any pack value changed, the item's DefultItemBarcode is reset to its lowest-id
            ' barcode with an empty Alhozma, or to NULL if there is none.
            If packChanged Then VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblItem SET DefultItemBarcode=(SELECT TOP(1) b.ItemBarcode FROM dbo.TblBarcode b WHERE b.ItemID=dbo.TblItem.ItemID AND (b.Alhozma IS NULL OR b.Alhozma='') ORDER BY b.BarcodeID) WHERE ItemID=@i", "@i", itemId)
        End Sub

    ''' <summary>
    ''' Carries the result of one batch approval: the approved flag plus code, field, document
    ''' number and note, with every string starting empty.
    ''' </summary>
    Public NotInheritable Class SilaWebBatchApproveResult
      Public Approved As Boolean
      Public Code As String = ""
      Public Field As String = ""
      Public DocumentNo As String = ""
      Public Note As String = ""
        End Class

        ''' <summary>
        ''' Result of processing one request; every string starts empty and HistoryDocumentID starts
        ''' at -1 rather than 0.
        ''' </summary>
        Friend NotInheritable Class Outcome
            Public SheetID As Long
            Public DocumentID As Long
            Public DocumentNo As String = ""
            Public QaidID As Long
            Public Posted As Boolean
            Public State As String = ""
            Public HistoryText As String = ""
            Public HistoryDocumentID As Long = -1
            Public ResultCode As String = ""
            Public HistoryWasf As String = ""
            Public ResultJson As String = ""
            Public NoSideEffects As Boolean
            Public Family As String = ""
         End Class

        Friend NotInheritable Class WebUser
            Public UserNo As Long
            Public GroupNo As Long
            Public StoreID As Integer
            Public KhazenaID As Integer
            Public TreeCostID As Integer
            ' Shift-employee flag and sales-manager salary type of the user.
            Public IsShiftEmployee As Boolean
            Public UserSarType As Integer
            ' Maximum discount percentage configured on the user.
            Public MaxDiscountPercent As Decimal
            Public Subject As SilaPermissionSubject
            Public Dims As New WebDimensionContext
            Public ConnectionString As String = ""
            ''' <summary>
            ''' Nothing means no classification level was requested.
            ''' </summary>
            Public RequestedClassification As SilaDocumentClassificationLevel?
            ''' <summary>
            ''' Delegates to SilaPermissionEvaluator for Subject and returns only ExecuteAllowed, so
            ''' Subject must be set before this is called.
            ''' </summary>
            Public Function Can(permissionKey As String) As Boolean
                Return SilaPermissionEvaluator.EvaluateFor(Subject, permissionKey, False).ExecuteAllowed
            End Function
        End Class

        ' Desktop hotel booking summary (active stay of a room).
        Friend NotInheritable Class HotelStay
            Public RoomID As Long
            Public CheckIn As Date
            Public CheckOut As Date
            Public Status As Integer
            Public BookingNamed As Boolean
            Public BookingSheet As Long
            Public BookingId As Long
            ''' <summary>
            ''' Counts fractional days, so check-in at 14:00 and check-out two days later at 12:00
            ''' gives 46/24 ≈ 1.9167; a check-out before check-in gives a negative value.
            ''' </summary>
            Public ReadOnly Property Nights As Decimal
                Get
                    Return CDec((CheckOut - CheckIn).TotalDays)
                End Get
            End Property
        End Class

        Friend NotInheritable Class AutoPurchaseShortage
            Public ItemID As Integer
            Public UnitID As Integer
            Public UnitKmia As Decimal
            Public ItemCost As Decimal
        End Class

        ' Desktop sale-price rule of one sheet.
        Friend NotInheritable Class DesktopPriceRule
            Public PriceType As Integer
            Public Markup As Decimal
            ''' <summary>
            ''' Supported starts True, and ItemRates and LastSale hold nullable values, so a key
            ''' mapped to Nothing differs from a key that is absent.
            ''' </summary>
            Public Supported As Boolean = True
            Public Screen As Boolean
            Public ItemRates As New Dictionary(Of Integer, Decimal?)
            Public LastSale As New Dictionary(Of Integer, Decimal?)
            Public ContextLoaded As Boolean
            Public CapturedUtc As Date?
            Public CostBefore As New Dictionary(Of Integer, Decimal)
            Public CostContextLoaded As Boolean
        End Class

        ' One maintenance operation of a maintenance invoice.
        Friend NotInheritable Class WebMaintenance
            Public CustomerName As String = ""
            Public CustomerMobile As String = ""
            Public FixType As String = ""
            Public FixerName As String = ""
            Public Note As String = ""
        End Class

        ' Whitelisted changes for an existing saved invoice header.
        Friend NotInheritable Class InvoiceHeaderPatch
            ''' <summary>
            ''' Keys compare case-insensitively, so Has("Notes") and Has("NOTES") give the same
            ''' answer.
            ''' </summary>
            Public Columns As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            ' The cost centre of the invoice.
            Public CostCenter As Integer?
            ' The posting date of the invoice.
            Public DocumentDate As Date?
            Public Function Has(column As String) As Boolean
                Return Columns.ContainsKey(column)
            End Function
        End Class

        ' A sales/returns invoice resolved into the desktop draft shape.
        Friend NotInheritable Class PreparedInvoice
            Public Draft As VelratoInvoiceEntryDraft
            Public CashBox As Integer
            Public CreditSale As Boolean
            Public Post As Boolean
            Public SheetRow As DataRow
            Public CardTreeID As Integer
            Public CardAmount As Decimal
            ''' <summary>
            ''' Review and NativeIds start as empty lists, so they are never Nothing on a new
            ''' instance.
            ''' </summary>
            Public Review As New List(Of SilaWebRejection)
            Public NativeIds As New List(Of Long)
            Public Expenses As SilaInvoiceEntryService.WebInvoiceExpenses
            Public Maintenance As WebMaintenance
        End Class

    End Class
