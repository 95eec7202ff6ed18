' Saves and publishes lab result reports inside SQL Server transactions. SaveDraft validates the
' lab context, locks any Draft and Current report rows for the medical service, inserts or updates
' the Draft header, then has ReplaceDraftValues rewrite its per-field value rows and records an
' event before committing. Publish and PublishRequest wrap PublishInTransaction in a transaction,
' the latter for up to 100 services from one request and patient, and put each draft's SpecimenID
' back if anything throws. PatientDetails, SexCode, AgeAt and MirrorText supply a patient row, a
' normalized sex code, an age in whole years and a plain-text summary of entered values.
Imports System.Data.SqlClient
Partial Public NotInheritable Class LabResultService
    ''' <summary>
    ''' Deletes every value row of the report and then inserts one row per template field, so the
    ''' stored rows follow the template's field list rather than the draft's keys; a field absent
    ''' from the draft still gets a row with NULL ValueText. It relies on the caller's transaction,
    ''' so an exception thrown partway through the loop also undoes the delete.
    ''' </summary>
    Private Shared Sub ReplaceDraftValues(connection As SqlConnection, tx As SqlTransaction, reportId As Long, template As LabTemplateDefinition, draft As LabResultDraft, user As Long, clinicId As Long)
        Using remove = Cmd(connection, tx, "DELETE FROM dbo.TblLabResultValue WHERE ReportID=@report")
            Add(remove, "@report", SqlDbType.BigInt, reportId, 0)
            remove.ExecuteNonQuery()
        End Using
        For Each field In template.Fields
            Dim value As String = Nothing
            ' TryGetValue leaves value as Nothing when the key is missing; that Nothing is stored
            ' as DBNull further down.
            draft.Values.TryGetValue(field.FieldKey, value)
            Dim unit = EffectiveUnit(field, draft)
            Dim profileId = SelectedId(draft.Profiles, field.FieldKey)
            Dim lotId = SelectedId(draft.ReagentLots, field.FieldKey)
            Dim profile = ProfileRow(connection, tx, field, profileId, clinicId)
            ' The lot lookup is keyed by the chosen profile as well as the lot, and it also
            ' receives the draft's test date.
            Dim lot = LotRow(connection, tx, profileId, lotId, draft.TestDate)
            ' The comparison is ordinal, so units differing only in case, such as "mg/dL" against
            ' "mg/dl", are rejected. The unit is checked only when a profile row was found.
            If profile IsNot Nothing AndAlso Not String.Equals(unit, S(profile, "UnitLabel"), StringComparison.Ordinal) Then Throw New ArgumentException("وحدة " & field.FieldLabel & " لا تطابق طريقة القياس المختارة.")
            ' ExpectedText is always written as NULL here, and the save date and time come from
            ' the database server's clock.
            Using insert = Cmd(connection, tx, "INSERT dbo.TblLabResultValue(ReportID,TemplateFieldID,FieldKey,FieldLabel,FieldKind,IsRequired,ConfigOptions,GroupName,UnitLabel,ValueText,ExpectedText,DisplayOrder,ProfileID,ReagentLotID,InstrumentName,MethodName,ReagentLotName,SaveUser,SaveDate,SaveTime,Del) VALUES(@report,@field,@key,@label,@kind,@required,@options,@group,@unit,@value,NULL,@order,@profile,@lot,@instrument,@method,@lotName,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)")
                Add(insert, "@report", SqlDbType.BigInt, reportId, 0)
                ' A template field id of 0 is stored as NULL; profile and lot ids of 0 are treated
                ' the same way below.
                Add(insert, "@field", SqlDbType.BigInt, If(field.IDNumber = 0L, DBNull.Value, CType(field.IDNumber, Object)), 0)
                Add(insert, "@key", SqlDbType.NVarChar, field.FieldKey, 50)
                Add(insert, "@label", SqlDbType.NVarChar, field.FieldLabel, 200)
                Add(insert, "@kind", SqlDbType.NVarChar, field.FieldKind, 20)
                Add(insert, "@required", SqlDbType.Bit, field.IsRequired, 0)
                Add(insert, "@options", SqlDbType.NVarChar, If(String.IsNullOrWhiteSpace(field.ConfigOptions), CObj(DBNull.Value), field.ConfigOptions), -1)
                Add(insert, "@group", SqlDbType.NVarChar, If(String.IsNullOrWhiteSpace(field.GroupName), CObj(DBNull.Value), field.GroupName), 200)
                Add(insert, "@unit", SqlDbType.NVarChar, If(String.IsNullOrWhiteSpace(unit), CObj(DBNull.Value), unit), 50)
                Add(insert, "@value", SqlDbType.NVarChar, If(String.IsNullOrWhiteSpace(value), CObj(DBNull.Value), value), -1)
                Add(insert, "@order", SqlDbType.Int, field.DisplayOrder, 0)
                Add(insert, "@profile", SqlDbType.BigInt, If(profileId = 0, DBNull.Value, CType(profileId, Object)), 0)
                Add(insert, "@lot", SqlDbType.BigInt, If(lotId = 0, DBNull.Value, CType(lotId, Object)), 0)
                Add(insert, "@instrument", SqlDbType.NVarChar, If(profile IsNot Nothing, S(profile, "InstrumentName"), CObj(DBNull.Value)), 150)
                Add(insert, "@method", SqlDbType.NVarChar, If(profile IsNot Nothing, S(profile, "MethodName"), CObj(DBNull.Value)), 100)
                ' The stored lot name is built as reagent name, then " / ", then lot number.
                Add(insert, "@lotName", SqlDbType.NVarChar, If(lot IsNot Nothing, S(lot, "ReagentName") & " / " & S(lot, "LotNumber"), CObj(DBNull.Value)), 250)
                Add(insert, "@user", SqlDbType.BigInt, user, 0)
                insert.ExecuteNonQuery()
            End Using
            ' The reference override for each field is saved right after that field's value row,
            ' within the same transaction.
            SaveReferenceOverride(connection, tx, reportId, field, draft, Nothing, user)
        Next
    End Sub
    ''' <summary>
    ''' UPDLOCK with HOLDLOCK keeps the lock until the transaction ends. Two concurrent saves for
    ''' the same service therefore queue on this read instead of both seeing no draft and both
    ''' inserting one. The first matching row is returned, or Nothing if there is none.
    ''' </summary>
    Private Shared Function FindDraft(connection As SqlConnection, tx As SqlTransaction, serviceId As Guid) As DataRow
        Using command = Cmd(connection, tx, "SELECT * FROM dbo.TblLabResultReport WITH(UPDLOCK,HOLDLOCK) WHERE MedicalServiceID=@id AND ReportStatus=N'Draft'")
            Add(command, "@id", SqlDbType.UniqueIdentifier, serviceId, 0)
            Dim table = ReadTable(command)
            Return If(table.Rows.Count = 0, Nothing, table.Rows(0))
        End Using
    End Function
    ''' <summary>
    ''' Same locking read as FindDraft, for the published Current report of the service.
    ''' </summary>
    Private Shared Function FindCurrent(connection As SqlConnection, tx As SqlTransaction, serviceId As Guid) As DataRow
        Using command = Cmd(connection, tx, "SELECT * FROM dbo.TblLabResultReport WITH(UPDLOCK,HOLDLOCK) WHERE MedicalServiceID=@id AND ReportStatus=N'Current'")
            Add(command, "@id", SqlDbType.UniqueIdentifier, serviceId, 0)
            Dim table = ReadTable(command)
            Return If(table.Rows.Count = 0, Nothing, table.Rows(0))
        End Using
    End Function
    ''' <summary>
    ''' Runs every check before the first write, then writes the header and values in one
    ''' transaction.
    ''' </summary>
    Public Shared Sub SaveDraft(context As MedicalServiceContext, draft As LabResultDraft, user As Long)
        If context Is Nothing Then Throw New ArgumentNullException("context")
        Using connection = OpenReady(context.ConnectionString)
            Using tx = connection.BeginTransaction()
                Dim current = MedicalServiceExecutionService.ValidateLabContext(connection, tx, context, user, True)
                Dim currentReport = FindCurrent(connection, tx, current.MedicalServiceID)
                Dim row = FindDraft(connection, tx, current.MedicalServiceID)
                ' An existing draft resolves its template through its own report id, while a new
                ' draft resolves it through the service's item id.
                Dim template = If(row IsNot Nothing, LabResultTemplates.ResolveTemplateForReport(connection, tx, N(row, "IDNumber")), LabResultTemplates.ResolveTemplateForItem(connection, tx, current.ItemID))
                ValidateEntry(template, draft, False)
                Dim specimen = VerifySpecimen(connection, tx, current, draft.SpecimenID)
                ' Only the user recorded as EnteredBy may overwrite an existing draft.
                If row IsNot Nothing AndAlso N(row, "EnteredBy") <> user Then Throw New UnauthorizedAccessException("توجد مسودة محفوظة لمستخدم آخر.")
                ' Once a Current report exists, a Draft row must already be present before values
                ' can be saved. Without one, this path refuses to create a new draft.
                If currentReport IsNot Nothing AndAlso row Is Nothing Then Throw New InvalidOperationException("ابدأ تصحيحاً مع ذكر سببه قبل تعديل نتيجة منشورة.")
                Dim reportId As Long
                If row Is Nothing Then
                    ' A new draft starts at RevisionNo 0. OUTPUT INSERTED.IDNumber returns the new
                    ' key through ExecuteScalar, and a fallback template is stored as a NULL
                    ' TemplateID.
                    Using insert = Cmd(connection, tx, "INSERT dbo.TblLabResultReport(MedicalServiceID,SpecimenID,TemplateID,RevisionNo,ReportStatus,AccessionText,TestDate,Method,EnteredBy,PublishedAt,NarrativeResult,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.IDNumber VALUES(@service,@specimen,@template,0,N'Draft',@accession,@date,@method,@user,NULL,@narrative,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)")
                        Add(insert, "@service", SqlDbType.UniqueIdentifier, current.MedicalServiceID, 0)
                        Add(insert, "@specimen", SqlDbType.BigInt, draft.SpecimenID, 0)
                        Add(insert, "@template", SqlDbType.BigInt, If(template.IsFallback, CObj(DBNull.Value), template.IDNumber), 0)
                        Add(insert, "@accession", SqlDbType.NVarChar, specimen.AccessionText, 50)
                        Add(insert, "@date", SqlDbType.Date, draft.TestDate.Date, 0)
                        Add(insert, "@method", SqlDbType.NVarChar, If(String.IsNullOrWhiteSpace(draft.Method), CObj(DBNull.Value), draft.Method), 100)
                        Add(insert, "@user", SqlDbType.BigInt, user, 0)
                        Add(insert, "@narrative", SqlDbType.NVarChar, If(String.IsNullOrWhiteSpace(draft.NarrativeResult), CObj(DBNull.Value), draft.NarrativeResult), -1)
                        reportId = Convert.ToInt64(insert.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture)
                    End Using
                Else
                    reportId = N(row, "IDNumber")
                    Using update = Cmd(connection, tx, "UPDATE dbo.TblLabResultReport SET SpecimenID=@specimen,TemplateID=@template,AccessionText=@accession,TestDate=@date,Method=@method,NarrativeResult=@narrative,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE IDNumber=@id AND ReportStatus=N'Draft'")
                        Add(update, "@specimen", SqlDbType.BigInt, draft.SpecimenID, 0)
                        Add(update, "@template", SqlDbType.BigInt, If(template.IsFallback, CObj(DBNull.Value), template.IDNumber), 0)
                        Add(update, "@accession", SqlDbType.NVarChar, specimen.AccessionText, 50)
                        Add(update, "@date", SqlDbType.Date, draft.TestDate.Date, 0)
                        Add(update, "@method", SqlDbType.NVarChar, If(String.IsNullOrWhiteSpace(draft.Method), CObj(DBNull.Value), draft.Method), 100)
                        Add(update, "@narrative", SqlDbType.NVarChar, If(String.IsNullOrWhiteSpace(draft.NarrativeResult), CObj(DBNull.Value), draft.NarrativeResult), -1)
                        Add(update, "@user", SqlDbType.BigInt, user, 0)
                        Add(update, "@id", SqlDbType.BigInt, reportId, 0)
                        ' The WHERE clause also requires Draft status, so a row count other than 1
                        ' means the report left Draft after it was read. The exception then
                        ' abandons the whole transaction.
                        If update.ExecuteNonQuery() <> 1 Then Throw New System.Data.DBConcurrencyException("تغيرت مسودة المختبر.")
                    End Using
                End If
                ' The service's EiadaNo is passed as the clinic id used for profile lookups.
                ReplaceDraftValues(connection, tx, reportId, template, draft, user, current.EiadaNo)
                ' The same status is passed as both before and after, since saving a draft does
                ' not change the service's status.
                MedicalServiceExecutionService.EventRow(connection, tx, current.MedicalServiceID, "LabDraftSaved", current.Status, current.Status, specimen.AccessionText, current.Documentation, current.LabResult, current.LabMahlolNo, user, 0L)
                ' Commit happens only here. Any exception before this point disposes the
                ' transaction uncommitted, so the header and value changes do not persist.
                tx.Commit()
            End Using
        End Using
    End Sub
    Private Shared Function PatientDetails(connection As SqlConnection, tx As SqlTransaction, sick As Long) As DataRow
        ' ISNULL treats a NULL Del as not deleted. Anything other than exactly one matching row
        ' throws.
        Using command = Cmd(connection, tx, "SELECT SickName,BirthDate,Sex FROM dbo.TblSick WHERE SickNo=@sick AND ISNULL(Del,0)=0")
            Add(command, "@sick", SqlDbType.BigInt, sick, 0)
            Dim table = ReadTable(command)
            If table.Rows.Count <> 1 Then Throw New InvalidOperationException("تعذر التحقق من بيانات المريض.")
            Return table.Rows(0)
        End Using
    End Function
    Private Shared Function SexCode(value As String) As String
        ' Input is trimmed and upper-cased, so " female " gives "F". A null input becomes an empty
        ' string and, like any unlisted text, yields Nothing.
        Select Case (If(value, "")).Trim().ToUpperInvariant()
            Case "M", "MALE", "ذكر" : Return "M"
            Case "F", "FEMALE", "أنثى" : Return "F"
            Case Else : Return Nothing
        End Select
    End Function
    Private Shared Function AgeAt(birth As Date?, testDate As Date) As Integer?
        ' Returns Nothing when the birth date is missing or falls after the test date; times of
        ' day are ignored.
        If Not birth.HasValue OrElse birth.Value.Date > testDate.Date Then Return Nothing
        Dim years = testDate.Year - birth.Value.Year
        ' Subtracts one if the birthday has not yet come in the test year. For example, someone
        ' born 14 calendar years before the test year on a later month and day gets 14 − 1 = 13.
        If birth.Value.Date.AddYears(years) > testDate.Date Then years -= 1
        Return years
    End Function
    ''' <summary>
    ''' Builds one "Label: value unit" line per field with a non-blank value, in template order. The
    ''' value is trimmed and a blank unit drops the trailing space. No values gives an empty string.
    ''' </summary>
    Private Shared Function MirrorText(template As LabTemplateDefinition, draft As LabResultDraft) As String
        Dim lines As New List(Of String)
        For Each field In template.Fields
            Dim value As String = Nothing
            draft.Values.TryGetValue(field.FieldKey, value)
            If Not String.IsNullOrWhiteSpace(value) Then
                Dim unit = EffectiveUnit(field, draft)
                lines.Add(field.FieldLabel & ": " & value.Trim() & If(String.IsNullOrWhiteSpace(unit), "", " " & unit))
            End If
        Next
        Return String.Join(Environment.NewLine, lines)
    End Function
    Public Shared Function Publish(context As MedicalServiceContext, draft As LabResultDraft, user As Long) As Long
        If context Is Nothing Then Throw New ArgumentNullException("context")
        ' A snapshot of SpecimenID is taken so the caller's draft object can be put back if the
        ' publish fails; a null draft records 0 and is not restored.
        Dim previousSpecimenId = If(draft Is Nothing, 0L, draft.SpecimenID)
        Try
            Using connection = OpenReady(context.ConnectionString)
                Using tx = connection.BeginTransaction()
                    Dim reportId = PublishInTransaction(connection, tx, context, draft, user)
                    tx.Commit()
                    Return reportId
                End Using
            End Using
        Catch
            ' The catch also covers connection and commit failures, so the draft is restored
            ' whenever the transaction did not commit.
            If draft IsNot Nothing Then draft.SpecimenID = previousSpecimenId
            Throw
        End Try
    End Function
    Public Shared Function PublishRequest(entries As IList(Of LabResultRequestEntry), user As Long) As Dictionary(Of Guid, Long)
        ' A request must hold between 1 and 100 entries, and each entry needs a context and a
        ' draft.
        If entries Is Nothing OrElse entries.Count = 0 OrElse entries.Count > 100 Then Throw New ArgumentException("اختر من 1 إلى 100 تحليل من طلب واحد.")
        If entries.Any(Function(entry) entry Is Nothing OrElse entry.Context Is Nothing OrElse entry.Draft Is Nothing) Then Throw New ArgumentException("توجد نتيجة غير مكتملة في الطلب.")
        ' The first entry's connection string is used for every entry.
        Dim context = entries(0).Context
        ' The first entry's service id must be non-empty, and all service ids must be distinct.
        ' This also keeps the dictionary Add below from meeting a duplicate key.
        If context.MedicalServiceID = Guid.Empty OrElse entries.Select(Function(entry) entry.Context.MedicalServiceID).Distinct().Count() <> entries.Count Then Throw New ArgumentException("لا يمكن حفظ التحليل نفسه مرتين.")
        ' Every entry must share the first entry's EiadaNo, EiadaTypeNo and SickNo.
        If entries.Any(Function(entry) entry.Context.EiadaNo <> context.EiadaNo OrElse entry.Context.EiadaTypeNo <> context.EiadaTypeNo OrElse entry.Context.SickNo <> context.SickNo) Then Throw New ArgumentException("جميع التحاليل يجب أن تكون من طلب ومريض وقسم واحد.")
        ' The array lines up by index with entries so each draft gets its own SpecimenID back on
        ' failure.
        Dim previousSpecimenIds = entries.Select(Function(entry) entry.Draft.SpecimenID).ToArray()
        Try
            Using connection = OpenReady(context.ConnectionString)
                ' All entries publish in one transaction, so one failure rolls back every report
                ' in the request.
                Using tx = connection.BeginTransaction()
                    Dim publishedReports As New Dictionary(Of Guid, Long)()
                    For Each entry In entries
                        publishedReports.Add(entry.Context.MedicalServiceID, PublishInTransaction(connection, tx, entry.Context, entry.Draft, user))
                    Next
                    tx.Commit()
                    Return publishedReports
                End Using
            End Using
        Catch
            For index = 0 To entries.Count - 1
                entries(index).Draft.SpecimenID = previousSpecimenIds(index)
            Next
            Throw
        End Try
    End Function
End Class
