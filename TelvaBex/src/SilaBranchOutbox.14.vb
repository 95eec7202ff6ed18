' Turns closed cashier shifts and work orders into outbox requests, and adds work-order references
' to invoice, receipt and voucher payloads before they are sent. A shift close is built only after
' every invoice, receipt, voucher, member and shift entry on that shift has an outbox row built at
' its current ChangeNo and in state 1, 2, 4 or 5. Work-order references come from a watermark that
' is read once and cached: ids at or below it go out as plain ids, and higher ids need the work
' order's own outbox Ref. ProcessWorkOrder chooses between nothing to send, unchanged, create and
' update, then seals the row and records what was sent.
Imports System.Data.SqlClient
Imports System.Text
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaBranchOutbox

    Partial Private NotInheritable Class Builder

        ''' <summary>
        ''' Builds the shift-close request. Missing or still-open shifts go to Gone, blocked shifts
        ''' throw NotReadyException, and everything else is handed to SealShift.
        ''' </summary>
        Private Sub ProcessShiftClose(ByVal row As Row)
            Dim st As DataTable = Table("SELECT ISNULL(s.ShiftStatus, 0) St, ISNULL(s.EditUser, 0) Closer, " &
                "s.CloseDate, s.CloseTime, ISNULL(s.CloseNote, N'') Note " &
                "FROM dbo.TblUserShift s WHERE s.ShiftID = @k",
                "@k", row.KeyId)
            Dim head As Header = New Header()
            ' The closer (EditUser) is read only when exactly one shift row matched, so Gone gets
            ' a user number whenever the shift exists.
            If st.Rows.Count = 1 Then head.UserNo = VelratoBranchOutboxReader.Lng(st.Rows(0)("Closer"))
            ' A ShiftStatus of 0, or NULL turned into 0 by ISNULL, means the shift is not closed.
            ' That is handled the same way as a shift that does not exist.
            If st.Rows.Count = 0 OrElse VelratoBranchOutboxReader.Lng(st.Rows(0)("St")) = 0 Then
                Gone(row, head)
                Return
            End If
            ' Adds up the dependents of this shift whose outbox row is either not built at its
            ' current ChangeNo or in a state outside 1, 2, 4 and 5. NULL BuiltChangeNo is read as
            ' -1, so rows that were never built always count. Vouchers listed as SettlementQaidID
            ' in the account-close rows are left out, so the close's own settlement vouchers
            ' cannot hold it back. Any total above zero defers the close.
            If VelratoBranchOutboxReader.Lng(ScalarOf("SELECT (SELECT COUNT(*) FROM dbo.TblFatora f" &
                           " JOIN dbo.TblSilaBranchOutbox o ON o.Family = 'F' AND o.KeyId = f.IDNumber" &
                           " WHERE f.ShiftID = @s AND NOT (ISNULL(o.BuiltChangeNo, -1) = o.ChangeNo AND o.State IN (1, 2, 4, 5))) +" &
                           " (SELECT COUNT(*) FROM dbo.TblEsal e" &
                           " JOIN dbo.TblSilaBranchOutbox o ON o.Family = 'E' AND o.KeyId = e.IDNumber" &
                           " WHERE e.ShiftID = @s AND NOT (ISNULL(o.BuiltChangeNo, -1) = o.ChangeNo AND o.State IN (1, 2, 4, 5))) +" &
                           " (SELECT COUNT(*) FROM dbo.TblQaidNo q" &
                           " JOIN dbo.TblSilaBranchOutbox o ON o.Family = 'Q' AND o.KeyId = q.QaidID" &
                           " WHERE q.ShiftID = @s AND NOT (ISNULL(o.BuiltChangeNo, -1) = o.ChangeNo AND o.State IN (1, 2, 4, 5))" &
                           "    AND NOT EXISTS (SELECT 1 FROM dbo.TblUserShiftAccountClose a WHERE a.ShiftID = @s AND a.SettlementQaidID = q.QaidID)) +" &
                           " (SELECT COUNT(*) FROM dbo.TblUserShiftMember m" &
                           " JOIN dbo.TblSilaBranchOutbox o ON o.Family = @m AND o.KeyId = m.MemberID" &
                           " WHERE m.ShiftID = @s AND NOT (ISNULL(o.BuiltChangeNo, -1) = o.ChangeNo AND o.State IN (1, 2, 4, 5))) +" &
                           " (SELECT COUNT(*) FROM dbo.TblSilaBranchOutbox o" &
                           " WHERE o.Family = @o AND o.KeyId = @s AND NOT (ISNULL(o.BuiltChangeNo, -1) = o.ChangeNo AND o.State IN (1, 2, 4, 5)))",
                "@s", row.KeyId, "@m", "M", "@o", "S")) > 0L Then
                Throw New NotReadyException()
            End If
            Dim shiftRef As String = Nothing
            Dim shiftSheet As Long = 0
            ' The shift must resolve to a reference and sheet first. If it does not, the row stays
            ' with ReasonKind.
            If Not ShiftRefOf(row.KeyId, shiftRef, shiftSheet) Then
                Stay(row, ReasonKind)
                Return
            End If
            ' Only account-close rows with CloseStatus 1 are used. They are ordered by
            ' ShiftAccountCloseID, so the accounts array keeps a stable order from one build to
            ' the next. The journal number is joined only when a non-zero settlement voucher
            ' exists.
            Dim ac As DataTable = Table("SELECT ISNULL(a.AccountType, N'Cash') AccountType, ISNULL(a.TreeID, 0) TreeID," &
                " ISNULL(a.ActualAmount, 0) Delivered, ISNULL(a.RemainingAmount, 0) Counted," &
                " ISNULL(a.BookBalance, 0) Book, ISNULL(a.SettlementTreeID, 0) Settlement," &
                " ISNULL(a.AccountNote, N'') Note, ISNULL(q.DocumentNo, N'') JournalNo" &
                ", ISNULL(q.DocumentType, 0) JournalSheet" &
                " FROM dbo.TblUserShiftAccountClose a" &
                " LEFT JOIN dbo.TblQaidNo q ON q.QaidID = a.SettlementQaidID AND ISNULL(a.SettlementQaidID, 0) <> 0" &
                " WHERE a.ShiftID = @s AND ISNULL(a.CloseStatus, 0) = 1" &
                " ORDER BY a.ShiftAccountCloseID", "@s", row.KeyId)
            ' A closed shift with no closed account rows yet is treated as not ready instead of
            ' being sent with an empty accounts list.
            If ac.Rows.Count = 0 Then Throw New NotReadyException()
            Dim cMs As String = ShiftMomentText(st.Rows(0)("CloseDate"), st.Rows(0)("CloseTime"))
            ' The close day is the first 10 characters of the moment text. Substring throws if
            ' that text is shorter.
            Dim cDay As String = cMs.Substring(0, 10)
            Dim cNote As String = VelratoBranchOutboxReader.Txt(st.Rows(0)("Note"), 500)
            Dim firstSheet As Long = 0
            Dim acc As JArray = New JArray()
            For Each r As DataRow In ac.Rows
                Dim item As JObject = New JObject()
                ' Only an AccountType equal to "Bank", ignoring case, becomes "bank". Every other
                ' value, including NULL (which ISNULL turns into 'Cash'), becomes "cash".
                item("type") = If(String.Equals(CStr(r("AccountType")), "Bank", StringComparison.OrdinalIgnoreCase), "bank", "cash")
                item("account_id") = VelratoBranchOutboxReader.Lng(r("TreeID"))
                item("counted") = Amount3(r("Counted"))
                item("delivered") = Amount3(r("Delivered"))
                item("book") = Amount3(r("Book"))
                ' settlement_account_id, note and journal_no are added only when they have
                ' content, so empty values never appear in the payload.
                If VelratoBranchOutboxReader.Lng(r("Settlement")) > 0 Then item("settlement_account_id") = VelratoBranchOutboxReader.Lng(r("Settlement"))
                Dim aNote As String = VelratoBranchOutboxReader.Txt(r("Note"), 300)
                If aNote.Length > 0 Then item("note") = aNote
                Dim jNo As String = VelratoBranchOutboxReader.Txt(r("JournalNo"), 60)
                If jNo.Length > 0 Then item("journal_no") = jNo
                ' The document sheet is the first non-zero JournalSheet in row order. For example,
                ' sheets 0, 14, 9 give 14. Rows without a settlement voucher yield 0 and are
                ' passed over.
                If firstSheet = 0 Then firstSheet = VelratoBranchOutboxReader.Lng(r("JournalSheet"))
                acc.Add(item)
            Next
            Dim docSheet As Long = firstSheet
            ' The closure captures the values built above so SealShift can rebuild the request
            ' with a different reason, body and time without querying again.
            Dim bodyOf As Func(Of String, String, Date, String) =
                Function(reason As String, body As String, at As Date) ShiftCloseRequest(
                    cMs, cDay, cNote, acc, shiftRef, shiftSheet, reason, body, docSheet, at)
            SealShift(row, ShiftCloseKind, bodyOf, head.UserNo, cDay)
        End Sub

        ''' <summary>
        ''' Formats an amount with exactly three decimals in invariant culture. Decimal.Round uses
        ''' banker's rounding here: 12.3456 gives "12.346", while 2.0005 gives "2.000".
        ''' </summary>
        Private Shared Function Amount3(ByVal value As Object) As String
            Return Decimal.Round(VelratoBranchOutboxReader.Dec(value), 3).ToString("0.000", Inv)
        End Function

        ''' <summary>
        ''' Reads the work-order watermark on the first call and caches it for the life of this
        ''' builder, so later calls do not open another connection.
        ''' </summary>
        Private Function WorkOrderMark() As Long
            If Not _workOrderMarkRead Then
                _workOrderMarkRead = True
                Using c As SqlConnection = New SqlConnection(_cs)
                    c.Open()
                    _workOrderMark = SilaBranchMode.WorkOrderWatermarkOf(c)
                End Using
            End If
            Return _workOrderMark
        End Function

        ''' <summary>
        ''' Returns the Ref to use for a work order, or an empty string when the numeric id should
        ''' be sent. Non-positive ids and ids at or below the watermark give an empty string. Higher
        ''' ids need the work order's "W" outbox row. For example, with a watermark of 500, id 480
        ''' gives "", and id 520 in state 1 with Ref R7 gives R7.
        ''' </summary>
        Private Function WorkOrderRef(ByVal workOrderId As Long) As String
            If workOrderId <= 0 Then Return String.Empty

            Dim mark As Long = WorkOrderMark()
            ' A negative watermark means it cannot be used yet. The card stays with ReasonKind.
            If mark < 0 Then
                Throw New CardStaysException(ReasonKind)
            End If

            If workOrderId <= mark Then Return String.Empty

            Dim latest As DataTable = Table("SELECT ISNULL(o.State, 255) State, ISNULL(o.Ref, '') Ref," &
                " ISNULL(o.Reason, '') Reason" &
                " FROM dbo.TblSilaBranchOutbox o WHERE o.Family = @f AND o.KeyId = @k",
                "@f", "W", "@k", workOrderId)
            ' A newer work order with no outbox row is not ready yet.
            If latest.Rows.Count = 0 Then Throw New NotReadyException()

            ' A NULL state becomes 255, which matches none of the cases below and so ends in
            ' NotReadyException.
            Dim st As Integer = Convert.ToInt32(latest.Rows(0)("State"), Inv)
            If (st = 1 OrElse st = 5) AndAlso CStr(latest.Rows(0)("Ref")).Length > 0 Then Return CStr(latest.Rows(0)("Ref"))
            ' State 3 with a stored reason passes that reason on to the card. Any other state, or
            ' a Ref or reason that is empty, means not ready.
            If st = 3 AndAlso CStr(latest.Rows(0)("Reason")).Length > 0 Then Throw New CardStaysException(CStr(latest.Rows(0)("Reason")))
            Throw New NotReadyException()
        End Function

        Private Function SourceRef(ByVal sheet As Long, ByVal id As Long) As String
            Return InvoiceRef(sheet, id)
        End Function

        ''' <summary>
        ''' Adds work-order and link fields to an already built payload. The payload is parsed only
        ''' through EnsureHead, the first time a field has to be added, so a payload with nothing to
        ''' add is returned as the same string without being serialized again.
        ''' </summary>
        Private Function WithWorkOrderFields(ByVal payload As String, ByVal d As VelratoBranchOutboxDocument) As String
            If payload Is Nothing Then Return Nothing

            Dim head As JObject = Nothing
            Dim EnsureHead As Func(Of JObject) = Function() As JObject
                                                     If head Is Nothing Then head = JObject.FromObject(VelratoOfflineCanonicalJson.ToTree(payload))
                                                     Return head
                                                 End Function

            Select Case d.Family
                Case "F"
                    ' The invoice is matched on both id and sheet (DocumentType). If no row or no
                    ' work order is found, w is 0 and no field is added.
                    Dim t As DataTable = Table("SELECT TOP(1) ISNULL(GarmetraAmalID, 0) W FROM dbo.TblFatora WHERE" &
                        " FatoraID = @i AND DocumentType = @s", "@i", d.Id, "@s", d.Sheet)
                    Dim w As Long = If(t.Rows.Count = 0, 0, VelratoBranchOutboxReader.Lng(t.Rows(0)("W")))
                    If w > 0 Then NameWorkOrder(EnsureHead(), w)
                    ' When dbo.TblDocumentLink does not exist, the guard returns an empty result
                    ' with the same columns, so the loop below does not run. Deleted links are
                    ' left out, and the ORDER BY on LinkID keeps the order_links array stable.
                    Dim lk As DataTable = Table("IF OBJECT_ID(N'dbo.TblDocumentLink', N'U') IS NULL" &
                        " SELECT TOP(0) CAST(0 AS bigint) SourceDocType, CAST(0 AS bigint) SourceFatoraID, CAST(0 AS bigint) SourceLineID," &
                        " CAST(0 AS bigint) TargetLineID, CAST(0 AS decimal(18,3)) Qty, CAST(0 AS tinyint) LinkKind" &
                        " ELSE SELECT SourceDocType, SourceFatoraID, SourceLineID," &
                        " TargetLineID, Qty, LinkKind" &
                        " FROM dbo.TblDocumentLink WHERE TargetDocType = @s AND TargetFatoraID = @i AND Del = 0" &
                        " ORDER BY LinkID", "@s", d.Sheet, "@i", d.Id)
                    If lk.Rows.Count > 0 Then
                        Dim links As JArray = New JArray()
                        For Each row As DataRow In lk.Rows
                            Dim link As JObject = New JObject()
                            Dim srcSheet As Long = VelratoBranchOutboxReader.Lng(row("SourceDocType"))
                            Dim srcId As Long = VelratoBranchOutboxReader.Lng(row("SourceFatoraID"))
                            Dim ref As String = SourceRef(srcSheet, srcId)
                            ' When the source invoice has a Ref, the link points to it, and line
                            ' ids get an "h" prefix (SourceLineID 42 becomes "h42"). Otherwise the
                            ' raw sheet, document and line ids are sent as numbers.
                            If ref.Length > 0 Then
                                link("source_ref") = ref
                                link("source_line") = "h" & VelratoBranchOutboxReader.Lng(row("SourceLineID")).ToString(Inv)
                            Else
                                link("source_sheet_id") = srcSheet
                                link("source_id") = srcId
                                link("source_line_id") = VelratoBranchOutboxReader.Lng(row("SourceLineID"))
                            End If
                            link("line_id") = "h" & VelratoBranchOutboxReader.Lng(row("TargetLineID")).ToString(Inv)
                            link("qty") = VelratoBranchOutboxReader.D3(VelratoBranchOutboxReader.Dec(row("Qty")))
                            link("kind") = CInt(VelratoBranchOutboxReader.Lng(row("LinkKind")))
                            links.Add(link)
                        Next
                        EnsureHead()("order_links") = links
                    End If
                Case "E"
                    Dim t As DataTable = Table("SELECT TOP(1) ISNULL(GarmetraAmalID, 0) W FROM dbo.TblEsal WHERE" &
                        " EsalID = @i AND DocumentType = @s", "@i", d.Id, "@s", d.Sheet)
                    Dim w As Long = If(t.Rows.Count = 0, 0, VelratoBranchOutboxReader.Lng(t.Rows(0)("W")))
                    If w > 0 Then NameWorkOrder(EnsureHead(), w)
                ' A voucher document is changed only when a TblQaidNo row matches its id and
                ' sheet. If none matches, the payload is returned untouched.
                Case "Q"
                    Dim q As DataTable = Table("SELECT TOP(1) QaidID FROM dbo.TblQaidNo WHERE DocumentID = @i" &
                        " AND DocumentType = @s", "@i", d.Id, "@s", d.Sheet)
                    If q.Rows.Count = 0 Then Exit Select
                    Dim voucher As Long = VelratoBranchOutboxReader.Lng(q.Rows(0)("QaidID"))

                    Dim lines As DataTable = Table("SELECT ISNULL(GarmetraAmalID, 0) W FROM dbo.TblQaid WHERE" &
                        " QaidID = @q AND ISNULL(Del, 0) = 0 ORDER BY ISNULL(SilaLineOrder, 0), IDNumber", "@q", voucher)
                    ' Lines are matched by position, so the query's order (SilaLineOrder, then
                    ' IDNumber) has to follow the payload's "lines" array. If the counts differ,
                    ' no line is tagged.
                    If lines.Rows.Cast(Of DataRow)().Any(Function(x) VelratoBranchOutboxReader.Lng(x("W")) > 0) Then
                        Dim arr As JArray = TryCast(EnsureHead()("lines"), JArray)
                        If arr IsNot Nothing AndAlso arr.Count = lines.Rows.Count Then
                            For i As Integer = 0 To arr.Count - 1
                                Dim w As Long = VelratoBranchOutboxReader.Lng(lines.Rows(i)("W"))
                                If w > 0 Then NameWorkOrder(CType(arr(i), JObject), w)
                            Next
                        End If
                    End If

                    ' Finds the latest work order that has not been deleted and that uses this
                    ' voucher as its cost or close voucher. If both columns hold the voucher, the
                    ' CASE reports "cost".
                    Dim wo As DataTable = Table("SELECT TOP(1) GarmetraAmalID, CASE WHEN ISNULL(QaidID_GarmetraAmalCost, 0) = @q" &
                        " THEN 'cost' ELSE 'close' END R FROM dbo.TblGarmetraAmal WHERE ISNULL(Del, 0) <> 1 AND" &
                        " (ISNULL(QaidID_GarmetraAmalCost, 0) = @q OR ISNULL(QaidID_GarmetraAmalClose, 0) = @q)" &
                        " ORDER BY IDNumber DESC", "@q", voucher)
                    ' If voucher is 0, the query can still match rows whose columns are NULL or 0
                    ' through ISNULL. The voucher > 0 check keeps those matches from adding a
                    ' role.
                    If voucher > 0 AndAlso wo.Rows.Count = 1 Then
                        Dim role As JObject = New JObject()
                        NameWorkOrder(role, VelratoBranchOutboxReader.Lng(wo.Rows(0)("GarmetraAmalID")))
                        role("role") = CStr(wo.Rows(0)("R"))
                        EnsureHead()("work_order_role") = role
                    End If
            End Select

            Return If(head Is Nothing, payload, VelratoOfflineCanonicalJson.Write(head))
        End Function

        ''' <summary>
        ''' Adds work_order_ref when a Ref is known and work_order_id otherwise. NotReadyException
        ''' and CardStaysException thrown by WorkOrderRef pass up to the caller.
        ''' </summary>
        Private Sub NameWorkOrder(ByVal target As JObject, ByVal workOrderId As Long)
            Dim ref As String = WorkOrderRef(workOrderId)
            If ref.Length > 0 Then
                target("work_order_ref") = ref
            Else
                target("work_order_id") = workOrderId
            End If
        End Sub

#Region "work orders"

        ''' <summary>
        ''' Builds a create or update request for one work order, or marks the row as needing
        ''' nothing when the card is unchanged, deleted or was sent before this builder ran. Work
        ''' orders at or below the watermark count as prior.
        ''' </summary>
        Private Sub ProcessWorkOrder(ByVal row As Row)
            Dim eventType As String
            Dim orderRef As String
            Dim orderDoc As Long
            Dim orderSheet As Long
            Dim fromPrior As Boolean
            Dim orderId As Long
            Dim versionRef As String
            Dim cardState As WorkOrderState
            Dim master As DataRow
            Dim heldNow As WorkOrderState
            Dim orderNo As String
            Dim requestOf As Func(Of String, String, Date, String)

            Dim mark As Long = WorkOrderMark()
            If mark < 0 Then
                Stay(row, ReasonKind)
                Return
            End If
            fromPrior = row.KeyId <= mark

            ' A NULL DocumentType counts as 7777. When several rows share the id, the one with the
            ' highest IDNumber is used.
            Dim l As DataTable = Table("SELECT TOP(1) * FROM dbo.TblGarmetraAmal WHERE GarmetraAmalID = @k AND" &
                " ISNULL(DocumentType, 7777) = 7777 ORDER BY IDNumber DESC", "@k", row.KeyId)
            Dim head As Header = New Header()
            If l.Rows.Count > 0 Then
                head.Exists = True
                head.Deleted = VelratoBranchOutboxReader.Lng(l.Rows(0)("Del")) <> 0
                head.UserNo = VelratoBranchOutboxReader.Lng(l.Rows(0)("SaveUser"))
            End If

            ' Because AndAlso short-circuits, SealWorkOrderDelete runs only for a prior work order
            ' that exists and is deleted. When it returns True, the rest of the processing is
            ' skipped.
            If Not (fromPrior AndAlso head.Exists AndAlso head.Deleted AndAlso SealWorkOrderDelete(row, l.Rows(0))) Then

                ' A prior work order that is still live but whose sealed sequence is recorded as a
                ' delete request is treated as gone.
                If fromPrior AndAlso head.Exists AndAlso Not head.Deleted AndAlso row.State = StateSealed AndAlso row.Seq > 0 Then
                    Dim cur As SilaOfflineStateInfo = Nothing
                    If _bySeq.TryGetValue(row.Seq, cur) AndAlso String.Equals(cur.Kind, WorkOrderDeleteKind, StringComparison.Ordinal) Then
                        Gone(row, head)
                        Return
                    End If
                End If

                ' A missing or deleted card that is prior is marked as having nothing to send at
                ' the current ChangeNo. A missing or deleted card that is newer goes to Gone.
                If Not head.Exists OrElse head.Deleted Then
                    If fromPrior Then
                        Run("UPDATE dbo.TblSilaBranchOutbox SET State = " & StateNothing.ToString(Inv) &
                            ", Reason = NULL, BuiltChangeNo = @c WHERE Family = @f AND KeyId = @k",
                            "@c", row.ChangeNo, "@f", row.Family, "@k", row.KeyId)
                        _result.NothingToSend += 1
                    Else
                        Gone(row, head)
                    End If
                    Return
                End If

                master = l.Rows(0)
                Try
                    ' A card whose state cannot be read stays with the reason carried by the
                    ' exception.
                    cardState = ReadWorkOrderState(master)
                Catch ex As CardStaysException
                    Stay(row, ex.Reason)
                    Return
                End Try

                Dim sentInfo As SilaOfflineStateInfo = Nothing
                If row.Seq > 0 Then _bySeq.TryGetValue(row.Seq, sentInfo)
                ' The request counts as sent when the state recorded for its sequence is "done" or
                ' "waiting". Sent rows are promoted before the held state is read.
                Dim wasSent As Boolean = sentInfo IsNot Nothing AndAlso (sentInfo.State = "done" OrElse sentInfo.State = "waiting")
                If wasSent Then PromoteSentWorkOrder(row)
                heldNow = HeldWorkOrderState(row.KeyId)
                Dim isUpdate As Boolean = (fromPrior OrElse heldNow IsNot Nothing)
                ' A prior card with no held state is not sent. A row with a sequence keeps its
                ' state, and any other row is set to 2.
                If fromPrior AndAlso heldNow Is Nothing Then
                    Run("UPDATE dbo.TblSilaBranchOutbox SET State = CASE WHEN ISNULL(Seq, 0) > 0 THEN State ELSE " &
                        (2).ToString(Inv) & " END, Reason = NULL, BuiltChangeNo = @c WHERE Family = @f AND KeyId = @k",
                        "@c", row.ChangeNo, "@f", row.Family, "@k", row.KeyId)
                    _result.NothingToSend += 1
                    Return
                End If
                ' The held state matches the card, and the row either has no sequence or was
                ' already sent. The row is then marked built at this ChangeNo: state 1 with a
                ' sequence, 2 without.
                If isUpdate AndAlso heldNow IsNot Nothing AndAlso heldNow.SameAs(cardState) AndAlso
                    (row.Seq = 0 OrElse wasSent) Then
                    Run("UPDATE dbo.TblSilaBranchOutbox SET BuiltChangeNo = @c, State = CASE WHEN ISNULL(Seq, 0) > 0 THEN " &
                        (1).ToString(Inv) & " ELSE " & (2).ToString(Inv) & " END, Reason = NULL WHERE Family = @f AND KeyId = @k",
                        "@c", row.ChangeNo, "@f", row.Family, "@k", row.KeyId)
                    _result.Unchanged += 1
                    Return
                End If

                eventType = If(isUpdate, WorkOrderUpdateKind, WorkOrderCreateKind)
                orderRef = String.Empty
                orderSheet = 0
                orderDoc = 0
                ' Only a create carries the originating order. It is read only when the
                ' OrderFatoraID column exists and holds a positive id.
                If Not isUpdate AndAlso master.Table.Columns.Contains("OrderFatoraID") AndAlso VelratoBranchOutboxReader.Lng(master("OrderFatoraID")) > 0 Then
                    orderSheet = VelratoBranchOutboxReader.Lng(master("OrderSheetID"))
                    orderDoc = VelratoBranchOutboxReader.Lng(master("OrderFatoraID"))
                    orderRef = SourceRef(orderSheet, orderDoc)
                End If

                ' A non-prior update carries the Ref stored on this work order's outbox row.
                ' Rows(0) expects that row to exist.
                versionRef = If(isUpdate AndAlso Not fromPrior,
                    CStr(Table("SELECT ISNULL(Ref, '') R FROM dbo.TblSilaBranchOutbox WHERE Family = @f AND KeyId = @k",
                    "@f", row.Family, "@k", row.KeyId).Rows(0)("R")), String.Empty)

                orderNo = VelratoBranchOutboxReader.Txt(master("DocumentNo"), 60)
                ' A NULL DocumentDate falls back to today's date.
                Dim orderDate As String = (If(IsDBNull(master("DocumentDate")), Date.Today, CDate(master("DocumentDate")))).ToString("yyyy-MM-dd", Inv)

                orderId = row.KeyId
                requestOf = Function(reason As String, stamp As String, at As Date) WorkOrderRequest(orderId, eventType, master, cardState,
                    orderNo, orderRef, orderSheet, orderDoc, versionRef, reason, stamp, at)

                ' The shell uses a fixed reason, stamp and time, so identical card content always
                ' produces the same text. That text is used for the company version check and for
                ' the actor code hash.
                Dim shell As String = requestOf("0-00", "00", FixedStamp)
                If CompanyRefusesBody(eventType, shell, CompanyVersion) Then
                    Stay(row, ReasonCompanyOlder)
                    Return
                End If

                Dim actorCode As String = VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(Encoding.UTF8.GetBytes(shell)))
                ' The user number is clamped into 0 to Integer.MaxValue before CInt. For example,
                ' -3 gives 0, and values above the Integer range give Integer.MaxValue.
                Dim actor As Integer = CInt(Math.Max(0L, Math.Min(Integer.MaxValue, head.UserNo)))

                ' A sealed request that was already sent is captured as a new generation (Gen +
                ' 1). The value passed as seq here comes from the contract's BranchID, clamped the
                ' same way as the user number. All other rows are sealed or replaced.
                If wasSent AndAlso row.State = StateSealed Then
                    Dim seq As Integer = CInt(Math.Max(0L, Math.Min(Integer.MaxValue, _contract.BranchID)))
                    Dim stamper As String = _store.Device.DeviceCode
                    CaptureNew(row, eventType, requestOf,
                        Function(seq2 As Long, at2 As Date) FreshRequest(stamper, seq2, fromPrior, heldNow, requestOf, at2),
                        actor, seq, orderDate, actorCode, row.Gen + 1)
                Else
                    SealOrReplace(row, eventType, requestOf, actor, orderDate, actorCode, Nothing)
                End If

                ' After sealing, if the row ended in state 1, the card state is stored against its
                ' sequence. A later build can then compare against it with SameAs.
                Dim check As DataTable = Table("SELECT ISNULL(Seq, 0) Seq, State FROM dbo.TblSilaBranchOutbox WHERE" &
                    " Family = @f AND KeyId = @k", "@f", row.Family, "@k", row.KeyId)
                If check.Rows.Count = 1 AndAlso Convert.ToInt32(check.Rows(0)("State"), Inv) = 1 Then
                    WriteSentWorkOrder(row.KeyId, Convert.ToInt64(check.Rows(0)("Seq"), Inv), cardState)
                End If
            End If
        End Sub

#End Region

    End Class
End Class
