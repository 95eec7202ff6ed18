''' <summary>
''' A dialog for picking a name and its ID through a search form. Clicking the combo box button or
''' the box itself, or pressing Enter on an empty box or Up/Down, opens FrmSearch with TempQuery,
''' and a chosen row fills both the name and the ID fields. Closing through any of the three buttons
''' stores that button's Name in ResponseButton, while Escape closes without setting it.
''' </summary>
Public Class FrmMessageComboBox
    Public Property ResponseButton As String
    Public Property TempQuery As String
    Private Sub Frm_Messg_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Callers tell which button closed the form by comparing ResponseButton with the button names
    ''' BtnOK, BtnCancel or Btn3.
    ''' </summary>
    Private Sub btn_Click(sender As Object, e As EventArgs) Handles BtnOK.Click, BtnCancel.Click, Btn3.Click
        Dim btn As DevExpress.XtraEditors.SimpleButton = TryCast(sender, DevExpress.XtraEditors.SimpleButton)
        Me.ResponseButton = btn.Name
        Me.Close()
    End Sub

    Private Sub MessageCombobox_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles MessageComboboxName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ' Marking the click lets MessageCombobox_Click skip the Click event that follows, so
            ' deleting does not also open the search.
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ' Routes through the Delete key handling, which clears the text only when the box is
            ' not in Standard edit style.
            MessageCombobox_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Return
        End If

        If MessageComboboxName.ReadOnly = False Then
            Dim Fos As New FrmSearch
            Fos.Query = Me.TempQuery
            Fos.GridView1.Columns.ColumnByName("colName").Caption = "الاســم"
            Fos.ShowDialog()

            ' A ReturnedNo of 0 means no row was chosen, so the current name and ID are kept.
            If Fos.ReturnedNo <> 0 Then 'USER PRESSED OK BUTTON ON GRID
                MessageComboboxName.Text = Fos.ReturnedName
                MessageComboboxID.Text = Fos.ReturnedCol5
            End If
            Fos.Dispose()
        End If
    End Sub

    Private Sub MessageCombobox_KeyDown(sender As Object, e As KeyEventArgs) Handles MessageComboboxName.KeyDown
        ' Enter opens the search only when the box is blank, while Up or Down always opens it.
        Dim mEnter As Boolean = (e.KeyCode = Keys.Enter AndAlso MessageComboboxName.Text.Trim = "")
        Dim MUpDown As Boolean = e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down
        If mEnter OrElse MUpDown Then
            MessageCombobox_ButtonClick(Nothing, Nothing)
        ElseIf (e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete) AndAlso MessageComboboxName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            MessageComboboxName.Text = ""
        End If
    End Sub

    Private Sub MessageCombobox_Click(sender As Object, e As EventArgs) Handles MessageComboboxName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then
            Return
        End If

        If MessageComboboxName.Properties.TextEditStyle <> DevExpress.XtraEditors.Controls.TextEditStyles.Standard Then
            MessageCombobox_ButtonClick(Nothing, Nothing)
        End If
    End Sub
End Class
