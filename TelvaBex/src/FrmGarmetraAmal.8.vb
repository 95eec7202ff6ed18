' Handles two actions on a work order: loading its labour cost into a journal entry, and
' completing or closing the order. Both read the order id from GarmetraAmalID and query the
' database through OBJ. Both open FrmQaidMaly preset with the order's ids and amounts, then call
' GarmetraAmalID_KeyDown to reload the order. Closing branches on GarmetraAmalType. Index 0 posts
' output to the finished-goods store through a receipt document found by
' VelratoProductionReceiptService and shown in FrmFatora. Index 1 closes the order into an account
' through a journal entry. The method then ends with BtnSave_Click unless a check exits first.
Imports DevExpress.XtraEditors
Partial Public Class FrmGarmetraAmal
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Loads labour cost onto the order through the journal form. It needs a loaded order, at least
    ''' one labour-cost row, and a nonzero total of AmalQema across the order's TblGarmetraAmalAndTree
    ''' rows.
    ''' </summary>
    Private Sub BtnAmalCostTahmel_Click(sender As System.Object, e As System.EventArgs) Handles BtnAmalCostTahmel.Click
        ' A zero id means no order is loaded, so the button does nothing.
        If OBJ.ToDec(GarmetraAmalID.Text) = 0 Then Exit Sub

        ' Without labour-cost rows there is nothing to load, so the user is taken to the
        ' labour-cost tab to enter them.
        If GridView2.RowCount = 0 Then
            XtraMessageBox.Show("الرجاء التأكد من إدخال قيمة تكلفة العـمل لأمر العمل", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            XtraTabControl1.SelectedTabPage = XtraTabPageAmalCost
            Exit Sub
        End If

        Dim AmalTahmelQema As String = OBJ.GetValue("SELECT SUM(AmalQema) AS AmalQema FROM TblGarmetraAmalAndTree WHERE GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text), "AmalQema")
        If AmalTahmelQema = 0 Then
            XtraMessageBox.Show("الرجاء التأكد من قيـمة تكلفة العـمـل أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' The first journal entry tagged GarmetraAmalHarakaType=1 for this order is passed in, so the
        ' journal form gets the existing labour-cost entry id when there is one.
        Dim TempQaidID As Object = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) QaidID FROM TblQaid  WHERE GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & "  AND GarmetraAmalHarakaType=1", "QaidID"))
        ' The journal form is driven by these properties. The close path below uses the same form
        ' type and document type but the CloseGarmetraAmal qaid type.
        Dim f As New FrmQaidMaly With {.MinimizeBox = False}
        f.FormType_Number = 11
        f.SelectedGarmetraAmalQaidID = TempQaidID
        f.SelectedGarmetraAmalID = OBJ.ToDec(GarmetraAmalID.Text)
        f.TempGarmetraAmalDocumentType = "7777"
        f.TempGarmetraAmalQaidType = "AmalTahmelCost"
        f.TempAmalTahmelQema = AmalTahmelQema
        f.TempTreeCostID = OBJ.ToDec(Me.TreeCostID.Text)
        f.TempGarmetraAmalCost = OBJ.ToDec(TreeCostID.Text)
        f.ShowDialog(Me)
        f.Dispose()

        ' Re-runs the order-id key handler so the form shows what the journal dialog saved. The
        ' close path relies on this to re-read QaidID_GarmetraAmalClose.
        GarmetraAmalID_KeyDown(Nothing, Nothing)

    End Sub

    Private Sub BtnGarmetraAmalClose_Click(sender As System.Object, e As System.EventArgs) Handles BtnGarmetraAmalClose.Click
        If OBJ.ToDec(GarmetraAmalID.Text) = 0 Then Exit Sub

        ' COL_LENGTH first checks whether TblGarmetraAmal has an OrderFatoraID column and answers
        ' 0 if not. The inner query runs through EXEC, so it is only parsed when the column
        ' exists. The id is written as a plain integer in invariant culture, e.g. 42 gives
        ' "GarmetraAmalID=42". An order counts as linked when it is not deleted and has a nonzero
        ' OrderFatoraID.
        Dim isLinkedOrderWork As Object = OBJ.GetValue("IF COL_LENGTH(N'dbo.TblGarmetraAmal',N'OrderFatoraID') IS NULL SELECT 0 AS Linked ELSE EXEC(N'SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblGarmetraAmal WHERE GarmetraAmalID=" & CLng(OBJ.ToDec(GarmetraAmalID.Text)).ToString(System.Globalization.CultureInfo.InvariantCulture) & " AND ISNULL(Del,0)<>1 AND ISNULL(OrderFatoraID,0)<>0) THEN 1 ELSE 0 END AS Linked')", "Linked")
        ' Orders tied to a sales order are not closed here; the message sends the user to the
        ' sales order's production receipt instead.
        If OBJ.ToDec(isLinkedOrderWork) = 1 Then
            XtraMessageBox.Show("هذا أمر عمل مرتبط بأمر بيع؛ سجّل الإنتاج من زر «استلام إنتاج» في أمر البيع أو من طابور «بانتظار التصنيع».", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Index 0 moves the finished output into the store chosen in StoreID, so a store is
        ' required.
        If GarmetraAmalType.SelectedIndex = 0 Then
            If OBJ.ToDec(StoreID.Text) = 0 Then
                XtraMessageBox.Show("الرجاء التأكد من إختيار مخزن الإنتاج التام أولا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' The connection string, employee and order id are captured once and reused by every
            ' FindReceipt call below.
            Dim receiptConn As String = OBJ.SQLconn.ConnectionString
            Dim receiptEmployeeID As Long = OBJ.ToDec(User)
            Dim receiptGarmetraAmalID As Long = OBJ.ToDec(GarmetraAmalID.Text)
            Dim existingReceipt As VelratoProductionReceiptResult = Nothing
            Dim receiptFatoraID As Long

            Try
                ' An existing receipt is looked up first so it is reopened rather than created
                ' again. A lookup failure shows the error details and stops.
                existingReceipt = VelratoProductionReceiptService.FindReceipt(receiptConn, receiptGarmetraAmalID, receiptEmployeeID)
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmGarmetraAmal.BtnGarmetraAmalClose_Click", Me, ex.Message, MessageBoxIcon.Error, "")
                Exit Sub
            End Try

            receiptFatoraID = If(existingReceipt Is Nothing, 0, existingReceipt.FatoraID)

            ' Only when no receipt exists yet do the cost checks, the balance calculation and
            ' SaveFatora run.
            If receiptFatoraID = 0 Then
                Dim CostQaidID = OBJ.ToDec(QaidID_GarmetraAmalCost.Text)
                ' The extra manufacturing-cost entry is required only when both program settings
                ' are nonzero. It must exist and be neither deleted nor waiting (DocumentWait).
                If OBJ.ToDec(ProgDr("EntajCostQema")) <> 0 And OBJ.ToDec(ProgDr("WahadatAsasAltahmel")) <> 0 Then
                    Dim TempQaidID As String = "SELECT QaidID FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(CostQaidID) & " AND Del<>1 AND DocumentWait<>1"
                    If CostQaidID = 0 OrElse Not OBJ.CheckRecordExsist(TempQaidID) Then
                        XtraMessageBox.Show("الرجاء التأكد تحميل أمر العمل بتكلفة الصنع الإضافية", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                End If

                ' The same labour-cost entry lookup as the load button uses: the first entry
                ' tagged GarmetraAmalHarakaType=1 for this order.
                Dim SQL_TempQaidID As String = "SELECT TOP(1) QaidID FROM TblQaid  WHERE GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & "  AND GarmetraAmalHarakaType=1"
                Dim TempQaidID1 = OBJ.ToDec(OBJ.GetValue(SQL_TempQaidID, "QaidID"))
                Dim dtGarmetraAmalInv As DataTable = OBJ.GetDataTable("SELECT * FROM TblGarmetraAmalAndTree WHERE GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text))

                If Not IsNothing(dtGarmetraAmalInv) AndAlso dtGarmetraAmalInv.Rows.Count > 0 And TempQaidID1 = 0 Then
                    If XtraMessageBox.Show("هـل تريد تأكيد تحميل أمر العمل بتكلفة العـمـل ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.Yes Then
                        Exit Sub
                    End If
                End If

                ' Last confirmation before the receipt document is created.
                If XtraMessageBox.Show("هـل تريد تأكيد إنجـاز وترحيل أمر العمل إلى مخزن الإنتاج التام ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If

                ' The order's cost balance is the sum of ma minus da over all of its journal rows
                ' that are neither waiting nor deleted.
                Dim TempRaseed_SQL As String = "SELECT SUM(ma-da) AS TreeMelsavel FROM TblQaid a WHERE  GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & " AND a.DocumentWait<>1 AND a.Del<>1"
                Dim GarmetraAmalRaseed = OBJ.ToDec(OBJ.GetValue(TempRaseed_SQL, "TreeMelsavel"))
                Dim altahmelSar = OBJ.ToDec(AltahmelQema.Text)

                ' A zero quantity is set to 1 so the unit cost division below cannot divide by
                ' zero.
                If OBJ.ToDec(FatoraKmia.Text) = 0 Then FatoraKmia.Text = 1
                Sum.Text = OBJ.ToDec(GarmetraAmalRaseed, "n3")
                ' Unit cost is total over quantity to three decimals, e.g. a balance of 150 with
                ' quantity 3 gives 50.000.
                Sar.Text = OBJ.ToDec(OBJ.ToDec(Sum.Text) / OBJ.ToDec(FatoraKmia.Text), "n3")


                ' SaveFatora returns the new document id; zero means it was not saved, and the
                ' next check stops there.
                receiptFatoraID = SaveFatora()
            End If

            If receiptFatoraID = 0 Then Exit Sub

            ' The receipt is fetched again to get its SheetID and FatoraID for the document form.
            ' If it is still missing, the thrown error lands in the same failure display.
            Try
                existingReceipt = VelratoProductionReceiptService.FindReceipt(receiptConn, receiptGarmetraAmalID, receiptEmployeeID)
                If existingReceipt Is Nothing Then Throw New InvalidOperationException("لم يتم العثور على مستند الاستلام.")

                Using f As New FrmFatora()
                    f.Text = ""
                    f.MinimizeBox = False
                    f.FormType_Number = 16
                    f.DocumentType_Sheet = existingReceipt.SheetID
                    f.SelectedFatoraID = existingReceipt.FatoraID
                    f.ShowDialog(Me)
                End Using

                ' Approval may change while FrmFatora is open, so the receipt is read once more.
                ' Approved sets state 2 with the current time and locks GroupEntaj. Otherwise the
                ' state is 1, the close date is cleared and GroupEntaj stays editable.
                existingReceipt = VelratoProductionReceiptService.FindReceipt(receiptConn, receiptGarmetraAmalID, receiptEmployeeID)
                Dim IsApproved As Boolean = existingReceipt IsNot Nothing AndAlso existingReceipt.IsApproved
                GroupEntaj.Enabled = Not IsApproved
                GarmetraAmalState.SelectedIndex = If(IsApproved, 2, 1)
                GarmetraAmalDateClose.EditValue = If(IsApproved, CObj(Now), Nothing)

                If Not IsApproved Then
                    XtraMessageBox.Show("استلام الإنتاج لم يعتمد بعد؛ سيبقى أمر العمل قيد التنفيذ.", "استلام الإنتاج", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmGarmetraAmal.BtnGarmetraAmalClose_Click", Me, ex.Message, MessageBoxIcon.Error, "")
                Exit Sub
            End Try
        ElseIf GarmetraAmalType.SelectedIndex = 1 Then
            ' Index 1 closes the order's cost into an account, so the account in TreeID must be
            ' chosen.
            If OBJ.ToDec(TreeID.Text) = 0 Then
                XtraMessageBox.Show("الرجاء التأكد إختيار اسم الحسـاب", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ' If the close entry in QaidID_GarmetraAmalClose still exists and is not deleted, the
            ' checks, choice dialog and recalculation are skipped. The existing entry is reopened
            ' with the cost already in GarmetraAmalCostQema.
            Dim QaidID = OBJ.ToDec(QaidID_GarmetraAmalClose.Text)
            Dim QaidCost = OBJ.ToDec(GarmetraAmalCostQema.Text)

            ' FrmMessageList offers the two closing accounts plus cancel, and its ResponseButton
            ' decides which account the journal form receives.
            Using msg As New FrmMessageList()
            msg.Text = "إنجـاز وقفل"
            msg.lbl_text.Text = "الـرجـاء إخـتـيار طريقة إنجـاز وقفل أمر العمل"
            msg.Btn1.Text = "قفل في حساب : [ " & TreeName.Text.Trim & " ] "
            msg.Btn2.Text = "قفل في حساب : [ تكلفة المبيعات ] "
            msg.Btn3.Text = "إلغـاء"

            If Not OBJ.CheckRecordExsist("SELECT QaidID FROM TblQaidNo WHERE QaidID=" & QaidID & " AND Del<>1") Then


                '>>>>>>>>>>>> QaidID_GarmetraAmalCost <<<<<<<<<<<<<<

                Dim CostQaidID = OBJ.ToDec(QaidID_GarmetraAmalCost.Text)
                If OBJ.ToDec(ProgDr("EntajCostQema")) <> 0 And OBJ.ToDec(ProgDr("WahadatAsasAltahmel")) <> 0 Then
                    Dim TempQaidID As String = "SELECT QaidID FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(CostQaidID) & " AND Del<>1 AND DocumentWait<>1"
                    If CostQaidID = 0 OrElse Not OBJ.CheckRecordExsist(TempQaidID) Then
                        XtraMessageBox.Show("الرجاء التأكد تحميل أمر العمل بتكلفة الصنع الإضافية", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                End If

                Dim SQL_TempQaidID As String = "SELECT TOP(1) QaidID FROM TblQaid  WHERE GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & "  AND GarmetraAmalHarakaType=1"
                Dim TempQaidID1 = OBJ.ToDec(OBJ.GetValue(SQL_TempQaidID, "QaidID"))
                Dim dtGarmetraAmalInv As DataTable = OBJ.GetDataTable("SELECT * FROM TblGarmetraAmalAndTree WHERE GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text))
                ' Unlike the finished-goods path, a missing labour-cost entry here blocks closing
                ' outright.
                If Not IsNothing(dtGarmetraAmalInv) AndAlso dtGarmetraAmalInv.Rows.Count > 0 And TempQaidID1 = 0 Then
                    XtraMessageBox.Show("الرجاء التأكد تحميل أمر العمل بتكلفة العـمـل أولاً", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                msg.ShowDialog(Me)
                ' Closing the dialog without a choice, or choosing cancel, stops the close.
                If IsNothing(msg.ResponseButton) OrElse msg.ResponseButton = "Btn3" Then
                    Exit Sub
                ElseIf msg.ResponseButton = "Btn1" Then
                    If XtraMessageBox.Show("هـل تريد تأكيد إنجـاز وقفل أمر العمل ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.No Then
                        Exit Sub
                    End If
                ElseIf msg.ResponseButton = "Btn2" Then
                End If

                ' The cost to close is recomputed from the journal balance, shown in
                ' GarmetraAmalCostQema and saved before the journal form opens.
                Dim TempRaseed As String = "SELECT SUM(ma-da) AS TreeMelsavel FROM TblQaid a WHERE  GarmetraAmalID=" & OBJ.ToDec(GarmetraAmalID.Text) & " AND a.DocumentWait<>1 AND a.Del<>1"
                QaidCost = OBJ.ToDec(OBJ.GetValue(TempRaseed, "TreeMelsavel"))
                Dim altahmelSar = OBJ.ToDec(AltahmelQema.Text)

                GarmetraAmalCostQema.Text = OBJ.ToDec(QaidCost, "n3")
                BtnSave_Click(Nothing, Nothing)
            End If

            ' A zero cost, stored or recomputed, leaves nothing to close.
            If QaidCost = 0 Then
                XtraMessageBox.Show("الرجاء التأكد قيمة تكلفة أمر العمل", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            Using f As New FrmQaidMaly()
            f.MinimizeBox = False
            f.FormType_Number = 11
            f.SelectedGarmetraAmalQaidID = QaidID
            f.SelectedGarmetraAmalID = OBJ.ToDec(GarmetraAmalID.Text)
            f.TempGarmetraAmalDocumentType = "7777"
            f.TempGarmetraAmalQaidType = "CloseGarmetraAmal"
            f.TempGarmetraAmalCost = QaidCost
            ' Btn1 closes into the account already chosen on the form.
            If msg.ResponseButton = "Btn1" Then
                f.TempTreeID = OBJ.ToDec(TreeID.Text)

            ElseIf msg.ResponseButton = "Btn2" Then
                ' Btn2 asks for a cost-of-sales account; the condition limits the search to
                ' accounts that are no account's parent.
                Using frm As New FrmSearchTree
                frm.SQLConditional = " WHERE a.TreeID NOT IN (SELECT TreeParentID FROM TblTree)"
                frm.ChildOnly = False
                frm.SelectedTreeCostID = OBJ.ToDec(Me.TreeCostID.Text)
                ' With the TreeType setting at 1 the search grid is grouped by account type.
                If ProgDr("TreeType") = 1 Then
                    frm.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
                End If

                ' This key keeps the search form's state separate for this use.
                frm.RememberStateKey = "FrmGarmetraAmal|Tree_CostSale"
                frm.ShowDialog()

                ' A zero TreeID means no account was picked, so the close stops.
                If frm.TreeID = 0 Then
                    XtraMessageBox.Show("الرجاء التأكد إختيار حساب تكلفة المبيعات", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If

                f.TempTreeID = frm.TreeID
                If XtraMessageBox.Show("هـل تريد تأكيد إنجـاز وقفل أمر العمل في حساب [ " & frm.TreeName & " ] ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
                End Using
            End If
            f.TempTreeCostID = OBJ.ToDec(Me.TreeCostID.Text)

            f.ShowDialog(Me)
            End Using

            GarmetraAmalID_KeyDown(Nothing, Nothing)

            ' After the reload, a nonzero close entry id means the journal form saved it. The
            ' order is then marked closed (state 2) with the current time; otherwise it stays open
            ' (state 1) with no close date.
            QaidID = OBJ.ToDec(QaidID_GarmetraAmalClose.Text)
            If QaidID <> 0 Then
                GarmetraAmalState.SelectedIndex = 2
                GarmetraAmalDateClose.EditValue = Now
            Else
                GarmetraAmalState.SelectedIndex = 1
                GarmetraAmalDateClose.EditValue = Nothing
            End If
            End Using
        End If

        ' Saves the state and close-date changes made by either path.
        BtnSave_Click(Nothing, Nothing)

    End Sub

End Class
