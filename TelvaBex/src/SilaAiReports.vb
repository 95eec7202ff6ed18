' Exposes an agent tool that turns one model-written query into PDF and/or Excel report files.
' BuildTool describes the tool and its arguments and routes each call to Run. Run checks the
' arguments, prepares the SQL under the caller's cost permission and the row cap, checks for a
' licence denial, executes with a timeout and logs the query outcome. It then rejects results with
' too many columns, stops on empty results and writes the files. It returns both a user-facing
' document batch and a text summary for the model.
Imports System.Data
Imports System.Globalization
Imports System.Text
Imports Newtonsoft.Json.Linq

Public NotInheritable Class SilaAiReports
    ''' <summary>
    ''' Passed to PrepareForUser and also embedded in the tool description, so the row limit the
    ''' model reads is the same value handed to preparation.
    ''' </summary>
    Private Const MaxFileRows As Integer = 5000
    ''' <summary>
    ''' Checked only after execution, so a result that is too wide is rejected whole, not trimmed.
    ''' </summary>
    Private Const MaxColumns As Integer = 30
    Private Const TimeoutSeconds As Integer = 30

    ''' <summary>
    ''' The private constructor prevents instances, since every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function BuildTool() As SilaAgentTool
        ' The handler wraps the synchronous Run in an already-completed Task.
        Return New SilaAgentTool() With {
            .Name = "build_report",
            .Description = "تقرير حر غير موجود في سيلا، يُسلَّم ملفين PDF وExcel بهوية الشركة (مثل «الأصناف مع أسماء حسابات مخزونها»، «العملاء بلا حركة منذ 3 أشهر مع آخر فاتورة»). اكتب استعلام SELECT/WITH واحدًا بقواعد «قاعدة بيانات سيلا» نفسها (النوع من الدفتر، استبعاد المحذوف والمعلق)، وسمِّ كل عمود بعنوان عربي يفهمه العميل (AS [اسم الصنف])، ورتّبه بـ ORDER BY. حتى " & MaxFileRows.ToString(CultureInfo.InvariantCulture) & " صف و4 ربطات. الأعمدة العشرية تُجمع في سطر الإجمالي تلقائيًا. للتقارير الموجودة في سيلا استعمل أدوات التقارير أولًا. بعد النداء لخّص النتيجة في سطرين ولا تعِد الجدول.",
            .Schema = SilaAgentText.ObjectSchema(New JProperty() {
                SilaAgentText.Prop("title", "string", "عنوان التقرير كما يُطبع.", Nothing),
                SilaAgentText.Prop("subtitle", "string", "سطر فرعي (الفترة أو الشرط)، اختياري.", Nothing),
                SilaAgentText.Prop("sql", "string", "استعلام SELECT واحد بأعمدة معنونة بالعربية.", Nothing),
                SilaAgentText.Prop("purpose", "string", "ماذا يحسب التقرير (يُسجل).", Nothing),
                SilaAgentText.Prop("format", "string", "الملفات: both (الافتراضي) أو pdf أو xlsx.", New String() {"both", "pdf", "xlsx"}),
                SilaAgentText.Prop("landscape", "boolean", "طباعة عرضية (للأعمدة الكثيرة)، اختياري.", Nothing)},
                New String() {"title", "sql", "purpose"}),
            .IsAvailable = AddressOf SilaAiTools.SqlAvailable,
            .Handler = Function(ctx, args) Task.FromResult(Run(ctx, args))
        }
    End Function

    Friend Shared Function Run(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
        ' Trimming happens before the empty check, so a title made only of spaces fails as
        ' missing.
        Dim title = SilaAgentText.Truncate(SilaAgentText.Str(args, "title").Trim, 120)
        If title = "" Then Return SilaAgentToolResult.Fail("title مطلوب.")
        Dim subtitle = SilaAgentText.Truncate(SilaAgentText.Str(args, "subtitle").Trim, 200)
        Dim rawSql = SilaAgentText.Str(args, "sql")
        Dim purpose = SilaAgentText.Str(args, "purpose")
        ' Lowercasing lets "PDF" match. Any other value, empty included, becomes "both"; for
        ' example "docx" yields both files.
        Dim format = SilaAgentText.Str(args, "format").ToLowerInvariant
        If format <> "pdf" AndAlso format <> "xlsx" Then format = "both"

        ' Computed once and passed to both preparation and execution, so the two steps see the
        ' same permission.
        Dim canSeeCost = SilaPermissionService.CanViewCostAndProfit(ctx.LogContext)
        Dim userMessages As List(Of String) = Nothing
        Dim safeSql As String
        Try
            safeSql = SilaAgentReadonlySqlTool.PrepareForUser(ctx, rawSql, canSeeCost, MaxFileRows, userMessages)
        Catch ex As Exception
            ' The raw SQL is logged here because no prepared text exists yet; later logs record
            ' safeSql instead.
            SilaAgentReadonlySqlTool.LogQuery(ctx, rawSql, "build_report: " & purpose, False, 0, ex.Message)
            Return SilaAgentToolResult.Fail("رُفض الاستعلام: " & ex.Message)
        End Try
        ' userMessages starts as Nothing and is filled during preparation. An empty denial string
        ' means the query may run.
        Dim denial = VelratoAiSqlLicence.Denial(userMessages)
        If denial <> "" Then
            SilaAgentReadonlySqlTool.LogQuery(ctx, safeSql, "build_report: " & purpose, False, 0, denial)
            Return SilaAgentToolResult.Fail("رُفض الاستعلام: " & denial)
        End If

        Dim report As DataTable
        Try
            report = SilaAgentReadonlySqlTool.ExecuteSafe(ctx.ConnectionString, safeSql, canSeeCost, TimeoutSeconds)
        Catch ex As Exception
            SilaAgentReadonlySqlTool.LogQuery(ctx, safeSql, "build_report: " & purpose, False, 0, ex.Message)
            Return SilaAgentToolResult.Fail("فشل الاستعلام: " & SilaAgentText.Truncate(ex.Message, 300))
        End Try
        ' The success log comes before the column and empty-result checks, so those later refusals
        ' still appear as successful queries with their row count.
        SilaAgentReadonlySqlTool.LogQuery(ctx, safeSql, "build_report: " & purpose, True, report.Rows.Count, "")
        If report.Columns.Count > MaxColumns Then
            Return SilaAgentToolResult.Fail("التقرير يحتوي " & report.Columns.Count.ToString(CultureInfo.InvariantCulture) &
                                            " عمودًا؛ اختر حتى " & MaxColumns.ToString(CultureInfo.InvariantCulture) & ".")
        End If
        If report.Rows.Count = 0 Then
            ' An empty result produces no file; the text tells the model to suggest widening the
            ' conditions.
            Return SilaAgentToolResult.Text("NO_ROWS: لا توجد بيانات تطابق شروط التقرير؛ لم يُنشأ ملف. أخبر المستخدم واقترح توسيع الفترة أو الشرط.", 0)
        End If

        ' An explicit JSON boolean wins. Anything else, including the string "true", falls back to
        ' column count: 7 columns gives landscape, 6 gives portrait.
        Dim landscape As Boolean = If(args("landscape") IsNot Nothing AndAlso args("landscape").Type = JTokenType.Boolean,
                                      args.Value(Of Boolean)("landscape"), report.Columns.Count > 6)
        Dim files As List(Of SilaTelegramDocumentAttachment)
        Try
            ' The pdf flag is format<>"xlsx" and the Excel flag is format<>"pdf". "both" sets both
            ' flags, while "pdf" gives only the PDF.
            files = SilaAiReportFiles.Write(report, title, subtitle, landscape, format <> "xlsx", format <> "pdf", Nothing)
        Catch ex As Exception
            SilaAiRuntimeLogger.WriteRuntimeEvent("SILAAI_REPORT_FILE_FAILED", "تعذر إنشاء ملف التقرير.", New Dictionary(Of String, Object) From {
                {"exception", ex.GetType().Name},
                {"message", SilaAgentText.Truncate(ex.Message, 300)}})
            Return SilaAgentToolResult.Fail("تعذر إنشاء ملف التقرير: " & SilaAgentText.Truncate(ex.Message, 200))
        End Try

        ' Only the first four totals feed the report card and the model text.
        Dim totals = SilaAiReportFiles.Totals(report).Take(4).ToList
        Dim commitments = SilaAgentCommitments.Current
        If commitments IsNot Nothing Then commitments.AddReportCard(title, subtitle, report.Rows.Count, totals)
        ' A file ending in .xlsx (any case) is labelled Excel and every other file PDF; the labels
        ' are joined with the Arabic "and".
        Dim typeLabel = String.Join(" و", files.Select(Function(f) If(f.DocumentFileName.EndsWith(".xlsx", StringComparison.OrdinalIgnoreCase), "Excel", "PDF")))
        Dim userFacing = SilaProcessResult.CreateDocumentBatch(
            "«" & title & "»: " & report.Rows.Count.ToString(CultureInfo.InvariantCulture) & " صف (" & typeLabel & ").",
            files, safeSql, report.Rows.Count, "silaai_build_report")
        Dim model As New StringBuilder
        model.AppendLine("REPORT_FILES: أُرفق للمستخدم «" & title & "» (" & typeLabel & ") بـ " & report.Rows.Count.ToString(CultureInfo.InvariantCulture) &
            " صف. لا تعِد الجدول؛ لخّص أهم ما فيه في سطرين.")
        For Each total In totals
            ' The pattern groups thousands and drops trailing decimal zeros, so 1234.50 prints as
            ' "1,234.5".
            model.AppendLine("إجمالي «" & total.Key & "»: " & total.Value.ToString("#,##0.############################", CultureInfo.InvariantCulture))
        Next
        model.Append(SilaAgentText.TableForModel(report, 25, 3000))
        ' The user gets the files through UserFacing, while the model gets only the summary,
        ' totals and table text.
        Return New SilaAgentToolResult() With {.Succeeded = True, .UserFacing = userFacing, .RowCount = report.Rows.Count,
                                               .SqlText = safeSql, .TextForModel = model.ToString}
    End Function
End Class
