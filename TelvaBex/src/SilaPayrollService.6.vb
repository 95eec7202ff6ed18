' Keeps the payroll component catalogue and each employee's recurring components in the database,
' and derives an effective rate and amount for rows of employee components. Every save and delete
' routine first calls EnsurePayrollSchemaReady(True). Each one then checks its input in a fixed
' order and returns a message string at the first failure; otherwise it returns whatever
' OBJ.SqlCommand returns. Rows are never physically removed: a delete sets IsActive=0 or Del=1,
' and every duplicate or lookup query skips rows with Del=1.
Imports System.Data.SqlClient

Partial Public Module SilaPayrollService
    ''' <summary>
    ''' Trims the text, lowercases it and matches it against alias lists, treating null as empty.
    ''' Anything unrecognised, including empty, becomes "BaseSalary"; for example, " BioTime "
    ''' becomes "biotime" and maps to "SourceSalary".
    ''' </summary>
    Public Function NormalizePayrollCalcBaseMode(calcBaseMode As String) As String
        Select Case (If(calcBaseMode, "")).Trim().ToLowerInvariant()
            Case "sourcesalary", "source", "biotime", "sourcepay"
                Return "SourceSalary"
            Case "runningnet", "netbefore", "currentnet", "afternet"
                Return "RunningNet"
            Case Else
                Return "BaseSalary"
        End Select
    End Function

    ''' <summary>
    ''' Adds the EffectiveRate and EffectiveAmount columns if they are missing, then fills them on
    ''' every row. The table must already have DefaultRate, Rate, CalcMethod, BaseSalary, Amount,
    ''' Quantity and DefaultAmount, or row access fails; a null table is ignored.
    ''' </summary>
    Private Sub FillPayrollEmployeeComponentCalculatedColumns(dt As DataTable)
        If dt Is Nothing Then Exit Sub
        If Not dt.Columns.Contains("EffectiveAmount") Then dt.Columns.Add("EffectiveAmount", GetType(Decimal))
        If Not dt.Columns.Contains("EffectiveRate") Then dt.Columns.Add("EffectiveRate", GetType(Decimal))

        For Each row As DataRow In dt.Rows
            Dim defaultRate As Decimal = ToDecimalSafe(row("DefaultRate"))
            Dim employeeRate As Decimal = ToDecimalSafe(row("Rate"))
            ' An employee rate whose magnitude is below 0.000001 counts as unset and falls back to
            ' the type default. For example, Rate 0 with DefaultRate 5 gives 5, while Rate -2 is
            ' kept.
            Dim effectiveRate As Decimal = If(Math.Abs(employeeRate) < 0.000001D, defaultRate, employeeRate)
            row("EffectiveRate") = effectiveRate
            ' The raw employee rate is passed here, not effectiveRate, together with the defaults.
            ' CalcBaseMode falls back to "BaseSalary" only when the column is absent, not when its
            ' value is empty.
            row("EffectiveAmount") = PayrollComponentCalculatedAmount(
                Convert.ToString(row("CalcMethod")),
                ToDecimalSafe(row("BaseSalary")),
                ToDecimalSafe(row("Amount")),
                employeeRate,
                ToDecimalSafe(row("Quantity")),
                ToDecimalSafe(row("DefaultAmount")),
                defaultRate,
                If(dt.Columns.Contains("CalcBaseMode"), Convert.ToString(row("CalcBaseMode")), "BaseSalary"),
                0D,
                0D)
        Next
    End Sub

    ''' <summary>
    ''' Trims code and name, fills defaults, normalises the calc fields and rejects a duplicate
    ''' code. It inserts when componentTypeId is 0 and otherwise updates that row.
    ''' </summary>
    Public Function SavePayrollComponentType(componentTypeId As Long, code As String, name As String, source As String, componentType As String, direction As String, calcMethod As String, calcBaseMode As String, defaultAmount As Decimal, defaultRate As Decimal, debitTreeId As Long, creditTreeId As Long, requiresAccount As Boolean, isManualAllowed As Boolean, isRecurring As Boolean, affectsNet As Boolean, postMode As String, isActive As Boolean, sortNo As Integer, note As String) As String
        If Not EnsurePayrollSchemaReady(True) Then Return "لم يتم تجهيز جداول المرتبات."
        code = If(code, "").Trim()
        name = If(name, "").Trim()
        If code = "" Then Return "كود بند المرتبات مطلوب."
        If name = "" Then Return "اسم بند المرتبات مطلوب."

        ' In VB, = "" is also true for Nothing, so null arguments take these defaults too.
        ' Direction is derived after componentType is defaulted, so this order matters.
        If componentType = "" Then componentType = "Earning"
        If direction = "" Then direction = PayrollComponentDefaultDirection(componentType)
        If source = "" Then source = "Sila"
        calcMethod = NormalizePayrollCalcMethod(calcMethod)
        calcBaseMode = NormalizePayrollCalcBaseMode(calcBaseMode)
        If postMode = "" Then postMode = "EmployeeNet"
        ' Only the "Account" alias is rewritten, matched case-insensitively; any other postMode is
        ' stored as given.
        If String.Equals(postMode, "Account", StringComparison.OrdinalIgnoreCase) Then postMode = "SeparateAccount"
        ' These three codes always get AffectsNet=0, whatever the caller passed.
        If String.Equals(code, "SILA_BASE", StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(code, "BT_NET", StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(code, "BT_ATTENDANCE", StringComparison.OrdinalIgnoreCase) Then affectsNet = False

        ' Soft-deleted rows do not count as duplicates. On edit, the row's own ID is excluded, so
        ' saving an unchanged code does not collide with itself.
        Dim sqlCheck As String = "SELECT TOP(1) PayrollComponentTypeID FROM TblPayrollComponentType WHERE ComponentCode=" & SqlText(code) & " AND ISNULL(Del,0)<>1"
        If componentTypeId <> 0 Then sqlCheck &= " AND PayrollComponentTypeID<>" & componentTypeId
        If OBJ.CheckRecordExsist(sqlCheck) Then Return "يوجد بند مرتبات بنفس الكود."

        ' The time is formatted with the invariant culture as HH:mm:ss and stored apart from the
        ' date, which comes from SqlDate(Date.Today).
        Dim t As String = DateTime.Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        If componentTypeId = 0 Then
            ' A new row starts with Del=0, and each Boolean is written as 1 or 0.
            Dim s As String = "INSERT INTO TblPayrollComponentType(ComponentCode, ComponentName, ComponentSource, ComponentType, ComponentDirection, DebitTreeID, CreditTreeID, RequiresAccount, CalcMethod, CalcBaseMode, DefaultAmount, DefaultRate, IsManualAllowed, IsRecurring, AffectsNet, PostMode, IsActive, SortNo, TypeNote, SaveUser, SaveDate, SaveTime, Del) " &
            "VALUES(" & SqlText(code) & ", " & SqlText(name) & ", " & SqlText(source) & ", " & SqlText(componentType) & ", " & SqlText(direction) & ", " & debitTreeId & ", " & creditTreeId & ", " & If(requiresAccount, 1, 0) & ", " & SqlText(calcMethod) & ", " & SqlText(calcBaseMode) & ", " & SqlNumber(defaultAmount) & ", " & SqlNumber(defaultRate) & ", " & If(isManualAllowed, 1, 0) & ", " & If(isRecurring, 1, 0) & ", " & If(affectsNet, 1, 0) & ", " & SqlText(postMode) & ", " & If(isActive, 1, 0) & ", " & sortNo & ", " & SqlText(note) & ", " & ToLong(User) & ", " & SqlDate(Date.Today) & ", '" & t & "', 0)"
            Return OBJ.SqlCommand(s, False)
        End If

        ' The update rewrites every definition column, including ComponentCode, and stamps the
        ' Edit* columns; the Save* columns stay unchanged.
        Dim su As String = "UPDATE TblPayrollComponentType SET " &
            "ComponentCode=" & SqlText(code) & ", " &
            "ComponentName=" & SqlText(name) & ", " &
            "ComponentSource=" & SqlText(source) & ", " &
            "ComponentType=" & SqlText(componentType) & ", " &
            "ComponentDirection=" & SqlText(direction) & ", " &
            "DebitTreeID=" & debitTreeId & ", " &
            "CreditTreeID=" & creditTreeId & ", " &
            "RequiresAccount=" & If(requiresAccount, 1, 0) & ", " &
            "CalcMethod=" & SqlText(calcMethod) & ", CalcBaseMode=" & SqlText(calcBaseMode) & ", " &
            "DefaultAmount=" & SqlNumber(defaultAmount) & ", " &
            "DefaultRate=" & SqlNumber(defaultRate) & ", " &
            "IsManualAllowed=" & If(isManualAllowed, 1, 0) & ", " &
            "IsRecurring=" & If(isRecurring, 1, 0) & ", " &
            "AffectsNet=" & If(affectsNet, 1, 0) & ", " &
            "PostMode=" & SqlText(postMode) & ", " &
            "IsActive=" & If(isActive, 1, 0) & ", SortNo=" & sortNo & ", TypeNote=" & SqlText(note) & ", " &
            "EditUser=" & ToLong(User) & ", EditDate=" & SqlDate(Date.Today) & ", EditTime='" & t & "' WHERE PayrollComponentTypeID=" & componentTypeId
        Return OBJ.SqlCommand(su, False)
    End Function

    ''' <summary>
    ''' If any non-deleted TblPayrollComponent or TblPayrollEmployeeComponent row still references
    ''' the type, it is only deactivated so those references keep resolving. Otherwise it is
    ''' soft-deleted with Del=1.
    ''' </summary>
    Public Function DeletePayrollComponentType(componentTypeId As Long) As String
        If Not EnsurePayrollSchemaReady(True) Then Return "لم يتم تجهيز جداول المرتبات."
        If componentTypeId = 0 Then Return "لم يتم اختيار بند مرتبات."
        Dim t As String = DateTime.Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        Dim used As Boolean = OBJ.CheckRecordExsist("SELECT TOP(1) PayrollComponentID FROM TblPayrollComponent WHERE PayrollComponentTypeID=" & componentTypeId & " AND ISNULL(Del,0)<>1")
        Dim assigned As Boolean = OBJ.CheckRecordExsist("SELECT TOP(1) EmployeeComponentID FROM TblPayrollEmployeeComponent WHERE PayrollComponentTypeID=" & componentTypeId & " AND ISNULL(Del,0)<>1")
        If used OrElse assigned Then
            Return OBJ.SqlCommand("UPDATE TblPayrollComponentType SET IsActive=0, EditUser=" & ToLong(User) & ", EditDate=" & SqlDate(Date.Today) & ", EditTime='" & t & "' WHERE PayrollComponentTypeID=" & componentTypeId, False)
        End If
        Return OBJ.SqlCommand("UPDATE TblPayrollComponentType SET Del=1, EditUser=" & ToLong(User) & ", EditDate=" & SqlDate(Date.Today) & ", EditTime='" & t & "' WHERE PayrollComponentTypeID=" & componentTypeId, False)
    End Function

    ''' <summary>
    ''' Validates the employee, the type, the date range, the type's flags and the computed value,
    ''' in that order, before inserting or updating. The stored Amount, Rate and Quantity are the
    ''' raw arguments; the computed value is used only for the check.
    ''' </summary>
    Public Function SavePayrollEmployeeComponent(employeeComponentId As Long, treeId As Long, componentTypeId As Long, amount As Decimal, rate As Decimal, quantity As Decimal, dateFrom As Date?, dateTo As Date?, isActive As Boolean, note As String) As String
        If Not EnsurePayrollSchemaReady(True) Then Return "لم يتم تجهيز جداول المرتبات."
        If treeId = 0 Then Return "يجب اختيار الموظف."
        If componentTypeId = 0 Then Return "يجب اختيار بند المرتبات."
        ' The range is checked only when both ends are given, so open-ended periods pass. Only the
        ' date parts are compared, so a start and end on the same day is valid.
        If dateFrom.HasValue AndAlso dateTo.HasValue AndAlso dateFrom.Value.Date > dateTo.Value.Date Then Return "فترة بند الموظف غير صحيحة."

        ' ISNULL supplies fallbacks: a missing CalcMethod reads as Fixed, a missing CalcBaseMode
        ' as BaseSalary, amounts as 0, and a null IsActive as active.
        Dim typeTable = OBJ.GetDataTable("
SELECT TOP(1)
    PayrollComponentTypeID,
    ISNULL(ComponentCode,N'') AS ComponentCode,
    ISNULL(ComponentName,N'') AS ComponentName,
    ISNULL(ComponentSource,N'') AS ComponentSource,
    ISNULL(ComponentDirection,N'') AS ComponentDirection,
    ISNULL(CalcMethod,N'Fixed') AS CalcMethod,
    ISNULL(CalcBaseMode,N'BaseSalary') AS CalcBaseMode,
    ISNULL(DefaultAmount,0) AS DefaultAmount,
    ISNULL(DefaultRate,0) AS DefaultRate,
    ISNULL(IsRecurring,0) AS IsRecurring,
    ISNULL(IsActive,1) AS IsActive
FROM TblPayrollComponentType
WHERE PayrollComponentTypeID=" & componentTypeId & " AND ISNULL(Del,0)<>1")
        If typeTable Is Nothing OrElse typeTable.Rows.Count = 0 Then Return "بند المرتبات المحدد غير موجود."
        Dim typeRow = typeTable.Rows(0)
        If ToLong(typeRow("IsActive")) = 0 Then Return "بند المرتبات المحدد غير نشط."
        ' Types whose source is BioTime, compared trimmed and case-insensitively, are refused as
        ' employee components.
        If String.Equals(Convert.ToString(typeRow("ComponentSource")).Trim(), "BioTime", StringComparison.OrdinalIgnoreCase) Then
            Return "لا يمكن استخدام بنود البصمة كبنود موظفين."
        End If
        Dim componentCode As String = Convert.ToString(typeRow("ComponentCode")).Trim()
        ' These six system codes are refused. The list includes the three whose AffectsNet is
        ' forced off in SavePayrollComponentType.
        If String.Equals(componentCode, "SILA_BASE", StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(componentCode, "BT_NET", StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(componentCode, "BT_ATTENDANCE", StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(componentCode, "SILA_NET_ADJUSTMENT", StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(componentCode, "SILA_BIOTIME_DIFF_REVENUE", StringComparison.OrdinalIgnoreCase) _
            OrElse String.Equals(componentCode, "SILA_BIOTIME_DIFF_EXPENSE", StringComparison.OrdinalIgnoreCase) Then
            Return "هذا بند نظامي ولا يستخدم كبند موظف."
        End If
        ' Only types flagged IsRecurring can be assigned to an employee.
        If ToLong(typeRow("IsRecurring")) = 0 Then Return "هذا البند غير مفعّل كبند موظف متكرر. راجع تعريف بند المرتبات."
        Dim componentDirection As String = Convert.ToString(typeRow("ComponentDirection")).Trim()
        ' The direction must be Earning or Deduction, compared case-insensitively after trimming;
        ' any other direction, including empty, is refused.
        If Not String.Equals(componentDirection, "Earning", StringComparison.OrdinalIgnoreCase) _
            AndAlso Not String.Equals(componentDirection, "Deduction", StringComparison.OrdinalIgnoreCase) Then
            Return "بنود الموظفين يجب أن تكون إضافة أو استقطاع."
        End If
        ' The employee's base salary comes from TblTree through EffectivePayrollSalarySql("") and
        ' feeds EmployeeComponentConfiguredAmount. A result whose magnitude is below 0.001 is
        ' refused, so 0.0005 fails while -5 passes this check.
        Dim employeeBaseSalary As Decimal = ToDecimalSafe(OBJ.GetValue("SELECT TOP(1) " & EffectivePayrollSalarySql("") & " AS BaseSalary FROM dbo.TblTree WHERE TreeID=" & treeId, "BaseSalary"))
        Dim configuredAmount As Decimal = EmployeeComponentConfiguredAmount(typeRow, amount, rate, quantity, employeeBaseSalary)
        If Math.Abs(configuredAmount) < 0.001D Then Return "قيمة بند الموظف يجب أن تكون أكبر من صفر."

        ' A missing date becomes the SQL literal NULL, which leaves that side of the period open.
        Dim df As String = If(dateFrom.HasValue, SqlDate(dateFrom.Value.Date), "NULL")
        Dim dt As String = If(dateTo.HasValue, SqlDate(dateTo.Value.Date), "NULL")
        Dim t As String = DateTime.Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        ' An ID of 0 means a new assignment, inserted with Del=0.
        If employeeComponentId = 0 Then
            Dim s As String = "INSERT INTO TblPayrollEmployeeComponent(TreeID, PayrollComponentTypeID, Amount, Rate, Quantity, DateFrom, DateTo, IsActive, ComponentNote, SaveUser, SaveDate, SaveTime, Del) " &
            "VALUES(" & treeId & ", " & componentTypeId & ", " & SqlNumber(amount) & ", " & SqlNumber(rate) & ", " & SqlNumber(quantity) & ", " & df & ", " & dt & ", " & If(isActive, 1, 0) & ", " & SqlText(note) & ", " & ToLong(User) & ", " & SqlDate(Date.Today) & ", '" & t & "', 0)"
            Return OBJ.SqlCommand(s, False)
        End If

        ' An update may move the row to another employee or type, because TreeID and
        ' PayrollComponentTypeID are rewritten along with the values.
        Dim su As String = "UPDATE TblPayrollEmployeeComponent SET " &
            "TreeID=" & treeId & ", " &
            "PayrollComponentTypeID=" & componentTypeId & ", " &
            "Amount=" & SqlNumber(amount) & ", Rate=" & SqlNumber(rate) & ", Quantity=" & SqlNumber(quantity) & ", " &
            "DateFrom=" & df & ", DateTo=" & dt & ", IsActive=" & If(isActive, 1, 0) & ", ComponentNote=" & SqlText(note) & ", " &
            "EditUser=" & ToLong(User) & ", EditDate=" & SqlDate(Date.Today) & ", EditTime='" & t & "' WHERE EmployeeComponentID=" & employeeComponentId
        Return OBJ.SqlCommand(su, False)
    End Function

    ''' <summary>
    ''' Always a soft delete with Del=1. Unlike the type delete, it records DeleteUser, DeleteDate
    ''' and DeleteTime rather than the Edit* columns, and it does not check for existing references.
    ''' </summary>
    Public Function DeletePayrollEmployeeComponent(employeeComponentId As Long) As String
        If Not EnsurePayrollSchemaReady(True) Then Return "لم يتم تجهيز جداول المرتبات."
        If employeeComponentId = 0 Then Return "لم يتم اختيار بند موظف."
        Dim t As String = DateTime.Now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        Return OBJ.SqlCommand("UPDATE TblPayrollEmployeeComponent SET Del=1, DeleteUser=" & ToLong(User) & ", DeleteDate=" & SqlDate(Date.Today) & ", DeleteTime='" & t & "' WHERE EmployeeComponentID=" & employeeComponentId, False)
    End Function

End Module
