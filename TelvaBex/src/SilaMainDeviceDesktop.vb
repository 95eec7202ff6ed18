' After a desktop login on a non-branch database that is not online, this code reads the
' main-device claim off the UI thread and seeds the web and backup gates with it. For the system
' administrator it then checks whether the company lacks a live main device. If so, a clickable
' alert, shown at most once a day per company, recommends a machine; clicking it opens the
' main-device services dialog. The alert control and its owner form are shared, so the latest
' ShowAlert call decides which form parents the dialog. Online sessions only run contract upkeep.
Imports System.Data.SqlClient
Imports DevExpress.XtraBars.Alerter
Imports Microsoft.Win32

''' <summary>حل «من يعمل 24 ساعة» عند الدخول: فتح الجهاز الرئيسي كبديل محسوس يعمل فور الدخول بدل طلب إذن.</summary>
Friend NotInheritable Class SilaMainDeviceDesktop
    Private Const PromptPath As String = "Software\TelvaBex\ResidentMainDevice\Prompts"

    ''' <summary>
    ''' Created lazily on first use and then reused. _alertOwner holds the form of the most recent
    ''' alert for the click handler.
    ''' </summary>
    Private Shared _alerts As AlertControl
    Private Shared _alertOwner As Form

    Private Sub New()
    End Sub

    Private Shared Sub ShowAlert(owner As Form, text As String)
        If _alerts Is Nothing Then
            ' AutoFormDelay is in milliseconds, so each alert closes itself after 15 seconds. The
            ' click handler is attached only here, so it fires once per click.
            _alerts = New AlertControl With {.AutoFormDelay = 15000}
            AddHandler _alerts.AlertClick, AddressOf AlertClicked
        End If
        _alertOwner = owner
        _alerts.Show(owner, "الجهاز الرئيسي", text)
    End Sub

    ''' <summary>
    ''' Closes the clicked alert, then opens the services dialog modally over the remembered owner,
    ''' but only when the features are eligible and that form is not disposed.
    ''' </summary>
    Private Shared Sub AlertClicked(ByVal sender As Object, ByVal e As AlertClickEventArgs)
        Try
            CType(e.AlertForm, Form).Close()
            If Not VelratoPrivateFeatures.IsEligible() Then Return
            Dim owner As Form = _alertOwner
            If owner Is Nothing OrElse owner.IsDisposed Then Return
            Using frm As New FrmMainDeviceServices()
                frm.ShowDialog(owner)
            End Using
        Catch ex As Exception
            Trace.WriteLine("Main device alert: " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Compares the SQL Server host's physical NetBIOS name with this machine's name and recommends
    ''' the database host as the main device. A connection or query failure gives the generic
    ''' recommendation.
    ''' </summary>
    Friend Shared Function Recommendation(companyConnection As String) As String
        Try
            Using conn As New SqlConnection(companyConnection)
                conn.Open()
                Using cmd As New SqlCommand("SELECT CONVERT(nvarchar(128), SERVERPROPERTY('ComputerNamePhysicalNetBIOS'))", conn)
                    Dim sqlHost As String = Convert.ToString(cmd.ExecuteScalar())
                    If String.Equals(sqlHost, Environment.MachineName, StringComparison.OrdinalIgnoreCase) Then
                        Return "التوصية: هذا الجهاز عليه قاعدة البيانات، فهو الأنسب ليكون الجهاز الرئيسي."
                    End If
                    Return "التوصية: قاعدة البيانات على الجهاز «" & sqlHost & "»؛ الأفضل أن يكون هو الجهاز الرئيسي (ثبّت عليه خدمات سيلا)."
                End Using
            End Using
        Catch
            Return "التوصية: اختر الجهاز الذي عليه قاعدة البيانات."
        End Try
    End Function

    ''' <summary>
    ''' Saves a default company for the configured server only when none is stored yet, passing
    ''' every databasename in COMPANY together with the current database. A blank server or company
    ''' setting skips this.
    ''' </summary>
    Private Shared Sub EnsureDefaultCompany(database As String)
        Try
            Dim server As String = Convert.ToString(My.Settings.server_name)
            Dim company As String = Convert.ToString(My.Settings.Company_db)
            If String.IsNullOrWhiteSpace(server) OrElse String.IsNullOrWhiteSpace(company) Then Return
            If Not String.IsNullOrWhiteSpace(SilaResidentDeviceSettings.ReadDefault(server, company)) Then Return

            Dim companyConnection As String = SilaStartupConnectionDefaults.BuildCompanyConnectionString(New SilaStartupConnectionProfile(server, My.Settings.name_sa, My.Settings.pas_sa, company, False), company, Convert.ToString(AccessPort))
            Dim dbs As New DataTable
            Using da As New SqlDataAdapter("SELECT databasename FROM dbo.COMPANY", companyConnection)
                da.Fill(dbs)
            End Using
            SilaResidentDeviceSettings.SaveDefault(server, company, dbs, database)
        Catch ex As Exception
            Trace.WriteLine("Default company: " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' True when this user's value for the company key already holds today's local date in
    ''' yyyy-MM-dd form. A missing key or value reads as empty, which gives False.
    ''' </summary>
    Private Shared Function AskedToday(database As String) As Boolean
        Try
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(PromptPath, False)
                Return key IsNot Nothing AndAlso Convert.ToString(key.GetValue(VelratoServicePaths.CompanyKey(database), "")) = Date.Today.ToString("yyyy-MM-dd")
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Together with AskedToday, this limits the alert to once per company per day. If the registry
    ''' write fails, the user is simply asked again.
    ''' </summary>
    Private Shared Sub MarkAsked(database As String)
        Try
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(PromptPath)
                key.SetValue(VelratoServicePaths.CompanyKey(database), Date.Today.ToString("yyyy-MM-dd"), RegistryValueKind.String)
            End Using
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' This is an Async Sub that callers cannot await, so every failure has to be caught inside it.
    ''' </summary>
    Public Shared Async Sub AfterLogin(owner As Form)
        Try
            If SilaBranchMode.IsBranchDatabase Then Return

            Dim online As Boolean = SilaCloudRuntime.IsOnline
            Dim companyConnection As String = Nothing
            Dim database As String = Nothing
            Dim fingerprint As String = Nothing
            Dim licenseKind As String = Nothing
            Dim desktopSettings As Boolean = False
            Dim systemAdministrator As Boolean = False
            Dim claim As SilaMainDeviceClaimSnapshot = Nothing
            If Not online Then
                If TelvaBexModule.OBJ Is Nothing OrElse
                   TelvaBexModule.OBJ.SQLconn Is Nothing OrElse
                   String.IsNullOrWhiteSpace(TelvaBexModule.OBJ.SQLconn.Database) Then Return
                companyConnection = TelvaBexModule.OBJ.SQLconn.ConnectionString
                database = TelvaBexModule.OBJ.SQLconn.Database
                fingerprint = SilaMainDeviceIdentity.Fingerprint
                licenseKind = SilaHeadlessCompanyHost.CurrentLicenseKind()
                desktopSettings = My.Settings.IsMainServer
                ' User "0" marks the system administrator, the only user who triggers auto-repair
                ' and can see the alert.
                systemAdministrator = Convert.ToString(TelvaBexModule.User) = "0"

                If systemAdministrator Then
                    Dim repairConnection As String = SilaMainDeviceAutoRepair.BuildRegistryConnection()
                    Task.Run(Sub() SilaMainDeviceAutoRepair.MaybeRunNow(companyConnection, repairConnection))
                End If

                ' Records this device's license kind before the read, so the snapshot includes it.
                ' Any failure yields Nothing, which skips the gate seeding and the alert.
                claim = Await Task.Run(Function()
                                           Try
                                               SilaMainDeviceClaimRepository.RecordLicenseKind(companyConnection, fingerprint, licenseKind)
                                               Return SilaMainDeviceClaimRepository.Read(companyConnection)
                                           Catch
                                               Return Nothing
                                           End Try
                                       End Function)
                If claim IsNot Nothing Then
                    SilaWebMainDeviceGate.RememberStartupSnapshot(companyConnection, claim)
                    SilaMainDeviceBackupGate.RememberStartupSnapshot(database, claim)
                End If
            End If

            SilaWebContractUpkeep.AfterDesktopLogin()
            If online Then Return

            If desktopSettings Then
                EnsureDefaultCompany(database)
            End If

            If claim Is Nothing OrElse Not claim.TableReady OrElse Not systemAdministrator OrElse
               Not VelratoPrivateFeatures.IsEligible() Then Return

            Dim dbNow As Date = claim.DatabaseUtcNow
            Dim noOwner As Boolean = Not SilaMainDeviceClaimPolicy.HasOwner(claim)
            ' A dropped claim counts only when another device holds it; this device's own stale
            ' claim raises no alert.
            Dim dropped As Boolean = SilaMainDeviceClaimPolicy.IsDropped(claim, dbNow) AndAlso
                                     Not SilaMainDeviceClaimPolicy.IsOwnedBy(claim, fingerprint)
            If Not noOwner AndAlso Not dropped Then Return
            If AskedToday(database) Then Return
            ' Marked before the recommendation and text are built, so a later failure still counts
            ' as asked today.
            MarkAsked(database)

            Dim recommendation As String = Await Task.Run(Function() SilaMainDeviceDesktop.Recommendation(companyConnection))
            Dim text As String
            If Not noOwner Then
                text = "الجهاز الرئيسي «" & claim.MachineName & "» متوقف منذ " &
                    claim.LastHeartbeatUtc.Value.ToLocalTime().ToString("yyyy/MM/dd HH:mm") & "."
            Else
                text = "لا يوجد جهاز رئيسي يعمل لهذه الشركة."
            End If
            text &= vbCrLf & "سيلا ويب والمتجر وسيلا AI والنسخ الاحتياطي التلقائي تحتاج جهازًا رئيسيًا يعمل."
            text &= vbCrLf & vbCrLf & recommendation & vbCrLf & vbCrLf &
                    "هل تفتح «الجهاز الرئيسي | خدمات سيلا» الآن؟"
            If owner Is Nothing OrElse owner.IsDisposed Then Return
            ' Replaces the trailing question with a click instruction, because the dialog opens
            ' from AlertClicked.
            ShowAlert(owner, text.Replace("هل تفتح «الجهاز الرئيسي | خدمات سيلا» الآن؟", "انقر هنا لفتح «الجهاز الرئيسي | خدمات سيلا»."))
        Catch ex As Exception
            Trace.WriteLine("Main device after-login check: " & ex.GetType().Name)
        End Try
    End Sub
End Class
