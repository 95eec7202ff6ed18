Imports DevExpress.XtraReports.UI

''' <summary>
''' Admissions list printed from FrmSickEwa: one row per admission file (number, patient,
''' department, doctor, note, entry and exit dates) under the title the form sets.
''' </summary>
Public Class Rpt_KashfEwa
    Inherits XtraReport

    Public Sub New()
        AddHiddenParameters(Me, "titel", "UserName")
        Bands.Add(PlainBand(Of ReportHeaderBand)(30.0!, PlainLabel("XrTitel", "?titel", 0!, 0!, 786.0!)))
        Bands.Add(PlainBand(Of PageHeaderBand)(25.0!, PlainRow("XrTableHeader", 0!, 786.0!, False,
            "XrHead1", "رقم الملف", "XrHead2", "اسم الحالة", "XrHead3", "القسم", "XrHead4", "الطبيب", "XrHead5", "ملاحظات", "XrHead6", "تاريخ الدخول", "XrHead7", "تاريخ الخروج")))
        Bands.Add(PlainBand(Of DetailBand)(25.0!, PlainRow("XrTableDetail", 0!, 786.0!, True,
            "XrTableCell1", "[EnterNo]", "XrTableCell4", "[SickName]", "XrTableCell5", "[EiadaName]", "XrTableCell7", "[DocName]", "XrTableCell2", "[note]",
            "XrTableCell6", "FormatString('{0:yyyy-MM-dd}', [EnterDate])", "XrTableCell8", "FormatString('{0:yyyy-MM-dd}', [ExitDate])")))
        Bands.Add(PlainBand(Of PageFooterBand)(22.0!, PlainLabel("XrUserName", "?UserName", 586.0!, 0!, 200.0!)))
    End Sub

End Class
