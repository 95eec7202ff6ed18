' Shift bookkeeping helpers built on TblUserShift and the document tables: ending a user's shift
' membership, finding a user's latest shift and its number, previewing the next monthly shift
' number, counting unapproved documents before a shift is locked, finding the shift's card cash
' account, and computing account totals for a shift. Most public functions call EnsureShiftSchema
' first. They catch every exception and return a neutral value instead: False, 0, an empty string,
' an empty table or Nothing. A user number of -1 means the current User. SQL is built by
' concatenating numeric values that first pass through OBJ.ToDec.
Imports Newtonsoft.Json
Imports System.Text
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web.Script.Serialization

Partial Public Module SilaShiftService
    ''' <summary>
    ''' Closes every open membership row of the user (MemberStatus NULL or 0) by setting status 1
    ''' and stamping the leave and edit date and time, with the current user as editor. A zero user
    ''' number returns True without touching the table, because there is nothing to leave. Success
    ''' means OBJ.SqlCommand returned a blank string.
    ''' </summary>
    Public Function LeaveJoinedShiftIfNeeded(Optional ByVal userNo As Long = -1) As Boolean
        Try
            EnsureShiftSchema()
            If userNo = -1 Then
                userNo = OBJ.ToDec(User)
            End If
            If OBJ.ToDec(userNo) = 0 Then Return True

            Dim cmand = "UPDATE TblUserShiftMember SET MemberStatus=1, LeaveDate='" & Format(Now, "yyyy-MM-dd") & "', LeaveTime='" & Format(Now, "HH:mm:ss") & "', EditUser=" & OBJ.ToDec(User) & ", " & "EditDate='" & Format(Now, "yyyy-MM-dd") & "', " & "EditTime='" & Format(Now, "HH:mm:ss") & "' " & "WHERE UserNo=" & OBJ.ToDec(userNo) & " AND ISNULL(MemberStatus,0)=0"
            Return OBJ.SqlCommand(cmand).Trim = ""
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns the user's highest ShiftID, or 0 when there is no user, no shift or an error.
    ''' </summary>
    Public Function GetLastShiftID(Optional ByVal userNo As Long = -1) As Long
        Try
            EnsureShiftSchema()
            If userNo = -1 Then
                userNo = OBJ.ToDec(User)
            End If
            If userNo = 0 Then Return 0
            Return OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) ShiftID FROM TblUserShift WHERE UserNo=" & userNo & " ORDER BY ShiftID DESC", "ShiftID"))
        Catch
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Falls back to the ID as text when ShiftNo is blank or the lookup fails, so shift 57 with no
    ''' ShiftNo gives "57". An ID of zero gives "".
    ''' </summary>
    Public Function GetShiftNo(ByVal shiftID As Long) As String
        Try
            EnsureShiftSchema()
            If OBJ.ToDec(shiftID) = 0 Then Return ""
            Dim shiftNo = Convert.ToString(OBJ.GetValue("SELECT ShiftNo FROM TblUserShift WHERE ShiftID=" & OBJ.ToDec(shiftID), "ShiftNo")).Trim()
            If shiftNo = "" Then shiftNo = OBJ.ToDec(shiftID).ToString()
            Return shiftNo
        Catch
            Return OBJ.ToDec(shiftID).ToString()
        End Try
    End Function

    ''' <summary>
    ''' Only computes the number and stores nothing, so repeated calls return the same preview until
    ''' a shift row is added.
    ''' </summary>
    Public Function GetNextShiftNoPreview(Optional ByVal userNo As Long = -1) As String
        Try
            EnsureShiftSchema()
            If userNo = -1 Then
                userNo = OBJ.ToDec(User)
            End If
            Return BuildNextShiftNo(userNo)
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Builds the number as yyyyMM-userNo-NNN, where NNN is one more than the user's shifts in the
    ''' current month, padded to three digits. A shift counts if its OpenDate, else SaveDate, else
    ''' today falls in this month, or if its ShiftNo already has the prefix. For example, user 14
    ''' with two shifts this month gets "&lt;yyyyMM&gt;-14-003". Counts above 999 are not cut, so
    ''' the next one prints as "1000".
    ''' </summary>
    Private Function BuildNextShiftNo(ByVal userNo As Long) As String
        If OBJ.ToDec(userNo) = 0 Then
            userNo = OBJ.ToDec(User)
        End If
        Dim yearMonth = Format(Now, "yyyyMM")
        Dim prefix = yearMonth & "-" & OBJ.ToDec(userNo).ToString() & "-"
        Dim nextNo = OBJ.ToDec(OBJ.GetValue(
            "SELECT COUNT(*) + 1 AS NextNo " &
            "FROM TblUserShift " &
            "WHERE UserNo=" & OBJ.ToDec(userNo) & " " &
            "AND (CONVERT(nvarchar(6), ISNULL(OpenDate, ISNULL(SaveDate, GETDATE())), 112)=N'" & yearMonth & "' OR ShiftNo LIKE N'" & prefix & "%')", "NextNo"))
        ' Guards against a zero or failed count so numbering starts at 001.
        If nextNo <= 0 Then nextNo = 1
        Return prefix & CInt(nextNo).ToString("000")
    End Function
    ''' <summary>
    ''' Returns an empty table for a zero ID, a null result or an error, so callers only need to
    ''' check Rows.Count.
    ''' </summary>
    Public Function GetShiftPendingDocumentCounts(ByVal shiftID As Long) As DataTable
        Try
            EnsureShiftSchema()
            If OBJ.ToDec(shiftID) = 0 Then Return New DataTable()

            Dim result = OBJ.GetDataTable(BuildShiftPendingDocumentsSql(SqlNumber(shiftID)))
            If result Is Nothing Then Return New DataTable()
            Return result
        Catch
            Return New DataTable()
        End Try
    End Function
    ''' <summary>
    ''' Counts documents in the shift that are not deleted and have DocumentWait=1, from three
    ''' sources: TblFatora, TblEsal and TblQaidNo. A TblQaidNo row is skipped when a TblFatora or
    ''' TblEsal row in the same shift has the same document ID and type, so one document is not
    ''' counted twice. Rows are grouped by type name (falling back to the sheet name) and by sheet
    ''' name (falling back to an Arabic "no book" label), then summed across the three sources.
    ''' shiftExpression is inserted raw in five places, so it must be a SQL numeric literal.
    ''' </summary>
    Private Function BuildShiftPendingDocumentsSql(ByVal shiftExpression As String) As String
        Return "
WITH PendingRows AS (
    SELECT ISNULL(dt.DocumentTypeName, s.SheetName) AS DocumentTypeName,
           ISNULL(s.SheetName, N'بدون دفتر') AS SheetName,
           COUNT(*) AS PendingCount
    FROM TblFatora a
    LEFT JOIN TblSheet s ON a.DocumentType=s.SheetID
    LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType
    WHERE a.ShiftID=" & shiftExpression & " AND ISNULL(a.Del,0)<>1 AND ISNULL(a.DocumentWait,0)=1
    GROUP BY ISNULL(dt.DocumentTypeName, s.SheetName), ISNULL(s.SheetName, N'بدون دفتر')

    UNION ALL

    SELECT ISNULL(dt.DocumentTypeName, s.SheetName) AS DocumentTypeName,
           ISNULL(s.SheetName, N'بدون دفتر') AS SheetName,
           COUNT(*) AS PendingCount
    FROM TblEsal a
    LEFT JOIN TblSheet s ON a.DocumentType=s.SheetID
    LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType
    WHERE a.ShiftID=" & shiftExpression & " AND ISNULL(a.Del,0)<>1 AND ISNULL(a.DocumentWait,0)=1
    GROUP BY ISNULL(dt.DocumentTypeName, s.SheetName), ISNULL(s.SheetName, N'بدون دفتر')

    UNION ALL

    SELECT ISNULL(dt.DocumentTypeName, s.SheetName) AS DocumentTypeName,
           ISNULL(s.SheetName, N'بدون دفتر') AS SheetName,
           COUNT(*) AS PendingCount
    FROM TblQaidNo n
    LEFT JOIN TblSheet s ON n.DocumentType=s.SheetID
    LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType
    WHERE n.ShiftID=" & shiftExpression & " AND ISNULL(n.Del,0)<>1 AND ISNULL(n.DocumentWait,0)=1
      AND NOT EXISTS (SELECT 1 FROM TblFatora f WHERE f.ShiftID=" & shiftExpression & " AND f.FatoraID=n.DocumentID AND f.DocumentType=n.DocumentType)
      AND NOT EXISTS (SELECT 1 FROM TblEsal e WHERE e.ShiftID=" & shiftExpression & " AND e.EsalID=n.DocumentID AND e.DocumentType=n.DocumentType)
    GROUP BY ISNULL(dt.DocumentTypeName, s.SheetName), ISNULL(s.SheetName, N'بدون دفتر')
)
SELECT DocumentTypeName, SheetName, SUM(PendingCount) AS PendingCount
FROM PendingRows
GROUP BY DocumentTypeName, SheetName
ORDER BY DocumentTypeName, SheetName"
    End Function
    ''' <summary>
    ''' An empty string means the shift has no pending documents.
    ''' </summary>
    Public Function BuildShiftPendingDocumentsMessage(ByVal shiftID As Long) As String
        Return FormatShiftPendingDocumentsMessage(GetShiftPendingDocumentCounts(shiftID))
    End Function
    ''' <summary>
    ''' Builds an Arabic prompt. A header says unapproved pending movements exist in the shift,
    ''' followed by one line per group with its count, document type and book. The footer explains
    ''' that Yes checks and shows the pending movements without locking, and No skips the warning
    ''' and finishes locking the shift.
    ''' </summary>
    Private Function FormatShiftPendingDocumentsMessage(ByVal dt As DataTable) As String
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return ""
        Dim sb As New StringBuilder()
        sb.AppendLine("يوجد حركات معلقة غير معتمدة داخل الوردية:")
        sb.AppendLine()
        For Each r As DataRow In dt.Rows
            Dim documentType = Convert.ToString(r("DocumentTypeName")).Trim()
            Dim sheetName = Convert.ToString(r("SheetName")).Trim()
            Dim pendingCount = OBJ.ToDec(r("PendingCount"))
            sb.Append("العدد: [ ").Append(OBJ.ToDec(pendingCount, "n0")).Append(" ]")
            If documentType <> "" Then sb.Append("  نوع المستند: [ ").Append(documentType).Append(" ]")
            ' The book name is left out when it equals the type name, which happens whenever the
            ' type name fell back to the sheet name.
            If sheetName <> "" AndAlso sheetName <> documentType Then sb.Append("  الدفتر: [ ").Append(sheetName).Append(" ]")
            sb.AppendLine()
        Next
        sb.AppendLine()
        sb.AppendLine("نعم = التحقق وعرض الحركات المعلقة بدون قفل الوردية.")
        sb.AppendLine("لا = تخطي التحذير وإكمال قفل الوردية.")
        Return sb.ToString()
    End Function
    ''' <summary>
    ''' Returns the first matching row, or Nothing when it is missing or the query fails. Callers
    ''' check for optional columns with Columns.Contains.
    ''' </summary>
    Public Function GetShiftRow(ByVal shiftID As Long) As DataRow
        Try
            EnsureShiftSchema()
            Dim dt = OBJ.GetDataTable("SELECT * FROM TblUserShift WHERE ShiftID=" & OBJ.ToDec(shiftID))
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
            Return dt.Rows(0)
        Catch
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' The balance is the sum of ma minus da over the account's TblQaid rows that are neither
    ''' waiting nor deleted. A zero ID or an error gives 0.
    ''' </summary>
    Public Function GetTreeBalance(ByVal treeID As Long) As Decimal
        Try
            If OBJ.ToDec(treeID) = 0 Then Return 0
            Return OBJ.ToDec(OBJ.GetValue("SELECT ISNULL(SUM(ma-da),0) AS TreeMelsavel FROM TblQaid WHERE TreeID=" & OBJ.ToDec(treeID) & " AND DocumentWait<>1 AND Del<>1", "TreeMelsavel"))
        Catch
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Reads the shortage/surplus account from TreeDr only if that column exists, otherwise 0.
    ''' GetShiftAccountOperatingTotals uses it to recognise settlement entries.
    ''' </summary>
    Private Function GetAjezFaiedTreeID() As Decimal
        Try
            If TreeDr IsNot Nothing AndAlso TreeDr.Table.Columns.Contains("TreeID_AjezFaied") Then
                Return OBJ.ToDec(TreeDr("TreeID_AjezFaied"))
            End If
        Catch
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Tries three sources in order. First the shift's own CardKhazenaID. Then the card account of
    ''' the shift's user from GetUserCardKhazenaID. Last, TreeID_Card from the shift's newest
    ''' non-deleted TblFatora row (highest FatoraID) that has both a card account and a card amount.
    ''' Returns 0 when none of them gives a value.
    ''' </summary>
    Public Function GetShiftCardKhazenaID(ByVal shiftID As Long) As Long
        Try
            EnsureShiftSchema()
            If OBJ.ToDec(shiftID) = 0 Then Return 0

            Dim dr = GetShiftRow(shiftID)
            If dr IsNot Nothing Then
                If dr.Table.Columns.Contains("CardKhazenaID") AndAlso OBJ.ToDec(dr("CardKhazenaID")) <> 0 Then
                    Return OBJ.ToDec(dr("CardKhazenaID"))
                End If
                If dr.Table.Columns.Contains("UserNo") Then
                    Dim userCardBox = GetUserCardKhazenaID(OBJ.ToDec(dr("UserNo")))
                    If userCardBox <> 0 Then Return userCardBox
                End If
            End If

            Dim cmand = "SELECT TOP(1) TreeID_Card FROM TblFatora WHERE Del<>1 AND ISNULL(ShiftID,0)=" & OBJ.ToDec(shiftID) & " AND ISNULL(TreeID_Card,0)<>0 AND ISNULL(FatoraAlmadfoCard,0)<>0 " & "ORDER BY FatoraID DESC"
            Return OBJ.ToDec(OBJ.GetValue(cmand, "TreeID_Card"))
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' A stored CardKhazenaName wins; otherwise the display name of the card account resolved above
    ''' is used.
    ''' </summary>
    Public Function GetShiftCardKhazenaName(ByVal shiftID As Long) As String
        Try
            Dim dr = GetShiftRow(shiftID)
            If dr IsNot Nothing AndAlso dr.Table.Columns.Contains("CardKhazenaName") AndAlso Convert.ToString(dr("CardKhazenaName")).Trim <> "" Then Return Convert.ToString(dr("CardKhazenaName")).Trim
            Return GetTreeDisplayName(GetShiftCardKhazenaID(shiftID))
        Catch
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Writes the debit (ma) and credit (da) sums for one account's entries in the shift. It leaves
    ''' out settlement entries and entries already recorded for this shift and account in
    ''' TblUserShiftAccountClose. Both outputs are set to 0 first, so an early exit or an error
    ''' still leaves them at 0.
    ''' </summary>
    Private Sub GetShiftAccountOperatingTotals(ByVal shiftID As Long, ByVal treeID As Long, ByRef operatingDebit As Decimal, ByRef operatingCredit As Decimal)
        operatingDebit = 0
        operatingCredit = 0
        Try
            If OBJ.ToDec(shiftID) = 0 OrElse OBJ.ToDec(treeID) = 0 Then Return
            Dim ajezFaiedTreeID As Decimal = GetAjezFaiedTreeID()
            ' An entry counts as settlement if its sheet has document type 12. A type 11 entry
            ' also counts if its header note contains either spelling of "settlement", or if any
            ' line of the same entry posts to the shortage/surplus account or has a note with
            ' settlement, shortage or surplus words. If that account ID is 0, the account test
            ' only matches TreeID 0. Example: a plain entry with ma 100 and da 0 adds 100 to
            ' OperatingDebit, while a type 12 entry with the same amounts adds nothing.
            Dim cmand = "
WITH MovementRows AS (
    SELECT ISNULL(q.ma,0) AS Ma,
           ISNULL(q.da,0) AS Da,
           CASE
               WHEN ISNULL(s.DocumentType,0)=12 THEN 1
               WHEN ISNULL(s.DocumentType,0)=11 AND (
                    ISNULL(n.QaidNote,N'') LIKE N'%تسوية%'
                    OR ISNULL(n.QaidNote,N'') LIKE N'%تسويه%'
                    OR EXISTS (
                        SELECT 1
                        FROM TblQaid q2
                        WHERE q2.QaidID=n.QaidID
                          AND q2.Del<>1
                          AND (
                              q2.TreeID=" & ajezFaiedTreeID & "
                              OR ISNULL(q2.Note,N'') LIKE N'%تسوية%'
                              OR ISNULL(q2.Note,N'') LIKE N'%تسويه%'
                              OR ISNULL(q2.Note,N'') LIKE N'%عجز%'
                              OR ISNULL(q2.Note,N'') LIKE N'%زيادة%'
                              OR ISNULL(q2.Note,N'') LIKE N'%زياده%'
                          )
                    )
               ) THEN 1
               ELSE 0
           END AS IsSettlement
    FROM TblQaid q
    JOIN TblQaidNo n ON q.QaidID=n.QaidID
    LEFT JOIN TblSheet s ON n.DocumentType=s.SheetID
    WHERE ISNULL(n.ShiftID,0)=" & OBJ.ToDec(shiftID) & "
      AND q.TreeID=" & OBJ.ToDec(treeID) & "
      AND q.Del<>1 AND n.Del<>1
      AND NOT EXISTS (
            SELECT 1
            FROM TblUserShiftAccountClose ac
            WHERE ac.ShiftID=" & OBJ.ToDec(shiftID) & "
              AND ISNULL(ac.SettlementQaidID,0)=n.QaidID
              AND ISNULL(ac.SettlementTreeID,0)=q.TreeID
      )
)
SELECT ISNULL(SUM(CASE WHEN IsSettlement=0 THEN Ma ELSE 0 END),0) AS OperatingDebit,
       ISNULL(SUM(CASE WHEN IsSettlement=0 THEN Da ELSE 0 END),0) AS OperatingCredit
FROM MovementRows"
            Dim dt = OBJ.GetDataTable(cmand)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                operatingDebit = OBJ.ToDec(dt.Rows(0)("OperatingDebit"))
                operatingCredit = OBJ.ToDec(dt.Rows(0)("OperatingCredit"))
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' The opening balance sums ma minus da over approved, non-deleted entries dated before the
    ''' shift's OpenDate, or on that date with a save time before its open time; a missing time
    ''' counts as midnight. If the shift row does not exist, the join matches nothing and the result
    ''' is 0.
    ''' </summary>
    Private Function GetTreeBalanceBeforeShift(ByVal shiftID As Long, ByVal treeID As Long) As Decimal
        Try
            If OBJ.ToDec(shiftID) = 0 OrElse OBJ.ToDec(treeID) = 0 Then Return 0
            Dim cmand = "
SELECT ISNULL(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)),0) AS TreeMelsavel
FROM TblQaid q
JOIN TblQaidNo n ON q.QaidID=n.QaidID
JOIN TblUserShift s ON s.ShiftID=" & OBJ.ToDec(shiftID) & "
WHERE q.TreeID=" & OBJ.ToDec(treeID) & "
  AND q.Del<>1 AND n.Del<>1
  AND q.DocumentWait<>1 AND n.DocumentWait<>1
  AND (
        n.DocumentDate < s.OpenDate
        OR (n.DocumentDate = s.OpenDate AND ISNULL(n.SaveTime,'00:00:00') < ISNULL(s.OpenTime,'00:00:00'))
      )"
            Return OBJ.ToDec(OBJ.GetValue(cmand, "TreeMelsavel"))
        Catch
            Return 0
        End Try
    End Function
End Module
