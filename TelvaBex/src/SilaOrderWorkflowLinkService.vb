Imports System.Data.SqlClient
Imports System.Globalization

' The order's links the workflow strip opens from the invoice form.
Public NotInheritable Class SilaOrderWorkflowLinkService
    Private Sub New()
    End Sub

    ' The work order linked to a sales order. When none is linked yet, one is created for the
    ' order's production items, as confirming the order does, and recorded in its history. 0 when
    ' the order has no linked work order and nothing to create one for.
    Public Shared Function GetWorkOrderIdForDoc(ByVal connectionString As String, ByVal orderSheet As Long, ByVal orderFatoraId As Long,
                                                ByVal actor As Long) As Long
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                Dim workOrderId As Long = SilaOrderWorkOrderService.FindForOrder(connection, transaction, orderSheet, orderFatoraId)
                If workOrderId > 0 Then Return workOrderId
                workOrderId = SilaOrderWorkOrderService.EnsureForOrder(connection, transaction, orderSheet, orderFatoraId, actor)
                If workOrderId <= 0 Then Return 0L
                VelratoOrderDocumentFactory.WriteHistory(connection, transaction, orderSheet, orderFatoraId, actor, "إنشاء أمر عمل",
                    "إنشاء أمر عمل مرتبط بأمر البيع رقم: [ " & workOrderId.ToString(CultureInfo.InvariantCulture) & " ]")
                transaction.Commit()
                Return workOrderId
            End Using
        End Using
    End Function

End Class
