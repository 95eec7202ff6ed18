''' <summary>
''' يبني جدول إدخال قيم الطلب: صف لكل (تحليل، بند) بقيم الإدخال المطلوبة
''' (اسم التحليل، النتيجة، المرجعية، الوحدة، المجموعة، الترتيب، التقرير، الموافقة)، مع:
''' - تطبيق قيم المسودة المعلّقة إن وُجدت، وإلا المسودة المحفوظة أو التقرير المنشور.
''' - صلاحية الكتابة لكل تحليل بحسب صلاحية "Document" وحالة التحليل.
''' - ربط العيّنة تلقائياً عند وجود عيّنة واحدة غير مرفوضة.
''' </summary>
Public NotInheritable Class LabRequestEntryLoader
    Private Sub New()
    End Sub

    ''' <summary>بناء جدول فارغ بخطاطة صفوف الإدخال الكاملة.</summary>
    Public Shared Function NewTable() As DataTable
        ' The column set defined here is the one FillTemplateRows, FillPublishedRows,
        ' ApplyExpected and BuildDraft read and write by name, so renaming a column means changing
        ' every one of them.
        Dim td As New DataTable("LabRequestEntryRows")
        td.Columns.Add("MedicalServiceID", GetType(Guid))
        td.Columns.Add("TestOrder", GetType(Integer))
        td.Columns.Add("TestName", GetType(String))
        ' RowEditable: هل يملك المستخدم صلاحية الكتابة على هذا التحليل.
        td.Columns.Add("RowEditable", GetType(Boolean)).DefaultValue = False
        td.Columns.Add("FieldKey", GetType(String))
        td.Columns.Add("TemplateFieldID", GetType(Long))
        td.Columns.Add("ProfileID", GetType(Long))
        td.Columns.Add("ReagentLotID", GetType(Long))
        td.Columns.Add("FieldLabel", GetType(String))
        td.Columns.Add("FieldKind", GetType(String))
        ' UnitLabel: وحدة البند في هذا الطلب.
        td.Columns.Add("UnitLabel", GetType(String))
        td.Columns.Add("GroupName", GetType(String))
        ' ConfigOptions: خيارات الإدخال المُعرَّفة لهذا الصف.
        td.Columns.Add("ConfigOptions", GetType(String))
        td.Columns.Add("DisplayOrder", GetType(Integer))
        td.Columns.Add("ValueText", GetType(String))
        td.Columns.Add("ExpectedText", GetType(String))
        ' ReferenceIsOverride: true إذا كان لهذا البند في هذا الطلب قيمة مرجعية
        ' خاصة محفوظة بوحدتها؛ فلا تُستبدل بالمرجعية العامة.
        td.Columns.Add("ReferenceIsOverride", GetType(Boolean)).DefaultValue = False
        ' No default is set, so a row stays DBNull here unless FillPublishedRows finds a non-blank
        ' published value for it.
        td.Columns.Add("LineApproved", GetType(Boolean))
        td.Columns.Add("LineApprovedBy", GetType(String)).DefaultValue = ""
        ' رقم التقرير الذي قُرئ منه البند.
        td.Columns.Add("LineReportID", GetType(Long)).DefaultValue = 0L
        ' DefaultUnitLabel: الوحدة الافتراضية للبند من التمبلت.
        td.Columns.Add("DefaultUnitLabel", GetType(String)).DefaultValue = ""
        Return td
    End Function

    ''' <summary>
    ''' يحمّل صفوف الإدخال لكل التحاليل المعطاة. إن وُجدت مسودة معلّقة للتحليل
    ''' تُطبَّق قيمها ومرجعياتها ووحداتها.
    ''' </summary>
    Public Shared Function Load(contexts As IList(Of MedicalServiceContext),
                                pending As IDictionary(Of Guid, LabResultDraft),
                                user As Long,
                                Optional displayNames As IDictionary(Of Guid, String) = Nothing) As LabRequestEntrySet
        ' Fails fast on a null or empty list, so every caller gets a set with at least one test
        ' entry.
        If contexts Is Nothing OrElse contexts.Count = 0 Then
            Throw New ArgumentException("لا توجد تحاليل في الطلب.")
        End If
        ' All tests share one table; each test's rows are later pulled back out through TestRows
        ' by MedicalServiceID.
        Dim set_ As New LabRequestEntrySet With {.Rows = NewTable()}
        ' TestOrder is 1-based, so the third context gets TestOrder 3, whatever order the keys of
        ' pending come in.
        For i As Integer = 0 To contexts.Count - 1
            Dim ctx = MedicalServiceExecutionService.LoadContext(
                contexts(i).ConnectionString, contexts(i).MedicalServiceID, user)
            Dim entry As New LabRequestTestEntry With {.Context = ctx, .TestOrder = i + 1}
            Dim dn As String = Nothing
            ' A blank or missing display name falls back to the context's ItemName.
            If displayNames IsNot Nothing Then displayNames.TryGetValue(ctx.MedicalServiceID, dn)
            entry.TestName = If(String.IsNullOrWhiteSpace(dn), ctx.ItemName, dn)
            entry.Template = LabResultService.ReadTemplateForEdit(ctx, user)
            entry.ReportId = LabResultService.ReadCurrentReportId(ctx, user)

            Dim d As LabResultDraft = Nothing
            ' A pending draft wins over the stored one. If pending holds the key with a Nothing
            ' value, ReadDraft is skipped and d stays Nothing, so the published-report or specimen
            ' path runs instead.
            If pending Is Nothing OrElse Not pending.TryGetValue(ctx.MedicalServiceID, d) Then
                Try
                    d = LabResultService.ReadDraft(ctx, user)
                Catch unex As UnauthorizedAccessException
                    d = Nothing
                End Try
            End If

            ' صلاحية الكتابة لهذا التحليل.
            Dim ra As Boolean = MedicalServicePermissions.IsAllowed(
                "Document", user, ctx.EiadaNo)
            ' True only when the published report also has a draft. Only then can a report-backed
            ' test be edited.
            Dim ratoD As Boolean = d IsNot Nothing AndAlso entry.ReportId > 0
            ' Example: with permission, ReportId 5, a draft, IsReadOnly true and Status
            ' "Completed", all three terms hold and the row is editable. With ReportId 5 and no
            ' draft, the last term fails and the test is read-only.
            entry.Editable = ra AndAlso
                (Not ctx.IsReadOnly OrElse (ratoD AndAlso ctx.Status = "Completed")) AndAlso
                (entry.ReportId = 0 OrElse ratoD)

            ' The draft path rebuilds rows from the template and overlays the draft's values,
            ' units, profiles, lots and unit-matched references.
            If d IsNot Nothing Then
                entry.SpecimenID = d.SpecimenID
                entry.TestDate = d.TestDate
                entry.Method = If(d.Method, "")
                entry.NarrativeResult = If(d.NarrativeResult, "")
                entry.CorrectionReason = If(d.CorrectionReason, "")
                entry.DeviceResultIds.AddRange(d.DeviceResultIds)
                FillTemplateRows(set_.Rows, entry, d)
            ElseIf entry.ReportId > 0 Then
                ' تقرير منشور بلا مسودة: تُعبَّأ الصفوف من قيم التقرير.
                Dim rep = LabResultService.ReadReport(ctx.ConnectionString, entry.ReportId, user)
                entry.SpecimenID = rep.SpecimenID
                entry.TestDate = rep.TestDate
                entry.Method = If(rep.Method, "")
                entry.NarrativeResult = If(rep.NarrativeResult, "")
                FillPublishedRows(set_.Rows, entry, rep)
            Else
                ' بلا مسودة ولا تقرير: تُربط العيّنة إن وُجدت عيّنة واحدة غير مرفوضة.
                Dim specs = LabResultService.ReadSpecimens(ctx, user)
                ' Rejected specimens are dropped by an exact, case-sensitive text compare. Any
                ' other status, including a blank one, counts as usable.
                Dim usable = specs.AsEnumerable().
                    Where(Function(r) Convert.ToString(r("SpecimenStatus"),
                        Globalization.CultureInfo.InvariantCulture) <> "Rejected").ToList()
                ' With zero or several usable specimens, nothing is picked and SpecimenID keeps
                ' its default.
                If usable.Count = 1 Then
                    entry.SpecimenID = Convert.ToInt64(usable(0)("IDNumber"),
                        Globalization.CultureInfo.InvariantCulture)
                End If
                ' Passing Nothing gives template rows with empty values, template units and zero
                ' profile and lot IDs.
                FillTemplateRows(set_.Rows, entry, Nothing)
            End If

            ' Reference ranges are only fetched for editable tests. Rows of read-only tests keep
            ' whatever ExpectedText their fill step set.
            If entry.Editable Then ApplyExpected(set_.Rows, entry, user)
            set_.Tests.Add(entry)
        Next
        Return set_
    End Function

    ''' <summary>
    ''' Emits one row per template field in template order, with draft values keyed by FieldKey.
    ''' Draft entries whose key is not in the template are not carried into the table.
    ''' </summary>
    Private Shared Sub FillTemplateRows(table As DataTable, entry As LabRequestTestEntry, draft As LabResultDraft)
        For Each fd In entry.Template.Fields
            Dim val As String = Nothing
            If draft IsNot Nothing Then draft.Values.TryGetValue(fd.FieldKey, val)
            Dim unit As String = fd.UnitLabel
            Dim du As String = Nothing
            ' A unit saved in the draft replaces the template unit, even when it is an empty
            ' string.
            If draft IsNot Nothing AndAlso draft.Units.TryGetValue(fd.FieldKey, du) Then
                unit = du
            End If
            ' Zero means no profile or reagent lot was recorded in the draft for this field.
            Dim prof As Long = 0
            Dim rgId As Long = 0
            If draft IsNot Nothing Then
                draft.Profiles.TryGetValue(fd.FieldKey, prof)
                draft.ReagentLots.TryGetValue(fd.FieldKey, rgId)
            End If
            Dim r = table.NewRow()
            r("MedicalServiceID") = entry.Context.MedicalServiceID
            r("TestOrder") = entry.TestOrder
            r("TestName") = entry.TestName
            r("RowEditable") = entry.Editable
            r("FieldKey") = fd.FieldKey
            r("TemplateFieldID") = fd.IDNumber
            r("ProfileID") = prof
            r("ReagentLotID") = rgId
            r("FieldLabel") = fd.FieldLabel
            r("FieldKind") = fd.FieldKind
            ' UnitLabel هو وحدة الطلب؛ DefaultUnitLabel وحدة التمبلت.
            r("UnitLabel") = If(unit, "")
            r("DefaultUnitLabel") = If(fd.DefaultUnitLabel, "")
            r("GroupName") = If(fd.GroupName, "")
            r("ConfigOptions") = If(fd.ConfigOptions, "")
            r("DisplayOrder") = fd.DisplayOrder
            r("ValueText") = If(val, "")
            r("ExpectedText") = ""
            ' مرجعية خاصة من المسودة: تُطبَّق فقط إذا كانت بوحدة البند الحالية.
            Dim ref As LabReferenceOverride = Nothing
            ' Example: the draft reference is in "mg/dL" but the row unit is now "mmol/L". The
            ' compare fails, ExpectedText stays "" and ReferenceIsOverride stays False, so
            ' ApplyExpected can fill in the general range.
            If draft IsNot Nothing AndAlso
               draft.References.TryGetValue(fd.FieldKey, ref) AndAlso
               ref IsNot Nothing Then
                If String.Equals(ref.UnitLabel, If(unit, ""), StringComparison.Ordinal) Then
                    r("ExpectedText") = ref.ExpectedText
                    r("ReferenceIsOverride") = True
                End If
            End If
            table.Rows.Add(r)
        Next
    End Sub

    ''' <summary>
    ''' Rows come from the report's stored values instead of the template, so TemplateFieldID is 0
    ''' and each row carries the report ID in LineReportID.
    ''' </summary>
    Private Shared Sub FillPublishedRows(table As DataTable, entry As LabRequestTestEntry, report As LabResultRecord)
        For Each v In report.Values
            Dim r = table.NewRow()
            r("MedicalServiceID") = entry.Context.MedicalServiceID
            r("TestOrder") = entry.TestOrder
            r("TestName") = entry.TestName
            r("RowEditable") = False
            r("FieldKey") = v.FieldKey
            r("TemplateFieldID") = 0L
            r("ProfileID") = v.ProfileID
            r("ReagentLotID") = v.ReagentLotID
            r("FieldLabel") = v.FieldLabel
            ' Every published row is typed "LabelText" whatever the original field kind was, and
            ' has no config options.
            r("FieldKind") = "LabelText"
            r("UnitLabel") = If(v.UnitLabel, "")
            r("GroupName") = If(v.GroupName, "")
            r("ConfigOptions") = ""
            r("DisplayOrder") = v.DisplayOrder
            r("ValueText") = If(v.ValueText, "")
            r("ExpectedText") = If(v.ExpectedText, "")
            r("LineReportID") = report.IDNumber
            ' Lines with a blank value get no approval state, so LineApproved stays DBNull and
            ' LineApprovedBy keeps its "" default.
            If Not String.IsNullOrWhiteSpace(v.ValueText) Then
                r("LineApproved") = v.IsApproved
                ' The approver's name is shown only for an approval that did not come from an
                ' upgrade. Otherwise the name is blank even when the line is approved.
                r("LineApprovedBy") = If(v.IsApproved AndAlso Not v.ApprovalFromUpgrade, If(v.ApprovedByName, ""), "")
            End If
            table.Rows.Add(r)
        Next
    End Sub

    ''' <summary>
    ''' Fetches reference ranges for one test in a single call, passing each field's current unit
    ''' and profile, then writes them into every row of that test that has no override.
    ''' </summary>
    Public Shared Sub ApplyExpected(table As DataTable, entry As LabRequestTestEntry, user As Long)
        Dim testRows = LabRequestEntryLoader.TestRows(table, entry.Context.MedicalServiceID)
        If testRows.Count = 0 Then Return
        ' Keys are compared ordinally. If two rows share a FieldKey, the later row's unit and
        ' profile win.
        Dim units As New Dictionary(Of String, String)(StringComparer.Ordinal)
        Dim profiles As New Dictionary(Of String, Long)(StringComparer.Ordinal)
        For Each r In testRows
            Dim fk As String = Convert.ToString(r("FieldKey"), Globalization.CultureInfo.InvariantCulture)
            units(fk) = Convert.ToString(r("UnitLabel"),
                Globalization.CultureInfo.CurrentCulture).Trim()
            profiles(fk) = Convert.ToInt64(r("ProfileID"), Globalization.CultureInfo.InvariantCulture)
        Next
        Dim vals As IDictionary(Of String, String)
        ' The lookup date is the date part of TestDate and the method is trimmed, so time of day
        ' and stray spaces do not affect which range is found.
        Try
            vals = LabResultService.ReadExpectedForProfiles(entry.Context,
                entry.TestDate.Date, entry.Method.Trim(), user, units, profiles)
        Catch
            Return ' فشل قراءة المرجعيات لا يوقف الإدخال
        End Try
        For Each r In testRows
            ' Overrides saved with a matching unit are kept as they are and never replaced by the
            ' general range.
            If CBool(r("ReferenceIsOverride")) Then Continue For
            Dim ev As String = Nothing
            vals.TryGetValue(Convert.ToString(r("FieldKey"), Globalization.CultureInfo.InvariantCulture), ev)
            ' A field with no range in the result gets an empty ExpectedText, which clears any
            ' earlier value.
            r("ExpectedText") = If(ev, "")
        Next
    End Sub

    ''' <summary>صفوف تحليل معيّن مرتبة بترتيب بنوده.</summary>
    Public Shared Function TestRows(table As DataTable, serviceId As Guid) As List(Of DataRow)
        ' A null table gives an empty list, so HasValues returns False and BuildDraft writes no
        ' field entries.
        If table Is Nothing Then Return New List(Of DataRow)()
        ' OrderBy is a stable sort, so rows with the same DisplayOrder stay in table order.
        Return table.AsEnumerable().
            Where(Function(r) CType(r("MedicalServiceID"), Guid) = serviceId).
            OrderBy(Function(r) Convert.ToInt32(r("DisplayOrder"), Globalization.CultureInfo.InvariantCulture)).
            ToList()
    End Function

    ''' <summary>وجود أي قيمة مُدخلة لتحليل.</summary>
    Public Shared Function HasValues(table As DataTable, serviceId As Guid) As Boolean
        ' Whitespace-only values count as empty.
        Return TestRows(table, serviceId).Any(
            Function(r) Not String.IsNullOrWhiteSpace(
                Convert.ToString(r("ValueText"), Globalization.CultureInfo.CurrentCulture)))
    End Function

    ''' <summary>يبني مسودة واحدة من قيم تحليل واحد في الجدول، مع وحدات البنود
    ''' ومرجعياتها الخاصة.</summary>
    Public Shared Function BuildDraft(table As DataTable, entry As LabRequestTestEntry) As LabResultDraft
        ' Date and method are normalised here the same way ApplyExpected normalises them for the
        ' reference lookup.
        Dim d As New LabResultDraft() With {
            .SpecimenID = entry.SpecimenID,
            .TestDate = entry.TestDate.Date,
            .Method = If(entry.Method, "").Trim(),
            .NarrativeResult = If(entry.NarrativeResult, "").Trim(),
            .CorrectionReason = If(entry.CorrectionReason, "")
        }
        d.DeviceResultIds.AddRange(entry.DeviceResultIds)
        ' Every row becomes a field entry, including empty ones, so the draft records blank values
        ' and units as well.
        For Each r In TestRows(table, entry.Context.MedicalServiceID)
            Dim fk As String = Convert.ToString(r("FieldKey"), Globalization.CultureInfo.InvariantCulture)
            d.Values(fk) = If(r.IsNull("ValueText"), "",
                Convert.ToString(r("ValueText"), Globalization.CultureInfo.CurrentCulture))
            ' The trimmed unit is also the unit stored on any override below. On the next load,
            ' the exact unit compare in FillTemplateRows then matches it against this same stored
            ' unit.
            d.Units(fk) = If(r.IsNull("UnitLabel"), "",
                Convert.ToString(r("UnitLabel"), Globalization.CultureInfo.CurrentCulture).Trim())
            ' Only rows flagged as overrides are saved as references. Ranges filled in by
            ' ApplyExpected are not saved, so they are looked up again on each load.
            If CBool(r("ReferenceIsOverride")) Then
                d.References(fk) = New LabReferenceOverride() With {
                    .UnitLabel = d.Units(fk),
                    .ExpectedText = Convert.ToString(r("ExpectedText"), Globalization.CultureInfo.CurrentCulture)
                }
            End If
            d.Profiles(fk) = Convert.ToInt64(r("ProfileID"), Globalization.CultureInfo.InvariantCulture)
            d.ReagentLots(fk) = Convert.ToInt64(r("ReagentLotID"), Globalization.CultureInfo.InvariantCulture)
        Next
        Return d
    End Function

End Class
