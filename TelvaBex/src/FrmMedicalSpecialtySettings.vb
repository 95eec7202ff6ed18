Imports System.ComponentModel
Imports DevExpress.XtraEditors
Public Class FrmMedicalSpecialtySettings

    Public Property SelectedEiadaNo As Long
    Public Property ConnectionString As String = String.Empty
    ''' <summary>False يمنع تعديل ربط نماذج القسم.</summary>
    Public Property CanEditMappings As Boolean = True

    ''' <summary>
    ''' The result of the last load. It is Nothing until a load succeeds and again after a load
    ''' fails, and SaveClick refuses to save while it is Nothing. Its Revision is sent back with
    ''' each save.
    ''' </summary>
    Private selection As MedicalSpecialtySelection
    ''' <summary>
    ''' Records which SelectedEiadaNo the shown check marks came from. SaveClick compares it with
    ''' the current number so marks loaded for one clinic are not saved under another.
    ''' </summary>
    Private loadedClinicNo As Long


    ''' <summary>
    ''' Before loading, editing is locked and selection is cleared, so a failed load leaves the list
    ''' and save button disabled. After a successful load, each list item gets its caption and its
    ''' check mark from the loaded module keys. Editing is then unlocked only when CanEditMappings,
    ''' the service permission check and selection.CanPersist all allow it.
    ''' </summary>
    Public Sub RefreshMappings()
        BtnSave.Enabled = False
        ModuleList.Enabled = False
        selection = Nothing
        Try
            selection = MedicalSpecialtySettingsService.LoadSelection(ConnectionString, SelectedEiadaNo, 0L, String.Empty)
            loadedClinicNo = SelectedEiadaNo
            ClinicLabel.Text = $"القسم: {selection.EiadaName}   |   رقمه: {SelectedEiadaNo.ToString()}"

            For i As Integer = 0 To ModuleList.Items.Count - 1
                ' Each item's Value holds the module key. Its visible Description is replaced with
                ' the Arabic caption for that key.
                ModuleList.Items(i).Description = ModuleArabicCaption(CStr(CType(ModuleList.Items(i), DevExpress.XtraEditors.Controls.ListBoxItem).Value))
                ModuleList.SetItemChecked(i, selection.ModuleKeys.Contains(CStr(CType(ModuleList.Items(i), DevExpress.XtraEditors.Controls.ListBoxItem).Value)))
            Next
            StatusLabel.Text = selection.Message

            ' The read-only note is appended only when permission is missing. When CanPersist
            ' alone is false, the list stays disabled without this note.
            Dim canEdit As Boolean = CanEditMappings AndAlso MedicalSpecialtySettingsService.CanSaveMappings()
            ModuleList.Enabled = canEdit AndAlso selection.CanPersist
            BtnSave.Enabled = ModuleList.Enabled
            If Not canEdit Then
                StatusLabel.Text &= "   (للقراءة فقط: التعديل يحتاج صلاحية «الأقسام».)"
            End If
        Catch ex As Exception
            ' The controls stay disabled from the start of the method, so after a failure the
            ' status text is the only feedback.
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmMedicalSpecialtySettings.RefreshMappings", ex.Message)
        End Try
    End Sub

    Private Sub FormLoaded(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The connection string is filled from MedicalClinicalSql only when the caller left it
        ' blank before the form loaded.
        If String.IsNullOrWhiteSpace(ConnectionString) Then ConnectionString = MedicalClinicalSql.ConnectionString()
        RefreshMappings()
    End Sub

    Private Sub RefreshClick(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        RefreshMappings()
    End Sub

    Private Sub SaveClick(sender As Object, e As EventArgs) Handles BtnSave.Click
        ' The method repeats the same conditions RefreshMappings uses to enable saving, so a save
        ' is refused even if the button is somehow enabled.
        If Not CanEditMappings OrElse Not MedicalSpecialtySettingsService.CanSaveMappings() OrElse selection Is Nothing OrElse Not selection.CanPersist Then Return
        ' If SelectedEiadaNo changed after the last load, the form reloads for the new clinic
        ' instead of saving the old marks. The user must then check the modules again.
        If loadedClinicNo <> SelectedEiadaNo Then
            RefreshMappings()
            Return
        End If
        ' Holds the keys of checked items in list order. If nothing is checked, the list is empty
        ' and is still saved.
        Dim modules = New List(Of String)
        For i As Integer = 0 To ModuleList.Items.Count - 1
            If ModuleList.GetItemChecked(i) Then
                modules.Add(CStr(CType(ModuleList.Items(i), DevExpress.XtraEditors.Controls.ListBoxItem).Value))
            End If
        Next
        If XtraMessageBox.Show("حفظ النماذج المختارة لهذا القسم؟", "ربط القسم بالنماذج الطبية", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        Try
            ' The service receives the Revision from the last load together with the current user
            ' number. A successful save reloads the form so the marks and Revision match the
            ' stored state.
            MedicalSpecialtySettingsService.SaveMappings(ConnectionString, SelectedEiadaNo, modules, selection.Revision, MedicalClinicalSql.UserNo())
            RefreshMappings()
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmMedicalSpecialtySettings.SaveClick", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Known module keys map to fixed Arabic captions. Any other key falls through to
    ''' ClinicalSpecialtyFields.ModuleCaption.
    ''' </summary>
    Private Shared Function ModuleArabicCaption(key As String) As String
        Select Case key
            Case "Eye" : Return "العيون"
            Case "Orthopedic" : Return "العظام"
            Case "GynecologyObstetrics" : Return "النساء والولادة"
            Case "Ent" : Return "الأنف والأذن والحنجرة"
            Case "Dental" : Return "الأسنان"
            Case "Pediatrics" : Return "الأطفال"
            Case "Dermatology" : Return "الجلدية"
            Case "GeneralMedicine" : Return "الباطنة العامة"
            Case "GeneralSurgery" : Return "الجراحة العامة"
            Case "Urology" : Return "المسالك البولية"
            Case "Vascular" : Return "الأوعية الدموية"
            Case "Neurosurgery" : Return "جراحة المخ والأعصاب"
            Case "Cardiorespiratory" : Return "القلب والصدر"
            Case "Operations" : Return "العمليات"
            Case "Pathology" : Return "علم الأمراض"
            Case "Radiology" : Return "الأشعة"
            Case "Emergency" : Return "الطوارئ"
            Case "IntensiveCare" : Return "العناية المركزة"
            Case "Inpatient" : Return "الإيواء"
            Case "Physiotherapy" : Return "العلاج الطبيعي"
            Case "Endoscopy" : Return "المناظير"
            Case "HomeCare" : Return "الرعاية المنزلية"
            Case Else
                Return ClinicalSpecialtyFields.ModuleCaption(key)
        End Select
    End Function
    ''' <summary>
    ''' Escape closes the form, and returning True marks the key as handled. All other keys go to
    ''' the base handling.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            Close()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Applies one shared size, font, tooltip and right-side icon to a command button. The button's
    ''' name and accessible name are set from the given values.
    ''' </summary>
    Private Shared Sub ConfigureCommand(button As DevExpress.XtraEditors.SimpleButton,
                                         name As String,
                                         caption As String,
                                         hint As String,
                                         iconKey As String,
                                         resources As ComponentResourceManager)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New Size(96, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        ' The resource under iconKey is read as text, encoded as UTF-8 bytes and loaded as SVG
        ' markup.
        button.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(CStr(resources.GetObject(iconKey)))))
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        button.TabStop = False
    End Sub
End Class
