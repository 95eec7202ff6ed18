' Lookup editors for the delegate and the shipping company keep a hidden ID box and a visible name
' box in step. Enter on an empty box, the Up or Down arrows, or a plain click opens the picker
' through the button-click handler. Back or Delete clears both boxes unless the editor allows
' typing. A delete-button click is recorded so that the Click event which follows it does not
' reopen the picker. The grid's mouse wheel steps the focused row instead of scrolling.
Imports DevExpress.SpreadsheetSource
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraWaitForm
Imports ZaldaTor.Core.MD5
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Utils
Imports System.Windows.Forms

Partial Public Class FrmMojmalDakhl
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub TreeName_Mandob_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeName_Mandob.KeyDown
        ' And binds tighter than Or, so this reads (Enter And empty) Or Up Or Down: Enter opens
        ' the picker only when nothing is typed, while the arrow keys always open it.
        If e.KeyCode = Keys.Enter And TreeName_Mandob.Text.Trim = "" Or e.KeyCode = Keys.Up Or
        e.KeyCode = Keys.Down Then TreeName_Mandob_ButtonClick(Nothing, Nothing) : Exit Sub
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            ' In Standard style the user can type, so Back and Delete keep their normal editing
            ' role instead of wiping the selection.
            If TreeName_Mandob.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
            TreeName_Mandob.Text = "" : TreeID_Mandob.Text = ""
        End If
    End Sub
    Private Sub TreeName_Mandob_Click(sender As Object, e As EventArgs) Handles TreeName_Mandob.Click
        ' Skips the click raised right after the delete button so clearing does not reopen the
        ' picker.
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If TreeName_Mandob.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
        TreeName_Mandob_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub ShippingComName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ShippingComName.ButtonClick
        ' The delete button clears the boxes through the same path as the Delete key.
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ShippingComName_KeyDown(sender, New KeyEventArgs(Keys.Delete))
            Exit Sub
        End If
        If ShippingComName.ReadOnly Then Exit Sub
        Dim F As New FrmSearch
        F.Query = "SELECT ShippingComID AS i, ShippingComID AS no, ShippingComName AS name FROM TblShippingCompany "
        F.GridView1.Columns.ColumnByName("colName").Caption = "التوصيـل"
        F.ShowDialog()
        ' The ID and name are copied only when the search returns a number; otherwise both boxes
        ' stay as they were.
        If F.ReturnedNo <> Nothing Then
            ShippingComID.Text = F.ReturnedNo : ShippingComName.Text = F.ReturnedName
        End If
        F.Dispose()

    End Sub

    Private Sub ShippingComName_KeyDown(sender As Object, e As KeyEventArgs) Handles ShippingComName.KeyDown
        If e.KeyCode = Keys.Enter And ShippingComName.Text.Trim = "" Or e.KeyCode = Keys.Up Or
        e.KeyCode = Keys.Down Then ShippingComName_ButtonClick(Nothing, Nothing) : Exit Sub
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            If ShippingComName.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
            ShippingComID.Text = "" : ShippingComName.Text = ""
        End If
    End Sub

    Private Sub ShippingComName_Click(sender As Object, e As EventArgs) Handles ShippingComName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Exit Sub
        If ShippingComName.Properties.TextEditStyle = TextEditStyles.Standard Then Exit Sub
        ShippingComName_ButtonClick(Nothing, Nothing)
    End Sub

    Private Sub GridView1_MouseWheel(sender As Object, e As MouseEventArgs) Handles GridView1.MouseWheel
        If GridView1.RowCount <= 0 Then Exit Sub
        GridView1.Focus()
        Dim lastIndex As Integer = GridView1.FocusedRowHandle
        If e.Delta > 0 Then ' اذا قام المستخدم بالتحريك لاعلي
            If lastIndex > 0 Then GridView1.FocusedRowHandle = lastIndex - 1
        Else
            ' The focus is clamped to the last row, so with 5 rows and row 4 focused, scrolling
            ' down leaves it on row 4.
            If lastIndex < GridView1.RowCount - 1 Then GridView1.FocusedRowHandle = lastIndex + 1
        End If
        ' Marking the event handled stops the grid's default scrolling, so only the focus moves.
        DevExpress.Utils.DXMouseEventArgs.GetMouseArgs(e).Handled = True
    End Sub
End Class
