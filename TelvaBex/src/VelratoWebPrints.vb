' Suggests PDF file names for print jobs and renders invoice PDFs. FileNameFor branches on the
' job's Kind and looks up a sheet name with a document number, or an account name with a date
' range, or a catalog title, then passes the result through SafePdfName; any of the listed lookup,
' cast or JSON failures gives an empty name. RenderInvoiceJob renders the delivery note alone when
' one is requested. Otherwise it renders the invoice and, when the sheet settings allow, appends a
' delivery note, marks the invoice printed and merges both through MergePdf. RenderInvoice chooses
' the roll or A4/A5 layout, fills report parameters and hides amounts when needed, and reports the
' chosen paper through its ByRef argument. OnSta runs work on a separate STA thread with a time
' limit.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebPrints

    ' ===== أسماء ملفات PDF =====

    ''' <summary>ضمان أن تكون أحرف اسم الملف مقبولة في Windows والمتصفحات.</summary>
    Friend Shared Function SafePdfName(title As String) As String
        ' A null title becomes empty, and every character Windows rejects in file names becomes a
        ' hyphen.
        Dim n = (If(title, "")).Trim()
        For Each c In Path.GetInvalidFileNameChars()
            n = n.Replace(c, "-"c)
        Next
        ' Trimming hyphens, spaces and dots at both ends removes debris left by the replacements;
        ' for example " .a/b. " becomes ".a-b." and then "a-b".
        n = n.Replace(";"c, "-"c).Trim("-"c, " "c, "."c)
        ' A title that cleans down to nothing returns an empty string rather than a bare ".pdf".
        If n = "" Then Return ""
        ' The base name is cut to 150 characters before the extension is added, so the result is
        ' at most 154 characters; TrimEnd drops whitespace exposed by the cut.
        If n.Length > 150 Then n = n.Substring(0, 150).TrimEnd()
        Return n & ".pdf"
    End Function

    ' ===== التنفيذ على خيط STA منفصل =====
    Private Shared Function OnSta(Of T)(work As Func(Of T)) As T
        ' res and err are written by the worker thread and read here only after Join, so the
        ' caller sees the worker's result or failure.
        Dim res As T = Nothing
        Dim err As Runtime.ExceptionServices.ExceptionDispatchInfo = Nothing
        Dim worker As New Threading.Thread(
            Sub()
                Try
                    res = work()
                Catch x As Exception
                    ' Capturing the exception keeps its original stack trace, so err.Throw below
                    ' rethrows it on the calling thread unchanged.
                    err = Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(x)
                End Try
            End Sub)
        ' A background thread does not keep the process alive if the work never finishes.
        worker.IsBackground = True
        ' The apartment state has to be set before Start, which is why it comes first.
        worker.SetApartmentState(Threading.ApartmentState.STA)
        worker.Start()
        ' The caller waits at most 120 seconds; on timeout it throws WEB_PRINT_TIMEOUT and the
        ' worker keeps running in the background.
        If Not worker.Join(TimeSpan.FromSeconds(120)) Then Throw New SilaWebRejection("WEB_PRINT_TIMEOUT", "")
        If err IsNot Nothing Then err.Throw()
        Return res
    End Function

    ''' <summary>اسم ملف PDF المقترح لوظيفة الطباعة.</summary>
    Friend Shared Function FileNameFor(cs As String, job As DataRow) As String
        Try
            ' Kinds not listed below fall out of the Select and reach the final Return "".
            Dim kind As String = Txt(job, "Kind")
            ' Each call re-parses the job's Params text and reads one key through the
            ' VelratoReportParams indexer.
            Dim param = Function(key As String) As String
                            Dim pr As New VelratoReportParams(Txt(job, "Params"))
                            Return pr(key)
                        End Function
            Select Case kind

                Case "invoice", "receipt"
                    ' Invoices are read from TblFatora and receipts from TblEsal, both matched on
                    ' sheet id and document id and joined to TblSheet for the sheet name.
                    Dim sql As String = If(kind = "invoice",
                        "SELECT s.SheetName,d.DocumentNo FROM dbo.TblFatora d JOIN dbo.TblSheet s ON s.SheetID=d.DocumentType WHERE d.DocumentType=@s AND d.FatoraID=@d",
                        "SELECT s.SheetName,d.DocumentNo FROM dbo.TblEsal d JOIN dbo.TblSheet s ON s.SheetID=d.DocumentType WHERE d.DocumentType=@s AND d.EsalID=@d")
                    Dim r = FirstRow(cs, sql,
                        "@s", Convert.ToInt64(job("SheetID")), "@d", Convert.ToInt64(job("DocumentID")))
                    ' With no matching document there is no suggested name.
                    If r Is Nothing Then Return ""
                    Dim no = Txt(r, "DocumentNo").Trim()
                    ' A blank document number falls back to the numeric document id in invariant
                    ' form, for example id 1234 gives "1234".
                    If no = "" Then no = Convert.ToInt64(job("DocumentID")).ToString(CultureInfo.InvariantCulture)
                    ' لا يُسمّى الملف إذن تسليم إلا إن كان مطلوباً وحده
                    Return SafePdfName((If(kind = "invoice" AndAlso DeliveryNoteRequested(job), "إذن تسليم-", "")) & Txt(r, "SheetName").Trim() & "-" & no)

                Case "journal", "financialtxn", "count"
                    Dim sql As String
                    If kind = "journal" Then
                        sql = "SELECT s.SheetName,n.DocumentNo FROM dbo.TblQaidNo n JOIN dbo.TblSheet s ON s.SheetID=n.DocumentType WHERE n.DocumentType=@s AND n.DocumentID=@d"
                    ElseIf kind = "financialtxn" Then
                        sql = "SELECT s.SheetName,n.DocumentNo FROM dbo.TblFinancialTxn n JOIN dbo.TblSheet s ON s.SheetID=n.DocumentType WHERE n.DocumentType=@s AND n.FinancialTxnID=@d"
                    Else
                        ' Count memos have no document number column, so the session id converted
                        ' to nvarchar stands in as DocumentNo, and the match uses SheetID instead
                        ' of DocumentType.
                        sql = "SELECT s.SheetName,CONVERT(nvarchar(50),n.JardSessionID) DocumentNo FROM dbo.TblItemJardMemo n JOIN dbo.TblSheet s ON s.SheetID=n.SheetID WHERE n.SheetID=@s AND n.JardSessionID=@d"
                    End If
                    Dim r = FirstRow(cs, sql, "@s", Convert.ToInt64(job("SheetID")), "@d", Convert.ToInt64(job("DocumentID")))
                    ' Unlike the invoice branch, these values are not trimmed one by one;
                    ' SafePdfName trims only the ends of the whole name.
                    Return If(r Is Nothing, "", SafePdfName(Txt(r, "SheetName") & "-" & Txt(r, "DocumentNo")))

                Case "statement"
                    ' A missing account leaves an empty name segment between two hyphens instead
                    ' of failing.
                    Dim r = FirstRow(cs, "SELECT ISNULL(TreeName,N'') TreeName FROM dbo.TblTree WHERE TreeID=@a", "@a", Convert.ToInt64(job("AccountID")))
                    ' The dates are used as raw parameter text without reformatting; characters
                    ' such as "/" are turned into hyphens by SafePdfName.
                    Return SafePdfName("كشف-" & (If(r Is Nothing, "", Txt(r, "TreeName").Trim())) & "-" & param("FromDate") & "-" & param("ToDate"))

                Case "sales_summary"
                    Return SafePdfName("ملخص المبيعات-" & param("FromDate") & "-" & param("ToDate"))

                Case "device_label"
                    ' A null DocumentID (a device not yet saved) uses a fixed word in place of the
                    ' number.
                    Return SafePdfName("ملصق الجهاز-" & If(IsDBNull(job("DocumentID")), "جديد", Convert.ToInt64(job("DocumentID")).ToString(CultureInfo.InvariantCulture)))

                Case "report"
                    Dim reportKey As String = Txt(job, "ReportKey")
                    ' The catalog row supplies the title and, in Params, the JSON array of
                    ' parameter definitions parsed below.
                    Dim showRow = FirstRow(cs,
                        "SELECT Title,Params FROM sila_web.ReportCatalog WHERE ReportKey=@k",
                        "@k", reportKey)
                    ' Only the two statement reports are named by account and period, computed
                    ' from the same resolved filter values the report shows.
                    If showRow IsNot Nothing AndAlso IsStatementReport(reportKey) Then
                        Dim params As JArray = JArray.Parse(Txt(showRow, "Params"))
                        ' Empty job Params are treated as an empty object so parsing does not
                        ' throw.
                        Dim payload As JObject = JObject.Parse(If(Txt(job, "Params") = "", "{}", Txt(job, "Params")))
                        Dim shown As Dictionary(Of String, Object) = Nothing
                        ' shown starts as Nothing and is passed with today's date to
                        ' ResolveReportParams; the helpers below also handle it staying Nothing.
                        ResolveReportParams(params, payload, Date.Today, shown)
                        Dim treeId As Long = StatementReportTreeId(cs, reportKey, shown, Convert.ToInt64(job("UserNo")))
                        ' A non-positive tree id skips the lookup and leaves the account segment
                        ' empty.
                        Dim treeRow As DataRow = If(treeId > 0,
                            FirstRow(cs, "SELECT ISNULL(TreeName,N'') TreeName FROM dbo.TblTree WHERE TreeID=@a", "@a", treeId),
                            Nothing)
                        Dim dates = StatementReportDates(shown)
                        ' Both dates are formatted as four-digit year, month and day in invariant
                        ' culture, so the name does not depend on the server's locale.
                        Return SafePdfName(If(reportKey = "cashbox_statement", "كشف خزينة-", "كشف-") &
                            If(treeRow Is Nothing, "", Txt(treeRow, "TreeName").Trim()) & "-" &
                            dates.Item1.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "-" &
                            dates.Item2.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
                    End If
                    ' Other reports use the catalog title, or a generic word when the key is not
                    ' in the catalog, followed by today's date.
                    Return SafePdfName(If(showRow Is Nothing, "تقرير", Txt(showRow, "Title").Trim()) & "-" & Date.Today.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))

            End Select
        Catch ex As Exception When TypeOf ex Is SqlException OrElse TypeOf ex Is InvalidCastException _
            OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is ArgumentException _
            OrElse TypeOf ex Is SilaWebRejection OrElse TypeOf ex Is Newtonsoft.Json.JsonException
        End Try
        ' The exception filter swallows only SQL, cast, format, argument, rejection and JSON
        ' errors, which all end here as ""; any other exception propagates.
        Return ""
    End Function

    ' ===== كشوف الحساب والخزينة: نفس قيم الفلاتر المعروضة =====

    Private Shared Function IsStatementReport(reportKey As String) As Boolean
        ' Only these two keys count as statements; every other report key is named by its title.
        Return reportKey = "account_statement" OrElse reportKey = "cashbox_statement"
    End Function

    ''' <summary>
    ''' A positive tree_id from the resolved filters always wins, for either statement type.
    ''' </summary>
    Private Shared Function StatementReportTreeId(cs As String, reportKey As String, shown As Dictionary(Of String, Object), userNo As Long) As Long
        If shown IsNot Nothing AndAlso shown.ContainsKey("tree_id") AndAlso shown("tree_id") IsNot Nothing Then
            Dim treeId As Long = Convert.ToInt64(shown("tree_id"), CultureInfo.InvariantCulture)
            If treeId > 0 Then Return treeId
        End If
        ' An account statement without a chosen account yields 0, so no name lookup happens.
        If reportKey <> "cashbox_statement" Then Return 0
        ' NULLIF turns a user cash box of 0 into NULL, so COALESCE falls back to the first
        ' TblTreeStatic cash box by IDNumber, and then to 0.
        Dim v = Scalar(cs,
            "SELECT COALESCE(NULLIF((SELECT TOP(1) u.KhazenaID FROM dbo.TblUser u WHERE u.UserNo=@u),0),(SELECT TOP(1) s.TreeID_Khazena FROM dbo.TblTreeStatic s ORDER BY s.IDNumber),0)",
            "@u", userNo)
        ' A null or DBNull scalar is treated as no cash box.
        Return If(v Is Nothing OrElse v Is DBNull.Value, 0, Convert.ToInt64(v, CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' By default the period runs from January 1 of the current year to today; only values that are
    ''' already Date override the defaults, and strings are ignored.
    ''' </summary>
    Private Shared Function StatementReportDates(shown As Dictionary(Of String, Object)) As Tuple(Of Date, Date)
        Dim today As Date = Date.Today
        Dim fromDate As Date = New Date(today.Year, 1, 1)
        Dim toDate As Date = today
        If shown IsNot Nothing AndAlso shown.ContainsKey("from") AndAlso TypeOf shown("from") Is Date Then fromDate = CDate(shown("from"))
        If shown IsNot Nothing AndAlso shown.ContainsKey("to") AndAlso TypeOf shown("to") Is Date Then toDate = CDate(shown("to"))
        Return Tuple.Create(fromDate, toDate)
    End Function

    ' ===== إذن التسليم =====

    ''' <summary>هل طُلبت طباعة إذن التسليم وحده (params.delivery_note).</summary>
    Friend Shared Function DeliveryNoteRequested(job As DataRow) As Boolean
        Dim raw As String = Txt(job, "Params").Trim()
        If raw = "" Then Return False
        Try
            ' Only a JSON boolean true counts; "true" as a string, 1, a missing key or invalid
            ' JSON (caught below) all give False.
            Dim tok = JObject.Parse(raw)("delivery_note")
            Return tok IsNot Nothing AndAlso tok.Type = JTokenType.Boolean AndAlso CBool(tok)
        Catch ex As Newtonsoft.Json.JsonException
            Return False
        End Try
    End Function

    ''' <summary>عنوان صفحة إذن التسليم بحسب نوع المستند (FormType).</summary>
    Friend Shared Function DeliveryNoteTitle(formType As Long) As String
        ' Types 1, 4, 5, 14 and 17 get the issue-note title and 2, 3 and 6 the receipt-note title;
        ' other types get an empty prefix, so the title is the sheet name alone.
        Select Case formType
            Case 1, 4, 5, 17, 14 : Return "إذن صـرف - "
            Case 2, 3, 6 : Return "إذن استلام - "
            Case Else : Return ""
        End Select
    End Function

    ' ===== مسار الفواتير =====

    Private Shared Function RenderInvoiceJob(cs As String, user As PrintUser, job As DataRow,
                                             ByRef paper As String) As Byte()
        Dim sheetId As Long = Convert.ToInt64(job("SheetID"))
        Dim docId As Long = Convert.ToInt64(job("DocumentID"))

        ' إذن التسليم مطلوب وحده: لا تُطبع الفاتورة معه.
        If DeliveryNoteRequested(job) Then
            ' A note-only request skips the share-link check, the sheet settings, the printed flag
            ' and the history entry.
            Return RenderInvoice(cs, user, sheetId, docId, paper, True)
        End If

        Dim invoicePdf As Byte() = RenderInvoice(cs, user, sheetId, docId, paper)

        ' الطباعة عبر رابط مشاركة: الفاتورة وحدها
        If job.Table.Columns.Contains("ShareLinkID") AndAlso Not IsDBNull(job("ShareLinkID")) Then
            Return invoicePdf
        End If

        ' إعداد طباعة إذن التسليم في الصفحة ونوع المستند
        Dim inf = FirstRow(cs,
            "SELECT s.DocumentType,ISNULL(f.FatoraPrinted,0) FatoraPrinted," &
            "CASE WHEN COL_LENGTH(N'dbo.TblSheet',N'PrintFatoraTaslem') IS NULL THEN 0 ELSE 1 END HasColumn " &
            "FROM dbo.TblSheet s JOIN dbo.TblFatora f ON f.DocumentType=s.SheetID AND f.FatoraID=@d WHERE s.SheetID=@s",
            "@s", sheetId, "@d", docId)
        If inf Is Nothing OrElse Num(inf, "HasColumn") = 0 Then Return invoicePdf
        If Num(FirstRow(cs, "SELECT ISNULL(PrintFatoraTaslem,0) PrintFatoraTaslem FROM dbo.TblSheet WHERE SheetID=@s", "@s", sheetId), "PrintFatoraTaslem") <> 1 Then Return invoicePdf
        ' The document type must appear in DeliveryNoteTypes for a note to be appended.
        If Array.IndexOf(DeliveryNoteTypes, Convert.ToInt64(Num(inf, "DocumentType"))) < 0 Then Return invoicePdf

        ' لغير الشريط الحراري: لا يُضاف الإذن إذا سبقت طباعته
        If paper <> "80" AndAlso Num(inf, "FatoraPrinted") <> 0 Then Return invoicePdf

        ' A separate variable keeps the note render from overwriting paper; with deliveryNote True
        ' the roll path is skipped, so the note gets A5 or A4 even when the invoice was "80".
        Dim deliveryPaper As String = paper
        Dim notePdf As Byte() = RenderInvoice(cs, user, sheetId, docId, deliveryPaper, True)
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' The WHERE clause only flips undeleted rows that are still unprinted, so a repeated
            ' roll-paper print leaves the flag as it is.
            VelratoStoreRepository.Exec(cn, Nothing, "UPDATE dbo.TblFatora SET FatoraPrinted=1 WHERE FatoraID=@d AND DocumentType=@s AND ISNULL(Del,0)<>1 AND ISNULL(FatoraPrinted,0)=0",
                "@d", docId, "@s", sheetId)
            WriteDeliveryNoteHistory(cn, sheetId, docId, Convert.ToInt64(job("UserNo")))
        End Using
        ' Invoice pages come first, followed by the delivery note pages.
        Return MergePdf(invoicePdf, notePdf)
    End Function

    ''' <summary>دمج أجزاء PDF في ملف واحد (PdfDocumentProcessor).</summary>
    Friend Shared Function MergePdf(ParamArray parts As Byte()()) As Byte()
        Using ms As New MemoryStream()
            Using proc As New DevExpress.Pdf.PdfDocumentProcessor()
                ' The processor writes into ms, and ms is read only after the processor's Using
                ' block closes, so its output is complete.
                proc.CreateEmptyDocument(ms)
                For Each p In parts
                    ' Parts are appended in argument order.
                    Using pm As New MemoryStream(p) : proc.AppendDocument(pm) : End Using
                Next
            End Using
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>توليد PDF فاتورة عبر RptFatora أو RptFatora_Cysarex، أو عبر الشريط الحراري.</summary>
    Friend Shared Function RenderInvoice(cs As String, user As PrintUser, sheetId As Long,
                                         documentId As Long, ByRef paper As String,
                                         Optional deliveryNote As Boolean = False,
                                         Optional beforeExport As Action(Of DevExpress.XtraReports.UI.XtraReport) = Nothing) As Byte()
        Dim shd = FirstRow(cs, "SELECT * FROM dbo.TblSheet WHERE SheetID=@s", "@s", sheetId)
        If shd Is Nothing Then Throw New SilaWebRejection("WEB_PRINT_NOT_FOUND", "")
        Dim formType As Long = Convert.ToInt64(Num(shd, "DocumentType"))
        ' الصلاحية: صلاحية الطباعة على مستوى المستند.
        DemandPrint(user, SilaPermissionCatalog.DocumentPermissionKey(formType, "Print"))
        Dim prog As DataRow = user.Prog
        ' A positive program setting overrides the sheet, shifted down by one: program 3 becomes 2
        ' (roll), 2 becomes 1 (A5), 1 becomes 0 (A4); program 0 uses the sheet's value.
        Dim paperType As Decimal = If(Num(prog, "PaperType") > 0, Num(prog, "PaperType") - 1, Num(shd, "PaperType"))
        ' For these flags a program value of 1 forces the setting on; otherwise the sheet's own
        ' value applies.
        Dim invCysarex As Decimal = If(Num(prog, "ShowAlbaad") = 1, 1, Num(shd, "ShowAlbaad"))
        Dim chFatoraBarcode As Decimal = If(Num(prog, "ChFatoraBarcode") = 1, 1, Num(shd, "ChFatoraBarcode"))
        Dim systemEditResturant As Decimal = If(Num(prog, "SystemEdit_Resturant") = 1, 1, Num(shd, "Fatora_Resturant"))
        Dim skipSetItemOrHesabMelsavel As Decimal = If(Num(prog, "SkipSetItemOrHesabMelsavel") = 1, 1, Num(shd, "SkipSetItemOrHesabMelsavel"))
        Dim hideTreeMelsavel As Boolean = (Num(prog, "HideTreeMelsavel") = 1 OrElse skipSetItemOrHesabMelsavel = 1)
        Dim sheetName As String = Txt(shd, "SheetName")

        ' The roll layout is never used for delivery notes.
        If paperType = 2 AndAlso Not deliveryNote Then
            paper = "80"
            Return RenderInvoiceRoll(cs, user, shd, formType, documentId, sheetName, systemEditResturant = 1, hideTreeMelsavel, beforeExport)
        End If

        paper = If(paperType = 1, "A5", "A4")

        Dim reportName As String = If(invCysarex = 1, "RptFatora_Cysarex", "RptFatora")
        Dim rep As DevExpress.XtraReports.UI.XtraReport = If(invCysarex = 1, CType(New RptFatora_Cysarex(), DevExpress.XtraReports.UI.XtraReport), New RptFatora())

        ' One number-format snapshot is shared by the amount-in-words text and the final export.
        Dim numberFormat As VelratoNumberFormat.Snapshot = VelratoNumberFormat.Capture(cs)
        ApplyStoredLayout(cs, rep, reportName, sheetId)
        ' Hidden rows are always excluded, and form type 10 also keeps only lines with a nonzero
        ' KmiaPay.
        Dim extraCondition As String = "AND (HideRow=0 OR HideRow IS NULL) " & If(formType = 10, " AND b.KmiaPay<>0", "")
        Dim tbl = Table(cs, SilaFatoraPrintQueryBuilder.BuildFatoraPrintQuery("", documentId, sheetId, extraCondition, True))
        If tbl.Rows.Count = 0 Then Throw New SilaWebRejection("WEB_PRINT_NOT_FOUND", "")

        rep.DataSource = tbl
        Dim snap0 = Snapshot(tbl, user.SysCurrName)
        Dim currName As String = snap0.CurrName
        Dim thprint As Decimal = 0
        Dim printableMelsavel As Decimal? = Nothing
        ' The balance is looked up only when it is not hidden and the invoice has an account.
        If Not hideTreeMelsavel AndAlso snap0.TreeID <> 0 Then
            printableMelsavel = PrintableTreeMelsavel(cs, user, snap0.TreeID, snap0.CurrID)
        End If
        If printableMelsavel.HasValue Then
            thprint = printableMelsavel.Value
        Else
            ' When no printable balance comes back, the balance line is hidden as if it were
            ' turned off.
            hideTreeMelsavel = True
        End If

        ApplyInfo(rep, InfoRow(tbl), Txt(shd, "FatoraBottomNote"), True)
        ApplySignature(rep, user.SignPath)

        ' توقيع المستند من TblSheet.DocumentSing يحل محل صورة توقيع المستخدم
        Dim doc As String = Txt(shd, "DocumentSing")
        SetParam(rep, "DocumentSing", doc)
        If doc <> "" Then
            Dim sign = TryCast(rep.FindControl("UserSingImage", True), DevExpress.XtraReports.UI.XRPictureBox)
            If sign IsNot Nothing Then sign.ImageUrl = ""
            SetVisible(rep, "XrLabelUserSing", False)
        End If
        SetParam(rep, "ReportTitel", sheetName)
        SetParam(rep, "UserName", user.Name)
        If formType = 1 OrElse formType = 2 OrElse formType = 3 OrElse formType = 4 OrElse formType = 13 Then SetParam(rep, "FatoraType", snap0.FatoraTypeText)
        SetParam(rep, "TreeName", snap0.TreeName)
        SetParam(rep, "FatoraNote", snap0.FatoraNote)
        SetParam(rep, "FatoraPCs", snap0.FatoraPCs)

        SetParam(rep, "CharTotal", NumberAmountInWords(numberFormat, snap0.CurrFatoraAlsafy, currName))

        Dim tinfo As String = BuildTreeInfo(snap0, currName, "", prog, formType, Num(shd, "Fatora_Hotel") = 1)
        Dim xtr2 = rep.FindControl("XrLblTreeMelsavel", True)
        ' Zero or positive uses the first wording and red; negative uses the second wording and
        ' green.
        Dim xtr As String = If(thprint >= 0, "الرصيد عليكـم عند طباعة الفاتورة : [ ", "الرصيد لـكـم عند طباعة الفاتورة : [ ") & thprint.ToString(CultureInfo.CurrentCulture) & " ] " & currName

        SetParam(rep, "LblTreeMelsavel", xtr)
        If xtr2 IsNot Nothing Then xtr2.ForeColor = If(thprint >= 0, Color.Red, Color.Green)

        ' The branch prefix is added only when a balance exists and is still shown.
        If printableMelsavel.HasValue AndAlso Not hideTreeMelsavel Then SetParam(rep, "LblTreeMelsavel", BalanceBranchPrefix(user) & xtr)

        ' Form types 5 and 17 always clear the balance line, whatever the settings.
        If formType = 5 OrElse formType = 17 OrElse hideTreeMelsavel Then SetParam(rep, "LblTreeMelsavel", "")

        ' The barcode swap applies only to the standard layout and only when both cells exist.
        If chFatoraBarcode = 1 AndAlso invCysarex <> 1 Then
            Dim xrtitle = TryCast(rep.FindControl("XrTableCellItemID", True), DevExpress.XtraReports.UI.XRTableCell)
            Dim xrTblItemID = TryCast(rep.FindControl("XrItemID", True), DevExpress.XtraReports.UI.XRTableCell)
            If xrtitle IsNot Nothing AndAlso xrTblItemID IsNot Nothing Then
                xrtitle.Text = "الباركود"
                xrTblItemID.ExpressionBindings.Clear()
                ' The item cell is rebound at BeforePrint to show DefultItemBarcode instead of the
                ' item id.
                xrTblItemID.ExpressionBindings.Add(New DevExpress.XtraReports.UI.ExpressionBinding("BeforePrint", "Text", "[DefultItemBarcode]"))
            End If
        End If

        ' إذن التسليم أو مستخدم بلا صلاحية المبالغ: تُخفى الأسعار والإجماليات
        If deliveryNote OrElse Not InvoiceAmountsAllowed(user) Then
            SetParam(rep, "ReportTitel", DeliveryNoteTitle(formType) & sheetName)
            SetVisible(rep, "XrTableTotal", False)
            SetText(rep, "XrTableSar", "ملاحظــات")
            SetText(rep, "XrTableSum", "الجــرد")
            ' Blank formats empty the price and line-total cells, while the renamed headers show
            ' notes and count.
            SetFormat(rep, "XrSar", " ")
            SetFormat(rep, "XrSum", " ")
        End If

        SetParam(rep, "TreeInfo", tinfo & BuildExtraInfo(snap0))
        If paperType = 1 Then rep.PaperKind = DevExpress.Drawing.Printing.DXPaperKind.A5

        ' Amounts are allowed only when the user may see them and this is not a delivery note.
        Dim allowAmounts As Boolean = InvoiceAmountsAllowed(user) AndAlso Not deliveryNote
        ProtectNativePrintSource(rep, tbl, user, allowAmounts)
        Dim numberParameters As Dictionary(Of String, Decimal) = InvoiceNumberParameters(tbl, snap0.CurrFatoraAlsafy)
        ' Removing FinalAlsafy keeps the net total out of the export when amounts are hidden.
        If Not allowAmounts Then numberParameters.Remove("FinalAlsafy")
        ' The caller's hook sees the fully configured report, before the document state and
        ' export.
        If beforeExport IsNot Nothing Then beforeExport(rep)
        ApplyDocumentState(rep, cs, "TblFatora", "FatoraID", sheetId, documentId)
        Return ExportNumberPdf(rep, numberFormat, numberParameters, {"FatoraPCs"})
    End Function
End Class
