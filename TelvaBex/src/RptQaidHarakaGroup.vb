Imports DevExpress.XtraReports.UI

''' <summary>
''' Grouped journal movement printed from FrmQaidHaraka: one row per account with its debit and
''' credit in the period and its balance before and after.
''' </summary>
Public Class RptQaidHarakaGroup
    Inherits XtraReport

    Public Sub New()
        AddHiddenParameters(Me, "FromDate", "ToDate")
        Bands.Add(PlainBand(Of ReportHeaderBand)(50.0!,
            PlainLabel("XrLabel1", Nothing, 0!, 0!, 786.0!, "تقرير الحركة المجمع"),
            PlainLabel("XrLabelPeriod", "Concat(FormatString('{0:yyyy-MM-dd}', ?FromDate), ' - ', FormatString('{0:yyyy-MM-dd}', ?ToDate))", 0!, 24.0!, 786.0!)))
        Bands.Add(PlainBand(Of PageHeaderBand)(25.0!, PlainRow("XrTableHeader", 0!, 786.0!, False,
            "XrHead1", "رقم الحساب", "XrHead2", "اسم الحساب", "XrHead3", "الرصيد السابق", "XrHead4", "مدين", "XrHead5", "دائن", "XrHead6", "الرصيد الحالي")))
        Bands.Add(PlainBand(Of DetailBand)(25.0!, PlainRow("XrTableDetail", 0!, 786.0!, True,
            "XrTableCell7", "[TreeNum]", "XrTableCell8", "[TreeName]", "XrTableCell12", "[TreeMelsavelBefor]", "XrTableCell20", "[ma]", "XrTableCell9", "[da]", "XrTableCell13", "[TreeMelsavelAfter]")))
    End Sub

End Class
