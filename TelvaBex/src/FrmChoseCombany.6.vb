' Picks and opens a company in this selector, either automatically from a saved per-device default
' when running resident, or from the cloud profile when online. The timer tick handler makes
' repeated bounded attempts through ResidentStartup until nothing is pending, and stops at once
' when the cloud runtime is online. RefreshCloudCompanies stops that timer and reloads the grid
' from the cloud. On non-denial failures it falls back to companies prepared on this device. Both
' paths fill the same grid, whose databasename and COMPANY columns identify the chosen company.
Imports System.Threading

Partial Public Class FrmChoseCombany
    Inherits DevExpress.XtraEditors.XtraForm

#Region "...الدخول..."

#Region "...الدخول Sub..."

    ''' <summary>
    ''' Each tick is one attempt. ResidentStartup.TryBegin decides whether an attempt may start now,
    ''' and Retry and Pending decide whether the timer keeps running.
    ''' </summary>
    Private Async Sub LogginTimer_Tick(sender As Object, e As EventArgs) Handles LogginTimer.Tick
        ' Cloud mode takes over selection, so resident auto-selection is cancelled and the timer
        ' stopped.
        If SilaCloudRuntime.IsOnline Then
            CancelResidentAutomaticSelection()
            LogginTimer.Stop()
            Return
        End If
        If Not ResidentStartup.TryBegin(DateTime.UtcNow) Then Return
        Try
            Dim selectedDatabase As String
            show_company(True)
            Dim table = TryCast(GridControl1.DataSource, DataTable)
            ' A missing or empty grid table counts as a transient failure and schedules another
            ' attempt instead of cancelling.
            If table Is Nothing OrElse table.Rows.Count = 0 Then
                ResidentStartup.Retry(DateTime.UtcNow)
                ResidentStartupStatus.Text = "تعذر تحميل الشركات؛ إعادة محاولة محدودة تلقائيًا."
                Return
            End If
            Dim savedDatabase = SilaResidentDeviceSettings.ReadDefault(
                My.Settings.server_name, My.Settings.Company_db)
            ' An empty result means there is no single confirmed default. Auto-selection is then
            ' abandoned and the user must choose and save a company.
            selectedDatabase = SilaResidentStartupPolicy.ResolveDefault(table, savedDatabase)
            If selectedDatabase.Length = 0 Then
                CancelResidentAutomaticSelection()
                ResidentStartupStatus.Text =
                    "لا توجد شركة افتراضية مؤكدة واحدة؛ حدد الشركة واحفظها من الزر أدناه."
                Return
            End If
            ' Saves only when nothing was stored, so an existing saved default is never
            ' overwritten here.
            If savedDatabase.Length = 0 Then
                SilaResidentDeviceSettings.SaveDefault(
                    My.Settings.server_name, My.Settings.Company_db, table, selectedDatabase)
            End If
            ' Single throws when no row, or more than one row, matches case-insensitively. The
            ' Catch below then treats that like any other failure and retries.
            Dim row = table.Rows.Cast(Of DataRow)() _
                .Single(Function(item) String.Equals(
                    Convert.ToString(item("databasename")), selectedDatabase, StringComparison.OrdinalIgnoreCase))
            If Await OpenResidentCompany(selectedDatabase, Convert.ToString(row("COMPANY")), True) Then
                CancelResidentAutomaticSelection()
            Else
                ' A failed open leaves the saved default unchanged and schedules another attempt.
                ResidentStartup.Retry(DateTime.UtcNow)
                ResidentStartupStatus.Text =
                    "تعذر فتح الشركة؛ إعادة محاولة محدودة دون تغيير الشركة الافتراضية."
            End If
        Catch ex As Exception
            ResidentStartup.Retry(DateTime.UtcNow)
            ResidentStartupStatus.Text =
                "تعذر قراءة إعداد التشغيل أو الاتصال؛ تحقق من الإعدادات وأعد المحاولة."
            Trace.WriteLine(
                "Resident automatic selection failed: " & ex.GetType().Name)
        Finally
            ' The timer stops once ResidentStartup reports nothing pending, whether the attempt
            ' succeeded, was cancelled or will not be retried.
            If Not ResidentStartup.Pending Then LogginTimer.Stop()
        End Try
    End Sub

#End Region

#End Region

    Private Async Sub RefreshCloudCompanies(Optional openPreparedCompany As Boolean = False)
        ' Returns early while a load or open is in progress, so refreshes never overlap.
        If _cloudLoading OrElse _cloudOpening OrElse Not SilaCloudRuntime.IsOnline Then Return
        If Not SilaCloudRuntime.IsBound Then
            ShowTrialWelcome()
            Return
        End If
        Dim loaded As Boolean = False
        CancelResidentAutomaticSelection()
        LogginTimer.Stop()
        BtnEditDB.Enabled = False
        BtnDeleteDB.Enabled = False
        ' The grid and the edit and delete buttons stay disabled during the load. The Finally
        ' re-enables them unless the form is closing or disposed.
        _cloudLoading = True
        _cloudLoadCancellation = New CancellationTokenSource()
        GridControl1.Enabled = False
        Try
            Await SilaCloudRuntime.RefreshAsync(_cloudLoadCancellation.Token)
            ' The await may finish after the form closed or went offline, so those states are
            ' checked again before touching controls.
            If IsDisposed OrElse _selectorClosing OrElse Not SilaCloudRuntime.IsOnline Then Return
            GridControl1.DataSource = SilaCloudRuntime.CompanyTable()
            Dim rowHandle As Integer = GridView1.LocateByValue("databasename", SilaCloudRuntime.LastClientDatabase)
            If rowHandle >= 0 Then
                GridView1.FocusedRowHandle = rowHandle
            End If
            If SilaCloudRuntime.Profile.Companies.Count = 0 AndAlso SilaCloudRuntime.PendingTrial Then
                ' BeginInvoke defers the welcome until after this handler has finished updating
                ' the grid.
                BeginInvoke(New MethodInvoker(AddressOf ShowTrialWelcome))
            End If
            ApplySelectorProductCaption()
            TelvaBexModule.Company_db = SilaCloudRuntime.Profile.RegistryDatabase
            ApplyCompanySelectionProduct(CStr(TelvaBexModule.Company_db))
            UpdateCloudTrialActions()
            loaded = True
        Catch ex As OperationCanceledException
        Catch ex As Exception
            ' A denial shows an empty grid and the error dialog. Any other failure shows the
            ' companies prepared on this device.
            If Not IsDisposed AndAlso Not _selectorClosing AndAlso SilaCloudRuntime.IsOnline Then
                Dim fallbackTable As DataTable = If(SilaBranchFallback.IsDenial(ex), Nothing,
                    SilaBranchFallback.CompanyTableFromProfiles(CreateEmptyCompanyTable()))
                If fallbackTable IsNot Nothing Then
                    GridControl1.DataSource = fallbackTable
                    ResidentStartupStatus.Text = "تعذر تحميل قائمة الشركات؛ تظهر الشركات المجهزة على هذا الجهاز."
                Else
                    GridControl1.DataSource = CreateEmptyCompanyTable()
                    FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                        ex, "FrmChoseCombany.RefreshCloudCompanies", Me, ex.Message, MessageBoxIcon.Error, "")
                End If
            End If
        Finally
            _cloudLoading = False
            If Not IsDisposed AndAlso Not _selectorClosing Then
                GridControl1.Enabled = True
                BtnEditDB.Enabled = SilaCloudRuntime.IsBound
                BtnDeleteDB.Enabled = SilaCloudRuntime.IsBound
            End If
        End Try
        ' With openPreparedCompany, a successful load that yields exactly one row opens it
        ' directly. Zero or several rows leave the choice to the user.
        If loaded AndAlso openPreparedCompany AndAlso Not IsDisposed AndAlso Not _selectorClosing AndAlso GridView1.DataRowCount = 1 Then
            GridView1.FocusedRowHandle = 0
            OpenCloudCompany()
        End If
    End Sub

    Private Enum BranchOpenOutcome
        NotHandled = 0
        Started = 1
        Waiting = 2
    End Enum

    Private Enum TrayReplaceOutcome
        NoTrayInstance = 0
        Acquired = 1
        ContinueAsExtraCopy = 2
    End Enum

End Class
