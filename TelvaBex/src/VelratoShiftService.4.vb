' Builds the per-account closing sheet for one shift. A DataTable with a fixed schema is created
' first. One SQL Server batch then finds every cash and bank account the shift used and computes
' its figures. A loop copies each result row into the table, deriving the book balance and
' splitting the difference into shortage and excess. The SQL gets its tree roots and default
' settlement accounts from GetSystemTreeID and its adjustment account from GetAjezFaiedTreeID,
' splicing each number in through SqlNumber. Saved close rows with CloseStatus 1 supply accounts,
' saved counts and settlement choices, and they keep an already posted settlement entry out of the
' operating totals.
Imports System.Data

Partial Public Module SilaShiftService

    ''' <summary>
    ''' Returns one row per cash or bank account touched by the shift, with book figures and any
    ''' saved closing count. The result is ordered with cash first, then by account name.
    ''' </summary>
    Public Function GetShiftAccountCloseRows(shiftID As Int64) As DataTable
        ' This runs before the shiftID check, so it is called even for a shift of 0 that then
        ' returns no rows.
        EnsureShiftSchema()

        ' Every exit returns this table, so callers always get these columns even when there is no
        ' data.
        Dim rowsTable As New DataTable("ShiftAccountClose")
        ' Holds 0, not DBNull, when the account has no saved close, because the SQL wraps the join
        ' column in ISNULL.
        rowsTable.Columns.Add("ShiftAccountCloseID", GetType(Int64))
        rowsTable.Columns.Add("ShiftID", GetType(Int64))
        ' Together with TreeID this identifies a row, since GroupedAccounts groups by AccountType
        ' and TreeID. The same tree can therefore appear once as Cash and once as Bank.
        rowsTable.Columns.Add("AccountType", GetType(String))
        rowsTable.Columns.Add("AccountTypeName", GetType(String))
        ' Never 0 in the output, because both the SQL and the loop drop rows without an account.
        rowsTable.Columns.Add("TreeID", GetType(Int64))
        rowsTable.Columns.Add("TreeName", GetType(String))
        ' Set to 0 by the loop when the chosen settlement account fails the validity check, even
        ' if the SQL produced a value.
        rowsTable.Columns.Add("SettlementTreeID", GetType(Int64))
        rowsTable.Columns.Add("SettlementTreeName", GetType(String))
        rowsTable.Columns.Add("UserNo", GetType(Int64))
        rowsTable.Columns.Add("UserName", GetType(String))
        ' Either the explicit opening taken from member, shift or saved-close rows, or a balance
        ' summed from journal lines dated before the shift opened.
        rowsTable.Columns.Add("OpeningBalance", GetType(Decimal))
        rowsTable.Columns.Add("OperatingDebit", GetType(Decimal))
        rowsTable.Columns.Add("OperatingCredit", GetType(Decimal))
        ' Not read from the database. It is computed in the loop from the three columns above.
        rowsTable.Columns.Add("BookBalance", GetType(Decimal))
        ' DBNull when there is no saved close, and the saved count otherwise.
        rowsTable.Columns.Add("ActualAmount", GetType(Decimal))
        rowsTable.Columns.Add("RemainingAmount", GetType(Decimal))
        rowsTable.Columns.Add("DifferenceAmount", GetType(Decimal))
        ' Filled from DifferenceAmount inside the loop. The AjezAmount value returned by the SQL
        ' is not copied.
        rowsTable.Columns.Add("AjezAmount", GetType(Decimal))
        ' Filled from DifferenceAmount inside the loop, like AjezAmount, rather than from the
        ' stored FaiedAmount.
        rowsTable.Columns.Add("FaiedAmount", GetType(Decimal))
        rowsTable.Columns.Add("SettlementQaidID", GetType(Int64))
        rowsTable.Columns.Add("AccountNote", GetType(String))
        ' Integer 0 or 1, not Boolean, so callers compare it numerically.
        rowsTable.Columns.Add("HasSavedClose", GetType(Integer))

        ' Any exception is passed on to the caller, so a partly filled table is never returned
        ' as if it were complete.
        Try
            ' A shift of 0 returns the empty table without touching the database.
            If OBJ.ToDec(shiftID, Nothing) = 0 Then Return rowsTable

            ' Root of CashScope. Every account below it in TblTree counts as a cash account for
            ' receipts and journal lines.
            Dim cashTreeID As Int64 = GetSystemTreeID("TreeID_Khazena")
            ' Root of BankScope, walked the same way as the cash root.
            Dim bankTreeID As Int64 = GetSystemTreeID("TreeID_Bank")
            ' Used only inside defaultSettlementTreeSql, as the default settlement account for
            ' user-held cash accounts that have no saved or configured choice.
            Dim cashShortageGainID As Int64 = GetSystemTreeID("TreeID_EradKhazena")
            ' The bank counterpart of the previous default, applied to user-held Bank accounts.
            Dim bankShortageGainID As Int64 = GetSystemTreeID("TreeID_EradCard")
            ' Typed Decimal and used only as a number spliced into the SQL.
            Dim ajezFaiedTreeID As Decimal = GetAjezFaiedTreeID()

            ' This fragment uses the aliases c, t and g, and it is pasted into the final SELECT,
            ' the validity CASE and the join to st. It may only be used where all three aliases
            ' are in scope, and any change applies to every copy. Priority is the saved close's
            ' value, even when that is 0. Next comes the account's own ShiftSettlementTreeID. For
            ' accounts held by a user, the default is the cash or bank shortage/gain account.
            ' Otherwise the result is 0.
            Dim defaultSettlementTreeSql As String =
                "CASE " &
                "WHEN c.ShiftAccountCloseID IS NOT NULL THEN ISNULL(c.SettlementTreeID,0) " &
                "WHEN ISNULL(t.ShiftSettlementTreeID,0)<>0 THEN ISNULL(t.ShiftSettlementTreeID,0) " &
                "WHEN ISNULL(g.UserNo,0)<>0 AND g.AccountType=N'Cash' THEN " & SqlNumber(cashShortageGainID) & " " &
                "WHEN ISNULL(g.UserNo,0)<>0 AND g.AccountType=N'Bank' THEN " & SqlNumber(bankShortageGainID) & " " &
                "ELSE 0 END"

            ' Each SQL comment below sits above this statement and covers one CTE or clause.
            ' CashScope and BankScope walk TblTree recursively from the cash and bank roots, so
            ' any account under either root counts. OPTION (MAXRECURSION 32767) at the end raises
            ' SQL Server's default limit of 100 levels for that walk.
            Dim sql As String =
                vbLf & ";WITH CashScope AS (" & vbLf &
                "    SELECT TreeID FROM TblTree WHERE TreeID=" & SqlNumber(cashTreeID) & vbCrLf &
                "    UNION ALL" & vbCrLf &
                "    SELECT c.TreeID FROM TblTree c JOIN CashScope p ON c.TreeParentID=p.TreeID" & vbCrLf &
                ")," & vbCrLf &
                "BankScope AS (" & vbCrLf &
                "    SELECT TreeID FROM TblTree WHERE TreeID=" & SqlNumber(bankTreeID) & vbCrLf &
                "    UNION ALL" & vbCrLf &
                "    SELECT c.TreeID FROM TblTree c JOIN BankScope p ON c.TreeParentID=p.TreeID" & vbCrLf &
                ")," & vbCrLf &
                "SettlementDestination AS (" & vbLf &
                "    SELECT AccountType, ISNULL(SettlementTreeID,0) AS TreeID" & vbLf &
                "    FROM TblUserShiftAccountClose" & vbLf &
                "    WHERE ShiftID=" & SqlNumber(shiftID) & vbLf &
                "      AND ISNULL(SettlementTreeID,0)<>0" & vbLf &
                "      AND ISNULL(SettlementQaidID,0)<>0" & vbLf &
                "      AND ISNULL(CloseStatus,0)=1" & vbLf &
                ")," & vbLf &
                "ShiftFatora AS (" & vbLf &
                "    SELECT f.QaidID, f.TreeID_Khazena, f.FatoraAlmadfo, f.TreeID_Card, f.FatoraAlmadfoCard" & vbLf &
                "    FROM TblFatora f" & vbLf &
                "    WHERE f.ShiftID=" & SqlNumber(shiftID) & " AND ISNULL(f.Del,0)<>1" & vbLf &
                "    UNION ALL" & vbLf &
                "    SELECT f.QaidID, f.TreeID_Khazena, f.FatoraAlmadfo, f.TreeID_Card, f.FatoraAlmadfoCard" & vbLf &
                "    FROM TblFatora f" & vbLf &
                "    JOIN TblQaidNo n ON n.QaidID=f.QaidID" & vbLf &
                "    WHERE (f.ShiftID=0 OR f.ShiftID IS NULL)" & vbLf &
                "      AND n.ShiftID=" & SqlNumber(shiftID) & vbLf &
                "      AND ISNULL(f.Del,0)<>1 AND ISNULL(n.Del,0)<>1" & vbLf &
                ")," & vbLf &
                "ShiftEsal AS (" & vbLf &
                "    SELECT e.QaidID, e.TreeID_ma, e.TreeID_da, e.EsalAlQema, e.EsalAlkhasm" & vbLf &
                "    FROM TblEsal e" & vbLf &
                "    WHERE e.ShiftID=" & SqlNumber(shiftID) & " AND ISNULL(e.Del,0)<>1" & vbLf &
                "    UNION ALL" & vbLf &
                "    SELECT e.QaidID, e.TreeID_ma, e.TreeID_da, e.EsalAlQema, e.EsalAlkhasm" & vbLf &
                "    FROM TblEsal e" & vbLf &
                "    JOIN TblQaidNo n ON n.QaidID=e.QaidID" & vbLf &
                "    WHERE (e.ShiftID=0 OR e.ShiftID IS NULL)" & vbLf &
                "      AND n.ShiftID=" & SqlNumber(shiftID) & vbLf &
                "      AND ISNULL(e.Del,0)<>1 AND ISNULL(n.Del,0)<>1" & vbLf &
                ")," & vbLf &
                "AccountSource AS (" & vbLf &
                "    SELECT N'Cash' AS AccountType, ISNULL(m.KhazenaID,0) AS TreeID, ISNULL(m.UserNo,0) AS UserNo, ISNULL(m.UserName,N'') AS UserName, ISNULL(m.OpeningCash,0) AS OpeningBalance, 1 AS HasExplicitOpening" & vbLf &
                "    FROM TblUserShiftMember m" & vbLf &
                "    WHERE m.ShiftID=" & SqlNumber(shiftID) & " AND ISNULL(m.KhazenaID,0)<>0" & vbLf &
                "    UNION ALL" & vbCrLf &
                "    SELECT N'Bank', ISNULL(m.CardKhazenaID,0), ISNULL(m.UserNo,0), ISNULL(m.UserName,N''), ISNULL(m.OpeningBank,0), 1" & vbLf &
                "    FROM TblUserShiftMember m" & vbCrLf &
                "    WHERE m.ShiftID=" & SqlNumber(shiftID) & " AND ISNULL(m.CardKhazenaID,0)<>0" & vbCrLf &
                "    UNION ALL" & vbCrLf &
                "    SELECT N'Cash', ISNULL(s.KhazenaID,0), ISNULL(s.UserNo,0), ISNULL(s.UserName,N''), ISNULL(s.OpeningCash,0), 1" & vbLf &
                "    FROM TblUserShift s" & vbCrLf &
                "    WHERE s.ShiftID=" & SqlNumber(shiftID) & " AND ISNULL(s.KhazenaID,0)<>0" & vbCrLf &
                "    UNION ALL" & vbCrLf &
                "    SELECT N'Bank', ISNULL(s.CardKhazenaID,0), ISNULL(s.UserNo,0), ISNULL(s.UserName,N''), ISNULL(s.OpeningBank,0), 1" & vbLf &
                "    FROM TblUserShift s" & vbLf &
                "    WHERE s.ShiftID=" & SqlNumber(shiftID) & " AND ISNULL(s.CardKhazenaID,0)<>0" & vbLf &
                "    UNION ALL" & vbLf &
                "    SELECT c.AccountType, ISNULL(c.TreeID,0), ISNULL(c.UserNo,0), ISNULL(c.UserName,N''), ISNULL(c.OpeningBalance,0), 1" & vbLf &
                "    FROM TblUserShiftAccountClose c" & vbLf &
                "    WHERE c.ShiftID=" & SqlNumber(shiftID) & " AND ISNULL(c.TreeID,0)<>0" & vbLf &
                "      AND ISNULL(c.CloseStatus,0)=1" & vbLf &
                "      AND NOT EXISTS (" & vbLf &
                "            SELECT 1 FROM SettlementDestination d" & vbLf &
                "            WHERE d.AccountType=c.AccountType AND d.TreeID=c.TreeID" & vbLf &
                "      )" & vbLf &
                "    UNION ALL" & vbLf &
                "    SELECT N'Cash', ISNULL(f.TreeID_Khazena,0), 0, N'', 0, 0" & vbLf &
                "    FROM ShiftFatora f" & vbLf &
                "    WHERE ISNULL(f.TreeID_Khazena,0)<>0" & vbLf &
                "      AND ISNULL(f.FatoraAlmadfo,0)<>0" & vbLf &
                "    UNION ALL" & vbLf &
                "    SELECT N'Bank', ISNULL(f.TreeID_Card,0), 0, N'', 0, 0" & vbLf &
                "    FROM ShiftFatora f" & vbLf &
                "    WHERE ISNULL(f.TreeID_Card,0)<>0" & vbLf &
                "      AND ISNULL(f.FatoraAlmadfoCard,0)<>0" & vbLf &
                "    UNION ALL" & vbLf &
                "    SELECT N'Cash', ISNULL(e.TreeID_ma,0), 0, N'', 0, 0" & vbLf &
                "    FROM ShiftEsal e" & vbLf &
                "    WHERE ISNULL(e.TreeID_ma,0) IN (SELECT TreeID FROM CashScope)" & vbLf &
                "      AND (ISNULL(e.EsalAlQema,0)<>0 OR ISNULL(e.EsalAlkhasm,0)<>0)" & vbLf &
                "    UNION ALL" & vbLf &
                "    SELECT N'Cash', ISNULL(e.TreeID_da,0), 0, N'', 0, 0" & vbLf &
                "    FROM ShiftEsal e" & vbLf &
                "    WHERE ISNULL(e.TreeID_da,0) IN (SELECT TreeID FROM CashScope)" & vbLf &
                "      AND (ISNULL(e.EsalAlQema,0)<>0 OR ISNULL(e.EsalAlkhasm,0)<>0)" & vbLf &
                "    UNION ALL" & vbLf &
                "    SELECT N'Bank', ISNULL(e.TreeID_ma,0), 0, N'', 0, 0" & vbLf &
                "    FROM ShiftEsal e" & vbLf &
                "    WHERE ISNULL(e.TreeID_ma,0) IN (SELECT TreeID FROM BankScope)" & vbLf &
                "      AND (ISNULL(e.EsalAlQema,0)<>0 OR ISNULL(e.EsalAlkhasm,0)<>0)" & vbLf &
                "    UNION ALL" & vbLf &
                "    SELECT N'Bank', ISNULL(e.TreeID_da,0), 0, N'', 0, 0" & vbLf &
                "    FROM ShiftEsal e" & vbLf &
                "    WHERE ISNULL(e.TreeID_da,0) IN (SELECT TreeID FROM BankScope)" & vbLf &
                "      AND (ISNULL(e.EsalAlQema,0)<>0 OR ISNULL(e.EsalAlkhasm,0)<>0)" & vbLf &
                "    UNION ALL" & vbLf &
                "    SELECT N'Cash', q.TreeID, 0, N'', 0, 0" & vbLf &
                "    FROM TblQaid q" & vbLf &
                "    JOIN TblQaidNo n ON q.QaidID=n.QaidID" & vbLf &
                "    WHERE n.ShiftID=" & SqlNumber(shiftID) & vbLf &
                "      AND q.Del<>1 AND n.Del<>1" & vbLf &
                "      AND q.TreeID IN (SELECT TreeID FROM CashScope)" & vbLf &
                "      AND (ISNULL(q.ma,0)<>0 OR ISNULL(q.da,0)<>0)" & vbLf &
                "      AND NOT EXISTS (" & vbLf &
                "            SELECT 1 FROM SettlementDestination d" & vbLf &
                "            WHERE d.AccountType=N'Cash' AND d.TreeID=q.TreeID" & vbLf &
                "              AND EXISTS (" & vbLf &
                "                    SELECT 1 FROM TblUserShiftAccountClose ac" & vbLf &
                "                    WHERE ac.ShiftID=" & SqlNumber(shiftID) & vbLf &
                "                      AND ISNULL(ac.SettlementQaidID,0)=n.QaidID" & vbLf &
                "                      AND ISNULL(ac.SettlementTreeID,0)=q.TreeID" & vbLf &
                "              )" & vbLf &
                "      )" & vbLf &
                "    UNION ALL" & vbLf &
                "    SELECT N'Bank', q.TreeID, 0, N'', 0, 0" & vbLf &
                "    FROM TblQaid q" & vbLf &
                "    JOIN TblQaidNo n ON q.QaidID=n.QaidID" & vbLf &
                "    WHERE n.ShiftID=" & SqlNumber(shiftID) & vbLf &
                "      AND q.Del<>1 AND n.Del<>1" & vbLf &
                "      AND q.TreeID IN (SELECT TreeID FROM BankScope)" & vbLf &
                "      AND (ISNULL(q.ma,0)<>0 OR ISNULL(q.da,0)<>0)" & vbLf &
                "      AND NOT EXISTS (" & vbLf &
                "            SELECT 1 FROM SettlementDestination d" & vbLf &
                "            WHERE d.AccountType=N'Bank' AND d.TreeID=q.TreeID" & vbLf &
                "              AND EXISTS (" & vbLf &
                "                    SELECT 1 FROM TblUserShiftAccountClose ac" & vbLf &
                "                    WHERE ac.ShiftID=" & SqlNumber(shiftID) & vbLf &
                "                      AND ISNULL(ac.SettlementQaidID,0)=n.QaidID" & vbLf &
                "                      AND ISNULL(ac.SettlementTreeID,0)=q.TreeID" & vbLf &
                "              )" & vbLf &
                "      )" & vbLf &
                ")," & vbLf &
                "GroupedAccounts AS (" & vbLf &
                "    SELECT AccountType, TreeID," & vbCrLf &
                "           MAX(UserNo) AS UserNo," & vbCrLf &
                "           MAX(UserName) AS UserName," & vbCrLf &
                "           MAX(OpeningBalance) AS OpeningBalance," & vbLf &
                "           MAX(HasExplicitOpening) AS HasExplicitOpening" & vbLf &
                "    FROM AccountSource" & vbCrLf &
                "    WHERE ISNULL(TreeID,0)<>0" & vbLf &
                "    GROUP BY AccountType, TreeID" & vbLf &
                ")," & vbLf &
                "MovementRows AS (" & vbLf &
                "    SELECT q.TreeID," & vbLf &
                "           ISNULL(q.ma,0) AS Ma," & vbLf &
                "           ISNULL(q.da,0) AS Da," & vbLf &
                "           CASE" & vbLf &
                "               WHEN ISNULL(s.DocumentType,0)=12 THEN 1" & vbLf &
                "               WHEN ISNULL(s.DocumentType,0)=11 AND (" & vbLf &
                "                    ISNULL(n.QaidNote,N'') LIKE N'%تسوية%'" & vbLf &
                "                    OR ISNULL(n.QaidNote,N'') LIKE N'%تسويه%'" & vbLf &
                "                    OR EXISTS (" & vbLf &
                "                        SELECT 1" & vbLf &
                "                        FROM TblQaid q2" & vbLf &
                "                        WHERE q2.QaidID=n.QaidID" & vbLf &
                "                          AND q2.Del<>1" & vbLf &
                "                          AND (" & vbLf &
                "                              q2.TreeID=" & SqlNumber(ajezFaiedTreeID) & vbLf &
                "                              OR ISNULL(q2.Note,N'') LIKE N'%تسوية%'" & vbLf &
                "                              OR ISNULL(q2.Note,N'') LIKE N'%تسويه%'" & vbLf &
                "                              OR ISNULL(q2.Note,N'') LIKE N'%عجز%'" & vbLf &
                "                              OR ISNULL(q2.Note,N'') LIKE N'%زيادة%'" & vbLf &
                "                              OR ISNULL(q2.Note,N'') LIKE N'%زياده%'" & vbLf &
                "                          )" & vbLf &
                "                    )" & vbLf &
                "               ) THEN 1" & vbLf &
                "               ELSE 0" & vbLf &
                "           END AS IsSettlement" & vbLf &
                "    FROM TblQaid q" & vbLf &
                "    JOIN TblQaidNo n ON q.QaidID=n.QaidID" & vbLf &
                "    LEFT JOIN TblSheet s ON n.DocumentType=s.SheetID" & vbLf &
                "    WHERE n.ShiftID=" & SqlNumber(shiftID) & vbLf &
                "      AND q.Del<>1 AND n.Del<>1" & vbLf &
                "      AND NOT EXISTS (" & vbLf &
                "            SELECT 1" & vbLf &
                "            FROM TblUserShiftAccountClose ac" & vbLf &
                "            WHERE ac.ShiftID=" & SqlNumber(shiftID) & vbLf &
                "              AND ISNULL(ac.SettlementQaidID,0)=n.QaidID" & vbLf &
                "              AND ISNULL(ac.SettlementTreeID,0)=q.TreeID" & vbLf &
                "      )" & vbLf &
                ")," & vbLf &
                "OperatingTotals AS (" & vbLf &
                "    SELECT TreeID," & vbLf &
                "           ISNULL(SUM(CASE WHEN IsSettlement=0 THEN Ma ELSE 0 END),0) AS OperatingDebit," & vbLf &
                "           ISNULL(SUM(CASE WHEN IsSettlement=0 THEN Da ELSE 0 END),0) AS OperatingCredit" & vbLf &
                "    FROM MovementRows" & vbLf &
                "    GROUP BY TreeID" & vbLf &
                ")," & vbLf &
                "OpeningBalances AS (" & vbLf &
                "    SELECT g.TreeID," & vbLf &
                "           ISNULL(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)),0) AS OpeningBalance" & vbLf &
                "    FROM GroupedAccounts g" & vbLf &
                "    JOIN TblQaid q ON q.TreeID=g.TreeID" & vbLf &
                "    JOIN TblQaidNo n ON q.QaidID=n.QaidID" & vbLf &
                "    JOIN TblUserShift us ON us.ShiftID=" & SqlNumber(shiftID) & vbLf &
                "    WHERE g.HasExplicitOpening=0" & vbLf &
                "      AND q.Del<>1 AND n.Del<>1" & vbLf &
                "      AND q.DocumentWait<>1 AND n.DocumentWait<>1" & vbLf &
                "      AND (" & vbLf &
                "            n.DocumentDate < us.OpenDate" & vbLf &
                "            OR (n.DocumentDate=us.OpenDate AND ISNULL(n.SaveTime,'00:00:00') < ISNULL(us.OpenTime,'00:00:00'))" & vbLf &
                "          )" & vbLf &
                "    GROUP BY g.TreeID" & vbLf &
                ")" & vbLf &
                "SELECT g.AccountType," & vbLf &
                "       g.TreeID," & vbLf &
                "       ISNULL(t.TreeNum + N'-' + t.TreeName, N'') AS TreeName," & vbLf &
                "       " & defaultSettlementTreeSql & " AS SettlementTreeID," & vbLf &
                "       ISNULL(st.TreeNum + N'-' + st.TreeName, N'') AS SettlementTreeName," & vbLf &
                "       ISNULL(g.UserNo,0) AS UserNo," & vbCrLf &
                "       ISNULL(g.UserName,N'') AS UserName," & vbCrLf &
                "       CASE WHEN ISNULL(g.HasExplicitOpening,0)=1 THEN ISNULL(g.OpeningBalance,0) ELSE ISNULL(ob.OpeningBalance,0) END AS OpeningBalance," & vbLf &
                "       ISNULL(g.HasExplicitOpening,0) AS HasExplicitOpening," & vbLf &
                "       CASE" & vbLf &
                "           WHEN " & defaultSettlementTreeSql & "=0 THEN 1" & vbLf &
                "           WHEN " & defaultSettlementTreeSql & "=g.TreeID THEN 0" & vbLf &
                "           WHEN g.AccountType=N'Cash' AND EXISTS (SELECT 1 FROM CashScope cs WHERE cs.TreeID=" & defaultSettlementTreeSql & ") THEN 1" & vbLf &
                "           WHEN g.AccountType=N'Bank' AND EXISTS (SELECT 1 FROM BankScope bs WHERE bs.TreeID=" & defaultSettlementTreeSql & ") THEN 1" & vbLf &
                "           ELSE 0" & vbLf &
                "       END AS SettlementTreeIsValid," & vbLf &
                "       ISNULL(o.OperatingDebit,0) AS OperatingDebit," & vbLf &
                "       ISNULL(o.OperatingCredit,0) AS OperatingCredit," & vbLf &
                "       ISNULL(c.ShiftAccountCloseID,0) AS ShiftAccountCloseID," & vbLf &
                "       ISNULL(c.ActualAmount,0) AS ActualAmount," & vbCrLf &
                "       ISNULL(c.RemainingAmount,0) AS RemainingAmount," & vbCrLf &
                "       ISNULL(c.DifferenceAmount,0) AS DifferenceAmount," & vbCrLf &
                "       ISNULL(c.AjezAmount,0) AS AjezAmount," & vbCrLf &
                "       ISNULL(c.FaiedAmount,0) AS FaiedAmount," & vbCrLf &
                "       ISNULL(c.SettlementQaidID,0) AS SettlementQaidID," & vbCrLf &
                "       ISNULL(c.AccountNote,N'') AS AccountNote," & vbCrLf &
                "       CASE WHEN c.ShiftAccountCloseID IS NULL THEN 0 ELSE 1 END AS HasSavedClose" & vbCrLf &
                "FROM GroupedAccounts g" & vbLf &
                "LEFT JOIN TblTree t ON t.TreeID=g.TreeID" & vbLf &
                "LEFT JOIN OperatingTotals o ON o.TreeID=g.TreeID" & vbLf &
                "LEFT JOIN OpeningBalances ob ON ob.TreeID=g.TreeID" & vbLf &
                "LEFT JOIN TblUserShiftAccountClose c ON c.ShiftID=" & SqlNumber(shiftID) & " AND c.TreeID=g.TreeID AND c.AccountType=g.AccountType AND ISNULL(c.CloseStatus,0)=1" & vbLf &
                "LEFT JOIN TblTree st ON st.TreeID=" & defaultSettlementTreeSql & vbLf &
                "ORDER BY CASE WHEN g.AccountType=N'Cash' THEN 0 ELSE 1 END, TreeName" & vbLf &
                "OPTION (MAXRECURSION 32767)"

            ' The query finds candidate accounts in several places. These are member rows, the
            ' shift row, and saved closes whose account is not itself a posted settlement
            ' destination. They also include invoices and receipts tied to the shift, either
            ' directly or through their journal entry when their own ShiftID is 0 or null, and
            ' journal lines under the cash or bank roots. GroupedAccounts then merges them by type
            ' and account.
            Dim dt As DataTable = OBJ.GetDataTable(sql)
            ' A null result is treated as no accounts.
            If dt Is Nothing Then Return rowsTable

            ' Rows are copied in the order returned, so the SQL's ordering of cash first and then
            ' by name carries over to rowsTable.
            For Each r As DataRow In dt.Rows
                ' This is either the literal Cash or Bank from the SQL, or the AccountType stored
                ' on a saved close row.
                Dim accountType As String = Convert.ToString(r("AccountType"))
                ' Rows without an account are skipped. The SQL already filters these, so this is a
                ' second guard.
                Dim treeID As Int64 = OBJ.ToDec(r("TreeID"), Nothing) : If treeID = 0 Then Continue For

                ' When HasExplicitOpening is 1, this is MAX(OpeningBalance) over that account's
                ' source rows. Member rows 500 and 300 give 500, and the 0 added by an invoice row
                ' never wins over a positive value. Otherwise it is the sum of ma−da over
                ' non-deleted, non-waiting lines dated before OpenDate, or on OpenDate with
                ' SaveTime before OpenTime. Declared As Object, so the arithmetic below is
                ' resolved at run time.
                Dim openingBalance As Object = OBJ.ToDec(r("OpeningBalance"), Nothing)
                ' This is the sum of ma over the shift's journal lines with IsSettlement 0. A line
                ' counts as settlement when its sheet type is 12. It also counts when the sheet
                ' type is 11 and the entry's note, or any line of the same entry, matches the
                ' fixed keywords or posts to ajezFaiedTreeID. Example: 250 normal plus 100
                ' settlement gives 250.
                Dim operatingDebit As Object = OBJ.ToDec(r("OperatingDebit"), Nothing)
                ' This is the credit side of the same rule. Lines that are the saved settlement
                ' entry for this account, where SettlementQaidID and SettlementTreeID match, are
                ' left out before the sum.
                Dim operatingCredit As Object = OBJ.ToDec(r("OperatingCredit"), Nothing)
                ' Book balance is opening plus debit minus credit. Example: 1000 + 250 − 400 =
                ' 850.
                Dim bookBalance As Object = openingBalance + operatingDebit - operatingCredit
                ' True only when the SQL found a close row with CloseStatus 1 for the same shift,
                ' account and type. It is held in an Object and read back through CBool.
                Dim hasSavedClose As Object = (OBJ.ToDec(r("HasSavedClose"), Nothing) <> 0)
                ' Saved amounts count only when a closed record exists. Otherwise they start at
                ' zero.
                Dim remainingAmount As Object = If(CBool(hasSavedClose), OBJ.ToDec(r("RemainingAmount"), Nothing), CDec(0))
                ' Read only when a saved close exists. Otherwise it is 0 here, and DBNull is what
                ' is written to the output further down.
                Dim actualAmount As Object = If(CBool(hasSavedClose), OBJ.ToDec(r("ActualAmount"), Nothing), CDec(0))
                ' This value also drives the Ajez/Faied split below, so its sign matters.
                Dim differenceAmount As Object = If(CBool(hasSavedClose), OBJ.ToDec(r("DifferenceAmount"), Nothing), CDec(0))
                ' Comes from defaultSettlementTreeSql. The priority is the saved close's value,
                ' then the account's ShiftSettlementTreeID, then the shortage/gain default for
                ' user-held accounts, then 0.
                Dim settlementTreeID As Int64 = OBJ.ToDec(r("SettlementTreeID"), Nothing)
                ' Empty when st finds no tree, for example a settlement ID of 0. It is also empty
                ' when either TreeNum or TreeName is null, because string concatenation with NULL
                ' yields NULL before ISNULL applies.
                Dim settlementTreeName As String = Convert.ToString(r("SettlementTreeName"))
                ' An invalid settlement account is cleared together with its name, so the pair
                ' stays consistent and a new choice must be made.
                If settlementTreeID <> 0 AndAlso OBJ.ToDec(r("SettlementTreeIsValid"), Nothing) = 0 Then
                    ' The SQL CASE checks its conditions in order. A settlement of 0 is valid, and
                    ' equal to the account's own TreeID is invalid. A Cash account's destination
                    ' is valid only if it lies under CashScope, and a Bank account's only under
                    ' BankScope. Example: account 1005 settling to 1005 is invalid and gets
                    ' cleared.
                    settlementTreeID = 0
                    ' Cleared with the ID so that a name is never shown for an account that is not
                    ' used.
                    settlementTreeName = ""
                End If

                ' NewRow takes rowsTable's schema, so every column assigned below must exist in
                ' it.
                Dim rowOut As DataRow = rowsTable.NewRow
                ' 0 when unsaved. Callers can check this or HasSavedClose.
                rowOut("ShiftAccountCloseID") = CLng(OBJ.ToDec(r("ShiftAccountCloseID"), Nothing))
                ' Taken from the parameter, not from the query, so every row carries the requested
                ' shift.
                rowOut("ShiftID") = CLng(OBJ.ToDec(shiftID, Nothing))
                ' Kept as returned by the SQL, even when it is neither Cash nor Bank.
                rowOut("AccountType") = accountType
                ' Any type other than "Bank" gets the cash label.
                rowOut("AccountTypeName") = If(accountType = "Bank", "مصرف", "خزينة")
                ' The non-zero account ID that passed the guard above.
                rowOut("TreeID") = treeID
                ' Formatted by the SQL as TreeNum-TreeName, or empty when the tree row is missing.
                rowOut("TreeName") = Convert.ToString(r("TreeName"))
                ' Either the default settlement account or 0 after invalidation.
                rowOut("SettlementTreeID") = settlementTreeID
                ' Stays paired with SettlementTreeID, since both were cleared together.
                rowOut("SettlementTreeName") = settlementTreeName
                ' MAX over the source rows. It is 0 for accounts found only through invoices,
                ' receipts or journal lines, because those sources supply 0.
                rowOut("UserNo") = CLng(OBJ.ToDec(r("UserNo"), Nothing))
                ' MAX of the names over the source rows, and empty when only movement rows named
                ' the account.
                rowOut("UserName") = Convert.ToString(r("UserName"))
                ' Written as the same value that was used in the book balance, so opening + debit
                ' − credit matches BookBalance.
                rowOut("OpeningBalance") = openingBalance
                ' Already excludes settlement lines, so a settlement entry does not move the book
                ' balance.
                rowOut("OperatingDebit") = operatingDebit
                ' Follows the same exclusions as OperatingDebit.
                rowOut("OperatingCredit") = operatingCredit
                ' The 850 result from the example above, for instance.
                rowOut("BookBalance") = bookBalance
                ' This is written on both branches, unlike ActualAmount and DifferenceAmount.
                rowOut("RemainingAmount") = remainingAmount
                ' The saved-close flag decides both which values are written and whether
                ' Ajez/Faied can be non-zero.
                If CBool(hasSavedClose) Then
                    ' This is the saved count exactly as stored.
                    rowOut("ActualAmount") = actualAmount
                    ' Positive means more was counted than the book showed, and negative means
                    ' less.
                    rowOut("DifferenceAmount") = differenceAmount
                    ' A negative difference is a shortage and goes to AjezAmount as a positive
                    ' value. A positive difference goes to FaiedAmount. Example: −75 gives Ajez 75
                    ' and Faied 0.
                    rowOut("AjezAmount") = If(differenceAmount < 0, Math.Abs(differenceAmount), CDec(0))
                    ' Example: +40 gives Faied 40 and Ajez 0. A difference of 0 leaves both at 0.
                    rowOut("FaiedAmount") = If(differenceAmount > 0, differenceAmount, CDec(0))
                Else
                    ' DBNull keeps "not yet counted" distinct from a count of zero.
                    ' RemainingAmount is still written as 0 above.
                    rowOut("ActualAmount") = DBNull.Value
                    ' Left as DBNull so that an uncounted account is not shown as a difference of
                    ' zero.
                    rowOut("DifferenceAmount") = DBNull.Value
                    ' This is zero rather than DBNull, so totals over this column need no null
                    ' handling.
                    rowOut("AjezAmount") = CDec(0)
                    ' This is zero for the same reason as AjezAmount.
                    rowOut("FaiedAmount") = CDec(0)
                End If
                ' 0 when no settlement entry has been posted for this account's close.
                rowOut("SettlementQaidID") = CLng(OBJ.ToDec(r("SettlementQaidID"), Nothing))
                ' Empty when there is no saved close.
                rowOut("AccountNote") = Convert.ToString(r("AccountNote"))
                ' Stored as 1 or 0 to match the Integer column.
                rowOut("HasSavedClose") = If(CBool(hasSavedClose), 1, 0)
                ' Only rows that reach this line are added, so rowsTable can have fewer rows than
                ' dt.
                rowsTable.Rows.Add(rowOut)
            Next
        Catch
            ' A bare Throw rethrows the same exception and keeps its original stack trace.
            Throw
        End Try
        ' Reached after the loop. The early returns for shift 0 and for a null result give back
        ' the same empty table with the full schema.
        Return rowsTable
    End Function

End Module
