' Builds outbox captures for edited or deleted documents and for user shifts. ProcessEdit decodes
' the edit key, reads the touch row stored before the change, and re-reads the document header. It
' then marks the row as having nothing to send, parks it with a reason, throws NotReadyException,
' or seals a delete or edit body through SealEdit. Shift rows go by family to the open, join or
' close handlers and are sealed through SealShift. ShiftRefOf and DocumentShift share the shift
' marks, which ReadShiftMarks loads once per builder, to decide whether a shift is referred to by
' its id or by its own outbox Ref.
Imports System.Text
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaBranchOutbox

    Partial Private NotInheritable Class Builder

#Region "Edit"

        ''' <summary>
        ''' Reads a "T" header from TblFinancialTxn by the row's KeyId. Legs counts live TblQaid
        ''' lines of the linked journal, and only when QaidID &gt; 0. MaxAccount is the larger of
        ''' the header tree id and the highest tree id on those lines. With no matching record it
        ''' returns a Header whose Exists is False. Kind is fixed at 25 and MaxItem at 0 for this
        ''' family.
        ''' </summary>
        Private Function ReadVoucherHeader(src As Row) As Header
            Dim stored = Table(
                "SELECT h.FinancialTxnID Id, h.DocumentType Sheet, ISNULL(h.Del, 0) Del," &
                " ISNULL(h.DocumentWait, 0) Wait, h.QaidID, (SELECT COUNT(*) FROM dbo.TblQaid q" &
                " WHERE q.QaidID = h.QaidID AND h.QaidID > 0 AND ISNULL(q.Del, 0) = 0) Legs," &
                " h.DocumentDate, h.SaveDate, h.SaveTime, ISNULL(h.SaveUser, 0) UserNo," &
                " (SELECT MAX(x.v) FROM (VALUES (ISNULL(h.HeaderTreeID, 0))," &
                " ((SELECT ISNULL(MAX(q.TreeID), 0) FROM dbo.TblQaid q" &
                " WHERE q.QaidID = h.QaidID AND h.QaidID > 0 AND ISNULL(q.Del, 0) = 0))) x(v))" &
                " MaxAccount FROM dbo.TblFinancialTxn h WHERE h.IDNumber = @k", "@k", src.KeyId)
            Dim h As New Header
            If stored.Rows.Count = 0 Then Return h
            Dim r = stored.Rows(0)
            h.Exists = True
            h.Id = VelratoBranchOutboxReader.Lng(r("Id"))
            h.Sheet = VelratoBranchOutboxReader.Lng(r("Sheet"))
            h.Kind = 25
            h.Deleted = VelratoBranchOutboxReader.Lng(r("Del")) <> 0L
            h.Waiting = VelratoBranchOutboxReader.Lng(r("Wait")) <> 0L
            h.QaidId = VelratoBranchOutboxReader.Lng(r("QaidID"))
            h.Legs = CInt(VelratoBranchOutboxReader.Lng(r("Legs")))
            h.UserNo = VelratoBranchOutboxReader.Lng(r("UserNo"))
            h.MaxAccount = VelratoBranchOutboxReader.Lng(r("MaxAccount"))
            h.MaxItem = 0
            ' The save date falls back from SaveDate to DocumentDate to today. With SaveDate and
            ' SaveTime both null, Saved becomes DocumentDate at 12:00.
            Dim sd As Date = If(IsDBNull(r("SaveDate")),
                If(IsDBNull(r("DocumentDate")), Date.Today, CDate(r("DocumentDate"))), CDate(r("SaveDate")))
            ' A SaveTime that is null, or that comes back as any type other than TimeSpan, is
            ' replaced by noon.
            Dim st As TimeSpan = If(IsDBNull(r("SaveTime")) OrElse Not TypeOf r("SaveTime") Is TimeSpan,
                TimeSpan.FromHours(12), CType(r("SaveTime"), TimeSpan))
            h.Saved = sd.Date.Add(st)
            ' DocDate drops the time part; when DocumentDate is null it reuses the date chosen for
            ' Saved.
            h.DocDate = If(IsDBNull(r("DocumentDate")), sd.Date, CDate(r("DocumentDate")).Date)
            Return h
        End Function

        ''' <summary>
        ''' Picks the user to credit for a change from the family's header table: Q reads TblQaidNo
        ''' by QaidID, F reads TblFatora, E reads TblEsal, and any other family reads
        ''' TblFinancialTxn by IDNumber. A positive DeleteUser wins only when deleting, then a
        ''' positive EditUser, then SaveUser. Zero, null or no record returns fallback. For example,
        ''' deleting with DeleteUser 0 and EditUser 7 gives 7.
        ''' </summary>
        Private Function ChangeUser(family As Char, key As Long, deleting As Boolean,
                                    fallback As Long) As Long
            Dim tbl As String = If(family = "F"c, "TblFatora",
                If(family = "E"c, "TblEsal",
                If(family = "Q"c, "TblQaidNo", "TblFinancialTxn")))
            Dim col As String = If(family = "Q"c, "QaidID", "IDNumber")
            Dim v As Object = ScalarOf(
                "SELECT CASE WHEN @d = 1 AND ISNULL(DeleteUser, 0) > 0 THEN DeleteUser" &
                " WHEN ISNULL(EditUser, 0) > 0 THEN EditUser ELSE ISNULL(SaveUser, 0) END" &
                " FROM dbo." & tbl & " WHERE " & col & " = @k",
                "@d", If(deleting, 1, 0), "@k", key)
            Dim n As Long = If(v Is Nothing OrElse IsDBNull(v), 0L, Convert.ToInt64(v, Inv))
            Return If(n > 0L, n, fallback)
        End Function

        ''' <summary>
        ''' Seals a body under kindName, taking the void-and-recapture path only when the row is
        ''' sealed with a sequence and _bySeq holds a pending, non-voided capture of another kind.
        ''' Every other case goes to SealOrReplace. On recapture, the body receives SealedEntryRef
        ''' of the new sequence as its superseded argument and the store's device code as identity.
        ''' </summary>
        Private Sub SealEdit(row As Row, kindName As String, body As Func(Of String, String, Date, String),
                             userNo As Integer, localDate As String, hash As String)
            Dim output = body
            ' A pending capture of a different kind (an edit turning into a delete or back) cannot
            ' be replaced in place. It is voided first and the new body is captured anew with Gen + 1.
            If row.State = StateSealed AndAlso row.Seq > 0L Then
                Dim prior As SilaOfflineStateInfo = Nothing
                _bySeq.TryGetValue(row.Seq, prior)
                If prior IsNot Nothing AndAlso Not prior.Voided AndAlso prior.State = "pending" _
                        AndAlso Not String.Equals(prior.Kind, kindName, StringComparison.Ordinal) Then
                    ' The branch id is clamped into the Integer range, so -3 becomes 0 and
                    ' anything above Integer.MaxValue becomes Integer.MaxValue.
                    Dim deviceNo As Integer =
                        CInt(Math.Max(0L, Math.Min(CLng(Integer.MaxValue), _contract.BranchID)))
                    Dim vr = _store.CaptureVoid(row.Seq, VoidReason, userNo, deviceNo,
                                                localDate, AppVersionText.Value)
                    ' Any void result other than Ok or AlreadyVoided counts the row as not
                    ' finished and leaves its capture untouched.
                    If vr.Status <> VelratoOfflineVoidStatus.Ok AndAlso vr.Status <> VelratoOfflineVoidStatus.AlreadyVoided Then
                        _result.NotFinished += 1
                        Return
                    End If
                    ' States are reloaded so _bySeq reflects the void before the new capture is
                    ' made.
                    LoadStates()
                    Dim device = _store.Device.DeviceCode
                    CaptureNew(row, kindName, output,
                               Function(newSeq As Long, stamp As Date) output(SealedEntryRef(newSeq), device, stamp),
                               userNo, deviceNo, localDate, hash, row.Gen + 1)
                    Return
                End If
            End If
            SealOrReplace(row, kindName, output, userNo, localDate, hash, Nothing)
        End Sub

        ''' <summary>
        ''' Handles one edit row. Its KeyId is split by EditKeyParts into the document family and
        ''' key, and every later read uses those parts.
        ''' </summary>
        Private Sub ProcessEdit(row As Row)
            Dim family As Char = "F"c
            Dim key As Long = 0L
            SilaBranchOutbox.EditKeyParts(row.KeyId, family, key)
            ' When the touch table does not exist, the query returns zero rows with the same
            ' columns, so that case follows the no-touch path below.
            Dim tt = Table(
                "IF OBJECT_ID(N'dbo.TblSilaBranchSeedTouch', N'U') IS NULL " &
                "SELECT TOP(0) CAST('' AS char(1)) Action, CAST('' AS char(64)) BeforePrint, " &
                "CAST(0 AS bigint) CompanyKey, CAST(0 AS bigint) UserNo, CAST(0 AS bigint) SheetID, " &
                "CAST(N'' AS nvarchar(60)) DocNumber, CAST(NULL AS bit) WasWaiting ELSE " &
                "SELECT Action, BeforePrint, ISNULL(CompanyKey, 0) CompanyKey, UserNo, " &
                "ISNULL(SheetID, 0) SheetID, ISNULL(DocNumber, N'') DocNumber, WasWaiting " &
                "FROM dbo.TblSilaBranchSeedTouch WHERE Family = @f AND HeaderKey = @k",
                "@f", family.ToString(), "@k", key)
            ' With no touch record, the row is set to state 2 with BuiltChangeNo equal to its
            ' ChangeNo and counted as nothing to send.
            If tt.Rows.Count = 0 Then
                Run("UPDATE dbo.TblSilaBranchOutbox SET State = 2, Reason = NULL, BuiltChangeNo = @c " &
                    "WHERE Family = @f AND KeyId = @k",
                    "@c", row.ChangeNo, "@f", row.Family, "@k", row.KeyId)
                _result.NothingToSend += 1
                Return
            End If
            ' BeforePrint is trimmed and lower-cased so the ordinal comparison with the recomputed
            ' print below can match.
            Dim beforeHash As String = Convert.ToString(tt.Rows(0)("BeforePrint"), Inv).Trim().ToLowerInvariant()
            Dim touchCo As Long = Convert.ToInt64(tt.Rows(0)("CompanyKey"), Inv)
            ' A null touch user becomes -1 so that ChangeUser is consulted later; a stored 0 is
            ' kept.
            Dim touchUser As Long = If(IsDBNull(tt.Rows(0)("UserNo")), -1L, Convert.ToInt64(tt.Rows(0)("UserNo"), Inv))
            Dim touchSheet As Long = Convert.ToInt64(tt.Rows(0)("SheetID"), Inv)
            Dim touchNumber As String = Convert.ToString(tt.Rows(0)("DocNumber"), Inv).Trim()
            ' True only when WasWaiting is non-null and false; a null value gives False.
            Dim wasUnapproved As Boolean = Not IsDBNull(tt.Rows(0)("WasWaiting")) _
                       AndAlso Not Convert.ToBoolean(tt.Rows(0)("WasWaiting"), Inv)
            Dim current As Header
            ' A copy of the row whose Family and KeyId are the decoded document family and key, so
            ' header reads and DocumentShift query the document rather than the edit key.
            Dim xrow = New Row() With {
                .Family = family.ToString(), .KeyId = key, .ChangeNo = row.ChangeNo, .Built = row.Built,
                .State = row.State, .Seq = row.Seq, .Hash = row.Hash, .Gen = row.Gen,
                .VoidSeq = row.VoidSeq, .Ready = row.Ready}
            current = If(family = "T"c, ReadVoucherHeader(xrow), ReadHeader(xrow))
            Dim gone As Boolean = Not current.Exists OrElse current.Deleted
            Dim capturedName As String = String.Empty
            ' When the touch has no company key and the key is not seeded, the document must
            ' already carry an outbox Ref under its own family; otherwise the row stays with
            ' ReasonKind.
            If touchCo <= 0L AndAlso Not SilaBranchMode.IsSeededKey(family, key) Then
                capturedName = Convert.ToString(ScalarOf(
                    "SELECT ISNULL(Ref, '') FROM dbo.TblSilaBranchOutbox WHERE Family = @f AND KeyId = @k",
                    "@f", family.ToString(), "@k", key), Inv)
                If capturedName.Length = 0 Then
                    Stay(row, ReasonKind)
                    Return
                End If
            End If
            ' A document that still exists and whose recomputed print equals the before-print is
            ' handed to Gone with the current header, and processing stops.
            If Not gone AndAlso String.Equals(
                    SilaBranchDocPrint.Compute(_cs, family, key,
                        SilaBranchMode.IsSeededKey(family, key)),
                    beforeHash, StringComparison.Ordinal) Then
                Me.Gone(row, current)
                Return
            End If
            Dim docNumber As String =
                _reader.DocumentNumber(New VelratoBranchOutboxDocument() With
                    {.Family = family.ToString(), .Kind = current.Kind,
                     .Sheet = current.Sheet, .Id = current.Id})
            ' The touch row supplies the number and sheet when the current document yields none.
            If docNumber.Length = 0 Then docNumber = touchNumber
            Dim sheetNo As Long = If(current.Sheet > 0L, current.Sheet, touchSheet)
            ' The touch user is used when it is zero or more; otherwise ChangeUser is called with
            ' the deleting flag and the header's saved user as fallback. The result is clamped to
            ' 0..Integer.MaxValue.
            Dim userNo As Long = If(touchUser >= 0L, touchUser, ChangeUser(family, key, gone, current.UserNo))
            Dim userNum As Integer = CInt(
                Math.Max(0L, Math.Min(CLng(Integer.MaxValue), userNo)))
            Dim localDate As String = current.DocDate.ToString("yyyy-MM-dd", Inv)
            ' Deletions are dated today, while edits keep the document date.
            If gone Then localDate = Date.Today.ToString("yyyy-MM-dd", Inv)
            ' Shared by the delete and edit builders; the argument order is swapped because
            ' SupersededBody takes identity first.
            Dim replacementBody As Func(Of String, String, Date, String) =
                Function(superseded, identity, now) SupersededBody(identity, superseded, now)
            If gone Then
                Dim body As Func(Of String, String, Date, String) =
                    Function(superseded, identity, now) DeleteBody(
                        family, key, superseded, identity, now, _cs, _contract.BranchID, replacementBody)
                ' The preview uses fixed placeholders for superseded, identity and time. Its
                ' SHA-256 hex therefore changes only when document-derived content changes, and it
                ' is passed to SealEdit as the content hash.
                Dim preview As String = body("0-00", "00", FixedStamp)
                Dim previewHash As String =
                    VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(Encoding.UTF8.GetBytes(preview)))
                SealEdit(row, DeleteKind, body, userNum, localDate, previewHash)
                Return
            End If
            ' A document that is waiting now, but whose touch says it was not waiting, stays with
            ' ReasonUnapproved.
            If current.Waiting AndAlso wasUnapproved Then
                Stay(row, ReasonUnapproved)
                Return
            End If
            ' T always uses the financial-transaction kind name; other families look theirs up by
            ' Kind, and an unknown Kind stays with ReasonKind.
            Dim kindName As String = Nothing
            If family = "T"c Then
                kindName = "financialtxn.entry"
            ElseIf Not VelratoBranchOutboxReader.KindNames.TryGetValue(current.Kind, kindName) Then
                Stay(row, ReasonKind)
                Return
            End If
            ' Throws when the header is busy, when a posted document links a journal with no live
            ' legs, or when a posted Q has no legs. For example, QaidId 40, Waiting False and Legs
            ' 0 throws.
            If current.Busy OrElse
               (Not current.Waiting AndAlso current.QaidId > 0L AndAlso current.Legs = 0) OrElse
               (Not current.Waiting AndAlso family = "Q"c AndAlso current.Legs = 0) Then
                Throw New NotReadyException()
            End If
            ' Journals and vouchers wait with ReasonNewCard while their highest account id exceeds
            ' _treeMark; a negative mark disables the check. For example, a mark of 500 and
            ' MaxAccount 512 stays.
            If family = "Q"c OrElse family = "T"c Then
                If _treeMark >= 0L AndAlso current.MaxAccount > _treeMark Then
                    Stay(row, ReasonNewCard)
                    Return
                End If
            End If
            Dim doc As New VelratoBranchOutboxDocument() With
                {.Family = family.ToString(), .Kind = current.Kind, .Sheet = current.Sheet,
                 .Id = current.Id, .DocDate = current.DocDate, .Saved = current.Saved}
            Dim shiftRef As String = Nothing
            Dim shiftId As Long = 0L
            ' DocumentShift fills shiftRef and shiftId, or leaves them empty and 0, and it may
            ' throw NotReadyException.
            If family <> "T"c Then DocumentShift(xrow, current, shiftRef, shiftId)
            Dim postPaint As Boolean = Not current.Waiting
            Dim body2 As Func(Of String, String, Date, String) =
                Function(superseded, identity, now) EditBody(
                    family, key, kindName, superseded, identity, now, doc, docNumber, sheetNo,
                    _cs, _contract.BranchID, replacementBody, True, postPaint, shiftRef, shiftId)
            Dim probe As String = body2("0-00", "00", FixedStamp)
            ' A builder that returns Nothing means the document cannot be expressed, so the row
            ' stays with ReasonKind.
            If probe Is Nothing Then
                Stay(row, ReasonKind)
                Return
            End If
            ' Either company-version refusal parks the row with ReasonCompanyOlder instead of
            ' sealing a body the company cannot take.
            If CompanyRefusesBody(kindName, probe, CompanyVersion) Then
                Stay(row, ReasonCompanyOlder) : Return
            End If
            If CompanyRefusesWaste(kindName, _reader, doc, CompanyVersion) Then
                Stay(row, ReasonCompanyOlder) : Return
            End If
            Dim preview2 As String = body2("0-00", "00", FixedStamp)
            Dim previewHash2 As String =
                VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(Encoding.UTF8.GetBytes(preview2)))
            SealEdit(row, EditKind, body2, userNum, localDate, previewHash2)
        End Sub

#End Region

#Region "Shifts"

        ''' <summary>
        ''' The flag is set before any reading, so a missing table or mark row is not looked up
        ''' again and the marks keep their current values. Marks come only from the row with Id 1.
        ''' </summary>
        Private Sub ReadShiftMarks()
            If _shiftMarksRead Then Exit Sub
            _shiftMarksRead = True
            If Not _hasShiftTables.Value Then Exit Sub
            Dim mt = Table("SELECT TOP(1) ShiftMark, MemberMark FROM dbo.TblSilaBranchShiftMark WHERE Id = 1")
            If mt.Rows.Count = 0 Then Exit Sub
            _shiftMark = VelratoBranchOutboxReader.Lng(mt.Rows(0)("ShiftMark"))
            _memberMark = VelratoBranchOutboxReader.Lng(mt.Rows(0)("MemberMark"))
        End Sub

        ''' <summary>
        ''' Resolves how a shift is referenced. Ids at or below _shiftMark are returned as companyId
        ''' with no ref. Higher ids need the shift's own "S" outbox row: state 1 or 5 with a
        ''' non-empty Ref yields that Ref, and states 2, 3 and 4 return False. A missing row or any
        ''' other state throws NotReadyException. For example, with a mark of 100, id 90 gives
        ''' companyId 90, while id 120 in state 1 with a Ref gives that Ref.
        ''' </summary>
        Private Function ShiftRefOf(shiftId As Long, ByRef shiftRef As String, ByRef companyId As Long) _
                As Boolean
            shiftRef = String.Empty
            companyId = 0L
            ReadShiftMarks()
            ' A negative mark or a non-positive shift id returns False with both outputs empty.
            If _shiftMark < 0L OrElse shiftId <= 0L Then Return False
            If shiftId <= _shiftMark Then
                companyId = shiftId
                Return True
            End If

            Dim sm = Table(
                "SELECT ISNULL(o.State, 255) State, ISNULL(o.Ref, '') Ref, ISNULL(o.BuiltChangeNo, -1) Built," &
                " o.ChangeNo FROM dbo.TblSilaBranchOutbox o WHERE o.Family = @f AND o.KeyId = @k",
                "@f", "S", "@k", shiftId)
            ' A row whose State is null reads as 255 and so reaches the throw at the end.
            If sm.Rows.Count = 0 Then Throw New NotReadyException()
            Dim state As Integer = Convert.ToInt32(sm.Rows(0)("State"), Inv)
            If (state = 1 OrElse state = 5) AndAlso CStr(sm.Rows(0)("Ref")).Length > 0 Then
                shiftRef = CStr(sm.Rows(0)("Ref"))
                Return True
            End If
            If state = 3 OrElse state = 2 OrElse state = 4 Then Return False
            Throw New NotReadyException()
        End Function

        ''' <summary>
        ''' Links an F, E or Q document to its shift. This step is skipped when the company refuses
        ''' the shift-join kind, when the shift tables are absent, or when the document has no
        ''' shift.
        ''' </summary>
        Private Function DocumentShift(row As Row, h As Header, ByRef shiftRef As String,
                                       ByRef shiftId As Long) As Boolean
            shiftRef = String.Empty
            shiftId = 0L
            If row.Family <> "F" AndAlso row.Family <> "E" AndAlso row.Family <> "Q" Then Return False
            If CompanyRefusesKind(ShiftJoinKind, CompanyVersion) Then Return False
            If Not _hasShiftTables.Value Then Return False
            Dim sql As String =
                If(row.Family = "F", "SELECT ISNULL(ShiftID, 0) FROM dbo.TblFatora WHERE IDNumber = @k",
                If(row.Family = "E", "SELECT ISNULL(ShiftID, 0) FROM dbo.TblEsal WHERE IDNumber = @k",
                   "SELECT ISNULL(ShiftID, 0) FROM dbo.TblQaidNo WHERE QaidID = @k"))
            Dim voucherShift As Long =
                VelratoBranchOutboxReader.Lng(ScalarOf(sql, "@k", row.KeyId))
            If voucherShift <= 0L Then Return False
            ReadShiftMarks()
            If _shiftMark < 0L Then Return False
            ' This looks at the latest join by the document's user in that shift above
            ' _memberMark, excluding the shift's owner; nulls on either side count as different
            ' users. Its "M" outbox state must be 1, 5 or 3, and any other state, including no
            ' outbox row (255), throws. When no such member exists, the check is skipped.
            Dim mem = Table(
                "SELECT TOP(1) ISNULL(o.State, 255) State FROM dbo.TblUserShiftMember m" &
                " JOIN dbo.TblUserShift s ON s.ShiftID = m.ShiftID" &
                " LEFT JOIN dbo.TblSilaBranchOutbox o ON o.Family = @f AND o.KeyId = m.MemberID" &
                " WHERE m.ShiftID = @s AND m.UserNo = @u AND m.MemberID > @w" &
                " AND ISNULL(s.UserNo, -1) <> ISNULL(m.UserNo, -2) ORDER BY m.MemberID DESC",
                "@f", "M", "@s", voucherShift, "@u", h.UserNo, "@w", _memberMark)
            If mem.Rows.Count = 1 Then
                Select Case Convert.ToInt32(mem.Rows(0)("State"), Inv)
                    Case 1, 5
                    Case 3
                    Case Else : Throw New NotReadyException()
                End Select
            End If
            Return ShiftRefOf(voucherShift, shiftRef, shiftId)
        End Function

        ''' <summary>Returns true when the journal is a shift's close settlement; the shift's
        ''' close row is then bumped and the journal row is marked as having nothing to send.</summary>
        Private Function PokeShiftCloseOfJournal(row As Row) As Boolean
            ' The owner shift is found through account-close settlements or through the shift's
            ' cash or bank settlement journal.
            If Not _hasShiftTables.Value Then Return False
            Dim owner As Long = VelratoBranchOutboxReader.Lng(ScalarOf(
                "SELECT TOP(1) x.ShiftID FROM (" &
                "SELECT ShiftID FROM dbo.TblUserShiftAccountClose WHERE SettlementQaidID = @k" &
                " UNION ALL SELECT ShiftID FROM dbo.TblUserShift" &
                " WHERE CashSettlementQaidID = @k OR BankSettlementQaidID = @k) x",
                "@k", row.KeyId))
            If owner <= 0L Then Return False
            ' The "C" row is bumped only when it was built at its latest change, so a row already
            ' awaiting a rebuild is left alone. The journal row is then set to state 2 with its
            ' current ChangeNo recorded as built.
            Run("UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() " &
                "FROM dbo.TblSilaBranchOutbox o WHERE o.Family = @c AND o.KeyId = @s " &
                "AND o.BuiltChangeNo = o.ChangeNo; " &
                "UPDATE dbo.TblSilaBranchOutbox SET State = 2" &
                ", Reason = NULL, BuiltChangeNo = @n WHERE Family = 'Q' AND KeyId = @k",
                "@c", "C", "@s", owner, "@k", row.KeyId, "@n", row.ChangeNo)
            _result.NothingToSend += 1
            Return True
        End Function

        ''' <summary>
        ''' Without shift tables every shift row stays with ReasonKind; otherwise S goes to open, M
        ''' to join, and any other family to close.
        ''' </summary>
        Private Sub ProcessShift(row As Row)
            If Not _hasShiftTables.Value Then
                Stay(row, ReasonKind) : Exit Sub
            End If
            Select Case row.Family
                Case "S"
                    ProcessShiftOpen(row)
                Case "M"
                    ProcessShiftJoin(row)
                Case Else
                    ProcessShiftClose(row)
            End Select
        End Sub

        ''' <summary>
        ''' Hashes the same fixed-placeholder preview that edits use, clamps the user into the
        ''' Integer range, and always goes to SealOrReplace without the void path.
        ''' </summary>
        Private Sub SealShift(row As Row, kindName As String, body As Func(Of String, String, Date, String),
                              userNo As Long, localDate As String)
            Dim preview As String = body("0-00", "00", FixedStamp)
            Dim previewHash As String =
                VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(Encoding.UTF8.GetBytes(preview)))
            SealOrReplace(row, kindName, body,
                          CInt(Math.Max(0L, Math.Min(CLng(Integer.MaxValue), userNo))),
                          localDate, previewHash, Nothing)
        End Sub

        ''' <summary>
        ''' A missing shift goes to Gone with an empty Header. The first ten characters of the
        ''' moment text serve as the local date.
        ''' </summary>
        Private Sub ProcessShiftOpen(row As Row)
            Dim v = Table(
                "SELECT ISNULL(s.UserNo, 0) UserNo, ISNULL(s.ShiftNo, N'') ShiftNo, s.OpenDate, s.OpenTime," &
                " ISNULL(s.OpeningCash, 0) Cash, ISNULL(s.OpeningBank, 0) Bank," &
                " ISNULL(s.CardKhazenaID, 0) CardBox, ISNULL(s.OpenNote, N'') Note" &
                " FROM dbo.TblUserShift s WHERE s.ShiftID = @k", "@k", row.KeyId)
            If v.Rows.Count = 0 Then
                Gone(row, New Header()) : Exit Sub
            End If
            Dim sr = v.Rows(0)
            Dim agg As String = ShiftMomentText(sr("OpenDate"), sr("OpenTime"))
            Dim localDate As String = agg.Substring(0, 10)
            Dim cash As String = VelratoBranchOutboxReader.D3(VelratoBranchOutboxReader.Dec(sr("Cash")))
            ' Bank text stays empty unless a card box is set or the bank amount is nonzero; for
            ' example, CardBox 3 with Bank 0 still sends the formatted zero.
            Dim bank As String = If(VelratoBranchOutboxReader.Lng(sr("CardBox")) > 0L _
                OrElse VelratoBranchOutboxReader.Dec(sr("Bank")) <> 0D,
                VelratoBranchOutboxReader.D3(VelratoBranchOutboxReader.Dec(sr("Bank"))), "")
            Dim numberText As String = VelratoBranchOutboxReader.Txt(sr("ShiftNo"), 60)
            Dim note As String = VelratoBranchOutboxReader.Txt(sr("Note"), 500)
            Dim body As Func(Of String, String, Date, String) =
                Function(superseded, identity, now) ShiftOpenBody(
                    agg, numberText, superseded, identity, now, cash, bank, note)
            SealShift(row, ShiftOpenKind, body, VelratoBranchOutboxReader.Lng(sr("UserNo")), localDate)
        End Sub

        ''' <summary>
        ''' A join is sealed only when its parent shift resolves through ShiftRefOf; a False result
        ''' stays with ReasonKind.
        ''' </summary>
        Private Sub ProcessShiftJoin(row As Row)
            Dim v = Table(
                "SELECT m.ShiftID, ISNULL(m.UserNo, 0) UserNo, m.JoinDate, m.JoinTime," &
                " ISNULL(m.OpeningCash, 0) Cash, ISNULL(m.OpeningBank, 0) Bank," &
                " ISNULL(m.CardKhazenaID, 0) CardBox" &
                " FROM dbo.TblUserShiftMember m WHERE m.MemberID = @k", "@k", row.KeyId)
            If v.Rows.Count = 0 Then
                Gone(row, New Header()) : Exit Sub
            End If
            Dim mr = v.Rows(0)
            Dim shiftRef As String = Nothing
            Dim shiftId As Long = 0L
            If Not ShiftRefOf(VelratoBranchOutboxReader.Lng(mr("ShiftID")), shiftRef, shiftId) Then
                Stay(row, ReasonKind) : Exit Sub
            End If
            Dim agg As String = ShiftMomentText(mr("JoinDate"), mr("JoinTime"))
            Dim localDate As String = agg.Substring(0, 10)
            ' Unlike the open body, join amounts also pass through Decimal3 after D3.
            Dim cash As String = SilaOfflinePayloads.Decimal3(
                VelratoBranchOutboxReader.D3(VelratoBranchOutboxReader.Dec(mr("Cash"))))
            Dim bank As String = If(VelratoBranchOutboxReader.Lng(mr("CardBox")) > 0L _
                OrElse VelratoBranchOutboxReader.Dec(mr("Bank")) <> 0D,
                SilaOfflinePayloads.Decimal3(VelratoBranchOutboxReader.D3(VelratoBranchOutboxReader.Dec(mr("Bank")))), "")
            Dim body As Func(Of String, String, Date, String) =
                Function(superseded, identity, now) ShiftJoinBody(
                    agg, shiftRef, shiftId, superseded, identity, now, cash, bank)
            SealShift(row, ShiftJoinKind, body, VelratoBranchOutboxReader.Lng(mr("UserNo")), localDate)
        End Sub

#End Region

    End Class

End Class
