' Keeps the branch outbox table, TblSilaBranchOutbox, and reports on it: RunOnce checks that the
' branch can run, then hands a Builder the watermarks and the known company version, which mirrors
' states and then builds. Each row is keyed by Family and KeyId, and counts as built while
' BuiltChangeNo equals ChangeNo. Adding one to ChangeNo is how RejudgeDraftMemosOnce and
' RetryRefused queue rows again. ReadCounts, CountUnsettled and ReadHeld only read the table,
' sorting rows by State, SendState, Reason and ResultCode. Family '#' rows are internal markers,
' and every count and retry skips them.
Option Strict On
Option Explicit On
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaBranchOutbox

    ''' <summary>
    ''' Stay-reason key for account and item cards above the guard watermarks that have no outbox
    ''' row yet; ReadCounts adds these to the stay and unsettled totals.
    ''' </summary>
    Public Const ReasonCardChange As String = "CARD_CHANGE"
    ''' <summary>
    ''' Prefix that ReadCounts puts before the ResultCode of a refused send. The literal 'REFUSED:'
    ''' in ReadHeld's SQL gives the same shape and must stay equal to it.
    ''' </summary>
    Public Const RefusedReasonPrefix As String = "REFUSED:"

    Friend Shared Function RejudgeDraftMemosOnce(ByVal connection As SqlConnection,
                                          ByVal transaction As SqlTransaction) As Integer
        ' The bump only touches deferred 'J' rows that are built and have no positive Seq, and
        ' whose memo is not deleted and not Approved (a NULL status counts as Draft). Adding one
        ' to ChangeNo makes them unbuilt. If the memo table is missing, @n stays 0 but the marker
        ' is still written, so the pass never runs again at this version.
        Dim sql As String =
            "DECLARE @seen bigint = (SELECT TOP(1) ChangeNo FROM dbo.TblSilaBranchOutbox " &
            "WHERE Family = '#' AND KeyId = " & DraftMemoRejudgeKey.ToString(Inv) & "); " &
            "DECLARE @v bigint = @version, @n bigint = 0; " &
            "IF @seen IS NULL SET @seen = 0; " &
            "IF @seen < @v BEGIN " &
            "IF OBJECT_ID(N'dbo.TblItemJardMemo', N'U') IS NOT NULL BEGIN " &
            "UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() " &
            "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblItemJardMemo m " &
            "ON m.JardSessionID = o.KeyId " &
            "WHERE o.Family = 'J' AND o.State = " & CInt(BranchOutboxState.Deferred).ToString(Inv) & " " &
            "AND ISNULL(o.Seq, 0) <= 0 AND o.BuiltChangeNo = o.ChangeNo " &
            "AND ISNULL(m.Del, 0) = 0 AND ISNULL(m.SessionStatus, N'Draft') <> N'Approved'; " &
            "SET @n = @@ROWCOUNT; END " &
            "UPDATE dbo.TblSilaBranchOutbox SET ChangeNo = @v, LastUtc = SYSUTCDATETIME() " &
            "WHERE Family = '#' AND KeyId = " & DraftMemoRejudgeKey.ToString(Inv) & "; " &
            "IF @@ROWCOUNT = 0 INSERT dbo.TblSilaBranchOutbox " &
            "(Family, KeyId, ChangeNo, BuiltChangeNo, State) VALUES " &
            "('#', " & DraftMemoRejudgeKey.ToString(Inv) & ", @v, @v, " &
            CInt(BranchOutboxState.Deferred).ToString(Inv) & "); END " &
            "SELECT @n;"
        ' The 60-second timeout covers the join against the memo table in one statement.
        Using command As New SqlCommand(sql, connection, transaction) With {.CommandTimeout = 60}
            ' Raising this version makes every branch whose marker holds a lower value run the
            ' bump once more.
            command.Parameters.Add("@version", SqlDbType.BigInt).Value = 1L
            Dim value As Object = command.ExecuteScalar()
            ' A NULL or missing scalar is read as zero rows queued.
            Return If(value Is Nothing OrElse IsDBNull(value), 0, Convert.ToInt32(value, Inv))
        End Using
    End Function

    ''' <summary>
    ''' Runs one statement in the caller's transaction with a 120-second timeout.
    ''' </summary>
    Private Shared Sub Exec(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal sql As String)
        ' Set before executing, so that if ExecuteNonQuery throws, LastExecSql still holds the
        ' statement that failed.
        LastExecSql = sql
        Using command As New SqlCommand(sql, connection, transaction) With {.CommandTimeout = 120}
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Builds a request id that is the same for the same inputs. The SHA-256 hash of a versioned,
    ''' pipe-joined string is laid out in the 8-4-4-4-12 form of a GUID. A new generation for the
    ''' same row gives a new id; repeating a generation gives the same id again.
    ''' </summary>
    Friend Shared Function RequestIdFor(ByVal seedStamp As String,
                                 ByVal family As String,
                                 ByVal keyId As Long,
                                 ByVal generation As Integer) As String
        ' A null seedStamp is hashed as an empty segment, so for example family "F", key 42 and
        ' generation 0 hash the text "SILA-BRANCH-OUTBOX-V1||F|42|0".
        Dim raw As String = "SILA-BRANCH-OUTBOX-V1|" & If(seedStamp, String.Empty) & "|" & family &
                            "|" & keyId.ToString(Inv) & "|" & generation.ToString(Inv)
        ' Lowercased so the id does not depend on the casing ToHex returns.
        Dim hex As String = VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(System.Text.Encoding.UTF8.GetBytes(raw))).ToLowerInvariant()
        ' Uses the first 32 hex characters (16 bytes) of the hash and drops the rest.
        Return hex.Substring(0, 8) & "-" & hex.Substring(8, 4) & "-" & hex.Substring(12, 4) &
               "-" & hex.Substring(16, 4) & "-" & hex.Substring(20, 12)
    End Function

    ''' <summary>
    ''' Runs one outbox pass and reports why it stopped in result.Status. Checks run in order:
    ''' branch row present, branch active, capture installed, store provisioned. Only if all pass
    ''' does the Builder mirror states and then build up to maxRows, with settleSeconds passed
    ''' through. The database checks come first, so an unprovisioned store on a non-branch database
    ''' reports "not_branch".
    ''' </summary>
    Public Shared Function RunOnce(ByVal branchConnectionString As String,
                            ByVal store As VelratoOfflineStore,
                            Optional ByVal settleSeconds As Integer = 5,
                            Optional ByVal maxRows As Integer = 500) As SilaBranchOutboxRunResult

        Dim result As New SilaBranchOutboxRunResult()
        Dim server As VelratoBranchServerRow
        ' -1 stands for "no guard row", and stays that way when the guard table or its Id = 1 row
        ' is missing.
        Dim treeWatermark As Long = -1
        Dim itemWatermark As Long = -1
        Dim companyVersion As String = String.Empty

        Using connection As New SqlConnection(branchConnectionString)
            connection.Open()
            ' Reads the branch server row on this connection with no transaction; Nothing means
            ' this database is not set up as a branch.
            server = VelratoBranchServerStore.TryRead(connection, Nothing)
            If server Is Nothing Then
                result.Status = "not_branch"
                Return result
            End If
            If Not server.IsActive Then
                result.Status = "refreshing"
                Return result
            End If
            If Not CaptureInstalled(connection, Nothing) Then
                result.Status = "no_capture"
                Return result
            End If

            ' When the guard table is missing, the IF sends back no result set, so the reader has
            ' zero fields; the FieldCount test below keeps Read from being called in that case.
            Using command As New SqlCommand(
                "IF OBJECT_ID(N'dbo.TblSilaBranchGuard', N'U') IS NOT NULL " &
                "SELECT TOP(1) TreeWatermark, ItemWatermark FROM dbo.TblSilaBranchGuard WHERE Id = 1", connection)

                Using reader As SqlDataReader = command.ExecuteReader()
                    If reader.FieldCount > 0 AndAlso reader.Read() Then
                        treeWatermark = reader.GetInt64(0)
                        itemWatermark = reader.GetInt64(1)
                    End If
                End Using
            End Using
            ' Read while the connection is still open. It is handed to the Builder only as a
            ' value, since the connection closes before building starts.
            companyVersion = KnownCompanyVersion(connection)

        End Using

        ' Checked after the connection is closed, so the store check opens no database connection
        ' of its own.
        If store Is Nothing OrElse Not store.IsProvisioned Then
            result.Status = "not_provisioned"
            Return result
        End If

        ' The Builder gets the connection string rather than the open connection, and writes its
        ' progress into the same result object returned below.
        Dim builder As New Builder(branchConnectionString, store, server,
                                   treeWatermark, itemWatermark, result) With {
            .CompanyVersion = companyVersion
        }
        ' States are mirrored before building, so the build works from states that are already up
        ' to date.
        builder.MirrorStates()
        builder.Build(settleSeconds, maxRows)
        Return result
    End Function

    ''' <summary>
    ''' Does only the state-mirroring half of RunOnce. Every failed check returns quietly with no
    ''' status. Watermarks are passed as -1, and the run result is thrown away.
    ''' </summary>
    Public Shared Sub MirrorStates(ByVal branchConnectionString As String,
                            ByVal store As VelratoOfflineStore)
        If store Is Nothing OrElse Not store.IsProvisioned Then
            Return
        End If
        Using connection As New SqlConnection(branchConnectionString)
            connection.Open()
            Dim server As VelratoBranchServerRow = VelratoBranchServerStore.TryRead(connection, Nothing)
            If server Is Nothing OrElse Not CaptureInstalled(connection, Nothing) Then
                Return
            End If
            ' Built while the checking connection is still open, but the Builder opens its own
            ' connection from the string.
            Dim builder As New Builder(branchConnectionString, store, server,
                                       -1, -1, New SilaBranchOutboxRunResult())
            builder.MirrorStates()
        End Using
    End Sub

    ''' <summary>
    ''' Sorts outbox rows into dashboard buckets. If capture is not installed, it returns empty
    ''' counts with CaptureInstalled left False. Rows are grouped in SQL, and each group adds its
    ''' row count to at most one bucket, plus Unsettled when flagged. Cards with no outbox row and
    ''' the cloud count are added after that.
    ''' </summary>
    Public Shared Function ReadCounts(ByVal branchConnectionString As String) As SilaBranchOutboxCounts
        Dim counts As New SilaBranchOutboxCounts()
        Using connection As New SqlConnection(branchConnectionString)
            connection.Open()
            If Not CaptureInstalled(connection, Nothing) Then
                Return counts
            End If
            counts.CaptureInstalled = True
            ' A row is settled when it is built and its state is 2, 4 or 5, or it is state 1 with
            ' SendState done or waiting, or it is state 3 with NOT_AT_COMPANY and a positive Seq.
            ' A 'Q' row in state 0 or 2 is also settled when no journal of sheet DocumentType 11
            ' backs it. A NULL SendState or Reason fails these tests, so the row counts as
            ' unsettled.
            Using command As New SqlCommand("SELECT x.Unsettled, x.State, x.SendState, x.Reason, " &
                    "x.ResultCode, x.Built, COUNT_BIG(*) N " &
                    "FROM (SELECT CASE WHEN ((o.BuiltChangeNo = o.ChangeNo AND (o.State IN (2, 4, 5) OR " &
                    "(o.State = 1 AND o.SendState IN ('done', 'waiting')) OR " &
                    "(o.State = 3 AND o.Reason = 'NOT_AT_COMPANY' AND ISNULL(o.Seq, 0) > 0))) OR " &
                    "(o.Family = 'Q' AND o.State IN (0, 2) AND NOT EXISTS (SELECT 1 FROM dbo.TblQaidNo jq " &
                    "JOIN dbo.TblSheet js ON js.SheetID = jq.DocumentType " &
                    "WHERE jq.QaidID = o.KeyId AND js.DocumentType = 11))) " &
                    "THEN 0 ELSE 1 END Unsettled, " &
                    "o.State, ISNULL(o.SendState, '') SendState, ISNULL(o.Reason, '') Reason, " &
                    "ISNULL(o.ResultCode, '') ResultCode, " &
                    "CASE WHEN o.BuiltChangeNo = o.ChangeNo THEN 1 ELSE 0 END Built " &
                    "FROM dbo.TblSilaBranchOutbox o WHERE o.Family <> '#') x " &
                    "GROUP BY x.Unsettled, x.State, x.SendState, x.Reason, x.ResultCode, x.Built",
                    connection)
                command.CommandTimeout = 60
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        ' COUNT_BIG returns bigint, so GetInt64 matches; the CASE columns are int
                        ' literals, so GetInt32 reads them.
                        Dim rowCount As Long = reader.GetInt64(6)
                        Dim countState As Integer = Convert.ToInt32(reader.GetValue(1), Inv)
                        Dim countSend As String = reader.GetString(2)
                        Dim built As Boolean = reader.GetInt32(5) = 1
                        ' Unsettled is added up apart from the bucket chain, so a group can count
                        ' both here and in one bucket below.
                        If reader.GetInt32(0) = 1 Then
                            counts.Unsettled += rowCount
                        End If
                        ' First match wins. A Released group that is not built falls through to
                        ' the later branches. A refused send ('failed') is counted as staying at
                        ' the branch, with its ResultCode under the REFUSED: prefix, not as sent.
                        If countState = CInt(BranchOutboxState.Released) AndAlso built Then
                            counts.Released += rowCount
                        ElseIf countState = CInt(BranchOutboxState.RetryExhausted) Then
                            counts.StaysAtBranch += rowCount
                            Bump(counts.StayReasons, reader.GetString(3), rowCount)
                        ElseIf countState = CInt(BranchOutboxState.Sent) AndAlso countSend = "deposited" Then
                            counts.Sent += rowCount
                        ElseIf countState = CInt(BranchOutboxState.Sent) AndAlso countSend = "done" Then
                            counts.Answered += rowCount
                        ElseIf countState = CInt(BranchOutboxState.Sent) AndAlso countSend = "waiting" Then
                            counts.WaitingAtCompany += rowCount
                            Bump(counts.WaitingReasons, reader.GetString(4), rowCount)
                        ElseIf countState = CInt(BranchOutboxState.Sent) AndAlso countSend = "failed" Then
                            counts.StaysAtBranch += rowCount
                            Bump(counts.StayReasons, RefusedReasonPrefix & reader.GetString(4), rowCount)
                        ElseIf reader.GetInt32(0) = 1 Then
                            If countState = CInt(BranchOutboxState.Sent) OrElse
                               countState = CInt(BranchOutboxState.Unjudged) OrElse
                               Not built Then
                                counts.NotSent += rowCount
                            End If
                        End If
                    End While
                End Using
            End Using
            ' Cards above the watermark with no outbox row are not in the grouped query, so they
            ' are added here. For example, 3 new items add 3 to StaysAtBranch, 3 to Unsettled and
            ' 3 under CARD_CHANGE.
            Dim newCards As Long = CountNewCards(connection)
            If newCards > 0 Then
                counts.StaysAtBranch += newCards
                counts.Unsettled += newCards
                Bump(counts.StayReasons, ReasonCardChange, newCards)
            End If
            ' The cloud count uses both the open connection and the connection string.
            counts.InCloud = SilaBranchMailboxTransport.CountInCloud(connection,
                                                                     branchConnectionString)
        End Using
        Return counts
    End Function

    ''' <summary>
    ''' Adds n to a reason total. A null key is filed under the empty string, and a missing key
    ''' starts at zero.
    ''' </summary>
    Private Shared Sub Bump(ByVal map As SortedDictionary(Of String, Long), ByVal key As String, ByVal n As Long)
        Dim current As Long = 0
        map.TryGetValue(If(key, String.Empty), current)
        map(If(key, String.Empty)) = current + n
    End Sub

    ''' <summary>
    ''' Counts account and item cards whose IDs are above the guard watermarks and have no 'A' or
    ''' 'I' outbox row. It returns 0 when either table is missing.
    ''' </summary>
    Public Shared Function CountNewCards(ByVal connection As SqlConnection) As Long
        Using command As New SqlCommand(
            "IF OBJECT_ID(N'dbo.TblSilaBranchGuard', N'U') IS NULL OR " &
            "OBJECT_ID(N'dbo.TblSilaBranchOutbox', N'U') IS NULL SELECT CAST(0 AS bigint) ELSE " &
            "SELECT (SELECT COUNT_BIG(*) FROM dbo.TblTree t WHERE t.TreeID > g.TreeWatermark " &
            "AND NOT EXISTS (SELECT 1 FROM dbo.TblSilaBranchOutbox o " &
            "WHERE o.Family = 'A' AND o.KeyId = t.TreeID)) + " &
            "(SELECT COUNT_BIG(*) FROM dbo.TblItem i WHERE i.ItemID > g.ItemWatermark " &
            "AND NOT EXISTS (SELECT 1 FROM dbo.TblSilaBranchOutbox o " &
            "WHERE o.Family = 'I' AND o.KeyId = i.ItemID)) " &
            "FROM dbo.TblSilaBranchGuard g WHERE g.Id = 1", connection) With {.CommandTimeout = 60}
            Dim value As Object = command.ExecuteScalar()
            ' With no guard row Id = 1, the outer SELECT returns no rows, so ExecuteScalar returns
            ' Nothing and the count is 0.
            If value Is Nothing OrElse IsDBNull(value) Then
                Return 0
            End If
            Return Convert.ToInt64(value, Inv)
        End Using
    End Function

    ''' <summary>
    ''' Returns -1 when capture is not installed, so callers can tell "not set up" from "nothing
    ''' unsettled". Otherwise it applies the same settled test as the Unsettled column in
    ''' ReadCounts, without the new-card addition made there, so the two totals can differ when new
    ''' cards exist.
    ''' </summary>
    Public Shared Function CountUnsettled(ByVal connection As SqlConnection) As Long
        If Not CaptureInstalled(connection, Nothing) Then
            Return -1
        End If
        ' The ISNULL wrappers make NULL SendState or Reason fail the settled test, so NOT counts
        ' those rows as unsettled, as ReadCounts' CASE does.
        Using command As New SqlCommand(
            "SELECT COUNT_BIG(*) FROM dbo.TblSilaBranchOutbox o " &
            "WHERE o.Family <> '#' AND NOT (" &
            "(o.BuiltChangeNo = o.ChangeNo AND (o.State IN (2, 4, 5) OR " &
            "(o.State = 1 AND ISNULL(o.SendState, '') IN ('done', 'waiting')) OR " &
            "(o.State = 3 AND ISNULL(o.Reason, '') = 'NOT_AT_COMPANY' AND ISNULL(o.Seq, 0) > 0))) OR " &
            "(o.Family = 'Q' AND o.State IN (0, 2) AND NOT EXISTS (SELECT 1 FROM dbo.TblQaidNo jq " &
            "JOIN dbo.TblSheet js ON js.SheetID = jq.DocumentType " &
            "WHERE jq.QaidID = o.KeyId AND js.DocumentType = 11)))", connection) With {.CommandTimeout = 60}
            Return Convert.ToInt64(command.ExecuteScalar(), Inv)
        End Using
    End Function

    ''' <summary>
    ''' Lists held rows, meaning retry-exhausted or refused sends, joined to their source documents
    ''' or cards. It is ordered by date, family and key. If capture is not installed, the list is
    ''' empty.
    ''' </summary>
    Public Shared Function ReadHeld(ByVal branchConnectionString As String) As List(Of SilaBranchHeldRow)
        Dim list As New List(Of SilaBranchHeldRow)()
        Using connection As New SqlConnection(branchConnectionString)
            connection.Open()
            If Not CaptureInstalled(connection, Nothing) Then
                Return list
            End If
            ' Every union branch must give the same twelve columns in the same order, since rows
            ' are read by position. Documents fall back to their ID when DocumentNo is blank.
            ' Cards have no date, and Kind and Sheet are 0 for them.
            Dim sql As String =
                "SELECT * FROM (" &
                "SELECT o.Family, o.KeyId, ISNULL(o.Reason,'') Reason, " &
                "ISNULL(o.SendState,'') SendState, ISNULL(o.Seq,0) Seq, " &
                "CASE WHEN ISNULL(o.Seq,0) > 0 AND ISNULL(o.SendState,'') <> 'pending' THEN 1 ELSE 0 END CanRelease, " &
                "ISNULL(NULLIF(LTRIM(RTRIM(CONVERT(nvarchar(200), s.SheetName))), N''), N'مستند') KindName, " &
                "ISNULL(NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(60), f.DocumentNo), N''))), N''), CONVERT(nvarchar(60), f.FatoraID)) Number, " &
                "f.DocumentDate DocDate, ISNULL(s.DocumentType, 0) Kind, " &
                "f.DocumentType Sheet, f.FatoraID DocumentId " &
                "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblFatora f " &
                "ON o.Family = 'F' AND f.IDNumber = o.KeyId " &
                "LEFT JOIN dbo.TblSheet s ON s.SheetID = f.DocumentType " &
                "WHERE o.State = " & CInt(BranchOutboxState.RetryExhausted).ToString(Inv) & " " &
                "UNION ALL SELECT o.Family, o.KeyId, ISNULL(o.Reason,''), " &
                "ISNULL(o.SendState,''), ISNULL(o.Seq,0), " &
                "CASE WHEN ISNULL(o.Seq,0) > 0 AND ISNULL(o.SendState,'') <> 'pending' THEN 1 ELSE 0 END, " &
                "ISNULL(NULLIF(LTRIM(RTRIM(CONVERT(nvarchar(200), s.SheetName))), N''), N'مستند'), " &
                "ISNULL(NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(60), e.DocumentNo), N''))), N''), CONVERT(nvarchar(60), e.EsalID)), e.DocumentDate, " &
                "ISNULL(s.DocumentType, 0), e.DocumentType, e.EsalID " &
                "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblEsal e " &
                "ON o.Family = 'E' AND e.IDNumber = o.KeyId " &
                "LEFT JOIN dbo.TblSheet s ON s.SheetID = e.DocumentType " &
                "WHERE o.State = " & CInt(BranchOutboxState.RetryExhausted).ToString(Inv) & " " &
                "UNION ALL SELECT o.Family, o.KeyId, ISNULL(o.Reason,''), " &
                "ISNULL(o.SendState,''), ISNULL(o.Seq,0), " &
                "CASE WHEN ISNULL(o.Seq,0) > 0 AND ISNULL(o.SendState,'') <> 'pending' THEN 1 ELSE 0 END, " &
                "ISNULL(NULLIF(LTRIM(RTRIM(CONVERT(nvarchar(200), s.SheetName))), N''), N'قيد'), " &
                "ISNULL(NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(60), q.DocumentNo), N''))), N''), CONVERT(nvarchar(60), q.QaidID)), q.DocumentDate, " &
                "ISNULL(s.DocumentType, 11), q.DocumentType, q.QaidID " &
                "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblQaidNo q " &
                "ON o.Family = 'Q' AND q.QaidID = o.KeyId " &
                "LEFT JOIN dbo.TblSheet s ON s.SheetID = q.DocumentType " &
                "WHERE o.State = " & CInt(BranchOutboxState.RetryExhausted).ToString(Inv) & " " &
                "UNION ALL SELECT o.Family, o.KeyId, ISNULL(o.Reason,''), " &
                "ISNULL(o.SendState,''), ISNULL(o.Seq,0), " &
                "CASE WHEN ISNULL(o.Seq,0) > 0 AND ISNULL(o.SendState,'') <> 'pending' THEN 1 ELSE 0 END, " &
                "ISNULL(NULLIF(LTRIM(RTRIM(CONVERT(nvarchar(200), s.SheetName))), N''), N'مذكرة جرد'), " &
                "ISNULL(NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(60), m.DocumentNo), N''))), N''), CONVERT(nvarchar(60), m.JardSessionID)), m.ApprovalDate, " &
                "24, m.DocumentType, m.JardSessionID " &
                "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblItemJardMemo m " &
                "ON o.Family = 'J' AND m.JardSessionID = o.KeyId " &
                "LEFT JOIN dbo.TblSheet s ON s.SheetID = m.DocumentType " &
                "WHERE o.State = " & CInt(BranchOutboxState.RetryExhausted).ToString(Inv) & " " &
                "UNION ALL SELECT o.Family, o.KeyId, ISNULL(o.Reason,''), " &
                "ISNULL(o.SendState,''), ISNULL(o.Seq,0), " &
                "CASE WHEN ISNULL(o.Seq,0) > 0 AND ISNULL(o.SendState,'') <> 'pending' THEN 1 ELSE 0 END, " &
                "N'بطاقة حساب — ' + ISNULL(LTRIM(RTRIM(CONVERT(nvarchar(180), t.TreeName))), N''), " &
                "LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(60), t.TreeNum), N''))), NULL, " &
                "0, 0, o.KeyId " &
                "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblTree t " &
                "ON o.Family = 'A' AND t.TreeID = o.KeyId " &
                "WHERE o.State = " & CInt(BranchOutboxState.RetryExhausted).ToString(Inv) & " " &
                "UNION ALL SELECT o.Family, o.KeyId, ISNULL(o.Reason,''), " &
                "ISNULL(o.SendState,''), ISNULL(o.Seq,0), " &
                "CASE WHEN ISNULL(o.Seq,0) > 0 AND ISNULL(o.SendState,'') <> 'pending' THEN 1 ELSE 0 END, " &
                "N'بطاقة صنف — ' + ISNULL(LTRIM(RTRIM(CONVERT(nvarchar(180), i.ItemName))), N''), " &
                "LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(60), i.ItemCode), N''))), NULL, " &
                "0, 0, o.KeyId " &
                "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblItem i " &
                "ON o.Family = 'I' AND i.ItemID = o.KeyId " &
                "WHERE o.State = " & CInt(BranchOutboxState.RetryExhausted).ToString(Inv)
            ' The category, party-link and financial branches are added only when their tables
            ' exist, so the query compiles on databases without them.
            If TableExists(connection, Nothing, "TblItemCategory") Then
                sql &= " UNION ALL SELECT o.Family, o.KeyId, ISNULL(o.Reason,''), " &
                    "ISNULL(o.SendState,''), ISNULL(o.Seq,0), " &
                    "CASE WHEN ISNULL(o.Seq,0) > 0 AND ISNULL(o.SendState,'') <> 'pending' THEN 1 ELSE 0 END, " &
                    "N'فئة أصناف — ' + ISNULL(LTRIM(RTRIM(CONVERT(nvarchar(180), c.CategoryName))), N''), " &
                    "LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(60), c.CategoryCode), N''))), NULL, " &
                    "0, 0, o.KeyId " &
                    "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblItemCategory c " &
                    "ON o.Family = 'G' AND c.CategoryID = o.KeyId " &
                    "WHERE o.State = " & CInt(BranchOutboxState.RetryExhausted).ToString(Inv)
            End If
            If TableExists(connection, Nothing, "TblPartyLink") AndAlso
               TableExists(connection, Nothing, "TblParty") Then
                sql &= " UNION ALL SELECT o.Family, o.KeyId, ISNULL(o.Reason,''), " &
                    "ISNULL(o.SendState,''), ISNULL(o.Seq,0), " &
                    "CASE WHEN ISNULL(o.Seq,0) > 0 AND ISNULL(o.SendState,'') <> 'pending' THEN 1 ELSE 0 END, " &
                    "N'حساب تحليلي — ' + ISNULL(LTRIM(RTRIM(CONVERT(nvarchar(180), p.PartyName))), N''), " &
                    "LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(60), t.TreeNum), N''))), NULL, " &
                    "0, 0, o.KeyId " &
                    "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblPartyLink l " &
                    "ON o.Family = 'P' AND l.LinkID = o.KeyId " &
                    "LEFT JOIN dbo.TblParty p ON p.PartyID = l.PartyID " &
                    "LEFT JOIN dbo.TblTree t ON t.TreeID = l.TreeID " &
                    "WHERE o.State = " & CInt(BranchOutboxState.RetryExhausted).ToString(Inv)
            End If
            If TableExists(connection, Nothing, "TblFinancialTxn") Then
                sql &= " UNION ALL SELECT o.Family, o.KeyId, ISNULL(o.Reason,''), " &
                       "ISNULL(o.SendState,''), ISNULL(o.Seq,0), " &
                       "CASE WHEN ISNULL(o.Seq,0) > 0 AND ISNULL(o.SendState,'') <> 'pending' THEN 1 ELSE 0 END, " &
                       "ISNULL(NULLIF(LTRIM(RTRIM(CONVERT(nvarchar(200), s.SheetName))), N''), N'مستند'), " &
                       "ISNULL(NULLIF(LTRIM(RTRIM(ISNULL(CONVERT(nvarchar(60), h.DocumentNo), N''))), N''), CONVERT(nvarchar(60), h.FinancialTxnID)), h.DocumentDate, " &
                       "25, h.DocumentType, h.FinancialTxnID " &
                       "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblFinancialTxn h " &
                       "ON o.Family = 'T' AND h.IDNumber = o.KeyId " &
                       "LEFT JOIN dbo.TblSheet s ON s.SheetID = h.DocumentType " &
                       "WHERE o.State = " & CInt(BranchOutboxState.RetryExhausted).ToString(Inv)
            End If
            ' Widens every branch added so far from retry-exhausted only to also include Sent rows
            ' whose SendState is 'failed'. A new branch is widened only if its WHERE text matches
            ' this string exactly.
            sql = sql.Replace("WHERE o.State = " & CInt(BranchOutboxState.RetryExhausted).ToString(Inv),
                "WHERE (o.State = " & CInt(BranchOutboxState.RetryExhausted).ToString(Inv) &
                " OR (o.State = " & CInt(BranchOutboxState.Sent).ToString(Inv) &
                " AND o.SendState = 'failed'))")
            ' Refused rows show 'REFUSED:' plus their ResultCode as the reason, as in ReadCounts.
            ' Both rewrites run before the unions below are appended, so those unions keep their
            ' own SQL unchanged.
            sql = sql.Replace("ISNULL(o.Reason,'')",
                "CASE WHEN o.State = " & CInt(BranchOutboxState.Sent).ToString(Inv) &
                " THEN 'REFUSED:' + ISNULL(o.ResultCode,'') ELSE ISNULL(o.Reason,'') END")
            sql &= EditHeldUnion(connection)
            sql &= ShiftHeldUnionSql(connection)
            sql &= OwnedHeldUnion(connection)
            sql &= OrderPriceHeldUnion()
            ' Rows with a NULL date (cards) sort first, since SQL Server puts NULL before dates in
            ' ascending order.
            sql &= ") h ORDER BY h.DocDate, h.Family, h.KeyId"
            ' Columns 3 (SendState) and 4 (Seq) are selected but not read; CanRelease already
            ' combines them, being 1 only when Seq is positive and SendState is not 'pending'.
            Using command As New SqlCommand(sql, connection) With {.CommandTimeout = 60}
                Using reader As SqlDataReader = command.ExecuteReader()
                    While reader.Read()
                        list.Add(New SilaBranchHeldRow() With {
                            .Family = reader.GetString(0),
                            .KeyId = Convert.ToInt64(reader.GetValue(1), Inv),
                            .Reason = reader.GetString(2),
                            .KindName = reader.GetString(6),
                            .Number = reader.GetString(7),
                            .DocDate = If(IsDBNull(reader.GetValue(8)), New Date?(), CType(reader.GetValue(8), Date)),
                            .CanRelease = (Convert.ToInt32(reader.GetValue(5), Inv) = 1),
                            .Kind = Convert.ToInt32(reader.GetValue(9), Inv),
                            .Sheet = Convert.ToInt64(reader.GetValue(10), Inv),
                            .DocumentId = Convert.ToInt64(reader.GetValue(11), Inv)
                        })
                    End While
                End Using
            End Using
        End Using
        Return list
    End Function

    ''' <summary>
    ''' Queues every built, refused send again by adding one to its ChangeNo, and returns how many
    ''' rows changed.
    ''' </summary>
    Public Shared Function RetryRefused(ByVal branchConnectionString As String) As Integer
        Try
            Using connection As New SqlConnection(branchConnectionString)
                connection.Open()
                If Not CaptureInstalled(connection, Nothing) Then
                    Return 0
                End If
                ' The BuiltChangeNo = ChangeNo test means a row already queued is not bumped
                ' twice, so two calls in a row return N and then 0.
                Using command As New SqlCommand(
                    "UPDATE o SET ChangeNo = o.ChangeNo + 1 " &
                    "FROM dbo.TblSilaBranchOutbox o " &
                    "WHERE o.Family <> '#' AND o.BuiltChangeNo = o.ChangeNo " &
                    "AND o.State = " & CInt(BranchOutboxState.Sent).ToString(Inv) &
                    " AND o.SendState = 'failed'; SELECT @@ROWCOUNT;", connection) With {.CommandTimeout = 60}
                    Dim value As Object = command.ExecuteScalar()
                    Return If(value Is Nothing OrElse IsDBNull(value), 0, Convert.ToInt32(value, Inv))
                End Using
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch retry refused: " & ex.GetType().Name)
            Return 0
        End Try
    End Function
End Class
