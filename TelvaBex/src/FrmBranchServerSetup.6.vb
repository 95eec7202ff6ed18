' Runs the device-preparation step of the branch server setup screen. CheckDeviceAsync asks the
' local database engine for its facts and turns the evaluation into a ready/missing report in the
' memo. When the engine answers, it also reads the branch copy already stored there.
' PrepareDeviceAsync builds a plan, either from a chosen installer file or from the facts the last
' check left in _report, and runs it with administrator rights once the user confirms. On success
' it calls CheckDeviceAsync again, so the report and the form state follow the new machine state.
' Both buttons do nothing while _busy is set.
Imports System.Globalization
Imports System.IO
Imports System.Security.Principal
Imports System.Text

Partial Public Class FrmBranchServerSetup
    Inherits DevExpress.XtraEditors.XtraForm

#Region "The device-preparation wizard on the setup screen"

    ''' <summary>
    ''' Checks this device: asks the local engine what is already here, lists each
    ''' part as ready or missing, and when the engine is reachable reads the local
    ''' branch copy that is already on the device.
    ''' </summary>
    Friend Async Function CheckDeviceAsync() As Task

        ' The connection string is captured once, so the engine check and the existing-copy read
        ' below use the same server even if the fields change while they await.
        _checkedServer = ServerConnectionString()

        ' With no server name the engine is not queried, and default empty facts are evaluated
        ' directly.
        If ServerName.Text.Trim() = String.Empty Then
            _report = VelratoBranchServerMachine.Evaluate(New VelratoBranchMachineFacts(), 0, 0, 0)
        Else
            Dim server = _checkedServer
            Dim targetDatabase = TestTargetDatabase
            ' ReadFacts runs inside RunAsync with a status message, and the server string is
            ' copied to a local so the lambda does not read the field.
            _report = Await RunAsync("يُفحص هذا الجهاز…",
                                     Function(refresh As Action(Of String))
                                         Return VelratoBranchServerMachine.Evaluate(
                                             VelratoBranchServerMachine.ReadFacts(server), 0, 0, 0)
                                     End Function)
        End If

        Dim report As New StringBuilder()
        For Each item In _report.Items
            ' Each item becomes one line holding a ready or missing label, its caption and its
            ' detail.
            report.AppendLine(If(item.Ok, "جاهز", "ناقص") & " — " & item.Caption & ": " & item.Detail)
        Next

        ' online needs facts that report a connection. It decides both which installer hint is
        ' shown and whether the existing copy is read below.
        Dim online = _report.Facts IsNot Nothing AndAlso _report.Facts.Connected
        If _report.Ready Then
            report.AppendLine().AppendLine("أجهزة الفرع تصل إلى هذا الجهاز بالاسم: " & _report.DataSourceForPcs)
        End If
        If Not _report.Ready AndAlso _report.CanPrepare Then
            report.AppendLine().AppendLine("زر «جهّز الجهاز» يكمل الناقص، ويطلب ويندوز إذن المسؤول مرة واحدة.")
        End If
        If Not online Then
            ' The hint depends on whether an installer file has already been chosen: press the
            ' button to install from it, or insert the drive and pick the file.
            report.AppendLine().AppendLine(If(InstallerFile.Text.Trim() <> String.Empty,
                                              "اضغط «جهّز الجهاز» لتثبيت SQL Server من الملف.",
                                              "ضع الفلاشة التي عليها ملف تثبيت SQL Server ثم اختر الملف بالزر، أو افتح «إعدادات متقدمة» لاختيار محرك آخر."))
        End If

        If online Then
            ' Reads the branch copy already on this device; a failure here leaves the
            ' answer above in place.
            Dim existingRow As VelratoBranchServerRow = Nothing
            Dim ranExisting As Boolean = False
            Dim existingServer = _checkedServer
            Dim localDatabase = LocalDatabaseName()
            Dim companyDatabase = CompanyDatabaseName()
            Dim existingCompany = String.Empty
            Try
                ' A failing reader is ignored and the company connection stays empty.
                existingCompany = CompanyConnectionReader.Invoke()
            Catch
            End Try
            Dim existingMark As Guid?
            ' An empty Guid mark counts as no mark, so Prepare receives Nothing rather than
            ' Guid.Empty.
            If _profile Is Nothing OrElse Not (_profile.CompanyMark <> Guid.Empty) Then
                existingMark = Nothing
            Else
                existingMark = New Guid?(_profile.CompanyMark)
            End If
            Dim verdict As SilaBranchBinding.Verdict = SilaBranchBinding.Verdict.Unknown
            Try
                ' No status text is passed here. The verdict is stored and ranExisting set only
                ' when Prepare returns without throwing.
                existingRow = Await RunAsync(Of VelratoBranchServerRow)(Nothing,
                                             Function(refresh As Action(Of String))
                                                 Return SilaBranchServerCopy.Prepare(
                                                     verdict, existingServer, DatabaseName,
                                                     localDatabase, companyDatabase,
                                                     existingCompany, existingMark,
                                                     New OnlineSource(), refresh)
                                             End Function)
                ExistingCopyVerdict = verdict
                ranExisting = True
            Catch
            End Try

            ' _serverSeeded has three states: False when the read ran but found no copy, True when
            ' a copy was found, and Nothing when the read threw and nothing is known.
            _existingRow = If(ranExisting, existingRow, Nothing)
            If ranExisting AndAlso existingRow Is Nothing Then
                _serverSeeded = False
                report.AppendLine("النسخة المحلية: لم تُجلب بعد.")
            ElseIf ranExisting Then
                _serverSeeded = True
                ' The backup time is shown in local time with the invariant culture, so digits and
                ' separators don't follow the Windows locale.
                report.AppendLine("النسخة المحلية: مجهّزة للفرع «" & existingRow.BranchName & "» وبياناتها حتى " &
                                  existingRow.SeedBackupFinishedUtc.ToLocalTime().ToString("yyyy/MM/dd HH:mm", CultureInfo.InvariantCulture) & ".")
            Else
                _serverSeeded = Nothing
            End If
        End If

        CheckMemo.Text = report.ToString().TrimEnd()
        ' When the engine answers but something is missing, the summary tells the user they may
        ' continue and complete it later.
        Say(If(online AndAlso Not _report.Ready, _report.Summary & " يمكنك المتابعة ثم إكمال الناقص لاحقًا.", _report.Summary))
        ' ApplyState runs only after _report, _existingRow and _serverSeeded have all been set by
        ' this check.
        ApplyState()
    End Function

    ''' <summary>
    ''' The "Prepare Device" button.
    ''' </summary>
    Private Async Sub BtnPrepare_Click(sender As Object, e As EventArgs) Handles BtnPrepare.Click
        ' No second run while another one is in process.
        If _busy Then Return
        Await PrepareDeviceAsync()
    End Sub

    ''' <summary>
    ''' «Prepare the device»: installs SQL Server from the chosen installer file, or
    ''' completes what the engine already here is missing, asking Windows for
    ''' administrator permission only once, and then checks the device again.
    ''' </summary>
    Friend Async Function PrepareDeviceAsync() As Task

        Dim installerPath As String = InstallerFile.Text.Trim()

        ' A chosen file must exist and be a usable SQL Server installer.
        If installerPath <> String.Empty Then
            Dim badInstaller = VelratoBranchServerMachine.DescribeInstallerFile(installerPath)
            ' DescribeInstallerFile returns an empty string for an acceptable file. Existence is
            ' checked only when it found nothing wrong, so its own message takes priority.
            If badInstaller = String.Empty AndAlso Not File.Exists(installerPath) Then
                badInstaller = "ملف التثبيت غير موجود في المكان المحدد."
            End If
            If badInstaller <> String.Empty Then
                Notice(badInstaller, True)
                Return
            End If
        End If

        Dim facts As VelratoBranchMachineFacts = If(_report Is Nothing, Nothing, _report.Facts)
        Dim connected = facts IsNot Nothing AndAlso facts.Connected
        ' This also guarantees that facts is not Nothing in the no-installer branch below, which
        ' reads it.
        If installerPath = String.Empty AndAlso Not connected Then
            Notice("لم يُعثر على ملف تثبيت SQL Server. ضع الفلاشة التي عليها الملف أو اخترْه بالزر.", True)
            Return
        End If

        Dim plan As New VelratoBranchPreparePlan() With {
            .InstallerFile = installerPath,
            .WindowsAdministrator = WindowsIdentity.GetCurrent().Name
        }
        If installerPath = String.Empty Then
            ' Without an installer the engine already here is completed.
            plan.InstanceName = facts.InstanceName
            plan.EnableSqlSignIn = facts.WindowsSignInOnly
            ' An unknown firewall state (no value) is treated like a missing rule, so a rule is
            ' added.
            plan.AddFirewallRule = If(facts.FirewallRule.HasValue, Not facts.FirewallRule.Value, True)
            Dim port As Integer
            ' NumberStyles.None accepts plain digits only. A TCP port such as 1433 passes and is
            ' kept with EnableTcp set to False. A port below 1024, an unparsable port or disabled
            ' TCP leaves the plan's defaults.
            If facts.TcpEnabled AndAlso Integer.TryParse(facts.TcpPort, NumberStyles.None, CultureInfo.InvariantCulture, port) AndAlso port >= 1024 Then
                plan.EnableTcp = False
                plan.Port = port
            End If
        End If

        If Not VelratoOfflineDialogs.AskOne(Me, Caption,
                                         If(installerPath <> String.Empty,
                                            "سيُثبَّت SQL Server من الملف ويُجهَّز هذا الجهاز ليحمل النسخة المحلية للفرع. قد يستغرق ذلك عدة دقائق، ويطلب ويندوز إذن المسؤول مرة واحدة.",
                                            "سيُفعَّل ما ينقص هذا الجهاز وتُعاد تشغيل خدمة قاعدة البيانات، فأغلق البرنامج على الأجهزة التي تعمل عليه الآن. يطلب ويندوز إذن المسؤول مرة واحدة."),
                                         "متابعة", "رجوع", False, VelratoOfflineDialogs.DialogIcon.Warning) Then
            Say("لم يتغير شيء في هذا الجهاز.")
            Return
        End If

        ' The elevated runner is taken into a local before the background call that uses it.
        Dim asAdministrator = ElevatedRunner
        Dim prepared = Await RunAsync("يُجهَّز هذا الجهاز…",
            Function(reply As Action(Of String)) VelratoBranchServerMachine.Prepare(plan, asAdministrator))

        ' A freshly installed engine becomes the engine of this screen.
        If prepared.Ok AndAlso installerPath <> String.Empty Then
            ' ".\" plus the instance name points the screen at the new named instance on this
            ' machine. Clearing the installer field stops the next check from offering
            ' installation.
            SetEngine(".\" & plan.InstanceName)
            InstallerFile.Text = String.Empty
        End If

        If prepared.Ok Then
            ' Rechecking rebuilds the report from the new machine state. On failure, Prepare's
            ' message is shown instead.
            Await CheckDeviceAsync()
        Else
            Notice(prepared.Message, True)
        End If
    End Function

    ''' <summary>
    ''' The offline button starts PrepareOfflineAsync under the same _busy rule as the prepare
    ''' button.
    ''' </summary>
    Private Async Sub BtnOffline_Click(sender As Object, e As EventArgs) Handles BtnOffline.Click
        ' No second run while another one is in process.
        If _busy Then Return
        Await PrepareOfflineAsync()
    End Sub

#End Region

End Class
