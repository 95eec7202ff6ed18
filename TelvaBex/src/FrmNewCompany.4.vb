' Drives a two-step wizard that creates a new company database. Step 0 collects the company name,
' database name, activity type, account tree type and fiscal year start, and step 1 collects the
' administrator name and password. Finish validates every input and makes sure the registry
' database exists. It then rejects a database name already listed in the registry's COMPANY table,
' creates the database, builds its tables and final schema, provisions it and stores the system
' type. For index 6 it also runs the medical setup, and it registers the company through
' insert_config. The _creatingCompany flag blocks re-entry and Escape while work runs,
' _creationStep names the stage for the startup log, and a failure before registration removes the
' database this run created.
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab

Imports System.IO
Partial Public Class FrmNewCompany
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Harvests candidate controls from the database and saves them with 0 and the given tree type.
    ''' A tree type of zero or less, or an empty candidate list, returns without saving, and any
    ''' exception ends the seeding without reaching the caller.
    ''' </summary>
    Private Shared Sub SeedSubLedgerControls(
           ByVal connectionString As String, ByVal treeType As Integer)
        If treeType <= 0 Then Return
        Try
            Dim candidates = SilaSubLedgerControlService.HarvestCandidates(connectionString)
            If candidates.Count = 0 Then Return
            SilaSubLedgerControlService.SaveControls(connectionString, candidates, 0, treeType)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Settles Company_db in the settings first, because both the settings file and the CREATE
    ''' DATABASE text are built from it. It then writes the file, creates that database and adds a
    ''' COMPANY table over str_connection_config.
    ''' </summary>
    Sub createconfig()
        Try
            'create connection to sql server
            Dim conn_sqlserver_get As New System.Data.SqlClient.SqlConnection(My.Settings.serverCn)
            'if connection is open then close it
            If conn_sqlserver_get.State = ConnectionState.Open Then conn_sqlserver_get.Close()
            'open connection
            conn_sqlserver_get.Open()
            ' Any non-empty Company_db other than the two known registry names is reset to
            ' A_TelvaBex. An empty or known name falls through to the system-type branches, so a
            ' known name can be switched to the other one.
            If My.Settings.Company_db <> "" And My.Settings.Company_db <> "A_TelvaBex" And My.Settings.Company_db <> "A_PelvatixSystem" Then
                My.Settings.Company_db = "A_TelvaBex"
                My.Settings.Save()
            ElseIf SystemTypeName = VelratoName Then
                My.Settings.Company_db = "A_TelvaBex"
                My.Settings.Save()
            ElseIf SystemTypeName = PelvatixName Then
                My.Settings.Company_db = "A_PelvatixSystem"
                My.Settings.Save()
            End If


            ' Deleting first matters because the previous copy was marked hidden, and opening a
            ' hidden file for overwrite raises an access error. The file holds one name:value line
            ' per setting.
            Dim str_file As String = Application.StartupPath + "\ConnectionSetting.txt"
            If System.IO.File.Exists(str_file) Then System.IO.File.Delete(str_file)
            Dim fileWrite As New System.IO.StreamWriter(str_file)
            fileWrite.WriteLine("ServerName:" + My.Settings.server_name)
            fileWrite.WriteLine("UserID:" + My.Settings.name_sa)
            fileWrite.WriteLine("UserPassword:" + My.Settings.pas_sa)
            fileWrite.WriteLine("SharingPath:" + My.Settings.SharingPath)
            fileWrite.WriteLine("Company_db:" + My.Settings.Company_db)
            fileWrite.Close()
            System.IO.File.SetAttributes(str_file, IO.FileAttributes.Hidden)
            connectiondatatbase()
            'string to select and insert data to sql server
            Dim str_button As String
            Dim str_insert_database_naame As String
            'create database
            Dim str_ins_directory_database As String = Application.StartupPath + "\DATA\" + My.Settings.Company_db & ""
            If System.IO.Directory.Exists(Application.StartupPath + "\DATA") = False Then
                System.IO.Directory.CreateDirectory(Application.StartupPath + "\DATA")
            End If
            ' The data file starts at 10MB and grows by 5MB with no limit, while the log starts at
            ' 5MB and is capped at 50MB. Arabic_CI_AS makes comparisons case-insensitive and
            ' accent-sensitive.
            str_insert_database_naame = "
CREATE DATABASE [" + My.Settings.Company_db + "]  
ON PRIMARY 
(
    NAME = N'" + My.Settings.Company_db + "',
    FILENAME = N'" + str_ins_directory_database + ".mdf', 
    SIZE = 10MB,
    MAXSIZE = UNLIMITED,
    FILEGROWTH = 5MB
)
LOG ON 
(
    NAME = N'" + My.Settings.Company_db + "_Log',
    FILENAME = N'" + str_ins_directory_database + ".ldf', 
    SIZE = 5MB,
    MAXSIZE = 50MB,
    FILEGROWTH = 2MB
)
COLLATE Arabic_CI_AS;
"
            If conn_sqlserver_get.State = ConnectionState.Open Then conn_sqlserver_get.Close()
            conn_sqlserver_get.Open()
            Dim createDatabaseCommand As New SqlCommand(str_insert_database_naame, conn_sqlserver_get)
            createDatabaseCommand.ExecuteNonQuery()
            conn_sqlserver_get.Close()
            ' The COMPANY table holds company name and database name pairs. The Finish handler
            ' looks up databasename in this table to reject duplicate database names.
            Dim conn_sqlserver_get2 As New System.Data.SqlClient.SqlConnection(str_connection_config)
            If conn_sqlserver_get2.State = ConnectionState.Open Then conn_sqlserver_get2.Close()
            conn_sqlserver_get2.Open()
            Dim str_insert_database As String
            str_insert_database = "CREATE TABLE [dbo].[COMPANY](	[COMPANY] [nvarchar](max) NULL,[databasename] [nvarchar](max) NULL)"
            str_button = str_insert_database
            Dim createCompanyTableCommand As New SqlCommand(str_button, conn_sqlserver_get2)
            createCompanyTableCommand.ExecuteNonQuery()
            conn_sqlserver_get2.Close()
        Catch ex As Exception
            ' Any failed step lands here with error severity, and the steps already done stay
            ' done; for example, the settings file may already be rewritten when CREATE DATABASE
            ' fails.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmNewCompany.createconfig", Me, ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs as one serializable transaction, and every row of TblProgSetting gets the selected
    ''' index as SystemType. For index 6 it also seeds one currency row, but only if TblCurrency is
    ''' empty; UPDLOCK and HOLDLOCK keep that emptiness check and the insert together. An exception
    ''' before Commit disposes the transaction uncommitted, so neither change stays.
    ''' </summary>
    Private Sub SaveNewCompanySystemType()
        Using connection As New SqlConnection(str_connection_newdatabase)
            connection.Open()

            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Using command As New SqlCommand("UPDATE TblProgSetting SET SystemType=@SystemType", connection, transaction)
                    command.Parameters.Add("@SystemType", SqlDbType.BigInt).Value = SystemType.SelectedIndex
                    command.ExecuteNonQuery()
                End Using

                If SystemType.SelectedIndex = 6 Then
                    Using command As New SqlCommand("IF NOT EXISTS (SELECT 1 FROM dbo.TblCurrency WITH (UPDLOCK,HOLDLOCK)) BEGIN DECLARE @Inserted TABLE(ID bigint); INSERT dbo.TblCurrency(CurrName,CurrSarf,Del) OUTPUT INSERTED.CurrID INTO @Inserted VALUES(N'دينار ليبي',1,0); SELECT ID FROM @Inserted; END", connection, transaction)
                        ' OUTPUT returns the new CurrID. When the table already had rows, the IF
                        ' body is skipped, no row is returned and the result is Nothing, so CurrID
                        ' is left untouched.
                        Dim currencyId = command.ExecuteScalar()
                        If currencyId IsNot Nothing AndAlso Not IsDBNull(currencyId) Then
                            ' Only rows whose CurrID is NULL or 0 take the new currency, so an
                            ' existing setting is not overwritten.
                            Using updateCommand As New SqlCommand("UPDATE dbo.TblProgSetting SET CurrID=@id WHERE ISNULL(CurrID,0)=0", connection, transaction)
                                updateCommand.Parameters.Add("@id", SqlDbType.BigInt).Value = Convert.ToInt64(currencyId)
                                updateCommand.ExecuteNonQuery()
                            End Using
                        End If
                    End Using
                End If

                transaction.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Returns the lowest UserNo in the new database, which is handed to the hospital bootstrap. It
    ''' throws when TblUser is empty rather than returning a default.
    ''' </summary>
    Private Function ReadNewCompanyUserId() As Long
        Using connection As New SqlConnection(str_connection_newdatabase)
            Using command As New SqlCommand("SELECT TOP(1) UserNo FROM TblUser ORDER BY UserNo", connection)
                connection.Open()
                Dim userValue As Object = command.ExecuteScalar()
                If userValue Is Nothing OrElse IsDBNull(userValue) Then
                    Throw New InvalidOperationException("New company user is unavailable.")
                End If
                Return Convert.ToInt64(userValue)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' SyncButtons runs here as well as from SelectedPageChanged, so the buttons and status line
    ''' are refreshed even when the index does not change and no event fires.
    ''' </summary>
    Private Sub ShowStep(index As Integer)
        Steps.SelectedTabPageIndex = index
        SyncButtons()
    End Sub

    Private Sub GoToStep(index As Integer)
        If Steps.SelectedTabPageIndex <> index Then
            ShowStep(index)
        End If
    End Sub

    Private Sub Steps_SelectedPageChanged(sender As Object, e As TabPageChangedEventArgs) Handles Steps.SelectedPageChanged
        SyncButtons()
    End Sub

    ''' <summary>
    ''' Index 0 shows only Next, and index 1 shows Back and Finish. Any other non-zero index would
    ''' show Back alone with the step-1 status text.
    ''' </summary>
    Private Sub SyncButtons()
        Dim idx = Steps.SelectedTabPageIndex
        NextButton.Visible = (idx = 0)
        BackButton.Visible = (idx > 0)
        FinishButton.Visible = (idx = 1)
        If idx = 0 Then
            StatusLabel.Text = "اكتب اسم الشركة وراجع نوع النشاط وبداية العام المالي، ثم «التالي». لا يُنشأ شيء قبل «إنشاء الشركة»."
        Else
            StatusLabel.Text = "اكتب اسم مدير النظام وكلمة المرور، وأعد كتابتها للتأكيد (يمكنك إظهارها للتأكد)، ثم «إنشاء الشركة»."
        End If
    End Sub

    ''' <summary>
    ''' Checks only the two names before moving on; Finish checks them again, together with every
    ''' other field.
    ''' </summary>
    Private Sub NextButton_Click(sender As Object, e As EventArgs) Handles NextButton.Click
        If String.IsNullOrWhiteSpace(TXT_NAME.Text) Then
            StatusLabel.Text = "اكتب اسم الشركة أولًا."
            TXT_NAME.Select()
            Return
        End If
        If String.IsNullOrWhiteSpace(TXT_DATABASE.Text) Then
            StatusLabel.Text = "اكتب اسم قاعدة البيانات أولًا."
            TXT_DATABASE.Select()
            Return
        End If
        ShowStep(1)
        Txt_UserName.Select()
    End Sub

    Private Sub BackButton_Click(sender As Object, e As EventArgs) Handles BackButton.Click
        ShowStep(0)
    End Sub

    ''' <summary>
    ''' Ignored while a creation is running, so Escape cannot close the form in the middle of
    ''' building the database.
    ''' </summary>
    Private Sub CloseFromEsc()
        If _creatingCompany Then Return
        Close()
    End Sub

    Private Sub FrmNewCompany_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Only a bare Escape closes the form; Shift+Escape or Ctrl+Escape pass through unhandled.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None Then
            e.Handled = True
            CloseFromEsc()
        End If
    End Sub

    Private Sub FinishButton_Click(sender As Object, e As EventArgs) Handles FinishButton.Click
        ' The Cancel flag set by the handler is not read here. Success is shown by the form
        ' closing, and failure by the form staying open.
        Dim ce As New CancelEventArgs()
        wizardControl1_FinishClick(sender, ce)
    End Sub

    Private Sub ShowPasswordButton_Click(sender As Object, e As EventArgs) Handles ShowPasswordButton.Click
        ' Both password boxes are toggled together, so the confirmation box is always masked the
        ' same way as the password box.
        _passwordShown = Not _passwordShown
        TXT_PASS.Properties.UseSystemPasswordChar = Not _passwordShown
        TxtPassConfirm.Properties.UseSystemPasswordChar = Not _passwordShown
        ShowPasswordButton.Text = If(_passwordShown, "إخفاء كلمة المرور", "إظهار كلمة المرور")
        ShowPasswordButton.AccessibleName = ShowPasswordButton.Text
        ShowPasswordButton.ImageOptions.SvgImage = If(_passwordShown, HidePasswordImage, ShowPasswordImage)
    End Sub

    ''' <summary>
    ''' A second press while work runs is cancelled. Once the company is registered, a press only
    ''' closes the form. Each validation failure moves the wizard back to the step holding the
    ''' field, focuses it and returns. These Returns still pass through Finally, which clears
    ''' _creatingCompany.
    ''' </summary>
    Private Sub wizardControl1_FinishClick(sender As Object, e As CancelEventArgs)
        If _creatingCompany Then
            e.Cancel = True
            Return
        End If
        If _companyRegistered Then
            Close()
            Return
        End If

        _creatingCompany = True
        Dim databaseCreated As String = Nothing
        Dim databaseConnectionStringForCleanup As String = Nothing
        Dim registrationStarted As Boolean = False
        Try
            If TXT_DATABASE.Text.Length = 0 Then
                XtraMessageBox.Show("الرجاء التأكد من إدخال اسم قاعدة البيانات", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                GoToStep(0)
                TXT_DATABASE.Select()
                e.Cancel = True
                Return
            End If
            If TXT_NAME.Text.Length = 0 Then
                XtraMessageBox.Show("الرجاء التأكد من إدخال اسم الشـركـة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                GoToStep(0)
                TXT_NAME.Select()
                e.Cancel = True
                Return
            End If
            If Equals(Txt_UserName.Text, "") Then
                XtraMessageBox.Show("الرجاء التأكد من إدخال اسم المستخدم", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                GoToStep(1)
                Txt_UserName.Select()
                e.Cancel = True
                Return
            End If
            If Equals(TXT_PASS.Text, "") Then
                XtraMessageBox.Show("الرجاء التأكد من إدخال اسم كلمة المـرور", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                GoToStep(1)
                TXT_PASS.Select()
                e.Cancel = True
                Return
            End If
            ' Ordinal comparison, so the two entries must match character for character, including
            ' case.
            If Not String.Equals(TXT_PASS.Text, TxtPassConfirm.Text, StringComparison.Ordinal) Then
                GoToStep(1)
                StatusLabel.Text = "كلمتا المرور غير متطابقتين؛ أعد كتابة كلمة المرور نفسها في خانة التأكيد."
                TxtPassConfirm.Select()
                TxtPassConfirm.SelectAll()
                e.Cancel = True
                Return
            End If
            If SystemType.SelectedIndex < 0 Then
                XtraMessageBox.Show("الرجاء اختيار نوع النشاط", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                GoToStep(0)
                SystemType.Select()
                e.Cancel = True
                Return
            End If
            ' Index 6 forces the tree type to index 2 before the tree-type check runs, so that
            ' check always passes for it.
            If SystemType.SelectedIndex = 6 Then CmbTreeType.SelectedIndex = 2
            If CmbTreeType.SelectedIndex < 0 Or CmbTreeType.Text = "" Then
                XtraMessageBox.Show("الرجاء التأكد من إختيار نوع دليل الحسابات", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                GoToStep(0)
                CmbTreeType.Select()
                e.Cancel = True
                Return
            End If
            If YearStartDate.EditValue = Nothing OrElse Not IsDate(YearStartDate.EditValue) Then
                XtraMessageBox.Show("الرجاء التأكد من إدخال تاريخ بداية العام المالي", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                GoToStep(0)
                YearStartDate.Select()
                e.Cancel = True
                Return
            End If

            ' The wait form calls are wrapped in empty Try blocks so that a splash-screen failure
            ' never stops or masks the creation itself.
            Try : DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm() : Catch : End Try
            connectiondatatbase()
            Try
                ' The registry must exist before the duplicate check below, which reads COMPANY
                ' from it. If this fails, nothing has been created yet, so no cleanup is needed.
                SilaCompanyRegistryProvisioning.EnsureRegistry(BuildServerMasterConnectionString(), My.Settings.Company_db)
            Catch ex As Exception
                Try : DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm() : Catch : End Try
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmNewCompany.wizardControl1_FinishClick", Me, ex.Message, MessageBoxIcon.Error, "")
                e.Cancel = True
                Return
            End Try
            Dim xconnect As New System.Data.SqlClient.SqlConnection(My.Settings.serverCn)
            If xconnect.State = ConnectionState.Open Then xconnect.Close()
            xconnect.Open()

            Dim dt As New DataTable
            dt.Clear()
            Dim strcheck As String
            ' USE switches the server connection into the registry database for the lookup; the
            ' database name itself is passed as a parameter.
            strcheck = "USE " & My.Settings.Company_db & "; SELECT [databasename] from COMPANY where [databasename] = @databasename"
            Dim adpcheck = New SqlDataAdapter(strcheck, xconnect)
            adpcheck.SelectCommand.Parameters.AddWithValue("@databasename", TXT_DATABASE.Text)
            adpcheck.Fill(dt)
            If dt.Rows.Count > 0 Then
                XtraMessageBox.Show("اسم قاعدة البيانات موجود من مسبقـاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                GoToStep(0)
                TXT_DATABASE.Select()
                TXT_DATABASE.SelectAll()
                e.Cancel = True
                Return
            End If
            xconnect.Close()
            Dim str_ins_directory_database As String = Application.StartupPath + "\DATA"
            If System.IO.Directory.Exists(Application.StartupPath + "\DATA") = False Then
                System.IO.Directory.CreateDirectory(Application.StartupPath + "\DATA")
            End If
            If xconnect.State = ConnectionState.Open Then xconnect.Close()
            xconnect.Open()
            _creationStep = "create database"
            Try
                ' databaseCreated is set only after CreateDatabase succeeds, so cleanup can target
                ' only a database this run created.
                SilaNewCompanyDatabaseCreation.CreateDatabase(xconnect, TXT_DATABASE.Text.Trim(), str_ins_directory_database)
                databaseCreated = TXT_DATABASE.Text
            Catch ex As SqlException When SilaNewCompanyDatabaseCreation.IsDatabaseAlreadyExists(ex)
                If SilaNewCompanyDatabaseCreation.DatabaseHasSilaTables(xconnect, TXT_DATABASE.Text.Trim()) Then Throw
                Try : DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm() : Catch : End Try
                Dim reuse = XtraMessageBox.Show(Me, "توجد قاعدة فارغة بهذا الاسم من محاولة سابقة. متابعة الإنشاء عليها؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes
                Try : DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm() : Catch : End Try
                If Not reuse Then Throw
            End Try
            databaseConnectionStringForCleanup = str_connection_newdatabase
            xconnect.Close()
            ' The order matters: tables, final schema, provisioning, identity cache and then the
            ' system type, each later step working on what the earlier ones built. The current
            ' step name is kept in _creationStep for the failure log.
            _creationStep = "tables"
            create_tb()
            _creationStep = "schema finalisation"
            Dim itemMasterStartupDecision As SilaItemMasterMigrationStartupResult =
                SilaItemMasterMigrationSqlService.EnsureNewCompanyFinalSchema(str_connection_newdatabase, TelvaBexVersion, 0, 15000,
                                                                              IO.Path.Combine(Application.StartupPath, "AlterSQLTelvaBexTables.sql"))
            ' A negative decision becomes an exception that joins the user message and the
            ' diagnostic and keeps the original failure as its inner exception, so the catch below
            ' logs and cleans up as for any other failure.
            If Not SilaItemMasterStartupDecision.ShouldContinue(itemMasterStartupDecision) Then
                Throw New Exception(itemMasterStartupDecision.UserMessage & vbCrLf & itemMasterStartupDecision.Diagnostic, itemMasterStartupDecision.FailureException)
            End If
            _creationStep = "provisioning"
            VelratoNewCompanyProvisioning.Complete(str_connection_newdatabase)
            _creationStep = "schema finalisation"
            Dim identityCacheError As String = ""
            ' A failure to turn IDENTITY_CACHE off is only traced as a warning and does not stop
            ' the creation.
            If Not SilaDatabaseSchemaUpdateService.EnsureIdentityCacheOff(str_connection_newdatabase, identityCacheError) Then
                Trace.TraceWarning("New company IDENTITY_CACHE: " & identityCacheError)
            End If
            ' Runs after provisioning. It updates every TblProgSetting row, so with no rows it
            ' changes nothing.
            SaveNewCompanySystemType()
            ' Closed before the index-6 branch, which passes this form to HospitalBootstrapUi.Run.
            Try : DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm() : Catch : End Try

            If SystemType.SelectedIndex = 6 Then
                _creationStep = "medical setup"
                Dim medicalReadiness As MedicalSchemaReadinessResult =
                    MedicalSchemaReadinessService.InspectLaboratory(str_connection_newdatabase)
                If Not medicalReadiness.IsReady Then
                    Throw New MedicalSchemaNotReadyException(medicalReadiness)
                End If
                ' A bootstrap that returns False aborts before registration, so the company is not
                ' listed and the database is cleaned up.
                If Not HospitalBootstrapUi.Run(Me, str_connection_newdatabase, ReadNewCompanyUserId(), True) Then
                    Throw New InvalidOperationException("لم يكتمل إعداد النشاط الطبي؛ لم تُنشر الشركة في القائمة.")
                End If
            End If

            _creationStep = "registration"
            ' Set before insert_config so that a failure inside registration no longer drops the
            ' database; the message then asks for the company list to be re-read instead.
            ' _companyRegistered is set only after insert_config returns.
            registrationStarted = True
            insert_config()
            _companyRegistered = True
            Close()
        Catch ex As Exception
            e.Cancel = True
            ' Logs one line of fields: the UTC time in round-trip "O" format, the stage, the step,
            ' the exception type, and the SQL error numbers or None.
            Dim sqlNumbers = SilaNewCompanyDatabaseCreation.CollectSqlNumbers(FindSqlException(ex))
            VelratoStartupCoordinator.AppendStartupLog({
                            DateTime.UtcNow.ToString("O"),
                            "Stage=NewCompanyWizard",
                            "Step=" & _creationStep,
                            "ErrorType=" & ex.GetType().FullName,
                            "SqlNumbers=" & If(sqlNumbers.Count = 0, "None", String.Join(",", sqlNumbers))})
            ' Cleanup happens only when registration has not started and this run created the
            ' database. A cleanup error is captured separately so that it does not replace the
            ' original failure shown to the user.
            If Not registrationStarted AndAlso Not String.IsNullOrEmpty(databaseCreated) Then
                Try
                    SilaCompanyTemplate.RemoveFailedCreation(databaseConnectionStringForCleanup, databaseCreated)
                Catch cleanupError As Exception
                    VelratoFailureDiagnostics.Capture(cleanupError, "FrmNewCompany.Cleanup", "", Nothing)
                End Try
            End If
            ShowNewCompanyFailure(ex, registrationStarted)
        Finally
            ' Runs on success, on failure and on every validation Return, so the wait form is
            ' always closed and the re-entry flag is always cleared.
            Try : DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm() : Catch : End Try
            _creatingCompany = False
        End Try
    End Sub

    ''' <summary>
    ''' If the company is already registered, only a warning is shown and the form closes, because
    ''' the company is usable. Otherwise the message depends on whether registration had started.
    ''' Before registration it is built from the SQL error numbers, with a general text as the
    ''' fallback.
    ''' </summary>
    Private Sub ShowNewCompanyFailure(failure As Exception, registrationStarted As Boolean)
        If _companyRegistered Then
            FrmVelratoErrorDetails.ShowFailureWithSeverity("الشركة مسجلة ومتاحة، لكن لم يكتمل الإعداد الطبي. افتحها وأعد المحاولة من الإعدادات.",
                                    failure, "FrmNewCompany.Finish", Me, "", MessageBoxIcon.Warning, "")
            Close()
            Return
        End If

        Dim message As String
        If registrationStarted Then
            message = "تعذر تأكيد تسجيل الشركة. أعد قراءة قائمة الشركات قبل إعادة المحاولة."
        Else
            message = SilaNewCompanyDatabaseCreation.BuildFailureMessage(SilaNewCompanyDatabaseCreation.CollectSqlNumbers(FindSqlException(failure)), Nothing, "تعذر إكمال إنشاء الشركة. تحقق من اتصال الخادم وصلاحيات الإنشاء وتحديث قاعدة البيانات قبل إعادة المحاولة.")
        End If
        StatusLabel.Text = message
        FrmVelratoErrorDetails.ShowFailure(message, failure, "FrmNewCompany.Finish", Me, "", "")
    End Sub

    ''' <summary>
    ''' Walks the InnerException chain from the outermost exception and returns the first
    ''' SqlException found, or Nothing if there is none. For example, an InvalidOperationException
    ''' wrapping a SqlException returns the inner SqlException.
    ''' </summary>
    Private Shared Function FindSqlException(failure As Exception) As SqlException
        Dim current As Exception = failure
        Do While current IsNot Nothing
            Dim candidate = TryCast(current, SqlException)
            If candidate IsNot Nothing Then Return candidate
            current = current.InnerException
        Loop
        Return Nothing
    End Function

    Private Sub YearStartDate_DoubleClick(sender As Object, e As EventArgs) Handles YearStartDate.DoubleClick
        ' The date is built from its parts in the Gregorian calendar, so the result is the first of
        ' January of the current year whatever the culture.
        YearStartDate.EditValue = New Date(Now.Year, 1, 1)
    End Sub

End Class
