' Builds an in-memory payroll draft for one period without saving anything. It reads the
' payroll-active employees from dbo.TblTree, optionally loads BioTime salary and attendance rows
' keyed by normalized bio code, and gives each employee a line with a final net salary, a review
' status and messages, plus supporting component rows. Every failure returns early with Success
' still False, an ErrorMessage and usually a FailureReasonCode. MarkBioTimeFailure flags the
' BioTime failures that a caller could rebuild with forceSilaOnly. The lookup maps, conflict set
' and component data are built once before the per-employee loop, and the loop only reads them.
Imports System.Data

Partial Public Module SilaPayrollService

    ''' <summary>
    ''' Returns a result object on every path, and Success becomes True only at the very end.
    ''' forceSilaOnly stops all BioTime loading, so every employee is priced from the salary in
    ''' TblTree. excludePayrollRunId is only passed through to PayrollEmployeeConflictMap.
    ''' </summary>
    Public Function BuildDraft(
        ByVal periodStart As Date,
        ByVal periodEnd As Date,
        Optional ByVal showBioTimeErrors As Boolean = True,
        Optional ByVal payrollGroup As String = "",
        Optional ByVal excludePayrollRunId As Long = 0,
        Optional ByVal forceSilaOnly As Boolean = False) As SilaPayrollDraftResult

        ' The result starts as a failure with empty line and component tables, so each early
        ' return still hands back tables with the expected columns.
        Dim result As New SilaPayrollDraftResult() With {
            .Success = False,
            .Lines = CreatePayrollLinesTable(),
            .Components = CreatePayrollComponentsTable()
        }

        ' After normalizing, an empty group means no group filter in the SQL below and no group
        ' note in the summary.
        payrollGroup = NormalizePayrollGroup(payrollGroup)

        If Not EnsurePayrollSchemaReady(showBioTimeErrors) Then
            result.ErrorMessage = "لم يتم تجهيز جداول المرتبات."
            Return result
        End If

        ' Only the date parts are compared, so time of day is ignored, and a period that starts
        ' and ends on the same day is accepted.
        If periodStart.Date > periodEnd.Date Then
            result.ErrorMessage = "الفترة غير صحيحة."
            Return result
        End If

        ' These two fragments are spliced into the employee query as the BaseSalary expression and
        ' the leading WHERE condition.
        Dim salarySql As String = EffectivePayrollSalarySql("")
        Dim salaryWhere As String = EffectivePayrollSalaryWhere("")

        ' ISNULL turns missing text into empty strings and missing numbers into 0. A NULL
        ' EmpPayrollActive counts as active, and a NULL Del counts as not deleted. The group
        ' condition is added only when a group was given, quoted through SqlText. ORDER BY
        ' TreeName sets the order of the draft lines.
        Dim sqlEmployees As String = "
SELECT
    TreeID,
    ISNULL(TreeNum,N'') AS TreeNum,
    ISNULL(TreeName,N'') AS TreeName,
    ISNULL(EmpBioID,N'') AS EmpBioID,
    ISNULL(EmpPayrollGroup,N'') AS PayrollGroup,
    " & salarySql & " AS BaseSalary,
    ISNULL(EmpHoures,0) AS StandardWorkedHours,
    ISNULL(EmpHouresMoratab,0) AS HourlySalaryRate,
    ISNULL(TreeCostID,0) AS TreeCostID
FROM dbo.TblTree
WHERE " & salaryWhere & "
  AND ISNULL(EmpPayrollActive,1)=1
  AND ISNULL(Del,0)<>1
" & If(payrollGroup = "", "", "  AND ISNULL(EmpPayrollGroup,N'')=" & SqlText(payrollGroup) & Environment.NewLine) & "
ORDER BY TreeName"

        Dim diagnosticError As String = ""
        Dim employees As DataTable = ExecutePayrollDataTable(sqlEmployees, diagnosticError)

        ' Any text in diagnosticError is treated as a failure even if a table came back, and the
        ' message adds diagnostic text for the group and period.
        If diagnosticError.Trim <> "" Then
            result.FailureReasonCode = DraftFailureNoEmployees
            result.ErrorMessage = "تعذر قراءة موظفي كشف المرتبات من شجرة الحسابات." & Environment.NewLine &
                                  diagnosticError & Environment.NewLine &
                                  PayrollEmployeeDiagnosticText(payrollGroup, periodStart.Date, periodEnd.Date)
            Return result
        End If

        ' A query that runs but finds no employees gets its own explanatory message under the same
        ' reason code.
        If employees Is Nothing OrElse employees.Rows.Count = 0 Then
            result.FailureReasonCode = DraftFailureNoEmployees
            result.ErrorMessage = PayrollEmployeeSelectionMessage(payrollGroup, periodStart.Date, periodEnd.Date)
            Return result
        End If

        Dim bioError As String = ""
        ' Because of AndAlso, IsBioTimeConfigured is not called when forceSilaOnly is set, so
        ' bioError stays empty. Otherwise any error text aborts the build, whatever the Boolean
        ' result.
        Dim useBioTime As Boolean = (Not forceSilaOnly) AndAlso IsBioTimeConfigured(bioError)

        If bioError.Trim <> "" Then
            MarkBioTimeFailure(result)
            result.ErrorMessage = bioError
            Return result
        End If

        ' SourceMode may be narrowed later to a pay-code or attendance-only mode when BioTime has
        ' attendance but no salary rows.
        result.UsedBioTime = useBioTime
        result.SourceMode = If(useBioTime, "BioTime", "Sila")
        If forceSilaOnly Then
            result.ImportSummary = "تم إنشاء الكشف من رواتب سيلا فقط، ولم يتم استخدام البصمة."
        End If

        ' Both maps use normalized bio codes as case-insensitive keys. Only the first row for a
        ' code is kept, and rows with an empty code are dropped.
        Dim salaryMap As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
        Dim attendanceMap As New Dictionary(Of String, DataRow)(StringComparer.OrdinalIgnoreCase)
        Dim attendancePayCodeFound As Boolean = False

        If useBioTime Then
            Dim salaryError As String = ""
            Dim bioSalary As DataTable = LoadBioTimePayroll(periodStart.Date, periodEnd.Date, salaryError)

            ' A Nothing table is a failure, but an empty table is accepted and simply leaves
            ' salaryMap empty.
            If bioSalary Is Nothing Then
                MarkBioTimeFailure(result)
                result.ErrorMessage = "تعذر جلب رواتب البصمة."
                If salaryError.Trim <> "" Then
                    result.ErrorMessage &= Environment.NewLine & salaryError
                End If
                Return result
            End If

            For Each row As DataRow In bioSalary.Rows
                Dim bioCode As String = NormalizeBioCode(row("EmpID_BioTime"))
                If bioCode <> "" AndAlso Not salaryMap.ContainsKey(bioCode) Then
                    salaryMap.Add(bioCode, row)
                End If
            Next

            Dim attendanceError As String = ""
            ' Pay-code attendance is tried first. The plain attendance loader is used only when
            ' that table comes back with zero rows.
            Dim bioAttendance As DataTable = LoadBioTimePayCodeAttendance(periodStart.Date, periodEnd.Date, attendanceError)

            If bioAttendance Is Nothing Then
                MarkBioTimeFailure(result)
                result.ErrorMessage = "تعذر جلب صافي ساعات البصمة من نظام البصمة."
                If attendanceError.Trim <> "" Then
                    result.ErrorMessage &= Environment.NewLine & attendanceError
                End If
                Return result
            End If

            ' attendancePayCodeFound records which attendance source filled the map. It later
            ' changes SourceMode and how the summary counts attendance records.
            If bioAttendance.Rows.Count > 0 Then
                attendancePayCodeFound = True
            Else
                Dim payCodeAttendanceError As String = ""
                bioAttendance = LoadBioTimeAttendance(periodStart.Date, periodEnd.Date, payCodeAttendanceError)

                If bioAttendance Is Nothing Then
                    MarkBioTimeFailure(result)
                    result.ErrorMessage = "تعذر جلب حضور البصمة."
                    If payCodeAttendanceError.Trim <> "" Then
                        result.ErrorMessage &= Environment.NewLine & payCodeAttendanceError
                    End If
                    Return result
                End If
            End If

            For Each row As DataRow In bioAttendance.Rows
                Dim bioCode As String = NormalizeBioCode(row("EmpID_BioTime"))
                If bioCode <> "" AndAlso Not attendanceMap.ContainsKey(bioCode) Then
                    attendanceMap.Add(bioCode, row)
                End If
            Next

            ' SourceMode changes only when there are no salary rows but there is attendance. With
            ' both present it stays "BioTime".
            If salaryMap.Count = 0 AndAlso attendanceMap.Count > 0 Then
                result.SourceMode = If(attendancePayCodeFound, "BioTimePayCodes", "BioTimeAttendance")
            End If
        End If

        ' Component types and per-employee components are loaded once for the whole period and
        ' looked up by TreeID inside the loop.
        Dim payCodeMap = PayrollComponentTypeMap()
        Dim employeeComponentsByTree = PayrollEmployeeComponentsByTree(periodStart.Date, periodEnd.Date)
        Dim employeeComponentLineCount As Integer = 0

        ' Employees whose TreeID appears here are skipped entirely and counted. That count decides
        ' the failure message and a summary note.
        Dim conflicts = PayrollEmployeeConflictMap(periodStart.Date, periodEnd.Date, employees, excludePayrollRunId)
        Dim skippedByConflict As Integer = 0
        Dim disallowBioLookup As Boolean = useBioTime AndAlso salaryMap.Count = 0
        ' Flags periods ending after today, so every line that is not already a Problem gets a
        ' warning.
        Dim futureNotice As Boolean = periodEnd.Date > Date.Today
        ' Counts how many employees share each non-empty bio code. A count above 1 later marks
        ' each of those employees as a Problem when BioTime is used.
        Dim empBioCounts As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        For Each empRow As DataRow In employees.Rows
            Dim bioKey As String = NormalizeBioCode(empRow("EmpBioID"))
            If bioKey = "" Then Continue For
            If Not empBioCounts.ContainsKey(bioKey) Then empBioCounts.Add(bioKey, 0)
            empBioCounts(bioKey) += 1
        Next

        For Each emp As DataRow In employees.Rows
            Dim treeId As Long = ToLong(emp("TreeID"))
            Dim employeeName As String = Convert.ToString(emp("TreeName")).Trim
            If conflicts.ContainsKey(treeId) Then
                skippedByConflict += 1
                Continue For
            End If

            Dim bioCode As String = NormalizeBioCode(emp("EmpBioID"))
            Dim employeePayrollGroup As String = Convert.ToString(emp("PayrollGroup")).Trim
            Dim costCenterId As Long = ToLong(emp("TreeCostID"))
            Dim baseSalary As Decimal = ToDecimalSafe(emp("BaseSalary"))
            Dim standardWorkHours As Decimal = ToDecimalSafe(emp("StandardWorkedHours"))
            Dim hourlySalaryRate As Decimal = ToDecimalSafe(emp("HourlySalaryRate"))
            ' The hourly rate is derived only when the card has none. For example, a base of 600
            ' over 200 standard hours gives 3.000000, rounded to 6 decimals.
            If hourlySalaryRate <= 0 AndAlso standardWorkHours > 0 Then
                hourlySalaryRate = Math.Round(baseSalary / standardWorkHours, 6)
            End If

            ' These stay Nothing when the employee has no bio code or no matching BioTime row. In
            ' that case the readings below are taken from a Nothing row.
            Dim bio As DataRow = Nothing
            Dim attendanceOnly As DataRow = Nothing
            If bioCode <> "" AndAlso salaryMap.ContainsKey(bioCode) Then bio = salaryMap(bioCode)
            If bioCode <> "" AndAlso attendanceMap.ContainsKey(bioCode) Then attendanceOnly = attendanceMap(bioCode)

            Dim basicSalary As Decimal = RowDecimal(bio, "BasicSalary")
            Dim bioIncrease As Decimal = RowDecimal(bio, "TotalIncrease")
            Dim bioDeduction As Decimal = RowDecimal(bio, "TotalDeduction")
            Dim bioNetSalary As Decimal = RowDecimal(bio, "NetSalary")
            Dim bioLoan As Decimal = RowDecimal(bio, "LoanDeduction")
            Dim bioAdvance As Decimal = RowDecimal(bio, "AdvanceDeduction")
            Dim bioReimbursement As Decimal = RowDecimal(bio, "Reimbursement")
            Dim bioTax As Decimal = RowDecimal(bio, "TaxDeduction")
            Dim bioSocial As Decimal = RowDecimal(bio, "SocialSecurityDeduction")
            Dim actualWorkedMinutes As Decimal = RowDecimal(attendanceOnly, "ActualWorkedMinutes")
            Dim totalWorkedMinutes As Decimal = RowDecimal(attendanceOnly, "TotalWorkedMinutes")
            Dim dutyWorkedMinutes As Decimal = RowDecimal(attendanceOnly, "DutyWorkedMinutes")
            Dim lateMinutes As Decimal = RowDecimal(attendanceOnly, "LateMinutes")
            Dim earlyLeaveMinutes As Decimal = RowDecimal(attendanceOnly, "EarlyLeaveMinutes")
            Dim shortMinutes As Decimal = RowDecimal(attendanceOnly, "ShortMinutes")
            Dim absentMinutes As Decimal = RowDecimal(attendanceOnly, "AbsentMinutes")
            Dim leaveMinutes As Decimal = RowDecimal(attendanceOnly, "LeaveMinutes")
            Dim workDay As Decimal = RowDecimal(attendanceOnly, "WorkDay")
            Dim rawPunchCount As Decimal = RowDecimal(attendanceOnly, "RawPunchCount")
            Dim singlePunchDayCount As Decimal = RowDecimal(attendanceOnly, "SinglePunchDayCount")
            ' Only rows whose AttendanceSource is att_payloadpaycode count as pay-code attendance.
            ' This affects the warning below and the calc mode name.
            Dim isPayCodeAttendance As Boolean = String.Equals(RowText(attendanceOnly, "AttendanceSource"), "att_payloadpaycode", StringComparison.OrdinalIgnoreCase)
            Dim attendanceNetSalary As Decimal = 0D
            ' Converts attendance minutes to pay. For example, 9600 minutes is 160 hours, and at 3
            ' per hour that gives 480.000, rounded to 3 decimals.
            If actualWorkedMinutes > 0 AndAlso hourlySalaryRate > 0 Then
                attendanceNetSalary = Math.Round((actualWorkedMinutes / 60D) * hourlySalaryRate, 3)
            End If

            ' The status starts as ready. Later checks raise it to Warning but never lower a
            ' Problem, and only the duplicate-code check and the non-positive-net check set
            ' Problem.
            Dim salaryCalcMode As String = "Sila"
            Dim reviewStatus As String = RowReady
            Dim reviewMessages As New List(Of String)

            ' Only the first matching case adds a message. An employee with both a salary row and
            ' an attendance row gets none here.
            If useBioTime Then
                If bioCode = "" Then
                    reviewStatus = RowWarning
                    reviewMessages.Add("لا يوجد كود بصمة للموظف؛ تم اعتماد الراتب الدفتري كاملاً للمراجعة")
                ElseIf empBioCounts.ContainsKey(bioCode) AndAlso empBioCounts(bioCode) > 1 Then
                    reviewStatus = RowProblem
                    reviewMessages.Add("كود البصمة مكرر داخل سيلا")
                ElseIf bio Is Nothing AndAlso attendanceOnly Is Nothing Then
                    reviewStatus = RowWarning
                    reviewMessages.Add("لا توجد ساعات بصمة رسمية للفترة؛ راجع نتائج البصمة أو أدخل تسوية")
                ElseIf bio IsNot Nothing AndAlso attendanceOnly Is Nothing Then
                    reviewStatus = RowWarning
                    reviewMessages.Add("لا توجد مدة حضور من البصمة للفترة؛ تم استخدام صافي راتب البصمة إن وجد")
                End If
            End If

            ' Applies only to employees who have attendance but no BioTime salary row. It explains
            ' why no attendance pay could be computed for them.
            If useBioTime AndAlso bio Is Nothing AndAlso bioCode <> "" AndAlso attendanceOnly IsNot Nothing Then
                If actualWorkedMinutes <= 0 Then
                    If reviewStatus <> RowProblem Then reviewStatus = RowWarning
                    reviewMessages.Add("صافي ساعات البصمة الرسمي صفر؛ يحتاج مراجعة أو تسوية")
                ElseIf hourlySalaryRate <= 0 Then
                    If reviewStatus <> RowProblem Then reviewStatus = RowWarning
                    reviewMessages.Add("سعر الساعة غير محدد في بطاقة الموظف؛ لا يمكن تحويل ساعات البصمة إلى مرتب")
                End If
            End If

            If useBioTime Then
                ' Late, early, absent or short minutes on pay-code attendance only raise a
                ' warning. They are never deducted here.
                If isPayCodeAttendance Then
                    If lateMinutes <> 0 OrElse earlyLeaveMinutes <> 0 OrElse absentMinutes <> 0 OrElse shortMinutes <> 0 Then
                        If reviewStatus <> RowProblem Then reviewStatus = RowWarning
                        reviewMessages.Add("يوجد تأخير أو غياب أو نقص ظاهر في نظام البصمة للمراجعة، ولا يتم خصمه مرة ثانية داخل سيلا")
                    End If
                End If
            End If

            If futureNotice AndAlso reviewStatus <> RowProblem Then
                reviewStatus = RowWarning
                reviewMessages.Add("الفترة تمتد بعد تاريخ اليوم؛ راجع الكشف بعد اكتمال الشهر")
            End If

            ' Under BioTime, an employee with a bio code starts at 0 instead of the base salary.
            ' If neither branch below supplies a BioTime amount, the mode is "BioTimeMissing" and
            ' the net stays 0, unless employee components add to it.
            Dim excludedFromBioComputation As Boolean = useBioTime AndAlso bioCode <> ""
            Dim silaBasicForCalc As Decimal = If(excludedFromBioComputation, 0D, baseSalary)
            Dim silaBasicForSuggested As Decimal = silaBasicForCalc
            Dim netSalary As Decimal = silaBasicForCalc
            Dim suggestedNetSalary As Decimal = silaBasicForSuggested
            If useBioTime AndAlso bio IsNot Nothing Then
                silaBasicForCalc = bioNetSalary
                silaBasicForSuggested = bioNetSalary
                netSalary = bioNetSalary
                suggestedNetSalary = bioNetSalary
                salaryCalcMode = "BioTimePayrollDiff"
            ElseIf useBioTime AndAlso bioCode <> "" AndAlso attendanceOnly IsNot Nothing AndAlso attendanceNetSalary > 0 Then
                silaBasicForCalc = attendanceNetSalary
                silaBasicForSuggested = attendanceNetSalary
                netSalary = attendanceNetSalary
                suggestedNetSalary = attendanceNetSalary
                salaryCalcMode = If(isPayCodeAttendance, "BioTimePayCodesDiff", "AttendanceHoursDiff")
            ElseIf useBioTime AndAlso bioCode <> "" Then
                salaryCalcMode = "BioTimeMissing"
            Else
                ' Covers the Sila-only path and employees with no bio code, so the suggested base
                ' is the TblTree salary.
                silaBasicForSuggested = baseSalary
            End If

            ' In the three BioTime diff modes the net starts from the base salary. The BioTime gap
            ' is then booked as a manual increase or deduction, so the result equals the BioTime
            ' amount. For example, a base of 500 and a BioTime net of 480 give a difference of
            ' -20, a deduction of 20, and a final net of 480.
            Dim finalNetSalary As Decimal = silaBasicForCalc
            Dim useBioTimeForDefaults As Boolean = useBioTime AndAlso
                                                   bioCode <> "" AndAlso
                                                   (String.Equals(salaryCalcMode, "BioTimePayrollDiff", StringComparison.OrdinalIgnoreCase) OrElse
                                                    String.Equals(salaryCalcMode, "BioTimePayCodesDiff", StringComparison.OrdinalIgnoreCase) OrElse
                                                    String.Equals(salaryCalcMode, "AttendanceHoursDiff", StringComparison.OrdinalIgnoreCase))
            If useBioTimeForDefaults Then finalNetSalary = baseSalary

            Dim bioManualIncrease As Decimal = 0D
            Dim bioManualDeduction As Decimal = 0D
            If useBioTimeForDefaults Then
                Dim bioDifference As Decimal = Math.Round(silaBasicForCalc - baseSalary, 3)
                ' Differences within 0.001 in either direction produce no adjustment.
                If bioDifference > 0.001D Then
                    bioManualIncrease = bioDifference
                ElseIf bioDifference < -0.001D Then
                    bioManualDeduction = Math.Abs(bioDifference)
                End If
            End If
            ' missingSilaHours is the absolute gap between standard and actual hours, for example
            ' 200 and 160 give 40. It is 0 when either value is missing, and it is only the
            ' quantity on the diff components.
            Dim actualHoursFromMinutes As Decimal = If(actualWorkedMinutes > 0D, Math.Round(actualWorkedMinutes / 60D, 3), 0D)
            Dim missingSilaHours As Decimal = If(actualHoursFromMinutes > 0D AndAlso standardWorkHours > 0D, Math.Round(Math.Abs(standardWorkHours - actualHoursFromMinutes), 3), 0D)
            Dim manualIncrease As Decimal = bioManualIncrease
            Dim manualDeduction As Decimal = bioManualDeduction
            finalNetSalary = Math.Round((finalNetSalary + manualIncrease) - manualDeduction, 3)

            ' Components are applied after the BioTime adjustment. Each amount is computed against
            ' the running finalNetSalary, so earlier components affect later ones.
            Dim employeeIncreaseTotal As Decimal = 0D
            Dim employeeDeductionTotal As Decimal = 0D
            Dim employeeComponentLines As New List(Of Tuple(Of DataRow, Decimal))
            If employeeComponentsByTree.ContainsKey(treeId) Then
                For Each comp As DataRow In employeeComponentsByTree(treeId)
                    Dim compName As String = Convert.ToString(comp("ComponentName")).Trim
                    Dim compDir As String = Convert.ToString(comp("ComponentDirection")).Trim
                    ' A non-recurring component, or one whose direction is neither Earning nor
                    ' Deduction, only raises a warning. It is left out of the component rows.
                    If ToLong(comp("IsRecurring")) = 0 OrElse Not (String.Equals(compDir, "Earning", StringComparison.OrdinalIgnoreCase) OrElse String.Equals(compDir, "Deduction", StringComparison.OrdinalIgnoreCase)) Then
                        If reviewStatus <> RowProblem Then reviewStatus = RowWarning
                        reviewMessages.Add("بند الموظف [" & compName & "] غير قابل للتطبيق في كشف المرتبات؛ راجع تعريف البند.")
                        Continue For
                    End If

                    Dim componentAmount = EmployeeComponentAmount(comp, baseSalary, silaBasicForSuggested, finalNetSalary)
                    employeeComponentLines.Add(Tuple.Create(comp, componentAmount))

                    ' A zero amount is still kept for the component rows but does not change the
                    ' net and is not counted in the summary.
                    If Math.Abs(componentAmount) < 0.001D Then
                        If reviewStatus <> RowProblem Then reviewStatus = RowWarning
                        reviewMessages.Add("بند الموظف [" & compName & "] قيمته صفر ولم يؤثر في الصافي.")
                        Continue For
                    End If

                    ' Components with AffectsNet of 0 are recorded but leave the net and the
                    ' increase and deduction totals unchanged.
                    If ToLong(comp("AffectsNet")) <> 0 Then
                        If String.Equals(compDir, "Earning", StringComparison.OrdinalIgnoreCase) Then
                            employeeIncreaseTotal += componentAmount
                            finalNetSalary = Math.Round(finalNetSalary + componentAmount, 3)
                        ElseIf String.Equals(compDir, "Deduction", StringComparison.OrdinalIgnoreCase) Then
                            employeeDeductionTotal += componentAmount
                            finalNetSalary = Math.Round(finalNetSalary - componentAmount, 3)
                        End If
                    End If
                Next
            End If

            finalNetSalary = Math.Round(finalNetSalary, 3)
            ' Variance compares only the chosen BioTime or base amount with the base salary and
            ' ignores components. When that amount is 0, the variance equals minus the base
            ' salary.
            Dim variance As Decimal = Math.Round(silaBasicForCalc - baseSalary, 3)

            ' A net of zero or less is always a Problem, whatever warnings came before. This
            ' catches every "BioTimeMissing" line that no earning component lifted.
            If finalNetSalary <= 0 Then
                reviewStatus = RowProblem
                reviewMessages.Add("الصافي النهائي صفر أو سالب")
            End If

            ' The IDs and journal fields are written as 0 because the line is built in memory only
            ' and nothing is saved here.
            Dim salaryRow As DataRow = result.Lines.NewRow()

            salaryRow("PayrollLineID") = 0L
            salaryRow("PayrollRunID") = 0L
            salaryRow("TreeID") = treeId
            salaryRow("TreeCostID") = costCenterId
            salaryRow("EmployeeName") = employeeName
            salaryRow("EmpBioID") = bioCode
            salaryRow("PayrollGroup") = employeePayrollGroup

            salaryRow("BaseSalary") = baseSalary
            salaryRow("BioTimeBasicSalary") = basicSalary
            salaryRow("BioTimeTotalIncrease") = bioIncrease
            salaryRow("BioTimeTotalDeduction") = bioDeduction
            salaryRow("BioTimeNetSalary") = bioNetSalary
            salaryRow("BioTimeLoanDeduction") = bioLoan
            salaryRow("BioTimeAdvanceDeduction") = bioAdvance
            salaryRow("BioTimeReimbursement") = bioReimbursement
            salaryRow("BioTimeTaxDeduction") = bioTax
            salaryRow("BioTimeSocialSecurityDeduction") = bioSocial

            salaryRow("ActualWorkedMinutes") = actualWorkedMinutes
            salaryRow("StandardWorkedHours") = standardWorkHours
            salaryRow("HourlySalaryRate") = hourlySalaryRate
            salaryRow("AttendanceNetSalary") = attendanceNetSalary
            salaryRow("SalaryCalcMode") = salaryCalcMode
            salaryRow("TotalWorkedMinutes") = totalWorkedMinutes
            salaryRow("DutyWorkedMinutes") = dutyWorkedMinutes
            salaryRow("LateMinutes") = lateMinutes
            salaryRow("EarlyLeaveMinutes") = earlyLeaveMinutes
            salaryRow("ShortMinutes") = shortMinutes
            salaryRow("AbsentMinutes") = absentMinutes
            salaryRow("LeaveMinutes") = leaveMinutes
            salaryRow("WorkDay") = workDay

            ' The stored manual totals combine the BioTime difference with the net-affecting
            ' employee component totals.
            salaryRow("ManualIncrease") = Math.Round(manualIncrease + employeeIncreaseTotal, 3)
            salaryRow("ManualDeduction") = Math.Round(manualDeduction + employeeDeductionTotal, 3)
            salaryRow("FinalNetSalary") = finalNetSalary
            salaryRow("VarianceSalary") = variance

            salaryRow("ReviewStatus") = reviewStatus
            ' All collected messages are kept in one field, joined with " | ".
            salaryRow("ReviewMessage") = String.Join(" | ", reviewMessages.ToArray())

            salaryRow("QaidID") = 0L
            salaryRow("QaidDocumentType") = 0L
            salaryRow("QaidDocumentID") = 0L
            salaryRow("Del") = 0

            result.Lines.Rows.Add(salaryRow)

            ' Every line gets this informational base row, whose quantity is the standard hours
            ' from the card.
            AddComponent(result.Components, payCodeMap, treeId, "SILA_BASE", "الراتب الدفتري من سيلا", "Sila", "Basic", "Info", standardWorkHours, baseSalary, "", "الأساس التعاقدي من TblTree.EmpMoratab، والكمية هي ساعات العمل الشهرية من بطاقة الموظف")

            If useBioTime Then
                ' At most one BT_NET row is added: attendance pay when there is no salary row, or
                ' the BioTime net when there is one.
                If attendanceNetSalary <> 0D AndAlso bio Is Nothing Then
                    AddComponent(result.Components, payCodeMap, treeId, "BT_NET", "مرتب البصمة", "BioTime", "Net", "Info", Math.Round(actualWorkedMinutes / 60D, 3), attendanceNetSalary, bioCode, "تم تحويل صافي ساعات البصمة الرسمي إلى مرتب باستخدام سعر الساعة في بطاقة الموظف.")
                End If
                If bio IsNot Nothing Then
                    AddComponent(result.Components, payCodeMap, treeId, "BT_NET", "مرتب البصمة", "BioTime", "Net", "Info", 0D, bioNetSalary, bioCode, "صافي راتب البصمة المحسوب.")
                End If
            End If

            ' At most one of the two difference rows is added, because only one of the increase
            ' and deduction amounts can be non-zero.
            If bioManualDeduction > 0 Then
                AddComponent(result.Components, payCodeMap, treeId, "SILA_BIOTIME_DIFF_REVENUE", "إيراد خصم مرتب", "Sila", "Deduction", "Deduction", missingSilaHours, bioManualDeduction, bioCode, "فرق نقص مرتب البصمة عن الراتب الدفتري.")
            End If

            If bioManualIncrease > 0 Then
                AddComponent(result.Components, payCodeMap, treeId, "SILA_BIOTIME_DIFF_EXPENSE", "زيادة فرق البصمة", "Sila", "Earning", "Earning", missingSilaHours, bioManualIncrease, bioCode, "فرق زيادة مرتب البصمة عن الراتب الدفتري.")
            End If

            ' Rows are added even for zero-valued components, but only non-zero ones count toward
            ' the summary figure.
            For Each compItem In employeeComponentLines
                AddEmployeeComponent(result.Components, compItem.Item1, treeId, compItem.Item2)
                If Math.Abs(compItem.Item2) >= 0.001D Then employeeComponentLineCount += 1
            Next

        Next

        ' When no lines were built, the conflict reason is used only if at least one employee was
        ' skipped for a conflict. Otherwise no reason code is set.
        If result.Lines.Rows.Count = 0 Then
            If skippedByConflict > 0 Then
                result.FailureReasonCode = DraftFailureConflict
                result.ErrorMessage = "تم استبعاد كل الموظفين لأن لهم كشوف مرتبات محفوظة في فترة متداخلة."
            Else
                result.ErrorMessage = "لم يتم بناء أي سطر مرتبات."
            End If
            Return result
        End If


        If useBioTime Then
            Dim attendanceRecordCount As Decimal = 0D
            ' With pay-code attendance the record count is the sum of RawPunchCount. Otherwise it
            ' is the number of employees found in the attendance map.
            If attendancePayCodeFound Then
                For Each attendanceRow As DataRow In attendanceMap.Values
                    attendanceRecordCount += RowDecimal(attendanceRow, "RawPunchCount")
                Next
            Else
                attendanceRecordCount = attendanceMap.Count
            End If

            ' Invariant-culture formatting with "0.###" shows up to three decimals and drops
            ' trailing zeros.
            result.ImportSummary =
                "رواتب البصمة: " & salaryMap.Count &
                " | أكواد الحضور الرسمية: " & attendanceRecordCount.ToString("0.###", Globalization.CultureInfo.InvariantCulture) &
                " | موظفو البصمة: " & attendanceMap.Count
        ElseIf result.ImportSummary.Trim = "" Then
            result.ImportSummary = ""
        End If

        ' Each later part is appended with " | ", and the separator is left out when the summary
        ' is still blank.
        If employeeComponentLineCount > 0 Then
            result.ImportSummary = (If(result.ImportSummary.Trim = "", "", result.ImportSummary & " | ")) &
                                    "بنود الموظفين: " & employeeComponentLineCount
        End If

        If payrollGroup <> "" Then
            result.ImportSummary = (If(result.ImportSummary.Trim = "", "", result.ImportSummary & " | ")) &
                                   "المجموعة: " & payrollGroup
        End If

        If skippedByConflict > 0 Then
            result.ImportSummary = (If(result.ImportSummary.Trim = "", "", result.ImportSummary & " | ")) &
                                   "تم استبعاد موظفين لهم كشف محفوظ: " & skippedByConflict
        End If

        ' Reached only after at least one line was built, so a successful draft is never empty.
        result.Success = True
        Return result

    End Function

    ''' <summary>
    ''' Used for each BioTime failure path. It sets the BioTime reason code and flags that the same
    ''' draft can still be built from Sila salaries alone.
    ''' </summary>
    Private Sub MarkBioTimeFailure(ByVal result As SilaPayrollDraftResult)
        result.CanBuildFromSilaOnly = True
        result.FailureReasonCode = DraftFailureBioTime
    End Sub

End Module
