' These are helpers for committing journal entries stored in dbo.TblQaid, and all of them run
' inside a caller's SqlConnection and SqlTransaction. A copy commit lists the copyable TblQaid
' columns, widens a prepared INSERT with extra payload columns, and locks the sheet number tables
' through application locks and UPDLOCK/HOLDLOCK reads. VerifySavedBatchWithin then re-reads the
' header, lines, number rows and copy source in the same transaction and compares them with the
' witness snapshots taken at save time. Most checks return False or an error code instead of
' throwing, so callers can roll back.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Partial Friend NotInheritable Class SilaQaidFirstLineCommitService
    ''' <summary>
    ''' Lists the TblQaid columns a copy may carry over, in table definition order. Identity,
    ''' computed and rowversion (system_type_id 189) columns are left out, along with the fixed set
    ''' of key, document, deletion, branch and line-date columns that the copy sets itself.
    ''' </summary>
    Private Shared Function NativeCopyColumns(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction) As List(Of String)

        Dim columns As New List(Of String)
        Dim sql = "SELECT name FROM sys.columns " &
                  "WHERE object_id=OBJECT_ID(N'dbo.TblQaid') " &
                  "AND is_identity=0 AND is_computed=0 AND system_type_id<>189 " &
                  "AND name COLLATE DATABASE_DEFAULT NOT IN(" &
                  "N'IDNumber',N'QaidID',N'DocumentType',N'DocumentID',N'DocumentWait',N'Del',N'BranchID',N'LineDate')"

        ' Asks sys.all_columns whether this server's sys.columns has generated_always_type and
        ' is_hidden. Those filters are appended only when the column exists, because naming a
        ' missing column would make the main query fail with an invalid column error.
        Using command As New SqlCommand("SELECT name FROM sys.all_columns WHERE object_id=OBJECT_ID(N'sys.columns') " &
                                        "AND name IN(N'generated_always_type',N'is_hidden')", connection, transaction)
            Using reader = command.ExecuteReader
                While reader.Read
                    If reader.GetString(0) = "generated_always_type" Then sql &= " AND generated_always_type=0"
                    If reader.GetString(0) = "is_hidden" Then sql &= " AND is_hidden=0"
                End While
            End Using
        End Using

        ' Ordering by column_id keeps the list in definition order, so callers building INSERT
        ' text get a stable column order.
        Using command As New SqlCommand(sql & " ORDER BY column_id", connection, transaction)
            Using reader = command.ExecuteReader
                While reader.Read
                    columns.Add(reader.GetString(0))
                End While
            End Using
        End Using

        Return columns

    End Function
    ''' <summary>
    ''' Rewrites a prepared INSERT whose text has the form "INSERT INTO TblQaid (cols) OUTPUT
    ''' INSERTED.… VALUES (vals); SELECT IDNumber". Each payload key that names a column already in
    ''' the INSERT has its bound parameter overwritten. Any other key is appended as a new bracketed
    ''' column with a fresh parameter, so the caller's command gains the payload without rebuilding
    ''' its SQL.
    ''' </summary>
    Private Shared Sub ExtendNativeCopyInsert(
        ByVal command As SqlCommand,
        ByVal payload As Dictionary(Of String, Object))

        ' A Nothing payload, or a command without both end markers, is rejected by throwing rather
        ' than returning, so a malformed command can never run half-extended.
        If payload Is Nothing OrElse Not command.CommandText.Contains(") OUTPUT INSERTED.") OrElse
           Not command.CommandText.Contains("); SELECT IDNumber") Then

            Throw New InvalidOperationException("Native copy insert required.")
        End If

        Dim canonicalColumns As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim columnStart = command.CommandText.IndexOf("INSERT INTO TblQaid (", StringComparison.Ordinal)
        Dim valueStart = command.CommandText.IndexOf("VALUES (", StringComparison.Ordinal)

        If columnStart < 0 OrElse valueStart < 0 Then Throw New InvalidOperationException("Native copy insert required.")

        columnStart += "INSERT INTO TblQaid (".Length
        valueStart += "VALUES (".Length

        ' The column block runs from after "INSERT INTO TblQaid (" to the first ") OUTPUT
        ' INSERTED.", and the value block runs from after "VALUES (" to the first "); SELECT
        ' IDNumber".
        Dim columnBlock = command.CommandText.Substring(columnStart,
                                                        command.CommandText.IndexOf(") OUTPUT INSERTED.",
                                                         StringComparison.Ordinal) - columnStart)
        Dim valueBlock = command.CommandText.Substring(valueStart,
                                                      command.CommandText.IndexOf("); SELECT IDNumber",
                                                       StringComparison.Ordinal) - valueStart)
        ' Columns and values are paired by position after splitting on commas. A differing count
        ' throws, because the positional pairing would otherwise bind values to the wrong columns.
        Dim insertedColumns = columnBlock.Split(","c)
        Dim insertedValues = valueBlock.Split(","c)
        If insertedColumns.Length <> insertedValues.Length Then
            Throw New InvalidOperationException("Native copy insert columns differ.")
        End If

        For index = 0 To insertedColumns.Length - 1
            ' Keys are stored without surrounding whitespace or brackets and looked up
            ' case-insensitively, so "[QaidNote]" matches the payload key "qaidnote". A column
            ' that appears twice makes Add throw.
            canonicalColumns.Add(insertedColumns(index).Trim().Trim("["c, "]"c), insertedValues(index).Trim())
        Next

        Dim columns = ""
        Dim values = ""
        Dim extra = 0
        For Each pair In payload
            Dim existing As String = Nothing
            If canonicalColumns.TryGetValue(pair.Key, existing) Then
                ' The stored value text is used as a parameter name, so each matched value must be
                ' a bound parameter. A Nothing payload value is sent as DBNull.
                command.Parameters(existing).Value = If(pair.Value, DBNull.Value)
            Else
                Dim parameter As String
                ' The counter keeps rising across payload keys, and any name already on the
                ' command is skipped. For example, if @__SilaCopy0 exists, the first new column
                ' gets @__SilaCopy1 and the next gets @__SilaCopy2.
                Do
                    parameter = "@__SilaCopy" & extra.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    extra += 1
                Loop While command.Parameters.Contains(parameter)
                ' Doubling "]" keeps a key that contains a bracket inside its quoted identifier.
                columns &= ",[" & pair.Key.Replace("]", "]]") & "]"
                values &= "," & parameter
                command.Parameters.AddWithValue(parameter, If(pair.Value, DBNull.Value))
            End If
        Next

        ' New columns are spliced in just before each closing parenthesis. For example, "(A,B)
        ' OUTPUT INSERTED.… VALUES (@a,@b); SELECT IDNumber" with a new key C becomes "(A,B,[C]) …
        ' VALUES (@a,@b,@__SilaCopy0)". When every key already existed, both suffixes are empty
        ' and the text is unchanged.
        command.CommandText = command.CommandText.Replace(") OUTPUT INSERTED.",
                                                         columns & ") OUTPUT INSERTED.") _
                                                    .Replace("); SELECT IDNumber",
                                                             values & "); SELECT IDNumber")

    End Sub
    ''' <summary>
    ''' True only when every payload key is a column of the row's table and its value is
    ''' structurally equal, so byte arrays compare by content. An empty payload matches any row, and
    ''' a Nothing payload or row never matches.
    ''' </summary>
    Private Shared Function CopyPayloadMatches(
        ByVal payload As Dictionary(Of String, Object),
        ByVal row As DataRow) As Boolean

        If payload Is Nothing OrElse row Is Nothing Then Return False
        For Each pair In payload
            If Not row.Table.Columns.Contains(pair.Key) OrElse
               Not StructuralComparisons.StructuralEqualityComparer.Equals(pair.Value, row(pair.Key)) Then

                Return False
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Re-reads the source header and lines under the current transaction and compares them with
    ''' the earlier snapshots. AndAlso skips reading the lines once the header already differs.
    ''' </summary>
    Private Shared Function CopySourceUnchanged(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction,
        ByVal qaid As Long,
        ByVal header As DataTable,
        ByVal rows As DataTable) As Boolean

        Return SameNativeCopyTable(header, SilaQaidDocumentCommandService.ReadManualHeader(connection,
                                                                                           transaction, qaid)) AndAlso
               SameNativeCopyTable(rows, ReadBatchRows(connection, transaction, qaid))

    End Function
    ''' <summary>
    ''' Compares two tables row by row in position and matches columns by name, so column order may
    ''' differ but the row and column counts must agree. Two empty tables with the same column count
    ''' compare equal, and Nothing on either side is unequal.
    ''' </summary>
    Private Shared Function SameNativeCopyTable(
        ByVal before As DataTable,
        ByVal after As DataTable) As Boolean

        If before Is Nothing OrElse after Is Nothing OrElse before.Rows.Count <> after.Rows.Count OrElse
           before.Columns.Count <> after.Columns.Count Then

            Return False
        End If

        For index = 0 To before.Rows.Count - 1
            For Each column As DataColumn In before.Columns
                If Not after.Columns.Contains(column.ColumnName) OrElse
                   Not StructuralComparisons.StructuralEqualityComparer.Equals(before.Rows(index)(column),
                                                                              after.Rows(index)(column.ColumnName)) Then
                    Return False
                End If
            Next
        Next
        Return True
    End Function
    ''' <summary>
    ''' Serialises number allocation for the source and target sheets. It takes exclusive,
    ''' transaction-owned application locks and then range-locks each number table's QaidMalyID
    ''' values. Both lock sets are taken in a fixed sorted order, so two copies that lock the same
    ''' pair in opposite roles queue instead of deadlocking.
    ''' </summary>
    Private Shared Function LockCopyNativeSequences(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction,
        ByVal sourceSheet As Long,
        ByVal sourceTable As String,
        ByVal targetSheet As Long,
        ByVal targetTable As String) As Boolean

        ' The sorted set removes the duplicate when source and target use the same sheet and
        ' table, so that lock is requested once.
        Dim resources As New SortedSet(Of String)(StringComparer.Ordinal)
        resources.Add("Sila:QaidSequence:" & sourceSheet.ToString(System.Globalization.CultureInfo.InvariantCulture) & ":" & sourceTable)
        resources.Add("Sila:QaidSequence:" & targetSheet.ToString(System.Globalization.CultureInfo.InvariantCulture) & ":" & targetTable)

        For Each resource In resources
            Using command As New SqlCommand(
                "DECLARE @lock int; " &
                "EXEC @lock=sys.sp_getapplock @Resource=@resource,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=15000; " &
                "SELECT @lock;", connection, transaction)
                command.Parameters.Add("@resource", SqlDbType.NVarChar, 255).Value = resource
                ' sp_getapplock returns a negative code after the 15000 ms timeout or on failure.
                ' Locks already granted stay held until the transaction ends, because their owner
                ' is the transaction.
                If Convert.ToInt32(command.ExecuteScalar) < 0 Then Return False
            End Using
        Next

        ' Each name is resolved to a dbo table through QUOTENAME and replaced by its catalog
        ' spelling. The sorted dictionary keyed by object_id drops a repeated table and fixes the
        ' locking order, and a missing table returns False.
        Dim tableIds As New SortedDictionary(Of Integer, String)
        For Each tableName In {sourceTable, targetTable}
            Using command As New SqlCommand(
                "SELECT object_id,name FROM sys.tables WHERE schema_id=SCHEMA_ID(N'dbo') " &
                "AND object_id=OBJECT_ID(N'dbo.'+QUOTENAME(@table))", connection, transaction)
                command.Parameters.Add("@table", SqlDbType.NVarChar, 128).Value = tableName
                Using reader = command.ExecuteReader
                    If Not reader.Read Then Return False
                    Dim objectId = reader.GetInt32(0)
                    Dim canonical = reader.GetString(1)
                    ' The canonical name is later concatenated into SQL, so it must be a plain
                    ' identifier of letters, digits and underscores.
                    If objectId <= 0 OrElse Not Regex.IsMatch(canonical, "^[A-Za-z_][A-Za-z0-9_]*$") Then
                        Return False
                    End If
                    tableIds(objectId) = canonical
                End Using
            End Using
        Next

        For Each canonicalTable In tableIds.Values
            ' The MAX result is discarded. The query runs only so that UPDLOCK with HOLDLOCK keeps
            ' key-range locks on the table until the transaction ends, which blocks concurrent
            ' inserts of new QaidMalyID values.
            Using command As New SqlCommand(
                "SELECT ISNULL(MAX(QaidMalyID),0) FROM dbo.[" & canonicalTable & "] WITH(UPDLOCK,HOLDLOCK)",
                connection, transaction)
                command.ExecuteScalar()
            End Using
        Next

        Return True

    End Function
    ''' <summary>
    ''' Reads the sheet's stored number-table name under a shared hold lock and trims it. A missing
    ''' row or NULL becomes an empty string before ResolveTrustedNumberTable sees it.
    ''' </summary>
    Private Shared Function ReadNativeNumberTable(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction,
        ByVal sheet As Long) As String

        Dim stored As String

        Using command As New SqlCommand(
            "SELECT TblNoName FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@sheet", connection, transaction)
            command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            stored = Convert.ToString(command.ExecuteScalar).Trim
        End Using

        Return ResolveTrustedNumberTable(connection, transaction, sheet, stored)

    End Function
    ''' <summary>
    ''' Reads the number-table row(s) for one document with update and hold locks, so the row stays
    ''' fixed until commit. The table name is checked as a plain identifier because it is
    ''' concatenated into the SQL, and a non-positive document throws.
    ''' </summary>
    Private Shared Function ReadNativeNumberRow(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction,
        ByVal tableName As String,
        ByVal document As Long) As DataTable

        If Not Regex.IsMatch(If(tableName, ""), "^[A-Za-z_][A-Za-z0-9_]*$") OrElse document <= 0 Then
            Throw New InvalidOperationException("Native number table required.")
        End If

        Dim result As New DataTable

        Using command As New SqlCommand(
            "SELECT * FROM dbo.[" & tableName & "] WITH(UPDLOCK,HOLDLOCK) WHERE QaidMalyID=@document",
            connection, transaction)
            command.Parameters.Add("@document", SqlDbType.BigInt).Value = document
            Using reader = command.ExecuteReader
                result.Load(reader)
            End Using
        End Using

        Return result

    End Function
    Private Shared Function ReadBatchRows(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction,
        ByVal qaid As Long,
        Optional ByVal line As Long = 0) As DataTable

        Dim result As New DataTable

        Using command As New SqlCommand(
            "SELECT * FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@qaid" & If(line > 0, " AND IDNumber=@line", "") &
            " ORDER BY IDNumber", connection, transaction)
            command.Parameters.Add("@qaid", SqlDbType.BigInt).Value = qaid
            command.Parameters.Add("@line", SqlDbType.BigInt).Value = line
            Using reader = command.ExecuteReader
                result.Load(reader)
            End Using
        End Using

        Return result

    End Function
    ''' <summary>
    ''' Re-checks inside the saving transaction that everything a batch commit wrote still matches
    ''' its witnesses. The stages are the receipt copy, the copy source and its authority, the
    ''' number-table row, the header, and each line keyed by IDNumber, followed by the branch
    ''' witness. The witnesses must have been taken on this same connection and transaction.
    ''' </summary>
    Friend Shared Function VerifySavedBatchWithin(
        ByVal saved As SilaQaidBatchCommitResult,
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction) As Boolean

        If saved Is Nothing OrElse Not saved.Succeeded OrElse saved.QaidID <= 0 OrElse
           saved.RowsWitness Is Nothing OrElse saved.BranchLineWitness Is Nothing OrElse
           saved.HeaderBranchWitness Is Nothing OrElse saved.HeaderWitness Is Nothing OrElse
           transaction Is Nothing OrElse transaction.Connection IsNot connection OrElse
           saved.WitnessConnection IsNot connection OrElse saved.WitnessTransaction IsNot transaction Then

            Return False
        End If
        If saved.ReceiptCopyQaid <> 0 AndAlso Not VerifyReceiptCopyWithin(saved, connection, transaction) Then
            Return False
        End If
        ' Any copy-source field marks a copy commit, and then every copy field must be present.
        ' The target branch, the right to create on the sheet and the stored Create authority must
        ' still hold.
        If saved.CopySourceRecord IsNot Nothing OrElse saved.CopySourceHeader IsNot Nothing OrElse
           saved.CopySourceRows IsNot Nothing OrElse saved.CopySourceAuthorize IsNot Nothing Then

            If String.IsNullOrWhiteSpace(saved.CopySourceNumberTable) OrElse saved.CopySourceNumberRow Is Nothing OrElse
               saved.CopySourceRecord Is Nothing OrElse saved.CopySourceHeader Is Nothing OrElse
               saved.CopySourceRows Is Nothing OrElse saved.CopySourceAuthorize Is Nothing OrElse
               saved.CopyCreateAuthorize Is Nothing OrElse saved.CopyStoredAuthorize Is Nothing OrElse
               saved.CopyLineAuthorize Is Nothing OrElse saved.CopySheet <= 0 OrElse saved.CopyActor < 0 OrElse
               Not NewBranchExists(connection, transaction, saved.CopyTargetBranch) OrElse
               CheckNewManual(connection, transaction, saved.CopySheet, saved.CopyActor,
                             saved.CopyCreateAuthorize) <> "" OrElse
               Not CreatedAuthorityAllows(connection, transaction, saved.QaidID, saved.CopySheet,
                                         saved.CopyStoredAuthorize) Then

                Return False
            End If
            ' Each saved line is rebuilt as a write model and re-authorised individually.
            For Each lineRow As DataRow In saved.RowsWitness.Rows
                If Not saved.CopyLineAuthorize(connection, transaction, SilaQaidLineSqlWriter.FromLoadedRow(lineRow)) Then
                    Return False
                End If
            Next
            ' The source entry must still have the same identity, be undeleted and viewable, and
            ' have an unchanged header, lines, number-table name and number row.
            Dim sourceContext = saved.CopySourceRecord
            Dim sourceCurrent = SilaQaidDocumentCommandService.ReadManual(connection, transaction, sourceContext.QaidID,
                                                                         sourceContext.SheetID)
            If sourceCurrent Is Nothing OrElse Not sourceContext.SameIdentity(sourceCurrent) OrElse
               sourceCurrent.DeletedState <> 0 OrElse Not saved.CopySourceAuthorize(connection, transaction,
                                                                                   sourceCurrent, "View") OrElse
               Not CopySourceUnchanged(connection, transaction, sourceContext.QaidID, saved.CopySourceHeader,
                                      saved.CopySourceRows) OrElse
               ReadNativeNumberTable(connection, transaction, sourceContext.SheetID) <> saved.CopySourceNumberTable OrElse
               Not SameNativeCopyTable(saved.CopySourceNumberRow,
                                      ReadNativeNumberRow(connection, transaction, saved.CopySourceNumberTable,
                                                         sourceContext.DocumentID)) Then

                Return False
            End If
        End If
        ' The number-table name and row witness must be present together. The header's
        ' DocumentType is passed as the sheet id whose number table is looked up, and the row is
        ' re-read by the saved QaidMalyID.
        If Not String.IsNullOrWhiteSpace(saved.NumberTableName) OrElse saved.NumberRowWitness IsNot Nothing Then
            If String.IsNullOrWhiteSpace(saved.NumberTableName) OrElse saved.NumberRowWitness Is Nothing OrElse
               saved.HeaderWitness.Rows.Count <> 1 Then
                Return False
            End If
            Dim documentType = Convert.ToInt64(saved.HeaderWitness.Rows(0)("DocumentType"))
            If ReadNativeNumberTable(connection, transaction, documentType) <> saved.NumberTableName OrElse
               Not SameNativeCopyTable(saved.NumberRowWitness,
                                      ReadNativeNumberRow(connection, transaction, saved.NumberTableName,
                                                         saved.QaidMalyID)) Then
                Return False
            End If
        End If

        Dim actualHeader = SilaQaidDocumentCommandService.ReadManualHeader(connection, transaction, saved.QaidID)
        ' Exactly one header row must exist on both sides, and every witness column must still
        ' hold a structurally equal value.
        If actualHeader.Rows.Count <> 1 OrElse saved.HeaderWitness.Rows.Count <> 1 OrElse
           actualHeader.Columns.Count <> saved.HeaderWitness.Columns.Count Then

            Return False
        End If
        For Each witnessColumn As DataColumn In saved.HeaderWitness.Columns
            If Not actualHeader.Columns.Contains(witnessColumn.ColumnName) OrElse
               Not StructuralComparisons.StructuralEqualityComparer.Equals(saved.HeaderWitness.Rows(0)(witnessColumn),
                                                                          actualHeader.Rows(0)(witnessColumn.ColumnName)) Then
                Return False
            End If
        Next

        Dim actualRows = ReadBatchRows(connection, transaction, saved.QaidID)
        If actualRows.Rows.Count <> saved.RowsWitness.Rows.Count OrElse
           actualRows.Columns.Count <> saved.RowsWitness.Columns.Count Then
            Return False
        End If
        ' Current lines are indexed by IDNumber. A non-positive or repeated IDNumber rejects the
        ' batch.
        Dim sourceLines As New Dictionary(Of Long, DataRow)
        For Each actualRow As DataRow In actualRows.Rows
            Dim lineNo = Convert.ToInt64(actualRow("IDNumber"))
            If lineNo <= 0 OrElse sourceLines.ContainsKey(lineNo) Then Return False
            sourceLines.Add(lineNo, actualRow)
        Next

        ' Witness lines are matched by IDNumber rather than position. Because the counts are equal
        ' and every witness id is distinct and found, both sides hold exactly the same set of
        ' lines.
        Dim witnessLines As New HashSet(Of Long)
        For Each witnessRow As DataRow In saved.RowsWitness.Rows
            Dim lineNo = Convert.ToInt64(witnessRow("IDNumber"))
            Dim actualRow As DataRow = Nothing
            If Not witnessLines.Add(lineNo) OrElse Not sourceLines.TryGetValue(lineNo, actualRow) Then
                Return False
            End If
            For Each witnessColumn As DataColumn In saved.RowsWitness.Columns
                If Not actualRows.Columns.Contains(witnessColumn.ColumnName) OrElse
                   Not StructuralComparisons.StructuralEqualityComparer.Equals(witnessRow(witnessColumn),
                                                                              actualRow(witnessColumn.ColumnName)) Then
                    Return False
                End If
            Next
        Next

        Return SilaQaidLineSqlWriter.VerifyBranchWitness(connection, transaction,
                                                        saved.BranchLineWitness,
                                                        saved.BranchLineWitness.IDNumber,
                                                        saved.HeaderBranchWitness)
    End Function
    ''' <summary>
    ''' Returns an empty string when the sheet may receive a new manual entry from this owner,
    ''' otherwise an error code. The sheet must exist, must not be flagged deleted and must have
    ''' DocumentType 11. Any other case returns NOT_MANUAL_JOURNAL, and the delegate's refusal
    ''' returns PERMISSION_DENIED.
    ''' </summary>
    Friend Shared Function CheckNewManual(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction,
        ByVal sheet As Long,
        ByVal owner As Long,
        ByVal authorize As Func(Of SqlConnection, SqlTransaction, Long, Long, Boolean)) As String

        If sheet <= 0 OrElse owner < 0 OrElse authorize Is Nothing Then Return "AUTHORITY_NOT_AVAILABLE"

        Using command As New SqlCommand(
            "SELECT DocumentType FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@sheet AND ISNULL(Del,0)<>1",
            connection, transaction)

            command.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            Dim sheetType = command.ExecuteScalar
            If sheetType Is Nothing OrElse sheetType Is DBNull.Value OrElse Convert.ToInt64(sheetType) <> 11 Then
                Return "NOT_MANUAL_JOURNAL"
            End If
        End Using

        Return If(authorize(connection, transaction, sheet, owner), "", "PERMISSION_DENIED")

    End Function
    ''' <summary>
    ''' Copies the request field by field, and the line through CloneForSqlWrite. Later changes the
    ''' caller makes to the request's own fields or to its line, after this snapshot, do not alter
    ''' the values being written and verified.
    ''' </summary>
    Private Shared Function SnapshotRequest(
        ByVal source As SilaQaidFirstLineCommitRequest) As SilaQaidFirstLineCommitRequest

        Return New SilaQaidFirstLineCommitRequest With {
            .NumberTableName = source.NumberTableName,
            .ReservedDocumentID = source.ReservedDocumentID,
            .BranchID = source.BranchID,
            .DocumentType = source.DocumentType,
            .DocumentDate = source.DocumentDate,
            .QaidNote = source.QaidNote,
            .DocumentNo = source.DocumentNo,
            .SaveUser = source.SaveUser,
            .SaveDate = source.SaveDate,
            .SaveTime = source.SaveTime,
            .ShiftID = source.ShiftID,
            .IsQaidFirst = source.IsQaidFirst,
            .IsQaidLast = source.IsQaidLast,
            .ReminderDate = source.ReminderDate,
            .ReminderNote = source.ReminderNote,
            .ReminderTime = source.ReminderTime,
            .RolloverID = source.RolloverID,
            .DocumentClassification = source.DocumentClassification,
            .ValidationContext = source.ValidationContext,
            .Line = source.Line.CloneForSqlWrite()
        }

    End Function
    ''' <summary>
    ''' Confirms that the header just created is the one this request describes. It must have the
    ''' reserved document id, be owned by the saving user, be waiting, and be neither deleted nor
    ''' reviewed, and its stored values must equal the normalised request values.
    ''' </summary>
    Private Shared Function CreatedHeaderMatches(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction,
        ByVal qaid As Long,
        ByVal document As Long,
        ByVal number As String,
        ByVal request As SilaQaidFirstLineCommitRequest) As Boolean

        Dim current = SilaQaidDocumentCommandService.ReadManual(connection, transaction, qaid, request.DocumentType)
        If current Is Nothing OrElse current.DocumentID <> document OrElse
           current.OwnerUserNo <> request.SaveUser OrElse current.DocumentWait <> 1 OrElse
           current.DeletedState <> 0 OrElse current.ReviewedState <> 0 Then

            Return False
        End If
        Dim header = SilaQaidDocumentCommandService.ReadManualHeader(connection, transaction, qaid)
        If header.Rows.Count <> 1 Then Return False
        Dim row = header.Rows(0)
        Dim branch As Long

        ' Expected values are normalised as stored: the note is trimmed, dates lose their time
        ' part, and a missing reminder date becomes DBNull. Object.Equals is type-sensitive, so
        ' each request field's type must match the column's CLR type; a boxed Long 5 does not
        ' equal an Integer 5.
        Dim expected As New Dictionary(Of String, Object) From {
            {"QaidNote", (If(request.QaidNote, "")).Trim},
            {"DocumentNo", number},
            {"DocumentDate", request.DocumentDate.Date},
            {"SaveUser", request.SaveUser},
            {"SaveDate", request.SaveDate.Date},
            {"SaveTime", request.SaveTime},
            {"IsQaidFirst", request.IsQaidFirst},
            {"IsQaidLast", request.IsQaidLast},
            {"ShiftID", request.ShiftID},
            {"ReminderDate", If(request.ReminderDate.HasValue,
                                CObj(request.ReminderDate.Value.Date), DBNull.Value)},
            {"ReminderNote", If(request.ReminderNote, "")},
            {"RolloverID", request.RolloverID}
        }
        ' ReminderTime is compared only when the header has that column.
        If header.Columns.Contains("ReminderTime") Then
            expected.Add("ReminderTime",
                         If(request.ReminderTime.HasValue,
                            CObj(request.ReminderTime.Value), DBNull.Value))
        End If

        ' With a BranchID column, the stored value must parse and equal the request. Without one,
        ' only a request BranchID of zero or less is accepted.
        If header.Columns.Contains("BranchID") Then
            If SilaJournalHeaderEdit.TryBranchValue(row("BranchID"), branch) AndAlso branch = request.BranchID Then
            Else
                Return False
            End If
        ElseIf request.BranchID > 0 Then
            Return False
        End If

        For Each pair In expected
            If Not header.Columns.Contains(pair.Key) OrElse
               Not Object.Equals(row(pair.Key), pair.Value) Then
                Return False
            End If
        Next
        Return True

    End Function
    ''' <summary>
    ''' Zero means "no branch" and passes, and a negative id fails. A positive id passes only if
    ''' exactly one row exists that is not deleted and not hidden, read under a hold lock so it
    ''' cannot change before commit.
    ''' </summary>
    Private Shared Function NewBranchExists(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction,
        ByVal branch As Long) As Boolean

        If branch = 0 Then Return True
        If branch < 0 Then Return False

        Using command As New SqlCommand(
            "SELECT COUNT_BIG(*) FROM dbo.TblBranch WITH(HOLDLOCK) WHERE BranchID=@branch " &
            "AND Del=0 AND ISNULL(HideBranch,0)=0", connection, transaction)
            command.Parameters.Add("@branch", SqlDbType.BigInt).Value = branch
            Return Convert.ToInt64(command.ExecuteScalar) = 1
        End Using

    End Function
    ''' <summary>
    ''' A Nothing delegate imposes no extra check. Otherwise the created entry is re-read and must
    ''' exist and be allowed for "Create".
    ''' </summary>
    Private Shared Function CreatedAuthorityAllows(
        ByVal connection As SqlConnection,
        ByVal transaction As SqlTransaction,
        ByVal qaid As Long,
        ByVal sheet As Long,
        ByVal authorize As Func(Of SqlConnection, SqlTransaction, VelratoJournalCommandRecordContext, String, Boolean)) As Boolean

        If authorize Is Nothing Then Return True
        Dim current = SilaQaidDocumentCommandService.ReadManual(connection, transaction, qaid, sheet)
        Return current IsNot Nothing AndAlso authorize(connection, transaction, current, "Create")

    End Function
End Class
