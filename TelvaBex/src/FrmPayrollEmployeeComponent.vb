' Provides a payroll form for assigning component types (amount, rate, quantity, date range,
' active flag) to employees, and for listing, editing and deleting those assignments. On load, the
' component types are cached in a DataTable and fill the combo, the inputs are reset, and the
' read-only grid is bound. Double-clicking a grid row copies it into the inputs, guarded by
' _loadingRow, and the save and delete buttons send the inputs to SilaPayrollService. Each change
' of type or value recomputes the read-only effective amount from the cached type row and the
' employee's base salary.
Imports System.Data
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Public Class FrmPayrollEmployeeComponent
    ''' <summary>
    ''' Minimum column widths in pixels, chosen per column by IsPayrollNumericColumn; numeric
    ''' columns get the narrower value.
    ''' </summary>
    Private Const PayrollTextColumnMinWidth As Integer = 90
    Private Const PayrollNumericColumnMinWidth As Integer = 70

    ''' <summary>
    ''' Id of the record loaded from the grid; 0 means the inputs describe a new record.
    ''' </summary>
    Private _employeeComponentId As Long
    ''' <summary>
    ''' Id of the chosen employee's tree row; 0 means no employee is chosen, and
    ''' UpdateEffectiveAmount then uses a base salary of 0.
    ''' </summary>
    Private _treeId As Long
    ''' <summary>
    ''' Cached result of PayrollEmployeeComponentTypesTable; SelectedComponentTypeRow reads
    ''' CalcMethod and the defaults from it instead of querying again.
    ''' </summary>
    Private _componentTypes As DataTable
    ''' <summary>
    ''' True while LoadFocusedRow fills the inputs, so the combo and value-change handlers do not
    ''' apply defaults or recompute halfway through.
    ''' </summary>
    Private _loadingRow As Boolean

    Public Sub New()
        InitializeComponent()
        ' The lambda is evaluated on each call, so SaveStatus always sees the current id, as an
        ' invariant-culture string, or an empty string for a new record.
        SaveStatus.RecordIdentity = Function() If(_employeeComponentId > 0, _employeeComponentId.ToString(CultureInfo.InvariantCulture), "")
    End Sub

    Private Sub FrmPayrollEmployeeComponent_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Types must load before ClearInputs, because ClearInputs selects the first combo item and
        ' applies that type's defaults from _componentTypes.
        ApplyFormAlignment()
        LoadComponentTypes()
        ClearInputs()
        LoadGrid()
    End Sub

    Private Sub ApplyFormAlignment()
        ApplyControlAlignment(Me)
    End Sub

    ''' <summary>
    ''' Walks the control tree recursively, so labels and editors nested in panels or groups are
    ''' centred as well.
    ''' </summary>
    Private Sub ApplyControlAlignment(parent As Control)
        If parent Is Nothing Then Exit Sub
        For Each ctrl As Control In parent.Controls
            Dim label As LabelControl = TryCast(ctrl, LabelControl)
            If Not label Is Nothing Then
                label.Appearance.Options.UseTextOptions = True
                label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            End If

            Dim editor As BaseEdit = TryCast(ctrl, BaseEdit)
            If Not editor Is Nothing Then
                editor.Properties.Appearance.Options.UseTextOptions = True
                editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                editor.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            End If

            ApplyControlAlignment(ctrl)
        Next
    End Sub

    Private Sub LoadComponentTypes()
        CmbComponentType.Properties.Items.Clear()
        ' The table is kept for later lookups; the combo items hold only the type id, as a string,
        ' and the display name.
        _componentTypes = SilaPayrollService.PayrollEmployeeComponentTypesTable()
        If Not _componentTypes Is Nothing Then
            For Each row As DataRow In _componentTypes.Rows
                Dim typeId As String = SilaPayrollService.ToLong(row("PayrollComponentTypeID")).ToString()
                ' ComponentName has no mapping of its own in TranslatePayrollValue, so the name
                ' only passes through its generic word replacement.
                Dim name As String = TranslatePayrollValue("ComponentName", Convert.ToString(row("ComponentName")))
                CmbComponentType.Properties.Items.Add(New FendaTraedAssetComboItem(typeId, name))
            Next
        End If
    End Sub

    Private Sub ClearInputs()
        ' Every reset happens inside the loading scope, and SaveStatus is told the form holds a
        ' new record only after the scope is disposed.
        Using SaveStatus.BeginLoading()
            _employeeComponentId = 0
            _treeId = 0
            TxtEmployee.Text = ""
            ' Changing the index here fires SelectedIndexChanged, because _loadingRow is false. If
            ' the index is already 0, no event fires, which is one reason for the explicit
            ' defaults call below.
            If CmbComponentType.Properties.Items.Count > 0 Then CmbComponentType.SelectedIndex = 0
            TxtAmount.Text = "0"
            TxtRate.Text = "0"
            TxtQuantity.Text = "0"
            ' Runs after the values are reset to "0", so the onlyWhenZero test passes and the
            ' selected type's default amount or rate is filled in.
            ApplySelectedComponentDefaults(True)
            DateFrom.EditValue = Nothing
            DateTo.EditValue = Nothing
            ChkActive.Checked = True
            TxtNote.Text = ""
            UpdateEffectiveAmount()
        End Using
        SaveStatus.ReportNew()
    End Sub

    Private Sub LoadGrid()
        ' The grid is rebound to a fresh table on every call, so saves and deletes appear as soon
        ' as LoadGrid runs.
        Grid.DataSource = SilaPayrollService.PayrollEmployeeComponentsTable()
        View.OptionsBehavior.Editable = False
        ApplyGridViewLayout()

        For Each col As GridColumn In View.Columns
            ApplyGridColumnLayout(col)
            col.Caption = PayrollColumnCaption(col.FieldName)
            ' EndsWith here is case-sensitive, so TreeID and EmployeeComponentID are hidden.
            ' EmpBioID is exempted here but hidden by the next line anyway.
            If col.FieldName.EndsWith("ID") AndAlso col.FieldName <> "EmpBioID" Then col.Visible = False
            If col.FieldName = "EmpBioID" OrElse col.FieldName = "ComponentCode" OrElse col.FieldName = "BaseSalary" Then col.Visible = False
        Next
    End Sub

    Private Sub ApplyGridViewLayout()
        View.OptionsView.ColumnAutoWidth = True
        View.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.[False]
        View.HorzScrollVisibility = DevExpress.XtraGrid.Views.Base.ScrollVisibility.Auto
        View.OptionsSelection.EnableAppearanceFocusedCell = False
        ApplyViewMiddleCenter()
    End Sub

    Private Sub ApplyViewMiddleCenter()
        ApplyAppearanceMiddleCenter(View.Appearance.HeaderPanel)
        ApplyAppearanceMiddleCenter(View.Appearance.Row)
        ApplyAppearanceMiddleCenter(View.Appearance.FocusedRow)
        ApplyAppearanceMiddleCenter(View.Appearance.SelectedRow)
        ApplyAppearanceMiddleCenter(View.Appearance.HideSelectionRow)
        ApplyAppearanceMiddleCenter(View.Appearance.FooterPanel)
        ApplyAppearanceMiddleCenter(View.Appearance.GroupFooter)
        ApplyAppearanceMiddleCenter(View.Appearance.GroupRow)
        ApplyAppearanceMiddleCenter(View.Appearance.GroupPanel)
        ApplyAppearanceMiddleCenter(View.Appearance.FilterPanel)
    End Sub

    Private Sub ApplyAppearanceMiddleCenter(appearance As DevExpress.Utils.AppearanceObject)
        If appearance Is Nothing Then Exit Sub
        appearance.Options.UseTextOptions = True
        appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    End Sub

    Private Sub ApplyGridColumnLayout(column As GridColumn)
        If column Is Nothing Then Exit Sub
        column.OptionsColumn.AllowEdit = False
        column.OptionsColumn.ReadOnly = True
        column.OptionsColumn.AllowFocus = False
        column.AppearanceCell.Options.UseTextOptions = True
        column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        column.AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        column.AppearanceHeader.Options.UseTextOptions = True
        column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        column.AppearanceHeader.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        ' Width is only raised to the minimum, never lowered; with ColumnAutoWidth on, the view
        ' may still stretch columns to fill the grid.
        column.MinWidth = PayrollColumnMinWidth(column)
        If column.Width < column.MinWidth Then column.Width = column.MinWidth
    End Sub

    Private Function PayrollColumnMinWidth(column As GridColumn) As Integer
        If column Is Nothing Then Return PayrollTextColumnMinWidth
        If IsPayrollNumericColumn(column.FieldName) Then Return PayrollNumericColumnMinWidth
        Return PayrollTextColumnMinWidth
    End Function

    ''' <summary>
    ''' Classifies a column as numeric by name alone, case-insensitively. For example,
    ''' "EffectiveAmount" becomes "effectiveamount", contains "amount", and gets 70; "DateFrom"
    ''' matches nothing and gets 90. Because the checks are substring matches, any name that merely
    ''' contains one of these words counts as numeric.
    ''' </summary>
    Private Function IsPayrollNumericColumn(fieldName As String) As Boolean
        Dim key As String = (If(fieldName, "")).Trim().ToLowerInvariant()
        If key = "" Then Return False
        If key.EndsWith("id") Then Return True
        If key.Contains("amount") OrElse key.Contains("rate") OrElse key.Contains("salary") Then Return True
        If key.Contains("quantity") OrElse key.Contains("total") OrElse key.Contains("net") Then Return True
        If key.Contains("increase") OrElse key.Contains("deduction") OrElse key.Contains("balance") Then Return True
        If key.Contains("minutes") OrElse key.Contains("hours") OrElse key.Contains("days") OrElse key.Contains("count") Then Return True
        If key = "sortno" Then Return True
        Return False
    End Function

    Private Sub BtnEmployeeSearch_Click(sender As Object, e As EventArgs) Handles BtnEmployeeSearch.Click
        Dim frm As New FrmSearchTree
        ' Limits the search dialog to tree rows that match the service's effective-salary
        ' condition, so only employees with a payroll salary can be picked.
        frm.SQLConditional = " WHERE a.TreeID IN (SELECT TreeID FROM TblTree WHERE " & SilaPayrollService.EffectivePayrollSalaryWhere("") & ")"
        frm.ChildOnly = False
        frm.PrepareForDialog(Nothing)
        frm.ShowDialog()
        ' A TreeID of 0 is taken to mean nothing was chosen, and the previous employee is kept.
        If frm.TreeID <> 0 Then
            _treeId = frm.TreeID
            TxtEmployee.Text = frm.TreeName
            ' The base salary depends on the employee, so the effective amount is recomputed right
            ' away.
            UpdateEffectiveAmount()
        End If
    End Sub

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        ClearInputs()
    End Sub

    Private Sub BtnRefresh_Click(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        ' Reloads both lists but leaves the inputs as they are.
        LoadComponentTypes()
        LoadGrid()
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' The operation token is passed to ReportSaved only on success, so a failed save never
        ' reports as saved.
        Dim operation As SilaSaveStatusOperation = SaveStatus.BeginOperation()
        ' Text inputs go through ToDecimalSafe, and the dates through NullableDate, which drops
        ' the time part and turns empty or unconvertible values into Nothing.
        Dim resultId As String = SilaPayrollService.SavePayrollEmployeeComponent(
            _employeeComponentId,
            _treeId,
            SelectedComponentTypeID(),
            SilaPayrollService.ToDecimalSafe(TxtAmount.Text),
            SilaPayrollService.ToDecimalSafe(TxtRate.Text),
            SilaPayrollService.ToDecimalSafe(TxtQuantity.Text),
            NullableDate(DateFrom),
            NullableDate(DateTo),
            ChkActive.Checked,
            TxtNote.Text)
        ' The service returns an empty string on success; any other text is treated as an error
        ' detail and shown, and the inputs are kept so the user can retry.
        If resultId.Trim() <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure(
                "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                resultId,
                "FrmPayrollEmployeeComponent.BtnSave_Click",
                Me,
                MessageBoxIcon.Warning)
            Exit Sub
        End If
        SaveStatus.ReportSaved(operation, "تم الحفظ")
        LoadGrid()
        ' Clearing happens after the reload, so the form returns to a new blank record showing the
        ' saved data.
        ClearInputs()
    End Sub

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        ' With no record loaded, the focused grid row is loaded first, which also fills the
        ' inputs; if no row is focused either, nothing is deleted.
        If _employeeComponentId = 0 Then LoadFocusedRow()
        If _employeeComponentId = 0 Then Exit Sub
        ' XtraMessageBox returns No only when the user declines; the form caption becomes the
        ' dialog title.
        If XtraMessageBox.Show("حذف بند الموظف المحدد؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub
        Dim deletedId As String = SilaPayrollService.DeletePayrollEmployeeComponent(_employeeComponentId)
        ' Same contract as saving: a non-blank result is an error detail, and the grid and inputs
        ' stay as they were.
        If deletedId.Trim() <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure(
                "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                deletedId,
                "FrmPayrollEmployeeComponent.BtnDelete_Click",
                Me,
                MessageBoxIcon.Warning)
            Exit Sub
        End If
        LoadGrid()
        ClearInputs()
    End Sub

    Private Sub View_DoubleClick(sender As Object, e As EventArgs) Handles View.DoubleClick
        LoadFocusedRow()
    End Sub

    Private Sub LoadFocusedRow()
        ' Rows must be DataRowView objects from the bound DataTable; any other focused object, or
        ' none, leaves the inputs unchanged.
        Dim rowView As DataRowView = TryCast(View.GetFocusedRow(), DataRowView)
        If rowView Is Nothing Then Exit Sub

        Using SaveStatus.BeginLoading()
            _loadingRow = True
            _employeeComponentId = SilaPayrollService.ToLong(rowView("EmployeeComponentID"))
            _treeId = SilaPayrollService.ToLong(rowView("TreeID"))
            TxtEmployee.Text = Convert.ToString(rowView("EmployeeName"))
            SelectComponentType(SilaPayrollService.ToLong(rowView("PayrollComponentTypeID")))
            ' Amount and quantity are shown with up to 3 decimals and rate with up to 6, matching
            ' the formats in ApplySelectedComponentDefaults.
            TxtAmount.Text = SilaPayrollService.ToDecimalSafe(rowView("Amount")).ToString("0.###")
            TxtRate.Text = SilaPayrollService.ToDecimalSafe(rowView("Rate")).ToString("0.######")
            TxtQuantity.Text = SilaPayrollService.ToDecimalSafe(rowView("Quantity")).ToString("0.###")
            DateFrom.EditValue = If(IsDBNull(rowView("DateFrom")), Nothing, rowView("DateFrom"))
            DateTo.EditValue = If(IsDBNull(rowView("DateTo")), Nothing, rowView("DateTo"))
            ' IsActive is read as a number, so any non-zero value checks the box.
            ChkActive.Checked = SilaPayrollService.ToLong(rowView("IsActive")) <> 0
            TxtNote.Text = Convert.ToString(rowView("ComponentNote"))
            ' Cleared before the defaults call, so only a zero amount or rate from the stored row
            ' is replaced by the type's default.
            _loadingRow = False
            ApplySelectedComponentDefaults(True)
            UpdateEffectiveAmount()
        End Using
        SaveStatus.ReportLoaded()
    End Sub

    ''' <summary>
    ''' Returns 0 when nothing is selected. The id comes back from the string the combo item holds.
    ''' </summary>
    Private Function SelectedComponentTypeID() As Long
        Dim item As FendaTraedAssetComboItem = TryCast(CmbComponentType.SelectedItem, FendaTraedAssetComboItem)
        If item Is Nothing Then Return 0
        Return SilaPayrollService.ToLong(item.Value)
    End Function

    ''' <summary>
    ''' Selects the first item with a matching id. If none matches, for example after the type list
    ''' changed, the current selection stays as it is.
    ''' </summary>
    Private Sub SelectComponentType(componentTypeId As Long)
        For i As Integer = 0 To CmbComponentType.Properties.Items.Count - 1
            Dim item As FendaTraedAssetComboItem = TryCast(CmbComponentType.Properties.Items(i), FendaTraedAssetComboItem)
            If Not item Is Nothing AndAlso SilaPayrollService.ToLong(item.Value) = componentTypeId Then
                CmbComponentType.SelectedIndex = i
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Matches the selected combo item to its cached type row by id. It returns Nothing when the
    ''' cache is empty, when nothing is selected or when the id is 0, and callers then skip defaults
    ''' and show an effective amount of "0".
    ''' </summary>
    Private Function SelectedComponentTypeRow() As DataRow
        If _componentTypes Is Nothing Then Return Nothing
        Dim item As FendaTraedAssetComboItem = TryCast(CmbComponentType.SelectedItem, FendaTraedAssetComboItem)
        If item Is Nothing Then Return Nothing
        Dim typeId As Long = SilaPayrollService.ToLong(item.Value)
        If typeId = 0 Then Return Nothing
        For Each row As DataRow In _componentTypes.Rows
            If SilaPayrollService.ToLong(row("PayrollComponentTypeID")) = typeId Then Return row
        Next
        Return Nothing
    End Function

    Private Sub CmbComponentType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbComponentType.SelectedIndexChanged
        If _loadingRow Then Exit Sub
        ApplySelectedComponentDefaults(True)
        UpdateEffectiveAmount()
    End Sub

    ''' <summary>
    ''' One handler serves all three value editors, since each one feeds the effective-amount
    ''' calculation.
    ''' </summary>
    Private Sub ComponentValueChanged(sender As Object, e As EventArgs) Handles TxtAmount.EditValueChanged, TxtRate.EditValueChanged, TxtQuantity.EditValueChanged
        If _loadingRow Then Exit Sub
        UpdateEffectiveAmount()
    End Sub

    ''' <summary>
    ''' Fixed or blank CalcMethod fills the amount, and rateofbase or quantityrate fills the rate;
    ''' other methods, or a default of 0, change nothing. For example, with a default rate of 5,
    ''' TxtRate "0" becomes "5" but "3" stays when onlyWhenZero is true.
    ''' </summary>
    Private Sub ApplySelectedComponentDefaults(onlyWhenZero As Boolean)
        Dim row As DataRow = SelectedComponentTypeRow()
        If row Is Nothing Then Exit Sub
        ' Trimmed and lower-cased, so "RateOfBase" and "rateofbase " match the same branch.
        Dim calcMethod As String = Convert.ToString(row("CalcMethod")).Trim().ToLowerInvariant()
        Dim defaultAmount As Decimal = SilaPayrollService.ToDecimalSafe(row("DefaultAmount"))
        Dim defaultRate As Decimal = SilaPayrollService.ToDecimalSafe(row("DefaultRate"))
        If calcMethod = "fixed" OrElse calcMethod = "" Then
            If defaultAmount <> 0D AndAlso (Not onlyWhenZero OrElse SilaPayrollService.ToDecimalSafe(TxtAmount.Text) = 0D) Then TxtAmount.Text = defaultAmount.ToString("0.###")
        ElseIf calcMethod = "rateofbase" OrElse calcMethod = "quantityrate" Then
            If defaultRate <> 0D AndAlso (Not onlyWhenZero OrElse SilaPayrollService.ToDecimalSafe(TxtRate.Text) = 0D) Then TxtRate.Text = defaultRate.ToString("0.######")
        End If
    End Sub

    Private Sub UpdateEffectiveAmount()
        Dim row As DataRow = SelectedComponentTypeRow()
        If row Is Nothing Then
            TxtEffectiveAmount.Text = "0"
            Exit Sub
        End If

        Dim baseSalary As Decimal = 0D
        ' Looks up the selected employee's effective salary, using the service's salary expression
        ' against TblTree, only when an employee is chosen.
        If _treeId <> 0 Then baseSalary = SilaPayrollService.ToDecimalSafe(OBJ.GetValue("SELECT TOP(1) " & SilaPayrollService.EffectivePayrollSalarySql("") & " AS BaseSalary FROM TblTree WHERE TreeID=" & _treeId, "BaseSalary"))
        ' CalcBaseMode falls back to "BaseSalary" when the type table has no such column; the two
        ' trailing arguments are always 0 from this form.
        Dim calculated As Decimal = SilaPayrollService.PayrollComponentCalculatedAmount(
            Convert.ToString(row("CalcMethod")),
            baseSalary,
            SilaPayrollService.ToDecimalSafe(TxtAmount.Text),
            SilaPayrollService.ToDecimalSafe(TxtRate.Text),
            SilaPayrollService.ToDecimalSafe(TxtQuantity.Text),
            SilaPayrollService.ToDecimalSafe(row("DefaultAmount")),
            SilaPayrollService.ToDecimalSafe(row("DefaultRate")),
            If(row.Table.Columns.Contains("CalcBaseMode"), Convert.ToString(row("CalcBaseMode")), "BaseSalary"),
            0D,
            0D)
        TxtEffectiveAmount.Text = calculated.ToString("0.###")
    End Sub

    Private Function NullableDate(edit As DateEdit) As Date?
        ' Both Nothing and DBNull count as empty, since the editor can hold either.
        If edit.EditValue Is Nothing OrElse IsDBNull(edit.EditValue) Then Return Nothing
        Try
            Return CDate(edit.EditValue).Date
        Catch
            Return Nothing
        End Try
    End Function

    Private Sub View_CustomColumnDisplayText(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles View.CustomColumnDisplayText
        ' Only the displayed text changes; the bound values stay the same for sorting and
        ' filtering, and empty cells keep their default text.
        If e Is Nothing OrElse e.Column Is Nothing OrElse e.Value Is Nothing OrElse IsDBNull(e.Value) Then Exit Sub
        Select Case e.Column.FieldName
            Case "ComponentType", "ComponentDirection", "CalcMethod", "CalcBaseMode", "ComponentName", "ComponentNote"
                e.DisplayText = TranslatePayrollValue(e.Column.FieldName, Convert.ToString(e.Value))
            Case "IsActive"
                ' Non-zero IsActive shows the active label, and zero shows the stopped label.
                e.DisplayText = If(SilaPayrollService.ToLong(e.Value) <> 0, "نشط", "موقوف")
        End Select
    End Sub

    ''' <summary>
    ''' Maps known English codes to Arabic labels for each field. Unknown codes in ComponentType,
    ''' ComponentDirection or CalcMethod, and any other field, fall through to the word replacement
    ''' at the end. CalcBaseMode always returns, and any unrecognised non-empty mode gets the
    ''' default label.
    ''' </summary>
    Private Function TranslatePayrollValue(fieldName As String, value As String) As String
        If value Is Nothing Then Return ""
        Dim text As String = value.Trim()
        If text = "" Then Return ""
        Select Case fieldName
            Case "ComponentType"
                Select Case text.ToLowerInvariant()
                    Case "basic" : Return "راتب"
                    Case "earning" : Return "إضافة"
                    Case "deduction" : Return "استقطاع"
                    Case "attendance" : Return "حضور"
                    Case "loan" : Return "قرض"
                    Case "tax" : Return "ضريبة"
                    Case "socialsecurity" : Return "ضمان اجتماعي"
                    Case "reimbursement" : Return "تعويض"
                    Case "net" : Return "صافي"
                End Select
            Case "ComponentDirection"
                Select Case text.ToLowerInvariant()
                    Case "info" : Return "معلومة"
                    Case "earning" : Return "إضافة"
                    Case "deduction" : Return "استقطاع"
                End Select
            Case "CalcMethod"
                Select Case text.ToLowerInvariant()
                    Case "fixed" : Return "مبلغ ثابت"
                    Case "rateofbase" : Return "نسبة من الراتب"
                    Case "quantityrate" : Return "كمية × سعر"
                End Select
            Case "CalcBaseMode"
                Select Case text.ToLowerInvariant()
                    Case "sourcesalary" : Return "مرتب المصدر"
                    Case "runningnet" : Return "الصافي قبل البند"
                    Case Else : Return "الراتب الدفتري"
                End Select
        End Select
        ' Blank or Nothing input has already returned an empty string, so this line sees only
        ' trimmed, non-empty text.
        Return text.Replace("BioTime", "البصمة").Replace("Velrato", "سيلا")
    End Function

    ''' <summary>
    ''' Field names with no Arabic caption keep their raw field name as the column header.
    ''' </summary>
    Private Function PayrollColumnCaption(fieldName As String) As String
        Select Case fieldName
            Case "EmployeeName" : Return "الموظف"
            Case "EmpBioID" : Return "كود البصمة"
            Case "ComponentCode" : Return "كود البند"
            Case "ComponentName" : Return "البند"
            Case "ComponentDirection" : Return "الاتجاه"
            Case "ComponentType" : Return "النوع"
            Case "CalcMethod" : Return "الحساب"
            Case "CalcBaseMode" : Return "أساس"
            Case "DefaultAmount" : Return "مبلغ"
            Case "DefaultRate" : Return "نسبة"
            Case "Amount" : Return "المبلغ"
            Case "Rate" : Return "النسبة"
            Case "Quantity" : Return "الكمية"
            Case "EffectiveAmount" : Return "المحتسب"
            Case "EffectiveRate" : Return "نسبة محتسبة"
            Case "DateFrom" : Return "من"
            Case "DateTo" : Return "إلى"
            Case "IsActive" : Return "الحالة"
            Case "ComponentNote" : Return "ملاحظة"
            Case Else : Return fieldName
        End Select
    End Function
End Class
