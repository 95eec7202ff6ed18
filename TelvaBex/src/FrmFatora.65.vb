' Handles the invoice-lines grid, the serial-number panel and the edits allowed on a saved invoice
' that is still waiting. Selecting a row in GridView1 picks the detail tab and reloads the serial
' grid (GridControl6) only when the selected line, item or quantity changes or a reload flag is
' set. OpenInvoiceDraftTool checks the document state and opens a draft tool.
' ContinueInvoiceDraftTool checks that state and the tool's identity again, and
' ExecuteInvoiceDraftTool calls it before each SQL batch. The price-update button uses these three
' to reprice the invoice's items from a percentage, and the note button appends a summary of the
' lines to FatoraNote.
Imports DevExpress.XtraEditors

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub GridView1_SelectionChanged(ByVal sender As Object, ByVal e As DevExpress.Data.SelectionChangedEventArgs) Handles GridView1.SelectionChanged
        ' لا تنفذ داخل handler حدث GridView1 عند الانتقال بين الأصناف الإضافية
        If _cashierRowSelectionInProgress Then Return
        Try
            ' إذا أصبح الجدول فارغاً (بعد الحذف) تفريغ لوحة الأرقام التسلسلية
            If GridView1.RowCount = 0 Then
                ' When the last line is gone, the serial panel, its labels and the cached
                ' selection are cleared so no serials from a removed line stay on screen.
                InvalidateSerialSelectionCache(True)
                GridControl6.DataSource = Nothing
                GroupControl6.Text = "الأرقام التسلسلية"
                SerialID.Text = ""
                SerialNumber.Text = ""
                ItemIDNumber.Text = ""
                SerialItemID.Text = ""
                Exit Sub
            End If

            ' The flag is parsed from the cell's display text, so an empty cell reads as 0 and
            ' takes the early exit further down.
            Dim ItemHasSerialNumber = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemHasSerialNumber))
            ' تحديد التبويب النشط حسب الشرط
            Dim isValidFormType As Boolean = FormType_Number = 1 OrElse FormType_Number = 2 OrElse FormType_Number = 3 OrElse FormType_Number = 4 OrElse FormType_Number = 6 OrElse FormType_Number = 10 OrElse FormType_Number = 15 OrElse FormType_Number = 16

            ' تحديث التبويبات فقط عند تغيير الحالة
            If ItemHasSerialNumber = 1 AndAlso isValidFormType Then
                SelectDetailsTabIfDifferent(XtraTabPageSerialNumber)
            ElseIf Sheet_Fatora_DeviceFix = 1 Then
                ' The device page is made visible before it is selected.
                XtraTabPageDeviceData.PageVisible = True
                SelectDetailsTabIfDifferent(XtraTabPageDeviceData)
            Else
                SelectDetailsTabIfDifferent(XtraTabPageFatoraSearch)
            End If

            ' The serial grid is emptied and nothing is loaded when the user lacks serial access
            ' or the item has no serials.
            If Not SerialNumbersAccessCached() OrElse ItemHasSerialNumber = 0 Then
                InvalidateSerialSelectionCache(True)
                GridControl6.DataSource = Nothing
                Exit Sub
            End If

            Dim FocusedIDNumber = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colIDNumber))

            Dim FocusedItemID = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemID))
            Dim SerialItemName As String = GridView1.GetFocusedRowCellDisplayText(colItemName)
            Dim ValueKmia = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colKmia))
            Dim SelectionKey As Object = FocusedIDNumber & "|" & FocusedItemID & "|" & ValueKmia
            ' GroupControl6.Tag holds the caption prefix, and the item ID and name are appended to
            ' it.
            GroupControl6.Text = GroupControl6.Tag & FocusedItemID & " - " & SerialItemName
            ItemIDNumber.Text = FocusedIDNumber
            SerialItemID.Text = FocusedItemID
            ' ✅ لا تحمّل إلا إذا تغيّر العنصر فعلاً أو توجد حاجة لإعادة تحميل بعد عملية
            ' إدخال. SerialSelectionReloadRequired تضمن التحديث الفوري بعد حذف/ترقيم.
            If LastSerialSelectionKey = SelectionKey AndAlso Not SerialSelectionReloadRequired AndAlso Not IsNothing(GridControl6.DataSource) Then
                Exit Sub
            End If
            ' The key and reload flag are stored only after FillSerialNumber returns. If it
            ' throws, the empty Catch skips them, so the same selection loads again next time.
            FillSerialNumber("")
            LastSerialSelectionKey = SelectionKey
            SerialSelectionReloadRequired = False
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Colours rows of the serial grid: a row whose SerialID reads as 0 gets a light-coral second
    ''' colour at alpha 150, and other rows get BackColor2 equal to BackColor, so no gradient shows.
    ''' </summary>
    Private Sub GridView6_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView6.RowStyle
        Dim ItemHasSerialNumber = OBJ.ToDec(GridView1.GetFocusedRowCellDisplayText(colItemHasSerialNumber))
        ' Access and the focused line's serial flag are checked again for every row painted, so
        ' the colouring stops when either fails.
        If FormAccess("الأرقام التسلسلية", False) = False Then Exit Sub
        If ItemHasSerialNumber = 0 Then Exit Sub

        If GridView6.RowCount = 0 Or e.RowHandle < 0 Then Exit Sub
        If OBJ.ToDec(GridView6.GetRowCellDisplayText(e.RowHandle, colSerialID)) = 0 Then
            e.Appearance.BackColor2 = System.Drawing.Color.FromArgb(150, System.Drawing.Color.LightCoral)
        Else : e.Appearance.BackColor2 = e.Appearance.BackColor
        End If

    End Sub
    ''' <summary>
    ''' A key typed in the serial grid is not passed to the grid; it starts a new entry in
    ''' SerialNumber. The box is focused, its text is replaced by that one character, and the caret
    ''' goes to the end so typing continues.
    ''' </summary>
    Private Sub GridControl6_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles GridControl6.KeyPress
        Dim x As Char
        x = e.KeyChar
        e.KeyChar = Nothing
        SerialNumber.Select()
        SerialNumber.SelectAll()
        SerialNumber.Text = x
        SerialNumber.SelectionStart = SerialNumber.Text.Length
    End Sub
    ''' <summary>
    ''' The trimmed store note is copied to FatoraNote on every edit.
    ''' </summary>
    Private Sub StoreFatoraNote_EditValueChanged(sender As Object, e As EventArgs) Handles StoreFatoraNote.EditValueChanged
        FatoraNote.Text = StoreFatoraNote.Text.Trim
    End Sub
    ''' <summary>
    ''' Returns a draft tool opened with the current document snapshot and original header, or
    ''' Nothing after a message. Callers treat Nothing as a signal to stop.
    ''' </summary>
    Private Function OpenInvoiceDraftTool() As SilaInvoiceDraftTools
        ' An edit is allowed only on a saved document (ID above 0) that is waiting (DocumentWait =
        ' 1), has neither the done nor the deleted label showing, and has no item entry in
        ' progress.
        If OBJ.ToDec(FatoraID.Text) <= 0 OrElse
           OBJ.ToDec(DocumentWait.Text) <> 1 OrElse
           DonDocumentLable.Visible OrElse
           DeletedDocumentLable.Visible OrElse
           HasPendingItemEntry() Then
            XtraMessageBox.Show("هذا الإجراء متاح للمستند المحفوظ المعلق وغير المقفل فقط.",
                                "المستند", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return Nothing
        End If

        Try
            Return SilaInvoiceDraftTools.OpenWithHeader(
                OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(FatoraID.Text)), CLng(DocumentType_Sheet), CInt(FormType_Number),
                GetInvoiceDocumentSnapshot(OBJ.SQLconn.ConnectionString, CLng(OBJ.ToDec(FatoraID.Text)), CLng(DocumentType_Sheet)),
                GetInvoiceOriginalHeader())
        Catch ex As Exception
            XtraMessageBox.Show(ex.Message, "تعذر تعديل المستند", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns False without any message when the form is closing, the tool belongs to another
    ''' invoice, sheet or connection string (compared ordinally), or the document state has changed.
    ''' A documentVersion of -1 skips the version check; any other value must equal
    ''' _shortcutDocumentVersion.
    ''' </summary>
    Private Function ContinueInvoiceDraftTool(ByVal tool As SilaInvoiceDraftTools,
                                              Optional ByVal documentVersion As Long = -1) As Boolean
        If tool Is Nothing OrElse IsDisposed OrElse Disposing OrElse
           tool.Invoice <> CLng(OBJ.ToDec(FatoraID.Text)) OrElse tool.Sheet <> CLng(DocumentType_Sheet) OrElse
           Not String.Equals(tool.Source, OBJ.SQLconn.ConnectionString, StringComparison.Ordinal) OrElse
           (documentVersion >= 0 AndAlso documentVersion <> _shortcutDocumentVersion) OrElse
           OBJ.ToDec(DocumentWait.Text) <> 1 OrElse
           DonDocumentLable.Visible OrElse
           DeletedDocumentLable.Visible Then Return False

        Try
            ' Only a failure here is shown to the user; the state mismatches above fail silently.
            tool.ValidateCurrent()
            Return True
        Catch ex As Exception
            XtraMessageBox.Show(ex.Message, "تعذر تعديل المستند", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Every batch is checked again without a version, so a document that is closed or switched in
    ''' the meantime stops the remaining writes.
    ''' </summary>
    Private Function ExecuteInvoiceDraftTool(ByVal tool As SilaInvoiceDraftTools, ByVal statements As IEnumerable(Of String)) As Boolean
        If Not ContinueInvoiceDraftTool(tool) Then Return False
        Try
            tool.ExecuteBatch(statements)
            ' After a successful batch, the tool's snapshot is accepted. A failure shows the error
            ' details and returns False, so the caller aborts.
            AcceptInvoiceDraftToolSnapshot(tool)
            Return True
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure(
                "تعذر إكمال تعديل المستند. أعد قراءته قبل المحاولة.",
                ex, "Invoice.DraftTool", Me, "", "")
            Return False
        End Try
    End Function
    Private Sub BtnSetSarPay_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSetSarPay.Click
        Dim Draft As SilaInvoiceDraftTools = OpenInvoiceDraftTool()
        If Draft Is Nothing OrElse DonDocumentLable.Visible Then Exit Sub
        ' OpenInvoiceDraftTool already requires DocumentWait = 1, so this check passes whenever a
        ' draft was obtained.
        If OBJ.ToDec(FatoraID.Text) <= 0 OrElse OBJ.ToDec(DocumentWait.Text) = 1 Then
            If FormType_Number <> 2 And FormType_Number <> 4 And FormType_Number <> 6 Then
                Dim SarPay, SarPayJomla, Takrib

                SarPay = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال نسبة السعر الأول", "تـعـديـل السعر الأول", ""))
                SarPayJomla = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال نسبة السعر الثاني", "تـعـديـل السعر الثاني", ""))

                Takrib = OBJ.ToDec(XtraInputBox.Show(Of Integer)("الـرجـاء إدخـال نسبة التقـريب", "تـعـديـل السعر الثاني", 0))
                ' A value below 1 is treated as a fraction, e.g. 0.15 becomes 15 percent.
                If SarPay < 1 Then SarPay = SarPay * 100
                If SarPayJomla < 1 Then SarPayJomla = SarPayJomla * 100

                ' The update is cancelled only when both percentages are 0. If just one is 0, that
                ' price is set to the rounded cost.
                If SarPay = 0 And SarPayJomla = 0 Then Exit Sub

                ' One row is returned per invoice line, so an item on several lines is repriced
                ' once per line.
                Dim sql As String = "SELECT b.* FROM TblFatora a JOIN TblFatoraHaraka b ON ( a.FatoraID=b.FatoraID AND b.DocumentType=" & DocumentType_Sheet & " ) " & _
                     " WHERE " & _
                    " a.FatoraID=" & OBJ.ToDec(FatoraID.Text) & " " & _
                  " AND  a.DocumentType=" & DocumentType_Sheet & " ORDER BY b.IDNumber ASC"

                Dim dt As DataTable = OBJ.GetDataTable(sql)
                If IsNothing(dt) Then Exit Sub

                ERR = ""
                Try
                    DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm()
                Catch
                End Try
                For myRowSales As Integer = 0 To dt.Rows.Count - 1
                    Dim ItemID = OBJ.ToDec(dt.Rows(myRowSales)("ItemID"))
                    Dim Sar As Decimal
                    ' This reads the item's ItemSar before the update; it is the divisor used when
                    ' scaling the extra-unit prices.
                    Dim ItemCost = OBJ.ToDec(OBJ.GetValue("SELECT ItemSar FROM TblItem WHERE ItemID=" & ItemID, "ItemSar"))
                    ' Example: ItemCost 80, SarPay 25, Takrib 2 gives ROUND(80 + 80 × 25/100, 2) =
                    ' 100. The default unit (UnitDefult = 1) gets the first percentage too.
                    If Not ExecuteInvoiceDraftTool(Draft, {"UPDATE TblItem SET ItemSar=ROUND(ItemCost+(ItemCost*(CAST(" & SarPay & " AS FLOAT) / CAST(100 AS FLOAT))), " & Takrib & "), " & _
                                "ItemSarJ=ROUND(ItemCost+(ItemCost*(CAST(" & SarPayJomla & " AS FLOAT) / CAST(100 AS FLOAT))), " & Takrib & ") WHERE ItemID=" & ItemID,
                                "UPDATE TblUnity SET UnitSar=ROUND((SELECT ItemCost FROM TblItem WHERE ItemID=TblUnity.ItemID)+((SELECT ItemCost FROM TblItem WHERE ItemID=TblUnity.ItemID)*(CAST(" & SarPay & " AS FLOAT) / CAST(100 AS FLOAT))), " & Takrib & ") WHERE ItemID=" & ItemID & " AND UnitDefult=1"}) Then
                        Try
                            DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
                        Catch
                        End Try
                        Exit Sub
                    End If

                    ' Non-default units are read together with the item's new ItemSar.
                    Dim dt1 As DataTable = OBJ.GetDataTable("SELECT ItemID, UnitID, UnitSar, UnitKmia, (SELECT ItemSar FROM TblItem WHERE ItemID=TblUnity.ItemID) AS UpdatedItemSar FROM TblUnity WHERE ItemID=" & ItemID & " AND UnitDefult<>1")
                    If Not IsNothing(dt1) AndAlso dt1.Rows.Count > 0 Then
                        ' The extra units are repriced only when the user's ShowSarPay is 1 and
                        ' the user confirms, and the question is asked for each item while the
                        ' wait form is open.
                        If Not IsNothing(UserDr) AndAlso UserDr("ShowSarPay") = 1 Then
                            If XtraMessageBox.Show("هـل تريد تحديث أسـعـار الوحدات الإضافية للصنف ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.Yes Then
                                ' Use updated Sar price (same as base unit gets) instead of UnitSar
                                Dim updatedSarPrice = OBJ.ToDec(dt1.Rows(0)("UpdatedItemSar"))

                                Dim pendingStatements As New List(Of String)
                                For i As Integer = 0 To dt1.Rows.Count - 1
                                    If IsDBNull(dt1.Rows(i)("UnitSar")) Then dt1.Rows(i)("UnitSar") = 0
                                    If IsDBNull(dt1.Rows(i)("UnitSar")) Then dt1.Rows(i)("UnitSar") = 0
                                    Dim ItemUnitSar = OBJ.ToDec(dt1.Rows(i)("UnitSar"))
                                    Dim ItemUnitKmia = OBJ.ToDec(dt1.Rows(i)("UnitKmia"))
                                    ' Each unit keeps its ratio to the old price: old ItemSar 100,
                                    ' unit price 1200 and new price 125 give 1500. With an old
                                    ' price of 0, quantity × new price is used instead, e.g. 12 ×
                                    ' 125 = 1500.
                                    If ItemCost <> 0 Then
                                        Sar = Math.Round((ItemUnitSar * OBJ.ToDec(updatedSarPrice)) / ItemCost, CInt(Takrib))
                                    Else
                                        Sar = Math.Round(ItemUnitKmia * OBJ.ToDec(updatedSarPrice), CInt(Takrib))
                                    End If
                                    ' Quotes in UnitID are doubled so the N'' literal stays
                                    ' intact.
                                    Dim sql1 As String = "UPDATE TblUnity SET UnitSar=" & Sar & " WHERE ItemID=" & dt1.Rows(i)("ItemID") & " AND UnitID=N'" & dt1.Rows(i)("UnitID").ToString().Replace("'", "''") & "'"
                                    pendingStatements.Add(sql1)
                                Next
                                If Not ExecuteInvoiceDraftTool(Draft, pendingStatements) Then
                                    Try
                                        DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
                                    Catch
                                    End Try
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

                ' ERR is cleared before the loop, and any text left in it is reported here instead
                ' of the success message and the history entry.
                If ERR.Trim <> "" Then
                    FrmVelratoErrorDetails.ShowFailure(
                        "تعذر إكمال تحديث البيانات. أعد فتح المستند للتحقق من النتيجة قبل تكرار العملية.",
                        New InvalidOperationException(ERR), "FrmFatora.BtnSetSarPay_Click",
                        Me, ERR, "")
                Else
                    XtraMessageBox.Show("تم تحديث أسـعـار بيع الأصناف بنجاح ", "التحديث", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Dim Note As String = "تحديث أسـعـار بيع الأصناف " & _
                          "أسعار بيع الأصناف بنسبة [ " & SarPay & " %  و " & SarPayJomla & " % ]  في [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(FatoraID.Text) & " ]  عند الساعة: " & Now & " "
                    SetUserHistory(0, 0, "تحديث أسـعـار بيع الأصناف", Note)
                End If
                Try
                    DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
                Catch
                End Try
                ' The invoice grid is fully refreshed so the changed prices are shown.
                FillGrid("", -1, False, FatoraGridRefreshMode.Full)
            End If
        End If
    End Sub
    ''' <summary>
    ''' OpenInvoiceDraftTool is used only as a gate; the tool is not kept and nothing is written to
    ''' the database, only to FatoraNote.
    ''' </summary>
    Private Sub BtnSetFatoraNote_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnSetFatoraNote.Click
        If OpenInvoiceDraftTool() Is Nothing Then Exit Sub
        Dim ItemName As String = ""
        Dim i, c As Integer
        Dim txt As String
        i = GridView1.RowCount - 1
        For c = 0 To i
            ' Each grid row adds a new line such as "الصنف: name  الكمية: 2  السعر: 15". Quantity
            ' and price use the legacy display text.
            txt = vbCrLf & "الصنف: " & GridView1.GetRowCellDisplayText(c, colItemName) & "  الكمية: " & VelratoNumberDisplayHooks.LegacyCellText(GridView1, c, colFatoraKmia) & "  السعر: " & VelratoNumberDisplayHooks.LegacyCellText(GridView1, c, colCurrSar)
            ItemName = ItemName & txt
        Next
        FatoraNote.Text += ItemName
    End Sub

End Class
