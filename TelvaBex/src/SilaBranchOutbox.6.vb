' Generates and manages SQL Server triggers that protect work orders at or below a watermark and
' queue every work-order change into an outbox. WorkOrderTriggerSql builds each trigger's text,
' and InstallWorkOrderCapture replaces the triggers and then queues orders above the watermark
' that are not yet in the outbox. Each trigger stores an order's earlier state once in the
' card-before table. WorkOrderBeforeState reads that state back, preferring a stored JSON "held"
' part over the XML "row"/"lines" parts. Install and removal both drop any existing trigger first,
' so repeated runs do not fail on existing objects.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaBranchOutbox

    Public Const SeededWorkOrderLine As String = "أمر العمل هذا جاء من الشركة، وحذفه يكون مع الاتصال بالشركة."

    Friend Shared Function WorkOrderTriggerSql(ByVal table As String) As String
        Dim isHeader As Boolean = String.Equals(table, "TblGarmetraAmal", StringComparison.Ordinal)
        Dim condition As String
        ' A deleted row with an id from 1 to @w counts as removed when no inserted row shares its
        ' IDNumber (hard delete) or when Del changes to 1. The outer EXISTS parenthesis is
        ' deliberately left open and is closed by the caller.
        condition = "EXISTS (SELECT 1 FROM deleted d LEFT JOIN inserted i ON i.IDNumber = d.IDNumber" & vbLf &
                    "             WHERE ISNULL(d.GarmetraAmalID, 0) > 0 AND d.GarmetraAmalID <= @w" &
                    " AND (i.IDNumber IS NULL OR (ISNULL(i.Del, 0) = 1 AND ISNULL(d.Del, 0) <> 1))"
        ' THROW needs a user error number of at least 50000; raising it aborts the statement and
        ' rolls back the change that fired the trigger.
        Dim seedThrow As String = "THROW " & 50741.ToString(Inv) & ", N'" &
            SeededWorkOrderLine.Replace("'", "''") & "', 1;"

        Dim b As New StringBuilder()
        b.Append("CREATE TRIGGER dbo.").Append(TriggerPrefix).Append(table).Append(" ON dbo.").Append(table).Append(" AFTER INSERT, UPDATE, DELETE AS").Append(Chr(10))
        b.Append("BEGIN").Append(Chr(10))
        b.Append("  SET NOCOUNT ON;").Append(Chr(10))
        ' Without the branch server table the trigger exits before doing anything, so it has no
        ' effect on unconfigured databases.
        b.Append("  IF OBJECT_ID(N'dbo.").Append("TblSilaBranchServer").Append("', N'U') IS NULL RETURN;").Append(Chr(10))
        b.Append("  DECLARE @w bigint = (SELECT TOP(1) WorkOrderWatermark FROM dbo.").Append("TblSilaBranchGuard").Append(" WHERE Id = 1);").Append(Chr(10))
        ' A missing guard row or a negative watermark switches off guarding, snapshots and
        ' queueing.
        b.Append("  IF @w IS NULL OR @w < 0 RETURN;").Append(Chr(10))
        If isHeader Then
            ' Deleting a work order is refused unless a matching deletion has been recorded.
            b.Append("  IF OBJECT_ID(N'dbo.").Append("TblSilaBranchSeedTouch").Append("', N'U') IS NOT NULL").Append(Chr(10))
            b.Append("  BEGIN").Append(Chr(10))
            b.Append("    IF ").Append(condition).Append(Chr(10))
            ' A deletion recorded in the seed-touch table lets this header delete through; the
            ' doubled closing parenthesis ends both the NOT EXISTS and the outer EXISTS.
            b.Append("               AND NOT EXISTS (SELECT 1 FROM dbo.").Append("TblSilaBranchSeedTouch").Append(" t WHERE t.Family = '").Append("W").Append("' AND t.HeaderKey = d.GarmetraAmalID AND t.Action = 'D'))").Append(Chr(10))
            b.Append("    BEGIN").Append(Chr(10))
            b.Append("      ").Append(seedThrow).Append(Chr(10))
            b.Append("    END").Append(Chr(10))
            b.Append("  END").Append(Chr(10))
            b.Append("  ELSE").Append(Chr(10))
            b.Append("  BEGIN").Append(Chr(10))
            ' Without the seed-touch table there is no way to allow a delete, so any qualifying
            ' delete throws.
            b.Append("    IF ").Append(condition).Append(")").Append(Chr(10))
            b.Append("    BEGIN").Append(Chr(10))
            b.Append("      ").Append(seedThrow).Append(Chr(10))
            b.Append("    END").Append(Chr(10))
            b.Append("  END").Append(Chr(10))
        End If
        ' Capture the BEFORE state only, once per work order.
        b.Append("  INSERT dbo.").Append(CardBeforeTable).Append(" (Family, CardId, Name, ValueTxt)").Append(Chr(10))
        If isHeader Then
            ' For header edits the snapshot is the deleted row itself, serialised as XML with
            ' binary columns in base64.
            b.Append("  SELECT '").Append("W").Append("', d.GarmetraAmalID, N'row', (SELECT d2.* FROM deleted d2 WHERE d2.IDNumber = d.IDNumber FOR XML RAW('r'), BINARY BASE64)").Append(Chr(10))
            b.Append("  FROM deleted d WHERE ISNULL(d.GarmetraAmalID, 0) > 0 AND d.GarmetraAmalID <= @w").Append(Chr(10))
        Else
            ' For line edits the header is unchanged, so its current row with the highest IDNumber
            ' is used.
            b.Append("  SELECT '").Append("W").Append("', x.GarmetraAmalID, N'row', (SELECT TOP(1) a.* FROM dbo.TblGarmetraAmal a WHERE a.GarmetraAmalID = x.GarmetraAmalID ORDER BY a.IDNumber DESC FOR XML RAW('r'), BINARY BASE64)").Append(Chr(10))
            b.Append("  FROM (SELECT GarmetraAmalID FROM inserted UNION SELECT GarmetraAmalID FROM deleted) x WHERE ISNULL(x.GarmetraAmalID, 0) > 0 AND x.GarmetraAmalID <= @w").Append(Chr(10))
        End If
        ' The NOT EXISTS keeps only the first snapshot, so later edits never overwrite the state
        ' from before the first change.
        b.Append("    AND NOT EXISTS (SELECT 1 FROM dbo.").Append(CardBeforeTable).Append(" b WHERE b.Family = '").Append("W").Append("' AND b.CardId = ").Append(If(isHeader, "d", "x")).Append(".GarmetraAmalID AND b.Name = N'row');").Append(Chr(10))
        b.Append("  INSERT dbo.").Append(CardBeforeTable).Append(" (Family, CardId, Name, ValueTxt)").Append(Chr(10))
        ' ISNULL stores an empty string rather than NULL when the order had no lines.
        b.Append("  SELECT '").Append("W").Append("', x.GarmetraAmalID, N'lines', ISNULL((SELECT q.AmalTreeID, q.AmalQema, q.AmalNote FROM (").Append(Chr(10))
        If isHeader Then
            b.Append("      SELECT l.IDNumber, l.AmalTreeID, l.AmalQema, l.AmalNote FROM dbo.TblGarmetraAmalAndTree l WHERE l.GarmetraAmalID = x.GarmetraAmalID) q").Append(Chr(10))
        Else
            b.Append("      SELECT l.IDNumber, l.AmalTreeID, l.AmalQema, l.AmalNote FROM dbo.TblGarmetraAmalAndTree l WHERE l.GarmetraAmalID = x.GarmetraAmalID AND NOT EXISTS (SELECT 1 FROM inserted i2 WHERE i2.IDNumber = l.IDNumber)").Append(Chr(10))
            b.Append("      UNION ALL SELECT d2.IDNumber, d2.AmalTreeID, d2.AmalQema, d2.AmalNote FROM deleted d2 WHERE d2.GarmetraAmalID = x.GarmetraAmalID) q").Append(Chr(10))
        End If
        ' Ordering by IDNumber gives the same line order on every capture.
        b.Append("    ORDER BY q.IDNumber FOR XML RAW('l')), N'')").Append(Chr(10))
        b.Append("  FROM (SELECT GarmetraAmalID FROM inserted UNION SELECT GarmetraAmalID FROM deleted) x WHERE ISNULL(x.GarmetraAmalID, 0) > 0 AND x.GarmetraAmalID <= @w").Append(Chr(10))
        b.Append("    AND NOT EXISTS (SELECT 1 FROM dbo.").Append(CardBeforeTable).Append(" b WHERE b.Family = '").Append("W").Append("' AND b.CardId = x.GarmetraAmalID AND b.Name = N'lines');").Append(Chr(10))
        b.Append("  DECLARE @k TABLE (K bigint NOT NULL PRIMARY KEY);").Append(Chr(10))
        ' Unlike the snapshot, the outbox key list ignores the watermark, so every positive order
        ' id is queued.
        b.Append("  INSERT @k (K) SELECT DISTINCT x.GarmetraAmalID FROM (SELECT GarmetraAmalID FROM inserted UNION SELECT GarmetraAmalID FROM deleted) x WHERE ISNULL(x.GarmetraAmalID, 0) > 0;").Append(Chr(10))
        b.Append("  IF NOT EXISTS (SELECT 1 FROM @k) RETURN;").Append(Chr(10))
        ' The UPDATE runs before the INSERT, so rows added below are not incremented in the same
        ' firing.
        b.Append("  UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() FROM dbo.").Append(TableName).Append(" o JOIN @k k ON o.Family = '").Append("W").Append("' AND o.KeyId = k.K;").Append(Chr(10))
        b.Append("  INSERT dbo.").Append(TableName).Append(" (Family, KeyId, ReadyUtc) SELECT '").Append("W").Append("', k.K, SYSUTCDATETIME() FROM @k k").Append(Chr(10))
        b.Append("    WHERE NOT EXISTS (SELECT 1 FROM dbo.").Append(TableName).Append(" o WHERE o.Family = '").Append("W").Append("' AND o.KeyId = k.K);").Append(Chr(10))
        b.Append("END")
        Return b.ToString()
    End Function

    Private Shared Sub InstallWorkOrderCapture(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
        ' When the work-order tables or the watermark column are missing, no triggers are
        ' installed.
        If Not WorkOrderCaptureApplies(connection, transaction) Then Return
        For Each table As String In WorkOrderTables
            ' Dropping first lets the trigger be recreated with the latest text on every install.
            Exec(connection, transaction, "IF OBJECT_ID(N'dbo." & TriggerPrefix & table & "', N'TR') IS NOT NULL DROP TRIGGER dbo." & TriggerPrefix & table & ";")
            Exec(connection, transaction, WorkOrderTriggerSql(table))
        Next
        ' Queue any orders above the watermark that are not in the outbox yet; idempotent thereafter.
        Exec(connection, transaction, "EXEC sys.sp_executesql N'INSERT dbo.TblSilaBranchOutbox (Family, KeyId, ReadyUtc) SELECT DISTINCT N''W'', a.GarmetraAmalID, SYSUTCDATETIME() FROM dbo.TblGarmetraAmal a JOIN dbo.TblSilaBranchGuard g ON g.Id = 1 AND g.WorkOrderWatermark >= 0 AND a.GarmetraAmalID > g.WorkOrderWatermark WHERE NOT EXISTS (SELECT 1 FROM dbo.TblSilaBranchOutbox o WHERE o.Family = N''W'' AND o.KeyId = a.GarmetraAmalID)';")
    End Sub

    Private Shared Function WorkOrderCaptureApplies(ByVal connection As SqlConnection,
                                                    ByVal transaction As SqlTransaction) As Boolean
        ' Returns 1 only when both work-order tables exist and the guard table has the watermark
        ' column.
        Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblGarmetraAmal', N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblGarmetraAmalAndTree', N'U') IS NOT NULL AND COL_LENGTH(N'dbo.TblSilaBranchGuard', N'WorkOrderWatermark') IS NOT NULL THEN 1 ELSE 0 END", connection, transaction)
            Return Convert.ToInt32(cmd.ExecuteScalar(), Inv) = 1
        End Using
    End Function

    ''' <summary>
    ''' The expected trigger count matches what InstallWorkOrderCapture creates: one per work-order
    ''' table, or zero when capture does not apply.
    ''' </summary>
    Private Shared Function RequiredWorkOrderTriggers(ByVal connection As SqlConnection,
                                                      ByVal transaction As SqlTransaction) As Integer
        If Not WorkOrderCaptureApplies(connection, transaction) Then Return 0
        Return WorkOrderTables.Length
    End Function

    ' What the work order held before the edit that just entered the outbox.
    ' Nothing when no earlier state was captured.
    Friend Shared Function WorkOrderBeforeState(ByVal connection As SqlConnection,
                                                ByVal transaction As SqlTransaction,
                                                ByVal workOrderId As Long) As WorkOrderState
        If Not TableExists(connection, transaction, CardBeforeTable) Then Return Nothing
        Dim parts As New Dictionary(Of String, String)(StringComparer.Ordinal)
        ' Repeated part names overwrite each other, so the last row read wins.
        Using cmd = New SqlCommand("SELECT Name, ValueTxt FROM dbo.TblSilaBranchCardBefore WHERE Family = @f AND CardId = @k", connection, transaction) With {.CommandTimeout = 30}
            cmd.Parameters.Add("@f", SqlDbType.Char, 1).Value = "W"
            cmd.Parameters.Add("@k", SqlDbType.BigInt).Value = workOrderId
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    ' A NULL ValueTxt is treated as empty, and an empty part is skipped below.
                    parts(reader.GetString(0)) = If(reader.IsDBNull(1), String.Empty, reader.GetString(1))
                End While
            End Using
        End Using
        Dim held As String = Nothing
        ' An empty "held" part falls through to the XML parts.
        If parts.TryGetValue("held", held) AndAlso held.Length > 0 Then
            Return WorkOrderState.FromJson(held)
        End If
        Dim rowXml As String = Nothing
        If parts.TryGetValue("row", rowXml) AndAlso rowXml.Length > 0 Then
            Dim lineXml As String = Nothing
            parts.TryGetValue("lines", lineXml)
            ' A missing "lines" part becomes empty text; a missing "row" part means no state.
            Return WorkOrderState.FromXml(rowXml, If(lineXml, String.Empty))
        End If
        Return Nothing
    End Function

    Private Shared Function ParseJson(ByVal text As String) As JObject
        Using reader As New JsonTextReader(New StringReader(text))
            ' Dates stay as strings and numbers as decimals, so values are not changed by parsing;
            ' nesting deeper than 32 levels raises a reader error.
            reader.DateParseHandling = DateParseHandling.None
            reader.FloatParseHandling = FloatParseHandling.Decimal
            reader.MaxDepth = 32
            Return JObject.Load(reader)
        End Using
    End Function

    Private Shared Sub RemoveWorkOrderCapture(ByVal connection As SqlConnection)
        For Each table As String In WorkOrderTables
            ' Runs without a transaction, and the existence check makes it a no-op where no
            ' trigger exists.
            Exec(connection, Nothing, "IF OBJECT_ID(N'dbo." & TriggerPrefix & table & "', N'TR') IS NOT NULL DROP TRIGGER dbo." & TriggerPrefix & table & ";")
        Next
    End Sub

End Class
