' Installs and removes SQL Server triggers that record changes to the tables listed in OwnedSpecs
' as entries in TblSilaBranchOutbox, and reconciles a branch's outbox against a contract's
' per-family watermarks. InstallOwnedCapture first writes a '#' marker row for each table and then
' rebuilds that table's trigger from the batch OwnedTriggerSql generates. The trigger reads the
' marker to reject edits to rows that existed at install time and to rows whose outbox entry is
' frozen, and otherwise bumps or creates outbox entries. ReconcileWindowStart picks a start date,
' ReconcileRows and ReconcileAddUnrecorded list and enrol documents from that date, and
' ReconcileHold and ReconcileReset move one entry between states, each on its own connection.
Imports System.Text
Imports System.Data.SqlClient

Partial Public NotInheritable Class SilaBranchOutbox

    ''' <summary>
    ''' Builds the CREATE TRIGGER batch for one OwnedSpecs table, and First throws if the table is
    ''' not listed. Content columns the table lacks are dropped so the batch compiles on older
    ''' schemas. The trigger runs after insert, update and delete, where deleted holds old rows and
    ''' inserted holds new ones, so an insert has no deleted rows and a delete has no inserted rows.
    ''' </summary>
    Friend Shared Function OwnedTriggerSql(table As String, existingColumns As ICollection(Of String)) As String
        Dim spec = OwnedSpecs.First(Function(s) s.Table = table)
        Dim mark = spec.Key
        ' Matching here uses the collection's own comparer, while the wait column below is matched
        ' ignoring case.
        Dim content = spec.Content.Where(Function(c) existingColumns.Contains(c)).ToList()
        Dim sb As New StringBuilder()
        sb.Append("CREATE TRIGGER ").Append("dbo.").Append(TriggerPrefix).Append(spec.Table) _
          .Append(" ON dbo.").Append(spec.Table) _
          .Append(" AFTER INSERT, UPDATE, DELETE AS").Append(vbLf)
        sb.Append("BEGIN").Append(vbLf)
        sb.Append("  SET NOCOUNT ON;").Append(vbLf)
        ' If TblSilaBranchServer is absent, the trigger does nothing and the write goes through
        ' unrecorded.
        sb.Append("  IF OBJECT_ID(N'dbo.").Append("TblSilaBranchServer").Append("', N'U') IS NULL RETURN;").Append(vbLf)
        ' @w is the ChangeNo of the '#' marker row that InstallOwnedCapture seeds with the table's
        ' highest key at install time. If there is no marker, the trigger returns without
        ' recording anything.
        sb.Append("  DECLARE @w bigint = (SELECT TOP(1) ChangeNo FROM dbo.").Append(TableName) _
          .Append(" WHERE Family = '").Append("#").Append("' AND KeyId = ").Append(spec.MarkKey.ToString(Inv)).Append(");").Append(vbLf)
        sb.Append("  IF @w IS NULL RETURN;").Append(vbLf)
        ' Rows whose key is at or below the install-time maximum cannot be updated or deleted. For
        ' example, with @w = 120, editing row 100 raises error 50741 and rolls the statement back,
        ' while editing row 121 passes. Inserts never reach this check because deleted is empty
        ' for them.
        sb.Append("  IF EXISTS (SELECT 1 FROM deleted d WHERE d.").Append(mark).Append(" <= @w)").Append(vbLf)
        ' Single quotes are doubled so the message stays a valid N'...' literal.
        sb.Append("    THROW ").Append(50741.ToString(Inv)).Append(", N'").Append("هذا المستند جاء من الشركة، وتعديله أو حذفه يكون مع الاتصال بالشركة.".Replace("'", "''")).Append("', 1;").Append(vbLf)
        sb.Append("  DECLARE @k TABLE (K bigint NOT NULL PRIMARY KEY);").Append(vbLf)
        ' The primary key on @k keeps each key once, even when HeaderKeys yields it from both
        ' inserted and deleted.
        sb.Append("  INSERT @k (K) ").Append(HeaderKeys(mark)).Append(";").Append(vbLf)
        sb.Append("  IF NOT EXISTS (SELECT 1 FROM @k) RETURN;").Append(vbLf)
        ' Blocks changes to keys whose outbox entry has Frozen = 1. A delete has no matching
        ' inserted row, so i.key is NULL and the statement is rejected.
        sb.Append("  IF EXISTS (SELECT 1 FROM deleted d JOIN dbo.").Append(TableName).Append(" o ON o.Family = '").Append(spec.Family) _
          .Append("' AND o.KeyId = d.").Append(mark).Append(" AND o.Frozen = 1").Append(vbLf)
        sb.Append("             LEFT JOIN inserted i ON i.").Append(mark).Append(" = d.").Append(mark) _
          .Append(vbLf).Append("             WHERE i.").Append(mark).Append(" IS NULL")
        ' An update is rejected only when a content column differs. INTERSECT returns no row when
        ' the values differ, and it treats two NULLs as equal. With no content columns, only
        ' deletes of frozen entries are rejected.
        If content.Count > 0 Then
            sb.Append(" OR NOT EXISTS (SELECT ").Append(String.Join(", ", content.Select(Function(c) "i." & c)))
            sb.Append(" INTERSECT SELECT ").Append(String.Join(", ", content.Select(Function(c) "d." & c))).Append(")")
        End If
        sb.Append(")").Append(vbLf)
        sb.Append("    THROW ").Append(50741.ToString(Inv)).Append(", N'").Append(AnsweredLine.Replace("'", "''")).Append("', 1;").Append(vbLf)
        ' Every existing entry for an affected key gets ChangeNo + 1, which marks the document as
        ' changed since its last build.
        sb.Append("  UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() FROM dbo.") _
          .Append(TableName).Append(" o JOIN @k k ON o.Family = '").Append(spec.Family).Append("' AND o.KeyId = k.K;").Append(vbLf)
        Dim waitCol As String = If(spec.WaitColumn, String.Empty)
        ' When the table has the wait column, ReadyUtc follows that flag. The first update stamps
        ' ReadyUtc when the flag goes from nonzero to zero and ReadyUtc is still NULL. The second
        ' update clears ReadyUtc when the flag goes from zero to nonzero. Both updates join
        ' inserted and deleted, so they act on updates only.
        If waitCol.Length > 0 AndAlso existingColumns.Contains(waitCol, StringComparer.OrdinalIgnoreCase) Then
            sb.Append("  UPDATE o SET ReadyUtc = SYSUTCDATETIME() FROM dbo.").Append(TableName) _
              .Append(" o JOIN @k k ON o.Family = '").Append(spec.Family).Append("' AND o.KeyId = k.K").Append(vbLf)
            sb.Append("    JOIN inserted i2 ON i2.").Append(mark).Append(" = k.K JOIN deleted d2 ON d2.").Append(mark).Append(" = k.K").Append(vbLf)
            sb.Append("    WHERE ISNULL(d2.").Append(waitCol).Append(", 0) <> 0 AND ISNULL(i2.").Append(waitCol) _
              .Append(", 0) = 0 AND o.ReadyUtc IS NULL;").Append(vbLf)
            sb.Append("  UPDATE o SET ReadyUtc = NULL FROM dbo.").Append(TableName) _
              .Append(" o JOIN @k k ON o.Family = '").Append(spec.Family).Append("' AND o.KeyId = k.K").Append(vbLf)
            sb.Append("    JOIN inserted i2 ON i2.").Append(mark).Append(" = k.K JOIN deleted d2 ON d2.").Append(mark).Append(" = k.K").Append(vbLf)
            sb.Append("    WHERE ISNULL(d2.").Append(waitCol).Append(", 0) = 0 AND ISNULL(i2.").Append(waitCol) _
              .Append(", 0) <> 0;").Append(vbLf)
            ' New keys get an entry that is ready at once unless the current row has a nonzero
            ' wait flag. After a delete the LEFT JOIN finds no row, ISNULL gives 0, and ReadyUtc
            ' is set.
            sb.Append("  INSERT dbo.").Append(TableName).Append(" (Family, KeyId, ReadyUtc) SELECT '") _
              .Append(spec.Family).Append("', k.K,").Append(vbLf)
            sb.Append("    CASE WHEN ISNULL(h.").Append(waitCol).Append(", 0) = 0 THEN SYSUTCDATETIME() END FROM @k k").Append(vbLf)
            sb.Append("    LEFT JOIN dbo.").Append(spec.Table).Append(" h ON h.").Append(mark).Append(" = k.K").Append(vbLf)
            sb.Append("    WHERE NOT EXISTS (SELECT 1 FROM dbo.").Append(TableName).Append(" o WHERE o.Family = '") _
              .Append(spec.Family).Append("' AND o.KeyId = k.K);").Append(vbLf)
        Else
            ' Without a wait column, every newly seen key is marked ready immediately. Keys that
            ' already have an entry were handled by the ChangeNo update above.
            sb.Append("  INSERT dbo.").Append(TableName).Append(" (Family, KeyId, ReadyUtc) SELECT '") _
              .Append(spec.Family).Append("', k.K, SYSUTCDATETIME() FROM @k k").Append(vbLf)
            sb.Append("    WHERE NOT EXISTS (SELECT 1 FROM dbo.").Append(TableName).Append(" o WHERE o.Family = '") _
              .Append(spec.Family).Append("' AND o.KeyId = k.K);").Append(vbLf)
        End If
        sb.Append("END")
        Return sb.ToString()
    End Function

    Private Shared Sub InstallOwnedCapture(connection As SqlConnection, transaction As SqlTransaction, seedStamp As String)
        Dim stamp As String = VelratoBranchServerStore.Cut((If(seedStamp, String.Empty)).Trim(), 40)
        For Each spec As OwnedSpec In OwnedSpecs
            Dim cols As New List(Of String)()
            ' OBJECT_ID returns NULL for a missing table, so the query yields no columns and the
            ' table is skipped below. The column list is passed on to OwnedTriggerSql.
            Using cmd As New SqlCommand("SELECT name FROM sys.columns WHERE object_id = OBJECT_ID(N'dbo." & spec.Table & "', N'U')", connection, transaction)
                Using rd As SqlDataReader = cmd.ExecuteReader()
                    While rd.Read()
                        cols.Add(rd.GetString(0))
                    End While
                End Using
            End Using
            If cols.Count = 0 Then
                Continue For
            End If
            ' Seeds the '#' marker with the table's current highest key, or 0 when the table is
            ' empty. An existing marker is overwritten only when its Reason differs from the
            ' stamp. For example, a run with stamp A and max key 120 stores 120; a rerun with A at
            ' max 150 keeps 120, while a run with B stores 150. A missing marker is inserted with
            ' State 2.
            Using cmd As New SqlCommand("DECLARE @m bigint = ISNULL((SELECT MAX(" & spec.Key & ") FROM dbo." & spec.Table & "), 0); " &
                                        "UPDATE dbo.TblSilaBranchOutbox SET ChangeNo = @m, BuiltChangeNo = @m, Reason = @s, LastUtc = SYSUTCDATETIME() " &
                                        "WHERE Family = '#' AND KeyId = @k AND ISNULL(Reason, '') <> @s; " &
                                        "IF NOT EXISTS (SELECT 1 FROM dbo.TblSilaBranchOutbox WHERE Family = '#' AND KeyId = @k) " &
                                        "INSERT dbo.TblSilaBranchOutbox (Family, KeyId, ChangeNo, BuiltChangeNo, State, Reason) VALUES ('#', @k, @m, @m, " & 2.ToString(Inv) & ", @s);",
                                        connection, transaction) With {.CommandTimeout = 120}
                cmd.Parameters.Add("@k", SqlDbType.BigInt).Value = spec.MarkKey
                cmd.Parameters.Add("@s", SqlDbType.VarChar, 40).Value = stamp
                cmd.ExecuteNonQuery()
            End Using
            ' The marker is written before the trigger is created because the trigger returns
            ' early when no marker exists. Dropping first lets a reinstall pick up new columns.
            Exec(connection, transaction, "IF OBJECT_ID(N'dbo." & TriggerPrefix & spec.Table & "', N'TR') IS NOT NULL DROP TRIGGER dbo." & TriggerPrefix & spec.Table & ";")
            Exec(connection, transaction, OwnedTriggerSql(spec.Table, cols))
        Next
    End Sub

    ''' <summary>
    ''' Counts one trigger for each OwnedSpecs table that TableExists reports, which matches the
    ''' tables InstallOwnedCapture does not skip.
    ''' </summary>
    Private Shared Function OwnedRequiredTriggers(connection As SqlConnection, transaction As SqlTransaction) As Integer
        Dim n As Integer = 0
        For Each spec As OwnedSpec In OwnedSpecs
            If TableExists(connection, transaction, spec.Table) Then
                n += 1
            End If
        Next
        Return n
    End Function

    ''' <summary>
    ''' Drops only the triggers, without a transaction, and leaves the '#' marker rows and outbox
    ''' entries in place.
    ''' </summary>
    Private Shared Sub RemoveOwnedCapture(connection As SqlConnection)
        For Each spec As OwnedSpec In OwnedSpecs
            Exec(connection, Nothing, "IF OBJECT_ID(N'dbo." & TriggerPrefix & spec.Table & "', N'TR') IS NOT NULL DROP TRIGGER dbo." & TriggerPrefix & spec.Table & ";")
        Next
    End Sub

    ''' <summary>
    ''' Returns a fragment that starts with UNION ALL, or an empty string when neither table exists,
    ''' so the caller can append it unchanged. Each branch must keep the same twelve columns, in the
    ''' same order, as the query it is appended to. Only State 3 entries are listed: family 'R' is
    ''' joined to payroll runs and family 'V' to asset movements.
    ''' </summary>
    Private Shared Function OwnedHeldUnion(connection As SqlConnection) As String
        Dim sql As String = String.Empty
        If TableExists(connection, Nothing, "TblPayrollRun") Then
            ' The sixth column is 1 when the entry has a Seq and its SendState is not 'pending'.
            ' The number shown is the trimmed RunNo, or the run ID as text when RunNo is blank.
            sql &= " UNION ALL SELECT o.Family, o.KeyId, ISNULL(o.Reason,''), ISNULL(o.SendState,''), ISNULL(o.Seq,0), " &
                   "CASE WHEN ISNULL(o.Seq,0) > 0 AND ISNULL(o.SendState,'') <> 'pending' THEN 1 ELSE 0 END, " &
                   "N'كشف مرتبات', ISNULL(NULLIF(LTRIM(RTRIM(CONVERT(nvarchar(60), r.RunNo))), N''), CONVERT(nvarchar(60), r.PayrollRunID)), " &
                   "r.PeriodEnd, 0, 0, r.PayrollRunID FROM dbo.TblSilaBranchOutbox o " &
                   "JOIN dbo.TblPayrollRun r ON o.Family = 'R' AND r.PayrollRunID = o.KeyId WHERE o.State = " & 3.ToString(Inv)
        End If
        If TableExists(connection, Nothing, "TblFixedAssetMovement") Then
            sql &= " UNION ALL SELECT o.Family, o.KeyId, ISNULL(o.Reason,''), ISNULL(o.SendState,''), ISNULL(o.Seq,0), " &
                   "CASE WHEN ISNULL(o.Seq,0) > 0 AND ISNULL(o.SendState,'') <> 'pending' THEN 1 ELSE 0 END, " &
                   "N'حركة أصل', CONVERT(nvarchar(60), m.MovementID), m.MovementDate, 0, 0, m.MovementID " &
                   "FROM dbo.TblSilaBranchOutbox o " &
                   "JOIN dbo.TblFixedAssetMovement m ON o.Family = 'V' AND m.MovementID = o.KeyId WHERE o.State = " & 3.ToString(Inv)
        End If
        Return sql
    End Function

    ' ===== حدّ المراجعة: أقدم تاريخ بين أحدث 3 تواريخ لمستندات الفرع بعد علامة العقد =====
    Friend Shared Function ReconcileWindowStart(branchConnectionString As String, contract As VelratoBranchServerRow) As Date?
        ' Returns Nothing when there is no contract, no capture, or no family with a watermark of
        ' at least 0.
        If contract Is Nothing Then
            Return Nothing
        End If
        Using connection As New SqlConnection(branchConnectionString)
            connection.Open()
            If Not CaptureInstalled(connection, Nothing) Then
                Return Nothing
            End If
            Dim parts As New List(Of String)()
            ' A negative watermark leaves its family out. Each part takes dates of live documents
            ' (not deleted, not waiting) whose key is above the watermark.
            If contract.FatoraWatermark >= 0 Then
                parts.Add("SELECT h.DocumentDate d FROM dbo.TblFatora h WHERE h.IDNumber > @f AND ISNULL(h.Del, 0) = 0 AND ISNULL(h.DocumentWait, 0) = 0 AND h.DocumentDate IS NOT NULL")
            End If
            If contract.EsalWatermark >= 0 Then
                parts.Add("SELECT h.DocumentDate d FROM dbo.TblEsal h WHERE h.IDNumber > @e AND ISNULL(h.Del, 0) = 0 AND ISNULL(h.DocumentWait, 0) = 0 AND h.DocumentDate IS NOT NULL")
            End If
            If contract.QaidWatermark >= 0 Then
                parts.Add("SELECT h.DocumentDate d FROM dbo.TblQaidNo h WHERE h.QaidID > @q AND ISNULL(h.Del, 0) = 0 AND ISNULL(h.DocumentWait, 0) = 0 AND h.DocumentDate IS NOT NULL" & JournalBookOnly("h"))
            End If
            If contract.FinancialTxnWatermark >= 0 AndAlso TableExists(connection, Nothing, "TblFinancialTxn") Then
                parts.Add("SELECT h.DocumentDate d FROM dbo.TblFinancialTxn h WHERE h.IDNumber > @t AND ISNULL(h.Del, 0) = 0 AND ISNULL(h.DocumentWait, 0) = 0")
            End If
            If parts.Count = 0 Then
                Return Nothing
            End If
            ' DISTINCT TOP(3) with a descending order keeps the three most recent distinct dates,
            ' and MIN picks the oldest of them. For example, dates 10, 10, 9, 7, 5 give 10, 9, 7,
            ' so the result is 7. Any time part is dropped from the result.
            Using cmd As New SqlCommand("SELECT MIN(t.d) FROM (SELECT DISTINCT TOP(" & 3.ToString(Inv) & ") x.d FROM (" &
                                        String.Join(" UNION ALL ", parts) & ") x ORDER BY x.d DESC) t", connection) With {.CommandTimeout = 60}
                ' All four parameters are always bound, even when their part is left out, since an
                ' unused parameter does no harm.
                cmd.Parameters.Add("@f", SqlDbType.BigInt).Value = contract.FatoraWatermark
                cmd.Parameters.Add("@e", SqlDbType.BigInt).Value = contract.EsalWatermark
                cmd.Parameters.Add("@q", SqlDbType.BigInt).Value = contract.QaidWatermark
                cmd.Parameters.Add("@t", SqlDbType.BigInt).Value = contract.FinancialTxnWatermark
                Dim scalar = cmd.ExecuteScalar()
                If scalar Is Nothing OrElse IsDBNull(scalar) Then
                    Return Nothing
                End If
                Return CDate(scalar).Date
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Limits journal headers to those whose DocumentType names a TblSheet row with DocumentType
    ''' 11. The same filter is used in the window, the listing and the enrolment queries.
    ''' </summary>
    Private Shared Function JournalBookOnly(alias1 As String) As String
        Return " AND EXISTS (SELECT 1 FROM dbo.TblSheet s WHERE s.SheetID = " & alias1 & ".DocumentType AND s.DocumentType = 11)"
    End Function

    Friend Shared Function ReconcileRows(branchConnectionString As String, fromDate As Date) As List(Of VelratoBranchReconcileRow)
        Dim result = New List(Of VelratoBranchReconcileRow)()
        Using connection As New SqlConnection(branchConnectionString)
            connection.Open()
            If Not CaptureInstalled(connection, Nothing) Then
                Return result
            End If
            ' المحجوز يُعرض حتى لو كان خارج نافذة الفترة
            Dim heldTail As String = " AND o.Seq > 0 AND o.RequestId IS NOT NULL AND ((o.State = " &
                1.ToString(Inv) & ") OR (o.State = " & 3.ToString(Inv) & " AND o.Reason = '" & ReasonNotAtCompany & "'))"
            Dim parts As New List(Of String)()
            ' Only the first part names its columns, because UNION ALL takes its names from the
            ' first SELECT. Each part must keep the same ten columns in the same order. KindName
            ' falls back to a fixed label when the sheet name is blank.
            parts.Add("SELECT o.Family, o.KeyId, o.RequestId, ISNULL(o.SendState, '') SendState, o.Seq, o.State, " &
                      "ISNULL(NULLIF(LTRIM(RTRIM(CONVERT(nvarchar(200), s.SheetName))), N''), N'مستند') KindName, " &
                      "ISNULL(CONVERT(nvarchar(100), h.DocumentNo), N'') Number, h.DocumentDate DocDate, " &
                      "CONVERT(decimal(28, 3), ISNULL(h.FatoraTotal, 0)) Total " &
                      "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblFatora h ON o.Family = 'F' AND h.IDNumber = o.KeyId " &
                      "LEFT JOIN dbo.TblSheet s ON s.SheetID = h.DocumentType WHERE (h.DocumentDate >= @from OR o.State = " & 3.ToString(Inv) & ")" & heldTail)
            parts.Add("SELECT o.Family, o.KeyId, o.RequestId, ISNULL(o.SendState, ''), o.Seq, o.State, " &
                      "ISNULL(NULLIF(LTRIM(RTRIM(CONVERT(nvarchar(200), s.SheetName))), N''), N'مستند'), " &
                      "ISNULL(CONVERT(nvarchar(100), h.DocumentNo), N''), h.DocumentDate, " &
                      "CONVERT(decimal(28, 3), ISNULL(h.EsalAlQema, 0)) " &
                      "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblEsal h ON o.Family = 'E' AND h.IDNumber = o.KeyId " &
                      "LEFT JOIN dbo.TblSheet s ON s.SheetID = h.DocumentType WHERE (h.DocumentDate >= @from OR o.State = " & 3.ToString(Inv) & ")" & heldTail)
            ' A journal's total is the sum of ma over its non-deleted lines, or 0 when it has
            ' none. Financial transactions below always report 0.
            parts.Add("SELECT o.Family, o.KeyId, o.RequestId, ISNULL(o.SendState, ''), o.Seq, o.State, " &
                      "ISNULL(NULLIF(LTRIM(RTRIM(CONVERT(nvarchar(200), s.SheetName))), N''), N'قيد'), " &
                      "ISNULL(CONVERT(nvarchar(100), h.DocumentNo), N''), h.DocumentDate, " &
                      "CONVERT(decimal(28, 3), ISNULL((SELECT SUM(ISNULL(k.ma, 0)) FROM dbo.TblQaid k " &
                      "WHERE k.QaidID = h.QaidID AND ISNULL(k.Del, 0) = 0), 0)) " &
                      "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblQaidNo h ON o.Family = 'Q' AND h.QaidID = o.KeyId " &
                      "LEFT JOIN dbo.TblSheet s ON s.SheetID = h.DocumentType WHERE (h.DocumentDate >= @from OR o.State = " & 3.ToString(Inv) & ")" & heldTail & JournalBookOnly("h"))
            If TableExists(connection, Nothing, "TblFinancialTxn") Then
                parts.Add("SELECT o.Family, o.KeyId, o.RequestId, ISNULL(o.SendState, ''), o.Seq, o.State, " &
                          "ISNULL(NULLIF(LTRIM(RTRIM(CONVERT(nvarchar(200), s.SheetName))), N''), N'مستند'), " &
                          "ISNULL(CONVERT(nvarchar(100), h.DocumentNo), N''), h.DocumentDate, CONVERT(decimal(28, 3), 0) " &
                          "FROM dbo.TblSilaBranchOutbox o JOIN dbo.TblFinancialTxn h ON o.Family = 'T' AND h.IDNumber = o.KeyId " &
                          "LEFT JOIN dbo.TblSheet s ON s.SheetID = h.DocumentType WHERE (h.DocumentDate >= @from OR o.State = " & 3.ToString(Inv) & ")" & heldTail)
            End If
            Using cmd As New SqlCommand(String.Join(" UNION ALL ", parts), connection) With {.CommandTimeout = 120}
                cmd.Parameters.Add("@from", SqlDbType.Date).Value = fromDate
                Using rd As SqlDataReader = cmd.ExecuteReader()
                    While rd.Read()
                        ' GetGuid is used here because heldTail rules out NULL RequestIds.
                        ' HeldNotAtCompany is true for every State 3 row.
                        result.Add(New VelratoBranchReconcileRow With {
                            .Family = rd.GetString(0),
                            .KeyId = Convert.ToInt64(rd.GetValue(1), Inv),
                            .RequestId = rd.GetGuid(2),
                            .SendState = rd.GetString(3),
                            .Seq = Convert.ToInt64(rd.GetValue(4), Inv),
                            .HeldNotAtCompany = Convert.ToInt32(rd.GetValue(5), Inv) = 3,
                            .KindName = rd.GetString(6),
                            .Number = rd.GetString(7),
                            .DocDate = If(rd.IsDBNull(8), CType(Nothing, Date?), rd.GetDateTime(8)),
                            .Total = Convert.ToDecimal(rd.GetValue(9), Inv)})
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Enrols live documents above each watermark and dated on or after fromDate that have no
    ''' outbox entry yet, and returns how many entries were added. Only Family and KeyId are
    ''' inserted, so the other columns take the table's defaults.
    ''' </summary>
    Friend Shared Function ReconcileAddUnrecorded(branchConnectionString As String, contract As VelratoBranchServerRow, fromDate As Date) As Integer
        If contract Is Nothing Then
            Return 0
        End If
        Using connection As New SqlConnection(branchConnectionString)
            connection.Open()
            If Not CaptureInstalled(connection, Nothing) Then
                Return 0
            End If
            ' {0} is filled with the family letter and {1} with the key column. The check keeps a
            ' document from being enrolled twice.
            Dim notExists As String = " AND NOT EXISTS (SELECT 1 FROM dbo.TblSilaBranchOutbox o WHERE o.Family = '{0}' AND o.KeyId = {1})"
            Dim sb As New StringBuilder("SET NOCOUNT ON; DECLARE @n int = 0; ")
            If contract.FatoraWatermark >= 0 Then
                sb.Append("INSERT dbo.").Append(TableName).Append(" (Family, KeyId) SELECT 'F', h.IDNumber FROM dbo.TblFatora h ") _
                  .Append("WHERE h.IDNumber > @f AND ISNULL(h.Del, 0) = 0 AND ISNULL(h.DocumentWait, 0) = 0 AND h.DocumentDate >= @from") _
                  .Append(String.Format(Inv, notExists, "F", "h.IDNumber")).Append("; SET @n += @@ROWCOUNT; ")
            End If
            If contract.EsalWatermark >= 0 Then
                sb.Append("INSERT dbo.").Append(TableName).Append(" (Family, KeyId) SELECT 'E', h.IDNumber FROM dbo.TblEsal h ") _
                  .Append("WHERE h.IDNumber > @e AND ISNULL(h.Del, 0) = 0 AND ISNULL(h.DocumentWait, 0) = 0 AND h.DocumentDate >= @from") _
                  .Append(String.Format(Inv, notExists, "E", "h.IDNumber")).Append("; SET @n += @@ROWCOUNT; ")
            End If
            If contract.QaidWatermark >= 0 Then
                sb.Append("INSERT dbo.").Append(TableName).Append(" (Family, KeyId) SELECT 'Q', h.QaidID FROM dbo.TblQaidNo h ") _
                  .Append("WHERE h.QaidID > @q AND ISNULL(h.Del, 0) = 0 AND ISNULL(h.DocumentWait, 0) = 0 AND h.DocumentDate >= @from") _
                  .Append(JournalBookOnly("h")) _
                  .Append(String.Format(Inv, notExists, "Q", "h.QaidID")).Append("; SET @n += @@ROWCOUNT; ")
            End If
            If contract.FinancialTxnWatermark >= 0 AndAlso TableExists(connection, Nothing, "TblFinancialTxn") Then
                sb.Append("INSERT dbo.").Append(TableName).Append(" (Family, KeyId) SELECT 'T', h.IDNumber FROM dbo.TblFinancialTxn h ") _
                  .Append("WHERE h.IDNumber > @t AND ISNULL(h.Del, 0) = 0 AND ISNULL(h.DocumentWait, 0) = 0 AND h.DocumentDate >= @from") _
                  .Append(String.Format(Inv, notExists, "T", "h.IDNumber")).Append("; SET @n += @@ROWCOUNT; ")
            End If
            ' When no family has a watermark of at least 0, the batch is only this SELECT and
            ' returns 0.
            sb.Append("SELECT @n;")
            Using cmd As New SqlCommand(sb.ToString(), connection) With {.CommandTimeout = 120}
                cmd.Parameters.Add("@from", SqlDbType.Date).Value = fromDate
                cmd.Parameters.Add("@f", SqlDbType.BigInt).Value = contract.FatoraWatermark
                cmd.Parameters.Add("@e", SqlDbType.BigInt).Value = contract.EsalWatermark
                cmd.Parameters.Add("@q", SqlDbType.BigInt).Value = contract.QaidWatermark
                cmd.Parameters.Add("@t", SqlDbType.BigInt).Value = contract.FinancialTxnWatermark
                Return Convert.ToInt32(cmd.ExecuteScalar(), Inv)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Moves one entry from State 1 to State 3 with the not-at-company reason, after which
    ''' ReconcileRows lists it whatever its date. An entry in any other state, or a missing entry,
    ''' is left unchanged. Unlike the other reconcile methods, this one does not check that capture
    ''' is installed.
    ''' </summary>
    Friend Shared Sub ReconcileHold(branchConnectionString As String, family As String, keyId As Long)
        Using connection As New SqlConnection(branchConnectionString)
            connection.Open()
            Using cmd As New SqlCommand("UPDATE dbo.TblSilaBranchOutbox SET State = " & 3.ToString(Inv) &
                                        ", Reason = @r WHERE Family = @f AND KeyId = @k AND State = " & 1.ToString(Inv), connection) With {.CommandTimeout = 30}
                cmd.Parameters.Add("@r", SqlDbType.VarChar, 40).Value = ReasonNotAtCompany
                cmd.Parameters.Add("@f", SqlDbType.VarChar, 1).Value = family
                cmd.Parameters.Add("@k", SqlDbType.BigInt).Value = keyId
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns an entry in State 1 or 3 to State 0 and clears its send results, Seq, RequestId and
    ''' Frozen flag. Gen and ChangeNo are each raised by one. With Frozen cleared, the trigger no
    ''' longer blocks edits to the document. Entries in other states are not changed.
    ''' </summary>
    Friend Shared Sub ReconcileReset(branchConnectionString As String, family As String, keyId As Long)
        Using connection As New SqlConnection(branchConnectionString)
            connection.Open()
            Using cmd As New SqlCommand("UPDATE dbo.TblSilaBranchOutbox SET State = " & 0.ToString(Inv) &
                                        ", Reason = NULL, Seq = NULL, RequestId = NULL, Ref = NULL, Hash = NULL, Gen = Gen + 1, " &
                                        "SendState = NULL, ResultCode = NULL, VoidSeq = NULL, Frozen = 0, BuiltChangeNo = NULL, " &
                                        "ChangeNo = ChangeNo + 1, LastUtc = SYSUTCDATETIME(), ReadyUtc = NULL " &
                                        "WHERE Family = @f AND KeyId = @k AND State IN (" & 1.ToString(Inv) & ", " & 3.ToString(Inv) & ")", connection) With {.CommandTimeout = 30}
                cmd.Parameters.Add("@f", SqlDbType.VarChar, 1).Value = family
                cmd.Parameters.Add("@k", SqlDbType.BigInt).Value = keyId
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Class
