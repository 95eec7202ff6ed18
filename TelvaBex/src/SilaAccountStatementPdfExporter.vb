' Builds a PDF account statement from a DataTable of rows by filling the RptTreeHaraka report and
' exporting it into the shared PDF folder. It returns the file path, name, caption and title, or
' Nothing when the input is empty or any step fails. Export captures a read scope and number
' formats on the calling thread, then runs ExportCore on a separate STA thread and waits for it to
' finish. ExportCore reshapes the rows into a fixed nine-column table and fills report parameters
' from company and user lookups and from totals over that table. It then loads the logo and
' signature images and binds the number display hooks before rendering. Both calls to
' ComputeTotals read the same reshaped table, so the parameter text and the hook value agree.
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.IO
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI

Public NotInheritable Class SilaAccountStatementPdfExporter

    ''' <summary>
    ''' The private constructor keeps the class uninstantiable; every member is Shared and is
    ''' reached through Export.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns Nothing in three cases: no rows, a failure while capturing the scope, and any
    ''' exception inside ExportCore. Callers therefore only need to check for Nothing, and they get
    ''' no exception details.
    ''' </summary>
    Public Shared Function Export(statementRows As DataTable, plan As SilaQueryPlan, Optional logContext As SilaAiLogContext = Nothing) As SilaPdfExportResult
        If statementRows Is Nothing OrElse statementRows.Rows.Count = 0 Then
            Return Nothing
        End If

        ' The scope and formats are captured here on the caller's thread, before the worker thread
        ' starts. The worker then only enters the scope that was already captured.
        Dim scope As VelratoCapturedReportReadScope
        Dim formats As VelratoNumberFormat.Snapshot
        Try
            ' If building the connection string or capturing the source throws, the export is
            ' abandoned before any file or thread is created.
            scope = VelratoCapturedReportReadScope.CaptureSource(SilaSqlExecutor.GetConnectionString())
            formats = scope.Formats
        Catch
            Return Nothing
        End Try

        ' Both locals are written by the lambda on the worker thread. They are read only after
        ' Join returns, so the caller sees their final values.
        Dim exported = DirectCast(Nothing, SilaPdfExportResult)
        Dim failure = DirectCast(Nothing, Exception)
        Dim thread As New Threading.Thread(
            Sub()
                Try
                    Using scope.Enter()
                        exported = ExportCore(statementRows, plan, logContext, formats)
                    End Using
                Catch ex As Exception
                    ' The exception is kept rather than rethrown, because an exception left
                    ' unhandled on the worker thread would not reach this caller.
                    failure = ex
                End Try
            End Sub)
        ' The worker runs in a single-threaded apartment as a background thread. Join blocks the
        ' caller until it ends, so Export stays synchronous even though the report work happens on
        ' another thread.
        thread.IsBackground = True
        thread.SetApartmentState(Threading.ApartmentState.STA)
        thread.Start()
        thread.Join()

        ' A failure wins over any partial result. Exported may still be Nothing here if ExportCore
        ' never returned.
        If failure IsNot Nothing Then Return Nothing
        Return exported
    End Function

    Private Shared Function ExportCore(statementRows As DataTable, plan As SilaQueryPlan, logContext As SilaAiLogContext,
                                       numberFormats As VelratoNumberFormat.Snapshot) As SilaPdfExportResult
        ' CreateDirectory does nothing when the folder already exists, so this is safe to run on
        ' every export.
        Directory.CreateDirectory(SilaPdfResultExporter.PdfFolderPath)

        ' A blank or whitespace title from the formatter falls back to a fixed Arabic default. The
        ' same title is used as the report parameter, the display name and the result title.
        Dim title As String = SilaResultFormatter.BuildPdfReportTitle(plan, logContext)
        If String.IsNullOrWhiteSpace(title) Then
            title = "كشف الحساب"
        End If

        ' The millisecond timestamp, formatted with the invariant culture, gives each export its
        ' own file name. Two exports in the same millisecond would share one name.
        Dim fileName As String = "account_statement_devexpress_" & DateTime.Now.ToString("yyyyMMdd_HHmmssfff", Globalization.CultureInfo.InvariantCulture) & ".pdf"
        Dim filePath As String = Path.Combine(SilaPdfResultExporter.PdfFolderPath, fileName)

        Dim report As New RptTreeHaraka()
        ' The Finally disposes the report whether rendering succeeds or throws, and any exception
        ' still propagates to Export.
        Try
        Dim exportRows As DataTable = BuildReportDataTable(statementRows, plan, logContext)
        ApplyReportParameters(report, exportRows, plan, title, logContext)
        ApplyReportImages(report, logContext)

        report.DataSource = exportRows
        report.DataMember = ""
        report.DisplayName = title
        Try
            ' Fitting the output to one page width is best-effort, and a failure here does not
            ' stop the export.
            report.PrintingSystem.Document.AutoFitToPagesWidth = 1
        Catch
        End Try

        Dim totals = ComputeTotals(exportRows, plan, logContext)
        ' The hooks receive the final balance as a Decimal under "TreeMelsavel", while the report
        ' parameter of the same name holds the N3 text set earlier. Both come from totals over
        ' the same rows, so they agree.
        Dim outputContext As New VelratoNumberDisplayHooks.OutputContext(
            numberFormats,
            New Dictionary(Of String, Decimal)(StringComparer.Ordinal) From {{"TreeMelsavel", totals.FinalBalance}},
            Nothing)
        ' The order matters: hooks are bound, then bound controls are prepared, and only then is
        ' the document created and exported. CreateDocument has to produce the pages before
        ' ExportToPdf can write them.
        VelratoNumberDisplayHooks.BindOutput(report, outputContext)

        VelratoNumberDisplayHooks.PrepareBound(report)
        report.CreateDocument()
        report.ExportToPdf(filePath)

        Return New SilaPdfExportResult() With {
            .DocumentPath = filePath,
            .DocumentFileName = fileName,
            .DocumentCaption = SilaResultFormatter.BuildTelegramReportCaption(plan, title),
            .Title = title
        }
        Finally
            report.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Assumes the table has ma, da and Melsavel columns, which BuildReportDataTable always
    ''' creates. Those columns are typed Object, so each cell keeps whatever type the source
    ''' supplied.
    ''' </summary>
    Private Shared Sub AppendNativeStatementDisplayAliases(table As DataTable)
        Dim statementValueColumns() As String = {"ma", "da", "Melsavel"}
        For Each row As DataRow In table.Rows
            For Each candidate As String In statementValueColumns
                ' Null cells are skipped in this check, so a column that is entirely DBNull still
                ' passes and gets an all-DBNull alias.
                If row.IsNull(candidate) Then
                    Continue For
                End If

                ' The first pass checks that every non-null ma, da and Melsavel value has a
                ' numeric type. One non-numeric value, such as a string or a date, logs a
                ' warning and returns before any alias column is added. The aliases therefore
                ' exist for all three columns or for none.
                Select Case Type.GetTypeCode(row(candidate).GetType())
                    ' Any of these numeric type codes is accepted and the loop moves on. A
                    ' Boolean, String, DateTime or other type falls to Case Else.
                    Case TypeCode.Byte,
                         TypeCode.SByte,
                         TypeCode.Int16,
                         TypeCode.UInt16,
                         TypeCode.Int32,
                         TypeCode.UInt32,
                         TypeCode.Int64,
                         TypeCode.UInt64,
                         TypeCode.Decimal,
                         TypeCode.Double,
                         TypeCode.Single
                    Case Else
                        Trace.TraceWarning("StatementRawTypeUnsupported:" & candidate)
                        Return
                End Select
            Next
        Next

        ' The second pass adds __Number_ma, __Number_da and __Number_Melsavel as Decimal copies;
        ' null cells stay DBNull. A Double beyond Decimal's range makes Convert.ToDecimal
        ' throw, which ends the export with Nothing.
        For Each candidate As String In statementValueColumns
            Dim aliasName As String = "__Number_" & candidate
            table.Columns.Add(aliasName, GetType(Decimal))
            For Each row As DataRow In table.Rows
                If Not row.IsNull(candidate) Then
                    row(aliasName) = Convert.ToDecimal(row(candidate), Globalization.CultureInfo.InvariantCulture)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Maps each source row onto nine fixed Object columns. For each target it first tries the
    ''' listed column names in order and falls back to a fixed ordinal position. Example: a source
    ''' with a DebitValue column but no ma column feeds ma from DebitValue, while a source with
    ''' neither takes ma from source column 5.
    ''' </summary>
    Private Shared Function BuildReportDataTable(sourceRows As DataTable, plan As SilaQueryPlan, logContext As SilaAiLogContext) As DataTable
        Dim reportTable As New DataTable("ReportDT")
        reportTable.Columns.Add("DocumentDate", GetType(Object))
        reportTable.Columns.Add("DocumentNo", GetType(Object))
        reportTable.Columns.Add("QaidID", GetType(Object))
        reportTable.Columns.Add("DocumentTypeName", GetType(Object))
        reportTable.Columns.Add("TreeName", GetType(Object))
        reportTable.Columns.Add("ma", GetType(Object))
        reportTable.Columns.Add("da", GetType(Object))
        reportTable.Columns.Add("Melsavel", GetType(Object))
        reportTable.Columns.Add("Note", GetType(Object))

        ' A Nothing source still produces the empty nine-column table, so downstream code always
        ' finds the expected columns.
        If sourceRows Is Nothing Then
            Return reportTable
        End If

        Dim mappingDescription As New List(Of Dictionary(Of String, Object))

        For Each sourceRow As DataRow In sourceRows.Rows
            ' Null entries in the row collection are skipped, so the output can have fewer rows
            ' than the input.
            If sourceRow Is Nothing Then
                Continue For
            End If

            Dim targetRow As DataRow = reportTable.NewRow()
            targetRow("DocumentDate") = ReadByCandidatesOrOrdinal(sourceRow, 0, "DocumentDate", "DocumentDateValue")
            targetRow("DocumentNo") = ReadByCandidatesOrOrdinal(sourceRow, 1, "DocumentNo", "DocumentNoValue")
            targetRow("QaidID") = ReadByCandidatesOrOrdinal(sourceRow, 2, "QaidID", "SortQaidDisplay", "SortQaidNumeric")
            targetRow("DocumentTypeName") = ReadByCandidatesOrOrdinal(sourceRow, 3, "DocumentTypeName", "DocumentTypeValue")
            targetRow("TreeName") = ReadByCandidatesOrOrdinal(sourceRow, 4, "TreeName", "AccountName")
            targetRow("ma") = ReadByCandidatesOrOrdinal(sourceRow, 5, "ma", "DebitValue")
            targetRow("da") = ReadByCandidatesOrOrdinal(sourceRow, 6, "da", "CreditValue")
            targetRow("Melsavel") = ReadByCandidatesOrOrdinal(sourceRow, 7, "Melsavel", "RunningBalance")
            targetRow("Note") = ReadByCandidatesOrOrdinal(sourceRow, 8, "Note", "StatementDescriptionValue")
            reportTable.Rows.Add(targetRow)
        Next

        ' For each target column this records which source column was picked, using the same
        ' candidate and ordinal rules as the row copy above, as a target-and-source pair.
        mappingDescription.Add(New Dictionary(Of String, Object) From {
            {"target", "DocumentDate"},
            {"source", ResolveSourceDescription(sourceRows, 0, "DocumentDate", "DocumentDateValue")}
        })
        mappingDescription.Add(New Dictionary(Of String, Object) From {
            {"target", "DocumentNo"},
            {"source", ResolveSourceDescription(sourceRows, 1, "DocumentNo", "DocumentNoValue")}
        })
        mappingDescription.Add(New Dictionary(Of String, Object) From {
            {"target", "QaidID"},
            {"source", ResolveSourceDescription(sourceRows, 2, "QaidID", "SortQaidDisplay", "SortQaidNumeric")}
        })
        mappingDescription.Add(New Dictionary(Of String, Object) From {
            {"target", "DocumentTypeName"},
            {"source", ResolveSourceDescription(sourceRows, 3, "DocumentTypeName", "DocumentTypeValue")}
        })
        mappingDescription.Add(New Dictionary(Of String, Object) From {
            {"target", "TreeName"},
            {"source", ResolveSourceDescription(sourceRows, 4, "TreeName", "AccountName")}
        })
        mappingDescription.Add(New Dictionary(Of String, Object) From {
            {"target", "ma"},
            {"source", ResolveSourceDescription(sourceRows, 5, "ma", "DebitValue")}
        })
        mappingDescription.Add(New Dictionary(Of String, Object) From {
            {"target", "da"},
            {"source", ResolveSourceDescription(sourceRows, 6, "da", "CreditValue")}
        })
        mappingDescription.Add(New Dictionary(Of String, Object) From {
            {"target", "Melsavel"},
            {"source", ResolveSourceDescription(sourceRows, 7, "Melsavel", "RunningBalance")}
        })
        mappingDescription.Add(New Dictionary(Of String, Object) From {
            {"target", "Note"},
            {"source", ResolveSourceDescription(sourceRows, 8, "Note", "StatementDescriptionValue")}
        })

        ' The alias columns are added only after all rows are copied, because the type check has
        ' to see every value first.
        AppendNativeStatementDisplayAliases(reportTable)

        Return reportTable
    End Function

    ''' <summary>
    ''' Company and user rows can be Nothing when a lookup fails; ReadText then returns an empty
    ''' string, so those parameters are set to empty text. The account name comes from the plan
    ''' first and otherwise from the first non-empty TreeName in the rows.
    ''' </summary>
    Private Shared Sub ApplyReportParameters(report As XtraReport, exportRows As DataTable, plan As SilaQueryPlan, title As String, logContext As SilaAiLogContext)
        Dim appliedParameters As New List(Of String)()
        Dim companyInfo As DataRow = LoadCompanyInfo(logContext)
        Dim userInfo As DataRow = LoadUserInfo(SafeCurrentUserNo(), logContext)
        Dim totals = ComputeTotals(exportRows, plan, logContext)
        Dim accountName As String = FirstNonEmpty(GetPlanAccountName(plan), FirstNonEmptyFromColumn(exportRows, "TreeName"))
        Dim headerText As String = BuildHeaderText(accountName, plan)
        Dim sysCurrName As String = SafeSystemCurrencyName()

        ' The footer shows PeriodNet and FinalBalance in N3 invariant format. Example: with
        ' PeriodNet 20 and FinalBalance 1234.5, the two lines read [ 20.000 ] and [ 1,234.500 ],
        ' each followed by the currency name.
        Dim footerText As String = "الرصيد خلال الفترة : [ " & FormatAmount(totals.PeriodNet) & " ] " & sysCurrName &
                                   Environment.NewLine &
                                   "الرصيد النهائي : [ " & FormatAmount(totals.FinalBalance) & " ] " & sysCurrName

        ' The main company title falls back to ClientName when Titel is blank. Any parameter name
        ' the report does not define is silently skipped by SetReportParameter.
        SetReportParameter(report, "FatoraTitel", FirstNonEmpty(ReadText(companyInfo, "Titel"), ReadText(companyInfo, "ClientName")), appliedParameters)
        SetReportParameter(report, "FatoraSubTitel", ReadText(companyInfo, "SubTitel"), appliedParameters)
        SetReportParameter(report, "Adress", ReadText(companyInfo, "Adress"), appliedParameters)
        SetReportParameter(report, "FatoraTitel_2", ReadText(companyInfo, "Titel_2"), appliedParameters)
        SetReportParameter(report, "FatoraSubTitel_2", ReadText(companyInfo, "SubTitel_2"), appliedParameters)
        SetReportParameter(report, "Adress_2", ReadText(companyInfo, "Adress_2"), appliedParameters)
        SetReportParameter(report, "Note", ReadText(companyInfo, "Note"), appliedParameters)
        SetReportParameter(report, "ReportTitel", title, appliedParameters)
        SetReportParameter(report, "Header", headerText, appliedParameters)
        SetReportParameter(report, "Footer", footerText, appliedParameters)
        ' TreeMelsavel and LblTreeMelsavel get the same N3 text of the final balance.
        SetReportParameter(report, "TreeMelsavel", FormatAmount(totals.FinalBalance), appliedParameters)
        SetReportParameter(report, "LblTreeMelsavel", FormatAmount(totals.FinalBalance), appliedParameters)
        SetReportParameter(report, "TreeName", accountName, appliedParameters)
        SetReportParameter(report, "FromDate", GetPlanFromDate(plan), appliedParameters)
        SetReportParameter(report, "ToDate", GetPlanToDate(plan), appliedParameters)
        SetReportParameter(report, "UserName", FirstNonEmpty(ReadText(userInfo, "UserName"), SafeCurrentUserCaption()), appliedParameters)
    End Sub

    ''' <summary>
    ''' This runs its own company and user lookups, separate from ApplyReportParameters. Image
    ''' failures never stop the export; a missing file or control just leaves that picture
    ''' untouched.
    ''' </summary>
    Private Shared Sub ApplyReportImages(report As XtraReport, logContext As SilaAiLogContext)
        Dim companyInfo As DataRow = LoadCompanyInfo(logContext)
        Dim userInfo As DataRow = LoadUserInfo(SafeCurrentUserNo(), logContext)

        ' When the company row has no ImagePath, the code looks for a file named Logo.png in the
        ' search locations of ResolveResourcePath.
        Dim logoPath As String = ResolveResourcePath(FirstNonEmpty(ReadText(companyInfo, "ImagePath"), "Logo.png"))
        If ApplyPicture(report, "Logo", logoPath) Then
            Try
                ' LogoSetting 1 aligns the logo right and 2 aligns it left. Any other value aligns
                ' it center, including the 0 that ReadInteger returns for a missing or unparsable
                ' value.
                Dim logoSetting As Integer = ReadInteger(companyInfo, "LogoSetting")
                Dim logoPictureBox = TryCast(report.FindControl("Logo", True), XRPictureBox)
                If logoPictureBox IsNot Nothing Then
                    If logoSetting = 1 Then
                        logoPictureBox.ImageAlignment = ImageAlignment.MiddleRight
                    ElseIf logoSetting = 2 Then
                        logoPictureBox.ImageAlignment = ImageAlignment.MiddleLeft
                    Else
                        logoPictureBox.ImageAlignment = ImageAlignment.MiddleCenter
                    End If
                End If
            Catch
            End Try
        End If
        Dim signaturePath As String = ResolveResourcePath(ReadText(userInfo, "UserSingPath"))
        ' The signature text label is hidden only when the signature image actually loaded, so the
        ' label stays visible when no image is available.
        If ApplyPicture(report, "UserSingImage", signaturePath) Then
            Try
                Dim signatureLabel = report.FindControl("XrLabelUserSing", True)
                If signatureLabel IsNot Nothing Then
                    signatureLabel.Visible = False
                End If
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rows must arrive in statement order with Melsavel already running. Missing or empty rows
    ''' give all-zero totals.
    ''' </summary>
    Private Shared Function ComputeTotals(exportRows As DataTable, plan As SilaQueryPlan, logContext As SilaAiLogContext) As AccountStatementTotals
        Dim totals As New AccountStatementTotals()
        If exportRows Is Nothing OrElse exportRows.Rows.Count = 0 Then
            Return totals
        End If

        Dim startIndex As Integer = 0
        ' The first row is split off only when the plan has both dates and row 0 is recognised
        ' as a carried-forward balance. Its Melsavel becomes OpeningBalance, and its ma and da
        ' stay out of the period sums. Without a full date range, that row's amounts are
        ' counted like any other row's.
        If HasExplicitStatementPeriod(plan) AndAlso IsOpeningBalanceRow(exportRows.Rows(0)) Then
            ' ReadDecimal gives 0 for a blank or unparsable Melsavel, so a recognised opening row
            ' without a balance opens at 0.
            totals.OpeningBalance = ReadDecimal(exportRows.Rows(0), "Melsavel")
            startIndex = 1
        End If

        ' When startIndex is 1 and there is only one row, the loop body never runs and both period
        ' sums stay 0.
        For index As Integer = startIndex To exportRows.Rows.Count - 1
            totals.PeriodDebit += ReadDecimal(exportRows.Rows(index), "ma")
            totals.PeriodCredit += ReadDecimal(exportRows.Rows(index), "da")
        Next

        ' The final balance is the last row's running balance, not a sum. Example: opening
        ' Melsavel 100, then ma 50 (Melsavel 150), then da 30 (Melsavel 120) gives OpeningBalance 100,
        ' PeriodDebit 50, PeriodCredit 30, PeriodNet 20 and FinalBalance 120.
        totals.FinalBalance = ReadDecimal(exportRows.Rows(exportRows.Rows.Count - 1), "Melsavel")
        ' PeriodNet is computed after the loop, from the finished debit and credit sums.
        totals.PeriodNet = totals.PeriodDebit - totals.PeriodCredit
        Return totals
    End Function

    ''' <summary>
    ''' The first candidate column that exists wins, even if its value is DBNull, and later
    ''' candidates are not tried. The ordinal is used only when none of the names exists. An ordinal
    ''' outside the column range gives DBNull.
    ''' </summary>
    Private Shared Function ReadByCandidatesOrOrdinal(row As DataRow, ordinal As Integer, ParamArray candidates() As String) As Object
        If row Is Nothing OrElse row.Table Is Nothing Then
            Return DBNull.Value
        End If

        If candidates IsNot Nothing Then
            For Each candidate As String In candidates
                If String.IsNullOrWhiteSpace(candidate) Then
                    Continue For
                End If
                If row.Table.Columns.Contains(candidate) Then
                    ' A CLR Nothing is turned into DBNull so the value can be stored in a DataRow
                    ' cell.
                    Return NullToDbNull(row(candidate))
                End If
            Next
        End If

        If ordinal >= 0 AndAlso ordinal < row.Table.Columns.Count Then
            Return NullToDbNull(row(ordinal))
        End If

        Return DBNull.Value
    End Function

    ''' <summary>
    ''' Mirrors the column choice of ReadByCandidatesOrOrdinal and returns either the matched name
    ''' or text such as ordinal:5:SomeColumn. It returns an empty string when neither applies.
    ''' </summary>
    Private Shared Function ResolveSourceDescription(table As DataTable, ordinal As Integer, ParamArray candidates() As String) As String
        If table Is Nothing Then
            Return ""
        End If

        If candidates IsNot Nothing Then
            For Each candidate As String In candidates
                If String.IsNullOrWhiteSpace(candidate) Then
                    Continue For
                End If
                If table.Columns.Contains(candidate) Then
                    Return candidate
                End If
            Next
        End If

        If ordinal >= 0 AndAlso ordinal < table.Columns.Count Then
            Return "ordinal:" & ordinal.ToString(Globalization.CultureInfo.InvariantCulture) & ":" & table.Columns(ordinal).ColumnName
        End If

        Return ""
    End Function

    Private Shared Function NullToDbNull(value As Object) As Object
        If value Is Nothing Then
            Return DBNull.Value
        End If
        Return value
    End Function

    ''' <summary>
    ''' Any failure while looking up or setting a parameter is swallowed, so one bad parameter does
    ''' not stop the others. Applied collects only the names that were actually set.
    ''' </summary>
    Private Shared Sub SetReportParameter(report As XtraReport, parameterName As String, value As Object, applied As List(Of String))
        If report Is Nothing OrElse String.IsNullOrWhiteSpace(parameterName) Then
            Return
        End If

        Try
            Dim parameter = report.Parameters(parameterName)
            If parameter Is Nothing Then
                Return
            End If
            ' A Nothing value becomes an empty string. The parameter is hidden so it does not
            ' appear in the report's parameter panel.
            parameter.Value = If(value, "")
            parameter.Visible = False
            If applied IsNot Nothing Then
                applied.Add(parameterName)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The account name and the date range are each appended only when present. The date part needs
    ''' both ends, matching HasExplicitStatementPeriod.
    ''' </summary>
    Private Shared Function BuildHeaderText(accountName As String, plan As SilaQueryPlan) As String
        Dim header As String = "تقرير حركة حساب"
        If Not String.IsNullOrWhiteSpace(accountName) Then
            header &= " - " & accountName.Trim()
        End If

        Dim fromDate As String = GetPlanFromDate(plan)
        Dim toDate As String = GetPlanToDate(plan)
        If fromDate <> "" AndAlso toDate <> "" Then
            header &= " | من تاريخ: " & fromDate & " - إلى تاريخ: " & toDate
        End If
        Return header
    End Function

    ''' <summary>
    ''' Both ends of the range must be non-blank; a single date does not count as an explicit
    ''' period.
    ''' </summary>
    Private Shared Function HasExplicitStatementPeriod(plan As SilaQueryPlan) As Boolean
        Return plan IsNot Nothing AndAlso
               plan.DateRange IsNot Nothing AndAlso
               Not String.IsNullOrWhiteSpace(plan.DateRange.From) AndAlso
               Not String.IsNullOrWhiteSpace(plan.DateRange.To)
    End Function

    ''' <summary>
    ''' Spaces are removed after Arabic normalization, so the fixed marker phrase matches whatever
    ''' spacing it was written with. A match in either DocumentTypeName or Note is enough.
    ''' </summary>
    Private Shared Function IsOpeningBalanceRow(row As DataRow) As Boolean
        If row Is Nothing Then
            Return False
        End If

        Dim typeText As String = VelratoCanonicalTerms.NormalizeArabic(ReadText(row, "DocumentTypeName")).Replace(" ", "")
        Dim noteText As String = VelratoCanonicalTerms.NormalizeArabic(ReadText(row, "Note")).Replace(" ", "")
        Return typeText.Contains("رصيدسابق") OrElse noteText.Contains("رصيدسابق")
    End Function

    ''' <summary>
    ''' Uses the account's Name, then its Text, then its Code, and returns the first one that is
    ''' non-blank, trimmed.
    ''' </summary>
    Private Shared Function GetPlanAccountName(plan As SilaQueryPlan) As String
        If plan Is Nothing OrElse plan.Entities Is Nothing OrElse plan.Entities.Account Is Nothing Then
            Return ""
        End If

        Return FirstNonEmpty(plan.Entities.Account.Name, plan.Entities.Account.Text, plan.Entities.Account.Code)
    End Function

    Private Shared Function GetPlanFromDate(plan As SilaQueryPlan) As String
        If plan Is Nothing OrElse plan.DateRange Is Nothing Then
            Return ""
        End If

        Return (If(plan.DateRange.From, "")).Trim()
    End Function

    Private Shared Function GetPlanToDate(plan As SilaQueryPlan) As String
        If plan Is Nothing OrElse plan.DateRange Is Nothing Then
            Return ""
        End If

        Return (If(plan.DateRange.To, "")).Trim()
    End Function

    ''' <summary>
    ''' Returns the first trimmed non-empty value in row order, or an empty string when the column
    ''' is missing or every value is blank.
    ''' </summary>
    Private Shared Function FirstNonEmptyFromColumn(table As DataTable, columnName As String) As String
        If table Is Nothing OrElse Not table.Columns.Contains(columnName) Then
            Return ""
        End If

        For Each row As DataRow In table.Rows
            Dim value As String = ReadText(row, columnName)
            If value <> "" Then
                Return value
            End If
        Next

        Return ""
    End Function

    Private Shared Function LoadCompanyInfo(logContext As SilaAiLogContext) As DataRow
        Try
            ' Only the first row of the info table is used. Errors and an empty table both give
            ' Nothing, which the ReadText callers treat as blank values.
            Dim infoTable As DataTable = SilaSqlExecutor.ExecuteLookup("SELECT TOP 1 * FROM dbo.TblInfo", Nothing, logContext)
            If infoTable IsNot Nothing AndAlso infoTable.Rows.Count > 0 Then
                Return infoTable.Rows(0)
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Private Shared Function LoadUserInfo(userNo As Integer, logContext As SilaAiLogContext) As DataRow
        ' A user number of 0 or below, including the 0 returned when SafeCurrentUserNo fails,
        ' skips the query.
        If userNo <= 0 Then
            Return Nothing
        End If

        Try
            ' The user number is passed as a typed Int parameter rather than joined into the SQL
            ' text.
            Dim paramUserNo As New SqlParameter("@UserNo", SqlDbType.Int) With {
                .Value = userNo
            }
            Dim userTable As DataTable = SilaSqlExecutor.ExecuteLookup("SELECT TOP 1 UserName, UserSingPath FROM dbo.TblUser WHERE UserNo = @UserNo",
                                                                      New SqlParameter() {paramUserNo},
                                                                      logContext)
            If userTable IsNot Nothing AndAlso userTable.Rows.Count > 0 Then
                Return userTable.Rows(0)
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True only when the file exists, the named control is an XRPictureBox and the image
    ''' loaded. Callers use this to decide on follow-up layout changes.
    ''' </summary>
    Private Shared Function ApplyPicture(report As XtraReport, controlName As String, imagePath As String) As Boolean
        If report Is Nothing OrElse String.IsNullOrWhiteSpace(controlName) OrElse String.IsNullOrWhiteSpace(imagePath) Then
            Return False
        End If
        If Not File.Exists(imagePath) Then
            Return False
        End If

        Try
            Dim pictureBox = TryCast(report.FindControl(controlName, True), XRPictureBox)
            If pictureBox Is Nothing Then
                Return False
            End If

            ' The image is copied into memory so the file is not kept open.
            Using loadedImage = Image.FromFile(imagePath)
                ' The copied Bitmap is independent of the image disposed by Using, so the source
                ' file is released right away.
                pictureBox.Image = New Bitmap(loadedImage)
            End Using
            pictureBox.Sizing = ImageSizeMode.ZoomImage
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An existing rooted path is returned as it is. Otherwise the value is tried against the base
    ''' directory and the startup path, each directly and under rsc, and the first existing file
    ''' wins. An empty string means nothing was found.
    ''' </summary>
    Private Shared Function ResolveResourcePath(value As String) As String
        Dim resolvedPath As String = (If(value, "")).Trim()
        If resolvedPath = "" Then
            Return ""
        End If

        Try
            If Path.IsPathRooted(resolvedPath) AndAlso File.Exists(resolvedPath) Then
                Return resolvedPath
            End If
        Catch
        End Try

        Dim baseDirectory As String = AppDomain.CurrentDomain.BaseDirectory
        ' Path.Combine returns the second argument unchanged when it is rooted, so a rooted path
        ' that does not exist fails every candidate and the result is an empty string.
        Dim candidates() As String = New String() {
            Path.Combine(baseDirectory, resolvedPath),
            Path.Combine(baseDirectory, "rsc", resolvedPath),
            Path.Combine(Application.StartupPath, resolvedPath),
            Path.Combine(Application.StartupPath, "rsc", resolvedPath)
        }

        For Each candidate As String In candidates
            Try
                If File.Exists(candidate) Then
                    Return candidate
                End If
            Catch
            End Try
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Any conversion failure gives 0, which LoadUserInfo treats as no user.
    ''' </summary>
    Private Shared Function SafeCurrentUserNo() As Integer
        Try
            Return Convert.ToInt32(TelvaBexModule.User, Globalization.CultureInfo.InvariantCulture)
        Catch
            Return 0
        End Try
    End Function

    Private Shared Function SafeCurrentUserCaption() As String
        Try
            Return Convert.ToString(TelvaBexModule.UserCaption, Globalization.CultureInfo.InvariantCulture).Trim()
        Catch
            Return ""
        End Try
    End Function

    Private Shared Function SafeSystemCurrencyName() As String
        ' A captured scope, when present on this thread, takes precedence over the module-level
        ' currency name.
        If VelratoCapturedReportReadScope.Current IsNot Nothing Then
            Return VelratoCapturedReportReadScope.Current.SystemCurrencyName
        End If
        Try
            Return Convert.ToString(TelvaBexModule.SysCurrName, Globalization.CultureInfo.InvariantCulture).Trim()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string for a Nothing row, a missing column or DBNull. Otherwise it returns
    ''' the invariant-culture text of the value, trimmed.
    ''' </summary>
    Private Shared Function ReadText(row As DataRow, columnName As String) As String
        If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row.IsNull(columnName) Then
            Return ""
        End If
        Return Convert.ToString(row(columnName), Globalization.CultureInfo.InvariantCulture).Trim()
    End Function

    Private Shared Function ReadInteger(row As DataRow, columnName As String) As Integer
        Dim value As Integer = 0
        ' A failed parse leaves value at 0, so blank, missing or non-integer text reads as 0.
        Integer.TryParse(ReadText(row, columnName), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, value)
        Return value
    End Function

    ''' <summary>
    ''' Tries the invariant culture first and the current culture second. ReadText formats values
    ''' with the invariant culture, so a stored Decimal 1234.5 comes back as 1234.5 on the first
    ''' attempt. Text that fails both parses, including blank text, gives 0.
    ''' </summary>
    Private Shared Function ReadDecimal(row As DataRow, columnName As String) As Decimal
        Dim value As Decimal = 0D
        If Decimal.TryParse(ReadText(row, columnName), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, value) Then
            Return value
        End If
        Decimal.TryParse(ReadText(row, columnName), Globalization.NumberStyles.Any, Globalization.CultureInfo.CurrentCulture, value)
        Return value
    End Function

    ''' <summary>
    ''' Three decimals with invariant group separators; for example, -1234.5 becomes -1,234.500
    ''' whatever the current culture is.
    ''' </summary>
    Private Shared Function FormatAmount(value As Decimal) As String
        Return value.ToString("N3", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns the first argument that is not Nothing or whitespace, trimmed. It returns an empty
    ''' string when every argument is blank or the array itself is Nothing.
    ''' </summary>
    Private Shared Function FirstNonEmpty(ParamArray values() As String) As String
        If values Is Nothing Then
            Return ""
        End If

        For Each value As String In values
            If Not String.IsNullOrWhiteSpace(value) Then
                Return value.Trim()
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Lists the column names in column order; a Nothing table gives an empty list.
    ''' </summary>
    Private Shared Function GetColumnNames(table As DataTable) As List(Of String)
        Dim names As New List(Of String)()
        If table Is Nothing OrElse table.Columns Is Nothing Then
            Return names
        End If

        For Each column As DataColumn In table.Columns
            If column IsNot Nothing Then
                names.Add(column.ColumnName)
            End If
        Next

        Return names
    End Function

    ''' <summary>
    ''' Holds the figures from ComputeTotals: the opening balance, period debit and credit sums,
    ''' their difference, and the last row's running balance. All of them default to 0 for empty
    ''' input.
    ''' </summary>
    Private Class AccountStatementTotals
        Public Property OpeningBalance As Decimal
        Public Property PeriodDebit As Decimal
        Public Property PeriodCredit As Decimal
        Public Property PeriodNet As Decimal
        Public Property FinalBalance As Decimal
    End Class

End Class
