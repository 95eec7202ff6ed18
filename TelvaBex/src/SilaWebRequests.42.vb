' Handles desktop and branch requests against a caller-supplied SqlConnection and SqlTransaction,
' returning an Outcome that describes the result instead of committing anything itself.
' BatchApproveCard replays a stored card edit with Force set. DesktopPartyCreate reuses or creates
' a party and resolves its sub-ledger account. DesktopBranchDoc passes through to
' DesktopBranchDocRun, which validates the envelope, sends families other than F elsewhere, and
' for F invoices locks the rows, compares prints and checks period locks, kind, branch mode and
' rights before editing or deleting under a savepoint. Any check that cannot pass becomes an
' "awaiting_approval" Outcome built by BranchDocWaiting, and BranchDocResultJson writes its JSON.
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

#Region "Branch documents"




    ''' <summary>
    ''' Reruns the stored edit on the row's Payload with Force on, so checks are bypassed. When the
    ''' row's earlier ResultJson recorded pending names, only those names are applied. The item or
    ''' account path is chosen from the row's Kind.
    ''' </summary>
    Private Shared Function BatchApproveCard(c As SqlConnection, tx As SqlTransaction, row As DataRow,
                                             user As WebUser, connectionString As String) As Outcome

        ' Only desktop rows are accepted, and this is checked before the payload is parsed at all.
        If Not IsDesktopRow(row) Then Throw New SilaWebRejection("WEB_APPROVE_IN_DESKTOP", "kind")
        Dim body = Parse(Convert.ToString(row("Payload"), CultureInfo.InvariantCulture))
        Dim run As New CardRun With {.Force = True}

        ' ResultJson is optional; when the column is absent or the value is DBNull, run.Only keeps
        ' its default.
        If row.Table.Columns.Contains("ResultJson") AndAlso Not IsDBNull(row("ResultJson")) Then
            Try
                Dim card = TryCast(TryCast(JObject.Parse(
                    Convert.ToString(row("ResultJson"), CultureInfo.InvariantCulture))("card"), JObject)?("pending"), JArray)
                ' For example, card.pending = ["a","b"] gives Only = {"a","b"}, matched
                ' case-sensitively. When card or pending is missing or is not an array, Only is
                ' left unchanged.
                If card IsNot Nothing Then run.Only = New HashSet(Of String)(card.Select(Function(p) CType(p, String)), StringComparer.Ordinal)
            Catch Ex As Newtonsoft.Json.JsonException
                ' A malformed ResultJson clears the restriction set instead of failing the
                ' approval.
                run.Only = Nothing
            End Try
        End If

        If Convert.ToString(row("Kind"), CultureInfo.InvariantCulture) = CardItemKind Then
            ' The category reference in the body is adjusted before ApplyItemEdit reads it, so
            ' these two calls must stay in this order.
            DesktopItemEditCategoryRef(c, tx, row, body)
            ApplyItemEdit(c, tx, user, body, run, connectionString)
        Else
            ApplyAccountEdit(c, tx, user, body, run)
        End If

        ' The edits record problems in run.Reasons instead of throwing. Only the first one is
        ' rethrown here, which makes the caller's transaction fail as a whole.
        If run.Reasons.Count > 0 Then Throw run.Reasons(0)
        Return New Outcome With {.SheetID = 0, .DocumentID = run.CardId, .DocumentNo = run.Number,
                                 .Posted = True, .NoSideEffects = True}
    End Function

    ''' <summary>
    ''' Links a party to the control account given by control_id. The party is either an existing
    ''' one (party_id) or a new record (party). The code "existing" or "created" depends on whether
    ''' a current link already existed before this request.
    ''' </summary>
    Private Shared Function DesktopPartyCreate(c As SqlConnection, tx As SqlTransaction, request As DataRow,
                                               user As WebUser, body As JObject) As Outcome
        Allow(body, "",
              "version", "client_time", "party_id", "party", "control_id", "offline")
        ' Every request must carry an offline capture. It is stamped on the request row before the
        ' duplicate lookup.
        Dim offline = OfflineOf(body) : If offline Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        StampOffline(c, tx, request, offline)
        Dim earlier = OfflineDuplicate(c, tx, request, offline, "party", 0)
        ' A replay of an already handled offline capture returns the earlier Outcome and does no
        ' new work.
        If earlier IsNot Nothing Then Return earlier

        ' The control id is required, and a zero or negative value is rejected even when it
        ' parses.
        Dim controlId = Id(body, "control_id", "control_id", True)
        If controlId <= 0 Then Throw New SilaWebRejection("WEB_ID_REQUIRED", "control_id")
        Dim partyId As Long = Id(body, "party_id", "party_id", False), partyObject As JObject = TryCast(body("party"), JObject)
        '  One source only: an existing party by id, or the complete new record.
        If (partyId > 0) = (partyObject IsNot Nothing) Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "party_id")
        If partyObject IsNot Nothing Then
            Allow(partyObject, "party.", "name", "email", "tax_number", "phone", "note")
            ' A new party needs the party permission, the TblParty table, and exactly one group-0
            ' settings row with UseSubLedger on. HOLDLOCK keeps that setting from changing while
            ' the transaction runs.
            Demand(user, "accountcards.party.access", "party")
            If Not ObjectExists(c, tx, "dbo.TblParty") Then Throw New SilaWebRejection("WEB_SUBLEDGER_UNAVAILABLE", "party")
            If CountOf(c, tx, "SELECT COUNT(*) FROM dbo.TblProgSetting WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0 AND ISNULL(UseSubLedger,0)=1") <> 1 Then _
                Throw New SilaWebRejection("WEB_SUBLEDGER_DISABLED", "party")
            Dim party As New SilaPartyRecord With {
                .PartyName = Text(partyObject, "name", 200, "party.name"),
                .Email = Text(partyObject, "email", 200, "party.email"),
                .TaxNo = Text(partyObject, "tax_number", 50, "party.tax_number"),
                .Phone2 = Text(partyObject, "phone", 40, "party.phone"),
                .Note = Text(partyObject, "note", 3000, "party.note")}
            ' Text is capped at 200 characters, but a name that is only whitespace is still
            ' rejected here.
            If party.PartyName.Trim = "" Then Throw New SilaWebRejection("WEB_NAME_REQUIRED", "party.name")
            ' The predicate passed here always returns True.
            partyId = SilaPartyService.CreateGeneralCardWithin(c, tx, party, user.UserNo,
                                                              Function(ignored) True)
        End If

        ' The link count is taken before SubLedgerAccount runs, so it reflects the state before
        ' this request. If TblPartyLink does not exist, the count is 0 and the result is
        ' "created".
        Dim relationCount = CountOf(c, tx,
            "IF OBJECT_ID(N'dbo.TblPartyLink',N'U') IS NULL SELECT 0 ELSE SELECT COUNT(*) FROM dbo.TblPartyLink l JOIN dbo.TblTree t ON t.TreeID=l.TreeID AND ISNULL(t.Del,0)<>1 WHERE l.PartyID=@p AND l.ControlTreeID=@c AND l.IsCurrent=1 AND l.Del=0",
            "@p", partyId, "@c", controlId)
        Dim fields As New JObject(New JProperty("subledger_control_id", controlId),
                                  New JProperty("subledger_party_id", partyId))
        ' Finds or creates the sub-ledger account for the control and party pair given in fields.
        Dim accountId As Integer = SubLedgerAccount(c, tx, user, fields, "", True, True)
        ' Takes the newest non-deleted link between the resolved account and the party.
        Dim linkRaw = VelratoStoreRepository.Scalar(c, tx,
            "SELECT TOP(1) LinkID FROM dbo.TblPartyLink WHERE TreeID=@t AND PartyID=@p AND Del=0 ORDER BY LinkID DESC",
            "@t", accountId, "@p", partyId)
        ' When no link row exists, the link id is reported as 0.
        Dim linkId As Long = If(linkRaw Is Nothing OrElse IsDBNull(linkRaw), 0, Convert.ToInt64(linkRaw, CultureInfo.InvariantCulture))
        Dim info = VelratoStoreRepository.Table(c, tx,
            "SELECT CONVERT(nvarchar(100),t.TreeNum) TreeNum,ISNULL(p.PartyName,N'') PartyName FROM dbo.TblTree t CROSS JOIN dbo.TblParty p WHERE t.TreeID=@t AND p.PartyID=@p",
            "@t", accountId, "@p", partyId)
        ' The CROSS JOIN returns one row only when both the account and the party exist. Otherwise
        ' the number and the name are both empty strings.
        Dim number As String = If(info.Rows.Count = 1, Convert.ToString(info.Rows(0)("TreeNum"), CultureInfo.InvariantCulture).Trim(), "")
        Dim partyName As String = If(info.Rows.Count = 1, Convert.ToString(info.Rows(0)("PartyName"), CultureInfo.InvariantCulture).Trim(), "")
        Dim code As String = If(relationCount > 0, "existing", "created")
        Dim reply = OfflineJson(offline)
        reply.Add("review", New JArray())
        reply.Add("ids", New JObject(
            New JProperty("party_id", partyId),
            New JProperty("link_id", linkId),
            New JProperty("account_id", CLng(accountId)),
            New JProperty("control_id", CLng(controlId))))
        ' For example, number "1201" and name "X" give "[ 1201 - X ]", which is used in the
        ' history text.
        Dim displayName As String = "[ " & number & " - " & partyName & " ]"
        Return New Outcome With {
            .SheetID = 0,
            .DocumentID = partyId,
            .DocumentNo = number,
            .Posted = True,
            .ResultCode = code,
            .ResultJson = reply.ToString(Newtonsoft.Json.Formatting.None),
            .HistoryText = If(code = "created", "إضافة حساب تحليلي", "طلب حساب تحليلي موجود"),
            .HistoryWasf = If(code = "created", "إضافة الحساب التحليلي " & displayName & " من الفرع",
                                                "الحساب التحليلي " & displayName & " موجود مسبقًا؛ لم يُنشأ من الفرع")
        }
    End Function

    ''' <summary>
    ''' Entry point for branch documents. It never uses force, so print mismatches always lead to
    ''' waiting.
    ''' </summary>
    Private Shared Function DesktopBranchDoc(c As SqlConnection, tx As SqlTransaction, row As DataRow,
                                             user As WebUser, body As JObject,
                                             connectionString As String) As Outcome

        If Not IsDesktopRow(row) Then Throw New SilaWebRejection("WEB_KIND_NOT_AVAILABLE", "kind")
        Return DesktopBranchDocRun(c, tx, row, user, body, False, connectionString)
    End Function

    ''' <summary>
    ''' Edits or deletes a branch document. Every condition that cannot be met returns a waiting
    ''' Outcome instead of throwing. The exceptions are envelope errors and the two codes rethrown
    ''' from the catch below.
    ''' </summary>
    Private Shared Function DesktopBranchDocRun(c As SqlConnection, tx As SqlTransaction,
                                                row As DataRow, user As WebUser, body As JObject,
                                                force As Boolean, Optional connectionString As String = Nothing) As Outcome

        Allow(body, "", BranchDocFields)
        Dim offline = OfflineOf(body) : If offline Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        ' The delete case is chosen by an exact, case-sensitive match of the row's Kind against
        ' BranchDocDeleteKind.
        Dim deleting As Boolean = String.Equals(Convert.ToString(row("Kind"), CultureInfo.InvariantCulture), BranchDocDeleteKind, StringComparison.Ordinal)
        Dim family As String = Text(body, "family", 1, "family")
        Dim before As String = Text(body, "before_print", 64, "before_print")
        ' before_print must be exactly 64 lowercase hex characters. Uppercase input is rejected.
        If Not System.Text.RegularExpressions.Regex.IsMatch(before, "^[0-9a-f]{64}$") Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "before_print")
        Dim companyKey As Long = If(Present(body, "company_key"), Id(body, "company_key", "company_key", False), 0L)
        Dim origin As String = If(Present(body, "origin_ref"), Text(body, "origin_ref", 40, "origin_ref"), "")
        Dim book As Integer = Id(body, "book", "book", True)
        Dim number As String = If(Present(body, "number"), Text(body, "number", 60, "number"), "")
        If family <> "F" AndAlso family <> "E" AndAlso family <> "Q" AndAlso family <> "T" Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "family")
        ' An edit needs a JSON object under "body". A delete does not need one.
        If Not deleting Then If body("body") Is Nothing OrElse TypeOf body("body") IsNot JObject Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "body")
        Dim facts As New BranchDocFacts With {.Family = family(0), .Before = before, .Deleting = deleting,
                                              .Book = book, .Number = number, .OriginRef = origin,
                                              .CompanyKey = companyKey, .ConnectionString = connectionString}

        ' For families E, Q and T, BranchDocMoreFamily is tried first. If it returns Nothing, the
        ' request falls back to BranchDocOther.
        If family <> "F" Then
            Dim more As Outcome = BranchDocMoreFamily(c, tx, row, user, body, offline, facts, force)
            If more IsNot Nothing Then
                Return more
            End If
            Return BranchDocOther(c, tx, row, user, body, force, facts, offline)
        End If

        ' The invoice posting lock is taken before the header is read, so concurrent postings
        ' cannot change it between the check and the write.
        SilaInventoryAtomicOperations.AcquireInvoicePostingLock(c, tx)


        Dim key As Long = BranchDocTargetKey(c, tx, row, facts)
        ' UPDLOCK with HOLDLOCK keeps the header row locked until the transaction ends. Key 0
        ' skips the query, and that is treated as a missing document.
        Dim header As DataTable = If(key > 0, VelratoStoreRepository.Table(c, tx,
            "SELECT f.*,s.DocumentType AS FormType FROM dbo.TblFatora f WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE f.IDNumber=@k", "@k", key), Nothing)
        If header Is Nothing OrElse header.Rows.Count <> 1 OrElse NumberOf(header.Rows(0), "Del") <> 0D Then
            ' Deleting a missing or already deleted invoice counts as done. DocumentID is clamped
            ' to between 1 and Integer.MaxValue: key 0 gives 1, and a key larger than
            ' Integer.MaxValue gives Integer.MaxValue.
            If deleting Then Return New Outcome With {.State = "done", .Posted = True, .NoSideEffects = True, .SheetID = book, .DocumentID = CInt(Math.Max(1L, Math.Min(Integer.MaxValue, key))), .ResultCode = BranchDocDeleteKind, .ResultJson = BranchDocResultJson(offline, facts, "already_gone", "", Nothing)}
            Return BranchDocWaiting(row, offline, facts, BranchDocGoneCode, "document_id", "", 0, book, CInt(Math.Max(1L, Math.Min(Integer.MaxValue, key))))
        End If
        facts.Key = key
        Dim documentType As Integer = CInt(NumberOf(header.Rows(0), "DocumentType"))
        Dim fatoraID As Integer = CInt(NumberOf(header.Rows(0), "FatoraID"))
        ' The result is discarded. The query runs only to lock the invoice lines for the rest of
        ' the transaction.
        VelratoStoreRepository.Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@d AND DocumentType=@s", "@d", fatoraID, "@s", documentType)
        For Each table In New String() {"TblFatoraExpense", "TblFatoraNisba", "TblSerialNumber"}
            ' sp_executesql is used so that the statement compiles only when the table exists.
            ' Absent tables are skipped without error.
            VelratoStoreRepository.Exec(c, tx,
                "IF OBJECT_ID(N'dbo." & table & "',N'U') IS NOT NULL EXEC sys.sp_executesql N'SELECT COUNT(*) FROM dbo." & table & " WITH(UPDLOCK,HOLDLOCK) WHERE FatoraID=@d AND DocumentType=@s',N'@d bigint,@s bigint',@d=@d,@s=@s",
                "@d", fatoraID, "@s", documentType)
        Next
        ' Computes the current print of the invoice. Unless force is set, it must equal
        ' before_print for the change to go ahead.
        Dim now As String = SilaBranchDocPrint.Compute(c, tx, "F"c, key, origin = "")
        If Not force AndAlso Not String.Equals(now, before, StringComparison.Ordinal) Then _
        Return BranchDocWaiting(row, offline, facts, BranchDocChangedCode, "document_id", now, documentType, documentType, fatoraID)
        Dim documentDate As Date? = If(IsDBNull(header.Rows(0)("DocumentDate")), New Date?(), CType(Convert.ToDateTime(header.Rows(0)("DocumentDate"), CultureInfo.InvariantCulture).Date, Date?))
        Dim localDate As Date? = If(row.Table.Columns.Contains("LocalDate") AndAlso Not IsDBNull(row("LocalDate")), CType(Convert.ToDateTime(row("LocalDate"), CultureInfo.InvariantCulture).Date, Date?), New Date?())
        ' A locked period on the stored document date blocks the request. For edits, a locked
        ' period on the row's LocalDate also blocks it.
        If (documentDate.HasValue AndAlso DesktopPeriodLocked(c, tx, documentDate.Value)) _
            OrElse (Not deleting AndAlso localDate.HasValue AndAlso DesktopPeriodLocked(c, tx, localDate.Value)) Then Return BranchDocWaiting(row, offline, facts, DesktopPeriodLockedCode, "document_date", now, documentType, documentType, fatoraID)
        Dim formType As Integer = CInt(NumberOf(header.Rows(0), "FormType"))
        ' Form types not listed in BranchDocOpenedKinds wait. The exception is deleting form type
        ' 14.
        If Array.IndexOf(BranchDocOpenedKinds, formType) < 0 AndAlso
           Not (formType = 14 AndAlso deleting) Then Return BranchDocWaiting(row, offline, facts, BranchDocLaterCode, "kind", now, documentType, documentType, fatoraID)
        Dim reason As String = ""
        If Not SilaBranchMode.ChangeAllowed(c, tx, "F"c, key, reason, If(deleting, "D"c, "E"c)) Then _
        Return BranchDocWaiting(row, offline, facts, BranchDocLaterCode, "document_id", now, documentType, documentType, fatoraID)
        ' Invoices with HasMarbleDetails = 1 wait, except deletions of form types 1 and 3.
        If NumberOf(header.Rows(0), "HasMarbleDetails") = 1D AndAlso Not (deleting AndAlso (formType = 1 OrElse formType = 3)) Then Return BranchDocWaiting(row, offline, facts, BranchDocLaterCode, "kind", now, documentType, documentType, fatoraID)
        Dim waiting As Boolean = NumberOf(header.Rows(0), "DocumentWait") = 1D
        ' When approve is absent, it defaults to true. It is never true for a delete.
        Dim approve As Boolean = Not deleting AndAlso (Not Present(body, "approve") OrElse OptionalBool(body, "approve", "approve"))
        Dim keys As New List(Of String)
        ' For example, editing a non-waiting form 2 invoice without "approve" needs the cancel,
        ' EditDraft and approve rights. A delete needs the delete right, plus cancel when the
        ' invoice is not waiting and the form type is 1, 2, 3 or 14.
        If deleting Then
            If Not waiting Then If formType = 1 OrElse formType = 2 OrElse formType = 3 OrElse formType = 14 Then keys.Add(SilaPermissionCatalog.DocumentPermissionKey(formType, "cancel"))
            keys.Add(SilaPermissionCatalog.DocumentPermissionKey(formType, "delete"))
        Else
            If Not waiting Then keys.Add(SilaPermissionCatalog.DocumentPermissionKey(formType, "cancel"))
            keys.Add(SilaPermissionCatalog.DocumentPermissionKey(formType, "EditDraft"))
            If approve Then keys.Add(SilaPermissionCatalog.DocumentPermissionKey(formType, "approve"))
        End If
        For Each keyName In keys
            ' An empty permission key means no right exists for this form type, and it is reported
            ' on the field "kind".
            If keyName = "" OrElse Not user.Can(keyName) Then _
                Return BranchDocWaiting(row, offline, facts, DesktopKindRightCode, If(keyName = "", "kind", keyName), now, documentType, documentType, fatoraID)
        Next
        ' Without the line-removal right, a body that drops existing lines on a non-waiting
        ' invoice waits instead of failing.
        If Not deleting AndAlso Not waiting AndAlso Not user.Can("sales.removeline.access") Then
            Try
                DemandLinesKept(c, tx, user, New DocTarget With {.SheetID = documentType, .DocumentID = fatoraID,
                                .Kind = formType, .Waiting = False}, CType(body("body"), JObject))
            Catch ex As SilaWebRejection When ex.Code = "WEB_REMOVE_LINE_NOT_ALLOWED"
                Return BranchDocWaiting(row, offline, facts, DesktopKindRightCode, "sales.removeline.access", now, documentType, documentType, fatoraID)
            End Try
        End If
        Dim target As New DocTarget With {.SheetID = documentType, .DocumentID = fatoraID, .Kind = formType,
                                          .Header = header.Rows(0), .SheetRow = Sheet(c, tx, user, documentType, formType),
                                          .QaidID = CLng(NumberOf(header.Rows(0), "QaidID")), .SaveUser = CLng(NumberOf(header.Rows(0), "SaveUser")),
                                          .ShiftID = CLng(NumberOf(header.Rows(0), "ShiftID")), .Waiting = waiting,
                                          .DocumentNo = Convert.ToString(header.Rows(0)("DocumentNo"), CultureInfo.InvariantCulture)}
        ' The savepoint lets a failed edit or delete roll back only its own writes. The locks and
        ' stamps taken earlier stay in place.
        tx.Save(BranchDocSavePoint)
        Try
            DemandInvoiceMutable(c, tx, target, True)
            If deleting Then
                BranchDocDeleteInvoice(c, tx, user, target, facts.ConnectionString)
            Else
                Dim reasons = BranchDocEditInvoice(c, tx, row, user, CType(body("body"), JObject), offline, target, approve, force, localDate)
                ' Edit problems come back as a list. All of them go into the review, and the first
                ' one supplies the code and the field.
                If reasons.Count > 0 Then tx.Rollback(BranchDocSavePoint) : Return BranchDocWaiting(row, offline, facts, reasons(0).Code, reasons(0).Field, now, documentType, documentType, fatoraID, reasons)
            End If
            ' The print after the change is returned so the branch can compare against it next
            ' time.
            Dim after As String = SilaBranchDocPrint.Compute(c, tx, "F"c, key, True)
            Dim result As New Outcome With {.SheetID = documentType, .DocumentID = fatoraID,
                .DocumentNo = target.DocumentNo, .QaidID = target.QaidID, .Posted = True, .NoSideEffects = True,
                .ResultCode = If(deleting, BranchDocDeleteKind, BranchDocEditKind),
                .ResultJson = BranchDocResultJson(offline, facts, If(deleting, "deleted", "edited"), after, Nothing)}
            result.HistoryText = If(deleting, "حذف فاتورة من الفرع", "تعديل فاتورة من الفرع")
            result.HistoryWasf = result.HistoryText & " " & ChrW(1585) & ChrW(1602) & ChrW(1605) & " [ " & result.DocumentNo & " ]"
            WriteUserHistory(c, tx, user.UserNo, result, If(deleting, "invoice.delete", "invoice.update"))
            Return result
        Catch ex As SilaWebRejection When ex.Code <> OfflineDependencyCode AndAlso ex.Code <> FinancialTxnBusyCode
            tx.Rollback(BranchDocSavePoint) : Return BranchDocWaiting(row, offline, facts, ex.Code, ex.Field, now, documentType, documentType, fatoraID)
        Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is DBConcurrencyException OrElse TypeOf ex Is UnauthorizedAccessException
            ' Only these three exception types are converted. BranchDocFailureCode maps the
            ' exception to a code, and any other exception propagates.
            tx.Rollback(BranchDocSavePoint) : Dim code As String = BranchDocFailureCode(ex, "SilaWebRequests.BranchDocs.Invoice")
            Return BranchDocWaiting(row, offline, facts, code, "document_id", now, documentType, documentType, fatoraID)
        End Try
    End Function

    ''' <summary>
    ''' Receipt types 8, 9, 12, 19 and 20 use receipt rights, 21 has a fixed work-order key, 11 and
    ''' 25 use the Q and T branch keys, and all other types use document rights.
    ''' </summary>
    Friend Shared Function BranchDocApproveKey(documentType As Integer) As String
        Select Case documentType
            Case 8, 9, 19, 20, 12 : Return SilaPermissionCatalog.ReceiptPermissionKey(documentType, "approve")
            Case 21 : Return "workorders.order.approve"
            Case 11 : Return BranchDocKey("Q"c, documentType, "approve")
            Case 25 : Return BranchDocKey("T"c, documentType, "approve")
            Case Else : Return SilaPermissionCatalog.DocumentPermissionKey(documentType, "approve")
        End Select
    End Function

    ''' <summary>
    ''' A company_key greater than zero is used directly. Otherwise origin_ref is looked up among
    ''' this device's completed or waiting desktop requests that are not desktop.* or branch.doc.*
    ''' kinds, taking the newest by ProcessedUtc. That request's document then gives the lowest
    ''' matching IDNumber. Any miss returns 0.
    ''' </summary>
    Private Shared Function BranchDocTargetKey(c As SqlConnection, tx As SqlTransaction,
                                               row As DataRow, facts As BranchDocFacts) As Long
        If facts.CompanyKey > 0 Then Return facts.CompanyKey
        If facts.OriginRef = "" Then Return 0
        Dim origin As DataTable = VelratoStoreRepository.Table(c, tx,
            "SELECT TOP(1) ISNULL(SheetID,0) SheetID,ISNULL(DocumentID,0) DocumentID FROM sila_web.Request WHERE Origin='desktop' AND OfflineDevice=@d AND OfflineRef=@r AND State IN('done','awaiting_approval') AND ISNULL(DocumentID,0)>0 AND Kind NOT LIKE 'desktop.%' AND Kind NOT LIKE 'branch.doc.%' ORDER BY ProcessedUtc DESC",
            "@d", Convert.ToString(row("OfflineDevice"), CultureInfo.InvariantCulture), "@r", facts.OriginRef)
        If origin.Rows.Count = 0 Then Return 0
        Dim raw = VelratoStoreRepository.Scalar(c, tx,
            "SELECT TOP(1) IDNumber FROM dbo.TblFatora WHERE FatoraID=@d AND DocumentType=@s ORDER BY IDNumber",
            "@d", origin.Rows(0)("DocumentID"), "@s", origin.Rows(0)("SheetID"))
        Return If(raw Is Nothing OrElse IsDBNull(raw), 0, Convert.ToInt64(raw, CultureInfo.InvariantCulture))
    End Function

    Private Shared Function BranchDocWaiting(row As DataRow, offline As OfflineCapture,
                                              facts As BranchDocFacts, code As String, field As String,
                                              companyPrint As String, sheetId As Integer,
                                              book As Integer, documentId As Integer,
                                              Optional reasons As List(Of SilaWebRejection) = Nothing) As Outcome
        ' When no reason list is passed, the single code and field become the review.
        Dim review As List(Of SilaWebRejection) = If(reasons, New List(Of SilaWebRejection) From {
            New SilaWebRejection(code, field)})
        ' When sheetId is 0 or less, the book is used as the SheetID.
        Return New Outcome With {.State = "awaiting_approval", .Posted = False, .NoSideEffects = True,
                                 .SheetID = If(sheetId > 0, sheetId, book), .DocumentID = documentId, .DocumentNo = If(facts.Number, ""),
                                 .ResultCode = code, .ResultJson = BranchDocResultJson(offline, facts, "waiting", companyPrint, review)}
    End Function

    ''' <summary>
    ''' Adds a branch_doc object and a review array to the offline reply JSON. Key is 0 until
    ''' DesktopBranchDocRun sets it, and a null number or print is written as an empty string.
    ''' </summary>
    Private Shared Function BranchDocResultJson(offline As OfflineCapture, facts As BranchDocFacts,
                                                state As String, companyPrint As String,
                                                reasons As List(Of SilaWebRejection)) As String
        Dim result = OfflineJson(offline)
        Dim branchDoc As New JObject(New JProperty("family", facts.Family.ToString()),
            New JProperty("state", state), New JProperty("deleting", facts.Deleting),
            New JProperty("key", facts.Key), New JProperty("book", facts.Book),
            New JProperty("number", If(facts.Number, "")), New JProperty("before_print", facts.Before),
            New JProperty("company_print", If(companyPrint, "")))
        result.Add("branch_doc", branchDoc)
        Dim review As New JArray()
        If reasons IsNot Nothing Then
            For Each reason In reasons
                review.Add(New JObject(New JProperty("code", reason.Code), New JProperty("field", reason.Field)))
            Next
        End If
        result.Add("review", review)
        Return result.ToString(Newtonsoft.Json.Formatting.None)
    End Function


#End Region


End Class
