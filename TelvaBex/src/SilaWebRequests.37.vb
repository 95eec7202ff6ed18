' Handles desktop stock-count requests: opening a count session on a sheet, parsing per-line
' branch book anchors and writing them onto session lines, and posting offline single-item counts
' line by line. Request JSON is checked field by field, and any bad field throws a
' SilaWebRejection naming that field. Store and cost centre are resolved in the order sheet value,
' then request value, then the user's default. The session id is saved in sila_web.Audit by
' DesktopCountRemember and later found by DesktopCountEarlierSession, either by request id or by
' matching offline device and document_no.
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq
Imports System.Globalization

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Opens a new count session for the sheet and returns its id as DocumentID. The outcome is
    ''' flagged NoSideEffects, and all validation runs before CreateSession is called.
    ''' </summary>
    Private Shared Function DesktopCountOpenNew(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject, connectionString As String) As Outcome
        Dim sh As DataRow = Sheet(c, tx, user, Id(body, "sheet_id", "sheet_id", False), 24)
        Dim sheetId As Integer = CInt(sh("SheetID"))
        RequirePrimaryGroupSheet(c, tx, user, sheetId)
        Dim sheetStoreId As Integer = Convert.ToInt32(NumberOf(sh, "FatoraStoreID"))
        ' A positive FatoraStoreID on the sheet fixes the store; otherwise the user's default
        ' store is used.
        Dim storeId As Integer = If(sheetStoreId > 0, sheetStoreId, user.StoreID)
        Dim requestedStore As Integer = Id(body, "store_id", "store_id", False)
        ' A different store_id is refused when the sheet fixes its own store. When the sheet has
        ' no store, the caller needs the inventory.changestore.access permission to override the
        ' default.
        If requestedStore > 0 AndAlso requestedStore <> storeId Then
            If sheetStoreId > 0 Then
                Throw New SilaWebRejection("WEB_STORE_NOT_ALLOWED", "store_id")
            End If
            Demand(user, "inventory.changestore.access", "store_id")
            storeId = requestedStore
        End If
        RequireStore(c, tx, storeId, "store_id")
        ' A sheet cost centre of zero or less falls back to the user's TreeCostID.
        Dim treeCostId As Integer = Convert.ToInt32(NumberOf(sh, "FatoraTreeCostID"))
        If treeCostId <= 0 Then
            treeCostId = user.TreeCostID
        End If
        Dim prog As DataTable = WebUserProg(c, tx, user)
        ' A cost centre is required only when the user's first program row has EnterTreeCost = 1.
        ' An empty program table never triggers this rejection.
        If treeCostId <= 0 AndAlso prog.Rows.Count > 0 AndAlso NumberOf(prog.Rows(0), "EnterTreeCost") = 1 Then
            Throw New SilaWebRejection("WEB_COST_CENTER_REQUIRED", "sheet_id")
        End If
        Dim note As String = Text(body, "note", 500, "note")
        Dim sessionId As Long = 0
        ' CreateSession runs inside RunAsWebUser; the lambda captures its result into sessionId.
        ' If it fails, the error is reported under BatchCountRejectedCode.
        RunAsWebUser(c, tx, user, connectionString, Sub() sessionId = SilaItemJardMemoService.CreateSession(sheetId, storeId, treeCostId, 0, note), BatchCountRejectedCode)
        Return New Outcome With {.SheetID = sheetId, .DocumentID = sessionId, .State = "done", .NoSideEffects = True}
    End Function

    ''' <summary>
    ''' Returns Nothing when a line has neither count_moment nor branch_book, so the line has no
    ''' anchor. If only one of them is present, the line is rejected.
    ''' </summary>
    Private Shared Function DesktopCountBranchAnchor(line As JObject) As DesktopCountAnchor
        Dim momentToken As JToken = line("count_moment")
        Dim bookToken As JToken = line("branch_book")
        If momentToken Is Nothing AndAlso bookToken Is Nothing Then
            Return Nothing
        End If
        ' Both tokens must be JSON strings; numeric JSON values are refused even when they hold
        ' valid numbers.
        If momentToken Is Nothing OrElse momentToken.Type <> JTokenType.String OrElse bookToken Is Nothing OrElse bookToken.Type <> JTokenType.String Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "lines")
        End If
        Dim anchor As New DesktopCountAnchor With {.ItemId = Id(line, "item_id", "item_id", True)}
        Dim expiry As String = Text(line, "expiry", 10, "expiry")
        If expiry <> "" Then
            Dim expiryValue As DateTime
            If Not Date.TryParseExact(expiry, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, expiryValue) Then
                Throw New SilaWebRejection("WEB_EXPIRY_INVALID", "expiry")
            End If
            anchor.Expiry = expiryValue
        End If
        ' The count moment accepts only an ISO "T" separator or a single space, with whole seconds
        ' required. For example, "…T08:15:00" parses, but "…T08:15" is rejected.
        If Not Date.TryParseExact(CStr(momentToken), {"yyyy-MM-ddTHH:mm:ss", "yyyy-MM-dd HH:mm:ss"}, CultureInfo.InvariantCulture, DateTimeStyles.None, anchor.CountMoment) Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "lines")
        End If
        Dim branchBook As Decimal
        ' Only a decimal point and a leading sign are allowed, in invariant culture: "-2.5"
        ' parses, while "1,000" or "1e3" is rejected.
        If Not Decimal.TryParse(CStr(bookToken), NumberStyles.AllowDecimalPoint Or NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, branchBook) Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "lines")
        End If
        anchor.BranchBook = branchBook
        Return anchor
    End Function

    ''' <summary>
    ''' Writes each anchor's branch book and count moment onto the matching lines of a session. It
    ''' uses its own connection and transaction, independent of any caller transaction.
    ''' </summary>
    Private Shared Sub DesktopCountWriteAnchors(connectionString As String, sessionId As Long, anchors As List(Of DesktopCountAnchor))
        Using c As New SqlConnection(connectionString)
            c.Open()
            Using tx As SqlTransaction = c.BeginTransaction(IsolationLevel.ReadCommitted)
                For Each anchor As DesktopCountAnchor In anchors
                    ' Three book columns receive the same value. The expiry test has an explicit
                    ' NULL branch because SQL equality never matches NULL, so a null-expiry anchor
                    ' updates only lines whose SlahiaDate is NULL. Deleted lines (Del = 1) are
                    ' skipped, and an anchor with no matching line updates nothing.
                    VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblItemJardMemoLine SET BookKmia=@b, OriginalBookKmia=@b, LedgerKmiaAtCount=@b, CountDate=@d, CountTime=@t, CalcVersion=3 WHERE SessionID=@s AND ItemID=@i AND ISNULL(Del,0)<>1 AND ((@e IS NULL AND SlahiaDate IS NULL) OR (@e IS NOT NULL AND SlahiaDate=@e))", "@b", anchor.BranchBook, "@d", anchor.CountMoment.Date, "@t", anchor.CountMoment.TimeOfDay, "@s", sessionId, "@i", anchor.ItemId, "@e", If(anchor.Expiry.HasValue, CObj(anchor.Expiry.Value), DBNull.Value))
                Next
                ' Every anchor is committed together; if any UPDATE throws, the Using disposes the
                ' uncommitted transaction and no anchor is kept.
                tx.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Combines approved_date with approved_time into one moment that never lies after the current
    ''' local time.
    ''' </summary>
    Private Shared Function DesktopCountApprovedMoment(body As JObject) As Date
        Dim approvedDate As Date
        If Not Date.TryParseExact(Text(body, "approved_date", 10, "approved_date"), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, approvedDate) Then
            Throw New SilaWebRejection("WEB_DATE_INVALID", "approved_date")
        End If
        Dim timeText As String = Text(body, "approved_time", 8, "approved_time")
        Dim timeOfDay As TimeSpan
        ' A missing or unparsable time falls back to the current time of day. For example, "14:30"
        ' becomes 14:30:00, but "2:30pm" becomes now.
        If timeText = "" OrElse Not TimeSpan.TryParseExact(timeText, {"hh\:mm\:ss", "hh\:mm"}, CultureInfo.InvariantCulture, timeOfDay) Then
            timeOfDay = Date.Now.TimeOfDay
        End If
        Dim approvedAt As Date = approvedDate.Date.Add(timeOfDay)
        Dim now As Date = Date.Now
        ' Past or present moments pass through. A future moment, such as today's date with a later
        ' time, is replaced by now truncated to whole seconds.
        If approvedAt <= now Then
            Return approvedAt
        End If
        Return New Date(now.Year, now.Month, now.Day, now.Hour, now.Minute, now.Second)
    End Function

    ''' <summary>
    ''' Parses branch_book_at_approval into item, expiry and book triples. A missing or non-array
    ''' property yields an empty list, while any non-object element rejects the whole request.
    ''' </summary>
    Private Shared Function DesktopCountReadBooks(c As SqlConnection, tx As SqlTransaction, body As JObject, Optional request As DataRow = Nothing) As List(Of DesktopCountBook)
        Dim list As New List(Of DesktopCountBook)
        Dim array As JArray = TryCast(body("branch_book_at_approval"), JArray)
        If array Is Nothing Then
            Return list
        End If
        For Each token As JToken In array
            Dim obj As JObject = TryCast(token, JObject)
            If obj Is Nothing Then
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "branch_book_at_approval")
            End If
            Dim book As New DesktopCountBook()
            Dim itemRefToken As JToken = obj("item_ref")
            Dim itemRef As Guid
            ' A GUID item_ref is resolved through the earlier item.create request only when a
            ' request row is supplied. Otherwise, or when the ref is absent or not a GUID, item_id
            ' is read instead.
            If itemRefToken IsNot Nothing AndAlso itemRefToken.Type = JTokenType.[String] AndAlso Guid.TryParse(CStr(itemRefToken), itemRef) AndAlso request IsNot Nothing Then
                book.Item = ResolveRef(c, tx, request, "item.create", itemRef, "branch_book_at_approval").DocumentID
            Else
                book.Item = Id(obj, "item_id", "branch_book_at_approval", True)
            End If
            Dim ex As String = Text(obj, "expiry", 10, "branch_book_at_approval")
            If ex <> "" Then
                Dim expiryValue As DateTime
                If Not Date.TryParseExact(ex, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, expiryValue) Then
                    Throw New SilaWebRejection("WEB_EXPIRY_INVALID", "branch_book_at_approval")
                End If
                book.Expiry = expiryValue
            End If
            ' Each entry's book figure is read through ShiftBookAmount and reported against
            ' branch_book_at_approval.
            book.Book = ShiftBookAmount(obj, "book", "branch_book_at_approval")
            list.Add(book)
        Next
        Return list
    End Function

    ''' <summary>
    ''' Compares each supplied book against current stock in the store. It returns the distinct
    ''' names of items that differ, in first-seen order, and an empty list means every book matched.
    ''' </summary>
    Private Shared Function DesktopCountBooksDiffer(c As SqlConnection, tx As SqlTransaction, sessionId As Long, storeId As Integer, body As JObject, Optional request As DataRow = Nothing) As List(Of String)
        Dim result As New List(Of String)
        Dim namesSeen As New HashSet(Of String)(StringComparer.Ordinal)
        For Each book As DesktopCountBook In DesktopCountReadBooks(c, tx, body, request)
            Dim item As Long = book.Item
            Dim ex As Date? = book.Expiry
            Dim bookQuantity As Decimal = book.Book
            Dim stock As Object
            ' With an expiry, stock is the summed SlahiaMelsavel for that item, store and date.
            If ex.HasValue Then
                stock = VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL(SUM(ISNULL(SlahiaMelsavel,0)),0) FROM dbo.TblSlahiaDate WHERE ItemID=@i AND StoreID=@s AND SlahiaDate=@d", "@i", item, "@s", storeId, "@d", ex.Value)
            Else
                ' Without an expiry, the store-item quantity is reduced by all expiry-tracked
                ' quantities when the item has ItemHasSlahia = 1. This leaves only the untracked
                ' remainder to compare.
                stock = VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL((SELECT TOP(1) StoreMelsavel FROM dbo.TblStoreItem WHERE ItemID=@i AND StoreID=@s),0) - CASE WHEN EXISTS (SELECT 1 FROM dbo.TblItem ix WHERE ix.ItemID=@i AND ISNULL(ix.ItemHasSlahia,0)=1) THEN ISNULL((SELECT SUM(ISNULL(sd.SlahiaMelsavel,0)) FROM dbo.TblSlahiaDate sd WHERE sd.ItemID=@i AND sd.StoreID=@s),0) ELSE 0 END", "@i", item, "@s", storeId)
            End If
            Dim stockQty As Decimal = If(stock Is Nothing OrElse IsDBNull(stock), 0D, Convert.ToDecimal(stock, CultureInfo.InvariantCulture))
            ' The 0.0001 tolerance absorbs rounding: a stock of 10.00005 against a book of 10
            ' counts as equal, but 10.0002 does not.
            If Math.Abs(stockQty - bookQuantity) > 0.0001D Then
                Dim name As String = Convert.ToString(VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL(ItemName,N'') FROM dbo.TblItem WHERE ItemID=@i", "@i", item), CultureInfo.InvariantCulture).Trim()
                ' An item with a blank or missing name is reported by its numeric id text instead.
                If name = "" Then
                    name = item.ToString(CultureInfo.InvariantCulture)
                End If
                ' The ordinal set keeps one entry per name, so two expiry rows of the same item
                ' produce a single entry.
                If namesSeen.Add(name) Then
                    result.Add(name)
                End If
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Posts an offline single-item count, one posting per line. It records the offline request
    ''' against the first line's document and returns that document's ids.
    ''' </summary>
    Private Shared Function DesktopJard(c As SqlConnection, tx As SqlTransaction, row As DataRow, user As WebUser, body As JObject, connectionString As String) As Outcome
        Allow(body, "", "version", "client_time", "sheet_id", "store_id", "count_date", "approve", "lines", "offline")
        Demand(user, JardCreateKey, "kind")
        Dim request As OfflineCapture = OfflineOf(body)
        If request Is Nothing Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        End If
        ' The offline stamp and duplicate check run before any posting. A replayed request returns
        ' the earlier outcome and posts nothing again.
        StampOffline(c, tx, row, request)
        Dim duplicate As Outcome = OfflineDuplicate(c, tx, row, request, "jard", 7)
        If duplicate IsNot Nothing Then
            Return duplicate
        End If
        Dim sh As DataRow = Sheet(c, tx, user, Id(body, "sheet_id", "sheet_id", True), 7)
        Dim sheetId As Long = CLng(sh("SheetID"))
        RequirePrimaryGroupSheet(c, tx, user, CInt(sheetId))
        ' Unlike opening a session, this path never rejects a store_id. The sheet store wins, then
        ' a positive store_id, then the user's store.
        Dim storeId As Integer = Convert.ToInt32(NumberOf(sh, "FatoraStoreID"))
        If storeId <= 0 Then
            Dim requestedStoreId As Integer = Id(body, "store_id", "store_id", False)
            storeId = If(requestedStoreId > 0, requestedStoreId, user.StoreID)
        End If
        RequireStore(c, tx, storeId, "store_id")
        Dim countDateRaw As String = Text(body, "count_date", 10, "count_date")
        Dim countDate As Date
        ' An empty count_date falls back to the date part of the request row's LocalDate.
        If countDateRaw = "" Then
            Dim rowDate As Date = Convert.ToDateTime(row("LocalDate"), CultureInfo.InvariantCulture)
            countDate = rowDate.Date
        ElseIf Not Date.TryParseExact(countDateRaw, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, countDate) Then
            Throw New SilaWebRejection("WEB_DATE_INVALID", "count_date")
        End If
        ' A locked period refuses the whole request before any line is posted.
        If DesktopPeriodLocked(c, tx, countDate) Then
            Throw New SilaWebRejection(DesktopPeriodLockedCode, "count_date")
        End If
        Dim lines As JArray = TryCast(body("lines"), JArray)
        If lines Is Nothing OrElse lines.Count = 0 Then
            Throw New SilaWebRejection("WEB_LINES_REQUIRED", "lines")
        End If
        Dim treeCostId As Long = Convert.ToInt64(NumberOf(sh, "FatoraTreeCostID"))
        If treeCostId <= 0 Then
            treeCostId = user.TreeCostID
        End If
        Dim sheetName As String = Convert.ToString(sh("SheetName"), CultureInfo.InvariantCulture)
        Dim tblNoName As String = Convert.ToString(sh("TblNoName"), CultureInfo.InvariantCulture)
        Dim warnings As New List(Of SilaWebRejection)()
        Dim postedLines As New JArray()
        Dim result As New Outcome() With {.SheetID = sheetId, .State = "done", .Posted = True, .HistoryText = "جرد مخزون فردي من العمل دون اتصال", .HistoryDocumentID = 0}
        Dim lineIndex As Integer = -1
        For Each token As JToken In lines
            lineIndex += 1
            Dim boxPrefix As String = "lines[" & lineIndex.ToString(CultureInfo.InvariantCulture) & "]."
            Dim lineObject As JObject = TryCast(token, JObject)
            If lineObject Is Nothing Then
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "lines")
            End If
            ' Field names in rejections carry the line prefix, for example "lines[2].counted" for
            ' the third line.
            Allow(lineObject, boxPrefix, "line_id", "item_id", "unit_id", "counted", "expiry", "branch_book")
            Dim itemId As Integer = Id(lineObject, "item_id", boxPrefix & "item_id", True)
            Dim unitId As Integer = Id(lineObject, "unit_id", boxPrefix & "unit_id", True)
            Dim physicalQuantity As Decimal = Amount(lineObject, "counted", boxPrefix & "counted", True)
            Dim expiryRaw As String = Text(lineObject, "expiry", 10, boxPrefix & "expiry")
            Dim expiryDate As Date? = Nothing
            If expiryRaw <> "" Then
                Dim expiryValue As Date
                If Not Date.TryParseExact(expiryRaw, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, expiryValue) Then
                    Throw New SilaWebRejection("WEB_EXPIRY_INVALID", boxPrefix & "expiry")
                End If
                expiryDate = expiryValue
            End If
            Dim suppliedBranchBook As Decimal? = Nothing
            If Present(lineObject, "branch_book") Then
                suppliedBranchBook = ShiftBookAmount(lineObject, "branch_book", boxPrefix & "branch_book")
            End If
            Dim itemRow As DataTable = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) i.ItemName, ISNULL(i.ItemCost,0) ItemCost, u.UnitKmia FROM dbo.TblItem i JOIN dbo.TblUnity u ON u.ItemID=i.ItemID AND u.UnitID=@u WHERE i.ItemID=@i AND ISNULL(i.Del,0)=0", "@i", itemId, "@u", unitId)
            ' The item must exist and not be deleted, and the unit must belong to it with a
            ' positive UnitKmia. Anything else is rejected against that line's item_id.
            If itemRow.Rows.Count <> 1 OrElse Convert.ToDecimal(itemRow.Rows(0)("UnitKmia"), CultureInfo.InvariantCulture) <= 0 Then
                Throw New SilaWebRejection("WEB_ITEM_OR_UNIT_UNAVAILABLE", boxPrefix & "item_id")
            End If
            Dim stockValue As Object
            ' The expected book is either the expiry-specific SlahiaMelsavel sum or the plain
            ' store-item quantity. Unlike DesktopCountBooksDiffer, nothing is subtracted in the
            ' second case.
            If expiryDate.HasValue Then
                stockValue = VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL(SUM(ISNULL(SlahiaMelsavel,0)),0) FROM dbo.TblSlahiaDate WHERE ItemID=@i AND StoreID=@s AND SlahiaDate=@d", "@i", itemId, "@s", storeId, "@d", expiryDate.Value)
            Else
                stockValue = VelratoStoreRepository.Scalar(c, tx, "SELECT ISNULL((SELECT TOP(1) StoreMelsavel FROM dbo.TblStoreItem WHERE ItemID=@i AND StoreID=@s),0)", "@i", itemId, "@s", storeId)
            End If
            Dim expectedBookQuantity As Decimal = If(stockValue Is Nothing OrElse IsDBNull(stockValue), 0D, Convert.ToDecimal(stockValue, CultureInfo.InvariantCulture))
            Dim request1 As New SilaItemJardPostRequest With {.SheetID = sheetId, .SheetName = sheetName, .TblNoName = tblNoName, .StoreID = storeId, .TreeCostID = treeCostId, .ItemID = itemId, .ItemName = Convert.ToString(itemRow.Rows(0)("ItemName"), CultureInfo.InvariantCulture), .UnitID = unitId, .UnitFactor = Convert.ToDecimal(itemRow.Rows(0)("UnitKmia"), CultureInfo.InvariantCulture), .PhysicalQuantity = physicalQuantity, .ExpectedBookQuantity = expectedBookQuantity, .ShiftID = 0L, .BaseItemCost = Convert.ToDecimal(itemRow.Rows(0)("ItemCost"), CultureInfo.InvariantCulture), .SlahiaDate = expiryDate, .CountDate = countDate}
            Dim parsed As SilaItemJardPostResult = Nothing
            Dim changed As Boolean = False
            ' Each line is posted separately. The posting service reports through changed whether
            ' the supplied branch book altered the calculation.
            RunAsWebUser(c, tx, user, connectionString, Sub() parsed = SilaItemJardPostingService.Post(c, tx, request1, suppliedBranchBook, changed), BatchCountRejectedCode)
            ' The journal is refreshed only when the posting produced a positive QaidID.
            If parsed IsNot Nothing AndAlso parsed.QaidID > 0 Then
                SilaInventoryAtomicOperations.RefreshJournal(parsed.QaidID, c, tx)
            End If
            ' The first line's invoice, document number and journal ids become the request's
            ' result and the document passed to CompleteOffline.
            If lineIndex = 0 Then
                result.DocumentID = parsed.FatoraID
                result.DocumentNo = If(parsed.DocumentNo, "")
                result.QaidID = parsed.QaidID
            End If
            ' Only lines flagged as changed are listed, with company and branch books rounded to
            ' three decimals. For example, 12.34567 becomes "12.346", and 5 becomes "5".
            If changed Then
                Dim companyBook As Decimal = parsed.Calculation.BookQuantity
                postedLines.Add(New JObject(New JProperty("item_id", itemId), New JProperty("item_name", request1.ItemName), New JProperty("company_book", Decimal.Round(companyBook, 3).ToString("0.###", CultureInfo.InvariantCulture)), New JProperty("branch_book", Decimal.Round(suppliedBranchBook.Value, 3).ToString("0.###", CultureInfo.InvariantCulture))))
            End If
        Next
        If postedLines.Count > 0 Then
            Dim names As New List(Of String)
            For Each postedLine As JToken In postedLines
                Dim nm As String = Convert.ToString(CType(postedLine, JObject)("item_name"), CultureInfo.InvariantCulture)
                names.Add(nm)
            Next
            ' A single warning carries the names of every changed line joined into one string,
            ' rather than one warning per line.
            warnings.Add(New SilaWebRejection(DesktopCountBookDiffersCode, String.Join("، ", names)))
        End If
        ' The response holds a book_differs array only when some line changed; otherwise Nothing
        ' is passed.
        Dim response As JObject = If(postedLines.Count > 0, New JObject(New JProperty("book_differs", postedLines)), Nothing)
        CompleteOffline(c, tx, request, "TblFatora", "FatoraID", result.DocumentID, sheetId, warnings, result, response)
        Return result
    End Function

    ''' <summary>
    ''' Finds a session id recorded earlier for this request, returning 0 when none is found. If the
    ''' Audit table lacks a Detail column, both queries return 0 without touching JSON.
    ''' </summary>
    Private Shared Function DesktopCountEarlierSession(c As SqlConnection, tx As SqlTransaction, requestId As Guid, Optional branchRow As DataRow = Nothing, Optional body As JObject = Nothing) As Long
        Dim direct As Object = VelratoStoreRepository.Scalar(c, tx, _
            "IF COL_LENGTH(N'sila_web.Audit',N'Detail') IS NULL SELECT CONVERT(bigint,0) ELSE " & _
            "EXEC sys.sp_executesql N'SELECT ISNULL((SELECT TOP(1) TRY_CONVERT(bigint,JSON_VALUE(Detail,''$.session_id'')) " & _
            "FROM sila_web.Audit WHERE Action=@a AND EntityID=@e ORDER BY AuditID DESC),0)'," & _
            "N'@a nvarchar(60),@e nvarchar(100)',@a=@a,@e=@e",
            "@a", DesktopCountSessionAction, "@e", requestId.ToString("D"))
        Dim directId As Long = If(direct Is Nothing OrElse IsDBNull(direct), 0L, Convert.ToInt64(direct, CultureInfo.InvariantCulture))
        ' The fallback search runs only when the direct lookup by request id finds nothing and
        ' both branchRow and body are supplied.
        If directId > 0 OrElse branchRow Is Nothing OrElse body Is Nothing Then
            Return directId
        End If
        Dim offline As JObject = TryCast(body("offline"), JObject)
        Dim documentNo As String = If(offline Is Nothing OrElse offline("document_no") Is Nothing, "", Convert.ToString(offline("document_no"), CultureInfo.InvariantCulture).Trim())
        Dim device As String = If(branchRow.Table.Columns.Contains("OfflineDevice") AndAlso Not IsDBNull(branchRow("OfflineDevice")), _
            Convert.ToString(branchRow("OfflineDevice"), CultureInfo.InvariantCulture).Trim(), "")
        ' The fallback needs both an offline document_no and the row's OfflineDevice; if either is
        ' blank, the result is 0.
        If documentNo = "" OrElse device = "" Then
            Return 0L
        End If
        ' Matches other stock.count.submit requests from the same device with the same
        ' document_no, excluding this request. The newest audit entry wins, so a resent count can
        ' reuse the session already opened.
        Dim byFallback As Object = VelratoStoreRepository.Scalar(c, tx, _
            "IF COL_LENGTH(N'sila_web.Audit',N'Detail') IS NULL SELECT CONVERT(bigint,0) ELSE " & _
            "EXEC sys.sp_executesql N'SELECT ISNULL((SELECT TOP(1) TRY_CONVERT(bigint,JSON_VALUE(a.Detail,''$.session_id'')) " & _
            "FROM sila_web.Audit a JOIN sila_web.Request r ON LOWER(a.EntityID)=LOWER(CONVERT(nvarchar(100),r.RequestID)) " & _
            "WHERE a.Action=@a AND r.Kind=N''stock.count.submit'' AND r.RequestID<>@r AND CONVERT(nvarchar(20),r.OfflineDevice)=@d " & _
            "AND JSON_VALUE(r.Payload,''$.offline.document_no'')=@n ORDER BY a.AuditID DESC),0)'," & _
            "N'@a nvarchar(60),@r uniqueidentifier,@d nvarchar(20),@n nvarchar(100)',@a=@a,@r=@r,@d=@d,@n=@n",
            "@a", DesktopCountSessionAction, "@r", requestId, "@d", device, "@n", documentNo)
        Return If(byFallback Is Nothing OrElse IsDBNull(byFallback), 0L, Convert.ToInt64(byFallback, CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Records the session id under the request id so DesktopCountEarlierSession can find it. It
    ''' runs on its own connection with no transaction, so the entry persists even if the caller's
    ''' transaction rolls back.
    ''' </summary>
    Private Shared Sub DesktopCountRemember(connectionString As String, userNo As Long, requestId As Guid, sessionId As Long)
        Using c As New SqlConnection(connectionString)
            c.Open()
            ' The insert is skipped silently when Detail is absent. Detail stores compact JSON
            ' whose session_id is the path the lookup queries read.
            VelratoStoreRepository.Exec(c, Nothing, "IF COL_LENGTH(N'sila_web.Audit',N'Detail') IS NOT NULL EXEC sys.sp_executesql N'INSERT sila_web.Audit(Actor,Action,EntityID,Detail) VALUES(@u,@a,@e,@d)',N'@u bigint,@a nvarchar(60),@e nvarchar(100),@d nvarchar(max)',@u=@u,@a=@a,@e=@e,@d=@d",
                "@u", userNo, "@a", DesktopCountSessionAction, "@e", requestId.ToString("D"),
                "@d", (New JObject(New JProperty("by", "worker"), New JProperty("session_id", sessionId)).ToString(Newtonsoft.Json.Formatting.None)))
        End Using
    End Sub

End Class
