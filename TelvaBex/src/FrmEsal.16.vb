' Handles the currency, amount and navigation events of the receipt form: logging date changes to
' user history, rerunning the save handler from the deleted-document label, opening the archive,
' and choosing or re-rating the receipt currency. Currency work flows from CurrName's button,
' keys, click and right-click into CurrName_ButtonClick or ResolveDocumentCurrencyRate. These
' write CurrSarf, CurrID and the "name - rate" text of CurrName, then CompleteEsalCurrencyChange
' recomputes amounts and balance texts. CurrID changes toggle the extra value column and the
' editor shading. Grid and balance double-clicks copy absolute balances into CurrEsalAlQema after
' a lock check.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmEsal
    Inherits DevExpress.XtraEditors.XtraForm

    ' *************************************** DocumentDate_Leave : بداية - تغيير التاريخ *************************************** '
    Private Sub DocumentDate_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles DocumentDate.Leave
        ' Logs only for a saved receipt (nonzero id) with a non-blank date; Leave fires on every
        ' focus loss, so an entry is written even when the date was not edited.
        If OBJ.ToDec(EsalID.Text) <> 0 And DocumentDate.Text.Trim <> "" Then
            Dim HistoryTitle As String = "تغيير تاريخ [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(EsalID.Text) & " ]  إلى: [ " & DocumentDate.Text & " ]  عند الساعة: " & Now() & " "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text), "تغيير تاريخ إيصال", HistoryTitle)
        End If
    End Sub
    ' *************************************** DocumentDate_Leave : نهاية - تغيير التاريخ *************************************** '

    ' *************************************** DeletedDocumentLable_Click : بداية - استعادة إيصال *************************************** '
    Private Sub DeletedDocumentLable_Click(sender As Object, e As EventArgs) Handles DeletedDocumentLable.Click
        ' Sender and args are passed as Nothing, so BtnSave_Click must not depend on them.
        BtnSave_Click(Nothing, Nothing)
    End Sub
    ' *************************************** DeletedDocumentLable_Click : نهاية - استعادة إيصال *************************************** '
    ' *************************************** BtnArsheef_Click : بداية - تسميع الأرشيف *************************************** '
    Private Sub BtnArsheef_Click(sender As Object, e As EventArgs) Handles BtnArsheef.Click
        Dim DocID = OBJ.ToDec(EsalID.Text)
        ' A receipt with id 0 has no saved record to attach archive documents to.
        If DocID = 0 Then Exit Sub
        SilaArchiveLauncher.Open(Me, OBJ.ToDec(DocumentType.Text), DocID, LblTitel.Text, "", False, "إضـافـة مـسـتند | " & LblTitel.Text & " رقم : " & DocID)
    End Sub
    ' *************************************** BtnArsheef_Click : نهاية - تسميع الأرشيف *************************************** '


    ' *************************************** TreeMelsavel_da_DoubleClick : بداية - كشف الحساب *************************************** '
    Private Sub TreeMelsavel_da_DoubleClick(sender As Object, e As EventArgs) Handles TreeMelsavel_da.DoubleClick, TreeMelsavel_ma.DoubleClick
        ' Serves both balance boxes; the sender cast picks whichever was double-clicked, and
        ' Math.Abs drops the sign, so a balance of -250 becomes 250.
        If VelratoDocumentEditState.BlockIfLocked(Me) Then Exit Sub
        Dim T As TextEdit = TryCast(sender, TextEdit)
        CurrEsalAlQema.Text = Math.Abs(OBJ.ToDec(T.Text))
        CurrEsalAlQema.Select()
        CurrEsalAlQema.SelectAll()
    End Sub
    ' *************************************** TreeMelsavel_da_DoubleClick : نهاية - كشف الحساب *************************************** '

    ' *************************************** EsalAlQema_DoubleClick : بداية - ضرب القيمة *************************************** '
    Private Sub EsalAlQema_DoubleClick(sender As Object, e As EventArgs) Handles EsalAlQema.DoubleClick
        If VelratoDocumentEditState.BlockIfLocked(Me) Then Exit Sub
        ' Skips when there is no foreign amount, or when the receipt is already in the system
        ' currency, whose rate the currency handlers fix at 1.
        If OBJ.ToDec(CurrEsalAlQema.Text) = 0 Or OBJ.ToDec(CurrID.Text) = SysCurrID Then Exit Sub


        ' The prompt starts from the current EsalAlQema value; a Nothing or blank answer cancels
        ' without changes.
        Dim Qema As String = XtraInputBox.Show("الـرجـاء إدخـال القيمة بـ [ " & SysCurrName & " ] ...", "القيمة", OBJ.ToDec(EsalAlQema.Text))
        If IsNothing(Qema) Then Exit Sub
        If Qema.ToString.Trim = "" Then Exit Sub

        Qema = CalcQema(Qema)
        EsalAlQema.Text = OBJ.ToDec(Qema, "n3")
        ' The rate is derived back from the entry, system amount over foreign amount: 1500 / 100
        ' gives 15.0000, replacing the stored rate.
        CurrSarf.Text = OBJ.ToDec(OBJ.ToDec(Qema) / OBJ.ToDec(CurrEsalAlQema.Text), "n4")

        ' Only the trailing " - rate" suffix is replaced; LastIndexOf keeps any " - " that belongs
        ' to the currency name itself.
        If CurrName.Text.Contains(" - ") = True Then
            CurrName.Text = CurrName.Text.Substring(0, CurrName.Text.LastIndexOf(" - ")).Trim & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
        Else
            CurrName.Text = CurrName.Text & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
        End If

        EsalNote.Select()


    End Sub
    ' *************************************** EsalAlQema_DoubleClick : نهاية - ضرب القيمة *************************************** '

    Private Sub CurrName_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles CurrName.ButtonClick

        ' The editor's delete button is routed to the Delete-key path; marking it lets
        ' CurrName_Click, raised by the same press, skip the picker via ConsumeDeleteButtonClick.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            CurrName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If VelratoDocumentEditState.BlockIfLocked(Me) Then Exit Sub

        Dim CurrSarfR = OBJ.ToDec(0)
        Dim CurrText = CurrName.Text.Trim

        ' An editable box picks a new currency from the search dialog; a read-only box keeps
        ' CurrID and only re-resolves its rate.
        If CurrName.ReadOnly = False Then
            Dim frm As New FrmSearch
            frm.Query = "SELECT CurrID AS i, CurrID AS no, CurrName AS name, CurrCost AS Col5, CurrSarf AS Col6 FROM TblCurrency WHERE Del<>1"
            frm.GridView1.Columns.ColumnByName("colName").Caption = "العـمـلــة"
            frm.GridView1.Columns.ColumnByName("colCol5").Visible = True
            frm.GridView1.Columns.ColumnByName("colCol5").Caption = "سعر التكلفة"
            frm.GridView1.Columns.ColumnByName("colCol5").Width = 80
            frm.GridView1.Columns.ColumnByName("colCol6").Visible = True
            frm.GridView1.Columns.ColumnByName("colCol6").Caption = "سعر الصرف"
            frm.GridView1.Columns.ColumnByName("colCol6").Width = 80

            frm.GridView1.Columns.ColumnByName("colCol6").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
            frm.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
            Try


                frm.ShowDialog()

                ' ReturnedNo 0 means the dialog closed without a choice; Finally still disposes
                ' the form.
                If frm.ReturnedNo = 0 Then GoTo Cancel
                ' When the first lookup yields 0, the CurrSarf column is read as the starting
                ' rate.
                CurrSarfR = OBJ.ToDec(OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(frm.ReturnedNo), "CurrCost"))
                If CurrSarfR = 0 Then
                    CurrSarfR = OBJ.ToDec(OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(frm.ReturnedNo), "CurrSarf"))
                End If
                ' The system currency always gets rate 1; other currencies go through
                ' ResolveDocumentCurrencyRate, and a Nothing result aborts before any field
                ' changes.
                If Not IsSystemCurrency(frm.ReturnedNo) Then
                    CurrSarfR = ResolveDocumentCurrencyRate(Me, frm.ReturnedNo, frm.ReturnedName, OBJ.ToDec(CurrSarfR), False)
                    If IsNothing(CurrSarfR) Then GoTo Cancel
                Else
                    CurrSarfR = 1
                End If
                ' The rate is set before CurrName because CurrName_EditValueChanged rebuilds the
                ' suffix from CurrSarf.
                CurrSarf.Text = OBJ.ToDec(CurrSarfR, "n4")
                CurrID.Text = frm.ReturnedNo
                CurrName.Text = frm.ReturnedName & " - " & OBJ.ToDec(CurrSarf.Text, "n4")

            Finally
                frm.Dispose()
            End Try
        Else
            ' The read-only path re-reads the stored rate of the current CurrID and passes True as
            ' the last argument, where the selection path passes False.
            CurrSarfR = OBJ.ToDec(OBJ.GetValue("SELECT CurrSarf FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(CurrID.Text), "CurrSarf"), "n4")
            If Not IsSystemCurrency(CurrID.Text) Then
                CurrSarfR = ResolveDocumentCurrencyRate(Me, CurrID.Text, CurrName.Text, OBJ.ToDec(CurrSarfR), True)
                If IsNothing(CurrSarfR) Then GoTo Cancel
            Else
                CurrSarfR = 1
            End If
            CurrSarf.Text = OBJ.ToDec(CurrSarfR, "n4")
            CurrName.Text = If(CurrName.Text.Contains(" - "), CurrName.Text.Substring(0, CurrName.Text.LastIndexOf(" - ")), CurrName.Text) & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
        End If

        ' Reached only on success; aborted paths jump to Cancel and skip the recompute.
        CompleteEsalCurrencyChange()
        GoTo Go
Cancel:
Go:
    End Sub

    ''' <summary>
    ''' Runs after any currency or rate change: reruns both amount TextChanged handlers so derived
    ''' amounts use the new CurrSarf, refreshes both balance texts, then focuses the foreign amount.
    ''' </summary>
    Private Sub CompleteEsalCurrencyChange()
        CurrEsalAlQema_TextChanged(Nothing, Nothing)
        CurrEsalAlkhasm_TextChanged(Nothing, Nothing)

        If OBJ.ToDec(CurrID.Text) = SysCurrID Then
            TreeMelsavel_ma.Text = ReceiptBranchBalanceText(True)
            TreeMelsavel_da.Text = ReceiptBranchBalanceText(False)
        Else
            TreeMelsavel_ma.Text = ReceiptBranchBalanceText(True)
            TreeMelsavel_da.Text = ReceiptBranchBalanceText(False)
        End If


        CurrEsalAlQema.Select()
        CurrEsalAlQema.SelectAll()
    End Sub

    Private Sub CurrName_MouseUp(sender As Object, e As MouseEventArgs) Handles CurrName.MouseUp
        ' Acts only on a right-click in an enabled box holding a non-system currency.
        If e.Button <> Windows.Forms.MouseButtons.Right Then Exit Sub
        If CurrName.Enabled = False Then Exit Sub
        If OBJ.ToDec(CurrID.Text) = 0 Then Exit Sub
        If IsSystemCurrency(CurrID.Text) Then Exit Sub

        ' A read-only box is handed to the button handler's read-only path instead.
        If CurrName.ReadOnly = True Then
            CurrName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If

        ' The result is nullable; Nothing or an unchanged rate leaves every field as is and skips
        ' a needless recompute.
        Dim LaravRate = ResolveDocumentCurrencyRate(Me, CurrID.Text, CurrName.Text, OBJ.ToDec(CurrSarf.Text), True)
        If LaravRate.HasValue Then
            If OBJ.ToDec(LaravRate.Value) = OBJ.ToDec(CurrSarf.Text) Then Exit Sub
            CurrSarf.Text = OBJ.ToDec(LaravRate.Value, "n4")
            CurrName.Text = If(CurrName.Text.Contains(" - "), CurrName.Text.Substring(0, CurrName.Text.LastIndexOf(" - ")), CurrName.Text) & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
            CompleteEsalCurrencyChange()
        End If
    End Sub

    Private Sub CurrName_KeyDown(sender As Object, e As KeyEventArgs) Handles CurrName.KeyDown
        ' And binds tighter than Or, so the picker opens on Enter with an empty box, or on Up or
        ' Down whatever the text.
        If e.KeyCode = Keys.Enter And CurrName.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            CurrName_ButtonClick(Nothing, Nothing)
            Exit Sub
        End If
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If CurrName.ReadOnly = True Then
                VelratoDocumentEditState.NotifyAttempt(Me)
                Exit Sub
            End If
            ' Outside Standard style, Back/Delete resets instead of editing text: to
            ' Sheet_EsalCurrID with its stored rate, locked read-only, or when that is 0 to the
            ' system currency at rate 1.
            If CurrName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                If Sheet_EsalCurrID <> 0 Then
                    Dim EsalCurrName As String = GetStaticCurrencyName(Sheet_EsalCurrID)
                    CurrSarf.Text = OBJ.ToDec(StoredCurrencyRateOrOne(Sheet_EsalCurrID), "n4")
                    CurrName.Text = EsalCurrName & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
                    CurrID.Text = Sheet_EsalCurrID
                    CurrName.ReadOnly = True
                Else
                    CurrSarf.Text = OBJ.ToDec(1, "n4")
                    CurrName.Text = SysCurrName & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
                    CurrID.Text = SysCurrID
                End If
            End If
        End If


    End Sub

    Private Sub CurrName_Click(sender As Object, e As EventArgs) Handles CurrName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If
        ' Standard style allows free typing, so a click there must not open the picker.
        If CurrName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then Exit Sub
        CurrName_ButtonClick(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Keeps the "name - rate" form on every edit: "X - 12" becomes "X - " plus CurrSarf in n4, and
    ''' text without the separator gets the suffix appended.
    ''' </summary>
    Private Sub CurrName_EditValueChanged(sender As Object, e As EventArgs) Handles CurrName.EditValueChanged
        If CurrName.Text.Contains(" - ") = True Then
            CurrName.Text = CurrName.Text.Substring(0, CurrName.Text.LastIndexOf(" - ")).Trim & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
        Else
            CurrName.Text = CurrName.Text & " - " & OBJ.ToDec(CurrSarf.Text, "n4")
        End If
    End Sub
    Private Sub CurrID_TextChanged(sender As Object, e As EventArgs) Handles CurrID.TextChanged
        ' Shades CurrName dark gray whenever CurrID differs from ProgDr("CurrID"); a match clears
        ' the shading.
        If OBJ.ToDec(CurrID.Text) <> ProgDr("CurrID") Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(CurrName, System.Drawing.Color.DarkGray)
        Else
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(CurrName, Nothing)
        End If
    End Sub
    Private Sub CurrID_EditValueChanged(sender As Object, e As EventArgs) Handles CurrID.EditValueChanged
        ' The 170-wide third header column and GroupDefultCurrQema show only for a set currency
        ' differing from ProgDr("CurrID"); width 0 collapses the column before SyncReceiptRows
        ' runs.
        Dim ExtraVisible = OBJ.ToDec(CurrID.Text) <> 0 AndAlso OBJ.ToDec(CurrID.Text) <> ProgDr("CurrID")
        ReceiptValueHeader.ColumnStyles(2).Width = If(ExtraVisible, 170.0F, 0.0F)
        GroupDefultCurrQema.Visible = ExtraVisible
        SyncReceiptRows()
    End Sub

    Private Sub AttachCurrencyRateTooltip(sender As Object, e As EventArgs) Handles MyBase.Load
        CurrName.ToolTip = "الزر الأيمن لتغيير سعر الصرف"
    End Sub

    Private Sub GridView1_RowStyle(sender As Object, e As RowStyleEventArgs) Handles GridView1.RowStyle
        ' Skips empty grids and negative handles such as group or filter rows.
        If GridView1.RowCount = 0 Or e.RowHandle < 0 Then Exit Sub
        ' Colours by the sign of ReceiptLegacyValue: negative light green, positive light coral,
        ' both at alpha 150; zero sets BackColor2 to BackColor so no gradient shows.
        Dim Gelena As Decimal = VelratoNumberDisplayHooks.ReceiptLegacyValue(GridView1, e.RowHandle, Function(value As Object) CDec(OBJ.ToDec(value)))
        If Gelena < 0 Then
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightGreen)
        ElseIf Gelena > 0 Then
            e.Appearance.BackColor2 = Color.FromArgb(150, Color.LightCoral)
        Else
            e.Appearance.BackColor2 = e.Appearance.BackColor
        End If
    End Sub

    Private Sub GridControl1_DoubleClick(sender As Object, e As EventArgs) Handles GridControl1.DoubleClick
        If VelratoDocumentEditState.BlockIfLocked(Me) Then Exit Sub
        ' Copies only when the row's currency text equals the part of CurrName before the first
        ' "-", so rows in other currencies are ignored.
        If GridView1.GetFocusedRowCellDisplayText(colCurrName) = CurrName.Text.Split("-")(0).Trim Then

            Dim Gelena As Decimal = VelratoNumberDisplayHooks.ReceiptLegacyValue(GridView1, GridView1.FocusedRowHandle, Function(value As Object) CDec(OBJ.ToDec(value)))
            CurrEsalAlQema.Text = Math.Abs(Gelena)
            CurrEsalAlQema.Select()
            CurrEsalAlQema.SelectAll()

        End If
    End Sub


    Private Sub BtnKashfHesab_da_Click(sender As Object, e As EventArgs) Handles BtnKashfHesab_da.Click
        ' A user row with BarTreeHaraka 0 is refused; when UserDr is Nothing the check is skipped.
        If Not IsNothing(UserDr) Then If UserDr("BarTreeHaraka") = 0 Then XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub

        Dim frm As New FrmTreeHaraka
        ' Passes the TreeID_da account, the receipt currency and its name without the rate suffix;
        ' 7777 is passed unchanged as the document type.
        frm.SelectedTreeID = OBJ.ToDec(TreeID_da.Text)
        frm.SelectedCurrID = OBJ.ToDec(CurrID.Text)
        frm.SelectedCurrName = CurrName.Text.Split("-")(0).Trim
        frm.TempGarmetraAmalID = OBJ.ToDec(GarmetraAmalID.Text)
        frm.TempGarmetraAmalDocumentType = 7777
        frm.MinimizeBox = False
        frm.ShowDialog(Me)
        frm.Dispose()
        ' After the modal statement closes, a saved receipt is reloaded through EsalID_KeyDown so
        ' changes made there appear here.
        If OBJ.ToDec(EsalID.Text) <> 0 Then
            EsalID_KeyDown(Nothing, Nothing, False)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the _da handler, but for the TreeID_ma account.
    ''' </summary>
    Private Sub BtnKashfHesab_ma_Click(sender As Object, e As EventArgs) Handles BtnKashfHesab_ma.Click
        If Not IsNothing(UserDr) Then If UserDr("BarTreeHaraka") = 0 Then XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub

        Dim frm As New FrmTreeHaraka
        frm.SelectedTreeID = OBJ.ToDec(TreeID_ma.Text)
        frm.SelectedCurrID = OBJ.ToDec(CurrID.Text)
        frm.SelectedCurrName = CurrName.Text.Split("-")(0).Trim
        frm.TempGarmetraAmalID = OBJ.ToDec(GarmetraAmalID.Text)
        frm.TempGarmetraAmalDocumentType = 7777
        frm.MinimizeBox = False
        frm.ShowDialog(Me)
        frm.Dispose()
        If OBJ.ToDec(EsalID.Text) <> 0 Then
            EsalID_KeyDown(Nothing, Nothing, False)
        End If
    End Sub

End Class
