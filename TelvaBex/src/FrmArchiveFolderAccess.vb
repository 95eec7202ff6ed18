' Edits one archive folder's name, inheritance setting and per-group rights, then saves or deletes
' it through the store. The constructor unpacks each group's integer Rights bitmask into six
' Boolean grid columns. SaveClicked packs them back into one bitmask per GroupNo for SaveFolder.
' Both actions close with DialogResult OK on success and show the error dialog on failure.
Imports DevExpress.XtraEditors

Partial Public Class FrmArchiveFolderAccess
  Private ReadOnly store As VelratoArchiveCenterStore
  Private ReadOnly folder As Long

  Public Sub New(source As VelratoArchiveCenterStore, id As Long)
    InitializeComponent()
    store = source : folder = id
    ' Single throws if no folder row, or more than one, has this ID.
    Dim row = store.ReadFolders().AsEnumerable().Single(Function(x) CLng(x("FolderID")) = folder)
    FolderName.Text = CStr(row("Name"))
    InheritAccess.Checked = CBool(row("InheritPermissions"))
    ' A folder with a null ParentID has no parent to inherit from, so the checkbox is locked.
    InheritAccess.Enabled = Not row.IsNull("ParentID")
    Dim rights = store.ReadFolderAccess(id)
    ' Array position is the bit position (View = bit 0 … Manage = bit 5), and it must match the
    ' array in SaveClicked.
    For Each permission In {"View", "Add", "Edit", "Delete", "Export", "Manage"}
      rights.Columns.Add(permission, GetType(Boolean))
    Next
    For Each item As DataRow In rights.Rows
      Dim permissions = CInt(item("Rights"))
      For permission = 0 To 5
        ' Example: Rights = 5 (binary 101) sets View and Edit to True and the other four to False.
        item({"View", "Add", "Edit", "Delete", "Export", "Manage"}(permission)) = (permissions And (1 << permission)) <> 0
      Next
    Next
    RightsGrid.DataSource = rights
  End Sub

  Private Sub SaveClicked(sender As Object, e As EventArgs) Handles SaveFolder.Click
    Try
      ' Commits the cell being edited so the last toggled checkbox is included in the save.
      RightsView.CloseEditor() : RightsView.UpdateCurrentRow()
      Dim rights As New Dictionary(Of Long, Integer)
      For Each item As DataRow In DirectCast(RightsGrid.DataSource, DataTable).Rows
        Dim permissions = 0
        For permission = 0 To 5
          If CBool(item({"View", "Add", "Edit", "Delete", "Export", "Manage"}(permission))) Then permissions = permissions Or (1 << permission)
        Next
        ' The indexer overwrites, so a repeated GroupNo keeps the last row's bitmask.
        rights(CLng(item("GroupNo"))) = permissions
      Next
      store.SaveFolder(folder, FolderName.Text, InheritAccess.Checked, rights)
      DialogResult = DialogResult.OK : Close()
    Catch ex As Exception
      FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmArchiveFolderAccess.SaveClicked", Me, ex.Message, System.Windows.Forms.MessageBoxIcon.Error, "")
    End Try
  End Sub

  Private Sub DeleteClicked(sender As Object, e As EventArgs) Handles DeleteFolder.Click
    ' No is the default button, so pressing Enter does not delete.
    If XtraMessageBox.Show(Me, "حذف هذا المجلد الفارغ؟", "حذف مجلد", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return
    Try
      store.DeleteFolder(folder)
      DialogResult = DialogResult.OK : Close()
    Catch ex As Exception
      FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmArchiveFolderAccess.DeleteClicked", Me, ex.Message, System.Windows.Forms.MessageBoxIcon.Error, "")
    End Try
  End Sub
End Class
