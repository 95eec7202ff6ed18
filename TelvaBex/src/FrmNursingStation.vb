' Runs the nursing station screen around two selection fields, selectedEiada for the department (0
' for all) and selectedEnter for the admission (0 for the department's total row). FormLoaded
' checks the treatment-chart schema, reads the lateness allowance and the user's saved
' preferences, then calls RefreshAll, which binds department counts, patients, doses and notes in
' that order and raises alerts; a timer repeats it. Changing the department reloads patients,
' doses and notes, while changing the patient or the mode reloads only doses and notes. The
' loading flag stops the focus events raised by rebinding a grid from starting nested reloads.
' Every dose command filters the selected rows by status, runs a service call per dose through
' Apply and then refreshes everything. Printing turns either the selected patient's chart for
' today or the dose grid as shown into a report previewed in a modal window.
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' The nursing station: departments, their admitted patients and the scheduled
''' medication doses of the treatment chart. The nurse records each dose as given,
''' skipped, held, resumed, cancelled or undone in their own name, adds nursing
''' notes, opens the patient's prescription and prints the treatment chart.
''' </summary>
Partial Public Class FrmNursingStation
    Inherits DevExpress.XtraEditors.XtraForm

    'Only doses inside this window count as due; anything that has slipped past the
    'hospital setting's lateness allowance is overdue, and the screen warns about it.
    Private Const DueWindowMinutes As Integer = 60

    'A department to open directly; -1 keeps the department saved for the user.
    Public Property InitialEiadaNo As Long = -1
    'An open admission (EnterNo) to open directly with that patient already chosen.
    Public Property InitialEnterNo As Long

    ''' <summary>
    ''' Every database call in the form takes its connection string from here, asking for it on each
    ''' call; nothing in this form keeps it in a field.
    ''' </summary>
    Private Shared Function Cs() As String
        Return MedicalClinicalSql.ConnectionString()
    End Function

    ''' <summary>
    ''' Stays False until FormLoaded has passed the schema check and read the preferences. Handlers
    ''' that reload or write preferences return early while it is False, so events raised while
    ''' controls are being set up, or after a failed load, do nothing.
    ''' </summary>
    Private ready As Boolean
    ''' <summary>
    ''' True while a reload runs. Rebinding a grid moves its focused row and raises
    ''' FocusedRowChanged, and the selection handlers return on this flag so that event cannot start
    ''' a second reload inside the first.
    ''' </summary>
    Private loading As Boolean
    ''' <summary>
    ''' The department whose patients and doses are shown; 0 means all departments. BindDepartments
    ''' resets it to 0 when the value is no longer listed.
    ''' </summary>
    Private selectedEiada As Long
    ''' <summary>
    ''' The admission whose doses and notes are shown; 0 means the total row, so doses cover the
    ''' whole department. Notes, new prescriptions and the per-patient chart print all require it to
    ''' be above 0.
    ''' </summary>
    Private selectedEnter As Long
    ''' <summary>
    ''' Replaced in FormLoaded by the hospital setting, with a floor of 5. It keeps 30 only when
    ''' loading fails before that point.
    ''' </summary>
    Private overdueMinutes As Integer = 30
    ''' <summary>
    ''' Empty until FormLoaded builds it. Department and sound preferences are read and written
    ''' under this key.
    ''' </summary>
    Private preferenceKey As String = ""
    ''' <summary>
    ''' Cleared after the first successful RefreshAll. On that first pass Alert records every
    ''' current dose in alerted but neither rings nor writes a message, so opening the screen does
    ''' not announce doses that were already due.
    ''' </summary>
    Private firstLoad As Boolean = True
    ''' <summary>
    ''' Keys of doses already announced: IDNumber*2 for due and IDNumber*2+1 for overdue, so a dose
    ''' is announced once when it becomes due and once more when it turns overdue. Entries are only
    ''' ever added, so the set grows for as long as the form is open.
    ''' </summary>
    Private ReadOnly alerted As New HashSet(Of Long)


    ''' <summary>
    ''' Each tick toggles the summary background. Alert starts it while overdue doses exist in scope
    ''' and stops it when there are none; closing the form also stops it.
    ''' </summary>
    Private WithEvents flashTimer As New System.Windows.Forms.Timer() With {.Interval = 700}
    Private flashOn As Boolean
    ''' <summary>
    ''' The overdue count in scope from the latest Alert. FlashTick changes colour only while it is
    ''' above zero.
    ''' </summary>
    Private overdueNow As Integer

    ''' <summary>
    ''' Time of the last ring. Date.MinValue makes the first five-minute check after opening always
    ''' pass.
    ''' </summary>
    Private lastRing As Date = Date.MinValue
    Private Const RingRepeatMinutes As Integer = 5

    '-----Layout helpers-----

    'Names and captions a group; its Dock is set by the caller.
    Private Shared Sub ConfigureGroup(ByVal group As DevExpress.XtraEditors.GroupControl, ByVal name As String, ByVal caption As String)
        ' Sets name, caption, padding and a bold caption font. UseFont has to be switched on, or
        ' DevExpress ignores the appearance font.
        group.Name = name
        group.Text = caption
        group.Padding = New System.Windows.Forms.Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    'A read-only, non-grouping grid with centred headers and rows.
    Private Shared Sub ConfigureGrid(ByVal grid As DevExpress.XtraGrid.GridControl, ByVal view As DevExpress.XtraGrid.Views.Grid.GridView, ByVal gridName As String, ByVal viewName As String)
        grid.Name = gridName
        grid.Dock = System.Windows.Forms.DockStyle.Fill
        ' Grid and view are wired both ways: the view becomes the main view, is registered in the
        ' grid's view collection and points back at the grid.
        grid.MainView = view
        grid.ViewCollection.Add(view)
        view.Name = viewName
        view.GridControl = grid
        ' Editable False together with ReadOnly means rows can only be focused and selected. Dose
        ' states change only through the command buttons, never by editing a cell.
        view.OptionsBehavior.Editable = False
        view.OptionsBehavior.ReadOnly = True
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowIndicator = False
        view.OptionsView.ColumnAutoWidth = True
        view.OptionsCustomization.AllowGroup = False
        ' With focused-cell appearance off, the whole focused row is highlighted instead of a
        ' single cell.
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.RowHeight = 28
        ' Header and row appearances are both centred. UseTextOptions must be True, or the
        ' alignment settings are ignored.
        For Each appearance As DevExpress.Utils.AppearanceObject In {view.Appearance.HeaderPanel, view.Appearance.Row}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
    End Sub

    'A visible, centred grid column.
    Private Shared Sub ConfigureColumn(ByVal column As DevExpress.XtraGrid.Columns.GridColumn, ByVal name As String, ByVal fieldName As String, ByVal caption As String, ByVal index As Integer, ByVal width As Integer)
        column.Name = name
        column.FieldName = fieldName
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        ' The minimum width is the designed width capped at 50: a width of 120 gives a minimum of
        ' 50, and a width of 40 gives 40. A column can shrink below its designed width, but not
        ' below 50 px unless it was narrower than that to begin with.
        column.MinWidth = System.Math.Min(width, 50)
        For Each appearance As DevExpress.Utils.AppearanceObject In {column.AppearanceHeader, column.AppearanceCell}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
    End Sub

    'One mode button of the filter bar.
    Private Shared Sub ConfigureMode(ByVal button As DevExpress.XtraEditors.CheckButton, ByVal name As String, ByVal caption As String, ByVal hint As String, ByVal width As Integer)
        button.Name = name
        button.Text = caption
        button.AccessibleName = caption
        button.ToolTip = hint
        ' Putting every mode button in group 1 makes them mutually exclusive: checking one
        ' unchecks the others, which is why CurrentMode can read them one by one.
        button.GroupIndex = 1
        button.Size = New System.Drawing.Size(width, 30)
        button.Margin = New System.Windows.Forms.Padding(2)
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
    End Sub

    'A command button with caption, tooltip and an SVG icon from the form's resources.
    Private Shared Sub ConfigureCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, ByVal name As String, ByVal caption As String, ByVal hint As String, ByVal iconKey As String, ByVal resources As System.ComponentModel.ComponentResourceManager, ByVal width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New System.Drawing.Size(width, 48)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        ' The resource string holds SVG markup. It is encoded as UTF-8 bytes and parsed from a
        ' memory stream, so the key must exist in the form's resources.
        button.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(iconKey))))
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
    End Sub

    Private Sub FormLoaded(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The designer creates the form too; returning here keeps design time away from the
        ' database.
        If DesignMode Then Return
        Try
            'Every dose read here belongs to the treatment chart; without it the
            'whole station is inert - check it before touching a single table.
            Dim schema = HospitalInpatientSchema.InspectMedicationCached(Cs())
            If Not schema.IsReady Then
                ' Commands and panes are disabled while ready stays False, so every guarded
                ' handler stays idle. RefreshTimer is never started on this path.
                SetEnabled(False)
                StatusLabel.Text = If(String.IsNullOrWhiteSpace(schema.UserMessage), "جدول العلاج غير جاهز في قاعدة البيانات بعد.", schema.UserMessage)
                Dim missing = HospitalInpatientSchema.MissingSummary(schema)
                ' When the schema names missing parts, that list replaces the general message, and
                ' the technical details go into the tooltip.
                If missing.Length > 0 Then
                    StatusLabel.Text = "قاعدة الشركة تحتاج تحديث جدول العلاج؛ الناقص: " & missing &
                        ". أغلق البرنامج وأعد تسجيل الدخول ليُطبَّق التحديث تلقائيًا؛ لم يتغير شيء في بياناتك."
                End If
                StatusLabel.ToolTip = schema.TechnicalDetails
                Return
            End If

            'The hospital's own answer to "how late is late", read once per session.
            overdueMinutes = Math.Max(5, HospitalInpatientSettings.MedicationOverdueMinutes())

            ' The key combines the connection string and the user number, so each user keeps a
            ' separate department and sound choice in each database.
            preferenceKey = SilaLabRequestViewPreferences.CreateKey(Cs(), MedicalClinicalSql.UserNo())
            ' This is set while ready is still False, so SoundChanged does not write the value
            ' straight back.
            SoundToggle.Checked = VelratoNursingStationPreferences.ReadSound(preferenceKey)
            ' An InitialEiadaNo of -1 (the default) reads the saved department. A value of 0 or
            ' more is used as given, with 0 meaning all departments, and is not saved as the
            ' preference here.
            selectedEiada = If(InitialEiadaNo >= 0, InitialEiadaNo, VelratoNursingStationPreferences.ReadDepartment(preferenceKey))
            ' A negative InitialEnterNo becomes 0. An admission that is not listed in the chosen
            ' department is reset to 0 later, in BindPatients.
            selectedEnter = Math.Max(0L, InitialEnterNo)
            ' Checked before ready is set, so ModeChanged returns without a reload; the doses are
            ' loaded once, by RefreshAll below.
            ModeDue.Checked = True
            ready = True

            RefreshAll()
            ' The first refresh runs before the timer starts, so no tick can overlap the initial
            ' load.
            RefreshTimer.Start()
        Catch ex As Exception
            SetEnabled(False)
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmNursingStation.FormLoaded", "تعذر فتح محطة التمريض: " & ex.Message)
        End Try
    End Sub

    Private Sub SetEnabled(ByVal value As Boolean)
        ' The filter bar, departments and notes are disabled together with the buttons, so the
        ' selection cannot change while the station is unusable.
        For Each control As Control In New Control() {BtnGiven, BtnSkip, BtnHold, BtnResume, BtnCancel, BtnUndo, BtnAddNote, BtnNewPrescription, BtnPrintChart, BtnRefresh, FilterBar, DepartmentsGroup, NotesGroup}
            control.Enabled = value
        Next
        ' Enabling does not switch every command on. UpdateCommandState then enables each one only
        ' when the selected doses are in a state it applies to.
        If value Then UpdateCommandState()
    End Sub

    'The four dose-set filters, one checked at a time.
    Private Function CurrentMode() As Integer
        ' The number is passed as the mode argument of LoadStationDoses: 0 due now, 1 overdue, 2
        ' today, 3 all. With no button checked the mode falls back to 0.
        If ModeOverdue.Checked Then Return 1
        If ModeToday.Checked Then Return 2
        If ModeAll.Checked Then Return 3
        Return 0
    End Function

    Private Function ModeCaption() As String
        Select Case CurrentMode()
            Case 1 : Return "المتأخر"
            Case 2 : Return "اليوم"
            Case 3 : Return "الكل"
            Case Else : Return "المستحق الآن"
        End Select
    End Function

    'One refresh pulls everything - departments, patients, doses, notes - so the
    'numbers always move together. Due and overdue doses of all departments are
    'read once, then counted per department.
    Private Sub RefreshAll()
        ' A refresh requested while another one runs is dropped, not queued.
        If Not ready OrElse loading Then Return
        ' Set before binding, so the focus moves done by BindDepartments and BindPatients reach
        ' DepartmentChanged and PatientChanged while those return early.
        loading = True
        UseWaitCursor = True
        Try
            ' Department 0 and admission 0 ask for every department. These two tables, due (mode
            ' 0) and overdue (mode 1), feed the department counts and the alerts whatever mode is
            ' checked in the filter bar.
            Dim dueAll = MedicalTreatmentChartService.LoadStationDoses(Cs(), 0, 0, 0, overdueMinutes, DueWindowMinutes)
            Dim overdueAll = MedicalTreatmentChartService.LoadStationDoses(Cs(), 0, 0, 1, overdueMinutes, DueWindowMinutes)
            ' The order matters: BindDepartments may reset selectedEiada to 0 and BindPatients may
            ' reset selectedEnter, and BindDoses and BindNotes then read the corrected values.
            BindDepartments(dueAll, overdueAll)
            BindPatients()
            BindDoses()
            BindNotes()
            Alert(dueAll, overdueAll)
            ' Cleared only when every step before it succeeded. If the first refresh fails, the
            ' next successful one still counts as the first and stays silent.
            firstLoad = False
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmNursingStation.RefreshAll", "تعذر تحديث محطة التمريض: " & ex.Message)
        Finally
            UseWaitCursor = False
            loading = False
        End Try
    End Sub

    ''' <summary>
    ''' A department number of 0 or less counts every row, which gives an all-departments row its
    ''' total; any other value counts only rows with that EiadaNo. With 7 due rows, 3 of them in
    ''' department 12, row 12 shows 3 and a row numbered 0 shows 7. A null table counts 0.
    ''' </summary>
    Private Shared Function CountFor(ByVal data As DataTable, ByVal eiadaNo As Long) As Integer
        If data Is Nothing Then Return 0
        If eiadaNo <= 0 Then Return data.Rows.Count
        Return data.AsEnumerable().Count(Function(r) AdmissionRoomChargeService.ToLong(r("EiadaNo")) = eiadaNo)
    End Function

    Private Sub BindDepartments(ByVal dueAll As DataTable, ByVal overdueAll As DataTable)
        ' The two count columns are added and filled in memory after reading; they do not come
        ' from the query.
        Dim departments = AdmissionRoomChargeService.ReadDepartmentCounts(Cs())
        departments.Columns.Add("DueNow", GetType(Integer))
        departments.Columns.Add("Overdue", GetType(Integer))
        For Each row As DataRow In departments.Rows
            Dim eiadaNo = AdmissionRoomChargeService.ToLong(row("EiadaNo"))
            row("DueNow") = CountFor(dueAll, eiadaNo)
            row("Overdue") = CountFor(overdueAll, eiadaNo)
        Next
        'A saved selection that is no longer listed falls back to all departments.
        If Not departments.AsEnumerable().Any(Function(r) AdmissionRoomChargeService.ToLong(r("EiadaNo")) = selectedEiada) Then selectedEiada = 0
        ' The old table is disposed only after the grid has been switched to the new one, so the
        ' grid never holds a disposed table.
        Dim old = TryCast(DepartmentsGrid.DataSource, DataTable)
        DepartmentsGrid.DataSource = departments
        If old IsNot Nothing Then old.Dispose()
        ' Moving the focus raises DepartmentChanged, which returns because loading is True.
        FocusRow(DepartmentsView, "EiadaNo", selectedEiada)
    End Sub

    Private Sub BindPatients()
        ' The search text narrows the patient list, and both time settings are passed so that each
        ' patient row arrives with its own DueNow and Overdue counts.
        Dim patients = AdmissionRoomChargeService.ReadOpenAdmissions(Cs(), selectedEiada, SearchText.Text, overdueMinutes, DueWindowMinutes)
        'The first row aggregates the whole department, so the nurse can work on
        'everyone at once. Its EnterNo 0 routes BindDoses to the department.
        Dim total = patients.NewRow()
        total("EnterNo") = 0L
        total("SickName") = If(selectedEiada = 0, "كل المرضى المقيمين", "كل مرضى " & DepartmentName())
        ' The totals add up the listed patients only, so they follow the search: patients with 2
        ' and 3 due doses give a total row showing 5.
        total("DueNow") = patients.AsEnumerable().Sum(Function(r) CInt(AdmissionRoomChargeService.ToLong(r("DueNow"))))
        total("Overdue") = patients.AsEnumerable().Sum(Function(r) CInt(AdmissionRoomChargeService.ToLong(r("Overdue"))))
        ' Counted before the total row is inserted, so the caption counts patients and not the
        ' extra row.
        Dim patientCount As Integer = patients.Rows.Count
        ' InsertAt places the total row first whatever order the query returned.
        patients.Rows.InsertAt(total, 0)
        'A selected patient that is no longer listed falls back to the whole department.
        If Not patients.AsEnumerable().Any(Function(r) AdmissionRoomChargeService.ToLong(r("EnterNo")) = selectedEnter) Then selectedEnter = 0
        Dim old = TryCast(PatientsGrid.DataSource, DataTable)
        PatientsGrid.DataSource = patients
        If old IsNot Nothing Then old.Dispose()
        FocusRow(PatientsView, "EnterNo", selectedEnter)
        'The patient count goes in the group caption, the department's totals in the
        'summary line.
        PatientsGroup.Text = "مرضى القسم (" & patientCount.ToString(CultureInfo.CurrentCulture) & ")"
        ' The summary uses the total row, so it shows the selected department narrowed by the
        ' search.
        SummaryLabel.Text = "مستحق الآن: " & Convert.ToString(total("DueNow"), CultureInfo.CurrentCulture) & "    |    متأخر: " & Convert.ToString(total("Overdue"), CultureInfo.CurrentCulture)
    End Sub

    Private Sub BindDoses()
        ' The dose list follows the checked mode. With selectedEnter 0 it covers the department,
        ' or every department when selectedEiada is also 0.
        Dim doses = MedicalTreatmentChartService.LoadStationDoses(Cs(), selectedEiada, selectedEnter, CurrentMode(), overdueMinutes, DueWindowMinutes)
        Dim old = TryCast(DosesGrid.DataSource, DataTable)
        DosesGrid.DataSource = doses
        If old IsNot Nothing Then old.Dispose()
        DosesGroup.Text = "الجرعات: " & ModeCaption() & " — " & ScopeName() & " (" & doses.Rows.Count.ToString(CultureInfo.CurrentCulture) & ")"
        If doses.Rows.Count = 0 Then
            ' The empty-list message differs between the due-now mode and the other modes.
            StatusLabel.Text = If(CurrentMode() = 0, "لا جرعات مستحقة الآن في هذا النطاق.", "لا جرعات في «" & ModeCaption() & "» لهذا النطاق.")
        Else
            StatusLabel.Text = "حدّد جرعة أو أكثر ثم «تم الإعطاء» (F10). «تخطي» و«إيقاف مؤقت» و«إلغاء» تطلب السبب، و«استئناف» و«تراجع» تصحّحان ما سُجّل."
        End If
        ' Rebinding can change the focused and selected rows, so the command states are worked out
        ' again.
        UpdateCommandState()
    End Sub

    'Each command is enabled only when a selected dose is in a state it applies to.
    Private Sub UpdateCommandState()
        If Not ready Then Return
        ' SelectedRows falls back to the focused row when nothing is selected, so a single focused
        ' dose enables its commands too.
        Dim statuses = SelectedRows().Select(Function(r) AdmissionRoomChargeService.ToText(r("Status"))).ToList()
        ' A command is enabled when any selected dose fits it, and then acts only on the doses
        ' that fit. Selecting one Due and one Given dose enables Given, Skip, Hold, Cancel and
        ' Undo, and Given records only the Due one.
        Dim canRegister = statuses.Any(Function(s) s = "Due")       'Given / Skip / Hold
        Dim canResume = statuses.Any(Function(s) s = "Held")
        Dim canCancel = canRegister OrElse canResume
        Dim canUndo = statuses.Any(Function(s) s = "Given" OrElse s = "Skipped" OrElse s = "Cancelled")
        BtnGiven.Enabled = canRegister
        BtnSkip.Enabled = canRegister
        BtnHold.Enabled = canRegister
        BtnResume.Enabled = canResume
        BtnCancel.Enabled = canCancel
        BtnUndo.Enabled = canUndo
        'Notes and prescriptions are per patient and need a selected admission.
        Dim canNote = selectedEnter > 0
        BtnAddNote.Enabled = canNote
        BtnNewPrescription.Enabled = canNote
    End Sub

    ''' <summary>
    ''' Both focus changes and selection changes can alter which statuses are selected.
    ''' </summary>
    Private Sub DoseSelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DosesView.FocusedRowChanged, DosesView.SelectionChanged
        UpdateCommandState()
    End Sub

    Private Function DepartmentName() As String
        ' Reads the focused department row; when no row is focused, a generic caption is used.
        Dim row = DepartmentsView.GetFocusedDataRow()
        If row IsNot Nothing Then Return AdmissionRoomChargeService.ToText(row("EiadaName"))
        Return "القسم"
    End Function

    Private Function ScopeName() As String
        ' The patient's name is used only when a specific admission is selected and a patient row
        ' is focused. Otherwise the department, or all departments when selectedEiada is 0, names
        ' the scope.
        If selectedEnter > 0 Then
            Dim row = PatientsView.GetFocusedDataRow()
            If row IsNot Nothing Then Return AdmissionRoomChargeService.ToText(row("SickName"))
        End If
        Return If(selectedEiada = 0, "كل الأقسام", DepartmentName())
    End Function

    'Keeps the focused row on the value already in hand after every reload, so a
    'refresh never throws the nurse back to the first row.
    Private Shared Sub FocusRow(ByVal view As GridView, ByVal field As String, ByVal value As Long)
        ' Scans row handles 0 to RowCount-1 and compares each row's key cell, converted by ToLong,
        ' with the wanted value.
        For rowIndex As Integer = 0 To view.RowCount - 1
            If AdmissionRoomChargeService.ToLong(view.GetRowCellValue(rowIndex, field)) = value Then
                view.FocusedRowHandle = rowIndex
                Return
            End If
        Next
        ' When the value is not found, the first row is focused; in the patient grid that is the
        ' total row.
        If view.RowCount > 0 Then view.FocusedRowHandle = 0
    End Sub

    'A dose that just became due or overdue in the selected department, and was not
    'announced before, rings once and says so in the status line.
    Private Sub Alert(ByVal dueAll As DataTable, ByVal overdueAll As DataTable)
        Dim newDue = 0
        For Each groupTable In {dueAll, overdueAll}
            For Each row As DataRow In groupTable.Rows
                ' When one department is selected, other departments' doses are skipped and not
                ' recorded, so they are still announced later if the nurse switches to that
                ' department.
                If selectedEiada > 0 AndAlso AdmissionRoomChargeService.ToLong(row("EiadaNo")) <> selectedEiada Then Continue For
                ' Dose 41 gives key 82 while due and 83 once overdue. A dose present in both
                ' tables adds both keys in the same pass.
                Dim key = AdmissionRoomChargeService.ToLong(row("IDNumber")) * 2 + If(groupTable Is overdueAll, 1, 0)
                If alerted.Add(key) Then newDue += 1
            Next
        Next
        ' This is the full overdue count in scope, not only the doses that are new since the last
        ' refresh.
        Dim newOverdue = overdueAll.AsEnumerable().Count(Function(r) selectedEiada <= 0 OrElse AdmissionRoomChargeService.ToLong(r("EiadaNo")) = selectedEiada)
        overdueNow = newOverdue
        ' Started only when not already running, so a refresh does not restart the flash cycle.
        If newOverdue > 0 AndAlso Not flashTimer.Enabled Then flashTimer.Start()
        ' With nothing overdue the flash stops and the background is cleared; otherwise the label
        ' would keep the last flash colour.
        If newOverdue = 0 Then
            flashTimer.Stop()
            SummaryLabel.Appearance.BackColor = Color.Empty
            SummaryLabel.Appearance.Options.UseBackColor = False
        End If

        ' Returning here skips the repeat-ring check below, so one refresh never rings twice.
        If newDue > 0 AndAlso Not firstLoad Then
            If SoundToggle.Checked Then
                VelratoNotificationSound.PlayRing()
                ' lastRing moves only when a ring is actually played; with sound off the repeat
                ' timing does not advance.
                lastRing = DateTime.Now
            End If
            StatusLabel.Text = newDue.ToString(CultureInfo.CurrentCulture) & " جرعة أصبحت مستحقة أو متأخرة الآن في " & _
                If(selectedEiada = 0, "الأقسام", DepartmentName()) & "."
            Return
        End If

        'While overdue doses remain, the bell repeats every few minutes.
        If newOverdue > 0 AndAlso Not firstLoad AndAlso SoundToggle.Checked Then
            ' With the last ring at 10:00, a refresh at 10:04 gives 4 minutes and stays silent,
            ' and one at 10:05 gives 5 and rings again. Date.MinValue makes the first check pass
            ' at once.
            Dim sinceLast As Double = (DateTime.Now - lastRing).TotalMinutes
            If sinceLast >= RingRepeatMinutes Then
                VelratoNotificationSound.PlayRing()
                lastRing = DateTime.Now
                StatusLabel.Text = "تنبيه: " & newOverdue.ToString(CultureInfo.CurrentCulture) & " جرعة متأخرة لم تُسجَّل بعد."
            End If
        End If
    End Sub

    'Flashes the summary's background while any overdue dose exists.
    Private Sub FlashTick(ByVal sender As Object, ByVal e As System.EventArgs) Handles flashTimer.Tick
        If overdueNow > 0 Then
            ' Two shades alternate on each tick, so one full flash cycle takes two ticks.
            flashOn = Not flashOn
            SummaryLabel.Appearance.Options.UseBackColor = True
            SummaryLabel.Appearance.BackColor = If(flashOn, Color.FromArgb(235, 190, 190), Color.FromArgb(253, 226, 228))
        End If
    End Sub

    Private Sub DepartmentChanged(ByVal sender As System.Object, ByVal e As FocusedRowChangedEventArgs) Handles DepartmentsView.FocusedRowChanged
        If loading OrElse Not ready Then Return
        Dim row = DepartmentsView.GetFocusedDataRow()
        If row Is Nothing Then Return
        Dim eiadaNo = AdmissionRoomChargeService.ToLong(row("EiadaNo"))
        ' Refocusing the same department, for example when FocusRow restores it, does not cause a
        ' reload.
        If eiadaNo = selectedEiada Then Return
        selectedEiada = eiadaNo
        ' A new department clears the patient, so doses and notes cover the whole department until
        ' a patient is picked.
        selectedEnter = 0
        ' Saved at once, so the next opening starts here unless InitialEiadaNo says otherwise.
        VelratoNursingStationPreferences.WriteDepartment(preferenceKey, selectedEiada)
        ReloadScope()
    End Sub

    Private Sub PatientChanged(ByVal sender As System.Object, ByVal e As FocusedRowChangedEventArgs) Handles PatientsView.FocusedRowChanged
        If loading OrElse Not ready Then Return
        Dim row = PatientsView.GetFocusedDataRow()
        ' No focused row counts as the total row (0), meaning the whole department.
        Dim enterNo As Long = If(row Is Nothing, 0, AdmissionRoomChargeService.ToLong(row("EnterNo")))
        If enterNo = selectedEnter Then Return
        selectedEnter = enterNo
        ReloadDoses()
    End Sub

    'The department changed: the patient list, the doses and the notes belong to it.
    Private Sub ReloadScope()
        ' Department counts and alerts are not recomputed here; only RefreshAll does that.
        loading = True
        Try
            BindPatients()
            BindDoses()
            BindNotes()
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmNursingStation.ReloadScope", "تعذر تحميل القسم: " & ex.Message)
        Finally
            loading = False
        End Try
    End Sub

    'The patient changed: only the doses and the notes belong to it.
    Private Sub ReloadDoses()
        loading = True
        Try
            BindDoses()
            BindNotes()
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmNursingStation.ReloadDoses", "تعذر تحميل الجرعات: " & ex.Message)
        Finally
            loading = False
        End Try
    End Sub

    'Loads the selected patient's nursing notes; with no patient selected the list
    'is empty and the caption asks for one.
    Private Sub BindNotes()
        ' Called with selectedEnter even when it is 0; the caption below shows a count only when a
        ' patient is selected.
        Dim notes = VelratoNursingNoteService.ListNotes(selectedEnter)
        Dim old = TryCast(NotesGrid.DataSource, DataTable)
        NotesGrid.DataSource = notes
        If old IsNot Nothing Then old.Dispose()
        NotesGroup.Text = If(selectedEnter > 0,
            "ملاحظات التمريض — " & ScopeName() & " (" & notes.Rows.Count.ToString(CultureInfo.CurrentCulture) & ")",
            "ملاحظات التمريض (حدد مريضًا)")
    End Sub

    ''' <summary>The displayed row of the selected patient, or Nothing when no
    ''' patient is selected.</summary>
    Private Function SelectedPatientRow() As DataRow
        ' The focused row is preferred when it is the selected admission. Otherwise the table is
        ' searched, which covers focus resting on another row while selectedEnter still holds the
        ' admission.
        If selectedEnter <= 0 Then Return Nothing
        Dim patients = TryCast(PatientsGrid.DataSource, DataTable)
        If patients Is Nothing Then Return Nothing
        Dim focused = PatientsView.GetFocusedDataRow()
        If focused IsNot Nothing AndAlso AdmissionRoomChargeService.ToLong(focused("EnterNo")) = selectedEnter Then Return focused
        Return patients.AsEnumerable().
            FirstOrDefault(Function(r) AdmissionRoomChargeService.ToLong(r("EnterNo")) = selectedEnter)
    End Function

    ''' <summary>Finds the latest open, unsigned encounter of this admission and
    ''' patient (and doctor, when known); 0 when there is none.</summary>
    Private Shared Function FindOpenEncounterNo(ByVal enterNo As Long, ByVal sickNo As Long,
                                                ByVal docNo As Long) As Long
        ' No query is run without both an admission and a patient.
        If enterNo <= 0 OrElse sickNo <= 0 Then Return 0
        Try
            Using connection As New SqlConnection(Cs())
                connection.Open()
                ' Matches rows of the same admission and patient where FatoraID is zero or null,
                ' Del is not 1, the encounter is not completed, the status is one of the listed
                ' draft or in-progress values, and no signing date, time or user is set. A docNo
                ' of 0 matches any doctor. The newest by date, time and IDNumber wins through
                ' TOP(1).
                Using command As New SqlCommand(
                    "SELECT TOP(1) IDNumber FROM dbo.TblDoctorEncounter " &
                    "WHERE EnterNo=@enterNo AND SickNo=@sickNo AND ISNULL(FatoraID,0)=0 " &
                    "AND ISNULL(Del,0)<>1 AND (@docNo=0 OR DocNo=@docNo) AND ISNULL(IsCompleted,0)=0 AND Status IN (N'Draft',N'Amended',N'InProgress',N'In Progress') AND SignedDate IS NULL AND SignedTime IS NULL AND ISNULL(SignedUser,0)=0 " &
                    "ORDER BY EncounterDate DESC, EncounterTime DESC, IDNumber DESC", connection)
                    ' All three values go in as BigInt parameters, never concatenated into the SQL
                    ' text.
                    command.Parameters.Add("@enterNo", SqlDbType.BigInt).Value = enterNo
                    command.Parameters.Add("@sickNo", SqlDbType.BigInt).Value = sickNo
                    command.Parameters.Add("@docNo", SqlDbType.BigInt).Value = docNo
                    ' When no row matches, ExecuteScalar returns Nothing and ToLong converts that;
                    ' callers treat 0 or less as having no open encounter.
                    Return AdmissionRoomChargeService.ToLong(command.ExecuteScalar())
                End Using
            End Using
        Catch
            ' A failure is passed on to the caller, which reports it as a failure rather than
            ' as a missing encounter.
            Throw
        End Try
    End Function

    Private Sub ModeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModeDue.CheckedChanged, ModeOverdue.CheckedChanged, ModeToday.CheckedChanged, ModeAll.CheckedChanged
        ' CheckedChanged fires both for the button being unchecked and for the one being checked.
        ' Reacting only to the checked one gives a single reload per switch.
        Dim clicked = TryCast(sender, CheckButton)
        If clicked Is Nothing OrElse Not clicked.Checked OrElse Not ready OrElse loading Then Return
        ' Only doses and notes are reloaded, because the department and patient counts do not
        ' depend on the mode.
        ReloadDoses()
    End Sub

    Private Sub SearchChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchText.EditValueChanged
        ' Restarting the timer on every change means the search runs once, after typing pauses.
        SearchDelay.Stop()
        SearchDelay.Start()
    End Sub

    Private Sub SearchTick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchDelay.Tick
        ' Stopped first, so each pause leads to one reload and not one per interval.
        SearchDelay.Stop()
        If Not ready OrElse loading Then Return
        ' The search filters the patient list, so patients, doses and notes all reload, and the
        ' patient may fall back to the total row.
        ReloadScope()
    End Sub

    Private Sub SearchButton(ByVal sender As System.Object, ByVal e As ButtonPressedEventArgs) Handles SearchText.ButtonClick
        ' Clearing the text raises EditValueChanged, which restarts SearchDelay; the Stop that
        ' follows cancels that, so only the immediate reload below runs.
        If e.Button.Kind = ButtonPredefines.Delete Then SearchText.Text = ""
        SearchDelay.Stop()
        If Not ready OrElse loading Then Return
        ReloadScope()
    End Sub

    Private Sub SoundChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SoundToggle.CheckedChanged
        ' Written only once ready, so the value loaded in FormLoaded is not saved back.
        If ready Then VelratoNursingStationPreferences.WriteSound(preferenceKey, SoundToggle.Checked)
    End Sub

    '-----Auto-refresh every minute, skipped while another modal window is active
    '-----or several doses are selected.
    Private Sub TimerTick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshTimer.Tick
        If Not ready OrElse loading Then Return
        ' Refreshes when this form has focus, when no form of the application is active, when this
        ' form is the active one, or when the active form is not modal. A modal dialog such as the
        ' note or prescription window pauses the refresh.
        If ContainsFocus OrElse Form.ActiveForm Is Nothing OrElse Form.ActiveForm Is Me OrElse Not Form.ActiveForm.Modal Then
            ' With several doses selected the refresh is skipped, because rebinding the grid would
            ' drop the selection the nurse is building.
            If DosesView.SelectedRowsCount > 1 Then Return
            RefreshAll()
        End If
    End Sub

    '-----Command plumbing-----

    Private Function SelectedRows() As List(Of DataRow)
        Dim rows As New List(Of DataRow)
        ' Selected row handles are turned into DataRows; a handle that does not map to a data row
        ' gives Nothing and is skipped.
        For Each rowIndex In DosesView.GetSelectedRows()
            Dim row = DosesView.GetDataRow(rowIndex)
            If row IsNot Nothing Then rows.Add(row)
        Next
        ' With no selection, the focused row alone is used, so single-dose commands work without
        ' an explicit selection.
        If rows.Count = 0 Then
            Dim focusedRow = DosesView.GetFocusedDataRow()
            If focusedRow IsNot Nothing Then rows.Add(focusedRow)
        End If
        Return rows
    End Function

    'The selected rows whose status is one of the given states.
    Private Function SelectedWithStatus(ByVal ParamArray statuses As String()) As List(Of DataRow)
        ' The comparison is ordinal: a status must match exactly, case included, so "due" would
        ' not count as "Due".
        Return SelectedRows().Where(Function(r) statuses.Contains(AdmissionRoomChargeService.ToText(r("Status")), StringComparer.Ordinal)).ToList()
    End Function

    Private Function SelectedDueDoses() As List(Of DataRow)
        Return SelectedWithStatus("Due")
    End Function

    'One dose is named in full; several are summed up by count and patients.
    Private Shared Function Describe(ByVal rows As List(Of DataRow)) As String
        ' A single dose is named by medication, dose and patient. Several are summed up: 3 doses
        ' for two different names read as 3 doses for 2 patients. Patients are told apart by name,
        ' so two patients with the same name count once.
        If rows.Count = 1 Then
            Dim row = rows(0)
            Return "«" & AdmissionRoomChargeService.ToText(row("MedicationName")) & " " & AdmissionRoomChargeService.ToText(row("Dose")) & "» للمريض " & AdmissionRoomChargeService.ToText(row("SickName"))
        End If
        Dim sickCount As Integer = rows.Select(Function(r) AdmissionRoomChargeService.ToText(r("SickName"))).Distinct().Count()
        Return rows.Count.ToString(CultureInfo.CurrentCulture) & " جرعات" & If(sickCount = 1, " للمريض " & AdmissionRoomChargeService.ToText(rows(0)("SickName")), " لـ " & sickCount.ToString(CultureInfo.CurrentCulture) & " مرضى")
    End Function

    '-----Registering outcomes-----

    Private Sub GivenClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnGiven.Click
        Dim rows = SelectedDueDoses()
        ' Only Due doses can be given; a selection without any leaves everything unchanged and
        ' only sets the status line.
        If rows.Count = 0 Then
            StatusLabel.Text = "حدّد جرعة مستحقة أو متأخرة أولًا؛ الجرعات المسجلة لا تُسجَّل مرة أخرى."
            Return
        End If
        ' Confirmation is asked only for more than one dose. A single dose, including one given
        ' through F10, is recorded straight away.
        If rows.Count > 1 AndAlso XtraMessageBox.Show(Me, "تسجيل إعطاء " & Describe(rows) & " الآن باسمك؟", "تم الإعطاء", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
        ' Records the current user and the current time, with Nothing as the last argument. Apply
        ' takes an empty result to mean success.
        Apply(rows, Function(id) MedicalTreatmentChartService.MarkGiven(Cs(), id, MedicalClinicalSql.UserNo(), Date.Now, Nothing), "سُجّل إعطاء")
    End Sub

    Private Sub SkipClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSkip.Click
        ReasonAction("تخطي الجرعة", "سبب عدم إعطاء ", Function(id, reason) MedicalTreatmentChartService.MarkSkipped(Cs(), id, MedicalClinicalSql.UserNo(), reason), "سُجّل تخطي")
    End Sub

    Private Sub HoldClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnHold.Click
        ReasonAction("إيقاف مؤقت", "سبب إيقاف ", Function(id, reason) MedicalTreatmentChartService.MarkHeld(Cs(), id, MedicalClinicalSql.UserNo(), reason), "سُجّل إيقاف")
    End Sub

    Private Sub ReasonAction(ByVal caption As String, ByVal prompt As String, ByVal action As Func(Of Long, String, String), ByVal doneText As String, ByVal ParamArray statuses As String())
        ' Without a status list only Due doses qualify, as Skip and Hold rely on; Cancel and Undo
        ' pass their own lists.
        If statuses Is Nothing OrElse statuses.Length = 0 Then statuses = {"Due"}
        Dim rows = SelectedWithStatus(statuses)
        If rows.Count = 0 Then
            StatusLabel.Text = "حدّد جرعة تنطبق عليها هذه العملية أولًا."
            Return
        End If
        ' One reason, asked once, covers every selected dose.
        Dim reason = XtraInputBox.Show(prompt & Describe(rows) & " :", caption, "")
        ' A blank or whitespace reason, or a Nothing result, stops here before any dose is
        ' touched.
        If String.IsNullOrWhiteSpace(reason) Then
            StatusLabel.Text = "لم يُسجَّل شيء؛ السبب مطلوب."
            Return
        End If
        ' The reason is trimmed before it is passed to the action for each dose.
        Apply(rows, Function(id) action(id, reason.Trim()), doneText)
    End Sub

    'Applies the action dose by dose; every distinct failure message is shown once.
    Private Sub Apply(ByVal rows As List(Of DataRow), ByVal action As Func(Of Long, String), ByVal doneText As String)
        ' Each dose is tried on its own, and a failure does not stop the loop. With 5 doses of
        ' which 2 fail with the same message, 3 are counted as saved and the message is shown
        ' once. In VB a Nothing result compares equal to "", so it also counts as success.
        Dim saved As Integer = 0
        Dim issues As New List(Of String)
        For Each row In rows
            Dim issue = action.Invoke(AdmissionRoomChargeService.ToLong(row("IDNumber")))
            If issue = "" Then
                saved += 1
            ElseIf Not issues.Contains(issue) Then
                issues.Add(issue)
            End If
        Next
        If saved > 0 Then
            ' A history entry is written only when something was saved. A failure in writing it is
            ' swallowed, so the outcome message still appears.
            Try : SetUserHistory(0, selectedEnter, "محطة التمريض", doneText & " " & saved & " جرعة " & If(selectedEnter > 0, "لملف الدخول رقم [ " & selectedEnter & " ]", "في القسم") & " عند الساعة: " & Now & " ") : Catch : End Try
        End If
        ' The full refresh brings counts, alerts and the dose grid up to date. The status line is
        ' written after it because BindDoses overwrites StatusLabel.
        RefreshAll()
        StatusLabel.Text = doneText & " " & saved.ToString(CultureInfo.CurrentCulture) & " جرعة." & If(issues.Count > 0, "  " & String.Join(" ", issues), "")
    End Sub

    '-----Dose grid visuals-----

    Private Sub DoseDisplayText(ByVal sender As System.Object, ByVal e As CustomColumnDisplayTextEventArgs) Handles DosesView.CustomColumnDisplayText
        If e.Column Is S_Dose OrElse e.Column Is S_Route OrElse e.Column Is S_Medication Then
            ' These three columns get a left-to-right mark (U+200E) in front, so Latin drug names,
            ' doses and routes keep their reading order in the right-to-left grid. Checking the
            ' first character keeps the mark from being added twice.
            If Not String.IsNullOrEmpty(e.DisplayText) AndAlso e.DisplayText(0) <> ChrW(&H200E) Then e.DisplayText = ChrW(&H200E) & e.DisplayText
        End If
    End Sub

    Private Sub DoseCellStyle(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles DosesView.RowCellStyle
        Dim row = DosesView.GetDataRow(e.RowHandle)
        If row Is Nothing Then Return
        Dim status = AdmissionRoomChargeService.ToText(row("Status"))
        ' Overdue takes precedence over status, so an overdue Due dose gets the overdue tint in
        ' bold. Each status has its own translucent tint (the first FromArgb argument is alpha),
        ' and cancelled doses are also struck through.
        If AdmissionRoomChargeService.ToLong(row("IsOverdue")) = 1 Then
            e.Appearance.BackColor = Color.FromArgb(110, 235, 120, 130)
            e.Appearance.FontStyleDelta = System.Drawing.FontStyle.Bold
        ElseIf status = "Given" Then
            e.Appearance.BackColor = Color.FromArgb(90, 120, 200, 140)
        ElseIf status = "Held" Then
            e.Appearance.BackColor = Color.FromArgb(110, 255, 205, 90)
        ElseIf status = "Skipped" Then
            e.Appearance.BackColor = Color.FromArgb(70, 150, 150, 165)
        ElseIf status = "Cancelled" Then
            e.Appearance.BackColor = Color.FromArgb(70, 150, 150, 150)
            e.Appearance.FontStyleDelta = System.Drawing.FontStyle.Strikeout
        ElseIf status = "Due" Then
            e.Appearance.BackColor = Color.FromArgb(70, 110, 170, 240)
        End If
    End Sub

    'A non-zero overdue count is shown in the skin's critical colour, in bold.
    Private Sub CountCellStyle(ByVal sender As System.Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles DepartmentsView.RowCellStyle, PatientsView.RowCellStyle
        Dim view As GridView = CType(sender, GridView)
        ' Only an Overdue cell above zero is restyled; a zero keeps the default look.
        If e.Column IsNot Nothing AndAlso e.Column.FieldName = "Overdue" AndAlso
           AdmissionRoomChargeService.ToLong(view.GetRowCellValue(e.RowHandle, "Overdue")) > 0 Then
            e.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.Critical
            e.Appearance.FontStyleDelta = FontStyle.Bold
        End If
    End Sub

    ''' <summary>The total rows (EiadaNo/EnterNo of 0) are bold, to read as group
    ''' heads rather than an ordinary row.</summary>
    Private Sub TotalRowStyle(ByVal sender As System.Object, ByVal e As RowStyleEventArgs) Handles DepartmentsView.RowStyle, PatientsView.RowStyle
        Dim view As GridView = CType(sender, GridView)
        ' One handler serves both grids and picks the key column by which view raised the event.
        Dim field = If(view Is PatientsView, "EnterNo", "EiadaNo")
        ' Negative row handles, such as group rows, are excluded before reading the key.
        If e.RowHandle >= 0 AndAlso AdmissionRoomChargeService.ToLong(view.GetRowCellValue(e.RowHandle, field)) = 0 Then
            e.Appearance.FontStyleDelta = System.Drawing.FontStyle.Bold
        End If
    End Sub

    '-----Print treatment chart-----

    ''' <summary>Today's treatment chart of the selected patient as a table for
    ''' printing, sorted into sections by state.</summary>
    Private Function BuildPatientChartTable() As DataTable
        ' Loads today only, from and to the same date. The overdue allowance is passed so that
        ' IsOverdue can be worked out per dose.
        Dim source = MedicalTreatmentChartService.LoadPatientChart(Cs(), selectedEnter, Date.Today, Date.Today, overdueMinutes)
        Dim output As New DataTable("TreatmentChart")
        ' Every printed column is text. Time is stored as HH:mm, so sorting it as text gives the
        ' same order as time within one day.
        For Each columnName In New String() {"Section", "Medication", "Dose", "Route", "Time", "Status", "GivenBy", "GivenAt", "Note", "NewMark"}
            output.Columns.Add(columnName, GetType(String))
        Next
        ' An integer column used only to order the sections.
        output.Columns.Add("SectionOrder", GetType(Integer))

        For Each sourceRow As DataRow In source.Rows
            Dim status = AdmissionRoomChargeService.ToText(sourceRow("Status"))
            Dim isOverdue = AdmissionRoomChargeService.ToLong(sourceRow("IsOverdue")) = 1
            Dim section As String
            Dim sectionOrder As Integer
            ' Section order is: overdue due doses 0, given 1, remaining due 2, held 3, skipped 4.
            ' Everything else, Cancelled and any unknown status, goes to 5.
            If status = "Given" Then
                section = "أُعطيت اليوم" : sectionOrder = 1
            ElseIf status = "Due" AndAlso isOverdue Then
                section = "متأخرة" : sectionOrder = 0
            ElseIf status = "Due" Then
                section = "المتبقية اليوم" : sectionOrder = 2
            ElseIf status = "Held" Then
                section = "موقوفة مؤقتًا" : sectionOrder = 3
            ElseIf status = "Skipped" Then
                section = "متخطاة" : sectionOrder = 4
            Else
                section = "ملغاة" : sectionOrder = 5
            End If
            ' A null StartAt becomes DateTime.MinValue, which turns off the new mark below.
            Dim startAt As DateTime = If(IsDBNull(sourceRow("StartAt")), DateTime.MinValue, Convert.ToDateTime(sourceRow("StartAt"), CultureInfo.InvariantCulture))

            Dim row = output.NewRow()
            row("Section") = section
            row("SectionOrder") = sectionOrder
            ' The same left-to-right mark as in the dose grid keeps Latin text in order on the
            ' right-to-left printout.
            row("Medication") = ChrW(&H200E) & AdmissionRoomChargeService.ToText(sourceRow("MedicationName"))
            row("Dose") = ChrW(&H200E) & AdmissionRoomChargeService.ToText(sourceRow("Dose"))
            row("Route") = ChrW(&H200E) & AdmissionRoomChargeService.ToText(sourceRow("Route"))
            row("Time") = Convert.ToDateTime(sourceRow("ScheduledAt"), CultureInfo.InvariantCulture).ToString("HH:mm", CultureInfo.InvariantCulture)
            row("Status") = AdmissionRoomChargeService.ToText(sourceRow("StatusText"))
            row("GivenBy") = AdmissionRoomChargeService.ToText(sourceRow("GivenBy"))
            row("GivenAt") = If(IsDBNull(sourceRow("GivenAt")), "", Convert.ToDateTime(sourceRow("GivenAt"), CultureInfo.InvariantCulture).ToString("HH:mm", CultureInfo.InvariantCulture))
            ' The skip reason comes first, and the note follows after a space when there is one.
            row("Note") = AdmissionRoomChargeService.ToText(sourceRow("SkipReason")) & If(AdmissionRoomChargeService.ToText(sourceRow("Note")) <> "", " " & AdmissionRoomChargeService.ToText(sourceRow("Note")), "")
            ' Marks medication started within the last 24 hours: a start at 10:00 yesterday,
            ' printed at 09:00 today, is 23 hours old and gets the mark.
            row("NewMark") = If(startAt <> DateTime.MinValue AndAlso (DateTime.Now - startAt).TotalHours <= 24, "جديد", "")
            output.Rows.Add(row)
        Next

        ' Sorting the default view and copying it with ToTable gives a new table already in
        ' section, time and name order.
        output.DefaultView.Sort = "SectionOrder ASC, Time ASC, Medication ASC"
        Return output.DefaultView.ToTable()
    End Function

    Private Sub PrintPatientChart()
        Dim chart = BuildPatientChartTable()
        ' An empty chart is reported in the status line and nothing is printed.
        If chart.Rows.Count = 0 Then
            StatusLabel.Text = "لا جرعات لهذا المريض اليوم لطباعتها."
            Return
        End If
        Dim patientRow = PatientsView.GetFocusedDataRow()
        Dim sickName As String = If(patientRow Is Nothing, "", AdmissionRoomChargeService.ToText(patientRow("SickName")))
        Dim bedNo As String = If(patientRow Is Nothing, "", AdmissionRoomChargeService.ToText(patientRow("BedNo")))

        ' The grid exists only for printing and is never placed on a form, so it gets its own
        ' BindingContext for data binding to work. It is disposed after the preview closes.
        Using chartGrid As New DevExpress.XtraGrid.GridControl()
            Dim view As New DevExpress.XtraGrid.Views.Grid.GridView()
            chartGrid.MainView = view
            chartGrid.ViewCollection.Add(view)
            chartGrid.BindingContext = New BindingContext()
            chartGrid.RightToLeft = System.Windows.Forms.RightToLeft.Yes
            chartGrid.DataSource = chart

            view.BeginUpdate()
            view.OptionsView.ShowGroupPanel = False
            view.OptionsPrint.AutoWidth = True
            view.OptionsPrint.ExpandAllGroups = True
            view.OptionsPrint.PrintGroupFooter = False
            Dim columnIndex As Integer = 0
            For Each item In New List(Of Tuple(Of String, String)) From {
                Tuple.Create("Section", "القسم"), Tuple.Create("Time", "الموعد"),
                Tuple.Create("Medication", "الدواء"), Tuple.Create("Dose", "الجرعة"),
                Tuple.Create("Route", "الطريق"), Tuple.Create("NewMark", "جديد"),
                Tuple.Create("Status", "الحالة"), Tuple.Create("GivenBy", "بواسطة"),
                Tuple.Create("GivenAt", "وقت التنفيذ"), Tuple.Create("Note", "ملاحظة / سبب")}
                Dim columnData As DevExpress.XtraGrid.Columns.GridColumn = view.Columns.AddVisible(item.Item1, item.Item2)
                SilaGridAlignment.CenterColumn(columnData)
                columnData.VisibleIndex = columnIndex
                columnIndex += 1
            Next
            ' The grid is grouped by section inside BeginUpdate/EndUpdate, and ExpandAllGroups
            ' then opens every section for the printout.
            view.Columns("Section").Group()
            view.EndUpdate()
            view.ExpandAllGroups()

            ' The printing system, the link and the preview window are disposed in reverse order
            ' after the preview closes.
            Using ps As New DevExpress.XtraPrinting.PrintingSystem()
            Using printLink As New DevExpress.XtraPrinting.PrintableComponentLink(ps)
            ps.Links.Add(printLink)
            printLink.Component = chartGrid
            SilaGridPrint.PrepareRightToLeft(printLink)
            printLink.RightToLeftLayout = True
            Dim reportInfo As New VelratoReportFrameInfo With {
                .Title = "جدول العلاج",
                .PrintedBy = Convert.ToString(UserCaption),
                .PrintedAt = Now}
            reportInfo.AddFilter("المريض", sickName)
            reportInfo.AddFilter("ملف الدخول", selectedEnter.ToString(CultureInfo.InvariantCulture))
            reportInfo.AddFilter("السرير", bedNo)
            VelratoReportFrame.Apply(printLink, reportInfo)
            ' The document is created before the viewer receives it as its source.
            printLink.CreateDocument()

            Using reportForm As New FrmReport()
                reportForm.docViewer.DocumentSource = printLink
                reportForm.docViewer.Refresh()
                reportForm.DocumentTitel = "جدول العلاج"
                reportForm.ShowDialog(Me)
            End Using
            End Using
            End Using
        End Using
        ' The history entry is written after the preview closes. If printing throws, PrintClicked
        ' catches it and this entry is never written.
        SetUserHistory(0, selectedEnter, "طباعة جدول العلاج", "طباعة جدول علاج المريض لملف الدخول رقم [ " & selectedEnter & " ] عند الساعة: " & Now & " ")
    End Sub

    Private Sub PrintClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPrintChart.Click
        ' With a patient selected, the patient's whole chart for today is printed; otherwise the
        ' dose grid is printed with the mode and filter it currently shows.
        If selectedEnter > 0 Then
            Try
                PrintPatientChart()
            Catch ex As Exception
                StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر طباعة جدول العلاج. أعد المحاولة.", ex,
                    "FrmNursingStation.PrintPatientChart", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            End Try
            Return
        End If
        ' An empty grid gives a hint to switch modes instead of a blank report.
        If DosesView.RowCount = 0 Then
            StatusLabel.Text = "لا جرعات معروضة للطباعة؛ اختر «اليوم» أو «الكل»."
            Return
        End If
        Try
            Using ps As New DevExpress.XtraPrinting.PrintingSystem()
            Using printLink As New DevExpress.XtraPrinting.PrintableComponentLink(ps)
            ps.Links.Add(printLink)
            ' The on-screen dose grid itself is printed, so the printout follows its current rows,
            ' filter and columns.
            printLink.Component = DosesGrid
            SilaGridPrint.PrepareRightToLeft(printLink)
            printLink.RightToLeftLayout = True
            Dim frameInfo As New VelratoReportFrameInfo With {
                    .Title = "جدول العلاج",
                    .PrintedBy = Convert.ToString(UserCaption),
                    .PrintedAt = Now}
            frameInfo.AddFilter("القسم", ScopeName())
            frameInfo.AddFilter("الجرعات", ModeCaption())
            frameInfo.AddGridFilter(DosesGrid)
            VelratoReportFrame.Apply(printLink, frameInfo)
            ps.ExportOptions.PrintPreview.DefaultFileName = "جدول العلاج"
            printLink.CreateDocument()
            Using reportForm As New FrmReport()
                reportForm.docViewer.DocumentSource = printLink
                reportForm.docViewer.Refresh()
                reportForm.DocumentTitel = "جدول العلاج"
                reportForm.ShowDialog(Me)
            End Using
            End Using
            End Using
            ' This history write is inside the Try, so its failure is reported like a print
            ' failure, unlike the swallowed write in Apply.
            SetUserHistory(0, selectedEnter, "طباعة جدول العلاج", "طباعة جدول العلاج " & ScopeName() & " عند الساعة: " & Now & " ")
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex,
                "FrmNursingStation.PrintClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub RefreshClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRefresh.Click
        ' Goes through the same ready and loading guards as the timer.
        RefreshAll()
    End Sub

    Private Sub ResumeClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnResume.Click
        ' Only Held doses can be resumed.
        Dim rows = SelectedWithStatus("Held")
        If rows.Count = 0 Then
            StatusLabel.Text = "حدّد جرعة موقوفة لاستئنافها."
            Return
        End If
        ' The reason is optional: an empty text is passed on, and only a Nothing result stops.
        Dim reason = XtraInputBox.Show("سبب استئناف " & Describe(rows) & " (اختياري) :", "استئناف الجرعة", "")
        If reason Is Nothing Then
            StatusLabel.Text = "لم يُسجَّل شيء."
            Return
        End If
        Apply(rows, Function(id) MedicalTreatmentChartService.ResumeDoseWithReason(Cs(), id, MedicalClinicalSql.UserNo(), reason.Trim()), "استُؤنفت")
    End Sub

    Private Sub NoteClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAddNote.Click
        ' Ignored until the station is ready and while a reload runs.
        If Not ready OrElse loading Then Return
        Dim row = SelectedPatientRow()
        If row Is Nothing Then
            StatusLabel.Text = "حدد مريضًا من قائمة المرضى أولًا؛ الملاحظة تُسجَّل للمريض الواحد."
            Return
        End If
        Try
            Using dialog As New FrmNursingNote()
                ' The dialog gets the admission, the patient number and a title; the bed number is
                ' added only when there is one.
                dialog.EnterNo = selectedEnter
                dialog.SickNo = AdmissionRoomChargeService.ToLong(row("SickNo"))
                dialog.PatientTitle = "المريض: " & AdmissionRoomChargeService.ToText(row("SickName")) &
                    If(AdmissionRoomChargeService.ToText(row("BedNo")) <> "", " — سرير " & AdmissionRoomChargeService.ToText(row("BedNo")), "")
                VelratoFormPlacement.CenterOnOwner(dialog, Me, False)
                dialog.ShowDialog(Me)
                ' Notes are reloaded only when the dialog reports it saved something. Dose counts
                ' are left alone, since a note does not change them.
                If dialog.Saved Then
                    BindNotes()
                    StatusLabel.Text = "سُجّلت ملاحظة التمريض باسمك؛ الملاحظة لا تُعدَّل والتصحيح ملاحظة جديدة."
                    Try : SetUserHistory(0, selectedEnter, "محطة التمريض", "إضافة ملاحظة تمريض لملف الدخول رقم [ " & selectedEnter & " ] عند الساعة: " & Now & " ") : Catch : End Try
                End If
            End Using
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmNursingStation.NoteClicked", "تعذر فتح ملاحظة التمريض: " & ex.Message)
        End Try
    End Sub

    ''' <summary>Opens the prescription of the selected admission's open encounter,
    ''' so the nurse can add a new prescription to the treatment chart.</summary>
    Private Sub PrescriptionClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnNewPrescription.Click
        If Not ready OrElse loading Then Return
        Dim row = SelectedPatientRow()
        If row Is Nothing Then
            StatusLabel.Text = "حدد مريضًا من قائمة المرضى أولًا."
            Return
        End If
        Try
            ' Two separate checks, the hospital setting and schema availability, each with its own
            ' message.
            If Not HospitalInpatientSettings.StructuredPrescriptionEnabled() Then
                StatusLabel.Text = "لتفعيل وصفة مرضى الإيواء: الإعدادات ← «المستشفى والإيواء» ← «الوصفة من المخزن وجدول العلاج»."
                Return
            End If
            If Not FrmPrescription.StructuredPrescriptionAvailable() Then
                StatusLabel.Text = "جدول العلاج غير جاهز؛ شغّل تحديث قاعدة البيانات أولًا."
                Return
            End If
            Dim sickNo = AdmissionRoomChargeService.ToLong(row("SickNo"))
            ' A DocNo of 0 on the patient row lets FindOpenEncounterNo accept any doctor's
            ' encounter.
            Dim docNo = AdmissionRoomChargeService.ToLong(row("DocNo"))
            Dim eiadaNo = AdmissionRoomChargeService.ToLong(row("EiadaNo"))
            Dim encounterNo = FindOpenEncounterNo(selectedEnter, sickNo, docNo)
            If encounterNo <= 0 Then
                'Without an open encounter the nurse cannot add a prescription; the
                'doctor has to open one first.
                StatusLabel.Text = "لا توجد متابعة طبية مفتوحة لهذا المريض؛ اطلب من الطبيب فتح متابعة له ثم أضف الوصفة من هنا."
                Return
            End If
            Using frm As New FrmPrescription()
                frm.EncounterID = encounterNo
                frm.EnterNo = selectedEnter
                frm.SickNo = sickNo
                frm.DocNo = docNo
                frm.EiadaNo = eiadaNo
                frm.StartNewPrescription = True
                VelratoFormPlacement.CenterOnOwner(frm, Me, False)
                frm.ShowDialog(Me)
            End Using
            ' Runs after the prescription window closes whether or not anything was saved, so the
            ' doses of a new prescription show up at once.
            RefreshAll()
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmNursingStation.PrescriptionClicked", "تعذر فتح الوصفة: " & ex.Message)
        End Try
    End Sub

    Private Sub CancelClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        ' Applies to Due and Held doses, the same states that enable the Cancel button in
        ' UpdateCommandState.
        ReasonAction("إلغاء الجرعة", "سبب إلغاء ", Function(id, reason) MedicalTreatmentChartService.MarkCancelled(Cs(), id, MedicalClinicalSql.UserNo(), reason), "أُلغيت", "Due", "Held")
    End Sub

    Private Sub UndoClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnUndo.Click
        ' Applies to Given, Skipped and Cancelled doses, the same as canUndo; Held doses go back
        ' through Resume instead.
        ReasonAction("التراجع عن التسجيل", "سبب التراجع عن ", Function(id, reason) MedicalTreatmentChartService.Undo(Cs(), id, MedicalClinicalSql.UserNo(), reason), "أُعيدت إلى مستحقة", "Given", "Skipped", "Cancelled")
    End Sub

    '-----Closing hygiene-----

    Private Sub FormClosingHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' All three timers are stopped so no tick runs against a closing form.
        RefreshTimer.Stop()
        SearchDelay.Stop()
        flashTimer.Stop()
    End Sub

    '-----Keyboard shortcuts-----

    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' F10 and F12 click their buttons only when enabled, so the keyboard follows the same
        ' state rules as the mouse, while F5 calls RefreshAll directly. Each of the four keys is
        ' consumed even when nothing happens, so it never reaches the focused control.
        Select Case keyData
            Case Keys.F10
                If BtnGiven.Enabled Then BtnGiven.PerformClick()
                Return True
            Case Keys.F5
                If BtnRefresh.Enabled Then RefreshAll()
                Return True
            Case Keys.F12
                If BtnPrintChart.Enabled Then BtnPrintChart.PerformClick()
                Return True
            Case Keys.Escape
                Close()
                Return True
        End Select
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
