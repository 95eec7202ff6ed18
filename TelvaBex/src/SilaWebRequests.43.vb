Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Partial Public NotInheritable Class SilaWebRequests

    ' Desktop UI legs. A branch copy edited from the desktop follows the same review and apply
    ' protocol as a web edit; requests imposed by the desktop carry Origin="desktop".

    ''' <summary>deletes the branch copy: manufacturing documents go their own way, stock documents through the legacy delete,
    ''' marble documents are rejected, the rest go through the document workflow lifecycle</summary>
    Private Shared Sub BranchDocDeleteInvoice(c As SqlConnection, tx As SqlTransaction, user As WebUser,
                                        t As DocTarget, Optional connectionString As String = Nothing)
        ' A manufacturing document returns here and skips the car and barcode state updates at the
        ' end.
        If t.Kind = 14 Then BranchDocDeleteManufacturing(c, tx, user, t, connectionString) : Return
        ' This test runs before the stock-kind test, so kind 2 without continuous inventory takes
        ' this path whatever the stock-kind list holds.
        If t.Kind = 2 AndAlso Not ContinuousInventory(c, tx) Then
            SilaInvoiceEntryService.DeleteWebLegacyDocument(c, tx, t.SheetID, t.DocumentID, CInt(user.UserNo), CInt(t.QaidID), t.Waiting, SkipBalances(c, tx))
        ElseIf Array.IndexOf(StockDocumentKinds, t.Kind) >= 0 Then
            ' Order kinds are always deleted as waiting, whatever the document's own state.
            SilaInvoiceEntryService.DeleteWebLegacyDocument(c, tx, t.SheetID, t.DocumentID, CInt(user.UserNo), CInt(t.QaidID), t.Waiting OrElse IsOrderKind(t.Kind), SkipBalances(c, tx))
        ElseIf IsMarbleInvoice(t) Then
            ' A marble document is never deleted. Only the rejection runs, in the web user's
            ' context, with the given connection string or else the open connection's.
            RunAsWebUser(c, tx, user, If(connectionString, c.ConnectionString),
                         Sub() Throw New SilaWebRejection("WEB_MARBLE_REJECTED", "marble_delete"), "WEB_MARBLE_REJECTED")
        Else
            ' an approved document is suspended first, then deleted through the lifecycle
            If Not t.Waiting Then VelratoInvoiceDocumentLifecycleService.SuspendWithin(c, tx, t.DocumentID, t.SheetID, user.UserNo)
            VelratoInvoiceDocumentLifecycleService.Delete(c, tx, t.DocumentID, t.SheetID, user.UserNo)
        End If
        ' Every path that reaches here marks the document's car weighings and barcodes as deleted.
        SilaInvoiceEntryService.ApplyWebCarStateForDocument(c, tx, CInt(user.UserNo), t.SheetID, t.DocumentID,
            SilaInvoiceEntryService.WebCarStateMode.Deleted)
        SilaInvoiceEntryService.ApplyWebBarcodeStateForDocument(c, tx, CInt(user.UserNo), t.SheetID, t.DocumentID,
            SilaInvoiceEntryService.WebBarcodeStateMode.Deleted)
    End Sub

    ''' <summary>Rewrites a desktop-created branch copy through the shared save and returns the review findings that block it</summary>
    Private Shared Function BranchDocEditInvoice(c As SqlConnection, tx As SqlTransaction, row As DataRow, user As WebUser,
                            body As JObject, offline As OfflineCapture, t As DocTarget, post As Boolean,
                            force As Boolean, newDate As Date?) As List(Of SilaWebRejection)
        Dim review As New List(Of SilaWebRejection)
        ' The per-thread desktop number and its sheet are cleared first, so a value from an
        ' earlier request on this thread is not reused.
        offline = OfflineOf(body) : desktopNumber = Nothing : desktopNumberSheet = 0L
        If offline Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "body.offline")
        If Not IsStockDocument(t.Kind) Then
            ' a bare invoice carries the desktop's flat fields
            Allow(body, "", DesktopInvoiceFields.Concat(DesktopBranchFields).Concat({"party_ref"}).ToArray())
        End If
        ' the desktop form names the counterparty account and the party through picker references
        ResolveHeaderRef(c, tx, row, body, offline, "account_ref")
        ResolveHeaderRef(c, tx, row, body, offline, "party_ref")
        ' The body's sheet must be the target's sheet.
        If Id(body, "sheet_id", "sheet_id", True) <> t.SheetID Then Throw New SilaWebRejection("WEB_SHEET_NOT_ALLOWED", "sheet_id")

        ' the post right is evaluated once
        Dim postAllowed As Boolean = CanPostFromWeb(c, tx, t.Kind, t.SheetID)
        ' an approved original, or a waiting one that is to be posted, needs the post right
        If Not t.Waiting OrElse post Then
            ' Without the post right the edit is refused with the later code before anything is
            ' written.
            If Not postAllowed Then Throw New SilaWebRejection(BranchDocLaterCode, "document_id")
        End If
        If Not t.Waiting Then
            ' the approved document leaves the pipeline first; orders only get their DocumentWait flag back
            If IsStockDocument(t.Kind) Then
                If IsOrderKind(t.Kind) Then
                    ' Order kinds only get their waiting flag back; nothing is unposted.
                    VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblFatora SET DocumentWait=1 WHERE FatoraID=@d AND DocumentType=@s", "@d", t.DocumentID, "@s", t.SheetID)
                Else
                    SilaInvoiceEntryService.UnpostWebLegacyDocument(c, tx, t.SheetID, t.DocumentID, CInt(user.UserNo))
                End If
            Else
                VelratoInvoiceDocumentLifecycleService.SuspendWithin(c, tx, t.DocumentID, t.SheetID, user.UserNo)
            End If
        End If

        If IsStockDocument(t.Kind) Then
            ' a stock document resolves its line item references and goes through the stock-document save
            Dim lines = TryCast(body("lines"), JArray)
            If lines IsNot Nothing Then
                Dim index As Integer = -1
                ' The index counts object lines only. With lines [5, {...}] the object's path is
                ' lines[0].
                For Each line In lines.OfType(Of JObject)()
                    index += 1
                    ResolveLineItemRef(c, tx, row, line, offline, "lines[" & index.ToString(CultureInfo.InvariantCulture) & "].")
                Next
            End If
            Dim postStock As Boolean = post
            SaveStockDocument(c, tx, user, body, t.Kind, Nothing, t, postStock)
            TakeDesktopLaneReasons(review)
            ' A stock document returns here without the serial review and the asserted-totals
            ' check.
            Return BranchDocBlocking(review, force, row)
        End If

        ' the defaults come from the saved header
        Dim okDefaults As New EditDefaults With {
            .StoreID = CInt(NumberOf(t.Header, "StoreID")), .CostCenterID = CInt(NumberOf(t.Header, "TreeCostID")),
            .CashBoxID = CInt(NumberOf(t.Header, "TreeID_Khazena")), .CurrencyID = CInt(NumberOf(t.Header, "CurrID")),
            .Rate = NumberOf(t.Header, "CurrSarf"), .CardTreeID = CInt(NumberOf(t.Header, "TreeID_Card"))}
        Dim resolveLine As Action(Of JObject, String) = Sub(line As JObject, path As String) ResolveLineItemRef(c, tx, row, line, offline, path)
        Dim prepared As PreparedInvoice = PrepareInvoice(c, tx, user, body, t.Kind, t.SheetID, okDefaults, True, resolveLine,
                                         OrderLinkKept(body, t.Header), DesktopCapturedUtc(row))
        review.AddRange(prepared.Review)
        TakeDesktopLaneReasons(review)
        Dim desktopReview As New DesktopReview()
        DesktopSerialReview(c, tx, t.Kind, prepared.Draft, desktopReview)
        review.AddRange(desktopReview.Reasons)
        ' Blocking findings return before any header is read or the invoice is replaced, so a
        ' blocked edit writes nothing beyond the unposting above.
        Dim gated = BranchDocBlocking(review, force, row)
        If gated.Count > 0 Then Return gated

        Dim header As InvoiceHeaderPatch = ReadInvoiceHeaderV2(c, tx, user, body, t.Kind, t.SheetRow, t.Header)
        Dim desktop As DesktopBranchPatch = ReadDesktopBranchPatch(c, tx, user, body, t.Kind, t.SheetRow)
        If desktop IsNot Nothing Then
            If desktop.PriceType.HasValue Then prepared.Draft.FatoraSarType = desktop.PriceType.Value ' lines were priced against this price-type column
            ' the picked cashbox of a cash document; a stated empty cashbox is cleared for an account sale
            If desktop.CashBox > 0 Then
                prepared.CashBox = desktop.CashBox
            ElseIf desktop.CashBoxStated AndAlso prepared.Draft.AccountId > 0 Then
                ' A stated but empty cashbox on an account sale writes 0 to the header's cashbox
                ' column.
                header.Columns("TreeID_Khazena") = 0
            End If
            ' The desktop's columns overwrite the header's. The transit type, expense default,
            ' cost center and date below are applied after them and win.
            For Each entry In desktop.Columns : header.Columns(entry.Key) = entry.Value : Next
        End If
        ' an in-transit purchase is lifted into the transit document type
        If DesktopInTransitPurchase(body, t.Kind) Then header.Columns("FatoraType") = 3
        DefaultExpenseAccount(prepared.SheetRow, t.Kind, header)
        ' the header cost center follows the preferred default
        ApplyHeaderCostCenter(c, tx, user, header, prepared.Draft)
        ' the date as the desktop form carried it is imposed last
        If newDate.HasValue Then header.Columns("DocumentDate") = newDate.Value
        Dim ddims As DocDims = ResolveDimensions(c, tx, user, body, "", DocDimsOf(t.Header))
        Dim postLater = post
        Dim result As VelratoInvoiceEntrySaveResult = SilaInvoiceEntryService.ReplaceWebInvoice(c, tx, t.SheetID, t.DocumentID, prepared.Draft, CInt(user.UserNo),
             postLater, prepared.CashBox,
             prepared.CreditSale, prepared.CardTreeID, prepared.CardAmount, header.Columns, Nothing, prepared.Expenses,
             If(desktop IsNot Nothing, desktop.RepRows, Nothing), If(desktop IsNot Nothing, desktop.Asserted, Nothing))
        ' This finding arises only after the replace, and it blocks even under force because it is
        ' in the always-blocking list.
        If result.TotalsDiffer IsNot Nothing Then review.Add(New SilaWebRejection(DesktopTotalsDifferCode, "asserted_totals"))
        ' When the saved header carried dimensions, an emptied pick clears the tag.
        TagInvoice(c, tx, t.SheetID, t.DocumentID, ddims, Not DocDimsOf(t.Header).IsEmpty) ' an emptied pick clears the tag
        ' no stated due date: the sheet's stored rule computes it
        If Not header.Has("EstehqaqDate") Then ApplyDueDate(c, tx, user, t.SheetRow, t.Kind, t.SheetID, t.DocumentID, prepared.Draft.AccountId)
        ApplyDeliveryDate(c, tx, body, t.Kind, t.SheetID, t.DocumentID, True)
        ' car weighings and barcodes of a purchase travel with the replaced document
        If t.Kind = 1 OrElse t.Kind = 3 Then SilaInvoiceEntryService.ApplyWebCarStateForDocument(c, tx, CInt(user.UserNo), t.SheetID, t.DocumentID, SilaInvoiceEntryService.WebCarStateMode.Saved)
        If t.Kind = 1 OrElse t.Kind = 3 Then SilaInvoiceEntryService.ApplyWebBarcodeStateForDocument(c, tx, CInt(user.UserNo), t.SheetID, t.DocumentID, SilaInvoiceEntryService.WebBarcodeStateMode.Saved)
        ' The new document number and journal id are written back to the target for the caller.
        t.DocumentNo = result.DocumentNo : t.QaidID = result.QaidID
        Return BranchDocBlocking(review, force, row)
    End Function

    ''' <summary>Without force every finding blocks; with force only the findings the stored review did not accept,
    ''' and the findings that always block, remain</summary>
    Private Shared Function BranchDocBlocking(review As List(Of SilaWebRejection), force As Boolean, request As DataRow) As List(Of SilaWebRejection)
        If Not force Then Return review
        Dim accepted As New HashSet(Of String)(StringComparer.Ordinal)
        ' Without a ResultJson column or with a null value nothing counts as accepted, so under
        ' force every finding still blocks.
        If request.Table.Columns.Contains("ResultJson") AndAlso Not IsDBNull(request("ResultJson")) Then
            For Each item In AcceptedReviewCodes(Convert.ToString(request("ResultJson"), CultureInfo.InvariantCulture))
                accepted.Add(CStr(item))
            Next
        End If
        ' these findings block on their own terms, accepted or not
        Dim failing = {"WEB_ACCOUNT_UNAVAILABLE", DesktopNegativeLineCode, DesktopTotalsDifferCode, DesktopInvoiceMissingCode}
        ' Keep a finding when its code is always blocking or the stored review did not accept it.
        ' With WEB_X and WEB_DESKTOP_TOTALS_DIFFER accepted, the findings WEB_X,
        ' WEB_DESKTOP_TOTALS_DIFFER and WEB_Y leave the totals finding and WEB_Y.
        Return review.Where(Function(entry) Array.IndexOf(failing, entry.Code) >= 0 OrElse Not accepted.Contains(entry.Code)).ToList
    End Function

    ''' <summary>Failure code for a branch-document apply leg fault: the service's own messages carry their stable codes;
    ''' everything else is the apply-failed code, captured as a diagnostic sample under its stage</summary>
    Friend Shared Function BranchDocFailureCode(ex As Exception, stage As String) As String
        Dim message = If(ex.Message, "")
        ' The first space-separated token is the code: "WEB_X some detail" yields WEB_X, and a
        ' message without a space is returned whole.
        If message.StartsWith("WEB_", StringComparison.Ordinal) Then Return message.Split(" "c)(0)
        If TypeOf ex Is DBConcurrencyException Then Return "WEB_DOCUMENT_CHANGED"
        If TypeOf ex Is UnauthorizedAccessException Then Return DesktopKindRightCode ' the kind's right was taken back
        ' A failure while capturing diagnostics is swallowed, so the apply-failed code is still
        ' returned.
        Try
            VelratoFailureDiagnostics.Capture(ex, stage)
        Catch captureFailure As Exception
        End Try
        Return BranchDocApplyFailedCode
    End Function

    Private Shared Function IsStockDocument(kind As Integer) As Boolean
        Return Array.IndexOf(StockDocumentKinds, kind) >= 0
    End Function

    ''' <summary>apply run: the edit protocol in apply mode, with the request's user and dimension context</summary>
    Private Shared Function BatchApproveBranchDoc(c As SqlConnection, tx As SqlTransaction, request As DataRow, user As WebUser, connectionString As String) As Outcome
        Dim body = Parse(Convert.ToString(request("Payload"), CultureInfo.InvariantCulture))
        user.ConnectionString = connectionString
        user.Dims = LoadDimensionContext(c, tx, request)
        ' Marks this thread as running a desktop review leg before the edit protocol runs in apply
        ' mode.
        desktopRequestActive = True
        Return DesktopBranchDocRun(c, tx, request, user, body, True, connectionString)
    End Function

    ''' <summary>Stores the document and the review result on the waiting request; findings of the held review
    ''' that the new review does not carry are kept</summary>
    Friend Shared Sub BranchDocSaveWaiting(c As SqlConnection, tx As SqlTransaction, requestId As Guid, request As DataRow, outcome As Outcome)
        Dim resultObject As JObject = Nothing
        Try
            resultObject = JObject.Parse(If(outcome.ResultJson, "{}"))
            Dim reviewNow = TryCast(resultObject("review"), JArray)
            ' An empty or unparseable held result, or new result, raises a JsonException. The
            ' handler below then stores the new result unmerged.
            Dim reviewHeld = TryCast(JObject.Parse(Convert.ToString(If(request.Table.Columns.Contains("ResultJson"), request("ResultJson"), Nothing), CultureInfo.InvariantCulture))("review"), JArray)
            If reviewNow IsNot Nothing AndAlso reviewHeld IsNot Nothing Then
                Dim withCode As New HashSet(Of String)(reviewNow.OfType(Of JObject)().Select(Function(finding) If(finding("code") Is Nothing, "", CStr(finding("code")))), StringComparer.Ordinal)
                For Each entry In reviewHeld.OfType(Of JObject)()
                    ' A held finding is carried over only when its code is neither in the new
                    ' review nor already carried. A held finding without a code is never carried,
                    ' and two held findings with one code add only the first.
                    If entry("code") IsNot Nothing AndAlso withCode.Add(CStr(entry("code"))) Then reviewNow.Add(entry.DeepClone())
                Next
            End If
        Catch ex As JsonException
            resultObject = Nothing
        End Try
        Dim resultJson As String = If(resultObject Is Nothing, outcome.ResultJson, resultObject.ToString(Formatting.None))
        ' Both writes match only a request still awaiting approval, so a request closed meanwhile
        ' is left as it is.
        VelratoStoreRepository.Exec(c, tx, "UPDATE sila_web.Request SET DocumentID=@d,DocumentNo=@n WHERE RequestID=@id AND State='awaiting_approval'", "@d", outcome.DocumentID, "@n", If(outcome.DocumentNo, ""), "@id", requestId)
        ' ResultCode and ResultJson are written only where the column exists
        VelratoStoreRepository.Exec(c, tx, "IF COL_LENGTH(N'sila_web.Request',N'ResultJson') IS NOT NULL EXEC sys.sp_executesql N'UPDATE sila_web.Request SET ResultCode=@r,ResultJson=@j WHERE RequestID=@id AND State=''awaiting_approval''',N'@r varchar(60),@j nvarchar(max),@id uniqueidentifier',@r=@r,@j=@j,@id=@id", "@r", If(outcome.ResultCode <> "", CObj(outcome.ResultCode), DBNull.Value), "@j", resultJson, "@id", requestId)
    End Sub

    ''' <summary>applies the branch version of a waiting desktop request</summary>
    Public Shared Function ApplyBranchDocVersion(connectionString As String, actor As Long, requestId As Guid) As SilaWebBatchApproveResult
        Return ApproveAwaitingRequest(connectionString, actor, requestId)
    End Function

    ''' <summary>keeps the company's version: the waiting desktop request is closed with the kept code and audited</summary>
    Public Shared Function KeepBranchDocCompanyVersion(connectionString As String, actor As Long, requestId As Guid) As Boolean
        ' Without the manage right this returns False before any connection is opened.
        If Not New SilaWebSyncCenterService(connectionString, actor).CanManage() Then Return False
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction As SqlTransaction = connection.BeginTransaction()
                VelratoStoreRepository.DemandWritable(connection, transaction)
                ' UPDLOCK holds the row until commit, so a concurrent apply or keep cannot pass
                ' the state checks below in between.
                Dim requestTable As DataTable = VelratoStoreRepository.Table(connection, transaction, "SELECT Kind,State,Origin FROM sila_web.Request WITH(UPDLOCK,ROWLOCK) WHERE RequestID=@id", "@id", requestId)
                ' An unknown id or a request not raised by the desktop returns False and changes
                ' nothing.
                If requestTable.Rows.Count <> 1 OrElse Convert.ToString(requestTable.Rows(0)("Origin"), CultureInfo.InvariantCulture) <> DesktopOrigin Then
                    transaction.Rollback()
                    Return False
                End If
                Dim kind As String = Convert.ToString(requestTable.Rows(0)("Kind"), CultureInfo.InvariantCulture)
                ' Only a branch-document edit or delete or a workorder delete still awaiting
                ' approval can be kept.
                If (kind <> BranchDocEditKind AndAlso kind <> BranchDocDeleteKind AndAlso kind <> "workorder.delete") OrElse Convert.ToString(requestTable.Rows(0)("State"), CultureInfo.InvariantCulture) <> "awaiting_approval" Then
                    transaction.Rollback()
                    Return False
                End If
                ' The state guard is repeated so the write only ever closes a request that is
                ' still waiting.
                VelratoStoreRepository.Exec(connection, transaction, "UPDATE sila_web.Request SET State='done',LastActor=@a,ProcessedUtc=SYSUTCDATETIME() WHERE RequestID=@id AND State='awaiting_approval'", "@a", actor, "@id", requestId)
                ' The kept code is written only where the ResultJson column exists, the same gate
                ' as for waiting results.
                VelratoStoreRepository.Exec(connection, transaction, "IF COL_LENGTH(N'sila_web.Request',N'ResultJson') IS NOT NULL EXEC sys.sp_executesql N'UPDATE sila_web.Request SET ResultCode=@r WHERE RequestID=@id',N'@r varchar(60),@id uniqueidentifier',@r=@r,@id=@id", "@r", BranchDocKeptCode, "@id", requestId)
                Dim detail As New JObject(New JProperty("by", DesktopOrigin), New JProperty("kind", kind), New JProperty("code", BranchDocKeptCode))
                ' Detail is named only inside sp_executesql, so the batch still compiles where the
                ' column is missing and the audit row is written without it.
                VelratoStoreRepository.Exec(connection, transaction, "IF COL_LENGTH(N'sila_web.Audit',N'Detail') IS NULL INSERT sila_web.Audit(Actor,Action,EntityID) VALUES(@u,@a,@e) ELSE EXEC sys.sp_executesql N'INSERT sila_web.Audit(Actor,Action,EntityID,Detail) VALUES(@u,@a,@e,@d)',N'@u bigint,@a nvarchar(60),@e nvarchar(100),@d nvarchar(max)',@u=@u,@a=@a,@e=@e,@d=@d", "@u", actor, "@a", "request_kept_company", "@e", requestId.ToString(), "@d", detail.ToString(Formatting.None))
                transaction.Commit()
                Return True
            End Using
        End Using
    End Function

End Class
