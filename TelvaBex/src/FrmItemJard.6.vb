' Handles one item line on a stock-count (inventory adjustment) form: printing the count grid,
' finding an item by number, barcode or search dialog, choosing its unit and cost centre, and
' working out shortage or surplus from the counted quantity. The ID box, the barcode paths and the
' search dialog all write ItemID.Text and then call ItemID_KeyDown(Nothing, Nothing), which resets
' the form, checks store and item, loads balances and ends by calling FatoraKmia_Leave to
' recompute. CurrentItemHasSlahia is set during that load and later decides whether Enter on the
' unit moves focus to SlahiaDate or to the quantity. Each picker's delete button marks the click
' so the following Click event does not reopen the picker.
Imports PrivaFen
Imports DevExpress.XtraEditors
Imports System.Windows.Forms
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraGrid
Imports DevExpress.XtraBars


Imports DevExpress.XtraSplashScreen

Partial Public Class FrmItemJard
    Inherits DevExpress.XtraEditors.XtraForm


    Private Sub BtnPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnPrint.Click

        ' The permission check runs before any print objects are built, so a denied user gets only
        ' the warning.
        If Not SilaPermissionEvaluator.CanExecuteResource("inventory.count", "Print", True) Then
            XtraMessageBox.Show("عذرًا... ليست لديك صلاحية طباعة التسويات الجردية.", "الصلاحيات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' A new PrintingSystem and link are built on each click, so settings never carry over
        ' between prints; the link prints GridControl1 laid out right to left.
        Dim Printing_system1 As New PrintingSystem
        Dim link1 As New PrintableComponentLink(Printing_system1)
        Printing_system1.Links.Add(link1)
        link1.Component = GridControl1
        SilaGridPrint.PrepareRightToLeft(link1)


        link1.RightToLeftLayout = True

        VelratoReportFrame.Apply(link1, BuildPrintFrame())

        Printing_system1.ExportOptions.PrintPreview.DefaultFileName = "تسويات جردية"

        ' The viewer gets the link as its source before CreateDocument runs, so the generated
        ' pages appear in FrmReport; the empty document, account and receiver fields keep no
        ' header values from an earlier report.
        FrmReport.docViewer.DocumentSource = link1 '<-- specify source format generation by this link
        FrmReport.docViewer.Refresh()


        link1.CreateDocument()
        FrmReport.docViewer.Refresh()
        FrmReport.DocumentTitel = Me.Text
        FrmReport.DocumentNo = ""
        FrmReport.HesabNum = ""
        FrmReport.reciver_number = ""
        FrmReport.ShowDialog()

        ' The history entry is written after the preview dialog closes, with the current time in
        ' its text.
        SetUserHistory(0, 0, "طباعة الجرد", "طباعة قائمة الجرد  عند الساعة: " & Now & " ")

    End Sub



    Private Sub ItemID_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemID.KeyDown

        ' A Nothing argument lets other handlers call this as a plain lookup; a real key event
        ' only acts on Enter.
        If IsNothing(e) OrElse e.KeyCode = Keys.Enter Then

            ' The entered ID is read before the reset, and later steps use this copy.
            Dim ItemIDTemp = OBJ.ToDec(ItemID.Text)

            BtnNew_Click(Nothing, Nothing)

            ' Without a store the store picker opens and loading stops, because the balance and
            ' reserve queries both filter by StoreID.
            If OBJ.ToDec(StoreID.Text) = 0 Then XtraMessageBox.Show("الرجـاء إختـيار المخـزن أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : StoreName_ButtonClick(Nothing, Nothing) : Exit Sub
            If ItemIDTemp <> 0 Then


                ' Items that are not standard stock are refused with a message before any balance
                ' is loaded.
                If Not SilaItemMasterQueryHelper.IsStandardItem(OBJ.SQLconn.ConnectionString, Convert.ToInt64(ItemIDTemp)) Then
                    XtraMessageBox.Show("هذه خدمة مستشفى وليست مادة مخزنية.", "الجرد", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Try : SplashScreenManager.ShowDefaultWaitForm() : Catch : End Try

                FrmItem.RefreshItemMelsavel(ItemIDTemp)
                FrmItem.RefreshItemCost(ItemIDTemp)
                ' The expiry flag (ItemHasSlahia=1 on a row not marked deleted) decides whether
                ' the date group is visible and whether balances are refreshed per expiry date.
                Dim tempItemHasSlahia As Boolean = OBJ.CheckRecordExsist("SELECT TOP(1) ItemHasSlahia FROM TblItem WHERE ItemID=" & OBJ.ToDec(ItemID.Text) & " AND ItemHasSlahia=1 AND Del<>1 ")
                CurrentItemHasSlahia = tempItemHasSlahia
                GroupSlahiaDate.Visible = CurrentItemHasSlahia
                BtnSearchSlahiaDate.Enabled = IsSlahiaForm
                If tempItemHasSlahia = True Then


                    FrmItem.RefreshSlahiaMelsavel(ItemIDTemp, False, 0, 0)
                End If

                Try : SplashScreenManager.ShowDefaultWaitForm() : Catch : End Try
                Try
                    SplashScreenManager.CloseDefaultWaitForm()
                Catch
                End Try

                ' StoreMelsavel comes from a per-store subquery and is NULL when the item has no row
                ' for this store. Only the unit marked UnitDefult=1 is joined, so an item without
                ' a default unit returns no row.
                Dim Query As String = "SELECT a.ItemID, a.ItemName, (SELECT StoreMelsavel FROM TblStoreItem WHERE ItemID=a.ItemID AND StoreID=" & OBJ.ToDec(StoreID.Text) & ") AS StoreMelsavel," _
                        & " a.ItemCost, b.UnitID, b.UnitName, b.UnitKmia" _
                        & " FROM TblItem a" _
                        & " JOIN TblUnity b On ( a.ItemID=b.ItemID And UnitDefult=1 )" _
                        & "  WHERE a.ItemID=" & ItemIDTemp

                ' A non-empty ERR means the read failed; the error is shown and the form is reset,
                ' so no half-loaded item is left on screen.
                ERR = OBJ.GetDataRowByQuery(Query, Me)

                If ERR <> "" Then
                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmItemJard.ItemID_KeyDown", Me, MessageBoxIcon.Error)
                    BtnNew_Click(Nothing, Nothing)
                Else
                    FillGrid(ItemIDTemp)
                    UnitName.Select()


                    ' For items with the expiry flag, the loaded store balance and date are
                    ' blanked before the recalculation, so the count does not start from the
                    ' whole-store figure.
                    If CurrentItemHasSlahia = True Then
                        StoreMelsavel.Text = ""
                        SlahiaDate.Text = ""
                    End If
                    FatoraKmia_Leave(Nothing, Nothing)

                End If


                ' The reserved quantity is the total Kmia of this item in this store on documents
                ' whose sheet has DocumentType=1, with FatoraType=2, not waiting and not deleted;
                ' it is shown to three decimals.
                Dim StoreMelsavelHajezQ = "SELECT SUM(Kmia) AS StoreMelsavelHajez FROM TblFatoraHaraka a" _
                                       & " JOIN TblFatora b ON (a.FatoraID=b.FatoraID AND a.DocumentType=b.DocumentType)" _
                                       & " JOIN TblSheet s ON a.DocumentType=s.SheetID " _
                                       & " WHERE ItemID=" & OBJ.ToDec(ItemID.Text) & " AND a.StoreID=" & OBJ.ToDec(StoreID.Text) & " AND s.DocumentType=1 AND b.FatoraType=2" _
                                       & " AND b.DocumentWait<>1 AND b.Del<>1 "

                StoreMelsavelHajez.Text = OBJ.ToDec(OBJ.GetValue(StoreMelsavelHajezQ, "StoreMelsavelHajez"), "0.000")

                RefreshCountDateBalance()

                ' The searched-ID box mirrors the loaded item, and the expiry flag and date group
                ' are set again after the loading steps so they match this item.
                SearchedItemID.Text = ItemID.Text
                SlahiaDate.Text = ""
                CurrentItemHasSlahia = tempItemHasSlahia
                GroupSlahiaDate.Visible = CurrentItemHasSlahia



            End If

        End If
    End Sub

    Private Sub SearchedItemID_KeyDown(sender As Object, e As KeyEventArgs) Handles SearchedItemID.KeyDown

        ' Enter with a non-zero number runs the full item lookup; a zero or empty entry moves
        ' focus to the item name instead.
        If e.KeyCode = Keys.Enter Then
            If OBJ.ToDec(SearchedItemID.Text) <> 0 Then
                ItemID.Text = OBJ.ToDec(SearchedItemID.Text)
                ItemID_KeyDown(Nothing, Nothing)
            Else
                ItemName.Select()
            End If

        End If

    End Sub

    Private Sub TxtItemBarcode_Click(sender As Object, e As EventArgs) Handles TxtItemBarcode.Click

        ' The current keyboard language is stored before the input box opens.
        UserDefultLanguage = InputLanguage.CurrentInputLanguage.Culture.TwoLetterISOLanguageName
        Dim ItemBarcode = XtraInputBox.Show("الـرجـاء إدخـال رقـم الباركود...", "الـبـحـث عـن صنف", "")
        If Not IsNothing(ItemBarcode) AndAlso ItemBarcode <> "" Then
            ' Single quotes are doubled so the barcode stays inside the SQL string literal; an
            ' unknown barcode gives an ItemID of 0 and shows the warning.
            Dim ItemIDT = OBJ.ToDec(OBJ.GetValue("SELECT ItemID FROM TblBarcode WHERE ItemBarcode=N'" & ItemBarcode.Trim.Replace("'", "''") & "'", "ItemID"))
            If ItemIDT <> 0 Then
                TxtItemBarcode.Text = ItemBarcode
                ItemID.Text = ItemIDT
                ItemID_KeyDown(Nothing, Nothing)
            Else
                XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الباركود", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End If

    End Sub

    Private Sub TxtItemBarcode_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtItemBarcode.KeyDown

        If e.KeyCode = Keys.Enter Then

            If TxtItemBarcode.Text.TrimEnd <> "" Then

                Dim ItemBarcode = TxtItemBarcode.Text.Trim
                ' This local ItemID hides the form's ItemID control, so the control is reached
                ' through Me.ItemID below.
                Dim ItemID = OBJ.ToDec(OBJ.GetValue("SELECT ItemID FROM TblBarcode WHERE ItemBarcode=N'" & ItemBarcode.Trim.Replace("'", "''") & "'", "ItemID"))
                If ItemID <> 0 Then
                    TxtItemBarcode.Text = ItemBarcode
                    Me.ItemID.Text = ItemID
                    ItemID_KeyDown(Nothing, Nothing)
                Else
                    ' Unlike the click path, an unknown barcode typed here resets the form without
                    ' a message.
                    BtnNew_Click(Nothing, Nothing)
                End If

            Else

                ItemName.Select()

            End If

        End If

    End Sub

    Private Sub BtnSearchItem_Click(sender As Object, e As EventArgs) Handles BtnSearchItem.Click
        Try

            If OBJ.ToDec(StoreID.Text) = 0 Then XtraMessageBox.Show("الرجـاء إختـيار المخـزن أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : StoreName_ButtonClick(Nothing, Nothing) : Exit Sub

            ' The search dialog is given this form's sheet, group rule and store, and its ItemID
            ' is set to 0, so a closed or cancelled dialog leaves 0 and nothing is loaded.
            TempFrmSearchItem.DocumentType_Sheet = DocumentType_Sheet
            TempFrmSearchItem.AllowFatoraItemGroupSheet = Sheet_AllowFatoraItemGroupSheet
            TempFrmSearchItem.StoreID.Text = StoreID.Text
            TempFrmSearchItem.StoreName.Text = StoreName.Text
            TempFrmSearchItem.FormBorderStyle = FormBorderStyle.Sizable
            TempFrmSearchItem.MinimizeBox = False
            Dim SearchItemConnectionString = If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)
            ' The guard records the connection string at this moment together with the item,
            ' barcode, unit and store editors; when it returns False later, the pick is dropped
            ' instead of being written into the form.
            Dim CancelSearchItemEditorOpen = VelratoItemPickerEditorSupport.CaptureSelectionGuard(ItemName, Function() SearchItemConnectionString.Equals(If(OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)), ItemID, TxtItemBarcode, UnitID, StoreID)

            TempFrmSearchItem.ItemID = 0
            ' The remember-state key includes the sheet type, so each document type keeps its own
            ' search state.
            TempFrmSearchItem.RememberStateKey = "FrmItemJard|" & CStr(DocumentType_Sheet)
            TempFrmSearchItem.ShowDialog()

            If Not CancelSearchItemEditorOpen() Then Exit Sub


            Dim ItemID1 As Int64
            If TempFrmSearchItem.ItemID <> 0 Then

                ItemID1 = TempFrmSearchItem.ItemID
                Dim selectedItemUnit = OBJ.GetDataTable("SELECT a.ItemID, a.ItemName, b.UnitID, b.UnitName, b.UnitKmia FROM TblItem a JOIN TblUnity b ON a.ItemID=b.ItemID AND b.UnitDefult=1 WHERE a.ItemID=" & CStr(ItemID1))
                ' The pick must have an item name, a default unit with a name, a non-zero UnitID
                ' and a UnitKmia above zero; otherwise ItemID.Text is not touched and the previous
                ' item stays.
                If selectedItemUnit Is Nothing OrElse selectedItemUnit.Rows.Count = 0 OrElse
                        String.IsNullOrWhiteSpace(Convert.ToString(selectedItemUnit.Rows(0)("ItemName"))) OrElse
                        String.IsNullOrWhiteSpace(Convert.ToString(selectedItemUnit.Rows(0)("UnitName"))) OrElse
                        OBJ.ToDec(selectedItemUnit.Rows(0)("UnitID")) = 0 OrElse
                        OBJ.ToDec(selectedItemUnit.Rows(0)("UnitKmia")) <= 0 Then
                    XtraMessageBox.Show("تعذر قراءة الصنف ووحدته؛ بقي الاختيار السابق كما هو.", "الجرد", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                If Not SilaItemMasterQueryHelper.IsStandardItem(OBJ.SQLconn.ConnectionString, ItemID1) Then
                    XtraMessageBox.Show("هذه خدمة مستشفى وليست مادة مخزنية.", "الجرد", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                ' The guard is checked again because the validation queries ran after the dialog
                ' closed.
                If Not CancelSearchItemEditorOpen() Then Exit Sub


                ItemID.Text = ItemID1.ToString

                ItemID_KeyDown(Nothing, Nothing)

            End If

            UnitName.Select()

        Catch ex As Exception
            XtraMessageBox.Show(ex.Message, "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub ItemName_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemName.KeyDown

        ' Enter acts only while the name box is enabled and editable and searching is allowed; an
        ' empty name opens the search and a filled one moves on to the unit.
        If ItemName.Enabled AndAlso Not ItemName.Properties.ReadOnly AndAlso BtnSearchItem.Enabled AndAlso e.KeyCode = Keys.Enter Then

            If ItemName.Text.Trim = "" Then

                BtnSearchItem_Click(Nothing, Nothing)

            Else

                UnitName.Select()

            End If

        End If

    End Sub

    Private Sub TreeCostName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeCostName.ButtonClick

        ' The delete button is turned into a simulated Delete key, and the mark stops the Click
        ' that follows from opening the cost-centre picker.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If TreeCostName.ReadOnly Then Exit Sub

        Dim search As String = TreeCostName.Text.Trim
        Dim tmp As New FrmTreeCost
        tmp.FormBorderStyle = FormBorderStyle.FixedToolWindow
        tmp.ShowDialog()
        If tmp.ReturnedNo <> 0 Then
            TreeCostID.Text = tmp.ReturnedNo
            TreeCostName.Text = tmp.ReturnedName
            TreeCostName.Text.Trim()
        End If

    End Sub

    Private Sub TreeCostName_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName.KeyDown

        ' And binds tighter than Or, so this reads as (Enter and empty text) or Up or Down; Enter
        ' with text does nothing here, while Up or Down always opens the picker.
        If e.KeyCode = Keys.Enter And TreeCostName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Back or Delete clears both the name and the ID only when the editor is not plain
            ' text and not read-only.
            If TreeCostName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard AndAlso TreeCostName.ReadOnly = False Then
                TreeCostName.Text = "" : TreeCostID.Text = ""
            End If
        End If

    End Sub
    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName.Click

        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If

        If TreeCostName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeCostName_ButtonClick(Nothing, Nothing)
        End If

    End Sub
    Private Sub UnitName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles UnitName.ButtonClick

        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            UnitName_KeyDown(sender, New System.Windows.Forms.KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Dim tmp As New FrmSearch
        ' Col5 is the unit's conversion factor and Col6 is the unit price times the currency rate;
        ' the LEFT JOIN keeps units whose item has no currency row.
        Dim tempQuery As String = "SELECT UnitID AS i, UnitID AS no, UnitName AS name," _
                                  & " UnitKmia AS Col5, (UnitSar * d.CurrSarf) AS Col6 FROM TblUnity a " _
                                  & " JOIN TblItem b On a.ItemID=b.ItemID" _
                                  & " LEFT JOIN TblCurrency d ON b.ItemCurrID = d.CurrID" _
                                  & " WHERE a.ItemID=" & OBJ.ToDec(ItemID.Text)
        tmp.Query = tempQuery
        tmp.GridView1.Columns.ColumnByName("colName").Caption = "الوحدة"
        tmp.GridView1.Columns.ColumnByName("colCol5").Visible = True
        tmp.GridView1.Columns.ColumnByName("colCol5").Caption = "معامل التحويل"
        tmp.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        tmp.ShowDialog()
        If tmp.ReturnedNo <> 0 Then
            UnitID.Text = CStr(tmp.ReturnedNo)
            UnitName.Text = tmp.ReturnedName
            UnitKmia.Text = tmp.ReturnedCol5
            ' Choosing a unit resets the count to one of that unit, so Kmia starts as the factor
            ' and JardCost as cost times factor; for example ItemCost 2.5 and UnitKmia 12 give
            ' 30.000000.
            FatoraKmia.Text = "1.000"
            Kmia.Text = UnitKmia.Text
            JardCost.Text = OBJ.ToDec(OBJ.ToDec(ItemCost.Text) * OBJ.ToDec(UnitKmia.Text), "n6")

            ' The recalculation then replaces these starting values with the calculator's results.
            FatoraKmia_Leave(Nothing, Nothing)

        End If

    End Sub

    Private Sub UnitName_KeyDown(sender As Object, e As KeyEventArgs) Handles UnitName.KeyDown

        If e.KeyCode = Keys.Enter And UnitName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            UnitName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Enter Then

            ' The key press is suppressed so Enter moves focus without reaching the editor; expiry
            ' items go to the date first, other items straight to the counted quantity.
            e.SuppressKeyPress = True
            If CurrentItemHasSlahia = True Then
                SlahiaDate.Select()
            Else

                FatoraKmia.Select()
                FatoraKmia.SelectAll()
            End If

        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Clearing the unit also clears the factor, quantities and cost, so no figures from
            ' the old unit remain.
            If UnitName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                UnitID.Text = "" : UnitName.Text = "" : UnitKmia.Text = "" : FatoraKmia.Text = "" : Kmia.Text = ""
                JardCost.Text = ""
            End If

        End If

    End Sub
    Private Sub UnitName_Click(sender As Object, e As EventArgs) Handles UnitName.Click

        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If

        If UnitName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            UnitName_ButtonClick(Nothing, Nothing)
        End If

    End Sub


    Private Sub FatoraKmia_Leave(sender As Object, e As EventArgs) Handles FatoraKmia.Leave
        Try


            ' The typed quantity goes through CalcQema and is rewritten to three decimals before
            ' any check.
            FatoraKmia.Text = OBJ.ToDec(CalcQema(FatoraKmia.Text.Trim), "0.000")
            ' With no item or a unit factor of zero or below, every result field is set to zero
            ' and the calculator is skipped.
            If OBJ.ToDec(ItemID.Text) = 0 OrElse OBJ.ToDec(UnitKmia.Text) <= 0 Then
                Kmia.Text = "0.000"
                Ajez.Text = "0.000"
                Zyada.Text = "0.000"
                AljardQema.Text = "0.000"
                KmiaType.Text = ""
                Exit Sub
            End If
            ' The calculator takes store balance, counted quantity, unit factor and item cost, and
            ' returns the base quantity, cost for the chosen unit, shortage, surplus and
            ' adjustment value.
            Dim inventoryResult = VelratoInventoryCountCalculator.Calculate(OBJ.ToDec(StoreMelsavel.Text), OBJ.ToDec(FatoraKmia.Text), OBJ.ToDec(UnitKmia.Text), OBJ.ToDec(ItemCost.Text))
            Kmia.Text = inventoryResult.PhysicalBaseQuantity.ToString("0.000")
            JardCost.Text = inventoryResult.SelectedUnitCost.ToString("0.000000")
            Ajez.Text = inventoryResult.ShortageQuantity.ToString("0.000")
            Zyada.Text = inventoryResult.SurplusQuantity.ToString("0.000")
            AljardQema.Text = inventoryResult.AdjustmentValue.ToString("0.000")
            ' Shortage is tested first, so the label reads shortage, surplus, or stays blank when
            ' both are zero.
            KmiaType.Text = If(inventoryResult.ShortageQuantity > 0D, "عـجـز", If(inventoryResult.SurplusQuantity > 0D, "زيـادة", ""))
        Catch ex As ArgumentOutOfRangeException
            XtraMessageBox.Show("كمية الجرد الفعلية لا يمكن أن تكون سالبة.", "تسويات جردية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            FatoraKmia.Select()
            FatoraKmia.SelectAll()
        End Try


    End Sub


End Class
