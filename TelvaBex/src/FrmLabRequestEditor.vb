' Edits the results of one saved lab request, which can hold several medical services. When the
' form is shown it reads the user's grouped/detailed view preference, syncs request snapshots, and
' then LoadServices fills the test list and either builds the grouped grid or opens a detail
' editor for the focused test. Unsaved work is held in three places: the pending drafts, the
' active detail editor and the groupedDirty flag. Switching views captures the current edits
' before tearing down the other view. The device-inbox flow can throw this work away and reload
' everything. The changing flag silences event handlers while controls are being set from code.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmLabRequestEditor
    Inherits DevExpress.XtraEditors.XtraForm

    Friend Const ApprovedCaption As String = "مصادق"
    Friend Const UnderProcessCaption As String = "تحت الإجراء"
    Friend Const SavedDeviceValueNote As String = "قيمة جديدة من الجهاز لنتيجة محفوظة؛ احفظ الطلب لتُسجَّل."

    ''' <summary>
    ''' Drafts keyed by MedicalServiceID. Any key that is not also in deviceDraftIds counts as work
    ''' the user typed, and all entries are dropped when a device-inbox change reloads the request.
    ''' </summary>
    Private ReadOnly pending As New Dictionary(Of Guid, LabResultDraft)()
    Private contexts As List(Of MedicalServiceContext)
    Private activeEditor As FrmLabResultEditor
    Private activeContext As MedicalServiceContext
    ''' <summary>
    ''' True while code sets controls, so that ViewModeChanged skips switching views and writing the
    ''' preference.
    ''' </summary>
    Private changing As Boolean
    ''' <summary>
    ''' Only a starting value; RequestShown replaces it with the stored preference before anything
    ''' loads.
    ''' </summary>
    Private groupedMode As Boolean = True
    Private entrySet As LabRequestEntrySet
    ''' <summary>
    ''' Counts as unsaved work in DeviceInboxClicked only while the grouped view is active.
    ''' </summary>
    Private groupedDirty As Boolean
    Private groupedBinding As Boolean
    Private revokeAllMode As Boolean
    ''' <summary>
    ''' Display names keyed by MedicalServiceID. LoadServices overwrites entries on each reload but
    ''' never removes them.
    ''' </summary>
    Private ReadOnly displayNames As New Dictionary(Of Guid, String)()
    Private ReadOnly previousCache As New Dictionary(Of Guid, DataTable)()
    Private previousServiceId As Guid = Guid.Empty
    ''' <summary>
    ''' Draft ids that came from device values rather than typing, so the unsaved-work prompt
    ''' ignores them.
    ''' </summary>
    Private ReadOnly deviceDraftIds As New HashSet(Of Guid)()
    Private testDragStart As Point
    Private testDragId As Guid = Guid.Empty
    Private menuServiceId As Guid = Guid.Empty
    Private menuItemId As Long
    Private menuName As String = ""
    Private archiveFailed As Boolean

    Friend WithEvents PatientLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents RequestLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.SplitContainer
    Friend WithEvents TestList As DevExpress.XtraGrid.GridControl
    Friend WithEvents TestView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents TestNameColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TestStatusColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TestSearchColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TestApproveColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TestApproveCheck As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents TestNameMemo As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend WithEvents EditorHost As System.Windows.Forms.Panel
    Friend WithEvents GroupedHost As System.Windows.Forms.Panel
    Friend WithEvents GroupedGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents GroupedView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GColTest As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GColResult As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GColUnit As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GColExpected As DevExpress.XtraGrid.Columns.GridColumn

    ''' <summary>
    ''' Shared resource source that ApplyViewModeCaption loads the GroupedSvg and DetailedSvg images
    ''' from.
    ''' </summary>
    Private Shared ReadOnly ViewModeIcons As New ComponentModel.ComponentResourceManager(GetType(FrmLabRequestEditor))

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property RequestContext As MedicalServiceContext

    ''' <summary>
    ''' Clamps the form to the screen's working area less a 20-pixel margin and centres it. For
    ''' example, a 1366x728 area and a 1400x800 form give 1346x708 at area.Left+10, area.Top+10.
    ''' </summary>
    Private Sub RequestLoading(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim area = Screen.FromControl(Me).WorkingArea
        Dim maxWidth = Math.Max(1, area.Width - 20)
        Dim maxHeight = Math.Max(1, area.Height - 20)
        ' MinimumSize is reduced first because WinForms would grow the form back to a larger
        ' minimum when Bounds is applied.
        MinimumSize = New Size(Math.Min(MinimumSize.Width, maxWidth), Math.Min(MinimumSize.Height, maxHeight))
        Dim targetSize = New Size(Math.Min(Width, maxWidth), Math.Min(Height, maxHeight))
        ' Manual placement stops the designer's start position from overriding the computed
        ' Bounds.
        StartPosition = FormStartPosition.Manual
        Bounds = New Rectangle(area.Left + (area.Width - targetSize.Width) \ 2, area.Top + (area.Height - targetSize.Height) \ 2, targetSize.Width, targetSize.Height)
    End Sub

    Private ReadOnly Property CurrentUser() As Long
        Get
            Return MedicalClinicalSql.UserNo()
        End Get
    End Property

    Private Sub RequestShown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        Try
            ' A missing context throws here, so the Catch below shows the message and disables
            ' saving and printing.
            If RequestContext Is Nothing Then Throw New ArgumentException("اختر طلباً محفوظاً.")
            groupedMode = SilaLabRequestViewPreferences.ReadGrouped(
                SilaLabRequestViewPreferences.CreateKey(RequestContext.ConnectionString, CurrentUser))
            ' Setting Checked raises CheckedChanged; changing makes the handler refresh only the
            ' caption.
            changing = True
            Try
                BtnViewMode.Checked = groupedMode
            Finally
                changing = False
            End Try
            ' Syncing runs before LoadServices so the test list is built from the context that the
            ' sync may have reloaded.
            Dim synced = SyncSnapshotsQuietly()
            LoadServices(RequestContext.MedicalServiceID)
            If synced > 0 Then
                SetStatus(SyncedNote(synced), False)
                UpdateDeviceInboxCaption()
            End If
        Catch ex As Exception
            SetStatus("تعذر فتح الطلب: " & ex.Message, True)
            BtnSave.Enabled = False
            BtnSavePrint.Enabled = False
            BtnApproveAll.Enabled = False
            BtnPrint.Enabled = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns how many services were synced, or zero when there is no context, when drafts would
    ''' be affected, or on any error. Errors are only traced by exception type name and never reach
    ''' the user.
    ''' </summary>
    Private Function SyncSnapshotsQuietly() As Integer
        Try
            If RequestContext Is Nothing Then Return 0
            ' Skips the sync when any service that has a report also has a pending draft, so a
            ' sync cannot change data underneath unsaved edits.
            If pending.Count > 0 AndAlso Choices().Any(Function(choice) choice.HasReport AndAlso pending.ContainsKey(choice.Context.MedicalServiceID)) Then Return 0
            Dim count = LabResultService.SyncRequestSnapshots(RequestContext, CurrentUser)
            ' The context is reloaded only when something changed, so later reads see the synced
            ' values.
            If count > 0 Then RequestContext = MedicalServiceExecutionService.LoadContext(RequestContext.ConnectionString, RequestContext.MedicalServiceID, CurrentUser)
            Return count
        Catch ex As Exception
            Trace.TraceWarning("Lab snapshot sync: " & ex.GetType().Name)
            Return 0
        End Try
    End Function

    Private Shared Function SyncedNote(ByVal count As Integer) As String
        Return "حُدّث المعدل الطبيعي من القالب لعدد " & count.ToString(Globalization.CultureInfo.CurrentCulture) & " من التحاليل."
    End Function

    ''' <summary>
    ''' Rebuilds the test list from the database and refocuses preferredId. The header labels read
    ''' contexts(0), so a request with no services throws here.
    ''' </summary>
    Private Sub LoadServices(ByVal preferredId As Guid)
        contexts = LabResultService.ReadRequestServices(RequestContext, CurrentUser)
        PatientLabel.Text = contexts(0).SickName & " | ملف: " & contexts(0).SickNo.ToString(Globalization.CultureInfo.CurrentCulture)
        Dim sourceName = LabExternalRequestService.ReadSourceName(RequestContext.ConnectionString, contexts(0).FatoraID)
        RequestLabel.Text = "طلب: " & contexts(0).FatoraID.ToString(Globalization.CultureInfo.CurrentCulture) & If(sourceName.Length > 0, " | Lab to Lab · المصدر: " & sourceName, "") & " | " & contexts(0).EiadaName & " | التحاليل: " & contexts.Count.ToString(Globalization.CultureInfo.CurrentCulture)
        changing = True
        Try
            Dim serviceChoices As New List(Of ServiceChoice)()
            Using cn As New SqlConnection(RequestContext.ConnectionString)
                cn.Open()
                ' One entry per distinct ItemID, set to Nothing until its TblItem row is read.
                ' Items without a row keep ItemName and the bare ItemID search code.
                Dim itemNames As New Dictionary(Of Long, String())()
                If contexts.Count > 0 Then
                    Using command As New SqlCommand("", cn)
                        Dim names As New List(Of String)()
                        For Each context In contexts
                            If Not itemNames.ContainsKey(context.ItemID) Then
                                ' Parameters are numbered by distinct item. Services with ItemIDs
                                ' 5, 5 and 9 give IN (@item0,@item1), bound as 5 and 9.
                                Dim parameterName = "@item" & names.Count.ToString(Globalization.CultureInfo.InvariantCulture)
                                names.Add(parameterName)
                                command.Parameters.Add(parameterName, SqlDbType.BigInt).Value = context.ItemID
                                itemNames(context.ItemID) = Nothing
                            End If
                        Next
                        command.CommandText = "SELECT ItemID,ItemSecondName,ExamNo FROM dbo.TblItem WHERE ItemID IN (" & String.Join(",", names) & ")"
                        Using reader = command.ExecuteReader()
                            Do While reader.Read()
                                ' Element 0 holds ItemSecondName for the display name, and element
                                ' 1 holds ExamNo for searching.
                                itemNames(Convert.ToInt64(reader("ItemID"), Globalization.CultureInfo.InvariantCulture)) = New String() {Convert.ToString(reader("ItemSecondName")), Convert.ToString(reader("ExamNo"))}
                            Loop
                        End Using
                    End Using
                End If
                For Each context In contexts
                    Dim displayName = context.ItemName
                    Dim searchCode = context.ItemID.ToString(Globalization.CultureInfo.InvariantCulture)
                    Dim itemName As String() = Nothing
                    If itemNames.TryGetValue(context.ItemID, itemName) AndAlso itemName IsNot Nothing Then
                        displayName = MedicalServiceDisplayPolicy.ResolveDisplayName(displayName, itemName(0), "lab", 1, False)
                        searchCode &= " " & itemName(1)
                    End If
                    ' Search text joins ItemName, ItemID and ExamNo; ItemID 42 with ExamNo E17
                    ' gives "<ItemName> 42 E17".
                    serviceChoices.Add(New ServiceChoice With {
                        .Context = context,
                        .DisplayName = displayName,
                        .SearchText = context.ItemName & " " & searchCode})
                    displayNames(context.MedicalServiceID) = displayName
                Next
            End Using
            ' Approval states are applied before binding, so the grid shows them from the first
            ' paint.
            ApplyApprovalStates(serviceChoices)
            TestList.DataSource = serviceChoices
            ' Only a row whose service matches preferredId takes focus; otherwise the grid keeps
            ' its default focused row.
            For row = 0 To TestView.DataRowCount - 1
                Dim choice = TryCast(TestView.GetRow(row), ServiceChoice)
                If choice IsNot Nothing AndAlso choice.Context.MedicalServiceID = preferredId Then TestView.FocusedRowHandle = row
            Next
        Finally
            changing = False
        End Try
        ' Runs after changing is reset, so the view that opens here behaves as if the user had
        ' chosen it.
        If groupedMode Then
            ShowGrouped(True)
        Else
            OpenSelected()
        End If
        UpdateDeviceInboxCaption()
    End Sub

    ''' <summary>
    ''' Counts attention rows whose Status is anything other than "Pending" and shows that count in
    ''' the inbox button caption. Any read failure leaves the count at zero.
    ''' </summary>
    Private Sub UpdateDeviceInboxCaption()
        Dim pendingValues = 0
        Try
            pendingValues = LabDeviceIngestService.ReadRequestAttention(RequestContext.ConnectionString, CurrentUser, RequestContext).AsEnumerable().Count(Function(row) Convert.ToString(row("Status"), Globalization.CultureInfo.InvariantCulture) <> "Pending")
        Catch
        End Try
        Dim caption = If(pendingValues > 0, "وارد الجهاز (" & pendingValues.ToString(Globalization.CultureInfo.CurrentCulture) & ")", "وارد الجهاز")
        BtnDeviceInbox.AccessibleName = caption
        ' Buttons with empty text are in narrow icon-only mode, so only AccessibleName is updated
        ' and ArrangeCommands restores the text later.
        If BtnDeviceInbox.Text.Length > 0 Then BtnDeviceInbox.Text = caption
        ' Appends to the current status text, so a message set just before, such as the sync note,
        ' stays visible.
        If pendingValues > 0 Then SilaLabChrome.SetGuidance(StatusLabel, StatusLabel.Text & " · قيم من الجهاز لم تصل: " & pendingValues.ToString(Globalization.CultureInfo.CurrentCulture) & " (افتح «وارد الجهاز»).", LabGuidanceKind.Warning)
    End Sub

    ''' <summary>
    ''' Tag holds each button's wide width. Until it is an Integer the layout is not ready and
    ''' nothing changes. factor scales from a 41-pixel button height: at height 41 a 1000-pixel-wide
    ''' client is narrow (threshold 1060), so the buttons become 51 pixels wide and icon-only. At
    ''' height 82 the threshold becomes 2120.
    ''' </summary>
    Friend Sub ArrangeCommands() Handles MyBase.Resize
        If BtnRefresh Is Nothing OrElse Not TypeOf BtnRefresh.Tag Is Integer Then Return
        Dim factor = Math.Max(1.0, BtnRefresh.Height / 41.0)
        Dim narrow = ClientSize.Width < CInt(1060 * factor)
        For Each command As SimpleButton In New SimpleButton() {BtnFiles, BtnDeviceInbox, BtnRefresh}
            command.Text = If(narrow, "", command.AccessibleName)
            command.Width = CInt(If(narrow, 51, CInt(command.Tag)) * factor)
            command.ImageOptions.Location = If(narrow, ImageLocation.MiddleCenter, ImageLocation.MiddleRight)
        Next
    End Sub

    Private Sub DeviceInboxClicked(ByVal sender As Object, ByVal e As EventArgs) Handles BtnDeviceInbox.Click
        Try
            If RequestContext Is Nothing Then Return
            ' Edits are captured first so the dirty checks below see values still open in the
            ' view.
            If groupedMode Then CaptureGroupedRows() Else CaptureActive()
            ' Drafts that came from the device are excluded, so only typed, unsaved values trigger
            ' the warning.
            Dim hasSavedWork = (groupedMode AndAlso groupedDirty) OrElse (activeEditor IsNot Nothing AndAlso activeEditor.RequestDirty) OrElse pending.Keys.Any(Function(id) Not deviceDraftIds.Contains(id))
            If hasSavedWork Then
                If XtraMessageBox.Show(Me, "توجد نتائج كتبتها ولم تُحفظ. إن رُبطت قيم جديدة من الجهاز يُعاد تحميل الطلب وتُفقد هذه القيم." & Environment.NewLine & "احفظ الطلب أولًا، أو اختر «نعم» للمتابعة.", "وارد الجهاز", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
            End If
            Dim changed As Boolean
            Dim preferredId As Guid
            Using dialog As New FrmLabDeviceInbox()
                dialog.ConnectionString = RequestContext.ConnectionString
                dialog.RequestContext = RequestContext
                dialog.ShowDialog(Me)
                changed = dialog.Changed
            End Using
            If Not changed Then Return
            ' The focused service is remembered before activeContext is cleared, so the same test
            ' is reselected after the reload.
            preferredId = If(activeContext IsNot Nothing, activeContext.MedicalServiceID, RequestContext.MedicalServiceID)
            ' After the dialog changes data, all drafts and the editor are discarded and the
            ' context is re-read, matching what the warning above said.
            pending.Clear()
            deviceDraftIds.Clear()
            If activeEditor IsNot Nothing Then
                EditorHost.Controls.Remove(activeEditor)
                activeEditor.Dispose()
                activeEditor = Nothing
            End If
            activeContext = Nothing
            RequestContext = MedicalServiceExecutionService.LoadContext(RequestContext.ConnectionString, RequestContext.MedicalServiceID, CurrentUser)
            LoadServices(preferredId)
            SetStatus("حُدّثت قيم الجهاز؛ راجعها واحفظ الطلب.", False)
        Catch ex As Exception
            SetStatus("تعذر فتح وارد الجهاز: " & ex.Message, True)
        End Try
    End Sub

    Private Sub ViewModeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BtnViewMode.CheckedChanged
        ' The caption updates even during programmatic toggles; only the view switch and the
        ' preference write wait for real user changes.
        ApplyViewModeCaption()
        If changing OrElse contexts Is Nothing Then Return
        Try
            ShowGrouped(BtnViewMode.Checked)
            SilaLabRequestViewPreferences.WriteGrouped(
                SilaLabRequestViewPreferences.CreateKey(RequestContext.ConnectionString, CurrentUser),
                BtnViewMode.Checked)
        Catch ex As Exception
            SetStatus("تعذر تبديل العرض: " & ex.Message, True)
        End Try
    End Sub

    Private Sub ApplyViewModeCaption()
        Dim grouped = BtnViewMode.Checked
        Dim caption = If(grouped, "مجمّع", "تفصيلي")
        BtnViewMode.AccessibleName = caption
        If BtnViewMode.Text.Length > 0 Then BtnViewMode.Text = caption
        BtnViewMode.ToolTip = If(grouped, "عرض كل تحاليل الطلب في جدول واحد؛ انقر لعرض تحليل واحد بالتفصيل", "عرض تحليل واحد بالتفصيل؛ انقر لعرض كل تحاليل الطلب في جدول واحد")
        BtnViewMode.ImageOptions.SvgImage = SilaLabChrome.LoadSvg(ViewModeIcons, If(grouped, "GroupedSvg", "DetailedSvg"))
    End Sub

    Friend Sub ShowGrouped(ByVal grouped As Boolean)
        If grouped Then
            ' The detail editor's edits are captured into pending before it is disposed, so
            ' nothing typed there is lost.
            CaptureActive()
            If activeEditor IsNot Nothing Then
                EditorHost.Controls.Remove(activeEditor)
                activeEditor.Dispose()
                activeEditor = Nothing
            End If
            activeContext = Nothing
            groupedMode = True
            LoadGroupedRows()
            EditorHost.Visible = False
            GroupedHost.Visible = True
            GroupedGrid.Focus()
            Dim selected = TryCast(TestView.GetFocusedRow(), ServiceChoice)
            Dim selectionOpen As Boolean = False
            ' The grid follows the test focused in the list. Its editor opens only when that row's
            ' RowEditable is true; otherwise focus moves to the next result cell.
            If selected IsNot Nothing AndAlso FocusGroupedTest(selected.Context.MedicalServiceID) Then
                Dim testRow = GroupedView.GetFocusedDataRow()
                selectionOpen = (testRow IsNot Nothing AndAlso CBool(testRow("RowEditable")))
            End If
            If selectionOpen Then GroupedView.ShowEditor() Else MoveToNextResultCell(True, True)
        Else
            ' Grouped edits are captured before the grid is hidden, and activeContext is cleared
            ' so OpenSelected builds a new editor for the focused test.
            CaptureGroupedRows()
            groupedMode = False
            GroupedHost.Visible = False
            EditorHost.Visible = True
            activeContext = Nothing
            OpenSelected()
        End If
    End Sub
End Class
