''' <summary>
''' أدوات التقارير المحسوبة للبيانات المالية الحساسة: المرتبات والأصول الثابتة.
''' محدد حسب الوحدة + الصلاحية.
''' </summary>
Public NotInheritable Class SilaAgentActivityTools

    ''' <summary>
    ''' Private constructor: the class is only used through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Builds the tool list. Each tool pairs a JSON argument schema, the permission names that
    ''' grant it, an availability check and a handler. The check needs both the module scope and the
    ''' backing table, and it runs inside SilaAgentCoreTools.SafeBool.
    ''' </summary>
    Public Shared Function Create() As List(Of SilaAgentTool)
        Dim list As New List(Of SilaAgentTool)()

        ' ===== كشوف المرتبات: إجماليات فقط، بلا أرقام موظفين أو أسماء أو تفاصيل فردية =====
        list.Add(New SilaAgentTool() With {
            .Name = "payroll_runs",
            .Description = "كشوف المرتبات: آخر الكشوف بالشهر والحالة وعدد الموظفين وإجمالي الأساسي والزيادات والخصومات والصافي. إجماليات فقط؛ تفاصيل رواتب الأفراد لا تُعرض عبر Telegram.",
            .Schema = SilaAgentText.ObjectSchema({SilaAgentText.Prop("year", "integer", "سنة الكشوف (اختياري).", Nothing),
                SilaAgentText.Prop("top", "integer", "عدد الكشوف (افتراضي 12).", Nothing)}),
            .AnyPermission = {"BarPayrollRun"},
            .IsAvailable = Function(ctx) SilaAgentCoreTools.SafeBool(Function() VelratoModuleAccessService.ScopeAvailable("Payroll") AndAlso SilaAgentOperationsTools.TableExists("TblPayrollRun")),
            .Handler = Function(ctx, args) Task.FromResult(PayrollRuns(ctx, args))
        })

        ' ===== الأصول الثابتة =====
        Dim assetProps As New List(Of Newtonsoft.Json.Linq.JProperty) From {
            SilaAgentText.Prop("report", "string", "summary ملخص الأصول (التكلفة، الإهلاك، القيمة الدفترية)، stored الأصول في المخازن، disposal البيع والاستبعاد، reconciliation مطابقة القيود.", {"summary", "stored", "disposal", "reconciliation"})
        }
        ' The shared period properties are appended after "report", so one schema carries both the
        ' report choice and the period. "report" is also passed to ObjectSchema as a second
        ' argument.
        assetProps.AddRange(SilaAgentText.PeriodProps())
        list.Add(New SilaAgentTool() With {
            .Name = "fixed_assets",
            .Description = "تقارير الأصول الثابتة في سيلا (قراءة فقط).",
            .Schema = SilaAgentText.ObjectSchema(assetProps, "report"),
            .AnyPermission = {"BarFixedAssetReports"},
            .IsAvailable = Function(ctx) SilaAgentCoreTools.SafeBool(Function() VelratoModuleAccessService.ScopeAvailable("FixedAssets") AndAlso SilaAgentOperationsTools.TableExists("TblFixedAsset")),
            .Handler = Function(ctx, args) Task.FromResult(FixedAssets(ctx, args))
        })

        Return list
    End Function

    Private Shared Function PayrollRuns(ctx As SilaAgentToolContext, args As Newtonsoft.Json.Linq.JObject) As SilaAgentToolResult
        ' If the bridge returns a refusal for this context, it goes back as the result before any
        ' query runs.
        Dim restriction = SilaAgentFinancialReadBridge.RestrictedDocumentRefusal(ctx)
        If restriction IsNot Nothing Then Return restriction

        ' Clamps the row count to 1..36, defaulting to 12. For example, top=100 becomes 36 and
        ' top=0 or a negative value becomes 1. The Long literals keep Min/Max on one overload
        ' before the CInt.
        Dim top = CInt(Math.Max(1L, Math.Min(36L, SilaAgentText.Int(args, "top", 12))))
        ' A year of 0 (the default) or any negative value adds no year filter.
        Dim year = SilaAgentText.Int(args, "year", 0)
        Dim params As New List(Of SqlClient.SqlParameter) From {
            New SqlClient.SqlParameter("@top", SqlDbType.Int) With {.Value = top}}
        ' The year filter is a fixed SQL fragment with a bound parameter, so the argument value
        ' never enters the SQL text.
        Dim yearSql = ""
        If year > 0 Then
            yearSql = " AND PayrollYear=@year"
            params.Add(New SqlClient.SqlParameter("@year", SqlDbType.Int) With {.Value = CInt(year)})
        End If
        ' Rows with Del=1 are skipped, and a NULL Del counts as 0. Only run-level totals are
        ' selected, newest run first by PayrollRunID. TOP binds the clamped @top.
        Dim dt = SilaSqlExecutor.ExecuteLookup("SELECT TOP (@top) RunNo, PayrollYear, PayrollMonth, PeriodStart, PeriodEnd, RunStatus, PayrollGroup, EmployeeCount, ProblemCount," & vbCrLf &
            "TotalBaseSalary, TotalManualIncrease, TotalManualDeduction, TotalFinalNet" & vbCrLf &
            "FROM TblPayrollRun WHERE ISNULL(Del,0)<>1" & yearSql & " ORDER BY PayrollRunID DESC",
            params, ctx.LogContext)
        ' The same clamped top is passed to TableForModel along with 3500. The result's count is
        ' the number of rows actually returned.
        Return SilaAgentToolResult.Text("كشوف المرتبات:" & vbLf & SilaAgentText.TableForModel(dt, top, 3500), dt.Rows.Count)
    End Function

    Private Shared Function FixedAssets(ctx As SilaAgentToolContext, args As Newtonsoft.Json.Linq.JObject) As SilaAgentToolResult
        Dim fromDate, toDate As Date
        ' An unspecified period resolves as "this_year", and fromDate/toDate are filled by
        ' reference.
        SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "this_year"), fromDate, toDate, True)
        ' Lowercasing lets "Stored" or "DISPOSAL" match. Any unrecognised value falls through to
        ' the summary branch.
        Dim report = SilaAgentText.Str(args, "report").ToLowerInvariant()
        Dim resultTable As DataTable
        Dim caption As String
        Select Case report
            Case "stored"
                ' The stored report gets an empty argument object, so the period does not filter
                ' it.
                resultTable = SilaAgentFinancialReadBridge.Read(ctx, "fixed_asset_stored", New Newtonsoft.Json.Linq.JObject())
                caption = "الأصول في المخازن"
            Case "disposal"
                resultTable = SilaAgentFinancialReadBridge.Read(ctx, "fixed_asset_disposals",
                    New Newtonsoft.Json.Linq.JObject From {{"from", fromDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)}, {"to", toDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)}})
                caption = "بيع واستبعاد الأصول"
            Case "reconciliation"
                ' Reconciliation gets only the end date, formatted as invariant yyyy-MM-dd like
                ' the other branches.
                resultTable = SilaAgentFinancialReadBridge.Read(ctx, "fixed_asset_reconciliation",
                    New Newtonsoft.Json.Linq.JObject From {{"to", toDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)}})
                caption = "مطابقة الأصول مع القيود"
            Case Else
                resultTable = SilaAgentFinancialReadBridge.Read(ctx, "fixed_asset_summary",
                    New Newtonsoft.Json.Linq.JObject From {{"from", fromDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)}, {"to", toDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)}})
                caption = "ملخص الأصول الثابتة"
        End Select
        ' The caption always shows the resolved period, even for the stored report, which ignores
        ' it. A Nothing table yields a count of 0.
        Return SilaAgentToolResult.Text(caption & " (" & fromDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) &
            " إلى " & toDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & "):" & vbLf &
            SilaAgentText.TableForModel(resultTable, 40, 4000), If(resultTable Is Nothing, 0, resultTable.Rows.Count))
    End Function

End Class
