' Prepares this machine as a branch's offline server. It first checks that a branch is chosen,
' that the program is connected to the company, that a local database engine is running and that
' any given backup file exists. If an old copy belongs to another branch or company, it replaces
' that copy once the user agrees. It then runs four wizard steps: opening access for the branch's
' machines, filling the local database from the backup file or from the company, installing the
' services, and registering and linking the machine to the company. Progress is shared through
' fields such as _running, _finished, _done, _serverSeeded and _profile, and the long calls run
' through RunAsync with a status text and a say callback.
Partial Public Class FrmBranchServerSetup
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>"الإعداد بدون إنترنت": يهيّئ القاعدة المحلية لهذا الجهاز من ملف نسخة احتياطية أو من نسخة الشركة ثم يربطه بالشركة.</summary>
    Friend Async Function PrepareOfflineAsync() As Task
        Dim branch = TryCast(BranchChoice.SelectedItem, Choice)
        If branch Is Nothing Then
            Notice("اختر الفرع أولًا.", True) : Return
        End If
        Dim cloudConnection = String.Empty
        Try
            ' If the reader throws, the connection stays empty, and the check below stops the
            ' setup as if the program were offline.
            cloudConnection = CompanyConnectionReader.Invoke()
        Catch
        End Try
        If Not _online OrElse String.IsNullOrWhiteSpace(cloudConnection) Then
            Notice("يلزم أن يكون البرنامج متصلًا بالشركة لتجهيز هذا الجهاز.", True) : Return
        End If
        ' With no report there are no facts, so a missing report is handled the same way as an
        ' engine that is not connected.
        Dim facts = If(_report Is Nothing, Nothing, _report.Facts)
        If facts Is Nothing OrElse Not facts.Connected Then
            Notice("لا يوجد محرك قاعدة بيانات يعمل على هذا الجهاز. اضغط «جهّز الجهاز» أولًا.", True) : Return
        End If
        Dim backupPath = CType(BackupFile, DevExpress.XtraEditors.TextEdit).Text.Trim()
        ' An empty box is allowed and means the copy comes over the network; only a non-empty path
        ' must point to an existing file.
        If backupPath <> String.Empty AndAlso Not IO.File.Exists(backupPath) Then
            Notice("ملف «نسخة للفرع» غير موجود في المكان المحدد. اختر الملف من «إعدادات متقدمة» أو امسح الخانة لتُجلب النسخة عبر الشبكة.", True) : Return
        End If
        ' The branch joins the company that this program has open.
        Dim companyDatabase = CompanyDatabaseName()
        If companyDatabase = String.Empty Then
            Notice("تعذر معرفة قاعدة الشركة المفتوحة. أعد فتح الشركة ثم حاول مجددًا.", True) : Return
        End If
        Dim cloudServer = ServerConnectionString()
        Dim databaseName = LocalDatabaseName()
        Dim machineLogin = BranchLoginName()
        ' A new password is made on each run and is used both by the seed or fetch call and in the
        ' local copy entry.
        Dim machinePassword = VelratoBranchServerMachine.NewPassword(24)
        ' When TCP is disabled the port is empty, so the two paths built below come out the same.
        Dim port = If(facts.TcpEnabled, facts.TcpPort, String.Empty)
        ' The instance path without a port is kept in the machine's profile; the path with
        ' the port, when TCP is enabled, is the one shown and recorded for the local copy.
        Dim instancePath = VelratoBranchServerMachine.DataSourceForPcs(facts.MachineName, facts.InstanceName, String.Empty)
        Dim localInstancePath = VelratoBranchServerMachine.DataSourceForPcs(facts.MachineName, facts.InstanceName, port)
        Dim isConfigured As Boolean = _profile IsNot Nothing AndAlso _profile.IsServerPc
        Dim seeded = _serverSeeded.HasValue AndAlso _serverSeeded.Value
        Dim row = _existingRow
        ' Replacement happens only when this machine was already seeded and holds a row that is
        ' for a different branch or was judged to belong to another company.
        If seeded AndAlso row IsNot Nothing AndAlso (row.BranchID <> CInt(branch.Id) OrElse ExistingCopyVerdict = SilaBranchBinding.Verdict.Other) Then
            ' An old copy of another branch or company: back it up, remove it, then seed anew.
            Dim kind = If(ExistingCopyVerdict = SilaBranchBinding.Verdict.Other, "نسخة قديمة لا تخص هذه الشركة", "نسخة قديمة للفرع «" & row.BranchName & "»")
            If Not VelratoOfflineDialogs.AskOne(Me, Caption,
                    "على هذا الجهاز " & kind & ". تُحفظ نسخة احتياطية منها، ثم تُستبدل بنسخة جديدة للفرع «" & branch.Text & "».",
                    "استبدلها", "إلغاء", False, VelratoOfflineDialogs.DialogIcon.Warning) Then
                Say("لم يتغير شيء.") : Return
            End If
            ' The old copy is backed up and removed before the profile is cleared, so the backup
            ' folder reported below comes from this result.
            Dim oldReset = ResetOptions(companyDatabase)
            Dim reset = Await RunAsync(Of VelratoBranchResetResult)("تُحفظ النسخة القديمة ثم تُزال…", Function(say) SilaBranchReset.Apply(oldReset, say))
            _profile = Nothing
            Dim dropServer = cloudServer, dropDatabase = databaseName
            ' A True result from the unlink call stops the method; the message shown is the
            ' reset's own line when the reset failed, otherwise a generic retry message.
            If Await RunAsync(Of Boolean)(Nothing, Function(say) SilaBranchSeedService.Unlink(dropServer, dropDatabase, say)) Then
                Notice(If(reset.Ok, "تعذر إزالة النسخة القديمة من هذا الجهاز. أعد المحاولة.", reset.Line), True) : Return
            End If
            ' Clearing these makes the later steps treat the machine as neither seeded nor
            ' configured, which also changes the flag passed to the installer.
            seeded = False : isConfigured = False : _serverSeeded = False
            _existingRow = Nothing : ExistingCopyVerdict = SilaBranchBinding.Verdict.Unknown
            Say("حُفظت النسخة القديمة في: " & reset.BackupFolder)
        End If
        ' Everything from here on runs inside the Try, so each early Return still passes through
        ' the Finally that clears _running and releases the busy state.
        _finished = False
        ShowSteps("ينتظر", "ينتظر", "ينتظر", "ينتظر")
        _running = True : HoldBusy()
        Try
            SetStep(0, "جارٍ…")
            Try
                ' Open the access of the branch's machines to this instance.
                Dim prepared = Await RunAsync(Of Boolean)("يُجهَّز دخول أجهزة الفرع إلى هذا الجهاز…",
                    Function(say) SilaBranchSeedService.PrepareSeedDoor(cloudServer, databaseName, say))
                ' A True result here is treated as a same-named database that is not a branch
                ' database, and the setup stops at step 0.
                If prepared Then
                    SetStep(0, "تعذر")
                    Notice("على هذا الخادم قاعدة بالاسم نفسه وليست قاعدة فرع. انقلها أو غيّر اسمها أولًا ثم أعد التجهيز.", True) : Return
                End If
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                SetStep(0, "تعذر")
                Notice("تعذر تجهيز دخول أجهزة الفرع إلى هذا الجهاز. إن كان حساب ويندوز لا يملك الصلاحية فافتح «إعدادات متقدمة» وادخل بحساب مسؤول SQL.", True) : Return
            End Try
            SetStep(0, "تم (" & localInstancePath & ")")

            ' The machine registers with the cloud so that its copy can be refreshed.
            SetStep(1, "جارٍ…")
            If CloudCompanyCheck.Invoke() Then
                Dim registered = Await RunAsync(Of String)("يُسجَّل هذا الجهاز لتحديث النسخة من السحابة…",
                    Function(say) SilaBranchSeedService.RegisterServerMachine(cloudServer, companyDatabase, branch.Id, say))
                ' A non-empty string is a message. With a backup file it is only shown and setup
                ' continues, because the file can still supply the data.
                If registered.Length > 0 Then
                    ' Without a backup file the copy has to come through the cloud, so a failed
                    ' registration stops the setup.
                    If backupPath = String.Empty Then
                        SetStep(1, "تعذر")
                        Notice(registered, True) : Return
                    End If
                    Say(registered)
                End If
            End If

            ' LastRefreshUtc stays empty until the final step sets it to the moment of this setup.
            Dim machine As New SilaBranchLocalProfile With {.CompanyDatabase = companyDatabase, .Server = instancePath,
                .Database = databaseName, .Login = machineLogin, .BranchID = CInt(branch.Id), .BranchName = branch.Text,
                .IsServerPc = True, .LastRefreshUtc = Nothing}

            Dim stepLine As String
            If backupPath <> String.Empty Then
                ' A backup file given to the wizard supplies this branch with its initial data.
                Dim seed = Await RunAsync(Of SilaBranchSeedResult)("تُجهَّز النسخة المحلية من الملف…",
                    Function(say) SilaBranchSeedService.SeedFromBackup(cloudServer, companyDatabase, databaseName, machineLogin, machinePassword, branch.Id, branch.Text, backupPath, say))
                LastResult = seed
                Dim seedOk = seed.Ok
                ' On success the step shows the backup's finish time, converted to local time and
                ' written as year/month/day hour:minute with invariant digits.
                stepLine = If(seed.Ok,
                    "تمت من الملف (بيانات الفرع حتى " & seed.Row.SeedBackupFinishedUtc.ToLocalTime.ToString("yyyy/MM/dd HH:mm", Globalization.CultureInfo.InvariantCulture) & ")",
                    seed.Message)
                ' The seed may create the database under another name, and the profile then
                ' follows that name.
                If seed.Ok AndAlso Not String.IsNullOrWhiteSpace(seed.Database) Then machine.Database = seed.Database
                If Not seedOk Then
                    SetStep(1, "تعذر") : Notice(seed.Message, True) : Return
                End If
            Else
                ' No file given: the branch's first copy is fetched from the company.
                Dim copy As VelratoBranchRemoteCopyResult
                Dim status As String

                copy = Await RunAsync(Of VelratoBranchRemoteCopyResult)("تُجلب النسخة الأولى من الشركة…",
                    Function(say) SilaBranchSeedService.FetchCopy(cloudServer, companyDatabase, branch.Id, branch.Text, machine.Database, machineLogin, machinePassword, say))
                LastRemote = copy
                status = If(copy.Status, String.Empty)
                ' Only the exact text "done" counts as success; a null status becomes empty and is
                ' treated as failure.
                Dim okCopy = String.Equals(status, "done", StringComparison.Ordinal)
                stepLine = If(String.IsNullOrWhiteSpace(copy.Line), "تمت", copy.Line)
                If Not okCopy Then
                    SetStep(1, If(String.Equals(status, "waiting", StringComparison.Ordinal), "ما زالت قيد الجلب", "تعذر"))
                    ' "Waiting" is neither a failure nor a completion: the first copy is still
                    ' coming down, and pressing the button again continues it.
                    If String.Equals(status, "waiting", StringComparison.Ordinal) Then
                        Say(If(String.IsNullOrWhiteSpace(copy.Line), "النسخة الأولى ما زالت تُجلب من الشركة؛ أعد الضغط على الزر بعد قليل لإكمالها.", copy.Line))
                    Else
                        Notice(If(String.IsNullOrWhiteSpace(copy.Line), "تعذر جلب النسخة الأولى من الشركة. أعد المحاولة.", copy.Line), True)
                    End If
                    Return
                End If
            End If
            SetStep(1, stepLine)

            ' ── The machine becomes a Windows service ───────────────────
            SetStep(2, "جارٍ…")
            SetBusy(True, "تُثبَّت «خدمات سيلا»…")
            Dim installedAt As Integer
            Try
                ' An exception from the installer is folded into -1, which falls into the generic
                ' "could not install" text below.
                installedAt = MainDeviceInstaller.Invoke(isConfigured)
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                installedAt = -1
            End Try
            Dim seedStart = cloudServer, grant = ServiceIdentityGranter
            Me.LastServiceIdentityGranted = Await RunAsync(Of Boolean)(Nothing, Function(say) SilaBranchSeedService.GrantServices(seedStart, companyDatabase, grant))
            ' Code 0 means the services run here and code 5 means administrator rights were not
            ' granted; any other code, including -1, is reported as failed. Each case lets setup
            ' continue.
            SetStep(2, If(installedAt = 0, "تعمل على هذا الجهاز",
                If(installedAt = 5, "لم تُمنح صلاحية المسؤول؛ ثبّتها لاحقًا من «إعدادات الاتصال»",
                "تعذر تثبيتها؛ ثبّتها لاحقًا من «إعدادات الاتصال»")))

            SetStep(3, "جارٍ…")
            ' The moment of this setup is the local copy's reference date for the next refresh.
            Dim referenceDate = Date.UtcNow
            machine.LastRefreshUtc = referenceDate
            machine.RememberedIdentity = SilaBranchStartupIdentity.CaptureCurrent(companyDatabase)
            Dim seedConn = SilaBranchSeedService.DatabaseConnection(cloudServer, machine.Database)
            ' The copy's company mark is stored in the profile only when the judgement exists,
            ' does not say Other and carries a mark.
            Dim jg = Await RunAsync(Of SilaBranchBinding.Judgement)(Nothing, Function(say) SilaBranchBinding.Judge("setup", companyDatabase, seedConn, SilaBranchSeedService.DatabaseConnection(cloudServer, companyDatabase), Nothing))
            If jg IsNot Nothing AndAlso jg.Verdict <> SilaBranchBinding.Verdict.Other AndAlso jg.CopyMark.HasValue Then machine.CompanyMark = jg.CopyMark.Value
            ' The entry of this machine's local copy, filled in like an ordinary machine entry.
            Dim localCopyEntry = New VelratoBranchLocalCopyEntry With {.BranchID = CInt(branch.Id), .ServerName = localInstancePath, .DatabaseName = machine.Database,
                .MachineName = Environment.MachineName, .LoginName = machineLogin,
                .LoginSecret = machinePassword, .LastRefreshUtc = referenceDate,
                .ProgramVersion = ProgramVersion(), .MachineKey = SilaOfflineDesk.MachineHash()}
            ' The result of this registration decides step 3's text and whether the wizard counts
            ' as finished.
            Dim branchLogin = Await RunAsync(Of Boolean)("يُسجَّل هذا الجهاز في الشركة…",
                Function(say) SilaBranchSeedService.RegisterBranchLogin(seedStart, machine.CompanyDatabase, branch.Id, branch.Text, say))
            Me.LastEntry = localCopyEntry
            ' The profile is replaced before linking, so SignInAndLink and later code see the new
            ' machine settings.
            Me._profile = machine
            Dim lcAdopt = CompanyLinkAdopter
            Dim linkConn = SilaBranchSeedService.DatabaseConnection(cloudServer, machine.Database)
            Me.LastLinkResult = Await RunAsync(Of SilaBranchCompanyLinkResult)(Nothing, Function(say) SilaBranchSeedService.SignInAndLink(CInt(branch.Id), branch.Text, branchLogin, linkConn, machine, companyDatabase, True, referenceDate, lcAdopt, say))

            SetStep(3, If(branchLogin, "تم؛ باقي أجهزة الفرع تتعرف على هذا الجهاز وحدها", "تعذر"))
            ' _serverSeeded becomes True even when the branch login failed, so a later run sees
            ' the machine as seeded while _finished and _done stay False.
            _finished = branchLogin : _done = branchLogin : _serverSeeded = True
            FillDone(branch.Text, machine, localInstancePath, installedAt)
            Say("تم تجهيز العمل دون اتصال لهذا الفرع.") : Steps.SelectedTabPage = PageDone
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch offline setup: " & ex.GetType.Name)
            ' Step 3 is marked failed only if it still shows its in-progress text, so a step that
            ' already reported a result keeps it.
            If _stepLines(3) IsNot Nothing AndAlso _stepLines(3).EndsWith("جارٍ…", StringComparison.Ordinal) Then SetStep(3, "تعذر")
            Notice("تعذر تسجيل هذا الجهاز في الشركة الآن. أعد الضغط على الزر؛ ما اكتمل من الخطوات السابقة يبقى سليمًا.", True)
        Finally
            _running = False : ReleaseBusy()
        End Try
    End Function

    Private Async Sub LinkStop_Click(sender As Object, e As EventArgs) Handles LinkStop.Click
        ' Clicks while the form is busy are ignored, so a stop cannot start in the middle of
        ' another operation.
        If Not _busy Then Await StopOfflineAsync()
    End Sub

End Class
