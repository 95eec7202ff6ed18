' Checks, without writing anything, whether the SQL Server database has every table and column
' that room-invoice automation and structured medication rely on. Two requirement maps each list
' tables with comma-separated columns, and the public inspections pass one map to Inspect, which
' reads sys.columns table by table. The medication check can also be answered from a per-database
' cache of recent ready results. MissingSummary turns the details Inspect writes into a short
' display list.
Imports System.Data.SqlClient

''' <summary>Read-only preflight for hospital inpatient settings, room invoice automation, and structured medication prescriptions.</summary>
Public NotInheritable Class HospitalInpatientSchema
    ''' <summary>
    ''' User-facing text attached to every not-ready result; the exact gaps go in TechnicalDetails
    ''' instead.
    ''' </summary>
    Private Const UpdateMessage As String = "هذه الميزة تحتاج تحديث قاعدة البيانات المعتمد. حدّث البرنامج ثم أعد فتح الشاشة؛ لم يتغير شيء في بياناتك."

    ''' <summary>
    ''' Keys are bare table names, and Inspect prefixes dbo. Values are split on commas alone, so a
    ''' space inside a list would become part of a column name and never match.
    ''' </summary>
    Private Shared ReadOnly RoomInvoiceRequirements As New Dictionary(Of String, String) From {
        {"TblEwa", "EnterNo,SickNo,EiadaNo,DocNo,ItemID,EnterDate,EnterTime,ExitDate,ExitTime,FileExit,Del,RoomInvoiceID,RoomInvoiceDocumentType,RoomInvoiceDays,RoomChargeUnit"},
        {"TblKhedma", "FatoraID,EnterNo,SickNo,Del,RoomChargeEnterNo"},
        {"TblItem", "ItemID,RoomCareType"},
        {"TblRoomAttachedService", "IDNumber,RoomItemID,ServiceItemID,QtyPerDay,Del"},
        {"TblProgSetting", "HospitalAutoRoomInvoice,HospitalAdmissionFileFeeItemID"}}
    Private Shared ReadOnly MedicationRequirements As New Dictionary(Of String, String) From {
        {"TblMedicalPrescription", "PrescriptionID,SickNo,EnterNo,EncounterID,FatoraID,DocNo,EiadaNo,Status,PharmacyFatoraID,PharmacyDocumentType,ChartVersion,ChartGeneratedAt,Del"},
        {"TblPresVisit", "IDNumber,FatoraID,MedicationId,MedicationName,Dose,Route,Frquency,Duration,DocNote,PrescriptionID,PresLineKey,PresItemID,PresFrequencyCode,PresTimesPerDay,PresDurationDays,PresQuantity,PresStartDate,PresStartTime"},
        {"TblPresFrquency", "IDNumber,Frquency,FrequencyCode,TimesPerDay,IntervalHours,DefaultTimes,IsAsNeeded,IsStat,Del"},
        {"TblPresDuration", "IDNumber,Duration,DurationCode,DurationDays,Del"},
        {"TblMedicalMedicationSchedule", "IDNumber,PrescriptionID,LineKey,SickNo,EnterNo,EncounterID,ItemID,MedicationName,Dose,Route,ScheduledDate,ScheduledTime,Status,GivenUser,GivenDate,GivenTime,SkipReason,Note,Del"},
        {"TblMedicalMedicationEvent", "IDNumber,ScheduleID,PrescriptionID,EventType,OldStatus,NewStatus,Reason,CreatedAt,CreatedBy"},
        {"TblFatora", "FatoraID,DocumentType,DocumentWait,FatoraBusy,Del,SourcePrescriptionID"},
        {"TblProgSetting", "HospitalStructuredPrescription,HospitalPharmacySheetID,HospitalMedicationOverdueMinutes"}}
    ''' <summary>
    ''' Guards MedicationReadyCache, which maps a cache key to the UTC time of the last inspection
    ''' that found the schema ready.
    ''' </summary>
    Private Shared ReadOnly MedicationReadyLock As New Object()
    Private Shared ReadOnly MedicationReadyCache As New Dictionary(Of String, Date)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly MedicationReadyLifetime As TimeSpan = TimeSpan.FromMinutes(10)
    Private Sub New()
    End Sub

    Public Shared Function InspectRoomInvoice(connectionString As String) As MedicalSchemaReadinessResult
        Return Inspect(connectionString, RoomInvoiceRequirements)
    End Function

    Public Shared Function InspectMedication(connectionString As String) As MedicalSchemaReadinessResult
        Return Inspect(connectionString, MedicationRequirements)
    End Function

    Public Shared Function InspectMedicationCached(connectionString As String) As MedicalSchemaReadinessResult
        Dim key = MedicationCacheKey(connectionString)
        SyncLock MedicationReadyLock
            Dim expires As Date
            ' An entry counts only while less than ten minutes have passed since that stored
            ' success. Older entries fall through to a fresh inspection.
            If MedicationReadyCache.TryGetValue(key, expires) AndAlso Date.UtcNow - expires < MedicationReadyLifetime Then
                Return New MedicalSchemaReadinessResult() With {.IsReady = True, .UserMessage = ""}
            End If
        End SyncLock
        ' The lock is not held during the query, so callers racing on an expired entry may both
        ' inspect. Only ready results are stored, so a schema that is not ready is re-checked on
        ' every call.
        Dim result = Inspect(connectionString, MedicationRequirements)
        If result.IsReady Then
            SyncLock MedicationReadyLock
                MedicationReadyCache(key) = Date.UtcNow
            End SyncLock
        End If
        Return result
    End Function

    Private Shared Function MedicationCacheKey(connectionString As String) As String
        Dim id As String
        Try
            Dim builder As New SqlConnectionStringBuilder(connectionString)
            id = If(builder.IntegratedSecurity, "@integrated", builder.UserID) & "@" & builder.DataSource & "\" & builder.InitialCatalog
        Catch ex As ArgumentException
            id = "?"
        End Try
        Return "medication|" & id
    End Function

    ''' <summary>
    ''' Returns empty unless the result is not ready and its details carry Inspect's prefix. Up to
    ''' six entries are joined with an Arabic comma. Beyond six, a suffix gives the remaining count,
    ''' so eight missing items show six names and 2.
    ''' </summary>
    Public Shared Function MissingSummary(result As MedicalSchemaReadinessResult) As String
        If result Is Nothing OrElse result.IsReady Then Return ""
        Dim details = If(result.TechnicalDetails, "")
        If Not details.StartsWith("HOSPITAL_INPATIENT_SCHEMA_NOT_READY: ", StringComparison.Ordinal) Then Return ""
        Dim parts = details.Substring("HOSPITAL_INPATIENT_SCHEMA_NOT_READY: ".Length).Split(New String() {", "}, StringSplitOptions.RemoveEmptyEntries)
        If parts.Length = 0 Then Return ""
        Dim shown = String.Join("، ", parts.Take(6))
        Return shown & If(parts.Length > 6, " و" & (parts.Length - 6).ToString() & " أخرى", "")
    End Function

    Private Shared Function Inspect(connectionString As String, requirements As Dictionary(Of String, String)) As MedicalSchemaReadinessResult
        Try
            Using conn As New SqlConnection(connectionString)
                conn.Open()
                Dim missing As New List(Of String)()
                ' OBJECT_ID with N'U' resolves only user tables, so an absent table, or a name
                ' that is not a table, yields no rows.
                Using cmd As New SqlCommand("SELECT c.name FROM sys.columns c WHERE c.object_id=OBJECT_ID(@table,N'U')", conn)
                    cmd.CommandTimeout = 15
                    ' One command and one parameter are reused for every table; only the parameter
                    ' value changes on each pass.
                    Dim tableParam = cmd.Parameters.Add("@table", SqlDbType.NVarChar, 256)
                    For Each requirement In requirements
                        tableParam.Value = "dbo." & requirement.Key
                        Dim columns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                        Using reader = cmd.ExecuteReader()
                            While reader.Read()
                                columns.Add(reader.GetString(0))
                            End While
                        End Using
                        ' No columns means the table itself is absent, and it is recorded as the
                        ' bare table name. Otherwise each absent column is recorded as
                        ' Table.Column, compared case-insensitively.
                        If columns.Count = 0 Then
                            missing.Add(requirement.Key)
                        Else
                            For Each column In requirement.Value.Split(","c)
                                If Not columns.Contains(column) Then missing.Add(requirement.Key & "." & column)
                            Next
                        End If
                    Next
                End Using
                If missing.Count = 0 Then Return New MedicalSchemaReadinessResult() With {.IsReady = True, .UserMessage = ""}
                Return New MedicalSchemaReadinessResult() With {.IsReady = False, .UserMessage = UpdateMessage, .TechnicalDetails = "HOSPITAL_INPATIENT_SCHEMA_NOT_READY: " & String.Join(", ", missing)}
            End Using
        Catch ex As Exception
            ' Connection and query failures are handed to
            ' MedicalSchemaReadinessService.FromException rather than thrown.
            Return MedicalSchemaReadinessService.FromException(ex)
        End Try
    End Function
End Class
