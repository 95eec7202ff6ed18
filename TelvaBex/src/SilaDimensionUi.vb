Imports System
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraLayout

''' <summary>Shared (project / branch) field &amp; layout logic used by entry forms.</summary>
Public NotInheritable Class SilaDimensionUi

    ''' <summary>The gap between two editors sharing a row.</summary>
    Private Const RowGap As Integer = 6

    ' The project ID is the stable value (it lives in a hidden box); the project NAME is the
    ' user-facing display, optionally extended with the chosen item: "ProjectName ◂ ItemName".
    Public Const ProjectItemSeparator As String = " ◂ "

    ''' <summary>
    ''' Only shared members exist, and the private constructor prevents instances.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function ProjectsEnabled() As Boolean
        Return VelratoProjectSettings.IsEnabledCached()
    End Function

    ' The project field stays visible but is read-only unless the user holds ChangeProject.
    Public Shared Function CanChangeProject() As Boolean
        Return SilaPermissionEvaluator.CanExecuteLegacyField("ChangeProject", False)
    End Function

    ''' <summary>Show / hide the project field of an entry form according to the project settings.
    ''' When rowEditor is given, the row editor is narrowed to share the row with the project name.
    ''' itemIdEdit, when given, wires the display that appends the project's item to its name
    ''' ("ProjectName ◂ ItemName").</summary>
    Public Shared Function ApplyProjectField(nameEdit As Control, label As Control,
                                             Optional rowEditor As Control = Nothing, Optional rowLabel As Control = Nothing,
                                             Optional sharedRight As Integer = -1,
                                             Optional idEdit As Control = Nothing, Optional itemIdEdit As Control = Nothing) As Boolean
        Dim isOn = ProjectsEnabled()
        If nameEdit IsNot Nothing Then nameEdit.Visible = isOn
        If label IsNot Nothing Then label.Visible = isOn
        ' When projects are off or there is no name edit, the field is only hidden, and the
        ' rest of the setup is skipped.
        If Not isOn OrElse nameEdit Is Nothing Then Return False
        ' Enabled is set again on every call, so a change of permission applies at the next
        ' call.
        nameEdit.Enabled = CanChangeProject()
        If rowEditor IsNot Nothing Then ShareRow(rowEditor, rowLabel, nameEdit, sharedRight)
        If itemIdEdit IsNot Nothing Then WireProjectItemDisplay(idEdit, nameEdit, itemIdEdit)
        Return True
    End Function

    ''' <summary>Name edits whose item display is already wired, and name edits currently being
    ''' re-decorated (a guard that stops the handlers from reacting to their own change).</summary>
    Private Shared ReadOnly DisplayWired As New Runtime.CompilerServices.ConditionalWeakTable(Of Control, Object)
    Private Shared ReadOnly DisplayRefreshing As New HashSet(Of Control)

    ' Wires the item display once per name edit: any change of the item id, the name or the
    ' project id re-decorates the name.
    Private Shared Sub WireProjectItemDisplay(idEdit As Control, nameEdit As Control, itemIdEdit As Control)
        Dim stored As Object = Nothing
        ' The table holds its keys weakly, so it does not keep disposed edits alive. Wiring
        ' once prevents duplicate handlers, which would each refresh the display. Only the
        ' key's presence matters; a later call with other edits keeps the first wiring.
        If DisplayWired.TryGetValue(nameEdit, stored) Then Return
        DisplayWired.Add(nameEdit, itemIdEdit)
        ' The handler keeps the edits passed on the first call for this name edit.
        Dim refresh = New EventHandler(Sub(sender, e) RefreshProjectDisplay(idEdit, nameEdit, itemIdEdit))
        AddHandler itemIdEdit.TextChanged, refresh
        AddHandler nameEdit.TextChanged, refresh
        If idEdit IsNot Nothing Then AddHandler idEdit.TextChanged, refresh
    End Sub

    ''' <summary>Re-composes the name edit as "ProjectName ◂ ItemName" from its base text and the
    ''' current item id.</summary>
    Public Shared Sub RefreshProjectDisplay(idEdit As Control, nameEdit As Control, itemIdEdit As Control)
        If nameEdit Is Nothing OrElse itemIdEdit Is Nothing Then Return
        If DisplayRefreshing.Contains(nameEdit) Then Return
        Dim value = If(nameEdit.Text, "")
        ' Only the text before the first separator counts as the project name, so a new item
        ' replaces the old item part instead of being appended. Example: "Tower ◂ Piling" with
        ' the item id set to 7 gives "Tower ◂ " plus the name of item 7. With the item id
        ' cleared it gives "Tower".
        Dim sep = value.IndexOf(ProjectItemSeparator, StringComparison.Ordinal)
        Dim baseText = If(sep >= 0, value.Substring(0, sep), value)
        Dim baseId = If(idEdit Is Nothing, 0L, SilaDimensionTags.ToId(idEdit.Text))
        Dim itemId = SilaDimensionTags.ToId(itemIdEdit.Text)
        ' A project id without a displayed name (e.g. while loading) resolves its name here.
        Dim full As String
        ' No project id and no name clears the display, even when an item id is still set.
        If baseId = 0L AndAlso baseText.Trim.Length = 0 Then
            full = ""
        ElseIf itemId > 0L Then
            ' The project name is fetched only when an id exists but no name is shown.
            ' Otherwise the typed or loaded text is kept.
            Dim name = If(baseId > 0L AndAlso baseText.Trim.Length = 0, ProjectName(baseId), baseText)
            full = name & ProjectItemSeparator & ProjectItemName(itemId)
        Else
            full = baseText
        End If
        ' When nothing changes, nothing is written, so no extra TextChanged cascade is
        ' started.
        If String.Equals(value, full, StringComparison.Ordinal) Then Return
        ' Assigning Text raises TextChanged, and that calls this method again through the
        ' wired handlers. The guard entry makes that nested call return at once. Finally
        ' removes the entry even if the assignment throws; a leftover entry would freeze this
        ' edit's display for good.
        DisplayRefreshing.Add(nameEdit)
        Try
            nameEdit.Text = full
        Finally
            DisplayRefreshing.Remove(nameEdit)
        End Try
    End Sub

    ''' <summary>The project name without the displayed "◂ item" part — for code paths that
    ''' match the project by name.</summary>
    Public Shared Function ProjectPart(displayText As String) As String
        Dim value = If(displayText, "")
        Dim sep = value.IndexOf(ProjectItemSeparator, StringComparison.Ordinal)
        ' Only the first separator splits the text, and both parts are trimmed. "Tower ◂
        ' Piling" gives "Tower" here and "Piling" from ItemPart.
        Return (If(sep >= 0, value.Substring(0, sep), value)).Trim
    End Function

    ''' <summary>The displayed "◂ item" part, empty when no item is shown.</summary>
    Public Shared Function ItemPart(displayText As String) As String
        Dim value = If(displayText, "")
        Dim sep = value.IndexOf(ProjectItemSeparator, StringComparison.Ordinal)
        Return (If(sep >= 0, value.Substring(sep + ProjectItemSeparator.Length), "")).Trim
    End Function

    ''' <summary>The project ITEM's name by its id (empty for no item / missing table).</summary>
    Public Shared Function ProjectItemName(projectItemId As Object) As String
        ' A zero id returns an empty name without a query.
        Dim id = SilaDimensionTags.ToId(projectItemId)
        If id = 0L Then Return ""
        Try
            ' When the item table does not exist, the query returns an empty name instead of
            ' failing.
            Return TelvaBexModule.OBJ.GetValue("IF OBJECT_ID(N'dbo.TblProjectItem',N'U') IS NULL SELECT N'' AS ItemName ELSE SELECT ISNULL(ItemName,N'') AS ItemName FROM TblProjectItem WHERE ProjectItemID=" & id.ToString(CultureInfo.InvariantCulture), "ItemName").Trim
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>Opens the project picker with its items visible and sets the project id, the
    ''' item id and the display name. Then suggests the project's default cost center.
    ''' Returns False when cancelled.</summary>
    Public Shared Function PickProjectAndItem(idEdit As Control, nameEdit As Control, itemIdEdit As Control, ParamArray costCenterIdNamePairs As Control()) As Boolean
        Dim newId As Long, newName As String, newItemId As Long, newItemName As String
        Using f As New FrmProject
            f.FormBorderStyle = FormBorderStyle.FixedToolWindow
            f.PickerShowItems = True
            f.ShowDialog((If(nameEdit, idEdit))?.FindForm())
            ' ReturnedNo 0 means the picker was cancelled, and the fields are left untouched.
            If f.ReturnedNo = 0 Then Return False
            newId = f.ReturnedNo
            newName = f.ReturnedName
            newItemId = f.ReturnedItemNo
            newItemName = f.ReturnedItemName
        End Using
        ' While writing, the name edit is marked as refreshing so the display handlers stay
        ' quiet; the composed name is written directly.
        If itemIdEdit IsNot Nothing Then DisplayRefreshing.Add(nameEdit)
        Try
            If itemIdEdit IsNot Nothing Then itemIdEdit.Text = If(newItemId > 0L, newItemId.ToString(CultureInfo.InvariantCulture), "")
            idEdit.Text = newId.ToString(CultureInfo.InvariantCulture)
            ' The item part is added only when an item edit was passed and an item was chosen.
            ' Otherwise the plain project name is written.
            nameEdit.Text = If(newItemId > 0L AndAlso itemIdEdit IsNot Nothing, newName & ProjectItemSeparator & newItemName, newName)
        Finally
            If itemIdEdit IsNot Nothing Then DisplayRefreshing.Remove(nameEdit)
        End Try
        ' Runs after the project fields are written, and fills only empty cost-centre pairs.
        SuggestDefaultCostCenter(newId, costCenterIdNamePairs)
        Return True
    End Function

    ''' <summary>Opens the project-item picker for the currently entered project and writes the
    ''' chosen item id and name. Returns False when no project is entered or nothing was picked.</summary>
    Public Shared Function PickProjectItem(projectIdEdit As Control, itemIdEdit As Control, itemNameEdit As Control) As Boolean
        Dim projectId = If(projectIdEdit Is Nothing, 0L, SilaDimensionTags.ToId(projectIdEdit.Text))
        If projectId = 0L OrElse itemIdEdit Is Nothing OrElse itemNameEdit Is Nothing Then Return False
        Using f As New FrmProject
            f.FormBorderStyle = FormBorderStyle.FixedToolWindow
            f.PickerShowItems = True
            f.PickerProjectID = projectId
            f.ShowDialog(itemNameEdit.FindForm())
            ' Picking a project without an item counts as nothing picked, and the fields are
            ' left untouched.
            If f.ReturnedNo = 0 OrElse f.ReturnedItemNo = 0 Then Return False
            itemIdEdit.Text = f.ReturnedItemNo.ToString(CultureInfo.InvariantCulture)
            itemNameEdit.Text = f.ReturnedItemName
        End Using
        Return True
    End Function

    ''' <summary>Is a project required for this account? Only when the ProjectRequired setting is
    ''' on and the account is a profit-and-loss account.</summary>
    Public Shared Function ProjectRequiredFor(treeId As Long) As Boolean
        ' An account id of 0 or less never requires a project.
        If treeId <= 0 OrElse Not VelratoProjectSettings.IsRequiredCached() Then Return False
        Return SilaAccountClassService.IsProfitAndLossAccount(treeId)
    End Function

    ''' <summary>Ensures a project is present before saving when it is required for the account.
    ''' Otherwise the project field is left untouched.</summary>
    Public Shared Function EnsureRequiredProjectFor(treeId As Long, idEdit As Control, nameEdit As Control, Optional itemIdEdit As Control = Nothing) As Boolean
        If Not ProjectRequiredFor(treeId) Then Return True
        Return EnsureProjectChosen(idEdit, nameEdit, itemIdEdit)
    End Function

    ''' <summary>Like <see cref="EnsureRequiredProjectFor"/> for forms that post several accounts
    ''' at once: a project is required as soon as ANY of them requires one.</summary>
    Public Shared Function EnsureRequiredProjectForAny(treeIds As IEnumerable(Of Long), idEdit As Control, nameEdit As Control, Optional itemIdEdit As Control = Nothing) As Boolean
        ' An empty or missing list, or the setting being off, never blocks the save. The loop
        ' stops at the first account that needs a project, so the user is asked at most once.
        If treeIds Is Nothing OrElse Not VelratoProjectSettings.IsRequiredCached() Then Return True
        For Each treeId In treeIds
            If ProjectRequiredFor(treeId) Then Return EnsureProjectChosen(idEdit, nameEdit, itemIdEdit)
        Next
        Return True
    End Function

    ''' <summary>Asks for a project when none is entered; warns and returns False when still none.</summary>
    Private Shared Function EnsureProjectChosen(idEdit As Control, nameEdit As Control, itemIdEdit As Control) As Boolean
        ' Without both edits the save is not blocked.
        If idEdit Is Nothing OrElse nameEdit Is Nothing Then Return True
        If SilaDimensionTags.ToId(idEdit.Text) > 0 Then Return True
        ' The picker is offered only when the field is editable and the user holds
        ' ChangeProject. Otherwise the warning comes at once.
        If nameEdit.Enabled AndAlso CanChangeProject() Then
            If itemIdEdit IsNot Nothing Then
                PickProjectAndItem(idEdit, nameEdit, itemIdEdit)
            Else
                PickProject(idEdit, nameEdit)
            End If
            ' The id is checked again because the picker may have been cancelled.
            If SilaDimensionTags.ToId(idEdit.Text) > 0 Then Return True
        End If
        XtraMessageBox.Show("الرجـاء إختـيار المشروع أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return False
    End Function

    ''' <summary>Project budget interaction for one tested line: a blocking crossing needs the
    ''' SkipProjectBudget permission and a confirmation; other alerts ask once. An accepted alert
    ''' is marked so it is not asked again. Returns False when the save must be cancelled.</summary>
    Public Shared Function ConfirmProjectBudget(owner As IWin32Window, alert As VelratoProjectBudgetAlert, cs As String) As Boolean
        If alert Is Nothing OrElse Not alert.NeedsAttention Then Return True
        Dim plannedText = VelratoProjectStatementService.Amount(alert.Planned)
        Dim actualText = VelratoProjectStatementService.Amount(alert.ActualAfter)
        ' A blocking alert asks for confirmation only after the SkipProjectBudget permission
        ' check has passed.
        If alert.Block Then
            ' Without the permission the save is refused.
            If Not SilaPermissionEvaluator.CanExecuteLegacyField("SkipProjectBudget", False) Then
                XtraMessageBox.Show(owner, "لا يمكن الحفظ: بند «" & alert.ItemName & "» في المشروع «" & alert.ProjectName & "» سيتجاوز المخطط (" & actualText & " من " & plannedText & ")." & System.Environment.NewLine & "راجع موازنة البند، أو اطلب الحفظ ممن يملك صلاحية «تجاوز موازنة بنود المشروع».", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            If XtraMessageBox.Show(owner, "سيتجاوز بند «" & alert.ItemName & "» في المشروع «" & alert.ProjectName & "» المخطط (" & actualText & " من " & plannedText & "). هل تريد الاستمرار في الحفظ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then Return False
            ' The alert is marked only after the user answers Yes. A No cancels the save and
            ' leaves the alert unmarked, so the question is asked again on the next save.
            SilaProjectItemService.MarkAlerted(cs, alert.ProjectItemID, alert.Threshold)
            Return True
        End If
        Dim message As String
        ' A threshold of 100 or more means the plan is exceeded. A lower value is reported as
        ' the percentage reached, e.g. 80 gives "reached 80% of plan".
        If alert.Threshold >= 100 Then
            message = "تجاوز بند «" & alert.ItemName & "» في المشروع «" & alert.ProjectName & "» المخطط: الفعلي " & actualText & " والمخطط " & plannedText & "."
        Else
            message = "بلغ بند «" & alert.ItemName & "» في المشروع «" & alert.ProjectName & "» " & alert.Threshold.ToString(CultureInfo.InvariantCulture) & "% من المخطط (" & actualText & " من " & plannedText & ")."
        End If
        If XtraMessageBox.Show(owner, message & System.Environment.NewLine & "هل تريد الاستمرار في الحفظ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Information) <> DialogResult.Yes Then Return False
        SilaProjectItemService.MarkAlerted(cs, alert.ProjectItemID, alert.Threshold)
        Return True
    End Function


    Public Shared Function ConfirmProjectItemBudget(owner As IWin32Window, itemIdEdit As Control,
                                                    debitTreeId As Long, creditTreeId As Long, amount As Decimal,
                                                    Optional replacedAmount As Decimal = 0D,
                                                    Optional documentType As Long = 0, Optional documentId As Long = 0) As Boolean
        If itemIdEdit Is Nothing Then Return True
        Return ConfirmProjectItemBudgetFor(owner, SilaDimensionTags.ToId(itemIdEdit.Text), debitTreeId, creditTreeId, amount, replacedAmount, documentType, documentId, 0)
    End Function

    ''' <summary>The same budget test by direct item id. When editing a posted document
    ''' (docType + docId) or a posted voucher line (qaidLineId), the amount already booked on the
    ''' item is added to the replaced amount so only the real excess is reported.</summary>
    Public Shared Function ConfirmProjectItemBudgetFor(owner As IWin32Window, item As Long,
                                                       debitTreeId As Long, creditTreeId As Long, amount As Decimal,
                                                       Optional replacedAmount As Decimal = 0D,
                                                       Optional documentType As Long = 0, Optional documentId As Long = 0,
                                                       Optional qaidLineId As Long = 0) As Boolean
        ' No item, or a zero or negative amount, means there is nothing to test, and the save
        ' is allowed.
        If item <= 0 OrElse amount <= 0D Then Return True
        Dim cs As String
        ' When no connection string can be resolved, the budget test is skipped and the save
        ' is allowed.
        Try
            cs = VelratoFinancialStatementsSchemaService.ResolveConnectionString("")
        Catch
            Return True
        End Try
        ' The booked amounts are added to whatever replaced amount the caller passed. Example:
        ' a posted document booked 500 on the item and is re-saved with 700; amount 700 goes
        ' in together with a replaced amount of 500.
        If documentId > 0 Then replacedAmount += SilaProjectItemService.DocumentItemAmount(cs, documentType, documentId, item)
        If qaidLineId > 0 Then replacedAmount += SilaProjectItemService.QaidLineItemAmount(cs, qaidLineId, item)
        Dim alert = SilaProjectItemService.EvaluateThresholdCrossing(cs, item, debitTreeId, creditTreeId, amount, replacedAmount)
        Return ConfirmProjectBudget(owner, alert, cs)
    End Function

    ''' <remarks>The schema check is cached per connection string.</remarks>
    Private Shared _itemsReady As Boolean
    Private Shared _itemsReadyConnection As String = ""

    Public Shared Function ProjectItemsReady() As Boolean
        Dim cs As String
        Try
            cs = VelratoFinancialStatementsSchemaService.ResolveConnectionString("")
        Catch
            ' A failed resolve returns False without touching the cache.
            Return False
        End Try
        ' The cached result is reused while the connection string stays the same. Only a
        ' different connection repeats the schema query.
        If String.Equals(_itemsReadyConnection, cs, StringComparison.Ordinal) Then Return _itemsReady
        Dim ready = SilaProjectItemService.SchemaReady(cs)
        _itemsReady = ready
        _itemsReadyConnection = cs
        Return ready
    End Function

    ''' <summary>Lets the row editor share one row with the dimension editor: when it reaches into
    ''' the dimension editor, it is narrowed to end at the dimension column (sharedRight when
    ''' given, otherwise left of the label before the dimension editor); the label follows.</summary>
    Public Shared Sub ShareRow(rowEditor As Control, rowLabel As Control, dimensionEditor As Control, Optional sharedRight As Integer = -1)
        ' Nothing changes when the row editor already ends at least RowGap left of the
        ' dimension editor.
        If rowEditor Is Nothing OrElse dimensionEditor Is Nothing OrElse rowEditor.Right <= dimensionEditor.Left - RowGap Then Return
        Dim labelWidth = If(rowLabel Is Nothing, 0, rowLabel.Width)
        ' Example: dimension editor Left 300, label width 60, RowGap 6 gives a column left of
        ' 300-6-60-6 = 228. The label moves to 234, and a row editor starting at 100 gets
        ' width 128, never less than 40.
        Dim dimensionColumnLeft = If(sharedRight > 0, sharedRight, dimensionEditor.Left - RowGap - labelWidth - RowGap)
        If rowLabel IsNot Nothing Then rowLabel.Left = dimensionColumnLeft + RowGap
        rowEditor.Width = Math.Max(40, dimensionColumnLeft - rowEditor.Left)
    End Sub

    ''' <summary>ShareRowFromLeft(rowEditor, dimensionLabel) — the row editor keeps its right edge
    ''' and starts just after the dimension label.</summary>
    Public Shared Sub ShareRowFromLeft(rowEditor As Control, dimensionLabel As Control)
        If rowEditor Is Nothing OrElse dimensionLabel Is Nothing Then Return
        Dim editorLeft = dimensionLabel.Right + RowGap
        ' Example: label Right 150 gives an editor left of 156. An editor at Left 100 with
        ' Right 300 becomes Left 156, width 144. An editor already starting at 156 or later is
        ' left alone.
        If rowEditor.Left >= editorLeft Then Return
        Dim keptRight = rowEditor.Right
        rowEditor.Left = editorLeft
        rowEditor.Width = Math.Max(40, keptRight - editorLeft)
    End Sub

    ''' <summary>If the editor (incl. its bottom margin) sticks below the parent's client area, the
    ''' nearest container that is not docked Left, Right or Fill grows by exactly the shortfall.</summary>
    Public Shared Sub GrowToShow(editor As Control, Optional margin As Integer = 8)
        If editor Is Nothing OrElse editor.Parent Is Nothing Then Return
        ' Example: editor bottom 190, margin 8, parent client height 180 gives a shortfall of
        ' 18.
        Dim shortfall = editor.Bottom + margin - editor.Parent.ClientSize.Height
        If shortfall <= 0 Then Return
        Dim container = editor.Parent
        ' The walk stops at the form, which is never resized. If only docked containers lie
        ' below it, nothing grows.
        While container IsNot Nothing AndAlso Not TypeOf container Is Form
            ' Containers docked Left, Right or Fill get their height from their parent's
            ' layout, so growing them would not last. The walk therefore moves up past them.
            Select Case container.Dock
                Case DockStyle.Left, DockStyle.Right, DockStyle.Fill
                    container = container.Parent
                    Continue While
            End Select
            container.Height += shortfall
            Return
        End While
    End Sub

    ''' <summary>Ensures a project is present before saving when the ProjectRequired setting is on;
    ''' otherwise the project field is left untouched.</summary>
    Public Shared Function EnsureRequiredProject(idEdit As Control, nameEdit As Control) As Boolean
        If idEdit Is Nothing OrElse nameEdit Is Nothing Then Return True
        If SilaDimensionTags.ToId(idEdit.Text) > 0 Then Return True
        ' Unlike EnsureRequiredProjectFor, only the setting is checked here, not the account.
        If Not VelratoProjectSettings.IsRequiredCached() Then Return True
        If nameEdit.Enabled AndAlso CanChangeProject() Then
            PickProject(idEdit, nameEdit)
            If SilaDimensionTags.ToId(idEdit.Text) > 0 Then Return True
        End If
        XtraMessageBox.Show("الرجـاء إختـيار المشروع أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return False
    End Function

    ''' <summary>Opens the project master form in picker mode and sets id + name. Then suggests the
    ''' project's default cost center (see SuggestDefaultCostCenter). Returns False when cancelled.</summary>
    Public Shared Function PickProject(idEdit As Control, nameEdit As Control, ParamArray costCenterIdNamePairs As Control()) As Boolean
        Dim newId As Long
        Using f As New FrmProject
            f.FormBorderStyle = FormBorderStyle.FixedToolWindow
            f.ShowDialog((If(nameEdit, idEdit))?.FindForm())
            If f.ReturnedNo = 0 Then Return False
            newId = f.ReturnedNo
            idEdit.Text = newId.ToString(CultureInfo.InvariantCulture)
            nameEdit.Text = f.ReturnedName
        End Using
        SuggestDefaultCostCenter(newId, costCenterIdNamePairs)
        Return True
    End Function

    ''' <summary>
    ''' One table is shared by the project filter, the branch field and the branch filter.
    ''' Whichever of these runs first on an edit wires it. A later call of another kind on the
    ''' same edit skips its own handlers.
    ''' </summary>
    Private Shared ReadOnly WiredFilters As New Runtime.CompilerServices.ConditionalWeakTable(Of Control, Object)

    ''' <summary>Configures a project lookup as a filter: the button or a click opens the project
    ''' picker, the delete button or Delete/Backspace clears it, Enter on an empty field picks.
    ''' The handlers are wired once per edit. Returns whether projects are enabled.</summary>
    Public Shared Function WireProjectFilter(idEdit As Control, nameEdit As ButtonEdit, label As Control) As Boolean
        If idEdit Is Nothing OrElse nameEdit Is Nothing Then Return False
        Dim isOn = ProjectsEnabled()
        nameEdit.Visible = isOn
        If label IsNot Nothing Then label.Visible = isOn
        ' The hidden filter is also emptied, so it holds no project while projects are off.
        If Not isOn Then
            ClearProject(idEdit, nameEdit)
            Return False
        End If
        nameEdit.Enabled = True
        Dim wiredId As Object = Nothing
        If WiredFilters.TryGetValue(nameEdit, wiredId) Then Return True
        WiredFilters.Add(nameEdit, idEdit)
        AddHandler nameEdit.ButtonClick, Sub(sender, e)
                                             ' The mark set here is consumed by the Click handler
                                             ' below. That way the same press clears the field
                                             ' without also opening the picker.
                                             If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
                                                 VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
                                                 ClearProject(idEdit, nameEdit)
                                             Else
                                                 PickProject(idEdit, nameEdit)
                                             End If
                                         End Sub
        AddHandler nameEdit.Click, Sub(sender, e)
                                       If Not VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
                                           PickProject(idEdit, nameEdit)
                                       End If
                                   End Sub
        AddHandler nameEdit.KeyDown, Sub(sender, e)
                                         If e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back Then
                                             ClearProject(idEdit, nameEdit)
                                             ' Handled stops the editor from also processing the
                                             ' key.
                                             e.Handled = True
                                         ElseIf e.KeyCode = Keys.Return AndAlso SilaDimensionTags.ToId(idEdit.Text) = 0 Then
                                             PickProject(idEdit, nameEdit)
                                         End If
                                     End Sub
        Return True
    End Function

    ''' <summary>WireProjectFilter + the standard layout hiding of a project field in ONE call.</summary>
    Public Shared Function ApplyProjectLayoutFilter(idEdit As Control, nameEdit As ButtonEdit, item As LayoutControlItem) As Boolean
        Dim isOn = WireProjectFilter(idEdit, nameEdit, Nothing)
        If item Is Nothing Then Return isOn
        If isOn Then
            item.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
        ElseIf item.Parent IsNot Nothing Then
            item.HideToCustomization()
        End If
        Return isOn
    End Function

    Public Shared Sub ClearProject(idEdit As Control, nameEdit As Control, Optional itemIdEdit As Control = Nothing)
        ' The item is cleared first, so any wired display drops its item part before the name
        ' is emptied. Branch fields are cleared through this method too.
        If itemIdEdit IsNot Nothing Then itemIdEdit.Text = ""
        If idEdit IsNot Nothing Then idEdit.Text = ""
        If nameEdit IsNot Nothing Then nameEdit.Text = ""
    End Sub

    ''' <summary>Suggests the project's default cost center (TblProject.DefaultTreeCostID) for any
    ''' number of (idEdit, nameEdit) pairs. A pair is only filled when its name edit is enabled and
    ''' visible and its id is empty.</summary>
    Public Shared Sub SuggestDefaultCostCenter(projectId As Long, ParamArray idNamePairs As Control())
        ' At least one (id, name) pair is needed. With an odd count the last control is
        ' ignored, e.g. 3 controls use only the pair (0, 1).
        If projectId <= 0 OrElse idNamePairs Is Nothing OrElse idNamePairs.Length < 2 Then Return
        Dim suggestedId As Long = 0
        Dim suggestedName As String = ""
        Try
            Dim dt = VelratoReadOnlyDataLoader.ExecuteDataTable("SELECT ISNULL(p.DefaultTreeCostID,0) AS TreeCostID, ISNULL(c.TreeCostName,N'') AS TreeCostName FROM TblProject p LEFT JOIN TblTreeCost c ON c.TreeCostID=p.DefaultTreeCostID WHERE p.ProjectID=" & projectId.ToString(CultureInfo.InvariantCulture), 30)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return
            suggestedId = SilaDimensionTags.ToId(dt.Rows(0)("TreeCostID"))
            suggestedName = Convert.ToString(dt.Rows(0)("TreeCostName"), CultureInfo.InvariantCulture)
        Catch
            Return
        End Try
        ' A cost centre is suggested only when it has both an id and a non-blank name.
        If suggestedId <= 0 OrElse suggestedName.Trim.Length = 0 Then Return
        For i = 0 To idNamePairs.Length - 2 Step 2
            Dim idEdit = idNamePairs(i), nameEdit = idNamePairs(i + 1)
            If idEdit Is Nothing OrElse nameEdit Is Nothing Then Continue For
            ' A pair that is hidden, disabled or already filled keeps its value.
            If nameEdit.Enabled AndAlso nameEdit.Visible AndAlso SilaDimensionTags.ToId(idEdit.Text) = 0 Then
                idEdit.Text = suggestedId.ToString(CultureInfo.InvariantCulture)
                nameEdit.Text = suggestedName
            End If
        Next
    End Sub

    ''' <summary>Fills the project fields from a work-order row, only when they are empty. The item
    ''' id comes from ProjectItemID, or else is resolved from the GarmetraAmalID reference.</summary>
    Public Shared Sub FillProjectFromWorkOrder(workOrderRow As DataRow, idEdit As Control, nameEdit As Control, Optional itemIdEdit As Control = Nothing)
        If workOrderRow Is Nothing OrElse idEdit Is Nothing OrElse nameEdit Is Nothing OrElse Not workOrderRow.Table.Columns.Contains("ProjectID") _
                OrElse SilaDimensionTags.ToId(idEdit.Text) <> 0 OrElse Not nameEdit.Enabled Then Return
        Dim projectId = SilaDimensionTags.ToId(workOrderRow("ProjectID"))
        If projectId = 0 OrElse Not ProjectsEnabled() Then Return
        If itemIdEdit IsNot Nothing Then
            ' When the row has a ProjectItemID column, its value is used even if it is 0.
            ' GarmetraAmalID is consulted only when that column is missing.
            Dim itemId = If(workOrderRow.Table.Columns.Contains("ProjectItemID"), SilaDimensionTags.ToId(workOrderRow("ProjectItemID")), SilaDimensionTags.WorkOrderProjectItemId(If(workOrderRow.Table.Columns.Contains("GarmetraAmalID"), workOrderRow("GarmetraAmalID"), Nothing)))
            ' The item id is written before the project id and name. The plain name written
            ' last then raises TextChanged, and the wired handlers append " ◂ item" to it.
            itemIdEdit.Text = If(itemId > 0, itemId.ToString(CultureInfo.InvariantCulture), "")
        End If
        idEdit.Text = projectId.ToString(CultureInfo.InvariantCulture)
        nameEdit.Text = ProjectName(projectId)
    End Sub

    ''' <summary>The project name by ID (empty for 0).</summary>
    Public Shared Function ProjectName(projectId As Object) As String
        Dim id = SilaDimensionTags.ToId(projectId)
        If id = 0 Then Return ""
        Try
            Return TelvaBexModule.OBJ.GetValue("SELECT ProjectName FROM TblProject WHERE ProjectID=" & id.ToString(CultureInfo.InvariantCulture), "ProjectName").Trim
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>Show / hide the branch field of an entry form. Returns False when branches are not
    ''' active (field hidden and cleared). The handlers are wired once per edit; an empty field is
    ''' reset to the document's default branch.</summary>
    Public Shared Function ApplyBranchField(idEdit As Control, nameEdit As ButtonEdit, label As Control, Optional rowEditor As Control = Nothing) As Boolean
        If idEdit Is Nothing OrElse nameEdit Is Nothing Then Return False
        Dim isOn = SilaBranchSession.Active()
        nameEdit.Visible = isOn
        If label IsNot Nothing Then label.Visible = isOn
        If Not isOn Then
            ClearProject(idEdit, nameEdit)
            Return False
        End If
        nameEdit.Enabled = SilaBranchSession.CanChangeBranch()
        ' The properties of a ButtonEdit derive from RepositoryItemTextEdit, so this cast
        ' holds for the parameter type.
        CType(nameEdit.Properties, RepositoryItemTextEdit).NullValuePrompt = "الفرع الرئيسي"
        If rowEditor IsNot Nothing AndAlso label IsNot Nothing Then ShareRowFromLeft(rowEditor, label)
        Dim wiredId As Object = Nothing
        If Not WiredFilters.TryGetValue(nameEdit, wiredId) Then
            WiredFilters.Add(nameEdit, idEdit)
            AddHandler nameEdit.ButtonClick, Sub(sender, e)
                                                 If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
                                                     VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
                                                     ResetDocumentBranch(idEdit, nameEdit)
                                                 Else
                                                     PickBranch(idEdit, nameEdit)
                                                 End If
                                             End Sub
            AddHandler nameEdit.Click, Sub(sender, e)
                                           If Not VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then PickBranch(idEdit, nameEdit)
                                       End Sub
            AddHandler idEdit.TextChanged, Sub(sender, e)
                                               ' On any change of the ID edit its display name is
                                               ' refreshed.
                                               Dim id = SilaDimensionTags.ToId(idEdit.Text)
                                               Dim text As String
                                               If id = 0 Then
                                                   text = ""
                                               ElseIf id = TelvaBexModule.CurrentBranchID Then
                                                   text = TelvaBexModule.CurrentBranchName
                                               Else
                                                   text = BranchName(id)
                                               End If
                                               ' The name is written only when it differs, which
                                               ' avoids a needless TextChanged.
                                               If nameEdit.Text <> text Then nameEdit.Text = text
                                           End Sub
        End If
        ' This runs on every call: an empty field is filled with the document's default
        ' branch.
        If SilaDimensionTags.ToId(idEdit.Text) = 0 AndAlso nameEdit.Text.Trim.Length = 0 Then ResetDocumentBranch(idEdit, nameEdit)
        Return True
    End Function

    ''' <summary>The branch name by ID (empty for 0 / on error).</summary>
    Public Shared Function BranchName(branchId As Long) As String
        If branchId <= 0 Then Return ""
        Try
            Return TelvaBexModule.OBJ.GetValue("SELECT BranchName FROM TblBranch WHERE BranchID=" & branchId.ToString(CultureInfo.InvariantCulture), "BranchName").Trim
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>Sets the default branch of a document (taking sheetBranchId into account when it is
    ''' allowed); clears the fields when branches are not active.</summary>
    Public Shared Sub ResetDocumentBranch(idEdit As Control, nameEdit As Control, Optional sheetBranchId As Long = 0)
        If idEdit Is Nothing OrElse nameEdit Is Nothing Then Return
        If SilaBranchSession.Active() Then
            ' sheetBranchId is used only when booking to it is allowed; otherwise 0 is passed.
            Dim defaultBranchId = SilaBranchSession.DocumentDefaultBranch(If(VelratoBranchScope.BookAllowed(sheetBranchId), sheetBranchId, 0))
            idEdit.Text = defaultBranchId.ToString(CultureInfo.InvariantCulture)
            nameEdit.Text = If(defaultBranchId = TelvaBexModule.CurrentBranchID, TelvaBexModule.CurrentBranchName, BranchName(defaultBranchId))
        Else
            idEdit.Text = ""
            nameEdit.Text = ""
        End If
    End Sub

    ''' <summary>Configures a report's branch filter. Users who see all branches (or scopedList
    ''' forms) may clear it; other users are reset to their default branch. The handlers are wired
    ''' once per edit.</summary>
    Public Shared Function WireBranchFilter(idEdit As Control, nameEdit As ButtonEdit, label As Control, Optional scopedList As Boolean = False) As Boolean
        If idEdit Is Nothing OrElse nameEdit Is Nothing Then Return False
        Dim isOn = SilaBranchSession.Active()
        nameEdit.Visible = isOn
        If label IsNot Nothing Then label.Visible = isOn
        If Not isOn Then
            ClearProject(idEdit, nameEdit)
            Return False
        End If
        nameEdit.Enabled = True
        Dim allBranches = SilaBranchSession.CanSeeAllBranches()
        CType(nameEdit.Properties, RepositoryItemTextEdit).NullValuePrompt = If(allBranches, "كل الفروع", If(scopedList, "كل فروعي", ""))
        ' Only users who see all branches, or scoped lists, keep an empty filter. This reset
        ' runs on every call, before the wiring check.
        If Not allBranches AndAlso Not scopedList AndAlso SilaDimensionTags.ToId(idEdit.Text) = 0 Then ResetDocumentBranch(idEdit, nameEdit)
        Dim wiredId As Object = Nothing
        If WiredFilters.TryGetValue(nameEdit, wiredId) Then Return True
        WiredFilters.Add(nameEdit, idEdit)
        AddHandler nameEdit.ButtonClick, Sub(sender, e)
                                             If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
                                                 VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
                                                 ClearBranchFilter(idEdit, nameEdit, scopedList)
                                             Else
                                                 PickReportBranch(idEdit, nameEdit)
                                             End If
                                         End Sub
        AddHandler nameEdit.Click, Sub(sender, e)
                                       If Not VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
                                           PickReportBranch(idEdit, nameEdit)
                                       End If
                                   End Sub
        AddHandler nameEdit.KeyDown, Sub(sender, e)
                                         If e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back Then
                                             ClearBranchFilter(idEdit, nameEdit, scopedList)
                                             e.Handled = True
                                         ElseIf e.KeyCode = Keys.Return AndAlso SilaDimensionTags.ToId(idEdit.Text) = 0 Then
                                             PickReportBranch(idEdit, nameEdit)
                                         End If
                                     End Sub
        Return True
    End Function

    ''' <summary>WireBranchFilter + the standard layout hiding of the field item in ONE call.</summary>
    Public Shared Function ApplyBranchLayoutFilter(idEdit As Control, nameEdit As ButtonEdit, item As LayoutControlItem) As Boolean
        Dim isOn = WireBranchFilter(idEdit, nameEdit, Nothing, False)
        If item Is Nothing Then Return isOn
        If isOn Then
            item.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
        ElseIf item.Parent IsNot Nothing Then
            item.HideToCustomization()
        End If
        Return isOn
    End Function

    ''' <summary>Shows / hides the project-item lookup (off when projects are off or the item schema
    ''' is not installed). A change of the project id clears the item. Returns whether it is on.</summary>
    Public Shared Function ApplyProjectItemLayoutFilter(projectIdEdit As Control, itemIdEdit As Control, itemNameEdit As Control, item As LayoutControlItem) As Boolean
        Dim isOn = ProjectsEnabled() AndAlso ProjectItemsReady()
        If item IsNot Nothing Then
            If isOn Then
                item.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
            ElseIf item.Parent IsNot Nothing Then
                item.HideToCustomization()
            End If
        End If
        If isOn AndAlso projectIdEdit IsNot Nothing AndAlso itemIdEdit IsNot Nothing AndAlso itemNameEdit IsNot Nothing Then
            ' Any change of the project id empties both item fields.
            AddHandler projectIdEdit.TextChanged, Sub(sender, e)
                                                      itemIdEdit.Text = ""
                                                      itemNameEdit.Text = ""
                                                  End Sub
        End If
        Return isOn
    End Function

    ''' <summary>Clears the report filter when the list is scoped or the user sees all branches,
    ''' otherwise resets it to the default branch.</summary>
    Private Shared Sub ClearBranchFilter(idEdit As Control, nameEdit As Control, scopedList As Boolean)
        ' An empty filter is allowed only for scoped lists or users who see all branches.
        If scopedList OrElse SilaBranchSession.CanSeeAllBranches() Then
            ClearProject(idEdit, nameEdit)
        Else
            ResetDocumentBranch(idEdit, nameEdit)
        End If
    End Sub

    ''' <summary>The report filter reset without dialog: branches inactive → cleared, otherwise as
    ''' ClearBranchFilter.</summary>
    Public Shared Sub ResetReportBranch(idEdit As Control, nameEdit As Control)
        If idEdit Is Nothing OrElse nameEdit Is Nothing Then Return
        If Not SilaBranchSession.Active() Then
            ClearProject(idEdit, nameEdit)
            Return
        End If
        ClearBranchFilter(idEdit, nameEdit, False)
    End Sub

    ''' <summary>"  الفرع: X" for a report window title — only with branches active, a set branch
    ''' and a name; empty otherwise.</summary>
    Public Shared Function BranchTitleSuffix(idEdit As Control, nameEdit As Control, Optional prefix As String = "  الفرع: ") As String
        If idEdit Is Nothing OrElse nameEdit Is Nothing OrElse Not SilaBranchSession.Active() Then Return ""
        ' A title suffix needs a positive branch id and a non-blank name.
        If SilaDimensionTags.ToId(idEdit.Text) <= 0 OrElse nameEdit.Text.Trim.Length = 0 Then Return ""
        Return prefix & nameEdit.Text.Trim
    End Function

    ''' <summary>Report picker: the allowed scope narrows the list
    ''' (<see cref="VelratoBranchScope.AllowedForPicker"/> via PickerFilterIds).</summary>
    Public Shared Function PickReportBranch(idEdit As Control, nameEdit As Control) As Boolean
        If idEdit Is Nothing OrElse nameEdit Is Nothing Then Return False
        Using f As New FrmBranch
            f.FormBorderStyle = FormBorderStyle.FixedToolWindow
            ' Unlike PickBranch, this picker lists only the branches the scope allows.
            f.PickerFilterIds = VelratoBranchScope.AllowedForPicker()
            f.ShowDialog()
            If f.ReturnedNo = 0 Then Return False
            idEdit.Text = f.ReturnedNo.ToString(CultureInfo.InvariantCulture)
            nameEdit.Text = f.ReturnedName
        End Using
        Return True
    End Function

    Public Shared Function PickBranch(idEdit As Control, nameEdit As Control) As Boolean
        ' A disabled field opens no picker, so a click cannot bypass CanChangeBranch.
        If idEdit Is Nothing OrElse nameEdit Is Nothing OrElse Not nameEdit.Enabled Then Return False
        Using f As New FrmBranch
            f.FormBorderStyle = FormBorderStyle.FixedToolWindow
            f.ShowDialog()
            If f.ReturnedNo = 0 Then Return False
            idEdit.Text = f.ReturnedNo.ToString(CultureInfo.InvariantCulture)
            nameEdit.Text = f.ReturnedName
        End Using
        Return True
    End Function
End Class
