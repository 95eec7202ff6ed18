' Builds outbox messages for four jobs: work-order deletes, order-state transitions, order-price
' changes, and journals owned by payroll runs or asset movements. Work-order snapshots go into
' TblVelratoBranchCardBefore under family "W" in three stages: "sent" and "sentseq" are written
' together, and "held" is replaced from "sent" only when a later call brings a matching sequence.
' Order-state and order-price rows only go out once the family "F" outbox row for the same key is
' in state 1 or 5 and has a Ref. Otherwise they throw NotReadyException or are parked through
' Stay. Several steps bump ChangeNo on outbox rows so that a later pass picks the key up again.
Imports System.Globalization
Imports System.Text
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaBranchOutbox

    Partial Private NotInheritable Class Builder

        ''' <summary>
        ''' Returns False, leaving the row to the caller, when no seed-touch row exists or its
        ''' Action is not "D". When the seed table is missing, the typed TOP(0) branch gives an
        ''' empty result, which takes the same False path. Every other path returns True, whether
        ''' the row was parked or sealed.
        ''' </summary>
        Private Function SealWorkOrderDelete(ByVal row As Row, ByVal card As DataRow) As Boolean
            Dim seed As DataTable = Table("IF OBJECT_ID(N'dbo.TblVelratoBranchSeedTouch', N'U') IS NULL " &
                "SELECT TOP(0) CAST('' AS char(1)) Action, CAST('' AS char(64)) BeforePrint, CAST(0 AS bigint) UserNo " &
                "ELSE SELECT Action, BeforePrint, ISNULL(UserNo, -1) UserNo FROM dbo.TblVelratoBranchSeedTouch " &
                "WHERE Family = @f AND HeaderKey = @k",
                "@f", "W", "@k", row.KeyId)
            If seed.Rows.Count = 0 OrElse Convert.ToString(seed.Rows(0)("Action"), Inv).Trim() <> "D" Then
                Return False
            End If

            ' Any BeforePrint whose trimmed length is not exactly 64 parks the row with ReasonKind
            ' instead of sealing it.
            Dim beforePrint As String = Convert.ToString(seed.Rows(0)("BeforePrint"), Inv).Trim().ToLowerInvariant()
            If beforePrint.Length <> 64 Then
                Stay(row, ReasonKind)
                Return True
            End If
            If CompanyRefusesKind(WorkOrderDeleteKind, CompanyVersion) Then
                Stay(row, ReasonCompanyOlder)
                Return True
            End If

            Dim documentNo As String = VelratoBranchOutboxReader.Txt(card("DocumentNo"), 60)
            ' ISNULL turns a missing UserNo into -1. That value, or any stored negative, makes the
            ' code fall back to the card's SaveUser.
            Dim saveUser As Long = Convert.ToInt64(seed.Rows(0)("UserNo"), Inv)
            If saveUser < 0 Then
                saveUser = VelratoBranchOutboxReader.Lng(card("SaveUser"))
            End If
            ' Clamps the user into 0..Integer.MaxValue. For example, -5 becomes 0 and 3000000000
            ' becomes 2147483647.
            Dim user As Integer = CInt(Math.Max(0L, Math.Min(CLng(Integer.MaxValue), saveUser)))
            Dim date_ As String = Date.Today.ToString("yyyy-MM-dd", Inv)

            Dim cardId As Long = row.KeyId
            ' The closure captures the document, card and BeforePrint values. The first two string
            ' arguments and the time are supplied by whoever calls it.
            Dim makeBody As Func(Of String, String, Date, String) =
                Function(deviceCode As String, sequence As String, at As Date) WorkOrderDeleteBody(documentNo, cardId, beforePrint, deviceCode, sequence, at)
            ' Ref "0-00", device "00" and FixedStamp are fixed, so this hash depends only on
            ' document and card and stays the same across runs and devices.
            Dim bodyHash As String = VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(Encoding.UTF8.GetBytes(makeBody("0-00", "00", FixedStamp))))
            ' SealEdit receives the builder together with the stable hash, the clamped user and
            ' today's local date, formatted yyyy-MM-dd.
            SealEdit(row, WorkOrderDeleteKind, makeBody, user, date_, bodyHash)
            Return True
        End Function

        ''' <summary>
        ''' Copies each carried field that exists as a column on the card, then reads the tree
        ''' lines. TreeID and FatoraID can be swapped for "ref:" text. An ItemID above _itemMark
        ''' aborts the whole read.
        ''' </summary>
        Private Function ReadWorkOrderState(ByVal card As DataRow) As WorkOrderState
            Dim state As New WorkOrderState()

            For Each field In VelratoWorkOrderCardService.CarriedFields
                If card.Table.Columns.Contains(field.Column) Then
                    Dim text As String = VelratoWorkOrderCardService.FieldText(field.Type, card(field.Column))
                    Select Case field.Column
                        Case "TreeID"
                            text = CardText("A", VelratoBranchOutboxReader.Lng(card(field.Column)), text)
                        Case "ItemID"
                            ' A negative _itemMark turns this check off. With a mark of 100, an
                            ' ItemID of 101 throws CardStaysException with ReasonNewCard.
                            If _itemMark >= 0 AndAlso VelratoBranchOutboxReader.Lng(card(field.Column)) > _itemMark Then
                                Throw New CardStaysException(ReasonNewCard)
                            End If
                        Case "FatoraID"
                            Dim invoiceId As Long = VelratoBranchOutboxReader.Lng(card(field.Column))
                            Dim invoiceType As Long = If(card.Table.Columns.Contains("FatoraType"),
                                VelratoBranchOutboxReader.Lng(card("FatoraType")), 0L)
                            ' The ref form is used only when both the invoice id and the type are
                            ' positive and InvoiceRef returns non-empty text. Otherwise the plain
                            ' field text is kept. A missing FatoraType column counts as type 0.
                            If invoiceId > 0 AndAlso invoiceType > 0 Then
                                Dim refText As String = InvoiceRef(invoiceType, invoiceId)
                                If refText.Length > 0 Then
                                    text = "ref:" & refText
                                End If
                            End If
                    End Select
                    state.Fields(field.Column) = text
                End If
            Next

            ' Ordering by IDNumber keeps the line list in a stable order, so the same card always
            ' yields the same state.
            For Each line As DataRow In Table("SELECT AmalTreeID, AmalQema, AmalNote FROM dbo.TblGarmetraAmalAndTree " &
                                      "WHERE GarmetraAmalID = @k ORDER BY IDNumber",
                                  "@k", VelratoBranchOutboxReader.Lng(card("GarmetraAmalID"))).Rows
                Dim treeId As Long = VelratoBranchOutboxReader.Lng(line("AmalTreeID"))
                state.Lines.Add(VelratoWorkOrderCardService.LineText(CardText("A", treeId, VelratoWorkOrderCardService.FieldText("i"c, line("AmalTreeID"))),
                                                                  line("AmalQema"), line("AmalNote")))
            Next
            Return state
        End Function

        ''' <summary>
        ''' Returns the plain text when the id is zero or negative, or when CardRef returns nothing.
        ''' With id 0, for example, CardRef is not called at all.
        ''' </summary>
        Private Function CardText(ByVal family As String, ByVal cardId As Long, ByVal plain As String) As String
            If cardId <= 0 Then Return plain
            Dim refText As String = CardRef(family, cardId)
            Return If(refText.Length > 0, "ref:" & refText, plain)
        End Function

        ''' <summary>
        ''' A null ValueTxt becomes an empty string, and empty values count as absent. A non-empty
        ''' "held" JSON wins. Failing that, the "row" XML is used, paired with "lines" or an empty
        ''' string. If neither exists the result is Nothing.
        ''' </summary>
        Private Function HeldWorkOrderState(ByVal workOrderId As Long) As WorkOrderState
            Dim rows As DataTable = Table("SELECT Name, ValueTxt FROM dbo.TblVelratoBranchCardBefore WHERE Family = @f AND CardId = @k",
                                          "@f", "W", "@k", workOrderId)
            Dim names As New Dictionary(Of String, String)(StringComparer.Ordinal)
            For Each row As DataRow In rows.Rows
                names(CStr(row("Name"))) = If(IsDBNull(row("ValueTxt")), String.Empty, CStr(row("ValueTxt")))
            Next

            Dim json As String = Nothing
            If names.TryGetValue("held", json) AndAlso json.Length > 0 Then
                Return WorkOrderState.FromJson(json)
            End If

            Dim xml As String = Nothing
            If names.TryGetValue("row", xml) AndAlso xml.Length > 0 Then
                Dim lines As String = Nothing
                names.TryGetValue("lines", lines)
                Return WorkOrderState.FromXml(xml, If(lines, String.Empty))
            End If
            Return Nothing
        End Function

        Private Sub WriteSentWorkOrder(ByVal workOrderId As Long, ByVal seq As Long, ByVal state As WorkOrderState)
            ' Deleting and inserting in one batch replaces any earlier sent pair. The "held"
            ' snapshot is left untouched until PromoteSentWorkOrder runs.
            Run("DELETE FROM dbo.TblVelratoBranchCardBefore WHERE Family = @f AND CardId = @k AND Name IN (N'sent', N'sentseq'); " &
                "INSERT dbo.TblVelratoBranchCardBefore (Family, CardId, Name, ValueTxt) " &
                "VALUES (@f, @k, N'sent', @v), (@f, @k, N'sentseq', @s);",
                "@f", "W", "@k", workOrderId, "@v", state.ToJson(), "@s", seq.ToString(Inv))
        End Sub

        Private Sub PromoteSentWorkOrder(ByVal row As Row)
            ' Acts only when the stored sentseq text equals row.Seq, so a sentseq of "42" is
            ' promoted for Seq 42 and ignored for Seq 43. When it matches, "held" is replaced by
            ' the "sent" value and both sent rows are removed.
            Run("IF EXISTS (SELECT 1 FROM dbo.TblVelratoBranchCardBefore WHERE Family = @f AND CardId = @k AND Name = N'sentseq' AND ValueTxt = @s) " &
                "BEGIN " &
                "DELETE FROM dbo.TblVelratoBranchCardBefore WHERE Family = @f AND CardId = @k AND Name = N'held'; " &
                "INSERT dbo.TblVelratoBranchCardBefore (Family, CardId, Name, ValueTxt) " &
                "SELECT @f, @k, N'held', ValueTxt FROM dbo.TblVelratoBranchCardBefore WHERE Family = @f AND CardId = @k AND Name = N'sent'; " &
                "DELETE FROM dbo.TblVelratoBranchCardBefore WHERE Family = @f AND CardId = @k AND Name IN (N'sent', N'sentseq'); " &
                "END",
                "@f", "W", "@k", row.KeyId, "@s", row.Seq.ToString(Inv))
        End Sub

        Private Sub NoteOrderState(ByVal row As Row, ByVal h As Header)
            ' Only invoice rows (family "F") with header kind 17 or 18 are watched.
            If row.Family <> "F" OrElse (h.Kind <> 17 AndAlso h.Kind <> 18) Then Return

            ' The OrderState query sits inside sp_executesql so the batch still compiles when the
            ' column is absent. The compared value is the family "O" Hash, read as an int with 0
            ' as the fallback. For example, OrderState 2 against Hash "1" bumps ChangeNo. When no
            ' "O" row exists, one is inserted with Hash "0". A missing invoice leaves @st null,
            ' and nothing happens.
            Run("IF COL_LENGTH(N'dbo.TblFatora', N'OrderState') IS NOT NULL " &
                "EXEC sys.sp_executesql N'" &
                "DECLARE @st int = (SELECT ISNULL(OrderState, 0) FROM dbo.TblFatora WHERE IDNumber = @k); " &
                "IF @st IS NOT NULL AND @st <> ISNULL((SELECT TRY_CONVERT(int, RTRIM(ISNULL(Hash, N''0''))) " &
                "FROM dbo.TblVelratoBranchOutbox WHERE Family = N''O'' AND KeyId = @k), 0) " &
                "BEGIN " &
                " UPDATE dbo.TblVelratoBranchOutbox SET ChangeNo = ChangeNo + 1, LastUtc = SYSUTCDATETIME() " &
                "WHERE Family = N''O'' AND KeyId = @k; " &
                " IF @@ROWCOUNT = 0 INSERT dbo.TblVelratoBranchOutbox (Family, KeyId, ReadyUtc, Hash) " &
                "VALUES (N''O'', @k, SYSUTCDATETIME(), N''0''); " &
                "END', N'@k bigint', @k = @k",
                "@k", row.KeyId)
        End Sub

        Private Sub ProcessOrderState(ByVal row As Row)
            ' When the OrderState column is missing, the typed empty result falls into the
            ' goneForGood path below.
            Dim invoice As DataTable = Table("IF COL_LENGTH(N'dbo.TblFatora', N'OrderState') IS NULL " &
                "SELECT TOP(0) CAST(0 AS int) Del, CAST(0 AS int) Wait, CAST(0 AS int) St, CAST(0 AS bigint) UserNo " &
                "ELSE EXEC sys.sp_executesql N'SELECT ISNULL(Del, 0) Del, ISNULL(DocumentWait, 0) Wait, " &
                "ISNULL(OrderState, 0) St, ISNULL(SaveUser, 0) UserNo " &
                "FROM dbo.TblFatora WHERE IDNumber = @k', N'@k bigint', @k = @k",
                "@k", row.KeyId)
            Dim outbox As DataTable = Table("SELECT ISNULL(o.State, 255) State, ISNULL(o.Ref, '') Ref " &
                "FROM dbo.TblVelratoBranchOutbox o WHERE o.Family = 'F' AND o.KeyId = @k", "@k", row.KeyId)
            Dim sentState As Integer = 0
            ' row.Hash is read as the last order state that was sent. Unparsable text leaves it at
            ' 0.
            Integer.TryParse(row.Hash, NumberStyles.Integer, Inv, sentState)

            Dim goneForGood As Action =
                Sub()
                    Stay(row, ReasonOrderReady)
                End Sub
            ' A missing, deleted or still-waiting invoice parks the row with ReasonOrderReady.
            If invoice.Rows.Count = 0 OrElse VelratoBranchOutboxReader.Lng(invoice.Rows(0)("Del")) <> 0 OrElse
                    VelratoBranchOutboxReader.Lng(invoice.Rows(0)("Wait")) <> 0 Then
                goneForGood()
                Return
            End If

            Dim liveState As Integer = CInt(VelratoBranchOutboxReader.Lng(invoice.Rows(0)("St")))
            ' When the live state matches what was already sent, there is nothing new, and the row
            ' is parked the same way.
            If liveState = sentState Then
                goneForGood()
                Return
            End If

            ' An order-state message can only follow its invoice. The family "F" row must exist,
            ' must not be in state 3 (which parks the row), and must be in state 1 or 5 with a
            ' Ref.
            If outbox.Rows.Count = 0 Then
                Throw New NotReadyException()
            End If
            Dim state As Integer = Convert.ToInt32(outbox.Rows(0)("State"), Inv)
            If state = 3 Then
                Stay(row, ReasonKind)
                Return
            End If
            If (state <> 1 AndAlso state <> 5) OrElse CStr(outbox.Rows(0)("Ref")).Length = 0 Then
                Throw New NotReadyException()
            End If

            Dim transition As String
            Dim newOrderState As Integer
            ' Live state 1 is sent as "order.reopen" if 2 was sent before, and as "order.confirm"
            ' otherwise. For live state 2, a case where nothing was sent yet (0) is confirmed
            ' first. Any other live state is parked.
            Select Case liveState
                Case 1
                    transition = If(sentState = 2, "order.reopen", "order.confirm")
                    newOrderState = 1
                Case 2
                    If sentState = 0 Then
                        transition = "order.confirm"
                        newOrderState = 1
                    Else
                        transition = "order.close"
                        newOrderState = 2
                    End If
                Case Else
                    Stay(row, ReasonKind)
                    Return
            End Select

            If CompanyRefusesKind(transition, CompanyVersion) Then
                Stay(row, ReasonCompanyOlder)
                Return
            End If

            Dim orderRef As String = CStr(outbox.Rows(0)("Ref"))
            Dim makeBody As Func(Of String, String, Date, String) =
                Function(device As String, sequence As String, at As Date) OrderState(orderRef, device, sequence, at)
            Dim branch As Integer = CInt(Math.Max(0L, Math.Min(CLng(Integer.MaxValue), _contract.BranchID)))
            Dim deviceCode As String = _store.Device.DeviceCode
            ' SealedEntryRef(messageId) and the store's device code fill the first two makeBody
            ' arguments, in that order.
            Dim makeNew As Func(Of Long, Date, String) =
                Function(messageId As Long, at As Date) makeBody(SealedEntryRef(messageId), deviceCode, at)
            Dim user As Integer = CInt(Math.Max(0L, Math.Min(CLng(Integer.MaxValue), VelratoBranchOutboxReader.Lng(invoice.Rows(0)("UserNo")))))
            ' The generation passed is Gen + 1 when the row already has a Seq, and Gen unchanged
            ' otherwise.
            CaptureNew(row, transition, makeBody, makeNew, user, branch, Date.Now.ToString("yyyy-MM-dd", Inv),
                       newOrderState.ToString(Inv), If(row.Seq > 0, row.Gen + 1, row.Gen))

            ' Happens only when live state 2 was sent as a confirm. Bumping ChangeNo brings the
            ' row back, and because it then has a Seq, the next pass sends "order.close".
            If newOrderState <> liveState Then
                Run("UPDATE dbo.TblVelratoBranchOutbox SET ChangeNo = ChangeNo + 1, LastUtc = SYSUTCDATETIME() " &
                    "WHERE Family = @f AND KeyId = @k", "@f", row.Family, "@k", row.KeyId)
            End If
        End Sub

        Private Sub ProcessOrderPrice(ByVal row As Row)
            Dim sentFinal As Integer = 0
            ' row.Hash holds the price-blob number that was last sent. Unparsable text leaves it
            ' at 0.
            Integer.TryParse(row.Hash, NumberStyles.Integer, Inv, sentFinal)

            Dim blobs As New SortedDictionary(Of Integer, String)()
            For Each live As DataRow In Table("SELECT Name, ISNULL(ValueTxt, N'') V FROM dbo.TblVelratoBranchCardBefore " &
                                      "WHERE Family = @x AND CardId = @k AND Name LIKE N'p%'",
                                              "@x", "X", "@k", row.KeyId).Rows
                Dim n As Integer
                ' NumberStyles.None accepts digits only. So "p12" is key 12, while "p-1" and "px"
                ' are skipped. The SortedDictionary keeps the keys in ascending order.
                If Integer.TryParse(CStr(live("Name")).Substring(1), NumberStyles.None, Inv, n) Then
                    blobs(n) = CStr(live("V"))
                End If
            Next
            ' Picks the smallest blob number different from the one sent, or 0 if there is none.
            ' With keys {3, 5} and sentFinal 3, first is 5. A "p0" key also yields 0.
            Dim first As Integer = (From n In blobs.Keys Where n <> sentFinal).DefaultIfEmpty(0).Min()
            If first <= 0 Then
                ' With nothing to send, BuiltChangeNo is recorded. State becomes 2 only if no Seq
                ' has been assigned yet.
                Run("UPDATE dbo.TblVelratoBranchOutbox SET BuiltChangeNo = @c, State = CASE WHEN ISNULL(Seq, 0) > 0 THEN State ELSE " _
                    & 2.ToString(Inv) & " END WHERE Family = @f AND KeyId = @k", "@c", row.ChangeNo, "@f", row.Family, "@k", row.KeyId)
                _result.Unchanged += 1
                Return
            End If

            Dim orderRow As DataTable = Table("SELECT ISNULL(o.State, 255) State, ISNULL(o.Ref, '') Ref " &
                "FROM dbo.TblVelratoBranchOutbox o WHERE o.Family = 'F' AND o.KeyId = @k", "@k", row.KeyId)
            If orderRow.Rows.Count = 0 Then
                Throw New NotReadyException()
            End If
            Dim orderRowState As Integer = Convert.ToInt32(orderRow.Rows(0)("State"), Inv)
            ' A family "F" row in state 2, 3 or 4 parks the row. It must otherwise be in state 1
            ' or 5 with a Ref, or the pass is retried through NotReadyException.
            If orderRowState = 3 OrElse orderRowState = 4 OrElse orderRowState = 2 Then
                Stay(row, ReasonKind)
                Return
            End If
            If (orderRowState <> 1 AndAlso orderRowState <> 5) OrElse CStr(orderRow.Rows(0)("Ref")).Length = 0 Then
                Throw New NotReadyException()
            End If
            If CompanyRefusesKind(OrderPriceKind, CompanyVersion) Then
                Stay(row, ReasonCompanyOlder)
                Return
            End If

            Dim o As Newtonsoft.Json.Linq.JObject = ParseJson(blobs(first))
            Dim orderNo As String = CStr(orderRow.Rows(0)("Ref"))
            ' TryCast leaves lineArray as Nothing when "lines" is missing or is not an array.
            Dim lineArray As Newtonsoft.Json.Linq.JArray = TryCast(o("lines"), Newtonsoft.Json.Linq.JArray)
            Dim makeBody As Func(Of String, String, Date, String) =
                Function(device As String, sequence As String, at As Date) OrderPriceChanges(orderNo, lineArray, device, sequence, at)
            Dim branch As Integer = CInt(Math.Max(0L, Math.Min(CLng(Integer.MaxValue), _contract.BranchID)))
            Dim deviceCode As String = _store.Device.DeviceCode
            Dim makeNew As Func(Of Long, Date, String) =
                Function(messageId As Long, at As Date) makeBody(SealedEntryRef(messageId), deviceCode, at)
            Dim userToken As Newtonsoft.Json.Linq.JToken = o("user")
            ' A missing "user" becomes 0 and is then clamped into the Integer range. A missing
            ' "date" falls back to today's local date.
            Dim user As Integer = CInt(Math.Max(0L, Math.Min(CLng(Integer.MaxValue), If(userToken Is Nothing, 0L, userToken.Value(Of Long)()))))
            Dim dateToken As Newtonsoft.Json.Linq.JToken = o("date")
            Dim beenAt As String = If(dateToken Is Nothing, Date.Now.ToString("yyyy-MM-dd", Inv), CStr(dateToken))
            CaptureNew(row, OrderPriceKind, makeBody, makeNew, user, branch, beenAt, first.ToString(Inv),
                       If(row.Seq > 0, row.Gen + 1, row.Gen))

            ' While any blob number below first remains, ChangeNo is bumped so a later pass looks
            ' at this key again.
            If blobs.Keys.Any(Function(n As Integer) n < first) Then
                Run("UPDATE dbo.TblVelratoBranchOutbox SET ChangeNo = ChangeNo + 1, LastUtc = SYSUTCDATETIME() " &
                    "WHERE Family = @f AND KeyId = @k", "@f", row.Family, "@k", row.KeyId)
            End If
        End Sub

        ''' <summary>
        ''' Keeps the already-sent body instead of rebuilding it. This applies only to an "F" row
        ''' with a positive Seq, State 1, a changed hash and no VoidSeq, whose sequence has no
        ''' "failed" note and for which PricedAtBranchSql returns 1. On that path the row stays in
        ''' State 1 with Reason cleared, and the pass is counted as Unchanged.
        ''' </summary>
        Private Function KeepsSentBody(ByVal row As Row, ByVal hash As String) As Boolean
            If row.Family <> "F" OrElse row.Seq <= 0 OrElse row.State <> 1 OrElse
                    String.Equals(row.Hash, hash, StringComparison.OrdinalIgnoreCase) OrElse row.VoidSeq <> 0 Then
                Return False
            End If
            Dim note As SilaOfflineStateInfo = Nothing
            If _bySeq IsNot Nothing Then _bySeq.TryGetValue(row.Seq, note)
            If note IsNot Nothing AndAlso note.State = "failed" Then Return False

            If Convert.ToInt32(ScalarOf(PricedAtBranchSql(), "@k", row.KeyId), Inv) <> 1 Then
                Return False
            End If

            Run("UPDATE dbo.TblVelratoBranchOutbox SET State = " & 1.ToString(Inv) & ", Reason = NULL, BuiltChangeNo = @c " &
                "WHERE Family = @f AND KeyId = @k", "@c", row.ChangeNo, "@f", row.Family, "@k", row.KeyId)
            _result.Unchanged += 1
            Return True
        End Function

        ''' <summary>
        ''' Reads the ChangeNo of the family "#" row for markKey, or returns -1 when no such row
        ''' exists.
        ''' </summary>
        Private Function OwnedMark(ByVal markKey As Long) As Long
            Dim rows As DataTable = Table("SELECT TOP(1) ChangeNo FROM dbo.TblVelratoBranchOutbox " &
                "WHERE Family = '#' AND KeyId = @k", "@k", markKey)
            If rows.Rows.Count = 0 Then Return -1
            Return Convert.ToInt64(rows.Rows(0)(0), Inv)
        End Function

        Private Function PokeOwnersOfOwnedJournal(ByVal row As Row) As Boolean
            ' Each owner table is queried only if it exists. Payroll runs are tagged "P" and asset
            ' movements "M", both matched through QaidID against this journal's key.
            Dim owners As DataTable = Table("DECLARE @o TABLE (F char(1) NOT NULL, K bigint NOT NULL); " &
                "IF OBJECT_ID(N'dbo.TblPayrollRun', N'U') IS NOT NULL INSERT @o EXEC sys.sp_executesql " &
                "N'SELECT ''P'', PayrollRunID FROM dbo.TblPayrollRun WHERE QaidID = @q', N'@q bigint', @q = @q; " &
                "IF OBJECT_ID(N'dbo.TblFixedAssetMovement', N'U') IS NOT NULL INSERT @o EXEC sys.sp_executesql " &
                "N'SELECT ''M'', MovementID FROM dbo.TblFixedAssetMovement WHERE QaidID = @q', N'@q bigint', @q = @q; " &
                "SELECT F, K FROM @o", "@q", row.KeyId)
            If owners.Rows.Count = 0 Then Return False

            For Each owner As DataRow In owners.Rows
                ' The BuiltChangeNo = ChangeNo guard bumps only owners whose current change is
                ' already built. An owner still waiting keeps its pending ChangeNo.
                Run("UPDATE dbo.TblVelratoBranchOutbox SET ChangeNo = ChangeNo + 1, LastUtc = SYSUTCDATETIME() " &
                    "WHERE Family = @f AND KeyId = @k AND BuiltChangeNo = ChangeNo",
                    "@f", CStr(owner("F")), "@k", Convert.ToInt64(owner("K"), Inv))
            Next
            ' Once its owners have been bumped, the journal row itself is closed as state 2 with
            ' nothing to send.
            Run("UPDATE dbo.TblVelratoBranchOutbox SET State = " & 2.ToString(Inv) & ", Reason = NULL, BuiltChangeNo = @c " &
                "WHERE Family = 'Q' AND KeyId = @k", "@k", row.KeyId, "@c", row.ChangeNo)
            _result.NothingToSend += 1
            Return True
        End Function

        Private Sub ProcessOwned(ByVal row As Row)
            ' Family "R" goes to payroll. Every other family routed here goes to the movement
            ' path.
            If row.Family = "R" Then
                ProcessPayroll(row)
            Else
                ProcessMovement(row)
            End If
        End Sub

    End Class

End Class
