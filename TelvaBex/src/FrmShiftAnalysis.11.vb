' Builds the shift-analysis tables for settlement vouchers, bank and account movement, and
' hospital invoices, each from SQL text assembled around the selected shift. Values from form
' state such as SelectedShiftID, CurrentKhazenaID, CurrentCardKhazenaID, CurrentShiftRow and
' TreeDr pass through OBJ.ToDec and are then concatenated into the query. The ledger queries are
' read through SilaClassifiedStatementRows. In the statement queries an opening row with RowSort 0
' comes before ledger rows with RowSort 1. Hospital loading shares
' HospitalMovementSchemaWarningShown across its two failure paths, so after either path shows a
' message the other stays silent.
Imports DevExpress.XtraEditors

Partial Public Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns one row per matching voucher in the selected shift. A voucher matches when its sheet
    ''' has DocumentType 11 and its note or any undeleted line note contains one of the listed
    ''' keywords, or one of its lines posts to the shortage/surplus account. Lines are grouped by
    ''' QaidID, so each voucher's lines collapse into the summed amount columns. The string array
    ''' names those five columns for ReadDetailRows, so renaming one in the SELECT means renaming it
    ''' there as well.
    ''' </summary>
    Private Function GetSettlementData() As DataTable
        ' Both IDs are spliced into the SQL text, so they go through ToDec first and reach the
        ' query as numbers.
        Dim ShiftValue = OBJ.ToDec(SelectedShiftID, Nothing)
        ' CashierValue marks the cashier side of RemainingAmount. Every other account except the
        ' shortage/surplus one counts as a counter-account in DeliveredAmount and
        ' SettlementReceived.
        Dim CashierValue = OBJ.ToDec(CurrentKhazenaID, Nothing)
        ' Stays 0 when TreeDr is missing, lacks the column or fails to convert. The "0=0 OR"
        ' guards in the query then stop it from excluding any counter-account.
        Dim AjezFaiedTreeID As Decimal = 0
        Try
            If (TreeDr IsNot Nothing) AndAlso TreeDr.Table.Columns.Contains("TreeID_AjezFaied") Then
                AjezFaiedTreeID = CType(OBJ.ToDec(TreeDr("TreeID_AjezFaied"), Nothing), Decimal)
            End If
        Catch
        End Try

        ' Delivered and received sum only counter-account lines, skipping the cashier and the
        ' shortage/surplus account. RemainingAmount is cashier (da-ma) minus counter (ma-da) minus
        ' shortage/surplus (ma-da). For example, cashier da 100, counter ma 90 and shortage ma 10
        ' give 100-90-10 = 0.
        Return SilaClassifiedStatementRows.ReadDetailRows(
            "
SELECT n.QaidID,
       n.DocumentNo,
       s.DocumentType AS FormType_Number,
       ISNULL(dt.DocumentTypeName, s.SheetName) AS DocumentTypeName,
       s.SheetName,
       n.DocumentID,
       n.DocumentDate,
       CONVERT(varchar(8), n.SaveTime, 108) AS SaveTime,
       MAX(ISNULL((SELECT UserName FROM TblUser WHERE UserNo=n.SaveUser),N'')) AS UserName,
       SUM(CASE WHEN q.TreeID<>" & CashierValue & " AND (" & AjezFaiedTreeID & "=0 OR q.TreeID<>" & AjezFaiedTreeID & ") THEN ISNULL(q.ma,0) ELSE 0 END) AS DeliveredAmount,
       SUM(CASE WHEN q.TreeID<>" & CashierValue & " AND (" & AjezFaiedTreeID & "=0 OR q.TreeID<>" & AjezFaiedTreeID & ") THEN ISNULL(q.da,0) ELSE 0 END) AS SettlementReceived,
       SUM(CASE WHEN q.TreeID=" & AjezFaiedTreeID & " AND ISNULL(q.ma,0)<>0 THEN ISNULL(q.ma,0) ELSE 0 END) AS AjezAmount,
       SUM(CASE WHEN q.TreeID=" & AjezFaiedTreeID & " AND ISNULL(q.da,0)<>0 THEN ISNULL(q.da,0) ELSE 0 END) AS FaiedAmount,
       SUM(CASE WHEN q.TreeID=" & CashierValue & " THEN ISNULL(q.da,0)-ISNULL(q.ma,0) ELSE 0 END)
       - SUM(CASE WHEN q.TreeID<>" & CashierValue & " AND (" & AjezFaiedTreeID & "=0 OR q.TreeID<>" & AjezFaiedTreeID & ") THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END)
       - SUM(CASE WHEN q.TreeID=" & AjezFaiedTreeID & " THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END) AS RemainingAmount,
       MAX(CASE WHEN q.TreeID<>" & CashierValue & " AND q.TreeID<>" & AjezFaiedTreeID & " THEN (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=q.TreeID) ELSE N'' END) AS TreeName,
       MAX(CONVERT(nvarchar(4000), ISNULL(n.QaidNote, q.Note))) AS Note,
       n.DocumentType,
       n.ShiftID
FROM TblQaidNo n
JOIN TblQaid q ON n.QaidID=q.QaidID
JOIN TblSheet s ON n.DocumentType=s.SheetID
LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType
WHERE n.Del<>1 AND q.Del<>1
  AND n.DocumentWait<>1 AND q.DocumentWait<>1
  AND ISNULL(n.ShiftID,0)=" & ShiftValue & "
  AND s.DocumentType=11
  AND (
      ISNULL(n.QaidNote,N'') LIKE N'%تسوية%'
      OR ISNULL(n.QaidNote,N'') LIKE N'%تسويه%'
      OR EXISTS (
          SELECT 1 FROM TblQaid q2
          WHERE q2.QaidID=n.QaidID
            AND q2.Del<>1
            AND (
                q2.TreeID=" & AjezFaiedTreeID & "
                OR ISNULL(q2.Note,N'') LIKE N'%تسوية%'
                OR ISNULL(q2.Note,N'') LIKE N'%تسويه%'
                OR ISNULL(q2.Note,N'') LIKE N'%عجز%'
                OR ISNULL(q2.Note,N'') LIKE N'%زيادة%'
                OR ISNULL(q2.Note,N'') LIKE N'%زياده%'
            )
      )
  )
GROUP BY n.QaidID,
         n.DocumentNo,
         s.DocumentType,
         CONVERT(nvarchar(4000), ISNULL(n.QaidNote,N'')),
         ISNULL(dt.DocumentTypeName, s.SheetName),
         s.SheetName,
         n.DocumentID,
         n.DocumentDate,
         n.SaveTime,
         n.DocumentType,
         n.ShiftID
ORDER BY n.DocumentDate, n.SaveTime, n.QaidID",
            New String() {"DeliveredAmount", "SettlementReceived", "AjezAmount", "FaiedAmount", "RemainingAmount"},
            "DocumentTypeName",
            60)
    End Function

    ''' <summary>
    ''' Uses the same statement builder as GetKhazenaData, limited to shift accounts whose
    ''' AccountType is Bank. An unset shift, no matching accounts or any failure gives an empty
    ''' table.
    ''' </summary>
    Private Function GetBankMovementData() As DataTable
        Return GetAccountStatementByType("Bank")
    End Function

    ''' <summary>
    ''' Ledger rows cover every account posted in the shift, not only cash and card, and they leave
    ''' out settlement lines recorded in TblUserShiftAccountClose. Accounts outside AccountList get
    ''' no opening row, and OpeningMa gives them 0, so their Melsavel is only their own running
    ''' movement.
    ''' </summary>
    Private Function GetAccountMovementData() As DataTable
        Dim ShiftValue = OBJ.ToDec(SelectedShiftID, Nothing)
        Dim CashValue = OBJ.ToDec(CurrentKhazenaID, Nothing)
        Dim CardValue = OBJ.ToDec(CurrentCardKhazenaID, Nothing)
        Dim OpeningCash As Decimal = 0D
        Dim OpeningBank As Decimal = 0D
        ' Each opening amount stays 0 when there is no shift row or its table lacks the column.
        ' The account's running balance then starts from its first movement.
        If CurrentShiftRow IsNot Nothing AndAlso CurrentShiftRow.Table.Columns.Contains("OpeningCash") Then
            OpeningCash = CType(OBJ.ToDec(CurrentShiftRow("OpeningCash"), Nothing), Decimal)
        End If
        If CurrentShiftRow IsNot Nothing AndAlso CurrentShiftRow.Table.Columns.Contains("OpeningBank") Then
            OpeningBank = CType(OBJ.ToDec(CurrentShiftRow("OpeningBank"), Nothing), Decimal)
        End If
        ' AccountList feeds the IN list of the opening-row select over TblTree, so an opening row
        ' appears only for IDs that exist there. The cash ID is always included, even when it is
        ' 0.
        Dim AccountList As String = CashValue.ToString()
        ' Card is added only when set and distinct from cash, so an account never gets two opening
        ' rows.
        If CardValue <> 0 AndAlso CardValue <> CashValue Then AccountList &= "," & CardValue
        ' Used when the shift row has no open date or time. The opening row is then dated today at
        ' midnight.
        Dim OpeningDate As String = Format(Now, "yyyy-MM-dd")
        Dim OpeningTime As String = "00:00:00"
        ' Unlike the opening amounts, OpenDate and OpenTime are read without a Columns.Contains
        ' check, so the shift row's table must carry both columns whenever CurrentShiftRow is set.
        If CurrentShiftRow IsNot Nothing AndAlso Not IsDBNull(CurrentShiftRow("OpenDate")) Then
            OpeningDate = Format(CType(CurrentShiftRow("OpenDate"), Date), "yyyy-MM-dd")
        End If
        ' The opening row's date and time are for display only. The final ORDER BY puts RowSort
        ' before DocumentDate, so within each TreeNum and name the opening row sorts first
        ' whatever these values are.
        If CurrentShiftRow IsNot Nothing AndAlso Not IsDBNull(CurrentShiftRow("OpenTime")) Then
            OpeningTime = FormatShiftTimeForSql(CurrentShiftRow("OpenTime"))
        End If
        ' Uses alias q inside the CTE. RunningMa below is the same expression with alias t for the
        ' opening-row select, so the two must stay identical.
        Dim OpeningMa = "CASE WHEN q.TreeID=" & CashValue & " THEN " & OBJ.ToDec(OpeningCash, Nothing) & " " &
                        "WHEN q.TreeID=" & CardValue & " THEN " & OBJ.ToDec(OpeningBank, Nothing) & " ELSE 0 END"
        ' RunningMa fills Ma, Da and Melsavel of the opening row. A value of 0 or more goes to Ma
        ' and a negative one goes to Da as its absolute value, so an opening bank of -40 gives Ma
        ' 0, Da 40 and Melsavel -40. If the card ID equals the cash ID, the first WHEN matches, so
        ' the cash amount is used.
        Dim RunningMa = "CASE WHEN t.TreeID=" & CashValue & " THEN " & OBJ.ToDec(OpeningCash, Nothing) & " " &
                        "WHEN t.TreeID=" & CardValue & " THEN " & OBJ.ToDec(OpeningBank, Nothing) & " ELSE 0 END"
        ' Each account's running balance starts from its opening amount. For example, opening cash
        ' 500, then a line with ma 200 and da 50, gives Melsavel 650.
        Return SilaClassifiedStatementRows.ReadRunningRows(
            "
WITH AccountRows AS (
    SELECT n.QaidID,
           n.DocumentNo,
           ISNULL(s.DocumentType,0) AS FormType_Number,
           ISNULL(dt.DocumentTypeName, s.SheetName) AS DocumentTypeName,
           s.SheetName,
           n.DocumentID,
           n.DocumentDate,
           CONVERT(varchar(8), n.SaveTime, 108) AS SaveTime,
           q.IDNumber,
           q.TreeID,
           COALESCE(NULLIF(CONVERT(nvarchar(100), t.TreeNum), N''), N'') AS TreeNum,
           COALESCE(NULLIF(CONVERT(nvarchar(300), t.TreeName), N''), N'') AS TreeNameOnly,
           ISNULL(p.TreeID,0) AS ParentTreeID,
           COALESCE(NULLIF(CONVERT(nvarchar(100), p.TreeNum), N''), N'') AS ParentTreeNum,
           COALESCE(NULLIF(CONVERT(nvarchar(300), p.TreeName), N''), N'') AS ParentTreeName,
           (COALESCE(NULLIF(CONVERT(nvarchar(100), t.TreeNum), N''), N'') + N'-' + COALESCE(NULLIF(CONVERT(nvarchar(300), t.TreeName), N''), N'')) AS TreeName,
           ISNULL((SELECT UserName FROM TblUser WHERE UserNo=n.SaveUser),N'') AS UserName,
           CAST(ISNULL(q.ma,0) AS decimal(38,3)) AS Ma,
           CAST(ISNULL(q.da,0) AS decimal(38,3)) AS Da,
           CAST(" & OpeningMa & " +
                SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) OVER (
                    PARTITION BY q.TreeID
                    ORDER BY n.DocumentDate, n.SaveTime, q.QaidID, q.IDNumber
                    ROWS UNBOUNDED PRECEDING
                ) AS decimal(38,3)) AS Melsavel,
           CONVERT(nvarchar(4000), ISNULL(q.Note, ISNULL(n.QaidNote,N''))) AS Note,
           n.DocumentType,
           n.ShiftID,
           n.DocumentWait,
           n.QaidDon,
           1 AS RowSort
    FROM TblQaidNo n
    JOIN TblQaid q ON n.QaidID=q.QaidID
    LEFT JOIN TblSheet s ON n.DocumentType=s.SheetID
    LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType
    LEFT JOIN TblTree t ON t.TreeID=q.TreeID
    LEFT JOIN TblTree p ON p.TreeID=t.TreeParentID
    WHERE ISNULL(n.ShiftID,0)=" & ShiftValue & "
      AND n.Del<>1 AND q.Del<>1
      AND NOT EXISTS (
            SELECT 1
            FROM TblUserShiftAccountClose ac
            WHERE ac.ShiftID=" & ShiftValue & "
              AND ISNULL(ac.SettlementQaidID,0)=n.QaidID
              AND ISNULL(ac.SettlementTreeID,0)=q.TreeID
      )
)
SELECT ISNULL(p.TreeID,0) AS ParentTreeID,
       COALESCE(NULLIF(CONVERT(nvarchar(100), p.TreeNum), N''), N'') AS ParentTreeNum,
       COALESCE(NULLIF(CONVERT(nvarchar(300), p.TreeName), N''), N'') AS ParentTreeName,
       t.TreeID,
       COALESCE(NULLIF(CONVERT(nvarchar(100), t.TreeNum), N''), N'') AS TreeNum,
       COALESCE(NULLIF(CONVERT(nvarchar(300), t.TreeName), N''), N'') AS TreeNameOnly,
       0 AS QaidID,
       N'' AS DocumentNo,
       0 AS FormType_Number,
       N'رصيد سابق / افتتاح الوردية' AS DocumentTypeName,
       N'افتتاح الوردية' AS SheetName,
       0 AS DocumentID,
       CAST('" & OpeningDate & "' AS date) AS DocumentDate,
       '" & OpeningTime & "' AS SaveTime,
       0 AS IDNumber,
       COALESCE(NULLIF(CONVERT(nvarchar(100), t.TreeNum), N''), N'') + N'-' + COALESCE(NULLIF(CONVERT(nvarchar(300), t.TreeName), N''), N'') AS TreeName,
       ISNULL((SELECT TOP(1) UserName FROM TblUserShift WHERE ShiftID=" & ShiftValue & "),N'') AS UserName,
       CAST(CASE WHEN (" & RunningMa & ")>=0
                 THEN (" & RunningMa & ")
                 ELSE 0
            END AS decimal(38,3)) AS Ma,
       CAST(CASE WHEN (" & RunningMa & ")<0
                 THEN ABS(" & RunningMa & ")
                 ELSE 0
            END AS decimal(38,3)) AS Da,
       CAST(" & RunningMa & " AS decimal(38,3)) AS Melsavel,
       N'رصيد سابق / افتتاح الوردية' AS Note,
       0 AS DocumentType,
       " & ShiftValue & " AS ShiftID,
       0 AS DocumentWait,
       0 AS QaidDon,
       0 AS RowSort
FROM TblTree t
LEFT JOIN TblTree p ON p.TreeID=t.TreeParentID
WHERE t.TreeID IN (" & AccountList & ")
UNION ALL
SELECT ParentTreeID,
       ParentTreeNum,
       ParentTreeName,
       TreeID,
       TreeNum,
       TreeNameOnly,
       QaidID,
       DocumentNo,
       FormType_Number,
       DocumentTypeName,
       SheetName,
       DocumentID,
       DocumentDate,
       SaveTime,
       IDNumber,
       TreeName,
       UserName,
       Ma,
       Da,
       Melsavel,
       Note,
       DocumentType,
       ShiftID,
       DocumentWait,
       QaidDon,
       RowSort
FROM AccountRows
ORDER BY TreeNum, TreeNameOnly, RowSort, DocumentDate, SaveTime, QaidID, IDNumber",
            60)
    End Function

    ''' <summary>
    ''' Merges the shift's service invoices and surgeries with UNION ALL, which pairs columns by
    ''' position, so both selects must keep the same column count and order. Results sort by the
    ''' kind text, then by document number descending.
    ''' </summary>
    Private Function GetHospitalMovementData() As DataTable
        ' Returns an empty table with no columns whenever hospital data is unavailable or
        ' unreadable.
        If Not VelratoModuleAccessService.ScopeAvailable("Hospital") Then Return New DataTable
        ' The shift ID is spliced into both WHERE clauses as a number.
        Dim ShiftValue = OBJ.ToDec(SelectedShiftID, Nothing)
        ' Both invoice tables need a ShiftID column before the query can be run.
        If Not VelratoHospitalShiftGuard.ShiftColumnExists("TblKhedma") OrElse Not VelratoHospitalShiftGuard.ShiftColumnExists("TblAlamalyat") Then
            ' HospitalMovementSchemaWarningShown is also set in the catch below. Once either
            ' message has appeared, neither path shows one again while the flag stays True.
            If Not HospitalMovementSchemaWarningShown Then
                HospitalMovementSchemaWarningShown = True
                XtraMessageBox.Show("بيانات حركة المستشفى للورديات غير متاحة حتى تكتمل ترقية قاعدة البيانات.", "حركة المستشفى", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            Return New DataTable
        End If
        ' The default supplies both columns as zero constants, so the column list is the same
        ' whether or not the split columns exist. The trailing comma is needed because the query
        ' continues with Alkhasm right after this text.
        Dim SplitSelect = " CAST(0 AS decimal(18,3)) AS CashAmount, CAST(0 AS decimal(18,3)) AS CardAmount, "
        ' A failed check is treated as "no split columns", so cash and card show as zero instead
        ' of stopping the load.
        Try
            ' When this returns True, each service invoice's HospitalCashAmount and
            ' HospitalCardAmount replace the zero constants, with NULL read as 0. Surgery rows
            ' keep zeros either way.
            If VelratoHospitalSettlement.SplitColumnsExist(OBJ.SQLconn) Then
                SplitSelect = " ISNULL(k.HospitalCashAmount,0) AS CashAmount, ISNULL(k.HospitalCardAmount,0) AS CardAmount, "
            End If
        Catch
        End Try
        ' Surgery rows always carry zero cash, card and discount. Service net is Total minus
        ' discount, for example 300-50 = 250.
        Dim cmd As String = "
SELECT N'فاتورة خدمة' AS DocumentKind,
       k.FatoraID AS DocumentNo,
       k.SaveDate,
       CONVERT(varchar(8), k.SaveTime, 108) AS SaveTime,
       ISNULL(k.VisitType,N'') AS VisitType,
       ISNULL(k.VisitFatra,N'') AS VisitFatra,
       (SELECT TOP(1) SickName FROM TblSick s WHERE s.SickNo=k.SickNo) AS SickName,
       (SELECT TOP(1) EiadaName FROM TblEiada e WHERE e.EiadaNo=k.EiadaNo) AS EiadaName,
       (SELECT TOP(1) DocName FROM TblDoctor d WHERE d.DocNo=k.DocNo) AS DocName,
       (SELECT TOP(1) ComName FROM TblCompany c WHERE c.ComNo=k.ComNo) AS ComName,
       (SELECT TOP(1) UserName FROM TblUser u WHERE u.UserNo=k.SaveUser) AS SaveUserName,
       " & SplitSelect & "
       ISNULL(k.Alkhasm,0) AS Alkhasm,
       ISNULL(k.Total,0) - ISNULL(k.Alkhasm,0) AS Alsafy,
       ISNULL(k.TotalAlmadfo,0) AS Almadfo
FROM TblKhedma k
WHERE ISNULL(k.Del,0)<>1
  AND ISNULL(k.ShiftID,0)=" & ShiftValue & "
UNION ALL
SELECT N'عملية جراحية' AS DocumentKind,
       a.AmalyaNo AS DocumentNo,
       a.SaveDate,
       CONVERT(varchar(8), a.SaveTime, 108) AS SaveTime,
       N'' AS VisitType,
       N'' AS VisitFatra,
       (SELECT TOP(1) SickName FROM TblSick s WHERE s.SickNo=a.SickNo) AS SickName,
       (SELECT TOP(1) EiadaName FROM TblEiada e WHERE e.EiadaNo=a.EiadaNo) AS EiadaName,
       (SELECT TOP(1) DocName FROM TblDoctor d WHERE d.DocNo=(SELECT TOP(1) h.DocNo FROM TblAlamalyatHaraka h WHERE h.AmalyaNo=a.AmalyaNo AND ISNULL(h.Del,0)<>1 ORDER BY h.IDNumber)) AS DocName,
       N'' AS ComName,
       (SELECT TOP(1) UserName FROM TblUser u WHERE u.UserNo=a.SaveUser) AS SaveUserName,
       CAST(0 AS decimal(18,3)) AS CashAmount,
       CAST(0 AS decimal(18,3)) AS CardAmount,
       CAST(0 AS decimal(18,3)) AS Alkhasm,
       ISNULL(a.Alqema,0) AS Alsafy,
       ISNULL(a.Almadfo,0) AS Almadfo
FROM TblAlamalyat a
WHERE ISNULL(a.Del,0)<>1
  AND ISNULL(a.ShiftID,0)=" & ShiftValue & "
ORDER BY DocumentKind, DocumentNo DESC"
        ' Any exception from running the query lands in the catch, so a failure here never reaches
        ' the caller.
        Try
            Return OBJ.GetDataTable(cmd)
        Catch ex As Exception
            ' An exception here is reported once and then returns empty, so a repeated refresh
            ' does not raise repeated dialogs.
            If Not HospitalMovementSchemaWarningShown Then
                HospitalMovementSchemaWarningShown = True
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر قراءة حركة المستشفى للوردية.", ex, "FrmShiftAnalysis.GetHospitalMovementData", Me,
                                                           "تعذر قراءة حركة المستشفى للوردية: " & ex.Message,
                                                           MessageBoxIcon.Exclamation, "")
            End If
            ' Like the early exits, this returns a table with no columns, so callers must handle
            ' an empty result that has no columns.
            Return New DataTable
        End Try
    End Function

End Class
