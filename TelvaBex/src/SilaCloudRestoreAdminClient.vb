' Drives a remote database restore by running ssh.exe with a local key file and exchanging JSON
' with scripts on the server. PrepareAsync hashes a local .bak file and saves a draft for the
' company, StartAsync checks that the server supports the import and registers the request, and
' UploadAsync resumes the transfer from the offset the server reports. Status, confirm and retry
' calls follow. Every remote call goes through RunSshAsync, which calls RequireAdministration
' first, and RequestAsync rejects any reply whose CompanyId differs from the constructor's
' company.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Public Class SilaCloudRestoreAdminClient
    ''' <summary>
    ''' Fixed at construction; it names the draft file, fills TargetCompanyId in request bodies and
    ''' is checked against every reply.
    ''' </summary>
    Private ReadOnly company As Guid
    ''' <summary>
    ''' Private key file in the user profile. RequireAdministration treats its existence as proof of
    ''' an administration device, and RunSshAsync passes it to ssh with -i.
    ''' </summary>
    Private ReadOnly key As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".ssh", "sila-online-admin")

    Public Sub New(companyId As Guid)
        company = companyId
    End Sub

    ''' <summary>
    ''' Throws unless the runtime is online with this same company selected and the key file exists.
    ''' PrepareAsync calls it before any work, and RunSshAsync calls it before every ssh run.
    ''' </summary>
    Public Overridable Sub RequireAdministration()
        If Not SilaCloudRuntime.IsOnline OrElse SilaCloudRuntime.SelectedCloudCompany Is Nothing OrElse SilaCloudRuntime.SelectedCloudCompany.CompanyId <> company Then Throw New InvalidOperationException("افتح الشركة الأونلاين المطلوبة أولًا.")
        If Not File.Exists(key) Then Throw New InvalidOperationException("الاستعادة تحتاج جهاز مهندس سيلا المجهز باتصال الإدارة. تواصل مع الدعم لإتمام نقل النسخة.")
    End Sub

    ''' <summary>
    ''' Keeps one draft per company: the "N" format gives 32 hex digits with no dashes, so a new
    ''' draft for the same company overwrites the old one. Creating the folder on every call lets
    ''' callers write to the path straight away.
    ''' </summary>
    Protected Overridable Function DraftPath() As String
        Dim folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "TelvaBex", "Cloud", "Restores")
        Directory.CreateDirectory(folder)
        Return Path.Combine(folder, company.ToString("N") & ".json")
    End Function

    ''' <summary>
    ''' Returns Nothing when no draft is saved. It throws rather than return a draft that parses to
    ''' null, belongs to another company or has an empty RequestId.
    ''' </summary>
    Public Function LoadDraft() As SilaCloudRestoreDraft
        Dim path = DraftPath()
        If Not File.Exists(path) Then Return Nothing
        Dim result = JsonConvert.DeserializeObject(Of SilaCloudRestoreDraft)(File.ReadAllText(path))
        If result Is Nothing OrElse result.CompanyId <> company OrElse result.RequestId = Guid.Empty Then Throw New InvalidDataException("تعذر قراءة طلب الاستعادة المحفوظ. راجع دعم سيلا.")
        Return result
    End Function

    Public Function StatusAsync(request As Guid, cancellation As CancellationToken) As Task(Of SilaCloudRestoreInfo)
        ' Sends null data, so the server receives only the route.
        Return RequestAsync("/admin/restores/" & request.ToString(), Nothing, cancellation)
    End Function

    Public Function ConfirmAsync(info As SilaCloudRestoreInfo, cancellation As CancellationToken) As Task(Of SilaCloudRestoreInfo)
        ' Echoes the hash from the server's own info and sets ReplaceConfirmed, so confirming
        ' always means replacing the target company's data.
        Return RequestAsync("/admin/restores/" & info.RequestId.ToString() & "/confirm", New With {.TargetCompanyId = company, .Sha256 = info.Sha256, .ReplaceConfirmed = True}, cancellation)
    End Function

    Public Function RetryAsync(request As Guid, cancellation As CancellationToken) As Task(Of SilaCloudRestoreInfo)
        ' An empty dictionary serializes as {} rather than null.
        Return RequestAsync("/admin/restores/" & request.ToString() & "/retry", New Dictionary(Of String, Object)(), cancellation)
    End Function

    ''' <summary>
    ''' Matches substrings, and the first match wins, so text containing both CAPACITY and CHECKSUM
    ''' gets the capacity message. A null code makes every ?. test yield Nothing, which is not True,
    ''' so it reaches the final generic message.
    ''' </summary>
    Public Shared Function FriendlyError(code As String) As String
        For Each item In {"RESTORE_COMPANY_MISMATCH", "RESTORE_COMPANY_PROOF_INVALID"}
            If (code)?.Contains(item) = True Then Return "هذه نسخة سحابية تخص شركة أخرى أو تعذر التحقق من هويتها. اختر نسخة العميل الصحيحة."
        Next
        If (code)?.Contains("RESTORE_NEWER_ENGINE") = True Then Return "النسخة صادرة من إصدار SQL Server أحدث من السيرفر. تحتاج مراجعة الدعم."
        If (code)?.Contains("RESTORE_NOT_SILA_DATABASE") = True Then Return "الملف لا يحتوي قاعدة بيانات سيلا متوافقة."
        If (code)?.Contains("RESTORE_FULL_BACKUP_REQUIRED") = True Then Return "اختر نسخة كاملة واحدة من قاعدة الشركة."
        If (code)?.Contains("RESTORE_TARGET_UNAVAILABLE") = True Then Return "الشركة غير متاحة للاستعادة حاليًا. راجع حالتها ثم أعد المحاولة."
        If (code)?.Contains("CAPACITY") = True Then Return "مساحة السيرفر لا تكفي للاستعادة مع نسخة الأمان."
        If (code)?.Contains("CHECKSUM") = True Then Return "النسخة غير مكتملة أو تغير محتواها. اختر نسخة سليمة."
        If (code)?.Contains("BUSY") = True OrElse (code)?.Contains("ALREADY_RUNNING") = True Then Return "توجد عملية أخرى للشركة. انتظر اكتمالها ثم تابع."
        Return "تعذر إكمال الاستعادة. الطلب محفوظ؛ تحقق من اتصال إدارة سيلا ثم أعد المحاولة."
    End Function

    Public Async Function StartAsync(draft As SilaCloudRestoreDraft, cancellation As CancellationToken) As Task(Of SilaCloudRestoreInfo)
        Try
            ' Asks the same admin script for /admin/restores/support before anything is
            ' registered.
            Dim capabilities = JObject.Parse(Await RunSshAsync("python3 /root/sila-admin.py", cancellation, JsonConvert.SerializeObject(New With {.path = "/admin/restores/support", .data = Nothing})))
            ' Accepts the flag in either camelCase or PascalCase.
            Dim offlineImport = If(capabilities("offlineImport"), capabilities("OfflineImport"))
            ' A missing or false flag gets the same message as a 404 from the server.
            If offlineImport Is Nothing OrElse Not CBool(offlineImport) Then
                Throw New InvalidOperationException("خدمة السيرفر تحتاج تحديث الاستعادة قبل نقل النسخة. راجع إدارة سيلا.")
            End If
        Catch ex As SilaCloudRequestException When ex.StatusCode = 404
            Throw New InvalidOperationException("خدمة السيرفر تحتاج تحديث الاستعادة قبل نقل النسخة. راجع إدارة سيلا.")
        End Try
        ' The source company is left empty and the identity fields null, with OfflineImport set,
        ' so the request rests only on the draft's size and hash.
        Return Await RequestAsync("/admin/restores", New With {.RequestId = draft.RequestId, .TargetCompanyId = company, .SourceCompanyId = Guid.Empty, .Size = draft.Size, .Sha256 = draft.Sha256, .CompanyName = CType(Nothing, String), .LicenseId = CType(Nothing, Long?), .Fingerprint = CType(Nothing, String), .DeviceName = CType(Nothing, String), .OfflineImport = True}, cancellation)
    End Function

    Public Async Function UploadAsync(draft As SilaCloudRestoreDraft, progress As IProgress(Of Integer), cancellation As CancellationToken) As Task(Of SilaCloudRestoreInfo)
        ' The probe returns how many bytes the server already holds for this request and the
        ' SHA-256 of those bytes.
        Dim probe = JObject.Parse(Await RunSshAsync("python3 /root/sila-upload-restore.py " & draft.RequestId.ToString() & " probe", cancellation))
        Dim offset As Long = CLng(probe("offset"))
        Dim expectedSha256 As String = CStr(probe("sha256"))
        Using source = File.OpenRead(draft.FileName)
            ' Rejects a file whose length no longer matches the draft, and any offset outside 0 to
            ' the file length, before spending time on hashing.
            If source.Length <> draft.Size OrElse offset < 0 OrElse offset > source.Length Then Throw New InvalidDataException("الملف لا يطابق طلب الاستعادة المحفوظ.")
            Await Task.Run(
                Sub()
                    Using fullSha = SHA256.Create(), uploadedSha = SHA256.Create()
                        Dim buffer(1024 * 1024 - 1) As Byte
                        Dim readTotal As Long = 0
                        Do
                            cancellation.ThrowIfCancellationRequested()
                            Dim read = source.Read(buffer, 0, buffer.Length)
                            If read = 0 Then Exit Do
                            fullSha.TransformBlock(buffer, 0, read, buffer, 0)
                            ' Feeds the second hash only the first offset bytes. With a 1 MiB
                            ' buffer and an offset of 2.5 MiB, the chunks give 1 MiB, 1 MiB, 512
                            ' KiB, and then 0 once readTotal passes the offset.
                            Dim uploadedChunk = CInt(Math.Max(0L, Math.Min(CLng(read), offset - readTotal)))
                            If uploadedChunk > 0 Then uploadedSha.TransformBlock(buffer, 0, uploadedChunk, buffer, 0)
                            readTotal += read
                        Loop
                        fullSha.TransformFinalBlock(Array.Empty(Of Byte)(), 0, 0)
                        uploadedSha.TransformFinalBlock(Array.Empty(Of Byte)(), 0, 0)
                        ' BitConverter yields uppercase hex with dashes; removing the dashes
                        ' leaves 64 characters, compared case-insensitively to the draft and the
                        ' probe values.
                        Dim fullText = BitConverter.ToString(fullSha.Hash).Replace("-", "")
                        Dim uploadedText = BitConverter.ToString(uploadedSha.Hash).Replace("-", "")
                        If Not String.Equals(fullText, draft.Sha256, StringComparison.OrdinalIgnoreCase) OrElse Not String.Equals(uploadedText, expectedSha256, StringComparison.OrdinalIgnoreCase) Then
                            Throw New InvalidDataException("تغير الملف أو لا يطابق الجزء المرفوع. اختر النسخة الصحيحة للطلب.")
                        End If
                    End Using
                End Sub, cancellation)
            ' Hashing read the stream to its end, so it is rewound to the offset and only the
            ' missing tail is sent.
            source.Position = offset
            ' The offset is formatted with the invariant culture so the remote argument is plain
            ' digits.
            Await RunSshAsync("python3 /root/sila-upload-restore.py " & draft.RequestId.ToString() & " " & offset.ToString(Globalization.CultureInfo.InvariantCulture), cancellation, Nothing,
                Async Function(destination)
                    Dim buffer(1024 * 1024 - 1) As Byte
                    Do
                        Dim read = Await source.ReadAsync(buffer, 0, buffer.Length, cancellation)
                        If read = 0 Then Exit Do
                        Await destination.WriteAsync(buffer, 0, read, cancellation)
                        ' Reports the percentage of the whole file, so a resumed upload starts
                        ' above zero. For example, position 1.5 MB of 3 MB reports 50.
                        progress.Report(CInt((source.Position * 100L) / source.Length))
                    Loop
                End Function)
        End Using
        ' Tells the server the stream is complete once ssh has exited successfully.
        Return Await RequestAsync("/admin/restores/" & draft.RequestId.ToString() & "/uploaded", New Dictionary(Of String, Object)(), cancellation)
    End Function

    ''' <summary>
    ''' Refuses a new draft while a saved request is still in a non-terminal state. A request the
    ''' server reports as RESTORE_NOT_FOUND counts as absent.
    ''' </summary>
    Public Async Function PrepareAsync(fileName As String, cancellation As CancellationToken) As Task(Of SilaCloudRestoreDraft)
        RequireAdministration()
        Dim draft = LoadDraft()
        If draft IsNot Nothing Then
            Dim current As SilaCloudRestoreInfo = Nothing
            Try
                current = Await StatusAsync(draft.RequestId, cancellation)
            Catch ex As SilaCloudRequestException When ex.ServerCode = "RESTORE_NOT_FOUND"
            End Try
            If current IsNot Nothing AndAlso Not {"Completed", "RolledBack", "Cancelled", "Failed"}.Contains(current.State) Then Throw New InvalidOperationException("يوجد طلب استعادة محفوظ. تابع الطلب الحالي أولًا.")
        End If
        Dim run = Await Task.Run(Function()
                                     Dim sourceInfo = New FileInfo(fileName)
                                     ' Requires an existing file of at least 1024 bytes with a
                                     ' .bak extension in any letter case.
                                     If Not sourceInfo.Exists OrElse sourceInfo.Length < 1024 OrElse Not String.Equals(sourceInfo.Extension, ".bak", StringComparison.OrdinalIgnoreCase) Then Throw New InvalidDataException("اختر ملف نسخة احتياطية بصيغة bak.")
                                     Using stream = File.OpenRead(sourceInfo.FullName)
                                         Using sha = SHA256.Create()
                                             Dim hash = sha.ComputeHash(stream)
                                             ' Cancellation is checked only after the whole file
                                             ' has been hashed.
                                             cancellation.ThrowIfCancellationRequested()
                                             Return New SilaCloudRestoreDraft With {.CompanyId = company, .RequestId = Guid.NewGuid(), .FileName = sourceInfo.FullName, .Size = stream.Length, .Sha256 = BitConverter.ToString(hash).Replace("-", "")}
                                         End Using
                                     End Using
                                 End Function, cancellation)
        Dim destination = DraftPath()
        ' The draft is written to a uniquely named temporary file and then swapped in, so the
        ' draft path never holds a half-written file.
        Dim temporary = destination & "." & Guid.NewGuid().ToString("N") & ".tmp"
        File.WriteAllText(temporary, JsonConvert.SerializeObject(run))
        If File.Exists(destination) Then File.Replace(temporary, destination, Nothing) Else File.Move(temporary, destination)
        Return run
    End Function

    ''' <summary>
    ''' The upload delegate takes precedence over input and receives the raw stdin stream; otherwise
    ''' input is sent as UTF-8 bytes.
    ''' </summary>
    Protected Overridable Async Function RunSshAsync(command As String, cancellation As CancellationToken, Optional input As String = Nothing, Optional upload As Func(Of Stream, Task) = Nothing) As Task(Of String)
        RequireAdministration()
        ' A 32-bit process on 64-bit Windows uses Sysnative to reach the real System32, because
        ' file-system redirection would otherwise point it at SysWOW64.
        Dim ssh = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Windows), If(Environment.Is64BitOperatingSystem AndAlso Not Environment.Is64BitProcess, "Sysnative", "System32"), "OpenSSH", "ssh.exe")
        ' BatchMode stops password prompts that would hang with redirected stdin,
        ' StrictHostKeyChecking=yes refuses unknown host keys, and two missed 15-second keepalives
        ' end a dead link.
        Dim info As New ProcessStartInfo(ssh, "-i """ & key & """ -o BatchMode=yes -o StrictHostKeyChecking=yes -o ConnectTimeout=15 -o ServerAliveInterval=15 -o ServerAliveCountMax=2 root@203.0.113.10 " & command) With {.UseShellExecute = False, .CreateNoWindow = True, .RedirectStandardInput = True, .RedirectStandardOutput = True, .RedirectStandardError = True, .StandardOutputEncoding = Encoding.UTF8, .StandardErrorEncoding = Encoding.UTF8}
        Using process = Diagnostics.Process.Start(info)
            ' Both output streams are read before any input is written, so a full pipe buffer
            ' cannot block the child.
            Dim output = process.StandardOutput.ReadToEndAsync()
            Dim errorOutput = process.StandardError.ReadToEndAsync()
            ' Cancellation kills the process. Errors are swallowed because it may exit between the
            ' check and the kill.
            Using registration = cancellation.Register(
                Sub()
                    Try
                        If Not process.HasExited Then process.Kill()
                    Catch
                    End Try
                End Sub)
                Try
                    If upload IsNot Nothing Then
                        Await upload(process.StandardInput.BaseStream)
                    ElseIf input IsNot Nothing Then
                        Dim bytes = Encoding.UTF8.GetBytes(input)
                        Await process.StandardInput.BaseStream.WriteAsync(bytes, 0, bytes.Length, cancellation)
                    End If
                    ' Closing stdin sends end-of-file, which the remote script needs before it can
                    ' finish.
                    process.StandardInput.Close()
                    Await Task.Run(Sub() process.WaitForExit())
                    ' After a cancellation kill, this throws instead of parsing partial output.
                    cancellation.ThrowIfCancellationRequested()
                    Dim text = Await output
                    Dim errorText = Await errorOutput
                    ' On a nonzero exit, it reads the status and error fields from stdout JSON
                    ' when possible; otherwise they stay 0 and empty. The message comes from
                    ' FriendlyError over both streams.
                    If process.ExitCode <> 0 Then
                        Dim status = 0, serverError = ""
                        Try
                            Dim payload = JObject.Parse(text)
                            status = CInt(payload("status"))
                            serverError = CStr(payload("error"))
                        Catch ex As JsonException
                        End Try
                        Throw New SilaCloudRequestException(status, FriendlyError(text & " " & errorText), serverError)
                    End If
                    Return text
                Finally
                    ' Also runs when the upload or a write throws, so no ssh process is left
                    ' running.
                    If Not process.HasExited Then process.Kill()
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Every admin route goes to the same script as {path, data} JSON. The reply must deserialize
    ''' and carry this company's id.
    ''' </summary>
    Private Async Function RequestAsync(route As String, data As Object, cancellation As CancellationToken) As Task(Of SilaCloudRestoreInfo)
        Dim [result] = JsonConvert.DeserializeObject(Of SilaCloudRestoreInfo)(Await RunSshAsync("python3 /root/sila-admin.py", cancellation, JsonConvert.SerializeObject(New With {.path = route, .data = data})))
        If [result] Is Nothing OrElse [result].CompanyId <> company Then Throw New InvalidDataException("رد الاستعادة لا يطابق الشركة المحددة.")
        Return [result]
    End Function
End Class
