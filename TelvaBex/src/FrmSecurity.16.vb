' Saves a role's sheet assignments inside a serializable transaction that the caller owns. It also
' lets the user copy a group's permissions, policies and sheet choices into GroupClipboard, then
' paste chosen parts onto the open group. Saving re-checks the draft grid against the links
' already stored and stops with a concurrency error if the draft is incomplete, duplicated or out
' of date. It then writes only the rows that changed and fills the shared GroupSheetSaved fields
' before verifying them. Pasting only edits the form. Dirty checks compare current signatures with
' stored baselines before unsaved edits are thrown away.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes
Imports System.IO
Imports System.Data.SqlClient
Imports ZaldaTor.Core
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.Utils

Partial Public Class FrmSecurity
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub SaveGroupSheets(conn As SqlConnection, transaction As SqlTransaction, groupNoValue As Long)
        ' The counters and saved snapshot are reset first, so an early exit never leaves results
        ' from an earlier save behind.
        GroupSheetsAdded = 0
        GroupSheetsRemoved = 0
        GroupSheetSavedLinks = Nothing
        GroupSheetSavedPhysical = Nothing
        GroupSheetSavedRoleNo = 0

        If groupNoValue <= 0 Then Exit Sub
        ' The transaction must run on the same connection with Serializable isolation, so the
        ' stored links read below stay consistent with the writes that follow.
        If transaction Is Nothing OrElse Not ReferenceEquals(transaction.Connection, conn) OrElse Not transaction.IsolationLevel = IsolationLevel.Serializable Then
            Throw New InvalidOperationException("يلزم مالك معاملة الدور المتسلسلة.")
        End If

        ' existingLinks is keyed by the sheet number as an invariant-culture string. It is changed
        ' in place below so that it ends up matching the stored state after the save.
        Dim existingLinks = ExpectedGroupSheetLinks(conn, transaction, groupNoValue)
        ' With no draft loaded there is nothing to write. The stored links become the saved state,
        ' with an empty physical map, and are then verified.
        If GroupSheetData Is Nothing Then
            GroupSheetSavedLinks = existingLinks
            GroupSheetSavedPhysical = New Dictionary(Of Long, Tuple(Of Integer, String))
            GroupSheetSavedRoleNo = groupNoValue
            VerifySavedGroupSheets(conn, transaction, groupNoValue)
            Exit Sub
        End If

        ' This pushes any pending cell edit into GroupSheetData so the checks below see the value
        ' on screen.
        GridView1.CloseEditor()
        GridView1.UpdateCurrentRow()
        Dim rows = GroupSheetData.Rows.Cast(Of DataRow)().ToList()
        ' Every row needs SheetID, Assigned and OriginalAssigned, and each SheetID may appear
        ' once. A gap or a duplicate means the draft cannot be trusted to match the grid.
        If rows.Any(Function(row) row.IsNull("SheetID") OrElse row.IsNull("Assigned") OrElse row.IsNull("OriginalAssigned")) OrElse
            rows.GroupBy(Function(row) CLng(row("SheetID"))).Any(Function(group) group.Count <> 1) Then
            Throw New DBConcurrencyException("مسودة الدفاتر غير مكتملة أو مكررة؛ أعد فتح الدور.")
        End If

        ' Only rows whose Assigned differs from OriginalAssigned are kept, sorted by SheetID. For
        ' example, sheet 7 false→true, sheet 3 true→true and sheet 2 true→false give the order [2,
        ' 7].
        Dim ordered = rows.Where(Function(row) CBool(row("Assigned")) <> CBool(row("OriginalAssigned"))).OrderBy(Function(row) CLng(row("SheetID"))).ToList()
        Dim physicalBySheet As New Dictionary(Of Long, Tuple(Of Integer, String))
        ' This first pass validates every changed row before any command runs, so one bad row
        ' stops the save with nothing written yet.
        For Each row In ordered
            Dim sheetNo = CLng(row("SheetID"))
            If sheetNo <= 0 OrElse row.IsNull("DocumentType") OrElse CInt(row("DocumentType")) <= 0 Then
                Throw New DBConcurrencyException("هوية دفتر مختار غير صالحة.")
            End If
            Dim sheetKey = sheetNo.ToString(System.Globalization.CultureInfo.InvariantCulture)
            ' The stored link must still match OriginalAssigned. For example, a sheet shown as
            ' originally unassigned that now has a link means the role changed during editing.
            If existingLinks.ContainsKey(sheetKey) <> CBool(row("OriginalAssigned")) Then
                Throw New DBConcurrencyException("تغير تخصيص دفتر أثناء تحرير الدور؛ أعد فتحه.")
            End If
            physicalBySheet(sheetNo) = Tuple.Create(CInt(row("DocumentType")), ReadGroupSheetPhysical(conn, transaction, sheetNo, CInt(row("DocumentType"))))
        Next

        For Each row In ordered
            Dim sheetNo = CLng(row("SheetID"))
            Dim assigned = CBool(row("Assigned"))
            Dim sheetKey = sheetNo.ToString(System.Globalization.CultureInfo.InvariantCulture)
            ' The insert is guarded by NOT EXISTS, so adding a link that already exists changes
            ' nothing. Deleting a link that is absent affects zero rows.
            Dim command As String = If(assigned,
                "INSERT dbo.TblGroupAndSheet(GroupNo,SheetID) SELECT @group,@sheet WHERE NOT EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet WHERE GroupNo=@group AND SheetID=@sheet)",
                "DELETE FROM dbo.TblGroupAndSheet WHERE GroupNo=@group AND SheetID=@sheet")
            Using cmd As New SqlCommand(command, conn, transaction)
                cmd.Parameters.Add("@group", SqlDbType.BigInt).Value = groupNoValue
                cmd.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheetNo
                cmd.ExecuteNonQuery()
            End Using
            ' existingLinks is kept in step with each write. The counters count changed draft rows
            ' processed, not rows the database reports as affected.
            If assigned Then
                If Not existingLinks.ContainsKey(sheetKey) Then existingLinks(sheetKey) = 1
                GroupSheetsAdded += 1
            Else
                existingLinks.Remove(sheetKey)
                GroupSheetsRemoved += 1
            End If
        Next
        ' The final links, the physical details captured in the first pass and the role number are
        ' stored for VerifySavedGroupSheets.
        GroupSheetSavedLinks = existingLinks
        GroupSheetSavedPhysical = physicalBySheet
        GroupSheetSavedRoleNo = groupNoValue

        VerifySavedGroupSheets(conn, transaction, groupNoValue)
    End Sub

    ''' <summary>
    ''' A row's V2 Access key wins, prefixed "key:". Otherwise the trimmed FieldName is used,
    ''' prefixed "field:". An empty result means the row cannot be copied or pasted. The prefixes
    ''' stop a key and a field with the same text from clashing.
    ''' </summary>
    Private Function PermissionRowClipboardKey(row As DataRow) As String
        Dim key = PermissionV2Key(row, "Access")
        If key <> String.Empty Then Return "key:" & key
        Dim field = Convert.ToString(row("FieldName")).Trim()
        Return If(field = String.Empty, String.Empty, "field:" & field)
    End Function

    Private Sub BtnCopyGroup_Click(sender As Object, e As EventArgs) Handles BtnCopyGroup.Click
        If PermissionTreeData Is Nothing Then Exit Sub
        GridView1.CloseEditor()
        ' The source name falls back to a fixed label when the group name is blank.
        Dim clipboard As New SecurityGroupClipboard With {
            .SourceName = If(GroupName.Text.Trim() = String.Empty, "المجموعة الحالية", GroupName.Text.Trim()),
            .GrantUnavailable = PermissionV2GrantUnavailableCatalogKeys,
            .UserSarType = UserSarType.SelectedIndex,
            .AlkhasmPercent = TempAlkhasmNisba.Text,
            .HospitalAlkhasmType = AlkhasmType.SelectedIndex,
            .HospitalAlkhasmPercent = AlkhasmNisba.Text
        }
        For Each row As DataRow In PermissionTreeData.Rows
            Dim key As String = PermissionRowClipboardKey(row)
            If key <> String.Empty Then
                ' Each row stores its allowed flag as a Boolean plus its raw ScopeMode. If two
                ' rows share a key, the later row wins.
                clipboard.Rows(key) = Tuple.Create(PermissionValueToBool(row("Allowed")), row("ScopeMode"))
            End If
        Next
        ' Pins are taken only when PermissionGroupPinsReady is set, and each one goes through its
        ' Copy method.
        If PermissionGroupPinsReady Then clipboard.Pins.AddRange(PermissionGroupPins.Values.Select(Function(route) route.Copy()))
        For Each state In CollectHomeSectionStates()
            clipboard.HomeSections(state.Key) = state.Value
        Next
        If GroupSheetData IsNot Nothing Then
            For Each row As DataRow In GroupSheetData.Rows
                ' Only assigned sheets go into the clipboard, so pasting re-creates exactly this
                ' selection.
                If CBool(row("Assigned")) Then clipboard.Sheets.Add(CLng(OBJ.ToDec(row("SheetID"), Nothing)))
            Next
        End If
        GroupClipboard = clipboard
        ' Paste becomes available once something has been copied.
        BtnPasteGroup.Enabled = True
        ShowSecurityStatus("نُسخت المجموعة «" & clipboard.SourceName & "». افتح المجموعة الهدف أو اضغط «جديد»، ثم «لصق هنا».")
    End Sub

    Private Sub BtnPasteGroup_Click(sender As Object, e As EventArgs) Handles BtnPasteGroup.Click
        If GroupClipboard Is Nothing Then
            XtraMessageBox.Show("انسخ مجموعة أولًا بزر «نسخ المجموعة».", "لصق مجموعة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' The menu is built once and reused. Each item's Tag holds the part code that
        ' PasteGroupClipboard parses.
        If GroupPasteMenu Is Nothing Then
            GroupPasteMenu = New ContextMenuStrip With {.RightToLeft = RightToLeft.Yes}
            Dim choices = {
                New String() {"all", "لصق الكل: الصلاحيات والسياسات والدفاتر"},
                New String() {"permissions-sheets", "الصلاحيات والدفاتر (بلا السياسات)"},
                New String() {"permissions", "الصلاحيات فقط"},
                New String() {"policies", "السياسات فقط (نوع الإدخال ونسب الخصم)"},
                New String() {"sheets", "الدفاتر فقط"}
            }
            For Each choice In choices
                Dim item = GroupPasteMenu.Items.Add(choice(1))
                item.Tag = choice(0)
                AddHandler item.Click, Sub(menuItem, args) PasteGroupClipboard(CStr(DirectCast(menuItem, ToolStripItem).Tag))
            Next
        End If
        GroupPasteMenu.Show(BtnPasteGroup, New Point(0, BtnPasteGroup.Height), ToolStripDropDownDirection.AboveRight)
    End Sub

    Private Sub PasteGroupClipboard(parts As String)
        Dim clipboard = GroupClipboard
        If clipboard Is Nothing Then Exit Sub
        ' Part codes map to flags. "all" sets all three. "permissions-sheets" matches both
        ' StartsWith permissions and EndsWith sheets. "permissions", "policies" and "sheets" each
        ' set one flag.
        Dim pastePermissions As Boolean = parts = "all" OrElse parts.StartsWith("permissions", StringComparison.Ordinal)
        Dim pastePolicies As Boolean = parts = "all" OrElse parts = "policies"
        Dim pasteSheets As Boolean = parts = "all" OrElse parts.EndsWith("sheets", StringComparison.Ordinal)
        Dim target As String = If(GroupName.Text.Trim() = String.Empty, "المجموعة الجديدة", "«" & GroupName.Text.Trim() & "»")
        ' The confirmation names only the chosen parts and defaults to No, so pressing Enter
        ' cancels.
        If XtraMessageBox.Show("ستُستبدل " & String.Join(" و", {If(pastePermissions, "الصلاحيات", Nothing), If(pastePolicies, "السياسات", Nothing), If(pasteSheets, "الدفاتر", Nothing)}.Where(Function(item) item IsNot Nothing)) &
            " في " & target & " بما في «" & clipboard.SourceName & "». لا يُحفظ شيء قبل «تخزين». متابعة؟", "لصق مجموعة", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Exit Sub
        If pastePermissions AndAlso PermissionTreeData IsNot Nothing Then
            ' PermissionTreeLoading stays set during the bulk edit. The Finally block clears it
            ' even if an edit throws.
            PermissionTreeLoading = True
            Try
                For Each row As DataRow In PermissionTreeData.Rows
                    Dim key As String = PermissionRowClipboardKey(row)
                    If key <> String.Empty Then
                        Dim state As Tuple(Of Boolean, Object) = Nothing
                        ' A key missing from the clipboard becomes denied, so pasting replaces the
                        ' target's permissions rather than merging with them.
                        Dim allowed As Boolean = clipboard.Rows.TryGetValue(key, state) AndAlso state.Item1
                        row("Allowed") = allowed
                        If PermissionV2Key(row, "Access") <> String.Empty Then row("Access") = allowed
                        ' ScopeMode is copied only for rows with a ResourceKey and a stored scope
                        ' that is not null. Otherwise the target keeps its current scope.
                        If state IsNot Nothing AndAlso Convert.ToString(row("ResourceKey")) <> String.Empty AndAlso Not IsDBNull(state.Item2) Then row("ScopeMode") = state.Item2
                    End If
                Next
                PermissionV2GrantUnavailableCatalogKeys = clipboard.GrantUnavailable
            Finally
                PermissionTreeLoading = False
            End Try
            If PermissionGroupPinsReady Then
                ' Pins are replaced outright, keyed by SourceCommandName. If two routes share a
                ' name, the last one wins.
                PermissionGroupPins.Clear()
                For Each route In clipboard.Pins
                    PermissionGroupPins(route.SourceCommandName) = route.Copy()
                Next
            End If
            If PermissionHomeSectionsReady Then SetHomeSectionChecks(clipboard.HomeSections)
            ' V2 mode recounts its counters. The older tree needs its data source refreshed to
            ' show the new values.
            If PermissionTreeV2Mode Then UpdatePermissionV2Counters() Else TreeListPermissions.RefreshDataSource()
        End If
        If pastePolicies Then
            UserSarType.SelectedIndex = clipboard.UserSarType
            TempAlkhasmNisba.Text = clipboard.AlkhasmPercent
            ' Hospital discount fields are pasted only when visible. Hidden ones keep the target's
            ' values.
            If AlkhasmType.Visible Then AlkhasmType.SelectedIndex = clipboard.HospitalAlkhasmType
            If AlkhasmNisba.Visible Then AlkhasmNisba.Text = clipboard.HospitalAlkhasmPercent
        End If
        If pasteSheets Then
            ApplySheetSelection(clipboard.Sheets)
        End If
        ShowSecurityStatus("لُصق في " & target & " ما نُسخ من «" & clipboard.SourceName & "»؛ لا يُحفظ شيء قبل «تخزين».")
    End Sub

    Private Sub AcceptPermissionWorkbenchChanges()
        If Not PermissionWorkbenchReady Then Exit Sub
        ' Taking the current signature as the baseline marks all present edits as accepted, so
        ' dirty checks pass until the next change.
        PermissionWorkbenchBaseline = PermissionWorkbenchSignature()
        RefreshPermissionWorkbench()
    End Sub

    Private Function GroupSheetDraftDirty() As Boolean
        ' The draft counts as dirty only when both the data and its baseline exist and the
        ' signatures differ.
        Return GroupSheetData IsNot Nothing AndAlso GroupSheetDraftBaseline IsNot Nothing AndAlso
            GroupSheetSignature() <> GroupSheetDraftBaseline
    End Function

    Private Function CanDiscardSecurityEditorChanges() As Boolean
        Dim permissionsDirty As Boolean = PermissionWorkbenchReady AndAlso PermissionWorkbenchBaseline IsNot Nothing AndAlso
            PermissionWorkbenchSignature() <> PermissionWorkbenchBaseline
        ' When the workbench is ready, only its signature is compared. Otherwise the sheet draft
        ' is checked instead.
        Dim sheetsDirty As Boolean = Not PermissionWorkbenchReady AndAlso GroupSheetDraftDirty()
        ' The prompt appears only when something is dirty. Answering No keeps the edits.
        Return Not (permissionsDirty OrElse sheetsDirty) OrElse
            XtraMessageBox.Show("توجد تعديلات غير محفوظة. هل تريد المتابعة دون حفظها؟", "صلاحيات المستخدمين", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes
    End Function

    Private Function CanDiscardPermissionWorkbenchChanges() As Boolean
        ' Short-circuiting means the user is asked only when the workbench is ready, has a
        ' baseline, and its signature has changed.
        Return Not PermissionWorkbenchReady OrElse PermissionWorkbenchBaseline Is Nothing OrElse
            PermissionWorkbenchSignature() = PermissionWorkbenchBaseline OrElse
            XtraMessageBox.Show("توجد تعديلات غير محفوظة. هل تريد المتابعة دون حفظها؟", "صلاحيات المستخدمين", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes
    End Function

    Private Sub PermissionWorkbench_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only user-initiated closes prompt. Other close reasons skip the check and close without
        ' asking.
        If e.CloseReason = CloseReason.UserClosing AndAlso Not CanDiscardSecurityEditorChanges() Then e.Cancel = True
    End Sub
End Class
