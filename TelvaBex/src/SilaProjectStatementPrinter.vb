' Assembles the project statement report from the statement service and previews it. BuildReport
' fetches the statement and fills the header values: facility, project, period, six summary cells
' and a printed-by line. It then applies number formats, captured once, to both the summary and
' the report sections before binding the display hooks. ShowPreview renders what BuildReport
' returns and hosts it modally in FrmReport. The helpers swallow their own errors, so missing
' facility or user data leaves blanks instead of stopping the print.
Imports System
Imports System.Globalization

''' <summary>
''' بوابة واحدة لتجهيز كشف المشروع وطباعته. الواجهة لا تعرف تفاصيل التقرير، بل
''' تطلب كشفًا جاهزًا؛ كل قاعدة عرض مصروفات وترقيم تبقى في طبقة التقرير.
''' </summary>
Public NotInheritable Class SilaProjectStatementPrinter
    Private Sub New()
    End Sub

    ''' <summary>
    ''' PrepareReport receives the header values before DataSource is set, and today is read once so
    ''' section building and number output use the same day.
    ''' </summary>
    Public Shared Function BuildReport(ByVal cs As String, ByVal projectId As Long, ByVal periodFrom As Date?, ByVal periodTo As Date?) As RptProjectStatement
        Dim statement = VelratoProjectStatementService.Build(cs, projectId, periodFrom, periodTo)
        Dim values As New RptProjectStatement.ProjectStatementValues()
        ' The facility header is filled first; if reading it fails, those fields keep their
        ' defaults.
        ReadFacilityCaptured(values, cs)
        values.ProjectNo = statement.ProjectNo
        values.ProjectName = statement.ProjectName
        values.CustomerName = statement.CustomerName
        values.StateName = statement.StateName
        values.Dates = DateText(statement.DateStart) & " - " & DateText(statement.DateFinish)
        ' The all-periods label appears only when both bounds are missing; a single missing bound
        ' shows a dash, for example "2024/01/01 - —" when only a start is given.
        values.Period = If(Not periodFrom.HasValue AndAlso Not periodTo.HasValue, "كل الفترات", DateText(periodFrom) & " - " & DateText(periodTo))
        ' Cell order is net revenue, total cost, net profit, margin (a dash when it has no value),
        ' receipts and payments.
        values.SummaryCells = New String() {
            VelratoProjectStatementService.Amount(statement.NetRevenue),
            VelratoProjectStatementService.Amount(statement.TotalCost),
            VelratoProjectStatementService.Amount(statement.NetProfit),
            If(statement.ProfitMargin.HasValue, VelratoProjectStatementService.Percent(statement.ProfitMargin.Value), "—"),
            VelratoProjectStatementService.Amount(statement.Receipts),
            VelratoProjectStatementService.Amount(statement.Payments)}
        Dim userName = CurrentUserName()
        ' The prefix is added only when a user name is found; the timestamp uses the local clock
        ' in invariant format.
        values.PrintedBy = (If(userName = "", "", "طبع بواسطة: " & userName & " | ")) &
            DateTime.Now.ToString("yyyy/MM/dd HH:mm", CultureInfo.InvariantCulture)
        ' One capture is reused for the summary, the sections and the display hooks.
        Dim numberFormats = VelratoNumberFormat.Capture(cs)
        VelratoProjectNumberOutput.ApplySummary(values, statement, numberFormats)

        Dim report = New RptProjectStatement()
        report.PrepareReport(values)
        Dim today = Date.Today
        report.DataSource = VelratoProjectNumberOutput.ApplySections(VelratoProjectStatementService.BuildReportSections(statement, today), statement, today, numberFormats)
        VelratoNumberDisplayHooks.BindOutput(report, New VelratoNumberDisplayHooks.OutputContext(numberFormats, Nothing, Nothing))
        VelratoNumberDisplayHooks.PrepareBound(report)
        Return report
    End Function

    Public Shared Sub ShowPreview(ByVal owner As IWin32Window, ByVal cs As String, ByVal projectId As Long, Optional ByVal periodFrom As Date? = Nothing, Optional ByVal periodTo As Date? = Nothing)
        Dim report = BuildReport(cs, projectId, periodFrom, periodTo)
        ' The document is created here, before it is assigned to the viewer.
        report.CreateDocument()
        Using form As New FrmReport()
            form.docViewer.DocumentSource = report
            form.docViewer.Refresh()
            form.DocumentTitel = "كشف المشروع"
            form.ShowDialog(owner)
        End Using
    End Sub

    Private Shared Function DateText(ByVal value As Date?) As String
        Return If(value.HasValue, value.Value.ToString("yyyy/MM/dd", CultureInfo.InvariantCulture), "—")
    End Function

    ''' <summary>
    ''' Uses the first row only. The title is blanked when it matches the connection string's
    ''' database name, ignoring case, and the logo is looked up under the rsc folder beside the
    ''' executable. Any exception is swallowed, keeping whatever was set before it.
    ''' </summary>
    Private Shared Sub ReadFacilityCaptured(ByVal values As RptProjectStatement.ProjectStatementValues, ByVal cs As String)
        Try
            Dim table = VelratoBranchInfoProvider.ReadInfoCaptured(0, cs)
            If table Is Nothing OrElse table.Rows.Count = 0 Then Return
            Dim row = table.Rows(0)
            Dim title = Convert.ToString(row("Titel"), CultureInfo.InvariantCulture).Trim()
            If String.Equals(title, (New System.Data.SqlClient.SqlConnectionStringBuilder(cs)).InitialCatalog, StringComparison.OrdinalIgnoreCase) Then title = ""
            values.FacilityName = title
            values.FacilitySubtitle = Convert.ToString(row("SubTitel"), CultureInfo.InvariantCulture).Trim()
            values.FacilityAddress = Convert.ToString(row("Adress"), CultureInfo.InvariantCulture).Trim()
            Dim logo = Convert.ToString(row("ImagePath"), CultureInfo.InvariantCulture).Trim()
            values.LogoPath = If(logo = "", "", Application.StartupPath & "\rsc\" & logo)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Reads the same four fields through separate OBJ.GetValue queries and compares the title with
    ''' OBJ.SQLconn's database name.
    ''' </summary>
    Private Shared Sub ReadFacility(ByVal values As RptProjectStatement.ProjectStatementValues)
        Try
            Dim title = Convert.ToString(OBJ.GetValue("SELECT TOP(1) Titel AS name1 FROM TblInfo", "name1")).Trim()
            If String.Equals(title, OBJ.SQLconn.Database, StringComparison.OrdinalIgnoreCase) Then title = ""
            values.FacilityName = title
            values.FacilitySubtitle = Convert.ToString(OBJ.GetValue("SELECT TOP(1) SubTitel AS name2 FROM TblInfo", "name2")).Trim()
            values.FacilityAddress = Convert.ToString(OBJ.GetValue("SELECT TOP(1) Adress AS address FROM TblInfo", "address")).Trim()
            Dim logo = Convert.ToString(OBJ.GetValue("SELECT TOP(1) ImagePath AS image_path FROM TblInfo", "image_path")).Trim()
            values.LogoPath = If(logo = "", "", Application.StartupPath & "\rsc\" & logo)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string when UserDr is Nothing, lacks a UserName column, or reading it
    ''' throws.
    ''' </summary>
    Private Shared Function CurrentUserName() As String
        Try
            If UserDr IsNot Nothing AndAlso UserDr.Table.Columns.Contains("UserName") Then
                Return Convert.ToString(UserDr("UserName"), CultureInfo.InvariantCulture).Trim()
            End If
        Catch
        End Try
        Return ""
    End Function
End Class
