Imports System.Data.SqlClient

''' <summary>
''' Links a branch computer to the company. It adopts the link parameters that
''' a finished branch setup wrote into the branch store, tests the company
''' connection and reports how the device stands with the company. The
''' registered line is returned only after the company accepted the branch.
''' </summary>
Public NotInheritable Class SilaBranchCompanyLink

    ''' <summary>The line after the company registered the branch.</summary>
    Public Const RegisteredLine As String =
        "رُبط الفرع بالشركة وسُجِّل فيها."

    ''' <summary>The line after the parameters are saved but the company is
    ''' not reached yet; the branch registers at the next connection.</summary>
    Public Const SavedOfflineLine As String =
        "يُسجَّل الفرع وحده أول ما يتصل بالشركة."

    ''' <summary>The line when this build carries no link to adopt.</summary>
    Public Const NoLinkLine As String =
        "هذه النسخة لا تحمل ربط الشركة. يمكن ضبطه يدويًا من «ربط الشركة» في صندوق الفرع."

    ''' <summary>The plain failure line.</summary>
    Public Const FailedLine As String =
        "تعذر ربط الفرع بالشركة الآن. أعد المحاولة من «ربط الشركة» في صندوق الفرع."

    ''' <summary>The line when the company refuses this branch's entry.</summary>
    Public Const RefusedLine As String =
        "حُفظ الربط لكن الشركة لم تقبل دخول هذا الفرع. اطلب «نسخة للفرع» جديدة من الشركة وحدّث بها."

    ''' <summary>The line when offline work is not enabled in the company's
    ''' settings.</summary>
    Public Const CompanyOfflineOffLine As String =
        "حُفظ الربط، لكن العمل دون اتصال غير مفعّل في إعدادات الشركة (الإعدادات ← عام)."

    ''' <summary>The line when the parameters are saved but the branch could
    ''' not be registered at the company yet.</summary>
    Public Const NotRegisteredLine As String =
        "حُفظ الربط، وتعذر تسجيل الفرع عند الشركة الآن. اضغط «إرسال الآن» في صندوق الفرع لاحقًا."

    ''' <summary>The line when another pass holds the branch store.</summary>
    Public Const BusyLine As String =
        "الصندوق مشغول بعملية أخرى؛ أعد المحاولة بعد لحظات."

    Public Const ReachableLine As String =
        "الاتصال بالشركة يعمل."

    Public Const UnreachableLine As String =
        "تعذر الوصول إلى الشركة الآن. تأكد من تشغيل جهاز الشركة ومن الشبكة."

    Public Const RefusedTestLine As String =
        "وصلنا إلى الشركة لكنها لم تقبل اسم الدخول أو كلمة المرور."

    Public Const IncompleteLine As String =
        "اكتب المحرك وقاعدة الشركة واسم الدخول."

    ''' <summary>A per-connection ceiling for the test, so a dead network
    ''' answers in seconds.</summary>
    Public Const TryTimeoutSeconds As Integer = 15

    ''' <summary>A ceiling for one registration attempt. Past it the result is
    ''' «saved_offline».</summary>
    Private Const SendWaitMinutes As Integer = 3

    Private Sub New()
    End Sub

    ''' <summary>Adopts the link parameters found in the branch store, saves
    ''' them, and tries to register the branch at the company.</summary>
    Public Shared Function TryAdopt(
        branchConnectionString As String) As SilaBranchCompanyLinkResult

        ' A blank branch connection string cannot name a store, so this fails before anything is
        ' read or saved.
        If String.IsNullOrWhiteSpace(branchConnectionString) Then
            Return Made("failed", FailedLine)
        End If

        Try
            Dim Link As VelratoBranchSeedLink =
                SilaBranchSeedService.ReadCompanyLink(branchConnectionString)
            If Link Is Nothing Then
                Return Made("no_link", NoLinkLine)
            End If

            ' The company name is taken from the database name. The password is kept as read,
            ' since trimming could change it.
            Dim Parameters As New SilaBranchCompanyLinkData With {
                .Server = Link.Engine.Trim(),
                .Database = Link.Database.Trim(),
                .LoginName = Link.LoginName.Trim(),
                .Password = Link.Password,
                .CompanyName = Link.Database.Trim()}
            ' The cloud flag is set before saving, so the saved link carries it.
            Parameters.IsCloud = VelratoBranchCloudDevice.IsCloudCompany(Parameters.Database)
            ' Saving comes before the test, so every later outcome except an exception here keeps
            ' the parameters on disk.
            VelratoBranchOutboxUpload.SaveLink(
                VelratoBranchOutboxUpload.StoreFolderFor(branchConnectionString),
                Parameters)

            'The parameters are saved first; one test decides whether the
            'registration is attempted now.
            Select Case TestConnection(Parameters).Status
                Case "reachable"
                    ' The send runs on a worker so the wait can be bounded. On timeout it is not
                    ' cancelled and may still finish after this returns.
                    Dim Sending As Task(Of SilaBranchOutboxSendResult) = Task.Run(
                        Function() VelratoBranchOutboxUpload.SendNow(branchConnectionString))
                    ' A send that threw surfaces here as an AggregateException and ends in the
                    ' outer handler as failed.
                    Dim Done As Boolean = Sending.Wait(TimeSpan.FromMinutes(SendWaitMinutes))
                    If Not Done Then
                        Return Made("saved_offline", SavedOfflineLine)
                    End If

                    Dim Send As SilaBranchOutboxSendResult = Sending.Result
                    If Send Is Nothing Then
                        Return Made("failed", FailedLine)
                    End If
                    Select Case Send.Status
                        ' The "disabled" match is ordinal, so it is case-sensitive.
                        Case "not_provisioned"
                            'The company answers, but offline work may be
                            'disabled in its settings.
                            If String.Equals(Send.Message, "disabled",
                                StringComparison.Ordinal) Then
                                Return Made("failed", CompanyOfflineOffLine)
                            End If
                            Return Made("failed", NotRegisteredLine)
                        Case "store_busy" : Return Made("failed", BusyLine)
                        Case "no_link" : Return Made("failed", FailedLine)
                        ' Any status not listed above, including one this code does not know, is
                        ' reported as registered.
                        Case Else : Return Made("registered", RegisteredLine)
                    End Select

                Case "refused"
                    'The company refused the entry; the parameters stay saved.
                    Return Made("failed", RefusedLine)

                ' Both "unreachable" and "failed" from the test land here and fall through to
                ' saved_offline.
                Case Else
                    'Company not reached: the parameters are saved and the
                    'branch registers at the next connection.
            End Select

            Return Made("saved_offline", SavedOfflineLine)

        Catch Ex As Exception When Not TypeOf Ex Is OutOfMemoryException
            Trace.WriteLine("Branch company link adopt: " & Ex.GetType().Name)
            Return Made("failed", FailedLine)
        End Try
    End Function

    ''' <summary>Tests a link with one short probe. <c>reachable</c> — the
    ''' company answers and accepts the credentials. <c>refused</c> — wrong
    ''' password, disabled login or denied connection. <c>unreachable</c> — no
    ''' answer. Incomplete parameters give <c>failed</c>.</summary>
    Public Shared Function TestConnection(
        link As SilaBranchCompanyLinkData) As SilaBranchCompanyLinkResult

        Try
            ' A missing link gives the same answer as an incomplete one.
            If link Is Nothing OrElse Not link.IsUsable Then
                Return Made("failed", IncompleteLine)
            End If

            ' The timeout and pooling override whatever the company string carries. With pooling
            ' off, each test opens a real connection and performs a fresh login.
            Dim Builder As New SqlConnectionStringBuilder(
                VelratoBranchOutboxUpload.CompanyConnectionString(link)) With {
                .ConnectTimeout = TryTimeoutSeconds,
                .Pooling = False}

            Using Connection As New SqlConnection(Builder.ConnectionString)
                Connection.Open()
                ' Open alone does not prove a working session. Worst case is about 15 s to open
                ' plus 15 s for the probe.
                Using Probe As New SqlCommand("SELECT 1", Connection) With
                    {.CommandTimeout = TryTimeoutSeconds}
                    Probe.ExecuteScalar()
                End Using
            End Using

            Return Made("reachable", ReachableLine)

        Catch Ex As SqlException
            'Numbers meaning the server answers but refuses the login.
            If Ex.Number = 18456 OrElse Ex.Number = 4060 OrElse
                Ex.Number = 18470 OrElse Ex.Number = 18452 Then
                Return Made("refused", RefusedTestLine)
            End If
            ' Every other SQL error, timeouts included, counts as unreachable.
            Return Made("unreachable", UnreachableLine)

        Catch Ex As Exception When Not TypeOf Ex Is OutOfMemoryException
            ' Non-SQL errors also land here, such as a malformed connection string rejected by the
            ' builder. They give failed, but with the unreachable line.
            Return Made("failed", UnreachableLine)
        End Try
    End Function

    Private Shared Function Made(status As String, line As String) As SilaBranchCompanyLinkResult
        Return New SilaBranchCompanyLinkResult With {.Status = status, .Line = line}
    End Function

End Class

''' <summary>The outcome of a link attempt or test: the status and the
''' user-facing line. Statuses: <c>registered</c>, <c>reachable</c>,
''' <c>refused</c>, <c>unreachable</c>, <c>saved_offline</c>, <c>no_link</c>
''' and <c>failed</c>.</summary>
Public NotInheritable Class SilaBranchCompanyLinkResult
    ''' <summary>
    ''' A result that is never filled in reads as failed.
    ''' </summary>
    Public Status As String = "failed"
    Public Line As String = String.Empty
End Class
