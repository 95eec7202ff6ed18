' Shows one medical service order in a dialog. The user can write its documentation text, save it,
' complete or cancel the order, open lab result entry and archive attachments. LoadService is the
' hub: it loads the context, checks that it belongs to the selected department and patient, fills
' the editor and grids, and recalculates which commands are enabled. Every action that writes, and
' every child dialog, ends with LoadService, so the screen always shows the stored state. The
' binding, dirty and changed flags track loading, unsaved text and whether anything was written.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base

Public Class FrmMedicalServiceExecution

    ''' <summary>
    ''' Holds the loaded service context. It is Nothing before loading or after a failed load, and
    ''' every command handler checks it before using it.
    ''' </summary>
    Private current As MedicalServiceContext
    ''' <summary>
    ''' Is True only while LoadService fills the editor, so the EditValueChanged event raised by
    ''' that fill does not mark the text as edited.
    ''' </summary>
    Private binding As Boolean
    ''' <summary>
    ''' Records unsaved edits in DocumentationEditor. While it is set, the lab, archive and cancel
    ''' commands are blocked, and refreshing or closing asks the user to confirm discarding the
    ''' edits.
    ''' </summary>
    Private dirty As Boolean
    ''' <summary>
    ''' Is set by any successful write or child dialog change and is never reset, so WasChanged
    ''' reports whether anything was written during the form's lifetime.
    ''' </summary>
    Private changed As Boolean

    ''' <summary>
    ''' The caller must set these properties before the form loads, because the Load event runs
    ''' LoadService immediately.
    ''' </summary>
    Public Property ConnectionString As String
    Public Property ServiceOrderId As Guid
    Public Property SelectedEiadaNo As Long
    ''' <summary>
    ''' A value of zero or less skips the patient ownership check in LoadService.
    ''' </summary>
    Public Property SelectedSickNo As Long
    Public Property ReadOnlyMode As Boolean

    Public ReadOnly Property WasChanged() As Boolean
        Get
            Return changed
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        ' Starts with every command disabled; since current is Nothing at this point, the guidance
        ' text asks the user to open a service.
        SetAvailable(False)
    End Sub

    ''' <summary>
    ''' Creates a new resource manager on each call and looks up the key in this form's resources,
    ''' so a missing key gives Nothing.
    ''' </summary>
    Private Function Caption(ByVal key As String) As String
        Return New System.ComponentModel.ComponentResourceManager(GetType(FrmMedicalServiceExecution)).GetString(key)
    End Function

    Private Sub SetAvailable(ByVal available As Boolean)
        ' ReadOnlyMode always wins. Complete is offered only for non-lab services. Cancel is also
        ' offered for a Completed service that is not editable, but only if the user has the
        ' Cancel permission for the service's department. Example: ReadOnlyMode is off and a
        ' Completed service is read-only, so available is False; Save and Complete are disabled,
        ' and Cancel depends on the permission check.
        available = available AndAlso Not ReadOnlyMode
        BtnSave.Enabled = available : BtnComplete.Enabled = available AndAlso current IsNot Nothing AndAlso Not current.IsLab
        BtnCancel.Enabled = Not ReadOnlyMode AndAlso current IsNot Nothing AndAlso (available OrElse current.Status = "Completed") AndAlso
                            MedicalServicePermissions.IsAllowed("Cancel", MedicalClinicalSql.UserNo(), current.EiadaNo)
        ' Lab and Archive do not depend on available, because their dialogs receive ReadOnlyMode
        ' themselves.
        BtnLab.Enabled = current IsNot Nothing AndAlso current.IsLab : BtnArchive.Enabled = current IsNot Nothing : DocumentationEditor.Properties.ReadOnly = Not available
        ' The guidance text is chosen in this order: no service loaded, not editable, lab service,
        ' then the general case.
        If current Is Nothing Then
            WorkflowGuidance.Text = "افتح خدمة من قائمة القسم."
        ElseIf Not available Then
            WorkflowGuidance.Text = "هذه الخدمة للقراءة فقط."
        ElseIf current.IsLab Then
            WorkflowGuidance.Text = "افتح «النتيجة» لإدخال نتائج التحليل ثم احفظها."
        Else
            WorkflowGuidance.Text = "اكتب النتيجة أو الملاحظة ثم اضغط «حفظ وإنهاء»؛ و«حفظ» يبقيها مفتوحة لإكمالها لاحقاً."
        End If
        WorkflowGuidance.ToolTip = WorkflowGuidance.Text
    End Sub

    Private Sub LoadService()
        ' Disables the commands first, so that a failure anywhere below leaves them off.
        SetAvailable(False)
        Try
            If ServiceOrderId = Guid.Empty OrElse SelectedEiadaNo <= 0 Then Throw New InvalidOperationException("افتح الخدمة من قائمة خدمات القسم.")
            Dim loaded As MedicalServiceContext = MedicalServiceExecutionService.LoadContext(ConnectionString, ServiceOrderId, MedicalClinicalSql.UserNo())
            ' A context from another department or another patient is rejected before it is
            ' assigned. The Catch block then clears the whole form.
            If loaded.EiadaNo <> SelectedEiadaNo Then Throw New UnauthorizedAccessException("الخدمة لا تخص القسم المحدد.")
            If SelectedSickNo > 0 AndAlso loaded.SickNo <> SelectedSickNo Then Throw New UnauthorizedAccessException("الخدمة لا تخص المريض المحدد.")
            current = loaded
            ' Set before the editor text is assigned, so the programmatic change does not count as
            ' an edit.
            binding = True
            DocumentationEditor.Text = If(current.Documentation, String.Empty)
            HeaderLabel.Text = current.ItemName
            DescriptionLabel.Text = current.SickName & "   |   رقم الملف: " & current.SickNo.ToString() & "   |   " & current.EiadaName & "   |   " & current.DocName & "   |   الطلب: " & current.FatoraID.ToString()
            EvidenceGrid.DataSource = MedicalServiceExecutionService.ReadAttachments(current, MedicalClinicalSql.UserNo())
            ' Blanks the restricted reasons before the table is bound to the grid.
            Dim events As DataTable = MedicalServiceExecutionService.ReadEvents(current, MedicalClinicalSql.UserNo()) : HideLabOnlyReasons(events) : HistoryGrid.DataSource = events
            ' The dirty flag is cleared only after the editor holds the stored text. Editability
            ' then follows the context's IsReadOnly flag.
            StatusLabel.Text = StatusCaption(current.Status) : dirty = False : SetAvailable(Not current.IsReadOnly)
        Catch ex As Exception
            ' Any failure, including a failed ownership check, leaves the form empty with commands
            ' disabled and shows the diagnostic message in the status label.
            current = Nothing : EvidenceGrid.DataSource = Nothing : HistoryGrid.DataSource = Nothing : SetAvailable(False)
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmMedicalServiceExecution.LoadService", ex.Message)
        Finally
            ' Runs on both success and failure, so edit tracking always resumes.
            binding = False
        End Try
    End Sub

    ''' <summary>
    ''' Only the four known statuses are looked up in the resources; any other value is shown
    ''' unchanged.
    ''' </summary>
    Private Function StatusCaption(ByVal status As String) As String
        Select Case status
            Case "Pending", "InProgress", "Completed", "Cancelled"
                Return Caption(status)
            Case Else
                Return status
        End Select
    End Function

    ''' <summary>
    ''' Translates history cells only for display. A creator of "0" is shown as the administrator
    ''' caption. Event types not listed here keep their raw value.
    ''' </summary>
    Private Sub HistoryDisplay(ByVal sender As Object, ByVal e As CustomColumnDisplayTextEventArgs) Handles HistoryView.CustomColumnDisplayText
        If e.Column Is colHistoryNewStatus Then e.DisplayText = StatusCaption(Convert.ToString(e.Value))
        If e.Column Is colHistoryCreatedBy AndAlso Convert.ToString(e.Value) = "0" Then e.DisplayText = Caption("Administrator")
        If e.Column Is colHistoryEventType Then
            Select Case Convert.ToString(e.Value)
                Case "Published", "DocumentationSaved", "StatusChanged", "AttachmentAdded", "AttachmentDeleted", "InvoiceCancellation",
                     "InvoiceDeleted"
                    e.DisplayText = Caption(Convert.ToString(e.Value))
                Case "SpecimenRejected"
                    e.DisplayText = "عينة مرفوضة"
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Clears the Reason of SpecimenRejected rows in place when the current user may not see
    ''' lab-only notes. It does nothing if the table is Nothing, the user has that permission, or
    ''' either column is missing.
    ''' </summary>
    Friend Shared Sub HideLabOnlyReasons(ByVal events As DataTable)
        If events Is Nothing OrElse MedicalServicePermissions.CanSeeLabOnlyNotes() OrElse Not events.Columns.Contains("EventType") OrElse Not events.Columns.Contains("Reason") Then Return
        For Each row As DataRow In events.Rows
            If Convert.ToString(row("EventType"), System.Globalization.CultureInfo.InvariantCulture) = "SpecimenRejected" Then row("Reason") = String.Empty
        Next
    End Sub

    ''' <summary>
    ''' Returns False when no service is loaded. When the text has unsaved edits, it also returns
    ''' False, tells the user to save first and moves focus to Save.
    ''' </summary>
    Private Function RequireSavedEditor() As Boolean
        If current Is Nothing Then Return False
        If dirty Then StatusLabel.Text = "توجد تعديلات غير محفوظة. احفظ ما كتبته أولاً ثم أكمل." : BtnSave.Focus() : Return False
        Return True
    End Function

    Private Sub FormLoaded(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        LoadService()
    End Sub

    Private Sub DocumentationChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DocumentationEditor.EditValueChanged
        If Not binding Then dirty = True
    End Sub

    Private Sub SaveClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSave.Click
        ' After a successful save, the form reloads so status, history and attachments match the
        ' stored data. If the save throws, dirty stays True because SaveCurrentText clears it only
        ' after success.
        If current Is Nothing OrElse ReadOnlyMode Then Return
        Try
            SaveCurrentText() : LoadService()
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmMedicalServiceExecution.SaveClicked", ex.Message)
        End Try
    End Sub

    Private Sub SaveCurrentText()
        ' The laboratory number is passed only when it is positive; otherwise Nothing is sent. The
        ' lab result is passed back unchanged, so only the documentation text comes from the
        ' editor.
        Dim laboratoryNo As Long? = Nothing : If current.LabMahlolNo > 0 Then laboratoryNo = current.LabMahlolNo
        ' The context returned by the service replaces current.
        current = MedicalServiceExecutionService.SaveDocumentation(current, DocumentationEditor.Text, current.LabResult, laboratoryNo, MedicalClinicalSql.UserNo())
        dirty = False : changed = True
    End Sub

    Private Sub LabClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnLab.Click
        ' Requires saved text, so the lab dialog works from the stored context. After the dialog
        ' closes, its WasChanged is merged into changed and the form reloads.
        If Not RequireSavedEditor() OrElse Not current.IsLab Then Return
        Try
            Using result As New FrmLabResultEditor() : result.Context = current : result.ReadOnlyMode = ReadOnlyMode : result.ShowDialog(Me) : changed = changed OrElse result.WasChanged : End Using : LoadService()
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmMedicalServiceExecution.LabClicked", ex.Message)
        End Try
    End Sub

    Private Sub ArchiveClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnArchive.Click
        If Not RequireSavedEditor() Then Return
        Try
            ' The archive counts as a change only when the scanner reports at least one saved
            ' service file row.
            Using archive As New FrmScanner() : archive.ConfigureService(current, ReadOnlyMode) : archive.ShowDialog(Me) : changed = changed OrElse archive.SavedServiceFiles.Rows.Count > 0 : End Using : LoadService()
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmMedicalServiceExecution.ArchiveClicked", ex.Message)
        End Try
    End Sub

    Private Sub CompleteClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnComplete.Click
        ' Lab services are completed through their result workflow, not from this button.
        If ReadOnlyMode OrElse current Is Nothing OrElse current.IsLab Then Return
        Try
            ' Saves unsaved text before completing, so the written documentation is not lost. If
            ' the save succeeds and the status change then fails, current already holds the saved
            ' context and no reload happens.
            If dirty Then SaveCurrentText()
            current = MedicalServiceExecutionService.ChangeStatus(current, "Completed", String.Empty, MedicalClinicalSql.UserNo())
            changed = True : LoadService()
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmMedicalServiceExecution.CompleteClicked", ex.Message)
        End Try
    End Sub

    Private Sub CancelClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnCancel.Click
        ' OrElse evaluates RequireSavedEditor first, so current is known to be loaded when the
        ' permission check reads its department number. The permission is checked again here, at
        ' click time.
        If ReadOnlyMode OrElse Not RequireSavedEditor() OrElse Not MedicalServicePermissions.IsAllowed("Cancel", MedicalClinicalSql.UserNo(), current.EiadaNo) Then Return
        Dim reason As String = XtraInputBox.Show(Caption("CancelReason"), Caption("Cancel"), String.Empty)
        ' An empty or whitespace-only reason aborts the cancellation without any write.
        If String.IsNullOrWhiteSpace(reason) Then Return
        Try
            current = MedicalServiceExecutionService.ChangeStatus(current, "Cancelled", reason, MedicalClinicalSql.UserNo())
            changed = True : LoadService()
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmMedicalServiceExecution.CancelClicked", ex.Message)
        End Try
    End Sub

    Private Sub RefreshClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnRefresh.Click
        ' Reloads immediately when there are no edits; otherwise it reloads only after the user
        ' confirms discarding them.
        If Not dirty OrElse XtraMessageBox.Show(Me, Caption("ConfirmDiscard"), Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then LoadService()
    End Sub

    Private Sub ClosingExecution(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing stops unless the user confirms discarding unsaved text.
        If dirty AndAlso XtraMessageBox.Show(Me, Caption("ConfirmDiscard"), Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then e.Cancel = True
    End Sub

    Private Sub ExecutionKeys(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        ' Escape goes through Close, so the discard prompt in ClosingExecution still applies.
        If e.KeyCode = Keys.Escape Then e.Handled = True : e.SuppressKeyPress = True : Close()
    End Sub

    Private Shared Function LoadSvg(ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal key As String) As DevExpress.Utils.Svg.SvgImage
        ' The resource string holds SVG markup; it is converted to UTF-8 bytes and parsed from an
        ' in-memory stream.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Private Shared Sub ConfigurePage(ByVal page As DevExpress.XtraTab.XtraTabPage, ByVal name As String, ByVal caption As String, ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager)
        page.Name = name : page.Text = caption
        page.ImageOptions.SvgImage = LoadSvg(resources, iconKey) : page.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
    End Sub

    ''' <summary>
    ''' Links the view to the grid as its main view, makes it non-editable, and centres header and
    ''' row text both horizontally and vertically.
    ''' </summary>
    Private Shared Sub ConfigureGrid(ByVal grid As DevExpress.XtraGrid.GridControl, ByVal view As DevExpress.XtraGrid.Views.Grid.GridView, ByVal gridName As String, ByVal viewName As String)
        grid.Name = gridName : grid.Dock = System.Windows.Forms.DockStyle.Fill
        grid.MainView = view : grid.ViewCollection.Add(view) : view.Name = viewName : view.GridControl = grid : view.OptionsBehavior.Editable = False
        view.OptionsView.ShowGroupPanel = False : view.OptionsView.ShowIndicator = False : view.OptionsSelection.EnableAppearanceFocusedCell = False
        For Each style As DevExpress.Utils.AppearanceObject In New DevExpress.Utils.AppearanceObject() {view.Appearance.HeaderPanel, view.Appearance.Row}
            style.Options.UseTextOptions = True : style.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center : style.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
    End Sub

    Private Shared Sub ConfigureColumn(ByVal column As DevExpress.XtraGrid.Columns.GridColumn, ByVal name As String, ByVal fieldName As String, ByVal caption As String, ByVal index As Integer, ByVal width As Integer)
        column.Name = name : column.FieldName = fieldName : column.Caption = caption : column.Visible = True : column.VisibleIndex = index : column.Width = width
    End Sub

    ''' <summary>
    ''' Gives every command button the same 110 by 41 size, light paint style, font and 20-pixel
    ''' icon on the right, and removes it from the tab order.
    ''' </summary>
    Private Shared Sub ConfigureCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal name As String, ByVal caption As String, ByVal hint As String, ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager)
        button.Name = name : button.AccessibleName = caption : button.Text = caption : button.ToolTip = hint : button.Size = New System.Drawing.Size(110, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0) : button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!) : button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey) : button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20) : button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight : button.TabStop = False
    End Sub

End Class
