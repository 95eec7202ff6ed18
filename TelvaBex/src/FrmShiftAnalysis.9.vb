' Loads shift-scoped data sets for the shift analysis form and builds an income summary for one or
' more shifts. The invoice and receipt loaders filter their documents by the selected shift, the
' current cash account and an audit clause, then pass the SQL to
' SilaClassifiedStatementRows.ReadDetailRows along with the amount columns. The user-history
' loader turns CurrentShiftRow into a start and end date-time and lists that user's history events
' inside it, using a narrower query in restricted sessions. The income summary reads account
' balances for the shift list into a Motajara side and an Arbah side, adds inventory rows when
' needed, carries the gross figure from the first side into the second, and merges both into one
' result table.
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraPivotGrid
Imports DevExpress.XtraRichEdit.Layout.Engine
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Forms.Design.Condition_Forms
Imports CalbeRo.TelegramServiceMessageCore
Imports Newtonsoft.Json.Linq
Imports ZaldaTor

Partial Public Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm

    ' الوردية المفتوحة حالياً (صف قاعدة البيانات)
    ' خزينة الوردية المفتوحة
    ' قائمة ShiftIDs للورديات المفتوحة

#Region " ShiftID Property "

#End Region

    Private Function GetFatoraData(baseDocumentType As Long) As DataTable
        ' Both IDs are placed straight into the SQL text, so they are converted to numbers first.
        Dim shiftIDText = OBJ.ToDec(SelectedShiftID)
        Dim khazenaID = OBJ.ToDec(CurrentKhazenaID)
        ' A zero type means every document type; otherwise only sheets whose own DocumentType
        ' matches are kept. The match is on s.DocumentType, not a.DocumentType, because
        ' a.DocumentType holds the sheet ID used in the join.
        Dim documentTypeFilter As String = If(OBJ.ToDec(baseDocumentType) = 0, "", "  AND s.DocumentType=" & OBJ.ToDec(baseDocumentType) & Environment.NewLine)
        Dim auditWhere = GetAuditWhereClause("a", FatoraViewMode)

        ' An invoice with no account (TreeID null or 0) is labelled cash sales. KhazenaName looks
        ' up the current cash account, so it is the same on every row. The status is deleted when
        ' Del=1, otherwise suspended when DocumentWait=1, otherwise approved.
        Return SilaClassifiedStatementRows.ReadDetailRows($"
SELECT a.FatoraID,
       a.FatoraID AS DocumentID,
       a.DocumentNo,
       s.DocumentType AS FormType_Number,
       ISNULL(dt.DocumentTypeName, s.SheetName) AS DocumentTypeName,
       s.SheetName,
       a.DocumentDate,
       CONVERT(varchar(8), a.SaveTime, 108) AS SaveTime,
       CASE WHEN ISNULL(a.TreeID,0)=0 THEN N'مبيعات نقدية' ELSE ISNULL((SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID), N'مبيعات نقدية') END AS TreeName,
       ISNULL((SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID={khazenaID}), N'') AS KhazenaName,
       ISNULL((SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_Card), N'') AS CardTreeName,
       ISNULL(a.FatoraTotal,0) AS FatoraTotal,
       ISNULL(a.FatoraAlkhasm,0) AS FatoraAlkhasm,
       ISNULL(a.FatoraAlsafy,0) AS FatoraAlsafy,
       ISNULL(a.FatoraAlmadfo,0) AS KhazenaAmount,
       ISNULL(a.FatoraAlmadfoCard,0) AS BankAmount,
       ISNULL(a.FatoraAlbaqy,0) AS RemainingAmount,
       CASE WHEN ISNULL(a.Del,0)=1 THEN N'محذوفة' WHEN ISNULL(a.DocumentWait,0)=1 THEN N'معلقة' ELSE N'معتمدة' END AS HarakaStatus,
       (SELECT UserName FROM TblUser WHERE UserNo=a.SaveUser) AS UserName,
       a.FatoraNote,
       ISNULL(a.Del,0) AS Del,
       a.DocumentWait,
       a.DocumentType,
       a.ShiftID
FROM TblFatora a
JOIN TblSheet s ON a.DocumentType=s.SheetID
LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType
WHERE {auditWhere}
  AND ISNULL(a.ShiftID,0)={shiftIDText}
{documentTypeFilter}
ORDER BY a.DocumentDate, a.SaveTime, a.FatoraID",
            New String() {"FatoraTotal", "FatoraAlkhasm", "FatoraAlsafy", "KhazenaAmount", "BankAmount", "RemainingAmount"},
            "DocumentTypeName",
            60)
    End Function

    Private Function GetEsalData(baseDocumentType As Long) As DataTable
        Dim shiftIDText = OBJ.ToDec(SelectedShiftID)
        Dim khazenaID = OBJ.ToDec(CurrentKhazenaID)
        ' Works the same way as the invoice filter: zero keeps every receipt type.
        Dim documentTypeFilter As String = If(OBJ.ToDec(baseDocumentType) = 0, "", "  AND s.DocumentType=" & OBJ.ToDec(baseDocumentType) & Environment.NewLine)
        Dim auditWhere = GetAuditWhereClause("a", EsalViewMode)

        ' ReceiptDirection maps base types 8, 9, 12 and 21 to receipt, payment, settlement and
        ' reservation, and uses the type name for any other type. CashDebit and CashCredit add up
        ' the ma and da amounts on journal lines that belong to this receipt and post to the
        ' current cash account. Lines that are deleted or waiting, on either the header or the
        ' line, are left out. EsalAlsafy is the value minus the discount.
        Return SilaClassifiedStatementRows.ReadDetailRows($"
SELECT a.EsalID,
       a.EsalID AS DocumentID,
       a.DocumentNo,
       s.DocumentType AS FormType_Number,
       ISNULL(dt.DocumentTypeName, s.SheetName) AS DocumentTypeName,
       CASE
           WHEN s.DocumentType=8 THEN N'قبض'
           WHEN s.DocumentType=9 THEN N'دفع'
           WHEN s.DocumentType=12 THEN N'تسوية'
           WHEN s.DocumentType=21 THEN N'حجز'
           ELSE ISNULL(dt.DocumentTypeName, s.SheetName)
       END AS ReceiptDirection,
       s.SheetName,
       a.DocumentDate,
       CONVERT(varchar(8), a.SaveTime, 108) AS SaveTime,
       (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_ma) AS TreeName_ma,
       (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_da) AS TreeName_da,
       ISNULL(a.EsalAlQema,0) AS EsalAlQema,
       ISNULL(a.EsalAlkhasm,0) AS EsalAlkhasm,
       ISNULL(a.EsalAlQema,0)-ISNULL(a.EsalAlkhasm,0) AS EsalAlsafy,
       ISNULL((SELECT SUM(q.ma)
               FROM TblQaid q JOIN TblQaidNo n ON q.QaidID=n.QaidID
               WHERE n.DocumentID=a.EsalID AND n.DocumentType=a.DocumentType
                 AND q.TreeID={khazenaID}
                 AND n.Del<>1 AND q.Del<>1
                 AND n.DocumentWait<>1 AND q.DocumentWait<>1),0) AS CashDebit,
       ISNULL((SELECT SUM(q.da)
               FROM TblQaid q JOIN TblQaidNo n ON q.QaidID=n.QaidID
               WHERE n.DocumentID=a.EsalID AND n.DocumentType=a.DocumentType
                 AND q.TreeID={khazenaID}
                 AND n.Del<>1 AND q.Del<>1
                 AND n.DocumentWait<>1 AND q.DocumentWait<>1),0) AS CashCredit,
       CASE WHEN ISNULL(a.Del,0)=1 THEN N'محذوفة' WHEN ISNULL(a.DocumentWait,0)=1 THEN N'معلقة' ELSE N'معتمدة' END AS HarakaStatus,
       (SELECT UserName FROM TblUser WHERE UserNo=a.SaveUser) AS UserName,
       a.EsalNote,
       ISNULL(a.Del,0) AS Del,
       a.DocumentWait,
       a.DocumentType,
       a.ShiftID
FROM TblEsal a
JOIN TblSheet s ON a.DocumentType=s.SheetID
LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType
WHERE {auditWhere}
  AND ISNULL(a.ShiftID,0)={shiftIDText}
{documentTypeFilter}
ORDER BY a.DocumentDate, a.SaveTime, a.EsalID",
            New String() {"EsalAlQema", "EsalAlkhasm", "EsalAlsafy", "CashDebit", "CashCredit"},
            "DocumentTypeName",
            60)
    End Function

    ''' <summary>
    ''' ممر واحد لجلب حركات المستخدم داخل فترة الوردية المحددة.
    ''' يحل الوردية من CurrentShiftRow ويبني النطاق الزمني 
    ''' (تاريخ + وقت) كاملاً، ثم ينفذ الاستعلام المشترك.
    ''' </summary>
    Private Function GetUserHistoryData() As DataTable
        ' If no shift is loaded, an empty table with no columns is returned.
        If CurrentShiftRow Is Nothing Then Return New DataTable()

        Dim userNo = OBJ.ToDec(CurrentShiftRow("UserNo"))
        ' A missing open date falls back to today. A missing close date or close time means the
        ' shift is still open, so the range ends at the current date and clock time.
        Dim openDate = If(IsDBNull(CurrentShiftRow("OpenDate")), Date.Today, CDate(CurrentShiftRow("OpenDate")))
        Dim closeDate = If(CurrentShiftRow.Table.Columns.Contains("CloseDate") AndAlso Not IsDBNull(CurrentShiftRow("CloseDate")),
                           CDate(CurrentShiftRow("CloseDate")), Now.Date)
        ' OpenTime is formatted whenever the column exists, and midnight is used only when the
        ' column is absent.
        Dim openTime = If(CurrentShiftRow.Table.Columns.Contains("OpenTime"),
                          FormatShiftTimeForSql(CurrentShiftRow("OpenTime")),
                          "00:00:00")
        Dim closeTime = If(CurrentShiftRow.Table.Columns.Contains("CloseTime") AndAlso Not IsDBNull(CurrentShiftRow("CloseTime")),
                           FormatShiftTimeForSql(CurrentShiftRow("CloseTime")),
                           Format(Now, "HH:mm:ss"))

        ' For example, an open time of 08:00:00 on day D with no close gives the range "D
        ' 08:00:00" to "today HH:mm:ss" at the current moment.
        Dim startStr = Format(openDate, "yyyy-MM-dd") & " " & openTime
        Dim endStr = Format(closeDate, "yyyy-MM-dd") & " " & closeTime

        ' Each event's date and time are joined by adding EventTime, as seconds since midnight, to
        ' EventDate. A null time counts as midnight. BETWEEN includes both ends of the range.
        Dim sqlStr = $"
SELECT h.IDNumber,
       ISNULL(u.UserName,N'') AS UserName,
       h.HarakaType,
       h.EventDate,
       CONVERT(varchar(8), h.EventTime, 108) AS EventTime,
       ISNULL(dt.DocumentTypeName, ISNULL(s.SheetName,N'')) AS DocumentTypeName,
       h.DocumentID,
       h.DocumentType,
       ISNULL(s.DocumentType,0) AS FormType_Number,
       h.HarakaWasf,
       h.ComputerName,
       h.VerNumber,
       h.UserNo,
       0 AS DocumentWait,
       0 AS Del
FROM TblUserHitory h
LEFT JOIN TblUser u ON u.UserNo=h.UserNo
LEFT JOIN TblSheet s ON s.SheetID=h.DocumentType
LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType
WHERE h.UserNo={userNo}
  AND DATEADD(SECOND, DATEDIFF(SECOND, 0, ISNULL(h.EventTime,'00:00:00')), CAST(h.EventDate AS datetime)) BETWEEN '{startStr}' AND '{endStr}'
ORDER BY h.IDNumber DESC"

        If SilaDocumentClassification.IsRestrictedSession() Then
            ' In restricted sessions DocumentID becomes 0 and HarakaWasf becomes empty unless the
            ' sheet link is judged reliable. The restriction condition is added to the WHERE
            ' clause.
            Dim reliableDocumentLink = SilaClassifiedStatementRows.UserHistoryHasReliableDocumentLink("s")
            Dim classifiedSql = $"
SELECT h.IDNumber,
       ISNULL(u.UserName,N'') AS UserName,
       h.HarakaType,
       h.EventDate,
       CONVERT(varchar(8), h.EventTime, 108) AS EventTime,
       ISNULL(dt.DocumentTypeName, ISNULL(s.SheetName,N'')) AS DocumentTypeName,
       CASE WHEN {reliableDocumentLink} THEN h.DocumentID ELSE 0 END AS DocumentID,
       h.DocumentType,
       ISNULL(s.DocumentType,0) AS FormType_Number,
       CASE WHEN {reliableDocumentLink} THEN ISNULL(h.HarakaWasf,N'') ELSE N'' END AS HarakaWasf,
       h.ComputerName,
       h.VerNumber,
       h.UserNo,
       0 AS DocumentWait,
       0 AS Del
FROM TblUserHitory h
LEFT JOIN TblUser u ON u.UserNo=h.UserNo
LEFT JOIN TblSheet s ON s.SheetID=h.DocumentType
LEFT JOIN TblDocumentType dt ON dt.DocumentType=s.DocumentType
WHERE h.UserNo={userNo}
  AND DATEADD(SECOND, DATEDIFF(SECOND, 0, ISNULL(h.EventTime,'00:00:00')), CAST(h.EventDate AS datetime)) BETWEEN '{startStr}' AND '{endStr}'{SilaClassifiedStatementRows.RestrictedUserHistoryCondition("h", "s")}
ORDER BY h.IDNumber DESC"
            ' The restricted query runs through the read-only loader with an argument of 30, while
            ' the normal query runs through OBJ.GetDataTable.
            Return VelratoReadOnlyDataLoader.ExecuteDataTable(classifiedSql, 30)
        End If

        Return OBJ.GetDataTable(sqlStr)
    End Function

    Private Function GetIncomeSummaryScopeData() As DataTable
        Dim shiftIDs As New List(Of Long)

        ' A list of active shifts takes priority over the single selected shift. If there is
        ' neither, the list stays empty and the summary comes back with no rows.
        If ActiveShiftIDs IsNot Nothing AndAlso ActiveShiftIDs.Count > 0 Then
            shiftIDs.AddRange(ActiveShiftIDs)
        ElseIf SelectedShiftID <> 0 Then
            shiftIDs.Add(SelectedShiftID)
        End If

        Return GetIncomeSummaryData(shiftIDs)
    End Function

    Private Function GetIncomeSummaryData(shiftIDs As IEnumerable(Of Long)) As DataTable
        Dim shiftIDList = BuildIDList(shiftIDs)
        Dim resultTable = CreateIncomeSummaryTable()

        If shiftIDList = "" Then Return resultTable

        ' Each side is a list of accounts with the net ma minus da total from the listed shifts
        ' (TreeMelsavel).
        Dim motajaraSource = GetIncomeTreeRows(BuildIncomeTreeWhere(True), shiftIDList)
        Dim arbahSource = GetIncomeTreeRows(BuildIncomeTreeWhere(False), shiftIDList)
        Dim hasMovementRows = HasIncomeMovementRows(motajaraSource) OrElse HasIncomeMovementRows(arbahSource)
        Dim inventoryMovementValue = GetShiftInventoryMovementValue(shiftIDList)
        ' Inventory rows are added only under periodic inventory, and only when the shifts have
        ' some account movement or some inventory movement.
        Dim includePeriodicInventory = IsPeriodicInventory() AndAlso (hasMovementRows OrElse inventoryMovementValue <> 0D)
        Dim inventoryFirst As Decimal = 0
        Dim inventoryLast As Decimal = 0

        If includePeriodicInventory Then
            inventoryFirst = GetShiftOpeningInventoryValue()
            ' Closing inventory equals opening inventory plus the shift movement. For example, 500
            ' opening and -120 movement give 380.
            inventoryLast = inventoryFirst + inventoryMovementValue
            ' The opening row is added to the source before AddIncomeRows, so it is summed like
            ' any other account.
            AddIncomeInventoryFirstRow(motajaraSource, inventoryFirst)
        End If

        Dim motajaraTable = CreateIncomeSideTable("Motajara")
        Dim sumMotajaraFirst As Decimal = 0
        Dim sumMotajaraLast As Decimal = 0

        AddIncomeRows(motajaraTable, "Motajara", motajaraSource, sumMotajaraFirst, sumMotajaraLast)

        If includePeriodicInventory Then
            ' Closing inventory goes on the second amount side under key 999999999, and it also
            ' increases the Motajara last total.
            motajaraTable.Rows.Add("999999999", "", "", OBJ.ToDec(inventoryLast, "n3"), "مخزون أخر المدة")("__Number_Da") = inventoryLast
            sumMotajaraLast += inventoryLast
        End If

        ' The summary is left empty when there is nothing on the Motajara side and no Arbah
        ' account has movement.
        If motajaraTable.Rows.Count = 0 AndAlso Not HasIncomeMovementRows(arbahSource) Then Return resultTable

        ' Gross income is the last total minus the first total. For example, 1000 minus 400 gives
        ' 600, which is shown on the first side of Motajara and on the second side of Arbah.
        Dim majmal = OBJ.ToDec(sumMotajaraLast - sumMotajaraFirst)
        motajaraTable.Rows.Add("88888888", OBJ.ToDec(majmal, "n3"), "مجمل الدخل", "", "")
        Dim arbahTable = CreateIncomeSideTable("Arbah")
        Dim sumArbahFirst As Decimal = 0
        Dim sumArbahLast As Decimal = 0

        AddIncomeRows(arbahTable, "Arbah", arbahSource, sumArbahFirst, sumArbahLast)

        arbahTable.Rows.Add("88888888", "", "", OBJ.ToDec(majmal, "n3"), "مجمل الدخل")
        ' The carried gross amount is added to the Arbah last total before the net figure is
        ' worked out.
        sumArbahLast += majmal

        ' For example, an Arbah first total of 100 and a last total of 250 give -150. That
        ' produces a 150 net income row with __Number_Ma set. A zero or positive result produces a
        ' net loss row on the other side.
        Dim safi = OBJ.ToDec(sumArbahFirst - sumArbahLast)

        If safi < 0 Then
            arbahTable.Rows.Add("0", OBJ.ToDec(Math.Abs(safi), "n3"), "صافي الدخل", "", "")("__Number_Ma") = CDec(Math.Abs(safi))
        Else
            arbahTable.Rows.Add("0", "", "", OBJ.ToDec(Math.Abs(safi), "n3"), "صافي الخسارة")("__Number_Da") = CDec(Math.Abs(safi))
        End If

        ' Motajara rows are merged first, then Arbah rows.
        MergeIncomeSideRows(resultTable, motajaraTable)
        MergeIncomeSideRows(resultTable, arbahTable)

        Return resultTable
    End Function

    Private Function BuildIncomeTreeWhere(isMotajara As Boolean) As String
        Try
            ' When TreeType is 1, the accounts come from configured IDs: the listed sales,
            ' purchase, return and discount accounts for Motajara, and the children of
            ' TreeID_Masrof for Arbah.
            If ProgDr IsNot Nothing AndAlso OBJ.ToDec(ProgDr("TreeType")) = 1 Then
                If isMotajara Then
                    Dim ids As New List(Of String)
                    AddIncomeTreeID(ids, "TreeID_TotalPay")
                    AddIncomeTreeID(ids, "TreeID_MardodPay")
                    AddIncomeTreeID(ids, "TreeID_TotalShra")
                    AddIncomeTreeID(ids, "TreeID_MardodShra")
                    AddIncomeTreeID(ids, "TreeID_AlKhasmAlMasmoh")
                    AddIncomeTreeID(ids, "TreeID_AlKhasmAlMoktasab")

                    If ids.Count > 0 Then
                        Return "c.TreeID IN (" & String.Join(",", ids) & ")"
                    End If
                Else
                    Dim parentTreeID = GetTreeDrDecimal("TreeID_Masrof")
                    If parentTreeID <> 0D Then
                        Return "c.TreeParentID=" & OBJ.ToDec(parentTreeID)
                    End If
                End If
            End If
        Catch
        End Try

        If isMotajara Then
            Return "c.TreeType=N'متاجرة'"
        Else
            Return "c.TreeType=N'أرباح وخسائر'"
        End If
    End Function

    Private Function GetIncomeTreeRows(treeWhere As String, shiftIDList As String) As DataTable
        ' Entries are counted only when their header's ShiftID is in the list and neither the line
        ' nor the header is waiting or deleted. An account with no entries shows 0. A null TreeNum
        ' leaves just the name.
        Dim sqlstr = "
SELECT c.TreeID,
       ISNULL(c.TreeNum + N'-' + c.TreeName, c.TreeName) AS TreeName,
       ISNULL((
           SELECT SUM(ISNULL(a.ma,0)-ISNULL(a.da,0))
           FROM TblQaid a
           JOIN TblQaidNo b ON a.QaidID=b.QaidID
           WHERE a.TreeID=c.TreeID
             AND ISNULL(b.ShiftID,0) IN (" & shiftIDList & ")
             AND ISNULL(a.DocumentWait,0)<>1 AND ISNULL(b.DocumentWait,0)<>1
             AND ISNULL(a.Del,0)<>1 AND ISNULL(b.Del,0)<>1
       ),0) AS TreeMelsavel
FROM ViewTree c
WHERE " & treeWhere & "
ORDER BY c.TreeName"

        Return OBJ.GetDataTable(sqlstr)
    End Function

    ''' <summary>
    ''' Returns True as soon as any account has a nonzero balance. An empty or missing table counts
    ''' as no movement.
    ''' </summary>
    Private Function HasIncomeMovementRows(source As DataTable) As Boolean
        If source Is Nothing Then Return False

        For Each sourceRow As DataRow In source.Rows
            If OBJ.ToDec(sourceRow("TreeMelsavel")) <> 0D Then Return True
        Next

        Return False
    End Function

    Private Function IsPeriodicInventory() As Boolean
        Try
            ' Periodic inventory means TreeJardType exists and equals 0. A missing settings row or
            ' any error gives False.
            Return ProgDr IsNot Nothing AndAlso ProgDr.Table.Columns.Contains("TreeJardType") AndAlso OBJ.ToDec(ProgDr("TreeJardType")) = 0D
        Catch
            Return False
        End Try
    End Function

    Private Sub AddIncomeInventoryFirstRow(target As DataTable, inventoryFirst As Decimal)
        If target Is Nothing Then Return

        Dim inventoryFirstTreeID = GetTreeDrDecimal("TreeID_MakhzonFirst")
        Dim inventoryFirstName = ""

        ' Without a configured opening-inventory account, TreeID is 0 and the default
        ' opening-inventory label is used. A blank account name also falls back to that label.
        If inventoryFirstTreeID <> 0D Then
            inventoryFirstName = GetTreeDisplayName(Convert.ToInt64(inventoryFirstTreeID))
        End If

        If inventoryFirstName.Trim = "" Then inventoryFirstName = "مخزون أول المدة"

        Dim row = target.NewRow()
        row("TreeID") = If(inventoryFirstTreeID <> 0D, Convert.ToInt64(inventoryFirstTreeID), 0)
        row("TreeName") = inventoryFirstName
        row("TreeMelsavel") = OBJ.ToDec(inventoryFirst, "n3")
        target.Rows.Add(row)
    End Sub

End Class
