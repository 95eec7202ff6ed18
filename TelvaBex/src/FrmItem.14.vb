' Handles the price-change controls, keyboard shortcuts, item image and folder actions, grid row
' styling and popup menu, the dialogs launched from the item grid, and backward navigation for the
' item form. The current item is whatever number ItemID.Text holds, and most handlers stop with a
' warning or silently when it converts to zero. Navigation and the inventory action load a record
' by writing an ID into ItemID.Text and then calling ItemID_KeyDown directly. In percentage mode,
' the price buttons read ChangeNisba and fall back to BtnNisbaCalc_Click to fill it when it is
' empty or zero.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors
Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

#Region "ITEMS SAR CHANGE"

    Private Sub AddItemSarNisba_Click(sender As Object, e As EventArgs) Handles AddItemSarNisba.Click
        Dim NisbaSign As String = ""
        ' ChangeType index 0 is the percentage mode, where ChangeNisba shows a trailing "%" that
        ' must be cut off before the number is parsed.
        If ChangeType.SelectedIndex = 0 Then
            NisbaSign = "%"
        End If
        ' When no usable value has been typed, the calculator prompt is run first so that the read
        ' below picks up the percentage it wrote into ChangeNisba.
        If OBJ.ToDec(OBJ.ToDec(ChangeNisba.Text.Split(NisbaSign)(0))) = 0 Then
            BtnNisbaCalc_Click(Nothing, Nothing)
        End If
        ' The box is read again rather than reusing the first read, because BtnNisbaCalc_Click may
        ' have just replaced its text; the "+" tells ItemSarChange to apply the value upward.
        ItemSarChange(OBJ.ToDec(OBJ.ToDec(ChangeNisba.Text.Split(NisbaSign)(0))), "+")
    End Sub

    ''' <summary>
    ''' Mirrors AddItemSarNisba_Click step for step, differing only in passing "-" to ItemSarChange.
    ''' </summary>
    Private Sub MinusItemSarNisba_Click(sender As Object, e As EventArgs) Handles MinusItemSarNisba.Click
        Dim NisbaSign As String = ""
        If ChangeType.SelectedIndex = 0 Then
            NisbaSign = "%"
        End If
        If OBJ.ToDec(OBJ.ToDec(ChangeNisba.Text.Split(NisbaSign)(0))) = 0 Then
            BtnNisbaCalc_Click(Nothing, Nothing)
        End If
        ItemSarChange(OBJ.ToDec(OBJ.ToDec(ChangeNisba.Text.Split(NisbaSign)(0))), "-")
    End Sub

    ''' <summary>
    ''' Works out a percentage from the old and new dollar rates and saves the new rate as the next
    ''' default. Outside mode 0 it does nothing, so a caller that relied on it still reads zero from
    ''' ChangeNisba.
    ''' </summary>
    Private Sub BtnNisbaCalc_Click(sender As Object, e As EventArgs) Handles BtnNisbaCalc.Click
        If ChangeType.SelectedIndex = 0 Then
            Dim CurentSar As Object = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال الـسـعر الحـالي للدولار...", "تغيير أسعار الأصناف", ""))
            ' Cancelling or entering zero or a non-number aborts before anything is changed.
            If CurentSar = 0 Then
                Exit Sub
            End If
            ' The rate saved last time is offered as the default answer for the previous rate.
            Dim OldsarNisba As Object = OBJ.ToDec(OBJ.GetValue("SELECT SarSarf FROM TblProgSetting", "SarSarf"))
            OldsarNisba = OBJ.ToDec(XtraInputBox.Show("الـرجـاء إدخـال الـسـعر السابق للدولار ...", "تغيير أسعار الأصناف", OldsarNisba))
            ' Rejecting zero here also keeps the division below from dividing by zero.
            If OldsarNisba = 0 Then
                Exit Sub
            End If
            ' Relative change of the rate, for example old 500 and current 550 give (550 - 500) /
            ' 500 = 0.1.
            Dim ChangeValue As Decimal = (CurentSar - OldsarNisba) / OldsarNisba
            ' The sign is dropped, so 0.1 is shown as 10.000; whether prices go up or down is
            ' decided only by which button the user presses, not by the direction of the rate
            ' change.
            ChangeNisba.Text = OBJ.ToDec(System.Math.Abs(ChangeValue) * 100, "n3")
            ' Stores the current rate so the next calculation offers it as the previous rate;
            ' ChangeNisba is already filled even if this save fails.
            ERR = OBJ.SqlCommand("UPDATE TblProgSetting SET SarSarf=" & CurentSar & "", False)
            If ERR.Trim <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure(
                    "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.",
                    "خطأ في حفظ سعـر صـرف بيـع الأصناف" & vbCrLf & ERR.Trim,
                    "FrmItem.BtnNisbaCalc_Click", Me, System.Windows.Forms.MessageBoxIcon.Error)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the calculator button only in percentage mode and clears the box in both modes, so a
    ''' value typed for one mode is never applied under the other.
    ''' </summary>
    Private Sub ChangeType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ChangeType.SelectedIndexChanged
        If ChangeType.SelectedIndex = 0 Then
            BtnNisbaCalc.Visible = True
            ChangeNisba.Text = ""
            ChangeNisba.Select()
        Else
            BtnNisbaCalc.Visible = False
            ChangeNisba.Text = ""
            ChangeNisba.Select()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The item-master tab gets first say over every key: a ReturnToItem or SuppressItemCommand
    ''' result consumes the key, so the function-key shortcuts below never fire on that tab.
    ''' </summary>
    Private Sub FrmItem_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Dim styleAction = FrmItemMasterUiLogic.ResolveManagementKeyboardAction(
            XtraTabControlItem.SelectedTabPage Is XtraTabPageItemMaster, e.KeyCode)
        If styleAction = FrmItemMasterKeyboardAction.ReturnToItem Then
            ReturnFromItemMaster()
            e.Handled = True
            e.SuppressKeyPress = True
            Exit Sub
        ElseIf styleAction = FrmItemMasterKeyboardAction.SuppressItemCommand Then
            e.Handled = True
            e.SuppressKeyPress = True
            Exit Sub
        End If

        ' F1 to F12 call the same handlers as their buttons with no sender, and F2 to F6 only
        ' switch tab pages.
        If e.KeyCode = Keys.F1 Then
            BtnNew_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F2 Then
            XtraTabControl1.SelectedTabPage = XtraTabPageUnity
        ElseIf e.KeyCode = Keys.F3 Then
            XtraTabControl1.SelectedTabPage = XtraTabPageBarcode
        ElseIf e.KeyCode = Keys.F4 Then
            XtraTabControl1.SelectedTabPage = XtraTabPageImage
        ElseIf e.KeyCode = Keys.F5 Then
            XtraTabControl1.SelectedTabPage = XtraTabPageSetting
        ElseIf e.KeyCode = Keys.F6 Then
            XtraTabControl1.SelectedTabPage = XtraTabPageGift
        ElseIf e.KeyCode = Keys.F10 Then
            BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F11 Then
            BtnDelete_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F12 Then
            BtnPrint_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Only when the SystemEdit_Gartefen program setting is 1, an empty car model is filled from
    ''' the item name; a model the user already typed is kept.
    ''' </summary>
    Private Sub ItemName_Leave(sender As Object, e As EventArgs) Handles ItemName.Leave
        If ProgDr("SystemEdit_Gartefen") = 1 Then
            If ItemCarModel.Text.Trim = "" Then
                ItemCarModel.Text = ItemName.Text.Trim
            End If
        End If
    End Sub

    Private Sub ItemBarcode_Enter(sender As Object, e As EventArgs) Handles ItemBarcode.Enter
        ' Records the two-letter ISO code of the keyboard layout active when the barcode box gains
        ' focus.
        UserDefultLanguage = System.Windows.Forms.InputLanguage.CurrentInputLanguage.Culture.TwoLetterISOLanguageName
    End Sub

    Private Sub GridView5_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles GridView5.RowStyle
        ' Negative handles belong to group or special rows, which have no store cell to test.
        If GridView5.RowCount = 0 Or e.RowHandle < 0 Then Exit Sub
        ' Styling is applied when no user row is loaded, or when the user's BarItem permission is
        ' non-zero.
        If IsNothing(UserDr) = True OrElse UserDr("BarItem") <> 0 Then
            If OBJ.ToDec(GridView5.GetRowCellDisplayText(e.RowHandle, colStoreID)) = 0 Then
                ' Rows whose store ID shows as zero get a semi-transparent light-blue second
                ' gradient color (alpha 150 of 255).
                e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightBlue)
            Else
                ' Copying the first color into the second removes the gradient, so a recycled
                ' appearance does not keep the highlight.
                e.Appearance.BackColor2 = e.Appearance.BackColor
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds and opens a per-item folder named ITEMS\&lt;ItemID&gt; beside the database's DATA
    ''' folder, creating it on first use.
    ''' </summary>
    Private Sub BtnOpenItemFolder_Click(sender As Object, e As EventArgs) Handles BtnItemFolder.Click
        Try
            If OBJ.ToDec(ItemID.Text) = 0 Then
                XtraMessageBox.Show("يجب اختيار اسم الصـنـف اولا", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            Dim SQLconStr As String = ""
            If SharingPath = "" Then
                ' Without a sharing path, the server is asked for the physical path of its
                ' database file.
                SQLconStr = OBJ.GetValue("SELECT physical_name FROM sys.database_files", "physical_name")
            Else
                SQLconStr = CStr(SharingPath)
                ' A sharing path is expected to point at the DATA folder, so that folder is removed to
                ' reach its parent.
                SQLconStr = VelratoServiceConnectionConfig.WithoutDataFolder(SQLconStr)
            End If
            ' A server-side path that does not exist on this machine is turned into an
            ' administrative-share UNC path, for example C:\SQL\DATA\Shop.mdf on server SRV
            ' becomes \\SRV\C\SQL\DATA\Shop.mdf.
            If Not IO.File.Exists(SQLconStr) Then
                If SharingPath = "" Then
                    SQLconStr = "\\" & ServerName & "\" & SQLconStr
                    SQLconStr = SQLconStr.Replace(":", "")
                Else
                    SharingPath.ToString()
                End If
            End If
            ' Cutting off "\DATA\<DataBaseName>.mdf" leaves the folder above DATA; if the path
            ' does not end that way, the whole string is kept and ITEMS is created under it.
            Dim BDName As String = SQLconStr.Replace("\DATA\" & DataBaseName & ".mdf", "")
            Dim PicFolder As String = BDName & "\ITEMS"
            Dim PicItemFolder = PicFolder & "\" & OBJ.ToDec(ItemID.Text)
            If Not IO.Directory.Exists(PicFolder) Then
                IO.Directory.CreateDirectory(PicFolder)
            End If
            If Not IO.Directory.Exists(PicItemFolder) Then
                IO.Directory.CreateDirectory(PicItemFolder)
            End If
            Dim Process As New Process()
            ' Passing a directory to Process.Start opens it in the Windows shell.
            Process.Start(PicItemFolder, "")
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.BtnOpenItemFolder_Click", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the document archive for the current item, with the item name appended to the window
    ''' caption; nothing happens when no item is loaded.
    ''' </summary>
    Private Sub BtnArsheef_Click(sender As Object, e As EventArgs) Handles BtnArsheef.Click
        Dim ArsheefItemID As Object = OBJ.ToDec(ItemID.Text)
        If ArsheefItemID = 0 Then
            Exit Sub
        End If
        SilaArchiveLauncher.Open(
            Me, OBJ.ToDec(88888888), ArsheefItemID, "بيانات صنـف", "item", False, "إضـافـة مـسـتند | " & ItemName.Text)
    End Sub

#Region "ImageItem"
    Private Sub BtnSaveImage_Click(sender As Object, e As EventArgs) Handles BtnSaveImage.Click
        ' AllowItemChildMutation decides first whether the item may be changed; False is the flag
        ' used for saving and True the one used for deleting.
        If Not AllowItemChildMutation(False) Then Exit Sub

        If Not IsNothing(ItemImage.Image) Then
            If OBJ.ToDec(ItemID.Text) = 0 Then
                XtraMessageBox.Show("يجب اختيار اسم الصـنـف اولا", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            Try
                ' The item ID goes into the text as a number from ToDec, while the image bytes are
                ' sent as the @ItemImage parameter.
                Dim str As String = "UPDATE TblItem SET ItemImage=@ItemImage WHERE ItemID=" & OBJ.ToDec(ItemID.Text)
                Dim sqlc As New SqlClient.SqlCommand(str, OBJ.SQLconn)
                sqlc.Parameters.Add(New SqlClient.SqlParameter("@ItemImage", OBJ.EncyrptImge(ItemImage)))
                sqlc.ExecuteNonQuery()
                ' Invalidating the cached thumbnail after the write keeps lists from showing the
                ' previous picture.
                VelratoItemImageThumbnailCache.Invalidate(OBJ.ToDec(ItemID.Text))
                SetUserHistory(0, 0, "إضافة صورة صنف", "إضافة صورة للصنف [ " & OBJ.ToDec(ItemID.Text) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " ")
                XtraMessageBox.Show("تم حفظ الصورة للصنف [ " & OBJ.ToDec(ItemID.Text) & " - " & ItemName.Text.Trim & " ] بنجاح ", "الـحـفـظ", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.BtnSaveImage_Click", Me, ex.Message, MessageBoxIcon.Warning, "")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Clears the stored image after a confirmation whose default button is No, so pressing Enter
    ''' cancels.
    ''' </summary>
    Private Sub BtnDeleteImage_Click(sender As Object, e As EventArgs) Handles BtnDeleteImage.Click
        If Not AllowItemChildMutation(True) Then Exit Sub

        Try
            If IsNothing(ItemImage.Image) Then
                Exit Sub
            End If
            If OBJ.ToDec(ItemID.Text) = 0 Then
                XtraMessageBox.Show("يجب اختيار اسم الصـنـف اولا", "الـحـذف", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            Dim MsgResult = XtraMessageBox.Show("هل تريد تأكـيـد الـحـذف السجل ؟", "تأكيد الـحـذف", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
            If MsgResult = Windows.Forms.DialogResult.No Then Exit Sub
            ERR = OBJ.SqlCommand("UPDATE TblItem SET ItemImage=NULL WHERE ItemID=" & OBJ.ToDec(ItemID.Text), False)
            If ERR <> "" Then
                FrmVelratoErrorDetails.ShowOpaqueFailure(
                    "تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", ERR,
                    "FrmItem.BtnDeleteImage_Click", Me, System.Windows.Forms.MessageBoxIcon.Warning)
            Else
                ' The picture and cached thumbnail are cleared only when the update reported no
                ' error, so the form keeps matching the database.
                ItemImage.Image = Nothing
                VelratoItemImageThumbnailCache.Invalidate(OBJ.ToDec(ItemID.Text))
            End If
            ' The history entry is written whether or not the update reported an error.
            SetUserHistory(0, 0, "حذف صورة صنف", "حذف صورة الصنف [ " & OBJ.ToDec(ItemID.Text) & " - " & ItemName.Text.Trim & " ]  عند الساعة: " & Now & " ")
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.BtnDeleteImage_Click", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

#End Region

#Region " GRID ITEMS"
    ''' <summary>
    ''' Only right-clicks on a data row replace the grid menu with PopupMenu1 at the cursor; other
    ''' areas keep the default handling.
    ''' </summary>
    Private Sub gridView1_PopupMenuShowing(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles GridView1.PopupMenuShowing
        If e.HitInfo.InRow Then
            PopupMenu1.ShowPopup(Control.MousePosition)
        End If
    End Sub

#End Region

#Region "ItemHaraka"

    Private Sub BarMakhzonHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarMakhzonHaraka.ItemClick
        Try
            ' Permission is checked only when a user row exists; with no user loaded the action is
            ' allowed.
            If Not IsNothing(UserDr) Then
                If UserDr("BarMakhzonHaraka") = 0 Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If
            ' The item comes from the grid's focused row, not from the edit fields, so it can
            ' differ from the record being edited.
            Dim ItemID = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID))
            Dim ItemName As String = GridView1.GetFocusedRowCellDisplayText(colItemName)
            If ItemID = 0 Then Exit Sub
            Dim FrmMakhzonHaraka As New FrmMakhzonHaraka
            FrmMakhzonHaraka.SelectedItemID = ItemID
            FrmMakhzonHaraka.SelectedItemName = ItemName
            FrmMakhzonHaraka.MinimizeBox = False
            FrmMakhzonHaraka.ShowDialog()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.BarMakhzonHaraka_ItemClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

    ''' <summary>
    ''' Same permission check and focused-row lookup as BarMakhzonHaraka_ItemClick, opening
    ''' FrmItemHaraka instead.
    ''' </summary>
    Private Sub BarItemHaraka_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarItemHaraka.ItemClick
        Try
            If Not IsNothing(UserDr) Then
                If UserDr("BarItemHaraka") = 0 Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If
            Dim ItemID = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID))
            Dim ItemName As String = GridView1.GetFocusedRowCellDisplayText(colItemName)
            If ItemID = 0 Then Exit Sub
            Dim FrmItemHaraka As New FrmItemHaraka
            FrmItemHaraka.SelectedItemID = ItemID
            FrmItemHaraka.SelectedItemName = ItemName
            FrmItemHaraka.MinimizeBox = False
            FrmItemHaraka.ShowDialog()
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.BarItemHaraka_ItemClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub

#End Region

#Region "ItemJard"

    ''' <summary>
    ''' Loads the focused grid item into the editor on the store tab, opens FrmItemJard modally for
    ''' it, then refreshes the store grid.
    ''' </summary>
    Private Sub BarItemJard_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarItemJard.ItemClick
        Try
            If Not IsNothing(UserDr) Then
                If UserDr("BarItemJard") = 0 Then
                    XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            End If
            Dim ItemID = OBJ.ToDec(GridView1.GetFocusedRowCellValue(colItemID))
            If ItemID = 0 Then Exit Sub
            XtraTabControl1.SelectedTabPage = XtraTabPageStore
            ' Setting the ID and calling ItemID_KeyDown directly loads the record the same way a
            ' key press in the ID box would.
            Me.ItemID.Text = ItemID
            ItemID_KeyDown(Nothing, Nothing)
            Dim FrmItemJard As New FrmItemJard
            FrmItemJard.FormType_Number = 7
            FrmItemJard.TblFatoraNo = "TblFatoraJardNo"
            FrmItemJard.SelectedItemID = ItemID
            FrmItemJard.MinimizeBox = False
            FrmItemJard.ShowDialog()
            ' Runs only after the modal dialog closes, so the refresh sees the changes made there;
            ' the refresh is started without waiting for it to finish.
            RunItemRefreshWithoutWaiting(FillStore(""))
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.BarItemJard_ItemClick", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Moves to the nearest earlier item that is not deleted and passes SilaItemMasterQueryHelper's
    ''' standard filter.
    ''' </summary>
    Private Sub BtnPrev_Click(sender As Object, e As EventArgs) Handles BtnPrev.Click
        Try
            Dim ItemFilter As String = SilaItemMasterQueryHelper.StandardItemFilter(OBJ.SQLconn.ConnectionString, "TblItem")
            Dim ItemIDPrev As Integer = 0
            ' With no current item the newest item is opened; otherwise, with current item 120 and
            ' items 100 and 115, descending order puts 115 first.
            If OBJ.ToDec(ItemID.Text) = 0 Then
                ItemIDPrev = OBJ.ToDec(OBJ.GetValue("SELECT TOP(1) ItemID FROM TblItem WHERE Del<>1 " & ItemFilter & " ORDER BY ItemID DESC", "ItemID"))
            Else
                Dim SqlStr As String = "SELECT ItemID FROM TblItem WHERE ItemID<" & OBJ.ToDec(ItemID.Text) & " AND Del<>1 " & ItemFilter & " ORDER BY ItemID DESC"
                ItemIDPrev = OBJ.ToDec(OBJ.GetValue(SqlStr, "ItemID"))
            End If
            ' Zero means no earlier item exists, so the form stays on the current record.
            If ItemIDPrev = 0 Then Exit Sub
            ' The button is disabled while the record loads so repeated clicks cannot start
            ' overlapping loads.
            BtnPrev.Enabled = False
            Me.ItemID.Text = ItemIDPrev
            ItemID_KeyDown(Nothing, Nothing)
            BtnPrev.Enabled = True
        Catch ex As Exception
            ' The button is enabled again here as well, because a failed load would otherwise
            ' leave it disabled.
            BtnPrev.Enabled = True
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmItem.BtnPrev_Click", Me, ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

End Class
