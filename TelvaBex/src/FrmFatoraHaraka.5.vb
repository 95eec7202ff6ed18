' Handlers for three lookup boxes on the invoice form: a sales representative account, a shipping
' company and a work order. Each box follows the same flow: its button or an arrow key opens a
' search dialog and copies the chosen ID and name into the form. Its delete button or Back/Delete
' clears them. The Click handler swallows the click that follows a delete-button press. The rest
' of the file colours the work-order box by its state, colours grid rows by days overdue, and
' makes the mouse wheel move the focused row.
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.BandedGrid

Partial Public Class FrmFatoraHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub TreeName_Mandob_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeName_Mandob.ButtonClick
        ' The delete button is handled as a Delete key press so that clearing lives in one place,
        ' KeyDown. The button is marked first so that the Click event it also raises does not
        ' reopen the search.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_Mandob_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Dim Search As New FrmSearchTree
        ' Only children of the form's configured representative parent node are offered, for
        ' example TreeParentID=42 when TreeDr holds 42.
        Search.SQLConditional = "WHERE TreeParentID=" & OBJ.ToDec(TreeDr("TreeID_Mandob"))
        Search.ChildOnly = False
        Search.SelectedTreeCostID = CLng(OBJ.ToDec(TreeCostID.Text))
        ' When the program's tree type setting is 1, the search grid is grouped by tree type.
        If ProgDr("TreeType") = 1 Then
            Search.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If
        Search.ShowDialog()
        ' A zero TreeID means the dialog closed without a choice, so the current selection is
        ' kept.
        If Search.TreeID <> 0 Then
            TreeID_Mandob.Text = Search.TreeID
            TreeName_Mandob.Text = Search.TreeName
        End If
    End Sub

    Private Sub TreeName_Mandob_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeName_Mandob.KeyDown
        ' Enter opens the search only on an empty box, so Enter on a filled box does nothing here.
        ' Up and Down always open it.
        If (e.KeyCode = Keys.Enter And TreeName_Mandob.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_Mandob_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso TreeName_Mandob.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeName_Mandob.Text = ""
            TreeID_Mandob.Text = ""
        End If
    End Sub

    Private Sub TreeName_Mandob_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeName_Mandob.Click
        ' Returns early when this click came from the delete button marked in ButtonClick.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If
        ' In non-Standard styles the box acts as a picker, so a plain click opens the search.
        If TreeName_Mandob.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeName_Mandob_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub ShippingComName_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ShippingComName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ShippingComName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' A read-only box never opens the search, whether from the button, a key or a click.
        If Not ShippingComName.ReadOnly Then
            Dim Search As New FrmSearch
            ' The company ID is returned twice, under the aliases i and no. The dialog reads the
            ' chosen ID back as ReturnedNo.
            Search.Query = "SELECT ShippingComID AS i, ShippingComID AS no, ShippingComName AS name FROM TblShippingCompany "
            Search.GridView1.Columns.ColumnByName("colName").Caption = "التوصيـل"
            Search.ShowDialog()
            If Search.ReturnedNo <> 0 Then
                ShippingComID.Text = Search.ReturnedNo
                ShippingComName.Text = Search.ReturnedName
            End If
        End If
    End Sub

    Private Sub ShippingComName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ShippingComName.KeyDown
        ' Same key rules as the representative box: Enter on an empty box, or Up/Down, opens the
        ' search.
        If (e.KeyCode = Keys.Enter And ShippingComName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ShippingComName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso ShippingComName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            ShippingComID.Text = ""
            ShippingComName.Text = ""
        End If
    End Sub

    Private Sub ShippingComName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ShippingComName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If
        If ShippingComName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            ShippingComName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub GarmetraAmalName_ButtonClick(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles GarmetraAmalName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            GarmetraAmalName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' As with the shipping box, a read-only work-order box never opens the search.
        If GarmetraAmalName.ReadOnly = False Then
            Dim Search As New FrmSearchGarmetraAmal
            Search.DocumentTypeNumber = 7777
            Search.ShowDialog()
            If Search.TempGarmetraAmalID <> 0 Then
                GarmetraAmalID.Text = Search.TempGarmetraAmalID
                ' Setting the state raises GarmetraAmalState_TextChanged, which colours the work-order
                ' box.
                GarmetraAmalState.Text = Search.TempGarmetraAmalState
                ' The box shows "ID - Name", for example "15 - Cutting". The bare ID is kept in
                ' GarmetraAmalID.
                GarmetraAmalName.Text = Search.TempGarmetraAmalID & " - " & Search.TempGarmetraAmalName
            End If
        End If
    End Sub

    Private Sub GarmetraAmalName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GarmetraAmalName.KeyDown
        ' Unlike the other two boxes, Enter does not open this search. Only Up and Down do.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GarmetraAmalName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso GarmetraAmalName.ReadOnly = False AndAlso GarmetraAmalName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            GarmetraAmalID.Text = ""
            ' The state is cleared together with the ID and name so that the colour always matches
            ' the current selection.
            GarmetraAmalState.Text = ""
            GarmetraAmalName.Text = ""
        End If
    End Sub

    Private Sub GarmetraAmalName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GarmetraAmalName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If
        If GarmetraAmalName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            GarmetraAmalName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    Private Sub GarmetraAmalState_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GarmetraAmalState.TextChanged
        Dim xColor As Color
        ' State 0 applies xColor, which is still the default Color.Empty at this point. This
        ' resets the box to its normal background. States other than 0 to 3 leave the background
        ' unchanged.
        If OBJ.ToDec(GarmetraAmalState.Text) = 0 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(Me.GarmetraAmalName, xColor)
        ElseIf OBJ.ToDec(GarmetraAmalState.Text) = 1 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(Me.GarmetraAmalName, Color.Orange)
        ElseIf OBJ.ToDec(GarmetraAmalState.Text) = 2 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(Me.GarmetraAmalName, Color.MediumSeaGreen)
        ElseIf OBJ.ToDec(GarmetraAmalState.Text) = 3 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(Me.GarmetraAmalName, Color.LightCoral)
        End If
        If OBJ.ToDec(GarmetraAmalState.Text) = 0 Then
            xColor = Me.GarmetraAmalName.BackColor
        End If
    End Sub

    Private Sub GridView1_RowCellStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles GridView1.RowCellStyle
        ' In manufacturing selection mode the status cell is styled first, whether or not a due
        ' date is set.
        If _manufacturingSelectionMode Then
            VelratoManufacturingDemandGridSupport.StyleStatusCell(sender, GridView1, colSilaMfgStatus, e)
        End If
        ' With no due date there is nothing to compare against, so overdue colouring is skipped.
        If EstehqaqDate.EditValue = Nothing Then Exit Sub
        Dim OverDays As Decimal = OBJ.ToDec(GridView1.GetRowCellValue(e.RowHandle, colDaysOverdue.FieldName))
        ' Negative row handles are group and special rows, so only data rows are coloured. A
        ' negative days-overdue value tints that cell coral, and a positive one tints it green.
        ' Both use alpha 150. Zero gets no colouring.
        If e.RowHandle >= 0 AndAlso OBJ.ToDec(GridView1.GetRowCellDisplayText(e.RowHandle, colDaysOverdue)) < 0 Then
            If e.Column.Name = colDaysOverdue.Name Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightCoral)
            End If
            ' The theme helper adjusts the appearance of every cell in the row, not just the days
            ' column.
            VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
        ElseIf e.RowHandle >= 0 AndAlso OBJ.ToDec(GridView1.GetRowCellDisplayText(e.RowHandle, colDaysOverdue)) > 0 Then
            If e.Column.Name = colDaysOverdue.Name Then
                e.Appearance.BackColor = Color.FromArgb(150, Color.LightGreen)
            End If
            VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
        End If
    End Sub

    Private Sub GridView1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles GridView1.MouseWheel
        ' Each wheel event moves focus by exactly one row, whatever the wheel delta. Focus stops
        ' at the first and last row.
        If GridView1.RowCount > 0 Then
            GridView1.Focus()
            Dim RHL As Integer = GridView1.FocusedRowHandle
            If e.Delta > 0 Then
                If RHL > 0 Then
                    GridView1.FocusedRowHandle = RHL - 1
                End If
            Else
                If RHL < GridView1.RowCount - 1 Then
                    GridView1.FocusedRowHandle = RHL + 1
                End If
            End If
            ' Marking the event handled stops the grid's own wheel scrolling, so only the focus
            ' moves.
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
        End If
    End Sub

    Private Sub EstehqaqSearch_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EstehqaqSearch.CheckedChanged
        ' Checking or unchecking the box resets the due date to the current date and time. Because
        ' the date is then never Nothing, RowCellStyle colours rows by days overdue.
        EstehqaqDate.EditValue = Now
    End Sub

End Class
