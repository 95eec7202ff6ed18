' Drives the "_ma" side of the currency form: choosing a currency, showing its rate inside the
' combo text as "name - rate", and keeping the local amount, cost price and total cost in step
' with the foreign amount typed in CurrEsalAlQema_ma. Nearly every step branches on
' FormType_Number, where 19 derives the local amount from amount × rate and 20 copies it from
' EsalAlQema_da and works the rate back from it. A currency pick runs through rate prefill, then
' cost, then a forced rerun of the amount TextChanged handler, then the balance text. The shared
' flag SkipSetCurrSarf, while True, silences the amount and cost TextChanged handlers so a value
' written directly is not recomputed over.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports System.Windows.Forms

Partial Public Class FrmCurrencyEsal
    Inherits DevExpress.XtraEditors.XtraForm

    ' ____________________________________ SkipSetCurrSarf ____________________________________

    ' ____________________________________ Sheet_EsalCurrID ____________________________________

    ' ____________________________________ CurrName_ma_ButtonClick ____________________________________
    Private Sub CurrName_ma_ButtonClick(ByVal sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles CurrName_ma.ButtonClick
        ' The combo's delete button is rerouted to the Delete-key path in KeyDown, and the click
        ' is marked so that CurrName_ma_Click, which fires next, swallows it instead of opening
        ' the picker.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            CurrName_ma_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        If VelratoDocumentEditState.BlockIfLocked(Me) Then Exit Sub

        ' Stays 0 unless the prefill call below returns a value, and it only feeds the cost for
        ' type 19.
        Dim CurrCost_da As Object = OBJ.ToDec(0)

        Dim IsRead As Boolean
        IsRead = CurrName_ma.ReadOnly
        ' When editable, a search dialog lists currencies whose Del is not 1. When read-only,
        ' meaning the currency is locked, only the rate and cost for the current CurrID_ma are
        ' refreshed.
        If IsRead = False Then
            Dim FRM As New FrmSearch
            FRM.Query = "SELECT CurrID AS i, CurrID AS no, CurrName AS name, CurrCost AS Col5, CurrSarf AS Col6 FROM TblCurrency WHERE Del<>1"
            FRM.GridView1.Columns.ColumnByName("colName").Caption = "العـمـلــة"
            FRM.GridView1.Columns.ColumnByName("colCol5").Visible = True
            FRM.GridView1.Columns.ColumnByName("colCol5").Caption = "سعر التكلفة"
            FRM.GridView1.Columns.ColumnByName("colCol5").Width = 80
            FRM.GridView1.Columns.ColumnByName("colCol6").Visible = True
            FRM.GridView1.Columns.ColumnByName("colCol6").Caption = "سعر الصرف"
            FRM.GridView1.Columns.ColumnByName("colCol6").Width = 80
            FRM.GridView1.Columns.ColumnByName("colCol6").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
            FRM.GridView1.Columns.ColumnByName("colCol5").Fixed = DevExpress.XtraGrid.Columns.FixedStyle.Right
            Try
                FRM.ShowDialog()
                ' A ReturnedNo of 0 means nothing was picked. Focus returns to the amount and the
                ' recompute and balance steps at the end are skipped.
                If FRM.ReturnedNo = 0 Then
                    CurrEsalAlQema_ma.Select()
                    CurrEsalAlQema_ma.SelectAll()
                    Exit Sub
                End If
                ' ApplyCurrencyRatePrefill writes the rate into CurrSarf_ma and returns the cost
                ' value that type 19 uses next.
                CurrCost_da = ApplyCurrencyRatePrefill(FRM.ReturnedNo, CurrSarf_ma)

                ' Type 20 reads the stored CurrCost from TblCurrency, while type 19 takes the
                ' prefill result. Any other form type leaves CurrCost_ma unchanged.
                If FormType_Number = 20 Then
                    CurrCost_ma.Text = OBJ.ToDec(OBJ.GetValue("SELECT CurrCost FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(FRM.ReturnedNo), "CurrCost"), "n4")

                ElseIf FormType_Number = 19 Then
                    CurrCost_ma.Text = OBJ.ToDec(CurrCost_da, "n4")

                End If

                CurrID_ma.Text = FRM.ReturnedNo
                ' The rate is appended to the name, for example "X - 3.7500". The amount handler
                ' splits on "-" and uses the first part as the currency name.
                CurrName_ma.Text = FRM.ReturnedName & " - " & OBJ.ToDec(CurrSarf_ma.Text, "n4")
            Finally
                FRM.Dispose()
            End Try
        Else
            CurrCost_da = ApplyCurrencyRatePrefill(CurrID_ma.Text, CurrSarf_ma)
            If FormType_Number = 20 Then
                CurrCost_ma.Text = OBJ.ToDec(OBJ.GetValue("SELECT CurrCost FROM TblCurrency WHERE CurrID=" & OBJ.ToDec(CurrID_ma.Text), "CurrCost"), "n4")

            ElseIf FormType_Number = 19 Then
                CurrCost_ma.Text = OBJ.ToDec(CurrCost_da, "n4")

            End If

            SyncCurrNameRateText(CurrName_ma, CurrSarf_ma)
        End If
        ' Reruns the amount recompute directly so the local amount and total cost reflect the
        ' newly applied rate.
        CurrEsalAlQema_ma_TextChanged(Nothing, Nothing)

        If FormType_Number = 20 Then
            TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
            TreeMelsavel_ma.Text = CurrencyBranchBalanceText()

        ElseIf FormType_Number = 19 Then
            TreeMelsavel_ma.Text = CurrencyBranchBalanceText()
            TreeMelsavel_ma.Text = CurrencyBranchBalanceText()

        End If

        SelectAmountAfterCurrencyPick(CurrEsalAlQema_ma, CurrSarf_ma)
    End Sub

    ' ____________________________________ CurrName_ma_KeyDown ____________________________________
    Private Sub CurrName_ma_KeyDown(ByVal sender As Object, e As KeyEventArgs) Handles CurrName_ma.KeyDown
        ' Enter, Up and Down open the picker just as a click would.
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            CurrName_ma_ButtonClick(Nothing, Nothing)

        ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then

            ' A locked combo cannot be cleared; NotifyAttempt reports the blocked edit.
            If CurrName_ma.ReadOnly Then
                VelratoDocumentEditState.NotifyAttempt(Me)
                Exit Sub
            End If
            If CurrName_ma.Properties.TextEditStyle <> TextEditStyles.Standard Then
                ' With a sheet currency set, the combo resets to that currency at its stored rate,
                ' or 1, and is locked. Otherwise it falls back to the system currency at rate 1
                ' and stays editable.
                If Sheet_EsalCurrID <> 0 Then
                    Dim CurrName_da As String
                    CurrName_da = OBJ.GetValue("SELECT CurrName FROM TblCurrency WHERE CurrID=" & Sheet_EsalCurrID, "CurrName")
                    CurrSarf_ma.Text = OBJ.ToDec(StoredCurrencyRateOrOne(Sheet_EsalCurrID), "n4")
                    CurrName_ma.Text = CurrName_da & " - " & OBJ.ToDec(CurrSarf_ma.Text, "n4")
                    CurrID_ma.Text = Sheet_EsalCurrID
                    CurrName_ma.ReadOnly = True
                Else
                    CurrSarf_ma.Text = OBJ.ToDec(1, "n4")
                    CurrName_ma.Text = SysCurrName & " - " & OBJ.ToDec(CurrSarf_ma.Text, "n4")
                    CurrID_ma.Text = SysCurrID
                End If
            End If
        End If
    End Sub

    ' ____________________________________ CurrName_ma_Click ____________________________________
    Private Sub CurrName_ma_Click(ByVal sender As Object, e As EventArgs) Handles CurrName_ma.Click
        ' True only for the click that follows a delete-button press, so clearing does not also
        ' open the picker.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Exit Sub
        End If
        ' In Standard text mode the combo is typed into, so a click must not open the picker.
        If CurrName_ma.Properties.TextEditStyle <> TextEditStyles.Standard Then
            CurrName_ma_ButtonClick(Nothing, Nothing)
        End If
    End Sub

    ' ____________________________________ CurrName_ma_EditValueChanged ____________________________________
    Private Sub CurrName_ma_EditValueChanged(ByVal sender As Object, e As EventArgs) Handles CurrName_ma.EditValueChanged
        SyncCurrNameRateText(CurrName_ma, CurrSarf_ma)
    End Sub

    ' ____________________________________ CurrID_ma_TextChanged ____________________________________
    Private Sub CurrID_ma_TextChanged(ByVal sender As Object, e As EventArgs) Handles CurrID_ma.TextChanged
        Dim DefaultColor As Drawing.Color
        ' CurrName_ma is shaded dark gray whenever the chosen currency differs from
        ' ProgDr("CurrID").
        If OBJ.ToDec(CurrID_ma.Text) <> ProgDr("CurrID") Then
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(CurrName_ma, Drawing.Color.DarkGray)
        Else
            VelratoWorkspaceThemeHelper.ApplySemanticBackground(CurrName_ma, DefaultColor)
        End If

        If OBJ.ToDec(CurrID_ma.Text) = 0 Then
            DefaultColor = CurrName_ma.BackColor
        End If
    End Sub

    ' ____________________________________ EsalAlQema_ma_Leave ____________________________________
    Private Sub EsalAlQema_ma_Leave(ByVal sender As Object, e As EventArgs) Handles CurrEsalAlQema_ma.Leave
        Dim text As TextEdit
        text = TryCast(sender, TextEdit)

        If IsNothing(text) = False Then
            ' CalcQema evaluates the typed text, and the result is rounded to 3 decimals on
            ' leaving the field.
            text.Text = OBJ.ToDec(CalcQema(text.Text.Trim), "n3")

            If FormType_Number = 19 Then
                FollowPurchaseCashFromCounter()

            ElseIf FormType_Number = 20 Then

                ' Type 20 copies the local amount from the _da side and derives the rate as local
                ' / foreign, e.g. 375 / 100 = 3.7500. A zero foreign amount or a zero quotient
                ' leaves the rate unchanged.
                EsalAlQema_ma.Text = EsalAlQema_da.Text
                If OBJ.ToDec(CurrEsalAlQema_ma.Text) <> 0 Then
                    Dim Seprate_da As Object
                    Seprate_da = OBJ.ToDec(OBJ.ToDec(EsalAlQema_ma.Text) / OBJ.ToDec(CurrEsalAlQema_ma.Text), "n4")
                    If Seprate_da <> 0 Then
                        CurrSarf_ma.Text = CurrencyRateOrOne(CurrID_ma.Text, Seprate_da)
                    End If
                End If

                SyncCurrNameRateText(CurrName_ma, CurrSarf_ma)

            End If

        End If
    End Sub

    ' ____________________________________ ma_Enter ____________________________________
    Private Sub ma_Enter(ByVal sender As Object, e As EventArgs) Handles CurrEsalAlQema_ma.Enter
        Dim text As TextEdit
        text = TryCast(sender, TextEdit)
        text.Select()
        text.SelectAll()
    End Sub

    ' ____________________________________ EsalAlQema_ma_KeyPress ____________________________________
    Private Sub EsalAlQema_ma_KeyPress(ByVal sender As Object, e As KeyPressEventArgs) Handles CurrEsalAlQema_ma.KeyPress
    End Sub

    ' ____________________________________ CurrEsalAlQema_ma_TextChanged ____________________________________
    Private Sub CurrEsalAlQema_ma_TextChanged(ByVal sender As Object, e As EventArgs) Handles CurrEsalAlQema_ma.TextChanged
        ' Skipped while SumCurrCost_ma_DoubleClick is writing the cost directly.
        If Not SkipSetCurrSarf = True Then
            If OBJ.ToDec(CurrEsalAlQema_ma.Text) = 0 Then
                AlqemaText_ma.Text = ""
            Else
                ' Amount in words, using the currency name before the first "-" of the combo text.
                AlqemaText_ma.Text = OBJ.NumericStrings(OBJ.ToDec(CurrEsalAlQema_ma.Text), CurrName_ma.Text.Split("-")(0), "جزء")
            End If

            If OBJ.ToDec(CurrSarf_ma.Text) <> 0 Then
                ' The local amount is rewritten only when it no longer equals foreign × rate. For
                ' type 19, 100 × 3.75 gives 375.000 and the cost price is set equal to the rate.
                ' Type 20 recopies the _da value instead.
                If OBJ.ToDec(EsalAlQema_ma.Text) <> OBJ.ToDec(CurrEsalAlQema_ma.Text) * OBJ.ToDec(CurrSarf_ma.Text) Then
                    If FormType_Number = 19 Then
                        EsalAlQema_ma.Text = OBJ.ToDec(OBJ.ToDec(CurrEsalAlQema_ma.Text) * OBJ.ToDec(CurrSarf_ma.Text), "n3")
                        CurrCost_ma.Text = OBJ.ToDec(CurrSarf_ma.Text, "n4")

                    ElseIf FormType_Number = 20 Then
                        EsalAlQema_ma.Text = EsalAlQema_da.Text

                    End If


                End If
            End If

            ' Total cost = foreign amount × cost price, e.g. 100 × 3.7000 = 370.000.
            SumCurrCost_ma.Text = OBJ.ToDec(OBJ.ToDec(CurrEsalAlQema_ma.Text) * OBJ.ToDec(CurrCost_ma.Text), "n3")

        End If
    End Sub

    ' ____________________________________ CurrCost_ma_TextChanged ____________________________________
    Private Sub CurrCost_ma_TextChanged(ByVal sender As Object, e As EventArgs) Handles CurrCost_ma.TextChanged
        If Not SkipSetCurrSarf = True Then
            ' Recomputed only on mismatch, so the total stays equal to cost × amount whenever the
            ' cost changes.
            If OBJ.ToDec(SumCurrCost_ma.Text) <> OBJ.ToDec(CurrCost_ma.Text) * OBJ.ToDec(CurrEsalAlQema_ma.Text) Then
                SumCurrCost_ma.Text = OBJ.ToDec(OBJ.ToDec(CurrCost_ma.Text) * OBJ.ToDec(CurrEsalAlQema_ma.Text), "n3")
            End If
        End If
    End Sub

    ' ____________________________________ SumCurrCost_ma_DoubleClick ____________________________________
    Private Sub SumCurrCost_ma_DoubleClick(ByVal sender As Object, e As EventArgs) Handles SumCurrCost_ma.DoubleClick
        ' Lets the user type the total cost in the system currency and works the unit cost back
        ' from it.
        If VelratoDocumentEditState.BlockIfLocked(Me) Then Exit Sub
        If CurrCost_ma.ReadOnly Then
            VelratoDocumentEditState.NotifyAttempt(Me)
            Exit Sub
        End If

        ' Needs a nonzero foreign amount, which is the divisor below, and a currency other than
        ' the system one.
        If OBJ.ToDec(CurrEsalAlQema_ma.Text) <> 0 And OBJ.ToDec(CurrID_ma.Text) <> SysCurrID Then

            Dim KeyInput As String = XtraInputBox.Show("الـرجـاء إدخـال القيمة بـ [ " & SysCurrName & " ] ...", "القيمة", OBJ.ToDec(SumCurrCost_ma.Text))
            If IsNothing(KeyInput) = False Then
                If KeyInput.ToString.Trim <> "" Then
                    KeyInput = CalcQema(KeyInput)
                    ' Without the flag, CurrCost_ma_TextChanged would replace the typed total with
                    ' the rounded cost × amount. Finally clears the flag even if the assignment
                    ' throws.
                    SkipSetCurrSarf = True
                    Try
                        CurrCost_ma.Text = OBJ.ToDec(OBJ.ToDec(KeyInput) / OBJ.ToDec(CurrEsalAlQema_ma.Text), "n4")
                    Finally
                        SkipSetCurrSarf = False
                    End Try
                    SumCurrCost_ma.Text = OBJ.ToDec(KeyInput, "n3")
                    EsalNote.Select()
                End If
            End If

        End If
    End Sub

    ' ____________________________________ EsalAlQema_ma_DoubleClick ____________________________________
    Private Sub EsalAlQema_ma_DoubleClick(ByVal sender As Object, e As EventArgs) Handles EsalAlQema_ma.DoubleClick
        If VelratoDocumentEditState.BlockIfLocked(Me) Then Exit Sub

        If OBJ.ToDec(CurrEsalAlQema_ma.Text) <> 0 And OBJ.ToDec(CurrID_ma.Text) <> SysCurrID Then
            Dim KeyInput As String = ""

            ' Type 19 asks for the local amount and sets both cost price and rate to local /
            ' foreign. Cancelling or entering blank leaves everything unchanged.
            If FormType_Number = 19 Then
                KeyInput = XtraInputBox.Show("الـرجـاء إدخـال القيمة بـ [ " & SysCurrName & " ] ...", "القيمة", OBJ.ToDec(EsalAlQema_ma.Text))
                If IsNothing(KeyInput) = False Then
                    If KeyInput.ToString.Trim <> "" Then
                        KeyInput = CalcQema(KeyInput)
                        EsalAlQema_ma.Text = OBJ.ToDec(KeyInput, "n3")
                        CurrCost_ma.Text = OBJ.ToDec(OBJ.ToDec(KeyInput) / OBJ.ToDec(CurrEsalAlQema_ma.Text), "n4")
                    Else
                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If

            ElseIf FormType_Number = 20 Then
                ' Type 20 takes the local amount from the _da side without prompting.
                KeyInput = EsalAlQema_da.Text
                EsalAlQema_ma.Text = EsalAlQema_da.Text

            End If

            ' Rate = local / foreign; the foreign amount is nonzero by the guard above.
            CurrSarf_ma.Text = OBJ.ToDec(OBJ.ToDec(KeyInput) / OBJ.ToDec(CurrEsalAlQema_ma.Text), "n4")

            If FormType_Number = 20 Then
                CurrCost_ma.Text = OBJ.ToDec(OBJ.ToDec(KeyInput) / OBJ.ToDec(CurrEsalAlQema_ma.Text), "n4")
                SumCurrCost_ma.Text = OBJ.ToDec(EsalAlQema_ma.Text, "n3")

            ElseIf FormType_Number = 19 Then
                ' Type 19 mirrors the local amount onto the _da side and converts it back at the
                ' _da rate when that rate is nonzero.
                EsalAlQema_da.Text = EsalAlQema_ma.Text
                If OBJ.ToDec(CurrSarf_da.Text) <> 0 Then
                    CurrEsalAlQema_da.Text = OBJ.ToDec(OBJ.ToDec(EsalAlQema_ma.Text) / OBJ.ToDec(CurrSarf_da.Text), "n3")
                End If

            End If

            SyncCurrNameRateText(CurrName_ma, CurrSarf_ma)


            EsalNote.Select()
        End If
    End Sub

    ' ____________________________________ AlqemaText_ma_KeyDown ____________________________________
    Private Sub AlqemaText_ma_KeyDown(ByVal sender As Object, e As KeyEventArgs) Handles AlqemaText_ma.KeyDown
        ' Enter moves on: type 20 goes to the save button and type 19 to the note.
        ' AlqemaText_da_KeyDown uses the reverse mapping.
        If e.KeyCode = Keys.Enter Then
            If FormType_Number = 20 Then
                SelectSaveButton()

            ElseIf FormType_Number = 19 Then
                EsalNote.Select()

            End If
        End If
    End Sub

    ' ____________________________________ AlqemaText_da_KeyDown ____________________________________
    Private Sub AlqemaText_da_KeyDown(ByVal sender As Object, e As KeyEventArgs) Handles AlqemaText_da.KeyDown
        If e.KeyCode = Keys.Enter Then
            If FormType_Number = 20 Then
                EsalNote.Select()

            ElseIf FormType_Number = 19 Then
                SelectSaveButton()


            End If

        End If

    End Sub

End Class
