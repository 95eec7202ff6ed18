''' <summary>
''' Works out which doctor number a signed-in user may act as, checks a claimed acting doctor
''' against the database, and defines plain data holders for clinical forms, saved records, save
''' results and report data. CurrentUserNo turns the module's user value into a non-negative number,
''' or -1 if it can't. Both ResolveActingDoctor and VerifyActingDoctor treat -1 as not signed in. A
''' doctor linked to the user account always takes precedence over the session doctor, which is used
''' or looked up only when no link exists.
''' </summary>
Public NotInheritable Class MedicalActor
    Public Const SignInMessage As String = "سجّل الدخول أولًا."
    Public Const ChooseDoctorMessage As String = "اختر الطبيب من «مكان العمل» أولًا."
    Public Const LinkedDoctorOnlyMessage As String = "حسابك مرتبط بطبيب محدد؛ لا يمكن العمل باسم طبيب آخر."
    Public Const DoctorMismatchMessage As String = "الطبيب المختار غير مطابق لحسابك أو لا يعمل في هذا القسم."
    Private Shared ReadOnly Invariant As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Parses with integer style and invariant culture, so a value with separators or decimals
    ''' fails; e.g. "42" gives 42, while "-3" or a missing value gives -1.
    ''' </summary>
    Public Shared Function CurrentUserNo() As Long
        Dim parsed As Long
        If Long.TryParse(Convert.ToString(TelvaBexModule.User, Invariant), Globalization.NumberStyles.Integer, Invariant, parsed) AndAlso parsed >= 0 Then
            Return parsed
        End If
        Return -1L
    End Function

    ''' <summary>
    ''' A positive linked doctor wins; a different positive session doctor throws, and a session
    ''' value of 0 or less is ignored. E.g. linked 7 with session 0 gives 7, linked 7 with session 9
    ''' throws, and linked 0 with session 9 gives 9.
    ''' </summary>
    Public Shared Function ResolveActingDoctor(connectionString As String, userNo As Long, sessionDoctorNo As Long) As Long
        If userNo < 0 Then
            Throw New UnauthorizedAccessException(SignInMessage)
        End If
        Dim linked As Long = ClinicalRecordRevisionService.ResolveDoctorNo(connectionString, userNo)
        If linked > 0 Then
            If sessionDoctorNo > 0 AndAlso sessionDoctorNo <> linked Then
                Throw New InvalidOperationException(LinkedDoctorOnlyMessage)
            End If
            Return linked
        End If
        If sessionDoctorNo <= 0 Then
            Throw New InvalidOperationException(ChooseDoctorMessage)
        End If
        Return sessionDoctorNo
    End Function

    ''' <summary>
    ''' Every exception, including database failures, becomes 0, so callers can't tell which rule
    ''' failed.
    ''' </summary>
    Public Shared Function TryResolveActingDoctor(connectionString As String, userNo As Long, sessionDoctorNo As Long) As Long
        Try
            Return ResolveActingDoctor(connectionString, userNo, sessionDoctorNo)
        Catch
            Return 0L
        End Try
    End Function

    Public Shared Function VerifyActingDoctor(connectionString As String, userNo As Long, actingDocNo As Long, Optional eiadaNo As Long = 0L) As Boolean
        ' Returns False for bad input without opening a connection.
        If userNo < 0L OrElse actingDocNo <= 0L OrElse String.IsNullOrWhiteSpace(connectionString) Then Return False
        Dim b As New System.Data.SqlClient.SqlConnectionStringBuilder(connectionString)
        ' A timeout of 0, which means wait forever, is also replaced by 15 seconds.
        If b.ConnectTimeout = 0 OrElse b.ConnectTimeout > 15 Then b.ConnectTimeout = 15
        Using cn As New System.Data.SqlClient.SqlConnection(b.ConnectionString)
            cn.Open()
            Dim linked As Long = ClinicalRecordRevisionService.ResolveDoctorNo(cn, CType(Nothing, System.Data.SqlClient.SqlTransaction), userNo)
            ' For a linked account only an exact match passes, and the clinic argument is not
            ' checked.
            If linked > 0 Then
                Return linked = actingDocNo
            End If
            ' Without a link, the doctor must exist and not be deleted; clinic 0 skips the
            ' clinic-assignment check, and negative clinic numbers are clamped to 0 below.
            Using cmd As New System.Data.SqlClient.SqlCommand("SELECT COUNT(*) FROM dbo.TblDoctor d WHERE d.DocNo=@doctor AND ISNULL(d.Del,0)<>1 AND (@clinic=0 OR EXISTS(SELECT 1 FROM dbo.TblDocEiada l WHERE l.DocNo=d.DocNo AND l.EiadaNo=@clinic AND ISNULL(l.Del,0)<>1))", cn)
                cmd.CommandTimeout = 15
                cmd.Parameters.Add("@doctor", SqlDbType.BigInt).Value = actingDocNo
                cmd.Parameters.Add("@clinic", SqlDbType.BigInt).Value = Math.Max(0L, eiadaNo)
                Return Convert.ToInt32(cmd.ExecuteScalar(), Invariant) > 0
            End Using
        End Using
    End Function
End Class

Public NotInheritable Class PatientClinicalFormField
    Public Property Key As String
    Public Property Caption As String
    Public Property SectionCaption As String
    Public Property Kind As PatientClinicalFormFieldKind
    Public Property SortOrder As Integer
    Public Property PrefillFromPatient As Boolean
End Class

Public NotInheritable Class PatientClinicalFormDefinition
    Public Property FormKind As PatientClinicalFormKind
    Public Property FormKey As String
    Public Property Caption As String
    Public Property SectionKey As String
    ''' <summary>
    ''' Starts as an empty list, so a new definition never has Nothing here.
    ''' </summary>
    Public Property Fields As New List(Of PatientClinicalFormField)
End Class

Public NotInheritable Class PatientClinicalFormRecord
    Public Property FormID As Long
    Public Property FormKind As PatientClinicalFormKind
    Public Property SickNo As Long
    Public Property EnterNo As Long
    Public Property EncounterID As Long
    Public Property MeetingDate As Date?
    Public Property VersionNo As Long
    Public Property FormStatus As String
    Public Property IsSigned As Boolean
    Public Property SignedUser As Long
    Public Property SignedAt As Date?
    Public Property CreatedUser As Long
    ''' <summary>
    ''' Keys are compared ordinally, so field-key lookups are case-sensitive.
    ''' </summary>
    Public Property FieldValues As New Dictionary(Of String, String)(StringComparer.Ordinal)
    Public Property Approvals As DataTable
End Class

Public NotInheritable Class PatientClinicalFormSaveResult
    Public Property FormID As Long
    Public Property NewVersionNo As Long
    Public Property ChangedKeys As New List(Of String)
End Class

Public NotInheritable Class PatientClinicalFormReportData
    Public Property Sections As DataTable
    Public Property PatientHeader As String
    Public Property FormHeader As String
End Class
