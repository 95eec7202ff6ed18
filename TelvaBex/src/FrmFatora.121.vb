' Routes key presses and clicks on the unit, production-quantity, barcode and item-name editors
' into async helpers on the rest of the form. Unit choice goes through SelectItemUnitAsync, and
' item entry goes through RunTrackedUserItemEntryAsync wrapping EnterItemCoreAsync. A read-only
' barcode editor reports through NotifyLockedEditAttempt instead of acting. Handlers are Async
' Sub, so each awaited helper finishes after the event has returned.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports ZaldaTor.Core

Partial Public Class FrmFatora
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Sub UnitName_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles UnitName.KeyDown
        ' And binds tighter than Or, so this reads (Enter with blank text) or Up or Down; Up opens
        ' the picker even when a unit is typed.
        If e.KeyCode = Keys.Enter And UnitName.Text.Trim() = "" Or e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Then
            Await SelectItemUnitAsync(True)
            Exit Sub
        End If

        ' In picker style, deleting clears the unit and every field derived from it, so no
        ' quantity or CurrSar value stays tied to a removed unit.
        If (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso UnitName.Properties.TextEditStyle <> TextEditStyles.Standard Then
            UnitID.Text = ""
            UnitName.Text = ""
            UnitKmia.Text = ""
            FatoraKmia.Text = ""
            Kmia.Text = ""
            CurrSar.Text = ""
        End If
    End Sub

    Private Async Sub UnitName_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UnitName.Click
        ' A click that ConsumeDeleteButtonClick claims, or a free-typing Standard editor, must not
        ' open the picker.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) OrElse UnitName.Properties.TextEditStyle = TextEditStyles.Standard Then
            Exit Sub
        End If

        Await SelectItemUnitAsync(True)
    End Sub

    Private Async Sub EntajFatoraKmia_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles EntajFatoraKmia.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            Await ApplyProductionQuantityOnEnterAsync()
        End If
    End Sub

    Private Async Sub ItemBarcode_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles ItemBarcode.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            e.SuppressKeyPress = True
            ' With a blank barcode and no live entry, an empty ItemID opens the search; otherwise
            ' EntryEnterFromItemBox runs, and focus moves on when it returns False.
            If Sheet_ChFatoraLiveEnter = 0 AndAlso ItemBarcode.Text.Trim() = "" Then
                If OBJ.ToDec(ItemID.Text, Nothing) = 0 Then
                    If ItemBarcode.ReadOnly Then
                        NotifyLockedEditAttempt()
                        Exit Sub
                    End If

                    Await BtnSearchItemCoreAsync(True)
                ElseIf EntryEnterFromItemBox() = False Then
                    Me.SelectNextControl(CType(ItemBarcode, Control), True, True, True, True)
                End If
            Else
                If ItemBarcode.ReadOnly Then
                    NotifyLockedEditAttempt()
                    Exit Sub
                End If

                Await RunTrackedUserItemEntryAsync(Function() EnterItemCoreAsync(True))
            End If
        ElseIf e.KeyCode = Keys.Space Then
            ' The space is not suppressed, so it still reaches the editor after setting the check.
            ChSkipAddKmia.Checked = True
        End If
    End Sub

    Private Async Sub ItemName_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles ItemName.KeyDown
        If ItemName.Enabled = True AndAlso ItemName.Properties.ReadOnly = False AndAlso BtnSearchItem.Enabled = True Then
            If CanUseItemPicker() AndAlso e.Handled = False AndAlso e.KeyCode = Keys.Enter Then
                ' The lock check uses the barcode editor for the name box too.
                If ItemBarcode.ReadOnly Then
                    NotifyLockedEditAttempt()
                    Exit Sub
                End If

                If ItemName.Text.Trim() = "" Then
                    Await RunTrackedUserItemEntryAsync(Function() EnterItemCoreAsync(True))
                End If
            End If
        Else
            NotifyLockedEnterKey(e)
        End If
    End Sub

    Private Async Sub BtnEnterButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnEnter.Click
        ' Same tracked path as Enter in the barcode and name boxes.
        Await RunTrackedUserItemEntryAsync(Function() EnterItemCoreAsync(True))
    End Sub


End Class
