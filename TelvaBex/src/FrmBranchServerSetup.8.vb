' Two actions take this machine out of offline branch work. Each runs its slow steps through
' RunAsync with a status message and reports back through Say or Notice. StopOfflineAsync needs
' four things in order before the local stop runs: a server-PC profile, a passing
' pending-documents gate, the user's consent and confirmed cloud unregistration. CleanAllAsync
' lists what offline setup left on the device, asks once, applies the reset, then clears the
' form's cached state and re-checks the device. Both end by resetting the four step labels to
' waiting and calling ApplyState.
Imports System.Data.SqlClient
Imports System.Threading.Tasks
Imports ZaldaTor.Shared

Partial Public Class FrmBranchServerSetup
    Inherits DevExpress.XtraEditors.XtraForm

    ' ------------------------------------------------------------------------
    '  توقف العمل دون اتصال للفرع على هذا الجهاز
    ' ------------------------------------------------------------------------
    Friend Async Function StopOfflineAsync() As Task

        Dim db = CompanyDatabaseName()
        Dim profile As SilaBranchLocalProfile = Nothing
        ' A loader exception is swallowed, so it is handled the same way as having no profile.
        Try
            profile = ProfileLoader.Invoke(db)
        Catch
        End Try
        If profile Is Nothing OrElse Not profile.IsServerPc Then
            Notice("هذا الجهاز لا يحمل نسخة محلية لهذا الفرع.", False)
            Return
        End If

        Dim gateEx = Await RunAsync(Of Tuple(Of Boolean, String))("يُفحص ما لم يُرسل من مستندات الفرع…",
            Function(report)
                Return VelratoBranchServerMachine.StopOfflineGate(db)
            End Function)
        If Not gateEx.Item1 Then
            ' If the gate fails without a message, the generic pending sentence for a count of 1
            ' is shown instead.
            Notice(If(String.IsNullOrWhiteSpace(gateEx.Item2), SilaBranchSeedService.PendingSentence(1), gateEx.Item2), True)
            Return
        End If

        If Not VelratoOfflineDialogs.AskOne(Me, Caption,
            "سيتوقف العمل دون اتصال لهذا الفرع: يُحذف تسجيله من الشركة ويُزال ملف هذا الجهاز، فلا تجده أجهزة الفرع بعد الآن. تبقى قاعدة النسخة المحلية على القرص دون حذف.",
            "متابعة", "رجوع", False, VelratoOfflineDialogs.DialogIcon.Warning) Then
            Say("لم يتغير شيء.")
            Return
        End If

        ' If reading the connection fails, an empty string is passed on to the cloud removal.
        Dim companyConnection As String = String.Empty
        Try
            companyConnection = CompanyConnectionReader.Invoke()
        Catch
        End Try

        ' The removers and the branch ID are read into locals before the RunAsync calls, so the
        ' lambdas use these values.
        Dim removeRegistry = RegistryRemover
        Dim removeProfile = ProfileRemover
        Dim reconfigureService = ServiceReconfigurer
        Dim branchId = profile.BranchID

        Dim removeCloudDevice = CloudDeviceRemover
        ' Cloud unregistration runs before anything local. A false result returns here with the
        ' registry, profile and service untouched.
        Dim unregistered = Await RunAsync(Of Boolean)("يُلغى تسجيل هذا الجهاز في السحابة…",
            Function(report) RemoveBranchCloudDevice(companyConnection, branchId, removeCloudDevice))
        If Not unregistered Then
            Notice("لم تؤكد السحابة إلغاء تسجيل هذا الجهاز، فلم يتغير شيء. تأكد من الاتصال وأعد المحاولة.", True)
            Return
        End If

        Dim stopped = Await RunAsync(Of Boolean)("يُوقف العمل دون اتصال لهذا الفرع…",
            Function(report)
                Return VelratoBranchServerMachine.StopOffline(db, removeRegistry, removeProfile, reconfigureService)
            End Function)
        ' A failed stop returns without a message and leaves _profile and the step display as they
        ' were.
        If Not stopped Then Return

        _profile = Nothing
        _done = False
        ' A zero count means no background task was removed, so the services hint is left off the
        ' final message.
        Dim removed = Await RunAsync(Of Integer)(Nothing,
            Function(report)
                Return VelratoBranchServerMachine.RemoveBackgroundTask()
            End Function)

        ShowSteps("ينتظر", "ينتظر", "ينتظر", "ينتظر")
        Say("أُوقف العمل دون اتصال لهذا الفرع على هذا الجهاز." & If(removed = 0, String.Empty, " أعد ضبط «خدمات سيلا» من «إعدادات الاتصال» لتتوقف عن تحديث النسخة المحلية."))
        ApplyState()
    End Function

    ' ------------------------------------------------------------------------
    '  تنظيف هذا الجهاز — العودة الكاملة إلى حالة «لم يُهيَّأ بعد»
    ' ------------------------------------------------------------------------
    Private Async Sub LinkClean_Click(sender As Object, e As EventArgs) Handles LinkClean.Click
        ' Ignores clicks while another operation is running.
        If _busy Then Return
        Await CleanAllAsync()
    End Sub

    Friend Async Function CleanAllAsync() As Task
        Dim db = CompanyDatabaseName()
        ' An empty database name means no company is open.
        If db.Length = 0 Then
            Notice("افتح الشركة أولًا ثم أعد التنظيف.", False)
            Return
        End If
        Dim opts = ResetOptions(db)

        Dim plan = Await RunAsync(Of List(Of VelratoBranchResetItem))("يُفحص ما على هذا الجهاز…",
            Function(report)
                Return SilaBranchReset.Inventory(opts)
            End Function)
        ' An empty inventory ends here without asking or making a backup.
        If plan.Count = 0 Then
            Say("لا شيء من تجهيز العمل دون اتصال على هذا الجهاز.")
            Return
        End If
        If Not VelratoOfflineDialogs.AskOne(Me, Caption,
            "سيُزال تجهيز العمل دون اتصال من هذا الجهاز كله. تُحفظ نسخة احتياطية أولًا في: " & opts.BackupFolder,
            "نظّف", "إلغاء", False, VelratoOfflineDialogs.DialogIcon.Warning) Then
            Say("لم يتغير شيء.")
            Return
        End If

        Dim result = Await RunAsync(Of VelratoBranchResetResult)("يُنظَّف هذا الجهاز…",
            Function(report)
                Return SilaBranchReset.Apply(opts, report)
            End Function)

        ' Every cached binding fact is cleared so that CheckDeviceAsync rebuilds them from the
        ' device as it now is.
        _profile = Nothing
        _done = False
        _serverSeeded = Nothing
        _existingRow = Nothing
        ExistingCopyVerdict = SilaBranchBinding.Verdict.Unknown
        ShowSteps("ينتظر", "ينتظر", "ينتظر", "ينتظر")
        ' A failed re-check is only traced by exception type, so ApplyState and the reset result
        ' still follow.
        Try
            Await CheckDeviceAsync()
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch clean-up re-check: " & ex.GetType().Name)
        End Try
        ApplyState()

        ' The result line is shown either way; only a failure is raised as a notice.
        If result.Ok Then
            Say(result.Line)
        Else
            Notice(result.Line, True)
        End If
    End Function

End Class
