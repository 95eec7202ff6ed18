' Lets the payroll run form edit a draft's per-employee components and keeps each line's manual
' increase and deduction in step with them. Quick add and delete change the shared
' _currentComponents table, then RecalculateLineFromComponents rewrites the line totals, and only
' then are the lines grid, component list, summary and buttons refreshed. Components are tied to
' lines through TreeID, so every lookup and total here filters on it. Before saving,
' ComponentsWithManualAdjustments works on a copy and adds balancing manual rows wherever a line's
' totals differ from its components. Permission checks read flags from UserDr, and opening a
' linked entry passes its ids to FrmQaidMaly.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraTreeList
Imports ZaldaTor.Core
Imports System.Data.OleDb

Partial Public Class FrmPayrollRun
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' A User value of zero passes. A missing user row or table denies. A user table without the
    ''' ChDeleteHaraka column allows. Otherwise the flag must be non-zero.
    ''' </summary>
    Private Function CanDeletePayrollRun() As Boolean
        If OBJ.ToDec(User) = 0 Then Return True
        If UserDr Is Nothing OrElse UserDr.Table Is Nothing Then Return False
        If Not UserDr.Table.Columns.Contains("ChDeleteHaraka") Then Return True
        Return OBJ.ToDec(UserDr("ChDeleteHaraka")) <> 0
    End Function

    ''' <summary>
    ''' Checks run in a fixed order: linked entry id, then permission, then document type. The first
    ''' one that fails shows its message and stops. The entry form opens modally with
    ''' FormType_Number fixed at 11.
    ''' </summary>
    Private Sub OpenFocusedQaid()
        Dim ctx = FocusedQaidContext()
        If ctx.QaidID = 0 Then
            XtraMessageBox.Show("لا يوجد قيد مرتبط بالسطر المحدد.", "كشف المرتبات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        If Not CanOpenQaid() Then
            XtraMessageBox.Show("ليس لديك صلاحية فتح القيود المالية.", "كشف المرتبات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        If ctx.DocumentType = 0 Then
            XtraMessageBox.Show("لم يتم تحديد دفتر القيد المرتبط. راجع سجل القيد في TblQaidNo.", "كشف المرتبات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim Fr As New FrmQaidMaly()
        Fr.DocumentType_Sheet = ctx.DocumentType
        Fr.FormType_Number = 11
        Fr.SelectedQaidID = ctx.QaidID
        Fr.MinimizeBox = False
        Fr.ShowDialog()
    End Sub

    ''' <summary>
    ''' Follows the same rule as CanDeletePayrollRun, but reads the BarQaidMaly column.
    ''' </summary>
    Private Function CanOpenQaid() As Boolean
        If OBJ.ToDec(User) = 0 Then Return True
        If UserDr Is Nothing OrElse UserDr.Table Is Nothing Then Return False
        If Not UserDr.Table.Columns.Contains("BarQaidMaly") Then Return True
        Return OBJ.ToDec(UserDr("BarQaidMaly")) <> 0
    End Function

    ''' <summary>
    ''' Returns 0 when no sheets exist and the single SheetID when exactly one exists; otherwise the
    ''' user picks. A return of -1 means the picker closed with nothing chosen, so callers can tell
    ''' a cancel apart from having no sheets.
    ''' </summary>
    Private Function PickQaidSheetIDForManualPost() As Long
        Dim BookTbl As DataTable = FendaTraedAssetPostingService.QaidSheetsTable()
        If BookTbl Is Nothing OrElse BookTbl.Rows.Count = 0 Then Return 0
        If BookTbl.Rows.Count = 1 Then Return SilaPayrollService.ToLong(BookTbl.Rows(0)("SheetID"))
        Dim Fr As New FrmSearch
        ' Lists only non-deleted sheets of DocumentType 11 that have a non-empty TblNoName. The
        ' branch condition is appended, and when the branch order key is not "0" it sorts ahead of
        ' SheetID.
        Fr.Query = "SELECT SheetID AS i, SheetID AS no, SheetName AS name, TblNoName AS Col5 " &
                   "FROM TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=11 AND ISNULL(TblNoName,'')<>'' " &
                   VelratoBranchScope.BookCondition("BranchID") &
                   "ORDER BY " & If(VelratoBranchScope.BookOrderKey("BranchID") <> "0", VelratoBranchScope.BookOrderKey("BranchID") & ", ", "") & "SheetID"
        Fr.ShowDialog()
        If Fr.ReturnedNo = 0 Then Return -1
        Return Fr.ReturnedNo
    End Function

    ''' <summary>
    ''' direction only preselects the dialog; the stored row takes its direction from
    ''' frm.ComponentDirection after the dialog closes.
    ''' </summary>
    Private Sub AddQuickComponent(direction As String)
        If Not CanEditComponentsInCurrentView() Then
            XtraMessageBox.Show("يمكن تعديل البنود في المسودة فقط.", "كشف المرتبات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim lineRow As DataRow = FocusedLineDataRow()
        If lineRow Is Nothing Then
            XtraMessageBox.Show("الرجاء اختيار موظف من سطور الكشف أولاً.", "كشف المرتبات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' Created on demand so that the first quick component works even when no components were
        ' loaded for the run.
        If _currentComponents Is Nothing Then _currentComponents = SilaPayrollService.CreatePayrollComponentsTable()

        Using frm As New FrmPayrollQuickComponent()
            Dim baseSalary As Decimal = If(lineRow.Table.Columns.Contains("BaseSalary"), SilaPayrollService.ToDecimalSafe(lineRow("BaseSalary")), 0D)
            ' When the line has no FinalNetSalary column, the dialog is shown the base salary as
            ' the final net.
            Dim finalNetSalary As Decimal = If(lineRow.Table.Columns.Contains("FinalNetSalary"), SilaPayrollService.ToDecimalSafe(lineRow("FinalNetSalary")), baseSalary)
            frm.Prepare(Convert.ToString(lineRow("EmployeeName")), direction, baseSalary, SourceSalaryForUiLine(lineRow), finalNetSalary)
            If frm.ShowDialog(Me) <> DialogResult.OK Then Exit Sub

            Dim dr As DataRow = _currentComponents.NewRow()
            ' An id of 0 marks a row that has not been saved yet; FindFocusedComponentRow then
            ' locates it by SourceRef instead.
            dr("PayrollComponentID") = 0L
            dr("PayrollRunID") = _currentRunId
            dr("PayrollLineID") = SilaPayrollService.ToLong(lineRow("PayrollLineID"))
            dr("TreeID") = SilaPayrollService.ToLong(lineRow("TreeID"))
            dr("PayrollComponentTypeID") = frm.PayrollComponentTypeID
            dr("ComponentCode") = frm.ComponentCode
            dr("ComponentName") = frm.ComponentTitle
            dr("ComponentSource") = "Manual"
            dr("ComponentType") = frm.ComponentTypeText
            dr("ComponentDirection") = frm.ComponentDirection
            dr("Quantity") = 0D
            dr("Amount") = Math.Round(frm.ComponentAmount, 3)
            ' Only the Account post mode uses the chosen account: on the debit side for earnings
            ' and on the credit side for deductions. Every other case leaves both sides at 0.
            dr("DebitTreeID") = If(frm.ComponentPostMode = "Account" AndAlso frm.ComponentDirection = "Earning", frm.SelectedTreeID, 0L)
            dr("CreditTreeID") = If(frm.ComponentPostMode = "Account" AndAlso frm.ComponentDirection = "Deduction", frm.SelectedTreeID, 0L)
            dr("RequiresAccount") = frm.RequiresAccount
            dr("AffectsNet") = frm.AffectsNet
            dr("PostMode") = frm.ComponentPostMode
            ' A unique SourceRef lets the row be found again from the grid before it has a
            ' database id.
            dr("SourceRef") = "Quick:" & Guid.NewGuid().ToString("N")
            dr("ComponentNote") = frm.ComponentNoteText
            dr("Del") = 0
            _currentComponents.Rows.Add(dr)
        End Using

        ' Line totals must be recalculated before the grid refresh, otherwise the grid and summary
        ' would show the old ManualIncrease and ManualDeduction.
        RecalculateLineFromComponents(lineRow)
        _hasUnsavedDraftChanges = True
        GridViewLines.RefreshData()
        BindFocusedComponents()
        UpdateSummary()
        ApplyButtonState()
    End Sub

    ''' <summary>
    ''' Only rows whose ComponentSource is Manual can be removed here; components from other sources
    ''' are left untouched.
    ''' </summary>
    Private Sub DeleteFocusedComponent()
        If Not CanEditComponentsInCurrentView() Then
            XtraMessageBox.Show("يمكن حذف البنود من المسودة فقط.", "كشف المرتبات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        If _currentComponents Is Nothing OrElse _currentComponents.Rows.Count = 0 Then Exit Sub
        Dim source As String = Convert.ToString(FocusedValue(GridViewComponents, "ComponentSource"))
        If Not String.Equals(source, "Manual", StringComparison.OrdinalIgnoreCase) Then
            XtraMessageBox.Show("يمكن حذف البنود اليدوية فقط من هنا.", "كشف المرتبات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        If XtraMessageBox.Show("هل تريد حذف البند المحدد؟", "حذف بند", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub

        Dim target As DataRow = FindFocusedComponentRow()
        If target Is Nothing Then Exit Sub
        ' TreeID is read before the row leaves the table, so the owning line can still be found
        ' and recalculated afterwards.
        Dim treeId As Long = SilaPayrollService.ToLong(target("TreeID"))
        _currentComponents.Rows.Remove(target)

        Dim lineRow As DataRow = LineRowByTreeId(treeId)
        If lineRow IsNot Nothing Then RecalculateLineFromComponents(lineRow)
        _hasUnsavedDraftChanges = True
        GridViewLines.RefreshData()
        BindFocusedComponents()
        UpdateSummary()
        ApplyButtonState()
    End Sub

    ''' <summary>
    ''' Returns true only when lines are loaded and either the current view is the draft view or the
    ''' selected run's RunStatus equals ViewDraft, compared without case.
    ''' </summary>
    Private Function CanEditComponentsInCurrentView() As Boolean
        If _currentLines Is Nothing OrElse _currentLines.Rows.Count = 0 Then Return False
        If CurrentView = ViewDraft Then Return True

        Dim runId As Long = SelectedPayrollRunID()
        If runId = 0 Then Return False
        Dim runRow As DataRow = SilaPayrollService.PayrollRunRow(runId)
        If runRow Is Nothing Then Return False
        Return String.Equals(Convert.ToString(runRow("RunStatus")), ViewDraft, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Returns Nothing when nothing is focused or the focused row is not backed by a DataRowView.
    ''' </summary>
    Private Function FocusedLineDataRow() As DataRow
        Dim drv As DataRowView = TryCast(GridViewLines.GetFocusedRow(), DataRowView)
        If drv IsNot Nothing Then Return drv.Row
        Return Nothing
    End Function

    ''' <summary>
    ''' Linear scan that returns the first line with a matching TreeID, or Nothing.
    ''' </summary>
    Private Function LineRowByTreeId(treeId As Long) As DataRow
        If _currentLines Is Nothing Then Return Nothing
        For Each row As DataRow In _currentLines.Rows
            If SilaPayrollService.ToLong(row("TreeID")) = treeId Then Return row
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps the focused grid row back to its table row in two passes. The first pass matches by
    ''' non-zero id or non-blank SourceRef. The second pass is a fallback for manual rows that have
    ''' neither.
    ''' </summary>
    Private Function FindFocusedComponentRow() As DataRow
        If _currentComponents Is Nothing Then Return Nothing

        Dim componentId As Long = SilaPayrollService.ToLong(FocusedValue(GridViewComponents, "PayrollComponentID"))
        Dim sourceRef As String = Convert.ToString(FocusedValue(GridViewComponents, "SourceRef"))
        Dim treeId As Long = SilaPayrollService.ToLong(FocusedValue(GridViewComponents, "TreeID"))
        Dim name As String = Convert.ToString(FocusedValue(GridViewComponents, "ComponentName"))
        Dim direction As String = Convert.ToString(FocusedValue(GridViewComponents, "ComponentDirection"))
        ' Rounded to 3 decimals because stored amounts are rounded the same way when they are
        ' added.
        Dim amount As Decimal = Math.Round(SilaPayrollService.ToDecimalSafe(FocusedValue(GridViewComponents, "Amount")), 3)

        For Each row As DataRow In _currentComponents.Rows
            If componentId <> 0 AndAlso SilaPayrollService.ToLong(row("PayrollComponentID")) = componentId Then Return row
            If sourceRef.Trim <> "" AndAlso String.Equals(Convert.ToString(row("SourceRef")), sourceRef, StringComparison.OrdinalIgnoreCase) Then Return row
        Next

        ' Matches TreeID, Manual source, name and direction, with an amount within 0.001. This
        ' finds rows from AddManualComponent, whose SourceRef is empty. When identical duplicates
        ' exist, the first one wins.
        For Each row As DataRow In _currentComponents.Rows
            If SilaPayrollService.ToLong(row("TreeID")) <> treeId Then Continue For
            If Not String.Equals(Convert.ToString(row("ComponentSource")), "Manual", StringComparison.OrdinalIgnoreCase) Then Continue For
            If Not String.Equals(Convert.ToString(row("ComponentName")), name, StringComparison.OrdinalIgnoreCase) Then Continue For
            If Not String.Equals(Convert.ToString(row("ComponentDirection")), direction, StringComparison.OrdinalIgnoreCase) Then Continue For
            If Math.Abs(Math.Round(SilaPayrollService.ToDecimalSafe(row("Amount")), 3) - amount) < 0.001D Then Return row
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Overwrites ManualIncrease and ManualDeduction with the component totals, then hands the line
    ''' to SilaPayrollService.RecalculateLine to derive the remaining figures.
    ''' </summary>
    Private Sub RecalculateLineFromComponents(line As DataRow)
        If line Is Nothing Then Exit Sub
        Dim treeId As Long = SilaPayrollService.ToLong(line("TreeID"))
        line("ManualIncrease") = ComponentNetTotal(treeId, "Earning")
        line("ManualDeduction") = ComponentNetTotal(treeId, "Deduction")
        SilaPayrollService.RecalculateLine(line)
    End Sub

    ''' <summary>
    ''' Example: source net 1000 plus earnings 200 minus deductions 50 gives 1150. A desired net of
    ''' 1100 gives a diff of -50, so a 50 Deduction adjustment row is added. Differences under 0.001
    ''' add no row.
    ''' </summary>
    Private Sub ApplyFinalNetAdjustment(line As DataRow, desiredFinalNet As Decimal)
        If line Is Nothing Then Exit Sub
        If _currentComponents Is Nothing Then _currentComponents = SilaPayrollService.CreatePayrollComponentsTable()
        Dim treeId As Long = SilaPayrollService.ToLong(line("TreeID"))
        If treeId = 0 Then Exit Sub

        ' Old adjustment rows are removed first, so editing the net again replaces the adjustment
        ' instead of stacking a new one on top.
        RemoveAutoAdjustmentComponents(treeId)

        Dim componentNet As Decimal = SourceNetForUiLine(line) + ComponentNetTotal(treeId, "Earning") - ComponentNetTotal(treeId, "Deduction")
        Dim diff As Decimal = Math.Round(desiredFinalNet - componentNet, 3)
        If Math.Abs(diff) >= 0.001D Then
            Dim direction As String = If(diff > 0D, "Earning", "Deduction")
            AddManualComponent(_currentComponents, treeId, "SILA_NET_ADJUSTMENT", "تسوية صافي", direction, Math.Abs(diff))
        End If

        ' The flag stays set only while the recalculation and refresh run, and Finally clears it
        ' even if either one throws.
        _adjustingFinalNet = True
        Try
            RecalculateLineFromComponents(line)
            GridViewLines.RefreshData()
        Finally
            _adjustingFinalNet = False
        End Try
    End Sub

    Private Sub RemoveAutoAdjustmentComponents(treeId As Long)
        If _currentComponents Is Nothing Then Exit Sub
        ' The loop runs backwards so that RemoveAt does not shift rows that have not been visited
        ' yet.
        For index As Integer = _currentComponents.Rows.Count - 1 To 0 Step -1
            Dim row As DataRow = _currentComponents.Rows(index)
            If SilaPayrollService.ToLong(row("TreeID")) = treeId AndAlso String.Equals(Convert.ToString(row("ComponentCode")), "SILA_NET_ADJUSTMENT", StringComparison.OrdinalIgnoreCase) Then
                _currentComponents.Rows.RemoveAt(index)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A mode of biotimemissing yields 0, and any mode ending in diff yields the base salary.
    ''' Otherwise the result is the first non-zero value among BioTime net, attendance net and base
    ''' salary. Missing columns count as 0.
    ''' </summary>
    Private Function SourceNetForUiLine(line As DataRow) As Decimal
        If line Is Nothing Then Return 0D
        Dim mode As String = If(line.Table.Columns.Contains("SalaryCalcMode"), Convert.ToString(line("SalaryCalcMode")).Trim.ToLowerInvariant(), "")
        If mode = "biotimemissing" Then Return 0D
        If mode.EndsWith("diff", StringComparison.OrdinalIgnoreCase) Then
            Return If(line.Table.Columns.Contains("BaseSalary"), SilaPayrollService.ToDecimalSafe(line("BaseSalary")), 0D)
        End If
        Dim bioTimeNet As Decimal = If(line.Table.Columns.Contains("BioTimeNetSalary"), SilaPayrollService.ToDecimalSafe(line("BioTimeNetSalary")), 0D)
        If bioTimeNet <> 0D Then Return bioTimeNet
        Dim attendanceNet As Decimal = If(line.Table.Columns.Contains("AttendanceNetSalary"), SilaPayrollService.ToDecimalSafe(line("AttendanceNetSalary")), 0D)
        If attendanceNet <> 0D Then Return attendanceNet
        Return If(line.Table.Columns.Contains("BaseSalary"), SilaPayrollService.ToDecimalSafe(line("BaseSalary")), 0D)
    End Function

    ''' <summary>
    ''' Uses the same fallback chain as SourceNetForUiLine but ignores SalaryCalcMode.
    ''' </summary>
    Private Function SourceSalaryForUiLine(line As DataRow) As Decimal
        If line Is Nothing Then Return 0D
        Dim bioTimeNet As Decimal = If(line.Table.Columns.Contains("BioTimeNetSalary"), SilaPayrollService.ToDecimalSafe(line("BioTimeNetSalary")), 0D)
        If bioTimeNet <> 0D Then Return bioTimeNet
        Dim attendanceNet As Decimal = If(line.Table.Columns.Contains("AttendanceNetSalary"), SilaPayrollService.ToDecimalSafe(line("AttendanceNetSalary")), 0D)
        If attendanceNet <> 0D Then Return attendanceNet
        Return If(line.Table.Columns.Contains("BaseSalary"), SilaPayrollService.ToDecimalSafe(line("BaseSalary")), 0D)
    End Function

    ''' <summary>
    ''' Sums absolute amounts, so a stored sign has no effect. BioTime rows and rows with AffectsNet
    ''' of 0 are skipped. Example: Earning rows of 100 and -20 for one TreeID total 120.
    ''' </summary>
    Private Function ComponentNetTotal(treeId As Long, direction As String) As Decimal
        If _currentComponents Is Nothing Then Return 0D
        Dim Total As Decimal = 0D
        For Each row As DataRow In _currentComponents.Rows
            If SilaPayrollService.ToLong(row("TreeID")) <> treeId Then Continue For
            If String.Equals(Convert.ToString(row("ComponentSource")), "BioTime", StringComparison.OrdinalIgnoreCase) Then Continue For
            ' The AffectsNet filter applies only when the column exists; without the column, every
            ' non-BioTime row counts.
            If _currentComponents.Columns.Contains("AffectsNet") AndAlso SilaPayrollService.ToLong(row("AffectsNet")) = 0 Then Continue For
            If String.Equals(Convert.ToString(row("ComponentDirection")), direction, StringComparison.OrdinalIgnoreCase) Then
                Total += Math.Abs(SilaPayrollService.ToDecimalSafe(row("Amount")))
            End If
        Next
        Return Math.Round(Total, 3)
    End Function

    ''' <summary>
    ''' Works on a copy, so _currentComponents and the grid bound to it stay unchanged while saving.
    ''' </summary>
    Private Function ComponentsWithManualAdjustments() As DataTable
        Dim output As DataTable = If(_currentComponents Is Nothing, SilaPayrollService.CreatePayrollComponentsTable(), _currentComponents.Copy())
        If _currentLines Is Nothing Then Return output

        For Each line As DataRow In _currentLines.Rows
            Dim treeId As Long = SilaPayrollService.ToLong(line("TreeID"))
            Dim uiIncrease As Decimal = SilaPayrollService.ToDecimalSafe(line("ManualIncrease"))
            Dim uiDeduction As Decimal = SilaPayrollService.ToDecimalSafe(line("ManualDeduction"))

            Dim componentIncrease As Decimal = ExistingNonBioTimeComponentTotal(output, treeId, "Earning")
            Dim componentDeduction As Decimal = ExistingNonBioTimeComponentTotal(output, treeId, "Deduction")
            ' A negative difference is added in the opposite direction. Example: a line showing an
            ' increase of 300 with 250 in components adds a 50 earning row.
            Dim increaseDiff As Decimal = Math.Round(uiIncrease - componentIncrease, 3)
            ' A positive deduction gap adds a Deduction row, and a negative one adds an Earning
            ' row for its absolute value. Example: a deduction of 40 shown against 70 in
            ' components adds a 30 Earning row.
            Dim deductionDiff As Decimal = Math.Round(uiDeduction - componentDeduction, 3)

            If Math.Abs(increaseDiff) >= 0.001D Then
                AddManualComponent(output, treeId, "SILA_MANUAL_EARNING", "زيادة يدوية من سيلا", If(increaseDiff > 0D, "Earning", "Deduction"), Math.Abs(increaseDiff))
            End If
            If Math.Abs(deductionDiff) >= 0.001D Then
                AddManualComponent(output, treeId, "SILA_MANUAL_DEDUCTION", "خصم يدوي من سيلا", If(deductionDiff > 0D, "Deduction", "Earning"), Math.Abs(deductionDiff))
            End If
        Next
        Return output
    End Function

    ''' <summary>
    ''' Totals the same way as ComponentNetTotal, but on any given table. It returns 0 when a
    ''' required column is missing, and it applies the source and AffectsNet filters only when their
    ''' columns exist.
    ''' </summary>
    Private Function ExistingNonBioTimeComponentTotal(table As DataTable, treeId As Long, direction As String) As Decimal
        If table Is Nothing OrElse Not table.Columns.Contains("TreeID") OrElse Not table.Columns.Contains("ComponentDirection") OrElse Not table.Columns.Contains("Amount") Then Return 0D
        Dim Total As Decimal = 0D
        For Each row As DataRow In table.Rows
            If SilaPayrollService.ToLong(row("TreeID")) <> treeId Then Continue For
            If table.Columns.Contains("ComponentSource") AndAlso String.Equals(Convert.ToString(row("ComponentSource")), "BioTime", StringComparison.OrdinalIgnoreCase) Then Continue For
            If Not String.Equals(Convert.ToString(row("ComponentDirection")), direction, StringComparison.OrdinalIgnoreCase) Then Continue For
            If table.Columns.Contains("AffectsNet") AndAlso SilaPayrollService.ToLong(row("AffectsNet")) = 0 Then Continue For
            Total += Math.Abs(SilaPayrollService.ToDecimalSafe(row("Amount")))
        Next
        Return Math.Round(Total, 3)
    End Function

    ''' <summary>
    ''' Rows built here have zero ids and an empty SourceRef, so only the second pass of
    ''' FindFocusedComponentRow can find them. They always affect the net, post as EmployeeNet and
    ''' need no account.
    ''' </summary>
    Private Sub AddManualComponent(table As DataTable, treeId As Long, code As String, name As String, direction As String, amount As Decimal)
        Dim dr As DataRow = table.NewRow()
        dr("PayrollComponentID") = 0L
        dr("PayrollRunID") = 0L
        dr("PayrollLineID") = 0L
        dr("TreeID") = treeId
        dr("PayrollComponentTypeID") = 0L
        dr("ComponentCode") = code
        dr("ComponentName") = name
        dr("ComponentSource") = "Manual"
        ' Any direction other than Earning is recorded with the Deduction type.
        dr("ComponentType") = If(direction = "Earning", "Earning", "Deduction")
        dr("ComponentDirection") = direction
        dr("Quantity") = 0D
        dr("Amount") = amount
        dr("DebitTreeID") = 0L
        dr("CreditTreeID") = 0L
        dr("RequiresAccount") = 0
        dr("AffectsNet") = 1
        dr("PostMode") = "EmployeeNet"
        dr("SourceRef") = ""
        dr("ComponentNote") = "تعديل يدوي من شاشة كشف المرتبات"
        dr("Del") = 0
        table.Rows.Add(dr)
    End Sub

    ''' <summary>
    ''' Returns true as soon as any line has a non-zero BioTime or attendance net in a column that
    ''' exists.
    ''' </summary>
    Private Function HasBioTimeRows(lines As DataTable) As Boolean
        If lines Is Nothing Then Return False
        For Each row As DataRow In lines.Rows
            If lines.Columns.Contains("BioTimeNetSalary") AndAlso SilaPayrollService.ToDecimalSafe(row("BioTimeNetSalary")) <> 0D Then Return True
            If lines.Columns.Contains("AttendanceNetSalary") AndAlso SilaPayrollService.ToDecimalSafe(row("AttendanceNetSalary")) <> 0D Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Returns Nothing when there is no view, no focused data row (negative handle) or no column
    ''' for the field, instead of throwing.
    ''' </summary>
    Private Function FocusedValue(view As GridView, fieldName As String) As Object
        If view Is Nothing OrElse view.FocusedRowHandle < 0 Then Return Nothing
        If view.Columns.ColumnByFieldName(fieldName) Is Nothing Then Return Nothing
        Return view.GetFocusedRowCellValue(fieldName)
    End Function

    ''' <summary>
    ''' Applies the same guards as FocusedValue, but for an explicit row handle.
    ''' </summary>
    Private Function GridRowValue(view As GridView, rowHandle As Integer, fieldName As String) As Object
        If view Is Nothing OrElse rowHandle < 0 Then Return Nothing
        If view.Columns.ColumnByFieldName(fieldName) Is Nothing Then Return Nothing
        Return view.GetRowCellValue(rowHandle, fieldName)
    End Function

End Class
