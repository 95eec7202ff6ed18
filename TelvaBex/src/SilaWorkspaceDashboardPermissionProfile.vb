' Works out, from a module's dashboard provider key, which permission commands guard its dashboard
' and movement views. The key is trimmed and matched case-insensitively against a fixed table, and
' each match sets the command names. The movement list is a copy of those names. A dashboard
' counts as verified when it has at least one command name, except for the system-status key,
' which relies on the module permission alone.
Imports System

Public NotInheritable Class SilaWorkspaceDashboardPermissionProfile

    Public Property ProviderKey As String = String.Empty
    Public Property PermissionCommandNames As String() = Array.Empty(Of String)()
    Public Property MovementCommandNames As String() = Array.Empty(Of String)()
    Public Property HasVerifiedDashboard As Boolean
    Public Property UsesModulePermissionOnly As Boolean

    ''' <summary>
    ''' A Nothing module or a null key gives an empty ProviderKey. An unmatched key leaves both
    ''' lists empty, so HasVerifiedDashboard ends up False.
    ''' </summary>
    Public Shared Function FromModule(moduleDefinition As VelratoWorkspaceModuleDefinition) As SilaWorkspaceDashboardPermissionProfile
        Dim providerKey = If(moduleDefinition Is Nothing, String.Empty, If(moduleDefinition.DashboardProviderKey, String.Empty).Trim())
        Dim profile As New SilaWorkspaceDashboardPermissionProfile With {.ProviderKey = providerKey}
        ' Example: the key " receipts.payments " is trimmed, upper-cased to RECEIPTS.PAYMENTS and
        ' maps to the single name BarEsalHaraka, while ProviderKey keeps the trimmed original
        ' casing.
        Select Case providerKey.ToUpperInvariant()
            Case "INVOICES.SALES", "INVOICES.PURCHASES"
                profile.PermissionCommandNames = New String() {"BarFatoraHaraka"}
            Case "INVOICES.STOCKDOCUMENTS", "INVENTORY"
                profile.PermissionCommandNames = New String() {"BarMakhzonHaraka", "BarItemHaraka", "BarItemMelsavel"}
            Case "MANUFACTURING"
                profile.PermissionCommandNames = New String() {"BarGarmetraAmalHaraka"}
            Case "RECEIPTS.COLLECTIONS", "RECEIPTS.PAYMENTS", "RECEIPTS.SETTLEMENTS", "RECEIPTS.FOREIGNCURRENCY"
                profile.PermissionCommandNames = New String() {"BarEsalHaraka"}
            Case "ACCOUNTING"
                profile.PermissionCommandNames = New String() {"BarQaidHaraka"}
            Case "ACCOUNTCARDS"
                profile.PermissionCommandNames = New String() {"BarTreeHaraka", "BarTreeMelsavel"}
            Case "FIXEDASSETS"
                profile.PermissionCommandNames = New String() {"BarFixedAssetReports"}
            Case "ROOMS"
                profile.PermissionCommandNames = New String() {"BarRoomHaraka"}
            Case "HOSPITAL.MANAGEMENT"
                profile.PermissionCommandNames = New String() {
                    "BarHospitalEsteqbalHaraka", "BarHospitalKhedmaHaraka", "BarHospitalTreeHaraka",
                    "BarHospitalEiadaHaraka", "BarHospitalDoctorHaraka", "BarHospitalCompanyHaraka",
                    "BarHospitalAmalyaHaraka"
                }
            Case "HOSPITAL.RECEPTION", "HOSPITAL.MOVEMENT"
                profile.PermissionCommandNames = New String() {
                    "BarHospitalEsteqbalHaraka", "BarHospitalKhedmaHaraka",
                    "BarHospitalTreeHaraka", "BarHospitalCompanyHaraka"
                }
            Case "HOSPITAL.CLINICS"
                profile.PermissionCommandNames = New String() {
                    "BarHospitalDoctorHaraka", "BarHospitalEiadaHaraka",
                    "BarHospitalDoctorReport"
                }
            Case "HOSPITAL.INPATIENT"
                profile.PermissionCommandNames = New String() {
                    "BarHospitalAmalyaHaraka", "BarHospitalAdmissionBoard"
                }
            Case "PAYROLL"
                profile.PermissionCommandNames = New String() {"BarPayrollRun"}
            Case "PROJECTS"
                profile.PermissionCommandNames = New String() {"BarProjectHaraka"}
            Case "BRANCHES"
                profile.PermissionCommandNames = New String() {"BarBranchReports"}
            ' Only this case sets no command names. It marks the dashboard verified directly and
            ' flags module-only permission, so the length check below does not clear that flag.
            Case "SYSTEMSTATUS"
                profile.HasVerifiedDashboard = True
                profile.UsesModulePermissionOnly = True
        End Select

        ' Cloning gives MovementCommandNames its own array, so replacing an element in one list
        ' does not change the other.
        profile.MovementCommandNames = CType(profile.PermissionCommandNames.Clone(), String())
        ' For every other key, verification follows whether any command names were assigned; for
        ' example, INVENTORY has three names, which gives True.
        If Not profile.UsesModulePermissionOnly Then
            profile.HasVerifiedDashboard = profile.PermissionCommandNames.Length > 0
        End If

        Return profile
    End Function

End Class
