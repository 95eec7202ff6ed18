' Computes figures for a shift analysis form: inventory value at cost before and during shifts,
' income tables split into Ma and Da sides, and running account statements for the selected shift.
' Both inventory queries apply the same filter to item movement lines. They differ only in scope:
' one uses the earliest open date and time of the active or current shift, the other a list of
' shift IDs. AddIncomeRows fills the income side tables, and MergeIncomeSideRows copies them into
' the summary table, relying on the column order both table builders set. Account statements put
' an opening row for each account ahead of the shift's journal lines and carry a running balance.
Imports System.Globalization

Partial Public Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Values stock at ItemCost times (KmiaShra minus KmiaPay) for documents saved before the scope
    ''' start, meaning an earlier DocumentDate, or the same date with an earlier SaveTime.
    ''' </summary>
    Private Function GetShiftOpeningInventoryValue() As Decimal
        Dim scopeStartDateTime = GetShiftScopeStartDateTime()
        ' GetShiftScopeStartDateTime returns the default DateTime when no open date is found, and
        ' that case yields 0 without running a query.
        If scopeStartDateTime = Nothing Then Return 0

        Dim dateText = Format(scopeStartDateTime, "yyyy-MM-dd")
        ' Zero-padded 24-hour text compares correctly as a string against CONVERT style 108, so
        ' 09:05:00 sorts before 14:00:00.
        Dim timeText = Format(scopeStartDateTime, "HH:mm:ss")
        Dim Sql = "
SELECT SUM((ISNULL(a.KmiaShra,0)-ISNULL(a.KmiaPay,0)) * ISNULL(i.ItemCost,0)) AS Amount
FROM TblFatoraHaraka a
JOIN TblFatora b ON a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType
JOIN TblSheet s ON a.DocumentType=s.SheetID
JOIN TblItem i ON a.ItemID=i.ItemID
WHERE ISNULL(i.Del,0)<>1
  AND ISNULL(i.ItemType,0)<>1
  AND ISNULL(b.DocumentWait,0)<>1
  AND ISNULL(b.Del,0)<>1
  AND ISNULL(s.StopFatoraHaraka,0)<>1
  AND ISNULL(s.DocumentType,0) NOT IN (5,13,17,18)
  AND (
      b.DocumentDate < '" & dateText & "'
      OR (b.DocumentDate = '" & dateText & "' AND CONVERT(varchar(8), b.SaveTime, 108) < '" & timeText & "')
  )"

        ' A SUM over no rows is NULL, and the value goes through OBJ.ToDec with "n3" before CDec.
        Return CDec(OBJ.ToDec(OBJ.GetValue(Sql, "Amount"), "n3"))
    End Function

    ''' <summary>
    ''' Uses the same valuation as the opening query, but bounded by ShiftID instead of time, so it
    ''' counts every qualifying line of the listed shifts whatever its date.
    ''' </summary>
    Private Function GetShiftInventoryMovementValue(shiftIDList As String) As Decimal
        If shiftIDList.Trim = "" Then Return 0

        ' Only parts that parse as decimals reach the SQL, rewritten in invariant form. For
        ' example, " 12, x ,7" becomes "12,7", and if nothing parses the result is 0.
        Dim safeIDs As New List(Of String)
        For Each idPart As String In shiftIDList.Split(","c)
            Dim idValue As Decimal
            If Decimal.TryParse(idPart.Trim, NumberStyles.Number, CultureInfo.InvariantCulture, idValue) Then
                safeIDs.Add(idValue.ToString(CultureInfo.InvariantCulture))
            End If
        Next
        If safeIDs.Count = 0 Then Return 0

        Dim Sql = "
SELECT SUM((ISNULL(a.KmiaShra,0)-ISNULL(a.KmiaPay,0)) * ISNULL(i.ItemCost,0)) AS Amount
FROM TblFatoraHaraka a
JOIN TblFatora b ON a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType
JOIN TblSheet s ON a.DocumentType=s.SheetID
JOIN TblItem i ON a.ItemID=i.ItemID
WHERE ISNULL(i.Del,0)<>1
  AND ISNULL(i.ItemType,0)<>1
  AND ISNULL(b.DocumentWait,0)<>1
  AND ISNULL(b.Del,0)<>1
  AND ISNULL(b.ShiftID,0) IN (" & String.Join(",", safeIDs) & ")
  AND ISNULL(s.StopFatoraHaraka,0)<>1
  AND ISNULL(s.DocumentType,0) NOT IN (5,13,17,18)"

        Return CDec(OBJ.ToDec(OBJ.GetValue(Sql, "Amount"), "n3"))
    End Function

    ''' <summary>
    ''' Takes the earliest OpenDate plus OpenTime across ActiveShiftRows, and falls back to
    ''' CurrentShiftRow only when that table is null or empty.
    ''' </summary>
    Private Function GetShiftScopeStartDateTime() As DateTime
        Dim shiftTable = If(ActiveShiftRows, New DataTable())
        Dim dateTimes As New List(Of DateTime)

        If shiftTable IsNot Nothing AndAlso shiftTable.Rows.Count > 0 Then
            For Each row As DataRow In shiftTable.Rows
                If row.Table.Columns.Contains("OpenDate") AndAlso Not IsDBNull(row("OpenDate")) Then
                    Dim openTime = If(row.Table.Columns.Contains("OpenTime"), row("OpenTime"), Nothing)
                    ' Rows with no OpenDate column or a null OpenDate are skipped. TimeSpan.Parse
                    ' must be able to read the text from FormatShiftTimeForSql, and an exception
                    ' it raises is not caught here.
                    dateTimes.Add(CDate(row("OpenDate")).Date.Add(TimeSpan.Parse(FormatShiftTimeForSql(openTime))))
                End If
            Next
        ElseIf CurrentShiftRow IsNot Nothing AndAlso CurrentShiftRow.Table.Columns.Contains("OpenDate") AndAlso Not IsDBNull(CurrentShiftRow("OpenDate")) Then
            Dim openTime = If(CurrentShiftRow.Table.Columns.Contains("OpenTime"), CurrentShiftRow("OpenTime"), Nothing)
            dateTimes.Add(CDate(CurrentShiftRow("OpenDate")).Date.Add(TimeSpan.Parse(FormatShiftTimeForSql(openTime))))
        End If

        ' Returning Nothing gives DateTime.MinValue, which GetShiftOpeningInventoryValue tests for
        ' with = Nothing.
        If dateTimes.Count = 0 Then Return Nothing
        Return dateTimes.Min()
    End Function

    ''' <summary>
    ''' MergeIncomeSideRows fills the first five columns by position, so their order must match
    ''' CreateIncomeSideTable. The two decimal columns hold the raw amounts beside the formatted
    ''' text.
    ''' </summary>
    Private Function CreateIncomeSummaryTable() As DataTable
        Dim Dt As New DataTable("AldakhlDt")

        Dt.Columns.Add("AldakhlTreeID", GetType(String))
        Dt.Columns.Add("AldakhlMa", GetType(String))
        Dt.Columns.Add("AldakhlMaAlbayan", GetType(String))
        Dt.Columns.Add("AldakhlDa", GetType(String))
        Dt.Columns.Add("AldakhlDaAlbayan", GetType(String))
        Dt.Columns.Add("__Number_AldakhlMa", GetType(Decimal))
        Dt.Columns.Add("__Number_AldakhlDa", GetType(Decimal))

        Return Dt
    End Function

    ''' <summary>
    ''' The text columns take the prefix, but the numeric columns are always named __Number_Ma and
    ''' __Number_Da, which AddIncomeRows and MergeIncomeSideRows use by name.
    ''' </summary>
    Private Function CreateIncomeSideTable(prefix As String) As DataTable
        Dim Dt As New DataTable(prefix & "Dt")

        Dt.Columns.Add(prefix & "TreeID", GetType(String))
        Dt.Columns.Add(prefix & "Ma", GetType(String))
        Dt.Columns.Add(prefix & "MaAlbayan", GetType(String))
        Dt.Columns.Add(prefix & "Da", GetType(String))
        Dt.Columns.Add(prefix & "DaAlbayan", GetType(String))
        Dt.Columns.Add("__Number_Ma", GetType(Decimal))
        Dt.Columns.Add("__Number_Da", GetType(Decimal))

        Return Dt
    End Function

    ''' <summary>
    ''' Adds one row for each nonzero TreeMelsavel in source, accumulates the absolute amounts into
    ''' the caller's maSum or daSum, and then reorders target.
    ''' </summary>
    Private Sub AddIncomeRows(target As DataTable, prefix As String, source As DataTable, ByRef maSum As Decimal, ByRef daSum As Decimal)
        If target Is Nothing OrElse source Is Nothing Then Exit Sub

        For Each row As DataRow In source.Rows
            Dim Melsavel = OBJ.ToDec(row("TreeMelsavel"))
            If Melsavel = 0 Then Continue For

            Dim TreeID As String = Convert.ToString(row("TreeID"))
            Dim TreeName As String = Convert.ToString(row("TreeName")).Trim

            ' A negative balance fills the Da text and __Number_Da, and a positive one fills the
            ' Ma side. For example, -25 adds 25 to daSum and leaves Ma empty.
            If Melsavel < 0 Then
                daSum += Math.Abs(Melsavel)
                target.Rows.Add(TreeID, "", "", OBJ.ToDec(Math.Abs(Melsavel), "n3"), TreeName).Item("__Number_Da") = CDec(Math.Abs(Melsavel))
            Else
                maSum += Math.Abs(Melsavel)
                target.Rows.Add(TreeID, OBJ.ToDec(Math.Abs(Melsavel), "n3"), TreeName, "", "").Item("__Number_Ma") = CDec(Math.Abs(Melsavel))
            End If
        Next

        ' The sort runs on the text columns, so rows with an empty Da (the Ma rows) come first,
        ' and amounts compare as text. Rows that were already in target before the call are
        ' reordered too.
        target.DefaultView.Sort = prefix & "Da ASC, " & prefix & "Ma ASC"
        ' DefaultView only orders the view, so copying it out, clearing, and importing the rows
        ' back makes the stored row order itself sorted.
        Dim SortedDt = target.DefaultView.ToTable()
        target.Rows.Clear()

        For Each row As DataRow In SortedDt.Rows
            target.ImportRow(row)
        Next
    End Sub

    ''' <summary>
    ''' Copies five columns by position as text and the two amounts by name, so source must come
    ''' from CreateIncomeSideTable and target from CreateIncomeSummaryTable.
    ''' </summary>
    Private Sub MergeIncomeSideRows(target As DataTable, source As DataTable)
        If target Is Nothing OrElse source Is Nothing Then Exit Sub

        For Each row As DataRow In source.Rows
            ' Rows whose first column converts to 88888888 are left out.
            If OBJ.ToDec(row(0)) = 88888888 Then Continue For

            Dim Dr As DataRow = target.NewRow
            For i = 0 To 4
                Dr(i) = Convert.ToString(row(i))
            Next
            Dr("__Number_AldakhlMa") = row("__Number_Ma")
            Dr("__Number_AldakhlDa") = row("__Number_Da")
            target.Rows.Add(Dr)
        Next
    End Sub

    ''' <summary>
    ''' Adds the TreeDr field's value as text only when it is nonzero, so a missing field, a missing
    ''' column or a zero value adds nothing.
    ''' </summary>
    Private Sub AddIncomeTreeID(ids As List(Of String), fieldName As String)
        Dim value = GetTreeDrDecimal(fieldName)
        If value <> 0 Then ids.Add(OBJ.ToDec(value).ToString)
    End Sub

    ''' <summary>
    ''' Returns 0 when TreeDr is null, when it lacks the column, or when the conversion throws,
    ''' because errors are swallowed here.
    ''' </summary>
    Private Function GetTreeDrDecimal(fieldName As String) As Decimal
        Try
            If TreeDr IsNot Nothing AndAlso TreeDr.Table.Columns.Contains(fieldName) Then
                Return CDec(OBJ.ToDec(TreeDr(fieldName)))
            End If
        Catch
        End Try

        Return 0D
    End Function

    ''' <summary>
    ''' Builds a running statement for the selected shift's accounts of the given AccountType. A
    ''' zero shift ID, no matching account, or any exception returns the empty ShiftAccountStatement
    ''' table.
    ''' </summary>
    Private Function GetAccountStatementByType(accountType As String) As DataTable
        Dim Dt As New DataTable("ShiftAccountStatement")

        Try
            Dim ShiftID = OBJ.ToDec(SelectedShiftID)
            If ShiftID = 0 Then Return Dt

            Dim ShiftInfo = SilaShiftService.GetShiftAccountCloseRows(ShiftID)
            Dim TreeIDs As New List(Of String)
            Dim OpeningBalances As New Dictionary(Of Long, Decimal)
            Dim TreeNames As New Dictionary(Of Long, String)
            Dim UserNames As New Dictionary(Of Long, String)

            ' Each TreeID is taken once, and TreeID 0 is ignored. The first matching row supplies
            ' its opening balance, name and user.
            For Each AccountRow As DataRow In ShiftInfo.Rows
                If Convert.ToString(AccountRow("AccountType")) <> accountType Then Continue For

                Dim TreeID As Long = OBJ.ToDec(AccountRow("TreeID"))
                If TreeID = 0 OrElse OpeningBalances.ContainsKey(TreeID) Then Continue For

                TreeIDs.Add(TreeID.ToString)
                OpeningBalances(TreeID) = OBJ.ToDec(AccountRow("OpeningBalance"))
                ' Names pass through SilaShiftService.SqlText before they are placed inside N''
                ' literals in the query text.
                TreeNames(TreeID) = SilaShiftService.SqlText(Convert.ToString(AccountRow("TreeName")))
                UserNames(TreeID) = SilaShiftService.SqlText(If(ShiftInfo.Columns.Contains("UserName"), Convert.ToString(AccountRow("UserName")), ""))
            Next

            If TreeIDs.Count = 0 Then Return Dt

            ' Without a current shift open date, the opening rows are dated today. Without an open
            ' time, they use midnight.
            Dim OpenDateText = Format(Now, "yyyy-MM-dd")
            Dim OpenTimeText = "00:00:00"
            If CurrentShiftRow IsNot Nothing AndAlso Not IsDBNull(CurrentShiftRow("OpenDate")) Then
                OpenDateText = Format(CDate(CurrentShiftRow("OpenDate")), "yyyy-MM-dd")
            End If
            If CurrentShiftRow IsNot Nothing AndAlso Not IsDBNull(CurrentShiftRow("OpenTime")) Then
                OpenTimeText = FormatShiftTimeForSql(CurrentShiftRow("OpenTime"))
            End If

            Dim OpeningRowsSql As New System.Text.StringBuilder
            ' One SELECT per account, joined by UNION ALL, forms the opening rows that come before
            ' the movement SELECT in the final query.
            For Each TreeID As String In TreeIDs
                Dim LongTreeID As Long = OBJ.ToDec(TreeID)
                If OpeningRowsSql.Length > 0 Then OpeningRowsSql.AppendLine("UNION ALL")

                Dim OpeningBalance = OBJ.ToDec(OpeningBalances(LongTreeID))
                ' A balance of 0 or more goes on Ma and a negative one on Da. For example, -40
                ' gives Ma 0, Da 40 and Melsavel -40. RowSort 0 puts this row ahead of movement rows
                ' with the same date and time.
                OpeningRowsSql.AppendLine("SELECT 0 AS QaidID, N'' AS DocumentNo, 0 AS FormType_Number, N'رصيد سابق / افتتاح الوردية' AS DocumentTypeName, N'افتتاح الوردية' AS SheetName, 0 AS DocumentID, CAST('" & OpenDateText & "' AS date) AS DocumentDate, '" & OpenTimeText & "' AS SaveTime, N'" & UserNames(LongTreeID) & "' AS UserName, 0 AS IDNumber, N'" & TreeNames(LongTreeID) & "' AS TreeName, CAST(CASE WHEN " & OpeningBalance & ">=0 THEN " & OpeningBalance & " ELSE 0 END AS decimal(18,3)) AS Ma, " &
                                     "CAST(CASE WHEN " & OpeningBalance & "<0 THEN ABS(" & OpeningBalance & ") ELSE 0 END AS decimal(18,3)) AS Da, " &
                                     "CAST(" & OpeningBalance & " AS decimal(18,3)) AS Melsavel, " &
                                     "N'رصيد سابق / افتتاح الوردية' AS Note, " & LongTreeID & " AS TreeID, 0 AS DocumentType, " & ShiftID & " AS ShiftID, 0 AS DocumentWait, 0 AS QaidDon, 0 AS RowSort")
            Next

            ' MovementMelsavel is the cumulative Ma minus Da per account. Settlement entries recorded
            ' for this shift in TblUserShiftAccountClose are excluded.
            Dim Sql = "
WITH AccountRows AS (
    SELECT n.QaidID,
           n.DocumentNo,
           ISNULL(s.DocumentType,0) AS FormType_Number,
           ISNULL(dt.DocumentTypeName, s.SheetName) AS DocumentTypeName,
           s.SheetName,
           n.DocumentID,
           n.DocumentDate,
           CONVERT(varchar(8), n.SaveTime, 108) AS SaveTime,
           ISNULL((SELECT UserName FROM TblUser WHERE UserNo=n.SaveUser),N'') AS UserName,
           q.IDNumber,
           (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=q.TreeID) AS TreeName,
           ISNULL(q.ma,0) AS Ma,
           ISNULL(q.da,0) AS Da,
           SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) OVER (PARTITION BY q.TreeID ORDER BY n.DocumentDate, n.SaveTime, q.QaidID, q.IDNumber ROWS UNBOUNDED PRECEDING) AS MovementMelsavel,
           CONVERT(nvarchar(4000), ISNULL(q.Note, ISNULL(n.QaidNote,N''))) AS Note,
           q.TreeID,
           n.DocumentType,
           n.ShiftID,
           n.DocumentWait,
           n.QaidDon,
           1 AS RowSort
    FROM TblQaidNo n
    JOIN TblQaid q ON n.QaidID=q.QaidID
    LEFT JOIN TblSheet s ON n.DocumentType=s.SheetID
    LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType
    WHERE ISNULL(n.ShiftID,0)=" & ShiftID & "
      AND q.TreeID IN (" & String.Join(",", TreeIDs) & ")
      AND q.Del<>1 AND n.Del<>1
      AND q.DocumentWait<>1 AND n.DocumentWait<>1
      AND NOT EXISTS (
            SELECT 1
            FROM TblUserShiftAccountClose ac
            WHERE ac.ShiftID=" & ShiftID & "
              AND ISNULL(ac.SettlementQaidID,0)=n.QaidID
              AND ISNULL(ac.SettlementTreeID,0)=q.TreeID
      )
)
" & OpeningRowsSql.ToString & "
UNION ALL
SELECT QaidID, DocumentNo, FormType_Number, DocumentTypeName, SheetName, DocumentID, DocumentDate, SaveTime, UserName, IDNumber, TreeName, Ma, Da,
       CAST(MovementMelsavel + CASE TreeID "

            ' The CASE adds each account's opening balance to its running MovementMelsavel. For
            ' example, an opening balance of -40 followed by Ma 100 and then Da 30 gives running
            ' sums of 100 and 70, and Melsavel of 60 and 30.
            For Each TreeID As String In TreeIDs
                Dim LongTreeID As Long = OBJ.ToDec(TreeID)
                Sql &= " WHEN " & LongTreeID & " THEN " & OBJ.ToDec(OpeningBalances(LongTreeID))
            Next

            ' Each account's lines are ordered by date and time, with RowSort breaking ties, and
            ' then by QaidID and IDNumber.
            Sql &= " ELSE 0 END AS decimal(18,3)) AS Melsavel,
       Note, TreeID, DocumentType, ShiftID, DocumentWait, QaidDon, RowSort
FROM AccountRows
ORDER BY TreeName, DocumentDate, SaveTime, RowSort, QaidID, IDNumber"

            Return SilaClassifiedStatementRows.ReadRunningRows(Sql, 60)
        Catch
            Return Dt
        End Try
    End Function

    ''' <summary>
    ''' Returns the statement for accounts whose AccountType is "Cash".
    ''' </summary>
    Private Function GetKhazenaData() As DataTable
        Return GetAccountStatementByType("Cash")
    End Function

End Class
