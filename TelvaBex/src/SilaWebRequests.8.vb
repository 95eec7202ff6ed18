' Validates web-submitted documents against the account tree, currencies, cost centers and hotel
' bookings, using a caller-supplied SQL connection and transaction. A failed check throws
' SilaWebRejection with an error code and the name of the offending field. Account checks climb
' the tree with recursive CTEs capped at 60 levels. They require the account to be a non-deleted
' leaf whose ancestry reaches a configured root. Hotel handling reads a stay from the body, sets
' its room-line quantities to the night count, checks the room against overlapping bookings under
' update locks, and then writes the stay onto the invoice row. Many checks skip their throw when
' DesktopWaits returns True.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

''' <summary>
''' Throws unless the account is a non-deleted, non-hidden leaf, meaning it has no non-deleted
''' child. Its ancestor chain, counting the account itself, must also contain the id stored in
''' rootColumn of the first TblTreeStatic row by IDNumber. A root of zero or less never matches.
''' rootColumn is placed into the SQL as a column name, so it must name a TblTreeStatic column.
''' </summary>
Private Shared Sub RequireLeafUnder(c As SqlConnection, tx As SqlTransaction, account As Integer, rootColumn As String, field As String)
    ' The CTE starts at the account at depth 0 and follows TreeParentID upward. The Depth<60 guard
    ' ends the recursion on cyclic or very deep chains, so a root more than 60 levels up is not
    ' found.
    Dim ancestry = "WITH up AS(SELECT TreeID,TreeParentID,0 Depth FROM dbo.TblTree WHERE TreeID=@a UNION ALL SELECT p.TreeID,p.TreeParentID,u.Depth+1 FROM dbo.TblTree p JOIN up u ON p.TreeID=u.TreeParentID WHERE u.Depth<60) "
    Dim ok = Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, ancestry & "SELECT COUNT(*) FROM dbo.TblTree t WHERE t.TreeID=@a AND ISNULL(t.Del,0)=0 AND ISNULL(t.HideTree,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0) AND EXISTS(SELECT 1 FROM up JOIN (SELECT TOP(1) [" & rootColumn & "] Root FROM dbo.TblTreeStatic ORDER BY IDNumber) r ON up.TreeID=r.Root AND r.Root>0)", "@a", account))
    If ok <> 1 Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", field)
End Sub

''' <summary>
''' Accepts the cash box as soon as one of four checks passes, in this order: a visible leaf under
''' TreeID_Khazena; a visible leaf whose direct parent is one of the sheet's Esal accounts; for
''' users holding both permissions, a visible leaf under the bank or card root; or, when isOriginal
''' is set, any non-deleted leaf whether hidden or not. If none passes, it throws.
''' </summary>
Private Shared Sub RequireCashSideAccount(c As SqlConnection, tx As SqlTransaction, user As WebUser, sheet As DataRow, kind As Integer, cashBox As Integer, isOriginal As Boolean)
    If IsLeafUnder(c, tx, cashBox, "TreeID_Khazena", True) Then Exit Sub
    ' Kind 8 reads the _ma pair of sheet columns and every other kind reads the _da pair.
    Dim esalFields = If(kind = 8, {"EsalTreeID_ma", "EsalTreeID_ma2"}, {"EsalTreeID_da", "EsalTreeID_da2"})
    ' Zero and missing values are dropped, so a sheet with neither column set skips the parent
    ' check. The ids are integers, so joining them builds the IN list from digits and commas only.
    Dim esalBoxes = esalFields.Select(Function(column) CInt(NumberOf(sheet, column))).Where(Function(id) id > 0).ToArray()
    If esalBoxes.Length > 0 AndAlso CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblTree t WHERE t.TreeID=@a AND t.TreeParentID IN(" & String.Join(",", esalBoxes) & ") AND ISNULL(t.Del,0)=0 AND ISNULL(t.HideTree,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0)", "@a", cashBox) = 1 Then Exit Sub
    If user.Can("receipts.changecashbox.access") AndAlso user.Can("accounting.showalltree.access") AndAlso (IsLeafUnder(c, tx, cashBox, "TreeID_Bank", True) OrElse IsLeafUnder(c, tx, cashBox, "TreeID_CardKhazena", True)) Then Exit Sub
    ' This last fallback ignores HideTree and every root, so it accepts any existing non-deleted
    ' leaf.
    If isOriginal AndAlso CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblTree t WHERE t.TreeID=@a AND ISNULL(t.Del,0)=0 AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0)", "@a", cashBox) = 1 Then Exit Sub
    Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", "cashbox_id")
End Sub

Private Shared Function IsLeafUnder(c As SqlConnection, tx As SqlTransaction, account As Integer, rootColumn As String, visibleOnly As Boolean) As Boolean
    Dim ancestry = "WITH up AS(SELECT TreeID,TreeParentID,0 Depth FROM dbo.TblTree WHERE TreeID=@a UNION ALL SELECT p.TreeID,p.TreeParentID,u.Depth+1 FROM dbo.TblTree p JOIN up u ON p.TreeID=u.TreeParentID WHERE u.Depth<60) "
    Return Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx, ancestry & "SELECT COUNT(*) FROM dbo.TblTree t WHERE t.TreeID=@a AND ISNULL(t.Del,0)=0 AND (ISNULL(t.HideTree,0)=0 OR @v=0) AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0) AND EXISTS(SELECT 1 FROM up JOIN (SELECT TOP(1) [" & rootColumn & "] Root FROM dbo.TblTreeStatic ORDER BY IDNumber) r ON up.TreeID=r.Root AND r.Root>0)", "@a", account, "@v", If(visibleOnly, 1, 0))) = 1
End Function

''' <summary>
''' Returns the multiplier for a currency. The lookup comes first, so even the base currency must
''' exist undeleted in TblCurrency. The base currency then returns 1. Any other currency returns
''' CurrSarf rounded to four places, away from zero. A null, zero or negative CurrSarf becomes 1
''' when zeroIsOne is set and is rejected otherwise.
''' </summary>
Private Shared Function Currency(c As SqlConnection, tx As SqlTransaction, currencyId As Integer, Optional zeroIsOne As Boolean = False) As Decimal
    Dim currencyTable = VelratoStoreRepository.Table(c, tx, "SELECT CurrSarf FROM dbo.TblCurrency WHERE CurrID=@id AND ISNULL(Del,0)=0", "@id", currencyId)
    If currencyTable.Rows.Count = 0 Then Throw New SilaWebRejection("WEB_CURRENCY_MISMATCH", "currency_id")
    If currencyId = BaseCurrency(c, tx) Then Return 1D
    Dim rateCell = currencyTable.Rows(0)("CurrSarf")
    ' Example: a stored 3.75005 becomes 3.7501, and a stored 3.75004 becomes 3.75.
    Dim rate = If(IsDBNull(rateCell), 0D, Decimal.Round(Convert.ToDecimal(rateCell, CultureInfo.InvariantCulture), 4, MidpointRounding.AwayFromZero))
    If rate <= 0 AndAlso zeroIsOne Then Return 1D
    If rate <= 0 Then Throw New SilaWebRejection("WEB_CURRENCY_MISMATCH", "currency_id")
    Return rate
End Function

''' <summary>
''' Works out the rate to store on a document. The configured rate is looked up first, so an unknown
''' currency is rejected even when the body supplies a rate. During desktop requests a non-positive
''' configured rate becomes 1 instead of being rejected.
''' </summary>
Private Shared Function DocumentRate(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject, currencyId As Integer, Optional documentCurrency As Integer = 0, Optional existingRate As Decimal = 0) As Decimal
    Dim configured = Currency(c, tx, currencyId, desktopRequestActive)
    If currencyId = BaseCurrency(c, tx) Then
        ' The base currency always has rate 1; any other supplied rate is rejected.
        If Present(body, "rate") AndAlso RateValue(body, "rate", "rate") <> 1D Then
            Throw New SilaWebRejection("WEB_RATE_CHANGED", "rate")
        End If
        Return 1D
    End If
    ' When editing a document that already uses this currency with a positive stored rate, that
    ' stored rate is expected. Example: stored 3.70 and configured now 3.75. Omitting rate keeps
    ' 3.70. Sending 3.75 differs from the expected 3.70, so it is accepted only for desktop
    ' requests or users with the rates permission.
    Dim expected = If(documentCurrency = currencyId AndAlso existingRate > 0, existingRate, configured)
    If Not Present(body, "rate") Then Return expected
    Dim supplied = RateValue(body, "rate", "rate")
    ' Decimal equality ignores scale, so a supplied 3.7 matches an expected 3.70.
    If supplied = expected Then Return expected
    If desktopRequestActive OrElse user.Can("receipts.currency.rates.access") Then Return supplied
    Throw New SilaWebRejection("WEB_RATE_CHANGED", "rate")
End Function

''' <summary>
''' Same leaf check, but it climbs the parent links returned by CardParentRows instead of
''' TblTree.TreeParentID, skipping deleted links. The account needs its own non-deleted link row,
''' otherwise the CTE is empty and the check fails. A leaf must have no non-deleted child in either
''' TblTree or the links. Hidden accounts pass only when showHidden is 1.
''' </summary>
Private Shared Sub RequireDocumentCardUnderRoot(c As SqlConnection, tx As SqlTransaction, account As Integer, rootColumn As String, field As String, showHidden As Integer, Optional bookRoot As Integer = 0)
    Dim ancestry = "WITH edges AS (" & CardParentRows(c, tx, False) & "),up AS(SELECT TreeID,ParentID,0 Depth FROM edges WHERE TreeID=@a AND ISNULL(Del,0)=0 UNION ALL SELECT p.TreeID,p.ParentID,u.Depth+1 FROM edges p JOIN up u ON p.TreeID=u.ParentID WHERE ISNULL(p.Del,0)=0 AND u.Depth<60)"
    Dim sql = ancestry & " SELECT COUNT(*) FROM dbo.TblTree t WHERE t.TreeID=@a AND (ISNULL(t.HideTree,0)=0 OR @h=1) AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0) AND NOT EXISTS(SELECT 1 FROM edges k WHERE k.ParentID=t.TreeID AND ISNULL(k.Del,0)=0) "
    ' A positive bookRoot replaces the global TblTreeStatic root: the ancestry must then contain
    ' bookRoot, and a failure reports WEB_ACCOUNT_OUTSIDE_BOOK.
    sql &= If(bookRoot > 0, "AND EXISTS(SELECT 1 FROM up WHERE TreeID=@b)", "AND EXISTS(SELECT 1 FROM up JOIN (SELECT TOP(1) [" & rootColumn & "] Root FROM dbo.TblTreeStatic ORDER BY IDNumber) r ON up.TreeID=r.Root AND r.Root>0)")
    If CountOf(c, tx, sql, "@a", account, "@h", showHidden, "@b", bookRoot) <> 1 Then Throw New SilaWebRejection(If(bookRoot > 0, "WEB_ACCOUNT_OUTSIDE_BOOK", "WEB_ACCOUNT_UNAVAILABLE"), field)
End Sub

Private Shared Sub RequireLeafUnderBookRoots(c As SqlConnection, tx As SqlTransaction, user As WebUser, sh As DataRow, kind As Integer, account As Integer, field As String, Optional profileRoot As String = Nothing)
    ' Hidden accounts become acceptable when any security row of the user's group has ShowHideTree
    ' set.
    Dim showHidden = If(CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblSecurity WHERE GroupNo=@g AND ISNULL(ShowHideTree,0)<>0", "@g", user.GroupNo) > 0, 1, 0)
    Dim visible = "ISNULL(t.Del,0)=0 AND (ISNULL(t.HideTree,0)=0 OR @h=1) AND NOT EXISTS(SELECT 1 FROM dbo.TblTree k WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0)"
    Dim invoiceRoot = CInt(NumberOf(sh, "TreeID_FatoraTree"))
    Dim altInvoiceRoot = CInt(NumberOf(sh, "TreeID_FatoraTree2"))
    ' When the sheet names invoice roots, the account must be a direct child, through the card
    ' links, of one of them; being a deeper descendant is not enough. NULLIF makes a zero root
    ' match nothing. The count must be exactly one matching link row.
    If invoiceRoot > 0 OrElse altInvoiceRoot > 0 Then
        ' Only an empty profileRoot sets cardScope; Nothing leaves it False.
        Dim cardScope = profileRoot IsNot Nothing AndAlso profileRoot.Length = 0
        Dim sql = "WITH edges AS (" & CardParentRows(c, tx, cardScope) & ") " & "SELECT COUNT(*) FROM dbo.TblTree t JOIN edges e ON e.TreeID=t.TreeID WHERE t.TreeID=@a AND (e.ParentID=NULLIF(@p1,0) OR e.ParentID=NULLIF(@p2,0)) AND NOT EXISTS(SELECT 1 FROM edges k WHERE k.ParentID=t.TreeID AND ISNULL(k.Del,0)=0) AND " & visible
        If CountOf(c, tx, sql, "@a", account, "@p1", invoiceRoot, "@p2", altInvoiceRoot, "@h", showHidden) <> 1 Then Throw New SilaWebRejection("WEB_ACCOUNT_OUTSIDE_BOOK", field)
        Exit Sub
    End If
    ' Root column choice: a non-empty profileRoot wins, then TreeID_Supplier for kinds 2 and 4,
    ' and TreeID_Customer otherwise. The sheet's value in that same column becomes the book root.
    ' When that value is zero, the check falls back to the global root.
    Dim root = If(String.IsNullOrEmpty(profileRoot), If(kind = 2 OrElse kind = 4, "TreeID_Supplier", "TreeID_Customer"), profileRoot)
    RequireDocumentCardUnderRoot(c, tx, account, root, field, showHidden, CInt(NumberOf(sh, root)))
End Sub

Private Shared Sub RequireBookCurrency(c As SqlConnection, tx As SqlTransaction, bookCurrency As Integer, currencyId As Integer)
    ' A book with its own currency accepts documents only in that currency.
    If bookCurrency > 0 AndAlso currencyId <> bookCurrency Then
        Throw New SilaWebRejection("WEB_BOOK_CURRENCY_LOCKED", "currency_id")
    End If
End Sub

Private Shared Function BookMarkupOf(sh As DataRow) As Decimal
    ' Book markup (FatoraAddSarNisba) is read as the number before the percent sign;
    ' without a percent sign there is no markup.
    Dim raw = TextOf(sh, "FatoraAddSarNisba")
    If Not raw.Contains("%") Then Return 0D
    Dim percent As Decimal
    ' Example: "12.5 %" gives 12.5 and "-3%" gives -3. "1,000%" and "abc%" give 0 because
    ' thousands separators and text do not parse.
    Return If(Decimal.TryParse(raw.Split("%"c)(0).Trim(), NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, percent), percent, 0D)
End Function
Private Shared Function SeesHiddenAccounts(user As WebUser) As Boolean
    Return user.Can("accounting.hideaccounts.access")
End Function
Private Shared Sub DemandInvoiceVisible(c As SqlConnection, tx As SqlTransaction, user As WebUser, h As DataRow)
    ' An invoice of another cost center, or on a hidden account without the
    ' hideaccounts permission, is treated as missing.
    If user.TreeCostID <> 0 AndAlso CLng(NumberOf(h, "TreeCostID")) <> user.TreeCostID Then
        Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
    End If
    If SeesHiddenAccounts(user) Then Exit Sub
    Dim acct = CLng(NumberOf(h, "TreeID"))
    ' An invoice whose TreeID is zero or missing skips the hidden-account lookup.
    If acct > 0 AndAlso CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblTree WHERE TreeID=@a AND ISNULL(HideTree,0)=1", "@a", acct) > 0 Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
End Sub
Private Shared Sub DemandReceiptVisible(c As SqlConnection, tx As SqlTransaction, user As WebUser, h As DataRow, kind As Integer)
    ' A receipt belongs to one cost center on both sides; another cost center's receipt
    ' is indistinguishable from a missing one.
    If user.TreeCostID <> 0 Then
        If CLng(NumberOf(h, "TreeCostID_ma")) <> user.TreeCostID OrElse CLng(NumberOf(h, "TreeCostID_da")) <> user.TreeCostID Then
            Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
        End If
    End If
    If SeesHiddenAccounts(user) Then Exit Sub
    Dim mdn = CLng(NumberOf(h, "TreeID_ma"))
    Dim mdanat = CLng(NumberOf(h, "TreeID_da"))
    ' If neither side's account is hidden, the receipt is visible without further checks.
    If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblTree WHERE TreeID IN(@m,@d) AND ISNULL(HideTree,0)=1", "@m", mdn, "@d", mdanat) = 0 Then Exit Sub
    ' Payment and collection receipts against the user's own cash box stay visible.
    If (kind = 8 OrElse kind = 12) AndAlso mdn > 0 AndAlso mdn = user.KhazenaID Then Exit Sub
    Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "document_id")
End Sub

Private Shared Sub RequireCostCenter(c As SqlConnection, tx As SqlTransaction, user As WebUser, missing As Boolean, field As String)
    ' EnterTreeCost=1 requires a cost center unless the user may leave it empty.
    If missing AndAlso NumberOf(ProgRow(c, tx, user), "EnterTreeCost") = 1D AndAlso Not user.Can("accounting.changecostcenter.access") AndAlso Not DesktopWaits("WEB_COST_CENTER_REQUIRED", field) Then Throw New SilaWebRejection("WEB_COST_CENTER_REQUIRED", field)
End Sub
Private Shared Sub RequireOrderLink(c As SqlConnection, tx As SqlTransaction, user As WebUser, kind As Integer, linked As Boolean)
    ' The rule is skipped for kinds 17 and 18, when EnterFatoraGarmetra is not 1, when
    ' SilaLegacyOrderLink does not apply, when an order is linked, or when the user holds the skip
    ' permission. DesktopWaits comes last, so it is reached only when nothing else excuses the
    ' missing order.
    If kind = 17 OrElse kind = 18 OrElse NumberOf(ProgRow(c, tx, user), "EnterFatoraGarmetra") <> 1D OrElse Not SilaLegacyOrderLink.RuleApplies(c, tx) OrElse linked OrElse user.Can("workorders.skipinvoices.access") OrElse DesktopWaits("WEB_ORDER_REQUIRED", "header.order_document_id") Then Exit Sub
    Throw New SilaWebRejection("WEB_ORDER_REQUIRED", "header.order_document_id")
End Sub
Private Shared Function RoomsLicensed() As Boolean
    ' The hotel fields belong to the licensed Rooms scope.
    Try
        Return VelratoModuleAccessService.ScopeAvailable("Rooms")
    Catch
        Return False
    End Try
End Function
Private Shared Function HotelBook(sh As DataRow, kind As Integer) As Boolean
    ' Only kind 1 sheets flagged Fatora_Hotel qualify. The license check runs last, so other
    ' sheets never reach it.
    Return kind = 1 AndAlso NumberOf(sh, "Fatora_Hotel") = 1D AndAlso RoomsLicensed()
End Function
Private Shared Function HotelSheetOf(c As SqlConnection, tx As SqlTransaction, user As WebUser, body As JObject, kind As Integer) As DataRow
    If kind <> 1 Then Return Nothing
    Try
        Dim sh = Sheet(c, tx, user, Id(body, "sheet_id", "sheet_id", False), kind)
        Return If(HotelBook(sh, kind), sh, Nothing)
    Catch rejection As SilaWebRejection
        Return Nothing
    End Try
End Function
Private Shared Function HotelDate(o As JObject, name As String) As Date
    Dim result As Date
    Dim value = o(name)
    ' A missing value, a non-string, any format other than yyyy-MM-dd, and a date before
    ' 1753-01-01 all give the same error. That cutoff is the lower bound of SQL Server datetime.
    If value Is Nothing OrElse value.Type <> JTokenType.String OrElse Not Date.TryParseExact(CStr(value), "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, result) OrElse result < #1/1/1753# Then Throw New SilaWebRejection("WEB_STAY_DATES_REQUIRED", "hotel." & name)
    Return result
End Function
Private Shared Function ReadHotelStay(body As JObject) As HotelStay
    Dim token = body("hotel")
    ' An absent or null hotel member means no stay; a present value that is not an object is an
    ' envelope error.
    If token Is Nothing OrElse token.Type = JTokenType.Null Then Return Nothing
    Dim o = TryCast(token, JObject)
    If o Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "hotel")
    Allow(o, "hotel.", If(desktopRequestActive, DesktopHotelFields, {"room_id", "check_in", "check_out", "room_status"}))
    ' Status defaults to 1 when room_status is absent or null.
    Dim result As New HotelStay With {.RoomID = Id(o, "room_id", "hotel.room_id", True), .Status = 1}
    result.CheckIn = HotelDate(o, "check_in")
    result.CheckOut = HotelDate(o, "check_out")
    Dim statusToken = o("room_status")
    If statusToken Is Nothing OrElse statusToken.Type = JTokenType.Null Then Return result
    ' Only JSON integers from 0 to 4 are accepted; 1.0 has type Float and is rejected.
    If statusToken.Type <> JTokenType.Integer OrElse CInt(statusToken) < 0 OrElse CInt(statusToken) > 4 Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "hotel.room_status")
    result.Status = CInt(statusToken)
    Return result
End Function
Private Shared Function StoredHotelStay(header As DataRow) As HotelStay
    ' Returns Nothing unless the header has a positive RoomID and both dates are set. Times are
    ' dropped by .Date, and a missing or null RoomStatus defaults to 1.
    If header Is Nothing OrElse NumberOf(header, "RoomID") <= 0D OrElse Not header.Table.Columns.Contains("CheckInDate") OrElse IsDBNull(header("CheckInDate")) OrElse IsDBNull(header("CheckOutDate")) Then Return Nothing
    Return New HotelStay With {.RoomID = CLng(NumberOf(header, "RoomID")), .CheckIn = CDate(header("CheckInDate")).Date, .CheckOut = CDate(header("CheckOutDate")).Date, .Status = If(header.Table.Columns.Contains("RoomStatus") AndAlso Not IsDBNull(header("RoomStatus")), CInt(NumberOf(header, "RoomStatus")), 1)}
End Function
Private Shared Sub DemandHotelStay(c As SqlConnection, tx As SqlTransaction, user As WebUser, stay As HotelStay, sent As Boolean, draft As VelratoInvoiceEntryDraft, sheetId As Integer, documentId As Integer)
    If stay Is Nothing Then
        If Not DesktopWaits("WEB_ROOM_REQUIRED", "hotel.room_id") Then Throw New SilaWebRejection("WEB_ROOM_REQUIRED", "hotel.room_id")
        Exit Sub
    End If
    ' Demand runs whenever dates were sent, except in a desktop request where the user lacks the
    ' permission and DesktopWaits defers it.
    If sent AndAlso (Not desktopRequestActive OrElse user.Can("rooms.booking.checkin") OrElse Not DesktopWaits("WEB_PERMISSION_DENIED", "hotel")) Then Demand(user, "rooms.booking.checkin", "hotel")
    If draft.AccountId <= 0 Then Throw New SilaWebRejection("WEB_ACCOUNT_REQUIRED", "account_id")
    If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblItem WHERE ItemID=@r AND ISNULL(Del,0)<>1 AND ISNULL(IsRoom,0)=1", "@r", stay.RoomID) <> 1 AndAlso Not DesktopWaits("WEB_ROOM_UNAVAILABLE", "hotel.room_id") Then Throw New SilaWebRejection("WEB_ROOM_UNAVAILABLE", "hotel.room_id")
    ' A named booking skips the date, line and overlap checks.
    If stay.BookingNamed Then Exit Sub
    ' Only statuses 0 and 1 need check-out after check-in and a matching room line. Every other
    ' status still goes through the overlap query.
    Dim advancing = stay.Status = 0 OrElse stay.Status = 1
    If advancing AndAlso stay.CheckOut <= stay.CheckIn AndAlso Not DesktopWaits("WEB_STAY_DATES_INVALID", "hotel.check_out") Then Throw New SilaWebRejection("WEB_STAY_DATES_INVALID", "hotel.check_out")
    If advancing Then
        Dim roomLines = draft.Items.Where(Function(line) line.ItemID = stay.RoomID).ToList()
        If roomLines.Count = 0 AndAlso Not DesktopWaits("WEB_ROOM_LINE_REQUIRED", "lines") Then Throw New SilaWebRejection("WEB_ROOM_LINE_REQUIRED", "lines")
        ' Room-line quantities are summed. Example: 3 nights with lines of 2 and 1 passes, while a
        ' single line of 2 fails.
        If roomLines.Count > 0 AndAlso roomLines.Sum(Function(l) l.Kmia) <> stay.Nights AndAlso Not DesktopWaits("WEB_ROOM_NIGHTS", "lines") Then Throw New SilaWebRejection("WEB_ROOM_NIGHTS", "lines")
    End If
    ' Looks for another booking head (FatoraID=HajezID), not deleted or waiting, on the same room.
    ' It overlaps when the new check-in is before its actual or planned check-out and the new last
    ' night (check-out minus one day) is on or after its check-in. Example: existing 10–13 and new
    ' 13–15 do not conflict, and new 8–10 does not conflict with an existing check-in of 10.
    ' UPDLOCK and HOLDLOCK hold the range until the transaction ends, so concurrent bookings of
    ' one room serialize.
    Dim conflict = VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) f.FatoraID FROM dbo.TblFatora f WITH(UPDLOCK,HOLDLOCK) WHERE f.RoomID=@r AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,0)<>1 AND f.FatoraID=f.HajezID AND f.DocumentType=f.HajezDocumentType AND NOT(f.FatoraID=@d AND f.DocumentType=@s) AND @in<ISNULL(f.RealCheckOutDate,f.CheckOutDate) AND DATEADD(day,-1,@out)>=f.CheckInDate", "@r", stay.RoomID, "@d", documentId, "@s", sheetId, "@in", stay.CheckIn, "@out", stay.CheckOut)
    If conflict IsNot Nothing AndAlso Not IsDBNull(conflict) AndAlso Not DesktopWaits("WEB_ROOM_NOT_AVAILABLE", "hotel.room_id") Then Throw New SilaWebRejection("WEB_ROOM_NOT_AVAILABLE", "hotel.room_id")
End Sub
Private Shared Sub NormalizeHotelLines(c As SqlConnection, tx As SqlTransaction, body As JObject, stay As HotelStay)
    ' AndAlso binds tighter than OrElse. The method therefore exits when there is no stay, when
    ' the status is neither 0 nor 1, or when Nights is not positive.
    If stay Is Nothing OrElse stay.Status <> 0 AndAlso stay.Status <> 1 OrElse stay.Nights <= 0D Then Exit Sub
    Dim lines = TryCast(body("lines"), JArray)
    If lines Is Nothing Then Exit Sub
    ' Quantity is written as text with up to three decimals; 3 nights gives "3".
    Dim quantity = stay.Nights.ToString("0.###", CultureInfo.InvariantCulture)
    Dim updated = False
    For Each line In lines.OfType(Of JObject)()
        Dim item = line("item_id")
        ' item_id is compared as text, so both 15 and "15" match room 15. Every matching line has
        ' its quantity overwritten.
        If item IsNot Nothing AndAlso Convert.ToString(item, CultureInfo.InvariantCulture) = stay.RoomID.ToString(CultureInfo.InvariantCulture) Then
            line("quantity") = quantity
            updated = True
        End If
    Next
    If Not updated Then
        ' With no room line present, one is added at the front. It uses the default unit with a
        ' positive UnitKmia, otherwise the lowest UnitID, at that unit's price. A room without a
        ' usable unit, or with a zero price, is rejected.
        Dim room = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) UnitID,ISNULL(UnitSar,0) UnitSar FROM dbo.TblUnity WHERE ItemID=@r AND ISNULL(UnitKmia,0)>0 ORDER BY CASE WHEN ISNULL(UnitDefult,0)=1 THEN 0 ELSE 1 END,UnitID", "@r", stay.RoomID)
        If room.Rows.Count = 0 Then Throw New SilaWebRejection("WEB_ROOM_UNAVAILABLE", "hotel.room_id")
        Dim price = NumberOf(room.Rows(0), "UnitSar")
        If price <= 0D Then Throw New SilaWebRejection("WEB_ROOM_LINE_REQUIRED", "lines")
        lines.Insert(0, New JObject(New JProperty("line_id", "hotel-room"), New JProperty("item_id", stay.RoomID), New JProperty("unit_id", CLng(NumberOf(room.Rows(0), "UnitID"))), New JProperty("quantity", quantity), New JProperty("price", price.ToString("0.###", CultureInfo.InvariantCulture))))
    End If
End Sub
Private Shared Sub ApplyHotelStay(c As SqlConnection, tx As SqlTransaction, stay As HotelStay, sheetId As Integer, documentId As Integer)
    ' A named booking links the invoice to that booking's head. When BookingId is not positive,
    ' nothing is written.
    If stay.BookingNamed Then
        If stay.BookingId <= 0 Then Exit Sub
        VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblFatora SET RoomID=@r,CheckInDate=@in,CheckOutDate=@out,RoomStatus=@st,HajezDocumentType=@hs,HajezID=@h WHERE FatoraID=@d AND DocumentType=@s", "@r", stay.RoomID, "@in", stay.CheckIn, "@out", stay.CheckOut, "@st", stay.Status, "@hs", stay.BookingSheet, "@h", stay.BookingId, "@d", documentId, "@s", sheetId)
        Exit Sub
    End If
    ' When HajezID is zero or null, the document becomes its own booking head, which is the head
    ' shape the conflict query in DemandHotelStay looks for. An existing link is kept unchanged.
    VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblFatora SET RoomID=@r,CheckInDate=@in,CheckOutDate=@out,RoomStatus=@st,HajezDocumentType=CASE WHEN ISNULL(HajezID,0)=0 THEN DocumentType ELSE HajezDocumentType END,HajezID=CASE WHEN ISNULL(HajezID,0)=0 THEN FatoraID ELSE HajezID END WHERE FatoraID=@d AND DocumentType=@s", "@r", stay.RoomID, "@in", stay.CheckIn, "@out", stay.CheckOut, "@st", stay.Status, "@d", documentId, "@s", sheetId)
End Sub
End Class
