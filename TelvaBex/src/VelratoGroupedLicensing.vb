' Works out where grouped licensing state lives on disk and stores that state in protected binary
' envelopes. Resolve first tries the folder hashed from the current app code and fingerprint. If
' that folder is missing, it follows the protected current-key.dat pointer that SaveCurrent
' writes, so state saved under an earlier fingerprint can still be found. VelratoGroupedPaths
' derives every file location from that hash. The context, result and ticket classes carry
' identity and outcomes between callers. VelratoGroupedPersistence writes requests and responses
' in a fixed field order, and every response it reads back is checked again by the wire protocol
' parser.
Imports System.IO

Public NotInheritable Class VelratoGroupedRootResolver

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Picks the storage paths for an identity. An existing hashed folder wins outright. Otherwise
    ''' a valid pointer to an earlier fingerprint's folder is used. Every other case, including a
    ''' missing pointer or one that fails to read, returns the direct paths, whose folder does not
    ''' exist yet.
    ''' </summary>
    Public Shared Function Resolve(root As String, appCode As String, fingerprint As String) As VelratoGroupedPaths
        Dim direct As New VelratoGroupedPaths(root, appCode, fingerprint)
        If Directory.Exists(direct.ApplicationDirectory) Then Return direct
        Try
            Dim pointed = ReadPointer(root, appCode)
            If pointed IsNot Nothing Then
                ' hashNow is the folder name the current identity would have used, so the log
                ' shows which folder was missing when the pointer took over.
                VelratoActivationLog.Note("Grouped", "ResolveRoot", "LEGACY_SERIAL_DRIFT", "hashNow=" & VelratoGroupedPaths.Hash(appCode & ChrW(0) & fingerprint))
                Return pointed
            End If
        Catch ex As Exception
            ' Only the exception type name is logged. Resolution does not fail here; it continues
            ' with the direct paths below.
            VelratoActivationLog.Note("Grouped", "ResolveRoot", "ROOT_POINTER_UNAVAILABLE", "error=" & ex.GetType().Name)
        End Try
        Return direct
    End Function

    Private Shared Function ReadPointer(root As String, appCode As String) As VelratoGroupedPaths
        ' This is the same file SaveCurrent writes, because the parent of ApplicationDirectory is
        ' root\Grouped-v1.
        Dim pointer = Path.Combine(root, "Grouped-v1", "current-key.dat")
        If Not File.Exists(pointer) Then Return Nothing
        ' A pointer holds only one short protected string, so anything over 4096 bytes is rejected
        ' before the whole file is read.
        If New FileInfo(pointer).Length > 4096 Then Throw New InvalidDataException("Invalid grouped pointer size.")
        Dim old As String = Nothing
        ' Unprotect hands back, through old, the fingerprint the pointer was protected with. That
        ' fingerprint, not the current one, chooses the folder below.
        Dim protectedBytes = VelratoActivationMachineProtection.Unprotect(File.ReadAllBytes(pointer), appCode, old)
        Dim paths As New VelratoGroupedPaths(root, appCode, old)
        Dim expected = "VELRATO-GROUPED-ROOT-1|" & Path.GetFileName(paths.ApplicationDirectory)
        ' The plaintext must name exactly the folder derived from the recovered fingerprint. A
        ' pointer copied from another identity, or one that names a different hash, is rejected.
        If Not Text.Encoding.UTF8.GetString(protectedBytes) = expected Then Throw New InvalidDataException("Invalid grouped pointer identity.")
        ' A readable pointer whose authority.data or .init.data file is gone yields Nothing rather
        ' than an exception, so Resolve quietly falls back to the direct paths.
        If Not File.Exists(paths.IndexPath) OrElse Not File.Exists(paths.InitializationPath) Then Return Nothing
        Return paths
    End Function

    ''' <summary>
    ''' Records paths as the current folder, but only after both its index and initialization files
    ''' exist. Returns False, with a log entry, on null input, missing files or any write error.
    ''' </summary>
    Public Shared Function SaveCurrent(paths As VelratoGroupedPaths) As Boolean
        Try
            If paths Is Nothing OrElse Not File.Exists(paths.IndexPath) OrElse Not File.Exists(paths.InitializationPath) Then Return False
            Dim pointer = Path.Combine(Path.GetDirectoryName(paths.ApplicationDirectory), "current-key.dat")
            ' The payload is protected under paths' own app code and fingerprint, which is the
            ' fingerprint ReadPointer later recovers through old.
            Dim payload = VelratoActivationMachineProtection.Protect(Text.Encoding.UTF8.GetBytes("VELRATO-GROUPED-ROOT-1|" & Path.GetFileName(paths.ApplicationDirectory)), paths.AppCode, paths.DeviceFingerprint)
            Dim store As New SilaActivationDurableFileStore(pointer, Nothing)
            store.SaveAndVerify(payload)
            Return True
        Catch ex As Exception
            VelratoActivationLog.Note("Grouped", "SaveRoot", "ROOT_POINTER_NOT_SAVED", "error=" & ex.GetType().Name)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Counts subfolders of Grouped-v1 whose names look like Hash output. The sibling .init.data
    ''' files are files, not folders, so they are never counted. A missing folder or any I/O error
    ''' gives 0.
    ''' </summary>
    Public Shared Function StoredFolderCount(root As String) As Integer
        Try
            Dim groupedDirectory = Path.Combine(root, "Grouped-v1")
            If Not Directory.Exists(groupedDirectory) Then Return 0
            Dim count = 0
            For Each item In Directory.EnumerateDirectories(groupedDirectory)
                ' Hash produces exactly 32 hex characters. The regex also accepts lowercase, and
                ' \A and \z anchor the whole name.
                If Text.RegularExpressions.Regex.IsMatch(Path.GetFileName(item), "\A[0-9A-Fa-f]{32}\z") Then count += 1
            Next
            Return count
        Catch
            Return 0
        End Try
    End Function

End Class
''' <summary>
''' Immutable set of file locations for one app code and device fingerprint pair. Every other path
''' in this file is derived from the hash computed here.
''' </summary>
Public NotInheritable Class VelratoGroupedPaths
    Public ReadOnly ApplicationDirectory As String
    Public ReadOnly IndexPath As String
    Public ReadOnly InitializationPath As String
    Public ReadOnly AppCode As String
    Public ReadOnly DeviceFingerprint As String

    Public Sub New(root As String, appCode As String, fingerprint As String)
        If String.IsNullOrWhiteSpace(root) OrElse Not Path.IsPathRooted(root) Then Throw New ArgumentException("Explicit absolute grouped root required.")
        ' The fingerprint must already be trimmed. " X" and "X" are therefore rejected rather than
        ' quietly hashed into two different folders.
        If String.IsNullOrWhiteSpace(appCode) OrElse appCode.Length > 50 OrElse String.IsNullOrWhiteSpace(fingerprint) OrElse fingerprint.Length > 200 OrElse Not fingerprint = fingerprint.Trim() Then Throw New ArgumentException("Invalid grouped storage identity.")
        Me.AppCode = appCode
        Me.DeviceFingerprint = fingerprint
        ' The NUL separator keeps pairs apart that would otherwise join into the same text. For
        ' example, ("ab", "c") and ("a", "bc") both give "abc" without it.
        ApplicationDirectory = Path.Combine(Path.GetFullPath(root), "Grouped-v1", Hash(appCode & ChrW(0) & fingerprint))
        IndexPath = Path.Combine(ApplicationDirectory, "authority.data")
        ' The init file sits beside the hashed folder, as Grouped-v1\<hash>.init.data, not inside
        ' it.
        InitializationPath = ApplicationDirectory & ".init.data"
    End Sub

    ''' <summary>
    ''' Builds ApplicationDirectory\&lt;business as 32 hex&gt;\&lt;Hash(code)&gt;\scope.data. An
    ''' empty business id or a blank code throws.
    ''' </summary>
    Public Function SnapshotPath(business As Guid, code As String) As String
        If business = Guid.Empty OrElse String.IsNullOrWhiteSpace(code) Then Throw New ArgumentException("Explicit scope required.")
        Dim snapshotFile As String = Path.Combine(ApplicationDirectory, business.ToString("N"), Hash(code), "scope.data")
        ' Everything after the root adds a fixed 121 characters: \Grouped-v1, three \+32 segments
        ' and \scope.data. For example, root C:\Data gives 7+121=128. Any full root up to 97
        ' characters passes the 218 cap.
        If snapshotFile.Length > 218 Then Throw New PathTooLongException("Grouped root is too long for protected primary/LKG atomic writes; supply a shorter explicit root.")
        Return snapshotFile
    End Function

    Friend Shared Function Hash(value As String) As String
        Using digest As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
            ' Only the first 16 of the 32 SHA-256 bytes are kept. BitConverter prints them as
            ' uppercase pairs joined by dashes, so removing the dashes leaves 32 hex characters.
            Return BitConverter.ToString(digest.ComputeHash(Text.Encoding.UTF8.GetBytes(value)), 0, 16).Replace("-", "")
        End Using
    End Function

End Class
Public NotInheritable Class VelratoGroupedContext
    Public ReadOnly RegistryKey As String
    Public ReadOnly AssociationId As Guid
    Public ReadOnly BusinessId As Guid
    Public ReadOnly GroupedRequired As Boolean
    Public ReadOnly ActivationCode As String
    Public ReadOnly AgreementId, DeviceSeatId, Epoch As Long
    Public ReadOnly Paths As VelratoGroupedPaths
    Public ReadOnly SnapshotPath As String
    Public ReadOnly ObservedResetId As Guid
    Public ReadOnly DeviceGeneration As Long

    ''' <summary>
    ''' Captures the identity of one grouped binding. paths must not be null, because its AppCode is
    ''' read before any check. Construction fails if the request arguments, the device generation or
    ''' the snapshot path are rejected.
    ''' </summary>
    Friend Sub New(paths As VelratoGroupedPaths, registryKey As String, associationId As Guid, business As Guid, groupedRequired As Boolean, code As String, agreement As Long, seat As Long, epoch As Long, Optional observedResetId As Guid = Nothing, Optional deviceGeneration As Long = 0)
        If String.IsNullOrWhiteSpace(registryKey) OrElse associationId = Guid.Empty Then Throw New ArgumentException("Captured registry identity required.")
        ' This Activate request is built only so its constructor checks the arguments.
        ' ActivationCode is then taken from the request, so the context keeps the code in the form
        ' the request holds.
        Dim request As New VelratoGroupedRequest(SilaGroupedOperation.Activate, paths.AppCode, code, paths.DeviceFingerprint, business, epoch, agreement, seat, Nothing, Nothing, 0, Guid.Empty, Nothing)
        Me.Paths = paths
        Me.RegistryKey = registryKey
        Me.AssociationId = associationId
        Me.BusinessId = business
        Me.GroupedRequired = groupedRequired
        Me.ActivationCode = request.ActivationCode
        Me.AgreementId = agreement
        Me.DeviceSeatId = seat
        Me.Epoch = epoch
        Me.ObservedResetId = observedResetId
        If deviceGeneration < 0 Then Throw New ArgumentException("Invalid local device generation.")
        Me.DeviceGeneration = deviceGeneration
        ' The snapshot path is computed last. A business of Guid.Empty or a root that is too long
        ' therefore fails the whole context.
        SnapshotPath = paths.SnapshotPath(business, ActivationCode)
    End Sub

    ''' <summary>
    ''' Each request reuses the context's app code, code, fingerprint, business, epoch, agreement
    ''' and seat. ReplacementRequestId is always Guid.Empty and PreviousActivationCode is always
    ''' Nothing.
    ''' </summary>
    Public Function CreateRequest(operation As SilaGroupedOperation, Optional resourceKind As String = Nothing, Optional resourceKey As String = Nothing, Optional resourceSeat As Long = 0) As VelratoGroupedRequest
        Return New VelratoGroupedRequest(operation, Paths.AppCode, ActivationCode, Paths.DeviceFingerprint, BusinessId, Epoch, AgreementId, DeviceSeatId, resourceKind, resourceKey, resourceSeat, Guid.Empty, Nothing)
    End Function

End Class
Public NotInheritable Class VelratoGroupedSavedBindingResult
    Public ReadOnly Status As SilaGroupedSavedBindingStatus
    Public ReadOnly Context As VelratoGroupedContext

    Friend Sub New(status As SilaGroupedSavedBindingStatus, Optional context As VelratoGroupedContext = Nothing)
        Me.Status = status
        Me.Context = context
    End Sub
End Class
Public NotInheritable Class VelratoGroupedStateResult
    ''' <summary>
    ''' Failure and CleanupPending stay writable after construction. Every other field is fixed by
    ''' the constructor.
    ''' </summary>
    Friend Failure As Exception
    Public CleanupPending As Boolean
    Public ReadOnly Status As String
    Public ReadOnly Allowed As Boolean
    Public ReadOnly DeviceLease, ResourceLease As VelratoGroupedResponse
    Public ReadOnly TrustedNowUtc As DateTime
    Public ReadOnly ServerConfirmed As Boolean

    ''' <summary>
    ''' When nowUtc is omitted, TrustedNowUtc is DateTime.MinValue with an unspecified Kind.
    ''' </summary>
    Friend Sub New(status As String, allowed As Boolean, Optional device As VelratoGroupedResponse = Nothing, Optional resource As VelratoGroupedResponse = Nothing, Optional nowUtc As DateTime = Nothing, Optional serverConfirmed As Boolean = False)
        Me.Status = status
        Me.Allowed = allowed
        Me.DeviceLease = device
        Me.ResourceLease = resource
        Me.TrustedNowUtc = nowUtc
        Me.ServerConfirmed = serverConfirmed
    End Sub

End Class
Public NotInheritable Class VelratoGroupedResetTicket
    Public ReadOnly Request As VelratoGroupedRequest
    Public ReadOnly BarrierUtc As DateTime
    Public ReadOnly ResetId As Guid
    Public ReadOnly IsPending As Boolean

    ''' <summary>
    ''' An empty reset id is refused. isPending defaults to True.
    ''' </summary>
    Friend Sub New(request As VelratoGroupedRequest, barrierUtc As DateTime, resetId As Guid, Optional isPending As Boolean = True)
        If resetId = Guid.Empty Then Throw New ArgumentException("Local reset identity required.")
        Me.Request = request
        Me.BarrierUtc = barrierUtc
        Me.ResetId = resetId
        Me.IsPending = isPending
    End Sub
End Class
Friend NotInheritable Class VelratoGroupedPersistence

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Envelope layout: marker, kind, app code and fingerprint as length-prefixed UTF-8 strings,
    ''' then whatever write adds. The whole buffer is then machine-protected under the same app code
    ''' and fingerprint.
    ''' </summary>
    Friend Shared Function Protect(paths As VelratoGroupedPaths, kind As String, write As Action(Of BinaryWriter)) As Byte()
        Using memory As New MemoryStream(), writer As New BinaryWriter(memory, Text.Encoding.UTF8)
            writer.Write("VELRATO-GROUPED-STATE-1")
            writer.Write(kind)
            writer.Write(paths.AppCode)
            writer.Write(paths.DeviceFingerprint)
            write(writer)
            ' Flush pushes any bytes still held by the writer into memory before ToArray copies
            ' it.
            writer.Flush()
            Return VelratoActivationMachineProtection.Protect(memory.ToArray(), paths.AppCode, paths.DeviceFingerprint)
        End Using
    End Function

    ''' <summary>
    ''' Reverses Protect. kind must match the string used when saving, so a blob of one kind cannot
    ''' be read as another.
    ''' </summary>
    Friend Shared Function Unprotect(Of T)(paths As VelratoGroupedPaths, kind As String, payload As Byte(), read As Func(Of BinaryReader, T)) As T
        ' 16777216 is 16 MiB, the largest envelope accepted. A null payload is rejected the same
        ' way.
        If payload Is Nothing OrElse payload.Length > 16777216 Then Throw New InvalidDataException("Invalid grouped envelope size.")
        Dim old As String = Nothing
        Dim plaintext = VelratoActivationMachineProtection.Unprotect(payload, paths.AppCode, old)
        ' The fingerprint the data was protected with must equal this identity's fingerprint,
        ' before any plaintext is parsed.
        If old <> paths.DeviceFingerprint Then Throw New InvalidDataException("Wrong grouped fingerprint.")
        Using memory As New MemoryStream(plaintext), reader As New BinaryReader(memory, Text.Encoding.UTF8)
            ' The four header strings are read and compared in the order Protect wrote them.
            ' OrElse stops at the first mismatch.
            If reader.ReadString() <> "VELRATO-GROUPED-STATE-1" OrElse reader.ReadString() <> kind OrElse reader.ReadString() <> paths.AppCode OrElse reader.ReadString() <> paths.DeviceFingerprint Then Throw New InvalidDataException("Wrong grouped envelope identity.")
            Dim value = read(reader)
            ' read must consume the body exactly. Any leftover bytes mean the layout does not
            ' match, and the envelope is rejected.
            If memory.Position <> memory.Length Then Throw New InvalidDataException("Trailing grouped state.")
            Return value
        End Using
    End Function

    ''' <summary>
    ''' The field order here and in ReadRequest must stay identical. ReplacementRequestId and
    ''' PreviousActivationCode are not stored.
    ''' </summary>
    Friend Shared Sub WriteRequest(w As BinaryWriter, r As VelratoGroupedRequest)
        w.Write(CInt(r.Operation))
        w.Write(r.AppCode)
        w.Write(r.ActivationCode)
        w.Write(r.DeviceFingerprint)
        w.Write(r.BusinessId.ToString("D"))
        w.Write(r.Epoch)
        w.Write(r.ExpectedAgreementId)
        w.Write(r.ExpectedDeviceSeatId)
        ' A null resource kind or key is stored as "", so it reads back as "" rather than Nothing.
        w.Write(If(r.ResourceKind, ""))
        w.Write(If(r.ResourceKey, ""))
        w.Write(r.ExpectedResourceSeatId)
    End Sub

    Friend Shared Function ReadRequest(r As BinaryReader) As VelratoGroupedRequest
        Dim operation = CType(r.ReadInt32(), SilaGroupedOperation)
        Dim appCode = r.ReadString()
        Dim code = r.ReadString()
        Dim fingerprint = r.ReadString()
        Dim business = Guid.Parse(r.ReadString())
        Dim epoch = r.ReadInt64()
        Dim agreementId = r.ReadInt64()
        Dim deviceSeatId = r.ReadInt64()
        Dim resourceKind = r.ReadString()
        Dim resourceKey = r.ReadString()
        Dim resourceSeatId = r.ReadInt64()
        ' Restored requests always carry Guid.Empty and Nothing for the two fields that are never
        ' stored.
        Return New VelratoGroupedRequest(operation, appCode, code, fingerprint, business, epoch, agreementId, deviceSeatId, resourceKind, resourceKey, resourceSeatId, Guid.Empty, Nothing)
    End Function

    Friend Shared Sub WriteUtc(w As BinaryWriter, value As DateTime)
        ' Accepts only UTC values strictly after MinValue and more than 91 days before MaxValue.
        ' It writes the raw tick count.
        If Not value.Kind = DateTimeKind.Utc OrElse value = Date.MinValue OrElse value >= Date.MaxValue.AddDays(-91) Then Throw New InvalidDataException("Invalid checkpoint.")
        w.Write(value.Ticks)
    End Sub

    Friend Shared Function ReadUtc(r As BinaryReader) As DateTime
        ' Kind is forced to UTC on read, and the same bounds as WriteUtc are checked again.
        Dim value = New DateTime(r.ReadInt64(), DateTimeKind.Utc)
        If value = Date.MinValue OrElse value >= Date.MaxValue.AddDays(-91) Then Throw New InvalidDataException("Invalid checkpoint.")
        Return value
    End Function

    ''' <summary>
    ''' Reads an Int32 count and allows only 0 through 10000.
    ''' </summary>
    Friend Shared Function Count(r As BinaryReader) As Integer
        Dim n = r.ReadInt32()
        If n < 0 OrElse n > 10000 Then Throw New InvalidDataException("Invalid grouped item count.")
        Return n
    End Function

    ''' <summary>
    ''' Writes the fields in the order ReadResponse reads them. ServerUtc must be present, which
    ''' Validate enforces for anything loaded back.
    ''' </summary>
    Friend Shared Sub WriteResponse(w As BinaryWriter, response As VelratoGroupedResponse)
        WriteRequest(w, response.Request)
        w.Write(CInt(response.Outcome))
        w.Write(response.ResultCode)
        w.Write(CInt(response.Scope))
        w.Write(response.AgreementId)
        w.Write(response.DeviceSeatId)
        w.Write(response.ResourceSeatId)
        WriteUtc(w, response.ServerUtc.Value)
        w.Write(response.DecisionUtc.HasValue)
        If response.DecisionUtc.HasValue Then WriteUtc(w, response.DecisionUtc.Value)
        w.Write(response.LeaseUntilUtc.HasValue)
        If response.LeaseUntilUtc.HasValue Then WriteUtc(w, response.LeaseUntilUtc.Value)
        w.Write(response.DeviceTerms IsNot Nothing)
        If response.DeviceTerms IsNot Nothing Then
            Dim terms = response.DeviceTerms
            w.Write(terms.LicenseId)
            WriteUtc(w, terms.StartsAtUtc)
            WriteUtc(w, terms.ValidUntilUtc)
            w.Write(terms.AgreementVersion)
            w.Write(terms.ProfileVersion)
            w.Write(terms.ActivityCode)
            w.Write(terms.OfflineWarningDays)
            w.Write(terms.OfflineBlockDays)
            w.Write(terms.ExpiryWarningDays)
            w.Write(terms.MaxDevices)
            w.Write(terms.EntitlementsPipe)
            WriteNullable(w, terms.EffectiveDisplayName)
            ' Billing start is stored only when AllowEarlyActivation is also set. Every other case
            ' uses the shorter layout, which reads back as no billing start and False.
            Dim versionOne = terms.AllowEarlyActivation AndAlso terms.BillingStartsAtUtc.HasValue
            ' The count is never negative, so -2 safely marks the longer layout. For example, 3
            ' features are written as -2 then 3, while the short layout writes just 3.
            If versionOne Then w.Write(-2)
            w.Write(terms.Features.Count)
            For Each feature In terms.Features
                w.Write(feature.FeatureCode)
                WriteNullable(w, feature.LegacyPermissionTitle)
            Next
            If versionOne Then
                ' These two True flags fill the billing-present and AllowEarlyActivation slots
                ' that ReadResponse expects.
                w.Write(True)
                WriteUtc(w, terms.BillingStartsAtUtc.Value)
                w.Write(True)
            End If
        End If
    End Sub

    Private Shared Sub WriteNullable(w As BinaryWriter, value As String)
        w.Write(value IsNot Nothing)
        If value IsNot Nothing Then w.Write(value)
    End Sub

    Private Shared Function ReadNullable(r As BinaryReader) As String
        Return If(r.ReadBoolean(), r.ReadString(), Nothing)
    End Function

    ''' <summary>
    ''' Reads the WriteResponse layout and then hands the result to Validate. A loaded record is
    ''' returned only if the protocol parser accepts it.
    ''' </summary>
    Friend Shared Function ReadResponse(r As BinaryReader) As VelratoGroupedResponse
        Dim request = ReadRequest(r)
        Dim outcome = CType(r.ReadInt32(), SilaGroupedOutcome)
        Dim resultCode = r.ReadString()
        Dim scope = CType(r.ReadInt32(), SilaGroupedDenialScope)
        Dim agreementId = r.ReadInt64()
        Dim deviceSeatId = r.ReadInt64()
        Dim resourceSeatId = r.ReadInt64()
        Dim serverUtc = ReadUtc(r)
        Dim decisionUtc As Nullable(Of DateTime) = Nothing
        Dim leaseUntilUtc As Nullable(Of DateTime) = Nothing
        If r.ReadBoolean() Then decisionUtc = ReadUtc(r)
        If r.ReadBoolean() Then leaseUntilUtc = ReadUtc(r)
        Dim terms As VelratoGroupedDeviceTerms = Nothing
        If r.ReadBoolean() Then
            Dim licenseId = r.ReadInt64()
            Dim startsAtUtc = ReadUtc(r)
            Dim validUntilUtc = ReadUtc(r)
            Dim agreementVersion = r.ReadInt32()
            Dim profileVersion = r.ReadInt32()
            Dim activityCode = r.ReadString()
            Dim offlineWarningDays = r.ReadInt32()
            Dim offlineBlockDays = r.ReadInt32()
            Dim expiryWarningDays = r.ReadInt32()
            Dim maxDevices = r.ReadInt32()
            Dim entitlementsPipe = r.ReadString()
            Dim displayName = ReadNullable(r)
            Dim features As New List(Of VelratoGroupedFeature)
            Dim prefix = r.ReadInt32()
            ' A prefix of -2 means the real count follows. Any other value is itself the count
            ' from the short layout.
            Dim versionOne = prefix = -2
            Dim featureCount = If(versionOne, Count(r), prefix)
            ' This repeats Count's 0 to 10000 range, so a short-layout prefix is held to the same
            ' limit.
            If featureCount < 0 OrElse featureCount > 10000 Then Throw New InvalidDataException("Invalid grouped item count.")
            For index = 1 To featureCount
                features.Add(New VelratoGroupedFeature(r.ReadString(), ReadNullable(r)))
            Next
            Dim billingStartsAtUtc As Nullable(Of DateTime) = Nothing
            Dim allowEarlyActivation = False
            ' In the short layout these stay Nothing and False.
            If versionOne Then
                If r.ReadBoolean() Then billingStartsAtUtc = ReadUtc(r)
                allowEarlyActivation = r.ReadBoolean()
            End If
            terms = New VelratoGroupedDeviceTerms(licenseId, startsAtUtc, validUntilUtc, agreementVersion, profileVersion, activityCode, offlineWarningDays, offlineBlockDays, expiryWarningDays, maxDevices, entitlementsPipe, displayName, features, billingStartsAtUtc, allowEarlyActivation)
        End If
        Return Validate(New VelratoGroupedResponse(request, outcome, resultCode, scope, agreementId, deviceSeatId, resourceSeatId, serverUtc, decisionUtc, leaseUntilUtc, terms, Nothing))
    End Function

    ''' <summary>
    ''' Rebuilds the DataSet shape that VelratoGroupedProtocol.Parse reads and runs it through
    ''' Parse. A stored record therefore passes the same checks as a fresh one. Outcome, scope and
    ''' all three ids must come back unchanged.
    ''' </summary>
    Friend Shared Function Validate(response As VelratoGroupedResponse) As VelratoGroupedResponse
        ' Only device leases, resource leases and denials may be stored, and each must have a
        ' request and a ServerUtc.
        If response Is Nothing OrElse response.Request Is Nothing OrElse Not response.ServerUtc.HasValue OrElse (Not response.Outcome = SilaGroupedOutcome.DeviceLease AndAlso Not response.Outcome = SilaGroupedOutcome.ResourceLease AndAlso Not response.Outcome = SilaGroupedOutcome.Denied) Then Throw New InvalidDataException("Not persistent grouped authority.")
        Dim request = response.Request
        ' All thirteen request fields are copied into a new request for Parse.
        Dim wireRequest As New VelratoGroupedRequest(request.Operation, request.AppCode, request.ActivationCode, request.DeviceFingerprint, request.BusinessId, request.Epoch, request.ExpectedAgreementId, request.ExpectedDeviceSeatId, request.ResourceKind, request.ResourceKey, request.ExpectedResourceSeatId, request.ReplacementRequestId, request.PreviousActivationCode)
        Dim set_ As New DataSet()
        Dim header As New DataTable("Header")
        Dim features As New DataTable("Features")
        set_.Tables.Add(header)
        Dim row = header.NewRow()
        Add(row, "ResultCode", GetType(String), response.ResultCode)
        Add(row, "AgreementId", GetType(Long), response.AgreementId)
        ' A single SeatId column carries the resource seat for resource leases and the device seat
        ' otherwise.
        Add(row, "SeatId", GetType(Long), If(response.Outcome = SilaGroupedOutcome.ResourceLease, response.ResourceSeatId, response.DeviceSeatId))
        Add(row, "BusinessId", GetType(Guid), request.BusinessId)
        Add(row, "ServerUtc", GetType(DateTime), response.ServerUtc.Value)
        Add(row, "LeaseUntilUtc", GetType(DateTime), If(Not response.LeaseUntilUtc.HasValue, Nothing, CObj(response.LeaseUntilUtc.Value)))
        ' Empty strings become Nothing and then DBNull in Add. The "" values that ReadRequest
        ' restores therefore reach Parse as missing columns' nulls.
        Add(row, "ResourceKind", GetType(String), If(String.IsNullOrEmpty(request.ResourceKind), Nothing, request.ResourceKind))
        Add(row, "ResourceKey", GetType(String), If(String.IsNullOrEmpty(request.ResourceKey), Nothing, request.ResourceKey))
        features.Columns.Add("FeatureCode", GetType(String))
        features.Columns.Add("LegacyPermissionTitle", GetType(String))
        If response.Outcome = SilaGroupedOutcome.DeviceLease Then
            ' A device lease must have terms, no decision time and resource seat 0.
            If response.DeviceTerms Is Nothing OrElse response.DecisionUtc.HasValue OrElse response.ResourceSeatId <> 0 Then Throw New InvalidDataException("Invalid device state shape.")
            Dim terms = response.DeviceTerms
            ' These literal values describe every stored device lease as an active subscription of
            ' protocol version 1.
            Add(row, "LicenseKind", GetType(String), "Subscription")
            Add(row, "LicenseStatus", GetType(String), "Active")
            Add(row, "DecisionClass", GetType(String), "ACTIVE")
            Add(row, "ProtocolVersion", GetType(Integer), 1)
            Add(row, "LicenseId", GetType(Long), terms.LicenseId)
            Add(row, "StartsAtUtc", GetType(DateTime), terms.StartsAtUtc)
            Add(row, "ValidUntilUtc", GetType(DateTime), terms.ValidUntilUtc)
            Add(row, "BillingStartsAtUtc", GetType(DateTime), If(Not terms.BillingStartsAtUtc.HasValue, Nothing, CObj(terms.BillingStartsAtUtc.Value)))
            Add(row, "AllowEarlyActivation", GetType(Boolean), terms.AllowEarlyActivation)
            Add(row, "AgreementVersion", GetType(Integer), terms.AgreementVersion)
            ' EntitlementsVersion is not stored separately; it is filled from AgreementVersion.
            Add(row, "EntitlementsVersion", GetType(Integer), terms.AgreementVersion)
            Add(row, "ProfileVersion", GetType(Integer), terms.ProfileVersion)
            Add(row, "ActivityCode", GetType(String), terms.ActivityCode)
            Add(row, "OfflineWarningDays", GetType(Integer), terms.OfflineWarningDays)
            Add(row, "OfflineBlockDays", GetType(Integer), terms.OfflineBlockDays)
            Add(row, "ExpiryWarningDays", GetType(Integer), terms.ExpiryWarningDays)
            Add(row, "MaxDevices", GetType(Integer), terms.MaxDevices)
            Add(row, "EntitlementsPipe", GetType(String), terms.EntitlementsPipe)
            Add(row, "EffectiveDisplayName", GetType(String), terms.EffectiveDisplayName)
            For Each feature In terms.Features
                features.Rows.Add(feature.FeatureCode, If(feature.LegacyPermissionTitle Is Nothing, CObj(DBNull.Value), feature.LegacyPermissionTitle))
            Next
            set_.Tables.Add(features)
        ElseIf response.Outcome = SilaGroupedOutcome.Denied Then
            ' A denial must have a decision time and must have no terms, no lease end and no
            ' resource seat.
            If response.DeviceTerms IsNot Nothing OrElse response.LeaseUntilUtc.HasValue OrElse response.ResourceSeatId <> 0 OrElse Not response.DecisionUtc.HasValue Then Throw New InvalidDataException("Invalid denial state shape.")
            ' Agreement or Device scope gives AUTHORITATIVE_STOP. Otherwise, result code
            ' RESOURCE_NOT_ACTIVE gives RESOURCE_DENIED, and anything else gives SCOPE_DENIED.
            Dim decision = If(response.Scope = SilaGroupedDenialScope.Agreement OrElse response.Scope = SilaGroupedDenialScope.Device, "AUTHORITATIVE_STOP", If(response.ResultCode = "RESOURCE_NOT_ACTIVE", "RESOURCE_DENIED", "SCOPE_DENIED"))
            Dim stop_ = If(response.Scope = SilaGroupedDenialScope.Agreement, "LICENSE", If(response.Scope = SilaGroupedDenialScope.Device, "DEVICE", "NONE"))
            Add(row, "DecisionClass", GetType(String), decision)
            Add(row, "StopScope", GetType(String), stop_)
            Add(row, "DecisionUtc", GetType(DateTime), response.DecisionUtc.Value)
            ' A denial of a StopDevice operation has no Features table. Other denials get the
            ' empty one.
            If Not request.Operation = SilaGroupedOperation.StopDevice Then set_.Tables.Add(features)
        Else
            ' A resource lease must have no terms and no decision time. It gets no Features table.
            If response.DeviceTerms IsNot Nothing OrElse response.DecisionUtc.HasValue Then Throw New InvalidDataException("Invalid resource state shape.")
        End If
        header.Rows.Add(row)
        Dim parsed = SilaGroupedProtocol.Parse(set_, wireRequest, True)
        ' The value returned is the parser's object, not the one passed in.
        If Not parsed.Outcome = response.Outcome OrElse Not parsed.Scope = response.Scope OrElse Not parsed.AgreementId = response.AgreementId OrElse Not parsed.DeviceSeatId = response.DeviceSeatId OrElse Not parsed.ResourceSeatId = response.ResourceSeatId Then Throw New InvalidDataException("Persisted grouped protocol rejected.")
        Return parsed
    End Function

    ''' <summary>
    ''' Adds a column to the row's table and fills it in one step. DateTime columns are marked UTC,
    ''' and a null value is stored as DBNull.
    ''' </summary>
    Private Shared Sub Add(row As DataRow, name As String, type As Type, value As Object)
        Dim column As New DataColumn(name, type)
        If type Is GetType(DateTime) Then column.DateTimeMode = DataSetDateTime.Utc
        row.Table.Columns.Add(column)
        row(name) = If(value, DBNull.Value)
    End Sub

End Class
''' <summary>
''' Holds one device response and any number of resource responses, together with the generation
''' counters, reset id and observation time kept alongside them.
''' </summary>
Friend NotInheritable Class VelratoGroupedSnapshot
    Friend Generation As Long
    Friend DeviceGeneration As Long
    Friend RecoveredResetId As Guid
    Friend ObservedUtc As DateTime
    Friend Device As VelratoGroupedResponse
    Friend Resources As New List(Of VelratoGroupedResponse)
End Class
''' <summary>
''' Flat record of the identity, counters, digest, times and version numbers grouped together here.
''' It has no validation of its own.
''' </summary>
Friend NotInheritable Class VelratoGroupedWatermark
    Friend Business As Guid
    Friend Code As String
    Friend Agreement, Seat, Generation, DeviceGeneration As Long
    Friend RecoveredResetId As Guid
    Friend Digest As String
    Friend ObservedUtc, ServerUtc As DateTime
    Friend AgreementVersion, ProfileVersion As Integer
    Friend ActivityCode As String
End Class
