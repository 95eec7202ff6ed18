' Shows the store's order results in a grid and lets staff open, approve, re-price or change the
' status of the focused order. Run checks availability and a permission on a short-lived
' connection, then shows the form modally with the repository stored in repo. Every button handler
' sends its work through Act, which turns any exception into a status-bar message and a warning
' box. After an order has changed, the handler calls Reload so the grid matches the database, and
' Reload refocuses the previously selected request by its RequestID.
Imports System.Data.SqlClient
Imports DevExpress.XtraEditors

''' <summary>
''' Staff inbox for the online store's orders (the sila_store schema). Every
''' order arrives as a quotation with no stock held; approving one turns it
''' into a single sales invoice and the store is told what became of it.
''' </summary>
Public Class FrmStoreOrders
    ''' <summary>
    ''' Run sets this before ShowDialog. If the form is opened any other way it stays Nothing, and
    ''' Load returns without translating or loading anything.
    ''' </summary>
    Private repo As VelratoStoreRepository

    Private Const OrdersSql As String =
        "SELECT * FROM sila_store.v1_order_results ORDER BY UpdatedAt DESC"

    Public Shared Sub Run(owner As Form, repository As VelratoStoreRepository)
        ' These checks run before the form exists and outside Act, so a failure throws out of Run
        ' and the dialog never opens.
        VelratoStoreAvailability.RequireAvailable()

        ' The connection is opened only for the permission check and is disposed before the dialog
        ' is shown.
        Using connection = repository.Open()
            repository.Demand(connection, Nothing, "ChStoreOrders")
        End Using

        Using frame As New FrmStoreOrders
            frame.repo = repository
            frame.ShowDialog(owner)
        End Using
    End Sub

    Private Sub FrmStoreOrders_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If repo Is Nothing Then Return

        SilaStoreDesktop.Translate(OrdersView)
        Act(AddressOf Reload)
    End Sub

    Private Sub FrmStoreOrders_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Close()
        End If

        ' F5 goes through the refresh button's click so it gets the same Act error handling.
        ' Unlike Escape, it is not limited to presses without modifiers.
        If e.KeyCode = Keys.F5 Then
            RefreshButton.PerformClick()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' done is written only if action completes without throwing. An empty done keeps whatever
    ''' status text the action set itself. A SqlException is reported by its error number rather
    ''' than its message.
    ''' </summary>
    Private Sub Act(action As Action, Optional done As String = "")
        Try
            action()

            If done <> "" Then StatusLabel.Text = done
        Catch ex As Exception
            Dim message = If(TypeOf ex Is SqlException,
                             "تعذر تنفيذ العملية في قاعدة البيانات. رمز SQL: " & DirectCast(ex, SqlException).Number.ToString(),
                             ex.Message)

            StatusLabel.Text = message
            XtraMessageBox.Show(Me, message, "سيلا — المتجر الإلكتروني", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub Reload()
        ' The focused RequestID is captured before the DataSource is replaced, because rebinding
        ' moves focus. A negative handle means no data row is focused, so nothing is restored.
        Dim selectedRequest = If(OrdersView.FocusedRowHandle >= 0,
                                 OrdersView.GetFocusedRowCellValue("RequestID"),
                                 Nothing)
        Dim data = repo.Read(OrdersSql)
        OrdersGrid.DataSource = data

        If selectedRequest IsNot Nothing Then
            Dim handle = OrdersView.LocateByValue("RequestID", selectedRequest)
            ' If the request is no longer in the results, focus stays wherever the grid put it.
            If handle >= 0 Then OrdersView.FocusedRowHandle = handle
        End If

        ' Rows in state imported or pending count as awaiting approval. For example, 12 rows with
        ' 3 imported and 2 pending give "12 | 5".
        Dim waiting = data.Select("State='imported' OR State='pending'").Length
        StatusLabel.Text = If(data.Rows.Count = 0,
                              "لا توجد طلبات من المتجر بعد.",
                              "عدد الطلبات: " & data.Rows.Count.ToString() & " | بانتظار الاعتماد: " & waiting.ToString())
    End Sub

    Private Function Current() As DataRow
        Dim row = OrdersView.GetFocusedDataRow()
        ' Throwing instead of returning Nothing stops any action inside Act and shows the prompt
        ' to pick an order.
        If row Is Nothing Then Throw New InvalidOperationException("اختر طلبًا من القائمة أولًا.")
        Return row
    End Function

    Private Function CurrentRequest() As Guid
        ' The cast needs RequestID to hold a Guid, so a DBNull here would throw.
        Return DirectCast(Current()("RequestID"), Guid)
    End Function

    Private Function OrderName() As String
        Return Convert.ToString(Current()("OrderID"))
    End Function

    Private Sub RefreshButton_Click(sender As Object, e As EventArgs) Handles RefreshButton.Click
        Act(AddressOf Reload)
    End Sub

    Private Sub DetailsButton_Click(sender As Object, e As EventArgs) Handles DetailsButton.Click, OrdersView.DoubleClick
        Act(Sub() FrmStoreOrderDetails.Run(Me, repo, CurrentRequest()))
    End Sub

    Private Sub InvoiceButton_Click(sender As Object, e As EventArgs) Handles InvoiceButton.Click
        Act(Sub()
                Dim row = Current()
                ' Once SalesID is set, the sales invoice is opened instead of the preliminary one.
                ' For example, SalesID null and PreliminaryID 42 opens document 42 with
                ' PreliminarySheetID.
                Dim converted = Not IsDBNull(row("SalesID"))

                If IsDBNull(row("PreliminaryID")) Then
                    Throw New InvalidOperationException("لم تنشأ المبدئية بعد؛ راجع سبب التعثر في القائمة.")
                End If

                Using invoice As New FrmFatora With {
                    .DocumentType_Sheet = CLng(row(If(converted, "SalesSheetID", "PreliminarySheetID"))),
                    .SelectedFatoraID = CLng(row(If(converted, "SalesID", "PreliminaryID")))
                }
                    invoice.ShowDialog(Me)
                End Using

                ' Reload runs after the invoice dialog closes, because edits made there may change
                ' this row.
                Reload()
            End Sub)
    End Sub

    Private Sub ApproveButton_Click(sender As Object, e As EventArgs) Handles ApproveButton.Click
        Act(Sub()
                ' Name and request are read before approval so the message uses values captured
                ' before Reload replaces the grid's rows.
                Dim order = OrderName()
                Dim request = CurrentRequest()
                ' This button passes False. ApprovePriceButton passes True, and only after the
                ' user confirms the reviewed price.
                SilaStoreDesktop.ApproveFromDesktop(Me, repo, request, False)
                Reload()
                StatusLabel.Text = "اعتُمد الطلب " & order & " كفاتورة مبيعات وأُبلغ المتجر."
            End Sub)
    End Sub

    Private Sub ApprovePriceButton_Click(sender As Object, e As EventArgs) Handles ApprovePriceButton.Click
        Act(Sub()
                Dim order = OrderName()
                Dim request = CurrentRequest()

                If XtraMessageBox.Show(Me,
                                       "هل راجعت سعر الفاتورة وتريد اعتماده رغم اختلاف السعر الحالي؟",
                                       "اعتماد السعر",
                                       MessageBoxButtons.YesNo,
                                       MessageBoxIcon.Question) = DialogResult.Yes Then
                    SilaStoreDesktop.ApproveFromDesktop(Me, repo, request, True)
                    Reload()
                    StatusLabel.Text = "اعتُمد الطلب " & order & " بسعر الفاتورة المراجع."
                End If
            End Sub)
    End Sub

    Private Sub StatusButton_Click(sender As Object, e As EventArgs) Handles ReviewButton.Click,
                                                                            DeliverButton.Click,
                                                                            CancelOrderButton.Click
        ' The status depends on which button raised the event. Any sender other than Review or
        ' Deliver maps to cancelled.
        Dim status As String = If(sender Is ReviewButton, "pending_review",
                               If(sender Is DeliverButton, "delivered", "cancelled"))

        Act(Sub()
                Dim order = OrderName()
                Dim request = CurrentRequest()

                ' Only cancellation asks for confirmation. Answering No leaves the lambda before
                ' any change, so neither Reload nor the status text runs.
                If status = "cancelled" AndAlso
                   XtraMessageBox.Show(Me, "إلغاء المبدئية وطلب المتجر " & order & "؟",
                                       "إلغاء الطلب", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    Exit Sub
                End If

                SilaStoreOrders.Status(repo, request, status)
                Reload()
                ' DisplayText turns the status code into the text shown to staff.
                StatusLabel.Text = "الطلب " & order & ": " & SilaStoreDesktop.DisplayText("Status", status) & "، وأُبلغ المتجر."
            End Sub)
    End Sub
End Class
