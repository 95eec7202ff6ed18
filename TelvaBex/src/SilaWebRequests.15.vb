' Resolves references from offline-captured requests to earlier queued requests, previews invoice
' pricing, and logs added serial numbers. ResolveHeaderRef and ResolveLineItemRef check a
' reference token, look up the referenced request through ResolveRef on the caller's connection
' and transaction, and then rewrite the JSON body in place, swapping the reference for numeric
' ids. Failures surface as SilaWebRejection. A missing, pending or processing dependency gets
' OfflineDependencyCode, a failed or unusable result gets WEB_OFFLINE_DEPENDENCY_FAILED, and
' malformed input gets WEB_INVALID_ENVELOPE. PreviewInvoice runs the full preparation under a
' savepoint and rolls it back.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    '--- رمز التبعية المؤقتة: المرجع غائب أو معلّق أو قيد المعالجة، فيُعاد الطلب لاحقًا.

    '--- نوع المرجع → (نوع الطلب المُنشئ، مفتاح المعرّف المحلول).

    '--- الحقول المسموحة في معاينة الفاتورة.

    '--- حل مرجع إلى طلبٍ سابق في الطابور: المعرّف الفعلي للطلب الناجح ومعرّفات
    '    `ids` ضمن نتيجته. الطلب المعلّق/قيد المعالجة تبعيةٌ مؤقتة؛ وغير الناجح فشلُ تبعية.
    Private Shared Function ResolveRef(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
            ByVal request As DataRow, ByVal kind As String, ByVal ref As Guid,
            ByVal path As String) As ResolvedRef
        ' Desktop rows match only requests from the same offline device. ResultJson is named only
        ' when the given request row's table has that column. The web branch instead checks the
        ' column at run time and reaches it through sp_executesql, so the batch never names a
        ' column that may not exist. That branch is scoped to the user.
        Dim table As DataTable = If(IsDesktopRow(request),
            VelratoStoreRepository.Table(c, tx, "SELECT State,ISNULL(DocumentID,0) DocumentID," &
                                  If(request.Table.Columns.Contains("ResultJson"),
                                     "ResultJson", "CAST(NULL AS nvarchar(max)) ResultJson") &
                                  " FROM sila_web.Request WHERE RequestID=@r AND Kind=@k" &
                                  " AND Origin='desktop' AND OfflineDevice=@d",
                                  "@r", ref, "@k", kind,
                                  "@d", Convert.ToString(request("OfflineDevice"),
                                                          CultureInfo.InvariantCulture)),
            VelratoStoreRepository.Table(c, tx, "IF COL_LENGTH(N'sila_web.Request',N'ResultJson') " &
                                  "IS NULL SELECT State,ISNULL(DocumentID,0) DocumentID," &
                                  "CAST(NULL AS nvarchar(max)) ResultJson FROM sila_web.Request " &
                                  "WHERE RequestID=@r AND Kind=@k AND UserNo=@u " &
                                  "ELSE EXEC sys.sp_executesql N'SELECT State,ISNULL(DocumentID,0) " &
                                  "DocumentID,ResultJson FROM sila_web.Request WHERE RequestID=@r " &
                                  "AND Kind=@k AND UserNo=@u',N'@r uniqueidentifier,@k varchar(40)," &
                                  "@u bigint',@r=@r,@k=@k,@u=@u",
                                  "@r", ref, "@k", kind,
                                  "@u", Convert.ToInt64(request("UserNo"), CultureInfo.InvariantCulture)))
        ' An empty string stands for "no row", so the next check treats it like pending or
        ' processing.
        Dim state As String = If(table.Rows.Count = 0, "",
                                Convert.ToString(table.Rows(0)("State"), CultureInfo.InvariantCulture))
        '--- تبعيةٌ غائبة أو معلّقة أو قيد المعالجة = خفضٌ مؤقت.
        If table.Rows.Count = 0 OrElse state = "pending" OrElse state = "processing" Then _
            Throw New SilaWebRejection(OfflineDependencyCode, path)
        ' DocumentID comes back as 0 when it is NULL, so a done request with no document still
        ' fails below.
        Dim documentID As Long = Convert.ToInt64(NumberOf(table.Rows(0), "DocumentID"))
        ' Any state other than done (for example a failed one) is a permanent dependency failure,
        ' not a retry.
        If state <> "done" OrElse documentID <= 0 Then _
            Throw New SilaWebRejection("WEB_OFFLINE_DEPENDENCY_FAILED", path)
        Dim ids As JObject = Nothing
        Dim resultRaw As Object = table.Rows(0)("ResultJson")
        ' A NULL or empty ResultJson leaves Ids as Nothing. Callers that need sub-ids then reject,
        ' while plain document references still resolve.
        If Not IsDBNull(resultRaw) AndAlso Convert.ToString(resultRaw, CultureInfo.InvariantCulture) <> "" Then
            Try
                ' If "ids" is missing or is not an object, TryCast yields Nothing. Non-object JSON
                ' makes Parse throw, and the handler below catches that.
                ids = TryCast(JObject.Parse(Convert.ToString(resultRaw,
                                        CultureInfo.InvariantCulture))("ids"), JObject)
            Catch ex As JsonException
                '--- `ResultJson` تالف: لا معرّفات فرعية للمرجع، ويُرفض فقط ما طُلب
                '    منه بعضها.
                ids = Nothing
            End Try
        End If
        ' Carries the referenced document id plus the optional ids object to the ref-specific
        ' resolvers.
        Dim resolved As New ResolvedRef()
        resolved.DocumentID = documentID
        resolved.Ids = ids
        Return resolved
    End Function

    '--- حل حقل مرجع رأسي (`store_ref`/`sheet_ref`/`account_ref`/`party_ref`):
    '    يُستبدل بمفتاحه الرقمي المحلول (ولـ `party_ref` معرّفُ حسابه)، ويُرفض
    '    تزامنُ المرجع مع الرقم فدلالة متعارضة.
    Private Shared Sub ResolveHeaderRef(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
            ByVal request As DataRow, ByVal body As JObject,
            ByVal offline As OfflineCapture, ByVal refName As String)
        ' Reads the field named by refName. The caller chooses which header references to pass in.
        Dim token As JToken = body(refName)
        '--- `null` يُعامَل كحقلٍ غائب.
        If token Is Nothing OrElse token.Type = JTokenType.Null Then Return
        ' Item1 is the request kind that must have created the referenced record, and Item2 is the
        ' body key that receives the resolved id.
        Dim kindInfo As Tuple(Of String, String) = RefKinds(refName)
        Dim refID As Guid
        '--- المرجع بلا التقاطٍ أو بلا طلب، أو غير المعرّف الصالح، أو المعرّف المحلول
        '    المتزامن معه — خطأ تحقق.
        If offline Is Nothing OrElse request Is Nothing OrElse token.Type <> JTokenType.String OrElse
                Not Guid.TryParse(CStr(token), refID) OrElse Id(body, kindInfo.Item2, kindInfo.Item2, False) > 0 Then _
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", refName)
        ' May throw the temporary dependency code, so the whole request can be retried later
        ' without changes to the body.
        Dim resolved As ResolvedRef = ResolveRef(c, tx, request, kindInfo.Item1, refID, refName)
        ' The reference is removed before the numeric key is written, so the body never holds both
        ' forms.
        body.Remove(refName)
        If refName = "party_ref" Then
            '--- هوية الطرف معرّف حسابه؛ فالغائب/غير الموجب في النتيجة فشلُ تبعية.
            Dim accountID As JToken = If(resolved.Ids Is Nothing, Nothing, resolved.Ids("account_id"))
            ' Parties need a positive integer account_id from the creator's result ids. A done
            ' request with a DocumentID alone is not enough.
            If accountID Is Nothing OrElse accountID.Type <> JTokenType.Integer OrElse CLng(accountID) <= 0 Then _
                Throw New SilaWebRejection("WEB_OFFLINE_DEPENDENCY_FAILED", refName)
            ' For party_ref the account id, not the DocumentID, is written under the mapped key.
            body(kindInfo.Item2) = New JValue(CLng(accountID))
        Else
            ' For store, sheet and account references the resolved DocumentID becomes the numeric
            ' key.
            body(kindInfo.Item2) = New JValue(resolved.DocumentID)
        End If
    End Sub

    '--- حلّ مرجع السلعة-الوحدة: المعرّفان يُستبدلان بـ `item_id`+`unit_id` المحلولين.
    Private Shared Sub ResolveLineItemRef(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
            ByVal request As DataRow, ByVal line As JObject,
            ByVal offline As OfflineCapture, ByVal path As String)
        ' A line is resolved only when at least one of item_ref and unit_line_id is present and
        ' non-null. Otherwise the line is left untouched.
        Dim itemRef As JToken = line("item_ref")
        Dim unitLineToken As JToken = line("unit_line_id")
        '--- `null` يُعامَل كحقلٍ غائب.
        If (itemRef IsNot Nothing AndAlso itemRef.Type <> JTokenType.Null) OrElse
                (unitLineToken IsNot Nothing AndAlso unitLineToken.Type <> JTokenType.Null) Then
            '--- الالتقاط لازم، والمحلولُ المتزامن معه تعارض — أخطاء تحققٍ
            '    ثابتة. `item_ref` بلا `unit_line_id` خطأ تحققٍ دائمًا، لا خفض معلّق.
            Dim itemRefID As Guid
            ' A lone unit_line_id with no item_ref fails here, reported at the item_ref path.
            If offline Is Nothing OrElse request Is Nothing OrElse itemRef Is Nothing OrElse
                    itemRef.Type <> JTokenType.String OrElse Not Guid.TryParse(CStr(itemRef), itemRefID) OrElse
                    Id(line, "item_id", path & "item_id", False) > 0 OrElse Id(line, "unit_id", path & "unit_id", False) > 0 Then _
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & "item_ref")
            ' The 40-character limit is checked before trimming. A 41-character value with spaces
            ' is rejected even if trimming would shorten it.
            If unitLineToken Is Nothing OrElse unitLineToken.Type <> JTokenType.String OrElse
                    CStr(unitLineToken).Trim() = "" OrElse CStr(unitLineToken).Length > 40 Then _
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", path & "unit_line_id")
            ' Surrounding spaces are ignored when matching, so "  u1 " matches line_id "u1".
            Dim unitLineRef As String = CStr(unitLineToken).Trim()
            ' Item references always point to an item.create request, whatever the line's own
            ' document kind.
            Dim resolvedItem As ResolvedRef = ResolveRef(c, tx, request, "item.create", itemRefID, path & "item_ref")
            Dim itemIds As JObject = resolvedItem.Ids
            '--- وحدة السلعة المحلولة بمعرّف السطر: `default` تعني الوحدة الرئيسية؛
            '    غير ذلك يُطلب في قائمة وحداتها المُعادة (`line_id`).
            Dim resolvedUnitID As Long = 0
            '--- إن خالف `item_id` المُعادُ المعرّفَ الفعلي فلا تُحلّ الوحدة.
            If itemIds IsNot Nothing AndAlso (itemIds("item_id") Is Nothing OrElse
                    (itemIds("item_id").Type = JTokenType.Integer AndAlso CLng(itemIds("item_id")) = resolvedItem.DocumentID)) Then
                ' The word default selects the item's main unit from default_unit_id.
                If unitLineRef = "default" Then
                    If itemIds("default_unit_id") IsNot Nothing AndAlso itemIds("default_unit_id").Type = JTokenType.Integer Then
                        resolvedUnitID = CLng(itemIds("default_unit_id"))
                    End If
                Else
                    ' Other values are looked up by exact, case-sensitive line_id in the returned
                    ' units list. The first entry with an integer unit_id wins.
                    Dim units As JArray = TryCast(itemIds("units"), JArray)
                    If units IsNot Nothing Then
                        For Each row As JObject In units.OfType(Of JObject)()
                            If row("line_id") IsNot Nothing AndAlso row("line_id").Type = JTokenType.String AndAlso
                                    String.Equals(CStr(row("line_id")), unitLineRef, StringComparison.Ordinal) AndAlso
                                    row("unit_id") IsNot Nothing AndAlso row("unit_id").Type = JTokenType.Integer Then
                                resolvedUnitID = CLng(row("unit_id"))
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
            ' This covers missing ids, an item_id that does not match, no matching unit line, and
            ' a non-positive unit id. All of these count as permanent failures.
            If resolvedUnitID <= 0 Then _
                Throw New SilaWebRejection("WEB_OFFLINE_DEPENDENCY_FAILED", path & "unit_line_id")
            ' Both reference fields are dropped and replaced by item_id and unit_id, so downstream
            ' code sees an ordinary line.
            line.Remove("item_ref")
            line.Remove("unit_line_id")
            line("item_id") = New JValue(resolvedItem.DocumentID)
            line("unit_id") = New JValue(resolvedUnitID)
        End If
    End Sub

    '--- تسجيل كل رقم تسلسلي مُضاف إلى الفاتورة في `TblUserHitory`، إن وُجد الجدول.
    Private Shared Sub WriteSerialHistory(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
            ByVal user As WebUser, ByVal prepared As PreparedInvoice,
            ByVal saved As VelratoInvoiceEntrySaveResult)
        ' The history table is looked up only when some line has serials. OBJECT_ID returns NULL
        ' when the table is absent, and then nothing is written.
        If prepared.Draft.Items.Any(Function(l) l.Serials IsNot Nothing AndAlso
                l.Serials.Count > 0) AndAlso Not IsDBNull(
            VelratoStoreRepository.Scalar(c, tx, "SELECT OBJECT_ID('dbo.TblUserHitory')")) Then
            Dim sheetName As String = TextOf(prepared.SheetRow, "SheetName").Trim()
            ' One timestamp is captured so every history row from this save shares the same date
            ' and time.
            Dim now As DateTime = Date.Now
            For Each hitoryLine As VelratoInvoiceEntryLineDraft In prepared.Draft.Items
                If hitoryLine.Serials Is Nothing Then Continue For
                For Each serialNumber As String In hitoryLine.Serials
                    ' Commas and apostrophes are stripped from the description, including any that
                    ' come from the serial text or the sheet name.
                    Dim hitoryParam As String = ("إضافة الرقم التسلسلي: [ " &
                            serialNumber & " ]  إلى [ " & sheetName & " ] رقم: [ " &
                            saved.FatoraID.ToString(CultureInfo.InvariantCulture) &
                            " ] من سيلا ويب").Replace(",", "").Replace("'", "")
                    ' One row is written per serial. DocumentType and DocumentID are 0, and the
                    ' user number and a fixed computer name identify the source.
                    VelratoStoreRepository.Exec(c, tx, "INSERT dbo.TblUserHitory(DocumentType," &
                                          "DocumentID,HarakaType,EventDate,EventTime,HarakaWasf,UserNo,ComputerName) " &
                                          "VALUES(0,0,@h,@date,@time,@w,@u,N'SilaWeb')",
                                          "@h", "إضافة رقم تسلسلي", "@date", now.Date, "@time", now.TimeOfDay, "@w", hitoryParam, "@u", user.UserNo)
                Next
            Next
        End If
    End Sub

    '--- معاينة تسعير الفاتورة: يُنفَّذ التحضير تحت نقطة الحفظ `SilaPosPreview` ثم
    '    يُتراجَع عنها، فلا يُحفظ شيء، وتُعاد المبالغ والسطور المحسوبة.
    Private Shared Function PreviewInvoice(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
            ByVal user As WebUser, ByVal body As JObject) As Outcome
        ' Fields outside PreviewFields are rejected before any database work.
        Allow(body, "", PreviewFields)
        Dim kind As String = Text(body, "kind", 20, "kind")
        ' A missing or empty kind defaults to a sale invoice.
        If kind = "" Then kind = "sale.invoice"
        Dim invoiceType As Integer
        If kind = "sale.invoice" Then
            ' Only sale.invoice (type 1) and sale.return (type 3) can be previewed. Any other kind
            ' is rejected.
            invoiceType = 1
        ElseIf kind = "sale.return" Then
            invoiceType = 3
        Else
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "kind")
        End If
        ' Everything between here and the rollback runs as it would for a real save, so its
        ' validations and rejections still apply.
        tx.Save("SilaPosPreview")
        Dim prepared As PreparedInvoice = PrepareInvoice(c, tx, user, body, invoiceType, 0, Nothing, False, Nothing, HeaderOrderSent(body), Nothing)
        Dim dims As DocDims = ResolveDimensions(c, tx, user, body, "", Nothing)
        ' The budget check applies only to posted sales, using cost × base quantity. For example,
        ' two lines at 4 × 3 and 2.5 × 2 demand 17.
        If prepared.Post AndAlso invoiceType = 1 Then
            DemandInvoiceBudget(c, tx, user, dims,
                prepared.Draft.Items.Sum(Function(l As VelratoInvoiceEntryLineDraft) l.ItemCost * l.Kmia),
                0, 0, "project_item_id")
        End If
        ' The shift id is read inside the savepoint and reported in the result.
        Dim shift As Long = OpenShift(c, tx, user, Nothing)
        ' Undoes only the work done since the savepoint. The caller's outer transaction stays
        ' open.
        tx.Rollback("SilaPosPreview")
        Dim dft As VelratoInvoiceEntryDraft = prepared.Draft
        ' An invoice with no positive account id is priced as a guest sale.
        Dim guest As Boolean = dft.AccountId <= 0
        Dim amounts As SilaInvoiceEntryService.WebInvoiceAmounts = SilaInvoiceEntryService.WebInvoiceHeaderAmounts(dft, guest, prepared.CardAmount)
        ' Money is formatted with exactly three decimals and the invariant culture: 12.5 becomes
        ' "12.500" and a null price becomes "0.000".
        Dim d As Func(Of Decimal, String) = Function(value As Decimal) value.ToString("0.000", CultureInfo.InvariantCulture)
        Dim payment As JObject = TryCast(body("payment"), JObject)
        ' The payment mode is echoed back, falling back to credit when it is absent or not a
        ' string.
        Dim paymentMode As String = If(payment IsNot Nothing AndAlso payment("mode") IsNot Nothing AndAlso
                                      payment("mode").Type = JTokenType.String, CStr(payment("mode")), "credit")
        Dim lines As New JArray()
        Dim index As Integer = 0
        ' Lines keep the draft order, with a zero-based index. Quantities use "0.###", so 2.5
        ' stays "2.5" and 3 becomes "3".
        For Each previewLine As VelratoInvoiceEntryLineDraft In dft.Items
            lines.Add(New JObject(
                New JProperty("index", index), New JProperty("item_id", previewLine.ItemId), New JProperty("unit_id", previewLine.UnitID),
                New JProperty("quantity", previewLine.FatoraKmia.ToString("0.###", CultureInfo.InvariantCulture)),
                New JProperty("base_quantity", previewLine.Kmia.ToString("0.###", CultureInfo.InvariantCulture)),
                New JProperty("price", d(previewLine.Price.GetValueOrDefault())), New JProperty("total", d(previewLine.LineTotal)),
                New JProperty("expiry", If(previewLine.ExpiryDate Is Nothing, Nothing, previewLine.ExpiryDate.Value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))),
                New JProperty("serials", New JArray(If(previewLine.Serials, New List(Of String)()).Cast(Of Object)().ToArray()))))
            index += 1
        Next
        ' Foreign-currency amounts sit at the top level, and their local-currency equivalents sit
        ' under "local". The card account is reported as 0 when no card amount is paid.
        Dim result As New JObject(
            New JProperty("kind", kind), New JProperty("sheet_id", dft.SheetId),
            New JProperty("account_id", dft.AccountId), New JProperty("store_id", dft.StoreId), New JProperty("currency_id", dft.CurrID),
            New JProperty("rate", amounts.Rate.ToString("0.######", CultureInfo.InvariantCulture)),
            New JProperty("post", prepared.Post), New JProperty("shift_id", shift),
            New JProperty("payment", New JObject(New JProperty("mode", paymentMode), New JProperty("credit", prepared.CreditSale),
                        New JProperty("cash_box_id", prepared.CashBox),
                        New JProperty("card_account_id", If(amounts.Card <> 0D, prepared.CardTreeID, 0)))),
            New JProperty("total", d(amounts.Total)), New JProperty("discount", d(amounts.Discount)), New JProperty("net", d(amounts.Net)),
            New JProperty("paid_cash", d(amounts.Paid)), New JProperty("paid_card", d(amounts.Card)), New JProperty("remaining", d(amounts.Remaining)),
            New JProperty("local", New JObject(
                New JProperty("total", d(amounts.LocalTotal)), New JProperty("discount", d(amounts.LocalDiscount)), New JProperty("net", d(amounts.LocalNet)),
                New JProperty("paid_cash", d(amounts.LocalPaid)), New JProperty("paid_card", d(amounts.LocalCard)), New JProperty("remaining", d(amounts.LocalRemaining)))),
            New JProperty("lines", lines))
        Dim previewOutcome As New Outcome()
        previewOutcome.State = "done"
        previewOutcome.Posted = False
        ' Marks the outcome as a preview with no posting and no side effects, so callers can tell
        ' it apart from a saved invoice.
        previewOutcome.NoSideEffects = True
        previewOutcome.ResultCode = "preview"
        ' The result is serialized compactly with no indentation.
        previewOutcome.ResultJson = CType(result, JToken).ToString(Formatting.None)
        Return previewOutcome
    End Function

End Class
