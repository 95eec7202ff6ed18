' Controls the column layout and cell display text of the journal-entry quick grid, links lines to
' parties, and opens the per-line options dialog. QaidApplySubLedgerLayout switches the grid into
' or out of a sub-ledger arrangement and sets _qaidSubLedgerApplied, which the
' CustomColumnDisplayText handler reads to choose between plain account text and combined "party /
' account" and "project ◂ item" text. Optional columns are toggled from a popup menu, re-applied
' through QaidApplyUserColumns and stored as a per-user screen option. QaidAttachLayoutHook
' subscribes to a shared layout-restored event and must be paired with QaidDetachLayoutHook, which
' runs on FormClosed.
Imports System.ComponentModel
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub QaidApplySubLedgerLayout()
        Dim active As Boolean = QaidSubLedgerLayoutActive()
        ' When the layout is inactive and was never applied, nothing needs restoring, so only the
        ' account columns are pinned to the front.
        If Not active AndAlso Not _qaidSubLedgerApplied Then
            QaidEnsureAccountFirst()
            Return
        End If

        ' The snapshot is taken once, before the first change, mapping each managed column name to
        ' its visible index or -1 if hidden, so later restores return to the user's original
        ' arrangement.
        If _qaidSubLedgerSaved Is Nothing Then
            _qaidSubLedgerSaved = New Dictionary(Of String, Integer)(StringComparer.Ordinal)
            For Each column As GridColumn In QaidSubLedgerManagedColumns()
                _qaidSubLedgerSaved(column.Name) = If(column.Visible, column.VisibleIndex, -1)
            Next
        End If

        If Not active Then
            Dim columns As GridColumn() = QaidSubLedgerManagedColumns()
            ' Ordering by saved index handles hidden (-1) columns first and then shows the others
            ' in ascending index order, so each assignment lands in its intended slot rather than
            ' being pushed along by columns that have not been restored yet.
            For Each saved In _qaidSubLedgerSaved.OrderBy(Function(p) p.Value)
                Dim column As GridColumn = columns.First(Function(c) c.Name = saved.Key)
                If saved.Value < 0 Then
                    column.Visible = False
                Else
                    column.Visible = True
                    column.VisibleIndex = saved.Value
                End If
            Next

            colTreeParentName.Visible = False
            colProjectName.Caption = "المشروع"
            ' A width of 0 means no original width was recorded, so the current width is left
            ' alone.
            If _qaidSubLedgerNameWidth > 0 Then
                colTreeName.Width = _qaidSubLedgerNameWidth
            End If
            If _qaidSubLedgerProjectWidth > 0 Then
                colProjectName.Width = _qaidSubLedgerProjectWidth
            End If
            _qaidSubLedgerApplied = False
            QaidEnsureAccountFirst()
            Return
        End If

        colTreeParentName.Visible = False
        colProjectItemName.Visible = False
        colPartyName.Visible = True
        colPartyName.OptionsColumn.AllowFocus = True
        colPartyName.OptionsColumn.AllowEdit = QaidQuickCanEdit()
        colPartyName.OptionsColumn.ReadOnly = Not QaidQuickCanEdit()
        colProjectName.Caption = "المشروع / البند"

        ' The original width is captured only on the first activation (0 means not yet captured)
        ' so the restore branch can put it back; the minimums below make room for the longer
        ' combined text.
        If _qaidSubLedgerNameWidth = 0 Then _qaidSubLedgerNameWidth = colTreeName.Width
        If colTreeName.Width < 260 Then colTreeName.Width = 260
        If colPartyName.Width < 150 Then colPartyName.Width = 150
        If _qaidSubLedgerProjectWidth = 0 Then _qaidSubLedgerProjectWidth = colProjectName.Width
        If colProjectName.Width < 240 Then colProjectName.Width = 240

        ' Visible columns are renumbered consecutively in this fixed order; hidden columns keep no
        ' slot, so the party column sits right after the account name.
        Dim index As Integer = 0
        For Each column As GridColumn In {colGridIndex, colTreeName, colPartyName, colTreeCostName, colGarmetraAmalName, colGarmetraAmalHarakaType,
                                          colCurrma, colCurrda, colCurrName, colCurrSarf, colma, colda, colNote, colLineDate, colProjectName}
            If column.Visible Then
                column.VisibleIndex = index
                index += 1
            End If
        Next
        _qaidSubLedgerApplied = True
    End Sub

    ''' <summary>
    ''' Keeps the index column at position 0 and the account name at position 1.
    ''' </summary>
    Private Sub QaidEnsureAccountFirst()
        colGridIndex.Visible = True
        colTreeName.Visible = True
        If colGridIndex.VisibleIndex <> 0 OrElse colTreeName.VisibleIndex <> 1 Then
            ' Setting the account to 0 and then the index to 0 pushes the account to 1, giving the
            ' required order in two assignments.
            colTreeName.VisibleIndex = 0
            colGridIndex.VisibleIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' The note column is ranked far past any real visible index so it sorts last in the entry
    ''' flow; other columns follow their on-screen order.
    ''' </summary>
    Private Function QaidQuickFlowRank(column As GridColumn) As Integer
        If column Is colNote Then Return 100000
        Return column.VisibleIndex
    End Function

    ''' <summary>
    ''' Falls back to the currency debit column when no editable column is reported.
    ''' </summary>
    Private Function QaidQuickFirstEditableColumn() As GridColumn
        Dim columns As List(Of GridColumn) = QaidQuickEditableColumns()

        If columns.Count > 0 Then
            Return columns(0)
        End If

        Return colCurrma
    End Function

    ''' <summary>
    ''' Reformats "number-name" text only when the part before the first dash is all digits, e.g.
    ''' "1201 - Cash" becomes NumberAndName("1201", "Cash"); "Cash-Box" or "-Cash" (dash at position
    ''' 0) is returned trimmed but otherwise unchanged. Char.IsDigit also accepts non-Latin decimal
    ''' digits.
    ''' </summary>
    Friend Shared Function QaidAccountDisplayText(treeName As String) As String
        Dim text As String = If(treeName, "").Trim
        Dim dashPos As Integer = text.IndexOf("-"c)

        If dashPos > 0 Then
            Dim numPart As String = text.Substring(0, dashPos).Trim
            If numPart.All(AddressOf Char.IsDigit) Then
                Return SilaAccountDisplay.NumberAndName(text.Substring(0, dashPos).Trim, text.Substring(dashPos + 1).Trim)
            End If
        End If

        Return text
    End Function

    ''' <summary>
    ''' Builds "party / account" text, e.g. ("2101-Suppliers", "45-Vendor A", False) gives
    ''' "Suppliers / 45 - Vendor A"; an empty or null account name yields "".
    ''' </summary>
    Friend Shared Function SubLedgerAccountText(parentName As String, treeName As String, pending As Boolean) As String
        Dim party As String = SubLedgerNameOnly(parentName)

        ' For a pending party the control account is passed as the account with no party, so only
        ' its "number - name" is shown.
        If pending Then
            Return SubLedgerAccountText("", parentName, False)
        End If

        Dim account As String = If(treeName, "").Trim
        If account = "" Then Return ""

        Dim number As String = ""
        Dim name As String = account
        Dim dashPos As Integer = account.IndexOf("-"c)
        If dashPos > 0 Then
            Dim numPart As String = account.Substring(0, dashPos).Trim
            If numPart.All(AddressOf Char.IsDigit) Then
                number = account.Substring(0, dashPos).Trim
                name = account.Substring(dashPos + 1).Trim
            End If
        End If

        Dim parts As New List(Of String)
        If party <> "" Then parts.Add(party)
        parts.Add(If(number = "", name, number & " - " & name))

        Return String.Join(" / ", parts)
    End Function

    ''' <summary>
    ''' Strips a leading all-digit number and dash, so "2101-Suppliers" gives "Suppliers"; other
    ''' text is returned trimmed.
    ''' </summary>
    Private Shared Function SubLedgerNameOnly(text As String) As String
        Dim value As String = If(text, "").Trim
        Dim dashPos As Integer = value.IndexOf("-"c)

        If dashPos > 0 Then
            Dim numPart As String = value.Substring(0, dashPos).Trim
            If numPart.All(AddressOf Char.IsDigit) Then
                Return value.Substring(dashPos + 1).Trim
            End If
        End If

        Return value
    End Function

    ''' <summary>
    ''' ("P1", "Item", True) gives "P1 ◂ Item"; no project gives "", and a blank item or hasItem
    ''' False gives the project alone.
    ''' </summary>
    Friend Shared Function SubLedgerProjectText(projectName As String, itemName As String, hasItem As Boolean) As String
        Dim project As String = If(projectName, "").Trim
        If project = "" Then Return ""

        If hasItem AndAlso (itemName IsNot Nothing AndAlso itemName.Trim <> "") Then
            Return project & " ◂ " & itemName.Trim
        End If

        Return project
    End Function

    Private Sub GridView1_SubLedgerDisplayText(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles GridView1.CustomColumnDisplayText
        ' Display text is rewritten only while the quick grid is enabled; the branches below each
        ' return, so a cell gets at most one rewrite.
        If e Is Nothing OrElse e.Column Is Nothing OrElse Not _qaidQuickGridEnabled Then Return

        If e.Column Is colLineDate Then
            ' Blank dates on real data rows show the document date, so lines without their own
            ' date display the header date.
            If e.ListSourceRowIndex >= 0 AndAlso
               Not e.IsForGroupRow AndAlso
               (e.Value Is Nothing OrElse IsDBNull(e.Value) OrElse Convert.ToString(e.Value) = "") AndAlso
               TypeOf DocumentDate.EditValue Is Date Then
                e.DisplayText = CDate(DocumentDate.EditValue).ToString("d", Globalization.CultureInfo.CurrentCulture)
            End If
            Return
        End If

        If Not _qaidSubLedgerApplied Then
            If e.Column Is colTreeName Then
                e.DisplayText = QaidAccountDisplayText(Convert.ToString(e.Value))
            ElseIf e.Column Is colCurrName Then
                ' Only the part before the first dash is shown, e.g. "USD-Dollar" displays "USD";
                ' text without a dash is shown whole.
                e.DisplayText = Convert.ToString(e.Value).Split("-"c)(0).Trim
            End If
            Return
        End If

        If e.Column Is colCurrName Then
            e.DisplayText = Convert.ToString(e.Value).Split("-"c)(0).Trim
            Return
        End If

        ' Combined text needs the row object, so group rows and columns other than account and
        ' project are left alone.
        If e.ListSourceRowIndex < 0 OrElse (e.Column IsNot colTreeName AndAlso e.Column IsNot colProjectName) Then Return

        Dim line As VelratoQaidLineDraft = TryCast(GridView1.GetRow(GridView1.GetRowHandle(e.ListSourceRowIndex)), VelratoQaidLineDraft)
        If line Is Nothing Then Return

        If e.Column Is colTreeName Then
            ' A line waiting for a party under a control account shows only that control account.
            If line.PendingControlTreeID > 0 Then
                e.DisplayText = SubLedgerAccountText("", line.TreeParentName, False)
            Else
                e.DisplayText = SubLedgerAccountText(line.TreeParentName, line.TreeName, line.HasPendingParty)
            End If
        Else
            ' The item is appended only when both project and item IDs are set.
            e.DisplayText = SubLedgerProjectText(line.ProjectName, line.ProjectItemName,
                                                 line.ProjectID > 0 AndAlso line.ProjectItemID > 0)
        End If
    End Sub

    ''' <summary>
    ''' Puts the line into the pending-party state: no account yet, the chosen party and its control
    ''' account recorded, and the control account's "number-name" text loaded so the display logic
    ''' can parse it.
    ''' </summary>
    Private Sub QaidQuickApplyPendingParty(line As VelratoQaidLineDraft, partyID As Long, partyName As String, controlTreeID As Long)
        line.TreeID = 0
        line.PartyID = partyID
        line.PartyName = partyName
        line.PendingControlTreeID = controlTreeID
        line.TreeName = partyName
        line.TreeParentName = Convert.ToString(OBJ.GetValue("SELECT TreeNum+'-'+TreeName AS TreeName FROM TblTree WHERE TreeID=" & controlTreeID.ToString(Globalization.CultureInfo.InvariantCulture), "TreeName"))
    End Sub

    Private Sub QaidQuickSetPartyName(line As VelratoQaidLineDraft)
        ' A pending-party line (no account, control account set) returns at once so the chosen
        ' party is not wiped.
        If line Is Nothing OrElse (line.TreeID <= 0 AndAlso line.PendingControlTreeID > 0) Then Return

        line.PartyID = 0
        line.PendingControlTreeID = 0
        line.PartyName = ""

        ' Party fields stay cleared unless the line has an account and the sub-ledger layout is
        ' active.
        If line.TreeID <= 0 OrElse Not QaidSubLedgerLayoutActive() Then Return

        Dim accountID As String = line.TreeID.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim table As DataTable = OBJ.GetDataTable("SELECT " & VelratoPartyLinkService.PartyIdentitySql(accountID, False) & " AS PartyID," &
                                                  VelratoPartyLinkService.PartyIdentitySql(accountID, True) & " AS ControlTreeID," &
                                                  VelratoPartyLinkService.PartyNameSql(accountID) & " AS PartyName")
        ' Party fields are filled only when the query returns exactly one row; otherwise they stay
        ' cleared.
        If table IsNot Nothing AndAlso table.Rows.Count = 1 Then
            line.PartyID = CLng(OBJ.ToDec(table.Rows(0)("PartyID"), Nothing))
            line.PendingControlTreeID = CLng(OBJ.ToDec(table.Rows(0)("ControlTreeID"), Nothing))
            line.PartyName = Convert.ToString(table.Rows(0)("PartyName"))
        End If
    End Sub

    Private Sub QaidShowColumn(column As GridColumn)
        If Not QaidColumnAvailable(column) Then Return

        ' The position comes from the default layout, then special cases place the project item
        ' right after the project and the movement type right after the work order.
        Dim index As Integer = -1
        If _qaidDefaultColumns IsNot Nothing Then
            If Not _qaidDefaultColumns.TryGetValue(column.Name, index) Then index = -1
        End If
        If column Is colProjectItemName AndAlso colProjectName.Visible Then
            index = colProjectName.VisibleIndex + 1
        End If
        If column Is colGarmetraAmalHarakaType AndAlso colGarmetraAmalName.Visible Then
            index = colGarmetraAmalName.VisibleIndex + 1
        End If

        column.Visible = True
        ' With no known position the column takes the note's slot, pushing the note right;
        ' Math.Max guards against a hidden note reporting -1.
        If index < 0 Then index = Math.Max(0, colNote.VisibleIndex)
        column.VisibleIndex = index
        QaidEnsureAccountFirst()
    End Sub

    Private Sub BtnGridOptions_Click(sender As Object, e As EventArgs) Handles BtnGridOptions.Click
        Dim menu As New DXPopupMenu()

        For Each column As GridColumn In QaidOptionalColumns()
            Dim item As New DXMenuCheckItem(column.GetCaption(), column.Visible)
            ' Each check item toggles its own column; the loop variable is a fresh variable per
            ' iteration, so each handler keeps its column.
            AddHandler item.CheckedChanged, Sub(s, args) QaidToggleOptionalColumn(column, CType(s, DXMenuCheckItem).Checked)
            menu.Items.Add(item)
        Next

        Dim resetItem As New DXMenuItem("إعادة الأعمدة الافتراضية", Sub() QaidResetOptionalColumns())
        resetItem.BeginGroup = True
        resetItem.SvgImage = TryCast(New ComponentResourceManager(GetType(FrmQaidMaly)).GetObject("GridOptionsReset.SvgImage"), SvgImage)
        menu.Items.Add(resetItem)

        MenuManagerHelper.ShowMenu(menu, LookAndFeel, Nothing, BtnGridOptions, New Point(0, BtnGridOptions.Height))
    End Sub

    Friend Sub QaidToggleOptionalColumn(column As GridColumn, visible As Boolean)
        If column Is Nothing Then Return

        ' The currency name column is left out of the visibility scan and carried over only from
        ' the previous preference set, so its entry follows the stored preference rather than its
        ' current on-screen state.
        Dim visibleOptional As HashSet(Of String) = New HashSet(Of String)(
            QaidOptionalColumns().Where(Function(c) c.Visible AndAlso c IsNot colCurrName).Select(Function(c) c.Name),
            StringComparer.Ordinal)

        If _qaidVisibleOptional IsNot Nothing AndAlso _qaidVisibleOptional.Contains(colCurrName.Name) Then
            visibleOptional.Add(colCurrName.Name)
        End If

        If visible Then
            visibleOptional.Add(column.Name)
        Else
            visibleOptional.Remove(column.Name)
        End If

        _qaidVisibleOptional = visibleOptional
        QaidApplyUserColumns()
        ' Names are sorted ordinally so the same selection always saves the same string, with the
        ' version prefix in front.
        QaidSaveColumnPrefs(QaidColumnsValuePrefixV2 & String.Join(",", visibleOptional.OrderBy(Function(name) name, StringComparer.Ordinal)))
    End Sub

    Friend Sub QaidResetOptionalColumns()
        ' Clearing the preference set and saving an empty value returns the grid to defaults:
        ' columns absent from the default map are hidden and default ones are shown in place.
        _qaidVisibleOptional = Nothing
        ' BeginUpdate/EndUpdate batch the visibility changes into one redraw; EndUpdate sits in
        ' Finally so the view is released even if a column change throws.
        GridView1.BeginUpdate()
        Try
            For Each column As GridColumn In QaidOptionalColumns()
                Dim index As Integer = -1
                If _qaidDefaultColumns IsNot Nothing Then
                    If Not _qaidDefaultColumns.TryGetValue(column.Name, index) Then index = -1
                End If
                If index < 0 Then
                    column.Visible = False
                ElseIf Not column.Visible Then
                    QaidShowColumn(column)
                End If
            Next
        Finally
            GridView1.EndUpdate()
        End Try
        QaidApplyUserColumns()
        QaidSaveColumnPrefs("")
    End Sub

    Private Sub QaidSaveColumnPrefs(value As String)
        ' Any exception is ignored so a failed preference write does not interrupt the grid.
        Try
            VelratoUserScreenOptionService.Save(VelratoFinancialStatementsSchemaService.ResolveConnectionString(Nothing), MedicalClinicalSql.UserNo(),
                                             "FrmQaidMaly", "QuickGrid.OptionalColumns", value)
        Catch
        End Try
    End Sub

    Private Sub QaidLayoutRestored(view As Object)
        ' The re-apply is queued with BeginInvoke so it runs after the restore finishes; the
        ' checks skip it once the form is disposing or has no handle, since BeginInvoke needs a
        ' live handle.
        If view Is GridView1 AndAlso Not IsDisposed AndAlso Not Disposing AndAlso IsHandleCreated Then
            BeginInvoke(New MethodInvoker(AddressOf QaidApplyUserColumns))
        End If
    End Sub

    Friend Sub QaidAttachLayoutHook()
        ' The number-display hook is attached only once and kept for disposal on detach.
        If _qaidNumberDisplay Is Nothing Then
            Dim connectionString As String = OBJ.SQLconn.ConnectionString
            _qaidNumberDisplay = VelratoNumberDisplayHooks.AttachGrid(Me, GridView1, connectionString,
                Function() OBJ.SQLconn.ConnectionString, VelratoNumberDisplayHooks.JournalFields(), Nothing, Nothing)
        End If
        ' Removing before adding keeps repeated calls from subscribing twice to the shared event.
        RemoveHandler VelratoScreenLayoutService.LayoutRestored, AddressOf QaidLayoutRestored
        AddHandler VelratoScreenLayoutService.LayoutRestored, AddressOf QaidLayoutRestored
    End Sub

    Friend Sub QaidDetachLayoutHook()
        ' Detaching on close drops the form from the shared event's handler list and disposes the
        ' number-display hook.
        If _qaidNumberDisplay IsNot Nothing Then _qaidNumberDisplay.Dispose()
        _qaidNumberDisplay = Nothing
        RemoveHandler VelratoScreenLayoutService.LayoutRestored, AddressOf QaidLayoutRestored
    End Sub

    Private Sub QaidQuickFormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        QaidDetachLayoutHook()
    End Sub

    Private Sub GridView1_QuickRowCellClick(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellClickEventArgs) Handles GridView1.RowCellClick
        If Not _qaidQuickGridEnabled OrElse e Is Nothing OrElse e.RowHandle < 0 OrElse e.Column Is Nothing Then Return
        ' Only a click on the options column, or a double-click on the index column, opens the
        ' dialog.
        If e.Column IsNot colLineOptions AndAlso (e.Column IsNot colGridIndex OrElse e.Clicks < 2) Then Return

        GridView1.FocusedRowHandle = e.RowHandle
        e.Handled = True
        ' Opening is deferred so the grid finishes processing the click before a modal dialog
        ' appears.
        BeginInvoke(New MethodInvoker(AddressOf QaidQuickOpenLineOptions))
    End Sub

    Friend Sub QaidQuickOpenLineOptions()
        If Not _qaidQuickGridEnabled OrElse IsDisposed OrElse Disposing Then Return
        Dim line As VelratoQaidLineDraft = QaidQuickCurrentLine()
        ' A pending edit is posted first; if the editor rejects its value the dialog is not
        ' opened.
        If line Is Nothing OrElse (GridView1.ActiveEditor IsNot Nothing AndAlso Not GridView1.PostEditor()) Then Return

        GridView1.UpdateCurrentRow()
        Dim canEdit As Boolean = QaidQuickCanEdit()
        ' Editing sessions claim the Searching entry state; if it is already busy nothing opens,
        ' and Complete in Finally releases it however the dialog ends.
        If canEdit AndAlso Not _qaidQuickState.TryBegin(VelratoQaidEntryState.Searching) Then Return

        Dim clientKey As Guid = line.ClientKey
        Dim save As Boolean
        Try
            Using options As New FrmQaidLineOptions() With {.Line = line,
                                                            .CanEditLine = canEdit,
                                                            .AllowCostCenter = Not TreeCostName.ReadOnly,
                                                            .AllowWorkOrder = GarmetraAmalName.Enabled AndAlso Not GarmetraAmalName.ReadOnly,
                                                            .ShowProject = colProjectName.Visible OrElse SilaDimensionUi.ProjectsEnabled(),
                                                            .AllowProject = QaidProjectName.Enabled AndAlso Not QaidProjectName.ReadOnly,
                                                            .BranchText = If(BranchName.Visible, BranchName.Text.Trim, "")}
                options.ShowDialog(Me)
                save = options.Saved
            End Using
        Finally
            If canEdit Then _qaidQuickState.Complete()
        End Try

        ' The line is looked up again by its client key after the dialog; if it is no longer in
        ' the book, nothing further is done.
        line = _qaidQuickBook.FindByClientKey(clientKey)
        If line Is Nothing Then Return

        GridView1.RefreshData()
        ' Only a saved dialog on a line that has started is written back; a failed or incomplete
        ' save focuses the problem instead of the note.
        If save AndAlso line.HasStarted Then
            Dim result As VelratoQaidLineSaveResult = QaidQuickSaveLine(line, True, True)
            If result.Status = SilaQaidLineSaveStatus.Failed OrElse result.Status = SilaQaidLineSaveStatus.Incomplete Then
                QaidQuickFocusSaveIssue(line, result, colNote)
                Return
            End If
        End If

        QaidQuickFocusLine(line, colNote, False)
    End Sub

    ''' <summary>
    ''' Editing requires the quick grid to be enabled and loaded without failure, no settlement
    ''' mode, an enabled row group, an editable document, a wait flag of 1 and a delete flag other
    ''' than 1.
    ''' </summary>
    Private Function QaidQuickCanEdit() As Boolean
        Return _qaidQuickGridEnabled AndAlso
               Not _qaidQuickLoading AndAlso
               Not _qaidQuickLoadFailed AndAlso
               Not BarQaidTaswya AndAlso
               GroupQaidRow.Enabled AndAlso
               QaidCanEditLoadedDocument() AndAlso
               OBJ.ToDec(DocumentWait.Text, Nothing) = 1 AndAlso
               OBJ.ToDec(Del.Text, Nothing) <> 1
    End Function

End Class
