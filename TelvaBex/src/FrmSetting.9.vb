' Event handlers for a settings form, plus the logic that loads settings for a chosen program
' group. The currency and group fields open a search lookup on Enter over empty text, on Up or
' Down, or on click, and clear on Backspace or Delete. Choosing a group sets _LoadingSettings and
' opens a SaveStatus loading scope, then calls ApplySelectedProgGroupScope. That call loads the
' group's TblProgSetting row, copies the base row, or clears the tabs, and puts back the previous
' group text on cancel or failure. _LoadingSettings stops toggle handlers from forcing other
' switches while values load, and _SettingsLoadFailed records whether the last load failed. Other
' buttons run bulk SQL maintenance on items and invoices, keep two percentage text boxes in step,
' and start or stop performance recording.
Partial Public Class FrmSetting
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Enter opens the lookup only when the text is empty, while Up and Down always open it.
    ''' Backspace and Delete try to clear the currency instead.
    ''' </summary>
    Private Sub CurrName_KeyDown(sender As Object, e As KeyEventArgs) Handles CurrName.KeyDown
        If (e.KeyCode = Keys.Enter And CurrName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            CurrName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' TextEditStyle is an enum used as a Boolean, so this passes for any value other than
            ' its zero member.
            If CurrName.Properties.TextEditStyle Then
                ' The currency is cleared only when neither TblQaid nor TblFatoraHaraka has any
                ' row with a CurrID. TOP(1) keeps each check to a one-row probe, and the second
                ' query runs only when the first finds nothing.
                If Not OBJ.CheckRecordExsist("SELECT TOP(1) CurrID FROM TblQaid") Then
                    If Not OBJ.CheckRecordExsist("SELECT TOP(1) CurrID FROM TblFatoraHaraka") Then
                        CurrName.Text = ""
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub CurrName_Click(sender As Object, e As EventArgs) Handles CurrName.Click
        ' This skips the click raised by the delete button, which GroupName_ButtonClick marks
        ' through MarkDeleteButtonClick, so deleting does not also open the lookup.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If CurrName.Properties.TextEditStyle Then CurrName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub TreeType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TreeType.SelectedIndexChanged
        ' Index 1 forces TreeJardType to index 0 and locks it. Any other index unlocks it but
        ' keeps whatever it had selected.
        If TreeType.SelectedIndex = 1 Then
            TreeJardType.SelectedIndex = 0 : TreeJardType.Enabled = False
        Else : TreeJardType.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Only the file name is stored in BarcodeReaderImagePath. The file itself is copied into the
    ''' rsc folder under the startup path, so the setting can be resolved from there.
    ''' </summary>
    Private Sub BtnSelectImage_Click(sender As Object, e As EventArgs) Handles BtnSelectImage.Click
        Try
            Dim openDlg As New OpenFileDialog With {
            .Filter = "ملفات الصور (*.jpj, *.jpeg, *.jpe, *.jfif, *.png)|*.jpj; *.jpeg; *.jpe; *.jfif; *.png; *.JPG",
            .Title = "إخـتيـار الصـورة"
            } : If openDlg.ShowDialog = DialogResult.Cancel Then Exit Sub
            Dim ImageLocation As String = openDlg.FileName
            ' The last piece after the final backslash is the bare name, so "C:\img\logo.png"
            ' gives "logo.png".
            Dim FileParths() As String = ImageLocation.Split("\")
            BarcodeReaderImagePath.Text = FileParths(FileParths.Length - 1)
            Dim DesPath = Application.StartupPath + "\rsc\" + BarcodeReaderImagePath.Text
            If Not IO.Directory.Exists(Application.StartupPath + "\rsc") Then IO.Directory.CreateDirectory(Application.StartupPath + "\rsc")
            ' Both paths are normalized and compared without regard to case. When the user picked
            ' a file already inside rsc, the copy is skipped, because copying a file onto itself
            ' fails.
            If Not String.Equals(IO.Path.GetFullPath(ImageLocation), IO.Path.GetFullPath(DesPath), StringComparison.OrdinalIgnoreCase) Then
                ' Overwrite is True, so an existing rsc file with the same name is replaced.
                My.Computer.FileSystem.CopyFile(ImageLocation, DesPath, True)
            End If
        Catch ex As Exception
            ' On any failure the stored name is emptied, so the field does not name a file that
            ' may not be in rsc.
            BarcodeReaderImagePath.Text = ""
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmSetting.BtnSelectImage_Click", Me, ex.Message, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub SimpleButton1_Click(sender As Object, e As EventArgs) Handles SimpleButton1.Click
        ' This resets ItemCost on invoice rows to each item's current TblItem cost. It touches
        ' only rows whose DocumentType is a TblSheet SheetID with DocumentType 1.
        If DevExpress.XtraEditors.XtraMessageBox.Show("هـل تريد تأكيد إعادة ترصيد أسعار التكلفة في الفواتير ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Exit Sub
        ' Showing and closing the wait form are each wrapped in an empty Try, so a failure there
        ' never stops the update.
        Try : DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm() : Catch : End Try
        Dim Sql = "UPDATE TblFatoraHaraka SET ItemCost=(SELECT ItemCost FROM TblItem WHERE ItemID=TblFatoraHaraka.ItemID)" +
              " WHERE DocumentType IN (SELECT SheetID FROM TblSheet WHERE DocumentType=1)"
        ' OBJ.SqlCommand returns error text, and an empty string after Trim means success. The
        ' error dialog appears before the wait form is closed.
        ERR = OBJ.SqlCommand(Sql) : If ERR.Trim <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في تعديل أسعار تكلفة الأصناف في الفاتورة" + vbNewLine + ERR.Trim, "FrmSetting.SimpleButton1_Click", Me, MessageBoxIcon.Error)
        Try : DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm() : Catch : End Try
    End Sub

    Private Sub SimpleButton2_Click(sender As Object, e As EventArgs) Handles SimpleButton2.Click
        If DevExpress.XtraEditors.XtraMessageBox.Show("هـل تريد تأكيد إعادة وضع الباركود الإفتراضي للصنف ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Exit Sub
        Try : DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm() : Catch : End Try
        ' This fills DefultItemBarcode only where it is empty or NULL, using a barcode whose
        ' Alhozma is NULL or empty. With no ORDER BY, which barcode wins among several is left to
        ' the database. Items with no matching barcode stay NULL.
        Dim Sql = "UPDATE TblItem SET DefultItemBarcode=(SELECT TOP(1) ItemBarcode FROM TblBarcode WHERE ItemID=TblItem.ItemID AND (Alhozma IS NULL OR Alhozma=''))" +
              " WHERE DefultItemBarcode='' OR DefultItemBarcode IS NULL"
        ERR = OBJ.SqlCommand(Sql)
        If ERR.Trim <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في تعديل أسعار تكلفة الأصناف في الفاتورة" + vbNewLine + ERR.Trim, "FrmSetting.SimpleButton2_Click", Me, MessageBoxIcon.Error)
        Try : DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm() : Catch : End Try
    End Sub

    Private Sub SimpleButton3_Click(sender As Object, e As EventArgs) Handles SimpleButton3.Click
        If DevExpress.XtraEditors.XtraMessageBox.Show("هـل تريد تأكيد إعادة حفظ اسعار البيع للأصناف ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Exit Sub
        Try : DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm() : Catch : End Try
        ' Each unit with UnitDefult=1 takes the ItemSar of its item. Other units keep their own
        ' UnitSar.
        ERR = OBJ.SqlCommand("UPDATE TblUnity SET UnitSar=(SELECT TOP(1) ItemSar FROM TblItem WHERE ItemID=TblUnity.ItemID) WHERE UnitDefult=1")
        If ERR.Trim <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "خطأ في تعديل أسعار تكلفة الأصناف في الفاتورة" + vbNewLine + ERR.Trim, "FrmSetting.SimpleButton3_Click", Me, MessageBoxIcon.Error)
        Try : DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm() : Catch : End Try
    End Sub

    Private Sub SimpleButton4_Click(sender As Object, e As EventArgs) Handles SimpleButton4.Click
        If DevExpress.XtraEditors.XtraMessageBox.Show("هـل تريد تأكيد حذف الأصناف التي رصيدها صفر وليس لديها حركة ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Exit Sub
        Try : DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm() : Catch : End Try
        ' The candidates are items with Del<>1 and ItemMelsavel=0 that appear in no invoice
        ' movement and are not used as a gift. A NULL Del fails the <> test, so it is excluded. If
        ' either subquery yields a NULL, NOT IN matches nothing and no item is selected.
        Dim Sql = "SELECT ItemID FROM TblItem WHERE Del<>1 AND ItemMelsavel=0" +
                  " AND ItemID NOT IN (SELECT ItemID FROM TblFatoraHAraka)" +
                  " AND ItemID NOT IN (SELECT ItemIDGift FROM TblItemGift)"
        Dim DT = OBJ.GetDataTable(Sql)
        Dim FF = OBJ.GetDataTable("SELECT * FROM TblStore") : Dim ItemID As Long = 0
        ' A second prompt shows the exact count. With zero candidates it is skipped and the loop
        ' below does nothing.
        If DT.Rows.Count > 0 Then
            If DevExpress.XtraEditors.XtraMessageBox.Show("هـل تريد تأكيد حذف عدد [ " & DT.Rows.Count & " ] من الأصناف التي ليس لديها حركة ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then
                Try : DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm() : Catch : End Try
                Exit Sub
            End If
        End If
        For I = 0 To DT.Rows.Count - 1
            ' Each item is removed from TblItem, TblUnity and TblBarcode by ItemID in one helper
            ' call, which returns error text.
            ItemID = OBJ.ToDec(DT.Rows(I)("ItemID")) : ERR = OBJ.DeleteRowMultiTable("TblItem", "TblUnity", "TblBarcode", "ItemID", "ItemID", "ItemID", ItemID, ItemID, ItemID, Me)
            ' The loop stops at the first failure. Items deleted before it stay deleted.
            If ERR <> "" Then
                Try : DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm() : Catch : End Try
                FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حذف السجل" + vbNewLine + ERR.Trim, "FrmSetting.SimpleButton4_Click", Me, MessageBoxIcon.Error) : Exit Sub
            End If
        Next : Try : DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm() : Catch : End Try
    End Sub

    Private Sub SystemEdit_Resturant_Toggled(sender As Object, e As EventArgs) Handles SystemEdit_Resturant.Toggled
        ' While settings load, switching the restaurant toggle on must not force the three related
        ' switches on.
        If _LoadingSettings Then Exit Sub
        ' Turning the toggle on sets three switches on. Turning it off leaves them as they are.
        If SystemEdit_Resturant.IsOn Then
            GroupTalabyaPrinter.IsOn = True : StopAutoSelectUnity.IsOn = True : HideFatoraDetails.IsOn = True
        End If
    End Sub

    Private Sub SystemEdit_Welvezo_Toggled(sender As Object, e As EventArgs) Handles SystemEdit_Welvezo.Toggled
        ' Switching on selects SystemType index 4. This handler has no _LoadingSettings check, so
        ' it also acts while values load.
        If SystemEdit_Welvezo.IsOn Then SystemType.SelectedIndex = 4
    End Sub

    Private Sub GroupName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ProgGroupName.ButtonClick
        ' The delete button is marked so that the following Click is ignored, and it is then
        ' treated as a Delete key press.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            GroupName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Dim FF As New FrmSearch
        FF.Query = "SELECT GroupNo AS i, GroupNo AS no, GroupName AS name FROM TblSecurity"
        FF.GridView1.Columns.ColumnByName("colName").Caption = "الـمـجـموعـة"
        FF.ShowDialog()
        ' ReturnedNo 0 means the search closed with no group picked, and nothing changes.
        If FF.ReturnedNo <> 0 Then
            ' The old number and name are kept so ApplySelectedProgGroupScope can put them back on
            ' cancel or failure.
            Dim previousGroupNoText = ProgGroupNo.Text
            Dim previousGroupName = ProgGroupName.Text
            ' The invariant culture turns the number into plain digits, for example 12 becomes
            ' "12".
            Dim selectedGroupNoText = FF.ReturnedNo.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Dim selectedGroupName = FF.ReturnedName

            ' The Finally resets _LoadingSettings even on the early Exit Sub paths. Those paths
            ' also leave the Using block before ShowSettingsScope runs.
            _LoadingSettings = True
            Using SaveStatus.BeginLoading()
                Try
                    RefreshProgSettingColumns()
                    If Not ApplySelectedProgGroupScope(previousGroupNoText, previousGroupName, selectedGroupNoText, selectedGroupName) Then Exit Sub
                    ' A True result is not enough to continue, because the Cancel path also
                    ' returns True after putting back the previous group. The rest of the load
                    ' runs only while _statusSettingsScopePending is set.
                    If Not _statusSettingsScopePending Then Exit Sub
                    If Not LoadMarbleGlobalSettings() Then
                        _SettingsLoadFailed = True
                        DevExpress.XtraEditors.XtraMessageBox.Show(Me, "تعذر تحميل إعدادات الرخام العامة للشركة.", "تحميل الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                    ' These visibility refreshes come after the marble settings load, so they work
                    ' from the newly loaded values.
                    ApplySilaPrivateFeatureVisibility()
                    ApplySilaAiTab()
                    RefreshActivityChoice()
                    RefreshHospitalBootstrapVisibility()
                Finally
                    _LoadingSettings = False
                End Try
            End Using

            ShowSettingsScope(False)
        End If
    End Sub

    ''' <summary>
    ''' ResolveProgSettingID gives a negative value when the read fails, 0 when the group has no
    ''' row, and the row ID otherwise. Each branch either applies values and returns True, or puts
    ''' back the previous group, sets _SettingsLoadFailed and returns False.
    ''' </summary>
    Private Function ApplySelectedProgGroupScope(previousGroupNoText As String, previousGroupName As String, selectedGroupNoText As String, selectedGroupName As String) As Boolean
        Dim selectedGroupNo As Decimal = OBJ.ToDec(selectedGroupNoText)
        Dim SQL As String = BuildProgSettingScopeQuery(selectedGroupNo)
        Dim ProgSettingID As Decimal = ResolveProgSettingID(SQL, False)

        If ProgSettingID < 0 Then
            RestorePreviousProgGroup(previousGroupNoText, previousGroupName)
            _SettingsLoadFailed = True
            DevExpress.XtraEditors.XtraMessageBox.Show("تعذر قراءة إعدادات المجموعة المختارة. أعد المحاولة بعد التحقق من قاعدة البيانات.", "تحميل الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        If ProgSettingID = 0 Then
            Dim choice = DevExpress.XtraEditors.XtraMessageBox.Show("لم يتم تخصيص إعدادات لهذه المجموعة, هل تريد نسخ الإعدادات الأساسية ؟", "رسـالة", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
            If choice = DialogResult.Cancel Then
                RestorePreviousProgGroup(previousGroupNoText, previousGroupName)
                Return True
            ElseIf choice = DialogResult.Yes Then
                ' The base settings are the row whose ProgGroupNo is NULL or 0. Zero or a negative
                ' result counts as failure here, because without a base row there is nothing to
                ' copy.
                Dim MainSettingID = ResolveProgSettingID(" WHERE ISNULL(ProgGroupNo,0)=0", False)
                If MainSettingID <= 0 Then
                    RestorePreviousProgGroup(previousGroupNoText, previousGroupName)
                    _SettingsLoadFailed = True
                    DevExpress.XtraEditors.XtraMessageBox.Show("تعذر قراءة الإعدادات الأساسية العامة لنسخها لهذه المجموعة.", "نسخ الإعدادات الأساسية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

                ' The base values are loaded into the controls, but ProgSettingID stays 0.
                ' RememberSettingsStatusScope is therefore told the group has no row of its own.
                Dim LoadError = LoadProgSettingRowIntoControls(MainSettingID)
                If LoadError <> "" Then
                    RestorePreviousProgGroup(previousGroupNoText, previousGroupName)
                    _SettingsLoadFailed = True
                    DevExpress.XtraEditors.XtraMessageBox.Show(LoadError, "نسخ الإعدادات الأساسية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If

                If Not ApplyLoadedGroupTalabyaPrinter(MainSettingID) Then
                    RestorePreviousProgGroup(previousGroupNoText, previousGroupName)
                    _SettingsLoadFailed = True
                    DevExpress.XtraEditors.XtraMessageBox.Show("تعذر التحقق من قيمة دمـج الأصناف في الإعدادات الأساسية قبل نسخها. أعد المحاولة بعد التحقق من قاعدة البيانات.", "نسخ الإعدادات الأساسية", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                End If
            Else
                ' Answering No clears the five settings tabs. PaperType is saved first so the
                ' clear does not lose it.
                Dim CurrentPaperType = PaperType.SelectedIndex
                For Each ControlPage As Control In {XtraTabPage1, XtraTabPageInvoices, XtraTabPageInventory, XtraTabPageDimensions, XtraTabPageDevices}
                    OBJ.ClearControls(ControlPage, "CLEAR")
                Next

                PaperType.SelectedIndex = CurrentPaperType
                ' A cleared group always starts with GroupTalabyaPrinter off.
                GroupTalabyaPrinter.IsOn = False
            End If
        Else
            Dim LoadError = LoadProgSettingRowIntoControls(ProgSettingID)

            If LoadError <> "" Then
                RestorePreviousProgGroup(previousGroupNoText, previousGroupName)
                _SettingsLoadFailed = True
                DevExpress.XtraEditors.XtraMessageBox.Show(LoadError, "تحميل الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            If Not ApplyLoadedGroupTalabyaPrinter(ProgSettingID) Then
                RestorePreviousProgGroup(previousGroupNoText, previousGroupName)
                _SettingsLoadFailed = True
                DevExpress.XtraEditors.XtraMessageBox.Show("تعذر التحقق من قيمة دمـج الأصناف في إعدادات المجموعة المختارة. أعد المحاولة بعد التحقق من قاعدة البيانات.", "تحميل الإعدادات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        End If

        ' The group fields are changed only after values load successfully. Every failure path
        ' above puts back the previous text instead.
        ProgGroupNo.Text = selectedGroupNoText
        ProgGroupName.Text = selectedGroupName
        _SettingsLoadFailed = False
        ' The second argument is True only when the group already had its own row. A copied or
        ' cleared group passes False.
        RememberSettingsStatusScope(selectedGroupNo, ProgSettingID > 0)
        Return True
    End Function

    ''' <summary>
    ''' Every failure path and the Cancel answer use this to put back the group number and name
    ''' shown before the lookup.
    ''' </summary>
    Private Sub RestorePreviousProgGroup(previousGroupNoText As String, previousGroupName As String)
        ProgGroupNo.Text = previousGroupNoText
        ProgGroupName.Text = previousGroupName
    End Sub

    Private Sub GroupName_KeyDown(sender As Object, e As KeyEventArgs) Handles ProgGroupName.KeyDown
        ' This follows the same key rules as CurrName_KeyDown, but clearing has no record check.
        If (e.KeyCode = Keys.Enter And ProgGroupName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            GroupName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If ProgGroupName.Properties.TextEditStyle Then
                ' Clearing both group fields and rerunning Frm_Setting_Load reloads the form with
                ' no group selected.
                ProgGroupNo.Text = "" : ProgGroupName.Text = "" : Frm_Setting_Load(Nothing, Nothing)
            End If
        End If
    End Sub

    Private Sub GroupName_Click(sender As Object, e As EventArgs) Handles ProgGroupName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If ProgGroupName.Properties.TextEditStyle Then GroupName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub BtnShowUser_Click(sender As Object, e As EventArgs) Handles BtnShowUser.Click
        Dim FF As New FrmSearch
        Dim Sql2 = "(SELECT GroupName FROM TblSecurity WHERE a.GroupNo=GroupNo) AS Col5"
        ' With no group selected, every user is listed. Otherwise only users of that group are
        ' listed. Col5 takes each user's group name through a correlated subquery.
        If OBJ.ToDec(ProgGroupNo.Text) = 0 Then
            FF.Query = "SELECT UserNo AS i, UserNo AS no, UserName AS name, " + Sql2 + " FROM TblUser a"
        Else
            FF.Query = "SELECT UserNo AS i, UserNo AS no, UserName AS name, " + Sql2 + " FROM TblUser a WHERE GroupNo=" & OBJ.ToDec(ProgGroupNo.Text)
        End If
        FF.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الـمـسـتـخـدم"
        FF.GridView1.Columns.ColumnByName("colCol5").Visible = True
        FF.GridView1.Columns.ColumnByName("colCol5").Caption = "اسـم الـمجمـوعة" : FF.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
        FF.Width += 50 : FF.Height += 50 : FF.ShowDialog()
    End Sub

    Private Sub BtnDeleteProg_Click(sender As Object, e As EventArgs) Handles BtnDeleteProg.Click
        ' With group number 0 the handler does nothing, so the base settings row cannot be deleted
        ' here.
        If OBJ.ToDec(ProgGroupNo.Text) = 0 Then Exit Sub
        ' The ChDeleteHaraka permission is checked only when UserDr exists. With no UserDr the
        ' delete goes ahead after the confirmation.
        If Not IsNothing(UserDr) Then
            If UserDr("ChDeleteHaraka") = 0 Then
                DevExpress.XtraEditors.XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
            End If
        End If
        If DevExpress.XtraEditors.XtraMessageBox.Show("هـل تريد تأكيد حذف الـبيانات ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = DialogResult.No Then Exit Sub
        ERR = OBJ.SqlCommand("DELETE FROM TblProgSetting WHERE ProgGroupNo=" & OBJ.ToDec(ProgGroupNo.Text))
        If ERR.Trim <> "" Then FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر تأكيد نتيجة العملية. أعد قراءة السجل قبل إعادة المحاولة.", "لم يتم حذف السجل" + vbNewLine + ERR.Trim, "FrmSetting.BtnDeleteProg_Click", Me, MessageBoxIcon.Error) : Exit Sub
        SetUserHistory(0, 0, "حذف إعدادات المجموعة", "حذف إعدادات المجموعة: [ " & OBJ.ToDec(ProgGroupNo.Text) & "-" & ProgGroupName.Text.Trim & " ]  عند الساعة:  " & Now & "  ")
        ' The form reloads only when the runtime settings refresh reports success. The deletion
        ' and history entry stand either way.
        If RefreshRuntimeProgramSettings() Then Frm_Setting_Load(Nothing, Nothing)
    End Sub

    Private Sub TempCardMasrofNisba_TextChanged(sender As Object, e As EventArgs) Handles TempCardMasrofNisba.TextChanged
        ' The handler returns when the text already holds " %". Writing TT.Text raises TextChanged
        ' again, and this check ends that second call.
        Dim TT = TryCast(sender, DevExpress.XtraEditors.TextEdit) : If TT.Text = "" Or TT.Text.Contains(" %") Then Exit Sub
        ' Text before the first % is kept as a number. For example, "15" becomes "15 %", and
        ' SelectionStart = 4 - 2 = 2 puts the caret after the digits.
        Dim ValX = OBJ.ToDec(TT.Text.Split("%")(0)) : TT.Text = ValX & " %" : TT.SelectionStart = TT.Text.Length - 2
    End Sub

    Private Sub TempCardMasrofNisba_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TempCardMasrofNisba.KeyPress
        ' Each key press goes through OBJ.AllowDicemal before it reaches the box.
        Dim TT = TryCast(sender, DevExpress.XtraEditors.TextEdit) : OBJ.AllowDicemal(TT, e, 3)
    End Sub

    Private Sub TempCardMasrofNisba_Enter(sender As Object, e As EventArgs) Handles TempCardMasrofNisba.Enter
        Dim TT = TryCast(sender, DevExpress.XtraEditors.TextEdit) : TT.SelectAll()
    End Sub

    Private Sub TempCardMasrofNisba_Leave(sender As Object, e As EventArgs) Handles TempCardMasrofNisba.Leave
        ' The formatted text, " %" included, is copied into CardMasrofNisba when focus leaves.
        Dim TT = TryCast(sender, DevExpress.XtraEditors.TextEdit) : CardMasrofNisba.Text = TT.Text
    End Sub

    Private Sub CardMasrofNisba_TextChanged(sender As Object, e As EventArgs) Handles CardMasrofNisba.TextChanged
        ' Loading CardMasrofNisba as "15" sets this box to "15", and its own TextChanged then
        ' shows "15 %". CardMasrofNisba stays "15" until the temporary box loses focus.
        TempCardMasrofNisba.Text = CardMasrofNisba.Text
    End Sub

    Private Sub BtnPerfRecord_Click(sender As Object, e As EventArgs) Handles BtnPerfRecord.Click
        ' The user value goes through OBJ.ToDec, and the screenshot switch decides whether
        ' screenshots are included. The status display is refreshed after both start and stop.
        VelratoWorkspacePerformanceOptions.StartRecording(30, OBJ.ToDec(User), TogglePerfScreenshots.IsOn)
        RefreshPerformanceStatus()
    End Sub

    Private Sub BtnPerfStop_Click(sender As Object, e As EventArgs) Handles BtnPerfStop.Click
        VelratoWorkspacePerformanceOptions.StopRecording()
        RefreshPerformanceStatus()
    End Sub

End Class
