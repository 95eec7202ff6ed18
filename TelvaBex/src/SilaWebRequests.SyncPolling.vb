' Settles web requests that are awaiting approval once their documents have been handled on the
' desktop, and maps request kinds to a batch-approval service name. SyncApprovals runs at most
' once a minute unless forced. It gathers candidates from up to three queries into one table, then
' settles each request in its own transaction along with an audit row. BatchApproveServiceKind is
' a pure lookup.
Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    Friend Shared Function SyncApprovals(ByVal connectionString As String, Optional ByVal force As Boolean = False) As Integer
        ' The timestamp is set before any database work, so a run that throws still holds off the
        ' next unforced run for 60 seconds.
        If Not force AndAlso (Date.UtcNow - lastApprovalSyncUtc).TotalSeconds < 60 Then Return 0
        lastApprovalSyncUtc = Date.UtcNow
        Dim resolved As Integer = 0
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' If the view does not exist, nothing is synced and 0 is returned without an error.
            If Not ObjectExists(cn, Nothing, "sila_web.v1_admin_requests") Then Return 0
            Dim ranged As New DataSet
            ' The first result set is always returned. The shift and stock-count sets are returned
            ' only when their optional objects exist; sp_executesql keeps the batch compilable
            ' when those objects are absent. Each set is capped at 200 rows, oldest first.
            Using sel As SqlCommand = VelratoStoreRepository.Cmd(cn, Nothing, "SELECT TOP(200) RequestID,Kind,ISNULL(SheetID,0) SheetID,ISNULL(DocumentID,0) DocumentID FROM sila_web.v1_admin_requests WHERE State='awaiting_approval' AND DocumentState='posted' ORDER BY ReceivedUtc;IF COL_LENGTH(N'sila_web.Request',N'Origin') IS NOT NULL AND OBJECT_ID(N'dbo.TblUserShift',N'U') IS NOT NULL EXEC sys.sp_executesql N'SELECT TOP(200) r.RequestID,r.Kind,ISNULL(r.SheetID,0) SheetID,ISNULL(r.DocumentID,0) DocumentID FROM sila_web.Request r JOIN dbo.TblUserShift s ON s.ShiftID=r.DocumentID AND ISNULL(s.ShiftStatus,0)<>0 WHERE r.State=''awaiting_approval'' AND r.Origin=''desktop'' AND r.Kind IN(''shift.open'',''shift.close'') AND ISNULL(r.DocumentID,0)>0 ORDER BY r.ReceivedUtc';IF OBJECT_ID(N'dbo.TblItemJardMemo',N'U') IS NOT NULL EXEC sys.sp_executesql N'SELECT TOP(200) r.RequestID,r.Kind,ISNULL(r.SheetID,0) SheetID,ISNULL(r.DocumentID,0) DocumentID,CONVERT(int,CASE WHEN ISNULL(m.Del,0)=1 OR ISNULL(m.SessionStatus,N''Draft'')<>N''Approved'' THEN 1 ELSE 0 END) MemoCancelled FROM sila_web.Request r JOIN dbo.TblItemJardMemo m ON m.JardSessionID=r.DocumentID AND m.SheetID=r.SheetID WHERE r.State=''awaiting_approval'' AND r.Kind=''stock.count.submit'' AND ISNULL(r.DocumentID,0)>0 AND (ISNULL(m.Del,0)=1 OR ISNULL(m.SessionStatus,N''Draft'')<>N''Draft'') ORDER BY r.ReceivedUtc'")
                Using da As New SqlDataAdapter(sel)
                    da.Fill(ranged)
                End Using
            End Using
            ' With no primary key, Merge appends the rows of every later result set to the first
            ' table. MemoCancelled comes only from the stock-count set, so rows from the other
            ' sets hold DBNull there.
            Dim rows As DataTable = ranged.Tables(0)
            For Each more As DataTable In ranged.Tables
                If more IsNot ranged.Tables(0) Then rows.Merge(more)
            Next
            For Each r As DataRow In rows.Rows
                ' For example, a memo with Del=1 gives MemoCancelled=1 and the request becomes
                ' cancelled, while an Approved, undeleted memo gives 0 and the request becomes
                ' done.
                Dim cancelled As Boolean =
                    rows.Columns.Contains("MemoCancelled") AndAlso Not IsDBNull(r("MemoCancelled")) AndAlso
                    Convert.ToInt32(r("MemoCancelled"), Globalization.CultureInfo.InvariantCulture) = 1
                ' Each request commits separately, so rows already settled stay settled if a later
                ' row throws.
                Using tx = cn.BeginTransaction(IsolationLevel.ReadCommitted)
                    ' The State guard means a request already moved by another process, or listed
                    ' twice, updates 0 rows and gets no audit entry.
                    Dim upd = VelratoStoreRepository.Cmd(cn, tx, "UPDATE sila_web.Request SET State=@st WHERE RequestID=@id AND State='awaiting_approval'",
                                  "@st", If(cancelled, "cancelled", "done"), "@id", r("RequestID"))
                    Dim changed As Integer = upd.ExecuteNonQuery()
                    upd.Dispose()
                    If changed = 1 Then
                        Dim det = New JObject(
                            New JProperty("by", "worker"),
                            New JProperty("kind", Convert.ToString(r("Kind"), Globalization.CultureInfo.InvariantCulture)),
                            New JProperty("sheet_id", Convert.ToInt64(r("SheetID"), Globalization.CultureInfo.InvariantCulture)),
                            New JProperty("document_id", Convert.ToInt64(r("DocumentID"), Globalization.CultureInfo.InvariantCulture)))
                        If cancelled Then det.Add("reason", "أُلغيت مذكرة الجرد من شاشتها")
                        ' The actor is copied from the request's UserNo inside the same
                        ' transaction, so the audit row exists only if the state change commits.
                        VelratoStoreRepository.Exec(cn, tx,
                             "INSERT sila_web.Audit(Actor,Action,EntityID,Detail) " &
                             "SELECT UserNo,@a,CONVERT(nvarchar(100),RequestID),@d FROM sila_web.Request WHERE RequestID=@id",
                             "@a", If(cancelled, "request_cancel", "request_approved_desktop"), "@d", det.ToString(Newtonsoft.Json.Formatting.None), "@id", r("RequestID"))
                        resolved += 1
                    End If
                    tx.Commit()
                End Using
            Next
        End Using
        ' Counts only requests whose state this run actually changed.
        Return resolved
    End Function

    ''' <summary>
    ''' Null is treated as an empty string. The first matching Case wins, for example "sale.return"
    ''' returns "invoice.approve", and any unlisted kind falls through to "".
    ''' </summary>
    Friend Shared Function BatchApproveServiceKind(ByVal kind As String) As String
        Select Case If(kind, "")
            Case "sale.invoice", "sale.return", "purchase.invoice", "purchase.return", "sale.quotation", "sale.supplyorder", "purchase.quotation", "purchase.order", "stock.transfer", "stock.issue", "stock.receipt", "stock.opening", "invoice.update", "invoice.approve", ManufacturingCreateKind : Return "invoice.approve"
            Case "journal.entry", "journal.update", "settlement.cash", "settlement.card", MarbleWageKind : Return "journal.post"
            Case "receipt.collection", "receipt.payment", "receipt.update", "currency.purchase", "currency.sale", "receipt.transfer" : Return "receipt.approve"
            Case CardAccountKind, CardItemKind : Return BatchCardService
            Case "financialtxn.entry", "financialtxn.update" : Return "financialtxn.approve"
            Case "stock.count.submit" : Return BatchCountService
            Case BatchShiftService : Return BatchShiftService
            Case DesktopWorkOrderCreateKind : Return BatchWorkOrderService
            Case "workorder.delete" : Return "workorder.delete"
            Case BranchDocEditKind, BranchDocDeleteKind : Return BatchBranchDocService
        End Select
        Return ""
    End Function
End Class
