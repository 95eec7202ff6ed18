' Handles several web-request steps: hotel checkout validation and write-back, expense-account
' defaults and checks, automatic purchase documents for stock shortages, and desktop-style unit
' pricing. The checkout path runs ReadHotelCheckout first to validate the request and produce a
' value, then WriteHotelCheckout stores that value. The shortage path runs AutoPurchaseShortages
' on the draft, then ApplyAutoPurchase picks a purchase book, upserts lines and merges a summary
' into the outcome JSON. Pricing goes through DesktopUnitPriceAt, which reads price history via
' DefaultPriceTable and DefaultPriceSqlFor or the item's own prices, then finishes the figure with
' OldRuleFinish and optionally Taqreep.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Checks the target, permission, envelope shape, room, room status and checkout state, then
    ''' puts the date to store in value: DBNull to clear a recorded checkout, or a date to set one.
    ''' The result is False only when the document is waiting, the sheet allows posting from the web
    ''' and the user holds the approve permission for the kind.
    ''' </summary>
    Private Shared Function ReadHotelCheckout(c As SqlConnection, tx As SqlTransaction, user As WebUser, t As DocTarget, body As JObject, ByRef value As Object) As Boolean
        If Not HotelBook(t.SheetRow, t.Kind) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "checkout")
        Demand(user, "rooms.booking.checkout", "checkout")
        If TypeOf body("checkout") IsNot JObject Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "checkout")
        Allow(CType(body("checkout"), JObject), "checkout.", "date")
        Dim h = t.Header
        Dim rid = NumberOf(h, "RoomID")
        If rid <= 0 Then Throw New SilaWebRejection("WEB_ROOM_REQUIRED", "checkout")
        ' A missing or null RoomStatus column becomes -1 and passes; of the stored values, only 1
        ' is accepted.
        Dim rStatus = If(h.Table.Columns.Contains("RoomStatus") AndAlso Not IsDBNull(h("RoomStatus")), Convert.ToInt32(NumberOf(h, "RoomStatus")), -1)
        If rStatus <> -1 AndAlso rStatus <> 1 Then Throw New SilaWebRejection("WEB_CHECKOUT_STATUS", "checkout")
        Dim checkedOut = h.Table.Columns.Contains("RealCheckOutDate") AndAlso Not IsDBNull(h("RealCheckOutDate"))
        Dim raw = CType(body("checkout"), JObject)("date")
        value = DBNull.Value
        ' A null date means clearing, which requires an existing checkout; a date means setting,
        ' which requires that none is recorded yet.
        If raw Is Nothing OrElse raw.Type = JTokenType.Null Then
            If Not checkedOut Then Throw New SilaWebRejection("WEB_CHECKOUT_STATE", "checkout.date")
        Else
            If checkedOut Then Throw New SilaWebRejection("WEB_CHECKOUT_STATE", "checkout.date")
            Dim d = HotelDate(CType(body("checkout"), JObject), "date")
            ' The date must fall within the booked range, inclusive: with check-in on the 3rd and
            ' checkout on the 7th, the 3rd through the 7th pass and the 8th is rejected.
            If IsDBNull(h("CheckInDate")) OrElse IsDBNull(h("CheckOutDate")) OrElse
                    d > CDate(h("CheckOutDate")).Date OrElse d < CDate(h("CheckInDate")).Date Then _
                Throw New SilaWebRejection("WEB_CHECKOUT_DATE_INVALID", "checkout.date")
            value = d
        End If
        ' The stamp is demanded only after every content check has passed.
        DemandStamp(c, tx, "v1_core_invoice_stamp", t.SheetID, t.DocumentID, body)
        Return Not t.Waiting OrElse Not CanPostFromWeb(c, tx, t.Kind, t.SheetID) OrElse Not user.Can(SilaPermissionCatalog.DocumentPermissionKey(t.Kind, "approve"))
    End Function

    ''' <summary>
    ''' Updates every invoice row linked to the booking through HajezID and HajezDocumentType within
    ''' the target sheet; a DBNull value clears RealCheckOutDate.
    ''' </summary>
    Private Shared Sub WriteHotelCheckout(c As SqlConnection, tx As SqlTransaction, t As DocTarget, value As Object)
        VelratoStoreRepository.Exec(c, tx,
            "UPDATE dbo.TblFatora SET RealCheckOutDate=@v WHERE HajezID=@h AND HajezDocumentType=@hs AND DocumentType=@s",
            New Object() {"@v", value, "@h", CLng(NumberOf(t.Header, "HajezID")), "@hs", CLng(NumberOf(t.Header, "HajezDocumentType")), "@s", t.SheetID})
    End Sub

    ''' <summary>
    ''' When the program row's TreeType is 1, the account's direct parent must be the sheet's
    ''' configured expense parent; otherwise the parent may sit at the TreeID_3 level in ViewTree.
    ''' Deleted accounts never match, and the count must be exactly 1.
    ''' </summary>
    Private Shared Function ExpenseAccountAllowed(c As SqlConnection, tx As SqlTransaction, user As WebUser, sh As DataRow, account As Integer) As Boolean
        Dim parent = Convert.ToInt32(NumberOf(sh, "TreeID_FatoraTreeMasrof"))
        Dim direct = NumberOf(ProgRow(c, tx, user), "TreeType") = 1D
        Return CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblTree t WHERE t.TreeID=@t AND ISNULL(t.Del,0)=0 AND " & If(direct, "t.TreeParentID=@p", "EXISTS(SELECT 1 FROM dbo.ViewTree v WHERE v.TreeID=t.TreeID AND v.TreeID_3=@p)"), "@t", account, "@p", parent) = 1
    End Function

    ''' <summary>
    ''' Fills TreeID_2 only when the request did not set it, the sheet has Fatora_Masrof = 1, the
    ''' kind maps to a column, and that column holds a non-zero account.
    ''' </summary>
    Private Shared Sub DefaultExpenseAccount(sh As DataRow, kind As Integer, header As InvoiceHeaderPatch)
        If header.Has("TreeID_2") OrElse NumberOf(sh, "Fatora_Masrof") <> 1D Then Return
        Dim column = ExpenseAccountDefaultColumn(kind)
        If column = "" Then Return
        Dim acc = Convert.ToInt32(NumberOf(sh, column))
        If acc <> 0 Then header.Columns("TreeID_2") = acc
    End Sub

    ''' <summary>
    ''' Only kinds 1 to 4 map to a column; any other kind returns an empty string, which tells
    ''' DefaultExpenseAccount to skip.
    ''' </summary>
    Private Shared Function ExpenseAccountDefaultColumn(kind As Integer) As String
        Select Case kind
            Case 1 : Return "TreeID_TotalPay"
            Case 2 : Return "TreeID_TotalShra"
            Case 3 : Return "TreeID_MardodPay"
            Case 4 : Return "TreeID_MardodShra"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Returns an empty list unless the kind is an auto-purchase kind, the draft has items, the
    ''' sheet does not set SkipCheackItemMelsavel, and the program row enables AutoFatoraTempShra.
    ''' </summary>
    Private Shared Function AutoPurchaseShortages(c As SqlConnection, tx As SqlTransaction, user As WebUser, kind As Integer, sh As DataRow, draft As VelratoInvoiceEntryDraft) As List(Of AutoPurchaseShortage)
        Dim result As New List(Of AutoPurchaseShortage)
        If Array.IndexOf(AutoPurchaseKinds, kind) < 0 OrElse draft Is Nothing OrElse draft.Items Is Nothing Then Return result
        If NumberOf(sh, "SkipCheackItemMelsavel") = 1D Then Return result
        If NumberOf(ProgRow(c, tx, user), "AutoFatoraTempShra") <> 1D Then Return result
        Dim checked As New HashSet(Of Integer)
        For Each line In draft.Items
            ' Lines are judged one by one rather than summed per item; an item is recorded once
            ' its first short line is found.
            If line.ItemId <= 0 OrElse line.Kmia < 0 OrElse checked.Contains(line.ItemId) Then Continue For
            ' Reads the item's type, low threshold and cost, its default unit (UnitDefult = 1),
            ' and the stock figure for the draft's store; items with no default unit return no row
            ' and are skipped.
            Dim catRow = VelratoStoreRepository.Table(c, tx,
                "SELECT TOP(1) LTRIM(RTRIM(CONVERT(nvarchar(20),ISNULL(a.ItemType,N'')))) ItemType,ISNULL(a.ItemMelsavelLow,0) ItemMelsavelLow,ISNULL(a.ItemCost,0) ItemCost,u.UnitID,ISNULL(u.UnitKmia,0) UnitKmia,ISNULL((SELECT TOP(1) StoreMelsavel FROM dbo.TblStoreItem WHERE ItemID=a.ItemID AND StoreID=@st),0) StoreMelsavel FROM dbo.TblItem a JOIN dbo.TblUnity u ON u.ItemID=a.ItemID AND u.UnitDefult=1 WHERE a.ItemID=@i",
                "@i", line.ItemId, "@st", draft.StoreId)
            If catRow.Rows.Count = 0 Then Continue For
            Dim cat = catRow.Rows(0)
            ' Items of type "1" are never reported.
            If Convert.ToString(cat("ItemType"), CultureInfo.InvariantCulture) = "1" Then Continue For
            Dim melsavelLow = NumberOf(cat, "ItemMelsavelLow")
            ' A line is short when stock minus its quantity drops below the threshold: stock 10,
            ' quantity 7, threshold 5 gives 3 < 5, so it is reported. A threshold of 0 turns the
            ' check off.
            If melsavelLow = 0D OrElse NumberOf(cat, "StoreMelsavel") - line.Kmia >= melsavelLow Then Continue For
            checked.Add(line.ItemId)
            result.Add(New AutoPurchaseShortage With {
                    .ItemID = line.ItemId, .UnitID = Convert.ToInt32(NumberOf(cat, "UnitID")),
                    .UnitKmia = NumberOf(cat, "UnitKmia"), .ItemCost = NumberOf(cat, "ItemCost")})
        Next
        Return result
    End Function

    ''' <summary>
    ''' Lists undeleted sheets of DocumentType 13 within the branch filter. A UserNo of 0 sees all
    ''' of them; any other user sees only sheets granted to their user group or to one of their
    ''' security-role groups.
    ''' </summary>
    Private Shared Function AutoPurchaseBooks(c As SqlConnection, tx As SqlTransaction, user As WebUser) As DataTable
        Return VelratoStoreRepository.Table(c, tx,
            "SELECT s.SheetID,CONVERT(nvarchar(200),ISNULL(s.SheetName,N'')) SheetName " &
            "FROM dbo.TblSheet s WHERE s.DocumentType=13 AND ISNULL(s.Del,0)=0 " & BookBranchFilter(user) & "AND (@u=0 OR EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet g WHERE g.SheetID=s.SheetID AND g.GroupNo IN(SELECT u.GroupNo FROM dbo.TblUser u WHERE u.UserNo=@u AND ISNULL(u.GroupNo,0)>0 UNION SELECT r.GroupNo FROM dbo.TblUserSecurityRole r WHERE r.UserNo=@u))) ORDER BY s.SheetID",
            "@u", user.UserNo, "@b", user.Dims.CurrentBranchID)
    End Function

    ''' <summary>
    ''' Returns Nothing and leaves outcome untouched when there are no shortages; otherwise it
    ''' returns the auto_purchase summary and also merges it into outcome.ResultJson.
    ''' </summary>
    Private Shared Function ApplyAutoPurchase(c As SqlConnection,
                                              tx As SqlTransaction,
                                              user As WebUser,
                                              body As JObject,
                                              shortages As List(Of AutoPurchaseShortage),
                                              sourceSheet As Integer,
                                              sourceDocument As Integer,
                                              outcome As Outcome) As JObject
        Dim bookRaw = Id(body, "auto_purchase_book_id", "auto_purchase_book_id", False)
        If shortages Is Nothing OrElse shortages.Count = 0 Then
            Return Nothing
        End If
        Dim books = AutoPurchaseBooks(c, tx, user)
        Dim targetSheet = 0
        ' An explicit book must be one of the user's listed books or the request is rejected;
        ' without one, a book is chosen only when exactly one is listed.
        If bookRaw > 0 Then
            If Not books.Rows.Cast(Of DataRow)().Any(Function(b) NumberOf(b, "SheetID") = bookRaw) Then _
                    Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "auto_purchase_book_id")
            targetSheet = bookRaw
        ElseIf books.Rows.Count = 1 Then
            targetSheet = Convert.ToInt32(NumberOf(books.Rows(0), "SheetID"))
        End If
        Dim note = shortages.Select(Function(s) s.ItemID)
        Dim meta As JObject =
        New JObject(New JProperty("items", New JArray(note)))

        ' With no book chosen, nothing is written; the summary gives the reason (no_book when the
        ' list is empty, otherwise book_required) and lists the candidate books.
        If targetSheet = 0 Then
            meta("skipped") = If(books.Rows.Count = 0, "no_book", "book_required")
            meta("books") = New JArray(books.Rows.Cast(Of DataRow)().Select(Function(b) New JObject({
                    New JProperty("id", Convert.ToInt32(NumberOf(b, "SheetID"))),
                    New JProperty("name", Convert.ToString(b("SheetName"), CultureInfo.InvariantCulture))})))
        Else
            ' Loads the source invoice together with its sheet name, which builds the note text
            ' added to the purchase document.
            Dim src = VelratoStoreRepository.Table(c, tx,
            "SELECT f.*,CONVERT(nvarchar(200),ISNULL(s.SheetName,N'')) SourceSheetName " &
            "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
            "WHERE f.FatoraID=@d AND f.DocumentType=@s",
            "@d", sourceDocument, "@s", sourceSheet).Rows(0)
            Dim baseNote = If(IsDBNull(src("FatoraNote")), "", Convert.ToString(src("FatoraNote"), CultureInfo.InvariantCulture)).Trim()
            ' Appends one line to the source note that names the source sheet in brackets,
            ' followed by the source document number.
            Dim noteText = baseNote & vbCrLf & "من [ " & Convert.ToString(src("SourceSheetName"), CultureInfo.InvariantCulture) &
            " ] رقم: [ " & sourceDocument.ToString(CultureInfo.InvariantCulture) & " ] "
            Dim carried As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            ' Only project, branch and project-item values that exist and are non-null are carried
            ' to the purchase document.
            For Each col In {"ProjectID", "BranchID", "ProjectItemID"}
                If src.Table.Columns.Contains(col) AndAlso Not IsDBNull(src(col)) Then _
                carried(col) = src(col)
            Next
            Dim classification As SilaDocumentClassificationLevel? = Nothing
            ' Classification is passed only when labels are enabled; a classification requested by
            ' the user takes priority over the source document's.
            If (SilaDocumentClassification.LabelEnabled()) Then classification = If(user.RequestedClassification.HasValue, user.RequestedClassification, SilaDocumentClassification.Parse(src("DocumentClassification")))
            Dim targetDocument As Integer = 0
            Dim createdAny As Boolean = False
            ' All shortages go to the same target sheet; targetDocument keeps the id returned for
            ' the last line, and createdAny records whether any call reported a new document.
            For Each short_ In shortages
                Dim targetDocumentNew As Boolean
                targetDocument = SilaInvoiceEntryService.UpsertWebAutoPurchaseLine(
                    c, tx, CInt(user.UserNo), targetSheet, Convert.ToInt32(NumberOf(src, "StoreID")),
                    Convert.ToInt32(NumberOf(src, "TreeCostID")), Convert.ToInt32(NumberOf(src, "CurrID")),
                    NumberOf(src, "CurrSarf"), short_.ItemID, short_.UnitID, short_.UnitKmia, short_.ItemCost,
                    noteText, carried, targetDocumentNew, classification)
                createdAny = createdAny OrElse targetDocumentNew
            Next
            ' The origin row is written only when a document was newly created and the origin
            ' table exists; the NOT EXISTS guard stops a second row for the same document.
            If createdAny AndAlso ObjectExists(c, tx, "sila_web.DocumentOrigin") Then _
            VelratoStoreRepository.Exec(c, tx,
            "IF NOT EXISTS(SELECT 1 FROM sila_web.DocumentOrigin WHERE SheetID=@s AND DocumentID=@d) " &
            "INSERT sila_web.DocumentOrigin(SheetID,DocumentID,Family,UserNo,RequestID) " &
            "VALUES(@s,@d,'invoice',@u,NULL)", "@s", targetSheet, "@d", targetDocument,
            "@u", user.UserNo)
            meta("sheet_id") = targetSheet : meta("document_id") = targetDocument
            meta("document_no") = Convert.ToString(
            VelratoStoreRepository.Scalar(c, tx, "SELECT DocumentNo FROM dbo.TblFatora WHERE FatoraID=@d AND DocumentType=@s", "@d", targetDocument, "@s", targetSheet),
            CultureInfo.InvariantCulture)
        End If
        ' Keeps the outcome's existing JSON keys and replaces only auto_purchase.
        Dim merged = If(String.IsNullOrEmpty(outcome.ResultJson), New JObject(), JObject.Parse(outcome.ResultJson))
        merged("auto_purchase") = meta : outcome.ResultJson = merged.ToString(Formatting.None)
        Return meta
    End Function

    ''' <summary>
    ''' The price may be changed when the trimmed item type is "1" or the user holds the sales
    ''' change-price permission.
    ''' </summary>
    Private Shared Function PriceIsFree(user As WebUser, cat As DataRow) As Boolean
        Return Convert.ToString(cat("ItemType"), CultureInfo.InvariantCulture).Trim() = "1" OrElse user.Can("sales.changeprice.access")
    End Function

    ' Without a capture time the plain DefaultPriceSql is returned; otherwise
    ' price history is limited to entries before @cap.
    Friend Shared Function DefaultPriceSqlFor(capturedUtc As System.Nullable(Of DateTime), costOverride As Boolean) As String
        ' With a capture time, the apply text goes in before the sheet join, and a filter goes in
        ' before the ORDER BY. That filter keeps rows whose capture time is before @cap, rows with
        ' no save date, and rows whose local save date and time, shifted to UTC by the server's
        ' current offset, fall before @cap.
        If Not capturedUtc.HasValue Then Return DefaultPriceSql
        Dim sql = InsertOnce(DefaultPriceSql, "JOIN dbo.TblSheet s ON a.DocumentType=s.SheetID ", DesktopCaptureApplySql)
        sql = InsertOnce(sql, "ORDER BY b.DocumentDate DESC,a.IDNumber DESC", "AND 1=CASE WHEN dr.CapturedUtc IS NOT NULL THEN CASE WHEN dr.CapturedUtc<@cap THEN 1 ELSE 0 END WHEN b.SaveDate IS NULL THEN 1 WHEN DATEADD(minute,-DATEDIFF(minute,SYSUTCDATETIME(),SYSDATETIME()),CAST(b.SaveDate AS datetime)+CAST(ISNULL(b.SaveTime,CAST('00:00' AS time)) AS datetime))<@cap THEN 1 ELSE 0 END ")
        ' In cost-override mode, a CROSS APPLY yields @ic when @ich = 1, else i.ItemCost. Every
        ' i.ItemCost in the text before that CROSS APPLY is then rewritten to ic.C, while the
        ' CROSS APPLY keeps i.ItemCost as its fallback.
        If costOverride Then
            sql = InsertOnce(sql, "OUTER APPLY(SELECT TOP(1) ROUND(", "CROSS APPLY(SELECT CASE WHEN @ich=1 THEN CONVERT(decimal(21,6),@ic) ELSE i.ItemCost END C) ic ")
            Dim head = sql.Substring(0, sql.IndexOf("CROSS APPLY(SELECT CASE WHEN @ich=1", StringComparison.Ordinal))
            sql = head.Replace("i.ItemCost", "ic.C") & sql.Substring(head.Length)
        End If
        Return sql
    End Function

    ''' <summary>
    ''' Inserts text directly before a marker that must occur exactly once, so a change to
    ''' DefaultPriceSql that drops or repeats a marker fails loudly here instead of producing
    ''' altered SQL.
    ''' </summary>
    Private Shared Function InsertOnce(sql As String, marker As String, text As String) As String
        Dim position = sql.IndexOf(marker, StringComparison.Ordinal)
        If position < 0 OrElse sql.IndexOf(marker, position + 1, StringComparison.Ordinal) >= 0 Then Throw New InvalidOperationException("DefaultPriceSqlFor marker")
        Return sql.Substring(0, position) & text & sql.Substring(position)
    End Function

    ''' <summary>
    ''' There are three query shapes: the plain query when there is no rule or capture time; the
    ''' capture-time query with an override cost when the rule holds a cost-before value for the
    ''' item; otherwise the capture-time query alone.
    ''' </summary>
    Friend Shared Function DefaultPriceTable(c As SqlConnection, tx As SqlTransaction, item As Integer, unit As Integer, currencyId As Integer, rule As DesktopPriceRule) As DataTable
        If rule Is Nothing OrElse Not rule.CapturedUtc.HasValue Then Return VelratoStoreRepository.Table(c, tx, DefaultPriceSql, "@i", item, "@u", unit, "@c", currencyId)
        Dim costBefore As Decimal
        If rule.CostBefore.TryGetValue(item, costBefore) Then Return VelratoStoreRepository.Table(
        c, tx, DefaultPriceSqlFor(rule.CapturedUtc, costOverride:=True),
        "@i", item, "@u", unit, "@c", currencyId, "@cap", rule.CapturedUtc.Value, "@ich", 1, "@ic", costBefore)
        Return VelratoStoreRepository.Table(c, tx, DefaultPriceSqlFor(rule.CapturedUtc, costOverride:=False), "@i", item, "@u", unit, "@c", currencyId, "@cap", rule.CapturedUtc.Value)
    End Function

    ''' <summary>
    ''' Scales a per-base price to the unit by factor. For CostPrice, the item cost is divided by
    ''' the currency rate and multiplied by factor, then rounded to 3 places: cost 12, rate 4,
    ''' factor 2.5 gives 7.500. For other columns, a non-zero lastPerBase times factor wins;
    ''' PurchasePrice6 keeps 6 places and other columns keep 3.
    ''' </summary>
    Friend Shared Function DefaultPriceTwin(column As String, lastPerBase As System.Nullable(Of Decimal), itemCost As System.Nullable(Of Decimal), currencyRate As Decimal, factor As Decimal) As System.Nullable(Of Decimal)
        Dim itemValue As System.Nullable(Of Decimal) = Nothing
        If currencyRate <> 0D Then
            ' For CostPrice, a missing item cost counts as 0, while a zero currency rate leaves
            ' the value as Nothing.
            If column = "CostPrice" Then
                itemValue = RoundAway(RoundAway(itemCost.GetValueOrDefault() / currencyRate, 19) * factor, 6)
            ElseIf itemCost.HasValue Then
                itemValue = RoundAway(RoundAway(itemCost.Value / currencyRate, 19) * factor, 6)
            End If
        End If
        If column = "CostPrice" Then
            Return If(itemValue Is Nothing, Nothing, New Decimal?(RoundAway(itemValue.Value, 3)))
        End If
        Dim basePer = If(lastPerBase.HasValue AndAlso lastPerBase.Value <> 0D, New Decimal?(lastPerBase.Value * factor), itemValue)
        Return If(basePer Is Nothing, Nothing, New Decimal?(If(column = "PurchasePrice6", RoundAway(basePer.Value, 6), RoundAway(basePer.Value, 3))))
    End Function

    ''' <summary>
    ''' Adds the markup percentage, then optionally snaps down to a quarter. Math.Round on a decimal
    ''' rounds half to even: price 10 with markup 15 gives 11.5.
    ''' </summary>
    Friend Shared Function OldRuleFinish(price As Decimal, markup As Decimal, rounding As Boolean) As Decimal
        If markup <> 0D Then price = Math.Round(price + Math.Round(markup / 100D * price, 3), 3)
        If rounding Then price = Taqreep(price)
        Return price
    End Function

    ''' <summary>
    ''' Follows the same steps as OldRuleFinish but applies RoundAway on the outer steps and always
    ''' returns 3 decimal places.
    ''' </summary>
    Friend Shared Function ScreenRuleFinish(price As Decimal, markup As Decimal, rounding As Boolean) As Decimal
        If markup <> 0D Then price = RoundAway(price + Math.Round(markup / 100D * price, 3), 3)
        If rounding Then price = RoundAway(SilaWebRequests.Taqreep(price), 3)
        Return RoundAway(price, 3)
    End Function

    Private Shared Function DesktopUnitPrice(c As SqlConnection, tx As SqlTransaction, kind As Integer, priceType As Integer, cat As DataRow, item As Integer, unit As Integer, factor As Decimal, currencyId As Integer, rate As Decimal, bookMarkup As Decimal, Optional rounding As Boolean = False) As System.Nullable(Of Decimal)
        Return DesktopUnitPriceAt(c, tx, kind, priceType, cat, item, unit, factor, currencyId, rate, bookMarkup, rounding, Nothing)
    End Function

    ''' <summary>
    ''' Purchase-side kinds (2, 4, 6, 13) always take PurchasePrice from history; sales-side kinds
    ''' take CostPrice from history only for price type 3. History must return exactly one row with
    ''' a non-null value.
    ''' </summary>
    Private Shared Function DesktopUnitPriceAt(c As SqlConnection, tx As SqlTransaction, kind As Integer, priceType As Integer, cat As DataRow, item As Integer, unit As Integer, factor As Decimal, currencyId As Integer, rate As Decimal, bookMarkup As Decimal, rounding As Boolean, rule As DesktopPriceRule) As System.Nullable(Of Decimal)
        Dim purchaseSide As Boolean = False
        Select Case kind
            Case 2, 4, 6, 13 : purchaseSide = True
        End Select
        Dim price As Decimal
        If purchaseSide OrElse priceType = 3 Then
            Dim historyTable = DefaultPriceTable(c, tx, item, unit, currencyId, rule)
            Dim column = If(priceType = 3 AndAlso Not purchaseSide, "CostPrice", "PurchasePrice")
            If historyTable.Rows.Count <> 1 OrElse IsDBNull(historyTable.Rows(0)(column)) Then Return Nothing
            price = Convert.ToDecimal(historyTable.Rows(0)(column), CultureInfo.InvariantCulture)
        ElseIf priceType = 0 Then
            ' Price type 0 uses the stored unit price directly, without factor, converted by the
            ' rate.
            price = Math.Round(Convert.ToDecimal(cat("UnitSar")) / rate, 3)
        ElseIf priceType = 1 OrElse priceType = 2 Then
            ' Price types 1 and 2 scale the item price by the unit factor: ItemSarJ 4, factor 12,
            ' rate 1 gives 48.000, and a 10 percent markup then gives 52.8.
            Dim itemSar = Convert.ToDecimal(cat(If(priceType = 1, "ItemSarJ", "ItemSarJJ")))
            price = Math.Round(itemSar * factor / rate, 3)
        Else
            Return Nothing
        End If
        Return OldRuleFinish(price, bookMarkup, rounding)
    End Function

    ''' <summary>
    ''' Rounds down to the nearest quarter: 7.6 gives 7.5, 7.24 gives 7, and -1.1 gives -1.25
    ''' because Math.Floor moves toward negative infinity.
    ''' </summary>
    Friend Shared Function Taqreep(value As Decimal) As Decimal
        Dim whole = Math.Floor(value)
        Dim fraction = value - whole
        Return whole + If(fraction < 0.25D, 0D, If(fraction < 0.5D, 0.25D, If(fraction < 0.75D, 0.5D, 0.75D)))
    End Function

    Private Shared Function TaqreepOn(c As SqlConnection, tx As SqlTransaction, user As WebUser) As Boolean
        Return NumberOf(ProgRow(c, tx, user), "AllowTaqreep") = 1D
    End Function

    ' Markup percentage from the account row's FatoraAddSarNisba text;
    ' Nothing when there is no row, column, value or percent sign.
    Private Shared Function GroupMarkupOf(accountRow As DataRow) As System.Nullable(Of Decimal)
        ' Parses only the text before the first percent sign, so "12.5%" gives 12.5.
        If accountRow Is Nothing OrElse Not accountRow.Table.Columns.Contains("FatoraAddSarNisba") OrElse IsDBNull(accountRow("FatoraAddSarNisba")) Then Return Nothing
        Dim raw = CStr(accountRow("FatoraAddSarNisba"))
        If Not raw.Contains("%") Then Return Nothing
        Dim parsed As Decimal
        If Decimal.TryParse(raw.Split("%"c)(0).Trim(), NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, parsed) Then Return parsed
        ' Text before the percent sign that cannot be parsed, such as "%" alone or "1,000%", gives
        ' 0 rather than Nothing.
        Return 0D
    End Function

End Class
