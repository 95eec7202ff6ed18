' Handles the form's group strip. Drops on a group chip, the move-to menu and the create, child,
' rename and delete menu items all lead to ChangeGroupsAsync, except drops of outside data, which
' go to ImportDataAsync. ChangeGroupsAsync sets the shared busy flag and writes the change through
' archiveStore on a worker thread. It then updates FileGroup on the affected in-memory entries,
' picks the new current filter, and reloads groups and the filter. On failure it reports the error
' and, once busy is cleared, reloads the whole archive so the screen matches the store.
Imports System.Threading.Tasks
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmArchiveRecord
    Inherits DevExpress.XtraEditors.XtraForm

#Region " شريط المجموعات "

    Private Async Sub ChipDragDrop(sender As Object, e As DragEventArgs)
        If e.Effect = DragDropEffects.None Then Return
        Dim btn = DirectCast(sender, CheckButton)
        ' The All chip carries no group, so any drop on it is ignored.
        Dim target = If(btn Is ChipAll, Nothing, TryCast(btn.Tag, String))
        If target Is Nothing Then Return
        ' A Move drop regroups the entries held in dragEntries. Any other allowed effect treats
        ' the drop as new data to import into the chip's group.
        If e.Effect = DragDropEffects.Move Then
            If dragEntries Is Nothing Then Return
            Await ChangeGroupsAsync("Move", "", target, dragEntries)
        Else
            Await ImportDataAsync(e.Data, target)
        End If
    End Sub

    Private Async Sub MoveToClicked(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        Dim target = TryCast(e.Item.Tag, String)
        If target Is Nothing OrElse busy OrElse scanning Then Return
        Dim chosen = SelectedEntries()
        ' Only checked rows count, and with none the user gets a hint instead of nothing
        ' happening.
        If chosen.Count = 0 Then
            StatusLabel.Text = "حدد الملفات بعلامة الاختيار ثم اختر مجلد الوجهة."
            Return
        End If
        Await ChangeGroupsAsync("Move", "", target, chosen)
    End Sub

    Private Async Sub EditGroupMenuClicked(sender As Object, e As EventArgs) _
        Handles MenuGroupNew.ItemClick, MenuGroupChild.ItemClick,
                MenuGroupRename.ItemClick, MenuGroupDelete.ItemClick
        If busy Then Return
        Dim action = If(sender Is MenuGroupNew, "Create",
                      If(sender Is MenuGroupChild, "CreateChild",
                      If(sender Is MenuGroupRename, "Rename", "Delete")))
        Dim name = If(currentFilter, "")
        ' Every action except Create works on the group shown in the current filter, so it needs
        ' one to be selected.
        If action <> "Create" AndAlso name.Length = 0 Then Return
        ' Rename takes the list from GroupBranch so that entries in child groups are renamed too.
        ' The other actions look only at the exact group, which lets ChangeGroupsAsync refuse to
        ' delete a group that still holds files.
        Dim branch = If(action <> "Rename", New List(Of String) From {name}, GroupBranch(name))
        Dim chosen = entries.Where(Function(x) branch.Contains(x.FileGroup)).ToList
        Dim replacement = ""
        If action = "Create" OrElse action = "CreateChild" Then
            replacement = XtraInputBox.Show("اسم المجلد",
                If(action = "CreateChild", "فرع جديد داخل " & name, "مجلد جديد"), "")
            If String.IsNullOrWhiteSpace(replacement) Then Return
            If replacement.Contains("/") Then
                StatusLabel.Text = "اكتب اسمًا فقط؛ تُضاف الفروع من فرع جديد."
                Return
            End If
            ' Clearing name makes Create a top-level folder, while CreateChild keeps the selected
            ' group as the parent.
            If action = "Create" Then name = ""
            ' Creating a folder or a child folder moves no file.
            chosen = New List(Of SilaArchiveEntry)()
        ElseIf action = "Rename" Then
            Dim parentGroup As String = Nothing
            groupParents.TryGetValue(name, parentGroup)
            ' Group paths join levels with " / ", so the leaf skips the parent plus those three
            ' characters: parent "Finance" with name "Finance / Tax" gives "Tax".
            Dim leaf = If(String.IsNullOrEmpty(parentGroup), name, name.Substring(parentGroup.Length + 3))
            replacement = XtraInputBox.Show("اسم المجلد — سيتم تحديث الفروع التابعة معه",
                "إعادة تسمية المجلد", leaf)
            If String.IsNullOrWhiteSpace(replacement) Then Return
            If replacement.Contains("/") Then
                StatusLabel.Text = "اكتب اسمًا فقط؛ تُضاف الفروع من فرع جديد."
                Return
            End If
            ' The new leaf is put back under the same parent, so a rename never moves a group to
            ' another level.
            replacement = If(String.IsNullOrEmpty(parentGroup),
                replacement.Trim, parentGroup & " / " & replacement.Trim)
        End If
        Await ChangeGroupsAsync(action, name, replacement.Trim, chosen)
    End Sub

    Private Async Function ChangeGroupsAsync(action As String, name As String,
                                             replacement As String,
                                             chosen As List(Of SilaArchiveEntry)) As Task
        If busy OrElse scanning Then Return
        If chosen Is Nothing Then chosen = New List(Of SilaArchiveEntry)()
        Dim refresh = False
        Try
            EnsureContext(True)
            If Not groupsReady Then Throw New InvalidOperationException("إدارة المجموعات غير جاهزة. اضغط تحديث ثم حاول مجددًا.")
            ' An entry with no IDNumber but a positive AttemptedID has a pending save whose result
            ' has not been checked, so its group must not change yet.
            If chosen.Any(Function(x) x.IDNumber = 0L AndAlso x.AttemptedID > 0L) Then
                Throw New InvalidOperationException("تحقق من نتيجة حفظ الملفات المعلقة قبل تغيير مجموعتها.")
            End If
            If action = "Delete" AndAlso chosen.Count > 0 Then
                Throw New InvalidOperationException("انقل ملفات المجموعة أولًا؛ يمكن حذف المجموعة الفارغة فقط.")
            End If
            ' busy is raised, and controls and chips are updated, before the store call, so the
            ' group handlers here return early while it runs.
            busy = True
            ApplyAvailability()
            UpdateChips()
            Await Task.Run(
                Sub()
                    archiveStore.ChangeGroup(action, name, replacement, chosen)
                End Sub)
            If action = "Move" OrElse action = "Rename" Then
                For Each archiveEntry In chosen
                    ' Rename swaps the old prefix for the new one: with name "A / B" and
                    ' replacement "A / C", an entry in "A / B / D" becomes "A / C / D". Move gives
                    ' every chosen entry the normalized target.
                    archiveEntry.FileGroup =
                        If(action = "Rename",
                                String.Concat(replacement,
                                          VelratoArchiveGroups.Normalize(archiveEntry.FileGroup).Substring(name.Length)),
                            VelratoArchiveGroups.Normalize(replacement))
                Next
            End If
            If action = "Create" OrElse action = "CreateChild" OrElse action = "Rename" Then _
                currentFilter = If(action = "CreateChild", name & " / " & replacement, replacement)
            If action = "Delete" Then currentFilter = Nothing
            ' ResetBindings pushes the changed FileGroup values to the bound view before groups
            ' and the filter reload.
            entries.ResetBindings()
            Await LoadGroupsAsync()
            ApplyFilter()
            StatusLabel.Text = "تم حفظ تنظيم المجموعات"
        Catch ex As Exception
            refresh = True
            Dim sqlEx = TryCast(ex, System.Data.SqlClient.SqlException)
            ' SQL Server errors 2601 and 2627 are duplicate-key violations of a unique index or
            ' constraint, shown to the user as a name clash.
            If sqlEx IsNot Nothing AndAlso (sqlEx.Number = 2601 OrElse sqlEx.Number = 2627) Then
                ShowError(New InvalidOperationException("توجد مجموعة بهذا الاسم بالفعل؛ اختر اسمًا مختلفًا."))
            Else
                ShowError(ex)
            End If
        Finally
            busy = False
            ApplyAvailability()
            UpdateChips()
        End Try
        ' The reload runs only after Finally has cleared busy. If the reload itself fails, the
        ' user is only asked to refresh, since the store may or may not have applied the change.
        If refresh Then
            Try
                Await RefreshArchiveAsync()
            Catch ex As Exception
                StatusLabel.Text = "تعذر التحقق من نتيجة العملية؛ اضغط تحديث قبل إعادة المحاولة."
            End Try
        End If
    End Function

#End Region

End Class
