' Sets up and drives the payroll form's two DevExpress grids: the lines grid and the components
' grid under it. Focusing a line filters the shared _currentComponents table down to that line's
' components, binds a copy and reapplies the column captions, formats, order and widths. Draft
' edits to the net or manual amounts recalculate the line, mark the draft as changed and rebind
' the components. The form fields _currentRunId, _currentLines, _currentComponents,
' _currentSourceMode, _currentImportSummary and _hasUnsavedDraftChanges drive the summary label,
' row colours, button states and deletion. Qaid context comes from the focused line first, then
' the run row, then TblQaidNo.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmPayrollRun
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Makes the components grid read-only. Every column is locked against editing and focus and
    ''' captioned through PayrollColumnCaption, and numeric fields get a numeric format string
    ''' chosen per field. A column stays visible only when it is not technical and its field name is
    ''' in ComponentVisibleFieldNames. Hidden columns are also removed from the customization form,
    ''' so users cannot bring them back.
    ''' </summary>
    Private Sub ConfigureComponentColumns()
        GridViewComponents.OptionsBehavior.Editable = False
        GridViewComponents.OptionsView.ColumnAutoWidth = True
        GridViewComponents.OptionsView.ColumnHeaderAutoHeight = DefaultBoolean.False
        Dim visibleFields As HashSet(Of String) = ComponentVisibleFieldNames()
        For Each column As GridColumn In GridViewComponents.Columns
            column.OptionsColumn.AllowEdit = False
            column.OptionsColumn.ReadOnly = True
            column.OptionsColumn.AllowFocus = False
            column.Caption = PayrollColumnCaption(column.FieldName)
            ApplyColumnCenterNoWrap(column)
            If IsPayrollNumericColumn(column.FieldName) Then
                column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
                column.DisplayFormat.FormatType = FormatType.Numeric
                column.DisplayFormat.FormatString = NumericFormatString(column.FieldName)
            End If
            ' A column with no field name is checked as the empty string, which is not in the set,
            ' so it is hidden.
            If IsTechnicalColumn(column.FieldName) OrElse Not visibleFields.Contains(If(column.FieldName, String.Empty)) Then
                column.Visible = False
                column.OptionsColumn.ShowInCustomizationForm = False
            Else
                column.Visible = True
                column.OptionsColumn.ShowInCustomizationForm = True
            End If
        Next
        If GridViewComponents.Columns.ColumnByFieldName("ComponentNote") IsNot Nothing Then
            GridViewComponents.Columns("ComponentNote").Width = 180
        End If
        ' The order is applied after the visibility loop, and SetComponentColumnVisibleIndex sets
        ' Visible again. So any listed field that exists in the grid ends up visible in the fixed
        ' sequence, even one that IsTechnicalColumn flagged.
        ConfigureComponentColumnOrder()
        ApplyGridScreenFit(GridViewComponents, False)
    End Sub

    ''' <summary>
    ''' The set ignores case, so a field named "amount" matches "Amount". A field that is here but
    ''' not in ConfigureComponentColumnOrder stays visible but is left out of the fixed order. A
    ''' field that is only in the order list is hidden by the loop and then shown again by the order
    ''' step.
    ''' </summary>
    Private Function ComponentVisibleFieldNames() As HashSet(Of String)
        Return New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "ComponentName",
            "ComponentSource",
            "ComponentType",
            "ComponentDirection",
            "PostMode",
            "Quantity",
            "Amount",
            "ComponentNote"
        }
    End Function

    Private Sub ConfigureComponentColumnOrder()
        ' These widths are only lower bounds. The larger of the given width and the column's
        ' minimum wins, so ComponentName gets 170 unless PayrollTextColumnMinWidth is larger.
        SetComponentColumnVisibleIndex("ComponentName", 0, 170)
        SetComponentColumnVisibleIndex("ComponentSource", 1, 75)
        SetComponentColumnVisibleIndex("ComponentType", 2, PayrollNumericColumnMinWidth)
        SetComponentColumnVisibleIndex("ComponentDirection", 3, PayrollNumericColumnMinWidth)
        SetComponentColumnVisibleIndex("PostMode", 4, PayrollTextColumnMinWidth)
        SetComponentColumnVisibleIndex("Quantity", 5, PayrollNumericColumnMinWidth)
        SetComponentColumnVisibleIndex("Amount", 6, 85)
        SetComponentColumnVisibleIndex("ComponentNote", 7, 180)
    End Sub

    ''' <summary>
    ''' A missing field is skipped without error, so the same order works on tables that lack some
    ''' columns.
    ''' </summary>
    Private Sub SetComponentColumnVisibleIndex(fieldName As String, visibleIndex As Integer, width As Integer)
        Dim column As GridColumn = GridViewComponents.Columns.ColumnByFieldName(fieldName)
        If column Is Nothing Then Exit Sub
        column.Visible = True
        column.VisibleIndex = visibleIndex
        column.Width = Math.Max(width, PayrollColumnMinWidth(column))
    End Sub

    ''' <summary>
    ''' Only visible columns are centred and widened; hidden ones keep their width. Widths below the
    ''' column's minimum are raised and never lowered. For example, a numeric column 40 wide is
    ''' raised to PayrollNumericColumnMinWidth when that constant is larger.
    ''' </summary>
    Private Sub ApplyGridScreenFit(view As GridView, useBestFit As Boolean)
        If view Is Nothing Then Exit Sub
        view.OptionsView.ColumnAutoWidth = True
        view.OptionsView.ColumnHeaderAutoHeight = DefaultBoolean.False
        view.HorzScrollVisibility = ScrollVisibility.Auto
        ' Best-fit sizing measures no more than the first 100 rows.
        view.OptionsView.BestFitMaxRowCount = 100
        ApplyViewMiddleCenter(view)
        For Each column As GridColumn In view.Columns
            If column.Visible Then
                ApplyColumnCenterNoWrap(column)
                Dim minimumWidth As Integer = PayrollColumnMinWidth(column)
                If column.Width < minimumWidth Then column.Width = minimumWidth
            End If
        Next
    End Sub

    ''' <summary>
    ''' Gives every view-level appearance, from the header panel to the filter panel, the same
    ''' centred, wrapping text layout, so rows, selection states and footers match the per-column
    ''' settings.
    ''' </summary>
    Private Sub ApplyViewMiddleCenter(view As GridView)
        If view Is Nothing Then Exit Sub
        ApplyAppearanceMiddleCenter(view.Appearance.HeaderPanel)
        ApplyAppearanceMiddleCenter(view.Appearance.Row)
        ApplyAppearanceMiddleCenter(view.Appearance.FocusedRow)
        ApplyAppearanceMiddleCenter(view.Appearance.SelectedRow)
        ApplyAppearanceMiddleCenter(view.Appearance.HideSelectionRow)
        ApplyAppearanceMiddleCenter(view.Appearance.FooterPanel)
        ApplyAppearanceMiddleCenter(view.Appearance.GroupFooter)
        ApplyAppearanceMiddleCenter(view.Appearance.GroupRow)
        ApplyAppearanceMiddleCenter(view.Appearance.GroupPanel)
        ApplyAppearanceMiddleCenter(view.Appearance.FilterPanel)
    End Sub

    ''' <summary>
    ''' UseTextOptions must be True, or the appearance ignores the alignment and wrap values set
    ''' below.
    ''' </summary>
    Private Sub ApplyAppearanceMiddleCenter(appearance As AppearanceObject)
        If appearance Is Nothing Then Exit Sub
        appearance.Options.UseTextOptions = True
        appearance.TextOptions.HAlignment = HorzAlignment.Center
        appearance.TextOptions.VAlignment = VertAlignment.Center
        appearance.TextOptions.WordWrap = WordWrap.Wrap
    End Sub

    ''' <summary>
    ''' Cell and header text are centred both ways and set to wrap. MinWidth is pinned so that
    ''' resizing cannot shrink the column below its payroll minimum.
    ''' </summary>
    Private Sub ApplyColumnCenterNoWrap(column As GridColumn)
        If column Is Nothing Then Exit Sub
        column.AppearanceCell.Options.UseTextOptions = True
        column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
        column.AppearanceCell.TextOptions.VAlignment = VertAlignment.Center
        column.AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap

        column.AppearanceHeader.Options.UseTextOptions = True
        column.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
        column.AppearanceHeader.TextOptions.VAlignment = VertAlignment.Center
        column.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap

        column.MinWidth = PayrollColumnMinWidth(column)
    End Sub

    ''' <summary>
    ''' Numeric field names get PayrollNumericColumnMinWidth. Everything else gets
    ''' PayrollTextColumnMinWidth, including a Nothing column.
    ''' </summary>
    Private Function PayrollColumnMinWidth(column As GridColumn) As Integer
        If column Is Nothing Then Return PayrollTextColumnMinWidth
        If IsPayrollNumericColumn(column.FieldName) Then Return PayrollNumericColumnMinWidth
        Return PayrollTextColumnMinWidth
    End Function

    ''' <summary>
    ''' Rebinds the components grid to the focused line. Nothing happens while _bindingGrid is set.
    ''' The grid is cleared instead when there is no components table or the focused line has no
    ''' TreeID. Filtering works on a copy, so _currentComponents is never changed by the row
    ''' removals or by the added EmployeeName column.
    ''' </summary>
    Private Sub BindFocusedComponents()
        If _bindingGrid Then Exit Sub
        If _currentComponents Is Nothing Then
            ClearComponentsGridState()
            Exit Sub
        End If

        Dim treeId As Long = SilaPayrollService.ToLong(FocusedValue(GridViewLines, "TreeID"))
        If treeId = 0 Then
            ClearComponentsGridState()
            Exit Sub
        End If
        Dim employeeName As String = Convert.ToString(FocusedValue(GridViewLines, "EmployeeName"))

        Dim payrollLineId As Long = SilaPayrollService.ToLong(FocusedValue(GridViewLines, "PayrollLineID"))
        Dim view As New DataView(_currentComponents)
        If payrollLineId <> 0 AndAlso _currentComponents.Columns.Contains("PayrollLineID") Then
            ' With PayrollLineID 42 and TreeID 7, the filter is "PayrollLineID = 42 OR
            ' (PayrollLineID = 0 AND TreeID = 7)". That shows the line's own components plus the
            ' same tree's components that are not yet tied to a line. Without a line id, or
            ' without that column, every component of the tree is shown.
            view.RowFilter = "PayrollLineID = " & payrollLineId & " OR (PayrollLineID = 0 AND TreeID = " & treeId & ")"
        Else
            view.RowFilter = "TreeID = " & treeId
        End If
        ' ToTable returns a new DataTable, so the removals and the added column below affect only
        ' this copy.
        Dim filteredTable As DataTable = view.ToTable()
        RemoveHiddenComponentRows(filteredTable)
        AddFocusedEmployeeName(filteredTable)
        ' The grid state is cleared before binding, and the columns are configured after it, so
        ' the formatting acts on the columns present for the new table.
        ClearComponentsGridState()
        FendaTraedAssetUiSupport.BindGrid(GridControlComponents, GridViewComponents, filteredTable)
        SetComponentGroupTitle(employeeName)
        ConfigureComponentColumns()
    End Sub

    Private Sub SetComponentGroupTitle(employeeName As String)
        If GroupControlComponents Is Nothing Then Exit Sub
        Dim cleanedName As String = If(employeeName, "").Trim()
        ' A name that is missing or only whitespace leaves the bare caption. Otherwise ": " and
        ' the trimmed name are appended.
        GroupControlComponents.Text = If(cleanedName = "", "حركة مرتب الموظف", "حركة مرتب الموظف: " & cleanedName)
    End Sub

    Private Sub RemoveHiddenComponentRows(table As DataTable)
        If table Is Nothing OrElse Not table.Columns.Contains("ComponentCode") Then Exit Sub
        ' The loop walks backward so that RemoveAt does not shift rows it has yet to visit. Rows
        ' whose ComponentCode is BT_ATTENDANCE, in any letter case, are dropped from the display.
        For index As Integer = table.Rows.Count - 1 To 0 Step -1
            Dim code As String = Convert.ToString(table.Rows(index)("ComponentCode"))
            If String.Equals(code, "BT_ATTENDANCE", StringComparison.OrdinalIgnoreCase) Then
                table.Rows.RemoveAt(index)
            End If
        Next
    End Sub

    Private Sub AddFocusedEmployeeName(table As DataTable)
        If table Is Nothing Then Exit Sub
        ' Every row gets the focused line's name, because the filtered components all belong to
        ' that line or its tree.
        If Not table.Columns.Contains("EmployeeName") Then table.Columns.Add("EmployeeName", GetType(String))
        Dim employeeName As String = Convert.ToString(FocusedValue(GridViewLines, "EmployeeName"))
        For Each row As DataRow In table.Rows
            row("EmployeeName") = employeeName
        Next
    End Sub

    Private Sub GridViewLines_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles GridViewLines.FocusedRowChanged
        BindFocusedComponents()
        ApplyButtonState()
    End Sub

    Private Sub GridViewLines_DoubleClick(sender As Object, e As EventArgs) Handles GridViewLines.DoubleClick
        ' A double-click opens lines only from the runs list, and does nothing when no run id can
        ' be resolved.
        If CurrentView = ViewRuns Then
            Dim runId As Long = SelectedPayrollRunID()
            If runId <> 0 Then ShowRunLines(runId)
        End If
    End Sub

    Private Sub GridViewLines_CellValueChanged(sender As Object, e As CellValueChangedEventArgs) Handles GridViewLines.CellValueChanged
        ' Reacts only to edits in the draft view. It ignores changes raised while
        ' _adjustingFinalNet is set, so cell writes made during a net adjustment do not loop back
        ' into this handler.
        If _adjustingFinalNet OrElse CurrentView <> ViewDraft OrElse e Is Nothing OrElse e.Column Is Nothing Then Exit Sub
        Dim row As DataRowView = TryCast(GridViewLines.GetFocusedRow(), DataRowView)
        If row Is Nothing Then Exit Sub
        ' Editing FinalNetSalary goes through ApplyFinalNetAdjustment, and editing either manual
        ' amount recalculates the line. Any other column exits before the unsaved flag, the
        ' summary and the components are touched.
        Select Case e.Column.FieldName
            Case "FinalNetSalary"
                ApplyFinalNetAdjustment(row.Row, SilaPayrollService.ToDecimalSafe(e.Value))
            Case "ManualIncrease", "ManualDeduction"
                SilaPayrollService.RecalculateLine(row.Row)
            Case Else
                Exit Sub
        End Select
        _hasUnsavedDraftChanges = True
        UpdateSummary()
        ' The components are rebound so that the lower grid shows the recalculated line.
        BindFocusedComponents()
    End Sub

    Private Sub GridViewLines_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles GridViewLines.CustomColumnDisplayText
        ApplyArabicDisplayText(e)
    End Sub

    Private Sub GridViewComponents_CustomColumnDisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles GridViewComponents.CustomColumnDisplayText
        ApplyArabicDisplayText(e)
    End Sub

    Private Sub GridViewComponents_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles GridViewComponents.FocusedRowChanged
        ApplyButtonState()
    End Sub

    Private Sub GridViewLines_RowStyle(sender As Object, e As RowStyleEventArgs) Handles GridViewLines.RowStyle
        ' Negative handles are group rows and other non-data rows, which have no field values to
        ' read.
        If e Is Nothing OrElse e.RowHandle < 0 Then Exit Sub
        Dim reviewStatus As String = Convert.ToString(GridRowValue(GridViewLines, e.RowHandle, "ReviewStatus"))
        Dim runStatus As String = Convert.ToString(GridRowValue(GridViewLines, e.RowHandle, "RunStatus"))
        ' The checks are ordered. A line that is both Problem and Posted shows the Problem colour,
        ' and Ready colours only lines that are not Problem, Warning or Posted.
        If reviewStatus = "Problem" Then
            e.Appearance.BackColor = Color.FromArgb(255, 235, 238)
            VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
        ElseIf reviewStatus = "Warning" Then
            e.Appearance.BackColor = Color.FromArgb(255, 249, 196)
            VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
        ElseIf runStatus = "Posted" Then
            e.Appearance.BackColor = Color.FromArgb(232, 238, 246)
            VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
        ElseIf reviewStatus = "Ready" Then
            e.Appearance.BackColor = Color.FromArgb(232, 245, 233)
            VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
        End If
    End Sub

    ''' <summary>
    ''' Builds the one-line summary from whatever the lines grid is bound to: a DataTable directly,
    ''' or a DataView copied into a table. The net total adds every net column that exists. Problems
    ''' count the Problem rows plus any ProblemCount values.
    ''' </summary>
    Private Sub UpdateSummary()
        Dim table As DataTable = TryCast(GridControlLines.DataSource, DataTable)
        If TypeOf GridControlLines.DataSource Is DataView Then
            table = DirectCast(GridControlLines.DataSource, DataView).ToTable()
        End If
        If table Is Nothing Then
            LblSummary.Text = "المصدر: سيلا | الموظفون: 0 | الصافي: 0.000 | تنبيهات: 0 | مشاكل: 0"
            Exit Sub
        End If
        Dim total As Decimal = 0D
        Dim problems As Integer = 0
        Dim warnings As Integer = 0
        Dim bioTimeCount As Integer = 0
        For Each row As DataRow In table.Rows
            ' Example: three rows with FinalNetSalary 100, 200.5 and 0 and statuses Problem,
            ' Warning and Ready give total 300.500, warnings 1 and problems 1.
            If table.Columns.Contains("FinalNetSalary") Then total += SilaPayrollService.ToDecimalSafe(row("FinalNetSalary"))
            If table.Columns.Contains("TotalFinalNet") Then total += SilaPayrollService.ToDecimalSafe(row("TotalFinalNet"))
            If table.Columns.Contains("ReviewStatus") AndAlso Convert.ToString(row("ReviewStatus")) = "Problem" Then
                problems += 1
            End If
            If table.Columns.Contains("ReviewStatus") AndAlso Convert.ToString(row("ReviewStatus")) = "Warning" Then
                warnings += 1
            End If
            If table.Columns.Contains("ProblemCount") Then
                problems += Convert.ToInt32(SilaPayrollService.ToDecimalSafe(row("ProblemCount")))
            End If
            If table.Columns.Contains("BioTimeNetSalary") AndAlso SilaPayrollService.ToDecimalSafe(row("BioTimeNetSalary")) <> 0D Then
                bioTimeCount += 1
            End If
        Next
        ' The employee count is the larger of two counts: lines with a nonzero BioTimeNetSalary,
        ' and distinct employees counted from the components table.
        Dim componentBioTimeCount As Integer = BioTimeComponentEmployeeCount()
        If componentBioTimeCount > bioTimeCount Then bioTimeCount = componentBioTimeCount
        ' The label is "BioTime" when either count or the components show that source. Otherwise
        ' the runs view gets its own label and every other view gets "Velrato". Outside the runs
        ' view, a nonblank _currentSourceMode overrides all of this.
        Dim sourceText As String = If((table.Columns.Contains("BioTimeNetSalary") AndAlso bioTimeCount > 0) OrElse HasBioTimeComponents(), "BioTime", If(CurrentView = ViewRuns, "سجل", "Velrato"))
        If CurrentView <> ViewRuns AndAlso Not String.IsNullOrWhiteSpace(_currentSourceMode) Then sourceText = _currentSourceMode
        Dim countLabel As String = If(CurrentView = ViewRuns, "السجلات", "الموظفون")
        LblSummary.Text = "المصدر: " & TranslatePayrollDisplayText("SourceMode", sourceText) & " | " & countLabel & ": " & table.Rows.Count & " | الصافي: " & total.ToString("n3") & " | تنبيهات: " & warnings & " | مشاكل: " & problems
        If Not String.IsNullOrWhiteSpace(_currentImportSummary) Then
            LblSummary.Text &= " | " & TranslatePayrollDisplayText("", _currentImportSummary)
        End If
    End Sub

    ''' <summary>
    ''' Returns True at the first row whose ComponentSource matches, ignoring case. Returns False
    ''' when there is no table or no ComponentSource column.
    ''' </summary>
    Private Function HasBioTimeComponents() As Boolean
        If _currentComponents Is Nothing OrElse Not _currentComponents.Columns.Contains("ComponentSource") Then Return False
        For Each row As DataRow In _currentComponents.Rows
            If String.Equals(Convert.ToString(row("ComponentSource")), "BioTime", StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Counts the distinct nonzero TreeIDs among source-matched components, using only BT_NET rows
    ''' when a ComponentCode column exists. For example, BT_NET rows for trees 5, 5 and 9 give 2.
    ''' </summary>
    Private Function BioTimeComponentEmployeeCount() As Integer
        If _currentComponents Is Nothing OrElse Not _currentComponents.Columns.Contains("ComponentSource") OrElse Not _currentComponents.Columns.Contains("TreeID") Then Return 0
        Dim countedEmployees As New List(Of Long)
        For Each row As DataRow In _currentComponents.Rows
            If String.Equals(Convert.ToString(row("ComponentSource")), "BioTime", StringComparison.OrdinalIgnoreCase) Then
                If Not _currentComponents.Columns.Contains("ComponentCode") OrElse String.Equals(Convert.ToString(row("ComponentCode")), "BT_NET", StringComparison.OrdinalIgnoreCase) Then
                    Dim treeId As Long = SilaPayrollService.ToLong(row("TreeID"))
                    If treeId <> 0 AndAlso Not countedEmployees.Contains(treeId) Then countedEmployees.Add(treeId)
                End If
            End If
        Next
        Return countedEmployees.Count
    End Function

    ''' <summary>
    ''' Save is enabled in the draft view, with unsaved changes, or when components are editable.
    ''' Post needs a run. Delete needs a run, or an unsaved draft with lines and _currentRunId 0.
    ''' Deleting a component also requires the focused component to come from the Manual source.
    ''' </summary>
    Private Sub ApplyButtonState()
        Dim runSelected As Boolean = SelectedPayrollRunID() <> 0
        Dim canSaveDraft As Boolean = CurrentView = ViewDraft AndAlso _currentLines IsNot Nothing AndAlso _currentLines.Rows.Count > 0 AndAlso _currentRunId = 0
        Dim canEditComponents As Boolean = CanEditComponentsInCurrentView()
        BtnSaveDraft.Enabled = CurrentView = ViewDraft OrElse _hasUnsavedDraftChanges OrElse canEditComponents
        BtnApprove.Enabled = runSelected OrElse CurrentView = ViewDraft
        BtnPost.Enabled = runSelected
        ' This runs on focus changes in both grids. FocusedQaidContext can query TblQaidNo, so
        ' each of these calls may reach the database.
        BtnOpenQaid.Enabled = FocusedQaidContext().QaidID <> 0
        BtnLines.Enabled = runSelected OrElse CurrentView = ViewRuns
        BtnDeleteRun.Enabled = runSelected OrElse canSaveDraft
        BtnQuickEarning.Enabled = canEditComponents
        BtnQuickDeduction.Enabled = canEditComponents
        Dim source As String = Convert.ToString(FocusedValue(GridViewComponents, "ComponentSource"))
        BtnDeleteComponent.Enabled = canEditComponents AndAlso String.Equals(source, "Manual", StringComparison.OrdinalIgnoreCase)
    End Sub

    ''' <summary>
    ''' The focused line's PayrollRunID wins, so in the runs list the focused run is used. Otherwise
    ''' the loaded run is used, and 0 means there is none.
    ''' </summary>
    Private Function SelectedPayrollRunID() As Long
        Dim runId As Long = SilaPayrollService.ToLong(FocusedValue(GridViewLines, "PayrollRunID"))
        If runId <> 0 Then Return runId
        If _currentRunId <> 0 Then Return _currentRunId
        Return 0
    End Function

    Private Function FocusedQaidID() As Long
        Return FocusedQaidContext().QaidID
    End Function

    ''' <summary>
    ''' Resolves the Qaid context from the focused line's fields first, then from the selected run's
    ''' row returned by SilaPayrollService.PayrollRunRow. Whichever source gives a nonzero QaidID
    ''' has its missing document fields filled from TblQaidNo.
    ''' </summary>
    Private Function FocusedQaidContext() As PayrollQaidContext
        Dim context As PayrollQaidContext = New PayrollQaidContext()
        context.QaidID = SilaPayrollService.ToLong(FocusedValue(GridViewLines, "QaidID"))
        context.DocumentType = SilaPayrollService.ToLong(FocusedValue(GridViewLines, "QaidDocumentType"))
        context.DocumentID = SilaPayrollService.ToLong(FocusedValue(GridViewLines, "QaidDocumentID"))
        If context.QaidID <> 0 Then
            FillQaidContextFromQaidNo(context)
            Return context
        End If

        Dim runId As Long = SelectedPayrollRunID()
        If runId = 0 Then Return context
        Dim row As DataRow = SilaPayrollService.PayrollRunRow(runId)
        If row Is Nothing Then Return context
        If row.Table.Columns.Contains("QaidID") Then context.QaidID = SilaPayrollService.ToLong(row("QaidID"))
        If row.Table.Columns.Contains("QaidDocumentType") Then context.DocumentType = SilaPayrollService.ToLong(row("QaidDocumentType"))
        If row.Table.Columns.Contains("QaidDocumentID") Then context.DocumentID = SilaPayrollService.ToLong(row("QaidDocumentID"))
        If context.QaidID <> 0 Then FillQaidContextFromQaidNo(context)
        Return context
    End Function

    Private Sub FillQaidContextFromQaidNo(context As PayrollQaidContext)
        If context Is Nothing OrElse context.QaidID = 0 Then Exit Sub
        ' The query is skipped only when both document fields are already known. If either one is
        ' missing, both are overwritten from the table.
        If context.DocumentType <> 0 AndAlso context.DocumentID <> 0 Then Exit Sub

        ' Takes one row for that QaidID whose Del flag is not 1, reading nulls as 0. When no row
        ' is found, the context is left unchanged.
        Dim sql As String = "SELECT TOP(1) ISNULL(DocumentType,0) AS DocumentType, ISNULL(DocumentID,0) AS DocumentID " &
                            "FROM TblQaidNo WHERE QaidID=" & context.QaidID & " AND ISNULL(Del,0)<>1"
        Dim table As DataTable = TelvaBexModule.OBJ.GetDataTable(sql)
        If table Is Nothing OrElse table.Rows.Count = 0 Then Exit Sub
        context.DocumentType = SilaPayrollService.ToLong(table.Rows(0)("DocumentType"))
        context.DocumentID = SilaPayrollService.ToLong(table.Rows(0)("DocumentID"))
    End Sub

    Private Sub DeleteSelectedRun()
        ' Permission is checked before anything else, including discarding an unsaved draft.
        If Not CanDeletePayrollRun() Then
            XtraMessageBox.Show("ليس لديك صلاحية حذف الحركات.", "كشف المرتبات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' An unsaved draft with lines is discarded in memory only, and nothing is sent to
        ' SilaPayrollService.
        If CurrentView = ViewDraft AndAlso _currentRunId = 0 AndAlso _currentLines IsNot Nothing AndAlso _currentLines.Rows.Count > 0 Then
            If XtraMessageBox.Show("هل تريد مسح مسودة كشف المرتبات الحالية؟", "حذف كشف المرتبات", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub
            ClearCurrentDraft()
            Exit Sub
        End If

        Dim runId As Long = SelectedPayrollRunID()
        If runId = 0 Then
            XtraMessageBox.Show("الرجاء اختيار كشف مرتبات من السجل أولاً.", "حذف كشف المرتبات", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Dim qaidID As Long = FocusedQaidID()
        Dim message As String = "سيتم حذف كشف المرتبات المحدد."
        ' When a Qaid number resolves, the confirmation names it, because the message presents it
        ' as deleted along with the run.
        If qaidID <> 0 Then message = "سيتم حذف كشف المرتبات المحدد والقيد المرتبط رقم " & qaidID & "."
        message &= Environment.NewLine & "هل تريد الاستمرار؟"
        If XtraMessageBox.Show(message, "حذف كشف المرتبات", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub

        Dim errText As String = SilaPayrollService.DeletePayrollRun(runId)
        ' Any nonblank error text is treated as an unconfirmed outcome. The user is told to reread
        ' the list before retrying, and the runs view is not refreshed.
        If errText.Trim() <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                errText,
                "FrmPayrollRun.DeleteSelectedRun",
                Me,
                MessageBoxIcon.Warning)
            Exit Sub
        End If

        XtraMessageBox.Show("تم حذف كشف المرتبات بنجاح.", "كشف المرتبات", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ShowRuns()
    End Sub

    ''' <summary>
    ''' Resets every draft field before returning to the runs list: run id 0, no lines or
    ''' components, source mode "Velrato", no import summary and no unsaved changes.
    ''' </summary>
    Private Sub ClearCurrentDraft()
        _currentRunId = 0
        _currentLines = Nothing
        _currentComponents = Nothing
        _currentSourceMode = "Velrato"
        _currentImportSummary = ""
        _hasUnsavedDraftChanges = False
        ShowRuns()
    End Sub

End Class
