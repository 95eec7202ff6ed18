' Handles the company selector form's product branding, its activation button, the logo/sidebar
' toggle and opening or creating cloud companies. Product detection sets SystemTypeName, which in
' turn decides help-button visibility and the window caption. The two cloud methods share the
' _cloudLoading and _cloudOpening flags to block overlapping work, and they disable the grid while
' they run. Logo clicks, cloud opening and a window-wide input filter call
' CancelResidentAutomaticSelection, so user interaction stops any pending automatic choice. Async
' handlers check IsDisposed and _selectorClosing again after awaits before they touch the form.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Runtime.CompilerServices
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Partial Public Class FrmChoseCombany
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' A null name is treated as empty. Sila is tested before Pelvatix, so a name that contains both
    ''' picks Sila. A name with neither leaves SystemTypeName as it was.
    ''' </summary>
    Private Sub ApplyCompanySelectionProduct(companyDatabase As String)
        Dim databaseName As String = If(companyDatabase, String.Empty)

        ' The match is a case-insensitive substring test, so the product name can appear anywhere
        ' inside the database name.
        If databaseName.IndexOf(VelratoName, StringComparison.OrdinalIgnoreCase) >= 0 Then
            SystemTypeName = VelratoName
        ElseIf databaseName.IndexOf(PelvatixName, StringComparison.OrdinalIgnoreCase) >= 0 Then
            SystemTypeName = PelvatixName
        End If

        ' This runs even when nothing matched, so the help button and caption are refreshed from
        ' whatever SystemTypeName already held.
        UpdateCompanySelectionSupportAvailability()
    End Sub

    Private Sub UpdateCompanySelectionSupportAvailability()
        ' The help button is visible only when the policy reports the feature enabled for the
        ' current SystemTypeName against VelratoName.
        BtnHelp.Visible = ZaldaTorProductPolicy.IsEnabled(SystemTypeName, VelratoName)
        ApplySelectorProductCaption()
    End Sub

    Private Sub ApplySelectorProductCaption()
        ' Online support picks the window name; the same flag below decides whether the
        ' offline-only changes are applied.
        Dim selectorName As String = If(SilaCloudRuntime.SupportsOnline, "سيلا ERP", "ASAS ERP")
        Text = selectorName & " — الشركات"
        UpdateSelectorHeading()
        ' In offline mode the logo label gets a notice carrying the current year, and the cloud
        ' clients button is hidden. Nothing here shows that button again.
        If Not SilaCloudRuntime.SupportsOnline Then
            lbllogo.Text = "© " & Now.Year & " Contoso Software. All Rights Reserved"
            BtnCloudClients.Visible = False
        End If
    End Sub

    Private Function TryPrepareCompanySelectionSupportIdentity() As Boolean
        ' When both identity values are already filled, the loader is skipped.
        If Not String.IsNullOrWhiteSpace(GlobalVariables.ActivationKeyCode) _
           AndAlso Not String.IsNullOrWhiteSpace(GlobalVariables.MachineSerial) Then
            Return True
        End If

        Try
            ' The loader runs at most once per call. A failure is logged by exception type name
            ' only, and the method then reports from the values as they stand.
            _companySelectionLicenseLoader.Invoke()
        Catch ex As Exception
            Trace.WriteLine("Company-selection support identity load failed: " & ex.GetType().Name)
        End Try

        Return Not String.IsNullOrWhiteSpace(GlobalVariables.ActivationKeyCode) _
           AndAlso Not String.IsNullOrWhiteSpace(GlobalVariables.MachineSerial)
    End Function

    Private Function FocusedCompanySupportValue(fieldName As String) As String
        ' This returns empty when there is no grid, no rows or a negative focused handle, so
        ' callers never read a cell from a non-data row.
        If GridView1 Is Nothing OrElse GridView1.RowCount <= 0 OrElse GridView1.FocusedRowHandle < 0 Then
            Return String.Empty
        End If

        Try
            ' Convert.ToString turns Nothing or DBNull into an empty string before trimming, and
            ' any read error also yields empty.
            Return Convert.ToString(GridView1.GetFocusedRowCellValue(fieldName)).Trim()
        Catch
            Return String.Empty
        End Try
    End Function

    Private Sub BtnActivation_Click(sender As Object, e As EventArgs) Handles BtnActivation.Click
        ShowSelectorLogo()
        ' Online mode does not use the local licence flow at all; it promotes the cloud company
        ' and stops.
        If SilaCloudRuntime.IsOnline Then
            PromoteCloudCompany()
            Return
        End If
        AnyButton_Click(Nothing, Nothing)
        Select Case SilaActivationRuntime.CaptureLicenseWork().Route
            ' On the legacy route, an activation that is already stored only shows its details.
            ' Otherwise the activation form opens without closing or restarting the application,
            ' and a Yes result goes on to the new-database flow.
            Case SilaLicenseRoute.Legacy
                If SilaActivationRuntime.PeekStoredActivation() Then
                    Using activationInfo As New frmActivationInfo()
                        activationInfo.ShowDialog(Me)
                    End Using
                    Return
                End If
                Using activationForm As New frmActivate()
                    activationForm.CloseApplicationOnCancel = False
                    activationForm.RestartApplicationAfterActivation = False
                    activationForm.InitialHint = "اختر الشركة أولًا، أو أدخل كود جهاز جديد."
                    If activationForm.ShowDialog(Me) = DialogResult.Yes Then
                        BtnNewDB_Click(Nothing, Nothing)
                    End If
                End Using
                Return
        End Select
        ' For the non-legacy route, the local licence state is initialized first, so both its
        ' status and the device binding status below reflect current storage.
        Dim initialization = SilaActivationRuntime.EnsureLocalLicenseInitialized(True, Nothing, False)
        Dim bindingStatus = SilaActivationRuntime.LocalDeviceBindingStatus
        ' The details dialog takes priority when a reset is pending, or when initialization
        ' neither requires activation nor failed but the device is missing or needs verification.
        If SilaActivationRuntime.IsActivationResetPending OrElse
           (initialization.Status <> SilaLocalLicenseInitializationStatus.ActivationRequired _
            AndAlso initialization.Status <> SilaLocalLicenseInitializationStatus.LoadFailed _
            AndAlso (bindingStatus = SilaDeviceBindingStatus.MissingDevice _
                     OrElse bindingStatus = SilaDeviceBindingStatus.VerificationRequired)) Then
            Using activationInfo As New frmActivationInfo()
                activationInfo.ShowDialog(Me)
                If activationInfo.ActivationWasCleared Then
                    VelratoStartupCoordinator.HandleLocalActivationCleared()
                End If
            End Using
            Return
        End If
        Select Case initialization.Status
            Case SilaLocalLicenseInitializationStatus.ActivationReset
                Using activationInfo As New frmActivationInfo()
                    activationInfo.ShowDialog(Me)
                    If activationInfo.ActivationWasCleared Then
                        VelratoStartupCoordinator.HandleLocalActivationCleared()
                    End If
                End Using
                Return
            ' Statuses in this numeric range other than ActivationReset reach this branch, which
            ' was already taken above. Any other status ends the handler without showing anything.
            Case 1 To 7
                ' The message is not shown for ActivationRequired, because the activation form
                ' itself follows. AuthoritativeStop gets a different caption from the other
                ' statuses.
                If initialization.Status <> SilaLocalLicenseInitializationStatus.ActivationRequired _
                   AndAlso Not String.IsNullOrWhiteSpace(initialization.Message) Then
                    XtraMessageBox.Show(initialization.Message,
                                        If(initialization.Status = SilaLocalLicenseInitializationStatus.AuthoritativeStop, "الاشتراك", "التفعيل"),
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Information)
                End If
                Dim replacementResult As DialogResult
                Using activationForm As New frmActivate()
                    activationForm.CloseApplicationOnCancel = False
                    activationForm.RestartApplicationAfterActivation = False
                    replacementResult = activationForm.ShowDialog(Me)
                    ' Only OK or Yes continues; cancelling or closing the dialog ends the handler
                    ' inside the Using, so the form is still disposed.
                    Select Case replacementResult
                        Case DialogResult.OK, DialogResult.Yes
                        Case Else
                            Return
                    End Select
                End Using
                If replacementResult = DialogResult.Yes Then
                    BtnNewDB_Click(Nothing, Nothing)
                    Return
                End If
                ' After OK the route is captured again, because activation may have switched it to
                ' legacy, in which case no local initialization is repeated.
                Dim captureAfterDialog = SilaActivationRuntime.CaptureLicenseWork()
                If captureAfterDialog.Route = SilaLicenseRoute.Legacy Then
                    Return
                End If
                ' Initialization is repeated so the result of the dialog is checked. A reset gets
                ' the details dialog, and any other outcome with a message is reported as a
                ' warning.
                initialization = SilaActivationRuntime.EnsureLocalLicenseInitialized(True, Nothing, False)
                If initialization.Status = SilaLocalLicenseInitializationStatus.ActivationReset Then
                    Using activationInfo As New frmActivationInfo()
                        activationInfo.ShowDialog(Me)
                        If activationInfo.ActivationWasCleared Then
                            VelratoStartupCoordinator.HandleLocalActivationCleared()
                        End If
                    End Using
                ElseIf Not String.IsNullOrWhiteSpace(initialization.Message) Then
                    XtraMessageBox.Show(initialization.Message,
                                        "التفعيل",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Exclamation)
                End If
                Return
        End Select
    End Sub

    Private Sub PictureEditLogo_Click(sender As Object, e As EventArgs) Handles PictureEditLogo.Click
        ' Opening the sidebar counts as user interaction, so any pending automatic company
        ' selection is cancelled first.
        CancelResidentAutomaticSelection()
        SidebarTools.Visible = True
        PictureEditLogo.Visible = False
        BtnNewDB.Select()
    End Sub

    Private Sub PictureEditLogo_KeyDown(sender As Object, e As KeyEventArgs) Handles PictureEditLogo.KeyDown
        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Space Then
            e.Handled = True
            ' SuppressKeyPress stops the key's character from reaching the control, so Enter or
            ' Space triggers one click and no further key handling.
            e.SuppressKeyPress = True
            PictureEditLogo_Click(sender, EventArgs.Empty)
        End If
    End Sub

    Private Sub ShowSelectorLogo()
        SidebarTools.Visible = False
        PictureEditLogo.Visible = True
        ' Refresh repaints the sidebar right away instead of waiting for the next paint cycle.
        SidebarContent.Refresh()
    End Sub

    Private Sub BtnReturnLogo_Click(sender As Object, e As EventArgs) Handles BtnReturnLogo.Click
        ShowSelectorLogo()
        PictureEditLogo.Select()
    End Sub

    ''' <summary>
    ''' This application-wide filter cancels automatic selection whenever a message from the listed
    ''' set targets a control inside the owner form.
    ''' </summary>
    Private NotInheritable Class ResidentCompanyInputFilter
        Implements IMessageFilter

        Private ReadOnly owner As FrmChoseCombany

        Public Sub New(form As FrmChoseCombany)
            owner = form
        End Sub

        Public Function PreFilterMessage(ByRef message As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            Select Case message.Msg
                Case &H100, &H102, &H104, &H106, &H10F, &H201, &H204, &H207, &H20A
                    ' FromChildHandle resolves the window handle to its control. Walking Parent
                    ' upward then matches input aimed at any nested child of the owner, and stops
                    ' at the top of the chain when the input belongs to another window.
                    Dim inputControl = Control.FromChildHandle(message.HWnd)
                    Do While inputControl IsNot Nothing
                        If inputControl Is owner Then
                            If Not owner.IsDisposed Then
                                owner.CancelResidentAutomaticSelection()
                            End If
                            Exit Do
                        End If
                        inputControl = inputControl.Parent
                    Loop
            End Select

            ' Returning False lets every message continue to its target, so the filter only
            ' observes input and never consumes it.
            Return False
        End Function
    End Class

    Private Async Sub OpenCloudCompany()
        ' Re-entry is blocked while a load or open is running, and the focused row must be a data
        ' row rather than a group row.
        If _cloudLoading OrElse _cloudOpening OrElse Not GridView1.IsDataRow(GridView1.FocusedRowHandle) Then
            Return
        End If

        CancelResidentAutomaticSelection()
        _cloudOpening = True
        GridControl1.Enabled = False
        Dim branchSession As SqlClient.SqlConnection = Nothing
        ' The activation context version captured here lets the method abandon the open if the
        ' context changed while the authorization await was pending.
        Dim version = SilaCloudRuntime.ActivationContextVersion
        Try
            Dim databaseName As String = Convert.ToString(GridView1.GetFocusedRowCellValue("databasename"))
            Dim companyName As String = Convert.ToString(GridView1.GetFocusedRowCellValue("COMPANY"))
            If VelratoBranchProfileStore.HasAny() Then
                ' When branch profiles exist, the fallback attempt runs first; any non-zero result
                ' means it handled the open, so the cloud path stops.
                If Await TryBranchFallbackAtOpenAsync(databaseName, companyName, False) <> 0 Then
                    Return
                End If
            End If
            Await SilaCloudRuntime.AuthorizeCompanyOpenAsync(databaseName, _cloudCreateCancellation.Token)
            If IsDisposed OrElse _selectorClosing OrElse version <> SilaCloudRuntime.ActivationContextVersion Then
                Return
            End If
            Dim connectionString As String = SilaCloudRuntime.ConnectionString(SilaCloudRuntime.Profile.RegistryDatabase)
            Await VelratoStartupCoordinator.StartCompanySession(Me, Nothing, connectionString, databaseName, False,
                                                             Function() MarkSelectorCompleted(), Nothing)
            ' If the started session took over this connection, the local reference is cleared so
            ' the Finally block does not dispose a connection that is now in use.
            If ReferenceEquals(OBJ.SQLconn, branchSession) Then
                branchSession = Nothing
            End If
        Catch ex As UnauthorizedAccessException
            If Not IsDisposed AndAlso Not _selectorClosing Then FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmChoseCombany.OpenCloudCompany", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        Catch ex As SilaCloudRequestException
            If Not IsDisposed AndAlso Not _selectorClosing Then FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmChoseCombany.OpenCloudCompany", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        Catch ex As Exception
            ' Other failures show a fixed message stating that no switch to a local connection was
            ' made, instead of the exception text.
            If Not IsDisposed AndAlso Not _selectorClosing Then
                XtraMessageBox.Show(Me,
                                    "تعذر فتح الشركة السحابية. لم يتم التحويل إلى اتصال محلي.",
                                    "فتح الشركة",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Exclamation)
            End If
        Finally
            If branchSession IsNot Nothing Then branchSession.Dispose()
            ' The flag is reset even when the form is closing, but controls are re-enabled only
            ' while the form is still alive.
            _cloudOpening = False
            If Not IsDisposed AndAlso Not _selectorClosing Then GridControl1.Enabled = True
        End Try
    End Sub

    Private Async Sub CreateCloudCompany()
        If _cloudLoading OrElse _cloudOpening Then Return
        ' Without a bound cloud account the trial welcome is shown instead of any creation step.
        If Not SilaCloudRuntime.IsBound Then
            ShowTrialWelcome()
            Return
        End If
        Dim adminRequired = False
        _cloudOpening = True
        GridControl1.Enabled = False
        BtnNewDB.Enabled = False
        Try
            ' A pending administration request, or a server answer that creation needs
            ' administration, skips name entry and routes to the administration screen after
            ' cleanup.
            If SilaCloudRuntime.PendingAdministration() IsNot Nothing Then
                adminRequired = True
            Else
                Dim companyName As String = SilaCloudRuntime.PendingCompanyName
                ' A pending company name is reused. Only when none exists is the user asked, after
                ' the server confirms administration is not required.
                If String.IsNullOrWhiteSpace(companyName) Then
                    adminRequired = Await SilaCloudRuntime.CompanyCreationRequiresAdministrationAsync(_cloudCreateCancellation.Token)
                    If IsDisposed OrElse _selectorClosing Then Return
                    If Not adminRequired Then
                        Using nameEditor As New TextEdit()
                            nameEditor.Properties.MaxLength = 200
                            Dim args As New XtraInputBoxArgs() With {
                                .Owner = Me,
                                .Caption = "إضافة نشاط",
                                .Prompt = "اسم الشركة أو النشاط",
                                .Editor = nameEditor,
                                .DefaultResponse = ""
                            }
                            ' Convert.ToString maps a cancelled input box result to empty, which
                            ' the next line treats as abandoning creation.
                            companyName = Convert.ToString(XtraInputBox.Show(args)).Trim()
                        End Using
                        If String.IsNullOrWhiteSpace(companyName) Then Return
                    End If
                End If
                If Not adminRequired Then
                    Dim supplied As String = FrmCloudTrial.AskInitialPassword(Me, SilaCloudRuntime.Profile.CustomerName)
                    ' A Nothing result from the password prompt means the user cancelled, so no
                    ' creation request is sent.
                    If supplied Is Nothing Then Return
                    Dim job = Await SilaCloudRuntime.CreateCompanyAsync(companyName, _cloudCreateCancellation.Token, supplied)
                    If IsDisposed OrElse _selectorClosing Then Return
                    If job IsNot Nothing Then
                        XtraMessageBox.Show(Me, job.Message, "إضافة نشاط", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            End If
        Catch ex As OperationCanceledException
        Catch ex As SilaCloudRequestException When ex.ServerCode = "COMPANY_ADMINISTRATION_REQUIRED"
            adminRequired = True
        Catch ex As Exception
            If Not IsDisposed AndAlso Not _selectorClosing Then
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
ex, "FrmChoseCombany.CreateCloudCompany", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            End If
        Finally
            _cloudOpening = False
            If Not IsDisposed AndAlso Not _selectorClosing Then
                GridControl1.Enabled = True
                BtnNewDB.Enabled = True
            End If
        End Try
        ' The follow-up runs only if the form is alive and still online. It either opens
        ' administration or reloads the company list, including after a failed attempt.
        If Not IsDisposed AndAlso Not _selectorClosing AndAlso SilaCloudRuntime.IsOnline Then
            If adminRequired Then
                OpenCloudAdministration()
            Else
                RefreshCloudCompanies(False)
            End If
        End If
    End Sub
End Class
