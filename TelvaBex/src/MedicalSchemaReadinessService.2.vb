' Checks whether a SQL Server database has the dbo tables and columns, and a few key column types,
' that the medical encounter, service-execution, laboratory and lab-device features need. It turns
' the outcome, or any exception, into a MedicalSchemaReadinessResult with an Arabic user message
' and a technical code string. Entry points differ only in whether they open their own connection,
' reuse a caller's connection and transaction, or consult a shared cache of successes. All of them
' funnel into Inspect, which layers the checks: devices need laboratory, and laboratory needs
' execution. Failure details carry only exception type names and SQL error numbers, and
' SanitizeFailure accepts only the exact formats that Inspect and FromException produce.
' InspectStartup reads TblProgSetting to decide whether the medical checks apply, then combines
' the encounter, execution and laboratory results.
Imports System.Globalization
Imports System.Data.SqlClient

Public NotInheritable Class MedicalSchemaReadinessService

    Private Const AuditColumns As String = "SaveUser,SaveDate,SaveTime,EditUser,EditDate,EditTime,DeleteUser,DeleteDate,DeleteTime"
    ''' <summary>
    ''' User-facing texts, one per outcome kind. Inspect and SanitizeFailure choose the schema
    ''' messages by the most specific failing layer, and ClassifyInspectionMessage chooses the
    ''' permission, connection, login and inspection messages from exception codes. Machine-readable
    ''' detail goes only into TechnicalDetails, never into these texts.
    ''' </summary>
    Private Const EncounterMessage As String = "بنية قاعدة بيانات الزيارات الطبية غير مكتملة. " &
        "يلزم تطبيق تحديث النظام المعتمد قبل الحفظ أو الإنهاء. " &
        "قد تظل قراءة السجلات السابقة متاحة. " &
        "لم يتم تعديل البيانات."
    Private Const ExecutionMessage As String = "بنية قاعدة بيانات تنفيذ الخدمات الطبية غير مكتملة. " &
        "يلزم تطبيق تحديث النظام المعتمد قبل تنفيذ الخدمات. " &
        "لم يتم تعديل البيانات."
    Private Const LaboratoryMessage As String = "قاعدة بيانات المختبر تحتاج تحديثاً معتمداً قبل إدخال النتائج أو نشرها. " &
        "لم يتم تعديل البيانات."
    Private Const DeviceMessage As String = "جداول ربط أجهزة التحاليل غير جاهزة في قاعدة البيانات. " &
        "طبّق تحديث النظام المعتمد قبل استقبال نتائج الأجهزة. " &
        "الإدخال اليدوي يعمل كالمعتاد."
    ''' <summary>
    ''' Returned for every ready result, including cache hits and startup databases where the
    ''' medical checks are skipped.
    ''' </summary>
    Private Const ReadyMessage As String = "قاعدة البيانات الطبية جاهزة."
    ''' <summary>
    ''' Chosen when the failure chain contains UnauthorizedAccessException, which Inspect and
    ''' InspectStartup raise themselves when a table shows no columns and the login lacks VIEW
    ''' DEFINITION. It is also chosen for the SQL error numbers listed in the permission case of
    ''' ClassifyInspectionMessage.
    ''' </summary>
    Private Const PermissionMessage As String = "صلاحيات حساب قاعدة البيانات لا تكفي لفحص البنية الطبية. " &
        "يلزم توفير صلاحية عرض التعريفات VIEW DEFINITION أو صلاحيات الوصول المناسبة للجداول المطلوبة. " &
        "لم يتم تعديل البيانات."
    Private Const ConnectionMessage As String = "تعذر الاتصال بقاعدة البيانات الطبية. " &
        "تحقق من إعدادات الاتصال وتوفر الخادم، ثم أعد المحاولة. " &
        "لم يتم تعديل البيانات."
    Private Const LoginMessage As String = "تعذر تسجيل الدخول إلى قاعدة البيانات الطبية أو فتحها بهذا الحساب. " &
        "تحقق من حساب الاتصال وصلاحية الوصول إلى القاعدة. " &
        "لم يتم تعديل البيانات."
    Private Const InspectionMessage As String = "تعذر إتمام فحص جاهزية قاعدة البيانات الطبية. " &
        "راجع التفاصيل الفنية أو تواصل مع الدعم. " &
        "لم يتم تعديل البيانات."

    ''' <summary>
    ''' Each entry maps a dbo table name to a comma-separated column list with no spaces, which is
    ''' split on commas exactly as written. Extra columns in the database are ignored. Every column
    ''' listed here also becomes an allowed "Missing ..." or "Invalid type/nullability ..." entry in
    ''' SanitizeFailure, so a rename must happen in this list for both checks to stay consistent.
    ''' </summary>
    Private Shared ReadOnly EncounterRequirements As New Dictionary(Of String, String) From {
        {
            "TblDoctorEncounter",
            "IDNumber,FatoraID,SickNo,DocNo,EiadaNo,EiadaTypeNo,EncounterDate,EncounterTime,EncounterType,Status,VersionNo,Del,EnterNo,RowVersion,ParentEncounterID,ChiefComplaint,SubjectiveSummary,ObjectiveSummary,AssessmentSummary,PlanSummary,PatientInstructions,FollowUpDate,SignedUser,SignedDate,SignedTime,IsCompleted,CompletedUser,CompletedDate,CompletedTime,SaveUser,SaveDate,SaveTime,EditUser,EditDate,EditTime,DeleteUser,DeleteDate,DeleteTime"
        },
        {
            "TblDoctorEncounterFieldValue",
            "IDNumber,EncounterID,FormID,FormVersionNo,FieldKey,RepeatIndex,ValueType,ValueText,ValueNumber,ValueDate,Del,SaveUser,SaveDate,SaveTime,EditUser,EditDate,EditTime,DeleteUser,DeleteDate,DeleteTime"
        },
        {
            "TblKhedma",
            "IDNumber,FatoraID,SickNo,DocNo,EiadaNo,SaveDate,SaveTime,Del,VisitDon,PatientHistory,MainComplain,Examination,UltraSound,Advice,Prescription"
        },
        {
            "TblFatoraHaraka",
            "FatoraID,DocNo,EiadaNo,HospitalInfo,HideRow"
        },
        {
            "TblEwa",
            "EnterNo,SickNo,EiadaNo,FileExit,ExitDate,Del"
        },
        {
            "TblSick",
            "SickNo,Del"
        }
    }

    ''' <summary>
    ''' Checked for execution and, first, for every laboratory and device inspection. It shares
    ''' tables with the encounter list but asks for different columns: TblDoctorEncounter needs only
    ''' the columns used to link a service to an encounter. Passing this check says nothing about
    ''' encounter readiness.
    ''' </summary>
    Private Shared ReadOnly ExecutionRequirements As New Dictionary(Of String, String) From {
        {
            "TblFatoraHaraka",
            "IDNumber,FatoraID,DocumentType,MedicalServiceID,HospitalInfo,HideRow,ItemID,ItemName,EiadaNo,EiadaTypeNo,DocNo,Kmia,LabResult,LabMahlolNo,LineIndex"
        },
        {
            "TblKhedma",
            "FatoraID,SickNo,SourceEncounterID,SaveDate,SaveTime,Del"
        },
        {
            "TblItem",
            "ItemID,ItemType"
        },
        {
            "TblUser",
            "UserNo,DocNo"
        },
        {
            "TblSheet",
            "SheetID"
        },
        {
            "TblDocEiada",
            "DocNo,EiadaNo,Del"
        },
        {
            "TblDoctorEncounter",
            "IDNumber,SickNo,DocNo,EiadaNo,Del"
        },
        {
            "TblSick",
            "SickNo,SickName"
        },
        {
            "TblEiada",
            "EiadaNo,EiadaName,Del"
        },
        {
            "TblDoctor",
            "DocNo,DocName,Del"
        },
        {
            "TblScanner",
            "IDNumber,MedicalServiceID,DocumentID,DocumentType,FileName,FileType,FileGroup,FileData,SaveUser,SaveDate,SaveTime,DeleteUser,DeleteDate,DeleteTime,Del,DelNote"
        },
        {
            "TblMedicalServiceExecution",
            "IDNumber,MedicalServiceID,FatoraID,DocumentType,SickNo,SourceEncounterID,ItemID,ItemName,EiadaNo,EiadaTypeNo,DocNo,Quantity,RequestedDate,Status,Documentation,LabResult,LabMahlolNo,RowVersion,CreatedAt,CreatedBy,UpdatedAt,UpdatedBy"
        },
        {
            "TblMedicalServiceEvent",
            "IDNumber,MedicalServiceID,EventType,OldStatus,NewStatus,Reason,Documentation,LabResult,LabMahlolNo,AttachmentID,CreatedAt,CreatedBy"
        },
        {
            "TblMedicalServiceInvoiceState",
            "FatoraID,DocumentType,SickNo,IsPublishing,AttemptID,SnapshotXml,UpdatedAt,UpdatedBy"
        }
    }

    ''' <summary>
    ''' Used only after the execution list has passed in the same Inspect call, so a database
    ''' missing execution tables reports the execution failure and never reaches these tables.
    ''' </summary>
    Private Shared ReadOnly LaboratoryRequirements As New Dictionary(Of String, String) From {
        {
            "TblHospitalTemplateState",
            "TemplateKey,TemplateVersion,SourceSha256,BaseReady,CatalogReady,Del,SaveUser,SaveDate,SaveTime,EditUser,EditDate,EditTime"
        },
        {
            "TblHospitalTemplateMap",
            "TemplateKey,EntityType,SourceKey,TargetID,Del,SaveUser,SaveDate,SaveTime"
        },
        {
            "TblLabSpecimenNo",
            "IDNumber,SaveUser,SaveDate,SaveTime"
        },
        {
            "TblLabSpecimen",
            "IDNumber,AccessionNo,AccessionText,FatoraID,DocumentType,SickNo,EiadaNo,SpecimenStatus,CollectedAt,ReceivedAt,RejectedAt,RejectionReason,Del,DailyDate,DailyNo,TubeIndex,TubeTypeID,TubeName"
        },
        {
            "TblLabSpecimenDayNo",
            "EiadaNo,DailyDate,LastNo,SaveUser,SaveDate,SaveTime,EditUser,EditDate,EditTime,Del"
        },
        {
            "TblLabSpecimenService",
            "IDNumber,SpecimenID,MedicalServiceID,Del"
        },
        {
            "TblLabResultTemplate",
            "IDNumber,TemplateName,TemplateKind,TemplateTitle,IsActive,Del,TubeTypeID"
        },
        {
            "TblLabResultTemplateField",
            "IDNumber,TemplateID,FieldKey,FieldLabel,FieldKind,UnitLabel,GroupName,DisplayOrder,IsRequired,ConfigOptions,Del"
        },
        {
            "TblLabReferenceRange",
            "IDNumber,TemplateFieldID,Sex,AgeFrom,AgeTo,Method,UnitLabel,ExpectedText,Del"
        },
        {
            "TblLabServiceTemplateMap",
            "IDNumber,ItemID,TemplateID,Del"
        },
        {
            "TblLabResultReport",
            "IDNumber,MedicalServiceID,SpecimenID,TemplateID,RevisionNo,CorrectedFromID,CorrectionReason,ReportStatus,AccessionText,TestDate,Method,EnteredBy,PublishedAt,NarrativeResult,ReportGroupName,ReportGroupOrder,TestNameSnapshot,Del"
        },
        {
            "TblLabResultValue",
            "IDNumber,ReportID,TemplateFieldID,FieldKey,FieldLabel,FieldKind,IsRequired,ConfigOptions,GroupName,UnitLabel,ValueText,ExpectedText,DisplayOrder,ProfileID,ReagentLotID,InstrumentName,MethodName,ReagentLotName,ResultFlag,ReferenceIsOverride,ReferenceOriginalText,ReferenceEditedBy,ReferenceEditedAt,Del"
        },
        {
            "TblLabInstrument",
            "IDNumber,InstrumentName,ModelName,SerialNumber,EiadaNo,IsActive,Del"
        },
        {
            "TblLabAssayProfile",
            "IDNumber,TemplateFieldID,InstrumentID,ProfileName,SpecimenType,MethodName,UnitLabel,IsActive,Del"
        },
        {
            "TblLabReagentLot",
            "IDNumber,ProfileID,ReagentName,LotNumber,ExpiryDate,IsActive,Del"
        },
        {
            "TblLabProfileReference",
            "IDNumber,ProfileID,Sex,AgeFromDays,AgeToDays,ExpectedText,NumericLow,NumericHigh,CriticalLow,CriticalHigh,EffectiveFrom,EffectiveTo,Del"
        },
        {
            "TblLabQcRecord",
            "IDNumber,ProfileID,ReagentLotID,RunAt,ControlName,TargetText,ObservedText,Passed,Notes"
        },
        {
            "TblLabReportGroup",
            "IDNumber,GroupKey,GroupName,DisplayOrder,IsActive,Del"
        },
        {
            "TblLabServiceReportGroup",
            "ItemID,GroupID,IsCustomized"
        },
        {
            "TblLabResultApproval",
            "IDNumber,ReportID,MedicalServiceID,ApprovedBy,ApprovedAt,Origin,Note,RevokedBy,RevokedAt,RevokeReason,SaveUser,SaveDate,SaveTime,Del"
        },
        {
            "TblLabResultLineApproval",
            "IDNumber,ReportID,ValueID,FieldKey,ApprovedBy,ApprovedAt,Origin,RevokedBy,RevokedAt,RevokeReason,SaveUser,SaveDate,SaveTime,Del"
        },
        {
            "TblLabServiceOrder",
            "ItemID,DisplayOrder,SaveUser,SaveDate,SaveTime,EditUser,EditDate,EditTime,Del"
        },
        {
            "TblLabTubeType",
            "IDNumber,TubeName,TubeKind,ColorName,DisplayOrder,IsActive,SaveUser,SaveDate,SaveTime,EditUser,EditDate,EditTime,Del"
        }
    }

    ''' <summary>
    ''' Used only after the laboratory list passes. TblLabInstrument appears in both lists: the
    ''' laboratory list checks its catalog columns and this list adds the device-listening columns.
    ''' A database can therefore be laboratory-ready while device reception is not.
    ''' </summary>
    Private Shared ReadOnly DeviceRequirements As New Dictionary(Of String, String) From {
        {
            "TblLabInstrument",
            "IDNumber,InstrumentName,EiadaNo,IsActive,Del,Protocol,ListenPort,HostMachine,IsListening,DeviceIp,CharsetName,LastMessageAt,DeviceFamily"
        },
        {
            "TblLabDeviceMessage",
            "IDNumber,InstrumentID,ReceivedAt,RemoteIp,HostMachine,MessageControlID,MessageType,ProcessingID,SampleID,RawText,RawHash,Status,ErrorText,ParsedAt"
        },
        {
            "TblLabDeviceCodeMap",
            "IDNumber,InstrumentID,DeviceCode,DeviceName,TemplateFieldID,DeviceUnit,UnitFactor,DecimalPlaces,IsActive,LastSeenAt,Del"
        },
        {
            "TblLabDeviceResult",
            "IDNumber,MessageID,InstrumentID,SpecimenID,MedicalServiceID,TemplateFieldID,FieldKey,DeviceCode,DeviceName,RawValue,RawUnit,ConvertedValue,TargetUnit,ReferenceText,FlagText,AnalyzedAt,Status,StatusReason,AppliedReportID,ResolvedBy,ResolvedAt"
        }
    }

    ' تذكر آخر نجاح لكل نطاق اتصال حتى لا تُفحص قاعدة البيانات بتردد عال.
    Private Shared ReadOnly ReadyCache As New Dictionary(Of String, Date)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Guards every read and write of ReadyCache. Inspection itself runs outside the lock, so two
    ''' callers that miss at the same moment may both query the catalog, and both then store a
    ''' timestamp.
    ''' </summary>
    Private Shared ReadOnly ReadyCacheLock As New Object()
    ''' <summary>
    ''' A success older than this is ignored and the database is inspected again. Failures are never
    ''' stored, so a broken schema is re-checked on every call.
    ''' </summary>
    Private Shared ReadOnly ReadyCacheLifetime As TimeSpan = TimeSpan.FromMinutes(10)

    ''' <summary>
    ''' Never called; every member is Shared and used without an instance.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Opens and disposes a fresh connection for this call only, so connection failures come back
    ''' as a result instead of an exception.
    ''' </summary>
    Public Shared Function InspectEncounters(connectionString As String) As MedicalSchemaReadinessResult
        Return InspectConnectionString(connectionString, execution:=False)
    End Function

    Public Shared Function InspectServiceExecution(connectionString As String) As MedicalSchemaReadinessResult
        Return InspectConnectionString(connectionString, execution:=True)
    End Function

    Public Shared Function InspectLaboratory(connectionString As String) As MedicalSchemaReadinessResult
        Return InspectConnectionString(connectionString, execution:=True, laboratory:=True)
    End Function

    ''' <summary>
    ''' Devices implies laboratory and execution. A failure in a lower layer is returned as that
    ''' layer's result, with that layer's message.
    ''' </summary>
    Public Shared Function InspectLaboratoryDevices(connectionString As String) As MedicalSchemaReadinessResult
        Return InspectConnectionString(connectionString, execution:=True, laboratory:=True, devices:=True)
    End Function

    ''' <summary>
    ''' The connection must already be open. A non-null transaction must belong to this same
    ''' connection, and every catalog query runs inside it.
    ''' </summary>
    Public Shared Function InspectLaboratoryDevices(connection As SqlConnection, transaction As SqlTransaction) As MedicalSchemaReadinessResult
        Return Inspect(connection, transaction, True, True, True)
    End Function

    ''' <summary>
    ''' Runs only the encounter list. Unlike the other layers, it does not check the execution list
    ''' first.
    ''' </summary>
    Public Shared Function InspectEncounters(connection As SqlConnection, transaction As SqlTransaction) As MedicalSchemaReadinessResult
        Return Inspect(connection, transaction, execution:=False)
    End Function

    Public Shared Function InspectServiceExecution(connection As SqlConnection, transaction As SqlTransaction) As MedicalSchemaReadinessResult
        Return Inspect(connection, transaction, execution:=True)
    End Function

    Public Shared Function InspectLaboratory(connection As SqlConnection, transaction As SqlTransaction) As MedicalSchemaReadinessResult
        Return Inspect(connection, transaction, True, True)
    End Function

    ''' <summary>
    ''' Uses the cache keyed by server, database and login. The command runs with no transaction, so
    ''' a connection holding a pending local transaction is rejected by SqlClient and comes back as
    ''' an inspection failure. Such callers need the transaction overload.
    ''' </summary>
    Friend Shared Function InspectLaboratoryCached(connection As SqlConnection) As MedicalSchemaReadinessResult
        Return InspectCached(connection, "laboratory", True, True, False)
    End Function

    ''' <summary>
    ''' A device success also stores timestamps for the laboratory and execution keys, so later
    ''' cached checks of those layers return at once.
    ''' </summary>
    Friend Shared Function InspectLaboratoryDevicesCached(connection As SqlConnection) As MedicalSchemaReadinessResult
        Return InspectCached(connection, "devices", True, True, True)
    End Function

    ''' <summary>
    ''' The connection is opened before the cache is consulted, so even a cache hit pays for one
    ''' open. Errors in the connection string or in opening it become results through FromException.
    ''' </summary>
    Friend Shared Function InspectLaboratoryCached(connectionString As String) As MedicalSchemaReadinessResult
        Try
            Using openConnection As New SqlConnection(connectionString)
                openConnection.Open()
                Return InspectCached(openConnection, "laboratory", True, True, False)
            End Using
        Catch ex As Exception
            Return FromException(ex)
        End Try
    End Function

    ''' <summary>
    ''' The encounter cache key is only ever filled by an encounter success; success of another
    ''' layer does not mark encounters ready.
    ''' </summary>
    Friend Shared Function InspectEncountersCached(connectionString As String) As MedicalSchemaReadinessResult
        Try
            Using openConnection As New SqlConnection(connectionString)
                openConnection.Open()
                Return InspectCached(openConnection, "encounters", False, False, False)
            End Using
        Catch ex As Exception
            Return FromException(ex)
        End Try
    End Function

    Friend Shared Function InspectServiceExecutionCached(connection As SqlConnection) As MedicalSchemaReadinessResult
        Return InspectCached(connection, "execution", True, False, False)
    End Function

    Friend Shared Function InspectServiceExecutionCached(connectionString As String) As MedicalSchemaReadinessResult
        Try
            Using openConnection As New SqlConnection(connectionString)
                openConnection.Open()
                Return InspectCached(openConnection, "execution", True, False, False)
            End Using
        Catch ex As Exception
            Return FromException(ex)
        End Try
    End Function

    ''' <summary>
    ''' Drops every cached success for all kinds and connections, so the next cached call of each
    ''' kind queries the catalog again.
    ''' </summary>
    Friend Shared Sub ResetReadinessCache()
        SyncLock ReadyCacheLock
            ReadyCache.Clear()
        End SyncLock
    End Sub

    Private Shared Function InspectCached(connection As SqlConnection, kind As String, execution As Boolean,
                                          laboratory As Boolean, devices As Boolean) As MedicalSchemaReadinessResult
        ' A missing or closed connection skips the cache entirely. Inspect then fails in
        ' ValidateConnection and returns the generic inspection message.
        If connection Is Nothing OrElse connection.State <> ConnectionState.Open Then
            Return Inspect(connection, Nothing, execution, laboratory, devices)
        End If

        ' The key has the form kind|server|database|login, for example
        ' "laboratory|srv01|Clinic|appuser". It is compared without regard to case, so the same
        ' database reached under another login is cached separately.
        Dim key As String = ReadyCacheKey(connection, kind)
        SyncLock ReadyCacheLock
            Dim readyAt As Date
            ' A hit builds a fresh result, so callers may change the returned object without
            ' affecting later calls.
            If ReadyCache.TryGetValue(key, readyAt) AndAlso Date.UtcNow - readyAt < ReadyCacheLifetime Then
                Return New MedicalSchemaReadinessResult With {
                    .IsReady = True,
                    .UserMessage = ReadyMessage
                }
            End If
        End SyncLock

        Dim result As MedicalSchemaReadinessResult = Inspect(connection, Nothing, execution, laboratory, devices)
        ' Only success is remembered; a not-ready or failed inspection is returned unchanged and
        ' retried next time.
        If result.IsReady Then
            SyncLock ReadyCacheLock
                Dim readyNow As Date = Date.UtcNow
                ReadyCache(key) = readyNow
                ' Safe to infer because Inspect checks each lower layer before a higher one: a
                ' device success proves laboratory and execution, and a laboratory success proves
                ' execution. Since device calls also pass laboratory=True, they mark all three
                ' keys.
                If devices Then ReadyCache(ReadyCacheKey(connection, "laboratory")) = readyNow
                If laboratory Then ReadyCache(ReadyCacheKey(connection, "execution")) = readyNow
            End SyncLock
        End If
        Return result
    End Function

    Private Shared Function ReadyCacheKey(connection As SqlConnection, kind As String) As String
        Dim userName As String
        Try
            ' The login name is read back from the opened connection's string. Integrated security
            ' is collapsed into one marker, so all Windows logins share one entry per server and
            ' database.
            Dim builder As New SqlConnectionStringBuilder(connection.ConnectionString)
            userName = If(builder.IntegratedSecurity, "@integrated", builder.UserID)
        Catch ex As ArgumentException
            ' A connection string that the builder cannot parse still yields a usable key; every
            ' such connection shares the "?" login slot.
            userName = "?"
        End Try
        Return kind & "|" & connection.DataSource & "|" & connection.Database & "|" & userName
    End Function

    Public Shared Function FromException(ex As Exception) As MedicalSchemaReadinessResult
        ' Only type names and SQL error numbers are recorded, never exception messages. This keeps
        ' server names, SQL text and data out of TechnicalDetails and the user message.
        Dim components As New List(Of String)()
        Dim current As Exception = ex
        ' Walks at most eight levels of the InnerException chain, outermost first. Deeper
        ' exceptions are ignored, and the loop stops early when the chain ends.
        For depth As Integer = 0 To 7
            If current Is Nothing Then Exit For
            Dim schemaEx As MedicalSchemaNotReadyException = TryCast(current, MedicalSchemaNotReadyException)
            ' A readiness exception anywhere in the chain wins: its own result is re-checked by
            ' SanitizeFailure, and the components gathered from outer exceptions are discarded.
            If schemaEx IsNot Nothing Then
                Return SanitizeFailure(schemaEx.Result)
            End If
            Dim sqlEx As SqlException = TryCast(current, SqlException)
            ' This is tested before the more general types. Number, State and Class are written
            ' with the invariant culture, so ClassifyInspectionMessage and SanitizeFailure can
            ' parse them back.
            If sqlEx IsNot Nothing Then
                components.Add("SqlException Number=" & sqlEx.Number.ToString(CultureInfo.InvariantCulture) &
                    " State=" & sqlEx.State.ToString(CultureInfo.InvariantCulture) &
                    " Class=" & sqlEx.Class.ToString(CultureInfo.InvariantCulture))
            ElseIf TypeOf current Is TimeoutException Then
                components.Add("TimeoutException")
            ElseIf TypeOf current Is UnauthorizedAccessException Then
                components.Add("UnauthorizedAccessException")
            ElseIf TypeOf current Is ArgumentException Then
                components.Add("ArgumentException")
            ElseIf TypeOf current Is InvalidOperationException Then
                components.Add("InvalidOperationException")
            Else
                components.Add("Exception")
            End If
            current = current.InnerException
        Next

        ' Components are joined outermost first, for example "MEDICAL_SCHEMA_INSPECTION_FAILED:
        ' InvalidOperationException; SqlException Number=18456 State=1 Class=14". With a null
        ' exception the list stays empty, and the generic inspection message results.
        Dim details As String = "MEDICAL_SCHEMA_INSPECTION_FAILED: " & String.Join("; ", components)
        Return New MedicalSchemaReadinessResult With {
            .IsReady = False,
            .UserMessage = ClassifyInspectionMessage(details),
            .TechnicalDetails = details
        }
    End Function

    Private Shared Function ClassifyInspectionMessage(details As String) As String
        ' A permission marker anywhere in the details outranks every SQL number, so a missing VIEW
        ' DEFINITION is never reported as a connection problem.
        If details.Contains("UnauthorizedAccessException") Then Return PermissionMessage
        ' SQL numbers are examined in the order they appear, so the outermost exception with a
        ' listed number decides. Numbers outside every case are skipped. The pattern allows a
        ' leading minus, so the -2 case can match.
        For Each match As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(details, "SqlException Number=(-?[0-9]+)")
            Dim number As Integer
            If Integer.TryParse(match.Groups(1).Value, number) Then
                Select Case number
                    Case 916, 4060, 18452, 18456
                        Return LoginMessage
                    Case 207, 208, 2812
                        ' These numbers lead to the encounter schema message even when a higher
                        ' layer was being inspected.
                        Return EncounterMessage
                    Case -2, 2, 20, 40, 53, 64, 121, 233, 258, 10053, 10054, 10060, 10061
                        Return ConnectionMessage
                    Case 229, 230, 262, 297, 300
                        Return PermissionMessage
                End Select
            End If
        Next
        ' Reached only when no listed SQL number matched. InvalidOperationException, for example
        ' from a closed connection or a failed ValidateConnection, falls through to the generic
        ' message.
        If details.Contains("TimeoutException") OrElse details.Contains("ArgumentException") Then Return ConnectionMessage
        Return InspectionMessage
    End Function

    Friend Shared Function SanitizeFailure(result As MedicalSchemaReadinessResult) As MedicalSchemaReadinessResult
        ' A missing result is treated as an unknown failure, which yields the generic inspection
        ' message with an empty component list.
        If result Is Nothing Then Return FromException(Nothing)

        Dim technical As String = If(result.TechnicalDetails, "")
        ' The first accepted shape is exactly what FromException writes: the fixed prefix followed
        ' by at most eight known components. The user message is then recomputed from those codes,
        ' so whatever UserMessage the result carried is replaced.
        If System.Text.RegularExpressions.Regex.IsMatch(technical, "\AMEDICAL_SCHEMA_INSPECTION_FAILED: (?:(?:SqlException Number=-?[0-9]+ State=[0-9]+ Class=[0-9]+|TimeoutException|UnauthorizedAccessException|ArgumentException|InvalidOperationException|Exception)(?:; )?){0,8}\z") Then
            Return New MedicalSchemaReadinessResult With {
                .IsReady = False,
                .UserMessage = ClassifyInspectionMessage(result.TechnicalDetails),
                .TechnicalDetails = result.TechnicalDetails
            }
        End If

        ' The second accepted shape is schema problems. Every entry must be one of the strings
        ' Inspect or ValidateCriticalType can produce for a column named in one of the four
        ' requirement lists. The set is rebuilt on each call.
        Dim allowed As New HashSet(Of String)(StringComparer.Ordinal)
        For Each requirements As Dictionary(Of String, String) In {EncounterRequirements, ExecutionRequirements, LaboratoryRequirements, DeviceRequirements}
            For Each required As KeyValuePair(Of String, String) In requirements
                For Each column As String In required.Value.Split(","c)
                    allowed.Add("Missing dbo." & required.Key & "." & column)
                    allowed.Add("Invalid type/nullability dbo." & required.Key & "." & column)
                Next
            Next
        Next

        Dim lines As String() = If(result.TechnicalDetails, "").Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        ' One line comes from Inspect; two lines come from InspectStartup, which joins the
        ' encounter and execution details. Anything else is replaced by the generic failure, so
        ' unexpected text never reaches the caller.
        If lines.Length = 0 OrElse lines.Length > 2 Then Return FromException(Nothing)

        Dim hasExecutionLine As Boolean = False
        Dim hasLabLine As Boolean = False
        Dim hasDeviceLine As Boolean = False
        For Each line As String In lines
            Dim prefix As String
            If line.StartsWith("MEDICAL_ENCOUNTER_SCHEMA_NOT_READY: ", StringComparison.Ordinal) Then
                prefix = "MEDICAL_ENCOUNTER_SCHEMA_NOT_READY: "
            ElseIf line.StartsWith("MEDICAL_SERVICE_EXECUTION_SCHEMA_NOT_READY: ", StringComparison.Ordinal) Then
                prefix = "MEDICAL_SERVICE_EXECUTION_SCHEMA_NOT_READY: "
                hasExecutionLine = True
            ElseIf line.StartsWith("MEDICAL_LABORATORY_SCHEMA_NOT_READY: ", StringComparison.Ordinal) Then
                prefix = "MEDICAL_LABORATORY_SCHEMA_NOT_READY: "
                hasLabLine = True
            ElseIf line.StartsWith("MEDICAL_LAB_DEVICE_SCHEMA_NOT_READY: ", StringComparison.Ordinal) Then
                prefix = "MEDICAL_LAB_DEVICE_SCHEMA_NOT_READY: "
                hasDeviceLine = True
            Else
                Return FromException(Nothing)
            End If
            ' Items are split on "; " exactly as Inspect joins them. A line holding only the
            ' prefix yields one empty item, which is not allowed and makes the whole result
            ' generic. Any known column is accepted under any prefix.
            For Each item As String In line.Substring(prefix.Length).Split(New String() {"; "}, StringSplitOptions.None)
                If Not allowed.Contains(item) Then Return FromException(Nothing)
            Next
        Next
        Return New MedicalSchemaReadinessResult With {
            .IsReady = False,
            .UserMessage = If(hasDeviceLine, DeviceMessage, If(hasLabLine, LaboratoryMessage, If(hasExecutionLine, ExecutionMessage, EncounterMessage))),
            .TechnicalDetails = String.Join(Environment.NewLine, lines)
        }
    End Function

    Private Shared Function InspectConnectionString(connectionString As String, execution As Boolean, Optional laboratory As Boolean = False, Optional devices As Boolean = False) As MedicalSchemaReadinessResult
        Try
            ' The connection lives only for this inspection. Inspect receives no transaction, so
            ' its catalog reads run outside any caller transaction.
            Using openConnection As New SqlConnection(connectionString)
                openConnection.Open()
                Return Inspect(openConnection, Nothing, execution, laboratory, devices)
            End Using
        Catch ex As Exception
            Return FromException(ex)
        End Try
    End Function

    Private Shared Sub ValidateConnection(connection As SqlConnection, transaction As SqlTransaction)
        If connection Is Nothing OrElse connection.State <> ConnectionState.Open Then
            ' These exceptions carry no message on purpose; FromException keeps only their type
            ' names. A closed or null connection ends in the generic message, and a mismatched
            ' transaction ends in the connection message.
            Throw New InvalidOperationException()
        End If
        ' SqlTransaction.Connection becomes null once the transaction is committed or rolled back.
        ' Passing a finished transaction therefore fails here as a mismatch.
        If transaction IsNot Nothing AndAlso Not Object.ReferenceEquals(transaction.Connection, connection) Then
            Throw New ArgumentException()
        End If
    End Sub

    Private Shared Function Inspect(connection As SqlConnection, transaction As SqlTransaction, execution As Boolean, Optional laboratory As Boolean = False, Optional devices As Boolean = False) As MedicalSchemaReadinessResult
        Try
            ValidateConnection(connection, transaction)

            ' Lower layers are checked first by recursion: devices checks laboratory, which in
            ' turn checks execution. The first failing layer's result is returned unchanged, with
            ' its own message and prefix.
            If devices Then
                Dim laboratoryCore As MedicalSchemaReadinessResult = Inspect(connection, transaction, True, True, False)
                If Not laboratoryCore.IsReady Then Return laboratoryCore
            ElseIf laboratory Then
                Dim executionBase As MedicalSchemaReadinessResult = Inspect(connection, transaction, True, False, False)
                If Not executionBase.IsReady Then Return executionBase
            End If

            ' The most specific flag picks the list, regardless of the execution flag. For
            ' example, laboratory=True with execution=False still checks the laboratory tables.
            Dim requirements As Dictionary(Of String, String) = If(devices, DeviceRequirements, If(laboratory, LaboratoryRequirements, If(execution, ExecutionRequirements, EncounterRequirements)))
            ' Asked before reading the catalog. Catalog views show only objects the login has some
            ' permission on, so an empty table result is ambiguous without this answer.
            Dim canIdentifyMissing As Boolean = CanIdentifyMissingObjects(connection, transaction)
            Dim problems As New List(Of String)()
            Dim tableColumns As New Dictionary(Of String, Dictionary(Of String, Integer())) _
                (StringComparer.OrdinalIgnoreCase)

            Using selectTablesCommand As New SqlCommand("", connection, transaction)
                selectTablesCommand.CommandTimeout = 30
                Dim tableParameters As New List(Of String)()
                Dim parameterIndex As Integer = 0
                ' Each required table name is bound as its own parameter, @t0, @t1 and so on, in
                ' dictionary order. The IN list therefore holds parameter names only and no table
                ' text.
                For Each required As KeyValuePair(Of String, String) In requirements
                    Dim parameterName As String = "@t" & parameterIndex.ToString(CultureInfo.InvariantCulture)
                    tableParameters.Add(parameterName)
                    selectTablesCommand.Parameters.Add(parameterName, SqlDbType.NVarChar, 128).Value = required.Key
                    parameterIndex += 1
                Next

                ' فحص CATALOG باستعلام دقيق: اسم الجدول + اسم العمود + نوع العمود (Metadata).
                selectTablesCommand.CommandText =
                    "SELECT t.name,c.name,c.system_type_id,c.is_nullable,c.scale " &
                    "FROM sys.tables t " &
                    "JOIN sys.schemas s ON s.schema_id=t.schema_id " &
                    "JOIN sys.columns c ON c.object_id=t.object_id " &
                    "WHERE s.name=N'dbo' AND t.name IN (" & String.Join(",", tableParameters) & ")"
                ' Each row becomes an array of three values: system type id, 1 or 0 for nullable,
                ' and scale. Those are the indexes ValidateCriticalType reads. Table and column
                ' lookups ignore case, whatever the database collation is.
                Using reader As SqlDataReader = selectTablesCommand.ExecuteReader()
                    While reader.Read()
                        Dim columns As Dictionary(Of String, Integer()) = Nothing
                        If Not tableColumns.TryGetValue(reader.GetString(0), columns) Then
                            columns = New Dictionary(Of String, Integer())(StringComparer.OrdinalIgnoreCase)
                            tableColumns.Add(reader.GetString(0), columns)
                        End If
                        columns(reader.GetString(1)) = New Integer() {
                            Convert.ToInt32(reader(2), CultureInfo.InvariantCulture),
                            If(reader.GetBoolean(3), 1, 0),
                            Convert.ToInt32(reader(4), CultureInfo.InvariantCulture)
                        }
                    End While
                End Using
            End Using

            For Each required As KeyValuePair(Of String, String) In requirements
                Dim actualColumns As Dictionary(Of String, Integer()) = Nothing
                ' A table absent from the catalog result is treated as having no columns, so each
                ' of its required columns is reported as missing. For example, a missing TblSheet
                ' gives "Missing dbo.TblSheet.SheetID".
                If Not tableColumns.TryGetValue(required.Key, actualColumns) Then
                    actualColumns = New Dictionary(Of String, Integer())(StringComparer.OrdinalIgnoreCase)
                End If
                ' Without VIEW DEFINITION, an empty table may simply be invisible. The whole
                ' inspection then stops at the first such table and reports a permission failure
                ' instead of a list of missing columns.
                If actualColumns.Count = 0 AndAlso Not canIdentifyMissing Then
                    Return FromException(New UnauthorizedAccessException())
                End If
                Dim expectedColumns As String() = required.Value.Split(","c)
                For Each column As String In expectedColumns
                    Dim metadata As Integer() = Nothing
                    If Not actualColumns.TryGetValue(column, metadata) Then
                        problems.Add("Missing dbo." & required.Key & "." & column)
                    Else
                        ' Present columns get a type check only where ValidateCriticalType has a
                        ' rule for them; all other columns pass on presence alone.
                        ValidateCriticalType(required.Key, column, metadata, problems)
                    End If
                Next
            Next

            If problems.Count = 0 Then
                Return New MedicalSchemaReadinessResult With {
                    .IsReady = True,
                    .UserMessage = ReadyMessage
                }
            End If

            Return New MedicalSchemaReadinessResult With {
                .IsReady = False,
                .UserMessage = If(devices, DeviceMessage, If(laboratory, LaboratoryMessage, If(execution, ExecutionMessage, EncounterMessage))),
                .TechnicalDetails = If(devices, "MEDICAL_LAB_DEVICE_SCHEMA_NOT_READY: ", If(laboratory, "MEDICAL_LABORATORY_SCHEMA_NOT_READY: ", If(execution, "MEDICAL_SERVICE_EXECUTION_SCHEMA_NOT_READY: ", "MEDICAL_ENCOUNTER_SCHEMA_NOT_READY: "))) &
                    String.Join("; ", problems)
            }
        Catch ex As Exception
            ' Any SQL or other error during the checks, including those from the recursive
            ' lower-layer calls, becomes a sanitized failure result instead of an exception.
            Return FromException(ex)
        End Try
    End Function

    Private Shared Function CanIdentifyMissingObjects(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        Using permissionCommand As New SqlCommand(
            "SELECT ISNULL(HAS_PERMS_BY_NAME(DB_NAME(),N'DATABASE',N'VIEW DEFINITION'),0)",
            connection,
            transaction)
            ' HAS_PERMS_BY_NAME returns NULL for an unknown securable, and ISNULL maps that to 0.
            ' Only an explicit 1 counts as being able to tell missing objects from hidden ones.
            Return Convert.ToInt32(permissionCommand.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    Private Shared Sub ValidateCriticalType(table As String, column As String, metadata As Integer(), problems As List(Of String))
        ' An expectedType of 0 means no rule applies. Later checks overwrite earlier ones, so a
        ' table-specific rule replaces a general rule for the same column.
        Dim expectedType As Integer = 0, mustBeNullable As Boolean = False
        Select Case column
            ' These columns are held to a fixed system type id in every table that requires them.
            ' Their nullability is only enforced where a later rule asks for it.
            Case "MedicalServiceID", "AttemptID"
                expectedType = 36
            Case "RowVersion"
                expectedType = 189
        End Select

        If table = "TblDoctorEncounter" Then
            Select Case column
                Case "EnterNo"
                    expectedType = 127
                Case "IsCompleted"
                    expectedType = 104 : mustBeNullable = True
                Case "CompletedUser"
                    expectedType = 127 : mustBeNullable = True
                Case "CompletedDate"
                    expectedType = 40 : mustBeNullable = True
                Case "CompletedTime"
                    expectedType = 41 : mustBeNullable = True
            End Select
        End If

        ' CollectedAt has a rule only in TblLabSpecimen. The same column name in other tables is
        ' checked for presence only.
        If table = "TblLabSpecimen" AndAlso column = "CollectedAt" Then
            expectedType = 42 : mustBeNullable = True
        End If
        ' MedicalServiceID keeps its type rule and must also allow nulls in these two tables. In
        ' the other tables, a non-nullable MedicalServiceID passes.
        If column = "MedicalServiceID" AndAlso (table = "TblFatoraHaraka" OrElse table = "TblScanner") Then
            mustBeNullable = True
        End If
        If expectedType = 0 Then Return
        ' Metadata holds type id, nullable flag and scale, in that order. For example,
        ' TblScanner.MedicalServiceID read as {36, 0, 0} passes the type test but fails the
        ' nullability test. CompletedTime must also have scale 7.
        If metadata(0) <> expectedType OrElse (mustBeNullable AndAlso metadata(1) <> 1) OrElse
           (column = "CompletedTime" AndAlso metadata(2) <> 7) Then
            ' The same single entry covers a wrong type, a wrong nullability or a wrong scale, and
            ' it is one of the forms SanitizeFailure allows.
            problems.Add("Invalid type/nullability dbo." & table & "." & column)
        End If
    End Sub

    Friend Shared Function InspectStartup(connection As SqlConnection, transaction As SqlTransaction) As MedicalSchemaReadinessResult
        Try
            ValidateConnection(connection, transaction)
            ' Checks only the live columns of TblProgSetting. A missing table and a hidden table
            ' both return no rows, and the next check tells the two apart.
            Using systemTypeCommand As New SqlCommand(
                "SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblProgSetting')",
                connection,
                transaction)
                Dim progColumns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                Using columnsReader As SqlDataReader = systemTypeCommand.ExecuteReader()
                    While columnsReader.Read()
                        progColumns.Add(columnsReader.GetString(0))
                    End While
                End Using
                If progColumns.Count = 0 AndAlso Not CanIdentifyMissingObjects(connection, transaction) Then
                    Return FromException(New UnauthorizedAccessException())
                End If
                ' Without a SystemType column, the medical checks are treated as not applicable
                ' and the database counts as ready.
                If Not progColumns.Contains("SystemType") Then
                    Return New MedicalSchemaReadinessResult With {
                        .IsReady = True,
                        .UserMessage = ReadyMessage
                    }
                End If

                ' Optional clauses are added only for columns that exist: rows with ProgGroupNo
                ' null or 0 are preferred, and the lowest IDNumber is taken. Without IDNumber,
                ' TOP(1) has no order, so any matching row may be read.
                Dim settingSql As String = "SELECT TOP(1) SystemType FROM dbo.TblProgSetting" &
                    If(progColumns.Contains("ProgGroupNo"), " WHERE ISNULL(ProgGroupNo,0)=0", "") &
                    If(progColumns.Contains("IDNumber"), " ORDER BY IDNumber", "")
                Using settingCommand As New SqlCommand(settingSql, connection, transaction)
                    Dim currentSystemType As Object = settingCommand.ExecuteScalar()
                    ' No row, a null value, or any value other than 6 means the medical features
                    ' are not in use, so startup counts as ready. A value that cannot be converted
                    ' throws and is reported as an inspection failure.
                    If currentSystemType Is Nothing OrElse Convert.IsDBNull(currentSystemType) OrElse
                       Convert.ToInt32(currentSystemType, CultureInfo.InvariantCulture) <> 6 Then
                        Return New MedicalSchemaReadinessResult With {
                            .IsReady = True,
                            .UserMessage = ReadyMessage
                        }
                    End If
                End Using
            End Using

            ' Encounters and execution are checked independently, unlike the layered Inspect
            ' calls. This way both can be reported together when both fail.
            Dim encounters As MedicalSchemaReadinessResult = InspectEncounters(connection, transaction)
            Dim execution As MedicalSchemaReadinessResult = InspectServiceExecution(connection, transaction)
            ' Errors during inspection outrank schema problems, and the encounter error is checked
            ' first.
            If encounters.TechnicalDetails.StartsWith("MEDICAL_SCHEMA_INSPECTION_FAILED:", StringComparison.Ordinal) Then Return encounters
            If execution.TechnicalDetails.StartsWith("MEDICAL_SCHEMA_INSPECTION_FAILED:", StringComparison.Ordinal) Then Return execution
            If encounters.IsReady AndAlso execution.IsReady Then
                ' Laboratory readiness is checked only once both base layers pass. It re-checks
                ' execution itself, and device tables are not part of startup.
                Return InspectLaboratory(connection, transaction)
            End If
            If encounters.IsReady Then Return execution
            If execution.IsReady Then Return encounters
            ' Both layers failed on schema. The execution line is appended to the encounter
            ' result, giving the two-line form SanitizeFailure accepts, while the user message
            ' stays the encounter message.
            If Not execution.IsReady Then encounters.TechnicalDetails &= Environment.NewLine & execution.TechnicalDetails
            Return encounters
        Catch ex As Exception
            Return FromException(ex)
        End Try
    End Function
End Class
