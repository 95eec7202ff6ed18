' Handles the editing events of the currency receipt form, for the `_da` and `_ma` sides of the
' document. The TreeCost boxes each have ButtonClick, KeyDown and Click handlers that call one
' another. ButtonClick opens the FrmTreeCost picker, KeyDown clears the box or reroutes keys to
' ButtonClick, and Click ignores a click already used by the delete button. The project box works
' the same way through SilaDimensionUi. The remaining handlers add keyboard shortcuts, logging of
' date changes and archive access, and double-click conversions between the receipt currency and
' the system currency.
Imports DevExpress.XtraEditors
Partial Public Class FrmCurrencyEsal
    Inherits DevExpress.XtraEditors.XtraForm

#Region "Tree Cost with Add"
    ''' <summary>
    ''' The editor's delete button is turned into a Delete key press, so clearing follows the same
    ''' rules as the keyboard. The sender is marked so that the Click event that follows is consumed
    ''' in TreeCostName_da_Click and does not reopen the picker.
    ''' </summary>
    Private Sub TreeCostName_da_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeCostName_da.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_da_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If TreeCostName_da.ReadOnly Then
            VelratoDocumentEditState.NotifyAttempt(Me)
            Exit Sub
        End If

        Dim Filter = TreeCostName_da.Text.Trim

        ' FrmTreeCost runs as a modal tool window, and its choice is read back through ReturnedNo
        ' and ReturnedName after ShowDialog returns.
        Dim FormRsed = New FrmTreeCost()
        FormRsed.FormBorderStyle = FormBorderStyle.FixedToolWindow

        Try
            FormRsed.ShowDialog()
            ' A ReturnedNo of 0 means no entry was chosen, so both sides keep their values. The
            ' Finally block still disposes the dialog on this early exit.
            If FormRsed.ReturnedNo = 0 Then
                Exit Sub
            Else
                TreeCostID_da.Text = FormRsed.ReturnedNo
                TreeCostName_da.Text = FormRsed.ReturnedName
                ' The same choice is copied to the `_ma` side only when its ID parses to 0. For
                ' example, picking entry 12 with `_ma` empty fills both sides with 12, but an
                ' existing `_ma` ID of 7 is kept.
                If OBJ.ToDec(TreeCostID_ma.Text, Nothing) = 0 Then
                    TreeCostID_ma.Text = FormRsed.ReturnedNo
                    TreeCostName_ma.Text = FormRsed.ReturnedName
                End If
            End If
        Finally
            FormRsed.Dispose()
        End Try
        TreeCostName_da.Text.Trim()
    End Sub
    Private Sub TreeCostName_da_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName_da.KeyDown
        ' In VB, And binds tighter than Or, so this reads as (Enter, an empty box and the
        ' EnterTreeCost setting equal to 1) or Up or Down. The arrow keys open the picker even
        ' when the box already has text.
        If e.KeyCode = Keys.Enter And TreeCostName_da.Text.Trim = "" And ProgDr("EnterTreeCost") = 1 Or
           e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeCostName_da_ButtonClick(Nothing, Nothing)
            Exit Sub
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Backspace or Delete clears both the name and the hidden ID together, so they never
            ' disagree. This happens only when the box is editable and not in Standard text style,
            ' where the keys edit text normally.
            If Not TreeCostName_da.ReadOnly AndAlso TreeCostName_da.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                TreeCostName_da.Text = "" : TreeCostID_da.Text = ""
            End If
        End If
    End Sub
    Private Sub TreeCostName_da_Click(sender As Object, e As EventArgs) Handles TreeCostName_da.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If

        ' A plain click opens the picker only in the non-Standard style. In Standard style the
        ' click just places the caret.
        If TreeCostName_da.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeCostName_da_ButtonClick(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Same delete-button routing as the TreeCost boxes, except that the project box must be both
    ''' editable and enabled.
    ''' </summary>
    Private Sub ProjectName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ProjectName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ProjectName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If ProjectName.ReadOnly OrElse Not ProjectName.Enabled Then
            VelratoDocumentEditState.NotifyAttempt(Me)
            Exit Sub
        End If

        ' The picker is handed the project fields and both TreeCost name/ID pairs, so one choice
        ' can update all of them.
        SilaDimensionUi.PickProjectAndItem(ProjectID, ProjectName, ProjectItemID, TreeCostID_ma, TreeCostName_ma, TreeCostID_da, TreeCostName_da)
    End Sub

    Private Sub ProjectName_KeyDown(sender As Object, e As KeyEventArgs) Handles ProjectName.KeyDown
        If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            ProjectName_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Clearing uses the same editable-and-enabled rule as opening the picker, and resets
            ' the project item ID along with the project.
            If Not ProjectName.ReadOnly AndAlso ProjectName.Enabled Then
                SilaDimensionUi.ClearProject(ProjectID, ProjectName, ProjectItemID)
            End If
        End If
    End Sub

    Private Sub ProjectName_Click(sender As Object, e As EventArgs) Handles ProjectName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If

        ' Unlike the TreeCost boxes, any click that was not consumed as a delete-button click
        ' opens the project picker, whatever the edit style.
        ProjectName_ButtonClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Mirror of TreeCostName_da_ButtonClick for the `_ma` side. A choice here fills `_da` only
    ''' when the `_da` ID parses to 0.
    ''' </summary>
    Private Sub TreeCostName_ma_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles TreeCostName_ma.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeCostName_ma_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        If TreeCostName_ma.ReadOnly Then
            VelratoDocumentEditState.NotifyAttempt(Me)
            Exit Sub
        End If

        Dim Filter = TreeCostName_ma.Text.Trim

        Dim FormRsed = New FrmTreeCost()
        FormRsed.FormBorderStyle = FormBorderStyle.FixedToolWindow

        Try
            FormRsed.ShowDialog()
            If FormRsed.ReturnedNo = 0 Then
                Exit Sub
            Else
                TreeCostID_ma.Text = FormRsed.ReturnedNo
                TreeCostName_ma.Text = FormRsed.ReturnedName
                If OBJ.ToDec(TreeCostID_da.Text, Nothing) = 0 Then
                    TreeCostID_da.Text = FormRsed.ReturnedNo
                    TreeCostName_da.Text = FormRsed.ReturnedName
                End If
            End If
        Finally
            FormRsed.Dispose()
        End Try
        TreeCostName_ma.Text.Trim()
    End Sub
    ''' <summary>
    ''' Same precedence as the `_da` KeyDown: the Enter case needs an empty box and the
    ''' EnterTreeCost setting, while Up and Down always open the picker.
    ''' </summary>
    Private Sub TreeCostName_ma_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeCostName_ma.KeyDown
        If e.KeyCode = Keys.Enter And TreeCostName_ma.Text.Trim = "" And ProgDr("EnterTreeCost") = 1 Or
           e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeCostName_ma_ButtonClick(Nothing, Nothing)
            Exit Sub
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If Not TreeCostName_ma.ReadOnly AndAlso TreeCostName_ma.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
                TreeCostName_ma.Text = "" : TreeCostID_ma.Text = ""
            End If
        End If
    End Sub
    Private Sub TreeCostName_Click(sender As Object, e As EventArgs) Handles TreeCostName_ma.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If

        If TreeCostName_ma.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            TreeCostName_ma_ButtonClick(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Shared by both TreeMelsavel boxes. The sender is cast back to TextEdit so that only the box
    ''' that changed is recoloured: light coral when its value is positive, sea green when negative.
    ''' </summary>
    Private Sub TreeMelsavel_TextChanged(sender As Object, e As EventArgs) Handles TreeMelsavel_da.TextChanged, TreeMelsavel_ma.TextChanged
        Dim TextMelsavel = TryCast(sender, TextEdit)
        Dim OldColor As Color
        If OBJ.ToDec(TextMelsavel.Text, Nothing) > 0 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(TextMelsavel, Color.LightCoral)
        ElseIf OBJ.ToDec(TextMelsavel.Text, Nothing) < 0 Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(TextMelsavel, Color.MediumSeaGreen)
        Else
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(TextMelsavel, OldColor)
        End If
        If OBJ.ToDec(TextMelsavel.Text, Nothing) = 0 Then
            OldColor = TextMelsavel.BackColor
        End If
    End Sub
#End Region
    Private Sub EsalNote_KeyPress(sender As System.Object, e As KeyPressEventArgs) Handles EsalNote.KeyPress
        ' Enter without Shift is swallowed and moves focus along the form. Shift+Enter is left
        ' unhandled so the note control still receives it.
        If e.KeyChar = Microsoft.VisualBasic.ChrW(Keys.Return) Then
            If My.Computer.Keyboard.ShiftKeyDown = False Then
                e.Handled = True
                ' Form type 20 moves to TreeName_Customer. Form type 19 moves to TreeName_da if it
                ' is enabled, otherwise to the save button. Any other type only swallows the key.
                If FormType_Number = 20 Then
                    TreeName_Customer.Select()
                ElseIf FormType_Number = 19 Then
                    If TreeName_da.Enabled = True Then
                        TreeName_da.Select()
                    Else
                        SelectSaveButton()
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub EsalNote_Enter(sender As Object, e As EventArgs) Handles EsalNote.Enter
        ' Puts the caret after the existing note text, so typing on entry appends instead of
        ' replacing.
        EsalNote.SelectionStart = EsalNote.Text.Length + 1
    End Sub
    ''' <summary>
    ''' Function keys are checked first. F10 saves only without Shift, and F12 goes through
    ''' ApproveThenPrint instead of printing directly.
    ''' </summary>
    Private Sub FORM_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F1 Then
            BtnNew_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F4 Then
            BtnNext_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F5 Then
            BtnPrev_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F10 Then
            If e.Shift = False Then BtnSave_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F11 Then
            BtnDelete_Click(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.F12 Then
            ApproveThenPrint()
        ElseIf Not e.Handled AndAlso e.Control AndAlso e.KeyCode = Keys.S AndAlso BtnSave.Visible AndAlso BtnSave.Enabled Then
            BtnSave_Click(BtnSave, EventArgs.Empty)
        ElseIf Not e.Handled AndAlso e.Control AndAlso e.KeyCode = Keys.N AndAlso BtnNew.Visible AndAlso BtnNew.Enabled Then
            BtnNew_Click(BtnNew, EventArgs.Empty)
        ElseIf e.KeyCode = Keys.Escape Then
            ' Escape closes the form only when VelratoEscClose.ShouldClose agrees.
            If VelratoEscClose.ShouldClose(Me) Then
                Me.Close()
            End If
        End If
    End Sub
    Private Sub DocumentDate_Leave(sender As Object, e As EventArgs) Handles DocumentDate.Leave
        ' A date change is logged only for a saved receipt (nonzero EsalID) with a non-blank date.
        ' The message records the title, the number, the new date and the current time.
        If OBJ.ToDec(EsalID.Text, Nothing) <> 0 And DocumentDate.Text.Trim <> "" Then
            Dim ReasonUpdateDocumentDateNewDate = "تغيير تاريخ [ " & LblTitel.Text & " ] رقم: [ " & OBJ.ToDec(EsalID.Text, Nothing) & " ]  إلى: [ " & DocumentDate.Text & " ]  عند الساعة: " & Now & " "
            SetUserHistory(DocumentType_Sheet, OBJ.ToDec(EsalID.Text, Nothing), "تغيير تاريخ إيصال", ReasonUpdateDocumentDateNewDate)
        End If
    End Sub
    Private Sub DeletedDocumentLable_Click(sender As Object, e As EventArgs) Handles DeletedDocumentLable.Click
        ' Clicking the deleted-document label runs the same path as the save button.
        BtnSave_Click(Nothing, Nothing)
    End Sub
    Private Sub BtnArsheef_Click(sender As Object, e As EventArgs) Handles BtnArsheef.Click
        Dim DesNo = OBJ.ToDec(EsalID.Text, Nothing)
        ' The archive needs a saved receipt number, so an unsaved receipt with an ID of 0 does
        ' nothing.
        If DesNo = 0 Then
            Exit Sub
        End If
        SilaArchiveLauncher.Open(
            Me,
            OBJ.ToDec(DocumentType.Text, Nothing),
            DesNo,
            LblTitel.Text,
            "",
            False,
            "إضـافـة مـسـتند | " & LblTitel.Text & " رقم : " & DesNo
        )
    End Sub
    Private Sub TreeMelsavel_da_DoubleClick(sender As Object, e As EventArgs) Handles TreeMelsavel_da.DoubleClick
        ' Each double-click shortcut below first asks BlockIfLocked and stops on a locked
        ' document.
        If VelratoDocumentEditState.BlockIfLocked(Me) Then Exit Sub

        If FormType_Number = 19 Then
            EsalAlQema_da.Text = EsalAlQema_ma.Text
        ElseIf FormType_Number = 20 Then
            ' For form type 20 the business balance is taken as an absolute value, so the amount
            ' field receives a non-negative figure whatever the sign of the balance.
            CurrEsalAlQema_da.Text = Math.Abs(CurrencyReceiptBusinessBalance(False))
        End If
        CurrEsalAlQema_da.Select() : CurrEsalAlQema_da.SelectAll()
    End Sub
    Private Sub TreeMelsavel_ma_DoubleClick(sender As Object, e As EventArgs) Handles TreeMelsavel_ma.DoubleClick
        If VelratoDocumentEditState.BlockIfLocked(Me) Then Exit Sub

        If FormType_Number = 19 Then
            ' For form type 19 the `_ma` amount comes from the absolute business balance. For form
            ' type 20 the `_ma` value is copied from `_da` instead.
            CurrEsalAlQema_ma.Text = Math.Abs(CurrencyReceiptBusinessBalance(True))
        ElseIf FormType_Number = 20 Then
            EsalAlQema_ma.Text = EsalAlQema_da.Text
        End If
        CurrEsalAlQema_ma.Select() : CurrEsalAlQema_ma.SelectAll()
    End Sub
    Private Sub SumCurrCost_DoubleClick(sender As Object, e As EventArgs) Handles SumCurrCost_da.DoubleClick
        If VelratoDocumentEditState.BlockIfLocked(Me) Then Exit Sub

        If CurrCost_da.ReadOnly Then
            VelratoDocumentEditState.NotifyAttempt(Me)
            Exit Sub
        End If

        ' The amount is the divisor below, so it must be nonzero. A receipt already in the system
        ' currency needs no conversion.
        If OBJ.ToDec(CurrEsalAlQema_da.Text, Nothing) <> 0 And OBJ.ToDec(CurrID_da.Text, Nothing) <> SysCurrID Then
            Dim NewQema$ = DevExpress.XtraEditors.XtraInputBox.Show("الـرجـاء إدخـال القيمة بـ [ " & SysCurrName & " ] ...", "القيمة", OBJ.ToDec(SumCurrCost_da.Text, Nothing))

            If IsNothing(NewQema) = False AndAlso NewQema.ToString.Trim <> "" Then
                NewQema = CalcQema(NewQema)
                ' SkipSetCurrSarf is true only while CurrCost_da is written. The Finally block
                ' clears it even if the write throws.
                SkipSetCurrSarf = True
                Try
                    ' The rate is the system-currency value divided by the receipt amount. For
                    ' example, entering 375 against an amount of 100 gives CurrCost_da 3.7500 and
                    ' SumCurrCost_da 375.000.
                    CurrCost_da.Text = OBJ.ToDec(OBJ.ToDec(NewQema, Nothing) / OBJ.ToDec(CurrEsalAlQema_da.Text, Nothing), "n4")
                Finally
                    SkipSetCurrSarf = False
                End Try
                SumCurrCost_da.Text = OBJ.ToDec(NewQema, "n3")
                EsalNote.Select()
            End If
        End If
    End Sub
    Private Sub EsalAlQema_DoubleClick(sender As Object, e As EventArgs) Handles EsalAlQema_da.DoubleClick
        If VelratoDocumentEditState.BlockIfLocked(Me) Then Exit Sub
        ' Returning early on a zero amount keeps the divisions below from dividing by zero. A
        ' receipt in the system currency has nothing to convert.
        If OBJ.ToDec(CurrEsalAlQema_da.Text, Nothing) = 0 Or OBJ.ToDec(CurrID_da.Text, Nothing) = SysCurrID Then
            Exit Sub
        End If

        Dim NewQema As [String] = ""
        ' Form type 19 takes the system-currency value from EsalAlQema_ma without asking. Form
        ' type 20 prompts for it, and stops if the prompt is cancelled or left blank.
        If FormType_Number = 19 Then
            EsalAlQema_da.Text = EsalAlQema_ma.Text
            NewQema = EsalAlQema_ma.Text
        ElseIf FormType_Number = 20 Then
            NewQema = DevExpress.XtraEditors.XtraInputBox.Show("الـرجـاء إدخـال القيمة بـ [ " & SysCurrName & " ] ...", "القيمة", OBJ.ToDec(EsalAlQema_da.Text, Nothing))
            If IsNothing(NewQema) OrElse NewQema.ToString.Trim = "" Then Exit Sub
            NewQema = CalcQema(NewQema)
            EsalAlQema_da.Text = OBJ.ToDec(NewQema, "n3")
        End If
        ' The `_da` exchange rate is the system value divided by the currency amount. For example,
        ' 375 / 100 gives 3.7500.
        CurrSarf_da.Text = OBJ.ToDec(OBJ.ToDec(NewQema, Nothing) / OBJ.ToDec(CurrEsalAlQema_da.Text, Nothing), "n4")
        If FormType_Number = 19 Then
            CurrCost_da.Text = OBJ.ToDec(OBJ.ToDec(NewQema, Nothing) / OBJ.ToDec(CurrEsalAlQema_da.Text, Nothing), "n4")
            SumCurrCost_da.Text = OBJ.ToDec(EsalAlQema_da.Text, "n3")
        ElseIf FormType_Number = 20 Then
            EsalAlQema_ma.Text = EsalAlQema_da.Text
            ' For form type 20 the `_ma` currency amount is derived back from its own rate, and
            ' only when that rate is nonzero. For example, 375 at a rate of 3.75 gives 100.000.
            If OBJ.ToDec(CurrSarf_ma.Text, Nothing) <> 0 Then
                CurrEsalAlQema_ma.Text = OBJ.ToDec(OBJ.ToDec(EsalAlQema_da.Text, Nothing) / OBJ.ToDec(CurrSarf_ma.Text, Nothing), "n3")
            End If
        End If
        ' The currency name is shown as "name - rate". Any earlier rate after the last " - " is
        ' replaced, so "X - 3.7500" becomes "X - 3.7600" rather than gaining a second rate.
        SyncCurrNameRateText(CurrName_da, CurrSarf_da)

        ' Focus moves to the note afterwards so that keyboard entry can continue.
        EsalNote.Select()
    End Sub

End Class
