' Event handlers for a stock-movement form. The grid's two quantity columns are colored by each
' row's form type code. Several lookup boxes open a search dialog and write the chosen ID and name
' into paired fields. Each lookup box follows the same pattern: ButtonClick routes its delete
' button to KeyDown with Delete to clear the fields, and Click consumes the mark set by that press
' so the same press does not reopen the dialog. Two filter toggles turn each other off, and the
' mouse wheel moves the focused grid row one row at a time.
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Grid
Imports ZaldaTor

Partial Public Class FrmMakhzonHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Cell styling is skipped entirely while either filter toggle is on, including the theme and
    ''' status-cell steps below. Otherwise the two quantity columns get a back color chosen by the
    ''' row's form type code, and every cell then gets the theme appearance. For example, a row
    ''' whose code is 8 shows its quantity cells in MediumSeaGreen at alpha 200, which is denser
    ''' than the alpha 150 used for code 1.
    ''' </summary>
    Private Sub GridView1_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles GridView1.RowCellStyle
        If ChWaitHarakaOnly.IsOn = True Or ChHajezHarakaOnly.IsOn = True Then
        Else
            ' The form type code is read from the row's own cell, so each row is colored
            ' independently of the focused row.
            Dim T As Decimal = OBJ.ToDec(GridView1.GetRowCellValue(e.RowHandle, colFormType_Number.FieldName))
            ' True only for a real data row (non-negative handle) that is also the focused row,
            ' and only while manufacturing selection mode is on.
            Dim isManufacturingSelected As Boolean = _manufacturingSelectionMode AndAlso
                                                     e.RowHandle >= 0 AndAlso
                                                     e.RowHandle = GridView1.FocusedRowHandle

            ' Only the two quantity columns receive a type color. Other columns keep their default
            ' appearance but still pass through the theme step.
            If (e.Column.Name = colKmiaPay.Name) OrElse (e.Column.Name = colKmiaShra.Name) Then


                ' The focused row in manufacturing selection mode gets no type color, so its
                ' quantity cells keep the default appearance.
                If isManufacturingSelected Then
                ElseIf T = 1 Then   'شراء
                    e.Appearance.BackColor = Color.FromArgb(150, Color.MediumSeaGreen)
                ElseIf T = 2 Then    'مرتجع شراء
                    e.Appearance.BackColor = Color.FromArgb(150, Color.LightCoral)
                ElseIf T = 3 Then    'تصنيع
                    e.Appearance.BackColor = Color.FromArgb(150, Color.LightGoldenrodYellow)
                ElseIf T = 4 Then      'رصيد اول مدة
                    e.Appearance.BackColor = Color.FromArgb(150, Color.LightSalmon)
                ElseIf (T = 5) Or (T = 17) Then    'جرد
                    e.Appearance.BackColor = Color.FromArgb(150, Color.LightSteelBlue)
                ElseIf T = 6 Then  'ناقص
                    e.Appearance.BackColor = Color.LightGray
                ElseIf (T = 7) OrElse (T = 24) Then 'مرتجع بيع
                    e.Appearance.BackColor = Color.FromArgb(150, Color.LightSlateGray)
                ElseIf T = 8 Then     'بيع
                    e.Appearance.BackColor = Color.FromArgb(200, Color.MediumSeaGreen)
                ElseIf T = 9 Then    'مرتجع شراء
                    e.Appearance.BackColor = Color.FromArgb(200, Color.LightCoral)
                ElseIf T = 10 Then    'تالف
                    e.Appearance.BackColor = Color.FromArgb(150, Color.Orange)
                ElseIf T = 11 Then 'خصم
                    e.Appearance.BackColor = Color.FromArgb(150, Color.LightSlateGray)
                ElseIf T = 12 Then
                    e.Appearance.BackColor = Color.FromArgb(150, Color.LightBlue)
                ElseIf (T = 13) Or (T = 18) Then
                    e.Appearance.BackColor = Color.FromArgb(150, Color.LightBlue)
                ElseIf T = 14 Then
                    e.Appearance.BackColor = Color.FromArgb(150, Color.Gainsboro)
                ElseIf T = 15 Then
                    e.Appearance.BackColor = Color.FromArgb(150, Color.LightGreen)
                ElseIf T = 16 Then
                    e.Appearance.BackColor = Color.FromArgb(150, Color.AliceBlue)
                ElseIf T = 17 Then
                    e.Appearance.BackColor = Color.FromArgb(150, Color.LightSteelBlue)
                ElseIf T = 18 Then
                    e.Appearance.BackColor = Color.FromArgb(150, Color.LightBlue)
                Else
                    ' A code with no branch falls back to the form's own BackColor.
                    e.Appearance.BackColor = Appearance.BackColor
                End If
            End If

            ' Runs for every styled cell, whether or not a type color was set above.
            VelratoWorkspaceThemeHelper.ApplySemanticAppearance(e.Appearance)
            If _manufacturingSelectionMode Then
                ' Status-cell styling applies only in manufacturing selection mode.
                VelratoManufacturingDemandGridSupport.StyleStatusCell(sender, GridView1, colSilaMfgStatus, e)
            End If
        End If

    End Sub

    ''' <summary>
    ''' A delete-button press is marked so that the Click handler ignores it, then clearing is
    ''' delegated to KeyDown so it lives in one place. Any other press opens the cost-center picker.
    ''' </summary>
    Private Sub TreeCostName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' A read-only box never opens the picker.
        If Not TreeCostName.ReadOnly Then
            Dim TreeName As String = TreeCostName.Text.Trim
            Dim Frm As New FrmTreeCost
            Frm.FormBorderStyle = FormBorderStyle.FixedToolWindow
            Frm.ShowDialog()
            ' A ReturnedNo of zero means nothing was chosen, so the current ID and name stay
            ' unchanged.
            If Not Frm.ReturnedNo = 0 Then
                TreeCostID.Text = Frm.ReturnedNo
                TreeCostName.Text = Frm.ReturnedName
                TreeName = TreeCostName.Text.Trim

            End If
            ' The dialog is disposed only after its returned values have been copied.
            Frm.Dispose()

        End If

    End Sub

    Private Sub TreeCostName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName.KeyDown
        ' The picker opens on Enter in an empty box or on Up/Down. Backspace or Delete clears both
        ' the ID and the name.
        If (e.KeyCode = Keys.Enter And TreeCostName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Clearing happens only when the box is not a free-text editor. With the Standard
            ' style, Backspace and Delete edit the text normally.
            If TreeCostName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                TreeCostName.Text = ""
                TreeCostID.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' If a delete-button press was just marked, this click belongs to that press and is swallowed
    ''' so the picker does not open after clearing.
    ''' </summary>
    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If

        If TreeCostName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The DocumentTypeName_* handlers are wired to the SheetName box through their Handles
    ''' clauses. They pick a sheet into SheetID and SheetName.
    ''' </summary>
    Private Sub DocumentTypeName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles SheetName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            DocumentTypeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If Not SheetName.ReadOnly Then
            Dim F = New FrmSearch()
            ' The list is limited to sheets whose Del flag is not 1 (a null Del counts as 0) and
            ' whose document type matches the SQL value derived from the DocumentTypeName caption.
            ' The branch condition is appended directly, so its text has to carry its own leading
            ' operator or be empty to keep the SQL valid.
            Dim Q As String = "SELECT SheetID AS i, SheetID AS no, SheetName AS name FROM TblSheet WHERE ISNULL(Del,0)<>1 AND DocumentType=" & SilaDocumentTypeNames.DocumentTypeSqlFromCaption(DocumentTypeName.Text) & VelratoBranchScope.ViewBookCondition("BranchID") & " ORDER BY SheetName "
            F.Query = Q
            F.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
            F.Height = 400
            F.ShowDialog()
            If Not F.ReturnedNo = 0 Then
                SheetID.Text = F.ReturnedNo
                SheetName.Text = F.ReturnedName
            End If
        End If
    End Sub

    Private Sub DocumentTypeName_KeyDown(sender As Object, e As KeyEventArgs) Handles SheetName.KeyDown
        If (e.KeyCode = Keys.Enter And SheetName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            DocumentTypeName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Unlike the cost-center box, clearing here is also blocked while the box is
            ' read-only.
            If Not SheetName.ReadOnly AndAlso SheetName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                SheetID.Text = ""
                SheetName.Text = ""
            End If
        End If
    End Sub

    Private Sub DocumentTypeName_Click(sender As Object, e As EventArgs) Handles SheetName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If

        If SheetName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            DocumentTypeName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Turning this toggle on turns the other off. Setting the other to False makes its own handler
    ''' do nothing, so the two handlers cannot bounce back and forth.
    ''' </summary>
    Private Sub ChWaitFatoraOnly_Toggled(sender As Object, e As EventArgs) Handles ChWaitHarakaOnly.Toggled
        If ChWaitHarakaOnly.IsOn = True Then
            ChHajezHarakaOnly.IsOn = False
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the handler above. Turning one toggle off leaves the other as it is.
    ''' </summary>
    Private Sub ChHajezFatoraOnly_Toggled(sender As Object, e As EventArgs) Handles ChHajezHarakaOnly.Toggled
        If ChHajezHarakaOnly.IsOn = True Then
            ChWaitHarakaOnly.IsOn = False
        End If

    End Sub

    ''' <summary>
    ''' This picker has no read-only check. It lists tree nodes under the parent ID stored in
    ''' TreeDr("TreeID_Mandob") and passes the current cost-center ID, so choosing a cost center
    ''' first affects what the dialog receives.
    ''' </summary>
    Private Sub TreeName_Mandob_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeName_Mandob.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_Mandob_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Dim Frm As New FrmSearchTree
        Frm.SQLConditional = "WHERE TreeParentID=" & OBJ.ToDec(TreeDr("TreeID_Mandob"))
        Frm.ChildOnly = False
        Frm.SelectedTreeCostID = OBJ.ToDec(TreeCostID.Text)
        ' When ProgDr("TreeType") is 1, the dialog's rows are grouped by the tree type column.
        If ProgDr("TreeType") = 1 Then Frm.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0

        Frm.ShowDialog()
        ' A TreeID of zero means the dialog was closed without a choice.
        If Frm.TreeID <> 0 Then
            TreeID_Mandob.Text = Frm.TreeID
            TreeName_Mandob.Text = Frm.TreeName
        End If
    End Sub
    ''' <summary>
    ''' Same key rules as the other lookup boxes: Enter on empty text or Up/Down opens the picker,
    ''' and Backspace or Delete clears it when the box is not Standard style.
    ''' </summary>
    Private Sub TreeName_Mandob_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName_Mandob.KeyDown
        If (e.KeyCode = Keys.Enter And TreeName_Mandob.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_Mandob_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If TreeName_Mandob.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                TreeName_Mandob.Text = ""
                TreeID_Mandob.Text = ""
            End If
        End If
    End Sub
    Private Sub TreeName_Mandob_Click(sender As Object, e As EventArgs) Handles TreeName_Mandob.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If

        If TreeName_Mandob.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeName_Mandob_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The shipping-company query has no filter, so every row of TblShippingCompany is offered.
    ''' </summary>
    Private Sub ShippingComName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles ShippingComName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ShippingComName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If Not ShippingComName.ReadOnly Then
            Dim F = New FrmSearch()
            Dim Q As String = "SELECT ShippingComID AS i, ShippingComID AS no, ShippingComName AS name FROM TblShippingCompany "
            F.Query = Q
            F.GridView1.Columns.ColumnByName("colName").Caption = "التوصيـل"
            F.ShowDialog()
            If Not F.ReturnedNo = 0 Then
                ShippingComID.Text = F.ReturnedNo
                ShippingComName.Text = F.ReturnedName
            End If
        End If
    End Sub

    Private Sub ShippingComName_KeyDown(sender As Object, e As KeyEventArgs) Handles ShippingComName.KeyDown
        If (e.KeyCode = Keys.Enter And ShippingComName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ShippingComName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If ShippingComName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                ShippingComID.Text = ""
                ShippingComName.Text = ""
            End If
        End If
    End Sub

    Private Sub ShippingComName_Click(sender As Object, e As EventArgs) Handles ShippingComName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If

        If ShippingComName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            ShippingComName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The selected ID goes into GarmetraAmalID and its state into GarmetraAmalState. Writing the
    ''' state raises GarmetraAmalState_TextChanged, which recolors the name box.
    ''' </summary>
    Private Sub GarmetraAmalName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles GarmetraAmalName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            GarmetraAmalName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If Not GarmetraAmalName.ReadOnly Then
            Dim F = New FrmSearchGarmetraAmal()
            ' The dialog receives the fixed DocumentTypeNumber 7777.
            F.DocumentTypeNumber = 7777
            F.ShowDialog()
            If Not F.TempGarmetraAmalID = 0 Then
                GarmetraAmalID.Text = F.TempGarmetraAmalID
                GarmetraAmalState.Text = F.TempGarmetraAmalState
                ' The box shows "ID - name", so its text is for display only. The ID comes from
                ' GarmetraAmalID.
                GarmetraAmalName.Text = F.TempGarmetraAmalID & " - " & F.TempGarmetraAmalName
            End If
        End If

    End Sub

    ''' <summary>
    ''' Unlike the other lookup boxes, Enter never opens this picker; only Up/Down does. Clearing
    ''' resets the ID, the state and the displayed name together.
    ''' </summary>
    Private Sub GarmetraAmalName_KeyDown(sender As Object, e As KeyEventArgs) Handles GarmetraAmalName.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GarmetraAmalName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If Not GarmetraAmalName.ReadOnly AndAlso GarmetraAmalName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                GarmetraAmalID.Text = ""
                GarmetraAmalState.Text = ""
                GarmetraAmalName.Text = ""
            End If
        End If
    End Sub

    Private Sub GarmetraAmalName_Click(sender As Object, e As EventArgs) Handles GarmetraAmalName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If

        If GarmetraAmalName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            GarmetraAmalName_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The name box color follows the state: 1 gives Orange, 2 gives MediumSeaGreen, 3 gives
    ''' LightCoral. A state of 0 assigns aColor, a freshly declared Color that was never set. Any
    ''' other value leaves the current color unchanged.
    ''' </summary>
    Private Sub GarmetraAmalState_TextChanged(sender As Object, e As EventArgs) Handles GarmetraAmalState.TextChanged
        Dim aColor As Color
        If OBJ.ToDec(GarmetraAmalState.Text) = 0 Then
            GarmetraAmalName.BackColor = aColor
        ElseIf OBJ.ToDec(GarmetraAmalState.Text) = 1 Then
            GarmetraAmalName.BackColor = Color.Orange
        ElseIf OBJ.ToDec(GarmetraAmalState.Text) = 2 Then
            GarmetraAmalName.BackColor = Color.MediumSeaGreen
        ElseIf OBJ.ToDec(GarmetraAmalState.Text) = 3 Then
            GarmetraAmalName.BackColor = Color.LightCoral
        End If

        If OBJ.ToDec(GarmetraAmalState.Text) = 0 Then
            aColor = GarmetraAmalName.BackColor
        End If
    End Sub

    ''' <summary>
    ''' Each wheel event moves the focus by exactly one row, whatever the size of the delta, and the
    ''' row is clamped to the range 0 to RowCount - 1. For example, with 5 rows and row 4 focused,
    ''' scrolling down keeps row 4.
    ''' </summary>
    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
        If GridView1.RowCount > 0 Then
            ' The grid takes focus first so that the row change is visible as the focused row.
            GridView1.Focus()
            Dim CurrentRow As Integer = GridView1.FocusedRowHandle
            ' تمرير لأعلى
            If e.Delta > 0 Then
                If CurrentRow > 0 Then
                    GridView1.FocusedRowHandle = CurrentRow - 1
                End If
            Else
                ' تمرير لأسفل
                If CurrentRow < GridView1.RowCount - 1 Then
                    GridView1.FocusedRowHandle = CurrentRow + 1
                End If
            End If
            ' Marking the event handled stops the grid from also scrolling by its own amount.
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
            'إبطال حدث التمرير
        Else
            ' With no rows, the event is left unhandled and the grid's default wheel behaviour
            ' applies.
            Exit Sub

        End If

    End Sub


End Class
