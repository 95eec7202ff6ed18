' Supplies the column rules and display text for the payroll run grids. It sorts field names into
' technical columns and numeric columns, and picks a number format for each. When a cell is shown,
' ApplyArabicDisplayText turns minutes into hours or passes coded columns to
' TranslatePayrollDisplayText. That function looks up a fixed Arabic label for each known field
' and value. Anything it does not match goes to TranslatePayrollText, which replaces English words
' inside the text and then uses HidePayrollDisplayMessage to remove message segments. No state is
' shared, so these helpers can be called in any order.
Partial Public Class FrmPayrollRun
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Empty or whitespace names are not technical. Any name ending in ID, in any letter case, is
    ''' technical unless it is spelled exactly EmpBioID or QaidID. Other names are trimmed and
    ''' lowercased, then checked against the delete flag and the save, edit and delete audit fields.
    ''' </summary>
    Private Function IsTechnicalColumn(ByVal fieldName As String) As Boolean
        If String.IsNullOrWhiteSpace(fieldName) Then Return False
        If fieldName.EndsWith("ID", StringComparison.OrdinalIgnoreCase) AndAlso fieldName <> "EmpBioID" AndAlso fieldName <> "QaidID" Then Return True

        Select Case fieldName.Trim().ToLowerInvariant()
            Case "del", "saveuser", "savedate", "savetime", "edituser", "editdate", "edittime", "deleteuser", "deletedate", "deletetime", "qaiddocumenttype", "qaiddocumentid"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' The test matches substrings of the trimmed, lowercased name. For example, "NetSalary"
    ''' contains "salary" and "WorkDays" contains "workday", so both count as numeric. QaidID is
    ''' numeric here even though IsTechnicalColumn does not treat it as technical.
    ''' </summary>
    Private Function IsPayrollNumericColumn(ByVal fieldName As String) As Boolean
        If String.IsNullOrWhiteSpace(fieldName) Then Return False

        Dim name As String = fieldName.Trim().ToLowerInvariant()
        Return name.Contains("salary") OrElse name.Contains("increase") OrElse name.Contains("deduction") _
            OrElse name.Contains("minutes") OrElse name.Contains("workday") OrElse name.Contains("amount") _
            OrElse name.Contains("rate") OrElse name.Contains("quantity") OrElse name.Contains("total") _
            OrElse name.EndsWith("count") OrElse name = "payrollyear" OrElse name = "payrollmonth" _
            OrElse name = "runno" OrElse name = "qaidid"
    End Function

    ''' <summary>
    ''' Names that hold whole numbers (minutes, workdays, counts, year, month, run number, QaidID)
    ''' get "n0" and every other name gets "n3". The column is not checked for being numeric, and a
    ''' null name becomes empty, which gives "n3". For example, "ActualWorkedMinutes" gives "n0" and
    ''' "BasicSalary" gives "n3".
    ''' </summary>
    Private Function NumericFormatString(ByVal fieldName As String) As String
        Dim name As String = (If(fieldName, String.Empty)).Trim().ToLowerInvariant()
        If name.Contains("minutes") OrElse name.Contains("workday") OrElse name.EndsWith("count") OrElse name = "payrollyear" OrElse name = "payrollmonth" OrElse name = "runno" OrElse name = "qaidid" Then
            Return "n0"
        End If

        Return "n3"
    End Function

    Private Sub ApplyArabicDisplayText(ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs)
        ' Null and DBNull cells keep the grid's default display text.
        If e Is Nothing OrElse e.Column Is Nothing OrElse e.Value Is Nothing OrElse IsDBNull(e.Value) Then Return

        Dim fieldName As String = If(e.Column.FieldName, String.Empty)
        ' The minutes are shown as hours rounded to two places: 90 minutes becomes 1.5 and is
        ' shown as "1.50". The field name is matched in any letter case.
        If String.Equals(fieldName, "ActualWorkedMinutes", StringComparison.OrdinalIgnoreCase) Then
            e.DisplayText = Math.Round(SilaPayrollService.ToDecimalSafe(e.Value) / 60D, 2).ToString("n2")
            Return
        End If

        ' Only the listed columns are translated; every other column keeps its default text.
        Select Case fieldName
            Case "RunStatus", "ReviewStatus", "SourceMode", "ComponentSource", "ComponentType", "ComponentDirection", "PostMode", "SalaryCalcMode", "ComponentName", "ComponentNote", "ReviewMessage"
                e.DisplayText = TranslatePayrollDisplayText(fieldName, Convert.ToString(e.Value))
        End Select
    End Sub

    ''' <summary>
    ''' Null, empty and whitespace values give "". The value is trimmed, lowercased and looked up in
    ''' a table for its field. For example, RunStatus "Posted" becomes "posted" and returns that
    ''' status's Arabic label.
    ''' </summary>
    Private Function TranslatePayrollDisplayText(ByVal fieldName As String, ByVal value As String) As String
        If value Is Nothing Then Return ""
        Dim text As String = value.Trim()
        If text = "" Then Return ""

        Select Case fieldName
            Case "RunStatus"
                Select Case text.ToLowerInvariant()
                    Case "draft" : Return "مسودة"
                    Case "reviewed" : Return "معتمد"
                    Case "posted" : Return "مرحل"
                    Case "cancelled" : Return "محذوف"
                End Select

            Case "ReviewStatus"
                Select Case text.ToLowerInvariant()
                    Case "ready" : Return "جاهز"
                    Case "warning" : Return "تنبيه"
                    Case "problem" : Return "مشكلة"
                End Select

            Case "SourceMode", "ComponentSource"
                Select Case text.ToLowerInvariant()
                    Case "sila" : Return "سيلا"
                    Case "biotime" : Return "البصمة"
                    Case "manual" : Return "يدوي"
                    Case "formula" : Return "معادلة"
                    Case "biotimepaycodes" : Return "البصمة"
                    Case "biotimeattendance" : Return "البصمة"
                    Case "sila+biotimeattendance" : Return "سيلا + حضور البصمة"
                    Case "sila+biotimerawpunches" : Return "سيلا + البصمات الخام"
                    Case "biotime+rawpunches" : Return "البصمة + البصمات الخام"
                    Case "سجل" : Return "السجل"
                End Select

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
                    Case "adjustment" : Return "تسوية"
                End Select

            Case "ComponentDirection"
                Select Case text.ToLowerInvariant()
                    Case "info" : Return "معلومة"
                    Case "earning" : Return "إضافة"
                    Case "deduction" : Return "استقطاع"
                End Select

            Case "PostMode"
                Select Case text.ToLowerInvariant()
                    Case "employeenet" : Return "ضمن الصافي"
                    Case "account" : Return "حساب مستقل"
                    Case "separateaccount" : Return "حساب مستقل"
                End Select

            Case "SalaryCalcMode"
                Select Case text.ToLowerInvariant()
                    Case "sila" : Return "الراتب الدفتري"
                    Case "biotimepayroll" : Return "راتب البصمة"
                    Case "biotimepayrolldiff" : Return "راتب البصمة"
                    Case "biotimepaycodes" : Return "صافي البصمة"
                    Case "biotimepaycodesdiff" : Return "صافي البصمة"
                    Case "biotimemissing" : Return "البصمة بلا نتيجة"
                    Case "attendancehours" : Return "ساعات البصمة"
                    Case "attendancehoursdiff" : Return "ساعات البصمة"
                    Case "rawpunchhours" : Return "البصمات الخام"
                End Select
        End Select

        ' Values not found in a field's table, and every value of ComponentName, ComponentNote and
        ' ReviewMessage, fall through to word replacement on the trimmed text.
        Return TranslatePayrollText(text)
    End Function

    ''' <summary>
    ''' The replacements run in order and are case-sensitive, so "BioTimePayroll" gets both of its
    ''' words replaced but "biotime" is left unchanged. "TblTree." prefixes are removed. The segment
    ''' filter runs last so it works on the fully replaced text.
    ''' </summary>
    Private Function TranslatePayrollText(ByVal value As String) As String
        If value Is Nothing Then Return ""

        Dim text As String = value
        text = text.Replace("BioTime", "البصمة")
        text = text.Replace("Sila", "سيلا")
        text = text.Replace("Raw Punches", "البصمات الخام")
        text = text.Replace("PayCodes", "أكواد الحضور")
        text = text.Replace("Payroll", "رواتب")
        text = text.Replace("Source", "المصدر")
        text = text.Replace("Warning", "تنبيه")
        text = text.Replace("Ready", "جاهز")
        text = text.Replace("Problem", "مشكلة")
        text = text.Replace("Info", "معلومة")
        text = text.Replace("Basic", "راتب")
        text = text.Replace("Earning", "إضافة")
        text = text.Replace("Deduction", "استقطاع")
        text = text.Replace("Quantity", "الكمية")
        text = text.Replace("iclock_transaction", "البصمات الخام")
        text = text.Replace("EmpMoratab", "مرتب الموظف")
        text = text.Replace("TblTree.", "")
        text = HidePayrollDisplayMessage(text, "لا توجد نتيجة رسمية من نظام البصمة")
        Return text
    End Function

    Private Function HidePayrollDisplayMessage(ByVal value As String, ByVal startsWithText As String) As String
        ' A null value gives "". A value that is empty or only whitespace is returned unchanged,
        ' and so is any value when the prefix is blank.
        If String.IsNullOrWhiteSpace(value) OrElse String.IsNullOrWhiteSpace(startsWithText) Then Return If(value, "")

        ' The text is split only on the exact separator " | ". For example, "A | X..." where X
        ' starts with the prefix becomes "A".
        Dim parts() As String = value.Split(New String() {" | "}, StringSplitOptions.None)
        Dim visibleParts As New System.Collections.Generic.List(Of String)()
        For Each part As String In parts
            Dim cleanPart As String = (If(part, "")).Trim()
            ' Each segment is trimmed, and empty segments are dropped along with those that start
            ' with the prefix in any letter case.
            If cleanPart <> "" AndAlso Not cleanPart.StartsWith(startsWithText, StringComparison.OrdinalIgnoreCase) Then
                visibleParts.Add(cleanPart)
            End If
        Next

        Return String.Join(" | ", visibleParts.ToArray())
    End Function
End Class
