''' <summary>
''' أدوات الأعمال المحسوبة: الإيواء والعمليات وجرعات التمريض.
''' </summary>
Public NotInheritable Class SilaAgentHospitalTools

    ''' <summary>
    ''' Private constructor: the class is only used through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Every tool here requires the Hospital scope and TblEwa through the shared hospitalAvailable
    ''' delegate. The operations and nursing tools also require their own tables.
    ''' </summary>
    Public Shared Function Create() As List(Of SilaAgentTool)
        Dim list As New List(Of SilaAgentTool)()
        ' Built once and reused. The operations and nursing tools call it, then AndAlso their own
        ' table check, so a missing base table short-circuits the rest.
        Dim hospitalAvailable As Func(Of SilaAgentToolContext, Boolean) = Function(ctx) SilaAgentCoreTools.SafeBool(Function() VelratoModuleAccessService.ScopeAvailable("Hospital") AndAlso SilaAgentOperationsTools.TableExists("TblEwa"))

        list.Add(New SilaAgentTool() With {
            .Name = "hospital_inpatients",
            .Description = "المرضى المنومون حاليًا (لوحة الإيواء): العدد حسب القسم، وقائمة مختصرة بالمرضى والغرف وتاريخ الدخول. بلا بيانات سريرية.",
            .Schema = SilaAgentText.ObjectSchema({SilaAgentText.Prop("search", "string", "بحث باسم المريض أو رقم الملف (اختياري).", Nothing),
                SilaAgentText.Prop("list", "boolean", "أعرض قائمة المرضى (وإلا الأعداد فقط).", Nothing)}),
            .AnyPermission = {"BarHospitalAdmissionBoard", "BarHospitalFileEnter"},
            .IsAvailable = hospitalAvailable,
            .Handler = Function(ctx, args) Task.FromResult(Inpatients(ctx, args))
        })

        list.Add(New SilaAgentTool() With {
            .Name = "hospital_operations_schedule",
            .Description = "جدول العمليات لفترة (حتى 31 يومًا): الموعد، الغرفة، الطبيب، المريض، الحالة.",
            .Schema = SilaAgentText.ObjectSchema(SilaAgentText.PeriodProps()),
            .AnyPermission = {"BarHospitalAmalya", "BarHospitalAmalyaHaraka"},
            .IsAvailable = Function(ctx) hospitalAvailable(ctx) AndAlso SilaAgentOperationsTools.TableExists("TblOperationSchedule"),
            .Handler = Function(ctx, args) Task.FromResult(Operations(ctx, args))
        })

        list.Add(New SilaAgentTool() With {
            .Name = "hospital_nursing_due",
            .Description = "عدد الجرعات المستحقة والمتأخرة في محطة التمريض حسب القسم الآن (أعداد فقط، بلا أسماء أدوية).",
            .Schema = SilaAgentText.ObjectSchema(Nothing),
            .AnyPermission = {"BarHospitalNursing"},
            .IsAvailable = Function(ctx) hospitalAvailable(ctx) AndAlso SilaAgentOperationsTools.TableExists("TblMedicalMedicationSchedule"),
            .Handler = Function(ctx, args) Task.FromResult(NursingDue(ctx))
        })

        Return list
    End Function

    ''' <summary>
    ''' Department counts are always returned. The patient list is added only when "list" is true or
    ''' "search" is non-empty.
    ''' </summary>
    Private Shared Function Inpatients(ctx As SilaAgentToolContext, args As Newtonsoft.Json.Linq.JObject) As SilaAgentToolResult
        Dim cs = ctx.ConnectionString
        Dim byDept = AdmissionRoomChargeService.ReadDepartmentCounts(cs)
        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("المرضى المنومون حسب القسم:")
        sb.AppendLine(SilaAgentText.TableForModel(byDept, 30, 1500))
        ' The reported count starts as the number of department rows and is replaced by the
        ' open-admission row count when the list is produced.
        Dim count = byDept.Rows.Count

        If SilaAgentText.Bool(args, "list", False) OrElse SilaAgentText.Str(args, "search") <> "" Then
            Dim open = AdmissionRoomChargeService.ReadOpenAdmissions(cs, 0, SilaAgentText.Str(args, "search"), 60, 60)
            ' Clinical-looking columns are removed before the table is rendered.
            Dim listTable = KeepColumns(open, Function(name) IsSafeHospitalColumn(name))
            sb.AppendLine("قائمة المرضى المنومين:")
            sb.AppendLine(SilaAgentText.TableForModel(listTable, 40, 3500))
            count = open.Rows.Count
        End If
        Return SilaAgentToolResult.Text(sb.ToString(), count)
    End Function

    Private Shared Function Operations(ctx As SilaAgentToolContext, args As Newtonsoft.Json.Linq.JObject) As SilaAgentToolResult
        Dim startDate, endDate As Date
        ' An unspecified period resolves as "this_week".
        SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "this_week"), startDate, endDate, False)
        ' Caps the span at 31 days. For example, a start date and an end date 45 days later gives
        ' an end of start plus 31.
        If (endDate - startDate).TotalDays > 31 Then endDate = startDate.AddDays(31)
        ' The session's user number is passed to the schedule read.
        Dim table = OperationScheduleService.ReadRange(ctx.ConnectionString, startDate, endDate, ctx.Session.UserNo, 0)
        Dim safeTable = KeepColumns(table, Function(name) IsSafeHospitalColumn(name))
        ' The count comes from the unfiltered table. KeepColumns removes only columns, so the row
        ' count is the same.
        Return SilaAgentToolResult.Text("جدول العمليات من " & startDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) &
            " إلى " & endDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & ":" & vbLf &
            SilaAgentText.TableForModel(safeTable, 40, 4000), table.Rows.Count)
    End Function

    Private Shared Function NursingDue(ctx As SilaAgentToolContext) As SilaAgentToolResult
        Dim cs = ctx.ConnectionString
        ' The two loads differ only in the fourth argument (0 and 1). Their rows are reported as
        ' due and delayed respectively.
        Dim due = MedicalTreatmentChartService.LoadStationDoses(cs, 0, 0, 0, 60, 60)
        Dim delayed = MedicalTreatmentChartService.LoadStationDoses(cs, 0, 0, 1, 60, 60)
        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("الجرعات المستحقة خلال الساعة: " & due.Rows.Count.ToString(Globalization.CultureInfo.InvariantCulture))
        sb.AppendLine("الجرعات المتأخرة: " & delayed.Rows.Count.ToString(Globalization.CultureInfo.InvariantCulture))
        ' توزيع حسب القسم إن كان العمود متاحًا.
        Dim deptColumn = due.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName).
            FirstOrDefault(Function(n) n.IndexOf("Eiada", StringComparison.OrdinalIgnoreCase) >= 0 AndAlso n.IndexOf("Name", StringComparison.OrdinalIgnoreCase) >= 0)
        If deptColumn IsNot Nothing Then
            ' Convert.ToString turns DBNull into an empty string, so rows without a department
            ' group under an empty key.
            For Each g In due.Rows.Cast(Of DataRow)().GroupBy(Function(r) Convert.ToString(r(deptColumn), Globalization.CultureInfo.InvariantCulture))
                sb.AppendLine("• " & g.Key & ": " & g.Count().ToString(Globalization.CultureInfo.InvariantCulture) & " مستحقة")
            Next
        End If
        Return SilaAgentToolResult.Text(sb.ToString(), due.Rows.Count + delayed.Rows.Count)
    End Function

    ' ---- حماية البيانات السريرية: استبعاد أعمدة التشخيص/النتائج/القياسات ----
    Private Shared Function IsSafeHospitalColumn(name As String) As Boolean
        ' A Nothing name is treated as empty. Matching is a lowercase substring test, so
        ' "DoctorNotes" is dropped for "note" and "RoomNo" is kept. Any column containing "report"
        ' or "value" is also dropped.
        Dim n = (If(name, "")).ToLowerInvariant()
        For Each banned In {"note", "diagn", "result", "value", "drug", "medic", "dose", _
            "complain", "history", "report", "allerg", "symptom"}
            If n.Contains(banned) Then Return False
        Next
        Return True
    End Function

    Private Shared Function KeepColumns(table As DataTable, keep As Func(Of String, Boolean)) As DataTable
        ' Works on a copy so the caller's table keeps all its columns. The column list is
        ' materialised first because removing columns while enumerating the live collection would
        ' throw.
        Dim copy = table.Copy()
        For Each col In copy.Columns.Cast(Of DataColumn)().ToList()
            If Not keep(col.ColumnName) Then copy.Columns.Remove(col)
        Next
        Return copy
    End Function

End Class
