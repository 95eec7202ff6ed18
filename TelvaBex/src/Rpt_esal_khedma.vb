' Builds the receipt in code: the constructor registers the hidden parameters, hides the company
' table, fills the balance panel, then adds the bands from top to bottom. Invoice, patient and
' line values come from data fields, while age, booking number, remainder, amount in words,
' payment method and balance come from parameters. The company table, the balance panel and the
' four total labels are Friend fields, so code in the same assembly can change them after
' construction.
Imports DevExpress.XtraReports.UI

''' <summary>
''' Service invoice receipt printed from FrmSickFatora: header of the clinic, patient and invoice,
''' one row per service line, the totals, the amount in words, the payment method and the
''' patient's account balance. The company table and the balance panel are shown or hidden by the
''' caller.
''' </summary>
Public Class Rpt_esal_khedma
    Inherits XtraReport

    Friend ReadOnly PicLogo As New XRPictureBox With {.Name = "PicLogo", .SizeF = New SizeF(80.0!, 70.0!)}
    ''' <summary>
    ''' Sits at y=150 in the header, below the doctor line at y=124, and is hidden by default.
    ''' </summary>
    Friend ReadOnly TableComDetails As XRTable = PlainRow("TableComDetails", 150.0!, 786.0!, True, "XrComCaption", "'الشركة'", "XrComName", "[ComName]")
    Friend ReadOnly MelsavelPanel As New XRPanel With {.Name = "MelsavelPanel", .SizeF = New SizeF(786.0!, 24.0!)}
    ''' <summary>
    ''' Each footer value sits at x=0 and its caption at x=586, both 200 wide, so the captions end
    ''' at the 786 edge.
    ''' </summary>
    Friend ReadOnly XrTotal As XRLabel = PlainLabel("XrTotal", "[Total]", 0!, 0!, 200.0!)
    Friend ReadOnly XrAlkhasm As XRLabel = PlainLabel("XrAlkhasm", "[Alkhasm]", 0!, 24.0!, 200.0!)
    Friend ReadOnly XrAlsafy As XRLabel = PlainLabel("XrAlsafy", "[Alsafy]", 0!, 48.0!, 200.0!)
    Friend ReadOnly XrTotalAlmadfo As XRLabel = PlainLabel("XrTotalAlmadfo", "[TotalAlmadfo]", 0!, 72.0!, 200.0!)

    Public Sub New()
        AddHiddenParameters(Me, "age", "albaqe", "CharTotal", "HajezNo", "LblMelsavel", "melsavel", "PayMethod", "UserName", "name1", "name2", "address")
        TableComDetails.Visible = False
        ' The caption is at x=486 and the value at x=186, each 300 wide, so the caption ends at
        ' 786 and the two sit side by side.
        MelsavelPanel.Controls.AddRange({PlainLabel("XrLblMelsavel", "?LblMelsavel", 486.0!, 0!, 300.0!), PlainLabel("XrMelsavel", "?melsavel", 186.0!, 0!, 300.0!)})
        Bands.Add(PlainBand(Of ReportHeaderBand)(180.0!, PicLogo,
            PlainLabel("XrName1", "?name1", 186.0!, 0!, 600.0!),
            PlainLabel("XrName2", "?name2", 186.0!, 24.0!, 600.0!),
            PlainLabel("XrAddress", "?address", 186.0!, 48.0!, 600.0!),
            PlainLabel("XrFatoraID", "Concat('رقم الفاتورة: ', [PrintHeaderFatoraID], '   التاريخ: ', FormatString('{0:yyyy-MM-dd}', [PrintHeaderSaveDate]))", 0!, 76.0!, 786.0!),
            PlainLabel("XrSickName", "Concat('اسم الحالة: ', [SickName], '   العمر: ', ?age)", 0!, 100.0!, 786.0!),
            PlainLabel("XrDocName", "Concat('الطبيب: ', [DocName], '   رقم الحجز: ', ?HajezNo)", 0!, 124.0!, 786.0!),
            TableComDetails))
        Bands.Add(PlainBand(Of PageHeaderBand)(25.0!, PlainRow("XrTableHeader", 0!, 786.0!, False,
            "XrHead1", "م", "XrHead2", "الخدمة", "XrHead3", "الكمية", "XrHead4", "السعر", "XrHead5", "القيمة")))
        Bands.Add(PlainBand(Of DetailBand)(25.0!, PlainRow("XrTableDetail", 0!, 786.0!, True,
            "XrCellIndex", "[i]", "XrCellItemName", "[ItemName]", "XrCellKmia", "[Kmia]", "XrCellItemSar", "[ItemSar]", "XrCellSum", "[Sum]")))
        ' There are seven lines at y=0 to 144, 24 apart; the last ends at 168, inside the 180
        ' band. The remainder reads ?albaqe rather than a data field.
        Bands.Add(PlainBand(Of ReportFooterBand)(180.0!,
            PlainLabel("XrTotalCaption", Nothing, 586.0!, 0!, 200.0!, "الإجمالي"), XrTotal,
            PlainLabel("XrAlkhasmCaption", Nothing, 586.0!, 24.0!, 200.0!, "الخصم"), XrAlkhasm,
            PlainLabel("XrAlsafyCaption", Nothing, 586.0!, 48.0!, 200.0!, "الصافي"), XrAlsafy,
            PlainLabel("XrTotalAlmadfoCaption", Nothing, 586.0!, 72.0!, 200.0!, "المدفوع"), XrTotalAlmadfo,
            PlainLabel("XrLabel17", Nothing, 586.0!, 96.0!, 200.0!, "الباقي"), PlainLabel("XrLabel18", "?albaqe", 0!, 96.0!, 200.0!),
            PlainLabel("XrCharTotal", "?CharTotal", 0!, 120.0!, 786.0!),
            PlainLabel("XrPayMethod", "Concat('طريقة الدفع: ', ?PayMethod)", 0!, 144.0!, 786.0!)))
        ' The 24-high panel fills y=0 to 24, and the user name starts at y=26, inside the 50 band.
        Bands.Add(PlainBand(Of PageFooterBand)(50.0!, MelsavelPanel, PlainLabel("XrUserName", "?UserName", 586.0!, 26.0!, 200.0!)))
    End Sub

End Class
