' Bulk-edits how active items appear in the online store: whether each is published, its guest and
' member price choices and its threshold. Run checks store availability and two permissions, then
' opens the dialog. Load reads the item list into a DataTable that backs the grid. Search,
' visibility and selection changes re-filter the table's DefaultView and refresh the status line.
' Apply saves the selected items and then reloads. Act wraps each operation so that any error goes
' to the status line and a message box.
Imports DevExpress.Data
Imports DevExpress.XtraEditors

Public Class FrmStoreBulk
    Private repo As VelratoStoreRepository
    Private data As DataTable

    '''<summary>تفتح نافذة الإدارة الجماعية بعد التحقق من توفير المتجر وصلاحيات التعديل.</summary>
    Public Shared Sub Run(owner As Form, repository As VelratoStoreRepository)
        ' The checks run before the dialog is created, so an exception from any of them means no
        ' dialog is shown.
        VelratoStoreAvailability.RequireAvailable()
        Using connection = repository.Open()
            repository.Demand(connection, Nothing, "ChStorePublish")
            repository.Demand(connection, Nothing, "ChStorePrices")
        End Using
        Using dialog As New FrmStoreBulk()
            dialog.repo = repository
            dialog.ShowDialog(owner)
        End Using
    End Sub

    Private Sub FrmStoreBulk_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' repo is set only through Run, so a form created any other way skips loading.
        If repo Is Nothing Then Return
        SilaStoreDesktop.Translate(ItemsView)
        ' An empty done string keeps the status text that Describe writes instead of overwriting
        ' it.
        Act(AddressOf Reload, "")
    End Sub

    '''<summary>ينفذ العملية ويعرضها في سطر الحالة أو يكشف الخطأ لمسؤول النظام.</summary>
    Private Sub Act(action As Action, done As String)
        Try
            action()
            If done <> "" Then StatusLabel.Text = done
        Catch ex As Exception
            ' SQL errors show only their error number, while other exceptions show their own
            ' message.
            Dim message As String = If(TypeOf ex Is SqlClient.SqlException, "تعذر تنفيذ العملية في قاعدة البيانات. رمز SQL: " & CType(ex, SqlClient.SqlException).Number.ToString(), ex.Message)
            StatusLabel.Text = message
            XtraMessageBox.Show(Me, message, "سيلا — المتجر الإلكتروني", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    '''<summary>قائمة الأصناف النشطة مع حالتها في المتجر.</summary>
    Private Const ItemsSql As String =
        "SELECT i.ItemID,i.ItemName,ISNULL(p.Published,0) Published,p.GuestPrice,p.MemberPrice," &
        "ISNULL(p.Threshold,0) Threshold," &
        "CAST(CASE WHEN EXISTS(SELECT 1 FROM sila_store.Outbox o WHERE o.EntityID=CONVERT(nvarchar(30),i.ItemID) " &
        "AND o.EntityKind IN('product','product_images') AND o.State IN('failed','paused')) THEN 1 ELSE 0 END AS bit) SyncFailed " &
        "FROM dbo.TblItem i LEFT JOIN sila_store.Product p ON p.ItemID=i.ItemID " &
        "WHERE ISNULL(i.Del,0)=0 ORDER BY i.ItemID"

    Private Sub Reload()
        data = repo.Read(ItemsSql)
        ItemsGrid.DataSource = data
        ' The filter is applied before Describe so that the displayed count reflects it.
        ApplyFilter()
        Describe()
    End Sub

    '''<summary>يُرشّح الصفوف المعروضة حسب البحث والحالة (RowFilter آمن بإفلات الرموز).</summary>
    Private Sub ApplyFilter()
        If data Is Nothing Then Return
        ' Quotes are doubled, and [, % and * are bracketed so they match literally in the DataView
        ' LIKE; for example, "50%" becomes "50[%]". Empty text gives LIKE '%%'.
        Dim terms As String = "ItemName LIKE '%" & FilterEdit.Text.Replace("'", "''").Replace("[", "[[]").Replace("%", "[%]").Replace("*", "[*]") & "%'"
        ' Index 0 adds no condition; 1 means published, 2 unpublished, 3 sync failed.
        If VisibilityChoice.SelectedIndex = 1 Then terms &= " AND Published=True"
        If VisibilityChoice.SelectedIndex = 2 Then terms &= " AND Published=False"
        If VisibilityChoice.SelectedIndex = 3 Then terms &= " AND SyncFailed=True"
        data.DefaultView.RowFilter = terms
    End Sub

    Private Sub Describe()
        If data Is Nothing Then Return
        Dim shown As Integer = data.DefaultView.Count
        ' DataTable.Select ignores the view's RowFilter, so this count covers every loaded item,
        ' not just the filtered rows.
        Dim published As Integer = data.Select("Published=True").Length
        StatusLabel.Text = "المعروض: " & shown.ToString() & " صنف | المنشور في المتجر: " & published.ToString() & " | المحدد: " & ItemsView.SelectedRowsCount.ToString()
    End Sub

    Private Sub Filter_Changed(sender As Object, e As EventArgs) Handles FilterEdit.EditValueChanged, VisibilityChoice.SelectedIndexChanged
        ApplyFilter()
        Describe()
    End Sub

    Private Sub ItemsView_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ItemsView.SelectionChanged
        Describe()
    End Sub

    '''<summary>يطبق النشر والأسعار وحد المتجر على كل الأصناف المحددة بعملية واحدة لكل صنف.</summary>
    Private Sub ApplyButton_Click(sender As Object, e As EventArgs) Handles ApplyButton.Click
        Act(Sub()
                ' Negative row handles do not map to data rows and are dropped.
                Dim ids As Long() = ItemsView.GetSelectedRows().Where(Function(row) row >= 0).Select(Function(row) CLng(ItemsView.GetDataRow(row)("ItemID"))).ToArray()
                If ids.Length = 0 Then Throw New InvalidOperationException("حدد الأصناف في الجدول أولًا (مربع الاختيار في أول السطر).")
                ' Choice index 0 passes no value; any other index maps to index minus one, so
                ' index 3 sends 2.
                repo.SaveProducts(ids, PublishedToggle.IsOn, If(GuestChoice.SelectedIndex = 0, New Integer?(), GuestChoice.SelectedIndex - 1), If(MemberChoice.SelectedIndex = 0, New Integer?(), MemberChoice.SelectedIndex - 1), ThresholdEdit.Value)
                ItemsView.ClearSelection()
                Reload()
                ' Reload has already rewritten the status line through Describe, so the applied
                ' count is put before that text.
                StatusLabel.Text = "طُبق على " & ids.Length.ToString() & " صنف. " & StatusLabel.Text
            End Sub, "")
    End Sub

    Private Sub FrmStoreBulk_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Escape closes only with no modifier keys and only when ShouldClose allows it.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Close()
        End If
    End Sub
End Class
