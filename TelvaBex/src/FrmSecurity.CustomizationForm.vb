' Manages the per-group extras on the security form: book (document type) selections, custom
' drawing of the department and action lists, the scope editor, pinned workbench shortcuts and
' home-section collapse flags. The two book dialogs both work on the GroupSheetData table. Each
' applies its draft only if the same table and group number are still current when the dialog
' closes, then refreshes the sheet status. Pins are kept in PermissionGroupPins, keyed by source
' command name and reloaded for each group; edits are blocked until PermissionGroupPinsReady is
' set. PermissionWorkbenchSignature folds the tree rows, discount fields, pins, checked home
' sections and sheets into one string.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Legacy function books"
    ''' <summary>
    ''' Shows the legacy books button only when a legacy resource is focused and sheet data is
    ''' loaded. The caption counts assigned rows against every row whose ApplicationCode is one of
    ''' that resource's document types, so 3 assigned out of 5 matching rows gives "(3 / 5)".
    ''' </summary>
    Private Sub UpdateLegacyFunctionBooksButton()
        If LegacyFunctionBooks Is Nothing Then Return
        Dim legacyName As String = String.Empty
        Dim legacyResource As String = FocusedLegacyBookResource(legacyName)
        If legacyResource = String.Empty OrElse GroupSheetData Is Nothing Then
            LegacyFunctionBooks.Visible = False
            Return
        End If

        ' A HashSet gives a constant-time lookup for each sheet row, and duplicate document types
        ' collapse into one entry.
        Dim legacyTypes As New HashSet(Of Integer)(VelratoPermissionBookSelection.DocumentTypes(legacyResource))
        ' The query is turned into a list because it is enumerated twice, once for the assigned
        ' count and once for the total.
        Dim legacyBooks = GroupSheetData.Rows.Cast(Of DataRow)().Where(Function(book) legacyTypes.Contains(CInt(book("ApplicationCode")))).ToList()

        LegacyFunctionBooks.Text = "دفاتر " & legacyName &
            " (" & legacyBooks.Where(Function(book) CBool(book("Assigned"))).Count & " / " & legacyBooks.Count & ")"
        LegacyFunctionBooks.Visible = True
    End Sub

    Private Sub LegacyFunctionBooks_Click(sender As Object, e As EventArgs) Handles LegacyFunctionBooks.Click
        Dim legacyName As String = String.Empty
        Dim legacyResource As String = FocusedLegacyBookResource(legacyName)
        ' EnsureGroupNameForPermissionSelection comes last in the OrElse chain, so it is reached
        ' only when a resource and sheet data exist.
        If legacyResource = String.Empty OrElse GroupSheetData Is Nothing OrElse Not EnsureGroupNameForPermissionSelection() Then Return

        ' The table reference and group number are captured before the modal dialog, so a group
        ' switch while the dialog is open can be detected afterwards.
        Dim sourceData = GroupSheetData
        Dim expectedGroupNo = GroupNo.Text
        Try
            Using dialog As New FrmPermissionBooks(sourceData, legacyResource, legacyName)
                If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
                ' The reference check catches GroupSheetData being replaced by another table, and
                ' the text check catches a changed group number. Either case throws into the Catch
                ' below, so the draft is never written into another group's data.
                If Not Object.ReferenceEquals(sourceData, GroupSheetData) OrElse expectedGroupNo <> GroupNo.Text Then
                    Throw New InvalidOperationException("تغير الدور أثناء الاختيار؛ افتح الدفاتر من جديد.")
                End If
                VelratoPermissionBookSelection.ApplyDraft(sourceData, legacyResource, dialog.Selection)
                UpdateSheetStatus()
            End Using
        Catch ex As Exception
            ' Every exception in this block, including the group-change one, goes to the shared
            ' error dialog with its message attached.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSecurity.LegacyFunctionBooks_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same flow as the legacy button, but for the focused function row. It requires
    ''' the row's resource to have at least one document type.
    ''' </summary>
    Private Sub OpenFunctionBooks()
        Dim entry = SelectedPermissionFunction()
        If entry Is Nothing OrElse GroupSheetData Is Nothing OrElse
            VelratoPermissionBookSelection.DocumentTypes(entry.BookResource).Length = 0 OrElse
            Not EnsureGroupNameForPermissionSelection() Then Return

        Dim sourceData = GroupSheetData
        Dim expectedGroupNo = GroupNo.Text
        Try
            Using dialog As New FrmPermissionBooks(sourceData, entry.BookResource, entry.Caption)
                If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
                If Not Object.ReferenceEquals(sourceData, GroupSheetData) OrElse expectedGroupNo <> GroupNo.Text Then
                    Throw New InvalidOperationException("تغير الدور أثناء الاختيار؛ افتح الدفاتر من جديد.")
                End If
                VelratoPermissionBookSelection.ApplyDraft(sourceData, entry.BookResource, dialog.Selection)
                UpdateSheetStatus()
                ' After the draft is applied, the workbench is also refreshed so the function grid
                ' reflects the new selection.
                RefreshPermissionWorkbench()
            End Using
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSecurity.OpenFunctionBooks", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Paints each department entry with a square icon of HomeNoteRowHeight on the leading side, 10
    ''' px from the edge. The caption is drawn on one line with an ellipsis. Items that are not
    ''' PermissionDepartmentEntry leave Handled false and get default drawing.
    ''' </summary>
    Private Sub PermissionDepartments_DrawItem(sender As Object, e As ListBoxDrawItemEventArgs) Handles PermissionDepartments.DrawItem
        Dim entry = TryCast(e.Item, PermissionDepartmentEntry)
        If entry Is Nothing Then Return

        e.DrawItemBackground()
        Dim bounds = e.Bounds
        ' This centres the icon vertically: with a height of 40 and an icon size of 24, the top is
        ' bounds.Top + 8.
        Dim iconTop = bounds.Top + (bounds.Height - HomeNoteRowHeight) \ 2
        Dim iconLeft = If(PermissionDepartments.RightToLeft = RightToLeft.Yes,
            bounds.Right - HomeNoteRowHeight - 10,
            bounds.Left + 10)
        If entry.Icon IsNot Nothing Then e.Cache.DrawImage(entry.Icon, New Rectangle(iconLeft, iconTop, HomeNoteRowHeight, HomeNoteRowHeight))

        ' In both directions the text width drops twice the icon size, which leaves room for the
        ' icon plus padding.
        Dim textBounds = If(PermissionDepartments.RightToLeft = RightToLeft.Yes,
            New Rectangle(bounds.Left + 6, bounds.Top, bounds.Width - HomeNoteRowHeight - HomeNoteRowHeight, bounds.Height),
            New Rectangle(bounds.Left + HomeNoteRowHeight + 20, bounds.Top, bounds.Width - HomeNoteRowHeight - HomeNoteRowHeight, bounds.Height))
        Using style As New StringFormat
            style.Alignment = StringAlignment.Near
            style.LineAlignment = StringAlignment.Center
            style.Trimming = StringTrimming.EllipsisCharacter
            ' The right-to-left flag is added only for RTL lists; CType(0) adds no flag.
            style.FormatFlags = StringFormatFlags.NoWrap Or
                If(PermissionDepartments.RightToLeft = RightToLeft.Yes, StringFormatFlags.DirectionRightToLeft, CType(0, StringFormatFlags))
            e.Cache.DrawString(entry.Caption, e.Appearance.Font, e.Cache.GetSolidBrush(e.Appearance.ForeColor), textBounds, style)
        End Using
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Draws the default item first, then overlays a 16 px action icon near the left edge for RTL
    ''' or the right edge for LTR. An item may be a CheckedListBoxItem or a bare value, and
    ''' non-numeric ids get no icon.
    ''' </summary>
    Private Sub PermissionActions_DrawItem(sender As Object, e As ListBoxDrawItemEventArgs) Handles PermissionActions.DrawItem
        e.DefaultDraw()
        Dim item = TryCast(e.Item, CheckedListBoxItem)
        Dim rowID = If(item Is Nothing, e.Item, item.Value)
        If rowID Is Nothing OrElse Not IsNumeric(rowID) Then Return

        Dim icon = WorkbenchActionIcon(CInt(rowID))
        If icon Is Nothing Then Return

        Const iconSize = 16
        Dim iconLeft = If(PermissionActions.RightToLeft = RightToLeft.Yes,
            e.Bounds.Left + 8,
            e.Bounds.Right - iconSize - 8)
        ' The icon is centred vertically: with a row height of 24, its top is e.Bounds.Top + 4.
        e.Cache.DrawImage(icon, New Rectangle(iconLeft, e.Bounds.Top + (e.Bounds.Height - iconSize) \ 2, iconSize, iconSize))
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Maps the catalog action name found for the row's Access key to an icon resource. An unknown
    ''' row id returns Nothing, so no icon is drawn. A missing catalog definition gives an empty
    ''' name and falls to PermOtherSvg.
    ''' </summary>
    Private Function WorkbenchActionIcon(rowID As Integer) As Image
        Dim row = FindPermissionDataRow(rowID)
        If row Is Nothing Then Return Nothing

        Dim definition = SilaPermissionCatalog.Find(PermissionV2Key(row, "Access"))
        Dim actionName = If(definition Is Nothing, String.Empty, definition.ActionName)
        Dim icon As String
        Select Case actionName
            Case "Access", "Module" : icon = "PermAccessSvg"
            Case "Create" : icon = "PermCreateSvg"
            Case "Edit", "EditDraft", "EditApproved" : icon = "PermEditSvg"
            Case "Delete" : icon = "PermDeleteSvg"
            Case "Print" : icon = "PermPrintSvg"
            Case "Approve", "Confirm", "ApproveLarge", "VarianceAccept" : icon = "PermApproveSvg"
            Case "FromOrder" : icon = "PermCreateSvg"
            Case "Cancel" : icon = "PermCancelSvg"
            Case "Lock", "Unlock" : icon = "PermLockSvg"
            Case Else : icon = "PermOtherSvg"
        End Select
        Return WorkbenchIcon("action", icon, icon, 16)
    End Function

    ''' <summary>
    ''' Changes are ignored during a programmatic refresh or before the workbench is ready. Only
    ''' values 1 to 3 are written to ScopeMode, and the refresh runs even when nothing was written.
    ''' </summary>
    Private Sub PermissionScope_EditValueChanged(sender As Object, e As EventArgs) Handles PermissionScope.EditValueChanged
        If PermissionWorkbenchRefreshing OrElse Not PermissionWorkbenchReady Then Return
        Dim entry = SelectedPermissionFunction()
        If entry Is Nothing OrElse Not PermissionScope.Enabled Then Return
        If EnsureGroupNameForPermissionSelection() Then
            ' Convert.ToInt32 of Nothing returns 0, which is outside the accepted range, so
            ' nothing is stored.
            Dim value = Convert.ToInt32(PermissionScope.EditValue)
            If value >= 1 AndAlso value <= 3 Then FindPermissionDataRow(entry.RowID)("ScopeMode") = value
        End If
        RefreshPermissionWorkbench()
    End Sub

    ''' <summary>
    ''' Returns an empty string until the workbench is ready. Pin keys and home-section keys are
    ''' sorted ordinal case-insensitively, so dictionary order does not change the result, and only
    ''' checked home sections are included.
    ''' </summary>
    Private Function PermissionWorkbenchSignature() As String
        If Not PermissionWorkbenchReady Then Return String.Empty
        Return GroupName.Text & "|" &
            String.Join(";", PermissionTreeData.Rows.Cast(Of DataRow)().Select(Function(row) row("ID").ToString & ":" & Convert.ToString(row("Allowed")) & ":" & Convert.ToString(row("ScopeMode")))) &
            "|" & UserSarType.SelectedIndex & "|" & TempAlkhasmNisba.Text & "|" & AlkhasmType.SelectedIndex & "|" & AlkhasmNisba.Text &
            "|pins:" & String.Join(";", PermissionGroupPins.Keys.OrderBy(Function(key) key, StringComparer.OrdinalIgnoreCase)) &
            "|home:" & String.Join(";", CollectHomeSectionStates().Where(Function(pair) pair.Value).Select(Function(pair) pair.Key).OrderBy(Function(key) key, StringComparer.OrdinalIgnoreCase)) &
            "|sheets:" & GroupSheetSignature()
    End Function

    ''' <summary>
    ''' Builds a pin route by finding the row's FieldName as a command key in the layout; the first
    ''' module and group that match win. Rows with an empty name or a RibbonPage name return Nothing
    ''' and cannot be pinned.
    ''' </summary>
    Private Function WorkbenchPinRoute(row As DataRow) As SilaWorkspaceRouteDescriptor
        Dim sourceName = Convert.ToString(row("FieldName"))
        If sourceName = String.Empty OrElse sourceName.StartsWith("RibbonPage", StringComparison.OrdinalIgnoreCase) Then Return Nothing

        For Each [module] In PermissionWorkbenchLayout
            For Each group In [module].Groups
                Dim command = group.Commands.FirstOrDefault(Function(item) item.Key = sourceName)
                If command IsNot Nothing Then
                    Return New SilaWorkspaceRouteDescriptor() With {
                        .ModuleKey = [module].Key,
                        .SourceCommandName = sourceName,
                        .TargetKind = SilaWorkspaceShortcutTargetKind.RibbonCommand,
                        .DocumentType = SilaWorkspaceDocumentCommandResolver.ResolveDocumentType(sourceName, command.DocumentInfo, command.BaseDocumentType)
                    }
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns True only when PermissionGroupPins was changed. Pinning requires the row to be
    ''' Allowed, but unpinning does not, so an existing pin can still be removed after access is
    ''' revoked.
    ''' </summary>
    Private Function SetWorkbenchPin(entry As PermissionFunctionEntry, pinned As Boolean) As Boolean
        If entry Is Nothing OrElse entry.PinRoute Is Nothing OrElse Not PermissionGroupPinsReady Then Return False
        If pinned AndAlso Not PermissionValueToBool(FindPermissionDataRow(entry.RowID)("Allowed")) Then Return False
        If Not EnsureGroupNameForPermissionSelection() Then Return False

        If pinned Then
            PermissionGroupPins(entry.PinRoute.SourceCommandName) = entry.PinRoute.Copy()
        Else
            PermissionGroupPins.Remove(entry.PinRoute.SourceCommandName)
        End If
        entry.Pinned = pinned
        Return True
    End Function

    ''' <summary>
    ''' The BookSummary editor opens only if the resource has document types. The Pinned editor
    ''' needs a route and loaded pins, and the row must either be pinned already, so it can be
    ''' unpinned, or be Allowed. Every other column is cancelled.
    ''' </summary>
    Private Sub PermissionFunctions_ShowingEditor(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles PermissionFunctionsView.ShowingEditor
        Dim focusedEntry = SelectedPermissionFunction()
        If PermissionFunctionsView.FocusedColumn IsNot Nothing AndAlso PermissionFunctionsView.FocusedColumn.FieldName = "BookSummary" Then
            e.Cancel = focusedEntry Is Nothing OrElse VelratoPermissionBookSelection.DocumentTypes(focusedEntry.BookResource).Length = 0
            Return
        End If

        e.Cancel = PermissionFunctionsView.FocusedColumn Is Nothing OrElse
            PermissionFunctionsView.FocusedColumn.FieldName <> "Pinned" OrElse
            focusedEntry Is Nothing OrElse
            focusedEntry.PinRoute Is Nothing OrElse
            Not PermissionGroupPinsReady OrElse
            (Not focusedEntry.Pinned AndAlso
                Not PermissionValueToBool(FindPermissionDataRow(focusedEntry.RowID)("Allowed")))
    End Sub

    ''' <summary>
    ''' Handles CellValueChanging, so the dictionary updates while the check box toggles. The result
    ''' of SetWorkbenchPin is ignored; a refused toggle leaves the dictionary unchanged, and the
    ''' refresh on HiddenEditor redraws the grid from it.
    ''' </summary>
    Private Sub PermissionFunctions_PinChanged(sender As Object, e As CellValueChangedEventArgs) Handles PermissionFunctionsView.CellValueChanging
        If PermissionWorkbenchRefreshing OrElse e.Column.FieldName <> "Pinned" Then Return
        SetWorkbenchPin(TryCast(PermissionFunctionsView.GetRow(e.RowHandle), PermissionFunctionEntry), Convert.ToBoolean(e.Value))
    End Sub

    Private Sub PermissionFunctions_PinClosed(sender As Object, e As EventArgs) Handles PermissionFunctionsView.HiddenEditor
        RefreshPermissionWorkbench()
    End Sub

    ''' <summary>
    ''' For rows with no pin route, setting Handled suppresses drawing and leaves the cell blank.
    ''' </summary>
    Private Sub PermissionFunctions_DrawPin(sender As Object, e As RowCellCustomDrawEventArgs) Handles PermissionFunctionsView.CustomDrawCell
        If e.Column.FieldName <> "Pinned" Then Return
        Dim entry = TryCast(PermissionFunctionsView.GetRow(e.RowHandle), PermissionFunctionEntry)
        If entry Is Nothing OrElse entry.PinRoute Is Nothing Then e.Handled = True
    End Sub

    ''' <summary>
    ''' The ready flag and the dictionary are cleared before loading, so a failed load leaves pin
    ''' editing disabled. If routes share a SourceCommandName, the later one overwrites the earlier.
    ''' </summary>
    Private Sub LoadWorkbenchPins(groupNoValue As Long)
        PermissionGroupPinsReady = False
        PermissionGroupPins.Clear()
        Try
            For Each route In SilaWorkspaceGroupShortcutService.Load(OBJ.SQLconn.ConnectionString, groupNoValue)
                PermissionGroupPins(route.SourceCommandName) = route
            Next
            PermissionGroupPinsReady = True
        Catch ex As Exception
            Trace.WriteLine("Group shortcuts load failed: " & ex.ToString)
            DevExpress.XtraEditors.XtraMessageBox.Show(
                "تعذر تحميل اختصارات المجموعة. ستبقى محفوظة دون تغيير؛ أعد تحميل المجموعة لتعديلها.",
                "اختصارات العمل",
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

#Region "Group home sections"
    ''' <summary>
    ''' A Nothing result or an exception disables the group box, leaves every check unchecked and
    ''' keeps the ready flag False. Exceptions are only traced here, with no message shown.
    ''' </summary>
    Private Sub LoadWorkbenchHomeSections(groupNoValue As Long)
        PermissionHomeSectionsReady = False
        SetHomeSectionChecks(Nothing)
        Try
            Dim states = SilaWorkspaceGroupHomeSectionService.Load(OBJ.SQLconn.ConnectionString, groupNoValue)
            GroupHomeSections.Enabled = states IsNot Nothing
            If states Is Nothing Then Return
            SetHomeSectionChecks(states)
            PermissionHomeSectionsReady = True
        Catch ex As Exception
            GroupHomeSections.Enabled = False
            Trace.WriteLine("Group home sections load failed: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Passing Nothing clears every check, and keys missing from states also stay unchecked because
    ''' TryGetValue leaves checked False.
    ''' </summary>
    Private Sub SetHomeSectionChecks(states As IDictionary(Of String, Boolean))
        For Each entry In HomeSectionChecks()
            Dim checked = False
            If states IsNot Nothing Then states.TryGetValue(entry.Key, checked)
            entry.Value.Checked = checked
        Next
    End Sub

    Private Function CollectHomeSectionStates() As Dictionary(Of String, Boolean)
        ' The comparer is case-insensitive, so keys match the loaded states regardless of case.
        Dim states As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        For Each entry In HomeSectionChecks()
            states(entry.Key) = entry.Value.Checked
        Next
        Return states
    End Function

    ''' <summary>
    ''' This is the single key-to-checkbox list shared by loading and collecting, so a new home
    ''' section needs just one entry here. A fresh list is built on every call.
    ''' </summary>
    Private Function HomeSectionChecks() As List(Of KeyValuePair(Of String, CheckEdit))
        Return New List(Of KeyValuePair(Of String, CheckEdit)) From {
            New KeyValuePair(Of String, CheckEdit)("apps", ChHomeCollapsedApps),
            New KeyValuePair(Of String, CheckEdit)("groupshortcuts", ChHomeCollapsedGroupShortcuts),
            New KeyValuePair(Of String, CheckEdit)("shortcuts", ChHomeCollapsedShortcuts),
            New KeyValuePair(Of String, CheckEdit)("quick", ChHomeCollapsedQuick)
        }
    End Function

#End Region

End Class
