' Edits the sub-ledger setup: an on/off toggle, a company-wide pick mode, a grid of control
' accounts with a party type and note for each, and a grid of per-group pick-mode overrides.
' FormShown checks permissions and the database schema, then ReloadAll fills both DataTables and
' records a signature of the editable values as the baseline. Edits queue a SaveStatus refresh,
' and SaveStatus flags unsaved changes when the current signature differs from that baseline.
' Adding, removing or retyping a control reruns validation through RecheckRow. SaveAll writes the
' non-deleted controls, the settings and the modified group modes, then reloads and refreshes
' every open main window.
Imports System.Globalization

Imports DevExpress.XtraEditors
Imports Newtonsoft.Json

Public Class FrmSubLedgerSetup

    ''' <summary>
    ''' Rows removed by the user stay in this table with RowState Deleted until the next reload, so
    ''' every reader of the table skips them.
    ''' </summary>
    Private _controls As DataTable
    ''' <summary>
    ''' Comes from LoadGroupModes, plus a PickModeCaption column added here; AcceptChanges after
    ''' filling that column means only the user's edits show as Modified, which SaveAll relies on.
    ''' </summary>
    Private _groups As DataTable
    ''' <summary>
    ''' Holds its default of 2 until FormShown reads the real chart mode; it is passed to both
    ''' Validate and SaveControls.
    ''' </summary>
    Private _chartMode As Integer = 2
    ''' <summary>
    ''' Set while tables or captions are filled by code, so that change handlers neither queue
    ''' refreshes nor revalidate rows.
    ''' </summary>
    Private _loading As Boolean
    Private _saveStatusLoaded As Boolean
    ''' <summary>
    ''' Starts True, so SaveStatus shows a read failure and SaveAll refuses to run until a ReloadAll
    ''' has completed without error.
    ''' </summary>
    Private _saveStatusReadFailed As Boolean = True
    Private _saveStatusSaving As Boolean
    ''' <summary>
    ''' Signature of the last loaded or saved state, compared ordinally with
    ''' CaptureSetupStatusSignature.
    ''' </summary>
    Private _saveStatusBaseline As String = ""

    ''' <summary>
    ''' Signature covers only user-editable values: toggle, mode index, control rows sorted by
    ''' TreeID and group rows sorted by GroupNo, so row order and the computed status columns never
    ''' mark the form dirty. DataTable.Select returns current rows only, so removing a row changes
    ''' the signature. Each row is serialized as a JSON array, which keeps a caption that contains
    ''' separators from merging with the next field. With the toggle on, mode 2 and no tables, the
    ''' result is ["1","2"]. While the form is disposing, the baseline is returned, so nothing reads
    ''' as unsaved.
    ''' </summary>
    Private Function CaptureSetupStatusSignature() As String
        If Me.IsDisposed OrElse Me.Disposing Then Return _saveStatusBaseline
        Dim items As New List(Of String) From {If(UseSubLedgerToggle.IsOn, "1", "0"), CompanyModeEditor.SelectedIndex.ToString(CultureInfo.InvariantCulture)}
        If _controls IsNot Nothing Then
            For Each row As DataRow In _controls.Select("", "TreeID")
                items.Add(JsonConvert.SerializeObject(New String() {"c", Convert.ToString(row("TreeID"), CultureInfo.InvariantCulture), Convert.ToString(row("PartyTypeCaption"), CultureInfo.InvariantCulture), Convert.ToString(row("Note"), CultureInfo.InvariantCulture)}))
            Next
        End If
        If _groups IsNot Nothing Then
            For Each row As DataRow In _groups.Select("", "GroupNo")
                items.Add(JsonConvert.SerializeObject(New String() {"g", Convert.ToString(row("GroupNo"), CultureInfo.InvariantCulture), Convert.ToString(row("PickModeCaption"), CultureInfo.InvariantCulture)}))
            Next
        End If
        Return JsonConvert.SerializeObject(items)
    End Function

    ''' <summary>
    ''' Only the three editable columns queue a refresh; the TreeNum, PartyCount and Status values
    ''' that RecheckRow writes do not.
    ''' </summary>
    Private Sub SetupGridStatusChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles ControlsView.CellValueChanged, GroupsView.CellValueChanged
        If _loading OrElse SaveStatus Is Nothing OrElse e.Column Is Nothing Then Return
        If e.Column.FieldName = "PartyTypeCaption" OrElse e.Column.FieldName = "Note" OrElse e.Column.FieldName = "PickModeCaption" Then
            SaveStatus.QueueRefresh()
        End If
    End Sub

    Public Sub New()
        InitializeComponent()
        ' The identity stays empty until the first successful load.
        SaveStatus.RecordIdentity = Function() If(_saveStatusLoaded, "subledger-setup", "")
        ' Priority order: saving, then loading, then read failure, otherwise no state text.
        SaveStatus.RecordState = Function() If(_saveStatusSaving, "جارٍ الحفظ", If(_loading, "جارٍ القراءة", If(_saveStatusReadFailed, "تعذر القراءة", "")))
        ' Unsaved changes are reported only after a successful load, outside a reload, and when
        ' the signature differs from the baseline.
        SaveStatus.ExternalUnsavedChanges = Function() _saveStatusLoaded AndAlso Not _loading AndAlso Not _saveStatusReadFailed AndAlso Not String.Equals(_saveStatusBaseline, CaptureSetupStatusSignature(), StringComparison.Ordinal)
        PartyTypeRepository.Items.Clear()
        PartyTypeRepository.Items.AddRange(SilaSubLedgerControlService.PartyTypeCaptions())
        CompanyModeEditor.Properties.Items.Clear()
        ' The three captions sit at indices 0 to 2, and the selected index is the PickMode value
        ' that gets stored.
        CompanyModeEditor.Properties.Items.AddRange(New Object() {
            SilaSubLedgerSettings.ModeCaption(0),
            SilaSubLedgerSettings.ModeCaption(1),
            SilaSubLedgerSettings.ModeCaption(2)})
    End Sub

    Private ReadOnly Property ConnectionString As String
        Get
            Return OBJ.SQLconn.ConnectionString
        End Get
    End Property

    ''' <summary>
    ''' A permission failure throws into the catch block, which shows the error and closes the form.
    ''' A missing schema disables editing and leaves both tables Nothing with the read-failed flag
    ''' still set, so saving stays blocked. Chart mode 0 only sets a notice, and loading continues.
    ''' </summary>
    Private Sub FormShown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            If Not GlobalVariables.FormAccess("الحسابات", False) OrElse Not SilaPermissionEvaluator.CanExecuteLegacyField("BarSubLedgerSetup", True) Then
                Throw New UnauthorizedAccessException("ليس لديك ترخيص أو صلاحية إعداد الأستاذ المساعد.")
            End If
            If Not SilaSubLedgerSettings.SchemaReady(ConnectionString) Then
                SetEditable(False)
                StatusLabel.Text = "يلزم تطبيق تحديث قاعدة الشركة لإتاحة الأستاذ المساعد. أعد الدخول بعد التحديث."
                Return
            End If
            _chartMode = SilaSubLedgerControlService.ChartMode()
            If _chartMode = 0 Then
                StatusLabel.Text = "الشركة بدون دليل حسابات؛ الأستاذ المساعد يعمل مع الدليل المالي أو التجاري."
            End If
            ReloadAll()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSubLedgerSetup.FormShown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Every input and action button goes through this method; here it is only called to lock the
    ''' form when the schema is missing.
    ''' </summary>
    Private Sub SetEditable(enabled As Boolean)
        For Each ctrl As Control In New Control() {UseSubLedgerToggle, CompanyModeEditor, ControlsGrid, GroupsGrid,
                                                    BtnSave, BtnSuggest, BtnAdd, BtnNewType, BtnRemove, BtnCheck}
            ctrl.Enabled = enabled
        Next
    End Sub

    ''' <summary>Reload the toggle, the controls table and the group modes.</summary>
    Private Sub ReloadAll()
        ' Both flags are set before anything is read. If a load call throws, the Finally block
        ' clears _loading but the read-failed flag stays set, and the exception reaches the
        ' caller's catch block.
        _loading = True
        _saveStatusReadFailed = True
        Using SaveStatus.BeginLoading()
            Try
                Dim settings = SilaSubLedgerSettings.Load(ConnectionString)
                UseSubLedgerToggle.IsOn = settings.Enabled
                CompanyModeEditor.SelectedIndex = settings.PickMode

                _controls = NewControlsTable()
                For Each c In SilaSubLedgerControlService.LoadControls(ConnectionString)
                    ' The values follow the column order of NewControlsTable. PartyCount and
                    ' Status start empty and are filled by the RecheckAll call that follows.
                    _controls.Rows.Add(c.TreeID, c.TreeNum, c.TreeName, c.TreeLevel, SilaSubLedgerControlService.PartyTypeCaption(c.PartyType), 0, "", c.Note)
                Next
                ControlsGrid.DataSource = _controls
                RecheckAll()

                _groups = SilaSubLedgerSettings.LoadGroupModes(ConnectionString)
                _groups.Columns.Add("PickModeCaption", GetType(String))
                For Each grow As DataRow In _groups.Rows
                    ' A negative stored PickMode gets the follow-the-company caption (see
                    ' GroupModeCaption).
                    grow("PickModeCaption") = GroupModeCaption(Convert.ToInt32(grow("PickMode"), CultureInfo.InvariantCulture))
                Next
                _groups.AcceptChanges()
                GroupsGrid.DataSource = _groups

                StatusLabel.Text = If(_controls.Rows.Count = 0,
                    "لا توجد حسابات إجمالية بعد. اضغط «اقتراح الحسابات» لإضافة العملاء والموردين من إعدادات الدليل.",
                    "الحسابات الإجمالية: " & _controls.Rows.Count & ". الأستاذ المساعد " & If(settings.Enabled, "مفعّل.", "غير مفعّل.") & UnregisteredParentsLine())
                ' The baseline is taken only after both grids and all captions are in place;
                ' taking it earlier would mark the freshly loaded form as changed.
                _saveStatusBaseline = CaptureSetupStatusSignature()
                _saveStatusLoaded = True
                _saveStatusReadFailed = False
            Finally
                _loading = False
            End Try
        End Using
        SaveStatus.ReportLoaded()
    End Sub

    ''' <summary>
    ''' Counts harvested candidates that are not yet registered controls. For example, 5 candidates
    ''' of which 3 are registered gives 2. Any failure returns an empty string, so the main status
    ''' line still shows.
    ''' </summary>
    Private Function UnregisteredParentsLine() As String
        Try
            Dim registered = ControlIds()
            Dim count = SilaSubLedgerControlService.HarvestCandidates(ConnectionString).
                AsEnumerable().Count(Function(c) Not registered.Contains(c.TreeID))
            Return If(count = 0, "", " دفاتر المستندات تشير إلى " & count & " حساب غير مسجل حسابًا إجماليًا؛ اضغط «اقتراح الحسابات» وراجعها.")
        Catch
            Return ""
        End Try
    End Function

    Private Sub UseSubLedgerToggled(sender As Object, e As EventArgs) Handles UseSubLedgerToggle.Toggled
        ' First activation with no controls recorded: offer the candidates right away.
        If _loading OrElse _controls Is Nothing Then Return
        ' Runs only after a load; turning the toggle off, or on while controls already exist, does
        ' nothing here.
        If UseSubLedgerToggle.IsOn AndAlso ControlIds().Count <= 0 Then SuggestControls(sender, e)
    End Sub

    ''' <summary>
    ''' The column order must match the positional values passed to Rows.Add in ReloadAll.
    ''' </summary>
    Private Shared Function NewControlsTable() As DataTable
        Dim table As New DataTable("Controls")
        table.Columns.Add("TreeID", GetType(Long))
        table.Columns.Add("TreeNum", GetType(String))
        table.Columns.Add("TreeName", GetType(String))
        table.Columns.Add("TreeLevel", GetType(Integer))
        table.Columns.Add("PartyTypeCaption", GetType(String))
        table.Columns.Add("PartyCount", GetType(Integer))
        table.Columns.Add("Status", GetType(String))
        table.Columns.Add("Note", GetType(String))
        Return table
    End Function

    Private Shared Function GroupModeCaption(mode As Integer) As String
        Return If(mode < 0, "يتبع الشركة", SilaSubLedgerSettings.ModeCaption(mode))
    End Function

    ''' <summary>
    ''' This is the inverse of GroupModeCaption, matched on the trimmed caption. Caption 2 is
    ''' accepted in two spellings, and any other text, including the follow-the-company caption or
    ''' Nothing, maps to -1.
    ''' </summary>
    Private Shared Function GroupModeValue(caption As String) As Integer
        Select Case (If(caption, "")).Trim
            Case "حر" : Return 0
            Case "تحليلي فقط" : Return 1
            Case SilaSubLedgerSettings.ModeCaption(2), "الأستاذ أولًا" : Return 2
            Case Else : Return -1
        End Select
    End Function

    ''' <summary>
    ''' Non-deleted TreeIDs. They serve as the duplicate check, the validation context and the
    ''' before/after counts in SuggestControls.
    ''' </summary>
    Private Function ControlIds() As List(Of Long)
        Return _controls.AsEnumerable().Where(Function(r) r.RowState <> DataRowState.Deleted).
            Select(Function(r) Convert.ToInt64(r("TreeID"), CultureInfo.InvariantCulture)).ToList
    End Function

    ''' <summary>
    ''' Every live row is revalidated against the full ID list whenever the set changes, because
    ''' Validate receives the other control IDs along with the row itself.
    ''' </summary>
    Private Sub RecheckAll()
        Dim ids = ControlIds()
        For Each row As DataRow In _controls.Rows
            If row.RowState <> DataRowState.Deleted Then RecheckRow(row, ids)
        Next
    End Sub

    ''' <summary>
    ''' Overwrites the display columns from Validate. Errors and warnings each form one prefixed
    ''' part, and the parts are joined with " | ". With no errors and no warnings, the row gets the
    ''' single OK caption.
    ''' </summary>
    Private Sub RecheckRow(row As DataRow, ids As IEnumerable(Of Long))
        Dim partyType = SilaSubLedgerControlService.PartyTypeFromCaption(Convert.ToString(row("PartyTypeCaption"), CultureInfo.InvariantCulture))
        Dim validation = SilaSubLedgerControlService.Validate(ConnectionString,
            Convert.ToInt64(row("TreeID"), CultureInfo.InvariantCulture), partyType, ids, _chartMode)
        row("TreeNum") = validation.TreeNum
        row("TreeName") = validation.TreeName
        row("TreeLevel") = validation.TreeLevel
        row("PartyCount") = validation.PartyCount
        Dim statusParts As New List(Of String)
        If validation.Errors.Count > 0 Then statusParts.Add("لا يصلح: " & String.Join(" ", validation.Errors))
        If validation.Warnings.Count > 0 Then statusParts.Add("تنبيه: " & String.Join(" ", validation.Warnings))
        row("Status") = If(statusParts.Count = 0, "سليم", String.Join(" | ", statusParts))
    End Sub

    Private Sub AddCandidate(treeID As Long, partyType As String)
        ' Non-positive IDs and IDs already in the list are ignored, so repeated suggestions never
        ' duplicate a row.
        If treeID <= 0 OrElse ControlIds().Contains(treeID) Then Return
        Dim row = _controls.NewRow()
        row("TreeID") = treeID
        ' A party type that normalizes to empty leaves the caption blank for the user to choose.
        ' The tree columns stay empty until the next RecheckAll.
        row("PartyTypeCaption") = If(SilaSubLedgerControlService.NormalizePartyType(partyType) = "", "", SilaSubLedgerControlService.PartyTypeCaption(partyType))
        row("PartyCount") = 0
        row("Note") = ""
        _controls.Rows.Add(row)
        If SaveStatus IsNot Nothing Then SaveStatus.QueueRefresh()
    End Sub

    Private Sub SuggestControls(sender As Object, e As EventArgs) Handles BtnSuggest.Click
        Try
            ' Added is counted as the growth of the live ID list. With 4 controls before and 6
            ' candidates of which 3 are new, the list reaches 7 and 3 is reported.
            Dim before = ControlIds().Count
            For Each c In SilaSubLedgerControlService.HarvestCandidates(ConnectionString)
                AddCandidate(c.TreeID, c.PartyType)
            Next
            RecheckAll()
            Dim added = ControlIds().Count - before
            StatusLabel.Text = If(added = 0, "لا توجد حسابات جديدة مقترحة.",
                "الحسابات المقترحة المضافة: " & added & ". راجع «نتيجة الفحص» و«نوع الحسابات» ثم احفظ.")
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub AddControl(sender As Object, e As EventArgs) Handles BtnAdd.Click
        Try
            Using search As New FrmSearchTree()
                search.SQLQuery = "SELECT *, ISNULL((SELECT CONVERT(nvarchar(100),TreeNum) + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeParentID), TreeName) AS TreeParentName FROM TblTree a WHERE TreeID=TreeID "
                search.ChildOnly = False
                search.ShowDialog(Me)
                ' A TreeID of 0 means the search was closed without a choice.
                If search.TreeID = 0 Then Return
                Dim treeID = search.TreeID
                AddCandidate(treeID, "")
                RecheckAll()
                ' If the chosen account was already listed, no row is added, but focus still moves
                ' to the existing row.
                ControlsView.FocusedRowHandle = ControlsView.LocateByValue("TreeID", treeID)
                StatusLabel.Text = "اختر «نوع الحسابات» للحساب المضاف ثم احفظ."
            End Using
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub NewPartyType(sender As Object, e As EventArgs) Handles BtnNewType.Click
        Try
            If Not SilaPermissionEvaluator.CanExecuteLegacyField("BarSubLedgerSetup", True) Then
                Throw New UnauthorizedAccessException("ليس لديك صلاحية إعداد الأستاذ المساعد.")
            End If
            ' Map each current caption to its party type before the wizard
            ' renames anything, then refresh the captions of the existing rows.
            Dim oldCaptionByCode As New Dictionary(Of String, String)(StringComparer.Ordinal)
            For Each code In SilaSubLedgerControlService.PartyTypes
                oldCaptionByCode(SilaSubLedgerControlService.PartyTypeCaption(code)) = code
            Next
            Using f As New FrmSubLedgerTypeNew() With {.ConnectionString = ConnectionString}
                ' Nothing is refreshed unless the wizard returns OK and reports a change to the
                ' types.
                If f.ShowDialog(Me) <> DialogResult.OK OrElse Not f.TypesChanged Then Return
                ' _loading keeps the cell-change handlers quiet while captions are rewritten;
                ' RecheckAll then runs once afterwards.
                _loading = True
                Try
                    PartyTypeRepository.Items.Clear()
                    PartyTypeRepository.Items.AddRange(SilaSubLedgerControlService.PartyTypeCaptions())
                    For Each row As DataRow In _controls.Rows
                        If row.RowState = DataRowState.Deleted Then Continue For
                        Dim code As String = Nothing
                        ' A row whose caption was not one of the old captions keeps its text
                        ' unchanged.
                        If oldCaptionByCode.TryGetValue(Convert.ToString(row("PartyTypeCaption"), CultureInfo.InvariantCulture), code) Then
                            row("PartyTypeCaption") = SilaSubLedgerControlService.PartyTypeCaption(code)
                        End If
                    Next
                Finally
                    _loading = False
                End Try
                RecheckAll()
                StatusLabel.Text = f.ChangeDescription
            End Using
        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    Private Sub RemoveControl(sender As Object, e As EventArgs) Handles BtnRemove.Click
        Dim row = ControlsView.GetFocusedDataRow()
        If row Is Nothing Then Return
        ' The label is read before Delete, because a row's current values cannot be read once it
        ' is marked Deleted. A row added since the last load is removed outright instead.
        Dim label = Convert.ToString(row("TreeNum"), CultureInfo.InvariantCulture) & " - " & Convert.ToString(row("TreeName"), CultureInfo.InvariantCulture)
        row.Delete()
        SaveStatus.QueueRefresh()
        ' The remaining rows are revalidated without the removed ID.
        RecheckAll()
        StatusLabel.Text = "أُزيل «" & label & "» من القائمة. يبقى في دليل الحسابات، ويُطبق الإلغاء بعد الحفظ."
    End Sub

    ''' <summary>
    ''' This shares the CellValueChanged event with SetupGridStatusChanged. It revalidates only the
    ''' edited row, against the current ID list.
    ''' </summary>
    Private Sub PartyTypeChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles ControlsView.CellValueChanged
        If _loading OrElse e.Column.FieldName <> "PartyTypeCaption" Then Return
        Dim row = ControlsView.GetDataRow(e.RowHandle)
        If row IsNot Nothing Then RecheckRow(row, ControlIds())
    End Sub

    Private Sub ModeChanged(sender As Object, e As EventArgs) Handles CompanyModeEditor.SelectedIndexChanged
        ' Skipping during load means the hint appears only after the user changes the mode.
        If _loading Then Return
        ModeHintLabel.Text = SilaSubLedgerSettings.ModeCaption(CompanyModeEditor.SelectedIndex) & ": " & SilaSubLedgerSettings.ModeDescription(CompanyModeEditor.SelectedIndex) & " في القيد يبقى الحساب الإجمالي اختياريًا، ونمط مجموعة الصلاحيات يضيّق ولا يوسّع."
        If SaveStatus IsNot Nothing Then SaveStatus.QueueRefresh()
    End Sub

    ''' <summary>
    ''' committed turns True just before the first database write and completed just after the last
    ''' one. A failure between the two reports the saved state as unknown, while a failure before
    ''' any write only shows the error.
    ''' </summary>
    Private Sub SaveAll(sender As Object, e As EventArgs) Handles BtnSave.Click
        Dim operationToken As SilaSaveStatusOperation = Nothing
        Dim committed As Boolean
        Dim completed As Boolean
        Dim baseline As String = ""
        Try
            If _saveStatusReadFailed OrElse Not _saveStatusLoaded Then
                Throw New InvalidOperationException("أعد فتح إعداد الأستاذ المساعد وراجع البيانات قبل الحفظ.")
            End If
            ' Closing the editors pushes any pending cell edits into the DataTables before the
            ' signature and payload are read.
            ControlsView.CloseEditor()
            ControlsView.UpdateCurrentRow()
            GroupsView.CloseEditor()
            GroupsView.UpdateCurrentRow()
            operationToken = SaveStatus.BeginOperation()
            ' The signature is taken before any write and becomes the new baseline only if every
            ' write succeeds.
            baseline = CaptureSetupStatusSignature()

            Dim payload As New List(Of SilaSubLedgerControl)
            For Each row As DataRow In _controls.Rows
                If row.RowState = DataRowState.Deleted Then Continue For
                Dim partyType = SilaSubLedgerControlService.PartyTypeFromCaption(Convert.ToString(row("PartyTypeCaption"), CultureInfo.InvariantCulture))
                payload.Add(New SilaSubLedgerControl() With {
                    .TreeID = Convert.ToInt64(row("TreeID"), CultureInfo.InvariantCulture),
                    .PartyType = partyType,
                    .Note = Convert.ToString(row("Note"), CultureInfo.InvariantCulture)})
            Next
            ' Enabling the sub-ledger requires at least one live control account.
            If UseSubLedgerToggle.IsOn AndAlso payload.Count = 0 Then
                Throw New InvalidOperationException("لا يُفعَّل الأستاذ المساعد بدون حساب إجمالي واحد على الأقل.")
            End If
            Dim userID As Long = CLng(OBJ.ToDec(User, Nothing))
            committed = True
            _saveStatusSaving = True
            SaveStatus.RefreshStatus()
            SilaSubLedgerControlService.SaveControls(ConnectionString, payload, userID, _chartMode)
            ' A missing selection (-1) is clamped to mode 0 for storage.
            SilaSubLedgerSettings.Save(ConnectionString, UseSubLedgerToggle.IsOn, Math.Max(0, CompanyModeEditor.SelectedIndex))
            SilaSubLedgerDisplay.ResetCache()
            Dim groupModes As New Dictionary(Of Long, Integer)()
            For Each grow As DataRow In _groups.Rows
                ' Only group rows edited since the AcceptChanges in ReloadAll are written, so
                ' untouched groups keep their stored mode.
                If grow.RowState = DataRowState.Modified Then groupModes(Convert.ToInt64(grow("GroupNo"), CultureInfo.InvariantCulture)) = GroupModeValue(Convert.ToString(grow("PickModeCaption"), CultureInfo.InvariantCulture))
            Next
            If groupModes.Count > 0 Then SilaSubLedgerSettings.SaveGroupModes(ConnectionString, groupModes)

            completed = True
            _saveStatusBaseline = baseline
            SaveStatus.ReportSaved(operationToken, "تم حفظ إعداد الأستاذ المساعد")
            SetUserHistory(0, 0, "إعداد الأستاذ المساعد", "الحسابات الإجمالية: " & payload.Count & _
                " | التفعيل: " & If(UseSubLedgerToggle.IsOn, "نعم", "لا") & _
                " | نمط الشركة: " & SilaSubLedgerSettings.ModeCaption(CompanyModeEditor.SelectedIndex) & _
                " | مجموعات معدلة: " & groupModes.Count)
            ' The reload runs after completed is set, so a failure here shows an error but does
            ' not mark the save as unknown.
            ReloadAll()
            ' Every open main window refreshes its user role and workspace catalog.
            For Each mainForm In Application.OpenForms.OfType(Of FrmMain)()
                ' The same user ID that recorded the save is used to rebuild each main window's
                ' role.
                mainForm.SetUserRole(userID)
                mainForm.RefreshWorkspaceCatalog()
            Next
            StatusLabel.Text = "حُفظ الإعداد وتحدّثت بطاقات الحسابات فورًا. يظهر أثر المنتقي عند فتحه من جديد" &
                If(groupModes.Count > 0, "، وأنماط المجموعات بعد إعادة دخول المستخدمين.", ".")
        Catch ex As Exception
            ShowError(ex)
        Finally
            ' This always clears the saving state, whether or not the save succeeded, and
            ' refreshes SaveStatus so its text matches.
            _saveStatusSaving = False
            If committed AndAlso Not completed AndAlso operationToken IsNot Nothing Then
                SaveStatus.ReportSaveUnknown(operationToken)
            End If
            SaveStatus.RefreshStatus()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the sub-ledger window modally, starting on its checks view.
    ''' </summary>
    Private Sub OpenChecks(sender As Object, e As EventArgs) Handles BtnCheck.Click
        Using f As New FrmSubLedger() With {.OpenChecksFirst = True}
            f.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' The error goes to the status label as a customer message and to the details dialog with the
    ''' full exception.
    ''' </summary>
    Private Sub ShowError(ex As Exception)
        StatusLabel.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
        FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSubLedgerSetup.ShowError", Me, ex.Message, MessageBoxIcon.Exclamation, "")
    End Sub

    Private Sub FrmSubLedgerSetup_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape closes the form only with no modifier keys held and when ShouldClose allows it.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then e.Handled = True : Me.Close()
    End Sub

End Class
