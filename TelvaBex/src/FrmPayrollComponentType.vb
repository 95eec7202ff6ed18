' Maintains payroll component type records: it fills coded combo boxes with Arabic display items,
' lists every record in a read-only DevExpress grid from SilaPayrollService, and copies a
' double-clicked row into the editors. Save and delete go through the service, which returns error
' text; blank text means success, after which the grid reloads and the editors reset. The field
' _componentTypeId links these steps: 0 means a new record, and a loaded row's ID makes save and
' delete target that row. Each debit and credit account is a pair of a hidden ID textbox and a
' name combo, filled from a tree search dialog or cleared by key.
Imports System.Globalization

Public Class FrmPayrollComponentType
    ''' <summary>
    ''' Minimum grid column widths in pixels, chosen per column by IsPayrollNumericColumn:
    ''' numeric-looking fields get 70 and all others get 90.
    ''' </summary>
    Private Const PayrollTextColumnMinWidth As Integer = 90
    Private Const PayrollNumericColumnMinWidth As Integer = 70
    ''' <summary>
    ''' Zero while the editors hold a new record. LoadFocusedRow sets it from the grid row,
    ''' ClearInputs resets it, and save and delete pass it to the service.
    ''' </summary>
    Private _componentTypeId As Long

    Public Sub New()
        InitializeComponent()

        ' The lambda reads the field each time it is called, so SaveStatus always sees the
        ' currently loaded ID. It is formatted with the invariant culture, so no culture-specific
        ' digit grouping appears.
        SaveStatus.RecordIdentity =
            Function() As String
                Return _componentTypeId.ToString(CultureInfo.InvariantCulture)
            End Function
    End Sub

    ''' <summary>
    ''' The combos must be filled before ClearInputs, because ClearInputs selects default items by
    ''' their codes. LoadGrid runs last to show the existing records.
    ''' </summary>
    Private Sub FrmPayrollComponentType_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ApplyFormAlignment()
        ' Each item pairs a stored code with its Arabic caption. ComboText returns the code, so
        ' the code is what gets saved, while the caption is what the user sees.
        CmbSource.Properties.Items.AddRange({
            New FendaTraedAssetComboItem("Velrato", "سيلا"),
            New FendaTraedAssetComboItem("BioTime", "البصمة"),
            New FendaTraedAssetComboItem("Manual", "يدوي")
        })
        CmbType.Properties.Items.AddRange({
            New FendaTraedAssetComboItem("Basic", "راتب"),
            New FendaTraedAssetComboItem("Net", "صافي"),
            New FendaTraedAssetComboItem("Earning", "إضافة"),
            New FendaTraedAssetComboItem("Deduction", "استقطاع"),
            New FendaTraedAssetComboItem("Adjustment", "تسوية")
        })
        CmbDirection.Properties.Items.AddRange({
            New FendaTraedAssetComboItem("Info", "معلومة"),
            New FendaTraedAssetComboItem("Earning", "إضافة"),
            New FendaTraedAssetComboItem("Deduction", "استقطاع")
        })
        CmbCalcMethod.Properties.Items.AddRange({
            New FendaTraedAssetComboItem("Fixed", "مبلغ ثابت"),
            New FendaTraedAssetComboItem("RateOfBase", "نسبة من الراتب"),
            New FendaTraedAssetComboItem("QuantityRate", "كمية × سعر")
        })
        CmbCalcBaseMode.Properties.Items.AddRange({
            New FendaTraedAssetComboItem("BaseSalary", "الراتب الدفتري"),
            New FendaTraedAssetComboItem("SourceSalary", "مرتب المصدر"),
            New FendaTraedAssetComboItem("RunningNet", "الصافي قبل البند")
        })
        CmbPostMode.Properties.Items.AddRange({
            New FendaTraedAssetComboItem("EmployeeNet", "ضمن صافي الموظف"),
            New FendaTraedAssetComboItem("SeparateAccount", "حساب مستقل")
        })
        ClearInputs()
        LoadGrid()
    End Sub

    Private Sub ApplyFormAlignment()
        ApplyControlAlignment(Me)
    End Sub

    ''' <summary>
    ''' Walks the whole control tree depth-first, so labels and editors nested inside panels or
    ''' groups are centred too. The recursion also visits the children of labels and editors.
    ''' </summary>
    Private Sub ApplyControlAlignment(parent As Control)
        If parent Is Nothing Then Exit Sub
        For Each child As Control In parent.Controls
            Dim label = TryCast(child, DevExpress.XtraEditors.LabelControl)
            If label IsNot Nothing Then
                label.Appearance.Options.UseTextOptions = True
                label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            End If

            Dim editor = TryCast(child, DevExpress.XtraEditors.BaseEdit)
            If editor IsNot Nothing Then
                editor.Properties.Appearance.Options.UseTextOptions = True
                editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
                editor.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
            End If

            ApplyControlAlignment(child)
        Next
    End Sub

    ''' <summary>
    ''' The editors are reset inside the scope returned by SaveStatus.BeginLoading. ReportNew is
    ''' called only after that scope has been disposed.
    ''' </summary>
    Private Sub ClearInputs()
        Using SaveStatus.BeginLoading()
            _componentTypeId = 0
            TxtCode.Text = ""
            TxtName.Text = ""
            FendaTraedAssetUiSupport.SetComboValue(CmbSource, "Velrato")
            ' The direction is set after the type. If changing the type raises
            ' CmbType_SelectedIndexChanged, the explicit "Earning" direction set on the next line
            ' still wins.
            FendaTraedAssetUiSupport.SetComboValue(CmbType, "Earning")
            FendaTraedAssetUiSupport.SetComboValue(CmbDirection, "Earning")
            FendaTraedAssetUiSupport.SetComboValue(CmbCalcMethod, "Fixed")
            FendaTraedAssetUiSupport.SetComboValue(CmbCalcBaseMode, "BaseSalary")
            FendaTraedAssetUiSupport.SetComboValue(CmbPostMode, "EmployeeNet")
            TxtDefaultAmount.Text = "0"
            TxtDefaultRate.Text = "0"
            TxtDebitTreeID.Text = "0"
            TxtCreditTreeID.Text = "0"
            CmbDebitTreeName.Text = ""
            CmbCreditTreeName.Text = ""
            ' New records default to sort number 100 and to allowed manual entry, recurring,
            ' affecting net, and active.
            TxtSortNo.Text = "100"
            ChkRequiresAccount.Checked = False
            ChkManualAllowed.Checked = True
            ChkRecurring.Checked = True
            ChkAffectsNet.Checked = True
            ChkActive.Checked = True
            TxtNote.Text = ""
        End Using
        SaveStatus.ReportNew()
    End Sub

    ''' <summary>
    ''' Rebinds the grid to a fresh table from the service and then reapplies the layout, captions
    ''' and visibility to every column. It is called again after each refresh, save and delete.
    ''' </summary>
    Private Sub LoadGrid()
        Grid.DataSource = SilaPayrollService.PayrollComponentTypesAdminTable()
        View.OptionsBehavior.Editable = False
        ApplyGridViewLayout()
        For Each c As DevExpress.XtraGrid.Columns.GridColumn In View.Columns
            ApplyGridColumnLayout(c)
            c.Caption = PayrollColumnCaption(c.FieldName)
            ' These suffix checks are case-sensitive. For example, a field named "CreatedUser" is
            ' hidden, while "ComponentName" stays visible.
            If c.FieldName.EndsWith("User") OrElse c.FieldName.EndsWith("Date") OrElse c.FieldName.EndsWith("Time") OrElse c.FieldName = "Del" Then
                c.Visible = False
            End If
            If c.FieldName = "PayrollComponentTypeID" Then c.Visible = False
            If c.FieldName = "ComponentCode" Then c.Visible = False
            ' The account ID columns are hidden and also removed from the customization form, so
            ' the user cannot show them again. The DebitTreeName and CreditTreeName columns carry
            ' the same captions and stay visible.
            If c.FieldName = "DebitTreeID" OrElse c.FieldName = "CreditTreeID" Then
                c.Visible = False
                c.OptionsColumn.ShowInCustomizationForm = False
            End If
        Next
    End Sub

    Private Sub ApplyGridViewLayout()
        ' With auto width on, the columns share the grid width. The MinWidth set in
        ' ApplyGridColumnLayout stops narrow columns from shrinking below their floor, and the
        ' horizontal scrollbar appears only when the floors exceed the grid width.
        View.OptionsView.ColumnAutoWidth = True
        View.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.False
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

    ''' <summary>
    ''' Some appearance objects may be Nothing, so the guard keeps the loop in ApplyViewMiddleCenter
    ''' from failing. Word wrap is turned on together with centring.
    ''' </summary>
    Private Sub ApplyAppearanceMiddleCenter(appearance As DevExpress.Utils.AppearanceObject)
        If appearance Is Nothing Then Exit Sub
        appearance.Options.UseTextOptions = True
        appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
    End Sub

    ''' <summary>
    ''' Makes the column read-only and unfocusable, and centres and wraps both its cells and its
    ''' header. The width is raised only when it is below the floor: for example, a numeric column
    ''' 50 wide becomes 70, while one 120 wide is left unchanged.
    ''' </summary>
    Private Sub ApplyGridColumnLayout(column As DevExpress.XtraGrid.Columns.GridColumn)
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
        column.MinWidth = PayrollColumnMinWidth(column)
        If column.Width < column.MinWidth Then column.Width = column.MinWidth
    End Sub

    Private Function PayrollColumnMinWidth(column As DevExpress.XtraGrid.Columns.GridColumn) As Integer
        If column Is Nothing Then Return PayrollTextColumnMinWidth
        Return If(IsPayrollNumericColumn(column.FieldName), PayrollNumericColumnMinWidth, PayrollTextColumnMinWidth)
    End Function

    ''' <summary>
    ''' Classifies a field from its lowercased, trimmed name: a suffix "id" or any listed substring
    ''' makes it numeric. For example, "DefaultAmount" gives "defaultamount", which contains
    ''' "amount", so its width floor is 70. "AffectsNet" also matches through "net", while
    ''' "ComponentName" matches nothing and gets 90.
    ''' </summary>
    Private Function IsPayrollNumericColumn(fieldName As String) As Boolean
        Dim name = If(fieldName, "").Trim.ToLowerInvariant
        If name = "" Then Return False
        If name.EndsWith("id") Then Return True
        If name.Contains("amount") OrElse name.Contains("rate") OrElse name.Contains("salary") Then Return True
        If name.Contains("quantity") OrElse name.Contains("total") OrElse name.Contains("net") Then Return True
        If name.Contains("increase") OrElse name.Contains("deduction") OrElse name.Contains("balance") Then Return True
        If name.Contains("minutes") OrElse name.Contains("hours") OrElse name.Contains("days") OrElse name.Contains("count") Then Return True
        Return name = "sortno"
    End Function

    ''' <summary>
    ''' Copies the focused grid row into the editors inside the loading scope. When no DataRowView
    ''' is focused, Exit Sub still disposes the scope but skips ReportLoaded, and the editors and
    ''' _componentTypeId keep their previous values.
    ''' </summary>
    Private Sub LoadFocusedRow()
        Using SaveStatus.BeginLoading()
            Dim row = TryCast(View.GetFocusedRow, DataRowView)
            If row Is Nothing Then Exit Sub
            _componentTypeId = SilaPayrollService.ToLong(row("PayrollComponentTypeID"))
            TxtCode.Text = Convert.ToString(row("ComponentCode"))
            TxtName.Text = Convert.ToString(row("ComponentName"))
            FendaTraedAssetUiSupport.SetComboValue(CmbSource, Convert.ToString(row("ComponentSource")))
            FendaTraedAssetUiSupport.SetComboValue(CmbType, Convert.ToString(row("ComponentType")))
            FendaTraedAssetUiSupport.SetComboValue(CmbDirection, Convert.ToString(row("ComponentDirection")))
            FendaTraedAssetUiSupport.SetComboValue(CmbCalcMethod, Convert.ToString(row("CalcMethod")))
            FendaTraedAssetUiSupport.SetComboValue(CmbCalcBaseMode, Convert.ToString(row("CalcBaseMode")))
            FendaTraedAssetUiSupport.SetComboValue(CmbPostMode, Convert.ToString(row("PostMode")))
            ' "0.###" keeps at most three decimals and drops trailing zeros, so 1250.5000 shows as
            ' "1250.5"; the rate keeps six, so 0.1234567 shows as "0.123457". Both use the current
            ' culture's decimal separator.
            TxtDefaultAmount.Text = SilaPayrollService.ToDecimalSafe(row("DefaultAmount")).ToString("0.###")
            TxtDefaultRate.Text = SilaPayrollService.ToDecimalSafe(row("DefaultRate")).ToString("0.######")
            TxtDebitTreeID.Text = SilaPayrollService.ToLong(row("DebitTreeID")).ToString
            TxtCreditTreeID.Text = SilaPayrollService.ToLong(row("CreditTreeID")).ToString
            ' The account names go through RowText, which tolerates a missing column. Every other
            ' field is read directly, so those columns must exist in the table.
            CmbDebitTreeName.Text = RowText(row, "DebitTreeName")
            CmbCreditTreeName.Text = RowText(row, "CreditTreeName")
            TxtSortNo.Text = SilaPayrollService.ToLong(row("SortNo")).ToString
            ' The flags are stored as numbers: any non-zero value checks the box, and 0 clears it.
            ChkRequiresAccount.Checked = SilaPayrollService.ToLong(row("RequiresAccount")) <> 0
            ChkManualAllowed.Checked = SilaPayrollService.ToLong(row("IsManualAllowed")) <> 0
            ChkRecurring.Checked = SilaPayrollService.ToLong(row("IsRecurring")) <> 0
            ChkAffectsNet.Checked = SilaPayrollService.ToLong(row("AffectsNet")) <> 0
            ChkActive.Checked = SilaPayrollService.ToLong(row("IsActive")) <> 0
            TxtNote.Text = Convert.ToString(row("TypeNote"))
        End Using
        SaveStatus.ReportLoaded()
    End Sub

    Private Sub BtnNew_Click(sender As Object, e As EventArgs) Handles BtnNew.Click
        ClearInputs()
    End Sub

    Private Sub BtnRefresh_Click(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        LoadGrid()
    End Sub

    ''' <summary>
    ''' Asks the service for the direction that fits the selected type code and applies it. A blank
    ''' answer leaves the current direction unchanged, so the user's choice survives for types with
    ''' no default.
    ''' </summary>
    Private Sub CmbType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CmbType.SelectedIndexChanged
        Dim defaultDirection = SilaPayrollService.PayrollComponentDefaultDirection(FendaTraedAssetUiSupport.ComboText(CmbType))
        If defaultDirection.Trim <> "" Then
            FendaTraedAssetUiSupport.SetComboValue(CmbDirection, defaultDirection)
        End If
    End Sub

    ''' <summary>
    ''' The token from BeginOperation is handed back to ReportSaved only on success. The combos
    ''' contribute their stored codes, not their Arabic captions.
    ''' </summary>
    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        Dim operation = SaveStatus.BeginOperation()
        Dim error_text = SilaPayrollService.SavePayrollComponentType(_componentTypeId, TxtCode.Text, TxtName.Text,
                                                                    FendaTraedAssetUiSupport.ComboText(CmbSource),
                                                                    FendaTraedAssetUiSupport.ComboText(CmbType),
                                                                    FendaTraedAssetUiSupport.ComboText(CmbDirection),
                                                                    FendaTraedAssetUiSupport.ComboText(CmbCalcMethod),
                                                                    FendaTraedAssetUiSupport.ComboText(CmbCalcBaseMode),
                                                                    DecValue(TxtDefaultAmount), DecValue(TxtDefaultRate),
                                                                    LongValue(TxtDebitTreeID), LongValue(TxtCreditTreeID),
                                                                    ChkRequiresAccount.Checked, ChkManualAllowed.Checked,
                                                                    ChkRecurring.Checked, ChkAffectsNet.Checked,
                                                                    FendaTraedAssetUiSupport.ComboText(CmbPostMode),
                                                                    ChkActive.Checked, CInt(LongValue(TxtSortNo)),
                                                                    TxtNote.Text)
        ' Any non-blank text counts as a failure. The form then returns without reloading or
        ' clearing, so the user's inputs and _componentTypeId are kept for another attempt.
        If error_text.Trim <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure(
                "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                error_text,
                "FrmPayrollComponentType.BtnSave_Click",
                Me,
                MessageBoxIcon.Warning)
            Exit Sub
        End If

        SaveStatus.ReportSaved(operation, "تم الحفظ")
        ' The grid is reloaded before the editors are cleared, so the saved record is visible and
        ' the editors are ready for a new entry.
        LoadGrid()
        ClearInputs()
    End Sub

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        ' When no record is loaded, the focused grid row is loaded first, which also fills the
        ' editors. If there is still no ID, for example because no row is focused, nothing is
        ' deleted.
        If _componentTypeId = 0 Then LoadFocusedRow()
        ' Any dialog result other than No counts as confirmation.
        If _componentTypeId <> 0 AndAlso DevExpress.XtraEditors.XtraMessageBox.Show("حذف بند المرتبات المحدد؟", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.No Then
            Dim error_text = SilaPayrollService.DeletePayrollComponentType(_componentTypeId)
            If error_text.Trim <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure(
                    "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                    error_text,
                    "FrmPayrollComponentType.BtnDelete_Click",
                    Me,
                    MessageBoxIcon.Warning)
                Exit Sub
            End If

            LoadGrid()
            ClearInputs()
        End If
    End Sub

    Private Sub View_DoubleClick(sender As Object, e As EventArgs) Handles View.DoubleClick
        LoadFocusedRow()
    End Sub

    ''' <summary>
    ''' The delete button is sent through the KeyDown handler as a synthetic Delete key, which
    ''' clears both the ID and the name. Any other button opens the tree picker for the matching ID
    ''' box.
    ''' </summary>
    Private Sub AccountName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles CmbDebitTreeName.ButtonClick, CmbCreditTreeName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            AccountName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Dim combo = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If combo IsNot Nothing Then PickTree(AccountIdEditor(combo), combo)
    End Sub

    Private Sub AccountName_KeyDown(sender As Object, e As KeyEventArgs) Handles CmbDebitTreeName.KeyDown, CmbCreditTreeName.KeyDown
        Dim combo = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If combo IsNot Nothing Then HandleAccountEditorKeyDown(AccountIdEditor(combo), combo, e)
    End Sub

    ''' <summary>
    ''' Links each name combo to its hidden ID box. For any other control it returns Nothing, which
    ''' makes PickTree exit without opening the dialog.
    ''' </summary>
    Private Function AccountIdEditor(nameEdit As DevExpress.XtraEditors.ComboBoxEdit) As DevExpress.XtraEditors.TextEdit
        If nameEdit Is CmbDebitTreeName Then Return TxtDebitTreeID
        If nameEdit Is CmbCreditTreeName Then Return TxtCreditTreeID
        Return Nothing
    End Function

    Private Sub PickTree(target As DevExpress.XtraEditors.TextEdit, nameEdit As DevExpress.XtraEditors.ComboBoxEdit)
        If target Is Nothing OrElse nameEdit Is Nothing Then Exit Sub
        ' The condition excludes every TreeID that appears as some row's TreeParentID, so only
        ' leaf accounts can be chosen.
        Using search As New FrmSearchTree With {
            .SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)",
            .ChildOnly = False
        }
        search.PrepareForDialog(Nothing)
        search.ShowDialog()
        ' A TreeID of 0 after the dialog closes means nothing was picked, and the current account
        ' is left unchanged.
        If search.TreeID <> 0 Then SetAccountEditor(target, nameEdit, search.TreeID, search.TreeName)
        End Using
    End Sub

    Private Sub SetAccountEditor(idEdit As DevExpress.XtraEditors.TextEdit, nameEdit As DevExpress.XtraEditors.ComboBoxEdit, treeId As Long, treeName As String)
        If idEdit IsNot Nothing Then idEdit.Text = treeId.ToString
        ' A zero ID blanks the name, so the ID box and the name never disagree about an empty
        ' account.
        If nameEdit IsNot Nothing Then nameEdit.Text = If(treeId = 0, "", If(treeName, "").Trim)
    End Sub

    Private Sub ClearAccountEditor(idEdit As DevExpress.XtraEditors.TextEdit, nameEdit As DevExpress.XtraEditors.ComboBoxEdit)
        If idEdit IsNot Nothing Then idEdit.Text = "0"
        If nameEdit IsNot Nothing Then nameEdit.Text = ""
    End Sub

    ''' <summary>
    ''' Enter opens the picker only when the name is blank, while Up and Down always open it.
    ''' Backspace and Delete clear the whole account, both ID and name, instead of editing the text.
    ''' </summary>
    Private Sub HandleAccountEditorKeyDown(idEdit As DevExpress.XtraEditors.TextEdit, nameEdit As DevExpress.XtraEditors.ComboBoxEdit, e As KeyEventArgs)
        If nameEdit Is Nothing OrElse e Is Nothing Then Exit Sub
        If (e.KeyCode = Keys.Enter AndAlso nameEdit.Text.Trim = "") OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            PickTree(idEdit, nameEdit)
            e.Handled = True
        ElseIf e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            ClearAccountEditor(idEdit, nameEdit)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Returns "" when the row or its column is missing. Convert.ToString also turns DBNull into
    ''' "", so an absent name shows as empty.
    ''' </summary>
    Private Function RowText(row As DataRowView, fieldName As String) As String
        If row Is Nothing OrElse row.Row Is Nothing OrElse row.Row.Table Is Nothing OrElse Not row.Row.Table.Columns.Contains(fieldName) Then Return ""
        Return Convert.ToString(row(fieldName))
    End Function

    Private Function DecValue(edit As DevExpress.XtraEditors.TextEdit) As Decimal
        Return SilaPayrollService.ToDecimalSafe(edit.Text)
    End Function

    Private Function LongValue(edit As DevExpress.XtraEditors.TextEdit) As Long
        Return SilaPayrollService.ToLong(edit.Text)
    End Function

    ''' <summary>
    ''' Changes only the shown text, while the cell value keeps the stored code. Null and DBNull
    ''' cells keep their default text, and any non-zero flag displays as "نعم".
    ''' </summary>
    Private Sub View_CustomColumnDisplayText(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles View.CustomColumnDisplayText
        If e Is Nothing OrElse e.Column Is Nothing OrElse e.Value Is Nothing OrElse IsDBNull(e.Value) Then Exit Sub
        Select Case e.Column.FieldName
            Case "ComponentSource", "ComponentType", "ComponentDirection", "CalcMethod", "CalcBaseMode", "PostMode", "ComponentName", "TypeNote"
                e.DisplayText = TranslatePayrollValue(e.Column.FieldName, Convert.ToString(e.Value))
            Case "RequiresAccount", "IsManualAllowed", "IsRecurring", "AffectsNet", "IsActive"
                e.DisplayText = If(SilaPayrollService.ToLong(e.Value) <> 0, "نعم", "لا")
        End Select
    End Sub

    ''' <summary>
    ''' Matching ignores case and surrounding spaces, so "RATEOFBASE " still maps to the rate
    ''' caption. "formula" is translated for display even though no combo offers it. For
    ''' CalcBaseMode, any unknown non-blank code shows the base-salary caption instead of falling
    ''' through.
    ''' </summary>
    Private Function TranslatePayrollValue(fieldName As String, value As String) As String
        If value Is Nothing Then Return ""
        Dim text = value.Trim
        If text = "" Then Return ""
        Select Case fieldName
            Case "ComponentSource"
                Select Case text.ToLowerInvariant
                    Case "velrato"
                        Return "سيلا"
                    Case "biotime"
                        Return "البصمة"
                    Case "manual"
                        Return "يدوي"
                    Case "formula"
                        Return "معادلة"
                End Select
            Case "ComponentType"
                Select Case text.ToLowerInvariant
                    Case "basic"
                        Return "راتب"
                    Case "net"
                        Return "صافي"
                    Case "earning"
                        Return "إضافة"
                    Case "deduction"
                        Return "استقطاع"
                    Case "adjustment"
                        Return "تسوية"
                End Select
            Case "ComponentDirection"
                Select Case text.ToLowerInvariant
                    Case "info"
                        Return "معلومة"
                    Case "earning"
                        Return "إضافة"
                    Case "deduction"
                        Return "استقطاع"
                End Select
            Case "CalcMethod"
                Select Case text.ToLowerInvariant
                    Case "fixed"
                        Return "مبلغ ثابت"
                    Case "rateofbase"
                        Return "نسبة من الراتب"
                    Case "quantityrate"
                        Return "كمية × سعر"
                End Select
            Case "CalcBaseMode"
                Select Case text.ToLowerInvariant
                    Case "sourcesalary"
                        Return "مرتب المصدر"
                    Case "runningnet"
                        Return "الصافي قبل البند"
                    Case Else
                        Return "الراتب الدفتري"
                End Select
            Case "PostMode"
                Select Case text.ToLowerInvariant
                    Case "employeenet"
                        Return "ضمن صافي الموظف"
                    Case "separateaccount"
                        Return "حساب مستقل"
                End Select
        End Select
        ' Names, notes and unmatched codes fall through to here. These are substring replacements,
        ' so a name containing "Velrato" or "BioTime" is shown with those words replaced in place.
        Return text.Replace("BioTime", "البصمة").Replace("Velrato", "سيلا")
    End Function

    ''' <summary>
    ''' The ID and name columns for each account share one caption, but the ID columns are hidden by
    ''' LoadGrid. Fields not listed here show their raw field name.
    ''' </summary>
    Private Function PayrollColumnCaption(fieldName As String) As String
        Select Case fieldName
            Case "ComponentCode" : Return "كود البند"
            Case "ComponentName" : Return "البند"
            Case "ComponentSource" : Return "المصدر"
            Case "ComponentType" : Return "النوع"
            Case "ComponentDirection" : Return "الاتجاه"
            Case "DebitTreeID" : Return "حساب مدين"
            Case "CreditTreeID" : Return "حساب دائن"
            Case "DebitTreeName" : Return "حساب مدين"
            Case "CreditTreeName" : Return "حساب دائن"
            Case "RequiresAccount" : Return "حساب"
            Case "CalcMethod" : Return "الحساب"
            Case "CalcBaseMode" : Return "أساس"
            Case "DefaultAmount" : Return "مبلغ"
            Case "DefaultRate" : Return "نسبة"
            Case "IsManualAllowed" : Return "يسمح يدوي"
            Case "IsRecurring" : Return "متكرر"
            Case "AffectsNet" : Return "يؤثر"
            Case "PostMode" : Return "الترحيل"
            Case "IsActive" : Return "نشط"
            Case "SortNo" : Return "ترتيب"
            Case "TypeNote" : Return "ملاحظة"
            Case Else : Return fieldName
        End Select
    End Function
End Class
