' Hosts the laboratory device screen: on first show it loads permissions, the connection, the
' clinic list and the instruments, and subscribes to device result notifications. RefreshTimerTick
' reloads only the visible inbox or codes tab and sets the inboxStale or codesStale flag for the
' others. The loading flag stops ClinicChanged from reloading while the code sets editors itself.
' Background reads capture form values into locals first and check IsLive after each await before
' touching controls.
Partial Public Class FrmLabDeviceCenter
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub CenterShown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            MedicalServicePermissions.Configure()
            ' An empty or blank connection string falls back to the clinical default before any
            ' query uses it.
            If String.IsNullOrWhiteSpace(ConnectionString) Then ConnectionString = MedicalClinicalSql.ConnectionString()
            companyKey = MedicalInvoiceNotifications.CompanyIdentity(ConnectionString)
            canConfigure = MedicalSpecialtySettingsService.CanConfigureLaboratory()
            ApplyPermissions()
            ' The start date is set while loading is True, so change handlers that check the flag
            ' ignore this programmatic edit.
            loading = True
            Try
                InboxFrom.EditValue = Date.Today.AddDays(-6)
            Finally
                loading = False
            End Try
            RestoreLayout()
            ' Removing the handler before adding it keeps a single subscription if Shown runs
            ' again.
            RemoveHandler LabDeviceNotifications.ResultReceived, AddressOf DeviceResultReceived
            AddHandler LabDeviceNotifications.ResultReceived, AddressOf DeviceResultReceived
            StatusTimer.Start()

            SetStatus(If(canConfigure, "اختر الجهاز، ثم اضبط الاتصال وأكواده أو راجع الرسائل الواردة.", "عرض ومراجعة فقط؛ تعديل الاتصال والأكواد يتطلب صلاحية «إعداد المختبر»."))
            ' Not awaited; LoadAddressesAsync catches its own errors, so it cannot fault this
            ' handler.
            Call LoadAddressesAsync()

            ' Locals are captured so the background lambda never reads form members off the UI
            ' thread.
            Dim connection = ConnectionString, caller = CurrentUser
            Dim clinics = Await Task.Run(Function() LabResultService.ReadDepartments(connection, caller))
            If Not IsLive() Then Exit Sub

            loading = True
            Try
                ClinicSelector.Properties.DataSource = clinics
                ' A single clinic is chosen automatically, e.g. one row with EiadaNo 7 sets
                ' ClinicID to 7 when none was given.
                If ClinicID <= 0 AndAlso clinics.Rows.Count = 1 Then ClinicID = Convert.ToInt64(clinics.Rows(0)("EiadaNo"), Globalization.CultureInfo.InvariantCulture)
                If ClinicID > 0 Then ClinicSelector.EditValue = ClinicID
            Finally
                loading = False
            End Try

            Await LoadInstrumentsAsync()

            If OpenCodes AndAlso IsLive() Then Tabs.SelectedTabPage = CodePage
        Catch ex As Exception
            loading = False
            If IsLive() Then SetStatus(ex.Message, True)
        End Try
    End Sub

    Private Async Sub RefreshTimerTick(sender As Object, e As EventArgs) Handles RefreshTimer.Tick
        ' Stopping first prevents another tick from overlapping this awaited run.
        RefreshTimer.Stop()
        If Not IsLive() Then Exit Sub
        ' During reprocessing the refresh is deferred by flagging it as missed.
        If reprocessing Then
            refreshMissed = True
            Exit Sub
        End If
        Try
            Await RefreshInstrumentCountsAsync()
            If Not IsLive() Then Exit Sub
            If Tabs.SelectedTabPage Is InboxPage Then
                Await LoadInboxAsync(True)
            Else
                inboxStale = True
            End If
            If Not IsLive() Then Exit Sub
            ' Pending code edits are never overwritten; the tab is only flagged as stale.
            If HasPendingCodeEdits() Then
                codesStale = True
                If Tabs.SelectedTabPage Is CodePage Then SetStatus("وصلت رسالة جديدة من الجهاز؛ احفظ تعديلات الأكواد ثم «تحديث» (F5) لعرض الأكواد الجديدة.")
            ElseIf Tabs.SelectedTabPage Is CodePage Then
                Await LoadCodesAsync(True, True)
            Else
                codesStale = True
            End If
            If IsLive() Then UpdateListenerInfo()
        Catch ex As Exception
            If IsLive() Then SetStatus(ex.Message, True)
        End Try
    End Sub

    Private Async Function RefreshInstrumentCountsAsync() As Task
        If instruments Is Nothing OrElse ClinicID <= 0 Then Exit Function
        ' The version snapshot lets the merge be discarded if the instrument table was replaced
        ' during the read.
        Dim connection = ConnectionString, caller = CurrentUser, clinicNumber = ClinicID, version = instrumentsVersion
        Dim data = Await Task.Run(Function() LabDeviceConfigurationService.ReadInstruments(connection, caller, clinicNumber))
        If Not IsLive() OrElse version <> instrumentsVersion OrElse instruments Is Nothing Then Exit Function

        For Each row As DataRow In data.Rows
            ' Rows are matched by IDNumber formatted with the invariant culture; a missing or
            ' duplicate match is skipped.
            Dim current = instruments.Select("IDNumber=" & Convert.ToInt64(row("IDNumber"), Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture))
            If current.Length <> 1 Then Continue For
            For Each column In {"LastMessageAt", "PendingCount", "QuarantineCount"}
                current(0)(column) = row(column)
            Next
        Next
        ' Accepting changes keeps these merged counts from looking like user edits.
        instruments.AcceptChanges()
    End Function

    Private Async Function LoadAddressesAsync() As Task
        Try
            Dim values = Await Task.Run(Function() LabDeviceListener.LocalAddresses())
            If Not IsLive() Then Exit Function
            addresses = values
            UpdateListenerInfo()
        Catch
        End Try
    End Function

    Private Async Function LoadServiceLinesAsync() As Task
        ' The flag blocks overlapping reads; the timestamp records each attempt, even one that
        ' fails.
        If serviceLinesLoading Then Exit Function
        serviceLinesLoading = True
        serviceLinesUtc = Date.UtcNow
        Try
            Dim connection = ConnectionString
            Dim snapshot = Await Task.Run(Function() SilaMainDeviceClaimRepository.Read(connection))
            If Not IsLive() Then Exit Function
            serviceMachine = If(snapshot.MachineName, "")
            serviceLines = LabDeviceListener.ExtractServiceLines(snapshot.WorkersJson)
        Catch
        Finally
            serviceLinesLoading = False
        End Try
    End Function

    Private Async Sub ClinicChanged(sender As Object, e As EventArgs) Handles ClinicSelector.EditValueChanged
        ' Skips reloads caused by code filling the selector.
        If loading Then Exit Sub
        ClinicID = EditorId(ClinicSelector)
        Try
            Await LoadInstrumentsAsync()
        Catch ex As Exception
            If IsLive() Then SetStatus(ex.Message, True)
        End Try
    End Sub
End Class
