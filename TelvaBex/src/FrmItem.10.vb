' Handles part of the item form: the list of units for an item, printing barcodes and bundle
' codes, and building barcodes from item dimensions. Saving or deleting a unit first passes the
' AllowItemChildMutation gate and checks the item and unit ids held in text boxes. It then writes
' through OBJ's table helpers, which are handed the form itself, logs a history entry and reloads
' the unit list with FillUnity. Barcode generation builds a code from the item id and the three
' dimensions, may assign a bundle number, checks that neither value collides with the other kind
' in TblBarcode, and hands each row to BtnSaveBarcode_Click. Both bundle printing and bundle
' assignment depend on the ShowAlbaad program setting being 1.
Imports System.Data.SqlClient
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes

Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Only a click in the print-barcode column opens the creator, and only when LoadBarcodeEditor
    ''' reports that the row was loaded; any exception is shown to the user as a warning instead of
    ''' escaping the grid event.
    ''' </summary>
    Private Sub GridView3_RowCellClick(sender As Object, e As RowCellClickEventArgs) Handles GridView3.RowCellClick
        Try
            If e.Column IsNot Nothing AndAlso e.Column.Name = colPrintBarcode.Name AndAlso LoadBarcodeEditor(e.RowHandle) Then
                BtnBarcodeCreator_Click(Nothing, Nothing)
            End If
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.GridView3_RowCellClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub BtnPrintHozmaCode_Click(sender As Object, e As EventArgs) Handles BtnPrintHozmaCode.Click
        ' Bundles exist only when item dimensions are enabled, so the button does nothing else
        ' while that setting is off.
        If OBJ.ToDec(ProgDr("ShowAlbaad")) <> 1 Then
            XtraMessageBox.Show("طباعة الحزم متاحة عند تفعيل أبعاد الصنف.", "طباعة الحزمة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim selectedItemId As Long = OBJ.ToDec(ItemID.Text)
        If selectedItemId <= 0 Then
            XtraMessageBox.Show("الرجاء اختيار الصنف أولًا.", "طباعة الحزمة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim hozmaCode As String = Alhozma.Text.Trim()
        If hozmaCode = String.Empty Then
            XtraMessageBox.Show("الرجاء إدخال أو اختيار رقم الحزمة أولًا.", "طباعة الحزمة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' The creator opens modally in bundle mode with the item id and the bundle text, and is
        ' disposed once it closes.
        Dim frm As New FrmBarcodeCreator()
        frm.MinimizeBox = False
        frm.IsHozmaCode = True
        frm.HozmaItemID = selectedItemId
        frm.TempBarcode = hozmaCode
        frm.ShowDialog(Me)
        frm.Dispose()
    End Sub
    Private Sub BtnSaveUnity_Click(sender As Object, e As EventArgs) Handles BtnSaveUnity.Click
        If Not AllowItemChildMutation(False) Then
            Exit Sub
        End If

        ' A blank unit name or a zero quantity ends the save silently, with no message.
        If UnitName.Text.Trim = "" Or OBJ.ToDec(UnitKmia.Text) = 0 Then
            Exit Sub
        End If

        If OBJ.ToDec(ItemID.Text) = 0 Then
            XtraMessageBox.Show("يجب اختيار الصنف اولا", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' The unit default flag is reset to 0 before either the insert or the update runs; both of
        ' them are handed the form itself.
        UnitDefult.Text = 0

        ' A UnitID of 0 means the unit is new and is inserted; any other value updates that unit.
        If OBJ.ToDec(UnitID.Text) = 0 Then
            ' Passing 0 checks the name against every unit of the item, since there is no existing
            ' row to leave out.
            If HasDuplicateUnitName(0) Then
                XtraMessageBox.Show("هذه الوحدة موجودة مسبقاً لـهذا الصنف, الرجاء التأكد", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ERR = OBJ.AddNewRowByTableName("TblUnity", Me, False, Nothing)

            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حفظ السجل" & vbNewLine & ERR.Trim, "FrmItem.BtnSaveUnity_Click", Me, MessageBoxIcon.Error)
                Exit Sub
            End If

            Dim historyText As String = "إضافة الوحدة: [ " & UnitName.Text & " ]  إلى الصنف: [ " & OBJ.ToDec(ItemID.Text) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " "
            SetUserHistory(0, 0, "إضافة وحدة", historyText)
        Else

            ' The confirmation is asked only for a real click; callers that pass Nothing for e
            ' update without a prompt.
            If Not IsNothing(e) Then
                If XtraMessageBox.Show("هـل تريد تأكيد تعديل الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                    Exit Sub
                End If
            End If

            ' Here the current UnitID is passed so the unit can keep its own name without counting
            ' as a duplicate.
            If HasDuplicateUnitName(OBJ.ToDec(UnitID.Text)) Then
                XtraMessageBox.Show("هذه الوحدة موجودة مسبقاً لـهذا الصنف, الرجاء التأكد", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            ERR = OBJ.UpdateRowByTableName("TblUnity", "UnitID", OBJ.ToDec(UnitID.Text), Me, False, False, Nothing)

            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم تعديل السجل" & vbNewLine & ERR.Trim, "FrmItem.BtnSaveUnity_Click", Me, MessageBoxIcon.Error)
                Exit Sub
            End If

            Dim historyText As String = "تعديل بيانات الوحدة: [ " & UnitName.Text & " ]  في الصنف: [ " & OBJ.ToDec(ItemID.Text) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " "
            SetUserHistory(0, 0, "تعديل وحدة", historyText)
        End If

        RunItemRefreshWithoutWaiting(FillUnity(""))
        UnitName.Select()

    End Sub
    Private Sub BtnDeleteUnity_Click(sender As Object, e As EventArgs) Handles BtnDeleteUnity.Click
        If Not AllowItemChildMutation(True) Then
            Exit Sub
        End If

        If OBJ.ToDec(UnitID.Text) = 0 Then
            ' With no unit selected there is nothing to delete, so the list is only reloaded.
            RunItemRefreshWithoutWaiting(FillUnity(""))
            Exit Sub
        End If

        If OBJ.ToDec(ItemID.Text) = 0 Then
            XtraMessageBox.Show("يجب اختيار الصنف اولا", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' A unit used by any line in TblFatoraHAraka cannot be deleted. This check runs before the
        ' confirmation, so the user is not asked to confirm a delete that would be refused.
        Dim His As Boolean = OBJ.CheckRecordExsist("SELECT TOP(1) UnitID FROM TblFatoraHAraka  WHERE UnitID=" & OBJ.ToDec(UnitID.Text))
        If His = True Then
            XtraMessageBox.Show("لا يمـكن حـذف هذه الوحـدة لأن لديـها حـركـة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
            Exit Sub
        End If

        ERR = OBJ.DeleteRowByTableName("TblUnity", "UnitID", OBJ.ToDec(UnitID.Text), Me, False)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حذف السجل" & vbNewLine & ERR.Trim, "FrmItem.BtnDeleteUnity_Click", Me, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim historyText As String = "حذف الوحدة: [ " & UnitName.Text & " ]  من الصنف: [ " & OBJ.ToDec(ItemID.Text) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " "
        SetUserHistory(0, 0, "حذف وحدة", historyText)

        RunItemRefreshWithoutWaiting(FillUnity(""))
        UnitName.Select()
    End Sub

    Private Sub UnitSar_Enter(sender As Object, e As EventArgs) Handles UnitSar.Enter
        ' A zero unit price is filled on entry with quantity times item price. For example,
        ' quantity 12 and item price 2.5 give 30. A price that was already typed is left alone.
        If OBJ.ToDec(UnitSar.Text) = 0 Then
            UnitSar.Text = OBJ.ToDec(OBJ.ToDec(UnitKmia.Text) * OBJ.ToDec(ItemSar.Text), "n3")
        End If
    End Sub

    Private Sub UnitID_TextChanged(sender As Object, e As EventArgs) Handles UnitID.TextChanged
        ' The quantity per unit can be edited only while the unit is new; once it has an id, the
        ' box is locked.
        If OBJ.ToDec(UnitID.Text) = 0 Then
            UnitKmia.ReadOnly = False
        Else
            UnitKmia.ReadOnly = True
        End If
    End Sub
    Private Sub UnitName_KeyDown(sender As Object, e As KeyEventArgs) Handles UnitName.KeyDown
        ' Pressing Enter moves focus from name to quantity to price and then to the save button,
        ' selecting each box's text so it can be typed over.
        If e.KeyCode = Keys.Enter Then
            UnitKmia.Select()
            UnitKmia.SelectAll()
        End If
    End Sub

    Private Sub UnitKmia_KeyDown(sender As Object, e As KeyEventArgs) Handles UnitKmia.KeyDown
        If e.KeyCode = Keys.Enter Then
            UnitSar.Select()
            UnitSar.SelectAll()
        End If
    End Sub

    Private Sub UnitSar_KeyDown(sender As Object, e As KeyEventArgs) Handles UnitSar.KeyDown
        If e.KeyCode = Keys.Enter Then
            BtnSaveUnity.Select()
        End If
    End Sub
    ''' <summary>
    ''' Turns one dimension into the digit group used in the barcode. A fractional value is
    ''' multiplied by 100 and rounded down, and a whole value is used as it is. Both results are
    ''' padded to at least three digits. For example, 1.25 gives "125", 0.5 gives "050", 2 gives
    ''' "002" and 150 gives "150".
    ''' </summary>
    Function ToCentimeter(value As Decimal) As String
        ' إذا كانت القيمة صفرًا، إرجاع سلسلة فارغة
        If value = 0 Then
            Return ""
        End If

        ' التحقق مما إذا كان الكسر صفرًا
        If value Mod 1 <> 0 Then
            ' ضرب القيمة في 100 وتقريبها لأسفل إذا كان هناك كسر
            Return Int(value * 100).ToString("000")
        Else
            ' تقريب القيمة لأسفل واسترجاع الرقم فقط بدون الكسر
            Return Int(value).ToString("000")
        End If
    End Function

    Private Sub BtnSaveAlbaadBarcode_Click(sender As Object, e As EventArgs, Optional AddDefaultBarcode As Boolean = False) Handles BtnSaveAlbaadBarcode.Click
        If Not AllowItemChildMutation(False) Then
            Exit Sub
        End If

        If OBJ.ToDec(ItemID.Text) = 0 Then
            XtraMessageBox.Show("يجب اختيار الصنف اولا", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If OBJ.ToDec(BarcodeUnitID.Text) = 0 Then
            XtraMessageBox.Show("يجب اختيار الوحدة اولا", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' This is the number of pieces to generate; an empty or zero count still produces one
        ' pass.
        Dim ALadadCount = OBJ.ToDec(Aladad.Text)

        If ALadadCount = 0 Then
            ALadadCount = 1
        End If

        For i As Integer = 1 To ALadadCount
            ' When all three dimensions are zero, the pass does nothing.
            If OBJ.ToDec(Altol.Text) = 0 And OBJ.ToDec(Alard.Text) = 0 And OBJ.ToDec(Alertefa.Text) = 0 Then
            Else
                ' For example, item 45 with length 1.2, width 0.8 and height 2 gives
                ' "45-120080002".
                ItemBarcode.Text = ItemID.Text & "-" & ToCentimeter(OBJ.ToDec(Altol.Text)) & ToCentimeter(OBJ.ToDec(Alard.Text)) & ToCentimeter(OBJ.ToDec(Alertefa.Text))

                ' The sequence suffix is the number of this item's barcode rows that already carry
                ' a bundle, plus one. With three such rows, the code above becomes
                ' "45-120080002-4". The count is re-read on every pass, so each pass sees the rows
                ' saved by earlier passes.
                Dim ItemBarcodeQRY As String = "SELECT COUNT(ItemBarcode)  AS ItemBarcodeCount FROM TblBarcode WHERE (Alhozma<>'' AND Alhozma IS NOT NULL) AND ItemID=" & OBJ.ToDec(ItemID.Text)
                Dim BarcodehCount = OBJ.ToDec(OBJ.GetValue(ItemBarcodeQRY, "ItemBarcodeCount"))
                ItemBarcode.Text &= "-" & BarcodehCount + 1
                ItemBarcode.Text.Replace(".", "")

                If Not (OBJ.ToDec(Altol.Text) = 0 And OBJ.ToDec(Alard.Text) = 0 And OBJ.ToDec(Alertefa.Text) = 0) Then
                    If ProgDr("ShowAlbaad") = 1 Then
                        ' A bundle number is assigned only when the box is empty. It is the item
                        ' id followed by the count of distinct bundle values already stored for
                        ' the item plus one, for example "45-3" after two. A bundle number already
                        ' in the box is kept for every pass.
                        If Alhozma.Text.Trim = "" Then
                            Dim ItemHozmaQRY As String = "SELECT COUNT(DISTINCT Alhozma)  AS AlhozmaCount FROM TblBarcode WHERE ItemID=" & OBJ.ToDec(ItemID.Text)
                            Alhozma.Text = OBJ.ToDec(ItemID.Text) & "-" & OBJ.ToDec(OBJ.GetValue(ItemHozmaQRY, "AlhozmaCount") + 1)
                        End If
                    End If
                End If
                If ProgDr("ShowAlbaad") = 1 Then
                    ' The bundle number must not match another row's barcode, and the next query
                    ' checks that the barcode does not match another row's bundle. The current
                    ' BarcodeID is excluded in both queries, so a row does not clash with itself.
                    Dim strOtherBarcodeSql As String =
                        "SELECT TOP(1) BarcodeID FROM dbo.TblBarcode " &
                        "WHERE ItemBarcode=@value AND BarcodeID<>@id"
                    Dim checkOtherBarcode = VelratoReadOnlyDataLoader.ExecuteDataTable(
                        strOtherBarcodeSql,
                        New SqlParameter() {
                            New SqlParameter("@value", SqlDbType.NVarChar, -1) With {.Value = Alhozma.Text.Trim()},
                            New SqlParameter("@id", SqlDbType.BigInt) With {.Value = CLng(OBJ.ToDec(BarcodeID.Text))}},
                        30)
                    If checkOtherBarcode.Rows.Count > 0 Then
                        XtraMessageBox.Show("رقم الحزمة هذا تم إدخاله مسبقاً كرقم باركود, الرجاء التأكد", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        ' A clash shows a warning and skips only this pass, so with several pieces
                        ' the warning can appear once per pass.
                        Continue For
                    End If

                    Dim strOtherHozmaSql As String =
                        "SELECT TOP(1) BarcodeID FROM dbo.TblBarcode " &
                        "WHERE Alhozma=@value AND BarcodeID<>@id"
                    Dim checkOtherHozma = VelratoReadOnlyDataLoader.ExecuteDataTable(
                        strOtherHozmaSql,
                        New SqlParameter() {
                            New SqlParameter("@value", SqlDbType.NVarChar, -1) With {.Value = ItemBarcode.Text.Trim()},
                            New SqlParameter("@id", SqlDbType.BigInt) With {.Value = CLng(OBJ.ToDec(BarcodeID.Text))}},
                        30)
                    If checkOtherHozma.Rows.Count > 0 Then
                        XtraMessageBox.Show("رقم الباركود هذا تم إدخاله مسبقاً كرقم حزمة, الرجاء التأكد", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Continue For
                    Else
                        ' BarcodeSale is set to 0 for generated rows before they are saved.
                        BarcodeSale.Text = 0
                    End If
                End If
                ' Each generated row is saved through the ordinary barcode save, with Nothing
                ' passed for sender and event arguments.
                BtnSaveBarcode_Click(Nothing, Nothing, False)
            End If
        Next
    End Sub
End Class
