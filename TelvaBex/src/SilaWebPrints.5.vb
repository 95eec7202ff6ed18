Imports DevExpress.Drawing.Printing
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraRichEdit
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO

Partial Public NotInheritable Class SilaWebPrints

    Private Shared Function RenderInvoiceRoll(cs As String, user As PrintUser, sheet As DataRow, formType As Long, documentId As Long, sheetName As String,
            resturant As Boolean, hideMelsavel As Boolean, Optional beforeExport As Action(Of XtraReport) = Nothing) As Byte()
        Dim sheetId = CLng(Num(sheet, "SheetID"))
        If resturant AndAlso Num(user.Security, "AllowPrintFatora") <> 1 Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        Dim report = New RptFatoraReceipt
        Dim captured = VelratoNumberFormat.Capture(cs)
        ApplyStoredLayout(cs, report, "RptFatoraReceipt", sheetId)
        If Num(user.Prog, "HideFatoraQR") = 1 Then
            Dim BarBand = report.Bands(DevExpress.XtraReports.UI.BandKind.PageHeader)
            If BarBand IsNot Nothing Then BarBand.Visible = False
            SetVisible(report, "BarCode_label", False)
            Dim Detail = report.Bands(DevExpress.XtraReports.UI.BandKind.ReportFooter)
            If Detail IsNot Nothing Then Detail.HeightF = 145
        End If
        Dim reportData = Table(cs, SilaFatoraPrintQueryBuilder.BuildFatoraPrintQuery("", documentId, sheetId, "AND (HideRow=0 OR HideRow IS NULL)", False))
        If reportData.Rows.Count = 0 Then Throw New SilaWebRejection("WEB_PRINT_NOT_FOUND", "")
        Dim snap = Snapshot(reportData, user.SysCurrName)
        Dim fatoraNote = snap.FatoraNote
        If resturant AndAlso fatoraNote.Trim = "" AndAlso snap.TreeOnlyName.Trim <> "" Then fatoraNote = snap.TreeOnlyName
        Dim treeMelsavelAmount As Decimal = 0
        Dim treeMelsavelValue As Decimal? = Nothing
        If Not hideMelsavel AndAlso snap.TreeID <> 0 Then treeMelsavelValue = PrintableTreeMelsavel(cs, user, snap.TreeID, snap.CurrID)
        If treeMelsavelValue.HasValue Then
            treeMelsavelAmount = treeMelsavelValue.Value
        Else
            hideMelsavel = True
        End If
        report.DataSource = reportData
        Dim info = InfoRow(reportData)
        Dim bottomNote As String = Txt(sheet, "FatoraBottomNote")
        Dim logoBox = TryCast(report.FindControl("Logo", True), XRPictureBox)
        If logoBox IsNot Nothing Then logoBox.ImageUrl = System.IO.Path.Combine(Application.StartupPath, "rsc") & "\" & Txt(info, "ImagePath")
        SetParam(report, "FatoraTitel", Txt(info, "Titel"))
        SetParam(report, "Note", If(bottomNote <> "", bottomNote, Txt(info, "Note")))
        SetParam(report, "Adress", Txt(info, "Adress"))
        If resturant Then
            SetParam(report, "ReportTitel", sheetName & " | طلبية رقــم : ")
            SetParam(report, "FatoraID", snap.TalabyaID)
        Else
            SetParam(report, "ReportTitel", sheetName & " رقـم : ")
            SetParam(report, "FatoraID", snap.FatoraID)
        End If
        SetParam(report, "UserName", user.Name)
        SetParam(report, "FatoraNote", fatoraNote)
        SetParam(report, "FatoraPCs", snap.FatoraPCs)
        SetParam(report, "TreeName", snap.TreeName)
        If Not resturant AndAlso treeMelsavelAmount <> 0 Then
            SetParam(report, "LblTreeMelsavel", BalanceBranchPrefix(user) & "الـرصــيـــــد : [ " & treeMelsavelAmount.ToString("N3", CultureInfo.CurrentCulture) & " ] " & snap.CurrName.Split("-"c)(0).Trim)
        Else
            SetParam(report, "LblTreeMelsavel", "")
        End If
        If snap.TreeID_Card <> 0 AndAlso snap.CurrFatoraAlmadfoCard <> 0 Then
            SetParam(report, "FatoraInfo", "المدفــوع : " & snap.CurrFatoraAlmadfoCard.ToString("N3", System.Globalization.CultureInfo.CurrentCulture) & " د.ل. بـالمصرف")
        Else
            SetParam(report, "FatoraInfo", snap.EstehqaqInfo)
        End If
        If formType = 5 OrElse formType = 17 OrElse hideMelsavel Then SetParam(report, "LblTreeMelsavel", "")
        If snap.TreeID = 0 Then SetVisible(report, "XrHesabInfo", False)
        Dim showPrices = InvoiceAmountsAllowed(user)
        ProtectNativePrintSource(report, reportData, user, showPrices)
        Dim numberParameters = InvoiceNumberParameters(reportData, snap.CurrFatoraAlsafy)
        If Not showPrices Then numberParameters.Remove("FinalAlsafy")
        beforeExport?.Invoke(report)
        ApplyDocumentState(report, cs, "TblFatora", "FatoraID", sheetId, documentId)
        Return ExportNumberPdf(report, captured, numberParameters, {"FatoraPCs"})
    End Function

    Friend Shared Function RenderReceipt(cs As String, user As PrintUser, sheetId As Long, documentId As Long, ByRef paper As String, Optional beforeExport As Action(Of XtraReport) = Nothing) As Byte()
        Dim sheet = FirstRow(cs, "SELECT * FROM dbo.TblSheet WHERE SheetID=@s", "@s", sheetId) : If sheet Is Nothing Then Throw New SilaWebRejection("WEB_PRINT_NOT_FOUND", "")
        Dim formType = CLng(Num(sheet, "DocumentType"))
        DemandPrint(user, SilaPermissionCatalog.ReceiptPermissionKey(formType, "Print"))
        If formType = 19 OrElse formType = 20 Then Return RenderCurrencyEsal(cs, user, sheet, formType, sheetId, documentId, paper, beforeExport)
        Dim report = New RptEsal
        Dim captured = VelratoNumberFormat.Capture(cs)
        ApplyStoredLayout(cs, report, "RptEsal", sheetId)
        Dim reportData = Table(cs, "SELECT (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_ma) AS TreeName_ma, " &
            "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_da) AS TreeName_da, " &
            "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID_ma) AS TreeCostName_ma, " &
            "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID_da) AS TreeCostName_da, " &
            "(SELECT ProjectName FROM TblProject WHERE ProjectID=a.ProjectID) AS ProjectName, (SELECT BranchName FROM TblBranch WHERE BranchID=a.BranchID) AS BranchName, * FROM TblEsal a WHERE EsalID=" & documentId.ToString(CultureInfo.InvariantCulture) & " AND DocumentType=" & sheetId.ToString(CultureInfo.InvariantCulture))
        If reportData.Rows.Count = 0 Then Throw New SilaWebRejection("WEB_PRINT_NOT_FOUND", "")
        Dim row = reportData.Rows(0)
        report.DataSource = reportData
        ApplyInfo(report, InfoRow(reportData), "", True)
        ApplySignature(report, user.SignPath)
        Dim currencyId = CLng(Num(row, "CurrID"))
        Dim currencyName = Convert.ToString(Scalar(cs, "SELECT CurrName FROM dbo.TblCurrency WHERE CurrID=@c", "@c", currencyId), CultureInfo.InvariantCulture).Split("-"c)(0).Trim
        SetParam(report, "ReportTitel", Txt(sheet, "SheetName") & " - " & currencyName)
        SetParam(report, "UserName", user.Name)
        Dim taradodTreeId = 0L
        If formType = 8 OrElse formType = 12 Then
            SetParam(report, "TreeName", Txt(row, "TreeName_da"))
            SetParam(report, "TreeName2", Txt(row, "TreeName_ma"))
            taradodTreeId = CLng(Num(row, "TreeID_da"))
        ElseIf formType = 9 Then
            SetParam(report, "TreeName", Txt(row, "TreeName_ma"))
            SetParam(report, "TreeName2", Txt(row, "TreeName_da"))
            taradodTreeId = CLng(Num(row, "TreeID_ma"))
        End If
        SetParam(report, "CharTotal", NumberAmountInWords(captured, Num(row, "CurrEsalAlQema"), currencyName))
        If formType = 8 OrElse formType = 12 OrElse formType = 9 Then
            ApplyScopedBalanceLabel(report, cs, user, taradodTreeId, currencyId, currencyName)
            SetParam(report, "Sig", "اسم المستلم والتوقيع")
        End If
        If Num(sheet, "ChEsalSarfDriver") = 1 OrElse Num(user.Prog, "HideTreeMelsavel") = 1 Then SetParam(report, "LblTreeMelsavel", "")
        paper = "A4"
        If Num(user.Prog, "PaperType") - 1 = 1 Then paper = "A5" : report.PaperKind = DXPaperKind.A5 : report.Landscape = True : report.Margins.Right = 20 : report.Margins.Left = 20
        ProtectNativePrintSource(report, reportData, user, True)
        beforeExport?.Invoke(report)
        ApplyDocumentState(report, cs, "TblEsal", "EsalID", sheetId, documentId)
        Return ExportNumberPdf(report, captured, Nothing, Nothing)
    End Function

    Private Shared Function RenderCurrencyEsal(cs As String, user As PrintUser, sheet As DataRow, formType As Long, sheetId As Long, documentId As Long, ByRef paper As String, Optional beforeExport As Action(Of XtraReport) = Nothing) As Byte()
        Dim report = New RptEsal
        Dim captured = VelratoNumberFormat.Capture(cs)
        ApplyStoredLayout(cs, report, "RptEsal", sheetId)
        Dim reportData = Table(cs, "SELECT (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_ma) AS TreeName_ma, " &
            "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_da) AS TreeName_da, " &
            "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_Customer) AS TreeName_Customer, " &
            "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID_ma) AS TreeCostName_ma, " &
            "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID_da) AS TreeCostName_da, " &
            "(SELECT ProjectName FROM TblProject WHERE ProjectID=a.ProjectID) AS ProjectName, (SELECT BranchName FROM TblBranch WHERE BranchID=a.BranchID) AS BranchName, " &
            "(SELECT CurrName FROM TblCurrency WHERE CurrID=a.CurrID_ma) AS CurrName_ma, " &
            "(SELECT CurrName FROM TblCurrency WHERE CurrID=a.CurrID_da) AS CurrName_da, * FROM TblEsal a WHERE EsalID=" & documentId.ToString(CultureInfo.InvariantCulture) & " AND DocumentType=" & sheetId.ToString(CultureInfo.InvariantCulture))
        If reportData.Rows.Count = 0 Then Throw New SilaWebRejection("WEB_PRINT_NOT_FOUND", "")
        Dim row = reportData.Rows(0)
        report.DataSource = reportData
        ApplyInfo(report, InfoRow(reportData), "", True)
        ApplySignature(report, user.SignPath)
        Dim ma = formType = 20
        Dim currMaName = Txt(row, "CurrName_ma").Split("-"c)(0).Trim
        Dim currDaName = Txt(row, "CurrName_da").Split("-"c)(0).Trim
        SetParam(report, "ReportTitel", Txt(sheet, "SheetName") & " - " & currDaName)
        SetParam(report, "UserName", user.Name)
        Dim alkhasmLabel = TryCast(report.FindControl("XrLabelAlkhasm", True), XRLabel)
        If alkhasmLabel IsNot Nothing Then alkhasmLabel.Text = "سـعر الصـرف :"
        SetParam(report, "TreeName", Txt(row, If(ma, "TreeName_ma", "TreeName_da")))
        SetParam(report, "TreeName2", Txt(row, If(ma, "TreeName_da", "TreeName_ma")))
        BindText(report, "XrAlkhasm", If(ma, "[CurrSarf_da]", "[CurrSarf_ma]"))
        BindText(report, "XrEsalAlQema", If(ma, "[CurrEsalAlQema_da]", "[CurrEsalAlQema_ma]"))
        SetParam(report, "CharTotal", NumberAmountInWords(captured, Num(row, "CurrEsalAlQema_da"), currDaName))
        Dim taradodTreeId = CLng(Num(row, If(ma, "TreeID_ma", "TreeID_da")))
        Dim taradodCurrencyId = CLng(Num(row, If(ma, "CurrID_ma", "CurrID_da")))
        ApplyScopedBalanceLabel(report, cs, user, taradodTreeId, taradodCurrencyId, If(ma, currMaName, currDaName))
        SetParam(report, "Sig", "اسم المستلم والتوقيع")
        If Num(user.Prog, "HideTreeMelsavel") = 1 Then SetParam(report, "LblTreeMelsavel", "")
        paper = "A4"
        If Num(user.Prog, "PaperType") = 1 Then paper = "A5" : report.PaperKind = DXPaperKind.A5 : report.Landscape = True : report.Margins.Right = 20 : report.Margins.Left = 20
        ProtectNativePrintSource(report, reportData, user, True)
        beforeExport?.Invoke(report)
        ApplyDocumentState(report, cs, "TblEsal", "EsalID", sheetId, documentId)
        Return ExportNumberPdf(report, captured, Nothing, Nothing)
    End Function

    Private Shared Sub BindText(report As XtraReport, controlName As String, expression As String)
        Dim label = TryCast(report.FindControl(controlName, True), XRLabel)
        If label IsNot Nothing Then label.ExpressionBindings.Clear() : label.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", expression))
    End Sub

    Friend Shared Function RenderStatement(cs As String, user As PrintUser, accountId As Long, fromDate As Date, toDate As Date) As Byte()
        Dim statement = SilaScopedAccountBalance.ReadWebStatement(cs, user.SessionID, user.Web.UserNo,
            accountId, fromDate, toDate,
            Nothing, 0L, Nothing, Nothing, "accounting.accountmovement", False, True)
        Return RenderNativeStatement(cs, user, statement, "تقرير كـشـف حسـاب")
    End Function

    Private Shared Function RenderStatementReport(cs As String, user As PrintUser, job As DataRow, Optional captured As ReportResult = Nothing) As Byte()
        Select Case Txt(job, "ReportKey")
            Case Else
                Dim result = If(captured, LoadReport(cs, user, job, True))
                If result.NativeStatement Is Nothing Then Throw New SilaWebRejection("WEB_REPORT_SOURCE_UNAVAILABLE", "")
                job.Table.ExtendedProperties("NativeStatement") = result.NativeStatement
                Return RenderNativeStatement(cs, user, result.NativeStatement, Txt(result.Entry, "Title"))
        End Select
    End Function

    Private Shared Function ReadNativeStatementReport(
    c As SqlClient.SqlConnection,
    tx As SqlClient.SqlTransaction,
    source As String,
    user As PrintUser,
    key As String,
    shown As Dictionary(Of String, Object)) As SilaWebNativeStatement
        Dim dates = StatementReportDates(shown)
        Dim treeId = StatementReportTreeId(source, key, shown, user.Web.UserNo)
        Dim loadedParam = Function(name As String) As Long?
                              Return LongParamValue(shown, name)
                          End Function
        Dim waitingOnly As Boolean = shown.ContainsKey("waiting_only") AndAlso shown("waiting_only") IsNot Nothing AndAlso Convert.ToBoolean(shown("waiting_only"), CultureInfo.InvariantCulture)
        Dim orderByDate As Boolean = Not shown.ContainsKey("order_by_date") OrElse shown("order_by_date") Is Nothing OrElse Convert.ToBoolean(shown("order_by_date"), CultureInfo.InvariantCulture)
        Return SilaScopedAccountBalance.ReadWebStatementCaptured(c, tx, source, user.SessionID, user.Web.UserNo, treeId,
        dates.Item1, dates.Item2, user.StatementBranchID,
        loadedParam.Invoke("curr_id").GetValueOrDefault, loadedParam.Invoke("tree_cost_id"), loadedParam.Invoke("project_id"),
        If(key = "cashbox_statement", "accounting.cashboxstatement", "accounting.accountmovement"),
        waitingOnly, orderByDate)
    End Function

    Private Shared Function RenderNativeStatement(source As String, user As PrintUser, captured As SilaWebNativeStatement, title As String) As Byte()
        If captured Is Nothing OrElse Not SilaScopedAccountBalance.IsWebStatementCurrent(captured) Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        user.StatementBranchID = captured.Request.BranchID
        Dim rows = New DataTable("ReportDT")
        For Each fieldName In {"DocumentDate", "DocumentNo", "QaidID", "DocumentTypeName", "TreeName", "ma", "da", "Melsavel", "Note"}
            rows.Columns.Add(fieldName, GetType(Object))
        Next
        For Each sourceRow As DataRow In captured.CatalogRows().Rows
            rows.Rows.Add(sourceRow("DocumentDate"), sourceRow("DocumentNo"), sourceRow("QaidID"), sourceRow("DocumentTypeName"), sourceRow("TreeName"), sourceRow("Debit"), sourceRow("Credit"), sourceRow("Balance"), sourceRow("Note"))
        Next
        Dim treeMelsavelBefore = captured.Amount(0, "__Number_TreeMelsavel")
        Dim treeMelsavelBetween = captured.Amount(1, "__Number_TreeMelsavel")
        Dim exported = RenderTreeHaraka(source, user, rows, captured.AccountName, captured.FromDate, captured.ToDate, treeMelsavelBefore, treeMelsavelBetween, treeMelsavelBefore + treeMelsavelBetween, captured.Request.TreeID, title, SilaScopedAccountBalance.PrintBranchName(captured.Request), captured.CatalogTotals(), captured.CurrencyName)
        If Not SilaScopedAccountBalance.IsWebStatementCurrent(captured) Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
        Return exported
    End Function

    Private Shared Function RenderTreeHaraka(cs As String, user As PrintUser, rows As DataTable, accountName As String,
            fromDate As Date, toDate As Date, before As Decimal, between As Decimal, final As Decimal,
            accountId As Long, title As String, headerNote As String,
            Optional currencyTotals As DataTable = Nothing, Optional currencyName As String = "") As Byte()
        Dim captured = VelratoNumberFormat.Capture(cs)
        Dim report = New RptTreeHaraka
        ApplyStoredLayout(cs, report, "RptTreeHaraka", 0L)
        report.DataSource = rows
        Dim branchData = VelratoBranchInfoProvider.ReadInfoCaptured(user.StatementBranchID.ToString(CultureInfo.InvariantCulture), cs)
        Dim branchRow = If(branchData IsNot Nothing AndAlso branchData.Rows.Count > 0, branchData.Rows(0), Nothing)
        Dim logoBox = TryCast(report.FindControl("Logo", True), XRPictureBox)
        If logoBox IsNot Nothing Then
            Dim logoPath = System.IO.Path.Combine(Application.StartupPath, "rsc", Txt(branchRow, "ImagePath").Trim)
            logoBox.ImageUrl = If(Txt(branchRow, "ImagePath").Trim <> "" AndAlso File.Exists(logoPath), logoPath, "")
            logoBox.ImageAlignment = LogoAlignment(Num(branchRow, "LogoSetting"))
        End If
        SetParam(report, "FatoraTitel", Txt(branchRow, "Titel"))
        SetParam(report, "FatoraSubTitel", Txt(branchRow, "SubTitel"))
        SetParam(report, "Adress", Txt(branchRow, "Adress"))
        SetParam(report, "FatoraTitel_2", Txt(branchRow, "Titel_2"))
        SetParam(report, "FatoraSubTitel_2", Txt(branchRow, "SubTitel_2"))
        SetParam(report, "Adress_2", Txt(branchRow, "Adress_2"))
        SetParam(report, "Note", Txt(branchRow, "Note"))
        ApplySignature(report, user.SignPath)
        SetParam(report, "ReportTitel", title)
        Dim treeMelsavel = Decimal.Round(between + before, 3)
        SetParam(report, "TreeMelsavel", treeMelsavel.ToString("N3", CultureInfo.CurrentCulture))
        Dim treeMelsavelTable = report.FindControl("XrTableTreeMelsavel", True)
        If treeMelsavelTable IsNot Nothing Then
            If treeMelsavel > 0 Then treeMelsavelTable.ForeColor = Color.Red
            If treeMelsavel < 0 Then treeMelsavelTable.ForeColor = Color.Green
        End If
        Dim displayFormat = DateFormat()
        Dim dateText = " من تاريخ: " & fromDate.ToString(displayFormat, CultureInfo.InvariantCulture) & " -  إلى تاريخ: " & toDate.ToString(displayFormat, CultureInfo.InvariantCulture)
        SetParam(report, "Header", "تقرير حركة حسـاب - " & accountName.Trim & " | " & dateText & " " & headerNote)
        Dim displayCurrencyName = If(currencyName = "", user.SysCurrName, currencyName)
        Dim footer = "الرصيد خلال الفترة : [ " & between.ToString("N3", CultureInfo.CurrentCulture) & " ] " & displayCurrencyName & vbNewLine &
            "الرصيد الـنـهــائـــــي : [ " & final.ToString("N3", CultureInfo.CurrentCulture) & " ] " & displayCurrencyName
        Dim currencySummaries = ""
        If currencyTotals IsNot Nothing AndAlso currencyTotals.Rows.Count > 1 Then
            For Each summaryRow As DataRow In currencyTotals.Rows
                currencySummaries &= vbNewLine & "الرصيد الـنـهــائـــــي - " & Txt(summaryRow, "CurrName") & " : [ " & Num(summaryRow, "Closing").ToString("N3", CultureInfo.CurrentCulture) & " ]"
            Next
        End If
        SetParam(report, "Footer", footer & currencySummaries)
        SetParam(report, "UserName", user.Name)
        Dim values = New Dictionary(Of String, Decimal)(StringComparer.Ordinal) From {{"TreeMelsavel", between + before}}
        Return ExportNumberPdf(report, captured, values, Nothing)
    End Function

    Friend Shared Function LoadSalesSummaryRows(cs As String, user As PrintUser, fromDate As Date, toDate As Date, session As Guid) As DataTable
        Dim result As DataTable
        If session <> Guid.Empty Then
            Dim builder = New SqlConnectionStringBuilder(cs) With {.Pooling = False}
            Using connection = New SqlConnection(builder.ConnectionString)
                connection.Open()
                VelratoStoreRepository.Exec(connection, Nothing, "EXEC sys.sp_set_session_context @key=N'sila_web_session',@value=@s", "@s", session.ToString())
                If Convert.ToInt32(VelratoStoreRepository.Scalar(connection, Nothing, "SELECT COUNT(*) FROM sila_web.v1_ctx() WHERE UserNo=@u", "@u", user.Web.UserNo), CultureInfo.InvariantCulture) <> 1 Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
                If Convert.ToInt32(VelratoStoreRepository.Scalar(connection, Nothing, "SELECT COUNT(*) FROM sila_web.v1_user_capabilities WHERE CapabilityKey=N'sales.reports' AND Allowed=1"), CultureInfo.InvariantCulture) <> 1 Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
                If SilaDocumentClassification.IsEnabled(user.Prog) Then
                    If Convert.ToInt32(VelratoStoreRepository.Scalar(connection, Nothing, "SELECT COUNT(*) FROM dbo.TblDocumentClassificationSession WHERE SessionID=@s AND UserNo=@u AND Del=0 AND PermissionGeneration<>N'INVALID' AND ExpiresUtc>SYSUTCDATETIME()", "@s", session, "@u", user.Web.UserNo), CultureInfo.InvariantCulture) <> 1 Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
                    If IsDBNull(VelratoStoreRepository.Scalar(connection, Nothing, "SELECT OBJECT_ID(N'dbo.fnSilaWebSalesSummaryTotals')")) Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
                End If
                result = VelratoStoreRepository.Table(connection, Nothing, "SELECT Day,SUM(CASE WHEN Kind=1 THEN Documents ELSE 0 END) Sales,SUM(CASE WHEN Kind=3 THEN Documents ELSE 0 END) Returns,CONVERT(decimal(18,3),SUM(CASE WHEN Kind=1 THEN NetBase ELSE 0 END)) SalesNet,CONVERT(decimal(18,3),SUM(CASE WHEN Kind=3 THEN NetBase ELSE 0 END)) ReturnsNet,CONVERT(decimal(18,3),SUM(CASE WHEN Kind=1 THEN PaidBase ELSE 0 END)) Paid FROM sila_web.v1_fn_sales_summary(@f,@t) GROUP BY Day ORDER BY CASE WHEN Day IS NULL THEN 1 ELSE 0 END,Day", "@f", fromDate, "@t", toDate)
            End Using
        Else
            If SilaDocumentClassification.IsEnabled(user.Prog) Then Throw New SilaWebRejection("WEB_PERMISSION_DENIED", "")
            result = Table(cs, "SELECT f.DocumentDate Day,SUM(CASE WHEN s.DocumentType=1 THEN 1 ELSE 0 END) Sales,SUM(CASE WHEN s.DocumentType=3 THEN 1 ELSE 0 END) Returns,CONVERT(decimal(18,3),SUM(CASE WHEN s.DocumentType=1 THEN ISNULL(f.FatoraAlsafy,0) ELSE 0 END)) SalesNet,CONVERT(decimal(18,3),SUM(CASE WHEN s.DocumentType=3 THEN ISNULL(f.FatoraAlsafy,0) ELSE 0 END)) ReturnsNet,CONVERT(decimal(18,3),SUM(CASE WHEN s.DocumentType=1 THEN ISNULL(f.FatoraAlmadfo,0) ELSE 0 END)) Paid FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType WHERE s.DocumentType IN(1,3) AND ISNULL(f.DocumentWait,0)<>1 AND ISNULL(f.Del,0)<>1 AND f.DocumentDate BETWEEN @f AND @t GROUP BY f.DocumentDate ORDER BY f.DocumentDate", "@f", fromDate, "@t", toDate)
        End If
        Return result
    End Function

End Class
