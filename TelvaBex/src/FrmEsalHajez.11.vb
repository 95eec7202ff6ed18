' Code-behind for a receipt form. It prices a booking from a transport-list city, quantity and
' amount, and splits the total into two shares plus a driver portion. Change handlers on the list,
' city, type and price editors cascade-clear the fields below them, and clearing or setting the
' amount recomputes the totals. SkipSetNisba turns all of that off. Other handlers give keyboard
' shortcuts, toggle the review lock, log history entries, and open statement, archive and search
' dialogs. Each of these dialogs reloads the current receipt through EsalID_KeyDown once it
' closes.
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraSplashScreen

Partial Public Class FrmEsalHajez
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Colors the box by the sign of its numeric value: LightCoral when positive, MediumSeaGreen
    ''' when negative, otherwise the local GroubBackColor.
    ''' </summary>
    Private Sub TreeMelsavel_TextChanged(sender As Object, e As EventArgs)
        Dim _txt As TextEdit = TryCast(sender, TextEdit)
        Dim GroubBackColor As Color
        If OBJ.ToDec(_txt.Text) > 0 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(_txt, Color.LightCoral)
        ElseIf OBJ.ToDec(_txt.Text) < 0 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(_txt, Color.MediumSeaGreen)
        Else
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(_txt, GroubBackColor)
        End If
        If OBJ.ToDec(_txt.Text) = 0 Then
            GroubBackColor = _txt.BackColor
        End If
    End Sub

    ''' <summary>
    ''' Plain Enter moves focus instead of being typed, while Shift+Enter falls through to the
    ''' editor. Form type 21 goes to the ma account name and type 22 to the da account name, or to
    ''' Save when that editor is disabled.
    ''' </summary>
    Private Sub EsalNote_KeyPress(sender As Object, e As KeyPressEventArgs) Handles EsalNote.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) AndAlso My.Computer.Keyboard.ShiftKeyDown = False Then
            e.Handled = True
            If FormType_Number = 21 Then
                If TreeName_ma.Enabled Then
                    TreeName_ma.Select()
                Else
                    BtnSave.Select()
                End If
            ElseIf FormType_Number = 22 Then
                If TreeName_da.Enabled Then
                    TreeName_da.Select()
                Else
                    BtnSave.Select()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Puts the caret at the end of the existing text so that anything typed is appended.
    ''' </summary>
    Private Sub EsalNote_Enter(sender As Object, e As EventArgs) Handles EsalNote.Enter
        EsalNote.SelectionStart = EsalNote.Text.Length + 1
    End Sub

    ''' <summary>
    ''' Runs on Shown so the form's controls are ready. Lambdas are passed rather than values, so
    ''' the history panel reads the current sheet type, receipt number and title each time it needs
    ''' them.
    ''' </summary>
    Private Sub AttachDocumentHistory(sender As Object, e As EventArgs) Handles MyBase.Shown
        VelratoDocumentHistory.Attach(Me, PanelControl1,
            Function() DocumentType_Sheet,
            Function() OBJ.ToDec(EsalID.Text),
            Function() LblTitel.Text,
            SilaDocumentHistoryStamps.Receipt,
            EsalID)
    End Sub

    ''' <summary>
    ''' F1 new, F4 next, F5 previous, F10 save, F11 delete, F12 print, Esc close. Handlers are
    ''' called with Nothing arguments, so each must tolerate a null sender and e.
    ''' </summary>
    Private Sub FORM_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F1 Then
            BtnNew_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F4 Then
            BtnNext_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F5 Then
            BtnPrev_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F10 Then
            BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F11 Then
            BtnDelete_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F12 Then
            BtnPrint_MouseDown(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Logs a date-change history entry for a saved receipt (nonzero number) whose date box is not
    ''' blank, each time focus leaves the date editor.
    ''' </summary>
    Private Sub DocumentDate_Leave(sender As Object, e As EventArgs) Handles DocumentDate.Leave
        If OBJ.ToDec(EsalID.Text) <> 0 And DocumentDate.Text.Trim <> "" Then

            Dim EsalDesc As String = "تغيير تاريخ [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(EsalID.Text) & " ]  إلى: [ " & DocumentDate.Text & " ]  عند الساعة: " & Now & " "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text), "تغيير تاريخ إيصال", EsalDesc)
        End If
    End Sub

    ''' <summary>
    ''' Clicking the deleted-status label runs the normal save path.
    ''' </summary>
    Private Sub DeletedDocumentLable_Click(sender As Object, e As EventArgs) Handles DeletedDocumentLable.Click
        BtnSave_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' An unsaved receipt (number 0) has nothing to attach documents to, so the archive is only
    ''' opened for saved ones.
    ''' </summary>
    Private Sub BtnArsheef_Click(sender As Object, e As EventArgs) Handles BtnArsheef.Click
        Dim HajezID As Object = OBJ.ToDec(EsalID.Text)
        If HajezID = 0 Then Exit Sub
        SilaArchiveLauncher.Open(Me, OBJ.ToDec(DocumentType.Text), HajezID, LblTitel.Text, "", False, _
            "إضـافـة مـسـتند | " & LblTitel.Text & " رقم : " & HajezID)
    End Sub

    ''' <summary>
    ''' When UserDr is Nothing there is no permission row and the check is skipped. Otherwise a
    ''' BarTreeHaraka value of 0 blocks the statement.
    ''' </summary>
    Private Sub BtnKashfHesab_da_Click(sender As Object, e As EventArgs) Handles BtnKashfHesab_da.Click
        If Not IsNothing(UserDr) AndAlso UserDr("BarTreeHaraka") = 0 Then
            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim frmT As New FrmTreeHaraka
        frmT.SelectedTreeID = OBJ.ToDec(TreeID_da.Text)
        frmT.SelectedCurrID = OBJ.ToDec(SysCurrID)
        frmT.SelectedCurrName = SysCurrName
        frmT.MinimizeBox = False
        ' Modal, so the dispose and the reload below run only after the statement window closes.
        ' The reload refreshes balances that may have changed there.
        frmT.ShowDialog(Me)
        frmT.Dispose()
        If OBJ.ToDec(EsalID.Text) <> 0 Then EsalID_KeyDown(Nothing, Nothing, False)
    End Sub

    ''' <summary>
    ''' Same flow as the da statement button, but for the ma account.
    ''' </summary>
    Private Sub BtnKashfHesab_ma_Click(sender As Object, e As EventArgs) Handles BtnKashfHesab_ma.Click
        If Not IsNothing(UserDr) AndAlso UserDr("BarTreeHaraka") = 0 Then
            XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Dim frmT As New FrmTreeHaraka
        frmT.SelectedTreeID = OBJ.ToDec(TreeID_ma.Text)
        frmT.SelectedCurrID = OBJ.ToDec(SysCurrID)
        frmT.SelectedCurrName = SysCurrName
        frmT.MinimizeBox = False
        frmT.ShowDialog(Me)
        frmT.Dispose()
        If OBJ.ToDec(EsalID.Text) <> 0 Then EsalID_KeyDown(Nothing, Nothing, False)
    End Sub

    ''' <summary>
    ''' Builds the context for account quick actions from the given id and name editors and the
    ''' system currency. AfterClose reloads the current receipt, as the statement buttons do.
    ''' </summary>
    Private Function HajezQuickActionContext(idEditor As TextEdit, nameEditor As ComboBoxEdit) As SilaAccountQuickActionContext
        Return New SilaAccountQuickActionContext With {
            .TreeID = OBJ.ToDec(idEditor.Text),
            .TreeName = nameEditor.Text.Trim,
            .CurrID = OBJ.ToDec(SysCurrID),
            .CurrName = SysCurrName,
            .Owner = Me,
            .AfterClose = Sub()
                              If OBJ.ToDec(EsalID.Text) <> 0 Then EsalID_KeyDown(Nothing, Nothing, False)
                          End Sub
            }
    End Function

    ''' <summary>
    ''' A right-click on Save toggles the review lock, just like clicking the lock label.
    ''' </summary>
    Private Sub BtnSave_MouseDown(sender As Object, e As MouseEventArgs) Handles BtnSave.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            DonDocumentLable_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Toggles the QaidDon review flag of the linked journal entry: 0 becomes 1 (lock) and 1
    ''' becomes 0 (unlock). Any other stored value leaves the message empty and writes 0.
    ''' </summary>
    Private Sub DonDocumentLable_Click(sender As Object, e As EventArgs) Handles DonDocumentLable.Click
        If Not IsNothing(UserDr) AndAlso Not SilaPermissionEvaluator.CanLockDocument(String.Empty) Then
            XtraMessageBox.Show("عذرًا... لا تملك صلاحية «قفل وفتح» هذا النوع من المستندات.", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' Reads the flag fresh from TblQaidNo instead of trusting the form, so the toggle works
        ' from the stored state.
        Dim QaidDon As Object = OBJ.ToDec(OBJ.GetValue("SELECT QaidDon FROM TblQaidNo WHERE QaidID=" & OBJ.ToDec(QaidID.Text), "QaidDon"))
        Dim DonMesg As String = ""
        Dim QaidDon_Val As Integer = 0
        If QaidDon = 0 Then
            DonMesg = "مـراجـعـة وقفل الحركة"
            QaidDon_Val = 1
        ElseIf QaidDon = 1 Then
            DonMesg = "إلغـاء مـراجـعـة الحركة"
            QaidDon_Val = 0
        End If

        If XtraMessageBox.Show("هـل تريد تأكيد " & DonMesg & " للمستند المعروض ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then Exit Sub

        ' The wait form is best-effort. Any failure to show or close it is swallowed so the update
        ' still runs.
        Try
            SplashScreenManager.ShowDefaultWaitForm()
        Catch ex As Exception
        End Try

        Dim QaidID_val = OBJ.ToDec(QaidID.Text)
        OBJ.SqlCommand("UPDATE TblQaidNo SET QaidDon=" & QaidDon_Val & " WHERE QaidID=" & QaidID_val, False)
        SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text), DonMesg, DonMesg & " [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(EsalID.Text) & " ]   عند الساعة: " & Now & " ")
        ' Reloads the receipt so the lock label and buttons reflect the new flag.
        EsalID_KeyDown(Nothing, Nothing, False)

        Try
            SplashScreenManager.CloseDefaultWaitForm()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clears the form, resets the sheet type to 0 and reruns the load routine, re-initialising the
    ''' form as if newly opened.
    ''' </summary>
    Private Sub LblTitel_DoubleClick(sender As Object, e As EventArgs) Handles LblTitel.DoubleClick
        BtnNew_Click(Nothing, Nothing)
        DocumentType_Sheet = 0
        FrmEsalHajez_Load(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Copies by keeping every entered value but blanking the receipt, document and journal
    ''' numbers. The next save then creates a new receipt, with the buttons re-enabled and the
    ''' status labels hidden.
    ''' </summary>
    Private Sub BtnCopyEsal_Click(sender As Object, e As EventArgs) Handles BtnCopyEsal.Click
        BtnSave.Enabled = True
        BtnDelete.Enabled = True
        DeletedDocumentLable.Visible = False
        DonDocumentLable.Visible = False
        ReturnEsalDocumentLable.Visible = False
        BtnWaithigEsalMesg.Visible = False

        TreeName_da.Select()

        EsalID.Text = ""
        DocumentNo.Text = ""
        QaidID.Text = ""

    End Sub

    ''' <summary>
    ''' Key filter for the amount and quantity boxes. It passes 3, the precision the totals are
    ''' formatted with (n3), and read-only boxes are skipped.
    ''' </summary>
    Private Sub WelvezoNaqlQema_KeyPress(sender As Object, e As KeyPressEventArgs) Handles WelvezoNaqlQema.KeyPress, WelvezoHajezKmia.KeyPress
        Dim txt = TryCast(sender, TextEdit)
        If txt.ReadOnly = False Then
            OBJ.AllowDicemal(txt, e, 3)
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the two shares, the driver portion and the total. Nothing is priced unless the
    ''' amount is nonzero or the type is 1 with a list chosen, so with type 0 and amount 0 every
    ''' output is 0.000.
    ''' </summary>
    Private Sub WelvezoNaqlQema_EditValueChanged(sender As Object, e As EventArgs) Handles WelvezoNaqlQema.EditValueChanged, WelvezoHajezKmia.EditValueChanged, WelvezoAlsefa.EditValueChanged
        If SkipSetNisba = True Then Exit Sub
        Dim NaqabaQema_val As Double = 0, BaladyQema_val As Double = 0, AddiedValue As Double = 0

        If OBJ.ToDec(WelvezoNaqlQema.Text) <> 0 Or (WelvezoHajezType.SelectedIndex = 1 And OBJ.ToDec(WelvezoNaqlListID.Text) <> 0) Then
            ' Type 0 computes the first share as amount × NaqabaNaqelNisba and the second as
            ' quantity × 0.25. For quantity 120 only, a first share whose fraction exceeds .5 is
            ' rounded up to the next whole number.
            If WelvezoHajezType.SelectedIndex = 0 Then
                Dim WelvezoBalady As Double = 0.25
                Dim BaladyAddied As Double = 0.005
                NaqabaQema_val = OBJ.ToDec(WelvezoNaqlQema.Text) * NaqabaNaqelNisba
                BaladyQema_val = OBJ.ToDec(WelvezoHajezKmia.Text) * WelvezoBalady
                If OBJ.ToDec(WelvezoHajezKmia.Text) = 120 AndAlso CDec(NaqabaQema_val - Math.Truncate(NaqabaQema_val)) > 0.5D Then
                    NaqabaQema_val = Math.Truncate(NaqabaQema_val) + 1
                End If

                ' The surcharge is 0.5% of the second share. A nonzero surcharge under 0.5 becomes
                ' 0.5, one over 0.5 becomes 1, and exactly 0.5 stays. Quantity 120 gives 30 + 0.5
                ' = 30.5, 400 gives 100 + 0.5 = 100.5, and 800 gives 200 + 1 = 201.
                AddiedValue = BaladyQema_val * BaladyAddied
                If AddiedValue <> 0 And AddiedValue < 0.5 Then
                    AddiedValue = 0.5
                ElseIf AddiedValue <> 0 And AddiedValue > 0.5 Then
                    AddiedValue = 1
                End If
                BaladyQema_val = BaladyQema_val + AddiedValue

            ElseIf WelvezoHajezType.SelectedIndex = 1 Then
                ' Type 1 with option 0 uses fixed shares of 225 and 100.5, whatever the amount or
                ' quantity.
                If WelvezoAlsefa.SelectedIndex = 0 Then
                    NaqabaQema_val = 225
                    BaladyQema_val = 100.5
                ElseIf WelvezoAlsefa.SelectedIndex = 1 Then
                    ' Type 1 with option 1 uses quantity × 2 with the same 0.5% surcharge. Here
                    ' only values under 1 are bumped (under 0.5 to 0.5, between 0.5 and 1 to 1),
                    ' and larger ones are kept. Quantity 30 gives 60 + 0.5 = 60.5, while 150 gives
                    ' 300 + 1.5 = 301.5.
                    Dim WelvezoArabi As Integer = 2
                    Dim ArabiAddied As Double = 0.005
                    NaqabaQema_val = OBJ.ToDec(WelvezoNaqlQema.Text) * NaqabaNaqelNisba
                    BaladyQema_val = OBJ.ToDec(WelvezoHajezKmia.Text) * WelvezoArabi
                    AddiedValue = BaladyQema_val * ArabiAddied
                    If AddiedValue <> 0 And AddiedValue < 0.5 Then
                        AddiedValue = 0.5
                    ElseIf AddiedValue <> 0 And AddiedValue > 0.5 And AddiedValue < 1 Then
                        AddiedValue = 1
                    End If
                    BaladyQema_val = BaladyQema_val + AddiedValue
                End If
            End If
        End If

        NaqabaQema.Text = OBJ.ToDec(NaqabaQema_val, "n3")
        BaladyQema.Text = OBJ.ToDec(BaladyQema_val, "n3")
        EsalAlQema.Text = OBJ.ToDec(NaqabaQema_val + BaladyQema_val, "n3")

        ' The driver portion is the amount minus the first share, and 0 for fixed pricing. For
        ' amount 100 and a first share of 30 it is 70.000.
        If WelvezoHajezType.SelectedIndex = 1 And WelvezoAlsefa.SelectedIndex = 0 Then
            DriverQema.Text = OBJ.ToDec(0, "n3")
        Else
            DriverQema.Text = OBJ.ToDec(OBJ.ToDec(WelvezoNaqlQema.Text) - NaqabaQema_val, "n3")
        End If
        ' With the driver-cost switch on, the driver portion is added into the receipt total. The
        ' note is cleared afterwards because any price change invalidates it.
        If ChDriverCost.IsOn = True Then
            EsalAlQema.Text = OBJ.ToDec(OBJ.ToDec(EsalAlQema.Text) + OBJ.ToDec(DriverQema.Text), "n3")
        End If

        EsalNote.Text = ""
    End Sub

    ''' <summary>
    ''' Type 0 makes quantity and amount read-only and type 1 makes them editable. Either way every
    ''' downstream field is cleared, and clearing the amount also zeroes the totals through its
    ''' change handler.
    ''' </summary>
    Private Sub WelvezoHajezType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles WelvezoHajezType.SelectedIndexChanged
        If SkipSetNisba = True Then Exit Sub
        If WelvezoHajezType.SelectedIndex = 0 Then
            WelvezoHajezKmia.ReadOnly = True
            WelvezoNaqlQema.ReadOnly = True
            WelvezoHajezKmia.Text = ""
            WelvezoNaqlQema.Text = ""
        ElseIf WelvezoHajezType.SelectedIndex = 1 Then
            WelvezoHajezKmia.ReadOnly = False
            WelvezoNaqlQema.ReadOnly = False
            WelvezoHajezKmia.Text = ""
            WelvezoNaqlQema.Text = ""
        End If

        If SkipSetNisba = True Then Exit Sub
        WelvezoNaqlCityID.Text = ""
        WelvezoNaqlCityName.Text = ""
        WelvezoNaqlQema.Text = ""
        WelvezoNaqlListID.Text = ""
        WelvezoNaqlListName.Text = ""
        WelvezoNaqlListPrice.Text = ""
        WelvezoHajezKmia.Text = ""
        EsalNote.Text = ""
    End Sub

    ''' <summary>
    ''' A new list invalidates the chosen city and its price, amount and quantity.
    ''' </summary>
    Private Sub WelvezoNaqlListID_EditValueChanged(sender As Object, e As EventArgs) Handles WelvezoNaqlListID.EditValueChanged
        If SkipSetNisba = True Then Exit Sub
        WelvezoNaqlCityID.Text = ""
        WelvezoNaqlCityName.Text = ""
        WelvezoNaqlQema.Text = ""
        WelvezoNaqlListPrice.Text = ""
        WelvezoHajezKmia.Text = ""
        EsalNote.Text = ""
    End Sub

    ''' <summary>
    ''' A new city invalidates its amount, price and quantity.
    ''' </summary>
    Private Sub WelvezoNaqlCityID_EditValueChanged(sender As Object, e As EventArgs) Handles WelvezoNaqlCityID.EditValueChanged
        If SkipSetNisba = True Then Exit Sub
        WelvezoNaqlQema.Text = ""
        WelvezoNaqlListPrice.Text = ""
        WelvezoHajezKmia.Text = ""
        EsalNote.Text = ""
    End Sub

    ''' <summary>
    ''' With no list price the amount is typed by hand. For type 1 option 1 the amount is locked to
    ''' quantity × price: quantity 40 at 2.5 gives 100.000. Setting it raises the amount's change
    ''' handler, which recomputes the totals.
    ''' </summary>
    Private Sub WelvezoNaqlListPrice_EditValueChanged(sender As Object, e As EventArgs) Handles WelvezoNaqlListPrice.EditValueChanged, WelvezoHajezKmia.EditValueChanged
        If SkipSetNisba = True Then Exit Sub
        If OBJ.ToDec(WelvezoNaqlListPrice.Text) = 0 Then
            WelvezoNaqlQema.ReadOnly = False
            Exit Sub
        End If
        If WelvezoHajezType.SelectedIndex = 1 And WelvezoAlsefa.SelectedIndex = 1 Then
            WelvezoNaqlQema.ReadOnly = True
            WelvezoNaqlQema.Text = OBJ.ToDec(OBJ.ToDec(WelvezoHajezKmia.Text) * OBJ.ToDec(WelvezoNaqlListPrice.Text), "n3")
        End If
    End Sub

    Private Sub ChDriverCost_Toggled(sender As Object, e As EventArgs) Handles ChDriverCost.Toggled
        If SkipSetNisba = True Then Exit Sub
        WelvezoNaqlQema_EditValueChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The editor's delete button is routed to the Delete-key path, which clears the city.
    ''' Read-only editors open no search.
    ''' </summary>
    Private Sub WelvezoNaqlCity_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles WelvezoNaqlCityName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            WelvezoNaqlCity_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If WelvezoNaqlCityName.ReadOnly Then Exit Sub

        Dim frm As New FrmSearch
        frm.RightToLeft = Me.RightToLeft
        frm.RightToLeftLayout = True
        frm.Text = "الـبـحـث"
        ' The search lists only the cities priced in the currently selected list. It returns the
        ' amount (Col5), the quantity (Col6) and the amount again as a price (Col7).
        Dim SqlQ As String = "SELECT a.WelvezoNaqlCityID AS i, a.WelvezoNaqlCityID AS no, a.WelvezoNaqlCityName AS name, b.WelvezoNaqlQema AS Col5, b.WelvezoHajezKmia AS Col6, b.WelvezoNaqlQema AS Col7 FROM TblWelvezoNaqlCity a " & _
            " JOIN TblWelvezoNaqlListPrice b ON a.WelvezoNaqlCityID=b.WelvezoNaqlCityID WHERE b.WelvezoNaqlListID=" & OBJ.ToDec(WelvezoNaqlListID.Text) & "  "
        frm.Query = SqlQ

        frm.GridView1.Columns.ColumnByName("colName").Caption = "الجهة/ المدينة"
        Try
            frm.ShowDialog()
            ' ReturnedNo 0 means nothing was picked, so the fields keep their values. The Finally
            ' still disposes the dialog.
            If frm.ReturnedNo = 0 Then
                Exit Sub
            End If

            ' The city id is assigned first because its change handler clears the amount, price
            ' and quantity. Setting those afterwards keeps the picked values.
            WelvezoNaqlCityID.Text = frm.ReturnedNo
            WelvezoNaqlCityName.Text = frm.ReturnedName
            WelvezoNaqlQema.Text = frm.ReturnedCol5
            WelvezoHajezKmia.Text = frm.ReturnedCol6
            ' A list price is kept only for type 1 option 1, where it drives the amount
            ' calculation, and is blanked in every other case.
            If WelvezoHajezType.SelectedIndex = 1 Then
                If WelvezoAlsefa.SelectedIndex = 0 Then
                    WelvezoNaqlListPrice.Text = ""
                ElseIf WelvezoAlsefa.SelectedIndex = 1 Then
                    WelvezoNaqlListPrice.Text = frm.ReturnedCol7
                End If
            Else
                WelvezoNaqlListPrice.Text = ""
            End If
        Finally
            frm.Dispose()
        End Try

        ' The driver-cost switch is disabled when the city name contains the one fixed name tested
        ' here.
        If WelvezoNaqlCityName.Text.Trim.Contains("زليتن") Then
            ChDriverCost.Enabled = False
        Else
            ChDriverCost.Enabled = True
        End If

        ' Fixed pricing (type 1, option 0) ignores quantity and amount, so both editors are
        ' disabled. Focus then moves to the quantity box with its text selected.
        If WelvezoHajezType.SelectedIndex = 1 And WelvezoAlsefa.SelectedIndex = 0 Then
            WelvezoHajezKmia.Enabled = False
            WelvezoNaqlQema.Enabled = False
        Else
            WelvezoHajezKmia.Enabled = True
            WelvezoNaqlQema.Enabled = True
        End If
        WelvezoHajezKmia.Select()
        WelvezoHajezKmia.SelectAll()

    End Sub

    ''' <summary>
    ''' Enter on an empty box, Up or Down opens the city search. Back or Delete clears both id and
    ''' name unless the editor is in standard free-typing style.
    ''' </summary>
    Private Sub WelvezoNaqlCity_KeyDown(sender As Object, e As KeyEventArgs) Handles WelvezoNaqlCityName.KeyDown
        If (e.KeyCode = Keys.Enter And WelvezoNaqlCityName.Text.Trim = "") Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            WelvezoNaqlCity_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) Then
            If WelvezoNaqlCityName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                WelvezoNaqlCityID.Text = ""
                WelvezoNaqlCityName.Text = ""
            End If
        End If
    End Sub

End Class
