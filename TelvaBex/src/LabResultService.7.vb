' Publishes a lab result for one medical service on a caller-supplied connection and transaction.
' It validates and authorizes the service, then makes sure a specimen is attached: it reuses a
' linked specimen, or an uncollected registered specimen of the same tube type on the same bill,
' or creates a new one. It checks the submitted draft against any current report and any stored
' draft row, removes the stored draft, supersedes the current report, and inserts a new Current
' report with one value row per template field. The result text is then mirrored onto the service
' execution row and usually the bill line. Failed checks throw instead of returning, and commit or
' rollback is left to the caller.
Imports System.Data.SqlClient

Partial Public NotInheritable Class LabResultService

    ''' <summary>
    ''' Returns the IDNumber of the inserted report. The steps below must keep this order: the
    ''' specimen must be settled before VerifySpecimen, and the old draft and current report must be
    ''' cleared before the new Current row is inserted.
    ''' </summary>
    Private Shared Function PublishInTransaction(connection As SqlConnection, tx As SqlTransaction, context As MedicalServiceContext, draft As LabResultDraft, user As Long) As Long
        Dim service As MedicalServiceContext = MedicalServiceExecutionService.ValidateLabContext(connection, tx, context, user, True)
        MedicalServiceExecutionService.Authorize(connection, tx, user, service.EiadaNo, "Complete", service.SourceEncounterID, service.SickNo, False)
        ' This runs before the lookups below, which are skipped entirely once draft.SpecimenID is
        ' non-zero.
        LinkDeviceSpecimen(connection, tx, service, draft, user)
        If draft IsNot Nothing AndAlso draft.SpecimenID = 0 Then
            ' UPDLOCK,HOLDLOCK keep the matched link and specimen rows locked until the
            ' transaction ends, so two publishes for the same service cannot both decide that no
            ' specimen exists. The newest non-rejected, non-deleted linked specimen wins.
            Using existing = Cmd(connection, tx, "SELECT TOP(1) s.IDNumber FROM dbo.TblLabSpecimenService link WITH(UPDLOCK,HOLDLOCK) JOIN dbo.TblLabSpecimen s WITH(UPDLOCK,HOLDLOCK) ON s.IDNumber=link.SpecimenID WHERE link.MedicalServiceID=@service AND ISNULL(link.Del,0)=0 AND ISNULL(s.Del,0)=0 AND s.SpecimenStatus<>N'Rejected' ORDER BY s.IDNumber DESC")
                Add(existing, "@service", SqlDbType.UniqueIdentifier, service.MedicalServiceID, 0)
                Dim found As Object = existing.ExecuteScalar()
                ' ExecuteScalar gives Nothing when no row matches, which leaves SpecimenID at 0
                ' and moves on to the reuse search.
                draft.SpecimenID = If(found Is Nothing, 0, Convert.ToInt64(found, Globalization.CultureInfo.InvariantCulture))
            End Using
            If draft.SpecimenID = 0 Then
                Dim requestedTubeNo As String = Nothing
                ' The tube type is used both to match a reusable specimen and, failing that, to
                ' create one; requestedTubeNo travels with it into CreateSpecimenInTransaction.
                Dim requestedTubeType As Long = LabTubeTypeService.TemplateTubeType(connection, tx, service.ItemID, requestedTubeNo)
                ' A specimen can be reused only if it matches bill, document type, patient and
                ' clinic, is still Registered, is not yet collected and has the same tube type. A
                ' NULL TubeTypeID counts as 0, so requestedTubeType 0 matches untyped specimens. A
                ' specimen is excluded if this service had a link to it that was later deleted.
                Using reusable = Cmd(connection, tx, "SELECT TOP(1) s.IDNumber FROM dbo.TblLabSpecimen s WITH(UPDLOCK,HOLDLOCK) WHERE s.FatoraID=@bill AND s.DocumentType=@type AND s.SickNo=@sick AND s.EiadaNo=@clinic AND s.SpecimenStatus=N'Registered' AND s.CollectedAt IS NULL AND ISNULL(s.Del,0)=0 AND ISNULL(s.TubeTypeID,0)=@tubeType AND NOT EXISTS(SELECT 1 FROM dbo.TblLabSpecimenService d WHERE d.SpecimenID=s.IDNumber AND d.MedicalServiceID=@service AND ISNULL(d.Del,0)<>0) ORDER BY s.IDNumber DESC")
                    Add(reusable, "@bill", SqlDbType.BigInt, service.FatoraID, 0)
                    Add(reusable, "@type", SqlDbType.BigInt, service.DocumentType, 0)
                    Add(reusable, "@sick", SqlDbType.BigInt, service.SickNo, 0)
                    Add(reusable, "@clinic", SqlDbType.BigInt, service.EiadaNo, 0)
                    Add(reusable, "@service", SqlDbType.UniqueIdentifier, service.MedicalServiceID, 0)
                    Add(reusable, "@tubeType", SqlDbType.BigInt, requestedTubeType, 0)
                    Dim found As Object = reusable.ExecuteScalar()
                    If found IsNot Nothing AndAlso found IsNot DBNull.Value Then
                        draft.SpecimenID = Convert.ToInt64(found, Globalization.CultureInfo.InvariantCulture)
                        LinkServiceRow(connection, tx, draft.SpecimenID, service.MedicalServiceID, user)
                        Dim accession As String = S(ReadSpecimen(connection, tx, draft.SpecimenID, False), "AccessionText")
                        ' Old and new status are both service.Status, so this event records the
                        ' accession without moving the service forward.
                        MedicalServiceExecutionService.EventRow(connection, tx, service.MedicalServiceID, "SpecimenAccessioned", service.Status, service.Status, accession, service.Documentation, service.LabResult, service.LabMahlolNo, user, 0)
                    End If
                End Using
                ' As a last resort, a fresh specimen is created and linked to this single service.
                If draft.SpecimenID = 0 Then draft.SpecimenID = CreateSpecimenInTransaction(connection, tx, service, New List(Of Guid)() From {service.MedicalServiceID}, user, False, requestedTubeType, requestedTubeNo).IDNumber
            End If
        End If
        Dim current As DataRow = FindCurrent(connection, tx, service.MedicalServiceID)
        Dim draftRow As DataRow = FindDraft(connection, tx, service.MedicalServiceID)
        ' A service that is already Completed but has no Current report cannot get a first report
        ' through this path.
        If service.Status = "Completed" AndAlso current Is Nothing Then Throw New InvalidOperationException("الخدمة أُنجزت قديماً؛ لا يمكن إنشاء نتيجة جديدة دون مراجعة السجل.")
        ' A stored draft can be published only by the user who entered it.
        If draftRow IsNot Nothing AndAlso N(draftRow, "EnteredBy") <> user Then Throw New UnauthorizedAccessException("مسودة النتيجة تعود لمستخدم آخر.")
        ' This covers a correction submitted directly as a draft object while a Current report
        ' exists and no draft row was saved. Its reason then comes from draft.CorrectionReason
        ' rather than from a stored row.
        Dim reportDraftWithoutForm As Boolean = current IsNot Nothing AndAlso draftRow Is Nothing AndAlso draft IsNot Nothing
        ' Otherwise, replacing a Current report needs a stored draft whose CorrectedFromID names
        ' that report and whose reason is not blank. For example, current IDNumber 41 with a draft
        ' CorrectedFromID of 40 throws.
        If current IsNot Nothing AndAlso Not reportDraftWithoutForm AndAlso (draftRow Is Nothing OrElse draftRow.IsNull("CorrectedFromID") OrElse N(draftRow, "CorrectedFromID") <> N(current, "IDNumber") OrElse String.IsNullOrWhiteSpace(S(draftRow, "CorrectionReason"))) Then Throw New InvalidOperationException("ابدأ تصحيحاً بسبب موثق قبل إعادة نشر النتيجة.")
        ' The template comes from the stored draft, else from the current report for a direct
        ' correction, else from the service item for a first publish.
        Dim template As LabTemplateDefinition = If(draftRow IsNot Nothing, LabResultTemplates.ResolveTemplateForReport(connection, tx, N(draftRow, "IDNumber")), If(reportDraftWithoutForm, LabResultTemplates.ResolveTemplateForReport(connection, tx, N(current, "IDNumber")), LabResultTemplates.ResolveTemplateForItem(connection, tx, service.ItemID)))
        ' A fallback template for a draft saved against a real TemplateID means the item's
        ' template link changed after the draft was saved.
        If draftRow IsNot Nothing AndAlso template.IsFallback AndAlso N(draftRow, "TemplateID") > 0 Then Throw New InvalidOperationException("تغير ربط قالب التحليل منذ حفظ المسودة؛ راجع الإعدادات قبل النشر.")
        ValidateEntry(template, draft, True)
        Dim spec As LabSpecimenRecord = VerifySpecimen(connection, tx, service, draft.SpecimenID)
        Dim patient As DataRow = PatientDetails(connection, tx, service.SickNo)
        ' With no birth date both ages are Nothing. Years feed ReferenceForUnit, and days feed
        ' ProfileReference.
        Dim birthDate As Date? = If(patient.IsNull("BirthDate"), CType(Nothing, Date?), CDate(patient("BirthDate")))
        Dim ageYears As Integer? = AgeAt(birthDate, draft.TestDate)
        Dim ageDays As Integer? = AgeDaysAt(birthDate, draft.TestDate)
        Dim sexCode As String = LabResultService.SexCode(S(patient, "Sex"))
        ' The first publish is revision 1. A current RevisionNo of 2 makes the new report revision
        ' 3.
        Dim revision As Integer = If(current Is Nothing, 1, Convert.ToInt32(current("RevisionNo"), Globalization.CultureInfo.InvariantCulture) + 1)
        Dim previousId As Object = If(current Is Nothing, DBNull.Value, CType(N(current, "IDNumber"), Object))
        Dim correction As String = If(reportDraftWithoutForm, CleanCorrectionReason(draft.CorrectionReason), If(draftRow Is Nothing, Nothing, S(draftRow, "CorrectionReason")))
        Dim mirror As String = MirrorText(template, draft)
        If String.IsNullOrWhiteSpace(mirror) Then Throw New ArgumentException("لا يمكن نشر نتيجة بلا قيمة موثقة.")
        If draftRow IsNot Nothing Then
            ' The child value rows are removed before their report row.
            Using del = Cmd(connection, tx, "DELETE FROM dbo.TblLabResultValue WHERE ReportID=@report")
                Add(del, "@report", SqlDbType.BigInt, N(draftRow, "IDNumber"), 0)
                del.ExecuteNonQuery()
            End Using
            Using del = Cmd(connection, tx, "DELETE FROM dbo.TblLabResultReport WHERE IDNumber=@report AND ReportStatus=N'Draft'")
                Add(del, "@report", SqlDbType.BigInt, N(draftRow, "IDNumber"), 0)
                ' Only a row still in Draft status is deleted. Any count other than one means the
                ' draft changed or vanished underneath this transaction.
                If del.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException("تغيرت مسودة المختبر.")
            End Using
        End If
        If current IsNot Nothing Then
            ' The status filter makes the supersede fail with a concurrency error if another
            ' publish already replaced this report.
            Using sup = Cmd(connection, tx, "UPDATE dbo.TblLabResultReport SET ReportStatus=N'Superseded',EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE IDNumber=@report AND ReportStatus=N'Current'")
                Add(sup, "@report", SqlDbType.BigInt, N(current, "IDNumber"), 0)
                Add(sup, "@user", SqlDbType.BigInt, user, 0)
                If sup.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException("تغيرت النتيجة المنشورة.")
            End Using
        End If
        Dim reportId As Long
        ' OUTPUT INSERTED.IDNumber returns the new key through ExecuteScalar. PublishedAt is UTC,
        ' while the Save date and time use the server's local GETDATE.
        Using ins = Cmd(connection, tx, "INSERT dbo.TblLabResultReport(MedicalServiceID,SpecimenID,TemplateID,RevisionNo,CorrectedFromID,CorrectionReason,ReportStatus,AccessionText,TestDate,Method,EnteredBy,PublishedAt,NarrativeResult,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.IDNumber VALUES(@service,@specimen,@template,@revision,@previous,@reason,N'Current',@accession,@date,@method,@user,SYSUTCDATETIME(),@narrative,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)")
            Add(ins, "@service", SqlDbType.UniqueIdentifier, service.MedicalServiceID, 0)
            Add(ins, "@specimen", SqlDbType.BigInt, draft.SpecimenID, 0)
            ' Fallback templates have no stored definition, so TemplateID is saved as NULL.
            Add(ins, "@template", SqlDbType.BigInt, If(template.IsFallback, CType(DBNull.Value, Object), CType(template.IDNumber, Object)), 0)
            Add(ins, "@revision", SqlDbType.Int, revision, 0)
            Add(ins, "@previous", SqlDbType.BigInt, previousId, 0)
            Add(ins, "@reason", SqlDbType.NVarChar, If(Not String.IsNullOrWhiteSpace(correction), CType(correction, Object), DBNull.Value), 500)
            Add(ins, "@accession", SqlDbType.NVarChar, spec.AccessionText, 50)
            Add(ins, "@date", SqlDbType.Date, draft.TestDate.Date, 0)
            Add(ins, "@method", SqlDbType.NVarChar, If(Not String.IsNullOrWhiteSpace(draft.Method), CType(draft.Method, Object), DBNull.Value), 100)
            Add(ins, "@user", SqlDbType.BigInt, user, 0)
            Add(ins, "@narrative", SqlDbType.NVarChar, If(Not String.IsNullOrWhiteSpace(draft.NarrativeResult), CType(draft.NarrativeResult, Object), DBNull.Value), -1)
            reportId = Convert.ToInt64(ins.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
        End Using
        ' The snapshot needs the new reportId, so it runs after the insert.
        LabReportGroupService.Snapshot(connection, tx, reportId, service.ItemID, service.ItemName)
        ' Every template field gets a row, even one missing from draft.Values; raw then stays
        ' Nothing and is stored as NULL.
        For Each field As LabFieldDefinition In template.Fields
            Dim raw As String = Nothing
            draft.Values.TryGetValue(field.FieldKey, raw)
            Dim chosenUnit As String = EffectiveUnit(field, draft)
            Dim profileId As Long = SelectedId(draft.Profiles, field.FieldKey)
            Dim lotId As Long = SelectedId(draft.ReagentLots, field.FieldKey)
            Dim profile As DataRow = ProfileRow(connection, tx, field, profileId, service.EiadaNo)
            Dim lot As DataRow = LotRow(connection, tx, profileId, lotId, draft.TestDate)
            ' When a measuring profile is chosen, the effective unit must equal its UnitLabel
            ' exactly, including case.
            If profile IsNot Nothing AndAlso Not String.Equals(chosenUnit, S(profile, "UnitLabel"), StringComparison.Ordinal) Then Throw New ArgumentException("وحدة " & field.FieldLabel & " لا تطابق طريقة القياس المختارة.")
            Dim profileRef As DataRow = If(profile Is Nothing, Nothing, ProfileReference(connection, tx, profileId, sexCode, ageDays, draft.TestDate))
            ' Without a profile, the reference comes from unit, sex, age in years and method. With
            ' a profile, it comes from the profile's reference for sex and age in days, and
            ' becomes NULL when none matches.
            Dim expected As String = If(profile Is Nothing, ReferenceForUnit(connection, tx, field, sexCode, ageYears, draft.Method, chosenUnit), If(profileRef Is Nothing, Nothing, LabResultTemplates.CleanReferenceText(S(profileRef, "ExpectedText"))))
            Dim flag As String = PreviewFlag(raw, expected, profileRef)
            Using save = Cmd(connection, tx, "INSERT dbo.TblLabResultValue(ReportID,TemplateFieldID,FieldKey,FieldLabel,FieldKind,IsRequired,ConfigOptions,GroupName,UnitLabel,ValueText,ExpectedText,DisplayOrder,ProfileID,ReagentLotID,InstrumentName,MethodName,ReagentLotName,ResultFlag,SaveUser,SaveDate,SaveTime,Del) VALUES(@report,@field,@key,@label,@kind,@required,@options,@group,@unit,@value,@expected,@order,@profile,@lot,@instrument,@method,@lotName,@flag,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)")
                Add(save, "@report", SqlDbType.BigInt, reportId, 0)
                ' Fields whose IDNumber is 0 are stored without a TemplateFieldID link.
                Add(save, "@field", SqlDbType.BigInt, If(field.IDNumber = 0, CType(DBNull.Value, Object), CType(field.IDNumber, Object)), 0)
                Add(save, "@key", SqlDbType.NVarChar, field.FieldKey, 50)
                Add(save, "@label", SqlDbType.NVarChar, field.FieldLabel, 200)
                Add(save, "@kind", SqlDbType.NVarChar, field.FieldKind, 20)
                Add(save, "@required", SqlDbType.Bit, field.IsRequired, 0)
                Add(save, "@options", SqlDbType.NVarChar, If(Not String.IsNullOrWhiteSpace(field.ConfigOptions), CType(field.ConfigOptions, Object), DBNull.Value), -1)
                Add(save, "@group", SqlDbType.NVarChar, If(Not String.IsNullOrWhiteSpace(field.GroupName), CType(field.GroupName, Object), DBNull.Value), 200)
                Add(save, "@unit", SqlDbType.NVarChar, If(Not String.IsNullOrWhiteSpace(chosenUnit), CType(chosenUnit, Object), DBNull.Value), 50)
                Add(save, "@value", SqlDbType.NVarChar, If(Not String.IsNullOrWhiteSpace(raw), CType(raw, Object), DBNull.Value), -1)
                Add(save, "@expected", SqlDbType.NVarChar, If(expected Is Nothing, CType(DBNull.Value, Object), CType(expected, Object)), 500)
                Add(save, "@order", SqlDbType.Int, field.DisplayOrder, 0)
                Add(save, "@profile", SqlDbType.BigInt, If(profileId = 0, CType(DBNull.Value, Object), CType(profileId, Object)), 0)
                Add(save, "@lot", SqlDbType.BigInt, If(lotId = 0, CType(DBNull.Value, Object), CType(lotId, Object)), 0)
                Add(save, "@instrument", SqlDbType.NVarChar, If(profile Is Nothing, CType(DBNull.Value, Object), CType(S(profile, "InstrumentName"), Object)), 150)
                Add(save, "@method", SqlDbType.NVarChar, If(profile Is Nothing, CType(DBNull.Value, Object), CType(S(profile, "MethodName"), Object)), 100)
                ' The lot is stored as a readable "ReagentName / LotNumber" text alongside its ID.
                Add(save, "@lotName", SqlDbType.NVarChar, If(lot Is Nothing, CType(DBNull.Value, Object), CType(S(lot, "ReagentName") & " / " & S(lot, "LotNumber"), Object)), 250)
                Add(save, "@flag", SqlDbType.NVarChar, If(flag.Length = 0, CType(DBNull.Value, Object), CType(flag, Object)), 20)
                Add(save, "@user", SqlDbType.BigInt, user, 0)
                save.ExecuteNonQuery()
            End Using
            ' This is called once per field, after that field's value row exists, with the same
            ' expected text that was just saved.
            SaveReferenceOverride(connection, tx, reportId, field, draft, expected, user)
        Next
        ' The RowVersion match is optimistic concurrency: an edit to the service since
        ' ValidateLabContext read it, or a cancellation, leaves zero rows and throws.
        Using update = Cmd(connection, tx, "UPDATE dbo.TblMedicalServiceExecution SET Status=N'Completed',LabResult=@result,UpdatedAt=SYSUTCDATETIME(),UpdatedBy=@user WHERE MedicalServiceID=@service AND RowVersion=@version AND Status<>N'Cancelled'")
            Add(update, "@result", SqlDbType.NVarChar, mirror, -1)
            Add(update, "@user", SqlDbType.BigInt, user, 0)
            Add(update, "@service", SqlDbType.UniqueIdentifier, service.MedicalServiceID, 0)
            Add(update, "@version", SqlDbType.Timestamp, service.RowVersion, 8)
            If update.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException("تغيرت الخدمة أثناء نشر النتيجة.")
        End Using
        ' Document type 900001 skips the bill mirror. For any other type, exactly one visible bill
        ' line for this service must be updated.
        If service.DocumentType <> 900001 Then
            Using bill = Cmd(connection, tx, "UPDATE dbo.TblFatoraHaraka SET LabResult=@result WHERE MedicalServiceID=@service AND FatoraID=@bill AND DocumentType=@type AND HospitalInfo=N'fat_khedma' AND ISNULL(HideRow,0)=0")
                Add(bill, "@result", SqlDbType.NVarChar, mirror, -1)
                Add(bill, "@service", SqlDbType.UniqueIdentifier, service.MedicalServiceID, 0)
                Add(bill, "@bill", SqlDbType.BigInt, service.FatoraID, 0)
                Add(bill, "@type", SqlDbType.BigInt, service.DocumentType, 0)
                If bill.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException("سطر الفاتورة لا يطابق النتيجة المنشورة.")
            End Using
        End If
        ' A first publish is logged as LabPublished and a replacement as LabCorrected. The event
        ' carries an empty string when there is no correction reason.
        MedicalServiceExecutionService.EventRow(connection, tx, service.MedicalServiceID, If(current Is Nothing, "LabPublished", "LabCorrected"), service.Status, "Completed", If(correction, ""), service.Documentation, mirror, service.LabMahlolNo, user, 0)
        ' Device results are applied last, once the new reportId and its value rows exist.
        LabDeviceIngestService.ApplyInTransaction(connection, tx, service.MedicalServiceID, reportId, draft.DeviceResultIds, user)
        Return reportId
    End Function

    ''' <summary>
    ''' A soft-deleted link for the pair is restored rather than duplicated. A new link is inserted
    ''' only when nothing was restored.
    ''' </summary>
    Private Shared Sub LinkServiceRow(connection As SqlConnection, tx As SqlTransaction, specimenId As Long, serviceId As Guid, user As Long)
        Using restored = Cmd(connection, tx, "UPDATE dbo.TblLabSpecimenService SET Del=0,DeleteUser=NULL,DeleteDate=NULL,DeleteTime=NULL,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE SpecimenID=@specimen AND MedicalServiceID=@service AND ISNULL(Del,0)<>0")
            Add(restored, "@user", SqlDbType.BigInt, user, 0)
            Add(restored, "@specimen", SqlDbType.BigInt, specimenId, 0)
            Add(restored, "@service", SqlDbType.UniqueIdentifier, serviceId, 0)
            If restored.ExecuteNonQuery() > 0 Then Return
        End Using
        Using link = Cmd(connection, tx, "INSERT dbo.TblLabSpecimenService(SpecimenID,MedicalServiceID,SaveUser,SaveDate,SaveTime,Del) VALUES(@specimen,@service,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)")
            Add(link, "@specimen", SqlDbType.BigInt, specimenId, 0)
            Add(link, "@service", SqlDbType.UniqueIdentifier, serviceId, 0)
            Add(link, "@user", SqlDbType.BigInt, user, 0)
            link.ExecuteNonQuery()
        End Using
    End Sub

End Class
