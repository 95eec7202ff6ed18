' Shows one stored web-store order in a modal dialog, read from the inbox row that its request ID
' points to. Run and RunForNotification set the repository and request ID before ShowDialog, so
' Load sees both. Fill reads the order's JSON payload into labels and builds a grid of its lines.
' Each line also gets the item's current price, converted to the order's currency, and the status
' label counts lines whose price has changed.
Imports System.Globalization

Public Class FrmStoreOrderDetails
    Private repo As VelratoStoreRepository
    Private request As Guid
    ''' <summary>
    ''' Set only as the last step of Fill, so it matches the request ID only after a load that fully
    ''' succeeded.
    ''' </summary>
    Private loadedNotificationRequest As Guid

    Public Shared Sub Run(owner As Form, repository As VelratoStoreRepository, requestID As Guid)
        Using dialog As New FrmStoreOrderDetails
            dialog.repo = repository
            dialog.request = requestID
            dialog.ShowDialog(owner)
        End Using
    End Sub

    ''' <summary>
    ''' Returns True only if Fill finished for this request; a failed load or a missing repository
    ''' leaves the marker unmatched.
    ''' </summary>
    Friend Shared Function RunForNotification(owner As Form, repository As VelratoStoreRepository, requestID As Guid) As Boolean
        Using dialog As New FrmStoreOrderDetails
            dialog.repo = repository
            dialog.request = requestID
            dialog.ShowDialog(owner)
            Return dialog.loadedNotificationRequest = requestID
        End Using
    End Function

    Private Sub FrmStoreOrderDetails_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The Escape key closes the form only when pressed with no modifiers and when
        ' VelratoEscClose.ShouldClose allows it.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Close()
        End If
    End Sub

    Private Sub FrmStoreOrderDetails_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' With no repository the dialog opens empty and RunForNotification returns False.
        If repo Is Nothing Then Return
        Try
            Fill()
        Catch ex As Exception
            ' Any failure in Fill ends up here, including a missing inbox row, because Rows(0)
            ' then throws. For a SqlException the message carries its error number; for any other
            ' exception it carries ex.Message.
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(
                ex,
                "FrmStoreOrderDetails.FrmStoreOrderDetails_Load",
                If(TypeOf ex Is SqlClient.SqlException, "تعذر قراءة الطلب. رمز SQL: " & DirectCast(ex, SqlClient.SqlException).Number.ToString, ex.Message))
        End Try
    End Sub

    Private Sub Fill()
        Dim order = SilaStoreOrders.Parse(CStr(repo.Read("SELECT Payload FROM velrato_store.Inbox WHERE RequestID=@id", "@id", request).Rows(0)("Payload")))
        Dim customer = DirectCast(order("customer"), Newtonsoft.Json.Linq.JObject)
        OrderValue.Text = CStr(order("order_id"))
        CustomerValue.Text = CStr(customer("name"))
        PhoneValue.Text = CStr(customer("phone"))
        AddressValue.Text = CStr(customer("address"))
        ShippingValue.Text = Convert.ToString(order("shipping"))
        DiscountValue.Text = Convert.ToString(order("discount"))
        TotalValue.Text = Convert.ToString(order("total"))
        PaymentValue.Text = CStr(order("payment_reference"))
        NoteValue.Text = CStr(order("note"))

        Dim lines As New DataTable
        lines.Columns.Add("ItemID")
        lines.Columns.Add("ItemName")
        lines.Columns.Add("Quantity")
        lines.Columns.Add("OrderPrice")
        lines.Columns.Add("CurrentPrice")
        Dim currencyRate = repo.Read("SELECT CurrSarf FROM dbo.TblCurrency WHERE CurrID=@id", "@id", CType(order("currency_id"), Integer))
        Dim currentCurrencyRate = If(currencyRate.Rows.Count = 1, Convert.ToDecimal(currencyRate.Rows(0)(0)), 0D)
        Dim mismatchCount = 0
        For Each item As Newtonsoft.Json.Linq.JObject In DirectCast(order("lines"), Newtonsoft.Json.Linq.JArray)
            Dim itemID = CLng(item("item_id"))
            Dim currentPrice = "غير متاح"
            Try
                Dim quote = repo.Read(
                    "EXEC velrato_store.v1_quote @ItemID=@i,@ExternalUserID=@u",
                    "@i", itemID,
                    "@u", If(String.IsNullOrWhiteSpace(CStr(order("external_user_id"))), DirectCast(DBNull.Value, Object), CStr(order("external_user_id"))))
                If quote.Rows.Count = 1 AndAlso Not IsDBNull(quote.Rows(0)("Price")) AndAlso currentCurrencyRate > 0 Then
                    ' Converts the quoted price into the order's currency. For example, Price 10
                    ' with CurrencyRate 1.5 and an order-currency rate of 3 gives 10*1.5/3 = 5,
                    ' rounded to 3 decimals.
                    currentPrice = Decimal.Round(CDec(quote.Rows(0)("Price")) * CDec(quote.Rows(0)("CurrencyRate")) / currentCurrencyRate, 3).ToString
                End If
            Catch ex As SqlClient.SqlException
                currentPrice = "تعذر قراءة السعر"
            End Try
            Dim itemName = repo.Read("SELECT ItemName FROM dbo.TblItem WHERE ItemID=@id", "@id", itemID)
            Dim orderPriceText = Convert.ToString(item("price"))
            Dim currentPriceValue As Decimal
            Dim orderPriceValue As Decimal
            ' The current price is parsed with the current culture because ToString produced it
            ' that way, while the JSON price uses the invariant culture. Placeholder texts fail to
            ' parse, so those lines are never counted as mismatches.
            If Decimal.TryParse(currentPrice, currentPriceValue) AndAlso Decimal.TryParse(orderPriceText, NumberStyles.Number, CultureInfo.InvariantCulture, orderPriceValue) AndAlso currentPriceValue <> orderPriceValue Then
                mismatchCount += 1
            End If
            lines.Rows.Add(itemID, If(itemName.Rows.Count = 1, CStr(itemName.Rows(0)(0)), "غير موجود"), Convert.ToString(item("quantity")), orderPriceText, currentPrice)
        Next
        LinesGrid.DataSource = lines
        LinesCountValue.Text = lines.Rows.Count.ToString
        StatusLabel.Text = If(mismatchCount = 0, "أسعار الطلب تطابق الأسعار الحالية.", "يختلف السعر الحالي عن سعر الطلب في " & mismatchCount.ToString & " صنف؛ راجع الفاتورة ثم استعمل «اعتماد السعر».")
        ' Runs last so the success marker is set only after every step above completed.
        loadedNotificationRequest = request
    End Sub
End Class
