' Persists one authority index and many per-scope snapshot files through VelratoGroupedPersistence
' protection and SilaActivationDurableFileStore, and checks both structurally on each decode. A
' separate initialization journal moves from stage 1 to stage 2. The index can be saved only once
' stage 2 is recorded, and LoadIndex creates or adopts a bootstrap index on the way there. Each
' scope watermark in the index records the SHA-256 digest and key fields of one snapshot, so
' LoadSnapshot accepts only the snapshot the index last committed. SaveSnapshot writes the
' snapshot, then updates and saves the index, and queues snapshots of retired codes for
' RetryRetiredCleanup to delete once their scopes are gone from the index.
Imports System.Security.Cryptography
Imports System.IO
Imports System.Threading

Friend NotInheritable Class SilaGroupedStateStore
    ''' <summary>
    ''' Supplies every location and identity used here: the index, the journal, the application
    ''' directory, snapshot paths, the app code and the device fingerprint.
    ''' </summary>
    Friend ReadOnly Paths As VelratoGroupedPaths
    ''' <summary>
    ''' The durable store for the index file. It is built once, while the journal and snapshot
    ''' stores are created per call.
    ''' </summary>
    Friend ReadOnly IndexStore As SilaActivationDurableFileStore
    Friend Sub New(ByVal groupedPaths As VelratoGroupedPaths)
        Me.Paths = groupedPaths : IndexStore = New SilaActivationDurableFileStore(groupedPaths.IndexPath, Nothing)
    End Sub
    ''' <summary>
    ''' Makes up to three reads. After the first and second IOException it waits 50 ms and then 150
    ''' ms; the third failure propagates. FileNotFoundException derives from IOException, so a
    ''' missing file is also retried twice before it fails.
    ''' </summary>
    Private Shared Function ReadAllBytesWithTransientRetry(ByVal filePath As String) As Byte()
        Dim attempts As Integer = 0
        Do
            Try
                Return File.ReadAllBytes(filePath)
            Catch ex As IOException When attempts < 2
                attempts += 1
                Thread.Sleep(If(attempts = 1, 50, 150))
            End Try
        Loop
    End Function
    ''' <summary>
    ''' Returns the committed index. When allowInitialize is set, it also performs or resumes
    ''' first-use setup. A missing journal counts as first use only if the application directory
    ''' does not exist yet; otherwise the state is treated as damaged rather than silently
    ''' recreated.
    ''' </summary>
    Friend Function LoadIndex(ByVal allowInitialize As Boolean) As VelratoGroupedAuthorityIndex
        If Not File.Exists(Paths.InitializationPath) Then
            If Not allowInitialize OrElse Directory.Exists(Paths.ApplicationDirectory) Then Throw New InvalidDataException("Missing established initialization journal.")
            BeginInitialization()
        End If
        ' Stage 2 means initialization finished, so the index is simply decoded and none of the
        ' bootstrap checks below run.
        If ReadInitializationStage() = 2 Then Return DecodeIndex(ReadAllBytesWithTransientRetry(Paths.IndexPath))
        If Not allowInitialize Then Throw New InvalidDataException("Grouped initialization is incomplete.")
        Directory.CreateDirectory(Paths.ApplicationDirectory)
        ' An interrupted stage-1 run may leave only the index file, its .lkg copy and
        ' authority.data.*.tmp files. Anything else suggests real state that a fresh index must
        ' not overwrite.
        For Each entry In Directory.EnumerateFileSystemEntries(Paths.ApplicationDirectory)
            Dim fileName = Path.GetFileName(entry)
            If fileName <> "authority.data" AndAlso fileName <> "authority.data.lkg" AndAlso (Not fileName.StartsWith("authority.data.", StringComparison.Ordinal) OrElse Not fileName.EndsWith(".tmp", StringComparison.Ordinal)) Then Throw New InvalidDataException("Interrupted initialization contains non-bootstrap artifacts.")
        Next
        Dim index As VelratoGroupedAuthorityIndex
        If File.Exists(Paths.IndexPath) Then
            index = DecodeIndex(ReadAllBytesWithTransientRetry(Paths.IndexPath))
            ' An existing index is adopted only if it looks like the one bootstrap writes:
            ' generation 1 and no denials, scopes or resets.
            If index.Generation <> 1 OrElse index.Denials.Count <> 0 OrElse index.Scopes.Count <> 0 OrElse index.Resets.Count <> 0 Then Throw New InvalidDataException("Initializing journal cannot replace established authority.")
        Else
            ' SaveIndexCore is used directly because SaveIndex would refuse while the journal is
            ' still at stage 1.
            index = New VelratoGroupedAuthorityIndex() : SaveIndexCore(index)
        End If
        ' The stage moves to 2 only after the index is durable, so a crash before this point
        ' repeats the bootstrap path.
        WriteInitializationStage(2)
        Return index
    End Function
    ''' <summary>
    ''' Used when the caller explicitly accepts replacing unreadable state. On the listed load
    ''' failures it salvages whatever index still decodes, or else starts an empty one. Other
    ''' exception types, and I/O errors raised inside the handler, still propagate.
    ''' </summary>
    Friend Function LoadIndexForExplicitReplacement() As VelratoGroupedAuthorityIndex
        Try : Return LoadIndex(True)
        Catch ex As Exception When TypeOf ex Is InvalidDataException OrElse TypeOf ex Is FileNotFoundException OrElse TypeOf ex Is DirectoryNotFoundException OrElse TypeOf ex Is CryptographicException
            Dim recovered As VelratoGroupedAuthorityIndex = Nothing
            If File.Exists(Paths.IndexPath) Then
                ' Decode failures are ignored here, which leaves recovered as Nothing and leads to
                ' a fresh index below.
                Try : recovered = DecodeIndex(ReadAllBytesWithTransientRetry(Paths.IndexPath))
                Catch ex2 As Exception When TypeOf ex2 Is InvalidDataException OrElse TypeOf ex2 Is EndOfStreamException OrElse TypeOf ex2 Is CryptographicException OrElse TypeOf ex2 Is FormatException
                End Try
            End If
            ' The current index and journal files are copied into a new GUID-named folder before
            ' anything is overwritten. Because the folder is new, Copy with overwrite False cannot
            ' collide.
            Dim recoveryFolder As String = Path.Combine(Paths.ApplicationDirectory, "recovery", Guid.NewGuid().ToString("N")) : Directory.CreateDirectory(recoveryFolder)
            For Each item In New String() {Paths.IndexPath, Paths.InitializationPath}
                If File.Exists(item) Then File.Copy(item, Path.Combine(recoveryFolder, Path.GetFileName(item)), False)
            Next
            If recovered Is Nothing Then recovered = New VelratoGroupedAuthorityIndex()
            ' SaveIndexCore increments the salvaged generation, so a recovered index at generation
            ' 4 is written as 5. Writing stage 2 then makes later LoadIndex calls take the fast
            ' path.
            SaveIndexCore(recovered) : WriteInitializationStage(2) : Return recovered
        End Try
    End Function
    Friend Sub BeginInitialization()
        ' Refuses to start if either the application directory or a journal already exists, so
        ' first use can never clobber established state.
        If Directory.Exists(Paths.ApplicationDirectory) OrElse File.Exists(Paths.InitializationPath) Then Throw New InvalidDataException("First-use journal cannot replace existing state.")
        WriteInitializationStage(1)
    End Sub
    Private Function ReadInitializationStage() As Integer
        ' The journal is a protected payload under the "initialization" purpose holding a single
        ' Int32. Any value other than 1 or 2 is rejected as corrupt.
        Return VelratoGroupedPersistence.Unprotect(Of Integer)(Paths, "initialization", ReadAllBytesWithTransientRetry(Paths.InitializationPath), Function(r)
            Dim stage = r.ReadInt32() : If stage <> 1 AndAlso stage <> 2 Then Throw New InvalidDataException("Invalid initialization stage.")
            Return stage
        End Function)
    End Function
    Private Sub WriteInitializationStage(ByVal stage As Integer)
        Dim store As New SilaActivationDurableFileStore(Paths.InitializationPath, Nothing)
        store.SaveAndVerify(VelratoGroupedPersistence.Protect(Paths, "initialization", Sub(w) w.Write(stage)))
    End Sub
    Friend Sub SaveIndex(ByVal index As VelratoGroupedAuthorityIndex)
        ' Ordinary saves require a finished initialization, so authority data is never written
        ' while bootstrap is still in progress.
        If ReadInitializationStage() <> 2 Then Throw New InvalidDataException("Authority cannot precede established initialization.")
        SaveIndexCore(index)
    End Sub
    Private Sub SaveIndexCore(ByVal index As VelratoGroupedAuthorityIndex)
        ' The caller's index object is mutated before serialization, so its Generation stays
        ' advanced even if the write below fails.
        index.Generation = checkedIncrement(index.Generation)
        Dim bytes = VelratoGroupedPersistence.Protect(Paths, "authority", Sub(w) WriteIndex(w, index))
        ' The protected bytes are decoded and validated before they reach disk, so an index that
        ' DecodeIndex would reject is never persisted.
        DecodeIndex(bytes)
        IndexStore.SaveAndVerify(bytes)
    End Sub
    ''' <summary>
    ''' Rejects negative values and Long.MaxValue, so the result is always positive. For example, 0
    ''' becomes 1 and 41 becomes 42.
    ''' </summary>
    Friend Shared Function checkedIncrement(ByVal value As Long) As Long
        If value < 0 OrElse value = Long.MaxValue Then Throw New InvalidDataException("Exhausted grouped generation.")
        Return value + 1
    End Function
    ''' <summary>
    ''' The field order here must match DecodeIndex exactly: generation, then the counted denials,
    ''' then the counted scopes, then the counted reset tickets. GUIDs are written as "D"-format
    ''' strings.
    ''' </summary>
    Private Sub WriteIndex(ByVal w As BinaryWriter, ByVal index As VelratoGroupedAuthorityIndex)
        w.Write(index.Generation) : w.Write(index.Denials.Count) : For Each item In index.Denials : VelratoGroupedPersistence.WriteResponse(w, item) : Next
        w.Write(index.Scopes.Count)
        For Each scope In index.Scopes : w.Write(scope.Business.ToString("D")) : w.Write(scope.Code) : w.Write(scope.Agreement) : w.Write(scope.Seat) : w.Write(scope.Generation) : w.Write(scope.DeviceGeneration) : w.Write(scope.RecoveredResetId.ToString("D")) : w.Write(scope.Digest) : VelratoGroupedPersistence.WriteUtc(w, scope.ObservedUtc) : VelratoGroupedPersistence.WriteUtc(w, scope.ServerUtc) : w.Write(scope.AgreementVersion) : w.Write(scope.ProfileVersion) : w.Write(scope.ActivityCode) : Next
        w.Write(index.Resets.Count)
        For Each ticket In index.Resets : VelratoGroupedPersistence.WriteRequest(w, ticket.Request) : w.Write(ticket.ResetId.ToString("D")) : VelratoGroupedPersistence.WriteUtc(w, ticket.BarrierUtc) : w.Write(ticket.IsPending) : Next
    End Sub
    ''' <summary>
    ''' Decodes under the "authority" purpose and enforces the index invariants. Any violation
    ''' throws InvalidDataException instead of returning a partial index.
    ''' </summary>
    Private Function DecodeIndex(ByVal bytes As Byte()) As VelratoGroupedAuthorityIndex
        Return VelratoGroupedPersistence.Unprotect(Of VelratoGroupedAuthorityIndex)(Paths, "authority", bytes, Function(r)
            Dim index As New VelratoGroupedAuthorityIndex() With {.Generation = r.ReadInt64()}
            If index.Generation <= 0 Then Throw New InvalidDataException("Invalid index generation.")
            ' Denials must belong to this app and device and must carry the Denied outcome.
            For i = 1 To VelratoGroupedPersistence.Count(r)
                Dim item = VelratoGroupedPersistence.ReadResponse(r) : ValidateRequest(item.Request) : If item.Outcome <> SilaGroupedOutcome.Denied Then Throw New InvalidDataException("Invalid authority entry.")
                index.Denials.Add(item)
            Next
            For i = 1 To VelratoGroupedPersistence.Count(r)
                ' The scope fields are read in the same order WriteIndex writes them. This
                ' includes the two UTC values, which are read through
                ' VelratoGroupedPersistence.ReadUtc.
                Dim value = New VelratoGroupedWatermark() With {.Business = Guid.Parse(r.ReadString()), .Code = r.ReadString(), .Agreement = r.ReadInt64(), .Seat = r.ReadInt64(), .Generation = r.ReadInt64(), .DeviceGeneration = r.ReadInt64(), .RecoveredResetId = Guid.Parse(r.ReadString()), .Digest = r.ReadString(), .ObservedUtc = VelratoGroupedPersistence.ReadUtc(r), .ServerUtc = VelratoGroupedPersistence.ReadUtc(r), .AgreementVersion = r.ReadInt32(), .ProfileVersion = r.ReadInt32(), .ActivityCode = r.ReadString()}
                ' A scope is accepted only if: building a DeviceLease request reproduces its
                ' stored code unchanged; both generations are positive with DeviceGeneration not
                ' above Generation; the digest is 64 uppercase hex; observed time is not before
                ' server time, and server time is a whole second; both versions are positive; the
                ' activity code is non-blank; and no earlier scope has the same business and code.
                If New VelratoGroupedRequest(SilaGroupedOperation.DeviceLease, Paths.AppCode, value.Code, Paths.DeviceFingerprint, value.Business, 1, value.Agreement, value.Seat, Nothing, Nothing, 0, Guid.Empty, Nothing).ActivationCode <> value.Code OrElse value.Generation <= 0 OrElse value.DeviceGeneration <= 0 OrElse value.DeviceGeneration > value.Generation OrElse Not IsDigest(value.Digest) OrElse value.ObservedUtc < value.ServerUtc OrElse value.ServerUtc.Ticks Mod TimeSpan.TicksPerSecond <> 0 OrElse value.AgreementVersion <= 0 OrElse value.ProfileVersion <= 0 OrElse String.IsNullOrWhiteSpace(value.ActivityCode) OrElse index.Find(value.Business, value.Code) IsNot Nothing Then Throw New InvalidDataException("Invalid scope high-water.")
                index.Scopes.Add(value)
            Next
            For i = 1 To VelratoGroupedPersistence.Count(r)
                ' Reset tickets are read after scopes so that each one can be matched against an
                ' already-decoded scope.
                Dim request = VelratoGroupedPersistence.ReadRequest(r), resetId = Guid.Parse(r.ReadString()), barrier = VelratoGroupedPersistence.ReadUtc(r), pending = r.ReadBoolean() : ValidateRequest(request)
                Dim active = index.Find(request.BusinessId, request.ActivationCode)
                ' Each ticket must be a StopDevice request. It must be the only ticket for its
                ' agreement and seat, and the scope with its business and code must currently hold
                ' that same agreement and seat.
                If request.Operation <> SilaGroupedOperation.StopDevice OrElse index.ResetFor(request.ExpectedAgreementId, request.ExpectedDeviceSeatId) IsNot Nothing OrElse active Is Nothing OrElse active.Agreement <> request.ExpectedAgreementId OrElse active.Seat <> request.ExpectedDeviceSeatId Then Throw New InvalidDataException("Invalid reset history.")
                index.Resets.Add(New VelratoGroupedResetTicket(request, barrier, resetId, pending))
            Next
            For Each ticket In index.Resets
                ' A ticket marked not pending claims the reset was processed. That claim needs a
                ' scope on the same seat whose RecoveredResetId equals the ticket's ResetId and
                ' whose ServerUtc is strictly after the barrier.
                If Not ticket.IsPending AndAlso Not index.Scopes.Exists(Function(x) x.Agreement = ticket.Request.ExpectedAgreementId AndAlso x.Seat = ticket.Request.ExpectedDeviceSeatId AndAlso x.RecoveredResetId = ticket.ResetId AndAlso x.ServerUtc > ticket.BarrierUtc) Then Throw New InvalidDataException("Recovered seat reset lacks a fresh scope watermark.")
            Next
            Return index
        End Function)
    End Function
    ''' <summary>
    ''' Matches Digest's output exactly: 64 characters of 0-9 or uppercase A-F. Lowercase hex is
    ''' rejected.
    ''' </summary>
    Private Shared Function IsDigest(ByVal value As String) As Boolean
        If value Is Nothing OrElse value.Length <> 64 Then Return False
        For Each c In value
            If Not ((c >= "0"c AndAlso c <= "9"c) OrElse (c >= "A"c AndAlso c <= "F"c)) Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' Every stored request must carry this store's app code and device fingerprint, so state
    ''' copied from another app or device fails to decode.
    ''' </summary>
    Private Sub ValidateRequest(ByVal request As VelratoGroupedRequest)
        If request.AppCode <> Paths.AppCode OrElse request.DeviceFingerprint <> Paths.DeviceFingerprint Then Throw New InvalidDataException("Index identity mismatch.")
    End Sub
    ''' <summary>
    ''' Returns Nothing when the index has no watermark for the scope, or when the store yields no
    ''' bytes. Otherwise it returns the snapshot decoded against the context.
    ''' </summary>
    Friend Function LoadSnapshot(ByVal context As VelratoGroupedContext, ByVal mark As VelratoGroupedWatermark) As VelratoGroupedSnapshot
        If mark Is Nothing Then Return Nothing
        Dim migrated As Boolean = False
        ' Candidates are accepted through ValidSnapshot against the watermark and ranked by their
        ' decoded Generation.
        Dim bytes = New SilaActivationDurableFileStore(context.SnapshotPath, Nothing).LoadWithLegacyMigration(Function(item) ValidSnapshot(item, context, mark), Function(item) DecodeSnapshot(item, context).Generation, Nothing, Nothing, migrated)
        If bytes Is Nothing Then Return Nothing
        Return DecodeSnapshot(bytes, context)
    End Function
    ''' <summary>
    ''' Binds the bytes to the index watermark by digest and by every recorded field. The snapshot's
    ''' observed time may be earlier than, but not later than, the watermark's. Malformed bytes
    ''' throw from DecodeSnapshot rather than returning False.
    ''' </summary>
    Private Function ValidSnapshot(ByVal bytes As Byte(), ByVal context As VelratoGroupedContext, ByVal mark As VelratoGroupedWatermark) As Boolean
        Dim state = DecodeSnapshot(bytes, context)
        Return Digest(bytes) = mark.Digest AndAlso state.Generation = mark.Generation AndAlso state.DeviceGeneration = mark.DeviceGeneration AndAlso state.RecoveredResetId = mark.RecoveredResetId AndAlso state.ObservedUtc <= mark.ObservedUtc AndAlso state.Device.AgreementId = mark.Agreement AndAlso state.Device.DeviceSeatId = mark.Seat AndAlso state.Device.ServerUtc.Value = mark.ServerUtc AndAlso state.Device.DeviceTerms.AgreementVersion = mark.AgreementVersion AndAlso state.Device.DeviceTerms.ProfileVersion = mark.ProfileVersion AndAlso state.Device.DeviceTerms.ActivityCode = mark.ActivityCode
    End Function
    ''' <summary>
    ''' Decodes under the "scope" purpose. The device lease must match the context's business and
    ''' activation code. When context.AgreementId is positive, its agreement and seat must match as
    ''' well.
    ''' </summary>
    Private Function DecodeSnapshot(ByVal bytes As Byte(), ByVal context As VelratoGroupedContext) As VelratoGroupedSnapshot
        Return VelratoGroupedPersistence.Unprotect(Of VelratoGroupedSnapshot)(Paths, "scope", bytes, Function(r)
            Dim value = New VelratoGroupedSnapshot() With {.Generation = r.ReadInt64(), .DeviceGeneration = r.ReadInt64(), .RecoveredResetId = Guid.Parse(r.ReadString()), .ObservedUtc = VelratoGroupedPersistence.ReadUtc(r), .Device = VelratoGroupedPersistence.ReadResponse(r)} : ValidateRequest(value.Device.Request)
            With value.Device
                If value.Generation <= 0 OrElse value.DeviceGeneration <= 0 OrElse value.DeviceGeneration > value.Generation OrElse .Outcome <> SilaGroupedOutcome.DeviceLease OrElse .Request.BusinessId <> context.BusinessId OrElse .Request.ActivationCode <> context.ActivationCode OrElse value.ObservedUtc < .ServerUtc.Value OrElse (context.AgreementId > 0 AndAlso (.AgreementId <> context.AgreementId OrElse .DeviceSeatId <> context.DeviceSeatId)) Then Throw New InvalidDataException("Scoped snapshot identity mismatch.")
                ' Resource entries must be ResourceLease outcomes on the device's agreement and
                ' seat, unique by the "kind:key" string, and not newer on the server than the
                ' snapshot's ObservedUtc.
                Dim keys As New HashSet(Of String)(StringComparer.Ordinal)
                For i = 1 To VelratoGroupedPersistence.Count(r)
                    Dim resource = VelratoGroupedPersistence.ReadResponse(r) : ValidateRequest(resource.Request)
                    If resource.Outcome <> SilaGroupedOutcome.ResourceLease OrElse resource.AgreementId <> .AgreementId OrElse resource.DeviceSeatId <> .DeviceSeatId OrElse resource.Request.BusinessId <> context.BusinessId OrElse resource.Request.ActivationCode <> context.ActivationCode OrElse Not keys.Add(resource.Request.ResourceKind & ":" & resource.Request.ResourceKey) OrElse resource.ServerUtc.Value > value.ObservedUtc Then Throw New InvalidDataException("Resource snapshot identity mismatch.")
                    value.Resources.Add(resource)
                Next
            End With
            Return value
        End Function)
    End Function
    ''' <summary>
    ''' Returns True only when the retired-scope cleanup queue is empty after this save. The index
    ''' is updated and saved as part of this call.
    ''' </summary>
    Friend Function SaveSnapshot(ByVal context As VelratoGroupedContext, ByVal index As VelratoGroupedAuthorityIndex, ByVal state As VelratoGroupedSnapshot, Optional ByVal supersedeOtherCodes As Boolean = False) As Boolean
        Dim oldScope = index.Find(context.BusinessId, context.ActivationCode)
        ' The new generation is one past the existing scope's, or 1 for a scope the index has not
        ' seen yet.
        state.Generation = checkedIncrement(If(oldScope Is Nothing, 0L, oldScope.Generation))
        ' A DeviceGeneration of zero is taken to mean the device lease is new in this save, so it
        ' takes the scope generation. For example, a first save gets 1/1, while a later save that
        ' keeps DeviceGeneration 3 moves from Generation 7 to 8/3.
        If state.DeviceGeneration = 0 Then state.DeviceGeneration = state.Generation
        Dim bytes = VelratoGroupedPersistence.Protect(Paths, "scope", Sub(w)
                                                                      w.Write(state.Generation) : w.Write(state.DeviceGeneration) : w.Write(state.RecoveredResetId.ToString("D")) : VelratoGroupedPersistence.WriteUtc(w, state.ObservedUtc) : VelratoGroupedPersistence.WriteResponse(w, state.Device) : w.Write(state.Resources.Count)
                                                                      For Each item In state.Resources : VelratoGroupedPersistence.WriteResponse(w, item) : Next
                                                                  End Sub)
        ' The snapshot is validated and written before the index changes. Until SaveIndex
        ' succeeds, the new file's digest differs from the old watermark, and ValidSnapshot
        ' rejects it.
        DecodeSnapshot(bytes, context) : Dim store As New SilaActivationDurableFileStore(context.SnapshotPath, Nothing) : store.SaveAndVerify(bytes)
        Dim device = state.Device
        If oldScope IsNot Nothing Then index.Scopes.Remove(oldScope)
        Dim retiredCodes As New List(Of VelratoGroupedWatermark)()
        ' Other codes of the same business are gathered after the old scope is removed but before
        ' the new watermark is added. The new code is excluded by the filter in either case.
        If supersedeOtherCodes Then retiredCodes = index.Scopes.FindAll(Function(mark) mark.Business = context.BusinessId AndAlso mark.Code <> context.ActivationCode)
        index.Scopes.Add(New VelratoGroupedWatermark() With {.Business = context.BusinessId, .Code = context.ActivationCode, .Agreement = device.AgreementId, .Seat = device.DeviceSeatId, .Generation = state.Generation, .DeviceGeneration = state.DeviceGeneration, .RecoveredResetId = state.RecoveredResetId, .Digest = Digest(bytes), .ObservedUtc = state.ObservedUtc, .ServerUtc = device.ServerUtc.Value, .AgreementVersion = device.DeviceTerms.AgreementVersion, .ProfileVersion = device.DeviceTerms.ProfileVersion, .ActivityCode = device.DeviceTerms.ActivityCode})
        ' Denials are filtered after the new watermark is in index.Scopes and the other codes are
        ' retired, so CanDiscardRecoveredDenial sees the final scope set.
        If supersedeOtherCodes Then RetireScopes(index, retiredCodes) : index.Denials.RemoveAll(Function(denial) CanDiscardRecoveredDenial(index, device, denial))
        SaveIndex(index)
        Return RetryRetiredCleanup(index)
    End Function
    ''' <summary>
    ''' Removes the retired watermarks from the in-memory index, queues their (business, code) pairs
    ''' without duplicates, and rebinds or drops reset tickets whose scope changed. The queue is
    ''' persisted here, but the index is not.
    ''' </summary>
    Friend Sub RetireScopes(ByVal index As VelratoGroupedAuthorityIndex, ByVal retired As List(Of VelratoGroupedWatermark))
        Dim cleanup = ReadRetiredCleanup()
        For Each item In retired
            If Not cleanup.Exists(Function(x) x.Key = item.Business AndAlso x.Value = item.Code) Then cleanup.Add(New KeyValuePair(Of Guid, String)(item.Business, item.Code))
            index.Scopes.Remove(item)
        Next
        ' Iterates over a copy because tickets are removed from and added to index.Resets inside
        ' the loop.
        For Each reset As VelratoGroupedResetTicket In New List(Of VelratoGroupedResetTicket)(index.Resets)
            Dim activeScope = index.Find(reset.Request.BusinessId, reset.Request.ActivationCode)
            If activeScope Is Nothing OrElse activeScope.Agreement <> reset.Request.ExpectedAgreementId OrElse activeScope.Seat <> reset.Request.ExpectedDeviceSeatId Then
                ' When the ticket's own scope is gone or has moved to another seat, any remaining
                ' scope on the same agreement and seat inherits the reset.
                Dim seatScope = index.Scopes.Find(Function(mark) mark.Agreement = reset.Request.ExpectedAgreementId AndAlso mark.Seat = reset.Request.ExpectedDeviceSeatId)
                index.Resets.Remove(reset)
                If seatScope IsNot Nothing Then
                    Dim replayedRequest = New VelratoGroupedRequest(SilaGroupedOperation.StopDevice, Paths.AppCode, seatScope.Code, Paths.DeviceFingerprint, seatScope.Business, reset.Request.Epoch, seatScope.Agreement, seatScope.Seat, Nothing, Nothing, 0, Guid.Empty, Nothing)
                    Dim processed = index.Scopes.Exists(Function(mark) mark.Agreement = seatScope.Agreement AndAlso mark.Seat = seatScope.Seat AndAlso mark.RecoveredResetId = reset.ResetId AndAlso mark.ServerUtc > reset.BarrierUtc)
                    ' The replayed ticket keeps the epoch, barrier and reset id. It becomes not
                    ' pending only if it was not pending already and a scope already shows a fresh
                    ' watermark for this reset, which keeps DecodeIndex's completed-ticket rule
                    ' satisfied.
                    index.Resets.Add(New VelratoGroupedResetTicket(replayedRequest, reset.BarrierUtc, reset.ResetId, reset.IsPending OrElse Not processed))
                End If
            End If
        Next
        ' The queue is saved before the caller saves the index. If that index save fails, the
        ' queued scopes still exist in the index, and RetryRetiredCleanup leaves them alone.
        SaveRetiredCleanup(cleanup)
    End Sub
    Private ReadOnly Property CleanupPath() As String
        Get
            Return Path.Combine(Paths.ApplicationDirectory, "retired-scopes.data")
        End Get
    End Property
    ''' <summary>
    ''' A missing file yields an empty queue. Any read or decode failure is logged and also yields
    ''' an empty queue, so the next SaveRetiredCleanup rewrites the file with only the pairs queued
    ''' from then on.
    ''' </summary>
    Private Function ReadRetiredCleanup() As List(Of KeyValuePair(Of Guid, String))
        If Not File.Exists(CleanupPath) Then Return New List(Of KeyValuePair(Of Guid, String))()
        Try
            Return VelratoGroupedPersistence.Unprotect(Of List(Of KeyValuePair(Of Guid, String)))(Paths, "retired-scopes", File.ReadAllBytes(CleanupPath), Function(reader) As List(Of KeyValuePair(Of Guid, String))
                                                                                                                                                               Dim result As New List(Of KeyValuePair(Of Guid, String))()
                                                                                                                                                               For i = 1 To VelratoGroupedPersistence.Count(reader)
                                                                                                                                                                   Dim business = Guid.Parse(reader.ReadString()), code = reader.ReadString()
                                                                                                                                                                   ' A Describe request is built only to check that the
                                                                                                                                                                   ' stored code is unchanged by request construction.
                                                                                                                                                                   ' Entries with an empty business GUID are rejected
                                                                                                                                                                   ' too.
                                                                                                                                                                   Dim request = New VelratoGroupedRequest(SilaGroupedOperation.Describe, Paths.AppCode, code, Nothing, Guid.Empty, 1, 0, 0, Nothing, Nothing, 0, Guid.Empty, Nothing)
                                                                                                                                                                   If business = Guid.Empty OrElse request.ActivationCode <> code Then Throw New InvalidDataException("Invalid retired scope.")
                                                                                                                                                                   result.Add(New KeyValuePair(Of Guid, String)(business, code))
                                                                                                                                                               Next
                                                                                                                                                               Return result
                                                                                                                                                           End Function)
        Catch ex As Exception
            VelratoActivationLog.Note("Grouped", "Cleanup", "CLEANUP_QUEUE_UNAVAILABLE", "error=" & ex.GetType().Name)
            Return New List(Of KeyValuePair(Of Guid, String))()
        End Try
    End Function
    Private Sub SaveRetiredCleanup(ByVal items As List(Of KeyValuePair(Of Guid, String)))
        Dim bytes = VelratoGroupedPersistence.Protect(Paths, "retired-scopes", Sub(writer)
                                                                               writer.Write(items.Count)
                                                                               For Each item In items : writer.Write(item.Key.ToString("D")) : writer.Write(item.Value) : Next
                                                                           End Sub)
        Dim store As New SilaActivationDurableFileStore(CleanupPath, Nothing) : store.SaveAndVerify(bytes)
    End Sub
    ''' <summary>
    ''' Deletes snapshot files for queued scopes that are no longer in the index and keeps the rest
    ''' for a later call. It returns True when the queue ends up empty, and False on any failure.
    ''' </summary>
    Friend Function RetryRetiredCleanup(ByVal index As VelratoGroupedAuthorityIndex) As Boolean
        Try
            Dim cleanup = ReadRetiredCleanup()
            ' An empty queue returns immediately, without rewriting the cleanup file.
            If cleanup.Count = 0 Then Return True
            Dim remaining As New List(Of KeyValuePair(Of Guid, String))()
            For Each item In cleanup
                ' A queued scope that is still present has either been re-created or belongs to an
                ' index save that never landed, so its snapshot must survive.
                If index.Find(item.Key, item.Value) IsNot Nothing Then
                    remaining.Add(item)
                Else
                    Try
                        Dim snapshotPath = Paths.SnapshotPath(item.Key, item.Value)
                        Dim store As New SilaActivationDurableFileStore(snapshotPath, Nothing)
                        ' The snapshot and its .lkg copy are deleted under the store's lock.
                        ' File.Delete does not fail for a missing file in an existing directory,
                        ' so repeating the pass is harmless.
                        store.ExecuteWithLock(Function()
                                                  File.Delete(snapshotPath)
                                                  File.Delete(snapshotPath & ".lkg")
                                                  Return True
                                              End Function)
                    Catch ex As Exception
                        remaining.Add(item)
                        VelratoActivationLog.Note("Grouped", "Cleanup", "OLD_SCOPE_CLEANUP_PENDING", "error=" & ex.GetType().Name)
                    End Try
                End If
            Next
            SaveRetiredCleanup(remaining)
            Return remaining.Count = 0
        Catch ex As Exception
            VelratoActivationLog.Note("Grouped", "Cleanup", "OLD_SCOPE_CLEANUP_PENDING", "error=" & ex.GetType().Name)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Allows a denial to be dropped only if the policy says the lease recovers from it and no
    ''' other scope it affects remains. A scope is affected if it has the denial's agreement, and
    ''' also the same business for Business denials or the same seat for Device denials.
    ''' </summary>
    Private Shared Function CanDiscardRecoveredDenial(ByVal index As VelratoGroupedAuthorityIndex, ByVal lease As VelratoGroupedResponse, ByVal denial As VelratoGroupedResponse) As Boolean
        If Not VelratoGroupedPolicy.CanDeviceLeaseRecover(lease, denial) Then
            Return False
        End If

        For Each scope In index.Scopes
            If scope.Agreement <> denial.AgreementId Then
                Continue For
            End If

            If denial.Scope = SilaGroupedDenialScope.Business AndAlso scope.Business <> denial.Request.BusinessId Then
                Continue For
            End If

            If denial.Scope = SilaGroupedDenialScope.Device AndAlso scope.Seat <> denial.DeviceSeatId Then
                Continue For
            End If

            ' The leased scope itself does not block the discard, provided its ServerUtc is
            ' strictly after the denial's. For example, a lease at 10:05 clears a 10:00 denial,
            ' but any other affected scope keeps it.
            If scope.Seat = lease.DeviceSeatId AndAlso scope.Code = lease.Request.ActivationCode AndAlso scope.ServerUtc > denial.ServerUtc.Value Then
                Continue For
            End If

            Return False
        Next

        ' This is also reached when no scope is affected at all.
        Return True
    End Function
    ''' <summary>
    ''' SHA-256 formatted as uppercase hex with the separators removed, which is exactly the
    ''' 64-character form that IsDigest accepts.
    ''' </summary>
    Friend Shared Function Digest(ByVal bytes As Byte()) As String
        Using sha As SHA256 = SHA256.Create() : Return BitConverter.ToString(sha.ComputeHash(bytes)).Replace("-", "") : End Using
    End Function
    ''' <summary>
    ''' Deletes the snapshot and .lkg files of every scope on the given agreement and seat, under
    ''' each store's lock. The index itself is not changed.
    ''' </summary>
    Friend Sub PurgeSeat(ByVal index As VelratoGroupedAuthorityIndex, ByVal agreement As Long, ByVal seat As Long)
        Dim failure As Exception = Nothing
        For Each mark In index.Scopes
            If mark.Agreement = agreement AndAlso mark.Seat = seat Then
                Dim snapshotPath = Paths.SnapshotPath(mark.Business, mark.Code)
                Dim store As New SilaActivationDurableFileStore(snapshotPath, Nothing)
                store.ExecuteWithLock(Function()
                                          For Each item In New String() {snapshotPath, snapshotPath & ".lkg"}
                                              Try
                                                  File.Delete(item)
                                              Catch ex As Exception
                                                  ' Deletion keeps going past failures so that every
                                                  ' file gets an attempt. Only the most recent
                                                  ' exception is kept.
                                                  failure = ex
                                              End Try
                                          Next
                                          Return True
                                      End Function)
            End If
        Next
        ' Raised only after all deletions have been tried, wrapping the last failure so the caller
        ' knows to retry.
        If failure IsNot Nothing Then Throw New IOException("Reset barrier persisted; some exact scoped artifacts require deletion retry.", failure)
    End Sub
End Class
