''' <summary>تنبيه إصدار قاعدة بيانات الشركة عند بدء التشغيل.</summary>
Public NotInheritable Class VelratoStartupDatabaseVersionPolicy
    ''' <summary>
    ''' Both shared fields are read and written only under this lock, so queueing, checking and
    ''' consuming on different threads see a consistent pair of values.
    ''' </summary>
    Private Shared ReadOnly SyncRoot As New Object()
    Private Shared _pendingDatabaseVersion As String = ""
    ''' <summary>
    ''' Set once the notice text has been handed out, so the notice appears at most once until
    ''' BeginLogin resets it.
    ''' </summary>
    Private Shared _noticeConsumed As Boolean

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Call this at the start of each login; otherwise a consumed flag from the previous login
    ''' would hide a newly queued notice.
    ''' </summary>
    Public Shared Sub BeginLogin()
        SyncLock SyncRoot
            _pendingDatabaseVersion = ""
            _noticeConsumed = False
        End SyncLock
    End Sub

    ''' <summary>
    ''' Null or blank input returns without touching state, so it never clears a version queued
    ''' earlier; a later non-blank value replaces the earlier one.
    ''' </summary>
    Public Shared Sub QueueNotice(databaseVersion As String)
        Dim value = If(databaseVersion, "").Trim()
        If value = "" Then Return
        SyncLock SyncRoot
            _pendingDatabaseVersion = value
        End SyncLock
    End Sub

    Public Shared ReadOnly Property HasPendingNotice As Boolean
        Get
            SyncLock SyncRoot
                Return Not _noticeConsumed AndAlso _pendingDatabaseVersion.Length > 0
            End SyncLock
        End Get
    End Property

    Public Shared Function ConsumeNotice() As String
        SyncLock SyncRoot
            ' Returns an empty string when nothing is queued or the notice was already taken, so
            ' callers can treat an empty result as no notice.
            If _noticeConsumed OrElse _pendingDatabaseVersion.Length = 0 Then Return ""
            _noticeConsumed = True
            Return NoticeText(_pendingDatabaseVersion)
        End SyncLock
    End Function

    Public Shared Function NoticeText(databaseVersion As String) As String
        Return String.Format(
            Globalization.CultureInfo.InvariantCulture,
            "هذه الشركة محدّثة على جهاز آخر بإصدار أحدث ({0}). حدّث البرنامج على هذا الجهاز من زر «البحث عن تحديثات».",
            If(databaseVersion, "").Trim())
    End Function

    ''' <summary>يقرأ إصدار قاعدة بيانات الشركة ويبيّن هل هو أحدث من إصدار البرنامج.</summary>
    Public Shared Function TryReadNewerDatabaseVersion(
        connectionString As String,
        applicationVersion As String,
        ByRef databaseVersion As String) As Boolean
        ' Cleared first so that every failure path leaves the out value empty.
        databaseVersion = ""
        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()
                ' Takes the first row by IDNumber among rows whose ProgGroupNo is null or 0, as
                ' text.
                Using command As New SqlClient.SqlCommand(
                    "SELECT TOP(1) CONVERT(nvarchar(100),VerNumber) " &
                    "FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber;",
                    connection)
                    command.CommandTimeout = 30
                    ' When there is no row, ExecuteScalar gives Nothing and Convert.ToString
                    ' yields an empty string, which later fails to parse and returns False.
                    databaseVersion = Convert.ToString(command.ExecuteScalar(), Globalization.CultureInfo.InvariantCulture).Trim()
                End Using
            End Using

            Dim dbVersion As Version = Nothing
            Dim appVersion As Version = Nothing
            ' For example, database "2.5.0" against application "2.4.9" returns True, and equal
            ' versions return False. "2.5.0" also counts as newer than "2.5", because a missing
            ' component compares lower. If either side does not parse, the result is False but
            ' databaseVersion keeps the text that was read.
            Return Version.TryParse(databaseVersion, dbVersion) AndAlso
                   Version.TryParse(If(applicationVersion, "").Trim(), appVersion) AndAlso
                   dbVersion > appVersion
        Catch exception As Exception
            ' Only the exception type name is logged; the out value is reset so callers never see
            ' a partial read.
            Trace.TraceWarning("STARTUP_DATABASE_VERSION_READ_FAILED " & exception.GetType().Name)
            databaseVersion = ""
            Return False
        End Try
    End Function
End Class

''' <summary>حالة الربط السحابي.</summary>
Public Class VelratoCloudBinding
    Public Property Mode As SilaConnectionMode = SilaConnectionMode.Online
    Public Property ServiceUrl As String
    Public Property DeviceToken As String
    Public Property LastDatabase As String
    Public Property PendingCompanyRequest As String
    Public Property PendingCompanyName As String
    Public Property EnrollmentNonce As String
    Public Property TrialRequestId As String
    Public Property TrialCustomerName As String
    Public Property TrialContact As String
    Public Property TrialCompanyName As String
    Public Property TrialPhoneChallengeId As Guid?
    Public Property TrialPhoneProof As String
    Public Property TrialSetup As VelratoCloudCompanySetup
    Public Property TrialInitialPassword As String
    Public Property DraftTrialContext As VelratoCloudTrialPhoneContext
    Public Property DraftSendRequestId As Guid?
    Public Property DraftSendPhone As String
    Public Property DraftSendCompany As String
    Public Property PendingAdministrationJson As String
    Public Property ActiveAccountId As String
    Public Property AccountTenantId As Guid
    Public Property AccountCustomerName As String
    ''' <summary>
    ''' This collection and the two dictionaries are created with each instance, so a new binding
    ''' starts with empty collections rather than Nothing.
    ''' </summary>
    Public Property SavedAccounts As New List(Of SilaCloudSavedAccount)()
    Public Property AccountEnrollmentHash As String
    Public Property AccountEnrollmentNonce As String
    Public Property AccountEnrollmentNonces As New Dictionary(Of String, String)()
    Public Property DeviceActivationRequests As New Dictionary(Of String, VelratoCloudDeviceActivationPending)()
End Class

''' <summary>طلب تفعيل جهاز قيد الانتظار.</summary>
Public Class VelratoCloudDeviceActivationPending
    Public Property RequestId As Guid
    Public Property CodeHash As String
    Public Property State As String
    Public Property ErrorCode As String

    Public ReadOnly Property AllowsCorrectedCode As Boolean
        Get
            ' Only a rejection with this exact error code lets the user enter a corrected code;
            ' any other rejection or state does not.
            Return State = "Rejected" AndAlso ErrorCode = "ACTIVATION_CODE_NOT_FOUND"
        End Get
    End Property
End Class
