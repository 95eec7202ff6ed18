' Builds ordered text snapshots of the database rows around an invoice posting, and supplies the
' row helpers used while posting a revision. Every read runs on the caller's connection and
' transaction. Most reads use HOLDLOCK, so the rows read stay locked until that transaction ends.
' The environment, catalog, graph and history captures each return one string, so two captures can
' be compared as text. The other helpers record and re-read inserted native rows, fit a unit cost
' to the ItemCost column's storage type, copy and compare row values, and build insert payloads
' from a table's writable columns.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Partial Public NotInheritable Class SilaInvoiceDocumentPostingService
    ''' <summary>
    ''' Captures every existing table in a fixed list, filtered to the rows this invoice touches.
    ''' The output has one section per table: the table name followed directly by its row count,
    ''' then that table's rendered rows.
    ''' </summary>
    Private Shared Function CaptureRevisionEnvironment(
            ByVal con As SqlConnection,
            ByVal tx As SqlTransaction,
            ByVal header As DataRow) As String
        Dim text As New StringBuilder()
        ' Both header keys are converted with CLng, so a header missing FatoraID or DocumentType,
        ' or holding DBNull there, fails before anything is read.
        Dim invoiceId = CLng(header("FatoraID"))
        Dim sheetId = CLng(header("DocumentType"))
        ' Gives the items on the invoice's own lines plus the items on lines of movements linked
        ' to it as accepted effective movements. UNION removes duplicate ItemIDs.
        Dim treeSql =
            "SELECT ItemID FROM dbo.TblFatoraHaraka " &
            "WHERE FatoraID=@id AND DocumentType=@sheet " &
            "UNION " &
            "SELECT h.ItemID FROM dbo.TblFatoraHaraka h " &
            "JOIN dbo.TblInventoryEffectiveMovementLink l " &
            "ON l.NativeMovementID=h.IDNumber " &
            "WHERE l.OriginFatoraID=@id AND l.OriginDocumentType=@sheet AND l.Accepted=1"
        ' Gives the tree ids from journal entries of accepted linked movements and from the
        ' invoice's expense rows, plus the header's own TreeID, which is passed in as @tree.
        Dim masterTreeSql =
            "SELECT q.TreeID FROM dbo.TblQaid q " &
            "JOIN dbo.TblInventoryEffectiveMovementLink l " &
            "ON l.NativeQaidID=q.QaidID AND l.NativeFatoraID=q.DocumentID " &
            "AND l.NativeDocumentType=q.DocumentType " &
            "WHERE l.OriginFatoraID=@id AND l.OriginDocumentType=@sheet AND l.Accepted=1 " &
            "UNION SELECT TreeID FROM dbo.TblFatoraExpense " &
            "WHERE FatoraID=@id AND DocumentType=@sheet UNION SELECT @tree"
        ' The order of this array fixes the order of the sections in the returned text.
        Dim tables =
            {"TblProgSetting", "TblSheet", "TblStore", "TblItem",
             "TblStoreItem", "TblSlahiaDate", "TblTree", "TblTreeMelsavel",
             "TblCurrency"}
        For Each table In tables
            ' A table absent from dbo, or not a user table, is skipped and writes no section, not
            ' even a zero count.
            Dim exists = Convert.ToInt32(Scalar(
                con, tx,
                "SELECT CASE WHEN OBJECT_ID(N'dbo.'+@table,N'U') IS NULL " &
                "THEN 0 ELSE 1 END",
                "@table", table))
            If exists = 0 Then Continue For
            Dim predicate As String
            Select Case table
                Case "TblProgSetting"
                    ' Settings are captured in full, whatever the invoice.
                    predicate = "1=1"
                Case "TblSheet"
                    predicate = "SheetID=@sheet OR SheetID IN(" &
                        "SELECT NativeDocumentType FROM dbo.TblInventoryEffectiveMovementLink " &
                        "WHERE OriginFatoraID=@id AND OriginDocumentType=@sheet AND Accepted=1)"
                Case "TblStore"
                    ' Covers stores that appear on any movement line, from any invoice, carrying
                    ' one of the invoice's items, not only the invoice's own lines.
                    predicate = "StoreID IN(" &
                        "SELECT StoreID FROM dbo.TblFatoraHaraka " &
                        "WHERE ItemID IN(" & treeSql & "))"
                Case "TblTree", "TblTreeMelsavel"
                    predicate = "TreeID IN(" & masterTreeSql & ")"
                Case "TblCurrency"
                    predicate = "CurrID=@currency"
                ' TblItem, TblStoreItem and TblSlahiaDate land here and are filtered by the
                ' invoice's item set.
                Case Else
                    predicate = "ItemID IN(" & treeSql & ")"
            End Select
            ' The table name comes only from the fixed list above. All four parameters are always
            ' supplied, even when the chosen predicate uses none of them.
            Dim rows = Query(
                con, tx,
                "SELECT * FROM dbo.[" & table & "] WITH(HOLDLOCK) WHERE " & predicate,
                "@id", invoiceId, "@sheet", sheetId,
                "@tree", Convert.ToInt64(Number(header, "TreeID")),
                "@currency", Convert.ToInt64(Number(header, "CurrID")))
            ' Each row is rendered on its own and the results are sorted ordinally. The text
            ' therefore depends only on the row contents, not on the order the server returns
            ' them.
            Dim ids As New List(Of String)
            For Each row As DataRow In rows.Rows
                Dim row_text As New StringBuilder()
                AppendEffectiveLifecycleRow(row_text, row)
                ids.Add(row_text.ToString())
            Next
            ' The name and count are written with no separator, for example "TblStore3".
            text.Append(table).Append(rows.Rows.Count).AppendLine()
            For Each value In ids.OrderBy(Function(item) item, StringComparer.Ordinal)
                text.Append(value)
            Next
        Next
        Return text.ToString()
    End Function
    ''' <summary>
    ''' Captures every manufacturing source revision and revision row except those of
    ''' excludedRevision, ordered by each table's key. Unlike the other captures, it writes no table
    ''' name or count header.
    ''' </summary>
    Private Shared Function CaptureRevisionCatalog(
            ByVal con As SqlConnection,
            ByVal tx As SqlTransaction,
            ByVal excludedRevision As Long) As String
        Dim text As New StringBuilder()
        For Each table In {"TblManufacturingSourceRevision",
                           "TblManufacturingSourceRevisionRow"}
            ' Header rows are ordered by RevisionID and detail rows by RevisionRowID. Both tables
            ' are still filtered on RevisionID.
            Dim key = If(table = "TblManufacturingSourceRevision", "RevisionID", "RevisionRowID")
            For Each row As DataRow In Query(
                    con, tx,
                    "SELECT * FROM dbo.[" & table & "] WITH(HOLDLOCK) " &
                    "WHERE RevisionID<>@excluded ORDER BY [" & key & "]",
                    "@excluded", excludedRevision).Rows
                AppendEffectiveLifecycleRow(text, row)
            Next
        Next
        Return text.ToString()
    End Function
    ''' <summary>
    ''' Re-reads one row recorded by InsertRevisionNativeRow, keyed by its identity column. When
    ''' that column is FatoraID and the recorded values carry DocumentType, the read is narrowed to
    ''' that document type as well, because invoice ids are paired with a document type.
    ''' </summary>
    Private Shared Function ReadWrittenNativeRow(
            ByVal con As SqlConnection,
            ByVal tx As SqlTransaction,
            ByVal entry As EffectiveNativeWitness) As DataTable
        Dim sql = "SELECT * FROM dbo.[" & entry.Table &
            "] WITH(HOLDLOCK) WHERE [" & entry.Identity & "]=@id"
        If entry.Identity = "FatoraID" AndAlso entry.Values.ContainsKey("DocumentType") Then
            Return Query(con, tx, sql & " AND DocumentType=@sheet",
                "@id", entry.ID, "@sheet", entry.Values("DocumentType"))
        End If
        Return Query(con, tx, sql, "@id", entry.ID)
    End Function
    ''' <summary>
    ''' Inserts one row and appends a witness of it to written, so ReadWrittenNativeRow can read it
    ''' back later. The witness holds the same dictionary instance that was passed in, so later
    ''' edits to values also show in the witness.
    ''' </summary>
    Private Shared Function InsertRevisionNativeRow(
            ByVal con As SqlConnection,
            ByVal tx As SqlTransaction,
            ByVal table As String,
            ByVal key As String,
            ByVal values As Dictionary(Of String, Object),
            ByVal written As List(Of EffectiveNativeWitness)) As Long
        Dim id = InsertValuesExact(con, tx, table, values, key)
        written.Add(New EffectiveNativeWitness() With {
            .Table = table, .Identity = key, .ID = id, .Values = values})
        Return id
    End Function
    ''' <summary>
    ''' Starts from the lifecycle source-detail text and appends one section per manufacturing and
    ''' expense table, in the same name-count-sorted-rows format as the environment capture.
    ''' </summary>
    Private Shared Function CaptureRevisionGraph(
            ByVal con As SqlConnection,
            ByVal tx As SqlTransaction,
            ByVal invoice As Long,
            ByVal sheet As Long) As String
        Dim text As New StringBuilder(
            CaptureEffectiveLifecycleSourceDetails(
                con, tx, invoice, sheet, True))
        For Each table In {"TblManufacturingBatch",
                           "TblManufacturingBatchOutput",
                           "TblManufacturingBatchContribution",
                           "TblManufacturingBatchExpenseOrigin",
                           "TblManufacturingDemandLink",
                           "TblFatoraExpense"}
            Dim rows = Query(
                con, tx,
                "SELECT * FROM dbo.[" & table & "] WITH(HOLDLOCK) " &
                "WHERE FatoraID=@id AND DocumentType=@sheet",
                "@id", invoice, "@sheet", sheet)
            Dim ids As New List(Of String)
            For Each row As DataRow In rows.Rows
                Dim row_text As New StringBuilder()
                AppendEffectiveLifecycleRow(row_text, row)
                ids.Add(row_text.ToString())
            Next
            text.Append(table).Append(rows.Rows.Count).AppendLine()
            For Each value In ids.OrderBy(Function(item) item, StringComparer.Ordinal)
                text.Append(value)
            Next
        Next
        Return text.ToString()
    End Function
    ''' <summary>
    ''' Converts a computed unit cost to the storage type of TblFatoraHaraka.ItemCost, read from the
    ''' catalog. For example, with decimal(18,4), 1.23455 becomes 1.2346, because the midpoint
    ''' rounds away from zero.
    ''' </summary>
    Private Shared Function EffectiveDerivedUnitCost(
            ByVal con As SqlConnection,
            ByVal tx As SqlTransaction,
            ByVal value As Decimal) As Object
        Dim precision = Query(
            con, tx,
            "SELECT TYPE_NAME(system_type_id) AS SqlType,scale " &
            "FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblFatoraHaraka') " &
            "AND name=N'ItemCost'")
        ' A missing column, or any row count other than exactly one, stops the posting rather than
        ' letting it guess a precision.
        If precision.Rows.Count <> 1 Then
            Throw New InvalidOperationException(
                "دقة تكلفة الوحدة غير مثبتة في مخطط المخزون.")
        End If
        Dim sqlType = CStr(precision.Rows(0)("SqlType")).ToLowerInvariant()
        Select Case sqlType
            Case "decimal", "numeric", "money", "smallmoney"
                Dim scale = CInt(precision.Rows(0)("scale"))
                ' Decimal.Round accepts only 0 to 28 decimal places, so any other scale is
                ' rejected here before Round could throw.
                If scale < 0 OrElse scale > 28 Then
                    Throw New InvalidOperationException(
                        "دقة تكلفة الوحدة الأصلية غير مدعومة؛ لم يتغير المصدر.")
                End If
                Return Decimal.Round(value, scale,
                    MidpointRounding.AwayFromZero)
            Case "float"
                Return Convert.ToDouble(value)
            Case "real"
                Return Convert.ToSingle(value)
            ' Any other storage type is rejected, so a cost is never written in an unknown format.
            Case Else
                Throw New InvalidOperationException(
                    "نوع تخزين تكلفة الوحدة غير مدعوم؛ لم يتغير المصدر.")
        End Select
    End Function
    ''' <summary>
    ''' Copies a table for editing. Every column is made writable, and each Byte() cell is replaced
    ''' with its own clone, so in-place edits to an array in the copy cannot reach an array held by
    ''' source.
    ''' </summary>
    Private Shared Function CopyEffectivePayload(
            ByVal source As DataTable) As DataTable
        Dim copy = source.Copy()
        For Each column As DataColumn In copy.Columns
            column.ReadOnly = False
        Next
        For Each row As DataRow In copy.Rows
            For Each column As DataColumn In copy.Columns
                If TypeOf row(column) Is Byte() Then
                    row(column) = DirectCast(row(column), Byte()).Clone()
                End If
            Next
        Next
        Return copy
    End Function
    ''' <summary>
    ''' Returns a one-row copy of source that always has a GarmetraAmalHarakaType column. When the
    ''' source row lacks it, the value is taken from the invoice header.
    ''' </summary>
    Private Shared Function EffectiveSourceJournalBindingWithin(
            ByVal con As SqlConnection,
            ByVal tx As SqlTransaction,
            ByVal invoice As Long,
            ByVal sheet As Long,
            ByVal source As DataRow) As DataTable
        ' Clone copies only the schema, and ImportRow then adds a copy of the row, so source
        ' itself is never changed.
        Dim snapshot = source.Table.Clone()
        snapshot.ImportRow(source)
        If Not snapshot.Columns.Contains("GarmetraAmalHarakaType") Then
            Dim header = Query(
                con, tx,
                "SELECT * FROM dbo.TblFatora WITH(HOLDLOCK) " &
                "WHERE FatoraID=@id AND DocumentType=@sheet",
                "@id", invoice, "@sheet", sheet)
            ' A missing header, a duplicate header, or a header without the column throws a
            ' concurrency exception instead of returning an incomplete snapshot.
            If header.Rows.Count <> 1 OrElse
               Not header.Columns.Contains("GarmetraAmalHarakaType") Then
                Throw New DBConcurrencyException(
                    "Native saved work-order movement dimension is unavailable.")
            End If
            snapshot.Columns.Add(
                "GarmetraAmalHarakaType",
                header.Columns("GarmetraAmalHarakaType").DataType)
            snapshot.Rows(0)("GarmetraAmalHarakaType") =
                header.Rows(0)("GarmetraAmalHarakaType")
        End If
        Return snapshot
    End Function
    ''' <summary>
    ''' Compares two cell values. Byte arrays compare by content. Integer, decimal and Boolean
    ''' values compare as Decimal, so Int32 5, Int64 5 and Decimal 5.00 are equal, and True equals
    ''' 1. Double and Single are not in the list, so a Double 5 against an Int32 5 falls through to
    ''' Object.Equals and is unequal.
    ''' </summary>
    Private Shared Function EffectiveCellEquals(ByVal left As Object,
                                               ByVal right As Object) As Boolean
        If TypeOf left Is Byte() AndAlso TypeOf right Is Byte() Then
            Return DirectCast(left, Byte()).SequenceEqual(
                DirectCast(right, Byte()))
        End If
        Dim numeric As TypeCode() = {
            TypeCode.Byte, TypeCode.SByte, TypeCode.Int16,
            TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
            TypeCode.Int64, TypeCode.UInt64, TypeCode.Decimal,
            TypeCode.Boolean}
        If left IsNot Nothing AndAlso right IsNot Nothing AndAlso
           numeric.Contains(Type.GetTypeCode(left.GetType())) AndAlso
           numeric.Contains(Type.GetTypeCode(right.GetType())) Then
            Return Convert.ToDecimal(
                       left, CultureInfo.InvariantCulture) =
                   Convert.ToDecimal(
                       right, CultureInfo.InvariantCulture)
        End If
        Return Object.Equals(left, right)
    End Function
    ''' <summary>
    ''' Builds an insert payload from a row. Columns whose names start with "__" are ignored. A
    ''' column the table does not have throws. Columns the table has but that cannot be written,
    ''' such as identity, computed, generated-always or hidden columns, are left out silently. All
    ''' name matching ignores case.
    ''' </summary>
    Private Shared Function EffectiveRowPayload(
            ByVal con As SqlConnection,
            ByVal tx As SqlTransaction,
            ByVal table As String,
            ByVal row As DataRow) As Dictionary(Of String, Object)
        Dim assignable = Query(
            con, tx,
            "SELECT c.name FROM sys.columns c " &
            "JOIN sys.tables t ON t.object_id=c.object_id " &
            "JOIN sys.schemas s ON s.schema_id=t.schema_id " &
            "WHERE s.name=N'dbo' AND t.name=@table " &
            "AND c.is_identity=0 AND c.is_computed=0 " &
            "AND c.system_type_id<>189 AND c.generated_always_type=0 " &
            "AND c.is_hidden=0",
            "@table", table)
        Dim assignableNames =
                New HashSet(Of String)(
                    assignable.Rows.Cast(Of DataRow)().Select(
                        Function(r) CStr(r("name"))),
                    StringComparer.OrdinalIgnoreCase)
        Dim payload As New Dictionary(Of String, Object)(
            StringComparer.OrdinalIgnoreCase)
        Dim schema = Query(
            con, tx,
            "SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.'+@table)",
            "@table", table)
        Dim columnNames =
                New HashSet(Of String)(
                    schema.Rows.Cast(Of DataRow)().Select(
                        Function(r) CStr(r("name"))),
                    StringComparer.OrdinalIgnoreCase)
        For Each column As DataColumn In row.Table.Columns
            If column.ColumnName.StartsWith("__", StringComparison.Ordinal) Then
                Continue For
            End If
            If Not columnNames.Contains(column.ColumnName) Then
                Throw New InvalidOperationException(
                    "حقل غير معروف في الاقتراح الأصلي: " & column.ColumnName)
            End If
            If assignableNames.Contains(column.ColumnName) Then
                payload(column.ColumnName) = row(column)
            End If
        Next
        Return payload
    End Function
    Private Shared Function EffectSourceKey(
            ByVal link As DataRow) As Long
        Dim sourceMovement =
            Convert.ToInt64(Number(link, "SourceMovementID"))
        If sourceMovement > 0 Then Return sourceMovement
        Dim jardLine =
            Convert.ToInt64(Number(link, "SourceJardSessionLineID"))
        If jardLine > 0 Then Return -CLng(jardLine)
        Return sourceMovement
    End Function
    ''' <summary>
    ''' Adds one zero-count movement template to rows for each distinct jard session line. Only
    ''' accepted links with no source movement count, and only those recorded by this actor under
    ''' this revision. When the link table lacks the jard column, nothing is added.
    ''' </summary>
    Private Shared Sub AppendZeroCountAuthorizationRows(
            ByVal con As SqlConnection,
            ByVal tx As SqlTransaction,
            ByVal rows As DataTable,
            ByVal invoice As Long,
            ByVal sheet As Long,
            ByVal revision As String,
            ByVal actor As Long)
        If Convert.ToInt32(Scalar(
                con, tx,
                "SELECT CASE WHEN COL_LENGTH(N'dbo.TblInventoryEffectiveMovementLink'," &
                "N'SourceJardSessionLineID') IS NULL THEN 0 ELSE 1 END")) = 0 Then
            Return
        End If
        Dim zero = Query(
            con, tx,
            "SELECT DISTINCT l.SourceJardSessionLineID " &
            "FROM dbo.TblInventoryEffectiveMovementLink l WITH(HOLDLOCK) " &
            "WHERE l.OriginFatoraID=@id AND l.OriginDocumentType=@sheet " &
            "AND l.SourceRevision=@revision AND l.RecordedBy=@actor " &
            "AND l.Accepted=1 AND l.SourceMovementID=0 " &
            "AND l.SourceJardSessionLineID>0",
            "@id", invoice, "@sheet", sheet,
            "@revision", revision, "@actor", actor)
        For Each row As DataRow In zero.Rows
            ' ImportRow copies the template's first row into rows by column name, so rows must
            ' already have the columns the posting relies on.
            rows.ImportRow(SilaItemJardMemoService.BuildZeroCountMovementTemplate(
                con, tx, CLng(row(0))).Rows(0))
        Next
    End Sub
    Private Shared Sub AppendEffectiveSourceHistory(
            ByVal con As SqlConnection,
            ByVal tx As SqlTransaction,
            ByVal text As StringBuilder,
            ByVal link As DataRow)
        Dim key = EffectSourceKey(link)
        If key < 0 Then
            AppendZeroCountHistory(con, tx, text, -key)
        Else
            AppendEffectiveHistory(
                con, tx, text, CLng(link("SourceFatoraID")),
                CLng(link("SourceDocumentType")))
        End If
    End Sub
    ''' <summary>
    ''' The source invoice's header and lines as they stand, every column, lines in IDNumber
    ''' order, so any change to the source between the two reads changes the history text.
    ''' </summary>
    Private Shared Sub AppendEffectiveHistory(
            ByVal con As SqlConnection,
            ByVal tx As SqlTransaction,
            ByVal text As StringBuilder,
            ByVal sourceInvoice As Long,
            ByVal sourceSheet As Long)
        For Each sql As String In {"SELECT * FROM dbo.TblFatora WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet",
                         "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet ORDER BY IDNumber"}
            Dim rows = Query(con, tx, sql, "@id", sourceInvoice, "@sheet", sourceSheet)
            For Each row As DataRow In rows.Rows
                AppendSnapshotRow(
                    text, row, rows.Columns.Cast(Of DataColumn)().Select(
                        Function(c) c.ColumnName))
            Next
        Next
    End Sub
    ''' <summary>
    ''' Appends the memo headers of every jard session containing the line, then every line of those
    ''' sessions in JardSessionLineID order. It appends nothing when either memo table does not
    ''' exist.
    ''' </summary>
    Private Shared Sub AppendZeroCountHistory(
            ByVal con As SqlConnection,
            ByVal tx As SqlTransaction,
            ByVal text As StringBuilder,
            ByVal jardSessionLineId As Long)
        If Convert.ToInt32(Scalar(
                con, tx,
                "SELECT CASE WHEN OBJECT_ID(N'dbo.TblItemJardMemo',N'U') IS NULL " &
                "OR OBJECT_ID(N'dbo.TblItemJardMemoLine',N'U') IS NULL THEN 0 ELSE 1 END")) = 0 Then Return
        Dim memo = Query(
            con, tx,
            "SELECT m.* FROM dbo.TblItemJardMemo m WITH(HOLDLOCK) " &
            "WHERE m.JardSessionID IN(" &
            "SELECT l.SessionID FROM dbo.TblItemJardMemoLine l WITH(HOLDLOCK) " &
            "WHERE l.JardSessionLineID=@line) ORDER BY m.JardSessionID",
            "@line", jardSessionLineId)
        For Each row As DataRow In memo.Rows
            AppendSnapshotRow(
                text, row, memo.Columns.Cast(Of DataColumn)().Select(
                    Function(c) c.ColumnName))
        Next
        ' Sibling lines of the session are included too, so a change to any line in the session
        ' changes the history text.
        Dim rows = Query(
            con, tx,
            "SELECT l.* FROM dbo.TblItemJardMemoLine l WITH(HOLDLOCK) " &
            "WHERE l.SessionID IN(" &
            "SELECT x.SessionID FROM dbo.TblItemJardMemoLine x WITH(HOLDLOCK) " &
            "WHERE x.JardSessionLineID=@line) ORDER BY l.JardSessionLineID",
            "@line", jardSessionLineId)
        For Each source As DataRow In rows.Rows
            AppendSnapshotRow(
                text, source, rows.Columns.Cast(Of DataColumn)().Select(
                    Function(c) c.ColumnName))
        Next
    End Sub
End Class
