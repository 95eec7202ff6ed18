' Turns resolved smart-import rows into JSON lines for four profile keys and commits accepted
' import batches. ImportCommit checks the request and licence, prepares the profile, and validates
' every row. It then rejects the batch, asks for confirmation of new names, or hands the saveable
' rows to the item, account or receipt commit. The item and account commits write inside the
' caller's transaction behind the savepoint "SilaWebImport" and roll back to it on a row failure.
' ImportRejected and ImportDone shape every answer as an Outcome with a JSON body of created,
' existing, errors and either new_values or saved.
Imports System.Data
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Builds one JSON line for the given profile key from an already resolved row. It returns
    ''' Nothing when a required id or quantity is missing, or when the key matches none of the four
    ''' branches.
    ''' </summary>
    Private Shared Function ImportLineJson(ByVal setup As ImportSetup,
                                                             ByVal row As SilaImportRow,
                                                             ByVal labels As ImportLabelSet) As JObject
        If setup.Key = "invoice_lines" Then
            ' An invoice line needs a quantity, an item and a unit.
            If row.GetDecimal("Kmia", 0D) <= 0D OrElse
               row.GetResolvedId("ItemID") <= 0 OrElse
               row.GetResolvedId("UnitID") <= 0 Then Return Nothing
            ' Expiry comes from SlahiaDate and is written as yyyy-MM-dd in the invariant culture,
            ' so the server culture cannot change the text; an absent date becomes JSON null.
            Dim expiryLine As Date? = row.GetDate("SlahiaDate")
            ' Price is JSON null when the Sar column is empty, so a blank price stays distinct
            ' from a zero price. Serials are split from one SerialNumbers cell into a JSON array
            ' by SplitMultiValues.
            Return New JObject(
                New JProperty("item_id", row.GetResolvedId("ItemID")),
                New JProperty("item_label", ImportLabelOf(labels.Items, row.GetResolvedId("ItemID"))),
                New JProperty("unit_id", row.GetResolvedId("UnitID")),
                New JProperty("unit_label", ImportLabelOf(labels.Units, row.GetResolvedId("UnitID"))),
                New JProperty("quantity", ImportDecimalText(row.GetDecimal("Kmia", 0D))),
                New JProperty("price", If(row.HasValue("Sar"),
                                     CType(New JValue(ImportDecimalText(row.GetDecimal("Sar", 0D))), JToken), JValue.CreateNull())),
                New JProperty("expiry", If(expiryLine.HasValue,
                                     CType(New JValue(expiryLine.Value.ToString("yyyy-MM-dd",
                                                                                Globalization.CultureInfo.InvariantCulture)), JToken),
                                     JValue.CreateNull())),
                New JProperty("serials", New JArray(VelratoImportValueParser.SplitMultiValues(row.GetText("SerialNumbers")).Cast(Of Object)().ToArray()))
            )
        ElseIf setup.Key = "count_lines" Then
            ' A count line needs an item and a unit. The physical quantity
            ' may be blank; such a row is kept.
            If row.GetResolvedId("ItemID") <= 0 OrElse
               row.GetResolvedId("UnitID") <= 0 Then Return Nothing
            ' Same expiry rule as invoice lines: yyyy-MM-dd in the invariant culture, or null when
            ' the row has no date.
            Dim expiryCount As Date? = row.GetDate("SlahiaDate")
            ' A blank PhysicalQty is read as 0 before formatting, which is how a count row without
            ' a quantity is still sent.
            Return New JObject(
                New JProperty("item_id", row.GetResolvedId("ItemID")),
                New JProperty("item_label", ImportLabelOf(labels.Items, row.GetResolvedId("ItemID"))),
                New JProperty("unit_id", row.GetResolvedId("UnitID")),
                New JProperty("unit_label", ImportLabelOf(labels.Units, row.GetResolvedId("UnitID"))),
                New JProperty("quantity", ImportDecimalText(row.GetDecimal("PhysicalQty", 0D))),
                New JProperty("expiry", If(expiryCount.HasValue,
                                     CType(New JValue(expiryCount.Value.ToString("yyyy-MM-dd",
                                                                                Globalization.CultureInfo.InvariantCulture)), JToken),
                                     JValue.CreateNull())),
                New JProperty("note", row.GetText("Note"))
            )
        ElseIf setup.Key = "journal_lines" Then
            ' A voucher line needs an account.
            If row.GetResolvedId("TreeID") <= 0 Then Return Nothing
            ' SidedAmounts fills both amounts by reference from the row; despite the names, they
            ' hold decimals, not text.
            Dim debitText As Decimal
            Dim creditText As Decimal
            SilaQaidLinesImportProfile.SidedAmounts(row, debitText, creditText)
            ' The rate stays 1 unless Parsed holds a Decimal under EffectiveRate; a value of any
            ' other type is ignored.
            Dim rateText As Decimal = 1D
            Dim rateHeld As Object = Nothing
            If row.Parsed.TryGetValue("EffectiveRate", rateHeld) AndAlso
               TypeOf rateHeld Is Decimal Then rateText = CDec(rateHeld)
            ' The line note falls back to EntryNote when Note is empty; a Nothing result also
            ' compares equal to "" in VB.
            Dim noteText As String = row.GetText("Note")
            If noteText = "" Then noteText = row.GetText("EntryNote")
            ' The rate uses the 0.#### pattern, so 3.75 gives "3.75", 1 gives "1" and 1.234567 is
            ' rounded to "1.2346".
            Return New JObject(
                New JProperty("account_id", row.GetResolvedId("TreeID")),
                New JProperty("account_label", ImportLabelOf(labels.Accounts, row.GetResolvedId("TreeID"))),
                New JProperty("debit", ImportDecimalText(debitText)),
                New JProperty("credit", ImportDecimalText(creditText)),
                New JProperty("note", noteText),
                New JProperty("cost_center_id", ImportOptionalId(row.GetResolvedId("TreeCostID"))),
                New JProperty("project_id", ImportOptionalId(row.GetResolvedId("ProjectID"))),
                New JProperty("project_item_id", ImportOptionalId(row.GetResolvedId("ProjectItemID"))),
                New JProperty("currency_id", ImportOptionalId(row.GetResolvedId("CurrID"))),
                New JProperty("rate", rateText.ToString("0.####",
                                                        Globalization.CultureInfo.InvariantCulture))
            )
        ElseIf setup.Key = "receipts" Then
            ' A receipt needs a customer account; the cash box may be left blank.
            If row.GetResolvedId("PartyID") <= 0 Then Return Nothing
            ' The cash-box label is looked up in the same account label set as the customer, and
            ' an unset cash box passes through ImportOptionalId.
            Return New JObject(
                New JProperty("account_id", row.GetResolvedId("PartyID")),
                New JProperty("account_label", ImportLabelOf(labels.Accounts, row.GetResolvedId("PartyID"))),
                New JProperty("cashbox_id", ImportOptionalId(row.GetResolvedId("CashID"))),
                New JProperty("cashbox_label", ImportLabelOf(labels.Accounts, row.GetResolvedId("CashID"))),
                New JProperty("amount", ImportDecimalText(row.GetDecimal("Amount", 0D))),
                New JProperty("discount", ImportDecimalText(row.GetDecimal("Discount", 0D))),
                New JProperty("note", row.GetText("Note"))
            )
        End If
        ' Any other profile key gives no line.
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs the whole commit in order: request check, licence, profile key, preparation, row
    ''' parsing, validation and web rules. Only then does it decide between reject, confirm,
    ''' nothing-to-save, or a save routed by key.
    ''' </summary>
    Private Shared Function ImportCommit(ByVal c As SqlConnection,
                                 ByVal tx As SqlTransaction,
                                 ByVal user As WebUser,
                                 ByVal settings As DataRow,
                                 ByVal body As JObject,
                                 Optional ByVal request As DataRow = Nothing) As Outcome
        ' Names the top-level body properties this request accepts, before any other work is done.
        Allow(body, "", "version", "client_time", "profile", "context", "rows", "create_missing")
        RequireImportLicense()
        Dim key As String = ImportProfileKey(body)
        If Not ImportCommitKeys.Contains(key) Then
            ' A key that is valid for import but not listed in ImportCommitKeys cannot be
            ' committed.
            Throw New SilaWebRejection("WEB_SMART_IMPORT_COMMIT_NOT_AVAILABLE", "profile")
        End If
        ' create_missing counts as false when the property is absent; Bool reads it only when it
        ' is present.
        Dim createMissing As Boolean = body("create_missing") IsNot Nothing AndAlso
                                       Bool(body, "create_missing", "create_missing")
        Dim setup As ImportSetup = ImportPrepare(c, tx, user, key, ImportContextOf(body))
        Dim saveRows As List(Of SilaImportRow) = ImportRowsOf(body, setup)
        ' Validation fills the preview of names that do not exist yet; that preview drives the
        ' confirmation step and, for items, the later category check.
        Dim preview As SilaImportLookupPreview = ImportValidateRows(setup, saveRows)
        ' Web rules run after validation and before any row status is read below.
        ImportWebRules(setup, saveRows, user)
        ' Blank rows are dropped before statuses are counted, but indexes in responses still refer
        ' to the full saveRows list.
        Dim ready As List(Of SilaImportRow) =
            saveRows.Where(Function(r) Not r.IsBlank).ToList()
        Dim failed As List(Of SilaImportRow) =
            ready.Where(Function(r) r.Status = SilaImportRowStatus.Error OrElse
                                    r.Status = SilaImportRowStatus.Failed).ToList()
        ' One Error or Failed row rejects the whole batch; nothing is written.
        If failed.Count > 0 Then
            Return ImportRejected(saveRows,
                                  failed.Select(Function(r) Tuple.Create(r, r.ErrorText)),
                                  "import.rejected", Nothing)
        End If
        ' A brand-new name is a change the user has not seen until now.  If
        ' the request does not allow it, stop and show those names first.
        If preview.NewValues.Count > 0 AndAlso Not createMissing Then
            ' The confirmation answer carries no errors, only the preview's new names, and the
            ' client must resend with create_missing set.
            Return ImportRejected(saveRows, Enumerable.Empty(Of Tuple(Of SilaImportRow, String))(), "import.confirm", preview)
        End If
        ' Only valid rows and rows with warnings are saved.
        Dim saveable As List(Of SilaImportRow) =
            ready.Where(Function(r) r.Status = SilaImportRowStatus.Valid OrElse
                                    r.Status = SilaImportRowStatus.Warning).ToList()
        ' Skipped rows are counted here and reported later under "existing".
        Dim skipped As Integer = ready.Where(
            Function(r) r.Status = SilaImportRowStatus.Skipped).Count()
        ' When no row is Valid or Warning, the answer is done with zero created and an empty saved
        ' array, and no Outcome history is passed.
        If saveable.Count = 0 Then
            Return ImportDone(0, skipped, New JArray(), "import.nothing", Nothing)
        End If
        If key = "items" Then
            ' Items get the preview so their commit can compare new categories with what the user
            ' confirmed.
            Return ImportCommitItems(c, tx, user, setup, saveRows, saveable, preview, skipped)
        End If
        If key = "accounts" Then
            Return ImportCommitAccounts(c, tx, user, setup, saveRows, saveable, skipped)
        End If
        ' Every other accepted key falls through to the receipt commit, which alone also takes
        ' settings and the request row.
        Return ImportCommitReceipts(c, tx, user, settings, setup, saveRows, saveable, request)
    End Function

    ''' <summary>
    ''' Builds a rejection answer whose error indexes come from IndexOf on the full row list, so
    ''' they match row positions the client sent, blank rows included.
    ''' </summary>
    Private Shared Function ImportRejected(ByVal rows As List(Of SilaImportRow),
                                   ByVal failures As IEnumerable(Of Tuple(Of SilaImportRow, String)),
                                   ByVal code As String,
                                   ByVal preview As SilaImportLookupPreview) As Outcome
        Dim errors As New JArray()
        For Each f In failures
            errors.Add(New JObject(
                New JProperty("index", rows.IndexOf(f.Item1)),
                New JProperty("message", f.Item2)))
        Next
        ' The new names held back, reported to the browser so the user can
        ' confirm them.
        Dim held As New JArray()
        ' With no preview, new_values is sent as an empty array.
        If preview IsNot Nothing Then
            For Each v In preview.NewValues
                held.Add(New JObject(
                    New JProperty("kind", v.KindText),
                    New JProperty("text", v.DisplayText),
                    New JProperty("hint", v.SimilarHint),
                    New JProperty("rows", New JArray(v.RowNumbers.Cast(Of Object)().ToArray()))))
            Next
        End If
        Dim body As New JObject(
            New JProperty("created", 0),
            New JProperty("existing", 0),
            New JProperty("errors", errors),
            New JProperty("new_values", held))
        ' A rejection is still State "done" with NoSideEffects set; ResultCode, such as
        ' import.rejected or import.confirm, tells the client what happened.
        Dim oOut As New Outcome()
        oOut.State = "done"
        oOut.NoSideEffects = True
        oOut.ResultCode = code
        oOut.ResultJson = body.ToString(Formatting.None)
        Return oOut
    End Function

    ''' <summary>
    ''' Builds a success answer; errors is always an empty array here.
    ''' </summary>
    Private Shared Function ImportDone(ByVal created As Integer,
                               ByVal existing As Integer,
                               ByVal saved As JArray,
                               ByVal code As String,
                               ByVal history As Outcome) As Outcome
        Dim body As New JObject(
            New JProperty("created", created),
            New JProperty("existing", existing),
            New JProperty("errors", New JArray()),
            New JProperty("saved", saved))
        ' A supplied history Outcome is reused so its document id and history text reach the
        ' caller. Without one, a fresh Outcome marked NoSideEffects is used, as for
        ' import.nothing.
        Dim oOut As Outcome = If(history, New Outcome() With {.NoSideEffects = True})
        oOut.State = "done"
        ' Posted is set for every success answer, including one that saved nothing.
        oOut.Posted = True
        oOut.ResultCode = code
        oOut.ResultJson = body.ToString(Formatting.None)
        Return oOut
    End Function

    ' Items are created one by one through the same engine a user creates
    ' an item with (VelratoItemCreationService.CreateItemWithinTransaction).
    ' A category is looked up by its whole path, or created when missing.
    Private Shared Function ImportCommitItems(ByVal c As SqlConnection,
                                              ByVal tx As SqlTransaction,
                                              ByVal user As WebUser,
                                              ByVal setup As ImportSetup,
                                              ByVal rows As List(Of SilaImportRow),
                                              ByVal saveable As List(Of SilaImportRow),
                                              ByVal preview As SilaImportLookupPreview,
                                              ByVal existing As Integer) As Outcome
        ' The confirmed preview keys are compared below with a fresh category check made inside
        ' this transaction.
        Dim context As VelratoImportHostContext = setup.Context
        ' A category that would be created now but was not among the names
        ' the user saw and confirmed means the data changed since the check,
        ' and the save stops here.
        Dim held As New HashSet(Of String)(preview.NewValues.Select(Function(v) v.Key),
                                           StringComparer.Ordinal)
        ' The category tree is reloaded inside the transaction, and the category preview is
        ' rebuilt for the saveable rows only.
        Dim snapshot As VelratoItemCategoryHierarchySnapshot = VelratoItemCategoryHierarchyService.Load(c, tx)
        Dim confirmPreview As New SilaImportLookupPreview()
        SilaItemImportProfile.AddCategoryPreview(saveable, New SilaItemCategoryPathResolver(snapshot), confirmPreview)
        ' For example, if the user confirmed path A/B but the rebuilt check also needs A/C, the
        ' request is refused as changed.
        If confirmPreview.NewValues.Any(Function(v) Not held.Contains(v.Key)) Then
            Throw New SilaWebRejection("WEB_SMART_IMPORT_CHANGED", "rows")
        End If
        ' A separate resolver from the one used for the check resolves categories for the real
        ' save.
        Dim categories As New SilaItemCategoryPathResolver(snapshot)
        ' Passed to EnsureCategory for every row, so a category created for one row is visible to
        ' the next row with the same path.
        Dim created As New Dictionary(Of String, Long)(StringComparer.Ordinal)
        ' Currencies are loaded only when some row names an item currency; otherwise Nothing is
        ' passed on.
        Dim currencies As Dictionary(Of String, Long) = If(
            saveable.Any(Function(r) r.HasValue("ItemCurrName")),
            SilaImportNewItemSupport.LoadCurrencies(c, tx), Nothing)
        Dim createdCategories As Integer = 0
        Dim failures As New List(Of Tuple(Of SilaImportRow, String))()
        Dim savedBody As New JArray()
        ' The savepoint is set before any category or item is written, so a rollback undoes both.
        tx.Save("SilaWebImport")
        ' Saved in one go: a row the engine refuses would otherwise leave
        ' the earlier rows saved and the rest behind.
        Dim createRowId As Long
        ' The loop goes on after a failed row so that every failing row is reported at once.
        For Each row In saveable
            Dim reason As String = ""
            Try
                Dim categoryID As Long = SilaItemImportProfile.EnsureCategory(row, categories,
                    snapshot, created, c, tx, context.SaveUser, createdCategories)
                Dim result As VelratoItemCreationResult = VelratoItemCreationService.CreateItemWithinTransaction(
                    ImportItemRequest(row, categoryID, context, currencies), c, tx)
                If result.IsSuccess Then
                    ' Keeps the last created item's id, which becomes the history document id.
                    createRowId = result.ItemID
                    savedBody.Add(New JObject(
                        New JProperty("index", rows.IndexOf(row)),
                        New JProperty("id", result.ItemID),
                        New JProperty("code", If(result.ItemCode, ""))))
                Else
                    reason = result.UserMessage
                End If
            Catch ex As SqlException
                reason = ex.Message
            Catch ex As InvalidOperationException
                reason = ex.Message
            End Try
            ' Each failure message gets the fixed prefix shown before the reason.
            If reason <> "" Then failures.Add(Tuple.Create(row, "لم يحفظ: " & reason))
        Next
        If failures.Count > 0 Then
            ' Rolling back to the savepoint undoes all items and categories of this batch, while
            ' the outer transaction stays open.
            tx.Rollback("SilaWebImport")
            Return ImportRejected(rows, failures, "import.rejected", Nothing)
        End If
        ' SheetID 0 with the last item's id describes the batch for history; the description text
        ' includes the saved count.
        Dim history As New Outcome() With {
            .SheetID = 0,
            .DocumentID = createRowId,
            .HistoryText = "إضافة أصناف من الإكسل",
            .HistoryWasf = "إضافة " & savedBody.Count.ToString(Globalization.CultureInfo.InvariantCulture) &
                           " صنف من الاستيراد الذكي في سيلا ويب"}
        ' Created is the number of items actually saved; existing carries the skipped count from
        ' ImportCommit.
        Return ImportDone(savedBody.Count, existing, savedBody, "import.created", history)
    End Function

    ' Builds the creation request for one row. A value the file left
    ' blank is 0.
    Private Shared Function ImportItemRequest(ByVal row As SilaImportRow,
                                      ByVal categoryID As Long,
                                      ByVal context As VelratoImportHostContext,
                                      ByVal currencies As Dictionary(Of String, Long)) As VelratoItemCreationRequest
        ' ItemType, ItemMelsavel and ItemStopHaraka are fixed at 0 whatever the sheet holds. Keys
        ' are matched without regard to case.
        Dim additional As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"DefultItemBarcode", row.GetText("ItemBarcode")},
            {"ItemType", 0},
            {"ItemMelsavel", 0D},
            {"ItemCost", row.GetDecimal("ItemCost", 0D)},
            {"ItemSar", row.GetDecimal("ItemSar", 0D)},
            {"ItemSarJ", row.GetDecimal("ItemSarJ", 0D)},
            {"ItemAlwasf", row.GetText("ItemAlwasf")},
            {"ItemPartNumber", row.GetText("ItemPartNumber")},
            {"ItemModel", row.GetText("ItemModel")},
            {"ItemSecondName", row.GetText("ItemSecondName")},
            {"ItemStoreName", row.GetText("ItemStoreName")},
            {"ItemMelsavelLow", row.GetDecimal("ItemMelsavelLow", 0D)},
            {"ItemNote", row.GetText("ItemNote")},
            {"ItemStopHaraka", 0}
        }
        ' A category id of zero or less becomes a null category rather than 0.
        Dim item As New VelratoItemCreationRequest() With {
            .ItemName = row.GetText("ItemName"),
            .ItemCode = row.GetText("ItemCode"),
            .ItemCategoryID = If(categoryID <= 0, CType(Nothing, Long?), categoryID),
            .ItemFilterGroupName = row.GetText("GroupName"),
            .ItemFilterClassificationName = row.GetText("ClassificationName"),
            .UnitName = SilaItemImportProfile.EffectiveUnit(row, context),
            .Barcode = row.GetText("ItemBarcode"),
            .UnitSalePrice = row.GetDecimal("ItemSar", 0D),
            .SaveUser = context.SaveUser,
            .AdditionalItemValues = additional
        }
        ' ApplyItemData runs last, after every field above is set, and receives the currencies
        ' map, which may be Nothing.
        SilaImportNewItemSupport.ApplyItemData(item, row, context, currencies)
        Return item
    End Function

    ''' <summary>
    ''' Checks sheet parents against the user's permissions, then writes accounts one by one under a
    ''' numbering lock inside the savepoint. It stops the batch on the first parent problem.
    ''' </summary>
    Private Shared Function ImportCommitAccounts(ByVal c As SqlConnection,
                                         ByVal tx As SqlTransaction,
                                         ByVal user As WebUser,
                                         ByVal setup As ImportSetup,
                                         ByVal rows As List(Of SilaImportRow),
                                         ByVal saveable As List(Of SilaImportRow),
                                         ByVal existing As Integer) As Outcome
        ' The context parent is the default for rows without a ParentID and is not checked in the
        ' loop below.
        Dim context As VelratoImportHostContext = setup.Context
        ' A parent read from the sheet, other than the one in the context,
        ' is checked against the signed-in user's permissions, once per
        ' parent.
        Dim parentsAsked As New HashSet(Of Long)()
        ' HashSet.Add returns False for a parent already seen, so each distinct sheet parent is
        ' checked once.
        For Each row In saveable
            Dim rowParent As Long = If(row.ResolvedIds.ContainsKey("ParentID"),
                                       row.GetResolvedId("ParentID"), context.TreeParentID)
            If rowParent <> context.TreeParentID AndAlso parentsAsked.Add(rowParent) Then
                ' A sheet parent must fit in 1 to Integer.MaxValue before the CInt below; for
                ' example, a sheet parent 0 under context parent 5 is refused.
                If rowParent <= 0 OrElse rowParent > Integer.MaxValue Then
                    Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "rows")
                End If
                NewCardParentKind(c, tx, user, CInt(rowParent), "rows")
            End If
        Next
        ' The permission checks above write nothing, so the savepoint is taken only once they have
        ' passed.
        tx.Save("SilaWebImport")
        ' The numbering lock is taken before any number is checked or assigned below.
        VelratoTreeImportProfile.AcquireNumberingLock(c, tx)
        ' The table's column set is read once and passed to every insert.
        Dim columns As HashSet(Of String) = VelratoTreeImportProfile.ExistingColumns(c, tx)
        ' Each row keeps its own parent; a row without one is filed under
        ' the parent set in the context.
        Dim accounts As VelratoImportAccountLookup = VelratoImportAccountLookup.Load(c, tx)
        Dim saved As New JArray()
        Dim createRowId As Long
        For Each row In saveable
            Dim parentId As Long = If(row.ResolvedIds.ContainsKey("ParentID"),
                                      row.GetResolvedId("ParentID"), context.TreeParentID)
            ' Parent 0 means top level: it needs no account record, and its number prefix stays
            ' empty.
            Dim problem As String = VelratoTreeImportProfile.CheckParentById(c, tx, parentId)
            Dim parent As VelratoImportAccountInfo = accounts.ById(parentId)
            If problem = "" AndAlso parentId <> 0 AndAlso parent Is Nothing Then
                problem = "الحساب الرئيسي غير موجود."
            End If
            ' The first problem rolls back every account saved so far in this batch and reports
            ' only that row.
            If problem <> "" Then
                tx.Rollback("SilaWebImport")
                Return ImportRejected(rows, {Tuple.Create(row, problem)}, "import.rejected", Nothing)
            End If
            Dim parentNum As String = If(parent Is Nothing, "", parent.TreeNum)
            ' The card keeps the number the sheet had when the file carries
            ' one under the parent's number and that number is still unused; otherwise it takes the
            ' next free number of the mode.
            Dim number As SilaTreeNumbering.Result
            ' Digits in the sheet number are normalized first, so the prefix and existence checks
            ' compare the same form.
            Dim fileNumber As String = VelratoImportValueParser.NormalizeDigits(row.GetText("TreeNum"))
            ' For example, parent "12" and KeepNumber 1 with sheet number "1205" keeps "1205" with
            ' dotted form "12-05". A sheet number of "12" is not longer than the prefix and gets
            ' the next free number instead.
            If row.GetResolvedId("KeepNumber") = 1 AndAlso fileNumber <> "" AndAlso
               (parentNum = "" OrElse (fileNumber.StartsWith(parentNum, StringComparison.Ordinal) AndAlso fileNumber.Length > parentNum.Length)) AndAlso
               Not VelratoTreeImportProfile.NumberExists(c, tx, fileNumber) Then
                ' The file's own number, with the parent's prefix as the
                ' file shows it.
                number = New SilaTreeNumbering.Result() With {
                    .TreeNum = fileNumber,
                    .TreeNumDoted = If(parentNum = "", fileNumber, parentNum & "-" & fileNumber.Substring(parentNum.Length))}
            Else
                ' NextNumberFor picks the next number under the parent according to the context's
                ' numbering mode.
                number = VelratoTreeImportProfile.NextNumberFor(c, tx, parentId, parentNum, context.TreeNumberingMode)
            End If
            ' Any number, kept or generated, that is invalid or already taken ends the whole
            ' request with a rejection.
            If Not VelratoTreeImportProfile.IsValidNumber(number.TreeNum) OrElse
               VelratoTreeImportProfile.NumberExists(c, tx, number.TreeNum) Then
                Throw New SilaWebRejection("WEB_ACCOUNT_NUMBER_INVALID", "rows")
            End If
            ' A child account is drawn one level below its parent and takes
            ' the parent's saved type; an account under the context's parent
            ' takes the context's type.
            Dim treeLevel As Long = If(parentId = context.TreeParentID,
                                       If(context.TreeParentID = 0, 0L, context.TreeParentLevel + 1),
                                       If(parent Is Nothing, 0L, parent.TreeLevel + 1))
            ' The type follows the context when the row uses the context parent or the parent
            ' record is missing; otherwise it follows the parent account.
            Dim treeType As String = If(parentId = context.TreeParentID OrElse parent Is Nothing,
                                        If(context.TreeType, ""), parent.TreeType)
            ' The row's TreeCostID and the context's currency and user are written with the
            ' account; the saved id is returned.
            Dim savedId As Long = VelratoTreeImportProfile.InsertAccountCore(
                c, tx, columns, parentId, treeLevel, number, row.GetText("TreeName"),
                treeType, context.SysCurrID, context.SaveUser, row, row.GetResolvedId("TreeCostID"))
            ' Keeps the last inserted account id for the history record.
            createRowId = savedId
            saved.Add(New JObject(New JProperty("index", rows.IndexOf(row)),
                                  New JProperty("id", savedId),
                                  New JProperty("code", number.TreeNum)))
        Next
        ' History points at the last account saved, with the number of accounts in its
        ' description.
        Dim history As New Outcome() With {
            .SheetID = 0,
            .DocumentID = createRowId,
            .HistoryText = "إضافة حساب",
            .HistoryWasf = "إضافة " & saved.Count.ToString(Globalization.CultureInfo.InvariantCulture) &
                           " حساب من الاستيراد الذكي في سيلا ويب"}
        ' Created counts the accounts inserted; existing again carries the skipped count.
        Return ImportDone(saved.Count, existing, saved, "import.created", history)
    End Function

End Class
