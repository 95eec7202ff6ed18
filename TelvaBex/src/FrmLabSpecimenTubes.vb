' Lets the user group a lab request's tests into specimen tubes and act on those tubes through
' LabResultService and LabResultPrinting. On Shown the form checks RequestContext, fills the
' header and calls LoadData, which reloads both tables from the service, restores the test
' selection and focuses a tube. Each write handler checks its button's Enabled flag, calls the
' service, sets Changed and reloads with a tube to focus, so the grids show the stored state after
' every write. UpdateCommands works out the command buttons' Enabled states from the selected
' tests and the focused tube. The loading flag stops grid events from calling UpdateCommands while
' LoadData is rebuilding.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.Utils

''' <summary>
''' Specimen tubes of a lab request: selecting tests and carrying out the
''' requested tube actions (create, link, unlink, print, reject). The screen
''' shows the request's tests in the upper grid (with a Selected checkbox)
''' and the request's tubes in the lower grid; the commands act on the
''' selected tests and on the tube focused in the tube grid.
''' </summary>
Public Class FrmLabSpecimenTubes

    ''' <summary>Shared request context; set by the caller before showing.</summary>
    Public Property RequestContext As MedicalServiceContext
    ''' <summary>Tests to select as soon as the screen opens.</summary>
    Public ReadOnly Property Preselected As New List(Of Guid)

    ''' <summary>
    ''' Tube to focus after the screen loads. The caller sets it before showing;
    ''' it is session-only and is not persisted.
    ''' </summary>
    Public Property PreferredSpecimenId As Long

    ''' <summary>True when this instance made at least one write; read by the caller after ShowDialog.</summary>
    Public Property Changed As Boolean

    Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Test rows with a Selected flag plus MedicalServiceID, Status, SpecimenID and HasResult as
    ''' read below; LoadData replaces the whole table on each reload.
    ''' </summary>
    Private Tests As DataTable
    ''' <summary>
    ''' Tube rows keyed by IDNumber; a SpecimenStatus of Rejected takes a tube out of ActiveTubes
    ''' and disables the commands that act on the focused tube.
    ''' </summary>
    Private Tubes As DataTable
    ''' <summary>
    ''' True while LoadData swaps data sources and moves focus, so SelectionChanged skips the
    ''' UpdateCommands calls those grid events would trigger; LoadData calls UpdateCommands once at
    ''' the end instead.
    ''' </summary>
    Private loading As Boolean
    ''' <summary>
    ''' Passed as the acting user to every service and printing call in this form.
    ''' </summary>
    Private ReadOnly Property CurrentUser As Long
        Get
            Return MedicalClinicalSql.UserNo
        End Get
    End Property

    ''' <summary>
    ''' A missing RequestContext is raised as an exception so the same catch shows it in the status
    ''' label. When tests were preselected, the hint names the only non-rejected tube if there is
    ''' exactly one; otherwise it tells the user to pick a tube in the lower grid.
    ''' </summary>
    Private Sub TubesShown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            If RequestContext Is Nothing Then
                Throw New InvalidOperationException("اختر طلب مختبر محفوظًا.")
            End If
            HeaderLabel.Text = RequestContext.SickName & " | ملف: " & RequestContext.SickNo.ToString(CultureInfo.CurrentCulture) & " | طلب: " & RequestContext.FatoraID.ToString(CultureInfo.CurrentCulture) & " | " & RequestContext.EiadaName
            ' A PreferredSpecimenId of zero or less means no preference, and LoadData then focuses
            ' the last active tube.
            LoadData(PreferredSpecimenId)
            If Preselected.Count > 0 Then
                Dim activeRows As List(Of DataRow) = ActiveTubes()
                SetGuidance(If(activeRows.Count = 1, "التحاليل المحددة بلا أنبوب: أضفها إلى الأنبوب " & Convert.ToString(activeRows(0)("SampleCode"), CultureInfo.InvariantCulture) & " إن كانت في العينة نفسها، أو أنشئ لها أنبوبًا جديدًا.", "التحاليل المحددة بلا أنبوب: اختر أنبوبًا من الجدول السفلي ثم «إضافة إلى الأنبوب»، أو أنشئ أنبوبًا جديدًا."), False)
            End If
        Catch ex As Exception
            SetGuidance("تعذر فتح أنابيب الطلب: " & ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds both grids and keeps the selection across reloads. On the first call Tests is
    ''' Nothing, so Preselected seeds the selection; later calls carry over the IDs that were ticked
    ''' before the reload. IDs that no longer appear in the new table are dropped.
    ''' </summary>
    Private Sub LoadData(focusSpecimen As Long)
        loading = True
        Try
            Dim keep As List(Of Guid)
            If Tests IsNot Nothing Then
                keep = Tests.AsEnumerable().Where(Function(row) CBool(row("Selected"))).Select(Function(row) DirectCast(row("MedicalServiceID"), Guid)).ToList()
            Else
                keep = New List(Of Guid)(Preselected)
            End If
            Tests = LabResultService.ReadRequestTubeTests(RequestContext, CurrentUser)
            For Each testRow As DataRow In Tests.Rows
                ' A Completed test is never left selected, whatever was kept; this matches
                ' TestsShowingEditor, which blocks ticking such tests.
                testRow("Selected") = keep.Contains(DirectCast(testRow("MedicalServiceID"), Guid)) AndAlso Convert.ToString(testRow("Status"), CultureInfo.InvariantCulture) <> "Completed"
            Next
            ' Accepts the Selected values just written so the fresh table starts with no pending
            ' row changes.
            Tests.AcceptChanges()
            TestsGrid.DataSource = Tests
            Tubes = LabResultService.ReadRequestSpecimens(RequestContext, CurrentUser)
            For Each tubeRow As DataRow In Tubes.Rows
                ' CollectedAt is read as UTC and shown in local time. For example, 08:00 stored
                ' becomes 11:00 on a machine at UTC+3.
                If Not tubeRow.IsNull("CollectedAt") Then
                    tubeRow("CollectedAt") = DateTime.SpecifyKind(CDate(tubeRow("CollectedAt")), DateTimeKind.Utc).ToLocalTime()
                End If
            Next
            Tubes.AcceptChanges()
            TubesGrid.DataSource = Tubes
            ' With no preference the fallback is the last row of ActiveTubes in table order. With
            ' tubes 5 (Rejected), 7 and 9, tube 9 is focused; with no active tubes, target stays
            ' 0.
            Dim target As Long = If(focusSpecimen > 0L, focusSpecimen, 0L)
            If target = 0L Then
                Dim activeRows As List(Of DataRow) = ActiveTubes()
                If activeRows.Count > 0 Then
                    target = Convert.ToInt64(activeRows(activeRows.Count - 1)("IDNumber"), CultureInfo.InvariantCulture)
                End If
            End If
            ' Matches by IDNumber in the view's current row order; if nothing matches, focus stays
            ' where the grid put it.
            For rowIndex As Integer = 0 To TubesView.DataRowCount - 1
                Dim candidate As DataRow = TubesView.GetDataRow(rowIndex)
                If candidate IsNot Nothing AndAlso Convert.ToInt64(candidate("IDNumber"), CultureInfo.InvariantCulture) = target Then
                    TubesView.FocusedRowHandle = rowIndex
                    Exit For
                End If
            Next
        Finally
            ' Reset in Finally so a failing service read does not leave grid events suppressed for
            ' the rest of the session.
            loading = False
        End Try
        UpdateCommands()
    End Sub

    ''' <summary>
    ''' Non-rejected tubes in table order; empty before the first load.
    ''' </summary>
    Private Function ActiveTubes() As List(Of DataRow)
        If Tubes Is Nothing Then
            Return New List(Of DataRow)()
        End If
        Return Tubes.AsEnumerable().Where(Function(row) Convert.ToString(row("SpecimenStatus"), CultureInfo.InvariantCulture) <> "Rejected").ToList()
    End Function

    ''' <summary>
    ''' Closes and posts any open checkbox editor first, so a tick still being edited is counted in
    ''' the result.
    ''' </summary>
    Private Function SelectedTests() As List(Of DataRow)
        If Tests Is Nothing Then
            Return New List(Of DataRow)()
        End If
        TestsView.CloseEditor()
        TestsView.UpdateCurrentRow()
        Return Tests.AsEnumerable().Where(Function(row) CBool(row("Selected"))).ToList()
    End Function

    Private Function FocusedTube() As DataRow
        Return TubesView.GetFocusedDataRow()
    End Function

    ''' <summary>
    ''' New tube and add-to-tube require every selected test to have no tube and not be Completed.
    ''' For example, selecting 3 tests where one has SpecimenID 12 gives untubed.Count 2 against
    ''' chosen.Count 3, which disables both. Remove needs exactly one selected test that has a tube
    ''' and no result. Reject also needs the tube to have no published result.
    ''' </summary>
    Private Sub UpdateCommands()
        Dim chosen As List(Of DataRow) = SelectedTests()
        Dim tube As DataRow = FocusedTube()
        ' Empty strings stand for no focused tube, and an empty status is not Rejected, so each
        ' rule below also tests tube IsNot Nothing.
        Dim tubeStatus As String = If(tube Is Nothing, "", Convert.ToString(tube("SpecimenStatus"), CultureInfo.InvariantCulture))
        Dim tubeCode As String = If(tube Is Nothing, "", Convert.ToString(tube("SampleCode"), CultureInfo.InvariantCulture))
        Dim untubed As List(Of DataRow) = chosen.Where(Function(row) Convert.ToInt64(row("SpecimenID"), CultureInfo.InvariantCulture) = 0L AndAlso Convert.ToString(row("Status"), CultureInfo.InvariantCulture) <> "Completed").ToList()
        BtnNewTube.Enabled = chosen.Count > 0 AndAlso untubed.Count = chosen.Count
        BtnAddToTube.Enabled = tube IsNot Nothing AndAlso tubeStatus <> "Rejected" AndAlso chosen.Count > 0 AndAlso untubed.Count = chosen.Count
        BtnAddToTube.Text = If(tube IsNot Nothing AndAlso tubeStatus <> "Rejected", "إضافة إلى " & tubeCode, "إضافة إلى الأنبوب")
        BtnRemoveFromTube.Enabled = chosen.Count = 1 AndAlso Convert.ToInt64(chosen(0)("SpecimenID"), CultureInfo.InvariantCulture) > 0L AndAlso Not CBool(chosen(0)("HasResult"))
        BtnPrintLabel.Enabled = tube IsNot Nothing AndAlso tubeStatus <> "Rejected"
        ' Looks at all tests, not just the selected ones: one untubed, unfinished test anywhere is
        ' enough.
        BtnAutoTubes.Enabled = Tests IsNot Nothing AndAlso Tests.AsEnumerable().Any(Function(row) Convert.ToInt64(row("SpecimenID"), CultureInfo.InvariantCulture) = 0L AndAlso Convert.ToString(row("Status"), CultureInfo.InvariantCulture) <> "Completed")
        BtnPrintAll.Enabled = ActiveTubes().Count > 0
        BtnRejectTube.Enabled = tube IsNot Nothing AndAlso tubeStatus <> "Rejected" AndAlso Not CBool(tube("HasPublished"))
    End Sub

    Private Sub SetGuidance(message As String, isError As Boolean)
        SilaLabChrome.SetGuidance(StatusLabel, message, If(isError, LabGuidanceKind.Danger, LabGuidanceKind.Neutral))
    End Sub

    ''' <summary>
    ''' Scales the four right-hand buttons by comparing the reject button's height with 41 pixels;
    ''' the factor never drops below 1. Below 1180 times the factor, the buttons show only an icon
    ''' at 51 scaled pixels; otherwise they show AccessibleName at the numeric width held in Tag.
    ''' For example, a height of 62 gives a factor of about 1.51, a threshold of 1784 and a compact
    ''' width of 77.
    ''' </summary>
    Friend Sub ArrangeCommands() Handles Me.Resize
        ' Resize can fire before the designer has created the buttons.
        If BtnRejectTube Is Nothing Then
            Return
        End If
        Dim factor As Double = Math.Max(1.0, BtnRejectTube.Height / 41.0)
        Dim compact As Boolean = ClientSize.Width < CInt(1180.0 * factor)
        For Each commandButton In {BtnRemoveFromTube, BtnPrintLabel, BtnPrintAll, BtnRejectTube}
            commandButton.Text = If(compact, "", commandButton.AccessibleName)
            commandButton.Width = CInt(If(compact, 51, CInt(commandButton.Tag)) * factor)
            commandButton.ImageOptions.Location = If(compact, ImageLocation.MiddleLeft, ImageLocation.MiddleRight)
        Next
    End Sub

    ''' <summary>
    ''' Covers both a tick in the tests grid and a focus move in the tubes grid.
    ''' </summary>
    Private Sub SelectionChanged(sender As Object, e As EventArgs) Handles TestsView.CellValueChanged, TubesView.FocusedRowChanged
        If Not loading Then
            UpdateCommands()
        End If
    End Sub

    ''' <summary>
    ''' Posts the checkbox value at once, so the buttons react on the click itself and not only when
    ''' the cell loses focus.
    ''' </summary>
    Private Sub SelectedEditing(sender As Object, e As EventArgs) Handles RepoSelected.EditValueChanged
        TestsView.PostEditor()
        UpdateCommands()
    End Sub

    ''' <summary>
    ''' Only the Selected column can be edited, and never on a Completed test or when no row is
    ''' focused.
    ''' </summary>
    Private Sub TestsShowingEditor(sender As Object, e As CancelEventArgs) Handles TestsView.ShowingEditor
        Dim row As DataRow = TestsView.GetFocusedDataRow()
        e.Cancel = TestsView.FocusedColumn IsNot ColSelected OrElse row Is Nothing OrElse Convert.ToString(row("Status"), CultureInfo.InvariantCulture) = "Completed"
    End Sub

    ''' <summary>
    ''' Shared by both views, which tell columns apart by reference. Test statuses other than the
    ''' three listed keep their raw text, and an empty tube code on a test row shows a no-tube
    ''' label.
    ''' </summary>
    Private Sub DisplayText(sender As Object, e As CustomColumnDisplayTextEventArgs) Handles TestsView.CustomColumnDisplayText, TubesView.CustomColumnDisplayText
        If e.Column Is ColTestStatus Then
            Select Case Convert.ToString(e.Value, CultureInfo.InvariantCulture)
                Case "Pending", "InProgress"
                    e.DisplayText = "تحت الإجراء"
                Case "Completed"
                    e.DisplayText = "محفوظ"
            End Select
        ElseIf e.Column Is ColTestTubeStatus OrElse e.Column Is ColTubeStatus Then
            e.DisplayText = SpecimenStatusText(Convert.ToString(e.Value, CultureInfo.InvariantCulture))
        ElseIf e.Column Is ColTestTube AndAlso Convert.ToString(e.Value, CultureInfo.InvariantCulture).Length = 0 Then
            e.DisplayText = "بلا أنبوب"
        End If
    End Sub

    ''' <summary>
    ''' Registered, Collected and Received share one label; any other value, including an empty one,
    ''' displays as blank.
    ''' </summary>
    Friend Shared Function SpecimenStatusText(status As String) As String
        Select Case status
            Case "Registered", "Collected", "Received"
                Return "مسجلة"
            Case "Rejected"
                Return "مرفوضة"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Tubes are tinted with the danger colour when Rejected. Tests are tinted with the warning
    ''' colour when they have no tube and are not Completed, which is the same condition that lets
    ''' them go into a new tube. Non-data rows are skipped.
    ''' </summary>
    Private Sub TubeRowStyle(sender As Object, e As RowStyleEventArgs) Handles TestsView.RowStyle, TubesView.RowStyle
        Dim view As GridView = DirectCast(sender, GridView)
        If Not view.IsDataRow(e.RowHandle) Then
            Return
        End If
        Dim row As DataRow = view.GetDataRow(e.RowHandle)
        If row Is Nothing Then
            Return
        End If
        Dim tint As Color = Color.Empty
        If view Is TubesView Then
            If Convert.ToString(row("SpecimenStatus"), CultureInfo.InvariantCulture) = "Rejected" Then
                tint = FrmLabWorklist.RowTint(VelratoWorkspaceThemeHelper.DangerColor)
            End If
        ElseIf Convert.ToInt64(row("SpecimenID"), CultureInfo.InvariantCulture) <= 0L AndAlso Convert.ToString(row("Status"), CultureInfo.InvariantCulture) <> "Completed" Then
            tint = FrmLabWorklist.RowTint(VelratoWorkspaceThemeHelper.WarningColor)
        End If
        SilaLabChrome.ApplyStateRowStyle(view, e, tint)
    End Sub

    Private Function ChosenIds() As List(Of Guid)
        Return SelectedTests().Select(Function(row) DirectCast(row("MedicalServiceID"), Guid)).ToList()
    End Function

    ''' <summary>
    ''' The Enabled check repeats the UpdateCommands rule, so the handler does nothing unless that
    ''' rule allowed it. The selection is cleared before the reload so LoadData does not re-tick the
    ''' tests just tubed, and the new tube is focused.
    ''' </summary>
    Private Sub NewTubeClicked(sender As Object, e As EventArgs) Handles BtnNewTube.Click
        If Not BtnNewTube.Enabled Then
            Return
        End If
        Try
            Dim created As LabSpecimenRecord = LabResultService.CreateSpecimen(RequestContext, ChosenIds(), CurrentUser)
            Changed = True
            ClearSelection()
            LoadData(created.IDNumber)
            SetGuidance("الأنبوب " & created.SampleCode & " مسجل للتحاليل المحددة؛ اطبع ملصقه والصقه ثم اكتب على الجهاز الرقم " & created.DailyCode & " أو امسح الباركود.", False)
            ' The preview runs after the write and the reload. If it fails, the same catch reports
            ' it while Changed is already True.
            LabResultPrinting.PreviewSpecimen(RequestContext.ConnectionString, created.IDNumber, CurrentUser, Me)
        Catch ex As Exception
            SetGuidance(ex.Message, True)
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabSpecimenTubes.NewTubeClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Links the selected tests to the focused tube, clears the selection and reloads with that
    ''' tube still focused.
    ''' </summary>
    Private Sub AddToTubeClicked(sender As Object, e As EventArgs) Handles BtnAddToTube.Click
        If Not BtnAddToTube.Enabled Then
            Return
        End If
        Dim tube As DataRow = FocusedTube()
        If tube Is Nothing Then
            Return
        End If
        Try
            Dim specimenId As Long = Convert.ToInt64(tube("IDNumber"), CultureInfo.InvariantCulture)
            Dim linked As LabSpecimenRecord = LabResultService.LinkServicesToSpecimen(RequestContext, specimenId, ChosenIds(), CurrentUser)
            Changed = True
            ClearSelection()
            LoadData(specimenId)
            SetGuidance("أُضيفت التحاليل إلى الأنبوب " & linked.SampleCode & "؛ نتائج الجهاز لهذا الرقم تصل إليها الآن.", False)
        Catch ex As Exception
            SetGuidance(ex.Message, True)
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabSpecimenTubes.AddToTubeClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' A blank or cancelled reason stops the action before any service call. ClearSelection is not
    ''' called, so after the reload the same test stays ticked, now without a tube, ready for
    ''' add-to-tube or new tube.
    ''' </summary>
    Private Sub RemoveFromTubeClicked(sender As Object, e As EventArgs) Handles BtnRemoveFromTube.Click
        If Not BtnRemoveFromTube.Enabled Then
            Return
        End If
        Dim chosen As List(Of DataRow) = SelectedTests()
        If chosen.Count <> 1 Then
            Return
        End If
        Dim reason As String = XtraInputBox.Show("سبب إخراج التحليل من أنبوبه", "أنابيب الطلب", String.Empty)
        If String.IsNullOrWhiteSpace(reason) Then
            Return
        End If
        Try
            Dim specimenId As Long = Convert.ToInt64(chosen(0)("SpecimenID"), CultureInfo.InvariantCulture)
            LabResultService.UnlinkServiceFromSpecimen(RequestContext, specimenId, DirectCast(chosen(0)("MedicalServiceID"), Guid), reason, CurrentUser)
            Changed = True
            LoadData(specimenId)
            SetGuidance("أُخرج التحليل من الأنبوب؛ أضفه إلى أنبوب آخر أو أنشئ له أنبوبًا جديدًا.", False)
        Catch ex As Exception
            SetGuidance(ex.Message, True)
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabSpecimenTubes.RemoveFromTubeClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Creates tubes for all untubed tests of the request, not only the selected ones. Focus goes
    ''' to the last created tube, or to the fallback when none were created. Labels are printed only
    ''' for the tubes created by this call.
    ''' </summary>
    Private Sub AutoTubesClicked(sender As Object, e As EventArgs) Handles BtnAutoTubes.Click
        If Not BtnAutoTubes.Enabled Then
            Return
        End If
        Try
            Dim created As List(Of LabSpecimenRecord) = LabResultService.EnsureRequestTubes(RequestContext, CurrentUser, True)
            Changed = True
            ClearSelection()
            LoadData(If(created.Count > 0, created(created.Count - 1).IDNumber, 0L))
            SetGuidance("سُجّلت الأنابيب حسب أنواعها (" & created.Count.ToString(CultureInfo.CurrentCulture) & ")؛ اطبع الملصقات والصقها ثم اكتب على الجهاز رقم كل أنبوب أو امسح باركوده.", False)
            LabResultPrinting.PrintSpecimenLabels(RequestContext.ConnectionString, created.Select(Function(tube) tube.IDNumber).ToList(), CurrentUser, Me, False)
        Catch ex As Exception
            SetGuidance(ex.Message, True)
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabSpecimenTubes.AutoTubesClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Makes no write and no reload; print errors go only to the status label, without the error
    ''' dialog.
    ''' </summary>
    Private Sub PrintAllClicked(sender As Object, e As EventArgs) Handles BtnPrintAll.Click
        If Not BtnPrintAll.Enabled Then
            Return
        End If
        Try
            LabResultPrinting.PrintSpecimenLabels(RequestContext.ConnectionString, ActiveTubes().Select(Function(row) Convert.ToInt64(row("IDNumber"), CultureInfo.InvariantCulture)).ToList(), CurrentUser, Me, False)
        Catch ex As Exception
            SetGuidance(ex.Message, True)
        End Try
    End Sub

    Private Sub PrintLabelClicked(sender As Object, e As EventArgs) Handles BtnPrintLabel.Click
        If Not BtnPrintLabel.Enabled Then
            Return
        End If
        Dim tube As DataRow = FocusedTube()
        If tube Is Nothing Then
            Return
        End If
        Try
            LabResultPrinting.PrintSpecimenLabels(RequestContext.ConnectionString, New List(Of Long) From {Convert.ToInt64(tube("IDNumber"), CultureInfo.InvariantCulture)}, CurrentUser, Me, False)
        Catch ex As Exception
            SetGuidance(ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' The user can cancel at the note prompt. After rejection the reload passes 0, so focus moves
    ''' to the last remaining active tube. The selection is kept, so the tests can go straight into
    ''' a new tube.
    ''' </summary>
    Private Sub RejectTubeClicked(sender As Object, e As EventArgs) Handles BtnRejectTube.Click
        If Not BtnRejectTube.Enabled Then
            Return
        End If
        Dim tube As DataRow = FocusedTube()
        If tube Is Nothing Then
            Return
        End If
        Dim code As String = Convert.ToString(tube("SampleCode"), CultureInfo.InvariantCulture)
        Dim note As String = String.Empty
        If Not FrmLabRejectNote.AskFor(Me, "الأنبوب " & code, note) Then
            Return
        End If
        Try
            Dim specimenId As Long = Convert.ToInt64(tube("IDNumber"), CultureInfo.InvariantCulture)
            LabResultService.RejectSpecimen(RequestContext.ConnectionString, specimenId, note, CurrentUser)
            Changed = True
            LoadData(0L)
            SetGuidance("رُفض الأنبوب " & code & "؛ حدّد تحاليله ثم «أنبوب جديد للمحدد».", False)
        Catch ex As Exception
            SetGuidance(ex.Message, True)
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabSpecimenTubes.RejectTubeClicked", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Unticks every test and empties Preselected. LoadData only reads Preselected while Tests is
    ''' Nothing, and this method returns early in exactly that case.
    ''' </summary>
    Private Sub ClearSelection()
        If Tests Is Nothing Then
            Return
        End If
        For Each testRow As DataRow In Tests.Rows
            testRow("Selected") = False
        Next
        Preselected.Clear()
    End Sub

    ''' <summary>
    ''' A form-level KeyDown handler; keys pressed in child controls such as the grids reach it only
    ''' when KeyPreview is on.
    ''' </summary>
    Private Sub TubesKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            e.Handled = True
            Close()
        End If
    End Sub

End Class
