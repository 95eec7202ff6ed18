''' <summary>
''' Decides whether Velrato-only private features are available and whether a perpetual license
''' counts as having services for the shell. IsEligible and PerpetualServicesForShell read the
''' license kind, cloud entitlement and cached seat results. RefreshAsync runs a background seat
''' check for perpetual, non-managed licenses and then raises Changed. Changed is also raised when
''' VelratoWebSeats reports a new perpetual-services decision, through the handler wired in the
''' shared constructor.
''' </summary>
Friend NotInheritable Class VelratoPrivateFeatures
    Friend Shared Event Changed As EventHandler
    ''' <summary>
    ''' Guards RefreshTask and RefreshSessionKey in RefreshAsync, and _shellKey and _shellServices
    ''' in PerpetualServicesForShell.
    ''' </summary>
    Private Shared ReadOnly RefreshGate As New Object
    Private Shared RefreshTask As Task
    Private Shared RefreshSessionKey As String

    Shared Sub New()
        AddHandler VelratoWebSeats.PerpetualServicesDecisionChanged, AddressOf ServicesDecisionChanged
    End Sub

    Private Sub New()
    End Sub

    Private Shared Sub ServicesDecisionChanged(sender As Object, args As EventArgs)
        Try
            ' Subscriber exceptions are caught here, so they never reach VelratoWebSeats or the
            ' refresh task; only the exception type name is traced.
            RaiseEvent Changed(Nothing, EventArgs.Empty)
        Catch ex As Exception
            Trace.TraceWarning("Private-feature presentation notification failed: " & ex.GetType().Name)
        End Try
    End Sub

    Private Shared Function CurrentKind() As String
        ' Managed entitlement comes first, then a modern license kind, then the legacy activation
        ' type, where "Full Version" maps to "Perpetual"; anything else gives an empty kind.
        If SilaCloudRuntime.UsesManagedEntitlement Then Return If(SilaCloudRuntime.SelectedCloudCompany?.LicenseKind, "")
        If GlobalVariables.IsModernLicense Then Return If(GlobalVariables.ModernLicenseKind, "").Trim()
        If String.Equals(GlobalVariables.ActivateionType, "Subscription", StringComparison.OrdinalIgnoreCase) Then Return "Subscription"
        If String.Equals(GlobalVariables.ActivateionType, "Full Version", StringComparison.OrdinalIgnoreCase) Then Return "Perpetual"
        Return ""
    End Function

    Private Shared Function CurrentLicenseAllowed() As Boolean
        ' Without licFlag the local evaluation is skipped, and a Nothing decision also counts as
        ' not allowed.
        If Not GlobalVariables.licFlag Then Return False
        Dim decision = SilaActivationRuntime.EvaluateLocalLicense(Nothing)
        Return decision IsNot Nothing AndAlso decision.IsAllowed
    End Function

    Friend Shared Function ServiceModuleListed(activationModuleText As String) As Boolean
        If String.IsNullOrWhiteSpace(activationModuleText) Then Return False
        ' Splits on pipes and trims each entry, so " A | | B " checks "A" and "B" and skips the
        ' empty middle entry; any of the four fixed names matches, ignoring case.
        For Each moduleName In activationModuleText.Split("|"c)
            Dim value = moduleName.Trim()
            If value.Length = 0 Then Continue For
            If String.Equals(value, "الواتساب", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(value, "الذكاء الاصطناعي", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(value, "الذكاء الاصطناعي +", StringComparison.OrdinalIgnoreCase) OrElse
               String.Equals(value, "الذكاء الاصطناعي برو", StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Private Shared Function ShellCompanyKey() As String
        If TestCompanyKey IsNot Nothing Then Return TestCompanyKey
        Dim businessId As String = ""
        Try
            Dim work = SilaActivationRuntime.CaptureLicenseWork()
            ' If capture fails or has no context, businessId stays empty and the key ends with the
            ' separator, so activation code ABC gives "ABC|".
            If work IsNot Nothing AndAlso work.Context IsNot Nothing Then businessId = work.Context.BusinessId.ToString("N")
        Catch
        End Try
        Return Convert.ToString(GlobalVariables.ActivationKeyCode) & "|" & businessId
    End Function

    Friend Shared Function PerpetualServicesForShell() As Boolean
        ' Under managed entitlement the cloud company alone decides: it must exist, be in the Paid
        ' lifecycle and have entitlement allowed.
        If SilaCloudRuntime.UsesManagedEntitlement Then
            Dim company = SilaCloudRuntime.SelectedCloudCompany
            Return company IsNot Nothing AndAlso String.Equals(company.Lifecycle, "Paid", StringComparison.OrdinalIgnoreCase) AndAlso SilaCloudRuntime.CloudEntitlementAllowed
        End If
        ' A listed service module returns True without consulting the seat decision or the cache.
        If ServiceModuleListed(GlobalVariables.ActivationModule) Then Return True
        Dim key = ShellCompanyKey()
        Dim decision = VelratoWebSeats.ShellServicesDecision()
        SyncLock RefreshGate
            ' A fresh decision is cached with the current key. Without one, the cache is reused
            ' only for the same key: True stored for "A|1" is returned later for "A|1", but False
            ' is returned once the key becomes "B|1".
            If decision.HasValue Then
                _shellKey = key
                _shellServices = decision.Value
                Return decision.Value
            End If
            Return _shellKey = key AndAlso _shellServices
        End SyncLock
    End Function

    Friend Shared Function IsEligible() As Boolean
        If Not String.Equals(System.Convert.ToString(TelvaBexModule.SystemTypeName), System.Convert.ToString(TelvaBexModule.VelratoName), StringComparison.OrdinalIgnoreCase) Then Return False
        Try
            Dim work = SilaActivationRuntime.CaptureLicenseWork()
            ' The work captured here is checked again at the end, so a license change during
            ' evaluation gives False.
            If work Is Nothing OrElse Not CurrentLicenseAllowed() Then Return False
            Dim kind = CurrentKind()
            Dim services = False
            ' Services matter only for Perpetual; for other kinds services stays False and the
            ' policy decides from the kind.
            If String.Equals(kind, "Perpetual", StringComparison.OrdinalIgnoreCase) Then
                If SilaCloudRuntime.UsesManagedEntitlement Then
                    Dim cloudCompany = SilaCloudRuntime.SelectedCloudCompany
                    services = cloudCompany IsNot Nothing AndAlso String.Equals(cloudCompany.Lifecycle, "Paid", StringComparison.OrdinalIgnoreCase) AndAlso SilaCloudRuntime.CloudEntitlementAllowed
                Else
                    services = VelratoWebSeats.CachedPerpetualServicesAllowed()
                End If
            End If
            Return SilaActivationRuntime.IsLicenseWorkCurrent(work) AndAlso VelratoPrivateFeaturePolicy.Allows(System.Convert.ToString(TelvaBexModule.SystemTypeName), System.Convert.ToString(TelvaBexModule.VelratoName), True, kind, services)
        Catch ex As Exception
            ' Any failure is traced by type name and treated as not eligible.
            Trace.TraceWarning("Velrato private-feature eligibility unavailable: " & ex.GetType().Name)
            Return False
        End Try
    End Function

    Friend Shared Function RefreshAsync() As Task
        Dim sessionKey = VelratoSessionContext.Current.CacheKey
        SyncLock RefreshGate
            ' Callers with the same session key share the running task; a finished task or a
            ' changed session key starts a new refresh.
            If RefreshTask Is Nothing OrElse RefreshTask.IsCompleted OrElse RefreshSessionKey <> sessionKey Then RefreshSessionKey = sessionKey : RefreshTask = RefreshCoreAsync()
            Return RefreshTask
        End SyncLock
    End Function

    Private Shared Async Function RefreshCoreAsync() As Task
        If Not String.Equals(System.Convert.ToString(TelvaBexModule.SystemTypeName), System.Convert.ToString(TelvaBexModule.VelratoName), StringComparison.OrdinalIgnoreCase) Then Return
        Dim work As SilaLicenseWork = Nothing
        Try
            work = SilaActivationRuntime.CaptureLicenseWork()
            ' Only perpetual licenses without managed entitlement need the seat check; every other
            ' case completes without raising Changed.
            If work Is Nothing OrElse Not CurrentLicenseAllowed() OrElse Not String.Equals(CurrentKind(), "Perpetual", StringComparison.OrdinalIgnoreCase) OrElse SilaCloudRuntime.UsesManagedEntitlement Then Return
        Catch
            Return
        End Try
        Try
            ' With ConfigureAwait(False), the rest of the method, including Changed, may run on a
            ' pool thread instead of the caller's context.
            Await Task.Run(Function() VelratoWebSeats.RouteAllowsWeb()).ConfigureAwait(False)
            ' Changed is raised only if the license work captured earlier is still current.
            If SilaActivationRuntime.IsLicenseWorkCurrent(work) Then ServicesDecisionChanged(Nothing, EventArgs.Empty)
        Catch ex As Exception
            ' Failures are recorded and not rethrown, so the returned task still completes
            ' normally.
            VelratoFailureDiagnostics.Capture(ex, "VelratoPrivateFeatures.Refresh", "", Nothing)
        End Try
    End Function

    Friend Shared TestCompanyKey As String
    ''' <summary>
    ''' The last definite shell-services decision and the company key it belongs to; TestCompanyKey,
    ''' when set, replaces that key.
    ''' </summary>
    Private Shared _shellKey As String
    Private Shared _shellServices As Boolean
End Class
