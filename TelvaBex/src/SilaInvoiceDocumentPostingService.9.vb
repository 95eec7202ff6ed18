' Builds an ordered text record of lifecycle and source document rows, and opens or reads the
' manufacturing revisions of an invoice inside serializable SQL Server transactions.
' BeginManufacturingRevision checks the captured actor and first returns any revision that
' ReadManufacturingRevision already finds. Otherwise it hands creation to
' BeginManufacturingRevisionWithin, passing AuthorizeEditableDocument and TryCommitFatoraChanges
' as delegates. ReadManufacturingRevision takes the invoice posting read lock and then follows the
' parent-to-child chain in TblManufacturingSourceRevision to the newest child. Table reads use
' HOLDLOCK, so the rows they touch stay locked until the transaction ends.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Partial Public NotInheritable Class SilaInvoiceDocumentPostingService

    ''' <summary>
    ''' Returns the rows of those lifecycle tables that exist, followed by the TblFatora and
    ''' TblFatoraHaraka rows whose sheet has DocumentType 7 or 24, all written in a fixed order so
    ''' that the text from one call can be compared with another.
    ''' </summary>
    Private Shared Function CaptureEffectiveCountBoundaryWitness(ByVal con As SqlConnection,
                                                                ByVal tx As SqlTransaction) As String
        Dim witness As New StringBuilder()
        Dim lifecycleTables() As String = {
            "TblItemJardMemo",
            "TblItemJardMemoLine",
            "TblFinancialStatementPeriod",
            "TblFiscalYearDatabaseState"
        }
        For Each tableName As String In lifecycleTables
            ' A table missing from this database is skipped entirely, so not even its name is
            ' appended.
            If Convert.ToInt32(Scalar(con, tx,
                "SELECT CASE WHEN OBJECT_ID(N'dbo.'+@name,N'U') IS NULL THEN 0 ELSE 1 END",
                "@name", tableName)) = 0 Then Continue For
            witness.Append(tableName).AppendLine()
            ' The table name is concatenated into the SQL, but it comes only from the fixed array
            ' above.
            Dim table As DataTable = Query(con, tx, "SELECT * FROM dbo.[" & tableName &
                                           "] WITH(HOLDLOCK)")
            Dim rows As New List(Of String)()
            For Each row As DataRow In table.Rows
                Dim rowText As New StringBuilder()
                AppendEffectiveLifecycleRow(rowText, row)
                rows.Add(rowText.ToString())
            Next
            ' SELECT * without ORDER BY has no defined row order, so each row's text is sorted
            ' ordinally. For example, rows starting with B and a come out B then a, because
            ' ordinal comparison uses code points (66 before 97).
            For Each row As String In rows.OrderBy(Function(value) value, StringComparer.Ordinal)
                witness.Append(row)
            Next
        Next
        Dim sourceHeaderSql As String =
            "SELECT f.* FROM dbo.TblFatora f WITH(HOLDLOCK) " &
            "JOIN dbo.TblSheet s WITH(HOLDLOCK) ON s.SheetID=f.DocumentType " &
            "WHERE s.DocumentType IN(7,24) ORDER BY f.FatoraID,f.DocumentType"
        Dim sourceLineSql As String =
            "SELECT h.* FROM dbo.TblFatoraHaraka h WITH(HOLDLOCK) " &
            "JOIN dbo.TblSheet s WITH(HOLDLOCK) ON s.SheetID=h.DocumentType " &
            "WHERE s.DocumentType IN(7,24) ORDER BY h.IDNumber"
        Dim actualSourceSql As String() = {sourceHeaderSql, sourceLineSql}
        ' Source rows are appended without sorting and rely on each query's ORDER BY: all header
        ' rows come first, then all line rows.
        For Each sql As String In actualSourceSql
            Dim sourceRows As DataTable = Query(con, tx, sql)
            For Each row As DataRow In sourceRows.Rows
                AppendEffectiveLifecycleRow(witness, row)
            Next
        Next
        Return witness.ToString()
    End Function

    Public Shared Function BeginManufacturingRevision(ByVal connectionString As String,
                                                     ByVal invoice As Long,
                                                     ByVal sheet As Long,
                                                     ByVal expectedSnapshot As String,
                                                     ByVal previewToken As String,
                                                     Optional ByVal beforeCommit As Action = Nothing) As SilaManufacturingRevisionResult
        Dim authority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        ' A missing authority or an actor id of zero or less fails before any database work is
        ' done.
        If authority Is Nothing OrElse authority.Actor <= 0 Then
            Throw New UnauthorizedAccessException("تعذر التقاط مستخدم مراجعة التصنيع.")
        End If
        ' A revision that is already recorded is returned as is, so a repeated call does not
        ' create a second one; this read runs in its own transaction.
        Dim existing = ReadManufacturingRevision(connectionString, invoice, sheet)
        If existing IsNot Nothing Then Return existing
        If ProgDr Is Nothing Then Throw New InvalidOperationException("انتظر اكتمال تحميل إعدادات التصنيع الأصلية.")
        ' Creation is refused until ProgDr is loaded, and also while its CostAsSarShra value is
        ' nonzero.
        If Convert.ToDecimal(OBJ.ToDec(ProgDr("CostAsSarShra"), Nothing), CultureInfo.InvariantCulture) <> 0D Then
            Throw New InvalidOperationException("يلزم تأهيل دورة مراجعة آخر سعر شراء الأصلية؛ لم يتغير المصدر.")
        End If
        Dim result As SilaManufacturingRevisionResult = Nothing
        ' committed is set just before Commit and commitSucceeded just after it, so the outer
        ' handler can tell a failure before Commit from one inside Commit or one after it.
        Dim committed As Boolean = False
        Dim commitSucceeded As Boolean = False
        Try
            Using con As New SqlConnection(connectionString)
                con.Open()
                Using tx As SqlTransaction = con.BeginTransaction(IsolationLevel.Serializable)
                    Try
                        result = BeginManufacturingRevisionWithin(con, tx, invoice, sheet, authority.Actor,
                            expectedSnapshot, previewToken,
                            Function(c, transaction, headerTable, rowTable, editable) _
                                AuthorizeEditableDocument(c, transaction, headerTable, rowTable, editable),
                            Function(c, transaction, oldHeader, newHeader, oldRows, newRows, token) _
                                TryCommitFatoraChanges(c, transaction, oldHeader, newHeader,
                                                      oldRows, newRows, token),
                            beforeCommit)
                        ' A revision found inside this transaction is returned without Commit;
                        ' disposing the transaction rolls back any work done so far.
                        If result.KnownPreviously Then Return result
                        committed = True
                        tx.Commit()
                        commitSucceeded = True
                    Catch
                        ' Rollback errors are swallowed, so the exception that is rethrown is the
                        ' original one.
                        Try
                            tx.Rollback()
                        Catch
                        End Try
                        Throw
                    End Try
                End Using
            End Using
        Catch ex As Exception
            ' An exception raised after Commit succeeded, for example during disposal, still
            ' yields the committed result.
            If commitSucceeded OrElse (result IsNot Nothing AndAlso result.KnownPreviously) Then Return result
            If committed AndAlso result IsNot Nothing Then
                ' If Commit itself threw, the database may or may not hold the revision, so the
                ' caller receives the result wrapped together with the cause.
                Throw New SilaManufacturingRevisionUnknownException(result, ex)
            End If
            Throw
        End Try
        Return result
    End Function

    Public Shared Function ReadManufacturingRevision(ByVal connectionString As String,
                                                    ByVal invoice As Long,
                                                    ByVal sheet As Long) As SilaManufacturingRevisionResult
        Dim authority = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        If authority Is Nothing OrElse authority.Actor <= 0 Then
            Throw New UnauthorizedAccessException("تعذر التقاط سياق فتح مراجعة التصنيع.")
        End If
        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx As SqlTransaction = con.BeginTransaction(IsolationLevel.Serializable)
                ' The posting read lock is taken before any revision row is read in this
                ' transaction.
                SilaInventoryAtomicOperations.AcquireInvoicePostingReadLock(con, tx)
                ' Without the revision table no revision can exist, so Nothing is returned and the
                ' transaction is disposed without Commit.
                If Convert.ToInt32(Scalar(con, tx,
                    "SELECT CASE WHEN OBJECT_ID(N'dbo.TblManufacturingSourceRevision',N'U') IS NULL THEN 0 ELSE 1 END")) = 0 Then
                    Return Nothing
                End If
                Dim result As SilaManufacturingRevisionResult =
                    ReadManufacturingRevisionWithin(con, tx, invoice, sheet,
                        Function(c, transaction, headerTable, rowTable, editable) _
                            AuthorizeEditableDocument(c, transaction, headerTable, rowTable, editable))
                tx.Commit()
                Return result
            End Using
        End Using
    End Function

    Private Shared Function ReadManufacturingRevisionWithin(ByVal con As SqlConnection,
                                                           ByVal tx As SqlTransaction,
                                                           ByVal invoice As Long,
                                                           ByVal sheet As Long,
                                                           ByVal authorize As Func(Of SqlConnection, SqlTransaction, DataRow, DataTable, Boolean, Boolean)) As SilaManufacturingRevisionResult
        ' Starting from the requested invoice, each link maps a parent to its child. With links
        ' 100 to 101 and 101 to 102, the loop visits 100, 101 and 102, stops when 102 has no link,
        ' and leaves currentId at 102.
        Dim currentId As Long = invoice
        Dim visited As New HashSet(Of Long)()
        Dim row As DataRow = Nothing
        Dim rootFatora As Long = 0L
        Dim rootSheet As Long = 0L
        Do
            ' An id seen twice means the chain loops back on itself, so the walk stops with an
            ' error instead of running forever.
            If Not visited.Add(currentId) Then
                Throw New DBConcurrencyException("تكررت سلسلة مراجعات التصنيع؛ لم تُنشأ نسخة أخرى.")
            End If
            Dim t As DataTable = Query(con, tx,
                "SELECT * FROM dbo.TblManufacturingSourceRevision WITH(HOLDLOCK) " &
                "WHERE ParentFatoraID=@id AND ParentDocumentType=@sheet",
                "@id", currentId, "@sheet", sheet)
            If t.Rows.Count = 0 Then Exit Do
            ' Each parent may have at most one child in this sheet.
            If t.Rows.Count <> 1 Then Throw New DBConcurrencyException("هوية مراجعة التصنيع غير فريدة.")
            row = t.Rows(0)
            ' The first link fixes the root, and every later link must name the same root and keep
            ' the child in the same sheet.
            If rootFatora = 0L Then
                rootFatora = CLng(row("RootFatoraID"))
                rootSheet = CLng(row("RootDocumentType"))
            End If
            If CLng(row("ChildDocumentType")) <> sheet OrElse CLng(row("RootFatoraID")) <> rootFatora OrElse
               CLng(row("RootDocumentType")) <> rootSheet Then
                Throw New DBConcurrencyException("تغير أصل سلسلة مراجعات التصنيع.")
            End If
            currentId = CLng(row("ChildFatoraID"))
        Loop
        ' No link at all means the invoice has never been revised.
        If row Is Nothing Then Return Nothing
        ReadHeader(con, tx, rootFatora, rootSheet, 14, True, False)
        Dim childHeader As DataRow = ReadHeader(con, tx, currentId, sheet, 14, True, False)
        Dim childRows As DataTable = Query(con, tx,
            "SELECT * FROM dbo.TblFatoraHaraka WITH(HOLDLOCK) WHERE FatoraID=@id AND DocumentType=@sheet ORDER BY IDNumber",
            "@id", currentId, "@sheet", sheet)
        ' The newest child is checked with editable set to False, so only permission to open it is
        ' required.
        If Not authorize(con, tx, childHeader, childRows, False) Then
            Throw New UnauthorizedAccessException("المراجعة محفوظة ولا تتوفر صلاحية فتحها حالياً؛ لم تُنشأ نسخة أخرى.")
        End If
        ' ParentFatoraID is the invoice that was asked for, not the immediate parent, and
        ' RevisionID comes from the last link followed.
        Return New SilaManufacturingRevisionResult With {
            .ParentFatoraID = invoice, .SheetID = sheet, .ChildFatoraID = currentId,
            .RevisionID = CLng(row("RevisionID")), .KnownPreviously = True,
            .DocumentSnapshot = CaptureSnapshot(con, tx, currentId, sheet, 14, False)}
    End Function
End Class
