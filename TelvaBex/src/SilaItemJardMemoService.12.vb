' Provides batched ADO.NET helpers, program-setting readers, document-number allocation and
' routines that bring a session's counted lines into line with current store and expiry-date
' balances. RecalculateCountedLines builds two balance queries per line and runs a chunk of them
' in one round trip through ExecuteBatchedTables. It reads each result by position with
' BatchedScalar, then stages RecalculateLineSql updates and writes them through
' ExecuteBatchedNonQuery. AutoCountNegativeUndatedExpiry and ReanchorLegacyUndatedExpiryLines work
' on the session and store given by the header, using the caller's connection and transaction, and
' their UPDLOCK, HOLDLOCK reads keep rows locked until that transaction ends. Setting helpers read
' the shared cached ProgDr and TreeDr rows first and fall back to defaults or database reads.
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public NotInheritable Class SilaItemJardMemoService

#Region "New constants"

    ''' <summary>
    ''' Returns the item's store balance, or 0 when the item has no row in that store; UPDLOCK with
    ''' HOLDLOCK keeps the row locked until the transaction ends, so the value cannot move before
    ''' the line update is written.
    ''' </summary>
    Private Const StoreBookBalanceSql As String =
        "SELECT ISNULL((SELECT TOP(1) StoreMelsavel FROM dbo.TblStoreItem WITH (UPDLOCK,HOLDLOCK) WHERE ItemID=@item_id AND StoreID=@store_id),0)"

    Private Const SlahiaBookBalanceSql As String =
        "SELECT ISNULL(SUM(ISNULL(SlahiaMelsavel,0)),0) FROM dbo.TblSlahiaDate WITH (UPDLOCK,HOLDLOCK) " &
        "WHERE ItemID=@item_id AND StoreID=@store_id AND SlahiaDate=@slahia_date"

    ''' <summary>
    ''' Same sum taken across every expiry date of the item in the store, used to split the undated
    ''' part off the store balance.
    ''' </summary>
    Private Const SlahiaCachedTotalSql As String =
        "SELECT ISNULL(SUM(ISNULL(SlahiaMelsavel,0)),0) FROM dbo.TblSlahiaDate WITH (UPDLOCK,HOLDLOCK) " &
        "WHERE ItemID=@item_id AND StoreID=@store_id"

    Private Const RecalculateLineSql As String = "
UPDATE dbo.TblItemJardMemoLine
SET MovementAfterCount=@movement_after_count,
    RolledPhysicalKmia=@rolled_physical,
    Ajez=@ajez,
    Zyada=@zyada,
    AljardQema=@aljard_qema,
    KmiaType=@kmia_type,
    CalcVersion=3,
    ChangedFromBookKmia=@changed,
    BalanceRefreshCount=ISNULL(BalanceRefreshCount,0)+CASE WHEN @refresh_increment=1 THEN 1 ELSE 0 END,
    LastBalanceCheckUser=@edit_user,
    LastBalanceCheckDate=@edit_date,
    LastBalanceCheckTime=@edit_time,
    LastRollForwardUser=@edit_user,
    LastRollForwardDate=@edit_date,
    LastRollForwardTime=@edit_time,
    EditUser=@edit_user,
    EditDate=@edit_date,
    EditTime=@edit_time
WHERE JardSessionLineID=@line_id"

#End Region

#Region "Additional infrastructure helpers"

    ''' <summary>Runs several result-set-producing SELECT statements in one round trip,
    ''' returning one DataTable per result set.</summary>
    Private Shared Function ExecuteBatchedTables(con As SqlConnection, tx As SqlTransaction,
                                                 batchText As String,
                                                 parameters As List(Of SqlParameter)) As List(Of DataTable)
        ' Parameters from every statement go on this one command, so their names must not collide
        ' within the batch.
        Using cmd As New SqlCommand(batchText, con, tx)
            If parameters IsNot Nothing AndAlso parameters.Count > 0 Then
                cmd.Parameters.AddRange(parameters.ToArray())
            End If
            Dim tables As New List(Of DataTable)
            Using dr As SqlDataReader = cmd.ExecuteReader()
                ' The Do ... Loop While form reads the current result set before asking for the
                ' next one, so the first set is never skipped and each set, empty or not, yields
                ' one table at its position in the batch.
                Do
                    Dim table As New DataTable()
                    Dim fieldCount As Integer = dr.FieldCount

                    ' Columns are created from the reader's names only; callers look values up by
                    ' position through BatchedScalar.
                    For i As Integer = 0 To fieldCount - 1
                        table.Columns.Add(dr.GetName(i))
                    Next

                    Do While dr.Read()
                        ' Sized to the current result set's field count, which can differ from one
                        ' result set to the next.
                        Dim values(fieldCount - 1) As Object
                        dr.GetValues(values)
                        table.Rows.Add(values)
                    Loop

                    tables.Add(table)
                Loop While dr.NextResult()
            End Using
            Return tables
        End Using
    End Function

    ''' <summary>Runs several statements in one round trip that produce NO result sets
    ''' (UPDATE/INSERT batches).</summary>
    Private Shared Sub ExecuteBatchedNonQuery(con As SqlConnection, tx As SqlTransaction,
                                              batchText As String,
                                              parameters As List(Of SqlParameter))
        ' An empty batch, such as a chunk with no staged statements, returns without a round trip.
        If batchText.Length = 0 Then Return
        Using cmd As New SqlCommand(batchText, con, tx)
            If parameters IsNot Nothing AndAlso parameters.Count > 0 Then
                cmd.Parameters.AddRange(parameters.ToArray())
            End If
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Reads the first cell of the first row of the table at a batch index;
    ''' returns DBNull when the table is absent or empty.</summary>
    Private Shared Function BatchedScalar(tables As List(Of DataTable), index As Integer) As Object
        If tables Is Nothing OrElse index >= tables.Count Then Return DBNull.Value
        Dim table = tables(index)
        If table Is Nothing OrElse table.Rows.Count = 0 Then Return DBNull.Value
        ' Only the first column of the first row is read; any extra rows or columns are ignored.
        Return table.Rows(0)(0)
    End Function

    Private Shared Function HasColumn(con As SqlConnection, tx As SqlTransaction, tableName As String, columnName As String) As Boolean
        Return LoadColumns(con, tx, tableName).Contains(columnName)
    End Function

    Private Shared Sub ExecuteNonQuery(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray parameters As SqlParameter())
        Using cmd As New SqlCommand(sql, con, tx)
            If parameters IsNot Nothing AndAlso parameters.Length > 0 Then
                cmd.Parameters.AddRange(parameters)
            End If
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Runs on the connection without a transaction and with a 120-second timeout instead of the
    ''' 30-second default.
    ''' </summary>
    Private Shared Sub ExecuteSchemaNonQuery(con As SqlConnection, sql As String)
        Using cmd As New SqlCommand(sql, con)
            cmd.CommandTimeout = 120
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Opens and disposes its own connection, so the query runs outside any caller's transaction.
    ''' </summary>
    Private Shared Function ExecuteDataTable(sql As String, ParamArray parameters As SqlParameter()) As DataTable
        Using con As New SqlConnection(GetConnectionString())
            con.Open()
            Return ExecuteDataTable(con, Nothing, sql, parameters)
        End Using
    End Function

    ''' <summary>
    ''' Uses the caller's connection and transaction; SqlDataAdapter.Fill gives columns typed from
    ''' the result set.
    ''' </summary>
    Private Shared Function ExecuteDataTable(con As SqlConnection, tx As SqlTransaction, sql As String, ParamArray parameters As SqlParameter()) As DataTable
        Using cmd As New SqlCommand(sql, con, tx)
            If parameters IsNot Nothing AndAlso parameters.Length > 0 Then
                cmd.Parameters.AddRange(parameters)
            End If
            Dim dt As New DataTable()
            Using da As New SqlDataAdapter(cmd)
                da.Fill(dt)
            End Using
            Return dt
        End Using
    End Function

    ''' <summary>Reads an integer program setting from the cached program settings row
    ''' or directly from TblProgSetting.</summary>
    Private Shared Function LoadProgramSettingInt(con As SqlConnection, tx As SqlTransaction, columnName As String, defaultValue As Integer) As Integer
        ' The cached settings row wins when it has the column; any conversion error there falls
        ' through to the database read.
        Try
            If ProgDr IsNot Nothing AndAlso ProgDr.Table IsNot Nothing AndAlso ProgDr.Table.Columns.Contains(columnName) Then
                Return CInt(SafeDec(ProgDr(columnName)))
            End If
        Catch
        End Try

        ' Fallback: only allow safe column names (letters, digits, underscore)
        If Not Regex.IsMatch(If(columnName, ""), "^[A-Za-z0-9_]+$") Then Return defaultValue
        Try
            ' The name, already limited to letters, digits and underscore, is bracket-quoted; the
            ' row with the lowest IDNumber supplies the value, and a missing row, DBNull or any
            ' error returns defaultValue.
            Using cmd As New SqlCommand("SELECT TOP(1) [" & columnName.Replace("]", "]]") & "] FROM dbo.TblProgSetting WITH (NOLOCK) ORDER BY IDNumber", con, tx)
                Dim v = cmd.ExecuteScalar()
                If v IsNot Nothing AndAlso Not v Is DBNull.Value Then Return CInt(SafeDec(v))
            End Using
        Catch
        End Try
        Return defaultValue
    End Function

    Private Shared Function GetDefaultCurrencyId() As Integer
        Try
            ' Precedence is a nonzero SysCurrID as converted by OBJ.ToDec, then a positive CurrID
            ' in the cached settings row, else 1; an error at either step moves on to the next.
            If OBJ.ToDec(SysCurrID, Nothing) <> 0 Then Return CInt(OBJ.ToDec(SysCurrID, Nothing))
        Catch
        End Try
        Try
            If ProgDr IsNot Nothing AndAlso ProgDr.Table IsNot Nothing AndAlso ProgDr.Table.Columns.Contains("CurrID") Then
                Dim v = CInt(SafeDec(ProgDr("CurrID")))
                If v > 0 Then Return v
            End If
        Catch
        End Try
        Return 1
    End Function

    ''' <summary>Program flag that requires a cost center (مركز التكلفة).</summary>
    Private Shared Function IsCostCenterRequired() As Boolean
        Try
            If ProgDr IsNot Nothing AndAlso ProgDr.Table IsNot Nothing AndAlso ProgDr.Table.Columns.Contains("EnterTreeCost") Then
                ' Only a stored value of exactly 1 counts as required; 0, 2, a missing column or a
                ' conversion error give False.
                Return (SafeDec(ProgDr("EnterTreeCost")) = 1D)
            End If
        Catch
        End Try
        Return False
    End Function

    Private Shared Function IsProgramSkipSetItemOrHesabMelsavel() As Boolean
        Try
            If ProgDr IsNot Nothing AndAlso ProgDr.Table IsNot Nothing AndAlso ProgDr.Table.Columns.Contains("SkipSetItemOrHesabMelsavel") Then
                Return (SafeDec(ProgDr("SkipSetItemOrHesabMelsavel")) = 1D)
            End If
        Catch
        End Try
        Return False
    End Function

    Private Shared Function IsSkipSetItemOrHesabMelsavel(sessionId As Long) As Boolean
        Try
            ' Opens its own connection. The session's own flag wins when its row exists, with
            ' ISNULL turning null into 0 and so False; only when no session row is found or the
            ' query fails does the program-wide flag decide.
            Dim dt = ExecuteDataTable("SELECT TOP(1) ISNULL(SkipSetItemOrHesabMelsavel,0) AS V FROM dbo.TblItemJardMemo WITH (NOLOCK) WHERE JardSessionID=@session_id",
                                     New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = sessionId})
            If dt.Rows.Count <> 0 Then Return (SafeDec(dt.Rows(0)("V")) = 1D)
        Catch
        End Try
        Return IsProgramSkipSetItemOrHesabMelsavel()
    End Function

    Private Shared Function GetRuntimeTreeStaticValue(columnName As String) As Long
        Try
            If TreeDr IsNot Nothing AndAlso TreeDr.Table IsNot Nothing AndAlso TreeDr.Table.Columns.Contains(columnName) Then
                ' Returns 0 when the cached tree row or column is missing or the value cannot be
                ' converted.
                Return CLng(SafeDec(TreeDr(columnName)))
            End If
        Catch
        End Try
        Return 0
    End Function

    Private Shared Function GetNextDocumentNo(con As SqlConnection, tx As SqlTransaction, documentType As Integer, fallbackId As Integer) As String
        ' The numbering service is tried first; a Nothing result falls back to incrementing the
        ' latest document number of this type.
        Dim allocated As String = VelratoDocumentNumbering.TryAllocate(con, tx, documentType, Nothing)
        If allocated IsNot Nothing Then Return allocated

        Using cmd As New SqlCommand("SELECT TOP(1) DocumentNo FROM dbo.TblFatora WITH (NOLOCK) WHERE DocumentType=@document_type ORDER BY FatoraID DESC", con, tx)
            cmd.Parameters.Add(New SqlParameter("@document_type", SqlDbType.Int) With {.Value = documentType})
            ' A missing row or DBNull becomes an empty string through Convert.ToString.
            Dim last As String = Convert.ToString(cmd.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
            last = VelratoDocumentNumbering.LastSkippingMarked(con, tx, documentType, last, 0)
            Dim progressiveSerial As String = GetNextSerial(last)
            ' An empty serial, from empty text or text without digits, leaves the Using block and
            ' returns fallbackId.
            If progressiveSerial <> "" Then Return progressiveSerial
        End Using
        Return fallbackId.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Increments the trailing number inside a serial string.</summary>
    Private Shared Function GetNextSerial(serial As String) As String
        Dim value As String = If(serial, "").Trim()
        If value = "" Then Return ""

        ' Matches the last run of digits: the lookahead rejects any run that still has a digit
        ' after it, so in "B7-0099" it picks "0099".
        Dim match As Match = Regex.Match(value, "(\d+)(?!.*\d)")
        If Not match.Success Then Return ""

        Dim numberText As String = match.Value
        Dim number As Long
        ' A run too long for Long fails TryParse and returns an empty string.
        If Not Long.TryParse(numberText, number) Then Return ""

        ' The zero-filled format keeps the original width as a minimum: "0099" becomes "0100",
        ' while "999" grows to "1000".
        Dim nextText As String = (number + 1).ToString(New String("0"c, numberText.Length), Globalization.CultureInfo.InvariantCulture)
        ' Text before and after the digits is kept, so "A12B" becomes "A13B".
        Return value.Substring(0, match.Index) & nextText & value.Substring(match.Index + match.Length)
    End Function

    Private Shared Function IsSafeFatoraNoTable(tableName As String, con As SqlConnection, tx As SqlTransaction) As Boolean
        Try
            ' An invalid name throws inside SafeSqlTableName, and the Catch turns that into False.
            Dim safeName As String = SafeSqlTableName(tableName)
            If Not safeName.StartsWith("TblFatora", StringComparison.OrdinalIgnoreCase) Then Return False
            ' The name must start with TblFatora and contain "No" anywhere, case-insensitively;
            ' TblFatoraNoSerial, for example, passes both checks.
            If safeName.IndexOf("No", StringComparison.OrdinalIgnoreCase) < 0 Then Return False

            ' Existence is checked by name alone in the current database's
            ' INFORMATION_SCHEMA.TABLES, in any schema.
            Using cmd As New SqlCommand("SELECT TOP(1) 1 FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME=@table_name", con, tx)
                cmd.Parameters.Add(New SqlParameter("@table_name", SqlDbType.NVarChar, 128) With {.Value = safeName})
                Dim result = cmd.ExecuteScalar()
                Return result IsNot Nothing AndAlso Not result Is DBNull.Value
            End Using
        Catch
            Return False
        End Try
    End Function

    Private Shared Function SafeSqlTableName(tableName As String) As String
        Dim safeName As String = If(tableName, "").Trim()
        ' Trims first, then throws for anything but ASCII letters, digits and underscore, which
        ' includes an empty name.
        If Not Regex.IsMatch(safeName, "^[A-Za-z0-9_]+$") Then Throw New Exception("اسم الجدول غير آمن.")
        Return safeName
    End Function

    Private Shared Function DistinctItemIds(lines As DataTable) As List(Of Long)
        Dim ids As New List(Of Long)
        For Each row As DataRow In lines.Rows
            ' Ids of zero or less are skipped and first-seen order is kept, so ItemIDs 5, 0, 5, 7
            ' give 5, 7.
            Dim itemId As Long = CLng(SafeDec(row("ItemID")))
            If itemId > 0 AndAlso Not ids.Contains(itemId) Then ids.Add(itemId)
        Next
        Return ids
    End Function

#End Region

#Region "Counted-line balance refresh helpers"

    ''' <summary>Re-reads per-item book balances for every line and rewrites the
    ''' movement after count, the rolled physical quantity, Ajez/Zyada/Aljard and the
    ''' balance-check stamps. Returns the number of lines whose book balance changed;
    ''' changed lines get ChangedFromBookKmia set and, when
    ''' <paramref name="refreshOnBalanceChange"/> is True, BalanceRefreshCount incremented.
    '''
    ''' The whole line set is recalculated with a few batched round trips per chunk.</summary>
    Private Shared Function RecalculateCountedLines(con As SqlConnection, tx As SqlTransaction,
                                                    header As JardSessionHeader,
                                                    lines As DataTable,
                                                    refreshOnBalanceChange As Boolean) As Integer
        Dim changedLines As Integer = 0

        ' Small chunks keep each compiled batch small.
        Const chunk As Integer = 25

        ' Walks the rows in chunks of 25: 60 lines give offsets 0, 25 and 50 with counts 25, 25
        ' and 10.
        For offset As Integer = 0 To lines.Rows.Count - 1 Step chunk
            Dim count As Integer = Math.Min(chunk, lines.Rows.Count - offset)

            ' (a) balances for the whole chunk in one round trip
            Dim balanceSql As New StringBuilder()
            Dim balanceParams As New List(Of SqlParameter)
            For i As Integer = 0 To count - 1
                Dim row = lines.Rows(offset + i)
                Dim itemId As Long = CLng(SafeDec(row("ItemID")))

                ' Line i owns two result sets, its store balance at i*2 and an expiry balance at
                ' i*2+1; the reading loop below depends on that pairing and order.
                AppendBatchedStatement(balanceSql, balanceParams, i * 2, StoreBookBalanceSql,
                                       New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
                                       New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID})

                ' Undated expiry lines fetch the all-dates expiry total so it can be subtracted
                ' from the store balance.
                If IsUndatedExpiryLine(row) Then
                    AppendBatchedStatement(balanceSql, balanceParams, i * 2 + 1, SlahiaCachedTotalSql,
                                           New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
                                           New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID})
                Else
                    ' Other lines fetch the balance for their own date. A line with no date still
                    ' appends this statement, with a null date giving an unused 0, so every line
                    ' keeps two result sets.
                    AppendBatchedStatement(balanceSql, balanceParams, i * 2 + 1, SlahiaBookBalanceSql,
                                           New SqlParameter("@item_id", SqlDbType.BigInt) With {.Value = itemId},
                                           New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID},
                                           New SqlParameter("@slahia_date", SqlDbType.Date) With {.Value = If(row("SlahiaDate") Is DBNull.Value, DBNull.Value, CType(CDate(row("SlahiaDate")).Date, Object))})
                End If
            Next

            Dim balances As List(Of DataTable) = ExecuteBatchedTables(con, tx, balanceSql.ToString(), balanceParams)

            ' (b) stage the roll-forward updates, then (c) write them in one round trip
            Dim rollSql As New StringBuilder()
            Dim rollParams As New List(Of SqlParameter)
            ' One timestamp per chunk, so every line in a chunk gets the same edit stamps.
            Dim nowLocal As Date = Date.Now

            For i As Integer = 0 To count - 1
                Dim row = lines.Rows(offset + i)

                ' Dated lines take their date's balance at i*2+1 and undated lines take the store
                ' balance at i*2, rounded to 3 decimals.
                Dim newBook As Decimal = Math.Round(SafeDec(BatchedScalar(balances, If(row("SlahiaDate") IsNot DBNull.Value, i * 2 + 1, i * 2))), 3)
                If IsUndatedExpiryLine(row) Then
                    ' Undated expiry lines keep only the undated part: a store balance of 12 with
                    ' 8 across all expiry dates gives a new book of 4.
                    newBook = Math.Round(newBook - SafeDec(BatchedScalar(balances, i * 2 + 1)), 3)
                End If

                ' A line counts as changed when the fresh book differs from the stored BookKmia by
                ' more than 0.0001, for example 4 against 5.
                Dim changed As Boolean = (Math.Abs(newBook - SafeDec(row("BookKmia"))) > 0.0001D)
                If changed Then changedLines += 1

                ' Recompute Ajez/Zyada/Aljard from the stored book balance, the counted
                ' physical and the fresh book balance.
                Dim roll As VelratoItemJardRollForwardResult = VelratoInventoryCountCalculator.RollForward(
                    SafeDec(row("BookKmia")), SafeDec(row("KmiaJard")), newBook, SafeDec(row("ItemCost")))

                ' @changed is 1 for a changed line. An unchanged line keeps its previous flag when
                ' refreshOnBalanceChange is True and is reset to 0 when it is False.
                ' @refresh_increment is 1 only for a changed line with refreshOnBalanceChange
                ' True.
                AppendBatchedStatement(rollSql, rollParams, i, RecalculateLineSql,
                       New SqlParameter("@movement_after_count", SqlDbType.Decimal) With {.Value = roll.MovementAfterCount},
                       New SqlParameter("@rolled_physical", SqlDbType.Decimal) With {.Value = roll.RolledPhysicalQuantity},
                       New SqlParameter("@ajez", SqlDbType.Decimal) With {.Value = roll.ShortageQuantity},
                       New SqlParameter("@zyada", SqlDbType.Decimal) With {.Value = roll.SurplusQuantity},
                       New SqlParameter("@aljard_qema", SqlDbType.Decimal) With {.Value = roll.AdjustmentValue},
                       New SqlParameter("@kmia_type", SqlDbType.NVarChar) With {.Value = roll.StatusName},
                       New SqlParameter("@changed", SqlDbType.BigInt) With {.Value = If(changed, 1L, If(refreshOnBalanceChange, CLng(SafeDec(row("ChangedFromBookKmia"))), 0L))},
                       New SqlParameter("@refresh_increment", SqlDbType.BigInt) With {.Value = If(changed AndAlso refreshOnBalanceChange, 1L, 0L)},
                       New SqlParameter("@edit_user", SqlDbType.BigInt) With {.Value = CurrentUserNo()},
                       New SqlParameter("@edit_date", SqlDbType.Date) With {.Value = nowLocal.Date},
                       New SqlParameter("@edit_time", SqlDbType.Time) With {.Value = nowLocal.TimeOfDay},
                       New SqlParameter("@line_id", SqlDbType.BigInt) With {.Value = CLng(SafeDec(row("JardSessionLineID")))})
            Next

            ' The chunk's updates go in one round trip inside the caller's transaction, before the
            ' next chunk's balances are read.
            ExecuteBatchedNonQuery(con, tx, rollSql.ToString(), rollParams)
        Next

        Return changedLines
    End Function

    ''' <summary>
    ''' When the ItemHasSlahia column is missing, every undated line is treated as an ordinary
    ''' store-balance line.
    ''' </summary>
    Private Shared Function IsUndatedExpiryLine(line As DataRow) As Boolean
        Return line("SlahiaDate") Is DBNull.Value AndAlso
               line.Table.Columns.Contains("ItemHasSlahia") AndAlso
               SafeDec(line("ItemHasSlahia")) = 1D
    End Function

    ''' <summary>Negative-stock resolution: every active time-barred item whose undated
    ''' store balance (store balance less dated expiry balances) is negative while at
    ''' least one line is counted and none is undated gets an auto-saved undated line.</summary>
    Private Shared Function AutoCountNegativeUndatedExpiry(con As SqlConnection, tx As SqlTransaction,
                                                           header As JardSessionHeader) As Integer
        ' Candidates are non-deleted items in the header's store with ItemType other than 1 and
        ' ItemHasSlahia 1. Their store balance less all expiry-date balances must be below
        ' -0.0001; a store balance of 5 with 8 on dates gives -3. They must also have a counted,
        ' non-deleted line in the session and no non-deleted undated line. Rows read are
        ' update-locked until the transaction ends and come back ordered by ItemID.
        Dim candidates As DataTable = ExecuteDataTable(con, tx, "
SELECT i.ItemID
FROM dbo.TblStoreItem si WITH (UPDLOCK,HOLDLOCK)
INNER JOIN dbo.TblItem i ON i.ItemID=si.ItemID
OUTER APPLY (SELECT SUM(ISNULL(sd.SlahiaMelsavel,0)) AS SlahiaTotal
             FROM dbo.TblSlahiaDate sd WITH (UPDLOCK,HOLDLOCK)
             WHERE sd.ItemID=i.ItemID AND sd.StoreID=@store_id) sx
WHERE si.StoreID=@store_id
  AND ISNULL(i.Del,0)<>1
  AND ISNULL(i.ItemType,0)<>1
  AND ISNULL(i.ItemHasSlahia,0)=1
  AND ISNULL(si.StoreMelsavel,0)-ISNULL(sx.SlahiaTotal,0) < -0.0001
  AND EXISTS (SELECT 1 FROM dbo.TblItemJardMemoLine l WITH (UPDLOCK,HOLDLOCK)
              WHERE l.SessionID=@session_id AND l.ItemID=i.ItemID AND ISNULL(l.Del,0)<>1 AND ISNULL(l.JardDone,0)=1)
  AND NOT EXISTS (SELECT 1 FROM dbo.TblItemJardMemoLine l WITH (UPDLOCK,HOLDLOCK)
                  WHERE l.SessionID=@session_id AND l.ItemID=i.ItemID AND ISNULL(l.Del,0)<>1 AND l.SlahiaDate IS NULL)
ORDER BY i.ItemID",
            New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID},
            New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = header.SessionID})

        ' With no candidates, returns 0 without calling the save path.
        If candidates.Rows.Count = 0 Then Return 0

        Dim requests As New List(Of JardSaveLineRequest)()
        For Each row As DataRow In candidates.Rows
            ' Each request has physical quantity 0, unit 0 and empty date text, with
            ' SourceAutoNegative as both source kind and auto-fill mode; name, group and cost stay
            ' Nothing and the item card is not updated.
            requests.Add(New JardSaveLineRequest() With {
                .ItemId = CLng(SafeDec(row("ItemID"))),
                .UnitId = 0L,
                .PhysicalQty = 0D,
                .SlahiaDateText = "",
                .SourceKind = SourceAutoNegative,
                .Note = "",
                .ItemName = Nothing,
                .ItemGroup = Nothing,
                .ItemAltasnef = Nothing,
                .ItemAlwasf = Nothing,
                .RequestedItemCost = Nothing,
                .UpdateItemCard = False,
                .AutoFillMode = SourceAutoNegative,
                .RowNumber = 0})
        Next

        ' Saved in chunks; the last chunk is flagged as the final one.
        Dim saved As Integer = 0
        Dim autoWarnings As New List(Of SilaItemJardMemoSaveWarning)()
        ' With a chunk size of 2 and 3 requests, offsets 0 and 2 give counts 2 and 1, and only the
        ' second call gets True for the final flag.
        For offset As Integer = 0 To requests.Count - 1 Step SaveLineChunkSize
            Dim count As Integer = Math.Min(SaveLineChunkSize, requests.Count - offset)
            saved += SaveLinesChunk(con, tx, header, requests.GetRange(offset, count),
                                    offset + count >= requests.Count, autoWarnings)
        Next
        ' Returns the summed counts reported by SaveLinesChunk.
        Return saved
    End Function

    ''' <summary>Repairs undated time-barred counted lines whose BookKmia equals the whole
    ''' movement total up to the count instead of its undated part: BookKmia and
    ''' LedgerKmiaAtCount are reset to the undated total.</summary>
    Private Shared Function ReanchorLegacyUndatedExpiryLines(con As SqlConnection, tx As SqlTransaction,
                                                            header As JardSessionHeader) As Integer
        ' Undated sums KmiaShra minus KmiaPay over movements without an expiry date, while Total
        ' sums all of them. Both count only movements in the header's store up to the line's
        ' CountMovementID. Waiting or deleted documents, sheets with StopFatoraHaraka set and
        ' document types 5, 17, 13 and 18 are left out.
        Using cmd As New SqlCommand("
UPDATE l
SET l.BookKmia = x.Undated,
    l.LedgerKmiaAtCount = x.Undated
FROM dbo.TblItemJardMemoLine l
INNER JOIN dbo.TblItem i ON i.ItemID=l.ItemID
CROSS APPLY (SELECT CAST(ISNULL(SUM(CASE WHEN h.SlahiaDate IS NULL THEN ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0) ELSE 0 END),0) AS decimal(18,3)) AS Undated,
                    CAST(ISNULL(SUM(ISNULL(h.KmiaShra,0)-ISNULL(h.KmiaPay,0)),0) AS decimal(18,3)) AS Total
             FROM dbo.TblFatoraHaraka h
             INNER JOIN dbo.TblFatora f ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType
             INNER JOIN dbo.TblSheet s ON h.DocumentType=s.SheetID
             WHERE h.ItemID=l.ItemID AND h.StoreID=@store_id AND h.IDNumber<=l.CountMovementID
                 AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1
                 AND ISNULL(s.StopFatoraHaraka,0)<>1 AND ISNULL(s.DocumentType,0) NOT IN (5,17,13,18)) x
WHERE l.SessionID=@session_id
  AND ISNULL(l.Del,0)<>1
  AND ISNULL(l.JardDone,0)=1
  AND l.SlahiaDate IS NULL
  AND ISNULL(i.ItemHasSlahia,0)=1
  AND ISNULL(l.CountMovementID,0)>0
  AND ABS(ISNULL(l.BookKmia,0)-x.Total)<=0.0001
  AND ABS(ISNULL(l.BookKmia,0)-x.Undated)>0.0001", con, tx)
            ' Only counted, non-deleted undated lines of expiry items with a CountMovementID are
            ' touched, and only when BookKmia matches Total but not Undated. Undated 10 plus dated
            ' 4 gives Total 14, so a BookKmia of 14 is reset to 10. A rerun finds BookKmia equal
            ' to Undated and changes nothing. The timeout is 300 seconds.
            cmd.CommandTimeout = 300
            cmd.Parameters.Add(New SqlParameter("@store_id", SqlDbType.BigInt) With {.Value = header.StoreID})
            cmd.Parameters.Add(New SqlParameter("@session_id", SqlDbType.BigInt) With {.Value = header.SessionID})
            ' Returns the number of lines rewritten.
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    Private Shared Function AutoUndatedNote(count As Integer) As String
        ' Builds an Arabic user message that embeds the count in invariant digits, reporting how
        ' many negative undated items were zeroed and that each appears as an undated line in the
        ' memo.
        Return "صُفّر رصيد " & count.ToString(Globalization.CultureInfo.InvariantCulture) & " صنفًا كان سالبًا بلا تاريخ صلاحية (تجده سطرًا «بلا تاريخ» في المذكرة)."
    End Function

#End Region

End Class
