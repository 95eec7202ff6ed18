' Decides what each changed branch outbox row should record next: a sealed payload, a stay with a
' reason, a void, or nothing to send. Voucher, stock-count memo and marble wage processors read
' the source header and send missing, deleted or waiting documents to Gone. Otherwise they build
' the payload once with a placeholder ref, device and stamp, hash it into a content ref, and hand
' the builder to SealOrReplace. Poke helpers bump ChangeNo on dependent outbox rows so a later
' pass rebuilds them. Ref lookups resolve links to synced rows or throw NotReadyException so the
' row waits; outcomes are tallied in _result.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports System.Text.Json.Nodes

Partial Public NotInheritable Class SilaBranchOutbox

    Partial Private NotInheritable Class Builder

        ''' <summary>
        ''' Settles a row whose document vanished, was deleted or is waiting. A sealed row with a
        ''' sequence is judged by its _bySeq entry, taken as "pending" when absent. Pending is
        ''' voided, failed drops to nothing to send, and any other state stays with
        ''' ReasonChangedAfterSending. Every branch that writes records row.ChangeNo as
        ''' BuiltChangeNo.
        ''' </summary>
        Private Sub Gone(row As Row, h As Header)
            If row.State = StateSealed AndAlso row.Seq > 0 Then
                Dim info As SilaOfflineStateInfo = Nothing
                _bySeq.TryGetValue(row.Seq, info)
                Dim st As String = If(info Is Nothing, "pending", info.State)
                If st = "pending" Then
                    If info Is Nothing OrElse Not info.Voided Then
                        ' Clamped into 0..Int32.MaxValue before CInt so the conversion cannot
                        ' overflow: a UserNo of -5 becomes 0, and 3000000000 becomes 2147483647.
                        Dim cu As Integer = CInt(Math.Max(0L, Math.Min(2147483647L, h.UserNo)))
                        Dim vr As SilaOfflineVoidResult = _store.CaptureVoid(row.Seq, VoidReason, cu, CInt(Math.Max(0L, Math.Min(2147483647L, _contract.BranchID))), Date.Now.ToString("yyyy-MM-dd", Inv), AppVersionText.Value)
                        ' A failed capture leaves the outbox row untouched and counted as not
                        ' finished, so a later pass retries it; AlreadyVoided is accepted, so a
                        ' repeated void is not an error.
                        If vr.Status <> VelratoOfflineVoidStatus.OK AndAlso vr.Status <> VelratoOfflineVoidStatus.AlreadyVoided Then
                            _result.NotFinished += 1
                            Return
                        End If
                    End If
                    ' Turning voided also bumps Gen and clears SendState and Frozen.
                    Run("UPDATE dbo.TblSilaBranchOutbox SET State = " & StateVoided.ToString(Inv) & ", Reason = NULL, Gen = Gen + 1, BuiltChangeNo = @c, SendState = NULL, Frozen = 0 " & "WHERE Family = @f AND KeyId = @k", "@c", row.ChangeNo, "@f", row.Family, "@k", row.KeyId)
                    _result.Voided += 1
                ElseIf st = "failed" Then
                    Run("UPDATE dbo.TblSilaBranchOutbox SET State = " & StateNothing.ToString(Inv) & ", Reason = NULL, Gen = Gen + 1, BuiltChangeNo = @c " & "WHERE Family = @f AND KeyId = @k", "@c", row.ChangeNo, "@f", row.Family, "@k", row.KeyId)
                    _result.NothingToSend += 1
                Else
                    Run("UPDATE dbo.TblSilaBranchOutbox SET State = " & StateStays.ToString(Inv) & ", Reason = @r, BuiltChangeNo = @c " & "WHERE Family = @f AND KeyId = @k", "@r", ReasonChangedAfterSending, "@c", row.ChangeNo, "@f", row.Family, "@k", row.KeyId)
                    _result.Stays += 1
                End If
            ElseIf row.State = StateStays AndAlso row.Seq > 0 Then
                ' A row already staying keeps its state and reason; only the built change number
                ' moves.
                Run("UPDATE dbo.TblSilaBranchOutbox SET BuiltChangeNo = @c WHERE Family = @f AND KeyId = @k", "@c", row.ChangeNo, "@f", row.Family, "@k", row.KeyId)
                _result.Stays += 1
            Else
                ' An unsealed row that was voided stays voided, and any other becomes nothing to
                ' send; both count as NothingToSend.
                Dim erasing As Boolean = row.State = StateVoided
                Run("UPDATE dbo.TblSilaBranchOutbox SET State = " & If(erasing, StateVoided, StateNothing).ToString(Inv) & ", Reason = NULL, BuiltChangeNo = @c " & "WHERE Family = @f AND KeyId = @k", "@c", row.ChangeNo, "@f", row.Family, "@k", row.KeyId)
                _result.NothingToSend += 1
            End If
        End Sub

        ''' <summary>
        ''' Marks a changed journal's owners for rebuild. The kind comes through TblSheet, 0 when
        ''' unmatched. A kind-11 journal without marble invoices is answered by
        ''' PokeOwnersOfOwnedJournal, then PokeShiftCloseOfJournal. A kind-11 journal that did own
        ''' marble invoices falls through to the general path after those are bumped.
        ''' </summary>
        Private Function PokeOwnersOfJournal(row As Row) As Boolean
            Dim kt As DataTable = Table("SELECT ISNULL(s.DocumentType, 0) Kind " & "FROM dbo.TblQaidNo q LEFT JOIN dbo.TblSheet s ON s.SheetID = q.DocumentType " & "WHERE q.QaidID = @k", "@k", row.KeyId)
            If kt.Rows.Count > 0 AndAlso Convert.ToInt32(kt.Rows(0).Item("Kind"), Inv) = 11 AndAlso Not PokeMarbleInvoiceOfJournal(row) Then
                If PokeOwnersOfOwnedJournal(row) Then Return True
                Return PokeShiftCloseOfJournal(row)
            End If
            ' Bumps invoice, receipt and financial transaction rows pointing at this QaidID, only
            ' where BuiltChangeNo equals ChangeNo, so a row already awaiting rebuild is not bumped
            ' again. The transaction update runs only if its table exists; the journal row itself
            ' then records nothing to send.
            Run("UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() " & "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblFatora f ON o.Family = 'F' AND o.KeyId = f.IDNumber " & "WHERE f.QaidID = @k AND o.BuiltChangeNo = o.ChangeNo; " & "UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() " & "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblEsal e ON o.Family = 'E' AND o.KeyId = e.IDNumber " & "WHERE e.QaidID = @k AND o.BuiltChangeNo = o.ChangeNo; " & "IF OBJECT_ID(N'dbo.TblFinancialTxn', N'U') IS NOT NULL " & "UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() " & "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblFinancialTxn v ON o.Family = 'T' AND o.KeyId = v.IDNumber " & "WHERE v.QaidID = @k AND o.BuiltChangeNo = o.ChangeNo; " & "UPDATE dbo.TblSilaBranchOutbox SET State = " & StateNothing.ToString(Inv) & ", Reason = NULL, BuiltChangeNo = @c " & "WHERE Family = 'Q' AND KeyId = @k", "@k", row.KeyId, "@c", row.ChangeNo)
            _result.NothingToSend += 1
            Return True
        End Function

        ''' <summary>
        ''' Reports whether either marble table links this journal. Each table and its QaidID column
        ''' are checked first, and the count and update go through sp_executesql, so text naming a
        ''' missing table or column is never compiled. The quotes around F are doubled because they
        ''' sit inside that string literal.
        ''' </summary>
        Private Function PokeMarbleInvoiceOfJournal(row As Row) As Boolean
            Dim poked As Boolean = False
            For Each tbl As String In {"TblMarbleAccrual", "TblMarbleWastePosting"}
                Dim tt As DataTable = Table("IF OBJECT_ID(N'dbo." & tbl & "', N'U') IS NULL OR COL_LENGTH(N'dbo." & tbl & "', N'QaidID') IS NULL SELECT CAST(0 AS bigint) N ELSE EXEC sys.sp_executesql N'SELECT COUNT_BIG(*) N FROM dbo." & tbl & " WHERE QaidID = @k', N'@k bigint', @k = @k", "@k", row.KeyId)
                If tt.Rows.Count <> 0 AndAlso Convert.ToInt64(tt.Rows(0).Item("N"), Inv) <> 0 Then
                    Run("EXEC sys.sp_executesql N'UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() " & "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblFatora f ON o.Family = ''F'' AND o.KeyId = f.IDNumber " & "JOIN dbo." & tbl & " a ON a.FatoraID = f.FatoraID AND a.DocumentType = f.DocumentType " & "WHERE a.QaidID = @k AND o.BuiltChangeNo = o.ChangeNo', N'@k bigint', @k = @k", "@k", row.KeyId)
                    poked = True
                End If
            Next
            Return poked
        End Function

        Private Sub ProcessVoucher(row As Row)
            ' MaxAccount is the larger of the header account and the highest live leg account, so
            ' one comparison with _treeMark covers every account the voucher touches. Legs counts
            ' only live lines, and only when QaidID is positive.
            Dim t As DataTable = Table("SELECT h.FinancialTxnID Id, h.DocumentType Sheet, ISNULL(h.Del, 0) Del, " &
                "ISNULL(h.DocumentWait, 0) Wait, h.QaidID, " &
                "(SELECT COUNT(*) FROM dbo.TblQaid q WHERE q.QaidID = h.QaidID AND h.QaidID > 0 AND ISNULL(q.Del, 0) = 0) Legs, " &
                "h.DocumentDate, h.SaveDate, h.SaveTime, ISNULL(h.SaveUser, 0) UserNo, " &
                "(SELECT MAX(x.v) FROM (VALUES (ISNULL(h.HeaderTreeID, 0)), " &
                "((SELECT ISNULL(MAX(q.TreeID), 0) FROM dbo.TblQaid q WHERE q.QaidID = h.QaidID AND h.QaidID > 0 AND ISNULL(q.Del, 0) = 0))) x(v)) MaxAccount, 0 MaxItem " &
                "FROM dbo.TblFinancialTxn h WHERE h.IDNumber = @k", "@k", row.KeyId)
            Dim h As New Header
            If t.Rows.Count > 0 Then
                Dim d As DataRow = t.Rows(0)
                h.Exists = True
                h.Id = VelratoBranchOutboxReader.Lng(d.Item("Id"))
                h.Sheet = VelratoBranchOutboxReader.Lng(d.Item("Sheet"))
                h.Kind = 25
                h.Deleted = VelratoBranchOutboxReader.Lng(d.Item("Del")) <> 0
                h.Waiting = VelratoBranchOutboxReader.Lng(d.Item("Wait")) <> 0
                h.QaidId = VelratoBranchOutboxReader.Lng(d.Item("QaidID"))
                h.Legs = CInt(VelratoBranchOutboxReader.Lng(d.Item("Legs")))
                h.UserNo = VelratoBranchOutboxReader.Lng(d.Item("UserNo"))
                h.MaxAccount = VelratoBranchOutboxReader.Lng(d.Item("MaxAccount"))
                h.MaxItem = 0  ' voucher carries no items
                ' The save moment falls back from SaveDate to DocumentDate to today, and the time
                ' to noon when SaveTime is null or not a TimeSpan. A voucher with a SaveDate but
                ' no SaveTime is thus stamped at 12:00 that day.
                Dim sd As Date = If(IsDBNull(d.Item("SaveDate")),
                    If(IsDBNull(d.Item("DocumentDate")), Date.Today, CDate(d.Item("DocumentDate"))), CDate(d.Item("SaveDate")))
                Dim st As TimeSpan = If(IsDBNull(d.Item("SaveTime")) OrElse Not (TypeOf d.Item("SaveTime") Is TimeSpan),
                    TimeSpan.FromHours(12), CType(d.Item("SaveTime"), TimeSpan))
                h.Saved = sd.Date.Add(st)
                h.DocDate = If(IsDBNull(d.Item("DocumentDate")), sd.Date, CDate(d.Item("DocumentDate")).Date)
            End If
            If Not h.Exists OrElse h.Deleted OrElse h.Waiting Then
                Gone(row, h)
                Return
            End If
            ' A voucher naming a journal that has no live lines yet throws NotReadyException, so
            ' the row is retried rather than built without its entry.
            If h.QaidId > 0 AndAlso h.Legs = 0 Then Throw New NotReadyException
            ' A negative _treeMark disables this check. With a mark of 500, a MaxAccount of 512
            ' makes the voucher stay with ReasonNewCard.
            If _treeMark >= 0 AndAlso h.MaxAccount > _treeMark Then
                Stay(row, ReasonNewCard)
                Return
            End If
            Dim doc As New VelratoBranchOutboxDocument() With {.Family = "T", .Kind = 25, .Sheet = h.Sheet, .Id = h.Id, .DocDate = h.DocDate, .Saved = h.Saved}
            Dim dayText As String = h.DocDate.ToString("yyyy-MM-dd", Inv)
            Dim doc_no As String = _reader.DocumentNumber(doc)
            ' Ref, device and stamp are parameters so the same content can be rendered again after
            ' hashing; SealOrReplace receives this builder together with the ref.
            Dim build As Func(Of String, String, Date, String) =
                Function(ref As String, device As String, stamp As Date) As String
                    Return VelratoBranchOutboxReader.Finish(_reader.BuildPayload(doc, "financialtxn.entry", ref, device, stamp, dayText, Nothing), "T", doc_no, True, doc.Kind)
                End Function
            ' The body is built with a placeholder ref, device and stamp, so its SHA-256, the
            ' 64-character hex ref, depends only on the content.
            Dim bodyText As String = build("0-00", "00", FixedStamp)
            ' A null body means Finish produced nothing for this document, so it stays with
            ' ReasonKind.
            If bodyText Is Nothing Then
                Stay(row, ReasonKind)
            ElseIf CompanyRefusesBody("financialtxn.entry", bodyText, CompanyVersion) Then
                Stay(row, ReasonCompanyOlder)
            Else
                Dim ref As String = VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(Encoding.UTF8.GetBytes(bodyText)))
                Dim cu As Integer = CInt(Math.Max(0L, Math.Min(2147483647L, h.UserNo)))
                SealOrReplace(row, "financialtxn.entry", build, cu, dayText, ref, h)
            End If
        End Sub

#Region "Memos"


        ''' <summary>
        ''' A memo still in draft that was never sealed (Seq not positive) just stays with
        ''' ReasonMemoDraft. A sealed memo back in draft falls through to Gone. Family J and kind 24
        ''' are fixed whatever Kind the header read.
        ''' </summary>
        Private Sub ProcessMemo(row As Row)
            Dim h As Header = ReadMemoHeader(row)
            If h.Exists AndAlso Not h.Deleted AndAlso h.Waiting AndAlso row.Seq <= 0 Then
                Stay(row, ReasonMemoDraft)
                Return
            End If
            If Not h.Exists OrElse h.Deleted OrElse h.Waiting Then
                Gone(row, h)
                Return
            End If
            Dim doc As New VelratoBranchOutboxDocument() With {.Family = "J", .Kind = 24, .Sheet = h.Sheet, .Id = h.Id, .DocDate = h.DocDate, .Saved = h.Saved}
            Dim dayText As String = h.DocDate.ToString("yyyy-MM-dd", Inv)
            Dim doc_no As String = _reader.DocumentNumber(doc)
            Dim build As Func(Of String, String, Date, String) =
                Function(ref As String, device As String, stamp As Date) As String
                    Return VelratoBranchOutboxReader.Finish(_reader.BuildPayload(doc, "stock.count.submit", ref, device, stamp, dayText, Nothing), "J", doc_no, True, doc.Kind)
                End Function
            Dim bodyText As String = build("0-00", "00", FixedStamp)
            If bodyText Is Nothing Then
                Stay(row, ReasonKind)
            ElseIf CompanyRefusesBody("stock.count.submit", bodyText, CompanyVersion) Then
                Stay(row, ReasonCompanyOlder)
            Else
                Dim ref As String = VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(Encoding.UTF8.GetBytes(bodyText)))
                Dim cu As Integer = CInt(Math.Max(0L, Math.Min(2147483647L, h.UserNo)))
                SealOrReplace(row, "stock.count.submit", build, cu, dayText, ref, h)
            End If
        End Sub

        ''' <summary>
        ''' Only SessionStatus Approved counts as not waiting, and a null status reads as Draft. A
        ''' live approved memo is dated by ApprovalDate, or SaveDate if that is null; any other memo
        ''' by SaveDate. Legs and MaxAccount are not read.
        ''' </summary>
        Private Function ReadMemoHeader(row As Row) As Header
            Dim t As DataTable = Table("SELECT m.JardSessionID Id, m.DocumentType Sheet, ISNULL(s.DocumentType, 24) Kind, " & "ISNULL(m.Del, 0) Del, CASE WHEN ISNULL(m.SessionStatus, N'Draft') <> N'Approved' THEN 1 ELSE 0 END Wait, " & "CASE WHEN ISNULL(m.SessionStatus, N'Draft') = N'Approved' AND ISNULL(m.Del, 0) = 0 " & "THEN ISNULL(m.ApprovalDate, m.SaveDate) ELSE m.SaveDate END DocDate, m.SaveDate, m.SaveTime, ISNULL(m.SaveUser, 0) UserNo " & "FROM dbo.TblItemJardMemo m LEFT JOIN dbo.TblSheet s ON s.SheetID = m.DocumentType " & "WHERE m.JardSessionID = @k", "@k", row.KeyId)
            Dim h As New Header
            ' An absent memo returns the header without Exists ever being set.
            If t.Rows.Count = 0 Then Return h
            Dim d As DataRow = t.Rows(0)
            h.Exists = True
            h.Id = VelratoBranchOutboxReader.Lng(d.Item("Id"))
            h.Sheet = VelratoBranchOutboxReader.Lng(d.Item("Sheet"))
            h.Kind = CInt(VelratoBranchOutboxReader.Lng(d.Item("Kind")))
            h.Deleted = VelratoBranchOutboxReader.Lng(d.Item("Del")) <> 0
            h.Waiting = VelratoBranchOutboxReader.Lng(d.Item("Wait")) <> 0
            h.UserNo = VelratoBranchOutboxReader.Lng(d.Item("UserNo"))
            Dim sd As Date = If(IsDBNull(d.Item("SaveDate")),
                If(IsDBNull(d.Item("DocDate")), Date.Today, CDate(d.Item("DocDate"))), CDate(d.Item("SaveDate")))
            Dim st As TimeSpan = If(IsDBNull(d.Item("SaveTime")) OrElse Not (TypeOf d.Item("SaveTime") Is TimeSpan),
                TimeSpan.FromHours(12), CType(d.Item("SaveTime"), TimeSpan))
            h.Saved = sd.Date.Add(st)
            h.DocDate = If(IsDBNull(d.Item("DocDate")), sd.Date, CDate(d.Item("DocDate")).Date)
            Return h
        End Function

        ''' <summary>
        ''' For a changed invoice, bumps the up-to-date memo rows matching its FatoraID and
        ''' DocumentType, then marks the invoice row nothing to send; it returns True on every call.
        ''' </summary>
        Private Function PokeMemoOwner(row As Row, h As Header) As Boolean
            Run("UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() " & "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblItemJardMemo m ON o.Family = 'J' AND o.KeyId = m.JardSessionID " & "WHERE m.FatoraID = @i AND m.DocumentType = @s AND o.BuiltChangeNo = o.ChangeNo; " & "UPDATE dbo.TblSilaBranchOutbox SET State = " & StateNothing.ToString(Inv) & ", Reason = NULL, BuiltChangeNo = @c " & "WHERE Family = 'F' AND KeyId = @k", "@i", h.Id, "@s", h.Sheet, "@c", row.ChangeNo, "@k", row.KeyId)
            _result.NothingToSend += 1
            Return True
        End Function

#End Region


        ''' <summary>
        ''' Marks receipts that cite an invoice for rebuild and ignores other families. A receipt
        ''' matches by FatoraType plus FatoraID or FatoraMasrofID, or, when the link table exists,
        ''' through TblEsalAndFatora. No BuiltChangeNo check is made here, and a receipt matching
        ''' both ways gains 2.
        ''' </summary>
        Private Sub PokeReceiptsOf(row As Row, h As Header)
            If row.Family <> "F" Then Return
            Dim sql As String = "UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() " &
                    "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblEsal e ON o.Family = 'E' AND o.KeyId = e.IDNumber " &
                    "WHERE ISNULL(e.FatoraType, 0) = @s AND (ISNULL(e.FatoraID, 0) = @i OR ISNULL(e.FatoraMasrofID, 0) = @i);"
            If _reader.HasLinkTable Then
                sql &= " UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() " &
                  "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblEsal e ON o.Family = 'E' AND o.KeyId = e.IDNumber " &
                  "WHERE EXISTS (SELECT 1 FROM dbo.TblEsalAndFatora x WHERE x.EsalID = e.EsalID AND x.EsalDocumentType = e.DocumentType AND x.FatoraID = @i AND x.FatoraDocumentType = @s);"
            End If
            Run(sql, "@s", h.Sheet, "@i", h.Id)
        End Sub

#Region "References resolved against synced rows"


        ''' <summary>
        ''' Resolves to the outbox ref of the newest TblFatora row for that FatoraID and sheet. No
        ''' invoice, or one at or below the watermark, gives an empty string. Only states 1 or 5
        ''' with a stored ref resolve; anything else, including no outbox row (read as 255), throws
        ''' NotReadyException.
        ''' </summary>
        Private Function InvoiceRef(sheet As Long, id As Long) As String
            Dim t As DataTable = Table("SELECT TOP(1) f.IDNumber, ISNULL(o.State, 255) State, ISNULL(o.Ref, '') Ref " & "FROM dbo.TblFatora f LEFT JOIN dbo.TblSilaBranchOutbox o ON o.Family = 'F' AND o.KeyId = f.IDNumber " & "WHERE f.FatoraID = @i AND f.DocumentType = @s ORDER BY f.IDNumber DESC", "@i", id, "@s", sheet)
            If t.Rows.Count = 0 Then Return String.Empty
            If Convert.ToInt64(t.Rows(0).Item("IDNumber"), Inv) <= _contract.FatoraWatermark Then Return String.Empty
            Dim state As Integer = Convert.ToInt32(t.Rows(0).Item("State"), Inv)
            If (state = 1 OrElse state = 5) AndAlso CStr(t.Rows(0).Item("Ref")).Length > 0 Then
                Return CStr(t.Rows(0).Item("Ref"))
            End If
            Throw New NotReadyException
        End Function

        ''' <summary>
        ''' Same rule for receipts, against TblEsal and the receipt watermark.
        ''' </summary>
        Private Function ReceiptRef(sheet As Long, id As Long) As String
            Dim t As DataTable = Table("SELECT TOP(1) e.IDNumber, ISNULL(o.State, 255) State, ISNULL(o.Ref, '') Ref " & "FROM dbo.TblEsal e LEFT JOIN dbo.TblSilaBranchOutbox o ON o.Family = 'E' AND o.KeyId = e.IDNumber " & "WHERE e.EsalID = @i AND e.DocumentType = @s ORDER BY e.IDNumber DESC", "@i", id, "@s", sheet)
            If t.Rows.Count = 0 Then Return String.Empty
            If Convert.ToInt64(t.Rows(0).Item("IDNumber"), Inv) <= _contract.EsalWatermark Then Return String.Empty
            Dim state As Integer = Convert.ToInt32(t.Rows(0).Item("State"), Inv)
            If (state = 1 OrElse state = 5) AndAlso CStr(t.Rows(0).Item("Ref")).Length > 0 Then
                Return CStr(t.Rows(0).Item("Ref"))
            End If
            Throw New NotReadyException
        End Function

#End Region

#Region "Marble daily wages"

        ''' <summary>
        ''' Returns False when the wage table is absent or has no row for this QaidID, leaving the
        ''' journal to the caller; otherwise True. The payload day comes from the save moment, no
        ''' company version check is made, and no header reaches SealOrReplace.
        ''' </summary>
        Private Function ProcessMarbleWage(row As Row) As Boolean
            Dim cnt As DataTable = Table("IF OBJECT_ID(N'dbo.TblMarbleDailyWage', N'U') IS NULL " &
                                         "SELECT CAST(0 AS int) Owned ELSE SELECT CAST(COUNT(*) AS int) Owned " &
                                         "FROM dbo.TblMarbleDailyWage WHERE QaidID = @k", "@k", row.KeyId)
            If cnt.Rows.Count = 0 OrElse Convert.ToInt32(cnt.Rows(0).Item("Owned"), Inv) = 0 Then Return False
            Dim h As Header = ReadHeader(row)
            If Not h.Exists OrElse h.Deleted OrElse h.Waiting Then
                Gone(row, h)
                Return True
            End If
            If h.Legs = 0 Then Throw New NotReadyException
            If _treeMark >= 0 AndAlso h.MaxAccount > _treeMark Then
                Stay(row, ReasonNewCard)
                Return True
            End If
            Dim docDay As String = h.Saved.ToString("yyyy-MM-dd", Inv)
            Dim doc_no As String = _reader.DocumentNumber(New VelratoBranchOutboxDocument() With {.Family = "Q", .Kind = 11, .Sheet = h.Sheet, .Id = h.Id})
            Dim build As Func(Of String, String, Date, String) =
                Function(entryRef As String, device As String, stamp As Date) As String
                    Return VelratoBranchOutboxReader.Finish(_reader.MarbleWagePayload(row.KeyId, entryRef, device, stamp, docDay), "Q", doc_no, True, 11)
                End Function
            Dim bodyText As String = build("0-00", "00", FixedStamp)
            If bodyText Is Nothing Then
                Stay(row, ReasonKind)
                Return True
            End If
            Dim ref As String = VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(Encoding.UTF8.GetBytes(bodyText)))
            Dim cp As Integer = CInt(Math.Max(0L, Math.Min(2147483647L, h.UserNo)))
            SealOrReplace(row, "marble.dailywage", build, cp, docDay, ref, Nothing)
            Return True
        End Function

#End Region

#Region "Cards and parties"

        ''' <summary>
        ''' Returns the lowercase RequestId of a card's outbox row. The mark is _treeMark for family
        ''' A, _categoryMark for G, and _itemMark otherwise. A non-positive id, a negative mark, or
        ''' a card at or below the mark gives an empty string.
        ''' </summary>
        Private Function CardRef(family As String, cardId As Long) As String
            If cardId <= 0 Then Return String.Empty
            Dim mark As Long = If(family = "A", _treeMark, If(family = "G", _categoryMark.Value, _itemMark))
            If mark < 0 OrElse cardId <= mark Then Return String.Empty
            Dim t As DataTable = Table("SELECT ISNULL(o.State, 255) State, ISNULL(LOWER(CONVERT(varchar(36), o.RequestId)), '') Ref, " &
                                       "ISNULL(o.Reason, '') Reason FROM dbo.TblSilaBranchOutbox o WHERE o.Family = @f AND o.KeyId = @k",
                                       "@f", family, "@k", cardId)
            If t.Rows.Count = 0 Then Throw New NotReadyException
            Dim state As Integer = Convert.ToInt32(t.Rows(0).Item("State"), Inv)
            If (state = 1 OrElse state = 5) AndAlso CStr(t.Rows(0).Item("Ref")).Length > 0 Then
                Return CStr(t.Rows(0).Item("Ref"))
            End If
            ' The stay reason follows the family. For family G with mark 100, card 150 in state 3
            ' with ReasonNewCard throws CardStaysException(ReasonNewCategory); any other state
            ' throws NotReadyException.
            If state = 3 AndAlso (String.Equals(CStr(t.Rows(0).Item("Reason")), ReasonNewCard, StringComparison.Ordinal) OrElse
                                  String.Equals(CStr(t.Rows(0).Item("Reason")), ReasonNewCategory, StringComparison.Ordinal)) Then
                Throw New CardStaysException(If(family = "G", ReasonNewCategory, ReasonNewCard))
            End If
            Throw New NotReadyException
        End Function

        ''' <summary>
        ''' An account newer than _treeMark is mapped to its party through BranchPartyLinkOf, and
        ''' that party's P row supplies the ref. Only ReasonNewCard makes the referring row stay.
        ''' </summary>
        Private Function PartyRefOfAccount(accountId As Long) As String
            If accountId <= 0 OrElse _treeMark < 0 OrElse accountId <= _treeMark Then Return String.Empty
            Dim partyId As Long = BranchPartyLinkOf(accountId)
            If partyId <= 0 Then Return String.Empty
            Dim t As DataTable = Table("SELECT ISNULL(o.State, 255) State, ISNULL(LOWER(CONVERT(varchar(36), o.RequestId)), '') Ref, " &
                                       "ISNULL(o.Reason, '') Reason FROM dbo.TblSilaBranchOutbox o WHERE o.Family = 'P' AND o.KeyId = @k",
                                       "@k", partyId)
            If t.Rows.Count = 0 Then Throw New NotReadyException
            Dim state As Integer = Convert.ToInt32(t.Rows(0).Item("State"), Inv)
            If (state = 1 OrElse state = 5) AndAlso CStr(t.Rows(0).Item("Ref")).Length > 0 Then
                Return CStr(t.Rows(0).Item("Ref"))
            End If
            If state = 3 AndAlso String.Equals(CStr(t.Rows(0).Item("Reason")), ReasonNewCard, StringComparison.Ordinal) Then
                Throw New CardStaysException(ReasonNewCard)
            End If
            Throw New NotReadyException
        End Function

#End Region

    End Class

End Class
