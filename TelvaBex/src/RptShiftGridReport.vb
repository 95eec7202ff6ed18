' Sets the report's title, header and footer text and paper size, always landscape, then restyles
' each detail row by its RowKind value, giving header and total rows bold text on grey shades.
Imports System.ComponentModel
Imports DevExpress.XtraReports.UI

Public Class RptShiftGridReport

    Public Sub PrepareReport(titleText As String, headerText As String, footerText As String, paperName As String)
        XrTitle.Text = titleText
        XrInfo.Text = headerText
        XrFooter.Text = footerText

        ' Anything other than exactly "A5" falls back to A4.
        If paperName = "A5" Then
            PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A5
        Else
            PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A4
        End If
        Landscape = True
    End Sub

    Private Sub Detail_BeforePrint(sender As Object, e As CancelEventArgs) Handles Detail.BeforePrint
        Dim rowKind As String = Convert.ToString(GetCurrentColumnValue("RowKind"))
        Dim isHeader = rowKind = "Header"
        Dim isTotal = rowKind = "Total"
        Dim emphasize = isHeader OrElse isTotal
        Dim rowBackColor As System.Drawing.Color = If(isHeader, Color.Gainsboro, If(isTotal, Color.WhiteSmoke, Color.White))
        Dim fontSize As Single = If(emphasize, 7.0F, 6.7F)
        Dim rowFontStyle As FontStyle = If(emphasize, FontStyle.Bold, FontStyle.Regular)

        XrDataTable.BackColor = rowBackColor
        ' Colour and font are reset on every row, so a plain row never keeps a previous header's
        ' styling.
        XrDataTable.Font = New System.Drawing.Font("Tahoma", fontSize, rowFontStyle)

    End Sub

End Class
