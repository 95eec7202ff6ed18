' Handles the invoice form's dimension pickers (project, cost center, outgoing and incoming cost
' centers, shipping company) and the project item budget check. Each picker follows the same flow:
' Click opens the selection dialog unless the click came from the editor's delete button,
' ButtonClick either routes the delete button to KeyDown or runs the dialog, and KeyDown opens the
' dialog on Up/Down or clears on Back/Delete. Selections on a saved invoice (nonzero FatoraID) are
' written to user history with the old and new text. Choosing a shipping company also fills and
' shows the shipping tab from the invoice's customer and totals.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports ZaldaTor.Core

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Returns True to let the invoice proceed and False only when
    ''' SilaDimensionUi.ConfirmProjectBudget returns False. It returns True at once for a blank
    ''' project item, for form types other than 1, 22 and 15, for a net added cost of zero or less,
    ''' and for any exception in the check.
    ''' </summary>
    Private Function ConfirmInvoiceProjectItemBudget() As Boolean
        Dim itemId As Long = SilaDimensionTags.ToId(ProjectItemID.Text)
        Dim invoiceType As Object = OBJ.ToDec(FormType_Number, Nothing)

        If itemId = 0 OrElse Not (invoiceType = 1 OrElse invoiceType = 22 OrElse invoiceType = 15) Then
            Return True
        End If

        Try
            Dim invoiceTotal As Decimal = 0
            For i = 0 To GridView1.DataRowCount - 1
                ' Sums cost times quantity over the grid's data rows. For example, rows of 2 × 10
                ' and 3 × 5 give 35.
                invoiceTotal += OBJ.ToDec(GridView1.GetRowCellValue(i, colItemCost), Nothing) * OBJ.ToDec(GridView1.GetRowCellValue(i, colKmia), Nothing)
            Next

            Dim connectionString As String = VelratoFinancialStatementsSchemaService.ResolveConnectionString("")
            ' Subtracts what is already stored for this invoice and item, so only the increase is
            ' checked. Continuing the example, stored 20 leaves 15 and goes on to the prompt.
            ' Stored 40 leaves -5 and returns True without prompting.
            invoiceTotal -= SilaProjectItemService.PersistedInvoiceCost(connectionString, CLng(OBJ.ToDec(FatoraID.Text, Nothing)), CLng(OBJ.ToDec(DocumentType_Sheet, Nothing)), itemId)
            If invoiceTotal <= 0 Then Return True

            Return SilaDimensionUi.ConfirmProjectBudget(Me, SilaProjectItemService.EvaluateInvoiceCost(connectionString, itemId, invoiceTotal), connectionString)
        Catch
            Return True
        End Try
    End Function

#Region "Project, TreeCostName, FromTreeCostName, ToTreeCostName , ShippingComName"

    Private Sub ProjectName_Click(sender As Object, e As EventArgs) Handles ProjectName.Click
        ' A click that follows a press of the editor's delete button is swallowed here, so
        ' clearing the field does not reopen the picker.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub

        ProjectName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub ProjectName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ProjectName.KeyDown
        ' Up/Down open the picker. Back/Delete clear the project, its name and the project item
        ' together, since an item belongs to its project, and mark the form dirty. Clearing only
        ' happens when the editor is enabled and not read-only.
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ProjectName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso Not ProjectName.ReadOnly AndAlso ProjectName.Enabled Then
            SilaDimensionUi.ClearProject(ProjectID, ProjectName, ProjectItemID)
            is_Dirty = True
        End If

    End Sub


#Region "TreeCostName"

    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName.Click
        ' Opens the picker only when the editor is not in Standard (free-typing) style. Otherwise
        ' a click just places the caret.
        Dim isDeleteClick As Boolean = VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender)

        If isDeleteClick Then
            Exit Sub
        Else
            If TreeCostName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                TreeCostName_ButtonClick(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub TreeCostName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeCostName.ButtonClick
        ' The delete button is turned into a simulated Delete key so clearing follows the KeyDown
        ' path. The click is marked so the Click event that follows it is consumed by
        ' ConsumeDeleteButtonClick.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            Me.TreeCostName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If TreeCostName.ReadOnly Then
            Exit Sub
        End If

        ' Resets filters, find text, grouping and sorting on the invoice grid before changing the
        ' cost center, so the grid shows every row in natural order.
        GridView1.ClearColumnsFilter()
        GridView1.ClearFindFilter()
        GridView1.ClearGrouping()
        GridView1.ClearSorting()

        ' The old text is captured before the dialog so the history entry can show the change.
        Dim old As String = TreeCostName.Text.Trim
        Using Frm As New FrmTreeCost
            Frm.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
            Frm.ShowDialog()
            ' A zero return means nothing was chosen. Exit Sub leaves the Using block, which
            ' disposes the dialog, and skips the history entry.
            If Frm.ReturnedNo = 0 Then Exit Sub
            Me.TreeCostID.Text = Frm.ReturnedNo
            Me.TreeCostName.Text = Frm.ReturnedName
        End Using

        Dim new_ As String = TreeCostName.Text.Trim
        ' حفظ سجل تعديل
        If OBJ.ToDec(FatoraID.Text, Nothing) <> 0 Then
            Dim his13 As String = "تعديل مركز التكلفة في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ] "
            his13 &= " من: [ " & old & " ] إلى: [ " & new_ & " ] " & " عند الساعة: " & Now & " "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text, Nothing), "تعديل مركز تكلفة", his13)
        End If
    End Sub

    Private Sub TreeCostName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeCostName.KeyDown
        ' And binds tighter than Or, so this reads as (Enter with empty text) or Up or Down. Enter
        ' on a filled editor does nothing.
        If e.KeyCode = Keys.Enter And TreeCostName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If TreeCostName.ReadOnly = False Then
                GridView1.ClearColumnsFilter()
                GridView1.ClearFindFilter()
                GridView1.ClearGrouping()
                GridView1.ClearSorting()
                ' In Standard style, Back/Delete are left to edit the typed text and the stored id
                ' is kept. In other styles the name and id are cleared together.
                If TreeCostName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                    TreeCostName.Text = ""
                    TreeCostID.Text = ""
                End If
            End If
        End If
    End Sub

#End Region

#Region "TreeCostName From"

    Private Sub FromTreeCostName_Click(sender As Object, e As EventArgs) Handles FromTreeCostName.Click
        Dim isDeleteClick As Boolean = VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender)

        If isDeleteClick Then
            Exit Sub
        Else
            If FromTreeCostName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                FromTreeCostName_ButtonClick(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub FromTreeCostName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles FromTreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            Me.FromTreeCostName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        ' Unlike the plain cost center, the outgoing cost center can only be chosen while the grid
        ' is empty.
        If Not FromTreeCostName.ReadOnly Then
            GridView1.ClearColumnsFilter()
            GridView1.ClearFindFilter()
            GridView1.ClearGrouping()
            GridView1.ClearSorting()

            ' RowCount is read after the filters and grouping are cleared, so it counts every row.
            ' Any existing line blocks the change.
            If GridView1.RowCount > 0 Then
                Exit Sub
            End If

            Dim old As String = FromTreeCostName.Text.Trim
            Using Frm As New FrmSearch
                Dim emptyTreeCosts As String = ""
                ' Users whose ShowHideTreeCost is 0 do not see cost centers flagged HideTreeCost.
                ' With no user row, hidden ones are listed too. Deleted cost centers (Del = 1) are
                ' always excluded.
                If Not IsNothing(UserDr) Then
                    If UserDr("ShowHideTreeCost") = 0 Then
                        emptyTreeCosts = " AND HideTreeCost=0 "
                    End If
                End If
                Frm.Query = "SELECT TreeCostID AS i, TreeCostID AS no, TreeCostName AS name FROM TblTreeCost WHERE Del<>1 " & emptyTreeCosts & ""
                ' The shared search form is relabelled for the outgoing side only. The query is
                ' the same one used for the incoming side.
                Frm.GridView1.Columns.ColumnByName("colName").Caption = "مركز تكلفة الإخراج"
                Frm.ShowDialog()
                If Frm.ReturnedNo = 0 Then Exit Sub
                Me.FromTreeCostID.Text = Frm.ReturnedNo
                Me.FromTreeCostName.Text = Frm.ReturnedName
            End Using

            Dim new_ As String = FromTreeCostName.Text.Trim
            ' حفظ سجل تعديل
            If OBJ.ToDec(FatoraID.Text, Nothing) <> 0 Then
                Dim his13 As String = "تعديل مركز تكلفة الإخراج في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ] "
                his13 &= " من: [ " & old & " ] إلى: [ " & new_ & " ] " & " عند الساعة: " & Now & " "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text, Nothing), "تعديل مركز التكلفة", his13)
            End If
        End If
    End Sub

    Private Sub FromTreeCostName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FromTreeCostName.KeyDown
        If e.KeyCode = Keys.Enter And FromTreeCostName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            FromTreeCostName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If FromTreeCostName.ReadOnly = False Then
                GridView1.ClearColumnsFilter()
                GridView1.ClearFindFilter()
                GridView1.ClearGrouping()
                GridView1.ClearSorting()

                ' Clearing is refused while the grid has rows, matching the picker's rule, so the
                ' id cannot be removed once lines exist.
                If GridView1.RowCount > 0 Then
                    Exit Sub
                End If

                If FromTreeCostName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                    FromTreeCostName.Text = ""
                    FromTreeCostID.Text = ""
                End If
            End If
        End If
    End Sub

#End Region

#Region "TreeCostName To"

    Private Sub ToTreeCostName_Click(sender As Object, e As EventArgs) Handles ToTreeCostName.Click
        Dim isDeleteClick As Boolean = VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender)

        If isDeleteClick Then
            Exit Sub
        Else
            If ToTreeCostName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                ToTreeCostName_ButtonClick(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub ToTreeCostName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ToTreeCostName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            Me.ToTreeCostName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If Not ToTreeCostName.ReadOnly Then
            GridView1.ClearColumnsFilter()
            GridView1.ClearFindFilter()
            GridView1.ClearGrouping()
            GridView1.ClearSorting()

            ' Same guard as the outgoing side: the incoming cost center is fixed once the grid
            ' holds any row.
            If GridView1.RowCount > 0 Then
                Exit Sub
            End If

            Dim old As String = ToTreeCostName.Text.Trim
            Using Frm As New FrmSearch
                Dim emptyTreeCosts As String = ""
                If Not IsNothing(UserDr) Then
                    If UserDr("ShowHideTreeCost") = 0 Then
                        emptyTreeCosts = " AND HideTreeCost=0 "
                    End If
                End If
                Frm.Query = "SELECT TreeCostID AS i, TreeCostID AS no, TreeCostName AS name FROM TblTreeCost WHERE Del<>1 " & emptyTreeCosts & ""
                Frm.GridView1.Columns.ColumnByName("colName").Caption = "مركز تكلفة الإدخال"
                Frm.ShowDialog()
                If Frm.ReturnedNo = 0 Then Exit Sub
                Me.ToTreeCostID.Text = Frm.ReturnedNo
                Me.ToTreeCostName.Text = Frm.ReturnedName
            End Using

            Dim new_ As String = ToTreeCostName.Text.Trim
            ' حفظ سجل تعديل
            If OBJ.ToDec(FatoraID.Text, Nothing) <> 0 Then
                Dim his13 As String = "تعديل مركز تكلفة الإدخال في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ] "
                his13 &= " من: [ " & old & " ] إلى: [ " & new_ & " ] " & " عند الساعة: " & Now & " "
                SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text, Nothing), "تعديل مركز التكلفة", his13)
            End If
        End If
    End Sub

    Private Sub ToTreeCostName_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ToTreeCostName.KeyDown
        If e.KeyCode = Keys.Enter And ToTreeCostName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ToTreeCostName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If ToTreeCostName.ReadOnly = False Then
                GridView1.ClearColumnsFilter()
                GridView1.ClearFindFilter()
                GridView1.ClearGrouping()
                GridView1.ClearSorting()

                ' Back/Delete cannot clear the incoming cost center while rows exist.
                If GridView1.RowCount > 0 Then
                    Exit Sub
                End If

                If ToTreeCostName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                    ToTreeCostName.Text = ""
                    ToTreeCostID.Text = ""
                End If
            End If
        End If
    End Sub

#End Region

#Region "ShippingComName"

    Private Sub ShippingComName_Click(sender As Object, e As EventArgs) Handles ShippingComName.Click
        Dim isDeleteClick As Boolean = VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender)

        If isDeleteClick Then
            Exit Sub
        Else
            If ShippingComName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                ShippingComName_ButtonClick(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Beyond choosing a company, a successful pick fills the shipping tab from the invoice and
    ''' then shows and selects that tab.
    ''' </summary>
    Private Sub ShippingComName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles ShippingComName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            Me.ShippingComName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If ShippingComName.ReadOnly Then
            Exit Sub
        End If

        Dim old As String = ShippingComName.Text.Trim()
        Using frm As New FrmSearchListEditor
            frm.RightToLeft = Me.RightToLeft
            frm.RightToLeftLayout = True
            frm.Text = "الـبـحـث"
            frm.Frm_load = 1
            frm.ItemCaption = "شركة الشحن"
            frm.Tbl_Name = "TblShippingCompany"
            frm.Col_Id = "ShippingComID"
            frm.Col_Name = "ShippingComName"
            ' A template whose {0} takes a company id. It finds a non-deleted invoice that uses
            ' that company, so the list editor can tell when a company is in use.
            frm.InUseQuery = "SELECT TOP(1) FatoraID FROM TblFatora WHERE ISNULL(Del,0)<>1 AND ShippingComID={0}"
            ' Selects the Del column along with id and name, with no Del filter, so the editor
            ' receives deleted rows as well.
            frm.Query = "SELECT " & frm.Col_Id & " AS i, " & frm.Col_Id & " AS no, " & frm.Col_Name & " AS name, Del" & " FROM " & frm.Tbl_Name & ""
            frm.ShowDialog()

            ' An empty result leaves every field and the shipping tab untouched.
            If frm.ReturnedNo = Nothing Then Exit Sub
            Me.ShippingComID.Text = frm.ReturnedNo
            Me.ShippingComName.Text = frm.ReturnedName
        End Using

        Dim new_ As String = ShippingComName.Text.Trim
        ' حفظ سجل تعديل
        If OBJ.ToDec(FatoraID.Text, Nothing) <> 0 Then
            Dim his13 As String = "تعديل اسم شركة الشحـن في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text, Nothing) & " ] "
            his13 &= " من: [ " & old & " ] إلى: [ " & new_ & " ] " & " عند الساعة: " & Now & " "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(FatoraID.Text, Nothing), "تعديل اسم شركة الشحـن", his13)
        End If

        ' Split keeps everything after the first hyphen. "12-Name" gives "Name", "12-Al-Name"
        ' gives "Al-Name", and spaces around the hyphen stay in the result.
        If TreeName.Text.Contains("-") Then
            ShippingCustomerName.Text = TreeName.Text.Trim.Split(New Char() {"-"c}, 2)(1)
        Else
            ShippingCustomerName.Text = TreeName.Text.Trim
        End If

        ' Non-numeric mobile text is blanked rather than copied. IsNumeric accepts a leading plus,
        ' so "+218912345678" passes and becomes "0912345678".
        If Not IsNumeric(MobileNo.Text.Trim) Then
            ShippingCustomerMobile.Text = ""
        Else
            ShippingCustomerMobile.Text = MobileNo.Text.Trim.Replace("+218", "0")
        End If

        ' The address is read from TblTree for the invoice's customer TreeID.
        ShippingAdress.Text = OBJ.GetValue("SELECT TreeAddress FROM TblTree WHERE TreeID=" & OBJ.ToDec(TreeID.Text, Nothing), "TreeAddress")

        ' Quantity and the amount due come from the invoice totals. The amount takes the currency
        ' name up to its first hyphen, so net 1500 with "Code-Name" gives "1500 Code".
        ShippingKmia.Text = FatoraPCs.Text
        ShippingRajaa.Text = CurrFatoraAlsafy.Text & " " & CurrName.Text.Split("-")(0)

        XtraTabPageShipping.PageVisible = True
        XtraTabControlDetails.SelectedTabPage = XtraTabPageShipping
    End Sub

    Private Sub ShippingComName_KeyDown(sender As Object, e As KeyEventArgs) Handles ShippingComName.KeyDown
        ' Parenthesised OrElse here gives the same grouping as the And/Or form in the cost center
        ' handlers.
        If (e.KeyCode = Keys.Enter AndAlso ShippingComName.Text.Trim() = "") OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            ShippingComName_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back OrElse e.KeyCode = Keys.Delete) AndAlso Not ShippingComName.ReadOnly Then
            ShippingComID.Text = ""
            ShippingComName.Text = ""
            OBJ.ClearControls(XtraTabPageShipping, "CLEAR")
            XtraTabPageShipping.PageVisible = False
        End If
    End Sub

#End Region

#End Region

End Class
