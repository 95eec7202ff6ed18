' Archive groups are managed here: the group buttons and drops onto the group tree both lead into
' one async routine. That routine validates the request and sets the busy flag. It then persists
' the change on a background thread, patches the in-memory entries and reloads the tree. The busy
' and scanning flags block re-entry, and the Finally block always clears busy. After any failure
' the archive is reloaded so the screen matches what the store actually kept.
Option Strict On
#Disable Warning BC42105, BC42106, BC42107
Imports DevExpress.XtraEditors
Imports ZaldaTor.Core
Imports System.Data.SqlClient
Partial Public Class FrmScanner
    Inherits XtraForm
    ''' <summary>
    ''' ينشئ مجموعة أو فرعًا، أو يعيد تسمية مجموعة مع فروعها، أو يحذف مجموعة فارغة، أو ينقل الملفات المختارة
    ''' إلى مجموعة. تُعرض أخطاء الخادوم للمستخدم، ويُحدَّث الأرشيف بعد أي خطأ للتحقق من نتيجة العملية.
    ''' </summary>
    Private Async Function ChangeGroupsAsync(action As String, name As String, replacement As String,
                                             chosen As List(Of SilaArchiveEntry)) As Task
        ' Re-entry guard; busy is set further down before the first await, so a second click
        ' during the save exits here.
        If busy OrElse scanning Then Exit Function
        Dim failed As Boolean
        Try
            EnsureContext(True)
            If Not groupsReady Then Throw New InvalidOperationException("إدارة المجموعات غير جاهزة. اضغط تحديث ثم حاول مجددًا.")
            ' An entry with IDNumber 0 but an AttemptedID had a save whose outcome is unknown, so
            ' its stored group cannot be trusted.
            If chosen.Any(Function(x) x.IDNumber = 0 AndAlso x.AttemptedID > 0) Then
                Throw New InvalidOperationException("تحقق من نتيجة حفظ الملفات المعلقة قبل تغيير مجموعتها.")
            End If
            ' For Delete, chosen holds the entries of the selected group, so any entry means the
            ' group is not empty.
            If action = "Delete" AndAlso chosen.Count > 0 Then Throw New InvalidOperationException("انقل ملفات المجموعة أولًا؛ يمكن حذف المجموعة الفارغة فقط.")
            ' Set before the awaited work so EditGroup and this guard reject further requests
            ' until Finally clears it.
            busy = True : ApplyAvailability() : UpdateGroupCounts()
            ' The store (or the service archive) locks the group rows and checks rights in one transaction.
            Await Task.Run(Sub() PersistGroupChange(action, name, replacement, chosen))
            If action = "Move" OrElse action = "Rename" Then
                ' For Rename, the old prefix is swapped: with name "A", replacement "B" and a
                ' normalized group of "A / C", the result is "B / C".
                For Each item In chosen
                    item.FileGroup = If(action = "Rename", replacement & VelratoArchiveGroups.Normalize(item.FileGroup).Substring(name.Length),
                        VelratoArchiveGroups.Normalize(replacement))
                Next
            End If
            ' Child paths join parent and child with " / ", the same separator EditGroup strips
            ' with its +3 offset.
            If action = "Create" OrElse action = "CreateChild" OrElse action = "Rename" Then selectedGroup = If(action = "CreateChild", $"{name} / {replacement}", replacement) : GroupNameInput.Text = ""
            If action = "Delete" Then selectedGroup = Nothing
            entries.ResetBindings()
            Await LoadGroupsAsync()
            If action = "Create" OrElse action = "CreateChild" OrElse action = "Rename" Then
                ' The reloaded tree may not contain the expected path, so focus moves only when
                ' the node exists.
                If groupNodes.ContainsKey(selectedGroup) Then
                    GroupList.Selection.Clear() : GroupList.FocusedNode = groupNodes(selectedGroup) : GroupList.MakeNodeVisible(GroupList.FocusedNode)
                End If
            End If
            UpdateGroupCounts() : ArchiveStatus.Text = "تم حفظ تنظيم المجموعات"
        Catch ex As Exception
            failed = True
            ' إنشاء مجموعة بالاسم نفسه يصطدم بالقيد الفريد؛ رسالة موجهة ثم الرسالة العامة من الخادوم كما هي
            Dim sql = TryCast(ex, SqlException)
            ' SQL Server numbers 2601 and 2627 are duplicate-key violations; Exit Try skips the
            ' generic message, but Finally still runs.
            If sql IsNot Nothing AndAlso (sql.Number = 2601 OrElse sql.Number = 2627) Then
                ShowError(New InvalidOperationException("توجد مجموعة بهذا الاسم بالفعل؛ اختر اسمًا مختلفًا.")) : Exit Try
            End If
            ShowError(ex)
        Finally
            busy = False : ApplyAvailability() : UpdateGroupCounts()
        End Try
        ' Runs after Finally, so busy is already cleared. A failed refresh only leaves a status
        ' hint.
        If failed Then
            Try
                Await RefreshArchiveAsync()
            Catch ex As Exception
                ArchiveStatus.Text = "تعذر التحقق من نتيجة العملية؛ اضغط تحديث قبل إعادة المحاولة."
            End Try
        End If
    End Function
    ''' <summary>
    ''' ينظّم مجموعات الأرشيف من الزر: إنشاء مجموعة أو فرع بالاسم المكتوب، أو تغيير اسم المجموعة
    ''' المحددة مع فروعها، أو حذفها.
    ''' </summary>
    Private Async Sub EditGroup(sender As Object, e As EventArgs) Handles BtnGroupChild.Click, BtnGroupNew.Click, BtnGroupRename.Click, BtnGroupDelete.Click
        If busy Then Exit Sub
        ' Any sender that is not one of the first three buttons is treated as Delete.
        Dim action = If(sender Is BtnGroupNew, "Create", If(sender Is BtnGroupChild, "CreateChild", If(sender Is BtnGroupRename, "Rename", "Delete")))
        Dim name = If(selectedGroup, "")
        ' Every action except Create needs a selected group.
        If action <> "Create" AndAlso name.Length = 0 Then Exit Sub
        ' A rename carries the entries of every group GroupBranch returns for the name. Other
        ' actions take only the selected group's own entries.
        Dim branch = If(action = "Rename", GroupBranch(name), New List(Of String) From {name})
        Dim chosen = entries.Where(Function(x) branch.Contains(x.FileGroup)).ToList()
        Dim replacement = ""
        If action = "Create" OrElse action = "CreateChild" Then
            replacement = GroupNameInput.Text.Trim()
            If replacement.Contains("/") Then ArchiveStatus.Text = "اكتب اسمًا فقط؛ تُضاف الفروع بزر فرع جديد." : GroupNameInput.Focus() : Exit Sub
            If replacement.Length = 0 Then ArchiveStatus.Text = "اكتب الاسم في خانة المجلد ثم اختر مجلدًا جديدًا أو فرعًا جديدًا." : GroupNameInput.Focus() : Exit Sub
        ElseIf action = "Rename" Then
            Dim parent As String = Nothing : groupParents.TryGetValue(name, parent)
            ' Strips the "parent / " prefix: with parent "A" and name "A / B", Substring(4) gives
            ' "B".
            Dim shortName = If(String.IsNullOrEmpty(parent), name, name.Substring(parent.Length + 3))
            replacement = XtraInputBox.Show("اسم المجلد — سيتم تحديث الفروع التابعة معه", "إعادة تسمية المجلد", shortName)
            If String.IsNullOrWhiteSpace(replacement) Then Exit Sub
            If replacement.Contains("/") Then ArchiveStatus.Text = "اكتب اسمًا فقط؛ تُضاف الفروع بزر فرع جديد." : Exit Sub
            replacement = If(String.IsNullOrEmpty(parent), replacement.Trim(), parent & " / " & replacement.Trim())
        End If
        Await ChangeGroupsAsync(action, name, replacement.Trim(), chosen)
    End Sub
    ''' <summary>
    ''' الإفلات على المجموعة المحددة: ينقل ملفات الأرشيف المسحوبة من هذه الشاشة إليها، أو يستورد البيانات المسحوبة من خارجها.
    ''' </summary>
    Private Async Sub DropOnGroup(sender As Object, e As DragEventArgs) Handles GroupList.DragDrop
        ' A drop needs a target group; with none selected it is ignored.
        If e.Effect = DragDropEffects.None OrElse selectedGroup Is Nothing Then Exit Sub
        If e.Data.GetDataPresent("VelratoArchiveSelection") Then
            ' Only a selection marked with this same form instance counts as a move. Anything else
            ' carrying that format is dropped silently.
            If e.Data.GetData("VelratoArchiveSelection") IsNot Me OrElse dragEntries Is Nothing Then Exit Sub
            Await ChangeGroupsAsync("Move", "", selectedGroup, dragEntries)
        Else
            Await ImportDataAsync(e.Data)
        End If
    End Sub
End Class
