' Builds a plain-text diagnostic report comparing payroll employees with fingerprint-system
' results for a period. It also loads that system's computed payroll, computed attendance,
' official pay-code attendance and raw punches into fixed-shape in-memory tables. Each loader
' creates an empty typed table and then fills it. When the server type setting is 1 it goes
' through the PostgreSQL provider; otherwise it uses SqlClient with @DateFrom/@DateTo parameters.
' Loaders never throw: they return Nothing and set a ByRef message. The report calls them in a
' fixed order and stops at the first failure of the first three, but a raw punch failure only adds
' a line.
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Net.Mail
Imports System.Text
Imports Telegram.Bot
Imports Telegram.Bot.Types.Enums

Partial Public Module SilaPayrollService

    ''' <summary>
    ''' Every outcome is returned as report text. Missing configuration or a failed payroll,
    ''' attendance or pay-code load ends the report early with the counts gathered so far.
    ''' </summary>
    Public Function BioTimeDiagnosticText(periodStart As Date, periodEnd As Date) As String
        Dim Report As New Text.StringBuilder
        Report.AppendLine("فحص البصمة للفترة " & periodStart.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " إلى " & periodEnd.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))

        ' ISNULL keeps TreeName and EmpBioID from coming back as DBNull, so the loop below can
        ' treat a missing code as an empty string.
        Dim SilaDt As DataTable = OBJ.GetDataTable("SELECT TreeID, ISNULL(TreeName,N'') AS TreeName, ISNULL(EmpBioID,N'') AS EmpBioID FROM dbo.TblTree WHERE " & EffectivePayrollSalaryWhere(""))
        ' A Nothing table is reported as zero employees rather than failing.
        Dim SilaCount As Integer = If(SilaDt Is Nothing, 0, SilaDt.Rows.Count)
        Dim LinkedCount As Integer = 0
        ' Keyed by normalized code and case-insensitive, so codes differing only in letter case
        ' count as one employee code; for duplicates the first row's name is kept.
        Dim SilaCodes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        If SilaDt IsNot Nothing Then
            For Each D As DataRow In SilaDt.Rows
                ' Rows with no code are skipped. LinkedCount counts rows, not distinct codes: two
                ' employees both holding code 100 give LinkedCount 2 but only one dictionary key.
                Dim Code As String = NormalizeBioCode(D("EmpBioID"))
                If Code = "" Then Continue For
                LinkedCount += 1
                If Not SilaCodes.ContainsKey(Code) Then SilaCodes.Add(Code, Convert.ToString(D("TreeName")))
            Next
        End If

        Report.AppendLine("موظفو سيلا برواتب: " & SilaCount)
        Report.AppendLine("المربوطون بكود البصمة: " & LinkedCount)

        Dim BioError As String = ""
        ' Without configuration the report stops after the two employee counts. An empty error
        ' message is replaced by a generic note that the sheet will be built from Sila salary
        ' only.
        If Not IsBioTimeConfigured(BioError) Then
            If BioError.Trim = "" Then
                Report.AppendLine("إعدادات البصمة غير مضبوطة؛ سيتم بناء الكشف من راتب سيلا فقط.")
            Else
                Report.AppendLine(BioError)
            End If
            Return Report.ToString
        End If

        Dim PayrollError As String = ""
        ' Only the date part is passed, so a period end with a time of day still covers that whole
        ' day in the queries.
        Dim PayrollDt As DataTable = LoadBioTimePayroll(periodStart.Date, periodEnd.Date, PayrollError)
        If PayrollDt Is Nothing Then
            Report.AppendLine("فشل استعلام الرواتب المحسوبة في نظام البصمة: " & PayrollError)
            Return Report.ToString
        End If

        Dim AttError As String = ""
        Dim AttendanceDt As DataTable = LoadBioTimeAttendance(periodStart.Date, periodEnd.Date, AttError)
        If AttendanceDt Is Nothing Then
            Report.AppendLine("فشل استعلام الحضور المحسوب في نظام البصمة: " & AttError)
            Return Report.ToString
        End If

        Dim PayCodeError As String = ""
        Dim PayCodeAttendanceDt As DataTable = LoadBioTimePayCodeAttendance(periodStart.Date, periodEnd.Date, PayCodeError)
        If PayCodeAttendanceDt Is Nothing Then
            Report.AppendLine("فشل استعلام أكواد الحضور الرسمية في نظام البصمة: " & PayCodeError)
            Return Report.ToString
        End If

        Dim RawError As String = ""
        ' Unlike the three loads above, a raw punch failure is not fatal. The counts stay at zero
        ' and the report goes on.
        Dim RawDt As DataTable = LoadBioTimeRawPunches(periodStart.Date, periodEnd.Date, RawError)
        Dim RawPunchCount As Decimal = 0
        Dim RawEmployeeCount As Integer = 0
        If RawDt Is Nothing Then
            Report.AppendLine("فشل استعلام البصمات الخام: " & RawError)
        Else
            ' Each returned raw row is counted as one employee.
            RawEmployeeCount = RawDt.Rows.Count
            For Each R As DataRow In RawDt.Rows
                ' RowDecimal reads the Decimal column; the sum is kept as Decimal to match the
                ' table's column type.
                RawPunchCount += RowDecimal(R, "RawPunchCount")
            Next
        End If
        Dim PayCodePunchCount As Decimal = 0
        For Each R As DataRow In PayCodeAttendanceDt.Rows
            PayCodePunchCount += RowDecimal(R, "RawPunchCount")
        Next

        Report.AppendLine("صفوف الرواتب المحسوبة: " & PayrollDt.Rows.Count)
        Report.AppendLine("صفوف الحضور المحسوب: " & AttendanceDt.Rows.Count)
        Report.AppendLine("صفوف أكواد الحضور الرسمية: " & PayCodeAttendanceDt.Rows.Count)
        ' "0.###" prints up to three decimals without trailing zeros, for example 12.500 becomes
        ' 12.5, always with a dot because of the invariant culture.
        Report.AppendLine("البصمات الخام للفحص فقط: " & RawPunchCount.ToString("0.###", CultureInfo.InvariantCulture))
        Report.AppendLine("موظفو البصمات الخام: " & RawEmployeeCount)
        ' Warns when the period runs into the future, since results for days not yet reached
        ' cannot be complete.
        If periodEnd.Date > Date.Today Then
            Report.AppendLine("تنبيه: الفترة تمتد بعد تاريخ اليوم.")
        End If

        ' The Boolean value is never read, so the dictionary acts as a case-insensitive set. It
        ' holds the union of codes from payroll, attendance and pay-code rows; raw punch codes are
        ' not included.
        Dim BioCodes As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        For Each R As DataRow In PayrollDt.Rows
            Dim Code As String = NormalizeBioCode(R("EmpID_BioTime"))
            If Code <> "" AndAlso Not BioCodes.ContainsKey(Code) Then BioCodes.Add(Code, True)
        Next
        For Each R As DataRow In AttendanceDt.Rows
            Dim Code As String = NormalizeBioCode(R("EmpID_BioTime"))
            If Code <> "" AndAlso Not BioCodes.ContainsKey(Code) Then BioCodes.Add(Code, True)
        Next
        For Each R As DataRow In PayCodeAttendanceDt.Rows
            Dim Code As String = NormalizeBioCode(R("EmpID_BioTime"))
            If Code <> "" AndAlso Not BioCodes.ContainsKey(Code) Then BioCodes.Add(Code, True)
        Next

        Dim Matches As Integer = 0
        Dim SilaOnly As New List(Of String)
        ' Matches counts distinct Sila codes found on the fingerprint side. The unmatched list
        ' stops at 20 entries to keep the report short, in dictionary enumeration order. With 30
        ' unmatched codes, only 20 are listed and the other 10 are silently omitted.
        For Each S In SilaCodes
            If BioCodes.ContainsKey(S.Key) Then
                Matches += 1
            ElseIf SilaOnly.Count < 20 Then
                SilaOnly.Add(S.Key & " - " & S.Value)
            End If
        Next
        Report.AppendLine("الأكواد المطابقة: " & Matches)
        If SilaOnly.Count > 0 Then
            Report.AppendLine("أكواد سيلا غير موجودة في نتائج البصمة: " & String.Join(", ", SilaOnly.ToArray))
        End If
        ' The three hints below exclude each other. This one fires when only pay-code attendance
        ' has rows, the case where Sila computes net hours from those codes.
        If PayrollDt.Rows.Count = 0 AndAlso AttendanceDt.Rows.Count = 0 AndAlso PayCodeAttendanceDt.Rows.Count > 0 Then
            Report.AppendLine("لا توجد رواتب محسوبة ولا حضور ملخص، لكن توجد أكواد حضور رسمية؛ سيستخدمها سيلا لحساب صافي الساعات.")
        End If
        If PayrollDt.Rows.Count = 0 AndAlso AttendanceDt.Rows.Count = 0 AndAlso PayCodeAttendanceDt.Rows.Count = 0 AndAlso RawPunchCount > 0 Then
            Report.AppendLine("توجد بصمات خام فقط. لن يحسب سيلا منها صافي مرتب؛ يجب توليد نتائج البصمة الرسمية أو إدخال تسوية.")
        End If
        ' RawDt IsNot Nothing stops this message when the raw query failed. In that case
        ' RawPunchCount is zero only because nothing was read, not because the period is truly
        ' empty.
        If PayrollDt.Rows.Count = 0 AndAlso AttendanceDt.Rows.Count = 0 AndAlso PayCodeAttendanceDt.Rows.Count = 0 AndAlso RawPunchCount = 0 AndAlso RawDt IsNot Nothing Then
            Report.AppendLine("لا توجد رواتب محسوبة ولا حضور رسمي ولا بصمات خام للفترة؛ راجع الفترة أو إعدادات البصمة.")
        End If
        Return Report.ToString
    End Function

#Region "Builders"

    ''' <summary>
    ''' Shared PostgreSQL path for every loader. It first validates the runtime dependencies, then
    ''' splits the BioServerName setting into host and port and passes the stored credentials and
    ''' dates to the provider. An empty returned string means success; otherwise the text becomes
    ''' errorMessage and False is returned. On success errorMessage is left as the caller set it.
    ''' </summary>
    Private Function FillBioTimePostgreDateRangeTable(ByVal target As DataTable, ByVal sqlText As String, ByVal dateFrom As Date,
        ByVal dateTo As Date, ByRef errorMessage As String) As Boolean
        Dim runtimeError As String = SilaBioTimeRuntimeDependencyService.ValidatePostgreSqlRuntime("")
        If runtimeError.Trim <> "" Then
            errorMessage = runtimeError
            Return False
        End If

        Dim server As String = ""
        Dim port As Integer = 0
        ' server and port start empty and zero and are filled through ByRef by the split helper.
        SplitBioTimePostgreServer(GetProgSettingText("BioServerName"), server, port)
        Dim providerError As String = SilaBioTimePostgreSqlProvider.FillDateRangeTable(
            target,
            sqlText,
            server,
            port,
            GetProgSettingText("BioDatabaseName"),
            GetProgSettingText("BioUserName"),
            GetProgSettingText("BioPassword"),
            dateFrom,
            dateTo)
        If providerError.Trim <> "" Then
            errorMessage = providerError
            Return False
        End If
        Return True
    End Function

    ' قراءة بيانات الرواتب من قواعد نظام البصمة.
    Private Function LoadBioTimePayroll(dateFrom As Date, dateTo As Date, ByRef errorMessage As String) As DataTable
        ' Cleared first so a successful load always leaves an empty message for the caller.
        errorMessage = ""
        Try
            Dim Dt As DataTable = CreateBioTimePayrollTable()

            ' Only the value 1 selects PostgreSQL; any other value falls through to SQL Server.
            If GetBioTimeServerTypeValue() = 1 Then
                If Not FillBioTimePostgreDateRangeTable(Dt, GetBioTimePostgrePayrollSql(), dateFrom, dateTo, errorMessage) Then
                    Return Nothing
                End If
                Return Dt
            End If

            ' The builder assembles the connection string from the stored settings, so special
            ' characters in them are escaped rather than breaking the string. It uses SQL
            ' authentication with the stored user name and password.
            Dim SB As New SqlConnectionStringBuilder() With {
                .DataSource = GetProgSettingText("BioServerName"),
                .InitialCatalog = GetProgSettingText("BioDatabaseName"),
                .UserID = GetProgSettingText("BioUserName"),
                .Password = GetProgSettingText("BioPassword")
            }
            Using Cn As New SqlConnection(SB.ConnectionString)
                Using Cmd As New SqlCommand(GetBioTimeSqlServerPayrollSql(), Cn)
                    ' Typed as SqlDbType.Date, so any time part is dropped on the server side as
                    ' well.
                    Cmd.Parameters.Add("@DateFrom", SqlDbType.Date).Value = dateFrom.Date
                    Cmd.Parameters.Add("@DateTo", SqlDbType.Date).Value = dateTo.Date
                    Using Da As New SqlDataAdapter(Cmd)
                        ' Fill opens and closes the connection itself and maps result columns onto
                        ' the prebuilt columns by name. A result column missing from the table is
                        ' added by the adapter's default schema action instead of being dropped.
                        Da.Fill(Dt)
                    End Using
                End Using
            End Using
            Return Dt
        Catch Ex As Exception
            errorMessage = Ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same flow as the payroll loader, reading summed attendance minutes per employee code into
    ''' the attendance-shaped table.
    ''' </summary>
    Private Function LoadBioTimeAttendance(dateFrom As Date, dateTo As Date, ByRef errorMessage As String) As DataTable
        errorMessage = ""
        Try
            Dim Dt As DataTable = CreateBioTimeAttendanceTable()

            If GetBioTimeServerTypeValue() = 1 Then
                If Not FillBioTimePostgreDateRangeTable(Dt, GetBioTimePostgreAttendanceSql(), dateFrom, dateTo, errorMessage) Then
                    Return Nothing
                End If
                Return Dt
            End If

            Dim SB As New SqlConnectionStringBuilder() With {
                .DataSource = GetProgSettingText("BioServerName"),
                .InitialCatalog = GetProgSettingText("BioDatabaseName"),
                .UserID = GetProgSettingText("BioUserName"),
                .Password = GetProgSettingText("BioPassword")
            }
            Using Cn As New SqlConnection(SB.ConnectionString)
                Using Cmd As New SqlCommand(GetBioTimeSqlServerAttendanceSql(), Cn)
                    Cmd.Parameters.Add("@DateFrom", SqlDbType.Date).Value = dateFrom.Date
                    Cmd.Parameters.Add("@DateTo", SqlDbType.Date).Value = dateTo.Date
                    Using Da As New SqlDataAdapter(Cmd)
                        Da.Fill(Dt)
                    End Using
                End Using
            End Using
            Return Dt
        Catch Ex As Exception
            errorMessage = Ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the attendance table shape, so the report can sum the same RawPunchCount column from
    ''' these rows.
    ''' </summary>
    Private Function LoadBioTimePayCodeAttendance(dateFrom As Date, dateTo As Date, ByRef errorMessage As String) As DataTable
        errorMessage = ""
        Try
            Dim Dt As DataTable = CreateBioTimeAttendanceTable()

            If GetBioTimeServerTypeValue() = 1 Then
                If Not FillBioTimePostgreDateRangeTable(Dt, GetBioTimePostgrePayCodeAttendanceSql(), dateFrom, dateTo, errorMessage) Then
                    Return Nothing
                End If
                Return Dt
            End If

            Dim SB As New SqlConnectionStringBuilder() With {
                .DataSource = GetProgSettingText("BioServerName"),
                .InitialCatalog = GetProgSettingText("BioDatabaseName"),
                .UserID = GetProgSettingText("BioUserName"),
                .Password = GetProgSettingText("BioPassword")
            }
            Using Cn As New SqlConnection(SB.ConnectionString)
                Using Cmd As New SqlCommand(GetBioTimeSqlServerPayCodeAttendanceSql(), Cn)
                    Cmd.Parameters.Add("@DateFrom", SqlDbType.Date).Value = dateFrom.Date
                    Cmd.Parameters.Add("@DateTo", SqlDbType.Date).Value = dateTo.Date
                    Using Da As New SqlDataAdapter(Cmd)
                        Da.Fill(Dt)
                    End Using
                End Using
            End Using
            Return Dt
        Catch Ex As Exception
            errorMessage = Ex.Message
            Return Nothing
        End Try
    End Function

    ' تحميل بيانات أو جداول مطلوبة.
    Private Function LoadBioTimeRawPunches(dateFrom As Date, dateTo As Date, ByRef errorMessage As String) As DataTable
        ' Also filled into the attendance shape; the report reads each row's RawPunchCount and
        ' counts rows as employees.
        errorMessage = ""
        Try
            Dim Dt As DataTable = CreateBioTimeAttendanceTable()

            If GetBioTimeServerTypeValue() = 1 Then
                If Not FillBioTimePostgreDateRangeTable(Dt, GetBioTimePostgreRawPunchSql(), dateFrom, dateTo, errorMessage) Then
                    Return Nothing
                End If
                Return Dt
            End If

            Dim SB As New SqlConnectionStringBuilder() With {
                .DataSource = GetProgSettingText("BioServerName"),
                .InitialCatalog = GetProgSettingText("BioDatabaseName"),
                .UserID = GetProgSettingText("BioUserName"),
                .Password = GetProgSettingText("BioPassword")
            }
            Using Cn As New SqlConnection(SB.ConnectionString)
                Using Cmd As New SqlCommand(GetBioTimeSqlServerRawPunchSql(), Cn)
                    Cmd.Parameters.Add("@DateFrom", SqlDbType.Date).Value = dateFrom.Date
                    Cmd.Parameters.Add("@DateTo", SqlDbType.Date).Value = dateTo.Date
                    Using Da As New SqlDataAdapter(Cmd)
                        Da.Fill(Dt)
                    End Using
                End Using
            End Using
            Return Dt
        Catch Ex As Exception
            errorMessage = Ex.Message
            Return Nothing
        End Try
    End Function

    ' إنشاء جدول ذاكرة فارغ للحقول المقروءة من برنامج البصمة.
    Private Function CreateBioTimePayrollTable() As DataTable
        ' Column names must match the query aliases exactly, because the adapter maps by name; a
        ' mismatched alias would add a new column and leave the typed one empty.
        Dim Dt As New DataTable()
        ' Kept as String so codes with leading zeros or letters are not lost before
        ' NormalizeBioCode compares them.
        Dt.Columns.Add("EmpID_BioTime", GetType(String))
        Dt.Columns.Add("NetSalary", GetType(Decimal))
        Dt.Columns.Add("TotalSalary", GetType(Decimal))
        Dt.Columns.Add("BasicSalary", GetType(Decimal))
        Dt.Columns.Add("IncreaseAmount", GetType(Decimal))
        Dt.Columns.Add("DeductionAmount", GetType(Decimal))
        Dt.Columns.Add("ExtraIncrease", GetType(Decimal))
        Dt.Columns.Add("ExtraDeduction", GetType(Decimal))
        Dt.Columns.Add("TotalIncrease", GetType(Decimal))
        Dt.Columns.Add("TotalDeduction", GetType(Decimal))
        Dt.Columns.Add("LoanDeduction", GetType(Decimal))
        Dt.Columns.Add("AdvanceDeduction", GetType(Decimal))
        Dt.Columns.Add("Reimbursement", GetType(Decimal))
        Dt.Columns.Add("TaxDeduction", GetType(Decimal))
        Dt.Columns.Add("SocialSecurityDeduction", GetType(Decimal))
        ' CalcFrom and CalcTo receive the earliest calc_time and the latest end time of the
        ' grouped payroll records.
        Dt.Columns.Add("CalcFrom", GetType(Date))
        Dt.Columns.Add("CalcTo", GetType(Date))
        Return Dt
    End Function

    ' إنشاء جدول ذاكرة لبيانات الحضور المحسوب في برنامج البصمة.
    Private Function CreateBioTimeAttendanceTable() As DataTable
        ' The attendance queries here return only the first ten columns. RawPunchCount,
        ' SinglePunchDayCount and AttendanceSource stay DBNull in those rows and are used by the
        ' pay-code and raw punch results.
        Dim Dt As New DataTable()
        Dt.Columns.Add("EmpID_BioTime", GetType(String))
        Dt.Columns.Add("ActualWorkedMinutes", GetType(Decimal))
        Dt.Columns.Add("TotalWorkedMinutes", GetType(Decimal))
        Dt.Columns.Add("DutyWorkedMinutes", GetType(Decimal))
        Dt.Columns.Add("LateMinutes", GetType(Decimal))
        Dt.Columns.Add("EarlyLeaveMinutes", GetType(Decimal))
        Dt.Columns.Add("ShortMinutes", GetType(Decimal))
        Dt.Columns.Add("AbsentMinutes", GetType(Decimal))
        Dt.Columns.Add("LeaveMinutes", GetType(Decimal))
        Dt.Columns.Add("WorkDay", GetType(Decimal))
        Dt.Columns.Add("RawPunchCount", GetType(Decimal))
        Dt.Columns.Add("SinglePunchDayCount", GetType(Decimal))
        Dt.Columns.Add("AttendanceSource", GetType(String))
        Return Dt
    End Function

    ' بناء نص SQL الخاص باستعلام البصمة.
    Private Function GetBioTimeSqlServerPayrollSql() As String
        ' Payroll records are grouped per employee code and kept when they overlap the period:
        ' start on or before DateTo and end, or start when there is no end, on or after DateFrom.
        ' For example, a record running from the 25th to the 5th of the next month overlaps a
        ' period of the 1st to the 30th. NetSalary falls back to total_salary when net_pay is
        ' null, and each sum is cast to three decimals.
        Return "
SELECT
    CAST(e.emp_code AS NVARCHAR(50)) AS EmpID_BioTime,
    CAST(SUM(COALESCE(p.net_pay, p.total_salary, 0)) AS DECIMAL(18, 3)) AS NetSalary,
    CAST(SUM(ISNULL(p.total_salary, 0)) AS DECIMAL(18, 3)) AS TotalSalary,
    CAST(SUM(ISNULL(p.basic_salary, 0)) AS DECIMAL(18, 3)) AS BasicSalary,
    CAST(SUM(ISNULL(p.increase, 0)) AS DECIMAL(18, 3)) AS IncreaseAmount,
    CAST(SUM(ISNULL(p.deduction, 0)) AS DECIMAL(18, 3)) AS DeductionAmount,
    CAST(SUM(ISNULL(p.extra_increase, 0)) AS DECIMAL(18, 3)) AS ExtraIncrease,
    CAST(SUM(ISNULL(p.extra_deduction, 0)) AS DECIMAL(18, 3)) AS ExtraDeduction,
    CAST(SUM(ISNULL(p.total_increase, 0)) AS DECIMAL(18, 3)) AS TotalIncrease,
    CAST(SUM(ISNULL(p.total_deduction, 0)) AS DECIMAL(18, 3)) AS TotalDeduction,
    CAST(SUM(ISNULL(p.loan_deduction, 0)) AS DECIMAL(18, 3)) AS LoanDeduction,
    CAST(SUM(ISNULL(p.advance_deduction, 0)) AS DECIMAL(18, 3)) AS AdvanceDeduction,
    CAST(SUM(ISNULL(p.reimbursement, 0)) AS DECIMAL(18, 3)) AS Reimbursement,
    CAST(SUM(ISNULL(p.tax_deduction, 0)) AS DECIMAL(18, 3)) AS TaxDeduction,
    CAST(SUM(ISNULL(p.social_security_deduction, 0)) AS DECIMAL(18, 3)) AS SocialSecurityDeduction,
    MIN(p.calc_time) AS CalcFrom,
    MAX(ISNULL(p.calc_end_time, p.calc_time)) AS CalcTo
FROM payroll_payrollpayload p
INNER JOIN personnel_employee e ON e.id = p.employee_id
WHERE p.calc_time <= @DateTo
  AND ISNULL(p.calc_end_time, p.calc_time) >= @DateFrom
GROUP BY e.emp_code
ORDER BY e.emp_code"
    End Function

    ' بناء نص SQL الخاص باستعلام البصمة.
    Private Function GetBioTimePostgrePayrollSql() As String
        ' Mirrors the SQL Server payroll query with COALESCE and ::numeric casts. The aliases are
        ' double-quoted (doubled inside the VB string) so PostgreSQL keeps their mixed case
        ' instead of folding them to lowercase, which would break the by-name column mapping.
        Return "
SELECT
    e.emp_code::text AS ""EmpID_BioTime"",
    SUM(COALESCE(p.net_pay, p.total_salary, 0))::numeric(18, 3) AS ""NetSalary"",
    SUM(COALESCE(p.total_salary, 0))::numeric(18, 3) AS ""TotalSalary"",
    SUM(COALESCE(p.basic_salary, 0))::numeric(18, 3) AS ""BasicSalary"",
    SUM(COALESCE(p.increase, 0))::numeric(18, 3) AS ""IncreaseAmount"",
    SUM(COALESCE(p.deduction, 0))::numeric(18, 3) AS ""DeductionAmount"",
    SUM(COALESCE(p.extra_increase, 0))::numeric(18, 3) AS ""ExtraIncrease"",
    SUM(COALESCE(p.extra_deduction, 0))::numeric(18, 3) AS ""ExtraDeduction"",
    SUM(COALESCE(p.total_increase, 0))::numeric(18, 3) AS ""TotalIncrease"",
    SUM(COALESCE(p.total_deduction, 0))::numeric(18, 3) AS ""TotalDeduction"",
    SUM(COALESCE(p.loan_deduction, 0))::numeric(18, 3) AS ""LoanDeduction"",
    SUM(COALESCE(p.advance_deduction, 0))::numeric(18, 3) AS ""AdvanceDeduction"",
    SUM(COALESCE(p.reimbursement, 0))::numeric(18, 3) AS ""Reimbursement"",
    SUM(COALESCE(p.tax_deduction, 0))::numeric(18, 3) AS ""TaxDeduction"",
    SUM(COALESCE(p.social_security_deduction, 0))::numeric(18, 3) AS ""SocialSecurityDeduction"",
    MIN(p.calc_time) AS ""CalcFrom"",
    MAX(COALESCE(p.calc_end_time, p.calc_time)) AS ""CalcTo""
FROM payroll_payrollpayload p
INNER JOIN personnel_employee e ON e.id = p.employee_id
WHERE p.calc_time <= @DateTo
  AND COALESCE(p.calc_end_time, p.calc_time) >= @DateFrom
GROUP BY e.emp_code
ORDER BY e.emp_code"
    End Function

    ' بناء نص SQL الخاص باستعلام البصمة.
    Private Function GetBioTimeSqlServerAttendanceSql() As String
        ' BETWEEN includes both end dates. leave is bracketed because it is a reserved word in
        ' T-SQL. Each minute column is summed per employee code, with nulls counted as zero.
        Return "
SELECT
    CAST(e.emp_code AS NVARCHAR(50)) AS EmpID_BioTime,
    CAST(SUM(ISNULL(a.actual_worked,0)) AS DECIMAL(18,3)) AS ActualWorkedMinutes,
    CAST(SUM(ISNULL(a.total_worked,0)) AS DECIMAL(18,3)) AS TotalWorkedMinutes,
    CAST(SUM(ISNULL(a.duty_worked,0)) AS DECIMAL(18,3)) AS DutyWorkedMinutes,
    CAST(SUM(ISNULL(a.late,0)) AS DECIMAL(18,3)) AS LateMinutes,
    CAST(SUM(ISNULL(a.early_leave,0)) AS DECIMAL(18,3)) AS EarlyLeaveMinutes,
    CAST(SUM(ISNULL(a.short,0)) AS DECIMAL(18,3)) AS ShortMinutes,
    CAST(SUM(ISNULL(a.absent,0)) AS DECIMAL(18,3)) AS AbsentMinutes,
    CAST(SUM(ISNULL(a.[leave],0)) AS DECIMAL(18,3)) AS LeaveMinutes,
    CAST(SUM(ISNULL(a.work_day,0)) AS DECIMAL(18,3)) AS WorkDay
FROM att_payloadbase a
INNER JOIN personnel_employee e ON e.id = a.emp_id
WHERE a.att_date BETWEEN @DateFrom AND @DateTo
GROUP BY e.emp_code
ORDER BY e.emp_code"
    End Function

    ' بناء نص SQL الخاص باستعلام البصمة.
    Private Function GetBioTimePostgreAttendanceSql() As String
        ' PostgreSQL form of the attendance query. leave is double-quoted for the same reason it
        ' is bracketed in the SQL Server version, and the aliases are quoted to keep their case.
        Return "
SELECT
    e.emp_code::text AS ""EmpID_BioTime"",
    SUM(COALESCE(a.actual_worked,0))::numeric(18,3) AS ""ActualWorkedMinutes"",
    SUM(COALESCE(a.total_worked,0))::numeric(18,3) AS ""TotalWorkedMinutes"",
    SUM(COALESCE(a.duty_worked,0))::numeric(18,3) AS ""DutyWorkedMinutes"",
    SUM(COALESCE(a.late,0))::numeric(18,3) AS ""LateMinutes"",
    SUM(COALESCE(a.early_leave,0))::numeric(18,3) AS ""EarlyLeaveMinutes"",
    SUM(COALESCE(a.short,0))::numeric(18,3) AS ""ShortMinutes"",
    SUM(COALESCE(a.absent,0))::numeric(18,3) AS ""AbsentMinutes"",
    SUM(COALESCE(a.""leave"",0))::numeric(18,3) AS ""LeaveMinutes"",
    SUM(COALESCE(a.work_day,0))::numeric(18,3) AS ""WorkDay""
FROM att_payloadbase a
INNER JOIN personnel_employee e ON e.id = a.emp_id
WHERE a.att_date BETWEEN @DateFrom AND @DateTo
GROUP BY e.emp_code
ORDER BY e.emp_code"
    End Function

#End Region
End Module
