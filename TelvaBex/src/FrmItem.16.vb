' Holds the item card's helpers for bulk repricing, barcode labels, the customer-tree picker, and
' pickers that offer values already used in TblItem. Repricing walks every row of GridView1's
' data. For each item it rewrites the three item prices, the default unit price and each other
' unit's price in TblItem and TblUnity, collecting error text in ERR. Several combo boxes share
' one set of ButtonClick, KeyDown and Click handlers. The Click and KeyDown handlers reopen the
' ButtonClick picker, and the picker's query depends on which control raised the event. The tree
' picker works the same way for ItemTreeName, and its delete button is routed into the KeyDown
' handler.
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSplashScreen
Imports System.Net.Http
Imports TwainDotNet
Imports TwainDotNet.Win32
Imports System.Drawing.Printing
Imports DevExpress.XtraEditors.Controls
Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Asks for two percentages: the first drives ItemSar and the default unit, the second drives
    ''' both ItemSarJ and ItemSarJJ. Inputs below 1 are read as fractions and scaled, so 0.15
    ''' becomes 15. The whole run stops only when both percentages are zero; a zero in one of them
    ''' still reprices that price back to ItemCost.
    ''' </summary>
    Private Sub BtnSetItemSar_Click(sender As Object, e As EventArgs) Handles BtnSetItemSar.Click
        Dim nsba As Object = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال نسبة السعر الأول", "تـعـديـل السعر الأول", ""))
        Dim nsba1 As Object = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال نسبة السعر الثاني", "تـعـديـل السعر الثاني", ""))
        If nsba < 1 Then nsba *= 100
        If nsba1 < 1 Then nsba1 *= 100
        If nsba = 0 And nsba1 = 0 Then Return
        ' Repricing covers exactly the rows present in the grid's data table, one item per row.
        Dim dt As DataTable = OBJ.GetDtFromGridView(GridView1)
        If IsNothing(dt) Then Return
        Try : SplashScreenManager.ShowDefaultWaitForm() : Catch : End Try
        ' ERR gathers the text returned by every SqlCommand call. The loop keeps going after a
        ' failed statement, so items already updated stay changed, and any non-empty text at the
        ' end is reported as a failure.
        ERR = ""
        For i As Integer = 0 To dt.Rows.Count - 1
            Dim ItemID As Object = OBJ.ToDec(dt.Rows(i)("ItemID"))
            Dim ItemCost As Double = 0
            ' UnitCost is the item's ItemSar read before the update below. It serves as the old
            ' price used to scale the other units' prices.
            Dim UnitCost As Object = OBJ.ToDec(OBJ.GetValue("SELECT ItemSar FROM TblItem WHERE ItemID=" & ItemID, "ItemSar"))
            ' SpinTaqreep gives the number of decimal places used by every ROUND in the SQL and by
            ' Math.Round below.
            Dim ItemTaqreep As Object = OBJ.ToDec(SpinTaqreep.Text)
            ' New prices are computed from ItemCost inside SQL. With ItemCost 200 and a first
            ' percentage of 15, ItemSar = ROUND(200 + 200*15/100) = 230.
            ERR &= OBJ.SqlCommand("UPDATE TblItem SET ItemSar=ROUND(ItemCost+(ItemCost*(CAST(" & nsba & " AS FLOAT) / CAST(100 AS FLOAT))), " & ItemTaqreep & "), " &
                                   "ItemSarJ=ROUND(ItemCost+(ItemCost*(CAST(" & nsba1 & " AS FLOAT) / CAST(100 AS FLOAT))), " & ItemTaqreep & "), " &
                                   "ItemSarJJ=ROUND(ItemCost+(ItemCost*(CAST(" & nsba1 & " AS FLOAT) / CAST(100 AS FLOAT))), " & ItemTaqreep & ") " &
                                   "WHERE ItemID=" & ItemID, False)
            ' The default unit (UnitDefult=1) gets the same formula as ItemSar, so it always
            ' matches the new first price.
            Dim Cql As String = "UPDATE TblUnity SET UnitSar=ROUND((SELECT ItemCost FROM TblItem WHERE ItemID=TblUnity.ItemID)+((SELECT ItemCost FROM TblItem WHERE ItemID=TblUnity.ItemID)*(CAST(" & nsba & " AS FLOAT) / CAST(100 AS FLOAT))), " & ItemTaqreep & ") WHERE ItemID=" & ItemID & " AND UnitDefult=1"
            ERR &= OBJ.SqlCommand(Cql, False)
            Dim DtItemID As DataTable = OBJ.GetDataTable("SELECT ItemID, UnitID, UnitSar, UnitKmia FROM TblUnity WHERE ItemID=" & ItemID & " AND UnitDefult<>1")
            For z As Integer = 0 To DtItemID.Rows.Count - 1
                If IsDBNull(DtItemID.Rows(z)("UnitSar")) Then DtItemID.Rows(z)("UnitSar") = 0
                ' BonocostSar is ItemSar read after the update, so it is the new first price.
                Dim BonocostSar As Object = OBJ.ToDec(OBJ.GetValue("SELECT ItemSar FROM TblItem WHERE ItemID=" & ItemID, "ItemSar"))
                If IsDBNull(DtItemID.Rows(z)("UnitSar")) Then DtItemID.Rows(z)("UnitSar") = 0
                Dim UnitSar As Object = OBJ.ToDec(DtItemID.Rows(z)("UnitSar"))
                Dim UnitKmia As Object = OBJ.ToDec(DtItemID.Rows(z)("UnitKmia"))
                ' A non-default unit keeps its ratio to the item price: the new unit price is old
                ' UnitSar × new ItemSar / old ItemSar. With old 100, new 115 and unit price 1200,
                ' that gives 1380. When the old ItemSar was zero there is no ratio, so the price
                ' becomes UnitKmia × new ItemSar, e.g. 12 × 115 = 1380.
                If UnitCost <> 0 Then
                    ItemCost = Math.Round(UnitSar * OBJ.ToDec(BonocostSar) / UnitCost, OBJ.ToDec(SpinTaqreep.Text))
                Else
                    ItemCost = Math.Round(UnitKmia * OBJ.ToDec(BonocostSar), OBJ.ToDec(SpinTaqreep.Text))
                End If
                ' UnitID is quoted as an N'' literal with single quotes doubled, so the statement
                ' updates only this one unit row.
                Dim SQL As String = "UPDATE TblUnity SET UnitSar=" & ItemCost & " WHERE ItemID=" & DtItemID.Rows(z)("ItemID") & " AND UnitID=N'" & DtItemID.Rows(z)("UnitID").ToString.Replace("'", "''") & "'"
                ERR &= OBJ.SqlCommand(SQL, False)
            Next
        Next
        If ERR.Trim <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في تحديث أسـعـار بيع الأصناف" & vbCrLf & ERR.Trim, "FrmItem.BtnSetItemSar_Click", Me, MessageBoxIcon.Error)
        Else
            XtraMessageBox.Show("تم تحديث أسـعـار بيع الأصناف بنجاح ", "التحديث", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' A history entry, stamped with the current time and both percentages, is written only
            ' when no statement reported an error.
            Dim HIStr As String = "تحديث أسـعـار بيع الأصناف" & " " & "أسعار بيع الأصناف بنسبة" & " [ " & nsba & " " & "% " & " و " & nsba1 & " " & "% ]  في [ " & "بطاقة الصنف" & " ]  عند الساعة: " & Now & " "
            SetUserHistory(0, 0, "تحديث أسـعـار بيع الأصناف", HIStr)
        End If
        ' The grid is reloaded in both the failure and success branches, and the wait form is
        ' closed afterwards.
        RunItemRefreshWithoutWaiting(FillGrid(""))
        Try : SplashScreenManager.CloseDefaultWaitForm() : Catch : End Try
    End Sub
    ''' <summary>
    ''' Opens the barcode designer. It is prefilled only when the item already has a barcode;
    ''' otherwise the dialog opens empty.
    ''' </summary>
    Private Sub BtnBarcodeCreator_Click(sender As Object, e As EventArgs) Handles BtnBarcodeCreator.Click
        Dim f As New FrmBarcodeCreator
        f.MinimizeBox = False
        If ItemBarcode.Text.Trim <> "" Then
            f.TempBarcode = ItemBarcode.Text.Trim
            Dim Company As String = ""
            ' The label title comes from the first row of TblInfo and stays empty when that table
            ' has no rows.
            Dim dtc As DataTable = OBJ.GetDataTable("SELECT * FROM TblInfo")
            If Not IsNothing(dtc) AndAlso dtc.Rows.Count > 0 Then
                Company = dtc.Rows(0)("Titel").ToString
            End If
            f.TempTitel = Company
            f.TempText1 = ItemName.Text.Trim
            ' Dimension text is used only when ShowAlbaad is 1, the dimensions group is visible
            ' and the length is positive. For example, 2 × 1.5 shows the area returned by
            ' VelratoSlabAreaLogic.Area; otherwise the sale price is printed.
            If ProgDr("ShowAlbaad") = 1 AndAlso GroupControlCysarex.Visible AndAlso OBJ.ToDec(Altol.Text) > 0 Then
                f.TempText2 = OBJ.ToDec(Altol.Text, "0.00") & " × " & OBJ.ToDec(Alard.Text, "0.00") & " = " & OBJ.ToDec(VelratoSlabAreaLogic.Area(OBJ.ToDec(Altol.Text), OBJ.ToDec(Alard.Text)), "0.00")
            Else
                f.TempText2 = "سعر البيع: " & ItemSar.Text
            End If
        End If
        f.ShowDialog(Me)
        f.Dispose()
    End Sub
    ''' <summary>
    ''' A single handler for both TextChanged events, so the copies on ItemID_2 and ItemName_2
    ''' follow whichever of the two fields changed.
    ''' </summary>
    Private Sub ItemID_EditValueChanged(sender As Object, e As EventArgs) Handles ItemID.TextChanged, ItemName.TextChanged
        ItemID_2.Text = ItemID.Text
        ItemName_2.Text = ItemName.Text
    End Sub
#Region "Custom"
    Private Sub TreeName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles ItemTreeName.ButtonClick
        ' A click on the delete button is flagged and sent on as a Delete key press, which clears
        ' the name and ID. The flag lets the Click handler skip reopening the picker.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        Dim f As New FrmSearchTree
        ' The search is limited to direct children of the customer tree root configured in
        ' TreeDr("TreeID_Customer").
        f.SQLConditional = "WHERE TreeParentID=" & TreeDr("TreeID_Customer")
        f.UseCardRoots(FrmSearchTree.CardRootMatch.DirectParent, CLng(OBJ.ToDec(TreeDr("TreeID_Customer"))))
        f.ChildOnly = False
        If ProgDr("TreeType") = 1 Then f.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        f.RememberStateKey = "FrmItem|TreeCustomer"
        f.ShowDialog()
        ' Closing the picker without a choice leaves the current tree ID and name as they are.
        If f.TreeID = Nothing Then Return
        ItemTreeID.Text = f.TreeID
        ItemTreeName.Text = f.TreeName
    End Sub
    Private Sub TreeName_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemTreeName.KeyDown
        ' VB's And binds tighter than Or, and neither short-circuits. The picker therefore opens
        ' on Up or Down always, and on Enter only when StopAutoSelectUnity is 1 and the field is
        ' empty.
        If (ProgDr("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter) And ItemTreeName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Back and Delete clear both fields only when the editor is not in Standard
            ' (free-typing) mode.
            If ItemTreeName.Properties.TextEditStyle <> TextEditStyles.Standard Then
                ItemTreeName.Text = ""
                ItemTreeID.Text = ""
            End If
        End If
    End Sub
    Private Sub TreeName_Click(sender As Object, e As EventArgs) Handles ItemTreeName.Click
        ' Consumes the flag set by the delete button so the same click does not also open the
        ' picker.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        If ItemTreeName.Properties.TextEditStyle = TextEditStyles.Standard Then Return
        TreeName_ButtonClick(Nothing, Nothing)
    End Sub
#Region "Item"
    ''' <summary>
    ''' One picker for sixteen combo boxes that suggests values already stored in TblItem.
    ''' </summary>
    Private Sub ItemKham1_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles _
        MontajColor4.ButtonClick, MontajColor5.ButtonClick, MontajColor2.ButtonClick, MontajColor1.ButtonClick, MontajColor3.ButtonClick, ItemKham1.ButtonClick, ItemKham2.ButtonClick, ItemKham3.ButtonClick, ItemKham1Wazn.ButtonClick, ItemKham2Wazn.ButtonClick, ItemKham3Wazn.ButtonClick, ItemTaglef.ButtonClick, ItemTransfer.ButtonClick, ItemKlasheh.ButtonClick, ItemForma.ButtonClick, ItemTadlee.ButtonClick
        Dim cmb As DevExpress.XtraEditors.ComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If IsNothing(cmb) Then Return
        Dim f As New FrmSearch()
        If cmb.Name = ItemKham2.Name Or cmb.Name = ItemKham1.Name Or cmb.Name = ItemKham3.Name Then
            ' The UNPIVOT merges the three columns into one list of distinct values, so any of the
            ' three fields can pick a value used in another. Only rows where all three columns are
            ' filled contribute to the list.
            Dim Query As String = "SELECT DISTINCT Value AS name, i=0, no=0 FROM " &
                                  "(" &
                                  "SELECT ItemKham1, ItemKham2, ItemKham3 FROM TblItem " &
                                  "WHERE ItemKham1 IS NOT NULL AND ItemKham1<>'' AND  ItemKham2 IS NOT NULL AND  ItemKham2<>'' AND  ItemKham3 IS NOT NULL AND ItemKham3<>'' " &
                                  ") e UNPIVOT (Value FOR Attribute IN (ItemKham1, ItemKham2, ItemKham3)) AS unpvt"
            f.Query = Query
        ElseIf cmb.Name = ItemKham2Wazn.Name Or cmb.Name = ItemKham1Wazn.Name Or cmb.Name = ItemKham3Wazn.Name Then
            ' Weights follow the same pattern, with zero treated as empty; only rows whose three
            ' weights are all non-zero feed the list.
            Dim Query As String = "SELECT DISTINCT Value AS name, i=0, no=0 FROM " &
            "(SELECT ItemKham1Wazn, ItemKham2Wazn, ItemKham3Wazn FROM TblItem WHERE ItemKham1Wazn " &
            "IS NOT NULL AND ItemKham1Wazn<>0 AND  " &
            "ItemKham2Wazn IS NOT NULL AND ItemKham2Wazn<>0 AND " &
            "ItemKham3Wazn IS NOT NULL AND ItemKham3Wazn<>0 ) " &
            "e UNPIVOT (Value FOR Attribute IN (ItemKham1Wazn, ItemKham2Wazn, ItemKham3Wazn)) AS unpvt"
            f.Query = Query
        ElseIf cmb.Name = MontajColor1.Name Or cmb.Name = MontajColor2.Name Or cmb.Name = MontajColor3.Name Or cmb.Name = MontajColor4.Name Or cmb.Name = MontajColor5.Name Then
            Dim Query As String = "SELECT DISTINCT Value AS name, i=0, no=0 FROM " &
            "(" &
            "SELECT MontajColor1, MontajColor2, MontajColor3, MontajColor4, MontajColor5 FROM TblItem " &
            "WHERE MontajColor1 IS NOT NULL AND MontajColor1<>'' " &
            "AND  MontajColor2 IS NOT NULL AND MontajColor2<>'' " &
            "AND  MontajColor3 IS NOT NULL AND MontajColor3<>'' " &
            "AND  MontajColor4 IS NOT NULL AND MontajColor4<>'' " &
            "AND  MontajColor5 IS NOT NULL AND MontajColor5<>'' " &
            ") e UNPIVOT (Value FOR Attribute IN (MontajColor1, MontajColor2, MontajColor3, MontajColor4, MontajColor5)) AS unpvt"
            f.Query = Query
        Else
            ' The other combos hold their TblItem column name in Tag, which is spliced directly
            ' into the query as the column.
            f.Query = "SELECT DISTINCT i=0, no=0, " & cmb.Tag & " AS name FROM TblItem WHERE " & cmb.Tag & " IS NOT NULL AND " & cmb.Tag & "<>'' "
        End If
        ' The picker's column heading is taken from the combo's ToolTip.
        f.GridView1.Columns.ColumnByName("colName").Caption = cmb.ToolTip
        f.ShowDialog()
        f.Dispose()
        ' An empty ReturnedName means nothing was picked, and the combo keeps its text.
        If f.ReturnedName = "" Then Return
        cmb.Text = f.ReturnedName
        cmb.Select()
        ' Picking a klasheh copies the colour count and all five montage colours from the first
        ' item that uses the same klasheh.
        If cmb.Name = ItemKlasheh.Name Then
            Dim dtt As DataTable = OBJ.GetDataTable("SELECT TOP(1) * FROM TblItem WHERE ItemKlasheh=N'" & ItemKlasheh.Text.Trim.Replace("'", "''") & "'")
            If Not IsNothing(dtt) AndAlso dtt.Rows.Count > 0 Then
                ItemClolorCount.Value = OBJ.ToDec(dtt.Rows(0)("ItemClolorCount"))
                MontajColor1.Text = dtt.Rows(0)("MontajColor1").ToString
                MontajColor2.Text = dtt.Rows(0)("MontajColor2").ToString
                MontajColor3.Text = dtt.Rows(0)("MontajColor3").ToString
                MontajColor4.Text = dtt.Rows(0)("MontajColor4").ToString
                MontajColor5.Text = dtt.Rows(0)("MontajColor5").ToString
            End If
        ElseIf cmb.Name = ItemForma.Name Then
            ' Picking a forma likewise copies ItemAdadInForma from the first item that uses that
            ' forma.
            Dim dtt As DataTable = OBJ.GetDataTable("SELECT TOP(1) * FROM TblItem WHERE ItemForma=N'" & ItemForma.Text.Trim.Replace("'", "''") & "'")
            If Not IsNothing(dtt) AndAlso dtt.Rows.Count > 0 Then
                ItemAdadInForma.Text = OBJ.ToDec(dtt.Rows(0)("ItemAdadInForma"))
            End If
        End If
    End Sub
    Private Sub ItemKham1_KeyDown(sender As Object, e As KeyEventArgs) Handles _
        MontajColor4.KeyDown, MontajColor5.KeyDown, MontajColor2.KeyDown, MontajColor1.KeyDown, MontajColor3.KeyDown, ItemKham1.KeyDown, ItemKham2.KeyDown, ItemKham3.KeyDown, ItemKham1Wazn.KeyDown, ItemKham2Wazn.KeyDown, ItemKham3Wazn.KeyDown, ItemTaglef.KeyDown, ItemTransfer.KeyDown, ItemKlasheh.KeyDown, ItemForma.KeyDown, ItemTadlee.KeyDown
        Dim cmb As DevExpress.XtraEditors.ComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If IsNothing(cmb) Then Return
        ' Same precedence as the tree KeyDown: Up or Down always opens the picker, and Enter opens
        ' it only when StopAutoSelectUnity is 1 and the combo is empty.
        If (ProgDr("StopAutoSelectUnity") = 1 AndAlso e.KeyCode = Keys.Enter) And cmb.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ItemKham1_ButtonClick(sender, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If cmb.Properties.TextEditStyle <> TextEditStyles.Standard Then
                cmb.Text = ""
            End If
        End If
    End Sub
    Private Sub ItemKham1_Click(sender As Object, e As EventArgs) Handles _
        MontajColor4.Click, MontajColor5.Click, MontajColor2.Click, MontajColor1.Click, MontajColor3.Click, ItemKham1.Click, ItemKham2.Click, ItemKham3.Click, ItemKham1Wazn.Click, ItemKham2Wazn.Click, ItemKham3Wazn.Click, ItemTaglef.Click, ItemTransfer.Click, ItemKlasheh.Click, ItemForma.Click, ItemTadlee.Click
        Dim cmb As DevExpress.XtraEditors.ComboBoxEdit = TryCast(sender, DevExpress.XtraEditors.ComboBoxEdit)
        If IsNothing(cmb) Then Return
        ' In Standard mode the combo is typed into freely, so a click does not open the picker.
        If cmb.Properties.TextEditStyle = TextEditStyles.Standard Then Return
        ItemKham1_ButtonClick(sender, Nothing)
    End Sub
#End Region
#End Region
    Private Sub ItemKham1Wazn_KeyPress(sender As Object, e As KeyPressEventArgs) Handles _
        ItemAltol.KeyPress, ItemAlard.KeyPress, ItemAlertefa.KeyPress, ItemSharehaAltol.KeyPress,
        ItemSharehaAlard.KeyPress, ItemKham1Wazn.KeyPress, ItemKham2Wazn.KeyPress, ItemKham3Wazn.KeyPress, ItemAdadInForma.KeyPress
        ' All dimension, weight and count-per-forma fields pass their key presses to
        ' OBJ.AllowDicemal with the argument 3.
        OBJ.AllowDicemal(sender, e, 3)
    End Sub
End Class
