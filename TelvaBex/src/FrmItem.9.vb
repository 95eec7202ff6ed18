#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Date".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Date".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "System.Drawing.Image" مع النوع "Object".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Date".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Date".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Date".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Double".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Double".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Double".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Double".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Double".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Date".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Long".
#Disable Warning BC42016 ' تعارض النوع "Boolean" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Date".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Double".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Double".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Double".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Double".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Date".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Date".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Date".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Date".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Date".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Time".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Double" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Date".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Date".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Double" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Date".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "DateTime".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Negative".
#Disable Warning BC42016 ' تعارض النوع "System.Drawing.Image" مع النوع "Object".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "String".
#Disable Warning BC42016 ' تعارض النوع "Object" مع النوع "Date".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Integer".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Double".
#Disable Warning BC42016 ' تعارض النوع "Object" غير قابل للتحويل إلى النوع "Double".
Imports DevExpress.XtraEditors
Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub ItemID_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles ItemID.DoubleClick
        Dim ItNo As Object
        ItNo = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال رقـم الصنف...", "الـبـحـث عـن صنف", ""), Nothing)
        ' A result of 0 ends the search, so item number 0 is never looked up.
        If ItNo = 0 Then Exit Sub
        If OBJ.CheckRecordExsist("SELECT ItemID FROM TblItem WHERE ItemID=" & OBJ.ToDec(ItNo, Nothing)) Then
            ItemID.Text = ItNo
            ItemID_KeyDown(Nothing, Nothing)
        Else
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الصنف", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub
    Private Sub TxtItemBarcode_Click(sender As Object, e As EventArgs) Handles TxtItemBarcode.Click
        UserDefultLanguage = System.Windows.Forms.InputLanguage.CurrentInputLanguage.Culture.TwoLetterISOLanguageName
        Dim xBarcode As String = XtraInputBox.Show("الـرجـاء إدخـال رقـم الباركود...", "الـبـحـث عـن صنف", "")
        If IsNothing(xBarcode) = True Then Exit Sub
        If xBarcode = "" Then Exit Sub

        ' Apostrophes are doubled so the typed barcode stays inside the N'' string literal.
        Dim Itid As Object = OBJ.ToDec(OBJ.GetValue("SELECT ItemID FROM TblBarcode WHERE ItemBarcode=N'" & xBarcode.Trim.Replace("'", "''") & "'", "ItemID"), Nothing)
        If Itid <> 0 Then
            TxtItemBarcode.Text = xBarcode
            ItemID.Text = Itid
            ItemID_KeyDown(Nothing, Nothing)
        Else
            XtraMessageBox.Show("عـذراً... الـرجاء التـأكـد مـن رقـم الباركود", "خـطـأ", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub
    Private Sub ItemAlwasf_KeyDown(sender As Object, e As KeyEventArgs) Handles ItemAlwasf.KeyDown, ItemName.KeyDown
        ' Enter without Shift moves to the next field; Shift+Enter is left alone.
        If e.KeyCode = Keys.Enter AndAlso e.Shift = False Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    Private Sub ItemAlwasf_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ItemAlwasf.KeyPress, ItemName.KeyPress
        ' Swallowing the carriage return stops the Enter that moved focus from also reaching the
        ' box as a character.
        If e.KeyChar = ChrW(Keys.Enter) AndAlso (Control.ModifierKeys And (Keys.Shift)) = 0 Then
            e.KeyChar = Chr(0)
        End If
    End Sub
    Private Sub GridView1_DoubleClick(sender As Object, e As EventArgs) Handles GridView1.DoubleClick
        Try
            Dim MouseArg As DevExpress.Utils.DXMouseEventArgs = TryCast(e, DevExpress.Utils.DXMouseEventArgs)
            Dim View As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)
            Dim hitInfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = View.CalcHitInfo(MouseArg.Location)
            ' Double-clicks on headers or empty grid space do nothing.
            If Not hitInfo.InRow AndAlso Not hitInfo.InRowCell Then Exit Sub
            If hitInfo.Column IsNot Nothing AndAlso hitInfo.Column.FieldName = colItemImage.FieldName Then
                '-----------------
                Dim imageData As Byte() = DirectCast(View.GetRowCellValue(hitInfo.RowHandle, hitInfo.Column), Byte())
                ' A cell with no image bytes opens no preview.
                If imageData IsNot Nothing Then
                    Dim previewImage As Image = Image.FromStream(New IO.MemoryStream(imageData))
                    Dim imageForm As New Form()
                    imageForm.Text = "عرض الصورة بحجم أكبر"
                    imageForm.Size = New Drawing.Size(600, 600)
                    Dim pictureEdit As New DevExpress.XtraEditors.PictureEdit()
                    pictureEdit.Dock = DockStyle.Fill
                    pictureEdit.Properties.SizeMode = DevExpress.XtraEditors.Controls.PictureSizeMode.Zoom

                    pictureEdit.Image = previewImage

                    imageForm.Controls.Add(pictureEdit)
                    imageForm.ShowDialog()
                    imageForm.Dispose()
                    previewImage.Dispose()
                End If
            Else
                ' Rows whose item number is 0 are not loaded.
                If OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID), Nothing) <> 0 Then
                    Dim ItNo As Object = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID), Nothing)
                    ' SkipSearch is True only while the form is cleared and refilled for the
                    ' chosen row.
                    SkipSearch = True
                    OBJ.ClearControls(Me, "CLEAR")
                    ItemID.Text = ItNo
                    ItemID_KeyDown(Nothing, Nothing)
                    SkipSearch = False
                End If
            End If
        Catch ex As Exception
            SkipSearch = False
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.GridView1_DoubleClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    Private Sub GridView1_CellValueChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles GridView1.CellValueChanged
        Dim FieldName As String = ""
        ' The ID, type and balance columns are never written back from the grid.
        If e.Column.Name <> colItemID.Name And e.Column.Name <> colItemType.Name And e.Column.Name <> colItemMelsavel.Name Then
            ' This puts the grid in edit mode, so Enter and typing in GridView1 no longer reload
            ' the item or jump to ItemName.
            IsGridEditForm = True
            Dim NewValue As String = GridView1.GetFocusedRowCellValue(e.Column).ToString.Trim
            If NewValue <> "" Then
                If e.Column.Name = "col" & UnitKmia.Name Or e.Column.Name = "col" & UnitSar.Name Or e.Column.Name = "col" & ItemSarJJ.Name Or e.Column.Name = "col" & ItemSarJ.Name Or e.Column.Name = "col" & ItemSar.Name Then
                    NewValue = OBJ.ToDec(CalcQema(NewValue), "0.000")
                End If
                If NewValue = "" Then Exit Sub
                ' The table field is the column name after its first three characters. For
                ' example, colItemName gives ItemName.
                FieldName = e.Column.Name.Substring(3)
                ' Every column except the main price is saved as a single field. The main price
                ' also updates its companion prices and the unit prices.
                If e.Column.Name <> colItemSar.Name Then
                    ERR = OBJ.UpdateFieldRow("TblItem", "ItemID", OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID), Nothing), New Dictionary(Of String, Object) From {{FieldName, NewValue}}, False)
                    If ERR <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmItem.GridView1_CellValueChanged", Me, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                Else
                    Dim ItID As Object = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID), Nothing)
                    Dim CurSar As Object = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemSar), Nothing)
                    Dim CurSarJ As Object = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemSarJ), Nothing)
                    Dim CurSarJJ As Object = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemSarJJ), Nothing)
                    '---------
                    Dim OldSar As Object = OBJ.ToDec(OBJ.GetValue("SELECT ItemSar FROM TblItem WHERE ItemID=" & ItID, "ItemSar"), Nothing)
                    Dim Sql As String = "UPDATE TblItem SET ItemSar=" & CurSar & ", ItemSarJ=" & CurSarJ & ", ItemSarJJ=" & CurSarJJ & " WHERE ItemID=" & ItID
                    ' This runs after Sql, so the default unit's UnitSar picks up the ItemSar
                    ' value just written.
                    Dim Sql1 As String = "UPDATE TblUnity SET UnitSar=(SELECT TOP(1) ItemSar FROM TblItem WHERE ItemID=TblUnity.ItemID) WHERE UnitDefult=1 AND ItemID=" & ItID
                    ERR = OBJ.SqlCommand(Sql, False)
                    ' Both results are joined with a line break, so ERR is never empty; the check
                    ' below trims it before testing.
                    ERR &= vbCrLf & OBJ.SqlCommand(Sql1, False)
                    If ERR.Trim <> "" Then
                        FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في تعديل أسـعـار الصـنـف" & vbCrLf & ERR.Trim, "FrmItem.GridView1_CellValueChanged", Me, MessageBoxIcon.Error)
                    End If

                    '-------------------------------
                    Dim uSar As Double = 0
                    Dim Dt As DataTable = OBJ.GetDataTable("SELECT ItemID, UnitID, UnitKmia, UnitSar FROM TblUnity WHERE ItemID=" & ItID & "")
                    ' With a single unit row there is nothing extra to ask about, since Sql1
                    ' already set the default unit's price.
                    If Dt IsNot Nothing AndAlso Dt.Rows.Count > 1 Then

                        If XtraMessageBox.Show("هـل تريد تحديث أسـعـار الوحدات الإضافية للصنف ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                            For i As Integer = 0 To Dt.Rows.Count - 1
                                ' A missing unit price counts as 0, so that unit's scaled price
                                ' comes out as 0 when OldSar is not 0.
                                If IsDBNull(Dt.Rows(i).Item("UnitSar")) Then Dt.Rows(i)("UnitSar") = 0
                                Dim US As Object = OBJ.ToDec(Dt.Rows(i).Item("UnitSar"), Nothing)
                                Dim UK As Object = OBJ.ToDec(Dt.Rows(i).Item("UnitKmia"), Nothing)
                                If OldSar <> 0 Then
                                    ' Each unit keeps its ratio to the main price, rounded to a
                                    ' whole number. For example, a unit at 1200 with the main
                                    ' price going from 100 to 110 becomes 1200 * 110 / 100 = 1320.
                                    uSar = Math.Round(((US * OBJ.ToDec(CurSar, Nothing)) / OldSar), 0)
                                Else
                                    ' With no old main price there is no ratio, so the unit's
                                    ' quantity times the new price is used. For example, UnitKmia
                                    ' 12 with CurSar 110 gives 1320.
                                    uSar = Math.Round((UK * OBJ.ToDec(CurSar, Nothing)), 0)
                                End If
                                Dim UID As Object = Dt.Rows(i).Item("ItemID")
                                Dim UNID As Object = OBJ.ToDec(Dt.Rows(i).Item("UnitID"), Nothing)
                                Sql = "UPDATE TblUnity SET UnitSar=" & uSar & " WHERE ItemID=" & UID & " AND UnitID=" & UNID & ""
                                ERR = OBJ.SqlCommand(Sql, False)
                                If ERR.Trim <> "" Then
                                    FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في تعديل أسـعـار وحدات الصـنـف" & vbCrLf & ERR.Trim, "FrmItem.GridView1_CellValueChanged", Me, MessageBoxIcon.Error)
                                End If
                            Next
                            ' The loop also rounds the default unit, so this sets it back to the
                            ' exact new main price.
                            Sql = "UPDATE TblUnity SET UnitSar=" & CurSar & " WHERE ItemID=" & ItID & " AND UnitDefult=1"
                            ERR = OBJ.SqlCommand(Sql, False)
                            If ERR.Trim <> "" Then
                                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في تعديل أسـعـار وحدات الصـنـف" & vbCrLf & ERR.Trim, "FrmItem.GridView1_CellValueChanged", Me, MessageBoxIcon.Error)
                            End If
                        End If

                    End If
                End If
            End If
        End If
    End Sub
    Private Sub GridView1_KeyDown(sender As Object, e As KeyEventArgs) Handles GridView1.KeyDown
        Try
            ' In grid edit mode, Enter belongs to cell editing rather than loading the item.
            If IsGridEditForm = True Then Exit Sub
            ' When e is Nothing, the reload runs without needing a key.
            If Not IsNothing(e) AndAlso e.KeyCode <> Keys.Enter Then Exit Sub
            If GridView1.RowCount = 0 Then Exit Sub
            Dim ItNo As Object = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID), Nothing)
            SkipSearch = True
            OBJ.ClearControls(Me, "CLEAR")
            ItemID.Text = ItNo
            ItemID_KeyDown(Nothing, Nothing)
            SkipSearch = False

        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.GridView1_KeyDown", Me,
                                                        ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub
    Private Sub GridView1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles GridView1.KeyPress
        If IsGridEditForm = False Then
            If e.KeyChar = "" Then Exit Sub
            ItemName.Select()
            ItemName.SelectionStart = ItemName.Text.Length
        End If
    End Sub

    ''' <summary>
    ''' Each wheel notch moves the focused row by one, stopping at the first and last rows.
    ''' </summary>
    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
        If GridView1.RowCount > 0 Then
            GridView1.Focus()
            Dim cr As Integer = GridView1.FocusedRowHandle
            If e.Delta > 0 Then
                If cr > 0 Then
                    GridView1.FocusedRowHandle = cr - 1
                End If
            Else
                If cr < (GridView1.RowCount - 1) Then
                    GridView1.FocusedRowHandle = cr + 1
                End If
            End If
            ' Marking the event handled stops the grid from also scrolling on its own.
            DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
        End If
    End Sub
    Private Sub BtnGridEdit_Click(sender As Object, e As EventArgs) Handles BtnGridEdit.Click
        IsGridEditForm = True
        Try
            ' Any failure of the wait form is ignored, so it cannot stop the switch to edit mode.
            DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm()
        Catch
        End Try
        GridView1.OptionsView.RowAutoHeight = False
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
            With GridView1.Columns.ColumnByName(column.Name)
                .AppearanceCell.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Default
                ' Cell editors are removed so every column is edited as plain text.
                .ColumnEdit = Nothing
            End With
        Next
        Me.WindowState = FormWindowState.Maximized
        For Each col As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
            ' ID, type, balance and cost stay read-only; every other column becomes editable.
            If col.Name <> colItemID.Name And col.Name <> colItemType.Name And col.Name <> colItemMelsavel.Name And col.Name <> colItemCost.Name Then
                GridView1.Columns.ColumnByName(col.Name).OptionsColumn.AllowFocus = True
                GridView1.Columns.ColumnByName(col.Name).OptionsColumn.ReadOnly = False
            End If
        Next
        RunItemRefreshWithoutWaiting(FillGrid(""))
        Try
            DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
        Catch
        End Try
    End Sub

    Private Sub GridView2_DoubleClick(sender As Object, e As EventArgs) Handles GridView2.DoubleClick
        Dim MouseArg As DevExpress.Utils.DXMouseEventArgs = TryCast(e, DevExpress.Utils.DXMouseEventArgs)
        Dim View As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)
        Dim hitInfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = View.CalcHitInfo(MouseArg.Location)
        If Not hitInfo.InRow AndAlso Not hitInfo.InRowCell Then Exit Sub
        If OBJ.ToDec(GridView2.GetFocusedRowCellDisplayText(colUnitID), Nothing) <> 0 Then
            Dim UId As Object = OBJ.ToDec(GridView2.GetFocusedRowCellDisplayText(colUnitID), Nothing)
            ' The unit fields are reset first, so a failed load does not leave the previous unit
            ' on screen.
            UnitID.Text = "" : UnitName.Text = "" : UnitKmia.Text = "0.000" : UnitSar.Text = "0.000"
            ERR = OBJ.GetDataRowByQuery("SELECT * FROM TblUnity WHERE UnitID=" & UId, XtraTabPageUnity)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR, "FrmItem.GridView2_DoubleClick", Me, MessageBoxIcon.Error)
            End If
            UnitName.Select()
        End If
    End Sub

    Private Function LoadBarcodeEditor(ByVal rowHandle As Integer) As Boolean
        ' Group and header rows, and rows without a positive barcode ID, do not open the editor.
        If Not GridView3.IsDataRow(rowHandle) Then Return False
        Dim SelectedBarcodeId As Decimal = OBJ.ToDec(GridView3.GetRowCellValue(rowHandle, colBarcodeID), Nothing)
        If SelectedBarcodeId <= 0 Then Return False
        GridView3.FocusedRowHandle = rowHandle
        BarcodeUnitID.Text = ""
        BarcodeUnitName.Text = ""
        BarcodeID.Text = ""
        ItemBarcode.Text = ""
        ' Invariant culture keeps the decimal separator a dot in the SQL. The ItemID filter limits
        ' the match to barcodes of the item now shown.
        Dim Sql As String = "SELECT *, (SELECT UnitName FROM TblUnity WHERE UnitID=BarcodeUnitID) AS BarcodeUnitName FROM TblBarcode WHERE BarcodeID=" & SelectedBarcodeId.ToString(System.Globalization.CultureInfo.InvariantCulture) & " AND ItemID=" & CDec(OBJ.ToDec(ItemID.Text, Nothing)).ToString(System.Globalization.CultureInfo.InvariantCulture)
        ERR = OBJ.GetDataRowByQuery(Sql, GroupBarcode)
        If ERR <> "" Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر قراءة بيانات الباركود. أعد تحميل الصنف ثم حاول مرة أخرى.", ERR, "FrmItem.LoadBarcodeEditor", Me, MessageBoxIcon.Error)
            Return False
        End If
        ' If the loaded BarcodeID does not match the chosen row, no barcode was loaded and False
        ' is returned.
        If OBJ.ToDec(BarcodeID.Text, Nothing) <> SelectedBarcodeId Then Return False
        ' When the dimensions group is shown, focus starts at its first field instead of the
        ' barcode box.
        If GroupControlCysarex.Visible Then
            Altol.Select()
        Else
            ItemBarcode.Select()
        End If
        Return True
    End Function

    Private Sub GridView3_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles GridView3.DoubleClick
        Dim MouseArg As DevExpress.Utils.DXMouseEventArgs = TryCast(e, DevExpress.Utils.DXMouseEventArgs)
        Dim View As DevExpress.XtraGrid.Views.Grid.GridView = TryCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)
        ' Double-clicks that do not come with mouse data or from a grid view are ignored.
        If MouseArg Is Nothing OrElse View Is Nothing Then Exit Sub
        Dim hitInfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = View.CalcHitInfo(MouseArg.Location)
        If Not hitInfo.InRow AndAlso Not hitInfo.InRowCell Then Exit Sub
        LoadBarcodeEditor(hitInfo.RowHandle)
    End Sub

End Class
