''' <summary>
''' Decides whether the main shell opens as Classic or Workspace. Resolve first requires the system
''' type name to equal the Velrato name, ignoring case and rejecting blanks. It then passes the
''' stored choice from ShellChoice and the license-based default from AutomaticWorkspace to
''' ResolveChoice. Several public functions take their inputs as parameters instead of reading
''' globals. ShellChoice and AutomaticWorkspace catch every exception, returning ShellAutomatic and
''' False respectively.
''' </summary>
Public NotInheritable Class VelratoMainShellModeResolver
    Public Const ShellAutomatic As Long = 0
    Public Const ShellClassicForced As Long = 1
    Public Const ShellWorkspaceForced As Long = 2

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The workspace is possible only when the product name matches the Velrato name. Any other
    ''' product, or a blank name, is always Classic.
    ''' </summary>
    Public Shared Function Resolve() As SilaMainShellMode
        ' Any of these three conditions forces Classic before the stored choice or the license is
        ' read.
        If String.IsNullOrWhiteSpace(CStr(TelvaBexModule.SystemTypeName)) OrElse
           String.IsNullOrWhiteSpace(CStr(TelvaBexModule.VelratoName)) OrElse
           Not String.Equals(CStr(TelvaBexModule.SystemTypeName), CStr(TelvaBexModule.VelratoName), StringComparison.OrdinalIgnoreCase) Then
            Return SilaMainShellMode.Classic
        End If

        ' Both arguments are evaluated before the call, so the license is read even when the
        ' stored choice forces a mode.
        Return ResolveChoice(ShellChoice(), AutomaticWorkspace())
    End Function

    Public Shared Function ResolveChoice(choice As Long, automaticWorkspace As Boolean) As SilaMainShellMode
        ' A forced value beats the license default; any other value, including an unknown one,
        ' takes the automatic branch.
        If choice = ShellClassicForced Then Return SilaMainShellMode.Classic
        If choice = ShellWorkspaceForced Then Return SilaMainShellMode.Workspace
        ' Converts the flag to the enum member whose underlying value is 1 for True and 0 for
        ' False.
        Return CType(If(automaticWorkspace, 1, 0), SilaMainShellMode)
    End Function

    Public Shared Function AutomaticWorkspace() As Boolean
        Try
            Dim licenseKind = SilaHeadlessCompanyHost.CurrentLicenseKind()
            ' Because of AndAlso, PerpetualServicesForShell runs only for a Perpetual license; a
            ' Trial license never queries services.
            Dim perpetualHasServices = String.Equals(licenseKind, "Perpetual", StringComparison.OrdinalIgnoreCase) AndAlso
                                       VelratoPrivateFeatures.PerpetualServicesForShell()
            ' The install counts as activated when licFlag is set or any non-blank activation key
            ' code exists.
            Return AutomaticWorkspaceForLicense(licenseKind, perpetualHasServices,
                                                GlobalVariables.licFlag OrElse
                                                Not String.IsNullOrWhiteSpace(GlobalVariables.ActivationKeyCode))
        Catch
            ' A failure while reading the license gives False, which ResolveChoice maps to enum
            ' value 0.
            Return False
        End Try
    End Function

    Public Shared Function AutomaticWorkspaceForLicense(licenseKind As String,
                                                        perpetualHasServices As Boolean,
                                                        activated As Boolean) As Boolean
        ' Subscription, Trial and Free always return True, whatever the other two arguments are.
        If String.Equals(licenseKind, "Subscription", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(licenseKind, "Trial", StringComparison.OrdinalIgnoreCase) OrElse
           String.Equals(licenseKind, "Free", StringComparison.OrdinalIgnoreCase) Then Return True
        If String.Equals(licenseKind, "Perpetual", StringComparison.OrdinalIgnoreCase) Then Return perpetualHasServices
        ' An unrecognised or blank kind depends only on activation: "" with activated False gives
        ' True, and with activated True gives False.
        Return Not activated
    End Function

    ''' <summary>
    ''' Fixes services to False and activated to True, so only Subscription, Trial or Free return
    ''' True.
    ''' </summary>
    Public Shared Function AutomaticWorkspaceForKind(licenseKind As String) As Boolean
        Return AutomaticWorkspaceForLicense(licenseKind, False, True)
    End Function

    Public Shared Function ShellChoice() As Long
        Try
            ' A missing row, table or column means there is no stored choice.
            If TelvaBexModule.ProgDr Is Nothing OrElse
               TelvaBexModule.ProgDr.Table Is Nothing OrElse
               Not TelvaBexModule.ProgDr.Table.Columns.Contains("VelratoClassicShell") Then Return ShellAutomatic
            If IsDBNull(TelvaBexModule.ProgDr("VelratoClassicShell")) Then Return ShellAutomatic
            ' A stored 2 gives ShellWorkspaceForced, while 5 or 0 fall through to ShellAutomatic.
            Dim value As Long = CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.ProgDr("VelratoClassicShell"), Nothing))
            If value = ShellClassicForced OrElse
               value = ShellWorkspaceForced Then Return value
            Return ShellAutomatic
        Catch
            Return ShellAutomatic
        End Try
    End Function

    Public Shared Function ClassicShellForced() As Boolean
        Return ShellChoice() = ShellClassicForced
    End Function

    Public Shared Function ResolveForEligibility(productName As String, velratoProductName As String, eligible As Boolean) As SilaMainShellMode
        ' Workspace needs all four conditions; eligible False or either blank name gives Classic
        ' even when the names match.
        If eligible AndAlso Not String.IsNullOrWhiteSpace(productName) AndAlso
           Not String.IsNullOrWhiteSpace(velratoProductName) AndAlso
           String.Equals(productName, velratoProductName, StringComparison.OrdinalIgnoreCase) Then
            Return SilaMainShellMode.Workspace
        End If
        Return SilaMainShellMode.Classic
    End Function

    Public Shared Function ResolveForProduct(productName As String, velratoProductName As String, configuredWorkspace As Boolean?) As SilaMainShellMode
        ' A case-insensitive mismatch gives Classic whatever the configured value is.
        If Not String.Equals(productName, velratoProductName, StringComparison.OrdinalIgnoreCase) Then Return SilaMainShellMode.Classic
        ' A configured True or False maps to enum value 1 or 0, and no configured value defaults
        ' to Workspace.
        If configuredWorkspace.HasValue Then Return CType(If(configuredWorkspace.Value, 1, 0), SilaMainShellMode)
        Return SilaMainShellMode.Workspace
    End Function

    Private Shared Function ReadConfiguredWorkspaceSetting() As Boolean?
        If TelvaBexModule.ProgDr Is Nothing OrElse TelvaBexModule.ProgDr.Table Is Nothing Then Return Nothing
        Try
            ' UseVelratoWorkspace takes precedence over UseNewMainShell. Any nonzero value
            ' means workspace. Null, missing or unreadable values give Nothing.
            If TelvaBexModule.ProgDr.Table.Columns.Contains("UseVelratoWorkspace") AndAlso
               TelvaBexModule.ProgDr("UseVelratoWorkspace") IsNot DBNull.Value Then
                Return CType(TelvaBexModule.OBJ.ToDec(TelvaBexModule.ProgDr("UseVelratoWorkspace"), Nothing) <> 0, Boolean?)
            End If
            If TelvaBexModule.ProgDr.Table.Columns.Contains("UseNewMainShell") AndAlso
               TelvaBexModule.ProgDr("UseNewMainShell") IsNot DBNull.Value Then
                Return CType(TelvaBexModule.OBJ.ToDec(TelvaBexModule.ProgDr("UseNewMainShell"), Nothing) <> 0, Boolean?)
            End If
        Catch
        End Try
        Return Nothing
    End Function

    Public Shared Function IsWorkspaceEnabled() As Boolean
        Return Resolve() = SilaMainShellMode.Workspace
    End Function
End Class
