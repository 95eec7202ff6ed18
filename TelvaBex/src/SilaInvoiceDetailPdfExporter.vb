' Turns one invoice's detail rows into a PDF file in the shared PDF folder and returns its path,
' file name and caption. Export runs the work on a single-apartment background thread inside a
' captured read scope and waits for it. ExportCore then tries, in order, the system print
' renderer, a stored layout, a typed report class chosen by the same print selection, and finally
' a report assembled in code. Each path writes to the same file name built from the document type
' and invoice number, and any failure on any path is turned into Nothing instead of an exception.
' The shared helpers at the end read row values tolerantly, returning empty text or zero when a
' row or column is missing.
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports DevExpress.Drawing.Printing
Imports DevExpress.Utils
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraReports.UI
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Threading

''' <summary>
''' Has only shared members; the private constructor keeps instances from being created.
''' </summary>
Public NotInheritable Class SilaInvoiceDetailPdfExporter
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns Nothing when there are no rows, when the read scope cannot be captured, or when
    ''' anything on the worker thread throws, so callers only have to test for Nothing. The call
    ''' blocks until the worker finishes.
    ''' </summary>
    Public Shared Function Export(detailRows As DataTable, plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As SilaPdfExportResult
        If detailRows Is Nothing OrElse detailRows.Rows.Count = 0 Then
            Return Nothing
        End If

        Dim capturedScope As VelratoCapturedReportReadScope
        Dim numberFormats As VelratoNumberFormat.Snapshot
        ' The scope and its number formats are captured on the calling thread before the worker
        ' starts, so the worker uses values taken from the caller's context and not from its own.
        Try
            capturedScope = VelratoCapturedReportReadScope.CaptureSource(SilaSqlExecutor.GetConnectionString())
            numberFormats = capturedScope.Formats
        Catch
            Return Nothing
        End Try

        Dim exportResult As SilaPdfExportResult = Nothing
        Dim exportException As Exception = Nothing

        ' The lambda writes into exportResult and exportException, which the calling thread reads
        ' only after Join has returned.
        Dim exportThread As New Thread(
            Sub()
                Try
                    ' The captured scope is entered on the worker thread, where ExportCore and
                    ' its helpers run. SafeSystemCurrencyId and SafeSystemCurrencyName read
                    ' VelratoCapturedReportReadScope.Current before falling back to
                    ' TelvaBexModule.
                    Using capturedScope.Enter()
                        exportResult = ExportCore(detailRows, plan, logContext, numberFormats)
                    End Using
                Catch ex As Exception
                    exportException = ex
                End Try
            End Sub)
        exportThread.IsBackground = True
        ' The apartment state has to be set before Start; the report controls, fonts and images
        ' are created on this thread.
        exportThread.SetApartmentState(ApartmentState.STA)
        exportThread.Start()
        ' Join blocks the caller, so the worker being a background thread matters only if the
        ' process ends while an export is still running.
        exportThread.Join()

        ' The exception is swallowed here, so a failed export and an export that produced nothing
        ' look the same to the caller.
        If exportException IsNot Nothing Then
            Return Nothing
        End If

        Return exportResult
    End Function

    ''' <summary>
    ''' All fields that name the file and caption come from the first row, so the table is expected
    ''' to hold the lines of a single invoice. Each fallback path is attempted only if the one
    ''' before it returned Nothing.
    ''' </summary>
    Private Shared Function ExportCore(detailRows As DataTable, plan As SilaQueryPlan, logContext As SilaAiLogContext, numberFormats As VelratoNumberFormat.Snapshot) As SilaPdfExportResult
        ' CreateDirectory does nothing if the folder already exists, so running this on every
        ' export is harmless.
        Directory.CreateDirectory(SilaPdfResultExporter.PdfFolderPath)

        Dim firstRow = detailRows.Rows(0)
        Dim invoiceId = ReadText(firstRow, "InvoiceId")
        Dim documentType = ReadText(firstRow, "DocumentTypeName")
        If documentType = "" Then documentType = "فاتورة"
        Dim title = $"{documentType} رقم {invoiceId}"
        ' Example: DocumentTypeId 3 and InvoiceId 45 give invoice_detail_3_45.pdf. Exporting the
        ' same invoice again overwrites the earlier file.
        Dim fileName = $"invoice_detail_{SanitizeFileToken(ReadText(firstRow, "DocumentTypeId"))}_{SanitizeFileToken(invoiceId)}.pdf"
        Dim fullPath = Path.Combine(SilaPdfResultExporter.PdfFolderPath, fileName)
        Dim printBlocked As Boolean = False

        ' printBlocked comes back True from every exit of TryExportWithSystemPrint except the two
        ' failures that occur with a nonzero ShowSarPay value. So in most failure cases the export
        ' stops here and the layout fallbacks are never tried.
        Dim printedPdf = TryExportWithSystemPrint(firstRow, fullPath, fileName, title, numberFormats, printBlocked)
        If printedPdf IsNot Nothing Then
            Return printedPdf
        End If
        If printBlocked Then
            Return Nothing
        End If

        ' The stored layout and the report class both use the same selection, which is keyed by
        ' the numeric document type.
        Dim selection = SilaInvoiceReportLayoutLoader.ResolveInvoicePrintSelection(ReadInteger(firstRow, "DocumentTypeId"), logContext)

        ' A stored layout is preferred over the typed report class. Both go through
        ' ExportDevExpressInvoiceReport, and both give up with Nothing on any exception.
        Dim storedLayoutPdf = TryExportFromStoredLayout(detailRows, logContext, firstRow, fullPath, fileName, title, selection, numberFormats)
        If storedLayoutPdf IsNot Nothing Then
            Return storedLayoutPdf
        End If

        Dim resolvedReportPdf = TryExportFromReportClass(detailRows, logContext, firstRow, fullPath, fileName, title, selection, numberFormats)
        If resolvedReportPdf IsNot Nothing Then
            Return resolvedReportPdf
        End If

        ' This is the last resort: an A4 right-to-left report built here, bound to a flattened
        ' line table instead of the raw detail rows.
        Dim report As New XtraReport()
        report.PaperKind = DXPaperKind.A4
        report.Margins = New Margins(35, 35, 30, 30)
        report.RightToLeft = DevExpress.XtraReports.UI.RightToLeft.Yes
        report.RightToLeftLayout = RightToLeftLayout.Yes
        report.Font = New Font("Tahoma", 9.0F, FontStyle.Regular)

        Dim topMargin As New TopMarginBand()
        Dim bottomMargin As New BottomMarginBand()

        ' Band heights are in report units and were sized to fit the content that AddHeader and
        ' AddFooter place at fixed offsets inside them.
        Dim reportHeader As New ReportHeaderBand() With {.HeightF = 218}
        Dim pageHeader As New PageHeaderBand() With {.HeightF = 28}
        Dim detail As New DetailBand() With {.HeightF = 26}
        Dim footer As New ReportFooterBand() With {.HeightF = 132}
        Dim pageFooter As New PageFooterBand() With {.HeightF = 24}

        ' Bands are added as a group; each band type's position on the page is set by its type,
        ' not by its place in this array.
        report.Bands.AddRange(New Band() {topMargin, reportHeader, pageHeader, detail, footer, pageFooter, bottomMargin})

        AddHeader(reportHeader, firstRow, title)
        AddItemsHeader(pageHeader)
        AddDetailBindings(detail)
        AddFooter(footer, firstRow, detailRows, numberFormats)
        AddPageFooter(pageFooter, firstRow)

        ' The line table holds only preformatted text, so the detail cells show strings and do no
        ' formatting of their own.
        Dim lineTable = BuildLineTable(detailRows, numberFormats)
        report.DataSource = lineTable
        report.DataMember = lineTable.TableName
        ' No source amounts are passed here, unlike the stored-layout path, which maps FatoraPCs
        ' to its raw quantity.
        VelratoNumberDisplayHooks.BindOutput(report, New VelratoNumberDisplayHooks.OutputContext(numberFormats, Nothing, Nothing))

        ' PrepareBound runs after the data source and output hooks are set and before ExportToPdf,
        ' which builds the document itself.
        VelratoNumberDisplayHooks.PrepareBound(report)
        report.ExportToPdf(fullPath)

        Return New SilaPdfExportResult() With {
            .DocumentPath = fullPath,
            .DocumentFileName = fileName,
            .DocumentCaption = title,
            .Title = title
        }
    End Function

    ''' <summary>
    ''' Uses the web print renderer for the saved invoice rather than the detail rows passed in. The
    ''' detail rows only supply the sheet id and invoice id. The ByRef flag tells ExportCore whether
    ''' it may go on to the layout-based fallbacks.
    ''' </summary>
    Private Shared Function TryExportWithSystemPrint(firstRow As DataRow, fullPath As String, fileName As String, title As String, numberFormats As VelratoNumberFormat.Snapshot, ByRef blocked As Boolean) As SilaPdfExportResult
        ' The flag starts out True, so every early return below (missing ids, no user, no form
        ' type, missing print permission, a web rejection, or an outer failure) also stops the
        ' fallbacks.
        blocked = True
        Dim sheetId = ReadInteger(firstRow, "DocumentTypeId")
        Dim invoiceId = ReadInteger(firstRow, "InvoiceId")
        Dim userNo As Long = 0
        Try
            ' TelvaBexModule.User is converted to invariant text and parsed as a whole number.
            ' When the value is missing or not numeric, userNo stays 0 and the check below
            ' returns.
            Long.TryParse(Convert.ToString(TelvaBexModule.User, CultureInfo.InvariantCulture), NumberStyles.Integer, CultureInfo.InvariantCulture, userNo)
        Catch
        End Try
        ' Example: DocumentTypeId "12.0" reads as 12, but "12.5" reads as 0 and ends the attempt
        ' here.
        If sheetId <= 0 OrElse invoiceId <= 0 OrElse userNo <= 0 Then Return Nothing
        Try
            ' The connection comes from the snapshot captured in Export, not from a fresh module
            ' lookup.
            Dim connectionString = numberFormats.CapturedConnection
            If String.IsNullOrWhiteSpace(connectionString) Then Return Nothing
            Dim user = LoadSystemPrintUser(connectionString, userNo)
            If user Is Nothing Then Return Nothing
            Dim formType = ReadSheetFormType(connectionString, sheetId)
            If formType <= 0 Then Return Nothing
            Dim readPermission = SilaPermissionCatalog.DocumentPermissionKey(formType, "Print")
            ' An empty permission key skips the check altogether; a non-empty key that the user
            ' lacks ends the attempt with blocked still True.
            If Not String.IsNullOrEmpty(readPermission) AndAlso Not user.Web.Can(readPermission) Then Return Nothing
            ' silentPdf decides whether a rendering failure may fall through to the other export
            ' paths: a nonzero ShowSarPay value in the user's security row lets them run.
            Dim silentPdf = SilaWebPrints.Num(user.Security, "ShowSarPay") <> Decimal.Zero
            Dim rejection As String = ""
            Dim pdf As Byte() = Nothing
            ' The rejection argument is passed as an empty string; its value is not read after the
            ' call.
            Try
                pdf = SilaWebPrints.RenderInvoice(connectionString, user, sheetId, invoiceId, rejection, False, Nothing)
            Catch web As SilaWebRejection
                Return Nothing
            Catch
                blocked = Not silentPdf
                Return Nothing
            End Try
            ' An empty byte array counts as a failure in the same way as a thrown exception.
            If pdf Is Nothing OrElse pdf.Length = 0 Then
                blocked = Not silentPdf
                Return Nothing
            End If
            ' A write failure here is caught by the outer Catch, which leaves blocked True.
            File.WriteAllBytes(fullPath, pdf)
            Return New SilaPdfExportResult() With {.DocumentPath = fullPath, .DocumentFileName = fileName, .DocumentCaption = title, .Title = title}
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the sheet's DocumentType as a Long, with 0 meaning not found or null. The caller
    ''' treats 0 or less as no print path.
    ''' </summary>
    Private Shared Function ReadSheetFormType(connectionString As String, sheetId As Integer) As Long
        Using db As New SqlClient.SqlConnection(connectionString)
            db.Open()
            Dim t = VelratoStoreRepository.Table(db, Nothing, "SELECT TOP(1) ISNULL(DocumentType,0) AS FormType FROM dbo.TblSheet WHERE SheetID=@s", "@s", sheetId)
            ' Both zero rows and more than one row give 0.
            If t.Rows.Count <> 1 Then Return 0
            Return Convert.ToInt64(SilaWebPrints.Num(t.Rows(0), "FormType"))
        End Using
    End Function

    ''' <summary>
    ''' Builds the PrintUser the web renderer needs from the user's row, the group's security row,
    ''' the program settings and the system currency. Returns Nothing when the user is not exactly
    ''' one row or no program settings row matches.
    ''' </summary>
    Private Shared Function LoadSystemPrintUser(connectionString As String, userNo As Long) As SilaWebPrints.PrintUser
        Using db As New SqlClient.SqlConnection(connectionString)
            db.Open()
            ' The LEFT JOIN keeps a user whose group has no security row. In that case the g.*
            ' columns are null, and PrintUserGroupNo falls back to 0 through ISNULL.
            Dim t = VelratoStoreRepository.Table(db, Nothing, "SELECT g.*,u.UserName AS PrintUserName,ISNULL(u.UserSingPath,N'') AS PrintUserSingPath,ISNULL(u.GroupNo,0) AS PrintUserGroupNo FROM dbo.TblUser u LEFT JOIN dbo.TblSecurity g ON g.GroupNo=u.GroupNo WHERE u.UserNo=@u", "@u", userNo)
            If t.Rows.Count <> 1 Then Return Nothing
            Dim r = t.Rows(0), gn = Convert.ToInt64(SilaWebPrints.Num(r, "PrintUserGroupNo"))
            Dim web As New SilaWebRequests.WebUser() With {.UserNo = userNo, .GroupNo = gn}
            ' The permission subject combines the legacy permission row read on this connection
            ' string with a separately loaded snapshot for the same user number.
            web.Subject = SilaPermissionSubject.ForUser(userNo, SilaPermissionDiagnostics.LoadLegacyRow(userNo, connectionString), SilaPermissionEvaluator.LoadSnapshot(userNo))
            Dim user As New SilaWebPrints.PrintUser() With {.Web = web, .Security = r}
            user.Name = SilaWebPrints.Txt(r, "PrintUserName").Trim() : user.SignPath = SilaWebPrints.Txt(r, "PrintUserSingPath")
            ' The group's own settings row comes first, then the shared row with group 0. Example:
            ' for group 5, a row with ProgGroupNo 5 sorts ahead of one with 0. For group 0, every
            ' candidate sorts the same, so TOP(1) can return any shared row.
            Dim prog = VelratoStoreRepository.Table(db, Nothing, "SELECT TOP(1) * FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0) IN(@g,0) ORDER BY CASE WHEN ISNULL(ProgGroupNo,0)=@g AND @g<>0 THEN 0 ELSE 1 END", "@g", gn)
            If prog.Rows.Count = 0 Then Return Nothing
            user.Prog = prog.Rows(0)
            ' The system currency always comes from the shared group-0 settings row, whatever the
            ' user's group. A null CurrID becomes 1, and a currency with no name becomes empty
            ' text.
            Dim cur = VelratoStoreRepository.Table(db, Nothing, "SELECT TOP(1) ISNULL(ps.CurrID,1) CurrID,ISNULL(cu.CurrName,N'') CurrName FROM dbo.TblProgSetting ps LEFT JOIN dbo.TblCurrency cu ON cu.CurrID=ps.CurrID WHERE ISNULL(ps.ProgGroupNo,0)=0")
            ' When there is not exactly one such row, SysCurrID and SysCurrName keep whatever
            ' values the PrintUser starts with.
            If cur.Rows.Count = 1 Then user.SysCurrID = Convert.ToInt64(SilaWebPrints.Num(cur.Rows(0), "CurrID")) : user.SysCurrName = SilaWebPrints.Txt(cur.Rows(0), "CurrName")
            Return user
        End Using
    End Function

    ''' <summary>
    ''' Loads the layout saved for this document type and report name, then exports it. Any load or
    ''' export failure returns Nothing so ExportCore can try the report class.
    ''' </summary>
    Private Shared Function TryExportFromStoredLayout(detailRows As DataTable, logContext As SilaAiLogContext, firstRow As DataRow, fullPath As String, fileName As String, title As String, selection As SilaInvoiceReportLayoutLoader.InvoicePrintSelection, numberFormats As VelratoNumberFormat.Snapshot) As SilaPdfExportResult
        Dim documentTypeId = ReadInteger(firstRow, "DocumentTypeId")
        Dim loadedLayout As SilaInvoiceReportLayoutLoader.LoadedInvoiceReportLayout = Nothing

        Try
            ' A null selection would throw here on ReportName, and that exception is caught like
            ' any other load failure.
            loadedLayout = SilaInvoiceReportLayoutLoader.LoadInvoiceReportLayout(documentTypeId, selection.ReportName, logContext)
        Catch ex As Exception
            Return Nothing
        End Try

        ' A loader that returns an object with no Report is treated the same as a missing layout.
        If loadedLayout Is Nothing OrElse loadedLayout.Report Is Nothing Then
            Return Nothing
        End If

        Try
            ' TblReports is passed as the layout source label, and the loaded layout's own
            ' ReportName is used instead of the selection's.
            ExportDevExpressInvoiceReport(loadedLayout.Report, detailRows, logContext, firstRow, fullPath, "TblReports", loadedLayout.ReportName, selection.PaperType, numberFormats)
            Return New SilaPdfExportResult() With {
                .DocumentPath = fullPath,
                .DocumentFileName = fileName,
                .DocumentCaption = title,
                .Title = title
            }
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Creates the report class named by the selection and exports it. An unknown name or any
    ''' export error gives Nothing, which lets ExportCore fall back to the built-in layout.
    ''' </summary>
    Private Shared Function TryExportFromReportClass(detailRows As DataTable, logContext As SilaAiLogContext, firstRow As DataRow, fullPath As String, fileName As String, title As String, selection As SilaInvoiceReportLayoutLoader.InvoicePrintSelection, numberFormats As VelratoNumberFormat.Snapshot) As SilaPdfExportResult
        Dim documentTypeId = ReadInteger(firstRow, "DocumentTypeId")

        Try
            ' documentTypeId above is read but plays no part in creating the report.
            Dim report = SilaInvoiceReportLayoutLoader.CreateTypedInvoiceReport(selection.ReportName)
            ExportDevExpressInvoiceReport(report, detailRows, logContext, firstRow, fullPath, "ReportClass", selection.ReportName, selection.PaperType, numberFormats)
            Return New SilaPdfExportResult() With {
                .DocumentPath = fullPath,
                .DocumentFileName = fileName,
                .DocumentCaption = title,
                .Title = title
            }
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Binds the deduplicated rows to a designed report, fills its parameters and pictures, then
    ''' renders and writes the PDF. The report is disposed once rendering starts, whether or not
    ''' export succeeds.
    ''' </summary>
    Private Shared Sub ExportDevExpressInvoiceReport(report As XtraReport, detailRows As DataTable, logContext As SilaAiLogContext, firstRow As DataRow, fullPath As String, layoutSource As String, reportName As String, paperType As Integer, numberFormats As VelratoNumberFormat.Snapshot)
        ' From here on the report sees only the deduplicated rows; firstRow is still the first row
        ' of the raw input.
        Dim uniqueRows = BuildDistinctInvoiceRows(detailRows, logContext)
        ' Binding comes before the parameters are set, so ApplyReportParameters works on a report
        ' whose data source is already in place.
        BindStoredInvoiceReport(report, uniqueRows, logContext)
        ' Turning RequestParameters off stops the report from asking for parameter values when the
        ' document is created, so the values set below are used as they are.
        report.RequestParameters = False
        LogDuplicateRowsCheck(uniqueRows, logContext)
        LogLayoutFields(report, uniqueRows, logContext)
        Dim companyInfo = LoadCompanyInfo(logContext)
        Dim userInfo = LoadUserInfo(ReadInteger(firstRow, "SaveUser"), logContext)
        ' The quantity parameters are summed over uniqueRows, so a line repeated in the input is
        ' counted once.
        ApplyReportParameters(report, firstRow, uniqueRows, companyInfo, userInfo, logContext, numberFormats)
        Try
        ApplyReportImages(report, companyInfo, userInfo, logContext)
        ' Paper type 1 switches to A5; every other value keeps the paper size the layout was
        ' designed with.
        If paperType = 1 Then report.PaperKind = DXPaperKind.A5
        VelratoNumberDisplayHooks.PrepareBound(report)
        ' The document is built before the fit-to-width setting, because PrintingSystem.Document
        ' only has pages after CreateDocument.
        report.CreateDocument()
        Try
            ' Setting this fits the printed content to one page width. A failure is ignored and
            ' the export goes ahead unscaled.
            report.PrintingSystem.Document.AutoFitToPagesWidth = 1
        Catch
        End Try
        report.ExportToPdf(fullPath)
        Finally
            report.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Computes the captions, totals and text blocks a designed invoice layout expects, then writes
    ''' them into any parameters with those names. Parameters the layout does not declare are
    ''' skipped silently.
    ''' </summary>
    Private Shared Sub ApplyReportParameters(report As XtraReport, invoiceRow As DataRow, detailRows As DataTable, companyInfo As DataRow, userInfo As DataRow, logContext As SilaAiLogContext, numberFormats As VelratoNumberFormat.Snapshot)
        Dim appliedParameters As New List(Of String)()
        ' The title falls back from the company's Titel to its ClientName and then to the invoice
        ' row's CompanyName; FirstNonEmpty trims whichever one is chosen.
        Dim fatoraTitel = FirstNonEmpty(ReadText(companyInfo, "Titel"), ReadText(companyInfo, "ClientName"), ReadText(invoiceRow, "CompanyName"))
        Dim documentTypeName = FirstNonEmpty(ReadText(invoiceRow, "DocumentTypeName"), "فاتورة")
        Dim fatoraType = BuildInvoiceStatusText(invoiceRow)
        Dim userName = FirstNonEmpty(ReadText(userInfo, "UserName"), ReadText(invoiceRow, "SaveUserName"))
        Dim treeName = FirstNonEmpty(ReadText(invoiceRow, "TreeName"), ReadText(invoiceRow, "AccountName"))
        Dim currencyName = FirstNonEmpty(ReadText(invoiceRow, "CurrencyName"), SafeSystemCurrencyName())
        ' The amount in words is built from CurrFatoraAlsafy in the invoice or system currency
        ' name.
        Dim charTotal = NumberAmountWords(numberFormats, ReadDecimal(invoiceRow, "CurrFatoraAlsafy"), currencyName)
        ' When the words for CurrFatoraAlsafy come back empty, HeaderNet is tried with the same
        ' currency.
        If charTotal = "" Then charTotal = NumberAmountWords(numberFormats, ReadDecimal(invoiceRow, "HeaderNet"), currencyName)
        ' detailRows here is the deduplicated table, so the quantity is summed once per distinct
        ' line.
        Dim fatoraPcs = ComputeInvoiceQuantityText(detailRows)
        Dim treeInfo = BuildTreeInfo(invoiceRow)
        Dim lblTreeMelsavel = BuildAccountBalanceLabel(invoiceRow, currencyName, logContext)
        Dim documentSing = ReadText(invoiceRow, "DocumentSing")

        SetReportParameter(report, "FatoraTitel", fatoraTitel, appliedParameters)
        SetReportParameter(report, "FatoraSubTitel", ReadText(companyInfo, "SubTitel"), appliedParameters)
        SetReportParameter(report, "Adress", ReadText(companyInfo, "Adress"), appliedParameters)
        SetReportParameter(report, "FatoraTitel_2", ReadText(companyInfo, "Titel_2"), appliedParameters)
        SetReportParameter(report, "FatoraSubTitel_2", ReadText(companyInfo, "SubTitel_2"), appliedParameters)
        SetReportParameter(report, "Adress_2", ReadText(companyInfo, "Adress_2"), appliedParameters)
        SetReportParameter(report, "Note", ReadText(companyInfo, "Note"), appliedParameters)
        SetReportParameter(report, "ReportTitel", documentTypeName, appliedParameters)
        SetReportParameter(report, "UserName", userName, appliedParameters)
        SetReportParameter(report, "FatoraType", fatoraType, appliedParameters)
        SetReportParameter(report, "TreeName", treeName, appliedParameters)
        SetReportParameter(report, "FatoraNote", ReadText(invoiceRow, "InvoiceNote"), appliedParameters)
        SetReportParameter(report, "FatoraPCs", fatoraPcs, appliedParameters)
        ' The raw quantity is registered under the same name as the formatted FatoraPCs parameter,
        ' which gives the output hooks the numeric value behind that text.
        Dim sourceAmounts = New Dictionary(Of String, Decimal)(StringComparer.Ordinal) From {
            {"FatoraPCs", ComputeInvoiceRawQuantity(detailRows)}
        }
        ' BindOutput is called here, after FatoraPCs is set and before CharTotal and the rest,
        ' with this snapshot and the source amounts.
        VelratoNumberDisplayHooks.BindOutput(report, New VelratoNumberDisplayHooks.OutputContext(numberFormats, sourceAmounts, Nothing))
        SetReportParameter(report, "CharTotal", charTotal, appliedParameters)
        SetReportParameter(report, "TreeInfo", treeInfo, appliedParameters)
        SetReportParameter(report, "StoreInfo", ReadText(invoiceRow, "StoreName"), appliedParameters)
        SetReportParameter(report, "LblTreeMelsavel", lblTreeMelsavel, appliedParameters)
        SetReportParameter(report, "DocumentSing", "التوقيع", appliedParameters)
        SetReportParameter(report, "DocumentSing", documentSing, appliedParameters)

        LogParameterValue(logContext, "FatoraType", fatoraType)
        LogParameterValue(logContext, "TreeName", treeName)
        LogParameterValue(logContext, "TreeInfo", treeInfo)
        LogParameterValue(logContext, "FatoraPCs", fatoraPcs)
        LogParameterValue(logContext, "CharTotal", charTotal)
        LogParameterValue(logContext, "LblTreeMelsavel", lblTreeMelsavel)
    End Sub

    ''' <summary>
    ''' Loads the company logo and the saving user's signature into picture boxes named in the
    ''' layout. A missing file or control leaves that picture unchanged.
    ''' </summary>
    Private Shared Sub ApplyReportImages(report As XtraReport, companyInfo As DataRow, userInfo As DataRow, logContext As SilaAiLogContext)
        Dim logoPath = ResolveResourcePath(FirstNonEmpty(ReadText(companyInfo, "ImagePath"), ReadText(companyInfo, "LogoPath")))
        ApplyPicture(report, "Logo", logoPath)

        Dim userSignPath = ResolveResourcePath(ReadText(userInfo, "UserSingPath"))
        ' The signature goes first to a control named UserSingImage, and to UserSing only when
        ' that first attempt fails.
        If Not ApplyPicture(report, "UserSingImage", userSignPath) Then
            ApplyPicture(report, "UserSing", userSignPath)
        End If
    End Sub

    ''' <summary>
    ''' Returns the first row of TblInfo, or Nothing when the table is empty or the query fails.
    ''' ReadText treats a Nothing row as empty, so callers need no null check.
    ''' </summary>
    Private Shared Function LoadCompanyInfo(logContext As SilaAiLogContext) As DataRow
        Try
            Dim result = SilaSqlExecutor.ExecuteLookup("SELECT TOP 1 * FROM dbo.TblInfo", Nothing, logContext)
            If result IsNot Nothing AndAlso result.Rows.Count > 0 Then
                Return result.Rows(0)
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks up the user's name and signature path. A user number of zero or less, no match, or a
    ''' query error all give Nothing.
    ''' </summary>
    Private Shared Function LoadUserInfo(userNo As Integer, logContext As SilaAiLogContext) As DataRow
        ' SaveUser values that are missing or not numeric read as 0, so no query is run for them.
        If userNo <= 0 Then Return Nothing

        Try
            Dim result = SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP 1 UserName, UserSingPath FROM dbo.TblUser WHERE UserNo = @UserNo",
                New SqlClient.SqlParameter() {
                    New SqlClient.SqlParameter("@UserNo", SqlDbType.Int) With {.Value = userNo}
                },
                logContext)

            If result IsNot Nothing AndAlso result.Rows.Count > 0 Then
                Return result.Rows(0)
            End If
        Catch ex As Exception
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Lays out the fallback report's header: company name, title, a five-row table of invoice
    ''' fields, and an optional note below it.
    ''' </summary>
    Private Shared Sub AddHeader(header As ReportHeaderBand, row As DataRow, title As String)
        Dim companyName = ReadText(row, "CompanyName")
        Try
            ' The module's company name is used only when the invoice row has none; if reading it
            ' throws, the text stays empty and the fixed name below is used.
            If companyName = "" Then companyName = If(TelvaBexModule.SysCompanyName, "").Trim()
        Catch
        End Try
        If companyName = "" Then companyName = "SILA"

        header.Controls.Add(CreateLabel(companyName, 0, 0, 520, 28, 13, True, TextAlignment.MiddleRight))
        header.Controls.Add(CreateLabel(title, 0, 34, 520, 28, 14, True, TextAlignment.MiddleRight))

        ' Five rows of 22 units starting at 76 end near 186, just above where the note label
        ' starts.
        Dim meta As XRTable = CreateMetaTable()
        meta.LocationF = New PointFloat(0, 76)
        meta.WidthF = 520
        AddMetaRow(meta, "رقم الفاتورة", ReadText(row, "InvoiceId"), "الرقم الآلي", ReadText(row, "InvoiceAutoId"))
        AddMetaRow(meta, "التاريخ", FormatDate(ReadText(row, "DocumentDate")), "الوقت", ReadText(row, "SaveTimeText"))
        AddMetaRow(meta, "اسم الحساب", ReadText(row, "AccountName"), "الهاتف", ReadText(row, "AccountPhone"))
        AddMetaRow(meta, "المخزن", ReadText(row, "StoreName"), "مركز التكلفة", ReadText(row, "CostCenterName"))
        AddMetaRow(meta, "العملة", ReadText(row, "CurrencyName"), "المستخدم", ReadText(row, "SaveUserName"))
        header.Controls.Add(meta)

        Dim note = ReadText(row, "InvoiceNote")
        ' The note label is added only when the invoice has a note, so the band keeps its fixed
        ' height either way.
        If note <> "" Then
            header.Controls.Add(CreateLabel("ملاحظات: " & note, 0, 184, 520, 28, 9, False, TextAlignment.MiddleRight))
        End If
    End Sub

    ''' <summary>
    ''' The column captions sit in the page header so they repeat on every page of the fallback
    ''' report.
    ''' </summary>
    Private Shared Sub AddItemsHeader(pageHeader As PageHeaderBand)
        Dim table = CreateTableBase()
        table.LocationF = New PointFloat(0, 0)
        table.WidthF = 520
        ' Captions are listed in the same order as the field names in AddDetailBindings, so each
        ' caption sits above its column and receives the same width weight.
        table.Rows.Add(CreateTableRow({"الإجمالي", "السعر", "الكمية", "الوحدة", "اسم الصنف", "رقم الصنف", "ت"}, True))
        pageHeader.Controls.Add(table)
    End Sub

    ''' <summary>
    ''' Each cell is first created with a column name of the InvoiceLines table as its text. The
    ''' name is then wrapped in brackets as a binding, so at print time the cell shows that field's
    ''' value for the current line.
    ''' </summary>
    Private Shared Sub AddDetailBindings(detail As DetailBand)
        Dim table = CreateTableBase()
        table.LocationF = New PointFloat(0, 0)
        table.WidthF = 520

        Dim row = CreateTableRow({"LineTotalText", "UnitPriceText", "QuantityText", "UnitName", "ItemName", "ItemId", "LineNumber"}, False)
        For Each cell As XRTableCell In row.Cells
            ' Example: the cell whose text is QuantityText gets the expression [QuantityText] and
            ' prints that line's formatted quantity.
            cell.ExpressionBindings.Add(New ExpressionBinding("BeforePrint", "Text", "[" & cell.Text & "]"))
        Next

        table.Rows.Add(row)
        detail.Controls.Add(table)
    End Sub

    ''' <summary>
    ''' Builds the totals block for the fallback report from the invoice header, filling in missing
    ''' totals from the lines.
    ''' </summary>
    Private Shared Sub AddFooter(footer As ReportFooterBand, row As DataRow, detailRows As DataTable, numberFormats As VelratoNumberFormat.Snapshot)
        Dim total = ReadDecimal(row, "HeaderTotal")
        Dim discount = ReadDecimal(row, "HeaderDiscount")
        Dim net = ReadDecimal(row, "HeaderNet")

        ' A zero header total is treated as missing and replaced by the sum of LineTotal over
        ' every row.
        If total = 0 Then
            For Each detailRow As DataRow In detailRows.Rows
                total += ReadDecimal(detailRow, "LineTotal")
            Next
        End If
        ' Example: line totals of 100 and 50 with a header discount of 20 give a total of 150 and
        ' a net of 130.
        If net = 0 Then net = total - discount

        Dim totals As XRTable = CreateMetaTable()
        ' The totals table takes the right-hand 250 units of the 520-unit width, and the signature
        ' line sits on the left.
        totals.LocationF = New PointFloat(270, 12)
        totals.WidthF = 250
        AddTotalRow(totals, "الإجمالي", NumberText(numberFormats, VelratoNumberKind.Amount, total))
        AddTotalRow(totals, "الخصم", NumberText(numberFormats, VelratoNumberKind.Amount, discount))
        AddTotalRow(totals, "الصافي", NumberText(numberFormats, VelratoNumberKind.Amount, net), True)
        footer.Controls.Add(totals)

        Dim amountLabel = CreateLabel("القيمة بالحروف: " & NumberText(numberFormats, VelratoNumberKind.Amount, net), 0, 22, 250, 28, 9, False, TextAlignment.MiddleRight)
        footer.Controls.Add(amountLabel)

        Dim signatureLabel = CreateLabel("التوقيع والختم", 0, 76, 180, 28, 9, False, TextAlignment.MiddleCenter)
        signatureLabel.Borders = BorderSide.Top
        footer.Controls.Add(signatureLabel)
    End Sub

    ''' <summary>
    ''' Prints the time of export at the left and "page N of M" in the middle of each page.
    ''' </summary>
    Private Shared Sub AddPageFooter(footer As PageFooterBand, row As DataRow)
        footer.Controls.Add(CreateLabel(Date.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), 0, 0, 170, 22, 7, False, TextAlignment.MiddleLeft))
        Dim pageInfo As XRPageInfo = New XRPageInfo() With {
            .LocationF = New PointFloat(220, 0),
            .SizeF = New SizeF(80, 22),
            .TextAlignment = TextAlignment.MiddleCenter,
            .Font = New Font("Tahoma", 7.0F, FontStyle.Regular),
            .PageInfo = DevExpress.XtraPrinting.PageInfo.NumberOfTotal
        }
        footer.Controls.Add(pageInfo)
    End Sub

    ''' <summary>
    ''' Flattens the detail rows into the seven text columns the fallback detail cells are bound to.
    ''' Quantity, price and line total are each formatted with their own number kind.
    ''' </summary>
    Private Shared Function BuildLineTable(source As DataTable, numberFormats As VelratoNumberFormat.Snapshot) As DataTable
        Dim table As New DataTable("InvoiceLines")
        table.Columns.Add("LineNumber", GetType(String))
        table.Columns.Add("ItemId", GetType(String))
        table.Columns.Add("ItemName", GetType(String))
        table.Columns.Add("UnitName", GetType(String))
        table.Columns.Add("QuantityText", GetType(String))
        table.Columns.Add("UnitPriceText", GetType(String))
        table.Columns.Add("LineTotalText", GetType(String))

        For Each row As DataRow In source.Rows
            table.Rows.Add(
                ReadText(row, "LineNumber"),
                ReadText(row, "ItemId"),
                ReadText(row, "ItemName"),
                ReadText(row, "UnitName"),
                NumberText(numberFormats, VelratoNumberKind.Quantity, ReadDecimal(row, "Quantity")),
                NumberText(numberFormats, VelratoNumberKind.Price, ReadDecimal(row, "UnitPrice")),
                NumberText(numberFormats, VelratoNumberKind.Amount, ReadDecimal(row, "LineTotal")))
        Next

        Return table
    End Function

    ''' <summary>
    ''' CanGrow and Multiline let a long value wrap and push the label taller instead of being
    ''' clipped.
    ''' </summary>
    Private Shared Function CreateLabel(text As String, x As Single, y As Single, width As Single, height As Single, fontSize As Single, bold As Boolean, alignment As TextAlignment) As XRLabel
        Dim label As New XRLabel()
        label.Text = If(text, "")
        label.LocationF = New PointFloat(x, y)
        label.SizeF = New SizeF(width, height)
        label.TextAlignment = alignment
        label.Font = New Font("Tahoma", fontSize, If(bold, FontStyle.Bold, FontStyle.Regular))
        label.CanGrow = True
        label.Multiline = True
        label.Padding = New PaddingInfo(3, 3, 2, 2)
        Return label
    End Function

    Private Shared Function CreateTableBase() As XRTable
        Return New XRTable() With {
            .Borders = BorderSide.All,
            .BorderColor = Color.DarkGray,
            .Font = New Font("Tahoma", 8.0F, FontStyle.Regular),
            .TextAlignment = TextAlignment.MiddleCenter,
            .CanGrow = True
        }
    End Function

    Private Shared Function CreateMetaTable() As XRTable
        Dim table = CreateTableBase()
        table.Font = New Font("Tahoma", 8.0F, FontStyle.Regular)
        Return table
    End Function

    ''' <summary>
    ''' The weights are matched to cells by position, so values may hold at most seven entries; an
    ''' eighth would index past the weights array.
    ''' </summary>
    Private Shared Function CreateTableRow(values As String(), header As Boolean) As XRTableRow
        Dim row As New XRTableRow() With {.HeightF = If(header, 28, 26)}
        ' Example: the fifth cell, the item name column, gets weight 2.4, close to three times the
        ' width of a 0.8 column.
        Dim weights As Double() = {0.95, 0.8, 0.75, 0.65, 2.4, 0.8, 0.35}
        For i As Integer = 0 To values.Length - 1
            Dim cell As New XRTableCell() With {
                .Text = values(i),
                .Weight = weights(i),
                .TextAlignment = TextAlignment.MiddleCenter,
                .Font = New Font("Tahoma", If(header, 8.0F, 7.6F), If(header, FontStyle.Bold, FontStyle.Regular)),
                .BackColor = If(header, Color.Gainsboro, Color.Transparent),
                .CanGrow = True,
                .Multiline = True,
                .Padding = New PaddingInfo(2, 2, 2, 2)
            }
            row.Cells.Add(cell)
        Next
        Return row
    End Function

    ''' <summary>
    ''' Lays out two label and value pairs in a single row, with the wider cells holding the values.
    ''' </summary>
    Private Shared Sub AddMetaRow(table As XRTable, label1 As String, value1 As String, label2 As String, value2 As String)
        Dim row As New XRTableRow() With {.HeightF = 22}
        row.Cells.Add(MetaCell(value1, 1.4, False))
        row.Cells.Add(MetaCell(label1, 0.75, True))
        row.Cells.Add(MetaCell(value2, 1.15, False))
        row.Cells.Add(MetaCell(label2, 0.75, True))
        table.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' The label cell is always bold; the value cell is bold only when highlight is set, as it is
    ''' for the net row.
    ''' </summary>
    Private Shared Sub AddTotalRow(table As XRTable, label As String, value As String, Optional highlight As Boolean = False)
        Dim row As New XRTableRow() With {.HeightF = 24}
        row.Cells.Add(MetaCell(value, 1.2, highlight))
        row.Cells.Add(MetaCell(label, 0.9, True))
        table.Rows.Add(row)
    End Sub

    Private Shared Function MetaCell(text As String, weight As Double, bold As Boolean) As XRTableCell
        Dim cell As New XRTableCell() With {
            .Text = If(text, ""),
            .Weight = weight,
            .TextAlignment = TextAlignment.MiddleCenter,
            .Font = New Font("Tahoma", 8.0F, If(bold, FontStyle.Bold, FontStyle.Regular)),
            .CanGrow = True,
            .Multiline = True,
            .Padding = New PaddingInfo(3, 3, 2, 2)
        }
        Return cell
    End Function

    ''' <summary>
    ''' Sets a parameter only when the report already declares it, hides it from the parameter
    ''' panel, and records the name. Any exception while setting it is swallowed.
    ''' </summary>
    Private Shared Sub SetReportParameter(report As XtraReport, parameterName As String, value As Object, applied As List(Of String))
        If report Is Nothing OrElse String.IsNullOrWhiteSpace(parameterName) Then Return

        Try
            Dim parameter As Parameter = report.Parameters(parameterName)
            ' A name the layout does not declare simply returns, which lets one parameter list
            ' serve layouts that use different subsets.
            If parameter Is Nothing Then Return

            ' Nothing becomes an empty string so the parameter never prints a null.
            parameter.Value = If(value, "")
            parameter.Visible = False

            If applied IsNot Nothing Then
                applied.Add(parameterName)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Chooses how the rows feed the layout. A layout with a detail report band gets a single
    ''' header row at its root and all lines in that band; a layout without one iterates the lines
    ''' directly in its main detail band.
    ''' </summary>
    Private Shared Sub BindStoredInvoiceReport(report As XtraReport, detailRows As DataTable, logContext As SilaAiLogContext)
        If report Is Nothing OrElse detailRows Is Nothing Then Return

        ' The header table is built even when no detail report band is found, in which case it is
        ' not used.
        Dim rootTable As DataTable = BuildHeaderOnlyTable(detailRows)
        Dim detailReport As DetailReportBand = FindPrimaryDetailReport(report)

        ' With a one-row root, root-level bands print once, while the detail report band repeats
        ' once for each line.
        If detailReport IsNot Nothing Then
            report.DataSource = rootTable
            report.DataMember = ""
            detailReport.DataSource = detailRows
            detailReport.DataMember = ""
        Else
            report.DataSource = detailRows
            report.DataMember = ""
        End If
    End Sub

    ''' <summary>
    ''' Returns the first DetailReportBand among the report's top-level bands. Bands nested inside
    ''' another detail report are not searched.
    ''' </summary>
    Private Shared Function FindPrimaryDetailReport(report As XtraReport) As DetailReportBand
        If report Is Nothing Then Return Nothing

        For Each band As Band In report.Bands
            Dim detailReport As DetailReportBand = TryCast(band, DetailReportBand)
            If detailReport IsNot Nothing Then
                Return detailReport
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns a table with the same columns and name as the deduplicated rows but holding only the
    ''' first row. An empty source gives an empty table.
    ''' </summary>
    Private Shared Function BuildHeaderOnlyTable(detailRows As DataTable) As DataTable
        ' Clone copies the schema and not the rows, so ImportRow is what brings in the first row.
        Dim table As DataTable = detailRows.Clone()
        table.TableName = "FatroaDT"
        If detailRows.Rows.Count > 0 Then
            table.ImportRow(detailRows.Rows(0))
        End If
        Return table
    End Function

    ''' <summary>
    ''' Keeps the first occurrence of each invoice line, compared without regard to case, and
    ''' normalises the saved time columns on each kept row. The result carries the FatroaDT table
    ''' name that designed layouts bind to.
    ''' </summary>
    Private Shared Function BuildDistinctInvoiceRows(detailRows As DataTable, logContext As SilaAiLogContext) As DataTable
        If detailRows Is Nothing Then Return Nothing

        Dim result As DataTable = detailRows.Clone()
        result.TableName = "FatroaDT"

        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In detailRows.Rows
            ' Example: DocumentType 3, FatoraID 12 and IDNumber 1 give the key 3|12|1. When all
            ' three are missing the key is || and the second set of columns is used instead.
            Dim key As String = ReadText(row, "DocumentType") & "|" & ReadText(row, "FatoraID") & "|" & ReadText(row, "IDNumber")
            If key = "||" Then
                key = ReadText(row, "DocumentTypeId") & "|" & ReadText(row, "InvoiceId") & "|" & ReadText(row, "LineNumber")
            End If
            ' A key made only of separators falls back to the current count of kept rows. Each
            ' such row gets a number no other key has, so these rows are never dropped as
            ' duplicates.
            If key.Trim("|"c) = "" Then
                key = result.Rows.Count.ToString(CultureInfo.InvariantCulture)
            End If

            ' HashSet.Add returns False for a key it already holds, so only the first row with a
            ' given key is imported and formatted.
            If seen.Add(key) Then
                result.ImportRow(row)
                Dim imported As DataRow = result.Rows(result.Rows.Count - 1)
                ApplyInvoiceTimeFormat(imported, "SaveTime", logContext)
                ApplyInvoiceTimeFormat(imported, "SaveTimeText", logContext)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Rewrites a time column in place with its hh:mm form. Missing columns, empty results and
    ''' unchanged values are left as they are.
    ''' </summary>
    Private Shared Sub ApplyInvoiceTimeFormat(row As DataRow, fieldName As String, logContext As SilaAiLogContext)
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(fieldName) Then Return

        Dim original As String = ReadText(row, fieldName)
        Dim formatted As String = FormatInvoiceTimeValue(original)
        ' An empty formatted value leaves the original unchanged, so a blank time is never written
        ' back.
        If formatted = "" OrElse formatted = original Then Return

        ' The assignment can throw when the column's type does not accept the string; that case
        ' leaves the original value.
        Try
            row(fieldName) = formatted
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Reduces a time or date-time string to 24-hour hours and minutes. Text that cannot be read as
    ''' either is returned trimmed and otherwise unchanged.
    ''' </summary>
    Private Shared Function FormatInvoiceTimeValue(value As String) As String
        Dim text As String = If(value, "").Trim()
        If text = "" Then Return ""

        Dim timeValue As TimeSpan
        ' A TimeSpan is tried first in the invariant culture and then in the current one. Example:
        ' 14:30:59 becomes 14:30.
        If TimeSpan.TryParse(text, CultureInfo.InvariantCulture, timeValue) OrElse TimeSpan.TryParse(text, CultureInfo.CurrentCulture, timeValue) Then
            Return timeValue.ToString("hh\:mm", CultureInfo.InvariantCulture)
        End If

        Dim dateValue As DateTime
        ' A full date-time keeps only its time of day in 24-hour form, so an afternoon time comes
        ' out as a value from 12 to 23.
        If DateTime.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.None, dateValue) OrElse DateTime.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, dateValue) Then
            Return dateValue.ToString("HH:mm", CultureInfo.InvariantCulture)
        End If

        ' The last resort picks the first one- or two-digit hour followed by a colon or dot and
        ' two digits. Example: the text "at 9.05" gives 09:05.
        Dim match = Regex.Match(text, "(\d{1,2})[:\.](\d{2})")
        Dim hours As Integer
        Dim minutes As Integer
        ' Hours above 23 or minutes above 59 fail this check, so text like 27:10 comes back as it
        ' was.
        If match.Success AndAlso Integer.TryParse(match.Groups(1).Value, NumberStyles.Integer, CultureInfo.InvariantCulture, hours) AndAlso Integer.TryParse(match.Groups(2).Value, NumberStyles.Integer, CultureInfo.InvariantCulture, minutes) AndAlso hours >= 0 AndAlso hours <= 23 AndAlso minutes >= 0 AndAlso minutes <= 59 Then
            Return hours.ToString("00", CultureInfo.InvariantCulture) & ":" & minutes.ToString("00", CultureInfo.InvariantCulture)
        End If

        ' The original trimmed text is returned so that an unreadable value is not lost.
        Return text
    End Function

    Private Shared Sub LogParameterValue(logContext As SilaAiLogContext, parameterName As String, value As String)
    End Sub

    Private Shared Sub LogDuplicateRowsCheck(detailRows As DataTable, logContext As SilaAiLogContext)
        If detailRows Is Nothing Then Return

        Dim seen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        For Each row As DataRow In detailRows.Rows
            Dim key As String = ReadText(row, "DocumentType") & "|" & ReadText(row, "FatoraID") & "|" & ReadText(row, "IDNumber")
            If key = "||" Then
                key = ReadText(row, "DocumentTypeId") & "|" & ReadText(row, "InvoiceId") & "|" & ReadText(row, "LineNumber")
            End If
            seen.Add(key)
        Next
    End Sub

    ''' <summary>
    ''' Walks the top-level bands for bracketed field names and compares each one with the data
    ''' source's columns, counting the names that have no matching column.
    ''' </summary>
    Private Shared Sub LogLayoutFields(report As XtraReport, dataSource As DataTable, logContext As SilaAiLogContext)
        If report Is Nothing Then Return

        Dim fields As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Try
            For Each band As Band In report.Bands
                CollectLayoutFields(band.Controls, fields)
            Next
        Catch
        End Try

        If dataSource IsNot Nothing Then
            Dim missingCount As Integer = 0
            For Each item As String In fields
                If Not dataSource.Columns.Contains(item) Then
                    missingCount += 1
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Recurses into child controls, so fields bound in tables, cells and panels at any depth are
    ''' collected. A failure reading one control's bindings skips only that control's bindings.
    ''' </summary>
    Private Shared Sub CollectLayoutFields(controls As XRControlCollection, fields As SortedSet(Of String))
        If controls Is Nothing OrElse fields Is Nothing Then Return

        For Each control As XRControl In controls
            Try
                For Each binding As ExpressionBinding In control.ExpressionBindings
                    AddExpressionFields(If(binding.Expression, ""), fields)
                Next
            Catch
            End Try

            Try
                For Each binding As XRBinding In control.DataBindings
                    AddExpressionFields(If(binding.DataMember, ""), fields)
                Next
            Catch
            End Try

            ' The recursion ends at controls with no children, or when Controls is Nothing, which
            ' the guard at the top handles.
            CollectLayoutFields(control.Controls, fields)
        Next
    End Sub

    ''' <summary>
    ''' Collects the names written in square brackets in an expression. Parameter references and
    ''' names containing spaces or quotes are skipped.
    ''' </summary>
    Private Shared Sub AddExpressionFields(expression As String, fields As SortedSet(Of String))
        If String.IsNullOrWhiteSpace(expression) OrElse fields Is Nothing Then Return

        ' Example: "[Qty] * [Parameters.Rate]" adds only Qty, since Parameters.Rate is skipped as
        ' a parameter reference.
        For Each match As Match In Regex.Matches(expression, "\[([^\]]+)\]")
            Dim fieldName As String = match.Groups(1).Value.Trim()
            If fieldName = "" Then Continue For
            If fieldName.IndexOf("Parameters.", StringComparison.OrdinalIgnoreCase) >= 0 Then Continue For
            If fieldName.Contains(" ") OrElse fieldName.Contains("'") Then Continue For
            fields.Add(fieldName)
        Next
    End Sub

    ''' <summary>
    ''' Uses the snapshot's format for this kind of number when it has one. Otherwise the value is
    ''' shown with three decimals and group separators.
    ''' </summary>
    Private Shared Function NumberText(formats As VelratoNumberFormat.Snapshot, kind As VelratoNumberKind, value As Decimal) As String
        Dim result As String = Nothing
        If formats.TryFormatValue(kind, value, result) Then
            Return result
        End If
        Return FormatAmount(value)
    End Function

    ''' <summary>
    ''' Hands the amount words to the display hooks along with a fallback that builds them through
    ''' the module's NumericStrings. The part parameter is passed on as a fixed string and the
    ''' fallback does not use it.
    ''' </summary>
    Private Shared Function NumberAmountWords(formats As VelratoNumberFormat.Snapshot, amount As Decimal, currency As String) As String
        Return VelratoNumberDisplayHooks.AmountWords(formats, amount, currency, "جزء", Function(value, name, part) BuildArabicAmountWords(value, name))
    End Function

    ''' <summary>
    ''' Sums FatoraKmia over the rows; it returns 0 for a Nothing table, and rows whose value is
    ''' missing count as 0.
    ''' </summary>
    Private Shared Function ComputeInvoiceRawQuantity(detailRows As DataTable) As Decimal
        Dim total As Decimal = 0
        If detailRows Is Nothing Then Return total

        For Each detailRow As DataRow In detailRows.Rows
            total += ReadDecimal(detailRow, "FatoraKmia")
        Next

        Return total
    End Function

    ''' <summary>
    ''' Gives the same sum as ComputeInvoiceRawQuantity, formatted as N3 text for the FatoraPCs
    ''' parameter.
    ''' </summary>
    Private Shared Function ComputeInvoiceQuantityText(detailRows As DataTable) As String
        Dim total As Decimal = 0
        If detailRows IsNot Nothing Then
            For Each detailRow As DataRow In detailRows.Rows
                total += ReadDecimal(detailRow, "FatoraKmia")
            Next
        End If

        Return FormatAmount(total)
    End Function

    ''' <summary>
    ''' A non-empty FatoraStatusText wins. Otherwise FatoraType 0, 1 or 2 picks a fixed caption, and
    ''' any other value gives empty text.
    ''' </summary>
    Private Shared Function BuildInvoiceStatusText(invoiceRow As DataRow) As String
        Dim statusText As String = ReadText(invoiceRow, "FatoraStatusText")
        If statusText <> "" Then Return statusText

        ' ReadInteger returns 0 for a missing or non-numeric column, so such a row gets the
        ' caption for type 0.
        Select Case ReadInteger(invoiceRow, "FatoraType")
            Case 0
                Return "خالص"
            Case 1
                Return "غير خالص"
            Case 2
                Return "فاتورة حجز"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Returns empty text for a zero amount or when the module's NumericStrings call throws, so
    ''' callers can detect that no words were produced.
    ''' </summary>
    Private Shared Function BuildArabicAmountWords(amount As Decimal, currencyName As String) As String
        If amount = 0 Then Return ""

        Try
            Return Convert.ToString(TelvaBexModule.OBJ.NumericStrings(amount, If(currencyName, "").Trim(), "جزء"), CultureInfo.InvariantCulture).Trim()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Builds the account details block from whichever of phone, store, currency, due date and
    ''' receipt date are present. Entries are separated by a blank line.
    ''' </summary>
    Private Shared Function BuildTreeInfo(invoiceRow As DataRow) As String
        Dim parts As New List(Of String)()

        Dim phone = ReadText(invoiceRow, "AccountPhone")
        ' Each occurrence of "+218" in the phone number is replaced by "0" before it is shown.
        If phone <> "" Then parts.Add("رقـم الـهـــاتـــف : " & phone.Replace("+218", "0"))

        Dim storeName = ReadText(invoiceRow, "StoreName")
        If storeName <> "" Then parts.Add("المخزن: " & storeName)

        Dim currencyName = ReadText(invoiceRow, "CurrencyName")
        If currencyName <> "" Then parts.Add("عملـة الفاتورة : " & currencyName)

        Dim dueDate = FormatOptionalDate(ReadText(invoiceRow, "EstehqaqDate"))
        If dueDate <> "" Then parts.Add("تاريخ الإستحقاق : " & dueDate)

        Dim receiptDate = FormatOptionalDate(ReadText(invoiceRow, "DocumentDateTaslem"), True)
        If receiptDate <> "" Then parts.Add("تاريخ الإستلام : " & receiptDate)

        ' When the block is not empty, two extra line breaks are added in front of it, which
        ' leaves space between it and whatever text the layout puts before it.
        Dim resultText = String.Join(Environment.NewLine & Environment.NewLine, parts.ToArray())
        If resultText = "" Then Return ""

        Return Environment.NewLine & Environment.NewLine & resultText
    End Function

    ''' <summary>
    ''' Sums the account's ledger entries in TblQaid, leaving out waiting and deleted entries, and
    ''' states the balance along with the currency. A missing account id or a query failure gives
    ''' empty text.
    ''' </summary>
    Private Shared Function BuildAccountBalanceLabel(invoiceRow As DataRow, currencyName As String, logContext As SilaAiLogContext) As String
        Dim treeId = ReadInteger(invoiceRow, "TreeID")
        Dim currId = ReadInteger(invoiceRow, "CurrID")
        If treeId <= 0 Then Return ""

        Try
            Dim sql As String
            Dim parameters As List(Of SqlClient.SqlParameter)
            ' The Currma and Currda columns, filtered by currency, are used only when the invoice
            ' currency is known and differs from a known system currency. In every other case the
            ' ma and da columns are summed across all currencies.
            If currId > 0 AndAlso SafeSystemCurrencyId() > 0 AndAlso currId <> SafeSystemCurrencyId() Then
                sql = "SELECT CAST(ISNULL(SUM(ISNULL(Currma, 0) - ISNULL(Currda, 0)), 0) AS DECIMAL(38,3)) AS Balance FROM dbo.TblQaid WHERE TreeID = @TreeID AND CurrID = @CurrID AND ISNULL(DocumentWait, 0) <> 1 AND ISNULL(Del, 0) <> 1"
                parameters = New List(Of SqlClient.SqlParameter) From {
                    New SqlClient.SqlParameter("@TreeID", SqlDbType.Int) With {.Value = treeId},
                    New SqlClient.SqlParameter("@CurrID", SqlDbType.Int) With {.Value = currId}
                }
            Else
                sql = "SELECT CAST(ISNULL(SUM(ISNULL(ma, 0) - ISNULL(da, 0)), 0) AS DECIMAL(38,3)) AS Balance FROM dbo.TblQaid WHERE TreeID = @TreeID AND ISNULL(DocumentWait, 0) <> 1 AND ISNULL(Del, 0) <> 1"
                parameters = New List(Of SqlClient.SqlParameter) From {
                    New SqlClient.SqlParameter("@TreeID", SqlDbType.Int) With {.Value = treeId}
                }
            End If

            Dim result = SilaSqlExecutor.ExecuteLookup(sql, parameters.ToArray(), logContext)

            Dim balance As Decimal = 0
            If result IsNot Nothing AndAlso result.Rows.Count > 0 Then
                balance = ReadDecimal(result.Rows(0), "Balance")
            End If

            Dim currency = FirstNonEmpty(currencyName, SafeSystemCurrencyName())
            ' Zero and positive balances use one caption and negative ones the other. Example: ma
            ' 150 and da 100 give 50.000, while the reverse gives -50.000 under the second
            ' caption.
            If balance >= 0 Then
                Return "الرصيد عليكـم عند طباعة الفاتورة : [ " & FormatAmount(balance) & " ] " & currency
            End If

            Return "الرصيد لـكـم عند طباعة الفاتورة : [ " & FormatAmount(balance) & " ] " & currency
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Prefers the system currency captured for the current read scope, which is set on the export
    ''' thread, and falls back to the module value; a failed conversion gives 0.
    ''' </summary>
    Private Shared Function SafeSystemCurrencyId() As Integer
        If VelratoCapturedReportReadScope.Current IsNot Nothing Then Return VelratoCapturedReportReadScope.Current.SystemCurrencyID
        Try
            Return Convert.ToInt32(TelvaBexModule.SysCurrID, CultureInfo.InvariantCulture)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Uses the same order as SafeSystemCurrencyId: the captured scope first, then the module's
    ''' name trimmed, then empty text when reading it fails.
    ''' </summary>
    Private Shared Function SafeSystemCurrencyName() As String
        If VelratoCapturedReportReadScope.Current IsNot Nothing Then Return VelratoCapturedReportReadScope.Current.SystemCurrencyName
        Try
            Return Convert.ToString(TelvaBexModule.SysCurrName, CultureInfo.InvariantCulture).Trim()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Parses with the invariant culture and then the current one, and returns an ISO-style date,
    ''' with the time when includeTime is set. Empty or unreadable input gives empty text.
    ''' </summary>
    Private Shared Function FormatOptionalDate(value As String, Optional includeTime As Boolean = False) As String
        Dim parsed As DateTime
        If Not DateTime.TryParse(value, CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) AndAlso
           Not DateTime.TryParse(value, CultureInfo.CurrentCulture, DateTimeStyles.None, parsed) Then
            Return ""
        End If

        ' Dates in or before year 1900 are treated as unset and shown as nothing.
        If parsed.Year <= 1900 Then Return ""
        Return If(includeTime,
                  parsed.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture),
                  parsed.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Returns True only when the file exists and a picture box with this name is found anywhere in
    ''' the report, including nested controls, and the image loads.
    ''' </summary>
    Private Shared Function ApplyPicture(report As XtraReport, controlName As String, imagePath As String) As Boolean
        If report Is Nothing OrElse String.IsNullOrWhiteSpace(controlName) OrElse String.IsNullOrWhiteSpace(imagePath) Then Return False
        If Not File.Exists(imagePath) Then Return False

        Try
            ' A control with this name that is not a picture box counts as not found.
            Dim picture As XRPictureBox = TryCast(report.FindControl(controlName, True), XRPictureBox)
            If picture Is Nothing Then Return False

            ' The image is copied into memory so the file is not kept open.
            Using loadedImage = Image.FromFile(imagePath)
                picture.Image = New Bitmap(loadedImage)
            End Using
            picture.Sizing = ImageSizeMode.ZoomImage
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Resolves a stored file name to an existing file. An absolute path is used as is; otherwise
    ''' the application folder, its rsc subfolder, the current directory and its rsc subfolder are
    ''' tried in that order.
    ''' </summary>
    Private Shared Function ResolveResourcePath(value As String) As String
        Dim text As String = If(value, "").Trim()
        If text = "" Then Return ""

        Try
            ' A malformed path that makes IsPathRooted throw falls through to the candidate
            ' checks.
            If Path.IsPathRooted(text) AndAlso File.Exists(text) Then
                Return text
            End If
        Catch
        End Try

        Dim baseDir = AppDomain.CurrentDomain.BaseDirectory
        ' Path.Combine returns the second part unchanged when it is rooted, so an absolute path
        ' that does not exist is simply checked again.
        Dim candidates = {
            Path.Combine(baseDir, text),
            Path.Combine(baseDir, "rsc", text),
            Path.Combine(Environment.CurrentDirectory, text),
            Path.Combine(Environment.CurrentDirectory, "rsc", text)
        }

        For Each candidate In candidates
            Try
                If File.Exists(candidate) Then Return candidate
            Catch
            End Try
        Next

        ' When nothing matches, the trimmed input is returned, and ApplyPicture's File.Exists
        ' check then rejects it.
        Return text
    End Function

    ''' <summary>
    ''' Returns the first value that is not blank, trimmed, or empty text when every value is blank
    ''' or the array is Nothing.
    ''' </summary>
    Private Shared Function FirstNonEmpty(ParamArray values As String()) As String
        If values Is Nothing Then Return ""

        For Each value As String In values
            If Not String.IsNullOrWhiteSpace(value) Then
                Return value.Trim()
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Missing rows, tables, columns and DBNull values all read as empty text, which is what lets
    ''' the rest of the code treat absent data as blank.
    ''' </summary>
    Private Shared Function ReadText(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return ""
        Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture).Trim()
    End Function

    ''' <summary>
    ''' Parsing uses NumberStyles.Any in the invariant culture, so "12.0" reads as 12, while "12.5"
    ''' and unreadable text both give 0.
    ''' </summary>
    Private Shared Function ReadInteger(row As DataRow, columnName As String) As Integer
        Dim value As Integer = 0
        Integer.TryParse(ReadText(row, columnName), NumberStyles.Any, CultureInfo.InvariantCulture, value)
        Return value
    End Function

    ''' <summary>
    ''' The invariant culture is tried first, so "1,234.5" reads as 1234.5; only when that fails is
    ''' the current culture tried. If both fail the result is 0.
    ''' </summary>
    Private Shared Function ReadDecimal(row As DataRow, columnName As String) As Decimal
        Dim value As Decimal = 0
        If Decimal.TryParse(ReadText(row, columnName), NumberStyles.Any, CultureInfo.InvariantCulture, value) Then Return value
        Decimal.TryParse(ReadText(row, columnName), NumberStyles.Any, CultureInfo.CurrentCulture, value)
        Return value
    End Function

    ''' <summary>
    ''' Example: 1234.5 becomes 1,234.500, and -50 becomes -50.000.
    ''' </summary>
    Private Shared Function FormatAmount(value As Decimal) As String
        Return value.ToString("N3", CultureInfo.InvariantCulture)
    End Function

    Private Shared Function FormatDate(value As String) As String
        Dim parsed As DateTime
        If DateTime.TryParse(value, CultureInfo.InvariantCulture, DateTimeStyles.None, parsed) Then
            Return parsed.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        End If
        Return value
    End Function

    ''' <summary>
    ''' Replaces each character that is invalid in a file name with an underscore, and uses
    ''' "unknown" for blank input. Example: "12/A" becomes "12_A".
    ''' </summary>
    Private Shared Function SanitizeFileToken(value As String) As String
        Dim token As String = If(value, "").Trim()
        If token = "" Then Return "unknown"
        For Each invalid As Char In Path.GetInvalidFileNameChars()
            token = token.Replace(invalid, "_"c)
        Next
        Return token
    End Function
End Class
