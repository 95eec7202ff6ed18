' Turns payroll field names into Arabic display captions for the form's grids, and declares a
' small holder that keeps a Qaid's ID, document type and document ID together. The caption
' function is a pure lookup with no state, so it can be called in any order as columns are
' created. The holder class only carries values and has no behaviour of its own.
Imports DevExpress.XtraPivotGrid

Partial Public Class FrmPayrollRun
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Each caption comes from a single exact-match string comparison. Run-level totals,
    ''' per-employee salary and attendance fields, and component fields all share this one list, so
    ''' one function can label columns from any of those sources.
    ''' </summary>
    Private Function PayrollColumnCaption(ByVal fieldName As String) As String
        Select Case fieldName
            Case "PayrollRunID" : Return "رقم"
            Case "RunNo" : Return "رقم التشغيل"
            Case "PayrollYear" : Return "السنة"
            Case "PayrollMonth" : Return "الشهر"
            Case "PeriodStart" : Return "من"
            Case "PeriodEnd" : Return "إلى"
            Case "RunStatus" : Return "الحالة"
            Case "SourceMode" : Return "المصدر"
            Case "PayrollGroup" : Return "المجموعة"
            Case "QaidID" : Return "رقم القيد"
            Case "QaidDocumentType" : Return "دفتر"
            Case "QaidDocumentID" : Return "تسلسل"
            ' Run totals and per-employee fields use separate keys, but several share the same
            ' caption text. For example, TotalManualIncrease and ManualIncrease both show
            ' "إضافات", so a caption does not identify its field.
            Case "TotalBaseSalary" : Return "الدفتري"
            Case "TotalBioTimeNet" : Return "البصمة"
            Case "TotalManualIncrease" : Return "إضافات"
            Case "TotalManualDeduction" : Return "استقطاعات"
            Case "TotalFinalNet" : Return "الصافي"
            Case "EmployeeCount" : Return "الموظفون"
            Case "ProblemCount" : Return "مشاكل"
            Case "RunNote" : Return "البيان"
            Case "EmployeeName" : Return "الموظف"
            Case "EmpBioID" : Return "كود البصمة"
            Case "BaseSalary" : Return "الراتب"
            Case "BioTimeBasicSalary" : Return "أساسي البصمة"
            Case "BioTimeTotalIncrease" : Return "إضافات البصمة"
            Case "BioTimeTotalDeduction" : Return "استقطاعات البصمة"
            Case "BioTimeNetSalary" : Return "صافي البصمة"
            Case "BioTimeLoanDeduction" : Return "قرض البصمة"
            Case "BioTimeAdvanceDeduction" : Return "سلفة البصمة"
            Case "BioTimeReimbursement" : Return "تعويض البصمة"
            Case "BioTimeTaxDeduction" : Return "ضريبة البصمة"
            Case "BioTimeSocialSecurityDeduction" : Return "ضمان البصمة"
            Case "ActualWorkedMinutes" : Return "ساعات"
            Case "StandardWorkedHours" : Return "ساعات الشهر"
            Case "HourlySalaryRate" : Return "سعر"
            Case "AttendanceNetSalary" : Return "مرتب البصمة"
            ' SalaryCalcMode reuses the caption of SourceMode and ComponentSource. Grids that show
            ' two of these fields together will have two columns with the same header.
            Case "SalaryCalcMode" : Return "المصدر"
            Case "TotalWorkedMinutes" : Return "إجمالي العمل"
            Case "DutyWorkedMinutes" : Return "عمل الدوام"
            Case "LateMinutes" : Return "تأخير"
            Case "EarlyLeaveMinutes" : Return "خروج مبكر"
            Case "ShortMinutes" : Return "نقص"
            Case "AbsentMinutes" : Return "غياب"
            Case "LeaveMinutes" : Return "إجازة"
            Case "WorkDay" : Return "أيام"
            Case "ManualIncrease" : Return "إضافات"
            Case "ManualDeduction" : Return "استقطاعات"
            Case "FinalNetSalary" : Return "الصافي"
            Case "VarianceSalary" : Return "فرق الدفتري"
            Case "ReviewStatus" : Return "الحالة"
            Case "ReviewMessage" : Return "ملاحظات"
            Case "ComponentCode" : Return "كود البند"
            Case "ComponentName" : Return "البند"
            Case "ComponentSource" : Return "المصدر"
            Case "ComponentType" : Return "النوع"
            Case "ComponentDirection" : Return "الاتجاه"
            Case "Quantity" : Return "الكمية"
            Case "Amount" : Return "القيمة"
            Case "DebitTreeID" : Return "حساب مدين"
            Case "CreditTreeID" : Return "حساب دائن"
            Case "RequiresAccount" : Return "حساب"
            Case "AffectsNet" : Return "يؤثر"
            Case "PostMode" : Return "القيد"
            Case "SourceRef" : Return "مرجع المصدر"
            Case "ComponentNote" : Return "ملاحظة"
            ' An unknown field name comes back unchanged, so a new column still gets a visible,
            ' non-empty header. Adding it to this list is what gives it an Arabic caption.
            Case Else : Return fieldName
        End Select
    End Function

    ''' <summary>
    ''' Each of the three Long properties starts at zero until it is assigned.
    ''' </summary>
    Private Class PayrollQaidContext
        Public Property QaidID As Long
        Public Property DocumentType As Long
        Public Property DocumentID As Long
    End Class

End Class
