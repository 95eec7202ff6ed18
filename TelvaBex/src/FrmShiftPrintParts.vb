''' <summary>
''' Dialog for choosing print parts: OK fills SelectedParts from the ticked boxes and closes with
''' OK, unless nothing is ticked, while bare Escape can close it with Cancel.
''' </summary>
Public Class FrmShiftPrintParts

    Private ReadOnly _selectedParts As New List(Of String)

    Public ReadOnly Property SelectedParts As List(Of String)
        Get
            Return _selectedParts
        End Get
    End Property

    Private Sub FrmShiftPrintParts_Load(sender As Object, e As EventArgs) Handles Me.Load
        _selectedParts.Clear()
    End Sub

    Private Sub BtnOk_Click(sender As Object, e As EventArgs) Handles BtnOk.Click
        ' The list is rebuilt from the current ticks on each OK press, so entries never accumulate
        ' across presses.
        _selectedParts.Clear()

        For Each chk In GetPartChecks()
            If chk.Checked Then
                ' The Tag is the part key, not the caption, and a Nothing Tag becomes an empty
                ' string.
                _selectedParts.Add(Convert.ToString(chk.Tag))
            End If
        Next

        ' The dialog stays open with no DialogResult set.
        If _selectedParts.Count = 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show("يجب اختيار جزء واحد على الأقل للطباعة.", "تنبيه", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub FrmShiftPrintParts_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None Then
            ' The form closes only when ShouldClose returns True; otherwise the key is left
            ' unhandled.
            If VelratoEscClose.ShouldClose(Me) Then
                e.Handled = True
                DialogResult = DialogResult.Cancel
                Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The order of this array sets the order of SelectedParts.
    ''' </summary>
    Private Function GetPartChecks() As IEnumerable(Of DevExpress.XtraEditors.CheckEdit)
        Return New DevExpress.XtraEditors.CheckEdit() {ChkSummary, ChkFatora, ChkReceiptIn, ChkReceiptOut, ChkReceiptSettlement,
                                ChkSettlement, ChkKhazena, ChkBankMovement, ChkAccountMovement, ChkJournalGroup,
                                ChkStockGroup, ChkItemJard, ChkFatoraItems}
    End Function

End Class
