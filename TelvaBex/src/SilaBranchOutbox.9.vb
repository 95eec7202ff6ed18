Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json.Linq
Imports ZaldaTor.Core
Partial Public NotInheritable Class SilaBranchOutbox

    'One invariant culture for every SQL literal, so a server regional setting
    ' can never change how the version numbers and decimals are written.


#Region "Reconciliation"

    'Returns a side blocked as not at the company to the unsent queue.
    Friend Shared Sub ReconcileRelease(branchConnectionString As String, family As String, keyId As Long)
        Using cn As New SqlConnection(branchConnectionString)
            cn.Open()
            ' Only sides blocked with exactly ReasonNotAtCompany move back to unsent, with their
            ' Reason cleared. Sides blocked for any other reason are left as they are, and a key
            ' with no such row has no effect.
            Using cmd As New SqlCommand("UPDATE dbo.TblSilaBranchOutbox SET State = " & SilaBranchOutboxState.Unsent.ToString(Inv) &
                    ", Reason = NULL WHERE Family = @f AND KeyId = @k AND State = " & SilaBranchOutboxState.Blocked.ToString(Inv) &
                    " AND Reason = @r", cn) With {.CommandTimeout = 30}
                cmd.Parameters.Add("@r", SqlDbType.VarChar, 40).Value = ReasonNotAtCompany
                cmd.Parameters.Add("@f", SqlDbType.VarChar, 1).Value = family
                cmd.Parameters.Add("@k", SqlDbType.BigInt).Value = keyId
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub


    '============================================================================
    '=== The Builder: advances the queue -------------------------------------
    ' One full work queue. A row that is not ready, stays, or fails on SQL is
    ' counted and the run goes on with the next row.
    Partial Private NotInheritable Class Builder

        'Whether the slab extension's SubPackCode column exists.
        ' Detected once so a branch whose database predates that slice
        ' still builds. It decides both the barcode query's select list and the
        ' slab edit's subpack comparison, so the two can never disagree.
        Private ReadOnly _slabSubPack As Lazy(Of Boolean) =
        New Lazy(Of Boolean)(Function()
            ' The column check runs once, on first use, and then stays fixed for this builder.
            Return Table("SELECT 1 WHERE COL_LENGTH(N'dbo.TblBarcode', N'SubPackCode') IS NOT NULL").Rows.Count = 1
        End Function)

        Private ReadOnly _cs As String
        Private ReadOnly _store As VelratoOfflineStore
        Private ReadOnly _contract As VelratoBranchServerRow
        Private ReadOnly _treeMark As Long
        Private ReadOnly _itemMark As Long
        Private ReadOnly _result As SilaBranchOutboxRunResult
        Private ReadOnly _reader As VelratoBranchOutboxReader
        Private ReadOnly _hasBusyUntil As Lazy(Of Boolean) =
        New Lazy(Of Boolean)(Function()
            Return Table("SELECT 1 WHERE COL_LENGTH(N'dbo.TblFatora', N'FatoraBusyUntil') IS NOT NULL").Rows.Count = 1
        End Function)

        Private ReadOnly _categoryMark As Lazy(Of Long) =
        New Lazy(Of Long)(Function() SilaBranchMode.CategoryWatermarkOf(_cs))
        Private ReadOnly _partyMarks As Lazy(Of Long()) =
        New Lazy(Of Long())(Function() SilaBranchMode.PartyWatermarksOf(_cs))

        'The company's version for this run, checked against the minimum
        ' before a row is processed.
        Public CompanyVersion As String = String.Empty

        'The state of every request in the offline store, by its sequence and
        ' by its request id, loaded by LoadStates.
        Private _bySeq As Dictionary(Of Long, SilaOfflineStateInfo)
        Private _byRequest As Dictionary(Of String, SilaOfflineStateInfo)

#Region "Holding back a document behind an earlier one that shares an item"

        'An item is held by every unbuilt document that carries it, read from the
        ' database itself. A document waits while an earlier one still holds one
        ' of its items, so a later document touching the same item cannot leave
        ' first. The database is read, not a file on the disk, so the answer is
        ' the same whatever version wrote the last build.
        'A hold is about the DOCUMENT, not its items: once a document clears, every
        ' item it carries is unblocked at once.
        'A blocked or frozen document never holds an item.
        Private _holdLoaded As Boolean
        Private ReadOnly _holdReady As New Dictionary(Of Long, DateTime)
        Private ReadOnly _holdItems As New Dictionary(Of Long, HashSet(Of Long))
        Private ReadOnly _holdByItem As New Dictionary(Of Long, HashSet(Of Long))

        'Shown when a document edited after it was sent to the company cancels
        ' its first send.
        Private Const VoidAfterDepositReason As String =
                "عُدّل المستند بعد إرساله إلى الشركة؛ أُلغي الإرسال الأول."

        'Reads every unbuilt document with the items it carries.
        Private Sub LoadHold()
            ' DISTINCT keeps one row per document and item. Deleted and waiting documents are left
            ' out, and so are lines with no item or an item id of 0.
            Dim rows = Table(
                    "SELECT DISTINCT o.KeyId, ISNULL(o.ReadyUtc, o.FirstUtc) Ready, o.State, o.Frozen, l.ItemID " &
                    "FROM dbo.TblSilaBranchOutbox o " &
                    "JOIN dbo.TblFatora h ON h.IDNumber = o.KeyId " &
                    "JOIN dbo.TblFatoraHaraka l ON l.FatoraID = h.FatoraID AND l.DocumentType = h.DocumentType " &
                    "WHERE o.Family = 'F' AND (o.BuiltChangeNo IS NULL OR o.BuiltChangeNo <> o.ChangeNo) " &
                    "AND ISNULL(h.Del, 0) = 0 AND ISNULL(h.DocumentWait, 0) = 0 AND ISNULL(l.ItemID, 0) > 0")
            For Each dr As DataRow In rows.Rows
                Dim keyId = Convert.ToInt64(dr("KeyId"), Inv)
                Dim itemId = Convert.ToInt64(dr("ItemID"), Inv)
                Dim items As HashSet(Of Long) = Nothing
                If Not _holdItems.TryGetValue(keyId, items) Then
                    items = New HashSet(Of Long)()
                    _holdItems(keyId) = items
                    ' Ready is stored from the first row seen for each document. Every row of one
                    ' document carries the same outbox Ready value.
                    _holdReady(keyId) = CDate(dr("Ready"))
                End If
                items.Add(itemId)
                ' A blocked or frozen document still records its own items, so it can itself be
                ' held. It is never added as a holder of those items.
                If Convert.ToInt32(dr("State"), Inv) <> SilaBranchOutboxState.Blocked AndAlso
                        Convert.ToInt32(dr("Frozen"), Inv) = 0 Then
                    Dim holders As HashSet(Of Long) = Nothing
                    If Not _holdByItem.TryGetValue(itemId, holders) Then
                        holders = New HashSet(Of Long)()
                        _holdByItem(itemId) = holders
                    End If
                    holders.Add(keyId)
                End If
            Next
            _holdLoaded = True
        End Sub

        'True when an earlier document still holds one of this document's items.
        Private Function HeldByEarlierDocument(row As Row) As Boolean
            ' The hold is loaded once per builder, by the first document that asks, and never
            ' reread. Outbox changes made during the run are seen only by a later builder.
            If Not _holdLoaded Then LoadHold()
            Dim mine As HashSet(Of Long) = Nothing
            If Not _holdItems.TryGetValue(row.KeyId, mine) Then Return False
            For Each sid In mine
                Dim holders As HashSet(Of Long) = Nothing
                If Not _holdByItem.TryGetValue(sid, holders) Then Continue For
                For Each k In holders
                    Dim ready As DateTime
                    ' The earlier document must have a strictly smaller Ready, so two documents
                    ' ready at the same instant never hold each other and a document never holds
                    ' itself. For example, if documents 7 and 9 share item 42 and 7 became ready
                    ' one second sooner, 9 waits while 7 is still among the holders of 42.
                    If k <> row.KeyId AndAlso _holdReady.TryGetValue(k, ready) AndAlso
                            ready < row.Ready Then Return True
                Next
            Next
            Return False
        End Function

        'An item held for this document no longer needs the hold once the document
        ' is processed or stays, so the documents after it are not held back.
        Private Sub HoldResolved(row As Row)
            ' If no document ever asked about a hold, there is nothing to release.
            If Not _holdLoaded Then Exit Sub
            Dim mine As HashSet(Of Long) = Nothing
            If Not _holdItems.TryGetValue(row.KeyId, mine) Then Exit Sub
            For Each sid In mine
                Dim holders As HashSet(Of Long) = Nothing
                If _holdByItem.TryGetValue(sid, holders) Then holders.Remove(row.KeyId)
            Next
        End Sub

#End Region

        'Whether the shift mark table, the shift columns and the shift account
        ' close table exist on this branch's database.
        Private ReadOnly _hasShiftTables As Lazy(Of Boolean) =
        New Lazy(Of Boolean)(Function()
            Return Table("SELECT 1 WHERE OBJECT_ID(N'dbo.TblSilaBranchShiftMark', N'U') IS NOT NULL " &
                     "AND COL_LENGTH(N'dbo.TblFatora', N'ShiftID') IS NOT NULL " &
                     "AND COL_LENGTH(N'dbo.TblEsal', N'ShiftID') IS NOT NULL " &
                     "AND COL_LENGTH(N'dbo.TblQaidNo', N'ShiftID') IS NOT NULL " &
                     "AND OBJECT_ID(N'dbo.TblUserShiftAccountClose', N'U') IS NOT NULL").Rows.Count = 1
        End Function)
        Private _shiftMark As Long = -1
        Private _memberMark As Long = -1
        Private _shiftMarksRead As Boolean

        'A side counts as done for its shift once it is built at its current
        ' change and not blocked.
        Private Const ShiftDoneSql As String =
            "(ISNULL(o.BuiltChangeNo, -1) = o.ChangeNo AND o.State IN (1, 2, 4, 5))"
        Private _workOrderMarkRead As Boolean
        Private _workOrderMark As Long = -1

        Public Sub New(cs As String, store As VelratoOfflineStore,
                       contract As VelratoBranchServerRow, treeMark As Long, itemMark As Long,
                       result As SilaBranchOutboxRunResult)
            _cs = cs : _store = store : _contract = contract
            _treeMark = treeMark : _itemMark = itemMark : _result = result
            _reader = New VelratoBranchOutboxReader(cs) With {
                .InvoiceRefOf = AddressOf InvoiceRef,
                .AccountRefOf = Function(accountId) CardRef("A", accountId),
                .PartyRefOf = AddressOf PartyRefOfAccount,
                .ItemRefOf = Function(itemId, unitId) ItemRefAnswer(itemId, unitId),
                .ReceiptRefOf = AddressOf ReceiptRef}
        End Sub

        Private Sub LoadStates()
            _bySeq = New Dictionary(Of Long, SilaOfflineStateInfo)
            ' Request ids match regardless of case. An empty id is not indexed, and a later state
            ' with the same id replaces the earlier one.
            _byRequest = New Dictionary(Of String, SilaOfflineStateInfo)(StringComparer.OrdinalIgnoreCase)
            For Each st In _store.ListStates()
                _bySeq(st.Seq) = st
                If Not String.IsNullOrEmpty(st.RequestId) Then _byRequest(st.RequestId) = st
            Next
        End Sub

        Private Function Table(sql As String, ParamArray args() As Object) As DataTable
            Using cn As New SqlClient.SqlConnection(_cs)
                cn.Open()
                Using cmd As New SqlClient.SqlCommand(sql, cn) With {.CommandTimeout = 120}
                    ' Arguments come in name, value pairs. A value of Nothing is sent as DBNull,
                    ' and an unpaired last argument is ignored.
                    For i = 0 To args.Length - 2 Step 2
                        cmd.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
                    Next
                    Dim dt As New DataTable()
                    Using rd = cmd.ExecuteReader() : dt.Load(rd) : End Using
                    Return dt
                End Using
            End Using
        End Function

        Private Sub Run(sql As String, ParamArray args() As Object)
            Using cn As New SqlClient.SqlConnection(_cs)
                cn.Open()
                Using cmd As New SqlClient.SqlCommand(sql, cn) With {.CommandTimeout = 120}
                    For i = 0 To args.Length - 2 Step 2
                        cmd.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
                    Next
                    cmd.ExecuteNonQuery() : End Using
            End Using
        End Sub


        'Mirrors every unsent side's state from the offline store's state file into
        ' the outbox row, so the shift close can see a waiting / failed work order
        ' or fault order and keep the shift's own unsent sides back. Any change
        ' bumps ChangeNo of the sides blocked as changed after sending, so they
        ' are looked at again.
        Public Sub MirrorStates()
            LoadStates()
            Dim rows = Table(
                    "SELECT Family, KeyId, Seq, ISNULL(SendState,'') SendState, " &
                    "ISNULL(ResultCode,'') ResultCode, Frozen " &
                    "FROM dbo.TblSilaBranchOutbox WHERE State = " & SilaBranchOutboxState.Unsent.ToString(Inv) & " AND Seq IS NOT NULL")
            Dim changed As Boolean = False
            For Each dr As DataRow In rows.Rows
                Dim st As SilaOfflineStateInfo = Nothing
                ' A row whose Seq is not in the store is skipped and left as it is.
                If Not _bySeq.TryGetValue(Convert.ToInt64(dr("Seq"), Inv), st) Then Continue For
                Dim newCode As String = If(st.ResultCode, String.Empty)
                ' The code is cut to 64 characters before it is compared as well as before it is
                ' written. Without the cut, a longer code would never match the stored one and
                ' would be rewritten on every run.
                If newCode.Length > 64 Then newCode = newCode.Substring(0, 64)
                ' A side is frozen once it is done, or while it is waiting. The exception is a U
                ' side waiting with WEB_DESKTOP_DOC_LATER, which stays unfrozen.
                Dim newFrozen As Boolean =
                        st.State = "done" OrElse
                        (st.State = "waiting" AndAlso
                         (CStr(dr("Family")) <> "U" OrElse Not String.Equals(newCode, "WEB_DESKTOP_DOC_LATER", StringComparison.Ordinal)))
                ' A U or W side that is done with WEB_DESKTOP_DOC_KEPT is settled here directly.
                ' Setting BuiltChangeNo = ChangeNo keeps Build from taking it up again.
                If (CStr(dr("Family")) = "U" OrElse CStr(dr("Family")) = "W") AndAlso
                        st.State = "done" AndAlso String.Equals(newCode, "WEB_DESKTOP_DOC_KEPT", StringComparison.Ordinal) Then
                    Run("UPDATE dbo.TblSilaBranchOutbox SET State = " & SilaBranchOutboxState.Settled.ToString(Inv) & ", Reason = NULL, " &
                            "BuiltChangeNo = ChangeNo, SendState = @s, ResultCode = @c, Frozen = 1 " &
                            "WHERE Family = @f AND KeyId = @k",
                            "@s", st.State, "@c", newCode, "@f", CStr(dr("Family")), "@k", Convert.ToInt64(dr("KeyId"), Inv))
                    changed = True
                    Continue For
                End If
                If Not String.Equals(CStr(dr("SendState")), st.State, StringComparison.Ordinal) OrElse
                        Not String.Equals(CStr(dr("ResultCode")), newCode, StringComparison.Ordinal) OrElse
                        Convert.ToBoolean(dr("Frozen"), Inv) <> newFrozen Then
                    ' The row is written only when the state, the code or the frozen flag differs,
                    ' so an unchanged row causes no write and does not trigger the bump below.
                    Run("UPDATE dbo.TblSilaBranchOutbox SET SendState = @s, ResultCode = @c, Frozen = @z " &
                        "WHERE Family = @f AND KeyId = @k",
                        "@s", st.State, "@c", newCode, "@z", newFrozen, "@f", CStr(dr("Family")), "@k", Convert.ToInt64(dr("KeyId"), Inv))
                    changed = True
                End If
            Next
            ' The bump runs once, after all rows are mirrored. It touches only sides blocked as
            ' changed after sending that are built at their current change. The new ChangeNo no
            ' longer matches BuiltChangeNo, so Build examines those sides again. The new LastUtc
            ' makes them wait out the settle time first.
            If changed Then
                Run("UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() " &
                    "FROM dbo.TblSilaBranchOutbox o WHERE o.State = " & SilaBranchOutboxState.Blocked.ToString(Inv) &
                    " AND o.BuiltChangeNo = o.ChangeNo AND o.Reason = @r",
                    "@r", ReasonChangedAfterSending)
            End If
        End Sub

#Region "Slab identity: the one edit compared the way the Company stores it"
        '=== an edit is one that changes the Company's stored value =============
        ' the length/width/thickness are compared formatted to three decimal
        ' places; comparing those rounded forms decides an edit

        Private Function SlabBarcodeRows(itemId As Long) As DataTable
            ' the SubPack column is conditional, the select list stays fixed
            Return Table("SELECT CONVERT(nvarchar(100), ItemBarcode) Code, " &
                    "ISNULL(BarcodeUnitID, 0) Unit, " &
                    "CONVERT(nvarchar(40), CONVERT(decimal(19,3), ISNULL(Altol, 0))) L, " &
                    "CONVERT(nvarchar(40), CONVERT(decimal(19,3), ISNULL(Alard, 0))) W, " &
                    "CONVERT(nvarchar(40), CONVERT(decimal(19,3), ISNULL(Alertefa, 0))) T, " &
                    "RTRIM(CONVERT(nvarchar(max), ISNULL(Alhozma, N''))) P," &
                    If(_slabSubPack.Value, " RTRIM(CONVERT(nvarchar(max), ISNULL(SubPackCode, N''))) S",
                        " CONVERT(nvarchar(1), N'') S") &
                    " FROM dbo.TblBarcode WHERE ItemID = @i AND ISNULL(ItemBarcode, N'') <> N''" &
                    " ORDER BY BarcodeID", "@i", itemId)
        End Function

        ''' <summary>
        ''' The order is length, width, thickness, P, S. Both the snapshot and the comparison depend
        ''' on this order.
        ''' </summary>
        Private Shared Function SlabValuesOf(b As DataRow) As String()
            Return {Convert.ToString(b("L"), Inv), Convert.ToString(b("W"), Inv),
                Convert.ToString(b("T"), Inv), Convert.ToString(b("P"), Inv),
                Convert.ToString(b("S"), Inv)}
        End Function

        Private Function BarcodesSnapshotText(itemId As Long) As String
            Dim sb As New Text.StringBuilder()
            ' Each barcode becomes one line in the form code|unit, then a tab before each value,
            ' ending in a line feed. For example: "X1|2", then 1.500, 0.750, 0.020, BOX and an
            ' empty subpack, each after a tab.
            For Each b As DataRow In SlabBarcodeRows(itemId).Rows
                sb.Append(Convert.ToString(b("Code"), Inv)).
                        Append("|"c).Append(VelratoBranchOutboxReader.Lng(b("Unit")).ToString(Inv))
                For Each x In SlabValuesOf(b)
                    sb.Append(vbTab).Append(x)
                Next
                sb.Append(vbLf)
            Next
            Return sb.ToString()
        End Function

        ' the slab rows whose values differ from the snapshot taken before the edit
        Private Function SlabEdits(itemId As Long, old As Dictionary(Of String, String)) As JArray
            Dim payload As String = Nothing
            ' Without a "barcodes" snapshot the result is Nothing, not an empty array.
            If Not old.TryGetValue("barcodes", payload) Then Return Nothing
            Dim current = New HashSet(Of String)(StringComparer.Ordinal)
            Dim wanted = New Dictionary(Of String, String())(StringComparer.Ordinal)
            For Each ln In payload.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim b As String = Nothing, v As String() = Nothing
                If Not ParseSlabLine(ln, b, v) Then Continue For
                current.Add(b)
                If v IsNot Nothing Then wanted(b) = v
            Next
            Dim edits As New JArray()
            For Each bc As DataRow In SlabBarcodeRows(itemId).Rows
                Dim code = Convert.ToString(bc("Code"), Inv)
                Dim w As String() = Nothing
                ' A barcode with no snapshot values is skipped when the snapshot listed it. A
                ' barcode the snapshot did not list is compared against EmptySlab, as a new one.
                If Not wanted.TryGetValue(code, w) Then
                    If current.Contains(code) Then Continue For
                    w = EmptySlab
                End If
                Dim row = SlabRow(code, w, SlabValuesOf(bc))
                ' A row comes back from SlabRow as Nothing when it adds no edit.
                If row IsNot Nothing Then edits.Add(row)
            Next
            Return edits
        End Function

        Private Function CreatedItemSlabs(itemId As Long) As JArray
            Dim slabs As New JArray()
            For Each b As DataRow In SlabBarcodeRows(itemId).Rows
                Dim sl = SlabRow(Convert.ToString(b("Code"), Inv), EmptySlab, SlabValuesOf(b))
                If sl IsNot Nothing Then slabs.Add(sl)
            Next
            Return slabs
        End Function

#End Region

        'Takes up to maxRows sides that are not built at their current change
        ' and have rested settleSeconds, oldest first, and processes each one.
        Public Sub Build(settleSeconds As Integer, maxRows As Integer)
            ' maxRows below 1 still takes one row, and a negative settleSeconds counts as 0. Rows
            ' with the same Ready are taken in Family order descending, then by KeyId.
            Dim rows = Table(
                    "SELECT TOP(@n) Family, KeyId, ChangeNo, BuiltChangeNo, State, ISNULL(Seq,0) Seq, " &
                    "ISNULL(Hash,'') Hash, Gen, ISNULL(VoidSeq,0) VoidSeq, ISNULL(ReadyUtc, FirstUtc) Ready " &
                    "FROM dbo.TblSilaBranchOutbox WHERE Family <> '#' " &
                    "AND (BuiltChangeNo IS NULL OR BuiltChangeNo <> ChangeNo) " &
                    "AND LastUtc <= DATEADD(second, -@s, SYSUTCDATETIME()) " &
                    "ORDER BY ISNULL(ReadyUtc, FirstUtc), Family DESC, KeyId",
                    "@n", Math.Max(1, maxRows), "@s", Math.Max(0, settleSeconds))
            For Each dr As DataRow In rows.Rows
                Dim entry As New Row With {
                    .Family = CStr(dr("Family")),
                    .KeyId = Convert.ToInt64(dr("KeyId"), Inv),
                    .ChangeNo = Convert.ToInt64(dr("ChangeNo"), Inv),
                    .State = Convert.ToInt32(dr("State"), Inv),
                    .Seq = Convert.ToInt64(dr("Seq"), Inv),
                    .Hash = CStr(dr("Hash")).Trim(),
                    .Gen = Convert.ToInt32(dr("Gen"), Inv),
                    .VoidSeq = Convert.ToInt64(dr("VoidSeq"), Inv),
                    .Ready = CDate(dr("Ready"))}
                If Not IsDBNull(dr("BuiltChangeNo")) Then
                    entry.Built = Convert.ToInt64(dr("BuiltChangeNo"), Inv)
                End If
                _result.Examined += 1
                ' A settled side only has BuiltChangeNo caught up to ChangeNo and is counted as
                ' unchanged. It is not processed.
                If entry.State = SilaBranchOutboxState.Settled Then
                    Run("UPDATE dbo.TblSilaBranchOutbox SET BuiltChangeNo = @c WHERE Family = @f AND KeyId = @k",
                        "@c", entry.ChangeNo, "@f", entry.Family, "@k", entry.KeyId)
                    _result.Unchanged += 1
                ElseIf CompanyBelowMinimum(CompanyVersion) Then
                    Stay(entry, ReasonCompanyOlder)
                Else
                    Try
                        Process(entry)
                        ' The hold is released only after Process returns or the side stays. A
                        ' side that is not ready or fails on SQL keeps holding its items, so later
                        ' documents that share an item stay back for the rest of this run.
                        HoldResolved(entry)
                    Catch ex As NotReadyException
                        _result.NotFinished += 1
                    Catch ex As CardStaysException
                        Stay(entry, ex.Reason)
                        HoldResolved(entry)
                    Catch ex As SqlException
                        _result.Errors += 1
                        _result.LastError = "SqlException " & ex.Number.ToString(Inv)
                    End Try
                End If
            Next
        End Sub

    End Class

#End Region

End Class
