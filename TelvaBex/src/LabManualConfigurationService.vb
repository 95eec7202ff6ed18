' Manages the laboratory's configuration records through parameterized SQL on one connection per
' call. The records are instruments, assay profiles tied to template fields, reagent lots,
' reference ranges and QC runs. Each public method first calls DemandAdmin and then opens its
' connection through OpenReady, which also checks that the laboratory schema is ready. P,
' OptionalText and OptionalId turn blank text and ids of zero or less into SQL NULL. AddReference
' is the only method that uses a transaction. Inside it, the method closes or rejects existing
' reference ranges that overlap the new one before it inserts.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Holds only shared members, and the private constructor keeps it from being created.
''' </summary>
Public NotInheritable Class LabManualConfigurationService
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The caller owns the returned connection and must dispose it. If opening fails, or the schema
    ''' is not ready, the connection is disposed here and the exception is rethrown, so no open
    ''' connection is left behind.
    ''' </summary>
    Private Shared Function OpenReady(connectionString As String) As SqlConnection
        Dim open As New SqlConnection(connectionString)
        Try
            open.Open()
            Dim readiness = MedicalSchemaReadinessService.InspectLaboratoryCached(open)
            ' The readiness result travels inside the exception, so callers can see which part of
            ' the laboratory schema is not ready.
            If Not readiness.IsReady Then Throw New MedicalSchemaNotReadyException(readiness)
            Return open
        Catch
            open.Dispose()
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Passes only when the given user equals MedicalClinicalSql.UserNo() and
    ''' MedicalSpecialtySettingsService.CanConfigureLaboratory() returns true. Otherwise it throws
    ''' UnauthorizedAccessException before any connection is opened.
    ''' </summary>
    Private Shared Sub DemandAdmin(user As Long)
        If user <> MedicalClinicalSql.UserNo() OrElse Not MedicalSpecialtySettingsService.CanConfigureLaboratory() Then
            Throw New UnauthorizedAccessException("إعداد أجهزة المختبر يتطلب صلاحية «إعداد المختبر» أو «الأقسام والعيادات».")
        End If
    End Sub

    ''' <summary>
    ''' Wraps the SQL and parameters in a command and leaves execution and filling of the table to
    ''' MedicalServiceExecutionService.Table. The command is disposed once that call returns.
    ''' </summary>
    Private Shared Function Table(connection As SqlConnection, sql As String, ParamArray parameters() As SqlParameter) As DataTable
        Using command As New SqlCommand(sql, connection)
            command.Parameters.AddRange(parameters)
            Return MedicalServiceExecutionService.Table(command)
        End Using
    End Function

    ''' <summary>
    ''' A size of 0 leaves the parameter's default size in place. A Nothing value is sent as DBNull,
    ''' so callers can pass optional values straight through.
    ''' </summary>
    Private Shared Function P(name As String, type As SqlDbType, value As Object, Optional size As Integer = 0) As SqlParameter
        Dim result As New SqlParameter(name, type)
        If size <> 0 Then result.Size = size
        result.Value = If(value, DBNull.Value)
        Return result
    End Function

    ''' <summary>
    ''' Null, empty or whitespace-only text becomes NULL. Any other text is stored trimmed, so "
    ''' abc " is saved as "abc".
    ''' </summary>
    Private Shared Function OptionalText(value As String) As Object
        Return If(String.IsNullOrWhiteSpace(value), DBNull.Value, DirectCast(value.Trim(), Object))
    End Function

    ''' <summary>
    ''' Uses the same convention as the SQL filters, where an id of zero or less means "no filter"
    ''' or "no link".
    ''' </summary>
    Private Shared Function OptionalId(value As Long) As Object
        Return If(value <= 0, DBNull.Value, DirectCast(value, Object))
    End Function

    ''' <summary>
    ''' Checks in this order: user rights first, then that clinicId is positive and accepted by the
    ''' LabClinicCheck delegate, then clinic-level Read authorization on the opened connection. Only
    ''' after all three does it run the catalog query.
    ''' </summary>
    Public Shared Function ReadCatalog(cs As String, user As Long, clinicId As Long, category As String, search As String, active As Boolean?, instrumentId As Long, fieldId As Long, expiryBefore As Date?) As DataTable
        DemandAdmin(user)
        ' If no LabClinicCheck delegate is registered, the clinic is treated as invalid and the
        ' call fails.
        If clinicId <= 0 OrElse MedicalServiceExecutionService.LabClinicCheck Is Nothing OrElse Not MedicalServiceExecutionService.LabClinicCheck(clinicId) Then Throw New ArgumentException("اختر قسم مختبر صالحاً قبل البحث.")
        Using connection = OpenReady(cs)
            MedicalServiceExecutionService.Authorize(connection, Nothing, user, clinicId, "Read", 0, 0, False)
            Return ReadCatalogCore(connection, clinicId, category, search, active, instrumentId, fieldId, expiryBefore)
        End Using
    End Function

    ''' <summary>
    ''' Has no rights checks of its own. Callers must already have authorized the user for clinicId.
    ''' Every category returns at most 501 rows. TotalCount is COUNT(*) OVER(), which is worked out
    ''' before TOP applies, so it gives the full number of matches.
    ''' </summary>
    Friend Shared Function ReadCatalogCore(connection As SqlConnection, clinicId As Long, category As String, search As String, active As Boolean?, instrumentId As Long, fieldId As Long, expiryBefore As Date?) As DataTable
        ' Shared WHERE fragment for profile, lot, reference and QC lists. The profile and its
        ' field must not be deleted. The field's template must be mapped to a non-deleted item of
        ' this clinic. The profile must either have no instrument or use a non-deleted instrument
        ' of the same clinic.
        Dim labScope = "p.Del=0 AND f.Del=0 AND EXISTS (SELECT 1 FROM dbo.TblLabServiceTemplateMap m JOIN dbo.TblItem item ON item.ItemID=m.ItemID WHERE m.TemplateID=f.TemplateID AND m.Del=0 AND item.EiadaNo=@clinic AND ISNULL(item.Del,0)=0) AND (p.InstrumentID IS NULL OR (i.EiadaNo=@clinic AND i.Del=0))"
        Dim sql As String
        ' category picks both the table and the columns. An unknown value throws ArgumentException
        ' before any SQL runs.
        Select Case category
            Case "instrument"
                ' Instruments are filtered directly by EiadaNo and do not use labScope, because
                ' they are not linked to templates.
                sql = "SELECT TOP(501) COUNT(*) OVER() TotalCount,i.IDNumber,i.InstrumentName,ISNULL(i.ModelName,N'') ModelName,ISNULL(i.SerialNumber,N'') SerialNumber,i.IsActive FROM dbo.TblLabInstrument i WHERE i.EiadaNo=@clinic AND i.Del=0 AND (@active IS NULL OR i.IsActive=@active) AND (@instrument IS NULL OR i.IDNumber=@instrument) AND (@search=N'' OR i.InstrumentName LIKE @pattern OR i.ModelName LIKE @pattern OR i.SerialNumber LIKE @pattern OR CONVERT(nvarchar(30),i.IDNumber)=@search) ORDER BY i.InstrumentName,i.IDNumber"
            Case "profile"
                sql = "SELECT TOP(501) COUNT(*) OVER() TotalCount,p.IDNumber,f.FieldLabel,p.ProfileName,p.SpecimenType,p.MethodName,ISNULL(p.UnitLabel,N'') UnitLabel,ISNULL(i.InstrumentName,N'يدوي') InstrumentName,p.InstrumentID,p.TemplateFieldID,p.IsActive FROM dbo.TblLabAssayProfile p JOIN dbo.TblLabResultTemplateField f ON f.IDNumber=p.TemplateFieldID LEFT JOIN dbo.TblLabInstrument i ON i.IDNumber=p.InstrumentID WHERE " & labScope & " AND (@field IS NULL OR p.TemplateFieldID=@field) AND (@instrument IS NULL OR p.InstrumentID=@instrument) AND (@active IS NULL OR p.IsActive=@active) AND (@search=N'' OR f.FieldLabel LIKE @pattern OR p.ProfileName LIKE @pattern OR p.MethodName LIKE @pattern OR i.InstrumentName LIKE @pattern OR CONVERT(nvarchar(30),p.IDNumber)=@search) ORDER BY f.FieldLabel,p.ProfileName,p.IDNumber"
            Case "lot"
                sql = "SELECT TOP(501) COUNT(*) OVER() TotalCount,l.IDNumber,f.FieldLabel,p.ProfileName,ISNULL(i.InstrumentName,N'يدوي') InstrumentName,l.ReagentName,l.LotNumber,l.ExpiryDate,l.IsActive,p.IDNumber ProfileID FROM dbo.TblLabReagentLot l JOIN dbo.TblLabAssayProfile p ON p.IDNumber=l.ProfileID JOIN dbo.TblLabResultTemplateField f ON f.IDNumber=p.TemplateFieldID LEFT JOIN dbo.TblLabInstrument i ON i.IDNumber=p.InstrumentID WHERE " & labScope & " AND l.Del=0 AND (@field IS NULL OR p.TemplateFieldID=@field) AND (@instrument IS NULL OR p.InstrumentID=@instrument) AND (@active IS NULL OR l.IsActive=@active) AND (@expiry IS NULL OR l.ExpiryDate<@expiry) AND (@search=N'' OR f.FieldLabel LIKE @pattern OR p.ProfileName LIKE @pattern OR l.ReagentName LIKE @pattern OR l.LotNumber LIKE @pattern OR CONVERT(nvarchar(30),l.IDNumber)=@search) ORDER BY l.ExpiryDate,l.IDNumber DESC"
            Case "reference"
                sql = "SELECT TOP(501) COUNT(*) OVER() TotalCount,r.IDNumber,f.FieldLabel,p.ProfileName,ISNULL(i.InstrumentName,N'يدوي') InstrumentName,r.Sex,r.AgeFromDays,r.AgeToDays,r.ExpectedText,r.NumericLow,r.NumericHigh,r.CriticalLow,r.CriticalHigh,r.EffectiveFrom,r.EffectiveTo,r.SourceNote,p.IDNumber ProfileID FROM dbo.TblLabProfileReference r JOIN dbo.TblLabAssayProfile p ON p.IDNumber=r.ProfileID JOIN dbo.TblLabResultTemplateField f ON f.IDNumber=p.TemplateFieldID LEFT JOIN dbo.TblLabInstrument i ON i.IDNumber=p.InstrumentID WHERE " & labScope & " AND r.Del=0 AND (@field IS NULL OR p.TemplateFieldID=@field) AND (@instrument IS NULL OR p.InstrumentID=@instrument) AND (@search=N'' OR f.FieldLabel LIKE @pattern OR p.ProfileName LIKE @pattern OR r.ExpectedText LIKE @pattern OR r.SourceNote LIKE @pattern OR CONVERT(nvarchar(30),r.IDNumber)=@search) ORDER BY r.EffectiveFrom DESC,r.IDNumber DESC"
            Case "qc"
                sql = "SELECT TOP(501) COUNT(*) OVER() TotalCount,q.IDNumber,f.FieldLabel,p.ProfileName,ISNULL(i.InstrumentName,N'يدوي') InstrumentName,q.RunAt,q.ControlName,q.TargetText,q.ObservedText,q.Passed,q.Notes,p.IDNumber ProfileID FROM dbo.TblLabQcRecord q JOIN dbo.TblLabAssayProfile p ON p.IDNumber=q.ProfileID JOIN dbo.TblLabResultTemplateField f ON f.IDNumber=p.TemplateFieldID LEFT JOIN dbo.TblLabInstrument i ON i.IDNumber=p.InstrumentID WHERE " & labScope & " AND (@field IS NULL OR p.TemplateFieldID=@field) AND (@instrument IS NULL OR p.InstrumentID=@instrument) AND (@search=N'' OR f.FieldLabel LIKE @pattern OR p.ProfileName LIKE @pattern OR q.ControlName LIKE @pattern OR q.Notes LIKE @pattern OR CONVERT(nvarchar(30),q.IDNumber)=@search) ORDER BY q.RunAt DESC,q.IDNumber DESC"
            Case Else
                Throw New ArgumentException("نوع قائمة المختبر غير معروف.", NameOf(category))
        End Select
        ' A null search becomes an empty string, and an empty term turns off the text filter
        ' through @search=N''. The exact-id match compares the term, up to 100 characters, to the
        ' row id converted to text.
        Dim term = If(search, String.Empty).Trim()
        If term.Length > 100 Then term = term.Substring(0, 100)
        ' Brackets are escaped first so the brackets added by the later replacements are not
        ' escaped again. For example, 5%_a becomes 5[%][_]a, and the LIKE pattern becomes
        ' %5[%][_]a%.
        Dim pattern = term.Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]")
        ' All seven parameters are bound for every category, even when that category's SQL does
        ' not mention some of them. The pattern size of 304 fits the worst case: 100 characters
        ' that each expand to three, plus the two wildcards.
        Return Table(connection, sql,
                     P("@clinic", SqlDbType.BigInt, clinicId),
                     P("@field", SqlDbType.BigInt, OptionalId(fieldId)),
                     P("@instrument", SqlDbType.BigInt, OptionalId(instrumentId)),
                     P("@active", SqlDbType.Bit, If(active.HasValue, DirectCast(active.Value, Object), DBNull.Value)),
                     P("@expiry", SqlDbType.Date, If(expiryBefore.HasValue, DirectCast(expiryBefore.Value, Object), DBNull.Value)),
                     P("@search", SqlDbType.NVarChar, term, 100),
                     P("@pattern", SqlDbType.NVarChar, "%" & pattern & "%", 304))
    End Function

    ''' <summary>
    ''' Returns every non-deleted instrument of the clinic, active or not, ordered by name and then
    ''' id.
    ''' </summary>
    Public Shared Function ReadInstruments(cs As String, user As Long, clinicId As Long) As DataTable
        DemandAdmin(user)
        Using connection = OpenReady(cs)
            Return Table(connection, "SELECT IDNumber,InstrumentName,ISNULL(ModelName,N'') ModelName,ISNULL(SerialNumber,N'') SerialNumber,EiadaNo,IsActive FROM dbo.TblLabInstrument WHERE EiadaNo=@clinic AND Del=0 ORDER BY InstrumentName,IDNumber", P("@clinic", SqlDbType.BigInt, clinicId))
        End Using
    End Function

    ''' <summary>
    ''' Only the name is trimmed before its length check. Model and serial are checked at their raw
    ''' length, then trimmed, or turned into NULL if blank, when they are bound.
    ''' </summary>
    Public Shared Function AddInstrument(cs As String, user As Long, clinicId As Long, name As String, model As String, serial As String) As Long
        DemandAdmin(user)
        If clinicId <= 0 OrElse String.IsNullOrWhiteSpace(name) OrElse name.Trim().Length > 150 OrElse If(model, "").Length > 100 OrElse If(serial, "").Length > 100 Then Throw New ArgumentException("حدد القسم واسم جهاز صالحاً.")
        Using connection = OpenReady(cs)
            ' OUTPUT INSERTED.IDNumber returns the new key as the scalar result. The save date and
            ' time come from the server clock as two separate columns.
            Using command As New SqlCommand("INSERT dbo.TblLabInstrument(InstrumentName,ModelName,SerialNumber,EiadaNo,SaveUser,SaveDate,SaveTime) OUTPUT INSERTED.IDNumber VALUES(@name,@model,@serial,@clinic,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()))", connection)
                command.Parameters.AddRange({P("@name", SqlDbType.NVarChar, name.Trim(), 150), P("@model", SqlDbType.NVarChar, OptionalText(model), 100), P("@serial", SqlDbType.NVarChar, OptionalText(serial), 100), P("@clinic", SqlDbType.BigInt, clinicId), P("@user", SqlDbType.BigInt, user)})
                Return Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Lists the non-deleted profiles for every field of one template, in field display order.
    ''' InstrumentID is 0 for profiles with no instrument, and InstrumentName then shows a fixed
    ''' label.
    ''' </summary>
    Public Shared Function ReadProfiles(cs As String, user As Long, templateId As Long) As DataTable
        DemandAdmin(user)
        Using connection = OpenReady(cs)
            Return Table(connection, "SELECT p.IDNumber,p.TemplateFieldID,f.FieldKey,f.FieldLabel,p.ProfileName,p.SpecimenType,p.MethodName,ISNULL(p.UnitLabel,N'') UnitLabel,ISNULL(p.InstrumentID,0) InstrumentID,ISNULL(i.InstrumentName,N'يدوي') InstrumentName,p.IsActive FROM dbo.TblLabAssayProfile p JOIN dbo.TblLabResultTemplateField f ON f.IDNumber=p.TemplateFieldID LEFT JOIN dbo.TblLabInstrument i ON i.IDNumber=p.InstrumentID WHERE f.TemplateID=@template AND p.Del=0 ORDER BY f.DisplayOrder,p.IDNumber", P("@template", SqlDbType.BigInt, templateId))
        End Using
    End Function

    ''' <summary>
    ''' Same columns as ReadProfiles but for a single field, newest profile first. FieldKey is not
    ''' included.
    ''' </summary>
    Public Shared Function ReadProfilesForField(cs As String, user As Long, fieldId As Long) As DataTable
        DemandAdmin(user)
        Using connection = OpenReady(cs)
            Return Table(connection, "SELECT p.IDNumber,p.TemplateFieldID,f.FieldLabel,p.ProfileName,p.SpecimenType,p.MethodName,ISNULL(p.UnitLabel,N'') UnitLabel,ISNULL(p.InstrumentID,0) InstrumentID,ISNULL(i.InstrumentName,N'يدوي') InstrumentName,p.IsActive FROM dbo.TblLabAssayProfile p JOIN dbo.TblLabResultTemplateField f ON f.IDNumber=p.TemplateFieldID LEFT JOIN dbo.TblLabInstrument i ON i.IDNumber=p.InstrumentID WHERE p.TemplateFieldID=@field AND p.Del=0 ORDER BY p.IDNumber DESC", P("@field", SqlDbType.BigInt, fieldId))
        End Using
    End Function

    ''' <summary>
    ''' clinicId is used only to check the chosen instrument. With instrumentId zero or less, no
    ''' check runs and the profile is stored with a NULL instrument.
    ''' </summary>
    Public Shared Function AddProfile(cs As String, user As Long, fieldId As Long, instrumentId As Long, name As String, specimenType As String, method As String, unit As String, clinicId As Long) As Long
        DemandAdmin(user)
        If fieldId <= 0 OrElse String.IsNullOrWhiteSpace(name) OrElse String.IsNullOrWhiteSpace(specimenType) OrElse String.IsNullOrWhiteSpace(method) OrElse name.Trim().Length > 150 OrElse specimenType.Trim().Length > 100 OrElse method.Trim().Length > 100 OrElse If(unit, "").Length > 50 Then Throw New ArgumentException("أكمل اسم الطريقة ونوع العينة والوحدة الصحيحة.")
        Using connection = OpenReady(cs)
            If instrumentId > 0 Then
                ' The instrument must exist, belong to the given clinic, be active and not be
                ' deleted. Anything other than exactly one match rejects the profile before the
                ' insert.
                Using check As New SqlCommand("SELECT COUNT(*) FROM dbo.TblLabInstrument WHERE IDNumber=@instrument AND EiadaNo=@clinic AND IsActive=1 AND Del=0", connection)
                    check.Parameters.AddRange({P("@instrument", SqlDbType.BigInt, instrumentId), P("@clinic", SqlDbType.BigInt, clinicId)})
                    If Convert.ToInt32(check.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then Throw New ArgumentException("الجهاز لا يتبع قسم المختبر المختار أو غير نشط.")
                End Using
            End If
            Using command As New SqlCommand("INSERT dbo.TblLabAssayProfile(TemplateFieldID,InstrumentID,ProfileName,SpecimenType,MethodName,UnitLabel,SaveUser,SaveDate,SaveTime) OUTPUT INSERTED.IDNumber VALUES(@field,@instrument,@name,@specimen,@method,@unit,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()))", connection)
                command.Parameters.AddRange({P("@field", SqlDbType.BigInt, fieldId), P("@instrument", SqlDbType.BigInt, OptionalId(instrumentId)), P("@name", SqlDbType.NVarChar, name.Trim(), 150), P("@specimen", SqlDbType.NVarChar, specimenType.Trim(), 100), P("@method", SqlDbType.NVarChar, method.Trim(), 100), P("@unit", SqlDbType.NVarChar, OptionalText(unit), 50), P("@user", SqlDbType.BigInt, user)})
                Return Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns the profile's non-deleted lots, newest id first, including inactive ones.
    ''' </summary>
    Public Shared Function ReadLots(cs As String, user As Long, profileId As Long) As DataTable
        DemandAdmin(user)
        Using connection = OpenReady(cs)
            Return Table(connection, "SELECT IDNumber,ProfileID,ReagentName,LotNumber,ExpiryDate,IsActive FROM dbo.TblLabReagentLot WHERE ProfileID=@profile AND Del=0 ORDER BY IDNumber DESC", P("@profile", SqlDbType.BigInt, profileId))
        End Using
    End Function

    ''' <summary>
    ''' The expiry date is optional. When it is given, any time part is dropped before it is stored
    ''' as a date.
    ''' </summary>
    Public Shared Function AddLot(cs As String, user As Long, profileId As Long, name As String, lot As String, expiry As Date?) As Long
        DemandAdmin(user)
        If profileId <= 0 OrElse String.IsNullOrWhiteSpace(name) OrElse String.IsNullOrWhiteSpace(lot) OrElse name.Trim().Length > 150 OrElse lot.Trim().Length > 100 Then Throw New ArgumentException("حدد الكاشف ورقم دفعته.")
        Using connection = OpenReady(cs)
            Using command As New SqlCommand("INSERT dbo.TblLabReagentLot(ProfileID,ReagentName,LotNumber,ExpiryDate,SaveUser,SaveDate,SaveTime) OUTPUT INSERTED.IDNumber VALUES(@profile,@name,@lot,@expiry,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()))", connection)
                command.Parameters.AddRange({P("@profile", SqlDbType.BigInt, profileId), P("@name", SqlDbType.NVarChar, name.Trim(), 150), P("@lot", SqlDbType.NVarChar, lot.Trim(), 100), P("@expiry", SqlDbType.Date, If(expiry.HasValue, DirectCast(expiry.Value.Date, Object), DBNull.Value)), P("@user", SqlDbType.BigInt, user)})
                Return Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Lists the profile's current and past reference ranges, latest start date first. SourceNote
    ''' comes back as an empty string instead of NULL.
    ''' </summary>
    Public Shared Function ReadReferences(cs As String, user As Long, profileId As Long) As DataTable
        DemandAdmin(user)
        Using connection = OpenReady(cs)
            Return Table(connection, "SELECT IDNumber,Sex,AgeFromDays,AgeToDays,ExpectedText,NumericLow,NumericHigh,CriticalLow,CriticalHigh,EffectiveFrom,EffectiveTo,ISNULL(SourceNote,N'') SourceNote FROM dbo.TblLabProfileReference WHERE ProfileID=@profile AND Del=0 ORDER BY EffectiveFrom DESC,IDNumber DESC", P("@profile", SqlDbType.BigInt, profileId))
        End Using
    End Function

    ''' <summary>
    ''' Validation before any database work: sex must be empty, "M" or "F". Both ages must be zero
    ''' or more, with the lower age not above the upper. Each low/high pair must not be reversed.
    ''' Expected text is required. A null sex fails the comparison, so it is also rejected.
    ''' </summary>
    Public Shared Function AddReference(cs As String, user As Long, profileId As Long, sex As String, ageFromDays As Integer?, ageToDays As Integer?, expected As String, low As Decimal?, high As Decimal?, criticalLow As Decimal?, criticalHigh As Decimal?, effectiveFrom As Date, source As String) As Long
        DemandAdmin(user)
        If profileId <= 0 OrElse String.IsNullOrWhiteSpace(expected) OrElse expected.Trim().Length > 500 OrElse (sex <> "" AndAlso sex <> "M" AndAlso sex <> "F") OrElse (ageFromDays.HasValue AndAlso ageFromDays.Value < 0) OrElse (ageToDays.HasValue AndAlso ageToDays.Value < 0) OrElse (ageFromDays.HasValue AndAlso ageToDays.HasValue AndAlso ageFromDays.Value > ageToDays.Value) OrElse (low.HasValue AndAlso high.HasValue AndAlso low.Value > high.Value) OrElse (criticalLow.HasValue AndAlso criticalHigh.HasValue AndAlso criticalLow.Value > criticalHigh.Value) OrElse If(source, "").Length > 300 Then Throw New ArgumentException("المجال المرجعي أو حدوده غير صالحة.")
        Using connection = OpenReady(cs)
            ' The transaction is serializable and the overlap read uses UPDLOCK and HOLDLOCK.
            ' Concurrent additions for the same profile therefore wait until this insert commits,
            ' so two overlapping ranges cannot both slip in. An exception disposes the transaction
            ' without committing it, which rolls back any range that was already closed.
            Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                ' Finds the still-effective ranges of the same profile and sex that overlap the
                ' new age span. A range counts as still effective if it has no end or ends on or
                ' after the new start. A NULL bound on either side counts as unbounded, and a NULL
                ' sex matches only a NULL sex.
                Using overlap As New SqlCommand("SELECT IDNumber,Sex,AgeFromDays,AgeToDays,EffectiveFrom FROM dbo.TblLabProfileReference WITH(UPDLOCK,HOLDLOCK) WHERE ProfileID=@profile AND Del=0 AND (EffectiveTo IS NULL OR EffectiveTo>=@effective) AND (Sex=@sex OR (Sex IS NULL AND @sex IS NULL)) AND (AgeFromDays IS NULL OR @ageTo IS NULL OR AgeFromDays<=@ageTo) AND (AgeToDays IS NULL OR @ageFrom IS NULL OR AgeToDays>=@ageFrom)", connection, tx)
                    overlap.Parameters.AddRange({P("@profile", SqlDbType.BigInt, profileId), P("@effective", SqlDbType.Date, effectiveFrom.Date), P("@sex", SqlDbType.NVarChar, OptionalText(sex), 10), P("@ageFrom", SqlDbType.Int, If(ageFromDays.HasValue, DirectCast(ageFromDays.Value, Object), DBNull.Value)), P("@ageTo", SqlDbType.Int, If(ageToDays.HasValue, DirectCast(ageToDays.Value, Object), DBNull.Value))})
                    Dim existing = MedicalServiceExecutionService.Table(overlap)
                    For Each row As DataRow In existing.Rows
                        Dim existingFrom = If(row.IsNull("AgeFromDays"), CType(Nothing, Integer?), CType(CInt(row("AgeFromDays")), Integer?))
                        Dim existingTo = If(row.IsNull("AgeToDays"), CType(Nothing, Integer?), CType(CInt(row("AgeToDays")), Integer?))
                        ' Nullable.Equals treats two NULL bounds as equal, so two fully unbounded
                        ' ranges count as the same range.
                        Dim sameRange = Nullable.Equals(existingFrom, ageFromDays) AndAlso Nullable.Equals(existingTo, ageToDays)
                        ' One range is unbounded at both ends while the other is bounded at both
                        ' ends. This pairing is allowed to coexist, like a general range beside a
                        ' specific one.
                        Dim oneOpenEnded = (Not existingFrom.HasValue AndAlso Not existingTo.HasValue AndAlso ageFromDays.HasValue AndAlso ageToDays.HasValue) OrElse
                                    (Not ageFromDays.HasValue AndAlso Not ageToDays.HasValue AndAlso existingFrom.HasValue AndAlso existingTo.HasValue)
                        ' Both ranges are fully bounded and one contains the other. For example,
                        ' an existing 0–365 and a new 30–60 may coexist, and so may the reverse.
                        Dim containedRange = existingFrom.HasValue AndAlso existingTo.HasValue AndAlso ageFromDays.HasValue AndAlso ageToDays.HasValue AndAlso
                                     ((existingFrom.Value <= ageFromDays.Value AndAlso existingTo.Value >= ageToDays.Value) OrElse
                                      (ageFromDays.Value <= existingFrom.Value AndAlso Not ageToDays.Value < existingTo.Value))
                        ' An identical range, or a partial overlap such as an existing 0–365 and a
                        ' new 300–400, goes to the branch below. Nested and one-open-ended pairs
                        ' are left unchanged.
                        If sameRange OrElse (Not oneOpenEnded AndAlso Not containedRange) Then
                            ' An identical range that started earlier is superseded: its
                            ' EffectiveTo is set to the day before the new start. If the identical
                            ' range starts on the same day or later, the call throws, and so does
                            ' any partial overlap.
                            If sameRange AndAlso CDate(row("EffectiveFrom")).Date < effectiveFrom.Date Then
                                Using close As New SqlCommand("UPDATE dbo.TblLabProfileReference SET EffectiveTo=DATEADD(day,-1,@effective) WHERE IDNumber=@id", connection, tx)
                                    close.Parameters.AddRange({P("@effective", SqlDbType.Date, effectiveFrom.Date), P("@id", SqlDbType.BigInt, Convert.ToInt64(row("IDNumber"), CultureInfo.InvariantCulture))})
                                    close.ExecuteNonQuery()
                                End Using
                            Else
                                Throw New InvalidOperationException("فئتان عمريتان متداخلتان دون احتواء واضح، أو تاريخ سريان متعارض. عدّل المجال أولاً.")
                            End If
                        End If
                    Next
                End Using
                Using command As New SqlCommand("INSERT dbo.TblLabProfileReference(ProfileID,Sex,AgeFromDays,AgeToDays,ExpectedText,NumericLow,NumericHigh,CriticalLow,CriticalHigh,EffectiveFrom,SourceNote,SaveUser,SaveDate,SaveTime) OUTPUT INSERTED.IDNumber VALUES(@profile,@sex,@ageFrom,@ageTo,@expected,@low,@high,@criticalLow,@criticalHigh,@effective,@source,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()))", connection, tx)
                    command.Parameters.AddRange({P("@profile", SqlDbType.BigInt, profileId), P("@sex", SqlDbType.NVarChar, OptionalText(sex), 10), P("@ageFrom", SqlDbType.Int, If(ageFromDays.HasValue, DirectCast(ageFromDays.Value, Object), DBNull.Value)), P("@ageTo", SqlDbType.Int, If(ageToDays.HasValue, DirectCast(ageToDays.Value, Object), DBNull.Value)), P("@expected", SqlDbType.NVarChar, expected.Trim(), 500), P("@low", SqlDbType.Decimal, If(low.HasValue, DirectCast(low.Value, Object), DBNull.Value)), P("@high", SqlDbType.Decimal, If(high.HasValue, DirectCast(high.Value, Object), DBNull.Value)), P("@criticalLow", SqlDbType.Decimal, If(criticalLow.HasValue, DirectCast(criticalLow.Value, Object), DBNull.Value)), P("@criticalHigh", SqlDbType.Decimal, If(criticalHigh.HasValue, DirectCast(criticalHigh.Value, Object), DBNull.Value)), P("@effective", SqlDbType.Date, effectiveFrom.Date), P("@source", SqlDbType.NVarChar, OptionalText(source), 300), P("@user", SqlDbType.BigInt, user)})
                    ' Gives all four decimal bounds the same declared precision of 20 and scale of
                    ' 6, instead of letting each one be inferred from its value.
                    For Each parameter As SqlParameter In command.Parameters
                        If parameter.SqlDbType = SqlDbType.Decimal Then
                            parameter.Precision = 20 : parameter.Scale = 6
                        End If
                    Next
                    ' The transaction commits only after the insert has returned the new id.
                    Dim result = Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
                    tx.Commit()
                    Return result
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns at most the 100 most recent QC runs for the profile, ordered by run time and then
    ''' id.
    ''' </summary>
    Public Shared Function ReadQc(cs As String, user As Long, profileId As Long) As DataTable
        DemandAdmin(user)
        Using connection = OpenReady(cs)
            Return Table(connection, "SELECT TOP(100) IDNumber,RunAt,ControlName,ISNULL(TargetText,N'') TargetText,ISNULL(ObservedText,N'') ObservedText,Passed,ISNULL(Notes,N'') Notes FROM dbo.TblLabQcRecord WHERE ProfileID=@profile ORDER BY RunAt DESC,IDNumber DESC", P("@profile", SqlDbType.BigInt, profileId))
        End Using
    End Function

    ''' <summary>
    ''' tableName must be one of the three fixed names checked below before it is joined into the
    ''' SQL text. Exactly one non-deleted row must be updated. Otherwise a missing or deleted id
    ''' raises DBConcurrencyException.
    ''' </summary>
    Private Shared Sub SetActive(cs As String, user As Long, tableName As String, id As Long, active As Boolean)
        DemandAdmin(user)
        If id <= 0 Then Throw New ArgumentException("اختر السجل المطلوب أولاً.")
        If tableName <> "TblLabInstrument" AndAlso tableName <> "TblLabAssayProfile" AndAlso tableName <> "TblLabReagentLot" Then Throw New ArgumentException("نوع إعداد غير صالح.")
        Using connection = OpenReady(cs)
            Using command As New SqlCommand("UPDATE dbo." & tableName & " SET IsActive=@active WHERE IDNumber=@id AND Del=0", connection)
                command.Parameters.AddRange({P("@active", SqlDbType.Bit, active), P("@id", SqlDbType.BigInt, id)})
                If command.ExecuteNonQuery() <> 1 Then Throw New DBConcurrencyException("تغير السجل أو لم يعد موجوداً.")
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Activates or deactivates an instrument. Its profiles remain as they are.
    ''' </summary>
    Public Shared Sub SetInstrumentActive(cs As String, user As Long, id As Long, active As Boolean)
        SetActive(cs, user, "TblLabInstrument", id, active)
    End Sub

    ''' <summary>
    ''' Activates or deactivates an assay profile through the shared checks in SetActive.
    ''' </summary>
    Public Shared Sub SetProfileActive(cs As String, user As Long, id As Long, active As Boolean)
        SetActive(cs, user, "TblLabAssayProfile", id, active)
    End Sub

    ''' <summary>
    ''' Activates or deactivates a reagent lot through the shared checks in SetActive.
    ''' </summary>
    Public Shared Sub SetLotActive(cs As String, user As Long, id As Long, active As Boolean)
        SetActive(cs, user, "TblLabReagentLot", id, active)
    End Sub

    ''' <summary>
    ''' lotId is optional. A value of zero or less stores no lot. A positive lotId must be a
    ''' non-deleted lot of the same profile, and an inactive lot still passes.
    ''' </summary>
    Public Shared Function AddQc(cs As String, user As Long, profileId As Long, lotId As Long, runAt As Date, control As String, target As String, observed As String, passed As Boolean, notes As String) As Long
        DemandAdmin(user)
        ' Only the control name is trimmed before its length check. Target, observed and notes are
        ' checked at their raw length and become NULL when blank.
        If profileId <= 0 OrElse String.IsNullOrWhiteSpace(control) OrElse control.Trim().Length > 150 OrElse If(target, "").Length > 150 OrElse If(observed, "").Length > 150 OrElse If(notes, "").Length > 500 Then Throw New ArgumentException("أكمل بيانات ضبط الجودة.")
        Using connection = OpenReady(cs)
            If lotId > 0 Then
                Using check As New SqlCommand("SELECT COUNT(*) FROM dbo.TblLabReagentLot WHERE IDNumber=@lot AND ProfileID=@profile AND Del=0", connection)
                    check.Parameters.AddRange({P("@lot", SqlDbType.BigInt, lotId), P("@profile", SqlDbType.BigInt, profileId)})
                    If Convert.ToInt32(check.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then Throw New ArgumentException("دفعة الكاشف لا تتبع طريقة القياس المختارة.")
                End Using
            End If
            Using command As New SqlCommand("INSERT dbo.TblLabQcRecord(ProfileID,ReagentLotID,RunAt,ControlName,TargetText,ObservedText,Passed,Notes,SaveUser,SaveDate,SaveTime) OUTPUT INSERTED.IDNumber VALUES(@profile,@lot,@run,@control,@target,@observed,@passed,@notes,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()))", connection)
                ' runAt is sent as DateTime2, so its time of day is kept, unlike the date-only
                ' expiry and effective dates.
                command.Parameters.AddRange({P("@profile", SqlDbType.BigInt, profileId), P("@lot", SqlDbType.BigInt, OptionalId(lotId)), P("@run", SqlDbType.DateTime2, runAt), P("@control", SqlDbType.NVarChar, control.Trim(), 150), P("@target", SqlDbType.NVarChar, OptionalText(target), 150), P("@observed", SqlDbType.NVarChar, OptionalText(observed), 150), P("@passed", SqlDbType.Bit, passed), P("@notes", SqlDbType.NVarChar, OptionalText(notes), 500), P("@user", SqlDbType.BigInt, user)})
                Return Convert.ToInt64(command.ExecuteScalar(), CultureInfo.InvariantCulture)
            End Using
        End Using
    End Function
End Class
