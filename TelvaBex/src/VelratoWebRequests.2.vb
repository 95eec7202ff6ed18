' Handles web requests that create a general subledger party card, resolve a subledger posting
' account for an item, and describe which invoice commands and header fields a client may use for
' a given sheet. Each handler validates the JSON envelope, checks permissions and the installed
' schema, then reads the database through the caller's connection and transaction `tx` and returns
' an `Outcome` whose `ResultJson` is compact JSON. `InvoiceCommandFamily` turns the client's kind
' string into the numeric family that permission keys, order kinds and payload flags are built
' from. `InstalledColumns` feeds both the writable-header list and the order-link checks, so
' fields follow the columns actually present in `TblFatora`. `HeaderDateValue` and `HeaderIdValue`
' parse single header values strictly, rejecting with the field name as the error path.
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Creates a party card only after the envelope, the "kind" permission, the presence of
    ''' `TblParty` and the global subledger setting all pass. The card is then built from
    ''' length-limited text fields, and creation is handed to `SilaPartyService` inside the same
    ''' transaction.
    ''' </summary>
    Private Shared Function CreateGeneralCard(ByVal c As SqlClient.SqlConnection,
            ByVal tx As SqlClient.SqlTransaction, ByVal user As WebUser,
            ByVal body As JObject) As Outcome
        Allow(body, "", {"version", "client_time", "name", "email", "tax_number",
            "phone", "note"})
        Demand(user, "accountcards.party.access", "kind")
        If Not ObjectExists(c, tx, "dbo.TblParty") Then Throw New SilaWebRejection(
            "WEB_SUBLEDGER_UNAVAILABLE", "name")
        ' `HOLDLOCK` keeps the matched settings rows locked until the transaction ends, so the
        ' setting cannot change before the card is written. Exactly one enabled row for group 0
        ' must exist: both zero rows and duplicate rows reject.
        If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblProgSetting " &
                "WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0 AND " &
                "ISNULL(UseSubLedger,0)=1") <> 1 Then Throw _
            New SilaWebRejection("WEB_SUBLEDGER_DISABLED", "name")
        Dim p As New SilaPartyRecord With {
            .PartyName = Text(body, "name", 50, "name"),
            .Email = Text(body, "email", 50, "email"),
            .TaxNo = Text(body, "tax_number", 50, "tax_number"),
            .Phone2 = Text(body, "phone", 40, "phone"),
            .Note = Text(body, "note", 3000, "note")}
        ' A whitespace-only name is rejected. The record keeps the name as sent, while the result
        ' JSON and history text use the trimmed form.
        If p.PartyName.Trim() = "" Then Throw New SilaWebRejection(
            "WEB_NAME_REQUIRED", "name")
        ' The callback lets the service ask for further rights by suffix: for suffix `n` it checks
        ' `user.Can("accountcards.party." & n)`.
        Dim id As Long = SilaPartyService.CreateGeneralCardWithin(
            c, tx, p, user.UserNo, Function(n) user.Can("accountcards.party." & n))
        ' `DocumentID` is an `Integer`, so an id of 2147483648 or more is rejected here rather
        ' than letting `CInt` overflow.
        If id > Integer.MaxValue Then Throw New SilaWebRejection(
            "WEB_ID_INVALID", "name")
        Return New Outcome With {.DocumentID = CInt(id), .Posted = True,
            .ResultCode = "created", .ResultJson = New JObject(
                New JProperty("party_id", id),
                New JProperty("name", p.PartyName.Trim())).ToString(Newtonsoft.Json.Formatting.None),
            .HistoryText = "إضافة بطاقة الأستاذ المساعد",
            .HistoryWasf = "إضافة البطاقة [ " & id.ToString(CultureInfo.InvariantCulture) &
                " - " & p.PartyName.Trim() & " ] من أفق ويب"}
    End Function

    ' The web sends the control and the specific party together;
    ' account_id is optional and is accepted only as the already-derived
    ' posting account for that same party.
    Friend Shared Function SubLedgerAccount(ByVal c As SqlClient.SqlConnection,
            ByVal tx As SqlClient.SqlTransaction, ByVal user As WebUser,
            ByVal item As JObject, ByVal path As String,
            ByVal required As Boolean, Optional ByVal resolveNow As Boolean = True) As Integer
        ' Has three outcomes. If neither control nor party is sent, it falls back to the plain
        ' `account_id`, and `required` decides whether that may be missing. If only one is sent,
        ' it rejects, naming the missing field. If both are sent, the pair is fully validated and
        ' resolved to a posting account.
        Dim controlId As Integer = Id(item, "subledger_control_id",
                path & "subledger_control_id", False)
        Dim partyId As Integer = Id(item, "subledger_party_id",
                path & "subledger_party_id", False)
        If controlId <= 0 AndAlso partyId <= 0 Then
            Return Id(item, "account_id", path & "account_id", required)
        End If
        If controlId <= 0 OrElse partyId <= 0 Then Throw New _
            SilaWebRejection("WEB_SUBLEDGER_PAIR_REQUIRED",
            path & If(controlId <= 0, "subledger_control_id", "subledger_party_id"))
        ' An `account_ref` cannot be combined with an explicit control/party pair.
        If Present(item, "account_ref") Then Throw New _
            SilaWebRejection("WEB_INVALID_ENVELOPE", path & "account_ref")
        If Not ObjectExists(c, tx, "dbo.TblSubLedgerControl") OrElse
           Not ObjectExists(c, tx, "dbo.TblPartyLink") OrElse
           Not ObjectExists(c, tx, "dbo.TblParty") Then Throw New _
            SilaWebRejection("WEB_SUBLEDGER_UNAVAILABLE",
                path & "subledger_control_id")
        If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblProgSetting " &
                "WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0 AND " &
                "ISNULL(UseSubLedger,0)=1") <> 1 Then Throw New _
            SilaWebRejection("WEB_SUBLEDGER_DISABLED", path & "subledger_control_id")
        ' The control is accepted only if its `TreeID` row exists in `TblSubLedgerControl` and the
        ' joined tree node is neither deleted nor hidden. More or fewer than one row both reject.
        Dim rows As DataTable = VelratoStoreRepository.Table(c, tx,
                "SELECT sc.PartyType FROM dbo.TblSubLedgerControl sc " &
                "JOIN dbo.TblTree t ON t.TreeID=sc.TreeID WHERE " &
                "sc.TreeID=@c AND ISNULL(sc.Del,0)=0 AND " &
                "ISNULL(t.Del,0)=0 AND ISNULL(t.HideTree,0)=0", "@c", controlId)
        If rows.Rows.Count <> 1 Then Throw New SilaWebRejection(
            "WEB_SUBLEDGER_CONTROL_UNAVAILABLE",
            path & "subledger_control_id")
        Dim partyType As String = Convert.ToString(rows.Rows(0)("PartyType"), CultureInfo.InvariantCulture)
        ' Custom party types are primed from the user's connection string before the party type is
        ' mapped to its legacy permission field.
        SilaSubLedgerControlService.PrimeCustomTypes(user.ConnectionString)
        Dim accessField As String = SilaSubLedgerControlService.PartyTypePermission(
            partyType)
        Dim accessRoots = SilaPermissionCatalog.FindByLegacyField(accessField)
        ' Only non-container catalog entries whose action is "Access", compared
        ' case-insensitively, can grant use of the control. If the catalog has none, `Any` is
        ' false and the request is denied.
        Dim selectable = accessRoots.Where(
                        Function(d) Not d.IsContainer AndAlso
                                    String.Equals(d.ActionName, "Access",
                                                  StringComparison.OrdinalIgnoreCase))
        ' Both the module licence for the field and at least one matching field.action permission
        ' are required.
        If Not VelratoModuleAccessService.PermissionLicenseAllowed(accessField, False) OrElse
                Not selectable.Any(
                    Function(d) user.Can(accessField & "." & d.ActionName)) Then
            Throw New SilaWebRejection("WEB_PERMISSION_DENIED",
                path & "subledger_control_id")
        End If
        ' The party must exist and not be marked deleted. Its link to the control is checked later
        ' by the resolver.
        If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblParty WHERE " &
                "PartyID=@p AND ISNULL(Del,0)=0", "@p", partyId) <> 1 Then Throw _
            New SilaWebRejection("WEB_SUBLEDGER_PARTY_UNAVAILABLE",
                path & "subledger_party_id")
        Dim sentAccount As Integer = Id(item, "account_id",
                path & "account_id", False)
        ' With `resolveNow` False, all checks above still run, but the control id is returned
        ' instead of a posting account.
        If Not resolveNow Then Return controlId
        Try
            Dim accountId As Long = VelratoPartyLinkService.ResolvePostingAccountWithin(
                c, tx, partyId, controlId, partyType, user.UserNo)
            ' Same `Int32` guard as for card ids, applied before the `CInt` below.
            If accountId > Integer.MaxValue Then Throw New _
                SilaWebRejection("WEB_ID_INVALID", path & "account_id")
            ' An absent or zero `account_id` skips the comparison. Otherwise it must equal the
            ' resolved account: a client sending 120 when the resolver returns 125 gets
            ' `WEB_SUBLEDGER_ACCOUNT_CHANGED`.
            If sentAccount > 0 AndAlso sentAccount <> accountId Then Throw New _
                SilaWebRejection("WEB_SUBLEDGER_ACCOUNT_CHANGED",
                    path & "account_id")
            Return CInt(accountId)
        Catch ex As SilaPartyLinkException
            Throw New SilaWebRejection("WEB_SUBLEDGER_ACCOUNT_UNAVAILABLE",
                path & "subledger_control_id")
        End Try
    End Function

    ''' <summary>
    ''' Maps a client kind string to its numeric invoice family. Nothing is rejected before the
    ''' lookup, and unknown kinds give `WEB_KIND_NOT_AVAILABLE`.
    ''' </summary>
    Friend Shared Function InvoiceCommandFamily(ByVal kind As String) As Integer
        Dim family As Integer
        If kind Is Nothing OrElse Not InvoiceContextFamilies.TryGetValue(kind, family) Then _
            Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        Return family
    End Function

    Friend Shared Function InvoiceCommandPayload(ByVal kind As String,
            ByVal sheetId As Integer, ByVal canApprove As Boolean) As JObject
        ' Called only to validate `kind`; the family value is not needed here.
        InvoiceCommandFamily(kind)
        If sheetId <= 0 Then Throw New SilaWebRejection("WEB_ID_REQUIRED", "sheet_id")
        ' "save" is always offered, and "save_and_approve" only when the caller passes
        ' `canApprove`.
        Dim intents As New JArray("save")
        If canApprove Then intents.Add("save_and_approve")
        ' The amount limit is emitted as a string with three decimals, matching the declared scale
        ' of 3.
        Return New JObject(
            New JProperty("schema", "invoice.commands.v1"),
            New JProperty("entry_contract", "invoice.v2"),
            New JProperty("kind", kind),
            New JProperty("sheet_id", sheetId),
            New JProperty("max_lines", ImportMaxDocumentRows),
            New JProperty("intents", intents),
            New JProperty("scalar_amount", New JObject(
                New JProperty("scale", 3),
                New JProperty("max", "999999999999.000"))))
    End Function

    ''' <summary>
    ''' Answers which invoice commands the user may issue on one sheet. The caller needs access to
    ''' the family, and approval is offered only when both the approve permission and
    ''' `CanPostFromWeb` allow it.
    ''' </summary>
    Private Shared Function InvoiceCommandContext(ByVal c As SqlClient.SqlConnection,
            ByVal tx As SqlClient.SqlTransaction, ByVal user As WebUser,
            ByVal body As JObject) As Outcome
        Allow(body, "", {"version", "client_time", "kind", "sheet_id"})
        Dim kindToken As JToken = body("kind")
        ' A numeric or missing kind is an envelope error, raised before any family lookup.
        If kindToken Is Nothing OrElse kindToken.Type <> JTokenType.String Then _
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "kind")
        Dim kind As String = kindToken.Value(Of String)()
        Dim family As Integer = InvoiceCommandFamily(kind)
        Demand(user, SilaPermissionCatalog.DocumentPermissionKey(family, "access"),
               "kind")
        Dim sheetId As Integer = Id(body, "sheet_id", "sheet_id", True)
        If sheetId <= 0 Then Throw New SilaWebRejection("WEB_ID_INVALID", "sheet_id")
        Dim sh As DataRow = Sheet(c, tx, user, sheetId, family)
        ' Later checks and the payload use the `SheetID` from the loaded row rather than the
        ' number sent by the client.
        Dim actualSheet As Integer = Convert.ToInt32(NumberOf(sh, "SheetID"))
        Dim can As Boolean = user.Can(SilaPermissionCatalog.DocumentPermissionKey(
            family, "approve")) AndAlso
            CanPostFromWeb(c, tx, family, actualSheet)
        Return New Outcome With {.State = "done", .NoSideEffects = True,
            .ResultCode = "invoice.context",
            .ResultJson = InvoiceCommandPayload(kind, actualSheet, can).ToString(Newtonsoft.Json.Formatting.None)}
    End Function

    ''' <summary>
    ''' Returns the column names of one `dbo` table as a case-insensitive set. A table that does not
    ''' exist yields an empty set, which makes every column check false.
    ''' </summary>
    Private Shared Function InstalledColumns(ByVal c As SqlClient.SqlConnection,
            ByVal tx As SqlClient.SqlTransaction, ByVal table As String) _
            As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each r As DataRow In VelratoStoreRepository.Table(c, tx,
                "SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE " &
                "TABLE_SCHEMA=N'dbo' AND TABLE_NAME=@t", "@t", table).Rows
            result.Add(CStr(r("COLUMN_NAME")))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Lists the web header field names that may be written for this sheet, in the order of
    ''' `InvoiceHeaderV2Columns`. Each pair maps a field name (key) to a `TblFatora` column (value),
    ''' and a field is kept only if its column is installed and its gate below passes.
    ''' </summary>
    Friend Shared Function InvoiceHeaderV2Writable(ByVal c As SqlClient.SqlConnection,
            ByVal tx As SqlClient.SqlTransaction, ByVal user As WebUser,
            ByVal sh As DataRow, ByVal kind As Integer) As List(Of String)
        Dim installed As HashSet(Of String) = InstalledColumns(c, tx, "TblFatora")
        ' On POS sheets (`Fatora_POS` = 1) the keys in `InvoiceHeaderV2DetailFields` are left out.
        Dim pos As Boolean = NumberOf(sh, "Fatora_POS") = 1
        Dim result As New List(Of String)
        For Each pair As KeyValuePair(Of String, String) In InvoiceHeaderV2Columns
            If Not installed.Contains(pair.Value) Then Continue For
            If pos AndAlso Array.IndexOf(InvoiceHeaderV2DetailFields, pair.Key) >= 0 _
                    Then Continue For
            Select Case pair.Key
                Case "cost_center_id"
                    If Not user.Can("accounting.changecostcenter.access") Then _
                        Continue For
                Case "source_sheet_id", "source_document_id"
                    ' `AndAlso` binds tighter than `OrElse`, so this reads (kind not 15 and not
                    ' 16) or the column is missing. Source fields therefore appear only for kinds
                    ' 15 and 16 when `FatoraPayShraType` exists.
                    If kind <> 15 AndAlso kind <> 16 OrElse
                       Not installed.Contains("FatoraPayShraType") Then Continue For
                Case "order_kind", "order_document_id"
                    If OrderKindForInvoice(kind) = 0 OrElse
                       Not OrderLinkColumnsInstalled(installed) Then Continue For
                Case "shipping_company_id"
                    If Not ObjectExists(c, tx, "dbo.TblShippingCompany") Then Continue For
                Case "expense_account_id"
                    ' Expense account is writable only for kinds 1 to 4 on sheets with
                    ' `Fatora_Masrof` = 1.
                    If kind < 1 OrElse kind > 4 OrElse
                       NumberOf(sh, "Fatora_Masrof") <> 1 Then Continue For
            End Select
            result.Add(pair.Key)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns the order kind an invoice family can link to: 17 or 18, or 0 for none. Families 17
    ''' and 18 map to themselves.
    ''' </summary>
    Friend Shared Function OrderKindForInvoice(ByVal kind As Integer) As Integer
        Select Case kind
            Case 1, 3, 5, 14, 15, 16, 17 : Return 17
            Case 2, 4, 6, 13, 18 : Return 18
            Case Else : Return 0
        End Select
    End Function

    ''' <summary>
    ''' All three order-link columns must exist; any single one missing disables order linking.
    ''' </summary>
    Private Shared Function OrderLinkColumnsInstalled(
            ByVal installed As HashSet(Of String)) As Boolean
        Return installed.Contains("FatoraGarmetraPayShraType") AndAlso
            installed.Contains("FatoraGarmetraDocumentType") AndAlso
            installed.Contains("FatoraGarmetraPayShraID")
    End Function

    ''' <summary>
    ''' True when `DesktopOrderNamed` says so, or when `header.order_document_id` is an integer or
    ''' numeric string parsing to a positive `Int64`. "42" and " 42 " pass, while "0", "-5", "4.2"
    ''' or a float token do not.
    ''' </summary>
    Private Shared Function HeaderOrderSent(ByVal body As JObject) As Boolean
        If DesktopOrderNamed(body) Then Return True
        Dim header As JObject = TryCast(body("header"), JObject)
        If header Is Nothing Then Return False
        Dim order As JToken = header("order_document_id")
        If order Is Nothing OrElse order.Type = JTokenType.Null Then Return False
        Dim value As Long
        Return (order.Type = JTokenType.Integer OrElse order.Type = JTokenType.String) AndAlso
            Long.TryParse(Convert.ToString(order, CultureInfo.InvariantCulture), NumberStyles.Integer, CultureInfo.InvariantCulture, value) AndAlso
            value > 0
    End Function

    ''' <summary>
    ''' Decides whether an order link stays on save. If the header names `order_document_id` at all,
    ''' even as null, the sent value wins: null or 0 clears a stored link. Only when the property is
    ''' absent does the stored row decide.
    ''' </summary>
    Private Shared Function OrderLinkKept(ByVal body As JObject,
            ByVal stored As DataRow) As Boolean
        If DesktopOrderNamed(body) Then Return True
        If TryCast(body("header"), JObject) IsNot Nothing AndAlso
                TryCast(body("header"), JObject).Property("order_document_id") IsNot Nothing Then _
            Return HeaderOrderSent(body)
        Return StoredOrderLink(stored)
    End Function

    Private Shared Function StoredOrderLink(ByVal header As DataRow) As Boolean
        ' A missing row or a missing `FatoraGarmetraPayShraID` column both count as no link.
        Return header IsNot Nothing AndAlso header.Table.Columns.Contains(
            "FatoraGarmetraPayShraID") AndAlso NumberOf(header, "FatoraGarmetraPayShraID") > 0
    End Function

    ''' <summary>
    ''' Builds the fields description for a kind and sheet. `in_transit` is true only for families
    ''' 13 and 18. The optional blocks are added only when supplied, so absent features are missing
    ''' keys rather than JSON nulls.
    ''' </summary>
    Friend Shared Function InvoiceFieldsPayload(ByVal kind As String,
            ByVal sheetId As Integer, ByVal fields As IEnumerable(Of String),
            Optional ByVal carItems As Boolean = False,
            Optional ByVal dimensionItems As Boolean = False,
            Optional ByVal orderLink As JObject = Nothing,
            Optional ByVal autoPurchase As JObject = Nothing,
            Optional ByVal hotel As JObject = Nothing) As JObject
        Dim family As Integer = InvoiceCommandFamily(kind)
        If sheetId <= 0 Then Throw New SilaWebRejection("WEB_ID_REQUIRED", "sheet_id")
        Dim result As New JObject(
            New JProperty("schema", "invoice.fields.v1"),
            New JProperty("kind", kind),
            New JProperty("sheet_id", sheetId),
            New JProperty("header_schema", InvoiceHeaderV2Schema),
            New JProperty("header_fields", New JArray(fields.ToArray())),
            New JProperty("line_identity", True),
            New JProperty("desktop_origin_edit", True),
            New JProperty("car_items", carItems),
            New JProperty("in_transit", family = 13 OrElse family = 18),
            New JProperty("dimensions", New JObject(
                New JProperty("enabled", dimensionItems))))
        If orderLink IsNot Nothing Then result("order_link") = orderLink
        If autoPurchase IsNot Nothing Then result("auto_purchase") = autoPurchase
        If hotel IsNot Nothing Then result("hotel") = hotel
        Return result
    End Function

    ''' <summary>
    ''' Uses the same validation preamble as `InvoiceCommandContext`, then gathers program and sheet
    ''' settings into the fields payload.
    ''' </summary>
    Private Shared Function InvoiceFieldsContext(ByVal c As SqlClient.SqlConnection,
            ByVal tx As SqlClient.SqlTransaction, ByVal user As WebUser,
            ByVal body As JObject) As Outcome
        Allow(body, "", {"version", "client_time", "kind", "sheet_id"})
        Dim kindToken As JToken = body("kind")
        If kindToken Is Nothing OrElse kindToken.Type <> JTokenType.String Then _
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "kind")
        Dim kind As String = kindToken.Value(Of String)()
        Dim family As Integer = InvoiceCommandFamily(kind)
        Demand(user, SilaPermissionCatalog.DocumentPermissionKey(family, "access"),
               "kind")
        Dim sheetId As Integer = Id(body, "sheet_id", "sheet_id", True)
        If sheetId <= 0 Then Throw New SilaWebRejection("WEB_ID_INVALID", "sheet_id")
        Dim sh As DataRow = Sheet(c, tx, user, sheetId, family)
        Dim actualSheet As Integer = Convert.ToInt32(NumberOf(sh, "SheetID"))
        Dim car As Boolean = NumberOf(ProgRow(c, tx, user),
                                      "SystemEdit_Car") = 1
        ' Dimensions are enabled when either the program row or the sheet has `ShowAlbaad` = 1.
        Dim vars As Boolean = NumberOf(ProgRow(c, tx, user),
                                        "ShowAlbaad") = 1 OrElse NumberOf(sh,
                                                        "ShowAlbaad") = 1
        Dim order As JObject = Nothing
        Dim orderKind As Integer = OrderKindForInvoice(family)
        ' The order block exists only when the family maps to an order kind and all link columns
        ' are installed.
        If orderKind <> 0 AndAlso OrderLinkColumnsInstalled(
                InstalledColumns(c, tx, "TblFatora")) Then
            ' Order entry is asked only when EnterFatoraGarmetra is on, the invoice is not itself an
            ' order (17 or 18), and the legacy rule applies.
            Dim askOrder As Boolean = NumberOf(ProgRow(c, tx, user),
                    "EnterFatoraGarmetra") = 1 AndAlso
                family <> 17 AndAlso family <> 18 AndAlso
                SilaLegacyOrderLink.RuleApplies(c, tx)
            ' `required` is `askOrder` without the skip right. For example, asked but skippable
            ' gives `required` false and `can_skip` true.
            Dim canSkip As Boolean = user.Can(
                "workorders.skipinvoices.access")
            order = New JObject(
                New JProperty("kinds", New JArray(orderKind)),
                New JProperty("required", askOrder AndAlso Not canSkip),
                New JProperty("can_skip", canSkip),
                New JProperty("ask", askOrder))
        End If
        Dim autoPurchase As JObject = Nothing
        If Array.IndexOf(AutoPurchaseKinds, family) >= 0 Then
            ' Enabled needs the program setting on and the sheet not setting SkipCheackItemMelsavel.
            ' Books are loaded only when enabled; otherwise an empty array is sent.
            Dim askAutoPurchase As Boolean = NumberOf(ProgRow(c, tx, user),
                    "AutoFatoraTempShra") = 1 AndAlso
                NumberOf(sh, "SkipCheackItemMelsavel") <> 1
            Dim books As DataTable = If(askAutoPurchase,
                                        AutoPurchaseBooks(c, tx, user), Nothing)
            ' Each book is sent as its `SheetID` and `SheetName`.
            autoPurchase = New JObject(
                New JProperty("enabled", askAutoPurchase),
                New JProperty("books", New JArray(
                    From row As DataRow In If(books Is Nothing,
                        Enumerable.Empty(Of DataRow)(), books.Rows.Cast(Of DataRow)())
                    Select New JObject(
                        New JProperty("id", Convert.ToInt32(NumberOf(row, "SheetID"))),
                        New JProperty("name", Convert.ToString(
                            row("SheetName"), CultureInfo.InvariantCulture))))))
        End If
        Dim hotel As JObject = Nothing
        ' The hotel block is added only for hotel books. Its flags carry the check-in and
        ' check-out rights without enforcing them here.
        If HotelBook(sh, family) Then hotel = New JObject(
            New JProperty("enabled", True),
            New JProperty("can_checkin", user.Can(
                "rooms.booking.checkin")),
            New JProperty("can_checkout", user.Can(
                "rooms.booking.checkout")))
        ' Writable header fields are computed from the numeric family, while the payload echoes
        ' the client's kind string.
        Return New Outcome With {.State = "done", .NoSideEffects = True,
            .ResultCode = "invoice.fields",
            .ResultJson = InvoiceFieldsPayload(kind, actualSheet,
                InvoiceHeaderV2Writable(c, tx, user, sh, family),
                car, vars, order, autoPurchase, hotel).ToString(Newtonsoft.Json.Formatting.None)}
    End Function

    ''' <summary>
    ''' A null token gives an empty value when `nullable` is set and is otherwise rejected as
    ''' required. Non-null values must be strings in exact `yyyy-MM-dd` form, so a single-digit
    ''' month or day fails. Dates before 1753-01-01, the SQL Server `datetime` minimum, are
    ''' rejected.
    ''' </summary>
    Private Shared Function HeaderDateValue(ByVal token As JToken,
            ByVal field As String, ByVal nullable As Boolean) As Date?
        If token.Type = JTokenType.Null Then
            If nullable Then Return New Date?()
            Throw New SilaWebRejection("WEB_DATE_REQUIRED", field)
        End If
        Dim d As Date
        If token.Type <> JTokenType.String OrElse
                Not Date.TryParseExact(CStr(token), "yyyy-MM-dd",
                    CultureInfo.InvariantCulture, DateTimeStyles.None, d) OrElse
                d < New Date(1753, 1, 1) Then Throw New SilaWebRejection(
            "WEB_DATE_INVALID", field)
        Return d.Date
    End Function

    ''' <summary>
    ''' A null token means no id and returns 0, as does "0". `NumberStyles.None` allows digits only,
    ''' so signs, spaces and decimals fail to parse. An integer token of -3 becomes "-3" and is
    ''' rejected, and values beyond `Int32` also fail.
    ''' </summary>
    Private Shared Function HeaderIdValue(ByVal token As JToken,
            ByVal field As String) As Integer
        If token.Type = JTokenType.Null Then Return 0
        Dim value As Integer
        If (token.Type <> JTokenType.Integer AndAlso
            token.Type <> JTokenType.String) OrElse Not Integer.TryParse(
                CStr(token), NumberStyles.None, CultureInfo.InvariantCulture, value) OrElse
                value < 0 Then Throw New SilaWebRejection(
            "WEB_ID_INVALID", field)
        Return value
    End Function

End Class
