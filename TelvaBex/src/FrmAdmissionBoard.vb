' Shows a live admission board: departments with patient counts, currently admitted patients and
' rooms with their beds, each in its own grid and each reloaded through
' AdmissionRoomChargeService. On load the form reads the overdue-dose threshold, picks the
' starting department, sets ready and runs RefreshAll. RefreshAll binds departments, then
' admissions, then rooms, in that order. The ready and loading flags stop reloads from nesting and
' keep focus changes caused by rebinding from being treated as user actions. selectedEiada ties
' the department pane to the admission query, the commands and printing. Each command acts on the
' focused admission, opens a modal dialog and then refreshes the board.
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraTab
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Linq
Imports System.Text
Imports System.Windows.Forms

Public Class FrmAdmissionBoard

    ''' <summary>
    ''' Passed to ReadOpenAdmissions with the overdue threshold; unlike that threshold it is fixed
    ''' and never read from settings.
    ''' </summary>
    Private Const DueWindowMinutes As Integer = 60

    ''' <summary>
    ''' Department to preselect; negative values are clamped to 0 on load, and 0 means all
    ''' departments.
    ''' </summary>
    Public Property InitialEiadaNo As Long

    ''' <summary>
    ''' False until FormLoaded finishes, so refreshes, search ticks and focus events before then do
    ''' nothing.
    ''' </summary>
    Private ready As Boolean
    ''' <summary>
    ''' True while grids are being rebound; focus changes raised by rebinding are ignored, and new
    ''' reloads are skipped until it clears.
    ''' </summary>
    Private loading As Boolean
    ''' <summary>
    ''' 0 selects all departments; the department table's row with EiadaNo 0 is the summary row.
    ''' </summary>
    Private selectedEiada As Long
    Private overdueMinutes As Integer = 30

    '=== helpers ===
    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As SvgImage
        ' The resource string holds SVG markup, so it is encoded as UTF-8 bytes and parsed from a
        ' memory stream.
        Return SvgImage.FromStream(New MemoryStream(Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    Private Shared Sub ConfigureTab(page As XtraTabPage, name As String, caption As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager)
        page.Name = name
        page.Text = caption
        page.Padding = New Padding(2)
        page.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        page.ImageOptions.SvgImageSize = New Size(18, 18)
    End Sub

    Private Shared Sub ConfigureGroup(group As GroupControl, name As String, caption As String)
        group.Name = name
        group.Text = caption
        group.Padding = New Padding(2)
        group.AppearanceCaption.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        group.AppearanceCaption.Options.UseFont = True
    End Sub

    Private Shared Sub ConfigureGrid(grid As GridControl, view As GridView, gridName As String, viewName As String)
        grid.Name = gridName
        grid.Dock = DockStyle.Fill
        grid.MainView = view
        grid.ViewCollection.Add(view)
        view.Name = viewName
        view.GridControl = grid
        ' Grids are display-only; every action goes through the command buttons.
        view.OptionsBehavior.Editable = False
        view.OptionsBehavior.ReadOnly = True
        view.OptionsView.ShowGroupPanel = False
        view.OptionsView.ShowIndicator = False
        view.OptionsView.ColumnAutoWidth = True
        view.OptionsCustomization.AllowGroup = False
        view.OptionsSelection.EnableAppearanceFocusedCell = False
        view.RowHeight = 28
        For Each appearance As DevExpress.Utils.AppearanceObject In {view.Appearance.HeaderPanel, view.Appearance.Row}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
    End Sub

    Private Shared Sub ConfigureColumn(column As GridColumn, name As String, fieldName As String, caption As String, index As Integer, width As Integer)
        column.Name = name
        column.FieldName = fieldName
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        ' The minimum width is capped at 50, so narrow columns keep their own width as the
        ' minimum: width 40 gives MinWidth 40, width 120 gives 50.
        column.MinWidth = Math.Min(width, 50)
        For Each appearance As DevExpress.Utils.AppearanceObject In {column.AppearanceHeader, column.AppearanceCell}
            appearance.Options.UseTextOptions = True
            appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
            appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Next
    End Sub

    Private Shared Sub ConfigureCommand(button As SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager, width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New Size(width, 41)
        button.Margin = New Padding(2, 0, 2, 0)
        button.PaintStyle = PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New Size(20, 20)
        button.ImageOptions.Location = ImageLocation.MiddleRight
    End Sub

    Private Shared Function Cs() As String
        ' Read on every call rather than cached, so each query uses the current connection string.
        Return MedicalClinicalSql.ConnectionString()
    End Function

    Private Sub FormLoaded(sender As Object, e As EventArgs) Handles MyBase.Load
        If DesignMode Then Return
        Try
            ' Floors the setting at 5 minutes (a setting of 2 becomes 5); any failure reading it
            ' falls back to 30.
            overdueMinutes = Math.Max(5, HospitalInpatientSettings.MedicationOverdueMinutes())
        Catch
            overdueMinutes = 30
        End Try
        selectedEiada = Math.Max(0L, InitialEiadaNo)
        ' Permission decides visibility; the F9 shortcut checks Visible, so hiding this also
        ' disables the key.
        BtnNursing.Visible = HospitalAdmissionUi.HasPermission("BarHospitalNursing")
        BtnDoctorFollowUp.Visible = HospitalAdmissionUi.CanOpenDoctorFollowUp()
        ' Must be set before RefreshAll, which returns at once while ready is False.
        ready = True
        RefreshAll()
    End Sub

    Private Sub FormShown(sender As Object, e As EventArgs) Handles MyBase.Shown
        AdmissionsGrid.Select()
    End Sub

    ' Reloads the three panes in place and keeps the selected department / admission.
    Private Sub RefreshAll()
        ' The order matters. BindDepartments may reset selectedEiada, which BindAdmissions then
        ' filters by. BindRooms reads the summary row from the department table bound just before
        ' it.
        If Not ready OrElse loading Then Return
        loading = True
        UseWaitCursor = True
        Try
            BindDepartments()
            BindAdmissions()
            BindRooms()
        Catch ex As Exception
            ' A failure in any bind skips the binds after it; the grids already bound keep their
            ' new data.
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmAdmissionBoard.RefreshAll", "تعذر تحميل لوحة الإيواء: " & ex.Message)
        Finally
            UseWaitCursor = False
            ' Cleared in Finally so one failed load does not block every later refresh.
            loading = False
        End Try
    End Sub

    Private Sub BindDepartments()
        Dim table As DataTable = AdmissionRoomChargeService.ReadDepartmentCounts(Cs())
        ' If the selected department is no longer listed (say 7 is gone), the board falls back to
        ' all departments.
        If Not table.AsEnumerable().Any(Function(r) AdmissionRoomChargeService.ToLong(r("EiadaNo")) = selectedEiada) Then selectedEiada = 0L

        Dim previous As DataTable = TryCast(DepartmentsGrid.DataSource, DataTable)
        DepartmentsGrid.DataSource = table
        ' The old table is disposed only after the grid is bound to the new one, so the grid never
        ' holds a disposed source.
        previous?.Dispose()
        ' Focusing here raises FocusedRowChanged, which DepartmentChanged ignores because loading
        ' is still True.
        FocusRow(DepartmentsView, "EiadaNo", selectedEiada)
    End Sub

    Private Sub BindAdmissions()
        ' The focused admission is captured before rebinding, because a new data source resets
        ' focus.
        Dim keep As Long = SelectedEnterNo()

        Dim table As DataTable = AdmissionRoomChargeService.ReadOpenAdmissions(Cs(), selectedEiada, SearchText.Text, overdueMinutes, DueWindowMinutes)
        Dim previous As DataTable = TryCast(AdmissionsGrid.DataSource, DataTable)
        AdmissionsGrid.DataSource = table
        previous?.Dispose()

        ' If the kept admission was discharged or filtered out, FocusRow moves focus to the first
        ' row.
        If keep > 0 Then FocusRow(AdmissionsView, "EnterNo", keep)

        ' DepartmentName reads the focused department row, so this relies on BindDepartments
        ' having focused it.
        Dim scope As String = If(selectedEiada = 0L, "كل الأقسام", DepartmentName())
        TabAdmissions.Text = "المرضى المقيمون (" & table.Rows.Count.ToString(CultureInfo.CurrentCulture) & ")"

        ' Sums the per-row Overdue values: rows with 2, 0 and 1 give 3 overdue doses for the
        ' scope.
        Dim overdue As Long = table.AsEnumerable().Sum(Function(r) AdmissionRoomChargeService.ToLong(r("Overdue")))
        ' An empty result gives a different message for a blank search (after trimming) than for
        ' one with no match. Otherwise the usage hint is shown, with the overdue count added only
        ' when it is above zero.
        StatusLabel.Text = If(table.Rows.Count = 0,
               If(SearchText.Text.Trim() = "", "لا مرضى مقيمون الآن في " & scope & ".", "لا نتيجة للبحث في " & scope & "."),
               "نقرتان على المريض تفتحان ملف دخوله؛ «إثبات الخروج» (F6) يغلق الملف ثم فاتورة الإيواء." &
               If(overdue > 0, "  توجد " & overdue.ToString(CultureInfo.CurrentCulture) & " جرعة متأخرة في " & scope & ".", ""))
    End Sub

    Private Sub BindRooms()
        Dim table As DataTable = AdmissionRoomChargeService.ReadRooms(Cs())
        ' FreeBeds is computed on the client, not returned by the query.
        table.Columns.Add("FreeBeds", GetType(Integer))

        Dim beds As Integer = 0, free As Integer = 0
        For Each row As DataRow In table.Rows
            Dim total As Integer = CInt(AdmissionRoomChargeService.ToLong(row("Beds")))
            Dim occupied As Integer = CInt(AdmissionRoomChargeService.ToLong(row("Occupied")))
            ' Clamped at zero, so a room with 4 beds and 5 occupied shows 0 free, not -1. The
            ' totals use the clamped value too: rooms (4 beds, 3 occupied) and (2, 2) give 6 beds
            ' and 1 free.
            row("FreeBeds") = Math.Max(0, total - occupied)
            beds += total
            free += Math.Max(0, total - occupied)
        Next

        Dim previous As DataTable = TryCast(RoomsGrid.DataSource, DataTable)
        RoomsGrid.DataSource = table
        previous?.Dispose()
        TabRooms.Text = "الغرف والأسرّة (" & table.Rows.Count.ToString(CultureInfo.CurrentCulture) & ")"

        ' The patient total comes from the department summary row (EiadaNo 0) and is 0 when that
        ' row is absent or departments are not bound.
        Dim summaryRow = TryCast(DepartmentsGrid.DataSource, DataTable)?.AsEnumerable().FirstOrDefault(Function(r) AdmissionRoomChargeService.ToLong(r("EiadaNo")) = 0L)
        Dim patients As Long = If(summaryRow Is Nothing, 0L, AdmissionRoomChargeService.ToLong(summaryRow("Patients")))
        SummaryLabel.Text = "المقيمون الآن: " & patients.ToString(CultureInfo.CurrentCulture) & "    |    الأسرّة: " & beds.ToString(CultureInfo.CurrentCulture) & "    |    الشاغرة: " & free.ToString(CultureInfo.CurrentCulture)
    End Sub

    Private Function DepartmentName() As String
        Dim row = DepartmentsView.GetFocusedDataRow()
        ' With no focused department, a generic word for department is used in messages.
        Return If(row Is Nothing, "القسم", AdmissionRoomChargeService.ToText(row("EiadaName")))
    End Function

    Private Function SelectedEnterNo() As Long
        Dim row = AdmissionsView.GetFocusedDataRow()
        Return If(row Is Nothing, 0L, AdmissionRoomChargeService.ToLong(row("EnterNo")))
    End Function

    ''' <summary>
    ''' Linear scan over row handles that focuses the first row whose field converts to the value.
    ''' With no match it falls back to the top row, or leaves focus alone when the view is empty.
    ''' </summary>
    Private Shared Sub FocusRow(view As GridView, field As String, value As Long)
        For rowHandle As Integer = 0 To view.RowCount - 1
            If AdmissionRoomChargeService.ToLong(view.GetRowCellValue(rowHandle, field)) = value Then
                view.FocusedRowHandle = rowHandle
                Return
            End If
        Next
        If view.RowCount > 0 Then view.FocusedRowHandle = 0
    End Sub

    Private Sub DepartmentChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles DepartmentsView.FocusedRowChanged
        ' Only user-driven changes to a different department reload admissions; refocusing the
        ' same department or focus set by rebinding does nothing.
        If loading OrElse Not ready Then Return
        Dim row = DepartmentsView.GetFocusedDataRow()
        If row Is Nothing Then Return
        Dim eiada As Long = AdmissionRoomChargeService.ToLong(row("EiadaNo"))
        If eiada = selectedEiada Then Return
        selectedEiada = eiada
        ReloadAdmissions()
    End Sub

    Private Sub ReloadAdmissions()
        ' Only admissions are rebound; department counts and rooms stay as they were until the
        ' next full refresh.
        loading = True
        Try
            BindAdmissions()
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmAdmissionBoard.ReloadAdmissions", "تعذر تحميل المرضى: " & ex.Message)
        Finally
            loading = False
        End Try
    End Sub

    ' Search is debounced so every keystroke does not reload the whole board.
    Private Sub SearchChanged(sender As Object, e As EventArgs) Handles SearchText.EditValueChanged
        SearchDelay.Stop()
        ' Restarting the timer on each change means Tick fires only once typing pauses for the
        ' timer's interval.
        SearchDelay.Start()
    End Sub

    Private Sub SearchTick(sender As Object, e As EventArgs) Handles SearchDelay.Tick
        ' Stopped first so one pause triggers exactly one reload.
        SearchDelay.Stop()
        ' A tick that arrives during a load is dropped; the text stays in the box and the next
        ' reload uses it.
        If Not ready OrElse loading Then Return
        ReloadAdmissions()
    End Sub

    Private Sub SearchButton(sender As Object, e As ButtonPressedEventArgs) Handles SearchText.ButtonClick
        ' Clearing the text raises EditValueChanged and starts the timer; the Stop below cancels
        ' that, and the reload runs at once instead.
        If e.Button.Kind = ButtonPredefines.Delete Then SearchText.Text = ""
        SearchDelay.Stop()
        If Not ready OrElse loading Then Return
        ReloadAdmissions()
    End Sub

    Private Sub OverdueStyle(sender As Object, e As RowCellStyleEventArgs) Handles AdmissionsView.RowCellStyle
        ' Only the overdue column is highlighted, and only when its count is above zero.
        If e.Column Is A_Overdue AndAlso AdmissionRoomChargeService.ToLong(AdmissionsView.GetRowCellValue(e.RowHandle, "Overdue")) > 0 Then
            e.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.Critical
            e.Appearance.FontStyleDelta = FontStyle.Bold
        End If
    End Sub

    Private Sub AllRowStyle(sender As Object, e As RowStyleEventArgs) Handles DepartmentsView.RowStyle
        ' Negative handles are not data rows and are skipped; the all-departments summary row is
        ' bolded.
        If e.RowHandle >= 0 AndAlso AdmissionRoomChargeService.ToLong(DepartmentsView.GetRowCellValue(e.RowHandle, "EiadaNo")) = 0L Then e.Appearance.FontStyleDelta = FontStyle.Bold
    End Sub

    Private Sub FreeStyle(sender As Object, e As RowCellStyleEventArgs) Handles RoomsView.RowCellStyle
        ' Rooms with no free bed are greyed in the free-beds column only.
        If e.Column Is R_Free AndAlso AdmissionRoomChargeService.ToLong(RoomsView.GetRowCellValue(e.RowHandle, "FreeBeds")) = 0L Then
            e.Appearance.ForeColor = DevExpress.LookAndFeel.DXSkinColors.ForeColors.DisabledText
        End If
    End Sub

    ' === Selected admission commands =====================================================

    Private Function RequireAdmission() As Long
        Dim enterNo As Long = SelectedEnterNo()
        ' Returns 0 with a hint in the status label when nothing is focused; callers act only on a
        ' value above zero.
        If enterNo <= 0L Then StatusLabel.Text = "اختر المريض من قائمة المرضى المقيمين أولًا."
        Return enterNo
    End Function

    Private Function RequirePermission(column As String, action As String) As Boolean
        If HospitalAdmissionUi.HasPermission(column) Then Return True
        ' Shows a warning and returns False when the user lacks the named permission column.
        XtraMessageBox.Show(Me, "عـذراً... لـيـس لـديـك صلاحية " & action & ".", "لوحة الإيواء", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return False
    End Function

    ' Opens an admission file: from a selected row when enterNo > 0, or a brand new entry with 0.
    Private Sub OpenAdmission(enterNo As Long)
        If Not RequirePermission("BarHospitalFileEnter", "ملف الدخول") Then Return
        Using screen As New FrmSickEwa
            screen.SelectedEnterNo = enterNo
            ' A new admission starts in the current department, or 0 when all departments are
            ' shown.
            If enterNo = 0L Then screen.InitialEiadaNo = selectedEiada
            VelratoFormPlacement.CenterOnOwner(screen, Me, True)
            screen.ShowDialog(Me)
        End Using
        ' Refreshes however the dialog was closed, since it may have changed admissions or beds.
        RefreshAll()
    End Sub

    Private Sub NewAdmissionClicked(sender As Object, e As EventArgs) Handles BtnNewAdmission.Click
        OpenAdmission(0L)
    End Sub

    Private Sub OpenFileClicked(sender As Object, e As EventArgs) Handles BtnOpenFile.Click
        Dim enterNo As Long = RequireAdmission()
        If enterNo > 0L Then OpenAdmission(enterNo)
    End Sub

    Private Sub AdmissionDoubleClick(sender As Object, e As EventArgs) Handles AdmissionsView.DoubleClick
        ' DoubleClick also fires on headers and empty space; the hit test limits opening to actual
        ' rows.
        Dim hit As GridHitInfo = AdmissionsView.CalcHitInfo(AdmissionsGrid.PointToClient(MousePosition))
        If Not (hit.InRow OrElse hit.InRowCell) Then Return
        Dim enterNo As Long = RequireAdmission()
        If enterNo > 0L Then OpenAdmission(enterNo)
    End Sub

    Private Sub AdmissionKeyDown(sender As Object, e As KeyEventArgs) Handles AdmissionsView.KeyDown
        If e.KeyCode <> Keys.Enter Then Return
        ' Marked handled so the grid does not also act on Enter.
        e.Handled = True
        Dim enterNo As Long = RequireAdmission()
        If enterNo > 0L Then OpenAdmission(enterNo)
    End Sub

    ' Moves the selected admission to a free bed of another room (or a sibling bed of the same room).
    Private Sub MoveBedClicked(sender As Object, e As EventArgs) Handles BtnMoveBed.Click
        Dim enterNo As Long = RequireAdmission()
        If enterNo <= 0L OrElse Not RequirePermission("BarHospitalFileEnter", "تعديل ملف الدخول") Then Return
        ' Patient name is read before any dialog so messages can name the patient.
        Dim sick As String = AdmissionRoomChargeService.ToText(AdmissionsView.GetFocusedRowCellValue("SickName"))

        Dim newRoom As Long, newRoomName As String, newRoomNo As String
        Using pick As New FrmHospitalRoom
            pick.PickerMode = True
            pick.MinimizeBox = False
            pick.ShowDialog(Me)
            newRoom = AdmissionRoomChargeService.ToLong(pick.ReturnedRoomID)
            newRoomName = AdmissionRoomChargeService.ToText(pick.ReturnedRoomName)
            newRoomNo = AdmissionRoomChargeService.ToText(pick.ReturnedRoomNo)
        End Using
        ' A picker closed without a choice returns no room ID, which ends the move.
        If newRoom <= 0L Then Return

        Dim freeBeds As List(Of String) = AdmissionRoomChargeService.ReadFreeBeds(Cs(), newRoom, enterNo)
        If freeBeds.Count = 0 Then
            XtraMessageBox.Show(Me, "كل أسرّة «" & newRoomName & "» مشغولة الآن؛ اختر غرفة أخرى.", "نقل سرير", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim bedNo As String
        Using beds As New ComboBoxEdit
            beds.RightToLeft = RightToLeft.Yes
            ' The text editor is disabled, so only a listed free bed can be chosen; the first free
            ' bed is preselected.
            beds.Properties.TextEditStyle = TextEditStyles.DisableTextEditor
            beds.Properties.Items.AddRange(freeBeds.ToArray())
            bedNo = AdmissionRoomChargeService.ToText(XtraInputBox.Show(New XtraInputBoxArgs() With {.Caption = "نقل سرير", .Prompt = "السرير الشاغر في «" & newRoomName & "» للمريض " & sick & " :", .DefaultResponse = freeBeds(0), .Editor = beds}))
        End Using
        ' An empty answer, such as a cancelled prompt, ends the move with nothing changed.
        If bedNo = "" Then Return

        ' MoveBed returns error text, or an empty string on success.
        Dim [error] As String = AdmissionRoomChargeService.MoveBed(Cs(), enterNo, newRoom, newRoomNo, bedNo, MedicalClinicalSql.UserNo())
        If [error] <> "" Then
            XtraMessageBox.Show(Me, [error], "نقل سرير", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        ' A failure writing history is ignored so a completed move still refreshes the board.
        Try
            SetUserHistory(0L, enterNo, "نقل سرير", "نقل ملف الدخول رقم [ " & enterNo & " ] إلى " & newRoomName & " - " & bedNo & " عند الساعة: " & Now & " ")
        Catch
        End Try
        RefreshAll()
        ' Set after RefreshAll because BindAdmissions overwrites the status label.
        StatusLabel.Text = "نُقل " & sick & " إلى " & newRoomName & " - " & bedNo & "."
    End Sub

    Private Sub DischargeClicked(sender As Object, e As EventArgs) Handles BtnDischarge.Click
        Dim enterNo As Long = RequireAdmission()
        If enterNo <= 0L OrElse Not RequirePermission("BarHospitalFileEnter", "إثبات الخروج") Then Return

        Dim previousDays As Integer, chargeDays As Integer, chargePrice As Decimal
        Using dialog As New FrmAdmissionDischarge
            dialog.EnterNo = enterNo
            ' Returning inside Using disposes the dialog; discharge continues only when it reports
            ' OK and a confirmed discharge.
            If dialog.ShowDialog(Me) <> DialogResult.OK OrElse Not dialog.Discharged Then Return
            previousDays = dialog.PreviousDays
            chargeDays = dialog.ChargeDays
            chargePrice = dialog.ChargePrice
        End Using

        ' Uses the day and price values copied out before the dialog was disposed.
        HospitalAdmissionUi.AfterDischarge(Me, enterNo, previousDays, chargeDays, chargePrice)
        RefreshAll()
    End Sub

    Private Sub DoctorFollowUpClicked(sender As Object, e As EventArgs) Handles BtnDoctorFollowUp.Click
        Dim enterNo As Long = RequireAdmission()
        If enterNo > 0L Then HospitalAdmissionUi.OpenDoctorFollowUp(Me, enterNo)
    End Sub

    Private Sub NursingClicked(sender As Object, e As EventArgs) Handles BtnNursing.Click
        If Not RequirePermission("BarHospitalNursing", "محطة التمريض") Then Return
        ' Opened modeless with the current department and admission; owned by this form's owner
        ' when there is one, otherwise by this form.
        Dim nursing As New FrmNursingStation With {.InitialEiadaNo = selectedEiada, .InitialEnterNo = SelectedEnterNo()}
        nursing.Show(If(Owner, CType(Me, IWin32Window)))
    End Sub

    ' === Print ===========================================================================

    Private Sub PrintClicked(sender As Object, e As EventArgs) Handles BtnPrint.Click
        ' Prints the rooms grid when its tab is selected and the admissions grid for any other
        ' tab.
        Dim grid As GridControl = If(Tabs.SelectedTabPage Is TabRooms, RoomsGrid, AdmissionsGrid)
        ' This caption goes only into the history entry; the timestamp uses invariant formatting.
        Dim docCaption As String = (If(Tabs.SelectedTabPage Is TabRooms, "الغرف والأسرّة", "المرضى المقيمون — " & If(selectedEiada = 0L, "كل الأقسام", DepartmentName()))) & " — " & DateTime.Now.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)
        Try
            Dim ps As New DevExpress.XtraPrinting.PrintingSystem()
            Dim pcl As New DevExpress.XtraPrinting.PrintableComponentLink(ps)
            ps.Links.Add(pcl)
            pcl.Component = grid
            SilaGridPrint.PrepareRightToLeft(pcl)
            pcl.RightToLeftLayout = True
            Dim showRooms As Boolean = Tabs.SelectedTabPage Is TabRooms
            Dim info As New VelratoReportFrameInfo With {
                .Title = If(showRooms, "الغرف والأسرّة", "المرضى المقيمون"),
                .PrintedBy = Convert.ToString(TelvaBexModule.UserCaption),
                .PrintedAt = Now
            }
            ' The department filter is added only for the admissions printout.
            If Not showRooms Then info.AddFilter("القسم", If(selectedEiada = 0L, "كل الأقسام", DepartmentName()))
            info.AddGridFilter(grid)
            VelratoReportFrame.Apply(pcl, info)
            ps.ExportOptions.PrintPreview.DefaultFileName = "الإيواء"
            pcl.CreateDocument()
            Using print As New FrmReport
                print.docViewer.DocumentSource = pcl
                print.docViewer.Refresh()
                print.DocumentTitel = "الإيواء"
                print.ShowDialog(Me)
            End Using
            ' Logged after the preview closes and inside Try, so a logging failure is reported
            ' like a print failure.
            SetUserHistory(0, 0, "طباعة لوحة الإيواء", "طباعة " & docCaption & " عند الساعة: " & Now & " ")
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmAdmissionBoard.PrintClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub RefreshClicked(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        RefreshAll()
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Select Case keyData
            ' Shortcuts go through PerformClick so the same permission checks apply; F5 refreshes
            ' directly and Escape closes the form.
            Case Keys.F1 : BtnNewAdmission.PerformClick() : Return True
            Case Keys.F5 : RefreshAll() : Return True
            Case Keys.F6 : BtnDischarge.PerformClick() : Return True
            Case Keys.F9
                If BtnDoctorFollowUp.Visible Then BtnDoctorFollowUp.PerformClick()
                Return True
            Case Keys.F12 : BtnPrint.PerformClick() : Return True
            Case Keys.Escape : Close() : Return True
            Case Else : Return MyBase.ProcessCmdKey(msg, keyData)
        End Select
    End Function

End Class
