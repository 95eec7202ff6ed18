' Event handlers for a partial form that fill a chain of dependent lookup fields and react to
' grid, button and keyboard actions. Choosing an EiadaTypeNo clears EiadaNo and the doctor, a new
' EiadaNo clears the doctor and item, and a new DocNo clears the item, so each pick invalidates
' everything below it. The name editors open FrmSearch with a query filtered by the parent number
' and write back the returned number and name. Other handlers resolve the cost-tree and patient
' fields, open a FrmSickFatora from grid rows tagged fat_khedma, and map F1, F2 and Esc to new,
' print and close.
Imports Newtonsoft.Json.Linq
Imports System.Data
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSplashScreen
Imports System.Globalization
Imports DevExpress.Utils

Partial Public Class FrmHarakatKhedma
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub EiadaTypeNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaTypeNo.TextChanged
        ' Clearing EiadaNo also fires EiadaNo_TextChanged, which empties the item fields, so one
        ' type change empties the whole chain below it.
        EiadaNo.Text = ""
        EiadaName.Text = ""
        DocNo.Text = ""
        DocName.Text = ""
    End Sub

    Private Sub EiadaName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles EiadaName.ButtonClick
        ' A delete-button press is flagged on the sender and replayed as a Delete key, so the
        ' Click handler that follows can consume the flag instead of opening the search.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            EiadaName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
        Else
            ' The search opens only once a type is chosen; with a type of 0 or non-numeric text
            ' nothing happens, and the query lists only rows whose EiadaTypeNo matches the
            ' converted number.
            If OBJ.ToDec(EiadaTypeNo.Text) <> 0 Then
                Dim c As New FrmSearch

                c.Query = "SELECT EiadaNo AS i, EiadaNo AS no, EiadaName AS name FROM TblEiada WHERE EiadaTypeNo=" & OBJ.ToDec(EiadaTypeNo.Text)
                c.GridView1.Columns.ColumnByName("colName").Caption = "اسم القسم"
                c.ShowDialog()

                ' A ReturnedNo of 0 means the dialog closed without a pick, so the current values
                ' stay as they were.
                If c.ReturnedNo <> 0 Then
                    EiadaNo.Text = c.ReturnedNo
                    EiadaName.Text = c.ReturnedName
                End If

            End If
        End If
    End Sub

    Private Sub EiadaName_KeyDown(sender As Object, e As KeyEventArgs) Handles EiadaName.KeyDown
        ' Enter on an empty editor, or Up or Down at any time, opens the search dialog in place of
        ' moving through the list.
        If (e.KeyCode = Keys.Enter And EiadaName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            EiadaName_ButtonClick(Nothing, Nothing)
        Else
            If (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) Then
                ' Back and Delete clear the pair only when the editor is not in Standard text-edit
                ' style; in Standard style the keys edit the typed text normally.
                If EiadaName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                    EiadaName.Text = ""
                    EiadaNo.Text = ""
                End If
            End If
        End If
    End Sub

    Private Sub EiadaName_Click(sender As Object, e As EventArgs) Handles EiadaName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        ' Clicking a non-typeable editor opens the search, except for the click produced by the
        ' delete button, which ButtonClick has already handled.
        If EiadaName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then EiadaName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub EiadaNo_TextChanged(sender As Object, e As EventArgs) Handles EiadaNo.TextChanged
        ' Clearing DocNo fires DocNo_TextChanged, which clears the item fields again; the result
        ' is the same either way.
        DocNo.Text = ""
        DocName.Text = ""
        ItemID.Text = ""
        ItemName.Text = ""
    End Sub

    Private Sub DocName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles DocName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            DocName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
        Else
            ' Doctors come from the TblDocEiada link table for the chosen EiadaNo only, and
            ' nothing opens while EiadaNo is 0.
            If OBJ.ToDec(EiadaNo.Text) <> 0 Then
                Dim c As New FrmSearch

                c.Query = "SELECT a.DocNo AS i, a.DocNo AS no, b.DocName AS name FROM TblDocEiada a JOIN TblDoctor b ON a.DocNo =b.DocNo WHERE a.EiadaNo =" & OBJ.ToDec(EiadaNo.Text)
                c.GridView1.Columns.ColumnByName("colName").Caption = "اسم الطبيب"
                c.ShowDialog()

                If c.ReturnedNo <> 0 Then
                    DocNo.Text = c.ReturnedNo
                    DocName.Text = c.ReturnedName
                    ' After a doctor is picked, focus moves to ItemName as the next field in the
                    ' chain.
                    ItemName.Select()
                End If

            End If
        End If
    End Sub

    Private Sub DocName_KeyDown(sender As Object, e As KeyEventArgs) Handles DocName.KeyDown
        If (e.KeyCode = Keys.Enter And DocName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            DocName_ButtonClick(Nothing, Nothing)
        Else
            If (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) Then
                If DocName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                    DocName.Text = ""
                    DocNo.Text = ""
                End If
            End If
        End If
    End Sub

    Private Sub DocName_Click(sender As Object, e As EventArgs) Handles DocName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        If DocName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then DocName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub DocNo_TextChanged(sender As Object, e As EventArgs) Handles DocNo.TextChanged
        ' Item fields depend on the doctor, so any doctor change, including a clear, empties them.
        ItemID.Text = ""
        ItemName.Text = ""
    End Sub

    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        If Not IsDBNull(GridView1.GetFocusedRowCellDisplayText(G_fat_info)) Then
            If GridView1.GetFocusedRowCellDisplayText(G_fat_info) <> "" Then
                ' Only rows whose G_fat_info display text is exactly fat_khedma open an invoice;
                ' empty and other values are ignored.
                If GridView1.GetFocusedRowCellDisplayText(G_fat_info) = "fat_khedma" Then
                    SplashScreenManager.ShowDefaultWaitForm()
                    Dim F As New FrmSickFatora With {
                        .FatType = "Main_Fat",
                        .FatNo = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colFatoraID)),
                        .MinimizeBox = False
                    }
                    F.ShowDialog()
                    ' Frm_load is set only after ShowDialog returns, that is, after the invoice
                    ' form has been closed.
                    F.Frm_load = 1
                End If
            End If
        End If
    End Sub


    Private Sub GridView1_RowCountChanged(sender As Object, e As EventArgs) Handles GridView1.RowCountChanged
        ' Renumbers G_IDNumber from 1 on every row-count change, so the sequence stays continuous
        ' after adds and deletes; four rows get 1, 2, 3 and 4.
        For i As Integer = 0 To GridView1.RowCount - 1
            GridView1.SetRowCellValue(i, G_IDNumber, i + 1)
        Next
    End Sub

    Private Sub cost_nam_Leave(sender As Object, e As EventArgs) Handles TreeCostName.Leave
        ' Empty text clears the ID and stops here, so leaving a blank field never opens the
        ' dialog.
        If TreeCostName.Text.Trim = "" Then
            TreeCostID.Text = ""
            Exit Sub
        End If
        Dim f As New FrmSearchTree
        f.TxtSearch.Text = TreeCostName.Text
        ' If TreeParentID is already non-zero after the search text is set, that result is used
        ' and the dialog is skipped.
        If f.TreeParentID <> 0 Then
            TreeCostName.Text = f.TreeName
            ' TreeName is split on hyphens and the first part becomes the ID, so 12-Name gives 12;
            ' setting TreeCostID then fires cost_num_TextChanged, which rebuilds the name from
            ' TblTreeCost.
            TreeCostID.Text = TreeCostName.Text.Split("-")(0)
        Else
            f.ShowDialog()
            If f.TreeParentID <> 0 Then
                TreeCostName.Text = f.TreeName
                TreeCostID.Text = TreeCostName.Text.Split("-")(0)
            Else
                ' A dialog closed without a pick clears both fields rather than leaving text that
                ' matches no ID.
                TreeCostName.Text = ""
                TreeCostID.Text = ""
            End If
        End If
    End Sub

    Private Sub cost_num_TextChanged(sender As Object, e As EventArgs) Handles TreeCostID.TextChanged
        ' A zero or non-numeric ID empties the name and skips the database lookup.
        If OBJ.ToDec(TreeCostID.Text) = 0 Then
            TreeCostName.Text = ""
            Exit Sub
        End If

        Dim v As String = OBJ.GetValue("SELECT TOP(1) TreeCostName FROM TblTreeCost WHERE TreeCostID=" & OBJ.ToDec(TreeCostID.Text), "TreeCostName")

        If Not v = "" Then
            ' The name is rebuilt as ID-name, so ID 12 with a stored name X gives 12-X, the same
            ' form the Leave handler splits on.
            TreeCostName.Text = TreeCostID.Text & "-" & v
        Else
            TreeCostName.Text = ""
        End If
    End Sub

    Private Sub cost_nam_Enter(sender As Object, e As EventArgs) Handles TreeCostName.Enter
        ' Selecting all on entry lets typed text replace the current ID-name value.
        TreeCostName.SelectAll()
    End Sub

    Private Sub btn_search_hesab_cost_Click(sender As Object, e As EventArgs) Handles BtnSearchTreeCost.Click
        ' Runs the same resolve-or-dialog sequence as the Leave handler, started from the button.
        Dim f As New FrmSearchTree
        f.TxtSearch.Text = TreeCostName.Text
        If f.TreeParentID <> 0 Then
            TreeCostName.Text = f.TreeName
            TreeCostID.Text = TreeCostName.Text.Split("-")(0)
        Else
            f.ShowDialog()
            If f.TreeParentID <> 0 Then
                TreeCostName.Text = f.TreeName
                TreeCostID.Text = TreeCostName.Text.Split("-")(0)
            Else
                TreeCostName.Text = ""
                TreeCostID.Text = ""
            End If
        End If
    End Sub

    Private Sub SickNo_DoubleClick(sender As Object, e As EventArgs) Handles SickNo.DoubleClick
        ' The input is converted to a number, so cancel, empty or non-numeric input all become 0
        ' and do nothing.
        Dim i As Object = OBJ.ToDec(XtraInputBox.Show("الرجاء إدخال رقم ملف الحالة...", "البحث عن ملف", ""))
        If i <> 0 Then
            If OBJ.CheckRecordExsist("SELECT * FROM TblSick WHERE SickNo=" & OBJ.ToDec(i)) Then
                SickNo.Text = i
                ' The KeyDown handler is reused to load the patient; it never reads its arguments,
                ' so passing Nothing is fine.
                SickNo_KeyDown(Nothing, Nothing)
            Else
                XtraMessageBox.Show("عذراً... الرجاء التأكد من رقم الملف", "خطأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End If
    End Sub

    Private Sub SickNo_KeyDown(sender As Object, e As KeyEventArgs) Handles SickNo.KeyDown
        Try
            ' The number is read before the fields are cleared, because clearing wipes
            ' SickNo.Text; the query then excludes rows whose Del is 1.
            Dim v As Object = OBJ.ToDec(SickNo.Text)
            SickNo.Text = ""
            SickName.Text = ""
            If OBJ.ToDec(v) = 0 Then Exit Sub

            OBJ.GetDataRowByQuery("SELECT SickNo, SickName FROM TblSick WHERE SickNo=" & v & " AND Del<>1", Me)

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmHarakatKhedma.SickNo_KeyDown", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

    Private Sub BtnSearchSick_Click(sender As Object, e As EventArgs) Handles BtnSearchSick.Click
        ' Pick returns 0 when no patient is chosen; otherwise the number is written with the
        ' invariant culture and loaded the same way as a typed one.
        Dim selectedPatientNo As Long = HospitalPatientPickerUi.Pick(Me, "", False)
        If selectedPatientNo = 0 Then Exit Sub

        SickNo.Text = selectedPatientNo.ToString(CultureInfo.InvariantCulture)
        SickNo_KeyDown(Nothing, Nothing)
    End Sub

    Private Sub ch_private_company_CheckedChanged(sender As Object, e As EventArgs) Handles ch_private.CheckedChanged, ch_company.CheckedChanged
        ' At least one box always stays checked: unchecking the last one re-checks both, and the
        ' re-entrant calls stop because both are then checked.
        If ch_private.Checked = False And ch_company.Checked = False Then
            ch_private.Checked = True
            ch_company.Checked = True
        End If
    End Sub

    Private Sub FrmHarakatKhedma_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Each function key runs one action and exits, so F2 prints and F1 starts a new entry
        ' without reaching the Esc check.
        If e.KeyCode = Keys.F2 Then
            BtnPrint_Click(Nothing, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.F1 Then
            BtnNew_Click(Nothing, Nothing)
            Exit Sub
        End If
        ' Esc closes only without modifiers and when VelratoEscClose allows it. Marking it handled
        ' stops further processing of the key.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Close()
        End If
    End Sub


End Class
