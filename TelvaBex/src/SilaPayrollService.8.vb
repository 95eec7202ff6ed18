' Builds the per-employee attendance summary queries and the helpers that turn payroll results
' into saved rows. Four functions return SQL text that summarises attendance over
' @DateFrom..@DateTo: one pair per database dialect (SQL Server and PostgreSQL), and one pair per
' source (pay-code results or raw clock punches). All four return the same column names, so a
' caller can read any of them the same way. AddComponent and AddEmployeeComponent append in-memory
' component rows whose run, line and component IDs stay 0 until saving. InsertPayrollLine writes a
' line row; InsertPayrollComponent takes a run id and a line id, and those values replace the 0
' placeholders.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraRichEdit.Model
Imports DevExpress.XtraSpreadsheet
Imports Newtonsoft.Json
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports System.Drawing
Imports DevExpress.XtraEditors.ViewInfo
Imports System.Text.RegularExpressions


Partial Public Module SilaPayrollService

    Private Function GetBioTimeSqlServerPayCodeAttendanceSql() As String
        ' PayMinutes takes the first non-null of minutes, hours*60 and duration/60.0, and falls
        ' back to 0. For example, minutes NULL with hours 7.5 gives 450. Codes are upper-cased and
        ' a missing pay code becomes an empty string, so it matches no bucket but still adds to
        ' RawPunchCount. ActualWorked, TotalWorked and DutyWorked receive the identical sum of the
        ' worked code list. WorkDay sums the row's workday value for worked codes only.
        ' SinglePunchDayCount is fixed at 0 because this source has no punch days.
        Return "
WITH paycodes AS (
    SELECT
        CAST(e.emp_code AS NVARCHAR(50)) AS EmpID_BioTime,
        UPPER(ISNULL(pc.code, N'')) AS PayCode,
        ISNULL(p.workday, 0) AS WorkDayValue,
        CAST(COALESCE(p.minutes, p.hours * 60, p.duration / 60.0, 0) AS DECIMAL(18,3)) AS PayMinutes
    FROM att_payloadpaycode p
    INNER JOIN personnel_employee e ON e.id = p.emp_id
    LEFT JOIN att_paycode pc ON pc.id = p.pay_code_id
    WHERE p.att_date BETWEEN @DateFrom AND @DateTo
)
SELECT
    EmpID_BioTime,
    CAST(SUM(CASE WHEN PayCode IN (N'REG',N'NOT',N'WOT',N'HOT',N'OT1',N'OT2',N'OT3',N'CPL') THEN PayMinutes ELSE 0 END) AS DECIMAL(18,3)) AS ActualWorkedMinutes,
    CAST(SUM(CASE WHEN PayCode IN (N'REG',N'NOT',N'WOT',N'HOT',N'OT1',N'OT2',N'OT3',N'CPL') THEN PayMinutes ELSE 0 END) AS DECIMAL(18,3)) AS TotalWorkedMinutes,
    CAST(SUM(CASE WHEN PayCode IN (N'REG',N'NOT',N'WOT',N'HOT',N'OT1',N'OT2',N'OT3',N'CPL') THEN PayMinutes ELSE 0 END) AS DECIMAL(18,3)) AS DutyWorkedMinutes,
    CAST(SUM(CASE WHEN PayCode=N'L' THEN PayMinutes ELSE 0 END) AS DECIMAL(18,3)) AS LateMinutes,
    CAST(SUM(CASE WHEN PayCode=N'E' THEN PayMinutes ELSE 0 END) AS DECIMAL(18,3)) AS EarlyLeaveMinutes,
    CAST(SUM(CASE WHEN PayCode IN (N'L',N'E') THEN PayMinutes ELSE 0 END) AS DECIMAL(18,3)) AS ShortMinutes,
    CAST(SUM(CASE WHEN PayCode=N'A' THEN PayMinutes ELSE 0 END) AS DECIMAL(18,3)) AS AbsentMinutes,
    CAST(SUM(CASE WHEN PayCode IN (N'AL',N'SL',N'CL',N'ML',N'COL',N'BT',N'CP',N'CPL') THEN PayMinutes ELSE 0 END) AS DECIMAL(18,3)) AS LeaveMinutes,
    CAST(SUM(CASE WHEN PayCode IN (N'REG',N'NOT',N'WOT',N'HOT',N'OT1',N'OT2',N'OT3',N'CPL') THEN WorkDayValue ELSE 0 END) AS DECIMAL(18,3)) AS WorkDay,
    CAST(COUNT(*) AS DECIMAL(18,3)) AS RawPunchCount,
    CAST(0 AS DECIMAL(18,3)) AS SinglePunchDayCount,
    CAST(N'att_payloadpaycode' AS NVARCHAR(50)) AS AttendanceSource
FROM paycodes
GROUP BY EmpID_BioTime
ORDER BY EmpID_BioTime"
    End Function

    ''' <summary>
    ''' PostgreSQL counterpart of the pay-code query, with the same buckets, code lists and output
    ''' columns.
    ''' </summary>
    Private Function GetBioTimePostgrePayCodeAttendanceSql() As String
        ' Aliases are double-quoted because PostgreSQL folds unquoted identifiers to lower case;
        ' without the quotes, columns such as EmpID_BioTime would come back lower-cased. The ::
        ' casts stand in for SQL Server's CAST, and the result still uses numeric(18,3).
        Return "
WITH paycodes AS (
    SELECT
        e.emp_code::text AS ""EmpID_BioTime"",
        UPPER(COALESCE(pc.code, '')) AS ""PayCode"",
        COALESCE(p.workday, 0)::numeric AS ""WorkDayValue"",
        COALESCE(p.minutes, p.hours * 60, p.duration / 60.0, 0)::numeric(18,3) AS ""PayMinutes""
    FROM att_payloadpaycode p
    INNER JOIN personnel_employee e ON e.id = p.emp_id
    LEFT JOIN att_paycode pc ON pc.id = p.pay_code_id
    WHERE p.att_date BETWEEN @DateFrom AND @DateTo
)
SELECT
    ""EmpID_BioTime"",
    SUM(CASE WHEN ""PayCode"" IN ('REG','NOT','WOT','HOT','OT1','OT2','OT3','CPL') THEN ""PayMinutes"" ELSE 0 END)::numeric(18,3) AS ""ActualWorkedMinutes"",
    SUM(CASE WHEN ""PayCode"" IN ('REG','NOT','WOT','HOT','OT1','OT2','OT3','CPL') THEN ""PayMinutes"" ELSE 0 END)::numeric(18,3) AS ""TotalWorkedMinutes"",
    SUM(CASE WHEN ""PayCode"" IN ('REG','NOT','WOT','HOT','OT1','OT2','OT3','CPL') THEN ""PayMinutes"" ELSE 0 END)::numeric(18,3) AS ""DutyWorkedMinutes"",
    SUM(CASE WHEN ""PayCode"" = 'L' THEN ""PayMinutes"" ELSE 0 END)::numeric(18,3) AS ""LateMinutes"",
    SUM(CASE WHEN ""PayCode"" = 'E' THEN ""PayMinutes"" ELSE 0 END)::numeric(18,3) AS ""EarlyLeaveMinutes"",
    SUM(CASE WHEN ""PayCode"" IN ('L','E') THEN ""PayMinutes"" ELSE 0 END)::numeric(18,3) AS ""ShortMinutes"",
    SUM(CASE WHEN ""PayCode"" = 'A' THEN ""PayMinutes"" ELSE 0 END)::numeric(18,3) AS ""AbsentMinutes"",
    SUM(CASE WHEN ""PayCode"" IN ('AL','SL','CL','ML','COL','BT','CP','CPL') THEN ""PayMinutes"" ELSE 0 END)::numeric(18,3) AS ""LeaveMinutes"",
    SUM(CASE WHEN ""PayCode"" IN ('REG','NOT','WOT','HOT','OT1','OT2','OT3','CPL') THEN ""WorkDayValue"" ELSE 0 END)::numeric(18,3) AS ""WorkDay"",
    COUNT(*)::numeric(18,3) AS ""RawPunchCount"",
    0::numeric(18,3) AS ""SinglePunchDayCount"",
    'att_payloadpaycode'::text AS ""AttendanceSource""
FROM paycodes
GROUP BY ""EmpID_BioTime""
ORDER BY ""EmpID_BioTime"""
    End Function

    ''' <summary>
    ''' SQL Server query that derives attendance from raw clock punches in iclock_transaction when
    ''' pay-code results are not used.
    ''' </summary>
    Private Function GetBioTimeSqlServerRawPunchSql() As String
        ' The employee code is taken from the transaction when it is non-empty, otherwise from the
        ' joined employee row. Punches where both are missing or blank are dropped. A NULL
        ' is_attendance counts as an attendance punch. The daily CTE keeps one row per employee
        ' per calendar date of punch_time. Only days with two or more punches add worked minutes.
        ' For example, punches at 08:00, 12:00 and 16:30 give 510 minutes with punch_count 3. A
        ' one-punch day adds 0 minutes but still counts in WorkDay (the number of days) and in
        ' SinglePunchDayCount. Late, early, absent and leave columns are 0 because punches carry
        ' no such codes.
        Return "
WITH daily AS (
    SELECT
        CAST(COALESCE(NULLIF(CAST(t.emp_code AS NVARCHAR(50)), N''), CAST(e.emp_code AS NVARCHAR(50))) AS NVARCHAR(50)) AS EmpID_BioTime,
        CAST(t.punch_time AS date) AS punch_date,
        MIN(CAST(t.punch_time AS datetime)) AS first_punch,
        MAX(CAST(t.punch_time AS datetime)) AS last_punch,
        COUNT(*) AS punch_count
    FROM iclock_transaction t
    LEFT JOIN personnel_employee e ON e.id = t.emp_id
    WHERE CAST(t.punch_time AS date) BETWEEN @DateFrom AND @DateTo
      AND ISNULL(t.is_attendance, 1) <> 0
      AND COALESCE(NULLIF(CAST(t.emp_code AS NVARCHAR(50)), N''), CAST(e.emp_code AS NVARCHAR(50))) IS NOT NULL
      AND COALESCE(NULLIF(CAST(t.emp_code AS NVARCHAR(50)), N''), CAST(e.emp_code AS NVARCHAR(50))) <> N''
    GROUP BY COALESCE(NULLIF(CAST(t.emp_code AS NVARCHAR(50)), N''), CAST(e.emp_code AS NVARCHAR(50))), CAST(t.punch_time AS date)
)
SELECT
    EmpID_BioTime,
    CAST(SUM(CASE WHEN punch_count >= 2 THEN DATEDIFF(MINUTE, first_punch, last_punch) ELSE 0 END) AS DECIMAL(18,3)) AS ActualWorkedMinutes,
    CAST(SUM(CASE WHEN punch_count >= 2 THEN DATEDIFF(MINUTE, first_punch, last_punch) ELSE 0 END) AS DECIMAL(18,3)) AS TotalWorkedMinutes,
    CAST(0 AS DECIMAL(18,3)) AS DutyWorkedMinutes,
    CAST(0 AS DECIMAL(18,3)) AS LateMinutes,
    CAST(0 AS DECIMAL(18,3)) AS EarlyLeaveMinutes,
    CAST(0 AS DECIMAL(18,3)) AS ShortMinutes,
    CAST(0 AS DECIMAL(18,3)) AS AbsentMinutes,
    CAST(0 AS DECIMAL(18,3)) AS LeaveMinutes,
    CAST(COUNT(*) AS DECIMAL(18,3)) AS WorkDay,
    CAST(SUM(punch_count) AS DECIMAL(18,3)) AS RawPunchCount,
    CAST(SUM(CASE WHEN punch_count = 1 THEN 1 ELSE 0 END) AS DECIMAL(18,3)) AS SinglePunchDayCount,
    CAST(N'iclock_transaction' AS NVARCHAR(50)) AS AttendanceSource
FROM daily
GROUP BY EmpID_BioTime
ORDER BY EmpID_BioTime"
    End Function

    ''' <summary>
    ''' PostgreSQL counterpart of the raw-punch query, producing the same output columns.
    ''' </summary>
    Private Function GetBioTimePostgreRawPunchSql() As String
        ' Unlike the SQL Server version, punch_time is converted with AT TIME ZONE
        ' 'Africa/Tripoli' before the date is taken, so the day grouping and the date filter
        ' follow that zone. Minutes come from the epoch-second difference divided by 60, so they
        ' can be fractional. For example, 08:00:00 to 16:30:30 gives 510.5, whereas
        ' DATEDIFF(MINUTE) counts minute boundaries.
        Return "
WITH daily AS (
    SELECT
        COALESCE(NULLIF(t.emp_code::text, ''), e.emp_code::text) AS ""EmpID_BioTime"",
        (t.punch_time AT TIME ZONE 'Africa/Tripoli')::date AS punch_date,
        MIN(t.punch_time AT TIME ZONE 'Africa/Tripoli') AS first_punch,
        MAX(t.punch_time AT TIME ZONE 'Africa/Tripoli') AS last_punch,
        COUNT(*) AS punch_count
    FROM iclock_transaction t
    LEFT JOIN personnel_employee e ON e.id = t.emp_id
    WHERE (t.punch_time AT TIME ZONE 'Africa/Tripoli')::date BETWEEN @DateFrom AND @DateTo
      AND COALESCE(t.is_attendance, 1) <> 0
      AND COALESCE(NULLIF(t.emp_code::text, ''), e.emp_code::text) IS NOT NULL
      AND COALESCE(NULLIF(t.emp_code::text, ''), e.emp_code::text) <> ''
    GROUP BY COALESCE(NULLIF(t.emp_code::text, ''), e.emp_code::text), (t.punch_time AT TIME ZONE 'Africa/Tripoli')::date
)
SELECT
    ""EmpID_BioTime"",
    SUM(CASE WHEN punch_count >= 2 THEN EXTRACT(EPOCH FROM (last_punch - first_punch)) / 60 ELSE 0 END)::numeric(18,3) AS ""ActualWorkedMinutes"",
    SUM(CASE WHEN punch_count >= 2 THEN EXTRACT(EPOCH FROM (last_punch - first_punch)) / 60 ELSE 0 END)::numeric(18,3) AS ""TotalWorkedMinutes"",
    0::numeric(18,3) AS ""DutyWorkedMinutes"",
    0::numeric(18,3) AS ""LateMinutes"",
    0::numeric(18,3) AS ""EarlyLeaveMinutes"",
    0::numeric(18,3) AS ""ShortMinutes"",
    0::numeric(18,3) AS ""AbsentMinutes"",
    0::numeric(18,3) AS ""LeaveMinutes"",
    COUNT(*)::numeric(18,3) AS ""WorkDay"",
    SUM(punch_count)::numeric(18,3) AS ""RawPunchCount"",
    SUM(CASE WHEN punch_count = 1 THEN 1 ELSE 0 END)::numeric(18,3) AS ""SinglePunchDayCount"",
    'iclock_transaction'::text AS ""AttendanceSource""
FROM daily
GROUP BY ""EmpID_BioTime""
ORDER BY ""EmpID_BioTime"""
    End Function

    ''' <summary>
    ''' Writes one payroll line row for a run. Every column named here must exist in line, because
    ''' indexing a DataRow by an absent column name throws. PayrollGroup is the only value read
    ''' through LineText instead of direct indexing.
    ''' </summary>
    Private Function InsertPayrollLine(ByVal payrollRunId As Long, ByVal line As DataRow) As String
        ' The save time is formatted with the invariant culture, so the literal is always HH:mm:ss
        ' whatever the machine's regional settings.
        Dim saveTime As String = DateTime.Now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)
        ' Values are concatenated into the statement as literals through SqlText, SqlNumber and
        ' SqlDate. QaidID is written as 0 and Del as 0. SaveUser is the current User converted
        ' with ToLong.
        Dim sql As String = "INSERT INTO TblPayrollLine(" &
                            "PayrollRunID, TreeID, TreeCostID, EmployeeName, EmpBioID, PayrollGroup, BaseSalary, " &
                            "BioTimeBasicSalary, BioTimeTotalIncrease, BioTimeTotalDeduction, BioTimeNetSalary, " &
                            "BioTimeLoanDeduction, BioTimeAdvanceDeduction, BioTimeReimbursement, BioTimeTaxDeduction, " &
                            "BioTimeSocialSecurityDeduction, ActualWorkedMinutes, StandardWorkedHours, HourlySalaryRate, " &
                            "AttendanceNetSalary, SalaryCalcMode, TotalWorkedMinutes, DutyWorkedMinutes, LateMinutes, " &
                            "EarlyLeaveMinutes, ShortMinutes, AbsentMinutes, LeaveMinutes, WorkDay, ManualIncrease, ManualDeduction, " &
                            "FinalNetSalary, VarianceSalary, ReviewStatus, ReviewMessage, QaidID, " &
                            "SaveUser, SaveDate, SaveTime, Del" &
                            ") VALUES(" &
                            CStr(payrollRunId) & ", " &
                            CStr(ToLong(line("TreeID"))) & ", " &
                            CStr(ToLong(line("TreeCostID"))) & ", " &
                            SqlText(line("EmployeeName")) & ", " &
                            SqlText(line("EmpBioID")) & ", " &
                            SqlText(LineText(line, "PayrollGroup")) & ", " &
                            SqlNumber(line("BaseSalary")) & ", " &
                            SqlNumber(line("BioTimeBasicSalary")) & ", " &
                            SqlNumber(line("BioTimeTotalIncrease")) & ", " &
                            SqlNumber(line("BioTimeTotalDeduction")) & ", " &
                            SqlNumber(line("BioTimeNetSalary")) & ", " &
                            SqlNumber(line("BioTimeLoanDeduction")) & ", " &
                            SqlNumber(line("BioTimeAdvanceDeduction")) & ", " &
                            SqlNumber(line("BioTimeReimbursement")) & ", " &
                            SqlNumber(line("BioTimeTaxDeduction")) & ", " &
                            SqlNumber(line("BioTimeSocialSecurityDeduction")) & ", " &
                            SqlNumber(line("ActualWorkedMinutes")) & ", " &
                            SqlNumber(line("StandardWorkedHours")) & ", " &
                            SqlNumber(line("HourlySalaryRate")) & ", " &
                            SqlNumber(line("AttendanceNetSalary")) & ", " &
                            SqlText(line("SalaryCalcMode")) & ", " &
                            SqlNumber(line("TotalWorkedMinutes")) & ", " &
                            SqlNumber(line("DutyWorkedMinutes")) & ", " &
                            SqlNumber(line("LateMinutes")) & ", " &
                            SqlNumber(line("EarlyLeaveMinutes")) & ", " &
                            SqlNumber(line("ShortMinutes")) & ", " &
                            SqlNumber(line("AbsentMinutes")) & ", " &
                            SqlNumber(line("LeaveMinutes")) & ", " &
                            SqlNumber(line("WorkDay")) & ", " &
                            SqlNumber(line("ManualIncrease")) & ", " &
                            SqlNumber(line("ManualDeduction")) & ", " &
                            SqlNumber(line("FinalNetSalary")) & ", " &
                            SqlNumber(line("VarianceSalary")) & ", " &
                            SqlText(line("ReviewStatus")) & ", " &
                            SqlText(line("ReviewMessage")) & ", " &
                            "0, " &
                            CStr(ToLong(User)) & ", " &
                            SqlDate(DateTime.Today) & ", " &
                            "'" & saveTime & "', 0)"
        ' The string returned by OBJ.SqlCommand is passed back to the caller unchanged.
        Return OBJ.SqlCommand(sql, False)
    End Function

    ''' <summary>
    ''' Writes one component row. Run and line IDs come from the parameters, not from the row, so
    ''' the 0 placeholders set by AddComponent and AddEmployeeComponent are replaced here. The
    ''' caller must already hold the id of the line the component belongs to.
    ''' </summary>
    Private Function InsertPayrollComponent(ByVal payrollRunId As Long, ByVal payrollLineId As Long, ByVal component As DataRow) As String
        ' Same invariant-culture HH:mm:ss time stamp as InsertPayrollLine.
        Dim saveTime As String = DateTime.Now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)
        ' Flags RequiresAccount and AffectsNet, and the account tree IDs, are written as whole
        ' numbers via ToLong. Text columns go through SqlText and amounts through SqlNumber.
        Dim sql As String = "INSERT INTO TblPayrollComponent(PayrollRunID, PayrollLineID, TreeID, PayrollComponentTypeID, ComponentCode, ComponentName, ComponentSource, ComponentType, ComponentDirection, Quantity, Amount, DebitTreeID, CreditTreeID, RequiresAccount, AffectsNet, PostMode, SourceRef, ComponentNote, SaveUser, SaveDate, SaveTime, Del) VALUES(" &
                            CStr(payrollRunId) & ", " &
                            CStr(payrollLineId) & ", " &
                            CStr(ToLong(component("TreeID"))) & ", " &
                            CStr(ToLong(component("PayrollComponentTypeID"))) & ", " &
                            SqlText(component("ComponentCode")) & ", " &
                            SqlText(component("ComponentName")) & ", " &
                            SqlText(component("ComponentSource")) & ", " &
                            SqlText(component("ComponentType")) & ", " &
                            SqlText(component("ComponentDirection")) & ", " &
                            SqlNumber(component("Quantity")) & ", " &
                            SqlNumber(component("Amount")) & ", " &
                            CStr(ToLong(component("DebitTreeID"))) & ", " &
                            CStr(ToLong(component("CreditTreeID"))) & ", " &
                            CStr(ToLong(component("RequiresAccount"))) & ", " &
                            CStr(ToLong(component("AffectsNet"))) & ", " &
                            SqlText(component("PostMode")) & ", " &
                            SqlText(component("SourceRef")) & ", " &
                            SqlText(component("ComponentNote")) & ", " &
                            CStr(ToLong(User)) & ", " &
                            SqlDate(DateTime.Today) & ", " &
                            "'" & saveTime & "', 0)"
        ' Returns the OBJ.SqlCommand result string as-is.
        Return OBJ.SqlCommand(sql, False)
    End Function

#Region "Payroll Components"

    ''' <summary>
    ''' Appends one component row to table, overlaid with the setup row from defaults whose key
    ''' equals code. A missing table makes this a no-op. A code absent from defaults (or a Nothing
    ''' dictionary) keeps every caller-supplied value and uses the fallbacks below.
    ''' </summary>
    Private Sub AddComponent(ByVal table As DataTable, ByVal defaults As Dictionary(Of String, DataRow), ByVal treeId As Long, ByVal code As String, ByVal componentName As String, ByVal source As String, ByVal componentType As String, ByVal direction As String, ByVal quantity As Decimal, ByVal amount As Decimal, ByVal sourceRef As String, ByVal note As String)
        If table Is Nothing Then Exit Sub
        Dim setup As DataRow = Nothing
        ' Only an exact key match picks up the setup. Any other code leaves setup Nothing, and the
        ' type id becomes 0.
        If defaults IsNot Nothing AndAlso defaults.ContainsKey(code) Then setup = defaults(code)

        ' Identity, run and line IDs start at 0 and are filled only when InsertPayrollComponent
        ' writes the row.
        Dim newRow As DataRow = table.NewRow()
        newRow("PayrollComponentID") = 0L
        newRow("PayrollRunID") = 0L
        newRow("PayrollLineID") = 0L
        newRow("TreeID") = treeId
        newRow("PayrollComponentTypeID") = If(setup Is Nothing, 0L, ToLong(setup("PayrollComponentTypeID")))
        newRow("ComponentCode") = code
        ' A setup text value wins over the caller's argument only when it is non-blank after
        ' trimming. For example, a setup name of "  " keeps componentName, while "Housing"
        ' replaces it.
        newRow("ComponentName") = If(setup Is Nothing OrElse Convert.ToString(setup("ComponentName")).Trim() = "", componentName, Convert.ToString(setup("ComponentName")))
        newRow("ComponentSource") = If(setup Is Nothing OrElse Convert.ToString(setup("ComponentSource")).Trim() = "", source, Convert.ToString(setup("ComponentSource")))
        newRow("ComponentType") = If(setup Is Nothing OrElse Convert.ToString(setup("ComponentType")).Trim() = "", componentType, Convert.ToString(setup("ComponentType")))
        ' A missing setup and a blank configured direction both fall back to the caller's
        ' direction.
        Dim configuredDirection As String = If(setup Is Nothing, "", Convert.ToString(setup("ComponentDirection")))
        newRow("ComponentDirection") = If(configuredDirection.Trim() = "", direction, configuredDirection)
        newRow("Quantity") = quantity
        newRow("Amount") = amount
        ' Without a setup, account trees and RequiresAccount default to 0.
        newRow("DebitTreeID") = If(setup Is Nothing, 0L, ToLong(setup("DebitTreeID")))
        newRow("CreditTreeID") = If(setup Is Nothing, 0L, ToLong(setup("CreditTreeID")))
        newRow("RequiresAccount") = If(setup Is Nothing, 0L, ToLong(setup("RequiresAccount")))
        ' Without a setup, an "Info" direction (any letter case) gives AffectsNet 0 and any other
        ' direction gives 1. With a setup, its AffectsNet value is used as stored, even when the
        ' direction is Info.
        newRow("AffectsNet") = If(setup Is Nothing, If(String.Equals(direction, "Info", StringComparison.OrdinalIgnoreCase), 0, 1), ToLong(setup("AffectsNet")))
        ' PostMode falls back to EmployeeNet when there is no setup or the setup value is blank.
        newRow("PostMode") = If(setup Is Nothing OrElse Convert.ToString(setup("PostMode")).Trim() = "", "EmployeeNet", Convert.ToString(setup("PostMode")))
        newRow("SourceRef") = sourceRef
        newRow("ComponentNote") = note
        newRow("Del") = 0
        table.Rows.Add(newRow)
    End Sub

    ''' <summary>
    ''' Appends a row for a component assigned to an employee, copying type, direction, accounts and
    ''' quantity from componentRow. Does nothing when table or componentRow is Nothing.
    ''' </summary>
    Private Sub AddEmployeeComponent(ByVal table As DataTable, ByVal componentRow As DataRow, ByVal treeId As Long, ByVal amount As Decimal)
        If table Is Nothing OrElse componentRow Is Nothing Then Exit Sub

        Dim newRow As DataRow = table.NewRow()
        newRow("PayrollComponentID") = 0L
        newRow("PayrollRunID") = 0L
        newRow("PayrollLineID") = 0L
        newRow("TreeID") = treeId
        newRow("PayrollComponentTypeID") = ToLong(componentRow("PayrollComponentTypeID"))
        newRow("ComponentCode") = Convert.ToString(componentRow("ComponentCode"))
        newRow("ComponentName") = Convert.ToString(componentRow("ComponentName"))
        ' ComponentSource is always Sila here, whatever componentRow holds.
        newRow("ComponentSource") = "Sila"
        newRow("ComponentType") = Convert.ToString(componentRow("ComponentType"))
        newRow("ComponentDirection") = Convert.ToString(componentRow("ComponentDirection"))
        newRow("Quantity") = ToDecimalSafe(componentRow("Quantity"))
        ' The stored amount is rounded to 3 decimals. The zero check further down uses the
        ' unrounded argument.
        newRow("Amount") = Math.Round(amount, 3)
        newRow("DebitTreeID") = ToLong(componentRow("DebitTreeID"))
        newRow("CreditTreeID") = ToLong(componentRow("CreditTreeID"))
        newRow("RequiresAccount") = ToLong(componentRow("RequiresAccount"))
        ' AffectsNet and PostMode are optional in componentRow's table; when those columns are
        ' absent they default to 1 and EmployeeNet, matching AddComponent's fallbacks.
        newRow("AffectsNet") = If(componentRow.Table.Columns.Contains("AffectsNet"), ToLong(componentRow("AffectsNet")), 1L)
        newRow("PostMode") = If(componentRow.Table.Columns.Contains("PostMode"), Convert.ToString(componentRow("PostMode")), "EmployeeNet")
        ' SourceRef ties the row back to the employee component id. For example, id 42 gives
        ' "EmployeeComponent:42".
        newRow("SourceRef") = "EmployeeComponent:" & CStr(ToLong(componentRow("EmployeeComponentID")))
        Dim noteText As String = Convert.ToString(componentRow("ComponentNote")).Trim()
        ' An amount under 0.001 in absolute value (for example 0.0004, stored as 0.000) gets a
        ' fixed warning note. The note is appended after " | " when an existing note is present,
        ' otherwise it becomes the whole note.
        If Math.Abs(amount) < 0.001D Then
            noteText = If(noteText = "",
                          "قيمة بند الموظف صفر؛ راجع تعريف البند أو قيمته.",
                          noteText & " | قيمة بند الموظف صفر؛ راجع تعريف البند أو قيمته.")
        End If
        newRow("ComponentNote") = noteText
        newRow("Del") = 0
        table.Rows.Add(newRow)
    End Sub

    ''' <summary>
    ''' Computes an employee component's amount by passing that row's CalcMethod, amount, rate,
    ''' quantity and type defaults to PayrollComponentCalculatedAmount. Returns 0 for a Nothing row.
    ''' </summary>
    Private Function EmployeeComponentAmount(ByVal componentRow As DataRow, ByVal baseSalary As Decimal, ByVal sourceSalary As Decimal, ByVal runningNet As Decimal) As Decimal
        If componentRow Is Nothing Then Return 0D
        ' CalcBaseMode defaults to BaseSalary when the row's table lacks that column. sourceSalary
        ' and runningNet are passed through unchanged.
        Return PayrollComponentCalculatedAmount(Convert.ToString(componentRow("CalcMethod")), baseSalary, ToDecimalSafe(componentRow("Amount")), ToDecimalSafe(componentRow("Rate")), ToDecimalSafe(componentRow("Quantity")), ToDecimalSafe(componentRow("DefaultAmount")), ToDecimalSafe(componentRow("DefaultRate")), If(componentRow.Table.Columns.Contains("CalcBaseMode"), Convert.ToString(componentRow("CalcBaseMode")), "BaseSalary"), sourceSalary, runningNet)
    End Function

    ''' <summary>
    ''' Same calculation as EmployeeComponentAmount, but amount, rate and quantity come from the
    ''' caller and only CalcMethod, defaults and base mode come from the component type row. Returns
    ''' 0 for a Nothing row.
    ''' </summary>
    Private Function EmployeeComponentConfiguredAmount(ByVal typeRow As DataRow, ByVal amount As Decimal, ByVal rate As Decimal, ByVal quantity As Decimal, ByVal baseSalary As Decimal) As Decimal
        If typeRow Is Nothing Then Return 0D
        ' sourceSalary and runningNet are passed as 0, so this path supplies no source salary or
        ' running net figure to the calculator.
        Return PayrollComponentCalculatedAmount(Convert.ToString(typeRow("CalcMethod")), baseSalary, amount, rate, quantity, ToDecimalSafe(typeRow("DefaultAmount")), ToDecimalSafe(typeRow("DefaultRate")), If(typeRow.Table.Columns.Contains("CalcBaseMode"), Convert.ToString(typeRow("CalcBaseMode")), "BaseSalary"), 0D, 0D)
    End Function

#End Region

End Module
