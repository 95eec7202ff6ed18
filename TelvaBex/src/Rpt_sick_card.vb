Imports DevExpress.XtraReports.UI

''' <summary>
''' Patient card printed from FrmSick: number, name, barcode and age of one patient (TblSick joined
''' with TblSickNo), with the printing user.
''' </summary>
Public Class Rpt_sick_card
    Inherits XtraReport

    Public Sub New()
        AddHiddenParameters(Me, "age", "UserName")
        Bands.Add(PlainBand(Of DetailBand)(120.0!,
            PlainLabel("XrSickName", "[SickName]", 10.0!, 5.0!, 300.0!),
            PlainLabel("XrSickNo", "Concat('رقم الحالة: ', [SickNo])", 10.0!, 30.0!, 300.0!),
            PlainLabel("XrAge", "Concat('العمر: ', ?age)", 10.0!, 55.0!, 300.0!),
            PlainLabel("XrSickBarcode", "[SickBarcode]", 10.0!, 80.0!, 300.0!)))
        Bands.Add(PlainBand(Of PageFooterBand)(22.0!, PlainLabel("XrUserName", "?UserName", 10.0!, 0!, 300.0!)))
        PageWidth = 340
        PageHeight = 220
        PaperKind = DevExpress.Drawing.Printing.DXPaperKind.Custom
        Margins = New DevExpress.Drawing.DXMargins(10.0!, 10.0!, 10.0!, 10.0!)
    End Sub

End Class
