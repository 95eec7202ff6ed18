' A user control for a patient's clinical forms of three kinds, discharge sheet, MDT tumor board
' and cancer registry; the selected tab picks the kind. LoadPatient sets the connection, patient,
' acting doctor and identity, then builds the current kind's editors, lists saved instances and
' sets which buttons are enabled. Editors are built once per kind from
' PatientClinicalFormService.Definition, cached, and shown or hidden by kind. Opening or creating
' an instance puts it in loadedRecord and fills the editors. Each action button sends FormID,
' patientNo and VersionNo to the service, then reloads the record and refills the editors. Values
' move between editors and records as strings: "" for empty, "1"/"0" for flags, yyyy-MM-dd for
' dates.
Imports DevExpress.XtraEditors

Public Class UcPatientClinicalForm

    ''' <summary>
    ''' Stays empty until LoadPatient runs; LoadInstances does nothing while it is blank.
    ''' </summary>
    Private connectionString As String = ""
    ' ملف الحالة الحالي.
    Private patientNo As Long
    ' المستخدم الصادر منه الإجراء الحالي.
    Private userNo As Long
    ' الطبيب المنفذ.
    Private actingDocNo As Long
    ' نسخة الحالة الظاهرة حاليًا.
    Private loadedRecord As PatientClinicalFormRecord
    ''' <summary>
    ''' Identity fields keyed by names such as Name and FileNo, replaced on each LoadPatient. They
    ''' feed the summary label and the fields marked PrefillFromPatient. The ordinal comparer makes
    ''' key lookups case-sensitive.
    ''' </summary>
    Private identity As New Dictionary(Of String, String)(StringComparer.Ordinal)
    ''' <summary>
    ''' Maps each form kind to its field-key-to-editor map. EnsureEditors adds an entry once and
    ''' nothing here removes it, so editors are reused across patients and cleared instead of
    ''' rebuilt.
    ''' </summary>
    Private ReadOnly editors As New Dictionary(Of PatientClinicalFormKind, Dictionary(Of String, Control))
    ''' <summary>
    ''' Group boxes built for each kind; ShowEditorGroup switches their visibility.
    ''' </summary>
    Private ReadOnly editorGroups As New Dictionary(Of PatientClinicalFormKind, List(Of GroupControl))
    ''' <summary>
    ''' Guards the check-then-build sequence in EnsureEditors so a kind's editors are built at most
    ''' once.
    ''' </summary>
    Private ReadOnly editorLock As New Object
    ''' <summary>
    ''' True while FillEditors or ShowEditorGroup is changing editor state; each of them resets it
    ''' in a Finally block.
    ''' </summary>
    Private loadingEditors As Boolean
    ''' <summary>
    ''' userNo is resolved once here and stays fixed for the life of the control.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        userNo = MedicalActor.CurrentUserNo()
    End Sub

    ''' <summary>
    ''' LoadPatient reads this when it resolves the acting doctor, so it must be set before
    ''' LoadPatient to take effect.
    ''' </summary>
    Public Property SessionDoctorNo As Long

    ''' <summary>
    ''' Patient number from the last LoadPatient; 0 before any load.
    ''' </summary>
    Public ReadOnly Property SickNo As Long
        Get
            Return patientNo
        End Get
    End Property

    ''' <summary>
    ''' Resets the loaded record, both grids and every editor built so far before switching
    ''' patients, so nothing from the previous patient stays on screen.
    ''' </summary>
    Public Sub LoadPatient(ByVal cs As String, ByVal sickNo As Long)
        loadedRecord = Nothing
        InstancesGrid.DataSource = Nothing
        ApprovalsGrid.DataSource = Nothing
        ClearEditors()

        ' A Nothing connection string becomes "", which LoadInstances treats as no connection.
        connectionString = If(cs, "")
        patientNo = sickNo
        ' The acting doctor is resolved on each load from the user and SessionDoctorNo; CanEdit,
        ' and so every edit button, depends on it.
        actingDocNo = MedicalActor.TryResolveActingDoctor(connectionString, userNo, SessionDoctorNo)
        identity = PatientClinicalFormService.ReadPatientIdentity(connectionString, patientNo)

        Dim summary = New System.Text.StringBuilder()
        ' Each row pairs an identity key with its display label, in the order they appear in the
        ' summary.
        Dim identityFields(,) As String = New String(,) {
            {"Name", "Name"},
            {"FileNo", "File no."},
            {"Age", "Age"},
            {"Sex", "Sex"},
            {"DateOfBirth", "Date of birth"},
            {"Address", "Address"}
        }
        For i As Integer = 0 To identityFields.GetLength(0) - 1
            Dim key As String = identityFields(i, 0)
            ' Missing or blank fields are skipped, and the separator goes only between parts that
            ' are present. For example, with only Name and Age the text is "Name: X   |   Age:
            ' 40".
            If identity.ContainsKey(key) AndAlso Not String.IsNullOrWhiteSpace(identity(key)) Then
                If summary.Length > 0 Then summary.Append("   |   ")
                summary.Append(identityFields(i, 1)).Append(": ").Append(identity(key))
            End If
        Next
        ' With no usable identity fields the label falls back to the case-number text, or to the
        ' not-loaded text when patientNo is 0 or less.
        LblIdentity.Text = If(patientNo > 0 AndAlso summary.Length > 0,
            summary.ToString(),
            If(patientNo > 0, "حالة رقم " & patientNo.ToString(System.Globalization.CultureInfo.InvariantCulture), "لم يتم تحميل الحالة"))

        ' The editors for the current tab must exist before the instance list and the buttons are
        ' refreshed. loadedRecord is Nothing here, so Save, Sign, Approve and Print stay disabled
        ' until an instance is opened or created.
        EnsureEditors(CurrentKind())
        LoadInstances()
        UpdateAvailability()
    End Sub

    ''' <summary>
    ''' Any page other than the MDT and registry pages maps to DischargeSheet.
    ''' </summary>
    Private Function CurrentKind() As PatientClinicalFormKind
        If FormsTabs.SelectedTabPage Is MdtPage Then Return PatientClinicalFormKind.MdtTumorBoard
        If FormsTabs.SelectedTabPage Is RegistryPage Then Return PatientClinicalFormKind.CancerRegistry
        Return PatientClinicalFormKind.DischargeSheet
    End Function

    ''' <summary>
    ''' Edit rights depend on both the user and the acting doctor resolved in LoadPatient.
    ''' </summary>
    Private Function CanEdit() As Boolean
        Return ClinicalRecordRevisionService.CanEditClinicalRecords(userNo, actingDocNo)
    End Function

    ''' <summary>
    ''' Clears every kind whose editors have been built so far; kinds not yet built are skipped.
    ''' </summary>
    Private Sub ClearEditors()
        For Each kind In editors.Keys
            ClearEditors(kind)
        Next
    End Sub

    ''' <summary>
    ''' Walks the field definition and looks up each editor, skipping fields without one. It clears
    ''' the ReadOnly lock FillEditors sets on prefilled fields, then applies "": flags become
    ''' indeterminate and other editors get a Nothing EditValue.
    ''' </summary>
    Private Sub ClearEditors(ByVal kind As PatientClinicalFormKind)
        Dim controls As Dictionary(Of String, Control) = Nothing
        If Not editors.TryGetValue(kind, controls) Then Return
        For Each field In PatientClinicalFormService.Definition(kind).Fields
            Dim editor As Control = Nothing
            If controls.TryGetValue(field.Key, editor) Then
                Dim baseEdit = TryCast(editor, DevExpress.XtraEditors.BaseEdit)
                If baseEdit IsNot Nothing Then baseEdit.Properties.ReadOnly = False
                ApplyValue(editor, field, "")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Enables the buttons from edit rights, the loaded record and its kind.
    ''' </summary>
    Private Sub UpdateAvailability()
        Dim canEditCurrent = patientNo > 0 AndAlso CanEdit()
        BtnNew.Enabled = canEditCurrent
        BtnSave.Enabled = canEditCurrent AndAlso loadedRecord IsNot Nothing
        ' Sign is offered only for an unsigned discharge sheet that belongs to the current
        ' patient.
        BtnSign.Enabled = canEditCurrent AndAlso loadedRecord IsNot Nothing _
                          AndAlso loadedRecord.SickNo = patientNo _
                          AndAlso loadedRecord.FormKind = PatientClinicalFormKind.DischargeSheet _
                          AndAlso Not loadedRecord.IsSigned
        ' Approve requires a loaded MDT form and edit rights, but does not look at the signed
        ' state.
        BtnApprove.Enabled = canEditCurrent AndAlso loadedRecord IsNot Nothing _
                             AndAlso loadedRecord.FormKind = PatientClinicalFormKind.MdtTumorBoard
        ' Printing needs only a loaded record, not edit rights.
        BtnPrint.Enabled = loadedRecord IsNot Nothing
        MdtApprovalsGroup.Visible = CurrentKind() = PatientClinicalFormKind.MdtTumorBoard
    End Sub

    ''' <summary>
    ''' Builds a kind's editors on first use. Later calls only switch which kind's groups are
    ''' visible.
    ''' </summary>
    Private Sub EnsureEditors(ByVal kind As PatientClinicalFormKind)
        SyncLock editorLock
            If editors.ContainsKey(kind) Then
                ShowEditorGroup(kind)
                Return
            End If
            Dim controls = New Dictionary(Of String, Control)(StringComparer.Ordinal)
            Dim createdGroups = New List(Of GroupControl)()
            Dim definition = PatientClinicalFormService.Definition(kind)
            ' Fields are grouped by section caption, and sections are ordered by the smallest
            ' SortOrder they contain. For example, section A with sort orders 5 and 9 and section
            ' B with 2 give the order B, A.
            Dim groupedFields = definition.Fields.GroupBy(Function(f) f.SectionCaption).OrderBy(Function(g) g.Min(Function(f) f.SortOrder)).ToList()

            ' Sections are added last-to-first because, with Dock=Top, the control added last sits
            ' at the top. The reverse loop therefore puts the first section on top; the field loop
            ' below does the same.
            For i As Integer = groupedFields.Count - 1 To 0 Step -1
                Dim section = groupedFields(i)
                Dim fields = section.OrderBy(Function(f) f.SortOrder).ToList()

                Dim card = New DevExpress.XtraEditors.PanelControl() With {
                    .Dock = DockStyle.Top,
                    .Padding = New Padding(8, 6, 8, 6),
                    .BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
                }
                ' Starts at 12 to cover the card's 6 + 6 vertical padding; each row's height is
                ' added below.
                Dim cardHeight As Integer = 12
                For j As Integer = fields.Count - 1 To 0 Step -1
                    Dim fieldDefinition = fields(j)
                    Dim editor = CreateFieldEditor(fieldDefinition, card.Width - 30)
                    ' A field key that appears twice in the definition keeps only the last editor
                    ' created for it.
                    controls(fieldDefinition.Key) = editor

                    Dim label = New DevExpress.XtraEditors.LabelControl() With {
                        .Text = fieldDefinition.Caption & ":",
                        .AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
                    }
                    label.Appearance.Options.UseTextOptions = True
                    label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
                    label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
                    label.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap

                    Dim rowPanel As New Panel() With {
                        .Dock = DockStyle.Top,
                        .Padding = New Padding(0, 2, 0, 2)
                    }

                    ' A memo's label sits above the editor, so the row is 22 + 84 + 4 = 110 pixels
                    ' high. The editor is added before the label so the Top-docked label takes its
                    ' strip first and the editor fills the rest.
                    If fieldDefinition.Kind = PatientClinicalFormFieldKind.Memo Then
                        label.Dock = DockStyle.Top
                        label.Height = 22
                        editor.Dock = DockStyle.Fill
                        rowPanel.Height = 22 + EditorHeight(fieldDefinition) + 4
                        rowPanel.Controls.Add(editor)
                        rowPanel.Controls.Add(label)
                    Else
                        ' Other kinds place a 200-pixel label on the left of the editor, in a row
                        ' of 26 + 4 = 30 pixels.
                        label.Dock = DockStyle.Left
                        label.Width = 200
                        ' Replaces the centre alignment set above so the label text lines up with
                        ' the top of the editor.
                        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Top
                        label.Padding = New Padding(0, 3, 0, 0)

                        editor.Dock = DockStyle.Fill
                        rowPanel.Height = EditorHeight(fieldDefinition) + 4
                        rowPanel.Controls.Add(editor)
                        rowPanel.Controls.Add(label)
                    End If

                    card.Controls.Add(rowPanel)
                    ' For example, two single-line fields and one memo give 12 + 30 + 30 + 110 =
                    ' 182, so the group is 196 high.
                    cardHeight += rowPanel.Height
                Next

                Dim group = New GroupControl() With {
                    .Dock = DockStyle.Top,
                    .Text = section.Key,
                    .Height = cardHeight + 14
                }
                group.Controls.Add(card)
                card.Dock = DockStyle.Fill
                EditorScroll.Controls.Add(group)
                createdGroups.Add(group)
            Next
            ' The kind is registered only after all of its groups are built, so a failure part way
            ' leaves it unregistered and the next call rebuilds it.
            editors(kind) = controls
            editorGroups(kind) = createdGroups
            ShowEditorGroup(kind)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Shows the given kind's groups and hides the groups of every other built kind.
    ''' </summary>
    Private Sub ShowEditorGroup(ByVal kind As PatientClinicalFormKind)
        loadingEditors = True
        Try
            For Each entry In editorGroups
                For Each group In entry.Value
                    group.Visible = (entry.Key = kind)
                Next
            Next
        Finally
            loadingEditors = False
        End Try
    End Sub

    ''' <summary>
    ''' Used for row heights: 84 for memos, 26 for every other kind.
    ''' </summary>
    Private Function EditorHeight(ByVal fieldDefinition As PatientClinicalFormField) As Integer
        Return If(fieldDefinition.Kind = PatientClinicalFormFieldKind.Memo, 84, 26)
    End Function

    ''' <summary>
    ''' Picks the editor type from the field kind; any kind without its own case gets a plain
    ''' TextEdit. The width argument is not used by any branch.
    ''' </summary>
    Private Function CreateFieldEditor(ByVal fieldDefinition As PatientClinicalFormField, ByVal width As Integer) As Control
        Select Case fieldDefinition.Kind
            Case PatientClinicalFormFieldKind.Memo
                Dim memo = New MemoEdit()
                memo.Properties.WordWrap = True
                memo.Properties.ScrollBars = ScrollBars.Vertical
                Return memo
            Case PatientClinicalFormFieldKind.Date
                ' Display format, edit format and mask all use yyyy-MM-dd, the same format
                ' ApplyValue parses and ReadValue writes.
                Dim dateEditor = New DateEdit()
                dateEditor.Properties.VistaDisplayMode = DevExpress.Utils.DefaultBoolean.True
                dateEditor.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Custom
                dateEditor.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
                dateEditor.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.Custom
                dateEditor.Properties.EditFormat.FormatString = "yyyy-MM-dd"
                dateEditor.Properties.Mask.EditMask = "yyyy-MM-dd"
                dateEditor.Properties.Mask.UseMaskAsDisplayFormat = True
                dateEditor.Properties.Buttons.Clear()
                dateEditor.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
                dateEditor.EditValue = Nothing
                Return dateEditor
            Case PatientClinicalFormFieldKind.Flag
                Dim check = New CheckEdit() With {.Text = ""}
                ' Flags are tri-state: indeterminate means no value and is stored as "".
                check.Properties.AllowGrayed = True
                check.CheckState = CheckState.Indeterminate
                Return check
            Case PatientClinicalFormFieldKind.MdtForm
                ' The ellipsis button searches this patient's MDT tumor board forms and puts the
                ' chosen IDNumber in the text; the Close button clears the text.
                Dim edit = New ButtonEdit()
                edit.Properties.Buttons.Clear()
                edit.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis))
                edit.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close))
                ' The handler reads patientNo when it is clicked, not when the editor is built, so
                ' a reused editor searches the current patient.
                AddHandler edit.ButtonClick, Sub(sender, e)
                    If e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Close Then
                        edit.Text = ""
                        Return
                    End If
                    Try
                        Using search = New FrmSearch()
                            search.Query = "SELECT IDNumber AS i, IDNumber AS no, CONCAT(N'MDT #', IDNumber, N' — ', CONVERT(nvarchar(10),SaveDate,23)) AS name FROM dbo.TblPatientClinicalForm WHERE SickNo=" & patientNo.ToString(System.Globalization.CultureInfo.InvariantCulture) & " AND FormKey=N'MDT_TUMOR_BOARD' AND ISNULL(Del,0)<>1"
                            search.ShowDialog(Me.FindForm())
                            ' The text changes only when the search returns a positive number;
                            ' closing the search without a choice keeps the old text.
                            If search.ReturnedNo > 0 Then edit.Text = search.ReturnedNo.ToString(System.Globalization.CultureInfo.InvariantCulture)
                        End Using
                    Catch ex As Exception
                        XtraMessageBox.Show(Me.FindForm(), ex.Message, "ربط نموذج MDT", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try
                End Sub
                Return edit
            Case PatientClinicalFormFieldKind.Doctor
                ' Same ellipsis/clear pattern as the MDT link, but lists doctors, and a choice
                ' puts the DocNo in the text.
                Dim edit = New ButtonEdit()
                edit.Properties.Buttons.Clear()
                edit.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Ellipsis))
                edit.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Close))
                AddHandler edit.ButtonClick, Sub(sender, e)
                    If Not IsNothing(e) AndAlso e.Button.Kind = DevExpress.XtraEditors.Controls.ButtonPredefines.Close Then
                        edit.Text = ""
                        Return
                    End If
                    Try
                        Using search = New FrmSearch()
                            search.Query = "SELECT DocNo AS i, DocNo AS no, DocName AS name FROM TblDoctor WHERE ISNULL(Del,0)<>1"
                            search.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـطـبـيـب"
                            search.ShowDialog(Me.FindForm())
                            If search.ReturnedNo > 0 Then edit.Text = search.ReturnedNo.ToString(System.Globalization.CultureInfo.InvariantCulture)
                        End Using
                    Catch ex As Exception
                        XtraMessageBox.Show(Me.FindForm(), ex.Message, "اختيار الطبيب", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try
                End Sub
                Return edit
            Case Else
                Return New TextEdit()
        End Select
    End Function

    ''' <summary>
    ''' Ensures the record's kind has editors, then writes each defined field's stored value. A
    ''' field with no stored value gets "" and is cleared.
    ''' </summary>
    Private Sub FillEditors(ByVal record As PatientClinicalFormRecord)
        If record Is Nothing Then Return
        EnsureEditors(record.FormKind)
        loadingEditors = True
        Try
            Dim controls = editors(record.FormKind)
            For Each field In PatientClinicalFormService.Definition(record.FormKind).Fields
                Dim editor As Control = Nothing
                If Not controls.TryGetValue(field.Key, editor) OrElse editor Is Nothing Then Continue For
                Dim value As String = Nothing
                If Not record.FieldValues.TryGetValue(field.Key, value) Then value = ""

                ' Prefilled fields take the identity value and are locked while the identity has
                ' the key. SourceFileNo reads FileNo. When the key is absent, the stored value is
                ' kept and the editor stays editable.
                If field.PrefillFromPatient Then
                    Dim identityKey As String = If(field.Key = "SourceFileNo", "FileNo", field.Key)
                    If identity.ContainsKey(identityKey) Then value = identity(identityKey)
                    Dim baseEdit = TryCast(editor, DevExpress.XtraEditors.BaseEdit)
                    If baseEdit IsNot Nothing Then baseEdit.Properties.ReadOnly = identity.ContainsKey(identityKey)
                End If
                ApplyValue(editor, field, value)
            Next
            ' The approvals grid is refreshed only for MDT records.
            If record.FormKind = PatientClinicalFormKind.MdtTumorBoard Then FillApprovals(record.Approvals)
        Finally
            loadingEditors = False
        End Try
    End Sub

    ''' <summary>
    ''' Check editors are handled before the field kind is looked at: "" gives indeterminate, "1"
    ''' gives checked, and any other value, such as "0", gives unchecked.
    ''' </summary>
    Private Sub ApplyValue(ByVal editor As Control, ByVal fieldDefinition As PatientClinicalFormField, ByVal value As String)
        Dim check = TryCast(editor, CheckEdit)
        If check IsNot Nothing Then
            check.CheckState = If(value = "", CheckState.Indeterminate, If(value = "1", CheckState.Checked, CheckState.Unchecked))
            Return
        End If
        Dim baseEdit = TryCast(editor, DevExpress.XtraEditors.BaseEdit)
        If baseEdit Is Nothing Then Return
        Select Case fieldDefinition.Kind
            ' A date that does not match yyyy-MM-dd exactly, such as one with slashes or a time
            ' part, leaves the editor empty instead of throwing.
            Case PatientClinicalFormFieldKind.Date
                If value = "" Then
                    baseEdit.EditValue = Nothing
                Else
                    Dim parsed As Date
                    If Date.TryParseExact(value, "yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, parsed) Then
                        baseEdit.EditValue = parsed
                    Else
                        baseEdit.EditValue = Nothing
                    End If
                End If
            Case Else
                ' Other kinds show the text unchanged; "" becomes Nothing so the editor shows
                ' empty.
                baseEdit.EditValue = If(value = "", Nothing, CObj(value))
        End Select
    End Sub

    ''' <summary>
    ''' Returns one entry per defined field that has an editor; if the kind was never built, the
    ''' dictionary is empty.
    ''' </summary>
    Private Function CollectValues(ByVal kind As PatientClinicalFormKind) As Dictionary(Of String, String)
        Dim values = New Dictionary(Of String, String)(StringComparer.Ordinal)
        Dim controls As Dictionary(Of String, Control) = Nothing
        If Not editors.TryGetValue(kind, controls) Then Return values
        For Each field In PatientClinicalFormService.Definition(kind).Fields
            Dim editor As Control = Nothing
            If controls.TryGetValue(field.Key, editor) AndAlso editor IsNot Nothing Then
                values(field.Key) = ReadValue(editor, field)
            End If
        Next
        Return values
    End Function

    ''' <summary>
    ''' The inverse of ApplyValue, so loading a record and saving it again keeps the same strings.
    ''' </summary>
    Private Function ReadValue(ByVal editor As Control, ByVal fieldDefinition As PatientClinicalFormField) As String
        Dim check = TryCast(editor, CheckEdit)
        If check IsNot Nothing Then
            Return If(check.CheckState = CheckState.Indeterminate, "", If(check.CheckState = CheckState.Checked, "1", "0"))
        End If
        Dim baseEdit = TryCast(editor, DevExpress.XtraEditors.BaseEdit)
        ' Nothing, DBNull, or text that is blank after trimming all give "", even when the editor
        ' holds a value.
        If baseEdit Is Nothing OrElse baseEdit.EditValue Is Nothing OrElse Convert.IsDBNull(baseEdit.EditValue) OrElse baseEdit.Text.Trim() = "" Then Return ""
        Select Case fieldDefinition.Kind
            Case PatientClinicalFormFieldKind.Date
                ' Dates are written back as invariant yyyy-MM-dd, matching what ApplyValue parses.
                Return Convert.ToDateTime(baseEdit.EditValue, System.Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
            Case Else
                Return baseEdit.Text.Trim()
        End Select
    End Function

    ''' <summary>
    ''' Lists the saved instances of the current tab's kind. It does nothing until a patient and
    ''' connection are set.
    ''' </summary>
    Private Sub LoadInstances()
        If patientNo <= 0 OrElse String.IsNullOrWhiteSpace(connectionString) Then Return
        Try
            Dim table = PatientClinicalFormService.ListForms(connectionString, patientNo, CurrentKind())
            ' The old table is disposed only after the grid points at the new one.
            Dim previous = TryCast(InstancesGrid.DataSource, DataTable)
            InstancesGrid.DataSource = table
            If previous IsNot Nothing Then previous.Dispose()
        Catch ex As Exception
            ' On failure the grid is emptied and the error text goes into the identity label
            ' instead of a dialog.
            InstancesGrid.DataSource = Nothing
            LblIdentity.Text = VelratoFailureDiagnostics.CustomerFailureMessage(
                ex, "UcPatientClinicalForm.LoadInstances", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the service's approval rows into a four-column display table, turning IsActive into
    ''' an active or revoked label. A Nothing table gives an empty grid.
    ''' </summary>
    Private Sub FillApprovals(ByVal approvals As DataTable)
        Dim display = New DataTable("ApprovalsDisplay")
        display.Columns.Add("MemberRole", GetType(String))
        display.Columns.Add("MemberName", GetType(String))
        display.Columns.Add("ApprovedDate", GetType(Date))
        display.Columns.Add("ApprovalState", GetType(String))
        If approvals IsNot Nothing Then
            For Each row As DataRow In approvals.Rows
                ' Each source row is read by name, so the table must have MemberRole, MemberName,
                ' ApprovedDate and IsActive columns.
                display.Rows.Add(
                    Convert.ToString(row("MemberRole"), System.Globalization.CultureInfo.CurrentCulture),
                    Convert.ToString(row("MemberName"), System.Globalization.CultureInfo.CurrentCulture),
                    Convert.ToDateTime(row("ApprovedDate"), System.Globalization.CultureInfo.InvariantCulture),
                    If(Convert.ToBoolean(row("IsActive"), System.Globalization.CultureInfo.InvariantCulture), "نشط", "مُبطل"))
            Next
        End If
        Dim previous = TryCast(ApprovalsGrid.DataSource, DataTable)
        ApprovalsGrid.DataSource = display
        If previous IsNot Nothing Then previous.Dispose()
    End Sub

    ''' <summary>
    ''' Loads the focused row's form by IDNumber, scoped to the current patient. If Load throws,
    ''' loadedRecord and the editors stay as they were.
    ''' </summary>
    Private Sub OpenSelectedInstance()
        Dim row = CType(InstancesGrid.MainView, DevExpress.XtraGrid.Views.Grid.GridView).GetFocusedDataRow()
        If row Is Nothing Then Return
        Try
            Dim formId = Convert.ToInt64(row("IDNumber"), System.Globalization.CultureInfo.InvariantCulture)
            loadedRecord = PatientClinicalFormService.Load(connectionString, formId, patientNo)
            FillEditors(loadedRecord)
            UpdateAvailability()
        Catch ex As Exception
            XtraMessageBox.Show(Me.FindForm(), ex.Message, "فتح النموذج", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' RoleCombo is filled from the approval roles on the first tab change only. After that, if a
    ''' patient is loaded, the tab's editors are built or shown and its instance list is reloaded.
    ''' </summary>
    Private Sub TabChanged(ByVal sender As Object, ByVal e As DevExpress.XtraTab.TabPageChangedEventArgs) Handles FormsTabs.SelectedPageChanged
        If RoleCombo.Properties.Items.Count = 0 Then
            For Each role As String In PatientClinicalFormService.MdtApprovalRoles
                RoleCombo.Properties.Items.Add(New DevExpress.XtraEditors.Controls.ImageComboBoxItem(role, role))
            Next
        End If
        If patientNo <= 0 Then Return
        EnsureEditors(CurrentKind())
        ' The loaded record is dropped on every tab switch, so no button can act on a form of the
        ' previous tab's kind.
        loadedRecord = Nothing
        ClearEditors(CurrentKind())
        ApprovalsGrid.DataSource = Nothing
        LoadInstances()
        UpdateAvailability()
    End Sub

    Private Sub InstancesDoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles InstancesView.DoubleClick
        Dim view = CType(sender, DevExpress.XtraGrid.Views.Grid.GridView)
        Dim hit = view.CalcHitInfo(view.GridControl.PointToClient(Control.MousePosition))
        ' A double-click opens an instance only when it lands on a row or cell, not on a header or
        ' empty space.
        If hit.InRow OrElse hit.InRowCell Then OpenSelectedInstance()
    End Sub

    ''' <summary>
    ''' The new form is loaded back right after it is created, so loadedRecord carries the stored
    ''' FormID and VersionNo that Save, Sign and Approve send.
    ''' </summary>
    Private Sub NewClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnNew.Click
        Try
            If patientNo <= 0 Then Throw New InvalidOperationException("لم يتم تحميل ملف الحالة بعد.")
            Dim kind = CurrentKind()
            Dim id = PatientClinicalFormService.Create(connectionString, kind, patientNo, userNo, actingDocNo, 0, 0, Nothing)
            loadedRecord = PatientClinicalFormService.Load(connectionString, id, patientNo)
            FillEditors(loadedRecord)
            LoadInstances()
            UpdateAvailability()
        Catch ex As Exception
            XtraMessageBox.Show(Me.FindForm(), "لم يُنشأ النموذج." & vbCrLf & ex.Message, "نموذج جديد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the VersionNo that was loaded with the record, then reloads to pick up the stored
    ''' state. If the service throws, the record and editors are left alone, which keeps the typed
    ''' values on screen.
    ''' </summary>
    Private Sub SaveClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSave.Click
        Try
            If loadedRecord Is Nothing Then Throw New InvalidOperationException("افتح نموذجًا محفوظًا أولًا.")
            PatientClinicalFormService.SaveValues(connectionString, loadedRecord.FormID, patientNo, loadedRecord.VersionNo, CollectValues(loadedRecord.FormKind), userNo, actingDocNo)
            loadedRecord = PatientClinicalFormService.Load(connectionString, loadedRecord.FormID, patientNo)
            FillEditors(loadedRecord)
            LoadInstances()
            UpdateAvailability()
        Catch ex As Exception
            XtraMessageBox.Show(Me.FindForm(), "لم يُحفظ النموذج. القيم المدخلة ما زالت على الشاشة." & vbCrLf & ex.Message, "حفظ النموذج", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Signs the loaded version, then reloads; the refreshed IsSigned value disables Sign in
    ''' UpdateAvailability.
    ''' </summary>
    Private Sub SignClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSign.Click
        Try
            If loadedRecord Is Nothing Then Throw New InvalidOperationException("افتح نموذجًا محفوظًا أولًا.")
            PatientClinicalFormService.Sign(connectionString, loadedRecord.FormID, patientNo, loadedRecord.VersionNo, userNo, actingDocNo)
            loadedRecord = PatientClinicalFormService.Load(connectionString, loadedRecord.FormID, patientNo)
            FillEditors(loadedRecord)
            LoadInstances()
            UpdateAvailability()
        Catch ex As Exception
            XtraMessageBox.Show(Me.FindForm(), "لم تُقفل النسخة." & vbCrLf & ex.Message, "إقفال النسخة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' An approver role must be chosen in RoleCombo first. After approval the record and its
    ''' approvals grid are reloaded, but the instance list is not.
    ''' </summary>
    Private Sub ApproveClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnApprove.Click
        Try
            If loadedRecord Is Nothing Then Throw New InvalidOperationException("افتح نموذج لجنة محفوظًا أولًا.")
            Dim role As String = TryCast(RoleCombo.EditValue, String)
            If String.IsNullOrWhiteSpace(role) Then Throw New InvalidOperationException("اختر دور العضو المعتمِد أولًا.")
            PatientClinicalFormService.ApproveMdt(connectionString, loadedRecord.FormID, patientNo, loadedRecord.VersionNo, userNo, actingDocNo, role)
            loadedRecord = PatientClinicalFormService.Load(connectionString, loadedRecord.FormID, patientNo)
            FillEditors(loadedRecord)
            UpdateAvailability()
        Catch ex As Exception
            XtraMessageBox.Show(Me.FindForm(), "لم يُسجل قرار اللجنة." & vbCrLf & ex.Message, "قرار اللجنة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Report data is rebuilt from the database by FormID, so unsaved changes in the editors do not
    ''' appear in the printout.
    ''' </summary>
    Private Sub PrintClick(ByVal sender As Object, ByVal e As EventArgs) Handles BtnPrint.Click
        Try
            If loadedRecord Is Nothing Then Throw New InvalidOperationException("افتح نموذجًا محفوظًا أولًا.")
            Dim data = PatientClinicalFormService.BuildReportData(connectionString, loadedRecord.FormID, patientNo)
            ' The report and the print tool are disposed once the preview dialog closes.
            Using report = CreateReport(loadedRecord.FormKind)
                ConfigureReport(report, data)
                report.CreateDocument()
                Using tool = New DevExpress.XtraReports.UI.ReportPrintTool(report, False)
                    tool.ShowPreviewDialog()
                End Using
            End Using
        Catch ex As Exception
            XtraMessageBox.Show(Me.FindForm(), ex.Message, "طباعة النموذج", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on the report's concrete type and passes each one the same three parts of the
    ''' data; any other report type throws.
    ''' </summary>
    Friend Shared Sub ConfigureReport(ByVal report As DevExpress.XtraReports.UI.XtraReport, ByVal data As PatientClinicalFormReportData)
        Dim discharge = TryCast(report, RptPatientDischargeSheet)
        If discharge IsNot Nothing Then
            discharge.ConfigureReport(data.Sections, data.PatientHeader, data.FormHeader)
            Return
        End If
        Dim mdt = TryCast(report, RptMdtTumorBoard)
        If mdt IsNot Nothing Then
            mdt.ConfigureReport(data.Sections, data.PatientHeader, data.FormHeader)
            Return
        End If
        Dim registry = TryCast(report, RptCancerRegistry)
        If registry IsNot Nothing Then
            registry.ConfigureReport(data.Sections, data.PatientHeader, data.FormHeader)
            Return
        End If
        Throw New InvalidOperationException("نوع تقرير غير معروف.")
    End Sub

    ''' <summary>
    ''' Any kind other than discharge and MDT gets the cancer registry report; every report gets the
    ''' shared footer before it is returned.
    ''' </summary>
    Private Shared Function CreateReport(ByVal kind As PatientClinicalFormKind) As DevExpress.XtraReports.UI.XtraReport
        Dim report As DevExpress.XtraReports.UI.XtraReport
        Select Case kind
            Case PatientClinicalFormKind.DischargeSheet
                report = New RptPatientDischargeSheet()
            Case PatientClinicalFormKind.MdtTumorBoard
                report = New RptMdtTumorBoard()
            Case Else
                report = New RptCancerRegistry()
        End Select
        VelratoReportBranding.ApplyFooter(report)
        Return report
    End Function

End Class
