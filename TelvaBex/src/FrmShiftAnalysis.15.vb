' Gives the form Arabic display captions for data field names. The form's code passes a field name
' to GetArabicCaption and gets back the text to show. The partial class keeps no state of its own
' for this, so the function can be called in any order and as often as needed. It only maps text
' and does no database, JSON, printing or grid work itself.
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Drawing.Printing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository

Partial Public Class FrmShiftAnalysis
    Inherits DevExpress.XtraEditors.XtraForm


    ''' <summary>
    ''' Turns a field name into its Arabic caption using one string Select Case. Names it does not
    ''' recognise come back unchanged, so a caller can pass any column's field name and always gets
    ''' something to display. For example, "ItemName" returns "الصنف", and "Unknown" returns
    ''' "Unknown".
    ''' </summary>
    Private Function GetArabicCaption(ByVal fieldName As String) As String
        ' Cases are tested from top to bottom and the first match wins, so a name listed again
        ' further down would never be reached. Matching is on the whole string and uses the file's
        ' Option Compare setting. Under the default binary comparison, "shiftno" does not match
        ' "ShiftNo" and falls through to Case Else.
        Select Case fieldName
            ' Identity & Document
            Case "ShiftNo" : Return "رقم الوردية"
            Case "ShiftUserName" : Return "موظف الوردية"
            Case "ShiftKhazenaName" : Return "خزينة الوردية"
            ' A comma list sends several field names to the same caption. The invoice ID and the
            ' receipt ID share one caption, so whichever column is on screen gets the same
            ' heading.
            Case "FatoraID", "EsalID" : Return "الرقم الآلي"
            Case "QaidID" : Return "رقم القيد"
            Case "DocumentNo" : Return "رقم المستند"
            Case "DocumentTypeName" : Return "نوع المستند"
            Case "SummaryKind" : Return "التصنيف"
            Case "MovementKind" : Return "نوع الحركة"
            Case "SettlementSource" : Return "نوع التسوية"
            Case "ReceiptDirection" : Return "نوع الإيصال"
            Case "SheetName" : Return "الدفتر"

                ' Document Counts
            Case "DocumentCount" : Return "العدد"
            Case "PendingCount" : Return "المعلقة"
            Case "DeletedCount" : Return "المحذوفة"
            Case "AuditTotalCount" : Return "إجمالي المستندات"
            Case "TotalCount" : Return "الإجمالي"

                ' Source & Summary Grid
            Case "SourceKind" : Return "نوع الحركة"
            Case "FatoraCount" : Return "عدد الفواتير"
            Case "EsalCount" : Return "عدد الإيصالات"
            Case "QaidCount" : Return "عدد القيود"

                ' Document Details
            Case "DocumentID" : Return "رقم الحركة"
            Case "FormType_Number" : Return "نوع الشاشة"
            Case "DocumentDate" : Return "التاريخ"
            Case "SlahiaDate" : Return "تاريخ الصلاحية"
            Case "FirstSaveTime" : Return "أول وقت"
            Case "LastSaveTime" : Return "آخر وقت"
            Case "SaveTime" : Return "الوقت"

                ' Tree / Account
            Case "TreeName" : Return "الحساب"
            Case "ParentTreeName" : Return "الحساب الأب"
            Case "TreeNum" : Return "رقم الحساب"
            Case "TreeName_ma" : Return "الحساب المدين"
            Case "TreeName_da" : Return "الحساب الدائن"
            Case "KhazenaName" : Return "اسم الخزينة"
            Case "CardTreeName" : Return "اسم المصرف"

                ' Fatora Section
            Case "FatoraTotal" : Return "الإجمالي"
            Case "FatoraCash" : Return "فواتير نقدي"
            Case "FatoraBank" : Return "فواتير مصرف"
            Case "FatoraDeferred" : Return "فواتير آجل"
            Case "FatoraAlkhasm", "EsalAlkhasm" : Return "الخصم"
            Case "FatoraAlsafy", "EsalAlsafy" : Return "الصافي"
            Case "EsalAlQema" : Return "القيمة"

                ' Summary Grid Totals
            Case "KhazenaAmount" : Return "الخزينة"
            Case "BankAmount" : Return "المصرف"
            Case "ReceiptInTotal" : Return "إيصالات قبض"
            Case "ReceiptOutTotal" : Return "إيصالات دفع"
            Case "ReceiptSettlementTotal" : Return "إيصالات تسوية"
            Case "CashAmount" : Return "نقدي"
            ' Cash and operating debit share a caption here, and the credit pair on the next line
            ' does the same. The bank operating pair on the following lines keeps separate
            ' captions.
            Case "CashDebit", "OperatingDebit" : Return "وارد الخزينة"
            Case "CashCredit", "OperatingCredit" : Return "صادر الخزينة"
            Case "BankOperatingDebit" : Return "وارد المصرف"
            Case "BankOperatingCredit" : Return "صادر المصرف"

                ' Balances
            Case "Ma" : Return "مدين"
            Case "Da" : Return "دائن"
            Case "Melsavel" : Return "الرصيد"
            Case "OpeningCash" : Return "الرصيد الافتتاحي للخزينة"
            Case "OpeningBank" : Return "الرصيد الافتتاحي للمصرف"
            Case "OpeningBalance" : Return "رصيد قبل الوردية"
            Case "TreeMelsavelAfter" : Return "الرصيد الحالي"
            Case "NetValue" : Return "الصافي"
            Case "AjezAmount" : Return "عجز"
            Case "FaiedAmount" : Return "فائض"

                ' Settlement Columns
            Case "DeliveredAmount" : Return "مسلم"
            ' This caption differs from the one for "DeliveredAmount" only by a diacritic mark.
            ' The two strings are not equal, so code that compares captions will treat them as
            ' different even though they look almost the same.
            Case "SettlementDelivered" : Return "مسلّم"
            Case "SettlementReceived" : Return "مرتجع"
            Case "SettlementRemaining" : Return "الرصيد المتبقي"
            ' The same caption is returned for "ExpectedCash" below, and "ActualBeforeSettlement"
            ' matches "ActualCash" in the same way. Renaming one of a pair does not change the
            ' other.
            Case "ExpectedBeforeSettlement" : Return "الرصيد الدفتري"
            Case "ActualBeforeSettlement" : Return "الفعلي"
            Case "DifferenceBeforeSettlement" : Return "الفرق"
            Case "ExpectedCash" : Return "الرصيد الدفتري"
            Case "ActualCash" : Return "الفعلي"
            Case "CashExpectedBeforeSettlement" : Return "رصيد دفتري الخزينة"
            Case "CashActualBeforeSettlement" : Return "فعلي الخزينة"
            Case "CashRemainingAfterSettlement" : Return "باقي الخزينة"
            Case "CashDifferenceBeforeSettlement" : Return "فرق الخزينة"
            Case "BankExpectedBeforeSettlement" : Return "رصيد دفتري المصرف"
            Case "BankActualBeforeSettlement" : Return "فعلي المصرف"
            Case "BankRemainingAfterSettlement" : Return "باقي المصرف"
            Case "BankDifferenceBeforeSettlement" : Return "فرق المصرف"

                ' Other
            Case "RemainingAmount" : Return "الباقي"
            Case "ShiftDifferenceValue" : Return "الفرق"
            Case "Note" : Return "البيان"
            Case "FatoraNote", "EsalNote" : Return "ملاحظات"
            Case "UserName" : Return "المستخدم"
            Case "HarakaType" : Return "نوع الحركة"
            Case "HarakaWasf" : Return "البيان"
            Case "HarakaStatus" : Return "حالة الحركة"
            Case "EventDate" : Return "التاريخ"
            Case "EventTime" : Return "الوقت"
            Case "ComputerName" : Return "الجهاز"
            Case "VerNumber" : Return "الإصدار"

            Case "IncomeSide" : Return "التصنيف"
            Case "DebitAmount" : Return "مدين"
            Case "CreditAmount" : Return "دائن"
            Case "NetAmount" : Return "صافي الدخل"

            Case "AldakhlTreeID" : Return "رقم الحساب"
            Case "AldakhlMa" : Return "مدين"
            Case "AldakhlMaAlbayan" : Return "بيان المدين"
            Case "AldakhlDa" : Return "دائن"
            Case "AldakhlDaAlbayan" : Return "بيان الدائن"

            Case "HarakaCount" : Return "عدد الحركات"

            Case "ItemNo" : Return "رقم الصنف"
            Case "ItemName" : Return "الصنف"
            Case "ItemGroup" : Return "مجموعة الصنف"
            Case "ItemAltasnef" : Return "تصنيف الصنف"
            Case "UnitName" : Return "الوحدة"
            Case "StoreName" : Return "المخزن"
            Case "KmiaShra" : Return "الكمية الواردة"
            Case "KmiaPay" : Return "الكمية الصادرة"
            Case "KmiaJard" : Return "كمية الجرد"
            Case "KmiaDiff" : Return "فرق الكمية"
            ' Only the exact name "Sum" matches, so a field named "SUM" or "Total" falls through
            ' and is shown as its raw name.
            Case "Sum" : Return "القيمة"
            Case "KmiaType" : Return "نوع الكمية"
            Case "ValueIn" : Return "قيمة الوارد"
            Case "ValueOut" : Return "قيمة الصادر"
            Case "ValueDiff" : Return "فرق القيمة"

            ' This fallback returns the input as is, so a new column shows its raw field name
            ' until a case is added for it. An empty or Nothing name matches no case and comes
            ' back the same way.
            Case Else : Return fieldName
        End Select
    End Function


End Class
