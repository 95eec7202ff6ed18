Imports System.Text
Partial Public NotInheritable Class SilaBranchOutbox

    ''' <summary>
    ''' The outbox table that every generated trigger writes to, holding one row per Family and
    ''' KeyId with ChangeNo, LastUtc, ReadyUtc and Frozen columns.
    ''' </summary>
    Public Const TableName As String = "TblSilaBranchOutbox"
    ''' <summary>
    ''' Each trigger is named by appending the watched table to this prefix, for example
    ''' TR_SilaBranchOutbox_TblUnity.
    ''' </summary>
    Friend Const TriggerPrefix As String = "TR_SilaBranchOutbox_"
    ''' <summary>
    ''' The error text thrown by all three triggers when a frozen key is touched; its single quotes
    ''' are doubled wherever it is embedded in an N'' literal.
    ''' </summary>
    Public Const AnsweredLine As String = "هذا المستند وصل إلى الشركة؛ تعديله أو حذفه يكون بعد تحديث الفرع من الشركة."

    ''' <summary>
    ''' Holds the pre-edit values of cards as named rows (ValueTxt or ValueBin), written only by the
    ''' card and unit triggers.
    ''' </summary>
    Public Const CardBeforeTable As String = "TblSilaBranchCardBefore"

    ''' <summary>
    ''' Returns the CREATE TRIGGER text for the spec whose Table equals table; existingColumns
    ''' limits every optional column reference to columns the table really has.
    ''' </summary>
    Friend Shared Function TriggerSql(table As String,
                                      existingColumns As ICollection(Of String)) As String
        ' First throws when no spec matches, so callers may pass only tables that are listed in
        ' Specs.
        Dim spec = Specs.First(Function(x) x.Table = table)
        Dim sb As New StringBuilder()
        sb.Append("CREATE TRIGGER ").Append("dbo.").Append(TriggerPrefix).Append(spec.Table).Append(" ON dbo.").Append(spec.Table).Append(" AFTER INSERT, UPDATE, DELETE AS").Append(vbLf)
        sb.Append("BEGIN").Append(vbLf)
        sb.Append("  SET NOCOUNT ON;").Append(vbLf)
        ' Until the server table exists, the trigger returns at once, so writes to the base table
        ' pass unlogged and unguarded.
        sb.Append("  IF OBJECT_ID(N'dbo.").Append("TblSilaBranchServer").Append("', N'U') IS NULL RETURN;").Append(vbLf)
        ' The watermark comes from the column named by spec.Watermark in row Id = 1; a missing row
        ' or a NULL value ends the trigger at the next step.
        sb.Append("  DECLARE @w bigint = (SELECT TOP(1) ").Append(spec.Watermark).Append(" FROM dbo.").Append("TblSilaBranchServer").Append(" WHERE Id = 1);").Append(vbLf)
        sb.Append("  IF @w IS NULL RETURN;").Append(vbLf)
        ' The primary key on @k means each key may appear only once, so spec.KeysSql must yield
        ' distinct keys or the insert fails.
        sb.Append("  DECLARE @k TABLE (K bigint NOT NULL PRIMARY KEY);").Append(vbLf)
        sb.Append("  INSERT @k (K) ").Append(spec.KeysSql).Append(";").Append(vbLf)
        ' The capture SQL and the answered guard are placed before the empty-@k exit, so they run
        ' even when no key was collected.
        sb.Append(EditCaptureSql(spec))
        If spec.GuardKey IsNot Nothing Then
            sb.Append(EditAnsweredGuardSql(spec, spec.GuardKey, spec.Content.Where(Function(c) existingColumns.Contains(c, StringComparer.OrdinalIgnoreCase)).ToList()))
        End If
        sb.Append("  IF NOT EXISTS (SELECT 1 FROM @k) RETURN;").Append(vbLf)
        If spec.GuardKey IsNot Nothing Then
            Dim contentData = spec.Content.Where(Function(c) existingColumns.Contains(c, StringComparer.OrdinalIgnoreCase)).ToList()
            Dim gk = spec.GuardKey
            ' Refuses the statement when an old row's key has a frozen outbox row, unless a
            ' seed-touch row exists for that key. The row must also be deleted, with no inserted
            ' row for its key, or have changed content.
            sb.Append("  IF EXISTS (SELECT 1 FROM deleted d JOIN dbo.").Append(TableName).Append(" o ON o.Family = '").Append(spec.Family).Append("' AND o.KeyId = d.").Append(gk).Append(" AND o.Frozen = 1").Append(vbLf)
            sb.Append("             AND NOT EXISTS (SELECT 1 FROM dbo.").Append("TblSilaBranchSeedTouch").Append(" t WHERE t.Family = '").Append(spec.Family).Append("' AND t.HeaderKey = d.").Append(gk).Append(")").Append(vbLf)
            sb.Append("             LEFT JOIN inserted i ON i.").Append(gk).Append(" = d.").Append(gk).Append(vbLf)
            sb.Append("             WHERE i.").Append(gk).Append(" IS NULL")
            If contentData.Count > 0 Then
                ' INTERSECT compares the two rows NULL-safely: old NULL and new NULL match, so
                ' nothing changed, while old 5 and new NULL do not match, so the row counts as
                ' edited. With no content columns, only deletes trip the guard.
                sb.Append(" OR NOT EXISTS (SELECT ").Append(String.Join(", ", contentData.Select(Function(c) "i." & c)))
                sb.Append(" INTERSECT SELECT ").Append(String.Join(", ", contentData.Select(Function(c) "d." & c))).Append(")")
            End If
            sb.Append(")").Append(vbLf)
            ' THROW inside a trigger aborts the triggering statement and rolls back its changes,
            ' so the refused edit never lands.
            sb.Append("    THROW ").Append(50741.ToString(Inv)).Append(", N'").Append(AnsweredLine.Replace("'", "''")).Append("', 1;").Append(vbLf)
        End If
        ' Existing rows are bumped before missing ones are inserted, so new outbox rows keep their
        ' default ChangeNo rather than being bumped in the same run.
        sb.Append("  UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() FROM dbo.").Append(TableName).Append(" o JOIN @k k ON o.Family = '").Append(spec.Family).Append("' AND o.KeyId = k.K;").Append(vbLf)
        Dim wait = If(spec.WaitColumn, String.Empty)
        ' The ReadyUtc statements join on the guard key, falling back to IDNumber when the spec
        ' has none.
        Dim gkName = If(spec.GuardKey, "IDNumber")
        If wait.Length > 0 AndAlso existingColumns.Contains(wait, StringComparer.OrdinalIgnoreCase) Then
            ' On updates, ReadyUtc is stamped when the wait column goes from nonzero to zero (1 to
            ' 0 sets it now), and it is kept if it is already set.
            sb.Append("  UPDATE o SET ReadyUtc = SYSUTCDATETIME() FROM dbo.").Append(TableName).Append(" o JOIN @k k ON o.Family = '").Append(spec.Family).Append("' AND o.KeyId = k.K").Append(vbLf)
            sb.Append("    JOIN inserted i2 ON i2.").Append(gkName).Append(" = k.K JOIN deleted d2 ON d2.").Append(gkName).Append(" = k.K").Append(vbLf)
            sb.Append("    WHERE ISNULL(d2.").Append(wait).Append(", 0) <> 0 AND ISNULL(i2.").Append(wait).Append(", 0) = 0 AND o.ReadyUtc IS NULL;").Append(vbLf)
            ' On updates that move the wait column from zero to nonzero (for example 0 to 2),
            ' ReadyUtc is cleared, so the key counts as not ready again.
            sb.Append("  UPDATE o SET ReadyUtc = NULL FROM dbo.").Append(TableName).Append(" o JOIN @k k ON o.Family = '").Append(spec.Family).Append("' AND o.KeyId = k.K").Append(vbLf)
            sb.Append("    JOIN inserted i2 ON i2.").Append(gkName).Append(" = k.K JOIN deleted d2 ON d2.").Append(gkName).Append(" = k.K").Append(vbLf)
            sb.Append("    WHERE ISNULL(d2.").Append(wait).Append(", 0) = 0 AND ISNULL(i2.").Append(wait).Append(", 0) <> 0;").Append(vbLf)
            ' New outbox rows get ReadyUtc now when the current table row's wait value is zero or
            ' NULL. A deleted key has no table row, so the LEFT JOIN yields NULL and the row is
            ' marked ready.
            sb.Append("  INSERT dbo.").Append(TableName).Append(" (Family, KeyId, ReadyUtc) SELECT '").Append(spec.Family).Append("', k.K,").Append(vbLf)
            sb.Append("    CASE WHEN ISNULL(h.").Append(wait).Append(", 0) = 0 THEN SYSUTCDATETIME() END FROM @k k").Append(vbLf)
            sb.Append("    LEFT JOIN dbo.").Append(spec.Table).Append(" h ON h.").Append(gkName).Append(" = k.K").Append(vbLf)
            sb.Append("    WHERE NOT EXISTS (SELECT 1 FROM dbo.").Append(TableName).Append(" o WHERE o.Family = '").Append(spec.Family).Append("' AND o.KeyId = k.K);").Append(vbLf)
        Else
            ' Without a usable wait column, new rows take the table's default ReadyUtc.
            sb.Append("  INSERT dbo.").Append(TableName).Append(" (Family, KeyId) SELECT '").Append(spec.Family).Append("', k.K FROM @k k").Append(vbLf)
            sb.Append("    WHERE NOT EXISTS (SELECT 1 FROM dbo.").Append(TableName).Append(" o WHERE o.Family = '").Append(spec.Family).Append("' AND o.KeyId = k.K);").Append(vbLf)
        End If
        sb.Append("END")
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Pairs each snapshot name with the SQL expression that reads its value from deleted. Fields
    ''' and then ExtraFields are included only when their column exists (case-insensitive);
    ''' spec.Extra pairs are then appended unchanged, in their given order.
    ''' </summary>
    Private Shared Function SnapshotEntries(spec As CardTableSpec, existingColumns As ICollection(Of String)) As KeyValuePair(Of String, String)()
        Dim list As New List(Of KeyValuePair(Of String, String))()
        For Each field In spec.Fields.Concat(spec.ExtraFields)
            If existingColumns.Contains(field.Column, StringComparer.OrdinalIgnoreCase) Then
                list.Add(New KeyValuePair(Of String, String)(field.Key, SnapshotSql(field.Column, field.Type)))
            End If
        Next
        Dim extras = spec.Extra
        For Each e In extras
            list.Add(e)
        Next
        Return list.ToArray()
    End Function

    ''' <summary>
    ''' Builds the card trigger for the CardSpecs entry whose Table equals table. columns maps
    ''' column names to SQL type names, and the type is used only to tell whether the binary column
    ''' is of type image.
    ''' </summary>
    Friend Shared Function CardTriggerSql(table As String,
                                          columns As IDictionary(Of String, String)) As String
        Dim spec = CardSpecs.First(Function(x) x.Table = table)
        Dim gk = spec.Key
        ' Column presence follows the comparer of the dictionary that was passed in, not a fixed
        ' case rule.
        Dim exists As Func(Of String, Boolean) = Function(f) columns.ContainsKey(f)
        Dim fields = spec.Fields.Concat(spec.ExtraFields).Where(Function(f) exists(f.Column)).ToList()
        Dim refused = spec.Refused.Where(exists).ToList()
        Dim data As New List(Of String)()
        For Each colName In columns.Keys
            If exists(colName) Then data.Add(colName)
        Next
        Dim entries = SnapshotEntries(spec, data)
        ' Image columns are kept apart because an AFTER trigger cannot read text, ntext or image
        ' columns from inserted or deleted.
        Dim imageBinary = spec.BinaryColumn IsNot Nothing AndAlso columns.ContainsKey(spec.BinaryColumn) _
                          AndAlso String.Equals(columns(spec.BinaryColumn), "image", StringComparison.OrdinalIgnoreCase)
        ' "0 = 1" is used when no tracked field exists, so the change test is always false rather
        ' than being invalid SQL.
        Dim isChanged As String = If(fields.Count = 0, "0 = 1",
            "NOT EXISTS (SELECT " & String.Join(", ", fields.Select(Function(f) "i.[" & f.Column & "]")) &
            " INTERSECT SELECT " & String.Join(", ", fields.Select(Function(f) "d.[" & f.Column & "]")) & ")")
        ' The refused-column test is built the same way, with no refused columns meaning no update
        ' is refused on content.
        Dim isRefused As String = If(refused.Count = 0, "0 = 1",
            "NOT EXISTS (SELECT " & String.Join(", ", refused.Select(Function(c) "i.[" & c & "]")) &
            " INTERSECT SELECT " & String.Join(", ", refused.Select(Function(c) "d.[" & c & "]")) & ")")
        Dim isChangedBody = isChanged
        ' For family I, the change test that applies to keys above the watermark leaves out
        ' ItemFullName.
        If String.Equals(spec.Family, "I", StringComparison.Ordinal) Then
            Dim extra = fields.Where(Function(f) Not String.Equals(f.Column, "ItemFullName", StringComparison.OrdinalIgnoreCase)).ToList()
            isChangedBody = If(extra.Count = 0, "0 = 1",
                "NOT EXISTS (SELECT " & String.Join(", ", extra.Select(Function(f) "i.[" & f.Column & "]")) &
                " INTERSECT SELECT " & String.Join(", ", extra.Select(Function(f) "d.[" & f.Column & "]")) & ")")
        End If

        ' For item 500 with @w 1000, renaming only ItemFullName counts as a change, so a frozen
        ' key is refused; for item 1200, the same rename passes the frozen guard.
        Dim watermarkCheck = If(String.Equals(isChangedBody, isChanged, StringComparison.Ordinal),
            isChanged,
            "(d." & gk & " <= @w AND " & isChanged & ") OR (d." & gk & " > @w AND " & isChangedBody & ")")
        Dim sb As New StringBuilder()
        sb.Append("CREATE TRIGGER ").Append("dbo.").Append(TriggerPrefix).Append(spec.Table).Append(" ON dbo.").Append(spec.Table).Append(" AFTER INSERT, UPDATE, DELETE AS").Append(vbLf)
        sb.Append("BEGIN").Append(vbLf)
        sb.Append("  SET NOCOUNT ON;").Append(vbLf)
        sb.Append("  IF OBJECT_ID(N'dbo.").Append("TblSilaBranchServer").Append("', N'U') IS NULL RETURN;").Append(vbLf)
        sb.Append("  DECLARE @w bigint = (SELECT TOP(1) ").Append(spec.MarkColumn).Append(" FROM dbo.").Append("TblSilaBranchGuard").Append(" WHERE Id = 1);").Append(vbLf)
        sb.Append("  IF @w IS NULL RETURN;").Append(vbLf)
        ' Refuses deleting, or changing per watermarkCheck, any card whose outbox row is frozen.
        sb.Append("  IF EXISTS (SELECT 1 FROM deleted d JOIN dbo.").Append(TableName).Append(" o ON o.Family = '").Append(spec.Family).Append("' AND o.KeyId = d.").Append(gk).Append(" AND o.Frozen = 1").Append(vbLf)
        sb.Append("             LEFT JOIN inserted i ON i.").Append(gk).Append(" = d.").Append(gk).Append(vbLf)
        sb.Append("             WHERE i.").Append(gk).Append(" IS NULL OR ").Append(watermarkCheck).Append(")").Append(vbLf)
        sb.Append("    THROW ").Append(50741.ToString(Inv)).Append(", N'").Append(AnsweredLine.Replace("'", "''")).Append("', 1;").Append(vbLf)
        ' Keys at or below the watermark cannot be deleted and cannot have refused columns
        ' changed; either case throws the second fixed message.
        sb.Append("  IF EXISTS (SELECT 1 FROM deleted d LEFT JOIN inserted i ON i.").Append(gk).Append(" = d.").Append(gk).Append(vbLf)
        sb.Append("             WHERE d.").Append(gk).Append(" <= @w AND (i.").Append(gk).Append(" IS NULL OR ").Append(isRefused).Append("))").Append(vbLf)
        sb.Append("    THROW ").Append(50741.ToString(Inv)).Append(", N'").Append("هذه البطاقة جاءت من الشركة، وتعديلها يكون مع الاتصال بالشركة.".Replace("'", "''")).Append("', 1;").Append(vbLf)
        ' Saves a card's values only on its first local edit: once any row of its values is in the
        ' before table, later edits add nothing. Deletes of head-office cards were refused above,
        ' so only updates reach here.
        If entries.Length > 0 Then
            sb.Append("  INSERT dbo.").Append(CardBeforeTable).Append(" (Family, CardId, Name, ValueTxt)").Append(vbLf)
            sb.Append("  SELECT '").Append(spec.Family).Append("', d.").Append(gk).Append(", v.n, v.val FROM deleted d").Append(vbLf)
            sb.Append("  LEFT JOIN inserted i ON i.").Append(gk).Append(" = d.").Append(gk).Append(vbLf)
            ' CROSS APPLY turns each changed card into one before-table row per snapshot entry.
            ' Names are quoted as N'' literals, and each value expression is inserted as raw SQL.
            sb.Append("  CROSS APPLY (VALUES ").Append(String.Join(", ", entries.Select(Function(e) "(N'" & e.Key.Replace("'", "''") & "', " & e.Value & ")"))).Append(") v(n, val)").Append(vbLf)
            sb.Append("  WHERE d.").Append(gk).Append(" <= @w AND ").Append(isChanged).Append(vbLf)
            ' Rows named units or barcodes are excluded from the check, so a units snapshot
            ' written by the TblUnity trigger does not stop the card's own values from being
            ' saved.
            sb.Append("    AND NOT EXISTS (SELECT 1 FROM dbo.").Append(CardBeforeTable).Append(" b WHERE b.Family = '").Append(spec.Family).Append("' AND b.CardId = d.").Append(gk).Append(" AND b.Name NOT IN (N'units', N'barcodes'));").Append(vbLf)
            ' A binary column that is not of type image is copied straight from deleted, once per
            ' card, under the name image.
            If spec.BinaryColumn IsNot Nothing AndAlso columns.ContainsKey(spec.BinaryColumn) AndAlso exists(spec.BinaryColumn) AndAlso Not imageBinary Then
                sb.Append("  INSERT dbo.").Append(CardBeforeTable).Append(" (Family, CardId, Name, ValueBin)").Append(vbLf)
                sb.Append("  SELECT '").Append(spec.Family).Append("', d.").Append(gk).Append(", N'image', d.[").Append(spec.BinaryColumn).Append("] FROM deleted d").Append(vbLf)
                sb.Append("  LEFT JOIN inserted i ON i.").Append(gk).Append(" = d.").Append(gk).Append(vbLf)
                sb.Append("  WHERE d.").Append(gk).Append(" <= @w AND ").Append(isChanged).Append(vbLf)
                sb.Append("    AND NOT EXISTS (SELECT 1 FROM dbo.").Append(CardBeforeTable).Append(" b WHERE b.Family = '").Append(spec.Family).Append("' AND b.CardId = d.").Append(gk).Append(" AND b.Name = N'image');").Append(vbLf)
            ElseIf spec.BinaryColumn IsNot Nothing Then
                If imageBinary Then
                    sb.Append("  INSERT dbo.").Append(CardBeforeTable).Append(" (Family, CardId, Name, ValueBin)").Append(vbLf)
                    sb.Append("  SELECT '").Append(spec.Family).Append("', d.").Append(gk).Append(", N'image',").Append(vbLf)
                    ' The base table already holds the new value, so when the image column was in
                    ' the update its old value cannot be recovered and NULL is stored. The row is
                    ' still written, which marks the image as captured.
                    sb.Append("    CASE WHEN UPDATE([").Append(spec.BinaryColumn).Append("]) THEN NULL ELSE (SELECT TOP(1) t.[").Append(spec.BinaryColumn).Append("] FROM dbo.").Append(spec.Table).Append(" t WHERE t.").Append(gk).Append(" = d.").Append(gk).Append(") END").Append(vbLf)
                    sb.Append("  FROM deleted d LEFT JOIN inserted i ON i.").Append(gk).Append(" = d.").Append(gk).Append(vbLf)
                    sb.Append("  WHERE d.").Append(gk).Append(" <= @w AND ").Append(isChanged).Append(vbLf)
                    sb.Append("    AND NOT EXISTS (SELECT 1 FROM dbo.").Append(CardBeforeTable).Append(" b WHERE b.Family = '").Append(spec.Family).Append("' AND b.CardId = d.").Append(gk).Append(" AND b.Name = N'image');").Append(vbLf)
                End If
            End If
        End If
        ' Keys go into @k from two sources: every inserted key above the watermark, and every
        ' deleted or changed old key not already present, which keeps the primary key unique.
        sb.Append("  DECLARE @k TABLE (K bigint NOT NULL PRIMARY KEY);").Append(vbLf)
        sb.Append("  INSERT @k (K) SELECT ").Append(gk).Append(" FROM inserted WHERE ").Append(gk).Append(" > @w;").Append(vbLf)
        sb.Append("  INSERT @k (K) SELECT d.").Append(gk).Append(" FROM deleted d LEFT JOIN inserted i ON i.").Append(gk).Append(" = d.").Append(gk).Append(vbLf)
        sb.Append("  WHERE (i.").Append(gk).Append(" IS NULL OR ").Append(isChanged).Append(")").Append(vbLf)
        sb.Append("    AND NOT EXISTS (SELECT 1 FROM @k x WHERE x.K = d.").Append(gk).Append(");").Append(vbLf)
        sb.Append("  IF NOT EXISTS (SELECT 1 FROM @k) RETURN;").Append(vbLf)
        ' As in TriggerSql, existing outbox rows are bumped before new rows are inserted.
        sb.Append("  UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() FROM dbo.").Append(TableName).Append(" o JOIN @k k ON o.Family = '").Append(spec.Family).Append("' AND o.KeyId = k.K;").Append(vbLf)
        sb.Append("  INSERT dbo.").Append(TableName).Append(" (Family, KeyId) SELECT '").Append(spec.Family).Append("', k.K FROM @k k").Append(vbLf)
        sb.Append("    WHERE NOT EXISTS (SELECT 1 FROM dbo.").Append(TableName).Append(" o WHERE o.Family = '").Append(spec.Family).Append("' AND o.KeyId = k.K);").Append(vbLf)
        sb.Append("END")
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Builds the fixed trigger for TblUnity; every logged key is an ItemID under family I, read
    ''' against ItemWatermark.
    ''' </summary>
    Friend Shared Function UnityTriggerSql() As String
        Dim sb As New StringBuilder()
        sb.Append("CREATE TRIGGER ").Append("dbo.").Append(TriggerPrefix).Append("TblUnity ON dbo.TblUnity AFTER INSERT, UPDATE, DELETE AS").Append(vbLf)
        sb.Append("BEGIN").Append(vbLf)
        sb.Append("  SET NOCOUNT ON;").Append(vbLf)
        sb.Append("  IF OBJECT_ID(N'dbo.").Append("TblSilaBranchServer").Append("', N'U') IS NULL RETURN;").Append(vbLf)
        sb.Append("  DECLARE @w bigint = (SELECT TOP(1) ItemWatermark FROM dbo.").Append("TblSilaBranchGuard").Append(" WHERE Id = 1);").Append(vbLf)
        sb.Append("  IF @w IS NULL RETURN;").Append(vbLf)
        ' Any insert, update or delete of a unit whose item is frozen is refused, whether or not a
        ' value changed.
        sb.Append("  IF EXISTS (SELECT 1 FROM (SELECT DISTINCT ItemID FROM inserted UNION SELECT DISTINCT ItemID FROM deleted) c JOIN dbo.").Append(TableName).Append(" o ON o.Family = '").Append("I").Append("' AND o.KeyId = c.ItemID AND o.Frozen = 1)").Append(vbLf)
        sb.Append("    THROW ").Append(50741.ToString(Inv)).Append(", N'").Append(AnsweredLine.Replace("'", "''")).Append("', 1;").Append(vbLf)
        ' On items at or below the watermark, an update that flips a unit's default flag is
        ' refused.
        sb.Append("  IF EXISTS (SELECT 1 FROM deleted d JOIN inserted i2 ON i2.UnitID = d.UnitID").Append(vbLf)
        sb.Append("             WHERE d.ItemID <= @w AND ISNULL(i2.UnitDefult, 0) <> ISNULL(d.UnitDefult, 0))").Append(vbLf)
        sb.Append("    THROW ").Append(50741.ToString(Inv)).Append(", N'").Append("هذه البطاقة جاءت من الشركة، وتعديلها يكون مع الاتصال بالشركة.".Replace("'", "''")).Append("', 1;").Append(vbLf)
        ' Stores each item's unit list once, as text. Each unit is written as
        ' id|name|factor|price|default, so a unit with id 7, name Box, factor 12, price 3.5 and
        ' flag 1 gives 7|Box|12.000|3.500|1.
        sb.Append("  INSERT dbo.").Append(CardBeforeTable).Append(" (Family, CardId, Name, ValueTxt)").Append(vbLf)
        sb.Append("  SELECT '").Append("I").Append("', s.ItemID, N'units', s.doc.value('.', 'nvarchar(max)')").Append(vbLf)
        sb.Append("  FROM (SELECT x.ItemID, (SELECT q.s + N'|' + q.n + N'|' + q.f + N'|' + q.p + N'|' + q.d").Append(vbLf)
        sb.Append("        FROM (SELECT CONVERT(nvarchar(20), u.UnitID) s, RTRIM(CONVERT(nvarchar(max), ISNULL(u.UnitName, N''))) n,").Append(vbLf)
        sb.Append("        CONVERT(nvarchar(40), CONVERT(decimal(19,3), ISNULL(u.UnitKmia, 0))) f, CONVERT(nvarchar(40), CONVERT(decimal(19,3), ISNULL(u.UnitSar, 0))) p,").Append(vbLf)
        sb.Append("        CONVERT(nvarchar(1), ISNULL(u.UnitDefult, 0)) d").Append(vbLf)
        ' The list joins units still in the table that this statement did not insert or update
        ' with the old values of units it updated or deleted.
        sb.Append("        FROM dbo.TblUnity u WHERE u.ItemID = x.ItemID AND NOT EXISTS (SELECT 1 FROM inserted i2 WHERE i2.UnitID = u.UnitID)").Append(vbLf)
        sb.Append("        UNION ALL").Append(vbLf)
        sb.Append("        SELECT CONVERT(nvarchar(20), d2.UnitID) s, RTRIM(CONVERT(nvarchar(max), ISNULL(d2.UnitName, N''))) n,").Append(vbLf)
        sb.Append("        CONVERT(nvarchar(40), CONVERT(decimal(19,3), ISNULL(d2.UnitKmia, 0))) f, CONVERT(nvarchar(40), CONVERT(decimal(19,3), ISNULL(d2.UnitSar, 0))) p,").Append(vbLf)
        sb.Append("        CONVERT(nvarchar(1), ISNULL(d2.UnitDefult, 0)) d").Append(vbLf)
        sb.Append("        FROM deleted d2 WHERE d2.ItemID = x.ItemID) q").Append(vbLf)
        ' Units are ordered by id as text, so 10 sorts before 9. FOR XML PATH('') with TYPE and
        ' .value joins the pieces without a separator and returns characters such as & unescaped.
        sb.Append("        ORDER BY q.s FOR XML PATH(''), TYPE) doc").Append(vbLf)
        sb.Append("       FROM (SELECT ItemID FROM inserted UNION SELECT ItemID FROM deleted) x) s").Append(vbLf)
        ' Only items at or below the watermark that have no units row yet are captured.
        sb.Append("  WHERE s.ItemID <= @w").Append(vbLf)
        sb.Append("    AND NOT EXISTS (SELECT 1 FROM dbo.").Append(CardBeforeTable).Append(" b WHERE b.Family = '").Append("I").Append("' AND b.CardId = s.ItemID AND b.Name = N'units');").Append(vbLf)
        sb.Append("  UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() FROM dbo.").Append(TableName).Append(" o").Append(vbLf)
        ' NULL ItemIDs are dropped before the outbox rows are bumped and inserted, since KeyId
        ' must name an item.
        sb.Append("  JOIN (SELECT DISTINCT ItemID FROM (SELECT ItemID FROM inserted UNION SELECT ItemID FROM deleted) x WHERE ItemID IS NOT NULL) c ON o.Family = '").Append("I").Append("' AND o.KeyId = c.ItemID;").Append(vbLf)
        sb.Append("  INSERT dbo.").Append(TableName).Append(" (Family, KeyId) SELECT DISTINCT '").Append("I").Append("', x.ItemID FROM (SELECT ItemID FROM inserted UNION SELECT ItemID FROM deleted) x").Append(vbLf)
        sb.Append("    WHERE x.ItemID IS NOT NULL AND NOT EXISTS (SELECT 1 FROM dbo.").Append(TableName).Append(" o WHERE o.Family = '").Append("I").Append("' AND o.KeyId = x.ItemID);").Append(vbLf)
        sb.Append("END")
        Return sb.ToString()
    End Function
End Class
