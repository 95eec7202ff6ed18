' Builds or refreshes the replayable sealed body for each outbox row, deciding whether the row
' goes to a family-specific handler, stays with a recorded reason, is deferred by throwing
' NotReadyException, or is sealed into the offline store. Process reads the document header,
' composes a body function, and renders it once with placeholder ref, device and stamp to hash the
' content. SealOrReplace then weighs that hash and the store state of any earlier entry to leave
' it unchanged, adopt a replacement, replace it, void a deposited body, or capture a new one.
' Every outcome is written to TblSilaBranchOutbox by Family and KeyId and tallied in _result,
' using the _bySeq and _byRequest state lookups. Sealing card rows also snapshots the card into
' TblSilaBranchCardBefore and bumps rows held behind new cards.
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text.Json
Imports ZaldaTor.Core

Partial Public NotInheritable Class SilaBranchOutbox

    Partial Private NotInheritable Class Builder

        ' Seals one row if needed.
        Private Sub Process(ByVal row As Row)
            ' Families with a dedicated handler return here. Any family not listed, and "Q" when
            ' neither of its two checks returns True, continues to the generic header path below.
            Select Case row.Family
                Case "A", "I"
                    ProcessCard(row)
                    Return
                Case "G"
                    ProcessCategory(row)
                    Return
                Case "P"
                    ProcessParty(row)
                    Return
                Case "T"
                    ProcessVoucher(row)
                    Return
                Case "U"
                    ProcessEdit(row)
                    Return
                Case "S", "M", "C"
                    ProcessShift(row)
                    Return
                Case "W"
                    ProcessWorkOrder(row)
                    Return
                Case "O"
                    ProcessOrderState(row)
                    Return
                Case "X"
                    ProcessOrderPrice(row)
                    Return
                Case "R", "V"
                    ProcessOwned(row)
                    Return
                Case "J"
                    ProcessMemo(row)
                    Return
                Case "Q"
                    ' OrElse short-circuits, so PokeOwnersOfJournal runs only when
                    ' ProcessMarbleWage returns False.
                    If ProcessMarbleWage(row) OrElse PokeOwnersOfJournal(row) Then Return
            End Select
            ' A header that is missing, deleted or still waiting is handed to Gone instead of
            ' being sealed.
            Dim head As Header = ReadHeader(row)
            If Not (head.Exists AndAlso Not head.Deleted AndAlso Not head.Waiting) Then
                Gone(row, head) : Return
            End If
            ' For "F" rows, kind 24 ends here when PokeMemoOwner handles it, and kind 7 with zero
            ' move lines is treated as gone.
            If row.Family = "F" AndAlso head.Kind = 24 AndAlso PokeMemoOwner(row, head) Then Return
            If row.Family = "F" AndAlso head.Kind = 7 AndAlso head.MoveLines = 0 Then
                Gone(row, head) : Return
            End If
            Dim kindName As String = Nothing
            ' A kind with no entry in KindNames cannot be named in the payload, so the row stays
            ' with ReasonKind.
            If Not VelratoBranchOutboxReader.KindNames.TryGetValue(head.Kind, kindName) Then
                Stay(row, ReasonKind) : Return
            End If
            ' NotReadyException marks the row as not ready: a busy header, a QaidId with no legs,
            ' or a "Q" row with no legs.
            If head.Busy OrElse (head.QaidId > 0 AndAlso head.Legs = 0) OrElse
               (row.Family = "Q" AndAlso head.Legs = 0) Then Throw New NotReadyException()
            ' A held "F" row is not ready while HeldByEarlierDocument reports an earlier document.
            If row.Family = "F" AndAlso HeldByEarlierDocument(row) Then Throw New NotReadyException()
            ' A negative _treeMark turns this check off. With _treeMark 500 and MaxAccount 512,
            ' the row stays with ReasonNewCard until PokeHeldBehindCards reopens it.
            If row.Family = "Q" AndAlso _treeMark >= 0 AndAlso head.MaxAccount > _treeMark Then
                Stay(row, ReasonNewCard) : Return
            End If
            Dim doc As New VelratoBranchOutboxDocument With {
                .Family = row.Family, .Kind = head.Kind, .Sheet = head.Sheet, .Id = head.Id,
                .DocDate = head.DocDate, .Saved = head.Saved}
            ' "Q" rows are dated by the Saved time, all others by DocDate, always formatted
            ' yyyy-MM-dd with the invariant culture.
            Dim sendDate As String =
                (If(row.Family = "Q", head.Saved, head.DocDate)).ToString("yyyy-MM-dd", Inv)
            Dim docNo As String = _reader.DocumentNumber(doc)
            Dim shiftRef As String = Nothing
            Dim shiftId As Long = 0
            DocumentShift(row, head, shiftRef, shiftId)
            ' Only ref, device and capture time vary per store entry. Everything else comes from
            ' this header, so one function serves hashing, capture, replacement and the comparison
            ' in Adopt.
            Dim body As Func(Of String, String, Date, String) =
                Function(ref As String, dev As String, capturedUtc As Date) _
                    WithShift(VelratoBranchOutboxReader.Finish(WithWorkOrderFields(
                        _reader.BuildPayload(doc, kindName, ref, dev, capturedUtc, sendDate, Nothing), doc),
                        row.Family, docNo, True, head.Kind), shiftRef, shiftId)
            ' The fixed placeholder ref "0-00", device "00" and FixedStamp make this render depend
            ' only on document content, so the hash changes only when the content does. Nothing
            ' returned means the kind cannot be rendered, so the row stays with ReasonKind.
            Dim shapeJson As String = body("0-00", "00", FixedStamp)
            If shapeJson Is Nothing Then
                Stay(row, ReasonKind) : Return
            End If
            ' Both company checks run before any store call, so a refused body or waste shape
            ' never reaches the offline store.
            If CompanyRefusesBody(kindName, shapeJson, CompanyVersion) Then
                Stay(row, ReasonCompanyOlder) : Return
            End If
            If CompanyRefusesWaste(kindName, _reader, doc, CompanyVersion) Then
                Stay(row, ReasonCompanyOlder) : Return
            End If
            ' The hash is the hex of SHA-256 over the UTF-8 bytes of the shape JSON. SealOrReplace
            ' compares it with row.Hash ignoring case.
            Dim hash As String = VelratoOfflineCrypto.ToHex(
                VelratoOfflineCrypto.Sha256Bytes(System.Text.Encoding.UTF8.GetBytes(shapeJson)))
            ' The clamp keeps CInt from overflowing: -5 becomes 0, and 3000000000 becomes
            ' 2147483647.
            Dim userNo As Integer =
                CInt(Math.Max(0L, Math.Min(2147483647L, head.UserNo)))
            ' When KeepsSentBody returns True, sealing is skipped, but NoteOrderState still runs
            ' for the row.
            If Not KeepsSentBody(row, hash) Then
                SealOrReplace(row, kindName, body, userNo, sendDate, hash, head)
            End If
            NoteOrderState(row, head)
        End Sub

        ' Seals the sending document or replaces earlier sent body before resealing.
        Private Sub SealOrReplace(ByVal row As Row, ByVal kindName As String,
                                  ByVal body As Func(Of String, String, Date, String),
                                  ByVal userNo As Integer, ByVal localDate As String,
                                  ByVal hash As String, ByVal owner As Header)
            ' The kind refusal is checked before anything touches the store or the outbox row.
            If CompanyRefusesKind(kindName, CompanyVersion) Then
                Stay(row, ReasonCompanyOlder) : Return
            End If
            ' BranchID gets the same 0 to Int32.MaxValue clamp as UserNo, so CInt cannot overflow.
            Dim myBranch As Integer =
                CInt(Math.Max(0L, Math.Min(2147483647L, _contract.BranchID)))
            Dim device As String = _store.Device.DeviceCode
            ' payloadFor adapts body to the store's callback. The store supplies the sequence and
            ' capture time, the ref comes from SealedEntryRef(refSeq), and the device code is
            ' fixed for this call.
            Dim payloadFor As Func(Of Long, Date, String) =
                Function(refSeq As Long, capturedUtc As Date) _
                    body(SealedEntryRef(refSeq), device, capturedUtc)
            ' Only rows that are already sealed or staying, and that have a store sequence, can
            ' have an earlier entry. Every other row falls through to a first capture at its
            ' current Gen.
            If row.State = StateSealed OrElse row.State = StateStays Then
                If row.Seq > 0 Then
                    Dim old As SilaOfflineStateInfo = Nothing
                    _bySeq.TryGetValue(row.Seq, old)
                    ' A failed earlier entry is never kept, even when the hash matches.
                    Dim replaceFailedEntry As Boolean =
                        old IsNot Nothing AndAlso old.State = "failed"
                    ' Same content, no void under way, and not failed: the row is only re-marked
                    ' sealed, and BuiltChangeNo records that this change was built.
                    If String.Equals(row.Hash, hash, StringComparison.OrdinalIgnoreCase) AndAlso
                       row.VoidSeq = 0 AndAlso Not replaceFailedEntry Then
                        Run("UPDATE dbo.TblSilaBranchOutbox SET State = " & StateSealed.ToString(Inv) &
                            ", Reason = NULL, BuiltChangeNo = @c " &
                            "WHERE Family = @f AND KeyId = @k", "@c", row.ChangeNo,
                            "@f", row.Family, "@k", row.KeyId)
                        _result.Unchanged += 1 : Return
                    End If
                    ' This is the same lookup as old, and a sequence with no known state is
                    ' treated as pending.
                    Dim head As SilaOfflineStateInfo = Nothing
                    _bySeq.TryGetValue(row.Seq, head)
                    Dim outcome As String = If(head Is Nothing, "pending", head.State)
                    ' For a pending entry, a replacement the store already holds is adopted first.
                    ' Otherwise the entry is replaced in place unless it is voided, and any status
                    ' other than Ok defers the row.
                    If outcome = "pending" Then
                        Dim replacement As SilaOfflineStateInfo = _store.FindReplacement(row.Seq)
                        If replacement IsNot Nothing Then
                            Adopt(row, replacement.Seq, replacement.Ref, replacement.RequestId,
                                  body, hash, row.Gen)
                            PokeReceiptsOf(row, owner)
                            _result.Replaced += 1 : Return
                        End If
                        If head Is Nothing OrElse Not head.Voided Then
                            Dim res As SilaOfflineReplaceResult = _store.Replace(
                                row.Seq, kindName, payloadFor, userNo, myBranch,
                                localDate, AppVersionText.Value)
                            If res.Status <> VelratoOfflineReplaceStatus.Ok Then Throw New NotReadyException()
                            MarkSealed(row, res.Entry.Seq, res.Entry.Ref, res.Entry.RequestId,
                                       hash, row.Gen)
                            PokeReceiptsOf(row, owner)
                            _result.Replaced += 1 : Return
                        End If
                        ' A voided pending entry gets Gen + 1, so RequestIdFor yields a request id
                        ' different from the voided entry's.
                        CaptureNew(row, kindName, body, payloadFor, userNo, myBranch,
                                   localDate, hash, row.Gen + 1)
                        PokeReceiptsOf(row, owner)
                        Return
                    End If
                    ' A failed entry is superseded by a fresh capture under the next generation.
                    If outcome = "failed" Then
                        CaptureNew(row, kindName, body, payloadFor, userNo, myBranch,
                                   localDate, hash, row.Gen + 1)
                        PokeReceiptsOf(row, owner)
                        Return
                    End If
                    ' A deposited body, or a void already started for this row, can only be
                    ' changed by voiding it first.
                    If outcome = "deposited" OrElse row.VoidSeq > 0 Then
                        ReplaceDeposited(row, kindName, body, payloadFor, userNo, myBranch,
                                         localDate, hash, owner)
                        Return
                    End If
                    ' Any other store outcome means the body changed after sending and cannot be
                    ' replaced here, so the row stays with ReasonChangedAfterSending.
                    Run("UPDATE dbo.TblSilaBranchOutbox SET State = " & StateStays.ToString(Inv) &
                        ", Reason = @r, BuiltChangeNo = @c " &
                        "WHERE Family = @f AND KeyId = @k", "@r", ReasonChangedAfterSending,
                        "@c", row.ChangeNo, "@f", row.Family, "@k", row.KeyId)
                    _result.Stays += 1 : Return
                End If
            End If
            ' A first capture keeps the row's current Gen.
            CaptureNew(row, kindName, body, payloadFor, userNo, myBranch,
                       localDate, hash, row.Gen)
        End Sub

        ' Captures one fresh replayable body.
        Private Sub CaptureNew(ByVal row As Row, ByVal kindName As String,
                               ByVal body As Func(Of String, String, Date, String),
                               ByVal payloadFor As Func(Of Long, Date, String),
                               ByVal userNo As Integer, ByVal branchId As Integer,
                               ByVal localDate As String, ByVal hash As String, ByVal generation As Integer)
            ' The request id is derived from SeedStamp, family, key id and generation, so
            ' rebuilding the same generation yields the same id.
            Dim requestId As String = RequestIdFor(_contract.SeedStamp, row.Family, row.KeyId, generation)
            Dim existing As SilaOfflineStateInfo = Nothing
            ' If the store already has an entry under this request id, it is adopted instead of
            ' capturing a second entry for the same id.
            If _byRequest.TryGetValue(requestId, existing) Then
                Adopt(row, existing.Seq, existing.Ref, requestId, body, hash, generation)
            Else
                Dim res As SilaOfflineCaptureResult = _store.CaptureWith(
                    kindName, payloadFor, requestId, userNo, branchId, localDate, AppVersionText.Value)
                MarkSealed(row, res.Entry.Seq, res.Entry.Ref, requestId, hash, generation)
            End If
            ' Sealed is counted whether the entry was adopted or newly captured.
            _result.Sealed += 1
        End Sub

        ' Voids a body the company already deposited and captures a new one once the void is done.
        Private Sub ReplaceDeposited(ByVal row As Row, ByVal kindName As String,
                                     ByVal body As Func(Of String, String, Date, String),
                                     ByVal payloadFor As Func(Of Long, Date, String),
                                     ByVal userNo As Integer, ByVal branchId As Integer,
                                     ByVal localDate As String, ByVal hash As String, ByVal h As Header)
            ' VoidSeq 0 means no void has been captured yet for this row.
            If row.VoidSeq = 0 Then
                Dim vd As SilaOfflineVoidResult = _store.CaptureVoid(
                    row.Seq, VoidAfterDepositReason, userNo, branchId, localDate,
                    AppVersionText.Value)
                ' After a successful void, VoidSeq is saved and the states are reloaded. The
                ' exception then defers the row until the void's outcome is known.
                If vd.Status = VelratoOfflineVoidStatus.Ok Then
                    Run("UPDATE dbo.TblSilaBranchOutbox SET VoidSeq = @v " &
                        "WHERE Family = @f AND KeyId = @k", "@v", vd.Entry.Seq,
                        "@f", row.Family, "@k", row.KeyId)
                    LoadStates() : Throw New NotReadyException()
                ElseIf vd.Status <> VelratoOfflineVoidStatus.AlreadyVoided Then
                    Throw New NotReadyException()
                Else
                    ' For AlreadyVoided, the void sequence is recovered from the outbox table.
                    ' With none recorded (NULL reads as 0), the row is deferred.
                    Dim dt As DataTable = Table(
                        "SELECT ISNULL(VoidSeq, 0) AS V FROM dbo.TblSilaBranchOutbox " &
                        "WHERE Family = @f AND KeyId = @k", "@f", row.Family,
                        "@k", row.KeyId)
                    If dt.Rows.Count = 0 OrElse Convert.ToInt64(dt.Rows(0)("V"), Inv) <= 0 Then
                        Throw New NotReadyException()
                    End If
                    row.VoidSeq = Convert.ToInt64(dt.Rows(0)("V"), Inv)
                End If
            End If
            ' The void's state comes from the cached states first, falling back to the store.
            Dim voidState As SilaOfflineStateInfo = Nothing
            If Not _bySeq.TryGetValue(row.VoidSeq, voidState) Then
                voidState = _store.GetState(row.VoidSeq)
            End If
            If voidState Is Nothing Then Throw New NotReadyException()
            ' A void that is still pending or deposited is unfinished, so the row is deferred.
            If voidState.State = "pending" OrElse voidState.State = "deposited" Then
                Throw New NotReadyException()
            End If
            If voidState.State = "done" Then
                ' Only a done void with one of these two result codes frees the row. VoidSeq is
                ' cleared before capturing the new body at Gen + 1.
                If String.Equals(voidState.ResultCode, "desktop.void", StringComparison.Ordinal) OrElse
                   String.Equals(voidState.ResultCode, "WEB_DESKTOP_VOID_TARGET_MISSING", StringComparison.Ordinal) Then
                    Run("UPDATE dbo.TblSilaBranchOutbox SET VoidSeq = NULL " &
                        "WHERE Family = @f AND KeyId = @k", "@f", row.Family, "@k", row.KeyId)
                    CaptureNew(row, kindName, body, payloadFor, userNo, branchId,
                        localDate, hash, row.Gen + 1)
                    PokeReceiptsOf(row, h)
                    Return
                End If
            End If
            ' Any other settled void outcome leaves the row staying with
            ' ReasonChangedAfterSending.
            Run("UPDATE dbo.TblSilaBranchOutbox SET State = " & StateStays.ToString(Inv) &
                ", Reason = @r, BuiltChangeNo = @c " &
                "WHERE Family = @f AND KeyId = @k", "@r", ReasonChangedAfterSending,
                "@c", row.ChangeNo, "@f", row.Family, "@k", row.KeyId)
            _result.Stays += 1
        End Sub

        ' Adopts the body already stored under this entry.
        Private Sub Adopt(ByVal row As Row, ByVal seq As Long, ByVal ref As String,
                          ByVal requestId As String, ByVal body As Func(Of String, String, Date, String),
                          ByVal hash As String, ByVal generation As Integer)
            ' The stored payload is re-rendered with the stored ref, device and capture time. An
            ' exact ordinal match shows the entry already holds this body, so the row is fully
            ' sealed.
            Dim stored As SilaOfflineStoredEntry = _store.ReadEntry(seq)
            If stored IsNot Nothing AndAlso String.Equals(
               body(stored.Entry.Ref, stored.Entry.Device, stored.Entry.CapturedUtc),
               stored.Entry.Payload, StringComparison.Ordinal) Then
                MarkSealed(row, seq, ref, requestId, hash, generation) : Return
            End If
            ' Otherwise the entry is still linked, but Hash is blanked. The hex hash computed on
            ' the next pass cannot equal it, so the row goes through replacement again.
            ' BuiltChangeNo and VoidSeq are left as they were.
            Run("UPDATE dbo.TblSilaBranchOutbox SET State = " & StateSealed.ToString(Inv) &
                ", Reason = NULL, Seq = @q, Ref = @r, RequestId = @i, Hash = '', " &
                "Gen = @g, SendState = 'pending', ResultCode = NULL, Frozen = 0 " &
                "WHERE Family = @f AND KeyId = @k", "@q", seq, "@r", ref,
                "@i", Guid.Parse(requestId), "@g", generation,
                "@f", row.Family, "@k", row.KeyId)
        End Sub

        ' Records the sealed body.
        Private Sub MarkSealed(ByVal row As Row, ByVal seq As Long, ByVal ref As String,
                               ByVal requestId As String, ByVal hash As String,
                               ByVal generation As Integer)
            ' Sealing resets the send state to pending and clears ResultCode, Frozen and VoidSeq,
            ' so a finished void no longer steers the row into ReplaceDeposited.
            Run("UPDATE dbo.TblSilaBranchOutbox SET State = " & StateSealed.ToString(Inv) &
                ", Reason = NULL, Seq = @q, Ref = @r, RequestId = @i, Hash = @h, Gen = @g, " &
                "BuiltChangeNo = @c, SendState = 'pending', ResultCode = NULL, Frozen = 0, VoidSeq = NULL " &
                "WHERE Family = @f AND KeyId = @k", "@q", seq, "@r", ref,
                "@i", Guid.Parse(requestId), "@h", hash, "@g", generation,
                "@c", row.ChangeNo,
                "@f", row.Family, "@k", row.KeyId)
            ' Card families refresh their snapshot before reopening held rows, while "G" and "P"
            ' only reopen them.
            If row.Family = "A" OrElse row.Family = "I" Then
                RefreshCardSnapshot(row)
                PokeHeldBehindCards()
            ElseIf row.Family = "G" OrElse row.Family = "P" Then
                PokeHeldBehindCards()
            End If
        End Sub

        ' Reopens rows held for a later step.
        Private Sub PokeHeldBehindCards()
            ' Only staying rows held for ReasonNewCard or ReasonNewCategory with BuiltChangeNo
            ' equal to ChangeNo are touched. With ChangeNo 4 and BuiltChangeNo 4, ChangeNo becomes
            ' 5, and the row no longer looks built.
            Run("UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() " &
                "FROM dbo.TblSilaBranchOutbox o " &
                "WHERE o.State = " & StateStays.ToString(Inv) & " AND o.BuiltChangeNo = o.ChangeNo " &
                "AND o.Reason IN (@r, @c)", "@r", ReasonNewCard, "@c", ReasonNewCategory)
        End Sub

        ' Stores a card snapshot for the next payment.
        Private Sub RefreshCardSnapshot(ByVal row As Row)
            Try
                ' First throws when no spec matches the family. The catch below traces that like
                ' any other failure.
                Dim spec As CardTableSpec =
                    CardSpecs.First(Function(s) s.Family = row.Family)
                Dim card As DataTable =
                    Table("SELECT * FROM dbo." & spec.Table & " WHERE " & spec.Key &
                          " = @k", "@k", row.KeyId)
                ' A card row that no longer exists leaves the previous snapshot in place.
                If card.Rows.Count = 0 Then Return
                ' The card table's actual column names let SnapshotEntries choose which entries
                ' apply.
                Dim ownColumns As New List(Of String)
                For Each column As DataColumn In card.Columns
                    ownColumns.Add(column.ColumnName)
                Next
                Dim entries As KeyValuePair(Of String, String)() =
                    SnapshotEntries(spec, ownColumns)
                ' Old snapshot rows for this card are deleted first, so each refresh replaces the
                ' set rather than adding duplicates.
                Run("DELETE FROM dbo.TblSilaBranchCardBefore " &
                    "WHERE Family = @f AND CardId = @k", "@f", row.Family, "@k", row.KeyId)
                For Each scalar As KeyValuePair(Of String, String) In entries
                    ' Each entry's Value is an SQL expression evaluated against the card table
                    ' aliased as d, and its Key is the stored name.
                    Dim rawCell As Object = ScalarOf("SELECT " & scalar.Value &
                        " FROM dbo." & spec.Table & " d WHERE d." & spec.Key &
                        " = @k", "@k", row.KeyId)
                    ' A missing or NULL cell is stored as Nothing, and anything else as invariant
                    ' text.
                    Dim cell As String = If(rawCell Is Nothing OrElse IsDBNull(rawCell),
                        Nothing, Convert.ToString(rawCell, Inv))
                    Run("INSERT dbo.TblSilaBranchCardBefore (Family, CardId, Name, ValueTxt) " &
                        "VALUES (@f, @k, @n, @v)", "@f", row.Family, "@k", row.KeyId,
                        "@n", scalar.Key, "@v", cell)
                Next
                ' "I" rows also store their unit and barcode text, plus the image bytes when an
                ' ItemImage column exists and the spec names a binary column.
                If row.Family = "I" Then
                    Dim unitsText As String = UnitsSnapshotText(row.KeyId)
                    Run("INSERT dbo.TblSilaBranchCardBefore (Family, CardId, Name, ValueTxt) " &
                        "VALUES (@f, @k, N'units', @v)", "@f", row.Family, "@k", row.KeyId,
                        "@v", unitsText)
                    Dim barcodesText As String = BarcodesSnapshotText(row.KeyId)
                    Run("INSERT dbo.TblSilaBranchCardBefore (Family, CardId, Name, ValueTxt) " &
                        "VALUES (@f, @k, N'barcodes', @v)", "@f", row.Family, "@k", row.KeyId,
                        "@v", barcodesText)
                    If ownColumns.Contains("ItemImage", StringComparer.OrdinalIgnoreCase) AndAlso
                       spec.BinaryColumn IsNot Nothing Then
                        Dim rawImage As Object = ScalarOf("SELECT " & spec.BinaryColumn &
                            " FROM dbo." & spec.Table & " WHERE " & spec.Key & " = @k",
                            "@k", row.KeyId)
                        Run("INSERT dbo.TblSilaBranchCardBefore (Family, CardId, Name, ValueBin) " &
                            "VALUES (@f, @k, N'image', @v)", "@f", row.Family, "@k", row.KeyId,
                            "@v", If(rawImage Is Nothing OrElse IsDBNull(rawImage),
                            DirectCast(DBNull.Value, Object), rawImage))
                    End If
                End If
            Catch ex As Exception When TypeOf ex IsNot OutOfMemoryException
                ' Any failure except OutOfMemoryException is only traced by exception type name,
                ' so sealing still completes.
                Trace.WriteLine(
                    "Branch card snapshot refresh: " & ex.GetType().Name)
            End Try
        End Sub

        ' Writes the item's unit rows as text for the card snapshot.
        Private Function UnitsSnapshotText(ByVal itemId As Long) As String
            ' Each unit becomes one LF-terminated line, ordered by UnitID: id|name|factor|price|D.
            ' Unit 3 "Box" with 12 and 1.5, flagged 1, gives "3|Box|12.000|1.500|1". SQL fixes
            ' three decimals, so the text stays stable, and an item with no units yields an empty
            ' string.
            Dim sb As New System.Text.StringBuilder()
            For Each u As DataRow In Table(
                "SELECT UnitID, RTRIM(CONVERT(nvarchar(max), ISNULL(UnitName, N''))) UnitName, " &
                "CONVERT(nvarchar(40), CONVERT(decimal(19,3), ISNULL(UnitKmia, 0))) Factor, " &
                "CONVERT(nvarchar(40), CONVERT(decimal(19,3), ISNULL(UnitSar, 0))) Price, " &
                "CONVERT(nvarchar(1), ISNULL(UnitDefult, 0)) D " &
                "FROM dbo.TblUnity WHERE ItemID = @i ORDER BY UnitID",
                "@i", itemId).Rows
                sb.Append(VelratoBranchOutboxReader.Lng(u("UnitID")).ToString(Inv)).Append("|"c)
                sb.Append(Convert.ToString(u("UnitName"), Inv)).Append("|"c)
                sb.Append(Convert.ToString(u("Factor"), Inv)).Append("|"c)
                sb.Append(Convert.ToString(u("Price"), Inv)).Append("|"c)
                sb.Append(Convert.ToString(u("D"), Inv)).Append(ControlChars.Lf)
            Next
            Return sb.ToString()
        End Function

        ' Keeps a row until the next tick.
        Private Sub Stay(ByVal row As Row, ByVal reason As String)
            ' Recording BuiltChangeNo with the reason is what lets PokeHeldBehindCards find this
            ' row when its reason is ReasonNewCard or ReasonNewCategory.
            Run("UPDATE dbo.TblSilaBranchOutbox SET State = " & StateStays.ToString(Inv) &
                ", Reason = @r, BuiltChangeNo = @c " &
                "WHERE Family = @f AND KeyId = @k", "@r", reason, "@c", row.ChangeNo,
                "@f", row.Family, "@k", row.KeyId)
            _result.Stays += 1
        End Sub

    End Class

End Class
