' Builds the claim report entirely in code: the constructor registers the hidden parameters, then
' adds the bands from top to bottom. Expressions bind either to parameters (?name) or to the data
' source's fields ([name]). The header text comes only from parameters, the detail row comes from
' each data row, and the footer totals are aggregated over all rows.
Imports DevExpress.XtraReports.UI

''' <summary>
''' Insurance company claim printed from FrmTreeHaraka: the invoiced service lines of the period
''' with their amount, the amount paid and the rest, and the three totals.
''' </summary>
Public Class Rpt_com_motalaba
    Inherits XtraReport

    ''' <summary>
    ''' Friend, so code in the same assembly can assign the image; it is 80 wide at the header's
    ''' left, and the name lines start at x=186 to clear it.
    ''' </summary>
    Friend ReadOnly PicLogo As New XRPictureBox With {.Name = "PicLogo", .SizeF = New SizeF(80.0!, 70.0!)}

    Public Sub New()
        AddHiddenParameters(Me, "titel", "FromDate", "ToDate", "name1", "name2", "address", "UserName")
        Bands.Add(PlainBand(Of ReportHeaderBand)(125.0!, PicLogo,
            PlainLabel("XrName1", "?name1", 186.0!, 0!, 600.0!),
            PlainLabel("XrName2", "?name2", 186.0!, 24.0!, 600.0!),
            PlainLabel("XrAddress", "?address", 186.0!, 48.0!, 600.0!),
            PlainLabel("XrTitel", "?titel", 0!, 76.0!, 786.0!),
            PlainLabel("XrPeriod", "Concat(FormatString('{0:yyyy-MM-dd}', ?FromDate), ' - ', FormatString('{0:yyyy-MM-dd}', ?ToDate))", 0!, 100.0!, 786.0!)))
        Bands.Add(PlainBand(Of PageHeaderBand)(25.0!, PlainRow("XrTableHeader", 0!, 786.0!, False,
            "XrHead1", "رقم الفاتورة", "XrHead2", "التاريخ", "XrHead3", "اسم الحالة", "XrHead4", "الموظف", "XrHead5", "الطبيب", "XrHead6", "الصفة",
            "XrHead7", "الخدمة", "XrHead8", "القيمة", "XrHead9", "المدفوع", "XrHead10", "الباقي")))
        Bands.Add(PlainBand(Of DetailBand)(25.0!, PlainRow("XrTableDetail", 0!, 786.0!, True,
            "XrTableCell4", "[DocNo]", "XrTableCell5", "FormatString('{0:yyyy-MM-dd}', [SaveDate])", "XrTableCell6", "[SickName]", "XrTableCell7", "[EmpName]",
            "XrTableCell8", "[DocName]", "XrTableCell9", "[alsefa]", "XrTableCell10", "[ItemName]", "XrTableCell11", "[sum]", "XrTableCell12", "[SumAlmadfo]", "XrTableCell13", "[albaky]")))
        ' ToDecimal converts each value before Sum, so the three totals are added as numbers.
        Bands.Add(PlainBand(Of ReportFooterBand)(25.0!, PlainRow("XrTableSum", 0!, 786.0!, True,
            "XrTableCell17", "'الإجمالي'", "XrTableCell18", "Sum(ToDecimal([sum]))", "XrTableCell19", "Sum(ToDecimal([SumAlmadfo]))", "XrTableCell3", "Sum(ToDecimal([albaky]))")))
        ' 586 plus the 200 width ends at 786, the right edge that every band in this report uses.
        Bands.Add(PlainBand(Of PageFooterBand)(22.0!, PlainLabel("XrUserName", "?UserName", 586.0!, 0!, 200.0!)))
    End Sub

End Class
