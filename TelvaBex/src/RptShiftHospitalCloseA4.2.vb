' Fills a printed shift-close report from a HospitalCloseValues object and styles its detail rows
' as they print. PrepareReport copies the header, shift info, cash and closing figures into named
' controls, removes the bank cells when there is no bank, and sets the paper size last. While
' printing, Detail_BeforePrint reads RowKind and ColumnCount from the current data row to pick
' colours, font and how many cells show. FitToPageWidth can be called afterwards to shrink the
' generated document to one page wide.
Imports DevExpress.Drawing
Imports DevExpress.Drawing.Printing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

Partial Public Class RptShiftHospitalCloseA4
    Inherits DevExpress.XtraReports.UI.XtraReport

    Partial Public Class HospitalCloseValues
        Public Property FacilityName As String = ""
        Public Property FacilitySubtitle As String = ""
        Public Property FacilityAddress As String = ""
        Public Property LogoPath As String = ""
        Public Property Title As String = ""
        Public Property ShiftNo As String = ""
        Public Property UserName As String = ""
        Public Property Khazena As String = ""
        Public Property Bank As String = ""
        Public Property OpenDate As String = ""
        Public Property CloseDate As String = ""
        Public Property HasBank As Boolean
        ''' <summary>
        ''' Seven slots (indices 0 to 6); FillRow writes them into cells 1 onward of a row and
        ''' leaves cell 0 as it is.
        ''' </summary>
        Public Property CashCells As String() = New String(6) {}
    End Class

    Public Sub PrepareReport(values As HospitalCloseValues, paper As String)
        If values Is Nothing Then Throw New ArgumentNullException(NameOf(values))

        XrFacilityName.Text = values.FacilityName
        XrFacilitySubtitle.Text = values.FacilitySubtitle
        XrFacilityAddress.Text = values.FacilityAddress

        ' The logo shows only when a path is given and that file exists, and ImageUrl is set only
        ' in that case.
        XrLogo.Visible = values.LogoPath <> "" AndAlso IO.File.Exists(values.LogoPath)
        If XrLogo.Visible Then XrLogo.ImageUrl = values.LogoPath

        XrTitle.Text = values.Title

        XrInfoShiftNo.Text = values.ShiftNo
        XrInfoUser.Text = values.UserName
        XrInfoKhazena.Text = values.Khazena
        ' Bank info needs both the flag and a non-empty name; otherwise the caption cell named
        ' XrInfoCaption3 and the value cell are removed, one from each row, so both rows keep the
        ' same cell count.
        Dim hasBank As Boolean = values.HasBank AndAlso values.Bank <> ""
        XrInfoBank.Text = If(hasBank, values.Bank, "")
        If Not hasBank Then
            Dim bankCaption As DevExpress.XtraReports.UI.XRTableCell = Nothing
            For Each c As DevExpress.XtraReports.UI.XRTableCell In XrShiftInfoLabels.Cells
                If c.Name = "XrInfoCaption3" Then bankCaption = c
            Next
            If bankCaption IsNot Nothing Then XrShiftInfoLabels.Cells.Remove(bankCaption)
            If XrShiftInfoValues.Cells.Contains(XrInfoBank) Then XrShiftInfoValues.Cells.Remove(XrInfoBank)
        End If
        XrInfoOpen.Text = values.OpenDate
        XrInfoClose.Text = values.CloseDate

        FillRow(XrCashRowCash, values.CashCells)
        FillRow(XrCashRowBank, values.BankCells)
        ' This row's visibility follows HasBank alone, unlike the info cells above, which also
        ' need a bank name.
        XrCashRowBank.Visible = values.HasBank

        XrCloseCashAjez.Text = values.CashAjez
        XrCloseCashFaied.Text = values.CashFaied
        XrCloseBankAjez.Text = values.BankAjez
        XrCloseBankFaied.Text = values.BankFaied
        XrCloseRowBank.Visible = values.HasBank
        XrCloseNetCaption.Text = values.NetCaption
        XrCloseNetValue.Text = values.NetValue
        XrCloseFatoraTotal.Text = values.FatoraTotal
        XrCloseFatoraByPay.Text = values.FatoraByPayKind
        XrCloseReceiptIn.Text = values.ReceiptIn
        XrCloseReceiptOut.Text = values.ReceiptOut
        XrCloseReceiptSettlement.Text = values.ReceiptSettlement

        XrPrintedBy.Text = values.PrintedBy

        ApplyPaper(paper)
    End Sub

    Public Sub FitToPageWidth()
        PrintingSystem.Document.AutoFitToPagesWidth = 1
    End Sub

    Private Sub ApplyPaper(paper As String)
        Landscape = False
        ' A paper value matching PaperA5, ignoring case, gives A5 with left and right margins of
        ' 20; every other value gives A4, always portrait.
        If String.Equals(paper, PaperA5, StringComparison.OrdinalIgnoreCase) Then
            PaperKind = DXPaperKind.A5
            Margins.Left = 20
            Margins.Right = 20
        Else
            PaperKind = DXPaperKind.A4
        End If
    End Sub

    Private Shared Sub FillRow(row As DevExpress.XtraReports.UI.XRTableRow, values As String())
        ' Cell i takes values(i - 1). For example, an 8-cell row with a 7-item array fills cells 1
        ' to 7. A shorter array or Nothing blanks the remaining cells, and Nothing entries become
        ' empty text.
        For i = 1 To row.Cells.Count - 1
            Dim txt = If(values IsNot Nothing AndAlso i - 1 < values.Length, values(i - 1), "")
            CType(row.Cells(i), DevExpress.XtraReports.UI.XRTableCell).Text = If(txt, "")
        Next
    End Sub

    Private Sub Detail_BeforePrint(sender As Object, e As System.ComponentModel.CancelEventArgs) _
        Handles Detail.BeforePrint

        ' Header rows get a dark background with white bold 9-point text, Total rows a tinted bold
        ' background, and any other kind a white background with regular 8.5-point text.
        Dim kind As String = Convert.ToString(GetCurrentColumnValue("RowKind"))
        Dim isHeader As Boolean = (kind = "Header")
        Dim isTotal As Boolean = (kind = "Total")

        Dim bold As Boolean = isHeader OrElse isTotal
        XrDataTable.BackColor = If(isHeader, DarkColor, If(isTotal, TintColor, Color.White))
        XrDataTable.ForeColor = If(isHeader, Color.White, TextColor)
        XrDataTable.Font = New DXFont("Tahoma", If(bold, 9.0F, 8.5F), If(bold, DXFontStyle.Bold, DXFontStyle.Regular))

        Dim count As Integer = XrDataRow.Cells.Count
        ' When ColumnCount is present and not DBNull, it is clamped between 1 and the cell count,
        ' so 12 on a 6-cell row shows 6 cells and 0 shows 1. Without it, all cells show. Every
        ' cell's visibility is set again for each record because the same controls print every
        ' row.
        Dim cc = GetCurrentColumnValue("ColumnCount")
        If cc IsNot Nothing AndAlso Not Convert.IsDBNull(cc) Then
            count = Math.Max(1, Math.Min(XrDataRow.Cells.Count, Convert.ToInt32(cc)))
        End If
        For i = 0 To XrDataRow.Cells.Count - 1
            CType(XrDataRow.Cells(i), DevExpress.XtraReports.UI.XRTableCell).Visible = (i < count)
        Next

    End Sub

End Class
