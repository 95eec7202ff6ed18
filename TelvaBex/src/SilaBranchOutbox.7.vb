' Prices a sales order while a branch works offline, and records the bookkeeping the company sync
' needs. PriceOrderAtBranch reads the company watermark and loads the order with its linked
' documents. It refuses when any of them is already known to the company, or when its outbox or
' journal rows are not fully built. Otherwise it runs the pricing, then marks those outbox rows
' built and writes a numbered price row onto the order's card. The SQL fragments below read those
' card and outbox rows back, and every helper runs its command inside the caller's transaction.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaBranchOutbox

    ' Presentation line of the pre-existing record path 2: the baseline was carried by a remote
    ' line, so its offline pricing happens with the company connection. The version-2 id stays
    ' the authority; the line is never exposed as a version.
    Public Const SeededOrderPricingLine As String =
        "هذا الأمر جاء من الشركة، وتسعيره يكون مع الاتصال بالشركة."

    ' Presentation line of path 1: some order/document visitor has no company-assigned row yet —
    ' its numbering publication, the next company login, or the connected fallback completes.
    Public Const PricingNotReadyLine As String =
        "الأمر أو أحد مستنداته يُجهَّز الآن للإرسال إلى الشركة؛ انتظر دقيقة ثم أعد التسعير."

    ''' <summary>
    ''' The single authoritative branch-offline chokepoint of an order pricing line (design
    ''' section 5.C). An order or document the company already knows is refused, a locally
    ''' created one must have its outbox row built first, and a frozen row is thawed while
    ''' the price is written.
    ''' </summary>
    Friend Shared Function PriceOrderAtBranch(connection As SqlConnection, transaction As SqlTransaction,
                                              orderSheet As Long, orderId As Long,
                                              prices As Dictionary(Of Long, Decimal), actor As Long,
                                              Optional pricing As Func(Of SqlConnection, SqlTransaction,
                                                                        VelratoOrderPricingResult) = Nothing _
                                              ) As VelratoOrderPricingResult
        ' Builds a refusal result that carries only a message; every early return in this function
        ' goes through it.
        Dim notReady = Function(line As String) New VelratoOrderPricingResult() With {.Message = line}
        ' A supplied delegate replaces the default call to VelratoOrderPricingService.PriceOrder,
        ' while all the checks and bookkeeping around it stay the same.
        Dim applyPricing = If(pricing, New Func(Of SqlConnection, SqlTransaction, VelratoOrderPricingResult)(
            Function(pricingConnection As SqlConnection, pricingTransaction As SqlTransaction) _
                VelratoOrderPricingService.PriceOrder(pricingConnection, pricingTransaction,
                                                             orderSheet, orderId, prices, actor)))
        ' If either check fails, the order is refused with the fixed connected-only message,
        ' before any row is read.
        If Not CaptureInstalled(connection, transaction) OrElse Not TableExists(connection, transaction, CardBeforeTable) Then
            Return notReady("هذا الإجراء يعمل مع الاتصال بالشركة.")
        End If
        ' ISNULL turns a missing server row (Id = 1) into -1, so a branch that has no watermark
        ' yet is refused on the next line.
        Dim watermark As Long = Convert.ToInt64(ScalarIn(connection, transaction,
            "SELECT ISNULL((SELECT TOP(1) FatoraWatermark FROM dbo.TblSilaBranchServer WHERE Id = 1), -1)"), Inv)
        If watermark < 0 Then Return notReady("هذا الإجراء يعمل مع الاتصال بالشركة.")
        ' Without the link table, the document query below falls back to the order's own row
        ' alone.
        Dim linkAware = TableExists(connection, transaction, "TblDocumentLink")
        ' One id per document of its own sheaf plus its whole linked sheaf — the documents the
        ' linked-order workflow carries together; the order's own number is what gets priced.
        Dim documents = TableIn(connection, transaction,
                                "SELECT f.IDNumber, ISNULL(f.DocumentWait, 0) Wait, f.DocumentType Sheet, " &
                                "f.FatoraID Id FROM dbo.TblFatora f " &
                                "WHERE ISNULL(f.Del, 0) <> 1 AND ((f.DocumentType = @s AND f.FatoraID = @f)" &
                                If(linkAware,
                                   " OR EXISTS (SELECT 1 FROM dbo.TblDocumentLink k WHERE k.SourceDocType = @s" &
                                   " AND k.SourceFatoraID = @f AND k.Del = 0 AND k.LinkKind IN (1, 4)" &
                                   " AND k.TargetDocType = f.DocumentType AND k.TargetFatoraID = f.FatoraID)",
                                   "") & ")",
                                "@s", orderSheet, "@f", orderId)
        ' The card id is the highest IDNumber among rows matching the order's own sheet and id;
        ' linked documents never set it.
        Dim cardId As Long = 0L
        For Each row As DataRow In documents.Rows
            If VelratoBranchOutboxReader.Lng(row("Sheet")) = orderSheet AndAlso VelratoBranchOutboxReader.Lng(row("Id")) = orderId Then cardId = Math.Max(cardId, VelratoBranchOutboxReader.Lng(row("IDNumber")))
        Next
        ' An order with no positive IDNumber is priced directly, with no outbox or card
        ' bookkeeping at all.
        If cardId <= 0 Then Return applyPricing(connection, transaction)
        ' Ids at or below the watermark came from the company, so the order is refused. Example:
        ' with watermark 500, a card id of 480 is refused and 520 goes on.
        If cardId <= watermark Then Return notReady(SeededOrderPricingLine)
        Dim watermarkChildren As New List(Of Long)()
        Dim documentPairs As New List(Of String)()
        For Each row As DataRow In documents.Rows
            Dim id As Long = VelratoBranchOutboxReader.Lng(row("IDNumber"))
            documentPairs.Add("(" & VelratoBranchOutboxReader.Lng(row("Sheet")).ToString(Inv) & "," & VelratoBranchOutboxReader.Lng(row("Id")).ToString(Inv) & ")")
            ' Documents with a nonzero Wait stay in documentPairs, so their journal entries are
            ' still checked, but they are neither watermark-checked nor tracked as outbox
            ' children.
            If VelratoBranchOutboxReader.Lng(row("Wait")) = 0 Then
                If id <= watermark Then Return notReady(SeededOrderPricingLine)
                watermarkChildren.Add(id)
            End If
        Next
        ' "NULL" keeps the IN list valid when there are no children; IN (NULL) then matches no
        ' row.
        Dim childList As String = If(watermarkChildren.Count = 0, "NULL", String.Join(",", watermarkChildren.Select(Function(k) k.ToString(Inv))))
        ' UPDLOCK with HOLDLOCK keeps these F rows locked until the caller's transaction ends, so
        ' a second pricing of the same documents waits here.
        Dim queue = TableIn(connection, transaction,
            "SELECT o.KeyId, o.ChangeNo, ISNULL(o.BuiltChangeNo, -1) Built, o.State, ISNULL(o.Ref, '') Ref, " &
            "CONVERT(int, o.Frozen) Frozen FROM dbo.TblSilaBranchOutbox o WITH (UPDLOCK, HOLDLOCK) " &
            "WHERE o.Family = 'F' AND o.KeyId IN (" & childList & ")")
        Dim thaw As New List(Of Long)
        For Each child In watermarkChildren
            Dim item = CType(Enumerable.FirstOrDefault(Of DataRow)(queue.Rows.Cast(Of DataRow)(),
                Function(r As DataRow) CLng(r("KeyId")) = child), DataRow)
            ' A child without an outbox row has not been queued yet, so the order is not ready.
            If item Is Nothing Then Return notReady(PricingNotReadyLine)
            Dim state As Integer = Convert.ToInt32(item("State"), Inv)
            ' A child is ready only when Built equals ChangeNo, State is 1 or 5, and Ref is
            ' non-empty. For example, ChangeNo 4 with Built 3 is refused.
            If VelratoBranchOutboxReader.Lng(item("Built")) <> VelratoBranchOutboxReader.Lng(item("ChangeNo")) _
               OrElse ((state <> 1 AndAlso state <> 5) OrElse CStr(item("Ref")).Length = 0) Then
                Return notReady(PricingNotReadyLine)
            End If
            ' Frozen children are noted so they can be thawed for the pricing and frozen again
            ' afterwards.
            If Convert.ToInt32(item("Frozen"), Inv) = 1 Then thaw.Add(child)
        Next
        ' An order price collects the journal entries of every document of its sheaf — the source
        ' document and its whole linked sheaf — matched per document, one lock per entry.
        Dim sheetClause = "SELECT n.QaidID FROM dbo.TblQaidNo n JOIN (VALUES " &
            String.Join(",", documentPairs) & ") d(s, i) ON n.DocumentType = d.s AND n.DocumentID = d.i"
        ' Journal entries without a Q outbox row get ChangeNo -1, which the >= 0 test below skips.
        ' Only entries that have a row must be fully built.
        Dim receipts = TableIn(connection, transaction,
                               "SELECT j.QaidID, ISNULL(o.ChangeNo, -1) ChangeNo, ISNULL(o.BuiltChangeNo, -2) Built " &
                               "FROM (" & sheetClause & ") j LEFT JOIN dbo.TblSilaBranchOutbox o WITH (UPDLOCK, HOLDLOCK) " &
                               "ON o.Family = 'Q' AND o.KeyId = j.QaidID")
        ' Records the journal entries that exist before pricing, so the entries created by pricing
        ' can be told apart afterwards.
        Dim consumed As New HashSet(Of Long)
        For Each row As DataRow In receipts.Rows
            consumed.Add(VelratoBranchOutboxReader.Lng(row("QaidID")))
            If VelratoBranchOutboxReader.Lng(row("ChangeNo")) >= 0 AndAlso VelratoBranchOutboxReader.Lng(row("Built")) <> VelratoBranchOutboxReader.Lng(row("ChangeNo")) Then
                Return notReady(PricingNotReadyLine)
            End If
        Next
        ' Thawing happens before pricing runs and inside the same transaction.
        If thaw.Count > 0 Then
            ExecIn(connection, transaction,
                   "UPDATE dbo.TblSilaBranchOutbox SET Frozen = 0 WHERE Family = 'F' AND KeyId IN (" &
                   String.Join(",", thaw.Select(Function(k) k.ToString(Inv))) & ")")
        End If
        Dim result = applyPricing(connection, transaction)
        ' A missing or failed result is returned before any built-mark or card write, and the thaw
        ' issued above remains part of the transaction.
        If result Is Nothing OrElse Not result.Done Then Return result
        ' Marks every child built at its current ChangeNo, and frozen children get Frozen = 1
        ' again in the same statement.
        ExecIn(connection, transaction,
               "UPDATE dbo.TblSilaBranchOutbox SET BuiltChangeNo = ChangeNo" &
               If(thaw.Count > 0,
                  ", Frozen = CASE WHEN KeyId IN (" & String.Join(",", thaw.Select(Function(k) k.ToString(Inv))) & ") THEN 1 ELSE Frozen END", "") &
               " WHERE Family = 'F' AND KeyId IN (" & childList & ")")
        ' Journal entries that existed before the pricing are marked built; the ones the pricing
        ' created are marked priced at branch.
        Dim carried As DataTable = TableIn(connection, transaction, sheetClause)
        ' Entries seen before pricing that have no Q row match nothing in the update below.
        Dim consumedIds As New List(Of Long)(consumed)
        Dim claimed As New List(Of Long)()
        ' Any entry now present but absent before pricing counts as created by the pricing.
        For Each row As DataRow In carried.Rows
            Dim query As Long = VelratoBranchOutboxReader.Lng(row("QaidID"))
            If Not consumed.Contains(query) Then claimed.Add(query)
        Next
        If consumedIds.Count > 0 Then
            ExecIn(connection, transaction,
                   "UPDATE dbo.TblSilaBranchOutbox SET BuiltChangeNo = ChangeNo WHERE Family = 'Q' AND KeyId IN (" &
                   String.Join(",", consumedIds.Select(Function(k) k.ToString(Inv))) & ")")
        End If
        If claimed.Count > 0 Then
            ' Entries the pricing created move to State 2 with Reason cleared, but only rows whose
            ' Seq is null or 0.
            ExecIn(connection, transaction,
                   "UPDATE dbo.TblSilaBranchOutbox SET BuiltChangeNo = ChangeNo, State = " &
                   (2).ToString(Inv) &
                   ", Reason = NULL WHERE Family = 'Q' AND ISNULL(Seq, 0) = 0 AND KeyId IN (" &
                   String.Join(",", claimed.Select(Function(k) k.ToString(Inv))) & ")")
        End If
        ' Each pricing adds the next numbered price row to the order's card, plus one row per
        ' document it covers, and queues the card for sending.
        Dim targetPrice = Convert.ToInt32(ScalarIn(connection, transaction,
            "SELECT ISNULL(MAX(TRY_CONVERT(int, SUBSTRING(Name, 2, 20))), 0) + 1 " &
            "FROM dbo.TblSilaBranchCardBefore WITH (UPDLOCK, HOLDLOCK) " &
            "WHERE Family = @x AND CardId = @k AND Name LIKE N'p%'",
            "@x", "X", "@k", cardId), Inv)
        ' One line per priced key, in ascending key order, so the same prices always give the same
        ' JSON text.
        Dim lines = New JArray()
        For Each entry In prices.OrderBy(Function(p) p.Key)
            ' Decimal.Round uses banker's rounding to 6 places, and trailing zeros are dropped.
            ' Example: 12.50 becomes "12.5" and 3.1234567 becomes "3.123457".
            lines.Add(New JObject(New JProperty("line", "h" & entry.Key.ToString(Inv)),
                                  New JProperty("price", Decimal.Round(entry.Value, 6).ToString("0.######", Inv))))
        Next
        ' The date is the local date, not UTC, while the outbox timestamps below use
        ' SYSUTCDATETIME.
        Dim rawValue As String = VelratoOfflineCanonicalJson.Write(
            New JObject(New JProperty("lines", lines), New JProperty("user", actor),
                        New JProperty("date", DateTime.Now.ToString("yyyy-MM-dd", Inv))))
        ' The price row name is 'p' plus the next number padded to six digits. Example: with
        ' p000001 and p000002 already present, the next row is p000003. The locked MAX read above
        ' makes concurrent pricings of one card wait for each other.
        ExecIn(connection, transaction,
               "INSERT dbo.TblSilaBranchCardBefore (Family, CardId, Name, ValueTxt) " &
               "VALUES (@x, @k, @n, @v)", "@x", "X", "@k", cardId, "@n", "p" & targetPrice.ToString("000000", Inv), "@v", rawValue)
        ' One 'd' row per checked document, with a null value. PricedAtBranchSql finds a document
        ' through these rows.
        For Each child In watermarkChildren
            ExecIn(connection, transaction,
                   "INSERT dbo.TblSilaBranchCardBefore (Family, CardId, Name, ValueTxt) VALUES (@x, @k, @n, NULL)",
                   "@x", "X", "@k", cardId, "@n", "d" & child.ToString(Inv))
        Next
        ' Bumps the card's X outbox ChangeNo; when no row exists, it inserts one with Hash '0'.
        ExecIn(connection, transaction,
               "UPDATE dbo.TblSilaBranchOutbox SET ChangeNo = ChangeNo + 1, LastUtc = SYSUTCDATETIME() " &
               "WHERE Family = @x AND KeyId = @k; IF @@ROWCOUNT = 0 INSERT dbo.TblSilaBranchOutbox " &
               "(Family, KeyId, ReadyUtc, Hash) VALUES (@x, @k, SYSUTCDATETIME(), '0');",
               "@x", "X", "@k", cardId)
        Return result
    End Function

    ' Whether a price was recorded at the branch for the order, or for one of its documents.
    Friend Shared Function PricedAtBranchSql() As String
        ' Returns 1 when @k is either a card that has X rows or a document recorded by a 'd' row
        ' under any card.
        Return "SELECT CASE WHEN OBJECT_ID(N'dbo.TblSilaBranchCardBefore', N'U') IS NOT NULL " &
               "AND EXISTS (SELECT 1 FROM dbo.TblSilaBranchCardBefore b WHERE b.Family = 'X' " &
               "AND (b.CardId = @k OR b.Name = N'd' + CONVERT(nvarchar(20), @k))) THEN 1 ELSE 0 END"
    End Function

    ' Branch pricing queues: each held price row is shown by the order's own document number,
    ' falling back to its fatora id.
    Private Shared Function OrderPriceHeldUnion() As String
        ' A UNION ALL branch appended to another query, so its column count and order must match
        ' that query. It lists X outbox rows in State 3 joined to their order. The sixth column is
        ' 1 only when Seq > 0 and SendState is not 'pending'. A blank DocumentNo falls back to
        ' FatoraID.
        Return " UNION ALL SELECT o.Family, o.KeyId, ISNULL(o.Reason,''), ISNULL(o.SendState,''), " &
               "ISNULL(o.Seq,0), CASE WHEN ISNULL(o.Seq,0) > 0 AND ISNULL(o.SendState,'') <> 'pending' THEN 1 ELSE 0 END, " &
               "N'تسعير أمر البيع — ' + ISNULL(LTRIM(RTRIM(CONVERT(nvarchar(180), s.SheetName))), N''), " &
               "ISNULL(NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(60), f.DocumentNo), N''))), N''), " &
               "CONVERT(nvarchar(60), f.FatoraID)), f.DocumentDate, ISNULL(s.DocumentType, 0), f.DocumentType, " &
               "f.FatoraID FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblFatora f ON o.Family = 'X' " &
               "AND f.IDNumber = o.KeyId LEFT JOIN dbo.TblSheet s ON s.SheetID = f.DocumentType " &
               "WHERE o.State = " & (3).ToString(Inv)
    End Function

    ' Command helpers for the pricing chokepoint; they run inside the caller's transaction and
    ' every failure propagates to the caller.
    Private Shared Function TableIn(connection As SqlConnection, transaction As SqlTransaction,
                                    sql As String, ParamArray args() As Object) As DataTable
        ' The 120-second timeout is the same in all three helpers.
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            ' Arguments come in name/value pairs, and a trailing unpaired name is ignored.
            For index As Integer = 0 To args.Length - 2 Step 2
                ' A Nothing value is sent as DBNull, so a null argument becomes SQL NULL.
                command.Parameters.AddWithValue(CStr(args(index)), If(args(index + 1), DBNull.Value))
            Next
            ' The invariant locale keeps any culture-sensitive DataTable operations independent of
            ' the machine's culture.
            Dim table As New DataTable() With {.Locale = Inv}
            Using reader As SqlDataReader = command.ExecuteReader()
                table.Load(reader)
            End Using
            Return table
        End Using
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, or Nothing when the query returns no rows.
    ''' </summary>
    Private Shared Function ScalarIn(connection As SqlConnection, transaction As SqlTransaction,
                                     sql As String, ParamArray args() As Object) As Object
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            For index As Integer = 0 To args.Length - 2 Step 2
                command.Parameters.AddWithValue(CStr(args(index)), If(args(index + 1), DBNull.Value))
            Next
            Return command.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Used for updates and inserts whose row counts this code never reads.
    ''' </summary>
    Private Shared Sub ExecIn(connection As SqlConnection, transaction As SqlTransaction,
                              sql As String, ParamArray args() As Object)
        Using command As New SqlCommand(sql, connection, transaction)
            command.CommandTimeout = 120
            For index As Integer = 0 To args.Length - 2 Step 2
                command.Parameters.AddWithValue(CStr(args(index)), If(args(index + 1), DBNull.Value))
            Next
            command.ExecuteNonQuery()
        End Using
    End Sub

End Class
