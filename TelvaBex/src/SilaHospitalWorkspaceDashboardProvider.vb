' Builds the hospital workspace dashboards (metric tiles, one chart and a detail-grid column
' layout) and their paged detail rows by composing SQL Server query text against the hospital
' tables. One instance serves one provider key. LoadAsync picks the snapshot builder and
' LoadMovementPageAsync picks the matching paged query: "Hospital.Management", "Hospital.Clinics"
' and "Hospital.Inpatient" each get their own pair, and any other key falls back to the TblKhedma
' visit pair. Each snapshot builder runs its metrics and chart queries concurrently and declares
' grid columns whose names match the aliases of its paged query. It then attaches drill-down
' command names from a shared static map. Each paged query runs a count and a ROW_NUMBER window
' over the same FROM/WHERE text, so the total and the pages agree.
Imports System.Globalization
Imports System.Threading
Imports DevExpress.Data

''' <summary>
''' The only state is the key fixed at construction and the shared read-only command map, so every
''' load is driven by the key plus the context passed in.
''' </summary>
Public NotInheritable Class SilaHospitalWorkspaceDashboardProvider
    Inherits VelratoWorkspaceModuleDashboardProviderBase
    Implements ISilaWorkspacePagedModuleDashboardProvider

    ''' <summary>
    ''' Set once in the constructor. Both entry points compare it case-insensitively against the
    ''' three known keys, so "hospital.clinics" routes the same as "Hospital.Clinics".
    ''' </summary>
    Private ReadOnly _providerKey As String
    ''' <summary>
    ''' Maps metric keys to detail command names, with case-insensitive lookup. Several metrics
    ''' share one command, such as all five visit tiles. Every key passed to AddMetric in this class
    ''' has an entry here. A metric added later without an entry keeps whatever command name it
    ''' already had, because ApplyHospitalDetailCommands only writes on a hit.
    ''' </summary>
    Private Shared ReadOnly HospitalDetailCommands As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
        {"VisitCount", "BarHospitalKhedmaHaraka"},
        {"VisitedPatients", "BarHospitalKhedmaHaraka"},
        {"CompletedVisits", "BarHospitalKhedmaHaraka"},
        {"FollowUpVisits", "BarHospitalKhedmaHaraka"},
        {"ServiceValue", "BarHospitalKhedmaHaraka"},
        {"CurrentAdmissions", "BarHospitalAdmissionBoard"},
        {"PatientCount", "BarHospitalSick"},
        {"NewPatientCount", "BarHospitalSick"},
        {"DoctorCount", "BarHospitalDoctor"},
        {"ClinicCount", "BarHospitalEiada"},
        {"CompanyCount", "BarHospitalCompany"},
        {"ServiceCount", "BarHospitalItem"},
        {"ClinicVisitCount", "BarHospitalEiadaHaraka"},
        {"ActiveClinics", "BarHospitalEiadaHaraka"},
        {"ActiveDoctors", "BarHospitalDoctorHaraka"},
        {"ClinicFollowUp", "BarHospitalDoctorHaraka"},
        {"AverageStay", "BarHospitalAdmissionBoard"},
        {"PeriodAdmissions", "BarHospitalFileEnter"},
        {"PeriodDischarges", "BarHospitalFileEnter"},
        {"DueDoses", "BarHospitalNursing"},
        {"PeriodOperations", "BarHospitalAmalyaHaraka"}
    }

    Public Sub New(providerKey As String)
        ' Only Nothing is replaced with the management key. An empty or unrecognised string is
        ' kept, and both LoadAsync and LoadMovementPageAsync then fall through to the TblKhedma
        ' visit dashboard and visit page.
        _providerKey = If(providerKey, "Hospital.Management")
    End Sub

    Public Overrides ReadOnly Property ProviderKey As String
        Get
            Return _providerKey
        End Get
    End Property

    ''' <summary>
    ''' Called as the last step of every snapshot builder, so it sees every metric already added. A
    ''' null snapshot or metrics list is a no-op and null records are skipped. A null key is looked
    ''' up as an empty string, which has no entry, so such a record is left unchanged.
    ''' </summary>
    Private Shared Sub ApplyHospitalDetailCommands(snapshot As SilaWorkspaceModuleDashboardSnapshot)
        If snapshot Is Nothing OrElse snapshot.Metrics Is Nothing Then Return
        For Each record In snapshot.Metrics
            Dim commandName As String = Nothing
            If record IsNot Nothing AndAlso HospitalDetailCommands.TryGetValue(If(record.Key, String.Empty), commandName) Then
                record.DetailCommandName = commandName
            End If
        Next
    End Sub

    ''' <summary>
    ''' Routing here must stay in step with LoadAsync. A snapshot's grid columns are named after the
    ''' aliases of the page chosen here, so adding a key means adding a branch in both methods.
    ''' </summary>
    Public Function LoadMovementPageAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage) Implements ISilaWorkspacePagedModuleDashboardProvider.LoadMovementPageAsync
        If String.Equals(_providerKey, "Hospital.Management", StringComparison.OrdinalIgnoreCase) Then
            Return LoadPatientFilesPageAsync(context, cancellationToken)
        End If

        If String.Equals(_providerKey, "Hospital.Inpatient", StringComparison.OrdinalIgnoreCase) Then
            Return LoadOpenAdmissionsPageAsync(context, cancellationToken)
        End If

        If String.Equals(_providerKey, "Hospital.Clinics", StringComparison.OrdinalIgnoreCase) Then
            Return LoadClinicVisitsPageAsync(context, cancellationToken)
        End If

        ' Any key not matched above, including an empty one, gets the TblKhedma visit page that
        ' pairs with the fallback branch of LoadAsync.
        Return LoadVisitsPageAsync(context, cancellationToken)
    End Function

    ''' <summary>
    ''' Produces the PatientFirstSeen CTE body: the earliest TblKhedma SaveDate per SickNo, skipping
    ''' rows whose SickNo is NULL or 0 and rows excluded by the schema inspector's delete predicate.
    ''' It returns the body without WITH, so callers prefix ";WITH " and can chain further CTEs
    ''' after a comma, as LoadPatientFilesPageAsync does.
    ''' </summary>
    Private Shared Function BuildPatientFirstSeenCte() As String
        Dim deletedPredicate As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblKhedma", "k", "Del")
        Return "PatientFirstSeen AS (SELECT k.SickNo,MIN(k.SaveDate) AS FirstVisitDate FROM TblKhedma k WHERE " & deletedPredicate & " AND ISNULL(k.SickNo,0)<>0 GROUP BY k.SickNo)"
    End Function

    ''' <summary>
    ''' The returned text uses the aliases s and fs, so it is valid only where TblSick s is joined
    ''' to PatientFirstSeen fs. When TblSick has SaveDate, a patient with a NULL SaveDate still gets
    ''' a date from their first TblKhedma row. A patient with neither ends up with a NULL date.
    ''' </summary>
    Private Shared Function GetPatientDateExpression() As String
        Return If(
            SilaRuntimeSchemaInspector.HasDatabaseColumn("TblSick", "SaveDate"),
            "COALESCE(s.SaveDate,fs.FirstVisitDate)",
            "fs.FirstVisitDate")
    End Function

    Private Async Function LoadClinicVisitsPageAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        ' The search covers patient number and name, clinic name, doctor name and visit type. The
        ' predicate is appended after the other WHERE conditions.
        Dim searchPredicate As String = SearchFilter(context, New String() {"s.SickNo", "s.SickName", "e.EiadaName", "d.DocName", "k.VisitType"})
        Dim drilldownPredicate As String = String.Empty
        ' Only "Completed" selects VisitDon=1. Any other value, including the "FollowUp" sent by
        ' the ClinicFollowUp tile, selects VisitDon<>1. ISNULL makes a NULL VisitDon count as not
        ' completed.
        If context IsNot Nothing AndAlso String.Equals(context.DrilldownKey, "VisitState", StringComparison.OrdinalIgnoreCase) Then
            drilldownPredicate = If(String.Equals(context.DrilldownValue, "Completed", StringComparison.OrdinalIgnoreCase), " AND ISNULL(k.VisitDon,0)=1", " AND ISNULL(k.VisitDon,0)<>1")
        End If
        ' The count and the page query share this exact FROM/WHERE text, so the reported total
        ' always describes the rows being paged. Each fragment (date, drill-down, search) is
        ' concatenated directly after the previous condition.
        Dim baseFrom As String = " FROM TblKhedma k LEFT JOIN TblSick s ON s.SickNo=k.SickNo LEFT JOIN TblEiada e ON e.EiadaNo=k.EiadaNo LEFT JOIN TblDoctor d ON d.DocNo=k.DocNo WHERE ISNULL(k.Del,0)<>1" & DateFilter("k.SaveDate", context) & drilldownPredicate & searchPredicate
        Dim countSql As String = "SELECT COUNT(1) AS TotalRows" & baseFrom
        ' IDNumber breaks ties between rows with the same SaveDate, which keeps the ordering
        ' stable from one page request to the next, so rows neither repeat nor vanish across
        ' pages. BETWEEN is inclusive: PageStart 26 and PageEnd 50 return 25 rows. The leading
        ' semicolon makes WITH start its own statement, and the bounds use invariant formatting so
        ' the SQL text does not depend on the user's culture.
        Dim pageSql As String = _
            ";WITH WorkspaceRows AS (SELECT " & _
            "k.IDNumber AS RecordID,k.SickNo,ISNULL(s.SickName,N'') AS [المريض], " & _
            "ISNULL(e.EiadaName,N'') AS [العيادة],ISNULL(d.DocName,N'') AS [الطبيب]," & _
            "k.SaveDate AS [التاريخ], ISNULL(k.VisitType,N'') AS [نوع الزيارة], " & _
            "CASE WHEN ISNULL(k.VisitDon,0)=1 THEN N'مكتملة' ELSE N'قيد المتابعة' END AS [الحالة], " & _
            "ROW_NUMBER() OVER(ORDER BY k.SaveDate DESC,k.IDNumber DESC) AS RowNo" & baseFrom & _
            ") SELECT * FROM WorkspaceRows WHERE RowNo BETWEEN " & _
            PageStart(context).ToString(CultureInfo.InvariantCulture) & " AND " & _
            PageEnd(context).ToString(CultureInfo.InvariantCulture) & " ORDER BY RowNo"
        ' ExecuteMovementPageAsync receives both statements. The column aliases of the page must
        ' keep matching the grid columns declared in LoadClinicsAsync.
        Return Await ExecuteMovementPageAsync(context, countSql, pageSql, cancellationToken)
    End Function

    Private Async Function LoadClinicsAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As CancellationToken) As Task(Of SilaWorkspaceModuleDashboardSnapshot)
        ' One period fragment feeds both queries, so the tiles and the chart always cover the same
        ' date range.
        Dim period As String = DateFilter("k.SaveDate", context)
        ' COUNT(DISTINCT NULLIF(x,0)) ignores both 0 and NULL. EiadaNo values 3, 3, 0, NULL and 5
        ' give ActiveClinics = 2. ClinicFollowUp counts rows whose VisitDon is not 1, so it lines
        ' up with the page's follow-up drill-down.
        Dim clinicVisitsSql As String = _
            "SELECT COUNT(1) AS ClinicVisitCount,COUNT(DISTINCT NULLIF(k.EiadaNo,0)) AS ActiveClinics, " & _
            "COUNT(DISTINCT NULLIF(k.DocNo,0)) AS ActiveDoctors, " & _
            "SUM(CASE WHEN ISNULL(k.VisitDon,0)<>1 THEN 1 ELSE 0 END) AS ClinicFollowUp " & _
            "FROM TblKhedma k WHERE ISNULL(k.Del,0)<>1" & period
        ' Rows whose clinic name is NULL or empty, including rows with no matching TblEiada row,
        ' merge into one fallback bucket. GROUP BY repeats the full expression because a SELECT
        ' alias cannot be grouped on. The busiest 12 buckets are kept, and ties are ordered by
        ' name so the chart stays stable.
        Dim clinicVisitByClinicSql As String = _
            "SELECT TOP(12) ISNULL(NULLIF(e.EiadaName,N''),N'بلا عيادة') AS Argument,COUNT(1) AS MetricValue " & _
            "FROM TblKhedma k LEFT JOIN TblEiada e ON e.EiadaNo=k.EiadaNo WHERE ISNULL(k.Del,0)<>1" & period & _
            " GROUP BY ISNULL(NULLIF(e.EiadaName,N''),N'بلا عيادة') ORDER BY MetricValue DESC,Argument"
        ' Both loads start before either is awaited, so the two queries run concurrently. Each
        ' gets its own section name and error text.
        Dim metricsTask As Task(Of SilaWorkspaceSectionLoadResult) = SilaWorkspaceSectionDataLoader.LoadAsync("HospitalClinics.Metrics", clinicVisitsSql, QueryParameters(context), "تعذر تحميل مؤشرات العيادات.", cancellationToken)
        Dim chartTask As Task(Of SilaWorkspaceSectionLoadResult) = SilaWorkspaceSectionDataLoader.LoadAsync("HospitalClinics.Chart", clinicVisitByClinicSql, QueryParameters(context), "تعذر تحميل زيارات العيادات.", cancellationToken)
        ' After WhenAll both tasks have completed, so reading Result below does not block. If
        ' either task faults, the exception surfaces from this Await.
        Await Task.WhenAll(metricsTask, chartTask)
        Dim metrics As SilaWorkspaceSectionLoadResult = metricsTask.Result
        Dim clinicVisitByClinicResult As SilaWorkspaceSectionLoadResult = chartTask.Result
        ' An aggregate without GROUP BY normally yields one row. If no row came back, Nothing is
        ' handed to Number for every tile.
        Dim clinicGroup As DataRow = If(metrics.Rows.Rows.Count = 0, Nothing, metrics.Rows.Rows(0))

        ' DetailRows starts as an empty table. The chart binding members "Argument" and
        ' "MetricValue" must match the aliases in clinicVisitByClinicSql.
        Dim snapshot As New SilaWorkspaceModuleDashboardSnapshot() With {
            .AccentColor = Color.FromArgb(33, 150, 171),
            .ChartRows = clinicVisitByClinicResult.Rows,
            .MetricsErrorMessage = metrics.ErrorMessage,
            .ChartErrorMessage = clinicVisitByClinicResult.ErrorMessage,
            .DetailRows = New DataTable(),
            .ChartTitle = "زيارات العيادات خلال الفترة",
            .ChartBinding = New SilaWorkspaceChartBindingDefinition() With {.ArgumentMember = "Argument", .ValueMember = "MetricValue", .ArgumentCaption = "العيادة", .ValueCaption = "عدد الزيارات", .ArgumentFormatString = "{A}", .ValueFormatString = "{V:N0}"},
            .DetailTitle = "أحدث زيارات العيادات",
            .ChartKind = VelratoWorkspaceModuleChartKind.Bar,
            .EmptyMessage = "لا توجد زيارات عيادات ضمن الفترة المحددة."}
        ' Column names must equal the aliases produced by LoadClinicVisitsPageAsync. RecordID and
        ' SickNo sit at negative positions ahead of the displayed columns.
        SetDetailColumns(snapshot, New SilaWorkspaceGridColumnDefinition() {
            DetailColumn("RecordID", "TblKhedma.IDNumber", -2, "", False, False, False, SummaryItemType.None, ""),
            DetailColumn("SickNo", "TblKhedma.SickNo", -1, "", False, False, False, SummaryItemType.None, ""),
            DetailColumn("المريض", "TblSick.SickName", 0, "", False, True, False, SummaryItemType.None, ""),
            DetailColumn("العيادة", "TblEiada.EiadaName", 1, "", False, True, False, SummaryItemType.None, ""),
            DetailColumn("الطبيب", "TblDoctor.DocName", 2, "", False, True, False, SummaryItemType.None, ""),
            DetailColumn("التاريخ", "TblKhedma.SaveDate", 3, "dd/MM/yyyy", False, True, False, SummaryItemType.None, ""),
            DetailColumn("نوع الزيارة", "TblKhedma.VisitType", 4, "", False, True, False, SummaryItemType.None, ""),
            DetailColumn("الحالة", "TblKhedma.VisitDon", 5, "", False, True, False, SummaryItemType.None, "")})
        AddMetric(snapshot, "زيارات العيادات", Number(clinicGroup, "ClinicVisitCount"), VelratoWorkspaceMetricKind.Count, "ClinicVisitCount",
                  False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentPeriod", "COUNT(TblKhedma) within period", "Visit", "")
        AddMetric(snapshot, "العيادات العاملة", Number(clinicGroup, "ActiveClinics"), VelratoWorkspaceMetricKind.Count, "ActiveClinics",
                  False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentPeriod", "COUNT(DISTINCT TblKhedma.EiadaNo) within period", "Clinic", "")
        AddMetric(snapshot, "الأطباء العاملون", Number(clinicGroup, "ActiveDoctors"), VelratoWorkspaceMetricKind.Count, "ActiveDoctors",
                  False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentPeriod", "COUNT(DISTINCT TblKhedma.DocNo) within period", "Doctor", "")
        ' This is the only clinic tile with a drill-down pair. "VisitState"/"FollowUp" becomes
        ' VisitDon<>1 in LoadClinicVisitsPageAsync, so drilling lists exactly the rows this tile
        ' counts.
        AddMetric(snapshot, "قيد المتابعة", Number(clinicGroup, "ClinicFollowUp"), VelratoWorkspaceMetricKind.Count, "ClinicFollowUp",
                  False, VelratoWorkspaceMetricAvailability.Available, "VisitState", "FollowUp", "CurrentPeriod", "COUNT(TblKhedma) where VisitDon is not completed", "Visit", "")
        ' Must run after the last AddMetric, or later tiles would miss their command names.
        ApplyHospitalDetailCommands(snapshot)
        Return snapshot
    End Function

    Private Async Function LoadInpatientAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As CancellationToken) As Task(Of SilaWorkspaceModuleDashboardSnapshot)
        ' Both columns are needed because the due-dose test reads Status and ScheduledTime. If
        ' either is missing, the subquery is never emitted, which keeps the metrics query valid on
        ' that schema.
        Dim hasMedicationScheduleColumns As Boolean =
            SilaRuntimeSchemaInspector.HasDatabaseColumn("TblMedicalMedicationSchedule", "ScheduledTime") AndAlso
            SilaRuntimeSchemaInspector.HasDatabaseColumn("TblMedicalMedicationSchedule", "Status")
        ' Casting the date and the time to datetime and adding them gives the scheduled moment, so
        ' a dose set for 08:00 counts as due from 08:00 onward. Only doses with Del exactly 0 and
        ' Status 'Due' are counted, and only those tied to TblEwa admissions that are neither
        ' deleted nor exited. The fallback keeps the DueDoses column present as a NULL int.
        Dim dueDosesExpression As String = If(
            hasMedicationScheduleColumns,
            "(SELECT COUNT(1) FROM TblMedicalMedicationSchedule m JOIN TblEwa o ON o.EnterNo=m.EnterNo WHERE m.Del=0 AND m.Status=N'Due' AND ISNULL(o.Del,0)<>1 AND ISNULL(o.FileExit,0)<>1 AND CAST(m.ScheduledDate AS datetime)+CAST(m.ScheduledTime AS datetime)<=GETDATE())",
            "CAST(NULL AS int)")
        ' One SELECT of scalar subqueries, each with its own filter. CurrentAdmissions ignores the
        ' period. AverageStay floors each stay at one day and casts to decimal before AVG to avoid
        ' integer averaging: stays of 0 and 2 days become 1 and 2, giving 1.50, rounded to 1.5 by
        ' decimal(18,1).
        Dim metricsSql As String = _
            "SELECT (SELECT COUNT(1) FROM TblEwa e WHERE ISNULL(e.Del,0)<>1 AND ISNULL(e.FileExit,0)<>1) AS CurrentAdmissions, " & _
            "(SELECT COUNT(1) FROM TblEwa e WHERE ISNULL(e.Del,0)<>1" & DateFilter("e.EnterDate", context) & ") AS PeriodAdmissions, " & _
            "(SELECT COUNT(1) FROM TblEwa e WHERE ISNULL(e.Del,0)<>1 AND ISNULL(e.FileExit,0)=1" & DateFilter("e.ExitDate", context) & ") AS PeriodDischarges, " & _
            "(SELECT CAST(AVG(CAST(CASE WHEN DATEDIFF(day,e.EnterDate,e.ExitDate)<1 THEN 1 ELSE DATEDIFF(day,e.EnterDate,e.ExitDate) END AS decimal(18,2))) AS decimal(18,1)) " & _
            "FROM TblEwa e WHERE ISNULL(e.Del,0)<>1 AND ISNULL(e.FileExit,0)=1 AND e.EnterDate IS NOT NULL" & DateFilter("e.ExitDate", context) & ") AS AverageStay, " & _
            dueDosesExpression & " AS DueDoses, " & _
            "(SELECT COUNT(1) FROM TblAlamalyat a WHERE ISNULL(a.Del,0)<>1" & DateFilter("a.SaveDate", context) & ") AS PeriodOperations"
        ' Admissions are counted per calendar day of EnterDate. Days with no admissions produce no
        ' row, so the chart shows only dates that have data.
        Dim trendSql As String = _
            "SELECT CAST(e.EnterDate AS date) AS Argument,COUNT(1) AS MetricValue " & _
            "FROM TblEwa e WHERE ISNULL(e.Del,0)<>1" & DateFilter("e.EnterDate", context) & " GROUP BY CAST(e.EnterDate AS date) ORDER BY Argument"
        Dim metricsTask As Task(Of SilaWorkspaceSectionLoadResult) = SilaWorkspaceSectionDataLoader.LoadAsync("HospitalInpatient.Metrics", metricsSql, QueryParameters(context), "تعذر تحميل مؤشرات الإيواء.", cancellationToken)
        Dim trendTask As Task(Of SilaWorkspaceSectionLoadResult) = SilaWorkspaceSectionDataLoader.LoadAsync("HospitalInpatient.Chart", trendSql, QueryParameters(context), "تعذر تحميل حركة الدخول.", cancellationToken)
        Await Task.WhenAll(metricsTask, trendTask)
        Dim metrics As SilaWorkspaceSectionLoadResult = metricsTask.Result
        Dim trend As SilaWorkspaceSectionLoadResult = trendTask.Result
        ' No row means Nothing is passed to Number for every inpatient tile.
        Dim inpatientGroup As DataRow = If(metrics.Rows.Rows.Count = 0, Nothing, metrics.Rows.Rows(0))

        Dim snapshot As New SilaWorkspaceModuleDashboardSnapshot() With {
            .AccentColor = Color.FromArgb(33, 150, 171),
            .ChartRows = trend.Rows,
            .MetricsErrorMessage = metrics.ErrorMessage,
            .ChartErrorMessage = trend.ErrorMessage,
            .DetailRows = New DataTable(),
            .ChartTitle = "ملفات الدخول خلال الفترة",
            .ChartBinding = New SilaWorkspaceChartBindingDefinition() With {.ArgumentMember = "Argument", .ValueMember = "MetricValue", .ArgumentCaption = "التاريخ", .ValueCaption = "عدد ملفات الدخول", .ArgumentFormatString = "{A:dd/MM}", .ValueFormatString = "{V:N0}"},
            .DetailTitle = "المقيمون الآن",
            .ChartKind = VelratoWorkspaceModuleChartKind.Bar,
            .EmptyMessage = "لا يوجد مرضى مقيمون الآن."}
        ' Column names must match the aliases produced by LoadOpenAdmissionsPageAsync, which lists
        ' current admissions rather than the period's admissions.
        SetDetailColumns(snapshot, New SilaWorkspaceGridColumnDefinition() {
            DetailColumn("RecordID", "TblEwa.EnterNo", -2, "", False, False, False, SummaryItemType.None, ""),
            DetailColumn("SickNo", "TblEwa.SickNo", -1, "", False, False, False, SummaryItemType.None, ""),
            DetailColumn("رقم الدخول", "TblEwa.EnterNo", 0, "", False, True, False, SummaryItemType.None, ""),
            DetailColumn("المريض", "TblSick.SickName", 1, "", False, True, False, SummaryItemType.None, ""),
            DetailColumn("القسم", "TblEiada.EiadaName", 2, "", False, True, False, SummaryItemType.None, ""),
            DetailColumn("الغرفة", "TblItem.ItemName", 3, "", False, True, False, SummaryItemType.None, ""),
            DetailColumn("السرير", "TblEwa.BedNo", 4, "", False, True, False, SummaryItemType.None, ""),
            DetailColumn("الدخول", "TblEwa.EnterDate", 5, "dd/MM/yyyy", False, True, False, SummaryItemType.None, ""),
            DetailColumn("الأيام", "DATEDIFF(day,TblEwa.EnterDate,GETDATE())", 6, "", False, True, False, SummaryItemType.None, "")})
        AddMetric(snapshot, "المقيمون الآن", Number(inpatientGroup, "CurrentAdmissions"), VelratoWorkspaceMetricKind.Count, "CurrentAdmissions",
                  False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentState", "COUNT(TblEwa) not deleted and not discharged", "Admission", "")
        AddMetric(snapshot, "دخول الفترة", Number(inpatientGroup, "PeriodAdmissions"), VelratoWorkspaceMetricKind.Count, "PeriodAdmissions",
                  False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentPeriod", "COUNT(TblEwa.EnterDate) within period", "Admission", "")
        AddMetric(snapshot, "خروج الفترة", Number(inpatientGroup, "PeriodDischarges"), VelratoWorkspaceMetricKind.Count, "PeriodDischarges",
                  False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentPeriod", "COUNT(TblEwa.ExitDate) within period where FileExit=1", "Admission", "")
        ' The final argument is the stay value already formatted with one decimal in the current
        ' culture, matching the decimal(18,1) precision of the query.
        AddMetric(
            snapshot, "متوسط الإقامة (يوم)", Number(inpatientGroup, "AverageStay"), VelratoWorkspaceMetricKind.Count, "AverageStay",
            False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentPeriod",
            "AVG(days from EnterDate to ExitDate, minimum 1) for discharges within period", "Admission",
            Number(inpatientGroup, "AverageStay").ToString("N1", CultureInfo.CurrentCulture))
        ' When the schedule columns are missing, the value comes from the NULL fallback and the
        ' tile is marked MissingData rather than Available.
        AddMetric(snapshot, "جرعات حان موعدها", Number(inpatientGroup, "DueDoses"), VelratoWorkspaceMetricKind.Count, "DueDoses",
                  False, If(hasMedicationScheduleColumns, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.MissingData), "", "", "CurrentState",
                  "COUNT(TblMedicalMedicationSchedule) Status=Due and scheduled time reached, open admissions", "Dose", "")
        AddMetric(snapshot, "عمليات الفترة", Number(inpatientGroup, "PeriodOperations"), VelratoWorkspaceMetricKind.Count, "PeriodOperations",
                  False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentPeriod", "COUNT(TblAlamalyat.SaveDate) within period", "Operation", "")
        ' The schema check is repeated here so the alert can only fire when the due-dose count was
        ' actually computed.
        If hasMedicationScheduleColumns AndAlso Number(inpatientGroup, "DueDoses") > 0 Then
            AddAlert(snapshot, "جرعات حان موعدها", Number(inpatientGroup, "DueDoses").ToString("N0", CultureInfo.CurrentCulture) & " جرعة حان موعدها ولم تُسجَّل بعد في محطة التمريض.", "الإيواء والعمليات")
        End If
        ApplyHospitalDetailCommands(snapshot)
        Return snapshot
    End Function

    ''' <summary>
    ''' Lists every admission that is neither deleted nor exited. It applies no period or drill-down
    ''' filter, only the search, which also covers bed numbers and room names.
    ''' </summary>
    Private Async Function LoadOpenAdmissionsPageAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        Dim searchPredicate As String = SearchFilter(context, New String() {"e.EnterNo", "s.SickNo", "s.SickName", "d.EiadaName", "r.ItemName", "e.BedNo"})
        Dim baseFrom As String = " FROM TblEwa e LEFT JOIN TblSick s ON s.SickNo=e.SickNo LEFT JOIN TblEiada d ON d.EiadaNo=e.EiadaNo LEFT JOIN TblItem r ON r.ItemID=e.ItemID WHERE ISNULL(e.Del,0)<>1 AND ISNULL(e.FileExit,0)<>1" & searchPredicate
        Dim countSql As String = "SELECT COUNT(1) AS TotalRows" & baseFrom
        ' Days in stay are floored at 1 like AverageStay: an admission made earlier today shows 1,
        ' one made three days ago shows 3. EnterNo serves as RecordID, and EnterNo DESC breaks
        ' ties on the same EnterDate.
        Dim pageSql As String = _
            ";WITH WorkspaceRows AS (SELECT e.EnterNo AS RecordID,e.SickNo,e.EnterNo AS [رقم الدخول],ISNULL(s.SickName,N'') AS [المريض], " & _
            "ISNULL(d.EiadaName,N'') AS [القسم],ISNULL(r.ItemName,N'') AS [الغرفة],ISNULL(e.BedNo,N'') AS [السرير], " & _
            "e.EnterDate AS [الدخول],CASE WHEN DATEDIFF(day,e.EnterDate,GETDATE())<1 THEN 1 ELSE DATEDIFF(day,e.EnterDate,GETDATE()) END AS [الأيام], " & _
            "ROW_NUMBER() OVER(ORDER BY e.EnterDate DESC,e.EnterNo DESC) AS RowNo" & baseFrom & _
            ") SELECT * FROM WorkspaceRows WHERE RowNo BETWEEN " & _
            PageStart(context).ToString(CultureInfo.InvariantCulture) & " AND " & _
            PageEnd(context).ToString(CultureInfo.InvariantCulture) & " ORDER BY RowNo"
        ' The shared baseFrom keeps the total and the pages consistent.
        Return Await ExecuteMovementPageAsync(context, countSql, pageSql, cancellationToken)
    End Function

    Private Async Function LoadVisitsPageAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        ' Starts with a space because it is concatenated straight after "WHERE" in baseFrom.
        Dim baseFilter As String = " ISNULL(k.Del,0)<>1" & DateFilter("k.SaveDate", context)
        Dim searchPredicate As String = SearchFilter(context, New String() {"s.SickNo", "s.SickName", "k.VisitType", "k.MainComplain"})
        Dim drilldownPredicate As String = String.Empty
        ' The drill-down keys are exclusive. VisitState matches the Completed/FollowUp tiles, and
        ' DocumentDate narrows to a date chosen through DrilldownDateFilter.
        If context IsNot Nothing AndAlso String.Equals(context.DrilldownKey, "VisitState", StringComparison.OrdinalIgnoreCase) Then
            drilldownPredicate = If(String.Equals(context.DrilldownValue, "Completed", StringComparison.OrdinalIgnoreCase), " AND ISNULL(k.VisitDon,0)=1", " AND ISNULL(k.VisitDon,0)<>1")
        ElseIf context IsNot Nothing AndAlso String.Equals(context.DrilldownKey, "DocumentDate", StringComparison.OrdinalIgnoreCase) Then
            drilldownPredicate = DrilldownDateFilter("k.SaveDate", context)
        End If
        ' A missing context is treated as permission to see amounts.
        Dim canViewAmounts As Boolean = context Is Nothing OrElse context.CanViewAmounts
        ' Without permission the column is left out of the SELECT rather than set to NULL. With
        ' it, a row whose Alsafy is NULL and Total is 120 shows 120.000, and a row with both NULL
        ' shows 0.000.
        Dim amountColumn As String = If(canViewAmounts, ",CAST(ISNULL(k.Alsafy,ISNULL(k.Total,0)) AS decimal(38,3)) AS [صافي الخدمة]", String.Empty)
        Dim baseFrom As String = " FROM TblKhedma k LEFT JOIN TblSick s ON s.SickNo=k.SickNo WHERE" & baseFilter & drilldownPredicate & searchPredicate
        Dim countSql As String = "SELECT COUNT(1) AS TotalRows" & baseFrom
        Dim pageSql As String = _
            ";WITH WorkspaceRows AS (SELECT " & _
            "k.IDNumber AS RecordID,k.SickNo,ISNULL(s.SickBarcode,N'') AS [رقم الملف],ISNULL(s.SickName,N'') AS [المريض], " & _
            "k.SaveDate AS [التاريخ],ISNULL(k.VisitType,N'') AS [نوع الزيارة], " & _
            "ISNULL(k.MainComplain,N'') AS [الشكوى الرئيسية]" & amountColumn & ", " & _
            "CASE WHEN ISNULL(k.VisitDon,0)=1 THEN N'مكتملة' ELSE N'قيد المتابعة' END AS [الحالة], " & _
            "ROW_NUMBER() OVER(ORDER BY k.SaveDate DESC,k.IDNumber DESC) AS RowNo" & baseFrom & _
            ") SELECT * FROM WorkspaceRows WHERE RowNo BETWEEN " & _
            PageStart(context).ToString(CultureInfo.InvariantCulture) & " AND " & _
            PageEnd(context).ToString(CultureInfo.InvariantCulture) & " ORDER BY RowNo"
        Return Await ExecuteMovementPageAsync(context, countSql, pageSql, cancellationToken)
    End Function

    Private Async Function LoadPatientFilesPageAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As CancellationToken) As Task(Of VelratoWorkspaceMovementPage)
        ' The same CTE, date expression and delete predicate as LoadManagementAsync, so the list
        ' lines up with the NewPatientCount tile it drills from.
        Dim cte As String = BuildPatientFirstSeenCte()
        Dim dateExpression As String = GetPatientDateExpression()
        Dim periodFilter As String = DateFilter(dateExpression, context)
        Dim baseDeletedPredicate As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblSick", "s", "Del")
        Dim searchPredicate As String = SearchFilter(context, New String() {"s.SickNo", "s.SickName", "s.Mobile"})
        Dim drilldownPredicate As String = String.Empty
        ' Only the "PatientState"/"New" drill-down applies the period, reusing the exact filter
        ' behind NewPatientCount. DocumentDate narrows to one date. With neither, every
        ' non-deleted patient is listed regardless of period.
        If context IsNot Nothing AndAlso String.Equals(context.DrilldownKey, "PatientState", StringComparison.OrdinalIgnoreCase) AndAlso
           String.Equals(context.DrilldownValue, "New", StringComparison.OrdinalIgnoreCase) Then
            drilldownPredicate = periodFilter
        ElseIf context IsNot Nothing AndAlso String.Equals(context.DrilldownKey, "DocumentDate", StringComparison.OrdinalIgnoreCase) Then
            drilldownPredicate = DrilldownDateFilter(dateExpression, context)
        End If
        ' LEFT JOIN keeps patients with no company or with a company row excluded by the join's
        ' delete condition. Their company cell then shows an empty string.
        Dim companyJoin As String = SilaRuntimeSchemaInspector.AppendOptionalSoftDeleteJoin(" LEFT JOIN TblCompany c ON c.ComNo=s.ComNo", "TblCompany", "c", "Del")
        ' baseFrom references fs, so the count statement must also carry the CTE. Otherwise
        ' PatientFirstSeen would be undefined.
        Dim baseFrom As String = " FROM TblSick s LEFT JOIN PatientFirstSeen fs ON fs.SickNo=s.SickNo" & companyJoin & " WHERE " & baseDeletedPredicate & drilldownPredicate & searchPredicate
        Dim countSql As String = ";WITH " & cte & " SELECT COUNT(1) AS TotalRows" & baseFrom
        ' The label becomes a bracketed column alias and must stay identical to patientDateLabel
        ' in LoadManagementAsync, because that is the grid column's name.
        Dim dateLabel As String = If(SilaRuntimeSchemaInspector.HasDatabaseColumn("TblSick", "SaveDate"), "تاريخ فتح الملف", "أول زيارة مسجلة")
        ' Ordering by the date expression DESC places patients without any date after all dated
        ' ones. SickNo DESC breaks ties for stable paging.
        Dim pageSql As String = _
            ";WITH " & cte & ", WorkspaceRows AS (SELECT " & _
            "s.SickNo AS RecordID,s.SickNo,ISNULL(s.SickName,N'') AS [المريض],ISNULL(s.Mobile,N'') AS [الهاتف], " & _
            dateExpression & " AS [" & dateLabel & "],ISNULL(c.ComName,N'') AS [الشركة], " & _
            "ROW_NUMBER() OVER(ORDER BY " & dateExpression & " DESC,s.SickNo DESC) AS RowNo" & baseFrom & _
            ") SELECT * FROM WorkspaceRows WHERE RowNo BETWEEN " & _
            PageStart(context).ToString(CultureInfo.InvariantCulture) & " AND " & _
            PageEnd(context).ToString(CultureInfo.InvariantCulture) & " ORDER BY RowNo"
        Return Await ExecuteMovementPageAsync(context, countSql, pageSql, cancellationToken)
    End Function

    ''' <summary>
    ''' Each of the three known keys delegates to its own builder. Everything below is the fallback
    ''' TblKhedma visit dashboard.
    ''' </summary>
    Public Overrides Async Function LoadAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As CancellationToken) As Task(Of SilaWorkspaceModuleDashboardSnapshot)
        If String.Equals(_providerKey, "Hospital.Management", StringComparison.OrdinalIgnoreCase) Then Return Await LoadManagementAsync(context, cancellationToken)
        If String.Equals(_providerKey, "Hospital.Clinics", StringComparison.OrdinalIgnoreCase) Then Return Await LoadClinicsAsync(context, cancellationToken)
        If String.Equals(_providerKey, "Hospital.Inpatient", StringComparison.OrdinalIgnoreCase) Then Return Await LoadInpatientAsync(context, cancellationToken)

        Dim periodFilter As String = DateFilter("k.SaveDate", context)
        Dim canViewAmounts As Boolean = context Is Nothing OrElse context.CanViewAmounts
        ' When amounts are restricted, ServiceValue is still returned but as a NULL decimal, so
        ' the result keeps the same columns either way.
        Dim serviceValueExpression As String = If(canViewAmounts, "CAST(SUM(ISNULL(k.Alsafy,ISNULL(k.Total,0))) AS decimal(38,3))", "CAST(NULL AS decimal(38,3))")
        ' CompletedVisits and FollowUpVisits split every row by whether ISNULL(VisitDon,0)=1, so
        ' they always add up to VisitCount: 10 visits with 7 marked 1 give 7 completed and 3
        ' follow-up. VisitedPatients excludes SickNo 0 and NULL.
        Dim metricsSql As String = _
            "SELECT COUNT(1) AS VisitCount,COUNT(DISTINCT NULLIF(k.SickNo,0)) AS VisitedPatients, " & _
            "SUM(CASE WHEN ISNULL(k.VisitDon,0)=1 THEN 1 ELSE 0 END) AS CompletedVisits, " & _
            "SUM(CASE WHEN ISNULL(k.VisitDon,0)<>1 THEN 1 ELSE 0 END) AS FollowUpVisits, " & serviceValueExpression & " AS ServiceValue " & _
            "FROM TblKhedma k WHERE ISNULL(k.Del,0)<>1" & periodFilter
        ' Visits are counted per calendar day of SaveDate. Days without visits have no row.
        Dim trendSql As String = _
            "SELECT CAST(k.SaveDate AS date) AS Argument,COUNT(1) AS MetricValue " & _
            "FROM TblKhedma k WHERE ISNULL(k.Del,0)<>1" & periodFilter & _
            " GROUP BY CAST(k.SaveDate AS date) ORDER BY Argument"

        Dim baseDetailFilter As String = SearchFilter(context, New String() {"s.SickNo", "s.SickName", "k.VisitType", "k.MainComplain"})
        Dim drilldownDetailFilter As String = String.Empty
        If context IsNot Nothing AndAlso String.Equals(context.DrilldownKey, "VisitState", StringComparison.OrdinalIgnoreCase) Then
            drilldownDetailFilter = If(String.Equals(context.DrilldownValue, "Completed", StringComparison.OrdinalIgnoreCase), " AND ISNULL(k.VisitDon,0)=1", " AND ISNULL(k.VisitDon,0)<>1")
        ElseIf context IsNot Nothing AndAlso String.Equals(context.DrilldownKey, "DocumentDate", StringComparison.OrdinalIgnoreCase) Then
            drilldownDetailFilter = DrilldownDateFilter("k.SaveDate", context)
        End If
        Dim detailSql As String = _
            "SELECT TOP(100) k.SickNo,ISNULL(s.SickBarcode,N'') AS [رقم الملف],ISNULL(s.SickName,N'') AS [المريض], " & _
            "k.SaveDate AS [التاريخ],ISNULL(k.VisitType,N'') AS [نوع الزيارة], " & _
            "ISNULL(k.MainComplain,N'') AS [الشكوى الرئيسية], CASE WHEN ISNULL(k.VisitDon,0)=1 THEN N'مكتملة' " & _
            "ELSE N'قيد المتابعة' END AS [الحالة] FROM TblKhedma k LEFT JOIN TblSick s ON s.SickNo=k.SickNo WHERE ISNULL(k.Del,0)<>1" & periodFilter & _
            drilldownDetailFilter & _
            baseDetailFilter & " ORDER BY k.SaveDate DESC,k.IDNumber DESC"

        ' The metrics and trend queries are launched together and awaited as a pair below.
        Dim metricsTask As Task(Of SilaWorkspaceSectionLoadResult) = SilaWorkspaceSectionDataLoader.LoadAsync("HospitalMovement.Metrics", metricsSql, QueryParameters(context), "تعذر تحميل مؤشرات حركة المستشفى.", cancellationToken)
        Dim trendTask As Task(Of SilaWorkspaceSectionLoadResult) = SilaWorkspaceSectionDataLoader.LoadAsync("HospitalMovement.Chart", trendSql, QueryParameters(context), "تعذر تحميل تحليل حركة المستشفى.", cancellationToken)
        Await Task.WhenAll(metricsTask, trendTask)

        Dim metrics As SilaWorkspaceSectionLoadResult = metricsTask.Result
        Dim trend As SilaWorkspaceSectionLoadResult = trendTask.Result
        Dim metricsTable As DataTable = metrics.Rows
        ' An empty metrics table leaves firstRow as Nothing, which every Number call below
        ' receives.
        Dim firstRow As DataRow = If(metricsTable.Rows.Count = 0, Nothing, metricsTable.Rows(0))
        Dim snapshot As New SilaWorkspaceModuleDashboardSnapshot() With {
            .AccentColor = Color.FromArgb(33, 150, 171),
            .ChartRows = trend.Rows,
            .MetricsErrorMessage = metrics.ErrorMessage,
            .ChartErrorMessage = trend.ErrorMessage,
            .DetailRows = New DataTable(),
            .ChartTitle = "حركة الزيارات خلال الفترة",
            .ChartBinding = New SilaWorkspaceChartBindingDefinition() With {.ArgumentMember = "Argument", .ValueMember = "MetricValue", .ArgumentCaption = "التاريخ", .ValueCaption = "عدد الزيارات", .ArgumentFormatString = "{A:dd/MM}", .ValueFormatString = "{V:N0}"},
            .DetailTitle = "أحدث زيارات المرضى",
            .ChartKind = VelratoWorkspaceModuleChartKind.Line,
            .EmptyMessage = "لا توجد زيارات مرضى ضمن الفترة المحددة."}
        ' These names match the aliases of LoadVisitsPageAsync. The "صافي الخدمة" column is
        ' defined here always, but the page only returns it when amounts can be viewed.
        SetDetailColumns(snapshot, New SilaWorkspaceGridColumnDefinition() {
            DetailColumn("RecordID", "TblKhedma.IDNumber", -2, "", False, False, False, SummaryItemType.None, ""),
            DetailColumn("SickNo", "TblKhedma.SickNo", -1, "", False, False, False, SummaryItemType.None, ""),
            DetailColumn("رقم الملف", "TblSick.SickBarcode", 0, "", False, True, False, SummaryItemType.None, ""),
            DetailColumn("المريض", "TblSick.SickName", 1, "", False, True, False, SummaryItemType.None, ""),
            DetailColumn("التاريخ", "TblKhedma.SaveDate", 2, "dd/MM/yyyy", False, True, False, SummaryItemType.None, ""),
            DetailColumn("نوع الزيارة", "TblKhedma.VisitType", 3, "", False, True, False, SummaryItemType.None, ""),
            DetailColumn("الشكوى الرئيسية", "TblKhedma.MainComplain", 4, "", False, True, False, SummaryItemType.None, ""),
            DetailColumn("صافي الخدمة", "COALESCE(TblKhedma.Alsafy,TblKhedma.Total)", 5, "N3", True, True, False, SummaryItemType.None, "SystemCurrency"),
            DetailColumn("الحالة", "TblKhedma.VisitDon", 6, "", False, True, False, SummaryItemType.None, "")})
        AddMetric(snapshot, "زيارات الفترة", Number(firstRow, "VisitCount"), VelratoWorkspaceMetricKind.Count, "VisitCount",
                  False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentPeriod", "COUNT(TblKhedma) within period", "Visit", "")
        AddMetric(snapshot, "المرضى الفريدون", Number(firstRow, "VisitedPatients"), VelratoWorkspaceMetricKind.Count, "VisitedPatients",
                  False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentPeriod", "COUNT(DISTINCT TblKhedma.SickNo) within period", "Patient", "")
        AddMetric(snapshot, "الزيارات المكتملة", Number(firstRow, "CompletedVisits"), VelratoWorkspaceMetricKind.Count, "CompletedVisits",
                  False, VelratoWorkspaceMetricAvailability.Available, "VisitState", "Completed", "CurrentPeriod", "COUNT(TblKhedma) where VisitDon is completed", "Visit", "")
        AddMetric(snapshot, "قيد المتابعة", Number(firstRow, "FollowUpVisits"), VelratoWorkspaceMetricKind.Count, "FollowUpVisits",
                  False, VelratoWorkspaceMetricAvailability.Available, "VisitState", "FollowUp", "CurrentPeriod", "COUNT(TblKhedma) where VisitDon is not completed", "Visit", "")
        ' This is the only Amount tile. Its availability switches to AmountsRestricted under the
        ' same condition that nulls ServiceValue in the query.
        AddMetric(snapshot, "صافي الخدمات", Number(firstRow, "ServiceValue"), VelratoWorkspaceMetricKind.Amount, "ServiceValue",
                  True, If(canViewAmounts, VelratoWorkspaceMetricAvailability.Available, VelratoWorkspaceMetricAvailability.AmountsRestricted), "", "", "CurrentPeriod",
                  "SUM(COALESCE(TblKhedma.Alsafy,TblKhedma.Total)) within period", "Visit", "")
        ' The alert fires whenever at least one visit in the period is not completed, with the
        ' count formatted in the current culture.
        If Number(firstRow, "FollowUpVisits") > 0 Then
            AddAlert(snapshot, "زيارات قيد المتابعة", Number(firstRow, "FollowUpVisits").ToString("N0", CultureInfo.CurrentCulture) & " زيارة لم تُغلق بعد.", "حركة المستشفى")
        End If
        ' Runs after every tile is added.
        ApplyHospitalDetailCommands(snapshot)
        Return snapshot
    End Function

    ''' <summary>
    ''' Builds the management snapshot for "Hospital.Management". Most tiles are whole-table counts.
    ''' Only NewPatientCount and the chart use the period, applied to the patient date expression.
    ''' </summary>
    Private Async Function LoadManagementAsync(context As VelratoWorkspaceModuleDashboardContext, cancellationToken As CancellationToken) As Task(Of SilaWorkspaceModuleDashboardSnapshot)
        Dim cte As String = BuildPatientFirstSeenCte()
        Dim dateExpression As String = GetPatientDateExpression()
        Dim periodFilter As String = DateFilter(dateExpression, context)
        ' Each table gets its own delete predicate from the schema inspector, built with the alias
        ' that the matching subquery below uses.
        Dim deletedPredicate As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblSick", "s", "Del")
        Dim doctorDeletedPredicate As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblDoctor", "d", "Del")
        Dim clinicDeletedPredicate As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblEiada", "e", "Del")
        Dim companyDeletedPredicate As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblCompany", "c", "Del")
        Dim priceDeletedPredicate As String = SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblPriceExam", "p", "Del")
        Dim drilldownPredicate As String = String.Empty
        If context Is Nothing OrElse Not String.Equals(context.DrilldownKey, "PatientState", StringComparison.OrdinalIgnoreCase) OrElse
           Not String.Equals(context.DrilldownValue, "New", StringComparison.OrdinalIgnoreCase) Then
            If context IsNot Nothing AndAlso String.Equals(context.DrilldownKey, "DocumentDate", StringComparison.OrdinalIgnoreCase) Then
                drilldownPredicate = DrilldownDateFilter(dateExpression, context)
            End If
        End If

        ' The CTE prefix is needed only because NewPatientCount joins PatientFirstSeen.
        ' PatientCount counts all non-deleted patients regardless of period. ServiceCount counts
        ' distinct ItemID values in TblPriceExam, so items priced several times count once.
        Dim metricsSql As String = ";WITH " & cte & " SELECT " & _
                  "(SELECT COUNT(1) FROM TblSick s WHERE " & deletedPredicate & ") AS PatientCount, " & _
                  "(SELECT COUNT(1) FROM TblSick s LEFT JOIN PatientFirstSeen fs ON fs.SickNo=s.SickNo WHERE " & deletedPredicate & periodFilter & ") AS NewPatientCount, " & _
                  "(SELECT COUNT(1) FROM TblDoctor d WHERE " & doctorDeletedPredicate & ") AS DoctorCount, " & _
                  "(SELECT COUNT(1) FROM TblEiada e WHERE " & clinicDeletedPredicate & ") AS ClinicCount, " & _
                  "(SELECT COUNT(1) FROM TblCompany c WHERE " & companyDeletedPredicate & ") AS CompanyCount, " & _
                  "(SELECT COUNT(DISTINCT p.ItemID) FROM TblPriceExam p WHERE " & priceDeletedPredicate & ") AS ServiceCount"
        ' New patient files are grouped per calendar day of the same date expression used for
        ' NewPatientCount, so the chart's daily bars break down that tile's count.
        Dim trendSql As String = ";WITH " & cte & " SELECT CAST(" & dateExpression & " AS date) AS Argument,COUNT(1) AS MetricValue " & _
                  "FROM TblSick s LEFT JOIN PatientFirstSeen fs ON fs.SickNo=s.SickNo WHERE " & deletedPredicate & periodFilter & _
                  " GROUP BY CAST(" & dateExpression & " AS date) ORDER BY Argument"

        Dim metricsTask As Task(Of SilaWorkspaceSectionLoadResult) = SilaWorkspaceSectionDataLoader.LoadAsync("HospitalManagement.Metrics", metricsSql, QueryParameters(context), "تعذر تحميل مؤشرات إدارة المستشفى.", cancellationToken)
        Dim trendTask As Task(Of SilaWorkspaceSectionLoadResult) = SilaWorkspaceSectionDataLoader.LoadAsync("HospitalManagement.Chart", trendSql, QueryParameters(context), "تعذر تحميل تحليل ملفات المرضى.", cancellationToken)
        Await Task.WhenAll(metricsTask, trendTask)

        Dim metrics As SilaWorkspaceSectionLoadResult = metricsTask.Result
        Dim trend As SilaWorkspaceSectionLoadResult = trendTask.Result
        Dim metricsTable As DataTable = metrics.Rows
        Dim firstRow As DataRow = If(metricsTable.Rows.Count = 0, Nothing, metricsTable.Rows(0))
        ' The title, like the tile label and column label below, follows the same SaveDate check
        ' as GetPatientDateExpression, so the wording matches the date actually used.
        Dim snapshot As New SilaWorkspaceModuleDashboardSnapshot() With {
            .AccentColor = Color.FromArgb(33, 150, 171),
            .ChartRows = trend.Rows,
            .MetricsErrorMessage = metrics.ErrorMessage,
            .ChartErrorMessage = trend.ErrorMessage,
            .DetailRows = New DataTable(),
            .ChartTitle = If(SilaRuntimeSchemaInspector.HasDatabaseColumn("TblSick", "SaveDate"), "ملفات المرضى الجديدة خلال الفترة", "أول ظهور مسجل لملفات المرضى خلال الفترة"),
            .ChartBinding = New SilaWorkspaceChartBindingDefinition() With {.ArgumentMember = "Argument", .ValueMember = "MetricValue", .ArgumentCaption = "التاريخ", .ValueCaption = "عدد الملفات", .ArgumentFormatString = "{A:dd/MM}", .ValueFormatString = "{V:N0}"},
            .DetailTitle = "أحدث ملفات المرضى",
            .ChartKind = VelratoWorkspaceModuleChartKind.Line,
            .EmptyMessage = "لا توجد ملفات مرضى مطابقة للبحث."}
        ' The label and the source description switch together with GetPatientDateExpression.
        ' patientDateSource also becomes part of the NewPatientCount description.
        Dim patientDateLabel As String = If(SilaRuntimeSchemaInspector.HasDatabaseColumn("TblSick", "SaveDate"), "تاريخ فتح الملف", "أول زيارة مسجلة")
        Dim patientDateSource As String = If(SilaRuntimeSchemaInspector.HasDatabaseColumn("TblSick", "SaveDate"), "TblSick.SaveDate", "MIN(TblKhedma.SaveDate)")
        SetDetailColumns(snapshot, New SilaWorkspaceGridColumnDefinition() {
            DetailColumn("RecordID", "TblSick.SickNo", -2, "", False, False, False, SummaryItemType.None, ""),
            DetailColumn("SickNo", "TblSick.SickNo", -1, "", False, False, False, SummaryItemType.None, ""),
            DetailColumn("المريض", "TblSick.SickName", 0, "", False, True, False, SummaryItemType.None, ""),
            DetailColumn("الهاتف", "TblSick.Mobile", 1, "", False, True, False, SummaryItemType.None, ""),
            DetailColumn(patientDateLabel, patientDateSource, 2, "dd/MM/yyyy", False, True, False, SummaryItemType.None, ""),
            DetailColumn("الشركة", "TblCompany.ComName", 3, "", False, True, False, SummaryItemType.None, "")})
        AddMetric(snapshot, "ملفات المرضى", Number(firstRow, "PatientCount"), VelratoWorkspaceMetricKind.Count, "PatientCount",
                  False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentState", "COUNT(TblSick)", "Patient", "")
        ' Its "PatientState"/"New" pair makes LoadPatientFilesPageAsync apply this same period
        ' filter, so drilling into the tile lists the patients it counted.
        AddMetric(snapshot, If(SilaRuntimeSchemaInspector.HasDatabaseColumn("TblSick", "SaveDate"), "ملفات جديدة", "ملفات ظهرت أول مرة"),
                  Number(firstRow, "NewPatientCount"), VelratoWorkspaceMetricKind.Count, "NewPatientCount",
                  False, VelratoWorkspaceMetricAvailability.Available, "PatientState", "New", "CurrentPeriod", patientDateSource & " within period", "Patient", "")
        AddMetric(snapshot, "الأطباء", Number(firstRow, "DoctorCount"), VelratoWorkspaceMetricKind.Count, "DoctorCount",
                  False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentState", "COUNT(doctor records)", "Doctor", "")
        AddMetric(snapshot, "العيادات", Number(firstRow, "ClinicCount"), VelratoWorkspaceMetricKind.Count, "ClinicCount",
                  False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentState", "COUNT(clinic records)", "Clinic", "")
        AddMetric(snapshot, "الشركات", Number(firstRow, "CompanyCount"), VelratoWorkspaceMetricKind.Count, "CompanyCount",
                  False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentState", "COUNT(company records)", "Company", "")
        AddMetric(snapshot, "الخدمات المعرفة", Number(firstRow, "ServiceCount"), VelratoWorkspaceMetricKind.Count, "ServiceCount",
                  False, VelratoWorkspaceMetricAvailability.Available, "", "", "CurrentState", "COUNT(service definitions)", "Service", "")
        ' Applied once every management tile has been added.
        ApplyHospitalDetailCommands(snapshot)
        Return snapshot
    End Function
End Class
