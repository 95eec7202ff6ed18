' Event handlers for a work-order form's produced-item section, which fill the item, its default
' unit and the finished-goods store, keep quantities and unit price in step, and post an added
' manufacturing-cost journal. An item arrives either by pressing Enter in ItemID or through the
' item search dialog, and each route loads the item together with the unit flagged UnitDefult=1.
' The unit and store pickers open FrmSearch dialogs, treat a ReturnedNo of 0 as a cancel, and
' route their delete buttons through the KeyDown handlers. The cost button derives a loading value
' from the AsasAltahmel index and prices it with rates from ProgDr. It then saves, opens
' FrmQaidMaly with the saved journal ID, and reloads the work order.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Partial Public Class FrmGarmetraAmal
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub ItemID_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemID.KeyDown

        Dim Dr As DataRow
        Dim DT As DataTable
        Dim ITmeID
        ' A Nothing argument counts like Enter, so other code can run this lookup directly by
        ' passing Nothing.
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then
            ' This first query only confirms that the item exists. An unknown number shows the
            ' error and resets the whole form through BtnNew_Click.
            DT = OBJ.GetDataTable("SELECT ItemID, ItemName FROM TblItem WHERE ItemID=" & OBJ.ToDec(ItemID.Text))
            If IsNothing(DT) OrElse DT.Rows.Count = 0 Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmGarmetraAmal.ItemID_KeyDown", Me, MessageBoxIcon.Error)
                BtnNew_Click(Nothing, Nothing)
            Else
                ITmeID = OBJ.ToDec(ItemID.Text)
                ' The item details are cleared before reloading, which also restores the user's
                ' default store. If the next query fails, those fields stay empty.
                BtnEntajClearItemDetails_Click(Nothing, Nothing)
                ' The join keeps only the unit flagged UnitDefult=1, so an item with no default
                ' unit is reported as missing even though it passed the first check.
                DT = OBJ.GetDataTable("SELECT * FROM TblItem a JOIN TblUnity c On ( a.ItemID=c.ItemID And UnitDefult=1 ) WHERE a.ItemID=N'" & ITmeID & "'")
                If IsNothing(DT) OrElse DT.Rows.Count = 0 Then
                    DevExpress.XtraEditors.XtraMessageBox.Show("هذا الصنف غير موجود, الرجاء التأكد من رقم الصنف", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                Dr = DT.Rows(0)
                ItemID.Text = Dr("ItemID")
                ItemName.Text = Dr("ItemName")
                ItemType.Text = Dr("ItemType")
                UnitID.Text = Dr("UnitID")
                UnitName.Text = Dr("UnitName")
                UnitKmia.Text = Dr("UnitKmia")
            End If
        End If
    End Sub

    Private Sub ItemName_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemName.KeyDown
        If ItemName.Enabled AndAlso ItemName.Properties.ReadOnly = False AndAlso BtnEntajSearchItem.Enabled AndAlso e.KeyCode = Keys.Enter Then
            BtnEntajSearchItem_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub BtnEntajSearchItem_Click(sender As Object, e As EventArgs) Handles BtnEntajSearchItem.Click
        Dim connectionString As String = If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)

        ' The returned guard function is consulted twice: after the dialog closes, and again just
        ' before any field is overwritten.
        Dim CanReplaceSelection = VelratoItemPickerEditorSupport.CaptureSelectionGuard(ItemName, Function()
                                                                                                  Return True
                                                                                              End Function, New Control() {ItemID, UnitID, StoreID})
        ' The search form is reused across calls. ItemID is reset to 0 so that closing the dialog
        ' without a pick leaves 0, which fails the nonzero test below.
        If TempFrmSearchItem Is Nothing OrElse TempFrmSearchItem.IsDisposed Then TempFrmSearchItem = New FrmSearchItem
        TempFrmSearchItem.ItemID = 0
        TempFrmSearchItem.RememberStateKey = "FrmGarmetraAmal"
        TempFrmSearchItem.ShowDialog()
        If CanReplaceSelection() AndAlso TempFrmSearchItem.ItemID Then
            Dim DT As DataTable
            Dim DR As DataRow
            Try
                DT = OBJ.GetDataTable("SELECT a.ItemID, a.ItemName, a.ItemType, c.UnitID, c.UnitName, c.UnitKmia FROM TblItem a JOIN TblUnity c ON a.ItemID=c.ItemID AND c.UnitDefult=1 WHERE a.ItemID=" & TempFrmSearchItem.ItemID)
                If DT Is Nothing OrElse DT.Rows.Count = 0 Then
                    XtraMessageBox.Show("هذا الصنف أو وحدته غير موجود؛ بقي الاختيار السابق كما هو.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
                DR = DT.Rows(0)
                Dim SelectedName = Convert.ToString(DR("ItemName"))
                Dim SelectedUnitName = Convert.ToString(DR("UnitName"))
                Dim SelectedUnitID = OBJ.ToDec(DR("UnitID"))
                Dim SelectedUnitKmia = OBJ.ToDec(DR("UnitKmia"))
                ' An incomplete row, meaning a blank name or unit name, a unit ID of 0, or a
                ' conversion factor of zero or less, exits silently and leaves the previous
                ' selection untouched.
                If String.IsNullOrWhiteSpace(SelectedName) OrElse
                    String.IsNullOrWhiteSpace(SelectedUnitName) OrElse
                    SelectedUnitID = 0 OrElse SelectedUnitKmia <= 0 Then
                    Exit Sub
                End If
                If Not CanReplaceSelection() Then Exit Sub

                ' Old item fields are cleared only after every check has passed, so a rejected
                ' pick never blanks the form.
                ClearWorkOrderItemPicker()


                ItemID.Text = TempFrmSearchItem.ItemID.ToString()
                ItemName.Text = SelectedName
                ItemType.Text = Convert.ToString(DR("ItemType"))
                UnitID.Text = SelectedUnitID.ToString()
                UnitName.Text = SelectedUnitName
                UnitKmia.Text = SelectedUnitKmia.ToString()
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmGarmetraAmal.BtnEntajSearchItem_Click", Me, ex.Message, MessageBoxIcon.Error, "")
            End Try
        End If

    End Sub

    Private Sub BtnEntajClearItemDetails_Click(sender As Object, e As EventArgs) Handles BtnEntajClearItemDetails.Click
        ' Clearing the group also wipes the allocation basis, so the basis index is restored from
        ' the program settings and the allocation value is reset to 0.000.
        OBJ.ClearControls(GroupEntaj, "CLEAR")
        AsasAltahmel.SelectedIndex = OBJ.ToDec(ProgDr.Item("AsasAltahmel"))
        GarmetraAmalTahmelValue.Text = "0.000"

        ItemName.Select()
        ' A user with a nonzero default store gets that store and its looked-up name filled in.
        If Not IsNothing(UserDr) AndAlso UserDr.Item("StoreID") <> 0 Then
            StoreID.Text = UserDr.Item("StoreID")
            StoreName.Text = OBJ.GetValue("SELECT StoreName FROM TblStore WHERE StoreID=" & UserDr.Item("StoreID"), "StoreName")
        End If
        ' When the user may not change stores, the store name is locked. With no user row at all,
        ' the Else branch leaves it editable.
        If Not IsNothing(UserDr) AndAlso UserDr.Item("ChangeStore") = 0 Then
            StoreName.Enabled = False

        Else
            StoreName.Enabled = True
            ' This repairs a mismatched pair: a name without an ID is blanked, and an ID without a
            ' name has its name fetched.
            If OBJ.ToDec(StoreID.Text) = 0 And StoreName.Text <> "" Then

                StoreID.Text = ""
                StoreName.Text = ""
            ElseIf OBJ.ToDec(StoreID.Text) <> 0 And StoreName.Text = "" Then

                StoreName.Text = OBJ.GetValue("SELECT StoreName FROM TblStore WHERE StoreID=" & OBJ.ToDec(StoreID.Text), "StoreName")
            End If
        End If
    End Sub

    Private Sub UnitName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles UnitName.ButtonClick
        Dim TempFrmSearch As FrmSearch

        ' The delete button is marked before being forwarded as a Delete key, so the Click that
        ' follows is consumed in UnitName_Click instead of opening the picker.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            UnitName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        TempFrmSearch = New FrmSearch()

        ' The query lists only the current item's units. The price is UnitSar times the currency
        ' rate, and because of the LEFT JOIN an item with no currency gets a null price.
        Dim Searchquery = "SELECT UnitID AS i, UnitID AS no, UnitName AS name, UnitKmia AS Col5, (UnitSar * d.CurrSarf) AS Col6 FROM TblUnity a " &
        " JOIN TblItem b On a.ItemID=b.ItemID" &
        " LEFT JOIN TblCurrency d ON b.ItemCurrID = d.CurrID" &
        " WHERE a.ItemID=" & OBJ.ToDec(ItemID.Text)
        TempFrmSearch.Query = Searchquery
        TempFrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "الوحدة"
        TempFrmSearch.GridView1.Columns.ColumnByName("colCol5").Visible = True
        TempFrmSearch.GridView1.Columns.ColumnByName("colCol5").Caption = "معامل التحويل"
        TempFrmSearch.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        TempFrmSearch.GridView1.Columns.ColumnByName("colCol6").Visible = True
        TempFrmSearch.GridView1.Columns.ColumnByName("colCol6").Caption = "الـسـعـر"
        TempFrmSearch.GridView1.Columns.ColumnByName("colCol6").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        TempFrmSearch.ShowDialog()
        ' A ReturnedNo of 0 means nothing was picked, and the current unit stays as it is.
        If TempFrmSearch.ReturnedNo = 0 Then
            Exit Sub
        End If
        UnitID.Text = TempFrmSearch.ReturnedNo
        UnitName.Text = TempFrmSearch.ReturnedName
        UnitKmia.Text = TempFrmSearch.ReturnedCol5
        ' Setting the invoice quantity fires the TextChanged handler. The explicit Kmia assignment
        ' then sets the base quantity to the conversion factor: with a factor of 12, Kmia becomes
        ' 12.
        FatoraKmia.Text = "1.000"
        Kmia.Text = UnitKmia.Text
        Sar.Text = "0.000"
        Sum.Text = "0.000"
        FatoraKmia.Select()
        FatoraKmia.SelectAll()
    End Sub

    Private Sub UnitName_KeyDown(sender As Object, e As KeyEventArgs) Handles UnitName.KeyDown
        ' And binds tighter than Or. The picker therefore opens on Enter with an empty name while
        ' StopAutoSelectUnity is 1, or on Up or Down in any case.
        If (ProgDr.Item("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter) And UnitName.Text.Trim = "" Or
            e.KeyCode = Keys.Up Or
            e.KeyCode = Keys.Down Then
            UnitName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' In the Standard text style, Back and Delete edit the typed text normally instead of
            ' clearing the whole unit group.
            If UnitName.Properties.TextEditStyle = TextEditStyles.Standard Then
                Exit Sub
            End If
            UnitID.Text = ""
            UnitName.Text = ""
            UnitKmia.Text = ""
            FatoraKmia.Text = ""
            Kmia.Text = ""
            Sar.Text = ""
            Sum.Text = ""
        End If
    End Sub

    Private Sub UnitName_Click(sender As Object, e As EventArgs) Handles UnitName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub

        If UnitName.Properties.TextEditStyle = TextEditStyles.Standard Then
            Exit Sub
        End If
        UnitName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub FatoraKmia_Leave(sender As Object, e As EventArgs) Handles FatoraKmia.Leave

        ' The entered text is passed through CalcQema and formatted to three decimals.
        FatoraKmia.Text = OBJ.ToDec(CalcQema(FatoraKmia.Text.Trim), "0.000")

        ' A result of zero becomes 1.000, so the invoice quantity is never left at zero.
        If OBJ.ToDec(FatoraKmia.Text) = 0 Then FatoraKmia.Text = "1.000"
    End Sub

    Private Sub SarFatoraKmia_TextChanged(sender As Object, e As EventArgs) Handles FatoraKmia.TextChanged
        If SkipEvent = True Then
            Exit Sub
        End If

        ' Base quantity is invoice quantity times conversion factor, for example 2.5 × 12 = 30.
        Kmia.Text = OBJ.ToDec(OBJ.ToDec(FatoraKmia.Text) * OBJ.ToDec(UnitKmia.Text))

        If OBJ.ToDec(Kmia.Text) <> 0 Then
            ' Unit price is recomputed from the line total: a Sum of 90 over a Kmia of 30 gives
            ' 3.000. The zero guard avoids dividing by zero.
            Sar.Text = OBJ.ToDec(OBJ.ToDec(Sum.Text) / OBJ.ToDec(Kmia.Text), "n3")
        End If

        ' Basis index 0 allocates by unit quantity, so the basis unit shown follows the chosen
        ' unit.
        If AsasAltahmel.SelectedIndex = 0 Then
            DefultAsasUnit.Text = UnitName.Text
        End If
    End Sub

    Private Sub StoreName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles StoreName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            StoreName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Dim Name As String
        ' A read-only store field opens no picker.
        If StoreName.ReadOnly Then Exit Sub

        Name = StoreName.Text.Trim
        Dim TempFrmSearch = New FrmSearch
        ' WHERE 1=1 lets the branch-scope condition be appended as a further AND clause.
        TempFrmSearch.Query = "SELECT StoreID AS i, StoreID AS no, StoreName AS name FROM TblStore WHERE 1=1" & VelratoBranchScope.SheetCondition("BranchID") & " "
        TempFrmSearch.GridView1.Columns.ColumnByName("colName").Caption = "اسم مخزن الإنتاج التام"
        TempFrmSearch.ShowDialog()
        If TempFrmSearch.ReturnedNo = 0 Then
            Exit Sub

        End If
        StoreID.Text = TempFrmSearch.ReturnedNo
        StoreName.Text = TempFrmSearch.ReturnedName

    End Sub

    Private Sub StoreName_KeyDown(sender As Object, e As KeyEventArgs) Handles StoreName.KeyDown
        If (ProgDr.Item("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter) And StoreName.Text.Trim = "" Or
            e.KeyCode = Keys.Up Or
            e.KeyCode = Keys.Down Then
            StoreName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' The store cannot be cleared while the field is read-only or while the grid holds
            ' rows.
            If StoreName.ReadOnly = True OrElse GridView1.RowCount > 0 Then Exit Sub
            If StoreName.Properties.TextEditStyle = TextEditStyles.Standard Then
                Exit Sub
            End If
            StoreID.Text = ""
            StoreName.Text = ""

        End If
    End Sub

    Private Sub StoreName_Click(sender As Object, e As EventArgs) Handles StoreName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub

        If StoreName.Properties.TextEditStyle = TextEditStyles.Standard Then
            Exit Sub
        End If
        StoreName_ButtonClick(Nothing, Nothing)
    End Sub


    Private Sub BtnGarmetraAmalTahmelCost_Click(sender As Object, e As EventArgs) Handles BtnGarmetraAmalTahmelCost.Click
        ' An unsaved work order, with an ID of 0, has no journal to allocate against.
        If OBJ.ToDec(GarmetraAmalID.Text) = 0 Then
            Exit Sub
        End If
        If AsasAltahmel.SelectedIndex = 0 Then
            DefultAsasUnit.Text = UnitName.Text
            ' Basis 0 allocates by produced quantity, taken from Kmia.
            GarmetraAmalTahmelValue.Text = OBJ.ToDec(Kmia.Text, "0.000")
        ElseIf AsasAltahmel.SelectedIndex = 1 Then
            ' Basis 1 takes the net ma minus da of this work order's journal lines with
            ' GarmetraAmalHarakaType 0, skipping waiting and deleted documents. Basis 2 takes the
            ' same total for type 1.
            Dim s = "SELECT SUM(ma-da) AS TreeMelsavel FROM TblQaid a WHERE  GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & " AND GarmetraAmalHarakaType=0 " &
            " AND a.DocumentWait<>1 AND a.Del<>1"
            Dim TREE = OBJ.ToDec(OBJ.GetValue(s, "TreeMelsavel"))
            GarmetraAmalTahmelValue.Text = OBJ.ToDec(TREE, "0.000")

        ElseIf AsasAltahmel.SelectedIndex = 2 Then
            Dim s = "SELECT SUM(ma-da) AS TreeMelsavel FROM TblQaid a WHERE  GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & " AND GarmetraAmalHarakaType=1 " &
            " AND a.DocumentWait<>1 AND a.Del<>1"
            Dim TREE = OBJ.ToDec(OBJ.GetValue(s, "TreeMelsavel"))
            GarmetraAmalTahmelValue.Text = OBJ.ToDec(TREE, "0.000")
        ElseIf AsasAltahmel.SelectedIndex = 3 Then
            If OBJ.ToDec(GarmetraAmalTime.Text) <> 0 Then
                ' Basis 3 is time times the WorkHouer setting, for example 4 × 25 = 100.
                GarmetraAmalTahmelValue.Text = OBJ.ToDec(GarmetraAmalTime.Text) * OBJ.ToDec(ProgDr.Item("WorkHouer"))
            Else
                GarmetraAmalTahmelValue.Text = ""
            End If

        End If
        If OBJ.ToDec(GarmetraAmalTahmelValue.Text) <> 0 AndAlso OBJ.ToDec(ProgDr("WahadatAsasAltahmel")) <> 0 Then
            ' The rate is EntajCostQema divided by WahadatAsasAltahmel. For example, 500 / 100
            ' gives 5 per unit, and with a basis value of 30 the allocated cost is 150.000.
            Dim EntajCostQema As Object = OBJ.ToDec(ProgDr("EntajCostQema")) / OBJ.ToDec(ProgDr("WahadatAsasAltahmel"))
            AltahmelQema.Text = OBJ.ToDec(EntajCostQema * OBJ.ToDec(GarmetraAmalTahmelValue.Text), "n3")
        Else
            AltahmelQema.Text = ""
        End If

        Dim LastValueCostQema As Object = OBJ.ToDec(AltahmelQema.Text)

        Dim QaidID_GarmetraAmal As Long = 0
        ' A cost of zero or less stops here with a warning, before anything is saved.
        If LastValueCostQema <= 0 Then
            XtraMessageBox.Show("الرجاء التأكد من قيمة تكلفة الصنع الإضافية المحملة لأمر العمل", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' The save runs first, and the journal ID is read from QaidID_GarmetraAmalCost only afterwards,
        ' so it reflects whatever the save wrote.
        BtnSave_Click(Nothing, Nothing)

        QaidID_GarmetraAmal = OBJ.ToDec(QaidID_GarmetraAmalCost.Text)

        ' The journal form opens in cost-loading mode with document type "7777" and type
        ' "TahmelCost", carrying the allocated cost and cost-centre ID. It is shown modally, owned
        ' by this form.
        Dim FrmQidMalyTempFrm = New FrmQaidMaly
        FrmQidMalyTempFrm.MinimizeBox = False
        FrmQidMalyTempFrm.FormType_Number = 11
        FrmQidMalyTempFrm.SelectedGarmetraAmalQaidID = QaidID_GarmetraAmal
        FrmQidMalyTempFrm.SelectedGarmetraAmalID = OBJ.ToDec(GarmetraAmalID.Text)
        FrmQidMalyTempFrm.TempGarmetraAmalDocumentType = "7777"
        FrmQidMalyTempFrm.TempGarmetraAmalQaidType = "TahmelCost"
        FrmQidMalyTempFrm.TempAltahmelQema = CDec(LastValueCostQema)
        FrmQidMalyTempFrm.TempTreeCostID = OBJ.ToDec(TreeCostID.Text)
        FrmQidMalyTempFrm.ShowDialog(Me)
        ' The work-order lookup runs again once the journal dialog closes.
        GarmetraAmalID_KeyDown(Nothing, Nothing)
    End Sub

End Class
