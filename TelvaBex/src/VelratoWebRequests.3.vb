' Turns a JSON invoice request into validated header changes and payment settings, using the
' caller's connection and transaction for every lookup. ReadInvoiceHeaderV2 accepts the header
' envelope only when ReadInvoiceEntryIntent finds a valid entry contract. It parses each field
' into database column values in an InvoiceHeaderPatch. It then checks that linked source and
' order fields arrive as consistent pairs. The cost center is held apart from the columns until
' ApplyHeaderCostCenter copies it onto a draft. Other helpers read the save intent, validate line
' ids and pick the card payment account.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Returns an empty patch when "header" is missing or null. Each property is rejected if it is
    ''' unknown or not in the user's writable set. Null clears a column, except document_date, which
    ''' must have a value, and order_kind, which resets to 0. Paired columns are validated together
    ''' after the loop, because either half may appear anywhere in the envelope.
    ''' </summary>
    Private Shared Function ReadInvoiceHeaderV2(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, user As WebUser, body As JObject,
                                                kind As Integer, sh As DataRow, current As DataRow) As InvoiceHeaderPatch
        Dim patch As New InvoiceHeaderPatch
        Dim token As JToken = body("header")
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return patch
        Dim intent = ReadInvoiceEntryIntent(body)
        If Not intent.HasValue Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "header")
        Dim envelope = TryCast(token, JObject)
        If envelope Is Nothing OrElse envelope("schema") Is Nothing OrElse envelope("schema").Type <> JTokenType.String OrElse CStr(envelope("schema")) <> InvoiceHeaderV2Schema Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "header")
        ' Case-sensitive set, so "Due_Date" is not treated as "due_date".
        Dim writable = New HashSet(Of String)(InvoiceHeaderV2Writable(c, tx, user, sh, kind), StringComparer.Ordinal)
        Dim orderHeaderId = 0
        For Each prop In envelope.Properties()
            If prop.Name = "schema" Then Continue For
            ' order_sheet_id has no column of its own. It only narrows the order lookup below, and
            ' it is gated by the order_document_id permission.
            If prop.Name = "order_sheet_id" Then
                If Not writable.Contains("order_document_id") Then Throw New SilaWebRejection("WEB_FIELD_NOT_AVAILABLE", "header.order_sheet_id")
                orderHeaderId = HeaderIdValue(prop.Value, "header.order_sheet_id")
                Continue For
            End If
            Dim column As String = Nothing, path As String = "header." & prop.Name, raw = prop.Value
            If Not InvoiceHeaderV2Columns.TryGetValue(prop.Name, column) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path)
            If Not writable.Contains(prop.Name) Then Throw New SilaWebRejection("WEB_FIELD_NOT_AVAILABLE", path)
            Select Case prop.Name
                Case "document_date"
                    Dim value = HeaderDateValue(raw, path, False).Value
                    patch.DocumentDate = New Date?(value)
                    patch.Columns(column) = value
                Case "due_date", "reminder_date"
                    Dim value = HeaderDateValue(raw, path, True)
                    patch.Columns(column) = If(value.HasValue, CType(value.Value, Object), DBNull.Value)
                Case "delivery_date"
                    If raw.Type = JTokenType.Null Then
                        patch.Columns(column) = DBNull.Value : Continue For
                    End If
                    Dim value As Date
                    ' The lower bound is the minimum value of SQL Server's datetime type. The
                    ' three formats accept a date, a date with minutes, or a date with seconds,
                    ' with no zone.
                    If raw.Type <> JTokenType.String OrElse Not Date.TryParseExact(CStr(raw), {"yyyy-MM-dd", "yyyy-MM-ddTHH:mm", "yyyy-MM-ddTHH:mm:ss"}, CultureInfo.InvariantCulture, DateTimeStyles.None, value) OrElse value < New Date(1753, 1, 1) Then Throw New SilaWebRejection("WEB_DELIVERY_DATE_INVALID", path)
                    patch.Columns(column) = value
                Case "reminder_time"
                    If raw.Type = JTokenType.Null Then
                        patch.Columns(column) = DBNull.Value : Continue For
                    End If
                    Dim value As TimeSpan
                    ' Exactly two-digit hours and minutes; the range check keeps the value within
                    ' a single day.
                    If raw.Type <> JTokenType.String OrElse Not TimeSpan.TryParseExact(CStr(raw), "hh\:mm", CultureInfo.InvariantCulture, value) OrElse value < TimeSpan.Zero OrElse value >= TimeSpan.FromDays(1) Then Throw New SilaWebRejection("WEB_TEXT_INVALID", path)
                    patch.Columns(column) = value
                Case "shipping_company_id"
                    Dim value = HeaderIdValue(raw, path)
                    ' Zero or a negative value skips the existence check and is stored as is. A
                    ' positive id must match exactly one shipping company.
                    If value > 0 AndAlso CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblShippingCompany WHERE ShippingComID=@i", "@i", value) <> 1 Then Throw New SilaWebRejection("WEB_ID_INVALID", path)
                    patch.Columns(column) = value
                Case "cost_center_id"
                    Dim value = HeaderIdValue(raw, path), hideCosts As Integer
                    If value > 0 Then
                        ' Hidden cost centers can be chosen only with the show-cost-centers
                        ' permission. Deleted ones are never accepted.
                        hideCosts = If(user.Can("accounting.showcostcenters.access"), 1, 0)
                        If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblTreeCost WHERE TreeCostID=@t AND ISNULL(Del,0)<>1 AND (ISNULL(HideTreeCost,0)=0 OR @h=1)", "@t", value, "@h", hideCosts) <> 1 Then Throw New SilaWebRejection("WEB_COST_CENTER_UNAVAILABLE", path)
                    End If
                    ' Stored outside Columns; ApplyHeaderCostCenter applies it to the draft later.
                    patch.CostCenter = New Integer?(value)
                Case "source_sheet_id", "source_document_id"
                    patch.Columns(column) = HeaderIdValue(raw, path)
                Case "order_kind"
                    If raw.Type = JTokenType.Null Then
                        patch.Columns(column) = 0 : Continue For
                    End If
                    ' Only 17 and 18 are accepted. They must be JSON integers, so "17" sent as a
                    ' string is rejected.
                    If raw.Type = JTokenType.Integer AndAlso (CInt(raw) = 17 OrElse CInt(raw) = 18) Then
                        patch.Columns(column) = CInt(raw) : Continue For
                    End If
                    Throw New SilaWebRejection("WEB_ORDER_UNAVAILABLE", path)
                Case "order_document_id"
                    patch.Columns(column) = HeaderIdValue(raw, path)
                Case "expense_account_id"
                    Dim value = HeaderIdValue(raw, path)
                    If value > 0 AndAlso Not ExpenseAccountAllowed(c, tx, user, sh, value) Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", path)
                    patch.Columns(column) = value
                Case Else
                    If raw.Type = JTokenType.Null Then
                        patch.Columns(column) = DBNull.Value
                    Else
                        ' Strings longer than 20000 characters are rejected before trimming. A
                        ' string that is only whitespace is stored as DBNull.
                        If raw.Type <> JTokenType.String OrElse CStr(raw).Length > 20000 Then Throw New SilaWebRejection("WEB_TEXT_INVALID", path)
                        Dim text = CStr(raw).Trim()
                        patch.Columns(column) = If(text.Length > 0, CType(text, Object), DBNull.Value)
                    End If
            End Select
        Next
        ' FatoraDocumentType holds source_sheet_id and FatoraPayShraID holds source_document_id.
        ' When one is present without the other, the error path names the missing one.
        If patch.Has("FatoraDocumentType") <> patch.Has("FatoraPayShraID") Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", If(patch.Has("FatoraDocumentType"), "header.source_document_id", "header.source_sheet_id"))
        If patch.Has("FatoraDocumentType") Then
            Dim sourceSheetId = CInt(patch.Columns("FatoraDocumentType")), sourceHeaderId = CInt(patch.Columns("FatoraPayShraID"))
            ' Both zero means the link is being cleared. Any positive value requires both to be
            ' positive and to match an undeleted document on that sheet. The sheet's DocumentType
            ' must be 1 for kind 15 and 2 otherwise.
            If sourceSheetId > 0 OrElse sourceHeaderId > 0 Then
                If sourceSheetId <= 0 OrElse sourceHeaderId <= 0 OrElse CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@d AND f.DocumentType=@s AND ISNULL(f.Del,0)=0 AND s.DocumentType=@k", "@d", sourceHeaderId, "@s", sourceSheetId, "@k", If(kind = 15, 1, 2)) <> 1 Then Throw New SilaWebRejection("WEB_SOURCE_DOCUMENT_UNAVAILABLE", "header.source_document_id")
            End If
            ' Set even when the link is cleared: 0 for kind 15, 1 for any other kind.
            patch.Columns("FatoraPayShraType") = If(kind = 15, 0, 1)
        End If
        If patch.Has("FatoraGarmetraPayShraType") <> patch.Has("FatoraGarmetraPayShraID") Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", If(patch.Has("FatoraGarmetraPayShraType"), "header.order_document_id", "header.order_kind"))
        If patch.Has("FatoraGarmetraPayShraType") Then
            Dim orderKind = CInt(patch.Columns("FatoraGarmetraPayShraType"))
            Dim orderHeader = CInt(patch.Columns("FatoraGarmetraPayShraID"))
            Dim expectedOrderKind = OrderKindForInvoice(kind)
            ' A zero on either side clears all three order columns, including the sheet column
            ' that the request never sets directly.
            If orderKind <= 0 OrElse orderHeader <= 0 Then
                patch.Columns("FatoraGarmetraPayShraType") = 0
                patch.Columns("FatoraGarmetraDocumentType") = 0
                patch.Columns("FatoraGarmetraPayShraID") = 0
            Else
                If orderKind <> expectedOrderKind Then Throw New SilaWebRejection("WEB_ORDER_UNAVAILABLE", "header.order_kind")
                ' Finds the order's sheet. The sheet filter applies only when order_sheet_id was
                ' given (@s=0 means any sheet). Waiting and deleted documents are excluded. Group
                ' sheet access is enforced unless the user number is 0.
                Dim rows = VelratoStoreRepository.Table(c, tx, "SELECT f.DocumentType FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.FatoraID=@d AND s.DocumentType=@k AND (@s=0 OR f.DocumentType=@s) AND ISNULL(f.Del,0)=0 AND ISNULL(f.DocumentWait,0)<>1 AND (@u=0 OR s.SheetID IN (SELECT gs.SheetID FROM dbo.TblGroupAndSheet gs JOIN dbo.TblUser u ON u.UserNo=@u AND u.GroupNo=gs.GroupNo))",
                    "@d", orderHeader, "@k", orderKind, "@s", orderHeaderId, "@u", user.UserNo)
                ' The same document id can exist on several sheets. For example, two matches
                ' without order_sheet_id cannot be told apart, so the client must name the sheet.
                If rows.Rows.Count > 1 Then Throw New SilaWebRejection("WEB_ORDER_UNAVAILABLE", "header.order_sheet_id")
                Dim orderSheetId = If(rows.Rows.Count = 1, Convert.ToInt32(rows.Rows(0)(0), CultureInfo.InvariantCulture), 0)
                If orderSheetId <= 0 Then Throw New SilaWebRejection("WEB_ORDER_UNAVAILABLE", "header.order_document_id")
                ' Kind 17 is stored as 0 and kind 18 as 1, matching the 0/1 convention used for
                ' the source type.
                patch.Columns("FatoraGarmetraPayShraType") = If(orderKind = 17, 0, 1)
                patch.Columns("FatoraGarmetraDocumentType") = orderSheetId
                patch.Columns("FatoraGarmetraPayShraID") = orderHeader
            End If
        End If
        If patch.Has("DocumentDateTaslem") AndAlso Not IsDBNull(patch.Columns("DocumentDateTaslem")) Then
            ' The lower bound comes from the new document date if one is sent, otherwise the row's
            ' current DocumentDate without its time, otherwise today. A delivery set earlier on
            ' the same day as a dated document still passes, because the document date has no time
            ' part.
            Dim minimum = If(patch.DocumentDate.HasValue, patch.DocumentDate.Value,
                If(current IsNot Nothing AndAlso current.Table.Columns.Contains("DocumentDate") AndAlso Not IsDBNull(current("DocumentDate")), Convert.ToDateTime(current("DocumentDate"), CultureInfo.InvariantCulture).Date, Date.Now.Date))
            If Convert.ToDateTime(patch.Columns("DocumentDateTaslem"), CultureInfo.InvariantCulture) < minimum Then Throw New SilaWebRejection("WEB_DELIVERY_DATE_INVALID", "header.delivery_date")
            ' A delivery date in the header cannot be combined with a top-level delivery_at.
            If Present(body, "delivery_at") Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "delivery_at")
        End If
        Return patch
    End Function

    Private Shared Sub ApplyHeaderCostCenter(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, user As WebUser, header As InvoiceHeaderPatch, draft As VelratoInvoiceEntryDraft)
        ' Without cost_center_id in the header, the draft's existing cost center is left alone.
        If Not header.CostCenter.HasValue Then Exit Sub
        ' The second argument passes whether the value clears the cost center (zero or negative).
        draft.CostCenterId = header.CostCenter.Value : RequireCostCenter(c, tx, user, draft.CostCenterId <= 0, "header.cost_center_id")
    End Sub

    Private Shared Function NativeLineIdOf(line As JObject, path As String) As Long
        Dim t As JToken = line("native_line_id"), value As Long
        ' A missing or null id yields 0, which callers can treat as a new line.
        If t Is Nothing OrElse t.Type = JTokenType.Null Then Return 0
        ' The id must be a decimal string without a leading zero, at most 19 digits. Long.TryParse
        ' still rejects 19-digit values above Long.MaxValue. The path is prepended without a
        ' separator, so it must end with its own.
        If t.Type <> JTokenType.String OrElse Not Regex.IsMatch(CStr(t), "^[1-9][0-9]{0,18}$") OrElse Not Long.TryParse(CStr(t), NumberStyles.None, CultureInfo.InvariantCulture, value) Then Throw New SilaWebRejection("WEB_ID_INVALID", path & "native_line_id")
        Return value
    End Function

    Friend Shared Function ReadInvoiceEntryIntent(body As JObject) As Boolean?
        ' Returns Nothing only when both properties are absent, which is the legacy form. If
        ' either one is present, even with a null value, both are fully validated.
        If body.Property("entry_contract") Is Nothing AndAlso body.Property("intent") Is Nothing Then Return Nothing
        Dim contract As JToken = body("entry_contract"), intent As JToken = body("intent")
        If contract Is Nothing OrElse contract.Type <> JTokenType.String OrElse Not String.Equals(CStr(contract), "invoice.v2", StringComparison.Ordinal) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "entry_contract")
        If intent Is Nothing OrElse intent.Type <> JTokenType.String OrElse (Not String.Equals(CStr(intent), "save", StringComparison.Ordinal) AndAlso Not String.Equals(CStr(intent), "save_and_approve", StringComparison.Ordinal)) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "intent")
        ' The legacy "post" flag cannot be mixed with the v2 contract.
        If body.Property("post") IsNot Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "post")
        ' True means save and approve; "save" gives False.
        Return String.Equals(CStr(intent), "save_and_approve", StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' The v2 intent, when present, decides. Otherwise the legacy boolean "post" is used, where
    ''' missing or null means False and any non-boolean is rejected.
    ''' </summary>
    Private Shared Function InvoicePostRequested(body As JObject) As Boolean
        Dim intent = ReadInvoiceEntryIntent(body)
        If intent.HasValue Then Return intent.Value
        Dim token As JToken = body("post")
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return False
        If token.Type <> JTokenType.Boolean Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "post")
        Return CBool(token)
    End Function

    Private Shared Function WithTarget(fields As String(), ParamArray extra As String()) As String()
        ' document_id and edit_stamp come right after the given fields, followed by the extras in
        ' their order.
        Return fields.Concat({"document_id", "edit_stamp"}).Concat(extra).ToArray()
    End Function

    Private Shared Function DefaultCardAccount(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, user As WebUser,
                                               defaults As EditDefaults) As Integer
        ' A positive CardTreeID in the edit defaults takes priority over the user's own card box.
        Dim account = If(defaults IsNot Nothing AndAlso defaults.CardTreeID > 0, defaults.CardTreeID, UserCardBox(c, tx, user))
        If account <= 0 Then
            ' As a last resort, uses the card account from the first TblTreeStatic row by
            ' IDNumber. No row or a null value gives 0.
            Dim fallback As Object = VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) ISNULL(TreeID_CardKhazena,0) FROM dbo.TblTreeStatic ORDER BY IDNumber")
            account = If(fallback Is Nothing OrElse IsDBNull(fallback), 0, Convert.ToInt32(fallback, CultureInfo.InvariantCulture))
        End If
        Return account
    End Function

    Private Shared Function ResolveCardAccount(c As SqlClient.SqlConnection, tx As SqlClient.SqlTransaction, user As WebUser,
                                               payment As JObject, defaults As EditDefaults) As Integer
        Dim account = DefaultCardAccount(c, tx, user, defaults),
            requested = Id(payment, "card_account_id", "payment.card_account_id", False)
        ' Asking for the default account again, or sending 0, needs no permission check.
        If requested > 0 AndAlso requested <> account Then
            Demand(user, "receipts.changecardcashbox.access", "payment.card_account_id")
            ' DesktopAccountAccepted is tried first. The bank-child query runs only if it returns
            ' False, and it accepts an undeleted direct child of the configured bank parent when
            ' that parent is positive.
            If Not DesktopAccountAccepted(c, tx, requested, "payment.card_account_id") AndAlso
                CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblTree t WHERE t.TreeID=@a AND ISNULL(t.Del,0)=0 AND t.TreeParentID=(SELECT TOP(1) ISNULL(TreeID_Bank,0) FROM dbo.TblTreeStatic ORDER BY IDNumber) AND t.TreeParentID>0",
                    "@a", requested) <> 1 Then Throw New SilaWebRejection("WEB_ACCOUNT_UNAVAILABLE", "payment.card_account_id")
            account = requested
        End If
        ' Fails when neither the request nor any default source produced a positive account.
        If account <= 0 Then Throw New SilaWebRejection("WEB_CARD_ACCOUNT_REQUIRED", "payment.card_account_id")
        Return account
    End Function

End Class
