' Opens a company chosen in the selector grid, and reloads the company list on demand. A
' double-click goes to the cloud path when online. Otherwise it goes to OpenResidentCompany, which
' first tries TryBranchFallbackAtOpenAsync and then builds a direct SQL Server session. The branch
' attempt returns one of three outcomes: NotHandled lets the caller connect directly, Waiting
' stops after a notice, and Started means a local session began. Both session routes give
' VelratoStartupCoordinator.StartCompanySession a delegate that sets the shared connection
' globals. The refresh handler uses _refreshingCompanies and the grid's Enabled state to keep
' loads from overlapping.
Imports System.Data.SqlClient
Imports TelvaBex.Models
Imports TelvaBex.Models.TelvaBexDataSet
Imports System.Threading.Tasks
Imports DevExpress.Data
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraReports.UI
Imports TelvaBex.Models.TelvaBexServiceData


Partial Public Class FrmChoseCombany
    Inherits XtraForm

    ''' <summary>
    ''' Decides whether a branch copy handles this open. A direct-open result is checked first and
    ''' is refused when its copy is unreachable. Without one, a profile may be offered instead, and
    ''' if no profile exists the result is NotHandled so the caller connects normally.
    ''' </summary>
    Private Async Function TryBranchFallbackAtOpenAsync(database As String, caption As String, automatic As Boolean) As Task(Of BranchOpenOutcome)
        Dim direct = Await VelratoBranchSync.DirectOpenAsync(database)
        Dim profile As SilaBranchLocalProfile = Nothing
        If direct IsNot Nothing Then
            profile = direct.Profile
            ' The form may close during the await, so Waiting is returned and the caller opens
            ' nothing.
            If IsDisposed OrElse _selectorClosing Then Return BranchOpenOutcome.Waiting
            If Not direct.CopyReachable Then
                VelratoOfflineDialogs.NoticeOne(Me, "العمل على الفرع",
                    "تعذر الوصول إلى نسخة الفرع. شغّل جهاز الفرع ثم أعد المحاولة، أو أوقف «العمل على نسخة الفرع دائمًا» من «صندوق الفرع».",
                    VelratoOfflineDialogs.DialogIcon.Warning)
                Return BranchOpenOutcome.Waiting
            End If
        Else
            profile = Await SilaBranchFallback.ProfileToOfferAtOpenAsync(database)
        End If

        If profile Is Nothing Then Return BranchOpenOutcome.NotHandled
        If IsDisposed OrElse _selectorClosing Then Return BranchOpenOutcome.Waiting

        ' From here the branch route owns the open, so any pending automatic selection is
        ' cancelled before any dialog appears.
        CancelResidentAutomaticSelection()
        Dim onlineRegistryConnection = SilaBranchStartupIdentity.OnlineRegistryConnection()
        ' When Resolve returns Nothing, no startup identity exists for this profile and database,
        ' and the notice asks the user to open the company once while connected.
        If SilaBranchStartupIdentity.Resolve(profile, onlineRegistryConnection, database, False) Is Nothing Then
            VelratoOfflineDialogs.NoticeOne(Me, "العودة إلى العمل المتصل",
                "هذا الجهاز لم يفتح الشركة والاتصال متاح بعد آخر تحديث. انتظر عودة الاتصال وافتح الشركة مرة واحدة، وبعدها يكمل العمل على الفرع عند أي انقطاع.",
                VelratoOfflineDialogs.DialogIcon.Information)
            Return BranchOpenOutcome.Waiting
        End If

        Dim bindingProfile = profile
        ' The guard runs on a worker thread, with the profile copied into a local for the lambda.
        ' A verdict of Other means the local copy belongs to a different company.
        Dim bindingVerdict = Await Task.Run(Function() SilaBranchBinding.GuardOpen("open", bindingProfile))
        If bindingVerdict = SilaBranchBinding.Verdict.Other Then
            VelratoOfflineDialogs.NoticeOne(Me, "العودة إلى العمل المتصل",
                "نسخة الفرع على هذا الجهاز لا تخص هذه الشركة، فلن نفتحها. انتظر عودة الاتصال ثم أعد «تجهيز العمل دون اتصال».",
                VelratoOfflineDialogs.DialogIcon.Warning)
            Return BranchOpenOutcome.Waiting
        End If
        ' Only an offered profile asks the user to confirm; a profile from a direct open goes
        ' ahead without asking.
        If direct Is Nothing AndAlso Not SilaBranchFallback.AskContinueOnLocal(Me) Then
            Return BranchOpenOutcome.Waiting
        End If
        Return If(Await OpenLocalCopyAsync(profile, caption, automatic), BranchOpenOutcome.Started, BranchOpenOutcome.Waiting)
    End Function

    ''' <summary>
    ''' Starts a session on the local copy, passing 30 to ConnectionString. Unlike the resident
    ''' path, the setter clears DataBaseName, and the profile is passed as the coordinator's last
    ''' argument.
    ''' </summary>
    Private Async Function OpenLocalCopyAsync(profile As SilaBranchLocalProfile, caption As String, automatic As Boolean) As Task(Of Boolean)
        Dim workingConnectionString = profile.ConnectionString(30)
        Return Await VelratoStartupCoordinator.StartCompanySession(Me,
            Sub()
                VelratoConnectionSettings.CnDataBase = workingConnectionString
                TelvaBexModule.Company_db = profile.CompanyDatabase
                TelvaBexModule.DataBaseName = Nothing
                SysCompanyName = caption
            End Sub,
            SilaBranchStartupIdentity.OnlineRegistryConnection(), profile.CompanyDatabase, automatic, Nothing, profile)
    End Function

    Private Async Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        ' Clicks are ignored while the selector is closing or while a refresh has disabled the
        ' grid.
        If _selectorClosing OrElse Not GridControl1.Enabled Then Exit Sub
        If SilaCloudRuntime.IsOnline Then
            OpenCloudCompany()
            Exit Sub
        End If
        ' During a coordinated startup the coordinator drives the open, so manual double-clicks do
        ' nothing.
        If VelratoStartupCoordinator.IsCoordinatedStartup Then Exit Sub
        ' The focused handle can point to a non-data row, which carries no database name.
        If Not GridView1.IsDataRow(GridView1.FocusedRowHandle) Then Exit Sub
        CancelResidentAutomaticSelection()
        Await OpenResidentCompany(Convert.ToString(GridView1.GetFocusedRowCellValue("databasename")), GridView1.GetFocusedRowCellDisplayText(colCOMPANY), False)
    End Sub

    Private Async Function OpenResidentCompany(selectedDatabaseName As String, selectedCompanyName As String, automatic As Boolean) As Task(Of Boolean)
        If SilaCloudRuntime.IsOnline Then Return False
        Try
            If String.IsNullOrWhiteSpace(selectedDatabaseName) Then Return False
            Dim connectionProfile = New SilaStartupConnectionProfile(VelratoConnectionSettings.server_name, VelratoConnectionSettings.name_sa, VelratoConnectionSettings.pas_sa, VelratoConnectionSettings.Company_db, False)
            Dim companyConnectionString = SilaStartupConnectionDefaults.BuildCompanyConnectionString(connectionProfile, selectedDatabaseName, Convert.ToString(TelvaBexModule.AccessPort))
            ' The built string is passed through SessionConnectionString for the selected database
            ' before it is used.
            companyConnectionString = SilaCompanyLinkState.SessionConnectionString(companyConnectionString, selectedDatabaseName)
            ' This registry connection targets the profile's company database, not the selected
            ' one, and uses the same port.
            Dim directRegistryConnection = SilaStartupConnectionDefaults.BuildCompanyConnectionString(connectionProfile, connectionProfile.CompanyDatabase, Convert.ToString(TelvaBexModule.AccessPort))
            If VelratoBranchProfileStore.HasAny() Then
                Dim outcome = Await TryBranchFallbackAtOpenAsync(selectedDatabaseName, selectedCompanyName, automatic)
                ' Any outcome other than NotHandled ends the open here, and the result is true
                ' only for Started.
                If outcome <> BranchOpenOutcome.NotHandled Then Return outcome = BranchOpenOutcome.Started
            End If
            Return Await VelratoStartupCoordinator.StartCompanySession(Me,
                Sub()
                    DatabaseName = selectedDatabaseName
                    VelratoConnectionSettings.CnDataBase = companyConnectionString
                    TelvaBexModule.Company_db = connectionProfile.CompanyDatabase
                    SysCompanyName = selectedCompanyName
                End Sub, directRegistryConnection, selectedDatabaseName, automatic, Nothing, Nothing)
        Catch ex As Exception
            ' Only the exception type is traced; the message box appears only for manual opens.
            Trace.TraceError("SILA_COMPANY_STARTUP SELECTION_FAILED ErrorType=" & ex.GetType().FullName)
            If Not automatic Then XtraMessageBox.Show("تعذر فتح الشركة المحددة. تحقق من اتصال قاعدة البيانات ثم أعد المحاولة.", "فتح الشركة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Try
    End Function

    Private Async Sub BtnRefreshCompanies_Click(sender As Object, e As EventArgs) Handles BtnRefreshCompanies.Click
        ShowSelectorLogo()
        CancelResidentAutomaticSelection()
        ' The logo is shown and the automatic selection cancelled even when this check then skips
        ' the refresh.
        If _refreshingCompanies OrElse _cloudLoading OrElse _cloudOpening Then Exit Sub
        If SilaCloudRuntime.IsOnline Then
            RefreshCloudCompanies(False)
            Exit Sub
        End If
        _refreshingCompanies = True
        BtnRefreshCompanies.Enabled = False
        Dim refreshConnectionString = BuildCompanyRegistryConnectionString()
        ' The grid's prior Enabled state is restored in Finally, so a refresh never enables a grid
        ' that was disabled before it started.
        Dim reconnectReady = GridControl1.Enabled
        GridControl1.Enabled = False
        ResidentStartupStatus.Text = "جارٍ إعادة الاتصال وتحميل الشركات..."
        Try
            Dim loadResult = Await Task.Run(Function() LoadCompanyRegistryRows(refreshConnectionString))
            ' The loaded rows are discarded if the form closed, the app went online, or the
            ' registry connection string changed while loading.
            If IsDisposed OrElse _selectorClosing OrElse SilaCloudRuntime.IsOnline OrElse refreshConnectionString <> BuildCompanyRegistryConnectionString() Then Exit Sub
            ApplyCompanyRegistryLoadResult(loadResult, False)
            ' The success text is set only when IsSuccess is true.
            If loadResult.IsSuccess Then
                ResidentStartupStatus.Text = "تم تحديث قائمة الشركات."
            End If
        Catch ex As Exception
            If Not IsDisposed Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر تحديث الشركات. تحقق من الاتصال ثم أعد المحاولة.", ex, "FrmChoseCombany.RefreshCompanies", Me, "تعذر تحديث الشركات", MessageBoxIcon.Asterisk, "")
            End If
        Finally
            _refreshingCompanies = False
            If Not IsDisposed Then
                BtnRefreshCompanies.Enabled = True
                GridControl1.Enabled = reconnectReady
            End If
        End Try
    End Sub

End Class
