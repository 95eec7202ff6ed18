' Merges one stock item (the source) into another (the target) inside a single serializable SQL
' Server transaction. It locks and reads both items and their units, and runs its checks before
' the first write. It then moves the source's unit and related rows to the target, rebuilds stock
' and expiry data, and soft-deletes the source. Relations are discovered from the database catalog
' at run time, and any relation that is neither moved nor listed as handled blocks the merge if
' the source has rows in it. SilaStockMutationSql supplies the parameterized helpers that every
' step shares on one connection and transaction.
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class SilaItemMergeService

    Private Shared ReadOnly MovedRelations As String() = {
        "dbo.TblFatoraHaraka.ItemID", "dbo.TblBarcode.ItemID", "dbo.TblShortCut.ItemID", "dbo.TblSerialNumber.SerialItemID",
        "dbo.TblGarmetraAmal.ItemID", "dbo.TblFixedAsset.ItemID", "dbo.TblFixedAssetMovement.ItemID", "dbo.TblFatoraNisba.ItemID"}

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Steps run in a fixed order: lock, read, validate, move, rebuild, stamp, hook, commit. Any
    ''' exception in between is rethrown after a rollback. beforeCommit runs last inside the open
    ''' transaction, so if it throws, the merge is undone.
    ''' </summary>
    Public Shared Sub Merge(connectionString As String, sourceID As Long, targetID As Long, userNumber As Long, Optional beforeCommit As Action = Nothing)
        ' Zero, negative and equal IDs are rejected before any connection is opened.
        If sourceID <= 0 OrElse targetID <= 0 OrElse sourceID = targetID Then Throw New ArgumentException("يلزم اختيار صنفين مختلفين للدمج.")
        ' The history entry is built up front but only published at the end. That line is reached
        ' only when the commit succeeded, because the catch always rethrows.
        Dim history = TelvaBexModule.CaptureUserHistoryEntry(0, targetID, "دمج أصناف", $"دمج الصنف {sourceID} في الصنف {targetID} مع الاحتفاظ بأرقام الوحدات والباركود والسجل السابق.")
        history.UserNumber = userNumber
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' The posting lock is taken before any read, so every row read afterwards is
                    ' read while it is held.
                    SilaInventoryAtomicOperations.AcquireInvoicePostingLock(connection, transaction)
                    ' UPDLOCK with HOLDLOCK keeps both item rows locked until commit. Ordering by
                    ' ItemID takes the locks in a consistent order.
                    Dim items = SilaStockMutationSql.Query(connection, transaction, "SELECT * FROM dbo.TblItem WITH(UPDLOCK,HOLDLOCK) WHERE ItemID IN(@source,@target) ORDER BY ItemID", "@source", sourceID, "@target", targetID)
                    ' Fewer than two rows means one of the IDs has no item row.
                    If items.Rows.Count <> 2 Then Throw New InvalidOperationException("أحد الصنفين غير موجود.")
                    Dim source As DataRow = Nothing, target As DataRow = Nothing
                    For Each row As DataRow In items.Rows
                        ' Any row whose ID is not sourceID is taken as the target. This is valid
                        ' because the query only returns the two requested IDs.
                        If Convert.ToInt64(row("ItemID")) = sourceID Then source = row Else target = row
                    Next
                    ValidateItems(source, target)

                    ' Each item must have exactly one unit row. A second row for either item
                    ' throws inside the loop, and a missing one throws after it.
                    Dim units = SilaStockMutationSql.Query(connection, transaction, "SELECT * FROM dbo.TblUnity WITH(UPDLOCK,HOLDLOCK) WHERE ItemID IN(@source,@target) ORDER BY ItemID,UnitID", "@source", sourceID, "@target", targetID)
                    Dim sourceUnit As DataRow = Nothing, targetUnit As DataRow = Nothing
                    For Each row As DataRow In units.Rows
                        If Convert.ToInt64(row("ItemID")) = sourceID Then
                            If sourceUnit IsNot Nothing Then Throw New InvalidOperationException("يشترط الدمج وجود وحدة واحدة لكل صنف.")
                            sourceUnit = row
                        Else
                            If targetUnit IsNot Nothing Then Throw New InvalidOperationException("يشترط الدمج وجود وحدة واحدة لكل صنف.")
                            targetUnit = row
                        End If
                    Next
                    If sourceUnit Is Nothing OrElse targetUnit Is Nothing Then Throw New InvalidOperationException("وحدة أحد الصنفين غير موجودة.")
                    ' The single units must match: the source factor must be positive and equal to
                    ' the target's, and the names must be equal ignoring case and surrounding
                    ' spaces. Both units must also be flagged default (1). For example, "Box " and
                    ' "box" with factor 12 pass, while factors 12 and 1 fail.
                    If Number(sourceUnit, "UnitKmia") <= 0D OrElse Number(sourceUnit, "UnitKmia") <> Number(targetUnit, "UnitKmia") OrElse
                       Not String.Equals(Text(sourceUnit, "UnitName").Trim(), Text(targetUnit, "UnitName").Trim(), StringComparison.OrdinalIgnoreCase) OrElse
                       Number(sourceUnit, "UnitDefult") <> 1D OrElse Number(targetUnit, "UnitDefult") <> 1D Then
                        Throw New InvalidOperationException("يجب تطابق اسم ومعامل الوحدة الأساسية للصنفين وتحديدها كوحدة افتراضية.")
                    End If
                    ' The source's unit keeps its UnitID when it moves to the target, so rows
                    ' already pointing at it stay valid after ItemID is rewritten.
                    Dim unitID = Convert.ToInt64(sourceUnit("UnitID"))
                    Dim relations = ReadRelations(connection, transaction)
                    ' Runs before any write, so an unhandled relation aborts with nothing changed.
                    ValidateRelationPolicy(connection, transaction, relations, sourceID)
                    ' Missing taxonomy rows are read through LEFT JOIN as empty names. Two items
                    ' with no taxonomy row therefore count as equal.
                    If relations.Contains("dbo.TblItemLegacyTaxonomy.ItemID") AndAlso
                       SilaStockMutationSql.Exists(connection, transaction, "SELECT 1 FROM dbo.TblItem a LEFT JOIN dbo.TblItemLegacyTaxonomy s WITH(UPDLOCK,HOLDLOCK) ON s.ItemID=a.ItemID CROSS JOIN dbo.TblItem b LEFT JOIN dbo.TblItemLegacyTaxonomy t WITH(UPDLOCK,HOLDLOCK) ON t.ItemID=b.ItemID WHERE a.ItemID=@source AND b.ItemID=@target AND (ISNULL(s.LegacyGroupName,N'')<>ISNULL(t.LegacyGroupName,N'') OR ISNULL(s.LegacyClassificationName,N'')<>ISNULL(t.LegacyClassificationName,N''))", "@source", sourceID, "@target", targetID) Then Throw New InvalidOperationException("المجموعة أو التصنيف التاريخي للصنفين مختلفان؛ تعذر الدمج دون تغيير بيانات التقارير.")
                    ' Passes the source's default barcode so it can be checked against third items
                    ' before it is added to the target.
                    ValidateBarcodes(connection, transaction, sourceID, targetID, unitID, Text(source, "DefultItemBarcode"))
                    ' In each listed table, a source row may only carry unit 0, NULL or the source
                    ' unit. Rows with the source unit may only belong to the source or the target.
                    ' This ensures every moved row ends up with a unit the target owns.
                    For Each tableName In {"TblFatoraHaraka", "TblGarmetraAmal", "TblFixedAsset", "TblFixedAssetMovement"}
                        If relations.Contains("dbo." & tableName & ".ItemID") AndAlso SilaStockMutationSql.Exists(connection, transaction,
                            "SELECT 1 FROM dbo." & SilaStockMutationSql.Quote(tableName) & " WITH(UPDLOCK,HOLDLOCK) WHERE (ItemID=@source AND ISNULL(UnitID,0) NOT IN(0,@unit)) OR (UnitID=@unit AND ISNULL(ItemID,0) NOT IN(@source,@target))",
                            "@source", sourceID, "@target", targetID, "@unit", unitID) Then Throw New InvalidOperationException("يوجد ارتباط وحدة غير متوافق في " & tableName & ". راجعه قبل الدمج.")
                    Next
                    ' The same serial number on both items would become a duplicate under the
                    ' target, so the merge stops.
                    If relations.Contains("dbo.TblSerialNumber.SerialItemID") AndAlso SilaStockMutationSql.Exists(connection, transaction,
                        "SELECT 1 FROM dbo.TblSerialNumber a WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblSerialNumber b WITH(UPDLOCK,HOLDLOCK) ON a.SerialNumber=b.SerialNumber WHERE a.SerialItemID=@source AND b.SerialItemID=@target", "@source", sourceID, "@target", targetID) Then
                        Throw New InvalidOperationException("يوجد رقم تسلسلي مشترك بين الصنفين؛ يلزم مراجعته قبل الدمج.")
                    End If

                    ' The stores are read before any row moves, from both movement lines and store
                    ' balances. A NULL StoreID is read as 0, and UNION removes duplicate stores.
                    Dim stores = SilaStockMutationSql.Query(connection, transaction,
                        "SELECT DISTINCT ISNULL(StoreID,0) StoreID FROM dbo.TblFatoraHaraka WITH(UPDLOCK,HOLDLOCK) WHERE ItemID IN(@source,@target) UNION SELECT ISNULL(StoreID,0) FROM dbo.TblStoreItem WITH(UPDLOCK,HOLDLOCK) WHERE ItemID IN(@source,@target)",
                        "@source", sourceID, "@target", targetID)
                    ' The moved unit loses its default flag, so the target keeps its own default
                    ' unit. THROW with a rowcount other than 1 raises a SQL error that sends
                    ' control to the rollback.
                    SilaStockMutationSql.Execute(connection, transaction, "UPDATE dbo.TblUnity SET ItemID=@target,UnitDefult=0 WHERE UnitID=@unit AND ItemID=@source; IF @@ROWCOUNT<>1 THROW 51000,N'تغيرت وحدة الصنف أثناء الدمج.',1;", "@target", targetID, "@unit", unitID, "@source", sourceID)
                    ' Only relations that exist in this database are updated. Each name splits
                    ' into schema, table and column, so each part must be free of dots.
                    For Each relation In MovedRelations.Where(Function(value) relations.Contains(value))
                        Dim parts = relation.Split("."c)
                        SilaStockMutationSql.Execute(connection, transaction, "UPDATE " & SilaStockMutationSql.Quote(parts(0)) & "." & SilaStockMutationSql.Quote(parts(1)) & " SET " & SilaStockMutationSql.Quote(parts(2)) & "=@target WHERE " & SilaStockMutationSql.Quote(parts(2)) & "=@source", "@target", targetID, "@source", sourceID)
                    Next

                    ' The source's default barcode is kept as an ordinary target barcode on the
                    ' moved unit. An empty value, or one the target already has, adds nothing.
                    Dim sourceBarcode = Text(source, "DefultItemBarcode")
                    If Not String.IsNullOrWhiteSpace(sourceBarcode) Then _
                        SilaStockMutationSql.Execute(connection, transaction, "IF NOT EXISTS(SELECT 1 FROM dbo.TblBarcode WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@target AND ItemBarcode=@barcode) INSERT dbo.TblBarcode(ItemID,BarcodeUnitID,ItemBarcode) VALUES(@target,@unit,@barcode)", "@target", targetID, "@unit", unitID, "@barcode", sourceBarcode)

                    ' The scope lists both items at store 0 and at every collected store. For
                    ' example, stores 3 and 7 give six rows.
                    Using scope As New DataTable()
                        scope.Columns.Add("ItemID", GetType(Long)) : scope.Columns.Add("StoreID", GetType(Long))
                        scope.Rows.Add(sourceID, 0L) : scope.Rows.Add(targetID, 0L)
                        For Each store As DataRow In stores.Rows
                            scope.Rows.Add(sourceID, Convert.ToInt64(store("StoreID"))) : scope.Rows.Add(targetID, Convert.ToInt64(store("StoreID")))
                        Next
                        SilaInventoryAtomicOperations.RefreshStockScope(scope, connection, transaction, True, 0L, 0L, False, False)
                    End Using
                    ' The expiry rebuild reads the target's movement lines, so it must follow the
                    ' relation move above.
                    If relations.Contains("dbo.TblSlahiaDate.ItemID") Then RefreshExpiryCache(connection, transaction, sourceID, targetID)

                    ' One timestamp is read so the day, time and note text all agree.
                    Dim current = DateTime.Now
                    ' The ISNULL(Del,0)<>1 filter plus the rowcount check makes the statement fail
                    ' if either item was deleted meanwhile. The source is stopped and hidden, not
                    ' removed, and the note records the target ID and time.
                    SilaStockMutationSql.Execute(connection, transaction, "UPDATE dbo.TblItem SET Del=1,HideItem=1,ItemStopPay=1,ItemStopHaraka=1,ItemMelsavel=0,DeleteUser=@user,DeleteDate=@day,DeleteTime=@time,ItemNote=ISNULL(ItemNote,N'')+@note WHERE ItemID=@source AND ISNULL(Del,0)<>1; IF @@ROWCOUNT<>1 THROW 51000,N'تغير الصنف أثناء الدمج.',1; UPDATE dbo.TblItem SET EditUser=@user,EditDate=@day,EditTime=@time WHERE ItemID=@target AND ISNULL(Del,0)<>1; IF @@ROWCOUNT<>1 THROW 51000,N'تغير الصنف الأصلي أثناء الدمج.',1;", "@source", sourceID, "@target", targetID, "@user", userNumber, "@day", current.Date, "@time", current.TimeOfDay, "@note", Environment.NewLine & "[دمج إلى الصنف " & targetID.ToString(CultureInfo.InvariantCulture) & " بتاريخ " & current.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "]")
                    If beforeCommit IsNot Nothing Then beforeCommit()
                    ' Commit failures surface as an exception that warns the outcome is uncertain.
                    SilaStockMutationSql.Commit(transaction)
                Catch
                    ' A failing rollback is ignored so that the original exception is what
                    ' propagates.
                    Try : transaction.Rollback() : Catch : End Try
                    Throw
                End Try
            End Using
        End Using
        ' Runs outside the transaction and after it, so a history failure cannot undo the merge.
        SilaStockMutationSql.PublishHistory(connectionString, history)
    End Sub

    ''' <summary>
    ''' Both rows come from one DataTable, so checking the columns on source covers target too.
    ''' </summary>
    Private Shared Sub ValidateItems(source As DataRow, target As DataRow)
        If Number(source, "Del") = 1D OrElse Number(target, "Del") = 1D Then Throw New InvalidOperationException("لا يمكن دمج صنف محذوف.")
        For Each col In {"ItemType", "ItemGroup", "ItemAltasnef", "ItemCategoryID", "ItemFilterGroupID", "ItemFilterClassificationID", "ItemCurrID", "ItemTreeID", "ItemHasSlahia", "ItemHasSerialNumber", "ItemStopHaraka", "ItemStopPay"}
            ' Values compare as trimmed invariant text, ordinal. A NULL and an empty string
            ' therefore count as equal.
            If source.Table.Columns.Contains(col) AndAlso Not String.Equals(Text(source, col).Trim(), Text(target, col).Trim(), StringComparison.Ordinal) Then _
                Throw New InvalidOperationException("لا يمكن دمج صنفين مختلفين في التصنيف أو إعدادات الحركة: " & col)
        Next
        For Each col In {"IsRoom", "EiadaNo", "ExamNo", "IsKashf", "IsMorajaa", "LabMahlolNo"}
            ' A nonzero value in either item rejects the merge, not just a mismatch.
            If source.Table.Columns.Contains(col) AndAlso (Number(source, col) <> 0D OrElse Number(target, col) <> 0D) Then
                Throw New InvalidOperationException("هذه العملية مخصصة لأصناف المخزون؛ أصناف الغرف والخدمات الطبية تحتاج مسار دمج مستقل.")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns schema.table.column keys, compared case-insensitively, for every user-table column
    ''' that may hold an item ID. A key is included when the column has one of the listed names, is
    ''' RoomID on the two named dbo tables, or has a foreign key to dbo.TblItem.ItemID.
    ''' </summary>
    Private Shared Function ReadRelations(connection As SqlConnection, transaction As SqlTransaction) As HashSet(Of String)
        ' HAS_PERMS_BY_NAME yields NULL when the check cannot be made, which is read as 0 and
        ' rejected. Without catalog visibility, relations could be missed.
        If Convert.ToInt32(SilaStockMutationSql.Scalar(connection, transaction, "SELECT ISNULL(HAS_PERMS_BY_NAME(DB_NAME(),'DATABASE','VIEW DEFINITION'),0)")) <> 1 Then _
            Throw New InvalidOperationException("يتطلب الدمج صلاحية قراءة تعريف قاعدة البيانات للتحقق من جميع العلاقات دون فقد بيانات.")
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In SilaStockMutationSql.Query(connection, transaction,
        "SELECT DISTINCT s.name SchemaName,t.name TableName,c.name ColumnName FROM sys.tables t JOIN sys.schemas s ON s.schema_id=t.schema_id JOIN sys.columns c ON c.object_id=t.object_id WHERE t.is_ms_shipped=0 AND (c.name IN(N'ItemID',N'ItemIDGift',N'SerialItemID',N'MontajID',N'ShippingItemID',N'RoomItemID') OR (s.name=N'dbo' AND t.name IN(N'TblFatora',N'TblEwa') AND c.name=N'RoomID') OR EXISTS(SELECT 1 FROM sys.foreign_key_columns f WHERE f.parent_object_id=c.object_id AND f.parent_column_id=c.column_id AND f.referenced_object_id=OBJECT_ID(N'dbo.TblItem') AND COL_NAME(f.referenced_object_id,f.referenced_column_id)=N'ItemID'))").Rows
            result.Add(Convert.ToString(row("SchemaName")) & "." & Convert.ToString(row("TableName")) & "." & Convert.ToString(row("ColumnName")))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Handled relations are those moved by Merge plus a fixed set covered by its other steps or
    ''' exempt from this check. Every other relation blocks the merge if it holds a row for the
    ''' source.
    ''' </summary>
    Private Shared Sub ValidateRelationPolicy(connection As SqlConnection, transaction As SqlTransaction, relations As HashSet(Of String), sourceID As Long)
        Dim handled As New HashSet(Of String)(MovedRelations, StringComparer.OrdinalIgnoreCase)
        handled.UnionWith(New String() {"dbo.TblItem.ItemID", "dbo.TblUnity.ItemID", "dbo.TblStoreItem.ItemID", "dbo.TblSlahiaDate.ItemID", "dbo.TblFiscalYearRolloverInventory.ItemID", "dbo.TblItemLegacyTaxonomy.ItemID", "sila_store.Change.ItemID"})
        For Each relation In relations
            If handled.Contains(relation) Then Continue For
            Dim parts = relation.Split("."c)
            ' TRY_CONVERT lets non-numeric columns be tested without a conversion error. Values
            ' that do not convert become NULL and never match.
            If SilaStockMutationSql.Exists(connection, transaction, "SELECT 1 FROM " & SilaStockMutationSql.Quote(parts(0)) & "." & SilaStockMutationSql.Quote(parts(1)) & " WITH(UPDLOCK,HOLDLOCK) WHERE TRY_CONVERT(bigint," & SilaStockMutationSql.Quote(parts(2)) & ")=@source", "@source", sourceID) Then
                Throw New InvalidOperationException("تعذر الدمج لوجود علاقة تحتاج معالجة مستقلة: " & relation & ". لم تتغير البيانات.")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs before any barcode moves, so the target never receives a barcode that a third item
    ''' already uses.
    ''' </summary>
    Private Shared Sub ValidateBarcodes(connection As SqlConnection, transaction As SqlTransaction, sourceID As Long, targetID As Long, sourceUnitID As Long, defaultBarcode As String)
        ' A NULL unit counts as 0, so it fails unless the source unit ID is 0.
        If SilaStockMutationSql.Exists(connection, transaction, "SELECT 1 FROM dbo.TblBarcode WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@source AND ISNULL(BarcodeUnitID,0)<>@unit", "@source", sourceID, "@unit", sourceUnitID) Then _
            Throw New InvalidOperationException("يوجد باركود مرتبط بوحدة غير صحيحة؛ راجعه قبل الدمج.")
        ' Checks both third-item barcode rows and third items' non-empty default barcodes against
        ' every source barcode and the source default. An empty default barcode is excluded by the
        ' @barcode<>N'' test.
        If SilaStockMutationSql.Exists(connection, transaction,
           "SELECT 1 FROM dbo.TblBarcode b WITH(UPDLOCK,HOLDLOCK) WHERE ISNULL(b.ItemID,0) NOT IN(@source,@target) AND (b.ItemBarcode IN(SELECT ItemBarcode FROM dbo.TblBarcode WITH(UPDLOCK,HOLDLOCK) WHERE ItemID=@source) OR (b.ItemBarcode=@barcode AND @barcode<>N'')) UNION ALL SELECT 1 FROM dbo.TblItem i WITH(UPDLOCK,HOLDLOCK) WHERE i.ItemID NOT IN(@source,@target) AND ISNULL(i.Del,0)<>1 AND ISNULL(i.DefultItemBarcode,N'')<>N'' AND (i.DefultItemBarcode IN(SELECT ItemBarcode FROM dbo.TblBarcode WHERE ItemID=@source) OR (i.DefultItemBarcode=@barcode AND @barcode<>N''))",
           "@source", sourceID, "@target", targetID, "@barcode", defaultBarcode) Then Throw New InvalidOperationException("أحد باركودات الصنف مستخدم لصنف ثالث؛ يلزم مراجعته قبل الدمج.")
    End Sub

    ''' <summary>
    ''' Source rows are deleted but none are inserted for it, because its movement lines were
    ''' already rewritten to the target.
    ''' </summary>
    Private Shared Sub RefreshExpiryCache(connection As SqlConnection, transaction As SqlTransaction, sourceID As Long, targetID As Long)
        ' Expiry balances for both items are rebuilt from the target's movement lines after the
        ' move. For example, 10 bought and 4 sold for one date and store gives SlahiaMelsavel 6.
        ' Waiting or deleted documents, stopped sheets, the listed document types and store 0 are
        ' excluded.
        SilaStockMutationSql.Execute(connection, transaction,
            "DELETE dbo.TblSlahiaDate WHERE ItemID IN(@source,@target); INSERT dbo.TblSlahiaDate(ItemID,SlahiaDate,StoreID,SlahiaMelsavel) SELECT @target,h.SlahiaDate,h.StoreID,SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)) FROM dbo.TblFatoraHaraka h JOIN dbo.TblFatora f ON f.FatoraID=h.FatoraID AND f.DocumentType=h.DocumentType JOIN dbo.TblSheet s ON s.SheetID=h.DocumentType JOIN dbo.TblStore st ON st.StoreID=h.StoreID AND st.StoreID>0 WHERE h.ItemID=@target AND h.SlahiaDate IS NOT NULL AND ISNULL(f.DocumentWait,1)<>1 AND ISNULL(f.Del,0)<>1 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN(5,13,17,18) GROUP BY h.SlahiaDate,h.StoreID",
            "@source", sourceID, "@target", targetID)
    End Sub

    ''' <summary>
    ''' A NULL becomes an empty string, so callers can Trim and compare without null checks.
    ''' </summary>
    Private Shared Function Text(row As DataRow, column As String) As String
        Return If(row.IsNull(column), "", Convert.ToString(row(column), CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' A NULL becomes 0. Non-numeric text throws from Convert.ToDecimal.
    ''' </summary>
    Private Shared Function Number(row As DataRow, column As String) As Decimal
        Return If(row.IsNull(column), 0D, Convert.ToDecimal(row(column), CultureInfo.InvariantCulture))
    End Function
End Class

Friend NotInheritable Class SilaStockMutationSql
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Brackets an identifier and doubles any closing bracket, so "a]b" becomes "[a]]b]".
    ''' </summary>
    Public Shared Function Quote(identifier As String) As String
        Return "[" & identifier.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' args alternates name and value, so index steps by 2. A Nothing value is sent as DBNull.
    ''' </summary>
    Private Shared Function Command(connection As SqlConnection, transaction As SqlTransaction, sql As String, args As Object()) As SqlCommand
        Dim cmd As New SqlCommand(sql, connection, transaction)
        For index = 0 To args.Length - 1 Step 2
            cmd.Parameters.AddWithValue(CStr(args(index)), If(args(index + 1), DBNull.Value))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Fills a new DataTable on the caller's open connection and transaction.
    ''' </summary>
    Public Shared Function Query(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray args As Object()) As DataTable
        Dim result As New DataTable()
        Using cmd = Command(connection, transaction, sql, args), da As New SqlDataAdapter(cmd)
            da.Fill(result)
        End Using
        Return result
    End Function

    Public Shared Function Scalar(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray args As Object()) As Object
        Using cmd = Command(connection, transaction, sql, args)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' True when the first column of the first row is non-NULL. No rows gives Nothing, which is
    ''' false, so the "SELECT 1" probes work.
    ''' </summary>
    Public Shared Function Exists(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray args As Object()) As Boolean
        Dim value = Scalar(connection, transaction, sql, args)
        Return value IsNot Nothing AndAlso value IsNot DBNull.Value
    End Function

    Public Shared Sub Execute(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray args As Object())
        Using cmd = Command(connection, transaction, sql, args)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The wrapped message tells the user to check documents before retrying, since a failed commit
    ''' may or may not have applied.
    ''' </summary>
    Public Shared Sub Commit(transaction As SqlTransaction)
        Try
            transaction.Commit()
        Catch ex As Exception
            Throw New InvalidOperationException("تعذر التأكد من نتيجة حفظ العملية. راجع المستندات قبل إعادة المحاولة لتجنب التكرار.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the entry on a background task with its own connection built from the connection
    ''' string. Errors are swallowed and the caller does not wait for the result.
    ''' </summary>
    Public Shared Sub PublishHistory(connectionString As String, entry As VelratoUserHistoryBatchEntry)
        Try
            Task.Run(Sub()
                         Dim db As New SilaDataAccess()
                         Try
                             db.SQLconn.ConnectionString = connectionString
                             db.AddUserHistoryRows(New VelratoUserHistoryBatchEntry() {entry})
                         Catch
                         Finally
                             db.SQLconn.Dispose()
                         End Try
                     End Sub)
        Catch
        End Try
    End Sub
End Class
