' Builds a printable daily report of one representative's visits from a route table, copying each
' visit into a fresh local table of display strings and counting totals along the way. Build fills
' the table, binds it as the data source and sets named report parameters, including a single
' totals line. ExportText then renders the bound report and returns it as plain text. The
' remaining helpers format times and company fields, look up parameters and style header labels
' and table cells.
Imports System.IO
Imports DevExpress.XtraPrinting

''' <summary>
''' تقرير زيارات المندوب اليومي — جدول تفصيلي
''' كل زيارة في صف بالجدول.
''' </summary>
Partial Public Class RptCrmRepVisits

    ''' <summary>
    ''' Returns a ready report, or disposes it and rethrows on any failure, so the caller never
    ''' holds a half-built instance. The route table must supply MatchText, Minutes, CheckInLocal,
    ''' CheckOutLocal, PartyName, ActivityName and DistanceMeters columns.
    ''' </summary>
    Public Shared Function Build(route As DataTable, repName As String, dayText As String,
                                 company As DataRow) As RptCrmRepVisits
        Dim report As New RptCrmRepVisits
        Try
            Dim data As DataTable = New DataTable("Visits") With {.Locale = Globalization.CultureInfo.InvariantCulture}
            data.Columns.Add("RowNo", GetType(Integer))
            data.Columns.Add("CheckInLocal", GetType(String))
            data.Columns.Add("CheckOutLocal", GetType(String))
            data.Columns.Add("Minutes", GetType(String))
            data.Columns.Add("PartyName", GetType(String))
            data.Columns.Add("ActivityName", GetType(String))
            data.Columns.Add("Distance", GetType(String))
            data.Columns.Add("MatchText", GetType(String))

            Dim totalVisits As Integer = 0
            Dim matched As Integer = 0
            Dim distant As Integer = 0
            Dim totalMinutes As Long = 0
            ' totalVisits doubles as the running row number, so the first visit is numbered 1. An
            ' empty route gives an empty table and totals of zero.
            For Each row As DataRow In route.Rows
                totalVisits += 1
                Dim match As String = Convert.ToString(row("MatchText"))
                If match = "مطابق" Then matched += 1
                ' A match text can raise matched, distant or neither, and the three counts need
                ' not add up to totalVisits.
                If match.StartsWith("بعيد", StringComparison.Ordinal) Then distant += 1
                Dim minutes As Long = 0
                ' Null minutes add nothing to totalMinutes and show as a dash, while a stored 0
                ' shows as "0".
                If Not row.IsNull("Minutes") Then
                    minutes = Convert.ToInt64(row("Minutes"), Globalization.CultureInfo.InvariantCulture)
                    totalMinutes += minutes
                End If
                data.Rows.Add(totalVisits,
                              TimeText(row, "CheckInLocal"),
                              TimeText(row, "CheckOutLocal"),
                              If(minutes = 0 AndAlso row.IsNull("Minutes"), "—", minutes.ToString("n0", Globalization.CultureInfo.InvariantCulture)),
                              Convert.ToString(row("PartyName")),
                              Convert.ToString(row("ActivityName")),
                              If(row.IsNull("DistanceMeters"), "—",
                                 Convert.ToInt64(row("DistanceMeters"), Globalization.CultureInfo.InvariantCulture).ToString("n0", Globalization.CultureInfo.InvariantCulture)),
                              match)
            Next

            report.DataSource = data
            report.DataMember = ""
            report.RequestParameters = False
            ' Missing company columns or a Nothing company row yield empty strings, not errors.
            SetParameter(report, "CompanyName", Text(company, "Titel"))
            SetParameter(report, "CompanySubName", Text(company, "SubTitel"))
            SetParameter(report, "CompanyAddressParam", Text(company, "Adress"))
            ' A Nothing name or day becomes an empty string before trimming, so Trim never runs on
            ' Nothing.
            SetParameter(report, "RepName", (If(repName, String.Empty)).Trim())
            SetParameter(report, "DayText", (If(dayText, String.Empty)).Trim())
            ' For example, 12 visits with 9 matched, 2 distant and 340 minutes gives one line
            ' holding 12, 9, 2 and 340 in that order, with n0 grouping, such as 1,250 for larger
            ' numbers.
            SetParameter(report, "TotalsText",
                         $"{totalVisits.ToString("n0", Globalization.CultureInfo.InvariantCulture)} زيارة — " &
                         $"{matched.ToString("n0", Globalization.CultureInfo.InvariantCulture)} مطابقة — " &
                         $"{distant.ToString("n0", Globalization.CultureInfo.InvariantCulture)} بعيدة — " &
                         $"المدة {totalMinutes.ToString("n0", Globalization.CultureInfo.InvariantCulture)} دقيقة")
            VelratoReportBranding.ApplyFooter(report)
            Return report
        Catch
            report.Dispose()
            Throw
        End Try
    End Function

    Public Function ExportText() As String
        ' The document must be generated before export, otherwise there are no pages to write.
        CreateDocument()
        Using ms As New MemoryStream()
            ExportToText(ms, New TextExportOptions() With {.Encoding = System.Text.Encoding.UTF8})
            Return System.Text.Encoding.UTF8.GetString(ms.ToArray())
        End Using
    End Function

    Private Shared Function TimeText(row As DataRow, field As String) As String
        If row.IsNull(field) Then Return "—"
        ' SpecifyKind only relabels the value and does not shift it, so a stored 14:05 prints as
        ' 14:05 on a 24-hour clock.
        Return DateTime.SpecifyKind(CDate(row(field)), DateTimeKind.Local).ToString("HH:mm", Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Shared Sub SetParameter(report As DevExpress.XtraReports.UI.XtraReport, name As String, value As Object)
        Dim parameter As DevExpress.XtraReports.Parameters.Parameter = report.Parameters(name)
        ' A parameter name the report does not define is silently skipped.
        If parameter IsNot Nothing Then parameter.Value = value
    End Sub

    Private Shared Function Text(row As DataRow, field As String) As String
        If row Is Nothing OrElse Not row.Table.Columns.Contains(field) OrElse row.IsNull(field) Then Return String.Empty
        Return Convert.ToString(row(field), Globalization.CultureInfo.InvariantCulture).Trim()
    End Function

    ''' <summary>
    ''' Each label spans the full 747-unit width from the left edge. Its text comes from an
    ''' expression evaluated at print time.
    ''' </summary>
    Private Shared Sub HeaderText(label As DevExpress.XtraReports.UI.XRLabel, name As String, expression As String, top As Single, height As Single, size As Single, bold As Boolean)
        label.Name = name
        label.LocationFloat = New DevExpress.Utils.PointFloat(0.0!, top)
        label.SizeF = New System.Drawing.SizeF(747.0!, height)
        label.Font = New DevExpress.Drawing.DXFont("Segoe UI", size, If(bold, DevExpress.Drawing.DXFontStyle.Bold, DevExpress.Drawing.DXFontStyle.Regular))
        label.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        label.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", expression))
        ' Turning off style priority lets these local font and alignment settings win over any
        ' style applied to the label.
        label.StylePriority.UseFont = False
        label.StylePriority.UseTextAlignment = False
    End Sub

    Private Shared Sub CaptionCell(cell As DevExpress.XtraReports.UI.XRTableCell, name As String, caption As String, weight As Double)
        cell.Name = name
        cell.Text = caption
        cell.Weight = weight
        cell.Font = New DevExpress.Drawing.DXFont("Segoe UI", 10.0!, DevExpress.Drawing.DXFontStyle.Bold)
        ' Caption cells get a fixed light background and bold 10-point text, with style priority
        ' turned off so these settings stick.
        cell.BackColor = System.Drawing.Color.FromArgb(CType(CType(236, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(245, Byte), Integer))
        cell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        cell.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 100.0!)
        cell.StylePriority.UseFont = False
        cell.StylePriority.UseBackColor = False
        cell.StylePriority.UseTextAlignment = False
        cell.StylePriority.UsePadding = False
    End Sub

    ''' <summary>
    ''' Value cells get their text from an expression at print time, and keep the report's font and
    ''' background because only alignment and padding opt out of styling.
    ''' </summary>
    Private Shared Sub ValueCell(cell As DevExpress.XtraReports.UI.XRTableCell, name As String, expression As String, weight As Double)
        cell.Name = name
        cell.Weight = weight
        cell.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleCenter
        cell.Padding = New DevExpress.XtraPrinting.PaddingInfo(4, 4, 2, 2, 100.0!)
        cell.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", expression))
        cell.StylePriority.UseTextAlignment = False
        cell.StylePriority.UsePadding = False
    End Sub

End Class
