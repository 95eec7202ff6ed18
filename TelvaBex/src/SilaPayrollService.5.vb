' Saves, approves and posts payroll runs kept in TblPayrollRun with their TblPayrollLine and
' TblPayrollComponent rows. SaveDraftCore writes a run as Draft from caller-supplied line and
' component tables. ApproveRun re-checks the stored lines and marks the run Reviewed. PostRun
' turns a Reviewed run into a balanced journal through FendaTraedAssetPostingService and marks it
' Posted. The order matters: a Posted run cannot be saved again, posting needs Reviewed status and
' no linked journal, and re-saving a Reviewed run sets it back to Draft. All three recheck
' employee conflicts for the period, and rows are only flagged with Del=1, never removed.
Imports System.Globalization

Partial Public Module SilaPayrollService

    ''' <summary>
    ''' Success is set only after the header and every line with its components are written; each
    ''' earlier exit sets ErrorMessage. payrollRunId 0 creates a new run, and a nonzero ID replaces
    ''' the content of that run. documentClassification -1 leaves the classification untouched.
    ''' </summary>
    Private Function SaveDraftCore(payrollRunId As Long, periodStart As Date, periodEnd As Date, sourceMode As String, note As String, lines As DataTable, components As DataTable, payrollGroup As String, documentClassification As Integer) As SilaPayrollSaveResult
        Dim result As New SilaPayrollSaveResult With {.Success = False}
        payrollGroup = NormalizePayrollGroup(payrollGroup)
        If EnsurePayrollSchemaReady(True) = False Then
            result.ErrorMessage = "لم يتم تجهيز جداول المرتبات."
            Return result
        End If
        If lines Is Nothing OrElse lines.Rows.Count = 0 Then
            result.ErrorMessage = "لا توجد سطور مرتبات للحفظ."
            Return result
        End If

        Dim currentStatus As String = ""
        ' For a new run currentStatus stays empty, so only an existing run that is already Posted
        ' is refused below.
        If payrollRunId <> 0 Then
            Dim statusSql As String = "SELECT TOP(1) RunStatus FROM TblPayrollRun WHERE PayrollRunID=" & payrollRunId & " AND ISNULL(Del,0)<>1"
            currentStatus = Convert.ToString(OBJ.GetValue(statusSql, "RunStatus"))
        End If
        If currentStatus = StatusPosted Then
            result.ErrorMessage = "لا يمكن تعديل كشف مرتبات مرحل."
            Return result
        End If

        ' Any value other than -1 is validated before anything is written, so a rejected level
        ' leaves the database unchanged.
        If documentClassification <> -1 Then
            Dim classificationError As String = VelratoDocumentClassificationFamilies.Validate(documentClassification)
            ' A positive level needs the DocumentClassification column on TblPayrollRun; level 0
            ' passes even when that column is absent.
            If classificationError = "" AndAlso documentClassification > 0 AndAlso Not OBJ.CheckRecordExsist("SELECT 1 FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblPayrollRun', N'U') AND name=N'DocumentClassification'") Then
                classificationError = "حدّث حماية المستندات قبل اختيار السرية."
            End If
            ' For an existing run only an actual change of level is checked, so an unchanged level
            ' always passes. CanClassify gets the current and requested levels, the user's
            ' clearance and whether the run is still Draft.
            If classificationError = "" AndAlso payrollRunId <> 0 Then
                Dim currentLevel As SilaDocumentClassificationLevel = VelratoDocumentClassificationFamilies.ReadLevel("TblPayrollRun", "PayrollRunID", payrollRunId)
                If CByte(currentLevel) <> documentClassification AndAlso Not SilaDocumentClassification.CanClassify(currentLevel, CType(CByte(documentClassification), SilaDocumentClassificationLevel), SilaDocumentClassification.CurrentClearance(), String.Equals(currentStatus, StatusDraft, StringComparison.OrdinalIgnoreCase), False, True) Then
                    classificationError = "لا يمكن تغيير سرية الكشف بعد اعتماده."
                End If
            End If
            If classificationError <> "" Then
                result.ErrorMessage = classificationError
                Return result
            End If
        End If

        ' The period is checked against the caller's lines before any write, with the time part
        ' dropped from both dates; the run's own ID goes along, and it is 0 for a new run.
        Dim conflictMessage As String = PayrollEmployeeConflictMessage(periodStart.Date, periodEnd.Date, lines, payrollRunId)
        If conflictMessage.Trim() <> "" Then
            result.ErrorMessage = conflictMessage
            Return result
        End If

        ' Totals come from the caller's lines, not from stored rows. Item1 to Item5 are the base,
        ' BioTime net, manual increase, manual deduction and final net amounts, Item6 is the
        ' employee count and Item7 the problem count, matching the columns they fill below.
        Dim totals = CalculateTotals(lines)
        Dim editTime As String = Date.Now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)
        ' The run number is rebuilt from the period start and group on every save, so an edited
        ' run whose period or group changes gets a new RunNo.
        Dim runNo As String = BuildPayrollRunNo(periodStart, payrollGroup)
        Dim userId As Long = ToLong(User)
        Dim dateSql As String = SqlDate(periodStart)
        Dim endDateSql As String = SqlDate(periodEnd)
        Dim nowDateSql As String = SqlDate(Date.Today)
        Dim sourceModeSql As String = SqlText(sourceMode)
        Dim payrollGroupSql As String = SqlText(payrollGroup)
        Dim noteSql As String = SqlText(note)
        Dim baseSql As String = SqlNumber(totals.Item1)
        Dim bioSql As String = SqlNumber(totals.Item2)
        Dim manualIncreaseSql As String = SqlNumber(totals.Item3)
        Dim manualDeductionSql As String = SqlNumber(totals.Item4)
        Dim finalSql As String = SqlNumber(totals.Item5)
        Dim employeeCount As Integer = totals.Item6
        Dim problemCount As Integer = totals.Item7

        ' A new run starts as Draft with no journal (QaidID 0) and DocumentWait 1. PostRun later
        ' clears DocumentWait. An existing run keeps its header and lines until the loop below has
        ' inserted the full new set.
        Dim newRun As Boolean = (payrollRunId = 0)
        ' These are the IDs of the lines this save inserts, kept as text for SQL IN lists. They
        ' decide which old rows are flagged after a full replace and which new rows are flagged
        ' when the save fails.
        Dim savedLineIds As New List(Of String)
        If payrollRunId = 0 Then
            ' RunNote first holds a fresh GUID so the inserted row can be found again without its
            ' identity value; the caller's note replaces it right after.
            Dim saveMarker As String = Guid.NewGuid().ToString("N")
            Dim insertSql As String =
                "INSERT INTO TblPayrollRun(" &
                "RunNo, PayrollYear, PayrollMonth, PeriodStart, PeriodEnd, RunStatus, SourceMode, PayrollGroup, QaidID, " &
                "TotalBaseSalary, TotalBioTimeNet, TotalManualIncrease, TotalManualDeduction, TotalFinalNet, EmployeeCount, ProblemCount, " &
                "RunNote, DocumentWait, SaveUser, SaveDate, SaveTime, Del" &
                ") VALUES(" &
                SqlText(runNo) & ", " &
                periodStart.Year & ", " &
                periodStart.Month & ", " &
                dateSql & ", " &
                endDateSql & ", " &
                "N'Draft', " &
                sourceModeSql & ", " &
                payrollGroupSql & ", " &
                "0, " &
                baseSql & ", " &
                bioSql & ", " &
                manualIncreaseSql & ", " &
                manualDeductionSql & ", " &
                finalSql & ", " &
                employeeCount & ", " &
                problemCount & ", " &
                SqlText(saveMarker) & ", " &
                "1, " &
                userId & ", " &
                nowDateSql & ", " &
                "'" & editTime & "', " &
                "0)"
            Dim insertError As String = OBJ.SqlCommand(insertSql, False)
            If insertError.Trim() <> "" Then
                result.ErrorMessage = insertError
                Return result
            End If
            ' The new ID is read back by the one-time marker held in RunNote, then the real note is written.
            Dim findSql As String = "SELECT TOP(1) PayrollRunID FROM TblPayrollRun WHERE SaveUser=" & userId & " AND RunNote=" & SqlText(saveMarker) & " ORDER BY PayrollRunID DESC"
            ' Filtering on SaveUser and taking the highest ID narrows the match further. If no row
            ' is found the ID stays 0, and the check below reports that the header was not saved.
            payrollRunId = ToLong(OBJ.GetValue(findSql, "PayrollRunID"))
            If payrollRunId <> 0 Then
                Dim noteError As String = OBJ.SqlCommand("UPDATE TblPayrollRun SET RunNote=" & noteSql & " WHERE PayrollRunID=" & payrollRunId, False)
                If noteError.Trim() <> "" Then
                    result.ErrorMessage = noteError
                    Return result
                End If
            End If
        End If

        If payrollRunId = 0 Then
            result.ErrorMessage = "لم يتم حفظ رأس كشف المرتبات."
            Return result
        End If

        ' The level is written before any line, so a later line failure on an existing run leaves
        ' the new level in place.
        If documentClassification <> -1 Then
            Dim classificationSaveError As String = OBJ.SqlCommand(VelratoDocumentClassificationFamilies.HeaderLevelSql("TblPayrollRun", "PayrollRunID", payrollRunId, documentClassification), False)
            If classificationSaveError.Trim() <> "" Then
                result.ErrorMessage = classificationSaveError
                Return result
            End If
        End If

        ' InsertPayrollLine returns only an error text, so each new PayrollLineID is looked up
        ' afterwards by run, TreeID and user, newest first. Any failure passes what has been saved
        ' so far to DropUnfinishedPayrollSave.
        For Each lineRow As DataRow In lines.Rows
            Dim lineError As String = InsertPayrollLine(payrollRunId, lineRow)
            If lineError.Trim() <> "" Then
                DropUnfinishedPayrollSave(payrollRunId, savedLineIds, newRun)
                result.ErrorMessage = lineError
                Return result
            End If
            Dim treeId As Long = ToLong(lineRow("TreeID"))
            Dim findLineSql As String = "SELECT TOP(1) PayrollLineID FROM TblPayrollLine WHERE PayrollRunID=" & payrollRunId & " AND TreeID=" & treeId & " AND SaveUser=" & userId & " AND ISNULL(Del,0)<>1 ORDER BY PayrollLineID DESC"
            Dim lineId As Long = ToLong(OBJ.GetValue(findLineSql, "PayrollLineID"))
            savedLineIds.Add(CStr(lineId))
            If components IsNot Nothing Then
                ' Components are matched to a line by TreeID, so every component row carrying this
                ' line's TreeID is attached to this line's new ID. For example, a line for TreeID
                ' 120 takes all component rows with TreeID 120.
                For Each componentRow As DataRow In components.Select("TreeID = " & treeId)
                    lineError = InsertPayrollComponent(payrollRunId, lineId, componentRow)
                    If lineError.Trim() <> "" Then
                        DropUnfinishedPayrollSave(payrollRunId, savedLineIds, newRun)
                        result.ErrorMessage = lineError
                        Return result
                    End If
                Next
            End If
        Next

        ' An existing run's header is rewritten only after all new lines are in. RunStatus goes
        ' back to Draft, so a run that was Reviewed must be approved again before PostRun accepts
        ' it.
        If Not newRun Then
            Dim updateSql As String =
                "UPDATE TblPayrollRun SET " &
                "RunNo=" & SqlText(runNo) & ", " &
                "PayrollYear=" & periodStart.Year & ", " &
                "PayrollMonth=" & periodStart.Month & ", " &
                "PeriodStart=" & dateSql & ", " &
                "PeriodEnd=" & endDateSql & ", " &
                "RunStatus=N'Draft', " &
                "SourceMode=" & sourceModeSql & ", " &
                "PayrollGroup=" & payrollGroupSql & ", " &
                "TotalBaseSalary=" & baseSql & ", " &
                "TotalBioTimeNet=" & bioSql & ", " &
                "TotalManualIncrease=" & manualIncreaseSql & ", " &
                "TotalManualDeduction=" & manualDeductionSql & ", " &
                "TotalFinalNet=" & finalSql & ", " &
                "EmployeeCount=" & employeeCount & ", " &
                "ProblemCount=" & problemCount & ", " &
                "RunNote=" & noteSql & ", " &
                "EditUser=" & userId & ", " &
                "EditDate=" & nowDateSql & ", " &
                "EditTime='" & editTime & "' " &
                "WHERE PayrollRunID=" & payrollRunId
            ' If the header update fails, only the lines inserted by this save are flagged; the
            ' old lines remain and still belong to the run.
            Dim updateError As String = OBJ.SqlCommand(updateSql, False)
            If updateError.Trim() <> "" Then
                DropUnfinishedPayrollSave(payrollRunId, savedLineIds, newRun)
                result.ErrorMessage = updateError
                Return result
            End If
            ' Old components and lines are soft-deleted, not removed, once the loop above has
            ' re-inserted the full set from the caller's tables.
            OBJ.SqlCommand("UPDATE TblPayrollComponent SET Del=1 WHERE PayrollRunID=" & payrollRunId & " AND PayrollLineID NOT IN (" & String.Join(",", savedLineIds) & ")", False)
            OBJ.SqlCommand("UPDATE TblPayrollLine SET Del=1 WHERE PayrollRunID=" & payrollRunId & " AND PayrollLineID NOT IN (" & String.Join(",", savedLineIds) & ")", False)
        End If

        result.Success = True
        ' The ID is returned so that a caller creating a run learns the new PayrollRunID.
        result.PayrollRunID = payrollRunId
        Return result
    End Function

    ''' <summary>
    ''' Soft-deletes what a save that failed part way has written: the lines it inserted with their
    ''' components, or the whole run when that save created it. The lines of an existing run that
    ''' it was replacing stay as they were.
    ''' </summary>
    Private Sub DropUnfinishedPayrollSave(ByVal payrollRunId As Long, ByVal savedLineIds As List(Of String), ByVal newRun As Boolean)
        If newRun Then
            OBJ.SqlCommand("UPDATE TblPayrollComponent SET Del=1 WHERE PayrollRunID=" & payrollRunId, False)
            OBJ.SqlCommand("UPDATE TblPayrollLine SET Del=1 WHERE PayrollRunID=" & payrollRunId, False)
            OBJ.SqlCommand("UPDATE TblPayrollRun SET Del=1 WHERE PayrollRunID=" & payrollRunId, False)
        ElseIf savedLineIds.Count > 0 Then
            ' This branch is reached only with at least one ID, so the IN list is never empty.
            OBJ.SqlCommand("UPDATE TblPayrollComponent SET Del=1 WHERE PayrollRunID=" & payrollRunId & " AND PayrollLineID IN (" & String.Join(",", savedLineIds) & ")", False)
            OBJ.SqlCommand("UPDATE TblPayrollLine SET Del=1 WHERE PayrollRunID=" & payrollRunId & " AND PayrollLineID IN (" & String.Join(",", savedLineIds) & ")", False)
        End If
    End Sub

    ''' <summary>
    ''' Returns a refusal message, or else the text SqlCommand returns for the update, which the
    ''' callers here treat as success when blank. Only a Posted run is refused by status, so a
    ''' Reviewed run can be approved again, refreshing its totals and approval stamp.
    ''' </summary>
    Public Function ApproveRun(payrollRunId As Long) As String
        If EnsurePayrollSchemaReady(True) = False Then Return "لم يتم تجهيز جداول المرتبات."
        If payrollRunId = 0 Then Return "لم يتم اختيار كشف مرتبات."
        Dim runRow As DataRow = PayrollRunRow(payrollRunId)
        If runRow Is Nothing Then Return "كشف المرتبات غير موجود."
        If Convert.ToString(runRow("RunStatus")) = StatusPosted Then Return "كشف المرتبات مرحل ولا يمكن اعتماده مرة أخرى."

        ' Lines are read back from the database, so approval judges what was saved rather than
        ' what the caller holds.
        Dim lines As DataTable = PayrollRunLinesTable(payrollRunId)
        If lines.Rows.Count = 0 Then Return "لا توجد سطور في كشف المرتبات."
        Dim conflictMessage As String = PayrollEmployeeConflictMessage(CDate(runRow("PeriodStart")), CDate(runRow("PeriodEnd")), lines, payrollRunId)
        If conflictMessage.Trim() <> "" Then Return conflictMessage
        ' The first problem row, or the first line with a net salary of zero or below, stops
        ' approval and names that employee.
        For Each row As DataRow In lines.Rows
            If Convert.ToString(row("ReviewStatus")) = RowProblem Then Return "لا يمكن الاعتماد. يوجد سطر يحتاج مراجعة: " & Convert.ToString(row("EmployeeName"))
            If ToDecimalSafe(row("FinalNetSalary")) <= 0 Then Return "لا يمكن الاعتماد. صافي مرتب صفر أو سالب للموظف: " & Convert.ToString(row("EmployeeName"))
        Next
        ' Totals are recomputed from the stored lines and overwrite the header, so the approved
        ' header matches the lines it was checked against.
        Dim totals = CalculateTotals(lines)
        Dim editTime As String = Date.Now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)
        Dim sql As String =
            "UPDATE TblPayrollRun SET " &
            "RunStatus=N'Reviewed', " &
            "TotalBaseSalary=" & SqlNumber(totals.Item1) & ", " &
            "TotalBioTimeNet=" & SqlNumber(totals.Item2) & ", " &
            "TotalManualIncrease=" & SqlNumber(totals.Item3) & ", " &
            "TotalManualDeduction=" & SqlNumber(totals.Item4) & ", " &
            "TotalFinalNet=" & SqlNumber(totals.Item5) & ", " &
            "EmployeeCount=" & totals.Item6 & ", " &
            "ProblemCount=" & totals.Item7 & ", " &
            "ApprovedUser=" & ToLong(User) & ", " &
            "ApprovedDate=" & SqlDate(Date.Today) & ", " &
            "ApprovedTime='" & editTime & "' " &
            "WHERE PayrollRunID=" & payrollRunId
        Return OBJ.SqlCommand(sql, False)
    End Function

    ''' <summary>
    ''' Posting is allowed only for a Reviewed run with no linked journal (QaidID 0). The run's
    ''' stored lines and components are checked and turned into one journal; qaidSheetId is passed
    ''' straight to the posting service.
    ''' </summary>
    Public Function PostRun(payrollRunId As Long, Optional qaidSheetId As Long = 0) As SilaPayrollPostResult
        Dim result As New SilaPayrollPostResult With {.Success = False, .PayrollRunID = payrollRunId}
        If EnsurePayrollSchemaReady(True) = False Then
            result.ErrorMessage = "لم يتم تجهيز جداول المرتبات."
            Return result
        End If
        Dim runRow As DataRow = PayrollRunRow(payrollRunId)
        If runRow Is Nothing Then
            result.ErrorMessage = "كشف المرتبات غير موجود."
            Return result
        End If
        If Convert.ToString(runRow("RunStatus")) <> StatusReviewed Then
            result.ErrorMessage = "يجب اعتماد كشف المرتبات قبل إنشاء القيد."
            Return result
        End If
        If ToLong(runRow("QaidID")) <> 0 Then
            result.ErrorMessage = "يوجد قيد مرتبط بهذا الكشف بالفعل."
            Return result
        End If

        Dim periodStart As Date = CDate(runRow("PeriodStart"))
        Dim periodEnd As Date = CDate(runRow("PeriodEnd"))
        Dim lines As DataTable = PayrollRunLinesTable(payrollRunId)
        If lines.Rows.Count = 0 Then
            result.ErrorMessage = "لا توجد سطور مرتبات للترحيل."
            Return result
        End If
        Dim conflictMessage As String = PayrollEmployeeConflictMessage(periodStart, periodEnd, lines, payrollRunId)
        If conflictMessage.Trim() <> "" Then
            result.ErrorMessage = conflictMessage
            Return result
        End If

        ' This first pass only validates. A non-zero, non-Info component posted to its own account
        ' must name that account, credit for deductions and debit for earnings, so no journal is
        ' attempted with a missing account.
        Dim components As DataTable = PayrollRunComponentsTable(payrollRunId)
        For Each componentRow As DataRow In components.Rows
            Dim amount As Decimal = Math.Abs(ToDecimalSafe(componentRow("Amount")))
            Dim direction As String = Convert.ToString(componentRow("ComponentDirection"))
            If amount <> 0 AndAlso Not String.Equals(direction, "Info", StringComparison.OrdinalIgnoreCase) Then
                Dim postMode As String = Convert.ToString(componentRow("PostMode")).Trim().ToLowerInvariant()
                If postMode = "account" OrElse postMode = "separateaccount" Then
                    If String.Equals(direction, "Deduction", StringComparison.OrdinalIgnoreCase) AndAlso ToLong(componentRow("CreditTreeID")) = 0 Then
                        result.ErrorMessage = "يوجد بند خصم يحتاج حساباً محاسبياً: " & Convert.ToString(componentRow("ComponentName"))
                        Return result
                    End If
                    If String.Equals(direction, "Earning", StringComparison.OrdinalIgnoreCase) AndAlso ToLong(componentRow("DebitTreeID")) = 0 Then
                        result.ErrorMessage = "يوجد بند زيادة يحتاج حساباً محاسبياً: " & Convert.ToString(componentRow("ComponentName"))
                        Return result
                    End If
                End If
            End If
        Next

        ' The salary expense account comes from the fixed accounts, and 0 means it is not set.
        Dim expenseTreeId As Long = PayrollExpenseTreeID()
        If expenseTreeId = 0 Then
            result.ErrorMessage = "حساب مصروف المرتبات غير محدد في الحسابات الثابتة."
            Return result
        End If

        ' Each net is rounded to three decimals before summing, the same rounding used for the
        ' employee credit lines below, so the expense figure agrees with those lines.
        Dim totalNet As Decimal = 0
        Dim deductionTotals As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
        Dim earningTotals As New Dictionary(Of String, Decimal)(StringComparer.OrdinalIgnoreCase)
        For Each lineRow As DataRow In lines.Rows
            If Convert.ToString(lineRow("ReviewStatus")) = RowProblem Then
                result.ErrorMessage = "لا يمكن الترحيل. يوجد سطر يحتاج مراجعة: " & Convert.ToString(lineRow("EmployeeName"))
                Return result
            End If
            Dim netSalary As Decimal = Math.Round(ToDecimalSafe(lineRow("FinalNetSalary")), 3)
            If netSalary <= 0 Then
                result.ErrorMessage = "لا يمكن الترحيل. صافي مرتب صفر أو سالب للموظف: " & Convert.ToString(lineRow("EmployeeName"))
                Return result
            End If
            totalNet += netSalary
        Next

        ' This second pass groups account-posted amounts by account. Components with other post
        ' modes or directions, Info included, add nothing. The cost part of the key is always 0,
        ' so amounts meet per account alone; deductions of 20 and 30 to account 501 become one
        ' entry "501|0" = 50.
        For Each componentRow As DataRow In components.Rows
            Dim direction As String = Convert.ToString(componentRow("ComponentDirection"))
            Dim amount As Decimal = Math.Round(Math.Abs(ToDecimalSafe(componentRow("Amount"))), 3)
            Dim debitTreeId As Long = ToLong(componentRow("DebitTreeID"))
            Dim creditTreeId As Long = ToLong(componentRow("CreditTreeID"))
            If amount <> 0 Then
                Dim postMode As String = Convert.ToString(componentRow("PostMode")).Trim().ToLowerInvariant()
                If postMode = "account" OrElse postMode = "separateaccount" Then
                    Dim costTreeId As Long = 0
                    If String.Equals(direction, "Deduction", StringComparison.OrdinalIgnoreCase) AndAlso creditTreeId <> 0 Then
                        Dim deductionKey As String = creditTreeId & "|" & costTreeId
                        If Not deductionTotals.ContainsKey(deductionKey) Then deductionTotals.Add(deductionKey, 0)
                        deductionTotals(deductionKey) += amount
                    ElseIf String.Equals(direction, "Earning", StringComparison.OrdinalIgnoreCase) AndAlso debitTreeId <> 0 Then
                        Dim earningKey As String = debitTreeId & "|" & costTreeId
                        If Not earningTotals.ContainsKey(earningKey) Then earningTotals.Add(earningKey, 0)
                        earningTotals(earningKey) += amount
                    End If
                End If
            End If
        Next

        Dim deductionSum As Decimal = 0
        For Each item As KeyValuePair(Of String, Decimal) In deductionTotals
            deductionSum += item.Value
        Next
        Dim earningSum As Decimal = 0
        For Each item As KeyValuePair(Of String, Decimal) In earningTotals
            earningSum += item.Value
        Next

        Dim journalLines As New List(Of FendaTraedAssetJournalLine)
        Dim journalNote As String = "قيد مرتبات الفترة " & periodStart.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " إلى " & periodEnd.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        ' The expense debit balances the journal: debits are expense plus earnings, and credits
        ' are nets plus deductions. For example, nets 1000 and 800 (1800), a deduction of 50 and
        ' an earning of 30 give 1800 + 50 - 30 = 1820. Debits 1820 + 30 and credits 1800 + 50 both
        ' come to 1850.
        Dim expenseAmount As Decimal = Math.Round(totalNet + deductionSum - earningSum, 3)
        ' A negative expense means earnings posted to their own accounts exceed nets plus
        ' deductions. The 0.001 tolerance lets rounding noise through, and any value from -0.001
        ' to 0 adds no expense line.
        If expenseAmount < -0.001D Then
            result.ErrorMessage = "بنود الزيادات المرحلة على حسابات مستقلة أكبر من إجمالي المرتبات؛ راجع تعريف البنود."
            Return result
        End If
        If expenseAmount > 0 Then
            journalLines.Add(New FendaTraedAssetJournalLine With {.TreeID = expenseTreeId, .TreeCostID = 0, .Debit = expenseAmount, .Credit = 0, .Note = journalNote})
        End If
        ' Earnings are debited per account, with the key split back into account and cost IDs.
        For Each item As KeyValuePair(Of String, Decimal) In earningTotals
            Dim keyParts As String() = item.Key.Split("|"c)
            journalLines.Add(New FendaTraedAssetJournalLine With {.TreeID = CLng(keyParts(0)), .TreeCostID = CLng(keyParts(1)), .Debit = Math.Round(item.Value, 3), .Credit = 0, .Note = "زيادات مرتبات " & periodStart.ToString("MM/yyyy", CultureInfo.InvariantCulture)})
        Next
        ' Each employee's net is credited to that line's own TreeID and TreeCostID, giving one
        ' journal line per payroll line.
        For Each lineRow As DataRow In lines.Rows
            Dim netSalary As Decimal = Math.Round(ToDecimalSafe(lineRow("FinalNetSalary")), 3)
            journalLines.Add(New FendaTraedAssetJournalLine With {.TreeID = ToLong(lineRow("TreeID")), .TreeCostID = ToLong(lineRow("TreeCostID")), .Debit = 0, .Credit = netSalary, .Note = "صافي مرتب " & Convert.ToString(lineRow("EmployeeName"))})
        Next
        ' Deductions are credited per account, again splitting the key into account and cost IDs.
        For Each item As KeyValuePair(Of String, Decimal) In deductionTotals
            Dim keyParts As String() = item.Key.Split("|"c)
            journalLines.Add(New FendaTraedAssetJournalLine With {.TreeID = CLng(keyParts(0)), .TreeCostID = CLng(keyParts(1)), .Debit = 0, .Credit = Math.Round(item.Value, 3), .Note = "استقطاعات مرتبات " & periodStart.ToString("MM/yyyy", CultureInfo.InvariantCulture)})
        Next

        ' The journal is dated at periodEnd. On failure the run has not been touched, so it stays
        ' Reviewed and can be posted again.
        Dim postResult As FendaTraedAssetPostResult = FendaTraedAssetPostingService.PostJournal(journalLines, periodEnd, journalNote, 0, qaidSheetId, False)
        If Not postResult.Success Then
            result.ErrorMessage = postResult.ErrorMessage
            Return result
        End If

        ' Posted status, the journal references and DocumentWait=0 are set in one update. From
        ' then on SaveDraftCore refuses the run, and the QaidID check above blocks a second
        ' journal.
        Dim postTime As String = Date.Now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)
        Dim runSql As String =
            "UPDATE TblPayrollRun SET " &
            "RunStatus=N'Posted', " &
            "QaidID=" & postResult.QaidID & ", " &
            "QaidDocumentType=" & postResult.DocumentType & ", " &
            "QaidDocumentID=" & postResult.DocumentID & ", " &
            "DocumentWait=0, " &
            "PostedUser=" & ToLong(User) & ", " &
            "PostedDate=" & SqlDate(Date.Today) & ", " &
            "PostedTime='" & postTime & "' " &
            "WHERE PayrollRunID=" & payrollRunId
        Dim runError As String = OBJ.SqlCommand(runSql, False)
        If runError.Trim() <> "" Then
            result.ErrorMessage = runError
            Return result
        End If
        ' The returned error texts of this statement and of the line update below are not checked,
        ' so Success depends only on the journal and the run header update.
        OBJ.SqlCommand(VelratoDocumentClassificationFamilies.RaiseJournalSql("TblPayrollRun", "PayrollRunID", payrollRunId), False)
        Dim lineSql As String =
            "UPDATE TblPayrollLine SET " &
            "QaidID=" & postResult.QaidID & ", " &
            "QaidDocumentType=" & postResult.DocumentType & ", " &
            "QaidDocumentID=" & postResult.DocumentID & " " &
            "WHERE PayrollRunID=" & payrollRunId
        OBJ.SqlCommand(lineSql, False)

        result.Success = True
        ' The journal's ID, document type and document ID are handed back so the caller can refer
        ' to the new journal.
        result.QaidID = postResult.QaidID
        result.QaidDocumentType = postResult.DocumentType
        result.QaidDocumentID = postResult.DocumentID
        Return result
    End Function

End Module
