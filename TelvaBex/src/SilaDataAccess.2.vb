' Writes user-history audit rows to TblUserHitory, one at a time or in chunked multi-row batches,
' builds the item-ratio query text, and updates a single record through a data adapter whose
' generated UPDATE command is cached. Both history paths check at run time whether the VerNumber
' column exists and send the version-aware INSERT through sp_executesql, so the same code runs
' against databases with or without that column. AddUserHistoryRows slices its input and hands
' each slice to AppendUserHistoryInserts, which appends per-row SQL and matching suffixed
' parameters to one command. UpdateRowByQueryCached reads, fills and evicts the command cache
' through three helpers that share one lock and exchange only clones. Failures caught inside the
' Try blocks come back as the exception message, and an empty string means success.
Imports System.Data.SqlClient
Imports ZaldaTor.Core
Imports System.Globalization
Imports System.Text

Partial Public Class SilaDataAccess
    Inherits PrivaFen.MainLibalary.EvnolorLibalary

    ' Caches generated UPDATE commands for the exceptional opaque-query legacy path.

    Public Function AddUserHistoryRow(documentType As Long, documentId As Long, movementType As String, eventDate As Date, eventTime As TimeSpan, dayName As String, movementDescription As String, userNumber As Long, computerName As String, versionNumber As String) As String
        Dim connectionString As String = SQLconn.ConnectionString
        Try
            Using connection As New SqlConnection(connectionString)
                ' The version-aware INSERT names VerNumber, so it goes through sp_executesql;
                ' written inline, the whole batch would fail to compile on a database lacking that
                ' column, even when the IF picks the other branch. The outer parameters are
                ' forwarded to sp_executesql by position.
                Using command As New SqlCommand("IF COL_LENGTH(N'dbo.TblUserHitory',N'VerNumber') IS NULL INSERT INTO [dbo].[TblUserHitory] ([DocumentType],[DocumentID],[HarakaType],[EventDate],[EventTime],[DayName],[HarakaWasf],[UserNo],[ComputerName]) VALUES (@DocumentType,@DocumentID,@HarakaType,@EventDate,@EventTime,@DayName,@HarakaWasf,@UserNo,@ComputerName); ELSE EXEC sys.sp_executesql N'INSERT INTO [dbo].[TblUserHitory] ([DocumentType],[DocumentID],[HarakaType],[EventDate],[EventTime],[DayName],[HarakaWasf],[UserNo],[ComputerName],[VerNumber]) VALUES (@DocumentType,@DocumentID,@HarakaType,@EventDate,@EventTime,@DayName,@HarakaWasf,@UserNo,@ComputerName,@VerNumber)', N'@DocumentType bigint,@DocumentID bigint,@HarakaType nvarchar(max),@EventDate date,@EventTime time(7),@DayName nvarchar(max),@HarakaWasf nvarchar(max),@UserNo bigint,@ComputerName nvarchar(max),@VerNumber nvarchar(max)', @DocumentType,@DocumentID,@HarakaType,@EventDate,@EventTime,@DayName,@HarakaWasf,@UserNo,@ComputerName,@VerNumber;", connection)
                    command.Parameters.Add("@DocumentType", SqlDbType.BigInt).Value = documentType
                    command.Parameters.Add("@DocumentID", SqlDbType.BigInt).Value = documentId
                    ' Null strings are stored as empty strings, so these nvarchar columns never
                    ' receive NULL from this method.
                    command.Parameters.Add("@HarakaType", SqlDbType.NVarChar, -1).Value = If(movementType, "")
                    ' Date drops any time part; the time of day travels separately in eventTime.
                    command.Parameters.Add("@EventDate", SqlDbType.Date).Value = eventDate.Date
                    command.Parameters.Add("@EventTime", SqlDbType.Time).Value = eventTime
                    command.Parameters.Add("@DayName", SqlDbType.NVarChar, -1).Value = If(dayName, "")
                    command.Parameters.Add("@HarakaWasf", SqlDbType.NVarChar, -1).Value = If(movementDescription, "")
                    command.Parameters.Add("@UserNo", SqlDbType.BigInt).Value = userNumber
                    command.Parameters.Add("@ComputerName", SqlDbType.NVarChar, -1).Value = If(computerName, "")
                    command.Parameters.Add("@VerNumber", SqlDbType.NVarChar, -1).Value = If(versionNumber, "")
                    connection.Open()
                    command.ExecuteNonQuery()
                    Return ""
                End Using
            End Using
        Catch ex As Exception
            ' Any failure, including opening the connection, is returned as message text instead
            ' of being thrown.
            Return ex.Message
        End Try
    End Function

    Public Function AddUserHistoryRows(rows As IEnumerable(Of VelratoUserHistoryBatchEntry)) As String
        ' A null sequence throws before the Try, so it reaches the caller as an exception rather
        ' than a returned message.
        If rows Is Nothing Then
            Throw New ArgumentNullException("rows")
        End If
        ' Null entries are skipped and the sequence is enumerated once, so Count and GetRange work
        ' on a stable list; an empty result returns success without opening a connection.
        Dim captured As List(Of VelratoUserHistoryBatchEntry) = rows.Where(Function(row) row IsNot Nothing).ToList()
        If captured.Count = 0 Then
            Return ""
        End If
        Dim connectionString As String = SQLconn.ConnectionString
        Try
            Using connection As New SqlConnection(connectionString)
                ' Rows are sent in chunks so each request stays under the server's parameter limit.
                Const rowsPerChunk As Integer = 200
                Dim errors As New List(Of String)()
                connection.Open()
                ' Each row binds 10 parameters, so 200 rows give 2000, below SQL Server's
                ' 2100-parameter limit per request. With 450 rows, start takes 0, 200 and 400, and
                ' the chunks hold 200, 200 and 50 rows.
                For start As Integer = 0 To captured.Count - 1 Step rowsPerChunk
                    ' A fresh command per chunk is needed because AppendUserHistoryInserts numbers
                    ' parameters from 0 on every call and declares its batch variables at the
                    ' start.
                    Using command As New SqlCommand()
                        command.Connection = connection
                        Dim sql As New StringBuilder()
                        AppendUserHistoryInserts(command, sql, captured.GetRange(start, Math.Min(rowsPerChunk, captured.Count - start)))
                        ' The batch ends by returning the accumulated per-row error text as its
                        ' single scalar value.
                        sql.Append(" SELECT @SilaHistoryErrors;")
                        command.CommandText = sql.ToString()
                        ' Convert.ToString turns a null or DBNull scalar into an empty string, so
                        ' an error-free chunk adds nothing to the list.
                        Dim message As String = Convert.ToString(command.ExecuteScalar(), CultureInfo.CurrentCulture)
                        If message.Length > 0 Then
                            errors.Add(message)
                        End If
                    End Using
                Next
                ' Per-row errors from all chunks are joined with CRLF. There is no transaction, so
                ' chunks that ran before an exception stay written even though only the exception
                ' message is returned.
                Return String.Join(vbCrLf, errors)
            End Using
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Appends the captured history rows to an existing SQL command. The statement remains
    ''' compatible with legacy databases by checking the optional VerNumber column first.
    ''' </summary>
    Friend Shared Sub AppendUserHistoryInserts(command As SqlCommand, sql As StringBuilder, captured As IList(Of VelratoUserHistoryBatchEntry))
        ' The column check runs once per batch, and @SilaHistoryErrors starts empty so each row's
        ' CATCH can append to it; because these are DECLAREs, the method must be called once per
        ' batch and before any other use of those names.
        sql.Append("SET NOCOUNT ON; DECLARE @SilaHasVersion bit=CASE WHEN COL_LENGTH(N'dbo.TblUserHitory',N'VerNumber') IS NULL THEN 0 ELSE 1 END; DECLARE @SilaHistoryErrors nvarchar(max)=N'';")
        For i As Integer = 0 To captured.Count - 1
            ' The index suffix keeps names unique within the command: row 3 binds @DocumentType3,
            ' @DocumentID3 and so on. Invariant culture keeps the digits plain.
            Dim p As String = i.ToString(CultureInfo.InvariantCulture)

            ' Each row gets an isolated TRY/CATCH block so one bad audit entry does
            ' not prevent the remaining valid entries from being written.
            sql.Append(" BEGIN TRY IF @SilaHasVersion=0 INSERT INTO [dbo].[TblUserHitory] ([DocumentType],[DocumentID],[HarakaType],[EventDate],[EventTime],[DayName],[HarakaWasf],[UserNo],[ComputerName]) VALUES (@DocumentType").Append(p).Append(",@DocumentID").Append(p).Append(",@HarakaType").Append(p).Append(",@EventDate").Append(p).Append(",@EventTime").Append(p).Append(",@DayName").Append(p).Append(",@HarakaWasf").Append(p).Append(",@UserNo").Append(p).Append(",@ComputerName").Append(p).Append("); ELSE EXEC sys.sp_executesql N'INSERT INTO [dbo].[TblUserHitory] ([DocumentType],[DocumentID],[HarakaType],[EventDate],[EventTime],[DayName],[HarakaWasf],[UserNo],[ComputerName],[VerNumber]) VALUES (@d,@i,@t,@ed,@et,@dn,@w,@u,@c,@v)',N'@d bigint,@i bigint,@t nvarchar(max),@ed date,@et time(7),@dn nvarchar(max),@w nvarchar(max),@u bigint,@c nvarchar(max),@v nvarchar(max)',@DocumentType").Append(p).Append(",@DocumentID").Append(p).Append(",@HarakaType").Append(p).Append(",@EventDate").Append(p).Append(",@EventTime").Append(p).Append(",@DayName").Append(p).Append(",@HarakaWasf").Append(p).Append(",@UserNo").Append(p).Append(",@ComputerName").Append(p).Append(",@VerNumber").Append(p).Append("; END TRY BEGIN CATCH SET @SilaHistoryErrors=@SilaHistoryErrors+CASE WHEN LEN(@SilaHistoryErrors)=0 THEN N'' ELSE NCHAR(13)+NCHAR(10) END+ERROR_MESSAGE(); END CATCH;")

            ' Row-specific parameter names are necessary because one command object may
            ' insert many captured entries in the same round-trip.
            Dim e As VelratoUserHistoryBatchEntry = captured(i)
            command.Parameters.Add("@DocumentType" & p, SqlDbType.BigInt).Value = e.DocumentType
            command.Parameters.Add("@DocumentID" & p, SqlDbType.BigInt).Value = e.DocumentID
            ' Null text values become empty strings, matching AddUserHistoryRow.
            command.Parameters.Add("@HarakaType" & p, SqlDbType.NVarChar, -1).Value = If(e.MovementType, "")
            command.Parameters.Add("@EventDate" & p, SqlDbType.Date).Value = e.EventDate.Date
            command.Parameters.Add("@EventTime" & p, SqlDbType.Time).Value = e.EventTime
            command.Parameters.Add("@DayName" & p, SqlDbType.NVarChar, -1).Value = If(e.DayName, "")
            command.Parameters.Add("@HarakaWasf" & p, SqlDbType.NVarChar, -1).Value = If(e.MovementDescription, "")
            command.Parameters.Add("@UserNo" & p, SqlDbType.BigInt).Value = e.UserNumber
            command.Parameters.Add("@ComputerName" & p, SqlDbType.NVarChar, -1).Value = If(e.ComputerName, "")
            command.Parameters.Add("@VerNumber" & p, SqlDbType.NVarChar, -1).Value = If(e.VersionNumber, "")
        Next
    End Sub

    Friend Shared Function ItemRatiosCommandText(excludeMarbleServices As Boolean) As String
        ' The doubled quotes inside the N'' literal become an empty-string literal, so NULLIF
        ' treats a blank line name as missing and falls back to the item's own name. When
        ' NisbaKind exists, REPLACE inserts a NisbaKind=0 filter just before ORDER BY, which
        ' depends on that ORDER BY text staying identical. With excludeMarbleServices a line is
        ' kept only when MarbleGroupID is NULL or the item type converts to an int other than 1.
        Return "SET NOCOUNT ON; DECLARE @SchemaReady bit = CASE WHEN COL_LENGTH(N'dbo.TblItemNisba',N'ItemID') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatoraNisba',N'ItemID') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatoraNisba',N'ItemNisbaID') IS NOT NULL AND COL_LENGTH(N'dbo.TblFatoraNisba',N'FatoraHarakaID') IS NOT NULL THEN 1 ELSE 0 END; SELECT CONVERT(int,@SchemaReady) AS SchemaReady; IF @SchemaReady=1 BEGIN DECLARE @SilaRatioSql nvarchar(max)= N'SELECT h.IDNumber AS FatoraHarakaID, h.ItemID, ISNULL(NULLIF(h.ItemName, ''''), i.ItemName) AS ItemName, ISNULL(h.Kmia, 0) AS Kmia, ISNULL(h.Sum, 0) AS ItemSum, n.IDNumber AS ItemNisbaID, n.TreeID, n.ItemNisbaQema FROM dbo.TblFatoraHaraka h JOIN dbo.TblItemNisba n ON h.ItemID=n.ItemID LEFT JOIN dbo.TblItem i ON h.ItemID=i.ItemID WHERE h.FatoraID=@InnerFatoraID AND h.DocumentType=@InnerDocumentType AND (h.HideRow=0 OR h.HideRow IS NULL) " & If(excludeMarbleServices, "AND (h.MarbleGroupID IS NULL OR TRY_CONVERT(int,i.ItemType)<>1) ", String.Empty) & "ORDER BY h.IDNumber ASC, n.IDNumber ASC'; IF COL_LENGTH(N'dbo.TblItemNisba',N'NisbaKind') IS NOT NULL SET @SilaRatioSql=REPLACE(@SilaRatioSql,N'ORDER BY h.IDNumber ASC, n.IDNumber ASC',N'AND ISNULL(n.NisbaKind,0)=0 ORDER BY h.IDNumber ASC, n.IDNumber ASC'); EXEC sys.sp_executesql @SilaRatioSql, N'@InnerFatoraID bigint,@InnerDocumentType bigint',@InnerFatoraID=@FatoraID,@InnerDocumentType=@DocumentType; END ELSE BEGIN SELECT CAST(NULL AS bigint) AS FatoraHarakaID,CAST(NULL AS bigint) AS ItemID,CAST(NULL AS nvarchar(max)) AS ItemName,CAST(NULL AS decimal(38,10)) AS Kmia,CAST(NULL AS decimal(38,10)) AS ItemSum,CAST(NULL AS bigint) AS ItemNisbaID,CAST(NULL AS bigint) AS TreeID,CAST(NULL AS nvarchar(max)) AS ItemNisbaQema WHERE 1=0; END;"
    End Function

    ''' <summary>
    ''' Turns a one- to three-part name into unbracketed form: each part is trimmed, a surrounding
    ''' bracket pair removed and ]] unescaped. For "[dbo].[Tbl]]X]" the parts become "dbo" and
    ''' "Tbl]X", giving "dbo.Tbl]X"; an empty part, as in "dbo..Tbl", or more than three parts
    ''' throws ArgumentException.
    ''' </summary>
    Private Shared Function NormalizeSqlIdentifierPath(identifier As String) As String
        Dim parts As String() = identifier.Split(New Char() {"."c})
        If parts.Length = 0 OrElse parts.Length > 3 Then
            Throw New ArgumentException("Invalid SQL identifier.", "identifier")
        End If
        Dim normalized As New List(Of String)()
        For Each part As String In parts
            Dim name As String = part.Trim()
            If name.Length = 0 Then
                Throw New ArgumentException("Invalid SQL identifier.", "identifier")
            End If
            If name.Length >= 2 AndAlso name.StartsWith("[", StringComparison.Ordinal) AndAlso name.EndsWith("]", StringComparison.Ordinal) Then
                name = name.Substring(1, name.Length - 2).Replace("]]", "]")
            End If
            normalized.Add(name)
        Next
        Return String.Join(".", normalized)
    End Function

    ''' <summary>
    ''' Reverses NormalizeSqlIdentifierPath by bracketing each dot-separated part with ] doubled, so
    ''' "dbo.Tbl]X" becomes "[dbo].[Tbl]]X]". It does no validation, so input is expected to be
    ''' normalized already.
    ''' </summary>
    Private Shared Function QuoteSqlIdentifierPath(identifier As String) As String
        Dim quoted As New List(Of String)()
        For Each part As String In identifier.Split(New Char() {"."c})
            quoted.Add("[" & part.Replace("]", "]]") & "]")
        Next
        Return String.Join(".", quoted)
    End Function

    ''' <summary>
    ''' Loads the record selected by queryString, lets ApplyLegacyControlValues work on its first
    ''' row with container, and writes modified values back through an UPDATE command cached per
    ''' connection string and key. Callers must reuse a metadataCacheKey only for queries returning
    ''' the same columns, because the cached command is reused without checking the query.
    ''' </summary>
    Friend Function UpdateRowByQueryCached(queryString As String, container As Control, metadataCacheKey As String) As String
        If String.IsNullOrWhiteSpace(queryString) Then
            Throw New ArgumentException("Query is required.", "queryString")
        End If
        If container Is Nothing Then
            Throw New ArgumentNullException("container")
        End If
        If String.IsNullOrWhiteSpace(metadataCacheKey) Then
            Throw New ArgumentException("Metadata cache key is required.", "metadataCacheKey")
        End If
        Dim connectionString As String = SQLconn.ConnectionString
        ' The NUL separator keeps entries of different databases apart, and trimming plus
        ' upper-casing makes " orders " and "ORDERS" share one entry.
        Dim cacheKey As String = connectionString & vbNullChar & metadataCacheKey.Trim().ToUpperInvariant()
        Using connection As New SqlConnection(connectionString)
            ' Open sits outside the Try, so a connection failure is thrown rather than returned as
            ' a message, like the argument checks.
            connection.Open()
            Try
                Using adapter As New SqlDataAdapter(queryString, connection)
                    Using table As New DataTable()
                        adapter.Fill(table)
                        ' Zero rows returns the fixed Arabic not-found message.
                        If table.Rows.Count = 0 Then
                            Return "عذراً... هذا السجل غير موجود"
                        End If
                        ApplyLegacyControlValues(table.Rows(0), container, Nothing)
                        Dim updateCommand As SqlCommand
                        ' If nothing was modified, the method returns success without building a
                        ' command or contacting the server again.
                        Using changes As DataTable = table.GetChanges(DataRowState.Modified)
                            If changes Is Nothing Then
                                Return ""
                            End If
                        End Using
                        updateCommand = GetCachedLegacyUpdateCommand(cacheKey)
                        If updateCommand Is Nothing Then
                            ' On a miss SqlCommandBuilder derives the UPDATE from the adapter's
                            ' SELECT metadata, which needs a key column in the result; the cache
                            ' stores its own clone, so this command can still be disposed below.
                            Using builder As New SqlCommandBuilder(adapter)
                                updateCommand = builder.GetUpdateCommand()
                                CacheLegacyUpdateCommand(cacheKey, updateCommand)
                            End Using
                        End If
                        ' Cloned commands carry no connection, so one is attached before Update;
                        ' the Using disposes only this working copy.
                        Using updateCommand
                            updateCommand.Connection = connection
                            adapter.UpdateCommand = updateCommand
                            adapter.Update(table)
                        End Using
                        Return ""
                    End Using
                End Using
            Catch ex As Exception
                ' Any failure evicts the entry so the next call rebuilds the command against the
                ' current schema.
                If Not String.IsNullOrEmpty(cacheKey) Then
                    RemoveCachedLegacyUpdateCommand(cacheKey)
                End If
                Return ex.Message
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Returns a clone of the cached command, or Nothing on a miss, so each caller owns and may
    ''' dispose its copy; cloning under the lock keeps a concurrent replacement from disposing the
    ''' entry mid-copy.
    ''' </summary>
    Private Function GetCachedLegacyUpdateCommand(cacheKey As String) As SqlCommand
        SyncLock LegacyUpdateCommandCacheGate
            Dim cached As SqlCommand = Nothing
            If LegacyUpdateCommandCache.TryGetValue(cacheKey, cached) Then
                Dim copy As SqlCommand = DirectCast(DirectCast(cached, ICloneable).Clone(), SqlCommand)
                ' Clearing both references guarantees the copy starts detached; the caller
                ' attaches its own connection.
                copy.Connection = Nothing
                copy.Transaction = Nothing
                Return copy
            End If
        End SyncLock
        Return Nothing
    End Function

    ''' <summary>
    ''' Stores a detached clone, so the caller keeps ownership of the command it passed. An existing
    ''' entry under the key is disposed and replaced, so when two calls race the last writer wins.
    ''' </summary>
    Private Sub CacheLegacyUpdateCommand(cacheKey As String, command As SqlCommand)
        Dim copy As SqlCommand = DirectCast(DirectCast(command, ICloneable).Clone(), SqlCommand)
        copy.Connection = Nothing
        copy.Transaction = Nothing
        SyncLock LegacyUpdateCommandCacheGate
            Dim existing As SqlCommand = Nothing
            If LegacyUpdateCommandCache.TryGetValue(cacheKey, existing) Then
                existing.Dispose()
            End If
            LegacyUpdateCommandCache(cacheKey) = copy
        End SyncLock
    End Sub

    ''' <summary>
    ''' Removing a missing key does nothing; disposing the removed entry cannot affect running
    ''' updates because callers only hold clones.
    ''' </summary>
    Private Sub RemoveCachedLegacyUpdateCommand(cacheKey As String)
        SyncLock LegacyUpdateCommandCacheGate
            Dim existing As SqlCommand = Nothing
            If LegacyUpdateCommandCache.TryGetValue(cacheKey, existing) Then
                LegacyUpdateCommandCache.Remove(cacheKey)
                existing.Dispose()
            End If
        End SyncLock
    End Sub

End Class
