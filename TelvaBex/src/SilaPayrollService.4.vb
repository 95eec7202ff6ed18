' Explains why a payroll selection found no employees, and builds the row tables and line
' recalculation used for payroll runs. PayrollEmployeeSelectionMessage counts TblTree rows under
' narrower and narrower filters through CountPayrollTreeRowsWithError and ExecutePayrollScalar. It
' then appends the report from PayrollEmployeeDiagnosticText, which gathers counts,
' overlapping-run conflicts, missing columns and sample rows. The direct queries open their own
' SqlConnection from OBJ.SQLconn and report failures through a ByRef error text instead of
' throwing. RecalculateLine derives net, variance and review status for rows shaped by
' CreatePayrollLinesTable, and both SaveDraft overloads forward to SaveDraftCore.
Option Strict Off
Option Explicit On

Imports ZaldaTor.Core
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Module SilaPayrollService

    ''' <summary>
    ''' Checks stages from broadest to narrowest: any salaried employee, then any active one, then
    ''' (only when a group is given) salaried in the group, then active in the group. It returns the
    ''' message for the first stage that counts zero, with the diagnostic report appended. For
    ''' example, with group A, 10 salaried employees overall, 8 of them active, 3 in A but none
    ''' active in A, the result is the group-inactive message. If every stage passes, the generic
    ''' no-match text is returned.
    ''' </summary>
    Private Function PayrollEmployeeSelectionMessage(ByVal payrollGroup As String, ByVal periodStart As Date, ByVal periodEnd As Date) As String
        ' The group is normalised before the empty-string test below and before it is embedded
        ' with SqlText, so every query compares the same form of the value.
        payrollGroup = NormalizePayrollGroup(payrollGroup)

        ' The salary condition is fetched with an empty alias argument because these counts query
        ' TblTree without an alias; the conflict query passes "tr" instead.
        Dim salaryWhere As String = EffectivePayrollSalaryWhere("")
        ' The diagnostics are built before any stage runs, so their queries always execute, even
        ' when the first stage returns early.
        Dim diagnostics As String = PayrollEmployeeDiagnosticText(payrollGroup, periodStart, periodEnd)
        Dim schemaError As String = ""

        Dim totalEmployeeDefinitions As Long = CountPayrollTreeRowsWithError("ISNULL(Del,0)<>1 AND " & salaryWhere, schemaError)
        ' CountPayrollTreeRowsWithError resets schemaError on each call, so this test sees only
        ' the error from the count just made; on failure the count itself is -1 and is not used.
        If schemaError.Trim() <> "" Then
            Return "تعذر عدّ موظفي المرتبات من شجرة الحسابات." & Environment.NewLine & schemaError & Environment.NewLine & diagnostics
        End If
        If totalEmployeeDefinitions = 0 Then
            Return "لا توجد مرتبات فعلية للموظفين في شجرة الحسابات. تأكد من إدخال مرتب الموظف أو ساعات الشهر وسعر الساعة في بطاقة الموظف." & Environment.NewLine & diagnostics
        End If

        ' ISNULL(EmpPayrollActive,1) treats a NULL flag as included, so only rows explicitly set
        ' to 0 are excluded.
        Dim activeEmployees As Long = CountPayrollTreeRowsWithError("ISNULL(Del,0)<>1 AND " & salaryWhere & " AND ISNULL(EmpPayrollActive,1)=1", schemaError)
        If schemaError.Trim() <> "" Then
            Return "تعذر عدّ الموظفين المفعلين في كشف المرتبات." & Environment.NewLine & schemaError & Environment.NewLine & diagnostics
        End If
        If activeEmployees = 0 Then
            Return "يوجد موظفون لهم مرتبات فعلية، لكن خيار [يدخل في المرتبات] غير مفعل لهم." & Environment.NewLine & diagnostics
        End If

        If payrollGroup <> "" Then
            Dim groupEmployees As Long = CountPayrollTreeRowsWithError("ISNULL(Del,0)<>1 AND " & salaryWhere & " AND ISNULL(EmpPayrollGroup,N'')=" & SqlText(payrollGroup), schemaError)
            If schemaError.Trim() <> "" Then
                Return "تعذر عدّ موظفي مجموعة المرتب." & Environment.NewLine & schemaError & Environment.NewLine & diagnostics
            End If
            If groupEmployees = 0 Then
                Return "لا توجد مرتبات فعلية لموظفي مجموعة المرتب: " & payrollGroup & "." & Environment.NewLine & diagnostics
            End If

            Dim activeGroupEmployees As Long = CountPayrollTreeRowsWithError("ISNULL(Del,0)<>1 AND " & salaryWhere & " AND ISNULL(EmpPayrollActive,1)=1 AND ISNULL(EmpPayrollGroup,N'')=" & SqlText(payrollGroup), schemaError)
            If schemaError.Trim() <> "" Then
                Return "تعذر عدّ موظفي المجموعة المفعلين في كشف المرتبات." & Environment.NewLine & schemaError & Environment.NewLine & diagnostics
            End If
            If activeGroupEmployees = 0 Then
                Return "توجد مرتبات فعلية في مجموعة المرتب [" & payrollGroup & "]، لكن خيار [يدخل في المرتبات] غير مفعل لموظفي هذه المجموعة." & Environment.NewLine & diagnostics
            End If

            ' Reached when the group has active salaried rows but the caller's selection still
            ' matched none, so the text only names the group and leaves the detail to the appended
            ' diagnostics.
            Return "لم يتم العثور على موظفين مطابقين لمجموعة المرتب: " & payrollGroup & "." & Environment.NewLine & diagnostics
        End If

        Return "لم يتم العثور على موظفين مطابقين لشروط كشف المرتبات." & Environment.NewLine & diagnostics
    End Function

    ''' <summary>
    ''' Wrapper that discards the error text; a query failure shows up only as the -1 return.
    ''' </summary>
    Private Function CountPayrollTreeRows(ByVal whereSql As String) As Long
        Dim schemaError As String = ""
        Return CountPayrollTreeRowsWithError(whereSql, schemaError)
    End Function

    ''' <summary>
    ''' Returns -1 on any query error, which cannot be confused with a real COUNT result, because a
    ''' count is never negative. whereSql is appended as raw SQL, so callers must pass a complete
    ''' condition.
    ''' </summary>
    Private Function CountPayrollTreeRowsWithError(ByVal whereSql As String, ByRef errorText As String) As Long
        errorText = ""
        Dim value As Object = ExecutePayrollScalar("SELECT COUNT(1) FROM dbo.TblTree WHERE " & whereSql, errorText)
        If errorText.Trim() <> "" Then Return -1
        Return ToLong(value)
    End Function

    ''' <summary>
    ''' Returns Nothing with errorText set when there is no connection string or when opening or
    ''' running the query throws. The exception message goes through
    ''' SilaDatabaseSchemaUpdateService.FormatSchemaErrorForUser before it is stored.
    ''' </summary>
    Private Function ExecutePayrollScalar(ByVal sql As String, ByRef errorText As String) As Object
        errorText = ""
        Try
            Dim connectionString As String = PayrollCurrentConnectionString()
            If connectionString = "" Then
                errorText = "لم يتم تهيئة اتصال قاعدة بيانات سيلا."
                Return Nothing
            End If

            ' Returning inside the nested Using blocks still disposes the command and closes the
            ' connection before the value reaches the caller.
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using command As New SqlCommand(sql, connection)
                    ' Allows up to 120 seconds per statement, since these counts and EXISTS
                    ' subqueries scan whole tables.
                    command.CommandTimeout = 120
                    Return command.ExecuteScalar()
                End Using
            End Using
        Catch ex As Exception
            errorText = SilaDatabaseSchemaUpdateService.FormatSchemaErrorForUser(ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same contract as ExecutePayrollScalar, but the full result set is filled into a new
    ''' DataTable. Callers must test errorText first, because a failure returns Nothing.
    ''' </summary>
    Private Function ExecutePayrollDataTable(ByVal sql As String, ByRef errorText As String) As DataTable
        errorText = ""
        Try
            Dim connectionString As String = PayrollCurrentConnectionString()
            If connectionString = "" Then
                errorText = "لم يتم تهيئة اتصال قاعدة بيانات سيلا."
                Return Nothing
            End If

            Using connection As New SqlConnection(connectionString)
                connection.Open()
                Using command As New SqlCommand(sql, connection)
                    command.CommandTimeout = 120
                    Using adapter As New SqlDataAdapter(command)
                        Dim dt As New DataTable()
                        adapter.Fill(dt)
                        Return dt
                    End Using
                End Using
            End Using
        Catch ex As Exception
            errorText = SilaDatabaseSchemaUpdateService.FormatSchemaErrorForUser(ex.Message)
            Return Nothing
        End Try
    End Function

    Private Function PayrollCurrentConnectionString() As String
        ' A missing OBJ or OBJ.SQLconn yields "", which the two Execute helpers turn into the
        ' not-initialised error.
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return ""
        ' Concatenating with "" turns a Nothing ConnectionString into an empty string, so Trim
        ' cannot fail on it.
        Return (OBJ.SQLconn.ConnectionString & "").Trim()
    End Function

    ''' <summary>
    ''' Builds the multi-line report appended to every selection message. It gathers four TblTree
    ''' counts, the overlapping-run conflict count, missing schema columns and two sets of sample
    ''' rows. Read errors are collected with a label instead of aborting, so a partial report is
    ''' still produced, with -1 shown for any count that failed.
    ''' </summary>
    Private Function PayrollEmployeeDiagnosticText(ByVal payrollGroup As String, ByVal periodStart As Date, ByVal periodEnd As Date) As String
        payrollGroup = NormalizePayrollGroup(payrollGroup)

        ' With no group, the filter is empty and every count covers all employees.
        Dim groupFilter As String = If(payrollGroup = "", "", " AND ISNULL(EmpPayrollGroup,N'')=" & SqlText(payrollGroup))
        ' A row counts as an employee when any salary field is nonzero, any identifying text field
        ' is non-empty, or it is explicitly excluded from payroll (EmpPayrollActive=0). This lets
        ' excluded or unpaid employees be counted too.
        Dim employeeKeyFilter As String = "(ISNULL(EmpMoratab,0)<>0 OR ISNULL(EmpHoures,0)<>0 OR ISNULL(EmpHouresMoratab,0)<>0 OR ISNULL(EmpBioID,N'')<>N'' OR ISNULL(EmpIdNo,N'')<>N'' OR ISNULL(EmpNickName,N'')<>N'' OR ISNULL(EmpDepart,N'')<>N'' OR ISNULL(EmpPayrollGroup,N'')<>N'' OR ISNULL(EmpPayrollActive,1)=0)"
        Dim schemaError As String = ""
        Dim readErrors As New List(Of String)()
        Dim definedAsEmployee As Long = CountPayrollTreeRowsWithError("ISNULL(Del,0)<>1 AND " & employeeKeyFilter & groupFilter, schemaError)
        If schemaError.Trim() <> "" Then readErrors.Add("قراءة حسابات الموظفين: " & schemaError)

        Dim hasMoratab As Long = CountPayrollTreeRowsWithError("ISNULL(Del,0)<>1 AND ISNULL(EmpMoratab,0)<>0" & groupFilter, schemaError)
        If schemaError.Trim() <> "" Then readErrors.Add("قراءة المرتب الدفتري: " & schemaError)

        ' Requires EmpMoratab to be zero, so a row is never counted both here and in hasMoratab.
        ' It needs both hours and rate to be nonzero to count as an hourly salary.
        Dim hasHoursSalary As Long = CountPayrollTreeRowsWithError("ISNULL(Del,0)<>1 AND ISNULL(EmpMoratab,0)=0 AND ISNULL(EmpHoures,0)<>0 AND ISNULL(EmpHouresMoratab,0)<>0" & groupFilter, schemaError)
        If schemaError.Trim() <> "" Then readErrors.Add("قراءة راتب الساعات: " & schemaError)

        Dim inactiveByPayroll As Long = CountPayrollTreeRowsWithError("ISNULL(Del,0)<>1 AND " & employeeKeyFilter & " AND ISNULL(EmpPayrollActive,1)=0" & groupFilter, schemaError)
        If schemaError.Trim() <> "" Then readErrors.Add("قراءة الموظفين الموقوفين: " & schemaError)

        Dim conflictError As String = ""
        Dim conflicts As Long = CountPayrollConflictingCandidateRowsWithError(payrollGroup, periodStart, periodEnd, conflictError)
        If conflictError.Trim() <> "" Then readErrors.Add("قراءة الكشوف المتداخلة: " & conflictError)

        ' Runs through ExecutePayrollDataTable; if that query fails, the error text comes back in
        ' place of a column list and is shown under the missing-columns label.
        Dim missingColumns As String = PayrollMissingTreeColumnsText()
        Dim zeroSalarySamples As String = PayrollZeroSalarySamplesText(payrollGroup)
        Dim storedEmployeeSamples As String = PayrollStoredEmployeeSamplesText(payrollGroup)

        Dim parts As New List(Of String)()
        parts.Add("تشخيص الموظفين:")
        ' Optional sections are added only when they have content, while the five count lines are
        ' always present.
        If missingColumns.Trim() <> "" Then
            parts.Add("أعمدة موظفي المرتبات الناقصة: " & missingColumns)
        End If
        If readErrors.Count > 0 Then
            parts.Add("أخطاء القراءة: " & String.Join(" | ", readErrors.ToArray()))
        End If
        parts.Add("حسابات بها بيانات موظف: " & CStr(definedAsEmployee))
        parts.Add("لهم مرتب دفتري: " & CStr(hasMoratab))
        parts.Add("لهم راتب من الساعات: " & CStr(hasHoursSalary))
        parts.Add("موقوفون من المرتبات: " & CStr(inactiveByPayroll))
        parts.Add("مستبعدون بسبب كشف محفوظ متداخل: " & CStr(conflicts))
        If storedEmployeeSamples.Trim() <> "" Then
            parts.Add("قيم محفوظة في القاعدة: " & storedEmployeeSamples)
        End If
        If zeroSalarySamples.Trim() <> "" Then
            parts.Add("أمثلة بدون راتب فعلي: " & zeroSalarySamples)
        End If
        Return String.Join(Environment.NewLine, parts.ToArray())
    End Function

    ''' <summary>
    ''' Lists which of eight payroll-related column names are absent from dbo.TblTree. If the table
    ''' itself does not exist, OBJECT_ID is NULL for every row of the VALUES list, so all eight
    ''' names are returned.
    ''' </summary>
    Private Function PayrollMissingTreeColumnsText() As String
        Dim sql As String =
            "
SELECT v.ColumnName
FROM (VALUES
    (N'Del'),
    (N'EmpMoratab'),
    (N'EmpHoures'),
    (N'EmpHouresMoratab'),
    (N'EmpHouresPlusMoratab'),
    (N'EmpBioID'),
    (N'EmpPayrollGroup'),
    (N'EmpPayrollActive')
) AS v(ColumnName)
WHERE OBJECT_ID(N'dbo.TblTree', N'U') IS NULL
   OR COL_LENGTH(N'dbo.TblTree', v.ColumnName) IS NULL"

        Dim errorText As String = ""
        Dim data As DataTable = ExecutePayrollDataTable(sql, errorText)
        If errorText.Trim() <> "" Then Return errorText
        ' An empty result means every column exists, so the section is omitted from the report.
        If data Is Nothing OrElse data.Rows.Count = 0 Then Return ""

        Dim columns As New List(Of String)()
        For Each row As DataRow In data.Rows
            columns.Add(Convert.ToString(row("ColumnName")).Trim())
        Next
        Return String.Join(", ", columns.ToArray())
    End Function

    ''' <summary>
    ''' Wrapper that discards the error text, leaving -1 as the only sign of failure.
    ''' </summary>
    Private Function CountPayrollConflictingCandidateRows(ByVal payrollGroup As String, ByVal periodStart As Date, ByVal periodEnd As Date) As Long
        Dim schemaError As String = ""
        Return CountPayrollConflictingCandidateRowsWithError(payrollGroup, periodStart, periodEnd, schemaError)
    End Function

    ''' <summary>
    ''' Counts active, salaried, non-deleted employees who already have a non-deleted line in a
    ''' non-deleted Draft, Reviewed or Posted run whose period overlaps the requested one. Overlap
    ''' means the run starts on or before periodEnd and ends on or after periodStart. For example, a
    ''' run covering days 1–30 overlaps a request for days 20–40, but not one for days 31–40.
    ''' </summary>
    Private Function CountPayrollConflictingCandidateRowsWithError(ByVal payrollGroup As String, ByVal periodStart As Date, ByVal periodEnd As Date, ByRef errorText As String) As Long
        errorText = ""
        payrollGroup = NormalizePayrollGroup(payrollGroup)

        ' Uses the "tr" alias because TblTree is aliased here to correlate with the EXISTS
        ' subquery.
        Dim groupFilter As String = If(payrollGroup = "", "", " AND ISNULL(tr.EmpPayrollGroup,N'')=" & SqlText(payrollGroup))
        Dim value As Object = ExecutePayrollScalar(
            "SELECT COUNT(1) FROM dbo.TblTree tr " &
            "WHERE ISNULL(tr.Del,0)<>1 AND " & EffectivePayrollSalaryWhere("tr") & " AND ISNULL(tr.EmpPayrollActive,1)=1 " & groupFilter & " " &
            "AND EXISTS (SELECT 1 FROM dbo.TblPayrollLine pl " &
            "JOIN dbo.TblPayrollRun pr ON pr.PayrollRunID=pl.PayrollRunID " &
            "WHERE ISNULL(pl.Del,0)<>1 AND ISNULL(pr.Del,0)<>1 " &
            "AND pr.RunStatus IN (N'Draft',N'Reviewed',N'Posted') " &
            "AND pl.TreeID=tr.TreeID " &
            "AND pr.PeriodStart<=" & SqlDate(periodEnd.Date) & " AND pr.PeriodEnd>=" & SqlDate(periodStart.Date) & ")",
            errorText)
        If errorText.Trim() <> "" Then Return -1
        Return ToLong(value)
    End Function

    ''' <summary>
    ''' Returns up to five employee-like rows, ordered by name, whose effective salary expression is
    ''' zero. Each is shown with its raw salary fields and included flag. Any exception, including a
    ''' failure inside OBJ.GetDataTable, is swallowed and yields "", so this sample section simply
    ''' disappears from the report.
    ''' </summary>
    Private Function PayrollZeroSalarySamplesText(ByVal payrollGroup As String) As String
        Try
            payrollGroup = NormalizePayrollGroup(payrollGroup)
            Dim groupFilter As String = If(payrollGroup = "", "", " AND ISNULL(EmpPayrollGroup,N'')=" & SqlText(payrollGroup))
            Dim data As DataTable = OBJ.GetDataTable(
                "
SELECT TOP(5)
    ISNULL(TreeName,N'') AS TreeName,
    ISNULL(EmpMoratab,0) AS EmpMoratab,
    ISNULL(EmpHoures,0) AS EmpHoures,
    ISNULL(EmpHouresMoratab,0) AS EmpHouresMoratab,
    ISNULL(EmpPayrollActive,1) AS EmpPayrollActive
FROM dbo.TblTree
WHERE ISNULL(Del,0)<>1
  AND (" & EffectivePayrollSalarySql("") & ")=0
  AND (ISNULL(EmpBioID,N'')<>N'' OR ISNULL(EmpIdNo,N'')<>N'' OR ISNULL(EmpNickName,N'')<>N'' OR ISNULL(EmpDepart,N'')<>N'' OR ISNULL(EmpPayrollGroup,N'')<>N'' OR ISNULL(EmpPayrollActive,1)=0)
" & groupFilter & "
ORDER BY TreeName")
            If data Is Nothing OrElse data.Rows.Count = 0 Then Return ""

            Dim samples As New List(Of String)()
            For Each rowObject As Object In data.Rows
                Dim row As DataRow = CType(rowObject, DataRow)
                ' Numbers use "0.###" with the invariant culture, so 1500.250 prints as 1500.25
                ' and 12 as 12, whatever the machine's locale.
                samples.Add(Convert.ToString(row("TreeName")).Trim() &
                            " [مرتب=" & ToDecimalSafe(row("EmpMoratab")).ToString("0.###", CultureInfo.InvariantCulture) &
                            ", ساعات=" & ToDecimalSafe(row("EmpHoures")).ToString("0.###", CultureInfo.InvariantCulture) &
                            ", سعر=" & ToDecimalSafe(row("EmpHouresMoratab")).ToString("0.###", CultureInfo.InvariantCulture) &
                            ", يدخل=" & If(ToLong(row("EmpPayrollActive")) = 0, "لا", "نعم") & "]")
            Next
            Return String.Join("، ", samples.ToArray())
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Shows up to five stored rows that look like employees, each with its parent account's name.
    ''' Besides the salary and identity fields, a row also qualifies when its parent's name contains
    ''' either of two words, which catches accounts filed under employee parents with no payroll
    ''' data yet. Unlike the zero-salary samples, a query failure is reported back as text instead
    ''' of being hidden.
    ''' </summary>
    Private Function PayrollStoredEmployeeSamplesText(ByVal payrollGroup As String) As String
        payrollGroup = NormalizePayrollGroup(payrollGroup)

        Dim groupFilter As String = If(payrollGroup = "", "", " AND ISNULL(t.EmpPayrollGroup,N'')=" & SqlText(payrollGroup))
        Dim sql As String =
            "
SELECT TOP(5)
    ISNULL(t.TreeName,N'') AS TreeName,
    ISNULL(p.TreeName,N'') AS ParentName,
    ISNULL(t.EmpMoratab,0) AS EmpMoratab,
    ISNULL(t.EmpHoures,0) AS EmpHoures,
    ISNULL(t.EmpHouresMoratab,0) AS EmpHouresMoratab,
    ISNULL(t.EmpBioID,N'') AS EmpBioID,
    ISNULL(t.EmpPayrollGroup,N'') AS EmpPayrollGroup,
    ISNULL(t.EmpPayrollActive,1) AS EmpPayrollActive
FROM dbo.TblTree t
LEFT JOIN dbo.TblTree p ON p.TreeID=t.TreeParentID
WHERE ISNULL(t.Del,0)<>1
  AND (
        ISNULL(t.EmpMoratab,0)<>0
     OR ISNULL(t.EmpHoures,0)<>0
     OR ISNULL(t.EmpHouresMoratab,0)<>0
     OR ISNULL(t.EmpBioID,N'')<>N''
     OR ISNULL(t.EmpPayrollGroup,N'')<>N''
     OR ISNULL(t.EmpPayrollActive,1)=0
     OR ISNULL(p.TreeName,N'') LIKE N'%موظف%'
     OR ISNULL(p.TreeName,N'') LIKE N'%عامل%'
  )
" & groupFilter & "
ORDER BY t.TreeName"

        Dim errorText As String = ""
        Dim data As DataTable = ExecutePayrollDataTable(sql, errorText)
        If errorText.Trim() <> "" Then Return "تعذر قراءة العينات: " & errorText
        If data Is Nothing OrElse data.Rows.Count = 0 Then Return ""

        Dim samples As New List(Of String)()
        For Each rowObject As Object In data.Rows
            Dim row As DataRow = CType(rowObject, DataRow)
            ' A NULL flag was already turned into 1 by the query, so only an explicit 0 prints as
            ' not included.
            Dim activeText As String = If(ToLong(row("EmpPayrollActive")) = 0, "لا", "نعم")
            samples.Add(Convert.ToString(row("TreeName")).Trim() &
                        " [الأصل=" & Convert.ToString(row("ParentName")).Trim() &
                        ", مرتب=" & ToDecimalSafe(row("EmpMoratab")).ToString("0.###", CultureInfo.InvariantCulture) &
                        ", ساعات=" & ToDecimalSafe(row("EmpHoures")).ToString("0.###", CultureInfo.InvariantCulture) &
                        ", سعر=" & ToDecimalSafe(row("EmpHouresMoratab")).ToString("0.###", CultureInfo.InvariantCulture) &
                        ", بصمة=" & Convert.ToString(row("EmpBioID")).Trim() &
                        ", مجموعة=" & Convert.ToString(row("EmpPayrollGroup")).Trim() &
                        ", يدخل=" & activeText & "]")
        Next
        Return String.Join("، ", samples.ToArray())
    End Function

    ''' <summary>
    ''' Defines the in-memory shape of payroll lines. RecalculateLine reads BaseSalary,
    ''' ManualIncrease, ManualDeduction, ReviewMessage and ReviewStatus without checking that they
    ''' exist, so tables passed to it need at least those columns.
    ''' </summary>
    Public Function CreatePayrollLinesTable() As DataTable
        Dim t As New DataTable()
        t.Columns.Add("PayrollLineID", GetType(Long))
        t.Columns.Add("PayrollRunID", GetType(Long))
        t.Columns.Add("TreeID", GetType(Long))
        t.Columns.Add("TreeCostID", GetType(Long))
        t.Columns.Add("EmployeeName", GetType(String))
        t.Columns.Add("EmpBioID", GetType(String))
        t.Columns.Add("PayrollGroup", GetType(String))
        t.Columns.Add("BaseSalary", GetType(Decimal))
        t.Columns.Add("BioTimeBasicSalary", GetType(Decimal))
        t.Columns.Add("BioTimeTotalIncrease", GetType(Decimal))
        t.Columns.Add("BioTimeTotalDeduction", GetType(Decimal))
        t.Columns.Add("BioTimeNetSalary", GetType(Decimal))
        t.Columns.Add("BioTimeLoanDeduction", GetType(Decimal))
        t.Columns.Add("BioTimeAdvanceDeduction", GetType(Decimal))
        t.Columns.Add("BioTimeReimbursement", GetType(Decimal))
        t.Columns.Add("BioTimeTaxDeduction", GetType(Decimal))
        t.Columns.Add("BioTimeSocialSecurityDeduction", GetType(Decimal))
        t.Columns.Add("ActualWorkedMinutes", GetType(Decimal))
        t.Columns.Add("StandardWorkedHours", GetType(Decimal))
        t.Columns.Add("HourlySalaryRate", GetType(Decimal))
        t.Columns.Add("AttendanceNetSalary", GetType(Decimal))
        t.Columns.Add("SalaryCalcMode", GetType(String))
        t.Columns.Add("TotalWorkedMinutes", GetType(Decimal))
        t.Columns.Add("DutyWorkedMinutes", GetType(Decimal))
        t.Columns.Add("LateMinutes", GetType(Decimal))
        t.Columns.Add("EarlyLeaveMinutes", GetType(Decimal))
        t.Columns.Add("ShortMinutes", GetType(Decimal))
        t.Columns.Add("AbsentMinutes", GetType(Decimal))
        t.Columns.Add("LeaveMinutes", GetType(Decimal))
        t.Columns.Add("WorkDay", GetType(Decimal))
        t.Columns.Add("ManualIncrease", GetType(Decimal))
        t.Columns.Add("ManualDeduction", GetType(Decimal))
        t.Columns.Add("FinalNetSalary", GetType(Decimal))
        t.Columns.Add("VarianceSalary", GetType(Decimal))
        t.Columns.Add("ReviewStatus", GetType(String))
        t.Columns.Add("ReviewMessage", GetType(String))
        t.Columns.Add("QaidID", GetType(Long))
        t.Columns.Add("QaidDocumentType", GetType(Long))
        t.Columns.Add("QaidDocumentID", GetType(Long))
        t.Columns.Add("Del", GetType(Integer))
        Return t
    End Function

    ''' <summary>
    ''' Defines the in-memory shape of payroll component rows, which are linked to a line through
    ''' PayrollLineID and to an employee account through TreeID.
    ''' </summary>
    Public Function CreatePayrollComponentsTable() As DataTable
        Dim t As New DataTable()
        t.Columns.Add("PayrollComponentID", GetType(Long))
        t.Columns.Add("PayrollRunID", GetType(Long))
        t.Columns.Add("PayrollLineID", GetType(Long))
        t.Columns.Add("TreeID", GetType(Long))
        t.Columns.Add("PayrollComponentTypeID", GetType(Long))
        t.Columns.Add("ComponentCode", GetType(String))
        t.Columns.Add("ComponentName", GetType(String))
        t.Columns.Add("ComponentSource", GetType(String))
        t.Columns.Add("ComponentType", GetType(String))
        t.Columns.Add("ComponentDirection", GetType(String))
        t.Columns.Add("Quantity", GetType(Decimal))
        t.Columns.Add("Amount", GetType(Decimal))
        t.Columns.Add("DebitTreeID", GetType(Long))
        t.Columns.Add("CreditTreeID", GetType(Long))
        t.Columns.Add("RequiresAccount", GetType(Integer))
        t.Columns.Add("AffectsNet", GetType(Integer))
        t.Columns.Add("PostMode", GetType(String))
        t.Columns.Add("SourceRef", GetType(String))
        t.Columns.Add("ComponentNote", GetType(String))
        t.Columns.Add("Del", GetType(Integer))
        Return t
    End Function

    ''' <summary>
    ''' Recomputes FinalNetSalary as source net + manual increase − manual deduction, and
    ''' VarianceSalary as source net − base salary, both rounded to 3 decimals. For example, source
    ''' net 1000, increase 50, deduction 20 and base 900 give final 1030 and variance 100. It then
    ''' resets the review status from the resulting net and the remaining message.
    ''' </summary>
    Public Sub RecalculateLine(ByVal row As DataRow)
        If row Is Nothing Then Return

        Dim baseSalary As Decimal = ToDecimalSafe(row("BaseSalary"))
        Dim manualIncrease As Decimal = ToDecimalSafe(row("ManualIncrease"))
        Dim manualDeduction As Decimal = ToDecimalSafe(row("ManualDeduction"))
        ' The source net is chosen by SourceNetForLine according to the calculation mode, not
        ' taken directly from BaseSalary.
        Dim sourceNet As Decimal = SourceNetForLine(row)

        row("FinalNetSalary") = Math.Round(sourceNet + manualIncrease - manualDeduction, 3)
        row("VarianceSalary") = Math.Round(sourceNet - baseSalary, 3)

        Dim oldMessage As String = Convert.ToString(row("ReviewMessage"))
        ' The zero-net text is first passed through RemoveMessage and added again below only when
        ' the net is still not positive. This lets repeated recalculations converge on one state,
        ' whatever the old message held.
        Dim cleanMessage As String = RemoveMessage(oldMessage, "الصافي النهائي صفر أو سالب")

        ' A final net of 0 or less always marks the row as a problem and returns before any other
        ' status logic.
        If ToDecimalSafe(row("FinalNetSalary")) <= 0D Then
            row("ReviewStatus") = RowProblem
            row("ReviewMessage") = AppendMessage(cleanMessage, "الصافي النهائي صفر أو سالب")
            Return
        End If

        ' A row that was a problem but now has a positive net stays a problem only if its message
        ' mentions a duplicated fingerprint code. Otherwise it drops to warning when text remains,
        ' or to ready when none does.
        If Convert.ToString(row("ReviewStatus")) = RowProblem Then
            row("ReviewMessage") = cleanMessage
            If cleanMessage.Contains("كود البصمة مكرر") Then
                row("ReviewStatus") = RowProblem
            ElseIf cleanMessage.Trim() <> "" Then
                row("ReviewStatus") = RowWarning
            Else
                row("ReviewStatus") = RowReady
            End If
            Return
        End If

        ' Rows that were not problems become warning or ready depending only on whether any
        ' message text is left.
        If cleanMessage.Trim() <> "" Then
            row("ReviewMessage") = cleanMessage
            row("ReviewStatus") = RowWarning
        Else
            row("ReviewMessage") = cleanMessage
            row("ReviewStatus") = RowReady
        End If
    End Sub

    ''' <summary>
    ''' Chooses the amount the net is built from. The "biotimemissing" mode gives 0, so the row ends
    ''' up as a problem, and any mode ending in "diff" gives BaseSalary. Otherwise the first nonzero
    ''' of BioTimeNetSalary, AttendanceNetSalary, then BaseSalary is used. Each column is checked
    ''' for existence first, so a table missing one reads it as 0.
    ''' </summary>
    Private Function SourceNetForLine(ByVal row As DataRow) As Decimal
        If row Is Nothing Then Return 0D
        Dim calcMode As String = ""
        If row.Table.Columns.Contains("SalaryCalcMode") Then
            calcMode = Convert.ToString(row("SalaryCalcMode")).Trim().ToLowerInvariant()
        End If
        If calcMode = "biotimemissing" Then Return 0D
        ' The mode was already lower-cased, so the case-insensitive comparison matches "xDiff" and
        ' "xdiff" alike.
        If calcMode.EndsWith("diff", StringComparison.OrdinalIgnoreCase) Then
            Return If(row.Table.Columns.Contains("BaseSalary"), ToDecimalSafe(row("BaseSalary")), 0D)
        End If

        Dim bioNet As Decimal = If(row.Table.Columns.Contains("BioTimeNetSalary"), ToDecimalSafe(row("BioTimeNetSalary")), 0D)
        ' A BioTime net of exactly zero is treated as absent and falls through to the attendance
        ' net, so a real zero from BioTime cannot be selected here.
        If bioNet <> 0D Then Return bioNet
        Dim attendanceNet As Decimal = If(row.Table.Columns.Contains("AttendanceNetSalary"), ToDecimalSafe(row("AttendanceNetSalary")), 0D)
        If attendanceNet <> 0D Then Return attendanceNet
        Return If(row.Table.Columns.Contains("BaseSalary"), ToDecimalSafe(row("BaseSalary")), 0D)
    End Function

    ''' <summary>
    ''' Overload without a classification; it passes -1 to SaveDraftCore in its place.
    ''' </summary>
    Public Function SaveDraft(ByVal payrollRunId As Long, ByVal periodStart As Date, ByVal periodEnd As Date, ByVal sourceMode As String, ByVal note As String, ByVal lines As DataTable, ByVal components As DataTable, Optional ByVal payrollGroup As String = "") As SilaPayrollSaveResult
        Return SaveDraftCore(payrollRunId, periodStart, periodEnd, sourceMode, note, lines, components, payrollGroup, -1)
    End Function

    ''' <summary>
    ''' Overload that forwards the caller's documentClassification unchanged to SaveDraftCore, which
    ''' does the actual save.
    ''' </summary>
    Public Function SaveDraft(ByVal payrollRunId As Long, ByVal periodStart As Date, ByVal periodEnd As Date, ByVal sourceMode As String, ByVal note As String, ByVal lines As DataTable, ByVal components As DataTable, ByVal payrollGroup As String, ByVal documentClassification As Integer) As SilaPayrollSaveResult
        Return SaveDraftCore(payrollRunId, periodStart, periodEnd, sourceMode, note, lines, components, payrollGroup, documentClassification)
    End Function

End Module
