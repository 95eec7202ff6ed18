' Decides whether the logged-in user may perform medical-service, clinical-record,
' patient-activity and operation-schedule actions, and hides price columns in grids for doctor
' users. Configure wires the permission checks into the service classes as delegates. Each check
' compares the passed user id with TelvaBexModule.User and with the UserNo column of
' TelvaBexModule.UserDr, then tests flags read from that row or from a legacy role field, combined
' with module availability. User id 0 takes a shortcut that skips the row and flag checks. The
' laboratory-clinic check queries SQL Server and caches positive answers for ten minutes per
' clinic and connection identity.
Imports System.Globalization

'''<summary>
'''صلاحيات الخدمات الطبية وجدولة العمليات للمستخدم الحالي.
'''</summary>
Public NotInheritable Class MedicalServicePermissions
    ''' <summary>
    ''' The private constructor prevents instances, since every member is shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Serializes Configure so that concurrent callers do not interleave the delegate assignments.
    ''' </summary>
    Private Shared ReadOnly ConfigurationLock As New Object()
    Private Shared ReadOnly LaboratoryClinicLock As New Object()
    ''' <summary>
    ''' Maps keys built by LaboratoryClinicKey to the UTC time a clinic was last confirmed as a
    ''' laboratory, with keys compared case-insensitively. Only positive results are stored, so a
    ''' clinic that is not a laboratory is queried again on every call.
    ''' </summary>
    Private Shared ReadOnly LaboratoryClinicReady As New Dictionary(Of String, DateTime)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' An entry older than this is treated as absent, and the clinic is verified against the
    ''' database again.
    ''' </summary>
    Private Shared ReadOnly LaboratoryClinicLifetime As TimeSpan = TimeSpan.FromMinutes(10)

    ''' <summary>
    ''' Must run before the services consult these checks, because this is where their delegate
    ''' fields are assigned.
    ''' </summary>
    Public Shared Sub Configure()
        SyncLock ConfigurationLock
            MedicalServiceExecutionService.PermissionCheck = AddressOf IsAllowed
            MedicalServiceExecutionService.LabClinicCheck = AddressOf IsConfiguredLaboratory
            ClinicalRecordRevisionService.ClinicalEditPermissionCheck = AddressOf IsClinicalRecordEditor
            MedicalPatientFileService.ActivityViewPermissionCheck = AddressOf IsPatientActivityViewer
            OperationScheduleService.PermissionCheck = AddressOf IsOperationScheduleAllowed
        End SyncLock
    End Sub

    ''' <summary>
    ''' A legacy role field answer wins whenever TryLegacyRoleField reports one. Otherwise a missing
    ''' row, a missing column or DBNull gives False, and any non-zero decimal value counts as
    ''' granted: 1 or -1 gives True, and 0 gives False.
    ''' </summary>
    Private Shared Function HasFlag(name As String) As Boolean
        Dim legacy As Boolean, resolved As Boolean
        If SilaPermissionEvaluator.TryLegacyRoleField(name, legacy) Then Return legacy
        If TelvaBexModule.UserDr Is Nothing Then Return False
        If Not TelvaBexModule.UserDr.Table.Columns.Contains(name) OrElse TelvaBexModule.UserDr.IsNull(name) Then Return False
        resolved = Convert.ToDecimal(TelvaBexModule.UserDr(name), CultureInfo.InvariantCulture) <> 0D
        Return resolved
    End Function

    ''' <summary>
    ''' A flag counts only when the user holds it and the module access service also reports that
    ''' permission as available.
    ''' </summary>
    Private Shared Function AvailableFlag(name As String) As Boolean
        Return HasFlag(name) AndAlso VelratoModuleAccessService.PermissionAvailable(name)
    End Function

    ''' <summary>
    ''' Action names outside the first list are refused before anything else. userId must equal the
    ''' logged-in id, and for a non-zero id the row's UserNo must match too. Any exception,
    ''' including a failed conversion, yields False.
    ''' </summary>
    Friend Shared Function IsAllowed(action As String, userId As Long, clinicNo As Long) As Boolean
        Try
            Dim currentUserId As Long
            Select Case action
                Case "Read", "Document", "Complete", "Approve", "Cancel", "Attach", "DeleteAttachment", "InvoiceSave"
                Case Else : Return False
            End Select
            ' TelvaBexModule.User is turned into text and parsed as an invariant integer, and an
            ' unparsable value refuses.
            If Not Long.TryParse(Convert.ToString(TelvaBexModule.User, CultureInfo.InvariantCulture),
                                 NumberStyles.Integer, CultureInfo.InvariantCulture, currentUserId) Then
                Return False
            End If
            If userId < 0 OrElse userId <> currentUserId OrElse clinicNo < 0 Then Return False
            ' Id 0 is accepted for every listed action here, before any flag or clinic test, even
            ' when clinicNo is 0.
            If userId = 0 Then Return True
            If TelvaBexModule.UserDr Is Nothing OrElse
               Not TelvaBexModule.UserDr.Table.Columns.Contains("UserNo") OrElse
               TelvaBexModule.UserDr.IsNull("UserNo") OrElse
               Convert.ToInt64(TelvaBexModule.UserDr("UserNo"), CultureInfo.InvariantCulture) <> userId Then
                Return False
            End If
            ' InvoiceSave is decided before the clinic test, so it can pass with clinicNo 0.
            If action = "InvoiceSave" Then
                Return AvailableFlag("BarHospitalKhedma")
            End If
            ' Every remaining action needs a positive clinic number.
            If clinicNo = 0 Then Return False
            ' Read and Attach also accept BarHospitalKhedma alone. The other actions need the
            ' doctor card or the lab result flag.
            Dim readAccess As Boolean = AvailableFlag("BarHospitalDoctorCard") OrElse AvailableFlag("BarHospitalLabResult")
            If action = "Read" Then Return readAccess OrElse AvailableFlag("BarHospitalKhedma")
            If action = "Attach" Then
                Return readAccess OrElse AvailableFlag("BarHospitalKhedma")
            End If
            If Not readAccess Then Return False

            ' Cancel and DeleteAttachment also need ChDeleteHaraka, which is read through HasFlag,
            ' so module availability is not consulted for it.
            Select Case action
                Case "Document", "Complete", "Approve"
                    Return True
                Case "Cancel", "DeleteAttachment"
                    Return HasFlag("ChDeleteHaraka")
                Case Else
                    Return False
            End Select
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Id 0 always sees lab-only notes. Any other parsed id needs the available
    ''' BarHospitalLabResult flag.
    ''' </summary>
    Friend Shared Function CanSeeLabOnlyNotes() As Boolean
        Try
            Dim currentUserId As Long
            If Not Long.TryParse(Convert.ToString(TelvaBexModule.User, CultureInfo.InvariantCulture),
                                 NumberStyles.Integer, CultureInfo.InvariantCulture, currentUserId) Then
                Return False
            End If
            If currentUserId = 0 Then Return True
            Return AvailableFlag("BarHospitalLabResult")
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' actingDocNo must be positive. Id 0 depends only on module availability. Otherwise the row
    ''' must match the user, IsDoctor must be true, the doctor card flag must be available, and the
    ''' doctor number resolved from the database must equal actingDocNo.
    ''' </summary>
    Friend Shared Function IsClinicalRecordEditor(userId As Long, actingDocNo As Long) As Boolean
        Try
            If userId < 0 OrElse actingDocNo <= 0 Then Return False
            Dim currentUserId As Long
            If Not Long.TryParse(Convert.ToString(TelvaBexModule.User, CultureInfo.InvariantCulture),
                                 NumberStyles.Integer, CultureInfo.InvariantCulture, currentUserId) OrElse
               userId <> currentUserId Then Return False
            If userId = 0 Then Return VelratoModuleAccessService.PermissionAvailable("BarHospitalDoctorCard")
            If TelvaBexModule.UserDr Is Nothing OrElse
               Not TelvaBexModule.UserDr.Table.Columns.Contains("UserNo") OrElse
               TelvaBexModule.UserDr.IsNull("UserNo") OrElse
               Convert.ToInt64(TelvaBexModule.UserDr("UserNo"), CultureInfo.InvariantCulture) <> userId Then Return False
            If Not TelvaBexModule.UserDr.Table.Columns.Contains("IsDoctor") OrElse
               TelvaBexModule.UserDr.IsNull("IsDoctor") OrElse
               Not Convert.ToBoolean(TelvaBexModule.UserDr("IsDoctor"), CultureInfo.InvariantCulture) Then Return False
            If Not AvailableFlag("BarHospitalDoctorCard") Then Return False
            Return ClinicalRecordRevisionService.ResolveDoctorNo(MedicalClinicalSql.ConnectionString(), userId) = actingDocNo
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Follows the same chain as IsClinicalRecordEditor, except that any resolved doctor number
    ''' above zero is enough instead of one particular number.
    ''' </summary>
    Friend Shared Function IsPatientActivityViewer(userId As Long) As Boolean
        Try
            If userId < 0 Then Return False
            Dim currentUserId As Long
            If Not Long.TryParse(Convert.ToString(TelvaBexModule.User, CultureInfo.InvariantCulture),
                NumberStyles.Integer, CultureInfo.InvariantCulture, currentUserId) OrElse
               userId <> currentUserId Then Return False
            If userId = 0 Then Return VelratoModuleAccessService.PermissionAvailable("BarHospitalDoctorCard")
            If TelvaBexModule.UserDr Is Nothing OrElse
               Not TelvaBexModule.UserDr.Table.Columns.Contains("UserNo") OrElse
               TelvaBexModule.UserDr.IsNull("UserNo") OrElse
               Convert.ToInt64(TelvaBexModule.UserDr("UserNo"), CultureInfo.InvariantCulture) <> userId Then Return False
            If Not TelvaBexModule.UserDr.Table.Columns.Contains("IsDoctor") OrElse
               TelvaBexModule.UserDr.IsNull("IsDoctor") OrElse
               Not Convert.ToBoolean(TelvaBexModule.UserDr("IsDoctor"), CultureInfo.InvariantCulture) Then Return False
            If Not AvailableFlag("BarHospitalDoctorCard") Then Return False
            Return ClinicalRecordRevisionService.ResolveDoctorNo(MedicalClinicalSql.ConnectionString(), userId) > 0
        Catch
            Return False
        End Try
    End Function

    Friend Shared Function IsOperationScheduleAllowed(action As String, userId As Long) As Boolean
        Try
            Dim currentUserId As Long
            ' This parse uses the default Long.TryParse overload, so it follows the current
            ' culture, unlike the invariant parse in the other checks.
            If userId < 0 OrElse
               Not Long.TryParse(Convert.ToString(TelvaBexModule.User, CultureInfo.InvariantCulture), currentUserId) OrElse
               userId <> currentUserId Then Return False
            ' Id 0 returns here for any action, including Edit and unknown names.
            If userId = 0 Then Return VelratoModuleAccessService.PermissionAvailable("BarHospitalOperationSchedule")
            If TelvaBexModule.UserDr Is Nothing OrElse
               Not TelvaBexModule.UserDr.Table.Columns.Contains("UserNo") OrElse
               TelvaBexModule.UserDr.IsNull("UserNo") OrElse
               Convert.ToInt64(TelvaBexModule.UserDr("UserNo"), CultureInfo.InvariantCulture) <> userId Then Return False
            If Not AvailableFlag("BarHospitalOperationSchedule") Then Return False
            ' Read needs only the schedule flag. Edit needs more, and every other action is
            ' refused.
            If action = "Read" Then Return True
            If action <> "Edit" Then Return False
            ' A resolved number of zero or less makes IsClinicalRecordEditor refuse, which leaves
            ' only the edit flag.
            Dim docNo As Long = ClinicalRecordRevisionService.ResolveDoctorNo(MedicalClinicalSql.ConnectionString(), userId)
            Return IsClinicalRecordEditor(userId, docNo) OrElse AvailableFlag("BarHospitalOperationScheduleEdit")
        Catch
            Return False
        End Try
    End Function

    Private Shared Function LaboratoryClinicKey(connectionString As String, clinicNo As Long) As String
        Dim builder As SqlClient.SqlConnectionStringBuilder
        Try
            builder = New SqlClient.SqlConnectionStringBuilder(connectionString)
        Catch ex As ArgumentException
            Return clinicNo.ToString(CultureInfo.InvariantCulture) & "|?"
        End Try
        Return clinicNo.ToString(CultureInfo.InvariantCulture) & "|" &
            If(builder.IntegratedSecurity, "@integrated@" & builder.DataSource & "\" & builder.InitialCatalog, builder.UserID & "@" & builder.DataSource & "\" & builder.InitialCatalog)
    End Function

    ''' <summary>
    ''' Adds the key or refreshes its time, and holds the lock so that concurrent writers do not
    ''' corrupt the dictionary.
    ''' </summary>
    Private Shared Sub RememberLaboratoryClinic(key As String)
        SyncLock LaboratoryClinicLock
            LaboratoryClinicReady(key) = DateTime.UtcNow
        End SyncLock
    End Sub

    ''' <summary>
    ''' A clinic counts as a laboratory if its type carries the fixed laboratory name, or if the
    ''' template map targets it as the lab department. A non-positive clinic, a blank connection
    ''' string or any SQL error gives False.
    ''' </summary>
    Friend Shared Function IsConfiguredLaboratory(clinicNo As Long) As Boolean
        If clinicNo <= 0 Then Return False
        Try
            Dim connectionString As String = MedicalClinicalSql.ConnectionString()
            If String.IsNullOrWhiteSpace(connectionString) Then Return False
            Dim key As String = LaboratoryClinicKey(connectionString, clinicNo)
            SyncLock LaboratoryClinicLock
                Dim rememberedAt As DateTime
                ' The lock is released before any database work, so slow queries do not block
                ' other lookups. Two callers may therefore query the same clinic at once and both
                ' record it.
                If LaboratoryClinicReady.TryGetValue(key, rememberedAt) AndAlso DateTime.UtcNow - rememberedAt < LaboratoryClinicLifetime Then Return True
            End SyncLock
            Using cn As New SqlClient.SqlConnection(connectionString)
                cn.Open()
                ' Requires both the clinic and its type to be undeleted.
                Using typeCmd As New SqlClient.SqlCommand("SELECT TOP(1) 1 FROM dbo.TblEiada c JOIN dbo.TblEiadaType t ON t.EiadaTypeNo=c.EiadaTypeNo WHERE c.EiadaNo=@clinic AND ISNULL(c.Del,0)<>1 AND ISNULL(t.Del,0)<>1 AND t.EiadaTypeName=N'المختبر'", cn)
                    typeCmd.CommandTimeout = 15
                    typeCmd.Parameters.Add("@clinic", SqlDbType.BigInt).Value = clinicNo
                    If typeCmd.ExecuteScalar() IsNot Nothing Then RememberLaboratoryClinic(key) : Return True
                End Using
                ' Counts the required columns: five in the map table plus two in the clinic table.
                ' Any total other than 7, such as 2 when the map table is absent, returns False
                ' before the map query could fail.
                Using requirementCmd As New SqlClient.SqlCommand("SELECT COUNT(*) FROM sys.columns WHERE (object_id=OBJECT_ID(N'dbo.TblHospitalTemplateMap',N'U') AND name IN(N'TemplateKey',N'EntityType',N'SourceKey',N'TargetID',N'Del')) OR (object_id=OBJECT_ID(N'dbo.TblEiada',N'U') AND name IN(N'EiadaNo',N'Del'))", cn)
                    requirementCmd.CommandTimeout = 15
                    If Convert.ToInt32(requirementCmd.ExecuteScalar(), CultureInfo.InvariantCulture) <> 7 Then Return False
                End Using
                ' Both the map row and the target clinic must be undeleted, and the template key
                ' is fixed.
                Using cmd As New SqlClient.SqlCommand("SELECT TOP(1) 1 FROM dbo.TblHospitalTemplateMap m JOIN dbo.TblEiada c ON c.EiadaNo=m.TargetID AND ISNULL(c.Del,0)<>1 WHERE m.TemplateKey=@template AND m.EntityType=N'Department' AND m.SourceKey=N'lab' AND m.TargetID=@clinic AND ISNULL(m.Del,0)<>1", cn)
                    cmd.CommandTimeout = 15
                    cmd.Parameters.Add("@template", SqlDbType.NVarChar, 80).Value = "Hospital2026"
                    cmd.Parameters.Add("@clinic", SqlDbType.BigInt).Value = clinicNo
                    Dim result As Boolean = cmd.ExecuteScalar() IsNot Nothing
                    ' A False result is not cached, so a clinic mapped later is recognized on the
                    ' next call.
                    If result Then RememberLaboratoryClinic(key)
                    Return result
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Hides price-related grid columns from doctor users.
''' </summary>
Public NotInheritable Class MedicalFinancialVisibility
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Field names are compared with underscores removed and case ignored, so "Item_Sar" or
    ''' "itemsar" matches ItemSar.
    ''' </summary>
    Private Shared ReadOnly PriceFields As New HashSet(Of String)(New String() {
        "Sar", "ItemSar", "ItemSarJ", "ItemSarJJ", "ItemCost", "ItemLastSarShra",
        "CurrSar", "Sum", "Almadfo", "SumAlmadfo", "Total", "TotalAlmadfo",
        "Alsafy", "Alkhasm", "Melsavel", "ComExamSar", "DocExamSar",
        "ItemSarPay", "ItemSarShra", "TreeMelsavel"}, StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' True only when the user row exists and has a non-null IsDoctor value that converts to True.
    ''' </summary>
    Public Shared Function IsDoctorUser() As Boolean
        Return TelvaBexModule.UserDr IsNot Nothing AndAlso
               TelvaBexModule.UserDr.Table.Columns.Contains("IsDoctor") AndAlso
               Not Convert.IsDBNull(TelvaBexModule.UserDr("IsDoctor")) AndAlso
               Convert.ToBoolean(TelvaBexModule.UserDr("IsDoctor"))
    End Function

    ''' <summary>
    ''' Acts only when forceHide is set or the user is a doctor. Matching columns are hidden and
    ''' locked against being shown again from the customization form, edited or focused. When the
    ''' condition is false, nothing is unhidden.
    ''' </summary>
    Public Shared Sub HidePrices(view As DevExpress.XtraGrid.Views.Grid.GridView, Optional forceHide As Boolean = False)
        If view Is Nothing OrElse Not (forceHide OrElse IsDoctorUser()) Then Return
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In view.Columns
            If PriceFields.Contains(column.FieldName.Replace("_", "")) Then
                column.Visible = False
                column.OptionsColumn.AllowShowHide = False
                column.OptionsColumn.ShowInCustomizationForm = False
                column.OptionsColumn.AllowEdit = False
                column.OptionsColumn.AllowFocus = False
            End If
        Next
    End Sub
End Class
