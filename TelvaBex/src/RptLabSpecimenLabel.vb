Imports System.Globalization
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.BarCode
Imports DevExpress.XtraReports.UI

Public Class RptLabSpecimenLabel

    Public Sub BindData(specimen As LabSpecimenRecord)
        ' A null specimen or an IDNumber of zero or below throws ArgumentException before any
        ' control is changed.
        If specimen Is Nothing OrElse specimen.IDNumber <= 0 Then
            Throw New ArgumentException("العينة غير محفوظة.")
        End If

        TubeLabel.Text = If(specimen.TubeName, "").Trim()

        ' EiadaName is used only when InstrumentName is null or blank after trimming.
        Dim fileName As String = If(specimen.InstrumentName, "").Trim()
        If fileName.Length = 0 Then
            fileName = If(specimen.EiadaName, "").Trim()
        End If

        FileLabel.Text = fileName
        ' One character in U+0600–U+06FF is enough to make the label right-to-left and
        ' right-aligned.
        Dim fileHasArabic = fileName.Any(Function(c) c >= ChrW(&H600) AndAlso c <= ChrW(&H6FF))
        FileLabel.RightToLeft = If(fileHasArabic, RightToLeft.Yes, RightToLeft.No)
        FileLabel.TextAlignment = If(fileHasArabic, TextAlignment.MiddleRight, TextAlignment.MiddleLeft)
        ' A null CollectedAt leaves the date blank; otherwise it is shown in local time as
        ' day/month/year, whatever the current culture.
        DateLabel.Text = If(specimen.CollectedAt Is Nothing, "",
            specimen.CollectedAt.Value.ToLocalTime().ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))
        SampleBarcode.Text = specimen.BarcodeText
        SampleCodeLabel.Text = specimen.SampleCode
    End Sub

End Class
