' Links device-reported lab values to a specimen tube, reads the data needed to edit a lab result,
' and starts corrections of published results for the partial LabResultService class. Each public
' method opens its own connection through OpenReady and re-reads the service context from the
' database. It then checks the gate and the user's authorization, and compares the stored patient,
' clinic and invoice identity with the caller's context before it reads or writes anything. The
' template used for editing and reference ranges is resolved in a fixed order: the user's own
' draft, then the current published report, then the item's template. LinkDeviceSpecimen works
' inside a transaction it is given, while CreateCorrection opens and commits its own transaction.
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public NotInheritable Class LabResultService

    ''' <summary>
    ''' Runs on the caller's connection and transaction. It throws to stop the save when the device
    ''' values belong to another tube or changed after the screen was loaded. It returns without
    ''' doing anything when there are no usable IDs, the tube is already linked, the tube belongs to
    ''' another request or was rejected, or no listed value is still pending on it.
    ''' </summary>
    Private Shared Sub LinkDeviceSpecimen(connection As SqlConnection, tx As SqlTransaction, actual As MedicalServiceContext, draft As LabResultDraft, user As Long)
        If draft Is Nothing OrElse draft.DeviceResultIds.Count = 0 Then
            Return
        End If
        ' Only positive, distinct IDs are kept, and at most 500 of them, which bounds how many SQL
        ' parameters the IN lists below need. For example {5, 7, 7, -1} becomes {5, 7}, and a list
        ' made only of zeros or negatives returns here.
        Dim messageIds = draft.DeviceResultIds.Where(Function(id) id > 0).Distinct().Take(500).ToList()
        If messageIds.Count = 0 Then
            Return
        End If
        Dim specimen As DataRow
        Dim pendingIds As List(Of Long)
        Dim pendingSpecimenId As Long
        'الأنبوب الذي أرسل قيم الجهاز أمانة عند الربط به ولو لم ينقل بعد: منع ربط التحليل بأنبوبين.
        Using referenceCommand = Cmd(connection, tx, "")
            Dim referenceParameters As New List(Of String)()
            For i = 0 To messageIds.Count - 1
                Dim referenceParameter = "@p" & i.ToString(CultureInfo.InvariantCulture)
                referenceParameters.Add(referenceParameter)
                Add(referenceCommand, referenceParameter, SqlDbType.BigInt, messageIds(i), 0)
            Next
            Add(referenceCommand, "@service", SqlDbType.UniqueIdentifier, actual.MedicalServiceID, 0)
            ' With no tube chosen the draft's SpecimenID is 0 or less, so it is sent as 0. Then
            ' any pending value for these IDs on any tube is reported, and the user is told to
            ' pick that tube first.
            Add(referenceCommand, "@specimen", SqlDbType.BigInt, Math.Max(0L, draft.SpecimenID), 0)
            ' The query finds a still-open value among the listed IDs, meaning Pending or
            ' Superseded with no resolver, for this same service but on a different tube. TOP(1)
            ' means only one tube code is named in the message even if the values are spread over
            ' several tubes.
            referenceCommand.CommandText = "SELECT TOP(1) " & SampleCodeColumn("s") &
                " FROM dbo.TblLabDeviceResult r JOIN dbo.TblLabSpecimen s ON s.IDNumber=r.SpecimenID WHERE r.IDNumber IN (" & String.Join(",", referenceParameters) &
                ") AND r.MedicalServiceID=@service AND r.SpecimenID<>@specimen AND (r.Status=N'Pending' OR (r.Status=N'Superseded' AND r.ResolvedBy IS NULL))"
            Dim linkedSample = referenceCommand.ExecuteScalar()
            If linkedSample IsNot Nothing AndAlso Not Convert.IsDBNull(linkedSample) Then
                Throw New InvalidOperationException("قيم الجهاز لتحليل " & actual.ItemName & " وصلت على الأنبوب " & Convert.ToString(linkedSample, CultureInfo.InvariantCulture) & "؛ اختر هذا الأنبوب ثم احفظ.")
            End If
        End Using
        ' Linking only happens when the draft names a tube. Without one, the check above is the
        ' only effect.
        If draft.SpecimenID > 0 Then
            ' UPDLOCK with HOLDLOCK keeps the matching link range locked until the transaction
            ' ends, so two concurrent saves cannot both decide that the link is missing. An active
            ' link already present means there is nothing left to do.
            Using readyCommand = Cmd(connection, tx, "SELECT COUNT(*) FROM dbo.TblLabSpecimenService WITH(UPDLOCK,HOLDLOCK) " &
                "WHERE SpecimenID=@specimen AND MedicalServiceID=@service AND ISNULL(Del,0)=0")
                Add(readyCommand, "@specimen", SqlDbType.BigInt, draft.SpecimenID, 0)
                Add(readyCommand, "@service", SqlDbType.UniqueIdentifier, actual.MedicalServiceID, 0)
                If Convert.ToInt32(readyCommand.ExecuteScalar(), CultureInfo.InvariantCulture) > 0 Then
                    Return
                End If
            End Using
            ' The tube row is read in the same transaction so that it can be compared with the
            ' request and later used for its sample code and accession text.
            specimen = ReadSpecimen(connection, tx, draft.SpecimenID, True)
            ' A tube from another invoice, document type, patient or clinic, or a rejected tube,
            ' is skipped without an error, and no link is written.
            If N(specimen, "FatoraID") <> actual.FatoraID OrElse
                N(specimen, "DocumentType") <> actual.DocumentType OrElse
                N(specimen, "SickNo") <> actual.SickNo OrElse
                N(specimen, "EiadaNo") <> actual.EiadaNo OrElse
                S(specimen, "SpecimenStatus") = "Rejected" Then
                Return
            End If
            pendingIds = messageIds
            pendingSpecimenId = 0L
            Using pendingCommand = Cmd(connection, tx, "")
                Dim parameters As New List(Of String)()
                For i = 0 To pendingIds.Count - 1
                    Dim parameter = "@r" & i.ToString(CultureInfo.InvariantCulture)
                    parameters.Add(parameter)
                    Add(pendingCommand, parameter, SqlDbType.BigInt, pendingIds(i), 0)
                Next
                Add(pendingCommand, "@service", SqlDbType.UniqueIdentifier, actual.MedicalServiceID, 0)
                Add(pendingCommand, "@specimen", SqlDbType.BigInt, draft.SpecimenID, 0)
                ' This counts how many of the listed IDs are still open on this exact tube and
                ' service, with the rows locked for the transaction. It also takes the highest
                ' MessageID among them, which is 0 when none match, and that value becomes
                ' pendingSpecimenId.
                pendingCommand.CommandText = "SELECT COUNT(*),ISNULL(MAX(MessageID),0) FROM dbo.TblLabDeviceResult WITH(UPDLOCK,HOLDLOCK) WHERE IDNumber IN (" & String.Join(",", parameters) &
                    ") AND MedicalServiceID=@service AND SpecimenID=@specimen AND (Status=N'Pending' OR (Status=N'Superseded' AND ResolvedBy IS NULL))"
                Dim pendingState = ReadTable(pendingCommand)
                Dim pendingCount = Convert.ToInt32(pendingState.Rows(0)(0), CultureInfo.InvariantCulture)
                pendingSpecimenId = Convert.ToInt64(pendingState.Rows(0)(1), CultureInfo.InvariantCulture)
                ' Example: three IDs were sent. If two are still open, the set changed since the
                ' screen loaded and the save is refused. If none are open, pendingSpecimenId is 0
                ' and nothing is linked. If all three are open, linking goes on.
                If pendingCount > 0 AndAlso pendingCount < pendingIds.Count Then
                    Throw New DBConcurrencyException("تغيرت قيم الجهاز لهذا التحليل بعد فتح الشاشة (أُعيد ربطها أو أُخرجت)؛ أغلق الطلب وافتحه من جديد لتحميلها.")
                End If
            End Using
            If pendingSpecimenId > 0 Then
                ' The earlier check proved the service has no active link to this tube, so any
                ' active link found here is to another tube. Deleted links, deleted tubes and
                ' rejected tubes do not count. Both tables are locked so the answer holds until
                ' commit.
                Using serviceCommand = Cmd(connection, tx, "SELECT TOP(1) " & SampleCodeColumn("s") &
                    " FROM dbo.TblLabSpecimenService link WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblLabSpecimen s WITH(UPDLOCK,HOLDLOCK) ON s.IDNumber=link.SpecimenID WHERE link.MedicalServiceID=@service AND ISNULL(link.Del,0)=0 AND ISNULL(s.Del,0)=0 AND s.SpecimenStatus<>N'Rejected'")
                    Add(serviceCommand, "@service", SqlDbType.UniqueIdentifier, actual.MedicalServiceID, 0)
                    Dim linkedSample = serviceCommand.ExecuteScalar()
                    If linkedSample IsNot Nothing AndAlso Not Convert.IsDBNull(linkedSample) Then
                        Throw New InvalidOperationException("وصلت قيم الجهاز على الأنبوب " & SampleCodeOfRow(specimen) & " لكن تحليل " & actual.ItemName & " مربوط بالأنبوب " & Convert.ToString(linkedSample, CultureInfo.InvariantCulture) & "؛ انقله من نافذة «الأنابيب» أو أدخل النتيجة يدويًا.")
                    End If
                End Using
                ' The link row is written, then an event with the same status before and after
                ' records that a device message caused the link. The event text carries the tube's
                ' accession text and the message number.
                LinkServiceRow(connection, tx, draft.SpecimenID, actual.MedicalServiceID, user)
                MedicalServiceExecutionService.EventRow(connection, tx, actual.MedicalServiceID, "SpecimenLinkedByDevice",
                        actual.Status, actual.Status, S(specimen, "AccessionText") & " | رسالة جهاز " & pendingSpecimenId.ToString(CultureInfo.InvariantCulture),
                        actual.Documentation, actual.LabResult, actual.LabMahlolNo, user, 0L)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the unsaved structured result draft owned by the same authorized user.
    ''' </summary>
    Public Shared Function ReadDraft(context As MedicalServiceContext, user As Long) As LabResultDraft
        ' Returns Nothing when the calling user has no draft for this service, even if another
        ' user has one. This path authorizes with the "Document" action, while the read-only
        ' helpers below use "Read".
        If context Is Nothing Then Throw New ArgumentNullException(NameOf(context))
        Using connection = OpenReady(context.ConnectionString)
            Dim actual = MedicalServiceExecutionService.ReadContext(connection, Nothing, context.MedicalServiceID)
            MedicalServiceExecutionService.CheckGate(connection, Nothing, actual.FatoraID, actual.DocumentType)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, actual.EiadaNo, "Document", actual.SourceEncounterID, actual.SickNo, False)
            ' Authorization runs on the identity stored in the database. This comparison then
            ' rejects a caller whose context names a different patient or clinic, or a service
            ' that is not a lab service.
            If actual.SickNo <> context.SickNo OrElse actual.EiadaNo <> context.EiadaNo OrElse Not actual.IsLab Then Throw New UnauthorizedAccessException("طلب المختبر تغير أو خارج صلاحياتك.")
            Using command = Cmd(connection, Nothing, "SELECT r.IDNumber,r.SpecimenID,r.TestDate,ISNULL(r.Method,N'') Method,ISNULL(r.NarrativeResult,N'') NarrativeResult " &
                "FROM dbo.TblLabResultReport r WHERE r.MedicalServiceID=@service AND r.ReportStatus=N'Draft' AND r.EnteredBy=@user")
                Add(command, "@service", SqlDbType.UniqueIdentifier, actual.MedicalServiceID, 0)
                Add(command, "@user", SqlDbType.BigInt, user, 0)
                Dim rows = ReadTable(command)
                If rows.Rows.Count = 0 Then Return Nothing
                ' Only the first matching draft row is used.
                Dim row = rows.Rows(0)
                Dim draft As New LabResultDraft With {
                    .SpecimenID = N(row, "SpecimenID"),
                    .TestDate = CDate(row("TestDate")),
                    .Method = S(row, "Method"),
                    .NarrativeResult = S(row, "NarrativeResult")
                }
                ' Rows come back in display order, with IDNumber breaking ties. Missing unit,
                ' profile and reagent lot values become an empty string or 0 through ISNULL.
                Using valueCommand = Cmd(connection, Nothing, "SELECT FieldKey,ValueText,ExpectedText,ReferenceIsOverride,ISNULL(UnitLabel,N'') UnitLabel,ISNULL(ProfileID,0) ProfileID,ISNULL(ReagentLotID,0) ReagentLotID " &
                    "FROM dbo.TblLabResultValue WHERE ReportID=@report ORDER BY DisplayOrder,IDNumber")
                    Add(valueCommand, "@report", SqlDbType.BigInt, N(row, "IDNumber"), 0)
                    For Each value As DataRow In ReadTable(valueCommand).Rows
                        ' The four dictionaries are keyed by FieldKey, so if two value rows share
                        ' a key the later row in display order overwrites the earlier one.
                        draft.Values(S(value, "FieldKey")) = S(value, "ValueText")
                        draft.Units(S(value, "FieldKey")) = S(value, "UnitLabel")
                        draft.Profiles(S(value, "FieldKey")) = N(value, "ProfileID")
                        draft.ReagentLots(S(value, "FieldKey")) = N(value, "ReagentLotID")
                        ReadReferenceOverride(value, draft)
                    Next
                End Using
                Return draft
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Reads the exact template frozen on the current authorized result/draft for editing
    ''' </summary>
    Public Shared Function ReadTemplateForEdit(context As MedicalServiceContext, user As Long) As LabTemplateDefinition
        ' Uses the template frozen on a report, so a later change to the item's template does not
        ' change the fields of a result that already exists.
        If context Is Nothing Then Throw New ArgumentNullException(NameOf(context))
        Using connection = OpenReady(context.ConnectionString)
            Dim actual = MedicalServiceExecutionService.ReadContext(connection, Nothing, context.MedicalServiceID)
            MedicalServiceExecutionService.CheckGate(connection, Nothing, actual.FatoraID, actual.DocumentType)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, actual.EiadaNo, "Read", actual.SourceEncounterID, actual.SickNo, False)
            If Not actual.IsLab OrElse actual.SickNo <> context.SickNo OrElse actual.EiadaNo <> context.EiadaNo OrElse actual.FatoraID <> context.FatoraID Then
                Throw New UnauthorizedAccessException("هوية التحليل لا تطابق الطلب.")
            End If

            ' A draft entered by another user is ignored here. The current published report is
            ' used instead, and the item's live template only when no report exists.
            Dim draft = FindDraft(connection, Nothing, actual.MedicalServiceID)
            If draft IsNot Nothing AndAlso N(draft, "EnteredBy") = user Then
                Return LabResultTemplates.ResolveTemplateForReport(connection, Nothing, N(draft, "IDNumber"))
            End If
            Dim result = FindCurrent(connection, Nothing, actual.MedicalServiceID)
            If result IsNot Nothing Then
                Return LabResultTemplates.ResolveTemplateForReport(connection, Nothing, N(result, "IDNumber"))
            End If
            Return LabResultTemplates.ResolveTemplateForItem(connection, Nothing, actual.ItemID)
        End Using
    End Function

    ''' <summary>
    ''' Convenience overload with no unit choices, so each field falls back to its template unit and
    ''' no profile is used.
    ''' </summary>
    Public Shared Function ReadExpectedForEdit(context As MedicalServiceContext, testDate As Date, method As String, user As Long) As Dictionary(Of String, String)
        Return ReadExpectedForUnits(context, testDate, method, user, Nothing)
    End Function

    ''' <summary>
    ''' Overload with no selected profiles, so every field uses the unit-based reference lookup.
    ''' </summary>
    Public Shared Function ReadExpectedForUnits(context As MedicalServiceContext, testDate As Date, method As String, user As Long, units As IDictionary(Of String, String)) As Dictionary(Of String, String)
        Return ReadExpectedForProfiles(context, testDate, method, user, units, Nothing)
    End Function

    ''' <summary>
    ''' Reads the expected ranges of each template field: from the selected measurement
    ''' profile when its unit matches, otherwise by unit with the patient's sex, age,
    ''' method and test date
    ''' </summary>
    Public Shared Function ReadExpectedForProfiles(context As MedicalServiceContext, testDate As Date, method As String, user As Long, units As IDictionary(Of String, String), profiles As IDictionary(Of String, Long)) As Dictionary(Of String, String)
        ' Performs the same authorization and identity checks as ReadTemplateForEdit, then
        ' resolves the template itself on the same connection.
        If context Is Nothing Then Throw New ArgumentNullException(NameOf(context))
        Using connection = OpenReady(context.ConnectionString)
            Dim actual = MedicalServiceExecutionService.ReadContext(connection, Nothing, context.MedicalServiceID)
            MedicalServiceExecutionService.CheckGate(connection, Nothing, actual.FatoraID, actual.DocumentType)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, actual.EiadaNo, "Read", actual.SourceEncounterID, actual.SickNo, False)
            If Not actual.IsLab OrElse actual.SickNo <> context.SickNo OrElse actual.EiadaNo <> context.EiadaNo OrElse actual.FatoraID <> context.FatoraID Then
                Throw New UnauthorizedAccessException("هوية التحليل لا تطابق الطلب.")
            End If
            ' المراجع تعتمد قالب النتيجة المثبت؛ وإلا فإن تغيّر النموذج لاحقًا يُكسر المسودة
            Dim draft = FindDraft(connection, Nothing, actual.MedicalServiceID)
            Dim result = FindCurrent(connection, Nothing, actual.MedicalServiceID)
            Dim template As LabTemplateDefinition
            ' The resolution order is the same as in ReadTemplateForEdit: the user's own draft
            ' first, then the current report, then the item's template.
            If draft IsNot Nothing AndAlso N(draft, "EnteredBy") = user Then
                template = LabResultTemplates.ResolveTemplateForReport(connection, Nothing, N(draft, "IDNumber"))
            ElseIf result IsNot Nothing Then
                template = LabResultTemplates.ResolveTemplateForReport(connection, Nothing, N(result, "IDNumber"))
            Else
                template = LabResultTemplates.ResolveTemplateForItem(connection, Nothing, actual.ItemID)
            End If
            ' A missing BirthDate is passed on as Nothing. Age is computed at the test date, not
            ' today, in whole years for unit-based ranges and in days for profile ranges.
            Dim patient = PatientDetails(connection, Nothing, actual.SickNo)
            Dim birthDate As Date? = If(patient.IsNull("BirthDate"), CType(Nothing, Date?), CDate(patient("BirthDate")))
            Dim ageYears = AgeAt(birthDate, testDate)
            Dim ageDays = AgeDaysAt(birthDate, testDate)
            Dim patientSex = SexCode(S(patient, "Sex"))
            ' Keys are compared ordinally, so FieldKey is case-sensitive. Add throws if the
            ' template has two fields with the same key.
            Dim ranges As New Dictionary(Of String, String)(StringComparer.Ordinal)
            For Each field In template.Fields
                Dim selectedUnit As String = Nothing
                ' The caller's unit choice for a field wins. A field absent from the dictionary,
                ' or a call with no dictionary, uses the template's unit.
                If units Is Nothing OrElse Not units.TryGetValue(field.FieldKey, selectedUnit) Then
                    selectedUnit = field.UnitLabel
                End If
                ' A selected profile ID of 0 or below means no profile, and the unit-based
                ' reference lookup is used.
                Dim profileId = If(profiles Is Nothing, 0L, SelectedId(profiles, field.FieldKey))
                If profileId > 0 Then
                    Dim selectedProfile = ProfileRow(connection, Nothing, field, profileId, actual.EiadaNo)
                    ' A profile's ranges only apply in the profile's own unit. For example, a
                    ' field switched to "mmol/L" with a "mg/dL" profile gets an empty range
                    ' instead of a wrong one. A Nothing unit is compared as an empty string.
                    If Not String.Equals(If(selectedUnit, ""), S(selectedProfile, "UnitLabel"), StringComparison.Ordinal) Then
                        ranges.Add(field.FieldKey, "")
                        Continue For
                    End If
                    ' Profile references are chosen by sex, age in days and test date. Having no
                    ' matching reference row gives an empty range.
                    Dim reference = ProfileReference(connection, Nothing, profileId, patientSex, ageDays, testDate)
                    ranges.Add(field.FieldKey, If(reference Is Nothing, "", S(reference, "ExpectedText")))
                Else
                    ' The fallback lookup uses sex, age in years, method and unit, and a Nothing
                    ' result becomes an empty string.
                    ranges.Add(field.FieldKey, If(ReferenceForUnit(connection, Nothing, field, patientSex, ageYears, method, If(selectedUnit, "")), ""))
                End If
            Next
            Return ranges
        End Using
    End Function

    ''' <summary>
    ''' Returns approved measurement profiles for the exact current template field.
    ''' </summary>
    Public Shared Function ReadAssayProfiles(context As MedicalServiceContext, fieldId As Long, user As Long) As DataTable
        ' Before returning profiles, it checks that the requested field ID belongs to the template
        ' the user is editing.
        If context Is Nothing Then Throw New ArgumentNullException(NameOf(context))
        ' ReadTemplateForEdit opens its own connection and runs the full authorization on its own,
        ' so this method authorizes twice on two connections.
        If Not ReadTemplateForEdit(context, user).Fields.Any(Function(field) field.IDNumber = fieldId) Then
            Throw New UnauthorizedAccessException("الحقل لا يتبع تحليل المريض.")
        End If
        Using connection = OpenReady(context.ConnectionString)
            Dim actual = MedicalServiceExecutionService.ReadContext(connection, Nothing, context.MedicalServiceID)
            MedicalServiceExecutionService.CheckGate(connection, Nothing, actual.FatoraID, actual.DocumentType)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, actual.EiadaNo, "Read", actual.SourceEncounterID, actual.SickNo, False)
            If actual.SickNo <> context.SickNo OrElse actual.EiadaNo <> context.EiadaNo OrElse actual.FatoraID <> context.FatoraID Then
                Throw New UnauthorizedAccessException("هوية التحليل لا تطابق الطلب.")
            End If
            ' Only active, undeleted profiles for the field are returned. A profile with no
            ' instrument is always eligible, and a profile with an instrument needs that
            ' instrument to be active, undeleted and in the request's clinic. Results are sorted
            ' by profile name, then ID.
            Using command = Cmd(connection, Nothing, "SELECT p.IDNumber,p.ProfileName,p.MethodName,ISNULL(p.UnitLabel,N'') UnitLabel,ISNULL(i.InstrumentName,N'يدوي') InstrumentName " &
                "FROM dbo.TblLabAssayProfile p LEFT JOIN dbo.TblLabInstrument i ON i.IDNumber=p.InstrumentID " &
                "WHERE p.TemplateFieldID=@field AND p.IsActive=1 AND p.Del=0 " &
                "AND (p.InstrumentID IS NULL OR (i.IsActive=1 AND i.Del=0 AND i.EiadaNo=@clinic)) ORDER BY p.ProfileName,p.IDNumber")
                Add(command, "@field", SqlDbType.BigInt, fieldId, 0)
                Add(command, "@clinic", SqlDbType.BigInt, actual.EiadaNo, 0)
                Return ReadTable(command)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the active reagent lots of an authorized profile for the request's clinic
    ''' </summary>
    Public Shared Function ReadAssayLots(context As MedicalServiceContext, profileId As Long, user As Long) As DataTable
        ' The profile must belong to a field of the template resolved for editing before any of
        ' its lots are listed.
        If context Is Nothing Then Throw New ArgumentNullException(NameOf(context))
        Dim template = ReadTemplateForEdit(context, user)
        Using connection = OpenReady(context.ConnectionString)
            Dim actual = MedicalServiceExecutionService.ReadContext(connection, Nothing, context.MedicalServiceID)
            MedicalServiceExecutionService.CheckGate(connection, Nothing, actual.FatoraID, actual.DocumentType)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, actual.EiadaNo, "Read", actual.SourceEncounterID, actual.SickNo, False)
            If actual.SickNo <> context.SickNo OrElse actual.EiadaNo <> context.EiadaNo OrElse actual.FatoraID <> context.FatoraID Then
                Throw New UnauthorizedAccessException("هوية التحليل لا تطابق الطلب.")
            End If
            ' The profile ID is checked against the resolved template's fields before lots are
            ' read.
            Using checkCommand = Cmd(connection, Nothing, "SELECT TemplateFieldID FROM dbo.TblLabAssayProfile WHERE IDNumber=@profile AND Del=0")
                Add(checkCommand, "@profile", SqlDbType.BigInt, profileId, 0)
                Dim fieldId = checkCommand.ExecuteScalar()
                ' A missing or deleted profile gives Nothing and is refused the same way as a
                ' profile whose field is not in the template.
                If fieldId Is Nothing OrElse Not template.Fields.Any(Function(field) field.IDNumber = Convert.ToInt64(fieldId, CultureInfo.InvariantCulture)) Then
                    Throw New UnauthorizedAccessException("طريقة القياس لا تتبع تحليل المريض.")
                End If
            End Using
            ' The same active and clinic rules apply to the profile and its instrument as in
            ' ReadAssayProfiles. Lots are sorted by latest expiry first, then newest ID.
            Using command = Cmd(connection, Nothing, "SELECT l.IDNumber,l.ReagentName,l.LotNumber,l.ExpiryDate " &
                "FROM dbo.TblLabReagentLot l JOIN dbo.TblLabAssayProfile p ON p.IDNumber=l.ProfileID LEFT JOIN dbo.TblLabInstrument i ON i.IDNumber=p.InstrumentID " &
                "WHERE l.ProfileID=@profile AND l.IsActive=1 AND l.Del=0 AND p.IsActive=1 AND p.Del=0 " &
                "AND (p.InstrumentID IS NULL OR (i.IsActive=1 AND i.Del=0 AND i.EiadaNo=@clinic)) ORDER BY l.ExpiryDate DESC,l.IDNumber DESC")
                Add(command, "@profile", SqlDbType.BigInt, profileId, 0)
                Add(command, "@clinic", SqlDbType.BigInt, actual.EiadaNo, 0)
                Return ReadTable(command)
            End Using
        End Using
    End Function

    ' ── Corrections ─

    ''' <summary>
    ''' Copies a published current result into a new editable draft report without erasing the original
    ''' </summary>
    Public Shared Function CreateCorrection(context As MedicalServiceContext, reason As String, user As Long) As LabResultDraft
        ' The published report stays Current. The correction is a new Draft report that points
        ' back to it through CorrectedFromID, with PublishedAt left empty.
        If context Is Nothing Then Throw New ArgumentNullException(NameOf(context))
        ' The 500-character limit is checked on the cleaned reason, which matches the size of the
        ' reason parameter below.
        reason = CleanCorrectionReason(reason)
        If reason.Length > 500 Then
            Throw New ArgumentException("سبب التصحيح طويل جداً.")
        End If
        ' All writes share one transaction. If anything throws before Commit, disposing the
        ' uncommitted transaction rolls back the new report, the copied values and the event
        ' together.
        Using connection = OpenReady(context.ConnectionString), tx = connection.BeginTransaction()
            Dim actual = MedicalServiceExecutionService.ValidateLabContext(connection, tx, context, user, True)
            Dim source = FindCurrent(connection, tx, actual.MedicalServiceID)
            ' A correction needs both a current report and a service whose status is Completed.
            If source Is Nothing OrElse actual.Status <> "Completed" Then Throw New InvalidOperationException("لا توجد نتيجة منشورة يمكن تصحيحها.")
            ' Any existing draft blocks a new correction, whoever entered it, so a service has at
            ' most one open draft from this path.
            If FindDraft(connection, tx, actual.MedicalServiceID) IsNot Nothing Then Throw New InvalidOperationException("أكمل المسودة الحالية أو راجعها قبل بدء تصحيح آخر.")

            Dim reportId As Long
            ' Specimen, template, accession text, test date, method and narrative are copied from
            ' the source report. NULL template, method and narrative values stay NULL. The current
            ' user is recorded as the one who entered it, and OUTPUT returns the new report ID.
            Using command = Cmd(connection, tx, "INSERT dbo.TblLabResultReport(MedicalServiceID,SpecimenID,TemplateID,RevisionNo,CorrectedFromID,CorrectionReason,ReportStatus,AccessionText,TestDate,Method,EnteredBy,PublishedAt,NarrativeResult,SaveUser,SaveDate,SaveTime,Del) " &
                "OUTPUT INSERTED.IDNumber VALUES(@service,@specimen,@template,0,@previous,@reason,N'Draft',@accession,@date,@method,@user,NULL,@narrative,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)")
                Add(command, "@service", SqlDbType.UniqueIdentifier, actual.MedicalServiceID, 0)
                Add(command, "@specimen", SqlDbType.BigInt, N(source, "SpecimenID"), 0)
                Add(command, "@template", SqlDbType.BigInt, If(source.IsNull("TemplateID"), DBNull.Value, source("TemplateID")), 0)
                Add(command, "@previous", SqlDbType.BigInt, N(source, "IDNumber"), 0)
                Add(command, "@reason", SqlDbType.NVarChar, reason.Trim(), 500)
                Add(command, "@accession", SqlDbType.NVarChar, S(source, "AccessionText"), 50)
                Add(command, "@date", SqlDbType.Date, CDate(source("TestDate")), 0)
                Add(command, "@method", SqlDbType.NVarChar, If(source.IsNull("Method"), DBNull.Value, source("Method")), 100)
                Add(command, "@user", SqlDbType.BigInt, user, 0)
                Add(command, "@narrative", SqlDbType.NVarChar, If(source.IsNull("NarrativeResult"), DBNull.Value, source("NarrativeResult")), -1)
                reportId = Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
            End Using
            ' Every value row of the source report is copied in one INSERT…SELECT, including
            ' profile, reagent lot, flags and reference-override details. Only the save stamps
            ' change to the current user and time.
            Using command = Cmd(connection, tx, "INSERT dbo.TblLabResultValue(ReportID,TemplateFieldID,FieldKey,FieldLabel,FieldKind,IsRequired,ConfigOptions,GroupName,UnitLabel,ValueText,ExpectedText,DisplayOrder,ProfileID,ReagentLotID,InstrumentName,MethodName,ReagentLotName,ResultFlag,ReferenceIsOverride,ReferenceOriginalText,ReferenceEditedBy,ReferenceEditedAt,SaveUser,SaveDate,SaveTime,Del) " &
                "SELECT @draft,TemplateFieldID,FieldKey,FieldLabel,FieldKind,IsRequired,ConfigOptions,GroupName,UnitLabel,ValueText,ExpectedText,DisplayOrder,ProfileID,ReagentLotID,InstrumentName,MethodName,ReagentLotName,ResultFlag,ReferenceIsOverride,ReferenceOriginalText,ReferenceEditedBy,ReferenceEditedAt,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0 FROM dbo.TblLabResultValue WHERE ReportID=@source")
                Add(command, "@draft", SqlDbType.BigInt, reportId, 0)
                Add(command, "@source", SqlDbType.BigInt, N(source, "IDNumber"), 0)
                Add(command, "@user", SqlDbType.BigInt, user, 0)
                command.ExecuteNonQuery()
            End Using
            ' The returned draft is rebuilt from the rows just copied, read inside the same
            ' transaction, in the same shape as ReadDraft produces.
            Dim draft As New LabResultDraft With {.SpecimenID = N(source, "SpecimenID"), .TestDate = CDate(source("TestDate")), .Method = S(source, "Method"), .NarrativeResult = S(source, "NarrativeResult")}
            Using command = Cmd(connection, tx, "SELECT FieldKey,ValueText,ExpectedText,ReferenceIsOverride,ISNULL(UnitLabel,N'') UnitLabel,ISNULL(ProfileID,0) ProfileID,ISNULL(ReagentLotID,0) ReagentLotID FROM dbo.TblLabResultValue WHERE ReportID=@report ORDER BY DisplayOrder,IDNumber")
                Add(command, "@report", SqlDbType.BigInt, reportId, 0)
                For Each value As DataRow In ReadTable(command).Rows
                    draft.Values(S(value, "FieldKey")) = S(value, "ValueText")
                    draft.Units(S(value, "FieldKey")) = S(value, "UnitLabel")
                    draft.Profiles(S(value, "FieldKey")) = N(value, "ProfileID")
                    draft.ReagentLots(S(value, "FieldKey")) = N(value, "ReagentLotID")
                    ReadReferenceOverride(value, draft)
                Next
            End Using
            ' The start of the correction is recorded with the trimmed reason and an unchanged
            ' status. Commit comes last, so the draft and its event are saved together or not at
            ' all.
            MedicalServiceExecutionService.EventRow(connection, tx, actual.MedicalServiceID, "LabCorrectionStarted", actual.Status, actual.Status, reason.Trim(), "", "", 0L, user, 0L)
            tx.Commit()
            Return draft
        End Using
    End Function

    ''' <summary>
    ''' Returns the ID of the current published result report, or 0 when there is none
    ''' </summary>
    Public Shared Function ReadCurrentReportId(context As MedicalServiceContext, user As Long) As Long
        ' Authorizes with the "Read" action and checks the stored identity against the caller's
        ' context before looking up the report.
        If context Is Nothing Then Throw New ArgumentNullException(NameOf(context))
        Using connection = OpenReady(context.ConnectionString)
            Dim actual = MedicalServiceExecutionService.ReadContext(connection, Nothing, context.MedicalServiceID)
            MedicalServiceExecutionService.CheckGate(connection, Nothing, actual.FatoraID, actual.DocumentType)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, actual.EiadaNo, "Read", actual.SourceEncounterID, actual.SickNo, False)
            If actual.SickNo <> context.SickNo OrElse actual.EiadaNo <> context.EiadaNo OrElse actual.FatoraID <> context.FatoraID Then
                Throw New UnauthorizedAccessException("هوية نتيجة المختبر لا تطابق الطلب.")
            End If
            Using command = Cmd(connection, Nothing, "SELECT IDNumber FROM dbo.TblLabResultReport WHERE MedicalServiceID=@service AND ReportStatus=N'Current'")
                Add(command, "@service", SqlDbType.UniqueIdentifier, actual.MedicalServiceID, 0)
                Dim value = command.ExecuteScalar()
                ' No current report, or a NULL ID, gives 0. If several rows were Current,
                ' ExecuteScalar would return the first row's ID.
                Return If(value Is Nothing OrElse Convert.IsDBNull(value), 0L, Convert.ToInt64(value, CultureInfo.InvariantCulture))
            End Using
        End Using
    End Function

End Class
