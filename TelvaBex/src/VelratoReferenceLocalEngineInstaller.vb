' Downloads a SQL Server Express LocalDB installer package or takes one supplied by a technician,
' verifies it, runs it elevated through msiexec, and then checks that the engine resolves. A
' descriptor lists packages by architecture and Windows range, and one package is chosen for this
' machine. That descriptor comes from the network, a cache file, embedded text, or a file beside
' the technician's package. InstallCore wraps InstallInner, which moves through Acquire, Verify,
' the elevated msiexec run, MapRun and Finish, and each outcome becomes a result whose message
' comes from TextFor. Machine access goes through the seams object, and the verified package stays
' open read-shared from acquisition until the installer has run.
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

''' <summary>مُثبّت مكوّن قاعدة البيانات المحلية</summary>
Public NotInheritable Class VelratoReferenceLocalEngineInstaller

    ''' <summary>رابط وصف الأحدث المنشور</summary>
    Public Const DescriptorUrlDefault As String = "https://downloads.example/updates/desktop/localdb/VelratoLocalDb-Descriptor.txt"
    ''' <summary>
    ''' Fallback descriptor used when seams.Options supplies none: a header line, a section, then
    ''' key=value lines giving version, architecture, minimum Windows build, expected SHA-256, exact
    ''' size and download location of one x64 package. It is read after the network and the cache
    ''' file, so editing it matters only when those yield no package.
    ''' </summary>
    Friend Const EmbeddedDescriptorDefault As String = "VelratoLocalDbDescriptor=1" & vbLf _
        & "[primary]" & vbLf _
        & "LocalDbVersion=16.0" & vbLf _
        & "Arch=x64" & vbLf _
        & "MinWindows=10.0.14393" & vbLf _
        & "Sha256=224d483992ef60368dac70cea174dcfaf43a3ca06ada331c67dc6119a26490f6" & vbLf _
        & "SizeBytes=63508480" & vbLf _
        & "Url=https://download.microsoft.com/download/3/8/d/38de7036-2433-4207-8eae-06e247e17b25/SqlLocalDB.msi" & vbLf
    ''' <summary>
    ''' 200 MiB, that is 200 × 1024 × 1024 = 209,715,200 bytes; the size checks below read their
    ''' limit from seams.Options.MaxPackageBytes rather than from this constant.
    ''' </summary>
    Friend Const MaxPackageBytes As Long = 200L * 1024 * 1024
    Friend Const MinAcceptedMajorVersion As Integer = 13
    ''' <summary>
    ''' Name the package always gets inside its hash-named folder, whatever the downloaded or
    ''' supplied file was called.
    ''' </summary>
    Friend Const MsiFileName As String = "SqlLocalDB.msi"
    ''' <summary>
    ''' 16 KiB (16,384 bytes) cap passed to the network fetch of the descriptor and applied to the
    ''' cache read and to a descriptor beside a technician file; larger local files are treated as
    ''' absent.
    ''' </summary>
    Private Const MaxDescriptorBytes As Integer = 16 * 1024

    ''' <summary>
    ''' The class has only Shared members and cannot be instantiated from outside.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "واجهة شبكة الأمان (ما يقرؤه المعالج)"

    ''' <summary>الخطة للفني التقني قبل الضغط على الزر: ما سيُنزَّل وبأي إذن ويندوز</summary>
    Public Shared Function GetPlan() As VelratoLocalEnginePlan
        ' Loads the descriptor without network access, so the plan reflects the cache or embedded
        ' text, not what a later install may fetch.
        Dim pkg As VelratoLocalDbPackage = PlannedPackage(VelratoLocalEngineSeams.CreateReal())
        ' Nothing means no descriptor entry matches this machine's architecture and Windows
        ' version, or loading threw inside PlannedPackage.
        If pkg Is Nothing Then
            Return New VelratoLocalEnginePlan() With {
                .Published = False,
                .Message = "مكوّن قاعدة البيانات المحلية غير متوفر لهذا الجهاز في هذه النسخة من سيلا."}
        End If
        Return New VelratoLocalEnginePlan() With {
            .Published = True,
            .Description = "Microsoft SQL Server Express LocalDB " & pkg.LocalDbVersion,
            .SizeBytes = pkg.SizeBytes,
            .LocalDbVersion = pkg.LocalDbVersion,
            .Message = "سيُنزَّل مكوّن قاعدة البيانات المحلية من مايكروسوفت ويُثبَّت مرة واحدة بموافقة واحدة من ويندوز."}
    End Function

    ''' <summary>
    ''' Builds the real seams and delegates to InstallCore; an empty technicianFile means download,
    ''' a path means use that file and never touch the network.
    ''' </summary>
    Public Shared Function Install(progress As Action(Of String), Optional technicianFile As String = "",
                                    Optional token As CancellationToken = Nothing) As VelratoLocalEngineInstallResult
        Return InstallCore(VelratoLocalEngineSeams.CreateReal(), progress, technicianFile, token)
    End Function

#End Region

#Region "الوصف والكاش"

    Private Shared Function Root(seams As VelratoLocalEngineSeams) As String
        ' Cache, installer and log paths all hang off the same data root that the engine resolver
        ' uses.
        Return VelratoReferenceLocalEngine.DataRoot(seams)
    End Function

    Private Shared Function EmbeddedText(seams As VelratoLocalEngineSeams) As String
        ' Only Nothing falls back to the embedded constant; an empty override string is kept as
        ' given.
        Return If(seams.Options.EmbeddedDescriptor, EmbeddedDescriptorDefault)
    End Function

    Private Shared Function CachePath(seams As VelratoLocalEngineSeams) As String
        ' Holds the last network descriptor that yielded packages, read back by ReadCache on later
        ' runs.
        Return Path.Combine(Root(seams), "VelratoLocalDb-Descriptor.txt")
    End Function

    Private Shared Function ReadCache(seams As VelratoLocalEngineSeams) As String
        Try
            ' A missing file, one over 16 KiB, or an IO or access error all read as an empty
            ' string, which LoadDescriptor treats like any other source without packages.
            Return If(File.Exists(CachePath(seams)) AndAlso New FileInfo(CachePath(seams)).Length <= MaxDescriptorBytes,
        File.ReadAllText(CachePath(seams), Encoding.UTF8),
        "")
        Catch ex As IOException
            Return ""
        Catch ex As UnauthorizedAccessException
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the first source that yields at least one package, in the order network (only when
    ''' allowNetwork), cache file, embedded text, beside-file text. If none does, it returns the
    ''' first descriptor that had text but no package, so its RejectCode can explain the failure,
    ''' else an empty descriptor that callers map to NotPublished.
    ''' </summary>
    Friend Shared Function LoadDescriptor(seams As VelratoLocalEngineSeams, allowNetwork As Boolean, offline As Boolean,
                                           besideText As String, token As CancellationToken) As VelratoLocalDbDescriptor
        ' Remembers a descriptor that had text but no packages; the network one, set first, takes
        ' precedence over weak sources found later.
        Dim weakest As VelratoLocalDbDescriptor = Nothing
        If allowNetwork Then
            Dim url As String = If(String.IsNullOrEmpty(seams.Options.DescriptorUrl), DescriptorUrlDefault, seams.Options.DescriptorUrl)
            Dim got = seams.Downloader.GetSmall(url, MaxDescriptorBytes, 20, token)
            If got.Status = LocalEngineDownloadStatus.Saved Then
                Dim text As String = Encoding.UTF8.GetString(got.Bytes)
                Dim parsed = VelratoLocalDbDescriptor.Parse(text)
                If parsed.Packages.Count > 0 Then
                    Try
                        Directory.CreateDirectory(Root(seams))
                        ' Written without a byte-order mark; a cache write failure is ignored
                        ' because the parsed descriptor is returned either way.
                        File.WriteAllText(CachePath(seams), text, New UTF8Encoding(encoderShouldEmitUTF8Identifier:=False))
                    Catch ex As IOException
                    Catch ex2 As UnauthorizedAccessException
                    End Try
                    Return parsed
                End If
                If parsed.HadText Then
                    weakest = parsed
                End If
            ElseIf got.Status = LocalEngineDownloadStatus.Offline OrElse got.Status = LocalEngineDownloadStatus.Interrupted Then
                offline = True
            End If
        End If

        ' A Nothing besideText becomes an empty string so Parse always receives a string.
        For Each source As String In {ReadCache(seams), EmbeddedText(seams), If(besideText, "")}
            Dim parsed = VelratoLocalDbDescriptor.Parse(source)
            ' Example: network off, cache empty, embedded text parsing to one package; the loop
            ' returns at the embedded source and the beside text is never parsed.
            If parsed.Packages.Count > 0 Then
                Return parsed
            End If
            If parsed.HadText AndAlso weakest Is Nothing Then
                weakest = parsed
            End If
        Next
        Return If(weakest, New VelratoLocalDbDescriptor())
    End Function

    ''' <summary>
    ''' First package in descriptor order whose Arch equals the OS architecture and whose inclusive
    ''' Windows range contains the version; MaxWindows Nothing means no upper bound. Example with
    ''' the embedded entry: Windows 10.0.19045 on a 64-bit OS matches because 10.0.19045 ≥
    ''' 10.0.14393, while a 32-bit OS gets Nothing because the only entry is x64.
    ''' </summary>
    Friend Shared Function SelectPackage(descriptor As VelratoLocalDbDescriptor, windows As Version,
                                          is64BitOs As Boolean) As VelratoLocalDbPackage
        Dim arch As String = If(is64BitOs, "x64", "x86")
        Return descriptor.Packages.FirstOrDefault(Function(p)
                                                           Return p.Arch = arch AndAlso windows >= p.MinWindows AndAlso (p.MaxWindows Is Nothing OrElse windows <= p.MaxWindows)
                                                       End Function)
    End Function

    ''' <summary>الحزمة التي سيستعملها هذا الجهاز بعينه، بلا جلب ولا شبكة (لبطاقة التعريف ولزر المرجع)</summary>
    Friend Shared Function PlannedPackage(seams As VelratoLocalEngineSeams) As VelratoLocalDbPackage
        Try
            ' No network and no beside text, so only the cache file and embedded text are
            ' consulted.
            Return SelectPackage(LoadDescriptor(seams, allowNetwork:=False, offline:=True, besideText:="", token:=CancellationToken.None),
                                 seams.Host.WindowsVersion(), seams.Host.Is64BitOs)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException AndAlso Not TypeOf ex Is StackOverflowException
            ' Failures other than out-of-memory and stack overflow yield Nothing, which GetPlan
            ' reports as not published.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Maps a result code to the user-facing message; exitCode appears only in the InstallFailed
    ''' text, and codes without a case, such as Failed from InstallCore, get the generic
    ''' unexpected-error text.
    ''' </summary>
    Friend Shared Function TextFor(code As SilaLocalEngineInstallCode, Optional exitCode As Integer = 0) As String
        Select Case code
            Case SilaLocalEngineInstallCode.Installed
                Return "ثُبّت مكوّن قاعدة البيانات المحلية بنجاح."
            Case SilaLocalEngineInstallCode.InstalledRebootRequired
                Return "ثُبّت مكوّن قاعدة البيانات المحلية. أعد تشغيل الجهاز عند أول فرصة؛ لم يُعَد تشغيله تلقائيًا."
            Case SilaLocalEngineInstallCode.AlreadyInstalled
                Return "مكوّن قاعدة البيانات المحلية مثبت على هذا الجهاز من قبل."
            Case SilaLocalEngineInstallCode.NotPublished
                Return "مكوّن قاعدة البيانات المحلية غير متوفر لهذا الجهاز في هذه النسخة من سيلا. تواصل مع دعم سيلا."
            Case SilaLocalEngineInstallCode.DescriptorInvalid
                Return "معلومات تنزيل مكوّن قاعدة البيانات المحلية غير صالحة، فلم يُنزَّل شيء. تواصل مع دعم سيلا."
            Case SilaLocalEngineInstallCode.InsecureUrl
                Return "رابط تنزيل مكوّن قاعدة البيانات المحلية غير آمن، فلم يُنزَّل شيء. تواصل مع دعم سيلا."
            Case SilaLocalEngineInstallCode.HostNotTrusted
                Return "رابط تنزيل مكوّن قاعدة البيانات المحلية ليس من موقع موثوق، فلم يُنزَّل شيء. تواصل مع دعم سيلا."
            Case SilaLocalEngineInstallCode.OsNotSupported
                Return "نسخة ويندوز على هذا الجهاز لا تدعم مكوّن قاعدة البيانات المحلية. استعمل قاعدة بيانات مثبتة على الجهاز أو جهازًا أحدث."
            Case SilaLocalEngineInstallCode.Offline
                Return "لا يوجد إنترنت. ليضع الفني ملف SqlLocalDB.msi بجانب البرنامج، ثم أعد المحاولة."
            Case SilaLocalEngineInstallCode.DownloadFailed
                Return "تعذر تنزيل مكوّن قاعدة البيانات المحلية الآن. أعد المحاولة عند استقرار الإنترنت؛ يكمل التنزيل من حيث توقف."
            Case SilaLocalEngineInstallCode.TooLarge
                Return "ملف مكوّن قاعدة البيانات المحلية أكبر من المسموح، فلم يُستعمل."
            Case SilaLocalEngineInstallCode.SizeMismatch
                Return "حجم ملف مكوّن قاعدة البيانات المحلية غير المعلن، فحُذف ولم يُشغَّل."
            Case SilaLocalEngineInstallCode.HashMismatch
                Return "ملف مكوّن قاعدة البيانات المحلية لا يطابق المعلن، فحُذف ولم يُشغَّل."
            Case SilaLocalEngineInstallCode.SignatureInvalid
                Return "توقيع ملف مكوّن قاعدة البيانات المحلية غير صالح، فحُذف ولم يُشغَّل."
            Case SilaLocalEngineInstallCode.SignerNotMicrosoft
                Return "ملف مكوّن قاعدة البيانات المحلية غير موقّع من مايكروسوفت، فحُذف ولم يُشغَّل."
            Case SilaLocalEngineInstallCode.NotLocalDbPackage
                Return "الملف ليس مكوّن قاعدة البيانات المحلية المطلوب، فحُذف ولم يُشغَّل."
            Case SilaLocalEngineInstallCode.ConsentDeclined
                Return "لم تُمنح موافقة ويندوز الآن، فلم يُثبَّت شيء. اضغط الزر مرة أخرى حين تكون جاهزًا."
            Case SilaLocalEngineInstallCode.InstallBusy
                Return "هناك تثبيت آخر قيد العمل على الجهاز. انتظر انتهاءه ثم أعد المحاولة."
            Case SilaLocalEngineInstallCode.InstallFailed
                ' Invariant culture keeps the code as plain digits, including -1 for an msiexec
                ' that did not start.
                Return "لم يكتمل تثبيت مكوّن قاعدة البيانات المحلية (الرمز " & exitCode.ToString(CultureInfo.InvariantCulture) & "). أعد المحاولة، وإن تكرر ذلك تواصل مع دعم سيلا."
            Case SilaLocalEngineInstallCode.InstallTimeout
                Return "استغرق تثبيت مكوّن قاعدة البيانات المحلية وقتًا طويلًا. انتظر قليلًا ثم اضغط الزر مرة أخرى."
            Case SilaLocalEngineInstallCode.Cancelled
                Return "أُلغيت العملية؛ لم يتغير شيء."
            Case SilaLocalEngineInstallCode.InstalledNotReady
                Return "اكتمل التثبيت لكن مكوّن قاعدة البيانات المحلية لم يصبح جاهزًا بعد. أعد تشغيل الجهاز ثم اضغط الزر."
            Case Else
                Return "حدث خطأ غير متوقع أثناء تجهيز مكوّن قاعدة البيانات المحلية؛ لم يُشغَّل شيء."
        End Select
    End Function

    ''' <summary>
    ''' Single place results are built: Ok is true only for Installed, InstalledRebootRequired and
    ''' AlreadyInstalled, RebootRequired only for InstalledRebootRequired, and Calm only for
    ''' ConsentDeclined and Cancelled.
    ''' </summary>
    Private Shared Function Result(code As SilaLocalEngineInstallCode, Optional detail As String = "", Optional exitCode As Integer = 0) As VelratoLocalEngineInstallResult
        Dim succeeded As Boolean = code = SilaLocalEngineInstallCode.Installed OrElse code = SilaLocalEngineInstallCode.InstalledRebootRequired OrElse code = SilaLocalEngineInstallCode.AlreadyInstalled
        Return New VelratoLocalEngineInstallResult() With {
            .Ok = succeeded, .Code = code, .Message = TextFor(code, exitCode), .Detail = detail, .ExitCode = exitCode,
            .RebootRequired = code = SilaLocalEngineInstallCode.InstalledRebootRequired,
            .Calm = code = SilaLocalEngineInstallCode.ConsentDeclined OrElse code = SilaLocalEngineInstallCode.Cancelled}
    End Function

#End Region

#Region "مخطط التثبيت"

    ''' <summary>
    ''' Makes progress callable even when Nothing, trims the technician path (Nothing becomes ""),
    ''' and converts exceptions into results. OperationCanceledException becomes Cancelled; any
    ''' other exception except out-of-memory and stack overflow becomes Failed with the exception
    ''' type name as detail.
    ''' </summary>
    Friend Shared Function InstallCore(seams As VelratoLocalEngineSeams, progress As Action(Of String),
                                       technicianFile As String, token As CancellationToken) As VelratoLocalEngineInstallResult
        Try
            Return InstallInner(seams, Sub(line As String)
                                            If progress IsNot Nothing Then progress(line)
                                        End Sub, If(technicianFile, "").Trim(), token)
        Catch cancel As OperationCanceledException
            Return Result(SilaLocalEngineInstallCode.Cancelled, "", 0)
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException AndAlso Not TypeOf ex Is StackOverflowException
            Return Result(SilaLocalEngineInstallCode.Failed, ex.GetType().Name, 0)
        End Try
    End Function

    ''' <summary>
    ''' Re-resolves the engine and, only when it resolves as LocalDb, asks EnsureCore to prepare the
    ''' instance. Otherwise Installed and InstalledRebootRequired are downgraded to
    ''' InstalledNotReady with Ok false, while other codes pass through unchanged and no Instance is
    ''' set.
    ''' </summary>
    Private Shared Function Finish(seams As VelratoLocalEngineSeams, report As Action(Of String),
                                   outcome As VelratoLocalEngineInstallResult, token As CancellationToken) As VelratoLocalEngineInstallResult
        report("يتحقق من مكوّن قاعدة البيانات المحلية ويجهّزه للمرجع…")
        outcome.Resolution = VelratoReferenceLocalEngine.ResolveCore(seams, "", token)
        If outcome.Resolution.Kind <> SilaLocalEngineKind.LocalDb Then
            If outcome.Code = SilaLocalEngineInstallCode.Installed OrElse outcome.Code = SilaLocalEngineInstallCode.InstalledRebootRequired Then
                outcome.Ok = False
                outcome.Code = SilaLocalEngineInstallCode.InstalledNotReady
                outcome.Message = TextFor(SilaLocalEngineInstallCode.InstalledNotReady)
            End If
            Return outcome
        End If
        outcome.Instance = VelratoReferenceLocalEngine.EnsureCore(seams, token)
        Return outcome
    End Function

    ''' <summary>
    ''' The order of steps matters: an engine that already resolves short-circuits before any
    ''' download, the package is fixed from the descriptor before anything is fetched, and the file
    ''' is verified while held open before msiexec sees it.
    ''' </summary>
    Private Shared Function InstallInner(seams As VelratoLocalEngineSeams, report As Action(Of String),
                                         technicianFile As String, token As CancellationToken) As VelratoLocalEngineInstallResult
        If token.IsCancellationRequested Then
            Return Result(SilaLocalEngineInstallCode.Cancelled, "", 0)
        End If
        ' If LocalDb already resolves, nothing is downloaded or run, but Finish still prepares the
        ' instance.
        If VelratoReferenceLocalEngine.ResolveCore(seams, "", token).Kind = SilaLocalEngineKind.LocalDb Then
            Return Finish(seams, report, Result(SilaLocalEngineInstallCode.AlreadyInstalled, "", 0), token)
        End If

        report("يقرأ معلومات تنزيل مكوّن قاعدة البيانات المحلية…")
        Dim beside As String = ""
        ' A technician file can carry its own descriptor in the same folder under the cache file's
        ' name; path or read errors, or a file over 16 KiB, leave beside empty.
        If technicianFile <> "" Then
            Try
                Dim sideFile As String = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(technicianFile)), "VelratoLocalDb-Descriptor.txt")
                If File.Exists(sideFile) AndAlso New FileInfo(sideFile).Length <= MaxDescriptorBytes Then
                    beside = File.ReadAllText(sideFile, Encoding.UTF8)
                End If
            Catch ex As IOException
            Catch ex2 As UnauthorizedAccessException
            Catch ex3 As ArgumentException
            Catch ex4 As NotSupportedException
            End Try
        End If
        ' Network is used only when no technician file was given; the beside descriptor is
        ' consulted last, after the cache and embedded text.
        Dim descriptor = LoadDescriptor(seams, allowNetwork:=(technicianFile = ""), offline:=False, besideText:=beside, token:=token)
        If token.IsCancellationRequested Then
            Return Result(SilaLocalEngineInstallCode.Cancelled, "", 0)
        End If
        If descriptor.Packages.Count = 0 Then
            ' A descriptor that had text but no package reports its own RejectCode; no text at all
            ' means NotPublished.
            Return Result(If(descriptor.HadText, descriptor.RejectCode, SilaLocalEngineInstallCode.NotPublished), "no usable package", 0)
        End If
        Dim package As VelratoLocalDbPackage = SelectPackage(descriptor, seams.Host.WindowsVersion(), seams.Host.Is64BitOs)
        If package Is Nothing Then
            Return Result(SilaLocalEngineInstallCode.OsNotSupported, "windows " & seams.Host.WindowsVersion().ToString(), 0)
        End If

        ' The folder is named by the expected hash, so packages from different descriptors never
        ' share a folder, and a file left by an earlier attempt with the same hash can be reused
        ' by Acquire.
        Dim folder As String = Path.Combine(Root(seams), "Installer", package.Sha256)
        Dim finalPath As String = Path.Combine(folder, MsiFileName)
        Dim locked As FileStream = Nothing
        Try
            Dim fail As VelratoLocalEngineInstallResult = Nothing
            ' Returns an open read-shared stream on finalPath, or Nothing with fail set through
            ' ByRef.
            locked = Acquire(seams, package, technicianFile, folder, finalPath, report, token, fail)
            If locked Is Nothing Then
                Return fail
            End If

            report("يتحقق من الملف: الحجم والبصمة والتوقيع…")
            ' Verification uses the same handle that stays open through the msiexec run, so other
            ' openers can read but not write or delete the file between the hash check and
            ' installation.
            Dim mismatch = Verify(seams, package, locked, finalPath)
            If mismatch IsNot Nothing Then
                ' The handle must close first because it was opened without FileShare.Delete, so
                ' the delete would fail while it is open; the folder goes only if now empty.
                locked.Dispose()
                locked = Nothing
                DeleteQuietly(finalPath)
                DeleteFolderQuietly(folder)
                Return mismatch
            End If
            ' Cancelling here leaves the verified package in place, where a later Acquire can
            ' reuse it after matching size and hash.
            If token.IsCancellationRequested Then
                Return Result(SilaLocalEngineInstallCode.Cancelled, "", 0)
            End If

            report("يثبّت مكوّن قاعدة البيانات المحلية (يطلب ويندوز موافقتك مرة واحدة)…")
            Dim logDir As String = Path.Combine(Root(seams), "Logs")
            Directory.CreateDirectory(logDir)
            ' The local timestamp to the second gives each run its own log file.
            Dim logPath As String = Path.Combine(logDir, "localdb-install-" & DateTime.Now.ToString("yyyyMMdd-HHmmss", CultureInfo.InvariantCulture) & ".log")
            Dim msiArgs As String = InstallArguments(finalPath, logPath)
            ' The elevated run is where Windows asks for consent; the timeout comes from
            ' seams.Options.
            Dim run As LocalEngineRunResult = seams.Runner.RunElevated(MsiexecPath(seams, preferNative:=True), msiArgs, seams.Options.InstallTimeoutMilliseconds, token)
            ' Retries with the System32 msiexec only when the first one failed to start and the
            ' two paths differ, so a 64-bit process never starts the same executable twice.
            If run.StartFailed AndAlso MsiexecPath(seams, preferNative:=True) <> MsiexecPath(seams, preferNative:=False) Then
                run = seams.Runner.RunElevated(MsiexecPath(seams, preferNative:=False), msiArgs, seams.Options.InstallTimeoutMilliseconds, token)
            End If
            Dim installResult As VelratoLocalEngineInstallResult = MapRun(run, logPath)
            ' After a real install the package is no longer needed, so it is closed, deleted, and
            ' its folder removed if empty before Finish.
            If installResult.Code = SilaLocalEngineInstallCode.Installed OrElse installResult.Code = SilaLocalEngineInstallCode.InstalledRebootRequired Then
                locked.Dispose()
                locked = Nothing
                DeleteQuietly(finalPath)
                DeleteFolderQuietly(folder)
                Return Finish(seams, report, installResult, token)
            End If
            ' Exit 1638 keeps the cached package; the Finally block releases the handle.
            If installResult.Code = SilaLocalEngineInstallCode.AlreadyInstalled Then
                Return Finish(seams, report, installResult, token)
            End If
            ' Declined, busy, timed-out and failed runs keep the verified package for a retry.
            Return installResult
        Finally
            ' Covers every early return above and any exception, so the handle is released on all
            ' paths.
            If locked IsNot Nothing Then
                locked.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' /i installs the quoted package, /qn shows no installer UI, /norestart forbids an automatic
    ''' reboot, /l*v writes a verbose log, and the public property accepts the LocalDB license so
    ''' the silent install can proceed. Both paths are wrapped in double quotes so spaces in the
    ''' data root survive.
    ''' </summary>
    Friend Shared Function InstallArguments(msiPath As String, logPath As String) As String
        Return "/i """ & msiPath & """ /qn /norestart /l*v """ & logPath & """ IACCEPTSQLLOCALDBLICENSETERMS=YES"
    End Function

    ''' <summary>
    ''' Sysnative is chosen only for a 32-bit process on a 64-bit OS, where Windows file-system
    ''' redirection would map System32 to the 32-bit copy; the FileExists check falls back to
    ''' System32 where Sysnative is not visible.
    ''' </summary>
    Friend Shared Function MsiexecPath(seams As VelratoLocalEngineSeams, preferNative As Boolean) As String
        Dim windowsDir As String = seams.Host.WindowsDirectory
        If preferNative AndAlso seams.Host.Is64BitOs AndAlso Not seams.Host.Is64BitProcess Then
            Dim native As String = Path.Combine(windowsDir, "Sysnative", "msiexec.exe")
            If seams.Host.FileExists(native) Then
                Return native
            End If
        End If
        Return Path.Combine(windowsDir, "System32", "msiexec.exe")
    End Function

    ''' <summary>
    ''' Flags are checked before the exit code in a fixed order: consent declined, cancelled, timed
    ''' out, start failed. Exit codes follow Windows Installer conventions: 0 success, 1641 and 3010
    ''' success needing a restart, 1223 and 1602 declined or cancelled by the user, 1638 another
    ''' version present, 1618 another install running; anything else is InstallFailed carrying the
    ''' code.
    ''' </summary>
    Friend Shared Function MapRun(run As LocalEngineRunResult, logPath As String) As VelratoLocalEngineInstallResult
        Dim outcome As VelratoLocalEngineInstallResult
        If run.ConsentDeclined Then
            outcome = Result(SilaLocalEngineInstallCode.ConsentDeclined, "consent declined", 0)
        ElseIf run.Cancelled Then
            outcome = Result(SilaLocalEngineInstallCode.Cancelled, "", 0)
        ElseIf run.TimedOut Then
            outcome = Result(SilaLocalEngineInstallCode.InstallTimeout, "", 0)
        ElseIf run.StartFailed Then
            outcome = Result(SilaLocalEngineInstallCode.InstallFailed, "msiexec did not start: " & run.Message, -1)
        Else
            Select Case run.ExitCode
                Case 0
                    outcome = Result(SilaLocalEngineInstallCode.Installed, "", 0)
                Case 1641, 3010
                    outcome = Result(SilaLocalEngineInstallCode.InstalledRebootRequired, "", run.ExitCode)
                Case 1223, 1602
                    outcome = Result(SilaLocalEngineInstallCode.ConsentDeclined, "exit " & run.ExitCode.ToString(CultureInfo.InvariantCulture), run.ExitCode)
                Case 1638
                    outcome = Result(SilaLocalEngineInstallCode.AlreadyInstalled, "exit 1638", run.ExitCode)
                Case 1618
                    outcome = Result(SilaLocalEngineInstallCode.InstallBusy, "exit 1618", run.ExitCode)
                Case Else
                    outcome = Result(SilaLocalEngineInstallCode.InstallFailed, "exit " & run.ExitCode.ToString(CultureInfo.InvariantCulture), run.ExitCode)
            End Select
        End If
        outcome.LogPath = logPath
        ' Every outcome carries LogPath, but only failed installs append it to the user message.
        If outcome.Code = SilaLocalEngineInstallCode.InstallFailed Then
            outcome.Message &= " سجل التثبيت: " & logPath
        End If
        Return outcome
    End Function

#End Region

#Region "جلب الحزمة والتحقق منها"

    ''' <summary>
    ''' FileShare.Read lets others read but blocks writers and deleters while this stream is open,
    ''' which keeps the verified bytes fixed until msiexec runs.
    ''' </summary>
    Private Shared Function OpenLocked(path As String) As FileStream
        Return New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read)
    End Function

    ''' <summary>
    ''' Returns the package open at finalPath, or Nothing with failure set. Without a technician
    ''' file it reuses a matching cached copy or downloads to a .partial file and renames it. A
    ''' technician file, or a SqlLocalDB*.msi found beside the program when offline, is size-checked
    ''' and copied to finalPath instead.
    ''' </summary>
    Private Shared Function Acquire(seams As VelratoLocalEngineSeams, package As VelratoLocalDbPackage, technicianFile As String,
                                    folder As String, finalPath As String, report As Action(Of String),
                                    token As CancellationToken, ByRef failure As VelratoLocalEngineInstallResult) As FileStream
        Directory.CreateDirectory(folder)

        Dim msiPath As String = technicianFile
        If technicianFile = "" Then
            ' A leftover file is reused only if both size and hash match; otherwise it is closed
            ' and deleted before downloading again.
            If File.Exists(finalPath) Then
                Dim held As FileStream = OpenLocked(finalPath)
                If held.Length = package.SizeBytes AndAlso ShaMatches(held, package.Sha256) Then
                    report("وُجد ملف مكوّن قاعدة البيانات المحلية محفوظًا على هذا الجهاز وسليمًا؛ لا حاجة لتنزيله.")
                    Return held
                End If
                held.Dispose()
                DeleteQuietly(finalPath)
            End If

            ' Downloads go to a side file so a half-written download never sits at finalPath; the
            ' same side path is passed on every attempt.
            Dim partPath As String = finalPath & ".partial"
            Dim lastReported As Integer = -1
            Dim done As Boolean = False
            Dim lastStatus As LocalEngineDownloadStatus = LocalEngineDownloadStatus.Offline
            ' At least one attempt even if the option is zero or negative; only Interrupted leads
            ' to another try, and any other status ends the loop.
            For attempt As Integer = 1 To Math.Max(1, seams.Options.DownloadAttempts)
                If token.IsCancellationRequested Then
                    failure = Result(SilaLocalEngineInstallCode.Cancelled, "", 0)
                    Return Nothing
                End If
                report("ينزّل مكوّن قاعدة البيانات المحلية من مايكروسوفت…")
                Dim got = seams.Downloader.GetFile(package.Url, partPath, seams.Options.MaxPackageBytes,
                                                   Sub(percent As Integer)
                                                       ' Reports only when the tens digit changes.
                                                       ' lastReported starts at -1, and -1 \ 10 is 0, so
                                                       ' 0–9% stay silent, 10% reports, 15% does not, and
                                                       ' 20% does; the value persists across attempts.
                                                       If percent \ 10 <> lastReported \ 10 Then
                                                           lastReported = percent
                                                           report("ينزّل مكوّن قاعدة البيانات المحلية… " & percent.ToString(CultureInfo.InvariantCulture) & "%")
                                                       End If
                                                   End Sub, token)
                lastStatus = got.Status
                If got.Status = LocalEngineDownloadStatus.Saved Then
                    done = True
                    Exit For
                End If
                If got.Status <> LocalEngineDownloadStatus.Interrupted Then
                    Exit For
                End If
            Next
            If Not done Then
                Select Case lastStatus
                    Case LocalEngineDownloadStatus.Cancelled
                        failure = Result(SilaLocalEngineInstallCode.Cancelled, "", 0)
                    ' Untrusted-host and oversize downloads discard the partial file; Interrupted
                    ' after the last attempt and other statuses fall to DownloadFailed and keep
                    ' it.
                    Case LocalEngineDownloadStatus.HostNotTrusted
                        DeleteQuietly(partPath)
                        failure = Result(SilaLocalEngineInstallCode.HostNotTrusted, "", 0)
                    Case LocalEngineDownloadStatus.TooLarge
                        DeleteQuietly(partPath)
                        failure = Result(SilaLocalEngineInstallCode.TooLarge, "", 0)
                    Case LocalEngineDownloadStatus.Offline
                        ' A matching MSI in the program directory switches an offline run to the
                        ' technician-file path below, so that file gets the same size cap, copy
                        ' and later verification.
                        Dim preserved As String = seams.Host.ListFiles(seams.Host.ProgramBaseDirectory, "SqlLocalDB*.msi").FirstOrDefault()
                        If preserved Is Nothing Then
                            failure = Result(SilaLocalEngineInstallCode.Offline, "", 0)
                        Else
                            msiPath = preserved
                        End If
                    Case Else
                        failure = Result(SilaLocalEngineInstallCode.DownloadFailed, "download status " & lastStatus.ToString(), 0)
                End Select
                ' msiPath is still "" here unless the offline branch found a preserved file.
                If msiPath = "" Then
                    Return Nothing
                End If
            Else
                ' Any stale finalPath is removed first because File.Move fails when the
                ' destination exists.
                DeleteQuietly(finalPath)
                File.Move(partPath, finalPath)
                Return OpenLocked(finalPath)
            End If
        End If

        Dim size As Long
        Try
            ' Each listed error reports DownloadFailed, including for a preserved file found
            ' offline.
            size = New FileInfo(msiPath).Length
        Catch ex As IOException
            failure = Result(SilaLocalEngineInstallCode.DownloadFailed, "technician file unreadable", 0)
            Return Nothing
        Catch ex2 As UnauthorizedAccessException
            failure = Result(SilaLocalEngineInstallCode.DownloadFailed, "technician file unreadable", 0)
            Return Nothing
        Catch ex3 As ArgumentException
            failure = Result(SilaLocalEngineInstallCode.DownloadFailed, "technician file unreadable", 0)
            Return Nothing
        Catch ex4 As NotSupportedException
            failure = Result(SilaLocalEngineInstallCode.DownloadFailed, "technician file unreadable", 0)
            Return Nothing
        End Try
        If size > seams.Options.MaxPackageBytes Then
            failure = Result(SilaLocalEngineInstallCode.TooLarge, "", 0)
            Return Nothing
        End If
        report("يستعمل الملف الذي وضعه الفني (يخضع للفحص نفسه)…")
        ' The copy in the hash folder is what gets locked, verified and installed, not the source
        ' file.
        DeleteQuietly(finalPath)
        File.Copy(msiPath, finalPath, True)
        Return OpenLocked(finalPath)
    End Function

    ''' <summary>
    ''' Rewinds first so a stream already read can be checked again. The digest becomes uppercase
    ''' hex without dashes and is compared case-insensitively: bytes AB 01 give "AB-01", then
    ''' "AB01", which equals "ab01". The stream is left at its end.
    ''' </summary>
    Friend Shared Function ShaMatches(stream As Stream, expected As String) As Boolean
        stream.Position = 0
        Using sha As SHA256 = SHA256.Create()
            Dim digest As Byte() = sha.ComputeHash(stream)
            Return String.Equals(BitConverter.ToString(digest).Replace("-", ""), expected, StringComparison.OrdinalIgnoreCase)
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing when the package passes, otherwise the first failing check in this order:
    ''' size cap, exact declared size, SHA-256, signature trust, Microsoft signer and root, then MSI
    ''' properties. Cheap byte checks run before the signature and MSI reads.
    ''' </summary>
    Private Shared Function Verify(seams As VelratoLocalEngineSeams, package As VelratoLocalDbPackage, locked As FileStream,
                                   path As String) As VelratoLocalEngineInstallResult
        If locked.Length > seams.Options.MaxPackageBytes Then
            Return Result(SilaLocalEngineInstallCode.TooLarge, "", 0)
        End If
        If locked.Length <> package.SizeBytes Then
            Return Result(SilaLocalEngineInstallCode.SizeMismatch, "size " & locked.Length.ToString(CultureInfo.InvariantCulture), 0)
        End If
        If Not ShaMatches(locked, package.Sha256) Then
            Return Result(SilaLocalEngineInstallCode.HashMismatch, "", 0)
        End If

        Dim sig As LocalEngineSignatureResult = seams.Signature.Verify(path)
        If Not sig.TrustValid Then
            Return Result(SilaLocalEngineInstallCode.SignatureInvalid, sig.Reason, 0)
        End If
        If Not sig.SignerIsMicrosoft OrElse Not sig.RootIsMicrosoft Then
            Return Result(SilaLocalEngineInstallCode.SignerNotMicrosoft, "signer " & sig.SignerSubject & If(sig.Reason <> "", " " & sig.Reason, ""), 0)
        End If

        Dim info As LocalEngineMsiInfo = seams.MsiInspector.Read(path)
        ' The major version comes from the descriptor, e.g. LocalDbVersion "16.0" gives 16; a
        ' non-numeric major throws, which InstallCore turns into Failed.
        Dim firstMajor As Integer = Integer.Parse(package.LocalDbVersion.Split("."c)(0), CultureInfo.InvariantCulture)
        ' The product name must contain LocalDB as a whole word in any case, and the manufacturer
        ' must mention Microsoft. The version must start with the major plus a dot: "16.0.1000"
        ' passes, while "160.1" and "15.0" do not.
        If Not info.Readable _
           OrElse Not Regex.IsMatch(info.ProductName, "(?i)\bLocalDB\b") _
           OrElse Not info.ProductVersion.StartsWith(firstMajor.ToString(CultureInfo.InvariantCulture) & ".", StringComparison.Ordinal) _
           OrElse info.Manufacturer.IndexOf("Microsoft", StringComparison.OrdinalIgnoreCase) < 0 Then
            Return Result(SilaLocalEngineInstallCode.NotLocalDbPackage, "product " & info.ProductName & " " & info.ProductVersion, 0)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Missing files are skipped and IO or access errors are swallowed, so cleanup never replaces
    ''' the result being returned; a file still held open simply remains.
    ''' </summary>
    Private Shared Sub DeleteQuietly(path As String)
        Try
            If File.Exists(path) Then
                File.Delete(path)
            End If
        Catch ex As IOException
        Catch ex2 As UnauthorizedAccessException
        End Try
    End Sub

    ''' <summary>
    ''' Removes the folder only when it has no entries left, so a folder still holding a .partial or
    ''' other file is kept.
    ''' </summary>
    Private Shared Sub DeleteFolderQuietly(folder As String)
        Try
            If Directory.Exists(folder) AndAlso Not Directory.EnumerateFileSystemEntries(folder).Any() Then
                Directory.Delete(folder)
            End If
        Catch ex As IOException
        Catch ex2 As UnauthorizedAccessException
        End Try
    End Sub

#End Region

End Class
