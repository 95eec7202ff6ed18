' Runs the licence-activation steps and reads advertisements from the online server. Each small
' class in the module holds a call's arguments as fields, and its Run method makes that call,
' returning a result or a fixed True. Replacing an activation code flows from a
' SilaActivationReplacementPlan through the replacement operation, which fills a
' SilaActivationReplacementResult and returns the journal's updated intent. AdRepository reads the
' active or a chosen ad from the online connection into AdInfo. When the stored procedure or its
' table is not found, it falls back to a direct query on the ads table.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.Json.Serialization
Imports DorteNex
Imports ZaldaTor

Partial Public Module SilaActivationRuntime

    Partial Friend NotInheritable Class dte
        Public plan As SilaActivationReplacementPlan
        Public intent As VelratoActivationReplacementIntent
        Public result As SilaActivationReplacementResult
        Public previousCode As String
        Public replacementOperation As Func(Of VelratoActivationReplacementIntent)

        ''' <summary>
        ''' Builds the replacement operation only when none was assigned beforehand, so a preset
        ''' delegate is used as is. Either way the delegate is passed to
        ''' JsonActivationHelper.WithActivationStoreLock, and whatever intent that returns is the
        ''' result of Run.
        ''' </summary>
        Friend Function Run() As VelratoActivationReplacementIntent
            If replacementOperation Is Nothing Then
                replacementOperation = Function()
                                           ' Stops before any server call if the session has moved
                                           ' on from the discovered licence work, so an old plan
                                           ' cannot activate over a newer state.
                                           If Not LicenseSession.IsCurrent(plan.Discovery.Work) Then Throw New InvalidOperationException("STALE_CONTEXT")
                                           Dim replacementState As VelratoClientLicenseState = Nothing
                                           Dim currentFingerprint As String = GetCurrentDeviceFingerprint()
                                           Dim activationService As New VelratoModernActivationService(GetActivationConnectionString(8), 8)
                                           ' A False return here means the modern service could
                                           ' not complete the call at all. That case is reported
                                           ' as needing an update, and the intent is returned
                                           ' without being marked accepted.
                                           If Not activationService.TryActivate(LicenseSession.ReplacementPaths.AppCode, intent.Code, currentFingerprint, Environment.MachineName, Application.ProductVersion, plan.Discovery.Password, replacementState, intent.RequestId, intent.PreviousCode, intent.BusinessId) Then
                                               result.Status = "REPLACEMENT_CENTER_UPDATE_REQUIRED"
                                               Return intent
                                           End If
                                           ' All four checks must pass before anything is saved. A
                                           ' reply that succeeded but is not a trustworthy active
                                           ' snapshot, or has any other authority kind, is treated
                                           ' as a rejection.
                                           If replacementState Is Nothing OrElse Not replacementState.IsSuccessful OrElse Not replacementState.IsTrustworthyActiveSnapshot OrElse replacementState.AuthorityDecision.Kind <> SilaLicenseAuthorityKind.Active Then
                                               ' Status carries the server's own result code, or
                                               ' "INVALID_RESPONSE" when no state came back.
                                               result.Status = If(replacementState Is Nothing, "INVALID_RESPONSE", replacementState.ResultCode)
                                               Return intent
                                           End If
                                           ' ServerAccepted is set before the journal and local
                                           ' saves. If a later step throws, the caller still sees
                                           ' that the server took the new code even though Allowed
                                           ' stays False.
                                           result.ServerAccepted = True
                                           ' MarkAccepted returns a new intent, and it is written
                                           ' back to the field so the accepted version is what Run
                                           ' returns.
                                           intent = plan.Journal.MarkAccepted(intent)
                                           SaveModernLicenseStateCore(replacementState, intent.Code, previousCode, currentFingerprint, True, True)
                                           If plan.Discovery.Work.Route = SilaLicenseRoute.Grouped Then
                                               ' On the grouped route the previous business must be
                                               ' released before the saved replacement is accepted.
                                               ' A Nothing owner aborts with
                                               ' "REPLACEMENT_ASSOCIATION_PENDING", leaving the
                                               ' store's acceptance step undone.
                                               Dim releasedOwner As SilaLicenseWork = LicenseSession.ReleaseGroupedCompany(plan.Discovery, intent.PreviousBusinessId, AddressOf VelratoCompanyBusinessRegistry.ReleaseGroupedBusiness, True)
                                               If releasedOwner Is Nothing Then Throw New InvalidOperationException("REPLACEMENT_ASSOCIATION_PENDING")
                                               JsonActivationHelper.CreateResetStore().AcceptSavedReplacement()
                                           Else
                                               JsonActivationHelper.CreateResetStore().AcceptSavedReplacement()
                                           End If
                                           result.Allowed = True
                                           result.Status = "OK"
                                           Return intent
                                       End Function
            End If
            Return JsonActivationHelper.WithActivationStoreLock(replacementOperation)
        End Function
    End Class

    Friend NotInheritable Class dtf
        Public groupedCoordinator As SilaGroupedCoordinator
        Public businessId As Guid
        Public intent As VelratoActivationReplacementIntent
        Public paths As VelratoGroupedPaths

        ''' <summary>
        ''' Asks the grouped activation service for a device lease tied to the replacement intent,
        ''' and commits the answer through the coordinator.
        ''' </summary>
        Friend Function Run() As Boolean
            ' The context is chosen under the label "replacement-related" with a fresh GUID for
            ' this call, and its Epoch is sent with the request below.
            Dim context As VelratoGroupedContext = groupedCoordinator.SelectContext("replacement-related", Guid.NewGuid(), businessId, True, intent.Code, 0L, 0L)
            Dim deviceLeaseRequestId As Guid
            Using sha As SHA256 = SHA256.Create()
                ' The lease request id is derived, not random, so retrying the same intent for the
                ' same business sends the same id. The two GUIDs in "N" form give 64 hex
                ' characters, which become 64 UTF-8 bytes. Their 32-byte SHA-256 hash is cut to
                ' its first 16 bytes, which form the Guid.
                Dim material As Byte() = Encoding.UTF8.GetBytes(intent.RequestId.ToString("N") & businessId.ToString("N"))
                Dim hash As Byte() = sha.ComputeHash(material)
                Dim identifier As Byte() = New Byte(15) {}
                Array.Copy(hash, identifier, identifier.Length)
                deviceLeaseRequestId = New Guid(identifier)
            End Using
            Dim request As New VelratoGroupedRequest(SilaGroupedOperation.Activate, paths.AppCode, intent.Code, paths.DeviceFingerprint, businessId, context.Epoch, 0L, 0L, Nothing, Nothing, 0L, deviceLeaseRequestId, intent.PreviousCode)
            Dim response As VelratoGroupedResponse = New VelratoGroupedActivationService(GetActivationConnectionString(8), 8).Execute(request, Nothing, Nothing, Nothing)
            ' Any outcome other than DeviceLease returns False without touching the coordinator.
            If response.Outcome <> SilaGroupedOutcome.DeviceLease Then Return False
            ' The coordinator decides the final answer; Run only reports its Allowed flag.
            Return groupedCoordinator.Commit(context, response, Nothing).Allowed
        End Function
    End Class

    Friend NotInheritable Class dtg
        Public operation As System.Action
        Friend Function Run() As Boolean
            ' Always returns True once the action finishes, so a failure surfaces only as an
            ' exception from the transaction call.
            ExecuteActivationReplacementTransactionLegacy(operation)
            Return True
        End Function
    End Class

    Friend NotInheritable Class dth
        Public preserveCurrentRecordOnFailure As Boolean
        Friend Function Run() As Boolean
            Return LoadLocalLicenseLegacy(preserveCurrentRecordOnFailure)
        End Function
    End Class

    Friend NotInheritable Class dti
        Public showFailureDialog As Boolean
        Public recordClockCheckpoint As Boolean
        ''' <summary>
        ''' Wraps local licence initialization and adjusts the result before returning it. The
        ''' adjustment order matters: the clone-mark check replaces the whole result, and
        ''' LicenseWork is set last so it applies to whichever result survives.
        ''' </summary>
        Friend Function Run() As SilaLocalLicenseInitializationResult
            Dim initialization As SilaLocalLicenseInitializationResult = EnsureLocalLicenseInitializedLegacy(showFailureDialog)
            ' The clock checkpoint is recorded only after a successful initialization, and only
            ' when the caller asks for it.
            If recordClockCheckpoint AndAlso initialization.Status = SilaLocalLicenseInitializationStatus.Initialized Then RecordLicenseClockCheckpointLegacy()
            ' Load failures and an unavailable device are marked transient so callers can retry
            ' later instead of treating them as final.
            If initialization.Status = SilaLocalLicenseInitializationStatus.LoadFailed OrElse initialization.Status = SilaLocalLicenseInitializationStatus.DeviceUnavailable Then
                initialization.IsTransient = True
                initialization.Caption = "بيانات التفعيل"
            End If
            ' An otherwise initialized licence whose saved state is older than the clone mark is
            ' downgraded to DeviceVerificationRequired. It is non-transient, and its message says
            ' the activation is kept but an online identity check is needed.
            If initialization.Status = SilaLocalLicenseInitializationStatus.Initialized AndAlso SavedActivationStatePrecedesCloneMark() Then
                initialization = SilaLocalLicenseInitializationResult.FromStatus(SilaLocalLicenseInitializationStatus.DeviceVerificationRequired, "يلزم الاتصال بالإنترنت للتحقق من هوية هذا الجهاز. التفعيل محفوظ.")
                initialization.IsTransient = False
            End If
            initialization.LicenseWork = CaptureLicenseWork()
            Return initialization
        End Function
    End Class

    Friend NotInheritable Class dtj
        Public mode As SilaLicenseRefreshMode
        Public timeoutSeconds As Integer
        Friend Function Run() As SilaLicenseRefreshResult
            Return TryRefreshLicenseOnlineLegacy(mode, timeoutSeconds)
        End Function
    End Class

    Friend NotInheritable Class dtk
        Public operation As System.Action
        Friend Function Run() As Boolean
            ExecuteActivationReplacementTransactionLegacy(operation)
            Return True
        End Function
    End Class

    Friend NotInheritable Class dtl
        Public state As VelratoClientLicenseState
        Public activationCode As String
        Public ownerPhone As String
        Public deviceFingerprint As String
        Public refreshRequired As Boolean
        Friend Function Run() As Boolean
            ' Always returns True after saving; errors from the save propagate as exceptions.
            SaveModernLicenseStateLegacy(state, activationCode, ownerPhone, deviceFingerprint, refreshRequired)
            Return True
        End Function
    End Class

    Friend NotInheritable Class dtm
        Public trustedNowUtc As Date?
        Friend Function Run() As LicenseRuntimeDecision
            Return EvaluateLocalLicenseLegacy(trustedNowUtc)
        End Function
    End Class

    Friend NotInheritable Class dtn
        Public staleAtUtc As Date

        ''' <summary>
        ''' Copies staleAtUtc from another instance; passing Nothing leaves it at the default Date.
        ''' </summary>
        Public Sub New(ByVal other As dtn)
            If other IsNot Nothing Then
                staleAtUtc = other.staleAtUtc
            End If
        End Sub

        Friend Function Run() As Boolean
            ' Passes Nothing as the set of codes to preserve, unlike the variant below that
            ' supplies one.
            Return JsonActivationHelper.CreateResetStore().ClearStaleMarkers(staleAtUtc, Nothing)
        End Function
    End Class

    Friend NotInheritable Class dto
        Public activationCodesToPreserve As HashSet(Of String)
        Public staleMarkers As dtn

        ''' <summary>
        ''' Copies only the preserve set from another instance; staleMarkers must be assigned
        ''' separately before Run reads it.
        ''' </summary>
        Public Sub New(ByVal other As dto)
            If other IsNot Nothing Then
                activationCodesToPreserve = other.activationCodesToPreserve
            End If
        End Sub

        Friend Function Run() As Boolean
            Return JsonActivationHelper.CreateResetStore().ClearStaleMarkers(staleMarkers.staleAtUtc, activationCodesToPreserve)
        End Function
    End Class

    Friend NotInheritable Class dtp
        Public work As SilaLicenseWork
        ''' <summary>
        ''' Rechecks this device's identity against the saved activation code. It falls back to the
        ''' legacy refresh when there is no usable saved code or the modern call fails outright.
        ''' </summary>
        Friend Function Run() As SilaLicenseRefreshResult
            Dim result As SilaLicenseRefreshResult
            ' An unfinished local reset blocks the refresh entirely and returns Inconclusive
            ' without contacting the server.
            If JsonActivationHelper.CreateResetStore().IsPending Then
                result = SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Inconclusive, "يوجد إلغاء محلي غير مكتمل. افتح «بيانات التفعيل» لاستكماله ثم فعّل الجهاز.", False, Nothing)
            Else
                Dim savedActivationData As LicenseJsonData = JsonActivationHelper.LoadForConfirmedReset()
                ' Without a saved activation code there is nothing for the modern refresh to send,
                ' so the legacy refresh runs in Manual mode.
                If savedActivationData Is Nothing OrElse String.IsNullOrWhiteSpace(savedActivationData.System_ACTIVATION) Then
                    result = TryRefreshLicenseOnlineLegacy(SilaLicenseRefreshMode.Manual, 8)
                Else
                    Dim activationService As New VelratoModernActivationService(GetActivationConnectionString(8), 8)
                    Dim refreshedState As VelratoClientLicenseState = Nothing
                    Dim currentFingerprint As String = GetCurrentDeviceFingerprint()
                    Dim refreshed As Boolean = activationService.TryRefresh(System.Convert.ToString(My.Settings.ApplicationName_).Trim(), savedActivationData.System_ACTIVATION, currentFingerprint, TelvaBexModule.TelvaBexVersion, refreshedState)
                    ' Uses the same four acceptance checks as activation. Only then is the
                    ' refreshed state saved with refreshRequired True and the identity registered
                    ' under the saved owner value.
                    If refreshed AndAlso refreshedState IsNot Nothing AndAlso refreshedState.IsSuccessful AndAlso refreshedState.IsTrustworthyActiveSnapshot AndAlso refreshedState.AuthorityDecision.Kind = SilaLicenseAuthorityKind.Active Then
                        SaveModernLicenseStateLegacy(refreshedState, savedActivationData.System_ACTIVATION, savedActivationData.System_onwer, currentFingerprint, True)
                        activationService.TryRegisterActivationIdentity(System.Convert.ToString(My.Settings.ApplicationName_).Trim(), savedActivationData.System_ACTIVATION, currentFingerprint, savedActivationData.System_onwer)
                        result = SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Success, "تم التحقق من هوية الجهاز.", False, refreshedState.AuthorityDecision)
                    ElseIf Not refreshed Then
                        result = TryRefreshLicenseOnlineLegacy(SilaLicenseRefreshMode.Manual, 8)
                    Else
                        ' A rejection keeps the saved activation untouched and reports
                        ' Inconclusive, with a message mapped from the server's result code, or a
                        ' generic one when no state came back.
                        result = SilaLicenseRefreshResult.FromStatus(SilaLicenseRefreshStatus.Inconclusive, If(refreshedState Is Nothing, "تعذر التحقق من الجهاز؛ التفعيل محفوظ.", VelratoClientLicenseState.GetArabicResultMessage(refreshedState.ResultCode)), False, Nothing)
                    End If
                End If
            End If
            ' Every branch, including the legacy fallbacks, gets the caller's licence work
            ' attached.
            result.LicenseWork = work
            Return result
        End Function
    End Class

    Friend NotInheritable Class dtq
        Public preserveCurrentRecordOnFailure As Boolean
        Friend Function Run() As Boolean
            ' Takes the shared local licence lock so this load cannot interleave with other
            ' holders of LocalLicenseLock, and passes False as the second argument of the core
            ' load.
            Dim loadLock As Object = LocalLicenseLock
            SyncLock loadLock
                Return LoadLocalLicenseCore(preserveCurrentRecordOnFailure, False)
            End SyncLock
        End Function
    End Class

End Module

''' <summary>
''' Carries what the replacement needs: the discovered licence work and password, the journal that
''' records intents, and the previous code and business.
''' </summary>
Public NotInheritable Class SilaActivationReplacementPlan
    Friend Discovery As SilaLicenseDiscovery
    Friend Journal As VelratoActivationReplacementJournal
    Friend PreviousCode As String
    Friend PreviousBusiness As Guid
    Friend Related As New List(Of Guid)
    Friend Existing As VelratoActivationReplacementIntent
    Public BusinessId As Guid
    Public Preflight As VelratoActivationReplacementPreflight
    Public NeedsConfirmation As Boolean
End Class

''' <summary>
''' Filled in by the replacement operation. Status ends as "OK",
''' "REPLACEMENT_CENTER_UPDATE_REQUIRED", "INVALID_RESPONSE" or the server's result code, and
''' Allowed becomes True only together with "OK".
''' </summary>
Public NotInheritable Class SilaActivationReplacementResult
    Public Allowed As Boolean
    Public ServerAccepted As Boolean
    Public CleanupPending As Boolean
    Public Status As String
    Public Failure As Exception
    Public Work As SilaLicenseWork
End Class

Public Class AdInfo
    Public Property AdID As Integer
    Public Property AdTitle As String
    Public Property AdUrl As String
    Public Property ShowPerDay As Integer
    Public Property Active As Boolean
    Public Property ActiveDays As Integer
    Public Property AdType As String
    Public Property StartDay As Date?
    Public Property EndDay As Date?
    Public Property AdText As String
    ''' <summary>
    ''' The image itself is skipped by JSON serialization; AdImagePath holds the locally saved copy
    ''' of the same bytes instead.
    ''' </summary>
    <JsonIgnore>
    Public Property AdImage As Image
    Public Property AdImagePath As String
End Class

Public Class AdRepository
    ''' <summary>
    ''' Returns the AdID of the first row the procedure yields for this application, or Nothing when
    ''' there is no row or any query fails. The shared online connection must already be open for
    ''' ExecuteReader to succeed, and a closed one ends in the general catch.
    ''' </summary>
    Public Shared Function GetActiveAdID() As Integer?
        Try
            Using cmd As New SqlCommand("mkt.usp_GetActiveAd", Sec_Ref.OnlineServerConn)
                cmd.CommandType = CommandType.StoredProcedure
                cmd.Parameters.Add("@AppCode", SqlDbType.NVarChar, 50).Value = My.Settings.ApplicationName_
                Using reader = cmd.ExecuteReader()
                    If reader.Read() Then
                        Return Convert.ToInt32(reader("AdID"))
                    End If
                End Using
            End Using
            Return Nothing
        Catch ex As SqlException When ex.Number = 2812 OrElse ex.Number = 208
            ' This will only run if the proc or table is missing, and then fallback:
            Try
                ' The fallback ignores the application code and takes any active row. Errors in it
                ' are swallowed and also give Nothing.
                Dim result As Object = New SqlCommand("SELECT TOP 1 AdID FROM AdS WHERE Active = 1", Sec_Ref.OnlineServerConn).ExecuteScalar()
                If result IsNot Nothing AndAlso Not Convert.IsDBNull(result) Then
                    Return Convert.ToInt32(result)
                End If
            Catch ex2 As Exception
            End Try
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as GetActiveAdID but maps the full row. Any column that ReadAdFromReader expects
    ''' and the row lacks throws, and the catch turns that into Nothing.
    ''' </summary>
    Public Shared Function GetActiveAd() As AdInfo
        Try
            Using cmd As New SqlCommand("mkt.usp_GetActiveAd", Sec_Ref.OnlineServerConn)
                cmd.CommandType = CommandType.StoredProcedure
                cmd.Parameters.Add("@AppCode", SqlDbType.NVarChar, 50).Value = My.Settings.ApplicationName_
                Using reader = cmd.ExecuteReader()
                    If reader.Read() Then
                        Return ReadAdFromReader(reader, True)
                    End If
                End Using
            End Using
            Return Nothing
        Catch ex As SqlException When ex.Number = 2812 OrElse ex.Number = 208
            Try
                ' SELECT * must return every column ReadAdFromReader reads, including
                ' AdNotification and AdImage.
                Dim cmd2 As New SqlCommand("SELECT TOP 1 * FROM AdS WHERE  Active = 1", Sec_Ref.OnlineServerConn)
                Using reader2 = cmd2.ExecuteReader()
                    If reader2.Read() Then
                        Return ReadAdFromReader(reader2, True)
                    End If
                End Using
            Catch ex2 As Exception
            End Try
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Looks up one ad by id with a parameterized query. Both a missing row and any error give
    ''' Nothing, so callers cannot tell them apart.
    ''' </summary>
    Public Shared Function GetAdByID(ByVal adID As Integer) As AdInfo
        Try
            Dim cmd As New SqlCommand("SELECT * FROM Ads WHERE AdID = @id", Sec_Ref.OnlineServerConn)
            cmd.Parameters.AddWithValue("@id", adID)
            Using reader = cmd.ExecuteReader()
                If reader.Read() Then
                    Return ReadAdFromReader(reader, False)
                End If
            End Using
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps the current row to AdInfo. AdUrl and AdNotification map nulls to empty strings, and the
    ''' date columns map nulls to Nothing. A null in ShowPerDay, ActiveDays, AdID or Active makes
    ''' Convert throw, and the calling method's catch then returns Nothing.
    ''' </summary>
    Private Shared Function ReadAdFromReader(ByVal reader As SqlDataReader,
                                         ByVal isNotificationTable As Boolean) As AdInfo

        Dim ad As New AdInfo()
        ad.AdID = Convert.ToInt32(reader("AdID"))
        ' DBNull.ToString gives an empty string, so null titles and types come through as "".
        ad.AdTitle = reader("AdTitle").ToString()
        ad.AdUrl = If(IsDBNull(reader("AdUrl")), "", reader("AdUrl").ToString())
        ad.ShowPerDay = Convert.ToInt32(reader("ShowPerDay"))
        ad.Active = Convert.ToBoolean(If(isNotificationTable, reader("Active"), reader("Active")))
        ad.ActiveDays = Convert.ToInt32(reader("ActiveDays"))
        ad.AdType = reader("AdType").ToString()
        ad.StartDay = If(IsDBNull(reader("StartDay")), CType(Nothing, Date?), Convert.ToDateTime(reader("StartDay")))
        ad.EndDay = If(IsDBNull(reader("EndDay")), CType(Nothing, Date?), Convert.ToDateTime(reader("EndDay")))
        ad.AdText = If(IsDBNull(reader("AdNotification")), "", reader("AdNotification").ToString())
        If Not IsDBNull(reader("AdImage")) Then
            Dim bytes As Byte() = CType(reader("AdImage"), Byte())
            ' The stream stays open for the lifetime of the image, which reads from it on demand.
            Dim ms As New MemoryStream(bytes)
            ad.AdImage = Image.FromStream(ms)
            ' The same bytes are also written locally through the storage helper, and the returned
            ' path is kept. A null image column leaves both AdImage and AdImagePath unset.
            ad.AdImagePath = AdStorageHelper.SaveImageToLocal(bytes)
        End If

        Return ad
    End Function

End Class
