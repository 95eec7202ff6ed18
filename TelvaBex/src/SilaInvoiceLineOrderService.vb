' Reorders the lines of one invoice inside a serializable transaction and guards the change with
' SHA-256 stamps of the invoice's stored rows. A stamp covers eight locked result sets: header,
' book, lines, journal, journal lines, expenses, commissions and serials. They are loaded through
' ReadSource, through a combined display batch, or from tables a caller already read with
' OpeningStampSourceSql. SaveCore compares the caller's stamp with a fresh one, rewrites the line
' order, rereads the same rows, and requires a financial digest that ignores row versions and the
' line order column to be unchanged before committing. The stamp of the saved state is returned so
' the next save can be checked against it.
Imports System.Data.SqlClient

Friend NotInheritable Class SilaInvoiceLineOrderService
    ''' <summary>
    ''' Number of result sets in an opening stamp source. It matches the eight statements in
    ''' SourceStatements and the eight table names used when they are loaded.
    ''' </summary>
    Friend Shared ReadOnly OpeningStampSourceCount As Integer = 8
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Holds one loaded source: the named tables, plus the single header and book rows and the
    ''' lines table taken from them. Digest walks Tables in insertion order, so the order in which
    ''' tables are added is part of every stamp.
    ''' </summary>
    Private NotInheritable Class Source
        Friend ReadOnly Tables As New DataSet()
        Friend Header As DataRow
        Friend Book As DataRow
        Friend Lines As DataTable
    End Class

    ''' <summary>
    ''' Takes a shared read lock for the rest of the transaction. SilaPostingLocks is tried first;
    ''' only if it reports no lock taken does the code fall back to a shared application lock.
    ''' </summary>
    Friend Shared Sub AcquireReadLock(
        connection As SqlConnection,
        transaction As SqlTransaction)
        If SilaPostingLocks.TryEnterRead(connection, transaction) Then Return
        ' The app lock is owned by the transaction, so it is released at commit or rollback.
        ' sp_getapplock returns a negative code on timeout (20 seconds here) or failure, and THROW
        ' turns that into a SqlException.
        Using lock As New SqlCommand(
            "DECLARE @r int; EXEC @r=sys.sp_getapplock " &
            "@Resource=N'Sila.Invoice.InventoryPosting',@LockMode=N'Shared',@LockOwner=N'Transaction'," &
            "@LockTimeout=20000; IF @r<0 THROW 51000,N'Invoice order source is busy',1;",
            connection, transaction)
            lock.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The lock must be taken before the source rows are read so the stamp reflects a state that
    ''' posting cannot change mid-read.
    ''' </summary>
    Friend Shared Function ReadOpeningStamp(
        connection As SqlConnection,
        transaction As SqlTransaction,
        invoice As Long,
        sheet As Long) As String
        AcquireReadLock(connection, transaction)
        Return ReadOpeningStampWithLockHeld(connection, transaction, invoice, sheet)
    End Function

    Friend Shared Function ReadOpeningStampWithLockHeld(
        connection As SqlConnection,
        transaction As SqlTransaction,
        invoice As Long,
        sheet As Long) As String
        ' The stamp is only meaningful when read under the caller's own transaction, whose
        ' HOLDLOCK reads keep the rows fixed until that transaction ends.
        If transaction Is Nothing OrElse transaction.Connection IsNot connection Then
            Throw New InvalidOperationException(
                "Invoice order stamp requires its display transaction.")
        End If
        Return Digest(ReadSource(connection, transaction, invoice, sheet), False)
    End Function

    ''' <summary>
    ''' Plain text substitution of every occurrence of the default line sort. If the exact phrase is
    ''' absent, the SQL comes back unchanged.
    ''' </summary>
    Friend Shared Function ApplyReadOrder(sql As String, orderSql As String) As String
        Return sql.Replace("ORDER BY b.IDNumber ASC", "ORDER BY " & orderSql)
    End Function

    ''' <summary>
    ''' Marks every table of a display result with the stamp and readiness flag, so whichever table
    ''' the caller keeps still carries them.
    ''' </summary>
    Friend Shared Sub AttachReadOrder(data As DataSet, stamp As String, ready As Boolean)
        For Each table As DataTable In data.Tables
            table.ExtendedProperties("InvoiceLineOrderStamp") = stamp
            table.ExtendedProperties("InvoiceLineOrderReady") = ready
        Next
    End Sub

    ''' <summary>
    ''' Save path without a native snapshot check; passing Nothing as the witness makes SaveCore
    ''' skip the snapshot comparisons.
    ''' </summary>
    Friend Shared Function Save(
        connectionString As String,
        invoice As Long,
        sheet As Long,
        formType As Integer,
        expectedStamp As String,
        selectedIds As IList(Of Long)) As VelratoInvoiceLineOrderResult
        Return SaveCore(
            connectionString, invoice, sheet, formType, expectedStamp, selectedIds, Nothing)
    End Function

    Friend Shared Function SaveWithNativeWitness(
        connectionString As String,
        invoice As Long,
        sheet As Long,
        formType As Integer,
        expectedStamp As String,
        selectedIds As IList(Of Long),
        expectedNativeSnapshot As String) As VelratoInvoiceLineOrderResult
        ' The witness path is limited to form type 14 with a 64-character snapshot. Anything else
        ' is reported as stale before any connection is opened.
        If formType <> 14 _
            OrElse String.IsNullOrWhiteSpace(expectedNativeSnapshot) _
            OrElse expectedNativeSnapshot.Length <> 64 Then
            Return New VelratoInvoiceLineOrderResult With {.ErrorCode = "LINE_ORDER_STALE"}
        End If
        Return SaveCore(
            connectionString, invoice, sheet, formType, expectedStamp, selectedIds, expectedNativeSnapshot)
    End Function

    ''' <summary>
    ''' Returns Saved with a new opening stamp on success, or a result whose ErrorCode names the
    ''' first check that failed. Any early Return inside the transaction block disposes the
    ''' uncommitted transaction, which rolls back every change made so far.
    ''' </summary>
    Private Shared Function SaveCore(
        connectionString As String,
        invoice As Long,
        sheet As Long,
        formType As Integer,
        expectedStamp As String,
        selectedIds As IList(Of Long),
        expectedNativeSnapshot As String) As VelratoInvoiceLineOrderResult
        Dim failure As New VelratoInvoiceLineOrderResult With {.ErrorCode = "LINE_ORDER_INVALID"}
        ' Rejects non-positive keys, a blank stamp and an empty selection before touching the
        ' database.
        If invoice <= 0 OrElse sheet <= 0 OrElse
           String.IsNullOrWhiteSpace(expectedStamp) OrElse
           selectedIds Is Nothing OrElse selectedIds.Count = 0 Then
            Return failure
        End If
        Dim selectedSet As New HashSet(Of Long)
        ' Each selected ID must be positive and appear once. For example, the list 5, 7, 5 fails
        ' on the second 5.
        For Each selectedId In selectedIds
            If selectedId <= 0 OrElse Not selectedSet.Add(selectedId) Then
                Return failure
            End If
        Next
        ' Authority is captured once, before the connection opens, and the same object is asked
        ' twice: before and after the reorder.
        Dim authority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If authority Is Nothing Then
            failure.ErrorCode = "AUTHORITY_NOT_AVAILABLE"
            Return failure
        End If
        ' Set just before Commit so the catch block can tell a failed commit, whose outcome is
        ' unknown, from a failure that rolled back.
        Dim committed As Boolean = False
        Try
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                ' Serializable isolation together with the HOLDLOCK reads keeps the invoice rows
                ' stable from the stale check through verification.
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    SilaInvoiceDocumentPostingService.AssertInvoiceMutationAllowed(
                        connection, transaction, invoice, sheet, True)
                    ' The line order schema must exist; without it the rows have nothing to write
                    ' the order to.
                    If Not VelratoDocumentLineOrder.IsReady(connection, transaction, True) Then
                        failure.ErrorCode = "LINE_ORDER_SCHEMA_REQUIRED"
                        Return failure
                    End If
                    Dim source = ReadSource(connection, transaction, invoice, sheet)
                    If Not authority.AllowsInvoiceLineOrder(
                        connection, transaction, source.Header, source.Book, source.Lines, formType) Then
                        failure.ErrorCode = "PERMISSION_DENIED"
                        Return failure
                    End If
                    ' An ordinal comparison with the stamp the caller loaded detects any change to
                    ' the eight source tables since that load.
                    If Not String.Equals(
                        expectedStamp, Digest(source, False), StringComparison.Ordinal) Then
                        failure.ErrorCode = "LINE_ORDER_STALE"
                        Return failure
                    End If

                    ' Current display order: lines with a positive SilaLineOrder come first by
                    ' that value, then unordered lines (null, missing or non-positive) by
                    ' IDNumber. Example: 10 (order 2), 11 (order 1), 12 (null) gives 11, 10, 12.
                    Dim orderedIds = (From selectRow In source.Lines.Rows.Cast(Of DataRow)()
                                      Order By If(Ordinal(selectRow) <= 0, 1, 0),
                                          Math.Max(Ordinal(selectRow), 0),
                                          CLng(selectRow("IDNumber"))
                                      Select CLng(selectRow("IDNumber"))).ToList()
                    ' Every selected ID must belong to this invoice's lines, otherwise the generic
                    ' invalid result is returned.
                    If Not selectedSet.IsSubsetOf(New HashSet(Of Long)(orderedIds)) Then
                        Return failure
                    End If
                    ' The slots held by selected IDs are refilled in the caller's sequence, while
                    ' unselected lines keep their slots. Continuing the example, selecting 12, 11
                    ' turns 11, 10, 12 into 12, 10, 11.
                    Dim selectedIndex As Integer = 0
                    For index As Integer = 0 To orderedIds.Count - 1
                        If selectedSet.Contains(orderedIds(index)) Then
                            orderedIds(index) = selectedIds(selectedIndex)
                            selectedIndex += 1
                        End If
                    Next
                    ' Guards that each selected ID was placed exactly once.
                    If selectedIndex <> selectedIds.Count Then Return failure

                    Dim nativeBefore As String = Nothing
                    Dim nativeAfter As String = Nothing
                    Dim preservedManufacturingBefore As String = Nothing
                    Dim preservedManufacturingAfter As String = Nothing
                    ' With a witness, the native snapshot taken now must equal the one the caller
                    ' saw, and the manufacturing snapshot is kept for comparison after the write.
                    If expectedNativeSnapshot IsNot Nothing Then
                        nativeBefore = SilaInvoiceDocumentPostingService.CaptureSnapshot(
                            connection, transaction, invoice, sheet,
                            formType, True)
                        If Not String.Equals(nativeBefore, expectedNativeSnapshot,
                                StringComparison.Ordinal) Then
                            failure.ErrorCode = "LINE_ORDER_STALE"
                            Return failure
                        End If
                        preservedManufacturingBefore =
                            SilaManufacturingBatchService.CaptureSnapshot(
                                connection, transaction, invoice, sheet, True)
                    End If
                    ' The financial digest leaves out timestamp and rowversion columns and the
                    ' lines' SilaLineOrder, which the reorder is expected to change, so any other
                    ' difference afterwards means more than the order moved.
                    Dim financialBefore = Digest(source, True)

                    ' For form type 14, when the manufacturing batch schema exists, the reorder
                    ' runs inside a batch writer scope. Otherwise Using receives Nothing and no
                    ' scope is entered.
                    Using batchWriter = If(formType = 14 AndAlso
                            SilaManufacturingBatchService.SchemaAvailable(connection, transaction),
                        SilaManufacturingBatchService.EnterBatchWriter(connection, transaction), Nothing)
                        VelratoDocumentLineOrder.ApplyWithin(
                            connection, transaction, True, sheet, invoice, orderedIds)
                    End Using
                    ' Mutation rules are checked again after the write, against the state the
                    ' write produced.
                    SilaInvoiceDocumentPostingService.AssertInvoiceMutationAllowed(
                        connection, transaction, invoice, sheet, True)

                    ' The reread uses the same locked queries as the first read, so the digests
                    ' compare like with like.
                    Dim current = ReadSource(connection, transaction, invoice, sheet)
                    If Not String.Equals(
                        financialBefore, Digest(current, True), StringComparison.Ordinal) Then
                        failure.ErrorCode = "LINE_ORDER_VERIFY"
                        Return failure
                    End If
                    ' Permission is asked again against the reordered rows, not the rows read
                    ' before the write.
                    If Not authority.AllowsInvoiceLineOrder(
                        connection, transaction, current.Header, current.Book, current.Lines, formType) Then
                        failure.ErrorCode = "PERMISSION_DENIED"
                        Return failure
                    End If
                    If expectedNativeSnapshot IsNot Nothing Then
                        preservedManufacturingAfter =
                            SilaManufacturingBatchService.CaptureSnapshot(
                                connection, transaction, invoice, sheet, True)
                        ' Manufacturing batch data must come through the reorder unchanged; the
                        ' native snapshot after the write is only captured, not compared.
                        If Not String.Equals(preservedManufacturingBefore,
                                preservedManufacturingAfter, StringComparison.Ordinal) Then
                            failure.ErrorCode = "LINE_ORDER_VERIFY"
                            Return failure
                        End If
                        nativeAfter = SilaInvoiceDocumentPostingService.CaptureSnapshot(
                            connection, transaction, invoice, sheet,
                            formType, True)
                    End If
                    ' The stamp of the state about to be committed becomes the caller's next
                    ' expected stamp.
                    Dim openingStamp = Digest(current, False)
                    committed = True
                    transaction.Commit()
                    Return New VelratoInvoiceLineOrderResult With {
                        .Saved = True,
                        .ErrorCode = "",
                        .OpeningStamp = openingStamp,
                        .NativeBeforeSnapshot = nativeBefore,
                        .NativeAfterSnapshot = nativeAfter}
                End Using
            End Using
        Catch ex As Exception
            ' The flag is True only once Commit has been reached, so a throw from Commit asks the
            ' caller to reload instead of assuming a rollback.
            VelratoFailureDiagnostics.Capture(ex, "SilaInvoiceLineOrderService.Save", "", Nothing)
            failure.ErrorCode = If(committed, "COMMIT_OUTCOME_UNKNOWN", "LINE_ORDER_FAILED")
            failure.RequiresReload = committed
            Return failure
        End Try
    End Function

    ''' <summary>
    ''' Reads SilaLineOrder as a 64-bit value, treating a missing column or a null as 0, which the
    ''' sort places among the unordered lines.
    ''' </summary>
    Private Shared Function Ordinal(row As DataRow) As Long
        If Not row.Table.Columns.Contains("SilaLineOrder") OrElse row.IsNull("SilaLineOrder") Then
            Return 0
        End If
        Return Convert.ToInt64(row("SilaLineOrder"), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Runs the caller's prefix, the eight source statements and the display statements as one
    ''' batch in the caller's transaction. It returns the display tables and passes the stamp of the
    ''' source tables back through stamp. The prefix must not return result sets, because the first
    ''' eight tables are taken as the source.
    ''' </summary>
    Friend Shared Function ReadOpeningStampWithDisplay(
        connection As SqlConnection,
        transaction As SqlTransaction,
        invoice As Long,
        sheet As Long,
        prefixSql As String,
        displayStatements As IEnumerable(Of String),
        ByRef stamp As String) As DataSet
        If connection Is Nothing OrElse transaction Is Nothing OrElse transaction.Connection IsNot connection Then
            Throw New ArgumentException("Owned invoice source transaction required")
        End If
        ' The display statements are joined after the source statements, so their result sets
        ' follow the eight source tables in Fill's output.
        Dim displaySql(-1) As String
        displaySql = displayStatements.ToArray()
        Dim result As New DataSet()
        Using command As New SqlCommand(
            prefixSql & String.Join(";" & vbCrLf, SourceStatements()) &
            ";" & vbCrLf & String.Join(";" & Environment.NewLine, displaySql),
            connection, transaction)
            command.CommandTimeout = 60
            command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
            command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(result)
            End Using
        End Using

        ' Fewer than eight tables means the source part of the batch did not return all of its
        ' result sets.
        Dim expectedNames(-1) As String
        expectedNames = New String() {"Header", "Book", "Lines", "Journal",
            "JournalLines", "Expenses", "Commissions", "Serials"}
        If result.Tables.Count < expectedNames.Length Then
            Throw New InvalidOperationException("Incomplete invoice order source")
        End If
        Dim source As New Source()
        ' Both lists are taken before any table is removed, so later removals do not shift these
        ' indexes.
        Dim sourceTables = result.Tables.Cast(Of DataTable)().Take(expectedNames.Length).ToList()
        Dim displayTables = result.Tables.Cast(Of DataTable)().Skip(expectedNames.Length).ToList()
        For index = 0 To expectedNames.Length - 1
            Dim table = sourceTables(index)
            ' A DataTable can belong to only one DataSet, so each table leaves the Fill result
            ' before it is added to the source.
            result.Tables.Remove(table)
            ' A placeholder for an absent optional table carries one marker column and no rows.
            ' Clearing it makes it look the same as the placeholder ReadSource produces.
            If table.Columns.Count = 1 AndAlso table.Columns(0).ColumnName = "SilaOptionalTableMissing" Then
                table.Columns.Clear()
            End If
            table.TableName = expectedNames(index)
            ' The timestamp set is left empty here; the stamp is computed with financialOnly
            ' False, which never consults it.
            table.ExtendedProperties("OrderTimestampColumns") = New HashSet(Of String)(
                StringComparer.OrdinalIgnoreCase)
            source.Tables.Tables.Add(table)
        Next
        If source.Tables.Tables("Header").Rows.Count <> 1 OrElse source.Tables.Tables("Book").Rows.Count <> 1 Then
            Throw New InvalidOperationException("Invoice order source not found")
        End If
        source.Header = source.Tables.Tables("Header").Rows(0)
        source.Book = source.Tables.Tables("Book").Rows(0)
        source.Lines = source.Tables.Tables("Lines")
        stamp = Digest(source, False)

        Dim displayResult As New DataSet()
        For index = 0 To displayTables.Count - 1
            Dim table = displayTables(index)
            result.Tables.Remove(table)
            ' The display tables are renamed Table, Table1, Table2 and so on in their returned
            ' order, starting over from zero after the source tables.
            table.TableName = If(index = 0, "Table",
                "Table" & index.ToString(Globalization.CultureInfo.InvariantCulture))
            displayResult.Tables.Add(table)
        Next
        Return displayResult
    End Function

    ''' <summary>
    ''' The same eight statements as text for a caller building its own batch. Its result tables can
    ''' be stamped with DigestOpeningStampTables.
    ''' </summary>
    Friend Shared Function OpeningStampSourceSql() As String
        Return String.Join(";" & vbCrLf, SourceStatements()) & ";" & vbCrLf
    End Function

    ''' <summary>
    ''' Computes the opening stamp from the first eight tables a caller already read, in statement
    ''' order. Tables after the eighth are ignored.
    ''' </summary>
    Friend Shared Function DigestOpeningStampTables(tables As IList(Of DataTable)) As String
        Dim expectedNames(-1) As String
        expectedNames = New String() {"Header", "Book", "Lines", "Journal",
            "JournalLines", "Expenses", "Commissions", "Serials"}
        If tables Is Nothing OrElse tables.Count < expectedNames.Length Then
            Throw New InvalidOperationException("Incomplete invoice order source")
        End If
        Dim source As New Source()
        For index = 0 To expectedNames.Length - 1
            ' The tables are copied, so renaming them and adding them to the source leaves the
            ' caller's tables and their DataSet as they were.
            Dim table = tables(index).Copy()
            If table.Columns.Count = 1 AndAlso table.Columns(0).ColumnName = "SilaOptionalTableMissing" Then
                table.Columns.Clear()
            End If
            table.TableName = expectedNames(index)
            table.ExtendedProperties("OrderTimestampColumns") = New HashSet(Of String)(
                StringComparer.OrdinalIgnoreCase)
            source.Tables.Tables.Add(table)
        Next
        If source.Tables.Tables("Header").Rows.Count <> 1 OrElse source.Tables.Tables("Book").Rows.Count <> 1 Then
            Throw New InvalidOperationException("Invoice order source not found")
        End If
        source.Header = source.Tables.Tables("Header").Rows(0)
        source.Book = source.Tables.Tables("Book").Rows(0)
        source.Lines = source.Tables.Tables("Lines")
        Return Digest(source, False)
    End Function

    Private Shared Function SourceStatements() As List(Of String)
        Return New List(Of String) From {
            "SELECT * FROM dbo.TblFatora WITH(HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet",
            "SELECT * FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@sheet",
            "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet ORDER BY IDNumber",
            "DECLARE @qaid bigint=0; IF COL_LENGTH(N'dbo.TblFatora',N'QaidID') IS NOT NULL " &
            "EXEC sys.sp_executesql N'SELECT @q=QaidID FROM dbo.TblFatora WITH(HOLDLOCK) " &
            "WHERE FatoraID=@i AND DocumentType=@s',N'@i bigint,@s bigint,@q bigint OUTPUT',@invoice,@sheet,@qaid OUTPUT; " &
            "SELECT * FROM dbo.TblQaidNo WITH(HOLDLOCK) WHERE QaidID=@qaid AND @qaid>0",
            "SELECT * FROM dbo.TblQaid WITH(HOLDLOCK) WHERE QaidID=@qaid AND @qaid>0 ORDER BY IDNumber",
            OptionalReadSql("dbo.TblFatoraExpense",
                "SELECT * FROM dbo.TblFatoraExpense WITH(HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet ORDER BY ExpenseID"),
            OptionalReadSql("dbo.TblFatoraNisba",
                "SELECT * FROM dbo.TblFatoraNisba WITH(HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet ORDER BY IDNumber"),
            OptionalReadSql("dbo.TblSerialNumber",
                "SELECT sn.* FROM dbo.TblSerialNumber sn WITH(HOLDLOCK) " &
                "JOIN dbo.TblFatoraHaraka h WITH(HOLDLOCK) ON h.IDNumber=sn.ItemIDNumber " &
                "WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet ORDER BY sn.SerialID")}
    End Function

    ''' <summary>
    ''' Loads the eight source result sets under HOLDLOCK in the given transaction, recording each
    ''' table's timestamp and rowversion columns for the financial digest. It throws unless exactly
    ''' one header row and one book row are found.
    ''' </summary>
    Private Shared Function ReadSource(connection As SqlConnection, transaction As SqlTransaction,
                                       invoice As Long, sheet As Long) As Source
        If connection Is Nothing OrElse transaction Is Nothing OrElse transaction.Connection IsNot connection Then
            Throw New ArgumentException("Owned invoice source transaction required")
        End If
        ' The QaidID lookup goes through dynamic SQL only when the column exists. Otherwise @qaid
        ' stays 0, and the @qaid>0 filters return empty journal tables.
        Dim sql = New List(Of String) From {
            "SELECT * FROM dbo.TblFatora WITH(HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet",
            "SELECT * FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@sheet",
            "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet ORDER BY IDNumber",
            "DECLARE @qaid bigint=0; IF COL_LENGTH(N'dbo.TblFatora',N'QaidID') IS NOT NULL " &
            "EXEC sys.sp_executesql N'SELECT @q=QaidID FROM dbo.TblFatora WITH(HOLDLOCK) " &
            "WHERE FatoraID=@i AND DocumentType=@s',N'@i bigint,@s bigint,@q bigint OUTPUT',@invoice,@sheet,@qaid OUTPUT; " &
            "SELECT * FROM dbo.TblQaidNo WITH(HOLDLOCK) WHERE QaidID=@qaid AND @qaid>0",
            "SELECT * FROM dbo.TblQaid WITH(HOLDLOCK) WHERE QaidID=@qaid AND @qaid>0 ORDER BY IDNumber"}
        sql.Add(OptionalReadSql("dbo.TblFatoraExpense",
            "SELECT * FROM dbo.TblFatoraExpense WITH(HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet ORDER BY ExpenseID"))
        sql.Add(OptionalReadSql("dbo.TblFatoraNisba",
            "SELECT * FROM dbo.TblFatoraNisba WITH(HOLDLOCK) WHERE FatoraID=@invoice AND DocumentType=@sheet ORDER BY IDNumber"))
        sql.Add(OptionalReadSql("dbo.TblSerialNumber",
            "SELECT sn.* FROM dbo.TblSerialNumber sn WITH(HOLDLOCK) " &
            "JOIN dbo.TblFatoraHaraka h WITH(HOLDLOCK) ON h.IDNumber=sn.ItemIDNumber " &
            "WHERE h.FatoraID=@invoice AND h.DocumentType=@sheet ORDER BY sn.SerialID"))
        Dim source As New Source()
        Using command As New SqlCommand(String.Join(";" & vbCrLf, sql), connection, transaction)
            command.CommandTimeout = 30
            command.Parameters.Add("@invoice", SqlDbType.BigInt).Value = invoice
            command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            ' The eight table names are assigned to the result sets in the order the statements
            ' run.
            Using reader = command.ExecuteReader()
                Dim names = New String() {"Header", "Book", "Lines", "Journal",
                    "JournalLines", "Expenses", "Commissions", "Serials"}
                For Each name In names
                    ' DataTable.Load moves the reader to the next result set and closes it after
                    ' the last one, so a closed reader here means fewer than eight sets came back.
                    If reader.IsClosed Then Throw New InvalidOperationException("Incomplete invoice order source")
                    Dim timestampColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    ' The placeholder check and the timestamp scan read the schema before Load
                    ' consumes the current result set.
                    Dim missingOptional = reader.FieldCount = 1 AndAlso reader.GetName(0) = "SilaOptionalTableMissing"
                    For columnIndex = 0 To reader.FieldCount - 1
                        If reader.GetDataTypeName(columnIndex) = "timestamp" OrElse
                           reader.GetDataTypeName(columnIndex) = "rowversion" Then
                            timestampColumns.Add(reader.GetName(columnIndex))
                        End If
                    Next
                    Dim table As New DataTable(name)
                    table.Load(reader)
                    If missingOptional Then table.Columns.Clear()
                    table.ExtendedProperties("OrderTimestampColumns") = timestampColumns
                    source.Tables.Tables.Add(table)
                Next
            End Using
        End Using
        ' No header row means the invoice does not exist for this sheet. More than one header row,
        ' or anything other than one book row, also stops the read.
        If source.Tables.Tables("Header").Rows.Count <> 1 OrElse source.Tables.Tables("Book").Rows.Count <> 1 Then
            Throw New InvalidOperationException("Invoice order source not found")
        End If
        source.Header = source.Tables.Tables("Header").Rows(0)
        source.Book = source.Tables.Tables("Book").Rows(0)
        source.Lines = source.Tables.Tables("Lines")
        Return source
    End Function

    Private Shared Function OptionalReadSql(table As String, sql As String) As String
        Return "IF OBJECT_ID(N'" & table & "',N'U') IS NULL " &
            "SELECT CAST(NULL AS bit) AS SilaOptionalTableMissing WHERE 1=0 ELSE " &
            "EXEC sys.sp_executesql N'" & sql.Replace("'", "''") &
            "',N'@invoice bigint,@sheet bigint',@invoice,@sheet"
    End Function

    ''' <summary>
    ''' Serialises every table name, column name and value in order, length-prefixing each piece,
    ''' and returns the SHA-256 as 64 uppercase hex characters. Row order and column order both
    ''' affect the result.
    ''' </summary>
    Private Shared Function Digest(source As Source, financialOnly As Boolean) As String
        Dim builder As New System.Text.StringBuilder()
        For Each table As DataTable In source.Tables.Tables
            Append(builder, table.TableName)
            Dim timestampColumns = CType(table.ExtendedProperties("OrderTimestampColumns"), HashSet(Of String))
            For Each row As DataRow In table.Rows
                builder.Append("row;")
                For Each column As DataColumn In table.Columns
                    ' FatoraBusy on the header is skipped in both modes, so changes to it alone
                    ' never make a stamp stale.
                    If table.TableName = "Header" AndAlso column.ColumnName = "FatoraBusy" Then Continue For
                    If financialOnly AndAlso timestampColumns.Contains(column.ColumnName) Then Continue For
                    If financialOnly AndAlso table Is source.Lines AndAlso
                       String.Equals(column.ColumnName, "SilaLineOrder", StringComparison.OrdinalIgnoreCase) Then Continue For
                    Append(builder, column.ColumnName)
                    If row.IsNull(column) Then
                        builder.Append("null;")
                    Else
                        builder.Append("value;")
                        Dim value = row(column)
                        ' Byte arrays such as rowversion values are written as Base64, and dates
                        ' in the round-trip "O" format. Everything else uses invariant culture, so
                        ' the text does not depend on the machine's locale.
                        If TypeOf value Is Byte() Then
                            Append(builder, Convert.ToBase64String(CType(value, Byte())))
                        ElseIf TypeOf value Is Date Then
                            Append(builder, CType(value, Date).ToString("O", Globalization.CultureInfo.InvariantCulture))
                        Else
                            Append(builder, Convert.ToString(value, Globalization.CultureInfo.InvariantCulture))
                        End If
                    End If
                Next
            Next
        Next
        Using hasher = System.Security.Cryptography.SHA256.Create()
            Return BitConverter.ToString(hasher.ComputeHash(System.Text.Encoding.UTF8.GetBytes(builder.ToString()))).Replace("-", "")
        End Using
    End Function

    ''' <summary>
    ''' Writes the length, a colon, the value and a semicolon; "Lines" becomes "5:Lines;". The
    ''' prefix keeps adjacent names and values from running together into the same text.
    ''' </summary>
    Private Shared Sub Append(text As System.Text.StringBuilder, value As String)
        text.Append(value.Length.ToString(Globalization.CultureInfo.InvariantCulture)).Append(":"c).Append(value).Append(";"c)
    End Sub

End Class
