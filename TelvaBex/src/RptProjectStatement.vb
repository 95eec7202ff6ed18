' Fills a DevExpress report with one project's statement and styles its detail rows. PrepareReport
' copies a ProjectStatementValues object into the header, info table, summary cells and footer,
' and it throws when that object is Nothing. Detail_BeforePrint runs once per data row. It reads
' the RowKind and ColumnCount columns to pick colours, font and visible column widths. The shared
' colours are used by that handler.
Imports System.ComponentModel
Imports DevExpress.XtraReports.UI

Public Class RptProjectStatement

    ''' <summary>
    ''' DarkColor is the header row background, TintColor is the total row background, and TextColor
    ''' is the text colour of every row that is not a header.
    ''' </summary>
    Private Shared ReadOnly DarkColor As Color = Color.FromArgb(36, 86, 96)
    Private Shared ReadOnly TintColor As Color = Color.FromArgb(238, 245, 247)
    Private Shared ReadOnly BorderColorValue As Color = Color.FromArgb(213, 224, 228)
    Private Shared ReadOnly TextColor As Color = Color.FromArgb(25, 48, 57)
    Private Shared ReadOnly MutedColor As Color = Color.FromArgb(85, 98, 105)

    Public Sub PrepareReport(ByVal values As ProjectStatementValues)

        If values Is Nothing Then
            Throw New ArgumentNullException(NameOf(values))
        End If

        XrFacilityName.Text = values.FacilityName
        XrFacilitySubtitle.Text = values.FacilitySubtitle
        XrFacilityAddress.Text = values.FacilityAddress
        ' The logo shows only when the path is non-empty and the file exists. Otherwise it is
        ' hidden, and ImageUrl keeps whatever value it had.
        XrLogo.Visible = values.LogoPath <> "" AndAlso IO.File.Exists(values.LogoPath)
        If XrLogo.Visible Then XrLogo.ImageUrl = values.LogoPath

        XrTitle.Text = values.Title

        XrInfoProjectNo.Text = values.ProjectNo
        XrInfoProjectName.Text = values.ProjectName
        XrInfoCustomer.Text = values.CustomerName

        '-------------------- حذف عمود العميل للمشاريع غير المرتبطة --------------------
        If String.IsNullOrWhiteSpace(values.CustomerName) Then
            ' When there is no customer, the caption cell named XrInfoCaption2 and the value cell
            ' are both removed, so the info table does not show an empty column. Each removal is
            ' guarded, so a second call finds nothing and does not fail.
            Dim customerCaption As XRTableCell = Nothing
            For Each cptCell As XRTableCell In XrInfoLabels.Cells
                If cptCell.Name = "XrInfoCaption2" Then customerCaption = cptCell
            Next
            If customerCaption IsNot Nothing Then XrInfoLabels.Cells.Remove(customerCaption)
            If XrInfoValues.Cells.Contains(XrInfoCustomer) Then XrInfoValues.Cells.Remove(XrInfoCustomer)
        End If
        XrInfoState.Text = values.StateName
        XrInfoDates.Text = values.Dates
        XrInfoPeriod.Text = values.Period

        ' These six cells take SummaryCells entries by position.
        Dim summaryCells As XRTableCell() = New XRTableCell() {XrSumRevenue, XrSumCost, XrSumProfit, XrSumMargin, XrSumReceipts, XrSumPayments}
        For i As Integer = 0 To summaryCells.Length - 1
            ' A missing array, a short array or a Nothing entry gives an empty cell. For example,
            ' a four-element array leaves Receipts and Payments blank.
            Dim summaryValue As String = If(values.SummaryCells Is Nothing OrElse i >= values.SummaryCells.Length, "", If(values.SummaryCells(i), ""))
            summaryCells(i).Text = summaryValue
        Next

        XrPrintedBy.Text = values.PrintedBy

    End Sub

    Private Sub Detail_BeforePrint(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Detail.BeforePrint

        ' RowKind "Header" gives white bold 9pt text on the dark colour. "Total" gives bold text
        ' on the tint. Any other value, including a null one, gives regular 8.5pt text on white.
        Dim rowKind As String = Convert.ToString(GetCurrentColumnValue("RowKind"))
        Dim isHeader As Boolean = rowKind = "Header"
        Dim isTotal As Boolean = rowKind = "Total"
        Dim emphasizeRow As Boolean = isHeader OrElse isTotal

        XrDataTable.BackColor = If(isHeader, DarkColor, If(isTotal, TintColor, Color.White))
        XrDataTable.ForeColor = If(isHeader, Color.White, TextColor)
        XrDataTable.Font = New DevExpress.Drawing.DXFont("Tahoma", If(emphasizeRow, 9.0!, 8.5!), If(emphasizeRow, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXFontStyle.Regular))

        ' All cells show by default. ColumnCount is clamped to between 1 and the cell count, so
        ' with 8 cells a value of 0 becomes 1 and 12 becomes 8.
        Dim columns As Integer = XrDataRow.Cells.Count
        Dim columnCountValue As Object = GetCurrentColumnValue("ColumnCount")
        If columnCountValue IsNot Nothing AndAlso Not Convert.IsDBNull(columnCountValue) Then
            columns = Math.Max(1, Math.Min(XrDataRow.Cells.Count, Convert.ToInt32(columnCountValue)))
        End If

        ' Hidden cells shrink to weight 0.001. The first column gets 2.2, and a three-column row
        ' widens its third column to 1.8. Weights 2.2, 1 and 1.8 give the first column about 44%
        ' of the width.
        For i As Integer = 0 To XrDataRow.Cells.Count - 1
            Dim cell As XRTableCell = XrDataRow.Cells(i)
            cell.Visible = i < columns
            If i >= columns Then
                cell.Weight = 0.001
            ElseIf i = 0 Then
                cell.Weight = 2.2
            ElseIf columns = 3 AndAlso i = 2 Then
                cell.Weight = 1.8
            Else
                cell.Weight = 1.0
            End If
        Next

    End Sub

    ''' <summary>
    ''' Every string defaults to empty, and Title has a non-empty default. SummaryCells starts as
    ''' six Nothing entries, which PrepareReport prints as blanks.
    ''' </summary>
    Public Class ProjectStatementValues
        Public Property FacilityName As String = ""
        Public Property FacilitySubtitle As String = ""
        Public Property FacilityAddress As String = ""
        Public Property LogoPath As String = ""
        Public Property Title As String = "كشف المشروع"
        Public Property ProjectNo As String = ""
        Public Property ProjectName As String = ""
        Public Property CustomerName As String = ""
        Public Property StateName As String = ""
        Public Property Dates As String = ""
        Public Property Period As String = ""
        Public Property SummaryCells As String() = New String(5) {}
        Public Property PrintedBy As String = ""
    End Class

End Class
