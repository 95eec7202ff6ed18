' Serves payroll runs: it lists runs, their lines, their components and the component types,
' soft-deletes a run together with its linked journal entry, and detects employees already paid in
' an overlapping period. Most public readers first call EnsurePayrollSchemaReady and, if it fails,
' return an empty table or an error message instead of querying. Every read filters out
' soft-deleted rows with ISNULL(Del,0)<>1. The effective-salary SQL fragment is shared by the
' payroll-group list and the employee-component list. PayrollComponentCalculatedAmount normalizes
' the calculation method, picks a rate base through PayrollRateBase, and returns a rounded,
' non-negative amount.
Imports System.Globalization

Partial Public Module SilaPayrollService
    ''' <summary>
    ''' Cancelling a posted run takes the same soft-delete path as DeletePayrollRun and returns its
    ''' result unchanged; the run's status is not checked here.
    ''' </summary>
    Public Function CancelPostedRun(ByVal payrollRunId As Long) As String
        Return DeletePayrollRun(payrollRunId)
    End Function

    ''' <summary>
    ''' Returns "" on success or message text otherwise. The order is: validate, load the active
    ''' run, ask the branch owner, flag the journal entry, flag components and lines, flag the run,
    ''' then write history.
    ''' </summary>
    Public Function DeletePayrollRun(ByVal payrollRunId As Long) As String
        If Not EnsurePayrollSchemaReady(True) Then Return "لم يتم تجهيز جداول المرتبات."
        ' An id of 0 means no run was chosen.
        If payrollRunId = 0 Then Return "لم يتم اختيار كشف مرتبات."

        ' PayrollRunRow skips soft-deleted rows, so a second delete of the same run stops here
        ' with the not-found message.
        Dim r As DataRow = PayrollRunRow(payrollRunId)
        If r Is Nothing Then Return "كشف المرتبات غير موجود."

        ' In a branch database, a non-empty refusal from OwnedRefusal for kind "R" stops the
        ' delete before any row is updated.
        If SilaBranchMode.IsBranchDatabase Then
            Dim refusal As String = SilaBranchOutbox.OwnedRefusal(OBJ.SQLconn.ConnectionString, "R", payrollRunId)
            If refusal <> "" Then Return refusal
        End If

        Dim qaidId As Long = ToLong(r("QaidID"))
        ' The time is captured once and stored later as the run's DeleteTime.
        Dim qaidTime As String = DateTime.Now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)
        If qaidId <> 0 Then
            ' Non-empty text from OBJ.SqlCommand is treated as an error. Both journal tables are
            ' updated before the check, and an error returns before any payroll row is touched.
            Dim qaidSql As String = OBJ.SqlCommand("UPDATE TblQaid SET Del=1, DocumentWait=1 WHERE QaidID=" & qaidId, False)
            qaidSql &= OBJ.SqlCommand("UPDATE TblQaidNo SET Del=1, DocumentWait=1 WHERE QaidID=" & qaidId, False)
            If qaidSql.Trim <> "" Then Return qaidSql
            ' Runs only after both journal updates have returned no text.
            TelvaBexModule.SetTreeMelsavelByQaidSync(qaidId)
        End If

        ' All three updates run even if an earlier one returns text, because their results are
        ' concatenated and checked only once, after the run header update.
        Dim sql As String = OBJ.SqlCommand("UPDATE TblPayrollComponent SET Del=1 WHERE PayrollRunID=" & payrollRunId, False)
        sql &= OBJ.SqlCommand("UPDATE TblPayrollLine SET Del=1 WHERE PayrollRunID=" & payrollRunId, False)
        ' The run is marked Cancelled and deleted, stamped with the current user id, today's date
        ' and the time captured above.
        Dim runSql As String = "UPDATE TblPayrollRun SET RunStatus=N'Cancelled', Del=1, DocumentWait=1, DeleteUser=" & ToLong(TelvaBexModule.User) & ", DeleteDate=" & SqlDate(DateTime.Today) & ", DeleteTime='" & qaidTime & "' WHERE PayrollRunID=" & payrollRunId
        sql &= OBJ.SqlCommand(runSql, False)
        If sql.Trim <> "" Then Return sql

        ' The history note names the run and, when one exists, the linked journal entry.
        Dim note As String = "حذف كشف مرتبات رقم [ " & payrollRunId & " ]"
        If qaidId <> 0 Then note &= " والقيد المرتبط رقم [ " & qaidId & " ]"
        note &= " عند الساعة: " & Now
        ' History is written only when every update returned empty text.
        TelvaBexModule.SetUserHistory(0, payrollRunId, "حذف كشف مرتبات", note)
        Return ""
    End Function

    ''' <summary>
    ''' Runs are listed newest first. If the schema is not ready, an empty table with no columns is
    ''' returned.
    ''' </summary>
    Public Function PayrollRunsTable() As DataTable
        If Not EnsurePayrollSchemaReady(True) Then Return New DataTable
        Return OBJ.GetDataTable("
SELECT
    PayrollRunID,
    RunNo,
    PayrollYear,
    PayrollMonth,
    PeriodStart,
    PeriodEnd,
    RunStatus,
    SourceMode,
    PayrollGroup,
    QaidID,
    QaidDocumentType,
    QaidDocumentID,
    TotalBaseSalary,
    TotalBioTimeNet,
    TotalManualIncrease,
    TotalManualDeduction,
    TotalFinalNet,
    EmployeeCount,
    ProblemCount,
    RunNote,
    SaveUser,
    SaveDate
FROM TblPayrollRun
WHERE ISNULL(Del,0)<>1
ORDER BY PayrollRunID DESC")
    End Function

    ''' <summary>
    ''' Lists distinct non-empty payroll groups of employees who are payroll-active and have a
    ''' non-zero effective salary. Groups held only by zero-salary employees are therefore absent.
    ''' </summary>
    Public Function PayrollGroupsTable() As DataTable
        If Not EnsurePayrollSchemaReady(False) Then Return New DataTable
        Dim salaryWhere As String = EffectivePayrollSalaryWhere("")
        Return OBJ.GetDataTable("
SELECT DISTINCT ISNULL(EmpPayrollGroup,N'') AS PayrollGroup
FROM dbo.TblTree
WHERE ISNULL(Del,0)<>1
  AND ISNULL(EmpPayrollActive,1)=1
  AND " & salaryWhere & "
  AND ISNULL(EmpPayrollGroup,N'')<>N''
ORDER BY PayrollGroup")
    End Function

    ''' <summary>
    ''' On schema failure this returns the shape from CreatePayrollLinesTable instead of a bare
    ''' DataTable.
    ''' </summary>
    Public Function PayrollRunLinesTable(ByVal payrollRunId As Long) As DataTable
        If Not EnsurePayrollSchemaReady(True) Then Return CreatePayrollLinesTable()
        Return OBJ.GetDataTable("
SELECT
    PayrollLineID,
    PayrollRunID,
    TreeID,
    TreeCostID,
    EmployeeName,
    EmpBioID,
    PayrollGroup,
    BaseSalary,
    BioTimeBasicSalary,
    BioTimeTotalIncrease,
    BioTimeTotalDeduction,
    BioTimeNetSalary,
    BioTimeLoanDeduction,
    BioTimeAdvanceDeduction,
    BioTimeReimbursement,
    BioTimeTaxDeduction,
    BioTimeSocialSecurityDeduction,
    ActualWorkedMinutes,
    StandardWorkedHours,
    HourlySalaryRate,
    AttendanceNetSalary,
    SalaryCalcMode,
    TotalWorkedMinutes,
    DutyWorkedMinutes,
    LateMinutes,
    EarlyLeaveMinutes,
    ShortMinutes,
    AbsentMinutes,
    LeaveMinutes,
    WorkDay,
    ManualIncrease,
    ManualDeduction,
    FinalNetSalary,
    VarianceSalary,
    ReviewStatus,
    ReviewMessage,
    QaidID,
    QaidDocumentType,
    QaidDocumentID,
    Del
FROM TblPayrollLine
WHERE PayrollRunID=" & payrollRunId & " AND ISNULL(Del,0)<>1
ORDER BY EmployeeName")
    End Function

    ''' <summary>
    ''' Returns the components of a whole run, grouped by line and ordered by component id within
    ''' each line.
    ''' </summary>
    Public Function PayrollRunComponentsTable(ByVal payrollRunId As Long) As DataTable
        If Not EnsurePayrollSchemaReady(True) Then Return CreatePayrollComponentsTable()
        Return OBJ.GetDataTable("
SELECT
    PayrollComponentID,
    PayrollRunID,
    PayrollLineID,
    TreeID,
    PayrollComponentTypeID,
    ComponentCode,
    ComponentName,
    ComponentSource,
    ComponentType,
    ComponentDirection,
    Quantity,
    Amount,
    DebitTreeID,
    CreditTreeID,
    RequiresAccount,
    AffectsNet,
    PostMode,
    SourceRef,
    ComponentNote,
    Del
FROM TblPayrollComponent
WHERE PayrollRunID=" & payrollRunId & " AND ISNULL(Del,0)<>1
ORDER BY PayrollLineID, PayrollComponentID")
    End Function

    ''' <summary>
    ''' Same columns as the run-level query, filtered to a single payroll line.
    ''' </summary>
    Public Function PayrollLineComponentsTable(ByVal payrollLineId As Long) As DataTable
        If Not EnsurePayrollSchemaReady(True) Then Return CreatePayrollComponentsTable()
        Return OBJ.GetDataTable("
SELECT
    PayrollComponentID,
    PayrollRunID,
    PayrollLineID,
    TreeID,
    PayrollComponentTypeID,
    ComponentCode,
    ComponentName,
    ComponentSource,
    ComponentType,
    ComponentDirection,
    Quantity,
    Amount,
    DebitTreeID,
    CreditTreeID,
    RequiresAccount,
    AffectsNet,
    PostMode,
    SourceRef,
    ComponentNote,
    Del
FROM TblPayrollComponent
WHERE PayrollLineID=" & payrollLineId & " AND ISNULL(Del,0)<>1
ORDER BY PayrollComponentID")
    End Function

    ''' <summary>
    ''' Does not check the schema. Returns Nothing when the query yields no table, or when no active
    ''' run has this id.
    ''' </summary>
    Public Function PayrollRunRow(ByVal payrollRunId As Long) As DataRow
        Dim dt As DataTable = OBJ.GetDataTable("SELECT TOP(1) * FROM TblPayrollRun WHERE PayrollRunID=" & payrollRunId & " AND ISNULL(Del,0)<>1")
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return Nothing
        Return dt.Rows(0)
    End Function

    ''' <summary>
    ''' Matches only a Posted run with exactly the same start and end dates, not an overlapping one.
    ''' A non-zero excludePayrollRunId lets a run being edited ignore itself.
    ''' </summary>
    Public Function HasPostedRun(ByVal periodStart As Date, ByVal periodEnd As Date, Optional ByVal excludePayrollRunId As Long = 0) As Boolean
        Dim excludeSql As String = If(excludePayrollRunId <> 0, " AND PayrollRunID<>" & excludePayrollRunId, "")
        Dim sql As String = "SELECT TOP(1) PayrollRunID FROM TblPayrollRun WHERE PeriodStart=" & SqlDate(periodStart) & " AND PeriodEnd=" & SqlDate(periodEnd) & " AND RunStatus=N'Posted' AND ISNULL(Del,0)<>1" & excludeSql
        Return OBJ.CheckRecordExsist(sql)
    End Function

    ''' <summary>
    ''' Nothing becomes "", and the fixed label that PayrollEmployeeConflictMap shows for an empty
    ''' group also maps to "", meaning no group filter.
    ''' </summary>
    Private Function NormalizePayrollGroup(ByVal value As String) As String
        value = (If(value, "")).Trim()
        If value = "كل الموظفين" Then Return ""
        Return value
    End Function

    ''' <summary>
    ''' Builds a SQL CASE for the effective salary. A non-zero EmpMoratab wins. Otherwise EmpHoures
    ''' × EmpHouresMoratab is used, rounded to 3 places, when both are non-zero; otherwise the
    ''' result is 0. For example, EmpMoratab 0, EmpHoures 160 and EmpHouresMoratab 12.5 give 2000.
    ''' An alias "tr" yields "tr.EmpMoratab", and a blank or Nothing alias adds no prefix.
    ''' </summary>
    Public Function EffectivePayrollSalarySql(Optional ByVal aliasName As String = "") As String
        Dim prefix As String = If(aliasName Is Nothing OrElse aliasName.Trim() = "", "", aliasName.Trim() & ".")
        Return "CASE " &
               "WHEN ISNULL(" & prefix & "EmpMoratab,0)<>0 THEN ISNULL(" & prefix & "EmpMoratab,0) " &
               "WHEN ISNULL(" & prefix & "EmpHoures,0)<>0 AND ISNULL(" & prefix & "EmpHouresMoratab,0)<>0 THEN ROUND(ISNULL(" & prefix & "EmpHoures,0)*ISNULL(" & prefix & "EmpHouresMoratab,0),3) " &
               "ELSE 0 END"
    End Function

    ''' <summary>
    ''' Wraps the salary CASE into a WHERE condition that keeps only non-zero effective salaries.
    ''' </summary>
    Public Function EffectivePayrollSalaryWhere(Optional ByVal aliasName As String = "") As String
        Return "(" & EffectivePayrollSalarySql(aliasName) & ")<>0"
    End Function

    ''' <summary>
    ''' The run number is the start month as yyyyMM. A group is appended after a hyphen, for example
    ''' "&lt;yyyyMM&gt;-Sales", and the text is capped at 50 characters before the branch mark is
    ''' added.
    ''' </summary>
    Private Function BuildPayrollRunNo(ByVal periodStart As Date, ByVal payrollGroup As String) As String
        Dim baseNo As String = periodStart.ToString("yyyyMM", CultureInfo.InvariantCulture)
        payrollGroup = NormalizePayrollGroup(payrollGroup)
        If payrollGroup = "" Then Return WithBranchMark(baseNo)
        Dim result As String = baseNo & "-" & payrollGroup
        If result.Length > 50 Then result = result.Substring(0, 50)
        Return WithBranchMark(result)
    End Function

    ''' <summary>
    ''' Outside a branch database the number is returned unchanged. Inside one, "-ف" plus BranchID
    ''' is appended, and the base is cut so the total stays within 50 characters. For example,
    ''' BranchID 7 gives a 3-character mark, so the base keeps at most 47 characters.
    ''' </summary>
    Private Function WithBranchMark(ByVal runNo As String) As String
        If Not SilaBranchMode.IsBranchDatabase Then Return runNo
        Dim mark As String = "-ف" & SilaBranchMode.BranchID.ToString(CultureInfo.InvariantCulture)
        If runNo.Length + mark.Length > 50 Then runNo = runNo.Substring(0, 50 - mark.Length)
        Return runNo & mark
    End Function

    ''' <summary>
    ''' Builds one message listing up to 10 distinct "name (conflicting run)" items, in the order of
    ''' the given lines. A blank name falls back to "TreeID n". If conflicts exist but none match a
    ''' line, the message has no names. Returns "" when there are no conflicts.
    ''' </summary>
    Private Function PayrollEmployeeConflictMessage(ByVal periodStart As Date, ByVal periodEnd As Date, ByVal lines As DataTable, Optional ByVal excludePayrollRunId As Long = 0) As String
        Dim conflicts As Dictionary(Of Long, String) = PayrollEmployeeConflictMap(periodStart, periodEnd, lines, excludePayrollRunId)
        If conflicts.Count = 0 Then Return ""

        Dim parts As New List(Of String)
        For Each r As DataRow In lines.Rows
            Dim treeId As Long = ToLong(r("TreeID"))
            If treeId <> 0 AndAlso conflicts.ContainsKey(treeId) Then
                Dim employeeName As String = LineText(r, "EmployeeName")
                If employeeName = "" Then employeeName = "TreeID " & treeId
                Dim itemText As String = employeeName & " (" & conflicts(treeId) & ")"
                If Not parts.Contains(itemText) Then parts.Add(itemText)
                ' Caps the list so the message stays short.
                If parts.Count >= 10 Then Exit For
            End If
        Next

        Dim employeesText As String = If(parts.Count = 0, "", " " & String.Join("، ", parts.ToArray()))
        Return "يوجد موظفون لهم كشف مرتبات محفوظ في فترة متداخلة ولا يمكن حفظهم مرة أخرى:" & employeesText
    End Function

    ''' <summary>
    ''' Maps each conflicting employee TreeID to a description of one saved Draft, Reviewed or
    ''' Posted run that overlaps the period. Two periods overlap when the existing start is on or
    ''' before the new end and the existing end is on or after the new start. An inverted period or
    ''' an unready schema yields an empty map.
    ''' </summary>
    Private Function PayrollEmployeeConflictMap(ByVal periodStart As Date, ByVal periodEnd As Date, ByVal employees As DataTable, Optional ByVal excludePayrollRunId As Long = 0) As Dictionary(Of Long, String)
        Dim result As New Dictionary(Of Long, String)
        If periodStart.Date > periodEnd.Date Then Return result
        If Not EnsurePayrollSchemaReady(False) Then Return result

        Dim employeeIds As New HashSet(Of Long)
        ' When employees is Nothing, no filter applies and every employee in an overlapping run is
        ' reported. A table with no non-zero TreeIDs returns an empty map.
        If employees IsNot Nothing Then
            For Each r As DataRow In employees.Rows
                Dim treeId As Long = ToLong(r("TreeID"))
                If treeId <> 0 AndAlso Not employeeIds.Contains(treeId) Then employeeIds.Add(treeId)
            Next
            If employeeIds.Count = 0 Then Return result
        End If

        ' Lets a run being re-saved skip its own lines.
        Dim excludeSql As String = If(excludePayrollRunId <> 0, " AND r.PayrollRunID<>" & excludePayrollRunId, "")
        Dim conflicts As DataTable = OBJ.GetDataTable("
SELECT
    l.TreeID,
    r.PayrollRunID,
    ISNULL(r.RunNo,N'') AS RunNo,
    ISNULL(r.PayrollGroup,N'') AS PayrollGroup,
    r.PeriodStart,
    r.PeriodEnd
FROM TblPayrollLine l
INNER JOIN TblPayrollRun r ON r.PayrollRunID=l.PayrollRunID
WHERE ISNULL(l.Del,0)<>1
  AND ISNULL(r.Del,0)<>1
  AND ISNULL(r.RunStatus,N'') IN (N'Draft',N'Reviewed',N'Posted')
  AND ISNULL(l.TreeID,0)<>0
  AND r.PeriodStart<=" & SqlDate(periodEnd.Date) & "
  AND r.PeriodEnd>=" & SqlDate(periodStart.Date) & excludeSql & "
ORDER BY r.PayrollRunID DESC")
        If conflicts Is Nothing Then Return result

        For Each r As DataRow In conflicts.Rows
            Dim treeId As Long = ToLong(r("TreeID"))
            If treeId = 0 Then Continue For
            ' The filter applies only when employee ids were collected; an empty set here means
            ' the caller passed Nothing.
            If employeeIds.Count > 0 AndAlso Not employeeIds.Contains(treeId) Then Continue For
            ' Rows arrive newest run first, so each employee keeps the highest-numbered
            ' overlapping run.
            If result.ContainsKey(treeId) Then Continue For

            ' A blank run number falls back to the run id.
            Dim runNoText As String = Convert.ToString(r("RunNo")).Trim()
            If runNoText = "" Then runNoText = ToLong(r("PayrollRunID")).ToString(CultureInfo.InvariantCulture)

            Dim groupText As String = Convert.ToString(r("PayrollGroup")).Trim()
            ' An empty group is shown with the same label that NormalizePayrollGroup maps back to
            ' "".
            If groupText = "" Then groupText = "كل الموظفين"

            ' Dates are formatted with the invariant culture so the message does not depend on the
            ' machine's locale.
            Dim startText As String = CDate(r("PeriodStart")).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            Dim endText As String = CDate(r("PeriodEnd")).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            Dim msg As String = "كشف " & runNoText & " - مجموعة " & groupText & " - من " & startText & " إلى " & endText
            result.Add(treeId, msg)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns active, non-deleted component types, ordered by SortNo and then by id.
    ''' </summary>
    Public Function PayrollComponentTypesTable() As DataTable
        If Not EnsurePayrollSchemaReady(True) Then Return New DataTable
        Return OBJ.GetDataTable("SELECT * FROM TblPayrollComponentType WHERE ISNULL(Del,0)<>1 AND ISNULL(IsActive,1)=1 ORDER BY SortNo, PayrollComponentTypeID")
    End Function

    ''' <summary>
    ''' Restricts to recurring Earning or Deduction types that do not come from BioTime, and leaves
    ''' out the listed built-in component codes.
    ''' </summary>
    Public Function PayrollEmployeeComponentTypesTable() As DataTable
        If Not EnsurePayrollSchemaReady(True) Then Return New DataTable
        Return OBJ.GetDataTable("
SELECT *
FROM TblPayrollComponentType
WHERE ISNULL(Del,0)<>1
  AND ISNULL(IsActive,1)=1
  AND ISNULL(IsRecurring,0)=1
  AND ISNULL(ComponentDirection,N'') IN (N'Earning',N'Deduction')
  AND ISNULL(ComponentSource,N'')<>N'BioTime'
  AND ISNULL(ComponentCode,N'') NOT IN (N'VELRATO_BASE',N'BT_NET',N'BT_ATTENDANCE',N'VELRATO_NET_ADJUSTMENT',N'VELRATO_BIOTIME_DIFF_REVENUE',N'VELRATO_BIOTIME_DIFF_EXPENSE')
ORDER BY SortNo, PayrollComponentTypeID")
    End Function

    ''' <summary>
    ''' The direction filter is added only when the argument is Earning or Deduction, ignoring case.
    ''' Any other value, including blank, returns both directions. ISNULL supplies fallbacks, such
    ''' as CalcMethod Fixed and PostMode EmployeeNet.
    ''' </summary>
    Public Function PayrollManualComponentTypesTable(Optional ByVal direction As String = "") As DataTable
        If Not EnsurePayrollSchemaReady(True) Then Return New DataTable

        direction = (If(direction, "")).Trim()
        Dim filter As String = ""
        If direction.Equals("Earning", StringComparison.OrdinalIgnoreCase) OrElse direction.Equals("Deduction", StringComparison.OrdinalIgnoreCase) Then
            filter = " AND ComponentDirection=N'" & direction & "'"
        End If

        Return OBJ.GetDataTable("
SELECT
    PayrollComponentTypeID,
    ISNULL(ComponentCode,N'') AS ComponentCode,
    ISNULL(ComponentName,N'') AS ComponentName,
    ISNULL(ComponentSource,N'Manual') AS ComponentSource,
    ISNULL(ComponentType,N'Earning') AS ComponentType,
    ISNULL(ComponentDirection,N'Earning') AS ComponentDirection,
    ISNULL(DebitTreeID,0) AS DebitTreeID,
    ISNULL(CreditTreeID,0) AS CreditTreeID,
    ISNULL(RequiresAccount,0) AS RequiresAccount,
    ISNULL(CalcMethod,N'Fixed') AS CalcMethod,
    ISNULL(CalcBaseMode,N'BaseSalary') AS CalcBaseMode,
    ISNULL(DefaultAmount,0) AS DefaultAmount,
    ISNULL(DefaultRate,0) AS DefaultRate,
    ISNULL(AffectsNet,1) AS AffectsNet,
    ISNULL(PostMode,N'EmployeeNet') AS PostMode
FROM TblPayrollComponentType
WHERE ISNULL(Del,0)<>1
  AND ISNULL(IsActive,1)=1
  AND ISNULL(IsManualAllowed,1)=1
  AND ISNULL(ComponentSource,N'')<>N'BioTime'
  AND ISNULL(ComponentDirection,N'') IN (N'Earning',N'Deduction')" & filter & "
ORDER BY SortNo, PayrollComponentTypeID")
    End Function

    ''' <summary>
    ''' Includes inactive types as well. The debit and credit labels read "TreeNum-TreeName", or ''
    ''' when the account id matches no tree row.
    ''' </summary>
    Public Function PayrollComponentTypesAdminTable() As DataTable
        If Not EnsurePayrollSchemaReady(True) Then Return New DataTable
        Return OBJ.GetDataTable("
SELECT
    ct.*,
    ISNULL(CONVERT(nvarchar, debitTree.TreeNum) + N'-' + debitTree.TreeName, N'') AS DebitTreeName,
    ISNULL(CONVERT(nvarchar, creditTree.TreeNum) + N'-' + creditTree.TreeName, N'') AS CreditTreeName
FROM dbo.TblPayrollComponentType ct
LEFT JOIN dbo.TblTree debitTree ON debitTree.TreeID=ISNULL(ct.DebitTreeID,0)
LEFT JOIN dbo.TblTree creditTree ON creditTree.TreeID=ISNULL(ct.CreditTreeID,0)
WHERE ISNULL(ct.Del,0)<>1
ORDER BY ct.SortNo, ct.PayrollComponentTypeID")
    End Function

    ''' <summary>
    ''' Each employee assignment is joined to the employee, for name and effective salary, and to
    ''' its component type. The left joins keep an assignment whose employee or type row is absent.
    ''' </summary>
    Public Function PayrollEmployeeComponentsTable() As DataTable
        If Not EnsurePayrollSchemaReady(True) Then Return New DataTable
        Dim table As DataTable = OBJ.GetDataTable("
SELECT
    ec.EmployeeComponentID,
    ec.TreeID,
    ISNULL(tr.TreeName,N'') AS EmployeeName,
    ISNULL(tr.EmpBioID,N'') AS EmpBioID,
    " & EffectivePayrollSalarySql("tr") & " AS BaseSalary,
    ec.PayrollComponentTypeID,
    ISNULL(ct.ComponentCode,N'') AS ComponentCode,
    ISNULL(ct.ComponentName,N'') AS ComponentName,
    ISNULL(ct.ComponentDirection,N'') AS ComponentDirection,
    ISNULL(ct.ComponentType,N'') AS ComponentType,
    ISNULL(ct.CalcMethod,N'Fixed') AS CalcMethod,
    ISNULL(ct.CalcBaseMode,N'BaseSalary') AS CalcBaseMode,
    ISNULL(ct.DefaultAmount,0) AS DefaultAmount,
    ISNULL(ct.DefaultRate,0) AS DefaultRate,
    ISNULL(ec.Amount,0) AS Amount,
    ISNULL(ec.Rate,0) AS Rate,
    ISNULL(ec.Quantity,0) AS Quantity,
    ec.DateFrom,
    ec.DateTo,
    ISNULL(ec.IsActive,1) AS IsActive,
    ISNULL(ec.ComponentNote,N'') AS ComponentNote
FROM dbo.TblPayrollEmployeeComponent ec
LEFT JOIN dbo.TblTree tr ON tr.TreeID=ec.TreeID
LEFT JOIN dbo.TblPayrollComponentType ct ON ct.PayrollComponentTypeID=ec.PayrollComponentTypeID
WHERE ISNULL(ec.Del,0)<>1
ORDER BY ISNULL(tr.TreeName,N''), ec.EmployeeComponentID DESC")
        ' Runs on the loaded table before it is returned to the caller.
        FillPayrollEmployeeComponentCalculatedColumns(table)
        Return table
    End Function

    ''' <summary>
    ''' Matching ignores case and surrounding spaces. For example, "Adjustment" gives Earning,
    ''' "Deduction" gives Deduction, and anything unlisted, including blank, gives Info.
    ''' </summary>
    Public Function PayrollComponentDefaultDirection(ByVal componentType As String) As String
        Select Case (If(componentType, "")).Trim.ToLowerInvariant()
            Case "deduction"
                Return "Deduction"
            Case "basic", "net", "earning", "adjustment"
                Return "Earning"
            Case Else
                Return "Info"
        End Select
    End Function

    ''' <summary>
    ''' Returns a non-negative amount rounded to 3 places. RateOfBase uses rate-base × rate / 100:
    ''' with base 2000, rate 0 and defaultRate 5, the result is 100. QuantityRate uses quantity ×
    ''' rate: 8 × 12.5 gives 100. Fixed returns |amount|, so -50 gives 50.
    ''' </summary>
    Public Function PayrollComponentCalculatedAmount(ByVal calcMethod As String,
                                                     ByVal baseSalary As Decimal,
                                                     ByVal amount As Decimal,
                                                     ByVal rate As Decimal,
                                                     ByVal quantity As Decimal,
                                                     ByVal defaultAmount As Decimal,
                                                     ByVal defaultRate As Decimal,
                                                     Optional ByVal calcBaseMode As String = "BaseSalary",
                                                     Optional ByVal sourceSalary As Decimal = 0D,
                                                     Optional ByVal runningNet As Decimal = 0D) As Decimal
        Dim method As String = NormalizePayrollCalcMethod(calcMethod)
        Dim finalAmount As Decimal = amount
        ' An amount or rate within 0.000001 of zero counts as unset and takes the type default.
        ' Quantity has no default fallback.
        If Math.Abs(finalAmount) < 0.000001D Then finalAmount = defaultAmount

        Dim finalRate As Decimal = rate
        If Math.Abs(finalRate) < 0.000001D Then finalRate = defaultRate

        Select Case method.ToLowerInvariant()
            Case "rateofbase"
                Return Math.Round(Math.Abs((PayrollRateBase(calcBaseMode, baseSalary, sourceSalary, runningNet) * finalRate) / 100D), 3)
            Case "quantityrate"
                Return Math.Round(Math.Abs(quantity * finalRate), 3)
            Case Else
                Return Math.Round(Math.Abs(finalAmount), 3)
        End Select
    End Function

    ''' <summary>
    ''' SourceSalary and RunningNet modes use their value only when its magnitude is at least 0.001.
    ''' Otherwise, and for any other mode, baseSalary is the base.
    ''' </summary>
    Private Function PayrollRateBase(ByVal calcBaseMode As String,
                                      ByVal baseSalary As Decimal,
                                      ByVal sourceSalary As Decimal,
                                      ByVal runningNet As Decimal) As Decimal
        Select Case NormalizePayrollCalcBaseMode(calcBaseMode).ToLowerInvariant()
            Case "sourcesalary"
                If Math.Abs(sourceSalary) >= 0.001D Then Return sourceSalary
            Case "runningnet"
                If Math.Abs(runningNet) >= 0.001D Then Return runningNet
        End Select
        Return baseSalary
    End Function

    ''' <summary>
    ''' Accepts several spellings, ignoring case and spaces. Anything unrecognized, including
    ''' Nothing, is treated as Fixed.
    ''' </summary>
    Private Function NormalizePayrollCalcMethod(ByVal calcMethod As String) As String
        Select Case (If(calcMethod, "")).Trim.ToLowerInvariant()
            Case "rateofbase", "percentofbase", "percentage"
                Return "RateOfBase"
            Case "quantityrate", "quantity_rate", "quantity*rate"
                Return "QuantityRate"
            Case Else
                Return "Fixed"
        End Select
    End Function
End Module
