' Turns the first row of a receipt result table into a PDF file with a DevExpress report. Export
' captures a read scope and number formats on the calling thread. It then runs ExportCore on a
' dedicated STA thread inside that scope and waits for it to finish. ExportCore copies the first
' row into a one-row table, builds the title and file name, and tries the stored layout for the
' document type before falling back to RptEsal. Both paths share ExportDevExpressReceiptReport,
' which binds data, fills parameters and images from company, user and receipt data, applies
' number display hooks and writes the PDF. Exceptions raised during capture or inside the worker
' are swallowed and reach the caller as Nothing.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting

''' <summary>
''' Holds only shared members, and the private constructor below means no instance can be created.
''' </summary>
Public NotInheritable Class SilaReceiptDetailPdfExporter
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns Nothing without any work for a Nothing or empty table, and also when capturing the
    ''' scope fails or the worker throws.
    ''' </summary>
    Public Shared Function Export(receiptRows As DataTable, plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As SilaPdfExportResult
        If receiptRows Is Nothing OrElse receiptRows.Rows.Count = 0 Then Return Nothing
        Dim scope As VelratoCapturedReportReadScope
        Dim capturedFormats As VelratoNumberFormat.Snapshot
        Try
            ' Capture runs on the caller's thread before the worker starts, so the worker only
            ' enters an already captured scope; a capture failure ends the export.
            scope = VelratoCapturedReportReadScope.CaptureSource(SilaSqlExecutor.GetConnectionString())
            capturedFormats = scope.Formats
        Catch
            Return Nothing
        End Try
        ' XtraReports binding + ExportToPdf need STA — run on a dedicated STA
        ' thread so this works when called from any thread.
        Dim result As SilaPdfExportResult = Nothing
        ' Set only by the worker and checked after Join, so any failure becomes a Nothing result
        ' with its details dropped.
        Dim ex As Exception = Nothing
        ' The lambda writes into the outer result and ex variables, and Join below guarantees
        ' those writes are complete before they are read.
        Dim t = New Threading.Thread(Sub()
                                         Try
                                             ' The scope is entered inside the worker thread.
                                             ' SafeSystemCurrencyId and SafeSystemCurrencyName
                                             ' read VelratoCapturedReportReadScope.Current first, so
                                             ' during the export they get the captured values
                                             ' rather than SysCurrID and SysCurrName.
                                             Using scope.Enter()
                                                 result = ExportCore(receiptRows, plan, logContext, capturedFormats)
                                             End Using
                                         Catch thrown As Exception
                                             ex = thrown
                                         End Try
                                     End Sub)
        ' Marked as background so this thread alone does not keep the process alive.
        t.IsBackground = True
        t.SetApartmentState(Threading.ApartmentState.STA)
        ' Join blocks the caller until the worker ends, so Export stays synchronous even though
        ' the report runs on another thread.
        t.Start() : t.Join()
        If ex IsNot Nothing Then Return Nothing
        Return result
    End Function

    ''' <summary>
    ''' Both export attempts write to the same path, and the first to return a result wins.
    ''' </summary>
    Private Shared Function ExportCore(receiptRows As DataTable, plan As SilaQueryPlan, logContext As SilaAiLogContext, numberFormats As VelratoNumberFormat.Snapshot) As SilaPdfExportResult
        ' Makes sure the output folder exists; CreateDirectory does nothing if it is already
        ' there.
        Directory.CreateDirectory(SilaPdfResultExporter.PdfFolderPath)

        ' Only the first source row is kept, so extra rows never reach the report.
        Dim singleRow = BuildSingleReceiptTable(receiptRows, logContext)
        If singleRow Is Nothing OrElse singleRow.Rows.Count = 0 Then Return Nothing

        Dim firstRow = singleRow.Rows(0)
        Dim receiptId = ReadText(firstRow, "ReceiptId")
        Dim documentTypeId = ReadInteger(firstRow, "DocumentTypeId")
        ' An empty type name falls back to a fixed Arabic caption, and an empty document number
        ' falls back to the receipt id.
        Dim documentTypeName = FirstNonEmpty(ReadText(firstRow, "DocumentTypeName"), "إيصال")
        Dim documentNo = FirstNonEmpty(ReadText(firstRow, "DocumentNo"), receiptId)
        Dim title = documentTypeName & " رقم " & documentNo

        ' For DocumentTypeId 3 and ReceiptId "R/15" this yields receipt_detail_3_R_15.pdf, because
        ' the slash is an invalid file name character. A missing ReceiptId gives the token
        ' "unknown", and a missing type id gives "0".
        Dim fileName = "receipt_detail_" & SanitizeFileToken(documentTypeId.ToString(CultureInfo.InvariantCulture)) & "_" & SanitizeFileToken(receiptId) & ".pdf"
        Dim fullPath = Path.Combine(SilaPdfResultExporter.PdfFolderPath, fileName)

        ' The stored layout for the document type is preferred, and any failure there falls
        ' through to the built-in report class.
        Dim exportResult = TryExportFromStoredLayout(singleRow, logContext, firstRow, fullPath, fileName, title, numberFormats)
        If exportResult IsNot Nothing Then Return exportResult

        exportResult = TryExportFromReportClass(singleRow, logContext, firstRow, fullPath, fileName, title, numberFormats)
        If exportResult IsNot Nothing Then Return exportResult

        Return Nothing
    End Function

    Private Shared Function TryExportFromStoredLayout(receiptRows As DataTable, logContext As SilaAiLogContext, firstRow As DataRow, fullPath As String, fileName As String, title As String, numberFormats As VelratoNumberFormat.Snapshot) As SilaPdfExportResult
        Dim documentTypeId = ReadInteger(firstRow, "DocumentTypeId")
        Dim layout As SilaReceiptReportLayoutLoader.LoadedReceiptReportLayout = Nothing
        Try
            ' A loader exception, or a layout without a report, sends ExportCore on to the RptEsal
            ' fallback.
            layout = SilaReceiptReportLayoutLoader.LoadReceiptReportLayout(documentTypeId, logContext)
        Catch ex As Exception
            Return Nothing
        End Try
        If layout Is Nothing OrElse layout.Report Is Nothing Then Return Nothing

        Try
            ' The Using disposes the loaded report once the PDF has been written.
            Using report = layout.Report
                ExportDevExpressReceiptReport(report, receiptRows, logContext, firstRow, fullPath, "TblReports", layout.ReportName, numberFormats)
            End Using
            ' A result is built only after ExportToPdf has returned without throwing.
            Return New SilaPdfExportResult With {
                .DocumentPath = fullPath,
                .DocumentFileName = fileName,
                .DocumentCaption = title,
                .Title = title
            }
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Shared Function TryExportFromReportClass(receiptRows As DataTable, logContext As SilaAiLogContext, firstRow As DataRow, fullPath As String, fileName As String, title As String, numberFormats As VelratoNumberFormat.Snapshot) As SilaPdfExportResult
        Dim documentTypeId = ReadInteger(firstRow, "DocumentTypeId")

        Try
            ' Fallback path using the RptEsal report class, created fresh and disposed after
            ' export.
            Using report As New RptEsal()
                ExportDevExpressReceiptReport(report, receiptRows, logContext, firstRow, fullPath, "ReportClass", "RptEsal", numberFormats)
            End Using
            Return New SilaPdfExportResult With {
                .DocumentPath = fullPath,
                .DocumentFileName = fileName,
                .DocumentCaption = title,
                .Title = title
            }
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Shared Sub ExportDevExpressReceiptReport(report As XtraReport, receiptRows As DataTable, logContext As SilaAiLogContext, firstRow As DataRow, fullPath As String, layoutSource As String, reportName As String, numberFormats As VelratoNumberFormat.Snapshot)
        ' The report is bound straight to the one-row table. RequestParameters False stops a
        ' parameter prompt from appearing before generation.
        report.DataSource = receiptRows
        report.DataMember = ""
        report.RequestParameters = False

        ' Company and user rows may be Nothing. ReadText then yields empty strings, so the
        ' matching parameters are set blank instead of failing.
        Dim companyInfo = LoadCompanyInfo(logContext)
        Dim userInfo = LoadUserInfo(ReadInteger(firstRow, "SaveUser"), logContext)
        ApplyReportParameters(report, firstRow, companyInfo, userInfo, logContext, numberFormats)
        ApplyReportImages(report, companyInfo, userInfo, logContext)

        ' Hooks are bound before CreateDocument so the pages produced next use the captured number
        ' formats.
        VelratoNumberDisplayHooks.BindOutput(report, New VelratoNumberDisplayHooks.OutputContext(numberFormats, Nothing, Nothing))
        VelratoNumberDisplayHooks.PrepareBound(report)

        ' CreateDocument builds the pages first, because AutoFitToPagesWidth acts on the generated
        ' document. A failure of the fit step is ignored so the PDF is still written.
        report.CreateDocument()
        Try
            report.PrintingSystem.Document.AutoFitToPagesWidth = 1
        Catch
        End Try

        report.ExportToPdf(fullPath)
    End Sub

    Private Shared Sub ApplyReportParameters(report As XtraReport, receiptRow As DataRow, companyInfo As DataRow, userInfo As DataRow, logContext As SilaAiLogContext, numberFormats As VelratoNumberFormat.Snapshot)
        ' Collects the names of the parameters that were found and set.
        Dim applied As New List(Of String)()
        ' The company's Titel is preferred over ClientName for the header.
        Dim clientName = FirstNonEmpty(ReadText(companyInfo, "Titel"), ReadText(companyInfo, "ClientName"))
        ' The currency name comes from CurrName, then CurrencyName, then the system currency name
        ' from the captured scope or the global value.
        Dim currencyName = FirstNonEmpty(ReadText(receiptRow, "CurrName"), ReadText(receiptRow, "CurrencyName"), SafeSystemCurrencyName())
        Dim title = FirstNonEmpty(ReadText(receiptRow, "DocumentTypeName"), "إيصال")
        ' For example, type name "X" and currency "Y" give the title "X - Y"; with no currency
        ' name the suffix is left off.
        If currencyName <> "" Then title &= " - " & currencyName

        ' Decides which account is the main one, used both for TreeName and for the balance label.
        Dim accountSide = ResolveAccountSide(receiptRow)

        SetReportParameter(report, "FatoraTitel", clientName, applied)
        SetReportParameter(report, "FatoraSubTitel", ReadText(companyInfo, "SubTitel"), applied)
        SetReportParameter(report, "Adress", ReadText(companyInfo, "Adress"), applied)
        SetReportParameter(report, "FatoraTitel_2", ReadText(companyInfo, "Titel_2"), applied)
        SetReportParameter(report, "FatoraSubTitel_2", ReadText(companyInfo, "SubTitel_2"), applied)
        SetReportParameter(report, "Adress_2", ReadText(companyInfo, "Adress_2"), applied)
        SetReportParameter(report, "Note", ReadText(companyInfo, "Note"), applied)
        SetReportParameter(report, "ReportTitel", title, applied)

        SetReportParameter(report, "UserName", FirstNonEmpty(ReadText(userInfo, "UserName"), ReadText(receiptRow, "SaveUserName")), applied)
        SetReportParameter(report, "TreeName", accountSide.MainAccountName, applied)
        SetReportParameter(report, "TreeName2", accountSide.CounterAccountName, applied)
        ' The lambda passed to AmountWords forwards only the amount and currency name, because
        ' BuildArabicAmountWords adds its own fixed fraction word.
        SetReportParameter(report, "CharTotal", VelratoNumberDisplayHooks.AmountWords(numberFormats, ReadDecimal(receiptRow, "CurrEsalAlQema"), currencyName, "جزء",
            Function(v As Decimal, n As String, p As String) BuildArabicAmountWords(v, n)), applied)
        SetReportParameter(report, "FatoraNote", ReadText(receiptRow, "EsalNote"), applied)
        ' FatoraPCs is always cleared for receipts.
        SetReportParameter(report, "FatoraPCs", "", applied)
        ' The balance label is computed for the main account chosen by ResolveAccountSide.
        SetReportParameter(report, "LblTreeMelsavel", BuildAccountBalanceLabel(receiptRow, accountSide.MainAccountId, currencyName, logContext), applied)
        SetReportParameter(report, "Sig", "اسم المستلم والتوقيع", applied)
    End Sub

    Private Shared Sub ApplyReportImages(report As XtraReport, companyInfo As DataRow, userInfo As DataRow, logContext As SilaAiLogContext)
        ' Uses Logo.png when the company row has no ImagePath.
        Dim logoPath = ResolveResourcePath(FirstNonEmpty(ReadText(companyInfo, "ImagePath"), "Logo.png"))
        ApplyPicture(report, "Logo", logoPath)

        Dim signaturePath = ResolveResourcePath(ReadText(userInfo, "UserSingPath"))
        ' XrLabelUserSing is hidden only when a signature image was actually placed, so the label
        ' stays visible when no picture exists; errors in hiding it are ignored.
        If ApplyPicture(report, "UserSingImage", signaturePath) Then
            Try
                Dim userSingLabel = TryCast(report.FindControl("XrLabelUserSing", True), XRControl)
                If userSingLabel IsNot Nothing Then userSingLabel.Visible = False
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Form types 8 and 12 take the _da columns as the main account. Every other value, including 0
    ''' from a missing column, takes the _ma columns. For example, FormTypeNumber 8 makes TreeID_da
    ''' the balance account and TreeName_ma the counter name.
    ''' </summary>
    Private Shared Function ResolveAccountSide(row As DataRow) As ReceiptAccountSide
        Dim formTypeNumber = ReadInteger(row, "FormTypeNumber")
        If formTypeNumber = 8 OrElse formTypeNumber = 12 Then
            Return New ReceiptAccountSide With {
                .MainAccountId = ReadInteger(row, "TreeID_da"),
                .MainAccountName = ReadText(row, "TreeName_da"),
                .CounterAccountName = ReadText(row, "TreeName_ma")
            }
        End If

        Return New ReceiptAccountSide With {
            .MainAccountId = ReadInteger(row, "TreeID_ma"),
            .MainAccountName = ReadText(row, "TreeName_ma"),
            .CounterAccountName = ReadText(row, "TreeName_da")
        }
    End Function

    ''' <summary>
    ''' Clone copies only the schema, ImportRow copies the first row's values, and the copy is named
    ''' EsalDT whatever the source table was called.
    ''' </summary>
    Private Shared Function BuildSingleReceiptTable(sourceRows As DataTable, logContext As SilaAiLogContext) As DataTable
        Dim copy = sourceRows.Clone
        copy.TableName = "EsalDT"
        If sourceRows.Rows.Count > 0 Then
            copy.ImportRow(sourceRows.Rows(0))
            ' The time is reformatted in the copy, so the caller's table is left unchanged.
            ApplyReceiptTimeFormat(copy.Rows(0), "SaveTime", logContext)
        End If
        Return copy
    End Function

    ''' <summary>
    ''' Writes back only a non-empty value that differs from the original. For example, "14:07:00"
    ''' becomes "14:07". A failed assignment, for instance into a column that will not take the
    ''' string, is ignored and the old value stays.
    ''' </summary>
    Private Shared Sub ApplyReceiptTimeFormat(row As DataRow, fieldName As String, logContext As SilaAiLogContext)
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(fieldName) Then Return
        Dim rawValue = ReadText(row, fieldName)
        Dim formatted = FormatTimeValue(rawValue)
        If formatted <> "" AndAlso formatted <> rawValue Then
            Try
                row(fieldName) = formatted
            Catch
            End Try
        End If
    End Sub

    Private Shared Function BuildArabicAmountWords(amount As Decimal, currencyName As String) As String
        ' A zero amount gives empty words, and so does any exception from OBJ.NumericStrings.
        If amount = 0D Then Return ""
        Try
            Return Convert.ToString(OBJ.NumericStrings(amount, If(currencyName, "").Trim(), "جزء"), CultureInfo.InvariantCulture).Trim()
        Catch
            Return ""
        End Try
    End Function

    Private Shared Function BuildAccountBalanceLabel(row As DataRow, treeId As Integer, currencyName As String, logContext As SilaAiLogContext) As String
        ' A non-positive account id gives an empty label without querying.
        If treeId <= 0 Then Return ""

        Dim currencyId = ReadInteger(row, "CurrID")
        Try
            Dim sql As String
            Dim args As List(Of SqlParameter)
            ' When the receipt has a currency that differs from a known system currency, the
            ' balance sums Currma minus Currda for that CurrID only. Otherwise it sums ma minus da
            ' across all rows of the account. Both queries skip rows flagged DocumentWait or Del,
            ' treat NULLs as 0 and round to three decimals.
            If currencyId > 0 AndAlso SafeSystemCurrencyId() > 0 AndAlso currencyId <> SafeSystemCurrencyId() Then
                sql = "SELECT CAST(ISNULL(SUM(ISNULL(Currma, 0) - ISNULL(Currda, 0)), 0) AS DECIMAL(38,3)) AS Balance FROM dbo.TblQaid WHERE TreeID = @TreeID AND CurrID = @CurrID AND ISNULL(DocumentWait, 0) <> 1 AND ISNULL(Del, 0) <> 1"
                args = New List(Of SqlParameter) From {
                    New SqlParameter("@TreeID", SqlDbType.Int) With {.Value = treeId},
                    New SqlParameter("@CurrID", SqlDbType.Int) With {.Value = currencyId}
                }
            Else
                sql = "SELECT CAST(ISNULL(SUM(ISNULL(ma, 0) - ISNULL(da, 0)), 0) AS DECIMAL(38,3)) AS Balance FROM dbo.TblQaid WHERE TreeID = @TreeID AND ISNULL(DocumentWait, 0) <> 1 AND ISNULL(Del, 0) <> 1"
                args = New List(Of SqlParameter) From {
                    New SqlParameter("@TreeID", SqlDbType.Int) With {.Value = treeId}
                }
            End If

            ' Values go in as typed SqlParameters and are never concatenated into the SQL text.
            Dim resultTable = SilaSqlExecutor.ExecuteLookup(sql, args.ToArray, logContext)
            Dim balance As Decimal = 0D
            If resultTable IsNot Nothing AndAlso resultTable.Rows.Count > 0 Then balance = ReadDecimal(resultTable.Rows(0), "Balance")

            Dim resolvedCurrencyName = FirstNonEmpty(currencyName, SafeSystemCurrencyName())
            ' The sign picks the Arabic phrase, and zero goes with the non-negative one. A balance
            ' of -150.5 uses the second phrase and still prints "-150.500".
            If balance >= 0D Then
                Return "الرصيد عليكـم عند طباعة الإيصال : [ " & FormatAmount(balance) & " ] " & resolvedCurrencyName
            End If
            Return "الرصيد لـكـم عند طباعة الإيصال : [ " & FormatAmount(balance) & " ] " & resolvedCurrencyName
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Parameters the report does not define are skipped, whether the lookup returns Nothing or
    ''' throws. A Nothing value is stored as an empty string, and Visible False keeps the parameter
    ''' out of the parameter panel.
    ''' </summary>
    Private Shared Sub SetReportParameter(report As XtraReport, parameterName As String, value As Object, applied As List(Of String))
        If report Is Nothing OrElse String.IsNullOrWhiteSpace(parameterName) Then Return

        Try
            Dim parameter = report.Parameters(parameterName)
            If parameter Is Nothing Then Return
            parameter.Value = If(value, "")
            parameter.Visible = False
            If applied IsNot Nothing Then applied.Add(parameterName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns the single row from TblInfo, or Nothing when the table is empty or the query fails.
    ''' </summary>
    Private Shared Function LoadCompanyInfo(logContext As SilaAiLogContext) As DataRow
        Try
            Dim table = SilaSqlExecutor.ExecuteLookup("SELECT TOP 1 * FROM dbo.TblInfo", Nothing, logContext)
            If table IsNot Nothing AndAlso table.Rows.Count > 0 Then Return table.Rows(0)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Private Shared Function LoadUserInfo(userNo As Integer, logContext As SilaAiLogContext) As DataRow
        ' The user number comes from the receipt's SaveUser column, and a non-positive number
        ' skips the query.
        If userNo <= 0 Then Return Nothing

        Try
            Dim table = SilaSqlExecutor.ExecuteLookup(
                "SELECT TOP 1 UserName, UserSingPath FROM dbo.TblUser WHERE UserNo = @UserNo",
                New SqlParameter() {New SqlParameter("@UserNo", SqlDbType.Int) With {.Value = userNo}},
                logContext)
            If table IsNot Nothing AndAlso table.Rows.Count > 0 Then Return table.Rows(0)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True only when the file exists, the named control is an XRPictureBox and the image
    ''' loads. ZoomImage then scales it to fit the box while keeping its proportions.
    ''' </summary>
    Private Shared Function ApplyPicture(report As XtraReport, controlName As String, imagePath As String) As Boolean
        If report Is Nothing OrElse String.IsNullOrWhiteSpace(controlName) OrElse String.IsNullOrWhiteSpace(imagePath) Then Return False
        If Not File.Exists(imagePath) Then Return False

        Try
            Dim pictureBox = TryCast(report.FindControl(controlName, True), XRPictureBox)
            If pictureBox Is Nothing Then Return False
            ' The image is copied into memory so the file is not kept open.
            Using loadedImage = Image.FromFile(imagePath)
                pictureBox.Image = New Bitmap(loadedImage)
            End Using
            pictureBox.Sizing = ImageSizeMode.ZoomImage
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An existing rooted path is used as is. A relative name is tried under the application base
    ''' directory, its rsc subfolder, the current directory and its rsc subfolder, in that order. If
    ''' none exists the trimmed input comes back unchanged, and ApplyPicture then rejects it through
    ''' File.Exists.
    ''' </summary>
    Private Shared Function ResolveResourcePath(value As String) As String
        Dim fileName = If(value, "").Trim()
        If fileName = "" Then Return ""

        Try
            If Path.IsPathRooted(fileName) AndAlso File.Exists(fileName) Then Return fileName
        Catch
        End Try

        Dim baseDirectory = AppDomain.CurrentDomain.BaseDirectory
        For Each candidate In {
            Path.Combine(baseDirectory, fileName),
            Path.Combine(baseDirectory, "rsc", fileName),
            Path.Combine(Environment.CurrentDirectory, fileName),
            Path.Combine(Environment.CurrentDirectory, "rsc", fileName)
        }
            Try
                If File.Exists(candidate) Then Return candidate
            Catch
            End Try
        Next

        Return fileName
    End Function

    ''' <summary>
    ''' Tries a TimeSpan, then a DateTime, each with the invariant culture first and then the
    ''' current culture, and finally a regex. For example, "14:07:00" gives "14:07", a full
    ''' date-time keeps only its 24-hour clock, and a regex match of "9.45" gives "09:45".
    ''' </summary>
    Private Shared Function FormatTimeValue(value As String) As String
        Dim rawValue = If(value, "").Trim()
        If rawValue = "" Then Return ""

        Dim parsedTimeSpan As TimeSpan
        If TimeSpan.TryParse(rawValue, CultureInfo.InvariantCulture, parsedTimeSpan) OrElse TimeSpan.TryParse(rawValue, CultureInfo.CurrentCulture, parsedTimeSpan) Then
            Return parsedTimeSpan.ToString("hh\:mm", CultureInfo.InvariantCulture)
        End If

        Dim parsedDateTime As DateTime
        If DateTime.TryParse(rawValue, CultureInfo.InvariantCulture, DateTimeStyles.None, parsedDateTime) OrElse DateTime.TryParse(rawValue, CultureInfo.CurrentCulture, DateTimeStyles.None, parsedDateTime) Then
            Return parsedDateTime.ToString("HH:mm", CultureInfo.InvariantCulture)
        End If

        Dim hourMinute = Regex.Match(rawValue, "(\d{1,2})[:\.](\d{2})")
        If hourMinute.Success Then
            Return hourMinute.Groups(1).Value.PadLeft(2, "0"c) & ":" & hourMinute.Groups(2).Value
        End If

        ' Text that nothing recognises is returned unchanged, so ApplyReceiptTimeFormat leaves the
        ' row as it was.
        Return rawValue
    End Function

    ''' <summary>
    ''' Outside a scope, SysCurrID is converted and a failed conversion gives 0. Zero makes
    ''' BuildAccountBalanceLabel use the all-currency query.
    ''' </summary>
    Private Shared Function SafeSystemCurrencyId() As Integer
        If VelratoCapturedReportReadScope.Current IsNot Nothing Then
            Return VelratoCapturedReportReadScope.Current.SystemCurrencyID
        End If
        Try
            Return Convert.ToInt32(SysCurrID, CultureInfo.InvariantCulture)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Outside a scope, SysCurrName is converted and trimmed, and a failure gives an empty string.
    ''' </summary>
    Private Shared Function SafeSystemCurrencyName() As String
        If VelratoCapturedReportReadScope.Current IsNot Nothing Then
            Return VelratoCapturedReportReadScope.Current.SystemCurrencyName
        End If
        Try
            Return Convert.ToString(SysCurrName, CultureInfo.InvariantCulture).Trim()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Skips Nothing and whitespace-only entries and returns the first real one trimmed. For
    ''' example, ("  ", " A ") gives "A", and all blanks give an empty string.
    ''' </summary>
    Private Shared Function FirstNonEmpty(ParamArray values() As String) As String
        If values Is Nothing Then Return ""
        For Each value In values
            If Not String.IsNullOrWhiteSpace(value) Then Return value.Trim()
        Next
        Return ""
    End Function

    ''' <summary>
    ''' A Nothing row, a missing column and DBNull all give an empty string, so callers never need
    ''' to check for them.
    ''' </summary>
    Private Shared Function ReadText(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then Return ""
        Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture).Trim()
    End Function

    ''' <summary>
    ''' Unparsable or empty text gives 0. NumberStyles.Any accepts "1,234" as 1234 and "5.0" as 5,
    ''' but "5.5" fails and gives 0.
    ''' </summary>
    Private Shared Function ReadInteger(row As DataRow, columnName As String) As Integer
        Dim value As Integer
        Integer.TryParse(ReadText(row, columnName), NumberStyles.Any, CultureInfo.InvariantCulture, value)
        Return value
    End Function

    ''' <summary>
    ''' The invariant culture is tried first, then the current culture, and 0 comes back when both
    ''' fail.
    ''' </summary>
    Private Shared Function ReadDecimal(row As DataRow, columnName As String) As Decimal
        Dim value As Decimal
        If Decimal.TryParse(ReadText(row, columnName), NumberStyles.Any, CultureInfo.InvariantCulture, value) Then Return value
        Decimal.TryParse(ReadText(row, columnName), NumberStyles.Any, CultureInfo.CurrentCulture, value)
        Return value
    End Function

    Private Shared Function FormatAmount(value As Decimal) As String
        ' Invariant N3 formatting turns 1234.5 into "1,234.500".
        Return value.ToString("N3", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Empty input becomes "unknown", and every character invalid in a file name becomes an
    ''' underscore.
    ''' </summary>
    Private Shared Function SanitizeFileToken(value As String) As String
        Dim safeValue = If(value, "").Trim()
        If safeValue = "" Then Return "unknown"
        For Each ch In Path.GetInvalidFileNameChars()
            safeValue = safeValue.Replace(ch, "_"c)
        Next
        Return safeValue
    End Function

    ''' <summary>
    ''' MainAccountId feeds the balance lookup, while the two names fill the TreeName and TreeName2
    ''' parameters.
    ''' </summary>
    Private Class ReceiptAccountSide
        Public Property MainAccountId As Integer
        Public Property MainAccountName As String
        Public Property CounterAccountName As String
    End Class
End Class
