' Backs up and restores the company database from a form with two modes, chosen at load. When
' SilaCloudRuntime.IsOnline is true, SetupPortableBackup hides the designer controls and builds a
' one-column layout: a backup is requested from the cloud, polled until ready, then downloaded to
' a file the user picks. Otherwise the designer buttons run a SQL Server backup to a local or
' server-side path, an SMO script export of the tables, and an upload through
' SilaOffsiteBackupWorker. In both modes restore goes through btn_Restore, which opens
' FrmCloudRestore or FrmPortableRestore. An administration password checked by
' SilaCloudPolicy.IsConnectionAdministrator is kept in _backupAdministrationPassword for reuse and
' cleared after a cloud request is created, after a wrong-password reply, on a new package and
' when the form closes.
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Management.Common
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Sdk.Sfc
Imports System.IO

Public Class FrmBackup
    ''' <summary>
    ''' Replaced on each portable backup click, after the previous source is disposed. The
    ''' FormClosing handler cancels it, which stops any pending delay, status poll or download.
    ''' </summary>
    Private portableCancellation As Threading.CancellationTokenSource
    Private portableStatus As DevExpress.XtraEditors.LabelControl
    Private portableProgress As DevExpress.XtraEditors.ProgressBarControl
    Private portableButton As DevExpress.XtraEditors.SimpleButton
    Private portablePassword As DevExpress.XtraEditors.TextEdit
    Private portableNew As DevExpress.XtraEditors.SimpleButton
    Private portableFolder As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' Set only after a download has finished, and the folder button is enabled at the same moment.
    ''' The folder handler still checks it for blank before starting Explorer.
    ''' </summary>
    Private portableSavedFile As String
    Private portableLayout As TableLayoutPanel
    ''' <summary>
    ''' Cached because the "new package" handler runs later and must restore the password row to the
    ''' trial state that held when the layout was built.
    ''' </summary>
    Private portableTrial As Boolean

    ''' <summary>
    ''' Used only to pass the typed script-export password through ToDec before it is checked.
    ''' </summary>
    Public obj As SilaDataAccess = New SilaDataAccess()
    Public str_connection_config As String
    ''' <summary>
    ''' Holds a password only after IsConnectionAdministrator has accepted it, or briefly while a
    ''' cloud request is in flight. Its validity is checked again wherever it is read, so a Nothing
    ''' value just means the user is asked again.
    ''' </summary>
    Private _backupAdministrationPassword As String
    Private _currentUserRestoreAuthorization As SilaLocalRestoreAuthorization

    ''' <summary>
    ''' Builds the online layout in code instead of using the designer controls. Row order matters
    ''' because ShowPortablePassword addresses the password row by index 2.
    ''' </summary>
    Private Sub SetupPortableBackup()
        Text = "نسخ احتياطي"
        Font = New Drawing.Font("Tahoma", 10.0F)
        ' Hides every designer control so that only the new layout shows. btn_Restore is shown
        ' again below by moving it into row 8.
        For Each c As Control In Controls
            c.Visible = False
        Next
        MinimumSize = New Drawing.Size(570, 375)
        ClientSize = New Drawing.Size(640, 439)
        Dim company As SilaCloudCompany = SilaCloudRuntime.SelectedCloudCompany
        ' Only a trial company can ask for a portable backup with a typed password. For any other
        ' company the password editor starts hidden.
        Dim trial = (company IsNot Nothing AndAlso company.Lifecycle = "TrialActive")
        portableTrial = trial
        Dim layout As New TableLayoutPanel With {.Dock = DockStyle.Fill, .Padding = New Padding(20), .ColumnCount = 1, .RowCount = 10, .RightToLeft = RightToLeft.Yes}
        portableLayout = layout
        ' Nine fixed rows plus one final percent row that takes the leftover height, giving the
        ' ten rows declared as RowCount. Row 2, of height 38, is the password row.
        For Each height As Single In {46, 35, 38, 38, 45, 28, 45, 45, 44}
            layout.RowStyles.Add(New RowStyle(SizeType.Absolute, height))
        Next
        layout.RowStyles.Add(New RowStyle(SizeType.Percent, 100))
        Dim name As New DevExpress.XtraEditors.LabelControl With {.Text = If(company Is Nothing, "النسخ الاحتياطي", company.CompanyName), .Dock = DockStyle.Fill}
        name.Appearance.Font = New Drawing.Font("Tahoma", 13.0F, Drawing.FontStyle.Bold)
        Dim location As New DevExpress.XtraEditors.LabelControl With {.Text = "على الجهاز المحلي", .Dock = DockStyle.Fill}
        location.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        portablePassword = New DevExpress.XtraEditors.TextEdit With {.Dock = DockStyle.Fill, .Visible = trial, .RightToLeft = RightToLeft.No}
        portablePassword.Properties.UseSystemPasswordChar = True
        portablePassword.Properties.AutoHeight = False
        portablePassword.Properties.NullValuePrompt = "كلمة المرور"
        portableStatus = New DevExpress.XtraEditors.LabelControl With {.Dock = DockStyle.Fill, .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal}
        portableStatus.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        portableButton = New DevExpress.XtraEditors.SimpleButton With {.Text = "أخذ نسخة احتياطية", .Dock = DockStyle.Fill}
        portableProgress = New DevExpress.XtraEditors.ProgressBarControl With {.Dock = DockStyle.Fill}
        portableNew = New DevExpress.XtraEditors.SimpleButton With {.Text = "بدء نسخة جديدة", .Dock = DockStyle.Fill}
        portableFolder = New DevExpress.XtraEditors.SimpleButton With {.Text = "فتح مجلد النسخة", .Dock = DockStyle.Top, .Height = 39, .Enabled = False}
        layout.Controls.Add(name, 0, 0)
        layout.Controls.Add(location, 0, 1)
        layout.Controls.Add(portablePassword, 0, 2)
        layout.Controls.Add(portableStatus, 0, 3)
        layout.Controls.Add(portableButton, 0, 4)
        layout.Controls.Add(portableProgress, 0, 5)
        layout.Controls.Add(portableNew, 0, 6)
        layout.Controls.Add(portableFolder, 0, 7)
        ' The designer restore button is reused here, so one click handler serves both modes.
        layout.Controls.Add(btn_Restore, 0, 8)
        btn_Restore.Dock = DockStyle.Fill
        btn_Restore.Visible = True
        btn_Restore.Text = "استعادة نسخة من الجهاز"
        ' Because AndAlso short-circuits, company.CompanyId is read only when trial is true, and
        ' trial is true only when company is not Nothing. The password is hidden when an
        ' administrator password is already held or when a backup request is already pending for
        ' this company.
        ShowPortablePassword(trial AndAlso
            Not SilaCloudPolicy.IsConnectionAdministrator(_backupAdministrationPassword) AndAlso
            SilaCloudRuntime.PendingBackupRequest(company.CompanyId) = Guid.Empty)
        ' Pushes the form font onto every child and onto the DevExpress appearance objects, which
        ' otherwise keep their own font.
        For Each c As Control In layout.Controls
            c.Font = Font
            Dim l = TryCast(c, DevExpress.XtraEditors.LabelControl)
            If l IsNot Nothing Then l.Appearance.Font = Font
            Dim b = TryCast(c, DevExpress.XtraEditors.SimpleButton)
            If b IsNot Nothing Then b.Appearance.Font = Font
        Next
        ' The loop above overwrote the title font with the form font, so the bold 13-point title
        ' has to be set again after it.
        name.Appearance.Font = New Drawing.Font("Tahoma", 13.0F, Drawing.FontStyle.Bold)
        portablePassword.Properties.Appearance.Font = Font
        portableStatus.Text = "جاهز للنسخ."
        Controls.Add(layout)
        layout.BringToFront()
        AddHandler portableButton.Click, AddressOf PortableBackupClick
        AddHandler portableNew.Click, Sub()
            ' A retry after a failed download must be an explicit new package,
            ' never a silent reopening of the old saved file.
            If company IsNot Nothing Then SilaCloudRuntime.ForgetBackupRequest(company.CompanyId)
            _backupAdministrationPassword = Nothing
            portablePassword.Text = ""
            ShowPortablePassword(portableTrial)
            portableStatus.Text = "جاهز لنسخة جديدة."
        End Sub
        ' The /select switch makes Explorer open the containing folder with the saved file
        ' highlighted. The path is wrapped in quotes so spaces survive.
        AddHandler portableFolder.Click, Sub()
                                             If Not String.IsNullOrWhiteSpace(portableSavedFile) Then
                                                 Process.Start("explorer.exe", "/select,""" & portableSavedFile & """")
                                             End If
                                         End Sub
        ' Any pending Await then ends in OperationCanceledException. The IsDisposed checks in
        ' PortableBackupClick stop the handlers from writing to controls that are already gone.
        AddHandler FormClosing, Sub() portableCancellation?.Cancel()
    End Sub

    ''' <summary>
    ''' Besides hiding the editor, this collapses its row to zero height so that no gap is left in
    ''' the layout.
    ''' </summary>
    Private Sub ShowPortablePassword(visible As Boolean)
        portablePassword.Visible = visible
        portableLayout.RowStyles(2).Height = If(visible, 38, 0)
    End Sub

    ''' <summary>
    ''' Applies a shared caption style, a bold 9.5-point Segoe UI font with 2-pixel padding, to a
    ''' group box.
    ''' </summary>
    Private Shared Sub ConfigureGroup(ByVal group As DevExpress.XtraEditors.GroupControl, ByVal name As String, ByVal caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New System.Windows.Forms.Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    ''' <summary>
    ''' Styles a label to fill its cell with the text centred vertically. The text is aligned to the
    ''' far edge, which is the left edge in a right-to-left layout.
    ''' </summary>
    Private Shared Sub ConfigureLabel(ByVal label As DevExpress.XtraEditors.LabelControl, ByVal name As String, ByVal text As String)
        label.Name = name
        label.Text = text
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(3)
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' Makes a centred, read-only display box that is skipped by Tab and starts out empty.
    ''' </summary>
    Private Shared Sub ConfigureReadOnly(ByVal editor As DevExpress.XtraEditors.TextEdit, ByVal name As String, ByVal hint As String)
        editor.Name = name
        editor.Dock = System.Windows.Forms.DockStyle.Fill
        editor.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        editor.EditValue = ""
        editor.Properties.AutoHeight = False
        editor.Properties.ReadOnly = True
        editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        editor.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        editor.Properties.Appearance.Options.UseTextOptions = True
        editor.TabStop = False
        editor.ToolTip = hint
    End Sub

    ''' <summary>
    ''' The icon is an SVG kept as a string resource. It is turned into UTF-8 bytes and read from a
    ''' memory stream, so a missing iconKey fails here. Height is fixed at 41, and only the width
    ''' varies.
    ''' </summary>
    Private Shared Sub ConfigureCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal name As String, ByVal caption As String, ByVal hint As String, ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New System.Drawing.Size(width, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(iconKey))))
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
    End Sub

    ''' <summary>
    ''' The captured authorization is checked in btn_Restore_Click before the local restore dialog
    ''' opens and is also passed into that dialog. While it stays Nothing, that check is skipped.
    ''' </summary>
    Friend Sub UseCurrentUserRestoreContext(ByVal isAuthenticated As Func(Of Boolean))
        _currentUserRestoreAuthorization = SilaLocalRestoreAuthorization.Capture(isAuthenticated)
    End Sub

    ''' <summary>
    ''' Fails with UnauthorizedAccessException before storing anything, so the field never holds a
    ''' password that was rejected.
    ''' </summary>
    Friend Sub UseAdministrationPassword(ByVal password As String)
        If Not SilaCloudPolicy.IsConnectionAdministrator(password) Then
            Throw New UnauthorizedAccessException("كلمة المرور غير صحيحة.")
        End If
        _backupAdministrationPassword = password
    End Sub

    ''' <summary>
    ''' Drops the password and any restore verification when the form closes, so that a reopened
    ''' form asks again.
    ''' </summary>
    Private Sub BackupClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        _backupAdministrationPassword = Nothing
        _currentUserRestoreAuthorization?.ResetPasswordVerification()
        _currentUserRestoreAuthorization = Nothing
    End Sub

    ''' <summary>
    ''' Online mode builds its own layout and returns. Otherwise both designer text boxes show the
    ''' current database name.
    ''' </summary>
    Private Sub frm_Backup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If SilaCloudRuntime.IsOnline Then
            SetupPortableBackup()
            Return
        End If

        TextEdit1.Text = DataBaseName
        TextEdit2.Text = DataBaseName
    End Sub

#Region "Backup"

    Private Sub btn_Backup_Click(sender As Object, e As EventArgs) Handles btn_Backup.Click
        ' The last argument is true when a saved name_sa setting is non-empty, which picks the
        ' login mode used for the connection.
        Dim connectionString As String = SilaDatabaseBackupService.ConnectionFor(ServerName, AccessPort, DataBaseName, UserID, UserPassword, My.Settings.name_sa <> "")
        Dim path As String = ""
        Try
            ' Location tells whether the SQL Server runs on this machine. If it does not, the file
            ' must be written on the server, so a local save dialog would give a path the server
            ' cannot see.
            Dim location As SilaDatabaseBackupLocation = SilaDatabaseBackupService.ReadLocation(connectionString)
            ' A timestamp down to milliseconds gives each default name its own value, so two
            ' backups taken in the same second still get different names.
            Dim fileName As String = Format(Now, "yyyy-MM-dd_HH.mm.ss.fff") & ".bak"
            If location.IsLocal Then
                Using dialog As New SaveFileDialog
                    dialog.FileName = fileName
                    ' The overwrite prompt is turned off, and the check after the dialog refuses
                    ' any existing file outright, so a backup never replaces an older one.
                    dialog.OverwritePrompt = False
                    dialog.Filter = "SQL Backup File|*.bak"
                    dialog.Title = "نسخ قاعدة البيانات"
                    If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
                    If IO.File.Exists(dialog.FileName) Then
                        DevExpress.XtraEditors.XtraMessageBox.Show("الملف موجود مسبقاً، اختر اسماً آخر.", "النسخ الإحتياطي", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return
                    End If
                    path = dialog.FileName
                End Using
            Else
                ' The suggested path is built in the server's default backup folder, and what the
                ' user types is then passed through NormalizeServerDestination.
                Dim suggested As String = SilaDatabaseBackupService.CombineServerPath(location.DefaultFolder, fileName)
                StatusLabel.Text = "مكان النسخة على جهاز الخادم «" & location.ServerMachine & "»"
                path = DevExpress.XtraEditors.XtraInputBox.Show("أدخل المسار الكامل للنسخة على جهاز الخادم «" & location.ServerMachine & "» أو مسار مشاركة شبكية. هذا ليس مجلد الجهاز الحالي.", "نسخ قاعدة البيانات على الخادم", suggested)
                If String.IsNullOrWhiteSpace(path) Then Return
                path = SilaDatabaseBackupService.NormalizeServerDestination(path)
            End If
        Catch ex As Exception
            DevExpress.XtraEditors.XtraMessageBox.Show(SilaDatabaseBackupService.FriendlyError(ex), "النسخ الإحتياطي", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End Try

        Dim result As SilaDatabaseBackupResult = Nothing
        ' The wait form is closed in Finally, and its own failures are swallowed so that they
        ' cannot hide the backup result or exception.
        DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm("النسخ الإحتياطي", "جارٍ أخذ النسخة والتحقق منها...")
        Try
            result = SilaDatabaseBackupService.BackupTo(connectionString, path)
        Finally
            Try
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
            Catch
            End Try
        End Try
        ' Stores the message in the shared ERR value whether the backup worked or not. A success
        ' is also written to the user history.
        ERR = result.Message

        If result.Success Then
            DevExpress.XtraEditors.XtraMessageBox.Show(result.Message & vbCrLf & result.Path, "النسخ الإحتياطي", MessageBoxButtons.OK, MessageBoxIcon.Information)
            SetUserHistory(0, 0, "النسخة إحتياطية", "أخد نسخة إحتياطية عند الساعة: " & Now & " ")
        Else
            DevExpress.XtraEditors.XtraMessageBox.Show("تعذر أخذ النسخة الاحتياطية." & vbCrLf & result.Message, "النسخ الإحتياطي", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

#End Region

#Region "Store"

    ''' <summary>
    ''' Online mode delegates fully to FrmCloudRestore and offers a restart, since the restored
    ''' users are only loaded when the application starts.
    ''' </summary>
    Private Sub btn_Restore_Click(sender As Object, e As EventArgs) Handles btn_Restore.Click
        If SilaCloudRuntime.IsOnline Then
            Using restore As New FrmCloudRestore(SilaCloudRuntime.SelectedCloudCompany)
                restore.ShowDialog(Me)
                If restore.Completed AndAlso
                   DevExpress.XtraEditors.XtraMessageBox.Show(Me, "اكتملت الاستعادة. أعد فتح سيلا للدخول بمستخدمي النسخة المستعادة. إعادة الفتح الآن؟", "استعادة النسخة", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                    ' Restart starts a new instance, and Exit then closes this one.
                    Application.Restart()
                    Application.Exit()
                End If
            End Using
            Return
        End If

        ' Uses the catalog of the live shared connection if it is open, else DataBaseName. For
        ' example, an open connection on another database while DataBaseName is still the old one
        ' stops the restore, so it cannot target a company the form was not opened for.
        Dim connection As SqlConnection = TelvaBexModule.OBJ.SQLconn
        Dim builder As New SqlConnectionStringBuilder(connection.ConnectionString)
        builder.InitialCatalog = If(connection.State = ConnectionState.Open, connection.Database, DataBaseName)
        If Not String.Equals(builder.InitialCatalog, DataBaseName, StringComparison.OrdinalIgnoreCase) Then
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "تغير النشاط المفتوح. أغلق شاشة النسخ وافتحها من النشاط المطلوب.", "استعادة النسخة")
            Return
        End If

        ' The authorization check runs only when a restore context was captured. A rejection shows
        ' an error and stops before the restore dialog opens.
        If _currentUserRestoreAuthorization IsNot Nothing Then
            Try
                _currentUserRestoreAuthorization.AssertContextAndPermission(builder.ConnectionString, My.Settings.Company_db)
            Catch ex As UnauthorizedAccessException
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmBackup.btn_Restore_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
                Return
            End Try
        End If

        Using restore As New FrmPortableRestore(builder.ConnectionString, My.Settings.Company_db, _backupAdministrationPassword, _currentUserRestoreAuthorization)
            restore.ShowDialog(Me)
            ' A blank RestoredDatabaseName means the dialog closed without a restore, so nothing
            ' is logged and no restart happens.
            If String.IsNullOrWhiteSpace(restore.RestoredDatabaseName) Then Return

            Try
                SetUserHistory(0, 0, "استعادة نسخة احتياطية", "استعادة نسخة إلى " & restore.RestoredDatabaseName)
            Catch ex As Exception
                ' Audit logging must never roll back a completed restore
                ' or contradict the success message that follows.
                Trace.WriteLine("Restore audit connection unavailable: " & ex.GetType().Name)
            End Try

            ' A restart is forced only when the database in use was replaced. A restore into any
            ' other name leaves the running session as it is.
            If String.Equals(restore.RestoredDatabaseName, DataBaseName, StringComparison.OrdinalIgnoreCase) Then
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "ستتم إعادة تشغيل سيلا لتحميل البيانات والصلاحيات المستعادة.", "اكتملت الاستعادة")
                Application.Restart()
                Application.Exit()
            End If
        End Using
    End Sub

#End Region

    Private Sub frm_Backup_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Only a plain Escape, with no modifier keys, can close the form, and VelratoEscClose decides
        ' whether it does.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Flow: create the cloud request, poll every two seconds while the state is Queued or Running,
    ''' then download to a user-chosen file. The buttons are disabled so that a second click cannot
    ''' start a parallel request, and Finally enables them again.
    ''' </summary>
    Private Async Sub PortableBackupClick(sender As Object, e As EventArgs)
        Dim company = SilaCloudRuntime.SelectedCloudCompany
        If company Is Nothing Then Return
        portableCancellation?.Dispose()
        portableCancellation = New Threading.CancellationTokenSource()
        portableButton.Enabled = False
        portableNew.Enabled = False
        Try
            portableStatus.Text = "متابعة طلب النسخ…"
            ' Reuses an administrator password already held. Otherwise the typed text is sent, and
            ' the server decides whether to accept it.
            Dim backupAdministrationPassword =
                If(SilaCloudPolicy.IsConnectionAdministrator(_backupAdministrationPassword),
                   _backupAdministrationPassword,
                   portablePassword.Text)
            _backupAdministrationPassword = backupAdministrationPassword
            Dim info = Await SilaCloudRuntime.CreatePortableBackupAsync(company.CompanyId, backupAdministrationPassword, portableCancellation.Token)
            ' The password is cleared once the request exists, so the polling and download steps
            ' never hold it.
            _backupAdministrationPassword = Nothing
            ShowPortablePassword(False)
            portablePassword.Text = ""
            ' Any state other than Queued or Running ends the loop. Only Ready goes on to the
            ' download, and every other final state becomes the IOException below.
            Do While info.State = "Queued" OrElse info.State = "Running"
                portableStatus.Text = If(info.State = "Queued", "بانتظار تجهيز النسخة…", "جارٍ تجهيز النسخة…")
                Await Threading.Tasks.Task.Delay(2000, portableCancellation.Token)
                info = Await SilaCloudRuntime.PortableBackupStatusAsync(info.RequestId, portableCancellation.Token)
            Loop
            If info.State <> "Ready" Then Throw New IOException("تعذر تجهيز هذه النسخة. ابدأ نسخة جديدة بعد التحقق من المساحة والاتصال.")
            ' Dividing by 1048576 turns bytes into mebibytes. For example, 5242880 bytes shows as
            ' "5.0 MB".
            portableStatus.Text = "جاهزة: " & info.ReadyUtc.Value.ToLocalTime().ToString("yyyy-MM-dd HH:mm") &
                " — " & (info.Size.Value / 1048576.0).ToString("N1") & " MB"
            ' Replaces each character that is not allowed in a file name with an underscore. For
            ' example, a company name "A/B" gives a default file name that starts with "A_B_".
            Dim fallback = New String(company.CompanyName.Select(Function(ch) If(Array.IndexOf(Path.GetInvalidFileNameChars(), ch) >= 0, "_"c, ch)).ToArray())
            Using save As New SaveFileDialog With {.Filter = "SQL Server Backup (*.bak)|*.bak", .FileName = fallback & "_" & info.ReadyUtc.Value.ToLocalTime().ToString("yyyyMMdd_HHmmss") & ".bak", .OverwritePrompt = True}
                ' Closing the save dialog leaves the Ready request on the server. Finally still
                ' enables the buttons again.
                If save.ShowDialog(Me) <> DialogResult.OK Then Return
                portableStatus.Text = "جارٍ حفظ النسخة على الجهاز…"
                ' The progress value is written straight to the bar position. Progress(Of T) posts
                ' to the UI context, so this is done on the UI thread.
                Await SilaCloudRuntime.DownloadPortableBackupAsync(info, save.FileName, New Progress(Of Integer)(Sub(value) portableProgress.Position = value), portableCancellation.Token)
                portableSavedFile = save.FileName
                portableFolder.Enabled = True
                portableStatus.Text = "تم حفظ النسخة على الجهاز."
            End Using
        Catch ex As OperationCanceledException
            If Not IsDisposed Then portableStatus.Text = "توقف التنزيل؛ يمكنك استئنافه من الطلب نفسه."
        Catch ex As SilaCloudRequestException When ex.ServerCode = "BACKUP_ADMIN_PASSWORD_INVALID"
            _backupAdministrationPassword = Nothing
            If Not IsDisposed Then
                ShowPortablePassword(portableTrial)
                portableStatus.Text = "كلمة المرور غير صحيحة."
            End If
        Catch ex As Exception
            ' Any other failure is shown as the status text rather than in a dialog.
            If Not IsDisposed Then portableStatus.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmBackup.PortableBackupClick", ex.Message)
        Finally
            ' The typed password is wiped on every exit path, including success and cancellation.
            If Not IsDisposed Then
                portablePassword.Text = ""
                portableButton.Enabled = True
                portableNew.Enabled = True
            End If
        End Try
    End Sub

    ''' <summary>
    ''' All SMO work runs inside Task.Run so that the UI thread stays free. The database name and
    ''' connection string are read first, on the calling thread.
    ''' </summary>
    Private Async Function BtnScript_CoreAsync() As Threading.Tasks.Task


        Dim dbName As String = DataBaseName
        Dim prefix As String = DataBaseName
        Dim connectionString As String = SilaDatabaseBackupService.ConnectionFor(ServerName, AccessPort, DataBaseName, UserID, UserPassword, My.Settings.name_sa <> "")


        Await Threading.Tasks.Task.Run(Sub()

                                           ' The ServerConnection is built from the same
                                           ' connection settings as the backup, so the configured
                                           ' login is used.
                                           Dim settings As New SqlConnectionStringBuilder(connectionString)
                                           ' Uses Windows authentication when the connection
                                           ' string asks for it, and the stored SQL login
                                           ' otherwise.
                                           Dim sc As ServerConnection = If(settings.IntegratedSecurity, New ServerConnection(settings.DataSource), New ServerConnection(settings.DataSource, settings.UserID, settings.Password))
                                           Try
                                               sc.Connect()

                                               Dim srv As New Server(sc)
                                               Dim db As Database = srv.Databases(dbName)

                                               Dim scripter As New Scripter(srv)
                                               With scripter.Options
                                                   ' Scripts both schema and rows. IncludeIfNotExists
                                                   ' wraps each object in an existence check so that
                                                   ' running the script again does not fail on objects
                                                   ' that are already there.
                                                   .ScriptData = True
                                                   .ScriptSchema = True
                                                   .IncludeIfNotExists = True
                                                   .Indexes = True
                                                   .Triggers = True
                                               End With

                                               ' Script Tables
                                               Dim sb As New System.Text.StringBuilder()

                                               For Each tbl As Table In db.Tables
                                                   ' System tables are skipped, so only user tables go
                                                   ' into the script.
                                                   If tbl.IsSystemObject = False Then
                                                       For Each line In scripter.EnumScript(New Urn() {tbl.Urn})
                                                           sb.AppendLine(line)
                                                       Next
                                                   End If
                                               Next

                                               Dim DBFolder = Path.Combine(Application.StartupPath, "DATA")
                                               If Not Directory.Exists(DBFolder) Then
                                                   Directory.CreateDirectory(DBFolder)
                                               End If

                                               ' The file name is the database name plus a
                                               ' seconds-precision timestamp, written as UTF-8 so
                                               ' that Arabic text in the data keeps its characters.
                                               IO.File.WriteAllText(Application.StartupPath & "\DATA\" & prefix & "_" & Date.Now.ToString("yyyyMMdd_HHmmss") & ".sql", sb.ToString(),
                                                                        System.Text.Encoding.UTF8)

                                           Finally
                                               ' The SMO connection is closed even when scripting
                                               ' fails.
                                               If sc IsNot Nothing AndAlso sc.IsOpen Then
                                                   sc.Disconnect()
                                               End If
                                           End Try

                                       End Sub)
    End Function

    ''' <summary>
    ''' A password typed here and accepted is kept in _backupAdministrationPassword, so later
    ''' exports in the same session do not ask again.
    ''' </summary>
    Private Async Sub BtnScript_Click(sender As Object, e As EventArgs) Handles BtnScript.Click
        If Not SilaCloudPolicy.IsConnectionAdministrator(_backupAdministrationPassword) Then
            Dim x As New DevExpress.XtraEditors.XtraInputBoxArgs
            Dim y As New DevExpress.XtraEditors.TextEdit
            y.Properties.UseSystemPasswordChar = True
            x.Editor = y
            x.Caption = "إدخال كلمة مرور"
            x.Prompt = "الرجاء إدخال كلمة مرور الحساب للمتابعة..."
            x.DefaultResponse = ""
            Dim x_result As String = obj.ToDec(DevExpress.XtraEditors.XtraInputBox.Show(x), Nothing)
            ' A blank or whitespace entry, such as after cancelling the input box, ends the export
            ' quietly without an error message.
            If x_result.Trim = "" Then Exit Sub
            If Not SilaCloudPolicy.IsConnectionAdministrator(x_result) Then
                DevExpress.XtraEditors.XtraMessageBox.Show("عذراً... كلمة المرور غير صحيحة", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
            End If
            _backupAdministrationPassword = x_result
        End If

        Try
            DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm(Nothing, Nothing)
        Catch
        End Try
        Try
            Await BtnScript_CoreAsync()
            DevExpress.XtraEditors.XtraMessageBox.Show("تم النسخ الإحتياطي للسكربت بنجاح", "النسخ الإحتياطي", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' Opens the DATA folder, where the new script file was written, in Explorer.
            Process.Start(Application.StartupPath & "\DATA\")
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmBackup.BtnScript_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        Finally
            Try
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
            Catch
            End Try
        End Try
    End Sub

#Region "OnlineBackup"

    Private Async Sub BtnOnlineBackup_Click(sender As Object, e As EventArgs) Handles BtnOnlineBackup.Click
        ' Only runs in offline mode and after the user confirms. The confirmation text includes
        ' LastState from the offsite worker.
        If SilaCloudRuntime.IsOnline OrElse DevExpress.XtraEditors.XtraMessageBox.Show(Me, "رفع نسخة احتياطية من قواعد هذا الجهاز إلى خادم سيلا الآن؟" & vbCrLf & SilaOffsiteBackupWorker.LastState, "النسخ الإحتياطي", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        ' Disabled while the upload runs so that a second click cannot start another one. Finally
        ' enables it again.
        BtnOnlineBackup.Enabled = False
        Try
            DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm(Nothing, Nothing)
        Catch : End Try
        Dim result As String
        Dim uploaded As Boolean = False
        Try
            result = Await SilaOffsiteBackupWorker.RunNowAsync()
            uploaded = True
        Catch ex As Exception
            ' Only the exception type name is shown, so exception details never reach the dialog.
            result = "تعذر الرفع: " & ex.GetType().Name
        Finally
            Try
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
            Catch : End Try
            BtnOnlineBackup.Enabled = True
        End Try
        DevExpress.XtraEditors.XtraMessageBox.Show(Me, result, "النسخ الإحتياطي", MessageBoxButtons.OK, If(uploaded, MessageBoxIcon.Information, MessageBoxIcon.Warning))
        ' The upload is written to the user history only when RunNowAsync returned without
        ' throwing.
        If uploaded Then SetUserHistory(0, 0, "النسخة إحتياطية", "رفع نسخة إلى خادم سيلا عند الساعة: " & Now & " ")
    End Sub

#End Region

End Class
