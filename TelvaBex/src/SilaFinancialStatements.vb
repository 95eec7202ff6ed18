' Builds and shows a printable financial statements package. ShowPackage refuses a final print
' unless the package is Approved or Imported, then creates the report and loads any layout stored
' in the database. It binds the report to a flat table that BuildPrintTable makes from the
' package's statement tables, then sets the header and company block. Each statement becomes rows
' tagged with a section order (10 position, 20 profit or loss and OCI, 30 equity, 40 cash flows,
' 50 notes), with amounts passed through ToDecimal. BuildBalanceNote turns position-equation
' diagnostics into a warning line printed on the report.
Imports System.IO
Imports DevExpress.XtraReports.UI

Public NotInheritable Class SilaFinancialStatementsPrintService
   Private Const ReportName As String = "RptFinancialStatementsPackage"
   Private Sub New()
   End Sub

   ''' <summary>
   ''' PlainCaption matches keys exactly (ordinal) after trimming, and a caption not in the map
   ''' prints unchanged. Only AppendStatement uses this map, so equity and note captions print as
   ''' given.
   ''' </summary>
   Private Shared ReadOnly PlainCaptions As New Dictionary(Of String, String)(StringComparer.Ordinal) From {
      {"الأرباح المحتجزة والمرحلة", "الأرباح المرحّلة"},
      {"مكونات حقوق ملكية أخرى", "حقوق ملكية أخرى"},
      {"قروض والتزامات تمويلية قصيرة الأجل", "قروض قصيرة الأجل"},
      {"قروض والتزامات تمويلية طويلة الأجل", "قروض طويلة الأجل"},
      {"فائض إعادة التقييم ضمن الدخل الشامل الآخر", "فائض إعادة تقييم الأصول (دخل شامل آخر)"},
      {"فروق ترجمة العملات ضمن الدخل الشامل الآخر", "فروق تحويل العملات (دخل شامل آخر)"}
   }

   ''' <summary>
   ''' Returns silently when the package or period row is missing. The period row must carry
   ''' FromDate, ToDate, FrameworkCode and PeriodName; a missing or unconvertible value throws
   ''' inside the Try and is shown in the error dialog instead of escaping.
   ''' </summary>
   Public Shared Sub ShowPackage(package As SilaFinancialStatementPackageResult, periodRow As DataRow, isDraft As Boolean, owner As IWin32Window)
      If package Is Nothing OrElse periodRow Is Nothing Then Return
      ' Drafts print whatever their status; a final print is allowed only for Approved or Imported
      ' issues.
      If Not isDraft AndAlso package.IssueStatus <> SilaFinancialIssueStatus.Approved AndAlso package.IssueStatus <> SilaFinancialIssueStatus.Imported Then
         DevExpress.XtraEditors.XtraMessageBox.Show("طباعة النسخة المعتمدة متاحة من إصدار معتمد فقط.", "القوائم المالية", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
         Return
      End If
      Try
         Dim report As New RptFinancialStatementsPackage
         ' The stored layout is loaded before the data source and header are set, so the replaced
         ' design still receives them below.
         TryLoadCustomLayout(report)
         report.DataSource = BuildPrintTable(package, isDraft)
         ' An empty DataMember makes the report read the bound table directly.
         report.DataMember = ""
         Dim fromDate As Date = Convert.ToDateTime(periodRow("FromDate"))
         Dim toDate As Date = Convert.ToDateTime(periodRow("ToDate"))
         ' FrameworkCode is stored as an integer and cast to the profile enum to get its caption.
         Dim profile As SilaFinancialReportingProfile = CType(Convert.ToInt32(periodRow("FrameworkCode")), SilaFinancialReportingProfile)
         report.ConfigureHeader(If(SysCompanyName, ""), Convert.ToString(periodRow("PeriodName")), fromDate, toDate, VelratoFinancialStatementsSchemaService.ProfileCaption(profile), isDraft)
         ' Company sub-title and address are optional: any failure reading branch info is
         ' swallowed so the report still prints. Each column is read from the first row only if
         ' the table has it.
         Try
            Dim infoTable As DataTable = VelratoBranchInfoProvider.ReadInfo(Nothing)
            If infoTable IsNot Nothing AndAlso infoTable.Rows.Count > 0 Then
               report.SetCompanyBlock(If(infoTable.Columns.Contains("SubTitel"), Convert.ToString(infoTable.Rows(0)("SubTitel")), ""), If(infoTable.Columns.Contains("Adress"), Convert.ToString(infoTable.Rows(0)("Adress")), ""))
            End If
         Catch
         End Try
         ' An empty note is passed when the package balances or has no diagnostics table.
         report.SetBalanceNote(BuildBalanceNote(package, isDraft))
         ' The title ends with the period end date in yyyy-MM-dd form.
         report.DisplayName = If(isDraft, "مسودة القوائم المالية - ", "القوائم المالية المعتمدة - ") & toDate.ToString("yyyy-MM-dd")
         Dim viewer As New FrmReport()
         viewer.docViewer.DocumentSource = report
         viewer.DocumentTitel = report.DisplayName
         ' The viewer is modal, so ShowPackage returns only after it closes.
         viewer.ShowDialog(owner)
      Catch ex As Exception
         FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إنشاء تقرير القوائم المالية.", ex, "SilaFinancialStatementsPrintService.ShowPackage", Nothing, "تعذر إنشاء تقرير القوائم المالية:" & Environment.NewLine & ex.Message, MessageBoxIcon.Error, "")
      End Try
   End Sub

   ''' <summary>
   ''' Returns the input unchanged, including Nothing, when no mapping exists. Lookup uses the
   ''' trimmed caption, but an unmatched caption comes back untrimmed.
   ''' </summary>
   Friend Shared Function PlainCaption(caption As String) As String
      Dim plain As String = Nothing
      If caption IsNot Nothing AndAlso PlainCaptions.TryGetValue(caption.Trim(), plain) Then Return plain
      Return caption
   End Function

   ''' <summary>
   ''' Checks the current and comparative position-equation codes. Each code found adds one sentence
   ''' with the absolute difference from its first row, in three decimals with invariant grouping;
   ''' for example, Amount -1234.5 prints as 1,234.500. The draft prefix is added only when at least
   ''' one imbalance was found.
   ''' </summary>
   Friend Shared Function BuildBalanceNote(package As SilaFinancialStatementPackageResult, isDraft As Boolean) As String
      If package Is Nothing OrElse package.Diagnostics Is Nothing Then Return ""
      Dim parts As New List(Of String)
      Dim checks As Tuple(Of String, String)() = {
         Tuple.Create("POSITION_EQUATION", ""),
         Tuple.Create("COMPARATIVE_POSITION_EQUATION", " (فترة المقارنة)")
      }
      For Each check As Tuple(Of String, String) In checks
         Dim rows() As DataRow = package.Diagnostics.Select("DiagnosticCode='" & check.Item1 & "'")
         If rows.Length = 0 Then Continue For
         Dim delta As Decimal = Math.Abs(ToDecimal(rows(0)("Amount")))
         parts.Add("قائمة المركز المالي" & check.Item2 & " غير متوازنة، الفرق " & delta.ToString("#,##0.000", Globalization.CultureInfo.InvariantCulture))
      Next
      If parts.Count = 0 Then Return ""
      Return If(isDraft, "مسودة غير معتمدة - ", "") & String.Join(" ، ", parts.ToArray())
   End Function

   ''' <summary>
   ''' Column names and types must match the report's bindings. Sections are appended in section
   ''' order, and a null source table skips its section.
   ''' </summary>
   Private Shared Function BuildPrintTable(package As SilaFinancialStatementPackageResult, includeDiagnostics As Boolean) As DataTable
      Dim table As New DataTable("FinancialPackagePrint")
      table.Columns.Add("SectionOrder", GetType(Integer))
      table.Columns.Add("SectionTitle", GetType(String))
      table.Columns.Add("RowKind", GetType(String))
      table.Columns.Add("StatementLine", GetType(String))
      table.Columns.Add("NoteCode", GetType(String))
      table.Columns.Add("CurrentAmount", GetType(Decimal))
      table.Columns.Add("ComparativeAmount", GetType(Decimal))
      AppendStatement(table, 10, "قائمة المركز المالي", package.FinancialPosition)
      AppendStatement(table, 20, "قائمة الربح أو الخسارة والدخل الشامل الآخر", package.ProfitLossAndOci)
      AppendEquity(table, package.ChangesInEquity)
      AppendStatement(table, 40, "قائمة التدفقات النقدية", package.CashFlows)
      AppendNotes(table, package.Notes)
      Return table
   End Function

   Private Shared Sub AppendStatement(target As DataTable, sectionOrder As Integer, sectionTitle As String, source As DataTable)
      If source Is Nothing Then Return
      ' An empty filter selects all rows, and sorting by SortOrder makes print order follow that
      ' column rather than insertion order.
      Dim rows() As DataRow = source.Select("", "SortOrder")
      For Each row As DataRow In rows
         AddRow(target, sectionOrder, sectionTitle, Convert.ToString(row("RowKind")), PlainCaption(Convert.ToString(row("StatementLine"))), Convert.ToString(row("NoteCode")), ToDecimal(row("CurrentAmount")), ToDecimal(row("ComparativeAmount")))
      Next
   End Sub

   ''' <summary>
   ''' Each equity row prints a total line from Total and ComparativeTotal, then one indented Detail
   ''' line for each component that is nonzero in either period. For example, a row with Capital 500
   ''' and every other component 0 adds only the capital line under that total.
   ''' </summary>
   Private Shared Sub AppendEquity(target As DataTable, source As DataTable)
      If source Is Nothing Then Return
      Dim components = {
         New With {.Caption = "رأس المال", .Current = "Capital", .Comparative = "ComparativeCapital"},
         New With {.Caption = "الاحتياطيات", .Current = "Reserves", .Comparative = "ComparativeReserves"},
         New With {.Caption = "الأرباح المرحلة", .Current = "RetainedEarnings", .Comparative = "ComparativeRetainedEarnings"},
         New With {.Caption = "الشركاء", .Current = "Partners", .Comparative = "ComparativePartners"},
         New With {.Caption = "حقوق ملكية أخرى", .Current = "OtherEquity", .Comparative = "ComparativeOtherEquity"}
      }
      Dim rows() As DataRow = source.Select("", "SortOrder")
      For Each row As DataRow In rows
         Dim caption As String = Convert.ToString(row("StatementLine"))
         AddRow(target, 30, "قائمة التغيرات في حقوق الملكية", Convert.ToString(row("RowKind")), caption, "", ToDecimal(row("Total")), ToDecimal(row("ComparativeTotal")))
         For Each item In components
            Dim current As Decimal = ToDecimal(row(item.Current))
            Dim comparative As Decimal = ToDecimal(row(item.Comparative))
            If current = 0D AndAlso comparative = 0D Then Continue For
            AddRow(target, 30, "قائمة التغيرات في حقوق الملكية", "Detail", "    " & item.Caption & " — " & caption, "", current, comparative)
         Next
      Next
   End Sub

   ''' <summary>
   ''' Each note prints as one line: the title, then " - " and the trimmed text if any, then the
   ''' not-applicable reason when flagged. IsNotApplicable must convert to Boolean, and a DBNull
   ''' there throws.
   ''' </summary>
   Private Shared Sub AppendNotes(target As DataTable, source As DataTable)
      If source Is Nothing Then Return
      Dim rows() As DataRow = source.Select("", "SortOrder")
      For Each row As DataRow In rows
         Dim noteText As String = Convert.ToString(row("NoteTitle"))
         Dim detail As String = Convert.ToString(row("NoteText")).Trim()
         If detail <> "" Then noteText &= " - " & detail
         If Convert.ToBoolean(row("IsNotApplicable")) Then noteText &= " - لا ينطبق: " & Convert.ToString(row("NotApplicableReason"))
         AddRow(target, 50, "الإيضاحات والسياسات المحاسبية", "Note", noteText, Convert.ToString(row("NoteCode")), ToDecimal(row("CurrentAmount")), ToDecimal(row("ComparativeAmount")))
      Next
   End Sub

   ''' <summary>
   ''' Appends one row with all seven print columns set from values the callers have already
   ''' converted.
   ''' </summary>
   Private Shared Sub AddRow(target As DataTable, sectionOrder As Integer, sectionTitle As String, rowKind As String, statementLine As String, noteCode As String, currentAmount As Decimal, comparativeAmount As Decimal)
      Dim row As DataRow = target.NewRow
      row("SectionOrder") = sectionOrder
      row("SectionTitle") = sectionTitle
      row("RowKind") = rowKind
      row("StatementLine") = statementLine
      row("NoteCode") = noteCode
      row("CurrentAmount") = currentAmount
      row("ComparativeAmount") = comparativeAmount
      target.Rows.Add(row)
   End Sub

   ''' <summary>
   ''' Nothing and DBNull give 0. Other values are parsed as text in the current culture, so an
   ''' unparsable value prints as zero instead of failing.
   ''' </summary>
   Private Shared Function ToDecimal(value As Object) As Decimal
      If value Is Nothing OrElse Convert.IsDBNull(value) Then Return 0D
      Dim result As Decimal
      If Decimal.TryParse(Convert.ToString(value), result) Then Return result
      Return 0D
   End Function

   ''' <summary>
   ''' Reads the first saved layout whose name is ReportName and whose DocumentType is null or 0,
   ''' opening the shared connection if it is closed and leaving it open. An empty result, a
   ''' non-byte result or any failure keeps the report's built-in layout.
   ''' </summary>
   Private Shared Sub TryLoadCustomLayout(report As RptFinancialStatementsPackage)
      Try
         If OBJ.SQLconn Is Nothing Then Return
         If OBJ.SQLconn.State <> ConnectionState.Open Then OBJ.SQLconn.Open()
         Using cmd As New SqlClient.SqlCommand("SELECT TOP 1 ReportLayout FROM dbo.TblReports WHERE ReportName=@ReportName AND ISNULL(DocumentType,0)=0", OBJ.SQLconn)
            cmd.Parameters.Add("@ReportName", SqlDbType.NVarChar, 150).Value = ReportName
            Dim layoutData As Byte() = TryCast(cmd.ExecuteScalar(), Byte())
            If layoutData Is Nothing OrElse layoutData.Length = 0 Then Return
            Using stream As New MemoryStream(layoutData, False)
               report.LoadLayoutFromXml(stream, False)
            End Using
         End Using
      Catch
      End Try
   End Sub
End Class

''' <summary>
''' Holds a database update outcome: a success flag plus display and raw error text, both defaulting
''' to empty strings.
''' </summary>
Public Class SilaDatabaseUpdateResult
   Public Property Success As Boolean
   Public Property ErrorMessage As String = ""
   Public Property RawError As String = ""
End Class
