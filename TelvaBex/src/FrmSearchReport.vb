''' <summary>
''' A dialog that collects two report filters, a tree entry and a tree-cost entry, each held as an
''' ID box paired with a name box. Typing an ID looks up its name in the database. The name boxes
''' open a picker (FrmSearchTree or FrmTreeCost) on button press, click, Enter or arrow keys, and
''' the choice is written back to both boxes. The caller sets SelectedTreeParentID before showing
''' the form to narrow the tree picker, then reads DoSearch after it closes.
''' </summary>
Public Class FrmSearchReport
    ''' <summary>
    ''' Declared without a type, so it is an Object. It becomes True only through BtnOk, so closing
    ''' by Escape or the window button leaves it False.
    ''' </summary>
    Public Property DoSearch = False
    ''' <summary>
    ''' 0 means no parent restriction; any other value limits the tree picker to that parent's
    ''' branch.
    ''' </summary>
    Public Property SelectedTreeParentID As Long = 0

    Private Sub FrmSearchReport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
       TreeName.Select()
    End Sub

    Private Sub TreeID_TextChanged(sender As Object, e As EventArgs) Handles TreeID.TextChanged

        ' An ID that converts to 0 clears the name and skips the query.
        If OBJ.ToDec(TreeID.Text, Nothing) = 0 Then
            TreeName.Text = ""
            Return
        End If

        ' This also runs when the picker writes TreeID back, so the name is queried once and then
        ' overwritten by the picker's own name. When no row matches, the name box is emptied.
        Dim TreeNm = OBJ.GetValue("SELECT TOP(1) TreeName FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text, Nothing), "TreeName")
        If TreeNm <> "" Then
            TreeName.Text = TreeNm
        Else
            TreeName.Text = ""
        End If

    End Sub

    Private Sub TreeName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName.ButtonClick
        If TreeName.ReadOnly Then Return
        Dim FrmSearchC As New FrmSearchTree
        ' With a parent set, ProgDr("TreeType") picks the filter column: 2 uses TreeID_3, and 1
        ' uses TreeID_1 with grouping removed. Any other type keeps the picker's default query
        ' unchanged.
        If SelectedTreeParentID <> 0 Then
            If ProgDr("TreeType") = 2 Then
                FrmSearchC.SQLConditional = "WHERE TreeID_3=" & SelectedTreeParentID
            ElseIf ProgDr("TreeType") = 1 Then
                FrmSearchC.SQLConditional = "WHERE TreeID_1=" & SelectedTreeParentID
                FrmSearchC.GridView1.ClearGrouping()
                FrmSearchC.GridView1.RefreshData()
            End If
        Else
            ' TreeParentName joins the parent's number and name with a hyphen, for example "12"
            ' and "Cash" give "12-Cash". When no parent row exists, the row's own TreeName is used
            ' instead.
            FrmSearchC.SQLQuery = "SELECT *, ISNULL( (SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeParentID), TreeName) AS TreeParentName FROM TblTree a WHERE 1=1 "
        End If
        FrmSearchC.ChildOnly = False
        FrmSearchC.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text, Nothing)
        FrmSearchC.TxtSearch.Text = TreeName.Text.Trim
        ' Grouping by tree type applies only to type 1 with no parent, which is the case that
        ' shows the whole tree.
        If ProgDr("TreeType") = 1 AndAlso SelectedTreeParentID = 0 Then
            FrmSearchC.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If

        FrmSearchC.ShowDialog()
        ' TreeID stays 0 when the picker closes without a choice, so the current values are kept.
        If FrmSearchC.TreeID <> 0 Then
            TreeID.Text = FrmSearchC.TreeID
            TreeName.Text = FrmSearchC.TreeName
        End If
        FrmSearchC.Dispose()
    End Sub

    Private Sub TreeName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName.KeyDown

        ' Back and Delete clear both the name and the ID, not one character, unless text editing
        ' is disabled.
        If e.KeyCode = Windows.Forms.Keys.Back Or e.KeyCode = Windows.Forms.Keys.Delete Then
            If TreeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor Then
                TreeName.Text = ""
                TreeID.Text = ""
            End If
        ElseIf e.KeyCode = Windows.Forms.Keys.Return Or e.KeyCode = Windows.Forms.Keys.Up Or e.KeyCode = Windows.Forms.Keys.Down Then
            ' Nothing is passed as sender and arguments; the button handler reads neither.
            TreeName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub TreeName_Click(sender As Object, e As EventArgs) Handles TreeName.Click
        ' A click opens the picker only while the editor accepts text.
        If TreeName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor Then
            TreeName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub TreeName_Enter(sender As Object, e As EventArgs) Handles TreeName.Enter
        TreeName.SelectAll()
    End Sub

    Private Sub TreeCostID_TextChanged(sender As Object, e As EventArgs) Handles TreeCostID.TextChanged

        If OBJ.ToDec(TreeCostID.Text, Nothing) = 0 Then
            TreeCostName.Text = ""
            Return
        End If

        Dim TreeNm = OBJ.GetValue("SELECT TOP(1) TreeCostName FROM TblTreeCost WHERE TreeCostID=" & OBJ.ToDec(TreeCostID.Text, Nothing), "TreeCostName")
        If TreeNm <> "" Then
            TreeCostName.Text = TreeNm
        Else
            TreeCostName.Text = ""
        End If

    End Sub

    Private Sub TreeCostName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        If TreeCostName.ReadOnly Then Return
        Dim Frm As New FrmTreeCost
        ' Shown with a tool-window border, unlike its normal use.
        Frm.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Frm.ShowDialog()
        ' ReturnedNo of 0 means nothing was chosen, so the current filter is kept.
        If Frm.ReturnedNo <> 0 Then
            TreeCostID.Text = Frm.ReturnedNo
            TreeCostName.Text = Frm.ReturnedName
        End If
        Frm.Dispose()

    End Sub

    Private Sub TreeCostName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName.KeyDown
        If e.KeyCode = Windows.Forms.Keys.Back Or e.KeyCode = Windows.Forms.Keys.Delete Then
            If TreeCostName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor Then
                TreeCostName.Text = ""
                TreeCostID.Text = ""
            End If
        ElseIf e.KeyCode = Windows.Forms.Keys.Return Or e.KeyCode = Windows.Forms.Keys.Up Or e.KeyCode = Windows.Forms.Keys.Down Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName.Click
        If TreeCostName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub TreeCostName_Enter(sender As Object, e As EventArgs) Handles TreeCostName.Enter
        TreeCostName.SelectAll()
    End Sub


    Private Sub BtnOk_Click(sender As Object, e As EventArgs) Handles BtnOk.Click

        DoSearch = True
        Me.Close()
    End Sub

    Private Sub FrmSearchReport_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None Then
            ' A plain Escape closes the form with Cancel only when VelratoEscClose.ShouldClose
            ' allows it, and DoSearch stays False.
            If VelratoEscClose.ShouldClose(Me) Then
                e.Handled = True
                DialogResult = DialogResult.Cancel
                Me.Close()
            End If
        End If
    End Sub
End Class
