' Decides when the program should leave the company's online SQL database for a local branch copy,
' and when it should come back. The probes (ProbeSql, ProbeOnlineAsync, ProbeLocal) sort a target
' into Reachable, Denied or Unreachable. ProfileToOfferAtOpenAsync and the loss coordinator use
' that result to offer the branch, and CountReturnProbe counts consecutive online successes before
' the way back is offered. Switching goes through the Bind*Globals methods: each installs the new
' connection in OBJ.SQLconn, flips the local-copy setting and rewrites the module-level server
' globals, keeping the online server name and port so they can be restored. An online sign-in is
' kept as a hash plus a DPAPI-protected secret, so SilentPasswordForOpened can return it later for
' a database whose stored password still hashes the same. The other helpers build the Arabic
' prompt and status text and find screens with unsaved input.
Imports TelvaBex.TelvaBexModule

Public NotInheritable Class SilaBranchFallback

    ''' <summary>
    ''' User-facing Arabic text for the prompt that offers continuing on the branch when the company
    ''' cannot be reached; AskTextFor replaces AskText when screens hold unsaved input.
    ''' </summary>
    Public Const AskTitle As String = "العمل على الفرع"
    Public Const AskText As String =
        "تعذر الاتصال بالشركة. هل تكمل العمل الآن على هذا الفرع وتُرسل مستنداتك عند عودة الاتصال؟"
    Public Const AskContinue As String = "متابعة على الفرع"
    Public Const AskWait As String = "انتظار الاتصال"

    Public Const ReturnLine As String = "عاد الاتصال بالشركة"
    Public Const ReturnTitle As String = "العودة إلى العمل المتصل"
    Public Const ReturnAsk As String = "العودة إلى العمل المتصل الآن؟"
    Public Const ReturnYes As String = "العودة الآن"
    Public Const ReturnLater As String = "لاحقًا"

    Public Const StatusOnline As String = "متصل بالشركة"
    Public Const StatusLost As String = "انقطع الاتصال بالشركة — اضغط للعمل على الفرع"
    Public Const DataAsOfPrefix As String = "بيانات الشركة حتى: "
    Public Const ListUnavailableLine As String =
        "تعذر تحميل قائمة الشركات؛ تظهر الشركات المجهزة على هذا الجهاز."
    Public Const SendingTitle As String = "العودة إلى الشركة"
    Public Const SendingLine As String = "يجري إرسال مستنداتك إلى الشركة..."
    Public Const SaveBusyLine As String = "يجري حفظ مستند الآن. أعد المحاولة بعد لحظات."
    Public Const CloseCancelledLine As String = "أغلق المستندات المفتوحة أو احفظها ثم أعد المحاولة."

    ''' <summary>
    ''' Timeout in seconds for the probes run by ProfileToOfferAtOpenAsync.
    ''' </summary>
    Public Const ProbeSeconds As Integer = 4
    ''' <summary>
    ''' Number of consecutive reachable online probes CountReturnProbe needs before it reports that
    ''' the company is back.
    ''' </summary>
    Public Const ReturnProbesNeeded As Integer = 3
    ''' <summary>
    ''' A refresh older than this many hours makes IsStale return True; exactly 48 hours is not yet
    ''' stale.
    ''' </summary>
    Public Const StaleHours As Integer = 48
    Public Const SendBudgetSeconds As Integer = 120

    ''' <summary>
    ''' When set, replaces the real connection test in ProbeSql. That covers ProbeLocal and both
    ''' online probe paths, because they all end in ProbeSql.
    ''' </summary>
    Public Shared ProbeSqlOverride As Func(Of String, Integer, SilaBranchProbeResult)

    ''' <summary>
    ''' Count of consecutive reachable online probes; any unreachable probe, ResetReturnCounter or
    ''' an online rebind sets it back to zero.
    ''' </summary>
    Private Shared _returnSuccesses As Integer
    ''' <summary>
    ''' The user number, hash and DPAPI-protected password captured at the last online sign-in; all
    ''' three are set together by SetSignedIn and cleared together by ForgetOnlineSignIn.
    ''' </summary>
    Private Shared _signedUserNo As Long
    Private Shared _signedSecret() As Byte

    Public Const CopyUserMissingLine As String =
        "هذا المستخدم أُضيف بعد آخر تحديث للنسخة. ادخل بمستخدم آخر أو انتظر الاتصال."
    ''' <summary>
    ''' Set by SilentPasswordForOpened in copy mode when the copy's user table has no row for the
    ''' signed-in user; reset at the start of each copy-mode lookup.
    ''' </summary>
    Friend Shared Property CopyUserMissing As Boolean

    ''' <summary>
    ''' SQL error numbers that IsDenial treats as a refusal rather than a network failure.
    ''' </summary>
    Friend Shared ReadOnly DenialNumbers() As Integer = {18456, 18452, 18470, 18487, 18488, 18486,
        4060, 4064, 229, 230, 916}

    ''' <summary>
    ''' Extra entropy passed to ProtectData and UnprotectData; the secret can only be unprotected
    ''' with these same bytes.
    ''' </summary>
    Private Shared ReadOnly VerifierEntropy As Byte() =
        System.Text.Encoding.UTF8.GetBytes("SilaBranchFallback|signin|v1")

    Private Shared _signedHash As String = String.Empty
    ''' <summary>
    ''' Online server name and access port, saved just before the first switch to a local copy so
    ''' they can be reported and restored while the globals hold local values.
    ''' </summary>
    Private Shared _priorAccessPort As String = String.Empty
    Private Shared _priorServerName As String = String.Empty

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Walks the exception and its inner exceptions. The first SqlException found decides alone:
    ''' True if any of its errors carries a number in DenialNumbers, otherwise False, and deeper
    ''' inner exceptions are not examined. Before that point, a cloud-confirmed denial or an
    ''' UnauthorizedAccessException at any level counts as a denial.
    ''' </summary>
    Public Shared Function IsDenial(ByVal failure As Exception) As Boolean
        Dim ex As Exception = failure
        Do While ex IsNot Nothing
            Dim sql As SqlClient.SqlException = TryCast(ex, SqlClient.SqlException)
            If sql IsNot Nothing Then
                For Each sqlError As SqlClient.SqlError In sql.Errors
                    If Array.IndexOf(DenialNumbers, sqlError.Number) >= 0 Then Return True
                Next
                Return False
            End If
            If SilaCloudRuntime.IsConfirmedDenial(ex) OrElse TypeOf ex Is UnauthorizedAccessException Then
                Return True
            End If
            ex = ex.InnerException
        Loop
        Return False
    End Function

    ''' <summary>
    ''' Opens a fresh connection and runs SELECT 1. Any SqlException is Denied or Unreachable
    ''' according to IsDenial, and every other failure is Unreachable except OutOfMemoryException,
    ''' which propagates.
    ''' </summary>
    Public Shared Function ProbeSql(ByVal connectionString As String,
        ByVal seconds As Integer) As SilaBranchProbeResult
        If ProbeSqlOverride IsNot Nothing Then Return ProbeSqlOverride.Invoke(connectionString, seconds)
        Try
            ' Pooling is off so each probe really opens a physical connection instead of reusing a
            ' pooled one. Math.Max(1, seconds) turns 0 or a negative value into 1 second, since a
            ' ConnectTimeout of 0 would wait without limit.
            Dim b As New SqlClient.SqlConnectionStringBuilder(connectionString) With {
                .ConnectTimeout = Math.Max(1, seconds),
                .Pooling = False,
                .ApplicationName = "TelvaBex.BranchProbe"}
            Using c As New SqlClient.SqlConnection(b.ConnectionString)
                c.Open()
                Using probe As New SqlClient.SqlCommand("SELECT 1", c) With {
                    .CommandTimeout = Math.Max(1, seconds)}
                    probe.ExecuteScalar()
                End Using
            End Using
            Return SilaBranchProbeResult.Reachable
        Catch ex As SqlClient.SqlException
            Return If(IsDenial(ex), SilaBranchProbeResult.Denied, SilaBranchProbeResult.Unreachable)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return SilaBranchProbeResult.Unreachable
        End Try
    End Function

    ''' <summary>
    ''' A missing profile is reported as Denied, not Unreachable, so callers such as
    ''' ProfileToOfferAtOpenAsync never offer it.
    ''' </summary>
    Public Shared Function ProbeLocal(ByVal profile As SilaBranchLocalProfile,
        ByVal seconds As Integer) As SilaBranchProbeResult
        If profile Is Nothing Then Return SilaBranchProbeResult.Denied
        Return ProbeSql(profile.ConnectionString(seconds), seconds)
    End Function

    ''' <summary>
    ''' Lists the unsaved screens of the owner form, if the owner is a Form, so the prompt can warn
    ''' that they will close; returns True when the user chooses to continue on the branch.
    ''' </summary>
    Public Shared Function AskContinueOnLocal(ByVal owner As IWin32Window) As Boolean
        Return VelratoOfflineDialogs.AskOne(owner, AskTitle,
            AskTextFor(DirtyScreenNames(TryCast(owner, Form))),
            AskContinue, AskWait, True, VelratoOfflineDialogs.DialogIcon.Question)
    End Function

    ''' <summary>
    ''' With no dirty screens the fixed AskText is used; otherwise the prompt names each screen
    ''' title, joined with the Arabic comma, and warns that their unsaved input will be lost.
    ''' </summary>
    Friend Shared Function AskTextFor(ByVal dirtyNames As IList(Of String)) As String
        If dirtyNames Is Nothing OrElse dirtyNames.Count = 0 Then Return AskText
        Return "انقطع الاتصال بالشركة. تكمل الآن على الفرع؟ " &
            "تُغلق هذه الشاشات ويضيع ما لم يُحفظ فيها: " & String.Join("، ", dirtyNames)
    End Function

    ''' <summary>
    ''' Wires the coordinator for a manual fallback: offline data is always reported as present and
    ''' automatic mode as off. The automatic flag passed to OpenDesk is ignored and switchToLocal is
    ''' always called; SetButtonVisible is routed to markLost.
    ''' </summary>
    Public Shared Function CreateLossCoordinator(
            ByVal eligible As Func(Of Boolean), ByVal userAvailable As Func(Of Boolean),
            ByVal ask As Func(Of Boolean),
            ByVal switchToLocal As Action, ByVal markLost As Action(Of Boolean)) _
            As VelratoOfflineLossCoordinator
        Return New VelratoOfflineLossCoordinator(New VelratoOfflineLossEnvironment With {
            .Eligible = eligible,
            .HasOfflineData = Function() True,
            .AutomaticMode = Function() False,
            .UserAvailable = userAvailable,
            .Ask = ask,
            .OpenDesk = Sub(automatic As Boolean) switchToLocal(),
            .SetButtonVisible = markLost})
    End Function

    Public Shared Function AskReturnOnline(ByVal owner As IWin32Window) As Boolean
        Return VelratoOfflineDialogs.AskOne(owner, ReturnTitle, ReturnAsk,
            ReturnYes, ReturnLater, True, VelratoOfflineDialogs.DialogIcon.Question)
    End Function

    ''' <summary>
    ''' Builds a company list from the stored branch profiles using the template's schema. Rows are
    ''' added positionally as (display name, database name), so the template's first two columns
    ''' must accept those values. A blank company name falls back to the database name. Returns
    ''' Nothing when there is no template, no profile or no row.
    ''' </summary>
    Public Shared Function CompanyTableFromProfiles(
            ByVal template As DataTable) As DataTable
        If template Is Nothing OrElse Not VelratoBranchProfileStore.HasAny() Then Return Nothing
        Dim t As DataTable = template.Clone()
        For Each p As SilaBranchLocalProfile In VelratoBranchProfileStore.ListAll()
            t.Rows.Add(If(String.IsNullOrWhiteSpace(p.CompanyName),
                p.CompanyDatabase, p.CompanyName), p.CompanyDatabase)
        Next
        Return If(t.Rows.Count > 0, t, Nothing)
    End Function

    ''' <summary>
    ''' Reports True only on the success that brings the count exactly to ReturnProbesNeeded. For
    ''' example, three reachable probes in a row give False, False, True; a fourth gives False,
    ''' because the count is 4. One unreachable probe restarts the run from zero.
    ''' </summary>
    Public Shared Function CountReturnProbe(ByVal reachable As Boolean) As Boolean
        If Not reachable Then
            _returnSuccesses = 0
            Return False
        End If
        _returnSuccesses += 1
        If _returnSuccesses = ReturnProbesNeeded Then
            ' Tells the outbox uploader the company is back at the same moment the return is
            ' reported.
            VelratoBranchOutboxUpload.NoteCompanyBack()
            Return True
        End If
        Return False
    End Function

    Public Shared ReadOnly Property ReturnSuccesses As Integer
        Get
            Return _returnSuccesses
        End Get
    End Property

    Public Shared Sub ResetReturnCounter()
        _returnSuccesses = 0
    End Sub

    ''' <summary>
    ''' Chooses the Arabic number agreement: 1 and 2 have their own wording, 3 to 10 take the
    ''' plural, and 11 and above take the singular form. The count is formatted with invariant
    ''' grouping, so 1234 becomes "1,234 مستندًا ينتظر الإرسال". Zero or a negative count gives the
    ''' "none waiting" text.
    ''' </summary>
    Public Shared Function WaitingWords(ByVal count As Long) As String
        If count <= 0L Then Return "لا مستندات تنتظر الإرسال"
        If count = 1L Then Return "مستند واحد ينتظر الإرسال"
        If count = 2L Then Return "مستندان ينتظران الإرسال"
        Dim n As String = count.ToString("N0", Globalization.CultureInfo.InvariantCulture)
        If count <= 10L Then Return n & " مستندات تنتظر الإرسال"
        Return n & " مستندًا ينتظر الإرسال"
    End Function

    ''' <summary>
    ''' The cloud wording is used only when every waiting document is already in the cloud (inCloud
    ''' &gt;= count &gt; 0). For example, count 3 with inCloud 2 falls back to the plain waiting
    ''' text.
    ''' </summary>
    Public Shared Function WaitingWords(ByVal count As Long,
                                        ByVal inCloud As Long) As String
        If count <= 0L OrElse inCloud <= 0L OrElse inCloud < count Then
            Return WaitingWords(count)
        End If
        If count = 1L Then Return "مستند واحد في سحابة سيلا"
        If count = 2L Then Return "مستندان في سحابة سيلا"
        Dim n As String = count.ToString("N0", Globalization.CultureInfo.InvariantCulture)
        If count <= 10L Then Return n & " مستندات في سحابة سيلا"
        Return n & " مستندًا في سحابة سيلا"
    End Function

    ''' <summary>
    ''' Online always shows StatusOnline, whatever the pending count; offline shows the
    ''' working-offline prefix followed by the waiting-documents text.
    ''' </summary>
    Public Shared Function StatusText(ByVal onLocal As Boolean,
                                      ByVal pending As Long) As String
        If Not onLocal Then Return StatusOnline
        Return "يعمل دون اتصال — " & WaitingWords(pending)
    End Function

    Public Shared Function StatusText(ByVal onLocal As Boolean,
                                      ByVal pending As Long,
                                      ByVal inCloud As Long) As String
        If Not onLocal Then Return StatusOnline
        Return "يعمل دون اتصال — " & WaitingWords(pending, inCloud)
    End Function

    ''' <summary>
    ''' The stored value is treated as UTC whatever its Kind, then shown in local time with an
    ''' invariant yyyy/MM/dd HH:mm pattern. No value gives the "unknown" text.
    ''' </summary>
    Public Shared Function DataAsOfText(
            ByVal lastRefreshUtc As Date?) As String
        If Not lastRefreshUtc.HasValue Then Return "بيانات الشركة حتى: غير معروف"
        Dim d As Date = Date.SpecifyKind(lastRefreshUtc.Value,
            DateTimeKind.Utc).ToLocalTime()
        Return DataAsOfPrefix & d.ToString("yyyy/MM/dd HH:mm",
            Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' A missing refresh time counts as stale. Otherwise the stored value is read as UTC and
    ''' compared with nowUtc, which the caller must supply in UTC. For example, 49 hours elapsed is
    ''' stale and 48 hours is not.
    ''' </summary>
    Public Shared Function IsStale(ByVal lastRefreshUtc As Date?,
                                   ByVal nowUtc As Date) As Boolean
        If Not lastRefreshUtc.HasValue Then Return True
        Return (nowUtc - Date.SpecifyKind(lastRefreshUtc.Value,
            DateTimeKind.Utc)).TotalHours > StaleHours
    End Function

    ''' <summary>
    ''' Returns the outbox NotSent count. It returns 0 when capture is not installed on the copy,
    ''' and -1 when the profile is missing or the counts cannot be read, so callers can tell "none"
    ''' from "unknown".
    ''' </summary>
    Public Shared Function PendingDocuments(
            ByVal profile As SilaBranchLocalProfile) As Long
        If profile Is Nothing Then Return -1L
        Try
            Dim c As SilaBranchOutboxCounts = SilaBranchOutbox.ReadCounts(
                profile.ConnectionString(8))
            If c Is Nothing OrElse Not c.CaptureInstalled Then Return 0L
            Return c.NotSent
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return -1L
        End Try
    End Function

    ''' <summary>
    ''' Same return conventions as PendingDocuments, but reports the Unsettled count.
    ''' </summary>
    Public Shared Function WaitingDocuments(
            ByVal profile As SilaBranchLocalProfile) As Long
        If profile Is Nothing Then Return -1L
        Try
            Dim c As SilaBranchOutboxCounts = SilaBranchOutbox.ReadCounts(
                profile.ConnectionString(8))
            If c Is Nothing OrElse Not c.CaptureInstalled Then Return 0L
            Return c.Unsettled
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return -1L
        End Try
    End Function

    ''' <summary>
    ''' inCloud is zeroed first, so it stays 0 on every early return and on failure; it is only
    ''' filled when the counts were read and capture is installed.
    ''' </summary>
    Public Shared Function WaitingDocuments(
            ByVal profile As SilaBranchLocalProfile,
            ByRef inCloud As Long) As Long
        inCloud = 0L
        If profile Is Nothing Then Return -1L
        Try
            Dim c As SilaBranchOutboxCounts = SilaBranchOutbox.ReadCounts(
                profile.ConnectionString(8))
            If c Is Nothing OrElse Not c.CaptureInstalled Then Return 0L
            inCloud = c.InCloud
            Return c.Unsettled
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return -1L
        End Try
    End Function

    ''' <summary>
    ''' Base64 of the SHA-256 of the UTF-8 text "userNo|password", with the number in invariant
    ''' format and a null password treated as empty. Used only to compare a stored password with the
    ''' one seen at sign-in.
    ''' </summary>
    Friend Shared Function HashOf(ByVal userNo As Long,
                                  ByVal password As String) As String
        Using sha As Security.Cryptography.SHA256 = Security.Cryptography.SHA256.Create()
            Return Convert.ToBase64String(sha.ComputeHash(
                System.Text.Encoding.UTF8.GetBytes(
                    userNo.ToString(Globalization.CultureInfo.InvariantCulture) &
                    "|" & If(password, String.Empty))))
        End Using
    End Function

    ''' <summary>
    ''' Records the current online sign-in for later silent use. It does nothing while a local copy
    ''' is active, so only online sign-ins are captured. If the user may not be remembered, has no
    ''' password column or value, or anything fails, any earlier capture is cleared instead.
    ''' </summary>
    Public Shared Sub CaptureOnlineSignIn()
        Try
            If VelratoConnectionSettings.LocalCopyActive Then Return
            Dim userNo As Long = CLng(OBJ.ToDec(User, Nothing))
            Dim name As String = If(UserCaption, String.Empty).Trim()
            Dim password As String = String.Empty
            If UserDr IsNot Nothing AndAlso UserDr.Table IsNot Nothing AndAlso
                UserDr.Table.Columns.Contains("UserPassword") Then _
                password = Convert.ToString(UserDr("UserPassword"))
            If Not FrmLogin.CanRememberLoginUser(userNo, name) OrElse
                String.IsNullOrEmpty(password) Then
                ForgetOnlineSignIn()
                Return
            End If
            SetSignedIn(userNo, password)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ForgetOnlineSignIn()
        End Try
    End Sub

    ''' <summary>
    ''' The password is kept only in DPAPI-protected form, scoped to the current Windows user with
    ''' VerifierEntropy, beside its hash.
    ''' </summary>
    Friend Shared Sub SetSignedIn(ByVal userNo As Long, ByVal password As String)
        _signedUserNo = userNo
        _signedHash = HashOf(userNo, password)
        _signedSecret = System.Security.Cryptography.ProtectedData.Protect(
            Text.Encoding.UTF8.GetBytes(password), VerifierEntropy,
            System.Security.Cryptography.DataProtectionScope.CurrentUser)
    End Sub

    Public Shared Sub ForgetOnlineSignIn()
        _signedUserNo = 0L
        _signedHash = String.Empty
        _signedSecret = Nothing
    End Sub

    Public Shared ReadOnly Property SignedInUserNo As Long
        Get
            Return _signedUserNo
        End Get
    End Property

    ''' <summary>
    ''' Uses a 15-second connect timeout for the profile's connection string and the same total
    ''' budget for the lookup.
    ''' </summary>
    Public Shared Function SilentPasswordFor(
            ByVal profile As SilaBranchLocalProfile) As String
        If profile Is Nothing Then Return Nothing
        Return SilentPasswordFor(profile.ConnectionString(15))
    End Function

    Public Shared Function SilentPasswordFor(
            ByVal connectionString As String) As String
        Return SilentPasswordFor(connectionString, 15)
    End Function

    ''' <summary>
    ''' Returns the captured password, or Nothing on any failure. The budget covers both the connect
    ''' and the query: the time spent opening is rounded up and subtracted. For example, with a
    ''' budget of 15 and an open that took 3.2 s, 15 - 4 = 11 seconds are left for the query; if
    ''' nothing is left, it returns Nothing without querying.
    ''' </summary>
    Friend Shared Function SilentPasswordFor(
            ByVal connectionString As String,
            ByVal budgetSeconds As Integer) As String
        If String.IsNullOrEmpty(connectionString) Then Return Nothing
        Try
            Dim b As New SqlClient.SqlConnectionStringBuilder(
                connectionString) With {.ConnectTimeout = budgetSeconds,
                .ConnectRetryCount = 0}
            Dim wait As Stopwatch = Stopwatch.StartNew()
            Using c As New SqlClient.SqlConnection(b.ConnectionString)
                c.Open()
                Dim left As Integer = budgetSeconds -
                    CInt(Math.Ceiling(wait.Elapsed.TotalSeconds))
                Return If(left > 0, SilentPasswordForOpened(c, left), Nothing)
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Copy mode: connect with a 15-second timeout and give the query 10 seconds. The copy's stored
    ''' password is returned directly, without the hash check.
    ''' </summary>
    Public Shared Function SilentPasswordForLocalCopy(
            ByVal connectionString As String) As String
        If String.IsNullOrEmpty(connectionString) Then Return Nothing
        Try
            Dim b As New SqlClient.SqlConnectionStringBuilder(
                connectionString) With {.ConnectTimeout = 15,
                .ConnectRetryCount = 0}
            Using c As New SqlClient.SqlConnection(b.ConnectionString)
                c.Open()
                Return SilentPasswordForOpened(c, 10, toCopy:=True)
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Works only when a sign-in was captured and the current global user is still that user. In
    ''' copy mode it returns the stored password as it is, and Nothing when it is empty. Otherwise
    ''' the stored password must hash to the captured hash, and the captured secret is returned
    ''' rather than the database value. An exception always gives Nothing.
    ''' </summary>
    Friend Shared Function SilentPasswordForOpened(
        ByVal connection As SqlClient.SqlConnection, ByVal budgetSeconds As Integer,
        Optional ByVal toCopy As Boolean = False) As String
        If toCopy Then CopyUserMissing = False
        If _signedUserNo <= 0L OrElse _signedSecret Is Nothing OrElse
            _signedHash.Length = 0 Then Return Nothing
        Try
            If CLng(OBJ.ToDec(User, Nothing)) <> _signedUserNo Then Return Nothing
            Using c As New SqlClient.SqlCommand(
                "SELECT TOP(1) UserPassword FROM TblUser WHERE UserNo=@n", connection) With {
                .CommandTimeout = budgetSeconds}
                ' UserNo is compared as text, so the number is sent in invariant format as an
                ' NVarChar parameter.
                c.Parameters.Add("@n", SqlDbType.NVarChar, 40).Value =
                    _signedUserNo.ToString(Globalization.CultureInfo.InvariantCulture)
                Dim v As Object = c.ExecuteScalar()
                ' Nothing from ExecuteScalar means no matching row, which is what marks the user
                ' as missing from the copy. A row with a NULL password returns Nothing without
                ' setting CopyUserMissing.
                If v Is Nothing Then
                    If toCopy Then CopyUserMissing = True
                    Return Nothing
                End If
                If Convert.IsDBNull(v) Then Return Nothing
                Dim password As String = Convert.ToString(
                    v, Globalization.CultureInfo.InvariantCulture)
                If toCopy Then Return If(password.Length = 0, Nothing, password)
                If Not String.Equals(HashOf(_signedUserNo, password),
                    _signedHash, StringComparison.Ordinal) Then Return Nothing
                Return System.Text.Encoding.UTF8.GetString(
                    System.Security.Cryptography.ProtectedData.Unprotect(
                        _signedSecret, VerifierEntropy,
                        System.Security.Cryptography.DataProtectionScope.CurrentUser))
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' True when the invoice approval ledger on the current connection still has pending entries; a
    ''' missing connection or any failure reads as False.
    ''' </summary>
    Public Shared Function SaveInProgress() As Boolean
        Try
            If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing OrElse
                String.IsNullOrWhiteSpace(OBJ.SQLconn.ConnectionString) Then Return False
            Return VelratoInvoiceApprovalLedger.PendingCount(OBJ.SQLconn.ConnectionString) > 0
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The open-forms collection is copied with ToList first, so a form opening or closing during
    ''' the scan cannot break the loop. Hidden and disposed forms and the ignored form are skipped.
    ''' Unlike DirtyScreenNames, FrmFatora forms are included.
    ''' </summary>
    Public Shared Function AnyDocumentDirty(ByVal ignore As Form) As Boolean
        Try
            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                If f Is ignore OrElse f.IsDisposed OrElse Not f.Visible Then Continue For
                If DirtyBar(f) Then Return True
            Next
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns the distinct trimmed titles of visible forms with unsaved input, skipping FrmFatora
    ''' and untitled forms; any failure yields an empty list, so the prompt then uses the plain
    ''' AskText.
    ''' </summary>
    Friend Shared Function DirtyScreenNames(ByVal ignore As Form) As List(Of String)
        Dim names As New List(Of String)()
        Try
            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                If f Is ignore OrElse f.IsDisposed OrElse Not f.Visible Then Continue For
                If TypeOf f Is FrmFatora Then Continue For
                If Not DirtyBar(f) Then Continue For
                Dim name As String = If(f.Text, String.Empty).Trim()
                If name.Length > 0 AndAlso Not names.Contains(name) Then names.Add(name)
            Next
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return New List(Of String)()
        End Try
        Return names
    End Function

    ''' <summary>
    ''' Depth-first search of the control tree for a SilaSaveStatusBar reporting unsaved input
    ''' changes; it stops at the first one found.
    ''' </summary>
    Private Shared Function DirtyBar(ByVal parent As Control) As Boolean
        For Each c As Control In parent.Controls
            Dim bar As SilaSaveStatusBar = TryCast(c, SilaSaveStatusBar)
            If bar IsNot Nothing AndAlso bar.HasUnsavedInputChanges Then Return True
            If c.HasChildren AndAlso DirtyBar(c) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Starts the outbox host only when the profile for the active company, local or online,
    ''' belongs to the server PC. Failures are traced by exception type name only, so startup
    ''' carries on.
    ''' </summary>
    Public Shared Sub EnsureLocalOutboxHost()
        Try
            If Not VelratoBranchProfileStore.HasAny() Then Return
            Dim profile As SilaBranchLocalProfile =
                VelratoBranchProfileStore.TryLoad(
                    If(VelratoConnectionSettings.LocalCopyActive,
                       VelratoConnectionSettings.LocalCopy.CompanyDatabase,
                       Convert.ToString(DataBaseName)))
            If profile Is Nothing OrElse Not profile.IsServerPc Then Return
            SilaBranchOutboxHost.StartIfServerPc(profile.ConnectionString(15))
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Local outbox host: " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' While a local copy is active the ServerName global points at the local server, so the online
    ''' name saved before the switch is returned instead, if one was saved.
    ''' </summary>
    Friend Shared ReadOnly Property DeviceSettingsServerName As String
        Get
            If VelratoConnectionSettings.LocalCopyActive AndAlso
                _priorServerName.Length > 0 Then Return _priorServerName
            Return Convert.ToString(ServerName)
        End Get
    End Property

    ''' <summary>
    ''' While a local copy is active, returns the port saved before the switch, which may be empty;
    ''' online, returns the current AccessPort global.
    ''' </summary>
    Friend Shared ReadOnly Property OnlineAccessPort As String
        Get
            If Not VelratoConnectionSettings.LocalCopyActive Then Return Convert.ToString(AccessPort)
            Return _priorAccessPort
        End Get
    End Property

    ''' <summary>
    ''' Opens the connection on the thread pool and cancels the open after the given number of
    ''' seconds. On failure the connection is disposed and the exception is rethrown; on success the
    ''' caller owns the open connection.
    ''' </summary>
    Friend Shared Function OpenSwitchTargetAsync(
        ByVal source As String, Optional ByVal seconds As Integer = 12) _
        As Threading.Tasks.Task(Of SqlClient.SqlConnection)
        Return Threading.Tasks.Task.Run(
            Async Function() As Threading.Tasks.Task(Of SqlClient.SqlConnection)
                Dim connection As New SqlClient.SqlConnection(source)
                Try
                    Using cancellation As New Threading.CancellationTokenSource(
                        TimeSpan.FromSeconds(seconds))
                        Await connection.OpenAsync(cancellation.Token).ConfigureAwait(False)
                    End Using
                    Return connection
                Catch
                    connection.Dispose()
                    Throw
                End Try
            End Function)
    End Function

    ''' <summary>
    ''' With no pre-opened connection, the global connection is opened synchronously from the source
    ''' string. A pre-opened one must be open and point at the same database and data source as the
    ''' source string, compared case-insensitively. Otherwise it throws before anything global
    ''' changes.
    ''' </summary>
    Private Shared Sub InstallSwitchTarget(ByVal source As String,
        ByVal opened As SqlClient.SqlConnection)
        If opened Is Nothing Then
            SilaStartupConnectionDefaults.OpenCompanyConnection(OBJ.SQLconn, source)
            Return
        End If
        Dim target As New SqlClient.SqlConnectionStringBuilder(source)
        If opened.State <> ConnectionState.Open OrElse
            Not String.Equals(opened.Database, target.InitialCatalog,
                                   StringComparison.OrdinalIgnoreCase) OrElse
                Not String.Equals(opened.DataSource, target.DataSource,
                                       StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidOperationException("Company target changed.")
        End If
        ' The global connection is swapped first and the old one is disposed on the thread pool,
        ' so the caller does not wait on a slow close.
        Dim previous As SqlClient.SqlConnection = OBJ.SQLconn
        OBJ.SQLconn = opened
        If previous IsNot Nothing AndAlso
            previous IsNot opened Then Threading.Tasks.Task.Run(Sub() previous.Dispose())
    End Sub

    Friend Shared Sub BindLocalGlobals(
            ByVal profile As SilaBranchLocalProfile,
            ByVal connectionString As String)
        BindOpenedLocalGlobals(profile, connectionString, Nothing)
    End Sub

    ''' <summary>
    ''' The prior server name and port are saved only when coming from online, so a local-to-local
    ''' rebind cannot overwrite them with local values. The connection is installed first: if
    ''' InstallSwitchTarget throws, the local-copy setting and globals stay unchanged.
    ''' </summary>
    Friend Shared Sub BindOpenedLocalGlobals(
        ByVal profile As SilaBranchLocalProfile, ByVal connectionString As String,
        ByVal opened As SqlClient.SqlConnection)
        If Not VelratoConnectionSettings.LocalCopyActive Then
            _priorAccessPort = Convert.ToString(AccessPort)
            _priorServerName = Convert.ToString(ServerName)
        End If
        InstallSwitchTarget(connectionString, opened)
        VelratoConnectionSettings.ActivateLocalCopy(profile)
        SilaCompanyLinkState.SetSession(Nothing)
        ServerName = profile.Server
        UserID = profile.Login
        UserPassword = profile.LoginPassword
        ' The access port is cleared, because the local profile's server and login stand on their
        ' own; OnlineAccessPort and the online rebind restore the saved port.
        AccessPort = ""
        DataBaseName = profile.Database
        DefultDataBaseName = connectionString
    End Sub

    Friend Shared Sub BindOnlineGlobals(
        ByVal companyDatabase As String, ByVal connectionString As String)
        BindOpenedOnlineGlobals(companyDatabase, connectionString, Nothing)
    End Sub

    ''' <summary>
    ''' Installs the connection before deactivating the local copy, for the same reason as the local
    ''' bind, and restarts the return-probe count.
    ''' </summary>
    Friend Shared Sub BindOpenedOnlineGlobals(
        ByVal companyDatabase As String, ByVal connectionString As String,
        ByVal opened As SqlClient.SqlConnection)
        InstallSwitchTarget(connectionString, opened)
        VelratoConnectionSettings.DeactivateLocalCopy()
        ResetReturnCounter()
        ' On the cloud binding the server and login come from the target connection string after
        ' the company is selected; on the classic binding they come from the saved connection
        ' settings and the port saved before the switch.
        If SilaCloudRuntime.IsOnlineBinding Then
            Dim target As New SqlClient.SqlConnectionStringBuilder(connectionString)
            SilaCloudRuntime.SelectCompany(companyDatabase)
            ServerName = target.DataSource
            UserID = target.UserID
            UserPassword = target.Password
            AccessPort = ""
            Company_db = SilaCloudRuntime.Profile.RegistryDatabase
        Else
            ServerName = VelratoConnectionSettings.server_name
            UserID = VelratoConnectionSettings.name_sa
            UserPassword = VelratoConnectionSettings.pas_sa
            AccessPort = _priorAccessPort
        End If
        DataBaseName = companyDatabase
        DefultDataBaseName = connectionString
    End Sub

    ''' <summary>
    ''' Does nothing when no local copy is active, so it can be called unconditionally.
    ''' </summary>
    Public Shared Sub EndLocalSession()
        If VelratoConnectionSettings.LocalCopyActive Then
            VelratoConnectionSettings.DeactivateLocalCopy()
            ResetReturnCounter()
        End If
    End Sub

    ''' <summary>
    ''' A blank company name is Denied. Cloud bindings take the cloud path. Otherwise a bad company
    ''' connection string counts as Denied, and the blocking ProbeSql runs on the thread pool.
    ''' </summary>
    Public Shared Async Function ProbeOnlineAsync(
            ByVal companyDatabase As String, ByVal seconds As Integer) _
            As Task(Of SilaBranchProbeResult)
        If String.IsNullOrWhiteSpace(companyDatabase) Then Return SilaBranchProbeResult.Denied
        If SilaCloudRuntime.IsOnlineBinding Then
            Return Await ProbeCloudAsync(companyDatabase, seconds) _
                .ConfigureAwait(False)
        End If
        Dim serverConnection As String
        Try
            serverConnection = VelratoConnectionSettings.OnlineCompanyConnectionString(
                companyDatabase, seconds)
        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse
            TypeOf ex Is InvalidOperationException
            Return SilaBranchProbeResult.Denied
        End Try
        Return Await Task.Run(Function() ProbeSql(serverConnection, seconds)).ConfigureAwait(False)
    End Function

    ''' <summary>
    ''' One token bounds both the runtime refresh and the company authorization; if it expires, the
    ''' result is Unreachable. Any other failure is classified by IsDenial. The final ProbeSql then
    ''' gets its own full timeout.
    ''' </summary>
    Private Shared Async Function ProbeCloudAsync(
            ByVal companyDatabase As String, ByVal seconds As Integer) _
            As Task(Of SilaBranchProbeResult)
        Try
            Using cancellation As New Threading.CancellationTokenSource(
                    TimeSpan.FromSeconds(Math.Max(1, seconds)))
                If Not SilaCloudRuntime.IsReady Then _
                    Await SilaCloudRuntime.RefreshAsync(cancellation.Token) _
                        .ConfigureAwait(False)
                Await SilaCloudRuntime.AuthorizeCompanyOpenAsync(
                    companyDatabase, cancellation.Token).ConfigureAwait(False)
            End Using
            Dim serverConnection As String = SilaCloudRuntime.ConnectionString(companyDatabase)
            Return Await Task.Run(Function() ProbeSql(serverConnection, seconds)).ConfigureAwait(False)
        Catch ex As OperationCanceledException
            Return SilaBranchProbeResult.Unreachable
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return If(IsDenial(ex), SilaBranchProbeResult.Denied,
                SilaBranchProbeResult.Unreachable)
        End Try
    End Function

    ''' <summary>
    ''' Offers the saved branch profile only when the company is Unreachable (a Denied result gives
    ''' no offer) and the local copy answers within 4 seconds; otherwise returns Nothing.
    ''' </summary>
    Public Shared Async Function ProfileToOfferAtOpenAsync(
            ByVal companyDatabase As String) As Task(Of SilaBranchLocalProfile)
        Dim profile As SilaBranchLocalProfile = VelratoBranchProfileStore.TryLoad(companyDatabase)
        If profile Is Nothing Then Return Nothing
        Dim onlineResult As SilaBranchProbeResult =
            Await ProbeOnlineAsync(companyDatabase, ProbeSeconds).ConfigureAwait(False)
        If onlineResult <> SilaBranchProbeResult.Unreachable Then Return Nothing
        Dim localResult As SilaBranchProbeResult = Await Task.Run(Function() ProbeLocal(profile, 4)).ConfigureAwait(False)
        Return If(localResult = SilaBranchProbeResult.Reachable, profile, Nothing)
    End Function

End Class
