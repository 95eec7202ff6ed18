' Lets the user choose a supplier and an item for the form. Supplier candidates and item names are
' loaded on a background task, and the results are written to the ID and name fields. Item
' clearing uses a mark-then-consume pair between the button and click handlers, so a delete press
' is not also treated as a pick.
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class FrmSupplierPerformance
    Inherits DevExpress.XtraEditors.XtraForm

    Private Async Function PickSupplierAsync() As Task
        ' The connection string is read on the UI thread so the background lambda only uses the
        ' captured string.
        Dim connectionString As String = Cs()
        Dim dt As DataTable
        Try
            dt = Await Task.Run(Function()
                                    Using cn As New SqlClient.SqlConnection(connectionString)
                                        cn.Open()
                                        Return SilaRfqService.SupplierCandidates(cn, Nothing)
                                    End Using
                                End Function)
        Catch ex As Exception
            StatusLabel.Text = "تعذر قراءة الموردين: " & ex.Message
            Return
        End Try

        ' The form may close while the query runs, so no dialog is shown over a disposed owner.
        If Me.IsDisposed Then Return
        Using frm As New FrmSearch
            frm.DT = dt
            frm.Text = "اختيار مورد"
            frm.Height = 460
            frm.GridView1.Columns.ColumnByName("colName").Caption = "المورد"
            frm.ShowDialog(Me)
            ' A returned number of zero or less counts as a cancel, and both supplier fields keep
            ' their previous values.
            If frm.ReturnedNo <= 0 Then Return
            SupplierID.Text = frm.ReturnedNo.ToString(Globalization.CultureInfo.InvariantCulture)
            SupplierName.Text = frm.ReturnedName
        End Using
    End Function
    Private Async Sub ItemButton(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles ItemName.ButtonClick
        If VelratoComboBoxEditDeleteSupport.IsDeleteButton(e) Then
            ' Marking the press lets ItemClick recognise the same press and skip opening the
            ' picker.
            VelratoComboBoxEditDeleteSupport.MarkDeleteButtonClick(sender)
            ItemID.Text = ""
            ItemName.Text = ""
            Return
        End If
        Await PickItemAsync()
    End Sub
    Private Async Sub ItemClick(sender As Object, e As EventArgs) Handles ItemName.Click
        If VelratoComboBoxEditDeleteSupport.ConsumeDeleteButtonClick(sender) Then Return
        Await PickItemAsync()
    End Sub
    Private Async Function PickItemAsync() As Task
        Dim selectedItemID As Long
        Using frm As New FrmSearchItem
            frm.RememberStateKey = NameOf(FrmSupplierPerformance)
            frm.ShowDialog(Me)
            selectedItemID = frm.ItemID
        End Using
        ' An ID of zero or less means nothing was picked, so the existing item fields stay as they
        ' were.
        If selectedItemID <= 0 Then Return
        ItemID.Text = selectedItemID.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim connectionString As String = Cs()
        Try
            ItemName.Text = Await Task.Run(Function() VelratoSupplierPriceListService.ItemName(connectionString, selectedItemID))
        Catch ex As Exception
            If IsDisposed Then Return
            ' Both fields are cleared together so an item ID never remains without its name.
            ItemID.Text = "" : ItemName.Text = ""
            StatusLabel.Text = "تعذر قراءة اسم الصنف: " & ex.Message
        End Try
    End Function
End Class
