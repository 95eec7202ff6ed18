' A payment dialog for settling an invoice, which splits the net amount between cash and a card
' account. The discount, percentage, net, cash, card and remaining fields feed each other through
' TextChanged handlers. FormActiveControl records which editor the user last entered. It decides
' which recalculations run and which field the on-screen keypad types into. OK and Escape share
' ValidateSadadEntry, and the caller reads SadadOK and the DialogResult after the dialog closes.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Public Class FrmSadad
    Public Property SadadOK = False
    Public Property HospitalEscapeCancels As Boolean = False
    Public Property CashSearchConditional As String = ""
    Public Property CashSearchClearsQuery As Boolean = False

    ''' <summary>
    ''' The editor last entered through _Enter. It is late-bound, so the keypad code can call Text
    ''' and SelectionStart on it, and when it is empty it falls back to CurrFatoraAlmadfo.
    ''' </summary>
    Dim FormActiveControl = Nothing

    Private Sub FrmSadad_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If IsNothing(FormActiveControl) Then FormActiveControl = CurrFatoraAlmadfo

        ' With no card account chosen, the card amount is zeroed and locked until the account
        ' picker supplies one.
        If OBJ.ToDec(TreeID_Card.Text) = 0 Then
            CurrFatoraAlmadfoCard.Text = "0.000"
            CurrFatoraAlmadfoCard.ReadOnly = True
        Else
            CurrFatoraAlmadfoCard.ReadOnly = False
        End If

        ' The cash account picker appears only when the caller supplies a search condition for it.
        TreeName_Cash.Visible = Not String.IsNullOrWhiteSpace(CashSearchConditional)

        ' A user row whose AllowChangeCardKhazena is zero locks the card account; with no user row
        ' the picker stays enabled.
        If Not IsNothing(UserDr) AndAlso OBJ.ToDec(UserDr("AllowChangeCardKhazena")) = 0 Then
            TreeName_Card.Enabled = False
        Else
            TreeName_Card.Enabled = True
        End If

        If OBJ.ToDec(CurrFatoraAlmadfoCard.Text) <> 0 Then
            CurrFatoraAlmadfoCard.Select()
        Else
            CurrFatoraAlmadfo.Select()
        End If

    End Sub

    ''' <summary>
    ''' Net equals total minus discount. The percentage and the cash amount are recomputed only
    ''' while the discount field is the active one. Together with the matching guard in
    ''' AlkhasmNisba_TextChanged, this stops the two handlers from rewriting each other in a loop.
    ''' </summary>
    Private Sub FatoraAlkhasm_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrFatoraAlkhasm.TextChanged
        If CurrFatoraAlkhasm.Text.Trim = "" Then
            CurrFatoraAlsafy.Text = OBJ.ToDec(CurrFatoraTotal.Text, "n3")
            CurrFatoraAlkhasm.Text = ""
            CurrAlkhasmNisba.Text = ""
        Else
            CurrFatoraAlsafy.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraTotal.Text) - OBJ.ToDec(CurrFatoraAlkhasm.Text), "n3")
            If Not IsNothing(FormActiveControl) AndAlso Convert.ToString(FormActiveControl.name) = CurrFatoraAlkhasm.Name Then
                If OBJ.ToDec(CurrFatoraTotal.Text) > 0 Then
                    CurrAlkhasmNisba.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlkhasm.Text) / OBJ.ToDec(CurrFatoraTotal.Text) * 100, "n2")
                Else
                    CurrAlkhasmNisba.Text = "0.00"
                End If
                ' Cash covers what the card does not, clamped at zero: total 100, discount 15,
                ' card 20 gives net 85.000 and cash 65.000.
                CurrFatoraAlmadfo.Text = OBJ.ToDec(Math.Max((OBJ.ToDec(CurrFatoraAlsafy.Text) - OBJ.ToDec(CurrFatoraAlmadfoCard.Text)), 0D), "n3")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts a typed percentage into a discount amount, but only when the percentage field is
    ''' active: 10 on a total of 250 sets the discount to 25.000.
    ''' </summary>
    Private Sub AlkhasmNisba_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrAlkhasmNisba.TextChanged
        If IsNothing(FormActiveControl) Then FormActiveControl = CurrFatoraAlmadfo
        If Not IsNothing(FormActiveControl) AndAlso Convert.ToString(FormActiveControl.name) = CurrAlkhasmNisba.Name Then
            CurrFatoraAlkhasm.Text = OBJ.ToDec(OBJ.ToDec(CurrAlkhasmNisba.Text) / 100 * OBJ.ToDec(CurrFatoraTotal.Text), "n3")
        End If
    End Sub

    ''' <summary>
    ''' Compares the user's permitted percentage, taken as the text before any "%", with the entered
    ''' percentage. A limit of 100, or no user row, means no restriction: limit "20%" with 25
    ''' entered returns True.
    ''' </summary>
    Private Function DiscountAboveUserLimit() As Boolean
        Dim Nisba As Integer = 100
        If Not IsNothing(UserDr) Then Nisba = OBJ.ToDec(UserDr("CurrAlkhasmNisba").ToString.Split("%"c)(0))
        Return (Nisba <> 100) AndAlso (Nisba < OBJ.ToDec(CurrAlkhasmNisba.Text.Split("%"c)(0)))
    End Function

    ''' <summary>
    ''' Runs when either discount field loses focus. It cancels the discount when it exceeds the
    ''' user's limit or the invoice total.
    ''' </summary>
    Private Sub FatoraAlkhasm_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrFatoraAlkhasm.Leave, CurrAlkhasmNisba.Leave
        If DiscountAboveUserLimit() Then
            XtraMessageBox.Show("عذراً... قيمة الخصم أكبر من القيمة المسموحة لك, تم إلغاء الخصم", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            CurrFatoraAlkhasm.Text = "0.000"
        End If

        If (OBJ.ToDec(CurrFatoraAlkhasm.Text) <> 0) AndAlso (OBJ.ToDec(CurrFatoraAlkhasm.Text) > OBJ.ToDec(CurrFatoraTotal.Text)) Then
            XtraMessageBox.Show("عذراً... قيمة الخصم أكبر من إجمالي الفاتورة, تم إلغاء الخصم", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            CurrFatoraAlkhasm.Text = "0.000"
        End If
    End Sub

    ''' <summary>
    ''' Remaining equals net minus both payments: net 85, cash 60 and card 20 leave 5.000. It reruns
    ''' whenever any of the three changes.
    ''' </summary>
    Private Sub FatoraFatoraAlsafy_Almadfo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrFatoraAlsafy.TextChanged, CurrFatoraAlmadfo.TextChanged, CurrFatoraAlmadfoCard.TextChanged
        CurrFatoraAlbaqy.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlsafy.Text) - (OBJ.ToDec(CurrFatoraAlmadfo.Text) + OBJ.ToDec(CurrFatoraAlmadfoCard.Text)), "n3")
    End Sub

    ''' <summary>
    ''' Entering the discount field clears it, which through its TextChanged handler resets the net
    ''' to the total. The other fields get their whole text selected, so the next keypad digit
    ''' replaces the value.
    ''' </summary>
    Private Sub _Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrFatoraAlmadfo.Enter, CurrAlkhasmNisba.Enter, CurrFatoraAlkhasm.Enter, CurrFatoraAlmadfoCard.Enter
        FormActiveControl = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        Dim txt = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        If txt.Name <> CurrFatoraAlmadfoCard.Name And txt.Name <> CurrFatoraAlmadfo.Name And txt.Name <> CurrAlkhasmNisba.Name Then
            txt.Select()
            txt.Text = ""
        Else
            txt.Select()
            Call txt.SelectAll()
        End If
    End Sub

    ''' <summary>
    ''' Nonzero values are normalised to three decimals. A card amount above the net pulls focus
    ''' back to the card field.
    ''' </summary>
    Private Sub FatoraAlkhasm_FatoraAlmadfo_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrFatoraAlkhasm.Leave, CurrFatoraAlmadfo.Leave, CurrFatoraAlmadfoCard.Leave
        Dim txt = TryCast(sender, DevExpress.XtraEditors.TextEdit)
        If OBJ.ToDec(txt.Text) <> 0 Then txt.Text = OBJ.ToDec(txt.Text, "n3")

        If OBJ.ToDec(CurrFatoraAlmadfoCard.Text) > OBJ.ToDec(CurrFatoraAlsafy.Text) Then
            CurrFatoraAlmadfoCard.Select()
            CurrFatoraAlmadfoCard.SelectAll()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order: negative discount, the user's limit, discount above the total
    ''' or a negative net, negative payments, then overpayment. The first failure warns, focuses the
    ''' offending field and returns False.
    ''' </summary>
    Private Function ValidateSadadEntry() As Boolean
        If OBJ.ToDec(CurrFatoraAlkhasm.Text) < 0 Then
            XtraMessageBox.Show("عذراً... لا يمكن إدخال خصم سالب", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            CurrFatoraAlkhasm.Select()
            Return False
        End If

        If DiscountAboveUserLimit() Then
            XtraMessageBox.Show("عذراً... قيمة الخصم أكبر من القيمة المسموحة لك", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            CurrFatoraAlkhasm.Select()
            Return False
        End If

        If OBJ.ToDec(CurrFatoraAlkhasm.Text) > OBJ.ToDec(CurrFatoraTotal.Text) OrElse
           OBJ.ToDec(CurrFatoraAlsafy.Text) < 0 Then
            XtraMessageBox.Show("عذراً... قيمة الخصم أكبر من إجمالي الفاتورة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            CurrFatoraAlkhasm.Select()
            Return False
        End If

        If OBJ.ToDec(CurrFatoraAlmadfo.Text) < 0 OrElse
           OBJ.ToDec(CurrFatoraAlmadfoCard.Text) < 0 Then
            XtraMessageBox.Show("عذراً... لا يمكن إدخال قيم سداد سالبة", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            If OBJ.ToDec(CurrFatoraAlmadfoCard.Text) < 0 Then
                CurrFatoraAlmadfoCard.Select()
            Else
                CurrFatoraAlmadfo.Select()
            End If
            Return False
        End If

        ' Cash 50 plus card 40 against a net of 85 is rejected as overpayment.
        If OBJ.ToDec(CurrFatoraAlmadfo.Text) + OBJ.ToDec(CurrFatoraAlmadfoCard.Text) > OBJ.ToDec(CurrFatoraAlsafy.Text) Then
            XtraMessageBox.Show("عذراً... المبلغ المدفوع أكبر من الصافي المطلوب", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            CurrFatoraAlmadfo.Select()
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The dialog closes with SadadOK set only after validation passes.
    ''' </summary>
    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOk.Click
        If ValidateSadadEntry() Then
            SadadOK = True
            DialogResult = System.Windows.Forms.DialogResult.OK
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Keypad input goes into FormActiveControl. When the whole text is selected, as _Enter leaves
    ''' it, a digit replaces the text; otherwise the digit is appended to the end regardless of
    ''' caret position.
    ''' </summary>
    Private Sub Btn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn1.Click, Btn7.Click, Btn8.Click, Btn9.Click, Btn4.Click, Btn6.Click, Btn2.Click, Btn3.Click, Btn5.Click, BtnDel.Click, BtnComma.Click, Btn0.Click
        Dim btn As SimpleButton = TryCast(sender, SimpleButton)
        If IsNothing(FormActiveControl) Then FormActiveControl = CurrFatoraAlmadfo
        If btn.Name = BtnDel.Name Then
            ' Delete clears a fully selected field, otherwise it removes the last character.
            If FormActiveControl.SelectionStart = 0 AndAlso FormActiveControl.SelectionLength = FormActiveControl.Text.Length Then
                FormActiveControl.Text = ""
            ElseIf FormActiveControl.Text.Length > 1 Then
                FormActiveControl.Text = FormActiveControl.Text.Substring(0, FormActiveControl.Text.Length - 1)
            Else
                FormActiveControl.Text = ""
            End If
        ElseIf btn.Name = BtnComma.Name Then
            ' The decimal key adds its text only when no "." is present yet; over a full selection
            ' it starts the value as "0.".
            If FormActiveControl.SelectionStart = 0 AndAlso FormActiveControl.SelectionLength = FormActiveControl.Text.Length Then
                If Not FormActiveControl.Text.Contains(".") Then
                    FormActiveControl.Text = "0."
                End If
            Else
                If Not FormActiveControl.Text.Contains(".") Then
                    FormActiveControl.Text &= btn.Text
                End If
            End If
        Else
            If FormActiveControl.SelectionStart = 0 AndAlso FormActiveControl.SelectionLength = FormActiveControl.Text.Length Then
                FormActiveControl.Text = btn.Text
            Else
                FormActiveControl.Text &= btn.Text
            End If
        End If

    End Sub

    ''' <summary>
    ''' Puts whatever the card does not cover into cash. A card amount above the net gives a
    ''' negative cash value, which ValidateSadadEntry then rejects.
    ''' </summary>
    Private Sub BtnPay_Click(sender As Object, e As EventArgs) Handles BtnPay.Click
        CurrFatoraAlmadfo.Text = OBJ.ToDec(OBJ.ToDec(CurrFatoraAlsafy.Text) - OBJ.ToDec(CurrFatoraAlmadfoCard.Text), "n3")
        BtnOk.Select()
    End Sub

    Private Sub FrmSadad_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' When HospitalEscapeCancels is False, Escape closes with SadadOK set to True only
            ' after the entries pass validation.
            If HospitalEscapeCancels Then
                SadadOK = False
                DialogResult = System.Windows.Forms.DialogResult.Cancel
            Else
                If Not ValidateSadadEntry() Then Exit Sub
                SadadOK = True
            End If
            Close()
        End If

    End Sub

    ''' <summary>
    ''' The delete button on the editor is handled as a Delete key press. Any other button opens a
    ''' tree search limited to children of TreeDr("TreeID_Bank").
    ''' </summary>
    Private Sub TreeName_Card_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeName_Card.ButtonClick

        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            TreeName_Card_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If

        Dim frm As New FrmSearchTree
        frm.SQLConditional = "WHERE TreeParentID=" & OBJ.ToDec(TreeDr("TreeID_Bank"))
        frm.ChildOnly = False

        ' When ProgDr's TreeType is 1, results are grouped by tree type.
        If ProgDr("TreeType") = 1 Then
            frm.GridView1.Columns.ColumnByName("colTreeType").GroupIndex = 0
        End If

        frm.ShowDialog()
        ' A selected account unlocks the card amount; cancelling the search changes nothing.
        If frm.TreeID <> Nothing Then
            Me.TreeID_Card.Text = frm.TreeID
            Me.TreeName_Card.Text = frm.TreeName
            CurrFatoraAlmadfoCard.ReadOnly = False
        End If
        frm.Dispose()
    End Sub

    Private Sub TreeName_Card_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName_Card.KeyDown
        ' Because And binds tighter than Or, the picker opens on Enter with an empty name, or on
        ' Up or Down.
        If e.KeyCode = Keys.Enter And Me.TreeName_Card.Text.Trim = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            TreeName_Card_ButtonClick(Nothing, Nothing)
        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' Back or Delete clears the card account and zeroes and locks its amount, but only
            ' when the editor's text style is not Standard.
            If TreeName_Card.Properties.TextEditStyle <> TextEditStyles.Standard Then
                Me.TreeName_Card.Text = ""
                Me.TreeID_Card.Text = ""
                Me.CurrFatoraAlmadfoCard.Text = "0.000"
                CurrFatoraAlmadfoCard.ReadOnly = True
            End If
        End If
    End Sub

    Private Sub TreeName_Card_Click(sender As Object, e As EventArgs) Handles TreeName_Card.Click
        ' A click already handled as a delete-button press is consumed here so that it does not
        ' also open the picker.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeName_Card.Properties.TextEditStyle <> TextEditStyles.Standard Then TreeName_Card_ButtonClick(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Double-clicking the card label or field first makes sure a card account exists, opening the
    ''' picker if needed. It stops if none is chosen and keeps any existing amount, but it moves the
    ''' whole net to the card only when the card amount is zero.
    ''' </summary>
    Private Sub LabelControl7_DoubleClick(sender As Object, e As EventArgs) Handles LabelControl7.DoubleClick, CurrFatoraAlmadfoCard.DoubleClick
        If OBJ.ToDec(TreeID_Card.Text) = 0 Or CurrFatoraAlmadfoCard.ReadOnly Then
            TreeName_Card_ButtonClick(Nothing, Nothing)
            If OBJ.ToDec(TreeID_Card.Text) = 0 Or CurrFatoraAlmadfoCard.ReadOnly Then
                Exit Sub
            End If
        End If

        If OBJ.ToDec(CurrFatoraAlmadfoCard.Text) <> 0 Then
            CurrFatoraAlmadfoCard.SelectAll()
            Exit Sub
        End If

        CurrFatoraAlmadfoCard.Text = CurrFatoraAlsafy.Text
        CurrFatoraAlmadfo.Text = "0.000"
        CurrFatoraAlmadfoCard.Select()
        CurrFatoraAlmadfoCard.SelectAll()
    End Sub

    ''' <summary>
    ''' Double-clicking the cash label or field puts the whole net into cash and zeroes the card.
    ''' </summary>
    Private Sub LabelControl4_DoubleClick(sender As Object, e As EventArgs) Handles LabelControl4.DoubleClick, CurrFatoraAlmadfo.DoubleClick
        CurrFatoraAlmadfo.Text = CurrFatoraAlsafy.Text
        CurrFatoraAlmadfoCard.Text = "0.000"
        CurrFatoraAlmadfo.Select()
        CurrFatoraAlmadfo.SelectAll()
    End Sub

    ''' <summary>
    ''' The cash account search uses the caller's condition. When CashSearchClearsQuery is set, the
    ''' search's SQLQuery is emptied first.
    ''' </summary>
    Private Sub TreeName_Cash_ButtonClick(sender As Object, e As ButtonPressedEventArgs) Handles TreeName_Cash.ButtonClick
        If String.IsNullOrWhiteSpace(CashSearchConditional) Then Exit Sub

        Using frm As New FrmSearchTree()
            If CashSearchClearsQuery Then frm.SQLQuery = ""
            frm.SQLConditional = CashSearchConditional
            frm.ChildOnly = False
            frm.ShowDialog(Me)
            ' Cancelling the search leaves the current cash account unchanged.
            If frm.TreeID = Nothing Then Exit Sub
            Me.TreeID_Cash.Text = frm.TreeID
            Me.TreeName_Cash.Text = frm.TreeName
        End Using
    End Sub

    Private Sub TreeName_Cash_Click(sender As Object, e As EventArgs) Handles TreeName_Cash.Click
        TreeName_Cash_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub TreeName_Cash_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName_Cash.KeyDown
        ' Enter, Up or Down opens the cash account search.
        If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then
            TreeName_Cash_ButtonClick(Nothing, Nothing)
        End If
    End Sub
End Class
