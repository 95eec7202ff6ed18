' Supports idempotent, resumable desktop requests keyed by RequestID. It also turns a request
' body's header fields into a patch for a branch document. Before a payroll run or asset movement
' is created, a marker row in sila_web records the highest existing record ID. A retried request
' then finds the record it created as one with a higher ID, or uses the ID already noted. The
' asset path follows a fixed order: validate the body, compare the branch's asset snapshot with
' company data, then either return a waiting outcome with blockers or post. After posting it
' locates the new movement and marks the action done.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json.Linq
Partial Public NotInheritable Class SilaWebRequests

    ''' <summary>
    ''' Returns the payroll run this request produced, or 0 when none can be confirmed. A recorded
    ''' PayrollRunID is used as is. When 0 is recorded, it takes the lowest non-deleted run after
    ''' BaseRunID with the same SaveUser and period. For example, with base 120 and runs 118, 121
    ''' and 125 for that user and period, it picks 121.
    ''' </summary>
    Private Shared Function PayrollResumedRun(c As SqlConnection, tx As SqlTransaction,
                                             requestId As Guid, userNo As Long,
                                             periodStart As Date, periodEnd As Date) As Long
        Dim found As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT PayrollRunID,BaseRunID FROM sila_web.PayrollAction WHERE RequestID=@r",
            "@r", requestId)
        ' No marker row means this request never reached the point of creating a run.
        If found.Rows.Count = 0 Then Return 0
        Dim runId As Long = Convert.ToInt64(found.Rows(0)("PayrollRunID"), CultureInfo.InvariantCulture)
        If runId <= 0 Then
            Dim idFound = VelratoStoreRepository.Scalar(c, tx,
                "SELECT TOP(1) PayrollRunID FROM dbo.TblPayrollRun WHERE PayrollRunID>@b AND SaveUser=@u AND PeriodStart=@s AND PeriodEnd=@e AND ISNULL(Del,0)<>1 ORDER BY PayrollRunID",
                "@b", Convert.ToInt64(found.Rows(0)("BaseRunID"), CultureInfo.InvariantCulture), "@u", userNo, "@s", periodStart.Date, "@e", periodEnd.Date)
            runId = If(idFound Is Nothing OrElse IsDBNull(idFound), 0L, Convert.ToInt64(idFound, CultureInfo.InvariantCulture))
        End If
        ' A found or recorded ID is rechecked so that a run deleted since then counts as not
        ' produced and reads as 0.
        If runId > 0 AndAlso CountOf(c, tx,
            "SELECT COUNT(*) FROM dbo.TblPayrollRun WHERE PayrollRunID=@r AND ISNULL(Del,0)<>1",
            "@r", runId) <> 1 Then
            runId = 0L
        End If
        Return runId
    End Function

    ''' <summary>
    ''' Uses its own connection and passes no transaction. The marker insert is therefore not tied
    ''' to any caller's transaction and is not undone if that transaction rolls back. BaseRunID
    ''' takes MAX(PayrollRunID), or 0 on an empty table. The IF NOT EXISTS guard keeps the first
    ''' baseline when a request is retried.
    ''' </summary>
    Private Shared Sub MarkPayrollAction(connectionString As String, requestId As Guid, userNo As Long)
        Using c As New SqlConnection(connectionString)
            c.Open()
            VelratoStoreRepository.Exec(c, Nothing,
                "IF NOT EXISTS(SELECT 1 FROM sila_web.PayrollAction WHERE RequestID=@r) INSERT sila_web.PayrollAction(RequestID,UserNo,PayrollRunID,BaseRunID) SELECT @r,@u,0,ISNULL(MAX(PayrollRunID),0) FROM dbo.TblPayrollRun",
                "@r", requestId, "@u", userNo)
        End Using
    End Sub

    ''' <summary>
    ''' Writes the run ID on a separate connection outside any caller's transaction, so the ID is
    ''' kept whether or not that transaction later commits.
    ''' </summary>
    Private Shared Sub NotePayrollAction(connectionString As String, requestId As Guid, runId As Long)
        Using c As New SqlConnection(connectionString)
            c.Open()
            VelratoStoreRepository.Exec(c, Nothing,
                "UPDATE sila_web.PayrollAction SET PayrollRunID=@p WHERE RequestID=@r",
                "@p", runId, "@r", requestId)
        End Using
    End Sub

    ''' <summary>
    ''' Runs inside the caller's transaction, so the 'done' state and run ID are committed or rolled
    ''' back together with the caller's other work.
    ''' </summary>
    Private Shared Sub FinishPayrollAction(c As SqlConnection, tx As SqlTransaction,
                                           requestId As Guid, runId As Long)
        VelratoStoreRepository.Exec(c, tx,
            "UPDATE sila_web.PayrollAction SET State='done',PayrollRunID=@p,DoneUtc=SYSUTCDATETIME() WHERE RequestID=@r",
            "@p", runId, "@r", requestId)
    End Sub

    ''' <summary>
    ''' Records an asset movement, or a direct sale when sale is True, for a desktop request. It
    ''' returns a waiting outcome when a blocker is found and a done outcome once posting succeeded.
    ''' A movement already made by an earlier attempt of the same request short-circuits straight to
    ''' completion.
    ''' </summary>
    Private Shared Function DesktopAssetMovement(c As SqlConnection, tx As SqlTransaction, row As DataRow,
                                                user As WebUser, body As JObject, connectionString As String,
                                                sale As Boolean) As Outcome
        If Not IsDesktopRow(row) Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        Allow(body, "", If(sale, AssetSaleFields, AssetMovementFields))
        ' The CASE yields 1 only when the asset, movement and AssetAction tables all exist.
        ' Otherwise the kind is reported as not available.
        If CountOf(c, tx, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblFixedAsset',N'U') IS NULL OR OBJECT_ID(N'dbo.TblFixedAssetMovement',N'U') IS NULL OR OBJECT_ID(N'sila_web.AssetAction',N'U') IS NULL THEN 0 ELSE 1 END") <> 1 Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        Dim offline As OfflineCapture = OfflineOf(body)
        If offline Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        StampOffline(c, tx, row, offline)
        Dim requestId As Guid = CType(row("RequestID"), Guid)
        Dim assetId As Long = OwnedLong(body, "asset_id", "asset_id")
        If assetId <= 0 Then Throw New SilaWebRejection("WEB_ID_REQUIRED", "asset_id")
        Dim movementDate As Date = DateOf(body, "date", "date", True)
        Dim movementNote As String = OwnedText(body, "note", ImportMaxCellChars, "note")
        Dim expected As JObject = TryCast(body("asset"), JObject)
        If expected Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "asset")
        ' A sale always uses the movement type "DirectSale". That is the type the resume lookup
        ' searches for, so a sale and a plain movement on the same asset are told apart.
        Dim movementType As String = If(sale, "DirectSale", OwnedText(body, "movement_type", 40, "movement_type").Trim())
        If movementType = "" Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "movement_type")
        Dim sheetId As Long = If(sale, OwnedLong(body, "sheet_id", "sheet_id"), 0L)
        Dim proceedsAccountId As Long = If(sale, OwnedLong(body, "proceeds_account_id", "proceeds_account_id"), 0L)
        ' The account ID is clamped into the Int32 range before narrowing, so CInt cannot
        ' overflow. For example, 5000000000 becomes 2147483647 and -3 becomes 0.
        If sale Then DesktopAccountAccepted(c, tx, CInt(Math.Min(2147483647L, Math.Max(0L, proceedsAccountId))), "proceeds_account_id")
        Dim review As DesktopReview = ReviewDesktopDocument(c, tx, row, body)
        ' Resuming is checked before the asset's state is compared. On a retry the asset already
        ' shows the movement, so its figures would no longer match the branch snapshot.
        Dim resumedId As Long = AssetResumedMovement(c, tx, requestId, assetId, movementType)
        If resumedId > 0 Then Return AssetDone(c, tx, offline, review, requestId, resumedId, sale)
        Dim asset As DataTable = VelratoStoreRepository.Table(c, tx, "SELECT TOP(1) * FROM dbo.TblFixedAsset WHERE FixedAssetID=@a", "@a", assetId)
        ' A deleted asset, or a missing one, is rejected outright rather than queued as a blocker.
        If asset.Rows.Count = 0 OrElse NumberOf(asset.Rows(0), "Del") <> 0D Then Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "asset_id")
        Dim current As DataRow = asset.Rows(0)
        Dim status As String = Convert.ToString(current("AssetStatus"), CultureInfo.InvariantCulture).Trim()
        If status = "Sold" OrElse status = "Disposed" OrElse status = "TransferredToInventory" Then
            Throw New SilaWebRejection("WEB_DOCUMENT_CHANGED", "asset_id")
        End If
        ' Everything collected here turns the request into a waiting outcome instead of a posting.
        ' Rejections thrown above fail the request instead.
        Dim blockers As New List(Of SilaWebRejection)()
        If DesktopPeriodLocked(c, tx, movementDate) Then blockers.Add(New SilaWebRejection(DesktopPeriodLockedCode, "date"))
        ' Company figures are rounded to 3 decimals to match the branch snapshot. For example,
        ' CapitalizedCost 1000, DisposedCost 200 and AccumulatedDepreciation 300 give cost 800,
        ' depreciation 300 and book value 500. The branch's book_value is compared as sent, not
        ' recomputed.
        Dim companyCost As Decimal = Decimal.Round(NumberOf(current, "CapitalizedCost") - NumberOf(current, "DisposedCost"), 3)
        Dim companyDepreciation As Decimal = Decimal.Round(NumberOf(current, "AccumulatedDepreciation"), 3)
        Dim companyBook As Decimal = companyCost - companyDepreciation
        Dim branchCost As Decimal = Decimal.Round(OwnedDecimal(expected, "cost", "asset.cost"), 3)
        Dim branchDepreciation As Decimal = Decimal.Round(OwnedDecimal(expected, "accumulated", "asset.accumulated"), 3)
        Dim branchBook As Decimal = Decimal.Round(OwnedDecimal(expected, "book_value", "asset.book_value"), 3)
        Dim changed As Boolean = companyCost <> branchCost OrElse companyDepreciation <> branchDepreciation OrElse companyBook <> branchBook
        ' A sale also requires that the posting accounts and cost center are unchanged. It also
        ' requires that the asset has no non-deleted movement still awaiting approval.
        If sale Then
            changed = changed OrElse Convert.ToInt64(NumberOf(current, "AssetTreeID")) <> OwnedLong(expected, "asset_account_id", "asset.asset_account_id") OrElse
                Convert.ToInt64(NumberOf(current, "AccumDepTreeID")) <> OwnedLong(expected, "accumulated_account_id", "asset.accumulated_account_id") OrElse
                Convert.ToInt64(NumberOf(current, "GainTreeID")) <> OwnedLong(expected, "gain_account_id", "asset.gain_account_id") OrElse
                Convert.ToInt64(NumberOf(current, "LossTreeID")) <> OwnedLong(expected, "loss_account_id", "asset.loss_account_id") OrElse
                Convert.ToInt64(NumberOf(current, "TreeCostID")) <> OwnedLong(expected, "cost_center_id", "asset.cost_center_id")
            If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblFixedAssetMovement WHERE FixedAssetID=@a AND ISNULL(Del,0)<>1 AND ISNULL(IsApproved,0)=0", "@a", assetId) > 0 Then
                changed = True
            End If
        End If
        If changed Then
            ' The message lists the company's cost, depreciation and book value against the
            ' branch's, trimmed by Cut300.
            blockers.Add(New SilaWebRejection(DesktopAssetChangedCode,
                Cut300("الشركة: " & SilaBranchOwnedPayloads.Money(companyCost) & " / " & SilaBranchOwnedPayloads.Money(companyDepreciation) & " / " & SilaBranchOwnedPayloads.Money(companyBook) & " — الفرع: " & SilaBranchOwnedPayloads.Money(branchCost) & " / " & SilaBranchOwnedPayloads.Money(branchDepreciation) & " / " & SilaBranchOwnedPayloads.Money(branchBook))))
        End If
        blockers.AddRange(NumberReasons(review))
        If blockers.Count > 0 Then Return OwnedWaiting(c, tx, offline, blockers, review, "TblFixedAssetMovement", "MovementID", 0L, "")
        ' The marker is written only after every check passed and just before posting. Its
        ' baseline is the highest MovementID at that moment, so the movement posted next is the
        ' one found above that baseline.
        MarkAssetAction(connectionString, requestId, user.UserNo, assetId, movementType)
        Dim error_text As String = ""
        ' Posting runs inside the scope from BeginShiftUserScope. A Return inside this block still
        ' disposes the scope.
        Using scopedTx As IDisposable = BeginShiftUserScope(c, tx, connectionString, user)
            If sale Then
                Dim sheets As DataTable = FendaTraedAssetPostingService.QaidSheetsTable()
                ' The sale is held back as waiting when the first sheet returned by
                ' QaidSheetsTable is not the one the branch named. This also happens when no sheet
                ' is returned.
                If sheets Is Nothing OrElse sheets.Rows.Count = 0 OrElse Convert.ToInt64(sheets.Rows(0)("SheetID"), CultureInfo.InvariantCulture) <> sheetId Then
                    Dim waitingOnly As New List(Of SilaWebRejection) From {New SilaWebRejection(DesktopJournalChangedCode, JournalBookCaption)}
                    Return OwnedWaiting(c, tx, offline, waitingOnly, review, "TblFixedAssetMovement", "MovementID", 0L, "")
                End If
                Dim sold As FendaTraedAssetPostResult = FendaTraedAssetPostingService.PostDirectSale(assetId, movementDate,
                    OwnedDecimal(body, "proceeds", "proceeds"), proceedsAccountId, movementNote)
                ' Both posting paths end in error_text. The sale reports failure through a result
                ' object, while AddMovement returns the error text itself.
                If Not sold.Success Then error_text = sold.ErrorMessage
            Else
                error_text = FendaTraedAssetService.AddMovement(assetId, movementType, movementDate,
                    OwnedDecimal(body, "cost_amount", "cost_amount"), OwnedDecimal(body, "accum_dep_release", "accum_dep_release"),
                    OwnedDecimal(body, "book_value", "book_value"), OwnedDecimal(body, "proceeds", "proceeds"), OwnedDecimal(body, "quantity", "quantity"),
                    0L, 0L, 0L, OwnedLong(body, "store_id", "store_id"), OwnedLong(body, "item_id", "item_id"), OwnedLong(body, "unit_id", "unit_id"),
                    OwnedLong(body, "cost_center_id", "cost_center_id"), (body("is_posted") IsNot Nothing AndAlso body("is_posted").Type = JTokenType.Boolean AndAlso CBool(body("is_posted"))),
                    movementNote, 0L, 0L)
            End If
        End Using
        ' A posting error becomes a waiting outcome carrying the message, not a thrown rejection.
        If (error_text & "").Trim() <> "" Then
            Dim waiting As New List(Of SilaWebRejection) From {New SilaWebRejection(DesktopAssetChangedCode, Cut300(error_text))}
            Return OwnedWaiting(c, tx, offline, waiting, review, "TblFixedAssetMovement", "MovementID", 0L, "")
        End If
        ' The marker still holds MovementID 0, so the movement just posted is found as the newest
        ' matching movement above the baseline. Finding none means the posting left no movement
        ' that can be found.
        Dim createdId As Long = AssetResumedMovement(c, tx, requestId, assetId, movementType)
        If createdId <= 0 Then Throw New SilaWebRejection("WEB_DOCUMENT_NOT_FOUND", "asset_id")
        Return AssetDone(c, tx, offline, review, requestId, createdId, sale)
    End Function

    ''' <summary>
    ''' Marks the AssetAction row done with the movement ID. It then reads the journal entry ID and
    ''' document number linked to the movement, with the LEFT JOIN giving 0 and empty text when none
    ''' is linked. It builds the posted outcome, whose history text is "asset sale from the branch"
    ''' or "asset movement from the branch". Finally it completes the offline capture with an empty
    ''' blocker list.
    ''' </summary>
    Private Shared Function AssetDone(c As SqlConnection, tx As SqlTransaction, offline As OfflineCapture,
                                     review As DesktopReview, requestId As Guid,
                                     movementId As Long, sale As Boolean) As Outcome
        VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.AssetAction SET State='done',MovementID=@m,DoneUtc=SYSUTCDATETIME() WHERE RequestID=@r", "@m", movementId, "@r", requestId)
        Dim qaid As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT ISNULL(m.QaidID,0) QaidID,ISNULL(q.DocumentNo,N'') DocumentNo FROM dbo.TblFixedAssetMovement m LEFT JOIN dbo.TblQaidNo q ON q.QaidID=m.QaidID WHERE m.MovementID=@m",
            "@m", movementId)
        Dim done As New Outcome() With {.SheetID = 0L, .DocumentID = movementId, .Posted = True, .NoSideEffects = True,
            .QaidID = If(qaid.Rows.Count = 0, 0L, Convert.ToInt64(NumberOf(qaid.Rows(0), "QaidID"))),
            .DocumentNo = If(qaid.Rows.Count = 0, "", Convert.ToString(qaid.Rows(0)("DocumentNo"), CultureInfo.InvariantCulture).Trim()),
            .HistoryText = If(sale, "بيع أصل من الفرع", "حركة أصل من الفرع")}
        CompleteOffline(c, tx, offline, "TblFixedAssetMovement", "MovementID", movementId, 0L, New List(Of SilaWebRejection)(), done, DesktopReviewJson(review))
        Return done
    End Function

    ''' <summary>
    ''' Returns the movement recorded for this request, or 0. A recorded ID is returned without
    ''' rechecking deletion. With none recorded, it takes the highest non-deleted movement above
    ''' BaseMovementID for the same asset and type. For example, base 40 with matching movements 38,
    ''' 41 and 44 gives 44.
    ''' </summary>
    Private Shared Function AssetResumedMovement(c As SqlConnection, tx As SqlTransaction, requestId As Guid,
                                                assetId As Long, movementType As String) As Long
        Dim found As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT MovementID,BaseMovementID FROM sila_web.AssetAction WHERE RequestID=@r", "@r", requestId)
        If found.Rows.Count = 0 Then Return 0
        Dim id As Long = Convert.ToInt64(found.Rows(0)("MovementID"), CultureInfo.InvariantCulture)
        If id > 0 Then Return id
        Dim idFound = VelratoStoreRepository.Scalar(c, tx,
            "SELECT TOP(1) MovementID FROM dbo.TblFixedAssetMovement WHERE MovementID>@b AND FixedAssetID=@a AND MovementType=@t AND ISNULL(Del,0)<>1 ORDER BY MovementID DESC",
            "@b", Convert.ToInt64(found.Rows(0)("BaseMovementID"), CultureInfo.InvariantCulture), "@a", assetId, "@t", movementType)
        Return If(idFound Is Nothing OrElse IsDBNull(idFound), 0L, Convert.ToInt64(idFound, CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Same scheme as the payroll marker. It uses a separate connection without a transaction, and
    ''' a retry keeps the first baseline. The baseline is MAX(MovementID) over all assets, or 0 on
    ''' an empty table.
    ''' </summary>
    Private Shared Sub MarkAssetAction(connectionString As String, requestId As Guid, userNo As Long,
                                      assetId As Long, movementType As String)
        Using c As New SqlConnection(connectionString)
            c.Open()
            VelratoStoreRepository.Exec(c, Nothing,
                "IF NOT EXISTS(SELECT 1 FROM sila_web.AssetAction WHERE RequestID=@r) INSERT sila_web.AssetAction(RequestID,UserNo,FixedAssetID,MovementType,BaseMovementID) SELECT @r,@u,@a,@t,ISNULL(MAX(MovementID),0) FROM dbo.TblFixedAssetMovement",
                "@r", requestId, "@u", userNo, "@a", assetId, "@t", movementType)
        End Using
    End Sub
    ''' <summary>
    ''' Returns Nothing when the body states none of the DesktopBranchFields. It rejects header
    ''' fields when no desktop request is active. Otherwise each stated field is validated and
    ''' placed in the patch, mostly in Columns under its database column name. A field not stated
    ''' leaves its column absent from the patch, which is different from setting it to null.
    ''' </summary>
    Private Shared Function ReadDesktopBranchPatch(c As SqlConnection, tx As SqlTransaction,
                                                  user As WebUser, body As JObject,
                                                  kind As Integer, sh As DataRow) As DesktopBranchPatch
        Dim headerStated As Boolean = False
        For Each field As String In DesktopBranchFields
            If body(field) IsNot Nothing Then
                headerStated = True
                Exit For
            End If
        Next
        If Not headerStated Then Return Nothing
        If Not desktopRequestActive Then
            Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "header")
        End If
        Dim patch As New DesktopBranchPatch()
        Dim priceTypeValue As JToken
        If body("price_type") IsNot Nothing Then
            priceTypeValue = body("price_type")
            ' price_type must be a JSON integer from 0 to 3. A string such as "2" is rejected.
            If priceTypeValue.Type <> JTokenType.Integer OrElse CInt(priceTypeValue) < 0 OrElse CInt(priceTypeValue) > 3 Then
                Throw New SilaWebRejection("WEB_ID_INVALID", "price_type")
            End If
            patch.PriceType = CInt(priceTypeValue)
        End If
        If body("markup_text") IsNot Nothing Then patch.Columns("AddSarNisba") = BranchText(body, "markup_text", 10)
        If body("cash_box_id") IsNot Nothing Then
            patch.CashBox = BranchAccount(c, tx, body, "cash_box_id", "cash_box_id")
            patch.CashBoxStated = True
        End If
        If body("card_account_id") IsNot Nothing Then
            patch.Columns("TreeID_Card") = BranchAccount(c, tx, body, "card_account_id", "card_account_id")
        End If
        If body("expense_account_id") IsNot Nothing Then
            ' An expense account is accepted only for kinds 1 to 4, and only when the sheet's
            ' Fatora_Masrof value is 1.
            If kind < 1 OrElse kind > 4 OrElse NumberOf(sh, "Fatora_Masrof") <> 1D Then
                Throw New SilaWebRejection("WEB_FIELD_NOT_AVAILABLE", "expense_account_id")
            End If
            patch.Columns("TreeID_2") = BranchAccount(c, tx, body, "expense_account_id", "expense_account_id")
        End If
        If body("header_store_id") IsNot Nothing Then
            If kind <> 10 Then Throw New SilaWebRejection("WEB_FIELD_NOT_AVAILABLE", "header_store_id")
            Dim storeId As Integer = Id(body, "header_store_id", "header_store_id", True)
            ' When the store does not exist and DesktopWaits returns True, no exception is thrown
            ' and StoreID is simply left out of the patch.
            If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblStore WHERE StoreID=@s", "@s", storeId) = 1 Then
                patch.Columns("StoreID") = storeId
            Else
                If Not DesktopWaits("WEB_STORE_NOT_ALLOWED", "header_store_id") Then
                    Throw New SilaWebRejection("WEB_STORE_NOT_ALLOWED", "header_store_id")
                End If
            End If
        End If
        If body("rep_account_id") IsNot Nothing Then patch.Columns("TreeID_Mandob") = BranchAccount(c, tx, body, "rep_account_id", "rep_account_id")
        If body("rep_commission") IsNot Nothing Then patch.Columns("MandobSarNisba") = BranchText(body, "rep_commission", 2000)
        If body("rep_commission_rows") IsNot Nothing Then
            If kind <> 1 Then Throw New SilaWebRejection("WEB_FIELD_NOT_AVAILABLE", "rep_commission_rows")
            Dim commissionRows As JArray = TryCast(body("rep_commission_rows"), JArray)
            If commissionRows Is Nothing OrElse commissionRows.Count > MaxSlabRows Then
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "rep_commission_rows")
            End If
            ' Maps each body line's line_id to its position so commission rows can point at a
            ' line. With duplicate IDs the later line wins. For example, lines with IDs "a" and
            ' "b" make a row's line_id "b" resolve to LineIndex 1.
            Dim lineIndexes As New Dictionary(Of String, Integer)(StringComparer.Ordinal)
            Dim lines As JArray = TryCast(body("lines"), JArray)
            If lines IsNot Nothing Then
                For p As Integer = 0 To lines.Count - 1
                    Dim line As JObject = TryCast(lines(p), JObject)
                    If line IsNot Nothing AndAlso line("line_id") IsNot Nothing Then lineIndexes(CStr(line("line_id"))) = p
                Next
            End If
            patch.RepRows = New List(Of SilaWebCommissionRow)()
            For index As Integer = 0 To commissionRows.Count - 1
                Dim row As JObject = TryCast(commissionRows(index), JObject)
                Dim field As String = "rep_commission_rows[" & index.ToString(CultureInfo.InvariantCulture) & "]."
                If row Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", field)
                Allow(row, field, New String() {"account_id", "rule", "note", "item_id", "item_rule_id", "line_id"})
                Dim accountId As Integer = BranchAccount(c, tx, row, "account_id", field & "account_id")
                Dim rule As String = Text(row, "rule", ImportMaxColumns, field & "rule")
                If rule = "" Then Throw New SilaWebRejection("WEB_TEXT_INVALID", field & "rule")
                Dim repRow As New SilaWebCommissionRow() With {
                    .AccountId = accountId,
                    .Rule = rule,
                    .Note = Text(row, "note", 500, field & "note"),
                    .ItemId = Id(row, "item_id", field & "item_id", False),
                    .ItemRuleId = Id(row, "item_rule_id", field & "item_rule_id", False)}
                Dim lineId As String = Text(row, "line_id", 40, field & "line_id")
                ' An empty line_id leaves LineIndex at its default. A non-empty line_id that
                ' matches no line rejects the whole request.
                If lineId <> "" AndAlso Not lineIndexes.TryGetValue(lineId, repRow.LineIndex) Then
                    Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", field & "line_id")
                End If
                patch.RepRows.Add(repRow)
            Next
        End If
        If body("due_date") IsNot Nothing Then
            Dim dueValue As JToken = body("due_date")
            Dim due As Date
            ' An explicit JSON null clears the due date. A string must be exactly yyyy-MM-dd and
            ' not before 1753-01-01, the earliest SQL Server datetime.
            If dueValue.Type = JTokenType.Null Then
                patch.Columns("DocumentDateSadad") = DBNull.Value
            ElseIf dueValue.Type <> JTokenType.String OrElse Not Date.TryParseExact(CStr(dueValue), "yyyy-MM-dd",
                CultureInfo.InvariantCulture, DateTimeStyles.None, due) OrElse due < New Date(1753, 1, 1) Then
                Throw New SilaWebRejection("WEB_DATE_INVALID", "due_date")
            Else
                patch.Columns("DocumentDateSadad") = due.Date
            End If
        End If
        If body("grid_note") IsNot Nothing Then patch.Columns("FatoraGridNote") = BranchText(body, "grid_note", 20000)
        If body("reminder_time") IsNot Nothing Then
            Dim reminderValue As JToken = body("reminder_time")
            Dim reminder As TimeSpan
            ' null clears the reminder. Otherwise the value must be a string in hh:mm form; for
            ' example "09:30" becomes 9 hours 30 minutes.
            If reminderValue.Type = JTokenType.Null Then
                patch.Columns("ReminderTime") = DBNull.Value
            ElseIf reminderValue.Type <> JTokenType.String OrElse Not TimeSpan.TryParseExact(CStr(reminderValue), "hh\:mm",
                CultureInfo.InvariantCulture, reminder) OrElse reminder < TimeSpan.Zero OrElse reminder >= TimeSpan.FromDays(1) Then
                Throw New SilaWebRejection("WEB_TEXT_INVALID", "reminder_time")
            Else
                patch.Columns("ReminderTime") = reminder
            End If
        End If
        If body("shipping_company_id") IsNot Nothing Then
            Dim shippingId As Integer = Id(body, "shipping_company_id", "shipping_company_id", True)
            ' An ID of 0 is stored without a lookup. When an unknown ID is allowed to wait, it is
            ' still written into the patch.
            If shippingId > 0 AndAlso CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblShippingCompany WHERE ShippingComID=@i", "@i", shippingId) <> 1 Then
                If Not DesktopWaits("WEB_ID_INVALID", "shipping_company_id") Then
                    Throw New SilaWebRejection("WEB_ID_INVALID", "shipping_company_id")
                End If
            End If
            patch.Columns("ShippingComID") = shippingId
        End If
        ' Each entry pairs a JSON field with its column as "field:column". A Nothing result from
        ' BranchText is stored as DBNull.
        Dim shippingFields As String() = {
            "shipping_customer_name:ShippingCustomerName", "shipping_customer_mobile:ShippingCustomerMobile",
            "shipping_address:ShippingAdress", "shipping_details:ShippingItemDetails",
            "shipping_quantity:ShippingKmia", "shipping_return:ShippingRajaa",
            "shipping_note:ShippingNote"}
        For Each mapping As String In shippingFields
            Dim parts() As String = mapping.Split(":"c)
            If body(parts(0)) IsNot Nothing Then
                Dim value As Object = BranchText(body, parts(0), 2000)
                patch.Columns(parts(1)) = If(value Is Nothing, CType(DBNull.Value, Object), value)
            End If
        Next
        If body("order_path_id") IsNot Nothing Then
            Dim orderPathId As Integer = Id(body, "order_path_id", "order_path_id", True)
            ' When the TblFatoraOrderPath table does not exist, the CASE returns 1, so any order
            ' path ID passes the check.
            If orderPathId > 0 AndAlso CountOf(c, tx,
                "SELECT CASE WHEN OBJECT_ID(N'dbo.TblFatoraOrderPath',N'U') IS NULL THEN 1 ELSE (SELECT COUNT(*) FROM dbo.TblFatoraOrderPath WHERE OrderPathID=@p) END",
                "@p", orderPathId) <> 1 Then
                If Not DesktopWaits("WEB_ID_INVALID", "order_path_id") Then
                    Throw New SilaWebRejection("WEB_ID_INVALID", "order_path_id")
                End If
            End If
            patch.Columns("OrderPathID") = orderPathId
        End If
        If body("asserted_totals") IsNot Nothing Then
            patch.Asserted = ReadAssertedTotals(body("asserted_totals"))
        End If
        ' Link handling runs last and receives the patch built so far.
        DesktopBranchLinks(c, tx, user, body, kind, sh, patch)
        Return patch
    End Function
    ''' <summary>
    ''' True only during an active desktop request when the body names an order document. It does so
    ''' either by having order_document_ref present or by giving order_document_id as a positive
    ''' JSON integer. A string ID such as "7" returns False.
    ''' </summary>
    Private Shared Function DesktopOrderNamed(body As JObject) As Boolean
        If Not desktopRequestActive OrElse body Is Nothing Then Return False
        If Present(body, "order_document_ref") Then Return True
        Dim orderDocument As JToken = body("order_document_id")
        Return orderDocument IsNot Nothing AndAlso orderDocument.Type = JTokenType.Integer AndAlso CLng(orderDocument) > 0
    End Function


End Class
