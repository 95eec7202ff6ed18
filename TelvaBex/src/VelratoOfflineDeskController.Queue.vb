' Builds the offline desk's queue view from the states kept in the offline store, and works out
' the text each row shows for its party, caption and waiting reason. QueueRows takes the store and
' keeps desk-kind states owned by the current user. It turns each kept state into a row through
' RowOf and hands the store back through ReleaseSoon. RowOf sets the void, edit and print flags
' from _userNo and _stopped, and adds box account names only when _snapshot is loaded. PartyOfBody
' reads a request body by kind and turns its ids into names through the snapshot, StoreName and
' PendingPartyName.
Imports System.Globalization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports ZaldaTor

Partial Public NotInheritable Class SilaOfflineDeskController
    Implements IDisposable

    ''' <summary>
    ''' A blank or whitespace code gives an empty string. A trimmed code found in ReasonTexts gives
    ''' its text. Any other code falls back to WaitingSavedLine, so an unknown code still shows a
    ''' line.
    ''' </summary>
    Public Shared Function WaitingReasonText(code As String) As String
        Dim text As String = Nothing
        If String.IsNullOrWhiteSpace(code) Then Return String.Empty
        If ReasonTexts.TryGetValue(code.Trim(), text) Then Return text
        Return WaitingSavedLine
    End Function

    Public Function QueueRows(filter As String) As List(Of SilaDeskQueueRow)
        Dim rows As New List(Of SilaDeskQueueRow)
        ' With no snapshot loaded, rows are built only when the status is Ready; once a snapshot
        ' exists, the status is not checked.
        If Me._snapshot Is Nothing AndAlso Me._status <> SilaDeskOpenStatus.Ready Then Return rows
        Dim store As VelratoOfflineStore = Me.AcquireStore()
        If store Is Nothing Then Return rows
        Try

            ' Today's date is written as invariant yyyy-MM-dd so the "today" filter can match it
            ' as text against each state's LocalDate.
            Dim today As String = Me.LocalNow.Invoke().ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            Dim all As List(Of SilaOfflineStateInfo) = store.ListStates()
            ' Holds the first Ref seen for each desk-kind RequestId, so which Ref wins depends on
            ' the order in which ListStates returns states.
            Dim latest As New Dictionary(Of String, String)(StringComparer.Ordinal)
            For Each e As SilaOfflineStateInfo In all
                If IsDeskKind(e.Kind) AndAlso Not latest.ContainsKey(e.RequestId) Then latest(e.RequestId) = e.Ref
            Next
            For Each e As SilaOfflineStateInfo In all
                ' States of other users are skipped under every filter, including the catch-all.
                If Not IsDeskKind(e.Kind) OrElse e.UserNo <> Me._userNo Then Continue For
                Dim include As Boolean
                ' The filter is matched exactly and is case-sensitive; Nothing or any unknown
                ' value includes every state. "today" keeps voided states, while the other named
                ' filters drop them.
                Select Case filter
                    Case "send"
                        include = Not e.Voided AndAlso (e.State = "pending" OrElse e.State = "deposited")
                    Case "review"
                        include = Not e.Voided AndAlso e.State = "waiting"
                    Case "failed"
                        include = Not e.Voided AndAlso e.State = "failed"
                    Case "today"
                        include = e.LocalDate = today
                    Case Else
                        include = True
                End Select
                If Not include Then Continue For
                Dim row As SilaDeskQueueRow = Me.RowOf(e)
                ' For a voided state, the replacement request id is built from its RequestId and
                ' Seq. If that id has a Ref in latest, the state text names the replacement
                ' through EditedStateFormat.
                If e.Voided Then
                    Dim replacementRef As String = Nothing
                    If latest.TryGetValue(VelratoOfflineStore.ReplacementRequestId(e.RequestId, e.Seq), replacementRef) Then
                        row.StateText = String.Format(CultureInfo.InvariantCulture, EditedStateFormat, replacementRef)
                    End If
                End If
                rows.Add(row)
            Next
        Finally
            ' The store is released even when listing or building a row throws.
            Me.ReleaseSoon()
        End Try
        ' The highest Seq comes first, so the newest captures lead the list.
        rows.Sort(Function(a, b) b.Seq.CompareTo(a.Seq))
        Return rows
    End Function

    Private Function RowOf(st As SilaOfflineStateInfo) As SilaDeskQueueRow
        ' CapturedUtc is marked as UTC before ToLocalTime, so a value stored with Unspecified kind
        ' is not taken as local time and left unshifted.
        Dim row As New SilaDeskQueueRow With {.Seq = st.Seq, .Ref = st.Ref, .Kind = st.Kind,
                                              .KindText = Me.KindName(st.Kind), .State = st.State, .Voided = st.Voided,
                                              .StateText = Me.StateName(st.State, st.Voided), .OfficialNo = st.OfficialNo,
                                              .CapturedLocal = Date.SpecifyKind(st.CapturedUtc, DateTimeKind.Utc).ToLocalTime(),
                                              .ApprovedByOwner = st.OwnerApproved}
        ' Approved, non-voided rows get a suffix on a new line; stock count submissions use their
        ' own suffix instead of the general approved one.
        If st.OwnerApproved AndAlso Not st.Voided Then row.StateText &= vbCrLf &
            If(st.Kind = "stock.count.submit", QueueCountPostedSuffix, QueueApprovedSuffix)
        ' Only non-voided waiting or failed rows get a reason. Waiting rows use the shared lookup
        ' with its fallback, and failed rows use the instance ReasonText.
        If Not st.Voided AndAlso (st.State = "waiting" OrElse st.State = "failed") Then
            row.Reason = If(st.State = "waiting", WaitingReasonText(st.ResultCode), Me.ReasonText(st.ResultCode))
        End If
        ' Voiding needs a pending, non-voided state of the current user; editing also needs a desk
        ' kind and a controller that is not stopped.
        row.CanVoid = Not st.Voided AndAlso st.State = "pending" AndAlso st.UserNo = Me._userNo
        row.CanEdit = row.CanVoid AndAlso Me.IsDeskKind(st.Kind) AndAlso Not Me._stopped
        ' The tip gives the first matching blocker in this order. A row blocked only by a non-desk
        ' kind gets no tip.
        If Not row.CanEdit Then
            If st.Voided Then
                row.EditTip = EditVoidedLine
            ElseIf st.UserNo <> Me._userNo Then
                row.EditTip = EditNotMineLine
            ElseIf st.State <> "pending" Then
                row.EditTip = EditSentLine
            ElseIf Me._stopped Then
                row.EditTip = StoppedLine
            End If
        End If
        row.CanPrint = st.Kind = "sale.invoice" OrElse st.Kind = "sale.return" OrElse st.Kind = "receipt.collection"
        If Me._snapshot IsNot Nothing Then
            If st.Kind = "settlement.cash" OrElse st.Kind = "settlement.card" OrElse st.Kind = "shift.open" OrElse st.Kind = "shift.close" Then
                ' A card settlement uses the card box and the other three kinds use the cash box;
                ' a box id of zero or less leaves Account empty.
                Dim boxId As Long = If(st.Kind = "settlement.card", Me._snapshot.User.CardBoxId, Me._snapshot.User.CashBoxId)
                row.Account = If(boxId > 0, Me.AccountName(boxId), String.Empty)
            End If
        End If
        Return row
    End Function

    ''' <summary>
    ''' Scans the pending parties for a matching Ref and returns the first match's name, or an empty
    ''' string when none matches.
    ''' </summary>
    Private Function PendingPartyName(refText As String) As String
        For Each p As SilaDeskParty In Me.PendingParties()
            If p.Ref = refText Then Return p.Name
        Next
        Return String.Empty
    End Function

    Private Function PartyOfBody(kind As String, body As JObject) As String
        Select Case kind
            Case "account.create", "item.create", "category.create"
                Return If(body("name") Is Nothing, String.Empty, CStr(body("name")))
            Case "journal.entry"
                Return String.Empty
            Case "currency.purchase", "currency.sale"
                ' A sale reads the "credit" entry and a purchase reads the "debit" entry; when
                ' that entry is missing or not an object, the party is empty.
                Dim entry As JObject = TryCast(body(If(kind = "currency.sale", "credit", "debit")), JObject)
                Return If(entry Is Nothing, String.Empty, Me.AccountName(CLng(Me.ParseDecimal(entry("account_id")))))
            Case "financialtxn.entry"
                Return Me.AccountName(CLng(Me.ParseDecimal(body("header_account_id"))))
            Case "receipt.transfer"
                Return Me.AccountName(CLng(Me.ParseDecimal(body("from_account_id"))))
            Case "stock.transfer"
                ' A zero store_id falls back to the user's store, then to the sheet's book store
                ' when it is positive. For example, with store_id 0, user store 2 and book store
                ' 5, the source is store 5.
                Dim fromStore As Integer = CInt(Me.ParseDecimal(body("store_id")))
                If fromStore = 0 Then fromStore = Me._snapshot.User.StoreId
                Dim book As SilaSnapBook = Me._snapshot.FindBook(CLng(Me.ParseDecimal(body("sheet_id"))))
                If CInt(Me.ParseDecimal(body("store_id"))) = 0 AndAlso book IsNot Nothing AndAlso book.StoreId > 0 Then fromStore = book.StoreId
                Return Me.StoreName(fromStore) & " ← " & Me.StoreName(CInt(Me.ParseDecimal(body("to_store_id"))))
            Case "stock.opening"
                Return String.Empty
            Case "stock.count.submit"
                Dim countStore As Integer = CInt(Me.ParseDecimal(body("store_id")))
                If countStore = 0 Then countStore = Me.DefaultStoreId(Me._snapshot.FindBook(CLng(Me.ParseDecimal(body("sheet_id")))))
                ' Approval counts only for a JSON boolean true; a string "true" is not enough.
                Dim countApproved As Boolean = body("approve") IsNot Nothing AndAlso body("approve").Type = JTokenType.Boolean AndAlso CBool(body("approve"))
                Return Me.StoreName(countStore) & If(countApproved, CountApprovedMark, String.Empty)
            Case "settlement.cash"
                Return Me.AccountName(Me._snapshot.User.CashBoxId)
            Case "settlement.card"
                Return Me.AccountName(Me._snapshot.User.CardBoxId)
            Case "shift.open", "shift.close"
                Return Me.AccountName(Me._snapshot.User.CashBoxId)

            Case Else
                ' With no positive account_id, a present account_ref is looked up among pending
                ' parties, falling back to a fixed label. Otherwise only sales, returns and
                ' collections show WalkInName.
                Dim accountId As Long = CLng(Me.ParseDecimal(body("account_id")))
                If accountId > 0 Then Return Me.AccountName(accountId)
                If body("account_ref") IsNot Nothing Then
                    Dim fromPending As String = Me.PendingPartyName(CStr(body("account_ref")))
                    Return If(fromPending.Length > 0, fromPending, "بطاقة جديدة")
                End If
                Return If(kind = "sale.invoice" OrElse kind = "sale.return" OrElse kind = "receipt.collection", WalkInName, String.Empty)
        End Select
    End Function

    Private Function StoreName(storeId As Integer) As String
        For Each s As SilaSnapStore In Me._snapshot.Stores
            If s.Id = storeId Then Return s.Name
        Next
        ' An id missing from the snapshot is shown as its number.
        Return storeId.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Gives the heading for the party column by kind; sales and any unlisted kind fall to the
    ''' default.
    ''' </summary>
    Private Shared Function PartyCaption(kind As String) As String

        Select Case kind
            Case "purchase.invoice", "purchase.return", "purchase.quotation", "purchase.order"
                Return "المورد"
            Case "receipt.payment", "stock.issue", "stock.receipt", "receipt.transfer"
                Return "الحساب"
            Case "stock.transfer"
                Return "النقل"

            Case "account.create", "item.create", "category.create"
                Return "الاسم"
            Case "currency.purchase", "currency.sale"
                Return "حساب العملة"
            Case "financialtxn.entry"
                Return "الحساب الرئيسي"
            Case "stock.count.submit"
                Return "المخزن"
            Case "settlement.cash", "settlement.card", "shift.open", "shift.close"
                Return "الخزينة"
            Case Else
                Return "العميل"
        End Select
    End Function
End Class
