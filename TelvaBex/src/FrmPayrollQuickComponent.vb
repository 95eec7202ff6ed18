' Collects one manual payroll line (an earning or a deduction) for an employee in a dialog and
' exposes the result through read-only properties that the caller reads after a DialogResult of
' OK. Prepare must run first: it stores the salary figures, fills the type combo from the
' component-type table for the chosen direction, and applies the first type's defaults. Most
' properties look up the selected type's DataRow and fall back to direction-based constants when
' no type row is selected. UpdateSelectedTypeState copies the type's post mode, account and
' suggested amount into the editors, and UpdateAccountState then enables or clears the account
' fields to match the post mode.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Public Class FrmPayrollQuickComponent
    ''' <summary>
    ''' Requested direction; UpdateSelectedTypeState can overwrite it with the selected row's
    ''' direction, and Prepare sets it to empty for any value other than Earning or Deduction.
    ''' </summary>
    Private _direction As String = "Earning"
    Private _baseSalary As Decimal
    Private _sourceSalary As Decimal
    Private _runningNet As Decimal
    ''' <summary>
    ''' Rows behind the ComponentName items, matched by PayrollComponentTypeID in
    ''' SelectedComponentTypeRow.
    ''' </summary>
    Private _componentTypes As DataTable

    Public ReadOnly Property ComponentTitle As String
        Get
            ' Prefers the type row's name and falls back to typed text, so a free-text title with
            ' no matching row still passes the save check.
            Dim row = SelectedComponentTypeRow()
            If row IsNot Nothing Then
                Return Convert.ToString(row("ComponentName")).Trim()
            End If

            Return ComponentName.Text.Trim()
        End Get
    End Property

    Public ReadOnly Property PayrollComponentTypeID As Long
        Get
            Dim row = SelectedComponentTypeRow()
            If row Is Nothing Then Return 0
            Return SilaPayrollService.ToLong(row("PayrollComponentTypeID"))
        End Get
    End Property

    Public ReadOnly Property ComponentCode As String
        Get
            Dim row = SelectedComponentTypeRow()
            If row Is Nothing Then
                ' With no type row, the code is one of two fixed quick codes chosen by direction.
                Return If(ComponentDirection = "Deduction", "VELRATO_QUICK_DEDUCTION", "VELRATO_QUICK_EARNING")
            End If

            Return Convert.ToString(row("ComponentCode")).Trim()
        End Get
    End Property

    Public ReadOnly Property ComponentTypeText As String
        Get
            Dim row = SelectedComponentTypeRow()
            If row Is Nothing Then
                Return If(ComponentDirection = "Deduction", "Deduction", "Earning")
            End If

            Return Convert.ToString(row("ComponentType")).Trim()
        End Get
    End Property

    Public ReadOnly Property ComponentAmount As Decimal
        Get
            Return SilaPayrollService.ToDecimalSafe(Amount.Text)
        End Get
    End Property

    Public ReadOnly Property ComponentDirection As String
        Get
            Dim row = SelectedComponentTypeRow()
            ' A non-blank direction on the type row outranks _direction; otherwise any value other
            ' than Deduction, compared case-insensitively and including an empty string, reads as
            ' Earning.
            If row IsNot Nothing Then
                Dim rowDirection = Convert.ToString(row("ComponentDirection")).Trim()
                If rowDirection <> "" Then
                    Return rowDirection
                End If
            End If

            Return If(String.Equals(_direction, "Deduction", StringComparison.OrdinalIgnoreCase), "Deduction", "Earning")
        End Get
    End Property

    Public ReadOnly Property ComponentPostMode As String
        Get
            ' Only the separate-account caption maps to Account; any other PostMode text,
            ' including blank, maps to EmployeeNet.
            Return If(PostMode.Text.Trim() = "حساب مستقل", "Account", "EmployeeNet")
        End Get
    End Property

    Public ReadOnly Property SelectedTreeID As Long
        Get
            ' A tree ID in AccountTreeID wins; the row's account is only a fallback in Account
            ' mode, taken from CreditTreeID for deductions and from DebitTreeID otherwise.
            Dim treeID = SilaPayrollService.ToLong(AccountTreeID.Text)
            If treeID <> 0 Then Return treeID

            Dim row = SelectedComponentTypeRow()
            If row Is Nothing OrElse ComponentPostMode <> "Account" Then Return 0
            Return If(ComponentDirection = "Deduction", SilaPayrollService.ToLong(row("CreditTreeID")), SilaPayrollService.ToLong(row("DebitTreeID")))
        End Get
    End Property

    Public ReadOnly Property RequiresAccount As Integer
        Get
            Dim row = SelectedComponentTypeRow()
            If row Is Nothing Then
                Return If(ComponentPostMode = "Account", 1, 0)
            End If

            ' Account mode forces 1 even when the type row says 0; without a row the flag follows
            ' the post mode alone.
            If ComponentPostMode = "Account" Then Return 1
            Return CInt(SilaPayrollService.ToLong(row("RequiresAccount")))
        End Get
    End Property

    Public ReadOnly Property AffectsNet As Integer
        Get
            Dim row = SelectedComponentTypeRow()
            ' With no type row the line is treated as affecting net pay.
            If row Is Nothing Then Return 1
            Return CInt(SilaPayrollService.ToLong(row("AffectsNet")))
        End Get
    End Property

    Public ReadOnly Property ComponentNoteText As String
        Get
            Return ComponentNote.Text.Trim()
        End Get
    End Property

    Public Sub Prepare(employeeText As String, direction As String, Optional baseSalary As Decimal = 0D, Optional sourceSalary As Decimal = 0D, Optional runningNet As Decimal = 0D)
        If String.Equals(direction, "Deduction", StringComparison.OrdinalIgnoreCase) Then
            _direction = "Deduction"
        ElseIf String.Equals(direction, "Earning", StringComparison.OrdinalIgnoreCase) Then
            _direction = "Earning"
        Else
            _direction = ""
        End If

        _baseSalary = baseSalary
        ' Amounts within 0.001 of zero count as not supplied and cascade: base 5000 with source 0
        ' and net 0 gives source 5000 and net 5000, while a net of 4200 is kept.
        _sourceSalary = If(Math.Abs(sourceSalary) < 0.001D, baseSalary, sourceSalary)
        _runningNet = If(Math.Abs(runningNet) < 0.001D, _sourceSalary, runningNet)
        EmployeeName.Text = employeeText
        Me.Text = "إضافة بند"
        ' Loading the types before UpdateSelectedTypeState lets the first type's post mode,
        ' account and default amount fill the editors.
        LoadComponentTypes()
        UpdateSelectedTypeState()
    End Sub

    Private Sub FrmPayrollQuickComponent_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ApplyFormAlignment()
        ' Ensures ComponentPostMode reads a real selection before the account fields are enabled
        ' or cleared.
        If PostMode.SelectedIndex < 0 Then PostMode.SelectedIndex = 0
        ' Reloads only when Prepare has not already filled the combo, so a selection made in
        ' Prepare is not reset.
        If ComponentName.Properties.Items.Count = 0 Then LoadComponentTypes()
        UpdateSelectedTypeState()
    End Sub

    Private Sub ApplyFormAlignment()
        ApplyControlAlignment(Me)
    End Sub

    ''' <summary>
    ''' Recurses through child controls so labels and editors inside nested containers are centred
    ''' too.
    ''' </summary>
    Private Sub ApplyControlAlignment(parent As Control)
        If parent Is Nothing Then Exit Sub

        For Each ctrl As Control In parent.Controls
            Dim lbl As LabelControl = TryCast(ctrl, LabelControl)
            If lbl IsNot Nothing Then
                lbl.Appearance.Options.UseTextOptions = True
                lbl.Appearance.TextOptions.HAlignment = HorzAlignment.Center
                lbl.Appearance.TextOptions.VAlignment = VertAlignment.Center
            End If

            Dim edit As BaseEdit = TryCast(ctrl, BaseEdit)
            If edit IsNot Nothing Then
                edit.Properties.Appearance.Options.UseTextOptions = True
                edit.Properties.Appearance.TextOptions.HAlignment = HorzAlignment.Center
                edit.Properties.Appearance.TextOptions.VAlignment = VertAlignment.Center
            End If

            ApplyControlAlignment(ctrl)
        Next
    End Sub

    Private Sub PostMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles PostMode.SelectedIndexChanged
        UpdateAccountState()
    End Sub

    Private Sub ComponentName_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComponentName.SelectedIndexChanged
        UpdateSelectedTypeState()
    End Sub

    Private Sub LoadComponentTypes()
        ComponentName.Properties.Items.Clear()
        ' The table is fetched for the current _direction, which is empty when Prepare received an
        ' unknown direction.
        _componentTypes = SilaPayrollService.PayrollManualComponentTypesTable(_direction)
        If _componentTypes IsNot Nothing Then
            For Each row As DataRow In _componentTypes.Rows
                ComponentName.Properties.Items.Add(New FendaTraedAssetComboItem(SilaPayrollService.ToLong(row("PayrollComponentTypeID")).ToString(), Convert.ToString(row("ComponentName"))))
            Next
        End If

        If ComponentName.Properties.Items.Count > 0 Then
            ComponentName.SelectedIndex = 0
        Else
            ' With no types the combo keeps only a caption chosen by direction, so
            ' SelectedComponentTypeRow returns Nothing and every property uses its fallback.
            ComponentName.Text = If(_direction = "Deduction", "استقطاع", "إضافة")
        End If
    End Sub

    Private Function SelectedComponentTypeRow() As DataRow
        If _componentTypes Is Nothing Then Return Nothing

        ' Text typed into the combo is not a combo item, so it yields no row.
        Dim selectedItem = TryCast(ComponentName.SelectedItem, FendaTraedAssetComboItem)
        If selectedItem Is Nothing Then Return Nothing

        Dim typeID = SilaPayrollService.ToLong(selectedItem.Value)
        If typeID = 0 Then Return Nothing

        ' Linear scan by ID; the first matching row wins if IDs repeat.
        For Each row As DataRow In _componentTypes.Rows
            If SilaPayrollService.ToLong(row("PayrollComponentTypeID")) = typeID Then
                Return row
            End If
        Next
        Return Nothing
    End Function

    Private Sub UpdateSelectedTypeState()
        Dim row = SelectedComponentTypeRow()
        If row IsNot Nothing Then
            Dim rowDirection = Convert.ToString(row("ComponentDirection")).Trim()
            If rowDirection <> "" Then
                _direction = rowDirection
            End If

            ' Both Account and SeparateAccount, compared case-insensitively, select the
            ' separate-account caption; any other value selects the net caption.
            Dim postModeText = Convert.ToString(row("PostMode")).Trim()
            ' PostMode is set before the account block so that ComponentPostMode and the later
            ' UpdateAccountState see the new mode.
            If postModeText.Equals("Account", StringComparison.OrdinalIgnoreCase) OrElse postModeText.Equals("SeparateAccount", StringComparison.OrdinalIgnoreCase) Then
                PostMode.Text = "حساب مستقل"
            Else
                PostMode.Text = "ضمن الصافي"
            End If

            Dim treeID = If(ComponentDirection = "Deduction", SilaPayrollService.ToLong(row("CreditTreeID")), SilaPayrollService.ToLong(row("DebitTreeID")))
            If treeID <> 0 Then
                AccountTreeID.Text = treeID.ToString()
                ' A placeholder caption is written only when no account name is shown, so a name
                ' already picked is kept.
                If AccountName.Text.Trim() = "" Then AccountName.Text = "حساب معرف في نوع البند"
            Else
                AccountTreeID.Text = ""
                AccountName.Text = ""
            End If

            ApplySelectedTypeDefaultAmount(row)
        End If

        ' Runs even when no row is selected, and clears the account fields that the block set
        ' whenever the mode is not Account.
        UpdateAccountState()
    End Sub

    Private Sub ApplySelectedTypeDefaultAmount(row As DataRow)
        If row Is Nothing Then Exit Sub

        Dim calcMethod = Convert.ToString(row("CalcMethod")).Trim().ToLowerInvariant()
        ' Tables without a CalcBaseMode column fall back to BaseSalary.
        Dim baseMode = If(row.Table.Columns.Contains("CalcBaseMode"), Convert.ToString(row("CalcBaseMode")), "BaseSalary")
        Dim defaultAmount = SilaPayrollService.ToDecimalSafe(row("DefaultAmount"))
        Dim defaultRate = SilaPayrollService.ToDecimalSafe(row("DefaultRate"))
        Dim suggestedAmount As Decimal = 0D

        If calcMethod = "rateofbase" Then
            ' Only rateofbase goes through the shared calculation, using the stored base, source
            ' and running-net figures; every other method suggests DefaultAmount unchanged.
            suggestedAmount = SilaPayrollService.PayrollComponentCalculatedAmount(Convert.ToString(row("CalcMethod")), _baseSalary, 0D, 0D, 0D, defaultAmount, defaultRate, baseMode, _sourceSalary, _runningNet)
        ElseIf calcMethod = "quantityrate" Then
            suggestedAmount = defaultAmount
        Else
            suggestedAmount = defaultAmount
        End If

        ' A zero suggestion leaves the user's amount as is, and the format keeps up to three
        ' decimals, so 12.34567 shows as 12.346.
        If suggestedAmount <> 0D Then
            Amount.Text = suggestedAmount.ToString("0.###")
            ' The explanatory note is written only when the note is empty and a non-zero rate
            ' produced the amount.
            If ComponentNote.Text.Trim() = "" AndAlso calcMethod = "rateofbase" AndAlso defaultRate <> 0D Then
                ComponentNote.Text = "تم احتساب القيمة من النسبة الافتراضية " & defaultRate.ToString("0.######") & "% من الراتب الدفتري."
            End If
        End If
    End Sub

    Private Sub UpdateAccountState()
        Dim hasAccount = ComponentPostMode = "Account"
        AccountName.Enabled = hasAccount
        LblAccount.Enabled = hasAccount
        ' Leaving Account mode discards any picked account, so SelectedTreeID falls back to 0
        ' unless the mode is Account again.
        If Not hasAccount Then
            AccountName.Text = ""
            AccountTreeID.Text = ""
        End If
    End Sub

    Private Sub AccountName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles AccountName.ButtonClick
        ' The delete button reuses the Delete-key path so that both clear the name and the tree ID
        ' together.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            AccountName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
        Else
            PickAccount()
        End If
    End Sub

    Private Sub AccountName_KeyDown(sender As Object, e As KeyEventArgs) Handles AccountName.KeyDown
        If e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete Then
            AccountName.Text = ""
            AccountTreeID.Text = ""
        ElseIf e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            PickAccount()
        End If
    End Sub

    Private Sub PickAccount()
        ' Guards every entry path (button, Enter, arrow keys), so the picker never opens outside
        ' Account mode.
        If Not AccountName.Enabled Then Exit Sub

        Using form As New FrmSearchTree
        ' Limits the search to tree rows that no row in TblTree names as its parent.
        form.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
        form.ChildOnly = False
        form.PrepareForDialog(Nothing)
        form.ShowDialog()
        ' A TreeID of 0 means nothing was picked, and the current account stays.
        If form.TreeID <> 0 Then
            AccountTreeID.Text = form.TreeID.ToString()
            AccountName.Text = form.TreeName
        End If
        End Using
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' Checks run in a fixed order (title, positive amount, then account in Account mode), and
        ' focus moves to the first failing field.
        If ComponentTitle = "" Then
            XtraMessageBox.Show("الرجاء اختيار نوع البند.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ComponentName.Focus()
            Exit Sub
        End If

        If ComponentAmount <= 0D Then
            XtraMessageBox.Show("الرجاء إدخال قيمة أكبر من صفر.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Amount.Focus()
            Exit Sub
        End If

        If ComponentPostMode = "Account" AndAlso SelectedTreeID = 0 Then
            XtraMessageBox.Show("الرجاء اختيار الحساب المحاسبي للبند.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            AccountName.Focus()
            Exit Sub
        End If

        ' Setting OK lets the caller read the properties; the form applies nothing itself.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Amount_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Amount.KeyPress
        OBJ.AllowDicemal(sender, e, 3)
    End Sub
End Class
