' Seeds or refreshes the branch server from a chosen backup file, builds the reset options used to
' return the device to waiting for a file, installs or reconfigures the background service, and
' runs the checks made when the page opens. Long work goes through RunAsync, which runs it on a
' pool thread and posts progress text back to the UI context. A run counter makes sure only the
' current run can update the busy status. InitializeAsync runs its checks in a fixed order, and
' CheckOnlineAsync sets the connection state that ApplyState reads.
Imports System.Net.Http
Imports Newtonsoft.Json
Imports System.IO
Imports System.Security.Cryptography
Imports Telegram.Bot
Imports Telegram.Bot.Types
Imports Telegram.Bot.Types.ReplyMarkups
Imports Telegram.Bot.Types.Enums
Imports PrivaFen
Imports ExcelDataReader
Imports System.Threading
Imports System.Version
Imports System.Text
Imports System.Data.OleDb
Imports DevExpress.XtraBars.ToolbarForm
Imports DevExpress.XtraSpreadsheet.Services
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.DXErrorProvider
Imports CalbeRo.CalbeRoManager
Imports Renci.SshNet
Imports Microsoft.Data.SqlClient
Imports Npgsql
Imports System.ServiceProcess
Imports System.Drawing.Printing
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.XtraReports.UI
Imports System.Threading.Tasks
Imports DevExpress.Utils.Internal
Imports DevExpress.Xpo.DB.Helpers
Imports EloamDllDemo
Imports System.Management
Imports System.Data.Common
Imports ZaldaTor.Core

Partial Public Class FrmBranchServerSetup
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Item for choice lists. ToString returns Text, so a list shows Text while Id and Key carry
    ''' the values behind it.
    ''' </summary>
    Private NotInheritable Class Choice
        Public Id As Long
        Public Key As String = String.Empty
        Public Text As String = String.Empty
        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

#Region "انتقال النسخة بملف — seed / refresh"

    ''' <summary>
    ''' يُجهّز نسخة الخادم بالملف المختار. <paramref name="file"/> لا يُمسّ —
    ''' التجهيز يشتغل على نسخة مرحلية تُزال بعده. ولو فشل التجهيز تبقى قاعدة الفرع كما كانت.
    ''' </summary>
    Private Function SeedFromFile(ByVal serverCs As String, ByVal file As String,
            ByVal password As String, ByVal alreadySeeded As Boolean,
            ByVal report As Action(Of String)) As SilaBranchSeedResult
        ' Starts as the original path, so the Finally block still has a path to pass even if
        ' staging throws before a staged copy exists.
        Dim stagedCopy As String = file
        Try
            stagedCopy = SilaBranchSeedService.StageBackupForServer(serverCs, file)
            Dim options As New SilaBranchSeedOptions() With {
                .ServerConnectionString = serverCs,
                .BackupPath = stagedCopy,
                .TargetDatabase = TestTargetDatabase,
                .RegistryDatabase = RegistryDatabase(),
                .LoginName = BranchLoginName(),
                .LoginPassword = password,
                .ProgramVersion = ProgramVersion(),
                .RollbackFolder = TestWorkFolder,
                .SecondBackupPath = SecondPath.Text.Trim(),
                .Progress = report
            }
            ' The same options serve both branches. alreadySeeded alone decides between refreshing
            ' an existing branch database and seeding a new one.
            Return If(alreadySeeded,
                      SilaBranchSeedService.Refresh(options),
                      SilaBranchSeedService.Seed(options))
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Every failure except out-of-memory becomes a result instead of an exception. Detail
            ' holds only the exception type name, not its message, and the text shown depends on
            ' whether this was a refresh.
            Return New SilaBranchSeedResult With {
                .Message = If(alreadySeeded,
                              "لم يكتمل العمل، وبقيت بيانات الفرع كما كانت. أعد المحاولة.",
                              "لم يكتمل تجهيز خادم الفرع ولم يتغير شيء. أعد المحاولة."),
                .Detail = ex.GetType().Name
            }
        Finally
            ' Runs on success and on failure. It gets both paths, so it can tell a real staged
            ' copy from the untouched original.
            SilaBranchSeedService.RemoveStagedBackup(stagedCopy, file)
        End Try
    End Function

    ''' <summary>لوحة النتيجة بعد أي إجراء: اسم الفرع، الجهاز، عنوان الشبكة، وقت آخر بيانات.</summary>
    Private Sub FillDone(ByVal branchName As String, ByVal profile As SilaBranchLocalProfile,
            ByVal networkName As String, ByVal serviceCode As Integer)
        Dim info As New System.Text.StringBuilder()
        info.AppendLine($"الفرع: «{branchName}»")
        info.AppendLine($"هذا الجهاز: {Environment.MachineName}")
        info.AppendLine($"عنوان النسخة المحلية لباقي الأجهزة: {networkName}")
        ' The stored UTC time is shown in local time, in invariant culture with the pattern
        ' year/month/day hour:minute (24-hour), so the digits don't change with the user's
        ' culture. A profile with no value shows the unknown text instead.
        info.AppendLine("بيانات الفرع حتى: " &
                        If(profile.LastRefreshUtc.HasValue,
                           profile.LastRefreshUtc.Value.ToLocalTime().ToString("yyyy/MM/dd HH:mm", Globalization.CultureInfo.InvariantCulture),
                           "غير معروف"))
        ' Any non-zero service code adds the warning that the service is not installed yet.
        If serviceCode <> 0 Then
            info.AppendLine("تنبيه: «خدمات سيلا» لم تُثبَّت بعد؛ ثبّتها من «إعدادات الاتصال» لتتحدّث النسخة المحلية والبرنامج مغلق.")
        End If
        info.Append("يُسجَّل في «مركز المزامنة» تحت «حالة الفروع».")
        DoneInfo.Text = info.ToString
    End Sub

#End Region

#Region "تسليم الجهاز — إرجاع الفرع لوضع انتظار الملف"

    ''' <summary>
    ''' خيارات إعادة التهيئة لجهاز الفرع.
    ''' </summary>
    Private Function ResetOptions(ByVal companyDatabase As String) As VelratoBranchResetOptions
        Dim options As New VelratoBranchResetOptions() With {
            .CompanyDatabase = companyDatabase,
            .BackupFolder = SilaBranchReset.DefaultBackupFolder()
        }
        options.LocalDatabase = LocalDatabaseName()
        ' Local server details are filled in only when the last report says the device connected
        ' and a server name was typed. Otherwise they keep their defaults.
        If _report IsNot Nothing AndAlso _report.Facts IsNot Nothing AndAlso _report.Facts.Connected _
        AndAlso ServerName.Text.Trim() <> String.Empty Then
            options.LocalServer = ServerName.Text.Trim()
            Try
                ' If building the connection string fails, the connection is set to empty and the
                ' rest of the options are still returned.
                options.LocalAdminConnection = ServerConnectionString()
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                options.LocalAdminConnection = String.Empty
            End Try
        End If
        Try
            ' A failure while reading the company connection is ignored, and CompanyConnection
            ' keeps its default value.
            options.CompanyConnection = CompanyConnectionReader.Invoke()
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
        End Try
        Return options
    End Function

#End Region

#Region "الخدمة"

    Private Function ReconfigureService() As Integer
        ' When the queried state is 0, it returns 0 at once and starts no elevated process.
        If VelratoServiceInstaller.QueryState() = 0 Then Return 0
        Return VelratoServiceInstaller.RunElevated("--configure-service", Me, "")
    End Function

    Private Function InstallMainDeviceService(ByVal onlyIfMissing As Boolean) As Integer
        Dim isFirstInstall = ServiceStateReader.Invoke() = VelratoServiceInstaller.ServiceState.NotInstalled
        ' With onlyIfMissing, an already installed service is left alone and 0 is returned.
        If onlyIfMissing AndAlso Not isFirstInstall Then Return 0
        Dim flag = String.Empty
        Dim mark = MainDeviceMarkReader.Invoke()
        ' When both the main-device mark and the branch-only mark are set, the main-device mark is
        ' released and the device is treated as branch-only.
        If mark AndAlso BranchOnlyMarkReader.Invoke() Then
            MainDeviceReleaser.Invoke()
            mark = False
        End If
        If mark Then
            MainDeviceKeeper.Invoke()
        Else
            flag = "--branch-only"
        End If
        ' A first install uses the install verb, and an existing service uses the configure verb.
        ' The flag is empty for a main device and branch-only otherwise.
        Return ServiceElevatedRunner.Invoke(If(isFirstInstall, "--install-service", "--configure-service"), flag)
    End Function

    Private Function RunServiceElevated(ByVal flag As String, ByVal extra As String) As Integer
        Return VelratoServiceInstaller.RunElevated(flag, Me, extra)
    End Function

    ''' <summary>
    ''' Inside the settings update, the device is marked as main server, and startup is then turned
    ''' on.
    ''' </summary>
    Private Shared Sub KeepMainDeviceMark()
        SilaSettingsStore.UpdateSettings(
            Sub()
                My.Settings.IsMainServer = True
            End Sub)
        SilaResidentDeviceSettings.SetStartup(True)
    End Sub

#End Region

#Region "الفحص عند الفتح"

    ''' <summary>
    ''' Async Sub has no task for a caller to await, so any failure of the opening checks is caught
    ''' here and shown as a message.
    ''' </summary>
    Private Async Sub StartAsync()
        Try
            Await InitializeAsync()
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Say("تعذر فحص هذا الجهاز. اضغط «جهّز الجهاز» أو أعد فتح الصفحة.")
        End Try
    End Sub

    ''' <summary>
    ''' The checks run in sequence, and ReleaseBusy runs even if one of them throws.
    ''' </summary>
    Friend Async Function InitializeAsync() As Task
        HoldBusy()
        Try
            Await CheckOnlineAsync()
            Await LoadBranchesAsync()
            Await LoadProfileAsync()
            Await CheckDeviceAsync()
        Finally
            ReleaseBusy()
        End Try
    End Function

    ''' <summary>
    ''' Repeats only the device check. The connection, branches and profile are not reloaded.
    ''' </summary>
    Private Async Sub RecheckAsync()
        Try
            Await CheckDeviceAsync()
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Say("تعذر فحص هذا الجهاز. راجع الإعدادات المتقدمة.")
        End Try
    End Sub

    ''' <summary>يشغّل العمل خارج واجهة المستخدم ويُظهر حالته، ثم يُرجع نتيجته.</summary>
    Private Async Function RunAsync(Of T)(ByVal status As String, ByVal work As Func(Of Action(Of String), T)) As Task(Of T)
        ' Each run takes a new id. Progress posted later is applied only if the id still matches.
        ' For example, the counter goes from 4 to 5, so this run has id 5; the Finally block
        ' raises it to 6, and any post of run 5 still queued is then dropped.
        _runId += 1
        Dim runId As Integer = _runId
        SetBusy(True, status)
        ' Captured on the calling thread. When there is no context, progress reports are ignored.
        Dim context As SynchronizationContext = SynchronizationContext.Current
        Dim report As Action(Of String) =
            Sub(text As String)
                If context Is Nothing Then Return
                context.Post(Sub(state As Object)
                                 If runId = _runId Then SetBusy(True, text)
                             End Sub, Nothing)
            End Sub
        Try
            Return Await Task.Run(Of T)(Function() work(report))
        Finally
            _runId += 1
            ' A run started with no status text passes Nothing here, and any other run passes an
            ' empty string.
            SetBusy(False, If(status Is Nothing, Nothing, String.Empty))
        End Try
    End Function

    Friend Async Function CheckOnlineAsync() As Task
        Dim connection As String = String.Empty
        Try
            ' Any failure while reading the connection leaves it empty, and the device is treated
            ' as offline.
            connection = CompanyConnectionReader.Invoke()
        Catch
        End Try
        Dim onBranch As Boolean = False
        If String.IsNullOrWhiteSpace(connection) Then
            _online = False
        Else
            _online = Await RunAsync(Of Boolean)(Nothing,
                Function(report As Action(Of String)) As Boolean
                    Try
                        ' Opening a connection is the probe. The device counts as on the branch
                        ' database when the opened database has the local database name, ignoring
                        ' case.
                        Using probe As New System.Data.SqlClient.SqlConnection(connection)
                            probe.Open()
                            onBranch = String.Equals(probe.Database, LocalDatabaseName(), StringComparison.OrdinalIgnoreCase)
                        End Using
                        Return True
                    Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                        Return False
                    End Try
                End Function)
        End If
        ' Set after the await, so the value the worker assigned is already in place when
        ' ApplyState reads it.
        _onBranchDatabase = onBranch
        ApplyState()
    End Function

#End Region
End Class
